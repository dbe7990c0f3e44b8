Imports System.IO

' Runs the built programs the way their users start them: under Mono, in the output folder.
Public Module TestHelpers

    Public ReadOnly Property BinFolder() As String
        Get
            Return Path.GetDirectoryName(GetType(TestHelpers).Assembly.Location)
        End Get
    End Property

    ' A new empty folder under the system's temporary folder.
    Public Function NewFolder(ByVal sName As String) As String
        Dim sFolder As String = Path.Combine(Path.GetTempPath(), "archtests", sName & "-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        Directory.CreateDirectory(sFolder)
        Return sFolder
    End Function

    ' Runs a program of the output folder under Mono and gives what it printed; the event log
    ' goes to sEventLog.
    Public Function RunProgram(ByVal sExe As String, ByVal sArguments As String, ByVal sEventLog As String) As String
        Dim oInfo As New ProcessStartInfo("mono", sExe & " " & sArguments)
        oInfo.WorkingDirectory = BinFolder
        oInfo.UseShellExecute = False
        oInfo.RedirectStandardOutput = True
        oInfo.EnvironmentVariables("MONO_IOMAP") = "all"
        oInfo.EnvironmentVariables("MONO_EVENTLOG_TYPE") = "local:" & sEventLog
        Using oProcess As Process = Process.Start(oInfo)
            Dim sOutput As String = oProcess.StandardOutput.ReadToEnd()
            oProcess.WaitForExit()
            Return sOutput
        End Using
    End Function

    ' Every entry written to a local event log folder, as text.
    Public Function EventLogText(ByVal sEventLog As String) As String
        If Not Directory.Exists(sEventLog) Then Return ""
        Return String.Join(vbLf, Directory.GetFiles(sEventLog, "*", SearchOption.AllDirectories).Select(Function(f) File.ReadAllText(f)))
    End Function

End Module
