' ButtonDoNGwork and -invisible: NG settings applied to the TvRock stand-in's reservations,
' with data holding no enabled clash (a clash makes every toggle count as failed, as meant).
Public Class NgApplyTests

    ' A later duplicate within a week, a 5-minute program, an NG-word hit, a second NG hit kept by an OK word,
    ' and a later airing kept because the earlier one is disabled.
    Private Shared ReadOnly Data As String = (
        "201|○|PC|T1|追|一|録|1 18:30|1 19:00|アニマックス|魔法少女の森|0|0" & vbLf &
        "202|○|PC|T1|追|一|録|4 18:30|4 19:00|アニマックス|魔法少女の森|0|0" & vbLf &
        "203|○|PC|T2|一|一|録|1 11:55|1 12:00|ＮＨＫＥテレ１東京|ミニ天気|0|0" & vbLf &
        "204|○|PC|S1|追|一|録|2 10:00|2 11:00|ＱＶＣ|通販ショッピング|0|0" & vbLf &
        "205|○|PC|S1|追|一|録|2 12:00|2 13:00|ＱＶＣ|通販特選セール|0|0" & vbLf &
        "206|×|PC|T2|追|一|録|1 20:00|1 20:30|ＴＢＳ１|クイズの時間|0|0" & vbLf &
        "207|○|PC|T2|追|一|録|3 20:00|3 20:30|ＴＢＳ１|クイズの時間|0|0" & vbLf).Replace("|", vbTab)

    ' Word lists: the NG word ends in 10 days and has 2 hits, the OK word ends in 3 days; both get extended.
    ' modify.log holds two older entries, the newer first.
    Private Shared Function Files(ByVal url As String, ParamArray more As String()) As String()
        Return {"TVReserveList.ini", "TvRock_list_URL=" & url & "list",
                "modify.log", ("12/02/2026 10:00:00|同一予約||||○→×|12/03/2026 10:00:00|ＴＢＳ１|古い予約B|900_1|0" & vbCrLf &
                               "12/01/2026 10:00:00|NGワード|昔|||○→×|12/02/2026 10:00:00|ＴＢＳ１|古い予約A|901_1|0" & vbCrLf).Replace("|", vbTab),
                "NGword.txt", "通販" & vbTab & vbTab & vbTab & time2unix(Now.AddDays(10)) & vbTab & "2" & vbTab & "0" & vbTab & vbCrLf,
                "OKword.txt", "特選" & vbTab & time2unix(Now.AddDays(3)) & vbCrLf}.Concat(more).ToArray()
    End Function

    Private Shared Sub WithData(ByVal body As Action(Of String, String))
        Dim file As String = Path.GetTempFileName()
        IO.File.WriteAllText(file, Data)
        Dim port As Integer = App.FreePort()
        Using New TvRockServer(port, file)
            App.Run(Sub() body(file, "http://127.0.0.1:" & port & "/USER/"))
        End Using
        IO.File.Delete(file)
    End Sub

    ' What both runs leave: the stand-in's data, modify.log (newest first), NGword.txt and OKword.txt.
    Private Shared Sub AssertApplied(ByVal data As String)
        Assert.Equal({"201○", "202×", "203×", "204×", "205○", "206×", "207○"}, File.ReadAllLines(data).Select(Function(l) l.Remove(3, 1).Substring(0, 4)))
        Assert.Equal({"NGワード|通販|通販ショッピング", "同一予約||ミニ天気", "同一予約||魔法少女の森", "同一予約||古い予約B", "NGワード|昔|古い予約A"},
                     App.ReadFile("modify.log").Split({vbCrLf}, StringSplitOptions.RemoveEmptyEntries).Select(Function(l) String.Join("|", l.Split(vbTab).Where(Function(s, i) i = 1 Or i = 2 Or i = 8))))
        Dim ng As String() = App.ReadFile("NGword.txt").Split(vbTab)
        Assert.Equal({"通販", "3", "通販ショッピング" & vbCrLf}, {ng(0), ng(4), ng(6)})
        Assert.InRange(CInt(ng(3)), time2unix(Now.AddDays(364)), time2unix(Now.AddDays(365)))
        Assert.InRange(CInt(App.ReadFile("OKword.txt").Split(vbTab)(1)), time2unix(Now.AddDays(29)), time2unix(Now.AddDays(30)))
    End Sub

    <Fact>
    Public Sub Button_applies_the_NG_settings_after_Yes()
        WithData(Sub(data, url)
                     Dim f = App.Start(Files(url))
                     f.CheckBoxRemoveMin.Checked = True
                     f.TextBoxRemoveMin.Text = "5"
                     f.ButtonDoNGwork.PerformClick()
                     Assert.Equal({"ＮＧ設定を予約一覧に適用しますか？", "NG設定適用処理が完了しました" & vbCrLf & vbCrLf & "二重予約解消：1件" & vbCrLf & "5分以内予約解消：1件" & vbCrLf & "NGワードによる無効化：1件" & vbCrLf}, App.Dialogs)
                     f.Close()
                     AssertApplied(data)
                 End Sub)
    End Sub

    <Fact>
    Public Sub Invisible_applies_the_NG_settings_silently_saves_and_ends()
        WithData(Sub(data, url)
                     App.Reset(Files(url, "form_status.txt", "doNoReserveWithinMinChk=1" & vbCrLf & "doNoReserveWithinMinVal=5" & vbCrLf))
                     Dim psi As New Diagnostics.ProcessStartInfo("mono", "TVReserveList.exe -invisible") With {
                         .WorkingDirectory = App.Dir, .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
                     psi.EnvironmentVariables("MONO_IOMAP") = "all"
                     Using p = Diagnostics.Process.Start(psi)
                         Dim out = p.StandardOutput.ReadToEndAsync(), err = p.StandardError.ReadToEndAsync()
                         Dim ended As Boolean = p.WaitForExit(60000)
                         If Not ended Then p.Kill()
                         Assert.True(ended, "the program did not end")
                         Assert.DoesNotContain("Exception", out.Result & err.Result)
                     End Using
                     AssertApplied(data)
                     Assert.EndsWith("二重予約解消：1件" & vbCrLf & "5分以内予約解消：1件" & vbCrLf & "NGワードによる無効化：1件" & vbCrLf & vbCrLf, App.ReadFile("TVReserveList.log"))
                 End Sub)
    End Sub

End Class
