''' <summary>
''' What the tests share: the SMTP stand-in of stubs/, the program started as its users start it
''' (mono prjMail.exe), and Form1 started in this process through the program's own Main.
''' </summary>
<CollectionDefinition("mail")>
Public Class MailCollection
    Implements ICollectionFixture(Of SmtpStandIn)
End Class

Public Class SmtpStandIn
    Implements IDisposable
    Public Const User As String = "me@example.com"
    Public Const Password As String = "secret"
    Public ReadOnly Port As Integer
    Public ReadOnly MailDir As String = Path.Combine(Path.GetTempPath(), "prjMail-mails-" & Guid.NewGuid().ToString("N"))
    Private ReadOnly server As Process

    Public Sub New()
        ' The send window reads the port as an Int16, so it is taken below 32768.
        Port = 20000 + New Random().Next(10000)
        Dim script As String = Path.Combine(Harness.RepoRoot, "stubs", "smtp_server.py")
        Dim start As New ProcessStartInfo("/usr/bin/python3", String.Format("""{0}"" {1} {2} {3} ""{4}""", script, Port, User, Password, MailDir))
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        server = Process.Start(start)
        Assert.Equal("ready", server.StandardOutput.ReadLine())
    End Sub

    ''' <summary>The mails received since the last call, each with its envelope recipients first.</summary>
    Public Function TakeMails() As String()
        Dim names() As String = Directory.GetFiles(MailDir, "*.eml")
        Array.Sort(names)
        Dim mails() As String = names.Select(Function(name) File.ReadAllText(name)).ToArray()
        For Each name As String In names
            File.Delete(name)
        Next
        Return mails
    End Function

    ''' <summary>The body of a received mail, decoded.</summary>
    Public Shared Function Body(mail As String) As String
        Dim encoded As String = mail.Substring(mail.IndexOf(vbCrLf & vbCrLf)).Trim()
        Return Text.Encoding.UTF8.GetString(Convert.FromBase64String(encoded))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        server.Kill()
        server.WaitForExit()
    End Sub
End Class

Public Module Harness
    Public ReadOnly ProgramDir As String = AppDomain.CurrentDomain.BaseDirectory

    Public Function RepoRoot() As String
        Dim folder As String = ProgramDir
        Do Until Directory.Exists(Path.Combine(folder, "stubs"))
            folder = Path.GetDirectoryName(folder.TrimEnd("/"c))
        Loop
        Return folder
    End Function

    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "prjMail-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>The month's log beside prjMail.exe, or beside the test host for a Form1 run in this process.</summary>
    Public Function LogFile(Optional exeFolder As String = Nothing) As String
        Return Path.Combine(If(exeFolder, ProgramDir), "MailLog", Now.ToString("yyyyMM") & ".log")
    End Function

    ''' <summary>The length of the log file now, to read what is written after it with LogSince.</summary>
    Public Function LogMark() As Long
        Return If(File.Exists(LogFile()), New FileInfo(LogFile()).Length, 0)
    End Function

    Public Function LogSince(mark As Long) As String
        If Not File.Exists(LogFile()) Then Return ""
        Using reader As New FileStream(LogFile(), FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            reader.Seek(mark, SeekOrigin.Begin)
            Return New StreamReader(reader).ReadToEnd()
        End Using
    End Function

    ''' <summary>The "-KEY value" tokens of a send through the stand-in, recipients and extra keys added.</summary>
    Public Function SendKeys(mail As SmtpStandIn, password As String, ParamArray extra() As String) As String()
        Return {"-SMTPHOST localhost", "-SMTPPORT " & mail.Port, "-USER " & SmtpStandIn.User, password,
                "-FROM " & SmtpStandIn.User, "-DNAME Test Sender"}.Concat(extra).ToArray()
    End Function

    ''' <summary>Starts the program as its users do; returns its process, running.</summary>
    Public Function StartProgram(ParamArray args() As String) As Process
        Dim tokens = {Path.Combine(ProgramDir, "prjMail.exe")}.Concat(args).Select(Function(a) """" & a & """")
        Dim start As New ProcessStartInfo("mono", String.Join(" ", tokens))
        start.UseShellExecute = False
        start.RedirectStandardOutput = True
        start.EnvironmentVariables("MONO_IOMAP") = "all"
        Dim program As Process = Process.Start(start)
        program.BeginOutputReadLine()
        Return program
    End Function

    ''' <summary>Runs the program to its end, which it must reach by itself; returns its exit code.</summary>
    Public Function RunProgram(ParamArray args() As String) As Integer
        Using program As Process = StartProgram(args)
            If Not program.WaitForExit(60000) Then
                program.Kill()
                Assert.Fail("the program did not end by itself")
            End If
            Return program.ExitCode
        End Using
    End Function

    Public Function WaitFor(condition As Func(Of Boolean), Optional seconds As Integer = 30) As Boolean
        Dim limit As Date = Now.AddSeconds(seconds)
        Do Until condition()
            If Now > limit Then Return False
            Threading.Thread.Sleep(100)
        Loop
        Return True
    End Function

    Private ReadOnly formStarts As New Concurrent.BlockingCollection(Of String())
    Private formThread As Threading.Thread

    ''' <summary>
    ''' Runs the program's own Main with these arguments, as the program starts, and returns its
    ''' Form1 once loaded and shown. Act on it only through OnForm. Every Main runs on one thread:
    ''' Mono hands each send's completion to the thread that made the first control.
    ''' </summary>
    Public Function StartForm(ParamArray args() As String) As prjMail.Form1
        If formThread Is Nothing Then
            formThread = New Threading.Thread(Sub()
                                                  For Each programArgs As String() In formStarts.GetConsumingEnumerable()
                                                      prjMail.My.MyApplication.Main(programArgs)
                                                  Next
                                              End Sub)
            formThread.SetApartmentState(Threading.ApartmentState.STA)
            formThread.IsBackground = True
            formThread.Start()
        End If
        formStarts.Add(args)
        Dim form As prjMail.Form1 = Nothing
        Assert.True(WaitFor(Function()
                                form = Application.OpenForms.OfType(Of prjMail.Form1)().FirstOrDefault()
                                Return form IsNot Nothing
                            End Function), "Form1 was not shown")
        Return form
    End Function

    Private passwordCodeCache As String

    ''' <summary>The stand-in's password as the encoder window (-ENCODER) codes it, for -PASSWORD.</summary>
    Public Function PasswordCode() As String
        If passwordCodeCache Is Nothing Then
            Dim form As prjMail.Form1 = StartForm("-ENCODER")
            passwordCodeCache = OnForm(form, Function()
                                                 form.txtFreeText.Text = SmtpStandIn.Password
                                                 ClickButton(form.btnEncode)
                                                 Return form.txtEncoded.Text
                                             End Function)
            CloseForm(form)
        End If
        Return passwordCodeCache
    End Function

    ''' <summary>A click on the button as the mouse gives it: Click is raised even where Mono reports the window hidden.</summary>
    Public Sub ClickButton(button As Button)
        GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(button, {EventArgs.Empty})
    End Sub

    Public Sub OnForm(form As Form, action As Action)
        form.Invoke(action)
    End Sub

    Public Function OnForm(Of T)(form As Form, value As Func(Of T)) As T
        Return CType(form.Invoke(value), T)
    End Function

    Public Sub CloseForm(form As Form)
        OnForm(form, Sub() form.Close())
        Assert.True(WaitFor(Function() Not Application.OpenForms.OfType(Of prjMail.Form1)().Any()))
    End Sub
End Module
