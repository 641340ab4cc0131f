' Restores and saves the form's settings, handles program shutdown, reads command-line switches
' and loads the ini file. F_window_set parses key=value lines from form_status.txt into fields and
' controls. Form1_FormClosing writes the same keys back, then saves word lists, the log and the
' modify log. F_check_cmd can set do_cmd to 1 and close the form at once, so FormClosing runs with
' start_ok forced to 1. read_ini fills the configuration fields and returns how many path and URL
' keys it saw.
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    '-----------------------------------------------------------------------------------------------
    'ウィンドウ状態を設定する
    '-----------------------------------------------------------------------------------------------
    Public Sub F_window_set()
        ' If file2line gives Nothing, the block is skipped and every field and control keeps its
        ' current value.
        Dim lines() As String = file2line("form_status.txt", "shift_jis")
        '-----------------------------------------
        If IsNothing(lines) = False Then
            Dim z As Integer
            For z = 0 To lines.Length - 1
                ' A line with no "=" or with more than one "=" does not split into exactly two
                ' parts and is skipped. For example, "pickup_words = a=b" yields three parts, so
                ' that pickup text is not restored.
                Dim strs() As String = lines(z).Split("=")
                If strs.Length = 2 Then
                    ' Both key and value go through trim8, so "NGwordAddDay = 3" (spaced, as
                    ' FormClosing writes it) and "doEscape=1" (unspaced) both match. Unknown keys
                    ' are ignored.
                    Select Case trim8(strs(0))
                        Case "pickup_words" : TextBoxPickup.Text = trim8(strs(1))
                        ' Val reads only the leading number, so "3日" gives 3 and "abc" gives 0.
                        ' The combo box shows the parsed number, not the raw text.
                        Case "NGwordAddDay" : NGwordAddDay = Val(strs(1)) : ComboBoxNGdateAdd.Text = NGwordAddDay.ToString
                        Case "OKwordAddDay" : OKwordAddDay = Val(strs(1)) : ComboBoxOKdateAdd.Text = OKwordAddDay.ToString
                        Case "doEscape"
                            ' Only a value of exactly 1 ticks the box. Any other value, such as 2
                            ' or a blank that Val turns into 0, unticks it, but the field still
                            ' holds that number and is saved back as it is.
                            doEscape = Val(strs(1))
                            If doEscape = 1 Then
                                CheckBoxEscape.Checked = True
                            Else
                                CheckBoxEscape.Checked = False
                            End If
                        Case "doDoubleNoReserve"
                            doDoubleNoReserve = Val(strs(1))
                            If doDoubleNoReserve = 1 Then
                                CheckBoxDoDoubleNoReserve.Checked = True
                            Else
                                CheckBoxDoDoubleNoReserve.Checked = False
                            End If
                        Case "CMD_sendmail"
                            CMD_sendmail = Val(strs(1))
                            If CMD_sendmail = 1 Then
                                CheckBoxCmdSendMail.Checked = True
                            Else
                                CheckBoxCmdSendMail.Checked = False
                            End If
                        Case "TvRock_keyword_reserve_check"
                            TvRock_keyword_reserve_check = Val(strs(1))
                            If TvRock_keyword_reserve_check = 1 Then
                                CheckBoxKeywordCheck.Checked = True
                            Else
                                CheckBoxKeywordCheck.Checked = False
                            End If


                        Case "doNoReserveWithinMinChk"
                            doNoReserveWithinMinChk = Val(strs(1))
                            If doNoReserveWithinMinChk = 1 Then
                                CheckBoxRemoveMin.Checked = True
                            Else
                                CheckBoxRemoveMin.Checked = False
                            End If
                        Case "doNoReserveWithinMinVal"
                            ' The trimmed text is assigned to doNoReserveWithinMinVal directly,
                            ' not through Val, and the text box shows it again through ToString.
                            doNoReserveWithinMinVal = trim8(strs(1)) : TextBoxRemoveMin.Text = doNoReserveWithinMinVal.ToString

                    End Select
                End If
            Next z
            '---------------------------------------
        End If
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order: F_set_ppath4program first, then the movie-rating stop flag and
    ''' save, then settings, word lists, chapters, the main log and the modify log.
    ''' </summary>
    Private Sub Form1_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        Call F_set_ppath4program()
        '---------------------------------------------------------------
        stop_movie_rating_search = 1
        Call save_movie_ratings()

        ' form_status.txt is rewritten only when start_ok is 1, so a session that never reached
        ' that state leaves the previous file untouched.
        If start_ok = 1 Then
            Dim txt As String = ""
            ' pickup_words comes from the field, not from TextBoxPickup, so this saves whatever
            ' value the field holds at close.
            txt = txt & "pickup_words = " & Trim(pickup_words) & vbCrLf
            txt = txt & "NGwordAddDay = " & NGwordAddDay.ToString() & vbCrLf
            txt = txt & "OKwordAddDay = " & OKwordAddDay.ToString() & vbCrLf
            txt = txt & "doEscape=" & doEscape.ToString() & vbCrLf
            txt = txt & "doDoubleNoReserve=" & doDoubleNoReserve.ToString() & vbCrLf
            txt = txt & "CMD_sendmail=" & CMD_sendmail.ToString() & vbCrLf
            txt = txt & "TvRock_keyword_reserve_check=" & TvRock_keyword_reserve_check.ToString() & vbCrLf
            txt = txt & "doNoReserveWithinMinChk=" & doNoReserveWithinMinChk.ToString() & vbCrLf
            txt = txt & "doNoReserveWithinMinVal=" & doNoReserveWithinMinVal.ToString() & vbCrLf

            Call str2file("form_status.txt", txt, "shift_jis")
        End If
        ' In interactive mode the grid contents are first copied into the word lists. In
        ' -invisible mode the grids are skipped, and the lists are written as they are held in
        ' memory.
        If do_cmd = 0 Then
            Call set_NGword_list_from_Grid()
            Call set_OKword_list_from_Grid()
        End If
        ' Word files are written when start_ok is 1 or do_cmd is 1. F_check_cmd sets both in
        ' command mode, so an -invisible run always writes them.
        If (start_ok = 1) Or (do_cmd = 1) Then
            '-----------------------------------------------------------
            'NGワードOKワードファイルの保存
            Call write_OKword()
            Call write_NGword()
            '-----------------------------------------------------------
        End If
        ' edit_chapters and the two log writes run on every close, whatever the values of start_ok
        ' and do_cmd.
        Call edit_chapters()
        Call str2file(AppName & ".log", log1, "shift_jis")


        Call write_modify_log()
    End Sub
    ''' <summary>
    ''' Each log_toNoReserve entry becomes one tab-separated line of eleven fields. byDouble = 1 is
    ''' labelled 同一予約 and any other value NGワード.
    ''' </summary>
    Private Sub write_modify_log()
        '修正記録を保存する
        Dim txt As String = ""
        Dim i As Integer
        Dim line As String
        If IsNothing(log_toNoReserve) = False Then
            For i = 0 To log_toNoReserve.Length - 1
                line = ""
                line = line & log_toNoReserve(i).nowdate_str & vbTab
                Select Case log_toNoReserve(i).byDouble
                    Case 1 : line = line & "同一予約" & vbTab
                    Case Else : line = line & "NGワード" & vbTab
                End Select
                line = line & log_toNoReserve(i).NGword & vbTab
                line = line & log_toNoReserve(i).NGstation & vbTab
                line = line & log_toNoReserve(i).NGhour & vbTab
                line = line & log_toNoReserve(i).modify_str & vbTab
                line = line & log_toNoReserve(i).startdate_str & vbTab
                line = line & log_toNoReserve(i).station & vbTab
                line = line & log_toNoReserve(i).title & vbTab
                line = line & log_toNoReserve(i).indexofstr & vbTab
                line = line & log_toNoReserve(i).isNew
                line = line & vbCrLf
                txt = line & txt
            Next i
        End If
        '-----------------------------------------------------------------------------
        If txt.Length > 100000 Then
            txt = txt.Substring(0, 100000)
            Dim g As Integer = txt.LastIndexOf(vbCrLf)
            If g > 0 Then
                txt = txt.Substring(0, g).Trim & vbCrLf
            End If
        End If
        ' modify_file is the path set by the log_file or modify_file key in read_ini.
        Call str2file(modify_file, txt, "shift_jis")
        '------------------------------------------------------------------------------
    End Sub
    ''' <summary>
    ''' Arguments that start with "-" are switches. Only the first plain argument after a switch is
    ''' appended to that switch's cmd2 value, because cmd_num drops back to 0 after it. Other plain
    ''' arguments collect in cmd_temp. For example, "-invisible a b" gives cmd(0) "-invisible",
    ''' cmd2(0) " a" and cmd_temp " b".
    ''' </summary>
    Private Sub F_check_cmd()
        'コマンドラインをチェック
        Dim cmd() As String = Nothing
        Dim cmd2() As String = Nothing
        Dim cmd_temp As String = ""                                                        'コマンドライン
        Dim z As Integer, cmd_max As Integer
        Dim cmd_num As Integer = 0                                                              'コマンドラインの数
        For Each inputCommand As String In My.Application.CommandLineArgs
            ' The appended space stops Substring(0, 1) from failing on an empty argument.
            If (inputCommand & " ").Substring(0, 1) = "-" Then                         '先頭に-がある場合は　コントロールとして扱う
                cmd_num = 1
                ' The arrays grow by one element per switch, and cmd_max serves both as the count
                ' and as the next free index.
                ReDim Preserve cmd(cmd_max)
                ReDim Preserve cmd2(cmd_max)
                cmd(cmd_max) = trim8(inputCommand)

                cmd2(cmd_max) = ""

                cmd_max = cmd_max + 1
            Else
                If cmd_num = 0 Then
                    cmd_temp = cmd_temp & " " & trim8(inputCommand)
                Else
                    Try
                        If cmd_max > 0 Then cmd2(cmd_max - 1) = cmd2(cmd_max - 1) & " " & trim8(inputCommand)
                    Catch ex As Exception

                    End Try
                End If
                cmd_num = 0
            End If
        Next
        If cmd_max > 0 Then
            For z = 0 To cmd_max - 1
                ' Switches are lowercased before the comparison, so "-INVISIBLE" also sets do_cmd.
                ' The cmd2 values are trimmed but not read here.
                cmd(z) = trim8(cmd(z)).ToLower
                cmd2(z) = trim8(cmd2(z))
                Select Case cmd(z)
                    Case "-invisible" : do_cmd = 1 'バックグラウンドで動かす
                End Select
            Next z
        End If
        ' Forcing start_ok to 1 makes the FormClosing handler save form_status.txt. Me.Close then
        ' runs that handler right after check_TvRock_program(1) ends.
        If do_cmd = 1 Then
            start_ok = 1
            Call check_TvRock_program(1)
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' stats counts each occurrence of TvRock_list_URL, NGword_file, OKword_file, Run_App,
    ''' Run_App_ex and VideoPath, so a key that appears twice is counted twice. The other keys only
    ''' set fields.
    ''' </summary>
    Public Function read_ini() As Integer
        'iniファイルを読み込む
        If file_exist(AppName & ".ini") <= 0 Then '初めてこのプログラムを起動した場合
            If file_exist(AppName & "_default.ini") = 1 Then 'デフォルトがある場合
                Try
                    My.Computer.FileSystem.CopyFile(AppName & "_default.ini", AppName & ".ini")
                    MsgBox(AppName & ".iniを作成しました" & vbCrLf & AppName & ".iniを編集し設定を行ってください")
                    Application.Exit()
                Catch ex As Exception
                    MsgBox("【エラー】iniのコピーに失敗しました。" & ex.Message)
                    Application.Exit()
                End Try
            Else
                MsgBox("【エラー】" & AppName & ".iniが見つかりません")
                Application.Exit()
            End If
        End If
        Dim stats As Integer = 0
        Dim data() As String = Nothing
        ' If AppName.ini is absent, TvRockList.ini is read instead. If neither file exists, data
        ' stays Nothing and 0 is returned.
        If file_exist(AppName & ".ini") = 1 Then
            data = file2line(AppName & ".ini", "shift_jis")
        ElseIf file_exist("TvRockList.ini") = 1 Then
            data = file2line("TvRockList.ini", "shift_jis")
        End If
        Dim z As Integer, z2 As Integer
        Try
            If data Is Nothing = False AndAlso data.Length > 0 Then
                For z = 0 To data.Length - 1
                    data(z) = trim8(data(z))
                    ' Everything from the first ";" onward is dropped as a comment, inside values
                    ' too: "VideoPath = D:\a;b" keeps only "D:\a".
                    If data(z).IndexOf(";") >= 0 Then data(z) = data(z).Substring(0, data(z).IndexOf(";"))
                    Dim datas() As String = data(z).Split("=")
                    If datas Is Nothing = False AndAlso datas.Length > 1 Then
                        If datas.Length >= 3 Then
                            Dim i As Integer = data(z).IndexOf("=")
                            Try
                                datas(1) = data(z).Substring(i + 1)
                            Catch ex As Exception
                                datas(1) = ""
                            End Try
                        End If
                        For z2 = 0 To datas.Length - 1
                            datas(z2) = trim8(datas(z2))
                        Next z2
                        ' Keys must match exactly after trimming. Unknown keys are ignored, and a
                        ' later duplicate overwrites an earlier one.
                        Select Case datas(0)
                            Case "debug_mode" : debug_mode = Val(datas(1).Trim)
                            Case "TvRock_list_URL" : TvRock_list_URL = datas(1) : stats = stats + 1
                            Case "NGword_file" : NGword_file = datas(1) : stats = stats + 1
                            Case "OKword_file" : OKword_file = datas(1) : stats = stats + 1
                            Case "Run_App" : Run_App = datas(1) : stats = stats + 1
                            Case "Run_App_ex" : Run_App_ex = datas(1) : stats = stats + 1
                            Case "VideoPath" : VideoPath = datas(1) : stats = stats + 1
                            Case "mail_username" : mail_username = datas(1) : log1write("mail_username=" & mail_username, 0)
                            ' A value longer than five characters that begins with "-_!_-" is
                            ' passed through cd1. Any other value is stored as written, and only
                            ' the fact that it was set is logged.
                            Case "mail_password"
                                If datas(1).Length > 5 Then
                                    If datas(1).Substring(0, 5) = "-_!_-" Then
                                        mail_password = cd1(datas(1))
                                    Else
                                        mail_password = datas(1)
                                    End If
                                Else
                                    mail_password = datas(1)
                                End If
                                If mail_password.Length > 0 Then log1write("mail_passwordを設定しました", 0)
                            Case "mail_smtpHost" : mail_smtpHost = datas(1) : If mail_smtpHost.Length > 0 Then log1write("mail_smtpHost=" & mail_smtpHost, 0)
                            Case "mail_smtpPort" : mail_smtpPort = Val(datas(1)) : If mail_smtpPort > 0 Then log1write("mail_smtpPort=" & mail_smtpPort.ToString, 0)
                            Case "mail_sendTo" : mail_sendTo = datas(1) : If mail_sendTo.Length > 0 Then log1write("mail_sendTo=" & mail_sendTo, 0)
                            Case "mail_sendFrom" : mail_sendFrom = datas(1) : If mail_sendFrom.Length > 0 Then log1write("mail_sendFrom=" & mail_sendFrom, 0)
                            Case "mail_sendFrom_name" : mail_sendFrom_name = datas(1) : If mail_sendFrom_name.Length > 0 Then log1write("mail_sendFrom_name=" & mail_sendFrom_name, 0)
                            Case "ForeColor_Default" : ForeColor_Default = datas(1)
                            Case "BackColor_Default" : BackColor_Default = datas(1)
                            Case "BackColor_NoReserve" : BackColor_NoReserve = datas(1)
                            Case "BackColor_Recording" : BackColor_Recording = datas(1)
                            Case "ForeColor_Double" : ForeColor_Double = datas(1)
                            Case "BackColor_Double" : BackColor_Double = datas(1)
                            Case "ForeColor_CheckInNoReserve" : ForeColor_CheckInNoReserve = datas(1)
                            Case "Forecolor_NoReserve_by_NGword" : Forecolor_NoReserve_by_NGword = datas(1)
                            Case "BackColor_modifyed" : BackColor_modifyed = datas(1)
                            ' Some cases accept two key names, so either spelling fills the same
                            ' field.
                            Case "log_file", "modify_file" : modify_file = datas(1)
                            Case "TvRock_wait" : TvRock_wait = Val(datas(1))
                            ' Only a value of 1 has an effect here. It sets the field and ticks
                            ' the box, while 0 leaves the current setting as it is.
                            Case "CMD_sendmail" : If Val(datas(1)) = 1 Then CMD_sendmail = Val(datas(1)) : CheckBoxCmdSendMail.Checked = True
                            Case "CMD_log_filepath" : CMD_log_filepath = datas(1)
                            Case "TVRV_TVMAID_URL", "TVMAID_URL" : TVRV_TVMAID_URL = datas(1)
                            Case "BonDriver_path", "BonDriver_folder" : BonDriver_path = datas(1)
                            ' The EDCB URL is kept only when file_exist finds CtrlCmdCLI.dll.
                            ' Otherwise the key is ignored.
                            Case "TVRV_EDCB_URL", "EDCB_URL" : If file_exist("CtrlCmdCLI.dll") = 1 Then TVRV_EDCB_URL = datas(1)
                            Case "TvRock_keyword_reserve_check_channels" : TvRock_keyword_reserve_check_channels = set_string_array(datas(1)) : log1write("◆自動検索予約抜けチェック対象チャンネル" & vbCrLf & datas(1), 0)
                            Case "TvRock_video_folder", "video_folder" : TvRock_video_folder = datas(1) : log1write("TvRock_video_folder=" & datas(1), 0)
                            Case "NoMail_tuner_name" : NoMail_tuner_name = set_string_array(datas(1)) : log1write("NoMail_tuner_name=" & datas(1), 0)
                            Case "research_movie_rating" : research_movie_rating = Val(datas(1)) : log1write("research_movie_rating=" & datas(1), 0)
                            Case "movie_rating_URL" : movie_rating_URL = datas(1) : log1write("movie_rating_URL=" & datas(1), 0)
                        End Select
                    End If
                Next z
            End If
        Catch ex As Exception
            log1write("ini読み込み中にエラーが発生しました。" & ex.Message, 0)
        End Try
        Return stats
    End Function
End Class
