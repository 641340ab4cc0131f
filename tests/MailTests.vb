' Mail: the test-mail button through sendMail to a real SMTP server (Debian's aiosmtpd, Maildir).
Public Class MailTests

    ''' <summary>
    ''' No mail_smtpPort key is given here. The first test appends it; the second leaves it out.
    ''' </summary>
    Private Const MailIni As String = "mail_smtpHost=127.0.0.1" & vbCrLf & "mail_sendTo=me@example.com" & vbCrLf &
                                      "mail_sendFrom=tvrl@example.com" & vbCrLf & "mail_sendFrom_name=予約一覧" & vbCrLf

    <Fact>
    Public Sub TestMailButtonAnsweredYesDeliversTheMessage()
        Dim port As Integer = App.FreePort()
        ' The maildir name carries the free port, so runs that use different ports write to
        ' different folders.
        Dim box As String = Path.Combine(Path.GetTempPath(), "tvrl-maildir-" & port)
        Dim smtp As Process = Process.Start(New ProcessStartInfo("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:" & port & " -c aiosmtpd.handlers.Mailbox " & box) With {.UseShellExecute = False})
        Try
            ' Connections are retried every 100 ms until the server accepts one. After 15 seconds,
            ' the last SocketException is rethrown.
            Dim until As Date = Now.AddSeconds(15)
            Do
                Try
                    Using c As New Net.Sockets.TcpClient("127.0.0.1", port)
                    End Using
                    Exit Do
                Catch ex As Net.Sockets.SocketException
                    If Now > until Then Throw
                    Thread.Sleep(100)
                End Try
            Loop
            App.Run(Sub()
                        Dim f = App.Start("TVReserveList.ini", MailIni & "mail_smtpPort=" & port)
                        f.ButtonTestSendMail.PerformClick()
                        ' The confirmation must appear. The single delivered message below shows
                        ' that sending went ahead.
                        Assert.Contains(App.Dialogs, Function(d) d.Contains("へテストメールを送信しますか？"))
                        f.Close()
                    End Sub)
            ' The Mailbox handler stores each message as one file under new/.
            Dim mails = Directory.GetFiles(Path.Combine(box, "new"))
            Assert.Single(mails)
            Dim mail As String = File.ReadAllText(mails(0))
            ' The headers end at the first blank line, written with LF line ends.
            Dim head As String = mail.Substring(0, mail.IndexOf(vbLf & vbLf))
            ' With Multiline, ^ and $ match at each line. Trim removes a trailing CR before
            ' encoded words are decoded.
            Dim header = Function(name As String) Decode(Text.RegularExpressions.Regex.Match(head, "^" & name & ": (.*)$", Text.RegularExpressions.RegexOptions.Multiline).Groups(1).Value.Trim())
            Assert.Equal("メール送信テスト", header("Subject"))
            Assert.Equal("me@example.com", header("To"))
            Assert.Equal("me@example.com", header("X-RcptTo"))
            ' The display name may be sent with or without quotes.
            Assert.Matches("^""?予約一覧""? <tvrl@example.com>$", header("From"))
            Assert.Contains("base64", header("Content-Transfer-Encoding"))
            ' What follows the headers is the base64 of the UTF-8 body.
            Dim body As String = Text.Encoding.UTF8.GetString(Convert.FromBase64String(mail.Substring(head.Length).Trim()))
            Assert.Equal("メール送信テスト本文", body)
        Finally
            ' The server is stopped and its folder deleted even when an assertion above fails.
            smtp.Kill()
            smtp.WaitForExit()
            If Directory.Exists(box) Then Directory.Delete(box, True)
        End Try
    End Sub

    <Fact>
    Public Sub TestMailButtonWithAKeyMissingOnlySaysSo()
        App.Run(Sub()
                    Dim f = App.Start("TVReserveList.ini", MailIni)
                    ' Dialogs from startup are cleared, so only the button's dialog is compared.
                    App.Dialogs.Clear()
                    f.ButtonTestSendMail.PerformClick()
                    Assert.Equal({"メール送信に必要な設定が不十分です"}, App.Dialogs)
                    f.Close()
                End Sub)
    End Sub

    ' MIME encoded-words (=?utf-8?B?...?= / =?utf-8?Q?...?=) decoded.
    Private Shared Function Decode(ByVal s As String) As String
        ' IgnoreCase also matches "UTF-8" and lower-case b or q. The lazy .*? stops each word at
        ' its first "?=".
        Return Text.RegularExpressions.Regex.Replace(s, "=\?utf-8\?([BQ])\?(.*?)\?=",
            Function(m)
                If m.Groups(1).Value.ToUpper() = "B" Then Return Text.Encoding.UTF8.GetString(Convert.FromBase64String(m.Groups(2).Value))
                ' In Q text, "_" stands for a space and "=XX" for one hex byte. Any other
                ' character gives its own code. For example, "a_b=3D" becomes "a b=".
                Dim q As String = m.Groups(2).Value.Replace("_", " ")
                Dim bytes As New List(Of Byte)
                Dim i As Integer = 0
                While i < q.Length
                    If q(i) = "="c Then
                        bytes.Add(Convert.ToByte(q.Substring(i + 1, 2), 16)) : i += 3
                    Else
                        bytes.Add(AscW(q(i))) : i += 1
                    End If
                End While
                Return Text.Encoding.UTF8.GetString(bytes.ToArray())
            End Function, Text.RegularExpressions.RegexOptions.IgnoreCase)
    End Function

End Class
