' Start and the help button: the program as Form1_Load and Form1_Shown bring it up.
Public Class StartTests

    <Fact>
    Public Sub StartsWithItsIniAndShowsItsGrids()
        App.Run(Sub()
                    ' The ini names both word files, and each file holds one word.
                    Dim f = App.Start("TVReserveList.ini", "NGword_file=NGword.txt" & vbCrLf & "OKword_file=OKword.txt",
                                      "NGword.txt", "再放送" & vbTab & "" & vbTab & "" & vbTab & "0" & vbCrLf,
                                      "OKword.txt", "ニュース" & vbTab & "0" & vbCrLf)
                    Assert.True(f.Visible)
                    ' Rows(1) is checked because row 0 is the empty row for typing a new word.
                    Assert.Equal("再放送", f.DataGridViewNGword.Rows(1).Cells(0).Value)
                    Assert.Equal("ニュース", f.DataGridViewOKword.Rows(1).Cells(0).Value)
                    Assert.Equal(11, f.DataGridViewReserve.Columns.Count)
                    Assert.Contains("NGword.txtを読み込みました", M_汎用.log1)
                    ' start_ok is 1 once the load has finished.
                    Assert.Equal(1, 共通変数.start_ok)
                    f.Close()
                End Sub)
    End Sub

    <Fact>
    Public Sub FirstRunCopiesTheDefaultIniAndSaysSo()
        App.Run(Sub()
                    ' With no files at all, the default ini is copied. A single dialog says so,
                    ' and the form is disposed without running on.
                    Dim f = App.Start()
                    Assert.True(File.Exists(Path.Combine(App.Dir, "TVReserveList.ini")))
                    Assert.Equal({"TVReserveList.iniを作成しました" & vbCrLf & "TVReserveList.iniを編集し設定を行ってください"}, App.Dialogs)
                    Assert.True(f.IsDisposed)
                End Sub)
    End Sub

    <Fact>
    Public Sub HelpButtonShowsTheKeywordHelp()
        App.Run(Sub()
                    Dim f = App.Start("TVReserveList.ini", "")
                    ' Each click toggles the help label: the first shows it, the second hides it.
                    f.ButtonHelp.PerformClick()
                    Assert.True(f.LabelHelp.Visible)
                    Assert.Contains("OR", f.LabelHelp.Text)
                    f.ButtonHelp.PerformClick()
                    Assert.False(f.LabelHelp.Visible)
                End Sub)
    End Sub

End Class
