''' <summary>
''' Runs jobs of HelpersBrileVia from the command line (under Mono: mono HelpersBrileVia.Example.exe JOB ...):
'''   sql [host] [database] [user] [password]  rows saved, read, changed and deleted in a MariaDB/MySQL
'''                                            database (default 127.0.0.1 autoprov_test autoprov autoprov)
'''   serialize                                a DataSet and a list encrypted to bytes and read back, a class to XML
'''   pdf [file]                               HTML printed to a PDF file (default example.pdf)
''' </summary>
Public Module Program

    ''' <summary>
    ''' The same constant goes to every serialize and deserialize call, so the bytes are read back
    ''' with the key they were written with.
    ''' </summary>
    Private Const Key As String = "example-key"

    ''' <summary>
    ''' The row type of all three jobs: saved as a table row, serialized in a list, and turned into
    ''' XML.
    ''' </summary>
    <Serializable>
    Public Class Phone
        Public Property Name As String
        Public Property Accounts As Integer
    End Class

    ''' <summary>
    ''' The exit code is 0 when the job ran, 2 for a missing or unknown job (after the usage line),
    ''' and 1 when anything throws, after its message is printed.
    ''' </summary>
    Function Main(args As String()) As Integer
        ' Gives argument i, or the fallback when fewer arguments were given; for "sql db1", host
        ' is "db1" and the database falls back to "autoprov_test".
        Dim arg = Function(i As Integer, fallback As String) If(args.Length > i, args(i), fallback)
        Try
            ' With no arguments the job is "", which lands in Case Else.
            Select Case arg(0, "")
                Case "sql"
                    RunSql(arg(1, "127.0.0.1"), arg(2, "autoprov_test"), arg(3, "autoprov"), arg(4, "autoprov"))
                Case "serialize"
                    RunSerialize()
                Case "pdf"
                    RunPdf(arg(1, "example.pdf"))
                Case Else
                    Console.WriteLine("usage: HelpersBrileVia.Example.exe sql [host] [database] [user] [password] | serialize | pdf [file]")
                    Return 2
            End Select
            Return 0
        Catch ex As Exception
            Console.WriteLine("error: " & ex.Message)
            Return 1
        End Try
    End Function

    Private Sub RunSql(host As String, database As String, user As String, password As String)
        ' SQL2 reads its connections from the application state, as the site sets them at its start.
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/", ""), New HttpResponse(New StringWriter))
        HttpContext.Current.Application(SQL2.appVars_dbConnections) = New List(Of SQL2.DB_Connection) From {
            New SQL2.DB_Connection(0, "example", SQL2.dbTypes.MySQL, SQL2.BuildConnectionString_MYSQL(host, 3306, database, user, password, 15, False, True))}
        ' Checks the connection before any command, so a wrong host or password ends in Main's
        ' catch with this message and exit code 1.
        If Not SQL2.DbIsAccessible() Then Throw New Exception(String.Format("cannot open the database {0} on {1}", database, host))

        ' Dropping first lets the job run again on a database where an earlier run stopped midway.
        SQL2.ExecuteCommand("DROP TABLE IF EXISTS example_phones")
        SQL2.ExecuteCommand("CREATE TABLE example_phones (GUID varchar(32) NOT NULL PRIMARY KEY, Name varchar(50) NOT NULL DEFAULT '', Accounts int NOT NULL DEFAULT 0)")
        SQL2.SaveRow("example_phones", New Phone With {.Name = "desk", .Accounts = 2}, "GUID", "", False)
        SQL2.SaveRow("example_phones", New List(Of SQL2.FieldValue) From {New SQL2.FieldValue("Name", "lobby"), New SQL2.FieldValue("Accounts", 1)}, "GUID", "", False)
        ' Reads lobby back by its Name to get the GUID the table holds for it; the next SaveRow
        ' passes that GUID and changes only Accounts.
        Dim lobby As DataRow = SQL2.SELECT_ROW_FROM_TABLE("example_phones", "lobby", "Name")
        SQL2.SaveRow("example_phones", New ArrayList From {New SQL2.FieldValue("Accounts", 4)}, "GUID", lobby("GUID"), False)

        ' Sorted by Name ascending, so desk comes before lobby; {1,-6} pads the name to six
        ' characters, left-aligned.
        For Each row As DataRow In SQL2.SELECT_FROM_TABLE("example_phones", "*", "Name", SQL2.OrderBY.ASC).Rows
            Console.WriteLine("{0}  {1,-6} {2} accounts", row("GUID"), row("Name"), row("Accounts"))
        Next
        Console.WriteLine("accounts in all: {0}", SQL2.SELECT_SCALAR_FROM_TABLE("example_phones", "SUM(Accounts)", "", GetType(Integer)))
        SQL2.DELETE_FROM_TABLE("example_phones", lobby("GUID"))
        Console.WriteLine("rows after deleting lobby: {0}", SQL2.SELECT_COUNT_FROM_TABLE("example_phones", ""))
        ' The table is dropped at the end, so the example leaves nothing behind in the database.
        SQL2.DROP_TABLE("example_phones")
    End Sub

    Private Sub RunSerialize()
        Dim phones As New List(Of Phone) From {New Phone With {.Name = "desk", .Accounts = 2}, New Phone With {.Name = "lobby", .Accounts = 1}}

        Dim ds As New DataSet("phones")
        ' The list becomes a DataTable inside a DataSet named "phones"; the read-back prints the
        ' Name of each row.
        ds.Tables.Add(Data.ListToDataTable(phones, ""))
        Dim buffer As Byte() = Data.SerializeDataset(ds, True, Key)
        Console.WriteLine("DataSet: {0} encrypted bytes, read back: {1}", buffer.Length,
                          String.Join(", ", Data.DeserializeDataset(buffer, True, Key).Tables(0).Rows.Cast(Of DataRow).Select(Function(r) r("Name"))))

        buffer = Data.SerializeList(phones, True, Key)
        Console.WriteLine("list: {0} encrypted bytes, read back: {1}", buffer.Length,
                          String.Join(", ", Data.DeserializeList(Of Phone)(buffer, True, Key).Select(Function(p) p.Name)))

        ' The first phone is written under the element name "phone", and that same name is used to
        ' read it back from the XML text.
        Dim xml As System.Xml.XmlDocument = Data.GenericToXML(phones(0), "phone")
        Console.WriteLine("XML: {0}", xml.OuterXml)
        Console.WriteLine("from XML: {0} with {1} accounts", Data.XMLtoGeneric(Of Phone)(xml.OuterXml, "phone").Name, Data.XMLtoGeneric(Of Phone)(xml.OuterXml, "phone").Accounts)
    End Sub

    Private Sub RunPdf(file As String)
        ' PrintPDF is called with no arguments, so every part of the page is set on the shared
        ' PDF.Layout before it runs.
        PDF.Layout.CSS.Content = "<style>body { font-family: sans-serif; } td { padding: 2px 8px; }</style>"
        PDF.Layout.Header.Height = 25
        PDF.Layout.Header.Content = "<h2>HelpersBrileVia example</h2>"
        PDF.Layout.Footer.Content = "Printed " & Common.FormatDate(Now, True)
        PDF.Layout.Content.Content = "<p>A table printed by PDF.PrintPDF:</p><table><tr><td>desk</td><td>2 accounts</td></tr><tr><td>lobby</td><td>1 account</td></tr></table>"

        Dim bytes As Byte() = PDF.PrintPDF()
        IO.File.WriteAllBytes(file, bytes)
        ' The full path is printed, so the default example.pdf can be found in the current
        ' directory.
        Console.WriteLine("{0}: {1} bytes", Path.GetFullPath(file), bytes.Length)
    End Sub

End Module
