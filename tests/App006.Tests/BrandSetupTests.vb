Imports System.IO
Imports System.IO.Compression
Imports System.Text

''' <summary>The setup builder page (~/editor/phone_params/brandSetup.aspx?sid=) through the site, behind a licence the test makes.</summary>
Public Class BrandSetupTests

    ''' <summary>
    ''' The page takes the scheme from the sid query value, so each request below adds "sid=" with
    ''' this scheme's GUID.
    ''' </summary>
    Private Const PagePath As String = "editor/phone_params/brandSetup.aspx"
    Private Const Sid As String = "5e7a0000000000000000000000000006"
    ''' <summary>
    ''' These four firmware params come back in the assertions: ArchiveName gives NinjaSetup.exe and
    ''' NinjaSetup.zip, BrandFileName gives Ninja.apr and AppExeName=Ninja.exe, Dir reaches
    ''' setup.ini and install.cmd, and the GPO theory swaps the Deployment value.
    ''' </summary>
    Private Const Firmware As String = "\CompilerValue\ArchiveName=NinjaSetup" & vbCrLf & "\CompilerValue\BrandFileName=Ninja" & vbCrLf &
                                       "\CompilerValue\Dir=C:\Program Files\Ninja" & vbCrLf & "\CompilerValue\Deployment=2"
    ''' <summary>
    ''' SetupBuilder runs its preparation once per process (compiler copy, both ninja templates, the
    ''' APR template), so every test here finds the same two templates, 6.5.3 and 6.6.0.
    ''' </summary>
    Private Shared ReadOnly Db As Site = Site.SetupBuilder()

    Shared Sub New()
        ' Deleting before saving re-creates the super admin s006 with a known password, whatever
        ' an earlier run left behind.
        Db.Execute("DELETE FROM ninja_agents WHERE LoginName='s006'")
        Db.SaveRow("ninja_agents", New Dictionary(Of String, Object) From {{"GUID", "a006a006a006a006a006a006a006a5e7"}, {"Active", 1}, {"IsSuperAdmin", 1}, {"Rights", ""}, {"Schemes", ""},
                                                                             {"LoginName", "s006"}, {"LoginPsw", "pw006"}, {"Firstname", "S"}, {"Lastname", "Six"}, {"Email", ""}, {"Deleted", 0}})
    End Sub

    ''' <summary>A signed-in browser on the page of the scheme (firmware params as given), licensed with the autoprov URL.</summary>
    Private Shared Function Open(Optional isBrand As Boolean = False, Optional firmwareParams As String = Firmware, Optional autoprovURL As String = "http://127.0.0.1:8080/") As Browser
        ' A licence with an autoprov URL is needed for the brand "ninja" (brand 1) and the salt
        ' key that the software zip test decodes with.
        Db.UseLicence(autoprovURL)
        ' SaveBrandScheme also deletes the scheme's Setups folder, so each test starts with no
        ' build; that is why the brand service answers 404 and the page shows "No version data"
        ' before the first generate.
        Db.SaveBrandScheme(Sid, isBrand, firmwareParams)
        Dim b As New Browser
        b.SignIn("s006", "pw006")
        b.Get(PagePath, "sid=" & Sid)
        Return b
    End Function

    ''' <summary>
    ''' Keys are each entry's FullName, so nested entries keep their folder, e.g.
    ''' "NinjaSetup/install.cmd"; a repeated name keeps the last entry's bytes.
    ''' </summary>
    Private Shared Function Unzip(bytes As Byte()) As Dictionary(Of String, Byte())
        Dim r As New Dictionary(Of String, Byte())
        Using zip As New ZipArchive(New MemoryStream(bytes))
            For Each entry In zip.Entries
                Using s = entry.Open(), ms As New MemoryStream
                    s.CopyTo(ms)
                    r(entry.FullName) = ms.ToArray
                End Using
            Next
        End Using
        Return r
    End Function

    Private Shared Function ProductVersion(exe As Byte()) As String
        ' FileVersionInfo reads only from a file path, so the bytes go to a temporary file, which
        ' is deleted once the version has been read.
        Dim f As String = Path.GetTempFileName()
        File.WriteAllBytes(f, exe)
        Dim version As String = FileVersionInfo.GetVersionInfo(f).ProductVersion
        File.Delete(f)
        Return version
    End Function

    <Fact>
    Public Sub NotSignedIn_LandsOnErrorPage()
        ' A fresh Browser has no session cookie, so the request reaches the page unsigned.
        Dim r = New Browser().Get(PagePath, "sid=" & Sid)
        Assert.Equal(302, r.Status)
        Assert.Equal("/editor/builder/error.aspx", r.Headers("Location"))
    End Sub

    <Fact>
    Public Sub AgentWithoutTheSetupRights_SeesTheNoRightsText_WithTheRightsThePage()
        ' Open is called only to license the site and save the scheme; its browser is dropped and
        ' each rights value signs in its own agent.
        Open()
        For Each rights In {"", "81"}
            Dim html As String = Browser.SignInAgent("a006a006a006a006a006a006a006a5e8", "s006n", rights).Get(PagePath, "sid=" & Sid).Html
            Assert.Equal(rights = "", html.Contains("You are not allowed to see this page!"))
            Assert.Equal(rights <> "", html.Contains("id=""ctl00_cph_01_btn_GenerateSoftware"""))
        Next
    End Sub

    <Fact>
    Public Sub SchemeNotInDb_ShowsItsMessage()
        Dim b = Open()
        ' The sid names a GUID that has no scheme row, so the page shows its dialog instead of the
        ' builder.
        Assert.Contains("akDialogShow('Can not find scheme in the DB!', false, 0)", b.Get(PagePath, "sid=00000000000000000000000000000000").Html)
    End Sub

    <Fact>
    Public Sub GenerateSoftware_BuildsTheSetupFromTheNewestTemplate_AndShowsItsLink()
        ' With no template chosen, the newest template (6.6.0) is used, so the setup's product
        ' version below is 6.6.0.
        Dim html = Open().Click("btn_GenerateSoftware").Html
        Assert.Contains("http://127.0.0.1:8080/services.aspx?brand=", html)
        Assert.Contains("name=""ctl00$hid_update"" value=""1""", html)
        ' The generated setup is stored under the scheme's own Setups folder, the same one
        ' SaveBrandScheme empties.
        Dim setup As Byte() = File.ReadAllBytes("C:/NinjaAutoprovAppData/Setups/" & Sid & "/NinjaSetup.exe")
        Assert.Equal("6.6.0", ProductVersion(setup))
        ' The setup exe is opened directly as a zip; the assertions expect the scheme file, the
        ' brand APR and setup.ini inside it.
        Dim files = Unzip(setup)
        ' These are the three bytes SaveBrandScheme stores for logo.png.
        Assert.Equal({1, 2, 3}, files("logo.png"))
        Assert.StartsWith("[APR]", Encoding.UTF8.GetString(files("Ninja.apr")))
        Dim ini = Encoding.UTF8.GetString(files("setup.ini"))
        Assert.Contains("AppExeName=Ninja.exe", ini)
        Assert.Contains("Dir=C:\Program Files\Ninja", ini)
    End Sub

    <Fact>
    Public Sub BrandService_SendsTheSchemesLastBuild_ElseNotFound()
        ' The brand value is the scheme GUID in base64 without "=" padding, plus ".exe"; the
        ' 32-character GUID gives 44 base64 characters ending in one "=", which leaves 43.
        Dim brand = Function(schemeGUID As String) Db.Send("services.aspx", "brand=" & Convert.ToBase64String(Encoding.UTF8.GetBytes(schemeGUID)).TrimEnd("="c) & ".exe", Nothing, "")
        Dim b = Open()
        Assert.Equal(404, brand(Sid).Status)
        b.Click("btn_GenerateSoftware")
        Dim r = brand(Sid)
        Assert.Equal(File.ReadAllBytes("C:/NinjaAutoprovAppData/Setups/" & Sid & "/NinjaSetup.exe"), r.Body)
        Assert.Contains("filename=""NinjaSetup.exe""", r.Headers("Content-Disposition"))
        Assert.Equal(404, brand("00000000000000000000000000000000").Status)
        ' "%25" decodes to "%", which is not base64, so a value that cannot be decoded must also
        ' give 404.
        Assert.Equal(404, Db.Send("services.aspx", "brand=%25.exe", Nothing, "").Status)
    End Sub

    <Fact>
    Public Sub VersionInfo_ShowsTheLastBuild()
        Dim b = Open()
        Assert.Contains("No version data available!", b.Html)
        b.Click("btn_GenerateSoftware")
        Assert.Contains("Last generated setup version: <b>6.6.0</b> - build: <b>6.6.0.2</b> from", b.Get(PagePath, "sid=" & Sid).Html)
    End Sub

    <Fact>
    Public Sub BuildSetup_DownloadsTheSetupOfTheChosenTemplate()
        Dim b = Open()
        ' Dropdown values are "version/build", as MakeTemplate gave them.
        b.SetField("dd_templates", "6.5.3/6.5.3.1")
        Dim r = b.Click("btn_buildSetup")
        ' Keep returns early on a Content-Disposition response, so b.Html still holds the page and
        ' only r.Body holds the download.
        Assert.Contains("filename=""NinjaSetup.zip""", r.Headers("Content-Disposition"))
        Assert.Equal("6.5.3", ProductVersion(Unzip(r.Body)("NinjaSetup.exe")))
    End Sub

    <Fact>
    Public Sub BuildSetup_OfABrandWithoutTemplates_ShowsTheErrorInsteadOfADownload()
        Dim b = Open()
        ' Brand 2 is "juggler" in the test licence, and templates exist only for "ninja".
        Db.Execute("UPDATE ninja_schemes SET brandId=2 WHERE GUID='" & Sid & "'")
        ' The page is fetched again so that the button click posts the form of a page loaded after
        ' the brand change.
        b.Get(PagePath, "sid=" & Sid)
        Dim r = b.Click("btn_buildSetup")
        Assert.False(r.Headers.ContainsKey("Content-Disposition"))
        Assert.Contains("No setup template for the brand \""juggler\""!", r.Html)
    End Sub

    <Theory>
    <InlineData("http://127.0.0.1:8080/")>
    <InlineData("")>
    Public Sub GenerateLink_IsTheBrandServiceOfTheAutoprovUrl_ElseOfThisMachine(autoprovURL As String)
        ' The condition is true for any non-empty URL; the empty case is still licensed
        ' (UseLicence gets "", not Nothing), so the link must fall back to this machine's address
        ' under /NinjaAutoprov/.
        Dim server As String = If(autoprovURL > "", autoprovURL, String.Format("http://{0}/NinjaAutoprov/", HelpersBrileVia.HTTP.GetLocalHostAddress()))
        Dim coded As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(Sid)).TrimEnd("="c) & ".exe"
        Assert.Contains(server & "services.aspx?brand=" & coded, Open(autoprovURL:=autoprovURL).Click("btn_GenerateLink").Html)
    End Sub

    <Theory>
    <InlineData("1", "/silent")>
    <InlineData("2", "/verysilent")>
    <InlineData("3", "")>
    Public Sub GenerateGPO_ZipsTheSetupWithItsStartupScript_WithTheDeploySwitch(deployment As String, switch As String)
        ' Only the Deployment line changes; with "3" the expected script line ends in the exe name
        ' and a space, because the switch is empty.
        Dim b = Open(firmwareParams:=Firmware.Replace("Deployment=2", "Deployment=" & deployment))
        b.Click("btn_GenerateSoftware")
        Dim r = b.Click("btn_GenerateGPO")
        Assert.Contains("filename=""NinjaSetup.zip""", r.Headers("Content-Disposition"))
        Dim files = Unzip(r.Body)
        Assert.Equal("6.6.0", ProductVersion(files("NinjaSetup/NinjaSetup.exe")))
        ' The script skips the install when the Dir folder already exists, and it runs the exe
        ' from the script's own folder through %~dp0.
        Assert.Equal("@echo off" & vbCrLf & "if exist ""C:\Program Files\Ninja"" goto :eof" & vbCrLf & """%~dp0NinjaSetup.exe"" " & switch & vbCrLf,
                     Encoding.ASCII.GetString(files("NinjaSetup/install.cmd")))
    End Sub

    <Fact>
    Public Sub SoftwareZip_SendsTheAprOfTheBrandParams()
        ' isBrand sets the scheme's brand flag, which the software zip needs; the zip is named
        ' after the brand "ninja" in lower case.
        Dim r = Open(isBrand:=True).Click("btn_GenerateSoftwareZip")
        Assert.Contains("filename=""ninja.zip""", r.Headers("Content-Disposition"))
        Dim apr As Byte() = Unzip(r.Body)("ninja.apr")
        ' The APR template wrote "[APR]" and CRLF, so 5 + 2 = 7 bytes are skipped; the rest is
        ' expected to turn back into the firmware params with the licence's salt key.
        Dim params = Encoding.UTF8.GetString(NinjaTools.NinjaComTools.Transform(apr.Skip("[APR]".Length + 2).ToArray, "salt006"))
        Assert.Equal(Firmware, params)
    End Sub

    <Fact>
    Public Sub TemplatePick_IsTheChosenVersionAndBuild_ElseTheNewest()
        Dim template As String = "", version As Integer = 0
        ' The template path and the version are returned through the ByRef arguments; the expected
        ' integers 6005003 and 6006000 match major × 1000000 + minor × 1000 + patch.
        HelpersAutoprov.SoftwareNEW.SetSoftwareTemplateInfo("6.5.3/6.5.3.1", "ninja", template, version)
        Assert.EndsWith("ninja_setup_653.exe", template)
        Assert.Equal(6005003, version)
        ' Build 9 matches no template, so the newest template, 6.6.0, is expected instead.
        HelpersAutoprov.SoftwareNEW.SetSoftwareTemplateInfo("6.5.3/9", "ninja", template, version)
        Assert.EndsWith("ninja_setup_660.exe", template)
        Assert.Equal(6006000, version)
    End Sub

End Class
