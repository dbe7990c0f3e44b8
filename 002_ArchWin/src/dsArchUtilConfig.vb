''' <summary>
''' The typed DataSet that the form binds: the admin database's ArchUtilSrvConfig and
''' ArchUtilDBConfig tables as daSrvConfig and daDBConfig fill them, the flags Boolean.
''' </summary>
<System.ComponentModel.DesignerCategory("Code")>
Public Class dsArchUtilConfig
    Inherits DataSet

    ''' <summary>
    ''' Both tables are created with the DataSet and added to it in the constructor. The two
    ''' properties return these same instances, so a form bound to the DataSet and code using the
    ''' properties see the same rows.
    ''' </summary>
    Private ReadOnly mSrvConfig As New ArchUtilSrvConfigDataTable
    Private ReadOnly mDBConfig As New ArchUtilDBConfigDataTable

    Public Sub New()
        ' This fixes the table order: Tables(0) is ArchUtilSrvConfig and Tables(1) is
        ' ArchUtilDBConfig. A second table with either name would make Tables.Add throw
        ' DuplicateNameException.
        Tables.Add(mSrvConfig)
        Tables.Add(mDBConfig)
    End Sub

    Public ReadOnly Property ArchUtilSrvConfig() As ArchUtilSrvConfigDataTable
        Get
            Return mSrvConfig
        End Get
    End Property

    Public ReadOnly Property ArchUtilDBConfig() As ArchUtilDBConfigDataTable
        Get
            Return mDBConfig
        End Get
    End Property

    ' Adds the columns in order: text columns, then the Boolean flags.
    Private Shared Sub AddColumns(ByVal oTable As DataTable, ByVal asText As String(), ByVal asFlags As String())
        ' The array order sets the column ordinals. For ArchUtilSrvConfig the nine text columns
        ' take ordinals 0 to 8 and the ten flags take 9 to 18. A name given twice makes
        ' Columns.Add throw DuplicateNameException.
        For Each sColumn As String In asText
            oTable.Columns.Add(sColumn, GetType(String))
        Next
        For Each sColumn As String In asFlags
            ' No DefaultValue is set, so a flag on a row made by NewRow starts as DBNull, not
            ' False. The column holds Boolean, so the text "True" converts but the text "1" is
            ' rejected with an ArgumentException.
            oTable.Columns.Add(sColumn, GetType(Boolean))
        Next
    End Sub

    Public Class ArchUtilSrvConfigDataTable
        Inherits DataTable

        Public Sub New()
            ' This name is the one looked up by DataSet.Tables("ArchUtilSrvConfig") and checked
            ' for duplicates when the constructor adds the table.
            MyBase.New("ArchUtilSrvConfig")
            AddColumns(Me, {"SQLServerName", "LocalWorkingFolder", "VSSShare", "VSSRootProject", "VSSUserName", "VSSPassword", "LicensedCompany", "LicensedUser", "LicenseCode"}, _
                {"IncludeAlerts", "IncludeBackupDevices", "IncludeJobs", "IncludeLinkedServers", "IncludeLocalDTSPackages", "IncludeLogins", "IncludeOperators", _
                 "IncludeRepositoryDTSPackages", "IncludeServerConfiguration", "IncludeServerRoles"})
            ' Setting PrimaryKey makes SQLServerName unique and not nullable. Adding a second row
            ' with the same server name throws ConstraintException, and adding a row with none
            ' throws NoNullAllowedException. CaseSensitive is False by default, so "SRV1" and
            ' "srv1" count as the same key.
            PrimaryKey = {Columns("SQLServerName")}
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As ArchUtilSrvConfigRow
            Get
                ' Rows(index) throws IndexOutOfRangeException outside 0 to Rows.Count - 1. The
                ' CType succeeds only because NewRowFromBuilder makes each row of this table an
                ' ArchUtilSrvConfigRow.
                Return CType(Rows(index), ArchUtilSrvConfigRow)
            End Get
        End Property

        ''' <summary>
        ''' DataTable uses this override and NewRowFromBuilder together when it creates rows for
        ''' NewRow, a fill or a merge. Without them the rows are plain DataRow objects, and the cast
        ''' in Item throws InvalidCastException.
        ''' </summary>
        Protected Overrides Function GetRowType() As Type
            Return GetType(ArchUtilSrvConfigRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New ArchUtilSrvConfigRow(builder)
        End Function
    End Class

    Public Class ArchUtilDBConfigDataTable
        Inherits DataTable

        Public Sub New()
            MyBase.New("ArchUtilDBConfig")
            ' DatabaseName takes ordinal 0 and the eleven flags take ordinals 1 to 11.
            AddColumns(Me, {"DatabaseName"}, {"IncludeDBScript", "IncludeDataTypes", "IncludeDefaults", "IncludeFunctions", "IncludeProcedures", _
                "IncludeRoles", "IncludeRules", "IncludeTables", "IncludeTriggers", "IncludeUsers", "IncludeViews"})
            ' The key is DatabaseName alone, compared without case, so the table holds at most one
            ' row per database name. FindByDatabaseName depends on this.
            PrimaryKey = {Columns("DatabaseName")}
        End Sub

        Default Public ReadOnly Property Item(ByVal index As Integer) As ArchUtilDBConfigRow
            Get
                Return CType(Rows(index), ArchUtilDBConfigRow)
            End Get
        End Property

        Public Function FindByDatabaseName(ByVal DatabaseName As String) As ArchUtilDBConfigRow
            ' Rows.Find searches the primary-key index and returns Nothing when no row has that
            ' name, so callers must check for Nothing before setting flags. For example, "Pubs"
            ' finds a row keyed "pubs".
            Return CType(Rows.Find(DatabaseName), ArchUtilDBConfigRow)
        End Function

        Protected Overrides Function GetRowType() As Type
            Return GetType(ArchUtilDBConfigRow)
        End Function

        Protected Overrides Function NewRowFromBuilder(ByVal builder As DataRowBuilder) As DataRow
            Return New ArchUtilDBConfigRow(builder)
        End Function
    End Class

    Public Class ArchUtilSrvConfigRow
        Inherits DataRow

        ''' <summary>
        ''' The constructor is Friend, so rows come only from the table's NewRowFromBuilder, which
        ''' supplies the builder that ties the row to the table's columns.
        ''' </summary>
        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>
        ''' Each setter writes the column of the same name through the row indexer, which raises the
        ''' table's column-change events and marks an unchanged row Modified. There are no getters,
        ''' so values are read through the indexer or data binding. The key SQLServerName has no
        ''' setter.
        ''' </summary>
        Public WriteOnly Property LocalWorkingFolder() As String
            Set(ByVal value As String)
                ' The literal must match a column added in the table's constructor. A misspelling
                ' compiles but throws ArgumentException when the setter runs.
                Me("LocalWorkingFolder") = value
            End Set
        End Property
        Public WriteOnly Property VSSShare() As String
            Set(ByVal value As String)
                Me("VSSShare") = value
            End Set
        End Property
        Public WriteOnly Property VSSRootProject() As String
            Set(ByVal value As String)
                Me("VSSRootProject") = value
            End Set
        End Property
        Public WriteOnly Property VSSUserName() As String
            Set(ByVal value As String)
                Me("VSSUserName") = value
            End Set
        End Property
        Public WriteOnly Property VSSPassword() As String
            Set(ByVal value As String)
                Me("VSSPassword") = value
            End Set
        End Property
        Public WriteOnly Property LicensedCompany() As String
            Set(ByVal value As String)
                Me("LicensedCompany") = value
            End Set
        End Property
        Public WriteOnly Property LicensedUser() As String
            Set(ByVal value As String)
                Me("LicensedUser") = value
            End Set
        End Property
        Public WriteOnly Property LicenseCode() As String
            Set(ByVal value As String)
                Me("LicenseCode") = value
            End Set
        End Property
        ''' <summary>
        ''' The flag setters take a Boolean, so a value set through them is always True or False.
        ''' Putting DBNull back needs the indexer.
        ''' </summary>
        Public WriteOnly Property IncludeAlerts() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeAlerts") = value
            End Set
        End Property
        Public WriteOnly Property IncludeBackupDevices() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeBackupDevices") = value
            End Set
        End Property
        Public WriteOnly Property IncludeJobs() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeJobs") = value
            End Set
        End Property
        Public WriteOnly Property IncludeLinkedServers() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeLinkedServers") = value
            End Set
        End Property
        Public WriteOnly Property IncludeLocalDTSPackages() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeLocalDTSPackages") = value
            End Set
        End Property
        Public WriteOnly Property IncludeLogins() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeLogins") = value
            End Set
        End Property
        Public WriteOnly Property IncludeOperators() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeOperators") = value
            End Set
        End Property
        Public WriteOnly Property IncludeRepositoryDTSPackages() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeRepositoryDTSPackages") = value
            End Set
        End Property
        Public WriteOnly Property IncludeServerConfiguration() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeServerConfiguration") = value
            End Set
        End Property
        Public WriteOnly Property IncludeServerRoles() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeServerRoles") = value
            End Set
        End Property
    End Class

    Public Class ArchUtilDBConfigRow
        Inherits DataRow

        Friend Sub New(ByVal builder As DataRowBuilder)
            MyBase.New(builder)
        End Sub

        ''' <summary>
        ''' As in ArchUtilSrvConfigRow, the key DatabaseName has no setter, and each flag setter
        ''' writes its own Boolean column.
        ''' </summary>
        Public WriteOnly Property IncludeDBScript() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeDBScript") = value
            End Set
        End Property
        Public WriteOnly Property IncludeDataTypes() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeDataTypes") = value
            End Set
        End Property
        Public WriteOnly Property IncludeDefaults() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeDefaults") = value
            End Set
        End Property
        Public WriteOnly Property IncludeFunctions() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeFunctions") = value
            End Set
        End Property
        Public WriteOnly Property IncludeProcedures() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeProcedures") = value
            End Set
        End Property
        Public WriteOnly Property IncludeRoles() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeRoles") = value
            End Set
        End Property
        Public WriteOnly Property IncludeRules() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeRules") = value
            End Set
        End Property
        Public WriteOnly Property IncludeTables() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeTables") = value
            End Set
        End Property
        Public WriteOnly Property IncludeTriggers() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeTriggers") = value
            End Set
        End Property
        Public WriteOnly Property IncludeUsers() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeUsers") = value
            End Set
        End Property
        Public WriteOnly Property IncludeViews() As Boolean
            Set(ByVal value As Boolean)
                Me("IncludeViews") = value
            End Set
        End Property
    End Class

End Class
