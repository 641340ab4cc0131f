' TVTestのチャンネルリスト（BonDriverフォルダの*.ch2）から放送局名を引く
Module M_TVTest
    Public BonDriver_path As String = "" 'TVTestのBonDriverフォルダ（*.ch2がある所）

    Public Structure chstructure
        Public jigyousha As String '放送局名
        Public sid As Integer 'サービスID
        Public tsid As Integer 'TSID
        Public nid As Integer 'ネットワークID
        ''' <summary>
        ''' Equality is by sid against a number (Array.IndexOf(ch_list, sid)); Nothing gives False.
        ''' </summary>
        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            If obj Is Nothing Then
                Return False 'nullとの比較
            ElseIf sid = obj Then
                Return True 'sidと同じときにはTrueを返す
            Else
                Return False
            End If
        End Function
    End Structure
    ''' <summary>
    ''' Stays Nothing until set_ch_list succeeds, and sid2jigyousha returns "" until then.
    ''' </summary>
    Public ch_list() As chstructure = Nothing

    'BonDriver_pathにある全ての*.ch2を読み込む
    Public Sub set_ch_list()
        ' When the folder is missing, ch_list keeps whatever list an earlier call loaded.
        If folder_exist(BonDriver_path) = 0 Then
            log1write("【エラー】BonDriverフォルダが見つかりません。" & BonDriver_path, 0)
            Exit Sub
        End If
        Dim chs As New List(Of chstructure)
        Dim files() As String = System.IO.Directory.GetFiles(BonDriver_path, "*.ch2")
        For Each f As String In files
            ' Channel files are read as Shift_JIS. A file that file2line returns as Nothing is
            ' skipped.
            Dim line() As String = file2line(f, "shift_jis")
            If line IsNot Nothing Then
                For Each s As String In line
                    'ＮＨＫ総合１・東京,0,13,1,,1024,32736,32736,1
                    '名称,チューニング空間,チャンネル,リモコン番号,-,サービスID,ネットワークID,TSID,状態
                    Dim d() As String = s.Split(",")
                    ' Lines starting with ";" and lines with fewer than eight fields are skipped,
                    ' because the service, network and TS ids are in fields 5 to 7. A non-numeric
                    ' field becomes 0 through Val.
                    If s.StartsWith(";") = False And d.Length >= 8 Then
                        Dim c As New chstructure
                        c.jigyousha = trim8(d(0))
                        c.sid = Val(d(5))
                        c.nid = Val(d(6))
                        c.tsid = Val(d(7))
                        chs.Add(c)
                    End If
                Next
            End If
        Next
        ' The whole list is replaced by the entries of every file in GetFiles order. Duplicate
        ' services across files are all kept.
        ch_list = chs.ToArray
        log1write("TVTestのチャンネルファイルを" & files.Length & "個読み込みました（" & ch_list.Length & "チャンネル）", 0)
    End Sub

    'sidとtsidから放送局名　tsid=0ならtsidは問わない　見つからなければ""
    Public Function sid2jigyousha(ByVal sid As Integer, ByVal tsid As Integer) As String
        If ch_list IsNot Nothing Then
            For Each c As chstructure In ch_list
                ' The first entry in load order wins. For example, sid 1024 with tsid 0 returns
                ' the first entry with sid 1024, whatever its TSID.
                If c.sid = sid And (tsid = 0 Or c.tsid = tsid) Then
                    Return c.jigyousha
                End If
            Next
        End If
        Return ""
    End Function
End Module
