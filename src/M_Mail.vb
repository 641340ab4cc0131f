'メール設定（read_iniで読む）とメール送信 sendMail
'テストメールボタン、コマンドモードのチューナー重複メールとトラブルメールが使う
Module M_Mail

    Public mail_username As String = "" '空ならSMTP認証しない
    Public mail_password As String = ""
    Public mail_smtpHost As String = ""
    Public mail_smtpPort As Integer = 0
    Public mail_sendTo As String = ""
    Public mail_sendFrom As String = ""
    Public mail_sendFrom_name As String = "" '差出人の表示名　空なら付けない

    'メールを送信する（UTF-8）　attachmentがファイルならそれを添付　失敗はログに書くだけ
    Public Sub sendMail(ByVal sendTo As String, ByVal sendFrom As String, ByVal subject As String, ByVal body As String, ByVal attachment As String)
        ' Every failure, from an invalid address to a refused connection, is caught and logged, so
        ' callers get no sign that sending failed.
        Try
            Using msg As New System.Net.Mail.MailMessage()
                ' The address comes from the sendFrom parameter but the display name from
                ' mail_sendFrom_name; host, port and credentials also come from the module fields.
                If mail_sendFrom_name.Length > 0 Then
                    msg.From = New System.Net.Mail.MailAddress(sendFrom, mail_sendFrom_name, System.Text.Encoding.UTF8)
                Else
                    msg.From = New System.Net.Mail.MailAddress(sendFrom)
                End If
                ' MailAddressCollection.Add accepts a comma-separated list, so sendTo may name
                ' several recipients.
                msg.To.Add(sendTo)
                msg.Subject = subject
                msg.SubjectEncoding = System.Text.Encoding.UTF8
                msg.Body = body
                msg.BodyEncoding = System.Text.Encoding.UTF8
                ' An empty path or one naming a missing file sends the mail without an attachment.
                If attachment.Length > 0 AndAlso file_exist(attachment) = 1 Then
                    msg.Attachments.Add(New System.Net.Mail.Attachment(attachment))
                End If
                ' Using disposes both the client and the message, and disposing the message also
                ' releases an attached file.
                Using smtp As New System.Net.Mail.SmtpClient(mail_smtpHost, mail_smtpPort)
                    If mail_username.Length > 0 Then
                        smtp.Credentials = New System.Net.NetworkCredential(mail_username, mail_password)
                    End If
                    smtp.Send(msg)
                End Using
            End Using
        Catch ex As Exception
            log1write("【エラー】メール送信に失敗しました。" & ex.Message, 0)
        End Try
    End Sub

End Module
