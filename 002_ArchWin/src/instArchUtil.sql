-- Installs the archive utility's admin database: its configuration and change tables and the
-- procedures that the utility calls. Run with SQL-DMO's ExecuteImmediate or in Query Analyzer.
create database admin
GO
use admin
GO
create table dbo.ArchUtilSrvConfig (
	SQLServerName nvarchar(50) not null primary key,
	LocalWorkingFolder nvarchar(128) not null default '',
	VSSShare nvarchar(255) not null default 'None - Script Only',
	VSSRootProject nvarchar(255) not null default '',
	VSSUserName nvarchar(128) not null default '',
	VSSPassword nvarchar(128) not null default '',
	LicensedCompany nvarchar(128) not null default '',
	LicensedUser nvarchar(128) not null default '',
	LicenseCode nvarchar(128) not null default 'Unlicensed Trial Software',
	IncludeAlerts bit not null default 1,
	IncludeBackupDevices bit not null default 1,
	IncludeJobs bit not null default 1,
	IncludeLinkedServers bit not null default 1,
	IncludeLocalDTSPackages bit not null default 1,
	IncludeLogins bit not null default 1,
	IncludeOperators bit not null default 1,
	IncludeRepositoryDTSPackages bit not null default 1,
	IncludeServerConfiguration bit not null default 1,
	IncludeServerRoles bit not null default 1)
GO
create table dbo.ArchUtilDBConfig (
	SQLServerName nvarchar(50) not null,
	DatabaseName nvarchar(50) not null,
	IncludeDBScript bit not null default 1,
	IncludeDataTypes bit not null default 1,
	IncludeDefaults bit not null default 1,
	IncludeFunctions bit not null default 1,
	IncludeProcedures bit not null default 1,
	IncludeRoles bit not null default 1,
	IncludeRules bit not null default 1,
	IncludeTables bit not null default 1,
	IncludeTriggers bit not null default 1,
	IncludeUsers bit not null default 1,
	IncludeViews bit not null default 1,
	primary key (SQLServerName, DatabaseName))
GO
create table dbo.ArchUtilChanges (
	ChangeID int identity not null primary key,
	SQLServerName nvarchar(128) not null,
	DatabaseName nvarchar(128) null,
	VSSItem nvarchar(128) not null,
	VSSParent nvarchar(255) not null,
	VSSItemType nvarchar(7) not null,
	ChangeAction nvarchar(50) not null,
	ChangeDate datetime not null default getdate())
GO
create procedure dbo.SrvConfigSelect
as
	if not exists (select * from dbo.ArchUtilSrvConfig where SQLServerName = @@SERVERNAME)
		insert dbo.ArchUtilSrvConfig (SQLServerName) values (@@SERVERNAME)
	select SQLServerName, LocalWorkingFolder, VSSShare, VSSRootProject, VSSUserName, VSSPassword,
		LicensedCompany, LicensedUser, LicenseCode, IncludeAlerts, IncludeBackupDevices, IncludeJobs,
		IncludeLinkedServers, IncludeLocalDTSPackages, IncludeLogins, IncludeOperators,
		IncludeRepositoryDTSPackages, IncludeServerConfiguration, IncludeServerRoles
	from dbo.ArchUtilSrvConfig where SQLServerName = @@SERVERNAME
GO
create procedure dbo.DBConfigSetDefault
as
	delete dbo.ArchUtilDBConfig
	where SQLServerName = @@SERVERNAME and DatabaseName not in (select name from master.dbo.sysdatabases)
	insert dbo.ArchUtilDBConfig (SQLServerName, DatabaseName)
	select @@SERVERNAME, name from master.dbo.sysdatabases
	where name not in (select DatabaseName from dbo.ArchUtilDBConfig where SQLServerName = @@SERVERNAME)
GO
create procedure dbo.DBConfigSelect
as
	exec dbo.DBConfigSetDefault
	select DatabaseName, IncludeDBScript, IncludeDataTypes, IncludeDefaults, IncludeFunctions,
		IncludeProcedures, IncludeRoles, IncludeRules, IncludeTables, IncludeTriggers, IncludeUsers,
		IncludeViews
	from dbo.ArchUtilDBConfig where SQLServerName = @@SERVERNAME order by DatabaseName
GO
create procedure dbo.SrvConfigUpdate
	@IncludeAlerts varchar(5), @IncludeBackupDevices varchar(5), @IncludeJobs varchar(5),
	@IncludeLocalDTSPackages varchar(5), @IncludeLogins varchar(5), @IncludeLinkedServers varchar(5),
	@IncludeOperators varchar(5), @IncludeRepositoryDTSPackages varchar(5),
	@IncludeServerConfiguration varchar(5), @IncludeServerRoles varchar(5),
	@VSSShare nvarchar(255), @VSSRootProject nvarchar(255), @VSSUserName nvarchar(128),
	@VSSPassword nvarchar(128), @LocalWorkingFolder nvarchar(128), @LicensedCompany nvarchar(128),
	@LicensedUser nvarchar(128), @LicenseCode nvarchar(128), @SQLServerName nvarchar(50)
as
	update dbo.ArchUtilSrvConfig set
		IncludeAlerts = case @IncludeAlerts when 'True' then 1 else 0 end,
		IncludeBackupDevices = case @IncludeBackupDevices when 'True' then 1 else 0 end,
		IncludeJobs = case @IncludeJobs when 'True' then 1 else 0 end,
		IncludeLocalDTSPackages = case @IncludeLocalDTSPackages when 'True' then 1 else 0 end,
		IncludeLogins = case @IncludeLogins when 'True' then 1 else 0 end,
		IncludeLinkedServers = case @IncludeLinkedServers when 'True' then 1 else 0 end,
		IncludeOperators = case @IncludeOperators when 'True' then 1 else 0 end,
		IncludeRepositoryDTSPackages = case @IncludeRepositoryDTSPackages when 'True' then 1 else 0 end,
		IncludeServerConfiguration = case @IncludeServerConfiguration when 'True' then 1 else 0 end,
		IncludeServerRoles = case @IncludeServerRoles when 'True' then 1 else 0 end,
		VSSShare = @VSSShare, VSSRootProject = @VSSRootProject, VSSUserName = @VSSUserName,
		VSSPassword = @VSSPassword, LocalWorkingFolder = @LocalWorkingFolder,
		LicensedCompany = @LicensedCompany, LicensedUser = @LicensedUser, LicenseCode = @LicenseCode
	where SQLServerName = @SQLServerName
GO
create procedure dbo.DbConfigUpdate
	@DatabaseName nvarchar(50), @IncludeDBScript varchar(5), @IncludeDataTypes varchar(5),
	@IncludeDefaults varchar(5), @IncludeFunctions varchar(5), @IncludeProcedures varchar(5),
	@IncludeRoles varchar(5), @IncludeRules varchar(5), @IncludeTables varchar(5),
	@IncludeTriggers varchar(5), @IncludeUsers varchar(5), @IncludeViews varchar(5)
as
	update dbo.ArchUtilDBConfig set
		IncludeDBScript = case @IncludeDBScript when 'True' then 1 else 0 end,
		IncludeDataTypes = case @IncludeDataTypes when 'True' then 1 else 0 end,
		IncludeDefaults = case @IncludeDefaults when 'True' then 1 else 0 end,
		IncludeFunctions = case @IncludeFunctions when 'True' then 1 else 0 end,
		IncludeProcedures = case @IncludeProcedures when 'True' then 1 else 0 end,
		IncludeRoles = case @IncludeRoles when 'True' then 1 else 0 end,
		IncludeRules = case @IncludeRules when 'True' then 1 else 0 end,
		IncludeTables = case @IncludeTables when 'True' then 1 else 0 end,
		IncludeTriggers = case @IncludeTriggers when 'True' then 1 else 0 end,
		IncludeUsers = case @IncludeUsers when 'True' then 1 else 0 end,
		IncludeViews = case @IncludeViews when 'True' then 1 else 0 end
	where SQLServerName = @@SERVERNAME and DatabaseName = @DatabaseName
GO
create procedure dbo.InsertArchUtilChanges
	@SQLServerName nvarchar(128), @DatabaseName nvarchar(128) = null, @VSSItem nvarchar(128),
	@VSSParent nvarchar(255), @VSSItemType nvarchar(7), @ChangeAction nvarchar(50)
as
	insert dbo.ArchUtilChanges (SQLServerName, DatabaseName, VSSItem, VSSParent, VSSItemType, ChangeAction)
	values (@SQLServerName, @DatabaseName, @VSSItem, @VSSParent, @VSSItemType, @ChangeAction)
GO
