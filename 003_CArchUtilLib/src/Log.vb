Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Every archive event goes to Archive.log under gsWorkingFolderRoot. Anything that cannot be
''' written there falls back to ApplicationLogEvent.
''' </summary>
Module Log
    ''' -------------------------------------------------------------------------
    ''' <summary>
    ''' Open the Archive.log file for this execution of the application
    ''' </summary>
    ''' <remarks>
    ''' The Archive.log file will only be opened once the ou sub working folder is 
    ''' verified to be present or created.
    ''' </remarks>
    ''' -------------------------------------------------------------------------
    Friend Function ArchiveOpen() As Boolean

        ' This flag records that CreateText succeeded, so the handler only closes a writer that
        ' this call opened.
        Dim bLogCreated = False

        ' Only the drive root of the local working folder is tested. gsWorkingFolderRoot itself is
        ' created below if it is absent.
        If System.IO.Directory.Exists(System.IO.Directory.GetDirectoryRoot(gsLocalWorkingFolder)) Then
            Try
                If Not System.IO.Directory.Exists(gsWorkingFolderRoot) Then _
                    System.IO.Directory.CreateDirectory(gsWorkingFolderRoot)

                gsArchiveLog = gsWorkingFolderRoot & "\Archive.log"

                ' A read-only Archive.log would make CreateText throw, so its attributes are reset
                ' first.
                If System.IO.File.Exists(gsArchiveLog) Then _
                    System.IO.File.SetAttributes(gsArchiveLog, FileAttributes.Normal)

                ' CreateText truncates the file, so each run starts a new log instead of appending
                ' to the last one.
                gstrmArchiveLog = System.IO.File.CreateText(gsArchiveLog)

                bLogCreated = True

                gstrmArchiveLog.WriteLine("Bill Dalvovio's DDL Archive Utility")
                gstrmArchiveLog.WriteLine("Registered Company: " & gsLicensedCompany)
                gstrmArchiveLog.WriteLine("Primary User: " & gsLicensedUser)
                gstrmArchiveLog.Flush()
                ' The writer is closed after the header because ArchiveLogEvent reopens the file
                ' on every call.
                gstrmArchiveLog.Close()

                ' gsArchiveLog has to be set before this call, because ArchiveLogEvent writes to
                ' that path.
                ArchiveLogEvent("Begin Archive of SQL Server: " & gsSelectedSQLServer)

                Return True

            Catch ex As Exception

                If bLogCreated Then
                    gstrmArchiveLog.Close()
                End If
                ApplicationLogEvent("Archive.Log file", ex.Message)

                Return False

            End Try
        Else
            ApplicationLogEvent("Archive.Log file", _
                "Local Working Folder: " & gsLocalWorkingFolder & vbCrLf & _
                "Could not be found.")

            Return False
        End If

    End Function

    ''' -------------------------------------------------------------------------
    ''' <summary>
    ''' Logs the event in the Archive.log file
    ''' </summary>
    ''' <param name="sMessage">Message to be logged</param>
    ''' -------------------------------------------------------------------------
    Friend Function ArchiveLogEvent(ByVal sMessage As String) As Boolean

        Try
            System.IO.File.SetAttributes(gsArchiveLog, FileAttributes.Normal)

            ' Opening, writing and closing for each message keeps no stream open between events.
            ' Every line reaches disk even if the run stops early.
            gstrmArchiveLog = System.IO.File.AppendText(gsArchiveLog)

            ' The timestamp uses the current culture's date format.
            gstrmArchiveLog.Write(DateTime.Now.ToString)
            gstrmArchiveLog.Write(" : ")
            gstrmArchiveLog.WriteLine(sMessage)

            gstrmArchiveLog.Flush()
            gstrmArchiveLog.Close()

            Return True

        Catch ex As Exception

            If Not gstrmArchiveLog Is Nothing Then gstrmArchiveLog.Close()
            ' The unwritten message itself goes to the fallback so that it is not lost.
            ApplicationLogEvent("ArchiveLogEvent", sMessage)

            Return False

        End Try

    End Function

    ''' -------------------------------------------------------------------------
    ''' <summary>
    ''' This function logs an error event in the event log and/or issues a 
    ''' message box, depending on the execution mode.  This is a general 
    ''' procedure for reporting, unexpected events in the application and in 
    ''' particular boundary conditions. 
    ''' </summary>
    ''' <param name="sSubSource">Used to pass the unique message source identifier</param>
    ''' <param name="sMessage">Variable length message passed to user or event log</param>
    ''' <returns>Always returns false as it is assumed that these events cause
    ''' the program to be aborted</returns>
    ''' -------------------------------------------------------------------------
    Friend Function ApplicationLogEvent(ByVal sSubSource As String, ByVal sMessage As String) As Boolean

        ' Mode 0 shows a dialog and mode 1 writes the event log. Any other value reports nothing.
        ' No return value is assigned, so the function always returns False.
        If giExecutionMode = 0 Then
            MessageBox.Show("Unexpected application state (" & sSubSource & ")" & vbCrLf & _
                "SQLServer: " & gsSelectedSQLServer & vbCrLf & _
                sMessage, "Bill Dalvovio's DDL Archive Utility")
        End If

        If giExecutionMode = 1 Then
            ' Create the event log if not already created
            If Not System.Diagnostics.EventLog.SourceExists("ArchiveUtility") Then
                ' Registering a new event source needs administrative rights. Without them this
                ' call throws, and the exception leaves this function.
                System.Diagnostics.EventLog.CreateEventSource("ArchiveUtility", "Application")
            End If

            ' Write a few entries to the event log.
            Dim xEventLog As New System.Diagnostics.EventLog()
            xEventLog.Source = "ArchiveUtility"
            xEventLog.WriteEntry("Unexpected application state (" & sSubSource & ")" & vbCrLf & _
                "SQLServer: " & gsSelectedSQLServer & vbCrLf & _
                sMessage, EventLogEntryType.Error, 100)
            xEventLog.Dispose()
        End If

    End Function

End Module
