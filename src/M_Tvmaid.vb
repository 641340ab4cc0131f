' Tvmaid（録画サーバー）の予約一覧の取得と、予約の有効/無効の切り替え（Web API 経由）
Module M_Tvmaid
    ''' <summary>
    ''' Only the scheme, host and port are used, through Tvmaid_base_url, so any path given here is
    ''' ignored.
    ''' </summary>
    Public TVRV_TVMAID_URL As String = "" '例 http://127.0.0.1:20001/epg.html

    ' reserve.status はビットフラグ。1 = 有効（立っていなければ無効×）。ほかのビット（2 = 番組追従など）は切り替えても残す
    Private Const TVMAID_ENABLE As Long = 1

    Private Const TVMAID_UA As String = "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 5.1; Trident/4.0; .NET CLR 2.0.50727; .NET CLR 3.0.04506.30; .NET CLR 3.0.04506.648)"

    'TVRV_TVMAID_URLの http://host:port の部分
    Public Function Tvmaid_base_url() As String
        Dim url As String = TVRV_TVMAID_URL
        Dim j As Integer = TVRV_TVMAID_URL.IndexOf("://")
        If j > 0 Then
            j = (TVRV_TVMAID_URL & " ").IndexOf("/", j + 3)
            If j > 0 Then
                url = TVRV_TVMAID_URL.Substring(0, j)
            End If
        End If
        Return url
    End Function

    ' Appends the Tvmaid reservations to r. The answer of GetTable is [code, rows] (code 0 = success);
    ' fsid = nid << 32 | tsid << 16 | sid, start and end are DateTime.Ticks of local time, auto is the
    ' id of the auto-record rule (0 or less = none).
    Public Sub get_station_program_TvmaidEX_reserve_all(ByRef r() As 共通変数.spReserve3structure) '録画予約取得
        Try
            ' The column order in this query fixes the row indexes read below: 0 id, 1 fsid, 2
            ' eid, 3 start, 4 end, 5 title, 6 status, 7 auto.
            Dim url As String = Tvmaid_base_url() & "/webapi/GetTable?sql=SELECT id,fsid,eid,start,end,title,status,auto FROM reserve"
            Dim txt As String = get_html_by_webclient(url, "UTF-8", TVMAID_UA)
            ' An empty answer leaves r untouched, so earlier reservations from other sources stay.
            If txt.Length = 0 Then Exit Sub
            Dim ans() As Object = New System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(txt)
            If ans(0) <> 0 Then
                log1write("【エラー】Tvmaid予約一覧の取得に失敗しました。" & txt, 0)
                Exit Sub
            End If
            ' Each row grows r by one element, appending after whatever r already holds.
            For Each row() As Object In ans(1)
                Dim rn As Integer = 0 '要素数取得
                If r IsNot Nothing Then rn = r.Length
                ReDim Preserve r(rn) '１つ要素を増やして
                Dim fsid As Long = CLng(row(1))
                ' Example: fsid = 4<<32 | 32736<<16 | 1024 gives sid 1024 and tsid 32736. The
                ' network id in the upper bits is not used.
                Dim sid As Integer = CInt(fsid And &HFFFFL)
                Dim tsid As Integer = CInt((fsid >> 16) And &HFFFFL)
                Dim status As Long = CLng(row(6))
                r(rn)._app = "Tvmaid"
                r(rn)._channel = sid2jigyousha(sid, tsid)
                r(rn)._title = Trim(CStr(row(5)))
                r(rn).startt = time2unix(New DateTime(CLng(row(3))))
                r(rn).endt = time2unix(New DateTime(CLng(row(4))))

                ' The "Tvmaid_" prefix is kept only in yid, which is also the key for
                ' log_toNoReserve. _n_yid holds the bare numeric id.
                r(rn).yid = "Tvmaid_" & row(0).ToString
                r(rn)._n_yid = row(0).ToString
                r(rn)._n_sid = sid.ToString
                r(rn)._n_tsid = tsid.ToString
                r(rn)._n_fsid = fsid.ToString
                r(rn)._n_eid = row(2).ToString
                r(rn)._n_tvmaid_status = status.ToString
                r(rn)._n_tvmaid_auto = "0"
                ' Appending "" turns a null auto column into "", which Val reads as 0. So null, 0
                ' or a negative id all leave "0".
                If Val(row(7) & "") > 0 Then r(rn)._n_tvmaid_auto = row(7).ToString

                ' Example: status 3 shows ○ and status 2 shows ×, since only bit 1 is tested.
                If (status And TVMAID_ENABLE) <> 0 Then
                    r(rn)._enable = "○"
                Else
                    r(rn)._enable = "×"
                End If

                r(rn)._num = ""
                r(rn)._computer = "Tvmaid"
                r(rn)._device = ""
                r(rn)._refollow = ""
                r(rn)._ended = ""
                r(rn)._yoyaku_str = ""
                '自動録画による予約は★（列7クリックで自動録画名）
                If r(rn)._n_tvmaid_auto <> "0" Then
                    r(rn)._kensaku = "★"
                Else
                    r(rn)._kensaku = "-"
                End If

                Dim stt As DateTime = unix2time(r(rn).startt)
                Dim ent As DateTime = unix2time(r(rn).endt)
                ' Below 1700 pixels of primary width, the end time is left out of the date column.
                If 共通変数.PrimaryWidth < 1700 Then
                    r(rn)._yoyakunichiji = stt.ToString("M月dd日") & "(" & get_weekday(stt) & ") " & stt.ToString("HH:mm")
                Else
                    r(rn)._yoyakunichiji = stt.ToString("M月dd日") & "(" & get_weekday(stt) & ") " & stt.ToString("HH:mm") & "～" & ent.ToString("HH:mm")
                End If

                r(rn).NoReserveByNGword = ""
                r(rn).rsv_str = ""

                ' Only disabled reservations are looked up in log_toNoReserve and checked against
                ' the no-reserve keywords.
                If r(rn)._enable = "×" Then
                    If 共通変数.log_toNoReserve IsNot Nothing Then
                        Dim idx As Integer = Array.IndexOf(共通変数.log_toNoReserve, r(rn).yid & "_" & r(rn).startt)
                        If idx >= 0 Then
                            If 共通変数.log_toNoReserve(idx).byDouble = 1 Then
                                r(rn).NoReserveByNGword = "byDouble"
                            Else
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
        Catch ex As Exception
            log1write("【エラー】Tvmaid予約状況取得中にエラーが発生しました。" & ex.Message, 0)
        End Try
    End Sub

    ' Switches the enable bit of the given (current) status and sends the new status for reservation
    ' yid. Returns the server's answer when it reports success (code 0), "" otherwise.
    Public Function Tvmaid_change_reserve(ByVal yid As String, ByVal status As String) As String '録画予約変更
        Dim rtn As String = ""
        Try
            ' Xor flips only the enable bit. Status "3" becomes 2, and "2" becomes 3. A
            ' non-numeric status is read as 0, so it becomes 1.
            Dim n_status As Long = CLng(Val(status)) Xor TVMAID_ENABLE
            ' yid must be the bare numeric id, because Val of a prefixed value such as "Tvmaid_5"
            ' is 0.
            Dim url As String = Tvmaid_base_url() & "/webapi/SetReserveStatus?id=" & CLng(Val(yid)).ToString & "&status=" & n_status.ToString
            log1write(url & "にアクセスしました", 0)
            Dim txt As String = get_html_by_webclient(url, "UTF-8", TVMAID_UA)
            If txt.Length > 0 Then
                Dim ans() As Object = New System.Web.Script.Serialization.JavaScriptSerializer().DeserializeObject(txt)
                ' rtn stays "" when the answer is empty, reports a non-zero code, or raises an
                ' exception.
                If ans(0) = 0 Then rtn = txt
            End If
        Catch ex As Exception
            log1write("【エラー】Tvmaid予約状況変更中にエラーが発生しました。" & ex.Message, 0)
        End Try
        Return rtn
    End Function
End Module
