' Stand-in for a SQL Server 2000's stored state: one XML file per server, <NAME>.xml, in the folder
' that SQLSERVER_STANDIN_DIR names. The TDS listener, SQL-DMO, DTS and SQLXML stand-ins all read
' it afresh and write it back whole after each change, so they always agree.
Imports System.IO
Imports System.Xml.Linq

Namespace SqlServerStandIn

    Public Class ServerFile
        Public ReadOnly Path As String
        Public ReadOnly Root As XElement

        Private Sub New(ByVal sPath As String)
            Path = sPath
            Root = XDocument.Load(sPath, LoadOptions.PreserveWhitespace).Root
        End Sub

        Public Function Reload() As ServerFile
            Return New ServerFile(Path)
        End Function

        Public Shared ReadOnly Property Folder() As String
            Get
                Dim s As String = Environment.GetEnvironmentVariable("SQLSERVER_STANDIN_DIR")
                If String.IsNullOrEmpty(s) Then s = Directory.GetCurrentDirectory()
                Return s
            End Get
        End Property

        ' A server name matches a file by its part before any comma, without regard to case; a
        ' "\" in it is "~" in the file name.
        Public Shared Function Find(ByVal sServer As String) As ServerFile
            If sServer Is Nothing Then Return Nothing
            Dim sName As String = sServer.Split(","c)(0).Trim().Replace("\", "~")
            If Not Directory.Exists(Folder) Then Return Nothing
            For Each sFile As String In Directory.GetFiles(Folder, "*.xml")
                If String.Equals(IO.Path.GetFileNameWithoutExtension(sFile), sName, StringComparison.OrdinalIgnoreCase) Then
                    Return New ServerFile(sFile)
                End If
            Next
            Return Nothing
        End Function

        Public Shared Function ServerNames() As String()
            If Not Directory.Exists(Folder) Then Return New String() {}
            Return Directory.GetFiles(Folder, "*.xml").Select(Function(f) IO.Path.GetFileNameWithoutExtension(f).Replace("~", "\")).ToArray()
        End Function

        ' Finds the server and checks a SQL login against it, as the server's login does: an unknown
        ' server, an unknown login or a wrong password fail with SQL Server's error numbers.
        Public Shared Function Login(ByVal sServer As String, ByVal bTrusted As Boolean, ByVal sLogin As String, ByVal sPassword As String) As ServerFile
            Dim oFile As ServerFile = Find(sServer)
            If oFile Is Nothing Then
                Throw New ServerException(17, "SQL Server does not exist or access denied.")
            End If
            If bTrusted Then Return oFile
            Dim oLogin As XElement = oFile.Root.Elements("Login").FirstOrDefault(Function(l) String.Equals(CStr(l.Attribute("Name")), sLogin, StringComparison.OrdinalIgnoreCase))
            If oLogin Is Nothing OrElse CStr(If(oLogin.Attribute("Password"), New XAttribute("Password", ""))) <> If(sPassword, "") Then
                Throw New ServerException(18456, "Login failed for user '" & sLogin & "'.")
            End If
            Return oFile
        End Function

        Public ReadOnly Property Name() As String
            Get
                Return CStr(Root.Attribute("Name"))
            End Get
        End Property

        Public Function Database(ByVal sName As String) As XElement
            Return Root.Elements("Database").FirstOrDefault(Function(d) String.Equals(CStr(d.Attribute("Name")), sName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Function Table(ByVal sDatabase As String, ByVal sTable As String) As XElement
            Dim oDB As XElement = Database(sDatabase)
            If oDB Is Nothing Then Return Nothing
            Return oDB.Elements("Table").FirstOrDefault(Function(t) String.Equals(CStr(t.Attribute("Name")), sTable, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Sub Save()
            Root.Document.Save(Path)
        End Sub
    End Class

    ' An error as SQL Server reports it: its number with its message.
    Public Class ServerException
        Inherits Exception
        Public ReadOnly Number As Integer
        Public Sub New(ByVal iNumber As Integer, ByVal sMessage As String)
            MyBase.New(sMessage)
            Number = iNumber
        End Sub
    End Class

End Namespace
