<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.btnSendMail = New System.Windows.Forms.Button()
        Me.txtFrom = New System.Windows.Forms.TextBox()
        Me.txtTo = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txtMessage = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txtHost = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txtPort = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.txtSubject = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txtCode = New System.Windows.Forms.TextBox()
        Me.txtUser = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.txtDisplayLabel = New System.Windows.Forms.TextBox()
        Me.lblSendingStatus = New System.Windows.Forms.Label()
        Me.freEncoder = New System.Windows.Forms.GroupBox()
        Me.btnDecode = New System.Windows.Forms.Button()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.txtEncoded = New System.Windows.Forms.TextBox()
        Me.txtFreeText = New System.Windows.Forms.TextBox()
        Me.btnEncode = New System.Windows.Forms.Button()
        Me.freSendMail = New System.Windows.Forms.GroupBox()
        Me.freMonitor = New System.Windows.Forms.GroupBox()
        Me.lblStarted = New System.Windows.Forms.Label()
        Me.btnClearLog = New System.Windows.Forms.Button()
        Me.btnClearCounters = New System.Windows.Forms.Button()
        Me.rtxtLog = New System.Windows.Forms.RichTextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.txtItemsFailed = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.txtItemsSent = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.txtItemsFound = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.txtMonitoredFiles = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.txtMonitoredPath = New System.Windows.Forms.TextBox()
        Me.tmrMonitor = New System.Windows.Forms.Timer(Me.components)
        Me.mailTrayIcon = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.tmrFromMailToMail = New System.Windows.Forms.Timer(Me.components)
        Me.freEncoder.SuspendLayout()
        Me.freSendMail.SuspendLayout()
        Me.freMonitor.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnSendMail
        '
        Me.btnSendMail.Location = New System.Drawing.Point(239, 327)
        Me.btnSendMail.Name = "btnSendMail"
        Me.btnSendMail.Size = New System.Drawing.Size(83, 28)
        Me.btnSendMail.TabIndex = 0
        Me.btnSendMail.Text = "Send mail"
        Me.btnSendMail.UseVisualStyleBackColor = True
        '
        'txtFrom
        '
        Me.txtFrom.Location = New System.Drawing.Point(81, 130)
        Me.txtFrom.Name = "txtFrom"
        Me.txtFrom.Size = New System.Drawing.Size(241, 20)
        Me.txtFrom.TabIndex = 1
        Me.txtFrom.Text = "notification@sample.example"
        '
        'txtTo
        '
        Me.txtTo.Location = New System.Drawing.Point(81, 182)
        Me.txtTo.Name = "txtTo"
        Me.txtTo.Size = New System.Drawing.Size(241, 20)
        Me.txtTo.TabIndex = 2
        Me.txtTo.Text = "rnd3@sample.example"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(14, 133)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(33, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "From:"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(14, 185)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(23, 13)
        Me.Label2.TabIndex = 4
        Me.Label2.Text = "To:"
        '
        'txtMessage
        '
        Me.txtMessage.Location = New System.Drawing.Point(81, 265)
        Me.txtMessage.Multiline = True
        Me.txtMessage.Name = "txtMessage"
        Me.txtMessage.Size = New System.Drawing.Size(241, 56)
        Me.txtMessage.TabIndex = 5
        Me.txtMessage.Text = "Testing Mail" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Mail from vb.net software!" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) &
    "With SSL enabled."
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(14, 28)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 13)
        Me.Label3.TabIndex = 7
        Me.Label3.Text = "Mail server:"
        '
        'txtHost
        '
        Me.txtHost.Location = New System.Drawing.Point(81, 25)
        Me.txtHost.Name = "txtHost"
        Me.txtHost.Size = New System.Drawing.Size(143, 20)
        Me.txtHost.TabIndex = 6
        Me.txtHost.Text = "mail.sample.example"
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(237, 28)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(29, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Port:"
        '
        'txtPort
        '
        Me.txtPort.Location = New System.Drawing.Point(272, 25)
        Me.txtPort.Name = "txtPort"
        Me.txtPort.Size = New System.Drawing.Size(50, 20)
        Me.txtPort.TabIndex = 8
        Me.txtPort.Text = "587"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(14, 242)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(46, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Subject:"
        '
        'txtSubject
        '
        Me.txtSubject.Location = New System.Drawing.Point(81, 239)
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Size = New System.Drawing.Size(241, 20)
        Me.txtSubject.TabIndex = 10
        Me.txtSubject.Text = "Test Mail"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(14, 268)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(56, 13)
        Me.Label6.TabIndex = 12
        Me.Label6.Text = "Mail Body:"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(14, 80)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(35, 13)
        Me.Label7.TabIndex = 16
        Me.Label7.Text = "Code:"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(14, 54)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(32, 13)
        Me.Label8.TabIndex = 15
        Me.Label8.Text = "User:"
        '
        'txtCode
        '
        Me.txtCode.Location = New System.Drawing.Point(81, 77)
        Me.txtCode.Name = "txtCode"
        Me.txtCode.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtCode.Size = New System.Drawing.Size(241, 20)
        Me.txtCode.TabIndex = 14
        Me.txtCode.Text = "PASSWORD_PLACEHOLDER"
        '
        'txtUser
        '
        Me.txtUser.Location = New System.Drawing.Point(81, 51)
        Me.txtUser.Name = "txtUser"
        Me.txtUser.Size = New System.Drawing.Size(241, 20)
        Me.txtUser.TabIndex = 13
        Me.txtUser.Text = "notification@sample.example"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(14, 159)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(57, 13)
        Me.Label9.TabIndex = 18
        Me.Label9.Text = "Display lbl:"
        '
        'txtDisplayLabel
        '
        Me.txtDisplayLabel.Location = New System.Drawing.Point(81, 156)
        Me.txtDisplayLabel.Name = "txtDisplayLabel"
        Me.txtDisplayLabel.Size = New System.Drawing.Size(241, 20)
        Me.txtDisplayLabel.TabIndex = 17
        Me.txtDisplayLabel.Text = "NotificationVB.NET"
        '
        'lblSendingStatus
        '
        Me.lblSendingStatus.AutoSize = True
        Me.lblSendingStatus.Location = New System.Drawing.Point(11, 352)
        Me.lblSendingStatus.Name = "lblSendingStatus"
        Me.lblSendingStatus.Size = New System.Drawing.Size(43, 13)
        Me.lblSendingStatus.TabIndex = 19
        Me.lblSendingStatus.Text = "Status.."
        '
        'freEncoder
        '
        Me.freEncoder.Controls.Add(Me.btnDecode)
        Me.freEncoder.Controls.Add(Me.Label12)
        Me.freEncoder.Controls.Add(Me.Label11)
        Me.freEncoder.Controls.Add(Me.Label10)
        Me.freEncoder.Controls.Add(Me.txtEncoded)
        Me.freEncoder.Controls.Add(Me.txtFreeText)
        Me.freEncoder.Controls.Add(Me.btnEncode)
        Me.freEncoder.Location = New System.Drawing.Point(705, 12)
        Me.freEncoder.Name = "freEncoder"
        Me.freEncoder.Size = New System.Drawing.Size(332, 176)
        Me.freEncoder.TabIndex = 25
        Me.freEncoder.TabStop = False
        Me.freEncoder.Text = "Encode Password"
        Me.freEncoder.Visible = False
        '
        'btnDecode
        '
        Me.btnDecode.Location = New System.Drawing.Point(241, 79)
        Me.btnDecode.Name = "btnDecode"
        Me.btnDecode.Size = New System.Drawing.Size(77, 21)
        Me.btnDecode.TabIndex = 31
        Me.btnDecode.Text = "<- Decode"
        Me.btnDecode.UseVisualStyleBackColor = True
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Label12.Location = New System.Drawing.Point(15, 144)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(242, 26)
        Me.Label12.TabIndex = 30
        Me.Label12.Text = "NOTE!" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Use this to encode the password for" &
    " the mail utility" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(14, 109)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(53, 13)
        Me.Label11.TabIndex = 29
        Me.Label11.Text = "Encoded:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(14, 29)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(57, 13)
        Me.Label10.TabIndex = 28
        Me.Label10.Text = "Plain Text:"
        '
        'txtEncoded
        '
        Me.txtEncoded.Location = New System.Drawing.Point(77, 106)
        Me.txtEncoded.Name = "txtEncoded"
        Me.txtEncoded.Size = New System.Drawing.Size(241, 20)
        Me.txtEncoded.TabIndex = 27
        '
        'txtFreeText
        '
        Me.txtFreeText.Location = New System.Drawing.Point(77, 26)
        Me.txtFreeText.Name = "txtFreeText"
        Me.txtFreeText.Size = New System.Drawing.Size(241, 20)
        Me.txtFreeText.TabIndex = 26
        '
        'btnEncode
        '
        Me.btnEncode.Location = New System.Drawing.Point(241, 52)
        Me.btnEncode.Name = "btnEncode"
        Me.btnEncode.Size = New System.Drawing.Size(77, 21)
        Me.btnEncode.TabIndex = 25
        Me.btnEncode.Text = "Encode ->"
        Me.btnEncode.UseVisualStyleBackColor = True
        '
        'freSendMail
        '
        Me.freSendMail.Controls.Add(Me.txtHost)
        Me.freSendMail.Controls.Add(Me.btnSendMail)
        Me.freSendMail.Controls.Add(Me.lblSendingStatus)
        Me.freSendMail.Controls.Add(Me.txtFrom)
        Me.freSendMail.Controls.Add(Me.Label9)
        Me.freSendMail.Controls.Add(Me.txtTo)
        Me.freSendMail.Controls.Add(Me.txtDisplayLabel)
        Me.freSendMail.Controls.Add(Me.Label1)
        Me.freSendMail.Controls.Add(Me.Label7)
        Me.freSendMail.Controls.Add(Me.Label2)
        Me.freSendMail.Controls.Add(Me.Label8)
        Me.freSendMail.Controls.Add(Me.txtMessage)
        Me.freSendMail.Controls.Add(Me.txtCode)
        Me.freSendMail.Controls.Add(Me.Label3)
        Me.freSendMail.Controls.Add(Me.txtUser)
        Me.freSendMail.Controls.Add(Me.txtPort)
        Me.freSendMail.Controls.Add(Me.Label6)
        Me.freSendMail.Controls.Add(Me.Label4)
        Me.freSendMail.Controls.Add(Me.Label5)
        Me.freSendMail.Controls.Add(Me.txtSubject)
        Me.freSendMail.Location = New System.Drawing.Point(15, 12)
        Me.freSendMail.Name = "freSendMail"
        Me.freSendMail.Size = New System.Drawing.Size(332, 377)
        Me.freSendMail.TabIndex = 26
        Me.freSendMail.TabStop = False
        Me.freSendMail.Text = "Send mail"
        '
        'freMonitor
        '
        Me.freMonitor.Controls.Add(Me.lblStarted)
        Me.freMonitor.Controls.Add(Me.btnClearLog)
        Me.freMonitor.Controls.Add(Me.btnClearCounters)
        Me.freMonitor.Controls.Add(Me.rtxtLog)
        Me.freMonitor.Controls.Add(Me.Label18)
        Me.freMonitor.Controls.Add(Me.txtItemsFailed)
        Me.freMonitor.Controls.Add(Me.Label17)
        Me.freMonitor.Controls.Add(Me.txtItemsSent)
        Me.freMonitor.Controls.Add(Me.Label16)
        Me.freMonitor.Controls.Add(Me.txtItemsFound)
        Me.freMonitor.Controls.Add(Me.Label15)
        Me.freMonitor.Controls.Add(Me.Label14)
        Me.freMonitor.Controls.Add(Me.txtMonitoredFiles)
        Me.freMonitor.Controls.Add(Me.Label13)
        Me.freMonitor.Controls.Add(Me.txtMonitoredPath)
        Me.freMonitor.Location = New System.Drawing.Point(367, 12)
        Me.freMonitor.Name = "freMonitor"
        Me.freMonitor.Size = New System.Drawing.Size(332, 343)
        Me.freMonitor.TabIndex = 27
        Me.freMonitor.TabStop = False
        Me.freMonitor.Text = "Monitor"
        Me.freMonitor.Visible = False
        '
        'lblStarted
        '
        Me.lblStarted.AutoSize = True
        Me.lblStarted.ForeColor = System.Drawing.Color.DarkGray
        Me.lblStarted.Location = New System.Drawing.Point(13, 327)
        Me.lblStarted.Name = "lblStarted"
        Me.lblStarted.Size = New System.Drawing.Size(82, 13)
        Me.lblStarted.TabIndex = 43
        Me.lblStarted.Text = "Monitor Started:"
        '
        'btnClearLog
        '
        Me.btnClearLog.Location = New System.Drawing.Point(295, 294)
        Me.btnClearLog.Name = "btnClearLog"
        Me.btnClearLog.Size = New System.Drawing.Size(21, 21)
        Me.btnClearLog.TabIndex = 42
        Me.btnClearLog.Text = "C"
        Me.btnClearLog.UseVisualStyleBackColor = True
        '
        'btnClearCounters
        '
        Me.btnClearCounters.Location = New System.Drawing.Point(244, 104)
        Me.btnClearCounters.Name = "btnClearCounters"
        Me.btnClearCounters.Size = New System.Drawing.Size(74, 42)
        Me.btnClearCounters.TabIndex = 41
        Me.btnClearCounters.Text = "Reset Counters"
        Me.btnClearCounters.UseVisualStyleBackColor = True
        '
        'rtxtLog
        '
        Me.rtxtLog.BackColor = System.Drawing.Color.White
        Me.rtxtLog.Location = New System.Drawing.Point(16, 192)
        Me.rtxtLog.Name = "rtxtLog"
        Me.rtxtLog.ReadOnly = True
        Me.rtxtLog.Size = New System.Drawing.Size(300, 123)
        Me.rtxtLog.TabIndex = 28
        Me.rtxtLog.Text = ""
        Me.rtxtLog.WordWrap = False
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(15, 142)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(66, 13)
        Me.Label18.TabIndex = 40
        Me.Label18.Text = "Items Failed:"
        '
        'txtItemsFailed
        '
        Me.txtItemsFailed.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.txtItemsFailed.Location = New System.Drawing.Point(110, 139)
        Me.txtItemsFailed.Name = "txtItemsFailed"
        Me.txtItemsFailed.ReadOnly = True
        Me.txtItemsFailed.Size = New System.Drawing.Size(92, 20)
        Me.txtItemsFailed.TabIndex = 39
        Me.txtItemsFailed.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(15, 116)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(60, 13)
        Me.Label17.TabIndex = 38
        Me.Label17.Text = "Items Sent:"
        '
        'txtItemsSent
        '
        Me.txtItemsSent.BackColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.txtItemsSent.Location = New System.Drawing.Point(110, 113)
        Me.txtItemsSent.Name = "txtItemsSent"
        Me.txtItemsSent.ReadOnly = True
        Me.txtItemsSent.Size = New System.Drawing.Size(92, 20)
        Me.txtItemsSent.TabIndex = 37
        Me.txtItemsSent.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(15, 90)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(68, 13)
        Me.Label16.TabIndex = 36
        Me.Label16.Text = "Items Found:"
        '
        'txtItemsFound
        '
        Me.txtItemsFound.BackColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.txtItemsFound.Location = New System.Drawing.Point(110, 87)
        Me.txtItemsFound.Name = "txtItemsFound"
        Me.txtItemsFound.ReadOnly = True
        Me.txtItemsFound.Size = New System.Drawing.Size(92, 20)
        Me.txtItemsFound.TabIndex = 35
        Me.txtItemsFound.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label15
        '
        Me.Label15.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Label15.Location = New System.Drawing.Point(17, 174)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(300, 18)
        Me.Label15.TabIndex = 34
        Me.Label15.Text = "Logs"
        Me.Label15.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(15, 55)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(31, 13)
        Me.Label14.TabIndex = 32
        Me.Label14.Text = "Files:"
        '
        'txtMonitoredFiles
        '
        Me.txtMonitoredFiles.Location = New System.Drawing.Point(77, 52)
        Me.txtMonitoredFiles.Name = "txtMonitoredFiles"
        Me.txtMonitoredFiles.Size = New System.Drawing.Size(241, 20)
        Me.txtMonitoredFiles.TabIndex = 31
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(15, 29)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(39, 13)
        Me.Label13.TabIndex = 30
        Me.Label13.Text = "Folder:"
        '
        'txtMonitoredPath
        '
        Me.txtMonitoredPath.Location = New System.Drawing.Point(77, 26)
        Me.txtMonitoredPath.Name = "txtMonitoredPath"
        Me.txtMonitoredPath.Size = New System.Drawing.Size(241, 20)
        Me.txtMonitoredPath.TabIndex = 29
        '
        'tmrMonitor
        '
        Me.tmrMonitor.Interval = 1000
        '
        'mailTrayIcon
        '
        Me.mailTrayIcon.Icon = CType(resources.GetObject("mailTrayIcon.Icon"), System.Drawing.Icon)
        Me.mailTrayIcon.Text = "NotifyIcon1"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(360, 403)
        Me.Controls.Add(Me.freMonitor)
        Me.Controls.Add(Me.freSendMail)
        Me.Controls.Add(Me.freEncoder)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Form1"
        Me.freEncoder.ResumeLayout(False)
        Me.freEncoder.PerformLayout()
        Me.freSendMail.ResumeLayout(False)
        Me.freSendMail.PerformLayout()
        Me.freMonitor.ResumeLayout(False)
        Me.freMonitor.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents btnSendMail As System.Windows.Forms.Button
    Friend WithEvents txtFrom As System.Windows.Forms.TextBox
    Friend WithEvents txtTo As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtMessage As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtHost As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtPort As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txtCode As System.Windows.Forms.TextBox
    Friend WithEvents txtUser As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtDisplayLabel As System.Windows.Forms.TextBox
    Friend WithEvents lblSendingStatus As System.Windows.Forms.Label
    Friend WithEvents freEncoder As System.Windows.Forms.GroupBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtEncoded As System.Windows.Forms.TextBox
    Friend WithEvents txtFreeText As System.Windows.Forms.TextBox
    Friend WithEvents btnEncode As System.Windows.Forms.Button
    Friend WithEvents freSendMail As System.Windows.Forms.GroupBox
    Friend WithEvents freMonitor As System.Windows.Forms.GroupBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents txtMonitoredPath As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents txtMonitoredFiles As System.Windows.Forms.TextBox
    Friend WithEvents tmrMonitor As System.Windows.Forms.Timer
    Friend WithEvents mailTrayIcon As System.Windows.Forms.NotifyIcon
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents txtItemsFailed As System.Windows.Forms.TextBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents txtItemsSent As System.Windows.Forms.TextBox
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents txtItemsFound As System.Windows.Forms.TextBox
    Friend WithEvents rtxtLog As System.Windows.Forms.RichTextBox
    Friend WithEvents btnClearLog As System.Windows.Forms.Button
    Friend WithEvents btnClearCounters As System.Windows.Forms.Button
    Friend WithEvents btnDecode As System.Windows.Forms.Button
    Friend WithEvents lblStarted As System.Windows.Forms.Label
    Friend WithEvents tmrFromMailToMail As System.Windows.Forms.Timer

End Class
