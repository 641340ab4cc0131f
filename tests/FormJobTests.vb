' Form1 jobs through the program's own handlers: a click on an NG row (and switching it on) selects
' its NG word, with the TvRock stand-in on a copy of data; the daily backup; what closing saves; the
' small buttons (コピー, Run_App).
Public Class FormJobTests

    ' Runs body with the TvRock stand-in serving a copy of the sample (or of the given data); gives
    ' the ini line that points the program at it.
    Friend Shared Sub WithTvRock(ByVal body As Action(Of String), Optional ByVal text As String = Nothing)
        Dim data As String = Path.GetTempFileName()
        File.WriteAllText(data, If(text, File.ReadAllText(App.Sample("tvrock/reserves.tsv"))))
        Dim port As Integer = App.FreePort()
        Using New TvRockServer(port, data)
            App.Run(Sub() body("TvRock_list_URL=http://127.0.0.1:" & port & "/USER/list"))
        End Using
        File.Delete(data)
    End Sub

    <Fact>
    Public Sub Column_0_click_on_an_NG_row_selects_its_NG_word_and_so_does_switching_it_on()
        Dim startt As Integer = time2unix(Today.AddDays(1).AddHours(19))
        WithTvRock(Sub(ini)
                       Dim f = App.Start("TVReserveList.ini", ini,
                                         "NGword.txt", "クイズ" & vbTab & vbTab & "19" & vbTab & "0" & vbCrLf & "通販" & vbTab & vbTab & vbTab & "0" & vbCrLf,
                                         "modify.log", String.Join(vbTab, {"", "NGワード", "クイズ", "", "19", "", "", "ＴＢＳ１", "クイズの時間", "104_" & startt, "0"}) & vbCrLf)
                       Dim g = f.DataGridViewNGword
                       g.CurrentCell = g(0, 2)
                       App.Click(f, 0, 0)
                       Assert.True(App.WaitFor(Function() g.CurrentCell.RowIndex = 1, 3000))
                       ' Switching the row on offers the OK word and selects the NG word (one with an hour) again.
                       g.CurrentCell = g(0, 2)
                       App.Click(f, 1, 0)
                       Assert.Contains(App.Dialogs, Function(d) d.StartsWith("この番組はNGワード「クイズ」にヒットしています"))
                       Assert.Equal("クイズの時間", f.DataGridViewOKword.Rows(0).Cells(0).Value)
                       Assert.True(App.WaitFor(Function() g.CurrentCell.RowIndex = 1, 3000))
                       ' Close saves the OK word with its expiry OKwordAddDay (30) days ahead, at midnight of that day.
                       f.Close()
                       Dim saved As String() = App.ReadFile("OKword.txt").Split(vbTab)
                       Assert.Equal("クイズの時間", saved(0))
                       Assert.InRange((unix2time(Val(saved(1))) - Now).TotalDays, 29, 30)
                   End Sub, "104" & vbTab & "×" & vbTab & "TVPC" & vbTab & "PT3-T2" & vbTab & "追" & vbTab & "一" & vbTab & "録" & vbTab & "1 19:00" & vbTab & "1 19:30" & vbTab & "ＴＢＳ１" & vbTab & "クイズの時間" & vbTab & "0" & vbTab & "0" & vbLf)
    End Sub

    <Fact>
    Public Sub Start_backs_up_the_word_lists_and_deletes_backups_older_than_30_days()
        App.Run(Sub()
                    Dim f = App.Start("TVReserveList.ini", "", "NGword.txt", "通販" & vbTab & vbTab & vbTab & "0" & vbCrLf, "OKword.txt", "ニュース" & vbTab & "0" & vbCrLf)
                    Dim day As String = Now.ToString("yyMMdd")
                    Assert.Equal(App.ReadFile("NGword.txt"), App.ReadFile("backup/NGword_" & day & ".txt"))
                    Assert.Equal(App.ReadFile("OKword.txt"), App.ReadFile("backup/OKword_" & day & ".txt"))
                    f.Close()
                    For Each d In {29, 31}
                        Dim p As String = Path.Combine(App.Dir, "backup", "NGword_" & d & ".txt")
                        File.WriteAllText(p, "")
                        File.SetLastWriteTime(p, Now.AddDays(-d))
                    Next
                    ' The next start of the program.
                    App.Open()
                    Assert.True(File.Exists(Path.Combine(App.Dir, "backup", "NGword_29.txt")))
                    Assert.False(File.Exists(Path.Combine(App.Dir, "backup", "NGword_31.txt")))
                End Sub)
    End Sub

    <Fact>
    Public Sub Close_saves_the_options_for_the_next_start_and_tidies_the_chapter_files()
        App.Run(Sub()
                    Dim v As String = Path.Combine(App.Dir, "video")
                    Dim f = App.Start("TVReserveList.ini", "VideoPath=" & v)
                    Directory.CreateDirectory(Path.Combine(v, "chapters"))
                    Directory.CreateDirectory(Path.Combine(v, "sub"))
                    For Each n In {"a.ts", "a.chapter", "sub/b.ts", "chapters/b.chapter", "chapters/c.chapter"}
                        File.WriteAllText(Path.Combine(v, n), "")
                    Next
                    f.CheckBoxEscape.Checked = True
                    f.CheckBoxDoDoubleNoReserve.Checked = False
                    f.ComboBoxNGdateAdd.Text = "100"
                    f.TextBoxRemoveMin.Text = "30"
                    f.Close()
                    ' a.chapter goes into chapters\ beside a.ts, b.chapter to the chapters\ of the folder of b.ts, c.chapter has no .ts.
                    Assert.Equal({"a.ts", "chapters/a.chapter", "sub/b.ts", "sub/chapters/b.chapter"},
                                 Directory.GetFiles(v, "*", SearchOption.AllDirectories).Select(Function(p) p.Substring(v.Length + 1)).OrderBy(Function(p) p, StringComparer.Ordinal))
                    f = App.Start("TVReserveList.ini", "", "form_status.txt", App.ReadFile("form_status.txt"))
                    Assert.True(f.CheckBoxEscape.Checked)
                    Assert.False(f.CheckBoxDoDoubleNoReserve.Checked)
                    Assert.Equal("100", f.ComboBoxNGdateAdd.Text)
                    Assert.Equal("30", f.TextBoxRemoveMin.Text)
                End Sub)
    End Sub

    <Fact>
    Public Sub Run_App_is_started_at_start_and_the_copy_button_puts_the_log_on_the_clipboard()
        Dim script As String = Path.Combine(Path.GetTempPath(), "tvrl_run_app.sh")
        File.WriteAllText(script, "#!/bin/sh" & vbLf & "echo ""$@"" > """ & Path.Combine(App.Dir, "ran.txt") & """" & vbLf)
        Process.Start("chmod", "+x " & script).WaitForExit()
        App.Run(Sub()
                    Dim f = App.Start("TVReserveList.ini", "Run_App=" & script & vbCrLf & "Run_App_ex=-a b")
                    Assert.True(App.WaitFor(Function() App.ReadFile("ran.txt").Length > 0))
                    Assert.Equal("-a b" & vbLf, App.ReadFile("ran.txt"))
                    Dim log As String = M_汎用.log1
                    f.Button2.PerformClick()
                    Assert.Equal(log, Clipboard.GetText())
                End Sub)
        File.Delete(script)
    End Sub

End Class
