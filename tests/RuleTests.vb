' The rules the NG jobs rest on, called as the program calls them: the keyword expression (M_is_match),
' the station and hour lists of an NG word, the year of a TvRock page date, and the TvRock change check.
Public Class RuleTests

    <Fact>
    Public Sub Keyword_expressions()
        App.Run(Sub()
                    App.Start("TVReserveList.ini", "")
                    Dim cases = {({"ニュース7 首都圏", "ニュース 首都圏"}, 1), ({"ニュース7", "ニュース 首都圏"}, 0), ({"ニュース7", "天気 or ニュース"}, 1),
                                 ({"ニュース7", "ニュース NOT 7 再"}, 0), ({"ニュース7", "ニュース NOT 7 OR 再"}, 1), ({"ニュース7 再", "ニュース NOT 7 OR 再"}, 0),
                                 ({"映画7", "(天気 OR ニュース) 7"}, 0), ({"映画", "((天気 OR ニュース) 7) OR 映画"}, 1), ({"ニュース9", "ニュース NOT (7 OR 8)"}, 1),
                                 ({"ニュース(再)", "\(再\)"}, 1), ({"ニュース再", "\(再\)"}, 0), ({"ニュース", "*"}, 1), ({"ニュース", "( ) ニュース"}, -2),
                                 ({"NHK WORLD", "天気 OR ニュース"}, 0), ({"ニュース WORLD", "ニュース NOT 天気 再"}, 1)}
                    For Each c In cases
                        Assert.True(c.Item2 = M_is_match(c.Item1(0), c.Item1(1)), c.Item1(0) & " / " & c.Item1(1))
                    Next
                End Sub)
    End Sub

    <Fact>
    Public Sub Station_and_hour_lists_of_an_NG_word()
        App.Run(Sub()
                    Dim f = App.Start("TVReserveList.ini", "")
                    Dim hours = {({"20", "15,20"}, 1), ({"21", "20-21"}, 1), ({"2", "22-3"}, 1), ({"12", "22-3"}, 0), ({"12", "<>22-3"}, 1), ({"23", "<>22-3"}, 0), ({"9", "8 or 9"}, 1)}
                    For Each c In hours
                        Assert.True(c.Item2 = App.Method(f, "check_starthour", CInt(c.Item1(0)), c.Item1(1)), c.Item1(0) & " / " & c.Item1(1))
                    Next
                    Dim stations = {({"ＱＶＣ", "ＴＢＳ１, ＱＶＣ"}, 1), ({"ＱＶＣ", "ＴＢＳ１|日テレ１"}, 0), ({"ＱＶＣ", "<>ＱＶＣ"}, 0), ({"ＴＢＳ１", "<>ＱＶＣ"}, 1)}
                    For Each c In stations
                        Assert.True(c.Item2 = App.Method(f, "check_hosokyoku", c.Item1(0), c.Item1(1)), c.Item1(0) & " / " & c.Item1(1))
                    Next
                End Sub)
    End Sub

    ' A program 165 days ahead at 1:30 is listed as 25:30 of the day before. Its month and day in this
    ' year lie more than 180 days back once that day falls in the next year: then the year moves on.
    <Fact>
    Public Sub Page_date_after_midnight_and_in_the_next_year()
        Dim data As String = Path.GetTempFileName()
        File.WriteAllText(data, String.Join(vbTab, {"301", "○", "PC", "T1", "追", "一", "録", "165 01:30", "165 02:00", "ＢＳ朝日１", "深夜映画", "0", "0"}))
        Dim port As Integer = App.FreePort()
        Using New TvRockServer(port, data)
            App.Run(Sub()
                        App.Start("TVReserveList.ini", "TvRock_list_URL=http://127.0.0.1:" & port & "/USER/list")
                        Assert.Equal({time2unix(Today.AddDays(165).AddMinutes(90)), time2unix(Today.AddDays(165).AddMinutes(120))}, {共通変数.reserve_list(0).startt, 共通変数.reserve_list(0).endt})
                    End Sub)
        End Using
        File.Delete(data)
    End Sub

    <Fact>
    Public Sub TvRock_change_check_asks_for_each_wrong_row_and_flags_a_clash()
        App.Run(Sub()
                    Dim f = App.Start("TVReserveList.ini", "")
                    Dim row = Function(yid As String, enable As String, clash As Integer) New 共通変数.spReserve3structure With {._app = "TvRock", .yid = yid, ._enable = enable, ._title = "", .IsDouble = clash}
                    Dim toBe = {row("101", "×", 0), row("102", "○", 0), row("103", "○", 0)}
                    Assert.Equal({"list?i=101&val=2", "list?i=102&val=1"}, App.Method(f, "check_incorrect_rows_TvRock", {row("101", "○", 0), row("102", "×", 0), row("103", "○", 0), row("999", "○", 0)}, toBe))
                    Assert.Null(App.Method(f, "check_incorrect_rows_TvRock", toBe, toBe))
                    Assert.Equal({"[Double]"}, App.Method(f, "check_incorrect_rows_TvRock", {row("101", "×", 0), row("102", "○", 1), row("103", "○", 0)}, toBe))
                End Sub)
    End Sub

End Class
