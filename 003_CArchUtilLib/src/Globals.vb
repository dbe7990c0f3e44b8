Imports System.IO

Module Globals

    ''' <summary>
    ''' The same title also appears as literals in Log.vb, so renaming it means changing those too.
    ''' </summary>
    Friend Const sUtilName As String = "Bill Dalvovio's DDL Archive Utility"

    ' Global variables referenced throughout this file can be initialized elsewhere and
    ' then accessed from within this class by reference only (do not explicitly call)
    ' We make two types of global variables available:
    '   1) Simple status/state gb* variabled which declare the type used (boolean, integer, etc.)
    '   2) Information about the sytem and project. This information is used to customize
    '      this base class and derive the correct data for scripting the DB component.
    '      All information is passed by reference and is initialized elsewhere

    ' CommandLineListener Object  ####################################################

    ' gbCancelRequested is a flag used by the main business logic objects to determine if a user
    '   requested a cancel of the script operation.  Set to true when this event is detected
    '   in the CommandLineListener object. The COS classes test this flag via the ScriptContinue
    '   function before starting a new object scripting method cycle.
    Friend gbCancelRequested As Boolean = False

    ' Execution Mode designates whether the application is running as an interactive interface to
    ' the user or from the command line without user intervention. There are only two possible values
    ' for the execution mode: giUserExecution and giAutoExecution.
    ' The logical structure of the program depends upon the value in the execution mode which is set
    ' in the CommandLineDispatch module and tested throughout the rest of the macro.
    Friend giExecutionMode As Short

    ' gsConnectionString holds the connection string used to connect to DMO and ADO
    Friend gsConnectionString As String

    ' gOptions - Options Collection for individual Databases selected for scripting
    Friend gOptions(23, 3) As Object

    ''' <summary>
    ''' Declared without bounds, this array stays Nothing until it is ReDim'd.
    ''' </summary>
    Friend gDatabases(,) As Object

    ' SQL and VSS specific directories and settings

    Friend gbSQLServerChanged As Boolean 'Set to true when new server selected by user
    Friend giSQLVersion As Integer

    Friend gbDoScript As Boolean    ' Used to designate whether or not user selected SQL Script in 'Options' section
    Friend gbDoCheckIn As Boolean   ' Used to designate whether or not user selected SourceSafe Version in 'Options' section

    ''' <summary>
    ''' Set by ArchiveOpen. Until then ArchiveLogEvent fails and falls back to ApplicationLogEvent.
    ''' </summary>
    Friend gsArchiveLog As String   ' File used to record all relevent events during an archive
    ''' <summary>
    ''' Reopened and closed on every log event, so between calls this refers to a closed writer.
    ''' </summary>
    Friend gstrmArchiveLog As TextWriter

    ''' <summary>
    ''' CheckLicense appends "SRCSAFE.INI" directly, so this value needs its trailing path
    ''' separator.
    ''' </summary>
    Friend gsSourceSafeShare As String     ' The MSSCCPRJ.INI file to be used in operation
    ''' <summary>
    ''' The server name is appended directly, with backslashes replaced by "~".
    ''' </summary>
    Friend gsSourceSafeProject As String   ' The SourceSafe project specified by the user
    Friend gsSourceSafeUserName As String  ' The SourceSafe account to use in processing
    Friend gsSourceSafeUserPassword As String  ' The SourceSafe user account password (plain text)
    Friend gsLocalWorkingFolder As String  ' The local disk location which files will be stored and operations performed
    Friend gsSelectedSQLServer As String   ' The name of the SQL Server specified by user
    Friend gbAllowMappedVSS As Boolean     'True if user wants to allow scripting to local VSS Projects
    Friend gbAllowMappedVssChanged As Boolean 'Set to true when this value changes in OptionsTab

    Friend gbSQLUseTrusted As Boolean        'Respective login information
    Friend gsSQLLoginName As String
    Friend gsSQLPassword As String

    ''' <summary>
    ''' In trial mode CheckLicense overwrites company and user with the trial text, and ArchiveOpen
    ''' then writes that text into the log header.
    ''' </summary>
    Friend gsLicensedCompany As String       'Details of licensing information
    Friend gsLicensedUser As String
    Friend gsLicenseCode As String

    ' DMO & VSS Root Objects ########################################################
    Friend goSQLServer As SQLDMO.SQLServer2 = New SQLDMO.SQLServer2
    ''' <summary>
    ''' Both COM objects are created when the module is first accessed, so SQL-DMO and SourceSafe
    ''' automation must be registered even for runs that only log.
    ''' </summary>
    Friend oDB As Object = New SourceSafeTypeLib.VSSDatabase
    Friend dsArchUtil As New DataSet

    Friend oRootProject As SourceSafeTypeLib.VSSItem
    ''' <summary>
    ''' Parent folder of Archive.log. Its creation time marks the start of the trial period.
    ''' </summary>
    Friend gsWorkingFolderRoot As String

    ' Server Specific storage object

    Friend mActivityDetail As New CActivityDetail

End Module
