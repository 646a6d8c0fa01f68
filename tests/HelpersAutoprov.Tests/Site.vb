Imports System.IO
Imports System.Web
Imports HelpersBrileVia

''' <summary>
''' The site as the tests run it: a request context, a working directory of its own (where the
''' config file C:\NinjaAutoprovAppData\config.ini is a plain file name on Linux) and the site's start.
''' </summary>
Public Module Site

    Public Const ConfigFileName As String = "C:\NinjaAutoprovAppData\config.ini"

    Private Class SiteApplication
        Inherits ASP.global_asax

        Public Sub Start()
            Application_Start(Me, EventArgs.Empty)
        End Sub
    End Class

    ''' <summary>A request of an application rooted in dir, as the web server makes it (System.Web reads its config through it).</summary>
    Private Class SiteRequest
        Inherits Hosting.SimpleWorkerRequest

        Private ReadOnly _dir As String

        Public Sub New(dir As String)
            MyBase.New("/", dir, "default.aspx", "", New StringWriter)
            _dir = dir
        End Sub

        Public Overrides Function MapPath(virtualPath As String) As String
            Return Path.Combine(_dir, If(virtualPath, "").TrimStart("/"c))
        End Function
    End Class

    ''' <summary>A new request context over an empty application state, in a new working directory.</summary>
    Public Sub NewSite()
        Dim dir As String = Path.Combine(Path.GetTempPath(), "hap003_" & Guid.NewGuid.ToString("N")) & "/"
        Directory.CreateDirectory(dir)
        Environment.CurrentDirectory = dir
        AppDomain.CurrentDomain.SetData(".appPath", dir)
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        HttpContext.Current = New HttpContext(New SiteRequest(dir))
        HttpContext.Current.Application.Clear()
    End Sub

    Public Sub Start()
        Call New SiteApplication().Start()
    End Sub

    ''' <summary>The config file the start command writes: one MySQL connection (dbTypes 0); with serverSyncs (the XML of its ServerSyncs entries), those.</summary>
    Public Sub WriteConfig(database As String, Optional serverSyncs As String = "")
        File.WriteAllText(ConfigFileName,
            "<?xml version=""1.0""?>" & vbLf &
            "<NinjaAutoprov>" & vbLf &
            "  <AppCheckDB>true</AppCheckDB>" & vbLf &
            "  <PollCounterTimer>120</PollCounterTimer>" & vbLf &
            "  <dbConnections><dbConnection><Index>0</Index><ID>site</ID><Type>0</Type>" & vbLf &
            "    <ConnectionString>" & MariaDb(database) & "</ConnectionString></dbConnection></dbConnections>" & vbLf &
            serverSyncs & "</NinjaAutoprov>")
    End Sub

    Public Function MariaDb(database As String) As String
        Return SQL2.BuildConnectionString_MYSQL(If(Environment.GetEnvironmentVariable("AUTOPROV_DB_HOST"), "127.0.0.1"), 3306, database, "autoprov", "autoprov", 15, False, True)
    End Function

    ''' <summary>An empty database of its own (the autoprov user may create autoprov% databases).</summary>
    Public Sub EmptyDatabase(database As String)
        HttpContext.Current.Application(SQL2.appVars_dbConnections) = New List(Of SQL2.DB_Connection) From {New SQL2.DB_Connection(0, "test", SQL2.dbTypes.MySQL, MariaDb("autoprov_test"))}
        SQL2.ExecuteCommand("DROP DATABASE IF EXISTS " & database)
        SQL2.ExecuteCommand("CREATE DATABASE " & database)
        HttpContext.Current.Application.Clear()
    End Sub

    ''' <summary>A licence the test holds itself (none of the project's code makes one).</summary>
    Public Function LicenceWithLicensing() As HelpersAutoprov.XLicense.Lic
        Dim lic As New HelpersAutoprov.XLicense.Lic(False, True, "")
        lic.Licensing.Enabled = True
        lic.Licensing.UseInternRequest = True
        Return lic
    End Function

End Module
