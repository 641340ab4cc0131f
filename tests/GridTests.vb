' NG and OK word grids through Form1: a word typed in row 0, the lists saved on close
' (tab-separated Shift_JIS), expired rows dropped and dates kept at load, bad date text logged.
Public Class GridTests

    Private Shared ReadOnly Past As String = time2unix(Now.AddDays(-1)).ToString

    ' A limit as the grids show it.
    Private Shared Function Day(ByVal d As Date) As String
        Return d.ToString("yyyy/MM/dd")
    End Function

    <Fact>
    Public Sub NG_word_typed_in_row_0_is_saved_and_expired_rows_are_dropped()
        App.Run(Sub()
                    Dim f = App.Start("TVReserveList.ini", "",
                                      "NGword.txt", "古い" & vbTab & vbTab & vbTab & Past & vbCrLf & "残る" & vbTab & vbTab & vbTab & "2030/12/31" & vbCrLf)
                    Dim g = f.DataGridViewNGword
                    Assert.Equal({"", "残る"}, g.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value))
                    ' the expired row is gone; a date written in the file stays a date
                    Assert.Equal("2030/12/31", g.Rows(1).Cells(5).Value)
                    g.Rows(0).Cells(1).Value = "ＮＨＫ"
                    g.Rows(0).Cells(2).Value = "以外"
                    g.Rows(0).Cells(3).Value = "20-3"
                    g.Rows(0).Cells(5).Value = "30"
                    g.Rows(0).Cells(0).Value = "通販"
                    Assert.Equal("通販|ＮＨＫ|以外|20-3||" & Day(Now.AddDays(30)), String.Join("|", g.Rows(2).Cells.Cast(Of DataGridViewCell).Take(6).Select(Function(c) c.Value)))
                    g.Rows(1).Cells(5).Value = "あした"
                    f.Close()
                    Assert.Equal("残る" & vbTab & vbTab & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & vbCrLf &
                                 "通販" & vbTab & "<>ＮＨＫ" & vbTab & "20-3" & vbTab & time2unix(Today.AddDays(30)) & vbTab & "0" & vbTab & "0" & vbTab & vbCrLf, App.ReadFile("NGword.txt"))
                    Assert.Contains("【エラー】不正な日時です。あした", M_汎用.log1)
                End Sub)
    End Sub

    <Fact>
    Public Sub OK_word_typed_in_row_0_is_saved_and_expired_rows_are_dropped()
        App.Run(Sub()
                    Dim f = App.Start("TVReserveList.ini", "",
                                      "OKword.txt", "古い" & vbTab & Past & vbCrLf & "残る" & vbTab & "2030/12/31" & vbCrLf)
                    Dim g = f.DataGridViewOKword
                    Assert.Equal({"", "残る"}, g.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value))
                    Assert.Equal("2030/12/31", g.Rows(1).Cells(1).Value)
                    g.Rows(0).Cells(1).Value = "30"
                    g.Rows(0).Cells(0).Value = "ニュース"
                    Assert.Equal(Day(Now.AddDays(30)), g.Rows(1).Cells(1).Value)
                    g.Rows(0).Cells(1).Value = "2000/01/02"
                    g.Rows(0).Cells(0).Value = "昔"
                    ' ButtonRefresh saves the list and loads it again: the row whose date has passed is gone.
                    f.ButtonRefresh.PerformClick()
                    Assert.Equal({"", "ニュース", "残る"}, g.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value))
                    f.Close()
                    Assert.Equal("ニュース" & vbTab & time2unix(Today.AddDays(30)) & vbTab & "0" & vbTab & "0" & vbTab & vbCrLf &
                                 "残る" & vbTab & time2unix(#12/31/2030#) & vbTab & "0" & vbTab & "0" & vbTab & vbCrLf, App.ReadFile("OKword.txt"))
                End Sub)
    End Sub

End Class
