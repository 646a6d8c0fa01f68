''' <summary>
''' The master page of the editor pages (~/editor/builder/mp_editor.master): the form, the window, AJAX and
''' loading-panel controls and the hidden field the pages find in it, and the client dialogs
''' (akDialogShow, akLoadingShow) the pages' messages use.
''' </summary>
Public Class editor_builder_mp_editor
    Inherits System.Web.UI.MasterPage

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        HelpersBrileVia.Notification.DialogBox.InitDialogBox()
        HelpersBrileVia.Notification.LoadingBox.InitLoadingBox()
    End Sub

End Class
