' Stand-in for the movie rating site that TVReserveList asks (ini movie_rating_URL, M_MovieRating.vb);
' it replaces that web site. GET /search?q=<movie name, URL-encoded UTF-8> answers a UTF-8 page that
' holds <span class="rating">score</span> for the first title of the data file containing the name,
' or a page without a score when none does.
' Data file (stubs/rating/ratings.tsv): UTF-8, '#' lines are comments, title TAB score (0.0-5.0).
' Start: mono StandIns.exe rating <port> <data file>
Public Class RatingServer
    Inherits HttpStandIn

    Private ReadOnly dataFile As String

    Public Sub New(ByVal port As Integer, ByVal dataFile As String)
        MyBase.New(port)
        Me.dataFile = dataFile
    End Sub

    Public Shared Function FromArgs(ByVal args As String()) As RatingServer
        Return New RatingServer(CInt(args(0)), args(1))
    End Function

    Protected Overrides Function Answer(ByVal request As HttpListenerRequest, ByVal response As HttpListenerResponse) As Byte()
        response.ContentType = "text/html; charset=utf-8"
        If request.Url.AbsolutePath <> "/search" Then
            response.StatusCode = 404
            Return Encoding.UTF8.GetBytes("<html><body>not found</body></html>")
        End If
        Dim q As String = Web.HttpUtility.ParseQueryString(request.Url.Query, Encoding.UTF8)("q") & ""
        q = q.Trim()
        Dim body As String = "<p>「" & Web.HttpUtility.HtmlEncode(q) & "」に一致する作品は見つかりませんでした。</p>"
        If q.Length > 0 Then
            For Each line As String In File.ReadAllLines(dataFile, Encoding.UTF8)
                Dim d As String() = line.Split(ControlChars.Tab)
                If line.StartsWith("#") OrElse d.Length < 2 Then Continue For
                If d(0).Contains(q) Then
                    body = "<div class=""movie""><h2>" & Web.HttpUtility.HtmlEncode(d(0)) & "</h2>" &
                           "<span class=""rating"">" & d(1).Trim() & "</span></div>"
                    Exit For
                End If
            Next
        End If
        Return Encoding.UTF8.GetBytes("<!DOCTYPE html><html><head><meta charset=""utf-8""><title>検索結果</title></head><body>" & body & "</body></html>")
    End Function

End Class
