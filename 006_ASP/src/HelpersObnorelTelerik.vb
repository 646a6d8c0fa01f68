Imports System.Text
Imports Telerik.Web.UI

Namespace HelpersObnorelTelerik

    ''' <summary>
    ''' Grid helpers: a page lists its columns once as GridColumn and these turn them into the grid's columns,
    ''' its command row, its settings and its style.
    ''' </summary>
    Public Class RadGrid

        ''' <summary>The folder of the grid images; the image names below and those given to the columns are in it.</summary>
        Public Shared Property ImgFolder As String = ""
        Public Shared Property ImgURLEdit As String = ""
        Public Shared Property ImgURLUpdate As String = ""
        Public Shared Property ImgURLCancel As String = ""

        ''' <summary>One column of a grid as a page describes it; the constructor used tells its kind.</summary>
        Public Class GridColumn

            Public Enum ColumnTypes
                EditCommand
                Bound
                CheckBox
                DropDown
                Button
            End Enum

            Public Property ColumnType As ColumnTypes
            Public Property UniqueName As String = ""
            ''' <summary>False hides the column; its cells are still rendered (hidden), so an edited row posts their values.</summary>
            Public Property Visible As Boolean
            Public Property HeaderText As String = ""
            ''' <summary>Pixels; 0 leaves the width to the table.</summary>
            Public Property Width As Integer
            Public Property HeaderAlign As HorizontalAlign = HorizontalAlign.NotSet
            Public Property ItemAlign As HorizontalAlign = HorizontalAlign.NotSet
            Public Property ButtonType As GridButtonColumnType
            Public Property Text As String = ""
            Public Property ConfirmText As String = ""
            Public Property ImageFile As String = ""
            Public Property ListDataMember As String = ""
            Public Property ListValueField As String = ""
            Public Property ListTextField As String = ""

            ''' <summary>The edit column: Edit, and Update (Insert) and Cancel on an edited row, with the ImgURL* images.</summary>
            Public Sub New(uniqueName As String, visible As Boolean, width As Integer, buttonType As GridButtonColumnType, text As String)
                Me.New(ColumnTypes.EditCommand, uniqueName, visible, "", width)
                Me.ButtonType = buttonType
                Me.Text = text
            End Sub

            ''' <summary>A column of the data field uniqueName, edited in a text box.</summary>
            Public Sub New(uniqueName As String, visible As Boolean, headerText As String, width As Integer, headerAlign As HorizontalAlign, itemAlign As HorizontalAlign)
                Me.New(ColumnTypes.Bound, uniqueName, visible, headerText, width)
                Me.HeaderAlign = headerAlign
                Me.ItemAlign = itemAlign
            End Sub

            ''' <summary>A check box column of the (boolean) data field uniqueName.</summary>
            Public Sub New(uniqueName As String, visible As Boolean, headerText As String)
                Me.New(ColumnTypes.CheckBox, uniqueName, visible, headerText, 0)
                HeaderAlign = HorizontalAlign.Center
                ItemAlign = HorizontalAlign.Center
            End Sub

            ''' <summary>A drop-down column of the data field uniqueName; its list is the table listDataMember of the grid's DataSet.</summary>
            Public Sub New(uniqueName As String, visible As Boolean, headerText As String, width As Integer, listDataMember As String, listValueField As String, listTextField As String, headerAlign As HorizontalAlign, itemAlign As HorizontalAlign)
                Me.New(ColumnTypes.DropDown, uniqueName, visible, headerText, width)
                Me.ListDataMember = listDataMember
                Me.ListValueField = listValueField
                Me.ListTextField = listTextField
                Me.HeaderAlign = headerAlign
                Me.ItemAlign = itemAlign
            End Sub

            ''' <summary>A button column whose command name is uniqueName; confirmText asks before it posts; imageFile is in ImgFolder.</summary>
            Public Sub New(uniqueName As String, visible As Boolean, headerText As String, width As Integer, buttonType As GridButtonColumnType, text As String, confirmText As String, imageFile As String)
                Me.New(ColumnTypes.Button, uniqueName, visible, headerText, width)
                Me.ButtonType = buttonType
                Me.Text = text
                Me.ConfirmText = confirmText
                Me.ImageFile = imageFile
            End Sub

            Private Sub New(columnType As ColumnTypes, uniqueName As String, visible As Boolean, headerText As String, width As Integer)
                Me.ColumnType = columnType
                Me.UniqueName = uniqueName
                Me.Visible = visible
                Me.HeaderText = headerText
                Me.Width = width
            End Sub
        End Class

        ''' <summary>The grid's look and paging: skin, header, size in pixels (0: not set).</summary>
        Public Shared Sub SetGeneralSettings(grid As Telerik.Web.UI.RadGrid, showHeader As Boolean, skin As String, width As Integer, height As Integer)
            grid.Skin = skin
            grid.ShowHeader = showHeader
            If width > 0 Then grid.Width = Unit.Pixel(width)
            If height > 0 Then grid.Height = Unit.Pixel(height)
        End Sub

        ''' <summary>Puts the columns, in their order, into the table view.</summary>
        Public Shared Sub RenderTableView(tableView As GridTableView, gridCols As List(Of GridColumn))
            tableView.Columns.Clear()
            For Each col As GridColumn In gridCols
                tableView.Columns.Add(CreateColumn(col))
            Next
        End Sub

        Private Shared Function CreateColumn(col As GridColumn) As Telerik.Web.UI.GridColumn
            Dim column As Telerik.Web.UI.GridColumn
            Select Case col.ColumnType
                Case GridColumn.ColumnTypes.EditCommand
                    column = New GridEditCommandColumn With {.ButtonType = col.ButtonType, .EditText = col.Text,
                        .EditImageUrl = ImgFolder & ImgURLEdit, .UpdateImageUrl = ImgFolder & ImgURLUpdate,
                        .InsertImageUrl = ImgFolder & ImgURLUpdate, .CancelImageUrl = ImgFolder & ImgURLCancel}
                Case GridColumn.ColumnTypes.CheckBox
                    column = New GridCheckBoxColumn With {.DataField = col.UniqueName}
                Case GridColumn.ColumnTypes.DropDown
                    column = New GridDropDownColumn With {.DataField = col.UniqueName, .ListDataMember = col.ListDataMember,
                        .ListValueField = col.ListValueField, .ListTextField = col.ListTextField}
                Case GridColumn.ColumnTypes.Button
                    column = New GridButtonColumn With {.CommandName = col.UniqueName, .ButtonType = col.ButtonType, .Text = col.Text,
                        .ConfirmText = col.ConfirmText, .ImageUrl = If(col.ImageFile > "", ImgFolder & col.ImageFile, "")}
                Case Else
                    column = New GridBoundColumn With {.DataField = col.UniqueName}
            End Select
            column.UniqueName = col.UniqueName
            column.HeaderText = col.HeaderText
            column.Display = col.Visible
            column.HeaderStyle.HorizontalAlign = col.HeaderAlign
            column.ItemStyle.HorizontalAlign = col.ItemAlign
            If col.Width > 0 Then
                column.HeaderStyle.Width = Unit.Pixel(col.Width)
                column.ItemStyle.Width = Unit.Pixel(col.Width)
            End If
            Return column
        End Function

        ''' <summary>
        ''' For the grid's ColumnCreated event: with hideOthers, every column the page did not list (the data
        ''' fields the grid generated on its own) is left out.
        ''' </summary>
        Public Shared Sub RenderColumnCreated(gridCols As List(Of GridColumn), columns As GridColumnCollection, hideOthers As Boolean)
            If Not hideOthers Then Return
            For Each column As Telerik.Web.UI.GridColumn In columns
                If Not gridCols.Exists(Function(c) String.Equals(c.UniqueName, column.UniqueName, StringComparison.OrdinalIgnoreCase)) Then column.Visible = False
            Next
        End Sub

        ''' <summary>The command row: an "add new" image and link (InitInsert), and infoText (if any) at its right.</summary>
        Public Shared Sub RenderCommandRow(item As GridItem, addNewText As String, infoText As String, addNewImage As String)
            Dim cell As TableCell = item.Cells(0)
            cell.Controls.Clear()
            Dim img As New ImageButton With {.ID = "btn_InitInsert", .CommandName = "InitInsert", .ImageUrl = ImgFolder & addNewImage, .AlternateText = addNewText, .ToolTip = addNewText}
            img.Style.Add("vertical-align", "middle")
            cell.Controls.Add(img)
            cell.Controls.Add(New LinkButton With {.ID = "lnk_InitInsert", .CommandName = "InitInsert", .Text = addNewText})
            If infoText > "" Then cell.Controls.Add(New LiteralControl(String.Format("<span style=""float:right"">{0}</span>", infoText)))
        End Sub

        ''' <summary>The item's value of a DataKeyNames field; Nothing for an item with no row (the insert item).</summary>
        Public Shared Function GetKeyValue(item As GridItem, keyName As String) As Object
            If item.ItemIndex < 0 Then Return Nothing
            Return item.OwnerTableView.DataKeyValues(item.ItemIndex)(keyName)
        End Function
    End Class

    Public Class Style
        Public Class RadGrid
            ''' <summary>Registers the grids' look of the autoprov pages.</summary>
            Public Shared Sub SetStyle_Autoprov()
                Dim css As New StringBuilder
                css.Append(".RadGrid { font-family:tahoma,arial; font-size:11px; }")
                css.Append(" .RadGrid .rgMasterTable { border-collapse:collapse; border:solid 1px #a9b8c8; }")
                css.Append(" .RadGrid td, .RadGrid th { padding:3px 5px; border-bottom:solid 1px #dde3ea; white-space:nowrap; }")
                css.Append(" .RadGrid .rgHeader { background:#d4dbe3; color:#333; font-weight:bold; text-align:left; }")
                css.Append(" .RadGrid .rgAltRow { background:#f4f6f8; }")
                css.Append(" .RadGrid .rgEditRow { background:#fff8dc; }")
                css.Append(" .RadGrid .rgRowDeleted td { color:gray; text-decoration:line-through; }")
                css.Append(" .RadGrid .rgCommandRow td, .RadGrid .rgPager td { background:#eef1f4; }")
                css.Append(" .RadGrid .rgCurrentPage { font-weight:bold; }")
                css.Append(" .RadGrid .lbl_alert { color:crimson; }")
                HelpersBrileVia.Styles.RegisterStyleBlock(css, "css_radgrid_autoprov")
            End Sub
        End Class
    End Class

End Namespace
