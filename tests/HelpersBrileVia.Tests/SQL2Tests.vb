Imports System.IO
Imports HelpersBrileVia

Public Class SQL2Tests

    ''' <summary>
    ''' Shared by the MariaDB and SQLite tests; only the CREATE TABLE text differs between them (int
    ''' versus integer).
    ''' </summary>
    Private Shared Sub SaveAndReadBack(dbType As SQL2.dbTypes, connectionString As String, createTable As String)
        WebContext.UseConnection(dbType, connectionString)
        SQL2.ExecuteCommand("DROP TABLE IF EXISTS t_saverow")
        SQL2.ExecuteCommand(createTable)

        Dim fields As New ArrayList From {New SQL2.FieldValue("Name", "first"), New SQL2.FieldValue("Amount", 7)}
        ' An empty GUID inserts; the key column is not among the fields.
        Assert.True(SQL2.SaveRow("t_saverow", fields, "GUID", "", False))
        Dim row As DataRow = SQL2.SELECT_ROW_FROM_TABLE("t_saverow", "first", "Name")
        Assert.Equal(7, CInt(row("Amount")))
        ' The generated key fills the whole varchar(32) column.
        Assert.Equal(32, CStr(row("GUID")).Length)

        ' The same GUID updates the row in place.
        Dim update As New ArrayList From {New SQL2.FieldValue("Amount", 9)}
        ' Giving the existing GUID updates that row, and only Amount changes; Name stays "first".
        Assert.True(SQL2.SaveRow("t_saverow", update, "GUID", CStr(row("GUID")), False))
        ' Still one row, so no second insert happened.
        Assert.Equal(1, SQL2.SELECT_COUNT_FROM_TABLE("t_saverow", ""))
        ' With no column named, the lookup by the GUID value finds the row.
        Assert.Equal(9, CInt(SQL2.SELECT_ROW_FROM_TABLE("t_saverow", CStr(row("GUID")))("Amount")))
    End Sub

    <Fact>
    Public Sub SaveRow_InsertsAndUpdates_OnMariaDB()
        SaveAndReadBack(SQL2.dbTypes.MySQL, WebContext.MariaDbConnectionString(),
                        "CREATE TABLE t_saverow (GUID varchar(32) NOT NULL PRIMARY KEY, Name varchar(50) NOT NULL DEFAULT '', Amount int NOT NULL DEFAULT 0)")
    End Sub

    <Fact>
    Public Sub GetDataTable_SessionIndexOfNoConnection_UsesTheFirst()
        WebContext.UseConnection(SQL2.dbTypes.MySQL, WebContext.MariaDbConnectionString())
        ' No session: index 0, which no connection has.
        CType(Web.HttpContext.Current.Application(SQL2.appVars_dbConnections), List(Of SQL2.DB_Connection))(0).Index = 1
        ' The query still runs on the only connection, whose index no longer matches; CLng accepts
        ' whatever integer type the driver returns for 7.
        Assert.Equal(7L, CLng(SQL2.GetDataTable("SELECT 7 AS n").Rows(0)("n")))
    End Sub

    <Fact>
    Public Sub SaveRow_InsertsAndUpdates_OnSQLite()
        ' A unique temp file keeps runs from sharing a database.
        Dim file As String = Path.Combine(Path.GetTempPath(), "saverow_" & Guid.NewGuid.ToString("N") & ".db")
        SaveAndReadBack(SQL2.dbTypes.SQLite, SQL2.BuildConnectionString_SQLITE(file),
                        "CREATE TABLE t_saverow (GUID varchar(32) NOT NULL PRIMARY KEY, Name varchar(50) NOT NULL DEFAULT '', Amount integer NOT NULL DEFAULT 0)")
    End Sub

End Class
