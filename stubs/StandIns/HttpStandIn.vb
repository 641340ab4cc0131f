' Shared part of the HTTP stand-ins: listens on 127.0.0.1:port and hands each request to Answer.
Public MustInherit Class HttpStandIn
    Implements IDisposable

    Private ReadOnly listener As New HttpListener()

    Protected Sub New(ByVal port As Integer)
        listener.Prefixes.Add("http://127.0.0.1:" & port & "/")
        listener.Start()
        Dim t As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    ' Returns the body, and sets the status code and content type on response when they are not
    ' 200 and text/html.
    Protected MustOverride Function Answer(ByVal request As HttpListenerRequest, ByVal response As HttpListenerResponse) As Byte()

    Private Sub Serve()
        Do While listener.IsListening
            Dim ctx As HttpListenerContext
            Try
                ctx = listener.GetContext()
            Catch ex As Exception
                Exit Do
            End Try
            Try
                ctx.Response.ContentType = "text/html"
                Dim body As Byte()
                SyncLock Me
                    body = Answer(ctx.Request, ctx.Response)
                End SyncLock
                ctx.Response.ContentLength64 = body.Length
                ctx.Response.OutputStream.Write(body, 0, body.Length)
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
                ctx.Response.StatusCode = 500
            End Try
            ctx.Response.Close()
        Loop
    End Sub

    Public Overridable Sub Dispose() Implements IDisposable.Dispose
        listener.Close()
    End Sub

End Class
