Partial Public Class frmArchWin
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents daSrvConfig As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents daDBConfig As System.Data.SqlClient.SqlDataAdapter
    Friend WithEvents grdDBConfig As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableStyle1 As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents StatusBar1 As System.Windows.Forms.StatusBar
    Friend WithEvents tbxLicensedCompany As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents DataGridBoolServerRoles As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents tbxSQLPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents tbxSQLLoginName As System.Windows.Forms.TextBox
    Friend WithEvents ckbxUseTrusted As System.Windows.Forms.CheckBox
    Friend WithEvents tbxVSSRoot As System.Windows.Forms.TextBox
    Friend WithEvents tbxVSSUserName As System.Windows.Forms.TextBox
    Friend WithEvents tbxVSSPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents DataGridBoolConfiguration As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents tbxSQLServer As System.Windows.Forms.ComboBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents tbxLicensedUser As System.Windows.Forms.TextBox
    Friend WithEvents tbxLicenseCode As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents tbxLocalWorkFolder As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents DataGridTextBoxDatabase As System.Windows.Forms.DataGridTextBoxColumn
    Friend WithEvents DataGridBoolOperators As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents DataGridBoolDB As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents DataGridBoolDataTypes As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents DataGridBoolDefaults As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents DataGridBoolFunctions As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents DataGridBoolProcedures As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents DataGridBoolRoles As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents DataGridBoolRules As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents stsDetail As System.Windows.Forms.StatusBarPanel
    Friend WithEvents DataGridBoolTables As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents DataGridBoolTriggers As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents DataGridBoolUsers As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents DataGridBoolLinkedServers As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents DataGridBoolViews As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents grdSrvConfig As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridTableSrvConfig As System.Windows.Forms.DataGridTableStyle
    Friend WithEvents DataGridBoolAlerts As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents DataGridBoolBackupDevices As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents DataGridBoolJobs As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents DataGridBoolLogins As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents mnuOptions As System.Windows.Forms.MenuItem
    Friend WithEvents mnuLoadConfig As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSaveConfig As System.Windows.Forms.MenuItem
    Friend WithEvents mnuArchive As System.Windows.Forms.MenuItem
    Friend WithEvents mnuCancelArchive As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents stsAction As System.Windows.Forms.StatusBarPanel
    Friend WithEvents stsLevel As System.Windows.Forms.StatusBarPanel
    Friend WithEvents SqlConnection1 As System.Data.SqlClient.SqlConnection
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents OpenSRCSAFEINIDialog As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnGetVSSShare As System.Windows.Forms.Button
    Friend WithEvents btnGetVSSRoot As System.Windows.Forms.Button
    Friend WithEvents WorkFolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents btnGetWorkFolder As System.Windows.Forms.Button
    Friend WithEvents dsArchUtilConfig1 As ArchWin.dsArchUtilConfig
    Friend WithEvents mnuHelp As System.Windows.Forms.MenuItem
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents lblVSSShare As System.Windows.Forms.Label
    Friend WithEvents stsActionComplete As System.Windows.Forms.StatusBarPanel
    Friend WithEvents DataGridBoolLocalPackages As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents DataGridBoolRepositoryPackages As System.Windows.Forms.DataGridBoolColumn
    Friend WithEvents SqlSelectCommand2 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand2 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlSelectCommand1 As System.Data.SqlClient.SqlCommand
    Friend WithEvents SqlUpdateCommand1 As System.Data.SqlClient.SqlCommand
    Friend WithEvents cmbxVSSShare As System.Windows.Forms.ComboBox
    Friend WithEvents tbxVSSShare As System.Windows.Forms.TextBox
    Friend WithEvents mnuCheckUpdates As System.Windows.Forms.MenuItem
    Friend WithEvents mnuContents As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(frmArchWin))
        Dim AppSettingsReader1 As System.Configuration.AppSettingsReader = New System.Configuration.AppSettingsReader()
        Me.daSrvConfig = New System.Data.SqlClient.SqlDataAdapter()
        Me.SqlSelectCommand1 = New System.Data.SqlClient.SqlCommand()
        Me.SqlConnection1 = New System.Data.SqlClient.SqlConnection()
        Me.SqlUpdateCommand1 = New System.Data.SqlClient.SqlCommand()
        Me.daDBConfig = New System.Data.SqlClient.SqlDataAdapter()
        Me.SqlSelectCommand2 = New System.Data.SqlClient.SqlCommand()
        Me.SqlUpdateCommand2 = New System.Data.SqlClient.SqlCommand()
        Me.grdDBConfig = New System.Windows.Forms.DataGrid()
        Me.dsArchUtilConfig1 = New ArchWin.dsArchUtilConfig()
        Me.DataGridTableStyle1 = New System.Windows.Forms.DataGridTableStyle()
        Me.DataGridTextBoxDatabase = New System.Windows.Forms.DataGridTextBoxColumn()
        Me.DataGridBoolDB = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolDataTypes = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolDefaults = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolFunctions = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolProcedures = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolRoles = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolRules = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolTables = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolTriggers = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolUsers = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolViews = New System.Windows.Forms.DataGridBoolColumn()
        Me.StatusBar1 = New System.Windows.Forms.StatusBar()
        Me.stsActionComplete = New System.Windows.Forms.StatusBarPanel()
        Me.stsAction = New System.Windows.Forms.StatusBarPanel()
        Me.stsLevel = New System.Windows.Forms.StatusBarPanel()
        Me.stsDetail = New System.Windows.Forms.StatusBarPanel()
        Me.tbxLicensedCompany = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.tbxSQLPassword = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.tbxSQLLoginName = New System.Windows.Forms.TextBox()
        Me.ckbxUseTrusted = New System.Windows.Forms.CheckBox()
        Me.tbxVSSRoot = New System.Windows.Forms.TextBox()
        Me.tbxVSSUserName = New System.Windows.Forms.TextBox()
        Me.tbxVSSPassword = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.lblVSSShare = New System.Windows.Forms.Label()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.tbxSQLServer = New System.Windows.Forms.ComboBox()
        Me.GroupBox5 = New System.Windows.Forms.GroupBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.tbxLicensedUser = New System.Windows.Forms.TextBox()
        Me.tbxLicenseCode = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.btnGetVSSShare = New System.Windows.Forms.Button()
        Me.tbxVSSShare = New System.Windows.Forms.TextBox()
        Me.cmbxVSSShare = New System.Windows.Forms.ComboBox()
        Me.tbxLocalWorkFolder = New System.Windows.Forms.TextBox()
        Me.GroupBox4 = New System.Windows.Forms.GroupBox()
        Me.MainMenu1 = New System.Windows.Forms.MainMenu()
        Me.mnuOptions = New System.Windows.Forms.MenuItem()
        Me.mnuLoadConfig = New System.Windows.Forms.MenuItem()
        Me.mnuSaveConfig = New System.Windows.Forms.MenuItem()
        Me.mnuArchive = New System.Windows.Forms.MenuItem()
        Me.mnuCancelArchive = New System.Windows.Forms.MenuItem()
        Me.mnuExit = New System.Windows.Forms.MenuItem()
        Me.mnuHelp = New System.Windows.Forms.MenuItem()
        Me.mnuContents = New System.Windows.Forms.MenuItem()
        Me.mnuCheckUpdates = New System.Windows.Forms.MenuItem()
        Me.mnuAbout = New System.Windows.Forms.MenuItem()
        Me.grdSrvConfig = New System.Windows.Forms.DataGrid()
        Me.DataGridTableSrvConfig = New System.Windows.Forms.DataGridTableStyle()
        Me.DataGridBoolAlerts = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolBackupDevices = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolLocalPackages = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolRepositoryPackages = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolJobs = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolLogins = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolLinkedServers = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolOperators = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolConfiguration = New System.Windows.Forms.DataGridBoolColumn()
        Me.DataGridBoolServerRoles = New System.Windows.Forms.DataGridBoolColumn()
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.OpenSRCSAFEINIDialog = New System.Windows.Forms.OpenFileDialog()
        Me.btnGetWorkFolder = New System.Windows.Forms.Button()
        Me.btnGetVSSRoot = New System.Windows.Forms.Button()
        Me.WorkFolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.grdDBConfig, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dsArchUtilConfig1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.stsActionComplete, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.stsAction, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.stsLevel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.stsDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        CType(Me.grdSrvConfig, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'daSrvConfig
        '
        Me.daSrvConfig.SelectCommand = Me.SqlSelectCommand1
        Me.daSrvConfig.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "SrvConfigSelect", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("IncludeAlerts", "IncludeAlerts"), New System.Data.Common.DataColumnMapping("IncludeBackupDevices", "IncludeBackupDevices"), New System.Data.Common.DataColumnMapping("IncludeJobs", "IncludeJobs"), New System.Data.Common.DataColumnMapping("IncludeLocalDTSPackages", "IncludeLocalDTSPackages"), New System.Data.Common.DataColumnMapping("IncludeLogins", "IncludeLogins"), New System.Data.Common.DataColumnMapping("IncludeLinkedServers", "IncludeLinkedServers"), New System.Data.Common.DataColumnMapping("IncludeOperators", "IncludeOperators"), New System.Data.Common.DataColumnMapping("IncludeRepositoryDTSPackages", "IncludeRepositoryDTSPackages"), New System.Data.Common.DataColumnMapping("IncludeServerConfiguration", "IncludeServerConfiguration"), New System.Data.Common.DataColumnMapping("IncludeServerRoles", "IncludeServerRoles"), New System.Data.Common.DataColumnMapping("VSSShare", "VSSShare"), New System.Data.Common.DataColumnMapping("VSSRootProject", "VSSRootProject"), New System.Data.Common.DataColumnMapping("VSSUserName", "VSSUserName"), New System.Data.Common.DataColumnMapping("VSSPassword", "VSSPassword"), New System.Data.Common.DataColumnMapping("LocalWorkingFolder", "LocalWorkingFolder"), New System.Data.Common.DataColumnMapping("LicensedCompany", "LicensedCompany"), New System.Data.Common.DataColumnMapping("LicensedUser", "LicensedUser"), New System.Data.Common.DataColumnMapping("LicenseCode", "LicenseCode"), New System.Data.Common.DataColumnMapping("SQLServerName", "SQLServerName")})})
        Me.daSrvConfig.UpdateCommand = Me.SqlUpdateCommand1
        '
        'SqlSelectCommand1
        '
        Me.SqlSelectCommand1.CommandText = "[SrvConfigSelect]"
        Me.SqlSelectCommand1.CommandType = System.Data.CommandType.StoredProcedure
        Me.SqlSelectCommand1.Connection = Me.SqlConnection1
        Me.SqlSelectCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(0, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.SqlSelectCommand1.UpdatedRowSource = System.Data.UpdateRowSource.None
        '
        'SqlConnection1
        '
        Me.SqlConnection1.ConnectionString = "workstation id=workstation.example;packet size=4096;integrated security=SSPI;data source=""dbhost.example\ARCHIVE"";persist security info=False;initial catalog=admin"
        '
        'SqlUpdateCommand1
        '
        Me.SqlUpdateCommand1.CommandText = "[SrvConfigUpdate]"
        Me.SqlUpdateCommand1.CommandType = System.Data.CommandType.StoredProcedure
        Me.SqlUpdateCommand1.Connection = Me.SqlConnection1
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(0, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeAlerts", System.Data.SqlDbType.VarChar, 5, "IncludeAlerts"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeBackupDevices", System.Data.SqlDbType.VarChar, 5, "IncludeBackupDevices"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeJobs", System.Data.SqlDbType.VarChar, 5, "IncludeJobs"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeLocalDTSPackages", System.Data.SqlDbType.VarChar, 5, "IncludeLocalDTSPackages"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeLogins", System.Data.SqlDbType.VarChar, 5, "IncludeLogins"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeLinkedServers", System.Data.SqlDbType.VarChar, 5, "IncludeLinkedServers"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeOperators", System.Data.SqlDbType.VarChar, 5, "IncludeOperators"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeRepositoryDTSPackages", System.Data.SqlDbType.VarChar, 5, "IncludeRepositoryDTSPackages"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeServerConfiguration", System.Data.SqlDbType.VarChar, 5, "IncludeServerConfiguration"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeServerRoles", System.Data.SqlDbType.VarChar, 5, "IncludeServerRoles"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@VSSShare", System.Data.SqlDbType.NVarChar, 255, "VSSShare"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@VSSRootProject", System.Data.SqlDbType.NVarChar, 255, "VSSRootProject"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@VSSUserName", System.Data.SqlDbType.NVarChar, 128, "VSSUserName"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@VSSPassword", System.Data.SqlDbType.NVarChar, 128, "VSSPassword"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@LocalWorkingFolder", System.Data.SqlDbType.NVarChar, 128, "LocalWorkingFolder"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@LicensedCompany", System.Data.SqlDbType.NVarChar, 128, "LicensedCompany"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@LicensedUser", System.Data.SqlDbType.NVarChar, 128, "LicensedUser"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@LicenseCode", System.Data.SqlDbType.NVarChar, 128, "LicenseCode"))
        Me.SqlUpdateCommand1.Parameters.Add(New System.Data.SqlClient.SqlParameter("@SQLServerName", System.Data.SqlDbType.NVarChar, 50, "SQLServerName"))
        Me.SqlUpdateCommand1.UpdatedRowSource = System.Data.UpdateRowSource.None
        '
        'daDBConfig
        '
        Me.daDBConfig.SelectCommand = Me.SqlSelectCommand2
        Me.daDBConfig.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "DBConfigSelect", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("DatabaseName", "DatabaseName"), New System.Data.Common.DataColumnMapping("IncludeDBScript", "IncludeDBScript"), New System.Data.Common.DataColumnMapping("IncludeDataTypes", "IncludeDataTypes"), New System.Data.Common.DataColumnMapping("IncludeDefaults", "IncludeDefaults"), New System.Data.Common.DataColumnMapping("IncludeFunctions", "IncludeFunctions"), New System.Data.Common.DataColumnMapping("IncludeProcedures", "IncludeProcedures"), New System.Data.Common.DataColumnMapping("IncludeRoles", "IncludeRoles"), New System.Data.Common.DataColumnMapping("IncludeRules", "IncludeRules"), New System.Data.Common.DataColumnMapping("IncludeTables", "IncludeTables"), New System.Data.Common.DataColumnMapping("IncludeTriggers", "IncludeTriggers"), New System.Data.Common.DataColumnMapping("IncludeUsers", "IncludeUsers"), New System.Data.Common.DataColumnMapping("IncludeViews", "IncludeViews")})})
        Me.daDBConfig.UpdateCommand = Me.SqlUpdateCommand2
        '
        'SqlSelectCommand2
        '
        Me.SqlSelectCommand2.CommandText = "[DBConfigSelect]"
        Me.SqlSelectCommand2.CommandType = System.Data.CommandType.StoredProcedure
        Me.SqlSelectCommand2.Connection = Me.SqlConnection1
        Me.SqlSelectCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(0, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        '
        'SqlUpdateCommand2
        '
        Me.SqlUpdateCommand2.CommandText = "[DbConfigUpdate]"
        Me.SqlUpdateCommand2.CommandType = System.Data.CommandType.StoredProcedure
        Me.SqlUpdateCommand2.Connection = Me.SqlConnection1
        Me.SqlUpdateCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@RETURN_VALUE", System.Data.SqlDbType.Int, 4, System.Data.ParameterDirection.ReturnValue, False, CType(0, Byte), CType(0, Byte), "", System.Data.DataRowVersion.Current, Nothing))
        Me.SqlUpdateCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@DatabaseName", System.Data.SqlDbType.NVarChar, 50, "DatabaseName"))
        Me.SqlUpdateCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeDBScript", System.Data.SqlDbType.VarChar, 5, "IncludeDBScript"))
        Me.SqlUpdateCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeDataTypes", System.Data.SqlDbType.VarChar, 5, "IncludeDataTypes"))
        Me.SqlUpdateCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeDefaults", System.Data.SqlDbType.VarChar, 5, "IncludeDefaults"))
        Me.SqlUpdateCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeFunctions", System.Data.SqlDbType.VarChar, 5, "IncludeFunctions"))
        Me.SqlUpdateCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeProcedures", System.Data.SqlDbType.VarChar, 5, "IncludeProcedures"))
        Me.SqlUpdateCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeRoles", System.Data.SqlDbType.VarChar, 5, "IncludeRoles"))
        Me.SqlUpdateCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeRules", System.Data.SqlDbType.VarChar, 5, "IncludeRules"))
        Me.SqlUpdateCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeTables", System.Data.SqlDbType.VarChar, 5, "IncludeTables"))
        Me.SqlUpdateCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeTriggers", System.Data.SqlDbType.VarChar, 5, "IncludeTriggers"))
        Me.SqlUpdateCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeUsers", System.Data.SqlDbType.VarChar, 5, "IncludeUsers"))
        Me.SqlUpdateCommand2.Parameters.Add(New System.Data.SqlClient.SqlParameter("@IncludeViews", System.Data.SqlDbType.VarChar, 5, "IncludeViews"))
        '
        'grdDBConfig
        '
        Me.grdDBConfig.AllowNavigation = False
        Me.grdDBConfig.AlternatingBackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.grdDBConfig.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdDBConfig.BackgroundColor = System.Drawing.SystemColors.Desktop
        Me.grdDBConfig.CaptionText = "Database Scripts to be Archived"
        Me.grdDBConfig.DataMember = "ArchUtilDBConfig"
        Me.grdDBConfig.DataSource = Me.dsArchUtilConfig1
        Me.grdDBConfig.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.grdDBConfig.Location = New System.Drawing.Point(8, 304)
        Me.grdDBConfig.Name = "grdDBConfig"
        Me.grdDBConfig.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.grdDBConfig.RowHeaderWidth = 15
        Me.grdDBConfig.Size = New System.Drawing.Size(648, 144)
        Me.grdDBConfig.TabIndex = 35
        Me.grdDBConfig.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableStyle1})
        '
        'dsArchUtilConfig1
        '
        Me.dsArchUtilConfig1.DataSetName = "dsArchUtilConfig"
        Me.dsArchUtilConfig1.EnforceConstraints = False
        Me.dsArchUtilConfig1.Locale = New System.Globalization.CultureInfo("en-US")
        '
        'DataGridTableStyle1
        '
        Me.DataGridTableStyle1.DataGrid = Me.grdDBConfig
        Me.DataGridTableStyle1.GridColumnStyles.AddRange(New System.Windows.Forms.DataGridColumnStyle() {Me.DataGridTextBoxDatabase, Me.DataGridBoolDB, Me.DataGridBoolDataTypes, Me.DataGridBoolDefaults, Me.DataGridBoolFunctions, Me.DataGridBoolProcedures, Me.DataGridBoolRoles, Me.DataGridBoolRules, Me.DataGridBoolTables, Me.DataGridBoolTriggers, Me.DataGridBoolUsers, Me.DataGridBoolViews})
        Me.DataGridTableStyle1.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableStyle1.MappingName = "ArchUtilDBConfig"
        Me.DataGridTableStyle1.RowHeadersVisible = False
        Me.DataGridTableStyle1.RowHeaderWidth = 15
        '
        'DataGridTextBoxDatabase
        '
        Me.DataGridTextBoxDatabase.Format = ""
        Me.DataGridTextBoxDatabase.FormatInfo = Nothing
        Me.DataGridTextBoxDatabase.HeaderText = "Database"
        Me.DataGridTextBoxDatabase.MappingName = "DatabaseName"
        Me.DataGridTextBoxDatabase.ReadOnly = True
        Me.DataGridTextBoxDatabase.Width = 86
        '
        'DataGridBoolDB
        '
        Me.DataGridBoolDB.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolDB.AllowNull = False
        Me.DataGridBoolDB.FalseValue = False
        Me.DataGridBoolDB.HeaderText = "Create DB"
        Me.DataGridBoolDB.MappingName = "IncludeDBScript"
        Me.DataGridBoolDB.NullValue = CType(resources.GetObject("DataGridBoolDB.NullValue"), Object)
        Me.DataGridBoolDB.TrueValue = True
        Me.DataGridBoolDB.Width = 60
        '
        'DataGridBoolDataTypes
        '
        Me.DataGridBoolDataTypes.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolDataTypes.AllowNull = False
        Me.DataGridBoolDataTypes.FalseValue = False
        Me.DataGridBoolDataTypes.HeaderText = "Data Types"
        Me.DataGridBoolDataTypes.MappingName = "IncludeDataTypes"
        Me.DataGridBoolDataTypes.NullValue = CType(resources.GetObject("DataGridBoolDataTypes.NullValue"), Object)
        Me.DataGridBoolDataTypes.TrueValue = True
        Me.DataGridBoolDataTypes.Width = 65
        '
        'DataGridBoolDefaults
        '
        Me.DataGridBoolDefaults.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolDefaults.AllowNull = False
        Me.DataGridBoolDefaults.FalseValue = False
        Me.DataGridBoolDefaults.HeaderText = "Defaults"
        Me.DataGridBoolDefaults.MappingName = "IncludeDefaults"
        Me.DataGridBoolDefaults.NullValue = CType(resources.GetObject("DataGridBoolDefaults.NullValue"), Object)
        Me.DataGridBoolDefaults.TrueValue = True
        Me.DataGridBoolDefaults.Width = 48
        '
        'DataGridBoolFunctions
        '
        Me.DataGridBoolFunctions.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolFunctions.AllowNull = False
        Me.DataGridBoolFunctions.FalseValue = False
        Me.DataGridBoolFunctions.HeaderText = "Functions"
        Me.DataGridBoolFunctions.MappingName = "IncludeFunctions"
        Me.DataGridBoolFunctions.NullValue = CType(resources.GetObject("DataGridBoolFunctions.NullValue"), Object)
        Me.DataGridBoolFunctions.TrueValue = True
        Me.DataGridBoolFunctions.Width = 55
        '
        'DataGridBoolProcedures
        '
        Me.DataGridBoolProcedures.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolProcedures.AllowNull = False
        Me.DataGridBoolProcedures.FalseValue = False
        Me.DataGridBoolProcedures.HeaderText = "Procedures"
        Me.DataGridBoolProcedures.MappingName = "IncludeProcedures"
        Me.DataGridBoolProcedures.NullValue = CType(resources.GetObject("DataGridBoolProcedures.NullValue"), Object)
        Me.DataGridBoolProcedures.TrueValue = True
        Me.DataGridBoolProcedures.Width = 65
        '
        'DataGridBoolRoles
        '
        Me.DataGridBoolRoles.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolRoles.AllowNull = False
        Me.DataGridBoolRoles.FalseValue = False
        Me.DataGridBoolRoles.HeaderText = "Roles"
        Me.DataGridBoolRoles.MappingName = "IncludeRoles"
        Me.DataGridBoolRoles.NullValue = CType(resources.GetObject("DataGridBoolRoles.NullValue"), Object)
        Me.DataGridBoolRoles.TrueValue = True
        Me.DataGridBoolRoles.Width = 38
        '
        'DataGridBoolRules
        '
        Me.DataGridBoolRules.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolRules.AllowNull = False
        Me.DataGridBoolRules.FalseValue = False
        Me.DataGridBoolRules.HeaderText = "Rules"
        Me.DataGridBoolRules.MappingName = "IncludeRules"
        Me.DataGridBoolRules.NullValue = CType(resources.GetObject("DataGridBoolRules.NullValue"), Object)
        Me.DataGridBoolRules.TrueValue = True
        Me.DataGridBoolRules.Width = 38
        '
        'DataGridBoolTables
        '
        Me.DataGridBoolTables.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolTables.AllowNull = False
        Me.DataGridBoolTables.FalseValue = False
        Me.DataGridBoolTables.HeaderText = "Tables"
        Me.DataGridBoolTables.MappingName = "IncludeTables"
        Me.DataGridBoolTables.NullValue = CType(resources.GetObject("DataGridBoolTables.NullValue"), Object)
        Me.DataGridBoolTables.TrueValue = True
        Me.DataGridBoolTables.Width = 40
        '
        'DataGridBoolTriggers
        '
        Me.DataGridBoolTriggers.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolTriggers.AllowNull = False
        Me.DataGridBoolTriggers.FalseValue = False
        Me.DataGridBoolTriggers.HeaderText = "Triggers"
        Me.DataGridBoolTriggers.MappingName = "IncludeTriggers"
        Me.DataGridBoolTriggers.NullValue = CType(resources.GetObject("DataGridBoolTriggers.NullValue"), Object)
        Me.DataGridBoolTriggers.TrueValue = True
        Me.DataGridBoolTriggers.Width = 50
        '
        'DataGridBoolUsers
        '
        Me.DataGridBoolUsers.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolUsers.AllowNull = False
        Me.DataGridBoolUsers.FalseValue = False
        Me.DataGridBoolUsers.HeaderText = "Users"
        Me.DataGridBoolUsers.MappingName = "IncludeUsers"
        Me.DataGridBoolUsers.NullValue = CType(resources.GetObject("DataGridBoolUsers.NullValue"), Object)
        Me.DataGridBoolUsers.TrueValue = True
        Me.DataGridBoolUsers.Width = 38
        '
        'DataGridBoolViews
        '
        Me.DataGridBoolViews.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolViews.AllowNull = False
        Me.DataGridBoolViews.FalseValue = False
        Me.DataGridBoolViews.HeaderText = "Views"
        Me.DataGridBoolViews.MappingName = "IncludeViews"
        Me.DataGridBoolViews.NullValue = CType(resources.GetObject("DataGridBoolViews.NullValue"), Object)
        Me.DataGridBoolViews.TrueValue = True
        Me.DataGridBoolViews.Width = 38
        '
        'StatusBar1
        '
        Me.StatusBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.StatusBar1.Dock = System.Windows.Forms.DockStyle.None
        Me.StatusBar1.Location = New System.Drawing.Point(0, 449)
        Me.StatusBar1.Name = "StatusBar1"
        Me.StatusBar1.Panels.AddRange(New System.Windows.Forms.StatusBarPanel() {Me.stsActionComplete, Me.stsAction, Me.stsLevel, Me.stsDetail})
        Me.StatusBar1.ShowPanels = True
        Me.StatusBar1.Size = New System.Drawing.Size(664, 16)
        Me.StatusBar1.TabIndex = 1
        '
        'stsActionComplete
        '
        Me.stsActionComplete.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.stsActionComplete.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
        Me.stsActionComplete.Width = 10
        '
        'stsAction
        '
        Me.stsAction.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.stsAction.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
        Me.stsAction.Width = 10
        '
        'stsLevel
        '
        Me.stsLevel.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.stsLevel.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.stsLevel.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
        Me.stsLevel.Width = 10
        '
        'stsDetail
        '
        Me.stsDetail.Alignment = System.Windows.Forms.HorizontalAlignment.Right
        Me.stsDetail.AutoSize = System.Windows.Forms.StatusBarPanelAutoSize.Contents
        Me.stsDetail.BorderStyle = System.Windows.Forms.StatusBarPanelBorderStyle.None
        Me.stsDetail.Width = 10
        '
        'tbxLicensedCompany
        '
        Me.tbxLicensedCompany.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.dsArchUtilConfig1, "ArchUtilSrvConfig.LicensedCompany"))
        Me.tbxLicensedCompany.Location = New System.Drawing.Point(16, 208)
        Me.tbxLicensedCompany.MaxLength = 256
        Me.tbxLicensedCompany.Name = "tbxLicensedCompany"
        Me.tbxLicensedCompany.Size = New System.Drawing.Size(240, 20)
        Me.tbxLicensedCompany.TabIndex = 100
        Me.tbxLicensedCompany.Text = ""
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(24, 120)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(100, 16)
        Me.Label7.TabIndex = 52
        Me.Label7.Text = "Password"
        '
        'tbxSQLPassword
        '
        Me.tbxSQLPassword.Enabled = False
        Me.tbxSQLPassword.Location = New System.Drawing.Point(24, 136)
        Me.tbxSQLPassword.MaxLength = 128
        Me.tbxSQLPassword.Name = "tbxSQLPassword"
        Me.tbxSQLPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbxSQLPassword.Size = New System.Drawing.Size(200, 20)
        Me.tbxSQLPassword.TabIndex = 3
        Me.tbxSQLPassword.TabStop = False
        Me.tbxSQLPassword.Text = CType(AppSettingsReader1.GetValue("tbxSQLPassword.Text", GetType(System.String)), String)
        Me.tbxSQLPassword.Visible = CType(AppSettingsReader1.GetValue("tbxSQLPassword.Visible", GetType(System.Boolean)), Boolean)
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(24, 80)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(100, 16)
        Me.Label6.TabIndex = 50
        Me.Label6.Text = "Login"
        '
        'tbxSQLLoginName
        '
        Me.tbxSQLLoginName.Enabled = False
        Me.tbxSQLLoginName.Location = New System.Drawing.Point(24, 96)
        Me.tbxSQLLoginName.MaxLength = 128
        Me.tbxSQLLoginName.Name = "tbxSQLLoginName"
        Me.tbxSQLLoginName.Size = New System.Drawing.Size(200, 20)
        Me.tbxSQLLoginName.TabIndex = 2
        Me.tbxSQLLoginName.TabStop = False
        Me.tbxSQLLoginName.Text = CType(AppSettingsReader1.GetValue("tbxSQLLoginName.Text", GetType(System.String)), String)
        Me.tbxSQLLoginName.Visible = CType(AppSettingsReader1.GetValue("tbxSQLLoginName.Visible", GetType(System.Boolean)), Boolean)
        '
        'ckbxUseTrusted
        '
        Me.ckbxUseTrusted.CheckState = System.Windows.Forms.CheckState.Checked
        Me.ckbxUseTrusted.Checked = CType(AppSettingsReader1.GetValue("ckbxUseTrusted.Checked", GetType(System.Boolean)), Boolean)
        Me.ckbxUseTrusted.Location = New System.Drawing.Point(24, 56)
        Me.ckbxUseTrusted.Name = "ckbxUseTrusted"
        Me.ckbxUseTrusted.Size = New System.Drawing.Size(128, 16)
        Me.ckbxUseTrusted.TabIndex = 1
        Me.ckbxUseTrusted.TabStop = False
        Me.ckbxUseTrusted.Text = "Trusted Connection"
        '
        'tbxVSSRoot
        '
        Me.tbxVSSRoot.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.dsArchUtilConfig1, "ArchUtilSrvConfig.VSSRootProject"))
        Me.tbxVSSRoot.Location = New System.Drawing.Point(264, 80)
        Me.tbxVSSRoot.MaxLength = 510
        Me.tbxVSSRoot.Name = "tbxVSSRoot"
        Me.tbxVSSRoot.Size = New System.Drawing.Size(226, 20)
        Me.tbxVSSRoot.TabIndex = 8
        Me.tbxVSSRoot.Text = CType(AppSettingsReader1.GetValue("tbxVSSRoot.Text", GetType(System.String)), String)
        '
        'tbxVSSUserName
        '
        Me.tbxVSSUserName.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.dsArchUtilConfig1, "ArchUtilSrvConfig.VSSUserName"))
        Me.tbxVSSUserName.Location = New System.Drawing.Point(496, 40)
        Me.tbxVSSUserName.MaxLength = 256
        Me.tbxVSSUserName.Name = "tbxVSSUserName"
        Me.tbxVSSUserName.Size = New System.Drawing.Size(152, 20)
        Me.tbxVSSUserName.TabIndex = 6
        Me.tbxVSSUserName.Text = CType(AppSettingsReader1.GetValue("tbxVSSUserName.Text", GetType(System.String)), String)
        '
        'tbxVSSPassword
        '
        Me.tbxVSSPassword.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.dsArchUtilConfig1, "ArchUtilSrvConfig.VSSPassword"))
        Me.tbxVSSPassword.Location = New System.Drawing.Point(496, 80)
        Me.tbxVSSPassword.MaxLength = 256
        Me.tbxVSSPassword.Name = "tbxVSSPassword"
        Me.tbxVSSPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.tbxVSSPassword.Size = New System.Drawing.Size(152, 20)
        Me.tbxVSSPassword.TabIndex = 7
        Me.tbxVSSPassword.Text = CType(AppSettingsReader1.GetValue("tbxVSSPassword.Text", GetType(System.String)), String)
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(496, 64)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(56, 16)
        Me.Label5.TabIndex = 47
        Me.Label5.Text = "Password"
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(496, 24)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(72, 23)
        Me.Label4.TabIndex = 45
        Me.Label4.Text = "User Name"
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(8, 56)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(96, 16)
        Me.Label3.TabIndex = 43
        Me.Label3.Text = "Root Project"
        '
        'lblVSSShare
        '
        Me.lblVSSShare.Location = New System.Drawing.Point(8, 16)
        Me.lblVSSShare.Name = "lblVSSShare"
        Me.lblVSSShare.Size = New System.Drawing.Size(80, 23)
        Me.lblVSSShare.TabIndex = 41
        Me.lblVSSShare.Text = "Share or Path"
        '
        'GroupBox2
        '
        Me.GroupBox2.Location = New System.Drawing.Point(16, 72)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(216, 88)
        Me.GroupBox2.TabIndex = 54
        Me.GroupBox2.TabStop = False
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.tbxSQLServer)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(232, 160)
        Me.GroupBox1.TabIndex = 53
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "SQL Server Connection"
        '
        'tbxSQLServer
        '
        Me.tbxSQLServer.Location = New System.Drawing.Point(8, 24)
        Me.tbxSQLServer.Name = "tbxSQLServer"
        Me.tbxSQLServer.Size = New System.Drawing.Size(216, 21)
        Me.tbxSQLServer.TabIndex = 0
        '
        'GroupBox5
        '
        Me.GroupBox5.Controls.Add(Me.Label1)
        Me.GroupBox5.Controls.Add(Me.Label8)
        Me.GroupBox5.Controls.Add(Me.tbxLicensedUser)
        Me.GroupBox5.Controls.Add(Me.tbxLicenseCode)
        Me.GroupBox5.Controls.Add(Me.Label9)
        Me.GroupBox5.Location = New System.Drawing.Point(8, 176)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(648, 64)
        Me.GroupBox5.TabIndex = 101
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "License Information"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(8, 16)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(112, 16)
        Me.Label1.TabIndex = 26
        Me.Label1.Text = "Registered Company"
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(256, 16)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(88, 16)
        Me.Label8.TabIndex = 28
        Me.Label8.Text = "Primary User"
        '
        'tbxLicensedUser
        '
        Me.tbxLicensedUser.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.dsArchUtilConfig1, "ArchUtilSrvConfig.LicensedUser"))
        Me.tbxLicensedUser.Location = New System.Drawing.Point(256, 32)
        Me.tbxLicensedUser.MaxLength = 256
        Me.tbxLicensedUser.Name = "tbxLicensedUser"
        Me.tbxLicensedUser.Size = New System.Drawing.Size(192, 20)
        Me.tbxLicensedUser.TabIndex = 59
        Me.tbxLicensedUser.Text = ""
        '
        'tbxLicenseCode
        '
        Me.tbxLicenseCode.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.dsArchUtilConfig1, "ArchUtilSrvConfig.LicenseCode"))
        Me.tbxLicenseCode.Location = New System.Drawing.Point(456, 32)
        Me.tbxLicenseCode.MaxLength = 256
        Me.tbxLicenseCode.Name = "tbxLicenseCode"
        Me.tbxLicenseCode.Size = New System.Drawing.Size(184, 20)
        Me.tbxLicenseCode.TabIndex = 102
        Me.tbxLicenseCode.Text = ""
        '
        'Label9
        '
        Me.Label9.Location = New System.Drawing.Point(456, 16)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(96, 16)
        Me.Label9.TabIndex = 30
        Me.Label9.Text = "License Code"
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.btnGetVSSShare)
        Me.GroupBox3.Controls.Add(Me.tbxVSSShare)
        Me.GroupBox3.Controls.Add(Me.cmbxVSSShare)
        Me.GroupBox3.Controls.Add(Me.lblVSSShare)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.GroupBox3.Location = New System.Drawing.Point(256, 8)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(400, 104)
        Me.GroupBox3.TabIndex = 55
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "SourceSafe Connection"
        '
        'btnGetVSSShare
        '
        Me.btnGetVSSShare.BackColor = System.Drawing.SystemColors.Control
        Me.btnGetVSSShare.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGetVSSShare.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGetVSSShare.Location = New System.Drawing.Point(198, 34)
        Me.btnGetVSSShare.Name = "btnGetVSSShare"
        Me.btnGetVSSShare.Size = New System.Drawing.Size(17, 17)
        Me.btnGetVSSShare.TabIndex = 60
        Me.btnGetVSSShare.Text = ">"
        '
        'tbxVSSShare
        '
        Me.tbxVSSShare.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.dsArchUtilConfig1, "ArchUtilSrvConfig.VSSShare"))
        Me.tbxVSSShare.Location = New System.Drawing.Point(8, 32)
        Me.tbxVSSShare.Name = "tbxVSSShare"
        Me.tbxVSSShare.Size = New System.Drawing.Size(208, 20)
        Me.tbxVSSShare.TabIndex = 4
        Me.tbxVSSShare.Text = ""
        '
        'cmbxVSSShare
        '
        Me.cmbxVSSShare.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.cmbxVSSShare.Items.AddRange(New Object() {"", "None - Script Only"})
        Me.cmbxVSSShare.Location = New System.Drawing.Point(8, 32)
        Me.cmbxVSSShare.MaxDropDownItems = 4
        Me.cmbxVSSShare.Name = "cmbxVSSShare"
        Me.cmbxVSSShare.Size = New System.Drawing.Size(226, 21)
        Me.cmbxVSSShare.TabIndex = 5
        '
        'tbxLocalWorkFolder
        '
        Me.tbxLocalWorkFolder.DataBindings.Add(New System.Windows.Forms.Binding("Text", Me.dsArchUtilConfig1, "ArchUtilSrvConfig.LocalWorkingFolder"))
        Me.tbxLocalWorkFolder.Location = New System.Drawing.Point(264, 136)
        Me.tbxLocalWorkFolder.MaxLength = 256
        Me.tbxLocalWorkFolder.Name = "tbxLocalWorkFolder"
        Me.tbxLocalWorkFolder.Size = New System.Drawing.Size(384, 20)
        Me.tbxLocalWorkFolder.TabIndex = 9
        Me.tbxLocalWorkFolder.Text = CType(AppSettingsReader1.GetValue("tbxLocalWorkFolder.Text", GetType(System.String)), String)
        '
        'GroupBox4
        '
        Me.GroupBox4.Location = New System.Drawing.Point(256, 120)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(400, 48)
        Me.GroupBox4.TabIndex = 57
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Local Work Folder"
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuOptions, Me.mnuHelp})
        '
        'mnuOptions
        '
        Me.mnuOptions.Index = 0
        Me.mnuOptions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuLoadConfig, Me.mnuSaveConfig, Me.mnuArchive, Me.mnuCancelArchive, Me.mnuExit})
        Me.mnuOptions.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.mnuOptions.Text = "&Options"
        '
        'mnuLoadConfig
        '
        Me.mnuLoadConfig.DefaultItem = True
        Me.mnuLoadConfig.Index = 0
        Me.mnuLoadConfig.Shortcut = System.Windows.Forms.Shortcut.F2
        Me.mnuLoadConfig.Text = "&Load Configuration"
        '
        'mnuSaveConfig
        '
        Me.mnuSaveConfig.Index = 1
        Me.mnuSaveConfig.Shortcut = System.Windows.Forms.Shortcut.F3
        Me.mnuSaveConfig.Text = "&Save Configuration Changes"
        '
        'mnuArchive
        '
        Me.mnuArchive.Index = 2
        Me.mnuArchive.Shortcut = System.Windows.Forms.Shortcut.F4
        Me.mnuArchive.Text = "&Begin Archive"
        '
        'mnuCancelArchive
        '
        Me.mnuCancelArchive.Index = 3
        Me.mnuCancelArchive.Shortcut = System.Windows.Forms.Shortcut.CtrlC
        Me.mnuCancelArchive.Text = "&Cancel Archive"
        '
        'mnuExit
        '
        Me.mnuExit.Index = 4
        Me.mnuExit.Shortcut = System.Windows.Forms.Shortcut.CtrlX
        Me.mnuExit.Text = "E&xit"
        '
        'mnuHelp
        '
        Me.mnuHelp.Index = 1
        Me.mnuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuContents, Me.mnuCheckUpdates, Me.mnuAbout})
        Me.mnuHelp.Text = "&Help"
        '
        'mnuContents
        '
        Me.mnuContents.Index = 0
        Me.mnuContents.Shortcut = System.Windows.Forms.Shortcut.F1
        Me.mnuContents.Text = "&Contents..."
        '
        'mnuCheckUpdates
        '
        Me.mnuCheckUpdates.Index = 1
        Me.mnuCheckUpdates.Text = "Check for &Updates..."
        '
        'mnuAbout
        '
        Me.mnuAbout.Index = 2
        Me.mnuAbout.Text = "&About Sam Sample's DDL Archive Uitlity..."
        '
        'grdSrvConfig
        '
        Me.grdSrvConfig.AllowNavigation = False
        Me.grdSrvConfig.AllowSorting = False
        Me.grdSrvConfig.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.grdSrvConfig.BackgroundColor = System.Drawing.SystemColors.Desktop
        Me.grdSrvConfig.CaptionText = "Server Scripts to be Archived"
        Me.grdSrvConfig.DataMember = "ArchUtilSrvConfig"
        Me.grdSrvConfig.DataSource = Me.dsArchUtilConfig1
        Me.grdSrvConfig.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.grdSrvConfig.Location = New System.Drawing.Point(8, 248)
        Me.grdSrvConfig.Name = "grdSrvConfig"
        Me.grdSrvConfig.Size = New System.Drawing.Size(648, 96)
        Me.grdSrvConfig.TabIndex = 20
        Me.grdSrvConfig.TableStyles.AddRange(New System.Windows.Forms.DataGridTableStyle() {Me.DataGridTableSrvConfig})
        '
        'DataGridTableSrvConfig
        '
        Me.DataGridTableSrvConfig.AllowSorting = False
        Me.DataGridTableSrvConfig.DataGrid = Me.grdSrvConfig
        Me.DataGridTableSrvConfig.GridColumnStyles.AddRange(New System.Windows.Forms.DataGridColumnStyle() {Me.DataGridBoolAlerts, Me.DataGridBoolBackupDevices, Me.DataGridBoolLocalPackages, Me.DataGridBoolRepositoryPackages, Me.DataGridBoolJobs, Me.DataGridBoolLogins, Me.DataGridBoolLinkedServers, Me.DataGridBoolOperators, Me.DataGridBoolConfiguration, Me.DataGridBoolServerRoles})
        Me.DataGridTableSrvConfig.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridTableSrvConfig.MappingName = "ArchUtilSrvConfig"
        Me.DataGridTableSrvConfig.RowHeadersVisible = False
        '
        'DataGridBoolAlerts
        '
        Me.DataGridBoolAlerts.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolAlerts.AllowNull = False
        Me.DataGridBoolAlerts.FalseValue = False
        Me.DataGridBoolAlerts.HeaderText = "Alerts"
        Me.DataGridBoolAlerts.MappingName = "IncludeAlerts"
        Me.DataGridBoolAlerts.NullValue = CType(resources.GetObject("DataGridBoolAlerts.NullValue"), Object)
        Me.DataGridBoolAlerts.TrueValue = True
        Me.DataGridBoolAlerts.Width = 40
        '
        'DataGridBoolBackupDevices
        '
        Me.DataGridBoolBackupDevices.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolBackupDevices.AllowNull = False
        Me.DataGridBoolBackupDevices.FalseValue = False
        Me.DataGridBoolBackupDevices.HeaderText = "Backup Devices"
        Me.DataGridBoolBackupDevices.MappingName = "IncludeBackupDevices"
        Me.DataGridBoolBackupDevices.NullValue = CType(resources.GetObject("DataGridBoolBackupDevices.NullValue"), Object)
        Me.DataGridBoolBackupDevices.TrueValue = True
        Me.DataGridBoolBackupDevices.Width = 90
        '
        'DataGridBoolLocalPackages
        '
        Me.DataGridBoolLocalPackages.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolLocalPackages.AllowNull = False
        Me.DataGridBoolLocalPackages.FalseValue = False
        Me.DataGridBoolLocalPackages.HeaderText = "DTS Local"
        Me.DataGridBoolLocalPackages.MappingName = "IncludeLocalDTSPackages"
        Me.DataGridBoolLocalPackages.NullValue = CType(resources.GetObject("DataGridBoolLocalPackages.NullValue"), Object)
        Me.DataGridBoolLocalPackages.TrueValue = True
        Me.DataGridBoolLocalPackages.Width = 65
        '
        'DataGridBoolRepositoryPackages
        '
        Me.DataGridBoolRepositoryPackages.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolRepositoryPackages.AllowNull = False
        Me.DataGridBoolRepositoryPackages.FalseValue = False
        Me.DataGridBoolRepositoryPackages.HeaderText = "DTS Meta"
        Me.DataGridBoolRepositoryPackages.MappingName = "IncludeRepositoryDTSPackages"
        Me.DataGridBoolRepositoryPackages.NullValue = CType(resources.GetObject("DataGridBoolRepositoryPackages.NullValue"), Object)
        Me.DataGridBoolRepositoryPackages.TrueValue = True
        Me.DataGridBoolRepositoryPackages.Width = 60
        '
        'DataGridBoolJobs
        '
        Me.DataGridBoolJobs.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolJobs.AllowNull = False
        Me.DataGridBoolJobs.FalseValue = False
        Me.DataGridBoolJobs.HeaderText = "Jobs"
        Me.DataGridBoolJobs.MappingName = "IncludeJobs"
        Me.DataGridBoolJobs.NullValue = CType(resources.GetObject("DataGridBoolJobs.NullValue"), Object)
        Me.DataGridBoolJobs.TrueValue = True
        Me.DataGridBoolJobs.Width = 35
        '
        'DataGridBoolLogins
        '
        Me.DataGridBoolLogins.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolLogins.AllowNull = False
        Me.DataGridBoolLogins.FalseValue = False
        Me.DataGridBoolLogins.HeaderText = "Logins"
        Me.DataGridBoolLogins.MappingName = "IncludeLogins"
        Me.DataGridBoolLogins.NullValue = CType(resources.GetObject("DataGridBoolLogins.NullValue"), Object)
        Me.DataGridBoolLogins.TrueValue = True
        Me.DataGridBoolLogins.Width = 45
        '
        'DataGridBoolLinkedServers
        '
        Me.DataGridBoolLinkedServers.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolLinkedServers.AllowNull = False
        Me.DataGridBoolLinkedServers.FalseValue = False
        Me.DataGridBoolLinkedServers.HeaderText = "Linked Servers"
        Me.DataGridBoolLinkedServers.MappingName = "IncludeLinkedServers"
        Me.DataGridBoolLinkedServers.NullValue = CType(resources.GetObject("DataGridBoolLinkedServers.NullValue"), Object)
        Me.DataGridBoolLinkedServers.TrueValue = True
        Me.DataGridBoolLinkedServers.Width = 80
        '
        'DataGridBoolOperators
        '
        Me.DataGridBoolOperators.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolOperators.AllowNull = False
        Me.DataGridBoolOperators.FalseValue = False
        Me.DataGridBoolOperators.HeaderText = "Operators"
        Me.DataGridBoolOperators.MappingName = "IncludeOperators"
        Me.DataGridBoolOperators.NullValue = CType(resources.GetObject("DataGridBoolOperators.NullValue"), Object)
        Me.DataGridBoolOperators.TrueValue = True
        Me.DataGridBoolOperators.Width = 60
        '
        'DataGridBoolConfiguration
        '
        Me.DataGridBoolConfiguration.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolConfiguration.AllowNull = False
        Me.DataGridBoolConfiguration.FalseValue = False
        Me.DataGridBoolConfiguration.HeaderText = "Configuration"
        Me.DataGridBoolConfiguration.MappingName = "IncludeServerConfiguration"
        Me.DataGridBoolConfiguration.NullValue = CType(resources.GetObject("DataGridBoolConfiguration.NullValue"), Object)
        Me.DataGridBoolConfiguration.TrueValue = True
        Me.DataGridBoolConfiguration.Width = 75
        '
        'DataGridBoolServerRoles
        '
        Me.DataGridBoolServerRoles.Alignment = System.Windows.Forms.HorizontalAlignment.Center
        Me.DataGridBoolServerRoles.AllowNull = False
        Me.DataGridBoolServerRoles.FalseValue = False
        Me.DataGridBoolServerRoles.HeaderText = "Server Roles"
        Me.DataGridBoolServerRoles.MappingName = "IncludeServerRoles"
        Me.DataGridBoolServerRoles.NullValue = CType(resources.GetObject("DataGridBoolServerRoles.NullValue"), Object)
        Me.DataGridBoolServerRoles.TrueValue = True
        Me.DataGridBoolServerRoles.Width = 70
        '
        'HelpProvider1
        '
        Me.HelpProvider1.HelpNamespace = "ArchHelp.chm"
        '
        'OpenSRCSAFEINIDialog
        '
        Me.OpenSRCSAFEINIDialog.FileName = "srcsafe.ini"
        Me.OpenSRCSAFEINIDialog.Filter = "srcsafe.ini|srcsafe.ini"
        Me.OpenSRCSAFEINIDialog.ReadOnlyChecked = True
        Me.OpenSRCSAFEINIDialog.RestoreDirectory = True
        Me.OpenSRCSAFEINIDialog.Title = "Select the network location of the SourceSafe Database"
        '
        'btnGetWorkFolder
        '
        Me.btnGetWorkFolder.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGetWorkFolder.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGetWorkFolder.Location = New System.Drawing.Point(629, 138)
        Me.btnGetWorkFolder.Name = "btnGetWorkFolder"
        Me.btnGetWorkFolder.Size = New System.Drawing.Size(17, 17)
        Me.btnGetWorkFolder.TabIndex = 62
        Me.btnGetWorkFolder.Text = ">"
        '
        'btnGetVSSRoot
        '
        Me.btnGetVSSRoot.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.btnGetVSSRoot.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.btnGetVSSRoot.Location = New System.Drawing.Point(471, 82)
        Me.btnGetVSSRoot.Name = "btnGetVSSRoot"
        Me.btnGetVSSRoot.Size = New System.Drawing.Size(17, 17)
        Me.btnGetVSSRoot.TabIndex = 61
        Me.btnGetVSSRoot.Text = ">"
        '
        'WorkFolderBrowserDialog
        '
        Me.WorkFolderBrowserDialog.Description = "Select the Local Working Folder"
        Me.WorkFolderBrowserDialog.SelectedPath = CType(AppSettingsReader1.GetValue("WorkFolderBrowserDialog.SelectedPath", GetType(System.String)), String)
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(768, 88)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(88, 96)
        Me.PictureBox1.TabIndex = 63
        Me.PictureBox1.TabStop = False
        '
        'frmArchWin
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(664, 465)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.btnGetWorkFolder)
        Me.Controls.Add(Me.btnGetVSSRoot)
        Me.Controls.Add(Me.grdDBConfig)
        Me.Controls.Add(Me.grdSrvConfig)
        Me.Controls.Add(Me.tbxLicensedCompany)
        Me.Controls.Add(Me.tbxSQLPassword)
        Me.Controls.Add(Me.tbxSQLLoginName)
        Me.Controls.Add(Me.tbxVSSRoot)
        Me.Controls.Add(Me.tbxVSSUserName)
        Me.Controls.Add(Me.tbxVSSPassword)
        Me.Controls.Add(Me.tbxLocalWorkFolder)
        Me.Controls.Add(Me.StatusBar1)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.ckbxUseTrusted)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.GroupBox5)
        Me.Controls.Add(Me.GroupBox4)
        Me.Controls.Add(Me.GroupBox3)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.HelpButton = True
        Me.HelpProvider1.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TableOfContents)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.KeyPreview = True
        Me.Menu = Me.MainMenu1
        Me.Name = "frmArchWin"
        Me.HelpProvider1.SetShowHelp(Me, True)
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Sam Sample's DDL Archive Utility - Interactive Configurator"
        CType(Me.grdDBConfig, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dsArchUtilConfig1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.stsActionComplete, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.stsAction, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.stsLevel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.stsDetail, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        CType(Me.grdSrvConfig, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

End Class
