Imports System.IO

Module License
    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Check the code provided in gsLicenseCode to determine if it is a valid 
    ''' license key.
    ''' </summary>
    ''' <returns>True if code is a valid key</returns>
    ''' <remarks>
    ''' License is based upon the following fields:
    '''    1) Licensing Company (State the Utility as being truely unlicensed, if both company
    '''       name and user name are blank, consider this a state in which the Utility may work
    '''       for a 30 day trial)
    '''    2) Licensee Individual Name
    '''    3) SQL Server for which you wish to archive (each license holds for a single server)
    ''' </remarks>
    ''' -----------------------------------------------------------------------------
    Friend Function CheckLicense() As Boolean

        Dim oVSSDatabase As New SourceSafeTypeLib.VSSDatabase
        Dim bSQLTimeValid As Boolean = True
        Dim bSrvConfigValid As Boolean = True
        Dim bLicenseKeyValid As Boolean = True
        Dim bVSSConfigValid As Boolean = True
        Dim iKey1 As Short
        Dim lKey1 As Long
        Dim lKey3 As Long
        Dim lKey4 As Long
        Dim sLicenseKey As String
        Dim oVSSServerItem As SourceSafeTypeLib.VSSItem
        Dim oVSSItem As SourceSafeTypeLib.VSSItem
        Dim oVSSVersion As SourceSafeTypeLib.VSSVersion
        Dim oSQLServer As SQLDMO.SQLServer2 = New SQLDMO.SQLServer2Class
        Dim oSQLDB As SQLDMO.Database2
        Dim oSQLTbl As SQLDMO.Table2
        Dim sMessage As String

        ' Check to see if this is an invalid and expired Trial Version of the software
        '  Expiration is set to test creation date of the working folder created during initial login
        If Len(gsLicensedCompany) = 0 And Len(gsLicensedUser) = 0 And gsLicenseCode = "Unlicensed Trial Software" Then
            ' This is an expiration check and shouldn't be performed during command execution
            ' (which is a licensed feature)
            If giExecutionMode = 1 Then
                ' Trial use is refused without a message when unattended.
                CheckLicense = False
            Else
                ' Assume the user wants to start the Utility in 'Trial' Mode.

                gsLicensedCompany = "Unlicensed Trial Software"
                gsLicensedUser = "Unlicensed Trial Software"

                ' Limit the total time allowed to test the product
                If DateDiff(DateInterval.Day, Directory.GetCreationTime(gsWorkingFolderRoot), Today) > 30 Then
                    bSQLTimeValid = False
                End If

                ' Before we are going to allow the program to trial, we first look for an indication that 
                ' they are using the project within a real environment most companies would consider 
                ' reasonable under this form of agreement.  This agreement allows each dev/dba a 30 day
                ' trial of the utility.  Anytime an SQL Server with 'real-world' objects is encountered,
                ' this license is to be terminated

                Try
                    If gbSQLUseTrusted Then
                        oSQLServer.LoginSecure = True
                        oSQLServer.Connect(gsSelectedSQLServer)
                    Else
                        oSQLServer.Connect(gsSelectedSQLServer, gsSQLLoginName, gsSQLPassword)
                    End If

                    For Each oSQLDB In oSQLServer.Databases
                        ' Only the database named "admin" is examined, and the Exit For after the
                        ' table loop ends the search there. Any one of the three tables older than
                        ' 30 days fails the check.
                        If oSQLDB.Name = "admin" Then
                            For Each oSQLTbl In oSQLDB.Tables
                                If oSQLTbl.Name = "ArchUtilDBConfig" Then
                                    ' CDate parses CreateDate using the current culture.
                                    If DateDiff(DateInterval.Day, CDate(oSQLTbl.CreateDate), Today) > 30 Then
                                        bSrvConfigValid = False
                                        Exit For
                                    End If
                                End If
                                If oSQLTbl.Name = "ArchUtilSrvConfig" Then
                                    If DateDiff(DateInterval.Day, CDate(oSQLTbl.CreateDate), Today) > 30 Then
                                        bSrvConfigValid = False
                                        Exit For
                                    End If
                                End If
                                If oSQLTbl.Name = "ArchUtilChanges" Then
                                    If DateDiff(DateInterval.Day, CDate(oSQLTbl.CreateDate), Today) > 30 Then
                                        bSrvConfigValid = False
                                        Exit For
                                    End If
                                End If
                            Next
                            Exit For
                        End If
                    Next

                    oSQLServer.DisConnect()
                    oSQLServer = Nothing

                Catch ex As Exception
                    ' A failed connection counts as expired, as does a failure to read a table
                    ' date.
                    bSrvConfigValid = False
                End Try

                Try
                    oVSSDatabase.Open(gsSourceSafeShare & "SRCSAFE.INI", gsSourceSafeUserName, gsSourceSafeUserPassword)

                    ' A named instance "HOST\INST" becomes the project path segment "HOST~INST".
                    oVSSServerItem = oVSSDatabase.VSSItem(gsSourceSafeProject & _
                        Replace(gsSelectedSQLServer, "\", "~"), False)

                    ' Check VS history of Archive.xml for profile information
                    oVSSItem = oVSSDatabase.VSSItem(gsSourceSafeProject & _
                        Replace(gsSelectedSQLServer, "\", "~") & "/Archive.xml", False)

                    ' Any version older than one calendar month flags the trial. This is a month,
                    ' not the 30 days used above.
                    For Each oVSSVersion In oVSSItem.Versions(0)
                        If oVSSVersion.Date < DateAdd(DateInterval.Month, -1, Date.Now) Then
                            bVSSConfigValid = False
                            Exit For
                        End If
                    Next

                Catch ex As Exception
                    ' If the server project was found but Archive.xml or its history could not be
                    ' read, the trial is flagged. If the database or the server project was not
                    ' found, the server is treated as new.
                    If oVSSServerItem IsNot Nothing Then
                        bVSSConfigValid = False
                    Else
                        bVSSConfigValid = True
                    End If
                End Try

                ' Expiry only raises a notice. The function still returns True below.
                If bSQLTimeValid = False Or _
                   bSrvConfigValid = False Or _
                   bVSSConfigValid = False Then
                    sMessage = "Indications are you have been finding the Archive Utility useful for " _
                        & "over 30 days. Thank You!" & vbCrLf _
                        & "The Utility is provided free for you complete evaluation. As you have determine, this is a valuable" & vbCrLf _
                        & "addition to your SQL tool set so please license the product. Refer to the Licensing Help topic or" & vbCrLf _
                        & "contact Bill at licensing@ddlarchive.example for complete licensing information. The advantages of licensing" & vbCrLf _
                        & "Bill Dalvovio's DDL Archive Utility include:" & vbCrLf _
                        & vbTab & "commmand line interface for automated archival operations" & vbCrLf _
                        & vbTab & "company name included in all scripts generated" & vbCrLf _
                        & vbTab & "archiving of SQL Server and Repository MetaData DTS packages" & vbCrLf _
                        & vbTab & "highest level product support" & vbCrLf _
                        & vbTab & "access to all future enhancements" & vbCrLf _
                        & "Hit OK to continue with you DDL Archive of Server " & gsSelectedSQLServer
                    ApplicationLogEvent("ArchiveUtility Licensing", sMessage)
                End If

                CheckLicense = True
            End If
        Else
            ' Begin License Code Check

            lKey1 = 41
            lKey3 = 413
            ' These are case-insensitive sums of character codes, for example company "AB" gives
            ' 41 + 65 + 66 = 172.
            For iKey1 = 1 To Len(gsLicensedCompany)
                lKey1 = lKey1 + AscW(Mid(UCase(gsLicensedCompany), iKey1, 1))
            Next

            For iKey1 = 1 To Len(gsLicensedUser)
                lKey3 = lKey3 + AscW(Mid(UCase(gsLicensedUser), iKey1, 1))
            Next

            ' New version creates a code for unique development team members
            If Left(gsLicenseCode, 2) = "sl" Then
                lKey4 = lKey1 + lKey3 + 17
                sLicenseKey = "sl" & CStr((lKey1 - lKey3 + 871953) * lKey4)
            Else
                ' lKey4 starts at zero, so in this branch it is just the server name sum.
                For iKey1 = 1 To Len(gsSelectedSQLServer)
                    lKey4 = lKey4 + AscW(Mid(UCase(gsSelectedSQLServer), iKey1, 1))
                Next
                ' The product can be negative and then carries a minus sign. The comparison below
                ' is an exact string match.
                sLicenseKey = CStr((lKey1 - lKey3 + 871953) * lKey4)
            End If

            If sLicenseKey = gsLicenseCode Then
                CheckLicense = True
            Else
                sMessage = "The specified license code (" & gsLicenseCode & ") is invalid." & vbCrLf _
                    & "Please contact Bill at licensing@ddlarchive.example to obtain a valid License Code." & vbCrLf _
                    & "Clear the 'Registered Company' and 'Primary User' fields and set" & vbCrLf _
                    & "the License code to read 'Unlicensed Trial Software' for proper operation of" & vbCrLf _
                    & "the Archive Utility if you do not have a valid License Code."
                ' CheckLicense stays False here through its default value.
                ApplicationLogEvent("ArchiveUtility Licensing", sMessage)
            End If
        End If

    End Function

End Module
