' Stand-in for the other Telerik.Web.UI controls (Telerik UI for ASP.NET AJAX) the schemes page and its master
' page use: RadWindowManager with its windows (the page's client script opens them), RadAjaxManager and
' RadAjaxLoadingPanel (no AJAX here: every request is a full postback, so they keep their settings and render
' nothing), RadDatePicker (a date input posted under its UniqueID as yyyy-MM-dd) and RadCalendar (a date holder).

<ParseChildren(True), PersistChildren(False)>
Public Class RadWindowManager
    Inherits WebControl
    Implements INamingContainer

    <PersistenceMode(PersistenceMode.InnerProperty)>
    Public ReadOnly Property Windows As New RadWindowCollection

    Protected Overrides Sub OnInit(e As EventArgs)
        For Each window As RadWindow In Windows
            Controls.Add(window)
        Next
        MyBase.OnInit(e)
    End Sub

    Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
        writer.AddStyleAttribute(HtmlTextWriterStyle.Display, "none")
        MyBase.AddAttributesToRender(writer)
    End Sub
End Class

Public Class RadWindowCollection
    Inherits ObjectModel.Collection(Of RadWindow)
End Class

Public Class RadWindow
    Inherits WebControl

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Div)
    End Sub
End Class

Public Class RadAjaxManager
    Inherits Control

    Public ReadOnly Property AjaxSettings As New AjaxSettingsCollection
    Public ReadOnly Property ClientEvents As New AjaxClientEvents
End Class

Public Class AjaxSettingsCollection
    Private ReadOnly _settings As New List(Of Tuple(Of Control, Control, RadAjaxLoadingPanel))

    ''' <summary>Kept only: requests here are full postbacks, which update every control.</summary>
    Public Sub AddAjaxSetting(ajaxifiedControl As Control, updatedControl As Control, loadingPanel As RadAjaxLoadingPanel)
        _settings.Add(Tuple.Create(ajaxifiedControl, updatedControl, loadingPanel))
    End Sub
End Class

Public Class AjaxClientEvents
    Public Property OnRequestStart As String = ""
End Class

Public Class RadAjaxLoadingPanel
    Inherits Control
End Class

Public Class DateInput
    Public Property DateFormat As String = ""
    Public Property DisplayDateFormat As String = ""
End Class

''' <summary>A browser date input: it posts the chosen date under the picker's UniqueID as yyyy-MM-dd ("" for none).</summary>
Public Class RadDatePicker
    Inherits WebControl

    Public Sub New()
        MyBase.New(HtmlTextWriterTag.Input)
    End Sub

    Public Property RegisterWithScriptManager As Boolean
    Public ReadOnly Property DateInput As New DateInput
    Public Property SelectedDate As Date?

    Protected Overrides Sub AddAttributesToRender(writer As HtmlTextWriter)
        writer.AddAttribute(HtmlTextWriterAttribute.Type, "date")
        writer.AddAttribute(HtmlTextWriterAttribute.Name, UniqueID)
        writer.AddAttribute(HtmlTextWriterAttribute.Value, If(SelectedDate.HasValue, SelectedDate.Value.ToString("yyyy-MM-dd"), ""))
        If DateInput.DisplayDateFormat > "" Then writer.AddAttribute(HtmlTextWriterAttribute.Title, DateInput.DisplayDateFormat)
        MyBase.AddAttributesToRender(writer)
    End Sub
End Class

Public Class RadCalendar
    Inherits WebControl

    Public Property SelectedDate As Date
End Class
