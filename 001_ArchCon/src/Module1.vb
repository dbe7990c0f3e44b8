' Reads switches from the process command line, checks them against the usage pattern, and passes
' the server and login choice to the archive object's Archive_Main. Bad input is reported on the
' console and in the Application event log, and nothing is archived. While the archive runs, its
' ActionChange events print as an indented progress trace, and the archive object is disposed
' afterwards.
Option Explicit On
Option Strict On
Imports CArchUtilLib


Module Module1
    Private WithEvents mArchive As New CArchive
    Private sUsage As String = "usage: [path]\ArchCon /S[Server] [/E | /U[SQLLogin] /P[password]]"

    Public Sub Main()
        Dim blnOK, blnTrusted As Boolean
        Dim sSearchChar As String = "/"
        Dim sCommand As String
        Dim sSrvr As String
        Dim iCount As Short
        Dim sTmp As String
        Dim aCmd As String()

        Dim iExecutionMode As Short
        Dim sLogin As String
        Dim sPwd As String
        Dim sParam As String

        ' Only dashes that follow a space become slashes, so a leading dash is handled separately
        ' below.
        sCommand = Replace(Microsoft.VisualBasic.Command(), " -", " /", 1, -1, CompareMethod.Binary)

        ' Parses the switches and assigns values to variables
        If sCommand Is Nothing Then
            WriteEventLogEntry(sUsage, "Info")
            Return
        End If

        If Left(Trim(sCommand), 1) = "-" Then
            sCommand = "/" & Mid(sCommand, 2)
        End If

        ' Element 0 holds any text before the first slash, and each later element is one switch
        ' with its value: "/SSRV1 /Usa /Pxyz" gives UBound 3 with "SSRV1 ", "Usa " and "Pxyz".
        aCmd = sCommand.Split(sSearchChar.ToCharArray)

        ' A semicolon anywhere, or no /S switch, rejects the whole line.
        If InStr(sCommand, ";") > 0 Or _
            InStr(UCase(sCommand), "/S") = 0 Then
            blnOK = False
        Else

            ' One to three switches are accepted, and a trusted login is the default until /U
            ' appears.
            If UBound(aCmd) > 0 And UBound(aCmd) < 4 Then
                blnTrusted = True
                blnOK = True

                iExecutionMode = 1

                For iCount = 1 To CShort(UBound(aCmd))
                    sParam = aCmd(iCount)
                    If UCase(Left(sParam, 1)) = "S" Then
                        sSrvr = Trim(Mid(sParam, 2))
                    ElseIf UCase(Left(sParam, 1)) = "U" And (UBound(aCmd) = 2 Or UBound(aCmd) = 3) Then
                        sLogin = Trim(Mid(sParam, 2))
                        blnTrusted = False
                    ElseIf UCase(Left(sParam, 1)) = "P" And (UBound(aCmd) = 3) Then
                        sPwd = Trim(Mid(sParam, 2))
                    ElseIf UCase(Left(sParam, 1)) = "E" And (UBound(aCmd) = 2) Then
                        blnTrusted = True
                    Else
                        blnOK = False
                    End If

                    ' A login combined with trusted mode, such as /E after /U, fails the line.
                    If blnTrusted And sLogin <> Nothing Then
                        blnOK = False
                    End If
                Next
            End If
        End If

        ' Errors out if too many args or unknown arg is found
        If Not blnOK Then
            ' Usage will be displayed
            ' The password after /P is masked, so it reaches neither the console nor the event log.
            sTmp = "Invalid command line. (" & Regex.Replace(sCommand, "(?i)(?<=/P)[^/]*?(?=\s*(/|$))", "*****") & ")" & vbCrLf & vbCrLf & _
                    Space(2) & sUsage

            WriteEventLogEntry(sTmp, "Error")
            Exit Sub
        End If

        Console.WriteLine("Archive in Progress")
        Try
            ' Failures are logged, not rethrown, and Finally disposes the archive object on either
            ' path.
            mArchive.Archive_Main(iExecutionMode, sSrvr, blnTrusted, sLogin, sPwd)
            Console.WriteLine("Archive Complete")
        Catch ex As Exception
            WriteEventLogEntry(ex.Message, "Error")
        Finally
            mArchive.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Type picks the indentation: none for Action, one tab for Level and two for Detail, while
    ''' other types print nothing.
    ''' </summary>
    Private Sub mArchive_ActionChange(ByVal [Action] As String, ByVal Type As String, ByRef Cancel As Boolean) Handles mArchive.ActionChange
        If Type = "Action" Then
            Console.WriteLine([Action])
        ElseIf Type = "Level" Then
            Console.WriteLine(vbTab & [Action])
        ElseIf Type = "Detail" Then
            Console.WriteLine(vbTab & vbTab & [Action])
        End If
    End Sub

    Private Sub WriteEventLogEntry(ByVal message As String, Optional ByVal sType As String = "Error")
        ' Every message reaches the console, but only Error (event ID 100) and Info (ID 0) also
        ' reach the event log.
        Console.WriteLine(message)

        If Not EventLog.SourceExists("ArchiveUtility") Then
            EventLog.CreateEventSource("ArchiveUtility", "Application")
        End If
        Dim myLog As EventLog = New EventLog()
        myLog.Source = "ArchiveUtility"
        If sType = "Error" Then
            myLog.WriteEntry("Archive Utility Console Error." & vbCrLf & message, EventLogEntryType.Error, 100)
        ElseIf sType = "Info" Then
            myLog.WriteEntry("Archive Utility Console Message." & vbCrLf & message, EventLogEntryType.Information, 0)
        End If
        myLog.Dispose()
    End Sub

End Module
