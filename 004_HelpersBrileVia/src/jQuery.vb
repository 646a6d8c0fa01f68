' Builds the text of a jQuery $.ajax call for a page to emit, asking for JSON with caching off and
' splicing in the caller's URL, data and handler bodies.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Text

Public Class jQuery
    Public Shared Function jQueryAjax(RequestURL As String, Timeout As Int32, DataToSend As String, OnSuccess As String, OnError As String, OnComplete As String) As StringBuilder
        Dim sb As New StringBuilder

        sb.Append("$.ajax({")
        sb.Append(" cache: false,")
        sb.Append(" dataType: 'json',")
        sb.Append(" contentType: 'application/json; charset=utf-8',")
        ' The braces wrap DataToSend, so it should hold object members: id: 5 gives data: {id: 5}.
        sb.AppendFormat(" data: {{{0}}},", DataToSend)
        sb.AppendFormat(" url: '{0}',", RequestURL)
        ' Timeout is in seconds and is multiplied in the script. Zero or less falls back to 10,
        ' which gives timeout: 10*1000.
        sb.AppendFormat(" timeout: {0}*1000,", IIf(Timeout > 0, Timeout, 10))
        sb.AppendFormat(" success: function(data, status){{ {0} }},", OnSuccess)
        sb.AppendFormat(" error: function(xhr, status, e){{ {0} }},", OnError)
        sb.AppendFormat(" complete: function(xhr, status){{ {0} }}", OnComplete)
        sb.Append("});")
        Return sb
    End Function

End Class
