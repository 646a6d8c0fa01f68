Imports System.IO
Imports System.Web
Imports HelpersBrileVia

''' <summary>A current HttpContext whose application state holds the DB connections, as the site sets them.</summary>
Public Module WebContext

    Public Sub UseConnection(dbType As SQL2.dbTypes, connectionString As String)
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/", ""), New HttpResponse(New StringWriter))
        HttpContext.Current.Application(SQL2.appVars_dbConnections) = New List(Of SQL2.DB_Connection) From {New SQL2.DB_Connection(0, "test", dbType, connectionString)}
    End Sub

    ''' <summary>The site's MariaDB test database (.ci/run and the start command create it).</summary>
    Public Function MariaDbConnectionString() As String
        Return SQL2.BuildConnectionString_MYSQL(If(Environment.GetEnvironmentVariable("AUTOPROV_DB_HOST"), "127.0.0.1"), 3306, "autoprov_test", "autoprov", "autoprov", 15, False, True)
    End Function

End Module
