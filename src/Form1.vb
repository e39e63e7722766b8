' Sends email through an SMTP server in one of three modes chosen from the command line: a
' one-shot send, a password encoder/decoder, or a folder monitor that turns job files into mail.
' decodeArguments and loadConfigurationFromFile read "-KEY value" settings into local variables
' and mark each one in a bit mask. In monitor mode, tmrMonitor_Tick scans the folder and keeps a
' ".side" card per job that records its retries, then calls sendMonitoredMail, which parses the
' job and calls sendMail once per recipient. sendMail starts an asynchronous send and pumps
' messages until SendCompletedCallback sets the shared mailSent, and activeSending blocks any
' overlapping send. Counters, an on-screen log and a monthly log file record each outcome.
Option Explicit On
Public Class Form1
    ''' <summary>
    ''' Pixel offsets applied to all three panels (send, monitor, encoder), so whichever one is
    ''' visible sits in the same place.
    ''' </summary>
    Const POS_TOP As Integer = 12
    Const POS_LEFT As Integer = 15
    Private glbToolTip As New ToolTip
    ''' <summary>
    ''' Status of the current send, one of the MAIL_ values; SendCompletedCallback writes it and
    ''' sendMail polls it. It is Shared because that callback is Shared.
    ''' </summary>
    Private Shared mailSent As Integer
    ''' <summary>
    ''' True from the moment sendMail has built both addresses until its wait ends; a second
    ''' sendMail call during that time returns MAIL_OCCUPIED and sends nothing.
    ''' </summary>
    Private Shared activeSending As Boolean
    ''' <summary>
    ''' Path that sendMail appends a "Result:" line to after each send; when it is empty, no report
    ''' is written. sendMonitoredMail clears it before reading each job, so a job reports only if it
    ''' names its own file.
    ''' </summary>
    Private Shared reportFile As String
    ''' <summary>
    ''' Values of mailSent and of sendMail's result; the first four are also indexes into
    ''' errorCodeMsg.
    ''' </summary>
    Const MAIL_WAITING As Integer = 0
    Const MAIL_SENT As Integer = 1
    Const MAIL_CANCELED As Integer = 2
    Const MAIL_FAILED As Integer = 3
    Const MAIL_OCCUPIED As Integer = 4
    ''' <summary>
    ''' Recipient arrays are declared with this bound, which in VB gives 101 slots, indexes 0 to
    ''' 100.
    ''' </summary>
    Const MAX_SENDERS As Integer = 100
    ''' <summary>
    ''' Six slots indexed by a MAIL_ value; Form1_Load fills indexes 0 to 3.
    ''' </summary>
    Private Shared errorCodeMsg(5) As String
    ''' <summary>
    ''' One bit per setting, ORed into a mask as each option is read. The first nine add up to 511
    ''' (1+2+4+...+256), which is what decodeArguments requires before a one-shot send; only
    ''' sendMonitoredMail sets the 512 report-file bit.
    ''' </summary>
    Const CONF_FOUND_SMTP_HOST As Integer = 1
    Const CONF_FOUND_SMTP_PORT As Integer = 2
    Const CONF_FOUND_USER As Integer = 4
    Const CONF_FOUND_PASSWORD As Integer = 8
    Const CONF_FOUND_FROM As Integer = 16
    Const CONF_FOUND_DISP_NAME As Integer = 32
    Const CONF_FOUND_TO_MAIL As Integer = 64
    Const CONF_FOUND_SUBJECT As Integer = 128
    Const CONF_FOUND_BODY As Integer = 256
    Const CONF_FOUND_REPORT_FILE As Integer = 512
    ''' <summary>
    ''' Folder scanned by tmrMonitor_Tick and the wildcard for job files. The pattern with its
    ''' asterisks removed (".svm" by default) is replaced by ".side" in each job's name to get that
    ''' job's side card.
    ''' </summary>
    Private Shared glbMonitoredPath As String
    Private Shared glbMonitoredFiles As String
    ''' <summary>
    ''' Set to MODE_ENCODER or MODE_MONITOR while arguments are read, and to MODE_SEND only when a
    ''' complete one-shot configuration is found.
    ''' </summary>
    Private Shared glbWorkingMode As Byte    ' Default to none, or monitor
    Const MODE_NONE As Integer = 0
    Const MODE_SEND As Integer = 1
    Const MODE_ENCODER As Integer = 2
    Const MODE_MONITOR As Integer = 3

    ''' <summary>
    ''' Results of sendMonitoredMail that tell tmrMonitor_Tick what to do with a job: ERROR is a
    ''' failed try and WAIT means the sender was busy. DELETE, MOVE and RENAME are the three ways a
    ''' sent job is cleared away. Inside the tick, WAIT also marks a new file and DELETE a retry
    ''' that is due.
    ''' </summary>
    Const ONSENT_ERROR As Integer = 0
    Const ONSENT_WAIT As Integer = 1
    Const ONSENT_DELETE As Integer = 2
    Const ONSENT_MOVE As Integer = 3
    Const ONSENT_RENAME As Integer = 4

    ' Global running data
    Private glbItemsFound As Double
    ''' <summary>
    ''' Counters shown by updateStats, raised one at a time through INCRISE and reset by
    ''' btnClearCounters_Click.
    ''' </summary>
    Private glbItemsFailed As Double
    Private glbItemsSent As Double
    ''' <summary>
    ''' Milliseconds left before the next job may be sent. It is set to NEXT_MAIL_DELAY after each
    ''' attempt, counted down by tmrFromMailToMail_Tick and waited on by readyToSendNextEmail.
    ''' </summary>
    Private glbNextEmailTimer As Long
    Const NEXT_MAIL_DELAY As Integer = 500     ' Time to wait before next mail (ms)

    ''' <summary>
    ''' While True, the monitor tick does nothing but close the form. Load sets it True and each
    ''' working mode, or a /GUI argument, clears it, so a start with no usable mode ends on the
    ''' first tick.
    ''' </summary>
    Private glbTerminateSoftware As Boolean


    ''' <summary>
    ''' Runs on every close path, including the Close calls in decodeArguments and in the monitor
    ''' tick.
    ''' </summary>
    Private Sub Form1_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        addLog("Shoftware closed", Color.Black, True)
        ' Under Mono a tray icon still shown when the program ends can hang its exit.
        mailTrayIcon.Visible = False
    End Sub

    ''' <summary>
    ''' Reads the command line first, then sets up the window for the chosen mode. A complete
    ''' one-shot configuration is sent and closed entirely inside decodeArguments, before the rest
    ''' of Load runs.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Mono raises Load again whenever it re-creates the window (ShowInTaskbar): run it once.
        Static loaded As Boolean
        If loaded Then Exit Sub
        loaded = True
        Me.Text = "Send mail"
        activeSending = False
        reportFile = ""
        glbWorkingMode = MODE_NONE
        ' Defaults to ending; only the mode branches below, or /GUI read by decodeArguments, clear
        ' this.
        glbTerminateSoftware = True

        ' Initialize error msgs
        errorCodeMsg(MAIL_WAITING) = "Sending.."
        ' Texts shown in lblSendingStatus and written to the report file for each MAIL_ status.
        errorCodeMsg(MAIL_SENT) = "Sent OK"
        errorCodeMsg(MAIL_CANCELED) = "Mail Canceled"
        errorCodeMsg(MAIL_FAILED) = "Mail Failed"

        glbMonitoredPath = ""
        txtMonitoredPath.Text = glbMonitoredPath
        ' With this pattern, "a.svm" maps to the side card "a.side". A -MONITORFILES argument can
        ' replace the pattern.
        glbMonitoredFiles = "*.svm"
        txtMonitoredFiles.Text = glbMonitoredFiles

        ' Arguments may change the mode, paths and report file, or send mail at once; without them
        ' the mode stays MODE_NONE.
        If My.Application.CommandLineArgs.Count > 0 Then
            decodeArguments(My.Application.CommandLineArgs.ToArray())
        End If

        glbNextEmailTimer = 0

        ' Monitor mode shows only the monitor panel, makes its fields read-only, scans if the
        ' folder exists, and runs the countdown timer that spaces out mails.
        If glbWorkingMode = MODE_MONITOR Then
            glbTerminateSoftware = False
            ' Has requested to start as a monitor software...
            Me.Text = "SmartView eMail Monitor!"
            Me.Height = freMonitor.Height + 50
            txtMonitoredPath.Text = glbMonitoredPath
            txtMonitoredFiles.Text = glbMonitoredFiles
            freMonitor.Visible = True
            freSendMail.Visible = False
            freEncoder.Visible = False
            txtMonitoredFiles.ReadOnly = True
            txtMonitoredPath.ReadOnly = True
            rtxtLog.ReadOnly = True
            txtMonitoredFiles.BackColor = Color.White
            txtMonitoredPath.BackColor = Color.White
            rtxtLog.BackColor = Color.White
            clearUI()
            addLog("Start as Path Monitor", Color.Blue, True)
            addLog("Path: " & glbMonitoredPath, Color.Blue, True)

            ' If the folder is missing, the scan timer stays off, so no job is processed and the
            ' terminate file is never seen; the form stays open until the user closes it.
            If IO.Directory.Exists(glbMonitoredPath) = True Then
                tmrMonitor.Enabled = True
            Else
                tmrMonitor.Enabled = False
                addLog("Wanted Path does NOT exist!!!", Color.Red, True)
            End If

            ' Each 100 ms tick takes 100 off glbNextEmailTimer, so NEXT_MAIL_DELAY (500) lasts
            ' about five ticks.
            tmrFromMailToMail.Interval = 100
            tmrFromMailToMail.Enabled = True
            ' These wait until Load is done: Mono re-creates the window for ShowInTaskbar, which hangs
            ' inside Load. It is re-created before minimizing, or the tray icon would restore an icon.
            Me.BeginInvoke(New MethodInvoker(Sub()
                                                 Me.ShowInTaskbar = False
                                                 Me.WindowState = FormWindowState.Minimized
                                                 ' Mono stacks the log box over its "C" button.
                                                 btnClearLog.BringToFront()
                                             End Sub))

            ' In monitor mode the tray icon is the way to bring back the hidden window (see
            ' mailTrayIcon_MouseUp).
            mailTrayIcon.Text = "SmartView eMail Monitor!"
            mailTrayIcon.Visible = True
            lblStarted.Text = "Monitor started: " & Now()

        ElseIf glbWorkingMode = MODE_ENCODER Then
            ' Encoder mode switches off both timers, so the window stays open until the user
            ' closes it.
            glbTerminateSoftware = False
            Me.Text = "Encode Password!"
            Me.Height = freEncoder.Height + 50
            freEncoder.Visible = True
            freSendMail.Visible = False
            freMonitor.Visible = False
            clearUI()
            tmrMonitor.Enabled = False
            tmrFromMailToMail.Enabled = False
            addLog("Start as Encryption tool", Color.Blue, True)

        ElseIf glbWorkingMode = MODE_SEND Then
            ' Reached only after decodeArguments has already sent the mail and called Close.
            glbTerminateSoftware = False
            addLog("Start as One mail sent", Color.Blue, True)
            tmrMonitor.Enabled = False
            tmrFromMailToMail.Enabled = False
        ElseIf glbWorkingMode = MODE_NONE Then
            ' With nothing to do, the monitor timer is still switched on: its first tick sees
            ' glbTerminateSoftware still True and closes the form, unless /GUI cleared it.
            addLog("Start as Nothing!", Color.Red, True)
            clearUI()
            tmrMonitor.Enabled = True
            tmrFromMailToMail.Enabled = False
        End If

        ' Panels are stacked at one position; the mode branches above choose which one is visible.
        freSendMail.Top = POS_TOP
        freMonitor.Top = POS_TOP
        freEncoder.Top = POS_TOP
        freSendMail.Left = POS_LEFT
        freMonitor.Left = POS_LEFT
        freEncoder.Left = POS_LEFT

        ' Initialize counters
        glbItemsFound = 0
        glbItemsSent = 0
        glbItemsFailed = 0
        ' Shows the zeroed counters before any scan runs.
        updateStats()

        ' Initialize popup messages
        glbToolTip.InitialDelay = 500
        glbToolTip.AutoPopDelay = 5000
        glbToolTip.SetToolTip(btnClearLog, "Clear log text")
        glbToolTip.SetToolTip(btnClearCounters, "Reset email counters")

    End Sub

    ''' <summary>
    ''' Releasing any mouse button on the tray icon restores the window in monitor mode; other modes
    ''' ignore it.
    ''' </summary>
    Private Sub mailTrayIcon_MouseUp(sender As Object, e As MouseEventArgs) Handles mailTrayIcon.MouseUp
        ' Enble restore from tray
        If glbWorkingMode = MODE_MONITOR Then
            Me.Show()
            Me.WindowState = FormWindowState.Normal
        End If
    End Sub

    ''' <summary>
    ''' In monitor mode, minimizing hides the window and its taskbar button, leaving the tray icon
    ''' as the only way back.
    ''' </summary>
    Private Sub Form1_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' put in tray
        If glbWorkingMode = MODE_MONITOR Then
            If Me.WindowState = FormWindowState.Minimized Then
                Me.WindowState = FormWindowState.Minimized
                Me.ShowInTaskbar = False
                Me.Hide()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes a line, with a timestamp prefix unless addTimestamp is False, to the on-screen log in
    ''' the given colour and to a monthly file in a MailLog folder under the program folder. The
    ''' colour affects only the screen. The folder is created when it is missing, and each call
    ''' appends to the file on its own.
    ''' </summary>
    Private Sub addLog(ByVal logTxt As String, ByVal txtColor As Color, Optional ByVal addTimestamp As Boolean = True)
        If addTimestamp = True Then
            logTxt = Now().ToString("yyyy/MM/dd HH:mm:ss  ") & logTxt
        End If
        ' SelectionColor is set before AppendText so that the appended text takes this colour.
        rtxtLog.SelectionColor = txtColor
        rtxtLog.AppendText(logTxt & vbNewLine)

        'set the current file name and its path.
        Dim strFilePath As String = Application.StartupPath & "\MailLog\"
        'create the directory if it does not exist.
        If Not IO.Directory.Exists(strFilePath) Then
            IO.Directory.CreateDirectory(strFilePath)
        End If
        ' The file name is year and month digits, so each calendar month starts a new log file.
        strFilePath &= Now.ToString("yyyyMM") & ".log"

        IO.File.AppendAllText(strFilePath, logTxt & vbNewLine)
    End Sub

    Private Sub btnClearLog_Click(sender As Object, e As EventArgs) Handles btnClearLog.Click
        rtxtLog.Text = ""
    End Sub

    ''' <summary>
    ''' Counts glbNextEmailTimer down by the interval and stops at zero. Starting at 500 with a 100
    ''' ms interval, ticks give 400, 300, 200, 100, then 0, because 100 - 100 is not above 0.
    ''' </summary>
    Private Sub tmrFromMailToMail_Tick(sender As Object, e As EventArgs) Handles tmrFromMailToMail.Tick
        ' Reduce next mail timer
        If glbNextEmailTimer > 0 Then
            If glbNextEmailTimer - tmrFromMailToMail.Interval > 0 Then
                glbNextEmailTimer -= tmrFromMailToMail.Interval
            Else
                glbNextEmailTimer = 0
            End If
        End If
    End Sub

    ''' <summary>
    ''' One scan of the monitored folder. A new file gets a side card and its first send, a card
    ''' ending in a due SENDING line gets a retry, and any other file is left alone. Each file has
    ''' its own Try, so one bad file does not stop the rest.
    ''' </summary>
    Private Sub tmrMonitor_Tick(sender As Object, e As EventArgs) Handles tmrMonitor.Tick
        Dim tmrState As Boolean
        Dim iRetries, allowedRetries As Byte
        Dim retryAfterSec As Integer

        ' The timer is switched off for the whole scan so that DoEvents calls made during sends
        ' cannot start a nested scan; its earlier state is restored afterwards.
        tmrState = tmrMonitor.Enabled
        tmrMonitor.Enabled = False
        Dim found As Boolean
        found = False
        If glbTerminateSoftware = True Then
            ' Terminate was requested, nothing to monitor
        Else
            ' A missing folder skips the scan quietly; the counters are refreshed and the timer
            ' goes on.
            If IO.Directory.Exists(glbMonitoredPath) = True Then
                ' Valid directory
                Dim selPath As New IO.DirectoryInfo(glbMonitoredPath)
                Dim selFile As IO.FileInfo
                Dim sideFilePath, sideCardContent, sideCardTitle As String
                Dim sideCard(), sideCardRetries() As String
                Dim iRetryOption As Integer
                Dim tmpMoveTo, sideFileName As String
                Dim emailSentReturn As Integer

                ' GetFiles takes a snapshot of the matches, so files that arrive during the scan
                ' wait for the next tick.
                For Each selFile In selPath.GetFiles(glbMonitoredFiles)
                    Try
                        ' Keeps the window responsive between files; with the timer off, this
                        ' cannot start another scan.
                        Application.DoEvents()
                        Console.WriteLine(selFile.FullName)
                        ' With the pattern "*.svm", "jobs\a.svm" gives the card path
                        ' "jobs\a.side". sideFileName does the same for the bare name and is used
                        ' when the card is moved.
                        sideFilePath = selFile.FullName.Replace(glbMonitoredFiles.Replace("*", ""), ".side")
                        sideFileName = selFile.Name.Replace(glbMonitoredFiles.Replace("*", ""), ".side")

                        ' Each file starts at "do nothing"; only a new file (WAIT) or a due retry
                        ' (DELETE) leads to a send below.
                        iRetryOption = ONSENT_ERROR
                        iRetries = 0
                        allowedRetries = 0
                        retryAfterSec = 0
                        ' A file with exactly this name is a stop request: it is deleted, and the
                        ' form closes once the scan ends.
                        If selFile.Name = "TERMINATE_EMAILER.svm" Then
                            found = True
                            selFile.Delete()

                        Else
                            ' An existing card means the file has been tried before; its last line
                            ' decides whether it is tried again now.
                            If IO.File.Exists(sideFilePath) Then
                                ' Side Card file found! Means there is also a file to monitor
                                ' Check said exported file status
                                Console.WriteLine("Side Card File Found..")
                                sideCardContent = ""
                                sideCardTitle = ""
                                ' Every line is read and all non-SENDING lines are kept for
                                ' rewriting. The loop leaves sideCardTitle holding the last line
                                ' read, which is the status line checked next.
                                For Each sideCardTitle In IO.File.ReadLines(sideFilePath)
                                    If sideCardTitle.Substring(0, 8) <> "SENDING," Then
                                        sideCardContent &= sideCardTitle & vbNewLine    ' Write back all lines beside the last one that will be updated
                                    End If
                                Next

                                ' Only a card whose last line is SENDING is retried. A card ending
                                ' in FAIL leaves its job untouched on every later tick, and a
                                ' SENDING time still in the future waits for a later tick.
                                If sideCardTitle.Substring(0, 8) = "SENDING," Then
                                    ' Format: SENDING, Retries: 0/3, Next: Date time
                                    sideCard = sideCardTitle.Split(",")
                                    ' For example, "SENDING, Retries: 1/3, Next: <time>" splits on
                                    ' commas into three parts. Part 2 without "Next:" is parsed
                                    ' back as a time, and part 1 gives iRetries 1 and
                                    ' allowedRetries 3.
                                    If Convert.ToDateTime(sideCard(2).Replace("Next:", "").Trim()) <= Now() Then
                                        sideCardRetries = sideCard(1).Replace("Retries:", "").Trim().Split("/")
                                        iRetries = CByte(sideCardRetries(0))
                                        allowedRetries = CByte(sideCardRetries(1))
                                        ' DELETE here only marks "retry due" for the test below;
                                        ' the file's fate is decided by what sendMonitoredMail
                                        ' returns.
                                        iRetryOption = ONSENT_DELETE
                                    End If
                                End If
                            Else
                                ' Need to create Side Card file as this is a new file
                                Console.WriteLine("Side Card File NOT Found..")
                                ' A file with no card is new: it gets a card header and is counted
                                ' as found.
                                addLog("Found New mail file: " & selFile.Name, Color.Blue, True)
                                iRetryOption = ONSENT_WAIT
                                sideCardContent = "This is a side card file" & vbNewLine
                                sideCardContent &= "Used from the SmartView Emailer" & vbNewLine
                                sideCardContent &= "Created on " & Now & vbNewLine

                                INCRISE(glbItemsFound)
                            End If
                            ' Both a new file and a due retry are sent now; the outcome is added
                            ' to sideCardContent (header or kept lines) and written back.
                            If iRetryOption = ONSENT_WAIT Or iRetryOption = ONSENT_DELETE Then
                                tmpMoveTo = ""
                                addLog("Senting mail from file: """ & selFile.Name & """  Attempt: " & (iRetries + 1).ToString, Color.Blue, True)
                                ' Waits, pumping messages, until the gap after the previous send
                                ' has run out.
                                readyToSendNextEmail()
                                ' A job that cannot be read or addressed (a non-numeric port, a malformed address)
                                ' counts as a failed send, so its retries and side card follow.
                                Try
                                    ' On a first try, allowedRetries and retryAfterSec come back
                                    ' through ByRef from the job's -RETRIES and -RETRYAFTER, or
                                    ' stay 0 if those are absent. On a retry, the count read from
                                    ' the card is kept and the literal 1 is passed.
                                    If iRetryOption = ONSENT_WAIT Then
                                        ' Normal sent procedure, means look for side card for info
                                        emailSentReturn = sendMonitoredMail(selFile.FullName, tmpMoveTo, allowedRetries, retryAfterSec)
                                    Else
                                        ' Send with default values
                                        emailSentReturn = sendMonitoredMail(selFile.FullName, tmpMoveTo, 1, retryAfterSec)
                                    End If
                                Catch ex As Exception
                                    Console.WriteLine("*SENDING ERROR. " & ex.Message)
                                    emailSentReturn = ONSENT_ERROR
                                End Try

                                ' DELETE, MOVE and RENAME all mean the mail went out. After a WAIT
                                ' (sender busy) nothing is written, so a new file still has no
                                ' card and is found and counted again on the next tick.
                                If emailSentReturn = ONSENT_DELETE Then
                                    sideCardContent &= "Mail sent successfully. " & Now() & vbNewLine
                                    sideCardContent &= "SENT OK, Retries: " & iRetries.ToString & "/" & allowedRetries.ToString
                                    IO.File.WriteAllText(sideFilePath, sideCardContent)

                                    addLog("Mail sent from file: """ & selFile.Name & """. File Deleted", Color.DarkGreen, True)
                                    ' Both the job and its card are removed; the SENT OK card
                                    ' written just above does not survive this outcome.
                                    selFile.Delete()
                                    If IO.File.Exists(sideFilePath) Then
                                        IO.File.Delete(sideFilePath)
                                    End If
                                    INCRISE(glbItemsSent)
                                    ' Wait for next mail
                                    glbNextEmailTimer = NEXT_MAIL_DELAY

                                ElseIf emailSentReturn = ONSENT_MOVE Then
                                    ' The job and its card move to the -ONSENT-MOVE folder.
                                    ' sendMonitoredMail ends that path with a backslash so the
                                    ' file name can simply be appended, and the card keeps its
                                    ' SENT OK line there as a record.
                                    sideCardContent &= "Mail sent successfully. " & Now() & vbNewLine
                                    sideCardContent &= "SENT OK, Retries: " & iRetries.ToString & "/" & allowedRetries.ToString
                                    IO.File.WriteAllText(sideFilePath, sideCardContent)

                                    addLog("Mail sent from file: """ & selFile.Name & """. File Moved to: " & tmpMoveTo, Color.DarkGreen, True)
                                    If IO.Directory.Exists(tmpMoveTo) = False Then
                                        IO.Directory.CreateDirectory(tmpMoveTo)
                                    End If
                                    selFile.MoveTo(tmpMoveTo & selFile.Name)
                                    If IO.File.Exists(sideFilePath) Then
                                        IO.File.Move(sideFilePath, tmpMoveTo & sideFileName)
                                    End If
                                    INCRISE(glbItemsSent)
                                    ' Wait for next mail
                                    glbNextEmailTimer = NEXT_MAIL_DELAY

                                ElseIf emailSentReturn = ONSENT_RENAME Then
                                    ' Here tmpMoveTo is a full target path; a file already there
                                    ' is deleted first so the move can take its place, and then
                                    ' the card is removed.
                                    sideCardContent &= "Mail sent successfully. " & Now() & vbNewLine
                                    sideCardContent &= "SENT OK, Retries: " & iRetries.ToString & "/" & allowedRetries.ToString
                                    IO.File.WriteAllText(sideFilePath, sideCardContent)

                                    addLog("Mail sent from file: """ & selFile.Name & """. File Renamded: " & tmpMoveTo, Color.DarkGreen, True)
                                    If IO.File.Exists(tmpMoveTo) Then
                                        IO.File.Delete(tmpMoveTo)
                                    End If
                                    selFile.MoveTo(tmpMoveTo)
                                    If IO.File.Exists(sideFilePath) Then
                                        IO.File.Delete(sideFilePath)
                                    End If
                                    INCRISE(glbItemsSent)
                                    ' Wait for next mail
                                    glbNextEmailTimer = NEXT_MAIL_DELAY

                                ElseIf emailSentReturn = ONSENT_WAIT Then
                                    ' Means already busy
                                ElseIf emailSentReturn = ONSENT_ERROR Then
                                    ' Mail not sent, check retries
                                    addLog("Mail sent Failed from file: """ & selFile.Name & """", Color.Red, True)
                                    ' Example with -RETRIES 3 and -RETRYAFTER 60: the first
                                    ' failure gives iRetries 1, below 3, so the card ends with a
                                    ' SENDING line due 60 seconds later. After the third failure,
                                    ' 3 >= 3 writes FAIL and counts one failed item. Without
                                    ' -RETRIES, allowedRetries is 0, so the first failure is
                                    ' final.
                                    sideCardContent &= "Mail sent Failed. " & Now() & vbNewLine
                                    iRetries += 1
                                    If iRetries >= allowedRetries Then
                                        ' Give up, retries ends
                                        sideCardContent &= "FAIL, Retries: " & iRetries.ToString & "/" & allowedRetries.ToString
                                        INCRISE(glbItemsFailed)
                                    Else
                                        ' Update retry counter and next time to try
                                        sideCardContent &= "SENDING, Retries: " & iRetries.ToString & "/" & allowedRetries.ToString & ", Next: " & Now().AddSeconds(retryAfterSec).ToString
                                    End If
                                    ' The card is rewritten in full: the kept lines plus this
                                    ' attempt, with the status line last, which is the line the
                                    ' next tick reads.
                                    IO.File.WriteAllText(sideFilePath, sideCardContent)
                                    ' Wait for next mail
                                    glbNextEmailTimer = NEXT_MAIL_DELAY

                                End If

                            End If
                        End If
                    Catch ex As Exception
                        ' Any other failure (such as a move target that already exists) leaves this file as it
                        ' is, and the scan and the timer go on.
                        addLog("Error on file: """ & selFile.Name & """. " & ex.Message, Color.Red, True)
                    End Try
                Next

            End If

            ' Refreshes the counters after every scan, whether or not anything was sent.
            updateStats()

            ' Restores the state saved at the start.
            tmrMonitor.Enabled = tmrState
        End If
        ' A stop file or a pending terminate closes the form, and FormClosed then logs and hides
        ' the tray icon.
        If found = True Or glbTerminateSoftware = True Then
            ' Terminate decoder
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Copies the three counters into their text boxes as text.
    ''' </summary>
    Private Sub updateStats()
        txtItemsFound.Text = glbItemsFound
        txtItemsSent.Text = glbItemsSent
        txtItemsFailed.Text = glbItemsFailed
    End Sub

    Private Sub btnClearCounters_Click(sender As Object, e As EventArgs) Handles btnClearCounters.Click
        glbItemsFound = 0
        glbItemsSent = 0
        glbItemsFailed = 0
        updateStats()
    End Sub

    ''' <summary>
    ''' Adds one to whichever counter is passed by reference.
    ''' </summary>
    Private Sub INCRISE(ByRef incVal As Double)
        incVal += 1
    End Sub

    ''' <summary>
    ''' Busy-waits with DoEvents until glbNextEmailTimer reaches zero. Only tmrFromMailToMail ticks,
    ''' handled inside DoEvents, lower the value; that timer is enabled in monitor mode, the only
    ''' mode that calls this.
    ''' </summary>
    Private Sub readyToSendNextEmail()
        ' Check if it takes more time than to leave the Runnign mail procedure
        Do While glbNextEmailTimer > 0
            Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Reads command-line arguments in which each argument carries a key and its value together;
    ''' the key text is removed and the rest trimmed. Mode, monitor and report settings go straight
    ''' into shared fields. Mail settings are kept in locals with a found-mask, and a complete set
    ''' outside monitor and encoder modes sends one mail per recipient and closes the form.
    ''' </summary>
    Private Sub decodeArguments(args() As String)
        Dim tmpSmtpHost As String
        Dim tmpSmtpPort As Integer
        Dim tmpUser As String
        Dim tmpPasswordUE As String
        Dim tmpFrom As String
        Dim tmpDisplay As String
        ' 101 slots; each -TO fills the next one, counted by tmpSendersNum.
        Dim tmpTo(MAX_SENDERS) As String
        Dim tmpSubject, tmpBody As String
        Dim tmpSendersNum As Byte
        Dim tmpConfFile As String
        Dim tmpFoundItems As Integer
        Dim i As Integer

        ' Initialize values
        tmpSmtpHost = ""
        tmpSmtpPort = 0
        tmpUser = ""
        tmpPasswordUE = ""
        tmpFrom = ""
        tmpDisplay = ""

        For i = 0 To MAX_SENDERS
            tmpTo(i) = ""
        Next
        tmpSendersNum = 0
        tmpSubject = ""
        tmpBody = ""
        tmpFoundItems = 0

        ' Read Values
        For i = 0 To args.Count - 1
            ' Padding to at least 15 characters lets the fixed-length Substring tests below, up to
            ' 13 characters, run on short arguments without going past the end.
            If args(i).Length < 15 Then
                args(i) = args(i) & "               "
            End If
            ' Blank, ' and // arguments are skipped as comments. The tests below check prefixes in
            ' order, so -PASSWORDUE has to come before -PASSWORD, which it starts with.
            If args(i).Trim = "" Then
            ElseIf args(i).Trim.Substring(0, 1) = "'" Then
            ElseIf args(i).Trim.Substring(0, 2) = "//" Then
            ElseIf args(i).Trim.Substring(0, 4).ToUpper = "/GUI" Then   ' Probably configuration file
                ' Any argument starting with /GUI, in any case, keeps the program open after Load
                ' even when no mode is chosen. The keys below are matched case-sensitively at the
                ' start of the untrimmed argument.
                glbTerminateSoftware = False
            ElseIf args(i).Substring(0, 8) = "-ENCODER" Then
                glbWorkingMode = MODE_ENCODER
            ElseIf args(i).Substring(0, 12) = "-MONITORPATH" Then
                ' The path is taken as given, with any trailing backslash kept.
                glbMonitoredPath = args(i).Replace("-MONITORPATH", "").Trim
                If glbMonitoredPath.Substring(glbMonitoredPath.Length - 1, 1) = "\" Then
                    glbMonitoredPath = glbMonitoredPath
                End If
                ' Naming a path is what selects monitor mode.
                glbWorkingMode = MODE_MONITOR
            ElseIf args(i).Substring(0, 13) = "-MONITORFILES" Then
                glbMonitoredFiles = args(i).Replace("-MONITORFILES", "").Trim
            ElseIf args(i).Substring(0, 9) = "-SMTPHOST" Then
                tmpSmtpHost = args(i).Replace("-SMTPHOST", "").Trim
                tmpFoundItems = tmpFoundItems Or CONF_FOUND_SMTP_HOST
            ElseIf args(i).Substring(0, 9) = "-SMTPPORT" Then
                tmpSmtpPort = Convert.ToInt32(args(i).Replace("-SMTPPORT", "").Trim)
                tmpFoundItems = tmpFoundItems Or CONF_FOUND_SMTP_PORT
            ElseIf args(i).Substring(0, 5) = "-USER" Then
                tmpUser = args(i).Replace("-USER", "").Trim
                tmpFoundItems = tmpFoundItems Or CONF_FOUND_USER
            ElseIf args(i).Substring(0, 11) = "-PASSWORDUE" Then
                ' -PASSWORDUE carries the password as plain text; -PASSWORD carries the digit
                ' string made by bfEncryptCode and is decoded here.
                tmpPasswordUE = args(i).Replace("-PASSWORDUE", "").Trim
                tmpFoundItems = tmpFoundItems Or CONF_FOUND_PASSWORD
            ElseIf args(i).Substring(0, 9) = "-PASSWORD" Then
                tmpPasswordUE = bfDecryptCode(args(i).Replace("-PASSWORD", "").Trim)
                tmpFoundItems = tmpFoundItems Or CONF_FOUND_PASSWORD
            ElseIf args(i).Substring(0, 5) = "-FROM" Then
                tmpFrom = args(i).Replace("-FROM", "").Trim
                tmpFoundItems = tmpFoundItems Or CONF_FOUND_FROM
            ElseIf args(i).Substring(0, 6) = "-DNAME" Then
                tmpDisplay = args(i).Replace("-DNAME", "").Trim
                tmpFoundItems = tmpFoundItems Or CONF_FOUND_DISP_NAME
            ElseIf args(i).Substring(0, 3) = "-TO" Then
                ' Each -TO adds one recipient; the mask bit is the same however many are given.
                tmpTo(tmpSendersNum) = args(i).Replace("-TO", "").Trim
                tmpSendersNum += 1
                tmpFoundItems = tmpFoundItems Or CONF_FOUND_TO_MAIL
            ElseIf args(i).Substring(0, 8) = "-SUBJECT" Then
                tmpSubject = args(i).Replace("-SUBJECT", "").Trim
                tmpFoundItems = tmpFoundItems Or CONF_FOUND_SUBJECT
            ElseIf args(i).Substring(0, 5) = "-BODY" Then
                tmpBody = args(i).Replace("-BODY", "").Trim
                ' Lets a one-line argument hold several body lines, e.g. "Hi<br>Bye" becomes two
                ' lines.
                tmpBody = tmpBody.Replace("<br>", vbNewLine)
                tmpFoundItems = tmpFoundItems Or CONF_FOUND_BODY
            ElseIf args(i).Substring(0, 6) = "-FBODY" Then
                ' Add to string
                tmpBody &= vbNewLine & loadBodyFromFile(args(i).Replace("-FBODY", "").Trim)
                ' -FBODY adds a line break and the file's text to whatever body exists so far, so
                ' -BODY then -FBODY combine; a missing file adds only the line break.
                tmpFoundItems = tmpFoundItems Or CONF_FOUND_BODY
            ElseIf args(i).Substring(0, 11) = "-REPORTFILE" Then
                reportFile = args(i).Replace("-REPORTFILE", "").Trim
            ElseIf args(i).Substring(0, 6) = "-FCONF" Then
                ' Reads more settings from a file into the same locals and mask, so file and
                ' command-line settings merge. A later value overwrites an earlier one, except
                ' recipients, which accumulate.
                tmpConfFile = args(i).Replace("-FCONF", "").Trim
                loadConfigurationFromFile(tmpConfFile, tmpFoundItems, tmpSmtpHost, tmpSmtpPort, tmpUser, tmpPasswordUE, tmpFrom, tmpDisplay, tmpTo, tmpSendersNum, tmpSubject, tmpBody)
            End If
        Next

        ' Start sending email if found needed config...
        If (glbWorkingMode <> MODE_MONITOR And glbWorkingMode <> MODE_ENCODER) Then
            ' A one-shot send needs all nine bits: host, port, user, password, from, display name,
            ' at least one recipient, subject and body. If any is missing, nothing is sent and the
            ' mode stays as it is.
            If tmpFoundItems = 511 Then
                ' Load runs before the window is shown and Close ends it unseen, so it is not minimized
                ' here: under Mono that hangs, or makes Close throw.
                glbWorkingMode = MODE_SEND
                ' One mail per recipient, in order; each call blocks until its send ends, so
                ' activeSending is free again for the next.
                For i = 0 To tmpSendersNum - 1
                    sendMail(tmpSmtpHost, tmpSmtpPort, tmpUser, tmpPasswordUE, tmpFrom, tmpDisplay, tmpTo(i), tmpSubject, tmpBody)
                Next
                ' Ends the program straight after sending; FormClosed writes the closing log line.
                Me.Close()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads a UTF-8 settings file line by line, with the same keys as the command line, into the
    ''' caller's variables by reference, ORing bits into itemsFound. Returns 1 if the file existed
    ''' and 0 if not. Here -MONITORPATH does not switch to monitor mode, -ENCODER stops reading the
    ''' rest of the file, and -FBODY replaces the body instead of appending to it.
    ''' </summary>
    Private Function loadConfigurationFromFile(ByVal filePath As String, ByRef itemsFound As Integer, ByRef smtpHost As String, ByRef smtpPort As Integer, ByRef mUser As String, ByRef mPassword As String, ByRef fromMail As String, ByRef displayName As String, ByRef toMail() As String, ByRef sendersNum As Byte, ByRef mSubject As String, ByRef mBody As String) As Integer
        Dim tmpCommand As String

        If IO.File.Exists(filePath) = True Then
            Dim SR As New IO.StreamReader(filePath, System.Text.Encoding.UTF8)

            Do While SR.Peek <> -1
                tmpCommand = SR.ReadLine
                ' The same 15-character padding as in decodeArguments, so short lines survive the
                ' Substring tests.
                If tmpCommand.Length < 15 Then
                    tmpCommand = tmpCommand & "               "
                End If

                If tmpCommand.Trim = "" Then
                ElseIf tmpCommand.Trim.Substring(0, 1) = "'" Then
                ElseIf tmpCommand.Trim.Substring(0, 2) = "//" Then
                ElseIf tmpCommand.Substring(0, 12) = "-MONITORPATH" Then
                    glbMonitoredPath = tmpCommand.Replace("-MONITORPATH", "").Trim
                ElseIf tmpCommand.Substring(0, 13) = "-MONITORFILES" Then
                    glbMonitoredFiles = tmpCommand.Replace("-MONITORFILES", "").Trim
                ElseIf tmpCommand.Substring(0, 8) = "-ENCODER" Then
                    glbWorkingMode = MODE_ENCODER
                    ' The remaining lines are not read; the reader is still closed after the loop.
                    Exit Do     ' Just exit to display encoder form.
                ElseIf tmpCommand.Substring(0, 9) = "-SMTPHOST" Then
                    smtpHost = tmpCommand.Replace("-SMTPHOST", "").Trim
                    itemsFound = itemsFound Or CONF_FOUND_SMTP_HOST
                ElseIf tmpCommand.Substring(0, 9) = "-SMTPPORT" Then
                    smtpPort = Convert.ToInt32(tmpCommand.Replace("-SMTPPORT", "").Trim)
                    itemsFound = itemsFound Or CONF_FOUND_SMTP_PORT
                ElseIf tmpCommand.Substring(0, 5) = "-USER" Then
                    mUser = tmpCommand.Replace("-USER", "").Trim
                    itemsFound = itemsFound Or CONF_FOUND_USER
                ElseIf tmpCommand.Substring(0, 11) = "-PASSWORDUE" Then
                    mPassword = tmpCommand.Replace("-PASSWORDUE", "").Trim
                    itemsFound = itemsFound Or CONF_FOUND_PASSWORD
                ElseIf tmpCommand.Substring(0, 9) = "-PASSWORD" Then
                    mPassword = bfDecryptCode(tmpCommand.Replace("-PASSWORD", "").Trim)
                    itemsFound = itemsFound Or CONF_FOUND_PASSWORD
                ElseIf tmpCommand.Substring(0, 5) = "-FROM" Then
                    fromMail = tmpCommand.Replace("-FROM", "").Trim
                    itemsFound = itemsFound Or CONF_FOUND_FROM
                ElseIf tmpCommand.Substring(0, 6) = "-DNAME" Then
                    displayName = tmpCommand.Replace("-DNAME", "").Trim
                    itemsFound = itemsFound Or CONF_FOUND_DISP_NAME
                ElseIf tmpCommand.Substring(0, 3) = "-TO" Then
                    toMail(sendersNum) = tmpCommand.Replace("-TO", "").Trim
                    sendersNum += 1
                    itemsFound = itemsFound Or CONF_FOUND_TO_MAIL
                ElseIf tmpCommand.Substring(0, 8) = "-SUBJECT" Then
                    mSubject = tmpCommand.Replace("-SUBJECT", "").Trim
                    itemsFound = itemsFound Or CONF_FOUND_SUBJECT
                ElseIf tmpCommand.Substring(0, 5) = "-BODY" Then
                    mBody = tmpCommand.Replace("-BODY", "").Trim
                    mBody = mBody.Replace("<br>", vbNewLine)
                    itemsFound = itemsFound Or CONF_FOUND_BODY
                ElseIf tmpCommand.Substring(0, 6) = "-FBODY" Then
                    ' Add to string
                    mBody = loadBodyFromFile(tmpCommand.Replace("-FBODY", "").Trim)
                    itemsFound = itemsFound Or CONF_FOUND_BODY
                ElseIf tmpCommand.Substring(0, 11) = "-REPORTFILE" Then
                    reportFile = tmpCommand.Replace("-REPORTFILE", "").Trim
                End If

                Application.DoEvents()
            Loop

            SR.Close()

            ' Assigning to the function name sets its return value; 1 means the file was read.
            loadConfigurationFromFile = 1      ' Found
        Else
            loadConfigurationFromFile = 0
        End If
    End Function

    ''' <summary>
    ''' Reads one job file of "-KEY value" lines, sends it to each recipient and turns the result
    ''' into an ONSENT_ code for tmrMonitor_Tick. The ByRef parameters return the move or rename
    ''' target and the job's retry settings to the caller. A job must supply host, port, user,
    ''' password and at least one recipient; from address and display name fall back to the user
    ''' name.
    ''' </summary>
    Private Function sendMonitoredMail(ByVal filePath As String, Optional ByRef tmpMoveTo As String = "", Optional ByRef retries As Byte = 1, Optional ByRef retryAfter As Integer = 2) As Integer
        Dim tmpCommand As String

        Dim smtpHost As String
        Dim smtpPort As Integer
        Dim mUser As String
        Dim mPassword As String
        Dim fromMail As String
        Dim displayName As String
        Dim toMail(MAX_SENDERS) As String
        Dim mSubject As String
        Dim mBody As String
        Dim sendersNum As Byte
        Dim configFound As Integer
        Dim iRetryOption As Integer
        Dim sendMailReturn As Integer

        ' Initialize values
        smtpHost = ""
        smtpPort = 0
        mUser = ""
        mPassword = ""
        fromMail = ""
        displayName = ""

        For iTmp As Integer = 0 To MAX_SENDERS
            toMail(iTmp) = ""
        Next

        sendersNum = 0
        mSubject = ""
        mBody = ""
        ' Drops any report path left by the command line or the previous job, so only a job with
        ' its own -REPORTFILE gets result lines.
        reportFile = ""
        configFound = 0
        ' WAIT here stands for "no -ONSENT option given"; after a successful send it becomes
        ' DELETE.
        iRetryOption = ONSENT_WAIT

        If IO.File.Exists(filePath) Then
            Using SR As New IO.StreamReader(filePath, System.Text.Encoding.UTF8)

                Do While SR.Peek <> -1
                    tmpCommand = SR.ReadLine
                    ' The same padding as in the other readers; the longest test below takes 14
                    ' characters.
                    If tmpCommand.Length < 15 Then
                        tmpCommand = tmpCommand & "               "
                    End If

                    If tmpCommand.Trim = "" Then
                    ElseIf tmpCommand.Trim.Substring(0, 1) = "'" Then
                    ElseIf tmpCommand.Trim.Substring(0, 2) = "//" Then
                    ElseIf tmpCommand.Substring(0, 9) = "-SMTPHOST" Then
                        smtpHost = tmpCommand.Replace("-SMTPHOST", "").Trim
                        configFound = configFound Or CONF_FOUND_SMTP_HOST
                    ElseIf tmpCommand.Substring(0, 9) = "-SMTPPORT" Then
                        smtpPort = Convert.ToInt32(tmpCommand.Replace("-SMTPPORT", "").Trim)
                        configFound = configFound Or CONF_FOUND_SMTP_PORT
                    ElseIf tmpCommand.Substring(0, 5) = "-USER" Then
                        mUser = tmpCommand.Replace("-USER", "").Trim
                        configFound = configFound Or CONF_FOUND_USER
                    ElseIf tmpCommand.Substring(0, 11) = "-PASSWORDUE" Then
                        mPassword = tmpCommand.Replace("-PASSWORDUE", "").Trim
                        configFound = configFound Or CONF_FOUND_PASSWORD
                    ElseIf tmpCommand.Substring(0, 9) = "-PASSWORD" Then
                        mPassword = bfDecryptCode(tmpCommand.Replace("-PASSWORD", "").Trim)
                        configFound = configFound Or CONF_FOUND_PASSWORD
                    ElseIf tmpCommand.Substring(0, 5) = "-FROM" Then
                        fromMail = tmpCommand.Replace("-FROM", "").Trim
                        configFound = configFound Or CONF_FOUND_FROM
                    ElseIf tmpCommand.Substring(0, 6) = "-DNAME" Then
                        displayName = tmpCommand.Replace("-DNAME", "").Trim
                        configFound = configFound Or CONF_FOUND_DISP_NAME
                    ElseIf tmpCommand.Substring(0, 3) = "-TO" Then
                        toMail(sendersNum) = tmpCommand.Replace("-TO", "").Trim
                        sendersNum += 1
                        configFound = configFound Or CONF_FOUND_TO_MAIL
                    ElseIf tmpCommand.Substring(0, 8) = "-SUBJECT" Then
                        mSubject = tmpCommand.Replace("-SUBJECT", "").Trim
                        configFound = configFound Or CONF_FOUND_SUBJECT
                    ElseIf tmpCommand.Substring(0, 5) = "-BODY" Then
                        mBody = tmpCommand.Replace("-BODY", "").Trim
                        mBody = mBody.Replace("<br>", vbNewLine)
                        configFound = configFound Or CONF_FOUND_BODY
                    ElseIf tmpCommand.Substring(0, 6) = "-FBODY" Then
                        ' Add to string
                        mBody = loadBodyFromFile(tmpCommand.Replace("-FBODY", "").Trim)
                        configFound = configFound Or CONF_FOUND_BODY
                    ElseIf tmpCommand.Substring(0, 8) = "-RETRIES" Then
                        ' These two are sent back to the caller through ByRef and do not count
                        ' toward the required settings.
                        retries = CByte(tmpCommand.Replace("-RETRIES", "").Trim)
                    ElseIf tmpCommand.Substring(0, 11) = "-RETRYAFTER" Then
                        retryAfter = CInt(tmpCommand.Replace("-RETRYAFTER", "").Trim)
                    ElseIf tmpCommand.Substring(0, 11) = "-REPORTFILE" Then
                        reportFile = tmpCommand.Replace("-REPORTFILE", "").Trim
                        configFound = configFound Or CONF_FOUND_REPORT_FILE
                    ElseIf tmpCommand.Substring(0, 12) = "-ONSENT-MOVE" Then
                        ' Adds a trailing backslash when missing, e.g. "done" becomes "done\", so
                        ' the caller can append a file name. Among the three -ONSENT options, the
                        ' last one in the file wins.
                        tmpMoveTo = tmpCommand.Replace("-ONSENT-MOVE", "").Trim
                        If tmpMoveTo.Substring(tmpMoveTo.Length - 1, 1) <> "\" Then
                            tmpMoveTo &= "\"
                        End If
                        iRetryOption = ONSENT_MOVE
                    ElseIf tmpCommand.Substring(0, 14) = "-ONSENT-REMANE" Then
                        ' The value is the full path the sent job file is moved to under its new
                        ' name.
                        tmpMoveTo = tmpCommand.Replace("-ONSENT-REMANE", "").Trim
                        iRetryOption = ONSENT_RENAME
                    ElseIf tmpCommand.Substring(0, 14) = "-ONSENT-REMOVE" Then
                        ' Asks for the job and its card to be deleted after sending, the same as
                        ' giving no -ONSENT option.
                        iRetryOption = ONSENT_DELETE
                    End If

                    Application.DoEvents()
                Loop

            End Using

            ' Start sending email if found needed config...
            If ((configFound And CONF_FOUND_SMTP_HOST) > 0 And (configFound And CONF_FOUND_SMTP_PORT) > 0 And (configFound And CONF_FOUND_USER) > 0 And (configFound And CONF_FOUND_PASSWORD) > 0 And (configFound And CONF_FOUND_TO_MAIL) > 0) Then
                ' Only host, port, user, password and a recipient are required; subject and body
                ' may be empty.
                Console.WriteLine("Sending mail...")
                ' Complete missing elements
                If (configFound And CONF_FOUND_FROM) = 0 Then
                    ' The from address and display name default to the login user.
                    fromMail = mUser
                End If
                If (configFound And CONF_FOUND_DISP_NAME) = 0 Then
                    displayName = mUser
                End If
                addLog("Body size: " & Len(mBody) & ", subject size: " & Len(mSubject), Color.DarkMagenta)
                ' Each recipient is sent separately, and sendMailReturn keeps only the last call's
                ' result, so the job's outcome is the last recipient's.
                For iLoop As Integer = 0 To sendersNum - 1
                    sendMailReturn = sendMail(smtpHost, smtpPort, mUser, mPassword, fromMail, displayName, toMail(iLoop), mSubject, mBody)
                Next

                ' MAIL_SENT returns the job's chosen disposal, and CANCELED or FAILED count as a
                ' failed try. The only other value sendMail returns is MAIL_OCCUPIED, which asks
                ' the caller to try later.
                If (sendMailReturn = MAIL_SENT) Then
                    ' Mail sent successfully
                    If iRetryOption = ONSENT_WAIT Then
                        ' Means not try to overconfigure side card
                        iRetryOption = ONSENT_DELETE
                    End If
                    sendMonitoredMail = iRetryOption
                ElseIf sendMailReturn = MAIL_CANCELED Or sendMailReturn = MAIL_FAILED Then
                    ' Mail sent failed, proceed with Alarm
                    sendMonitoredMail = ONSENT_ERROR
                Else
                    ' Already sending, wait to try again
                    sendMonitoredMail = ONSENT_WAIT
                End If
            Else
                ' Missing required settings count as a failed try, and so does a missing job file
                ' below.
                sendMonitoredMail = ONSENT_ERROR
            End If
        Else
            sendMonitoredMail = ONSENT_ERROR
        End If
    End Function

    ''' <summary>
    ''' Returns the whole UTF-8 text of the file, or an empty string if the file does not exist.
    ''' ReadToEnd takes everything at once, so the loop runs once for a non-empty file and not at
    ''' all for an empty one.
    ''' </summary>
    Private Function loadBodyFromFile(ByVal filePath As String) As String
        Dim mBody As String = ""

        If IO.File.Exists(filePath) = True Then
            Dim SR As New IO.StreamReader(filePath, System.Text.Encoding.UTF8)

            Do While SR.Peek <> -1
                mBody = SR.ReadToEnd
                Application.DoEvents()
            Loop

            SR.Close()
        End If

        loadBodyFromFile = mBody
    End Function

    ''' <summary>
    ''' Completion handler for SmtpClient.SendAsync. It writes the shared mailSent, and that change
    ''' is what ends the wait loop in sendMail.
    ''' </summary>
    Private Shared Sub SendCompletedCallback(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs)
        ' Get the unique identifier for this asynchronous operation.
        Dim token As String = CType(e.UserState, String)

        If e.Cancelled Then
            Console.WriteLine("[{0}] Send canceled.", token)
            mailSent = MAIL_CANCELED
        End If
        If Not (e.Error Is Nothing) Then
            Console.WriteLine("[{0}] {1}", token, e.Error.ToString())
            mailSent = MAIL_FAILED
        Else
            Console.WriteLine("Message sent.")
            mailSent = MAIL_SENT
        End If

    End Sub

    ''' <summary>
    ''' Accepts a server certificate only when the platform reports no policy errors; sendMail
    ''' installs it as the process-wide validation callback.
    ''' </summary>
    Public Function ValidateServerCertificate(sender As Object, certification As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
        Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
    End Function

    ''' <summary>
    ''' Empties the manual send panel's fields; each mode calls it except the one-shot send.
    ''' </summary>
    Private Sub clearUI()
        txtHost.Text = ""
        txtPort.Text = ""
        txtUser.Text = ""
        txtCode.Text = ""
        txtFrom.Text = ""
        txtDisplayLabel.Text = ""
        txtTo.Text = ""
        txtSubject.Text = ""
        txtMessage.Text = ""
    End Sub

    ''' <summary>
    ''' Sends one mail from the manual panel's fields. The port text is converted with ToInt16, so
    ''' "587" works while "70000" or non-digits throw before sendMail is called.
    ''' </summary>
    Private Sub btnSendMail_Click(sender As Object, e As EventArgs) Handles btnSendMail.Click
        Dim smtpHost As String = txtHost.Text.Trim
        Dim smtpPort As Integer = Convert.ToInt16(txtPort.Text.Trim)
        Dim mUser As String = txtUser.Text.Trim
        Dim mPassword As String = txtCode.Text.Trim
        Dim fromMail As String = txtFrom.Text.Trim
        Dim displayName As String = txtDisplayLabel.Text.Trim
        Dim toMail As String = txtTo.Text.Trim
        Dim mSubject As String = txtSubject.Text
        Dim mBody As String = txtMessage.Text

        sendMail(smtpHost, smtpPort, mUser, mPassword, fromMail, displayName, toMail, mSubject, mBody)

    End Sub

    ''' <summary>
    ''' Sends one message and returns only when it is done. It builds the client and message, starts
    ''' SendAsync, then pumps DoEvents until SendCompletedCallback moves mailSent off MAIL_WAITING,
    ''' and returns that MAIL_ status. If another send is still active, which DoEvents makes
    ''' possible through UI events, it returns MAIL_OCCUPIED without sending.
    ''' </summary>
    Private Function sendMail(ByVal smtpHost As String, ByVal smtpPort As Integer, ByVal mUser As String, ByVal mPassword As String, ByVal fromMail As String, ByVal displayName As String, ByVal toMail As String, ByVal mSubject As String, ByVal mBody As String) As Integer
        Dim retCode As Integer

        If activeSending = False Then
            ' Reset before starting, so the wait loop below ends only when this send reports.
            mailSent = MAIL_WAITING

            Dim client As New System.Net.Mail.SmtpClient(smtpHost, smtpPort)
            Dim m_from As New System.Net.Mail.MailAddress(fromMail, displayName, System.Text.Encoding.UTF8)
            Dim m_to As New System.Net.Mail.MailAddress(toMail)
            ' Set only now: a malformed address throws above and must not leave the flag set.
            activeSending = True

            'Then you create a mail message object:
            Dim theMail As New System.Net.Mail.MailMessage(m_from, m_to)

            'Then build the theMail message:
            theMail.Body = mBody
            theMail.BodyEncoding = System.Text.Encoding.UTF8
            theMail.Subject = mSubject
            theMail.SubjectEncoding = System.Text.Encoding.UTF8

            AddHandler client.SendCompleted, New System.Net.Mail.SendCompletedEventHandler(AddressOf SendCompletedCallback)

            ' Add credentials if the SMTP server requires them.
            client.UseDefaultCredentials = False
            client.Credentials = New System.Net.NetworkCredential(mUser, mPassword)
            ' Secure connection is always requested, so the server has to offer it on the given
            ' port.
            client.EnableSsl = True
            ' This callback is set for the whole process, not just this client.
            System.Net.ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf ValidateServerCertificate)

            Dim userState As String = ""
            Console.WriteLine("Sending...")
            lblSendingStatus.Text = "Sending..."
            Try
                ' If SendAsync throws at once, mailSent is set to FAILED directly so that the loop
                ' below does not wait.
                client.SendAsync(theMail, userState)
            Catch ex As Exception
                Console.WriteLine("*SENDING ERROR (" & Err.Number.ToString & "). " & Err.Description)
                mailSent = MAIL_FAILED
            End Try

            ' DoEvents lets the completion callback and other UI events run while this waits.
            Do While mailSent = MAIL_WAITING
                Application.DoEvents()
            Loop
            Try
                client.SendAsyncCancel()
            Catch ex As InvalidOperationException
                ' Mono throws here once the send has completed. .NET Framework just returns.
            End Try
            theMail.Dispose()
            client.Dispose()
            ' Released only after cleanup, so a new send cannot start while this client is still
            ' open.
            activeSending = False

            ' After sending 
            Console.WriteLine("END. (" & mailSent & ")")
            lblSendingStatus.Text = "END. (" & errorCodeMsg(mailSent) & ")"
            ' One line per send, e.g. "Result: Sent OK", appended through writeInFile.
            If reportFile <> "" Then
                writeInFile(reportFile, "Result: " & errorCodeMsg(mailSent))
            End If

            retCode = mailSent
        Else
            Console.WriteLine("Already sending an other mail!")
            retCode = MAIL_OCCUPIED
        End If

        sendMail = retCode
    End Function

    ''' <summary>
    ''' Appends one line to fName, creating the file when it does not exist; the existence check
    ''' only chooses the console message.
    ''' </summary>
    Private Sub writeInFile(ByVal fName As String, ByVal rText As String)
        Dim fi As New IO.FileInfo(fName)
        If fi.Exists = True Then
            Console.WriteLine("Update existing file")
        Else
            Console.WriteLine("Create file")
        End If

        ' FileMode.Append opens the file for writing at its end and creates it if absent.
        Dim fs As New IO.FileStream(fName, IO.FileMode.Append)
        Dim sw As New IO.StreamWriter(fs)
        sw.WriteLine(rText)
        sw.Close()
        fs.Close()
    End Sub
    ''' <summary>
    ''' Encodes the free text and shows each box's character count in its tooltip; the encoded text
    ''' has three digits per byte, so its length is a multiple of 3.
    ''' </summary>
    Private Sub btnEncode_Click(sender As Object, e As EventArgs) Handles btnEncode.Click
        txtEncoded.Text = bfEncryptCode(txtFreeText.Text)
        glbToolTip.SetToolTip(txtFreeText, "Size: " & Len(txtFreeText.Text))
        glbToolTip.SetToolTip(txtEncoded, "Size: " & Len(txtEncoded.Text))
    End Sub

    Private Sub btnDecode_Click(sender As Object, e As EventArgs) Handles btnDecode.Click
        txtFreeText.Text = bfDecryptCode(txtEncoded.Text)
        glbToolTip.SetToolTip(txtFreeText, "Size: " & Len(txtFreeText.Text))
        glbToolTip.SetToolTip(txtEncoded, "Size: " & Len(txtEncoded.Text))
    End Sub

    ''' <summary>
    ''' Encrypts the string with the BlowFish class, using eKey when given and a fixed key
    ''' otherwise. Each character becomes one byte through Asc, and the result is decimal text with
    ''' three zero-padded digits per output byte, so bytes 7, 42 and 255 become "007042255".
    ''' </summary>
    Public Function bfEncryptCode(ByVal codeStr As String, Optional ByVal eKey As String = "") As String
        Dim bfArray(), encBfArray() As Byte
        Dim bfCode As String
        Dim i As Integer
        Dim tmpEKey As String

        If eKey <> "" Then
            tmpEKey = eKey
        Else
            tmpEKey = "Microsoft Windows %1"
        End If
        Dim bfEngine As New BlowFish(tmpEKey)

        ReDim bfArray(Len(codeStr) - 1)
        For i = 0 To Len(codeStr) - 1
            bfArray(i) = Asc(codeStr.Substring(i, 1))
        Next

        encBfArray = bfEngine.EncodeBytes(bfArray)
        bfCode = ""

        For i = 0 To UBound(encBfArray)
            ' Right of "000" and the number pads to three digits, e.g. 5 gives "0005" and then
            ' "005".
            bfCode &= Strings.Right("000" & encBfArray(i), 3)
        Next

        bfEncryptCode = bfCode
        bfEngine = Nothing
    End Function

    ''' <summary>
    ''' Reverses bfEncryptCode with the same key. It splits the digit string into 3-digit groups,
    ''' turns each into a byte with Val, decrypts the bytes, and maps each byte back to a character
    ''' with Chr. Returns an empty string when DecodeBytes returns Nothing.
    ''' </summary>
    Public Function bfDecryptCode(ByVal codeStr As String, Optional ByVal eKey As String = "") As String
        Dim bfArray(), encBfArray() As Byte
        Dim bfCode As String
        Dim i As Integer
        Dim tmpEKey As String

        If eKey <> "" Then
            tmpEKey = eKey
        Else
            tmpEKey = "Microsoft Windows %1"
        End If
        Dim bfEngine As New BlowFish(tmpEKey)

        ' Len / 3 is floating-point division that ReDim and the loop convert to an integer; 9
        ' characters give indexes 0 to 2.
        ReDim encBfArray(Len(codeStr) / 3 - 1)
        For i = 0 To Len(codeStr) / 3 - 1
            ' Mid is 1-based: group i starts at character i*3+1, so group 1 covers characters 4 to
            ' 6.
            encBfArray(i) = Val(Mid(codeStr, i * 3 + 1, 3))
        Next

        bfArray = bfEngine.DecodeBytes(encBfArray)
        ' When the decoder returns no array, the result is an empty string rather than an error.
        If bfArray Is Nothing Then
            bfDecryptCode = ""
        Else
            bfCode = ""

            For i = 0 To UBound(bfArray)
                bfCode &= Chr(bfArray(i))
            Next

            bfDecryptCode = bfCode
        End If
        bfEngine = Nothing
    End Function

End Class
