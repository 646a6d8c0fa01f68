Imports System.Text.RegularExpressions

''' <summary>
''' One Site per test class, because xUnit shares a class fixture across all tests of a class.
''' Site.Start copies the assemblies, web.config and base_params.xml into a fresh temp folder and
''' hosts the page there.
''' </summary>
Public Class SiteFixture
    Public ReadOnly Site As Site = Site.Start()
End Class

''' <summary>The base params editor (~/temp_dev/readBaseParams.aspx) as a browser uses it, on MariaDB.</summary>
Public Class ReadBaseParamsTests
    Implements IClassFixture(Of SiteFixture)

    Private ReadOnly site As Site

    Public Sub New(fixture As SiteFixture)
        site = fixture.Site
        ' xUnit builds a new instance for every test, so each test starts from an emptied params
        ' row with no stored value or skip.
        site.ResetParams()
    End Sub

    Private Shared Function Checked(html As String, id As String) As Boolean
        ' The id must be the first attribute after "<input ", and checked="checked" must come
        ' later in the same tag.
        Return Regex.IsMatch(html, "<input id=""" & Regex.Escape(id) & """[^>]*checked=""checked""")
    End Function

    <Fact>
    Public Sub Save_StoresSkipListAndValues_NewMaxProxiesRebuildsAccountTabs()
        Dim html = site.Request(Nothing)
        Assert.Contains("<li>System</li>", html)
        Assert.Contains("<li>Account0</li>", html)
        Assert.DoesNotContain("<li>Account1</li>", html)
        ' With nothing stored, Language loads with its phonevalue radio chosen.
        Assert.True(Checked(html, "rad_skiplist_phonevalue_System_System_Language"))

        Dim form As New Form(html)
        ' MaxProxies 2 is what adds the Account1 tab once the save completes.
        form.SetField("System_System_MaxProxies", "2")
        form.SetField("skiplistgroup_System_System_Language", "ALWAYS")
        form.SetField("System_System_Language", "de")
        ' A ticked AdminPassword box is expected to land in the skip list as NEVER, like an ALWAYS
        ' radio.
        form.SetField("cbox_skiplist_System_System_AdminPassword", "on")
        form.SetField("System_System_AdminPassword", "secret")
        form.SetField("skiplistgroup_System_System_WelcomeText", "ALWAYS")
        ' The textarea's CR LF is expected back as "::" in the stored line.
        form.SetField("System_System_WelcomeText", "Hello" & vbCrLf & "there")
        html = site.Request(form.Save())
        Assert.True(html.Contains("Scheme params saved successfully"), html)
        Assert.Contains("<li>Account1</li>", html)

        ' The first stored line holds the skip list and each later line holds one value.
        Dim lines = Split(site.StoredParams(), Environment.NewLine)
        Assert.StartsWith("\SkipList=", lines(0))
        ' "\SkipList=" is 10 characters, so Substring(10) leaves the entries, which are joined by
        ' "::".
        Dim skips = Split(lines(0).Substring(10), "::")
        ' MaxProxies's skip radio was not set, yet the save is expected to store it as NEVER.
        Assert.Contains("\System\MaxProxies=NEVER", skips)
        Assert.Contains("\System\Language=NEVER", skips)
        Assert.Contains("\System\AdminPassword=NEVER", skips)
        Assert.Contains("\System\MaxProxies=2", lines)
        Assert.Contains("\System\Language=de", lines)
        Assert.Contains("\System\AdminPassword=secret", lines)
        Assert.Contains("\System\WelcomeText=Hello::there", lines)

        html = site.Request(Nothing)
        Assert.Contains("<li>Account1</li>", html)
        Assert.True(Checked(html, "rad_skiplist_always_System_System_Language"))
        Assert.Contains("<option selected=""selected"" value=""de"">", html)
        Assert.True(Checked(html, "cbox_skiplist_System_System_AdminPassword"))
        ' Form decodes the textarea and normalises its breaks to CR LF, so the reloaded value must
        ' equal what was posted.
        Assert.Equal("Hello" & vbCrLf & "there", New Form(html).Fields.First(Function(f) f.Key = "System_System_WelcomeText").Value)

        ' One account fewer than stored: the tabs are rebuilt without Account1.
        form = New Form(html)
        ' Starting from the reloaded form keeps every other stored field, so only the account
        ' count changes.
        form.SetField("System_System_MaxProxies", "1")
        html = site.Request(form.Save())
        Assert.True(html.Contains("Scheme params saved successfully"), html)
        Assert.DoesNotContain("<li>Account1</li>", html)
    End Sub

    <Fact>
    Public Sub SkipKinds_AreStoredAsTheirSkipValues_AndCheckTheirRadiosOnReload()
        ' Each skip kind is posted in its own group, and the expected stored value is given below.
        ' ALWAYS is stored as NEVER, DONTUSEIFEXISTS as EXISTS, USEIFDOESNOTEXISTS as NOTEXISTS,
        ' PHONEVALUE as ALWAYS, and DEFAULTVALUE unchanged.
        Dim form As New Form(site.Request(Nothing))
        form.SetField("skiplistgroup_AccountManagment_0_Accounts_Account_Displayname", "ALWAYS")
        form.SetField("AccountManagment_0_Accounts_Account_Displayname", "Ann")
        form.SetField("skiplistgroup_AccountManagment_0_Accounts_Account_Username", "DONTUSEIFEXISTS")
        form.SetField("AccountManagment_0_Accounts_Account_Username", "ann")
        form.SetField("skiplistgroup_AccountManagment_0_Accounts_Account_Domain", "USEIFDOESNOTEXISTS")
        form.SetField("AccountManagment_0_Accounts_Account_Domain", "sip.example.org")
        form.SetField("skiplistgroup_System_System_AutoUpdate", "PHONEVALUE")
        form.SetField("skiplistgroup_System_System_WelcomeText", "DEFAULTVALUE")
        site.Request(form.Save())

        Dim lines = Split(site.StoredParams(), Environment.NewLine)
        Dim skips = Split(lines(0).Substring(10), "::")
        Assert.Contains("\Accounts\Account_0\Displayname=NEVER", skips)
        Assert.Contains("\Accounts\Account_0\Username=EXISTS", skips)
        Assert.Contains("\Accounts\Account_0\Domain=NOTEXISTS", skips)
        Assert.Contains("\System\AutoUpdate=ALWAYS", skips)
        Assert.Contains("\System\WelcomeText=DEFAULTVALUE", skips)
        Assert.Contains("\Accounts\Account_0\Displayname=Ann", lines)
        Assert.Contains("\Accounts\Account_0\Domain=sip.example.org", lines)
        ' A PHONEVALUE field keeps no value line at all.
        Assert.DoesNotContain(lines, Function(l) l.StartsWith("\System\AutoUpdate="))
        ' A DEFAULTVALUE field keeps its line, with an empty value.
        Assert.Contains("\System\WelcomeText=", lines)

        Dim html = site.Request(Nothing)
        Assert.True(Checked(html, "rad_skiplist_always_AccountManagment_0_Accounts_Account_Displayname"))
        ' EXISTS reloads with the notexists radio chosen, and NOTEXISTS (asserted next) with the
        ' exists radio.
        Assert.True(Checked(html, "rad_skiplist_notexists_AccountManagment_0_Accounts_Account_Username"))
        Assert.True(Checked(html, "rad_skiplist_exists_AccountManagment_0_Accounts_Account_Domain"))
        Assert.True(Checked(html, "rad_skiplist_phonevalue_System_System_AutoUpdate"))
        Assert.True(Checked(html, "rad_skiplist_defaut_System_System_WelcomeText"))
    End Sub

    <Fact>
    Public Sub CustomLogin_SetNotInUseIsForcedOff_RememberNotTrueIsSkippedALWAYS()
        Dim form As New Form(site.Request(Nothing))
        For Each name In {"RequireDisplayname", "RequireIntUsername", "RememberUsername", "RememberPassword"}
            form.SetField("skiplistgroup_CustomLogin_Accounts_CustomLogin_" & name, "ALWAYS")
            ' Nothing removes RememberPassword's field, as an unticked box does.
            form.SetField("CustomLogin_Accounts_CustomLogin_" & name, If(name = "RememberPassword", Nothing, "on"))
        Next
        form.SetField("CustomLogin_Accounts_CustomLogin_UseAutoProvFetchURL", "on")
        site.Request(form.Save())

        Dim lines = Split(site.StoredParams(), Environment.NewLine)
        ' With UseAutoProvFetchURL on, RequireDisplayname is expected as 0 although posted "on",
        ' while RequireIntUsername keeps 1.
        Assert.Contains("\Accounts\CustomLogin\RequireDisplayname=0", lines)
        Assert.Contains("\Accounts\CustomLogin\RequireIntUsername=1", lines)
        Dim skips = Split(lines(0).Substring(10), "::")
        Assert.Contains("\Accounts\CustomLogin\RememberUsername=NEVER", skips)
        ' The unticked RememberPassword is expected skipped ALWAYS, with value 0, not NEVER.
        Assert.Contains("\Accounts\CustomLogin\RememberPassword=ALWAYS", skips)
        Assert.Contains("\Accounts\CustomLogin\RememberPassword=0", lines)

        form = New Form(site.Request(Nothing))
        form.SetField("CustomLogin_Accounts_CustomLogin_RequireDisplayname", "on")
        ' Turning UseAutoProvFetchURL off flips the expectation: RequireDisplayname is stored as 1
        ' and RequireIntUsername as 0.
        form.SetField("CustomLogin_Accounts_CustomLogin_UseAutoProvFetchURL", Nothing)
        site.Request(form.Save())
        lines = Split(site.StoredParams(), Environment.NewLine)
        Assert.Contains("\Accounts\CustomLogin\RequireDisplayname=1", lines)
        Assert.Contains("\Accounts\CustomLogin\RequireIntUsername=0", lines)
    End Sub

    <Fact>
    Public Sub CodecRank_EnablesPositiveCodes_DisablesNegative_ShowsTheRestAsInTheXml()
        Dim form As New Form(site.Request(Nothing))
        form.SetField("skiplistgroup_AccountManagment_0_Accounts_Account_AudioCodecRank", "ALWAYS")
        ' Codes are space-separated, and a minus sign marks a disabled code.
        form.SetField("AccountManagment_0_Accounts_Account_AudioCodecRank", "8 -3 18")
        site.Request(form.Save())

        Dim table = Regex.Match(site.Request(Nothing), "<table class=""tbl_codecs"">.*?</table>", RegexOptions.Singleline).Value
        ' Each codec input becomes its data-code plus "+" if its tag contains "checked" or "-" if
        ' not, in page order.
        Dim codecs = Regex.Matches(table, "<input[^>]*>").Cast(Of Match).Select(Function(m) Regex.Match(m.Value, "data-code=""(\d+)""").Groups(1).Value & If(m.Value.Contains("checked"), "+", "-"))
        ' 8 and 18 from the posted rank come checked, 3 comes unchecked and 9 comes checked. The
        ' four are expected in exactly this order.
        Assert.Equal({"8+", "9+", "18+", "3-"}, codecs)
    End Sub

End Class
