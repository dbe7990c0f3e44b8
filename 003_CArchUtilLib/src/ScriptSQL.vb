' Exports a SQL Server's object definitions and configuration as script and text files under
' gsWorkingFolderRoot, using SQL-DMO. ScriptSQL_Main connects and resets the working folder. It
' then runs the server-level routines enabled in the dataset's "Srv" table, walks every database,
' and runs the per-database routines enabled in its "DB" table. The routines take no parameters
' and share module fields: oDatabase is the current database, and strmTextWriter, sFileName and
' the script flags serve one output file at a time. Each target folder must exist before its
' routine runs, so the ...IfIncluded dispatchers create it first, and every loop polls
' gbCancelRequested.
Imports System.IO

Module ScriptSQL

  ''' <summary>
  ''' Current database. It is the loop variable of the For Each in ScriptSQL_Main.
  ''' ScriptDBIfIncluded and every per-database Script* routine read it instead of taking a
  ''' parameter, so they only work while that loop is positioned on a database.
  ''' </summary>
  Private oDatabase As SQLDMO.Database2
  ''' <summary>
  ''' Path of the file being written. Each routine overwrites it for every object, so it always
  ''' names the latest output file.
  ''' </summary>
  Private sFileName As String
  ''' <summary>
  ''' Per-section output folder ending in a backslash, for example root\Sales\Tables\ for database
  ''' Sales. The per-database routines put it in front of each object's file name.
  ''' </summary>
  Private sWorkingFolder As String

  ''' <summary>
  ''' Each Script* routine sets both values before use. Nothing relies on a value left by an earlier
  ''' routine.
  ''' </summary>
  Private iScriptType As SQLDMO.SQLDMO_SCRIPT_TYPE
  ''' <summary>
  ''' Second set of script flags, passed to each object's Script call together with iScriptType.
  ''' </summary>
  Private iScript2Type As SQLDMO.SQLDMO_SCRIPT2_TYPE
  ''' <summary>
  ''' One writer shared by all routines. Each routine opens it with File.CreateText, which creates
  ''' or replaces the file, and flushes and closes it before the next object reuses it.
  ''' </summary>
  Private strmTextWriter As IO.TextWriter
  ''' <summary>
  ''' Indentation depth for log headings, which use Space(5 * iLevel). It is 1 for server-level
  ''' sections and the database heading, and 2 for the sections inside a database, giving 5 and 10
  ''' leading spaces.
  ''' </summary>
  Private iLevel As Integer = 0

  ''' <summary>
  ''' Runs a whole archive. It returns True only when it reaches the end without a connection
  ''' failure, a folder failure or a cancel request. Every exit path calls DisConnect, so the
  ''' connection is closed whatever the outcome.
  ''' </summary>
  Friend Function ScriptSQL_Main() As Boolean

    ' Reset at the start of every run because the module field keeps its value from the previous
    ' run.
    iLevel = 0
    ArchiveLogEvent("Scripting Start")

    Try
      ' A trusted connection sets LoginSecure and passes only the server name. Otherwise the
      ' stored SQL login name and password are sent with Connect.
      If gbSQLUseTrusted = True Then
        goSQLServer.LoginSecure = True
        goSQLServer.Connect(gsSelectedSQLServer)
      Else
        goSQLServer.Connect(gsSelectedSQLServer, gsSQLLoginName, gsSQLPassword)
      End If
      ' The major version is kept globally. Later routines compare it with 8 to decide whether
      ' view triggers are read, whether sa gets a conditional wrapper, and whether one
      ' configuration error is logged.
      giSQLVersion = goSQLServer.VersionMajor
    Catch excError As Exception
      ' Any failure while connecting or reading the version is logged with its message and source,
      ' the connection is closed, and the run ends with False.
      ArchiveLogEvent("(ScriptSQL_Main) error while connecting to SQL Server " & gsSelectedSQLServer)
      ArchiveLogEvent(excError.Message)
      ArchiveLogEvent(excError.Source)
      goSQLServer.DisConnect()
      Return False
    End Try

    ' A failed folder reset is turned into a cancel, so the check just below handles it exactly
    ' like a user cancel.
    If InitWorkingFolders() = False Then gbCancelRequested = True

    iLevel = 1
    If gbCancelRequested = True Then
      goSQLServer.DisConnect()
      Return False
    End If

    ' Server-level objects are scripted before any database. This call writes nothing unless a
    ' "Srv" row names the selected server.
    ScriptSrvIfIncluded()
    If gbCancelRequested = True Then
      goSQLServer.DisConnect()
      Return False
    End If


    ' Using the module field oDatabase as the loop variable is what hands each database to
    ' ScriptDBIfIncluded and to the routines it calls.
    With goSQLServer
      'databases
      For Each oDatabase In .Databases
        ' Set back to 1 for every database because ScriptDBIfIncluded raises it to 2 for that
        ' database's sections.
        iLevel = 1
        If gbCancelRequested = True Then
          goSQLServer.DisConnect()
          Return False
        End If
        ScriptDBIfIncluded()
      Next
    End With

    ' A cancel raised while scripting the last database is caught here, so the run still reports
    ' False.
    If gbCancelRequested = True Then
      goSQLServer.DisConnect()
      Return False
    End If

    ArchiveLogEvent("Scripting complete")
    goSQLServer.DisConnect()
    Return True

  End Function

  ''' <summary>
  ''' Prepares gsWorkingFolderRoot for a new run. An existing root keeps its own top-level files,
  ''' with their attributes reset to Normal, which clears flags such as read-only. Every subfolder
  ''' is removed, and a missing root is created. Any exception is logged and the function returns
  ''' False.
  ''' </summary>
  Public Function InitWorkingFolders() As Boolean
    Dim sFile As String
    Dim sDirectory As String
    ' A pending cancel returns False at once, which ScriptSQL_Main treats the same as a failure.
    If gbCancelRequested = True Then
      Return False
    End If
    Try
      If Directory.Exists(gsWorkingFolderRoot) = True Then

        For Each sFile In Directory.GetFiles(gsWorkingFolderRoot)
          File.SetAttributes(sFile, FileAttributes.Normal)
        Next
        For Each sDirectory In Directory.GetDirectories(gsWorkingFolderRoot)
          RemoveSubDirectories(sDirectory)
        Next

      Else
        Directory.CreateDirectory(gsWorkingFolderRoot)
      End If

      Return True
    Catch excError As Exception
      InitWorkingFolders = False
      ArchiveLogEvent("(InitWorkingFolders) error at folder " & gsWorkingFolderRoot)
      ArchiveLogEvent(excError.Message)
      ArchiveLogEvent(excError.Source)
    End Try
  End Function

  ''' <summary>
  ''' Deletes a folder tree depth first: the files in the folder (set to Normal so read-only ones
  ''' can be deleted), then each subfolder by recursion, then the emptied folder itself. An error is
  ''' logged and stops work in that folder only. Because each recursive call has its own Try, a
  ''' failing subfolder does not stop its siblings, but the parent's Directory.Delete then also
  ''' fails because the parent is not empty.
  ''' </summary>
  Private Sub RemoveSubDirectories(ByVal sDirectory As String)
    Dim sFile As String
    Dim sSubDirectory As String
    Try ' to make sure directory is empty

      For Each sFile In Directory.GetFiles(sDirectory)
        File.SetAttributes(sFile, FileAttributes.Normal)
        File.Delete(sFile)
      Next
      For Each sSubDirectory In Directory.GetDirectories(sDirectory)
        RemoveSubDirectories(sSubDirectory)
      Next
      Directory.Delete(sDirectory)
    Catch excError As Exception
      ArchiveLogEvent("(RemoveSubDirectories) error at directory " & sDirectory)
      ArchiveLogEvent(excError.Message)
      ArchiveLogEvent(excError.Source)
    End Try
  End Sub

  ''' <summary>
  ''' Writes the CREATE DATABASE script for oDatabase into root\&lt;db&gt;\CreateDB_&lt;db&gt;.DB.
  ''' The &lt;db&gt; folder must already exist; ScriptDBIfIncluded creates it before calling.
  ''' Returns True once the file is written and False when cancelled.
  ''' </summary>
  Public Function ScriptDB() As Boolean
    ' Every Script* routine uses this pattern. On an error, the handler logs Err, and Resume Next
    ' continues at the statement after the one that failed. One failing call therefore does not
    ' end the routine, and the later Flush and Close still run.
    On Error GoTo TrapError

    iScriptType = SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default
    iScript2Type = SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_Default
    ' This runs while iLevel is 1, so the database heading gets Space(4), one less than the
    ' Space(5) of server-level headings. Its sections later get Space(10).
    ArchiveLogEvent(Space(5 * iLevel - 1) & "Database " & oDatabase.Name)

    If gbCancelRequested = True Then
      Exit Function
    End If

    mActivityDetail.WriteActivityLevel(oDatabase.Name)
    mActivityDetail.WriteActivityDetail(oDatabase.Name)

    ' The folder part uses the raw database name, while the file part goes through GoodFileName.
    ' For example, database "Sales(old)" gives Sales(old)\CreateDB_Sales~old~.DB.
    sFileName = gsWorkingFolderRoot & "\" & oDatabase.Name & "\CreateDB_" & GoodFileName(oDatabase.Name) & ".DB"

    ' CreateText creates or replaces the file and needs the database folder to exist already.
    strmTextWriter = IO.File.CreateText(sFileName)
    strmTextWriter.WriteLine("-- Create Database " & oDatabase.Name)
    ' The extra credit line is written only when the licence string equals the trial value. The
    ' licence line after it is always written. Most output files in this module start with this
    ' same header.
    If gsLicensedCompany = "Unlicensed Trial Software" Then
      strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
    End If
    strmTextWriter.WriteLine("-- " & gsLicensedCompany)
    strmTextWriter.WriteLine()
    ' Unlike the per-object files, this script has no leading use/GO lines, because it creates the
    ' database itself.
    strmTextWriter.Write(oDatabase.Script(iScriptType, , iScript2Type))
    ' Flush and Close release the file before the shared writer is reused for the next output.
    strmTextWriter.Flush()
    strmTextWriter.Close()
    ScriptDB = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptDB) error scripting " & oDatabase.Name)
    Resume Next
  End Function

  ''' <summary>
  ''' Writes one .UDT file for each user-defined data type of oDatabase into its DataTypes folder.
  ''' Each file is prefixed with use &lt;db&gt; and GO so the definition runs in the right database
  ''' when replayed.
  ''' </summary>
  Public Function ScriptDataTypes() As Boolean
    On Error GoTo TrapError
    Dim oDataType As SQLDMO.UserDefinedDatatype2

    iScriptType = CType(135, SQLDMO.SQLDMO_SCRIPT_TYPE)
    iScript2Type = SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_Default
    sWorkingFolder = gsWorkingFolderRoot & "\" & oDatabase.Name & "\DataTypes\"
    ArchiveLogEvent(Space(5 * iLevel) & "User Defined Datatypes")

    mActivityDetail.WriteActivityLevel(oDatabase.Name & " User Defined Datatypes")
    ' Clears the detail line so the last object name of the previous section is not shown under
    ' the new heading.
    mActivityDetail.WriteActivityDetail("")

    With oDatabase
      For Each oDataType In .UserDefinedDatatypes

        ' Exiting here skips the True assignment at the end, so a cancelled routine returns False.
        ' The other routines behave the same way.
        If gbCancelRequested = True Then
          Exit Function
        End If
        mActivityDetail.WriteActivityDetail(oDataType.Name)

        sFileName = sWorkingFolder & GoodFileName(oDataType.Name) & ".UDT"
        strmTextWriter = IO.File.CreateText(sFileName)
        strmTextWriter.WriteLine("-- User Defined Data Type: " & oDataType.Name)
        If gsLicensedCompany = "Unlicensed Trial Software" Then
          strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
        End If
        strmTextWriter.WriteLine("-- " & gsLicensedCompany)
        strmTextWriter.WriteLine()
        ' Inside the With block, .Name is the database name, not the data type's name.
        strmTextWriter.Write("use " & .Name)
        strmTextWriter.WriteLine()
        strmTextWriter.Write("GO")
        strmTextWriter.WriteLine()
        ' The object's own Script call supplies the definition after the header lines. The flags
        ' set at the top of the routine control what it includes.
        strmTextWriter.Write(oDataType.Script(iScriptType, , iScript2Type))
        strmTextWriter.Flush()
        strmTextWriter.Close()

      Next
    End With
    ScriptDataTypes = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptDataTypes) error scripting User Defined Data Types in " & oDatabase.Name)
    Resume Next
  End Function

  ''' <summary>
  ''' Built like ScriptDataTypes, for bound defaults: one .DFT file per default in the Defaults
  ''' folder, with the header, the use/GO lines, and then the Script output using the flags set
  ''' here.
  ''' </summary>
  Public Function ScriptDefaults() As Boolean
    On Error GoTo TrapError
    Dim oDefault As SQLDMO.Default

    iScriptType = CType(135, SQLDMO.SQLDMO_SCRIPT_TYPE)
    iScript2Type = CType(4194304, SQLDMO.SQLDMO_SCRIPT2_TYPE)
    sWorkingFolder = gsWorkingFolderRoot & "\" & oDatabase.Name & "\Defaults\"
    ArchiveLogEvent(Space(5 * iLevel) & "Defaults")

    mActivityDetail.WriteActivityLevel(oDatabase.Name & " Defaults")
    mActivityDetail.WriteActivityDetail("")
    With oDatabase
      For Each oDefault In .Defaults
        If gbCancelRequested = True Then
          Exit Function
        End If
        mActivityDetail.WriteActivityDetail(oDefault.Name)

        sFileName = sWorkingFolder & GoodFileName(oDefault.Name) & ".DFT"
        strmTextWriter = IO.File.CreateText(sFileName)
        strmTextWriter.WriteLine("-- Default: " & oDefault.Name)
        If gsLicensedCompany = "Unlicensed Trial Software" Then
          strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
        End If
        strmTextWriter.WriteLine("-- " & gsLicensedCompany)
        strmTextWriter.WriteLine()
        strmTextWriter.Write("use " & .Name)
        strmTextWriter.WriteLine()
        strmTextWriter.Write("GO")
        strmTextWriter.WriteLine()
        strmTextWriter.Write(oDefault.Script(iScriptType, , iScript2Type))
        strmTextWriter.Flush()
        strmTextWriter.Close()


      Next

    End With

    ScriptDefaults = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptDefaults) error scripting Defaults in database " & oDatabase.Name)
    Resume Next
  End Function

  ''' <summary>
  ''' Writes one .UDF file for each user-defined function of oDatabase, skipping objects flagged as
  ''' SystemObject.
  ''' </summary>
  Public Function ScriptFunctions() As Boolean
    On Error GoTo TrapError
    Dim oFunction As SQLDMO.UserDefinedFunction
    iScriptType = CType(262151, SQLDMO.SQLDMO_SCRIPT_TYPE)
    iScript2Type = CType(4194304, SQLDMO.SQLDMO_SCRIPT2_TYPE)
    sWorkingFolder = gsWorkingFolderRoot & "\" & oDatabase.Name & "\Functions\"
    ArchiveLogEvent(Space(5 * iLevel) & "Functions")

    mActivityDetail.WriteActivityLevel(oDatabase.Name & " Functions")
    mActivityDetail.WriteActivityDetail("")
    With oDatabase
      For Each oFunction In .UserDefinedFunctions
        If gbCancelRequested = True Then
          Exit Function
        End If
        If oFunction.SystemObject = False Then
          mActivityDetail.WriteActivityDetail(oFunction.Name)
          ' Owner-qualified names keep same-named functions of different owners apart. Owner dbo
          ' and function fnTotal give dbo.fnTotal.UDF, because GoodFileName leaves the dot as it
          ' is.
          sFileName = sWorkingFolder & GoodFileName(oFunction.Owner & "." & oFunction.Name) & ".UDF"
          strmTextWriter = IO.File.CreateText(sFileName)
          strmTextWriter.WriteLine("-- User Defined Function: " & oFunction.Owner & "." & oFunction.Name)
          If gsLicensedCompany = "Unlicensed Trial Software" Then
            strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
          End If
          strmTextWriter.WriteLine("-- " & gsLicensedCompany)
          strmTextWriter.WriteLine()
          strmTextWriter.Write("use " & .Name)
          strmTextWriter.WriteLine()
          strmTextWriter.Write("GO")
          strmTextWriter.WriteLine()
          strmTextWriter.Write(oFunction.Script(iScriptType, , iScript2Type))
          strmTextWriter.Flush()
          strmTextWriter.Close()
        End If
      Next
    End With
    ScriptFunctions = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptFunctions) error scripting User Defined Functions in database " & oDatabase.Name)
    Resume Next
  End Function

  ''' <summary>
  ''' Writes one .PRC file for each stored procedure into the Procedures folder, named owner.name in
  ''' the same way as functions.
  ''' </summary>
  Public Function ScriptProcedures() As Boolean
    On Error GoTo TrapError
    Dim oProcedure As SQLDMO.StoredProcedure
    iScriptType = CType(262151, SQLDMO.SQLDMO_SCRIPT_TYPE)
    iScript2Type = CType(4194304, SQLDMO.SQLDMO_SCRIPT2_TYPE)
    sWorkingFolder = gsWorkingFolderRoot & "\" & oDatabase.Name & "\Procedures\"
    ArchiveLogEvent(Space(5 * iLevel) & "Procedures")

    mActivityDetail.WriteActivityLevel(oDatabase.Name & " Procedures")
    mActivityDetail.WriteActivityDetail("")
    With oDatabase
      For Each oProcedure In .StoredProcedures
        If gbCancelRequested = True Then
          Exit Function
        End If
        ' Skips system objects, and also any procedure whose first five characters are sp_MS even
        ' when it is not flagged as a system object. sp_MSfoo is skipped, while usp_MSfoo is kept
        ' because only the first five characters are compared.
        If oProcedure.SystemObject = False And _
                 Not Left(oProcedure.Name, 5) = "sp_MS" Then
          mActivityDetail.WriteActivityDetail(oProcedure.Name)
          sFileName = sWorkingFolder & GoodFileName(oProcedure.Owner & "." & oProcedure.Name) & ".PRC"
          strmTextWriter = IO.File.CreateText(sFileName)
          strmTextWriter.WriteLine("-- Stored Procedure: " & oProcedure.Owner & "." & oProcedure.Name)
          If gsLicensedCompany = "Unlicensed Trial Software" Then
            strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
          End If
          strmTextWriter.WriteLine("-- " & gsLicensedCompany)
          strmTextWriter.WriteLine()
          strmTextWriter.Write("use " & .Name)
          strmTextWriter.WriteLine()
          strmTextWriter.Write("GO")
          strmTextWriter.WriteLine()
          strmTextWriter.Write(oProcedure.Script _
             (iScriptType, , iScript2Type))
          strmTextWriter.Flush()
          strmTextWriter.Close()
        End If
      Next
    End With
    ScriptProcedures = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptFunctions) error scripting Procedures in database " & oDatabase.Name)
    Resume Next
  End Function

  ''' <summary>
  ''' Writes the database roles of oDatabase into the Roles folder. Every application role gets a
  ''' .ARL file. Any other role gets a .ROL file only if it has something to recreate: members
  ''' outside public or, for non-fixed roles, database or object permissions.
  ''' </summary>
  Public Function ScriptRoles() As Boolean
    On Error GoTo TrapError
    iScriptType = CType(5, SQLDMO.SQLDMO_SCRIPT_TYPE)
    iScript2Type = SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_Default
    sWorkingFolder = gsWorkingFolderRoot & "\" & oDatabase.Name & "\Roles\"
    ArchiveLogEvent(Space(5 * iLevel) & "Roles")

    mActivityDetail.WriteActivityLevel(oDatabase.Name & " Roles")
    mActivityDetail.WriteActivityDetail("")
    Dim bWriteRoleScript As Boolean
    Dim oDatabaseRole As SQLDMO.DatabaseRole
    Dim oPermissions As SQLDMO.SQLObjectList
    Dim oQueryResults As SQLDMO.QueryResults
    Dim oObjectPermissions As SQLDMO.SQLObjectList
    Dim oPermission As SQLDMO.Permission
    Dim i As Integer
    With oDatabase
      For Each oDatabaseRole In .DatabaseRoles
        If gbCancelRequested = True Then
          Exit Function
        End If
        If oDatabaseRole.AppRole = True Then
          ' An application role is written as hand-built sp_addapprole text with a <password>
          ' placeholder, which must be filled in before the script is run.
          sFileName = sWorkingFolder & GoodFileName(oDatabaseRole.Name) & ".ARL"
          strmTextWriter = IO.File.CreateText(sFileName)
          strmTextWriter.WriteLine("-- Application Role: " & oDatabaseRole.Name)
          strmTextWriter.WriteLine("-- Note! Provide the appropriate password below ")
          If gsLicensedCompany = "Unlicensed Trial Software" Then
            strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
          End If
          strmTextWriter.WriteLine("-- " & gsLicensedCompany)
          strmTextWriter.WriteLine()
          strmTextWriter.WriteLine("use " & .Name)
          strmTextWriter.WriteLine()
          strmTextWriter.WriteLine("GO")
          strmTextWriter.WriteLine()
          strmTextWriter.WriteLine("exec sp_addapprole [" & oDatabaseRole.Name & "], <password>")
          strmTextWriter.WriteLine()
          strmTextWriter.WriteLine("GO")
          strmTextWriter.WriteLine()
          strmTextWriter.Flush()
          strmTextWriter.Close()

        Else

          ' Members come back as query rows, and column 1 of each row is the member name used
          ' later for sp_addrolemember.
          oQueryResults = oDatabaseRole.EnumDatabaseRoleMember
          ' Members of public never make the role worth writing, and the member loop further down
          ' skips public as well.
          If oQueryResults.Rows > 0 And oDatabaseRole.Name <> "public" Then
            bWriteRoleScript = True
          End If

          ' Fixed roles are not checked for permissions and get neither a Script call nor grant
          ' lines. Only their membership is written.
          If oDatabaseRole.IsFixedRole = False Then
            ' Database-level permissions granted to the role. Here the count only decides whether
            ' to write the file; the same list is reused for the grant lines.
            oPermissions = oDatabaseRole.ListDatabasePermissions(CType(130944, SQLDMO.SQLDMO_PRIVILEGE_TYPE))

            If oPermissions.Count > 0 Then
              bWriteRoleScript = True
            End If
            oObjectPermissions = oDatabaseRole.ListObjectPermissions( _
                   SQLDMO.SQLDMO_PRIVILEGE_TYPE.SQLDMOPriv_AllObjectPrivs)

            If oObjectPermissions.Count > 0 Then
              bWriteRoleScript = True
            End If
          End If

          ' The flag is set only in the checks above and cleared at the end of this branch, so it
          ' is False again when the next role is examined.
          If bWriteRoleScript = True Then
            mActivityDetail.WriteActivityDetail(oDatabaseRole.Name)
            sFileName = sWorkingFolder & GoodFileName(oDatabaseRole.Name) & ".ROL"
            strmTextWriter = IO.File.CreateText(sFileName)
            ' In this header the licence line comes before the trial credit, the reverse of the
            ' order used by the other files.
            strmTextWriter.WriteLine("-- Role: " & oDatabaseRole.Name)
            strmTextWriter.WriteLine("-- " & gsLicensedCompany)
            If gsLicensedCompany = "Unlicensed Trial Software" Then
              strmTextWriter.WriteLine("-- file generated by Dana Whitfield's DDL Archive Utility")
            End If
            strmTextWriter.WriteLine()
            strmTextWriter.WriteLine("use " & .Name)
            strmTextWriter.WriteLine()
            strmTextWriter.Write("GO")
            strmTextWriter.WriteLine()

            If oDatabaseRole.IsFixedRole = False Then
              strmTextWriter.Write(oDatabaseRole.Script _
                   (iScriptType, , iScript2Type))
            End If
            ' Example: role Sales with members member1 and member2 yields two blocks, exec
            ' sp_addrolemember [Sales], [member1] and the same for [member2], each followed by GO.
            If oDatabaseRole.Name <> "public" Then
              For i = 1 To oQueryResults.Rows
                strmTextWriter.WriteLine("exec sp_addrolemember [" & oDatabaseRole.Name & "], [" & oQueryResults.GetColumnString(i, 1) & "]")
                strmTextWriter.WriteLine()
                strmTextWriter.WriteLine("GO")
                strmTextWriter.WriteLine()
              Next
            End If

            ' Grants follow the role script and its members. Database permissions print as grant
            ' <privilege> to [grantee], and object permissions as grant <privilege> on
            ' [owner].[object] to [grantee].
            If oDatabaseRole.IsFixedRole = False Then

              For Each oPermission In oPermissions
                strmTextWriter.WriteLine("grant " & oPermission.PrivilegeTypeName & " to [" & oPermission.Grantee & "]")
                strmTextWriter.WriteLine()
              Next

              For Each oPermission In oObjectPermissions

                strmTextWriter.WriteLine("grant " & oPermission.PrivilegeTypeName & " on [" & _
                oPermission.ObjectOwner & "].[" & oPermission.ObjectName & "] to [" & oPermission.Grantee & "]")
                strmTextWriter.WriteLine()
              Next
            End If
            bWriteRoleScript = False
            strmTextWriter.Flush()
            strmTextWriter.Close()
          End If

        End If
      Next

    End With


    ScriptRoles = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptRoles) error scripting Roles in database " & oDatabase.Name)
    Resume Next
  End Function

  ''' <summary>
  ''' Writes one .RUL file for each rule into the Rules folder, built the same way as the defaults
  ''' files.
  ''' </summary>
  Public Function ScriptRules() As Boolean
    On Error GoTo TrapError
    Dim oRule As SQLDMO.Rule
    iScriptType = CType(135, SQLDMO.SQLDMO_SCRIPT_TYPE)
    iScript2Type = CType(4194304, SQLDMO.SQLDMO_SCRIPT2_TYPE)
    sWorkingFolder = gsWorkingFolderRoot & "\" & oDatabase.Name & "\Rules\"
    ArchiveLogEvent(Space(5 * iLevel) & "Rules")

    mActivityDetail.WriteActivityLevel(oDatabase.Name & " Rules")
    mActivityDetail.WriteActivityDetail("")
    With oDatabase
      For Each oRule In .Rules
        If gbCancelRequested = True Then
          Exit Function
        End If
        mActivityDetail.WriteActivityDetail(oRule.Name)
        sFileName = sWorkingFolder & GoodFileName(oRule.Name) & ".RUL"
        strmTextWriter = IO.File.CreateText(sFileName)
        strmTextWriter.WriteLine("-- Rule: " & oRule.Name)
        If gsLicensedCompany = "Unlicensed Trial Software" Then
          strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
        End If
        strmTextWriter.WriteLine("-- " & gsLicensedCompany)
        strmTextWriter.WriteLine()
        strmTextWriter.Write("use " & .Name)
        strmTextWriter.WriteLine()
        strmTextWriter.Write("GO")
        strmTextWriter.WriteLine()
        strmTextWriter.Write(oRule.Script(iScriptType, , iScript2Type))
        strmTextWriter.Flush()
        strmTextWriter.Close()
      Next
    End With
    ScriptRules = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptRules) error scripting Rules in database " & oDatabase.Name)
    Resume Next
  End Function

  ''' <summary>
  ''' Writes one .TAB file for each non-system table into the Tables folder, named owner.name, with
  ''' the usual header and use/GO lines.
  ''' </summary>
  Public Function ScriptTables() As Boolean
    On Error GoTo TrapError
    Dim oTable As SQLDMO.Table
    iScriptType = CType(532946958, SQLDMO.SQLDMO_SCRIPT_TYPE)
    iScript2Type = CType(4194304, SQLDMO.SQLDMO_SCRIPT2_TYPE)
    sWorkingFolder = gsWorkingFolderRoot & "\" & oDatabase.Name & "\Tables\"
    ArchiveLogEvent(Space(5 * iLevel) & "Tables")

    mActivityDetail.WriteActivityLevel(oDatabase.Name & " Tables")
    mActivityDetail.WriteActivityDetail("")
    With oDatabase
      For Each oTable In .Tables
        If gbCancelRequested = True Then
          Exit Function
        End If
        If oTable.SystemObject = False Then
          mActivityDetail.WriteActivityDetail(oTable.Name)
          sFileName = sWorkingFolder & GoodFileName(oTable.Owner & "." & oTable.Name) & ".TAB"
          strmTextWriter = IO.File.CreateText(sFileName)
          strmTextWriter.WriteLine("-- Table: " & oTable.Owner & "." & oTable.Name)
          If gsLicensedCompany = "Unlicensed Trial Software" Then
            strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
          End If
          strmTextWriter.WriteLine("-- " & gsLicensedCompany)
          strmTextWriter.WriteLine()

          ' Table files write use and GO with WriteLine, which leaves blank lines between them.
          ' The batch separation is the same as in the other files.
          strmTextWriter.WriteLine("use " & .Name)
          strmTextWriter.WriteLine()
          strmTextWriter.WriteLine("GO")
          strmTextWriter.WriteLine()

          ' Table.Script takes iScript2Type as its fourth argument, one position later than most
          ' other Script calls here, hence the extra empty argument.
          strmTextWriter.Write(oTable.Script(iScriptType, , , iScript2Type))
          strmTextWriter.Flush()
          strmTextWriter.Close()


        End If
      Next
    End With
    ScriptTables = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptTables) error scripting Tables in database " & oDatabase.Name)
    Resume Next
  End Function

  ''' <summary>
  ''' Writes one .TRG file for each trigger into the Triggers folder. Triggers on every non-system
  ''' table come first, then triggers on non-system views on servers of major version 8 or later.
  ''' Files are named by trigger name alone, without owner or parent table.
  ''' </summary>
  Public Function ScriptTriggers() As Boolean
    On Error GoTo TrapError
    Dim oTable As SQLDMO.Table
    Dim oTrigger As SQLDMO.Trigger
    Dim oView As SQLDMO.View2

    sWorkingFolder = gsWorkingFolderRoot & "\" & oDatabase.Name & "\Triggers\"
    ArchiveLogEvent(Space(5 * iLevel) & "Triggers")

    mActivityDetail.WriteActivityLevel(oDatabase.Name & " Triggers")
    mActivityDetail.WriteActivityDetail("")
    With oDatabase
      For Each oTable In .Tables
        For Each oTrigger In oTable.Triggers
          If gbCancelRequested = True Then
            Exit Function
          End If
          ' The skip test looks at the parent table's SystemObject flag and at the trigger's own
          ' sp_MS name prefix.
          If oTable.SystemObject = False And _
                   Not Left(oTrigger.Name, 5) = "sp_MS" Then
            mActivityDetail.WriteActivityDetail(oTrigger.Name)
            ' The flags are set for each trigger instead of once per routine. Both the table loop
            ' and the view loop use the same values.
            iScriptType = CType(262149, SQLDMO.SQLDMO_SCRIPT_TYPE)
            iScript2Type = SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_Default
            sFileName = sWorkingFolder & GoodFileName(oTrigger.Name) & ".TRG"
            strmTextWriter = IO.File.CreateText(sFileName)
            strmTextWriter.WriteLine("-- Trigger: " & oTrigger.Name)
            If gsLicensedCompany = "Unlicensed Trial Software" Then
              strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
            End If
            strmTextWriter.WriteLine("-- " & gsLicensedCompany)
            strmTextWriter.WriteLine()
            strmTextWriter.WriteLine("use " & .Name)
            strmTextWriter.WriteLine()
            strmTextWriter.WriteLine("GO")
            strmTextWriter.Write(oTrigger.Script(iScriptType, , iScript2Type))
            strmTextWriter.Flush()
            strmTextWriter.Close()
          End If
        Next
      Next
      ' View triggers are read only from version 8 on. On earlier servers the whole Views loop is
      ' skipped.
      If giSQLVersion >= 8 Then
        For Each oView In .Views
          If oView.Triggers.Count > 0 Then
            For Each oTrigger In oView.Triggers
              If gbCancelRequested = True Then
                Exit Function
              End If
              If oView.SystemObject = False And _
                       Not Left(oTrigger.Name, 5) = "sp_MS" Then
                mActivityDetail.WriteActivityDetail(oTrigger.Name)
                iScriptType = CType(262149, SQLDMO.SQLDMO_SCRIPT_TYPE)
                iScript2Type = SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_Default
                sFileName = sWorkingFolder & GoodFileName(oTrigger.Name) & ".TRG"
                strmTextWriter = IO.File.CreateText(sFileName)
                strmTextWriter.WriteLine("-- Trigger: " & oTrigger.Name)
                If gsLicensedCompany = "Unlicensed Trial Software" Then
                  strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
                End If
                strmTextWriter.WriteLine("-- " & gsLicensedCompany)
                strmTextWriter.WriteLine()
                strmTextWriter.WriteLine("use " & .Name)
                strmTextWriter.WriteLine()
                strmTextWriter.WriteLine("GO")
                strmTextWriter.WriteLine()
                strmTextWriter.Write(oTrigger.Script(iScriptType, , iScript2Type))
                strmTextWriter.Flush()
                strmTextWriter.Close()
              End If
            Next

          End If
        Next
      End If
    End With
    ScriptTriggers = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptTriggers) error scripting Triggers in database " & oDatabase.Name)
    Resume Next
  End Function


  ''' <summary>
  ''' Writes one .USR file for each database user of oDatabase into the Users folder. The dbo user
  ''' is scripted with a different script-type value from all other users, while the second flag set
  ''' is shared.
  ''' </summary>
  Public Function ScriptUsers() As Boolean
    On Error GoTo TrapError

    Dim oUser As SQLDMO.User

    iScriptType = CType(39, SQLDMO.SQLDMO_SCRIPT_TYPE)
    iScript2Type = CType(1048576, SQLDMO.SQLDMO_SCRIPT2_TYPE)
    sWorkingFolder = gsWorkingFolderRoot & "\" & oDatabase.Name & "\Users\"
    ArchiveLogEvent(Space(5 * iLevel) & "Users")

    mActivityDetail.WriteActivityLevel(oDatabase.Name & " Users")
    mActivityDetail.WriteActivityDetail("")
    With oDatabase
      For Each oUser In .Users
        ' The activity display shows the user before the cancel check, so after a cancel it can
        ' name a user that was never written.
        mActivityDetail.WriteActivityDetail(oUser.Name)
        If gbCancelRequested = True Then
          Exit Function
        End If
        sFileName = sWorkingFolder & GoodFileName(oUser.Name) & ".USR"

        strmTextWriter = IO.File.CreateText(sFileName)

        strmTextWriter.WriteLine("-- User: " & oUser.Name)
        If gsLicensedCompany = "Unlicensed Trial Software" Then
          strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
        End If
        strmTextWriter.WriteLine("-- " & gsLicensedCompany)
        strmTextWriter.WriteLine()
        strmTextWriter.WriteLine("use " & .Name)
        strmTextWriter.WriteLine("GO")
        strmTextWriter.WriteLine()
        ' Every user except dbo uses the flags set at the top. dbo gets its own script-type value
        ' in the Else branch.
        If oUser.Name <> "dbo" Then
          strmTextWriter.Write(oUser.Script _
              (iScriptType, , iScript2Type))
        Else
          strmTextWriter.Write(oUser.Script _
                     (CType(38, SQLDMO.SQLDMO_SCRIPT_TYPE), , iScript2Type))

        End If
        strmTextWriter.Flush()
        strmTextWriter.Close()


      Next
    End With
    ScriptUsers = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptUsers) error scripting Users in database " & oDatabase.Name)
    Resume Next
  End Function

  ''' <summary>
  ''' Writes one .VIW file for each non-system view into the Views folder, named owner.name, with
  ''' the same header and use/GO lines as procedures.
  ''' </summary>
  Public Function ScriptViews() As Boolean
    On Error GoTo TrapError

    Dim oView As SQLDMO.View

    iScriptType = CType(262151, SQLDMO.SQLDMO_SCRIPT_TYPE)
    iScript2Type = CType(4194304, SQLDMO.SQLDMO_SCRIPT2_TYPE)

    sWorkingFolder = gsWorkingFolderRoot & "\" & oDatabase.Name & "\Views\"
    ArchiveLogEvent(Space(5 * iLevel) & "Views")

    mActivityDetail.WriteActivityLevel(oDatabase.Name & " Views")
    mActivityDetail.WriteActivityDetail("")
    With oDatabase
      For Each oView In .Views
        If gbCancelRequested = True Then
          Exit Function
        End If
        If oView.SystemObject = False Then
          mActivityDetail.WriteActivityDetail(oView.Name)
          sFileName = sWorkingFolder & GoodFileName(oView.Owner & "." & oView.Name) & ".VIW"

          strmTextWriter = IO.File.CreateText(sFileName)

          strmTextWriter.WriteLine("-- View: " & oView.Owner & "." & oView.Name)
          If gsLicensedCompany = "Unlicensed Trial Software" Then
            strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
          End If
          strmTextWriter.WriteLine("-- " & gsLicensedCompany)
          strmTextWriter.WriteLine()
          strmTextWriter.Write("use " & .Name)
          strmTextWriter.WriteLine()
          strmTextWriter.Write("GO")
          strmTextWriter.WriteLine()
          strmTextWriter.Write(oView.Script _
              (iScriptType, , iScript2Type))
          strmTextWriter.Flush()
          strmTextWriter.Close()
        End If
      Next
    End With
    ScriptViews = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptViews) error scripting Views in database " & oDatabase.Name)
    Resume Next
  End Function

  ''' <summary>
  ''' Server-level routines like this one read goSQLServer instead of oDatabase, write into a fixed
  ''' folder under gsWorkingFolderRoot, and add no use line. Here each SQL Agent alert of the job
  ''' server becomes an .ALR file in AgentAlerts.
  ''' </summary>
  Public Function ScriptAlerts() As Boolean
    On Error GoTo TrapError

    Dim oAlert As SQLDMO.Alert
    ' for right now script everything
    iScriptType = SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default
    iScript2Type = SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_Default
    ArchiveLogEvent(Space(5 * iLevel) & "AgentAlerts")

    mActivityDetail.WriteActivityLevel("Agent Alerts")
    mActivityDetail.WriteActivityDetail("")
    With goSQLServer.JobServer
      For Each oAlert In .Alerts
        If gbCancelRequested = True Then
          Exit Function
        End If
        mActivityDetail.WriteActivityDetail(oAlert.Name)
        sFileName = gsWorkingFolderRoot & "\" & "AgentAlerts\" & GoodFileName(oAlert.Name) & ".ALR"
        strmTextWriter = IO.File.CreateText(sFileName)
        strmTextWriter.WriteLine("-- Agent Alert: " & oAlert.Name)
        If gsLicensedCompany = "Unlicensed Trial Software" Then
          strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
        End If
        strmTextWriter.WriteLine("-- " & gsLicensedCompany)
        strmTextWriter.WriteLine()
        strmTextWriter.Write(oAlert.Script(iScriptType, , iScript2Type))
        strmTextWriter.Flush()
        strmTextWriter.Close()
      Next

    End With
    ScriptAlerts = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ' The If operator guards the name lookup, so the handler can still log when no alert had been
    ' reached.
    ArchiveLogEvent("(ScriptAlerts) error scripting Alert " & If(oAlert Is Nothing, "", oAlert.Name))
    Resume Next
  End Function

  ''' <summary>
  ''' Writes one .BDV file for each backup device into BackupDevices. Like Table.Script,
  ''' BackupDevice.Script takes iScript2Type in the fourth position.
  ''' </summary>
  Public Function ScriptBackupDevices() As Boolean
    On Error GoTo TrapError

    Dim oBackupDevice As SQLDMO.BackupDevice

    ' for right now script everything
    iScriptType = SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default
    iScript2Type = SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_Default
    ArchiveLogEvent(Space(5 * iLevel) & "BackupDevices")

    mActivityDetail.WriteActivityLevel("Backup Devices")
    mActivityDetail.WriteActivityDetail("")
    With goSQLServer

      For Each oBackupDevice In .BackupDevices
        If gbCancelRequested = True Then
          Exit Function
        End If
        mActivityDetail.WriteActivityDetail(oBackupDevice.Name)
        sFileName = gsWorkingFolderRoot & "\" & "BackupDevices\" & GoodFileName(oBackupDevice.Name) & ".BDV"
        strmTextWriter = IO.File.CreateText(sFileName)
        strmTextWriter.WriteLine("-- Backup Device: " & oBackupDevice.Name)
        If gsLicensedCompany = "Unlicensed Trial Software" Then
          strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
        End If
        strmTextWriter.WriteLine("-- " & gsLicensedCompany)
        strmTextWriter.WriteLine()
        strmTextWriter.Write(oBackupDevice.Script(iScriptType, , _
            , iScript2Type))
        strmTextWriter.Flush()
        strmTextWriter.Close()
      Next

    End With
    ScriptBackupDevices = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptBackupDevices) error scripting Backup Devices on server " & goSQLServer.Name)
    Resume Next
  End Function

  ''' <summary>
  ''' Writes one .JOB file for each SQL Agent job into Jobs, using the job-specific flag values set
  ''' here.
  ''' </summary>
  Public Function ScriptJobs() As Boolean
    On Error GoTo TrapError

    Dim oJob As SQLDMO.Job

    iScriptType = CType(266245, SQLDMO.SQLDMO_SCRIPT_TYPE)
    iScript2Type = CType(3072, SQLDMO.SQLDMO_SCRIPT2_TYPE)
    ArchiveLogEvent(Space(5 * iLevel) & "Jobs")

    mActivityDetail.WriteActivityLevel("Jobs")
    mActivityDetail.WriteActivityDetail("")
    With goSQLServer.JobServer
      For Each oJob In .Jobs
        If gbCancelRequested = True Then
          Exit Function
        End If
        mActivityDetail.WriteActivityDetail(oJob.Name)
        sFileName = gsWorkingFolderRoot & "\" & "Jobs\" & GoodFileName(oJob.Name) & ".JOB"
        strmTextWriter = IO.File.CreateText(sFileName)
        strmTextWriter.WriteLine("-- Job: " & oJob.Name)
        If gsLicensedCompany = "Unlicensed Trial Software" Then
          strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
        End If
        strmTextWriter.WriteLine("-- " & gsLicensedCompany)
        strmTextWriter.WriteLine()
        strmTextWriter.Write(oJob.Script(iScriptType, , _
            iScript2Type))
        strmTextWriter.Flush()
        strmTextWriter.Close()
      Next

    End With
    ScriptJobs = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptJobs) error scripting Jobs on server " & goSQLServer.Name)
    Resume Next
  End Function


  ''' <summary>
  ''' Builds linked-server definitions as literal T-SQL instead of calling Script. Each linked
  ''' server gets one .LKS file with sp_addlinkedserver, one sp_serveroption call per option, and
  ''' then sp_addlinkedsrvlogin calls for its login mappings. The routine never reads iScriptType or
  ''' iScript2Type and has no cancel check inside its loop, so once started it writes every linked
  ''' server.
  ''' </summary>
  Public Function ScriptLinkedServers() As Boolean

    On Error GoTo TrapError

    Dim oLinkedServer As SQLDMO.LinkedServer2
    Dim oLinkedServerLogin As SQLDMO.LinkedServerLogin
    Dim sAddlinkedsrv As String
    Dim sSetoption As String
    Dim sCollationSetoption As String
    Dim sUseRemoteCollation As String
    Dim sRPCSetOption As String
    Dim sRPCOutSetOption As String
    Dim sremotelogin As String
    Dim sConnTimeout As String
    Dim sQueryTimeout As String

    ArchiveLogEvent(Space(5 * iLevel) & "LinkedServers")
    Dim bNullLocalLoginExists As Boolean
    Dim sOptValue As String

    mActivityDetail.WriteActivityLevel("Linked Servers")
    mActivityDetail.WriteActivityDetail("")
    With goSQLServer
      For Each oLinkedServer In .LinkedServers
        mActivityDetail.WriteActivityDetail(oLinkedServer.Name)
        sFileName = gsWorkingFolderRoot & "\" & "LinkedServers\" & GoodFileName(oLinkedServer.Name) & ".LKS"
        strmTextWriter = IO.File.CreateText(sFileName)
        strmTextWriter.WriteLine("-- Linked Server: " & oLinkedServer.Name)
        If gsLicensedCompany = "Unlicensed Trial Software" Then
          strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
        End If
        strmTextWriter.WriteLine("-- " & gsLicensedCompany)
        strmTextWriter.WriteLine()

        ' Every property is emitted in quotes, including empty ones, so an unset catalog gives
        ' @catalog = ''.
        sAddlinkedsrv = "exec master.dbo.sp_addlinkedserver " & vbCrLf & _
          vbTab & "@server = '" & oLinkedServer.Name & "', " & vbCrLf & _
          vbTab & "@srvproduct = '" & oLinkedServer.ProductName & "', " & vbCrLf & _
          vbTab & "@provider = '" & oLinkedServer.ProviderName & "', " & vbCrLf & _
          vbTab & "@datasrc = '" & oLinkedServer.DataSource & "', " & vbCrLf & _
          vbTab & "@location = '" & oLinkedServer.Location & "', " & vbCrLf & _
          vbTab & "@provstr = '" & oLinkedServer.ProviderString & "', " & vbCrLf & _
          vbTab & "@catalog = '" & oLinkedServer.Catalog & "'" & vbCrLf
        strmTextWriter.Write(sAddlinkedsrv)
        strmTextWriter.WriteLine()
        strmTextWriter.WriteLine("GO")
        strmTextWriter.WriteLine()

        ' Each on/off option is one bit of Options: 128 data access, 256 collation compatible,
        ' 8192 use remote collation, 1 rpc and 64 rpc out. Example: Options = 193 (128+64+1)
        ' writes data access ON, rpc ON and rpc out ON, and the other two OFF.
        If (oLinkedServer.Options And 128) = 128 Then
          sOptValue = "ON"
        Else
          sOptValue = "OFF"
        End If
        sSetoption = "exec master.dbo.sp_serveroption " & vbCrLf & _
         vbTab & "@server = '" & oLinkedServer.Name & "', " & vbCrLf & _
         vbTab & "@optname = 'data access'," & vbCrLf & _
          vbTab & "@optvalue = '" & sOptValue & "'" & vbCrLf

        strmTextWriter.Write(sSetoption)
        strmTextWriter.WriteLine()
        strmTextWriter.WriteLine("GO")
        strmTextWriter.WriteLine()

        If (oLinkedServer.Options And 256) = 256 Then
          sOptValue = "ON"
        Else
          sOptValue = "OFF"
        End If
        sCollationSetoption = "exec master.dbo.sp_serveroption " & vbCrLf & _
         vbTab & "@server = '" & oLinkedServer.Name & "', " & vbCrLf & _
         vbTab & "@optname = 'collation compatible'," & vbCrLf & _
          vbTab & "@optvalue = '" & sOptValue & "'" & vbCrLf

        strmTextWriter.Write(sCollationSetoption)
        strmTextWriter.WriteLine()
        strmTextWriter.WriteLine("GO")
        strmTextWriter.WriteLine()

        ' The collation name option is written only when a collation is set. The two timeouts
        ' below are written as unquoted numbers.
        If Not oLinkedServer.CollationName = "" Then
          Dim sCollationNameSetoption As String
          sCollationNameSetoption = "exec master.dbo.sp_serveroption " & vbCrLf & _
           vbTab & "@server = '" & oLinkedServer.Name & "', " & vbCrLf & _
           vbTab & "@optname = 'collation name'," & vbCrLf & _
            vbTab & "@optvalue = '" & oLinkedServer.CollationName & "'" & vbCrLf
          strmTextWriter.Write(sCollationNameSetoption)
          strmTextWriter.WriteLine()
          strmTextWriter.WriteLine("GO")
          strmTextWriter.WriteLine()
        End If

        If (oLinkedServer.Options And 8192) = 8192 Then
          sOptValue = "ON"
        Else
          sOptValue = "OFF"
        End If
        sUseRemoteCollation = "exec master.dbo.sp_serveroption " & vbCrLf & _
         vbTab & "@server = '" & oLinkedServer.Name & "', " & vbCrLf & _
         vbTab & "@optname = 'use remote collation'," & vbCrLf & _
        vbTab & "@optvalue = '" & sOptValue & "'" & vbCrLf

        strmTextWriter.Write(sUseRemoteCollation)
        strmTextWriter.WriteLine()
        strmTextWriter.WriteLine("GO")
        strmTextWriter.WriteLine()

        If (oLinkedServer.Options And 1) = 1 Then
          sOptValue = "ON"
        Else
          sOptValue = "OFF"
        End If
        sRPCSetOption = "exec master.dbo.sp_serveroption " & vbCrLf & _
        vbTab & "@server = '" & oLinkedServer.Name & "', " & vbCrLf & _
        vbTab & "@optname = 'rpc'," & vbCrLf & _
        vbTab & "@optvalue = '" & sOptValue & "'" & vbCrLf

        strmTextWriter.Write(sRPCSetOption)
        strmTextWriter.WriteLine()
        strmTextWriter.WriteLine("GO")
        strmTextWriter.WriteLine()

        If (oLinkedServer.Options And 64) = 64 Then
          sOptValue = "ON"
        Else
          sOptValue = "OFF"
        End If
        sRPCOutSetOption = "exec master.dbo.sp_serveroption " & vbCrLf & _
        vbTab & "@server = '" & oLinkedServer.Name & "', " & vbCrLf & _
        vbTab & "@optname = 'rpc out'," & vbCrLf & _
        vbTab & "@optvalue = '" & sOptValue & "'" & vbCrLf

        strmTextWriter.Write(sRPCOutSetOption)
        strmTextWriter.WriteLine()
        strmTextWriter.WriteLine("GO")
        strmTextWriter.WriteLine()

        sConnTimeout = "exec master.dbo.sp_serveroption " & vbCrLf & _
        vbTab & "@server = '" & oLinkedServer.Name & "', " & vbCrLf & _
        vbTab & "@optname = 'connect timeout'," & vbCrLf & _
        vbTab & "@optvalue = " & oLinkedServer.ConnectTimeout & vbCrLf

        strmTextWriter.Write(sConnTimeout)
        strmTextWriter.WriteLine()
        strmTextWriter.WriteLine("GO")
        strmTextWriter.WriteLine()

        sQueryTimeout = "exec master.dbo.sp_serveroption " & vbCrLf & _
        vbTab & "@server = '" & oLinkedServer.Name & "', " & vbCrLf & _
        vbTab & "@optname = 'query timeout'," & vbCrLf & _
        vbTab & "@optvalue = " & oLinkedServer.QueryTimeout & vbCrLf

        strmTextWriter.Write(sQueryTimeout)
        strmTextWriter.WriteLine()
        strmTextWriter.WriteLine("GO")
        strmTextWriter.WriteLine()

        ' Reset for each linked server. It becomes True when any mapping has an empty local login,
        ' which the script represents as @locallogin = null.
        bNullLocalLoginExists = False
        For Each oLinkedServerLogin In oLinkedServer.LinkedServerLogins
          If oLinkedServerLogin.LocalLogin = "" Then
            bNullLocalLoginExists = True
            Exit For
          End If
        Next

        ' When no such mapping exists, the file first drops the mapping for @locallogin = null, so
        ' replaying it leaves no mapping for a null local login.
        If bNullLocalLoginExists = False Then
          sremotelogin = "exec master.dbo.sp_droplinkedsrvlogin " & vbCrLf & vbTab & "@rmtsrvname = '" & oLinkedServer.Name & "', " & vbCrLf & vbTab & "@locallogin = null" & vbCrLf
          strmTextWriter.Write(sremotelogin)
        End If
        ' Each mapping takes one of three shapes. An empty local login gives only @useself. An
        ' impersonating login adds @locallogin. Any other login also adds @rmtuser and a
        ' placeholder password text naming the remote user and data source, which must be replaced
        ' before running.
        For Each oLinkedServerLogin In oLinkedServer.LinkedServerLogins
          If oLinkedServerLogin.LocalLogin = "" Then
            sremotelogin = "exec master.dbo.sp_addlinkedsrvlogin " & vbCrLf & _
              vbTab & "@rmtsrvname = '" & oLinkedServer.Name & "', " & vbCrLf & _
              vbTab & "@useself = " & oLinkedServerLogin.Impersonate & vbCrLf
          Else

            If oLinkedServerLogin.Impersonate = True Then
              sremotelogin = "exec master.dbo.sp_addlinkedsrvlogin " & vbCrLf & _
                vbTab & "@rmtsrvname = '" & oLinkedServer.Name & "', " & vbCrLf & _
                vbTab & "@useself = " & oLinkedServerLogin.Impersonate & ", " & vbCrLf & _
                vbTab & "@locallogin = '" & oLinkedServerLogin.LocalLogin & "'" & vbCrLf

            Else
              sremotelogin = "exec master.dbo.sp_addlinkedsrvlogin " & vbCrLf & _
                vbTab & "@rmtsrvname = '" & oLinkedServer.Name & "', " & vbCrLf & _
                vbTab & "@useself = " & oLinkedServerLogin.Impersonate & ", " & vbCrLf & _
                vbTab & "@locallogin = '" & oLinkedServerLogin.LocalLogin & "', " & vbCrLf & _
                vbTab & "@rmtuser = '" & oLinkedServerLogin.RemoteUser & _
                "', " & vbCrLf & _
                vbTab & "@rmtpassword = !'<provide " & oLinkedServerLogin.RemoteUser & "'s password on " & _
                oLinkedServer.DataSource & ">'" & vbCrLf
            End If

          End If
          ' Each mapping's statement is written as it is built.
          strmTextWriter.Write(sremotelogin)
        Next

        ' All login statements for this linked server run as one batch ending with this single GO.
        strmTextWriter.WriteLine()
        strmTextWriter.WriteLine("GO")
        strmTextWriter.WriteLine()

        strmTextWriter.Flush()
        strmTextWriter.Close()

      Next

    End With
    ScriptLinkedServers = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptLinkedServers) error scripting Linked Servers on server " & goSQLServer.Name)
    Resume Next
  End Function

  ''' <summary>
  ''' Writes one .LGN file for each server login into Logins, using login-specific flag values.
  ''' </summary>
  Public Function ScriptLogins() As Boolean
    On Error GoTo TrapError
    Dim oSQLLogin As SQLDMO.Login
    ArchiveLogEvent(Space(5 * iLevel) & "Logins")

    mActivityDetail.WriteActivityLevel("Logins")
    mActivityDetail.WriteActivityDetail("")
    iScriptType = CType(4101, SQLDMO.SQLDMO_SCRIPT_TYPE)
    iScript2Type = CType(1048576, SQLDMO.SQLDMO_SCRIPT2_TYPE)
    With goSQLServer
      For Each oSQLLogin In .Logins
        If gbCancelRequested = True Then
          Exit Function
        End If
        mActivityDetail.WriteActivityDetail(oSQLLogin.Name)
        sFileName = gsWorkingFolderRoot & "\" & "Logins\" & GoodFileName(oSQLLogin.Name) & ".LGN"
        strmTextWriter = IO.File.CreateText(sFileName)
        strmTextWriter.WriteLine("-- Login: " & oSQLLogin.Name)
        If gsLicensedCompany = "Unlicensed Trial Software" Then
          strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
        End If
        strmTextWriter.WriteLine("-- " & gsLicensedCompany)
        strmTextWriter.WriteLine()
        ' The sa login is scripted with SQLDMOScript_Default instead of iScriptType.
        If oSQLLogin.Name <> "sa" Then
          strmTextWriter.Write(oSQLLogin.Script(iScriptType, , _
              iScript2Type))
        Else
          strmTextWriter.Write(oSQLLogin.Script(SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default, , _
              iScript2Type))
        End If
        strmTextWriter.Flush()
        strmTextWriter.Close()


      Next
    End With
    ScriptLogins = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptLogins) error scripting Logins on server " & goSQLServer.Name)
    Resume Next
  End Function

  ''' <summary>
  ''' Writes one .OPR file for each SQL Agent operator into AgentOperators, using the default flags.
  ''' </summary>
  Public Function ScriptOperators() As Boolean
    On Error GoTo TrapError
    Dim oOperator As SQLDMO.Operator
    ' for right now script everything
    iScriptType = SQLDMO.SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default
    iScript2Type = SQLDMO.SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_Default
    ArchiveLogEvent(Space(5 * iLevel) & "AgentOperators")
    mActivityDetail.WriteActivityLevel("Agent Operators")
    mActivityDetail.WriteActivityDetail("")
    With goSQLServer.JobServer
      For Each oOperator In .Operators
        If gbCancelRequested = True Then
          Exit Function
        End If
        mActivityDetail.WriteActivityDetail(oOperator.Name)
        sFileName = gsWorkingFolderRoot & "\" & "AgentOperators\" & GoodFileName(oOperator.Name) & ".OPR"
        strmTextWriter = IO.File.CreateText(sFileName)
        strmTextWriter.WriteLine("-- Operator: " & oOperator.Name)
        If gsLicensedCompany = "Unlicensed Trial Software" Then
          strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
        End If
        strmTextWriter.WriteLine("-- " & gsLicensedCompany)
        strmTextWriter.WriteLine()
        strmTextWriter.Write(oOperator.Script _
            (iScriptType, , iScript2Type))
        strmTextWriter.Flush()
        strmTextWriter.Close()
      Next
    End With
    ScriptOperators = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptOperators) error scripting Operator " & If(oOperator Is Nothing, "", oOperator.Name))
    Resume Next
  End Function

  ''' <summary>
  ''' Writes six reports into ServerConfiguration: server properties, server attributes, version
  ''' info, startup options, xp_loginconfig output, and an sp_configure script that replays the
  ''' running values. Each file gets the usual header first. A cancel found after a header closes
  ''' that file and exits, so later files are not written. With Resume Next, a failing property or
  ''' query row is skipped and the next statement runs.
  ''' </summary>
  Public Function ScriptServerConfiguration() As Boolean
    On Error GoTo TrapError

    Dim oConfigValue As SQLDMO.ConfigValue
    Dim oProperty As SQLDMO.Property
    Dim oQueryResults As SQLDMO.QueryResults2
    Dim i As Integer
    Dim j As Integer
    Dim sValue As String

    If gbCancelRequested = True Then
      Exit Function
    End If

    ArchiveLogEvent(Space(5 * iLevel) & "ServerConfiguration")

    mActivityDetail.WriteActivityLevel("Server Configuration")

    mActivityDetail.WriteActivityDetail("server_properties.txt")
    sFileName = gsWorkingFolderRoot & "\" & "ServerConfiguration\" & "server_properties.txt"
    strmTextWriter = IO.File.CreateText(sFileName)
    strmTextWriter.WriteLine("Server Properties")
    If gsLicensedCompany = "Unlicensed Trial Software" Then
      strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
    End If
    strmTextWriter.WriteLine("-- " & gsLicensedCompany)
    strmTextWriter.WriteLine()
    If gbCancelRequested = True Then
      strmTextWriter.Close()
      Exit Function
    End If
    With goSQLServer
      For Each oProperty In .Properties
        ' Properties whose Type is 24 are left out entirely. ApplicationName is written with fixed
        ' text instead of its value, and VersionString has its line feeds widened to CR LF.
        If oProperty.Type <> 24 Then
          If oProperty.Name = "ApplicationName" Then
            strmTextWriter.WriteLine(oProperty.Name & " = Dana Whitfield's DDL Archive Utility")
          Else
            If oProperty.Name = "VersionString" Then
              strmTextWriter.WriteLine(oProperty.Name & " = " & Replace(oProperty.Value, vbLf, vbCrLf))
            Else
              ' Names left out: the session values PID, ProcessID, ConnectionID, ServerTime and
              ' HostName; the Is... role flags; and Password, TrueLogin, UserData and UserProfile.
              If oProperty.Name <> "PID" And _
              oProperty.Name <> "ServerTime" And oProperty.Name <> "ProcessID" And oProperty.Name <> "ConnectionID" And _
              oProperty.Name <> "HostName" And _
              oProperty.Name <> "Isbulkadmin" And oProperty.Name <> "Isdbcreator" And _
              oProperty.Name <> "Isdiskadmin" And oProperty.Name <> "Isprocessadmin" And _
              oProperty.Name <> "Issecurityadmin" And oProperty.Name <> "Isserveradmin" And _
              oProperty.Name <> "Password" And oProperty.Name <> "TrueLogin" And _
              oProperty.Name <> "UserData" And oProperty.Name <> "UserProfile" Then
                strmTextWriter.WriteLine(oProperty.Name & " = " & oProperty.Value)
              End If
            End If
          End If
        End If
      Next

    End With
    strmTextWriter.Flush()
    strmTextWriter.Close()

    mActivityDetail.WriteActivityDetail("server attributes")
    sFileName = gsWorkingFolderRoot & "\" & "ServerConfiguration\" & "server_attributes.txt"
    strmTextWriter = IO.File.CreateText(sFileName)
    strmTextWriter.WriteLine("Server Attributes")
    If gsLicensedCompany = "Unlicensed Trial Software" Then
      strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
    End If
    strmTextWriter.WriteLine("-- " & gsLicensedCompany)
    strmTextWriter.WriteLine()
    If gbCancelRequested = True Then
      strmTextWriter.Close()
      Exit Function
    End If
    strmTextWriter.WriteLine("Server Attributes for " & goSQLServer.Name)
    oQueryResults = CType(goSQLServer.EnumServerAttributes, SQLDMO.QueryResults2)
    ' Column width rule: when a column's maximum length exceeds the length of its name, each cell
    ' is padded to maximum + 2; otherwise to name length + 5. Example: attribute_name (14
    ' characters) with maximum 30 gives a 32-wide column, so the header gets 18 spaces and a
    ' 10-character value gets 22.
    For j = 1 To oQueryResults.Columns

      If oQueryResults.ColumnMaxLength(j) > Len(oQueryResults.ColumnName(j)) Then
        strmTextWriter.Write(oQueryResults.ColumnName(j) & Space(2 + _
                        oQueryResults.ColumnMaxLength(j) - Len(oQueryResults.ColumnName(j))))
      Else
        strmTextWriter.Write(oQueryResults.ColumnName(j) & _
              Space(5))
      End If
    Next
    strmTextWriter.WriteLine()
    strmTextWriter.WriteLine()
    For i = 1 To oQueryResults.Rows
      For j = 1 To oQueryResults.Columns
        ' Only this first branch writes the value with its CR and LF characters replaced. The
        ' padding still uses the length of the unmodified value.
        sValue = Replace(Replace(oQueryResults.GetColumnString(i, j), vbCr, vbCrLf), vbLf, vbCrLf)

        If oQueryResults.ColumnMaxLength(j) > Len(oQueryResults.ColumnName(j)) Then
          strmTextWriter.Write(sValue & Space(2 + _
                          oQueryResults.ColumnMaxLength(j) - Len(oQueryResults.GetColumnString(i, j))))
        Else
          ' Example for the narrow case: a 10-character name with maximum 8 gives a 15-wide
          ' header, and a 4-character value gets 11 spaces to reach 15.
          strmTextWriter.Write(oQueryResults.GetColumnString(i, j) & _
          Space(5 + Len(oQueryResults.ColumnName(j)) - Len(oQueryResults.GetColumnString(i, j))))
        End If
      Next
      strmTextWriter.WriteLine()
    Next
    strmTextWriter.Flush()
    strmTextWriter.Close()

    mActivityDetail.WriteActivityDetail("xp_msver")
    sFileName = gsWorkingFolderRoot & "\" & "ServerConfiguration\" & "xp_msver.txt"
    strmTextWriter = IO.File.CreateText(sFileName)
    strmTextWriter.WriteLine("xp_msver")
    If gsLicensedCompany = "Unlicensed Trial Software" Then
      strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
    End If
    strmTextWriter.WriteLine("-- " & gsLicensedCompany)
    strmTextWriter.WriteLine()
    If gbCancelRequested = True Then
      strmTextWriter.Close()
      Exit Function
    End If

    strmTextWriter.WriteLine()
    strmTextWriter.WriteLine("Version Info (xp_msver) for " & goSQLServer.Name)
    strmTextWriter.WriteLine()
    ' Version info is laid out with the same width rule as the attributes, but without replacing
    ' line breaks.
    oQueryResults = CType(goSQLServer.EnumVersionInfo(), SQLDMO.QueryResults2)

    For j = 1 To oQueryResults.Columns
      If oQueryResults.ColumnMaxLength(j) > Len(oQueryResults.ColumnName(j)) Then
        strmTextWriter.Write(oQueryResults.ColumnName(j) & Space(2 + _
                        oQueryResults.ColumnMaxLength(j) - Len(oQueryResults.ColumnName(j))))
      Else
        strmTextWriter.Write(oQueryResults.ColumnName(j) & _
              Space(5))
      End If
    Next
    strmTextWriter.WriteLine()
    strmTextWriter.WriteLine()
    For i = 1 To oQueryResults.Rows
      For j = 1 To oQueryResults.Columns
        If oQueryResults.ColumnMaxLength(j) > Len(oQueryResults.ColumnName(j)) Then
          strmTextWriter.Write(oQueryResults.GetColumnString(i, j) & Space(2 + _
                          oQueryResults.ColumnMaxLength(j) - Len(oQueryResults.GetColumnString(i, j))))
        Else
          strmTextWriter.Write(oQueryResults.GetColumnString(i, j) & _
          Space(5 + Len(oQueryResults.ColumnName(j)) - Len(oQueryResults.GetColumnString(i, j))))
        End If
      Next
      strmTextWriter.WriteLine()
    Next
    strmTextWriter.Flush()
    strmTextWriter.Close()

    mActivityDetail.WriteActivityDetail("startup options")
    sFileName = gsWorkingFolderRoot & "\" & "ServerConfiguration\" & "startup_options.txt"
    strmTextWriter = IO.File.CreateText(sFileName)
    strmTextWriter.WriteLine("Startup Options")
    If gsLicensedCompany = "Unlicensed Trial Software" Then
      strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
    End If
    strmTextWriter.WriteLine("-- " & gsLicensedCompany)
    strmTextWriter.WriteLine()
    If gbCancelRequested = True Then
      strmTextWriter.Close()
      Exit Function
    End If
    strmTextWriter.WriteLine()
    strmTextWriter.WriteLine("Startup options for " & goSQLServer.Name)
    ' Configuration.Parameters is indexed from 1, and each startup parameter goes on its own
    ' tab-indented line.
    For i = 1 To goSQLServer.Configuration.Parameters.Count
      strmTextWriter.WriteLine(vbTab & goSQLServer.Configuration.Parameters.Item(i))
    Next
    strmTextWriter.Flush()
    strmTextWriter.Close()

    mActivityDetail.WriteActivityDetail("xp_loginconfig")
    sFileName = gsWorkingFolderRoot & "\" & "ServerConfiguration\" & "xp_loginconfig.txt"
    strmTextWriter = IO.File.CreateText(sFileName)
    strmTextWriter.WriteLine("xp_loginconfig")
    If gsLicensedCompany = "Unlicensed Trial Software" Then
      strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
    End If
    strmTextWriter.WriteLine("-- " & gsLicensedCompany)
    strmTextWriter.WriteLine()
    If gbCancelRequested = True Then
      strmTextWriter.Close()
      Exit Function
    End If
    strmTextWriter.WriteLine()
    strmTextWriter.WriteLine("xp_loginconfig results for " & goSQLServer.Name)
    strmTextWriter.WriteLine("Use SQL Server Enterprise Manager to set the login mode and audit level")
    strmTextWriter.WriteLine()
    strmTextWriter.WriteLine()
    ' xp_loginconfig can return several result sets. Each one is made current in turn and printed
    ' with fixed 30-character columns.
    oQueryResults = CType(goSQLServer.ExecuteWithResults("exec xp_loginconfig"), SQLDMO.QueryResults2)
    For k As Integer = 1 To oQueryResults.ResultSets
      oQueryResults.CurrentResultSet = k
      For j = 1 To oQueryResults.Columns
        ' The width of 30 is measured on the trimmed text, so a 5-character name or value gets 25
        ' spaces.
        strmTextWriter.Write(oQueryResults.ColumnName(j) & _
           Space(30 - Len(Trim(oQueryResults.ColumnName(j)))))
      Next
      strmTextWriter.WriteLine()
      For i = 1 To oQueryResults.Rows
        For j = 1 To oQueryResults.Columns
          ' Comparing with vbNullString is also True for an empty string, so empty and missing
          ' cells both print NULL, padded with 26 spaces to the same 30 width.
          If oQueryResults.GetColumnString(i, j) = vbNullString Then
            strmTextWriter.Write("NULL" & _
               Space(26))
          Else
            strmTextWriter.Write(oQueryResults.GetColumnString(i, j) & _
               Space(30 - Len(Trim(oQueryResults.GetColumnString(i, j)))))
          End If
        Next
        strmTextWriter.WriteLine()
      Next
    Next
    strmTextWriter.Flush()
    strmTextWriter.Close()
    With goSQLServer
      ' Turned on before the ConfigValues loop so that the advanced settings are listed as well.
      .Configuration.ShowAdvancedOptions = True

      mActivityDetail.WriteActivityDetail("sp_configure")
      sFileName = gsWorkingFolderRoot & "\" & "ServerConfiguration\" & "sp_configure.sql"
      strmTextWriter = IO.File.CreateText(sFileName)
      strmTextWriter.WriteLine("sp_configure")
      If gsLicensedCompany = "Unlicensed Trial Software" Then
        strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
      End If
      strmTextWriter.WriteLine("-- " & gsLicensedCompany)
      strmTextWriter.WriteLine()
      If gbCancelRequested = True Then
        strmTextWriter.Close()
        Exit Function
      End If

      strmTextWriter.WriteLine("-- configuration for server " & goSQLServer.Name)
      strmTextWriter.WriteLine()

      ' For each value, the script writes exec sp_configure 'name',running value, then RECONFIGURE
      ' WITH OVERRIDE for dynamic options or plain RECONFIGURE otherwise. A NOTE is added when the
      ' running and current values differ: running 0 with current 1 means the value becomes 1 at
      ' the next restart.
      For Each oConfigValue In .Configuration.ConfigValues
        ' The file is closed before exiting, so the partial script stays on disk.
        If gbCancelRequested = True Then
          strmTextWriter.Close()
          Exit Function
        End If
        strmTextWriter.WriteLine("exec sp_configure '" & oConfigValue.Name & "'," & oConfigValue.RunningValue)
        If oConfigValue.DynamicReconfigure = True Then
          strmTextWriter.WriteLine("RECONFIGURE WITH OVERRIDE -- running value changes immediately")
        Else
          strmTextWriter.WriteLine("RECONFIGURE -- running value changes next SQL Server restart")
        End If
        If oConfigValue.RunningValue <> oConfigValue.CurrentValue Then
          strmTextWriter.WriteLine()
          strmTextWriter.WriteLine("-- NOTE! when SQL Server next restarts " & oConfigValue.Name & " will change to " & oConfigValue.CurrentValue)
        End If

        strmTextWriter.WriteLine()
        strmTextWriter.WriteLine("GO")
        strmTextWriter.WriteLine()
      Next
    End With

    strmTextWriter.Flush()
    strmTextWriter.Close()

    ScriptServerConfiguration = True
    On Error GoTo 0
    Exit Function
TrapError:
    ' On a server whose major version is not 8, this one error number is passed over without
    ' logging; every other error is logged. Resume Next runs in both cases.
    If giSQLVersion <> 8 And Err.Number = -2147199975 Then   'skip error for 7.0

    Else
      ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
      ArchiveLogEvent("(ScriptServerConfiguration) error scripting Configuration info on server " & goSQLServer.Name)
    End If


    Resume Next

  End Function

  ''' <summary>
  ''' Writes one .sql file into ServerRoleMembers for each server role that has members, with each
  ''' member as an sp_addsrvrolemember call followed by GO. Roles without members get no file.
  ''' </summary>
  Public Function ScriptServerRoles() As Boolean
    On Error GoTo TrapError

    Dim oServerRole As SQLDMO.ServerRole
    Dim oQueryResults As SQLDMO.QueryResults2
    Dim i As Integer

    If gbCancelRequested = True Then
      Exit Function
    End If
    ArchiveLogEvent(Space(5 * iLevel) & "ServerRoleMembers")

    mActivityDetail.WriteActivityLevel("Server Roles")
    mActivityDetail.WriteActivityDetail("")
    With goSQLServer
      For Each oServerRole In .ServerRoles
        If gbCancelRequested = True Then
          Exit Function
        End If
        oQueryResults = CType(oServerRole.EnumServerRoleMember, SQLDMO.QueryResults2)
        If oQueryResults.Rows > 0 Then
          sFileName = gsWorkingFolderRoot & "\ServerRoleMembers\" & GoodFileName(oServerRole.Name) & ".sql"
          strmTextWriter = IO.File.CreateText(sFileName)
          strmTextWriter.WriteLine("-- Server Role: " & oServerRole.Name)
          If gsLicensedCompany = "Unlicensed Trial Software" Then
            strmTextWriter.WriteLine("-- Script generated by Dana Whitfield's DDL Archive Utility using")
          End If
          strmTextWriter.WriteLine("-- " & gsLicensedCompany)
          strmTextWriter.WriteLine()

          For i = 1 To oQueryResults.Rows
            ' GetRangeString(i, , i) reads row i and is trimmed to the member name. For sa on
            ' version 8, the call is prefixed with an If on
            ' SERVERPROPERTY('IsIntegratedSecurityOnly') = 0 and a tab, so replaying the file adds
            ' sa only when SQL logins are allowed.
            If Trim(oQueryResults.GetRangeString(i, , i)) = "sa" And giSQLVersion = 8 Then
              strmTextWriter.WriteLine("If SERVERPROPERTY ('IsIntegratedSecurityOnly') = 0")
              strmTextWriter.WriteLine()
              strmTextWriter.Write(vbTab)
            End If

            strmTextWriter.Write("exec sp_addsrvrolemember [" & Trim(oQueryResults.GetRangeString(i, , i)) & "], [" & oServerRole.Name & "]")
            strmTextWriter.WriteLine()
            strmTextWriter.WriteLine("GO")
            strmTextWriter.WriteLine()
          Next
          strmTextWriter.Flush()
          strmTextWriter.Close()
        End If
      Next
    End With
    ScriptServerRoles = True
    On Error GoTo 0
    Exit Function
TrapError:
    ArchiveLogEvent("(" & Err.Number & ") " & vbCrLf & Err.Description)
    ArchiveLogEvent("(ScriptServerRoles) error scripting Server Role " & oServerRole.Name)
    Resume Next
  End Function

  ''' <summary>
  ''' Turns an object name into a file name. Each of 22 characters (\ / : * ? " &lt; &gt; | $ ( ) [
  ''' ] { } ; = ' ! % ,) becomes ~, tabs are removed, and leading and trailing spaces are trimmed.
  ''' Dots and inner spaces are kept, so "dbo.Order [Old]" gives "dbo.Order ~Old~".
  ''' </summary>
  Public Function GoodFileName(ByVal sObjectName As String) As String

    sObjectName = Replace(sObjectName, "\", "~")
    sObjectName = Replace(sObjectName, "/", "~")
    sObjectName = Replace(sObjectName, ":", "~")
    sObjectName = Replace(sObjectName, "*", "~")
    sObjectName = Replace(sObjectName, "?", "~")
    sObjectName = Replace(sObjectName, """", "~")
    sObjectName = Replace(sObjectName, "<", "~")
    sObjectName = Replace(sObjectName, ">", "~")
    sObjectName = Replace(sObjectName, "|", "~")
    sObjectName = Replace(sObjectName, "$", "~")
    sObjectName = Replace(sObjectName, "(", "~")
    sObjectName = Replace(sObjectName, ")", "~")
    sObjectName = Replace(sObjectName, "[", "~")
    sObjectName = Replace(sObjectName, "]", "~")
    sObjectName = Replace(sObjectName, "{", "~")
    sObjectName = Replace(sObjectName, "}", "~")
    sObjectName = Replace(sObjectName, ";", "~")
    sObjectName = Replace(sObjectName, "=", "~")
    sObjectName = Replace(sObjectName, "'", "~")
    sObjectName = Replace(sObjectName, "!", "~")
    sObjectName = Replace(sObjectName, "%", "~")
    sObjectName = Replace(sObjectName, ",", "~")
    Return Trim(Replace(sObjectName, vbTab, ""))

  End Function

  ''' <summary>
  ''' Finds the "DB" row whose DatabaseName equals oDatabase.Name and whose SQLServerName matches
  ''' the selected server. It then runs the per-database sections that row enables, in a fixed
  ''' order. A database that is in an unusable state or has a blocking option is logged, its row is
  ''' deleted from dsArchUtil, and nothing is written for it.
  ''' </summary>
  Public Function ScriptDBIfIncluded() As Boolean
    Dim oDataTable As System.Data.DataTable
    Dim oRow As System.Data.DataRow
    Dim bIncludeDatabase As Boolean
    Dim oDelRowException As System.Data.DeletedRowInaccessibleException
    Dim sScriptFolder As String
    Dim sDBError As String


    For Each oDataTable In dsArchUtil.Tables

      If gbCancelRequested = True Then
        Exit Function
      End If
      If oDataTable.TableName = "DB" Then

        For Each oRow In oDataTable.Rows
          If gbCancelRequested = True Then
            Exit Function
          End If
          ' Reading a row that is marked as deleted raises DeletedRowInaccessibleException. The
          ' empty Catch below skips such rows and moves on to the next one.
          Try
            ' The server name is compared through UCase on both sides, while the database name is
            ' compared as it is.
            bIncludeDatabase = oRow.Item("DatabaseName") = oDatabase.Name
            If bIncludeDatabase And UCase(oRow.Item("SQLServerName")) = UCase(gsSelectedSQLServer) Then

              ' Only status 0 and status 1024 let scripting continue. The branches below just
              ' choose the reason that is logged, and any status without a branch logs unknown.
              If oDatabase.Status <> 0 And oDatabase.Status <> 1024 Then
                sDBError = "Database " & oDatabase.Name & " not scripted because Database status is "
                If oDatabase.Status = 32768 Then
                  ArchiveLogEvent(sDBError & "EmergencyMode")
                ElseIf oDatabase.Status = 992 Then
                  ArchiveLogEvent(sDBError & "Inaccessible")
                ElseIf oDatabase.Status = 32 Then
                  ArchiveLogEvent(sDBError & "Loading")
                ElseIf oDatabase.Status = 512 Then
                  ArchiveLogEvent(sDBError & "Offline")
                ElseIf oDatabase.Status = 192 Then
                  ArchiveLogEvent(sDBError & "Recovering")
                ElseIf oDatabase.Status = 256 Then
                  ArchiveLogEvent(sDBError & "Suspect")
                Else
                  ArchiveLogEvent(sDBError & "unknown")
                End If
                ' Deleting the row removes this database from dsArchUtil, and exiting ends the
                ' work for it.
                oRow.Delete()
                Exit Function
              End If

              sDBError = "Database " & oDatabase.Name & " not scripted because Database option "
              ' The DBO-use-only, offline and single-user options are handled the same way: log
              ' the reason, delete the row, exit.
              If oDatabase.DBOption.DBOUseOnly = True Then
                ArchiveLogEvent(sDBError & "DBOUseOnly = True")
                oRow.Delete()
                Exit Function
              End If
              If oDatabase.DBOption.Offline = True Then
                ArchiveLogEvent(sDBError & "Offline = True")
                oRow.Delete()
                Exit Function
              End If
              If oDatabase.DBOption.SingleUser = True Then
                ArchiveLogEvent(sDBError & "SingleUser = True")
                oRow.Delete()
                Exit Function
              End If

              sScriptFolder = gsWorkingFolderRoot & "\" & oDatabase.Name
              ' The database folder must exist before ScriptDB and every section run, because
              ' File.CreateText does not create missing folders.
              Directory.CreateDirectory(gsWorkingFolderRoot & "\" & oDatabase.Name)
              If oRow.Item("IncludeDBScript") = True Then
                ScriptDB()
              End If

              ' Raised to 2 after ScriptDB so the section headings are indented under the database
              ' heading. ScriptSQL_Main sets it back to 1 for the next database.
              iLevel = 2
              If gbCancelRequested = True Then
                Exit Function
              End If
              ' Each section creates its own subfolder just before its routine runs. The order
              ' here is the order in which the sections appear in the log and on the activity
              ' display.
              If oRow.Item("IncludeDataTypes") = True Then
                Directory.CreateDirectory(sScriptFolder & "\" & "DataTypes")
                ScriptDataTypes()
              End If

              If gbCancelRequested = True Then
                Exit Function
              End If
              If oRow.Item("IncludeDefaults") = True Then
                Directory.CreateDirectory(sScriptFolder & "\" & "Defaults")
                ScriptDefaults()
              End If

              If gbCancelRequested = True Then
                Exit Function
              End If
              If oRow.Item("IncludeFunctions") = True Then
                Directory.CreateDirectory(sScriptFolder & "\" & "Functions")
                ScriptFunctions()
              End If

              If gbCancelRequested = True Then
                Exit Function
              End If
              If oRow.Item("IncludeProcedures") = True Then
                Directory.CreateDirectory(sScriptFolder & "\" & "Procedures")
                ScriptProcedures()
              End If

              If gbCancelRequested = True Then
                Exit Function
              End If
              If oRow.Item("IncludeRoles") = True Then
                Directory.CreateDirectory(sScriptFolder & "\" & "Roles")
                ScriptRoles()
              End If

              If gbCancelRequested = True Then
                Exit Function
              End If
              If oRow.Item("IncludeRules") = True Then
                Directory.CreateDirectory(sScriptFolder & "\" & "Rules")
                ScriptRules()
              End If

              If gbCancelRequested = True Then
                Exit Function
              End If
              If oRow.Item("IncludeTables") = True Then
                Directory.CreateDirectory(sScriptFolder & "\" & "Tables")
                ScriptTables()
              End If

              If gbCancelRequested = True Then
                Exit Function
              End If
              If oRow.Item("IncludeTriggers") = True Then
                Directory.CreateDirectory(sScriptFolder & "\" & "Triggers")
                ScriptTriggers()
              End If

              If gbCancelRequested = True Then
                Exit Function
              End If
              If oRow.Item("IncludeUsers") = True Then
                Directory.CreateDirectory(sScriptFolder & "\" & "Users")
                ScriptUsers()
              End If

              If gbCancelRequested = True Then
                Exit Function
              End If
              If oRow.Item("IncludeViews") = True Then
                Directory.CreateDirectory(sScriptFolder & "\" & "Views")
                ScriptViews()
              End If

              ' Stops after the first matching row, so a second row for the same database and
              ' server is never used.
              Exit Function
            End If

          Catch oDelRowException
          End Try

        Next

      End If

    Next

  End Function

  ''' <summary>
  ''' Finds the first "Srv" row whose SQLServerName matches the selected server, ignoring case, and
  ''' runs the server-level sections it enables. Before each section it checks for a cancel and
  ''' creates that section's folder under gsWorkingFolderRoot. Later matching rows are ignored.
  ''' </summary>
  Public Function ScriptSrvIfIncluded() As Boolean
    Dim oDataTable As System.Data.DataTable
    Dim oRow As System.Data.DataRow
    Dim bIncludeServer As Boolean

    For Each oDataTable In dsArchUtil.Tables

      If gbCancelRequested = True Then
        Exit Function
      End If
      If oDataTable.TableName = "Srv" Then

        For Each oRow In oDataTable.Rows
          If gbCancelRequested = True Then
            Exit Function
          End If
          bIncludeServer = UCase(oRow.Item("SQLServerName")) = UCase(gsSelectedSQLServer)
          If bIncludeServer Then

            If gbCancelRequested = True Then
              Exit Function
            End If
            If oRow.Item("IncludeAlerts") = True Then
              Directory.CreateDirectory(gsWorkingFolderRoot & "\AgentAlerts")
              ScriptAlerts()
            End If

            If gbCancelRequested = True Then
              Exit Function
            End If
            If oRow.Item("IncludeBackupDevices") = True Then
              Directory.CreateDirectory(gsWorkingFolderRoot & "\BackupDevices")
              ScriptBackupDevices()
            End If

            If gbCancelRequested = True Then
              Exit Function
            End If
            If oRow.Item("IncludeJobs") = True Then
              Directory.CreateDirectory(gsWorkingFolderRoot & "\Jobs")
              ScriptJobs()
            End If

            If gbCancelRequested = True Then
              Exit Function
            End If
            ' Both DTS options create a new cScriptDTSPackages and pass it the current iLevel and
            ' the name of the folder created just before the call.
            Dim objScriptDTSPackages As cScriptDTSPackages
            If oRow.Item("IncludeLocalDTSPackages") = True Then
              Directory.CreateDirectory(gsWorkingFolderRoot & "\DTSPackagesLocal")
              objScriptDTSPackages = New cScriptDTSPackages
              objScriptDTSPackages.ScriptServerPkgs("DTSPackagesLocal", iLevel)
            End If

            If gbCancelRequested = True Then
              Exit Function
            End If
            If oRow.Item("IncludeRepositoryDTSPackages") = True Then
              Directory.CreateDirectory(gsWorkingFolderRoot & "\DTSPackagesRepository")
              objScriptDTSPackages = New cScriptDTSPackages
              objScriptDTSPackages.ScriptServerPkgs("DTSPackagesRepository", iLevel)
            End If

            If gbCancelRequested = True Then
              Exit Function
            End If
            If oRow.Item("IncludeLinkedServers") = True Then
              Directory.CreateDirectory(gsWorkingFolderRoot & "\LinkedServers")
              ScriptLinkedServers()
            End If

            If gbCancelRequested = True Then
              Exit Function
            End If
            If oRow.Item("IncludeLogins") = True Then
              Directory.CreateDirectory(gsWorkingFolderRoot & "\Logins")
              ScriptLogins()
            End If

            If gbCancelRequested = True Then
              Exit Function
            End If
            If oRow.Item("IncludeOperators") = True Then
              Directory.CreateDirectory(gsWorkingFolderRoot & "\AgentOperators")
              ScriptOperators()
            End If

            If gbCancelRequested = True Then
              Exit Function
            End If
            If oRow.Item("IncludeServerConfiguration") = True Then
              Directory.CreateDirectory(gsWorkingFolderRoot & "\ServerConfiguration")
              ScriptServerConfiguration()
            End If

            If gbCancelRequested = True Then
              Exit Function
            End If
            If oRow.Item("IncludeServerRoles") = True Then
              Directory.CreateDirectory(gsWorkingFolderRoot & "\ServerRoleMembers")
              ScriptServerRoles()
            End If

            ' Returning here means rows after the first match are never read.
            Exit Function
          End If
        Next

      End If

    Next

  End Function

End Module
