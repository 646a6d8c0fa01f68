Imports System.Resources

''' <summary>
''' The pages' texts, kept per language (LCID) in the resources Strings{LCID} of this assembly
''' (Strings1033.resx); a language without its own texts reads the English ones. A text's key is
''' {page}_{id}, or {page}_{control ID} for a control; the grid texts are grid_1 to grid_13.
''' </summary>
Public Class Resources

    Public Shared Function GetResourceManager(language As Integer) As ResourceManager
        Dim baseName As String = "HelpersBrileVia.Strings" & language
        If GetType(Resources).Assembly.GetManifestResourceInfo(baseName & ".resources") Is Nothing Then baseName = "HelpersBrileVia.Strings" & CInt(LanguageCodes.English)
        Return New ResourceManager(baseName, GetType(Resources).Assembly)
    End Function

    ''' <summary>
    ''' The text {page}_{id} ("" when there is none); key gets that key. nonBreaking turns its spaces
    ''' into &amp;nbsp; so that a header or caption stays on one line.
    ''' </summary>
    Public Shared Function GetString(rm As ResourceManager, page As String, ByRef key As String, id As Integer, nonBreaking As Boolean) As String
        key = String.Format("{0}_{1}", page, id)
        Return GetText(rm, key, nonBreaking)
    End Function

    ''' <summary>Sets the control's text (a label's or a button's) to {page}_{control ID}.</summary>
    Public Shared Sub GetControlString(rm As ResourceManager, page As String, ByRef key As String, nonBreaking As Boolean, control As Control)
        key = String.Format("{0}_{1}", page, control.ID)
        Dim text As String = GetText(rm, key, nonBreaking)
        If TypeOf control Is ITextControl Then
            DirectCast(control, ITextControl).Text = text
        ElseIf TypeOf control Is IButtonControl Then
            DirectCast(control, IButtonControl).Text = text
        End If
    End Sub

    ''' <summary>The texts of a grid's commands and messages, each naming keyLabel (what a row is).</summary>
    Public Shared Sub SetGridStrings(rm As ResourceManager, keyLabel As String, ByRef addNew As String, ByRef edit As String, ByRef duplicate As String, ByRef duplicateAlert As String,
                                     ByRef delete As String, ByRef deleteAlert As String, ByRef restore As String, ByRef remove As String, ByRef removeAlert As String,
                                     ByRef setActivated As String, ByRef setDeactivated As String, ByRef dataSaved As String, ByRef noRecords As String)
        Dim texts(12) As String
        For i As Integer = 0 To 12
            texts(i) = String.Format(GetText(rm, "grid_" & (i + 1), False), keyLabel)
        Next
        addNew = texts(0) : edit = texts(1) : duplicate = texts(2) : duplicateAlert = texts(3)
        delete = texts(4) : deleteAlert = texts(5) : restore = texts(6) : remove = texts(7) : removeAlert = texts(8)
        setActivated = texts(9) : setDeactivated = texts(10) : dataSaved = texts(11) : noRecords = texts(12)
    End Sub

    Private Shared Function GetText(rm As ResourceManager, key As String, nonBreaking As Boolean) As String
        Dim text As String = If(rm.GetString(key), "")
        If nonBreaking Then text = text.Replace(" ", "&nbsp;")
        Return text
    End Function

End Class
