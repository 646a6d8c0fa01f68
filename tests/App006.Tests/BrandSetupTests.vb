Imports System.IO
Imports System.IO.Compression
Imports System.Text

Public Class BrandSetupFixture
    Public ReadOnly Site As BrandSetupSite = BrandSetupSite.Start()
End Class

''' <summary>The setup builder page (~/editor/phone_params/brandSetup.aspx?sid=) behind a licence the tests build, on MariaDB.</summary>
Public Class BrandSetupTests
    Implements IClassFixture(Of BrandSetupFixture)

    Private Const Sid As String = "5e7a0000000000000000000000000006"
    Private Const Firmware As String = "\CompilerValue\ArchiveName=AutoprovSetup" & vbCrLf & "\CompilerValue\BrandFileName=Autoprov" & vbCrLf &
                                       "\CompilerValue\Dir=C:\Program Files\Autoprov" & vbCrLf & "\CompilerValue\Deployment=2"
    Private ReadOnly site As BrandSetupSite
    Private ReadOnly cookie As String

    Public Sub New(fixture As BrandSetupFixture)
        site = fixture.Site
        site.SetLicence("http://127.0.0.1:8080/")
        site.SaveScheme(Sid, False, Firmware)
        cookie = site.Request("testsignin.aspx", Nothing, Nothing).Headers("Set-Cookie").Split(";"c)(0)
    End Sub

    Private Function Open() As Response
        Return site.Request(BrandSetupSite.Page & "?sid=" & Sid, Nothing, cookie)
    End Function

    Private Function Click(button As String, ParamArray more As String()) As Response
        Return site.Request(BrandSetupSite.Page & "?sid=" & Sid, Open().PostBack(button, more), cookie)
    End Function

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
        Dim f As String = Path.GetTempFileName()
        File.WriteAllBytes(f, exe)
        Return FileVersionInfo.GetVersionInfo(f).ProductVersion
    End Function

    <Fact>
    Public Sub WithoutSignIn_LandsOnErrorPage()
        Dim r = site.Request(BrandSetupSite.Page & "?sid=" & Sid, Nothing, Nothing)
        Assert.Equal(302, r.Status)
        Assert.EndsWith("/editor/builder/error.aspx", r.Headers("Location"))
    End Sub

    <Fact>
    Public Sub SchemeNotInDb_ShowsItsMessage()
        Assert.Contains("Can not find scheme in the DB!", site.Request(BrandSetupSite.Page & "?sid=00000000000000000000000000000000", Nothing, cookie).Html)
    End Sub

    <Fact>
    Public Sub GenerateSoftware_BuildsTheSetupFromTheNewestTemplate_AndShowsItsLink()
        Dim html = Click("btn_GenerateSoftware").Html
        Assert.Contains("http://127.0.0.1:8080/services.aspx?brand=", html)
        Assert.Contains("name=""ctl00$hid_update"" value=""1""", html)
        Dim setup As Byte() = File.ReadAllBytes("C:/NinjaAutoprovAppData/Setups/" & Sid & "/AutoprovSetup.exe")
        Assert.Equal("6.6.0", ProductVersion(setup))
        Dim files = Unzip(setup)
        Assert.Equal({1, 2, 3}, files("logo.png"))
        Assert.StartsWith("[APR]", Encoding.UTF8.GetString(files("Autoprov.apr")))
        Dim ini = Encoding.UTF8.GetString(files("setup.ini"))
        Assert.Contains("AppExeName=Autoprov.exe", ini)
        Assert.Contains("Dir=C:\Program Files\Autoprov", ini)
    End Sub

    <Fact>
    Public Sub VersionInfo_ShowsTheLastBuild()
        Assert.Contains("No version data available!", Open().Html)
        Click("btn_GenerateSoftware")
        Assert.Contains("Last generated setup version: <b>6.6.0</b> - build: <b>6.6.0.2</b> from", Open().Html)
    End Sub

    <Fact>
    Public Sub BuildSetup_DownloadsTheSetupOfTheChosenTemplate()
        Dim r = Click("btn_buildSetup", "ctl00$cph_01$dd_templates=6.5.3%2F6.5.3.1")
        Assert.Contains("filename=""AutoprovSetup.zip""", r.Headers("Content-Disposition"))
        Assert.Equal("6.5.3", ProductVersion(Unzip(r.Body)("AutoprovSetup.exe")))
    End Sub

    <Theory>
    <InlineData("http://127.0.0.1:8080/")>
    <InlineData("")>
    Public Sub GenerateLink_IsTheBrandServiceOfTheAutoprovUrl_ElseOfThisMachine(autoprovURL As String)
        site.SetLicence(autoprovURL)
        Dim server As String = If(autoprovURL > "", autoprovURL, String.Format("http://{0}/NinjaAutoprov/", HelpersBrileVia.HTTP.GetLocalHostAddress()))
        Dim coded As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(Sid)).TrimEnd("="c) & ".exe"
        Assert.Contains(server & "services.aspx?brand=" & coded, Click("btn_GenerateLink").Html)
    End Sub

    <Theory>
    <InlineData("1", "/silent")>
    <InlineData("2", "/verysilent")>
    <InlineData("3", "")>
    Public Sub GenerateGPO_ZipsTheSetupWithItsStartupScript_WithTheDeploySwitch(deployment As String, switch As String)
        site.SaveScheme(Sid, False, Firmware.Replace("Deployment=2", "Deployment=" & deployment))
        Click("btn_GenerateSoftware")
        Dim r = Click("btn_GenerateGPO")
        Assert.Contains("filename=""AutoprovSetup.zip""", r.Headers("Content-Disposition"))
        Dim files = Unzip(r.Body)
        Assert.Equal("6.6.0", ProductVersion(files("AutoprovSetup/AutoprovSetup.exe")))
        Assert.Equal("@echo off" & vbCrLf & "if exist ""C:\Program Files\Autoprov"" goto :eof" & vbCrLf & """%~dp0AutoprovSetup.exe"" " & switch & vbCrLf,
                     Encoding.ASCII.GetString(files("AutoprovSetup/install.cmd")))
    End Sub

    <Fact>
    Public Sub SoftwareZip_SendsTheAprOfTheBrandParams()
        site.SaveScheme(Sid, True, Firmware)
        Dim r = Click("btn_GenerateSoftwareZip")
        Assert.Contains("filename=""Autoprov.zip""", r.Headers("Content-Disposition"))
        Assert.DoesNotContain("<html", r.Html)
        Dim apr As Byte() = Unzip(r.Body)("Autoprov.apr")
        Dim header As Integer = "[APR]".Length + 2
        Dim params = Encoding.UTF8.GetString(NinjaTools.NinjaComTools.Transform(apr.Skip(header).ToArray, "salt"))
        Assert.Equal(Firmware, params)
    End Sub

    <Fact>
    Public Sub TemplatePick_IsTheChosenVersionAndBuild_ElseTheNewest()
        Dim template As String = "", version As Integer = 0
        HelpersAutoprov.SoftwareNEW.SetSoftwareTemplateInfo("6.5.3/6.5.3.1", "Autoprov", template, version)
        Assert.EndsWith("Autoprov_Setup_653.exe", template)
        Assert.Equal(6005003, version)
        HelpersAutoprov.SoftwareNEW.SetSoftwareTemplateInfo("6.5.3/9", "Autoprov", template, version)
        Assert.EndsWith("Autoprov_Setup_660.exe", template)
        Assert.Equal(6006000, version)
    End Sub

End Class
