' Builds this page's control tree in code instead of from markup. The constructor sets the page's
' virtual path and script timeout, and FrameworkInitialize hands off to BuildControlTree. That
' method adds literal HTML and the head and form subtrees in document order, and BuildHead,
' BuildStyle, BuildForm and BuildTabstrip each return one finished subtree. Each builder creates
' its controls and stores the key ones in page fields of the same name, so page code can reach
' them. The order of the AddParsedSubObject calls is the order in which the HTML renders.
Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports HelpersBrileVia
Imports HelpersAutoprov

Namespace ASP

Public Class temp_dev_readbaseparams_aspx
    Inherits Global.dev_readBaseParams

    Public Sub New()
        Me.AppRelativeVirtualPath = "~/temp_dev/readBaseParams.aspx"
        ' ScriptTimeout is in seconds, so 30000000 is about 347 days. In practice requests from
        ' this page never time out.
        Server.ScriptTimeout = 30000000
    End Sub

    ''' <summary>
    ''' Returning False turns off name-based wiring of handlers such as Page_Load. Page events must
    ''' be hooked up explicitly.
    ''' </summary>
    Protected Overrides ReadOnly Property SupportAutoEvents As Boolean
        Get
            Return False
        End Get
    End Property

    Protected Overrides Sub FrameworkInitialize()
        ' The base initialization runs first, and then the controls are built, so the page is
        ' fully set up before any child is added.
        MyBase.FrameworkInitialize()
        BuildControlTree(Me)
    End Sub

    Private Sub BuildControlTree(ctrl As temp_dev_readbaseparams_aspx)
        ' Runs culture setup before any control exists, so culture-sensitive controls created
        ' below see the final culture.
        InitializeCulture()
        Dim parser As IParserAccessor = ctrl
        ' Adding through IParserAccessor mimics what the markup parser does: each object becomes
        ' the next child in render order.
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & vbCrLf & "<!DOCTYPE html>" & vbCrLf & vbCrLf & "<html xmlns=""http://www.w3.org/1999/xhtml"">" & vbCrLf))
        parser.AddParsedSubObject(BuildHead())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "<body>" & vbCrLf & "    "))
        parser.AddParsedSubObject(BuildForm())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "</body>" & vbCrLf & "</html>" & vbCrLf))
    End Sub

    Private Function BuildHead() As HtmlHead
        Dim head As New HtmlHead("head")
        Dim meta As New HtmlMeta()
        CType(meta, IAttributeAccessor).SetAttribute("http-equiv", "Content-Type")
        meta.Content = "text/html; charset=utf-8"
        ' No text is set, so the head renders an empty title element.
        Dim title As New HtmlTitle()
        Dim parser As IParserAccessor = head
        parser.AddParsedSubObject(meta)
        parser.AddParsedSubObject(title)
        parser.AddParsedSubObject(BuildStyle())
        Return head
    End Function

    Private Function BuildStyle() As LiteralControl
        Return New LiteralControl(vbCrLf &
            "    <style type=""text/css"">" & vbCrLf &
            "        body, form, table, input, textarea, select { border-spacing:0; border-collapse:collapse; font-family:tahoma; font-size:11px; color:black; }" & vbCrLf &
            "        /*" & vbCrLf &
            "        .div_tabstrip_params { float:left; }" & vbCrLf &
            "        .div_tabstrip_params > ul { float:left; }" & vbCrLf &
            "        .div_tabstrip_params > ul > li { display:block; float:left; }" & vbCrLf &
            "        .k-tabstrip-items .k-item { display:block; float:left; }" & vbCrLf &
            "         */" & vbCrLf &
            "        .div_tabstrip_params > div > table { width:100%; }" & vbCrLf &
            "        .div_tabstrip_params > div > table td { vertical-align:top; line-height:16px; }" & vbCrLf &
            "        .div_tabstrip_params > div > table th { font-weight:normal; font-style:italic; line-height:20px; }" & vbCrLf &
            "        .div_tabstrip_params > div > table th:first-child { text-align:right; }" & vbCrLf &
            "        .div_tabstrip_params > div > table th:not(:first-child) { width:100px; border-bottom:solid 1px gray; }" & vbCrLf &
            "        .div_tabstrip_params > div > table > td:nth-child(1)," & vbCrLf &
            "        .div_tabstrip_params > div > table > td:nth-child(2) { width:33%; }" & vbCrLf &
            "        .div_tabstrip_params input[type=text]," & vbCrLf &
            "        .div_tabstrip_params input[type=password]," & vbCrLf &
            "        .div_tabstrip_params textarea," & vbCrLf &
            "        .div_tabstrip_params select { background:lightsteelblue; border:solid 1px dimgray; padding:2px; border-radius:3px; }" & vbCrLf &
            "        .td_lineseparator { height:16px; background:left 50% repeat-x url(data:image/png;base64,iVBORw0KGgoAAAANSUhEUgAAAAEAAAABCAIAAACQd1PeAAAABGdBTUEAAK/INwWK6QAAABl0RVh0U29mdHdhcmUAQWRvYmUgSW1hZ2VSZWFkeXHJZTwAAAAPSURBVHjaYjh45gpAgAEABLMCYqXq+MQAAAAASUVORK5CYII=) }" & vbCrLf &
            "        .tbox_disabled { background:lightgray !important; color:darkgray; font-style:italic; }" & vbCrLf &
            "        .lbl_disabled { color:darkgray; font-style:italic; }" & vbCrLf &
            "        .tbl_codecs { margin-top:3px; width:60%; border:solid 1px gray; }" & vbCrLf &
            "        .tbl_codecs { border-bottom:none 0px transparent; }" & vbCrLf &
            "        .tbl_codecs td { border-bottom:solid 1px gray; }" & vbCrLf &
            "        .tbl_codecs td:first-child { width:20px !important; }" & vbCrLf &
            "        .tbl_codecs_ondrag { background:silver; }" & vbCrLf &
            "    </style>" & vbCrLf)
    End Function

    Private Function BuildForm() As HtmlForm
        Dim form As New HtmlForm()
        ' The control is stored in the page field before its properties are set. Both names refer
        ' to the same object, so later settings are visible through either.
        form1 = form
        form.ID = "form1"

        Dim schemeGuid As New HiddenField()
        hid_SchemeGUID = schemeGuid
        schemeGuid.ID = "hid_SchemeGUID"

        Dim paramsGuid As New HiddenField()
        hid_ParamsGUID = paramsGuid
        paramsGuid.ID = "hid_ParamsGUID"

        Dim saveButton As New Button()
        btn_save = saveButton
        ' The skin is applied before Text and style are set, so those explicit values override
        ' anything the skin supplies.
        saveButton.ApplyStyleSheetSkin(Me)
        saveButton.ID = "btn_save"
        saveButton.Text = "s a v e"
        CType(saveButton, IAttributeAccessor).SetAttribute("style", "padding:4px 28px;")

        ' Whitespace literals sit between the controls only to keep the rendered HTML indented.
        ' Their order decides what renders between the hidden fields, the button and the tabstrip.
        Dim parser As IParserAccessor = form
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        parser.AddParsedSubObject(schemeGuid)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        parser.AddParsedSubObject(paramsGuid)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        parser.AddParsedSubObject(saveButton)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        parser.AddParsedSubObject(BuildTabstrip())
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "    "))
        Return form
    End Function

    Private Function BuildTabstrip() As HtmlGenericControl
        Dim div As New HtmlGenericControl("div")
        div_tabstrip_params = div
        div.ID = "div_tabstrip_params"
        ' This class attribute is what the div_tabstrip_params selectors in BuildStyle match.
        CType(div, IAttributeAccessor).SetAttribute("class", "div_tabstrip_params")

        ' The list is added with no items here.
        Dim list As New HtmlGenericControl("ul")
        ul_params = list
        list.ID = "ul_params"

        Dim parser As IParserAccessor = div
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "            "))
        parser.AddParsedSubObject(list)
        parser.AddParsedSubObject(New LiteralControl(vbCrLf & "        "))
        Return div
    End Function

End Class

End Namespace
