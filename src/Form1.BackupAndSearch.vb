' Keeps dated backups of the NG and OK word files, removes old backups, and runs the search boxes
' above the OK and NG word grids, including their search history. The history is stored in
' rireki.txt, one entry per line. Each entry is a category number, a tab and the text, or just
' bare text. F_write_rireki rewrites that file and then calls F_set_rireki, which reads it back
' through F_read_rireki_list into the shared rireki array and rebinds a combobox. The grid
' searches keep their cursor in OKSearch_row/OKSearch_col and NGSearch_row/NGSearch_col, so an
' initial search leaves the cursor on its first hit and the next F3 step starts after it.
' ComboboxSearch_NoRefresh keeps the TextChanged handlers quiet while a combobox is rebound.
Imports System.IO
Imports System.Web

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies each word file into the backup folder under a name with today's date as yyMMdd, such
    ''' as NGword_ followed by six date digits and .txt. This aims at one dated copy per list per
    ''' day.
    ''' </summary>
    Sub backup_NGandOK()
        Dim tmpstr As String

        'backupフォルダー
        If folder_exist("backup") <= 0 Then
            MkDir("backup")
        End If

        ' A list whose content is two characters or fewer is treated as empty and gets no backup.
        If file2str(NGword_file, "shift_jis").Length > 2 Then
            tmpstr = "NGword_" & Now.ToString("yyMMdd") & ".txt"
            If file_exist(tmpstr) <= 0 Then
                Try
                    ' Overwrite is allowed. A failed copy is logged instead of raised, so the OK
                    ' list backup below still runs.
                    File.Copy(NGword_file, "backup\" & tmpstr, True)
                    log1write("backup\" & tmpstr & "にバックアップしました", 0)
                Catch
                    log1write("【エラー】backup\" & tmpstr & "の作成に失敗しました", 0)
                End Try
            End If
        End If

        ' Same rule as for the NG list, applied to the OK list on its own, so a failure on one
        ' list does not stop the other.
        If file2str(OKword_file, "shift_jis").Length > 2 Then
            tmpstr = "OKword_" & Now.ToString("yyMMdd") & ".txt"
            If file_exist(tmpstr) <= 0 Then
                Try
                    File.Copy(OKword_file, "backup\" & tmpstr, True)
                    log1write("backup\" & tmpstr & "にバックアップしました", 0)
                Catch
                    log1write("【エラー】backup\" & tmpstr & "の作成に失敗しました", 0)
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletes every file in the backup folder whose last write time is 30 or more days old. Each
    ''' file is tried separately, so one locked or vanished file is logged and the rest are still
    ''' processed.
    ''' </summary>
    Sub Delete_Old_backup()
        Dim Backup_saveday As Integer = 30
        ' Cutoff example with Backup_saveday 30: a file last written 31 days ago falls before the
        ' cutoff and is deleted, while one written 29 days ago stays.
        Dim Backup_checkday As Date = DateAdd(DateInterval.Day, -Backup_saveday, Now())
        'Backupファイルの削除
        If folder_exist("backup") = 1 Then
            Try
                ' The "*" pattern matches every file, not only the dated backups, so anything
                ' placed in this folder is subject to the age rule.
                Dim files() As String = System.IO.Directory.GetFiles("backup", "*")
                If files IsNot Nothing Then
                    For i = 0 To files.Length - 1
                        Try
                            ' The comparison is <=, so a file written exactly at the cutoff
                            ' instant is deleted too.
                            If File.GetLastWriteTime(files(i)) <= Backup_checkday Then
                                Try
                                    File.Delete(files(i))
                                    log1write(files(i) & "を削除しました", 0)
                                Catch ex As Exception
                                    log1write(files(i) & "の削除に失敗しました。" & ex.Message, 0)
                                End Try
                            End If
                        Catch ex As Exception
                            log1write(files(i) & "の削除中にエラーが発生しました。" & ex.Message, 0)
                        End Try
                    Next
                End If
                ' This is logged once the listing succeeds, whether or not anything was deleted.
                log1write("backupフォルダをチェックしました", 0)
            Catch ex As Exception
                log1write("backupファイル一覧取得中にエラーが発生しました。" & ex.Message, 0)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' On a left double-click in column 7 of the reservation grid, opens a page for that
    ''' reservation through open_by_shell. For TvRock, the page is a search link joined to a base
    ''' taken from TvRock_list_URL. For Tvmaid, it is the auto-record edit page for the
    ''' reservation's auto-record id. Other apps and other columns do nothing.
    ''' </summary>
    Private Sub DataGridViewReserve_CellMouseDoubleClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridViewReserve.CellMouseDoubleClick
        Dim r As Integer = e.RowIndex
        Dim c As Integer = e.ColumnIndex
        If (e.Button = System.Windows.Forms.MouseButtons.Left) Then
            ' Header clicks give a negative row index, so they are rejected before reserve_list is
            ' indexed.
            If r < 0 Then : Exit Sub : End If
            If c <> 7 Then : Exit Sub : End If
            If reserve_list(r)._app = "TvRock" Then
                '番組表確認の為のURL(Google Chrome)
                If reserve_list(r).kensaku_link.Length > 0 And WebBrowser_doing = 0 Then
                    Cursor.Current = Cursors.WaitCursor
                    WebBrowser_doing = 1
                    Dim url As String = TvRock_list_URL
                    Dim tmp As Integer = TvRock_list_URL.IndexOf("://")
                    If tmp > 0 Then
                        tmp = (TvRock_list_URL & " ").IndexOf("/", tmp + 3)
                        If tmp > 0 Then
                            tmp = (TvRock_list_URL & " ").IndexOf("/", tmp + 1)
                            If tmp > 0 Then
                                url = TvRock_list_URL.Substring(0, tmp) & "/"
                            End If
                        End If
                    End If
                    Dim tmpurl As String = url & reserve_list(r).kensaku_link
                    ' Sleeps TvRock_wait milliseconds on the UI thread before opening the page, so
                    ' the form does not respond for that long.
                    System.Threading.Thread.Sleep(TvRock_wait)
                    open_by_shell(tmpurl)
                    ' Sets the double-clicked cell as current again after the shell call.
                    DataGridViewReserve.CurrentCell = DataGridViewReserve(c, r)
                    Cursor.Current = Cursors.Default
                    WebBrowser_doing = 0
                End If
            ElseIf reserve_list(r)._app = "Tvmaid" Then
                ' A Tvmaid reservation without a positive auto-record id has no edit page and is
                ' skipped. Val returns 0 for blank or non-numeric text.
                If Val(reserve_list(r)._n_tvmaid_auto) <= 0 Then : Exit Sub : End If
                ' The edit page URL comes from the EPG URL by swapping the page name. Example: a
                ' TVRV_TVMAID_URL ending in /epg.html with id 12 gives
                ' .../auto-record-edit.html?id=12.
                Dim url As String = TVRV_TVMAID_URL.Replace("/epg.html", "/auto-record-edit.html")
                url = url & "?id=" & reserve_list(r)._n_tvmaid_auto
                ' If the EPG URL did not contain /epg.html, the swap changed nothing and the page
                ' name is missing, so nothing is opened.
                If url.IndexOf("/auto-record-edit.html") <= 0 Then : Exit Sub : End If

                Cursor.Current = Cursors.WaitCursor
                ' This path does not test WebBrowser_doing first; it only sets and clears it
                ' around the shell call.
                WebBrowser_doing = 1
                open_by_shell(url)

                DataGridViewReserve.CurrentCell = DataGridViewReserve(c, r)

                Cursor.Current = Cursors.Default
                WebBrowser_doing = 0
            End If
        End If

    End Sub

    Private Sub ButtonCmdLog_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCmdLog.Click
        Try
            ' Any failure while opening the command log is swallowed, so the button then does
            ' nothing visible.
            open_by_shell(CMD_log_filepath)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Copies the checkbox state into TvRock_keyword_reserve_check as 1 or 0.
    ''' </summary>
    Private Sub CheckBoxKeywordCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxKeywordCheck.CheckedChanged
        If CheckBoxKeywordCheck.Checked Then
            TvRock_keyword_reserve_check = 1
            ' The notice appears only when start_ok is 1. Changes made while start_ok is anything
            ' else update the flag without a message box.
            If start_ok = 1 Then
                MsgBox("次回以降の起動時に" & vbCrLf & "自動検索予約で予約された番組が無効になっていないかチェックします")
            End If
        Else
            TvRock_keyword_reserve_check = 0
        End If
    End Sub

    ''' <summary>
    ''' Loads rireki.txt into rireki and drops empty or whitespace-only lines, so indexes in rireki
    ''' need not match line numbers in the file. When the file yields no kept lines, rireki keeps
    ''' its previous contents.
    ''' </summary>
    Private Sub F_read_rireki_list()
        Dim i As Integer = 0
        Dim j As Integer = 0
        Dim lines() As String
        ' F_set_ppath4program is called before the relative file name is read, the same order
        ' F_write_rireki uses.
        F_set_ppath4program()
        lines = file2line("rireki.txt", "shift_jis")
        If lines IsNot Nothing Then
            If lines.Length > 0 Then
                For i = 0 To lines.Length - 1
                    If Trim(lines(i)).Length > 0 Then
                        ReDim Preserve rireki(j)
                        rireki(j) = lines(i)
                        j = j + 1
                    End If
                Next
            End If
        End If
    End Sub

    ''' <summary>コンボボックスの履歴をコンボボックスに反映する</summary>
    ''' <param name="a">0=ALL 1=YL履歴 2=NG履歴</param>
    ''' <remarks></remarks>
    Sub F_set_rireki(ByVal a As Integer)
        ' The flag is raised for the whole call and cleared in Finally. This makes the TextChanged
        ' handlers ignore text changes caused by rebinding and restoring the combobox, even when
        ' an exception occurs.
        ComboboxSearch_NoRefresh = 1
        Try

            ' The current search string is saved first because replacing the DataSource changes
            ' the combobox text; it is written back at the end. With a of 0, tmpstr stays empty
            ' and no combobox is chosen.
            Dim tmpstr As String = ""
            Select Case a
                Case 1
                    tmpstr = OKSearch_str
                Case 2
                    tmpstr = NGSearch_str
                Case 3
                    tmpstr = TitleSearch_str
            End Select

            ' With rireki_listmax at 0 or below, history is off: the list is not reloaded and only
            ' the text is restored.
            If rireki_listmax > 0 Then
                F_read_rireki_list()
                If rireki IsNot Nothing Then
                    If rireki.Length > 0 Then

                        ' テーブルオブジェクトを作成
                        Dim table As New DataTable()
                        table.Columns.Add("VALUE", GetType(String))
                        Dim i As Integer = 0
                        Dim row As DataRow
                        ' A blank first row gives the combobox an empty choice above the history
                        ' entries.
                        row = table.NewRow()
                        row("VALUE") = ""
                        table.Rows.Add(row)
                        For i = 0 To rireki.Length - 1
                            Dim tmp As String = ""
                            ' An entry without a tab is bare text and is listed only when a is 0.
                            ' A tabbed entry is listed when its first field equals a, with VB
                            ' converting the string for the comparison. Example: "2<tab>foo" shows
                            ' as foo in the NG combobox when a is 2 and is skipped when a is 1.
                            ' Only the field after the first tab is shown.
                            Dim tmpARY() As String = Split(rireki(i), vbTab)
                            If tmpARY.Length = 1 Then
                                If a = 0 Then
                                    tmp = rireki(i)
                                End If
                            ElseIf tmpARY(0) = a Then
                                tmp = tmpARY(1)
                            End If
                            ' Entries that resolve to empty text, including those from other
                            ' categories, are not added.
                            If tmp.Length > 0 Then
                                row = table.NewRow()
                                row("VALUE") = tmp
                                table.Rows.Add(row)
                            End If
                        Next
                        ' AcceptChanges marks the added rows as unchanged before the table is
                        ' bound.
                        table.AcceptChanges()

                        ' When a is 0, the table is built but bound to no combobox.
                        Select Case a
                            Case 1
                                'コンボボックスに表示するデータソースとして設定する
                                ComboBoxSearchOK.DataSource = table
                                ComboBoxSearchOK.DisplayMember = "VALUE"
                                ComboBoxSearchOK.ValueMember = "VALUE"
                            Case 2
                                'コンボボックスに表示するデータソースとして設定する
                                ComboBoxSearchNG.DataSource = table
                                ComboBoxSearchNG.DisplayMember = "VALUE"
                                ComboBoxSearchNG.ValueMember = "VALUE"
                            Case 3
                                'コンボボックスに表示するデータソースとして設定する
                                ComboBoxSearchTitle.DataSource = table
                                ComboBoxSearchTitle.DisplayMember = "VALUE"
                                ComboBoxSearchTitle.ValueMember = "VALUE"
                        End Select
                    End If
                End If
            End If

            ' Restoring the text after binding keeps the user's search string instead of the first
            ' row of the list.
            Select Case a
                Case 1
                    ComboBoxSearchOK.Text = tmpstr
                Case 2
                    ComboBoxSearchNG.Text = tmpstr
                Case 3
                    ComboBoxSearchTitle.Text = tmpstr
            End Select

        Catch ex As Exception
            log1write("【エラー】F_set_rireki内でエラーが発生しました。" & ex.Message, 0)
        Finally
            ComboboxSearch_NoRefresh = 0
        End Try
    End Sub

    ''' <summary>コンボボックスの履歴を任意の場所に記録する</summary>
    ''' <param name="a">1=YL履歴 2=NG履歴</param>
    ''' <remarks></remarks>
    Sub F_write_rireki(ByVal a As Integer)
        ' category_count is indexed by category, so a must stay within 0 to 200.
        Dim category_count(200) As Integer
        ' Writes the current text of the combobox for category a to the top of rireki.txt, trims
        ' that category to rireki_listmax entries, then rebinds the combobox. Nothing is written
        ' when history is off or the trimmed text is empty.
        If rireki_listmax <= 0 Then : Exit Sub : End If
        Dim i As Integer = 0
        Dim who As Integer = -1
        Dim tmpstr As String = ""
        Dim ykstring As String = ""
        Select Case a
            Case 1
                ykstring = Trim(ComboBoxSearchOK.Text)
            Case 2
                ykstring = Trim(ComboBoxSearchNG.Text)
            Case 3
                ykstring = Trim(ComboBoxSearchTitle.Text)
        End Select
        If ykstring.Length <= 0 Then
            Exit Sub
        End If
        F_set_ppath4program()
        ' The duplicate check reads the file afresh. The rebuild below uses the rireki array from
        ' the last F_read_rireki_list call.
        Dim lines() As String = file2line("rireki.txt", "shift_jis")
        If lines IsNot Nothing Then
            For i = 0 To lines.Length - 1
                ' An entry matches either as bare text or in the tagged form for this category, so
                ' an older untagged entry is recognised too.
                If lines(i) = ykstring Or lines(i) = CStr(a) & vbTab & ykstring Then
                    who = i
                    Exit For
                End If
            Next
        End If

        ' For a new entry, every other category is copied as is. Entries of category a are kept
        ' only while fewer than rireki_listmax - 1 have been seen, which leaves room for the new
        ' line added on top. Example: with rireki_listmax 3 and category 1 entries x, y, z,
        ' category 1 becomes new, x, y.
        If who < 0 Then
            If rireki IsNot Nothing Then
                For i = 0 To rireki.Length - 1
                    If rireki(i).Length > 0 Then
                        Dim hnary() As String = Split(rireki(i), vbTab)
                        ' A bare entry is treated as category 0 only for counting; the line copied
                        ' back to the file keeps its original form.
                        If hnary.Length = 1 Then
                            ReDim Preserve hnary(1)
                            hnary(1) = hnary(0)
                            hnary(0) = 0
                        End If
                        If CDbl(hnary(0)) = a Then
                            If category_count(a) < rireki_listmax - 1 Then
                                tmpstr = tmpstr & rireki(i) & vbCrLf
                            End If
                            category_count(a) = category_count(a) + 1
                        Else
                            tmpstr = tmpstr & rireki(i) & vbCrLf
                        End If
                    End If
                Next
            End If
            tmpstr = a.ToString & vbTab & ykstring & vbCrLf & tmpstr
        Else
            ' For an existing entry, both its bare and tagged forms are dropped and the tagged
            ' form is put on top, which moves it to the front. No trimming is done on this path.
            If rireki IsNot Nothing Then
                For i = 0 To rireki.Length - 1
                    If rireki(i) <> ykstring And rireki(i) <> a.ToString & vbTab & ykstring Then
                        tmpstr = tmpstr & rireki(i) & vbCrLf
                    End If
                Next
            End If
            tmpstr = a.ToString & vbTab & ykstring & vbCrLf & tmpstr
        End If
        ' The whole file is rewritten each time, newest entry first.
        str2file("rireki.txt", tmpstr, "shift_jis")

        ' A short pause follows the write before F_set_rireki reads the file back.
        System.Threading.Thread.Sleep(30)
        ' When a is 12, the file is written but no combobox is refreshed.
        If a <> 12 Then
            F_set_rireki(a)
        End If

    End Sub


    ''' <summary>
    ''' Searches for text s in column target_col of the OK word grid. With fb 0 it selects every
    ''' matching visible cell and records the first hit. With fb 1 or -1 it steps cell by cell
    ''' forward or backward from OKSearch_row/OKSearch_col, wraps around, and stops at the next
    ''' match. max_col sets how many column positions the walk counts per row, even though only
    ''' target_col is compared.
    ''' </summary>
    Private Sub Grid_shortcut_OKSearch(ByVal s As String, ByVal fb As Integer)

        Dim max_col As Integer = 1
        Dim target_col As Integer = 0
        Dim hs As String
        Dim UpDown As Integer = fb ' 0=first

        s = Trim(s)
        ' The query and each cell are both converted to full-width with StrConv and compared
        ' ordinally, ignoring case, so half-width and full-width forms of the same letters match.
        s = StrConv(s, VbStrConv.Wide, 0)
        If (s.Length > 0 And DataGridViewOKword.Rows.Count > 0) Then

            If UpDown = 0 Then
                Try
                    Dim ffr As Integer = -1
                    Dim ffc As Integer = -1
                    DataGridViewOKword.ClearSelection()
                    ' Hidden rows are skipped. A cell that throws is ignored, so one bad value
                    ' does not end the search.
                    For r = 0 To DataGridViewOKword.Rows.Count - 1
                        If DataGridViewOKword.Rows(r).Visible Then
                            Try
                                hs = StrConv(CStr(DataGridViewOKword.Rows(r).Cells(target_col).Value), VbStrConv.Wide, 0)
                                If hs.IndexOf(s, StringComparison.OrdinalIgnoreCase) >= 0 Then
                                    DataGridViewOKword.Rows(r).Cells(target_col).Selected = True
                                    If ffr < 0 Then
                                        ffr = r
                                        ffc = target_col
                                    End If
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                    If ffr >= 0 Then
                        If Not DataGridViewOKword.Rows(ffr).Cells(ffc).Displayed Then
                            DataGridViewOKword.FirstDisplayedScrollingRowIndex = ffr
                        End If
                        ' Column -1 is clamped to 0 on the next F3, so stepping starts at the
                        ' first hit and, because the start cell is skipped, moves past it.
                        OKSearch_row = ffr
                        OKSearch_col = -1
                    End If
                Catch ex As Exception
                    log1write("【エラー】Grid_shortcut_YLSearch内でエラーが発生しました[A]。" & ex.Message, 0)
                End Try

            Else

                Dim ffr As Integer = -1
                Dim ffc As Integer = -1

                ' A stored position outside the grid, for example after rows were removed, falls
                ' back to row 0, column 0.
                If OKSearch_col < 0 Then
                    OKSearch_col = 0
                ElseIf OKSearch_col > max_col Then
                    OKSearch_col = 0
                End If
                If OKSearch_row < 0 Then
                    OKSearch_row = 0
                ElseIf OKSearch_row >= DataGridViewOKword.Rows.Count Then
                    OKSearch_row = 0
                End If
                ' Row and column are packed as r * 100 + c, which stays unique while max_col is
                ' below 100. Example: row 3, column 1 gives 301.
                Dim Check_Position As Integer = OKSearch_row * 100 + OKSearch_col
                Dim c As Integer = OKSearch_col
                Dim r As Integer = OKSearch_row
                ' The walk is capped at 5000 cell steps. With two column positions per row, one
                ' full lap covers at most 2500 rows.
                Dim LoopCounter As Integer = 5000

                DataGridViewOKword.ClearSelection()
                Do
                    Try
                        ' The start cell itself is skipped, so a step never lands on the cell it
                        ' started from.
                        If r * 100 + c <> Check_Position Then
                            If DataGridViewOKword.Rows(r).Visible Then
                                ' Only target_col is compared. The other column positions are
                                ' still visited, so the walk follows the grid layout.
                                If c = target_col Then
                                    hs = StrConv(CStr(DataGridViewOKword.Rows(r).Cells(c).Value), VbStrConv.Wide, 0)
                                    If hs.IndexOf(s, StringComparison.OrdinalIgnoreCase) >= 0 Then
                                        DataGridViewOKword.Rows(r).Cells(c).Selected = True
                                        If Not DataGridViewOKword.Rows(r).Cells(c).Displayed Then
                                            DataGridViewOKword.FirstDisplayedScrollingRowIndex = r
                                        End If
                                        ' Setting CurrentCell marks the match in the grid. The
                                        ' search cursor itself is stored after the loop.
                                        DataGridViewOKword.CurrentCell = DataGridViewOKword(c, r)
                                        ffr = r
                                        ffc = c
                                        Exit Do
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    ' Forward moves one column right, then to column 0 of the next row, and past
                    ' the last row back to row 0. Backward does the reverse: from column 0 it goes
                    ' to column max_col of the previous row, and from the first row to the last.
                    If fb > 0 Then
                        c = c + 1
                        If c > max_col Then
                            r = r + 1
                            c = 0
                            If r >= DataGridViewOKword.Rows.Count Then
                                r = 0
                            End If
                        End If
                    ElseIf fb < 0 Then
                        c = c - 1
                        If c < 0 Then
                            r = r - 1
                            c = max_col
                            If r < 0 Then
                                r = DataGridViewOKword.Rows.Count - 1
                            End If
                        End If
                    End If
                    LoopCounter = LoopCounter - 1
                Loop While r * 100 + c <> Check_Position And LoopCounter > 0

                ' A miss resets the cursor to the top and clears the selection, so the next F3
                ' starts again from row 0.
                If ffr >= 0 And ffc >= 0 Then
                    OKSearch_row = ffr
                    OKSearch_col = ffc
                Else
                    OKSearch_row = 0
                    OKSearch_col = 0
                    DataGridViewOKword.ClearSelection()
                End If

            End If

        Else
            ' For an empty query or empty grid, the selection is cleared and the grid scrolled to
            ' the top. An exception from the scroll, such as on a grid with no rows, is logged.
            Try
                DataGridViewOKword.ClearSelection()
                DataGridViewOKword.FirstDisplayedScrollingRowIndex = 0
            Catch ex As Exception
                log1write("【エラー】Grid_shortcut_YLSearch内でエラーが発生しました。" & ex.Message, 0)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Searches again as the user types. Text set while ComboboxSearch_NoRefresh is raised is
    ''' ignored.
    ''' </summary>
    Private Sub ComboBoxSearchOK_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxSearchOK.TextChanged
        If ComboboxSearch_NoRefresh = 0 Then
            Dim tmpstr As String = ComboBoxSearchOK.Text
            ' "System.Data.DataRowView" is the text a bound combobox can show before DisplayMember
            ' takes effect, so it is never used as a query. Unchanged text is also skipped, so the
            ' grid selection is not redone.
            If tmpstr <> OKSearch_str And tmpstr <> "System.Data.DataRowView" Then
                OKSearch_str = ComboBoxSearchOK.Text
                Grid_shortcut_OKSearch(ComboBoxSearchOK.Text, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Entering the box reruns the first-hit search, so the grid shows matches for the text already
    ''' there.
    ''' </summary>
    Private Sub ComboBoxSearchOK_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxSearchOK.Enter
        Grid_shortcut_OKSearch(ComboBoxSearchOK.Text, 0)
    End Sub
    ''' <summary>
    ''' Leaving the box stores the text in history category 1 and resets the search cursor, so a
    ''' later F3 starts from the top.
    ''' </summary>
    Private Sub ComboBoxSearchOK_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxSearchOK.Leave
        F_write_rireki(1)
        OKSearch_row = 0
        OKSearch_col = 0
    End Sub
    ''' <summary>
    ''' Ctrl+F reruns the first-hit search, Shift+F3 steps backward and plain F3 steps forward.
    ''' Shift+F3 is tested before plain F3 because both have KeyCode F3.
    ''' </summary>
    Private Sub ComboBoxSearchOK_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ComboBoxSearchOK.KeyDown
        If e.Control And e.KeyCode = Keys.F Then
            Grid_shortcut_OKSearch(ComboBoxSearchOK.Text, 0)
        ElseIf e.Shift And e.KeyCode = Keys.F3 Then
            Grid_shortcut_OKSearch(ComboBoxSearchOK.Text, -1)
        ElseIf e.KeyCode = Keys.F3 Then
            Grid_shortcut_OKSearch(ComboBoxSearchOK.Text, 1)
        End If
    End Sub

    ''' <summary>
    ''' In the grid, Ctrl+F moves focus to the search box, whose Enter handler then runs the
    ''' first-hit search. The F3 keys step through matches using the box's text.
    ''' </summary>
    Private Sub DataGridViewOKword_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridViewOKword.KeyDown
        If e.Control And e.KeyCode = Keys.F Then
            ComboBoxSearchOK.Focus()
        ElseIf e.Shift And e.KeyCode = Keys.F3 Then
            Grid_shortcut_OKSearch(ComboBoxSearchOK.Text, -1)
        ElseIf e.KeyCode = Keys.F3 Then
            Grid_shortcut_OKSearch(ComboBoxSearchOK.Text, 1)
        End If
    End Sub


    ''' <summary>
    ''' Works like Grid_shortcut_OKSearch, but on the NG word grid and its NGSearch_row/NGSearch_col
    ''' cursor.
    ''' </summary>
    Private Sub Grid_shortcut_NGSearch(ByVal s As String, ByVal fb As Integer)

        ' Each row has eight column positions here, so the 5000-step cap covers at most 625 rows
        ' per lap, and r * 100 + c stays unique.
        Dim max_col As Integer = 7
        Dim target_col As Integer = 0
        Dim hs As String
        Dim UpDown As Integer = fb ' 0=first

        s = Trim(s)
        s = StrConv(s, VbStrConv.Wide, 0)
        If (s.Length > 0 And DataGridViewNGword.Rows.Count > 0) Then

            If UpDown = 0 Then
                Try
                    Dim ffr As Integer = -1
                    Dim ffc As Integer = -1
                    DataGridViewNGword.ClearSelection()
                    For r = 0 To DataGridViewNGword.Rows.Count - 1
                        If DataGridViewNGword.Rows(r).Visible Then
                            Try
                                hs = StrConv(CStr(DataGridViewNGword.Rows(r).Cells(target_col).Value), VbStrConv.Wide, 0)
                                If hs.IndexOf(s, StringComparison.OrdinalIgnoreCase) >= 0 Then
                                    DataGridViewNGword.Rows(r).Cells(target_col).Selected = True
                                    If ffr < 0 Then
                                        ffr = r
                                        ffc = target_col
                                    End If
                                End If
                            Catch ex As Exception

                            End Try
                        End If
                    Next
                    If ffr >= 0 Then
                        If Not DataGridViewNGword.Rows(ffr).Cells(ffc).Displayed Then
                            DataGridViewNGword.FirstDisplayedScrollingRowIndex = ffr
                        End If
                        NGSearch_row = ffr
                        NGSearch_col = -1
                    End If
                Catch ex As Exception
                    log1write("【エラー】Grid_shortcut_YLSearch内でエラーが発生しました[A]。" & ex.Message, 0)
                End Try

            Else

                Dim ffr As Integer = -1
                Dim ffc As Integer = -1

                If NGSearch_col < 0 Then
                    NGSearch_col = 0
                ElseIf NGSearch_col > max_col Then
                    NGSearch_col = 0
                End If
                If NGSearch_row < 0 Then
                    NGSearch_row = 0
                ElseIf NGSearch_row >= DataGridViewNGword.Rows.Count Then
                    NGSearch_row = 0
                End If
                Dim Check_Position As Integer = NGSearch_row * 100 + NGSearch_col
                Dim c As Integer = NGSearch_col
                Dim r As Integer = NGSearch_row
                Dim LoopCounter As Integer = 5000

                DataGridViewNGword.ClearSelection()
                Do
                    Try
                        If r * 100 + c <> Check_Position Then
                            If DataGridViewNGword.Rows(r).Visible Then
                                If c = target_col Then
                                    hs = StrConv(CStr(DataGridViewNGword.Rows(r).Cells(c).Value), VbStrConv.Wide, 0)
                                    If hs.IndexOf(s, StringComparison.OrdinalIgnoreCase) >= 0 Then
                                        DataGridViewNGword.Rows(r).Cells(c).Selected = True
                                        If Not DataGridViewNGword.Rows(r).Cells(c).Displayed Then
                                            DataGridViewNGword.FirstDisplayedScrollingRowIndex = r
                                        End If
                                        DataGridViewNGword.CurrentCell = DataGridViewNGword(c, r)
                                        ffr = r
                                        ffc = c
                                        Exit Do
                                    End If
                                End If
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    If fb > 0 Then
                        c = c + 1
                        If c > max_col Then
                            r = r + 1
                            c = 0
                            If r >= DataGridViewNGword.Rows.Count Then
                                r = 0
                            End If
                        End If
                    ElseIf fb < 0 Then
                        c = c - 1
                        If c < 0 Then
                            r = r - 1
                            c = max_col
                            If r < 0 Then
                                r = DataGridViewNGword.Rows.Count - 1
                            End If
                        End If
                    End If
                    LoopCounter = LoopCounter - 1
                Loop While r * 100 + c <> Check_Position And LoopCounter > 0

                If ffr >= 0 And ffc >= 0 Then
                    NGSearch_row = ffr
                    NGSearch_col = ffc
                Else
                    NGSearch_row = 0
                    NGSearch_col = 0
                    DataGridViewNGword.ClearSelection()
                End If

            End If

        Else
            Try
                DataGridViewNGword.ClearSelection()
                DataGridViewNGword.FirstDisplayedScrollingRowIndex = 0
            Catch ex As Exception
                log1write("【エラー】Grid_shortcut_YLSearch内でエラーが発生しました。" & ex.Message, 0)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' The NG version of the OK TextChanged handler, with the same guards against rebinding and the
    ''' DataRowView placeholder text.
    ''' </summary>
    Private Sub ComboBoxSearchNG_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxSearchNG.TextChanged
        If ComboboxSearch_NoRefresh = 0 Then
            Dim tmpstr As String = ComboBoxSearchNG.Text
            If tmpstr <> NGSearch_str And tmpstr <> "System.Data.DataRowView" Then
                NGSearch_str = ComboBoxSearchNG.Text
                Grid_shortcut_NGSearch(ComboBoxSearchNG.Text, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Entering the NG box reruns the first-hit search on the NG grid.
    ''' </summary>
    Private Sub ComboBoxSearchNG_Enter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxSearchNG.Enter
        Grid_shortcut_NGSearch(ComboBoxSearchNG.Text, 0)
    End Sub
    ''' <summary>
    ''' Leaving the box stores the text in history category 2 and resets the NG cursor to the top.
    ''' </summary>
    Private Sub ComboBoxSearchNG_Leave(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxSearchNG.Leave
        F_write_rireki(2)
        NGSearch_row = 0
        NGSearch_col = 0
    End Sub
    ''' <summary>
    ''' The same key mapping as the OK box, applied to the NG grid search.
    ''' </summary>
    Private Sub ComboBoxSearchNG_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles ComboBoxSearchNG.KeyDown
        If e.Control And e.KeyCode = Keys.F Then
            Grid_shortcut_NGSearch(ComboBoxSearchNG.Text, 0)
        ElseIf e.Shift And e.KeyCode = Keys.F3 Then
            Grid_shortcut_NGSearch(ComboBoxSearchNG.Text, -1)
        ElseIf e.KeyCode = Keys.F3 Then
            Grid_shortcut_NGSearch(ComboBoxSearchNG.Text, 1)
        End If
    End Sub

    ''' <summary>
    ''' The same as the OK grid: Ctrl+F moves focus to the NG box, and the F3 keys step through
    ''' matches using its text.
    ''' </summary>
    Private Sub DataGridViewNGword_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles DataGridViewNGword.KeyDown
        If e.Control And e.KeyCode = Keys.F Then
            ComboBoxSearchNG.Focus()
        ElseIf e.Shift And e.KeyCode = Keys.F3 Then
            Grid_shortcut_NGSearch(ComboBoxSearchNG.Text, -1)
        ElseIf e.KeyCode = Keys.F3 Then
            Grid_shortcut_NGSearch(ComboBoxSearchNG.Text, 1)
        End If
    End Sub

End Class
