Imports System.IO
Imports CArchUtilLib
Imports SourceSafeTypeLib
Imports Xunit

' The check-in of an archive into the stand-in SourceSafe database, through Archive_Main's call
' of Checkin_Main, as ArchWin runs it with a share and root project configured.
<Collection("StandInServer")>
Public Class CheckinTests
    Private ReadOnly mServer As StandInServer
    Private ReadOnly msShare As String = NewFolder("vss")
    Private ReadOnly msWork As String = NewFolder("work")

    Public Sub New(ByVal oServer As StandInServer)
        mServer = oServer
        mServer.Reset(True)
        File.WriteAllText(Path.Combine(msShare, "SRCSAFE.INI"), "User = archie,vsspw" & vbLf)
        mServer.Configure("LocalWorkingFolder", msWork & "/", "VSSShare", msShare & "/", "VSSRootProject", "$/Archive", _
            "VSSUserName", "archie", "VSSPassword", "vsspw")
    End Sub

    Private Sub Archive()
        Dim oArchive As New CArchive
        oArchive.Archive_Main(0, StandInServer.Name, False, "sa", "secret")
    End Sub

    Private Function Item(ByVal sSpec As String, Optional ByVal bDeleted As Boolean = False) As VSSItem
        Dim oDatabase As New VSSDatabase
        oDatabase.Open(Path.Combine(msShare, "SRCSAFE.INI"), "archie", "vsspw")
        Return oDatabase.VSSItem("$/Archive/ARCHSRV/" & sSpec, bDeleted)
    End Function

    Private Function Changes() As List(Of String)
        Dim oDocument As XDocument = XDocument.Load(mServer.FilePath)
        Return StandInServer.AdminTable(oDocument, "ArchUtilChanges").Elements("Row").Select(Function(r) CStr(r.@ChangeAction) & " " & CStr(r.@VSSItem)).ToList()
    End Function

    ' Edits the example server's file as a DBA's changes on the server would.
    Private Sub EditServer(ByVal oEdit As Action(Of XElement))
        Dim oDocument As XDocument = XDocument.Load(mServer.FilePath)
        oEdit(oDocument.Root.Elements("Database").Single(Function(d) CStr(d.@Name) = "Sales"))
        oDocument.Save(mServer.FilePath)
    End Sub

    <Fact>
    Public Sub ArchivesAddChangeDeleteAndRecoverItems()
        Archive()
        Assert.Contains("CREATE PROCEDURE dbo.usp_GetCustomer", CStr(XDocument.Load(Path.Combine(msShare, "vssdb.xml")).Descendants("File").Single(Function(f) CStr(f.@Name) = "dbo.usp_GetCustomer.PRC").Element("Version").@Text))
        ' Archive.log is checked in last.
        Dim oLast As XElement = XDocument.Load(Path.Combine(msShare, "vssdb.xml")).Descendants("Version").OrderBy(Function(v) CStr(v.@Date)).Last()
        Assert.Equal("Archive.log", CStr(oLast.Parent.@Name))
        Assert.Contains("Add dbo.vCustomers.VIW", Changes())
        Assert.Contains("Add Sales", Changes())

        ' A trigger file of an older archive, named with its owner.
        Dim sOldTrigger As String = Path.Combine(NewFolder("old"), "dbo.trOld.TRG")
        File.WriteAllText(sOldTrigger, "-- Trigger: trOld")
        Item("Sales/Triggers").Add(sOldTrigger)
        ' A file of an older archive in a project whose folder is left with no files, as Sales is
        ' once its CreateDB script is switched off.
        Dim sOldNotes As String = Path.Combine(NewFolder("old"), "Notes.sql")
        File.WriteAllText(sOldNotes, "-- Notes")
        Item("Sales").Add(sOldNotes)
        Dim oConfig As XDocument = XDocument.Load(mServer.FilePath)
        StandInServer.AdminTable(oConfig, "ArchUtilDBConfig").Elements("Row").Single(Function(r) CStr(r.@DatabaseName) = "Sales").SetAttributeValue("IncludeDBScript", "0")
        oConfig.Save(mServer.FilePath)

        Dim oView As XElement = Nothing
        EditServer(Sub(oSales)
                       oSales.Elements("StoredProcedure").First().Element("Script").Value &= "-- changed" & vbLf
                       oView = oSales.Elements("View").First()
                       oView.Remove()
                   End Sub)
        Archive()
        Assert.Contains("-- changed", File.ReadAllText(Path.Combine(msShare, "vssdb.xml")))
        Assert.True(Item("Sales/Views/dbo.vCustomers.VIW", True).Deleted)
        Assert.Contains("Change dbo.usp_GetCustomer.PRC", Changes())
        Assert.Contains("Delete dbo.vCustomers.VIW", Changes())
        Assert.True(Item("Sales/Triggers/trOld.TRG", True).Deleted)
        Assert.True(Item("Sales/Notes.sql", True).Deleted)
        Assert.False(Item("Sales/CreateDB_Sales.DB").Deleted)
        ' The view's trigger went with it; the table's trigger beside it stays, on disk and in
        ' SourceSafe, and the emptied Views folder is no error.
        Assert.True(Item("Sales/Triggers/trvCustomersInsert.TRG", True).Deleted)
        Assert.False(Item("Sales/Triggers/trCustomersAudit.TRG").Deleted)
        Assert.True(File.Exists(Path.Combine(msWork, "ARCHSRV", "Sales", "Triggers", "trCustomersAudit.TRG")))
        Assert.DoesNotContain("(Checkin) error", File.ReadAllText(Path.Combine(msWork, "ARCHSRV", "Archive.log")))

        EditServer(Sub(oSales) oSales.Add(oView))
        Archive()
        Assert.False(Item("Sales/Views/dbo.vCustomers.VIW").Deleted)
        Assert.Contains("Recovery dbo.vCustomers.VIW", Changes())
    End Sub

End Class
