Namespace ASP
<System.Runtime.CompilerServices.CompilerGlobalScope()> _
Public Class editor_phone_params_brandsetup_aspx
    Inherits Global.editor_phone_params_brandSetup
    Implements System.Web.SessionState.IRequiresSessionState

    Private Shared __initialized As Boolean

    Private Shared __fileDependencies As Object

    Private Shared __PageInspector_SetTraceDataMethod As System.Reflection.MethodInfo = __PageInspector_LoadHelper("SetTraceData")

    '''<summary>
    '''Initialize the page
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Sub New()
        MyBase.New
        Me.AppRelativeVirtualPath = "~/editor/phone_params/brandSetup.aspx"
        If Not Global.ASP.editor_phone_params_brandsetup_aspx.__initialized Then
            Dim dependencies(3) As String
            dependencies(0) = "~/editor/phone_params/brandSetup.aspx"
            dependencies(1) = "~/editor/builder/mp_popup.master"
            dependencies(2) = "~/editor/builder/mp_popup.master.vb"
            dependencies(3) = "~/editor/phone_params/brandSetup.aspx.vb"
            Global.ASP.editor_phone_params_brandsetup_aspx.__fileDependencies = Me.GetWrappedFileDependencies(dependencies)
            Global.ASP.editor_phone_params_brandsetup_aspx.__initialized = True
        End If
        Me.Server.ScriptTimeout = 30000000
    End Sub

    '''<summary>
    '''Determines if events can be auto-wired
    '''</summary>
    Protected Overrides ReadOnly Property SupportAutoEvents() As Boolean
        Get
            Return False
        End Get
    End Property

    '''<summary>
    '''BuildControl __BuildControl__control2
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControl__control2() As System.Web.UI.LiteralControl

        Dim __ctrl As System.Web.UI.LiteralControl

        __ctrl = New System.Web.UI.LiteralControl(vbCrLf & vbCrLf)
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 269, 4, True)
        __BuildControl__control2 = __ctrl

    End Function

    Private Shared Function __PageInspector_LoadHelper(ByVal helperName As String) As System.Reflection.MethodInfo

        Dim helperType As System.Type = System.Type.GetType("Microsoft.VisualStudio.Web.PageInspector.Runtime.WebForms.TraceHelpers, Microsoft.VisualStudio.Web.PageInspector.Tracing, Version=12.3.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a", False, False)
        If helperType IsNot Nothing Then
            Return helperType.GetMethod(helperName)
        End If
        Return Nothing

    End Function

    Private Sub __PageInspector_SetTraceData(ByVal ParamArray parameters As Object())

        If __PageInspector_SetTraceDataMethod IsNot Nothing Then
            __PageInspector_SetTraceDataMethod.Invoke(Nothing, parameters)
        End If

    End Sub

    '''<summary>
    '''BuildControl __BuildControlhid_lastBuildPath
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControlhid_lastBuildPath() As System.Web.UI.WebControls.HiddenField

        Dim __ctrl As System.Web.UI.WebControls.HiddenField

        __ctrl = New System.Web.UI.WebControls.HiddenField()
        Me.hid_lastBuildPath = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ID = "hid_lastBuildPath"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 273, 57, False)

        __BuildControlhid_lastBuildPath = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControl__control3
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControl__control3() As System.Web.UI.LiteralControl

        Dim __ctrl As System.Web.UI.LiteralControl

        __ctrl = New System.Web.UI.LiteralControl(vbCrLf & vbCrLf & "<table>" & vbCrLf & "    <tr>" & vbCrLf & "        <td>")
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 330, 35, True)
        __BuildControl__control3 = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControllbl_buildSetup
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControllbl_buildSetup() As System.Web.UI.WebControls.Label

        Dim __ctrl As System.Web.UI.WebControls.Label

        __ctrl = New System.Web.UI.WebControls.Label()
        Me.lbl_buildSetup = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(CType(Me, System.Web.UI.Page))
        __ctrl.ID = "lbl_buildSetup"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 365, 48, False)
        __BuildControllbl_buildSetup = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControl__control4
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControl__control4() As System.Web.UI.LiteralControl

        Dim __ctrl As System.Web.UI.LiteralControl

        __ctrl = New System.Web.UI.LiteralControl("</td>" & vbCrLf & "        <td>")
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 413, 19, True)
        __BuildControl__control4 = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControldd_templates
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControldd_templates() As System.Web.UI.WebControls.DropDownList

        Dim __ctrl As System.Web.UI.WebControls.DropDownList

        __ctrl = New System.Web.UI.WebControls.DropDownList()
        Me.dd_templates = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(CType(Me, System.Web.UI.Page))
        __ctrl.ID = "dd_templates"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 432, 53, False)
        __BuildControldd_templates = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControl__control5
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControl__control5() As System.Web.UI.LiteralControl

        Dim __ctrl As System.Web.UI.LiteralControl

        __ctrl = New System.Web.UI.LiteralControl("</td>" & vbCrLf & "        <td>")
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 485, 19, True)
        __BuildControl__control5 = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControlbtn_buildSetup
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControlbtn_buildSetup() As System.Web.UI.WebControls.ImageButton

        Dim __ctrl As System.Web.UI.WebControls.ImageButton

        __ctrl = New System.Web.UI.WebControls.ImageButton()
        Me.btn_buildSetup = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(CType(Me, System.Web.UI.Page))
        __ctrl.ID = "btn_buildSetup"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 504, 54, False)
        __BuildControlbtn_buildSetup = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControl__control6
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControl__control6() As System.Web.UI.LiteralControl

        Dim __ctrl As System.Web.UI.LiteralControl

        __ctrl = New System.Web.UI.LiteralControl("</td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf & vbCrLf & "<hr />" & vbCrLf & vbCrLf & "<table  cellpadding=""0"" cellspacing=""0"" class=""holderContent"">" & vbCrLf & "    <tr>" & vbCrLf & "        <td align=""center"">" & vbCrLf & "            <table cellpadding=""3"" cellspacing=""3"">" & vbCrLf & "                <tr>" & vbCrLf & "                    <td align=""center"">")
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 558, 257, True)
        __BuildControl__control6 = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControlbtn_GenerateLink
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControlbtn_GenerateLink() As System.Web.UI.WebControls.ImageButton

        Dim __ctrl As System.Web.UI.WebControls.ImageButton

        __ctrl = New System.Web.UI.WebControls.ImageButton()
        Me.btn_GenerateLink = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(CType(Me, System.Web.UI.Page))
        __ctrl.ID = "btn_GenerateLink"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 815, 56, False)
        __BuildControlbtn_GenerateLink = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControl__control7
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControl__control7() As System.Web.UI.LiteralControl

        Dim __ctrl As System.Web.UI.LiteralControl

        __ctrl = New System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td align=""center"">")
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 871, 46, True)
        __BuildControl__control7 = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControlbtn_GenerateSoftware
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControlbtn_GenerateSoftware() As System.Web.UI.WebControls.ImageButton

        Dim __ctrl As System.Web.UI.WebControls.ImageButton

        __ctrl = New System.Web.UI.WebControls.ImageButton()
        Me.btn_GenerateSoftware = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(CType(Me, System.Web.UI.Page))
        __ctrl.ID = "btn_GenerateSoftware"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 917, 60, False)
        __BuildControlbtn_GenerateSoftware = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControl__control8
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControl__control8() As System.Web.UI.LiteralControl

        Dim __ctrl As System.Web.UI.LiteralControl

        __ctrl = New System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td align=""center"">")
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 977, 46, True)
        __BuildControl__control8 = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControlbtn_GenerateGPO
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControlbtn_GenerateGPO() As System.Web.UI.WebControls.ImageButton

        Dim __ctrl As System.Web.UI.WebControls.ImageButton

        __ctrl = New System.Web.UI.WebControls.ImageButton()
        Me.btn_GenerateGPO = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(CType(Me, System.Web.UI.Page))
        __ctrl.ID = "btn_GenerateGPO"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 1023, 55, False)
        __BuildControlbtn_GenerateGPO = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControl__control9
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControl__control9() As System.Web.UI.LiteralControl

        Dim __ctrl As System.Web.UI.LiteralControl

        __ctrl = New System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td align=""center"">")
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 1078, 46, True)
        __BuildControl__control9 = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControlbtn_GenerateSoftwareZip
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControlbtn_GenerateSoftwareZip() As System.Web.UI.WebControls.ImageButton

        Dim __ctrl As System.Web.UI.WebControls.ImageButton

        __ctrl = New System.Web.UI.WebControls.ImageButton()
        Me.btn_GenerateSoftwareZip = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(CType(Me, System.Web.UI.Page))
        __ctrl.ID = "btn_GenerateSoftwareZip"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 1124, 63, False)
        __BuildControlbtn_GenerateSoftwareZip = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControl__control10
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControl__control10() As System.Web.UI.LiteralControl

        Dim __ctrl As System.Web.UI.LiteralControl

        __ctrl = New System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "                <tr>" & vbCrLf & "                    <td align=""center"">")
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 1187, 91, True)
        __BuildControl__control10 = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControllnk_GenerateLink
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControllnk_GenerateLink() As System.Web.UI.WebControls.LinkButton

        Dim __ctrl As System.Web.UI.WebControls.LinkButton

        __ctrl = New System.Web.UI.WebControls.LinkButton()
        Me.lnk_GenerateLink = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(CType(Me, System.Web.UI.Page))
        __ctrl.ID = "lnk_GenerateLink"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 1278, 55, False)
        __BuildControllnk_GenerateLink = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControl__control11
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControl__control11() As System.Web.UI.LiteralControl

        Dim __ctrl As System.Web.UI.LiteralControl

        __ctrl = New System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td align=""center"">")
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 1333, 46, True)
        __BuildControl__control11 = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControllnk_GenerateSoftware
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControllnk_GenerateSoftware() As System.Web.UI.WebControls.LinkButton

        Dim __ctrl As System.Web.UI.WebControls.LinkButton

        __ctrl = New System.Web.UI.WebControls.LinkButton()
        Me.lnk_GenerateSoftware = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(CType(Me, System.Web.UI.Page))
        __ctrl.ID = "lnk_GenerateSoftware"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 1379, 59, False)
        __BuildControllnk_GenerateSoftware = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControl__control12
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControl__control12() As System.Web.UI.LiteralControl

        Dim __ctrl As System.Web.UI.LiteralControl

        __ctrl = New System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td align=""center"">")
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 1438, 46, True)
        __BuildControl__control12 = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControllnk_GenerateGPO
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControllnk_GenerateGPO() As System.Web.UI.WebControls.LinkButton

        Dim __ctrl As System.Web.UI.WebControls.LinkButton

        __ctrl = New System.Web.UI.WebControls.LinkButton()
        Me.lnk_GenerateGPO = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(CType(Me, System.Web.UI.Page))
        __ctrl.ID = "lnk_GenerateGPO"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 1484, 54, False)
        __BuildControllnk_GenerateGPO = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControl__control13
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControl__control13() As System.Web.UI.LiteralControl

        Dim __ctrl As System.Web.UI.LiteralControl

        __ctrl = New System.Web.UI.LiteralControl("</td>" & vbCrLf & "                    <td align=""center"">")
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 1538, 46, True)
        __BuildControl__control13 = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControllnk_GenerateSoftwareZip
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControllnk_GenerateSoftwareZip() As System.Web.UI.WebControls.LinkButton

        Dim __ctrl As System.Web.UI.WebControls.LinkButton

        __ctrl = New System.Web.UI.WebControls.LinkButton()
        Me.lnk_GenerateSoftwareZip = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(CType(Me, System.Web.UI.Page))
        __ctrl.ID = "lnk_GenerateSoftwareZip"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 1584, 62, False)
        __BuildControllnk_GenerateSoftwareZip = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControl__control14
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControl__control14() As System.Web.UI.LiteralControl

        Dim __ctrl As System.Web.UI.LiteralControl

        __ctrl = New System.Web.UI.LiteralControl("</td>" & vbCrLf & "                </tr>" & vbCrLf & "            </table>" & vbCrLf & "        </td>" & vbCrLf & "    </tr>" & vbCrLf & "    <tr>" & vbCrLf & "        <td style=""padding-left:10px;padding-bottom:10px;padding-top:10px;"">")
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 1646, 164, True)
        __BuildControl__control14 = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControlval_versionInfo
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControlval_versionInfo() As System.Web.UI.WebControls.Label

        Dim __ctrl As System.Web.UI.WebControls.Label

        __ctrl = New System.Web.UI.WebControls.Label()
        Me.val_versionInfo = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(CType(Me, System.Web.UI.Page))
        __ctrl.ID = "val_versionInfo"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 1810, 49, False)
        __BuildControlval_versionInfo = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControl__control15
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControl__control15() As System.Web.UI.LiteralControl

        Dim __ctrl As System.Web.UI.LiteralControl

        __ctrl = New System.Web.UI.LiteralControl("</td>" & vbCrLf & "    </tr>" & vbCrLf & "    <tr>" & vbCrLf & "        <td style=""padding-bottom:10px;padding-top:10px;"">")
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 1859, 86, True)
        __BuildControl__control15 = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControlval_Link
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControlval_Link() As System.Web.UI.WebControls.Label

        Dim __ctrl As System.Web.UI.WebControls.Label

        __ctrl = New System.Web.UI.WebControls.Label()
        Me.val_Link = __ctrl
        __ctrl.TemplateControl = Me
        __ctrl.ApplyStyleSheetSkin(CType(Me, System.Web.UI.Page))
        __ctrl.ID = "val_Link"
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 1945, 42, False)
        __BuildControlval_Link = __ctrl

    End Function

    '''<summary>
    '''BuildControl __BuildControl__control16
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Function __BuildControl__control16() As System.Web.UI.LiteralControl

        Dim __ctrl As System.Web.UI.LiteralControl

        __ctrl = New System.Web.UI.LiteralControl("</td>" & vbCrLf & "    </tr>" & vbCrLf & "</table>" & vbCrLf & vbCrLf)
        __ctrl.TemplateControl = Me
        Me.__PageInspector_SetTraceData(__ctrl, Nothing, 1987, 30, True)
        __BuildControl__control16 = __ctrl

    End Function

    '''<summary>
    '''BuildControlContent1 Build Content Control
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub __BuildControlContent1(ByVal __ctrl As System.Web.UI.Control)

        Dim __parser As System.Web.UI.IParserAccessor = __ctrl

        __parser.AddParsedSubObject(Me.__BuildControl__control2)

        __parser.AddParsedSubObject(Me.__BuildControlhid_lastBuildPath)

        __parser.AddParsedSubObject(Me.__BuildControl__control3)

        __parser.AddParsedSubObject(Me.__BuildControllbl_buildSetup)

        __parser.AddParsedSubObject(Me.__BuildControl__control4)

        __parser.AddParsedSubObject(Me.__BuildControldd_templates)

        __parser.AddParsedSubObject(Me.__BuildControl__control5)

        __parser.AddParsedSubObject(Me.__BuildControlbtn_buildSetup)

        __parser.AddParsedSubObject(Me.__BuildControl__control6)

        __parser.AddParsedSubObject(Me.__BuildControlbtn_GenerateLink)

        __parser.AddParsedSubObject(Me.__BuildControl__control7)

        __parser.AddParsedSubObject(Me.__BuildControlbtn_GenerateSoftware)

        __parser.AddParsedSubObject(Me.__BuildControl__control8)

        __parser.AddParsedSubObject(Me.__BuildControlbtn_GenerateGPO)

        __parser.AddParsedSubObject(Me.__BuildControl__control9)

        __parser.AddParsedSubObject(Me.__BuildControlbtn_GenerateSoftwareZip)

        __parser.AddParsedSubObject(Me.__BuildControl__control10)

        __parser.AddParsedSubObject(Me.__BuildControllnk_GenerateLink)

        __parser.AddParsedSubObject(Me.__BuildControl__control11)

        __parser.AddParsedSubObject(Me.__BuildControllnk_GenerateSoftware)

        __parser.AddParsedSubObject(Me.__BuildControl__control12)

        __parser.AddParsedSubObject(Me.__BuildControllnk_GenerateGPO)

        __parser.AddParsedSubObject(Me.__BuildControl__control13)

        __parser.AddParsedSubObject(Me.__BuildControllnk_GenerateSoftwareZip)

        __parser.AddParsedSubObject(Me.__BuildControl__control14)

        __parser.AddParsedSubObject(Me.__BuildControlval_versionInfo)

        __parser.AddParsedSubObject(Me.__BuildControl__control15)

        __parser.AddParsedSubObject(Me.__BuildControlval_Link)

        __parser.AddParsedSubObject(Me.__BuildControl__control16)

    End Sub

    '''<summary>
    '''BuildControlTree  Build Control Tree
    '''</summary>
    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Private Sub __BuildControlTree(ByVal __ctrl As Global.ASP.editor_phone_params_brandsetup_aspx)

        Dim __parser As System.Web.UI.IParserAccessor = __ctrl

        __ctrl.MasterPageFile = "~/editor/builder/mp_popup.master"
        Me.InitializeCulture()
        Me.AddContentTemplate("cph_01", New System.Web.UI.CompiledTemplateBuilder(New System.Web.UI.BuildTemplateMethod(AddressOf Me.__BuildControlContent1)))

        __parser.AddParsedSubObject(New System.Web.UI.LiteralControl(vbCrLf & vbCrLf))

    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Protected Overrides Sub FrameworkInitialize()

        MyBase.FrameworkInitialize()

        __BuildControlTree(Me)

        Me.AddWrappedFileDependencies(Global.ASP.editor_phone_params_brandsetup_aspx.__fileDependencies)

    End Sub

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Overrides Function GetTypeHashCode() As Integer
        Return 1766880988
    End Function

    <System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Public Overrides Sub ProcessRequest(ByVal context As Global.System.Web.HttpContext)
        MyBase.ProcessRequest(context)
    End Sub

End Class
End Namespace
