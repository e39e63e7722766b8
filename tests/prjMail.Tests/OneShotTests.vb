''' <summary>
''' Runs prjMail.exe to its end with one mail's keys, given on the command line or in a -FCONF file.
''' It then checks the mails the test server received, the report file and the log. -PASSWORDUE
''' takes the plain password, while -PASSWORD takes the encoder's code. RunProgram fails any test
''' whose program does not end by itself within a minute.
''' </summary>
<Collection("mail")>
Public Class OneShotTests
    Private ReadOnly mail As SmtpStandIn

    Public Sub New(mail As SmtpStandIn)
        Me.mail = mail
        mail.TakeMails()
    End Sub

    <Fact>
    Public Sub ArgumentsSendOneMailToEachRecipientThenEnd()
        Dim report As String = Path.Combine(NewFolder(), "report.txt")
        Dim mark As Long = LogMark()
        ' Two -TO keys should give two separate mails, each with one envelope recipient, and
        ' "<br>" in -BODY should become a line break in the body.
        Assert.Equal(0, RunProgram(SendKeys(mail, "-PASSWORDUE " & SmtpStandIn.Password, "-TO a@example.com", "-TO b@example.com",
                                            "-SUBJECT One shot", "-BODY first<br>second", "-REPORTFILE " & report)))
        Dim mails() As String = mail.TakeMails()
        Assert.Equal(2, mails.Length)
        Assert.Single(mails, Function(m) m.StartsWith("X-Envelope-To: a@example.com" & vbCrLf & "Date"))
        Assert.Single(mails, Function(m) m.StartsWith("X-Envelope-To: b@example.com" & vbCrLf & "Date"))
        For Each received As String In mails
            Assert.Contains("From: ""Test Sender"" <me@example.com>", received)
            Assert.Contains("Subject: One shot", received)
            Assert.Equal("first" & vbCrLf & "second", SmtpStandIn.Body(received))
        Next
        ' The report file gets one result line for each recipient.
        Assert.Equal({"Result: Sent OK", "Result: Sent OK"}, File.ReadAllLines(report))
        Assert.Contains("Start as One mail sent", LogSince(mark))
    End Sub

    <Fact>
    Public Sub ConfigurationFileSendsAndLaterArgumentsOverrideIt()
        Dim configuration As String = Path.Combine(NewFolder(), "mail.conf")
        File.WriteAllLines(configuration, {"' the stand-in", "// -SUBJECT commented out", "-SMTPHOST localhost", "-SMTPPORT " & mail.Port,
                                           "-USER " & SmtpStandIn.User, "-PASSWORD " & PasswordCode(), "-FROM " & SmtpStandIn.User,
                                           "-DNAME File Sender", "-TO a@example.com", "-SUBJECT From the file", "-BODY file body"})
        ' Arguments after -FCONF replace the file's subject, but another -TO adds a recipient: a@
        ' and c@ each get a mail.
        Assert.Equal(0, RunProgram("-FCONF " & configuration, "-SUBJECT Overridden", "-TO c@example.com"))
        Dim mails() As String = mail.TakeMails()
        Assert.Equal(2, mails.Length)
        Assert.Single(mails, Function(m) m.StartsWith("X-Envelope-To: a@example.com"))
        Assert.Single(mails, Function(m) m.StartsWith("X-Envelope-To: c@example.com"))
        Assert.All(mails, Sub(m)
                              Assert.Contains("Subject: Overridden", m)
                              Assert.Contains("From: ""File Sender""", m)
                              Assert.Equal("file body", SmtpStandIn.Body(m))
                          End Sub)
    End Sub

    <Fact>
    Public Sub MissingKeySendsNothingAndEnds()
        Dim mark As Long = LogMark()
        ' Without -SUBJECT nothing is sent, yet the program still ends with exit code 0.
        Assert.Equal(0, RunProgram(SendKeys(mail, "-PASSWORDUE " & SmtpStandIn.Password, "-TO a@example.com", "-BODY no subject")))
        Assert.Empty(mail.TakeMails())
        Assert.Contains("Start as Nothing!", LogSince(mark))
    End Sub
End Class
