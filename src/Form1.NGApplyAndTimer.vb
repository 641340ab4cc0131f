' Applies NG settings to the reservation list and handles the form's periodic UI work.
' check_TvRock_program makes three passes over the shared 共通変数.reserve_list: duplicate titles,
' short programs, then NG-word matches. It disables each hit through change_reserve, appends it to
' 共通変数.log_toNoReserve and updates NG word statistics. check_starthour and check_hosokyoku return
' 0 or 1 for hour and station patterns, with "<>" meaning inversion. refresh_grid saves, reloads
' and redraws the word lists and the reserve grid. Timer1_Tick calls refresh_grid once a minute
' and also runs the keyword hover label, pending grid row selections, movie rating annotation and
' the log text box.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Runs the NG passes against the reservation list. With silent = 0 it shows a centred working
    ''' label, redraws grids after each change and ends with a message box. Any other value
    ''' suppresses that UI. When 共通变数.do_cmd = 1 the summary is still built and written to the log
    ''' instead of a message box.
    ''' </summary>
    Private Sub check_TvRock_program(ByVal silent As Integer)
        Dim t As Integer
        Dim tt As Integer
        Dim cnt_log_toNoReserve As Integer
        Dim x As Integer
        Dim doTvRock_wait As Integer
        Dim msgstr As String
        Dim cnt_cange_double As Integer
        Dim cnt_cange_double_fail As Integer
        Dim cnt_disable_minutes As Integer
        Dim cnt_disable_minutes_fail As Integer
        Dim cnt_disable_NGword As Integer
        Dim cnt_disable_NGword_fail As Integer
        Dim double_found As Integer

        If silent = 0 Then
            ' Centres the label on the form. Refresh paints it immediately, because the work below
            ' blocks with Sleep calls and the form would not repaint otherwise.
            LabelWorking.Top = Int(Me.Height / 2) - Int(LabelWorking.Height / 2) - 1
            LabelWorking.Left = Int(Me.Width / 2) - Int(LabelWorking.Width / 2) - 1
            LabelWorking.Visible = True
            LabelWorking.Refresh()
        End If

        ' New log entries are appended after the existing ones, so the counter starts at the
        ' current length. Resetting isNew on the old entries leaves isNew = 1 only on entries
        ' added by this run.
        cnt_log_toNoReserve = 0
        If 共通変数.log_toNoReserve IsNot Nothing Then
            cnt_log_toNoReserve = 共通変数.log_toNoReserve.Length
            'クリア
            For t = 0 To 共通変数.log_toNoReserve.Length - 1
                共通変数.log_toNoReserve(t).isNew = 0
            Next
        End If
        ' Shared by all three passes, so the 共通変数.TvRock_wait pause falls between consecutive
        ' change_reserve calls and never before the first one.
        doTvRock_wait = 0

        ' Any result other than 1 from read_NGword skips all processing; only the working label is
        ' hidden at the end.
        t = read_NGword()

        If t = 1 Then
            '読込済み
            If 共通変数.NGword_list IsNot Nothing Then
                'NGワードあり
                read_OKword()

                ' A list already held in 共通変数.reserve_list is reused and only fetched when absent.
                ' A fetch that yields Nothing is reported by the error branch below.
                If 共通変数.reserve_list Is Nothing Then
                    '予約リストを取得していない場合は取得
                    共通変数.reserve_list = get_TvRock_reserve_all("")
                End If
                If 共通変数.reserve_list IsNot Nothing Then
                    log1write("予約一覧を読み込みました", 0)

                    cnt_cange_double = 0
                    cnt_cange_double_fail = 0
                    cnt_disable_minutes = 0
                    cnt_disable_minutes_fail = 0
                    cnt_disable_NGword = 0
                    cnt_disable_NGword_fail = 0

                    If 共通変数.doDoubleNoReserve = 1 Then
                        'NGワード処理前にこの処理を実行（同一放送局、タイトルの新しい番組は無効化」）
                        For x = 共通変数.reserve_list.Length - 1 To 0 Step -1
                            If 共通変数.reserve_list(x)._enable = "○" Then
                                '後ろから検索
                                If x > 0 Then
                                    '前週の同じ番組（新）をチェック
                                    double_found = 0
                                    For tt = x - 1 To 0 Step -1
                                        If 共通変数.reserve_list(tt)._app = 共通変数.reserve_list(x)._app And 共通変数.reserve_list(tt)._channel = 共通変数.reserve_list(x)._channel _
                                            And 共通変数.reserve_list(tt)._title = 共通変数.reserve_list(x)._title And 共通変数.reserve_list(tt)._enable = "○" _
                                            And 共通変数.reserve_list(x).startt - 共通変数.reserve_list(tt).startt < 594000 Then
                                            double_found = 1
                                            Exit For
                                        End If
                                    Next

                                    If double_found = 1 Then
                                        If doTvRock_wait = 1 Then
                                            System.Threading.Thread.Sleep(共通変数.TvRock_wait)
                                        End If
                                        doTvRock_wait = 1
                                        ' change_reserve returning 1 counts as success. Only then
                                        ' is the entry counted and logged, with indexofstr built
                                        ' from yid and startt.
                                        If change_reserve(x, silent) = 1 Then
                                            log1write("○→× 一週間以内に同一予約有 " & unix2time(共通変数.reserve_list(x).startt) & " " & 共通変数.reserve_list(x)._title, 0)
                                            cnt_cange_double += 1
                                            ' ReDim Preserve grows the shared log array by one
                                            ' slot each time and keeps the earlier entries.
                                            ReDim Preserve 共通変数.log_toNoReserve(cnt_log_toNoReserve)
                                            With 共通変数.log_toNoReserve(cnt_log_toNoReserve)
                                                .nowdate_str = Now.ToString
                                                .modify_str = "○→×"
                                                .startdate_str = unix2time(共通変数.reserve_list(x).startt).ToString
                                                .station = 共通変数.reserve_list(x)._channel
                                                .title = 共通変数.reserve_list(x)._title
                                                .NGword = ""
                                                .NGstation = ""
                                                .NGhour = ""
                                                .indexofstr = 共通変数.reserve_list(x).yid & "_" & 共通変数.reserve_list(x).startt.ToString
                                                .byDouble = 1
                                                .isNew = 1
                                            End With
                                            cnt_log_toNoReserve += 1
                                        Else
                                            log1write("【エラー】同一予約の解消に失敗しました", 0)
                                            cnt_cange_double_fail += 1

                                        End If
                                        ' When not silent, the reserve grid is redrawn after every
                                        ' attempt, whether it succeeded or failed.
                                        If silent = 0 Then
                                            show_grid_reserve()
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    End If

                    ' Runs only when enabled and the threshold is positive. The duration is (endt
                    ' - startt) / 60, truncated to whole minutes. For example, startt 1000 and
                    ' endt 1330 give 5, which is disabled with a threshold of 5 but not with 4.
                    ' The t >= 0 test skips entries whose end is before their start. t is reused
                    ' here from the read_NGword result.
                    If 共通変数.doNoReserveWithinMinChk = 1 And 共通変数.doNoReserveWithinMinVal > 0 Then
                        '指定時間以内の番組の予約を無効化
                        For x = 共通変数.reserve_list.Length - 1 To 0 Step -1
                            If 共通変数.reserve_list(x)._enable = "○" Then
                                t = Int((共通変数.reserve_list(x).endt - 共通変数.reserve_list(x).startt) / 60)
                                If t >= 0 And t <= 共通変数.doNoReserveWithinMinVal Then
                                    If doTvRock_wait = 1 Then
                                        System.Threading.Thread.Sleep(共通変数.TvRock_wait)
                                    End If
                                    doTvRock_wait = 1
                                    If change_reserve(x, silent) = 1 Then
                                        log1write("○→× " & 共通変数.doNoReserveWithinMinVal & "分以内の番組 " & unix2time(共通変数.reserve_list(x).startt) & " " & 共通変数.reserve_list(x)._title, 0)
                                        cnt_disable_minutes += 1
                                        ReDim Preserve 共通変数.log_toNoReserve(cnt_log_toNoReserve)
                                        With 共通変数.log_toNoReserve(cnt_log_toNoReserve)
                                            .nowdate_str = Now.ToString
                                            .modify_str = "○→×"
                                            .startdate_str = unix2time(共通変数.reserve_list(x).startt).ToString
                                            .station = 共通変数.reserve_list(x)._channel
                                            .title = 共通変数.reserve_list(x)._title
                                            .NGword = ""
                                            .NGstation = ""
                                            .NGhour = ""
                                            .indexofstr = 共通変数.reserve_list(x).yid & "_" & 共通変数.reserve_list(x).startt.ToString
                                            .byDouble = 1
                                            .isNew = 1
                                        End With
                                        cnt_log_toNoReserve += 1
                                    Else
                                        log1write("【エラー】" & 共通変数.doNoReserveWithinMinVal & "分以内の番組予約の解消に失敗しました", 0)
                                        cnt_disable_minutes_fail += 1

                                    End If
                                    If silent = 0 Then
                                        show_grid_reserve()
                                    End If

                                End If
                            End If
                        Next
                    End If

                    ' check_Hit_NGword gives the index of the matching 共通変数.NGword_list entry, and
                    ' that index is used below. A negative value means no match and leaves the
                    ' entry alone.
                    For x = 0 To 共通変数.reserve_list.Length - 1
                        If 共通変数.reserve_list(x)._enable = "○" Then
                            t = check_Hit_NGword(共通変数.reserve_list(x))
                            If t >= 0 Then
                                If doTvRock_wait = 1 Then
                                    System.Threading.Thread.Sleep(共通変数.TvRock_wait)
                                End If
                                doTvRock_wait = 1
                                If change_reserve(x, silent) = 1 Then
                                    ' Hit count, last-hit fields and the expiry extension are
                                    ' updated only when disabling succeeded.
                                    log1write("○→× NGワード 「" & 共通変数.NGword_list(t).NGword & "」 [" & 共通変数.NGword_list(t).NGstation & "] (" & 共通変数.NGword_list(t).NGhour & ") " & 共通変数.reserve_list(x)._title, 0)
                                    共通変数.NGword_list(t).hit_count += 1
                                    共通変数.NGword_list(t).Last_hit_title = 共通変数.reserve_list(x)._title
                                    共通変数.NGword_list(t).last_hit_time = time2unix(Now())

                                    ' A positive limit_time is moved forward when fewer than
                                    ' NGwordAddDay days remain. With NGwordAddDay = 30 and 10 days
                                    ' left it becomes now plus 30 days, while 40 days left is kept
                                    ' as is. A limit_time of 0 or less is never changed.
                                    If 共通変数.NGword_list(t).limit_time > 0 Then
                                        tt = time2unix(Now())
                                        If 共通変数.NGword_list(t).limit_time - tt < 86400 * 共通変数.NGwordAddDay Then
                                            共通変数.NGword_list(t).limit_time = tt + 86400 * 共通変数.NGwordAddDay
                                            log1write("NGワード　" & 共通変数.NGword_list(t).NGword & " の有効期限を" & unix2time(共通変数.NGword_list(t).limit_time) & "まで延長しました", 0)
                                        End If
                                    End If
                                    cnt_disable_NGword += 1
                                    ReDim Preserve 共通変数.log_toNoReserve(cnt_log_toNoReserve)
                                    With 共通変数.log_toNoReserve(cnt_log_toNoReserve)
                                        .nowdate_str = Now.ToString
                                        .modify_str = "○→×"
                                        .startdate_str = unix2time(共通変数.reserve_list(x).startt).ToString
                                        .station = 共通変数.reserve_list(x)._channel
                                        .title = 共通変数.reserve_list(x)._title
                                        .NGword = 共通変数.NGword_list(t).NGword
                                        .NGstation = 共通変数.NGword_list(t).NGstation
                                        .NGhour = 共通変数.NGword_list(t).NGhour
                                        .indexofstr = 共通変数.reserve_list(x).yid & "_" & 共通変数.reserve_list(x).startt.ToString
                                        .byDouble = 0
                                        .isNew = 1
                                    End With
                                    cnt_log_toNoReserve += 1

                                Else
                                    log1write("【エラー】NGワードでの予約無効化に失敗しました。NGワード 「" & 共通変数.NGword_list(t).NGword & "」 [" & 共通変数.NGword_list(t).NGstation & "] (" & 共通変数.NGword_list(t).NGhour & ") " & 共通変数.reserve_list(x)._title, 0)
                                    cnt_disable_NGword_fail += 1

                                End If
                                If silent = 0 Then
                                    show_grid_reserve()
                                    DataGridViewReserve.Refresh()
                                End If

                            End If
                        End If
                    Next

                    ' The NG grid is redrawn once at the end, since hit counts, last-hit fields
                    ' and limits may have changed during the pass.
                    If silent = 0 Then
                        show_grid_NGword()
                        DataGridViewNGword.Refresh()
                    End If

                    log1write("NG設定適用処理が完了しました", 0)
                    ' Each category line appears only when it had at least one success or failure;
                    ' with none, the no-change text is used. Example: 2 duplicates resolved and 1
                    ' failure gives "二重予約解消：2件（失敗：1件）".
                    If silent = 0 Or 共通変数.do_cmd = 1 Then
                        msgstr = ""
                        If cnt_cange_double > 0 Or cnt_cange_double_fail > 0 Then
                            msgstr = msgstr & "二重予約解消：" & cnt_cange_double & "件"
                            If cnt_cange_double_fail > 0 Then
                                msgstr = msgstr & "（失敗：" & cnt_cange_double_fail & "件）"
                            End If
                            msgstr = msgstr & vbCrLf
                        End If
                        If cnt_disable_minutes > 0 Or cnt_disable_minutes_fail > 0 Then
                            msgstr = msgstr & 共通変数.doNoReserveWithinMinVal.ToString & "分以内予約解消：" & cnt_disable_minutes & "件"
                            If cnt_disable_minutes_fail > 0 Then
                                msgstr = msgstr & "（失敗：" & cnt_disable_minutes_fail & "件）"
                            End If
                            msgstr = msgstr & vbCrLf
                        End If
                        If cnt_disable_NGword > 0 Or cnt_disable_NGword_fail > 0 Then
                            msgstr = msgstr & "NGワードによる無効化：" & cnt_disable_NGword & "件"
                            If cnt_disable_NGword_fail > 0 Then
                                msgstr = msgstr & "（失敗：" & cnt_disable_NGword_fail & "件）"
                            End If
                            msgstr = msgstr & vbCrLf
                        End If
                        If msgstr.Length = 0 Then
                            msgstr = "変更はありませんでした"
                        End If

                        ' Hidden before the summary is shown. The check at the end of the method
                        ' hides it on the other paths.
                        LabelWorking.Visible = False
                        If 共通変数.do_cmd = 1 Then
                            log1write("NG設定適用処理が完了しました" & vbCrLf & vbCrLf & msgstr, 0)
                        Else
                            MsgBox("NG設定適用処理が完了しました" & vbCrLf & vbCrLf & msgstr)
                        End If


                    End If

                Else
                    log1write("【エラー】TvRock番組表予約一覧の読み込みに失敗しました", 0)
                End If

            Else
                log1write("NGワードがありません。NG処理は行いませんでした", 0)

            End If

        End If

        If silent = 0 Then
            LabelWorking.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Returns 1 when starthour matches the pattern in dhours, else 0. Items are separated by
    ''' commas, "|", " or " or " OR ". An item "a-b" is an inclusive range, and a single number must
    ''' equal starthour. A "&lt;&gt;" anywhere in the string inverts the whole result.
    ''' </summary>
    Private Function check_starthour(ByVal starthour As Integer, ByVal dhours As String) As Integer
        '指定した時間が命中するか調べる
        'dhours "15,20-21,22<>"

        Dim rtn_cnt As Integer
        Dim x As Integer
        Dim tstr As String
        Dim tary() As String
        Dim tary2() As String
        Dim t_min As Integer
        Dim t_max As Integer
        Dim invert As Integer

        rtn_cnt = 0
        x = 0
        dhours = dhours.Replace("|", ",")
        dhours = dhours.Replace(" or ", ",").Replace(" OR ", ",")

        invert = 0
        If dhours.IndexOf("<>") >= 0 Then
            '  逆引きセット
            invert = 1
            dhours = dhours.Replace("<>", "")
        End If

        ' The empty tokens produced by the added commas are skipped by the length check in the
        ' loop.
        If dhours.IndexOf("-") > 0 Then
            dhours = "," & dhours & ","
        End If
        tary = dhours.Split(",")

        For x = 0 To tary.Length - 1
            If Trim(tary(x)).Length > 0 Then
                ' A dash at position 0 does not make a range, so "-5" is read as a single value.
                If tary(x).IndexOf("-") > 0 Then
                    tary2 = tary(x).Split("-")
                    If tary2.Length = 2 Then
                        ' A bound that is not numeric stays -1.
                        t_min = -1
                        t_max = -1
                        If IsNumeric(tary2(0).Trim) Then
                            t_min = Val(tary2(0).Trim)
                        End If
                        If IsNumeric(tary2(1).Trim) Then
                            t_max = Val(tary2(1).Trim)
                        End If
                        ' When the minimum exceeds the maximum, the range wraps: "22-3" matches 23
                        ' and 1 but not 10. With "20-" the maximum stays -1, so only hours from 20
                        ' up match.
                        If t_max >= t_min Then
                            If starthour >= t_min And starthour <= t_max Then
                                rtn_cnt += 1
                            End If
                        Else
                            If starthour >= t_min Or starthour <= t_max Then
                                rtn_cnt += 1
                            End If
                        End If

                    Else
                        ' Items with more than one dash are logged and count as no match.
                        log1write("【エラー】時間指定が不正です。" & dhours, 0)
                    End If

                Else
                    tstr = Trim(tary(x))
                    If starthour = Val(tstr) Then
                        rtn_cnt += 1
                    End If
                End If
            End If
        Next

        ' Inversion followed by clamping gives exactly 0 or 1. For example, "22<>" with starthour
        ' 22 matches once and returns 0, while starthour 8 returns 1.
        If invert = 1 Then
            If rtn_cnt > 0 Then
                rtn_cnt = 0
            Else
                rtn_cnt = 1
            End If
        End If
        If rtn_cnt > 0 Then
            rtn_cnt = 1
        End If

        check_starthour = rtn_cnt

    End Function

    ''' <summary>
    ''' Returns 1 when hosokyoku equals one of the trimmed names in checkstr, else 0. It uses the
    ''' same separators and "&lt;&gt;" inversion as check_starthour. Example: "A,B" with "B" gives
    ''' 1, and "&lt;&gt;A,B" with "B" gives 0.
    ''' </summary>
    Private Function check_hosokyoku(ByVal hosokyoku As String, ByVal checkstr As String) As Integer
        '指定した放送局と命中するか調べる
        'checkstr "NHK,TBS"

        Dim rtn_cnt As Integer
        Dim x As Integer
        Dim tary() As String
        Dim invert As Integer

        rtn_cnt = 0
        x = 0
        checkstr = checkstr.Replace("|", ",")
        checkstr = checkstr.Replace(" or ", ",").Replace(" OR ", ",")

        invert = 0
        If checkstr.IndexOf("<>") >= 0 Then
            '  逆引きセット
            invert = 1
            checkstr = checkstr.Replace("<>", "")
        End If
        tary = checkstr.Split(",")
        For x = 0 To tary.Length - 1
            If Len(Trim(tary(x))) > 0 Then
                If hosokyoku = Trim(tary(x)) Then
                    rtn_cnt += 1
                    Exit For
                End If
            End If
        Next

        If invert = 1 Then
            If rtn_cnt > 0 Then
                rtn_cnt = 0
            Else
                rtn_cnt = 1
            End If
        End If

        If rtn_cnt > 0 Then
            rtn_cnt = 1
        End If

        check_hosokyoku = rtn_cnt

    End Function

    ''' <summary>
    ''' With reserve_only = 0 the word lists are written out, dropped from memory, read back and
    ''' redrawn. Writing comes first so the in-memory lists are not discarded unsaved. The reserve
    ''' grid is redrawn in every case.
    ''' </summary>
    Private Sub refresh_grid(Optional ByVal reserve_only As Integer = 0)
        If reserve_only = 0 Then
            write_NGword()
            write_OKword()

            共通変数.NGword_list = Nothing
            共通変数.OKword_list = Nothing

            read_NGword()
            show_grid_NGword()
            read_OKword()
            show_grid_OKword()
        End If

        show_grid_reserve()
        log1write("予約一覧が更新されました", 0)

    End Sub


    ''' <summary>
    ''' Does its work only at certain points: per-minute and per-second changes for the grid
    ''' refresh, and pending request fields set elsewhere for row selection and movie annotation.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Dim ndate As Date
        Dim n As Integer
        Dim t As Integer


        ndate = Now()
        n = time2unix(Now())

        ' timer_grid_refreshed is cleared at each new minute. The refresh then runs at most once
        ' per minute, at the first second change from second 2 onward. While reserveOnOff_doing is
        ' nonzero it is skipped and retried on the next second.
        t = Minute(ndate)
        If t <> last_min Then
            last_min = t
            timer_grid_refreshed = 0
        End If

        If n <> last_utime Then
            last_utime = n

            If Second(ndate) >= 2 And timer_grid_refreshed = 0 Then
                If reserveOnOff_doing = 0 Then
                    timer_grid_refreshed = 1
                    refresh_grid(1)
                End If
            End If
        End If

        ' The keyword label lasts until LabelKeyword_limit_utime; once that passes, or when no
        ' limit is set, its state is cleared. Before then, it is hidden if the cursor has moved
        ' more than 10 pixels on either axis from LabelKeyword_x/y. Otherwise it is drawn 28
        ' pixels above and 12 to the right of that point.
        If n > LabelKeyword_limit_utime Or LabelKeyword_limit_utime = 0 Then
            LabelKeyword_limit_utime = 0
            LabelKeyword_keyword = ""
            LabelKeyword.Visible = False
        Else

            If Math.Abs(Cursor.Position.X - LabelKeyword_x) > 10 Or Math.Abs(Cursor.Position.Y - LabelKeyword_y) > 10 Then
                LabelKeyword.Visible = False
            Else
                If LabelKeyword_keyword.Length > 0 Then
                    LabelKeyword.Top = LabelKeyword_y - 28
                    LabelKeyword.Left = LabelKeyword_x + 12
                    LabelKeyword.Text = LabelKeyword_keyword
                    LabelKeyword.Visible = True
                    LabelKeyword.BringToFront()
                Else
                    LabelKeyword.Visible = False
                End If
            End If
        End If


        ' A nonempty NGword_s0, s1 or s3 is a pending NG row selection. A nonempty s2 or s4 means
        ' the stored station or hour pattern carries a "<>" prefix, so the prefix is added back
        ' before comparing. The request fields are cleared first, so each request is handled once.
        If NGword_s0.Length > 0 Or NGword_s1.Length > 0 Or NGword_s3.Length > 0 Then
            'NGワード行反転
            Dim t_s0 As String
            Dim t_s1 As String
            Dim t_s2 As String
            Dim t_s3 As String
            Dim t_s4 As String
            Dim t_sx As Integer
            Dim i As Integer
            Dim j As Integer
            t_s0 = NGword_s0
            t_s1 = NGword_s1
            t_s2 = NGword_s2
            t_s3 = NGword_s3
            t_s4 = NGword_s4
            t_sx = NGword_sx
            If t_s2.Length > 0 Then t_s1 = "<>" & t_s1
            If t_s4.Length > 0 Then t_s3 = "<>" & t_s3

            NGword_s0 = ""
            NGword_s1 = ""
            NGword_s2 = ""
            NGword_s3 = ""
            NGword_s4 = ""
            NGword_s5 = ""

            j = -1
            For i = 0 To 共通変数.NGword_list.Length - 1
                If 共通変数.NGword_list(i).NGword = t_s0 And _
                    共通変数.NGword_list(i).NGstation = t_s1 _
                    And 共通変数.NGword_list(i).NGhour = t_s3 Then
                    j = i
                    Exit For
                End If
            Next
            ' Selects column t_sx of the first matching row and scrolls so the row above it is at
            ' the top, or the row itself when it is the first.
            If j >= 0 Then
                DataGridViewNGword.CurrentCell = DataGridViewNGword.Item(t_sx, j)
                If j > 0 Then
                    DataGridViewNGword.FirstDisplayedScrollingRowIndex = j - 1
                Else
                    DataGridViewNGword.FirstDisplayedScrollingRowIndex = j
                End If

            End If

        End If

        ' Same one-shot selection for the OK word grid, matched on the word text alone. OKword_s1
        ' is compared as a number here.
        If OKword_s0.Length > 0 Or OKword_s1 > 0 Then
            'ｏｋワード行反転
            Dim t_s0 As String
            Dim t_sx As Integer
            Dim i As Integer
            Dim j As Integer
            t_s0 = OKword_s0
            t_sx = OKword_sx
            OKword_s0 = ""
            OKword_s1 = 0

            j = -1
            For i = 0 To 共通変数.OKword_list.Length - 1
                If 共通変数.OKword_list(i).OKword = t_s0 Then
                    j = i
                    Exit For
                End If
            Next
            If j >= 0 Then
                DataGridViewOKword.CurrentCell = DataGridViewOKword.Item(t_sx, j)
                If j > 0 Then
                    DataGridViewOKword.FirstDisplayedScrollingRowIndex = j - 1
                Else
                    DataGridViewOKword.FirstDisplayedScrollingRowIndex = j
                End If
            End If

        End If

        'movie star
        If do_movie_grid_update > 0 Then
            ' Scans column 10 of the reserve grid. A row whose text contains one of the
            ' film-related words is passed to add_movie_rating, for the first rating with a
            ' nonempty rating_str whose title appears in the text. Text that already has a "." and
            ' a ★ or ☆ after position 0 is left unchanged.
            If DataGridViewReserve.Rows.Count > 0 And movie_ratings IsNot Nothing Then
                Dim x As Integer
                For x = 0 To DataGridViewReserve.Rows.Count - 1
                    Dim jkstr As String
                    Dim y As Integer
                    Dim tstr As String
                    jkstr = Me.DataGridViewReserve.Rows(x).Cells(10).Value & ""
                    If jkstr.IndexOf("映画") >= 0 Or jkstr.IndexOf("シネマ") >= 0 Or jkstr.IndexOf("ロード") >= 0 Or jkstr.IndexOf("劇場") >= 0 Then
                        For y = 0 To movie_ratings.Length - 1
                            If movie_ratings(y).rating_str.Length > 0 Then
                                If jkstr.IndexOf(movie_ratings(y).title) >= 0 Then
                                    If jkstr.IndexOf(".") > 0 And (jkstr.IndexOf("★") > 0 Or jkstr.IndexOf("☆") > 0) Then
                                    Else
                                        tstr = add_movie_rating(jkstr, 0, 6, 0)
                                        Me.DataGridViewReserve.Rows(x).Cells(10).Value = tstr
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
            End If
            ' The flag is reset even when nothing was updated, so each request triggers one scan.
            do_movie_grid_update = 0
        End If

        ' log1_dummy holds the last text shown, so the text box is rebuilt only when log1 has
        ' changed since the previous tick.
        If log1 <> log1_dummy Then
            log1_dummy = log1
            TextBoxLog.SuspendLayout()

            TextBoxLog.Text = ""
            TextBoxLog.AppendText(log1)
            TextBoxLog.ResumeLayout()

        End If


    End Sub

End Class
