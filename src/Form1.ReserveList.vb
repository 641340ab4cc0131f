' Builds and shows the reservation grid from a recorder's HTML reservation page and any other
' configured reservation sources. The parser either downloads the page or takes it as an argument.
' It splits the page into one slice per reservation row, reads dates, status marks and links into
' spReserve3structure entries, and returns them sorted. show_grid_reserve compares that result
' with the previous reserve_list, warns about changed enable marks, stores the new list and paints
' each row through F_set_grid. F_set_grid writes a cell only when its text or colors differ from
' the grid_dummy cache, so grid_dummy must stay sized to the grid's rows.
Imports System.Windows.Forms
Imports System.Text.RegularExpressions
Imports System.Text
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Runtime.InteropServices


Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Refreshes the grid from a fresh parse. Any entry present in both the old and new lists whose
    ''' enable mark changed goes into one message, which is logged and shown. The new list then
    ''' replaces reserve_list, and rows are added or removed to match its length. Each row's colors
    ''' and tooltips are chosen before its eleven cells are written.
    ''' </summary>
    Private Sub show_grid_reserve()
        ' Taken once, so every row's recording check uses the same instant.
        Dim now_unix As Integer = time2unix(Now)
        Try
            ' Re-entry guard: while a refresh is running, a nested call does nothing. Normal
            ' completion, the row-count Catch and the outer Catch put the flag back to 0.
            If show_grid_reserve_doing = 0 Then
                show_grid_reserve_doing = 1
                Dim tmp_msg As String = ""
                Dim spr As spReserve3structure() = get_TvRock_reserve_all()
                ' The comparison runs only when both an old and a new list exist, so the first
                ' load never warns.
                If spr IsNot Nothing And reserve_list IsNot Nothing Then
                    For i As Integer = 0 To spr.Length - 1
                        ' Matches by yid. The result depends on how the structure compares itself
                        ' with a string.
                        Dim index As Integer = Array.IndexOf(reserve_list, spr(i).yid)
                        If index >= 0 Then
                            If reserve_list(index)._enable <> spr(i)._enable Then
                                tmp_msg &= reserve_list(index)._enable & "→" & spr(i)._enable & " " & reserve_list(index)._yoyakunichiji & " " & reserve_list(index)._title & "の予約状況が変化しています。" & vbCrLf
                            End If
                        End If
                    Next
                End If
                If tmp_msg.Length > 0 Then
                    log1write("【警告】予約状況が変更されています" & vbCrLf & tmp_msg, 0)
                    MsgBox(tmp_msg)
                End If

                ' From here on the new list is the baseline for the next comparison, even if
                ' painting fails below.
                reserve_list = spr
                If reserve_list IsNot Nothing Then
                    ' Keeps the cell cache at 12 columns by two more rows than the list. Preserve
                    ' keeps the cached values of surviving rows, so their unchanged cells are not
                    ' rewritten.
                    ReDim Preserve grid_dummy(11, reserve_list.Length + 1)

                    DataGridViewReserve.SuspendLayout()
                    Try
                        Dim old As Integer = DataGridViewReserve.Rows.Count
                        If old < reserve_list.Length Then
                            DataGridViewReserve.Rows.Add(reserve_list.Length - old)
                        ElseIf old > reserve_list.Length Then
                            ' Rows are removed from the end one at a time. After each removal the
                            ' cached text at the removed row index is emptied, so if that row
                            ' comes back, its new text no longer matches the cache and gets
                            ' written.
                            Do While old > reserve_list.Length
                                DataGridViewReserve.Rows.RemoveAt(old - 1)
                                old = DataGridViewReserve.Rows.Count
                                ' Columns 0 to 10 are the eleven cells written below.
                                For i As Integer = 0 To 10
                                    If old <= grid_dummy.GetUpperBound(1) Then
                                        grid_dummy(i, old).text = ""
                                    End If
                                Next
                            Loop
                        End If
                    Catch ex As Exception
                        ' On failure the layout is resumed, the guard is cleared and painting is
                        ' skipped. reserve_list has already been replaced by then.
                        log1write("【エラー】DataGridViewList列数調整中にエラーが発生しました。画面更新は中断されました。" & ex.Message, 0)
                        DataGridViewReserve.ResumeLayout(False)
                        show_grid_reserve_doing = 0
                        Exit Sub
                    End Try
                    For i As Integer = 0 To reserve_list.Length - 1
                        ' Tooltips are cleared first so a row reused for another entry does not
                        ' keep the previous entry's text.
                        DataGridViewReserve.Rows(i).Cells(0).ToolTipText = ""
                        DataGridViewReserve.Rows(i).Cells(7).ToolTipText = ""
                        DataGridViewReserve.Rows(i).Cells(8).ToolTipText = ""
                        '配色
                        '■通常の色
                        Dim fc As Color = New System.Drawing.ColorConverter().ConvertFromString(ForeColor_Default)
                        Dim bc As Color = New System.Drawing.ColorConverter().ConvertFromString(BackColor_Default)
                        ' Color precedence: default colors, then the no-reserve background for
                        ' "×", then the recording background, which wins over it.
                        If reserve_list(i)._enable = "×" Then
                            bc = New System.Drawing.ColorConverter().ConvertFromString(BackColor_NoReserve)
                        End If
                        ' And binds tighter than Or, so a row is colored as recording when its
                        ' mark is "実" or when now lies in [startt, endt). Example: with startt
                        ' 1000 and endt 2000, now 2000 is not recording.
                        If reserve_list(i)._yoyaku_str = "実" Or now_unix >= reserve_list(i).startt And now_unix < reserve_list(i).endt Then
                            bc = New System.Drawing.ColorConverter().ConvertFromString(BackColor_Recording)
                        End If
                        ' bc_mid is copied before the duplicate colors are applied, and only
                        ' column 0 uses it. So the number cell keeps the no-reserve or recording
                        ' background, or the modified color below, while the other cells may take
                        ' the duplicate background.
                        Dim bc_mid As Color = bc
                        ' NoReserveByNGword is only filled for "×" entries found in the
                        ' cancellation log. "byDouble" gets the duplicate-cancel tooltip.
                        ' Otherwise the word, station and hour, joined by "_-_", are shown
                        ' separated by two spaces.
                        If reserve_list(i).NoReserveByNGword.Length > 0 Then
                            If reserve_list(i).NoReserveByNGword_isNew = 1 Then
                                bc_mid = New System.Drawing.ColorConverter().ConvertFromString(BackColor_modifyed)
                            End If
                            fc = New System.Drawing.ColorConverter().ConvertFromString(Forecolor_NoReserve_by_NGword)
                            If reserve_list(i).NoReserveByNGword = "byDouble" Then
                                DataGridViewReserve.Rows(i).Cells(0).ToolTipText = "【同一予約解除】"
                                DataGridViewReserve.Rows(i).Cells(8).ToolTipText = "【同一予約解除】"
                            Else
                                DataGridViewReserve.Rows(i).Cells(0).ToolTipText = "【NGワード】 " & reserve_list(i).NoReserveByNGword.Replace("_-_", "  ")
                                DataGridViewReserve.Rows(i).Cells(8).ToolTipText = "【NGワード】 " & reserve_list(i).NoReserveByNGword.Replace("_-_", "  ")
                            End If

                        End If

                        '■通常の色に上書き
                        If reserve_list(i).IsHitKeywordInNoReserve = 1 Then
                            fc = New System.Drawing.ColorConverter().ConvertFromString(ForeColor_CheckInNoReserve)
                        End If

                        ' Applied last, so duplicate colors override both the NG-word and keyword
                        ' foreground colors.
                        If reserve_list(i).IsDouble = 1 Then
                            fc = New System.Drawing.ColorConverter().ConvertFromString(ForeColor_Double)
                            bc = New System.Drawing.ColorConverter().ConvertFromString(BackColor_Double)
                        End If
                        F_set_grid(0, i, reserve_list(i)._num, fc, bc_mid)
                        F_set_grid(1, i, reserve_list(i)._enable, fc, bc)
                        F_set_grid(2, i, reserve_list(i)._computer, fc, bc)
                        F_set_grid(3, i, reserve_list(i)._device, fc, bc)
                        F_set_grid(4, i, reserve_list(i)._refollow, fc, bc)
                        F_set_grid(5, i, reserve_list(i)._ended, fc, bc)
                        F_set_grid(6, i, reserve_list(i)._yoyaku_str, fc, bc)
                        F_set_grid(7, i, reserve_list(i)._kensaku, fc, bc)
                        F_set_grid(8, i, reserve_list(i)._yoyakunichiji, fc, bc)
                        F_set_grid(9, i, reserve_list(i)._channel, fc, bc)
                        ' Titles containing any of these words pass through add_movie_rating for
                        ' display only; the stored title is unchanged.
                        Dim usetitle As String = reserve_list(i)._title
                        If usetitle.IndexOf("映画") >= 0 Or usetitle.IndexOf("シネマ") >= 0 Or usetitle.IndexOf("ロード") >= 0 Or usetitle.IndexOf("劇場") >= 0 Then
                            usetitle = add_movie_rating(usetitle, 0, 6, 0)
                        End If
                        F_set_grid(10, i, usetitle, fc, bc)
                    Next

                    'カーソル選択を解除
                    DataGridViewReserve.ResumeLayout(False)
                    ' Clears selection so no row appears selected after a refresh.
                    DataGridViewReserve.ClearSelection()
                Else
                    ' With no reservations at all, the grid is emptied, and so is its cell cache,
                    ' so the next list is written in full.
                    DataGridViewReserve.Rows.Clear()
                    ' With no reservations at all, the cache shrinks to match the emptied grid, so
                    ' the next list is written in full.
                    ReDim grid_dummy(11, 1)
                End If
                show_grid_reserve_doing = 0
            End If
        Catch ex As Exception
            log1write("【エラー】予約一覧描画中にエラーが発生しました。" & ex.Message, 0)
            show_grid_reserve_doing = 0
        End Try

    End Sub
    ''' <summary>
    ''' Writes one cell (column x, row y) and its colors, using grid_dummy(x, y) as the record of
    ''' what was last written, so y must be a valid row and cache index. Missing colors fall back to
    ''' textcolor and cellbackcolor. NG_invisible = 1 sets the text color to the background, which
    ''' hides the text. Errors are logged with the coordinates and otherwise ignored.
    ''' </summary>
    Public Sub F_set_grid(x As Integer, y As Integer, text As String, Optional fc As Object = Nothing, Optional bc As Object = Nothing, Optional NG_invisible As Integer = 0)
        Try
            Dim need_change_text As Integer = 0
            ' A column 5 pixels wide or narrower shows a single space and is always rewritten,
            ' bypassing the cache check.
            If DataGridViewReserve.Columns(x).Width <= 5 Then
                text = " "
                need_change_text = 1
            End If
            If fc = Nothing Then
                fc = textcolor
            End If
            If bc = Nothing Then
                bc = cellbackcolor
            End If
            If NG_invisible = 1 Then
                fc = bc
            End If
            ' Any difference in text, foreground or background rewrites all three and updates the
            ' cache. Otherwise the cell is left untouched.
            If need_change_text = 1 Or text <> grid_dummy(x, y).text Or CType(fc, Color) <> grid_dummy(x, y).fc Or CType(bc, Color) <> grid_dummy(x, y).bc Then
                DataGridViewReserve.Rows(y).Cells(x).Value = text
                DataGridViewReserve.Item(x, y).Style.ForeColor = fc
                DataGridViewReserve.Item(x, y).Style.BackColor = bc
                ' Null text is cached as an empty string.
                grid_dummy(x, y).text = If(text, "")
                grid_dummy(x, y).fc = fc
                grid_dummy(x, y).bc = bc
            End If

        Catch ex As Exception
            log1write("【エラー】グリッド描画中にエラーが発生しました(" & x.ToString & ":" & y.ToString & ") " & ex.Message, 0)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the parsed reservations, or Nothing when none were found. Passing html of 1000
    ''' characters or more parses that text instead of downloading. Each row lies between one "&lt;a
    ''' href="list?" link and the next. Rows with unusable dates, or without a channel or yid, are
    ''' dropped.
    ''' </summary>
    Private Function get_TvRock_reserve_all(Optional html As String = "") As spReserve3structure()
        Dim cnt As Integer
        Dim spreserve3() As spReserve3structure = Nothing
        Dim now_unix As Integer = time2unix(Now)
        Dim tmpstring As String = ""
        ' The page is read only when the list URL is longer than 10 characters; otherwise only the
        ' other sources below contribute.
        If TvRock_list_URL.Length > 10 Then
            ' Text shorter than 1000 characters counts as no page, and a download of that size
            ' counts as a failure.
            If html.Length < 1000 Then
                html = get_html_by_webclient(TvRock_list_URL, "shift_jis", "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 5.1; Trident/4.0; .NET CLR 2.0.50727; .NET CLR 3.0.04506.30; .NET CLR 3.0.04506.648)")
                If html.Length > 1000 Then
                    log1write("TvRock予約一覧を読み込みました", 0)
                End If
            End If
            If html.Length > 1000 Then
                ' Both header texts must appear past position 0 for the page to be accepted.
                If html.IndexOf("自動検索予約リスト") > 0 And html.IndexOf("予約日時") > 0 Then
                    ' Parsing starts at the first row link after the channel column header, so
                    ' header links are skipped. i2 is the next row link, or the end of the page
                    ' for the last row.
                    Dim i1 As Integer = html.IndexOf("<small>チャンネル</small>", 0)
                    i1 = html.IndexOf("<a href=""list?", i1 + 1)
                    Dim i2 As Integer = html.IndexOf("<a href=""list?", i1 + 1)
                    If i2 < 0 Then
                        i2 = html.Length - 1
                    End If
                    Do While i1 >= 0 And i2 > i1
                        Dim line As String = html.Substring(i1, i2 - i1)    '行データを抜き出す
                        Dim p1 As Integer = 0
                        Dim p2 As Integer = line.Length - 1
                        ' The first link text is the enable mark, and the first bold text is the
                        ' title.
                        Dim strEnable As String = Instr_pickup(line, """>", "</a>", p1, p2)
                        Dim strTitle As String = Instr_pickup(line, "<b>", "</b>", p1, p2)

                        ' When the bold text is a date range rather than a title, the title is
                        ' taken from the next bold text after the "～".
                        If strTitle.IndexOf("月") > 0 And strTitle.IndexOf("日") > 0 And strTitle.IndexOf("～") > 0 Then
                            Dim p1_datestr As Integer = line.IndexOf("～", p1)
                            If p1_datestr > 0 And p1_datestr < p2 Then
                                strTitle = Instr_pickup(line, "<b>", "</b>", p1_datestr, p2)
                            End If
                        End If

                        Dim strYid As String = Instr_pickup(line, "<a href=""list?i=", "&", p1, p2)
                        Dim strChannel As String = Instr_pickup(line, "q=", """", p1, p2)
                        ' spstr is moved to the ">" just before the date text. It first finds the
                        ' ") " after p1, then the last ">" before it.
                        Dim spstr As Integer = line.IndexOf(") ", p1)
                        spstr = line.LastIndexOf(">", spstr + 1)

                        If spstr > p1 And spstr < p2 Then

                            ' The date text is wrapped in ">" and "<" so month, day and times can
                            ' be cut with the same markers. Example: ">12月31日(土) 25:30～26:00<"
                            ' gives month 12, day 31, start "25:30" and end "26:00".
                            Dim dispeven_lin As String = ">" & Instr_pickup(line, ">", "<", spstr, p2) & "<"
                            Dim next_day1 As Integer = 0
                            Dim next_day2 As Integer = 0
                            Dim month1 As Integer = Val(Instr_pickup(dispeven_lin, ">", "月", 0, Integer.MaxValue))
                            Dim day1 As Integer = Val(Instr_pickup(dispeven_lin, "月", "日", 0, Integer.MaxValue))
                            Dim hourms1 As String = Instr_pickup(dispeven_lin, ") ", "～", 0, Integer.MaxValue)
                            ' Hours of 24 or more are shifted back by 24 and flagged to add a day,
                            ' so "25:30" becomes "1:30" on the next day.
                            If Val(hourms1) >= 24 Then
                                hourms1 = FixHourOver24(hourms1)
                                next_day1 = 1
                            End If
                            Dim hourms2 As String = Instr_pickup(dispeven_lin, "～", "<", 0, Integer.MaxValue)
                            If Val(hourms2) >= 24 Then
                                hourms2 = FixHourOver24(hourms2)
                                next_day2 = 1
                            End If
                            ' The page carries no year, so the current year is assumed and
                            ' corrected below.
                            Dim base_year As String = Year(Now).ToString
                            Dim timestr1 As String = base_year & "/" & month1 & "/" & day1 & " " & hourms1
                            Dim timestr2 As String = base_year & "/" & month1 & "/" & day1 & " " & hourms2
                            Dim timed1 As Date
                            Dim timed2 As Date
                            Dim st As Integer = 0
                            Dim et As Integer = 0
                            Try
                                timed1 = CDate(timestr1)
                                If next_day1 = 1 Then
                                    timed1 = DateAdd(DateInterval.Day, 1, timed1)
                                End If
                                timed2 = CDate(timestr2)
                                If next_day2 = 1 Then
                                    timed2 = DateAdd(DateInterval.Day, 1, timed2)
                                End If
                                st = time2unix(timed1)
                                et = time2unix(timed2)
                                ' A time more than 180 days (86400*30*6 seconds) in the past is
                                ' taken to belong to next year. For example, a "1月5日" row read on
                                ' 30 December first parses into the current January and is moved a
                                ' year ahead.
                                If st < now_unix - (86400 * 30 * 6) Then
                                    timed1 = DateAdd(DateInterval.Year, 1, timed1)
                                    st = time2unix(timed1)
                                End If
                                If et < now_unix - (86400 * 30 * 6) Then
                                    timed2 = DateAdd(DateInterval.Year, 1, timed2)
                                    et = time2unix(timed2)
                                End If

                                ' An end earlier than the start means the program crosses
                                ' midnight, so "23:30～0:30" gets one day added to the end.
                                Do While et < st
                                    et += 86400
                                Loop
                            Catch ex As Exception
                                ' If parsing fails, st and et stay 0 and the row is dropped by the
                                ' check below.
                                log1write("【エラー】不正な日付です。" & strTitle & " d1_str=" & timestr1 & " d2_str=" & timestr2, 0)
                            End Try

                            ' Rows whose title contains "番組情報取得" are skipped, as are rows without
                            ' both times, a channel and a yid. cnt advances only for kept rows.
                            If strTitle.IndexOf("番組情報取得") < 0 And st > 0 And et > 0 And strChannel.Length > 0 And strYid.Length > 0 Then
                                ReDim Preserve spreserve3(cnt)
                                ' Every tag becomes "<>" so the texts between tags can be read in
                                ' order. Non-empty texts are numbered from 1: the 2nd to 6th fill
                                ' computer, device and three status columns. Each later numeric
                                ' text overwrites _num with its value minus one. Status marks
                                ' outside the listed sets are kept with "?" appended.
                                Dim tmpstr As String = System.Text.RegularExpressions.Regex.Replace("<" & line, "<.*?>", "<>")
                                Dim pos As Integer = tmpstr.IndexOf("<>")
                                Dim pms As Integer = 0
                                Do While pos >= 0
                                    Dim buf As String = Instr_pickup(tmpstr, ">", "<", pos, Integer.MaxValue)
                                    If buf.Length > 0 Then
                                        pms += 1
                                        Select Case pms
                                            Case 2
                                                spreserve3(cnt)._computer = buf
                                            Case 3
                                                spreserve3(cnt)._device = buf
                                            Case 4
                                                If buf = "一" Or buf = "-" Or buf = "追" Then
                                                    spreserve3(cnt)._refollow = buf
                                                Else
                                                    spreserve3(cnt)._refollow = buf & "?"
                                                End If
                                            Case 5
                                                If buf = "一" Or buf = "-" Or buf = "ス" Or buf = "シ" Or buf = "休" Or buf = "←" Or buf = "↓" Then
                                                    spreserve3(cnt)._ended = buf
                                                Else
                                                    spreserve3(cnt)._ended = buf & "?"
                                                End If
                                            Case 6
                                                If buf = "一" Or buf = "-" Or buf = "視" Or buf = "録" Or buf = "両" Or buf = "実" Or buf = "終" Then
                                                    spreserve3(cnt)._yoyaku_str = buf
                                                Else
                                                    spreserve3(cnt)._yoyaku_str = buf & "?"
                                                End If
                                            Case Else
                                                If pms > 6 Then
                                                    If IsNumeric(buf) Then
                                                        spreserve3(cnt)._num = (Val(buf) - 1).ToString
                                                    End If
                                                End If
                                        End Select
                                    End If
                                    pos = tmpstr.IndexOf("<>", pos + 1)
                                Loop
                                ' With no number on the row, the previous row's number plus one is
                                ' used. Row 0 gets "1".
                                If String.IsNullOrEmpty(spreserve3(cnt)._num) Then
                                    If cnt > 0 Then
                                        spreserve3(cnt)._num = (Val(spreserve3(cnt - 1)._num) + 1).ToString
                                    Else
                                        spreserve3(cnt)._num = "1"
                                    End If
                                End If

                                spreserve3(cnt)._app = "TvRock"
                                spreserve3(cnt)._enable = strEnable
                                spreserve3(cnt)._yoyakunichiji = Instr_pickup(dispeven_lin, ">", "<", 0, p2)
                                spreserve3(cnt)._channel = strChannel
                                spreserve3(cnt)._title = strTitle
                                ' Rows drawn in either of these colors are treated as tuner
                                ' conflicts. If the device is listed in NoMail_tuner_name, the row
                                ' is not flagged; instead a line is added to tmpstring for the
                                ' mail below. Otherwise IsDouble is set.
                                If line.IndexOf("#e05868") > 0 Or line.IndexOf("#f86878") > 0 Then
                                    If NoMail_tuner_name IsNot Nothing And spreserve3(cnt)._device.Length > 0 Then
                                        If Array.IndexOf(NoMail_tuner_name, spreserve3(cnt)._device) >= 0 Then
                                            log1write("NoMail_tuner_nameに設定されたチューナー名なので重複チェックは行いません", 0)
                                            tmpstring &= spreserve3(cnt)._yoyakunichiji & " " & spreserve3(cnt)._device & " " & spreserve3(cnt)._title & " が重複状態です " & vbCrLf
                                        Else
                                            spreserve3(cnt).IsDouble = 1
                                        End If
                                    Else
                                        spreserve3(cnt).IsDouble = 1
                                    End If
                                End If

                                ' Relative link to the reservation, built from the list?i= query
                                ' up to the closing quote.
                                spreserve3(cnt).rsv_str = "list?i=" & Instr_pickup(line, "list?i=", """", p1, p2)
                                spreserve3(cnt).startt = st
                                spreserve3(cnt).endt = et

                                ' A keyword-search link marks the row with "★" and keeps the link;
                                ' other rows show "-".
                                spreserve3(cnt).kensaku_link = Instr_pickup(line, "<a href=""kwl?i=", """", p1, p2)
                                If spreserve3(cnt).kensaku_link.Length > 0 Then
                                    spreserve3(cnt).kensaku_link = "kwl?i=" & spreserve3(cnt).kensaku_link
                                    spreserve3(cnt)._kensaku = "★"
                                Else
                                    spreserve3(cnt)._kensaku = "-"
                                End If
                                'yid
                                spreserve3(cnt).yid = strYid
                                '予約解除ログからNGワードを取得
                                spreserve3(cnt).NoReserveByNGword = ""
                                ' Only cancelled ("×") rows look up the cancellation log and check
                                ' the cancellation keyword list. The log lookup is keyed by yid
                                ' and start time joined with "_".
                                If spreserve3(cnt)._enable = "×" Then
                                    If log_toNoReserve IsNot Nothing Then
                                        Dim index As Integer = Array.IndexOf(log_toNoReserve, spreserve3(cnt).yid & "_" & spreserve3(cnt).startt)
                                        If index >= 0 Then
                                            If log_toNoReserve(index).byDouble = 1 Then
                                                spreserve3(cnt).NoReserveByNGword = "byDouble"
                                            Else
                                                spreserve3(cnt).NoReserveByNGword = log_toNoReserve(index).NGword & "_-_" & log_toNoReserve(index).NGstation & "_-_" & log_toNoReserve(index).NGhour
                                            End If
                                            spreserve3(cnt).NoReserveByNGword_isNew = log_toNoReserve(index).isNew
                                        End If
                                    End If
                                    '予約解除リストにヒットしているかチェック
                                    If check_keywords_in_NoReserve(spreserve3(cnt)._title) > 0 Then
                                        spreserve3(cnt).IsHitKeywordInNoReserve = 1
                                    End If
                                End If

                                cnt += 1
                            End If
                        End If
                        i1 = html.IndexOf("<a href=""list?", i1 + 1)
                        i2 = html.IndexOf("<a href=""list?", i1 + 1)
                        If i2 < 0 Then
                            i2 = html.Length - 1
                        End If
                    Loop
                Else
                    log1write("【エラー】TvRock予約一覧ページではありません", 0)
                End If
            Else
                log1write("【エラー】TvRock予約一覧の読み込みに失敗しました", 0)
            End If
        End If
        ' Stores the page text, whether downloaded, passed in or left empty.
        TvRock_html = html
        ' The other sources are queried only when their settings are non-empty, and each is given
        ' the array built so far.
        If TVRV_TVMAID_URL.Length > 0 And BonDriver_path.Length > 0 Then
            get_station_program_TvmaidEX_reserve_all(spreserve3)
        End If
        If EdcbReserveSource.TVRV_EDCB_URL.Length > 0 Then
            EdcbReserveSource.get_station_program_EDCB_reserve_all(spreserve3)
        End If

        If spreserve3 IsNot Nothing Then
            ' Sorted by the structure's own ordering, which is the order the grid shows.
            Array.Sort(spreserve3)
        End If
        ' The conflict mail is sent only when do_cmd is 1, and at most once per 600 seconds, as
        ' tracked in sendmail_last_utime.
        If do_cmd = 1 And tmpstring.Length > 0 Then
            Dim subj As String = "予約一覧チューナー重複"
            Dim body As String = tmpstring
            If now_unix - sendmail_last_utime > 600 Then
                sendmail_last_utime = now_unix
                sendMail(mail_sendTo, mail_sendFrom, subj, body, "")
                log1write("予約一覧チューナー重複メールを送信しました", 0)
            End If
        End If
        Return spreserve3
    End Function
    ''' <summary>
    ''' Shifts an "HH:MM" time of 24 hours or more back by 24 hours, so "26:15" becomes "2:15". A
    ''' value under 24, or one that does not split into exactly two parts at ":", comes back
    ''' unchanged.
    ''' </summary>
    Public Function FixHourOver24(s As String) As String
        '24時以降なので24時間戻す
        Dim ret_s = s
        If Val(s) >= 24 Then
            Dim tmplist = s.Split(":"c)
            If tmplist.Length = 2 Then
                ret_s = (Val(tmplist(0)) - 24).ToString & ":" & tmplist(1)
            End If
        End If
        Return ret_s
    End Function

End Class
