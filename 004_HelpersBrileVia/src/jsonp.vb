' Sends an object as a JSONP response: the indented JSON is wrapped in a call to the function the
' caller names, sent as text/javascript, and the response is ended.
Imports System.Text.RegularExpressions
Imports System.Web
Imports Newtonsoft.Json

Public Class jsonp
    Public Shared Sub ResponseJSonpObject(ByVal obj As Object, ByVal callbackFunctionName As String)
        ' Only a JavaScript identifier or a dot-separated chain of them passes, e.g. "cb" or
        ' "app.handlers.done". "alert(1)" or Nothing throws ArgumentException before anything is
        ' written.
        If callbackFunctionName Is Nothing OrElse Not Regex.IsMatch(callbackFunctionName, "^[A-Za-z_$][0-9A-Za-z_$]*(\.[A-Za-z_$][0-9A-Za-z_$]*)*$") Then
            Throw New ArgumentException("Invalid callback function name.", "callbackFunctionName")
        End If
        Dim _data As String = String.Format("{0}({1})", callbackFunctionName, JsonConvert.SerializeObject(obj, Newtonsoft.Json.Formatting.Indented))
        Dim _response = HttpContext.Current.Response

        _response.Clear()
        _response.Charset = "utf-8"
        _response.ContentType = "text/javascript"
        _response.Write(_data)
        ' Response.End stops the page, so nothing else follows the script in the output.
        _response.End()
    End Sub
End Class
