' Emits a page-ready script that calls the ak_InputFilter jQuery plugin on one input and passes
' the CharType as its number, e.g. $('#txtMail').ak_InputFilter(22) for Email; the doubled braces
' in the format string produce literal braces.
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.VirtualPathUtility

Public Class JQueryAK
    Public Enum CharType As Integer
        Numeric = 0
        [Double] = 1
        AlphaNumeric = 11
        AlphaNumericAndSpecialChars = 13
        Credentials = 21
        Email = 22
        PhoneNumber = 31
    End Enum

    Public Shared Sub InputFilter(ByVal InputClientID As String, ByVal CharType As CharType)
        Dim _sb As New StringBuilder
        _sb.AppendFormat("$(function(){{ $('#{0}').ak_InputFilter({1}); }});", InputClientID, CInt(CharType))
        Scripts.RegisterClientScriptBlock(_sb.ToString, "")
    End Sub
End Class
