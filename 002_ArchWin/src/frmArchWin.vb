' Lets a user pick a SQL Server, load its archive settings from the server's admin database into a
' dataset shown in two grids and a set of text fields, edit and save them, and then run an archive
' through CArchive. Changing the server name clears any loaded data through SetConfigDataInvalid.
' LoadCfg fills the tables and then enables the controls through SetReadyForArchive. Each later
' edit calls SetConfigDataDirty, which disables Begin Archive until Save. Save copies the fields
' into the dataset, checks the working folder and SourceSafe, and then writes through UpdateCfg.
' bAllowFormUpdate is shared by all these steps and tells them when the code itself is changing
' controls, so those changes do not count as user edits.
Imports CArchUtilLib
Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Data.SqlClient
Imports SourceSafeTypeLib

Partial Public Class frmArchWin

    ''' <summary>
    ''' Declared WithEvents so that ActionChange reports reach mArchive_ActionChange during a run. A
    ''' new instance is created before each archive and another after it, so the field does not keep
    ''' a disposed object.
    ''' </summary>
    Private WithEvents mArchive As CArchUtilLib.CArchive
    ''' <summary>
    ''' Set by Cancel Archive and returned to the running archive through the Cancel argument of
    ''' ActionChange. It is cleared again once the cancelled run has been reported.
    ''' </summary>
    Dim mblnCancel As Boolean
    ''' <summary>
    ''' True while code is filling or changing controls itself. SetConfigDataDirty and
    ''' SetConfigDataInvalid do nothing while it is set, so loading data neither marks it as pending
    ''' nor wipes it through TextChanged.
    ''' </summary>
    Dim bAllowFormUpdate As Boolean = False
    ''' <summary>
    ''' Raised while DMOLoadScript installs the admin database, so that its load does not install
    ''' again.
    ''' </summary>
    Dim bInstallingAdmin As Boolean = False
    ''' <summary>
    ''' These shared fields are filled from the SourceSafe fields just before the project browse
    ''' dialog opens.
    ''' </summary>
    Friend Shared sShare As String
    Friend Shared sUserName As String
    Friend Shared sPassword As String

    ''' <summary>
    ''' Builds the controls, fills the server list, and puts the form into its "Select a SQL Server"
    ''' state. A failure here is shown in a message box, and the form is still created.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Try
            'This call is required by the Windows Form Designer.
            InitializeComponent()
            ListSQLServers()
            'Add any initialization after the InitializeComponent() call
            SetConfigDataInvalid()

        Catch eException As Exception
            ' Only the message is shown. The form still opens with whatever controls were
            ' initialised.
            MessageBox.Show(eException.Message, Me.Text)
        End Try

    End Sub

    ''' <summary>
    ''' Runs on a single-threaded apartment, which WinForms dialogs and the COM libraries used here
    ''' need.
    ''' </summary>
    <STAThread()> Public Shared Sub Main()
        Application.Run(New frmArchWin)
    End Sub

    ''' <summary>
    ''' Fills the server combo with the servers that SQL-DMO can see on the network.
    ''' </summary>
    Private Sub ListSQLServers()
        ' Any failure, such as a missing DMO or a failed enumeration, leaves the list partly or
        ' fully empty. The user can still type a server name.
        On Error Resume Next
        Dim i As Short
        Dim ServerNames As SQLDMO.NameList
        Dim sqlApp As SQLDMO.Application
        sqlApp = New SQLDMO.ApplicationClass
        ServerNames = sqlApp.ListAvailableSQLServers()
        tbxSQLServer.Items.Clear()

        ' The DMO NameList is indexed from 1, so the loop runs 1 to Count.
        For i = 1 To ServerNames.Count
            tbxSQLServer.Items.Add(ServerNames.Item(i))
        Next i
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Installs the admin database by running the install script on the selected server, with the
    ''' same choice of trusted or SQL login as the form. It then reloads the configuration.
    ''' </summary>
    Private Sub DMOLoadScript()
        Dim oSQLServer As New SQLDMO.SQLServer2Class
        Dim sLoc As String

        Try
            ' A bare file name, so it is resolved against the process's current directory.
            sLoc = "instArchUtil.sql"

            Dim script As String
            Dim Reader As TextReader = File.OpenText(sLoc)
            script = Reader.ReadToEnd
            Reader.Close()
            If ckbxUseTrusted.Checked Then
                oSQLServer.LoginSecure = True
                oSQLServer.Connect(tbxSQLServer.Text)
            Else
                oSQLServer.Connect(tbxSQLServer.Text, tbxSQLLoginName.Text, tbxSQLPassword.Text)
            End If
            ' ContinueOnError lets the remaining statements run after one of them fails.
            oSQLServer.ExecuteImmediate(script, SQLDMO.SQLDMO_EXEC_TYPE.SQLDMOExec_ContinueOnError)
            ' The caller has set bInstallingAdmin, so a 4060 error on this reload is shown to the
            ' user instead of starting another install.
            LoadCfg()
        Catch eException As System.SystemException
            MessageBox.Show(eException.Message + vbCrLf + "Run instArchUtil.sql in Query Analyzer to troubleshoot and correct this error" + vbCrLf + _
                "See the Installation Help Topic for additional details.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' Runs on success and on failure, so the DMO connection is dropped before the method
            ' returns.
            oSQLServer.DisConnect()
            oSQLServer = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Fills both configuration tables from the admin database over the connection that the form
    ''' fields describe. A server without the admin database gets it installed by DMOLoadScript,
    ''' which loads again; that happens once, never in a loop.
    ''' </summary>
    Private Sub LoadCfg()
        ' The install is deferred until after the Finally block. That way the connection is closed
        ' and the flags are reset before DMOLoadScript calls LoadCfg again.
        Dim bInstall As Boolean = False

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' Unpooled: a pool keeps the error of a failed open for a while, which would fail the load
        ' that follows the admin database's install.
        If ckbxUseTrusted.Checked = True Then
            ' The connection string is built straight from the form fields. For example, server
            ' SRV1 with trusted login connects to the admin catalog on SRV1 using Windows
            ' authentication.
            SqlConnection1.ConnectionString = "data source=" & tbxSQLServer.Text & ";initial catalog=admin;integrated security=SSPI;persist security info=False;pooling=False"
        Else
            SqlConnection1.ConnectionString = "data source=" & tbxSQLServer.Text & ";initial catalog=admin;" & "User ID=" & tbxSQLLoginName.Text & ";Password=" & _
                tbxSQLPassword.Text & ";persist security info=False;pooling=False"
        End If
        ' Set so that filling the grids and the SetConfigDataInvalid check do not treat the load
        ' as a user edit.
        bAllowFormUpdate = True
        Try
            SqlConnection1.Open()
            ' Under Mono, a bool column paints row 0 from an edit that has not begun, and commits
            ' that empty edit as False; ending each column's edit unsaved drops it.
            For Each oColumn As DataGridColumnStyle In DataGridTableSrvConfig.GridColumnStyles
                grdSrvConfig.EndEdit(oColumn, 0, True)
            Next
            For Each oColumn As DataGridColumnStyle In DataGridTableStyle1.GridColumnStyles
                grdDBConfig.EndEdit(oColumn, 0, True)
            Next
            ' Clearing first keeps rows loaded from a previous server out of this server's tables.
            dsArchUtilConfig1.Clear()
            ' The server table is filled first because SetReadyForArchive reads its row 0.
            daSrvConfig.Fill(dsArchUtilConfig1.ArchUtilSrvConfig)
            daDBConfig.Fill(dsArchUtilConfig1.ArchUtilDBConfig)
            ' If the server table comes back with no rows, Item(0) throws inside
            ' SetReadyForArchive, and the general handler shows that message.
            SetReadyForArchive()
        Catch SQLexception As SqlException
            ' 4060: the login's database, admin, is not on the server yet.
            If SQLexception.Number = 4060 And Not bInstallingAdmin Then
                ' Only the flag is set here. The install itself runs after the connection has been
                ' closed.
                bInstall = True
            Else
                MessageBox.Show(SQLexception.Message, Me.Text)
            End If
        Catch eException As Exception
            MessageBox.Show(eException.Message, Me.Text)
        Finally
            ' Closes only an opened connection, since Open itself may be the step that failed.
            If SqlConnection1.State = ConnectionState.Open Then SqlConnection1.Close()
            ' Lets user edits mark the data dirty again once the load has finished.
            bAllowFormUpdate = False
        End Try
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

        ' bInstallingAdmin stays True for the whole install and its nested reload, and is then
        ' cleared for the next manual load.
        If bInstall Then
            bInstallingAdmin = True
            DMOLoadScript()
            bInstallingAdmin = False
        End If
    End Sub

    ''' <summary>
    ''' Writes pending dataset changes back to the admin database. With nothing changed it returns
    ''' at once, without touching the connection or the cursor.
    ''' </summary>
    Private Sub UpdateCfg()
        ' HasChanges covers both tables. For example, a single toggled checkbox in the database
        ' grid is enough to go on.
        If Not dsArchUtilConfig1.HasChanges() Then Exit Sub

        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        ' The same connection as LoadCfg, but without pooling=False, so this connection can come
        ' from the pool.
        If ckbxUseTrusted.Checked = True Then
            SqlConnection1.ConnectionString = "data source=" & tbxSQLServer.Text & ";initial catalog=admin;integrated security=SSPI;persist security info=False"
        Else
            SqlConnection1.ConnectionString = "data source=" & tbxSQLServer.Text & ";initial catalog=admin;" & "User ID=" & tbxSQLLoginName.Text & ";Password=" & _
                tbxSQLPassword.Text & ";persist security info=False"
        End If
        Try
            SqlConnection1.Open()
            ' The server table is written before the database table, and the two updates are not
            ' wrapped in a transaction. If the second one throws, the first one's rows stay
            ' written.
            daSrvConfig.Update(dsArchUtilConfig1.ArchUtilSrvConfig)
            daDBConfig.Update(dsArchUtilConfig1.ArchUtilDBConfig)
            ' Marks every row as unchanged only after both updates succeed. The next HasChanges
            ' then starts from a clean state.
            dsArchUtilConfig1.AcceptChanges()
            ' Re-enables archiving and syncs the server box to the saved server name.
            SetReadyForArchive()
        Catch SQLexception As SqlException
            MessageBox.Show(SQLexception.Message, Me.Text)
        Catch eException As Exception
            MessageBox.Show(eException.Message, Me.Text)
        Finally
            If SqlConnection1.State = ConnectionState.Open Then SqlConnection1.Close()
        End Try
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Progress callback from CArchive. Type picks which status panel shows the text, and an
    ''' unknown Type changes no panel.
    ''' </summary>
    Private Sub mArchive_ActionChange(ByVal Action As String, ByVal Type As String, ByRef Cancel As Boolean) Handles mArchive.ActionChange
        If Type = "Action" Then
            stsAction.Text = Action
        ElseIf Type = "Level" Then
            stsLevel.Text = Action
        ElseIf Type = "Detail" Then
            stsDetail.Text = Action
        End If
        ' The archive runs on the UI thread, so pumping messages here is what lets a Cancel
        ' Archive click run and set mblnCancel.
        Application.DoEvents()

        ' Cancel is a ByRef value that goes back to the archive on every call. It is set False
        ' explicitly so no earlier value carries over.
        If mblnCancel Then
            Cancel = True
        Else
            Cancel = False
        End If

    End Sub

    ''' <summary>
    ''' Pending edits disable Begin Archive until they are saved. Before a configuration is loaded
    ''' there is nothing to save, so Save stays disabled.
    ''' </summary>
    Private Sub SetConfigDataDirty()

        ' Acts only on user edits to a loaded configuration. During a load or a save the flag is
        ' set, and with no server row there is nothing to save.
        If Not bAllowFormUpdate And dsArchUtilConfig1.ArchUtilSrvConfig.Rows.Count > 0 Then
            'Enable Save Menu Item
            mnuSaveConfig.Enabled = True
            mnuSaveConfig.DefaultItem = True
            mnuArchive.Enabled = False
            mnuCancelArchive.Enabled = False
            stsActionComplete.Text = "Configuration Changes Pending"
            stsAction.Text = "F1 - Help"
            stsLevel.Text = "F2 - Load Config Data"
            stsDetail.Text = "F3 - Save Pending Changes"
        End If

    End Sub

    ''' <summary>
    ''' Returns the form to the state where nothing is loaded: only Load Config and Exit menus are
    ''' active, the settings fields and grids are off, and the data is gone. The server and login
    ''' fields are left enabled so a server can still be chosen.
    ''' </summary>
    Private Sub SetConfigDataInvalid()
        Try
            ' Skipped while code sets the server box itself, as SetReadyForArchive does. Otherwise
            ' a load would wipe the data it just read.
            If Not bAllowFormUpdate Then
                ' Set during the reset, so clearing the dataset and changing status text do not
                ' call back into SetConfigDataDirty.
                bAllowFormUpdate = True
                'Enable Retrieve Configuration
                mnuLoadConfig.Enabled = True
                mnuLoadConfig.DefaultItem = True
                mnuSaveConfig.Enabled = False
                mnuArchive.Enabled = False
                mnuCancelArchive.Enabled = False
                mnuExit.Enabled = True
                btnGetVSSShare.Enabled = False
                tbxVSSShare.Enabled = False
                cmbxVSSShare.Enabled = False
                btnGetVSSRoot.Enabled = False
                tbxVSSRoot.Enabled = False
                btnGetWorkFolder.Enabled = False
                tbxLocalWorkFolder.Enabled = False
                tbxVSSUserName.Enabled = False
                tbxVSSPassword.Enabled = False
                tbxLicensedCompany.Enabled = False
                tbxLicensedUser.Enabled = False
                tbxLicenseCode.Enabled = False
                grdDBConfig.Enabled = False
                grdSrvConfig.Enabled = False
                'Delete all data
                dsArchUtilConfig1.Clear()
                stsActionComplete.Text = "Select a SQL Server"
                stsAction.Text = "F1 - Help"
                stsLevel.Text = "F2 - Load Config Data"
                stsDetail.Text = ""
                bAllowFormUpdate = False
            End If
        Catch eException As Exception
            MessageBox.Show(eException.Message, Me.Text)
        End Try
    End Sub

    ''' <summary>
    ''' Enables every settings control and Begin Archive once the dataset matches the database, and
    ''' sets the status bar to the ready state.
    ''' </summary>
    Private Sub SetReadyForArchive()
        ' Row 0 of the server table holds the stored server name. When the typed name differs, the
        ' stored one is written back to the box.
        If Me.tbxSQLServer.Text <> dsArchUtilConfig1.ArchUtilSrvConfig.Item(0)("SQLServerName") Then
            ' Setting the text fires TextChanged. With the flag set, SetConfigDataInvalid leaves
            ' the loaded data alone.
            bAllowFormUpdate = True
            Me.tbxSQLServer.Text = dsArchUtilConfig1.ArchUtilSrvConfig.Item(0)("SQLServerName")
            bAllowFormUpdate = False
        End If
        mnuLoadConfig.Enabled = True
        mnuSaveConfig.Enabled = False
        mnuArchive.Enabled = True
        mnuArchive.DefaultItem = True
        mnuCancelArchive.Enabled = False
        tbxSQLServer.Enabled = True
        ' Login and password are editable only for SQL authentication.
        If ckbxUseTrusted.Checked = True Then
            tbxSQLLoginName.Enabled = False
            tbxSQLPassword.Enabled = False
        Else
            tbxSQLLoginName.Enabled = True
            tbxSQLPassword.Enabled = True
        End If

        btnGetVSSShare.Enabled = True
        tbxVSSShare.Enabled = True
        cmbxVSSShare.Enabled = True
        btnGetVSSRoot.Enabled = True
        tbxVSSRoot.Enabled = True
        btnGetWorkFolder.Enabled = True
        tbxLocalWorkFolder.Enabled = True
        tbxVSSUserName.Enabled = True
        tbxVSSPassword.Enabled = True
        tbxLicensedCompany.Enabled = True
        tbxLicensedUser.Enabled = True
        tbxLicenseCode.Enabled = True
        grdDBConfig.Enabled = True
        grdSrvConfig.Enabled = True
        stsActionComplete.Text = "Ready for Archive"
        stsAction.Text = "F1 - Help"
        stsLevel.Text = "F2 - Load Config Data"
        stsDetail.Text = "F4 - Begin Archive"
        ' Repaints both grids so that newly enabled or loaded values show at once.
        grdSrvConfig.Update()
        grdDBConfig.Update()
    End Sub

    ''' <summary>
    ''' Locks every input except Cancel Archive while a run is in progress. It also clears the
    ''' default menu items, so no menu action other than Cancel is offered.
    ''' </summary>
    Private Sub SetArchiveInProgress()
        mnuLoadConfig.Enabled = False
        mnuSaveConfig.Enabled = False
        mnuArchive.Enabled = False
        mnuLoadConfig.DefaultItem = False
        mnuSaveConfig.DefaultItem = False
        mnuArchive.DefaultItem = False

        mnuCancelArchive.Enabled = True
        tbxSQLServer.Enabled = False
        tbxSQLLoginName.Enabled = False
        tbxSQLPassword.Enabled = False
        btnGetVSSShare.Enabled = False
        tbxVSSShare.Enabled = False
        cmbxVSSShare.Enabled = False
        btnGetVSSRoot.Enabled = False
        tbxVSSRoot.Enabled = False
        btnGetWorkFolder.Enabled = False
        tbxLocalWorkFolder.Enabled = False
        tbxVSSUserName.Enabled = False
        tbxVSSPassword.Enabled = False
        tbxLicensedCompany.Enabled = False
        tbxLicensedUser.Enabled = False
        tbxLicenseCode.Enabled = False
        grdDBConfig.Enabled = False
        grdSrvConfig.Enabled = False
        stsActionComplete.Text = "Archive In Progress..."
        stsAction.Text = "Ctrl-C to Cancel"
        stsLevel.Text = ""
        stsDetail.Text = ""

    End Sub

    ''' <summary>
    ''' Repaints the active form before the blocking load, then reloads.
    ''' </summary>
    Private Sub mnuLoadConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuLoadConfig.Click
        System.Windows.Forms.Form.ActiveForm.Refresh()
        LoadCfg()
        ' Puts the loaded share into the drop-down list if it is not there yet, so it can be
        ' picked again later.
        If Not cmbxVSSShare.Items.Contains(tbxVSSShare.Text) Then
            cmbxVSSShare.Items.Add(tbxVSSShare.Text)
        End If
    End Sub

    ''' <summary>
    ''' Copies every field and checkbox into the dataset, checks the working folder and the
    ''' SourceSafe settings, and saves only if those checks pass. If a check fails, the edits stay
    ''' pending in the dataset.
    ''' </summary>
    Private Sub mnuSaveConfig_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuSaveConfig.Click
        Dim vssDatabase As New SourceSafeTypeLib.VSSDatabase
        Dim vssItem As SourceSafeTypeLib.VSSItem
        Dim iDBItems As Int32
        'Save form values to DataSet and Update Database
        System.Windows.Forms.Form.ActiveForm.Refresh()
        'Set Form Update Flag to prevent cascading updates
        bAllowFormUpdate = True

        'Put values in dataset
        dsArchUtilConfig1.ArchUtilSrvConfig.Rows(0).BeginEdit()

        'Get values from form
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).LicensedCompany = Trim(tbxLicensedCompany.Text)
        ' Row 0 is edited between BeginEdit and EndEdit, so all fields land as one row change.
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).LicensedUser = Trim(tbxLicensedUser.Text)
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).LicenseCode = Trim(tbxLicenseCode.Text)
        ' The server name is stored in upper case, and the working folder and share are normalised
        ' before they are saved.
        tbxSQLServer.Text = Trim(UCase(tbxSQLServer.Text))
        tbxSQLLoginName.Text = Trim(tbxSQLLoginName.Text)
        tbxSQLPassword.Text = Trim(tbxSQLPassword.Text)
        tbxLocalWorkFolder.Text = Trim(tbxLocalWorkFolder.Text)
        ' Mid with Len gives the last character, so a folder is stored with a trailing backslash.
        ' For example, C:\Work becomes C:\Work\, while an empty value stays empty.
        If tbxLocalWorkFolder.Text <> "" AndAlso Mid(tbxLocalWorkFolder.Text, Len(tbxLocalWorkFolder.Text), 1) <> "\" Then
            tbxLocalWorkFolder.Text = tbxLocalWorkFolder.Text + "\"
        End If
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).LocalWorkingFolder = tbxLocalWorkFolder.Text
        tbxVSSShare.Text = Trim(tbxVSSShare.Text)
        ' The share gets the same trailing backslash, except for the text None - Script Only,
        ' which marks a setup with no SourceSafe.
        If tbxVSSShare.Text <> "" AndAlso Mid(tbxVSSShare.Text, Len(tbxVSSShare.Text), 1) <> "\" And tbxVSSShare.Text <> "None - Script Only" Then
            tbxVSSShare.Text = tbxVSSShare.Text + "\"
        End If
        If Not cmbxVSSShare.Items.Contains(tbxVSSShare.Text) Then
            cmbxVSSShare.Items.Add(tbxVSSShare.Text)
        End If
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).VSSShare = tbxVSSShare.Text
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).VSSRootProject = Trim(tbxVSSRoot.Text)
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).VSSUserName = Trim(tbxVSSUserName.Text)
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).VSSPassword = Trim(tbxVSSPassword.Text)

        ' Checkbox values are read from grid row 0 by column position, so each index must match
        ' the grid's column order. Logins are read from column 5 and linked servers from column 6.
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).IncludeAlerts = CBool(Me.grdSrvConfig.Item(0, 0))
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).IncludeBackupDevices = CBool(Me.grdSrvConfig.Item(0, 1))
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).IncludeLocalDTSPackages = CBool(Me.grdSrvConfig.Item(0, 2))
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).IncludeRepositoryDTSPackages = CBool(Me.grdSrvConfig.Item(0, 3))
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).IncludeJobs = CBool(Me.grdSrvConfig.Item(0, 4))
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).IncludeLinkedServers = CBool(Me.grdSrvConfig.Item(0, 6))
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).IncludeLogins = CBool(Me.grdSrvConfig.Item(0, 5))
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).IncludeOperators = CBool(Me.grdSrvConfig.Item(0, 7))
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).IncludeServerConfiguration = CBool(Me.grdSrvConfig.Item(0, 8))
        dsArchUtilConfig1.ArchUtilSrvConfig.Item(0).IncludeServerRoles = CBool(Me.grdSrvConfig.Item(0, 9))
        dsArchUtilConfig1.ArchUtilSrvConfig.Rows(0).EndEdit()
        ' Grid row i is matched to its dataset row by the database name in column 0, not by
        ' position. This keeps the mapping right even if the grid order differs from the table
        ' order.
        For iDBItems = 0 To dsArchUtilConfig1.ArchUtilDBConfig.Rows.Count - 1
            With dsArchUtilConfig1.ArchUtilDBConfig.FindByDatabaseName(Me.grdDBConfig.Item(iDBItems, 0))
                ' Only rows that hold both a Proposed version, meaning an edit is open, and an
                ' Original version, meaning the row came from the database, are rewritten from the
                ' grid.
                If .HasVersion(DataRowVersion.Proposed) And .HasVersion(DataRowVersion.Original) Then
                    .BeginEdit()
                    .IncludeDBScript = CBool(Me.grdDBConfig.Item(iDBItems, 1))
                    .IncludeDataTypes = CBool(Me.grdDBConfig.Item(iDBItems, 2))
                    .IncludeDefaults = CBool(Me.grdDBConfig.Item(iDBItems, 3))
                    .IncludeFunctions = CBool(Me.grdDBConfig.Item(iDBItems, 4))
                    .IncludeProcedures = CBool(Me.grdDBConfig.Item(iDBItems, 5))
                    .IncludeRoles = CBool(Me.grdDBConfig.Item(iDBItems, 6))
                    .IncludeRules = CBool(Me.grdDBConfig.Item(iDBItems, 7))
                    .IncludeTables = CBool(Me.grdDBConfig.Item(iDBItems, 8))
                    .IncludeTriggers = CBool(Me.grdDBConfig.Item(iDBItems, 9))
                    .IncludeUsers = CBool(Me.grdDBConfig.Item(iDBItems, 10))
                    .IncludeViews = CBool(Me.grdDBConfig.Item(iDBItems, 11))
                    .EndEdit()
                End If
            End With
        Next

        'Clear Form Update Flag to allow cascading updates again
        bAllowFormUpdate = False

        ' The working folder must already exist. The SourceSafe checks are skipped when the share
        ' is None - Script Only.
        If System.IO.Directory.Exists(tbxLocalWorkFolder.Text) Then
            If tbxVSSShare.Text = "None - Script Only" Then
                UpdateCfg()
            Else
                ' The share ends in a backslash, so appending the file name gives a full path. For
                ' example, D:\VSS\ becomes D:\VSS\SRCSAFE.INI.
                If File.Exists(tbxVSSShare.Text + "SRCSAFE.INI") Then
                    Try
                        ' Opening the database checks the SourceSafe user name and password before
                        ' they are saved.
                        vssDatabase.Open(tbxVSSShare.Text + "SRCSAFE.INI", tbxVSSUserName.Text, tbxVSSPassword.Text)
                    Catch eException As Exception
                        MessageBox.Show("Error Opening SourceSafe Database" & vbCrLf & eException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End Try
                    Try
                        ' The result is used only as a check: a root project that does not exist
                        ' throws here and stops the save.
                        vssItem = vssDatabase.VSSItem(tbxVSSRoot.Text, False)
                    Catch eException As Exception
                        MessageBox.Show("Error Opening SourceSafe Project" & vbCrLf & eException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                        Exit Sub
                    End Try
                    UpdateCfg()
                Else
                    MessageBox.Show("Invalid SourceSafe Share or Path.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                End If
            End If
        Else
            MessageBox.Show("Invalid Local Working Folder/Share.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
        End If 'local work folder

        vssDatabase = Nothing
    End Sub

    Private Sub mnuArchive_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuArchive.Click

        ' A new instance for this run. ActionChange from it updates the status bar while
        ' Archive_Main runs.
        mArchive = New CArchUtilLib.CArchive
        SetArchiveInProgress()
        Dim iExecutionMode As Short = 0
        Dim blnStatus As Boolean = True

        Try
            ' Execution mode 0 is passed along with the server and login settings that are
            ' currently on the form.
            mArchive.Archive_Main(iExecutionMode, tbxSQLServer.Text, ckbxUseTrusted.Checked, tbxSQLLoginName.Text, tbxSQLPassword.Text)
        Catch eException As Exception
            ' The log path is the working folder, then the server name, then Archive.log. For
            ' example, C:\Work\ and SRV1 give C:\Work\SRV1\Archive.log.
            MsgBox("Archive Failed." & vbCrLf & "See " & tbxLocalWorkFolder.Text & tbxSQLServer.Text & "\Archive.log for additional details" & vbCrLf & "Message :" & eException.Message & vbCrLf & eException.StackTrace, MsgBoxStyle.OkOnly, Me.Text)
            blnStatus = False
        Finally
            ' Disposed whether the archive succeeded, failed or was cancelled.
            mArchive.Dispose()
        End Try

        Me.Activate()
        ' Input is blocked while the result box is shown and the form is reset.
        Me.Enabled = False
        ' A cancel is reported even if the run also threw. After a failure without a cancel, only
        ' the failure box is shown.
        If mblnCancel Then
            MessageBox.Show(Me, "Archive Cancelled")
            mblnCancel = False
        Else
            If blnStatus Then
                MessageBox.Show(Me, "Archive Complete")
            End If
        End If
        SetReadyForArchive()
        Me.Enabled = True
        mArchive = New CArchUtilLib.CArchive
        tbxSQLServer.Focus()

    End Sub

    ''' <summary>
    ''' Only sets the flag. The archive sees it at its next ActionChange callback.
    ''' </summary>
    Private Sub mnuCancelArchive_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuCancelArchive.Click
        System.Windows.Forms.Form.ActiveForm.Refresh()
        mblnCancel = True
    End Sub

    ''' <summary>
    ''' End stops the process at once, without the normal form closing.
    ''' </summary>
    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        End
    End Sub

    ''' <summary>
    ''' Any change to the server name discards the loaded configuration, unless code set the flag
    ''' first.
    ''' </summary>
    Private Sub tbxSQLServer_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxSQLServer.TextChanged
        SetConfigDataInvalid()
    End Sub

    ''' <summary>
    ''' Switching to a trusted login blanks the login and password. Their TextChanged handlers then
    ''' call SetConfigDataDirty as well.
    ''' </summary>
    Private Sub ckbxUseTrusted_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ckbxUseTrusted.Click
        If Me.ckbxUseTrusted.Checked Then
            tbxSQLLoginName.Text = ""
            tbxSQLPassword.Text = ""
            tbxSQLLoginName.Enabled = False
            tbxSQLPassword.Enabled = False
        Else
            tbxSQLLoginName.Enabled = True
            tbxSQLPassword.Enabled = True
        End If
        SetConfigDataDirty()
    End Sub

    Private Sub tbxSQLLoginName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxSQLLoginName.TextChanged
        SetConfigDataDirty()
    End Sub

    Private Sub tbxSQLPassword_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxSQLPassword.TextChanged
        SetConfigDataDirty()
    End Sub

    Private Sub tbxVSSShare_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        SetConfigDataDirty()
    End Sub

    Private Sub tbxVSSRoot_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxVSSRoot.TextChanged
        SetConfigDataDirty()
    End Sub

    Private Sub tbxVSSPassword_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxVSSPassword.TextChanged
        SetConfigDataDirty()
    End Sub

    Private Sub tbxVSSUserName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxVSSUserName.TextChanged
        SetConfigDataDirty()
    End Sub

    Private Sub tbxLocalWorkFolder_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxLocalWorkFolder.TextChanged
        SetConfigDataDirty()
    End Sub

    Private Sub tbxLicensedCompany_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxLicensedCompany.TextChanged
        SetConfigDataDirty()
    End Sub

    Private Sub tbxLicensedUser_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxLicensedUser.TextChanged
        SetConfigDataDirty()
    End Sub

    Private Sub tbxLicenseCode_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbxLicenseCode.TextChanged
        SetConfigDataDirty()
    End Sub

    ''' <summary>
    ''' A click toggles the boolean in the current cell. On a non-boolean cell, such as a database
    ''' name, Not fails, and the exception is swallowed.
    ''' </summary>
    Private Sub grdDBConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdDBConfig.Click
        Try
            ' Any non-empty string, such as a database name, fails the boolean conversion here,
            ' and the Catch below takes it.
            Me.grdDBConfig.Item(Me.grdDBConfig.CurrentCell) = Not Me.grdDBConfig.Item(Me.grdDBConfig.CurrentCell)
            ' Under Mono the bool column's edit still holds the value from before the flip; ending
            ' that edit unsaved keeps it from being committed back.
            Me.grdDBConfig.EndEdit(DataGridTableStyle1.GridColumnStyles(Me.grdDBConfig.CurrentCell.ColumnNumber), Me.grdDBConfig.CurrentCell.RowNumber, True)
            SetConfigDataDirty()
        Catch eException As Exception
            'Catchall if clicked on something other than a checkbox
        End Try
    End Sub

    ''' <summary>
    ''' The same toggle for the server grid's single row. A click outside a checkbox cell is ignored
    ''' by the empty Catch.
    ''' </summary>
    Private Sub grdSrvConfig_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles grdSrvConfig.Click
        Try
            Me.grdSrvConfig.Item(Me.grdSrvConfig.CurrentCell) = Not Me.grdSrvConfig.Item(Me.grdSrvConfig.CurrentCell)
            Me.grdSrvConfig.EndEdit(DataGridTableSrvConfig.GridColumnStyles(Me.grdSrvConfig.CurrentCell.ColumnNumber), Me.grdSrvConfig.CurrentCell.RowNumber, True)
            SetConfigDataDirty()
        Catch eException As Exception
            'Do Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Sets the share to the folder that holds the chosen SourceSafe ini file.
    ''' </summary>
    Private Sub btnGetVSSShare_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetVSSShare.Click
        Dim sPath As String
        stsActionComplete.Text = "Opening File System Browse Dialog..."
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If OpenSRCSAFEINIDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            sPath = OpenSRCSAFEINIDialog.FileName

            ' The InStr search ignores case. For D:\VSS\SRCSAFE.INI it returns 8, so Mid keeps
            ' D:\VSS\ as the share.
            If Mid(sPath, 1, InStr(1, sPath, "srcsafe.ini", CompareMethod.Text) - 1) <> tbxVSSShare.Text Then
                Me.tbxVSSShare.Text = Mid(sPath, 1, InStr(1, sPath, "srcsafe.ini", CompareMethod.Text) - 1)
                If Not cmbxVSSShare.Items.Contains(tbxVSSShare.Text) Then
                    cmbxVSSShare.Items.Add(tbxVSSShare.Text)
                End If
                SetConfigDataDirty()
            End If
        End If
        stsActionComplete.Text = "SourceSafe Database Selected"
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    Private Sub btnGetWorkFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetWorkFolder.Click
        stsActionComplete.Text = "Opening File System Browse Dialog..."
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If WorkFolderBrowserDialog.ShowDialog() = DialogResult.OK Then
            ' The dialog returns a path without a trailing backslash, so one is added to match the
            ' form that Save stores.
            If Me.WorkFolderBrowserDialog.SelectedPath.ToString & "\" <> Me.tbxLocalWorkFolder.Text Then
                Me.tbxLocalWorkFolder.Text = Me.WorkFolderBrowserDialog.SelectedPath.ToString & "\"
                SetConfigDataDirty()
            End If
        End If
        stsActionComplete.Text = "Working Folder Selected"
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default

    End Sub

    ''' <summary>
    ''' Checks the share and credentials by opening the database, then lets the user pick the root
    ''' project in a separate dialog.
    ''' </summary>
    Private Sub btnGetVSSRoot_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetVSSRoot.Click
        Dim vssDatabase As New SourceSafeTypeLib.VSSDatabase

        stsActionComplete.Text = "Opening SourceSafe Browse Dialog..."
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor
        If File.Exists(tbxVSSShare.Text + "SRCSAFE.INI") Then
            Try
                vssDatabase.Open(tbxVSSShare.Text + "SRCSAFE.INI", tbxVSSUserName.Text, tbxVSSPassword.Text)
            Catch eException As Exception
                MessageBox.Show("Error Opening SourceSafe Database" & vbCrLf & eException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End Try
            Try 'Browse for SourceSafe Project
                ' The dialog is handed the share and credentials through the shared fields. They
                ' must be set before ShowDialog.
                sShare = tbxVSSShare.Text
                sUserName = tbxVSSUserName.Text
                sPassword = tbxVSSPassword.Text
                Dim frmGetVSSRoot As New frmGetVSSRoot
                frmGetVSSRoot.ShowDialog(Me)

                ' The field changes, and the data is marked dirty, only if a different project was
                ' picked.
                If frmGetVSSRoot.sSelectedProject <> tbxVSSRoot.Text Then
                    tbxVSSRoot.Text = frmGetVSSRoot.sSelectedProject
                    SetConfigDataDirty()
                End If
                frmGetVSSRoot.Dispose()
            Catch eException As Exception
                MessageBox.Show("Error Selecting Root Project" & vbCrLf & eException.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        Else
            MessageBox.Show("Invalid SourceSafe Share or Path.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End If  'File.Exists

        stsActionComplete.Text = "Root Project Selected"
        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.Default
    End Sub

    Private Sub mnuHelp_Click(sender As Object, e As EventArgs) Handles mnuHelp.Click

    End Sub

    ''' <summary>
    ''' Copies the chosen share into the text box. Equal text counts as no change, so nothing is
    ''' marked dirty.
    ''' </summary>
    Private Sub cmbxVSSShare_SelectedValueChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmbxVSSShare.SelectedValueChanged
        If Me.tbxVSSShare.Text <> Me.cmbxVSSShare.SelectedItem Then
            Me.tbxVSSShare.Text = Me.cmbxVSSShare.SelectedItem
            SetConfigDataDirty()
        End If
    End Sub

    Private Sub mnuContents_Click(sender As Object, e As EventArgs) Handles mnuContents.Click
        ' Opens the help file named by the HelpProvider's namespace.
        System.Windows.Forms.Help.ShowHelp(Me, HelpProvider1.HelpNamespace)
    End Sub

    ''' <summary>
    ''' Fetches the latest-version page and compares its text with this build's ProductVersion.
    ''' </summary>
    Private Sub mnuCheckUpdates_Click(sender As Object, e As EventArgs) Handles mnuCheckUpdates.Click
        Dim myWebRequest As WebRequest
        Dim myWebResponse As WebResponse = Nothing
        Dim strVersion As String
        Dim charBuffer() As Char
        Dim myResponseStream As Stream
        Dim enc As Encoding
        Dim readStream As StreamReader
        Dim charsRead As Integer
        Try
            myWebRequest = WebRequest.Create("http://updates.example/latest.htm")
            myWebResponse = myWebRequest.GetResponse()
            myResponseStream = myWebResponse.GetResponseStream()
            enc = System.Text.Encoding.GetEncoding("utf-8")
            readStream = New StreamReader(myResponseStream, enc)
            ' A VB array bound of 256 gives 257 elements, but only the first 256 are filled.
            charBuffer = New Char(256) {}
            charsRead = readStream.Read(charBuffer, 0, 256)
            strVersion = New String(charBuffer, 0, charsRead)
            If strVersion = Application.ProductVersion Then
                MessageBox.Show("You are currently running version the lastest version.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show("Latest Version is " & strVersion & vbCrLf & "You are currently running version " & Application.ProductVersion & vbCrLf & "See the help file for information on obtaining the latest release.", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        Catch eException As Exception
            ' Every failure, network or otherwise, shows this one message.
            MessageBox.Show("The request URI could not be found or was malformed", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        Finally
            ' The response is closed only if it was received.
            If myWebResponse IsNot Nothing Then myWebResponse.Close()
        End Try
    End Sub

    Private Sub mnuAbout_Click(sender As Object, e As EventArgs) Handles mnuAbout.Click
        ' The About box is shown modally with this form as its owner.
        Dim frmAbout As New frmAbout
        frmAbout.ShowDialog(Me)
    End Sub
End Class
