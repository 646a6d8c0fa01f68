Imports System.Collections.Specialized
Imports HelpersBrileVia

''' <summary>A phone's poll request, read with the brand salts and profiles the site caches.</summary>
Public Class PollTests

    <Fact>
    Public Sub Poll_DecryptsWithTheBrandSalt_AndFindsTheProfile_OfTheCachedPollData()
        SyncSites.StartSite(SyncSites.PrimaryDb, SyncSites.PrimaryLicense(""))
        Dim scheme As String = HelpersBrileVia.Common.NewGUID(32), group As String = HelpersBrileVia.Common.NewGUID(32)
        SQL2.SaveRow("ninja_schemes", New ArrayList From {New SQL2.FieldValue("active", 1), New SQL2.FieldValue("isBrand", 1), New SQL2.FieldValue("Description", "brand")}, "GUID", scheme, False)
        ' The paramsType 9 row carries the brand's salt line, which Poll must report as SaltKey;
        ' the paramsType 0 row below becomes the profile's ConfigParams.
        SQL2.SaveRow("ninja_params", New ArrayList From {New SQL2.FieldValue("SchemeGUID", scheme), New SQL2.FieldValue("active", 1), New SQL2.FieldValue("paramsType", 9), New SQL2.FieldValue("params", "\WebApp\ParamSalt=brand-salt")}, "GUID", "", False)
        SQL2.SaveRow("ninja_params", New ArrayList From {New SQL2.FieldValue("SchemeGUID", scheme), New SQL2.FieldValue("active", 1), New SQL2.FieldValue("paramsType", 0), New SQL2.FieldValue("params", "\Phone\Name=x")}, "GUID", "", False)
        SQL2.SaveRow("ninja_groups", New ArrayList From {New SQL2.FieldValue("SchemeGUID", scheme), New SQL2.FieldValue("active", 1)}, "GUID", group, False)
        ' The account ties scheme and group together; the cached PollAccounts table is checked for
        ' this group at the end.
        SQL2.SaveRow("ninja_accounts", New ArrayList From {New SQL2.FieldValue("SchemeGUID", scheme), New SQL2.FieldValue("GroupGUID", group), New SQL2.FieldValue("active", 1)}, "GUID", "", False)
        ' The caches are loaded only after every row is saved, so that what they read can include
        ' these rows.
        For Each varName As String In {"Application_PollData", "Application_BrandParamSalts", "Application_Profiles"}
            Application.SetApplicationGlobalVariable(varName, True)
        Next
        Dim ninja As New NinjaTools.NinjaComTools
        ' lic and aid are encrypted with the brand salt, not with the site salt given to Poll, so
        ' the decrypted values below show that Poll chose the salt of the scheme in sch.
        Dim query As New NameValueCollection From {{"lic", ninja.EncryptString("4711", "brand-salt")}, {"sch", scheme}, {"acc", "a1"},
                                                   {"aid", ninja.EncryptString("BA1245070000", "brand-salt")}, {"lcid", "1031"}, {"sc", "1"}}

        Dim poll As New IncomingParams.Poll(query, "site-salt")

        Assert.Equal("brand-salt", poll.SaltKey)
        Assert.Equal("4711", poll.LICID)
        Assert.Equal("BA1245070000", poll.LicenseKey)
        Assert.Equal(1031, poll.LCID)
        ' The query's sc=1 comes back as SecureCrypt being True.
        Assert.True(poll.SecureCrypt)
        Assert.Equal("\Phone\Name=x", poll.Profile.ConfigParams)
        Assert.Equal(scheme, Profiles.GetSchemes.Single.GUID)
        Dim pollData As DataSet = Application.GetApplicationGlobalVariable("Application_PollData")
        Assert.Equal(group, pollData.Tables("PollAccounts").Rows(0)("GroupGUID"))
        Assert.Equal(32, Queries.GlobalQueries.GetFirstAgentGUID.Length)
    End Sub

    <Fact>
    Public Sub PollData_ReloadsOnlyOfLoadedSchemes()
        SyncSites.StartSite(SyncSites.PrimaryDb, SyncSites.PrimaryLicense(""))
        For Each active As Integer In {1, 0}
            Dim scheme As String = HelpersBrileVia.Common.NewGUID(32)
            SQL2.SaveRow("ninja_schemes", New ArrayList From {New SQL2.FieldValue("active", active), New SQL2.FieldValue("Description", "s" & active)}, "GUID", scheme, False)
            ' Both reload rows are alike apart from their scheme's active flag, each with a limit
            ' a day ahead; only the row of the active scheme, "r1", is expected back.
            SQL2.SaveRow("ninja_poll_reload", New ArrayList From {New SQL2.FieldValue("SchemeGUID", scheme), New SQL2.FieldValue("PollActionID", "r" & active), New SQL2.FieldValue("PollDateLimit", Now.AddDays(1))}, "GUID", "", False)
        Next

        Dim reloads As DataTable = Queries.GlobalQueries.GetPollData().Tables("PollReloads")

        ' Single fails if the inactive scheme's row came back as well.
        Assert.Equal("r1", reloads.Rows.Cast(Of DataRow).Single()("PollActionID"))
    End Sub

    <Fact>
    Public Sub SetAprSkipValue_AddsANewName_AndSetsOneOfAnyCase()
        ' The skip list is a single param whose value joins name=VALUE entries with "::".
        Dim aprParams As New List(Of PhoneParams.AprParam) From {New PhoneParams.AprParam("\SkipList", "\A\B=NEVER")}
        ' "\a\b" matches the stored "\A\B" regardless of case, and only its value changes while
        ' the stored name keeps its casing; "\C" is new and is appended at the end.
        PhoneParams.SetAprSkipValue(aprParams, "\a\b", Enums.SkipListValue.Always)
        PhoneParams.SetAprSkipValue(aprParams, "\C", Enums.SkipListValue.Exists)
        Assert.Equal("\A\B=ALWAYS::\C=EXISTS", PhoneParams.GetAprParamValue(aprParams, "\SkipList"))
    End Sub

    ''' <summary>
    ''' In these cases "123-0000" is cut to "123" while "123-0007" is kept whole, and both put
    ''' "123", the part before the last dash, into left; "123" has no dash and leaves left as it
    ''' was.
    ''' </summary>
    <Theory>
    <InlineData("123-0000", "123", "123")>
    <InlineData("123-0007", "123-0007", "123")>
    <InlineData("123", "123", "old")>
    Public Sub ParseLICID_SplitsAtTheLastDash(licid As String, expected As String, expectedLeft As String)
        ' left starts as "old" so the case without a dash can show that ParseLICID does not write
        ' it.
        Dim left As String = "old"
        HelpersAutoprov.LICID.ParseLICID(licid, left)
        Assert.Equal(expected, licid)
        Assert.Equal(expectedLeft, left)
    End Sub

End Class
