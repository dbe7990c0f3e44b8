Imports System.IO
Imports System.Windows.Forms
Imports ArchWin
Imports Xunit

' ArchWin's load, install and save, through the form's own menu handlers, against the stand-in
' server.
<Collection("StandInServer")>
Public Class ArchWinTests
    Implements IDisposable

    Private ReadOnly mServer As StandInServer
    Private ReadOnly mForm As New frmArchWin

    Public Sub New(ByVal oServer As StandInServer)
        mServer = oServer
        mForm.Show()
        ' The menu handlers refresh the active form, so the window must become active first: with
        ' no window manager on the test display, giving it the input focus does that.
        Application.DoEvents()
        Process.Start("xdotool", "windowfocus " & mForm.Handle.ToInt64()).WaitForExit()
        Dim oWait As Stopwatch = Stopwatch.StartNew()
        While Form.ActiveForm IsNot mForm AndAlso oWait.ElapsedMilliseconds < 5000
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        End While
        mForm.tbxSQLServer.Text = StandInServer.Name
        mForm.ckbxUseTrusted.Checked = False
        mForm.tbxSQLLoginName.Text = "sa"
        mForm.tbxSQLPassword.Text = "secret"
    End Sub

    Private Sub Click(ByVal sHandler As String)
        GetType(frmArchWin).GetMethod(sHandler, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(mForm, {mForm, EventArgs.Empty})
        Application.DoEvents()
    End Sub

    ' Clicks as Click does, answering each message box the form shows as its user would; gives
    ' how many there were.
    Private Function ClickPastMessages(ByVal sHandler As String) As Integer
        Dim iShown As Integer = 0
        Using oTimer As New Timer With {.Interval = 200}
            AddHandler oTimer.Tick, Sub()
                                        For Each oBox As Form In Application.OpenForms.Cast(Of Form)().Where(Function(f) f IsNot mForm).ToList()
                                            iShown += 1
                                            oBox.Close()
                                        Next
                                    End Sub
            oTimer.Start()
            Click(sHandler)
        End Using
        Return iShown
    End Function

    ' A user's click on a grid cell: the grid makes the cell current, then raises its Click.
    Private Sub ClickCell(ByVal oGrid As DataGrid, ByVal iRow As Integer, ByVal iColumn As Integer)
        oGrid.CurrentCell = New DataGridCell(iRow, iColumn)
        Click(oGrid.Name & "_Click")
    End Sub

    Private Function DBRow(ByVal sDatabase As String) As Integer
        For i As Integer = 0 To mForm.dsArchUtilConfig1.ArchUtilDBConfig.Rows.Count - 1
            If CStr(mForm.grdDBConfig.Item(i, 0)) = sDatabase Then Return i
        Next
        Return -1
    End Function

    <Fact>
    Public Sub LoadInstallsTheAdminDatabaseOnceAndShowsTheConfiguration()
        mServer.Reset(False)
        Click("mnuLoadConfig_Click")

        Assert.Single(XDocument.Load(mServer.FilePath).Root.Elements("Database").Where(Function(d) CStr(d.@Name) = "admin"))
        Assert.Equal("Unlicensed Trial Software", mForm.tbxLicenseCode.Text)
        Assert.Equal("None - Script Only", mForm.tbxVSSShare.Text)
        Assert.Equal(4, mForm.dsArchUtilConfig1.ArchUtilDBConfig.Rows.Count)
        Assert.True(CBool(mForm.grdSrvConfig.Item(0, 5)))
    End Sub

    <Fact>
    Public Sub SaveWritesTheEditsAndLoadShowsThemAgain()
        mServer.Reset(True)
        ' The login typed before any load leaves nothing to save.
        Assert.False(mForm.mnuSaveConfig.Enabled)
        Click("mnuLoadConfig_Click")
        Dim sWork As String = NewFolder("work") & "/"
        mForm.tbxLocalWorkFolder.Text = sWork
        ClickCell(mForm.grdSrvConfig, 0, 5)
        ClickCell(mForm.grdDBConfig, DBRow("Sales"), 8)
        ClickCell(mForm.grdDBConfig, 0, 3)
        ' An emptied work folder and a failed login are reported, and the edits wait for the save
        ' that works.
        mForm.tbxLocalWorkFolder.Text = ""
        Assert.Equal(1, ClickPastMessages("mnuSaveConfig_Click"))
        mForm.tbxLocalWorkFolder.Text = sWork
        mForm.tbxSQLPassword.Text = "wrong"
        Assert.Equal(1, ClickPastMessages("mnuSaveConfig_Click"))
        mForm.tbxSQLPassword.Text = "secret"
        Click("mnuSaveConfig_Click")

        mForm.dsArchUtilConfig1.Clear()
        Click("mnuLoadConfig_Click")
        Dim oSrv As DataRow = mForm.dsArchUtilConfig1.ArchUtilSrvConfig.Rows(0)
        Assert.Equal(sWork & "\", oSrv("LocalWorkingFolder"))
        Assert.False(CBool(oSrv("IncludeLogins")))
        ' A flag that no edit touched keeps its stored value, in the first row too.
        Assert.Equal("1", CStr(StandInServer.AdminTable(XDocument.Load(mServer.FilePath), "ArchUtilSrvConfig").Element("Row").@IncludeAlerts))
        Assert.True(CBool(mForm.grdSrvConfig.Item(0, 0)))
        Assert.True(CBool(oSrv("IncludeLinkedServers")))
        Assert.False(CBool(mForm.grdDBConfig.Item(DBRow("Sales"), 8)))
        Assert.False(CBool(mForm.grdDBConfig.Item(0, 3)))
        Assert.True(CBool(mForm.grdDBConfig.Item(DBRow("master"), 8)))
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        mForm.Dispose()
    End Sub
End Class
