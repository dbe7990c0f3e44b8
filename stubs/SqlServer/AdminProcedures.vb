' Stand-in for the admin database's stored procedures that instArchUtil.sql installs on a real
' SQL Server: the listener cannot run T-SQL, so this carries their behaviour over the server
' file's admin tables (<Row> elements with a column an attribute; bits as 1 and 0). A procedure
' that the file's admin database does not hold gives error 2812, as SQL Server does.
Imports System.Xml.Linq

Namespace SqlServerStandIn

    ''' <summary>
    ''' Runs the admin procedures by name against the server file's admin tables. It checks that the
    ''' admin database lists the procedure, then dispatches on the lowercased name. The select
    ''' procedures first create missing rows: a server row with its flags set to 1, and database
    ''' rows kept in step with the server's databases. Both select procedures write the file back
    ''' before returning their columns. The update procedures read each column from its "@"-prefixed
    ''' parameter and report how many rows they changed. The changes procedure appends a
    ''' time-stamped row.
    ''' </summary>
    Friend Module AdminProcedures

        Private ReadOnly SrvColumns As String() = {"SQLServerName", "LocalWorkingFolder", "VSSShare", "VSSRootProject", "VSSUserName", "VSSPassword", _
            "LicensedCompany", "LicensedUser", "LicenseCode", "IncludeAlerts", "IncludeBackupDevices", "IncludeJobs", "IncludeLinkedServers", _
            "IncludeLocalDTSPackages", "IncludeLogins", "IncludeOperators", "IncludeRepositoryDTSPackages", "IncludeServerConfiguration", "IncludeServerRoles"}
        Private ReadOnly DBColumns As String() = {"DatabaseName", "IncludeDBScript", "IncludeDataTypes", "IncludeDefaults", "IncludeFunctions", "IncludeProcedures", _
            "IncludeRoles", "IncludeRules", "IncludeTables", "IncludeTriggers", "IncludeUsers", "IncludeViews"}

        Private Function Flags(ByVal asColumns As String()) As HashSet(Of String)
            Return New HashSet(Of String)(asColumns.Where(Function(c) c.StartsWith("Include")))
        End Function

        Friend Sub Run(ByVal oFile As ServerFile, ByVal sDatabase As String, ByVal sProcedure As String, ByVal oParameters As Dictionary(Of String, String), ByVal oOut As TokenWriter)
            Dim oAdmin As XElement = oFile.Database("admin")
            If oAdmin Is Nothing OrElse Not oAdmin.Elements("StoredProcedure").Any(Function(p) String.Equals(CStr(p.Attribute("Name")), sProcedure, StringComparison.OrdinalIgnoreCase)) Then
                Throw New ServerException(2812, "Could not find stored procedure '" & sProcedure & "'.")
            End If
            Dim sServer As String = oFile.Name
            Select Case sProcedure.ToLowerInvariant()
                Case "srvconfigselect"
                    Dim oRow As XElement = SrvRow(oFile, sServer)
                    If oRow Is Nothing Then
                        oRow = New XElement("Row", SrvColumns.Select(Function(c) New XAttribute(c, If(c.StartsWith("Include"), "1", ""))))
                        oRow.SetAttributeValue("SQLServerName", sServer)
                        oRow.SetAttributeValue("VSSShare", "None - Script Only")
                        oRow.SetAttributeValue("LicenseCode", "Unlicensed Trial Software")
                        Rows(oFile, "ArchUtilSrvConfig").Add(oRow)
                        oFile.Save()
                    End If
                    oOut.ResultSet(SrvColumns, Flags(SrvColumns), {Values(oRow, SrvColumns)})
                Case "dbconfigsetdefault"
                    SyncDatabases(oFile, sServer)
                Case "dbconfigselect"
                    SyncDatabases(oFile, sServer)
                    oOut.ResultSet(DBColumns, Flags(DBColumns), DBRows(oFile, sServer).OrderBy(Function(r) CStr(r.Attribute("DatabaseName")), StringComparer.OrdinalIgnoreCase).Select(Function(r) Values(r, DBColumns)).ToList())
                Case "srvconfigupdate"
                    Update(oFile, oOut, {SrvRow(oFile, Parameter(oParameters, "SQLServerName"))}, SrvColumns.Skip(1), oParameters)
                Case "dbconfigupdate"
                    Dim sName As String = Parameter(oParameters, "DatabaseName")
                    Update(oFile, oOut, DBRows(oFile, sServer).Where(Function(r) String.Equals(CStr(r.Attribute("DatabaseName")), sName, StringComparison.OrdinalIgnoreCase)), DBColumns.Skip(1), oParameters)
                Case "insertarchutilchanges"
                    Dim oRow As New XElement("Row")
                    For Each sColumn As String In {"SQLServerName", "DatabaseName", "VSSItem", "VSSParent", "VSSItemType", "ChangeAction"}
                        Dim sValue As String = Parameter(oParameters, sColumn)
                        If sValue IsNot Nothing Then oRow.SetAttributeValue(sColumn, sValue)
                    Next
                    oRow.SetAttributeValue("ChangeDate", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"))
                    Rows(oFile, "ArchUtilChanges").Add(oRow)
                    oFile.Save()
                    oOut.Done(&HFF, &H11, 1)
                Case Else
                    Throw New ServerException(2812, "Could not find stored procedure '" & sProcedure & "'.")
            End Select
        End Sub

        Private Function Parameter(ByVal oParameters As Dictionary(Of String, String), ByVal sName As String) As String
            Dim sValue As String = Nothing
            oParameters.TryGetValue("@" & sName, sValue)
            Return sValue
        End Function

        Private Function Rows(ByVal oFile As ServerFile, ByVal sTable As String) As XElement
            Dim oTable As XElement = oFile.Table("admin", sTable)
            If oTable Is Nothing Then Throw New ServerException(208, "Invalid object name '" & sTable & "'.")
            Return oTable
        End Function

        Private Function SrvRow(ByVal oFile As ServerFile, ByVal sServer As String) As XElement
            Return Rows(oFile, "ArchUtilSrvConfig").Elements("Row").FirstOrDefault(Function(r) String.Equals(CStr(r.Attribute("SQLServerName")), sServer, StringComparison.OrdinalIgnoreCase))
        End Function

        Private Function DBRows(ByVal oFile As ServerFile, ByVal sServer As String) As IEnumerable(Of XElement)
            Return Rows(oFile, "ArchUtilDBConfig").Elements("Row").Where(Function(r) String.Equals(CStr(r.Attribute("SQLServerName")), sServer, StringComparison.OrdinalIgnoreCase)).ToList()
        End Function

        Private Function Values(ByVal oRow As XElement, ByVal asColumns As String()) As String()
            Return asColumns.Select(Function(c) CStr(oRow.Attribute(c))).ToArray()
        End Function

        ' Every database of the server gets a row with every flag on; rows of databases that are
        ' gone are removed.
        Private Sub SyncDatabases(ByVal oFile As ServerFile, ByVal sServer As String)
            Dim oTable As XElement = Rows(oFile, "ArchUtilDBConfig")
            Dim asDatabases As List(Of String) = oFile.Root.Elements("Database").Select(Function(d) CStr(d.Attribute("Name"))).ToList()
            For Each oRow As XElement In DBRows(oFile, sServer)
                If Not asDatabases.Contains(CStr(oRow.Attribute("DatabaseName")), StringComparer.OrdinalIgnoreCase) Then oRow.Remove()
            Next
            For Each sDatabase As String In asDatabases
                If Not DBRows(oFile, sServer).Any(Function(r) String.Equals(CStr(r.Attribute("DatabaseName")), sDatabase, StringComparison.OrdinalIgnoreCase)) Then
                    oTable.Add(New XElement("Row", New XAttribute("SQLServerName", sServer), New XAttribute("DatabaseName", sDatabase), _
                        DBColumns.Skip(1).Select(Function(c) New XAttribute(c, "1"))))
                End If
            Next
            oFile.Save()
        End Sub

        ' Sets each column from its parameter ('True'/'False' into bits) on the rows given, and
        ' counts them.
        Private Sub Update(ByVal oFile As ServerFile, ByVal oOut As TokenWriter, ByVal oRows As IEnumerable(Of XElement), ByVal asColumns As IEnumerable(Of String), ByVal oParameters As Dictionary(Of String, String))
            Dim iCount As Integer = 0
            For Each oRow As XElement In oRows.Where(Function(r) r IsNot Nothing)
                For Each sColumn As String In asColumns
                    Dim sValue As String = Parameter(oParameters, sColumn)
                    If sColumn.StartsWith("Include") AndAlso sValue IsNot Nothing Then sValue = If(sValue.Equals("True", StringComparison.OrdinalIgnoreCase) OrElse sValue = "1", "1", "0")
                    oRow.SetAttributeValue(sColumn, sValue)
                Next
                iCount += 1
            Next
            oFile.Save()
            oOut.Done(&HFF, &H11, iCount)
        End Sub

    End Module

End Namespace
