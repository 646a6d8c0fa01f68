Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class HTML

#Region "Table"
    Public Class Table
        ''' <summary>
        ''' Expects an empty table, because the header cells go into Rows(0). Values are converted
        ''' with CType to String, so a DBNull value throws.
        ''' </summary>
        Public Shared Sub DataTable_To_TableControl(ByRef table As System.Web.UI.WebControls.Table, dt As System.Data.DataTable)
            table.Rows.Add(New System.Web.UI.WebControls.TableHeaderRow)

            For Each c As System.Data.DataColumn In dt.Columns
                table.Rows(0).Cells.Add(New TableHeaderCell With {.Text = c.ColumnName})
            Next

            For Each r As System.Data.DataRow In dt.Rows
                table.Rows.Add(New System.Web.UI.WebControls.TableRow)
                For Each c As System.Data.DataColumn In dt.Columns
                    ' Cells go to the row added just above, which is always the last one.
                    table.Rows(table.Rows.Count - 1).Cells.Add(New TableCell With {.Text = CType(r(c.ColumnName), String)})
                Next
            Next
        End Sub
    End Class
#End Region


#Region "AddTD"
    ''' <summary>
    ''' Dodaj komórkę do tabeli
    ''' </summary>
    ''' <param name="tbl"></param>
    ''' <param name="newRow"></param>
    ''' <param name="text"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddTD(tbl As System.Web.UI.WebControls.Table, newRow As Boolean, text As String)
        ' This resolves to the tdCssClass/trCssClass/colspan overload with tdCssClass Nothing. The
        ' > "" test treats Nothing like an empty string, so no class is set.
        AddTD(tbl, newRow, text, Nothing, "", 1)
    End Sub

    ''' <summary>
    ''' Dodaj komórkę do tabeli
    ''' </summary>
    ''' <param name="tbl"></param>
    ''' <param name="newRow"></param>
    ''' <param name="text"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddTD(tbl As System.Web.UI.WebControls.Table, newRow As Boolean, text As String, controls As List(Of Control))
        AddTD(tbl, newRow, text, controls, "", "", 1)
    End Sub

    ''' <summary>
    ''' Dodaj komórkę do tabeli
    ''' </summary>
    ''' <param name="tbl"></param>
    ''' <param name="newRow"></param>
    ''' <param name="text"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddTD(tbl As System.Web.UI.WebControls.Table, newRow As Boolean, text As String, tdCssClass As String, trCssClass As String)
        AddTD(tbl, newRow, text, Nothing, tdCssClass, trCssClass, 1)
    End Sub

    ''' <summary>
    ''' Dodaj komórkę do tabeli
    ''' </summary>
    ''' <param name="tbl"></param>
    ''' <param name="newRow"></param>
    ''' <param name="text"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddTD(tbl As System.Web.UI.WebControls.Table, newRow As Boolean, text As String, colspan As Integer)
        ' This resolves to the same overload as the three-argument form, with only colspan passed
        ' through.
        AddTD(tbl, newRow, text, Nothing, "", colspan)
    End Sub

    ''' <summary>
    ''' Dodaj komórkę do tabeli
    ''' </summary>
    ''' <param name="tbl"></param>
    ''' <param name="newRow"></param>
    ''' <param name="text"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddTD(tbl As System.Web.UI.WebControls.Table, newRow As Boolean, text As String, controls As List(Of Control), tdCssClass As String, trCssClass As String)
        AddTD(tbl, newRow, text, controls, tdCssClass, trCssClass, 1)
    End Sub

    ''' <summary>
    ''' Dodaj komórkę do tabeli
    ''' </summary>
    ''' <param name="tbl"></param>
    ''' <param name="newRow"></param>
    ''' <param name="text"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddTD(tbl As System.Web.UI.WebControls.Table, newRow As Boolean, text As String, controls As List(Of Control), colspan As Integer)
        AddTD(tbl, newRow, text, controls, "", "", colspan)
    End Sub

    ''' <summary>
    ''' Dodaj komórkę do tabeli
    ''' </summary>
    ''' <param name="tbl"></param>
    ''' <param name="newRow"></param>
    ''' <param name="text"></param>
    ''' <remarks></remarks>
    Public Shared Sub AddTD(tbl As System.Web.UI.WebControls.Table, newRow As Boolean, text As String, tdCssClass As String, trCssClass As String, colspan As Integer)
        AddTD(tbl, newRow, text, Nothing, tdCssClass, trCssClass, colspan)
    End Sub

    ''' <summary>
    ''' Dodaj komórkę do tabeli
    ''' </summary>
    ''' <param name="tbl">Tabela</param>
    ''' <param name="newRow">Czy dodać wiersz</param>
    ''' <param name="text">Tekst komórki</param>
    ''' <param name="controls">Kontrolki do docięcia w komórce td</param>
    ''' <remarks></remarks>
    Public Shared Sub AddTD(tbl As System.Web.UI.WebControls.Table, newRow As Boolean, text As String, controls As List(Of Control), tdCssClass As String, trCssClass As String, colspan As Integer)
        ' The first cell of an empty table always starts a row, even when newRow is False.
        If tbl.Rows.Count = 0 Or newRow = True Then
            Dim tr As New TableRow
            tbl.Rows.Add(tr)
            If trCssClass > "" Then
                tr.CssClass = trCssClass
            End If
        End If

        Dim tc As New TableCell
        With tbl
            .Rows(.Rows.Count - 1).Cells.Add(tc)
            ' Text is set before the controls are added. TableCell clears its child controls when
            ' Text is assigned, so the reverse order would drop them.
            tc.Text = text
            ' A colspan of 1 or less leaves the default span.
            If colspan > 1 Then tc.ColumnSpan = colspan
            If tdCssClass > "" Then tc.Attributes.Add("class", tdCssClass)
            If IsNothing(controls) = False Then
                For Each _ctrl As Control In controls
                    ' Adding a control moves it out of any parent it already had.
                    tc.Controls.Add(_ctrl)
                Next
            End If
        End With
    End Sub
#End Region


    ''' <summary>
    ''' Render control into a HTML 
    ''' </summary>
    ''' <param name="ctrl"> Render control into a HTML </param>
    ''' <returns></returns>
    Public Shared Function RenderControl(ctrl As Control) As String
        ' Renders the control and its children into a string without writing to the response.
        Dim stringWriter As New StringWriter()
        Dim htmlTextWriter As New HtmlTextWriter(stringWriter)
        ctrl.RenderControl(htmlTextWriter)
        Return stringWriter.ToString()
    End Function

    Public Shared Function ImageTag(src As String, alt As String, Optional onClick As String = "", Optional moreAttributes As String = "") As String
        If onClick > "" Then
            ' onClick is placed inside double quotes, so it must not contain a double quote, which
            ' would end the attribute.
            onClick = String.Format(" onclick=""{0}"" style=""cursor:pointer""", onClick)
        End If
        If moreAttributes > "" Then
            moreAttributes = " " & moreAttributes
        End If
        Dim m() As String = {src, alt, onClick, moreAttributes}
        ' alt is also used as title through {1}. For example ImageTag("a.png", "Logo") gives <img
        ' src="a.png" alt="Logo" title="Logo" border="0" />.
        Dim pattern As String = "<img src=""{0}"" alt=""{1}"" title=""{1}"" border=""0""{2}{3} />"
        Return String.Format(pattern, m)
    End Function


    Public Shared Function LinkTag(href As String, innerHTML As String, onClick As String, target As LinkTarget) As String
        ' The target is built from the member name, so blank becomes "_blank".
        Dim _target As String = "_" & [Enum].GetName(GetType(LinkTarget), target)
        If onClick > "" Then
            onClick = String.Format(" onclick=""{0}""", onClick)
        End If
        Dim m() As String = {href, _target, onClick, innerHTML}
        ' href and innerHTML are inserted as given, without encoding.
        Dim pattern As String = "<a href=""{0}"" target=""{1}""{2}>{3}</a>"
        Return String.Format(pattern, m)
    End Function


    ''' <summary>
    ''' Member names must stay lowercase and match the HTML target keywords, because LinkTag
    ''' prefixes them with an underscore.
    ''' </summary>
    Public Enum LinkTarget
        ''' <summary>
        ''' Otwórz link w głównym oknie przeglądarki
        ''' </summary>
        self
        ''' <summary>
        ''' Otwórz link w nowym oknie przeglądarki
        ''' </summary>
        blank
        ''' <summary>
        ''' Otwórz link w nadrzędnym oknie, jeśli nie istnieje nadrzędne okno zostanie użyte okno bieżące
        ''' </summary>
        parent
        ''' <summary>
        ''' Otwórz link w pełnym oknie, czyli zastępujemy całą stronę
        ''' </summary>
        top
    End Enum

End Class
