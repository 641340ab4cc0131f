' Runs the reservation window's word filtering, its consistency checks and its layout.
' check_Hit_NGword and check_Hit_OKword compare a reservation title against NGword_list and
' OKword_list. An OK hit cancels an NG hit and may extend the OK word's expiry as a side effect.
' The two set_*_list_from_Grid routines rebuild those arrays from their grids. The buttons save
' the grids, write the lists and run check_TvRock_program. check_reserve_trouble compares a fresh
' reservation list with reserve_list after a change. The remaining handlers keep layout, cursor,
' help label and option flags in step with the shared form fields.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns "-88888888" at once if any TvRock entry has IsDouble &gt; 0. Otherwise it returns a
    ''' string of the flagged row indexes, empty when nothing was flagged. Added and deleted
    ''' reservations are only logged as warnings and are never flagged. Both Nothing guards return
    ''' the empty string, so callers cannot tell a missing list from a clean result.
    ''' </summary>
    Private Function check_reserve_trouble(ByRef after_list() As spReserve3structure, ByVal rowindex As Integer) As String
        Dim s As String = ""
        Dim sep As String = ""

        If after_list Is Nothing Then Return s
        If reserve_list Is Nothing Then Return s

        '2重録画チェック
        For i As Integer = 0 To after_list.Length - 1
            ' Only TvRock entries take part in the checks; entries from other apps are skipped in
            ' every loop.
            If after_list(i)._app = "TvRock" Then
                If after_list(i).IsDouble > 0 Then
                    log1write("【エラー】チューナーが重複状態です。" & after_list(i)._yoyakunichiji & " " & after_list(i)._title, 0)
                    Return "-88888888"
                End If
            End If
        Next

        If s.Length = 0 Then
            '追加、変更、削除チェック
            For i As Integer = 0 To after_list.Length - 1
                If after_list(i)._app = "TvRock" Then
                    ' A negative index sends the entry to the "added" warning branch instead of
                    ' the comparisons.
                    Dim order_index As Integer = Array.IndexOf(reserve_list, after_list(i).yid)
                    If order_index >= 0 Then
                        ' The row the user acted on must have a different _enable than before, and
                        ' every other row must keep its old _enable. Both a row that did not
                        ' change and a row that changed unexpectedly are appended to the result.
                        If i = rowindex And after_list(i)._enable = reserve_list(order_index)._enable Then
                            '変更されていない
                            log1write("【エラー】予約が変更されていません。" & reserve_list(order_index)._enable & "→" & after_list(i)._enable & " " & after_list(i)._yoyakunichiji & " " & after_list(i)._title, 0)
                            s = s & i.ToString & sep
                            sep = ","
                        ElseIf Not i = rowindex And after_list(i)._enable <> reserve_list(order_index)._enable Then
                            '変更されていないはずの物が変更されてしまった
                            log1write("【エラー】関係無い予約が変更されています。" & reserve_list(order_index)._num & " " & reserve_list(order_index)._enable & "→" & after_list(i)._enable & " " & after_list(i)._yoyakunichiji & " " & after_list(i)._title, 0)
                            s = s & i.ToString & sep
                            sep = ","
                        End If
                    Else
                        log1write("【警告】存在するはずの予約が見つかりません。次の予約が追加されたようです。" & after_list(i)._enable & " " & after_list(i)._yoyakunichiji & " " & after_list(i)._title, 0)
                    End If
                End If
            Next
            ' Reverse pass: TvRock reservations in reserve_list whose yid is not found in
            ' after_list are logged as deleted, with no effect on the result.
            For i As Integer = 0 To reserve_list.Length - 1
                If reserve_list(i)._app = "TvRock" Then
                    If Array.IndexOf(after_list, reserve_list(i).yid) < 0 Then
                        '削除されていた
                        log1write("【警告】次の予約が削除されたようです。" & reserve_list(i)._enable & " " & reserve_list(i)._yoyakunichiji & " " & reserve_list(i)._title, 0)
                    End If
                End If
            Next
        End If

        Return s
    End Function

    ''' <summary>
    ''' Shows a hand cursor only over cells that react to clicks. That means column 1, column 7
    ''' unless the row's app is EDCB, and columns 0 or 8 when the row has NoReserveByNGword text.
    ''' Grid rows are indexed straight into reserve_list, so the grid must list reservations in the
    ''' same order.
    ''' </summary>
    Private Sub DataGridViewReserve_CellMouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridViewReserve.CellMouseMove
        If e.RowIndex >= 0 And e.ColumnIndex >= 0 Then
            If e.ColumnIndex = 1 And e.RowIndex >= 0 Then
                Cursor.Current = Cursors.Hand
            ElseIf e.ColumnIndex = 7 And e.RowIndex >= 0 Then
                If reserve_list(e.RowIndex)._app <> "EDCB" Then Cursor.Current = Cursors.Hand
            ElseIf (e.ColumnIndex = 0 Or e.ColumnIndex = 8) And e.RowIndex >= 0 Then
                If reserve_list(e.RowIndex).NoReserveByNGword.Length > 0 Then Cursor.Current = Cursors.Hand
            Else
                ' The EDCB and empty-NGword cases fall through without reaching this line, so
                ' those cells keep whatever cursor was already showing.
                Cursor.Current = Cursors.Default
            End If
        End If
    End Sub
    ''' <summary>
    ''' Stacks the grids to the full client height, pins the log box, its label and Button2 to the
    ''' bottom, and overlays the search combo boxes on the header of their grids. Nothing is moved
    ''' while minimized, when the client size is not usable for layout.
    ''' </summary>
    Private Sub Form1_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If Me.WindowState <> FormWindowState.Minimized Then
            Dim rect As System.Drawing.Size = Me.ClientSize

            DataGridViewReserve.Top = 0
            DataGridViewReserve.Height = rect.Height - DataGridViewReserve.Top - 1

            Dim xx As Integer = System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width
            ' If the reservation grid runs past the primary screen's right edge, columns 3 to 7
            ' are hidden and the grid shrinks by their combined width. The grid is then pushed
            ' flush to the screen's right edge. Each pass through this branch also narrows NGword
            ' column 1 by another 20 pixels.
            If DataGridViewReserve.Right > xx Then
                Me.Width = xx

                Dim d As Integer = 0
                For i As Integer = 3 To 7
                    DataGridViewReserve.Columns(i).Visible = False
                    d = d + DataGridViewReserve.Columns(i).Width
                Next
                If d > 0 Then
                    DataGridViewReserve.Width = DataGridViewReserve.Width - d
                End If

                DataGridViewReserve.Left = xx - DataGridViewReserve.Width

                DataGridViewNGword.Columns(1).Width = DataGridViewNGword.Columns(1).Width - 20
            End If

            DataGridViewNGword.Top = 0
            DataGridViewNGword.Height = rect.Height - DataGridViewNGword.Top - 1

            TextBoxLog.Top = rect.Height - TextBoxLog.Height - 1
            LabelLog.Top = TextBoxLog.Top - 15

            ' The OK word grid fills the space between its own top and the log label, with an 8
            ' pixel gap.
            DataGridViewOKword.Height = LabelLog.Top - DataGridViewOKword.Top - 8

            Button2.Top = TextBoxLog.Bottom - Button2.Height - 1
            Button2.Left = TextBoxLog.Right - Button2.Width - SystemInformation.VerticalScrollBarWidth - 1    'VScrollbar分を差し引いてピッタリ右端へ

            ComboBoxSearchOK.Top = DataGridViewOKword.Top + 2
            ' Left is computed from the combo box's current width before the next line changes
            ' that width. After a width change, the box lines up with the column's right edge only
            ' on a later resize. The same order is used for the NG and title boxes below.
            ComboBoxSearchOK.Left = DataGridViewOKword.Left + DataGridViewOKword.Columns(0).Width - ComboBoxSearchOK.Width
            ComboBoxSearchOK.Width = DataGridViewOKword.Columns(0).Width - 50 - 20

            ComboBoxSearchNG.Top = DataGridViewNGword.Top + 2
            ComboBoxSearchNG.Left = DataGridViewNGword.Left + DataGridViewNGword.Columns(0).Width - ComboBoxSearchNG.Width
            ComboBoxSearchNG.Width = DataGridViewNGword.Columns(0).Width - 50 - 20

            ComboBoxSearchTitle.Top = DataGridViewReserve.Top + 2
            ComboBoxSearchTitle.Left = DataGridViewReserve.Left + DataGridViewReserve.Width - ComboBoxSearchTitle.Width - SystemInformation.VerticalScrollBarWidth
            ComboBoxSearchTitle.Width = DataGridViewReserve.Columns(10).Width - 40 - 20
        End If
    End Sub

    ''' <summary>
    ''' Returns the index of the first non-empty OK word that M_is_match reports as matching the
    ''' title, or -1 if none match or the list is Nothing. Empty words, such as the blank entry
    ''' added after the list is rebuilt, are skipped.
    ''' </summary>
    Private Function check_Hit_OKword(ByVal reserve1 As spReserve3structure) As Integer
        Dim hit_ng As Integer = -1

        If OKword_list Is Nothing Then Return hit_ng

        For i As Integer = 0 To OKword_list.Length - 1
            If OKword_list(i).OKword.Length > 0 Then
                If M_is_match(reserve1._title, OKword_list(i).OKword) = 1 Then
                    hit_ng = i
                    ' A limit_time of 0 is never extended. Otherwise the expiry is pushed to now +
                    ' OKwordAddDay days when less than that remains. For example, with
                    ' OKwordAddDay = 7 the window is 604800 seconds. A word expiring in 3 days
                    ' (259200 s) is reset to now + 604800, while one expiring in 10 days is left
                    ' alone.
                    If OKword_list(i).limit_time > 0 Then
                        Dim now_ As Integer = time2unix(Now)
                        If OKword_list(i).limit_time - now_ < 86400 * OKwordAddDay Then
                            OKword_list(i).limit_time = now_ + 86400 * OKwordAddDay
                            '有効期限延長ログ
                            log1write("OKワード　" & OKword_list(i).OKword & " の有効期限を" & unix2time(OKword_list(i).limit_time) & "まで延長しました", 0)
                        End If
                    End If
                    Exit For
                End If
            End If
        Next

        Return hit_ng
    End Function
    ''' <summary>
    ''' Returns the index of the first NG word that matches the title and also passes its station
    ''' and start-hour conditions. It returns -1 when none pass, or when the list is Nothing. An NG
    ''' word whose extra conditions fail does not stop the scan; later words are still tried.
    ''' </summary>
    Private Function check_Hit_NGword(ByVal reserve1 As spReserve3structure) As Integer
        Dim hit_ng As Integer = -1

        If NGword_list Is Nothing Then Return hit_ng

        'NGword
        For i As Integer = 0 To NGword_list.Length - 1
            If NGword_list(i).NGword.Length > 0 Then
                If M_is_match(reserve1._title, NGword_list(i).NGword) = 1 Then
                    '局または時間指定有り
                    If NGword_list(i).NGstation.Length > 0 And NGword_list(i).NGhour.Length > 0 Then
                        '局指定有り時間指定有り
                        If check_hosokyoku(reserve1._channel, NGword_list(i).NGstation) = 1 And _
                           check_starthour(Hour(unix2time(reserve1.startt)), NGword_list(i).NGhour) = 1 Then
                            ' Station and hour must both pass when both are set. The start hour is
                            ' the hour of the reservation's startt after converting it from unix
                            ' time.
                            hit_ng = i
                        End If
                    ElseIf NGword_list(i).NGstation.Length > 0 Then
                        '局指定有り時間指定無し
                        If check_hosokyoku(reserve1._channel, NGword_list(i).NGstation) = 1 Then _
                            hit_ng = i
                    ElseIf NGword_list(i).NGhour.Length > 0 Then
                        '局指定無し時間指定有り
                        If check_starthour(Hour(unix2time(reserve1.startt)), NGword_list(i).NGhour) = 1 Then _
                            hit_ng = i
                    Else
                        '局指定無し時間指定無し
                        hit_ng = i
                    End If
                    ' The loop stops at the first full hit, so the earlier row in the list wins.
                    If hit_ng >= 0 Then Exit For
                End If
            End If
        Next

        ' An OK word hit overrides the NG hit. Calling check_Hit_OKword here can also extend that
        ' OK word's expiry.
        If hit_ng >= 0 Then
            'OKがあったらNGは外す
            If check_Hit_OKword(reserve1) >= 0 Then hit_ng = -1
        End If

        Return hit_ng
    End Function

    ''' <summary>
    ''' Turns a station or hour value into its negated form when the paired "not" cell has any text.
    ''' It does this by prefixing "&lt;&gt;" unless that prefix is already there. It strips an
    ''' existing "&lt;&gt;" when the "not" cell is empty. For example, ("NHK", "1") gives
    ''' "&lt;&gt;NHK", and ("&lt;&gt;NHK", "") gives "&gt;NHK" after Substring(1), then "NHK" after
    ''' TrimStart. Nothing inputs are treated as "", and an empty s is returned unchanged.
    ''' </summary>
    Private Function addNotEqual(ByVal s As String, ByVal notstr As String) As String
        Dim not_From As Integer = 0
        If s Is Nothing Then s = ""
        If notstr Is Nothing Then notstr = ""

        If s.Length > 0 Then
            If s.Length >= 2 Then
                If s.Substring(0, 2) = "<>" Then not_From = 1
            End If
            If notstr.Length > 0 Then
                If not_From = 0 Then s = "<>" & s
            Else
                If not_From = 1 Then s = s.Substring(1).TrimStart(">")
            End If
        End If

        Return s
    End Function
    ''' <summary>
    ''' Reacts only to a non-empty edit of row 0, column 0, and only once start_ok is 1. It stores
    ''' that row's six cells and the column in the NGword_s fields. Then it rebuilds NGword_list
    ''' from the grid and redraws it.
    ''' </summary>
    Private Sub DataGridViewNGword_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewNGword.CellValueChanged
        Dim r As Integer = e.RowIndex
        Dim c As Integer = e.ColumnIndex
        Dim s As String = ""
        If r >= 0 And c >= 0 Then
            If DataGridViewNGword.Rows(r).Cells(c).Value IsNot Nothing Then
                s = DataGridViewNGword.Rows(r).Cells(c).Value & ""
            End If
            If c = 0 And r = 0 And s.Length > 0 And start_ok = 1 Then
                NGword_s0 = DataGridViewNGword.Rows(r).Cells(0).Value & ""
                NGword_s1 = DataGridViewNGword.Rows(r).Cells(1).Value & ""
                NGword_s2 = DataGridViewNGword.Rows(r).Cells(2).Value & ""
                NGword_s3 = DataGridViewNGword.Rows(r).Cells(3).Value & ""
                NGword_s4 = DataGridViewNGword.Rows(r).Cells(4).Value & ""
                NGword_s5 = DataGridViewNGword.Rows(r).Cells(5).Value & ""
                NGword_sx = c
                Cursor.Current = Cursors.WaitCursor
                set_NGword_list_from_Grid()
                show_grid_NGword()
                Cursor.Current = Cursors.Default
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds NGword_list from every grid row with a non-empty word, in grid order. If the grid
    ''' has no rows, the list stays Nothing. Otherwise one blank entry is always appended after the
    ''' real ones, so even a grid with only empty rows gives a one-element list.
    ''' </summary>
    Private Sub set_NGword_list_from_Grid()
        NGword_list = Nothing
        Dim idx As Integer = 0

        If DataGridViewNGword.Rows.Count > 0 Then
            For i As Integer = 0 To DataGridViewNGword.Rows.Count - 1
                If (DataGridViewNGword.Rows(i).Cells(0).Value & "").length > 0 Then
                    ReDim Preserve NGword_list(idx)

                    NGword_list(idx).NGword = DataGridViewNGword.Rows(i).Cells(0).Value
                    ' Columns 1 and 2 become the station filter, and columns 3 and 4 the hour
                    ' filter. In each pair, the second cell decides whether the filter is negated,
                    ' through addNotEqual.
                    NGword_list(idx).NGstation = addNotEqual(DataGridViewNGword.Rows(i).Cells(1).Value, DataGridViewNGword.Rows(i).Cells(2).Value)
                    NGword_list(idx).NGhour = addNotEqual(DataGridViewNGword.Rows(i).Cells(3).Value, DataGridViewNGword.Rows(i).Cells(4).Value)

                    Dim s As String = DataGridViewNGword.Rows(i).Cells(5).Value & ""
                    If s.Length > 0 Then
                        ' A number strictly between 0 and 10000 means that many days from now; for
                        ' example, "30" gives now + 30 days as unix time. Any other number, an
                        ' empty cell or an unparseable date gives 0. Other text is parsed as a
                        ' date, and a failed parse is logged.
                        If IsNumeric(s) Then
                            If s > 0 And s < 10000 Then
                                NGword_list(idx).limit_time = time2unix(DateAdd(DateInterval.Day, Val(s), Now))
                            Else
                                NGword_list(idx).limit_time = 0
                            End If
                        Else
                            Dim t As Integer = 0
                            Try
                                t = time2unix(CDate(s))
                            Catch ex As Exception
                                t = 0
                                log1write("【エラー】不正な日時です。" & s, 0)
                            End Try
                            If t > 0 Then
                                NGword_list(idx).limit_time = t
                            Else
                                NGword_list(idx).limit_time = 0
                            End If
                        End If
                    Else
                        NGword_list(idx).limit_time = 0
                    End If

                    ' Hit count, last hit time and last hit title are read back from columns 6 to
                    ' 8. Val turns empty or non-numeric cells into 0.
                    NGword_list(idx).hit_count = Val(DataGridViewNGword.Rows(i).Cells(6).Value & "")
                    NGword_list(idx).last_hit_time = Val(DataGridViewNGword.Rows(i).Cells(7).Value & "")
                    NGword_list(idx).Last_hit_title = DataGridViewNGword.Rows(i).Cells(8).Value & ""

                    idx = idx + 1
                End If
            Next

            ReDim Preserve NGword_list(idx)
            NGword_list(idx).NGword = ""
            NGword_list(idx).NGstation = ""
            NGword_list(idx).NGhour = ""
            NGword_list(idx).limit_time = 0
            NGword_list(idx).hit_count = 0
            NGword_list(idx).last_hit_time = 0
            NGword_list(idx).Last_hit_title = ""

        End If
    End Sub

    ''' <summary>
    ''' Works like the NG handler, and also waits until OKword_refreshing is 0. OKword_s1 keeps the
    ''' row's expiry as unix time, and stays 0 when column 1 cannot be read as a date.
    ''' </summary>
    Private Sub DataGridViewOKword_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridViewOKword.CellValueChanged
        Dim r As Integer = e.RowIndex
        Dim c As Integer = e.ColumnIndex
        Dim s As String = ""
        If r >= 0 And c >= 0 Then
            If DataGridViewOKword.Rows(r).Cells(c).Value IsNot Nothing Then
                s = DataGridViewOKword.Rows(r).Cells(c).Value & ""
            End If
            If c = 0 And r = 0 And s.Length > 0 And start_ok = 1 And OKword_refreshing = 0 Then
                OKword_s0 = DataGridViewOKword.Rows(r).Cells(0).Value & ""
                OKword_s1 = 0
                Try
                    OKword_s1 = time2unix(CDate(DataGridViewOKword.Rows(r).Cells(1).Value))
                Catch ex As Exception
                End Try
                OKword_sx = c
                Cursor.Current = Cursors.WaitCursor
                set_OKword_list_from_Grid()
                show_grid_OKword()
                Cursor.Current = Cursors.Default
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds OKword_list with the same rules as the NG version: skip empty words, parse the
    ''' expiry and append one blank entry. The expiry is read from column 1, and hit statistics from
    ''' columns 2 to 4.
    ''' </summary>
    Private Sub set_OKword_list_from_Grid()
        OKword_list = Nothing
        Dim idx As Integer = 0

        If DataGridViewOKword.Rows.Count > 0 Then
            For i As Integer = 0 To DataGridViewOKword.Rows.Count - 1
                If (DataGridViewOKword.Rows(i).Cells(0).Value & "").length > 0 Then
                    ReDim Preserve OKword_list(idx)

                    OKword_list(idx).OKword = DataGridViewOKword.Rows(i).Cells(0).Value

                    Dim s As String = DataGridViewOKword.Rows(i).Cells(1).Value & ""
                    If s.Length > 0 Then
                        If IsNumeric(s) Then
                            If s > 0 And s < 10000 Then
                                OKword_list(idx).limit_time = time2unix(DateAdd(DateInterval.Day, Val(s), Now))
                            Else
                                OKword_list(idx).limit_time = 0
                            End If
                        Else
                            Dim t As Integer = 0
                            Try
                                t = time2unix(CDate(s))
                            Catch ex As Exception
                                t = 0
                                log1write("【エラー】不正な日時です。" & s, 0)
                            End Try
                            If t > 0 Then
                                OKword_list(idx).limit_time = t
                            Else
                                OKword_list(idx).limit_time = 0
                            End If
                        End If
                    Else
                        OKword_list(idx).limit_time = 0
                    End If

                    OKword_list(idx).hit_count = Val(DataGridViewOKword.Rows(i).Cells(2).Value & "")
                    OKword_list(idx).Last_hit_time = Val(DataGridViewOKword.Rows(i).Cells(3).Value & "")
                    OKword_list(idx).Last_hit_title = DataGridViewOKword.Rows(i).Cells(4).Value & ""

                    idx = idx + 1
                End If
            Next

            ReDim Preserve OKword_list(idx)
            OKword_list(idx).OKword = ""
            OKword_list(idx).limit_time = 0
            OKword_list(idx).hit_count = 0
            OKword_list(idx).Last_hit_time = 0
            OKword_list(idx).Last_hit_title = ""
        End If
    End Sub

    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        show_grid_reserve()
    End Sub
    ''' <summary>
    ''' After confirmation, with "No" as the default button, both grids are turned back into lists
    ''' and written out. The lists are rebuilt before write_NGword, write_OKword and
    ''' check_TvRock_program(0) run, so those steps see the edited words.
    ''' </summary>
    Private Sub ButtonDoNGwork_Click(sender As Object, e As EventArgs) Handles ButtonDoNGwork.Click
        Dim result As DialogResult = MessageBox.Show("ＮＧ設定を予約一覧に適用しますか？", _
                                                     "ＮＧ設定適用", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Warning, _
                                                     System.Windows.Forms.MessageBoxDefaultButton.Button2)
        If result = Windows.Forms.DialogResult.Yes Then
            set_NGword_list_from_Grid()
            write_NGword()
            set_OKword_list_from_Grid()
            write_OKword()
            check_TvRock_program(0)
            show_grid_NGword()
            show_grid_OKword()
        End If
    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            ' Clipboard.SetText throws when the log is empty, and that case is logged as a failed
            ' copy.
            Clipboard.SetText(log1)
            log1write("ログをクリップボードへコピーしました。", 0)
        Catch ex As Exception
            log1write("ログのクリップボードへのコピーに失敗しました。" & ex.Message, 0)
        End Try
    End Sub
    ''' <summary>
    ''' Only text that is numeric and greater than 0 changes OKwordAddDay, the extension window used
    ''' in check_Hit_OKword. Anything else leaves the previous value in place.
    ''' </summary>
    Private Sub ComboBoxOKdateAdd_TextChanged(sender As Object, e As EventArgs) Handles ComboBoxOKdateAdd.TextChanged
        Dim ins_ As String = ComboBoxOKdateAdd.Text
        If IsNumeric(ins_) = True Then
            If Val(ins_) > 0 Then
                OKwordAddDay = Val(ins_)
            End If
        End If

    End Sub
    ''' <summary>
    ''' The help label is moved to the top, just right of the button, then its visibility is
    ''' toggled; clicking the label also hides it.
    ''' </summary>
    Private Sub ButtonHelp_Click(sender As Object, e As EventArgs) Handles ButtonHelp.Click
        LabelHelp.Top = 0
        LabelHelp.Left = ButtonHelp.Right + 8
        If LabelHelp.Visible = False Then
            LabelHelp.Visible = True
        Else
            LabelHelp.Visible = False
        End If
    End Sub
    Private Sub LabelHelp_Click(sender As Object, e As EventArgs) Handles LabelHelp.Click
        LabelHelp.Visible = False
    End Sub
    ''' <summary>
    ''' The checkbox state is mirrored into doEscape as 1 or 0.
    ''' </summary>
    Private Sub CheckBoxEscape_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxEscape.CheckedChanged
        If CheckBoxEscape.Checked = True Then
            doEscape = 1
        Else
            doEscape = 0
        End If
    End Sub
    Private Sub ButtonRefresh_Click(sender As Object, e As EventArgs) Handles ButtonRefresh.Click
        refresh_grid(0)
    End Sub
    ''' <summary>
    ''' The checkbox state is mirrored into doDoubleNoReserve as 1 or 0.
    ''' </summary>
    Private Sub CheckBoxDoDoubleNoReserve_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxDoDoubleNoReserve.CheckedChanged
        If CheckBoxDoDoubleNoReserve.Checked = True Then
            doDoubleNoReserve = 1
        Else
            doDoubleNoReserve = 0
        End If
    End Sub
    ''' <summary>
    ''' The checkbox state is mirrored into CMD_sendmail as 1 or 0.
    ''' </summary>
    Private Sub CheckBoxCmdSendMail_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxCmdSendMail.CheckedChanged
        If CheckBoxCmdSendMail.Checked = True Then
            CMD_sendmail = 1
        Else
            CMD_sendmail = 0
        End If
    End Sub
    Private Sub ButtonTestSendMail_Click(sender As Object, e As EventArgs) Handles ButtonTestSendMail.Click
        ' A test mail needs a recipient, a sender, an SMTP host and a non-zero port; otherwise the
        ' user is told and nothing is sent.
        If mail_sendTo.Length = 0 Or mail_sendFrom.Length = 0 Or mail_smtpHost.Length = 0 Or mail_smtpPort = 0 Then
            MsgBox("メール送信に必要な設定が不十分です")
            Exit Sub
        End If
        Dim result As DialogResult = MessageBox.Show(mail_sendTo & vbCrLf & _
                                                     "へテストメールを送信しますか？", _
                                                     "SendMailTest", System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Warning, _
                                                     System.Windows.Forms.MessageBoxDefaultButton.Button2)
        If result = Windows.Forms.DialogResult.Yes Then
            Dim testSubject As String = "メール送信テスト"
            Dim testBody As String = "メール送信テスト本文"
            sendMail(mail_sendTo, mail_sendFrom, testSubject, testBody, "")
            log1write("テストメールを送信しました", 0)
        End If
    End Sub
    ''' <summary>
    ''' Opens the first configured source in this order: TvRock, EDCB, then TVMAID. For TvRock,
    ''' everything after the last "/" is cut off, so "a/b/list" opens "a/b/". A URL with no "/"
    ''' after its first character is opened unchanged. Shell errors are swallowed.
    ''' </summary>
    Private Sub ButtonTvRockProgram_Click(sender As Object, e As EventArgs) Handles ButtonTvRockProgram.Click
        If TvRock_list_URL.Length > 0 Then
            Dim url As String = TvRock_list_URL
            Dim i As Integer = url.LastIndexOf("/")
            If i > 0 Then
                url = url.Substring(0, i) & "/"
            End If
            Try
                open_by_shell(url)
            Catch ex As Exception
            End Try
        ElseIf TVRV_EDCB_URL.Length > 0 Then
            Try
                open_by_shell(TVRV_EDCB_URL)
            Catch ex As Exception
            End Try
        ElseIf TVRV_TVMAID_URL.Length > 0 Then
            Try
                open_by_shell(TVRV_TVMAID_URL)
            Catch ex As Exception
            End Try
        End If
    End Sub
    ''' <summary>
    ''' As with the OK box, only a positive number changes NGwordAddDay; anything else keeps the
    ''' current value.
    ''' </summary>
    Private Sub ComboBoxNGdateAdd_TextChanged(sender As Object, e As EventArgs) Handles ComboBoxNGdateAdd.TextChanged
        Dim ins_ As String = ComboBoxNGdateAdd.Text
        If IsNumeric(ins_) = True Then
            If Val(ins_) > 0 Then
                NGwordAddDay = Val(ins_)
            End If
        End If

    End Sub
End Class
