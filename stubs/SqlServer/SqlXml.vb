' Stand-in for SQLXML's managed classes (Microsoft.Data.SqlXml): SqlXmlCommand and SqlXmlAdapter
' run a "select alias.column, ... from t1 a join t2 b on a.x = b.y for XML Auto" over the tables
' of the stand-in server file and shape it as FOR XML AUTO does: an element per row named by its
' alias, columns as attributes (NULLs left out), joined rows nested under their parent row.
Imports System.Text.RegularExpressions
Imports System.Xml.Linq
Imports SqlServerStandIn

Namespace Microsoft.Data.SqlXml

    Public Enum SqlXmlCommandType
        Sql = 0
    End Enum

    Public Class SqlXmlException
        Inherits Exception
        Public Sub New(ByVal sMessage As String)
            MyBase.New(sMessage)
        End Sub
    End Class

    Public Class SqlXmlCommand
        Private ReadOnly msConnection As String
        Public RootTag As String
        Public OutputEncoding As String
        Public CommandText As String
        Public CommandType As SqlXmlCommandType

        Public Sub New(ByVal cnString As String)
            msConnection = cnString
        End Sub

        ' Runs the command and gives the XML document it returns, inside RootTag.
        Friend Function Execute() As XElement
            Dim oSettings As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            For Each sPair As String In msConnection.Split(";"c)
                Dim i As Integer = sPair.IndexOf("="c)
                If i > 0 Then oSettings(sPair.Substring(0, i).Trim()) = sPair.Substring(i + 1).Trim()
            Next
            Dim sValue As String = Nothing
            Dim oFile As ServerFile
            Try
                ' Any Integrated Security key, whatever its value, makes a trusted login here, and
                ' Provider is never read, though SQLXML needs it to choose its OLE DB provider.
                oFile = ServerFile.Login(If(oSettings.TryGetValue("Server", sValue), sValue, ""), oSettings.ContainsKey("Integrated Security"), _
                    If(oSettings.TryGetValue("User ID", sValue), sValue, ""), If(oSettings.TryGetValue("Password", sValue), sValue, ""))
                Dim sDatabase As String = If(oSettings.TryGetValue("database", sValue), sValue, "master")
                If oFile.Database(sDatabase) Is Nothing Then Throw New ServerException(4060, "Cannot open database """ & sDatabase & """ requested by the login. The login failed.")
                ' Only a two-table select joined on one equality and ending FOR XML AUTO is
                ' understood; any other text fails with error 170 instead of going to the server
                ' as it does in SQLXML.
                Dim oQuery As Match = Regex.Match(CommandText, "^\s*select\s+(.+?)\s+from\s+(\S+)\s+(\w+)\s+join\s+(\S+)\s+(\w+)\s+on\s+(\w+)\.(\w+)\s*=\s*(\w+)\.(\w+)\s+for\s+xml\s+auto\s*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
                If Not oQuery.Success Then Throw New ServerException(170, "Incorrect syntax near '" & CommandText & "'.")
                Dim asColumns As String() = oQuery.Groups(1).Value.Split(","c).Select(Function(c) c.Trim()).ToArray()
                Dim sParent As String = oQuery.Groups(3).Value
                Dim sChild As String = oQuery.Groups(5).Value
                Dim oParentRows = Rows(oFile, oQuery.Groups(2).Value)
                Dim oChildRows = Rows(oFile, oQuery.Groups(4).Value)
                Dim sParentKey As String = If(oQuery.Groups(6).Value.Equals(sParent, StringComparison.OrdinalIgnoreCase), oQuery.Groups(7).Value, oQuery.Groups(9).Value)
                Dim sChildKey As String = If(oQuery.Groups(6).Value.Equals(sParent, StringComparison.OrdinalIgnoreCase), oQuery.Groups(9).Value, oQuery.Groups(7).Value)
                Dim oResult As New XElement(RootTag)
                For Each oParentRow As XElement In oParentRows
                    Dim oMatches = oChildRows.Where(Function(r) String.Equals(CStr(r.Attribute(sChildKey)), CStr(oParentRow.Attribute(sParentKey)), StringComparison.OrdinalIgnoreCase)).ToList()
                    If oMatches.Count = 0 Then Continue For
                    Dim oParent As XElement = Shape(sParent, oParentRow, asColumns)
                    For Each oChildRow As XElement In oMatches
                        oParent.Add(Shape(sChild, oChildRow, asColumns))
                    Next
                    oResult.Add(oParent)
                Next
                Return oResult
            Catch ex As ServerException
                Throw New SqlXmlException(ex.Message)
            End Try
        End Function

        Private Shared Function Rows(ByVal oFile As ServerFile, ByVal sTable As String) As List(Of XElement)
            Dim asParts As String() = sTable.Split("."c)
            ' A table name without its database part is looked up in master here, not in the
            ' connection's database as SQL Server would look it up.
            Dim oTable As XElement = oFile.Table(If(asParts.Length = 3, asParts(0), "master"), asParts.Last())
            If oTable Is Nothing Then Throw New ServerException(208, "Invalid object name '" & sTable & "'.")
            Return oTable.Elements("Row").ToList()
        End Function

        Private Shared Function Shape(ByVal sAlias As String, ByVal oRow As XElement, ByVal asColumns As String()) As XElement
            Dim oElement As New XElement(sAlias)
            For Each sColumn As String In asColumns.Where(Function(c) c.StartsWith(sAlias & ".", StringComparison.OrdinalIgnoreCase))
                Dim oValue As XAttribute = oRow.Attribute(sColumn.Substring(sAlias.Length + 1))
                If oValue IsNot Nothing Then oElement.Add(New XAttribute(oValue.Name, oValue.Value))
            Next
            Return oElement
        End Function
    End Class

    Public Class SqlXmlAdapter
        Private ReadOnly mCommand As SqlXmlCommand

        Public Sub New(ByVal command As SqlXmlCommand)
            mCommand = command
        End Sub

        Public Sub Fill(ByVal ds As System.Data.DataSet)
            Using oReader As Xml.XmlReader = mCommand.Execute().CreateReader()
                ds.ReadXml(oReader)
            End Using
        End Sub
    End Class

End Namespace
