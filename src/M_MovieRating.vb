''' <summary>
''' Finds review scores for film titles in the reservation list on a background thread, keeps them
''' in a shared array and appends them to programme titles. load_movie_ratings and
''' save_movie_ratings move movie_ratings to and from a tab-separated file. get_movie_ratings_multi
''' starts movie_rating_search_loop, which scans reserve_list, takes a film name through
''' pickup_movie_title and has get_movie_rating fetch and store any name that is neither stored nor
''' already asked. Writers replace movie_ratings as a whole array under a lock, so readers iterate
''' one snapshot without locking; a new score sets do_movie_grid_update to 1, and
''' stop_movie_rating_search = 1 ends the search.
''' </summary>
Module M_映画評価

    Public research_movie_rating As Integer = 0 '1=映画の評価を調べて番組名に付ける
    Public movie_rating_URL As String = "" '評価サイトの検索URL（末尾に映画名をURLエンコードして付ける）　""=調べない
    Public movie_ratings() As movie_ratingstructure = Nothing '調べた評価（スレッド間で共有、追加は配列ごと差し替え）
    Public do_movie_grid_update As Integer = 0 '1=新しい評価が入ったので予約一覧に反映する
    Public stop_movie_rating_search As Integer = 0 '1=評価検索スレッドを止める

    ''' <summary>
    ''' Serializes only the writers in get_movie_rating; readers copy the movie_ratings reference
    ''' once and iterate that array without locking.
    ''' </summary>
    Private movie_ratings_lock As New Object
    Private movie_rating_thread As System.Threading.Thread = Nothing '最後に開始した検索スレッド（それ以外のスレッドは終わる）
    Private Const movie_ratings_file As String = "movie_ratings.txt"
    Private ReadOnly movie_words As String() = {"ロードショー", "劇場版", "映画", "洋画", "邦画", "シネマ"}

    Public Structure movie_ratingstructure
        Public title As String '映画名
        Public rating_str As String '"3.9★★★★☆"　評価が無かった映画は""
    End Structure

    '保存してある評価を読み込む（映画名 TAB 評価）
    Public Sub load_movie_ratings()
        Dim lines() As String = file2line(movie_ratings_file, "shift_jis")
        Dim r As New List(Of movie_ratingstructure)
        If lines IsNot Nothing Then
            For Each line As String In lines
                Dim d() As String = line.Split(ControlChars.Tab)
                ' Lines with a blank title are skipped, a line without a tab gets an empty rating,
                ' and duplicate titles are kept, so find_movie_rating matches the first.
                If trim8(d(0)).Length > 0 Then
                    Dim m As movie_ratingstructure
                    m.title = trim8(d(0))
                    m.rating_str = If(d.Length > 1, trim8(d(1)), "")
                    r.Add(m)
                End If
            Next
        End If
        movie_ratings = r.ToArray
        log1write("映画評価を" & r.Count & "件読み込みました", 0)
    End Sub

    '評価をmovie_ratings.txtに保存する
    Public Sub save_movie_ratings()
        Dim mr() As movie_ratingstructure = movie_ratings
        If mr Is Nothing Then Exit Sub
        Dim txt As String = ""
        For Each m As movie_ratingstructure In mr
            txt &= m.title & ControlChars.Tab & m.rating_str & vbCrLf
        Next
        str2file(movie_ratings_file, txt, "shift_jis")
    End Sub

    '予約一覧の映画の評価を評価サイトで調べるスレッドを開始する
    Public Sub get_movie_ratings_multi()
        ' Each call replaces movie_rating_thread, so an earlier search thread leaves its loop at
        ' its next outer check; IsBackground keeps it from holding the process open.
        movie_rating_thread = New System.Threading.Thread(AddressOf movie_rating_search_loop)
        movie_rating_thread.IsBackground = True
        movie_rating_thread.Start()
    End Sub

    Private Sub movie_rating_search_loop()
        ' Because this list belongs to one thread and failed downloads are not stored, a thread
        ' started later retries them.
        Dim asked As New List(Of String) '今回の起動で問い合わせた映画名（失敗しても繰り返さない）
        Do While stop_movie_rating_search <> 1 And System.Threading.Thread.CurrentThread Is movie_rating_thread
            Dim rl() As spReserve3structure = reserve_list 'UIスレッドが差し替えるので一度だけ読む
            If rl IsNot Nothing And movie_rating_URL.Length > 0 Then
                For Each r As spReserve3structure In rl
                    If stop_movie_rating_search = 1 Then Exit Do
                    Dim t As String = r._title & ""
                    If t.IndexOf("映画") >= 0 Or t.IndexOf("シネマ") >= 0 Or t.IndexOf("ロード") >= 0 Or t.IndexOf("劇場") >= 0 Then
                        Dim name As String = pickup_movie_title(t, If(t.IndexOf(":") > 0, 1, 0))
                        ' Names stored with an empty rating count as found, so films with no score
                        ' on the site are not fetched again.
                        If name.Length > 0 And Not asked.Contains(name) And find_movie_rating(name) < 0 Then
                            asked.Add(name)
                            get_movie_rating(name)
                            System.Threading.Thread.Sleep(2000) '1件ごとに間を空ける
                        End If
                    End If
                Next
            End If
            ' After each full pass the thread waits a second and rescans the current list; names
            ' already handled are skipped without a request.
            System.Threading.Thread.Sleep(1000)
        Loop
    End Sub

    '映画名のmovie_ratings内の位置　無ければ-1
    Private Function find_movie_rating(ByVal name As String) As Integer
        Dim mr() As movie_ratingstructure = movie_ratings
        If mr IsNot Nothing Then
            For i As Integer = 0 To mr.Length - 1
                If mr(i).title = name Then Return i
            Next
        End If
        Return -1
    End Function

    '評価サイトから1件取得してmovie_ratingsに加える　取得に失敗したときは加えない
    Private Sub get_movie_rating(ByVal name As String)
        Dim html As String = get_html_by_webclient(movie_rating_URL & System.Web.HttpUtility.UrlEncode(name), "utf-8", "Mozilla/5.0 (Windows NT 10.0; Win64; x64)")
        If html.Length = 0 Then Exit Sub
        Dim rating_str As String = ""
        ' The text of the first rating span is read with Val and rounded half away from zero into
        ' five stars: "3.9" gives "3.9★★★★☆", "2.5" gives "2.5★★★☆☆", and "7" gives "7.0★★★★★".
        Dim s As String = trim8(Instr_pickup(html, "<span class=""rating"">", "</span>", 0, html.Length))
        If s.Length > 0 Then
            Dim score As Double = Val(s)
            Dim stars As Integer = CInt(Math.Round(score, MidpointRounding.AwayFromZero))
            If stars < 0 Then stars = 0
            If stars > 5 Then stars = 5
            rating_str = score.ToString("0.0", System.Globalization.CultureInfo.InvariantCulture) & New String("★"c, stars) & New String("☆"c, 5 - stars)
        End If
        ' When no span is found the name is still stored with an empty rating, so it is not asked
        ' for again.
        Dim m As movie_ratingstructure
        m.title = name
        m.rating_str = rating_str
        SyncLock movie_ratings_lock
            ' Rechecks under the lock because another search thread may have stored the same name
            ' during the download; Exit Sub releases the SyncLock and skips the log.
            If stop_movie_rating_search = 1 Or find_movie_rating(name) >= 0 Then Exit Sub
            Dim mr As New List(Of movie_ratingstructure)
            If movie_ratings IsNot Nothing Then mr.AddRange(movie_ratings)
            mr.Add(m)
            movie_ratings = mr.ToArray '配列ごと差し替える
        End SyncLock
        If rating_str.Length > 0 Then
            log1write("映画評価 " & name & " " & rating_str, 0)
            do_movie_grid_update = 1
        Else
            log1write("映画評価 " & name & " 評価が見つかりませんでした", 0)
        End If
    End Sub

    '番組名titleのfrom文字目以降に含まれる最初の保存済み映画名の評価を、spaces個の半角スペースに続けて付ける（min_score未満の評価は付けない）　無ければtitleのまま
    Public Function add_movie_rating(ByVal title As String, ByVal from As Integer, ByVal spaces As Integer, ByVal min_score As Integer) As String
        Dim mr() As movie_ratingstructure = movie_ratings
        If mr IsNot Nothing And title.Length > from Then
            For Each m As movie_ratingstructure In mr
                ' Entries are tried in array order, and the first one with a rating whose title
                ' occurs at or after from decides. Val reads the leading number, so "3.9★★★★☆"
                ' with min_score 4 fails and the title comes back unchanged without trying later
                ' entries.
                If m.rating_str.Length > 0 AndAlso title.IndexOf(m.title, from) >= 0 Then
                    If Val(m.rating_str) >= min_score Then
                        Return title & New String(" "c, spaces) & m.rating_str
                    End If
                    Exit For
                End If
            Next
        End If
        Return title
    End Function

    '番組名から映画名を取り出す（「」『』の中、無ければutoutf=1なら最初の":"より後ろから）
    Public Function pickup_movie_title(ByVal title As String, ByVal utoutf As Integer) As String
        Dim s As String = title & ""
        '[字] 【…】 (…) などの括弧ごと取り除く
        s = System.Text.RegularExpressions.Regex.Replace(s, "\[[^\]]*\]|［[^］]*］|【[^】]*】|\([^)]*\)|（[^）]*）|〔[^〕]*〕", " ")
        '「」『』があればその中
        Dim k As String = Instr_pickup(s, "「", "」", 0, s.Length)
        If k.Length = 0 Then k = Instr_pickup(s, "『", "』", 0, s.Length)
        If trim8(k).Length > 0 Then Return trim8(k)
        ' Only the ASCII colon splits here; the full-width one is merely trimmed in the loop
        ' below.
        If utoutf = 1 And s.IndexOf(":") >= 0 Then s = s.Substring(s.IndexOf(":") + 1)
        '先頭の「映画」「ロードショー」などを取り除く（「金曜ロードショー」のように最初の語の終わりにあるときはその語ごと）
        Dim done As Integer = 0
        Do While done = 0
            s = s.Trim(" "c, "　"c, ControlChars.Tab, ":"c, "："c, "・"c)
            done = 1
            ' sp marks the end of the first word. "金曜ロードショー ローマの休日" does not start with a listed
            ' word, but its first word ends with "ロードショー", so that word is dropped and the next
            ' pass returns "ローマの休日"; a bare "映画" becomes "", which the search loop skips. Each
            ' pass shortens s, so the loop ends.
            Dim sp As Integer = s.IndexOfAny({" "c, "　"c, ":"c, "："c})
            For Each w As String In movie_words
                If s.StartsWith(w) Then
                    s = s.Substring(w.Length)
                    done = 0
                    Exit For
                ElseIf sp > 0 AndAlso s.Substring(0, sp).EndsWith(w) Then
                    s = s.Substring(sp)
                    done = 0
                    Exit For
                End If
            Next
        Loop
        Return s
    End Function

End Module
