' Handles clicks on the reservation grid, toggles reservations on the "TvRock", "Tvmaid" and
' "EDCB" backends, and builds query strings from a keyword-edit form. A left click on column 1
' goes to change_reserve. For "TvRock" rows, change_reserve passes the work to
' change_reserve_TvRock, which sends the request, then uses check_incorrect_rows_TvRock to compare
' the reply against the expected list and repair rows that do not match. Column 7 shows a keyword
' popup fetched over HTTP. A right click on column 10 opens a menu that feeds search_title_by_NET.
' reserve_list, the reserveOnOff_doing flag and the NGword_s* and LabelKeyword_* fields are shared
' across these methods.
Imports System.Threading
Imports System.Web
Imports System.Text.RegularExpressions

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Turns a braced, comma-separated list into an array, passing each piece through trim8. For
    ''' example, "{a,b}" loses its braces and splits into "a" and "b". When nothing is left after
    ''' the braces are removed and trim8 runs, the result is Nothing, not an empty array, so callers
    ''' must check for Nothing.
    ''' </summary>
    Private Function set_string_array(ByVal s As String) As String()
        Dim ss() As String = Nothing
        s = trim8(s.Replace("{", "").Replace("}", ""))

        If s.Length > 0 Then
            ss = s.Split(",")
            For i = 0 To ss.Length - 1
                ss(i) = trim8(ss(i))
            Next
        End If
        Return ss
    End Function

    Private Sub TextBoxPickup_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxPickup.TextChanged
        ' Keeps pickup_words in step with the text box on every edit, with surrounding whitespace
        ' removed.
        pickup_words = TextBoxPickup.Text.Trim
    End Sub

    ''' <summary>
    ''' Only a left click on a data row (RowIndex &gt;= 0) or a right click on column 10 does
    ''' anything; header clicks give RowIndex -1 and are ignored.
    ''' </summary>
    Private Sub DataGridViewReserve_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DataGridViewReserve.CellMouseClick
        Dim i As Integer = e.RowIndex
        Dim col As Integer = e.ColumnIndex

        If e.Button = Windows.Forms.MouseButtons.Left Then
            If i >= 0 Then
                If col = 1 Then
                    ' Before the toggle, looks up the key yid & "_" & startt in log_toNoReserve
                    ' and clears indexofstr on the matching entry, if one is found.
                    If log_toNoReserve IsNot Nothing Then
                        Dim p As Integer = Array.IndexOf(log_toNoReserve, (reserve_list(i).yid & "_" & reserve_list(i).startt.ToString))
                        If p >= 0 Then
                            log_toNoReserve(p).indexofstr = ""
                        End If
                    End If
                    change_reserve(i, 0)
                ElseIf col = 7 Then '7=番組内容
                    If reserve_list(i)._app = "TvRock" Then
                        ' The keyword fetch only runs when the row has a search link and
                        ' WebBrowser_doing is 0.
                        If reserve_list(i).kensaku_link.Length > 0 And WebBrowser_doing = 0 Then
                            Dim kword As String

                            Dim url As String = TvRock_list_URL
                            Dim j As Integer = TvRock_list_URL.IndexOf("://")
                            If j > 0 Then
                                j = (TvRock_list_URL & " ").IndexOf("/", j + 3)
                                If j > 0 Then
                                    j = (TvRock_list_URL & " ").IndexOf("/", j + 1)
                                    If j > 0 Then
                                        url = TvRock_list_URL.Substring(0, j) & "/"
                                    End If
                                End If
                            End If
                            Dim txt As String = get_html_by_webclient(url & reserve_list(i).kensaku_link, "shift_jis", "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 5.1; Trident/4.0; .NET CLR 2.0.50727; .NET CLR 3.0.04506.30; .NET CLR 3.0.04506.648)")
                            kword = Instr_pickup(txt, "タイトルキーワード</td>", "</td>", 0, Integer.MaxValue)
                            kword = Regex.Replace(kword, "<.*?>", "")

                            Dim kword2 As String = Instr_pickup(txt, "詳細キーワード</td>", "</td>", 0, Integer.MaxValue)
                            kword2 = Regex.Replace(kword2, "<.*?>", "")

                            ' When the title keyword and the detail keyword are the same, it is
                            ' shown once; when they differ, both are shown on two lines.
                            If kword <> kword2 Then
                                kword = kword & vbCrLf & kword2
                            End If

                            LabelKeyword_keyword = kword
                            LabelKeyword_x = Windows.Forms.Cursor.Position.X
                            LabelKeyword_y = Windows.Forms.Cursor.Position.Y
                            ' LabelKeyword_limit_utime is set 5 seconds ahead in unix time, for
                            ' whatever code hides the popup later.
                            LabelKeyword_limit_utime = time2unix(Now) + 5

                            LabelKeyword.Text = kword
                            LabelKeyword.Visible = True

                            ' Moving CurrentCell to the clicked cell keeps the grid selection on
                            ' the row whose keyword is shown.
                            DataGridViewReserve.CurrentCell = DataGridViewReserve(col, i)

                            Threading.Thread.Sleep(100) 'webで取得するため0.1秒待機が必要
                        End If
                    ElseIf reserve_list(i)._app = "Tvmaid" Then
                        ' Runs only for rows created by an auto-reserve entry, meaning
                        ' _n_tvmaid_auto parses to a positive number.
                        If Val(reserve_list(i)._n_tvmaid_auto) > 0 Then
                            Dim txt As String
                            Dim kword As String

                            Dim url As String = Tvmaid_base_url()
                            Dim tablename As String = "auto_record"
                            If TVRV_TVMAID_URL.ToLower.IndexOf("maya") >= 0 Then
                                tablename = "auto_reserve"
                            End If
                            url = url & "/webapi/GetTable?sql="
                            ' The id is truncated to a whole number before it goes into the SQL
                            ' text. For example, "12.7" becomes WHERE id=12.
                            url = url & "SELECT id,name from " & tablename & " WHERE id=" & CLng(Fix(Val(reserve_list(i)._n_tvmaid_auto))).ToString
                            txt = get_html_by_webclient(url, "UTF-8", "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 5.1; Trident/4.0; .NET CLR 2.0.50727; .NET CLR 3.0.04506.30; .NET CLR 3.0.04506.648)")
                            kword = ""

                            Dim ss() As String = txt.Split(",")
                            ' The name is taken from the third comma field of the reply, and only
                            ' if that field contains "]]" after its first character. A field such
                            ' as "abc"]] has its trailing brackets, then its quotes, stripped to
                            ' give abc. If nothing is found, no popup is shown.
                            If ss.Length >= 3 AndAlso ss(2).IndexOf("]]") > 0 Then
                                kword = ss(2).TrimEnd("]").Trim(Chr(34)).Trim 'Chr(34)="
                            End If
                            If kword.Length > 0 Then
                                LabelKeyword_keyword = kword
                                LabelKeyword_x = Windows.Forms.Cursor.Position.X
                                LabelKeyword_y = Windows.Forms.Cursor.Position.Y
                                LabelKeyword_limit_utime = time2unix(Now) + 5
                                LabelKeyword.Text = kword
                                LabelKeyword.Visible = True
                            End If
                            DataGridViewReserve.CurrentCell = DataGridViewReserve(col, i)
                        End If
                    End If
                ElseIf col = 0 OrElse col = 8 Then
                    ' NoReserveByNGword must split on "_-_" into at least three parts. For
                    ' example, "a_-_b_-_c" sets NGword_s0=a, NGword_s1=b and NGword_s3=c. With
                    ' fewer parts the handler exits and leaves the fields as they are.
                    If reserve_list(i).NoReserveByNGword.Length > 0 Then
                        Dim ss() As String = Split(reserve_list(i).NoReserveByNGword, "_-_")
                        If ss.Length < 3 Then Exit Sub
                        NGword_s0 = ss(0)
                        NGword_s1 = ss(1)
                        NGword_s3 = ss(2)
                    End If
                End If

            End If

        Else
            If e.Button = System.Windows.Forms.MouseButtons.Right Then  '右クリック
                ' The right-click menu is rebuilt on every click. The cell text is stored as the
                ' item's Tag so that search_title_by_NET can read it.
                If research_movie_rating = 1 And i >= 0 And col = 10 Then '映画評価
                    Dim s As String = DataGridViewReserve.Rows(i).Cells(10).Value.ToString
                    ContextMenuStrip1.Items.Clear()
                    ContextMenuStrip1.Items.Add("番組名をGoogle検索", Nothing, AddressOf search_title_by_NET)
                    ContextMenuStrip1_set_tag("番組名をGoogle検索", s)

                    ' The menu is shown first and then moved to the mouse position, so it ends up
                    ' at the cursor whatever default position Show used.
                    ContextMenuStrip1.Show()
                    Dim mp As Point = System.Windows.Forms.Control.MousePosition
                    ContextMenuStrip1.Top = mp.Y
                    ContextMenuStrip1.Left = mp.X
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Searches the items from last to first and sets Tag on the first one whose Text matches name.
    ''' If no item matches, nothing changes.
    ''' </summary>
    Private Sub ContextMenuStrip1_set_tag(ByVal name As String, ByVal tag As String)

        If ContextMenuStrip1.Items IsNot Nothing Then
            For i = ContextMenuStrip1.Items.Count - 1 To 0 Step -1
                If ContextMenuStrip1.Items(i).Text = name Then
                    ContextMenuStrip1.Items(i).Tag = tag
                    Exit Sub
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Reads the cell text from the clicked item's Tag and proposes a search phrase for an editable
    ''' Google query.
    ''' </summary>
    Private Sub search_title_by_NET(sender As Object, e As EventArgs)
        Dim tag As String = CStr(DirectCast(sender, ToolStripMenuItem).Tag) '映画題名が入る

        Dim content As Integer = 0
        ' A leading "[content]" sets mode 1, which leaves the suggested title empty. A leading
        ' "[station]" sets mode 2, which suggests the station text itself. If the tag has neither
        ' prefix, mode 0 extracts a movie title.
        If tag.IndexOf("[content]") = 0 Then
            content = 1
            tag = tag.Replace("[content]", "")
        End If
        If tag.IndexOf("[station]") = 0 Then
            content = 2
            tag = tag.Replace("[station]", "")
        End If

        Dim utoutf As Integer = 0
        ' utoutf becomes 1 only when the tag contains ":" after its first character; it is then
        ' passed to pickup_movie_title.
        If tag.IndexOf(":") > 0 Then utoutf = 1
        Dim title As String = ""

        If content = 0 Then
            title = pickup_movie_title(tag, utoutf) 'tag = "映画題名"のまま
            title = title.Split(" ")(0)  '最初のスペースより前。過去 スペース以降を取るとおかしなことになった
        ElseIf content = 2 Then
            title = tag  'tag = "[station]放送局"と[station]が付く
        End If

        Dim param As String = InputBox(tag, "Google検索", title)

        ' InputBox returns an empty string on Cancel, so nothing is opened. Otherwise the text is
        ' URL-encoded and opened through open_by_shell.
        If param.Length > 0 Then
            param = "?q=" & HttpUtility.UrlEncode(param)
            open_by_shell("https://www.google.com/search" & param)
        End If
    End Sub

    ''' <summary>
    ''' Fetches a keyword-edit page and rebuilds its first form as a query string: the fixed editkw
    ''' prefix, then name=value pairs joined by "&amp;". If the page has no form, it returns an
    ''' empty string.
    ''' </summary>
    Private Function get_TvRock_kwl_para(ByVal url As String) As String
        Dim rtn As String = ""

        Dim s As String = get_html_by_webclient(url, "shift_jis", "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 5.1; Trident/4.0; .NET CLR 2.0.50727; .NET CLR 3.0.04506.30; .NET CLR 3.0.04506.648)")
        s = Instr_pickup(s, "<form", "</form", 0, Integer.MaxValue)
        If s.Length > 0 Then
            rtn = "editkw=%81%40%83L%81%5B%83%8F%81%5B%83h%95%D2%8FW%81%40&"  '?editkw=　キーワード編集　&

            Dim j As Integer = s.IndexOf("<input", 0)
            Dim k As Integer = s.IndexOf(">", j + 1)
            Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")
            Do While j > 0 And k > j
                Dim s1, s2, s3, s4 As String
                ' Each field is looked up only between this tag's "<input" and its closing ">".
                s1 = Instr_pickup(s, " type=" & Chr(34), Chr(34), j, k) 'Chr(34)="
                s2 = Instr_pickup(s, " name=" & Chr(34), Chr(34), j, k)
                s3 = Instr_pickup(s, " value=" & Chr(34), Chr(34), j, k)
                ' The text between " che" and "ked" is "c" exactly when the tag contains "
                ' checked", which is what the checkbox test relies on.
                s4 = Instr_pickup(s, " che", "ked", j, k)
                If s1 = "text" OrElse s1 = "hidden" Then
                    ' These four fields are URL-encoded in shift_jis with uppercase percent
                    ' digits. All other text and hidden values are copied unencoded.
                    If s2 = "cname" Or s2 = "ffrm" Or s2 = "title" Or s2 = "content" Then
                        rtn = rtn & s2 & "=" & convert_per_toUpper(System.Web.HttpUtility.UrlEncode(s3, enc)) & "&"
                    Else
                        rtn = rtn & s2 & "=" & s3 & "&"
                    End If

                ElseIf s1 = "checkbox" Then
                    ' Unchecked checkboxes are left out, the same way a browser leaves them out
                    ' when it submits a form.
                    If s4 = "c" Then 'checked
                        rtn = rtn & s2 & "=" & s3 & "&" 'TvRock キーワードのサービスコードスルー
                    End If
                End If
                ' k is searched from the next "<input", so the loop ends when no further input
                ' follows.
                j = s.IndexOf("<input", j + 1)
                k = s.IndexOf(">", j + 1)
            Loop

            'select
            Dim pos0, pos1 As Integer
            pos0 = 0
            pos0 = s.IndexOf("<select", 0)
            pos1 = s.IndexOf("</select", pos0 + 1)
            ' For each select block, every " selected" before its "</select" pairs the select's
            ' name with the nearest " value=" before it. A value is used only when it lies inside
            ' the same block.
            Do While pos0 > 0 And pos1 > pos0
                Dim sl As String
                sl = Instr_pickup(s, "name=" & Chr(34), Chr(34), pos0, pos1) 'Chr(34)="
                Dim pos2 As Integer = s.IndexOf(" selected", pos0)
                Do While pos2 > 0 And pos2 < pos1
                    Dim pos3 As Integer = s.LastIndexOf(" value=", pos2)
                    If pos3 > pos0 Then 'valueがないときは-1
                        Dim value As String
                        value = Instr_pickup(s, " value=" & Chr(34), Chr(34), pos3, Integer.MaxValue) 'Chr(34)="
                        rtn = rtn & sl & "=" & value & "&"
                    End If
                    pos2 = s.IndexOf(" selected", pos2 + 1)
                Loop
                pos0 = s.IndexOf("<select", pos0 + 1)
                pos1 = s.IndexOf("</select", pos0 + 1)
            Loop


            ' Removes the trailing "&" left by the last pair appended.
            rtn = rtn.TrimEnd("&")
        End If

        Return rtn
    End Function

    ''' <summary>
    ''' Uppercases the two hex digits after each "%", for example "%8e%7b" becomes "%8E%7B". An
    ''' escape is changed only when both characters are lowercase letters a-f or digits; anything
    ''' else stays as it is.
    ''' </summary>
    Private Function convert_per_toUpper(ByVal s As String) As String
        'System.Web.HttpUtility.UrlEncode(スマ*トランプ, 文字コード)で文字エンコードすると%8e%7b%ce?のように小文字になったり大文字になったりする
        'TvRockのサイトから「スマ*トランプ」を検索するとき文字エンコードして渡すがタイトルキーワードが詳細キーワードになってしまうため
        'そのため%大文字に正規化する
        s = s & "-"
        ' The "-" appended before this loop is removed afterwards, so the output length matches
        ' the input length.
        Dim pos As Integer = s.IndexOf("%")
        Do While pos >= 0
            If s.Length >= pos + 3 Then
                Dim p2s As String = s.Substring(pos + 1, 2)
                If Regex.IsMatch(p2s, "[0-9a-f][0-9a-f]") Then
                    s = s.Substring(0, pos + 1) & p2s.ToUpper & s.Substring(pos + 3)
                End If
            End If
            ' The search restarts after the current "%", so each escape is visited once even after
            ' it is rewritten.
            pos = s.IndexOf("%", pos + 1)
        Loop
        s = s.Substring(0, s.Length - 1)
        Return s
    End Function

    ''' <summary>
    ''' Toggles one reservation row and returns 1 on success and 0 otherwise. When silent is 1, all
    ''' dialogs are skipped and the OK word is added automatically.
    ''' </summary>
    Private Function change_reserve(ByVal rowindex As Integer, ByVal silent As Integer) As Integer
        Dim rtn As Integer = 0

        ' Applies when the row is "×", the state in which the "TvRock" request sends val=1, the
        ' enable code. If the row hits an NG word, its escaped title may be added as an OK word so
        ' that the row keeps the new state.
        If reserve_list(rowindex)._enable = "×" Then 'これから無効▼にするとき、NGワードにヒットすればOKワード追加するか
            Dim i As Integer = check_Hit_NGword(reserve_list(rowindex))
            If i >= 0 Then
                NGword_s0 = NGword_list(i).NGword
                NGword_s1 = NGword_list(i).NGstation
                NGword_s3 = NGword_list(i).NGhour
                Dim days_str As String = ""
                If OKwordAddDay > 0 Then days_str = OKwordAddDay.ToString & "日間"
                Dim add_okword As Integer = 0
                If silent = 1 Then
                    add_okword = 1
                Else
                    Dim b1 As DialogResult = MessageBox.Show("この番組はNGワード「" & NGword_list(i).NGword & "」にヒットしています" & vbCrLf & days_str & "自動的に無効にならないようOKワードに番組名を追加しますか？", "OKワード追加", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button2)
                    If b1 = Windows.Forms.DialogResult.Yes Then add_okword = 1
                End If

                If add_okword = 1 Then
                    Dim new_index As Integer = 0
                    If OKword_list IsNot Nothing Then new_index = OKword_list.Length
                    ' Grows OKword_list by one slot. A Nothing list gives index 0. limit_time is
                    ' now plus OKwordAddDay days in unix time; for example, 3 sets it three days
                    ' ahead, and the prompt then says "3日間".
                    ReDim Preserve OKword_list(new_index)
                    OKword_list(new_index).OKword = escape_seikihyougen(reserve_list(rowindex)._title)
                    OKword_list(new_index).limit_time = time2unix(DateAdd(DateInterval.Day, OKwordAddDay, Now))
                    show_grid_OKword()
                End If
            End If
        End If

        Dim msgbox_str As String = ""
        Dim d1 As Integer = 0
        Try
            log1write(reserve_list(rowindex)._title & "の予約を変更します。変更前=" & reserve_list(rowindex)._enable, 0)
            If silent = 0 Then Windows.Forms.Cursor.Current = Cursors.WaitCursor
            ' reserveOnOff_doing blocks a second change while one is running, and it is cleared at
            ' the end of the function.
            If reserveOnOff_doing = 0 Then
                reserveOnOff_doing = 1
                If reserve_list(rowindex)._app = "TvRock" Then
                    d1 = change_reserve_TvRock(rowindex, silent, msgbox_str)
                    ' change_reserve_TvRock returns 0 on success, which is the opposite of this
                    ' function's result, so d1 = 0 is mapped to rtn = 1.
                    If d1 = 0 Then rtn = 1
                ElseIf reserve_list(rowindex)._app = "Tvmaid" Then
                    If reserve_list(rowindex)._n_yid.Length > 0 Then
                        ' A non-empty answer counts as success. The whole list is then reloaded
                        ' and redrawn, so rowindex may point to a different row afterwards.
                        Dim answer As String = Tvmaid_change_reserve(reserve_list(rowindex)._n_yid, reserve_list(rowindex)._n_tvmaid_status)
                        If answer.Length > 0 Then
                            reserve_list = get_TvRock_reserve_all("")
                            show_grid_reserve()
                            rtn = 1
                        Else
                            log1write("【エラー】Tvmaidの予約変更に失敗しました。" & reserve_list(rowindex)._yoyakunichiji & " " & reserve_list(rowindex)._title, 0)
                            rtn = 0
                        End If
                    End If
                ElseIf reserve_list(rowindex)._app = "EDCB" Then
                    If reserve_list(rowindex)._n_eid.Length > 0 Then
                        Dim n_cng As String = ""
                        ' EDCB is sent "5" for a "○" row and "1" for a "×" row. A row with neither
                        ' mark sends an empty code.
                        If reserve_list(rowindex)._enable = "○" Then
                            n_cng = "5"
                        ElseIf reserve_list(rowindex)._enable = "×" Then
                            n_cng = "1"
                        End If
                        Dim result As Integer = EdcbReserveSource.EDCB_change_reserve(reserve_list(rowindex)._n_eid, n_cng)
                        If result = 1 Then
                            reserve_list = get_TvRock_reserve_all("")
                            show_grid_reserve()
                            rtn = 1
                        Else
                            log1write("【エラー】EDCBの予約変更に失敗しました。" & reserve_list(rowindex)._yoyakunichiji & " " & reserve_list(rowindex)._title, 0)
                            rtn = 0
                        End If
                    End If
                End If
            End If
            If silent = 0 Then Windows.Forms.Cursor.Current = Cursors.Default
        Catch ex As Exception
            ' d1 is raised on an exception so that the mail step below treats the change as a
            ' failure.
            d1 = d1 + 1
            msgbox_str = "予約変更中にエラーが発生しました。" & ex.Message
            log1write("【エラー】予約変更中にエラーが発生しました。" & ex.Message, 0)
        End Try

        If msgbox_str.Length > 0 And silent = 0 Then MsgBox(msgbox_str)
        ' With do_cmd = 1, a failure mails the log, but at most once every 600 seconds. For
        ' example, a last send at 1000 blocks a send at 1500 and allows one at 1700.
        If do_cmd = 1 And d1 > 0 Then
            Dim subject As String = "予約一覧トラブル"
            Dim body As String = log1
            Dim u As Integer = time2unix(Now)
            If u - sendmail_last_utime > 600 Then '600秒＝10分以上
                sendmail_last_utime = u
                Call sendMail(mail_sendTo, mail_sendFrom, subject, body, "")
                log1write("メールを送信しました", 0)
            End If
        End If
        reserveOnOff_doing = 0
        Return rtn
    End Function

    ''' <summary>
    ''' Sends the toggle to TvRock and checks every "TvRock" row in the reply against the expected
    ''' state. Rows that do not match are repaired for up to five rounds. It returns 0 on success
    ''' and 1 on failure.
    ''' </summary>
    Private Function change_reserve_TvRock(ByVal rowindex As Integer, ByVal silent As Integer, ByRef msgbox_str As String) As Integer
        Dim rtn As Integer = 0
        Dim c1 As String = ""
        Dim title As String = reserve_list(rowindex)._title
        Dim o_ct As String = "○→×"
        If reserve_list(rowindex)._enable = "×" Then o_ct = "×→○"
        Dim startt As String = unix2time(reserve_list(rowindex).startt).ToString

        ' Computes the same base URL as the column 7 popup, keeping scheme, host and first path
        ' segment.
        Dim url As String = TvRock_list_URL
        Dim p As Integer = TvRock_list_URL.IndexOf("://")
        If p > 0 Then
            p = (TvRock_list_URL & " ").IndexOf("/", p + 3)
            If p > 0 Then
                p = (TvRock_list_URL & " ").IndexOf("/", p + 1)
                If p > 0 Then
                    url = TvRock_list_URL.Substring(0, p) & "/"
                End If
            End If
        End If

        Dim yid As String = reserve_list(rowindex).yid
        If url.Length > 0 AndAlso yid.Length > 2 Then
            '予約状態を"○"から"×"へ、"×"から"○"へ変更します。
            Dim spReserve3_all_before As spReserve3structure() = Nothing
            Dim ccount As Integer = 0
            ' spReserve3_all_before is the expected result: every "TvRock" row copied, with only
            ' the rows that have the target yid flipped between "○" and "×".
            For i = 0 To reserve_list.Length - 1
                If reserve_list(i)._app = "TvRock" Then
                    ReDim Preserve spReserve3_all_before(ccount)
                    spReserve3_all_before(ccount) = reserve_list(i)
                    If spReserve3_all_before(ccount).yid = yid Then
                        If spReserve3_all_before(ccount)._enable = "○" Then
                            spReserve3_all_before(ccount)._enable = "×"
                        Else
                            spReserve3_all_before(ccount)._enable = "○"
                        End If
                    End If
                    ccount = ccount + 1
                End If
            Next

            Dim spReserve3_all_after() As spReserve3structure = Nothing
            Dim c4 As String = ""
            If reserve_list(rowindex)._enable = "○" Then  '予約設定　（有効＝1。無効＝2）
                c4 = "2"
            ElseIf reserve_list(rowindex)._enable = "×" Then
                c4 = "1"
            End If
            If Val(c4) > 0 Then
                Dim cng As String = url & "list?i=" & yid & "&val=" & c4
                log1write(cng & "にアクセスしました", 0)
                c1 = get_html_by_webclient(cng, "shift_jis", "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 5.1; Trident/4.0; .NET CLR 2.0.50727; .NET CLR 3.0.04506.30; .NET CLR 3.0.04506.648)")
                ' No answer means TvRock did not take the change: a failure, and the list is kept.
                If c1.Length = 0 Then
                    log1write("【エラー】予約状況変更に失敗しました。" & o_ct & " " & startt & " " & title, 0)
                    Return 1
                End If

                spReserve3_all_after = get_TvRock_reserve_all(c1)
            End If

            ' The parsed reply is compared with the expected list. Nothing means every row matches
            ' and no tuner overlap was reported.
            Dim error_rows_url() As String = check_incorrect_rows_TvRock(spReserve3_all_after, spReserve3_all_before)
            Dim count1 As Integer = 5
            If error_rows_url Is Nothing Then
                log1write("予約状況を変更しました。" & o_ct & " " & startt & " " & title, 0)
            Else
                ' Each round resends the corrective URLs and re-checks the last reply. If rows are
                ' still wrong, the full list page is reloaded. count1 limits this to five rounds.
                Do While error_rows_url IsNot Nothing And count1 > 0
                    log1write("【エラー】TvRockの予約一覧に不整合が発生しています", 0)

                    Dim k1 As Integer = 0
                    For i = 0 To error_rows_url.Length - 1
                        ' "[Double]" marks a tuner overlap with no URL to send, so it is only
                        ' logged. If it is the only entry, k1 stays 0 and the round goes straight
                        ' to the reload.
                        If error_rows_url(i) = "[Double]" Then
                            log1write("【エラー】チューナーの使用予定が重複しています", 0)
                            Continue For
                        End If

                        Dim s3 As String = Instr_pickup(error_rows_url(i), "i=", "&val", 0, Integer.MaxValue)
                        For j = 0 To reserve_list.Length - 1
                            If reserve_list(j).yid = s3 Then
                                log1write("　　予期せぬ予約状況変化です。" & reserve_list(j)._enable & " " & unix2time(reserve_list(j).startt).ToString & " " & reserve_list(j)._title, 0)
                                Exit For
                            End If
                        Next

                        c1 = get_html_by_webclient(url & error_rows_url(i), "shift_jis", "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 5.1; Trident/4.0; .NET CLR 2.0.50727; .NET CLR 3.0.04506.30; .NET CLR 3.0.04506.648)")
                        ' TvRock_wait spaces out the requests between corrections.
                        Thread.Sleep(TvRock_wait)
                        k1 = 1
                    Next

                    If k1 = 1 Then
                        spReserve3_all_after = get_TvRock_reserve_all(c1)
                        error_rows_url = check_incorrect_rows_TvRock(spReserve3_all_after, spReserve3_all_before)
                    End If

                    If error_rows_url IsNot Nothing Then
                        c1 = get_html_by_webclient(TvRock_list_URL, "shift_jis", "Mozilla/4.0 (compatible; MSIE 8.0; Windows NT 5.1; Trident/4.0; .NET CLR 2.0.50727; .NET CLR 3.0.04506.30; .NET CLR 3.0.04506.648)")
                        spReserve3_all_after = get_TvRock_reserve_all(c1)
                        log1write("予約不具合解消のため予約一覧を再読み込みしました", 1)

                        error_rows_url = check_incorrect_rows_TvRock(spReserve3_all_after, spReserve3_all_before)
                        Thread.Sleep(TvRock_wait)
                    End If

                    If error_rows_url Is Nothing Then
                        log1write("予約状況を変更しました。" & o_ct & " " & startt & " " & title, 0)
                        msgbox_str = "予約状況の不具合を修正しました"
                    End If
                    count1 = count1 - 1
                Loop
                ' rtn becomes 1 when rows are still wrong after all five rounds, and the caller
                ' treats a nonzero result as failure.
                If error_rows_url IsNot Nothing Then
                    rtn = 1
                    log1write("【エラー】予約状況変更に失敗しました。" & o_ct & " " & startt & " " & title, 0)
                End If
            End If

            ' The list displayed afterwards is always the one parsed from the most recent TvRock
            ' reply, not the expected list.
            reserve_list = spReserve3_all_after
            show_grid_reserve()
        End If
        Return rtn
    End Function

    ''' <summary>
    ''' Returns one "list?i=&lt;yid&gt;&amp;val=&lt;code&gt;" URL for each "TvRock" row whose state
    ''' differs from toBe_list. The code is 2 when the row is now "○" and 1 when it is now "×",
    ''' which flips the row back. "[Double]" is added last if any row has IsDouble = 1. Nothing is
    ''' returned when everything matches or when either list is Nothing.
    ''' </summary>
    Private Function check_incorrect_rows_TvRock(ByVal after_list() As spReserve3structure, ByVal toBe_list() As spReserve3structure) As String()
        Dim error_rows_url() As String = Nothing
        Dim [double] As Integer = 0
        If after_list IsNot Nothing And toBe_list IsNot Nothing Then
            Dim j As Integer = 0
            ' toBe_yid_array runs parallel to toBe_list, so the index found by Array.IndexOf also
            ' selects the expected row. With duplicate yids, only the first match is used.
            Dim toBe_yid_array(toBe_list.Length - 1) As String
            For i = 0 To toBe_list.Length - 1
                toBe_yid_array(i) = toBe_list(i).yid
            Next
            For i = 0 To after_list.Length - 1
                If after_list(i)._app = "TvRock" Then
                    Dim k As Integer = Array.IndexOf(toBe_yid_array, after_list(i).yid)
                    If k >= 0 Then
                        If toBe_list(k)._enable <> after_list(i)._enable Then
                            ReDim Preserve error_rows_url(j)
                            Dim s2 As String = ""
                            If after_list(i)._enable = "○" Then  '予約設定　（有効＝1。無効＝2）
                                s2 = "2"
                            ElseIf after_list(i)._enable = "×" Then
                                s2 = "1"
                            End If
                            error_rows_url(j) = "list?i=" & after_list(i).yid & "&val=" & s2
                            log1write("◆変更すべき予約：" & unix2time(after_list(i).startt).ToString & " " & after_list(i)._title, 0)

                            j = j + 1
                        End If
                    Else
                        ' A row missing from the expected list is only logged. It produces no URL,
                        ' so it does not make the result non-Nothing.
                        log1write("【エラー】予約一覧比較対象のリストが不正です。yid=" & after_list(i).yid & " " & unix2time(after_list(i).startt).ToString & " " & after_list(i)._title, 0)
                    End If

                    If after_list(i).IsDouble = 1 Then
                        [double] = 1
                    End If
                End If
            Next

            ' The overlap marker is added once, however many rows are doubled.
            If [double] = 1 Then
                ReDim Preserve error_rows_url(j)
                error_rows_url(j) = "[Double]"
                j = j + 1
            End If
        End If
        Return error_rows_url
    End Function


End Class
