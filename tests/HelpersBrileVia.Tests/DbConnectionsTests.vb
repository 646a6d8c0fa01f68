Imports System.IO
Imports System.Web
Imports HelpersBrileVia

Public Class DbConnectionsTests

    <Fact>
    Public Sub SaveDbConnections_KeepsTheRestOfTheFile_AndReadsBackAWorkingList()
        ' A unique name per run keeps test runs apart.
        Dim file As String = Path.Combine(Path.GetTempPath(), "config_" & Guid.NewGuid.ToString("N") & ".ini")
        ' The file already holds a general section, and the save must leave it in place.
        IO.File.WriteAllText(file, "<config><general><name>site</name></general></config>")
        ' Two connections of different kinds are saved; the SQLite database sits next to the
        ' config file.
        Dim saved As New List(Of SQL2.DB_Connection) From {
            New SQL2.DB_Connection(0, "primary", SQL2.dbTypes.MySQL, WebContext.MariaDbConnectionString()),
            New SQL2.DB_Connection(1, "local", SQL2.dbTypes.SQLite, SQL2.BuildConnectionString_SQLITE(Path.ChangeExtension(file, ".db")))}

        Assert.True(SQL2.SaveDbConnections(file, "config", saved))
        Dim ex As Exception = Nothing
        Dim read As List(Of SQL2.DB_Connection) = SQL2.ReadDbConnections(file, "config", ex)

        Assert.Null(ex)
        Assert.Contains("<name>site</name>", IO.File.ReadAllText(file))
        ' Each connection is compared as "index|server|type|connection string", so the order and
        ' every field must match.
        Assert.Equal(saved.Select(Function(c) String.Join("|", c.Index, c.ServerID, c.DBType, c.ConnectionString)),
                     read.Select(Function(c) String.Join("|", c.Index, c.ServerID, c.DBType, c.ConnectionString)))
        ' The context's own connection is cleared, so DbIsAccessible can succeed only through the
        ' list read back from the file.
        WebContext.UseConnection(SQL2.dbTypes.NotSet, "")
        HttpContext.Current.Application(SQL2.appVars_dbConnections) = read
        Assert.True(SQL2.DbIsAccessible())
    End Sub

End Class
