' TvRock jobs through Form1 and the TvRock stand-in, with a copy of the
' sample data (stubs/tvrock/reserves.tsv).
Public Class TvRockTests

    ' Runs body with the stand-in serving a fresh copy of the sample (or of the given data); gives the
    ' data file and the TvRock base URL ".../USER/".
    Private Shared Sub WithSample(ByVal body As Action(Of String, String), Optional ByVal text As String = Nothing)
        ' Each run gets its own temporary copy of the data, so tests that switch reservations
        ' rewrite this file and never the sample.
        Dim data As String = Path.GetTempFileName()
        File.WriteAllText(data, If(text, File.ReadAllText(App.Sample("tvrock/reserves.tsv"))))
        Dim port As Integer = App.FreePort()
        Using New TvRockServer(port, data)
            App.Run(Sub() body(data, "http://127.0.0.1:" & port & "/USER/"))
        End Using
        File.Delete(data)
    End Sub

    ''' <summary>
    ''' Turns a colour setting string from 共通変数 into a Color so it can be compared with a cell style
    ''' colour.
    ''' </summary>
    Private Shared Function Col(ByVal c As String) As Drawing.Color
        Return New Drawing.ColorConverter().ConvertFromString(c)
    End Function

    <Fact>
    Public Sub List_is_parsed_into_columns_and_colours()
        WithSample(Sub(data, url)
                       ' The pickup words end with a comma, which leaves an empty entry after
                       ' ロボット.
                       Dim f = App.Start("TVReserveList.ini", "TvRock_list_URL=" & url & "list", "form_status.txt", "pickup_words=ロボット," & vbCrLf)
                       Dim g As String() = App.Grid(f)
                       Assert.Equal(10, g.Length)
                       ' Row index 7 is the eighth reservation, shown as disabled (×) with ★ in
                       ' column 7; the date part is matched loosely because it depends on today.
                       Assert.Matches("^8\|×\|TVPC\|PT3-S1\|追\|一\|録\|★\|\d+月\d+日\(.\) 23:00～23:30\|ＢＳ１１イレブン\|ロボット大戦　第３話$", g(7))
                       ' after midnight: 25:30 of the day before on the page, 1:30 of day 3 in the list
                       Assert.Matches("^9\|○\|TVPC\|PT3-S1\|追\|一\|録\|-\|\d+月\d+日\(.\) 25:30～26:00\|ＢＳ朝日１\|深夜のドキュメント$", g(8))
                       ' On the page this is 25:30 of day 2; the list holds Today + 3 days + 90
                       ' minutes, which is 1:30 on day 3, and the end is 120 minutes, which is
                       ' 2:00.
                       Assert.Equal(time2unix(Today.AddDays(3).AddMinutes(90)), 共通変数.reserve_list(8).startt)
                       Assert.Equal(time2unix(Today.AddDays(3).AddMinutes(120)), 共通変数.reserve_list(8).endt)
                       Dim cells = f.DataGridViewReserve.Rows
                       ' Background colour goes in the status cell: row 0 is recording and row 3
                       ' is not reserved.
                       Assert.Equal(Col(共通変数.BackColor_Recording), cells(0).Cells(1).Style.BackColor)
                       Assert.Equal(Col(共通変数.BackColor_NoReserve), cells(3).Cells(1).Style.BackColor)
                       ' a disabled row is marked when its title holds a pickup word; the empty entry after the comma marks none
                       Assert.Equal(Col(共通変数.ForeColor_CheckInNoReserve), cells(7).Cells(10).Style.ForeColor)
                       ' Row 3 is also disabled, but its title holds no pickup word; if the empty
                       ' entry matched every title, this row would be marked too.
                       Assert.NotEqual(Col(共通変数.ForeColor_CheckInNoReserve), cells(3).Cells(10).Style.ForeColor)
                       Assert.EndsWith("|小さな村の物語", g(5))
                       ' Row 5 is the clashing reservation, so its title cell takes both
                       ' double-booking colours.
                       Assert.Equal(Col(共通変数.ForeColor_Double), cells(5).Cells(10).Style.ForeColor)
                       Assert.Equal(Col(共通変数.BackColor_Double), cells(5).Cells(10).Style.BackColor)
                   End Sub)
    End Sub

    <Fact>
    Public Sub Column_1_click_switches_the_reservation()
        WithSample(Sub(data, url)
                       Dim f = App.Start("TVReserveList.ini", "TvRock_list_URL=" & url & "list")
                       ' The clash row: switched off, it clashes no more, so the check after the change passes.
                       App.Click(f, 1, 5)
                       Assert.StartsWith("103" & vbTab & "×" & vbTab, File.ReadAllLines(data).Single(Function(l) l.StartsWith("103")))
                       ' The grid is reloaded after the change, and row 5 keeps its number 6.
                       Assert.StartsWith("6|×|", App.Grid(f)(5))
                       Assert.Contains("予約状況を変更しました。○→×", M_汎用.log1)
                   End Sub)
    End Sub

    <Fact>
    Public Sub Column_1_click_with_TvRock_gone_fails_and_keeps_the_list()
        Dim data As String = Path.GetTempFileName()
        File.Copy(App.Sample("tvrock/reserves.tsv"), data, True)
        Dim port As Integer = App.FreePort()
        ' The server is not in a Using block because the test disposes it halfway through.
        Dim server As New TvRockServer(port, data)
        App.Run(Sub()
                    Dim f = App.Start("TVReserveList.ini", "TvRock_list_URL=http://127.0.0.1:" & port & "/USER/list")
                    ' This grid taken before the failure is what the list must still show
                    ' afterwards.
                    Dim g As String() = App.Grid(f)
                    server.Dispose()
                    App.Click(f, 1, 5)
                    Assert.Contains("【エラー】予約状況変更に失敗しました。○→×", M_汎用.log1)
                    Assert.DoesNotContain("予約状況を変更しました", M_汎用.log1)
                    Assert.Equal(g, App.Grid(f))
                End Sub)
        File.Delete(data)
    End Sub

    <Fact>
    Public Sub Keyword_check_at_start_lists_the_disabled_keyword_reservation_once()
        WithSample(Sub(data, url)
                       App.Start("TVReserveList.ini", "TvRock_list_URL=" & url & "list", "form_status.txt", "TvRock_keyword_reserve_check=1" & vbCrLf)
                       ' The array holds exactly one message, so the disabled keyword reservation
                       ' (row 8, 23:00 two days ahead) is reported a single time.
                       Assert.Equal({"8 - " & Today.AddDays(2).AddHours(23).ToString("M/dd H:mm") & " 【ＢＳ１１イレブン】 ロボット大戦　第３話" & vbCrLf & "の予約が無効になっています"}, App.Dialogs)
                   End Sub)
    End Sub

    <Fact>
    Public Sub Column_7_click_shows_the_search_keywords_and_the_browser_opens_the_pages()
        WithSample(Sub(data, url)
                       Dim f = App.Start("TVReserveList.ini", "TvRock_list_URL=" & url & "list")
                       ' Row 7 is the ★ reservation; its two keywords appear one per line.
                       App.Click(f, 7, 7)
                       Assert.Equal("ロボット大戦" & vbCrLf & "ロボット", f.LabelKeyword.Text)
                       App.Click(f, 7, 7, MouseButtons.Left, "DataGridViewReserve_CellMouseDoubleClick")
                       ' Browser requests are polled until they arrive instead of being checked
                       ' once.
                       Assert.True(App.WaitFor(Function() App.BrowserRequests().Length = 1))
                       f.ButtonTvRockProgram.PerformClick()
                       Assert.True(App.WaitFor(Function() App.BrowserRequests().Length = 2))
                       ' The double-click opens the keyword page with i=1, then the button opens
                       ' the TvRock base URL, in that order.
                       Assert.Equal({url & "kwl?i=1", url}, App.BrowserRequests())
                   End Sub)
    End Sub

    <Fact>
    Public Sub Last_row_of_a_two_row_list_is_numbered_2()
        WithSample(Sub(data, url)
                       Dim f = App.Start("TVReserveList.ini", "TvRock_list_URL=" & url & "list")
                       ' With only two lines of data, the numbering runs 1, 2 in data order.
                       Assert.Equal({"1", "2"}, App.Grid(f).Select(Function(r) r.Split("|"c)(0)))
                   End Sub, "101" & vbTab & "○" & vbTab & "PC" & vbTab & "T1" & vbTab & "追" & vbTab & "一" & vbTab & "録" & vbTab & "1 21:00" & vbTab & "1 22:00" & vbTab & "日テレ１" & vbTab & "A" & vbLf &
                             "102" & vbTab & "○" & vbTab & "PC" & vbTab & "T1" & vbTab & "追" & vbTab & "一" & vbTab & "録" & vbTab & "2 21:00" & vbTab & "2 22:00" & vbTab & "日テレ１" & vbTab & "B" & vbLf)
    End Sub

    <Fact>
    Public Sub Refresh_follows_the_list_as_it_shrinks_empties_and_comes_back()
        WithSample(Sub(data, url)
                       Dim f = App.Start("TVReserveList.ini", "TvRock_list_URL=" & url & "list")
                       ' The full data and the first grid are kept so the last step can compare
                       ' against them.
                       Dim full As String() = File.ReadAllLines(data), g As String() = App.Grid(f)
                       Dim refresh = Sub(keep As Func(Of String, Boolean))
                                         File.WriteAllLines(data, full.Where(keep))
                                         f.ButtonRefresh.PerformClick()
                                     End Sub
                       ' three reservations gone at once: each row still shows the reservation a click on it switches
                       refresh(Function(l) Not {"101", "102", "103"}.Contains(l.Split(vbTab)(0)))
                       ' Removing 101 to 103 from the ten reservations leaves 7 rows.
                       Assert.Equal(7, App.Grid(f).Length)
                       ' The titles in reserve_list match the grid titles in the same order, so
                       ' row i and reserve_list(i) are the same reservation.
                       Assert.Equal(共通変数.reserve_list.Select(Function(r) r._title), App.Grid(f).Select(Function(l) l.Split("|"c)(10)))
                       ' no reservation at all, as when TvRock does not answer, then all of them back
                       refresh(Function(l) Not IsNumeric(l.Split(vbTab)(0)))
                       Assert.Empty(App.Grid(f))
                       refresh(Function(l) True)
                       ' Restoring every line must rebuild exactly the grid seen at start.
                       Assert.Equal(g, App.Grid(f))
                   End Sub)
    End Sub

End Class
