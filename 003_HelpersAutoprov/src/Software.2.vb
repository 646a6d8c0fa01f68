Imports System.Text

Partial Public Class Software

    ''' <summary>
    ''' Appends name=value to the query string of a fetch URL: "?" before the first pair, "&amp;" before
    ''' the others.
    ''' </summary>
    Public Shared Sub BuildFetchUrlQS(ByVal qs As StringBuilder, ByVal name As String, ByVal value As String)
        qs.Append(If(qs.Length = 0, "?", "&")).Append(name).Append("=").Append(value)
    End Sub

End Class
