''' <summary>
''' The master page of the pages that open in a window of another page (~/editor/builder/mp_popup.master): the
''' form, the hidden field hid_update a page sets to "1" when it changed what its opener shows, and the client
''' dialogs (akDialogShow, akLoadingShow) the pages' messages use.
''' </summary>
Public Class editor_builder_mp_popup
    Inherits System.Web.UI.MasterPage

    Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        HelpersBrileVia.Notification.DialogBox.InitDialogBox()
        HelpersBrileVia.Notification.LoadingBox.InitLoadingBox()
    End Sub

End Class
