' Implements a title search over the reservation grid, plus a few small handlers for other grids
' and option controls. Typing, focusing or pressing Ctrl+F in the search combo runs a full pass
' that highlights every matching cell in grid columns 9 and 10. F3 and Shift+F3 step forward or
' backward one match at a time. TitleSearch_row and TitleSearch_col hold the cursor these modes
' share: a full pass leaves the column at -1, stepping normalises and advances it, and leaving the
' combo resets it. Two other grids show stored numbers as dates, and two option controls copy
' their values into fields.
Partial Public Class Form1
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' An fb of 0 runs the full highlight pass, a positive fb finds the next match after the saved
	''' cursor, and a negative fb finds the previous one. Both the search text and the cell text are
	''' converted to full-width and compared ignoring case, so half-width and full-width forms of
	''' the same text match.
	''' </summary>
	Private Sub Grid_shortcut_TitleSearch(ByVal s As String, ByVal fb As Integer)
		Dim NOcol As Integer = 10
		Dim Titlecol As Integer = 10
		s = Trim(s)
		s = StrConv(s, vbWide)
		' Empty search text or an empty grid falls through to clearing the selection and scrolling
		' to the top.
		If s.Length > 0 And DataGridViewReserve.Rows.Count > 0 Then
			If fb = 0 Then
				Try
					Dim ex_row As Integer = -1
					Dim ex_col As Integer = -1
					DataGridViewReserve.ClearSelection()
					For i As Integer = 0 To DataGridViewReserve.Rows.Count() - 1
						If DataGridViewReserve.Rows(i).Visible Then
							' A row whose cell value can't be converted or compared is skipped
							' here, so one bad row doesn't abort the pass.
							Try
								If StrConv(CType(DataGridViewReserve.Rows(i).Cells(Titlecol - 1).Value, String), vbWide).IndexOf(s, StringComparison.OrdinalIgnoreCase) >= 0 Then
									DataGridViewReserve.Rows(i).Cells(Titlecol - 1).Selected = True
									' Only the first matching row is remembered for scrolling, and
									' ex_col is set to Titlecol whichever of the two columns
									' matched.
									If ex_row < 0 Then
										ex_row = i
										ex_col = Titlecol
									End If
								End If
								If StrConv(CType(DataGridViewReserve.Rows(i).Cells(Titlecol).Value, String), vbWide).IndexOf(s, StringComparison.OrdinalIgnoreCase) >= 0 Then
									DataGridViewReserve.Rows(i).Cells(Titlecol).Selected = True
									If ex_row < 0 Then
										ex_row = i
										ex_col = Titlecol
									End If
								End If
							Catch ex As Exception
							End Try
						End If
					Next
					If ex_row >= 0 Then
						If DataGridViewReserve.Rows(ex_row).Cells(ex_col).Displayed = False Then
							DataGridViewReserve.FirstDisplayedScrollingRowIndex = ex_row
						End If
						TitleSearch_row = ex_row
						' A column of -1 is normalised to 0 by the next F3, so stepping starts at
						' this row and, going forward, reaches its column 9 first.
						TitleSearch_col = -1
					End If
				Catch ex As Exception
					log1write("【エラー】Grid_shortcut_YLSearch内でエラーが発生しました[A]。" + ex.Message, 0)
				End Try
				Return
			Else
				Dim ex_row As Integer = -1
				Dim ex_col As Integer = -1
				If TitleSearch_col < 0 Then
					TitleSearch_col = 0
				ElseIf TitleSearch_col > NOcol Then
					TitleSearch_col = 0
				End If
				If TitleSearch_row < 0 Then
					TitleSearch_row = 0
				ElseIf TitleSearch_row >= DataGridViewReserve.Rows.Count Then
					TitleSearch_row = 0
				End If
				' Each position gets the key row*100+col, which is unique because columns never
				' exceed NOcol (10); for example, row 3 column 9 is 309. The starting cell is
				' skipped, so repeated F3 moves past the current match, and the walk stops when it
				' wraps back to this key.
				Dim s_pos As Integer = TitleSearch_row * 100 + TitleSearch_col
				Dim s_col As Integer = TitleSearch_col
				Dim s_row As Integer = TitleSearch_row
				' The loop is capped at 5000 steps, which at 11 positions per row covers about 454
				' rows.
				Dim lc As Integer = 5000
				DataGridViewReserve.ClearSelection()
				Do
					Try
						If s_row * 100 + s_col <> s_pos Then
							If DataGridViewReserve.Rows(s_row).Visible Then
								Select Case s_col
									' Only the two title columns are compared; every other
									' position just advances the walk.
									Case (Titlecol - 1), Titlecol
										If StrConv(CType(DataGridViewReserve.Rows(s_row).Cells(s_col).Value, String), vbWide).IndexOf(s, StringComparison.OrdinalIgnoreCase) >= 0 Then
											DataGridViewReserve.Rows(s_row).Cells(s_col).Selected = True
											If DataGridViewReserve.Rows(s_row).Cells(s_col).Displayed = False Then
												DataGridViewReserve.FirstDisplayedScrollingRowIndex = s_row
											End If
											DataGridViewReserve.CurrentCell = DataGridViewReserve.Item(s_col, s_row)
											ex_row = s_row
											ex_col = s_col
											Exit Do
										End If
								End Select
							End If
						End If
					Catch ex As Exception
					End Try
					' Going forward past column 10 moves to column 0 of the next row, and past the
					' last row wraps to row 0; going backward mirrors this.
					If fb > 0 Then
						s_col = s_col + 1
						If s_col > NOcol Then
							s_row = s_row + 1
							s_col = 0
							If s_row >= DataGridViewReserve.Rows.Count Then
								s_row = 0
							End If
						End If
					ElseIf fb < 0 Then
						s_col = s_col - 1
						If s_col < 0 Then
							s_row = s_row - 1
							s_col = NOcol
							If s_row < 0 Then
								s_row = DataGridViewReserve.Rows.Count - 1
							End If
						End If
					End If
					lc = lc - 1
				Loop Until (s_row * 100 + s_col = s_pos) Or lc <= 0
				' When nothing matches, the cursor resets to row 0, column 0.
				If ex_row >= 0 And ex_col >= 0 Then
					TitleSearch_row = ex_row
					TitleSearch_col = ex_col
				Else
					TitleSearch_row = 0
					TitleSearch_col = 0
					DataGridViewReserve.ClearSelection()
				End If
				Return
			End If
		Else
			' Failures here, such as scrolling a grid with no rows, are logged instead of
			' propagating.
			Try
				DataGridViewReserve.ClearSelection()
				DataGridViewReserve.FirstDisplayedScrollingRowIndex = 0
			Catch ex As Exception
				log1write("【エラー】Grid_shortcut_YLSearch内でエラーが発生しました。" + ex.Message, 0)
			End Try
		End If
	End Sub


	Private Sub ComboBoxSearchTitle_TextChanged(sender As Object, e As EventArgs) Handles ComboBoxSearchTitle.TextChanged
		If ComboboxSearch_NoRefresh = 0 Then
			Dim s As String = ComboBoxSearchTitle.Text
			' This skips text identical to the last search and the type name that a data-bound
			' combo item yields as text.
			If (s <> TitleSearch_str) And (s <> "System.Data.DataRowView") Then
				TitleSearch_str = ComboBoxSearchTitle.Text
				Grid_shortcut_TitleSearch(ComboBoxSearchTitle.Text, 0)
			End If
		End If
	End Sub

	Private Sub ComboBoxSearchTitle_Enter(sender As Object, e As EventArgs) Handles ComboBoxSearchTitle.Enter
		Grid_shortcut_TitleSearch(ComboBoxSearchTitle.Text, 0)
	End Sub

	''' <summary>
	''' Resetting the cursor makes the next F3 after returning start from the top.
	''' </summary>
	Private Sub ComboBoxSearchTitle_Leave(sender As Object, e As EventArgs) Handles ComboBoxSearchTitle.Leave
		F_write_rireki(3)
		TitleSearch_row = 0
		TitleSearch_col = 0
	End Sub

	Private Sub ComboBoxSearchTitle_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles ComboBoxSearchTitle.KeyDown
		If e.Control And e.KeyCode = Keys.F Then
			Grid_shortcut_TitleSearch(ComboBoxSearchTitle.Text, 0)
		ElseIf e.Shift And e.KeyCode = Keys.F3 Then
			Grid_shortcut_TitleSearch(ComboBoxSearchTitle.Text, -1)
		ElseIf e.KeyCode = Keys.F3 Then
			Grid_shortcut_TitleSearch(ComboBoxSearchTitle.Text, 1)
		End If
	End Sub

	Private Sub DataGridViewReserve_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles DataGridViewReserve.KeyDown
		If e.Control And e.KeyCode = Keys.F Then
			' Moving focus raises the combo's Enter event, which runs the full highlight pass.
			ComboBoxSearchTitle.Focus()
		ElseIf e.Shift And e.KeyCode = Keys.F3 Then
			Grid_shortcut_TitleSearch(ComboBoxSearchTitle.Text, -1)
		ElseIf e.KeyCode = Keys.F3 Then
			Grid_shortcut_TitleSearch(ComboBoxSearchTitle.Text, 1)
		End If
	End Sub

	Private Sub DataGridViewNGword_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles DataGridViewNGword.CellFormatting
		Select Case e.ColumnIndex
			' A number between 0 and 10000 exclusive is treated as a day count from now; for
			' example, 30 shows the date 30 days ahead. Any other number goes through unix2time,
			' and non-numeric text is left as it is.
			Case 5
				' Appending "" turns a Nothing cell value into an empty string before the checks.
				Dim st As String = DataGridViewNGword.Rows(e.RowIndex).Cells(5).Value & ""
				If st.Length > 0 Then
					If IsNumeric(st) Then
						If CDbl(st) > 0 And CDbl(st) < 10000 Then
							e.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, Val(st), Now()).ToString("yyyy/MM/dd")
						Else
							Dim ti As Integer = Val(st)
							e.Value = unix2time(ti).ToString("yyyy/MM/dd")
						End If
						e.FormattingApplied = True
					End If
				End If

			Case 7
				Dim st As String = DataGridViewNGword.Rows(e.RowIndex).Cells(7).Value & ""
				If IsNumeric(st) Then
					Try
						' If the conversion fails, the error is logged and the raw value stays
						' displayed.
						Dim ti As DateTime = unix2time(CInt(Val(st)))
						e.Value = ti.ToString("MM/dd")
						e.FormattingApplied = True
					Catch ex As Exception
						log1write("【エラー】不正な日付です。" + st, 0)
					End Try

				End If
		End Select
	End Sub

	Private Sub DataGridViewOKword_CellFormatting(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles DataGridViewOKword.CellFormatting
		Select Case e.ColumnIndex
			' This uses the same rule as column 5 of the NG-word grid: a day count from now, or
			' otherwise unix2time.
			Case 1
				Dim st As String = DataGridViewOKword.Rows(e.RowIndex).Cells(1).Value & ""
				If st.Length > 0 Then
					If IsNumeric(st) Then
						If CDbl(st) > 0 And CDbl(st) < 10000 Then
							e.Value = DateAdd(Microsoft.VisualBasic.DateInterval.Day, Val(st), Now()).ToString("yyyy/MM/dd")
						Else
							Dim ti As Integer = Val(st)
							e.Value = unix2time(ti).ToString("yyyy/MM/dd")
						End If
						e.FormattingApplied = True
					End If
				End If
		End Select
	End Sub

	Private Sub CheckBoxRemoveMin_CheckedChanged(sender As Object, e As EventArgs) Handles CheckBoxRemoveMin.CheckedChanged
		If CheckBoxRemoveMin.Checked = True Then
			doNoReserveWithinMinChk = 1
		Else
			doNoReserveWithinMinChk = 0
		End If
	End Sub

	Private Sub TextBoxRemoveMin_TextChanged(sender As Object, e As EventArgs) Handles TextBoxRemoveMin.TextChanged
		' Val reads the leading number and gives 0 for empty or non-numeric text; for example,
		' "15min" stores 15.
		doNoReserveWithinMinVal = CInt(Val(TextBoxRemoveMin.Text))
	End Sub

	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		Try
			' The Finally block makes the base Dispose run even if disposing the components
			' throws.
			If disposing AndAlso components IsNot Nothing Then
				components.Dispose()
			End If
		Finally
			MyBase.Dispose(disposing)
		End Try
	End Sub
End Class
