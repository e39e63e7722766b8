''' <summary>
''' With no arguments the program must log "Start as Nothing!", end by itself with exit code 0
''' within 15 seconds, and close with its final log line.
''' </summary>
<Collection("mail")>
Public Class StartTests
    <Fact>
    Public Sub NoArgumentsLogsNothingToDoAndEndsByItself()
        Dim mark As Long = LogMark()
        Dim started As Date = Now
        Assert.Equal(0, RunProgram())
        Assert.True(Now - started < TimeSpan.FromSeconds(15), "it should end at the first monitor tick")
        Dim log As String = LogSince(mark)
        Assert.Contains("Start as Nothing!", log)
        Assert.EndsWith("Shoftware closed", log.TrimEnd())
    End Sub
End Class
