' Stand-in for the SourceSafe automation library (SourceSafeTypeLib). It keeps a working database
' in the folder that holds srcsafe.ini: vssdb.xml there holds the projects and files, every
' checked-in version with its date and text, who has a file checked out, deleted items, renames
' and labels. An srcsafe.ini with no database beside it is a new database holding only $/.
' Users: lines "User = name,password" in srcsafe.ini; with none listed, any user may open it.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Linq

Namespace SourceSafeTypeLib

    Public Enum VSSFlags
        VSSFLAG_DELYES = 2
        VSSFLAG_GETYES = 16
        VSSFLAG_GETNO = 32
        VSSFLAG_UPDUPDATE = 1024
    End Enum

    Public Class VSSDatabase
        Friend Const ErrNotFound As Integer = -2147166577
        Friend Const ErrDeleted As Integer = -2147166572
        Friend msFile As String
        Friend mRoot As XElement
        Friend msUser As String
        Private msCurrentProject As String = "$/"

        ''' <summary>
        ''' In this stub an empty SrcSafeIni fails as a missing file, whereas SourceSafe's Open with
        ''' no ini path opens the default database.
        ''' </summary>
        Public Sub Open(Optional ByVal SrcSafeIni As String = "", Optional ByVal Username As String = "", Optional ByVal Password As String = "")
            If Not File.Exists(SrcSafeIni) Then Throw New COMException("File """ & SrcSafeIni & """ not found", -2147167977)
            Dim asUsers = File.ReadAllLines(SrcSafeIni).Select(Function(l) l.Split("="c)).Where(Function(p) p.Length = 2 AndAlso p(0).Trim().ToLowerInvariant() = "user").Select(Function(p) p(1).Split(","c)).ToList()
            If asUsers.Count > 0 AndAlso Not asUsers.Any(Function(u) String.Equals(u(0).Trim(), Username, StringComparison.OrdinalIgnoreCase) AndAlso If(u.Length > 1, u(1).Trim(), "") = If(Password, "")) Then
                Throw New COMException("Invalid SourceSafe username or password", -2147167558)
            End If
            msUser = Username
            msFile = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(SrcSafeIni)), "vssdb.xml")
            If File.Exists(msFile) Then
                mRoot = XDocument.Load(msFile).Root
            Else
                mRoot = New XElement("Project", New XAttribute("Name", "$"))
                Save()
            End If
        End Sub

        Friend Sub Save()
            mRoot.Save(msFile)
        End Sub

        Public Property CurrentProject() As String
            Get
                Return msCurrentProject
            End Get
            Set(ByVal value As String)
                msCurrentProject = value
            End Set
        End Property

        ' The item at a spec such as $/A/b.sql: with Deleted False a deleted item is not found.
        Public ReadOnly Property VSSItem(ByVal Spec As String, Optional ByVal Deleted As Boolean = False) As VSSItem
            Get
                If mRoot Is Nothing Then Throw New COMException("The SourceSafe database has not been opened", -2147167999)
                Dim oNode As XElement = mRoot
                Dim asParts As String() = Spec.TrimEnd("/"c).Split("/"c)
                If asParts(0) <> "$" Then Throw New COMException("Invalid SourceSafe syntax: """ & Spec & """", -2147166526)
                For i As Integer = 1 To asParts.Length - 1
                    Dim sName As String = asParts(i)
                    Dim bLast As Boolean = (i = asParts.Length - 1)
                    Dim oChildren = oNode.Elements().Where(Function(e) String.Equals(CStr(e.Attribute("Name")), sName, StringComparison.OrdinalIgnoreCase))
                    Dim oNext As XElement = oChildren.FirstOrDefault(Function(e) Not IsDeleted(e) OrElse (bLast AndAlso Deleted))
                    If oNext Is Nothing Then
                        If oChildren.Any() Then Throw New COMException("Version Control item """ & Spec & """ has been deleted", ErrDeleted)
                        Throw New COMException("Version Control item """ & Spec & """ not found", ErrNotFound)
                    End If
                    oNode = oNext
                Next
                Return New VSSItem(Me, oNode)
            End Get
        End Property

        Friend Shared Function IsDeleted(ByVal oNode As XElement) As Boolean
            Return CStr(oNode.Attribute("Deleted")) = "true"
        End Function
    End Class

    Public Class VSSItem
        Private ReadOnly mDB As VSSDatabase
        Friend ReadOnly mElement As XElement

        Friend Sub New(ByVal oDB As VSSDatabase, ByVal oNode As XElement)
            mDB = oDB
            mElement = oNode
        End Sub

        Public Property Name() As String
            Get
                Return CStr(mElement.Attribute("Name"))
            End Get
            Set(ByVal value As String)
                mElement.SetAttributeValue("Name", value)
                AddVersion("Renamed to " & value, Nothing, Nothing)
            End Set
        End Property

        Public ReadOnly Property Spec() As String
            Get
                If mElement.Parent Is Nothing Then Return "$/"
                Dim oNames As New List(Of String)
                Dim oNode As XElement = mElement
                While oNode.Parent IsNot Nothing
                    oNames.Insert(0, CStr(oNode.Attribute("Name")))
                    oNode = oNode.Parent
                End While
                Return "$/" & String.Join("/", oNames)
            End Get
        End Property

        Public ReadOnly Property Type() As Integer
            Get
                Return If(mElement.Name.LocalName = "File", 1, 0)
            End Get
        End Property

        Public ReadOnly Property Parent() As VSSItem
            Get
                If mElement.Parent Is Nothing Then Return Nothing
                Return New VSSItem(mDB, mElement.Parent)
            End Get
        End Property

        Public Property Deleted() As Boolean
            Get
                Return VSSDatabase.IsDeleted(mElement)
            End Get
            Set(ByVal value As Boolean)
                mElement.SetAttributeValue("Deleted", If(value, "true", Nothing))
                AddVersion(If(value, "Deleted", "Recovered"), Nothing, Nothing)
            End Set
        End Property

        ' 0 not checked out, 1 checked out by another user, 2 checked out by this user.
        Public ReadOnly Property IsCheckedOut() As Integer
            Get
                Dim sUser As String = CStr(mElement.Attribute("CheckedOutBy"))
                If String.IsNullOrEmpty(sUser) Then Return 0
                Return If(String.Equals(sUser, mDB.msUser, StringComparison.OrdinalIgnoreCase), 2, 1)
            End Get
        End Property

        Public ReadOnly Property Items(Optional ByVal IncludeDeleted As Boolean = False) As IEnumerable
            Get
                Return mElement.Elements().Where(Function(e) (e.Name.LocalName = "Project" OrElse e.Name.LocalName = "File") AndAlso (IncludeDeleted OrElse Not VSSDatabase.IsDeleted(e))).Select(Function(e) New VSSItem(mDB, e)).ToList()
            End Get
        End Property

        Public ReadOnly Property Versions(Optional ByVal iFlags As Integer = 0) As IEnumerable
            Get
                Return mElement.Elements("Version").Reverse().Select(Function(v) New VSSVersion(v)).ToList()
            End Get
        End Property

        Private Function Latest() As XElement
            Return mElement.Elements("Version").LastOrDefault(Function(v) v.Attribute("Text") IsNot Nothing)
        End Function

        Private Sub AddVersion(ByVal sAction As String, ByVal sComment As String, ByVal sText As String)
            Dim oVersion As New XElement("Version", New XAttribute("Number", mElement.Elements("Version").Count() + 1), _
                New XAttribute("Date", DateTime.Now.ToString("o")), New XAttribute("User", If(mDB.msUser, "")), New XAttribute("Action", sAction))
            If sComment IsNot Nothing Then oVersion.Add(New XAttribute("Comment", sComment))
            If sText IsNot Nothing Then oVersion.Add(New XAttribute("Text", sText))
            mElement.Add(oVersion)
            mDB.Save()
        End Sub

        Private Function Child(ByVal sName As String) As IEnumerable(Of XElement)
            Return mElement.Elements().Where(Function(e) (e.Name.LocalName = "Project" OrElse e.Name.LocalName = "File") AndAlso String.Equals(CStr(e.Attribute("Name")), sName, StringComparison.OrdinalIgnoreCase))
        End Function

        Private Sub CheckNew(ByVal sName As String)
            If Child(sName).Any(Function(e) VSSDatabase.IsDeleted(e)) Then Throw New COMException("A deleted item named " & sName & " already exists in " & Spec, VSSDatabase.ErrDeleted)
            If Child(sName).Any() Then Throw New COMException("An item with the name " & sName & " already exists", -2147166575)
        End Sub

        ' A new project or file under this project, with its first version.
        Private Function NewItem(ByVal sKind As String, ByVal sName As String, ByVal sAction As String, ByVal sComment As String, ByVal sText As String) As VSSItem
            CheckNew(sName)
            Dim oNode As New XElement(sKind, New XAttribute("Name", sName))
            mElement.Add(oNode)
            Dim oItem As New VSSItem(mDB, oNode)
            oItem.AddVersion(sAction, sComment, sText)
            Return oItem
        End Function

        ' Spec may be a whole path or a name; the project is made under this one.
        Public Function NewSubproject(ByVal Name As String, Optional ByVal Comment As String = "") As VSSItem
            Return NewItem("Project", Name.TrimEnd("/"c).Split("/"c).Last(), "Created", Comment, Nothing)
        End Function

        Public Function Add(ByVal Local As String, Optional ByVal Comment As String = "", Optional ByVal iFlags As Integer = 0) As VSSItem
            Return NewItem("File", Path.GetFileName(Local), "Added", Comment, File.ReadAllText(Local))
        End Function

        Public Sub Checkout(Optional ByVal Comment As String = "", Optional ByVal Local As String = "", Optional ByVal iFlags As Integer = 0)
            If IsCheckedOut <> 0 Then Throw New COMException("File " & Name & " is already checked out", -2147166415)
            mElement.SetAttributeValue("CheckedOutBy", If(mDB.msUser, ""))
            If Type = 1 AndAlso (iFlags And VSSFlags.VSSFLAG_GETNO) = 0 AndAlso Latest() IsNot Nothing Then
                File.WriteAllText(Local, CStr(Latest().Attribute("Text")))
            End If
            mDB.Save()
        End Sub

        Public Sub Checkin(Optional ByVal Comment As String = "", Optional ByVal Local As String = "", Optional ByVal iFlags As Integer = 0)
            If Type = 1 AndAlso IsCheckedOut <> 2 Then Throw New COMException("File " & Name & " is not checked out", -2147166420)
            mElement.SetAttributeValue("CheckedOutBy", Nothing)
            Dim sText As String = Nothing
            If Type = 1 AndAlso File.Exists(Local) Then sText = File.ReadAllText(Local)
            AddVersion("Checked in", Comment, sText)
            If (iFlags And VSSFlags.VSSFLAG_DELYES) <> 0 AndAlso File.Exists(Local) Then File.Delete(Local)
        End Sub

        Public Function IsDifferent(Optional ByVal Local As String = "") As Boolean
            If Latest() Is Nothing Then Return File.Exists(Local)
            Return Not File.Exists(Local) OrElse File.ReadAllText(Local) <> CStr(Latest().Attribute("Text"))
        End Function

        Public Sub Label(Optional ByVal sLabel As String = "", Optional ByVal Comment As String = "")
            ' This stub adds no Version element for a label, so labels never show up in Versions,
            ' whereas SourceSafe lists labels among an item's versions.
            mElement.Add(New XElement("Label", New XAttribute("Label", sLabel), New XAttribute("Comment", Comment), New XAttribute("Date", DateTime.Now.ToString("o"))))
            mDB.Save()
        End Sub
    End Class

    Public Class VSSVersion
        Private ReadOnly mElement As XElement
        Friend Sub New(ByVal oNode As XElement)
            mElement = oNode
        End Sub
        Public ReadOnly Property [Date]() As Date
            Get
                Return DateTime.Parse(CStr(mElement.Attribute("Date")), Nothing, Globalization.DateTimeStyles.RoundtripKind)
            End Get
        End Property
    End Class

End Namespace
