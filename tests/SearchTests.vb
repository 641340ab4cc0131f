' The search box over the reservation grid (its own code in Form1.TitleSearch.vb): typing selects the
' matches, F3 / Shift+F3 walk them, leaving the box records rireki.txt and the drop-down lists it.
Public Class SearchTests

    <Fact>
    Public Sub Title_box_selects_walks_and_records_its_history()
        FormJobTests.WithTvRock(Sub(ini)
                                    Dim f = App.Start("TVReserveList.ini", ini, "rireki.txt", "3" & vbTab & "ロボット" & vbCrLf)
                                    Dim g = f.DataGridViewReserve
                                    Dim box = f.ComboBoxSearchTitle
                                    Dim key = Sub(k As Keys) App.Method(f, "ComboBoxSearchTitle_KeyDown", box, New KeyEventArgs(k))
                                    box.Focus()
                                    box.Text = "魔法"
                                    ' rows 2 and 9 are 魔法少女の森
                                    Assert.Equal({2, 9}, g.SelectedCells.Cast(Of DataGridViewCell).Select(Function(c) c.RowIndex).OrderBy(Function(r) r))
                                    key(Keys.F3)
                                    Assert.Equal(2, g.CurrentCell.RowIndex)
                                    key(Keys.F3)
                                    Assert.Equal(9, g.CurrentCell.RowIndex)
                                    key(Keys.F3 Or Keys.Shift)
                                    Assert.Equal(2, g.CurrentCell.RowIndex)
                                    g.Focus()
                                    App.Pump()
                                    Assert.Equal("3" & vbTab & "魔法" & vbCrLf & "3" & vbTab & "ロボット" & vbCrLf, App.ReadFile("rireki.txt"))
                                    Assert.Equal({"", "魔法", "ロボット"}, box.Items.Cast(Of Object).Select(Function(o) box.GetItemText(o)))
                                End Sub)
    End Sub

End Class
