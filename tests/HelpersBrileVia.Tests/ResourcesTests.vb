Imports System.Web.UI.WebControls
Imports HelpersBrileVia

Public Class ResourcesTests

    <Fact>
    Public Sub PageTexts_ForEnglish_AndTheGermanLcidThePagesPass()
        Dim rm As System.Resources.ResourceManager = HelpersBrileVia.Resources.GetResourceManager(1031)
        ' Starts empty; GetString writes the resolved key back into it, which is what the
        ' assertion on the next-but-one line checks.
        Dim key As String = ""

        ' Asking with LCID 1031 is expected to give the English text, words joined by &nbsp;, and
        ' to set key to the resource name with the suffix _1.
        Assert.Equal("Use&nbsp;this&nbsp;value", HelpersBrileVia.Resources.GetString(rm, "editor_builder_phone_params_paramsEditorGroup", key, 1, True))
        Assert.Equal("editor_builder_phone_params_paramsEditorGroup_1", key)
        Assert.Equal("Export this scheme to a file?", HelpersBrileVia.Resources.GetString(HelpersBrileVia.Resources.GetResourceManager(1033), "editor_builder_phone_params_schemes", key, 32, False))

        Dim link As New LinkButton With {.ID = "lnk_GenerateGPO"}
        ' GetControlString returns nothing here; it writes the resolved text into the given
        ' control's Text.
        HelpersBrileVia.Resources.GetControlString(rm, "editor_builder_phone_params_brandSetup", key, True, link)
        Assert.Equal("Generate<br>GPO&nbsp;zip", link.Text)

        ' Bounds 0 to 12 give the 13 slots that SetGridStrings fills by reference, one per
        ' argument after the name.
        Dim t(12) As String
        HelpersBrileVia.Resources.SetGridStrings(rm, "scheme", t(0), t(1), t(2), t(3), t(4), t(5), t(6), t(7), t(8), t(9), t(10), t(11), t(12))
        Assert.Equal("Add new scheme", t(0))
        Assert.Equal("Delete this scheme?", t(5))
    End Sub

End Class
