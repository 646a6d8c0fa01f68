#Region "References"
Imports System.IO
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports AutoprovConsts
Imports Helpers.Common
Imports HelpersAutoprov.Common
Imports HelpersBrileVia
Imports HelpersObnorelTelerik
Imports Telerik.Web.UI
#End Region

Partial Class editor_phone_params_schemes
    Inherits Page
    ''' <summary>
    ''' Per-user state taken from Session("SessionVariables") in _initPage and written back in
    ''' Page_Unload, so changes made during a request (such as toggling vars.Brands) carry over to
    ''' the next request.
    ''' </summary>
    Protected vars As SessionVars
    ''' <summary>
    ''' Guards _initPage so its body runs once per page instance. rGrid_Init is its only caller
    ''' here, and the grid's Init event fires before Page_Load, so everything _initPage sets up is
    ''' ready by the time Page_Load runs.
    ''' </summary>
    Private _pageInitialized As Boolean = False
    ''' <summary>
    ''' View right for schemes. Together with _rightEdit it is handed to PageRights.HasPageRights,
    ''' and _rightEdit also controls whether the edit, copy-GUID, send-message, duplicate, delete
    ''' and remove columns are visible and whether the command row is shown.
    ''' </summary>
    Private _rightShow As Boolean = False
    Private _rightEdit As Boolean = False
    ''' <summary>
    ''' The license object comes from Application state, so every user shares it. It supplies the
    ''' brands, poll timer defaults, the provisioning URL, the salt key and several flags that turn
    ''' grid columns on or off.
    ''' </summary>
    Private _license As HelpersAutoprov.XLicense.Lic
    Private _enableContacts As Boolean = False
    Private _enableACSProvisioning As Boolean = False
    ''' <summary>
    ''' Only this flag decides whether the toggle-brand button column is visible.
    ''' </summary>
    Private _IsWwwWeltaVoSuperAdmin As Boolean = False
    Private Const _modalPopUpID As String = "ajax_popup"
    Private Const _modalEditorID As String = "ajax_editor"
    ''' <summary>
    ''' Column definitions built in rGrid_Init. The order they are added is the order the columns
    ''' appear. The same list is passed to RenderTableView and again to RenderColumnCreated, so both
    ''' calls must see an identical list.
    ''' </summary>
    Private _gridCols As New List(Of HelpersObnorelTelerik.RadGrid.GridColumn)

#Region "Constants"
    ''' <summary>
    ''' DataMember of the master table view. ColumnCreated and ItemCreated compare against it so
    ''' they only act on the schemes table. The other data member names here are lookup tables used
    ''' by the dropdown columns.
    ''' </summary>
    Private Const _dataMemberSchemes As String = "Schemes"
    Private Const _dataMemberPollTimer As String = "PollTimer"
    Private Const _dataMemberPolls As String = "Polls"
    Private Const _dataMemberBrands As String = "Brands"
    Private Const _dataMemberFetchUrlSequences As String = "FetchUrlSequences"
    ''' <summary>
    ''' Command names double as column unique names. ItemCommand switches on them and cells are
    ''' found by them, so renaming one means changing every place it is used, including the
    ''' substring test in the client-side OnRequestStart handler.
    ''' </summary>
    Private Const _commEdit As String = "COMMAND_Edit"
    Private Const _commToggleBrand As String = "COMMAND_ToggleBrand"
    Private Const _commDuplicate As String = "COMMAND_Duplicate"
    Private Const _commExport As String = "COMMAND_Export"
    Private Const _commDelete As String = "COMMAND_Delete"
    ''' <summary>
    ''' No column carries this command. ItemCreated puts it onto the delete button of rows that are
    ''' marked deleted, which is how the Restore case in ItemCommand is reached.
    ''' </summary>
    Private Const _commRestore As String = "COMMAND_Restore"
    Private Const _commRemove As String = "COMMAND_Remove"
    Private Const _commPollReload As String = "COMMAND_PollReload"
    Private Const _commSendMessage As String = "COMMAND_SendMessage"
    Private Const _commEcho As String = "COMMAND_Echo"
    Private Const _commCopyGUID As String = "COMMAND_CopyGUID"
    ''' <summary>
    ''' The _i_ names serve as column unique names, data-key names, keys in the hashtable read by
    ''' rGridSave and, for Description and phoneId, the database column names passed to
    ''' ExistingValue.
    ''' </summary>
    Private Const _i_GUID As String = "GUID"
    Private Const _i_Deleted As String = "Deleted"
    Private Const _i_showActions As String = "ShowActions"
    Private Const _i_ShowParams As String = "ShowParams"
    Private Const _i_ShowParamsEditor As String = "ShowParamsEditor"
    Private Const _i_ShowAccounts As String = "ShowAccounts"
    Private Const _i_ShowContacts As String = "ShowContacts"
    Private Const _i_ShowLogs As String = "ShowLogs"
    Private Const _i_ShowBrandFiles As String = "ShowBrandFiles"
    Private Const _i_ShowSetup As String = "ShowSetup"
    Private Const _i_ShowStats As String = "ShowStats"
    Private Const _i_boolActive As String = "boolActive"
    Private Const _i_Description As String = "Description"
    Private Const _i_phoneId As String = "phoneId"
    Private Const _i_boolDisablePoll As String = "boolDisablePoll"
    Private Const _i_pollTimer As String = "pollTimer"
    Private Const _i_boolACSActive As String = "boolACSActive"
    Private Const _i_ACSServer As String = "ACSServer"
    Private Const _i_boolPriorPoll As String = "boolPriorPoll"
    Private Const _i_pollIndex As String = "pollIndex"
    Private Const _i_brandId As String = "brandId"
    Private Const _i_maxLicences As String = "maxLicences"
    Private Const _i_pollCount As String = "pollCount"
    Private Const _i_validUntil As String = "validUntil"
    Private Const _i_Force As String = "Force"
    Private Const _i_boolForceDisplayName As String = "boolForceDisplayName"
    Private Const _i_boolForceUsername As String = "boolForceUsername"
    Private Const _i_boolForceAuthUsername As String = "boolForceAuthUsername"
    Private Const _i_boolForcePassword As String = "boolForcePassword"
    Private Const _i_fetchUrlSequence As String = "fetchUrlSequence"
    Private Const _i_setupTemplate As String = "SetupTemplate"
    Private Const _i_compiledVersion As String = "CompiledVersion"
    Private Const _i_hasAlternativeSetupTemplate As String = "hasAlternativeSetupTemplate"
#End Region

#Region "Page labels"
    ''' <summary>
    ''' Localized texts. LoadLabels fills them from resources during _initPage, before the grid
    ''' columns that use them as headers and tooltips are created.
    ''' </summary>
    Private _t_pageTitle As String
    Private _t_addNew As String
    Private _t_edit As String
    Private _t_setActivated As String
    Private _t_setDeactivated As String
    Private _t_delete As String
    Private _t_duplicate As String
    Private _a_duplicate As String
    Private _t_restore As String
    Private _t_remove As String
    Private _a_delete As String
    Private _a_remove As String
    ''' <summary>
    ''' Success message shown after a command works. ItemCommand appends service-reload notes to it,
    ''' but only for the current request, because LoadLabels sets it again on each request.
    ''' </summary>
    Private _a_dataSaved As String
    Private _t_noRecords As String
    Private _t_export As String
    Private _a_export As String
    Private _t_sendMessage As String
    Private _a_schemeDuplicated As String
    Private _t_PollReload As String
    Private _a_PollReload As String
    ''' <summary>
    ''' The _h_ fields are grid column header texts, given to the GridColumn constructors in
    ''' rGrid_Init.
    ''' </summary>
    Private _h_active As String
    Private _h_description As String
    Private _h_phoneId As String
    Private _h_disablePoll As String
    Private _h_pollTimer As String
    Private _h_priorPoll As String
    Private _h_pollIndex As String
    Private _h_brandId As String
    Private _h_ACSActive As String
    Private _h_ACSServer As String
    Private _h_fetchUrlSequence As String
    Private _h_maxLicences As String
    Private _h_validUntil As String
    Private _h_force As String
    Private _h_forceDisplayName As String
    Private _h_forceUsername As String
    Private _h_forceAuthUsername As String
    Private _h_forcePassword As String
    Private _h_setupVersion As String
    ''' <summary>
    ''' The _e_ fields are validation messages that rGridSave collects. They are shown together,
    ''' joined by line breaks, in one dialog.
    ''' </summary>
    Private _e_checkInput As String
    Private _e_emptyDescription As String
    Private _e_emptyPhoneID As String
    Private _e_invalidMaxLicences As String
    Private _e_invalidDate As String
    Private _e_existingDescription As String
    Private _e_existingPhoneId As String
    Private _e_emptyParams As String
    Private _t_params As String
    Private _t_paramsEditor As String
    Private _t_accounts As String
    Private _t_logs As String
    Private _t_contacts As String
    Private _t_brandSetups As String
    Private _t_pollStats As String
    Private _t_echo As String
    Private _t_brandFiles As String
    Private _t_activeScheme As String
    Private _t_notActiveScheme As String
    Private _t_duplicateSchemesParams As String
    Private _t_duplicateSchemesParamsGroups As String
    Private _t_duplicateSchemesParamsGroupsAccounts As String
    Private _t_toggleBrand As String
    Private _a_toggleBrand As String
#End Region

#Region "Private"
    ''' <summary>
    ''' One-time page setup: load the session, check rights, read the license and module flags, then
    ''' load labels and set the title. The labels have to be loaded here because LoadLabels reads
    ''' vars.Language.
    ''' </summary>
    Private Sub _initPage()
        If Not _pageInitialized Then
            _pageInitialized = True
            vars = Session("SessionVariables")

            ' A missing session object or an agent with an empty GUID sends the user to the error
            ' page. With one argument, Response.Redirect ends the response, so nothing after it
            ' runs for such a request.
            If vars Is Nothing OrElse vars.agent.GUID = "" Then Response.Redirect("../../editor/builder/error.aspx")

            With vars.agent
                _rightShow = PageRights.HasRight(vars.agent, Enums.Rights.Scheme_View)
                _rightEdit = PageRights.HasRight(vars.agent, Enums.Rights.Scheme_Edit)
                PageRights.HasPageRights(vars.agent, _rightShow, _rightEdit, "You are not allowed to see this page!")
                ' The license is read before the module checks and before any grid column work,
                ' since those depend on its brands and flags.
                _license = Application("Application_License")
                _IsWwwWeltaVoSuperAdmin = HelpersAutoprov.Common.IsMelvaRexSuperAdmin(_license.customerGUID, vars.agent.AgentType)
                ' The Addressbook module gates the contacts column (together with the contacts
                ' right), and the ACS provisioning module gates both ACS columns and the ACS
                ' values read in rGridSave.
                _enableContacts = HelpersAutoprov.XLicense.ModuleIsenabled(_license, HelpersAutoprov.XLicense.Enums.Modules.Addressbook)
                _enableACSProvisioning = HelpersAutoprov.XLicense.ModuleIsenabled(_license, HelpersAutoprov.XLicense.Enums.Modules.acs_provisioning)
                LoadLabels()
                SetPageTitle(_t_pageTitle)
            End With

        End If
    End Sub
#End Region

#Region "Enums"
    ''' <summary>
    ''' Values of the duplicate radio list. btn_DuplicateScheme_Click compares the posted value with
    ''' CStr of these members to choose how deep the copy goes. NotSet has no list item.
    ''' </summary>
    Private Enum enuDuplicateSchemeMethod
        NotSet = 0
        Schemes_Params = 1
        Schemes_Params_Groups = 2
        Schemes_Params_Groups_Accounts = 3
    End Enum

    ''' <summary>
    ''' These numbers are written into the generated JavaScript (getUrl, getTitle, showDetails) and
    ''' into each row's onclick calls. Server and client both use CInt of the same member, so they
    ''' stay in step if a value changes.
    ''' </summary>
    Private Enum enuShowDetailTypes
        params = 1
        paramsEditor = 2
        accounts = 3
        logs = 4
        contacts = 5
        pollStats = 6
        brandFiles = 8
        brandSetups = 9
    End Enum
#End Region

#Region "Class SetupTemplates"
    ''' <summary>
    ''' Typed row for the dataset's SetupTemplates table, built with DataTableToList when a row
    ''' enters edit mode.
    ''' </summary>
    Private Class SetupTemplates
        Public Property BrandID() As Integer
        Public Property BrandName() As String
        Public Property Version() As String
        Public Property Build() As String
    End Class
#End Region

#Region "Page_Load"

    ''' <summary>
    ''' Runs on every request. Ajax settings and client scripts are registered each time, while
    ''' dropdown and radio contents are filled only on the first GET and then kept across postbacks
    ''' by the controls themselves.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        LoadAjax()

        If Not IsPostBack Then LoadObjects()
        ' LoadJS must run on postbacks too, because the registered script blocks are emitted again
        ' with every response.
        LoadJS()
        Helpers.RadWindow.RegisterShowMessageEditor(True)
    End Sub

    ''' <summary>
    ''' Stores the possibly changed vars back in the session at the end of each request. This is how
    ''' btn_Brands_Click's toggle and the scheme list updates made for partner agents persist.
    ''' </summary>
    Protected Sub Page_Unload(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Unload
        If Not vars Is Nothing Then
            Session("SessionVariables") = vars
        End If
    End Sub

    ''' <summary>
    ''' Builds the client-side helpers: getUrl and getTitle map a detail type to a page and title,
    ''' showDetails opens the detail window, showDuplicateScheme fills and opens the duplicate
    ''' dialog, and setSetupTemplates fills the template dropdown of the row being edited.
    ''' </summary>
    Private Sub LoadJS()
        Dim sbJS As New StringBuilder
        Dim NL As String = Environment.NewLine
        ' Hidden field in the master page. showDetails writes the grid's UniqueID into it before
        ' opening a window.
        Dim fieldID_AjaxRequestArgs = DirectCast(Master.FindControl("hid_AjaxRequestArgs"), HiddenField).ClientID
        Dim controlID_RadWin As String = DirectCast(Master.FindControl("rWinManager"), RadWindowManager).Windows.Item(0).ClientID

        ' Example: getUrl(3, sid) yields
        ' ../../editor/phone_params/accounts.aspx?sid=<sid>&top_width=<window width>. A type that
        ' matches nothing leaves url empty, so only the query string is returned.
        sbJS.Append(NL & "function getUrl(type, sid){")
        sbJS.Append(NL & "    var url = """";")
        sbJS.AppendFormat(NL & "if (type=={0}) url = ""{1}"";", CInt(enuShowDetailTypes.params), "../../editor/phone_params/params.aspx")
        sbJS.AppendFormat(NL & "if (type=={0}) url = ""{1}"";", CInt(enuShowDetailTypes.paramsEditor), "../../editor/phone_params/paramsEditor.aspx")
        sbJS.AppendFormat(NL & "if (type=={0}) url = ""{1}"";", CInt(enuShowDetailTypes.accounts), "../../editor/phone_params/accounts.aspx")
        sbJS.AppendFormat(NL & "if (type=={0}) url = ""{1}"";", CInt(enuShowDetailTypes.contacts), "../../editor/phone_params/contacts.aspx")
        sbJS.AppendFormat(NL & "if (type=={0}) url = ""{1}"";", CInt(enuShowDetailTypes.logs), "../../editor/logs/logsScheme.aspx")
        sbJS.AppendFormat(NL & "if (type=={0}) url = ""{1}"";", CInt(enuShowDetailTypes.brandFiles), "../../editor/phone_params/brandFiles.aspx")
        sbJS.AppendFormat(NL & "if (type=={0}) url = ""{1}"";", CInt(enuShowDetailTypes.brandSetups), "../../editor/phone_params/brandSetup.aspx")
        sbJS.AppendFormat(NL & "if (type=={0}) url = ""{1}"";", CInt(enuShowDetailTypes.pollStats), "../../editor/phone_params/pollStats.aspx")
        sbJS.Append(NL & "    url = url + '?sid=' + sid + '&top_width=' + $(window).width();")
        sbJS.Append(NL & "    return url;")
        sbJS.Append(NL & "}")

        ' desc is placed into the title as HTML. It arrives already HTML-encoded by
        ' rGridItemDataBound and then JavaScript- and attribute-encoded for the onclick attribute.
        sbJS.Append(NL & "function getTitle(type, desc){")
        sbJS.Append(NL & "    var title = """";")
        sbJS.AppendFormat(NL & "if (type=={0}) title = ""{1}"";", CInt(enuShowDetailTypes.params), "Params")
        sbJS.AppendFormat(NL & "if (type=={0}) title = ""{1}"";", CInt(enuShowDetailTypes.paramsEditor), "Params editor")
        sbJS.AppendFormat(NL & "if (type=={0}) title = ""{1}"";", CInt(enuShowDetailTypes.accounts), "Groups/Accounts")
        sbJS.AppendFormat(NL & "if (type=={0}) title = ""{1}"";", CInt(enuShowDetailTypes.contacts), "Contacts")
        sbJS.AppendFormat(NL & "if (type=={0}) title = ""{1}"";", CInt(enuShowDetailTypes.logs), "Logs")
        sbJS.AppendFormat(NL & "if (type=={0}) title = ""{1}"";", CInt(enuShowDetailTypes.brandFiles), "Brand files")
        sbJS.AppendFormat(NL & "if (type=={0}) title = ""{1}"";", CInt(enuShowDetailTypes.brandSetups), "Setup builder")
        sbJS.AppendFormat(NL & "if (type=={0}) title = ""{1}"";", CInt(enuShowDetailTypes.pollStats), "Poll statistics")
        sbJS.Append(NL & "    title = ""<span class='subTitle2'>""+ title +""</span><span class='description2'>""+ desc +""</span>"";")
        sbJS.Append(NL & "    return title;")
        sbJS.Append(NL & "}")

        ' Window width is the browser width minus 60, except for brand files and brand setups,
        ' which are fixed at 640. Example: a 1280-pixel window opens a 1220-pixel wide params
        ' window.
        sbJS.Append(NL & "function showDetails(type, sid, desc){")
        sbJS.Append(NL & "    var width = $(window).width() - 60;")
        sbJS.AppendFormat(NL & "if (type=={0}) width = 640;", CInt(enuShowDetailTypes.brandFiles))
        sbJS.AppendFormat(NL & "if (type=={0}) width = 640;", CInt(enuShowDetailTypes.brandSetups))
        sbJS.AppendFormat(NL & "$('#{0}').val('{1}');", fieldID_AjaxRequestArgs, rGrid.UniqueID)
        sbJS.AppendFormat(NL & "radWin_Open(getUrl(type, sid), getTitle(type, desc), width, null, $('#{0}'));", rGrid.ClientID)
        sbJS.Append(NL & "}")

        ' Puts the scheme GUID into hid_ExportSchemeGUID, shows the description and opens the
        ' jQuery UI dialog registered in LoadObjects. Its button then posts to
        ' btn_DuplicateScheme_Click, which reads that hidden field.
        sbJS.Append(NL & "function showDuplicateScheme(sid, desc){")
        sbJS.AppendFormat(NL & "  $('#{0}').val(sid);", hid_ExportSchemeGUID.ClientID)
        sbJS.AppendFormat(NL & "  $('#{0}').html(desc);", td_DuplicateSchemeDesc.ClientID)
        sbJS.AppendFormat(NL & "  $('#{0}').dialog('open')", tbl_DuplicateScheme.ClientID)
        sbJS.Append(NL & "}")

        sbJS.Append(NL & "$(function(){")

        'guid
        sbJS.AppendFormat(NL & "  $('.{0}').click(function(){{", "btn_copy_guid")
        ' Shows the GUID stored in the data-guid attribute of the button that
        ' rGridItemDataBoundEdit adds to the copy-GUID cell.
        sbJS.Append(NL & "            ak_open_ui_dialog({ title:'GUID', content:$(this).attr('data-guid'), width:240, height:60 });")
        sbJS.Append(NL & "        });")

        'Brand ID
        sbJS.AppendFormat(NL & "  $('.{0}').change(function(){{", "dd_scheme_brand_id")
        ' When the brand dropdown of the edited row changes, the template list is rebuilt for the
        ' new brand with nothing selected, unless the new brand is the one the row was saved with.
        sbJS.Append(NL & "            setSetupTemplates( $(this).val(), '' );")
        sbJS.Append(NL & "        });")

        'Setup template
        sbJS.AppendFormat(NL & "  $('.{0}').change(function(){{", "dd_scheme_setup_template")
        ' Copies the chosen template into the hidden text box, which is the grid editor that
        ' ExtractValuesFromItem reads in rGridSave. The dropdown itself is never read on the
        ' server.
        sbJS.AppendFormat(NL & "      $('.{0}').val( $(this).val() );", "tbox_scheme_setup_template")
        sbJS.Append(NL & "        });")
        sbJS.Append(NL & "});")

        ' Set by the edit-mode script in rGridItemDataBoundEdit, so that switching back to the
        ' original brand restores its stored template.
        sbJS.Append(NL & "var savedBrandID = 0;")
        sbJS.Append(NL & "var savedSetupTemplate = '';")
        sbJS.Append(NL & "var arrSetupTemplates = new Array();")

        ' One array entry per template returned for the licensed brands, in the form [brandID,
        ' 'version/build']. Example: brand 2, version 5.1, build 300 gives [2, '5.1/300'].
        For Each tpl In Queries2.Schemes.GetSetupTemplates(_license.Brands)
            sbJS.AppendFormat(NL & "arrSetupTemplates.push( [{0}, '{1}/{2}'] );", tpl.BrandID, tpl.Version, tpl.Build)
        Next

        ' Clears the dropdown, adds an empty option, then appends one option for each template of
        ' brand_id. The hidden text box gets selected_value only when at least one template
        ' matches, so for a brand without templates its previous value stays.
        sbJS.Append(NL & "function setSetupTemplates(brand_id, selected_value){")
        sbJS.AppendFormat(NL & "  $('.{0} option').remove(); $('.{0} optgroup').remove(); $('.{0}').append($('<option/>'));", "dd_scheme_setup_template")
        sbJS.Append(NL & "        for (var i=0; i<arrSetupTemplates.length; i++) {")
        sbJS.Append(NL & "            if (parseInt(arrSetupTemplates[i][0])==parseInt(brand_id)) {")
        sbJS.Append(NL & "                if (parseInt(brand_id)==savedBrandID) selected_value=savedSetupTemplate;")
        sbJS.AppendFormat(NL & "          $('.{0}').val( selected_value );", "tbox_scheme_setup_template")
        sbJS.Append(NL & "                var opt = $('<option/>').val(arrSetupTemplates[i][1]).html(arrSetupTemplates[i][1]);")
        sbJS.Append(NL & "                if (selected_value==arrSetupTemplates[i][1]) opt.attr('selected', 'selected');")
        sbJS.AppendFormat(NL & "          $('.{0}').append( opt );", "dd_scheme_setup_template")
        sbJS.Append(NL & "            }")
        sbJS.Append(NL & "        }")
        sbJS.Append(NL & "}")

        ' Registered under a fixed key and type. ScriptManager emits a given type and key only
        ' once per response.
        ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "js_editor_phone_params_schemes", sbJS.ToString, True)
    End Sub

    ''' <summary>
    ''' Makes the grid update itself through the master page's RadAjaxManager, showing the loading
    ''' panel. The client OnRequestStart handler turns Ajax off for export postbacks, because the
    ''' export writes a file attachment, which a partial-page update cannot deliver.
    ''' </summary>
    Private Sub LoadAjax()
        Dim ajxMng As RadAjaxManager = DirectCast(Master.FindControl("rAjaxManager"), RadAjaxManager)
        Dim ajxLdp As RadAjaxLoadingPanel = DirectCast(Master.FindControl("rAjaxLoadPanel"), RadAjaxLoadingPanel)
        ajxMng.AjaxSettings.AddAjaxSetting(rGrid, rGrid, ajxLdp)
        ajxMng.ClientEvents.OnRequestStart = "rAjaxManager_OnRequestStart"

        Dim sbJS As New StringBuilder
        sbJS.Append("function rAjaxManager_OnRequestStart(ajaxManager, eventArgs) {")
        ' Matches when the postback event target contains the text COMMAND_Export, which is what
        ' the export button's target carries as the export column's unique name.
        sbJS.AppendFormat("   if (eventArgs.get_eventTarget().indexOf('{0}') >= 0)", _commExport)
        sbJS.Append("             eventArgs.set_enableAjax(false);")
        sbJS.Append("}")

        HelpersBrileVia.Scripts.RegisterClientScriptBlock(sbJS.ToString, "")
    End Sub

    ''' <summary>
    ''' Loads the texts for the current user's language. The numbers passed to GetString select
    ''' entries under the page name, grouped as the section markers show.
    ''' </summary>
    Private Sub LoadLabels()
        Dim resMan As System.Resources.ResourceManager = HelpersBrileVia.Resources.GetResourceManager(vars.Language)
        Dim pageName As String = "editor_builder_phone_params_schemes"
        Dim k As String = ""
        '#########################
        ' Grid labels
        '#########################
        Dim keyLabel As String = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 1, False)
        ' The grid label fields (add, edit, duplicate, delete, restore, remove, activate states,
        ' saved, no records) are assigned only through this call.
        HelpersBrileVia.Resources.SetGridStrings(resMan, keyLabel, _t_addNew, _t_edit, _t_duplicate, _a_duplicate, _t_delete, _a_delete, _t_restore, _t_remove, _a_remove, _t_setActivated, _t_setDeactivated, _a_dataSaved, _t_noRecords)

        '#########################
        ' Page title
        '#########################
        _t_pageTitle = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 2, True)

        '#########################
        ' Headers
        '#########################
        _h_active = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 10, True)
        _h_description = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 11, True)
        _h_phoneId = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 12, True)
        _h_disablePoll = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 13, True)
        _h_pollTimer = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 14, True)
        _h_priorPoll = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 15, True)
        _h_pollIndex = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 16, True)
        _h_brandId = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 17, True)
        _h_ACSActive = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 18, True)
        _h_ACSServer = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 19, True)
        _h_maxLicences = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 20, True)
        _h_validUntil = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 21, True)
        _h_force = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 22, True)
        _h_forceDisplayName = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 23, True)
        _h_forceUsername = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 24, True)
        _h_forceAuthUsername = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 25, True)
        _h_forcePassword = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 26, True)
        _h_fetchUrlSequence = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 27, True)
        _h_setupVersion = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 28, True)
        '#########################
        ' Text
        '#########################
        _t_export = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 31, False)
        _a_export = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 32, False)
        _t_sendMessage = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 33, False)
        _t_PollReload = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 34, False)
        _a_PollReload = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 35, False)
        _a_schemeDuplicated = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 36, False)

        '#########################
        ' Error messages
        '#########################
        _e_checkInput = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 37, False)
        _e_emptyDescription = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 38, False)
        _e_emptyPhoneID = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 39, False)
        _e_existingDescription = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 40, False)
        _e_existingPhoneId = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 41, False)
        _e_emptyParams = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 42, False)
        _e_invalidDate = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 43, False)
        _e_invalidMaxLicences = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 44, False)

        '#########################
        ' Text to localize
        '#########################
        _t_toggleBrand = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 47, False)
        _a_toggleBrand = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 48, False)
        _t_params = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 50, False)
        _t_paramsEditor = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 51, False)
        _t_accounts = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 52, False)
        _t_contacts = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 53, False)
        _t_logs = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 54, False)
        _t_brandSetups = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 55, False)
        _t_brandFiles = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 56, False)
        _t_activeScheme = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 57, False)
        _t_notActiveScheme = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 58, False)
        _t_echo = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 59, False)
        _t_pollStats = HelpersBrileVia.Resources.GetString(resMan, pageName, k, 60, False)
        ' The three duplicate options are fixed English texts rather than resource entries.
        _t_duplicateSchemesParams = "Schemes & params"
        _t_duplicateSchemesParamsGroups = "Schemes, params & groups"
        _t_duplicateSchemesParamsGroupsAccounts = "Schemes, params, groups & accounts"
    End Sub
#End Region

#Region "Load objects"
    ''' <summary>
    ''' First-load setup: brand button, alpha filter, agent filter dropdown, duplicate options and
    ''' the duplicate dialog. The controls keep their state on later postbacks, so this is not
    ''' repeated.
    ''' </summary>
    Private Sub LoadObjects()
        setBrandButton()
        ' The alphaIndex query value is stored in a hidden field so that NeedDataSource can still
        ' pass it on every later postback, when the query string is no longer the source.
        hid_AlphaIndex.Value = Request.QueryString("alphaIndex")

        ' Only agent types ranking below partner get the agent filter. If no agents are returned
        ' the filter cell is hidden instead of showing an empty list.
        If vars.agent.AgentType < HelpersBrileVia.Enums.AgentType.partner Then
            Dim dtblAgents As DataTable = Queries2.Agents.GetAgents_NamesList
            If dtblAgents.Rows.Count = 0 Then
                td_agents.Visible = False
            Else
                td_agents.Visible = True
                With dd_Agents
                    .AutoPostBack = True
                    .DataSource = dtblAgents
                    .DataTextField = "Name"
                    .DataValueField = _i_GUID
                    .DataBind()
                    ' A leading empty item means no filter. Selecting it stores an empty
                    ' hid_AgentGUID, which NeedDataSource then passes as the agent GUID.
                    .Items.Insert(0, New ListItem("", ""))
                End With
            End If
        Else
            td_agents.Visible = False
        End If


        With rad_DuplicateScheme
            .CellPadding = 0
            .CellSpacing = 0
            .Items.Add(New ListItem(_t_duplicateSchemesParams, CStr(enuDuplicateSchemeMethod.Schemes_Params)))
            .Items.Add(New ListItem(_t_duplicateSchemesParamsGroups, CStr(enuDuplicateSchemeMethod.Schemes_Params_Groups)))
            .Items.Add(New ListItem(_t_duplicateSchemesParamsGroupsAccounts, CStr(enuDuplicateSchemeMethod.Schemes_Params_Groups_Accounts)))
            ' The first option (schemes and params only) is preselected, so an untouched dialog
            ' performs the shallowest copy.
            .Items(0).Selected = True
        End With

        btn_DuplicateScheme.ImageUrl = Consts.URLs.Images.Icons.x32.duplicate
        ' Turns tbl_DuplicateScheme into a jQuery UI dialog titled with the duplicate label.
        ' showDuplicateScheme opens it on the client.
        HelpersBrileVia.jQueryUI.RegisterDialogControl(tbl_DuplicateScheme.ClientID, Form.ClientID, _t_duplicate, 0, "")
    End Sub

    ''' <summary>
    ''' The toggle cell is visible only when branding is licensed and the agent is a distributor,
    ''' yet the icon and text are set whenever branding is licensed. When vars.Brands is true the
    ''' button offers a switch back to auto-provisioning schemes.
    ''' </summary>
    Private Sub setBrandButton()
        'brand toggle
        td_brands.Visible = (_license.enableBranding And vars.agent.AgentType = HelpersBrileVia.Enums.AgentType.distributor)
        If _license.enableBranding Then
            If vars.Brands Then
                btn_Brands.ImageUrl = Consts.URLs.Images.Icons.x16.brandX
                btn_Brands.AlternateText = "Click to show auto-provisioning schemes"
            Else
                btn_Brands.ImageUrl = Consts.URLs.Images.Icons.x16.brand_
                btn_Brands.AlternateText = "Click to show brand schemes"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Flips the session flag and rebinds. NeedDataSource passes vars.Brands to getSchemes, so the
    ''' grid switches list, and Page_Unload saves the new flag.
    ''' </summary>
    Protected Sub btn_Brands_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_Brands.Click
        vars.Brands = Not vars.Brands
        setBrandButton()
        rGrid.Rebind()
    End Sub

    Protected Sub dd_Agents_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles dd_Agents.SelectedIndexChanged
        ' Reads the raw posted value rather than SelectedValue and keeps it in a hidden field.
        ' NeedDataSource uses it only for agents allowed to view all schemes.
        hid_AgentGUID.Value = Request.Form(dd_Agents.UniqueID)
        rGrid.Rebind()
    End Sub

    ''' <summary>
    ''' Server half of the duplicate dialog. The scheme GUID comes from the hidden field filled by
    ''' showDuplicateScheme and the depth from the posted radio value. Nothing happens when no GUID
    ''' was posted.
    ''' </summary>
    Protected Sub btn_DuplicateScheme_Click(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) Handles btn_DuplicateScheme.Click
        Dim GUID As String = Request.Form(hid_ExportSchemeGUID.UniqueID)

        If GUID > "" Then
            Dim newGUID As String = ""

            Dim deep As Boolean = False
            Dim deepGroups As Boolean = False

            ' Posted value mapping: "1" copies neither, "2" sets deep, "3" sets deep and
            ' deepGroups. Any other value leaves both False, the same as "1".
            Dim duplicateMethod As String = Request.Form(rad_DuplicateScheme.UniqueID)

            If duplicateMethod = CStr(enuDuplicateSchemeMethod.Schemes_Params) Then
                deep = False
                deepGroups = False
            ElseIf duplicateMethod = CStr(enuDuplicateSchemeMethod.Schemes_Params_Groups) Then
                deep = True
                deepGroups = False
            ElseIf duplicateMethod = CStr(enuDuplicateSchemeMethod.Schemes_Params_Groups_Accounts) Then
                deep = True
                deepGroups = True
            End If

            ' newGUID receives the copy's GUID. A partner agent only sees schemes on its own list,
            ' so the copy is appended there and the list is saved as a semicolon-joined string.
            If Queries2.Schemes.duplicateScheme(GUID, newGUID, deep, deepGroups) Then
                If vars.agent.AgentType = HelpersBrileVia.Enums.AgentType.partner Then
                    vars.agent.Schemes.Add(newGUID)
                    Queries2.Agents.UpdateSchemes(vars.agent.GUID, HelpersBrileVia.Common.ArrayToString(vars.agent.Schemes, ";"))
                End If
                Notification.DialogBox.ShowDialogBox(_a_schemeDuplicated, True, 3)
            End If
            ' Clearing the hidden GUID keeps a later postback from acting on the same scheme
            ' again.
            hid_ExportSchemeGUID.Value = ""
            rGrid.Rebind()
        End If
    End Sub
#End Region

#Region "Grid"
    ''' <summary>
    ''' Runs before Page_Load, so it calls _initPage first: everything below needs vars, the license
    ''' and the labels. Columns are defined here on every request, so the column set exists before
    ''' postback events and view state are applied.
    ''' </summary>
    Protected Sub rGrid_Init(sender As Object, e As System.EventArgs) Handles rGrid.Init
        _initPage()
        HelpersObnorelTelerik.RadGrid.SetGeneralSettings(rGrid, True, "Default", 0, 0)
        HelpersObnorelTelerik.Style.RadGrid.SetStyle_Autoprov()
        HelpersObnorelTelerik.RadGrid.ImgFolder = Consts.URLs.Images.FolderPath
        HelpersObnorelTelerik.RadGrid.ImgURLEdit = "ico16_edit.png"
        HelpersObnorelTelerik.RadGrid.ImgURLUpdate = "ico16_update.png"
        HelpersObnorelTelerik.RadGrid.ImgURLCancel = "ico16_cancel.png"

        ' These rights, together with license flags, supply the visibility argument of the
        ' matching detail-icon columns. The logs and stats icons are always shown.
        Dim showParams As Boolean = PageRights.HasRight(vars.agent, Enums.Rights.Params_SchemeParams)
        Dim showParamsEditor As Boolean = PageRights.HasRight(vars.agent, Enums.Rights.Params_ParamsEditor)
        Dim showAccounts As Boolean = PageRights.HasRight(vars.agent, Enums.Rights.Params_SchemeAccounts)
        Dim showContacts As Boolean = _enableContacts And PageRights.HasRight(vars.agent, Enums.Rights.Params_SchemeContacts)
        Dim showSetups As Boolean = PageRights.HasRight(vars.agent, Enums.Rights.Setups_View)
        Dim showBrandFiles As Boolean = PageRights.HasRight(vars.agent, Enums.Rights.Brands_BrandedFiles_View)
        Dim showSetupTemplate As Boolean = PageRights.HasRight(vars.agent, Enums.Rights.Setups_SetupTemplate_View)

        '#########################
        ' Columns
        '#########################

        Dim activatePollTimer As Boolean = _license.activatePollTimer
        Dim allowDisablePolling As Boolean = _license.allowDisablePolling
        ' Brand dropdown only when the license has at least two brands and the second one is
        ' enabled. AndAlso keeps Brands(1) from being read when there is one brand or none.
        Dim showBrands As Boolean = _license.Brands.Count > 1 AndAlso _license.Brands(1).Enabled
        ' Fetch URL sequences show for hosted servers or when a fallback provisioning URL is set
        ' (any non-empty string).
        Dim showFetchUrlSequences As Boolean = (_license.serverType = HelpersAutoprov.XLicense.Enums.ServerType.hosted) Or _license.fallbackAutoprovURL > ""
        Dim colSetupTemplate = "Template"
        Dim colCompiledVersion = "Compiled"

        With _gridCols
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_commEdit, _rightEdit, 30, GridButtonColumnType.ImageButton, _t_edit))

            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_ShowParams, showParams, "", 16, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_ShowParamsEditor, showParamsEditor, "", 16, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_ShowAccounts, showAccounts, "", 16, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_ShowContacts, showContacts, "", 16, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_ShowLogs, True, "", 16, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_ShowBrandFiles, showBrandFiles, "", 16, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_ShowSetup, showSetupTemplate, "", 16, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_ShowStats, True, "", 16, HorizontalAlign.NotSet, HorizontalAlign.NotSet))

            ' In view mode this cell is blanked; in edit mode rGridItemDataBoundEdit hides its
            ' text box and adds the GUID button.
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_commCopyGUID, _rightEdit, "", 1, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_boolActive, True, _h_active))
            ' Lookup columns name a dataset table and its value and name fields. Their editors are
            ' dropdowns, and rGridSave reads the selected value.
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_brandId, showBrands, _h_brandId, 1, _dataMemberBrands, "value", "name", HorizontalAlign.NotSet, HorizontalAlign.NotSet))

            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_setupTemplate, True, colSetupTemplate, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_compiledVersion, True, colCompiledVersion, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))

            'brand Options
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_Description, True, _h_description, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_phoneId, False, _h_description, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_boolDisablePoll, allowDisablePolling, _h_disablePoll))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_pollTimer, True, _h_pollTimer, 1, _dataMemberPollTimer, "value", "name", HorizontalAlign.NotSet, HorizontalAlign.Right))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_boolPriorPoll, True, _h_priorPoll))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_pollIndex, True, _h_pollIndex, 1, _dataMemberPolls, "value", "name", HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            ' The poll-reload button exists only when the license turns on the poll timer.
            ' ItemCommand handles it under _commPollReload.
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_commPollReload, activatePollTimer, "", 1, GridButtonColumnType.ImageButton, _t_PollReload, _a_PollReload, "ico16_reload.png"))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_commSendMessage, _rightEdit, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))

            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_boolACSActive, _enableACSProvisioning, _h_ACSActive))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_ACSServer, _enableACSProvisioning, _h_ACSServer, 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_maxLicences, True, _h_maxLicences, 0, HorizontalAlign.Center, HorizontalAlign.Center))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_validUntil, True, _h_validUntil, 0, HorizontalAlign.Center, HorizontalAlign.Center))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_Force, True, _h_force, 0, HorizontalAlign.Right, HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_boolForceDisplayName, True, _h_forceDisplayName))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_boolForceUsername, True, _h_forceUsername))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_boolForceAuthUsername, True, _h_forceAuthUsername))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_boolForcePassword, True, _h_forcePassword))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_i_fetchUrlSequence, showFetchUrlSequences, _h_fetchUrlSequence, 1, _dataMemberFetchUrlSequences, "value", "name", HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_commEcho, _license.enableXWCGEchos, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))

            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_commToggleBrand, _IsWwwWeltaVoSuperAdmin, "", 1, GridButtonColumnType.ImageButton, _t_toggleBrand, _a_toggleBrand, ""))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_commDuplicate, _rightEdit, "", 0, HorizontalAlign.NotSet, HorizontalAlign.NotSet))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_commExport, True, "", 1, GridButtonColumnType.ImageButton, _t_export, _a_export, "ico16_export.png"))
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_commDelete, _rightEdit, "", 1, GridButtonColumnType.ImageButton, _t_delete, _a_delete, "ico16_delete.png"))
            ' The remove button is hidden in ItemCreated unless the row is marked deleted, so
            ' permanent removal is offered only after a soft delete.
            .Add(New HelpersObnorelTelerik.RadGrid.GridColumn(_commRemove, _rightEdit, "", 1, GridButtonColumnType.ImageButton, _t_remove, _a_remove, "ico16_remove.png"))
        End With

        HelpersObnorelTelerik.RadGrid.RenderTableView(rGrid.MasterTableView, _gridCols)

        With rGrid.MasterTableView
            ' Four data keys per row. GUID identifies the scheme in every command, phoneId feeds
            ' the echo link, Deleted selects the restore/remove buttons and
            ' hasAlternativeSetupTemplate changes the template cell.
            .DataKeyNames = New String() {_i_GUID, _i_phoneId, _i_Deleted, _i_hasAlternativeSetupTemplate}
            .DataMember = _dataMemberSchemes
            ' The command row with the add button appears only for users with the edit right.
            .CommandItemDisplay = IIf(_rightEdit, GridCommandItemDisplay.Top, GridCommandItemDisplay.None)

            .EditFormSettings.ColumnNumber = 3
            ' In-place editing puts the editors into the row's own cells, which is why
            ' rGridItemDataBoundEdit looks up and replaces editors column by column.
            .EditMode = GridEditMode.InPlace

            .AllowPaging = True
            .PagerStyle.Mode = GridPagerMode.NextPrevAndNumeric
            .PagerStyle.Position = GridPagerPosition.Top
        End With
    End Sub

    ''' <summary>
    ''' Supplies the dataset on each bind. Besides the Schemes table it has to contain the lookup
    ''' tables and a SetupTemplates table, which rGridItemDataBoundEdit reads from the same
    ''' DataSource.
    ''' </summary>
    Protected Sub rGrid_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles rGrid.NeedDataSource
        Dim agentGUID As String = ""
        ' Distributor and lower agent types see all schemes, optionally filtered by the chosen
        ' agent. Other agents get an empty agent GUID and their own vars.agent.Schemes list.
        Dim viewAll As Boolean = vars.agent.AgentType <= HelpersBrileVia.Enums.AgentType.distributor
        If viewAll Then agentGUID = hid_AgentGUID.Value
        Dim setupsPath As String = IO.Path.Combine(vars.sys_softwareFolderPath, "Setups\")
        Dim ds As DataSet = Queries2.Schemes.getSchemes(viewAll, vars.agent.Schemes, agentGUID, vars.Brands, False, hid_AlphaIndex.Value, _license.pollTimer, _license.Brands, setupsPath)
        rGrid.DataSource = ds
        ' Page size is set on each bind from the session setting.
        rGrid.PageSize = vars.sys_recordsetCountSchemes
    End Sub

    ''' <summary>
    ''' Applies the per-column settings only to columns of the schemes table view.
    ''' </summary>
    Protected Sub rGrid_ColumnCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridColumnCreatedEventArgs) Handles rGrid.ColumnCreated
        If e.OwnerTableView.DataMember = _dataMemberSchemes Then
            HelpersObnorelTelerik.RadGrid.RenderColumnCreated(_gridCols, e.OwnerTableView.Columns, True)
        End If
    End Sub

    ''' <summary>
    ''' ItemCreated runs on every request, postbacks included, unlike ItemDataBound. Swapping the
    ''' delete button to restore here means the changed CommandName still holds when the click is
    ''' handled, so ItemCommand gets the Restore case. ItemIndex -1 (the insert row) is skipped.
    ''' </summary>
    Protected Sub rGrid_ItemCreated(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid.ItemCreated
        If TypeOf e.Item Is GridCommandItem Then
            If e.Item.OwnerTableView.DataMember = _dataMemberSchemes Then
                HelpersObnorelTelerik.RadGrid.RenderCommandRow(e.Item, _t_addNew, "", "ico32_add.png")
            End If
        ElseIf TypeOf e.Item Is GridDataItem Then
            Dim dItem As GridDataItem = e.Item
            If dItem.ItemIndex > -1 Then
                If CBool(HelpersObnorelTelerik.RadGrid.GetKeyValue(dItem, _i_Deleted)) Then
                    With DirectCast(dItem(_commDelete).Controls(0), ImageButton)
                        ' Removes the attributes the delete button was created with before it is
                        ' reused as the restore button.
                        .Attributes.Clear()
                        .ImageUrl = Consts.URLs.Images.Icons.x16.restore
                        .CommandName = _commRestore
                        .ToolTip = _t_restore
                    End With
                    dItem.CssClass = "rgRow rgRowDeleted"
                Else
                    With DirectCast(dItem(_commRemove).Controls(0), ImageButton)
                        .Visible = False 'only visible if the scheme is or was deleted
                    End With
                End If

                With DirectCast(dItem(_commToggleBrand).Controls(0), ImageButton)
                    ' The toggle icon follows the current list: brand_ while the brand list is
                    ' shown, brandX otherwise.
                    .ImageUrl = IIf(vars.Brands, Consts.URLs.Images.Icons.x16.brand_, Consts.URLs.Images.Icons.x16.brandX)
                End With
            End If
        End If
    End Sub

    ''' <summary>
    ''' Edit and insert rows get the editor setup; all other data rows get the view formatting.
    ''' </summary>
    Protected Sub rGrid_ItemDataBound(ByVal sender As Object, ByVal e As Telerik.Web.UI.GridItemEventArgs) Handles rGrid.ItemDataBound
        If TypeOf e.Item Is GridDataItem Then
            Dim dItem As GridDataItem = e.Item
            If dItem.IsInEditMode Then
                rGridItemDataBoundEdit(dItem)
            Else
                rGridItemDataBound(dItem)
            End If
        End If
    End Sub

    ''' <summary>
    ''' View formatting for one row: it encodes the description, builds the detail, duplicate, echo
    ''' and send-message links, formats licences and dates, fills defaults and colours the brand and
    ''' template cells.
    ''' </summary>
    Private Sub rGridItemDataBound(ByVal dItem As GridDataItem)
        'set buttons with the link
        Dim sid As String = dItem.OwnerTableView.DataKeyValues(dItem.ItemIndex)(_i_GUID)
        Dim phoneID As String = dItem.OwnerTableView.DataKeyValues(dItem.ItemIndex)(_i_phoneId)
        ' The grid shows empty values as &nbsp;, which must not be encoded. Every other
        ' description is HTML-encoded here, and the encoded text is then reused in the script
        ' calls below.
        If dItem(_i_Description).Text <> "&nbsp;" Then dItem(_i_Description).Text = HttpUtility.HtmlEncode(dItem(_i_Description).Text)
        Dim desc As String = dItem(_i_Description).Text
        Dim validUntil As DateTime = dItem(_i_validUntil).Text
        Dim maxLicences As Integer = dItem(_i_maxLicences).Text

        'Hide inexisting Force option
        If dItem(_i_pollIndex).Text = "" Or dItem(_i_pollIndex).Text = Polls.none.ToString() Then dItem(_i_pollIndex).Text = "&nbsp;"
        dItem(_i_Force).Text = "&nbsp;"
        dItem(_commCopyGUID).Text = "&nbsp;"

        ' The checkbox is displayed inverted. rGridSave stores 1 when the box is unchecked, so the
        ' box reads as polling on. Example: a stored 1 (disabled) shows unchecked.
        If dItem(_i_boolDisablePoll).HasControls AndAlso TypeOf dItem(_i_boolDisablePoll).Controls(0) Is CheckBox Then
            Dim checkBox_INV As CheckBox = dItem(_i_boolDisablePoll).Controls(0)
            checkBox_INV.Checked = Not checkBox_INV.Checked
        End If

        Dim lnkIcon As String = "<img src=""{0}"" alt=""{1}"" border=""0"" />"
        ' The description goes into a script string inside an onclick attribute.
        Dim jsDesc As String = HttpUtility.HtmlAttributeEncode(HttpUtility.JavaScriptStringEncode(desc))
        ' The doubled braces survive this Format as {0}, so each icon below fills in its detail
        ' type later. Example: accounts gives return showDetails(3, '<sid>', '<desc>').
        Dim urlTemplate As String = String.Format("return showDetails({{0}}, '{0}', '{1}')", sid, jsDesc)
        Dim urlDuplicate As String = String.Format("showDuplicateScheme('{0}', '{1}')", sid, jsDesc)

        ' The echo link starts from the base, SIP user and SIP password fetch URL parameters plus
        ' an echo flag, and is appended to the license's provisioning URL after xwcg.aspx.
        Dim qsFetchUrl As New StringBuilder
        HelpersAutoprov.Software.BuildFetchUrlQS(qsFetchUrl, AutoprovConsts.Software.FetchURL.Names.Base, AutoprovConsts.Software.FetchURL.Values.Base)
        HelpersAutoprov.Software.BuildFetchUrlQS(qsFetchUrl, AutoprovConsts.Software.FetchURL.Names.SipUserData, AutoprovConsts.Software.FetchURL.Values.SipUserData)
        HelpersAutoprov.Software.BuildFetchUrlQS(qsFetchUrl, AutoprovConsts.Software.FetchURL.Names.SipUserPwd, AutoprovConsts.Software.FetchURL.Values.SipUserPwd)
        qsFetchUrl.Append("&echo")
        Dim urlEcho As String = _license.autoprovURL
        urlEcho = urlEcho & "xwcg.aspx"
        urlEcho = urlEcho & qsFetchUrl.ToString
        ' Each %%...%% placeholder is replaced by a fixed sample value encrypted with the license
        ' salt key. license_id gets a new random GUID on each bind, and tagstr carries this
        ' scheme's phone ID.
        urlEcho = urlEcho.Replace("%%winuser%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_winuser", _license.saltKey))
        urlEcho = urlEcho.Replace("%%winworkgroup%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_workgroup", _license.saltKey))
        urlEcho = urlEcho.Replace("%%windomain%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_domain", _license.saltKey))
        urlEcho = urlEcho.Replace("%%wincomputername%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_computername", _license.saltKey))
        urlEcho = urlEcho.Replace("%%winlocalip%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("192.168.0.99", _license.saltKey))
        urlEcho = urlEcho.Replace("%%license_id%%", HelpersAutoprov.HelpersNinjaTools.EncryptString(System.Guid.NewGuid.ToString, _license.saltKey))
        urlEcho = urlEcho.Replace("%%lcid%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("1033", _license.saltKey))
        urlEcho = urlEcho.Replace("%%intusername%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_intuser", _license.saltKey))
        urlEcho = urlEcho.Replace("%%intpassword%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_intpass", _license.saltKey))
        urlEcho = urlEcho.Replace("%%userid%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_user", _license.saltKey))
        urlEcho = urlEcho.Replace("%%authusername%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_authuser", _license.saltKey))
        urlEcho = urlEcho.Replace("%%displayname%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_display", _license.saltKey))
        urlEcho = urlEcho.Replace("%%password%%", HelpersAutoprov.HelpersNinjaTools.EncryptString("test_pass", _license.saltKey))
        urlEcho = urlEcho.Replace("%%tagstr%%", HelpersAutoprov.HelpersNinjaTools.EncryptString(phoneID, _license.saltKey))

        Dim echoLink As String = String.Format(lnkIcon, Consts.URLs.Images.Icons.x16.download, _t_echo)


        ' Every detail icon uses the same template, filled with its enum value, so the click opens
        ' showDetails with the right page for this scheme.
        dItem(_i_ShowParams).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.params, _t_params, String.Format(urlTemplate, CInt(enuShowDetailTypes.params)), "")
        dItem(_i_ShowParamsEditor).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.paramsEditor, _t_paramsEditor, String.Format(urlTemplate, CInt(enuShowDetailTypes.paramsEditor)), "")
        dItem(_i_ShowAccounts).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.accounts, _t_accounts, String.Format(urlTemplate, CInt(enuShowDetailTypes.accounts)), "")
        dItem(_i_ShowContacts).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.contacts, _t_contacts, String.Format(urlTemplate, CInt(enuShowDetailTypes.contacts)), "")
        dItem(_i_ShowLogs).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.logs, _t_logs, String.Format(urlTemplate, CInt(enuShowDetailTypes.logs)), "")
        dItem(_i_ShowBrandFiles).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.folder, _t_brandFiles, String.Format(urlTemplate, CInt(enuShowDetailTypes.brandFiles)), "")
        dItem(_i_ShowSetup).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.setup, _t_brandSetups, String.Format(urlTemplate, CInt(enuShowDetailTypes.brandSetups)), "")
        dItem(_i_ShowStats).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.stats, _t_pollStats, String.Format(urlTemplate, CInt(enuShowDetailTypes.pollStats)), "")
        dItem(_commEcho).Text = HelpersBrileVia.HTML.LinkTag(urlEcho, echoLink, "", HelpersBrileVia.HTML.LinkTarget.blank)
        dItem(_commDuplicate).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.duplicate, _t_duplicate, urlDuplicate, "")

        'maxLicences and validUntil
        If maxLicences > 0 Then
            dItem(_i_maxLicences).Text = maxLicences
        Else
            'Set infinite char if max licences are not used
            dItem(_i_maxLicences).Text = "&infin;"
        End If

        'date visible only if year > 1899
        If validUntil.Year > 1899 Then
            dItem(_i_validUntil).Text = HelpersBrileVia.Common.FormatDate(validUntil, False)
            dItem(_i_validUntil).CssClass = IIf(validUntil < Today, "lbl_alert", "")
        Else
            dItem(_i_validUntil).Text = "&nbsp;"
        End If

        Dim PollTimerText As String = dItem(_i_pollTimer).Text
        ' An empty poll timer shows the license default followed by a double-quote character.
        ' Example: a default of 60 shows as 60".
        If PollTimerText = "" Or PollTimerText = "&nbsp;" Then dItem(_i_pollTimer).Text = String.Format("{0}""", _license.pollTimer)

        'send message
        Dim messageEditorParams() As String = New String() {"false", Enums.AutoprovMessageSenders.ByScheme, sid, "", "", jsDesc}
        Dim jsSendMessage As String = String.Format("showMessageEditor({0}, {1}, '{2}', '{3}', '{4}', '{5}')", messageEditorParams)
        dItem(_commSendMessage).Text = HelpersBrileVia.HTML.ImageTag(Consts.URLs.Images.Icons.x16.sendMessage, _t_sendMessage, jsSendMessage, "")

        ' These are shared settings on BrandSetups. View mode sets them to ---/--- and edit mode
        ' to ???, so they have to be set right before each getBuildVersionNumber call.
        Helpers.BrandSetups.NoVersionInfoText = "---/---"
        Helpers.BrandSetups.VersionInfoFormat = "{0}/{1}"
        dItem(_i_compiledVersion).Text = Helpers.BrandSetups.getBuildVersionNumber(vars.sys_softwareFolderPath, sid, True)

        ' Brand names containing "juggler" or "ninja" get their own text colours. Other brands
        ' keep the default.
        If HelpersBrileVia.Common.StringsContains(dItem(_i_brandId).Text, "juggler") Then
            dItem(_i_brandId).Style.Add("color", "steelblue")
        ElseIf HelpersBrileVia.Common.StringsContains(dItem(_i_brandId).Text, "ninja") Then
            dItem(_i_brandId).Style.Add("color", "mediumseagreen")
        End If

        ' A scheme with an alternative setup template shows a marker instead of its template text.
        ' Otherwise the text is encoded (unless it is &nbsp;) and coloured.
        If CBool(HelpersObnorelTelerik.RadGrid.GetKeyValue(dItem, _i_hasAlternativeSetupTemplate)) Then
            dItem(_i_setupTemplate).Text = "*Alt.Setup"
            dItem(_i_setupTemplate).CssClass = "lbl_alert"
        Else
            If dItem(_i_setupTemplate).Text <> "&nbsp;" Then dItem(_i_setupTemplate).Text = HttpUtility.HtmlEncode(dItem(_i_setupTemplate).Text)
            dItem(_i_setupTemplate).Style.Add("color", "darkmagenta")
        End If
    End Sub

    ''' <summary>
    ''' Prepares the edit or insert row. It replaces editors with buttons, images, literals or a
    ''' date picker, sets defaults for new rows and wires the brand and template dropdowns to the
    ''' client script from LoadJS.
    ''' </summary>
    Private Sub rGridItemDataBoundEdit(ByVal dItem As GridDataItem)
        Dim schemeGUID As String = HelpersObnorelTelerik.RadGrid.GetKeyValue(dItem, _i_GUID)

        'apply center CSS
        For Each cell As TableCell In dItem.Cells
            cell.Style.Add("vertical-align", "middle")
        Next

        'reset width for the edit column
        dItem(_commEdit).Width = Unit.Pixel(35)

        'add copy GUID button
        Dim grdEditMngr As GridEditManager = dItem.EditManager
        Dim tbox_copyGUID As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_commCopyGUID), GridTextBoxColumnEditor).TextBoxControl
        Dim buttonGuidCss As String = "btn_copy_guid"
        Dim btn_copyGUID As New HtmlControls.HtmlInputButton
        With btn_copyGUID
            .Value = "guid"
            .Attributes.Add("class", buttonGuidCss)
            .Attributes.Add("data-guid", schemeGUID)
            .Style.Add("padding", "2px 2px")
            .Style.Add("font-size", "80%")
        End With
        tbox_copyGUID.Parent.Controls.Add(btn_copyGUID)
        tbox_copyGUID.Visible = False

        'Manage brandID and setupTemplate
        Dim cellBrandID As DropDownList = dItem(_i_brandId).Controls(0)
        cellBrandID.CssClass = "dd_scheme_brand_id"
        Dim brandID As Integer = cellBrandID.SelectedValue
        Dim dtSetupTemplates As DataTable = DirectCast(dItem.OwnerTableView.DataSource, DataSet).Tables("SetupTemplates")
        Dim lstSetupTemplates As List(Of SetupTemplates) = HelpersBrileVia.Data.DataTableToList(Of SetupTemplates)(dtSetupTemplates)

        'disable setup template if exists an alternative setup template
        Dim tbox_setupTemplate As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_i_setupTemplate), GridTextBoxColumnEditor).TextBoxControl
        ' Hidden with CSS rather than Visible=False so it is still rendered and posted.
        ' setSetupTemplates writes the chosen template into it, and rGridSave reads it as the
        ' setup template.
        tbox_setupTemplate.Style.Add("display", "none")

        ' A scheme with an alternative setup template gets only a literal and no dropdown, so its
        ' stored template text is posted back unchanged.
        If CBool(HelpersObnorelTelerik.RadGrid.GetKeyValue(dItem, _i_hasAlternativeSetupTemplate)) Then
            tbox_setupTemplate.Parent.Controls.Add(ctrl_addLiteral("ALT.Setup"))
        Else
            Dim dd_setupTemplate As New DropDownList
            dd_setupTemplate.CssClass = "dd_scheme_setup_template"
            tbox_setupTemplate.Parent.Controls.Add(dd_setupTemplate)
            tbox_setupTemplate.CssClass = "tbox_scheme_setup_template"

            ' Records the row's brand and template and fills the dropdown when the page loads. The
            ' template is JavaScript-encoded because it sits inside a quoted string.
            Dim js As String = String.Format("savedBrandID={0}; savedSetupTemplate='{1}'; setSetupTemplates({0}, '{1}')", brandID, HttpUtility.JavaScriptStringEncode(tbox_setupTemplate.Text))
            ScriptManager.RegisterClientScriptBlock(Me.Page, Me.Page.GetType(), "", js, True)
        End If
        tbox_setupTemplate = Nothing

        'compiled
        Helpers.BrandSetups.NoVersionInfoText = " ??? "
        Helpers.BrandSetups.VersionInfoFormat = "{0}/{1}"
        Dim compiledSetupVersion As String = Helpers.BrandSetups.getBuildVersionNumber(vars.sys_softwareFolderPath, schemeGUID, True)
        Dim tbox_compiledVersion As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_i_compiledVersion), GridTextBoxColumnEditor).TextBoxControl
        tbox_compiledVersion.Visible = False
        tbox_compiledVersion.Parent.Controls.Add(ctrl_addLiteral(compiledSetupVersion))

        'set active
        If dItem.ItemIndex < 0 Then
            Dim cbox_check As CheckBox = DirectCast(grdEditMngr.GetColumnEditor(_i_boolActive), GridCheckBoxColumnEditor).CheckBoxControl
            cbox_check.Checked = True
        End If

        'INV set DisablePoll
        Dim cbox_disablePoll As CheckBox = DirectCast(grdEditMngr.GetColumnEditor(_i_boolDisablePoll), GridCheckBoxColumnEditor).CheckBoxControl
        ' Same inversion as view mode, so the box is checked when polling is on. rGridSave
        ' reverses it again.
        cbox_disablePoll.Checked = Not cbox_disablePoll.Checked


        'description
        Dim tbox_descr As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_i_Description), GridTextBoxColumnEditor).TextBoxControl
        ' Description is limited to 255 characters and gets a client filter for special
        ' characters. Empty or duplicate descriptions are rejected in rGridSave.
        tbox_descr.Columns = 28
        tbox_descr.MaxLength = 255
        Helpers.Scripts.RegisterInputFilterAJAX(tbox_descr.ClientID, Helpers.Scripts.InputFilterType.specialChars)

        'phone id
        Dim tbox_phoneID As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_i_phoneId), GridTextBoxColumnEditor).TextBoxControl
        tbox_phoneID.Columns = 32
        tbox_phoneID.MaxLength = 32

        'Set a default GUID
        If dItem.ItemIndex < 0 Then
            tbox_phoneID.Text = HelpersBrileVia.Common.NewGUID(32)
        End If

        'max licences
        Dim tbox_maxLicences As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_i_maxLicences), GridTextBoxColumnEditor).TextBoxControl
        tbox_maxLicences.Columns = 4
        tbox_maxLicences.MaxLength = 6
        ' A new row or a stored 0 shows an empty box. Saving an empty box gives 0 again, so
        ' "unlimited" survives an edit unchanged.
        If dItem.ItemIndex < 0 Then
            tbox_maxLicences.Text = ""
        Else
            Dim maxLicences = CInt(tbox_maxLicences.Text)
            If maxLicences = 0 Then
                tbox_maxLicences.Text = ""
            Else
                tbox_maxLicences.Text = CStr(maxLicences)
            End If
        End If

        ' Only agent types below partner may change the licence count. For other agents the box is
        ' read-only, and its value is still posted and saved as it stands.
        If vars.agent.AgentType < HelpersBrileVia.Enums.AgentType.partner Then
            Helpers.Scripts.RegisterInputFilterAJAX(tbox_maxLicences.ClientID, Helpers.Scripts.InputFilterType.numericOnly)
        Else
            tbox_maxLicences.ReadOnly = True
            tbox_maxLicences.CssClass = "tBoxDisabled"
        End If


        'valid until
        Dim tbox_validUntil As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_i_validUntil), GridTextBoxColumnEditor).TextBoxControl
        tbox_validUntil.Visible = False
        Dim dt_validUntil As New RadDatePicker
        tbox_validUntil.Parent.Controls.Add(dt_validUntil)
        dt_validUntil.ID = "tBox_validUntil"
        dt_validUntil.RegisterWithScriptManager = True
        dt_validUntil.Width = Unit.Pixel(90)
        dt_validUntil.DateInput.DateFormat = "dd.MM.yyyy"
        dt_validUntil.DateInput.DisplayDateFormat = "dd.MM.yyyy"
        ' Existing rows preselect their stored date only if its year is after 1899, so the "no
        ' date" value leaves the picker empty.
        If dItem.ItemIndex > -1 Then
            Dim dtm As DateTime = tbox_validUntil.Text
            If dtm.Year > 1899 Then
                dt_validUntil.SelectedDate = CDate(tbox_validUntil.Text)
            End If
        End If

        ' Style for the date picker's input, registered under a fixed key.
        Dim sbCSS As New Text.StringBuilder
        sbCSS.Append(".RadPicker .RadInput .riTextBox {")
        sbCSS.Append("    color: black;")
        sbCSS.Append("    border: solid 1px gray;")
        sbCSS.Append("    background: #d4dbe3;")
        sbCSS.Append("    font-size:11px;")
        sbCSS.Append("    padding:3px 2px 3px 2px;")
        sbCSS.Append("    -webkit-border-radius: 3px;")
        sbCSS.Append("    -moz-border-radius: 3px;")
        sbCSS.Append("    border-radius: 3px;")
        sbCSS.Append("}")
        HelpersBrileVia.Styles.RegisterStyleBlock(sbCSS, "cssRadDatePicker")
        tbox_validUntil = Nothing

        'img Show params
        Dim tbox_ShowParams As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_i_ShowParams), GridTextBoxColumnEditor).TextBoxControl
        tbox_ShowParams.Visible = False
        Dim img_ShowParams As New System.Web.UI.WebControls.Image
        img_ShowParams.ImageUrl = Consts.URLs.Images.Icons.x16.params_
        tbox_ShowParams.Parent.Controls.Add(img_ShowParams)
        tbox_ShowParams = Nothing

        'img Show params editor
        Dim tbox_ShowParamsEditor As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_i_ShowParamsEditor), GridTextBoxColumnEditor).TextBoxControl
        tbox_ShowParamsEditor.Visible = False
        Dim img_ShowParamsEditor As New System.Web.UI.WebControls.Image
        img_ShowParamsEditor.ImageUrl = Consts.URLs.Images.Icons.x16.paramsEditor_
        tbox_ShowParamsEditor.Parent.Controls.Add(img_ShowParamsEditor)
        tbox_ShowParamsEditor = Nothing

        'img Show accounts
        Dim tbox_ShowAccounts As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_i_ShowAccounts), GridTextBoxColumnEditor).TextBoxControl
        tbox_ShowAccounts.Visible = False
        Dim img_ShowAccounts As New System.Web.UI.WebControls.Image
        img_ShowAccounts.ImageUrl = Consts.URLs.Images.Icons.x16.accounts_
        tbox_ShowAccounts.Parent.Controls.Add(img_ShowAccounts)
        tbox_ShowAccounts = Nothing

        'img Show contacts
        Dim tbox_ShowContacts As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_i_ShowContacts), GridTextBoxColumnEditor).TextBoxControl
        tbox_ShowContacts.Visible = False
        Dim img_ShowContacts As New System.Web.UI.WebControls.Image
        img_ShowContacts.ImageUrl = Consts.URLs.Images.Icons.x16.contacts_
        tbox_ShowContacts.Parent.Controls.Add(img_ShowContacts)
        tbox_ShowContacts = Nothing

        'img Show logs
        Dim tbox_ShowLogs As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_i_ShowLogs), GridTextBoxColumnEditor).TextBoxControl
        tbox_ShowLogs.Visible = False
        Dim img_ShowLogs As New System.Web.UI.WebControls.Image
        img_ShowLogs.ImageUrl = Consts.URLs.Images.Icons.x16.logs_
        tbox_ShowLogs.Parent.Controls.Add(img_ShowLogs)
        tbox_ShowLogs = Nothing

        'img Show Brand Files
        Dim tbox_ShowBrandFiles As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_i_ShowBrandFiles), GridTextBoxColumnEditor).TextBoxControl
        tbox_ShowBrandFiles.Visible = False
        Dim img_ShowBrandFiles As New System.Web.UI.WebControls.Image
        img_ShowBrandFiles.ImageUrl = Consts.URLs.Images.Icons.x16.folder_
        tbox_ShowBrandFiles.Parent.Controls.Add(img_ShowBrandFiles)
        tbox_ShowBrandFiles = Nothing

        'img Show Setups
        Dim tbox_ShowSetup As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_i_ShowSetup), GridTextBoxColumnEditor).TextBoxControl
        tbox_ShowSetup.Visible = False
        Dim img_ShowSetup As New System.Web.UI.WebControls.Image
        img_ShowSetup.ImageUrl = Consts.URLs.Images.Icons.x16.setup_
        tbox_ShowSetup.Parent.Controls.Add(img_ShowSetup)
        tbox_ShowSetup = Nothing

        'img show Stats
        Dim tbox_ShowStats As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_i_ShowStats), GridTextBoxColumnEditor).TextBoxControl
        tbox_ShowStats.Visible = False
        Dim img_ShowStats As New System.Web.UI.WebControls.Image
        img_ShowStats.ImageUrl = Consts.URLs.Images.Icons.x16.stats_
        tbox_ShowStats.Parent.Controls.Add(img_ShowStats)
        tbox_ShowStats = Nothing

        'set blank force column
        Dim tbox_Force As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_i_Force), GridTextBoxColumnEditor).TextBoxControl
        tbox_Force.Visible = False
        tbox_Force.Parent.Controls.Add(ctrl_addLiteral("&nbsp;"))
        tbox_Force = Nothing

        'BLANK: echo
        Dim tbox_echo As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_commEcho), GridTextBoxColumnEditor).TextBoxControl
        tbox_echo.Visible = False
        tbox_echo.Parent.Controls.Add(ctrl_addLiteral("&nbsp;"))
        tbox_echo = Nothing

        'BLANK: Duplicate
        Dim tbox_duplicate As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_commDuplicate), GridTextBoxColumnEditor).TextBoxControl
        tbox_duplicate.Visible = False
        tbox_duplicate.Parent.Controls.Add(ctrl_addLiteral("&nbsp;"))
        tbox_duplicate = Nothing

        'BLANK: Send message
        Dim tbox_sendMessage As TextBox = DirectCast(grdEditMngr.GetColumnEditor(_commSendMessage), GridTextBoxColumnEditor).TextBoxControl
        tbox_sendMessage.Visible = False
        tbox_sendMessage.Parent.Controls.Add(ctrl_addLiteral("&nbsp;"))
        tbox_sendMessage = Nothing


        'remove imgs
        dItem(_commPollReload).Controls.Clear()
        dItem(_commPollReload).CssClass = ""
        dItem(_commExport).Controls.Clear()
        dItem(_commExport).CssClass = ""
        dItem(_commDelete).Controls.Clear()
        dItem(_commDelete).CssClass = ""
        dItem(_commRemove).Controls.Clear()
        dItem(_commRemove).CssClass = ""
    End Sub

    ''' <summary>
    ''' Reads the edited values, validates them, adds every error to errors (ByRef, owned by the
    ''' caller) and saves only when no error was found. An empty schemeGUID means insert.
    ''' </summary>
    Private Sub rGridSave(ByVal schemeGUID As String, ByVal gItem As GridItem, ByRef errors As ArrayList)
        'get values form columns
        Dim dTable As New Hashtable
        ' The hashtable is keyed by column unique names, so the _i_ constants select each value.
        gItem.OwnerTableView.ExtractValuesFromItem(dTable, DirectCast(gItem, GridEditableItem))

        Dim enableBranding As Integer = 0
        ' A scheme is saved as a brand only when branding is licensed and the brand list is
        ' currently shown.
        If _license.enableBranding And vars.Brands Then enableBranding = 1

        'New
        If schemeGUID = "" Then schemeGUID = HelpersBrileVia.Common.NewGUID(32)

        'Common setting
        Dim setupTemplate As String = dTable(_i_setupTemplate)
        Dim description As String = dTable(_i_Description)
        Dim phoneId As String = dTable(_i_phoneId)
        Dim boolActive As Integer = IIf(dTable(_i_boolActive), 1, 0)
        Dim boolPriorPoll As Integer = IIf(dTable(_i_boolPriorPoll), 1, 0)
        Dim pollIndex As Polls = dTable(_i_pollIndex)
        Dim brandId As Integer = dTable(_i_brandId)
        Dim forceDisplayName As Integer = IIf(dTable(_i_boolForceDisplayName), 1, 0)
        Dim forceUsername As Integer = IIf(dTable(_i_boolForceUsername), 1, 0)
        Dim forceAuthUsername As Integer = IIf(dTable(_i_boolForceAuthUsername), 1, 0)
        Dim forcePassword As Integer = IIf(dTable(_i_boolForcePassword), 1, 0)
        Dim fetchUrlSeq As fetchUrlSequence = dTable(_i_fetchUrlSequence)
        Dim maxLicences As String = dTable(_i_maxLicences)


        'InvCommon
        Dim boolDisablePoll As Integer = 0
        Dim pollTimer As Integer = 0
        Dim ACSActive As Integer = 0
        Dim ACSServer As String = ""

        ' Reverses the display inversion: a checked box (polling on) stores 0, an unchecked box
        ' stores 1. Without the polling license the value stays 0.
        If _license.allowDisablePolling Then boolDisablePoll = IIf(dTable(_i_boolDisablePoll), 0, 1)
        pollTimer = dTable(_i_pollTimer)

        ' ACS values are read only when the ACS module is licensed; otherwise 0 and an empty
        ' server are saved.
        If _enableACSProvisioning Then
            ACSActive = IIf(dTable(_i_boolACSActive), 1, 0)
            ACSServer = dTable(_i_ACSServer)
        End If
        Dim maxLicenceCount As Integer = 0
        ' Default used when no date is given. Its year, 1899, is what the display code treats as
        ' "no date".
        Dim validUntil As New Date(1899, 12, 31)
        If description = "" Then errors.Add(_e_emptyDescription)

        ' An empty box saves 0 (unlimited). Non-empty text that CInt cannot convert, such as
        ' "12a", adds the invalid-count error.
        If maxLicences > "" Then
            Try
                maxLicenceCount = CInt(maxLicences)
            Catch
                errors.Add(_e_invalidMaxLicences)
            End Try
        End If

        ' The posted picker text is converted by assigning it to a RadCalendar's SelectedDate. If
        ' that fails, an empty post keeps the default date silently and any other text adds the
        ' invalid-date error.
        Try
            Dim rcValidUntil As New RadCalendar
            rcValidUntil.SelectedDate = Request.Form(gItem.UniqueID & "$tBox_validUntil")
            validUntil = rcValidUntil.SelectedDate
        Catch
            If Request.Form(gItem.UniqueID & "$tBox_validUntil") > "" Then errors.Add(_e_invalidDate)
        End Try

        If phoneId = "" Then errors.Add(_e_emptyPhoneID)
        ' Each uniqueness check is given this scheme's GUID along with the value. A clash on
        ' description or phone ID adds its own error.
        If Queries2.Common.ExistingValue(schemeGUID, dbTables.Schemes, _i_Description, description, GetType(String)) Then errors.Add(_e_existingDescription)
        If Queries2.Common.ExistingValue(schemeGUID, dbTables.Schemes, _i_phoneId, phoneId, GetType(String)) Then errors.Add(_e_existingPhoneId)

        ' Every error is gathered first, so the user sees all problems at once. Nothing is saved
        ' when even one is found.
        If errors.Count = 0 Then
            If Queries2.Schemes.Save(schemeGUID, description, boolActive, enableBranding, phoneId, boolDisablePoll, pollTimer, boolPriorPoll, pollIndex, brandId, setupTemplate, ACSActive, ACSServer, maxLicenceCount, validUntil, forceDisplayName, forceUsername, forceAuthUsername, forcePassword, fetchUrlSeq, 0, False) Then
                ' Partner agents see only schemes on their own list, so a saved scheme's GUID is
                ' appended to the list and the list is stored.
                If vars.agent.AgentType = HelpersBrileVia.Enums.AgentType.partner Then
                    vars.agent.Schemes.Add(schemeGUID)
                    Queries2.Agents.UpdateSchemes(vars.agent.GUID, HelpersBrileVia.Common.ArrayToString(vars.agent.Schemes, ";"))
                End If
            End If
        End If
    End Sub

#Region "Grid post back"
    ''' <summary>
    ''' Handles grid commands. Commands that set bln_success then rebind the grid, ask the
    ''' provisioning service to reload polls and profiles, and show the saved message.
    ''' </summary>
    Protected Sub rGrid_ItemCommand(ByVal source As Object, ByVal e As GridCommandEventArgs) Handles rGrid.ItemCommand
        Dim GUID As String = ""
        Dim bln_success As Boolean = False


        If Not e.Item Is Nothing Then
            ' The row GUID comes from the data keys. The insert row has index -1, so GUID stays
            ' empty and rGridSave creates a new scheme.
            If e.Item.ItemIndex > -1 Then GUID = e.Item.OwnerTableView.DataKeyValues(e.Item.ItemIndex)(_i_GUID)
        End If

        Select Case e.CommandName
            Case "InitInsert"   'add new
                ' Clears the edit indexes so no existing row stays in edit mode while a new one is
                ' inserted.
                e.Item.OwnerTableView.OwnerGrid.EditIndexes.Clear()

            Case _commEdit      'edit item
                ' Editing a row cancels a pending insert, so there is one editor row at a time.
                e.Item.OwnerTableView.IsItemInserted = False

            Case "PerformInsert", "Update"   'save item
                Dim errors As New ArrayList
                ' On errors the command is cancelled, which keeps the row in edit or insert mode
                ' with the user's input, and the messages are shown joined by line breaks.
                rGridSave(GUID, e.Item, errors)
                bln_success = (errors.Count = 0)
                If errors.Count > 0 Then
                    e.Canceled = True
                    Notification.DialogBox.ShowDialogBox(HelpersBrileVia.Common.ArrayToString(errors, "<br>"), False, 0)
                End If

            Case _commPollReload
                ' Marks the scheme's poll for reload using the license poll timer, then tells the
                ' provisioning service to reload poll data. bln_success is not set, so no rebind
                ' follows.
                Queries2.Polling.SetReloadPoll(GUID, "", "", _license.pollTimer)
                Notification.DialogBox.ShowDialogBox(_a_PollReload, True, 3)
                HelpersAutoprov.Services.ReloadAutoprovAppicationData(_license.autoprovURL, HelpersAutoprov.Services.Service.Polls)

            ' Duplication takes no action in this handler; it runs through the client dialog and
            ' btn_DuplicateScheme_Click.
            Case _commDuplicate
            Case _commExport
                ' FileName stays empty, so the file is named export_scheme_ with two underscores,
                ' then the time stamp in yyyyMMdd_HHmmss form, then .bin.
                Dim FileName As String = ""

                Dim ds As New DataSet
                Queries2.ImportExport.ExportSchemes(ds, GUID)

                ' The exported dataset is serialized into bytes. An empty result sends nothing.
                Dim exportData As Byte() = HelpersBrileVia.Data.SerializeDataset(ds, True, "EXPORT_KEY_PLACEHOLDER")
                If exportData.Length > 0 Then
                    Dim exportFileName As String = String.Format("export_scheme_{0}_{1}.bin", FileName, Format(Now, "yyyyMMdd_HHmmss"))
                    ' Writes the bytes as a download. This works only because OnRequestStart turns
                    ' Ajax off for export postbacks.
                    HelpersBrileVia.HTTP.ResponseBYTE(exportData, exportFileName, HelpersBrileVia.HTTP.ResponseType.attachment, Nothing)
                End If

            Case _commToggleBrand
                bln_success = Queries2.Schemes.ToggleIsBrand(GUID)

            Case _commDelete
                ' Delete only marks the scheme. ItemCreated then offers restore and remove for
                ' that row, and remove (RemoveScheme) deletes it outright.
                bln_success = Queries2.Common.SetAsDeleted(dbTables.Schemes, GUID, _i_GUID)

            Case _commRestore  'restore the scheme
                bln_success = Queries2.Common.SetAsRestored(dbTables.Schemes, GUID, _i_GUID)

            Case _commRemove 'remove from the database
                bln_success = Queries2.Schemes.RemoveScheme(GUID)
        End Select

        If bln_success Then
            e.Item.OwnerTableView.OwnerGrid.Rebind()
            ' Each successful service reload adds a line to the message shown for this request. A
            ' failed reload just leaves its line out.
            If HelpersAutoprov.Services.ReloadAutoprovAppicationData(_license.autoprovURL, HelpersAutoprov.Services.Service.Polls) Then _a_dataSaved &= "<br>Poll data reloaded... OK"
            If HelpersAutoprov.Services.ReloadAutoprovAppicationData(_license.autoprovURL, HelpersAutoprov.Services.Service.Profiles) Then _a_dataSaved &= "<br>Profiles reloaded... OK"
            Notification.DialogBox.ShowDialogBox(_a_dataSaved, True, 3)
        End If
    End Sub
#End Region
#End Region
End Class
