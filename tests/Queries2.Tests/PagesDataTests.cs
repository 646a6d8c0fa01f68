/*
 * Runs the params, files, export, agent, poll reload and common delete calls of Queries2 against a
 * live database. Each test makes its own scheme and rows through the base class's helpers or SQL2
 * directly, checks what the calls read or write, and deletes those rows at the end.
 */
using System;
using System.Collections;
using System.Data;
using System.IO;
using System.Linq;
using AutoprovConsts;
using HelpersAutoprov;
using HelpersBrileVia;
using Xunit;

/// <summary>The params, files, agents, poll reload and export calls of the 005 and 006 pages.</summary>
public class PagesDataTests : Site
{
    [Fact]
    public void Params_SavedAndReadAsThePagesDo()
    {
        string scheme = NewScheme("Q2 Params");
        string paramsGUID = HelpersBrileVia.Common.NewGUID(32);
        // The text spans two lines, so reading it back unchanged shows that the line break
        // survives the save.
        string baseParams = "\\SkipList=a=1" + Environment.NewLine + "b=2";
        Assert.True(Queries2.Params.Save(paramsGUID, scheme, 1, ParamsTypes.BaseParams, "", baseParams, -1, 0, false));
        Assert.Equal(baseParams, Queries2.Params.getParams(scheme, ParamsTypes.BaseParams));
        // Saving with the same GUID overwrites the row instead of adding a second one, so
        // getParams now reads b=3.
        Assert.True(Queries2.Params.Save(paramsGUID, scheme, 1, ParamsTypes.BaseParams, "", "b=3", -1, 0, false));
        Assert.Equal("b=3", Queries2.Params.getParams(scheme, ParamsTypes.BaseParams));

        // An empty GUID is passed here; the reads below show that the row is still written and can
        // be found by scheme and type.
        Queries2.Params.Save("", scheme, 1, ParamsTypes.Firmware, "", "\\CompilerValue\\Dir=C:\\Setup\r\n\\CompilerValue\\Deployment=2", -1, 0, false);
        Assert.Equal("C:\\Setup", Queries2.Params.getParamValue(scheme, "\\CompilerValue\\Dir", false));
        // Param names match regardless of case, so the lower-case name still finds Deployment.
        Assert.Equal("2", Queries2.Params.getParamValue(scheme, "\\compilervalue\\deployment", false));
        // A param that is not in the text gives "".
        Assert.Equal("", Queries2.Params.getParamValue(scheme, "\\CompilerValue\\ArchiveName", false));

        // A deleted params row is no longer read.
        Assert.True(Queries2.Params.Save(paramsGUID, scheme, 1, ParamsTypes.BaseParams, "", "b=3", -1, 1, true));
        // Once Deleted is written as 1, getParams finds no row and returns "".
        Assert.Equal("", Queries2.Params.getParams(scheme, ParamsTypes.BaseParams));
        // Even with no live rows, the blank row is added first with an empty GUID.
        Assert.Equal("", Queries2.Params.getParams_DT(scheme, ParamsTypes.BaseParams, true).Rows[0]["GUID"]);
        Queries2.Schemes.RemoveScheme(scheme);
    }

    [Fact]
    public void FilesAndExport_OfAScheme()
    {
        string scheme = NewScheme("Q2 Export");
        NewAccount(scheme, NewGroup(scheme, "Sales"), "Anna");
        Queries2.Params.Save("", scheme, 1, ParamsTypes.Firmware, "", "a=1", -1, 0, false);
        // The file row is written straight through SQL2, with three bytes and a key of "", so it
        // gets a new GUID.
        Assert.True(SQL2.SaveRow(DB.GetTableName(dbTables.Files), new ArrayList { new SQL2.FieldValue("SchemeGUID", scheme),
            new SQL2.FieldValue("FileName", "logo.png"), new SQL2.FieldValue("FileSize", 3), new SQL2.FieldValue("FileBytes", new byte[] { 1, 2, 3 }) }, "GUID", "", false));

        DataTable files = Queries2.Files.GetFiles(scheme, true);
        Assert.Equal("logo.png", files.Rows[0]["FileName"]);
        Assert.Equal(new byte[] { 1, 2, 3 }, (byte[])files.Rows[0]["FileBytes"]);
        // Without bytes, the column list leaves FileBytes out entirely instead of returning it
        // empty.
        Assert.False(Queries2.Files.GetFiles(scheme, false).Columns.Contains("FileBytes"));

        var ds = new DataSet();
        // The export returns true because the scheme row exists. Each of the six tables then holds
        // one row: the scheme, its firmware params, the file, Sales, Anna, and the credential
        // reached through Anna's account.
        Assert.True(Queries2.ImportExport.ExportSchemes(ref ds, scheme));
        Assert.Equal(new[] { 1, 1, 1, 1, 1, 1 }, new[] { dbTables.Schemes, dbTables.Params, dbTables.Files, dbTables.Groups, dbTables.Accounts, dbTables.Credentials }
            .Select(t => ds.Tables[DB.GetTableName(t)].Rows.Count));
        // The exported set must serialize to a non-empty result.
        Assert.True(HelpersBrileVia.Data.SerializeDataset(ds, true, "EXPORT_KEY_PLACEHOLDER").Length > 0);
        Queries2.Schemes.RemoveScheme(scheme);
    }

    [Fact]
    public void Agents_NamesListAndSchemes()
    {
        string agent = HelpersBrileVia.Common.NewGUID(32);
        // The agent is written with IsSuperAdmin 0 and Deleted 0, so the names list, which skips
        // both kinds, includes it.
        Assert.True(SQL2.SaveRow(DB.GetTableName(dbTables.ninja_agents), new ArrayList { new SQL2.FieldValue("Firstname", "Paula"),
            new SQL2.FieldValue("Lastname", "Partner"), new SQL2.FieldValue("IsSuperAdmin", 0), new SQL2.FieldValue("Deleted", 0) }, "GUID", agent, false));
        // Name is the first and last name joined by a space.
        Assert.Equal("Paula Partner", Queries2.Agents.GetAgents_NamesList().Select($"GUID='{agent}'")[0]["Name"]);

        string scheme = NewScheme("Q2 Agent's scheme");
        NewScheme("Q2 Someone else's scheme");
        // Only the first scheme goes to the agent. The second exists so the listing can show that
        // it returns the agent's schemes alone.
        Assert.True(Queries2.Agents.UpdateSchemes(agent, scheme + ";"));
        DataSet ds = Queries2.Schemes.getSchemes(true, null, agent, false, true, "", 10, new XLicense.Lic(false, true, "").Brands, Path.GetTempPath());
        Assert.Equal(new[] { scheme }, ds.Tables["Schemes"].Rows.Cast<DataRow>().Select(r => (string)r["GUID"]));

        SQL2.DELETE_FROM_TABLE(DB.GetTableName(dbTables.ninja_agents), agent);
        // Both test schemes match this pattern, so one delete clears them.
        SQL2.DELETE_FROM_TABLE(Queries2.Schemes.dbTable, new System.Text.StringBuilder("Description LIKE 'Q2 %scheme'"));
    }

    [Fact]
    public void PollReload_ForASchemeAndForAGroup()
    {
        string scheme = NewScheme("Q2 Reload");
        string group = NewGroup(scheme, "Sales");
        string anna = NewAccount(scheme, group, "Anna");
        string bert = NewAccount(scheme, group, "Bert");
        string reloads = DB.GetTableName(dbTables.ninja_poll_reload);

        // With an empty group and account, one scheme-wide row is written, with AccountGUID "".
        Assert.True(Queries2.Polling.SetReloadPoll(scheme, "", "", 10));
        DataRow row = SQL2.SELECT_ROW_FROM_TABLE(reloads, scheme, "SchemeGUID");
        Assert.Equal("", row["AccountGUID"]);
        Assert.Equal(32, ((string)row["PollActionID"]).Length);
        // The limit is at least pollTimer minutes ahead. The lower bound of 9 leaves slack for the
        // time that passes before the check. The upper bound is wide because the maximum poll
        // timer of other valid schemes in the database can raise it.
        Assert.InRange((DateTime)row["PollDateLimit"], DateTime.Now.AddMinutes(9), DateTime.Now.AddDays(1000));

        // With a group, each of the group's accounts gets its own row under the call's shared
        // PollActionID.
        Assert.True(Queries2.Polling.SetReloadPoll(scheme, group, "", 10));
        Assert.Equal(1, SQL2.SELECT_COUNT_FROM_TABLE(reloads, $"AccountGUID='{anna}'"));
        Assert.Equal(1, SQL2.SELECT_COUNT_FROM_TABLE(reloads, $"AccountGUID='{bert}'"));

        // Both calls' rows carry the scheme's GUID, so one delete clears them.
        SQL2.DELETE_FROM_TABLE(reloads, scheme, "SchemeGUID");
        Queries2.Schemes.RemoveScheme(scheme);
    }

    [Fact]
    public void SchemesPage_ExistingValuesDeleteAndRestore()
    {
        // The apostrophe shows that ExistingValue sends the value as a parameter rather than
        // putting it in the SQL text.
        string scheme = NewScheme("Q2 O'Hara");
        // A foreign GUID sees the description as taken, while the scheme's own GUID excludes its
        // own row.
        Assert.True(Queries2.Common.ExistingValue(HelpersBrileVia.Common.NewGUID(32), dbTables.Schemes, "Description", "Q2 O'Hara", typeof(string)));
        Assert.False(Queries2.Common.ExistingValue(scheme, dbTables.Schemes, "Description", "Q2 O'Hara", typeof(string)));

        // SetAsDeleted and SetAsRestored only flip Deleted; the row stays in the table both times.
        Assert.True(Queries2.Common.SetAsDeleted(dbTables.Schemes, scheme, "GUID"));
        Assert.Equal(1, Count(dbTables.Schemes, $"GUID='{scheme}' AND Deleted=1"));
        Assert.True(Queries2.Common.SetAsRestored(dbTables.Schemes, scheme, "GUID"));
        Assert.Equal(1, Count(dbTables.Schemes, $"GUID='{scheme}' AND Deleted=0"));
        Queries2.Schemes.RemoveScheme(scheme);
    }
}
