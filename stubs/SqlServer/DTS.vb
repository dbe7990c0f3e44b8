' Stand-in for DTS (Data Transformation Services) of SQL Server 2000 and its custom tasks
' (DTSCustTasks): packages read from the stand-in server file's <DTSPackage> elements, those with
' Storage="SQLServer" saved in SQL Server and those with Storage="Repository" in the repository
' (msdb). Every object's properties are its <Property Name Value Type Set> children.
Imports System.Runtime.InteropServices
Imports System.Xml.Linq
Imports SqlServerStandIn

Namespace DTS

    Public Class DtsObject
        Protected Friend ReadOnly mElement As XElement

        Friend Sub New(ByVal oElement As XElement)
            mElement = oElement
        End Sub

        Protected Function AttributeValue(ByVal sName As String) As String
            Return If(CStr(mElement.Attribute(sName)), "")
        End Function

        Protected Function Children(Of T As DtsObject)(ByVal sElement As String) As DtsCollection(Of T)
            Return Children(Of T)(mElement, sElement)
        End Function

        Protected Shared Function Children(Of T As DtsObject)(ByVal oParent As XElement, ByVal sElement As String) As DtsCollection(Of T)
            Return New DtsCollection(Of T)(oParent.Elements(sElement).Select(Function(e) DtsCollection(Of T).Make(e)))
        End Function

        Protected Function ColumnsOf(ByVal sElement As String) As Columns
            Return New Columns(mElement.Elements(sElement).Select(Function(e) New Column(e)))
        End Function

        Public ReadOnly Property Name() As String
            Get
                Return AttributeValue("Name")
            End Get
        End Property

        Public ReadOnly Property Properties() As Properties
            Get
                Return New Properties(mElement.Elements("Property").Select(Function(e) New [Property](e)))
            End Get
        End Property
    End Class

    ' A 1-based collection whose items are found by position or by name.
    Public Class DtsCollection(Of T As DtsObject)
        Implements IEnumerable
        Private ReadOnly mItems As List(Of T)

        Friend Sub New(ByVal oItems As IEnumerable(Of T))
            mItems = oItems.ToList()
        End Sub

        Friend Shared Function Make(ByVal e As XElement) As T
            Return CType(Activator.CreateInstance(GetType(T), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance, Nothing, New Object() {e}, Nothing), T)
        End Function

        Public ReadOnly Property Count() As Integer
            Get
                Return mItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal Index As Object) As T
            Get
                If TypeOf Index Is String Then
                    Dim oItem As T = mItems.FirstOrDefault(Function(i) String.Equals(i.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If oItem Is Nothing Then Throw New COMException("Item '" & CStr(Index) & "' not found in the collection.")
                    Return oItem
                End If
                Return mItems(CInt(Index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mItems.GetEnumerator()
        End Function
    End Class

    Public Class Properties
        Inherits DtsCollection(Of [Property])
        Friend Sub New(ByVal oItems As IEnumerable(Of [Property]))
            MyBase.New(oItems)
        End Sub
    End Class

    ' A property's Value takes the type that Type names (VariantType numbers); Set is False for a
    ' read-only property.
    Public Class [Property]
        Inherits DtsObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property Type() As Integer
            Get
                Return If(AttributeValue("Type") = "", VariantType.String, CInt(AttributeValue("Type")))
            End Get
        End Property
        Public ReadOnly Property [Set]() As Boolean
            Get
                Return AttributeValue("Set") <> "false"
            End Get
        End Property
        Public ReadOnly Property Value() As Object
            Get
                If mElement.Attribute("Value") Is Nothing Then Return Nothing
                Select Case Type
                    Case VariantType.Boolean : Return CBool(AttributeValue("Value"))
                    Case VariantType.Integer, VariantType.Short, VariantType.Long : Return CLng(AttributeValue("Value"))
                    Case VariantType.Date : Return CDate(AttributeValue("Value"))
                    Case Else : Return AttributeValue("Value").Replace("\r", vbCr).Replace("\n", vbLf)
                End Select
            End Get
        End Property
    End Class

    ' An OLE DB property of a connection or command: its own Properties are IsDefaultValue and
    ' Value, as DTS gives them.
    Public Class OleDBProperty
        Inherits DtsObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property PropertyID() As Integer
            Get
                Return CInt(AttributeValue("PropertyID"))
            End Get
        End Property
        Public ReadOnly Property Value() As Object
            Get
                Return ValueProperty.Value
            End Get
        End Property
        Private ReadOnly Property ValueProperty() As [Property]
            Get
                Return New [Property](New XElement("Property", New XAttribute("Name", "Value"), mElement.Attribute("Value"), mElement.Attribute("Type")))
            End Get
        End Property
        Public Shadows ReadOnly Property Properties() As Properties
            Get
                Return New Properties(New [Property]() { _
                    New [Property](New XElement("Property", New XAttribute("Name", "IsDefaultValue"), New XAttribute("Value", AttributeValue("IsDefaultValue") = "true"), New XAttribute("Type", CInt(VariantType.Boolean)))), _
                    ValueProperty})
            End Get
        End Property
    End Class

    Public Class OleDBProperty2
        Inherits OleDBProperty
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class GlobalVariable2
        Inherits DtsObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class Connection
        Inherits DtsObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property ProviderID() As String
            Get
                Return AttributeValue("ProviderID")
            End Get
        End Property
        Public ReadOnly Property UserID() As String
            Get
                Return AttributeValue("UserID")
            End Get
        End Property
        Public ReadOnly Property UseTrustedConnection() As Boolean
            Get
                Return AttributeValue("UseTrustedConnection") = "true"
            End Get
        End Property
        Public ReadOnly Property ConnectionProperties() As DtsCollection(Of OleDBProperty2)
            Get
                Return Children(Of OleDBProperty2)("OleDBProperty")
            End Get
        End Property
    End Class

    Public Class Connection2
        Inherits Connection
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class PrecedenceConstraint
        Inherits DtsObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property StepName() As String
            Get
                Return AttributeValue("StepName")
            End Get
        End Property
    End Class

    Public Class [Step]
        Inherits DtsObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property PrecedenceConstraints() As DtsCollection(Of PrecedenceConstraint)
            Get
                Return Children(Of PrecedenceConstraint)("PrecedenceConstraint")
            End Get
        End Property
    End Class

    Public Class Step2
        Inherits [Step]
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class Task
        Inherits DtsObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property CustomTaskID() As String
            Get
                Return AttributeValue("CustomTaskID")
            End Get
        End Property
        ' The task's own object, by its CustomTaskID.
        Public ReadOnly Property CustomTask() As Object
            Get
                Dim sID As String = CustomTaskID.ToLowerInvariant()
                If sID.Contains("datapump") Then Return New DataPumpTask2(mElement)
                If sID.Contains("datadrivenquery") Then Return New DataDrivenQueryTask2(mElement)
                If sID.Contains("dynamicproperties") Then Return New DTSCustTasks.DynamicPropertiesTask(mElement)
                If sID.Contains("ftptask") Then Return New DTSCustTasks.DTSFTPTask(mElement)
                ' Where the CustomTaskID contains none of the four names, this gives the Task
                ' itself, whereas DTS gives the custom task object of the task's class.
                Return Me
            End Get
        End Property
    End Class

    Public Class Column
        Inherits DtsObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property Ordinal() As Integer
            Get
                Return CInt(AttributeValue("Ordinal"))
            End Get
        End Property
    End Class

    Public Class Columns
        Inherits DtsCollection(Of Column)
        Friend Sub New(ByVal oItems As IEnumerable(Of Column))
            MyBase.New(oItems)
        End Sub
    End Class

    Public Class Transformation
        Inherits DtsObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property TransformServerID() As String
            Get
                Return AttributeValue("TransformServerID")
            End Get
        End Property
        Public ReadOnly Property SourceColumns() As Columns
            Get
                Return ColumnsOf("SourceColumn")
            End Get
        End Property
        Public ReadOnly Property DestinationColumns() As Columns
            Get
                Return ColumnsOf("DestinationColumn")
            End Get
        End Property
        Public ReadOnly Property TransformServerProperties() As Properties
            Get
                Return New Properties(mElement.Elements("TransformServerProperty").Select(Function(e) New [Property](e)))
            End Get
        End Property
    End Class

    Public Class Lookup
        Inherits DtsObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class DataPumpTask2
        Inherits DtsObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property Transformations() As DtsCollection(Of Transformation)
            Get
                Return Children(Of Transformation)("Transformation")
            End Get
        End Property
        Public ReadOnly Property Lookups() As DtsCollection(Of Lookup)
            Get
                Return Children(Of Lookup)("Lookup")
            End Get
        End Property
    End Class

    Public Class DataDrivenQueryTask2
        Inherits DataPumpTask2
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property SourceCommandProperties() As DtsCollection(Of OleDBProperty)
            Get
                Return Children(Of OleDBProperty)("SourceCommandProperty")
            End Get
        End Property
        Public ReadOnly Property DestinationCommandProperties() As DtsCollection(Of OleDBProperty)
            Get
                Return Children(Of OleDBProperty)("DestinationCommandProperty")
            End Get
        End Property
        Public ReadOnly Property InsertQueryColumns() As Columns
            Get
                Return ColumnsOf("InsertQueryColumn")
            End Get
        End Property
        Public ReadOnly Property UpdateQueryColumns() As Columns
            Get
                Return ColumnsOf("UpdateQueryColumn")
            End Get
        End Property
        Public ReadOnly Property DeleteQueryColumns() As Columns
            Get
                Return ColumnsOf("DeleteQueryColumn")
            End Get
        End Property
        Public ReadOnly Property UserQueryColumns() As Columns
            Get
                Return ColumnsOf("UserQueryColumn")
            End Get
        End Property
    End Class

    Public Class Package
        Inherits DtsObject
        Private mPackage As XElement

        Public Sub New()
            MyBase.New(New XElement("DTSPackage"))
        End Sub

        Private ReadOnly Property P() As DtsObject
            Get
                If mPackage Is Nothing Then Throw New COMException("The package has not been loaded.")
                Return New DtsObject(mPackage)
            End Get
        End Property

        Private Sub Load(ByVal sServer As String, ByVal sLogin As String, ByVal sPassword As String, ByVal iFlags As Integer, ByVal sStorage As String, ByVal sName As String)
            Dim oFile As ServerFile
            Try
                oFile = ServerFile.Login(sServer, (iFlags And 256) = 256, sLogin, sPassword)
            Catch ex As ServerException
                Throw New COMException(ex.Message, ex.Number)
            End Try
            mPackage = oFile.Root.Elements("DTSPackage").FirstOrDefault(Function(e) CStr(e.Attribute("Storage")) = sStorage AndAlso String.Equals(CStr(e.Attribute("Name")), sName, StringComparison.OrdinalIgnoreCase))
            If mPackage Is Nothing Then Throw New COMException("The specified DTS Package ('Name = '" & sName & "'') does not exist.", -2147217900)
        End Sub

        ''' <summary>
        ''' PackagePassword, PackageGuid and PackageVersionGuid are ignored here, and the package is
        ''' found by name alone among the file's SQLServer packages; DTS also uses the GUIDs to pick
        ''' a package or one of its versions, and it needs the password to open a package that was
        ''' saved with one.
        ''' </summary>
        Public Sub LoadFromSQLServer(ByVal ServerName As String, Optional ByVal ServerUserName As String = "", Optional ByVal ServerPassword As String = "", Optional ByVal Flags As Integer = 0, Optional ByVal PackagePassword As String = "", Optional ByVal PackageGuid As String = "", Optional ByVal PackageVersionGuid As String = "", Optional ByVal PackageName As String = "", Optional ByRef pVarPersistStgOfHost As Object = Nothing)
            Load(ServerName, ServerUserName, ServerPassword, Flags, "SQLServer", PackageName)
        End Sub

        ''' <summary>
        ''' RepositoryDatabaseName, PackageID and VersionID are ignored here, so the package is
        ''' found by name only among the file's Repository packages; DTS opens the named repository
        ''' database and can select a package by its ID and version.
        ''' </summary>
        Public Sub LoadFromRepository(ByVal RepositoryServerName As String, ByVal RepositoryDatabaseName As String, ByVal RepositoryUserName As String, ByVal RepositoryUserPassword As String, ByVal PackageID As String, Optional ByVal VersionID As String = "", Optional ByVal PackageName As String = "", Optional ByVal Flags As Integer = 0, Optional ByRef pVarPersistStgOfHost As Object = Nothing)
            Load(RepositoryServerName, RepositoryUserName, RepositoryUserPassword, Flags, "Repository", PackageName)
        End Sub

        Public Sub UnInitialize()
            mPackage = Nothing
        End Sub

        Public Shadows ReadOnly Property Name() As String
            Get
                Return CStr(mPackage.Attribute("Name"))
            End Get
        End Property

        Public Shadows ReadOnly Property Properties() As Properties
            Get
                Return P.Properties
            End Get
        End Property

        Public ReadOnly Property GlobalVariables() As DtsCollection(Of GlobalVariable2)
            Get
                Return Children(Of GlobalVariable2)(mPackage, "GlobalVariable")
            End Get
        End Property

        Public ReadOnly Property Connections() As DtsCollection(Of Connection2)
            Get
                Return Children(Of Connection2)(mPackage, "Connection")
            End Get
        End Property

        Public ReadOnly Property Steps() As DtsCollection(Of Step2)
            Get
                Return Children(Of Step2)(mPackage, "Step")
            End Get
        End Property

        Public ReadOnly Property Tasks() As DtsCollection(Of Task)
            Get
                Return Children(Of Task)(mPackage, "Task")
            End Get
        End Property
    End Class

    Public Class Package2
        Inherits Package
    End Class

    Public Class PackageInfo
        Inherits DtsObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    ' The packages of one storage (SQL Server or the repository) on a server.
    Public Class PackageStorage
        Private ReadOnly mPackages As List(Of XElement)
        Friend Sub New(ByVal oPackages As IEnumerable(Of XElement))
            mPackages = oPackages.ToList()
        End Sub
        ''' <summary>
        ''' All three arguments are ignored, and every package of the storage is returned; in DTS,
        ''' PackageName and PackageID narrow the list, and ReturnLatest keeps only the latest
        ''' version of each package.
        ''' </summary>
        Public Function EnumPackageInfos(Optional ByVal PackageName As String = "", Optional ByVal ReturnLatest As Boolean = True, Optional ByVal PackageID As String = "") As DtsCollection(Of PackageInfo)
            Return New DtsCollection(Of PackageInfo)(mPackages.Select(Function(e) New PackageInfo(e)))
        End Function
    End Class

    Public Class Application
        Private Function Storage(ByVal sServer As String, ByVal sLogin As String, ByVal sPassword As String, ByVal iFlags As Integer, ByVal sStorage As String) As PackageStorage
            Try
                Dim oFile As ServerFile = ServerFile.Login(sServer, (iFlags And 256) = 256, sLogin, sPassword)
                Return New PackageStorage(oFile.Root.Elements("DTSPackage").Where(Function(e) CStr(e.Attribute("Storage")) = sStorage))
            Catch ex As ServerException
                Throw New COMException(ex.Message, ex.Number)
            End Try
        End Function

        Public Function GetPackageSQLServer(ByVal ServerName As String, ByVal ServerUserName As String, ByVal ServerPassword As String, ByVal Flags As Integer) As PackageStorage
            Return Storage(ServerName, ServerUserName, ServerPassword, Flags, "SQLServer")
        End Function

        ''' <summary>
        ''' DatabaseName is ignored in this stub, while DTS opens the repository in the database it
        ''' names.
        ''' </summary>
        Public Function GetPackageRepository(ByVal ServerName As String, ByVal DatabaseName As String, ByVal UserName As String, ByVal Password As String, ByVal Flags As Integer) As PackageStorage
            Return Storage(ServerName, UserName, Password, Flags, "Repository")
        End Function
    End Class

End Namespace

Namespace DTSCustTasks

    Public Class DTSFTPTask
        Inherits DTS.DtsObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
    End Class

    Public Class DynamicPropertiesTask
        Inherits DTS.DtsObject
        Friend Sub New(ByVal oElement As XElement)
            MyBase.New(oElement)
        End Sub
        Public ReadOnly Property Description() As String
            Get
                Return AttributeValue("Description")
            End Get
        End Property
    End Class

End Namespace
