' Tvmaid reservations, listed, switched and their auto-record rule shown, through Form1 against the
' Tvmaid stand-in (stubs/tvmaid/seed.sql).
Public Class TvmaidTests

    Private Shared Function Ini(ByVal port As Integer) As String
        Return "TVRV_TVMAID_URL=http://127.0.0.1:" & port & "/epg.html" & vbCrLf & "BonDriver_path=" & App.Sample("ch2") & vbCrLf
    End Function

    ' enable | computer | column 7 | station | title of each grid row
    Private Shared Function Rows(ByVal f As Object) As String()
        ' Fields 1, 2, 7, 9 and 10 of each grid line are kept, skipping the number, tuner, flags
        ' and time.
        Return App.Grid(f).Select(Function(l) l.Split("|"c)).Select(Function(c) String.Join("|", c(1), c(2), c(7), c(9), c(10))).ToArray()
    End Function

    <Fact>
    Public Sub Reservations_are_listed_with_station_names_and_status()
        Dim port As Integer = App.FreePort()
        Using New StandIns.TvmaidServer(port, App.Sample("tvmaid/seed.sql"))
            App.Run(Sub()
                        Dim f = App.Start("TVReserveList.ini", Ini(port))
                        ' The second reservation is shown disabled, and only the third has the ★
                        ' mark in column 7.
                        Assert.Equal({"○|Tvmaid|-|ＮＨＫ総合１・東京|ニュース７",
                                      "×|Tvmaid|-|日テレ１|深夜ドラマ「夜の街」第５話",
                                      "○|Tvmaid|★|アニマックス|アニメ　星の旅人　第１話",
                                      "○|Tvmaid|-|ＢＳ日テレ|世界の車窓から　特別編"}, Rows(f))
                        Assert.Equal(M_汎用.time2unix(Today.AddDays(1).AddHours(19)), 共通変数.reserve_list(0).startt)
                        ' 19.5 hours after midnight tomorrow is 19:30, half an hour after the
                        ' start.
                        Assert.Equal(M_汎用.time2unix(Today.AddDays(1).AddHours(19.5)), 共通変数.reserve_list(0).endt)
                    End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Column_1_click_toggles_and_column_7_shows_the_auto_record_rule()
        Dim port As Integer = App.FreePort()
        Using srv As New StandIns.TvmaidServer(port, App.Sample("tvmaid/seed.sql"))
            App.Run(Sub()
                        Dim f = App.Start("TVReserveList.ini", Ini(port))
                        ' row 2 = reservation 3 from auto-record rule 12, status 3 (enabled + follows the event)
                        App.Click(f, 1, 2)
                        ' Disabling moves status 3 to 2, so only the enabled part changes and the
                        ' follow-the-event part remains.
                        Assert.Equal(2L, srv.ReserveStatus(3))
                        Assert.StartsWith("×|", Rows(f)(2))
                        App.Click(f, 1, 2)
                        ' A second click restores status 3, so the toggle round-trips without
                        ' losing the other part.
                        Assert.Equal(3L, srv.ReserveStatus(3))
                        Assert.StartsWith("○|", Rows(f)(2))
                        Assert.Empty(App.Dialogs)

                        ' Column 7 of that row shows the keyword of auto-record rule 12.
                        App.Click(f, 7, 2)
                        Assert.Equal("アニメ新番組", f.LabelKeyword.Text)
                        App.Click(f, 7, 2, MouseButtons.Left, "DataGridViewReserve_CellMouseDoubleClick")
                        Assert.True(App.WaitFor(Function() App.BrowserRequests().Contains("http://127.0.0.1:" & port & "/auto-record-edit.html?id=12")))
                    End Sub)
        End Using
    End Sub

End Class
