''' <summary>
''' Drives the send window that /GUI opens, in this process. SendFromWindow fills every field,
''' clicks Send mail and returns the status label, and it closes the form even when an assertion
''' fails. txtCode is given the plain password here, not the encoder's code. The constructor empties
''' the server's mail store so that each test counts only its own mails.
''' </summary>
<Collection("mail")>
Public Class SendWindowTests
    Private ReadOnly mail As SmtpStandIn

    Public Sub New(mail As SmtpStandIn)
        Me.mail = mail
        mail.TakeMails()
    End Sub

    ''' <summary>Fills the window and clicks "Send mail"; a malformed recipient given first is tried (and throws) before to@example.com.</summary>
    Private Function SendFromWindow(code As String, Optional malformedTo As String = Nothing) As String
        Dim form As prjMail.Form1 = StartForm("/GUI")
        Try
            Return OnForm(form, Function()
                                    form.txtHost.Text = "localhost"
                                    form.txtPort.Text = mail.Port.ToString()
                                    form.txtUser.Text = SmtpStandIn.User
                                    form.txtCode.Text = code
                                    form.txtFrom.Text = SmtpStandIn.User
                                    form.txtDisplayLabel.Text = "Window Sender"
                                    form.txtTo.Text = "to@example.com"
                                    form.txtSubject.Text = "From the window"
                                    form.txtMessage.Text = "Window body"
                                    If malformedTo IsNot Nothing Then
                                        form.txtTo.Text = malformedTo
                                        ' ClickButton invokes OnClick through reflection, which
                                        ' wraps the handler's exception. ThrowsAny therefore
                                        ' accepts any exception type.
                                        Assert.ThrowsAny(Of Exception)(Sub() ClickButton(form.btnSendMail))
                                        form.txtTo.Text = "to@example.com"
                                    End If
                                    ' This second click must still send, which shows that the
                                    ' earlier failure left the window ready.
                                    ClickButton(form.btnSendMail)
                                    Return form.lblSendingStatus.Text
                                End Function)
        Finally
            CloseForm(form)
        End Try
    End Function

    <Fact>
    Public Sub SendMailDeliversOneMail()
        Assert.Equal("END. (Sent OK)", SendFromWindow(SmtpStandIn.Password))
        Dim mails() As String = mail.TakeMails()
        Assert.Single(mails)
        Assert.Contains("X-Envelope-To: to@example.com", mails(0))
        Assert.Contains("From: ""Window Sender"" <me@example.com>", mails(0))
        Assert.Contains("Subject: From the window", mails(0))
        Assert.Equal("Window body", SmtpStandIn.Body(mails(0)))
    End Sub

    <Fact>
    Public Sub MalformedRecipientLeavesTheWindowFreeToSend()
        Assert.Equal("END. (Sent OK)", SendFromWindow(SmtpStandIn.Password, "not an address"))
        Assert.Single(mail.TakeMails())
    End Sub

    <Fact>
    Public Sub WrongCodeFailsAndDeliversNothing()
        ' A wrong password gives the failed status and delivers nothing.
        Assert.Equal("END. (Mail Failed)", SendFromWindow("not the password"))
        Assert.Empty(mail.TakeMails())
    End Sub
End Class
