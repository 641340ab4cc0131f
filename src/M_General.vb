Option Strict Off
Option Explicit On

Module M_汎用

    'ログ（画面のログ欄と終了時のTVReserveList.logに出る）
    Public log1 As String = ""
    Public log1_dummy As String = ""
    ''' <summary>
    ''' Guards every append to log1, because log1write is also reached from the rating search thread
    ''' and a string concatenation is not atomic.
    ''' </summary>
    Private log1_lock As New Object

    'ログに日時付きで1行追加する
    Public Sub log1write(ByVal s As String, ByVal level As Integer)
        SyncLock log1_lock
            log1 &= Now.ToString("yyyy/MM/dd HH:mm:ss") & " " & s & vbCrLf
        End SyncLock
    End Sub

    'sのfrom以降（toより前）で最初に見つかったstart_strから次のend_strまでの間の文字列　見つからなければ""
    Public Function Instr_pickup(ByVal s As String, ByVal start_str As String, ByVal end_str As String, ByVal from As Integer, ByVal [to] As Integer) As String
        Instr_pickup = ""
        ' Returns "" for a Nothing string or a start index outside 0 to Length-1, so the IndexOf
        ' below never gets an out-of-range start.
        If s Is Nothing OrElse from < 0 OrElse from >= s.Length Then Exit Function
        Dim sp As Integer = s.IndexOf(start_str, from)
        ' Only the start marker must begin before [to]; the end marker is searched without that
        ' bound. For s = "<b>xy</b>", markers "<b>" and "</b>", from 0 and to 9: sp = 0 moves to
        ' 3, ep = 5, and the result is "xy".
        If sp >= 0 And sp < [to] Then
            sp += start_str.Length
            Dim ep As Integer = s.IndexOf(end_str, sp)
            If ep >= 0 Then Instr_pickup = s.Substring(sp, ep - sp)
        End If
    End Function

    Private ReadOnly unix_epoch As New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)

    'ローカル時間→unixtime（秒）
    Public Function time2unix(ByVal d As DateTime) As Integer
        ' Converts to UTC before subtracting the UTC epoch, and Floor drops fractional seconds, so
        ' a time 1.5 s after the epoch gives 1; CInt throws when the seconds exceed the Integer
        ' range.
        Return CInt(Math.Floor((d.ToUniversalTime() - unix_epoch).TotalSeconds))
    End Function

    'unixtime（秒）→ローカル時間
    Public Function unix2time(ByVal u As Integer) As DateTime
        ' Inverse of time2unix to whole seconds: adds to the UTC epoch, then converts to local
        ' time.
        Return unix_epoch.AddSeconds(u).ToLocalTime()
    End Function

    ''' <summary>
    ''' Returns 1 or 0 rather than Boolean, and callers in these modules compare against those two
    ''' values.
    ''' </summary>
    Public Function file_exist(ByVal p As String) As Integer
        If System.IO.File.Exists(p) Then Return 1
        Return 0
    End Function

    Public Function folder_exist(ByVal p As String) As Integer
        If System.IO.Directory.Exists(p) Then Return 1
        Return 0
    End Function

    'ファイルを行ごとに読み込む　ファイルが無ければNothing
    Public Function file2line(ByVal p As String, ByVal enc As String) As String()
        ' A missing file gives Nothing here, while file2str gives "", so callers must check for
        ' Nothing.
        If file_exist(p) = 0 Then Return Nothing
        Return System.IO.File.ReadAllLines(p, System.Text.Encoding.GetEncoding(enc))
    End Function

    'ファイルを文字列として読み込む　ファイルが無ければ""
    Public Function file2str(ByVal p As String, ByVal enc As String) As String
        If file_exist(p) = 0 Then Return ""
        Return System.IO.File.ReadAllText(p, System.Text.Encoding.GetEncoding(enc))
    End Function

    Public Sub str2file(ByVal p As String, ByVal s As String, ByVal enc As String)
        ' Write failures are only logged, so the caller carries on as if the file had been
        ' written.
        Try
            System.IO.File.WriteAllText(p, s, System.Text.Encoding.GetEncoding(enc))
        Catch ex As Exception
            log1write("【エラー】" & p & "の書き込みに失敗しました。" & ex.Message, 0)
        End Try
    End Sub

    Public Sub deletefile(ByVal p As String)
        Try
            If file_exist(p) = 1 Then System.IO.File.Delete(p)
        Catch ex As Exception
            log1write("【エラー】" & p & "の削除に失敗しました。" & ex.Message, 0)
        End Try
    End Sub

    'カレントディレクトリをプログラムのフォルダにする
    Public Sub F_set_ppath4program()
        ' Relative paths used elsewhere, such as movie_ratings.txt, resolve against the program's
        ' folder once this has run.
        System.IO.Directory.SetCurrentDirectory(System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location))
    End Sub

    '全角スペースとタブも取り除くTrim
    Public Function trim8(ByVal s As String) As String
        If s Is Nothing Then Return ""
        ' Only half-width space, ideographic space and tab are removed from both ends; line breaks
        ' are kept.
        Return s.Trim(" "c, "　"c, ControlChars.Tab)
    End Function

    'urlのページを指定の文字コードで取得する　失敗したら""
    Public Function get_html_by_webclient(ByVal url As String, ByVal enc As String, ByVal user_agent As String) As String
        Try
            Using wc As New System.Net.WebClient()
                wc.Headers.Add(System.Net.HttpRequestHeader.UserAgent, user_agent)
                ' The bytes are decoded with the given encoding name, not from the response
                ' headers; any failure, including an unknown encoding name, yields "" after
                ' logging.
                Return System.Text.Encoding.GetEncoding(enc).GetString(wc.DownloadData(url))
            End Using
        Catch ex As Exception
            log1write("【エラー】" & url & "の取得に失敗しました。" & ex.Message, 0)
            Return ""
        End Try
    End Function

    'doEscape=1のとき、まだエスケープされていない正規表現の記号をエスケープする（2回かけても変わらない）
    Public Function escape_seikihyougen(ByVal s As String) As String
        If doEscape <> 1 Then Return s
        Const meta As String = "\.^$*+?()[]{}|"
        Dim sb As New System.Text.StringBuilder()
        Dim i As Integer = 0
        Do While i < s.Length
            ' A backslash already followed by a metacharacter is copied as a pair, which makes a
            ' second pass harmless: "a.b" becomes "a\.b" and "a\.b" stays "a\.b", while a
            ' backslash before anything else, as in "\d", is itself escaped to "\\d".
            If s(i) = "\"c AndAlso i + 1 < s.Length AndAlso meta.IndexOf(s(i + 1)) >= 0 Then
                sb.Append(s, i, 2)
                i += 2
            Else
                If meta.IndexOf(s(i)) >= 0 Then sb.Append("\"c)
                sb.Append(s(i))
                i += 1
            End If
        Loop
        Return sb.ToString
    End Function

    Public Function get_weekday(ByVal d As DateTime) As String
        ' DayOfWeek runs from Sunday = 0 to Saturday = 6 in the same order as this string, so a
        ' Wednesday (3) gives "水".
        Return "日月火水木金土".Substring(d.DayOfWeek, 1)
    End Function

    'URLやファイルを既定のアプリ（ブラウザ等）で開く　MonoのProcess.Start(url)はxdg-openを起動できないのでxdg-openに渡す
    Public Sub open_by_shell(ByVal target As String)
        If Environment.OSVersion.Platform = PlatformID.Unix Then
            ' The target is wrapped in double quotes so a path containing spaces reaches xdg-open
            ' as one argument.
            System.Diagnostics.Process.Start("xdg-open", """" & target & """")
        Else
            System.Diagnostics.Process.Start(target)
        End If
    End Sub

    '隠された文字列の復号（ここでは復号しない）
    Public Function cd1(ByVal s As String) As String
        Return s
    End Function

    'タイトルに録画しない条件のキーワードが含まれるかチェックする関数
    Public Function check_keywords_in_NoReserve(ByVal title As String) As Integer

        Dim i As Integer
        Dim spl() As String

        i = 0
        ' Returns 1 at the first keyword found in the title, and 0 when none match or when the
        ' title or keyword list is empty.
        check_keywords_in_NoReserve = 0
        If title.Length > 0 AndAlso Trim(pickup_words).Length > 0 Then
            ' Ideographic and full-width commas become ASCII commas, so any of the three can
            ' separate keywords.
            spl = pickup_words.Replace("、", ",").Replace("，", ",").Split(","c) '分割した文字列の取得

            If spl Is Nothing = False Then

                For i = 0 To spl.Length - 1

                    ' Each non-empty keyword goes through escape_seikihyougen and is matched as a
                    ' regular expression; empty entries from ",," or a trailing comma are skipped.
                    ' For pickup_words "ニュース、天気" and title "天気予報", the second keyword matches.
                    If spl(i).Length > 0 AndAlso System.Text.RegularExpressions.Regex.IsMatch(title, escape_seikihyougen(spl(i))) Then
                        check_keywords_in_NoReserve = 1
                        Exit For
                    End If
                Next
            End If
        End If

    End Function

End Module
