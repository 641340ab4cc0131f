' Stand-in for the EDCB server (EpgTimerSrv's TCP command port, 4510), not EDCB itself: it holds the
' reservations of a data file (stubs/edcb/reserves.tsv) and answers the requests of the CtrlCmdCLI.dll
' replacement (stubs/CtrlCmdCLI/) in that library's small text protocol (see CtrlCmdCLI.vb):
' EnumReserve, ChgReserve (the new rec mode is written back to the data file) and EnumPgInfo (the
' reserved events of that service).
' Data file: UTF-8, tab separated, "#" lines are comments:
'   reserve id, station name, service id, event id, start ("day offset HH:mm", 1 = tomorrow),
'   duration in seconds, title, rec mode (5 = disabled)
Public Class EdcbServer
    Implements IDisposable

    Private ReadOnly listener As Sockets.TcpListener
    Private ReadOnly dataFile As String

    Public Sub New(ByVal dataFile As String, Optional ByVal port As Integer = 4510)
        Me.dataFile = dataFile
        listener = New Sockets.TcpListener(IPAddress.Loopback, port)
        listener.Server.SetSocketOption(Sockets.SocketOptionLevel.Socket, Sockets.SocketOptionName.ReuseAddress, True)
        listener.Start()
        Dim t As New Threading.Thread(AddressOf Serve) With {.IsBackground = True}
        t.Start()
    End Sub

    ' edcb <data file> [port]
    Public Shared Function FromArgs(ByVal args As String()) As EdcbServer
        Return New EdcbServer(args(0), If(args.Length > 1, CInt(args(1)), 4510))
    End Function

    Private Sub Serve()
        Do
            Dim client As Sockets.TcpClient
            Try
                client = listener.AcceptTcpClient()
            Catch ex As Exception
                Exit Do
            End Try
            Try
                Using client
                    Dim stream As Sockets.NetworkStream = client.GetStream()
                    Dim request As String = New StreamReader(stream, Encoding.UTF8).ReadToEnd()
                    Dim answer As String
                    SyncLock Me
                        answer = Handle(request.Replace(vbCr, "").Split(vbLf).Where(Function(l) l.Length > 0).ToArray())
                    End SyncLock
                    Dim b As Byte() = Encoding.UTF8.GetBytes(answer)
                    stream.Write(b, 0, b.Length)
                End Using
            Catch ex As Exception
                Console.Error.WriteLine(ex.ToString())
            End Try
        Loop
    End Sub

    ' The answer: result code line (1 = success, 0 = unknown request), then reserve lines.
    Private Function Handle(ByVal request As String()) As String
        Dim lines As String() = File.ReadAllLines(dataFile, Encoding.UTF8)
        Dim cmd As String() = request(0).Split(vbTab)
        Dim ans As New StringBuilder()
        Select Case cmd(0)
            Case "EnumReserve"
                ans.Append("1" & vbLf)
                For Each l In lines
                    If Not IsComment(l) Then ans.Append(ToWire(l) & vbLf)
                Next
            Case "ChgReserve"
                For Each r In request.Skip(1)
                    Dim f As String() = r.Split(vbTab)
                    For i As Integer = 0 To lines.Length - 1
                        Dim d As String() = lines(i).Split(vbTab)
                        If Not IsComment(lines(i)) AndAlso d(0) = f(0) Then
                            d(7) = f(7)
                            lines(i) = String.Join(vbTab, d)
                        End If
                    Next
                Next
                File.WriteAllLines(dataFile, lines, New UTF8Encoding(False))
                ans.Append("1" & vbLf)
            Case "EnumPgInfo"
                ' key = nid << 32 | tsid << 16 | sid; the data file holds only the service id
                Dim sid As String = (CULng(cmd(1)) And &HFFFFUL).ToString()
                ans.Append("1" & vbLf)
                For Each l In lines
                    If Not IsComment(l) AndAlso l.Split(vbTab)(2) = sid Then ans.Append(ToWire(l) & vbLf)
                Next
            Case Else
                ans.Append("0" & vbLf)
        End Select
        Return ans.ToString()
    End Function

    Private Shared Function IsComment(ByVal l As String) As Boolean
        Return l.Trim().Length = 0 OrElse l.StartsWith("#")
    End Function

    ' The start "day offset HH:mm" becomes the date and time the protocol carries.
    Private Shared Function ToWire(ByVal l As String) As String
        Dim d As String() = l.Split(vbTab)
        Dim s As String() = d(4).Split(" "c)
        d(4) = Date.Today.AddDays(CInt(s(0))).Add(TimeSpan.Parse(s(1))).ToString("yyyy/MM/dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
        Return String.Join(vbTab, d)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        listener.Stop()
    End Sub

End Class
