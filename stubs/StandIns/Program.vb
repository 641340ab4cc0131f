' Stand-ins for the recorder servers and the rating site that TVReserveList talks to. They are not
' the real servers: each one holds its data in a file of stubs/ and answers only the requests the
' program makes. Start one with: mono StandIns.exe <server> <arguments> (see README.md).
Module Program

    Function Main(ByVal args As String()) As Integer
        If args.Length = 0 Then
            Console.Error.WriteLine("usage: StandIns.exe tvrock|tvmaid|edcb|rating <arguments>")
            Return 2
        End If
        Dim server As IDisposable = Nothing
        Dim rest As String() = args.Skip(1).ToArray()
        Select Case args(0).ToLower()
            Case "tvrock" : server = TvRockServer.FromArgs(rest)
            Case "tvmaid" : server = TvmaidServer.FromArgs(rest)
            Case "edcb" : server = EdcbServer.FromArgs(rest)
            Case "rating" : server = RatingServer.FromArgs(rest)
            Case Else
                Console.Error.WriteLine("unknown server: " & args(0))
                Return 2
        End Select
        Console.WriteLine(args(0) & " stand-in running; Ctrl+C ends it")
        Threading.Thread.Sleep(Threading.Timeout.Infinite)
        Return 0
    End Function

End Module
