' EDCB reservations, listed and switched, through Form1, the CtrlCmdCLI.dll replacement and the EDCB stand-in
' (stubs/edcb/reserves.tsv, fixed port 4510), station names from stubs/ch2.
Public Class EdcbTests

    ''' <summary>
    ''' The key line ends in vbCrLf, so each test appends its own BonDriver_path line after it.
    ''' </summary>
    Private Const Ini As String = "TVRV_EDCB_URL=http://localhost:5510/" & vbCrLf

    ' enable | computer | start | station | title of each grid row
    Private Shared Function Rows(ByVal f As Form1) As String()
        ' Each grid line is split on "|" and five cells are kept: 1, 2, 8, 9 and 10. Cell 8 is cut
        ' at its first "～", so only the start time stays, in the form Start builds.
        Return App.Grid(f).Select(Function(l) l.Split("|"c)).Select(Function(c) String.Join("|", c(1), c(2), c(8).Split("～"c)(0), c(9), c(10))).ToArray()
    End Function

    Private Shared Function Start(ByVal days As Integer, ByVal hours As Double) As String
        Dim d As Date = Today.AddDays(days).AddHours(hours)
        ' The weekday is picked by indexing "日月火水木金土" with DayOfWeek, where Sunday is 0. Start(3,
        ' 18.5) gives the date three days on, with a time of 18:30.
        Return d.ToString("M月dd日") & "(" & "日月火水木金土"(d.DayOfWeek) & ") " & d.ToString("HH:mm")
    End Function

    <Fact>
    Public Sub Reservations_are_listed_with_the_station_names_of_the_ch2_file()
        ' The sample is served as it is because this test only reads.
        Using New EdcbServer(App.Sample("edcb/reserves.tsv"))
            App.Run(Sub()
                        Dim f = App.Start("TVReserveList.ini", Ini & "BonDriver_path=" & App.Sample("ch2") & vbCrLf)
                        Assert.Equal({"○|EDCB|" & Start(1, 19) & "|ＮＨＫ総合１・東京|ニュース７",
                                      "○|EDCB|" & Start(1, 21) & "|日テレ１|金曜ドラマ「名探偵の休日」",
                                      "×|EDCB|" & Start(2, 10) & "|ＱＶＣ|ＱＶＣセレクト",
                                      "×|EDCB|" & Start(2, 20) & "|ＢＳ日テレ|ＢＳ世界紀行",
                                      "○|EDCB|" & Start(3, 18.5) & "|アニマックス|宇宙船ペンギン号　第８話"}, Rows(f))
                        ' The first reservation ends at 19:30 tomorrow, stored as unix time: half
                        ' an hour after its listed start.
                        Assert.Equal(M_汎用.time2unix(Today.AddDays(1).AddHours(19.5)), 共通変数.reserve_list(0).endt)
                    End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Column_1_click_switches_the_reservation_in_EDCB()
        Dim data As String = Path.GetTempFileName()
        ' Switching writes back to the served file, so a temporary copy keeps the sample
        ' unchanged.
        File.Copy(App.Sample("edcb/reserves.tsv"), data, True)
        Using New EdcbServer(data)
            App.Run(Sub()
                        Dim f = App.Start("TVReserveList.ini", Ini & "BonDriver_path=" & App.Sample("ch2") & vbCrLf)
                        App.Click(f, 1, 0)
                        Assert.EndsWith(vbTab & "5", File.ReadAllLines(data)(1))
                        App.Click(f, 1, 2)
                        Assert.EndsWith(vbTab & "1", File.ReadAllLines(data)(4))
                        f.ButtonRefresh.PerformClick()
                        Assert.Equal({"×|EDCB", "○|EDCB", "○|EDCB", "×|EDCB", "○|EDCB"}, Rows(f).Select(Function(r) r.Substring(0, 6)))
                        Assert.Empty(App.Dialogs)
                    End Sub)
        End Using
        File.Delete(data)
    End Sub

End Class
