Imports System.Web
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Converters

Public Class json
    ''' <summary>
    ''' Zwracana jest bezpośrednio na wyjście jako odpowiedź na zapytanie Ajax. OBIEKT JAVA SCRIPT, NIE STRING!
    ''' </summary>
    Public Shared Sub ResponseJSonObject(ByVal obj As Object)
        ' Clear discards anything already buffered, so the response body is only the JSON.
        Dim _response = HttpContext.Current.Response

        _response.Clear()
        _response.Charset = "utf-8"
        _response.ContentType = "application/json; charset=utf-8"

        _response.Write(JsonConvert.SerializeObject(obj, Newtonsoft.Json.Formatting.None))
        ' Response.End throws ThreadAbortException, so no code after this call runs, and a
        ' surrounding Try/Catch sees that exception.
        _response.End()
    End Sub

    ''' <summary>
    ''' Zwracana jest bezpośrednio na wyjście jako odpowiedź na zapytanie Ajax. OBIEKT JAVA SCRIPT, NIE STRING! Formatuje datę do odpowiedniego formatu
    ''' </summary>
    Public Shared Sub ResponseJSonObject(ByVal obj As Object, ByVal datetimeFormat As String)
        Dim _response = HttpContext.Current.Response

        _response.Clear()
        _response.Charset = "utf-8"
        _response.ContentType = "application/json; charset=utf-8"

        ' The format applies to every DateTime in obj, so "yyyy-MM-dd" drops the time part
        ' everywhere.
        Dim _datetimeConverter = New IsoDateTimeConverter()
        _datetimeConverter.DateTimeFormat = datetimeFormat

        _response.Write(JsonConvert.SerializeObject(obj, Newtonsoft.Json.Formatting.None, _datetimeConverter))
        _response.End()
    End Sub
End Class
