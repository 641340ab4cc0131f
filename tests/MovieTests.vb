' Movie ratings through Form1, the TvRock stand-in and the rating-site stand-in
' (stubs/rating/ratings.tsv).
Public Class MovieTests

    ''' <summary>
    ''' This is the first row's last cell once the rating is shown: the full title, padding and the
    ''' stars.
    ''' </summary>
    Private Const Rated As String = "映画「ローマの休日」[字]      4.1★★★★☆"

    ' A TvRock stand-in holding a movie and a non-movie, the ini for it and the rating site.
    Private Shared Sub WithTvRock(ByVal ratingPort As Integer, ByVal body As Action(Of String))
        Dim data As String = Path.GetTempFileName()
        ' Fields are written with "|" and turned into tabs. Row 1 is the movie, and row 2 gives a
        ' title that gets no rating.
        File.WriteAllLines(data, {"1|○|TVPC|PT3-T1|追|一|録|1 21:00|1 23:00|日テレ１|映画「ローマの休日」[字]|0|0",
                                  "2|○|TVPC|PT3-T2|追|一|録|1 23:00|1 23:30|ＴＢＳ１|ニュース２３|0|0"}.Select(Function(l) l.Replace("|", vbTab)))
        Dim port As Integer = App.FreePort()
        Using New TvRockServer(port, data)
            ' The rating URL ends at "q=" and points at whatever port the caller passes.
            body("TvRock_list_URL=http://127.0.0.1:" & port & "/user/list" & vbCrLf & "research_movie_rating=1" & vbCrLf &
                 "movie_rating_URL=http://127.0.0.1:" & ratingPort & "/search?q=" & vbCrLf)
        End Using
        File.Delete(data)
    End Sub

    <Fact>
    Public Sub A_movie_title_gets_its_rating_from_the_site_and_it_is_kept_on_close()
        Dim ratingPort As Integer = App.FreePort()
        Using New RatingServer(ratingPort, App.Sample("rating/ratings.tsv"))
            WithTvRock(ratingPort, Sub(ini) App.Run(Sub()
                                                        Dim f = App.Start("TVReserveList.ini", ini)
                                                        ' The rating may arrive after the form shows, so the
                                                        ' test polls. The message shows row 0 if it never
                                                        ' comes.
                                                        Assert.True(App.WaitFor(Function() App.Grid(f)(0).EndsWith("|" & Rated)), App.Grid(f)(0))
                                                        Assert.EndsWith("|ニュース２３", App.Grid(f)(1))
                                                        f.Close()
                                                        ' Only the name inside 「」 is kept as the key,
                                                        ' without "映画" or "[字]".
                                                        Assert.Equal("ローマの休日" & vbTab & "4.1★★★★☆" & vbCrLf, App.ReadFile("movie_ratings.txt"))
                                                    End Sub))
        End Using
    End Sub

    <Fact>
    Public Sub A_kept_rating_shows_without_the_site_and_right_click_searches_the_movie_name()
        ' Nothing listens on this fresh port, so the rating can only come from movie_ratings.txt.
        WithTvRock(App.FreePort(), Sub(ini) App.Run(Sub()
                                                        Dim f = App.Start("TVReserveList.ini", ini, "movie_ratings.txt", "ローマの休日" & vbTab & "4.1★★★★☆" & vbCrLf)
                                                        Assert.EndsWith("|" & Rated, App.Grid(f)(0))
                                                        ' A right click on the title cell of row 0 is
                                                        ' followed by the menu's first item.
                                                        App.Click(f, 10, 0, MouseButtons.Right)
                                                        f.ContextMenuStrip1.Items(0).PerformClick()
                                                        Assert.True(App.WaitFor(Function() App.BrowserRequests().Length > 0))
                                                        ' The recorded URL is escaped, so it is unescaped
                                                        ' before comparing.
                                                        Assert.Equal({"https://www.google.com/search?q=ローマの休日"}, App.BrowserRequests().Select(Function(u) Uri.UnescapeDataString(u)))
                                                    End Sub))
    End Sub

End Class
