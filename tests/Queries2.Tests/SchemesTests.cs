/*
 * Checks the Queries2 scheme calls against a live database. This covers listing with a licence's
 * brands and lookup tables, and duplication at three depths. It also covers removal of everything
 * tied to a scheme, the brand toggle and poll timers, the alpha index filter, and setup templates
 * read from exes compiled on the fly. Each test removes the schemes it made.
 */
using System;
using System.CodeDom.Compiler;
using System.Collections;
using System.Data;
using System.IO;
using System.Linq;
using AutoprovConsts;
using HelpersAutoprov;
using HelpersBrileVia;
using Xunit;

public class SchemesTests : Site
{
    /// <summary>
    /// Brand 7 is enabled and brand 8 is not, so the listings and templates should show only
    /// Q2Brand.
    /// </summary>
    static XLicense.Lic License()
    {
        var license = new XLicense.Lic(false, true, "");
        license.Brands.Add(new XLicense.LicBrand { BrandID = 7, BrandName = "Q2Brand", Enabled = true });
        license.Brands.Add(new XLicense.LicBrand { BrandID = 8, BrandName = "Q2Off", Enabled = false });
        return license;
    }

    /// <summary>
    /// Passing false and a GUID list limits the listing to those schemes; deletedSchemes and the
    /// alpha index vary per test.
    /// </summary>
    static DataSet ListOf(ArrayList schemes, bool deletedSchemes, string alphaIndex)
    {
        return Queries2.Schemes.getSchemes(false, schemes, "", false, deletedSchemes, alphaIndex, 10, License().Brands, Path.GetTempPath());
    }

    static string[] Descriptions(DataSet ds)
    {
        return ds.Tables["Schemes"].Rows.Cast<DataRow>().Select(row => (string)row["Description"]).OrderBy(d => d).ToArray();
    }

    [Fact]
    public void Schemes_SaveListDuplicateAndRemove()
    {
        string office = NewScheme("Q2 Office", 15);
        NewAccount(office, NewGroup(office, "Sales"), "Anna");
        // An account whose group is deleted is not copied with the accounts.
        NewAccount(office, NewGroup(office, "Gone", 1), "Ghost");
        // Params of type Scheme are copied by every depth of duplication below.
        Assert.True(Queries2.Params.Save("", office, 1, ParamsTypes.Scheme, "", "a=1", -1, 0, false));
        Assert.True(SQL2.SaveRow(DB.GetTableName(dbTables.Files), new ArrayList { new SQL2.FieldValue("SchemeGUID", office),
            new SQL2.FieldValue("FileName", "a.cfg"), new SQL2.FieldValue("FileBytes", new byte[] { 1 }) }, "GUID", "", false));

        DataSet forAgent = ListOf(new ArrayList { office }, true, "");
        DataRow row = forAgent.Tables["Schemes"].Rows.Cast<DataRow>().Single();
        Assert.Equal("Q2 Office", row["Description"]);
        Assert.Equal("6.7.12/6.7.12", row["SetupTemplate"]);
        Assert.True((bool)row["boolActive"]);
        Assert.False((bool)row["hasAlternativeSetupTemplate"]);
        Assert.Equal("", row["ShowParams"]);
        // Only the enabled brand is offered in the Brands table.
        Assert.Equal(new[] { "Q2Brand" }, forAgent.Tables["Brands"].Rows.Cast<DataRow>().Select(r => (string)r["name"]));
        // The PollTimer lookup names the value 20 as 20", and FetchUrlSequences names the value 1
        // FallbackFirst.
        Assert.Equal("20\"", forAgent.Tables["PollTimer"].Select("value=20")[0]["name"]);
        Assert.Equal("FallbackFirst", forAgent.Tables["FetchUrlSequences"].Select("value=1")[0]["name"]);
        Assert.True(forAgent.Tables.Contains("Polls") && forAgent.Tables.Contains("SetupTemplates"));
        // With true and no list, every scheme is listed, including the one just made.
        DataSet all = Queries2.Schemes.getSchemes(true, null, "", false, true, "", 10, License().Brands, Path.GetTempPath());
        Assert.Single(all.Tables["Schemes"].Select($"GUID='{office}'"));

        string paramsOnly = "", withGroups = "", withAccounts = "";
        // Each call fills the ref with the copy's GUID. The two flags add groups, and then
        // accounts with their credentials.
        Assert.True(Queries2.Schemes.duplicateScheme(office, ref paramsOnly, false, false));
        Assert.True(Queries2.Schemes.duplicateScheme(office, ref withGroups, true, false));
        Assert.True(Queries2.Schemes.duplicateScheme(office, ref withAccounts, true, true));
        // The copy's description gets " [DUPL]" appended, and its poll timer of 15 is kept.
        Assert.Equal("Q2 Office [DUPL]", SQL2.SELECT_ROW_FROM_TABLE(Queries2.Schemes.dbTable, paramsOnly)["Description"]);
        Assert.Equal(15, Queries2.Schemes.GetPollTimer(paramsOnly));
        foreach (string copy in new[] { paramsOnly, withGroups, withAccounts })
        {
            Assert.Equal("a=1", Queries2.Params.getParams(copy, ParamsTypes.Scheme));
            Assert.Single(Queries2.Files.GetFiles(copy, false).Rows);
        }
        // Office has Sales and the deleted Gone, but only one group is copied. The same holds for
        // accounts: Ghost is not copied.
        Assert.Equal(new[] { 0, 1, 1 }, new[] { paramsOnly, withGroups, withAccounts }.Select(s => Count(dbTables.Groups, $"SchemeGUID='{s}'")));
        Assert.Equal(new[] { 0, 0, 1 }, new[] { paramsOnly, withGroups, withAccounts }.Select(s => Count(dbTables.Accounts, $"SchemeGUID='{s}'")));
        DataRow copiedAccount = SQL2.SELECT_ROW_FROM_TABLE(DB.GetTableName(dbTables.Accounts), withAccounts, "SchemeGUID");
        Assert.Equal("Anna", copiedAccount["CostUnit"]);
        // The copied account keeps its credential under its new GUID.
        Assert.Equal(1, Count(dbTables.Credentials, $"AccountGUID='{copiedAccount["GUID"]}'"));

        foreach (string scheme in new[] { office, paramsOnly, withGroups, withAccounts })
        {
            // RemoveScheme clears the scheme's groups, accounts, params and files along with the
            // scheme row.
            Assert.True(Queries2.Schemes.RemoveScheme(scheme));
            foreach (dbTables table in new[] { dbTables.Groups, dbTables.Accounts, dbTables.Params, dbTables.Files })
                Assert.Equal(0, Count(table, $"SchemeGUID='{scheme}'"));
            Assert.Equal(0, Count(dbTables.Schemes, $"GUID='{scheme}'"));
        }
    }

    [Fact]
    public void Schemes_ToggleBrandAndPollTimer()
    {
        string scheme = NewScheme("Q2 Toggle", 25);
        Assert.True(Queries2.Schemes.ToggleIsBrand(scheme));
        Assert.Equal(1, Count(dbTables.Schemes, $"GUID='{scheme}' AND isBrand=1"));
        Assert.True(Queries2.Schemes.ToggleIsBrand(scheme));
        Assert.Equal(1, Count(dbTables.Schemes, $"GUID='{scheme}' AND isBrand=0"));
        Assert.Equal(25, Queries2.Schemes.GetPollTimer(scheme));
        // An unknown scheme gives a poll timer of 0.
        Assert.Equal(0, Queries2.Schemes.GetPollTimer("no such scheme"));
        Queries2.Schemes.RemoveScheme(scheme);
    }

    [Fact]
    public void MaxPollTimer_CountsValidActivePhoneSchemesOnly()
    {
        // Rows left from earlier runs are cleared first, so the maximum depends only on the
        // schemes made here.
        SQL2.DELETE_FROM_TABLE(Queries2.Schemes.dbTable, new System.Text.StringBuilder("pollTimer>=90000"));
        var schemes = new[]
        {
            NewScheme("Q2 never expires", 90001),
            NewScheme("Q2 valid today", 90002, DateTime.Today),
            NewScheme("Q2 expired", 90005, DateTime.Today.AddDays(-1)),
            NewScheme("Q2 brand", 90006, isBrand: 1),
            NewScheme("Q2 deleted", 90007, deleted: 1),
        };
        // The 90002 scheme wins: expiring today still counts, while the expired, brand and deleted
        // schemes are skipped. That leaves 90001 and 90002, and the larger is 90002.
        Assert.Equal(90002, Queries2.Schemes.GetMaxPollTimer());
        foreach (string scheme in schemes)
            Queries2.Schemes.RemoveScheme(scheme);
    }

    [Fact]
    public void SchemesList_AlphaIndexAndDeletedRows()
    {
        var schemes = new ArrayList { NewScheme("Q2alpha"), NewScheme("Bravo"), NewScheme("bingo"), NewScheme("Beta gone", deleted: 1) };
        // When the flag is false, the deleted Beta gone is included. The B index also matches
        // bingo, so the LIKE ignores case here, and Q2alpha is left out.
        Assert.Equal(new[] { "Beta gone", "bingo", "Bravo" }, Descriptions(ListOf(schemes, false, "B")));
        // When the flag is true, the deleted row is left out.
        Assert.Equal(new[] { "bingo", "Bravo" }, Descriptions(ListOf(schemes, true, "B")));
        Assert.Equal(4, ListOf(schemes, false, "").Tables["Schemes"].Rows.Count);
        // Only the agent's schemes, none when it has none.
        Assert.Empty(ListOf(new ArrayList(), false, "").Tables["Schemes"].Rows);
        foreach (string scheme in schemes)
            Queries2.Schemes.RemoveScheme(scheme);
    }

    /// <summary>
    /// Builds a tiny exe whose product version is the given version and whose file version adds
    /// ".1".
    /// </summary>
    static void CompileExe(string path, string version)
    {
        string output = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") + ".exe");
        string source = $"[assembly: System.Reflection.AssemblyInformationalVersion(\"{version}\")]"
            + $"[assembly: System.Reflection.AssemblyFileVersion(\"{version}.1\")] class P {{ static void Main() {{ }} }}";
        CompilerResults result = new Microsoft.CSharp.CSharpCodeProvider().CompileAssemblyFromSource(
            new CompilerParameters { GenerateExecutable = true, OutputAssembly = output }, source);
        Assert.False(result.Errors.HasErrors);
        File.Copy(output, path, true);
        File.Delete(output);
    }

    [Fact]
    public void SetupTemplates_FromTheTemplatesFolder_NewestFirst()
    {
        string folder = "C:\\NinjaAutoprovAppData\\Templates\\";
        Directory.CreateDirectory(folder);
        // The files are two Q2Brand exes named in different cases, an exe without a version
        // resource, a text file, and an exe of the disabled brand.
        string[] files = { "Q2BrandSetup_a.exe", "q2brandSetup_b.exe", "Q2Brand_noversion.exe", "Q2Brand_readme.txt", "Q2Off_setup.exe" };
        CompileExe(Path.Combine(folder, files[0]), "6.9.4");
        CompileExe(Path.Combine(folder, files[1]), "6.10.1");
        File.WriteAllText(Path.Combine(folder, files[2]), "no version resource");
        File.WriteAllText(Path.Combine(folder, files[3]), "");
        CompileExe(Path.Combine(folder, files[4]), "7.0.0");

        var templates = Queries2.Schemes.GetSetupTemplates(License().Brands);
        // Newest comes first by weighted version: 6.10.1 gives 6010001, which beats 6.9.4 at
        // 6009004. The exe without a version comes last with "". The text file and the disabled
        // brand's exe are left out.
        Assert.Equal(new[] { "6.10.1", "6.9.4", "" }, templates.Select(t => t.Version));
        // Build is the file version, the product version plus ".1".
        Assert.Equal("6.10.1.1", templates[0].Build);
        Assert.Equal(6010001, templates[0].IntSoftwareVersion);
        Assert.All(templates, t => Assert.Equal(7, t.BrandID));
        // The lower-case q2brand file still matched the brand name.
        Assert.EndsWith(files[1], templates[0].FilePath);
        foreach (string file in files)
            File.Delete(Path.Combine(folder, file));
    }
}
