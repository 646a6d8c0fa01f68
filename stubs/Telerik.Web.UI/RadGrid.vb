' Stand-in for Telerik.Web.UI's RadGrid (Telerik UI for ASP.NET AJAX, which can't be had here), with only what
' the schemes page (006) and its grid helpers use. It renders a plain HTML table: a command row, a pager, a header,
' an insert row and the rows of the current page, an edited row with its editors in place; it raises
' NeedDataSource, ColumnCreated, ItemCreated, ItemDataBound and ItemCommand, and runs the commands InitInsert,
' PerformInsert, Edit, Update, Cancel and Page itself. The grid binds on every request in Load (so posted values
' and commands find their controls) and once more before it renders when a command or Rebind asks for it.
' There is no AJAX: every command is a plain postback.

#Region "Enums"
''' <summary>
''' There are only two of Telerik's button types here; Telerik's PushButton is missing.
''' </summary>
Public Enum GridButtonColumnType
    LinkButton
    ImageButton
End Enum

''' <summary>
''' Only None and Top exist, unlike Telerik, which also has Bottom and TopAndBottom. CreateItems
''' draws the command row only at the top.
''' </summary>
Public Enum GridCommandItemDisplay
    None
    Top
End Enum

''' <summary>
''' InPlace is the only member, so it is also the default, whereas Telerik's grid defaults to
''' EditForms and also offers PopUp. Editors therefore always render inside the edited row.
''' </summary>
Public Enum GridEditMode
    InPlace
End Enum

Public Enum GridPagerMode
    NextPrevAndNumeric
End Enum

''' <summary>
''' Telerik's TopAndBottom is missing, so CreateItems adds one pager, either above or below the
''' rows, never both.
''' </summary>
Public Enum GridPagerPosition
    Bottom
    Top
End Enum
#End Region

#Region "Event arguments"
Public Class GridNeedDataSourceEventArgs
    Inherits EventArgs
End Class

Public Class GridColumnCreatedEventArgs
    Inherits EventArgs

    Public Sub New(column As GridColumn, ownerTableView As GridTableView)
        Me.Column = column
        Me.OwnerTableView = ownerTableView
    End Sub

    Public ReadOnly Property Column As GridColumn
    Public ReadOnly Property OwnerTableView As GridTableView
End Class

Public Class GridItemEventArgs
    Inherits EventArgs

    Public Sub New(item As GridItem)
        Me.Item = item
    End Sub

    Public ReadOnly Property Item As GridItem
End Class

Public Class GridCommandEventArgs
    Inherits CommandEventArgs

    Public Sub New(item As GridItem, commandSource As Object, args As CommandEventArgs)
        MyBase.New(args)
        Me.Item = item
        Me.CommandSource = commandSource
    End Sub

    Public ReadOnly Property Item As GridItem
    Public ReadOnly Property CommandSource As Object
    ''' <summary>Set by an ItemCommand handler to stop the grid's own handling (an edited row stays open).</summary>
    Public Property Canceled As Boolean
End Class
#End Region

#Region "RadGrid"
Public Class RadGrid
    Inherits WebControl
    Implements INamingContainer, IPostBackEventHandler

    Public Event NeedDataSource(sender As Object, e As GridNeedDataSourceEventArgs)
    Public Event ColumnCreated(sender As Object, e As GridColumnCreatedEventArgs)
    Public Event ItemCreated(sender As Object, e As GridItemEventArgs)
    Public Event ItemDataBound(sender As Object, e As GridItemEventArgs)
    ''' <summary>
    ''' Commands reach handlers only through ItemCommand. Telerik's separate EditCommand,
    ''' UpdateCommand, InsertCommand, DeleteCommand, CancelCommand and PageIndexChanged events are
    ''' not raised here, so handlers of those never run.
    ''' </summary>
    Public Event ItemCommand(sender As Object, e As GridCommandEventArgs)

    Private _needRebind As Boolean

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Div)
        MasterTableView = New GridTableView(Me)
    End Sub

    Public ReadOnly Property MasterTableView As GridTableView
    Public Property DataSource As Object
    Public Property PageSize As Integer = 10
    Public Property Skin As String = "Default"
    Public Property ShowHeader As Boolean = True
    ''' <summary>Item indexes (on the current page) of the rows in edit mode.</summary>
    Public ReadOnly Property EditIndexes As New List(Of Integer)

    ''' <summary>Binds again (NeedDataSource, items) before the grid renders.</summary>
    Public Sub Rebind()
        _needRebind = True
    End Sub

    Protected Overrides Sub OnInit(e As EventArgs)
        Controls.Add(MasterTableView)
        MyBase.OnInit(e)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Telerik's grid raises NeedDataSource only on first load and when a rebind is needed, and
        ' otherwise restores its items from view state. This stub raises it on every request here
        ' in Load, so the handler has to give the same rows each time for posted editors to land
        ' on the same items.
        Bind()
    End Sub

    Protected Overrides Sub OnPreRender(e As EventArgs)
        If _needRebind Then Bind()
        MyBase.OnPreRender(e)
    End Sub

    Private Sub Bind()
        _needRebind = False
        RaiseEvent NeedDataSource(Me, New GridNeedDataSourceEventArgs)
        MasterTableView.DataSource = DataSource
        MasterTableView.CreateItems()
    End Sub

    Friend Sub OnColumnCreated(e As GridColumnCreatedEventArgs)
        RaiseEvent ColumnCreated(Me, e)
    End Sub

    Friend Sub OnItemCreated(e As GridItemEventArgs)
        RaiseEvent ItemCreated(Me, e)
    End Sub

    Friend Sub OnItemDataBound(e As GridItemEventArgs)
        RaiseEvent ItemDataBound(Me, e)
    End Sub

    Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
        Dim e As GridCommandEventArgs = TryCast(args, GridCommandEventArgs)
        If e Is Nothing Then Return False
        RaiseEvent ItemCommand(Me, e)
        If Not e.Canceled Then RunCommand(e)
        Return True
    End Function

    Private Sub RunCommand(e As GridCommandEventArgs)
        Dim view As GridTableView = e.Item.OwnerTableView
        Select Case e.CommandName
            Case "InitInsert"
                view.IsItemInserted = True
            Case "PerformInsert"
                view.IsItemInserted = False
            Case "Edit"
                EditIndexes.Clear()
                EditIndexes.Add(e.Item.ItemIndex)
            Case "Update"
                EditIndexes.Remove(e.Item.ItemIndex)
            Case "Cancel"
                If e.Item.ItemIndex < 0 Then view.IsItemInserted = False Else EditIndexes.Remove(e.Item.ItemIndex)
            Case "Page"
                Dim index As Integer
                ' Only Prev, Next and page numbers are read. Telerik's First and Last arguments
                ' would fall to the CInt below and throw.
                Select Case CStr(e.CommandArgument)
                    Case "Prev" : index = view.CurrentPageIndex - 1
                    Case "Next" : index = view.CurrentPageIndex + 1
                    Case Else : index = CInt(e.CommandArgument) - 1
                End Select
                view.CurrentPageIndex = Math.Max(0, Math.Min(index, view.PageCount - 1))
                EditIndexes.Clear()
                view.IsItemInserted = False
            ' Any other command, Delete among them, gets no handling and no rebind here. Telerik's
            ' grid raises DeleteCommand for Delete and rebinds afterwards.
            Case Else
                Return
        End Select
        Rebind()
    End Sub

    ''' <summary>A postback aimed at the grid itself (e.g. after a window it opened closes) binds it again.</summary>
    Public Sub RaisePostBackEvent(eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
        ' The event argument is ignored, so any postback aimed at the grid only rebinds it.
        ' Telerik's grid reads a command from that argument and raises it.
        Rebind()
    End Sub

    Protected Overrides Function SaveViewState() As Object
        ViewState("EditIndexes") = EditIndexes.ToArray
        ViewState("CurrentPageIndex") = MasterTableView.CurrentPageIndex
        ViewState("IsItemInserted") = MasterTableView.IsItemInserted
        Return MyBase.SaveViewState()
    End Function

    Protected Overrides Sub LoadViewState(savedState As Object)
        MyBase.LoadViewState(savedState)
        If ViewState("EditIndexes") IsNot Nothing Then EditIndexes.AddRange(CType(ViewState("EditIndexes"), Integer()))
        MasterTableView.CurrentPageIndex = CInt(ViewState("CurrentPageIndex"))
        MasterTableView.IsItemInserted = CBool(ViewState("IsItemInserted"))
    End Sub

    Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
        ' Only the class names are written; no skin stylesheet is registered, unlike Telerik,
        ' which serves the skin's CSS itself.
        If CssClass = "" Then CssClass = "RadGrid RadGrid_" & Skin
        MyBase.AddAttributesToRender(writer)
    End Sub
End Class
#End Region

#Region "GridTableView"
Public Class GridEditFormSettings
    ''' <summary>
    ''' This setting is kept but never read. With only in-place editing there is no edit form to lay
    ''' out.
    ''' </summary>
    Public Property ColumnNumber As Integer = 1
End Class

Public Class GridPagerStyle
    ''' <summary>
    ''' This setting is never read: the pager always shows previous, numbered and next links,
    ''' whatever Mode holds.
    ''' </summary>
    Public Property Mode As GridPagerMode
    Public Property Position As GridPagerPosition
End Class

Public Class GridColumnCollection
    Inherits ObjectModel.Collection(Of GridColumn)
End Class

Public Class GridTableView
    Inherits WebControl
    Implements INamingContainer

    Private ReadOnly _keys As New ArrayList
    Private _table As DataTable
    Private _pageCount As Integer = 1

    Friend Sub New(owner As RadGrid)
        MyBase.New(HtmlTextWriterTag.Table)
        OwnerGrid = owner
        ID = "ctl00"
        CssClass = "rgMasterTable"
        ' items are built again on every request; their state comes from the data and the posted form
        EnableViewState = False
    End Sub

    Public ReadOnly Property OwnerGrid As RadGrid
    Public Property DataKeyNames As String() = New String() {}
    Public Property DataMember As String = ""
    Public Property DataSource As Object
    Public Property CommandItemDisplay As GridCommandItemDisplay
    Public ReadOnly Property EditFormSettings As New GridEditFormSettings
    Public Property EditMode As GridEditMode
    Public Property AllowPaging As Boolean
    Public ReadOnly Property PagerStyle As New GridPagerStyle
    Public ReadOnly Property Columns As New GridColumnCollection
    Public Property AutoGenerateColumns As Boolean = True
    Public Property IsItemInserted As Boolean
    Public Property CurrentPageIndex As Integer
    Public Property NoMasterRecordsText As String = "No records to display."

    Public ReadOnly Property PageCount As Integer
        Get
            Return _pageCount
        End Get
    End Property

    ''' <summary>The key values (DataKeyNames) of the rows on the current page, by item index.</summary>
    Public ReadOnly Property DataKeyValues As DataKeyArray
        Get
            Return New DataKeyArray(_keys)
        End Get
    End Property

    ''' <summary>Puts the edited item's values into newValues, one entry per column with an editor (by data field).</summary>
    Public Sub ExtractValuesFromItem(newValues As IDictionary, editedItem As GridEditableItem)
        For Each column As GridColumn In Columns
            Dim editor As GridColumnEditorBase = editedItem.EditManager.GetColumnEditor(column.UniqueName)
            If editor IsNot Nothing Then newValues(column.DataFieldName) = editor.Value
        Next
    End Sub

    Friend Function ListTable(dataMember As String) As DataTable
        Dim ds As DataSet = TryCast(DataSource, DataSet)
        If ds IsNot Nothing AndAlso ds.Tables.Contains(dataMember) Then Return ds.Tables(dataMember)
        Return Nothing
    End Function

    Friend ReadOnly Property VisibleColumnCount As Integer
        Get
            Return Math.Max(1, Columns.Where(Function(c) c.Visible AndAlso c.Display).Count)
        End Get
    End Property

    Private Function ResolveTable() As DataTable
        If TypeOf DataSource Is DataSet Then
            Dim ds As DataSet = DirectCast(DataSource, DataSet)
            If DataMember > "" AndAlso ds.Tables.Contains(DataMember) Then Return ds.Tables(DataMember)
            If ds.Tables.Count > 0 Then Return ds.Tables(0)
        ElseIf TypeOf DataSource Is DataTable Then
            Return DirectCast(DataSource, DataTable)
        ElseIf TypeOf DataSource Is DataView Then
            Return DirectCast(DataSource, DataView).ToTable
        End If
        Return Nothing
    End Function

    Friend Sub CreateItems()
        Controls.Clear()
        _keys.Clear()
        _table = ResolveTable()
        CreateAutoGeneratedColumns()

        Dim rows As New List(Of DataRow)
        If _table IsNot Nothing Then
            For Each rowView As DataRowView In _table.DefaultView
                rows.Add(rowView.Row)
            Next
        End If
        If AllowPaging Then
            Dim size As Integer = Math.Max(1, OwnerGrid.PageSize)
            _pageCount = Math.Max(1, CInt(Math.Ceiling(rows.Count / size)))
            CurrentPageIndex = Math.Max(0, Math.Min(CurrentPageIndex, _pageCount - 1))
            rows = rows.Skip(CurrentPageIndex * size).Take(size).ToList
        Else
            _pageCount = 1
            CurrentPageIndex = 0
        End If
        For Each row As DataRow In rows
            Dim key As New Specialized.OrderedDictionary
            For Each name As String In DataKeyNames
                key(name) = GridColumn.FieldValue(row, name)
            Next
            _keys.Add(New DataKey(key))
        Next

        If CommandItemDisplay = GridCommandItemDisplay.Top Then AddItem(New GridCommandItem(Me), Nothing)
        If AllowPaging AndAlso PagerStyle.Position = GridPagerPosition.Top Then AddItem(New GridPagerItem(Me, "PagerTop", _table), Nothing)
        If OwnerGrid.ShowHeader Then AddItem(New GridHeaderItem(Me), Nothing)
        If IsItemInserted Then AddItem(New GridDataItem(Me, -1, True), Nothing)
        For i As Integer = 0 To rows.Count - 1
            AddItem(New GridDataItem(Me, i, OwnerGrid.EditIndexes.Contains(i)), rows(i))
        Next
        If rows.Count = 0 AndAlso Not IsItemInserted Then
            Dim noRecords As New TableRow With {.CssClass = "rgNoRecords"}
            noRecords.Cells.Add(New TableCell With {.Text = NoMasterRecordsText, .ColumnSpan = VisibleColumnCount})
            Controls.Add(noRecords)
        End If
        If AllowPaging AndAlso PagerStyle.Position = GridPagerPosition.Bottom Then AddItem(New GridPagerItem(Me, "PagerBottom", _table), Nothing)
    End Sub

    Private Sub CreateAutoGeneratedColumns()
        For Each column As GridColumn In Columns.Where(Function(c) c.IsAutoGenerated).ToList
            Columns.Remove(column)
        Next
        If Not AutoGenerateColumns OrElse _table Is Nothing Then Return
        For Each dataColumn As DataColumn In _table.Columns
            Dim name As String = dataColumn.ColumnName
            If Columns.Any(Function(c) String.Equals(c.DataFieldName, name, StringComparison.OrdinalIgnoreCase)) Then Continue For
            Dim column As GridColumn
            If dataColumn.DataType Is GetType(Boolean) Then
                column = New GridCheckBoxColumn With {.DataField = name}
            Else
                column = New GridBoundColumn With {.DataField = name}
            End If
            column.UniqueName = name
            column.HeaderText = name
            column.IsAutoGenerated = True
            Columns.Add(column)
            OwnerGrid.OnColumnCreated(New GridColumnCreatedEventArgs(column, Me))
        Next
    End Sub

    Private Sub AddItem(item As GridItem, row As DataRow)
        Controls.Add(item)
        item.InitializeItem()
        OwnerGrid.OnItemCreated(New GridItemEventArgs(item))
        Dim dataItem As GridDataItem = TryCast(item, GridDataItem)
        If dataItem IsNot Nothing Then
            dataItem.DataItem = row
            dataItem.BindCells(row)
            OwnerGrid.OnItemDataBound(New GridItemEventArgs(item))
        End If
    End Sub

    Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Cellspacing, "0")
        MyBase.AddAttributesToRender(writer)
    End Sub
End Class
#End Region

#Region "Items"
Public Class GridItem
    Inherits TableRow
    Implements INamingContainer

    Friend ReadOnly CellsByName As New Dictionary(Of String, TableCell)(StringComparer.OrdinalIgnoreCase)

    Friend Sub New(ownerTableView As GridTableView, itemIndex As Integer, id As String)
        Me.OwnerTableView = ownerTableView
        Me.ItemIndex = itemIndex
        Me.ID = id
    End Sub

    Public ReadOnly Property OwnerTableView As GridTableView
    ''' <summary>The row's index on the current page; -1 for the insert, command, header and pager items.</summary>
    Public ReadOnly Property ItemIndex As Integer

    Friend Overridable Sub InitializeItem()
    End Sub

    Protected Function AddSpanningCell(cssClass As String) As TableCell
        Dim cell As New TableCell With {.ColumnSpan = OwnerTableView.VisibleColumnCount, .CssClass = cssClass}
        Cells.Add(cell)
        Return cell
    End Function

    ''' <summary>A button's command inside the item reaches the grid as a GridCommandEventArgs naming this item.</summary>
    Protected Overrides Function OnBubbleEvent(source As Object, args As EventArgs) As Boolean
        Dim e As CommandEventArgs = TryCast(args, CommandEventArgs)
        If e Is Nothing OrElse TypeOf e Is GridCommandEventArgs Then Return False
        RaiseBubbleEvent(Me, New GridCommandEventArgs(Me, source, e))
        Return True
    End Function
End Class

Public Class GridEditManager
    Private ReadOnly _editors As New Dictionary(Of String, GridColumnEditorBase)(StringComparer.OrdinalIgnoreCase)

    Friend Sub Add(columnUniqueName As String, editor As GridColumnEditorBase)
        _editors(columnUniqueName) = editor
    End Sub

    Public Function GetColumnEditor(columnUniqueName As String) As GridColumnEditorBase
        Dim editor As GridColumnEditorBase = Nothing
        _editors.TryGetValue(columnUniqueName, editor)
        Return editor
    End Function
End Class

Public Class GridEditableItem
    Inherits GridItem

    Friend Sub New(ownerTableView As GridTableView, itemIndex As Integer, isInEditMode As Boolean, id As String)
        MyBase.New(ownerTableView, itemIndex, id)
        Me.IsInEditMode = isInEditMode
    End Sub

    Public ReadOnly Property IsInEditMode As Boolean
    Public ReadOnly Property EditManager As New GridEditManager
End Class

Public Class GridDataItem
    Inherits GridEditableItem

    Friend Sub New(ownerTableView As GridTableView, itemIndex As Integer, isInEditMode As Boolean)
        MyBase.New(ownerTableView, itemIndex, isInEditMode, If(itemIndex < 0, "Insert", "Item" & itemIndex))
    End Sub

    ''' <summary>The bound DataRow (Nothing for the insert item).</summary>
    Public Property DataItem As Object

    ''' <summary>The item's cell of the column with that unique name.</summary>
    Default Public ReadOnly Property Item(columnUniqueName As String) As TableCell
        Get
            Return CellsByName(columnUniqueName)
        End Get
    End Property

    Friend Overrides Sub InitializeItem()
        CssClass = If(IsInEditMode, "rgEditRow", If(ItemIndex Mod 2 = 0, "rgRow", "rgAltRow"))
        For Each column As GridColumn In OwnerTableView.Columns
            Dim cell As New TableCell
            Cells.Add(cell)
            CellsByName(column.UniqueName) = cell
            column.InitializeCell(cell, Me)
        Next
    End Sub

    Friend Sub BindCells(row As DataRow)
        For Each column As GridColumn In OwnerTableView.Columns
            column.BindCell(CellsByName(column.UniqueName), Me, row)
        Next
    End Sub
End Class

Public Class GridHeaderItem
    Inherits GridItem

    Friend Sub New(ownerTableView As GridTableView)
        MyBase.New(ownerTableView, -1, "Header")
    End Sub

    Friend Overrides Sub InitializeItem()
        For Each column As GridColumn In OwnerTableView.Columns
            Dim cell As New TableHeaderCell With {.Text = If(column.HeaderText = "", "&nbsp;", column.HeaderText), .CssClass = "rgHeader"}
            Cells.Add(cell)
            CellsByName(column.UniqueName) = cell
            cell.ApplyStyle(column.HeaderStyle)
            column.ApplyVisibility(cell)
        Next
    End Sub
End Class

Public Class GridCommandItem
    Inherits GridItem

    Friend Sub New(ownerTableView As GridTableView)
        MyBase.New(ownerTableView, -1, "CommandItem")
    End Sub

    Friend Overrides Sub InitializeItem()
        CssClass = "rgCommandRow"
        ' This row holds only the add button, whereas Telerik's default command row also shows a
        ' Refresh button.
        AddSpanningCell("rgCommandCell").Controls.Add(New LinkButton With {.ID = "InitInsertButton", .Text = "Add new record", .CommandName = "InitInsert"})
    End Sub
End Class

Public Class GridPagerItem
    Inherits GridItem

    Private ReadOnly _table As DataTable

    Friend Sub New(ownerTableView As GridTableView, id As String, table As DataTable)
        MyBase.New(ownerTableView, -1, id)
        _table = table
    End Sub

    Friend Overrides Sub InitializeItem()
        CssClass = "rgPager"
        Dim cell As TableCell = AddSpanningCell("rgPagerCell")
        Dim view As GridTableView = OwnerTableView
        Dim current As Integer = view.CurrentPageIndex
        If current > 0 Then cell.Controls.Add(PageButton("Prev", "&lt;"))
        For page As Integer = 1 To view.PageCount
            If page - 1 = current Then
                cell.Controls.Add(New LiteralControl(String.Format(" <span class=""rgCurrentPage"">{0}</span> ", page)))
            Else
                cell.Controls.Add(PageButton(CStr(page), CStr(page)))
            End If
        Next
        If current < view.PageCount - 1 Then cell.Controls.Add(PageButton("Next", "&gt;"))
        Dim count As Integer = If(_table Is Nothing, 0, _table.DefaultView.Count)
        Dim size As Integer = Math.Max(1, view.OwnerGrid.PageSize)
        cell.Controls.Add(New LiteralControl(String.Format(" <span class=""rgInfoPart"">Page {0} of {1}, items {2} to {3} of {4}.</span>",
                                                          current + 1, view.PageCount, Math.Min(count, current * size + 1), Math.Min(count, (current + 1) * size), count)))
    End Sub

    Private Shared Function PageButton(argument As String, text As String) As LinkButton
        Return New LinkButton With {.ID = "Page_" & argument, .Text = text, .CommandName = "Page", .CommandArgument = argument}
    End Function
End Class
#End Region

#Region "Columns"
Public MustInherit Class GridColumn
    Public Property UniqueName As String = ""
    Public Property HeaderText As String = ""
    ''' <summary>False: the column's cells are not rendered at all.</summary>
    Public Property Visible As Boolean = True
    ''' <summary>False: the cells are rendered hidden (display:none), so their editors are still posted.</summary>
    Public Property Display As Boolean = True
    Public ReadOnly Property HeaderStyle As New TableItemStyle
    Public ReadOnly Property ItemStyle As New TableItemStyle
    Friend Property IsAutoGenerated As Boolean

    Friend Overridable ReadOnly Property DataFieldName As String
        Get
            Return UniqueName
        End Get
    End Property

    Friend Sub ApplyVisibility(cell As TableCell)
        If Not Visible Then cell.Visible = False
        If Not Display Then cell.Style("display") = "none"
    End Sub

    Friend Overridable Sub InitializeCell(cell As TableCell, item As GridDataItem)
        cell.ApplyStyle(ItemStyle)
        ApplyVisibility(cell)
    End Sub

    Friend Overridable Sub BindCell(cell As TableCell, item As GridDataItem, row As DataRow)
    End Sub

    ''' <summary>The row's value of that field; Nothing for no row, no such column or DBNull.</summary>
    Friend Shared Function FieldValue(row As DataRow, field As String) As Object
        If row Is Nothing OrElse Not row.Table.Columns.Contains(field) OrElse IsDBNull(row(field)) Then Return Nothing
        Return row(field)
    End Function

    Friend Shared Function ToText(value As Object) As String
        Return If(value Is Nothing, "", Convert.ToString(value))
    End Function

    Friend Shared Function CreateButton(type As GridButtonColumnType, id As String, text As String, imageUrl As String, commandName As String, confirmText As String) As WebControl
        Dim button As WebControl
        If type = GridButtonColumnType.ImageButton Then
            button = New ImageButton With {.ID = id, .ImageUrl = imageUrl, .AlternateText = text, .ToolTip = text, .CommandName = commandName}
        Else
            button = New LinkButton With {.ID = id, .Text = text, .ToolTip = text, .CommandName = commandName}
        End If
        If confirmText > "" Then button.Attributes("onclick") = String.Format("if(!confirm('{0}')) return false;", HttpUtility.JavaScriptStringEncode(confirmText))
        Return button
    End Function
End Class

''' <summary>A column bound to a field of the data: DataField, or its UniqueName when that is empty.</summary>
Public MustInherit Class GridEditableColumn
    Inherits GridColumn

    Public Property DataField As String = ""

    Friend Overrides ReadOnly Property DataFieldName As String
        Get
            Return If(DataField > "", DataField, UniqueName)
        End Get
    End Property
End Class

Public Class GridBoundColumn
    Inherits GridEditableColumn

    Friend Overrides Sub InitializeCell(cell As TableCell, item As GridDataItem)
        MyBase.InitializeCell(cell, item)
        If item.IsInEditMode Then
            Dim textBox As New TextBox With {.ID = "TB_" & UniqueName}
            cell.Controls.Add(textBox)
            item.EditManager.Add(UniqueName, New GridTextBoxColumnEditor(textBox))
        End If
    End Sub

    Friend Overrides Sub BindCell(cell As TableCell, item As GridDataItem, row As DataRow)
        Dim text As String = ToText(FieldValue(row, DataFieldName))
        If item.IsInEditMode Then
            DirectCast(item.EditManager.GetColumnEditor(UniqueName), GridTextBoxColumnEditor).TextBoxControl.Text = text
        Else
            cell.Text = If(text = "", "&nbsp;", text)
        End If
    End Sub
End Class

Public Class GridCheckBoxColumn
    Inherits GridEditableColumn

    Friend Overrides Sub InitializeCell(cell As TableCell, item As GridDataItem)
        MyBase.InitializeCell(cell, item)
        Dim checkBox As New CheckBox With {.ID = "CB_" & UniqueName, .Enabled = item.IsInEditMode}
        cell.Controls.Add(checkBox)
        If item.IsInEditMode Then item.EditManager.Add(UniqueName, New GridCheckBoxColumnEditor(checkBox))
    End Sub

    Friend Overrides Sub BindCell(cell As TableCell, item As GridDataItem, row As DataRow)
        Dim checkBox As CheckBox = TryCast(item.FindControl("CB_" & UniqueName), CheckBox)
        If checkBox Is Nothing Then Return
        Dim value As Object = FieldValue(row, DataFieldName)
        checkBox.Checked = value IsNot Nothing AndAlso CBool(value)
    End Sub
End Class

Public Class GridDropDownColumn
    Inherits GridEditableColumn

    ''' <summary>The table of the grid's DataSet that holds the list.</summary>
    Public Property ListDataMember As String = ""
    Public Property ListValueField As String = ""
    Public Property ListTextField As String = ""

    Friend Overrides Sub InitializeCell(cell As TableCell, item As GridDataItem)
        MyBase.InitializeCell(cell, item)
        If item.IsInEditMode Then
            Dim dropDown As New DropDownList With {.ID = "DD_" & UniqueName}
            cell.Controls.Add(dropDown)
            item.EditManager.Add(UniqueName, New GridDropDownListColumnEditor(dropDown))
        End If
    End Sub

    Friend Overrides Sub BindCell(cell As TableCell, item As GridDataItem, row As DataRow)
        Dim value As String = ToText(FieldValue(row, DataFieldName))
        Dim list As DataTable = item.OwnerTableView.ListTable(ListDataMember)
        If item.IsInEditMode Then
            Dim dropDown As DropDownList = DirectCast(item.EditManager.GetColumnEditor(UniqueName), GridDropDownListColumnEditor).DropDownListControl
            dropDown.Items.Clear()
            If list IsNot Nothing Then
                For Each listRow As DataRow In list.Rows
                    dropDown.Items.Add(New ListItem(ToText(FieldValue(listRow, ListTextField)), ToText(FieldValue(listRow, ListValueField))))
                Next
            End If
            Dim selected As ListItem = dropDown.Items.FindByValue(value)
            If selected IsNot Nothing Then
                dropDown.ClearSelection()
                selected.Selected = True
            End If
        Else
            Dim text As String = ""
            If list IsNot Nothing Then
                For Each listRow As DataRow In list.Rows
                    If ToText(FieldValue(listRow, ListValueField)) = value Then
                        text = ToText(FieldValue(listRow, ListTextField))
                        Exit For
                    End If
                Next
            End If
            cell.Text = If(text = "", "&nbsp;", text)
        End If
    End Sub
End Class

Public Class GridButtonColumn
    Inherits GridColumn

    Public Property CommandName As String = ""
    Public Property ButtonType As GridButtonColumnType
    Public Property Text As String = ""
    Public Property ConfirmText As String = ""
    Public Property ImageUrl As String = ""

    ''' <summary>The button's ID is the column's unique name, so the posting control's name tells the column.</summary>
    Friend Overrides Sub InitializeCell(cell As TableCell, item As GridDataItem)
        MyBase.InitializeCell(cell, item)
        cell.Controls.Add(CreateButton(ButtonType, UniqueName, Text, ImageUrl, CommandName, ConfirmText))
    End Sub
End Class

Public Class GridEditCommandColumn
    Inherits GridColumn

    Public Property ButtonType As GridButtonColumnType
    Public Property EditText As String = "Edit"
    Public Property UpdateText As String = "Update"
    Public Property InsertText As String = "Insert"
    Public Property CancelText As String = "Cancel"
    Public Property EditImageUrl As String = ""
    Public Property UpdateImageUrl As String = ""
    Public Property InsertImageUrl As String = ""
    Public Property CancelImageUrl As String = ""

    Friend Overrides Sub InitializeCell(cell As TableCell, item As GridDataItem)
        MyBase.InitializeCell(cell, item)
        If Not item.IsInEditMode Then
            cell.Controls.Add(CreateButton(ButtonType, "EditButton", EditText, EditImageUrl, "Edit", ""))
        ElseIf item.ItemIndex < 0 Then
            cell.Controls.Add(CreateButton(ButtonType, "PerformInsertButton", InsertText, InsertImageUrl, "PerformInsert", ""))
            cell.Controls.Add(CreateButton(ButtonType, "CancelButton", CancelText, CancelImageUrl, "Cancel", ""))
        Else
            cell.Controls.Add(CreateButton(ButtonType, "UpdateButton", UpdateText, UpdateImageUrl, "Update", ""))
            cell.Controls.Add(CreateButton(ButtonType, "CancelButton", CancelText, CancelImageUrl, "Cancel", ""))
        End If
    End Sub
End Class
#End Region

#Region "Column editors"
Public MustInherit Class GridColumnEditorBase
    Friend MustOverride ReadOnly Property Value As Object
End Class

Public Class GridTextBoxColumnEditor
    Inherits GridColumnEditorBase

    Friend Sub New(textBox As TextBox)
        TextBoxControl = textBox
    End Sub

    Public ReadOnly Property TextBoxControl As TextBox

    Friend Overrides ReadOnly Property Value As Object
        Get
            Return TextBoxControl.Text
        End Get
    End Property
End Class

Public Class GridCheckBoxColumnEditor
    Inherits GridColumnEditorBase

    Friend Sub New(checkBox As CheckBox)
        CheckBoxControl = checkBox
    End Sub

    Public ReadOnly Property CheckBoxControl As CheckBox

    Friend Overrides ReadOnly Property Value As Object
        Get
            Return CheckBoxControl.Checked
        End Get
    End Property
End Class

Public Class GridDropDownListColumnEditor
    Inherits GridColumnEditorBase

    Friend Sub New(dropDown As DropDownList)
        DropDownListControl = dropDown
    End Sub

    Public ReadOnly Property DropDownListControl As DropDownList

    Friend Overrides ReadOnly Property Value As Object
        Get
            Return DropDownListControl.SelectedValue
        End Get
    End Property
End Class
#End Region
