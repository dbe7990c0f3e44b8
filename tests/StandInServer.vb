Imports System.IO
Imports System.Data.SqlClient
Imports Xunit

' The stand-in SQL Server that the tests run against: the example server file in a folder of its
' own, and the TDS listener on 127.0.0.1:1433 over it, started once for all tests and stopped
' after them.
Public Class StandInServer
    Implements IDisposable

    Public Const Name As String = "ARCHSRV"
    Public ReadOnly Folder As String = NewFolder("servers")
    Private ReadOnly mListener As Process

    Public Sub New()
        Environment.SetEnvironmentVariable("SQLSERVER_STANDIN_DIR", Folder)
        Reset(False)
        Dim oInfo As New ProcessStartInfo("mono", "SqlServerStandIn.exe 1433")
        oInfo.WorkingDirectory = BinFolder
        oInfo.UseShellExecute = False
        oInfo.RedirectStandardOutput = True
        oInfo.EnvironmentVariables("SQLSERVER_STANDIN_DIR") = Folder
        mListener = Process.Start(oInfo)
        mListener.StandardOutput.ReadLine()
    End Sub

    Public ReadOnly Property FilePath() As String
        Get
            Return Path.Combine(Folder, Name & ".xml")
        End Get
    End Property

    ' The example server as shipped; with bInstall, its admin database installed from
    ' instArchUtil.sql as ArchWin installs it.
    Public Sub Reset(ByVal bInstall As Boolean)
        File.Copy(Path.Combine(BinFolder, "..", "stubs", "SqlServer", "ARCHSRV.xml"), FilePath, True)
        If bInstall Then
            Dim oServer As New SQLDMO.SQLServer2Class
            oServer.Connect(Name, "sa", "secret")
            oServer.ExecuteImmediate(File.ReadAllText(Path.Combine(BinFolder, "instArchUtil.sql")), SQLDMO.SQLDMO_EXEC_TYPE.SQLDMOExec_ContinueOnError)
            oServer.DisConnect()
        End If
    End Sub

    ' The admin database's configuration as ArchWin leaves it after a load (its rows made by
    ' SrvConfigSelect and DBConfigSetDefault), then the server row's columns set as given.
    Public Sub Configure(ByVal ParamArray asPairs As String())
        Using oConnection As New SqlConnection("user id=sa;password=secret;initial catalog=admin;data source=" & Name)
            oConnection.Open()
            For Each sProcedure As String In {"SrvConfigSelect", "DBConfigSetDefault"}
                Dim oCommand As New SqlCommand(sProcedure, oConnection)
                oCommand.CommandType = CommandType.StoredProcedure
                oCommand.ExecuteNonQuery()
            Next
        End Using
        Dim oDocument As XDocument = XDocument.Load(FilePath)
        Dim oRow As XElement = AdminTable(oDocument, "ArchUtilSrvConfig").Element("Row")
        For i As Integer = 0 To asPairs.Length - 1 Step 2
            oRow.SetAttributeValue(asPairs(i), asPairs(i + 1))
        Next
        oDocument.Save(FilePath)
    End Sub

    Public Shared Function AdminTable(ByVal oDocument As XDocument, ByVal sTable As String) As XElement
        Return oDocument.Root.Elements("Database").Single(Function(d) CStr(d.@Name) = "admin").Elements("Table").Single(Function(t) CStr(t.@Name) = sTable)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        mListener.Kill()
        mListener.WaitForExit()
    End Sub
End Class

<CollectionDefinition("StandInServer")>
Public Class StandInServerCollection
    Implements ICollectionFixture(Of StandInServer)
End Class
