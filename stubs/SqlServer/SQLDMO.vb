' Stand-in for SQL-DMO (SQL Distributed Management Objects) of SQL Server 2000: the object model
' that the archive walks, read from the stand-in server file (see ServerFile.vb). Only the types
' and members that the code calls are here. Script returns an object's definition text from the
' file; ExecuteImmediate records the CREATE DATABASE, TABLE and PROCEDURE statements of a script.
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports SqlServerStandIn

Namespace SQLDMO

    Public Enum SQLDMO_SCRIPT_TYPE
        SQLDMOScript_Default = 4
    End Enum

    Public Enum SQLDMO_SCRIPT2_TYPE
        SQLDMOScript2_Default = 0
    End Enum

    Public Enum SQLDMO_PRIVILEGE_TYPE
        SQLDMOPriv_AllObjectPrivs = 63
    End Enum

    Public Enum SQLDMO_EXEC_TYPE
        SQLDMOExec_Default = 0
        SQLDMOExec_ContinueOnError = 2
    End Enum

    ' Any object of the server file: its members are the element's attributes, its definition
    ' the text of its <Script> child.
    Public Class DmoObject
        Protected ReadOnly mElement As XElement

        Friend Sub New(ByVal oElement As XElement)
            mElement = oElement
        End Sub

        Protected Function AttributeValue(ByVal sName As String, Optional ByVal sDefault As String = "") As String
            Dim oAttr As XAttribute = mElement.Attribute(sName)
            If oAttr Is Nothing Then Return sDefault
            Return oAttr.Value
        End Function

        Protected Function Flag(ByVal sName As String) As Boolean
            Return AttributeValue(sName, "false").ToLowerInvariant() = "true" OrElse AttributeValue(sName) = "1"
        End Function

        Protected Function List(Of T As DmoObject)(ByVal sElement As String) As DmoList(Of T)
            Return New DmoList(Of T)(mElement.Elements(sElement).Select(Function(e) CType(Activator.CreateInstance(GetType(T), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance, Nothing, New Object() {e}, Nothing), T)))
        End Function

        Protected Function Members() As QueryResults2
            Return New QueryResults2(New String() {"Member"}, mElement.Elements("Member").Select(Function(m) New String() {m.Value}))
        End Function

        Public ReadOnly Property Name() As String
            Get
                Return AttributeValue("Name")
            End Get
        End Property

        Public ReadOnly Property Owner() As String
            Get
                Return AttributeValue("Owner", "dbo")
            End Get
        End Property

        Public ReadOnly Property SystemObject() As Boolean
            Get
                Return Flag("SystemObject")
            End Get
        End Property

        ''' <summary>
        ''' ScriptType, ScriptFilePath and Script2Type are ignored, and the stored text comes back
        ''' unchanged. SQL-DMO builds the script according to these options and also writes it to
        ''' ScriptFilePath when a path is given.
        ''' </summary>
        Public Function Script(Optional ByVal ScriptType As SQLDMO_SCRIPT_TYPE = SQLDMO_SCRIPT_TYPE.SQLDMOScript_Default, Optional ByVal ScriptFilePath As Object = Nothing, Optional ByVal Script2Type As SQLDMO_SCRIPT2_TYPE = SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_Default) As String
            Dim oScript As XElement = mElement.Element("Script")
            If oScript Is Nothing Then Return ""
            Return oScript.Value
        End Function
    End Class

    ' A collection of the file's objects in the file's order; Item is 1-based.
    Public Class DmoList(Of T)
        Implements IEnumerable
        Private ReadOnly mItems As List(Of T)

        Friend Sub New(ByVal oItems As IEnumerable(Of T))
            mItems = oItems.ToList()
        End Sub

        Public ReadOnly Property Count() As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Integer) As T
            Get
                Return mItems(Index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function
    End Class

    Public Class NameList
        Inherits DmoList(Of String)
        Friend Sub New(ByVal oItems As IEnumerable(Of String))
            MyBase.New(oItems)
        End Sub
    End Class

    Public Class SQLObjectList
        Inherits DmoList(Of Permission)
        Friend Sub New(ByVal oItems As IEnumerable(Of Permission))
            MyBase.New(oItems)
        End Sub
    End Class

    ' Result sets with 1-based rows and columns. A value left out of the file is NULL.
    Public Class QueryResults
        Private ReadOnly mSets As New List(Of KeyValuePair(Of String(), List(Of String())))
        Private miCurrent As Integer = 1

        Friend Sub New(ByVal asColumns As String(), ByVal oRows As IEnumerable(Of String()))
            mSets.Add(New KeyValuePair(Of String(), List(Of String()))(asColumns, oRows.ToList()))
        End Sub

        ' <ResultSet Columns="a b"><Row a="1" b="2"/></ResultSet>, one element a result set.
        Friend Sub New(ByVal oSets As IEnumerable(Of XElement))
            For Each oSet As XElement In oSets
                Dim asColumns As String() = CStr(oSet.Attribute("Columns")).Split(New Char() {" "c}, StringSplitOptions.RemoveEmptyEntries)
                mSets.Add(New KeyValuePair(Of String(), List(Of String()))(asColumns, _
                    oSet.Elements("Row").Select(Function(r) asColumns.Select(Function(c) CStr(r.Attribute(c))).ToArray()).ToList()))
            Next
        End Sub

        Private ReadOnly Property Current() As KeyValuePair(Of String(), List(Of String()))
            Get
                Return mSets(miCurrent - 1)
            End Get
        End Property

        Public ReadOnly Property ResultSets() As Integer
            Get
                Return mSets.Count
            End Get
        End Property

        Public Property CurrentResultSet() As Integer
            Get
                Return miCurrent
            End Get
            Set(ByVal value As Integer)
                miCurrent = value
            End Set
        End Property

        Public ReadOnly Property Rows() As Integer
            Get
                If mSets.Count = 0 Then Return 0
                Return Current.Value.Count
            End Get
        End Property

        Public ReadOnly Property Columns() As Integer
            Get
                If mSets.Count = 0 Then Return 0
                Return Current.Key.Length
            End Get
        End Property

        Public ReadOnly Property ColumnName(ByVal Column As Integer) As String
            Get
                Return Current.Key(Column - 1)
            End Get
        End Property

        Public ReadOnly Property ColumnMaxLength(ByVal Column As Integer) As Integer
            Get
                Return Current.Value.Select(Function(r) Len(r(Column - 1))).DefaultIfEmpty(0).Max()
            End Get
        End Property

        Public Function GetColumnString(ByVal Row As Integer, ByVal Column As Integer) As String
            Return Current.Value(Row - 1)(Column - 1)
        End Function

        ''' <summary>
        ''' ColWidths is ignored, so values are joined with ColDelimiter without padding. In
        ''' SQL-DMO, the widths size each column of the returned text.
        ''' </summary>
        Public Function GetRangeString(Optional ByVal Top As Integer = 1, Optional ByVal Left As Integer = 1, Optional ByVal Bottom As Integer = -1, Optional ByVal Right As Integer = -1, Optional ByVal RowDelimiter As String = vbCrLf, Optional ByVal ColDelimiter As String = " ", Optional ByVal ColWidths As Object = Nothing) As String
            If Bottom < 0 Then Bottom = Rows
            If Right < 0 Then Right = Columns
            Dim oLines As New List(Of String)
            For i As Integer = Top To Bottom
                Dim oValues As New List(Of String)
                For j As Integer = Left To Right
                    oValues.Add(GetColumnString(i, j))
                Next
                oLines.Add(String.Join(ColDelimiter, oValues))
            Next
            Return String.Join(RowDelimiter, oLines)
        End Function
    End Class

    Public Class QueryResults2
        Inherits QueryResults
        Friend Sub New(ByVal asColumns As String(), ByVal oRows As IEnumerable(Of String()))
            MyBase.New(asColumns, oRows)
        End Sub
        Friend Sub New(ByVal oSets As IEnumerable(Of XElement))
            MyBase.New(oSets)
        End Sub
    End Class

    Public Class Application
        Public Function ListAvailableSQLServers() As NameList
            Return New NameList(ServerFile.ServerNames())
        End Function
    End Class

    Public Class ApplicationClass
        Inherits Application
    End Class

    Public Class SQLServer2
        Private mFile As ServerFile
        Public LoginSecure As Boolean

        Public Sub Connect(Optional ByVal ServerName As Object = Nothing, Optional ByVal Login As Object = Nothing, Optional ByVal Password As Object = Nothing)
            Try
                mFile = ServerFile.Login(CStr(ServerName), LoginSecure, CStr(Login), CStr(Password))
            Catch ex As ServerException
                Throw New Runtime.InteropServices.COMException("[SQL-DMO]" & ex.Message, ex.Number)
            End Try
        End Sub

        Public Sub DisConnect()
            mFile = Nothing
        End Sub

        Private ReadOnly Property Server() As DmoServer
            Get
                If mFile Is Nothing Then Throw New Runtime.InteropServices.COMException("[SQL-DMO]This object is not connected to a server.")
                Return New DmoServer(mFile.Root)
            End Get
        End Property

        Public ReadOnly Property Name() As String
            Get
                Return mFile.Name
            End Get
        End Property

        Public ReadOnly Property VersionMajor() As Integer
            Get
                Return CInt(If(mFile.Root.Attribute("VersionMajor"), New XAttribute("V", 8)))
            End Get
        End Property

        Public ReadOnly Property Databases() As DmoList(Of Database2)
            Get
                Return Server.Databases
            End Get
        End Property

        Public ReadOnly Property Logins() As DmoList(Of Login)
            Get
                Return Server.Logins
            End Get
        End Property

        Public ReadOnly Property ServerRoles() As DmoList(Of ServerRole)
            Get
                Return Server.ServerRoles
            End Get
        End Property

        Public ReadOnly Property BackupDevices() As DmoList(Of BackupDevice)
            Get
                Return Server.BackupDevices
            End Get
        End Property

        Public ReadOnly Property LinkedServers() As DmoList(Of LinkedServer2)
            Get
                Return Server.LinkedServers
            End Get
        End Property

        Public ReadOnly Property Properties() As DmoList(Of [Property])
            Get
                Return Server.Properties
            End Get
        End Property

        Public ReadOnly Property JobServer() As JobServer
            Get
                Return New JobServer(If(mFile.Root.Element("JobServer"), New XElement("JobServer")))
            End Get
        End Property

        Public ReadOnly Property Configuration() As Configuration
            Get
                Return New Configuration(If(mFile.Root.Element("Configuration"), New XElement("Configuration")))
            End Get
        End Property

        Public Function EnumServerAttributes() As QueryResults
            Return New QueryResults2(mFile.Root.Elements("ServerAttributes").Elements("ResultSet"))
        End Function

        ''' <summary>
        ''' PrefixList is ignored, and every stored version result set is returned. SQL-DMO limits
        ''' the output to the named prefixes.
        ''' </summary>
        Public Function EnumVersionInfo(Optional ByVal PrefixList As Object = Nothing) As QueryResults
            Return New QueryResults2(mFile.Root.Elements("VersionInfo").Elements("ResultSet"))
        End Function

        ' The stored result sets of a query the file holds under <Results Of="...">.
        Public Function ExecuteWithResults(ByVal Command As String, Optional ByVal Length As Object = Nothing) As QueryResults
            ' Nothing is executed here. A command is matched by its trimmed text, ignoring case,
            ' against the stored queries, while SQL-DMO sends it to the connected server. Any
            ' command the file does not hold fails with error 2812, even if it is valid T-SQL.
            Dim oResults As XElement = mFile.Root.Elements("Results").FirstOrDefault(Function(r) String.Equals(CStr(r.Attribute("Of")), Command.Trim(), StringComparison.OrdinalIgnoreCase))
            If oResults Is Nothing Then Throw New Runtime.InteropServices.COMException("[SQL-DMO]Could not find stored procedure '" & Command & "'.", 2812)
            Return New QueryResults2(oResults.Elements("ResultSet"))
        End Function

        ' Runs a script of GO batches: CREATE DATABASE, TABLE and PROCEDURE statements are recorded
        ' in the database that the last "use" names. A failing batch stops only itself, with
        ' ContinueOnError.
        Public Sub ExecuteImmediate(ByVal Command As String, Optional ByVal ExecutionType As SQLDMO_EXEC_TYPE = SQLDMO_EXEC_TYPE.SQLDMOExec_Default, Optional ByVal Length As Object = Nothing)
            Dim oFile As ServerFile = mFile.Reload()
            Dim sDatabase As String = "master"
            Dim sFirstError As String = Nothing
            For Each sBatch As String In Regex.Split(Command, "^\s*GO\s*$", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                Try
                    For Each oUse As Match In Regex.Matches(sBatch, "^\s*use\s+\[?(\w+)\]?", RegexOptions.Multiline Or RegexOptions.IgnoreCase)
                        If oFile.Database(oUse.Groups(1).Value) Is Nothing Then Throw New ServerException(911, "Could not locate entry in sysdatabases for database '" & oUse.Groups(1).Value & "'.")
                        sDatabase = oUse.Groups(1).Value
                    Next
                    ' Only the first CREATE DATABASE, TABLE or PROCEDURE in a batch is recorded.
                    ' Every other statement, including further CREATEs in the same batch, has no
                    ' effect. SQL-DMO, by contrast, runs the whole batch on the server.
                    Dim oCreate As Match = Regex.Match(sBatch, "create\s+(database|table|proc|procedure)\s+(?:\[?(\w+)\]?\.)?(?:\[?(\w+)\]?\.)?\[?(\w+)\]?", RegexOptions.IgnoreCase)
                    If Not oCreate.Success Then Continue For
                    Dim sKind As String = oCreate.Groups(1).Value.ToLowerInvariant()
                    Dim sName As String = oCreate.Groups(4).Value
                    Dim sOwner As String = If(oCreate.Groups(3).Success, oCreate.Groups(3).Value, If(oCreate.Groups(2).Success, oCreate.Groups(2).Value, "dbo"))
                    If sKind = "database" Then
                        If oFile.Database(sName) IsNot Nothing Then Throw New ServerException(1801, "Database '" & sName & "' already exists.")
                        oFile.Root.Add(New XElement("Database", New XAttribute("Name", sName), New XAttribute("Status", 0)))
                    Else
                        Dim sElement As String = If(sKind = "table", "Table", "StoredProcedure")
                        Dim oDB As XElement = oFile.Database(sDatabase)
                        If oDB.Elements(sElement).Any(Function(o) String.Equals(CStr(o.Attribute("Name")), sName, StringComparison.OrdinalIgnoreCase)) Then
                            Throw New ServerException(2714, "There is already an object named '" & sName & "' in the database.")
                        End If
                        Dim oObject As New XElement(sElement, New XAttribute("Name", sName), New XAttribute("Owner", sOwner))
                        If sKind = "table" Then oObject.Add(New XAttribute("CreateDate", Now.ToString()))
                        oObject.Add(New XElement("Script", sBatch.Trim()))
                        oDB.Add(oObject)
                    End If
                Catch ex As ServerException
                    If sFirstError Is Nothing Then sFirstError = ex.Message
                    If ExecutionType <> SQLDMO_EXEC_TYPE.SQLDMOExec_ContinueOnError Then Exit For
                End Try
            Next
            oFile.Save()
            If sFirstError IsNot Nothing AndAlso ExecutionType <> SQLDMO_EXEC_TYPE.SQLDMOExec_ContinueOnError Then
                Throw New Runtime.InteropServices.COMException("[SQL-DMO]" & sFirstError)
            End If
        End Sub
    End Class

    Public Class SQLServer2Class
        Inherits SQLServer2
    End Class

    Friend Class DmoServer
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Friend Function Databases() As DmoList(Of Database2)
            Return List(Of Database2)("Database")
        End Function
        Friend Function Logins() As DmoList(Of Login)
            Return List(Of Login)("Login")
        End Function
        Friend Function ServerRoles() As DmoList(Of ServerRole)
            Return List(Of ServerRole)("ServerRole")
        End Function
        Friend Function BackupDevices() As DmoList(Of BackupDevice)
            Return List(Of BackupDevice)("BackupDevice")
        End Function
        Friend Function LinkedServers() As DmoList(Of LinkedServer2)
            Return List(Of LinkedServer2)("LinkedServer")
        End Function
        Friend Function Properties() As DmoList(Of [Property])
            Return List(Of [Property])("Property")
        End Function
    End Class

    Public Class Database2
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property Status() As Integer
            Get
                Return CInt(AttributeValue("Status", "0"))
            End Get
        End Property
        Public ReadOnly Property DBOption() As DBOption
            Get
                Return New DBOption(mElement)
            End Get
        End Property
        Public ReadOnly Property Tables() As DmoList(Of Table2)
            Get
                Return List(Of Table2)("Table")
            End Get
        End Property
        Public ReadOnly Property Views() As DmoList(Of View2)
            Get
                Return List(Of View2)("View")
            End Get
        End Property
        Public ReadOnly Property StoredProcedures() As DmoList(Of StoredProcedure)
            Get
                Return List(Of StoredProcedure)("StoredProcedure")
            End Get
        End Property
        Public ReadOnly Property UserDefinedFunctions() As DmoList(Of UserDefinedFunction)
            Get
                Return List(Of UserDefinedFunction)("UserDefinedFunction")
            End Get
        End Property
        Public ReadOnly Property UserDefinedDatatypes() As DmoList(Of UserDefinedDatatype2)
            Get
                Return List(Of UserDefinedDatatype2)("UserDefinedDatatype")
            End Get
        End Property
        Public ReadOnly Property Defaults() As DmoList(Of [Default])
            Get
                Return List(Of [Default])("Default")
            End Get
        End Property
        Public ReadOnly Property Rules() As DmoList(Of Rule)
            Get
                Return List(Of Rule)("Rule")
            End Get
        End Property
        Public ReadOnly Property Users() As DmoList(Of User)
            Get
                Return List(Of User)("User")
            End Get
        End Property
        Public ReadOnly Property DatabaseRoles() As DmoList(Of DatabaseRole)
            Get
                Return List(Of DatabaseRole)("DatabaseRole")
            End Get
        End Property
    End Class

    Public Class DBOption
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property DBOUseOnly() As Boolean
            Get
                Return Flag("DBOUseOnly")
            End Get
        End Property
        Public ReadOnly Property Offline() As Boolean
            Get
                Return Flag("Offline")
            End Get
        End Property
        Public ReadOnly Property SingleUser() As Boolean
            Get
                Return Flag("SingleUser")
            End Get
        End Property
    End Class

    Public Class Table
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property CreateDate() As String
            Get
                Return AttributeValue("CreateDate")
            End Get
        End Property
        Public ReadOnly Property Triggers() As DmoList(Of Trigger)
            Get
                Return List(Of Trigger)("Trigger")
            End Get
        End Property
        ''' <summary>
        ''' NewName is ignored, so the script keeps the stored object name. In SQL-DMO, this
        ''' argument renames the object in the generated text.
        ''' </summary>
        Public Overloads Function Script(ByVal ScriptType As SQLDMO_SCRIPT_TYPE, Optional ByVal ScriptFilePath As Object = Nothing, Optional ByVal NewName As Object = Nothing, Optional ByVal Script2Type As SQLDMO_SCRIPT2_TYPE = SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_Default) As String
            Return MyBase.Script(ScriptType, ScriptFilePath, Script2Type)
        End Function
    End Class

    Public Class Table2
        Inherits Table
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class View
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property Triggers() As DmoList(Of Trigger)
            Get
                Return List(Of Trigger)("Trigger")
            End Get
        End Property
    End Class

    Public Class View2
        Inherits View
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class Trigger
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class StoredProcedure
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class UserDefinedFunction
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class UserDefinedDatatype2
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class [Default]
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class Rule
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class User
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    ' A database role: members are <Member> children, permissions <Permission> children (with
    ' ObjectName for object permissions, without for database permissions).
    Public Class DatabaseRole
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property AppRole() As Boolean
            Get
                Return Flag("AppRole")
            End Get
        End Property
        Public ReadOnly Property IsFixedRole() As Boolean
            Get
                Return Flag("IsFixedRole")
            End Get
        End Property
        Public Function EnumDatabaseRoleMember() As QueryResults
            Return Members()
        End Function
        ''' <summary>
        ''' PrivilegeTypes is ignored. Permissions are split only by whether they carry an
        ''' ObjectName, while SQL-DMO returns only the privilege types requested.
        ''' </summary>
        Public Function ListDatabasePermissions(ByVal PrivilegeTypes As SQLDMO_PRIVILEGE_TYPE) As SQLObjectList
            Return New SQLObjectList(List(Of Permission)("Permission").Cast(Of Permission)().Where(Function(p) p.ObjectName = ""))
        End Function
        Public Function ListObjectPermissions(ByVal PrivilegeTypes As SQLDMO_PRIVILEGE_TYPE) As SQLObjectList
            Return New SQLObjectList(List(Of Permission)("Permission").Cast(Of Permission)().Where(Function(p) p.ObjectName <> ""))
        End Function
    End Class

    Public Class Permission
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property PrivilegeTypeName() As String
            Get
                Return AttributeValue("PrivilegeTypeName")
            End Get
        End Property
        Public ReadOnly Property Grantee() As String
            Get
                Return If(AttributeValue("Grantee") = "", CStr(mElement.Parent.Attribute("Name")), AttributeValue("Grantee"))
            End Get
        End Property
        Public ReadOnly Property ObjectOwner() As String
            Get
                Return AttributeValue("ObjectOwner", "dbo")
            End Get
        End Property
        Public ReadOnly Property ObjectName() As String
            Get
                Return AttributeValue("ObjectName")
            End Get
        End Property
    End Class

    Public Class Login
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class ServerRole
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public Function EnumServerRoleMember() As QueryResults
            Return Members()
        End Function
    End Class

    Public Class JobServer
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property Jobs() As DmoList(Of Job)
            Get
                Return List(Of Job)("Job")
            End Get
        End Property
        Public ReadOnly Property Alerts() As DmoList(Of Alert)
            Get
                Return List(Of Alert)("Alert")
            End Get
        End Property
        Public ReadOnly Property Operators() As DmoList(Of [Operator])
            Get
                Return List(Of [Operator])("Operator")
            End Get
        End Property
    End Class

    Public Class Job
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class Alert
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class [Operator]
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class BackupDevice
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public Overloads Function Script(ByVal ScriptType As SQLDMO_SCRIPT_TYPE, Optional ByVal ScriptFilePath As Object = Nothing, Optional ByVal NewName As Object = Nothing, Optional ByVal Script2Type As SQLDMO_SCRIPT2_TYPE = SQLDMO_SCRIPT2_TYPE.SQLDMOScript2_Default) As String
            Return MyBase.Script(ScriptType, ScriptFilePath, Script2Type)
        End Function
    End Class

    Public Class LinkedServer2
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property ProductName() As String
            Get
                Return AttributeValue("ProductName")
            End Get
        End Property
        Public ReadOnly Property ProviderName() As String
            Get
                Return AttributeValue("ProviderName")
            End Get
        End Property
        Public ReadOnly Property DataSource() As String
            Get
                Return AttributeValue("DataSource")
            End Get
        End Property
        Public ReadOnly Property Location() As String
            Get
                Return AttributeValue("Location")
            End Get
        End Property
        Public ReadOnly Property ProviderString() As String
            Get
                Return AttributeValue("ProviderString")
            End Get
        End Property
        Public ReadOnly Property Catalog() As String
            Get
                Return AttributeValue("Catalog")
            End Get
        End Property
        Public ReadOnly Property CollationName() As String
            Get
                Return AttributeValue("CollationName")
            End Get
        End Property
        Public ReadOnly Property Options() As Integer
            Get
                Return CInt(AttributeValue("Options", "0"))
            End Get
        End Property
        Public ReadOnly Property ConnectTimeout() As Integer
            Get
                Return CInt(AttributeValue("ConnectTimeout", "0"))
            End Get
        End Property
        Public ReadOnly Property QueryTimeout() As Integer
            Get
                Return CInt(AttributeValue("QueryTimeout", "0"))
            End Get
        End Property
        Public ReadOnly Property LinkedServerLogins() As DmoList(Of LinkedServerLogin)
            Get
                Return List(Of LinkedServerLogin)("LinkedServerLogin")
            End Get
        End Property
    End Class

    Public Class LinkedServerLogin
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property LocalLogin() As String
            Get
                Return AttributeValue("LocalLogin")
            End Get
        End Property
        Public ReadOnly Property Impersonate() As Boolean
            Get
                Return Flag("Impersonate")
            End Get
        End Property
        Public ReadOnly Property RemoteUser() As String
            Get
                Return AttributeValue("RemoteUser")
            End Get
        End Property
    End Class

    Public Class [Property]
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property Value() As String
            Get
                Return AttributeValue("Value")
            End Get
        End Property
        Public ReadOnly Property Type() As Integer
            Get
                Return CInt(AttributeValue("Type", "8"))
            End Get
        End Property
    End Class

    ' The server's configuration: <Parameter> children are its startup parameters,
    ' <ConfigValue> children its sp_configure values.
    Public Class Configuration
        Inherits DmoObject
        ''' <summary>
        ''' Setting this has no effect on ConfigValues, which always lists every stored value. In
        ''' SQL-DMO, advanced options appear only when it is True.
        ''' </summary>
        Public ShowAdvancedOptions As Boolean
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property Parameters() As NameList
            Get
                Return New NameList(mElement.Elements("Parameter").Select(Function(p) p.Value))
            End Get
        End Property
        Public ReadOnly Property ConfigValues() As DmoList(Of ConfigValue)
            Get
                Return List(Of ConfigValue)("ConfigValue")
            End Get
        End Property
    End Class

    Public Class ConfigValue
        Inherits DmoObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property RunningValue() As Integer
            Get
                Return CInt(AttributeValue("RunningValue", "0"))
            End Get
        End Property
        Public ReadOnly Property CurrentValue() As Integer
            Get
                Return CInt(AttributeValue("CurrentValue", AttributeValue("RunningValue", "0")))
            End Get
        End Property
        Public ReadOnly Property DynamicReconfigure() As Boolean
            Get
                Return Flag("DynamicReconfigure")
            End Get
        End Property
    End Class

End Namespace
