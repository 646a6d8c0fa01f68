Imports System.Collections.Specialized
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Web
Imports System.Web.Hosting
Imports HelpersBrileVia

''' <summary>
''' The site as it runs the schemes page: an ASP.NET application domain over a site folder (the repository's
''' web.config and markup, bin/ with the built assemblies), the DB connection to autoprov_test and the
''' licence in application state, and requests going through ASP.NET's whole pipeline (sessions, the
''' sign-in, the page compiled from its markup).
''' </summary>
Partial Public Class Site
    Inherits MarshalByRefObject

    Private Shared _current As Site

    Public Shared ReadOnly Property Current As Site
        Get
            If _current Is Nothing Then _current = Start()
            Return _current
        End Get
    End Property

    Private Shared Function Start() As Site
        Dim dir As String = Path.Combine(Path.GetTempPath(), "app006_" & Guid.NewGuid.ToString("N"))
        AddHandler AppDomain.CurrentDomain.DomainUnload, Sub() Directory.Delete(dir, True)
        Directory.CreateDirectory(Path.Combine(dir, "bin"))
        For Each f In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory, "*.dll")
            File.Copy(f, Path.Combine(dir, "bin", Path.GetFileName(f)), True)
        Next
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(root, "Autoprov.slnx"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        ' the site's own web.config, and a handler through which a test gives the signed-in agent another type
        Dim config As String = File.ReadAllText(Path.Combine(root, "site", "web.config"))
        config = config.Replace("</httpHandlers>", "<add verb=""*"" path=""agent_type.axd"" type=""App006.Tests.AgentTypeHandler, App006.Tests"" /></httpHandlers>")
        File.WriteAllText(Path.Combine(dir, "web.config"), config)
        For Each f In Directory.GetFiles(Path.Combine(root, "site", "editor"), "*", SearchOption.AllDirectories)
            Dim target As String = Path.Combine(dir, f.Substring(Path.Combine(root, "site").Length + 1))
            Directory.CreateDirectory(Path.GetDirectoryName(target))
            File.Copy(f, target, True)
        Next
        Directory.SetCurrentDirectory(dir)
        Dim site = DirectCast(ApplicationHost.CreateApplicationHost(GetType(Site), "/", dir), Site)
        ' the first request starts the application (and its state); what the site's start sets comes after
        site.Send("editor/builder/error.aspx", "", Nothing, "")
        site.UseTestDatabase(If(Environment.GetEnvironmentVariable("AUTOPROV_DB_HOST"), "127.0.0.1"))
        Return site
    End Function

    Public Overrides Function InitializeLifetimeService() As Object
        Return Nothing
    End Function

    Public Sub UseTestDatabase(host As String)
        NewContext()
        Dim cs As String = SQL2.BuildConnectionString_MYSQL(host, 3306, "autoprov_test", "autoprov", "autoprov", 15, False, True)
        HttpContext.Current.Application(SQL2.appVars_dbConnections) = New List(Of SQL2.DB_Connection) From {New SQL2.DB_Connection(0, "test", SQL2.dbTypes.MySQL, cs)}
        HelpersAutoprov.Queries.CheckDB.CheckDbTables(HelpersAutoprov.XLicense.Enums.ServerType.Fallback, False, False)
        HttpContext.Current.Application("Application_NinjaToolsHelper") = New NinjaTools.NinjaComTools
        UseLicence(Nothing)
    End Sub

    ''' <summary>
    ''' Nothing: the licence the site runs with (unlicensed). Else a licence the test makes: branding with two
    ''' brands, poll timer and its reload, polling switch, echos, ACS, a hosted server, a customer, and the
    ''' autoprov URL given (a listener of the test on this machine).
    ''' </summary>
    Public Sub UseLicence(autoprovURL As String)
        NewContext()
        Dim lic As New HelpersAutoprov.XLicense.Lic(False, True, "")
        If autoprovURL IsNot Nothing Then
            lic.autoprovURL = autoprovURL
            lic.customerGUID = "c006c006c006c006c006c006c006c006"
            lic.saltKey = "salt006"
            lic.serverType = HelpersAutoprov.XLicense.Enums.ServerType.hosted
            lic.enableBranding = True
            lic.Brands.Add(New HelpersAutoprov.XLicense.LicBrand With {.BrandID = 1, .BrandName = "ninja", .Enabled = True})
            lic.Brands.Add(New HelpersAutoprov.XLicense.LicBrand With {.BrandID = 2, .BrandName = "juggler", .Enabled = True})
            lic.activatePollTimer = True
            lic.allowDisablePolling = True
            lic.enableXWCGEchos = True
            lic.pollTimer = 60
            lic.Modules.Add(HelpersAutoprov.XLicense.Enums.Modules.ACS_Provisioning)
        End If
        HttpContext.Current.Application("Application_License") = lic
    End Sub

    Public Function Query(sql As String) As DataTable
        NewContext()
        Return SQL2.GetDataTable(sql)
    End Function

    Public Sub Execute(sql As String)
        NewContext()
        SQL2.ExecuteCommand(sql)
    End Sub

    Public Sub SaveRow(table As String, fields As Dictionary(Of String, Object))
        NewContext()
        Dim list As New ArrayList
        For Each f In fields
            list.Add(New SQL2.FieldValue(f.Key, f.Value))
        Next
        SQL2.SaveRow(table, list, "GUID", fields("GUID"), True)
    End Sub

    ''' <summary>A scheme (active, no brand, no date) as the page saves one; its GUID.</summary>
    Public Function AddScheme(description As String, phoneId As String) As String
        NewContext()
        Dim guid As String = Common.NewGUID(32)
        Queries2.Schemes.Save(guid, description, 1, 0, phoneId, 0, 0, 0, AutoprovConsts.Polls.none, 0, "", 0, "", 0, New Date(1899, 12, 31), 0, 0, 0, 0, 0, 0, True)
        Return guid
    End Function

    ''' <summary>A group with one account in the scheme.</summary>
    Public Sub AddGroupAndAccount(schemeGUID As String)
        NewContext()
        Dim group As String = Common.NewGUID(32)
        Queries2.Groups.Save(group, schemeGUID, 1, "group", 0, AutoprovConsts.Polls.none, "", 0, True)
        Queries2.Accounts.Save(Common.NewGUID(32), schemeGUID, group, 1, "account", AutoprovConsts.Polls.none, "user", "pwd", "", "", True, 0, True)
    End Sub

    ''' <summary>The scheme GUIDs in the site's cached poll data (Application_PollData) or profiles (Application_Profiles); none when nothing is cached.</summary>
    Public Function CachedSchemes(varName As String) As String()
        NewContext()
        Dim value As Object = HttpContext.Current.Application(varName)
        If value Is Nothing Then Return {}
        If TypeOf value Is DataSet Then Return CType(value, DataSet).Tables("PollSchemes").Rows.Cast(Of DataRow).Select(Function(r) CStr(r("GUID"))).ToArray
        Return CType(value, List(Of AutoprovLibs.v2.Structures.AutoprovProfile)).Select(Function(p) p.Scheme.GUID).ToArray
    End Function

    ''' <summary>One request through ASP.NET (body Nothing: a GET).</summary>
    Public Function Send(path As String, query As String, body As Byte(), cookie As String) As Response
        Dim worker As New Worker(path, query, body, cookie)
        HttpRuntime.ProcessRequest(worker)
        worker.Done.WaitOne(60000)
        Return worker.Response
    End Function

    Private Shared Sub NewContext()
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("", "", TextWriter.Null))
    End Sub

    Private Class Worker
        Inherits SimpleWorkerRequest

        Public ReadOnly Done As New ManualResetEvent(False)
        Public ReadOnly Response As New Response
        Private ReadOnly _path As String
        Private ReadOnly _body As Byte()
        Private ReadOnly _cookie As String
        Private ReadOnly _out As New MemoryStream

        Public Sub New(path As String, query As String, body As Byte(), cookie As String)
            MyBase.New(path.TrimStart("/"c), query, TextWriter.Null)
            _path = "/" & path.TrimStart("/"c)
            _cookie = cookie
            _body = body
        End Sub

        Public Overrides Function GetUriPath() As String
            Return _path
        End Function

        Public Overrides Function GetFilePath() As String
            Return _path
        End Function

        Public Overrides Function GetPathInfo() As String
            Return ""
        End Function

        Public Overrides Function GetHttpVerbName() As String
            Return If(_body Is Nothing, "GET", "POST")
        End Function

        Public Overrides Function GetKnownRequestHeader(index As Integer) As String
            If index = HeaderCookie Then Return _cookie
            If _body IsNot Nothing AndAlso index = HeaderContentType Then Return "application/x-www-form-urlencoded"
            If _body IsNot Nothing AndAlso index = HeaderContentLength Then Return _body.Length.ToString()
            Return MyBase.GetKnownRequestHeader(index)
        End Function

        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return _body
        End Function

        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function

        Public Overrides Sub SendStatus(statusCode As Integer, statusDescription As String)
            Response.Status = statusCode
        End Sub

        Public Overrides Sub SendKnownResponseHeader(index As Integer, value As String)
            SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value)
        End Sub

        Public Overrides Sub SendUnknownResponseHeader(name As String, value As String)
            Response.Headers(name) = value
        End Sub

        Public Overrides Sub SendResponseFromMemory(data As Byte(), length As Integer)
            _out.Write(data, 0, length)
        End Sub

        Public Overrides Sub EndOfRequest()
            Response.Body = _out.ToArray
            Done.Set()
        End Sub
    End Class

End Class

<Serializable>
Public Class Response
    Public Status As Integer = 200
    Public Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public Body As Byte() = {}

    Public ReadOnly Property Html As String
        Get
            Return Text.Encoding.UTF8.GetString(Body)
        End Get
    End Property
End Class

''' <summary>Sets the signed-in agent's type (query type): the agents table has no type, the pages do.</summary>
Public Class AgentTypeHandler
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim vars As SessionVars = DirectCast(context.Session("SessionVariables"), SessionVars)
        vars.agent.AgentType = CType(CInt(context.Request("type")), Enums.AgentType)
        context.Session("SessionVariables") = vars
    End Sub

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property
End Class

''' <summary>A browser on the site: its session cookie, the last page and the form it posts back.</summary>
Public Class Browser
    Private _cookie As String = ""
    Public Html As String = ""
    Private _path As String = ""
    Private _query As String = ""
    Private ReadOnly _fields As New List(Of KeyValuePair(Of String, String))

    Public Function [Get](path As String, Optional query As String = "") As Response
        _path = path
        _query = query
        Return Keep(Site.Current.Send(path, query, Nothing, _cookie))
    End Function

    ''' <summary>A browser signed in as a new agent (no super admin) of that GUID and login, with the rights given (e.g. "1;2").</summary>
    Public Shared Function SignInAgent(guid As String, login As String, rights As String) As Browser
        Site.Current.Execute("DELETE FROM ninja_agents WHERE LoginName='" & login & "'")
        Site.Current.SaveRow("ninja_agents", New Dictionary(Of String, Object) From {{"GUID", guid}, {"Active", 1}, {"IsSuperAdmin", 0}, {"Rights", rights}, {"Schemes", ""},
                                                                                 {"LoginName", login}, {"LoginPsw", "pw"}, {"Firstname", login}, {"Lastname", "Six"}, {"Email", ""}, {"Deleted", 0}})
        Dim b As New Browser
        b.SignIn(login, "pw")
        Return b
    End Function

    ''' <summary>Signs in through ~/signin.aspx.</summary>
    Public Function SignIn(login As String, password As String) As Response
        [Get]("signin.aspx")
        SetField("tbox_login", login)
        SetField("tbox_password", password)
        Return Post("btn_signIn", "Sign in")
    End Function

    ''' <summary>Posts the form back with the field name=value added (a submit button, or name.x for an image button).</summary>
    Public Function Post(name As String, value As String) As Response
        _fields.RemoveAll(Function(f) f.Key = name)
        _fields.Add(New KeyValuePair(Of String, String)(name, value))
        Dim body = String.Join("&", _fields.Select(Function(f) HttpUtility.UrlEncode(f.Key) & "=" & HttpUtility.UrlEncode(f.Value)))
        Return Keep(Site.Current.Send(_path, _query, Text.Encoding.UTF8.GetBytes(body), _cookie))
    End Function

    ''' <summary>Clicks the image button whose name ends with suffix.</summary>
    Public Function Click(suffix As String) As Response
        _fields.Add(New KeyValuePair(Of String, String)(Name(suffix) & ".y", "1"))
        Return Post(Name(suffix) & ".x", "1")
    End Function

    ''' <summary>Clicks the link button (__doPostBack) whose name ends with suffix.</summary>
    Public Function ClickLink(suffix As String) As Response
        Dim m = Regex.Match(Html, "__doPostBack\(&#39;([^&]*" & Regex.Escape(suffix) & ")&#39;")
        If Not m.Success Then m = Regex.Match(Html, "__doPostBack\('([^']*" & Regex.Escape(suffix) & ")'")
        SetField("__EVENTTARGET", m.Groups(1).Value)
        Return Post("__EVENTARGUMENT", "")
    End Function

    ''' <summary>The full name of the form field whose name ends with suffix.</summary>
    Public Function Name(suffix As String) As String
        Dim m = Regex.Match(Html, "name=""([^""]*" & Regex.Escape(suffix) & ")""")
        Assert.True(m.Success, "no field " & suffix)
        Return m.Groups(1).Value
    End Function

    ''' <summary>Sets the form field whose name ends with suffix (Nothing: leaves it out, as an unchecked box).</summary>
    Public Sub SetField(suffix As String, value As String)
        Dim full As String = Name(suffix)
        _fields.RemoveAll(Function(f) f.Key = full)
        If value IsNot Nothing Then _fields.Add(New KeyValuePair(Of String, String)(full, value))
    End Sub

    ''' <summary>The item ID (Item3, Insert) of the grid row that shows the text.</summary>
    Public Function ItemOf(text As String) As String
        For Each row As Match In Regex.Matches(Html, "<tr id=""[^""]*_(Item\d+|Insert)""[^>]*>(.*?)</tr>", RegexOptions.Singleline)
            If row.Groups(2).Value.Contains(text) Then Return row.Groups(1).Value
        Next
        Return Nothing
    End Function

    Private Function Keep(r As Response) As Response
        Dim setCookie As String = Nothing
        If r.Headers.TryGetValue("Set-Cookie", setCookie) Then _cookie = setCookie.Split(";"c)(0)
        If r.Headers.ContainsKey("Content-Disposition") Then Return r
        Html = r.Html
        _fields.Clear()
        For Each m As Match In Regex.Matches(Html, "<(select)\b([^>]*)>(.*?)</select>|<input\b([^>]*)/?>", RegexOptions.Singleline)
            Dim attrs As String = m.Groups(2).Value & m.Groups(4).Value
            Dim n = Attr(attrs, "name")
            If n Is Nothing OrElse Attr(attrs, "disabled") IsNot Nothing Then Continue For
            Dim type = If(Attr(attrs, "type"), "")
            If m.Groups(1).Value = "select" Then
                Dim opt = Regex.Match(m.Groups(3).Value, "<option selected=""selected"" value=""([^""]*)""")
                If Not opt.Success Then opt = Regex.Match(m.Groups(3).Value, "<option value=""([^""]*)""")
                If opt.Success Then _fields.Add(New KeyValuePair(Of String, String)(n, HttpUtility.HtmlDecode(opt.Groups(1).Value)))
            ElseIf type = "submit" OrElse type = "image" Then
                Continue For
            ElseIf type <> "checkbox" AndAlso type <> "radio" Then
                _fields.Add(New KeyValuePair(Of String, String)(n, If(Attr(attrs, "value"), "")))
            ElseIf Attr(attrs, "checked") IsNot Nothing Then
                _fields.Add(New KeyValuePair(Of String, String)(n, If(Attr(attrs, "value"), "on")))
            End If
        Next
        Return r
    End Function

    Private Shared Function Attr(attrs As String, name As String) As String
        Dim m = Regex.Match(attrs, "\s" & name & "=""([^""]*)""")
        Return If(m.Success, HttpUtility.HtmlDecode(m.Groups(1).Value), Nothing)
    End Function
End Class
