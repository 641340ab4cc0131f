' Replacement for EDCB's CtrlCmdCLI.dll (a Windows C++/CLI library that can't be had here).
' Only the members EdcbReserveSource.vb calls. Each request goes over TCP to the address and port
' given to SetNWSetting, in a small text protocol of its own (not EDCB's binary one), and is answered
' by the EDCB stand-in (stubs/StandIns/EdcbServer.vb):
'   request: lines up to the end of the sending side; the first line is the command
'            (EnumReserve | ChgReserve | EnumPgInfo<TAB>service key), ChgReserve is followed by one
'            reserve line per reserve
'   answer:  lines up to the end of the connection; the first line is the result code (1 = success),
'            then one line per reserve / event
'   reserve line: reserve id, station name, service id, event id, start (yyyy/MM/dd HH:mm:ss),
'                 duration in seconds, title, rec mode (tab separated)
Namespace CtrlCmdCLI

    Public Class CtrlCmdUtil
        Private ip As String = "127.0.0.1"
        Private port As UInteger = 4510

        ' EDCB chooses TCP (True) or a named pipe (False); only TCP exists here.
        Public Sub SetSendMode(tcpFlag As Boolean)
        End Sub

        Public Sub SetNWSetting(ip As String, port As UInteger)
            Me.ip = ip
            Me.port = port
        End Sub

        Public Function SendEnumReserve(ByRef val As List(Of Def.ReserveData)) As UInteger
            Dim ans As String() = Nothing
            Dim ret As UInteger = Send("EnumReserve", ans)
            If ret = 1 Then
                For i As Integer = 1 To ans.Length - 1
                    If ans(i).Length > 0 Then val.Add(Def.ReserveData.FromLine(ans(i)))
                Next
            End If
            Return ret
        End Function

        Public Function SendChgReserve(val As List(Of Def.ReserveData)) As UInteger
            Dim req As New StringBuilder("ChgReserve")
            For Each d As Def.ReserveData In val
                req.Append(vbLf & d.ToLine())
            Next
            Return Send(req.ToString(), Nothing)
        End Function

        ' service key = nid << 32 | tsid << 16 | sid
        Public Function SendEnumPgInfo(service As ULong, ByRef val As List(Of Def.EpgEventInfo)) As UInteger
            Dim ans As String() = Nothing
            Dim ret As UInteger = Send("EnumPgInfo" & vbTab & service.ToString(), ans)
            If ret = 1 Then
                For i As Integer = 1 To ans.Length - 1
                    If ans(i).Length > 0 Then
                        Dim d As Def.ReserveData = Def.ReserveData.FromLine(ans(i))
                        Dim ev As New Def.EpgEventInfo
                        ev.event_id = d.EventID
                        val.Add(ev)
                    End If
                Next
            End If
            Return ret
        End Function

        ' Sends one request and returns the result code; the answer lines go to ans.
        ' A failed connection returns 204 (EDCB's CMD_ERR_CONNECT).
        Private Function Send(request As String, ByRef ans As String()) As UInteger
            Try
                Using client As New System.Net.Sockets.TcpClient()
                    client.Connect(ip, CInt(port))
                    Using stream As System.Net.Sockets.NetworkStream = client.GetStream()
                        Dim b As Byte() = Encoding.UTF8.GetBytes(request & vbLf)
                        stream.Write(b, 0, b.Length)
                        client.Client.Shutdown(System.Net.Sockets.SocketShutdown.Send)
                        Using reader As New StreamReader(stream, Encoding.UTF8)
                            ans = reader.ReadToEnd().Replace(vbCr, "").Split(vbLf)
                        End Using
                    End Using
                End Using
                Return CUInt(Val(ans(0)))
            Catch ex As Exception
                Return 204
            End Try
        End Function
    End Class

    Namespace Def

        Public Class RecSettingData
            Public RecMode As Byte = 1
        End Class

        Public Class ReserveData
            Public Title As String = ""
            Public StartTime As DateTime
            Public DurationSecond As UInteger
            Public StationName As String = ""
            Public ServiceID As UShort
            Public EventID As UShort
            Public ReserveID As UInteger
            Public RecSetting As New RecSettingData

            Friend Shared Function FromLine(line As String) As ReserveData
                Dim f As String() = line.Split(vbTab)
                Dim d As New ReserveData
                d.ReserveID = CUInt(f(0))
                d.StationName = f(1)
                d.ServiceID = CUShort(f(2))
                d.EventID = CUShort(f(3))
                d.StartTime = DateTime.ParseExact(f(4), "yyyy/MM/dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture)
                d.DurationSecond = CUInt(f(5))
                d.Title = f(6)
                d.RecSetting.RecMode = CByte(f(7))
                Return d
            End Function

            Friend Function ToLine() As String
                Return String.Join(vbTab, {ReserveID.ToString(), StationName, ServiceID.ToString(), EventID.ToString(),
                                   StartTime.ToString("yyyy/MM/dd HH:mm:ss", Globalization.CultureInfo.InvariantCulture),
                                   DurationSecond.ToString(), Title, RecSetting.RecMode.ToString()})
            End Function
        End Class

        Public Class EpgEventInfo
            Public event_id As UShort
        End Class

    End Namespace

End Namespace
