' Code-behind for a page that builds a scheme's setup installer and gives the links and downloads
' that come from it. Page_Init loads the session, checks rights, loads the scheme named by the
' "sid" query value and the license, then fills labels, icons, version data and client script in
' that order. The image and link buttons all lead to GenerateSoftware, GenerateLink or
' GenerateGPO. The installer-building paths first build an APR byte buffer in getAPR from the
' scheme's parameters. After a build, LoadValues runs again so the version text, last build path
' and enable flags reflect the new build.
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports Telerik.Web.UI
Imports HelpersBrileVia
Imports HelpersAutoprov
Imports System.Web.UI.WebControls
Imports System.Data
Imports AutoprovLibs

''' <summary>
''' Paired image and link buttons run the same action, so each operation has two click handlers
''' calling one private routine.
''' </summary>
Public Class editor_phone_params_brandSetup
        Inherits System.Web.UI.Page

    Protected WithEvents hid_lastBuildPath As HiddenField

    Protected WithEvents lbl_buildSetup As Label

    Protected WithEvents dd_templates As DropDownList

    Protected WithEvents btn_buildSetup As ImageButton

    Protected WithEvents btn_GenerateLink As ImageButton

    Protected WithEvents btn_GenerateSoftware As ImageButton

    Protected WithEvents btn_GenerateGPO As ImageButton

    Protected WithEvents btn_GenerateSoftwareZip As ImageButton

    Protected WithEvents lnk_GenerateLink As LinkButton

    Protected WithEvents lnk_GenerateSoftware As LinkButton

    Protected WithEvents lnk_GenerateGPO As LinkButton

    Protected WithEvents lnk_GenerateSoftwareZip As LinkButton

    Protected WithEvents val_versionInfo As Label

    Protected WithEvents val_Link As Label

    Protected vars As SessionVars

    Private _license As XLicense.Lic

    Private _enableBrand1 As Boolean

    Private _t_infoTextZIP As String

    Private _t_copyToClipboard As String

    Private _t_link As String

    Private pt_generateSoftware As String

    Private pt_generateGPO As String

    Private _t_versionInfo As String

    Private pEnableGenerateLink As Boolean = False

    Private pEnableGenerateGPO As Boolean = False

    Private pLastBuildPath As String = ""

    Private gScheme As AutoprovLibs.v2.Structures.DB.Scheme

    Protected Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
      ' A missing or wrongly typed session entry leaves vars as Nothing, which the check below
      ' turns into a redirect.
      Try
        Me.vars = CType(Session("SessionVariables"), SessionVars)
      Catch
      End Try
      ' Response.Redirect ends the request by default, so the rights check and scheme lookup never
      ' run without a session agent.
      If Me.vars Is Nothing OrElse Me.vars.agent.GUID = "" Then
        Response.Redirect("../../editor/builder/error.aspx")
      End If
      PageRights.HasPageRights(Me.vars.agent, PageRights.HasRight(Me.vars.agent, 81), PageRights.HasRight(Me.vars.agent, 82), "You are not allowed to see this page!")
      gScheme = AutoprovLibs.v2.Queries.Scheme.GetScheme(Request.QueryString("sid"))
      ' An empty GUID means no scheme matched "sid"; the Load steps are skipped, so _license and
      ' the labels stay unset for that request.
      If gScheme.GUID = "" Then
        PageRights.ClearPageControls("")
        Notification.DialogBox.ShowDialogBox("Can not find scheme in the DB!", False, 0)
      Else
        _license = CType(Application("Application_License"), XLicense.Lic)
        ' Count > 1 is tested first and AndAlso short-circuits, so Brands(1) is only indexed when
        ' it exists; it counts only when it is enabled and has a positive BrandID.
        Me._enableBrand1 = (_license.Brands.Count > 1 AndAlso _license.Brands(1).Enabled AndAlso _license.Brands(1).BrandID > 0)
        Me.LoadLabels()
        Me.LoadObjects()
        Me.LoadValues()
        Me.LoadJS()
      End If
    End Sub

    ''' <summary>
    ''' Session variables changed during the request are written back at unload.
    ''' </summary>
    Protected Sub Page_Unload(sender As Object, e As EventArgs) Handles Me.Unload
      If Me.vars IsNot Nothing Then
        Session("SessionVariables") = Me.vars
      End If
    End Sub

    Private Sub LoadLabels()
      Dim pageTitle As String
      Dim resMan As System.Resources.ResourceManager = HelpersBrileVia.Resources.GetResourceManager(Me.vars.Language)
      Dim resSourceFile As String = "editor_builder_phone_params_brandSetup"
      Dim resKey As String = ""

      ' All strings come from one resource source and are looked up by numeric index; the control
      ' overloads set each control's text directly.
      pageTitle = HelpersBrileVia.Resources.GetString(resMan, resSourceFile, resKey, 1, False)
      HelpersBrileVia.Resources.GetControlString(resMan, resSourceFile, resKey, True, lbl_buildSetup)
      HelpersBrileVia.Resources.GetControlString(resMan, resSourceFile, resKey, True, lnk_GenerateLink)
      HelpersBrileVia.Resources.GetControlString(resMan, resSourceFile, resKey, True, lnk_GenerateSoftware)
      HelpersBrileVia.Resources.GetControlString(resMan, resSourceFile, resKey, True, lnk_GenerateGPO)
      HelpersBrileVia.Resources.GetControlString(resMan, resSourceFile, resKey, True, lnk_GenerateSoftwareZip)

      _t_copyToClipboard = HelpersBrileVia.Resources.GetString(resMan, resSourceFile, resKey, 11, False)
      _t_link = HelpersBrileVia.Resources.GetString(resMan, resSourceFile, resKey, 12, False)
      _t_versionInfo = HelpersBrileVia.Resources.GetString(resMan, resSourceFile, resKey, 13, False)

      _t_infoTextZIP = HelpersBrileVia.Resources.GetString(resMan, resSourceFile, resKey, 14, False)

      pt_generateSoftware = HelpersBrileVia.Resources.GetString(resMan, resSourceFile, resKey, 31, False)
      pt_generateGPO = HelpersBrileVia.Resources.GetString(resMan, resSourceFile, resKey, 32, False)

      ' Link texts may hold markup, so "<br>" is removed and "&nbsp;" becomes a space for the
      ' image alternate text; "Generate<br>&nbsp;link" becomes "Generate link".
      btn_GenerateLink.AlternateText = Replace(Replace(lnk_GenerateLink.Text, "<br>", ""), "&nbsp;", " ")
      btn_GenerateSoftware.AlternateText = Replace(Replace(lnk_GenerateSoftware.Text, "<br>", ""), "&nbsp;", " ")
      btn_GenerateGPO.AlternateText = Replace(Replace(lnk_GenerateGPO.Text, "<br>", ""), "&nbsp;", " ")
      btn_GenerateSoftwareZip.AlternateText = Replace(Replace(lnk_GenerateSoftwareZip.Text, "<br>", ""), "&nbsp;", " ")
    End Sub

    Private Sub LoadObjects()
      btn_buildSetup.ImageUrl = Consts.URLs.Images.Icons.x32.generate

      btn_GenerateLink.ImageUrl = Consts.URLs.Images.Icons.x48.link
      btn_GenerateSoftware.ImageUrl = Consts.URLs.Images.Icons.x48.software
      btn_GenerateGPO.ImageUrl = Consts.URLs.Images.Icons.x48.gpo
      btn_GenerateSoftwareZip.ImageUrl = Consts.URLs.Images.Icons.x48.zip
    End Sub

    Private Sub LoadValues()
      ' The empty-data text and the three-placeholder format are set before getBuildVersionNumber
      ' is called, so the returned text uses them.
      Helpers.BrandSetups.NoVersionInfoText = "No version data available!"
      Helpers.BrandSetups.VersionInfoFormat = "Last generated setup version: <b>{0}</b> - build: <b>{1}</b> from <b>{2}</b>"
      val_versionInfo.Text = Helpers.BrandSetups.getBuildVersionNumber(Me.vars.sys_softwareFolderPath, gScheme.GUID, False)

      ' Backslashes become forward slashes, so "C:\out\a.exe" is stored as "C:/out/a.exe";
      ' GenerateGPO reads the file from this converted path.
      Dim buildPath As String = Helpers.BrandSetups.LastBuildPath
      pLastBuildPath = Replace(buildPath, "\", "/")
      hid_lastBuildPath.Value = pLastBuildPath
      ' buildPath > "" is True for any non-empty string, so the link is enabled once a build path
      ' exists.
      pEnableGenerateLink = (buildPath > "")
      ' GPO generation needs both a build path and a non-empty \CompilerValue\Dir parameter for
      ' the scheme.
      pEnableGenerateGPO = (buildPath > "" AndAlso Queries2.Params.getParamValue(gScheme.GUID, "\CompilerValue\Dir", False) > "")

      ' A disabled action gets its alternate icon, so a refresh after a build swaps the icon back
      ' when the flag turns on.
      btn_GenerateLink.ImageUrl = IIf(pEnableGenerateLink, Consts.URLs.Images.Icons.x48.link, Consts.URLs.Images.Icons.x48.link_)
      btn_GenerateGPO.ImageUrl = IIf(pEnableGenerateGPO, Consts.URLs.Images.Icons.x48.gpo, Consts.URLs.Images.Icons.x48.gpo_)

      ' Only the first request fills the dropdown; on later requests the items come from view
      ' state, and the reload after a build does not add them again.
      If Not IsPostBack Then
        Dim st As List(Of Structures.SetupTemplate) = Queries2.Schemes.GetSetupTemplates(_license.Brands)
        ' Only templates for the scheme's brand are listed; text and value are both
        ' "Version/Build", so version 3 build 12 gives "3/12".
        For Each obj As Structures.SetupTemplate In st.FindAll(Function(x) x.BrandID = gScheme.brandId)
          Dim t As String = String.Format("{0}/{1}", obj.Version, obj.Build)
          dd_templates.Items.Add(New ListItem(t, t))
        Next
      End If
    End Sub

    Private Sub LoadJS()
      Dim script As New StringBuilder, NL As String = Environment.NewLine
      script.Append(NL & "$(function() {")
      ' Clears a green highlight left by an earlier ZIP info message each time the page loads.
      script.AppendFormat(NL & "  $('#{0}').removeClass('{1}');", val_Link.ClientID, "alertGreen")
      script.AppendFormat(NL & "  $('#{0}').click(function(e){{ akLoadingShow('{1}', 5); }});", btn_buildSetup.ClientID, pt_generateSoftware)
      script.AppendFormat(NL & "  $('#{0}, #{1}').click(function(e){{ akLoadingShow('{2}'); }});", btn_GenerateSoftware.ClientID, lnk_GenerateSoftware.ClientID, pt_generateSoftware)
      ' The GPO handler body depends on pEnableGenerateGPO: with it, a loading overlay is shown;
      ' without it, the postback is cancelled and a dialog names the missing parameter.
      script.AppendFormat(NL & "  $('#{0}, #{1}').click(function(e){{ ", btn_GenerateGPO.ClientID, lnk_GenerateGPO.ClientID)
      If pEnableGenerateGPO Then
        script.AppendFormat("akLoadingShow('{0}');", pt_generateGPO)
      Else
        ' VB's doubled quote gives a literal quote, and "\\" is a JavaScript escape that shows as
        ' one backslash in the dialog.
        script.AppendFormat("e.preventDefault(); akDialogShow('{0}', false, 8)", "Set ""<b>\\CompilerValue\\Dir</b>"" to enable GPO generating!")
      End If
      script.Append(NL & "        });")
      ' With no build yet, link clicks are cancelled on the client, so the server handler never
      ' runs.
      If Not pEnableGenerateLink Then
        script.AppendFormat(NL & "  $('#{0}, #{1}').click(function(e){{ e.preventDefault() }});", btn_GenerateLink.ClientID, lnk_GenerateLink.ClientID)
      End If
      ' The ZIP buttons show the info text first and then post back explicitly using the control's
      ' UniqueID, so the server Click handler still fires.
      script.AppendFormat(NL & "  $('#{0}').click(function() {{ setInfoTextZIP(); __doPostBack('{1}', ''); }});", btn_GenerateSoftwareZip.ClientID, btn_GenerateSoftwareZip.UniqueID)
      script.AppendFormat(NL & "  $('#{0}').click(function() {{ setInfoTextZIP(); __doPostBack('{1}', ''); }});", lnk_GenerateSoftwareZip.ClientID, lnk_GenerateSoftwareZip.UniqueID)
      script.Append(NL & "    function setInfoTextZIP() {")
      script.AppendFormat(NL & "  $('#{0}').html('{1}').addClass('{2}');", val_Link.ClientID, _t_infoTextZIP, "alertGreen")
      script.Append(NL & "        resizeFrame();")
      script.Append(NL & "    }")
      script.Append(NL & "});")

      Scripts.RegStartupScript(script.ToString, "")
    End Sub

#Region "Buttons"

    Protected Sub btn_buildSetup_Click(sender As Object, e As ImageClickEventArgs) Handles btn_buildSetup.Click
      ' The template comes straight from the posted form value under the dropdown's UniqueID, as
      ' "Version/Build" text; doDirectDownload True makes GenerateSoftware use it instead of the
      ' scheme's stored template.
      GenerateSoftware(False, True, Request.Form.Item(dd_templates.UniqueID))
    End Sub

    Protected Sub btn_GenerateLink_Click(sender As Object, e As ImageClickEventArgs) Handles btn_GenerateLink.Click
      val_Link.Text = GenerateLink(".exe")
    End Sub

    Protected Sub lnk_GenerateLink_Click(sender As Object, e As EventArgs) Handles lnk_GenerateLink.Click
      val_Link.Text = GenerateLink(".exe")
    End Sub

    Protected Sub btn_GenerateSoftware_Click(sender As Object, e As ImageClickEventArgs) Handles btn_GenerateSoftware.Click
      GenerateSoftware(False)
    End Sub

    Protected Sub lnk_GenerateSoftware_Click(sender As Object, e As EventArgs) Handles lnk_GenerateSoftware.Click
      GenerateSoftware(False)
    End Sub

    Protected Sub btn_GenerateGPO_Click(sender As Object, e As ImageClickEventArgs) Handles btn_GenerateGPO.Click
      GenerateGPO()
    End Sub

    Protected Sub lnk_GenerateGPO_Click(sender As Object, e As EventArgs) Handles lnk_GenerateGPO.Click
      GenerateGPO()
    End Sub

    Protected Sub btn_GenerateSoftwareZip_Click(sender As Object, e As ImageClickEventArgs) Handles btn_GenerateSoftwareZip.Click
      GenerateSoftware(True)
    End Sub

    Protected Sub lnk_GenerateSoftwareZip_Click(sender As Object, e As EventArgs) Handles lnk_GenerateSoftwareZip.Click
      GenerateSoftware(True)
    End Sub

    ''' <summary>
    ''' Builds a small HTML table showing the setup URL with copy and open icons, plus its
    ''' URL-encoded form, and returns it rendered as markup.
    ''' </summary>
    Private Function GenerateLink(ByVal fileExtension As String) As String
      Dim fURL As String = _license.autoprovURL
      ' An empty license URL falls back to an http address built from the local host address.
      If fURL = "" Then
        fURL = String.Format("http://{0}/NinjaAutoprov/", HTTP.GetLocalHostAddress())
      End If

      Dim codedScheme As String = Helpers.BrandSetups.getCodedScheme(gScheme.GUID, fileExtension)
      Dim setupURL As String = Services.BuildServiceURL(fURL, Services.Service.brand, "", codedScheme)

      Dim t As New Table
      t.CellPadding = 3
      t.CellSpacing = 0

      Dim r As TableRow = New TableRow()
      t.Rows.Add(r)
      Dim c As New TableCell
      r.Cells.Add(c)
      ' The copy script goes from the icon's parent cell two cells forward, to the third cell,
      ' which holds the plain URL text.
      c.Text = HTML.ImageTag(Consts.URLs.Images.Icons.x16.copy, _t_copyToClipboard, String.Format("copyToClipboard( $(this).parent().next().next().html() )", setupURL), "")
      c.VerticalAlign = VerticalAlign.Top
      c = New TableCell
      r.Cells.Add(c)

      c.Text = HTML.LinkTag(setupURL, HTML.ImageTag(Consts.URLs.Images.Icons.x16.link, _t_link, "", ""), "", HTML.LinkTarget.blank)
      c.VerticalAlign = VerticalAlign.Top
      c = New TableCell
      c.Text = setupURL
      c.VerticalAlign = VerticalAlign.Top
      c.Style.Add("word-break", "break-all")
      r.Cells.Add(c)
      r = New TableRow()
      t.Rows.Add(r)
      c = New TableCell
      r.Cells.Add(c)
      c.Text = "HTTP Encoded:"
      c.Style.Add("font-weight", "bold")
      c.ColumnSpan = 2
      c.VerticalAlign = VerticalAlign.Top
      c = New TableCell
      r.Cells.Add(c)
      ' The second row shows the same URL passed through HttpUtility.UrlEncode.
      c.Text = HttpUtility.UrlEncode(setupURL)
      c.Style.Add("word-break", "break-all")
      c.VerticalAlign = VerticalAlign.Top
      Return HTML.RenderControl(t)
    End Function

    ''' <summary>
    ''' Builds the APR buffer and then either a ZIP package (generateZIP) or the full installer; a
    ''' direct download streams the result back instead of showing a link.
    ''' </summary>
    Private Sub GenerateSoftware(ByVal generateZIP As Boolean, Optional ByVal doDirectDownload As Boolean = False, Optional ByVal setupTemplate As String = "")
      ' ACS is on only when the scheme has it active and the license enables the firmware options
      ' module; And evaluates both sides.
      Dim enableACS As Boolean = gScheme.ACSActive And XLicense.ModuleIsenabled(_license, XLicense.Enums.Modules.firmware_options)
      Dim fetchUrlSequence As AutoprovConsts.fetchUrlSequence = gScheme.fetchUrlSequence
      Dim enableBrand As Boolean = gScheme.isBrand And _license.enableBranding
      Dim brandId As Integer = gScheme.brandId
      Dim brandPrefix As String = ""
      Dim archiveName As String = ""
      Dim checkExeName As String = ""
      Dim webAppParamSalt As String
      Dim licenseValidation As Boolean

      ' Without direct download, the scheme's stored template replaces any template argument.
      If doDirectDownload = False Then
        setupTemplate = gScheme.setupTemplate
      End If

      Dim paramsTypes As String = Queries2.Params.getParams(gScheme.GUID, AutoprovConsts.ParamsTypes.Firmware)
      ' Branded schemes take the prefix from \Brand\CheckExeName and leave checkExeName empty;
      ' others take it from \CompilerValue\BrandFileName and set checkExeName to that name plus
      ' ".exe".
      If enableBrand Then
        brandPrefix = Params.GetParamValue(paramsTypes, "\Brand\CheckExeName", Params.paramsListDelimiter.newLine)
        If brandPrefix > "" AndAlso brandPrefix.IndexOf(".") > -1 Then
          ' Strips a four-character extension including its dot: "Setup.exe" gives ext ".exe" (9 -
          ' 5 = 4 chars), leaving "Setup"; "Setup.msix" keeps its ".msix".
          Dim ext As String = Right(brandPrefix, brandPrefix.Length - brandPrefix.LastIndexOf("."))
          If ext > "" AndAlso ext.Length = 4 Then
            brandPrefix = Left(brandPrefix, brandPrefix.LastIndexOf("."))
          End If
        End If
      Else
        brandPrefix = Params.GetParamValue(paramsTypes, "\CompilerValue\BrandFileName", Params.paramsListDelimiter.newLine)
        If brandPrefix > "" Then
          checkExeName = String.Format("{0}.exe", brandPrefix)
        End If
      End If

      archiveName = Params.GetParamValue(paramsTypes, "\CompilerValue\ArchiveName", Params.paramsListDelimiter.newLine)
      webAppParamSalt = Params.GetParamValue(paramsTypes, "\WebApp\ParamSalt", Params.paramsListDelimiter.newLine)
      ' These three flags are True only when the parameter is exactly "1".
      Dim skipSIPUserData As Boolean = "1" = Params.GetParamValue(paramsTypes, "\CompilerValue\SkipSIPUserDatainFetchURL", Params.paramsListDelimiter.newLine)
      Dim skipSIPUserPWD As Boolean = "1" = Params.GetParamValue(paramsTypes, "\CompilerValue\SkipSIPUserPWDinFetchURL", Params.paramsListDelimiter.newLine)
      licenseValidation = "1" = Params.GetParamValue(paramsTypes, "\CompilerValue\LicenseValidation\Enabled", Params.paramsListDelimiter.newLine)

      Dim brandName As String = ""
      Dim templateURL As String = ""
      ' The brand name comes from the first license brand when IDs match, else from the second
      ' only when it is enabled; otherwise it stays empty.
      If brandId = Me._license.Brands(0).BrandID Then
        brandName = Me._license.Brands(0).BrandName
        templateURL = Me._license.Brands(0).TemplateURL
      ElseIf Me._enableBrand1 AndAlso brandId = Me._license.Brands(1).BrandID Then
        brandName = Me._license.Brands(1).BrandName
        templateURL = Me._license.Brands(1).TemplateURL
      End If

      ' An empty prefix or archive name falls back to the brand name found above.
      If brandPrefix = "" Then
        brandPrefix = brandName
      End If
      If archiveName = "" Then
        archiveName = brandName
      End If

      Dim err As String = ""
      If generateZIP Then
        ' The ZIP path builds the APR with template version 0, since no template is resolved here.
        Dim apr As Byte() = getAPR(err, 0, gScheme.GUID, enableBrand, brandId, skipSIPUserData, skipSIPUserPWD, enableACS, fetchUrlSequence, checkExeName, webAppParamSalt, licenseValidation)
        ' A Nothing or zero-length buffer stops the build with a dialog, using getAPR's message or
        ' a default text.
        If apr Is Nothing OrElse apr.Length = 0 Then
          err = IIf((err > ""), err, "Empty APR buffer")
          Notification.DialogBox.ShowDialogBox(err, False, 0)
          Exit Sub
        End If
        If Not Software.GenerateNinjaEnterpriseZip(err, brandPrefix, apr) Then
          Scripts.SetInnerHTML(val_Link.ClientID, err, "alertRed", True, 0)
        End If
      Else
        Dim smallTemplate As String = ""
        Dim templateVersion As Integer = 0
        ' smallTemplate and templateVersion start empty and zero; their values after this call
        ' feed getAPR and the full build.
        SoftwareNEW.SetSoftwareTemplateInfo(setupTemplate, brandName, smallTemplate, templateVersion)
        Dim apr As Byte() = getAPR(err, templateVersion, gScheme.GUID, enableBrand, brandId, skipSIPUserData, skipSIPUserPWD, enableACS, fetchUrlSequence, checkExeName, webAppParamSalt, licenseValidation)
        If apr Is Nothing OrElse apr.Length = 0 Then
          err = IIf((err > ""), err, "Empty APR buffer")
          Notification.DialogBox.ShowDialogBox(err, False, 0)
          Exit Sub
        End If
        Dim softwareFiles As DataTable = Queries2.Files.GetFiles(gScheme.GUID, True)
        Dim templateAddress As String = ""
        Dim signSoftware As Boolean = _license.enableSignSoftware
        Dim workFolder As String = Me.vars.sys_softwareFolderPath
        Dim NinjaEnterpriseZip As Byte() = Nothing
        Software.GenerateNinjaEnterprise_FULL(err, templateAddress, apr, workFolder, smallTemplate, gScheme.GUID, brandName, enableBrand, brandPrefix, archiveName, paramsTypes, softwareFiles, doDirectDownload, signSoftware, NinjaEnterpriseZip)

        ' A successful direct download streams the ZIP bytes under the name in templateAddress;
        ' otherwise success shows the link and sets the master page's hid_update flag to "1", and
        ' an error is shown in red in val_Link.
        If doDirectDownload AndAlso err = "" Then
          HTTP.ResponseBYTE(NinjaEnterpriseZip, templateAddress, HTTP.ResponseType.application_ZIP, Nothing)
        ElseIf err = "" Then
          If doDirectDownload = False Then
            val_Link.Text = GenerateLink(".exe")
            CType(Me.Master.FindControl("hid_update"), HiddenField).Value = "1"
          End If
        Else
          Scripts.SetInnerHTML(val_Link.ClientID, err, "alertRed", True, 0)
        End If
      End If
      ' Reloads the version text, build path and enable flags so they reflect the build just made.
      Me.LoadValues()
    End Sub

    Private Sub GenerateGPO()
      Dim outDir As String = ""
      ' Reads the last built installer from the slash-converted path stored by LoadValues.
      Dim installerBuffer As Byte() = InOut.FileToByteArray(outDir, pLastBuildPath)
      Dim pArchiveName As String = Queries2.Params.getParamValue(gScheme.GUID, "\CompilerValue\ArchiveName", False)
      Dim pDir As String = Queries2.Params.getParamValue(gScheme.GUID, "\CompilerValue\Dir", False)
      Dim pDeployment As String = Queries2.Params.getParamValue(gScheme.GUID, "\CompilerValue\Deployment", False)
      ' Deployment "1" maps to "/silent" and "2" to "/verysilent"; any other value gives no
      ' switch.
      Select Case pDeployment
        Case "1"
          pDeployment = "/silent"
        Case "2"
          pDeployment = "/verysilent"
        Case Else
          pDeployment = ""
      End Select
      ' One archive name serves both files: "Setup" gives "Setup.zip" for the package and
      ' "Setup.exe" for the installer inside it.
      Dim gpoZipName As String = String.Format("{0}.zip", pArchiveName)
      pArchiveName = String.Format("{0}.exe", pArchiveName)
      Dim gpoZipBuffer As Byte() = Software.GenerateNinjaEnterpriseGPO(gpoZipName, installerBuffer, pArchiveName, pDir, pDeployment)
      HTTP.ResponseBYTE(gpoZipBuffer, gpoZipName, HTTP.ResponseType.application_GPOZIP, Nothing)
    End Sub

    ''' <summary>
    ''' Vrati APR byte array pro download software SoftwareNEW - download metody
    ''' </summary>
    Private Function getAPR(ByRef err As String, ByVal templateVersion As Integer, ByVal schemeGUID As String, ByVal isBrand As Boolean, ByVal schemeBrandID As Integer, _
      ByVal skipSIPUserData As Boolean, ByVal skipSIPUserPWD As Boolean, ByVal acsActive As Boolean, ByVal fetchUrlSequence As AutoprovConsts.fetchUrlSequence, _
      ByVal checkExeName As String, ByVal webAppParamSalt As String, ByVal licenseValidation As Boolean) As Byte()
      ' Branded schemes with branding licensed pass a list of APR parameters built from the
      ' firmware and configuration parameter sets; all others pass the individual flags, with err
      ' filled on failure.
      Dim apr As Byte() = Nothing
      If _license.enableBranding And isBrand Then
        Dim paramsTypes As String = Queries2.Params.getParams(schemeGUID, AutoprovConsts.ParamsTypes.Firmware)
        Dim cfgParameters As String = Queries2.Params.getParams(schemeGUID, AutoprovConsts.ParamsTypes.configuration)
        Dim aprParams As List(Of PhoneParams.AprParam) = PhoneParams.GetDbAprParams(paramsTypes, cfgParameters, "")
        apr = Software.GenerateAPR(err, templateVersion, False, schemeGUID, aprParams, _license)
      Else
        apr = Software.GenerateAPR(err, templateVersion, False, schemeGUID, schemeBrandID, _license, fetchUrlSequence, checkExeName, licenseValidation, webAppParamSalt, skipSIPUserData, skipSIPUserPWD, acsActive, "", "", False, "")
      End If
      Return apr
    End Function

#End Region

End Class
