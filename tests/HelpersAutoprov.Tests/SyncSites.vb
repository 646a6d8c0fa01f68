Imports System.IO
Imports System.Net
Imports System.Threading
Imports System.Web
Imports HelpersBrileVia

''' <summary>
''' Licensed sites for the licence jobs: a primary and its fallback, each with its own database and
''' the licence the test builds for it (no code of the project makes one).
''' </summary>
Public Module SyncSites

    Public Const PrimaryDb As String = "autoprov_test_sync"
    Public Const FallbackDb As String = "autoprov_test_sync_fallback"
    Public Const PrimaryGUID As String = "P0000000000000000000000000000001"
    Public Const FallbackGUID As String = "F0000000000000000000000000000001"
    Public Const SaltKey As String = "group-salt"

    ''' <summary>A site started on an empty database with this licence (its start creates the licence tables).</summary>
    Public Sub StartSite(database As String, license As HelpersAutoprov.XLicense.Lic, Optional serverSyncs As String = "")
        ' NewSite must run first so HttpContext.Current exists when the licence is stored in its
        ' application state, and the licence must be stored before Start runs.
        Site.NewSite()
        Site.EmptyDatabase(database)
        ' The fallback tests use serverSyncs to put ServerSync entries into the written config; it
        ' defaults to an empty string, which gives the site no sync entries.
        Site.WriteConfig(database, serverSyncs)
        HttpContext.Current.Application("Application_License") = license
        Site.Start()
    End Sub

    ''' <summary>Runs test(primaryURL, key) with a primary started beside this site, holding a key with the phone phoneId.</summary>
    Public Sub WithPrimary(phoneId As String, test As Action(Of String, String))
        ' Random.Next excludes its upper bound, so the port lies in 20000..29999.
        Dim primaryURL As String = String.Format("http://127.0.0.1:{0}/", New Random().Next(20000, 30000))
        ' The new domain reuses this domain's setup, so it loads the same assemblies from the same
        ' base directory.
        Dim domain As AppDomain = AppDomain.CreateDomain("primary", Nothing, AppDomain.CurrentDomain.SetupInformation)
        Try
            ' Create returns a proxy, so Start, SaveKeyWithPhone and Stop run inside the primary's
            ' domain.
            Dim primary As PeerSite = PeerSite.Create(domain)
            primary.Start(primaryURL, PrimaryDb, "")
            ' The key is saved once the primary is listening and before the test body runs, so the
            ' callback meets a primary that already holds one key with the phone.
            test(primaryURL, primary.SaveKeyWithPhone(phoneId))
            ' Closing the listener ends the Serve loop; the Finally unloads the domain whether or
            ' not the test threw.
            primary.Stop()
        Finally
            AppDomain.Unload(domain)
        End Try
    End Sub

    ''' <summary>
    ''' The primary's licence carries Primary as its type, PrimaryGUID and the shared salt, and
    ''' names FallbackGUID and fallbackURL as its fallback; callers here pass an empty fallbackURL.
    ''' </summary>
    Public Function PrimaryLicense(fallbackURL As String) As HelpersAutoprov.XLicense.Lic
        Dim lic As HelpersAutoprov.XLicense.Lic = Site.LicenceWithLicensing()
        lic.serverType = HelpersAutoprov.XLicense.Enums.ServerType.Primary
        lic.serverGUID = PrimaryGUID
        lic.saltKey = SaltKey
        lic.fallbackServerGUID = FallbackGUID
        lic.fallbackAutoprovURL = fallbackURL
        Return lic
    End Function

    ''' <summary>
    ''' The fallback's licence lists exactly one enabled primary at primaryURL; a caller may add
    ''' further entries to PrimaryServers before starting the site.
    ''' </summary>
    Public Function FallbackLicense(primaryURL As String) As HelpersAutoprov.XLicense.Lic
        Dim lic As HelpersAutoprov.XLicense.Lic = Site.LicenceWithLicensing()
        lic.serverType = HelpersAutoprov.XLicense.Enums.ServerType.Fallback
        lic.serverGUID = FallbackGUID
        lic.saltKey = SaltKey
        lic.PrimaryServers.Add(New HelpersAutoprov.XLicense.LicPrimaryServer With {.Enabled = True, .ServerGUID = PrimaryGUID, .AutoprovURL = primaryURL, .Description = "primary"})
        Return lic
    End Function

    ''' <summary>
    ''' The primary site beside the test's own: an application domain of its own (so an application
    ''' state of its own), started on its database with its licence, answering each HTTP request
    ''' through the site's services.aspx handler.
    ''' </summary>
    Public Class PeerSite
        Inherits MarshalByRefObject

        Private _listener As HttpListener
        Private _dir As String
        Private _site As HttpContext

        ''' <summary>
        ''' Because PeerSite inherits MarshalByRefObject, CreateInstanceAndUnwrap builds the object
        ''' inside domain and hands back a proxy, so its fields live in that domain.
        ''' </summary>
        Public Shared Function Create(domain As AppDomain) As PeerSite
            Return CType(domain.CreateInstanceAndUnwrap(GetType(PeerSite).Assembly.FullName, GetType(PeerSite).FullName), PeerSite)
        End Function

        Public Sub Start(baseURL As String, database As String, fallbackURL As String)
            StartSite(database, PrimaryLicense(fallbackURL))
            ' _dir becomes the physical application path of every ListenerRequest, so it is taken
            ' after StartSite has prepared the site.
            _dir = Environment.CurrentDirectory
            ' The started site's context is kept because the serve thread overwrites
            ' HttpContext.Current, and LicenceCodes and SaveKeyWithPhone put it back.
            _site = HttpContext.Current
            _listener = New HttpListener
            _listener.Prefixes.Add(baseURL)
            _listener.Start()
            ' The serve loop runs on a background thread, so a GetContext blocked on that thread
            ' does not keep the process alive.
            Call New Thread(Sub() Serve()) With {.IsBackground = True}.Start()
        End Sub

        ''' <summary>A fallback of the primary at primaryURL, its config holding the ServerSyncs given.</summary>
        Public Sub StartFallback(database As String, primaryURL As String, serverSyncs As String)
            ' A fallback peer opens no listener and answers no requests; it keeps only its context
            ' so LicenceCodes can query its database later.
            StartSite(database, FallbackLicense(primaryURL), serverSyncs)
            _site = HttpContext.Current
        End Sub

        ''' <summary>The licence codes in the site's database.</summary>
        Public Function LicenceCodes() As Integer
            ' A call arriving through the proxy may run on a thread whose current context is not
            ' this site's, so the site's context is restored first.
            HttpContext.Current = _site
            ' The count is the number of rows in the licence codes table; the background sync test
            ' expects 1 where sync is on and 0 where it is off.
            Return SQL2.GetDataTable("SELECT * FROM ninja_keys_license_codes").Rows.Count
        End Function

        Private Sub Serve()
            ' Stop closes the listener, so IsListening turns false, or a blocked GetContext throws
            ' HttpListenerException and the loop returns.
            While _listener.IsListening
                Dim context As HttpListenerContext
                Try
                    context = _listener.GetContext()
                Catch ex As HttpListenerException
                    Return
                End Try
                ' Each request gets a fresh HttpContext over its own worker request and a new
                ' HttpApplication, so no request state carries over between calls.
                Dim request As New ListenerRequest(_dir, context)
                HttpContext.Current = New HttpContext(request)
                HttpContext.Current.ApplicationInstance = New HttpApplication
                Call New HelpersAutoprov.ServicesHandler().ProcessRequest(HttpContext.Current)
                ' Flush pushes the buffered response through ListenerRequest's Send overrides into
                ' the listener response, and only then does Close send it.
                HttpContext.Current.Response.Flush()
                context.Response.Close()
            End While
        End Sub

        ''' <summary>A key with its params, one phone registered and then unregistered, and one phone deleted.</summary>
        Public Function SaveKeyWithPhone(phoneId As String) As String
            HttpContext.Current = _site
            ' The key is generated against the same three licence tables the fallback later syncs.
            Dim key As String = New AutoprovLibs.v1.KeysLicense(0, "", "ninja_keys_license_codes", "ninja_keys_license_codes_phoneids", "ninja_keys_license_codes_params").GenerateLicenseKey(True, Today, False)
            Dim ap As New AutoprovLibs.v1.KeysLicense.Autoprovisioning
            ap.SaveKeyJuggler("", "", "", "", "7107-100", "INV-1", "S1", 3, key, 2, 1.0, True, Today, Date.MinValue, False, "", "", "", "")
            ' Registering and then unregistering the phone leaves its status Unregistered, which
            ' the first sync test checks on the fallback.
            ap.RegPhone(key, phoneId, phoneId)
            ap.UnregisterPhone(key, phoneId, phoneId)
            ' One params row is saved under the key's GUID so that the params count of a sync
            ' comes out as 1.
            SQL2.SaveRow("ninja_keys_license_codes_params", New ArrayList From {New SQL2.FieldValue("LicenseCodeGUID", ap.GetJugglerKey(key).GUID), New SQL2.FieldValue("Params", "x=1")}, "GUID", "", False)
            ' This PhoneIdGUID equals the GUID of the "gone" phone row that the first sync test
            ' writes on the fallback, so after that test's sync only the registered phone remains.
            SQL2.SaveRow("ninja_keys_license_codes_phoneids_deletes", New ArrayList From {New SQL2.FieldValue("PhoneIdGUID", "G0000000000000000000000000000001"), New SQL2.FieldValue("LicenseKey", key), New SQL2.FieldValue("PhoneId", "gone")}, "GUID", "", False)
            Return key
        End Function

        Public Sub [Stop]()
            _listener.Close()
        End Sub

    End Class

    ''' <summary>An HttpListener request as System.Web sees a web server's request.</summary>
    Private Class ListenerRequest
        Inherits Hosting.SimpleWorkerRequest

        Private ReadOnly _context As HttpListenerContext
        Private ReadOnly _body As Byte()

        Public Sub New(dir As String, context As HttpListenerContext)
            ' The base request gets virtual path "/", the page path without its leading slash and
            ' the query without "?"; response bytes reach the listener through
            ' SendResponseFromMemory.
            MyBase.New("/", dir, context.Request.Url.AbsolutePath.TrimStart("/"c), context.Request.Url.Query.TrimStart("?"c), New StringWriter)
            _context = context
            ' The whole body is read up front so GetPreloadedEntityBody can return all of it, and
            ' Content-Length can come from its size even when the client sent no such header.
            Using body As New MemoryStream
                context.Request.InputStream.CopyTo(body)
                _body = body.ToArray
            End Using
        End Sub

        Public Overrides Function GetHttpVerbName() As String
            Return _context.Request.HttpMethod
        End Function

        Public Overrides Function GetKnownRequestHeader(index As Integer) As String
            ' Content-Length is reported from the buffered body, e.g. "3" for a three-byte post;
            ' every other known header is looked up by name in the listener request.
            If index = HeaderContentLength Then Return _body.Length.ToString
            Return _context.Request.Headers(GetKnownRequestHeaderName(index))
        End Function

        Public Overrides Function GetPreloadedEntityBody() As Byte()
            Return _body
        End Function

        Public Overrides Function IsEntireEntityBodyIsPreloaded() As Boolean
            Return True
        End Function

        Public Overrides Sub SendStatus(statusCode As Integer, statusDescription As String)
            ' Only the status code is copied across, and the listener supplies its own reason
            ' phrase.
            _context.Response.StatusCode = statusCode
        End Sub

        Public Overrides Sub SendKnownResponseHeader(index As Integer, value As String)
            ' Known headers are turned into their names so that every header goes through the same
            ' filter below.
            SendUnknownResponseHeader(GetKnownResponseHeaderName(index), value)
        End Sub

        Public Overrides Sub SendUnknownResponseHeader(name As String, value As String)
            ' Length and type are set through the listener response's own properties;
            ' transfer-encoding and connection are dropped and left to the listener, and every
            ' other header is added as given.
            Select Case name.ToLowerInvariant
                Case "content-length" : _context.Response.ContentLength64 = CLng(value)
                Case "content-type" : _context.Response.ContentType = value
                Case "transfer-encoding", "connection"
                Case Else : _context.Response.AddHeader(name, value)
            End Select
        End Sub

        Public Overrides Sub SendResponseFromMemory(data As Byte(), length As Integer)
            ' Only the first length bytes of data are written.
            _context.Response.OutputStream.Write(data, 0, length)
        End Sub

    End Class

End Module
