Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Web
Imports System.Web.Hosting
Imports HelpersBrileVia

''' <summary>
''' The site as it runs the page: an ASP.NET application domain over a site folder (web.config, bin/ with the
''' built assemblies, base_params.xml where the page reads it in the working directory), the DB connection
''' to autoprov_test in application state, and the page class ASP.temp_dev_readbaseparams_aspx processing
''' GET and form POST requests.
''' </summary>
Public Class Site
    Inherits MarshalByRefObject

    Public Shared Function Start() As Site
        Dim dir As String = Path.Combine(Path.GetTempPath(), "app005_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "bin"))
        For Each f In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
            File.Copy(f, Path.Combine(dir, "bin", Path.GetFileName(f)), True)
        Next
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(root, "Autoprov.slnx"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        File.Copy(Path.Combine(root, "site", "web.config"), Path.Combine(dir, "web.config"), True)
        Dim data As String = Path.Combine(dir, "C:\NinjaAutoprovAppData\")
        Directory.CreateDirectory(data)
        File.Copy(Path.Combine(root, "data", "C:\NinjaAutoprovAppData\", "base_params.xml"), Path.Combine(data, "base_params.xml"), True)
        Directory.SetCurrentDirectory(dir)
        Dim site = DirectCast(ApplicationHost.CreateApplicationHost(GetType(Site), "/", dir), Site)
        site.UseTestDatabase(If(Environment.GetEnvironmentVariable("AUTOPROV_DB_HOST"), "127.0.0.1"))
        Return site
    End Function

    Public Sub UseTestDatabase(host As String)
        NewContext(Nothing, TextWriter.Null)
        Dim cs As String = SQL2.BuildConnectionString_MYSQL(host, 3306, "autoprov_test", "autoprov", "autoprov", 15, False, True)
        HttpContext.Current.Application(SQL2.appVars_dbConnections) = New List(Of SQL2.DB_Connection) From {New SQL2.DB_Connection(0, "test", SQL2.dbTypes.MySQL, cs)}
        Dim license As New HelpersAutoprov.XLicense.Lic(False, True, "")
        HelpersAutoprov.Queries.CheckDB.CheckDbTables(license.serverType, license.Licensing.Enabled, license.Licensing.UseInternRequest)
    End Sub

    ''' <summary>Runs one request through the page class; body Nothing is a GET. Returns the HTML or the error.</summary>
    Public Function Request(body As String) As String
        Dim sw As New StringWriter()
        Dim ctx = NewContext(body, sw)
        Try
            ctx.Handler = New ASP.temp_dev_readbaseparams_aspx()
            ctx.Handler.ProcessRequest(ctx)
            ctx.Response.Flush()
        Catch ex As Exception
            Return ex.ToString()
        End Try
        Return sw.ToString()
    End Function

    ''' <summary>The stored params text of the page's scheme.</summary>
    Public Function StoredParams() As String
        NewContext(Nothing, TextWriter.Null)
        Return Queries2.Params.getParams("06b9e12f91ca497daa7f6c241aea60ea", AutoprovConsts.ParamsTypes.BaseParams)
    End Function

    ''' <summary>The page's params row emptied: no stored value or skip.</summary>
    Public Sub ResetParams()
        NewContext(Nothing, TextWriter.Null)
        Queries2.Params.Save("056e9262a2004dacb8516d098fa07380", "06b9e12f91ca497daa7f6c241aea60ea", 1, AutoprovConsts.ParamsTypes.BaseParams, "", "", -1, 0, False)
    End Sub

    Private Function NewContext(body As String, out As TextWriter) As HttpContext
        HttpContext.Current = New HttpContext(New FormRequest("temp_dev/readBaseParams.aspx", body, out))
        Return HttpContext.Current
    End Function

    Private Class FormRequest
        Inherits SimpleWorkerRequest
        Private ReadOnly pPage As String
        Private ReadOnly pBody As Byte()

        Public Sub New(page As String, body As String, out As TextWriter)
            MyBase.New(page, "", out)
            pPage = "/" & page
            If body IsNot Nothing Then pBody = Text.Encoding.UTF8.GetBytes(body)
        End Sub

        Public Overrides Function GetUriPath() As String
            Return pPage
        End Function

        Public Overrides Function GetFilePath() As String
            Return pPage
        End Function

        Public Overrides Function GetPathInfo() As String
            Return ""
        End Function

        Public Overrides Function GetHttpVerbName() As String
            Return If(pBody Is Nothing, "GET", "POST")
        End Function

        Public Overrides Function GetKnownRequestHeader(index As Integer) As String
            If pBody IsNot Nothing AndAlso index = HeaderContentType Then Return "application/x-www-form-urlencoded"
            If pBody IsNot Nothing AndAlso index = HeaderContentLength Then Return pBody.Length.ToString()
            Return MyBase.GetKnownRequestHeader(index)
        End Function

        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return pBody
        End Function

        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function
    End Class

End Class

''' <summary>The form a browser posts from a page's HTML: the enabled fields' names and values, the first value attribute of each.</summary>
Public Class Form

    Public ReadOnly Fields As New List(Of KeyValuePair(Of String, String))

    Public Sub New(html As String)
        For Each m As Match In Regex.Matches(html, "<(input|select|textarea)\b([^>]*)>(.*?)</\1>|<input\b([^>]*)/?>", RegexOptions.Singleline)
            Dim tag As String = If(m.Groups(1).Value > "", m.Groups(1).Value, "input")
            Dim attrs As String = m.Groups(2).Value & m.Groups(4).Value
            Dim name = Attr(attrs, "name")
            If name Is Nothing OrElse Attr(attrs, "disabled") IsNot Nothing Then Continue For
            Dim type = If(Attr(attrs, "type"), "")
            If tag = "select" Then
                Dim opt = Regex.Match(m.Groups(3).Value, "<option selected=""selected"" value=""([^""]*)""")
                If Not opt.Success Then opt = Regex.Match(m.Groups(3).Value, "<option value=""([^""]*)""")
                Fields.Add(New KeyValuePair(Of String, String)(name, HttpUtility.HtmlDecode(opt.Groups(1).Value)))
            ElseIf tag = "textarea" Then
                ' posted with its line breaks as CR LF, less the one that opens it
                Dim text = Regex.Replace(HttpUtility.HtmlDecode(m.Groups(3).Value), "\r\n|\r|\n", vbCrLf)
                Fields.Add(New KeyValuePair(Of String, String)(name, If(text.StartsWith(vbCrLf), text.Substring(2), text)))
            ElseIf type = "submit" Then
                Continue For
            ElseIf type = "radio" AndAlso Attr(attrs, "checked") IsNot Nothing Then
                SetField(name, Attr(attrs, "value")) ' of radios marked checked in one group, the browser keeps the last
            ElseIf type <> "radio" AndAlso (type <> "checkbox" OrElse Attr(attrs, "checked") IsNot Nothing) Then
                Fields.Add(New KeyValuePair(Of String, String)(name, If(Attr(attrs, "value"), "on")))
            End If
        Next
    End Sub

    Private Shared Function Attr(attrs As String, name As String) As String
        Dim m = Regex.Match(attrs, "\s" & name & "=""([^""]*)""")
        Return If(m.Success, HttpUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function

    ''' <summary>Sets a field (a text, a chosen radio, a drop-down); Nothing leaves it out, as an unchecked box.</summary>
    Public Sub SetField(name As String, value As String)
        Fields.RemoveAll(Function(f) f.Key = name)
        If value IsNot Nothing Then Fields.Add(New KeyValuePair(Of String, String)(name, value))
    End Sub

    ''' <summary>The body the save button posts.</summary>
    Public Function Save() As String
        Return String.Join("&", Fields.Select(Function(f) HttpUtility.UrlEncode(f.Key) & "=" & HttpUtility.UrlEncode(f.Value))) & "&btn_save=s+a+v+e"
    End Function

End Class
