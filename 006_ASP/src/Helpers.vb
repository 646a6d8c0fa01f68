Imports System.IO
Imports System.Text

Namespace Helpers

    ''' <summary>Page helpers the pages call unqualified (they import Helpers.Common).</summary>
    Public Class Common

        ''' <summary>Sets the title of the page that handles the current request.</summary>
        Public Shared Sub SetPageTitle(title As String)
            Dim page As Page = TryCast(HttpContext.Current.Handler, Page)
            If page IsNot Nothing Then page.Title = title
        End Sub

        ''' <summary>A literal control holding the markup, to add to a control's Controls.</summary>
        Public Shared Function ctrl_addLiteral(html As String) As LiteralControl
            Return New LiteralControl(html)
        End Function
    End Class

    Public Class Scripts

        Public Enum InputFilterType
            ''' <summary>Drops the characters that would break markup, script or SQL text: &lt; &gt; " ' &amp; ; \ %</summary>
            specialChars
            ''' <summary>Keeps digits only.</summary>
            numericOnly
        End Enum

        ''' <summary>
        ''' Filters what is typed or pasted into the input, registered through the ScriptManager so it also
        ''' reaches the page after an AJAX request.
        ''' </summary>
        Public Shared Sub RegisterInputFilterAJAX(inputClientID As String, filterType As InputFilterType)
            Dim page As Page = TryCast(HttpContext.Current.Handler, Page)
            If page Is Nothing Then Return
            Dim pattern As String = If(filterType = InputFilterType.numericOnly, "[^0-9]", "[<>""'&;\\%]")
            Dim js As String = String.Format("$(function(){{ $('#{0}').on('input', function(){{ var v = this.value.replace(/{1}/g, ''); if (v != this.value) this.value = v; }}); }});", inputClientID, pattern)
            ScriptManager.RegisterStartupScript(page, page.GetType, "js_input_filter_" & inputClientID, js, True)
        End Sub
    End Class

    Public Class RadWindow

        ''' <summary>
        ''' Registers the client function showMessageEditor(multiple, sender, sid, gid, aid, title): it opens the
        ''' message editor for a scheme, group or account, in the page's window (radWin_Open) or, with
        ''' inRadWindow False, in a new browser window.
        ''' </summary>
        Public Shared Sub RegisterShowMessageEditor(inRadWindow As Boolean)
            Dim page As Page = TryCast(HttpContext.Current.Handler, Page)
            If page Is Nothing Then Return
            Dim NL As String = Environment.NewLine
            Dim sbJS As New StringBuilder
            sbJS.Append(NL & "function showMessageEditor(multiple, sender, sid, gid, aid, title) {")
            sbJS.AppendFormat(NL & "    var url = '{0}?sender=' + sender + '&sid=' + sid + '&gid=' + gid + '&aid=' + aid + '&multiple=' + multiple;", page.ResolveClientUrl("~/editor/messages/messageEditor.aspx"))
            If inRadWindow Then
                sbJS.Append(NL & "    radWin_Open(url, ""<span class='subTitle2'>Message</span><span class='description2'>"" + title + ""</span>"", 640, null, null);")
            Else
                sbJS.Append(NL & "    window.open(url);")
            End If
            sbJS.Append(NL & "    return false;")
            sbJS.Append(NL & "}")
            ScriptManager.RegisterClientScriptBlock(page, page.GetType, "js_show_message_editor", sbJS.ToString, True)
        End Sub
    End Class

    ''' <summary>
    ''' The setups built for a scheme: the .exe files in Setups\&lt;scheme GUID&gt;\ under the software folder
    ''' (the newest is the last build). Version and build are read as for the setup templates.
    ''' </summary>
    Public Class BrandSetups

        ''' <summary>The text getBuildVersionNumber gives when the scheme has no build.</summary>
        Public Shared Property NoVersionInfoText As String = ""
        ''' <summary>{0} version, {1} build, {2} the build's date.</summary>
        Public Shared Property VersionInfoFormat As String = "{0}/{1}"
        ''' <summary>The path of the build the last getBuildVersionNumber found ("" for none).</summary>
        Public Shared Property LastBuildPath As String = ""

        ''' <summary>The version text of the scheme's last build (dateOnly: its date without the time); sets LastBuildPath.</summary>
        Public Shared Function getBuildVersionNumber(softwareFolderPath As String, schemeGUID As String, dateOnly As Boolean) As String
            LastBuildPath = ""
            Dim setup As FileInfo = HelpersAutoprov.Software.LastBuild(softwareFolderPath, schemeGUID)
            If setup Is Nothing Then Return NoVersionInfoText
            LastBuildPath = setup.FullName
            Dim versionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(setup.FullName)
            Dim template As New Global.Structures.SetupTemplate With {.Version = versionInfo.ProductVersion, .Build = versionInfo.FileVersion, .FilePath = setup.FullName}
            template.SetValues()
            Return String.Format(VersionInfoFormat, template.Version, template.Build, HelpersBrileVia.Common.FormatDate(setup.LastWriteTime, Not dateOnly))
        End Function

        ''' <summary>
        ''' The scheme as the brand service URL carries it: its GUID in URL-safe Base64 (- for +, _ for /, no
        ''' padding), then the file extension the link asks for (".exe").
        ''' </summary>
        Public Shared Function getCodedScheme(schemeGUID As String, fileExtension As String) As String
            Dim coded As String = Convert.ToBase64String(Encoding.UTF8.GetBytes(schemeGUID)).TrimEnd("="c).Replace("+"c, "-"c).Replace("/"c, "_"c)
            Return coded & fileExtension
        End Function
    End Class

End Namespace
