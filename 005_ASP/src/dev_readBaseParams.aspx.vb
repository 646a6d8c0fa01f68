' Builds a tabbed editor for a scheme's base parameters and saves the edited values back to the
' database. The parameter definitions come from an XML file, and the current values come from the
' database for the scheme whose ID is held in a hidden field. Page_Init runs on every request.
' GetDbParams must run before ReadBaseParams, because the proxy count it parses decides how many
' account tabs are cloned, and LoadParams needs both. Every control ID is built from a group ID
' and a parameter name, so btn_save_Click can rebuild the same keys and read the posted values
' straight from Request.Form. A registered client script drives the tab strip, greys out rows,
' keeps the custom-login checkboxes exclusive and turns dragged codec rows into a ranking string.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls

''' <summary>
''' Implements IRequiresSessionState, so ASP.NET gives the page read/write access to session state.
''' </summary>
Public Class dev_readBaseParams
    Inherits Page
    Implements System.Web.SessionState.IRequiresSessionState


    ''' <summary>
    ''' Parameter definitions deserialized from the XML file, with the account group expanded into
    ''' numbered clones. They are rebuilt on every request, and both rendering and the save handler
    ''' walk the same group list.
    ''' </summary>
    Private pBaseParams As BaseParams
    ''' <summary>
    ''' Values stored in the database. The entries from the skip-list line go into AprSkipParams,
    ''' and every other non-empty line becomes an entry in AprParams.
    ''' </summary>
    Private pDBPhoneParams As PhoneParams
    ''' <summary>
    ''' After GetDbParams this holds the highest zero-based account index, from 0 to 9. For example,
    ''' a stored MaxProxies of 3 gives 2, and the clone loop 0 To 2 then makes three account tabs.
    ''' </summary>
    Private pMaxProxies As Integer = 0

    ''' <summary>
    ''' Column header texts, loaded by LoadLabels from resource indexes 1 to 7 under one prefix.
    ''' </summary>
    Private pt_useThisValue As String
    Private pt_skipList_Always As String
    Private pt_skipList_DontUseIfExists As String
    Private pt_skipList_UseIfDoesNotExists As String
    Private pt_skipList_PhoneValue As String
    Private pt_skipList_DefaultValue As String
    Private pt_info As String


#Region "Properties"

    ''' <summary>
    ''' Marks the cells that hold skip-list radios or checkboxes. The click handler in LoadJS
    ''' selects its inputs through this class.
    ''' </summary>
    Private Const pCssTdSkipList As String = "td_skiplist"

    ''' <summary>
    ''' This prefix plus GroupId plus paramId forms the radio GroupName, which is the form key the
    ''' save handler reads. The browser posts the value attribute of the chosen radio under that
    ''' key.
    ''' </summary>
    Private Const pRadioSkipListGroupPrefix As String = "skiplistgroup_"
    ''' <summary>
    ''' Each radio ID is one of these prefixes plus GroupId plus paramId. The client script looks
    ''' for the PHONEVALUE and DEFAULTVALUE prefixes inside an ID to decide whether to grey out the
    ''' row.
    ''' </summary>
    Private Const pRadioSkipList_ALWAYS As String = "rad_skiplist_always_"
    Private Const pRadioSkipList_NOTEXISTS As String = "rad_skiplist_notexists_"
    Private Const pRadioSkipList_EXISTS As String = "rad_skiplist_exists_"
    Private Const pRadioSkipList_PHONEVALUE As String = "rad_skiplist_phonevalue_"
    Private Const pRadioSkipList_DEFAULTVALUE As String = "rad_skiplist_defaut_"

    ''' <summary>
    ''' Prefix for the single checkbox shown instead of radios when DisableRadio is 1. The save
    ''' handler treats a posted "on" under this ID as "use the value".
    ''' </summary>
    Private Const pCheckboxSkipList = "cbox_skiplist_"


    ''' <summary>
    ''' Classes put on the custom-login checkboxes. When the UseAutoProvFetchURL box is ticked, the
    ''' script clears every box with the uncheck class, and when it is unticked, it clears every box
    ''' with the check class.
    ''' </summary>
    Private Const pCssCustomLoginCheck As String = "custom_login_check"
    Private Const pCssCustomLoginUncheck As String = "custom_login_uncheck"
    Private Const pCssCheckCustomLoginUseAutoProvFetchURL As String = "check_custom_login_use_autoprov_fetch_url"
    ''' <summary>
    ''' Parameter names that get the uncheck class, matched case-insensitively against ParamName.
    ''' When UseAutoProvFetchURL is true, the save handler sets these, plus RequireUsername, to 0.
    ''' </summary>
    Private pCustomLoginUncheckIDs As String() = {
     "\Accounts\CustomLogin\RequireDisplayname",
     "\Accounts\CustomLogin\RequirePassword",
     "\Accounts\CustomLogin\RequireAuthUsername",
     "\Accounts\CustomLogin\chkRememberDisplaynameVisible",
     "\Accounts\CustomLogin\chkRememberUsernameVisible",
     "\Accounts\CustomLogin\chkRememberPasswordVisible",
     "\Accounts\CustomLogin\chkRememberAuthUsernameVisible"
    }

    ''' <summary>
    ''' Parameter names that get the check class. When UseAutoProvFetchURL is not true, the save
    ''' handler sets these to 0.
    ''' </summary>
    Private pCustomLoginCheckIDs As String() = {
     "\Accounts\CustomLogin\RequireIntUsername",
     "\Accounts\CustomLogin\RequireIntPassword",
     "\Accounts\CustomLogin\chkRememberIntUsernameVisible",
     "\Accounts\CustomLogin\chkRememberIntPasswordVisible"
    }

#End Region

#Region "Page"

    ''' <summary>
    ''' Mono writes its indentation after the line break that opens a text area, and the browser keeps it
    ''' as text, so the writer indents with nothing.
    ''' </summary>
    Protected Overrides Function CreateHtmlTextWriter(tw As TextWriter) As HtmlTextWriter
        Return New HtmlTextWriter(tw, "")
    End Function

    ''' <summary>
    ''' Runs on every request, postbacks included, so pBaseParams and all dynamic controls exist
    ''' again before btn_save_Click reads them.
    ''' </summary>
    Protected Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        HelpersBrileVia.Scripts.RegisterFileHeader(Page, "~/js/jquery.js", "")
        HelpersBrileVia.Scripts.RegisterFileHeader(Page, "~/js/jquery.tablednd.js", "")
        HelpersBrileVia.Scripts.RegisterFileHeader(Page, "~/js/tablednd.js", "")

        HelpersBrileVia.Scripts.RegisterFileHeader(Page, "~/js/kendo.all.min.js", "")
        ' Replaces "../../" with "../" in the shared style URLs, so each path climbs one directory
        ' level fewer.
        HelpersBrileVia.Styles.RegisterStyleFile(Page, Replace(Consts.URLs.CSS.kendoCommon, "../../", "../"), "")
        HelpersBrileVia.Styles.RegisterStyleFile(Page, Replace(Consts.URLs.CSS.kendoSilver, "../../", "../"), "")

        HelpersBrileVia.Notification.DialogBox.InitDialogBox()

        ' Fixed identifiers. GetDbParams reads by the scheme value, and the save handler writes
        ' under the params value.
        hid_SchemeGUID.Value = "06b9e12f91ca497daa7f6c241aea60ea"
        hid_ParamsGUID.Value = "056e9262a2004dacb8516d098fa07380"

        LoadLabels()
        ' GetDbParams has to come first: ReadBaseParams reads pMaxProxies, and LoadParams reads
        ' pDBPhoneParams.
        GetDbParams()

        ReadBaseParams()
        LoadParams()
        LoadJS()
    End Sub

    Private Sub LoadLabels()
        ' Always uses German resources, whatever the language of the request.
        Dim resourceManager = HelpersBrileVia.Resources.GetResourceManager(HelpersBrileVia.LanguageCodes.German)
        Dim prefix As String = "editor_builder_phone_params_paramsEditorGroup"

        pt_useThisValue = HelpersBrileVia.Resources.GetString(resourceManager, prefix, "", 1, True)
        pt_skipList_Always = HelpersBrileVia.Resources.GetString(resourceManager, prefix, "", 2, True)
        pt_skipList_DontUseIfExists = HelpersBrileVia.Resources.GetString(resourceManager, prefix, "", 3, True)
        pt_skipList_UseIfDoesNotExists = HelpersBrileVia.Resources.GetString(resourceManager, prefix, "", 4, True)
        pt_skipList_PhoneValue = HelpersBrileVia.Resources.GetString(resourceManager, prefix, "", 5, True)
        pt_skipList_DefaultValue = HelpersBrileVia.Resources.GetString(resourceManager, prefix, "", 6, True)
        pt_info = HelpersBrileVia.Resources.GetString(resourceManager, prefix, "", 7, True)
    End Sub

    ''' <summary>
    ''' Parses the stored parameter text. For example, the lines "\skiplist=\A\B=NEVER::\C=EXISTS"
    ''' and "\A\B=1" give two skip entries and one value entry. A skip piece without "=" is dropped.
    ''' pMaxProxies is derived from the parsed values.
    ''' </summary>
    Private Sub GetDbParams()
        Dim dbParams As String = Queries2.Params.getParams(hid_SchemeGUID.Value, AutoprovConsts.ParamsTypes.BaseParams)
        pDBPhoneParams = New PhoneParams()
        pDBPhoneParams.AprParams = New List(Of PhoneParams.AprParam)()
        pDBPhoneParams.AprSkipParams = New List(Of PhoneParams.AprSkipParam)()


        ' The separator matches the Environment.NewLine that the save handler uses to join lines.
        Dim lines = Split(dbParams, Environment.NewLine)
        For Each line In lines
            ' Comparing with "" skips empty lines. VB string comparison treats Nothing as "", so
            ' Nothing lines are skipped as well.
            If line > "" Then
                ' Matched case-insensitively, so the "\SkipList=" line written by the save handler
                ' is recognised here.
                If line.StartsWith("\skiplist=", StringComparison.InvariantCultureIgnoreCase) Then
                    Dim st As String = line.Substring(Len("\skiplist="))
                    Dim skips = Split(st, "::")
                    For Each skip In skips
                        If skip > "" AndAlso skip.IndexOf("=") > -1 Then
                            pDBPhoneParams.AprSkipParams.Add(New PhoneParams.AprSkipParam(skip))
                        End If
                    Next
                Else
                    pDBPhoneParams.AprParams.Add(New PhoneParams.AprParam(line))
                End If
            End If
        Next

        ' TryParse leaves 0 when the value is missing or not a number. The value is then clamped
        ' to 1..10 and reduced by one. For example, "25" becomes 10 and then 9, and a missing
        ' value becomes 0, then 1, then 0, which gives one account tab.
        Integer.TryParse(pDBPhoneParams.GetParamValue("\System\MaxProxies"), pMaxProxies)
        pMaxProxies = Math.Max(pMaxProxies, 1)
        pMaxProxies = Math.Min(pMaxProxies, 10)
        pMaxProxies -= 1
    End Sub

    ''' <summary>
    ''' Loads the XML definitions, turns their string type fields into enums, splits each param
    ''' Value into name and default, and replaces the AccountManagment group with pMaxProxies + 1
    ''' numbered copies.
    ''' </summary>
    Private Sub ReadBaseParams()
        Dim pathXML = System.IO.Path.Combine("C:\NinjaAutoprovAppData\", "base_params.xml")
        Dim readError As String = ""
        ' Any read error is written into readError, and only the returned text is used.
        Dim strXML = HelpersBrileVia.InOut.ReadTextData(pathXML, readError)
        pBaseParams = HelpersBrileVia.Data.XMLtoGeneric(Of BaseParams)(strXML, "xwcg")

        For Each r In pBaseParams.Params.RadioBoxes
            ' When the text is not a valid name, TryParse sets the enum to its default value.
            [Enum].TryParse(r.tempType, r.Type)
        Next

        For Each g In pBaseParams.Params.Groups
            For Each param In g.Params
                ' For example, "\System\MaxProxies=3" gives ParamName "\System\MaxProxies" and
                ' ParamValue "3". Anything after a second "=" is dropped. If there is no "=",
                ' ParamValue keeps whatever the deserializer left in it.
                Dim values = Split(param.Value, "=")
                param.ParamName = values(0)
                If values.Length > 1 Then
                    param.ParamValue = values(1)
                End If

                [Enum].TryParse(param.tempType, param.Type)

                [Enum].TryParse(param.tempDataType, param.DataType)
            Next
        Next

        ' Every group except the account template gets a new random 16-character ID on each
        ' request.
        For Each g In pBaseParams.Params.Groups.FindAll(Function(x) x.GroupId <> "AccountManagment")
            g.ID = HelpersBrileVia.Common.NewGUID(16)
        Next

        ' The account group serves only as a template for the numbered copies made below.
        Dim group = pBaseParams.Params.Groups.Find(Function(x) HelpersBrileVia.Common.StringsEqual(x.GroupId, "AccountManagment"))
        If group IsNot Nothing Then
            Dim id = group.GroupId
            Dim label = group.GroupLabel


            ' For example, with pMaxProxies 2 the copies get the GroupIds AccountManagment_0 to
            ' AccountManagment_2, with the index appended to the label. AccountManagmentIndex
            ' later turns "\Accounts\Account" into "\Accounts\Account_i" in the database names.
            For i As Integer = 0 To pMaxProxies
                Dim g = DirectCast(group.Clone(), BaseParams.xwcg_group)
                g.GroupId = String.Format("{0}_{1}", id, i)
                g.GroupLabel = String.Format("{0}{1}", label, i)
                g.IsAccountManagment = True
                g.AccountManagmentIndex = i

                pBaseParams.Params.Groups.Add(g)
            Next

            ' The template is removed only after the copies are added, so just the copies render,
            ' and they render as the last tabs.
            pBaseParams.Params.Groups.Remove(group)
        End If
    End Sub

    ''' <summary>
    ''' Rebuilds the tab strip markup. The ul goes back in as the first child, so the list of tab
    ''' headers comes before the content divs that LoadGroupParams adds after it.
    ''' </summary>
    Private Sub LoadParams()
        ul_params.Controls.Clear()
        div_tabstrip_params.Controls.Clear()

        div_tabstrip_params.Controls.Add(ul_params)

        For Each group In pBaseParams.Params.Groups
            LoadGroupParams(group)
        Next
    End Sub

    ''' <summary>
    ''' Adds one tab header li and one content div with a table for the group. Each parameter row
    ''' holds, in order, a label cell, a control cell, an info-icon cell, a name cell and then the
    ''' skip-list cells. The disabling code and the client script find cells by these positions.
    ''' </summary>
    Private Sub LoadGroupParams(paramGroup As BaseParams.xwcg_group)
        With ul_params.Controls
            Dim li As New HtmlGenericControl("li")
            li.InnerHtml = paramGroup.GroupLabel
            .Add(li)

            Dim div As New HtmlGenericControl("div")
            div_tabstrip_params.Controls.Add(div)

            Dim table As New Table()
            div.Controls.Add(table)

            ' Only enabled radio types become columns, and every row uses this same list, so the
            ' cells line up under the headers.
            Dim radios = pBaseParams.Params.RadioBoxes.FindAll(Function(x) x.Enabled)
            Dim tableHeaderRow As New TableHeaderRow()
            table.Controls.Add(tableHeaderRow)

            With tableHeaderRow.Controls
                ' Spans the label, control, info and name columns.
                .Add(New TableHeaderCell() With {.ColumnSpan = 4, .Text = pt_useThisValue})
                For Each r In radios
                    Dim t As String = ""
                    Select Case r.Type
                        Case BaseParams.Enums.xwcg_baseparams_radiobox_type.Always
                            t = pt_skipList_Always
                        Case BaseParams.Enums.xwcg_baseparams_radiobox_type.DontUseIfExists
                            t = pt_skipList_DontUseIfExists
                        Case BaseParams.Enums.xwcg_baseparams_radiobox_type.UseIfDoesNotExists
                            t = pt_skipList_UseIfDoesNotExists
                        Case BaseParams.Enums.xwcg_baseparams_radiobox_type.PhoneValue
                            t = pt_skipList_PhoneValue
                        Case BaseParams.Enums.xwcg_baseparams_radiobox_type.DefaultValue
                            t = pt_skipList_DefaultValue
                    End Select
                    .Add(New TableHeaderCell() With {.Text = t})
                Next
            End With

            For Each param In paramGroup.Params
                Dim tr As New TableRow()
                Dim tc As TableCell = Nothing
                table.Controls.Add(tr)

                ' Types at or above EmptySeparatorRow are separator rows and get one cell spanning
                ' all 5 + radios.Count columns. The save handler skips these types.
                If param.Type >= BaseParams.Enums.xwcg_param_type.EmptySeparatorRow Then
                    tc = New TableCell()
                    tc.Text = "&nbsp;"
                    tr.Controls.Add(tc)

                    tc.ColumnSpan = 5 + radios.Count
                    Select Case param.Type
                        Case BaseParams.Enums.xwcg_param_type.EmptySeparatorRow
                            Exit Select
                        Case BaseParams.Enums.xwcg_param_type.LineSeparatorRow
                            tc.CssClass = "td_lineseparator"
                            Exit Select
                        Case BaseParams.Enums.xwcg_param_type.TextSeperator
                            tc.Text = param.Value
                            Exit Select
                    End Select
                Else
                    Dim lName As String = param.ParamName
                    ' paramId makes the name usable inside an ID. For example,
                    ' "\Accounts\Account\X" becomes "_Accounts_Account_X". It is taken before the
                    ' account rewrite, so account copies differ only by GroupId.
                    Dim paramId As String = Replace(lName, "\", "_")
                    If paramGroup.IsAccountManagment Then
                        ' For account copies, the database name gets the index. For example,
                        ' "\Accounts\Account\AudioCodecRank" with index 1 becomes
                        ' "\Accounts\Account_1\AudioCodecRank". The comparison is case-insensitive
                        ' because it uses CompareMethod.Text.
                        lName = Replace(lName, "\Accounts\Account", "\Accounts\Account_" & paramGroup.AccountManagmentIndex, , , CompareMethod.Text)
                    End If

                    ' Starts from the XML default and is overridden by the stored value when the
                    ' database has this name.
                    Dim pValue As String = param.ParamValue
                    Dim foundDbParam As Boolean = False
                    Dim dbParam = pDBPhoneParams.AprParams.Find(Function(x) HelpersBrileVia.Common.StringsEqual(x.Name, lName))
                    If dbParam IsNot Nothing Then
                        foundDbParam = True
                        pValue = dbParam.Value
                    End If

                    ' A text area shows the stored value when one exists and otherwise the CDATA
                    ' from the definition. Stored line breaks are kept as "::" and turned back
                    ' into newlines here, and the save handler reverses this.
                    Dim textAreaValue As String = IIf(param.Type = BaseParams.Enums.xwcg_param_type.TextArea And foundDbParam, pValue, param.CDATA)
                    textAreaValue = Replace(textAreaValue, "::", Environment.NewLine)

                    ' When no skip entry exists, skList stays at the enum's zero value.
                    Dim skList As HelpersAutoprov.Enums.SkipListValue = Nothing
                    Dim dbSkipListParam = pDBPhoneParams.AprSkipParams.Find(Function(x) HelpersBrileVia.Common.StringsEqual(x.Name, lName))
                    If dbSkipListParam IsNot Nothing Then
                        skList = dbSkipListParam.SkipValueType
                    End If

                    tc = New TableCell()
                    tr.Controls.Add(tc)
                    With tc.Controls
                        Dim literal As New Literal()
                        literal.Text = param.Label
                        .Add(literal)

                        ' Same ID formula as in btn_save_Click, which reads Request.Form by this
                        ' key.
                        Dim cntrlID As String = String.Format("{0}{1}", paramGroup.GroupId, paramId)

                        Select Case param.Type
                            Case BaseParams.Enums.xwcg_param_type.TextBox
                                tc = New TableCell()
                                tr.Controls.Add(tc)

                                With tc.Controls
                                    Dim tbox As New TextBox()
                                    tbox.ID = cntrlID
                                    tbox.Text = pValue
                                    ' A width of 0 in the definition falls back to 60 columns.
                                    tbox.Columns = IIf(param.Width = 0, 60, param.Width)
                                    tbox.MaxLength = param.MaxLength

                                    .Add(tbox)
                                End With

                                Exit Select
                            Case BaseParams.Enums.xwcg_param_type.Password
                                tc = New TableCell()
                                tr.Controls.Add(tc)

                                With tc.Controls
                                    Dim tbox As New TextBox()
                                    tbox.ID = cntrlID
                                    tbox.Text = pValue
                                    tbox.Columns = IIf(param.Width = 0, 60, param.Width)
                                    tbox.TextMode = TextBoxMode.Password

                                    .Add(tbox)
                                End With

                                Exit Select
                            Case BaseParams.Enums.xwcg_param_type.TextArea
                                tc = New TableCell()
                                tr.Controls.Add(tc)

                                With tc.Controls
                                    Dim tbox As New TextBox()
                                    tbox.ID = cntrlID
                                    tbox.Text = textAreaValue
                                    tbox.Columns = param.Width
                                    tbox.TextMode = TextBoxMode.MultiLine
                                    tbox.Rows = param.Height
                                    tbox.MaxLength = param.MaxLength

                                    .Add(tbox)
                                End With

                                Exit Select
                            Case BaseParams.Enums.xwcg_param_type.CheckBox
                                tc = New TableCell()
                                tr.Controls.Add(tc)

                                With tc.Controls
                                    Dim chk As New HtmlInputCheckBox()
                                    chk.ID = cntrlID
                                    ' Checked for a stored "1" or "true", the two forms this page
                                    ' accepts as true.
                                    chk.Checked = (pValue = "1") Or HelpersBrileVia.Common.StringsEqual(pValue, "true")

                                    .Add(chk)
                                End With

                                Exit Select
                            Case BaseParams.Enums.xwcg_param_type.DropDownList
                                Dim dl As New DropDownList()
                                dl.ID = cntrlID
                                With dl
                                    tc = New TableCell()
                                    tr.Controls.Add(tc)
                                    tc.Controls.Add(dl)

                                    ' Looks up the definition's named list. If there is no match,
                                    ' the dropdown stays empty and no item is selected.
                                    Dim list = pBaseParams.Lists.Find(Function(x) x.Name = param.XWCGList)
                                    If list IsNot Nothing Then
                                        For Each listItem In list.ListItems
                                            dl.Items.Add(New ListItem(listItem.Text, listItem.Value))
                                        Next

                                        HelpersBrileVia.Controls.SetSelectedItem(dl, pValue)
                                    End If
                                End With
                                Exit Select
                        End Select

                        ' The tooltip shows the raw definition text, meaning the name and default
                        ' before splitting.
                        tc = New TableCell()
                        tr.Controls.Add(tc)
                        With tc.Controls
                            Dim img_info As New Image()
                            img_info.ToolTip = param.Value
                            img_info.ImageUrl = Replace(Consts.URLs.Images.Icons.x16.info, "../../", "../")
                            .Add(img_info)
                        End With

                        tc = New TableCell()
                        tr.Controls.Add(tc)
                        With tc.Controls
                            Dim literalName As New Literal()
                            ' Shows the last path segment. For example,
                            ' "\Accounts\Account_1\AudioCodecRank" shows as "[AudioCodecRank]",
                            ' and a name without a backslash is shown whole.
                            literalName.Text = String.Format("[{0}]", IIf(lName > "" AndAlso lName.IndexOf("\") > -1, lName.Substring(lName.LastIndexOf("\") + 1), lName))
                            .Add(literalName)
                        End With


                        ' Set when the stored value will not be used. The label and control are
                        ' then rendered greyed out, in the same way the client script does it on a
                        ' click.
                        Dim disableRow As Boolean = False
                        ' DisableRadio 1 shows one checkbox instead of radios, ticked when the
                        ' database has a value. An unticked box greys out the row, and an empty
                        ' cell fills the remaining radio columns.
                        If param.DisableRadio = 1 Then
                            Dim cbox As New CheckBox()
                            cbox.ID = String.Format("{0}{1}{2}", pCheckboxSkipList, paramGroup.GroupId, paramId)
                            cbox.Checked = foundDbParam
                            With cbox
                                tc = New TableCell With {.HorizontalAlign = HorizontalAlign.Center, .CssClass = pCssTdSkipList}
                                tc.Controls.Add(cbox)

                                tr.Controls.Add(tc)
                                tr.Controls.Add(New TableCell With {.ColumnSpan = radios.Count - 1})

                                disableRow = Not cbox.Checked
                            End With
                        ElseIf param.DisableRadio = 2 Then
                            ' DisableRadio 2 offers no choice. The save handler always stores the
                            ' value with skip NEVER.
                            tr.Controls.Add(New TableCell With {.ColumnSpan = radios.Count})
                        Else
                            ' One radio per enabled type, all sharing grpID, so only one can be
                            ' chosen and only its value is posted.
                            Dim grpID = String.Format("{0}{1}{2}", pRadioSkipListGroupPrefix, paramGroup.GroupId, paramId)
                            For Each radio In radios
                                Dim rId As String = ""
                                Dim ch As Boolean = False
                                Select Case radio.Type
                                    Case BaseParams.Enums.xwcg_baseparams_radiobox_type.Always
                                        rId = String.Format("{0}{1}{2}", pRadioSkipList_ALWAYS, paramGroup.GroupId, paramId)
                                        ' Both the NEVER and ALWAYS skip entries show as the
                                        ' Always choice.
                                        ch = (skList = HelpersAutoprov.Enums.SkipListValue.NEVER) Or ((skList = HelpersAutoprov.Enums.SkipListValue.ALWAYS))
                                    Case BaseParams.Enums.xwcg_baseparams_radiobox_type.DontUseIfExists
                                        rId = String.Format("{0}{1}{2}", pRadioSkipList_NOTEXISTS, paramGroup.GroupId, paramId)
                                        ch = (skList = HelpersAutoprov.Enums.SkipListValue.EXISTS)
                                    Case BaseParams.Enums.xwcg_baseparams_radiobox_type.UseIfDoesNotExists
                                        rId = String.Format("{0}{1}{2}", pRadioSkipList_EXISTS, paramGroup.GroupId, paramId)
                                        ch = (skList = HelpersAutoprov.Enums.SkipListValue.NOTEXISTS)
                                    Case BaseParams.Enums.xwcg_baseparams_radiobox_type.PhoneValue
                                        rId = String.Format("{0}{1}{2}", pRadioSkipList_PHONEVALUE, paramGroup.GroupId, paramId)
                                        ' PhoneValue is pre-selected when there is no stored
                                        ' value. Choosing PhoneValue or DefaultValue greys out the
                                        ' row, because the save handler does not read the control
                                        ' for either choice.
                                        ch = Not foundDbParam
                                        disableRow = disableRow Or ch
                                    Case BaseParams.Enums.xwcg_baseparams_radiobox_type.DefaultValue
                                        rId = String.Format("{0}{1}{2}", pRadioSkipList_DEFAULTVALUE, paramGroup.GroupId, paramId)
                                        ch = (skList = HelpersAutoprov.Enums.SkipListValue.DEFAULTVALUE)
                                        disableRow = disableRow Or ch
                                End Select

                                Dim rbox As New RadioButton()
                                With rbox
                                    .ID = rId
                                    .GroupName = grpID
                                    .Checked = ch
                                    ' The posted value is the upper-cased type name, for example
                                    ' "PHONEVALUE". The save handler parses it back
                                    ' case-insensitively.
                                    .Attributes("value") = System.Enum.GetName(GetType(BaseParams.Enums.xwcg_baseparams_radiobox_type), radio.Type).ToUpper()
                                    ' Mono renders, posts back and validates the value it keeps itself (the ID unless set)
                                    ' ahead of the value attribute, so that value is set to the same.
                                    GetType(RadioButton).GetProperty("ValueAttribute", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)?.GetSetMethod(True)?.Invoke(rbox, { .Attributes("value")})
                                End With

                                tc = New TableCell With {.HorizontalAlign = HorizontalAlign.Center, .CssClass = pCssTdSkipList}
                                tr.Controls.Add(tc)
                                tc.Controls.Add(rbox)
                            Next
                        End If


                        ' Cell 1 is the control cell. For a DropDownList row, the dropdown is the
                        ' first control in that cell. Browsers do not post disabled inputs.
                        Dim cntrl = tr.Cells(1).Controls(0)
                        If disableRow Then
                            tr.Cells(0).CssClass = "lbl_disabled"
                            If TypeOf cntrl Is WebControl Then
                                DirectCast(cntrl, WebControl).Attributes.Add("disabled", "disabled")
                                DirectCast(cntrl, WebControl).CssClass = "tbox_disabled"
                            ElseIf TypeOf cntrl Is HtmlControl Then
                                DirectCast(cntrl, HtmlControl).Attributes.Add("disabled", "disabled")
                            End If
                        End If


                        ' The codec rankings get a reorderable checkbox table next to their text
                        ' box. The three custom-login cases assume the control is an
                        ' HtmlInputCheckBox, meaning the parameter is of type CheckBox.
                        If HelpersBrileVia.Common.StringsEqual(param.ParamName, "\Accounts\Account\AudioCodecRank") Then
                            DrawCodecs(paramGroup.AudioCodecs, pValue, cntrl)
                        ElseIf HelpersBrileVia.Common.StringsEqual(param.ParamName, "\Accounts\Account\VideoCodecRank") Then
                            DrawCodecs(paramGroup.VideoCodecs, pValue, cntrl)
                        ElseIf HelpersBrileVia.Common.StringsEqual(param.ParamName, "\Accounts\CustomLogin\UseAutoProvFetchURL") Then
                            DirectCast(cntrl, HtmlControl).Attributes.Add("class", pCssCheckCustomLoginUseAutoProvFetchURL)
                        ElseIf pCustomLoginUncheckIDs.Contains(param.ParamName, StringComparer.InvariantCultureIgnoreCase) Then
                            DirectCast(cntrl, HtmlControl).Attributes.Add("class", pCssCustomLoginUncheck)
                        ElseIf pCustomLoginCheckIDs.Contains(param.ParamName, StringComparer.InvariantCultureIgnoreCase) Then
                            DirectCast(cntrl, HtmlControl).Attributes.Add("class", pCssCustomLoginCheck)
                        End If
                    End With
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' One entry parsed from a ranking string. The number's sign says whether the codec is enabled,
    ''' and its absolute value is matched against the codec code.
    ''' </summary>
    Private Class tempCodec
        Property Enabled As Boolean

        Property Codec As Integer
    End Class

    ''' <summary>
    ''' Parses the value as space-separated signed codes. For example, "8 -9 18" marks 8 and 18 as
    ''' enabled and 9 as disabled. It then lists the definition's enabled codecs in Position order,
    ''' taking each tick from the value when the code appears there and otherwise from the
    ''' definition's default. Pieces that are not integers are ignored.
    ''' </summary>
    Private Sub DrawCodecs(xwcgCodecs As List(Of BaseParams.xwcg_group.xwcg_codec), paramValue As String, tboxControl As Control)
        ' Only text box rows get a codec table. Any other control leaves the row unchanged.
        If Not TypeOf tboxControl Is TextBox Then
            Exit Sub
        End If

        Dim enabledCodecs As New List(Of tempCodec)()
        Dim lstValues = Split(paramValue, " ")
        For Each sCodec As String In lstValues
            Dim i As Integer = 0
            If Integer.TryParse(sCodec, i) Then
                enabledCodecs.Add(New tempCodec() With {.Enabled = (i > 0), .Codec = i})
            End If
        Next

        Dim codecs = xwcgCodecs.FindAll(Function(x) x.Enabled)

        If (codecs.Count <= 0) Then
            Exit Sub
        End If

        Dim table As New Table()
        With table
            .CssClass = "tbl_codecs"
        End With

        ' The table goes into the text box's own cell, so it is a sibling of the text box.
        ' setCodecs relies on that when it writes back.
        tboxControl.Parent.Controls.Add(table)
        codecs.Sort(Function(x, y) x.Position.CompareTo(y.Position))

        For Each codec As BaseParams.xwcg_group.xwcg_codec In codecs
            table.Rows.Add(New TableRow With {.ID = HelpersBrileVia.Common.NewGUID(12)})

            Dim c = enabledCodecs.Find(Function(x) Math.Abs(x.Codec) = codec.Code)
            Dim chk As Boolean = False
            If c IsNot Nothing Then
                chk = c.Enabled
            Else
                chk = codec.Enabled
            End If

            Dim tc = New TableCell()
            Dim chkBox = New HtmlInputCheckBox()
            With chkBox
                .Checked = chk
                ' data-code carries the codec code that setCodecs writes into the ranking string.
                .Attributes.Add("data-code", codec.Code)
            End With

            tc.Controls.Add(chkBox)
            table.Rows(table.Rows.Count - 1).Cells.Add(tc)

            table.Rows(table.Rows.Count - 1).Cells.Add(New TableCell With {.Text = codec.Name})
        Next
    End Sub

    ''' <summary>
    ''' Registers one header script block that runs on document ready. It is rebuilt on every
    ''' request with the current client IDs.
    ''' </summary>
    Private Sub LoadJS()
        Dim sep As String = Environment.NewLine
        Dim sb As New System.Text.StringBuilder()
        sb.Append(sep & "$(function(){")
        ' Doubled braces are escapes for AppendFormat and come out as single braces in the script.
        sb.AppendFormat(sep & "  $('#{0}').kendoTabStrip({{", div_tabstrip_params.ClientID)
        sb.Append(sep & "            tabPosition: 'top',")
        sb.Append(sep & "            animation: {")
        sb.Append(sep & "                open: { effects:'fadeIn' }")
        sb.Append(sep & "            }")
        sb.Append(sep & "        });")


        ' Mirrors disableRow on the client. A row is greyed out when its skip checkbox is unticked
        ' or when a PhoneValue or DefaultValue radio is clicked. Among the siblings of the clicked
        ' td, index 0 is the label cell and index 1 is the control cell.
        sb.AppendFormat(sep & "  $('.{0} input[type=radio], .{0} input[type=checkbox]').click(function(){{", pCssTdSkipList)
        sb.Append(sep & "            var thisID = $(this).attr('id');")
        sb.AppendFormat(sep & "      var disabled = ( (thisID.indexOf('{0}')>-1 && !$(this).prop('checked')) || thisID.indexOf('{1}')>-1 || thisID.indexOf('{2}')>-1 );", pCheckboxSkipList, pRadioSkipList_PHONEVALUE, pRadioSkipList_DEFAULTVALUE)
        sb.Append(sep & "            var $td = $(this); while (!$td.is('td')) $td = $td.parent();")
        sb.Append(sep & "            if (disabled) {")
        sb.Append(sep & "                $td.siblings().eq(0).addClass('lbl_disabled');")
        sb.Append(sep & "                $td.siblings().eq(1).children('input, textarea, select').attr('disabled', 'disabled').addClass('tbox_disabled');")
        sb.Append(sep & "            } else {")
        sb.Append(sep & "                $td.siblings().eq(0).removeClass('lbl_disabled');")
        sb.Append(sep & "                $td.siblings().eq(1).children('input, textarea, select').removeAttr('disabled').removeClass('tbox_disabled');")
        sb.Append(sep & "            }")
        sb.Append(sep & "        });")

        ' Keeps the two custom-login sets exclusive as the UseAutoProvFetchURL box changes. The
        ' save handler enforces the same rule again.
        sb.AppendFormat(sep & "  $('.{0}').click(function(){{", pCssCheckCustomLoginUseAutoProvFetchURL)
        sb.AppendFormat(sep & "      if ($(this).prop('checked')) {{ $('.{0}').prop('checked', false) }} else {{ $('.{1}').prop('checked', false) }}; ", pCssCustomLoginUncheck, pCssCustomLoginCheck)
        sb.Append(sep & "        });")

        ' Re-ranks the codecs after every drop and every tick, so the text box always holds the
        ' current ranking before it is posted.
        sb.Append(sep & "        $('.tbl_codecs').tableDnD({")
        sb.Append(sep & "            onDragClass:'tbl_codecs_ondrag',")
        sb.Append(sep & "            onDrop: function(table, row) { setCodecs($(table)) }")
        sb.Append(sep & "        });")
        sb.Append(sep & "        $('.tbl_codecs').find('input').click(function() { setCodecs( $(this).closest('table') ) });")

        sb.Append(sep & "});")
        ' Writes the rows in their displayed order, adding "-" for unticked ones. For example,
        ' rows 9 (ticked) and 8 (unticked) give "9 -8" in the sibling text box.
        sb.Append(sep & "function setCodecs($table) {")
        sb.Append(sep & "    var codecs = [];")
        sb.Append(sep & "    $table.find('input').each(function(){ codecs.push( ($(this).prop('checked') ? '':'-') + $(this).attr('data-code') ); });")
        sb.Append(sep & "    $table.siblings('input').val( codecs.join(' ') );")
        sb.Append(sep & "}")

        HelpersBrileVia.Scripts.RegisterBlockHeader(sb.ToString(), "")
    End Sub

    ''' <summary>
    ''' Rebuilds the values and skip entries from the posted form by computing the same IDs used in
    ''' rendering. It then applies the custom-login rules, serializes everything in the format
    ''' GetDbParams parses and saves it. When MaxProxies changes, it redraws the tabs.
    ''' </summary>
    Protected Sub btn_save_Click(sender As Object, e As EventArgs) Handles btn_save.Click
        Dim aprParams As New AprParams()
        aprParams.Params = New List(Of AprParams.Param)()
        aprParams.Skips = New List(Of AprParams.Skip)()

        For Each group In pBaseParams.Params.Groups
            For Each param In group.Params
                If param.Type > BaseParams.Enums.xwcg_param_type.NotSet And param.Type < BaseParams.Enums.xwcg_param_type.EmptySeparatorRow Then ' 10 is the starting point for the separator rows

                    Dim lName As String = param.ParamName
                    Dim paramId As String = Replace(lName, "\", "_")
                    Dim cntrlID = String.Format("{0}{1}", group.GroupId, paramId)

                    Dim skipValue As String = ""
                    Dim goNextParam As Boolean = False
                    Dim defaultValue As Boolean = False

                    ' DisableRadio 2 always stores the value with NEVER. DisableRadio 1 does so
                    ' only when the box posts "on", and otherwise nothing is stored. For radios,
                    ' Always maps to NEVER, DontUseIfExists to EXISTS and UseIfDoesNotExists to
                    ' NOTEXISTS, each with the posted value. PhoneValue stores only the skip
                    ' ALWAYS, and DefaultValue stores DEFAULTVALUE with the XML default. If no
                    ' radio is posted, nothing is stored.
                    If param.DisableRadio = 2 Then
                        goNextParam = True
                        skipValue = "NEVER"
                    ElseIf param.DisableRadio = 1 Then
                        Dim chkID = String.Format("{0}{1}", pCheckboxSkipList, cntrlID)
                        If Request.Form(chkID) = "on" Then
                            goNextParam = True
                            skipValue = "NEVER"
                        End If
                    Else
                        Dim grpID = String.Format("{0}{1}", pRadioSkipListGroupPrefix, cntrlID)
                        Dim radioType As BaseParams.Enums.xwcg_baseparams_radiobox_type
                        If [Enum].TryParse(Request.Form(grpID), True, radioType) Then
                            Select Case radioType
                                Case BaseParams.Enums.xwcg_baseparams_radiobox_type.Always
                                    skipValue = "NEVER"
                                    goNextParam = True
                                Case BaseParams.Enums.xwcg_baseparams_radiobox_type.DontUseIfExists
                                    skipValue = "EXISTS"
                                    goNextParam = True
                                Case BaseParams.Enums.xwcg_baseparams_radiobox_type.UseIfDoesNotExists
                                    skipValue = "NOTEXISTS"
                                    goNextParam = True
                                Case BaseParams.Enums.xwcg_baseparams_radiobox_type.PhoneValue
                                    skipValue = "ALWAYS"
                                Case BaseParams.Enums.xwcg_baseparams_radiobox_type.DefaultValue
                                    skipValue = "DEFAULTVALUE"
                                    goNextParam = True
                                    defaultValue = True
                            End Select
                        End If
                    End If

                    Dim pName As String = param.ParamName

                    If group.IsAccountManagment Then
                        ' Same index rewrite as in rendering, so saved names match the names
                        ' GetDbParams later looks up.
                        pName = Replace(pName, "\Accounts\Account", "\Accounts\Account_" & group.AccountManagmentIndex, , , CompareMethod.Text)
                    End If

                    If skipValue > "" Then
                        aprParams.Skips.Add(New AprParams.Skip() With {.Name = pName, .Value = skipValue})
                    End If

                    If goNextParam Then
                        Dim param_value As String = ""
                        If defaultValue Then
                            param_value = param.ParamValue ' DEFAULT value from the PARAM tag (the VALUE attr)
                        Else
                            param_value = Request.Form(cntrlID)
                            If param.Type = BaseParams.Enums.xwcg_param_type.CheckBox Then
                                ' A ticked checkbox posts "on" and an unticked one posts nothing,
                                ' so the stored value is 1 or 0.
                                param_value = IIf(param_value = "on", 1, 0)
                            ElseIf param.Type = BaseParams.Enums.xwcg_param_type.TextArea Then
                                param_value = Replace(param_value, vbCrLf, "::") ' browsers post a text area's line breaks as CR LF
                            End If
                        End If

                        aprParams.Params.Add(New AprParams.Param() With {.Name = pName, .Value = param_value})
                    End If
                End If
            Next
        Next

        ' Each Remember option that is not true gets the skip value ALWAYS.
        If Not aprParams.ParamValueIsTrue("\Accounts\CustomLogin\RememberDisplayname") Then aprParams.SetSkipValue("\Accounts\CustomLogin\RememberDisplayname", "ALWAYS", False)
        If Not aprParams.ParamValueIsTrue("\Accounts\CustomLogin\RememberUsername") Then aprParams.SetSkipValue("\Accounts\CustomLogin\RememberUsername", "ALWAYS", False)
        If Not aprParams.ParamValueIsTrue("\Accounts\CustomLogin\RememberAuthUsername") Then aprParams.SetSkipValue("\Accounts\CustomLogin\RememberAuthUsername", "ALWAYS", False)
        If Not aprParams.ParamValueIsTrue("\Accounts\CustomLogin\RememberPassword") Then aprParams.SetSkipValue("\Accounts\CustomLogin\RememberPassword", "ALWAYS", False)
        If Not aprParams.ParamValueIsTrue("\Accounts\CustomLogin\RememberIntUsername") Then aprParams.SetSkipValue("\Accounts\CustomLogin\RememberIntUsername", "ALWAYS", False)
        If Not aprParams.ParamValueIsTrue("\Accounts\CustomLogin\RememberIntPassword") Then aprParams.SetSkipValue("\Accounts\CustomLogin\RememberIntPassword", "ALWAYS", False)

        ' Server-side version of the script's exclusivity. For example, if UseAutoProvFetchURL is
        ' true, the non-Int Require and visibility flags are stored as 0.
        If aprParams.ParamValueIsTrue("\Accounts\CustomLogin\UseAutoProvFetchURL") Then
            aprParams.SetParamValue("\Accounts\CustomLogin\RequireDisplayname", 0)
            aprParams.SetParamValue("\Accounts\CustomLogin\RequireUsername", 0)
            aprParams.SetParamValue("\Accounts\CustomLogin\RequirePassword", 0)
            aprParams.SetParamValue("\Accounts\CustomLogin\RequireAuthUsername", 0)
            aprParams.SetParamValue("\Accounts\CustomLogin\chkRememberDisplaynameVisible", 0)
            aprParams.SetParamValue("\Accounts\CustomLogin\chkRememberUsernameVisible", 0)
            aprParams.SetParamValue("\Accounts\CustomLogin\chkRememberPasswordVisible", 0)
            aprParams.SetParamValue("\Accounts\CustomLogin\chkRememberAuthUsernameVisible", 0)
        Else
            aprParams.SetParamValue("\Accounts\CustomLogin\RequireIntUsername", 0)
            aprParams.SetParamValue("\Accounts\CustomLogin\RequireIntPassword", 0)
            aprParams.SetParamValue("\Accounts\CustomLogin\chkRememberIntUsernameVisible", 0)
            aprParams.SetParamValue("\Accounts\CustomLogin\chkRememberIntPasswordVisible", 0)
        End If


        ' Produces, for example, "\SkipList=\A=NEVER::\B=ALWAYS" followed by the lines "\A=1" and
        ' so on. GetDbParams splits this back on newlines and "::".
        Dim skipLines As New ArrayList()
        Dim paramLines As New ArrayList()

        For Each s In aprParams.Skips
            skipLines.Add(String.Format("{0}={1}", s.Name, s.Value))
        Next

        For Each p In aprParams.Params
            paramLines.Add(String.Format("{0}={1}", p.Name, p.Value))
        Next

        Dim sb As New System.Text.StringBuilder()
        sb.Append("\SkipList=")
        sb.Append(String.Join("::", skipLines.ToArray()))
        sb.Append(Environment.NewLine)
        sb.Append(String.Join(Environment.NewLine, paramLines.ToArray()))

        Dim paramGUID As String = hid_ParamsGUID.Value
        ' When the hidden field is empty, a new 32-character ID is made. After a successful save
        ' it is kept in the field, so later saves reuse it.
        If paramGUID = "" Then
            paramGUID = HelpersBrileVia.Common.NewGUID(32)
        End If

        If Queries2.Params.Save(paramGUID, hid_SchemeGUID.Value, 1, AutoprovConsts.ParamsTypes.BaseParams, "", sb.ToString(), -1, 0, False) Then
            hid_ParamsGUID.Value = paramGUID
            HelpersBrileVia.Notification.DialogBox.ShowDialogBox("Scheme params saved successfully", True, 3)

            ' The proxy count decides the number of account tabs, so a change means parsing the
            ' stored text again and rebuilding the groups and controls. LoadParams clears the old
            ' tabs first.
            If aprParams.GetParamValue("\System\MaxProxies") <> pDBPhoneParams.GetParamValue("\System\MaxProxies") Then
                GetDbParams()
                ReadBaseParams()
                LoadParams()
            End If
        End If
    End Sub
#End Region

End Class
