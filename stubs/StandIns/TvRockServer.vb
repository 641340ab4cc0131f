' Stand-in for the TvRock recorder server's web pages, not TvRock itself: it holds the reservations
' and search keywords of a data file (stubs/tvrock/reserves.tsv) and serves, in Shift_JIS under
' http://127.0.0.1:port/<user>/, the pages the program reads:
'   list                 the reservation list (get_TvRock_reserve_all)
'   list?i=ID&val=1|2    switches reservation ID on (1) or off (2), written back to the data file,
'                        and answers the new list (change_reserve_TvRock)
'   kwl?i=K              one search keyword (the column-7 click)
'   kwl                  the search keyword list (F_TvRock_keyword_reserve_check)
' Data file: UTF-8, tab separated, "#" lines are comments (see stubs/tvrock/reserves.tsv):
'   id, ○/×, computer, device, follow mark, end mark, status, start, end, station, title,
'   keyword id (empty or 0 = none), clash (0/1)
'   K, keyword id, ○/×, title keyword, detail keyword
' start / end: "day offset HH:mm" (1 = tomorrow) or "now+N" / "now-N" minutes ("now" is the moment
' the server started). A clash is shown only while the reservation is ○ (a disabled one holds no
' tuner). Times before 5:00 are shown on the day before as 24:00-28:59, as TV listings do.
Public Class TvRockServer
    Inherits HttpStandIn

    Private ReadOnly dataFile As String
    Private ReadOnly loaded As Date

    Public Sub New(ByVal port As Integer, ByVal dataFile As String)
        MyBase.New(port)
        Me.dataFile = dataFile
        loaded = Now.Date.AddMinutes(Int(Now.TimeOfDay.TotalMinutes))
    End Sub

    ' tvrock <port> <data file>
    Public Shared Function FromArgs(ByVal args As String()) As TvRockServer
        Return New TvRockServer(CInt(args(0)), args(1))
    End Function

    Protected Overrides Function Answer(ByVal request As HttpListenerRequest, ByVal response As HttpListenerResponse) As Byte()
        response.ContentType = "text/html; charset=Shift_JIS"
        Dim path As String() = request.Url.AbsolutePath.Split("/"c)
        Dim lines As String() = File.ReadAllLines(dataFile, Encoding.UTF8)
        Dim id As String = request.QueryString("i")
        Dim html As String = Nothing
        If path.Length = 3 Then
            Select Case path(2)
                Case ""
                    html = Head("TvRock") & Foot
                Case "list"
                    Dim val As String = request.QueryString("val")
                    If id IsNot Nothing AndAlso (val = "1" OrElse val = "2") Then
                        For n As Integer = 0 To lines.Length - 1
                            Dim f As String() = lines(n).Split(vbTab)
                            If Not IsComment(lines(n)) AndAlso f(0) = id Then
                                f(1) = If(val = "1", "○", "×")
                                lines(n) = String.Join(vbTab, f)
                            End If
                        Next
                        File.WriteAllLines(dataFile, lines, New UTF8Encoding(False))
                    End If
                    html = ListPage(lines)
                Case "kwl"
                    html = If(id Is Nothing, KeywordListPage(lines), KeywordPage(lines, id))
            End Select
        End If
        If html Is Nothing Then
            response.StatusCode = 404
            html = "<html><body>Not Found</body></html>"
        End If
        Return Encoding.GetEncoding("shift_jis").GetBytes(html)
    End Function

    ' Page head and the menu every page carries.
    Private Shared Function Head(ByVal title As String) As String
        Return "<html><head><meta http-equiv=""Content-Type"" content=""text/html; charset=Shift_JIS"">" & vbCrLf &
            "<title>" & title & "</title>" & vbCrLf &
            "<style type=""text/css""><!-- body { font-family: 'MS UI Gothic', sans-serif; font-size: 10pt; background-color: #ffffff; } " &
            "table { border-collapse: collapse; } th, td { padding: 1px 4px; border: 1px solid #a0a0b8; white-space: nowrap; } " &
            "th { background-color: #c8c8e0; font-weight: normal; } a { text-decoration: none; } a:link, a:visited { color: #202080; } " &
            "a:hover { color: #e05868; text-decoration: underline; } h3 { margin: 6px 0px; color: #404080; font-size: 12pt; } " &
            "small { font-size: 8pt; } b { font-weight: bold; } hr { border: none; border-top: 1px solid #a0a0b8; } " &
            "div.menu td { background-color: #e8e8f4; padding: 2px 10px; } div.foot { text-align: right; color: #808080; font-size: 8pt; } --></style>" & vbCrLf &
            "</head><body>" & vbCrLf &
            "<div class=""menu""><table><tr><td><a href=""./"">番組表</a></td><td><a href=""list"">予約リスト</a></td><td><a href=""kwl"">自動検索予約リスト</a></td></tr></table></div>" & vbCrLf &
            "<h3>" & title & "</h3>" & vbCrLf
    End Function

    Private Const Foot As String = "<hr><div class=""foot"">TvRock stand-in</div>" & vbCrLf & "</body></html>" & vbCrLf

    ' One row per reservation in start order. The row number opens the row, before the ○/× link, so the
    ' program (which cuts rows at the links) finds it at the end of the row before: its "one lower".
    ' A row's colours sit after its link for the same reason.
    Private Function ListPage(ByVal lines As String()) As String
        Dim rows = lines.Where(Function(l) Not IsComment(l) AndAlso Not l.StartsWith("K" & vbTab)).
            Select(Function(l) l.Split(vbTab)).
            Select(Function(f) New With {.f = f, .st = ToTime(f(7)), .et = ToTime(f(8))}).
            OrderBy(Function(r) r.st).ThenBy(Function(r) r.f(3)).ToList()
        Dim s As New StringBuilder(Head("予約リスト"))
        s.Append("<table>" & vbCrLf & "<tr>")
        For Each h In {"No", "予約", "PC", "デバイス", "追従", "終了", "状態", "検索", "予約日時", "チャンネル", "番組名"}
            s.Append("<th><small>" & h & "</small></th>")
        Next
        s.Append("</tr>" & vbCrLf)
        For n As Integer = 0 To rows.Count - 1
            Dim f As String() = rows(n).f
            Dim recording As Boolean = loaded >= rows(n).st And loaded < rows(n).et
            s.Append("<tr bgcolor=""" & If(f(1) = "×", "#d0d0d0", If(recording, "#ffd8d8", "#f8f8ff")) & """>")
            s.Append("<td align=""right"">" & (n + 1) & "</td>")
            s.Append("<td align=""center""><a href=""list?i=" & f(0) & "&val=" & If(f(1) = "×", "1", "2") & """>" & f(1) & "</a></td>")
            s.Append("<td>" & f(2) & "</td>")
            s.Append("<td" & If(Fld(f, 12) = "1" AndAlso f(1) = "○", " bgcolor=""#e05868""", "") & ">" & f(3) & "</td>")
            s.Append("<td align=""center"">" & f(4) & "</td><td align=""center"">" & f(5) & "</td><td align=""center"">" & f(6) & "</td>")
            s.Append("<td align=""center"">" & If(Val(Fld(f, 11)) > 0, "<a href=""kwl?i=" & f(11) & """>★</a>", "") & "</td>")
            s.Append("<td>" & DateText(rows(n).st, rows(n).et) & "</td>")
            s.Append("<td><a href=""search?q=" & f(9) & """>" & f(9) & "</a></td>")
            s.Append("<td><b>" & f(10) & "</b></td></tr>" & vbCrLf)
        Next
        s.Append("</table>" & vbCrLf & Foot)
        Return s.ToString()
    End Function

    Private Shared Function KeywordListPage(ByVal lines As String()) As String
        Dim s As New StringBuilder(Head("自動検索予約リスト"))
        s.Append("<table>" & vbCrLf & "<tr><th>No</th><th>有効</th><th>タイトル・詳細</th></tr>" & vbCrLf)
        For Each f In Keywords(lines)
            s.Append("<tr><td align=""right"">" & f(1) & "</td><td align=""center"">" & f(2) & "</td>")
            s.Append("<td><a href=""kwl?i=" & f(1) & """><b>" & Fld(f, 3) & "</b></a><br><small>" & Fld(f, 4) & "</small></td></tr>" & vbCrLf)
        Next
        s.Append("</table>" & vbCrLf & Foot)
        Return s.ToString()
    End Function

    Private Shared Function KeywordPage(ByVal lines As String(), ByVal id As String) As String
        Dim f As String() = Keywords(lines).FirstOrDefault(Function(k) k(1) = id)
        If f Is Nothing Then Return Nothing
        Return Head("自動検索予約 " & id) & "<table>" & vbCrLf &
            "<tr><td>有効</td><td>" & f(2) & "</td></tr>" & vbCrLf &
            "<tr><td>タイトルキーワード</td><td>" & Fld(f, 3) & "</td></tr>" & vbCrLf &
            "<tr><td>詳細キーワード</td><td>" & Fld(f, 4) & "</td></tr>" & vbCrLf &
            "</table>" & vbCrLf & Foot
    End Function

    Private Shared Function Keywords(ByVal lines As String()) As IEnumerable(Of String())
        Return lines.Where(Function(l) l.StartsWith("K" & vbTab)).Select(Function(l) l.Split(vbTab))
    End Function

    Private Shared Function IsComment(ByVal l As String) As Boolean
        Return l.Trim().Length = 0 OrElse l.StartsWith("#")
    End Function

    Private Shared Function Fld(ByVal f As String(), ByVal n As Integer) As String
        Return If(n < f.Length, f(n).Trim(), "")
    End Function

    ' "day offset HH:mm", "now+N" or "day offset now+N".
    Private Function ToTime(ByVal s As String) As Date
        Dim p As String() = s.Trim().Split(" "c)
        Dim t As String = p(p.Length - 1)
        Dim d As Date = loaded.AddDays(If(p.Length > 1, CInt(p(0)), 0))
        If t.StartsWith("now") Then Return d.AddMinutes(CInt(t.Substring(3)))
        Dim hm As String() = t.Split(":"c)
        Return d.Date.AddHours(CInt(hm(0))).AddMinutes(CInt(hm(1)))
    End Function

    ' "5月3日(土) 25:30～26:00": the day of the listing and hours from its midnight.
    Private Shared Function DateText(ByVal st As Date, ByVal et As Date) As String
        Dim day As Date = st.Date
        If st.Hour < 5 Then day = day.AddDays(-1)
        Return day.Month & "月" & day.Day & "日(" & "日月火水木金土".Substring(day.DayOfWeek, 1) & ") " & Hm(st - day) & "～" & Hm(et - day)
    End Function

    Private Shared Function Hm(ByVal t As TimeSpan) As String
        Return Int(t.TotalHours) & ":" & t.Minutes.ToString("00")
    End Function

End Class
