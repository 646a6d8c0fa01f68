using System;
using System.Collections.Generic;
using System.IO;
using System.Web;
using AutoprovConsts;
using HelpersAutoprov;
using HelpersBrileVia;
using Xunit;

/// <summary>
/// Joins the test to MariaDB as the site does: the DB connections in the application state and
/// the tables made by 003's CheckDB. Each test class derives from it, so each test joins first.
/// </summary>
public abstract class Site
{
    static bool tablesChecked;

    protected Site()
    {
        HttpContext.Current = new HttpContext(new HttpRequest("", "http://localhost/", ""), new HttpResponse(new StringWriter()));
        string connectionString = SQL2.BuildConnectionString_MYSQL(Environment.GetEnvironmentVariable("AUTOPROV_DB_HOST") ?? "127.0.0.1",
            3306, "autoprov_test", "autoprov", "autoprov", 15, false, true);
        HttpContext.Current.Application[SQL2.appVars_dbConnections] =
            new List<SQL2.DB_Connection> { new SQL2.DB_Connection(0, "test", SQL2.dbTypes.MySQL, connectionString) };
        if (!tablesChecked)
        {
            // A fallback server only checks the schema (the primary also seeds from App_Data).
            Queries.CheckDB.CheckDbTables(HelpersAutoprov.XLicense.Enums.ServerType.Fallback, false, false);
            tablesChecked = true;
        }
    }

    /// <summary>Saves an active phone scheme and returns its GUID.</summary>
    protected static string NewScheme(string description, int pollTimer = 0, DateTime? validUntil = null, int isBrand = 0, int deleted = 0)
    {
        string guid = HelpersBrileVia.Common.NewGUID(32);
        Assert.True(Queries2.Schemes.Save(guid, description, 1, isBrand, HelpersBrileVia.Common.NewGUID(32), 0, pollTimer, 0, Polls.none, 1,
            "6.7.12/6.7.12", 0, "", 0, validUntil ?? new DateTime(1899, 12, 31), 0, 0, 0, 0, fetchUrlSequence.PrimaryFirst, deleted, true));
        return guid;
    }

    protected static string NewGroup(string schemeGUID, string description, int deleted = 0)
    {
        string guid = HelpersBrileVia.Common.NewGUID(32);
        Assert.True(Queries2.Groups.Save(guid, schemeGUID, 1, description, 0, Polls.none, "", deleted, true));
        return guid;
    }

    /// <summary>Saves an account (its cost unit is its description) with one credentials row and returns its GUID.</summary>
    protected static string NewAccount(string schemeGUID, string groupGUID, string description, int deleted = 0)
    {
        string guid = HelpersBrileVia.Common.NewGUID(32);
        Assert.True(Queries2.Accounts.Save(guid, schemeGUID, groupGUID, 1, description, Polls.none, "user", "secret", "", description, true, deleted, true));
        var credentials = new System.Collections.ArrayList
        {
            new SQL2.FieldValue("AccountGUID", guid), new SQL2.FieldValue("CredentialsIndex", 0), new SQL2.FieldValue("Username", description)
        };
        Assert.True(SQL2.SaveRow(DB.GetTableName(dbTables.Credentials), credentials, "GUID", "", false));
        return guid;
    }

    protected static int Count(dbTables table, string condition)
    {
        return SQL2.SELECT_COUNT_FROM_TABLE(DB.GetTableName(table), condition);
    }
}
