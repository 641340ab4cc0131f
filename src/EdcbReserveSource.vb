' Reads and changes recording reservations on an EDCB server through the shared CtrlCmdCLI client,
' and turns them into the program's reservation records. Every network method runs only when
' TVRV_EDCB_URL is non-empty and M_TVTest.ch_list is loaded. Each one takes the host from the URL,
' resolves it with host2ip, points EDCB_cmd at that address and the fixed port, and then sends its
' command. Errors are caught and logged, so callers get Nothing, 0 or an unchanged array instead
' of an exception. The host2ip result is cached for the whole module, so only the first successful
' lookup decides the address.
Imports System.Web
Imports System.Net

Imports System.Data.OleDb
Imports CtrlCmdCLI


Module EdcbReserveSource

    ''' <summary>
    ''' Shared client object. Every method calls SetSendMode and SetNWSetting before sending, so no
    ''' method depends on the network setting left behind by an earlier call.
    ''' </summary>
    Public EDCB_cmd As New CtrlCmdCLI.CtrlCmdUtil
    ''' <summary>
    ''' An empty value turns off every EDCB query in this module.
    ''' </summary>
    Public TVRV_EDCB_URL As String = ""
    ''' <summary>
    ''' Holds the first non-empty address found by host2ip. Once it is set, later calls return it
    ''' whatever host they are given.
    ''' </summary>
    Private host2ip_last As String = ""

    ''' <summary>
    ''' Appends one entry per EDCB reserve to r. Entries already in r are kept, and a Nothing array
    ''' starts a new one. If the server is unreachable or the enumeration fails, r comes back
    ''' unchanged.
    ''' </summary>
    Public Sub get_station_program_EDCB_reserve_all(ByRef r() As 共通変数.spReserve3structure) ’録画予約取得
        Dim ip As String
        Dim port As UInteger

        If TVRV_EDCB_URL.Length > 0 AndAlso M_TVTest.ch_list IsNot Nothing Then
            Try
                '予約チェック（クイック予約）
                ip = Instr_pickup(TVRV_EDCB_URL, "://", ":", 0, Integer.MaxValue)
                ip = host2ip(ip)
                ' The port is fixed at 4510 whatever port the URL carries, so the Val(port) > 0 check
                ' always passes.
                port = 4510
                If ip.Length > 0 And Val(port) > 0 Then '0件だとsocket誤動作
                    EDCB_cmd.SetSendMode(True)
                    EDCB_cmd.SetNWSetting(ip, port)
                    Dim vl As New List(Of CtrlCmdCLI.Def.ReserveData)

                    If EDCB_cmd.SendEnumReserve(vl) = 1 Then ' CMD_SUCCESS = 1UL
                        '登録済みPG取得(started)
                        For Each data As CtrlCmdCLI.Def.ReserveData In vl

                            Dim rn As Integer = 0 '要素数取得
                            If r Is Nothing Then
                                rn = 0
                            Else
                                rn = r.Length
                            End If

                            ' Grows r by one slot. With r = Nothing, rn is 0 and r becomes a
                            ' one-element array. If a later step throws, the slot already added
                            ' stays in r, partly filled, and the remaining reserves are skipped.
                            ReDim Preserve r(rn) '１つ要素を増やして
                            Dim staName As String = data.StationName
                            Dim sname As String = sid2jigyousha(data.ServiceID, 0)
                            r(rn)._app = "EDCB"
                            If data.ServiceID = 161 Then 'EDGB側から送られてくる名前はBSだけなので、CSを上書きする
                                If staName <> "ＱＶＣ" And staName <> "QVC" Then ' cs
                                    r(rn)._channel = sid2jigyousha(161, 16401)
                                Else
                                    r(rn)._channel = sid2jigyousha(161, 29024)
                                End If
                            Else
                                r(rn)._channel = sname
                            End If
                            r(rn)._title = Trim(data.Title)
                            r(rn).startt = time2unix(data.StartTime)
                            ' DurationSecond is added to the unix start, so a start of 1000000
                            ' with a duration of 1800 gives 1001800. CInt throws if the sum is
                            ' outside the Integer range, and the outer Catch then logs it.
                            r(rn).endt = CInt(r(rn).startt + data.DurationSecond)
                            '秒をunix時間にして足す,タイムゾーン

                            r(rn).yid = "EDCB_" & data.ReserveID.ToString
                            r(rn)._n_sid = CStr(data.ServiceID)
                            r(rn)._n_eid = data.EventID.ToString
                            r(rn)._n_yid = data.ReserveID.ToString

                            ' A recording mode of 5 marks the entry disabled (×). Every other mode
                            ' marks it enabled (○).
                            If data.RecSetting.RecMode = 5 Then
                                r(rn)._enable = "×"
                            Else
                                r(rn)._enable = "○"
                            End If

                            r(rn)._num = ""
                            r(rn)._computer = "EDCB"
                            r(rn)._device = ""
                            r(rn)._refollow = ""
                            r(rn)._ended = ""
                            r(rn)._yoyaku_str = ""
                            r(rn)._kensaku = ""

                            Dim stt As DateTime = unix2time(r(rn).startt)
                            Dim ent As DateTime = unix2time(r(rn).endt)
                            ' Below 1700 the text is only the start, e.g. "3月05日(曜) 09:05". At
                            ' 1700 or more the end time is added, giving "...09:05～09:35".
                            If 共通変数.PrimaryWidth < 1700 Then
                                r(rn)._yoyakunichiji = stt.ToString("M月dd日") & "(" & get_weekday(stt) & ") " & stt.ToString("HH:mm")
                            Else
                                r(rn)._yoyakunichiji = stt.ToString("M月dd日") & "(" & get_weekday(stt) & ") " & stt.ToString("HH:mm") & "～" & ent.ToString("HH:mm")
                            End If

                            r(rn).NoReserveByNGword = ""
                            r(rn).rsv_str = ""

                            ' Only disabled entries get the no-reserve details and the keyword
                            ' flag. Enabled entries keep NoReserveByNGword as "".
                            If r(rn)._enable = "×" Then
                                If 共通変数.log_toNoReserve IsNot Nothing Then
                                    Dim idx As Integer = Array.IndexOf(共通変数.log_toNoReserve, r(rn).yid & "_" & r(rn).startt)
                                    If idx >= 0 Then
                                        If 共通変数.log_toNoReserve(idx).byDouble = 1 Then
                                            r(rn).NoReserveByNGword = "byDouble"
                                        Else
                                            ' The NG word, station and hour are joined with "_-_"
                                            ' separators, giving "word_-_station_-_hour".
                                            r(rn).NoReserveByNGword = 共通変数.log_toNoReserve(idx).NGword & "_-_" & 共通変数.log_toNoReserve(idx).NGstation & "_-_" & 共通変数.log_toNoReserve(idx).NGhour
                                        End If
                                        r(rn).NoReserveByNGword_isNew = 共通変数.log_toNoReserve(idx).isNew
                                    End If
                                End If

                                'check_keywords_in_NoReserve
                                If check_keywords_in_NoReserve(r(rn)._title) > 0 Then
                                    r(rn).IsHitKeywordInNoReserve = 1
                                End If
                            End If
                        Next
                        '登録済みPG取得(end)
                    End If
                End If

            Catch ex As Exception
                log1write("【エラー】EDCB予約状況取得中にエラーが発生しました[A]。" & ex.Message, 0)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns an IPv4 address string, or "" when lookup fails. Only a non-empty result is cached,
    ''' so a failed lookup is tried again on the next call.
    ''' </summary>
    Public Function host2ip(url As String) As String
        If host2ip_last.Length > 0 Then
            Return host2ip_last
        Else
            Dim ret As String = ""
            Dim isIP As Integer = 0
            Dim chkIP = url.Split(".")
            If chkIP.Length = 4 AndAlso (IsNumeric(chkIP(0)) And IsNumeric(chkIP(1)) And IsNumeric(chkIP(2)) And IsNumeric(chkIP(3))) Then
                isIP = 1
                ret = url
            End If

            If isIP = 0 Then
                If url = "localhost" Then
                    ret = "127.0.0.1"
                Else
                    Try
                        Dim ipHostEntryList As IPAddress() = Dns.GetHostEntry(url).AddressList
                        If ipHostEntryList IsNot Nothing Then
                            For cnt As Integer = 0 To ipHostEntryList.Length - 1
                                ' Only the first IPv4 address in the DNS answer is used. A host
                                ' that resolves only to IPv6 returns "".
                                If ipHostEntryList(cnt).AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
                                    ret = ipHostEntryList(cnt).ToString()
                                    Exit For
                                End If
                            Next
                        End If
                    Catch ex As Exception
                        log1write("【エラー】iniのTvProgram_EDCB_urlで指定された" & url & "のIPアドレス変換に失敗しました", 0)
                    End Try
                End If
            End If
            If ret.Length > 0 Then host2ip_last = ret
            Return ret
        End If
    End Function

    ''' <summary>
    ''' Sets the recording mode of one reserve to status. Returns 1 once a change has been sent for
    ''' a matching reserve, and 0 when no reserve matches or an error occurs.
    ''' </summary>
    Public Function EDCB_change_reserve(eid As String, status As Integer) As Integer '録画予約変更
        Dim ret As Integer = 0
        Dim ip As String = ""
        If TVRV_EDCB_URL.Length > 0 AndAlso M_TVTest.ch_list IsNot Nothing Then
            Try
                '予約チェック（クイック予約）
                ip = Instr_pickup(TVRV_EDCB_URL, "://", ":", 0, Integer.MaxValue)
                ip = host2ip(ip)
                Dim port As String = ""
                port = 4510
                If ip.Length > 0 And Val(port) > 0 Then '0件だとsocket誤動作
                    EDCB_cmd.SetSendMode(True)
                    EDCB_cmd.SetNWSetting(ip, port)

                    Dim vl As New List(Of CtrlCmdCLI.Def.ReserveData)

                    If EDCB_cmd.SendEnumReserve(vl) = 1 Then ' CMD_SUCCESS = 1UL

                        '登録済みPG取得(started)
                        For Each data As CtrlCmdCLI.Def.ReserveData In vl
                            ' CDbl throws on a non-numeric eid, which ends in the Catch and
                            ' returns 0. Only the first reserve with that event ID is changed,
                            ' even if others share it.
                            If CDbl(eid) = data.EventID Then
                                ' CByte throws for a status outside 0 to 255, so no change is sent
                                ' and 0 is returned.
                                data.RecSetting.RecMode = CByte(status)
                                Dim rvs As New List(Of CtrlCmdCLI.Def.ReserveData)
                                rvs.Add(data)
                                EDCB_cmd.SendChgReserve(rvs)
                                ret = 1
                                Exit For
                            End If
                        Next
                        '登録済みPG取得(end)
                    End If
                End If

            Catch ex As Exception
                log1write("【エラー】EDCB予約状況変更中にエラーが発生しました。" & ex.Message, 0)

            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Returns an index into ch_list, or -1. For service ID 161 a channel must match both the ID
    ''' and the station name, and both names are widened with StrConv before comparing, so
    ''' full-width and half-width forms match.
    ''' </summary>
    Public Function searchJigyoushaBySIDandNAME(p_sid As Integer, p_station As String) As Integer
        Dim r As Integer = -1
        If p_sid = 161 Then
            If ch_list IsNot Nothing Then
                For n As Integer = 0 To ch_list.Length - 1
                    If ch_list(n).sid = p_sid And StrConv(ch_list(n).jigyousha, vbWide) = StrConv(p_station, vbWide) Then
                        r = n
                        Exit For
                    End If
                Next
            End If
        Else
            r = Array.IndexOf(ch_list, p_sid)
        End If
        Return r
    End Function
    ''' <summary>
    ''' Returns the first reserve whose recording mode is not 5. If every reserve has mode 5, the
    ''' loop finishes on the last one, which is returned. It returns Nothing when there are no
    ''' reserves or an error occurs.
    ''' </summary>
    Private Function EDCB_get_sample_reserve() As CtrlCmdCLI.Def.ReserveData
        Dim ret As CtrlCmdCLI.Def.ReserveData = Nothing
        Dim ip As String = ""
        If TVRV_EDCB_URL.Length > 0 AndAlso M_TVTest.ch_list IsNot Nothing Then
            Try
                '予約チェック（クイック予約）
                ip = Instr_pickup(TVRV_EDCB_URL, "://", ":", 0, Integer.MaxValue)
                ip = host2ip(ip)
                Dim port As String = ""
                port = 4510
                If ip.Length > 0 And Val(port) > 0 Then '0件だとsocket誤動作
                    EDCB_cmd.SetSendMode(True)
                    EDCB_cmd.SetNWSetting(ip, port)

                    Dim vl As New List(Of CtrlCmdCLI.Def.ReserveData)

                    If EDCB_cmd.SendEnumReserve(vl) = 1 Then ' CMD_SUCCESS = 1UL
                        For Each data As CtrlCmdCLI.Def.ReserveData In vl
                            If data.RecSetting.RecMode = 5 Then  '5は視聴
                                ret = data
                            Else
                                ret = data
                                Exit For
                            End If
                        Next
                    End If
                End If

            Catch ex As Exception
                log1write("【エラー】EDCB予約状況取得中にエラーが発生しました[B]。" & ex.Message, 0)

            End Try
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Looks up one program's event info by event ID within a single service, and returns Nothing
    ''' when it is not found.
    ''' </summary>
    Private Function EDCB_get_PG_by_eid(p_sid As Integer, p_eid As String, p_station As String) As CtrlCmdCLI.Def.EpgEventInfo
        Dim pg As CtrlCmdCLI.Def.EpgEventInfo = Nothing
        Dim ip As String = ""
        If TVRV_EDCB_URL.Length > 0 AndAlso M_TVTest.ch_list IsNot Nothing Then
            Try
                Dim p_sid2 As Long = 0
                Dim r As Integer = searchJigyoushaBySIDandNAME(p_sid, p_station)
                If r >= 0 Then
                    ' Packs the network, transport stream and service IDs into one key as nid×2^32
                    ' + tsid×2^16 + sid. For example, 1, 2, 3 gives 4294967296 + 131072 + 3 =
                    ' 4295098371. When no channel is found the key stays 0.
                    p_sid2 = M_TVTest.ch_list(r).nid * 256L * 256L * 256L * 256L + M_TVTest.ch_list(r).tsid * 256L * 256L + M_TVTest.ch_list(r).sid
                End If
                '予約チェック（クイック予約）
                ip = Instr_pickup(TVRV_EDCB_URL, "://", ":", 0, Integer.MaxValue)
                ip = host2ip(ip)
                Dim port As String = ""
                port = 4510
                If ip.Length > 0 And Val(port) > 0 Then '0件だとsocket誤動作
                    EDCB_cmd.SetSendMode(True)
                    EDCB_cmd.SetNWSetting(ip, port)
                    Dim vl As New List(Of CtrlCmdCLI.Def.EpgEventInfo)

                    If EDCB_cmd.SendEnumPgInfo(CULng(p_sid2), vl) = 1 Then ' CMD_SUCCESS = 1UL
                        '登録済みPG取得(started)
                        For Each data As CtrlCmdCLI.Def.EpgEventInfo In vl
                            ' CDbl throws on a non-numeric p_eid, and the Catch then returns
                            ' Nothing. The first event with a matching ID wins.
                            If data.event_id = CDbl(p_eid) Then
                                pg = data
                                Exit For
                            End If
                        Next
                        '登録済みPG取得(end)
                    End If
                End If

            Catch ex As Exception
                log1write("【エラー】EDCB番組情報取得中にエラーが発生しました。" & ex.Message, 0)

            End Try
        End If
        Return pg
    End Function

End Module
