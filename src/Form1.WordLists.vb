' Loads, saves and displays the OK-word and NG-word lists that the form keeps in OKword_list and
' NGword_list. Each list is read once from a Shift_JIS, tab-separated text file, with expired rows
' dropped. An empty entry is appended and the array is sorted. The matching write routine sorts
' again and rewrites the file from the array, skipping empty words. The show_grid routines copy a
' sorted list into its DataGridView one cell at a time through F_set_grid_NG or F_set_grid_OK.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Returns 1 when OKword_list is ready, either newly read or already present. Returns 0 when
    ''' the path is empty or the file is missing, and in that case the list stays Nothing.
    ''' </summary>
    Private Function read_OKword() As Integer
        Dim ret As Integer = 0
        Dim mystr As String = ""


        ' The file is read only while the list is Nothing, so a later call keeps in-memory edits
        ' and hit counts instead of reloading.
        If OKword_list Is Nothing = True Then

            If OKword_file.Length = 0 Then
                log1write("【エラー】OKword.txtへのパスが設定されていません", 0)
            Else

                If file_exist(OKword_file) = 1 Then

                    Dim tmpline As String()
                    ' First pass: build mystr from the lines that survive the expiry check, each
                    ' one rejoined with CRLF.
                    tmpline = file2line(OKword_file, "shift_jis")

                    If tmpline Is Nothing = False Then
                        For i = 0 To tmpline.Length - 1
                            Dim tmp2str As String() = tmpline(i).Split(vbTab)


                            Dim comment_row As Integer = 0

                            ' A row whose first field starts with ";" is flagged, so it skips the
                            ' expiry test and is passed through unchanged like a one-field row.
                            If tmp2str(0).Length > 0 Then
                                If tmp2str(0).Substring(0, 1) = ";" Then
                                    comment_row = 1
                                End If
                            End If

                            ' Only rows with a second field can expire. Rows with just a word go
                            ' straight to mystr.
                            If tmp2str.Length >= 2 And comment_row = 0 Then

                                Dim Limit_unix As Integer = 0

                                ' A positive number is taken as a Unix time. Any other non-empty
                                ' text is parsed with time2unix, and a parse failure leaves 0,
                                ' meaning no limit.
                                If IsNumeric(tmp2str(1)) = True Then
                                    If Val(tmp2str(1)) > 0 Then
                                        Limit_unix = Val(tmp2str(1))
                                    End If
                                Else
                                    If tmp2str(1).Length > 0 Then
                                        Try
                                            Limit_unix = time2unix(tmp2str(1).Trim)
                                        Catch ex As Exception

                                        End Try
                                    End If
                                End If

                                ' A row is kept while now is at or before the limit. With limit
                                ' 1000, it is kept at 1000 and dropped at 1001.
                                If Limit_unix > 0 Then
                                    If time2unix(Now) <= Limit_unix Then
                                        mystr = mystr & tmpline(i) & vbCrLf
                                    End If
                                Else
                                    mystr = mystr & tmpline(i) & vbCrLf
                                End If

                            Else
                                mystr = mystr & tmpline(i) & vbCrLf
                            End If

                        Next
                    End If

                    ' Second pass: turn the kept lines into structures. The trailing CRLF adds a
                    ' last empty line, which the length check below skips.
                    Dim tmpline2() As String = Split(mystr, vbCrLf)

                    Dim tmp_OKword_count As Integer = 0

                    For i = 0 To tmpline2.Length - 1

                        Dim tmp2str As String() = tmpline2(i).Split(vbTab)

                        ' Each non-empty word grows the array by one. The columns are word, limit,
                        ' hit count, last hit time and last hit title.
                        If tmp2str(0).Length > 0 Then
                            ReDim Preserve OKword_list(tmp_OKword_count)
                            OKword_list(tmp_OKword_count).OKword = tmp2str(0).Trim
                            If tmp2str.Length >= 2 Then
                                ' Val gives 0 for date text, so a non-numeric field is parsed
                                ' again as a date.
                                OKword_list(tmp_OKword_count).limit_time = Val(tmp2str(1))
                                ' 日付で書かれた有効期限（読めない日付は期限なし）
                                If Not IsNumeric(tmp2str(1)) Then
                                    Try
                                        OKword_list(tmp_OKword_count).limit_time = time2unix(tmp2str(1).Trim)
                                    Catch ex As Exception
                                        OKword_list(tmp_OKword_count).limit_time = 0
                                    End Try
                                End If
                            End If
                            If tmp2str.Length >= 3 Then
                                OKword_list(tmp_OKword_count).hit_count = Val(tmp2str(2))
                            End If
                            If tmp2str.Length >= 4 Then
                                OKword_list(tmp_OKword_count).Last_hit_time = Val(tmp2str(3))
                            End If

                            If tmp2str.Length >= 5 Then
                                OKword_list(tmp_OKword_count).Last_hit_title = tmp2str(4).Trim
                            Else
                                OKword_list(tmp_OKword_count).Last_hit_title = ""
                            End If


                            tmp_OKword_count = tmp_OKword_count + 1
                        End If

                    Next

                    ' One extra empty entry is always appended, so a successful read leaves at
                    ' least one element even for an empty file. The writers skip this entry.
                    ReDim Preserve OKword_list(tmp_OKword_count)
                    OKword_list(tmp_OKword_count).OKword = ""
                    OKword_list(tmp_OKword_count).limit_time = 0
                    OKword_list(tmp_OKword_count).hit_count = 0
                    OKword_list(tmp_OKword_count).Last_hit_time = 0
                    OKword_list(tmp_OKword_count).Last_hit_title = ""

                    ' Sorting relies on the element type's own comparison. Where the empty entry
                    ' lands depends on that comparison.
                    Array.Sort(OKword_list)
                    log1write("OKword.txtを読み込みました", 0)
                    ret = 1
                Else
                    log1write("OKword.txtが見つかりません", 0)
                End If

            End If
        Else
            ' An already loaded list counts as success without touching the file.
            ret = 1
        End If


        Return ret

    End Function

    ''' <summary>
    ''' Rewrites OKword.txt from OKword_list as tab-separated lines in the same five-column order
    ''' the reader expects.
    ''' </summary>
    Private Sub write_OKword()
        Dim savebuff As String = ""

        If OKword_list Is Nothing = False Then

            Array.Sort(OKword_list)

            For i = 0 To OKword_list.Length - 1
                If OKword_list(i).OKword.Length > 0 Then
                    savebuff = savebuff & OKword_list(i).OKword & vbTab
                    ' limit_time is written as a number, so a date-form limit becomes Unix seconds
                    ' after the first save.
                    savebuff = savebuff & OKword_list(i).limit_time & vbTab
                    savebuff = savebuff & OKword_list(i).hit_count & vbTab
                    savebuff = savebuff & OKword_list(i).Last_hit_time & vbTab
                    savebuff = savebuff & OKword_list(i).Last_hit_title
                    savebuff = savebuff & vbCrLf
                End If
            Next
        End If


        ' An empty buffer with a grid of at most one row is what show_grid_OKword leaves for a
        ' list holding only the empty entry. Saving that state would wipe the file, so it is
        ' checked first.
        If savebuff.Length = 0 And DataGridViewOKword.Rows.Count <= 1 Then
            If file_exist(OKword_file) = 1 Then
                ' IndexOf greater than 0 means the trimmed file still has a line break, so it
                ' holds two or more lines. That save is refused, while a one-line file may be
                ' emptied.
                If file2str(OKword_file, "shift_jis").Trim.IndexOf(vbCrLf) > 0 Then
                    log1write("【警告】2行以上のOKワードを消去しようとしました。OKwordの保存はスルーされました", 0)
                    Exit Sub
                End If
            End If

        End If

        ' Overwrites the whole file. Rows the reader dropped as expired are therefore gone from
        ' disk after this save.
        str2file(OKword_file, savebuff, "shift_jis")

    End Sub


    ''' <summary>
    ''' Same contract as read_OKword: returns 1 when NGword_list is loaded or already present, and 0
    ''' on a missing path or file.
    ''' </summary>
    Private Function read_NGword() As Integer
        Dim ret As Integer = 0

        If NGword_list Is Nothing = True Then

            If NGword_file.Length = 0 Then
                log1write("【エラー】NGword.txtへのパスが設定されていません", 0)
            Else
                If file_exist(NGword_file) = 1 Then

                    ' The whole file is split on CRLF in one pass. Unlike the OK list, there is no
                    ' special handling of ";" rows.
                    Dim tmpline() As String = Split(file2str(NGword_file, "shift_jis"), vbCrLf)

                    Dim tmp_NGword_count As Integer = 0

                    For i = 0 To tmpline.Length - 1

                        Dim tmp2str As String() = tmpline(i).Split(vbTab)

                        Dim Enable_flag As Integer = 1
                        Dim Limit_unix As Integer = 0

                        ' The expiry date is the fourth field and follows the same rules as in
                        ' read_OKword: a positive number, else a parsed date, else no limit.
                        If tmp2str.Length >= 4 Then
                            If IsNumeric(tmp2str(3)) = True Then
                                If Val(tmp2str(3)) > 0 Then
                                    Limit_unix = Val(tmp2str(3))
                                End If
                            Else
                                If tmp2str(3).Length > 0 Then
                                    Try
                                        Limit_unix = time2unix(tmp2str(3).Trim)
                                    Catch ex As Exception

                                    End Try
                                End If
                            End If

                            ' A row past its limit is dropped outright. With limit 1000 and now at
                            ' 1001, Enable_flag becomes 0 and nothing is stored.
                            If Limit_unix > 0 Then
                                If time2unix(Now) > Limit_unix Then
                                    Enable_flag = 0
                                End If
                            End If
                        End If

                        ' The columns are word, station, hour, limit, hit count, last hit time and
                        ' title. Missing text fields become empty strings.
                        If tmp2str(0).Length > 0 And Enable_flag = 1 Then
                            ReDim Preserve NGword_list(tmp_NGword_count)
                            NGword_list(tmp_NGword_count).NGword = tmp2str(0).Trim
                            If tmp2str.Length >= 2 Then
                                NGword_list(tmp_NGword_count).NGstation = tmp2str(1).Trim
                            Else
                                NGword_list(tmp_NGword_count).NGstation = ""
                            End If
                            If tmp2str.Length >= 3 Then
                                NGword_list(tmp_NGword_count).NGhour = tmp2str(2).Trim
                            Else
                                NGword_list(tmp_NGword_count).NGhour = ""
                            End If
                            If tmp2str.Length >= 4 Then
                                NGword_list(tmp_NGword_count).limit_time = Limit_unix
                            End If
                            If tmp2str.Length >= 5 Then
                                NGword_list(tmp_NGword_count).hit_count = Val(tmp2str(4))
                            End If
                            If tmp2str.Length >= 6 Then
                                NGword_list(tmp_NGword_count).last_hit_time = Val(tmp2str(5))
                            End If
                            If tmp2str.Length >= 7 Then
                                NGword_list(tmp_NGword_count).Last_hit_title = tmp2str(6).Trim
                            Else
                                NGword_list(tmp_NGword_count).Last_hit_title = ""
                            End If
                            tmp_NGword_count = tmp_NGword_count + 1
                        End If
                    Next

                    ' As in read_OKword, an empty entry is appended before sorting, and the
                    ' writers skip it.
                    ReDim Preserve NGword_list(tmp_NGword_count)
                    NGword_list(tmp_NGword_count).NGword = ""
                    NGword_list(tmp_NGword_count).NGstation = ""
                    NGword_list(tmp_NGword_count).NGhour = ""
                    NGword_list(tmp_NGword_count).limit_time = 0
                    NGword_list(tmp_NGword_count).hit_count = 0
                    NGword_list(tmp_NGword_count).last_hit_time = 0
                    NGword_list(tmp_NGword_count).Last_hit_title = ""
                    Array.Sort(NGword_list)
                    log1write("NGword.txtを読み込みました", 0)
                    ret = 1
                Else
                    log1write("NGword.txtが見つかりません", 0)
                End If
            End If
        Else
            ret = 1
        End If

        Return ret
    End Function


    ''' <summary>
    ''' Writes all seven NG columns per non-empty word, in reader order.
    ''' </summary>
    Private Sub write_NGword()

        Dim savebuff As String = ""


        If NGword_list Is Nothing = False Then

            Array.Sort(NGword_list)

            For i = 0 To NGword_list.Length - 1
                If NGword_list(i).NGword.Length > 0 Then
                    savebuff = savebuff & NGword_list(i).NGword & vbTab
                    savebuff = savebuff & NGword_list(i).NGstation & vbTab
                    savebuff = savebuff & NGword_list(i).NGhour & vbTab
                    savebuff = savebuff & NGword_list(i).limit_time & vbTab
                    savebuff = savebuff & NGword_list(i).hit_count & vbTab
                    savebuff = savebuff & NGword_list(i).last_hit_time & vbTab
                    savebuff = savebuff & NGword_list(i).Last_hit_title
                    savebuff = savebuff & vbCrLf
                End If
            Next

        End If

        ' Same overwrite guard as write_OKword: an empty save over a file of two or more lines is
        ' refused and logged.
        If savebuff.Length = 0 And DataGridViewNGword.Rows.Count <= 1 Then
            If file_exist(NGword_file) = 1 Then
                If file2str(NGword_file, "shift_jis").Trim.IndexOf(vbCrLf) > 0 Then
                    log1write("【警告】2行以上のNGワードを消去しようとしました。NGwordの保存はスルーされました", 0)
                    Exit Sub
                End If
            End If

        End If

        str2file(NGword_file, savebuff, "shift_jis")

    End Sub

    ''' <summary>
    ''' Shows NGword_list in DataGridViewNGword, one grid row per array element, including the empty
    ''' entry.
    ''' </summary>
    Private Sub show_grid_NGword()
        ' NGword_refreshing is set to 1 while the grid is rewritten and set back to 0 at the end.
        NGword_refreshing = 1

        If NGword_list Is Nothing = False Then
            Array.Sort(NGword_list)

            DataGridViewNGword.SuspendLayout()

            Try

                ' Rows are added or removed from the end so the row count matches the array length
                ' before cells are written by index.
                Dim listcount As Integer = DataGridViewNGword.Rows.Count
                If listcount < NGword_list.Length Then
                    DataGridViewNGword.Rows.Add(NGword_list.Length - listcount)
                ElseIf listcount > NGword_list.Length Then
                    Do While listcount > NGword_list.Length
                        DataGridViewNGword.Rows.RemoveAt(listcount - 1)
                        listcount = DataGridViewNGword.Rows.Count
                    Loop
                End If
            Catch ex As Exception
                log1write("【エラー】DataGridViewNGword列数調整中にエラーが発生しました。画面更新は中断されました。" & ex.Message, 0)
                Exit Sub
            End Try

            For i = 0 To NGword_list.Length - 1

                ' Colors come from the configured strings through ColorConverter for every row.
                Dim textcolor As Color = New ColorConverter().ConvertFromString(ForeColor_Default)
                Dim cellbackcolor As Color = New ColorConverter().ConvertFromString(BackColor_Default)
                Dim cellbackcolor_noReserve As Color = New ColorConverter().ConvertFromString(BackColor_NoReserve)

                F_set_grid_NG(0, i, NGword_list(i).NGword, textcolor, cellbackcolor) ' NGword

                ' A station value starting with "<>" means "other than". For "<>3", column 1 shows
                ' "3" and column 2 shows 以外. Values without the prefix show as-is with column 2
                ' blank.
                If (NGword_list(i).NGstation & "").IndexOf("<>") <> 0 Then
                    F_set_grid_NG(1, i, NGword_list(i).NGstation, textcolor, cellbackcolor)      'インクルードstation
                    F_set_grid_NG(2, i, "", textcolor, cellbackcolor)        'イクスクルードstation
                Else
                    F_set_grid_NG(1, i, NGword_list(i).NGstation.Substring(1).TrimStart(">"), textcolor, cellbackcolor)
                    F_set_grid_NG(2, i, "以外", textcolor, cellbackcolor)
                End If
                ' The hour field uses the same "<>" convention in columns 3 and 4.
                If (NGword_list(i).NGhour & "").IndexOf("<>") <> 0 Then
                    F_set_grid_NG(3, i, NGword_list(i).NGhour, textcolor, cellbackcolor)    'インクルードhour
                    F_set_grid_NG(4, i, "", textcolor, cellbackcolor)
                Else
                    F_set_grid_NG(3, i, NGword_list(i).NGhour.Substring(1).TrimStart(">"), textcolor, cellbackcolor)
                    F_set_grid_NG(4, i, "以外", textcolor, cellbackcolor)
                End If

                Dim tmp_hit As String = ""
                ' Zero hits shows as a blank cell rather than "0".
                If NGword_list(i).hit_count > 0 Then tmp_hit = NGword_list(i).hit_count.ToString

                ' A positive limit is shown as a yyyy/MM/dd date, and 0 is shown blank.
                If NGword_list(i).limit_time > 0 Then
                    F_set_grid_NG(5, i, unix2time(NGword_list(i).limit_time).ToString("yyyy/MM/dd"), textcolor, cellbackcolor) 'limit
                Else
                    F_set_grid_NG(5, i, "", textcolor, cellbackcolor)
                End If

                ' The hit count and last hit time columns use the BackColor_NoReserve background.
                F_set_grid_NG(6, i, tmp_hit, textcolor, cellbackcolor_noReserve) ' hit_count

                Dim tmp_last_hit_time As String = ""
                ' last_hit_time is shown as its raw number, blank when 0.
                If NGword_list(i).last_hit_time > 0 Then tmp_last_hit_time = NGword_list(i).last_hit_time.ToString

                F_set_grid_NG(7, i, tmp_last_hit_time, textcolor, cellbackcolor_noReserve) ' last_hit_time
                F_set_grid_NG(8, i, NGword_list(i).Last_hit_title & "", textcolor, cellbackcolor)  ' last_hit_title


                ' The last hit title is also set as the tooltip of the hit count and last hit time
                ' cells, and cleared when there is no title.
                If (NGword_list(i).Last_hit_title & "").Length > 0 Then

                    DataGridViewNGword.Rows(i).Cells(6).ToolTipText = NGword_list(i).Last_hit_title
                    DataGridViewNGword.Rows(i).Cells(7).ToolTipText = NGword_list(i).Last_hit_title

                Else
                    DataGridViewNGword.Rows(i).Cells(6).ToolTipText = ""
                    DataGridViewNGword.Rows(i).Cells(7).ToolTipText = ""
                End If

            Next

            ' ResumeLayout(False) resumes layout without forcing an immediate layout pass.
            DataGridViewNGword.ResumeLayout(False)
            DataGridViewNGword.ClearSelection()

        Else
            ' With no list loaded, the grid is emptied.
            DataGridViewNGword.Rows.Clear()
        End If


        NGword_refreshing = 0

    End Sub

    ''' <summary>
    ''' Writes one NG grid cell (column x, row y) with its colors. An exception is logged and only
    ''' that cell is skipped.
    ''' </summary>
    Sub F_set_grid_NG(ByVal x As Integer, ByVal y As Integer, ByVal text As String, Optional ByVal fc As Object = Nothing, Optional ByVal bc As Object = Nothing, Optional ByVal NG_invisible As Integer = 0)

        Try
            ' A column 5 pixels wide or narrower gets a single space instead of the value.
            If Me.DataGridViewNGword.Columns(x).Width <= 5 Then text = " "

            ' Missing colors fall back to the textcolor and cellbackcolor visible at class scope.
            If fc = Nothing Then fc = textcolor
            If bc = Nothing Then bc = cellbackcolor

            Me.DataGridViewNGword.Rows(y).Cells(x).Value = text
            Me.DataGridViewNGword.Item(x, y).Style.ForeColor = fc
            Me.DataGridViewNGword.Item(x, y).Style.BackColor = bc

        Catch ex As Exception
            log1write("【エラー】グリッド描画中にエラーが発生しました(" & x.ToString & ":" & y.ToString & ") " & ex.Message, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Shows OKword_list in DataGridViewOKword in the same way as show_grid_NGword, with
    ''' OKword_refreshing set during the update.
    ''' </summary>
    Private Sub show_grid_OKword()
        OKword_refreshing = 1

        If OKword_list Is Nothing = False Then

            Array.Sort(OKword_list)

            DataGridViewOKword.SuspendLayout()

            Try
                ' Matches the row count to the array length, removing surplus rows from the end.
                Dim listcount As Integer = DataGridViewOKword.Rows.Count
                If listcount < OKword_list.Length Then
                    DataGridViewOKword.Rows.Add(OKword_list.Length - listcount)
                ElseIf listcount > OKword_list.Length Then
                    Do While listcount > OKword_list.Length
                        DataGridViewOKword.Rows.RemoveAt(listcount - 1)
                        listcount = DataGridViewOKword.Rows.Count
                    Loop
                End If
            Catch ex As Exception
                log1write("【エラー】DataGridViewOKword列数調整中にエラーが発生しました。画面更新は中断されました。" & ex.Message, 0)
                Exit Sub
            End Try
            If OKword_list.Count > 0 Then
                For i = 0 To OKword_list.Count - 1

                    Dim textcolor As Color = New ColorConverter().ConvertFromString(ForeColor_Default)
                    Dim cellbackcolor As Color = New ColorConverter().ConvertFromString(BackColor_Default)

                    F_set_grid_OK(0, i, OKword_list(i).OKword, textcolor, cellbackcolor)

                    ' A positive limit is shown as a yyyy/MM/dd date, and 0 is shown blank.
                    If OKword_list(i).limit_time > 0 Then
                        F_set_grid_OK(1, i, unix2time(OKword_list(i).limit_time).ToString("yyyy/MM/dd"), textcolor, cellbackcolor)
                    Else
                        F_set_grid_OK(1, i, "", textcolor, cellbackcolor)
                    End If
                    ' The numbers are converted to text as they are, so unlike the NG grid, 0 hits
                    ' and a 0 hit time show as "0".
                    F_set_grid_OK(2, i, OKword_list(i).hit_count, textcolor, cellbackcolor)
                    F_set_grid_OK(3, i, OKword_list(i).Last_hit_time, textcolor, cellbackcolor)
                    F_set_grid_OK(4, i, OKword_list(i).Last_hit_title, textcolor, cellbackcolor)
                Next
            End If
            DataGridViewOKword.ResumeLayout(False)
            DataGridViewOKword.ClearSelection()

        Else
            DataGridViewOKword.Rows.Clear()
        End If

        OKword_refreshing = 0

    End Sub

    ''' <summary>
    ''' Same cell writer as F_set_grid_NG, applied to DataGridViewOKword.
    ''' </summary>
    Sub F_set_grid_OK(ByVal x As Integer, ByVal y As Integer, ByVal text As String, Optional ByVal fc As Object = Nothing, Optional ByVal bc As Object = Nothing, Optional ByVal NG_invisible As Integer = 0)

        Try
            ' Columns 5 pixels wide or narrower are filled with a space.
            If Me.DataGridViewOKword.Columns(x).Width <= 5 Then text = " "

            If fc = Nothing Then fc = textcolor
            If bc = Nothing Then bc = cellbackcolor

            Me.DataGridViewOKword.Rows(y).Cells(x).Value = text
            Me.DataGridViewOKword.Item(x, y).Style.ForeColor = fc
            Me.DataGridViewOKword.Item(x, y).Style.BackColor = bc

        Catch ex As Exception
            log1write("【エラー】グリッド描画中にエラーが発生しました(" & x.ToString & ": " & y.ToString & ") " & ex.Message, 0)
        End Try
    End Sub

End Class
