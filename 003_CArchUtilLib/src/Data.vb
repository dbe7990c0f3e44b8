' Reads and writes the archive utility's configuration and change log in the admin database on the
' selected SQL Server, using connection settings held in module-level globals. LoadConfig pulls
' the joined server and database configuration as XML into the shared dsArchUtil dataset. It then
' copies the selected server's SourceSafe, working-folder and license values into globals.
' SaveConfigToXMLFile writes that same dataset under the working folder root that LoadConfig
' computes, so it depends on LoadConfig running first. LogChangeToTable records one SourceSafe
' item change through a stored procedure, and DBConfigSetDefault runs another stored procedure
' that LoadConfig calls first when the execution mode is 1.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Xml
Imports System.Windows.Forms
Imports SourceSafeTypeLib
Imports Microsoft.Data.SqlXml
Imports System.Runtime.InteropServices

Module Data

    ' /// Working with this module? Be sure to read Globals.VB for additional information.

    ' ************************************************************************************************
    ' Routine...: LoadConfig
    ' Purpose...: This routine will load the server and database configuration records from
    '             ArchUtilSrvConfig and ArchUtilDBConfig into dsArchUtil and set the globals
    '             for the selected server
    ' ************************************************************************************************
    Friend Function LoadConfig()

        ' In execution mode 1 the defaults stored procedure runs before the configuration is read,
        ' so its changes are in place for the query below.
        If giExecutionMode = 1 Then _
            Data.DBConfigSetDefault()

        Dim dtbASD As DataTable
        Dim drowASD As DataRow
        Dim adapterXML As SqlXmlAdapter
        Dim CmdXML As SqlXmlCommand
        Dim xmlCmdText As String

        Try

			' SqlXmlCommand takes an OLE DB style connection string, which is why this one names
			' the sqloledb provider while the SqlConnection strings further down do not; both
			' point at the admin database.
			If gbSQLUseTrusted = True Then
				gsConnectionString = "provider=sqloledb;data provider=sqloledb;Server=" & gsSelectedSQLServer & ";database=admin;Integrated Security=SSPI"
			Else
				gsConnectionString = "provider=sqloledb;data provider=sqloledb;Server=" & gsSelectedSQLServer & ";database=admin;User ID=" & gsSQLLoginName & ";Password=" & gsSQLPassword
			End If

			' FOR XML AUTO names elements after the table aliases, so the filled dataset gets
			' tables called Srv and DB, with each DB element nested under its Srv element.
			xmlCmdText = "select " & _
						 "Srv.LocalWorkingFolder , " & _
						 "Srv.SQLServerName , " & _
						 "Srv.VSSPassword , " & _
						 "Srv.VSSRootProject , " & _
						 "Srv.VSSShare , " & _
						 "Srv.VSSUserName , " & _
						 "Srv.LicenseCode , " & _
						 "Srv.LicensedCompany , " & _
						 "Srv.LicensedUser , " & _
						 "Srv.IncludeAlerts , " & _
						 "Srv.IncludeBackupDevices , " & _
						 "Srv.IncludeJobs , " & _
						 "Srv.IncludeLinkedServers , " & _
						 "Srv.IncludeLocalDTSPackages , " & _
						 "Srv.IncludeLogins , " & _
						 "Srv.IncludeOperators , " & _
						 "Srv.IncludeRepositoryDTSPackages , " & _
						 "Srv.IncludeServerConfiguration , " & _
						 "Srv.IncludeServerRoles , " & _
						 "DB.DatabaseName , " & _
						 "DB.SQLServerName , " & _
						 "DB.IncludeDataTypes , " & _
						 "DB.IncludeDBScript , " & _
						 "DB.IncludeDefaults , " & _
						 "DB.IncludeFunctions , " & _
						 "DB.IncludeProcedures , " & _
						 "DB.IncludeRoles , " & _
						 "DB.IncludeRules , " & _
						 "DB.IncludeTables , " & _
						 "DB.IncludeTriggers , " & _
						 "DB.IncludeUsers , " & _
						 "DB.IncludeViews " & _
					"from " & _
						 "admin.dbo.ArchUtilSrvConfig Srv " & _
					"join " & _
						 "admin.dbo.ArchUtilDBConfig DB " & _
				    "on " & _
						 "Srv.SQLServerName = DB.SQLServerName " & _
		   	   "for XML Auto"

			CmdXML = New SqlXmlCommand(gsConnectionString)
			' The root tag wraps the returned elements in a single root, so the result is a
			' well-formed document the adapter can load.
			CmdXML.RootTag = "ArchiveConfiguration"
			CmdXML.OutputEncoding = "utf-8"
			CmdXML.CommandText = xmlCmdText
			CmdXML.CommandType = SqlXmlCommandType.Sql

			adapterXML = New SqlXmlAdapter(CmdXML)

			' Clearing first keeps rows from an earlier load from mixing with this one; Fill
			' infers the table layout from the XML.
			dsArchUtil.Clear()
			adapterXML.Fill(dsArchUtil)

			For Each dtbASD In dsArchUtil.Tables
				' Only the Srv table is read here; the DB rows stay in the dataset and are written
				' out by SaveConfigToXMLFile.
				If dtbASD.TableName = "Srv" Then
					For Each drowASD In dtbASD.Rows
						' Server names compare case-insensitively; if several Srv rows match, the
						' values of the last one win.
						If UCase(drowASD("SQLServerName")) = UCase(gsSelectedSQLServer) Then

							gsSourceSafeShare = CStr(drowASD("VSSShare"))
							' The share value "None - Script Only" turns off check-in, but it is
							' still kept in gsSourceSafeShare and gets a trailing backslash like
							' any other share.
							If gsSourceSafeShare = "None - Script Only" Then
								gbDoCheckIn = False
							Else
								gbDoCheckIn = True
							End If
							' Reversing the string and taking its first character reads the last
							' character, so "C:\Work" becomes "C:\Work\" and an empty value
							' becomes "\".
							If Mid(StrReverse(gsSourceSafeShare), 1, 1) <> "\" Then _
								gsSourceSafeShare &= "\"
                            gsSourceSafeProject = CStr(drowASD("VSSRootProject"))
                            gsSourceSafeUserName = CStr(drowASD("VSSUserName"))
                            gsSourceSafeUserPassword = CStr(drowASD("VSSPassword"))
                            gsLocalWorkingFolder = CStr(drowASD("LocalWorkingFolder"))
							If Mid(StrReverse(gsLocalWorkingFolder), 1, 1) <> "\" Then _
								gsLocalWorkingFolder &= "\"
							' Backslashes in a named instance become tildes so the server fits one
							' folder name: folder "C:\Work\" and server "SRV\INST" give
							' "C:\Work\SRV~INST", with no trailing backslash.
							gsWorkingFolderRoot = gsLocalWorkingFolder & Replace(gsSelectedSQLServer, "\", "~")
                            gsLicensedCompany = CStr(drowASD("LicensedCompany"))
                            gsLicensedUser = CStr(drowASD("LicensedUser"))
                            gsLicenseCode = CStr(drowASD("LicenseCode"))

						End If
					Next
				End If
			Next

			' True is returned even when no Srv row matches, in which case the globals keep their
			' previous values.
			Return True

        Catch sex As SqlException
			' Mode 0 also shows the error in a message box; every mode writes it to the archive
			' log.
			If giExecutionMode = 0 Then
				MessageBox.Show("(LoadConfig) SQL Error: " & CStr(sex.Number) & " " & sex.Message, "Pat Sample's DDL Archive Utility")
			End If
			ArchiveLogEvent("(LoadConfig) SQL Error: " & CStr(sex.Number) & " " & sex.Message)
		End Try

	End Function

	' ************************************************************************************************
	' Routine...: SaveConfigToXMLFile
	' Purpose...: Write the configurations in the dsArchUtil dataset to Archive.xml
	'             in the working folder root.
	' ************************************************************************************************
    Friend Function SaveConfigToXMLFile() As Boolean

        Dim filOutput As FileStream

        Try

            ' The result stays False unless the write completes; the path depends on
            ' gsWorkingFolderRoot, which LoadConfig sets.
            SaveConfigToXMLFile = False
            Dim sFullFileName As String = gsWorkingFolderRoot & "\Archive.xml"


            'turn off read-only file attribute if it is set
            If File.Exists(sFullFileName) Then _
                 File.SetAttributes(sFullFileName, FileAttributes.Normal)

            'open the file - kindof unnecessary as the WriteXML method opens it
            filOutput = File.Open(sFullFileName, FileMode.Create)
            ' WriteXml on a stream writes the data without an inline schema, and FileMode.Create
            ' has already truncated any earlier file.
            dsArchUtil.WriteXml(filOutput)

            filOutput.Flush()
            filOutput.Close()

            SaveConfigToXMLFile = True

        Catch mex As Exception
            If giExecutionMode = 0 Then
                MessageBox.Show("(SaveConfigToXMLFile) General Error: " & mex.Message, "Pat Sample's DDL Archive Utility")
            End If
            ArchiveLogEvent("(SaveConfigToXMLFile) General Error: " & mex.Message & vbCrLf & mex.StackTrace)
            ' Any exception is caught here, so the caller sees only the False result; the stream
            ' is closed if it was opened.
            If Not filOutput Is Nothing Then filOutput.Close()
        End Try

    End Function

    ' *****************************************************************************
    ' Routine...: LogChangeToTable
    ' Purpose...: This routine takes a SourceSafe item to get the database name,
    '             the object name, and the object type.  It then logs those things
    '             to the ArchUtilChanges table.
    ' *****************************************************************************
	Friend Function LogChangeToTable(ByVal VSSItem As VSSItem, ByVal CheckInLevel As Integer, ByVal CheckInAction As String) As Boolean

		Dim sDBName As String
		Dim sType As String

		Dim sqlConn As SqlConnection
		Dim sqlComm As SqlCommand
		Dim sqlParam As SqlParameter

		Try

			' SourceSafe item type 1 is a file; any other type is logged as a project.
			If VSSItem.Type = 1 Then
				sType = "File"
			Else
				sType = "Project"
			End If

			' At check-in level 3 the database name comes from the item's grandparent, and at
			' level 2 only a project takes it from its parent; other cases leave sDBName unset.
			If CheckInLevel = 3 Then
				sDBName = VSSItem.Parent.Parent.Name
			ElseIf CheckInLevel = 2 And sType = "Project" Then '$/Server/Database
				sDBName = VSSItem.Parent.Name
			End If


		Catch gex As Exception
			' A failure while walking the parents is reported but does not stop the insert below.
			If giExecutionMode = 0 Then
				MessageBox.Show("(LogChangeToTable) General Error while logging " & CheckInAction & " action of " & VSSItem.Spec & vbCrLf & gex.Message & vbCrLf & gex.StackTrace, "Pat Sample's DDL Archive Utility")
			End If
			ArchiveLogEvent("(LogChangeToTable) General Error while logging " & CheckInAction & " action of " & VSSItem.Spec & vbCrLf & gex.Message & vbCrLf & gex.StackTrace)
		End Try

		Try

			sqlConn = New SqlConnection
			LogChangeToTable = False

			If gbSQLUseTrusted = True Then
				' Each call opens its own connection to the admin database with a 30 second
				' connect timeout.
				sqlConn.ConnectionString = "Integrated Security=SSPI;initial catalog=admin;data source=" & gsSelectedSQLServer & ";Connect Timeout=30"
			Else
				sqlConn.ConnectionString = "user id=" & gsSQLLoginName & ";password=" & gsSQLPassword & ";initial catalog=admin;data source=" & gsSelectedSQLServer & ";Connect Timeout=30"
			End If
			sqlConn.Open()

			sqlComm = New SqlCommand
			sqlComm.Connection = sqlConn
			sqlComm.CommandText = "admin.dbo.InsertArchUtilChanges"
			sqlComm.CommandType = CommandType.StoredProcedure

			' Parameters are declared with fixed NVarChar sizes and filled by name afterwards;
			' @VSSItemType has size 7, enough for "Project".
			sqlParam = New SqlParameter
			sqlParam.ParameterName = "@SQLServerName"
			sqlParam.SqlDbType = SqlDbType.NVarChar
			sqlParam.Size = 128
			sqlComm.Parameters.Add(sqlParam)

			sqlParam = New SqlParameter
			sqlParam.ParameterName = "@DatabaseName"
			sqlParam.SqlDbType = SqlDbType.NVarChar
			sqlParam.Size = 128
			sqlComm.Parameters.Add(sqlParam)

			sqlParam = New SqlParameter
			sqlParam.ParameterName = "@VSSItem"
			sqlParam.SqlDbType = SqlDbType.NVarChar
			sqlParam.Size = 128
			sqlComm.Parameters.Add(sqlParam)

			sqlParam = New SqlParameter
			sqlParam.ParameterName = "@VSSParent"
			sqlParam.SqlDbType = SqlDbType.NVarChar
			sqlParam.Size = 255
			sqlComm.Parameters.Add(sqlParam)

			sqlParam = New SqlParameter
			sqlParam.ParameterName = "@VSSItemType"
			sqlParam.SqlDbType = SqlDbType.NVarChar
			sqlParam.Size = 7
			sqlComm.Parameters.Add(sqlParam)

			sqlParam = New SqlParameter
			sqlParam.ParameterName = "@ChangeAction"
			sqlParam.SqlDbType = SqlDbType.NVarChar
			sqlParam.Size = 50
			sqlComm.Parameters.Add(sqlParam)

			sqlComm.Parameters("@SQLServerName").Value = gsSelectedSQLServer
			sqlComm.Parameters("@DatabaseName").Value = sDBName
			sqlComm.Parameters("@VSSItem").Value = VSSItem.Name
			' @VSSParent takes the full spec of the parent project, while @VSSItem takes only the
			' item's own name.
			sqlComm.Parameters("@VSSParent").Value = VSSItem.Parent.Spec
			sqlComm.Parameters("@VSSItemType").Value = sType
			sqlComm.Parameters("@ChangeAction").Value = CheckInAction

			sqlComm.ExecuteNonQuery()

			sqlConn.Close()

			' Only a SqlException is caught below; any other exception leaves the function after
			' Finally closes the connection.
			LogChangeToTable = True

		Catch sex As SqlException
			If giExecutionMode = 0 Then
				MessageBox.Show("(LogChangeToTable) SQL Error while logging " & CheckInAction & " action of " & VSSItem.Spec & vbCrLf & CStr(sex.Number) & " " & sex.Message, "Pat Sample's DDL Archive Utility")
			End If
			ArchiveLogEvent("(LogChangeToTable) SQL Error while logging " & CheckInAction & " action of " & VSSItem.Spec & vbCrLf & CStr(sex.Number) & " " & sex.Message)

		Finally
			' Closing an already closed SqlConnection does nothing, so this close after the one in
			' the Try block causes no error.
			sqlConn.Close()
		End Try

	End Function

    ''' <summary>
    ''' Runs the admin.dbo.DBConfigSetDefault stored procedure, with no parameters, on the selected
    ''' server; SQL errors are reported but not passed on to the caller.
    ''' </summary>
    Friend Sub DBConfigSetDefault()
        Dim sqlConn As New SqlConnection
        Dim sqlComm As SqlCommand

        Try
            If gbSQLUseTrusted = True Then
                sqlConn.ConnectionString = "Integrated Security=SSPI;initial catalog=admin;data source=" & gsSelectedSQLServer & ";Connect Timeout=30"
            Else
                sqlConn.ConnectionString = "user id=" & gsSQLLoginName & ";password=" & gsSQLPassword & ";initial catalog=admin;data source=" & gsSelectedSQLServer & ";Connect Timeout=30"
            End If
            sqlConn.Open()

            sqlComm = New SqlCommand
            sqlComm.Connection = sqlConn
            sqlComm.CommandText = "admin.dbo.DBConfigSetDefault"
            sqlComm.CommandType = CommandType.StoredProcedure

            sqlComm.ExecuteNonQuery()

            sqlConn.Close()

        Catch sex As SqlException
            If giExecutionMode = 0 Then
                MessageBox.Show("(DBConfigSetDefault) SQL Error: " & CStr(sex.Number) & " " & sex.Message, "Pat Sample's DDL Archive Utility")
            End If
            ArchiveLogEvent("(DBConfigSetDefault) SQL Error: " & CStr(sex.Number) & " " & sex.Message)
        Finally
            sqlConn.Close()
        End Try
    End Sub

End Module
