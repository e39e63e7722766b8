''' <summary>
''' Runs the program as a folder monitor (-MONITORPATH) against the test SMTP server and checks what
''' it does with .svm job files. This covers the mail sent, the job removed, moved or renamed after
''' sending, retry states written to a .side card beside the job, the month's log, and the
''' TERMINATE_EMAILER.svm file that ends the run. The jobs are written before the program starts,
''' and the log is read only after a LogMark taken just before the start.
''' </summary>
<Collection("mail")>
Public Class MonitorTests
    Private ReadOnly mail As SmtpStandIn
    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own empty folder.
    ''' </summary>
    Private ReadOnly folder As String = NewFolder()

    Public Sub New(mail As SmtpStandIn)
        Me.mail = mail
        ' TakeMails deletes what it returns, so mails left by earlier tests in the shared "mail"
        ' collection are discarded here.
        mail.TakeMails()
    End Sub

    ''' <summary>Writes a job file into the monitored folder: the stand-in, one recipient, these keys.</summary>
    Private Sub WriteJob(name As String, ParamArray keys() As String)
        ' Each key becomes one line of the job file. -PASSWORD takes the encoded form from
        ' PasswordCode, which opens the encoder window only on its first call and then reuses the
        ' cached code.
        File.WriteAllLines(Path.Combine(folder, name), SendKeys(mail, "-PASSWORD " & PasswordCode(), "-TO to@example.com").Concat(keys))
    End Sub

    ''' <summary>Drops the stop file and waits for the program to end by itself.</summary>
    Private Sub StopMonitor(program As Process)
        File.WriteAllText(Path.Combine(folder, "TERMINATE_EMAILER.svm"), "")
        Assert.True(program.WaitForExit(30000), "the stop file should end the program")
        ' The program is expected to delete the stop file itself as it ends.
        Assert.False(File.Exists(Path.Combine(folder, "TERMINATE_EMAILER.svm")))
    End Sub

    <Fact>
    Public Sub SentJobFilesAreRemovedMovedOrRenamedThenStopFileEnds()
        ' The "done" folder is not created here, so the test expects the move to create it.
        Dim done As String = Path.Combine(NewFolder(), "done")
        Dim renamed As String = Path.Combine(folder, "renamed.txt")
        ' A move target that is taken leaves that job where it is, and the monitor goes on.
        Dim taken As String = NewFolder()
        ' This content is checked at the end to show that the refused move did not overwrite the
        ' earlier file.
        File.WriteAllText(Path.Combine(taken, "clash.svm"), "earlier")
        WriteJob("clash.svm", "-SUBJECT clash", "-ONSENT-MOVE " & taken)
        WriteJob("plain.svm", "-SUBJECT plain")
        WriteJob("remove.svm", "-SUBJECT remove", "-ONSENT-REMOVE")
        WriteJob("move.svm", "-SUBJECT move", "-ONSENT-MOVE " & done)
        WriteJob("rename.svm", "-SUBJECT rename", "-ONSENT-REMANE " & renamed)
        Dim mark As Long = LogMark()
        Using program As Process = StartProgram("-MONITORPATH " & folder)
            ' Only clash.svm should be left as a job, and its .side card shows it was processed.
            Assert.True(WaitFor(Function() File.Exists(renamed) AndAlso Directory.GetFiles(folder, "*.svm").Length = 1 AndAlso
                                           File.Exists(Path.Combine(done, "move.svm")) AndAlso File.Exists(Path.Combine(folder, "clash.side"))))
            StopMonitor(program)
        End Using
        ' Each mail's Subject line is taken. They are compared sorted because the order of sending
        ' is not fixed.
        Dim subjects = mail.TakeMails().Select(Function(m) m.Split({vbCrLf}, StringSplitOptions.None).First(Function(l) l.StartsWith("Subject:")))
        Assert.Equal({"Subject: clash", "Subject: move", "Subject: plain", "Subject: remove", "Subject: rename"}, subjects.OrderBy(Function(s) s))
        ' plain.svm has no -ONSENT key and is gone like remove.svm. No card stays beside a deleted
        ' or renamed job, while clash keeps both its job and its card.
        Assert.Equal({"clash.side", "clash.svm", "renamed.txt"}, Directory.GetFiles(folder).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
        Assert.StartsWith("SENT OK", File.ReadAllLines(Path.Combine(folder, "clash.side")).Last())
        Assert.Equal("earlier", File.ReadAllText(Path.Combine(taken, "clash.svm")))
        Dim log As String = LogSince(mark)
        Assert.Contains("Start as Path Monitor", log)
        Assert.Contains("Mail sent from file: ""remove.svm"". File Deleted", log)
        Assert.Contains("Mail sent from file: ""move.svm"". File Moved to: " & done, log)
        Assert.Contains("Mail sent from file: ""rename.svm"". File Renamded: " & renamed, log)
        Assert.Contains("Error on file: ""clash.svm"". ", log)
    End Sub

    ''' <summary>
    ''' The existing comment describes the jobs. The states map samples the last line of each
    ''' failing job's .side card on every 100 ms poll, so it keeps the card's successive states,
    ''' repeats included.
    ''' </summary>
    <Fact>
    Public Sub FailingJobIsRetriedThenMarkedFail()
        ' Two jobs the server refuses, one with a malformed recipient and a good one in one scan:
        ' each starts from its own first attempt.
        Dim done As String = NewFolder()
        Dim states As New Dictionary(Of String, List(Of String)) From {{"fail1", New List(Of String)}, {"fail2", New List(Of String)}}
        For Each name As String In states.Keys
            File.WriteAllLines(Path.Combine(folder, name & ".svm"), SendKeys(mail, "-PASSWORDUE wrong", "-TO to@example.com", "-SUBJECT fail", "-RETRIES 2", "-RETRYAFTER 1"))
        Next
        ' The password is right here, so only the malformed recipient can make this job fail.
        File.WriteAllLines(Path.Combine(folder, "badto.svm"), SendKeys(mail, "-PASSWORDUE " & SmtpStandIn.Password, "-TO not an address", "-RETRIES 2", "-RETRYAFTER 1"))
        states.Add("badto", New List(Of String))
        WriteJob("good.svm", "-SUBJECT good", "-ONSENT-MOVE " & done)
        Dim mark As Long = LogMark()
        Using program As Process = StartProgram("-MONITORPATH " & folder)
            Assert.True(WaitFor(Function()
                                    For Each name As String In states.Keys
                                        Dim sideCard As String = Path.Combine(folder, name & ".side")
                                        Dim last As String = If(File.Exists(sideCard), File.ReadAllLines(sideCard).LastOrDefault(), Nothing)
                                        If last IsNot Nothing Then states(name).Add(last)
                                    Next
                                    ' The wait ends only when every watched card's latest sample
                                    ' starts with FAIL.
                                    Return states.Values.All(Function(s) s.Count > 0 AndAlso s.Last().StartsWith("FAIL"))
                                End Function))
            StopMonitor(program)
        End Using
        For Each name As String In states.Keys
            ' The first state sampled is the one after the first failed attempt: one of two
            ' retries used, and a time for the next attempt.
            Assert.Matches("^SENDING, Retries: 1/2, Next: .+$", states(name).First())
            Assert.Equal("FAIL, Retries: 2/2", states(name).Last())
            ' A job that ends in FAIL stays in the folder.
            Assert.True(File.Exists(Path.Combine(folder, name & ".svm")))
        Next
        ' The .side card moves with its job. "Retries: 0/" means it was sent on the first attempt.
        Assert.StartsWith("SENT OK, Retries: 0/", File.ReadAllLines(Path.Combine(done, "good.side")).Last())
        ' Only the good job reaches the server.
        Assert.Single(mail.TakeMails())
        Dim log As String = LogSince(mark)
        For Each name As String In {"fail1.svm", "fail2.svm", "good.svm"}
            ' The log text is matched as the program writes it, with two spaces before "Attempt".
            Assert.Contains("Senting mail from file: """ & name & """  Attempt: 1", log)
        Next
    End Sub

    <Fact>
    Public Sub MissingFolderIsLogged()
        Dim mark As Long = LogMark()
        Using program As Process = StartProgram("-MONITORPATH " & Path.Combine(folder, "missing"))
            ' The test kills the program once the line appears instead of waiting for it to end.
            Assert.True(WaitFor(Function() LogSince(mark).Contains("Wanted Path does NOT exist!!!")))
            program.Kill()
        End Using
    End Sub

    <Fact>
    Public Sub WindowStartsInTrayCountsAndClears()
        WriteJob("good.svm", "-SUBJECT good")
        File.WriteAllLines(Path.Combine(folder, "bad.svm"), SendKeys(mail, "-PASSWORDUE wrong", "-TO to@example.com", "-RETRIES 1"))
        ' With -MONITORPATH, Form1 runs in this process, so its counters and tray icon can be
        ' read.
        Dim form As prjMail.Form1 = StartForm("-MONITORPATH " & folder)
        Try
            Dim counters As Func(Of String) = Function() OnForm(form, Function() form.txtItemsFound.Text & "/" & form.txtItemsSent.Text & "/" & form.txtItemsFailed.Text)
            ' The WaitFor result is ignored so that the next assertion reports the actual counters
            ' on a timeout. 2/1/1 means two jobs found, one sent and one failed, because -RETRIES
            ' 1 allows only one attempt.
            WaitFor(Function() counters() = "2/1/1")
            Assert.Equal("2/1/1", counters())
            ' The monitor window starts hidden, out of the taskbar and minimized, with only the
            ' tray icon shown.
            Assert.Equal("False False Minimized True", OnForm(form, Function() String.Join(" ", form.Visible, form.ShowInTaskbar, form.WindowState, form.mailTrayIcon.Visible)))

            ' The private tray handler is called through reflection with a left-button click, on
            ' the form's thread.
            OnForm(form, Sub() GetType(prjMail.Form1).GetMethod("mailTrayIcon_MouseUp", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
                                Invoke(form, {form.mailTrayIcon, New MouseEventArgs(MouseButtons.Left, 1, 0, 0, 0)}))
            ' Mono shows the window again, though its Resize handler has set Visible back to False.
            Assert.True(WaitFor(Function() OnForm(form, Function() form.WindowState = FormWindowState.Normal)))

            OnForm(form, Sub() ClickButton(form.btnClearCounters))
            Assert.Equal("0/0/0", counters())
            OnForm(form, Sub() ClickButton(form.btnClearLog))
            Assert.Equal("", OnForm(form, Function() form.rtxtLog.Text))
            ' Clearing the window's log leaves the log file beside the test host untouched.
            Assert.Contains("Mail sent from file: ""good.svm"". File Deleted", File.ReadAllText(LogFile(Application.StartupPath)))
        Finally
            CloseForm(form)
        End Try
    End Sub
End Class
