Imports System.IO
Imports System.Web
Imports HelpersBrileVia
Imports HelpersAutoprov

''' <summary>The site's start and what it leaves in the database and the application state.</summary>
Public Class StartTests

    ''' <summary>
    ''' Each MariaDB test drops and recreates this database first, so none of them depends on what
    ''' another left behind.
    ''' </summary>
    Private Const StartDb As String = "autoprov_test_start"

    ''' <summary>
    ''' Tables that a start on MySQL must create; the check is by membership, so further tables do
    ''' not fail the test.
    ''' </summary>
    Private Shared ReadOnly MySqlTables As String() = {
        "ninja_agents", "ninja_accounts", "ninja_account_credentials", "ninja_app_settings", "ninja_autobackup", "ninja_configuration",
        "ninja_contact_groups", "ninja_contacts", "ninja_files", "ninja_forms", "ninja_groups", "ninja_logs", "ninja_message_editor",
        "ninja_messages", "ninja_params", "ninja_poll_requests", "ninja_poll_messages", "ninja_poll_reload", "ninja_poll_counter",
        "ninja_poll_incoming", "ninja_schemes", "ninja_db_logs",
        "ninja_keys_license_codes", "ninja_keys_license_codes_phoneids", "ninja_keys_license_codes_phoneids_deletes",
        "ninja_keys_license_codes_params", "ninja_keys_license_codes_logs", "ninja_keys_license_error_logs",
        "ninja_keys_request_customers", "ninja_keys_request_license", "ninja_keys_request_license_history",
        "ninja_keys_request_license_calculation", "ninja_keys_request_license_calculation_updates",
        "ninja_keys_request_license_calculation_cancellations", "ninja_keys_request_license_calculation_hardcopy",
        "ninja_keys_license_pricing"}

    <Fact>
    Public Sub Start_OnEmptyMariaDB_CreatesEveryTableAndTheDefaultAgent_AndStartsAgain()
        Site.NewSite()
        Site.EmptyDatabase(StartDb)
        Site.WriteConfig(StartDb)
        ' Put into application state before Start, so the start runs with a licence that has
        ' licensing enabled.
        HttpContext.Current.Application("Application_License") = Site.LicenceWithLicensing()

        Site.Start()
        Dim tables As ArrayList = SQL2.GetArrayList("SHOW TABLES")
        For Each table As String In MySqlTables
            Assert.Contains(table, tables.Cast(Of String))
        Next
        ' The start seeds one undeleted super-admin agent with login name "1", and one
        ' configuration row.
        Assert.Equal(1, SQL2.SELECT_COUNT_FROM_TABLE("ninja_agents", "Deleted=0 AND isSuperAdmin=1 AND LoginName='1'"))
        Assert.Equal(1, SQL2.SELECT_COUNT_FROM_TABLE("ninja_configuration", "Deleted=0"))

        ' A second start on the filled database must add no tables and no second agent; counting
        ' all agents, deleted or not, catches a duplicate.
        Site.Start()
        Assert.Equal(tables.Count, SQL2.GetArrayList("SHOW TABLES").Count)
        Assert.Equal(1, SQL2.SELECT_COUNT_FROM_TABLE("ninja_agents", ""))

        ' the default agent, once deleted, is not seeded again
        SQL2.ExecuteCommand("UPDATE ninja_agents SET Deleted=1")
        Site.Start()
        Assert.Equal(0, SQL2.SELECT_COUNT_FROM_TABLE("ninja_agents", "Deleted=0"))
    End Sub

    <Fact>
    Public Sub Start_AddsColumnsMissingFromExistingTables_AndKeepsTheLogsReqID()
        Site.NewSite()
        Site.EmptyDatabase(StartDb)
        Site.WriteConfig(StartDb)
        Site.Start()
        ' Each pair is a table and a column to drop from it, one column in each of four tables.
        Dim dropped As String()() = {({"ninja_groups", "params"}), ({"ninja_params", "Deleted"}), ({"ninja_accounts", "intUsername"}), ({"ninja_account_credentials", "RoboTimeStamp"})}
        For Each tc As String() In dropped
            SQL2.ExecuteCommand(String.Format("ALTER TABLE {0} DROP {1}", tc(0), tc(1)))
        Next
        ' A log row written before the check must survive it, while the dropped columns are
        ' brought back.
        SQL2.SaveRow("ninja_logs", New ArrayList From {New SQL2.FieldValue("reqID", "r1")}, "GUID", "", False)

        ' Called directly, not through Site.Start, to run the table check on its own over the
        ' altered tables.
        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Fallback, False, False)

        For Each tc As String() In dropped
            ' The message names the table and column, so a failure shows which one was not added
            ' back.
            Assert.True(SQL2.SELECT_FROM_TABLE_LIMIT_0(tc(0)).Columns.Contains(tc(1)), tc(0) & "." & tc(1))
        Next
        Assert.Equal(1, SQL2.SELECT_COUNT_FROM_TABLE("ninja_logs", "reqID='r1'"))
    End Sub

    <Fact>
    Public Sub CheckDbTables_OnSQLite_CreatesItsTables()
        Site.NewSite()
        ' The database file lies in the working directory that NewSite just created, so each run
        ' starts without it.
        HttpContext.Current.Application(SQL2.appVars_dbConnections) = New List(Of SQL2.DB_Connection) From {
            New SQL2.DB_Connection(0, "test", SQL2.dbTypes.SQLite, SQL2.BuildConnectionString_SQLITE(Path.GetFullPath("site.db")))}

        Queries.CheckDB.CheckDbTables(XLicense.Enums.ServerType.Fallback, False, False)

        Dim tables As ArrayList = SQL2.GetArrayList("SELECT name FROM sqlite_master WHERE type='table'")
        ' SQLite gets exactly twenty tables, fewer than in the MySQL list above.
        Assert.Equal(20, tables.Count)
        Assert.True(SQL2.SaveRow("ninja_schemes", New ArrayList From {New SQL2.FieldValue("Description", "s1"), New SQL2.FieldValue("pollTimer", 10)}, "GUID", "", False))
        Assert.Equal(1, SQL2.SELECT_COUNT_FROM_TABLE("ninja_schemes", "Description='s1'"))
        Assert.True(SQL2.SaveRow("ninja_files", New ArrayList From {New SQL2.FieldValue("FileName", "a.png"), New SQL2.FieldValue("FileSize", 1234)}, "GUID", "", False))
        ' CObj(1234L) makes Assert.Equal compare boxed values, which passes only if FileSize comes
        ' back as a Long; a boxed Integer 1234 would not equal it.
        Assert.Equal(CObj(1234L), SQL2.GetDataTable("SELECT FileSize FROM ninja_files").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub Config_DefaultsWrittenAndReadBack_ChangedFileRead_SaveConfigWrites()
        ' No config file is written here, so GetConfig must create one with its defaults, as the
        ' File.Exists check shows.
        Site.NewSite()

        Dim config As AutoprovLibs.v2.Structures.Config = AutoprovLibs.v2.Config.GetConfig(False)
        Assert.True(File.Exists(Site.ConfigFileName))
        Assert.Equal(120, config.PollCounterTimer)
        ' GetConfig(True) reads the file again; the defaults read back give a backup timer of 1440
        ' and a single server sync of type PhoneLicenses.
        Dim reread As AutoprovLibs.v2.Structures.Config = AutoprovLibs.v2.Config.GetConfig(True)
        Assert.Equal(1440, reread.DbBackupTimer)
        Assert.Equal(AutoprovLibs.v2.Structures.Sync.SyncType.PhoneLicenses, CType(reread.ServerSyncs.Single.Type, AutoprovLibs.v2.Structures.Sync.SyncType))

        ' Only the file is changed, so a PollCounterTimer of 45 can only come from rereading it.
        File.WriteAllText(Site.ConfigFileName, File.ReadAllText(Site.ConfigFileName).Replace("<PollCounterTimer>120<", "<PollCounterTimer>45<"))
        Assert.Equal(45, AutoprovLibs.v2.Config.GetConfig(True).PollCounterTimer)

        reread.AutoBackupTimer = 30
        ' SaveConfig writes the changed value to the file, and Assert.Same shows that
        ' GetConfig(False) afterwards returns the very object that was saved.
        Assert.True(AutoprovLibs.v2.Config.SaveConfig(reread))
        Assert.Contains("<AutoBackupTimer>30</AutoBackupTimer>", File.ReadAllText(Site.ConfigFileName))
        Assert.Same(reread, AutoprovLibs.v2.Config.GetConfig(False))
    End Sub

    <Fact>
    Public Sub ApplicationCache_ReturnsLicenceTimersPollDataSaltsAndProfiles()
        Site.NewSite()
        Site.EmptyDatabase(StartDb)
        Site.WriteConfig(StartDb)
        Site.Start()
        Dim schemeGUID As String = HelpersBrileVia.Common.NewGUID(32)
        SQL2.SaveRow("ninja_schemes", New ArrayList From {New SQL2.FieldValue("GUID", schemeGUID), New SQL2.FieldValue("active", 1), New SQL2.FieldValue("isBrand", 1), New SQL2.FieldValue("Description", "brand")}, "GUID", schemeGUID, True)
        ' The params value holds two lines: the salt line comes back as the scheme's SaltKey and
        ' the other shows up in the profile's GlobalParams.
        SQL2.SaveRow("ninja_params", New ArrayList From {New SQL2.FieldValue("SchemeGUID", schemeGUID), New SQL2.FieldValue("active", 1), New SQL2.FieldValue("paramsType", AutoprovConsts.ParamsTypes.Firmware), New SQL2.FieldValue("params", "\WebApp\ParamSalt=salt1" & vbLf & "\Brand\CheckExeName=x.exe")}, "GUID", "", False)
        ' Loaded after the scheme and params rows are saved, so the caches checked below can hold
        ' them.
        For Each varName As String In {"Application_PollData", "Application_BrandParamSalts", "Application_Profiles"}
            Application.SetApplicationGlobalVariable(varName, True)
        Next

        ' No licence is set in this test; the one found has no brands and the address book module
        ' turned off.
        Dim lic As XLicense.Lic = Application.GetApplicationGlobalVariable("Application_License")
        Assert.Empty(lic.Brands)
        Assert.False(XLicense.ModuleIsenabled(lic, XLicense.Enums.Modules.Addressbook))
        ' 120 is the PollCounterTimer that WriteConfig puts into the config file.
        Assert.Equal(120, Application.GetApplicationGlobalVariable("Application_PollCounterTimer"))
        Dim pollData As DataSet = Application.GetApplicationGlobalVariable("Application_PollData")
        Assert.Equal(schemeGUID, pollData.Tables("PollSchemes").Rows(0)("GUID"))
        Dim salts As List(Of AutoprovLibs.v2.Structures.BrandParamSalt) = Application.GetApplicationGlobalVariable("Application_BrandParamSalts")
        Assert.Equal("salt1", salts.Single(Function(x) x.SchemeGUID = schemeGUID).SaltKey)
        Assert.Equal("brand", Profiles.GetProfile(schemeGUID).Scheme.Description)
        Assert.Contains("\Brand\CheckExeName=x.exe", Profiles.GetProfile(schemeGUID).GlobalParams)
    End Sub

End Class
