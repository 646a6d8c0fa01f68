Imports System.Net

''' <summary>The schemes page (~/editor/phone_params/schemes.aspx) through the site, signed in as an agent of the agents table.</summary>
Public Class SchemesTests

    Private Const PagePath As String = "editor/phone_params/schemes.aspx"
    ''' <summary>
    ''' Site.Current, unlike SetupBuilder, creates no tools or templates; the schemes page needs
    ''' none.
    ''' </summary>
    Private Shared ReadOnly Db As Site = Site.Current

    Shared Sub New()
        ' The LIKE pattern also removes g006b, g006n and g006d, which the tests create, before the
        ' super admin g006 is saved again.
        Db.Execute("DELETE FROM ninja_agents WHERE LoginName LIKE 'g006%'")
        Db.SaveRow("ninja_agents", New Dictionary(Of String, Object) From {{"GUID", "a006a006a006a006a006a006a006a006"}, {"Active", 1}, {"IsSuperAdmin", 1}, {"Rights", ""}, {"Schemes", ""},
                                                                             {"LoginName", "g006"}, {"LoginPsw", "pw006"}, {"Firstname", "G"}, {"Lastname", "Six"}, {"Email", ""}, {"Deleted", 0}})
    End Sub

    ''' <summary>A signed-in browser on the page, showing the schemes whose description starts with prefix (none left from before), the site unlicensed.</summary>
    Private Shared Function Open(prefix As String) As Browser
        Db.UseLicence(Nothing)
        ' Each test uses its own description prefix (Q6L, Q6A, Q6C and so on), so clearing only
        ' that prefix keeps one test's rows out of another's.
        Db.Execute(String.Format("DELETE FROM ninja_schemes WHERE Description LIKE '{0}%'", prefix))
        Dim b As New Browser
        b.SignIn("g006", "pw006")
        Return b
    End Function

    Private Shared Function Scheme(description As String) As DataRow
        Dim t = Db.Query(String.Format("SELECT * FROM ninja_schemes WHERE Description='{0}'", description))
        ' Only an exact description matches; the tests use Nothing from this function to check
        ' that a row was never saved or has been removed.
        Return If(t.Rows.Count = 0, Nothing, t.Rows(0))
    End Function

    <Fact>
    Public Sub NotSignedIn_LandsOnErrorPage()
        Dim r = New Browser().Get(PagePath)
        Assert.Equal(302, r.Status)
        Assert.Equal("/editor/builder/error.aspx", r.Headers("Location"))
        ' A fresh browser is used again so that the error page is seen without a session.
        Assert.Contains("You are not signed in", New Browser().Get("editor/builder/error.aspx").Html)
    End Sub

    <Fact>
    Public Sub AgentWithoutTheSchemesRights_SeesTheNoRightsText_WithTheRightsThePage()
        For Each rights In {"", "1"}
            Dim r = Browser.SignInAgent("a006a006a006a006a006a006a006a009", "g006n", rights).Get(PagePath)
            Assert.Equal(200, r.Status)
            Assert.Equal(rights = "", r.Html.Contains("You are not allowed to see this page!"))
            ' The grid is rendered only when the rights are present, and the no-rights text only
            ' when they are absent.
            Assert.Equal(rights <> "", r.Html.Contains("id=""ctl00_cph_01_rGrid"""))
        Next
    End Sub

    <Fact>
    Public Sub ListsPagesAndFiltersByIndexAndAgent()
        Dim b = Open("Q6L")
        ' There are 25 schemes numbered 01 to 25; at 20 rows a page, page 1 ends at "Q6L 20" and
        ' page 2 holds 21 to 25, which gives "Page 1 of 2".
        Dim guids = Enumerable.Range(1, 25).Select(Function(i) Db.AddScheme(String.Format("Q6L {0:00}", i), "q6lphone" & i)).ToList
        ' This agent is not a super admin and owns guids(2) and guids(3), the zero-based third and
        ' fourth schemes, so filtering by it must show Q6L 03 and Q6L 04 only.
        Db.SaveRow("ninja_agents", New Dictionary(Of String, Object) From {{"GUID", "a006a006a006a006a006a006a006a007"}, {"Active", 1}, {"IsSuperAdmin", 0}, {"Rights", ""}, {"Schemes", guids(2) & ";" & guids(3)},
                                                                           {"LoginName", "g006b"}, {"LoginPsw", "-"}, {"Firstname", "Agent"}, {"Lastname", "Q6L"}, {"Email", ""}, {"Deleted", 0}})
        b.Get(PagePath, "alphaIndex=Q6L")
        Assert.Contains("Q6L 01", b.Html)
        Assert.Contains("Q6L 20", b.Html)
        Assert.DoesNotContain("Q6L 21", b.Html)
        Assert.Contains("Page 1 of 2", b.Html)
        ' A double-encoded "&amp;nbsp;" in the page would show literally in the browser.
        Assert.DoesNotContain("&amp;nbsp;", b.Html)
        Assert.Contains("alphaIndex=B""", b.Html)

        b.ClickLink("Page_2")
        Assert.Contains("Q6L 25", b.Html)
        Assert.DoesNotContain("Q6L 01", b.Html)

        b.SetField("dd_Agents", "a006a006a006a006a006a006a006a007")
        ' This posts the form as the dropdown's own postback would, naming its full field name as
        ' the event target.
        b.SetField("__EVENTTARGET", b.Name("dd_Agents"))
        b.Post("__EVENTARGUMENT", "")
        Assert.Contains("Q6L 03", b.Html)
        Assert.Contains("Q6L 04", b.Html)
        Assert.DoesNotContain("Q6L 05", b.Html)
        ' The agent is removed here so it is not left in the agents list; the static constructor's
        ' LIKE also catches it if the test stops early.
        Db.Execute("DELETE FROM ninja_agents WHERE LoginName='g006b'")
    End Sub

    <Fact>
    Public Sub AddsAndEditsAScheme()
        Dim b = Open("Q6A")
        b.Get(PagePath, "alphaIndex=Q6A")
        b.Click("btn_InitInsert")
        b.SetField("Insert$TB_Description", "Q6A new")
        b.SetField("Insert$TB_maxLicences", "5")
        ' No phone ID is typed, yet the saved row must carry a 32-character phoneId.
        b.Click("PerformInsertButton")
        Dim row = Scheme("Q6A new")
        Assert.NotNull(row)
        Assert.Equal(5, CInt(row("maxLicences")))
        Assert.Equal(32, CStr(row("phoneId")).Length)

        ' The "$TB_Description" suffix matches the edit row's field, since the insert row is gone
        ' after the insert.
        b.Click(b.ItemOf("Q6A new") & "$EditButton")
        b.SetField("$TB_Description", "Q6A edited")
        b.SetField("$tBox_validUntil", "2031-01-31")
        b.Click("UpdateButton")
        row = Scheme("Q6A edited")
        ' Only the date part is compared, whatever time the column returns.
        Assert.Equal(New Date(2031, 1, 31), CDate(row("validUntil")).Date)
    End Sub

    <Fact>
    Public Sub RefusesEachBadInputWithItsMessage()
        Dim b = Open("Q6C")
        Db.AddScheme("Q6C taken", "q6ctaken")
        b.Get(PagePath, "alphaIndex=Q6C")
        b.Click("btn_InitInsert")
        ' Each tuple is a field suffix, a bad value and the message expected for it.
        Dim cases As New List(Of Tuple(Of String, String, String))
        cases.Add(Tuple.Create("TB_Description", "", "The description is empty."))
        cases.Add(Tuple.Create("TB_Description", "Q6C taken", "This description is already used by another scheme."))
        cases.Add(Tuple.Create("TB_phoneId", "", "The phone ID is empty."))
        cases.Add(Tuple.Create("TB_phoneId", "q6ctaken", "This phone ID is already used by another scheme."))
        cases.Add(Tuple.Create("TB_maxLicences", "12a", "Max. licences must be a whole number."))
        cases.Add(Tuple.Create("tBox_validUntil", "31.02.2031", "The date is not valid."))
        For Each c In cases
            b.SetField("Insert$TB_Description", "Q6C new")
            b.SetField("Insert$" & c.Item1, c.Item2)
            b.Click("PerformInsertButton")
            Assert.Contains(c.Item3, b.Html)
            ' After each refusal the insert row must still be open, so the next case posts into
            ' the same form.
            Assert.NotNull(b.ItemOf("Insert"))
            ' The phone ID is left as "q6cnew", because an empty phone ID would add its own error
            ' to every case that follows; other fields are cleared.
            b.SetField("Insert$" & c.Item1, If(c.Item1 = "TB_phoneId", "q6cnew", ""))
        Next
        ' No case may have saved the scheme.
        Assert.Null(Scheme("Q6C new"))
    End Sub

    <Fact>
    Public Sub DescriptionAndSetupTemplateStayTextInThePageAndItsScripts()
        Dim b = Open("Q6X")
        Dim guid = Db.AddScheme("Q6X <b>""it's""</b>", "q6xphone")
        ' The doubled apostrophe is SQL escaping, so the stored template is 6.7'12</script>.
        Db.Execute("UPDATE ninja_schemes SET SetupTemplate='6.7''12</script>' WHERE GUID='" & guid & "'")
        b.Get(PagePath, "alphaIndex=Q6X")
        ' Neither the markup nor the closing script tag may appear raw in the page.
        Assert.DoesNotContain("<b>", b.Html)
        Assert.DoesNotContain("12</script>", b.Html)
        Dim encoded = "Q6X &lt;b&gt;&quot;it&#39;s&quot;&lt;/b&gt;"
        ' The page is decoded once and still shows entities, so inside the script attribute the
        ' description must be encoded twice.
        Assert.Contains(String.Format("showDuplicateScheme('{0}', '{1}')", guid, encoded), WebUtility.HtmlDecode(b.Html))
        b.Click(b.ItemOf(encoded) & "$EditButton")
        Assert.Contains("savedSetupTemplate='6.7\u002712\u003c/script\u003e'", b.Html)
    End Sub

    <Fact>
    Public Sub DeletesRestoresAndRemoves()
        Dim b = Open("Q6D")
        Dim guid = Db.AddScheme("Q6D one", "q6done")
        b.Get(PagePath, "alphaIndex=Q6D")
        b.Click(b.ItemOf("Q6D one") & "$COMMAND_Delete")
        ' The first delete only sets the Deleted flag and marks the row, so the row stays in the
        ' list.
        Assert.Equal(1, CInt(Scheme("Q6D one")("Deleted")))
        Assert.Contains("rgRowDeleted", b.Html)

        ' A second delete on a deleted row restores it.
        b.Click(b.ItemOf("Q6D one") & "$COMMAND_Delete")
        Assert.Equal(0, CInt(Scheme("Q6D one")("Deleted")))

        b.Click(b.ItemOf("Q6D one") & "$COMMAND_Delete")
        ' Remove follows a fresh delete, and it takes the row out of the DB and the page.
        b.Click(b.ItemOf("Q6D one") & "$COMMAND_Remove")
        Assert.Null(Scheme("Q6D one"))
        Assert.DoesNotContain("Q6D one", b.Html)
    End Sub

    <Fact>
    Public Sub DuplicatesParamsGroupsAndAccounts()
        Dim b = Open("Q6U")
        ' Method 1 copies neither groups nor accounts, 2 copies the groups only and 3 copies both,
        ' as the expected counts show; the copy's description gains " [DUPL]".
        For method As Integer = 1 To 3
            Dim source = Db.AddScheme("Q6U " & method, "q6uphone" & method)
            Db.AddGroupAndAccount(source)
            ' The page is fetched again on each pass so the form includes the scheme just added.
            b.Get(PagePath, "alphaIndex=Q6U")
            b.SetField("hid_ExportSchemeGUID", source)
            b.SetField("rad_DuplicateScheme", CStr(method))
            b.Click("btn_DuplicateScheme")
            Assert.Contains("The scheme has been duplicated.", b.Html)
            Dim copy = Scheme("Q6U " & method & " [DUPL]")
            Dim groups = Db.Query("SELECT COUNT(*) FROM ninja_groups WHERE SchemeGUID='" & CStr(copy("GUID")) & "'").Rows(0)(0)
            Dim accounts = Db.Query("SELECT COUNT(*) FROM ninja_accounts WHERE SchemeGUID='" & CStr(copy("GUID")) & "'").Rows(0)(0)
            Assert.Equal(If(method = 1, 0, 1), CInt(groups))
            Assert.Equal(If(method = 3, 1, 0), CInt(accounts))
        Next
    End Sub

    <Fact>
    Public Sub ExportsCopiesGuidAndSendsMessage()
        Dim b = Open("Q6E")
        Dim guid = Db.AddScheme("Q6E one", "q6eone")
        b.Get(PagePath, "alphaIndex=Q6E")
        ' The Replace turns the expected &#39; marks into apostrophes, so the GUID appears in
        ' quotes in the decoded page.
        Assert.Contains(String.Format("showMessageEditor(false, 1, &#39;{0}&#39;", guid).Replace("&#39;", "'"), WebUtility.HtmlDecode(b.Html))
        Assert.Contains("messageEditor.aspx?sender=", b.Html)

        Dim item = b.ItemOf("Q6E one")
        Dim r = b.Click(item & "$COMMAND_Export")
        ' The file name ends in 8 and 6 digits.
        Assert.Matches("attachment; filename=""export_scheme__\d{8}_\d{6}\.bin""", r.Headers("Content-Disposition"))
        ' The first row of the first table in the deserialized body is expected to be the exported
        ' scheme.
        Dim ds = HelpersBrileVia.Data.DeserializeDataset(r.Body, True, "EXPORT_KEY_PLACEHOLDER")
        Assert.Equal(guid, CStr(ds.Tables(0).Rows(0)("GUID")))

        ' The export response left b.Html unchanged, so the list is fetched again to get a form to
        ' post the edit from.
        b.Get(PagePath, "alphaIndex=Q6E")
        b.Click(item & "$EditButton")
        Assert.Contains(String.Format("class=""btn_copy_guid"" data-guid=""{0}""", guid), b.Html)
    End Sub

    <Fact>
    Public Sub LicenceTurnsOnBrandsPollReloadEchoAndColumns()
        Dim listener As New HttpListener
        ' A random port from 18000 to 18999 makes a clash with a port already in use unlikely.
        Dim port As Integer = 18000 + New Random().Next(1000)
        listener.Prefixes.Add(String.Format("http://127.0.0.1:{0}/", port))
        listener.Start()
        Dim calls As New List(Of String)
        ' The listener stands in for the autoprov server, recording the path and query of each
        ' call; the empty Catch lets the loop end when Stop makes GetContext throw.
        Dim serve = Threading.Tasks.Task.Run(Sub()
                                                  While listener.IsListening
                                                      Try
                                                          Dim ctx = listener.GetContext()
                                                          SyncLock calls : calls.Add(ctx.Request.Url.PathAndQuery) : End SyncLock
                                                          ctx.Response.Close()
                                                      Catch
                                                      End Try
                                                  End While
                                              End Sub)
        Try
            Dim b = Open("Q6B")
            Dim guid = Db.AddScheme("Q6B one", "q6bone")
            b.Get(PagePath, "alphaIndex=Q6B")
            ' Unlicensed, the ACS column and the xwcg link are rendered but hidden.
            Assert.Contains("display:none;"">ACS&nbsp;server", b.Html)
            Assert.Contains("display:none;""><a href=""xwcg.aspx?lic=", b.Html)

            ' The licence points the site's autoprov URL at the listener.
            Db.UseLicence(String.Format("http://127.0.0.1:{0}/", port))
            b.Get(PagePath, "alphaIndex=Q6B")
            Assert.Contains(">ACS&nbsp;server", b.Html)
            Assert.DoesNotContain("display:none;"">ACS&nbsp;server", b.Html)
            Assert.DoesNotContain("display:none;"">Fetch&nbsp;URL&nbsp;sequence", b.Html)
            Assert.Contains(String.Format("http://127.0.0.1:{0}/xwcg.aspx?lic=", port), b.Html)

            b.Click(b.ItemOf("Q6B one") & "$COMMAND_PollReload")
            Assert.Equal(1, Db.Query("SELECT * FROM ninja_poll_reload WHERE SchemeGUID='" & guid & "'").Rows.Count)
            ' The poll reload both stores a row and calls the reload service at the autoprov URL.
            Assert.Contains("/services.aspx?polls_reload", calls)

            b.Click(b.ItemOf("Q6B one") & "$COMMAND_ToggleBrand")
            Assert.Equal(1, CInt(Scheme("Q6B one")("isBrand")))
            ' A brand scheme drops out of the default list, which shows no brands.
            Assert.DoesNotContain("Q6B one", b.Html)

            ' the view toggle is a distributor's: an agent with the schemes rights, as a distributor
            Dim d = Browser.SignInAgent("a006a006a006a006a006a006a006a008", "g006d", "1;2")
            ' The handler sets the agent type in the session, since the agents table has none.
            d.Get("agent_type.axd", "type=" & CInt(HelpersBrileVia.Enums.AgentType.distributor))
            d.Get(PagePath, "alphaIndex=Q6B")
            Assert.DoesNotContain("Q6B one", d.Html)
            d.Click("btn_Brands")
            Assert.Contains("Q6B one", d.Html)
            ' The brands view stays after a plain GET, so it is kept in the session.
            d.Get(PagePath, "alphaIndex=Q6B")
            Assert.Contains("Q6B one", d.Html)
        Finally
            ' The licence is reset and the listener stopped even on failure, so the other tests
            ' run unlicensed.
            Db.UseLicence(Nothing)
            listener.Stop()
        End Try
    End Sub

End Class
