Imports Xunit

' The console program's command-line checks, through the real ArchCon.exe.
Public Class ArchConTests

    <Fact>
    Public Sub NoArgumentsPrintsUsageToConsoleAndEventLog()
        Dim sLog As String = NewFolder("evlog")
        Dim sOutput As String = RunProgram("ArchCon.exe", "", sLog)
        Assert.Equal("usage: [path]\ArchCon /S[Server] [/E | /U[SQLLogin] /P[password]]", sOutput.Trim())
        Assert.Contains("Archive Utility Console Message.", EventLogText(sLog))
    End Sub

    ''' <summary>
    ''' Each line is wrong in its own way: an unknown switch, a server name holding a semicolon, and
    ''' a SQL login given together with the trusted /E switch, with and without a password.
    ''' </summary>
    <Theory>
    <InlineData("/X")>
    <InlineData("/Ssrv;drop")>
    <InlineData("/Ssrv /Ulogin /E")>
    <InlineData("/Ssrv /Ulogin /Psecret /E")>
    Public Sub BadLineIsRejectedWithUsage(ByVal sLine As String)
        Dim sLog As String = NewFolder("evlog")
        Dim sOutput As String = RunProgram("ArchCon.exe", sLine, sLog)
        ' The echoed line shows the password as five asterisks; lines without /Psecret pass
        ' through Replace unchanged.
        Assert.StartsWith("Invalid command line. (" & sLine.Replace("/Psecret", "/P*****") & ")", sOutput)
        Assert.Contains("usage: [path]\ArchCon", sOutput)
        Assert.DoesNotContain("Archive in Progress", sOutput)
        Assert.Contains("Archive Utility Console Error.", EventLogText(sLog))
        Assert.DoesNotContain("secret", sOutput & EventLogText(sLog))
    End Sub

End Class
