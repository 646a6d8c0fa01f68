Imports System.Text

''' <summary>
''' Puts scripts into the current page: into its head (blocks and files) or as start-up scripts.
''' A key that was already registered in this request is not added again; an empty key is never
''' the same as another.
''' </summary>
Public Class Scripts

    Friend Shared Function CurrentPage() As Page
        Return TryCast(HttpContext.Current.Handler, Page)
    End Function

    ''' <summary>True when the key is new in this request (and marks it as used).</summary>
    Friend Shared Function NewKey(kind As String, key As String) As Boolean
        If key = "" Then Return True
        Dim itemKey As String = "HelpersBrileVia_" & kind & "_" & key
        If HttpContext.Current.Items.Contains(itemKey) Then Return False
        HttpContext.Current.Items(itemKey) = True
        Return True
    End Function

    Friend Shared Sub AddToHeader(page As Page, markup As String)
        If page.Header IsNot Nothing Then
            page.Header.Controls.Add(New LiteralControl(markup))
        Else
            page.ClientScript.RegisterClientScriptBlock(page.GetType, Common.NewGUID(12), markup, False)
        End If
    End Sub

    Public Shared Sub RegisterBlockHeader(script As String, key As String)
        Dim page As Page = CurrentPage()
        If page Is Nothing OrElse Not NewKey("js", key) Then Exit Sub
        AddToHeader(page, String.Format("{0}<script type=""text/javascript"">{0}{1}{0}</script>{0}", Environment.NewLine, script))
    End Sub

    Public Shared Sub RegisterFileHeader(page As Page, url As String, key As String)
        If Not NewKey("jsfile", If(key = "", url, key)) Then Exit Sub
        AddToHeader(page, String.Format("{0}<script type=""text/javascript"" src=""{1}""></script>", Environment.NewLine, page.ResolveClientUrl(url)))
    End Sub

    Public Shared Sub RegisterClientScriptBlock(script As String, key As String)
        Dim page As Page = CurrentPage()
        If page Is Nothing Then Exit Sub
        page.ClientScript.RegisterClientScriptBlock(page.GetType, If(key = "", Common.NewGUID(12), key), script, True)
    End Sub

    Public Shared Sub RegStartupScript(script As String, key As String)
        Dim page As Page = CurrentPage()
        If page Is Nothing Then Exit Sub
        page.ClientScript.RegisterStartupScript(page.GetType, If(key = "", Common.NewGUID(12), key), script, True)
    End Sub

    ''' <summary>
    ''' Writes html into the element with that client id and gives it the css class; visible shows the
    ''' element, and a hideAfterSeconds above 0 empties it again after that time.
    ''' </summary>
    Public Shared Sub SetInnerHTML(clientId As String, html As String, cssClass As String, visible As Boolean, hideAfterSeconds As Integer)
        Dim js As New StringBuilder
        js.AppendFormat("var el = document.getElementById('{0}'); if (el) {{ el.innerHTML = '{1}'; el.className = '{2}';", clientId, HttpUtility.JavaScriptStringEncode(html), cssClass)
        If visible Then js.Append(" el.style.display = '';")
        If hideAfterSeconds > 0 Then js.AppendFormat(" window.setTimeout(function(){{ el.innerHTML = ''; }}, {0});", hideAfterSeconds * 1000)
        js.Append(" }")
        RegStartupScript(js.ToString, "")
    End Sub

End Class

Public Class Styles

    Public Shared Sub RegisterStyleBlock(css As StringBuilder, key As String)
        RegisterStyleBlock(css.ToString, key)
    End Sub

    Public Shared Sub RegisterStyleBlock(css As String, key As String)
        Dim page As Page = Scripts.CurrentPage()
        If page Is Nothing OrElse Not Scripts.NewKey("css", key) Then Exit Sub
        Scripts.AddToHeader(page, String.Format("{0}<style type=""text/css"">{0}{1}{0}</style>{0}", Environment.NewLine, css))
    End Sub

    Public Shared Sub RegisterStyleFile(page As Page, url As String, key As String)
        If Not Scripts.NewKey("cssfile", If(key = "", url, key)) Then Exit Sub
        Scripts.AddToHeader(page, String.Format("{0}<link rel=""stylesheet"" type=""text/css"" href=""{1}"" />", Environment.NewLine, page.ResolveClientUrl(url)))
    End Sub

End Class

Public Class XML

    ''' <summary>
    ''' Makes sure the path of elements (a/b/c, absolute from the document or relative to node)
    ''' exists, creating what is missing, and sets the last element's text to value ("" leaves
    ''' its content as it is).
    ''' </summary>
    Public Shared Function MakeXPath(doc As System.Xml.XmlDocument, node As System.Xml.XmlNode, xPath As String, value As Object) As System.Xml.XmlNode
        Dim current As System.Xml.XmlNode = If(xPath.StartsWith("/"), doc, node)
        For Each part As String In xPath.Split(New Char() {"/"c}, StringSplitOptions.RemoveEmptyEntries)
            Dim child As System.Xml.XmlNode = current.SelectSingleNode(part)
            If child Is Nothing Then
                child = doc.CreateElement(part)
                current.AppendChild(child)
            End If
            current = child
        Next
        Dim text As String = If(value Is Nothing, "", value.ToString)
        If text <> "" Then current.InnerText = text
        Return current
    End Function

End Class
