' Helpers for ASP.NET Web Forms pages: reading a posted checkbox, selecting list items by value,
' styling buttons and text boxes, pointing required-field validators at an error icon, and
' building menus from flat lists of items. The icon folder and file name are Shared fields, so a
' value set through the write-only properties holds for every page in the application. It must be
' set before InitValidator runs to be used. The two-level menu also registers a jQuery script that
' shows the hovered link's title in a separate info element.
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Public Class Controls

    Public Shared Function GetCheckBoxValue(ByVal cBox As CheckBox) As Integer
        ' Reads the raw posted form field under UniqueID rather than the Checked property. A
        ' checked box without a value attribute posts "on" and an unchecked one posts nothing, so
        ' a missing or different value gives 0.
        Return IIf(HttpContext.Current.Request(cBox.UniqueID) = "on", 1, 0)
    End Function

    ''' <summary>
    ''' Selects the first item whose Value equals the string. When none matches, the index stays -1
    ''' and the existing selection is kept, not cleared.
    ''' </summary>
    Public Shared Sub SetSelectedItem(ByRef dropDownControl As DropDownList, ByVal value As String)
        Dim selectedIndex As Integer = -1
        For i As Integer = 0 To dropDownControl.Items.Count - 1
            If dropDownControl.Items(i).Value = value Then
                selectedIndex = i
                Exit For
            End If
        Next
        If selectedIndex > -1 Then dropDownControl.SelectedIndex = selectedIndex
    End Sub

    ''' <summary>
    ''' Same search for a RadioButtonList, with the same keep-on-no-match rule.
    ''' </summary>
    Public Shared Sub SetSelectedItem(ByRef dropDownControl As RadioButtonList, ByVal value As String)
        Dim selectedIndex As Integer = -1
        For i As Integer = 0 To dropDownControl.Items.Count - 1
            If dropDownControl.Items(i).Value = value Then
                selectedIndex = i
                Exit For
            End If
        Next
        If selectedIndex > -1 Then dropDownControl.SelectedIndex = selectedIndex
    End Sub

    Public Class Button
        Public Shared Sub InitButton(ByVal ctrl As System.Web.UI.WebControls.Button, ByVal cssClass As String)
            ctrl.CssClass = cssClass
        End Sub
    End Class


    Public Class TextBox
        Public Shared Sub InitTextBox(ByVal ctrl As System.Web.UI.WebControls.TextBox, ByVal textMode As System.Web.UI.WebControls.TextBoxMode, ByVal columns As Integer, ByVal maxLength As Integer, ByVal cssClass As String)
            ctrl.Columns = columns
            ctrl.TextMode = textMode
            ctrl.MaxLength = maxLength
            ctrl.CssClass = cssClass
        End Sub
    End Class

    Public Class RequiredFieldValidator
        ''' <summary>
        ''' InitValidator appends the image name to this folder without a separator, so any
        ''' replacement folder has to end with a slash.
        ''' </summary>
        Private Shared _imagesFolder As String = "../../images/"
        Private Shared _imageName As String = "ico16_false.png"

        Public Shared WriteOnly Property ImagesFolder()
            Set(value)
                _imagesFolder = value
            End Set
        End Property

        Public Shared WriteOnly Property ImageName()
            Set(value)
                _imageName = value
            End Set
        End Property

        Public Shared Sub InitValidator(validator As System.Web.UI.WebControls.RequiredFieldValidator, controlToValidate As System.Web.UI.Control)
            validator.ControlToValidate = controlToValidate.ID
            ' ControlToValidate takes the target's ID, so the validator resolves it within its own
            ' naming container. The Text becomes whatever HTML.ImageTag returns for the joined
            ' path, with the other three arguments empty.
            validator.Text = HTML.ImageTag(_imagesFolder & _imageName, "", "", "")
        End Sub
    End Class

    Public Class Menu
        ''' <summary>
        ''' Parent refers by reference to a top-level item, and Nothing marks a top-level entry. The
        ''' constructor without a class leaves CssClass as Nothing.
        ''' </summary>
        Public Class MenuItem
            Public Parent As MenuItem
            Public Label As String
            Public IconURL As String
            Public NavigationUrl As String
            Public CssClass As String
            Public Sub New(_parent As MenuItem, _label As String, _iconURL As String, _navigationUrl As String, _cssClass As String)
                Parent = _parent
                Label = _label
                IconURL = _iconURL
                NavigationUrl = _navigationUrl
                CssClass = _cssClass
            End Sub
            Public Sub New(_parent As MenuItem, _label As String, _iconURL As String, _navigationUrl As String)
                Parent = _parent
                Label = _label
                IconURL = _iconURL
                NavigationUrl = _navigationUrl
            End Sub
        End Class

        ''' <summary>
        ''' Draws one ul with an li and image link per top-level item in list order, and a nested ul
        ''' for that item's direct children; deeper items never appear. Every link gets the base
        ''' class plus its own, which the hover script relies on: CssClass "home" yields
        ''' "obnorel_menu_li home".
        ''' </summary>
        Public Shared Sub DrawMenu(menuItems As List(Of MenuItem), menuContainer As HtmlGenericControl, infoContainer As HtmlGenericControl)
            Dim baseCssClass As String = "obnorel_menu_li"

            Dim script As New Text.StringBuilder
            ' On document ready, entering any element with the base class copies its title (the
            ' item label) into the info container, and leaving resets it to a non-breaking space.
            ' jQuery must be loaded on the page.
            script.Append(Environment.NewLine & "$(function(){")
            script.AppendFormat(Environment.NewLine & "  var $infoContainer = $('#{0}');", infoContainer.ClientID)
            script.AppendFormat(Environment.NewLine & "  $('.{0}').hover(", baseCssClass)
            script.Append(Environment.NewLine & "            function(){ $infoContainer.html($(this).attr('title')) },")
            script.Append(Environment.NewLine & "            function(){ $infoContainer.html('&nbsp;') }")
            script.Append(Environment.NewLine & "        );")
            script.Append(Environment.NewLine & "});")
            Scripts.RegisterBlockHeader(script.ToString, "js_obnorel_menu")

            Dim container0 As New HtmlGenericControl("ul")
            menuContainer.Controls.Add(container0)

            For Each mItem In From menuI As MenuItem In menuItems Where menuI.Parent Is Nothing
                Dim container1 As New HtmlGenericControl("li")

                container0.Controls.Add(container1)
                Dim link As New HyperLink()
                container1.Controls.Add(link)
                link.Attributes.Add("title", mItem.Label)
                link.ImageUrl = mItem.IconURL
                link.NavigateUrl = mItem.NavigationUrl
                link.CssClass = String.Format("{0} {1}", baseCssClass, mItem.CssClass)

                ' Children are matched with Is, so a sub-item must hold the same MenuItem object
                ' as its parent, not an equal copy.
                Dim subItems = menuItems.FindAll(Function(subItem) subItem.Parent Is mItem)
                If subItems.Count > 0 Then
                    Dim container2 As New HtmlGenericControl("ul")
                    container1.Controls.Add(container2)
                    For Each subItem In subItems
                        Dim container3 As New HtmlGenericControl("li")

                        container2.Controls.Add(container3)
                        Dim link2 As New HyperLink()
                        container3.Controls.Add(link2)
                        link2.Attributes.Add("title", subItem.Label)
                        link2.ImageUrl = subItem.IconURL
                        link2.NavigateUrl = subItem.NavigationUrl
                        link2.CssClass = String.Format("{0} {1}", baseCssClass, subItem.CssClass)
                    Next
                End If
            Next

        End Sub


    End Class

    Public Class MenuV
        Public Class MenuItem
            Public Parent As MenuItem
            Public Label As String
            Public NavigationUrl As String
            Public CssClass As String
            Public Sub New(_parent As MenuItem, _label As String, _navigationUrl As String, _cssClass As String)
                Parent = _parent
                Label = _label
                NavigationUrl = _navigationUrl
                CssClass = _cssClass
            End Sub
            Public Sub New(_parent As MenuItem, _label As String, _navigationUrl As String)
                Parent = _parent
                Label = _label
                NavigationUrl = _navigationUrl
            End Sub
        End Class

        ''' <summary>
        ''' Draws only top-level items as plain text links in list order and ignores children. Links
        ''' get just their own class, so the Menu hover script does not reach them.
        ''' </summary>
        Public Shared Sub DrawMenu(menuItems As List(Of MenuItem), menuContainer As HtmlGenericControl)
            For Each mItem In From menuI As MenuItem In menuItems Where menuI.Parent Is Nothing
                Dim link As New HyperLink()
                menuContainer.Controls.Add(link)
                link.CssClass = mItem.CssClass
                link.Text = mItem.Label
                link.NavigateUrl = mItem.NavigationUrl
            Next
        End Sub
    End Class
End Class
