/*
 * Checks the Queries2 account and group calls against a live database. Each test builds a scheme
 * with groups and accounts through the base class's helpers, runs the calls, and checks the rows
 * with the returned tables, Count and direct SQL2 reads. It then removes what it made, so the
 * tests do not see each other's rows.
 */
using System.Collections;
using System.Data;
using System.Linq;
using AutoprovConsts;
using HelpersAutoprov;
using HelpersBrileVia;
using Xunit;

public class AccountsAndGroupsTests : Site
{
    /// <summary>
    /// The descriptions are sorted so the checks do not depend on the order in which the query
    /// returns rows.
    /// </summary>
    static string[] Descriptions(DataTable table)
    {
        return table.Rows.Cast<DataRow>().Select(row => (string)row["description"]).OrderBy(d => d).ToArray();
    }

    [Fact]
    public void Accounts_SaveListDuplicateCredentialsAndRemove()
    {
        string scheme = NewScheme("Accounts scheme");
        string group = NewGroup(scheme, "Sales");
        string anna = NewAccount(scheme, group, "Anna");
        // The trailing 1 marks Bert deleted, as the not-deleted listing below shows by returning
        // only Anna.
        NewAccount(scheme, group, "Bert", 1);
        // Saved again without password and deleted flag: the stored ones stay.
        Assert.True(Queries2.Accounts.Save(anna, scheme, group, 0, "Anna", Polls.none, "user", "", "", "", false, 1, false));

        // Listing by group includes deleted accounts, so both Anna and Bert come back.
        DataTable byGroup = Queries2.Accounts.getAccounts(scheme, group);
        Assert.Equal(new[] { "Anna", "Bert" }, Descriptions(byGroup));
        DataRow annaRow = byGroup.Select($"GUID='{anna}'")[0];
        // intPassword still holds the value stored when Anna was made, because the Save above
        // passed an empty password.
        Assert.Equal("secret", annaRow["intPassword"]);
        Assert.Equal(0, System.Convert.ToInt32(annaRow["Deleted"]));

        // With an empty group and the deleted filter on, only the scheme's live accounts are
        // listed, and the DataSet also carries a Polls table.
        DataSet bySchemeNotDeleted = Queries2.Accounts.getAccounts(scheme, "", false, true, "", HelpersBrileVia.Consts.Filter.Accounts.description);
        Assert.Equal(new[] { "Anna" }, Descriptions(bySchemeNotDeleted.Tables["Accounts"]));
        // Anna was saved with active 0, which reads back as boolActive false.
        Assert.False((bool)bySchemeNotDeleted.Tables["Accounts"].Rows[0]["boolActive"]);
        Assert.Equal("none", bySchemeNotDeleted.Tables["Polls"].Rows[0]["name"]);

        // The copy GUID has no account row; only its credentials are written.
        string copy = HelpersBrileVia.Common.NewGUID(32);
        Assert.True(Queries2.Accounts.DuplicateCredentials(new ArrayList { anna }, new ArrayList { copy }));
        // Anna's credential, with username Anna, now also exists under the copy GUID.
        Assert.Equal(1, Count(dbTables.Credentials, $"AccountGUID='{copy}' AND Username='Anna'"));

        // Removing a group's accounts also removes their credentials.
        Queries2.Accounts.RemoveAccounts_FromGroup(group);
        Assert.Equal(0, Count(dbTables.Accounts, $"GroupGUID='{group}'"));
        Assert.Equal(0, Count(dbTables.Credentials, $"AccountGUID='{anna}'"));

        // Carl has no group, so only the scheme-wide removal reaches him.
        string carl = NewAccount(scheme, "", "Carl");
        Queries2.Accounts.RemoveAccounts_FromScheme(scheme);
        Assert.Equal(0, Count(dbTables.Accounts, $"SchemeGUID='{scheme}'"));
        Assert.Equal(0, Count(dbTables.Credentials, $"AccountGUID='{carl}'"));
        // The copied credential belongs to no account, so neither removal touched it, and it is
        // deleted by hand.
        SQL2.DELETE_FROM_TABLE(DB.GetTableName(dbTables.Credentials), copy, "AccountGUID");
        Queries2.Schemes.RemoveScheme(scheme);
    }

    [Fact]
    public void Groups_SaveListDuplicateAndRemove()
    {
        string scheme = NewScheme("Groups scheme");
        string sales = NewGroup(scheme, "Sales");
        // Old is made deleted, to check which listings leave it out.
        NewGroup(scheme, "Old", 1);
        NewAccount(scheme, sales, "Anna");
        NewAccount(scheme, sales, "Bert", 1);

        // Passing true adds a blank first row with an empty GUID and description, and the deleted
        // Old group is left out.
        DataTable list = Queries2.Groups.getGroups(scheme, true);
        Assert.Equal("", list.Rows[0]["GUID"]);
        Assert.Equal(new[] { "", "Sales" }, Descriptions(list));

        // This listing returns the deleted Old group as well, while its Accounts table still
        // leaves out the deleted Bert.
        DataSet ds = Queries2.Groups.getGroups(scheme, false, true, "", HelpersBrileVia.Consts.Filter.Accounts.description);
        Assert.Equal(new[] { "Old", "Sales" }, Descriptions(ds.Tables["Groups"]));
        Assert.Equal(new[] { "Anna" }, Descriptions(ds.Tables["Accounts"]));
        Assert.Single(ds.Tables["Polls"].Rows);

        Assert.True(Queries2.Groups.duplicateGroup(sales));
        // The duplicate keeps the scheme and appends " (BIS)" to the description, which is how the
        // test finds its GUID.
        string copy = (string)SQL2.SELECT_ROW_FROM_TABLE(DB.GetTableName(dbTables.Groups), "Sales (BIS)", "description", $"SchemeGUID='{scheme}'")["GUID"];
        Assert.Equal(new[] { "Anna" }, Descriptions(Queries2.Accounts.getAccounts(scheme, copy)));
        DataRow copiedAccount = Queries2.Accounts.getAccounts(scheme, copy).Rows[0];
        // The copied account keeps CostUnit, and its credential is copied under the account's new
        // GUID.
        Assert.Equal("Anna", copiedAccount["CostUnit"]);
        Assert.Equal(1, Count(dbTables.Credentials, $"AccountGUID='{copiedAccount["GUID"]}' AND Username='Anna'"));

        // RemoveGroup deletes both the group and its accounts; the copy group is cleared by
        // RemoveScheme.
        Assert.True(Queries2.Groups.RemoveGroup(sales));
        Assert.Equal(0, Count(dbTables.Groups, $"GUID='{sales}'"));
        Assert.Equal(0, Count(dbTables.Accounts, $"GroupGUID='{sales}'"));
        Queries2.Schemes.RemoveScheme(scheme);
    }
}
