' Runs the main window's startup. Load checks for CtrlCmdCLI.dll, reads the ini and the log of
' disabled reservations, and handles the command line. If the form is still open, it then sizes
' the window and sets up the three grids. Shown starts an optional external program, backs up and
' loads the NG and OK word lists, fills all three grids, and can check TvRock keywords for
' disabled reservations. Timer1 and start_ok are switched on only at the very end, after every
' list is in place. The keyword check reads TvRock's keyword page and matches each enabled keyword
' against reserve_list and the files in the video folder.
Imports System.IO

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    Dim show_grid_reserve_doing As Integer = 0
    Dim LabelKeyword_keyword As String = ""
    Dim LabelKeyword_limit_utime As Integer = 0
    Dim LabelKeyword_x As Integer = 0
    Dim LabelKeyword_y As Integer = 0
    Dim last_utime As Integer = 0

    Dim last_min As Integer = Now.Minute
    Dim timer_grid_refreshed As Integer = 1
    Dim reserveOnOff_doing As Integer = 0
    Dim WebBrowser_doing As Integer = 0
    Dim NGword_refreshing As Integer = 0

    Dim NGword_s0 As String = ""
    Dim NGword_s1 As String = ""
    Dim NGword_s2 As String = ""
    Dim NGword_s3 As String = ""
    Dim NGword_s4 As String = ""
    Dim NGword_s5 As String = ""

    Dim NGword_sx As Integer = 0

    Dim OKword_refreshing As Integer = 0

    Dim OKword_s0 As String = ""
    Dim OKword_s1 As Integer = 0
    Dim OKword_sx As Integer = 0

    Public rireki() As String
    Public rireki_listmax As Integer = 20

    Dim OKSearch_str As String = ""
    ''' <summary>
    ''' The row and column of each search start at -1, which is not a valid grid index.
    ''' </summary>
    Dim OKSearch_row As Integer = - 1
    Dim OKSearch_col As Integer = - 1
    Dim NGSearch_str As String = ""
    Dim NGSearch_row As Integer = - 1
    Dim NGSearch_col As Integer = - 1
    Dim TitleSearch_str As String = ""
    Dim TitleSearch_row As Integer = - 1
    Dim TitleSearch_col As Integer = - 1

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The program name and version are logged first, before any check can close the form.
        log1write(AppName & " " & version,0)

        F_set_ppath4program()
        ' A file_exist result of 0 or below counts as missing here, while the ini checks below
        ' accept only exactly 1.
        If file_exist("CtrlCmdCLI.dll")<= 0 Then
            MsgBox("CtrlCmdCLI.dllが存在しません。" & vbCrLf & "添付のCtrlCmdCLI.dllをプログラムフォルダにコピーしてください")
            Close()
        End If
        F_window_set()

        F_set_rireki(1)
        F_set_rireki(2)
        F_set_rireki(3)

        ' Both branches call read_ini with no argument, so read_ini itself decides which of these
        ' files it reads.
        If file_exist(AppName & ".ini") = 1 Or file_exist(AppName & "_default.ini") = 1 Then
            read_ini()
        ElseIf file_exist("TvRockList.ini") = 1 Then
            read_ini()
        Else
            log1write(AppName & ".iniが見つかりません",0)
            Close()
        End If
        ' The channel list is built only when the ini supplied a BonDriver path.
        If M_TVTest.BonDriver_path.Length > 0 Then
            M_TVTest.set_ch_list()
        End If
        read_modify_log()
        F_check_cmd()
        If IsDisposed Then Exit Sub ' closed above (first run, no ini, or command mode): nothing below is for it
        ' DoubleBuffered is a protected property of DataGridView, so it is set through reflection
        ' with the NonPublic and Instance flags. This lets the three grids redraw without flicker.
        Dim doubleBuffered As Reflection.PropertyInfo = GetType(DataGridView).GetProperty("DoubleBuffered", System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
        doubleBuffered.SetValue(DataGridViewOKword, True, Nothing)
        doubleBuffered.SetValue(DataGridViewNGword, True, Nothing)
        doubleBuffered.SetValue(DataGridViewReserve, True, Nothing)

        Me.StartPosition = FormStartPosition.Manual
        ' Width is capped at PrimaryWidth (1920). On a 2560-wide screen the window is 1920 wide at
        ' the top left, with the full working-area height.
        Dim w As Integer = Screen.PrimaryScreen.WorkingArea.Width
        ' A working area narrower than PrimaryWidth is used at its full width.
        If w > PrimaryWidth Then
            w = PrimaryWidth
        End If
        Me.DesktopLocation = New Drawing.Point(0, 0)
        Me.Size = New Size(w, Screen.PrimaryScreen.WorkingArea.Height)

        ' The font family is kept and only the size changes to 10. The NG and OK grids below copy
        ' this family.
        DataGridViewReserve.Font = New Font(DataGridViewReserve.Font.Name, 10)

        DataGridViewReserve.Columns(0).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridViewReserve.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridViewReserve.Columns(2).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridViewReserve.Columns(3).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridViewReserve.Columns(4).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridViewReserve.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridViewReserve.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridViewReserve.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridViewReserve.Columns(8).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridViewReserve.Columns(9).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        ' Columns 0 to 8 are read-only, and column 9 is only centred, so it stays editable.
        DataGridViewReserve.Columns(0).ReadOnly = True
        DataGridViewReserve.Columns(1).ReadOnly = True
        DataGridViewReserve.Columns(2).ReadOnly = True
        DataGridViewReserve.Columns(3).ReadOnly = True
        DataGridViewReserve.Columns(4).ReadOnly = True
        DataGridViewReserve.Columns(5).ReadOnly = True
        DataGridViewReserve.Columns(6).ReadOnly = True
        DataGridViewReserve.Columns(7).ReadOnly = True
        DataGridViewReserve.Columns(8).ReadOnly = True

        DataGridViewNGword.Columns(5).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridViewNGword.Columns(6).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        DataGridViewNGword.Columns(7).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

        ' In the NG grid only columns 6 and 7 are locked. The other columns can still be edited.
        DataGridViewNGword.Columns(6).ReadOnly = True
        DataGridViewNGword.Columns(7).ReadOnly = True

        DataGridViewNGword.Font = New Font(DataGridViewReserve.Font.Name, 10)

        DataGridViewOKword.Columns(1).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        DataGridViewOKword.Font = New Font(DataGridViewReserve.Font.Name, 10)

        ' The command-log button appears only when a log path is configured.
        If CMD_log_filepath.Length > 0 Then
            ButtonCmdLog.Visible = True
        End If

        ' The button is renamed only when there is no TvRock list URL. If both other URLs are set,
        ' the EDCB label wins because it is tested first.
        If TvRock_list_URL.Length <= 0 Then
            If TVRV_EDCB_URL.Length > 0 Then
                ButtonTvRockProgram.Text = "EDCB番組表"
            ElseIf TVRV_TVMAID_URL.Length > 0 Then
                ButtonTvRockProgram.Text = "Tvmaid番組表"
            End If
        End If

        ' Ratings are loaded from storage before the multi-fetch runs.
        If research_movie_rating = 1 Then
            load_movie_ratings()
            get_movie_ratings_multi()
        End If
    End Sub

    Private Sub Form1_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Shown

        ' Run_App is started with Run_App_ex as its arguments only when Run_App_ex is non-empty.
        If Run_App.Length > 0 Then
            If Run_App_ex.Length = 0 Then
                System.Diagnostics.Process.Start(Run_App)
            Else
                System.Diagnostics.Process.Start(Run_App, Run_App_ex)
            End If

        End If
        ' The backup runs before the lists are read, so it holds the files as they were at
        ' startup. Old backups are pruned right after.
        backup_NGandOK()
        Delete_Old_backup()
        read_NGword()
        show_grid_NGword()
        read_OKword()
        show_grid_OKword()
        ' The reserve grid is filled last, after both word lists are loaded and shown.
        show_grid_reserve()

        If debug_mode > 0 Then
            CheckBoxKeywordCheck.Visible = True
        End If

        If TvRock_keyword_reserve_check = 1 Then
            F_TvRock_keyword_reserve_check()
        End If

        ' The timer starts only after every grid is filled, and start_ok is set last.
        Timer1.Enabled = True
        start_ok = 1
    End Sub

    Private Sub F_TvRock_keyword_reserve_check()
        ' Video_fi stays Nothing when no folder is set or the listing fails. The recorded-file
        ' test below is then skipped, and a disabled reservation counts as covered only by an
        ' enabled one.
        Dim Video_fi() As String = Nothing

        If TvRock_video_folder.Length > 0 Then
            Try
                Video_fi = Directory.GetFiles(TvRock_video_folder, "*", SearchOption.TopDirectoryOnly)
            Catch e As Exception
                log1write("【エラー】" & TvRock_video_folder & "内ファイル一覧取得に失敗しました。" & e.Message, 0)
            End Try

        End If

        Dim msg As String = ""
        ' The keyword page address comes from the list URL by swapping "/list" for "/kwl", so
        ' ".../list" becomes ".../kwl". An empty URL, or one without "/list", gives -1 or 0 and
        ' skips the whole check.
        Dim TvRock_kwl_URL As String = TvRock_list_URL.Replace("/list", "/kwl")
        If TvRock_kwl_URL.IndexOf("/kwl") > 0 Then
            ' The page is decoded as Shift_JIS. A reply of 1000 characters or fewer is treated as
            ' having no keyword table.
            Dim html As String = get_html_by_webclient(TvRock_kwl_URL, "shift_jis", "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 5.1; Trident/4.0; .NET CLR 2.0.50727; .NET CLR 3.0.04506.30; .NET CLR 3.0.04506.648)")
            If html.Length > 1000 Then
                ' Parsing starts at the header cell. A page without it leaves tr_s at -1 or 0, so
                ' the loop never runs.
                Dim tr_s As Integer = html.IndexOf(">タイトル・詳細<", 0)
                If tr_s > 0 Then tr_s = html.IndexOf("</tr>", tr_s) ' the rows start after the header row's end
                Do While tr_s > 0
                    ' Each pass takes the next <tr> row after tr_s. At the bottom of the loop,
                    ' tr_s moves to the next "</tr>", and the loop ends when none remains.
                    Dim tr_str As String = Instr_pickup(html, "<tr>", "</tr>", tr_s, Int32.MaxValue)
                    ' Only rows marked ○, which are enabled keywords, are checked.
                    If tr_str.IndexOf(">○<") > 0 Then
                        Dim title As String = Instr_pickup(tr_str, "<b>", "</", 0, Int32.MaxValue)
                        ' Alternatives written with "|" become " or ", so "A|B" becomes "A or B".
                        ' Such keywords are then skipped by the test below, since one title cannot
                        ' contain them literally.
                        title = title.Replace("|", " or ").Replace("  ", " ").Trim
                        If title.Length > 0 AndAlso title.IndexOf(" or ") < 0 AndAlso reserve_list IsNot Nothing Then
                            For r As Integer = 0 To reserve_list.Length - 1
                                ' A reservation is reported when it is disabled (×) and its title
                                ' contains the keyword.
                                If reserve_list(r)._enable = "×" AndAlso reserve_list(r)._title.IndexOf(title) >= 0 Then
                                    Dim covered_flag As Integer = 0
                                    ' It counts as covered if any enabled reservation has exactly
                                    ' the same title.
                                    For d As Integer = 0 To reserve_list.Length - 1
                                        If reserve_list(d)._title = reserve_list(r)._title And reserve_list(d)._enable = "○" Then
                                            covered_flag = 1
                                            Exit For
                                        End If
                                    Next
                                    If covered_flag = 0 And Video_fi IsNot Nothing Then
                                        For f As Integer = 0 To Video_fi.Length - 1
                                            ' A file counts as a recording when its path contains
                                            ' the title followed by "." or " (", as in "Title.ts"
                                            ' or "Title (1).ts".
                                            If Video_fi(f).IndexOf(reserve_list(r)._title & ".") >= 0 Or Video_fi(f).IndexOf(reserve_list(r)._title & " (") >= 0 Then
                                                '録画してる
                                                covered_flag = 1
                                                Exit For
                                            End If
                                        Next
                                    End If
                                    If covered_flag = 0 Then
                                        ' Each entry is one line: the reservation number, the
                                        ' start time as M/dd H:mm, the channel in 【】, then the
                                        ' title.
                                        Dim msg_add As String = reserve_list(r)._num & " - " & unix2time(reserve_list(r).startt).ToString("M/dd H:mm") &
                                            " 【" & reserve_list(r)._channel & "】 " & reserve_list(r)._title & vbCrLf
                                        ' With a channel filter set, only reservations whose
                                        ' channel contains one of its entries are reported.
                                        ' Nothing means every channel is reported.
                                        If TvRock_keyword_reserve_check_channels IsNot Nothing Then
                                            Dim ch_ok As Integer = 0
                                            For c2 As Integer = 0 To TvRock_keyword_reserve_check_channels.Length - 1
                                                If reserve_list(r)._channel.IndexOf(TvRock_keyword_reserve_check_channels(c2)) >= 0 Then
                                                    ch_ok = 1
                                                    Exit For
                                                End If
                                            Next
                                            If ch_ok = 1 Then
                                                msg &= msg_add
                                            End If
                                        Else
                                            msg &= msg_add
                                        End If
                                    End If
                                End If
                            Next

                        End If
                    End If
                    tr_s = html.IndexOf("</tr>", tr_s + 1)
                Loop
            End If

        End If

        ' Every uncovered reservation is gathered into one message, which is logged and shown
        ' once.
        If msg.Length > 0 Then
            msg &= "の予約が無効になっています"
            log1write("◆" & vbCrLf & msg, 0)
            MsgBox(msg)
        End If

    End Sub

    Private Sub read_modify_log()
        ' modify_file is read as Shift_JIS lines. Nothing means there is nothing to load, and then
        ' no count is logged either.
        Dim s() As String = file2line(modify_file, "shift_jis")
        If s IsNot Nothing Then
            Dim c As Integer = 0
            ' The file lists the newest entry first. It is read from the bottom up, so the
            ' array holds the oldest first, as write_modify_log expects.
            For i As Integer = s.Length - 1 To 0 Step -1
                Try
                    Dim sp() As String = Split(s(i), vbTab)
                    ' Lines with fewer than 11 tab fields are skipped silently and reading goes
                    ' on. Fields 0 to 10 map in order onto the entry's members.
                    If sp.Length >= 11 Then
                        ' The array grows by one per accepted line, so its length always equals c.
                        ReDim Preserve log_toNoReserve(c)
                        log_toNoReserve(c).nowdate_str = sp(0)
                        ' A type label other than these two leaves byDouble at whatever the new
                        ' element holds.
                        Select Case sp(1)
                            Case "NGワード"
                                log_toNoReserve(c).byDouble = 0
                            Case "同一予約"
                                log_toNoReserve(c).byDouble = 1
                        End Select
                        log_toNoReserve(c).NGword = sp(2)
                        log_toNoReserve(c).NGstation = sp(3)
                        log_toNoReserve(c).NGhour = sp(4)
                        log_toNoReserve(c).modify_str = sp(5)
                        log_toNoReserve(c).startdate_str = sp(6)
                        log_toNoReserve(c).station = sp(7)
                        log_toNoReserve(c).title = sp(8)
                        log_toNoReserve(c).indexofstr = sp(9)
                        ' Val turns text that is not numeric into 0, so isNew becomes 0 instead of
                        ' raising an error.
                        log_toNoReserve(c).isNew = CInt(Val(sp(10)))
                        c += 1
                    End If
                Catch ex As Exception
                    ' One bad line stops reading the lines above it. Entries already read are
                    ' kept and counted.
                    Exit For
                End Try
            Next
            ' The logged count is the number of entries actually loaded, including those read
            ' before an early stop.
            log1write(modify_file & "から予約無効化履歴" & c.ToString & "件を読み込みました",0)
        End If
    End Sub

End Class
