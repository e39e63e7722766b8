<Collection("mail")>
Public Class SendWindowTests
    Private ReadOnly mail As SmtpStandIn

    Public Sub New(mail As SmtpStandIn)
        Me.mail = mail
        mail.TakeMails()
    End Sub

    Private Function SendFromWindow(code As String) As String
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
    Public Sub WrongCodeFailsAndDeliversNothing()
        Assert.Equal("END. (Mail Failed)", SendFromWindow("not the password"))
        Assert.Empty(mail.TakeMails())
    End Sub
End Class
