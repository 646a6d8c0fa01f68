Namespace ASP

    ''' <summary>
    ''' The A-Z index of the editor pages (~/editor/builder/alphaIndex.ascx, as a compiled control): a link per
    ''' letter that opens the page again with the query string alphaIndex set to that letter, and "All" without
    ''' it; the current one is marked.
    ''' </summary>
    Public Class editor_builder_alphaindex_ascx
        Inherits System.Web.UI.UserControl

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            Dim current As String = Request.QueryString("alphaIndex") & ""
            writer.Write("<div id=""{0}"" class=""alphaIndex"">", ClientID)
            WriteLink(writer, "", "All", current)
            For c As Integer = AscW("A"c) To AscW("Z"c)
                WriteLink(writer, ChrW(c), ChrW(c), current)
            Next
            writer.Write("</div>")
        End Sub

        Private Sub WriteLink(ByVal writer As HtmlTextWriter, ByVal value As String, ByVal text As String, ByVal current As String)
            Dim query As Specialized.NameValueCollection = HttpUtility.ParseQueryString(Request.QueryString.ToString)
            If value = "" Then query.Remove("alphaIndex") Else query("alphaIndex") = value
            Dim url As String = Request.Path & If(query.Count > 0, "?" & query.ToString, "")
            writer.Write("<a href=""{0}""{1}>{2}</a> ", HttpUtility.HtmlAttributeEncode(url), If(value = current, " class=""selected""", ""), text)
        End Sub

    End Class

End Namespace
