Imports System.IO
Imports HelpersBrileVia

Public Class SQL2DataTests

    Public Class Item
        Public Property GUID As String
        Public Property Name As String
        Public Property Amount As Integer
    End Class

    ''' <summary>One row's fields, as the callers of SaveMultiRow give them.</summary>
    Private Shared Function Fields(name As String, amount As Integer) As ArrayList
        ' No GUID field is given, so the key is left for the save to fill; SQL2Tests checks it
        ' comes back 32 characters long.
        Return New ArrayList From {New SQL2.FieldValue("Name", name), New SQL2.FieldValue("Amount", amount)}
    End Function

    ''' <summary>Saves (list, generic and multi-row forms), reads, changes and deletes rows, the delete logged.</summary>
    Private Shared Sub DataAccess(dbType As SQL2.dbTypes, connectionString As String)
        ' Puts one connection into a fresh HttpContext; every SQL2 call below uses it.
        WebContext.UseConnection(dbType, connectionString)
        ' The MariaDB database outlives test runs, so both tables are dropped first and each run
        ' starts with no rows.
        SQL2.ExecuteCommand("DROP TABLE IF EXISTS t_data")
        SQL2.ExecuteCommand("DROP TABLE IF EXISTS t_dblog")
        SQL2.ExecuteCommand("CREATE TABLE t_data (GUID varchar(32) NOT NULL PRIMARY KEY, Name varchar(50) NOT NULL DEFAULT '', Amount integer NOT NULL DEFAULT 0)")
        ' These columns are what the delete log is queried by further down: callerFunction,
        ' dbTable and sqlQuery.
        SQL2.ExecuteCommand("CREATE TABLE t_dblog (GUID varchar(32) NOT NULL PRIMARY KEY, agentGUID varchar(32), callerFunction varchar(50), dbTable varchar(50), sqlQuery text)")

        ' An empty key value means insert, so this adds row a.
        Assert.True(SQL2.SaveRow("t_data", Fields("a", 1).Cast(Of SQL2.FieldValue).ToList, "GUID", "", False))
        ' The object form reads Name and Amount from Item's properties and inserts row b.
        Assert.True(SQL2.SaveRow("t_data", New Item With {.GUID = "", .Name = "b", .Amount = 2}, "GUID", "", False))
        Dim countUpdates As Integer
        ' Each inner ArrayList is one row (c and d); countUpdates comes back by reference as 2.
        Assert.True(SQL2.SaveMultiRow("t_data", New ArrayList From {Fields("c", 3), Fields("d", 4)}, "GUID", GetType(String), countUpdates))
        Assert.Equal(2, countUpdates)

        Assert.True(SQL2.ExecuteCommand("UPDATE t_data SET Amount = Amount + 10 WHERE Name = 'a'"))
        ' Rows a, b, c and d.
        Assert.Equal(4, SQL2.SELECT_COUNT_FROM_TABLE("t_data", ""))
        ' 11 (a after the update) + 2 + 3 + 4 = 20.
        Assert.Equal(20, SQL2.SELECT_SCALAR_FROM_TABLE("t_data", "SUM(Amount)", "", GetType(Integer)))
        ' Amount > 1 keeps all four rows; descending by Amount gives a(11), d(4), c(3), b(2), and
        ' the limit of 2 leaves a and d.
        Dim top As DataTable = SQL2.SELECT_FROM_TABLE("t_data", "Name", "Amount", SQL2.OrderBY.DESC, "Amount > 1", 2)
        Assert.Equal({"a", "d"}, top.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))))
        ' Looks the row up by its Name value rather than by key.
        Dim row As DataRow = SQL2.SELECT_ROW_FROM_TABLE("t_data", "b", "Name")
        Assert.Equal(2, CInt(row("Amount")))

        ' These are shared settings, so WriteDbLogs is turned off in Finally, and a failed
        ' assertion does not leave later tests writing logs.
        SQL2.DbLogsTableName = "t_dblog"
        SQL2.CallerFunction = "DataAccess"
        SQL2.WriteDbLogs = True
        Try
            Assert.True(SQL2.DELETE_FROM_TABLE("t_data", CStr(row("GUID"))))
        Finally
            SQL2.WriteDbLogs = False
        End Try
        Assert.Equal(3, SQL2.SELECT_COUNT_FROM_TABLE("t_data", ""))
        ' The log holds the exact delete statement, built from the key column and the GUID of row
        ' b.
        Assert.Equal(String.Format("DELETE FROM t_data WHERE GUID='{0}'", row("GUID")),
                     SQL2.SELECT_SCALAR_FROM_TABLE("t_dblog", "sqlQuery", "callerFunction = 'DataAccess' AND dbTable = 't_data'", GetType(String)))

        ' Rows given as lists of FieldValue, as SaveRow takes them.
        Assert.True(SQL2.SaveMultiRow("t_data", New ArrayList From {Fields("e", 5).Cast(Of SQL2.FieldValue).ToList}, "GUID", GetType(String)))
        ' Read by a condition, since the generated GUID of row e is not known here.
        Assert.Equal(5, SQL2.SELECT_SCALAR_FROM_TABLE("t_data", "Amount", "Name = 'e'", GetType(Integer)))
    End Sub

    <Fact>
    Public Sub DataAccess_OnMariaDB()
        DataAccess(SQL2.dbTypes.MySQL, WebContext.MariaDbConnectionString())
    End Sub

    <Fact>
    Public Sub DataAccess_OnSQLite()
        ' A new temp file name each run gives SQLite an empty database.
        DataAccess(SQL2.dbTypes.SQLite, SQL2.BuildConnectionString_SQLITE(Path.Combine(Path.GetTempPath(), "data_" & Guid.NewGuid.ToString("N") & ".db")))
    End Sub

End Class
