Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Threading
Imports System.Web
Imports System.Web.Hosting
Imports HelpersBrileVia

''' <summary>
''' The site as it runs the setup builder page: an ASP.NET application domain over a site folder of its own
''' (web.config, the master page, bin/, the installer compiler and signing stand-ins under tools/, a setup
''' template and the APR template where the code reads them in the working directory), autoprov_test in
''' application state and a licence the test builds. Requests go through the ASP.NET pipeline (URL mapping,
''' session, page); a sign-in handler of the test puts a signed-in agent's SessionVars into the session.
''' </summary>
Public Class BrandSetupSite
    Inherits MarshalByRefObject

    Public Const Page As String = "editor/phone_params/brandSetup.aspx"
    Public Const Templates As String = "C:\NinjaAutoprovAppData\Templates\"

    Public Shared Function Start() As BrandSetupSite
        Dim dir As String = Path.Combine(Path.GetTempPath(), "app006_site")
        If Directory.Exists(dir) Then Directory.Delete(dir, True)
        Dim root As String = AppDomain.CurrentDomain.BaseDirectory
        While Not File.Exists(Path.Combine(root, "Autoprov.slnx"))
            root = Path.GetDirectoryName(root.TrimEnd("/"c))
        End While
        For Each d In {"bin", "tools", "editor/builder", Templates}
            Directory.CreateDirectory(Path.Combine(dir, d))
        Next
        For Each f In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            If f.EndsWith(".dll") Then File.Copy(f, Path.Combine(dir, "bin", Path.GetFileName(f)))
            If f.EndsWith(".exe") Then File.Copy(f, Path.Combine(dir, "tools", Path.GetFileName(f)))
        Next
        File.Copy(Path.Combine(root, "site/editor/builder/mp_popup.master"), Path.Combine(dir, "editor/builder/mp_popup.master"))
        File.WriteAllText(Path.Combine(dir, "web.config"), File.ReadAllText(Path.Combine(root, "site/web.config")).Replace("<httpHandlers>",
            "<httpHandlers><add verb=""*"" path=""testsignin.aspx"" type=""App006.Tests.SignInHandler, App006.Tests"" />"))
        Directory.SetCurrentDirectory(dir)
        MakeTemplate("Autoprov_Setup_653.exe", "6.5.3", "6.5.3.1")
        MakeTemplate("Autoprov_Setup_660.exe", "6.6.0", "6.6.0.2")
        File.WriteAllText("c:\xwcg\xwcg_template.apr", "[APR]" & vbCrLf)
        Dim site = DirectCast(ApplicationHost.CreateApplicationHost(GetType(BrandSetupSite), "/", dir), BrandSetupSite)
        ' the application (and its state) starts with its first request
        site.Request("testsignin.aspx", Nothing, Nothing)
        site.UseTestDatabase(If(Environment.GetEnvironmentVariable("AUTOPROV_DB_HOST"), "127.0.0.1"))
        Return site
    End Function

    ''' <summary>A setup template in the templates folder, made by the installer compiler's stand-in.</summary>
    Public Shared Sub MakeTemplate(name As String, version As String, build As String)
        Dim p = Process.Start(New ProcessStartInfo(Path.GetFullPath("tools/SetupCompiler.exe"), String.Format("/template ""{0}"" {1} {2}", Path.GetFullPath(Path.Combine(Templates, name)), version, build)) With {.UseShellExecute = False})
        p.WaitForExit()
    End Sub

    Private Sub UseTestDatabase(host As String)
        NewContext()
        Dim cs As String = SQL2.BuildConnectionString_MYSQL(host, 3306, "autoprov_test", "autoprov", "autoprov", 15, False, True)
        HttpContext.Current.Application(SQL2.appVars_dbConnections) = New List(Of SQL2.DB_Connection) From {New SQL2.DB_Connection(0, "test", SQL2.dbTypes.MySQL, cs)}
        HelpersAutoprov.Queries.CheckDB.CheckDbTables(HelpersAutoprov.XLicense.Enums.ServerType.Fallback, False, False)
        HelpersAutoprov.Queries.CheckDB.CheckDefaultConfig()
    End Sub

    ''' <summary>The licence the page reads: one brand (ID 1, "Autoprov"), branding on, the autoprov URL given.</summary>
    Public Sub SetLicence(autoprovURL As String)
        NewContext()
        Dim lic As New HelpersAutoprov.XLicense.Lic(False, True, "")
        lic.enableBranding = True
        lic.autoprovURL = autoprovURL
        lic.saltKey = "salt"
        lic.Brands.Add(New HelpersAutoprov.XLicense.LicBrand With {.BrandID = 1, .BrandName = "Autoprov", .Enabled = True})
        HttpContext.Current.Application("Application_License") = lic
    End Sub

    ''' <summary>A scheme of brand 1 with its firmware params (type 9) and one brand file; its builds removed.</summary>
    Public Sub SaveScheme(schemeGUID As String, isBrand As Boolean, firmwareParams As String)
        NewContext()
        Queries2.Schemes.Save(schemeGUID, "brand setup test", 1, If(isBrand, 1, 0), "", 0, 0, 0, AutoprovConsts.Polls.none, 1, "", 0, "", 0, Date.Today, 0, 0, 0, 0, AutoprovConsts.fetchUrlSequence.PrimaryFirst, 0, True)
        Queries2.Params.Save(schemeGUID.Substring(0, 31) & "f", schemeGUID, 1, AutoprovConsts.ParamsTypes.Firmware, "", firmwareParams, 0, 0, True)
        SQL2.SaveRow("ninja_files", New ArrayList From {New SQL2.FieldValue("GUID", schemeGUID.Substring(0, 31) & "a"), New SQL2.FieldValue("SchemeGUID", schemeGUID),
                     New SQL2.FieldValue("FileName", "logo.png"), New SQL2.FieldValue("FileSize", 3), New SQL2.FieldValue("FileBytes", New Byte() {1, 2, 3})}, "GUID", schemeGUID.Substring(0, 31) & "a", False)
        If Directory.Exists("C:/NinjaAutoprovAppData/Setups/" & schemeGUID) Then Directory.Delete("C:/NinjaAutoprovAppData/Setups/" & schemeGUID, True)
    End Sub

    Private Shared Sub NewContext()
        HttpContext.Current = New HttpContext(New SimpleWorkerRequest("", "", TextWriter.Null))
    End Sub

    ''' <summary>Runs one request through the pipeline: a GET, or with fields a form POST; cookie is the session cookie.</summary>
    Public Function Request(pageAndQuery As String, fields As String, cookie As String) As Response
        Dim parts = pageAndQuery.Split("?"c)
        Dim wr As New TestRequest(parts(0), If(parts.Length > 1, parts(1), ""), fields, cookie)
        HttpRuntime.ProcessRequest(wr)
        wr.Done.WaitOne(60000)
        Return wr.Result
    End Function

    Private Class TestRequest
        Inherits SimpleWorkerRequest
        Private ReadOnly pPage As String, pBody As Byte(), pCookie As String
        Private ReadOnly pOut As New MemoryStream
        Public ReadOnly Done As New ManualResetEvent(False)
        Public ReadOnly Result As New Response

        Public Sub New(page As String, query As String, body As String, cookie As String)
            MyBase.New(page, query, TextWriter.Null)
            pPage = "/" & page
            pCookie = cookie
            If body IsNot Nothing Then pBody = Text.Encoding.UTF8.GetBytes(body)
        End Sub

        Public Overrides Function GetUriPath() As String
            Return pPage
        End Function
        Public Overrides Function GetFilePath() As String
            Return pPage
        End Function
        Public Overrides Function GetFilePathTranslated() As String
            Return Path.Combine(GetAppPathTranslated(), pPage.Substring(1))
        End Function
        Public Overrides Function GetPathInfo() As String
            Return ""
        End Function
        Public Overrides Function GetHttpVerbName() As String
            Return If(pBody Is Nothing, "GET", "POST")
        End Function
        Public Overrides Function GetKnownRequestHeader(index As Integer) As String
            If index = HeaderCookie Then Return pCookie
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
        Public Overrides Sub SendStatus(statusCode As Integer, statusDescription As String)
            Result.Status = statusCode
        End Sub
        Public Overrides Sub SendKnownResponseHeader(index As Integer, value As String)
            Result.Headers(GetKnownResponseHeaderName(index)) = value
        End Sub
        Public Overrides Sub SendUnknownResponseHeader(name As String, value As String)
            Result.Headers(name) = value
        End Sub
        Public Overrides Sub SendResponseFromMemory(data As Byte(), length As Integer)
            pOut.Write(data, 0, length)
        End Sub
        Public Overrides Sub EndOfRequest()
            Result.Body = pOut.ToArray
            Done.Set()
        End Sub
    End Class

End Class

<Serializable>
Public Class Response
    Public Status As Integer
    Public Headers As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public Body As Byte() = {}

    Public ReadOnly Property Html As String
        Get
            Return Text.Encoding.UTF8.GetString(Body)
        End Get
    End Property

    ''' <summary>The form a browser posts back from this page with the image button named in it clicked.</summary>
    Public Function PostBack(button As String, ParamArray more As String()) As String
        Dim fields As New List(Of String)
        For Each m As Match In Regex.Matches(Html, "<input type=""hidden"" name=""([^""]*)"" id=""[^""]*"" value=""([^""]*)""")
            fields.Add(m.Groups(1).Value & "=" & HttpUtility.UrlEncode(HttpUtility.HtmlDecode(m.Groups(2).Value)))
        Next
        fields.Add(String.Format("ctl00$cph_01${0}.x=5&ctl00$cph_01${0}.y=5", button))
        fields.AddRange(more)
        Return String.Join("&", fields)
    End Function
End Class

''' <summary>The test's sign-in: puts a signed-in super admin's SessionVars (software folder from web.config) into the session.</summary>
Public Class SignInHandler
    Implements IHttpHandler, SessionState.IRequiresSessionState

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(context As HttpContext) Implements IHttpHandler.ProcessRequest
        context.Session("SessionVariables") = New SessionVars With {.agent = New HelpersBrileVia.Structures.Agent("0123456789abcdef0123456789abcdef", Enums.AgentType.RealSuperAdmin, "", "", "Test", "Agent", "", Now),
            .sys_softwareFolderPath = Global.System.Configuration.ConfigurationManager.AppSettings("sys_softwareFolderPath")}
    End Sub
End Class
