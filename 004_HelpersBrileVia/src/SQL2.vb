Imports Devart.Data.Universal
Imports System.Text
Imports System.IO
Imports System.Xml
Imports System.Web


Public Class SQL2

    Public Const appVars_allowCloseDbConnection As String = "AppAllowCloseDbConnection"
    ''' <summary>
    ''' Application-state key whose entry must be a List(Of DB_Connection). GetDbType and
    ''' GetDbConnection cast the entry to that type and walk it, so it has to be stored before the
    ''' first query of the application.
    ''' </summary>
    Public Const appVars_dbConnections As String = "AppDbConnections"

    ''' <summary>
    ''' Session key holding the Index of the DB_Connection a session uses. When the session or the
    ''' entry can't be read, GetDbType and GetDbConnection both fall back to index 0.
    ''' </summary>
    Public Const sessVars_dbConnectionIndex As String = "SessDbConnectionIndex"
    ''' <summary>
    ''' When True, DELETE_FROM_TABLE, CLEAR_TABLE and DROP_TABLE each write a log row through
    ''' WRITE_DB_LOG before running their statement. The flag is shared by all threads, unlike
    ''' _callerFunction.
    ''' </summary>
    Private Shared _writeDbLogs As Boolean = False
    ''' <summary>
    ''' Target table of WRITE_DB_LOG. It must have the columns GUID, agentGUID, callerFunction,
    ''' dbTable and sqlQuery. The log row is saved through the ArrayList path of SetRowValues, which
    ''' has no check for missing columns.
    ''' </summary>
    Private Shared _dbLogsTableName As String = ""
    ' Each request's thread keeps its own caller, so concurrent requests don't log each other's.
    <ThreadStatic> Private Shared _callerFunction As String

    Public Shared WriteOnly Property WriteDbLogs As Boolean
        Set(value As Boolean)
            _writeDbLogs = value
        End Set
    End Property

    Public Shared WriteOnly Property DbLogsTableName As String
        Set(value As String)
            _dbLogsTableName = value
        End Set
    End Property

    ''' <summary>
    ''' Set this on the request's own thread just before a logged delete so the log names the
    ''' caller. The value stays on that thread until it is set again.
    ''' </summary>
    Public Shared WriteOnly Property CallerFunction As String
        Set(value As String)
            _callerFunction = value
        End Set
    End Property

    ''' <summary>
    ''' One key/value pair of the MySQL connection string. The list keeps the pairs in the order
    ''' they are joined.
    ''' </summary>
    Friend Class ConnectionString_MYSQL_Element
        Public Property name As String
        Public Property value As String
    End Class

    ''' <summary>
    ''' Builds "key=value" pairs in a fixed order and joins them with "; ". For ("h", 1234, "d",
    ''' "u", "p", 30, True, False) the result is "provider=MySQL; Host=h; Port=1234; Database=d;
    ''' User=u; Pwd=p; Connect Timeout=30; Pooling=true; Unicode=false". Values are written as
    ''' given, with no quoting.
    ''' </summary>
    Public Shared Function BuildConnectionString_MYSQL(host As String, port As Integer, database As String, user As String, pwd As String, connectTimeout As Integer, pooling As Boolean, unicode As Boolean) As String
        Dim connStringCreated As New ArrayList
        Dim connStringList As New ArrayList

        Dim connStringElements As New List(Of ConnectionString_MYSQL_Element)

        With connStringElements
            Dim elem As ConnectionString_MYSQL_Element

            elem = New ConnectionString_MYSQL_Element
            With elem
                .name = "provider"
                .value = "MySQL"
            End With
            .Add(elem)

            elem = New ConnectionString_MYSQL_Element
            With elem
                .name = "Host"
                .value = host
            End With
            .Add(elem)

            elem = New ConnectionString_MYSQL_Element
            With elem
                .name = "Port"
                .value = port
            End With
            .Add(elem)

            elem = New ConnectionString_MYSQL_Element
            With elem
                .name = "Database"
                .value = database
            End With
            .Add(elem)

            elem = New ConnectionString_MYSQL_Element
            With elem
                .name = "User"
                .value = user
            End With
            .Add(elem)

            elem = New ConnectionString_MYSQL_Element
            With elem
                .name = "Pwd"
                .value = pwd
            End With
            .Add(elem)

            elem = New ConnectionString_MYSQL_Element
            With elem
                .name = "Connect Timeout"
                .value = connectTimeout
            End With
            .Add(elem)

            elem = New ConnectionString_MYSQL_Element
            With elem
                .name = "Pooling"
                ' Boolean.ToString gives "True" or "False"; lowering it yields the "true"/"false"
                ' form written into the string.
                .value = pooling.ToString.ToLower
            End With
            .Add(elem)

            elem = New ConnectionString_MYSQL_Element
            With elem
                .name = "Unicode"
                .value = unicode.ToString.ToLower
            End With
            .Add(elem)
        End With

        For Each elem As ConnectionString_MYSQL_Element In connStringElements
            connStringCreated.Add(String.Format("{0}={1}", elem.name, elem.value))
        Next

        Return String.Join("; ", connStringCreated.ToArray)

    End Function

    ''' <summary>
    ''' Fixed SQLite options come first, then the file path, which is inserted unquoted.
    ''' </summary>
    Public Shared Function BuildConnectionString_SQLITE(dataSource As String) As String
        Return String.Format("provider=SQLite; FailIfMissing=false; Locking=Normal; Data Source={0};", dataSource)
    End Function

    ''' <summary>
    ''' OleDB.GetOleDBConnection later swaps the "MS Access" provider text for the Jet OLE DB
    ''' provider name. This lets the same stored string serve both UniConnection and
    ''' OleDbConnection.
    ''' </summary>
    Public Shared Function BuildConnectionString_OLEDB(dataSource As String) As String
        Return String.Format("provider=MS Access; Data Source={0};", dataSource)
    End Function

#Region "DB connection management"

    ''' <summary>
    ''' One configured database. Index is matched against the session value, ServerID comes from the
    ''' XML "id" element, DBType picks the backend branch in every dispatch method, and
    ''' ConnectionString is handed to UniConnection.
    ''' </summary>
    Public Class DB_Connection
        Public Index As Integer
        Public ServerID As String
        Public DBType As dbTypes
        Public ConnectionString As String

        Public Sub New(_index As Integer, _serverId As String, _dbType As dbTypes, _connectionString As String)
            Index = _index
            ServerID = _serverId
            DBType = _dbType
            ConnectionString = _connectionString
        End Sub

    End Class

    ''' <summary>
    ''' Reads the /rootNodeName/db_connections/db_connection entries into DB_Connection objects.
    ''' Each entry needs index, id, type and connection_string children. A missing child, a
    ''' non-numeric index or type, or an unreadable file throws inside the Try; the exception goes
    ''' to ex, and the returned list holds the entries read before the failure. On success ex is
    ''' left as the caller passed it.
    ''' </summary>
    Public Shared Function ReadDbConnections(IniConfigFilePath As String, rootNodeName As String, ByRef ex As Exception) As List(Of DB_Connection)

        Dim dbConnections As New List(Of DB_Connection)

        Dim xmlDoc As New XmlDocument
        Dim selectPath As String
        Dim elem As XmlElement
        Dim nodes As XmlNodeList

        Dim index As Integer
        Dim id As String
        Dim dbTypeValue As Integer
        Dim connectionString As String


        Try
            xmlDoc.Load(IniConfigFilePath)
            elem = xmlDoc.DocumentElement
            selectPath = String.Format("/{0}/db_connections/db_connection", rootNodeName)
            nodes = elem.SelectNodes(selectPath)

            For Each node As XmlNode In nodes
                ' InnerXml is converted implicitly to Integer here. The type value goes through
                ' CInt and then to dbTypes in the constructor, so 2 becomes dbTypes.sqlite.
                index = node.SelectSingleNode("index").InnerXml
                id = node.SelectSingleNode("id").InnerXml
                dbTypeValue = CInt(node.SelectSingleNode("type").InnerXml)
                connectionString = node.SelectSingleNode("connection_string").InnerXml

                dbConnections.Add(New DB_Connection(index, id, dbTypeValue, connectionString))
            Next

        Catch ex1 As Exception
            ex = ex1
        End Try

        Return dbConnections

    End Function

    ''' <summary>
    ''' Rewrites the db_connections section of the XML file from the given list. Existing
    ''' db_connection entries are removed first, so the list becomes the whole section, while other
    ''' nodes under the root are kept. Errors outside the first Try propagate to the caller;
    ''' otherwise it returns True.
    ''' </summary>
    Public Shared Function SaveDbConnections(IniConfigFilePath As String, rootNodeName As String, dbConnections As List(Of DB_Connection)) As Boolean

        Dim xmlDoc As New XmlDocument
        Dim connectionsNode As XmlNode
        Dim xPath As String


        Try
            xmlDoc.Load(IniConfigFilePath)
        Catch ex As Exception

            ' The file is deleted when it can't be loaded, either because it is missing or because
            ' it is not well-formed. It is replaced by a document holding only an empty root
            ' element named rootNodeName, which is then loaded. File.Delete does not throw for a
            ' file that doesn't exist, and any content of an unreadable file is lost.
            File.Delete(IniConfigFilePath)

            Dim xtw As New XmlTextWriter(IniConfigFilePath, Encoding.UTF8)
            xtw.Formatting = System.Xml.Formatting.Indented
            xtw.Indentation = 2
            xtw.WriteStartDocument(True)
            xtw.WriteStartElement(rootNodeName)
            xtw.WriteEndElement()
            xtw.WriteEndDocument()
            xtw.Close()

            xmlDoc.Load(IniConfigFilePath)
        End Try

        xPath = String.Format("/{0}/db_connections", rootNodeName)

        ' XML.MakeXPath is called on the document before SelectSingleNode reads the node back. The
        ' RemoveAll that follows takes the db_connections node as present by then.
        XML.MakeXPath(xmlDoc, xmlDoc, xPath, "")
        connectionsNode = xmlDoc.SelectSingleNode(xPath)

        ' RemoveAll clears child nodes and attributes, so entries from an earlier save don't
        ' survive this one.
        connectionsNode.RemoveAll()

        For Each dbConn As DB_Connection In dbConnections
            Dim node As XmlNode
            node = xmlDoc.CreateElement("db_connection")
            ' Each entry is written as index, id, numeric type and connection_string children.
            ' These are the same names ReadDbConnections selects, so a saved list reads back as
            ' equal DB_Connection values.
            XML.MakeXPath(xmlDoc, node, "index", dbConn.Index)
            XML.MakeXPath(xmlDoc, node, "id", dbConn.ServerID)
            XML.MakeXPath(xmlDoc, node, "type", CInt(dbConn.DBType))
            XML.MakeXPath(xmlDoc, node, "connection_string", dbConn.ConnectionString)

            connectionsNode.AppendChild(node)
        Next

        xmlDoc.Save(IniConfigFilePath)

        Return True

    End Function

    ''' <summary>
    ''' Finds the database type of the current session's connection. It reads HttpContext.Current,
    ''' so this method and every method that dispatches through it only work inside a request.
    ''' </summary>
    Public Shared Function GetDbType() As dbTypes

        Dim myDbType As dbTypes = dbTypes.NotSet

        Dim app As HttpApplicationState = HttpContext.Current.Application
        Dim index As Integer = 0
        Try
            ' Reading the session can throw when the request has no session; the Catch then keeps
            ' index 0.
            index = HttpContext.Current.Session(sessVars_dbConnectionIndex)
        Catch ex As Exception

        End Try

        ' There is no Exit For, so a later entry with the same Index overrides an earlier one. If
        ' no entry matches and the list is not empty, the first entry's type is used; an empty
        ' list returns NotSet.
        For Each c As DB_Connection In app(appVars_dbConnections)
            If c.Index = index Then
                myDbType = c.DBType
            End If
        Next

        ' An index that matches no connection falls back to the first one, as GetDbConnection does.
        If myDbType = dbTypes.NotSet And CType(app(appVars_dbConnections), List(Of DB_Connection)).Count > 0 Then
            myDbType = (CType(app(appVars_dbConnections), List(Of DB_Connection)))(0).DBType
        End If

        Return myDbType

    End Function

    ''' <summary>
    ''' Creates a new UniConnection for the session's connection string on each call, and the caller
    ''' owns it and must close it. Index matching and the fallback to the first entry follow
    ''' GetDbType. With an empty list it returns Nothing.
    ''' </summary>
    Public Shared Function GetDbConnection(Open As Boolean) As UniConnection

        Dim conn As UniConnection = Nothing
        Dim app As HttpApplicationState = HttpContext.Current.Application
        Dim index As Integer = 0
        Try
            index = HttpContext.Current.Session(sessVars_dbConnectionIndex)
        Catch ex As Exception

        End Try

        For Each c As DB_Connection In app(appVars_dbConnections)
            If c.Index = index Then
                conn = New UniConnection(c.ConnectionString)
                Exit For
            End If
        Next


        If conn Is Nothing And CType(app(appVars_dbConnections), List(Of DB_Connection)).Count > 0 Then
            conn = New UniConnection((CType(app(appVars_dbConnections), List(Of DB_Connection)))(0).ConnectionString)
        End If

        ' A failed Open is swallowed. A caller asking for an open connection can therefore get a
        ' closed one and must check State, as the backend helpers do.
        If Open And Not conn Is Nothing AndAlso conn.State <> ConnectionState.Open Then
            Try
                conn.Open()
            Catch ex As Exception
            End Try
        End If

        Return conn

    End Function

    ''' <summary>
    ''' Creates an empty Jet database file through an ADOX Catalog when nothing exists at the path.
    ''' Returns True only when it created the file. An existing file returns False with err
    ''' untouched; a failed create returns False with err set to the exception message.
    ''' </summary>
    Public Shared Function CreateADODatabase(oleDbFilePath As String, ByRef err As String) As Boolean

        Dim fi As New IO.FileInfo(oleDbFilePath)
        Dim created As Boolean = False
        If Not fi.Exists Then
            Try
                Dim m_objCatalogClass As New ADOX.Catalog
                m_objCatalogClass.Create(" Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + oleDbFilePath)
                m_objCatalogClass = Nothing
                created = True
            Catch ex As Exception
                err = ex.Message
            End Try
        End If

        Return created

    End Function

    ''' <summary>
    ''' Opens the session's connection, reports whether it reached the Open state, and closes it
    ''' again. A missing connection or a failed open both give False.
    ''' </summary>
    Public Shared Function DbIsAccessible() As Boolean

        Dim myDbIsAccessible As Boolean = False

        Dim conn As UniConnection = GetDbConnection(True)
        If Not conn Is Nothing AndAlso conn.State = ConnectionState.Open Then
            myDbIsAccessible = True
            conn.Close()
        End If

        Return myDbIsAccessible

    End Function

    ''' <summary>
    ''' Rewrites a trailing LIMIT into Jet's TOP. Example: "SELECT * FROM t WHERE a=1 LIMIT 5"
    ''' splits at " limit " into "SELECT * FROM t WHERE a=1" and "5", giving "SELECT TOP 5 * FROM t
    ''' WHERE a=1". The search ignores case and uses the first " limit " found; a match at position
    ''' 0 is ignored.
    ''' </summary>
    Private Shared Function TranslateQueryForOleDB(query As String) As String
        Dim LIMIT As String = " limit "

        If query.ToLower.IndexOf(LIMIT) > 0 Then
            Dim queryL As String = Left(query, query.ToLower.IndexOf(LIMIT))
            Dim queryR As String = Right(query, query.Length - query.ToLower.IndexOf(LIMIT) - LIMIT.Length)

            ' Spaces and semicolons are stripped, so "LIMIT 5 ;" still counts as numeric. A
            ' remainder such as "5OFFSET2" isn't numeric, and the query then passes through
            ' unchanged with its LIMIT.
            queryR = Replace(queryR, " ", "")
            queryR = Replace(queryR, ";", "")
            If IsNumeric(queryR) Then
                Dim topCount As Integer = CInt(queryR)
                ' TOP 0 is raised to TOP 1, so SELECT_FROM_TABLE_LIMIT_0 on Jet reads at most one
                ' row. Its callers only use the columns.
                If topCount = 0 Then topCount = 1
                ' Replace with CompareMethod.Text changes every "SELECT " in the left part
                ' regardless of case, subqueries included.
                query = Replace(queryL, "SELECT ", String.Format("SELECT TOP {0} ", topCount), Compare:=CompareMethod.Text)
            End If

        End If

        Return query

    End Function
    ''' <summary>
    ''' Returns the query unchanged, which keeps SQLite on the same dispatch shape as OleDB.
    ''' </summary>
    Private Shared Function TranslateQueryForSQLite(query As String) As String

        Return query

    End Function

    ''' <summary>
    ''' Wraps a value in single quotes for inline SQL, and Nothing becomes ''. Single quotes are
    ''' doubled for every backend; on MySQL, backslashes are doubled first. Examples: O'Brien
    ''' becomes 'O''Brien', and on MySQL a\b becomes 'a\\b'. GetDbType is read here, so this also
    ''' needs a request.
    ''' </summary>
    Private Shared Function QuoteLiteral(value As String) As String
        Dim escaped As String = If(value, "")
        If GetDbType() = dbTypes.MySQL Then escaped = escaped.Replace("\", "\\")
        escaped = escaped.Replace("'", "''")
        Return String.Format("'{0}'", escaped)
    End Function

#End Region

#Region "Select"

    ''' <summary>
    ''' limit is passed on as a string. The default 0 yields no LIMIT clause, while 5 yields " LIMIT
    ''' 5".
    ''' </summary>
    Public Shared Function SELECT_FROM_TABLE(tableName As String, Optional condition As String = "", Optional limit As Integer = 0) As DataTable
        Return GetDataTable(QUERY_SELECT_FROM_TABLE(tableName, condition, limit))
    End Function
    ''' <summary>
    ''' The form the C# queries call with a dbTypes: the connection's own type builds the query.
    ''' </summary>
    Public Shared Function SELECT_FROM_TABLE(tableName As String, condition As String, dbType As dbTypes) As DataTable
        Return GetDataTable(QUERY_SELECT_FROM_TABLE(tableName, condition))
    End Function
    ''' <summary>
    ''' Example: ("t", "a, b", "name", OrderBY.DESC, "x=1", 5) builds "SELECT a, b FROM t WHERE x=1
    ''' ORDER BY name DESC LIMIT 5".
    ''' </summary>
    Public Shared Function SELECT_FROM_TABLE(tableName As String, columns As String, orderByColumn As String, orderBy As OrderBY, Optional condition As String = "", Optional limit As Integer = 0) As DataTable
        Return GetDataTable(QUERY_SELECT_FROM_TABLE(tableName, columns, orderByColumn, orderBy, condition, limit))
    End Function
    ''' <summary>
    ''' The two numbers become "index,length", which QUERY_SELECT_FROM_TABLE emits as " LIMIT index,
    ''' length". For example, (20, 10) reads ten rows after skipping twenty.
    ''' </summary>
    Public Shared Function SELECT_FROM_TABLE(tableName As String, columns As String, orderByColumn As String, orderBy As OrderBY, condition As String, limitIndex As Integer, limitLength As Integer) As DataTable
        Return GetDataTable(QUERY_SELECT_FROM_TABLE(tableName, columns, orderByColumn, orderBy, condition, String.Format("{0},{1}", limitIndex, limitLength)))
    End Function

    ''' <summary>
    ''' Returns the table's columns with no rows, and a missing table makes it throw. The CheckDB
    ''' classes use it to see which columns exist.
    ''' </summary>
    Public Shared Function SELECT_FROM_TABLE_LIMIT_0(tableName As String) As DataTable
        Return GetDataTable(String.Format("SELECT * FROM {0} LIMIT 0", tableName))
    End Function
    ''' <summary>
    ''' NewRow gives a row with the table's schema that is not added to any table.
    ''' </summary>
    Public Shared Function SELECT_EMPTY_ROW_FROM_TABLE(tableName As String) As DataRow
        Return SELECT_FROM_TABLE_LIMIT_0(tableName).NewRow
    End Function
    ''' <summary>
    ''' Returns the first row matching conditions, or Nothing when none match. The row stays
    ''' attached to its DataTable.
    ''' </summary>
    Public Shared Function SELECT_ROW_FROM_TABLE(tableName As String, conditions As String, useOnlyConditions As Boolean) As DataRow

        Dim rData As DataRow = Nothing
        Dim DT As DataTable
        Dim query As String

        query = QUERY_SELECT_FROM_TABLE(tableName, conditions)

        DT = GetDataTable(query)
        If DT.Rows.Count > 0 Then
            rData = DT.Rows(0)
        End If

        Return rData

    End Function
    Public Shared Function SELECT_ROW_FROM_TABLE(tableName As String, conditionValue As String, Optional conditionField As String = "GUID", Optional moreConditions As String = "") As DataRow

        Dim rData As DataRow = Nothing
        Dim DT As DataTable
        Dim query As New StringBuilder

        ' The value is quoted unless it is numeric and the field name lacks "guid". Examples:
        ' ("users", "42", "id") gives id=42, ("users", "42") gives GUID='42', and ("users", "abc",
        ' "name") gives name='abc'. Or evaluates both sides, so conditionField must not be
        ' Nothing.
        If Not IsNumeric(conditionValue) Or conditionField.ToLower.IndexOf("guid") > -1 Then conditionValue = QuoteLiteral(conditionValue)

        query.AppendFormat("SELECT * FROM {0} WHERE {1}={2}", tableName, conditionField, conditionValue)
        ' VB string comparison treats Nothing as "", so both Nothing and "" skip the extra
        ' condition. moreConditions is appended as raw SQL.
        If moreConditions > "" Then
            query.AppendFormat(" AND {0}", moreConditions)
        End If
        DT = GetDataTable(query.ToString)

        If DT.Rows.Count > 0 Then
            rData = DT.Rows(0)
        End If

        Return rData

    End Function

    ''' <summary>
    ''' Counts matching rows. The scalar passes through Common.NotNullValue with Integer as the
    ''' target type.
    ''' </summary>
    Public Shared Function SELECT_COUNT_FROM_TABLE(tableName As String, condition As String) As Integer

        Dim query As New StringBuilder

        query.AppendFormat("SELECT COUNT(*) FROM {0}", tableName)
        If condition > "" Then
            query.AppendFormat(" WHERE {0}", condition)
        End If

        Return Common.NotNullValue(GetScalar(query), GetType(Integer))

    End Function

    ''' <summary>
    ''' fieldName is inserted as written. On SQLite, GetScalar converts the result to a Date when
    ''' fieldName contains "date" or "timestamp", before NotNullValue sees it.
    ''' </summary>
    Public Shared Function SELECT_SCALAR_FROM_TABLE(tableName As String, fieldName As String, condition As String, fieldType As Type) As Object

        Dim query As New StringBuilder

        query.AppendFormat("SELECT {0} FROM {1}", fieldName, tableName)
        If condition > "" Then
            query.AppendFormat(" WHERE {0}", condition)
        End If

        Return Common.NotNullValue(GetScalar(query), fieldType)

    End Function
    Public Shared Function SELECT_SCALAR_FROM_TABLE(query As String, fieldType As Type) As Object

        Return Common.NotNullValue(GetScalar(query), fieldType)

    End Function

#End Region

#Region "Delete"

    ''' <summary>
    ''' Deletes rows whose GUIDField equals GUID, quoting by the same rule as SELECT_ROW_FROM_TABLE.
    ''' It returns ExecuteCommand's result, which is True only for a non-zero affected-row count, so
    ''' deleting a key that doesn't exist returns False.
    ''' </summary>
    Public Shared Function DELETE_FROM_TABLE(tableName As String, GUID As String, Optional GUIDField As String = "GUID") As Boolean

        Dim query As New StringBuilder

        If Not IsNumeric(GUID) Or GUIDField.ToLower.IndexOf("guid") > -1 Then GUID = QuoteLiteral(GUID)
        query.AppendFormat("DELETE FROM {0} WHERE {1}={2}", tableName, GUIDField, GUID)

        ' The log row is written before the delete runs, through its own connection. A logging
        ' failure is swallowed inside WRITE_DB_LOG and doesn't stop the delete.
        If _writeDbLogs Then WRITE_DB_LOG("", _callerFunction, tableName, query.ToString)

        Return ExecuteCommand(query)

    End Function
    ''' <summary>
    ''' condition follows WHERE as is, so it must be non-empty SQL; an empty builder would leave a
    ''' bare WHERE.
    ''' </summary>
    Public Shared Function DELETE_FROM_TABLE(tableName As String, condition As System.Text.StringBuilder) As Boolean

        Dim query As New StringBuilder

        query.AppendFormat("DELETE FROM {0} WHERE {1}", tableName, condition)

        If _writeDbLogs Then WRITE_DB_LOG("", _callerFunction, tableName, query.ToString)

        Return ExecuteCommand(query)

    End Function
    ''' <summary>
    ''' Removes every row and keeps the table. Returns True only if at least one row was deleted.
    ''' </summary>
    Public Shared Function CLEAR_TABLE(tableName As String) As Boolean

        Dim query As New StringBuilder

        query.AppendFormat("DELETE FROM {0}", tableName)
        If _writeDbLogs Then WRITE_DB_LOG("", _callerFunction, tableName, query.ToString)

        Return ExecuteCommand(query)

    End Function

    Public Shared Function DROP_TABLE(tableName As String) As Boolean

        Dim query As New StringBuilder

        query.AppendFormat("DROP TABLE `{0}`", tableName)
        If _writeDbLogs Then WRITE_DB_LOG("", _callerFunction, tableName, query.ToString)

        Return ExecuteCommand(query)

    End Function

#End Region

#Region "Logs"

    ''' <summary>
    ''' Pairs a column with a TEMP_COL_ name so a Double column can be replaced by a DateTime one.
    ''' This is needed because a DataColumn's type can't be changed once it holds data. Example:
    ''' "createdDate" gets "TEMP_COL_createdDate".
    ''' </summary>
    Private Class TempDataColumn
        Public ColName As String
        Public TempColName As String

        Public Sub New(inColName As String)
            Me.ColName = inColName
            Me.TempColName = String.Format("TEMP_COL_{0}", inColName)
        End Sub

    End Class

    ''' <summary>
    ''' Writes one row to _dbLogsTableName, keyed by a fresh Common.NewGUID(32) value. With
    ''' forceInsert False, SaveRow first selects that key, finds nothing and takes the insert path.
    ''' Any exception ends in the Catch, and the function then returns its default, False.
    ''' </summary>
    Private Shared Function WRITE_DB_LOG(agentGUID As String, callerFunction As String, dbTable As String, sqlQuery As String) As Boolean

        Try

            Dim arrFV As New ArrayList
            Dim logId As String = Common.NewGUID(32)
            arrFV.Add(New FieldValue("GUID", logId))
            arrFV.Add(New FieldValue("agentGUID", agentGUID))
            arrFV.Add(New FieldValue("callerFunction", callerFunction))
            arrFV.Add(New FieldValue("dbTable", dbTable))
            arrFV.Add(New FieldValue("sqlQuery", sqlQuery))
            Return SaveRow(_dbLogsTableName, arrFV, "GUID", logId, False)
        Catch ex As Exception

        End Try

    End Function

#End Region

#Region "Generic"

    ''' <summary>
    ''' A column name with its value, as consumed by SetRowValues. The constructor calls GetDbType,
    ''' so a FieldValue can only be built during a request.
    ''' </summary>
    Public Class FieldValue
        Public ColumnName As String
        Public Value As Object

        Public Sub New(inColumnName As String, inValue As Object)
            ColumnName = inColumnName
            Dim colName As String = ColumnName.ToLower
            ' On SQLite, some columns get date handling: those whose lowercased name contains
            ' "timestamp" or "date", or is create_dt or mod_dt. DBNull becomes the Date
            ' 12/31/1899, and a Date becomes a Julian number. Example: ("changedDate", a Date)
            ' stores a Double, and ("mod_dt", DBNull) stores 12/31/1899, which SetRowValues turns
            ' to Julian for a Double column. Other backends keep the value as given.
            If GetDbType() = dbTypes.SQLite Then
                If colName.IndexOf("timestamp") > -1 Or colName.IndexOf("date") > -1 Or colName = "create_dt" Or colName = "mod_dt" Then
                    If inValue Is DBNull.Value Then
                        Dim zeroDate As Date = #12/31/1899#
                        inValue = zeroDate
                    ElseIf TypeOf inValue Is Date Then
                        inValue = Converts.DateToJulian(inValue)
                    End If
                End If
            End If
            Value = inValue
        End Sub

    End Class

    ''' <summary>
    ''' Runs the query on the session's backend and normalizes the result. Only MySQL, OleDB and
    ''' SQLite have a branch. Any other type leaves DT Nothing, and the next statement throws
    ''' NullReferenceException.
    ''' </summary>
    Public Shared Function GetDataTable(query As String) As DataTable

        Dim DT As DataTable = Nothing
        Dim dbType As dbTypes = GetDbType()

        Select Case dbType
            Case dbTypes.MySQL
                DT = MySQL.GetDataTable(query)
            Case dbTypes.OleDB
                DT = OleDB.GetDataTable(TranslateQueryForOleDB(query))
            Case dbTypes.SQLite
                DT = SQLite.GetDataTable(TranslateQueryForSQLite(query))
        End Select

        Dim cols As DataColumnCollection = DT.Columns
        Dim tempCols As New ArrayList

        ' On SQLite, dates come back as Double Julian numbers. Double columns whose lowercased
        ' name contains "timestamp" or "date", or is lastlogin or validuntil, are queued for
        ' conversion. Each queued column gets a DateTime companion column.
        If dbType = dbTypes.SQLite Then
            For Each col As DataColumn In cols
                If col.DataType Is GetType(Double) Then
                    If col.ColumnName.ToLower.IndexOf("timestamp") > -1 Or col.ColumnName.ToLower.IndexOf("date") > -1 Or col.ColumnName.ToLower = "lastlogin" Or col.ColumnName.ToLower = "validuntil" Then
                        tempCols.Add(New TempDataColumn(col.ColumnName))
                    End If
                End If
            Next

            For Each tempCol As TempDataColumn In tempCols
                DT.Columns.Add(New DataColumn(tempCol.TempColName, GetType(DateTime)))
            Next
        End If

        ' Each cell goes through Common.NotNullValue for its column type. For a queued SQLite
        ' column, the companion is filled from Converts.JulianToDate in the same pass. cols is the
        ' live collection, so the companions just added are visited too.
        For Each row As DataRow In DT.Rows
            For Each col As DataColumn In cols
                row(col.ColumnName) = Common.NotNullValue(row(col.ColumnName), col.DataType)
                If dbType = dbTypes.SQLite And col.DataType Is GetType(Double) And tempCols.Count > 0 Then
                    For Each tempCol As TempDataColumn In tempCols
                        If tempCol.ColName = col.ColumnName Then
                            row(tempCol.TempColName) = Converts.JulianToDate(row(col.ColumnName))
                        End If
                    Next
                End If
            Next
        Next

        ' The Double column is removed and its companion takes its name, so callers see a DateTime
        ' under the original name. The renamed column moves to the end: (GUID, createdDate, name)
        ' becomes (GUID, name, createdDate).
        For Each tempCol As TempDataColumn In tempCols
            DT.Columns.Remove(tempCol.ColName)
            DT.Columns(tempCol.TempColName).ColumnName = tempCol.ColName
        Next

        Return DT

    End Function
    ''' <summary>
    ''' Returns the first row of GetDataTable's result, or Nothing for an empty result. The row
    ''' stays attached to its table.
    ''' </summary>
    Public Shared Function GetDataRow(query As String) As DataRow

        Dim DR As DataRow = Nothing
        Dim DT As DataTable = GetDataTable(query)

        If DT.Rows.Count > 0 Then
            DR = DT.Rows(0)

            Dim cols As DataColumnCollection = DT.Columns
            Dim tempCols As New ArrayList
            Dim dbType As dbTypes = GetDbType()
            If dbType = dbTypes.SQLite Then
                For Each col As DataColumn In cols
                    If col.DataType Is GetType(Double) Then
                        If col.ColumnName.ToLower.IndexOf("timestamp") > -1 Or col.ColumnName.ToLower.IndexOf("date") > -1 Then
                            tempCols.Add(New TempDataColumn(col.ColumnName))
                        End If
                    End If
                Next

                For Each tempCol As TempDataColumn In tempCols
                    DT.Columns.Add(New DataColumn(tempCol.TempColName, GetType(DateTime)))
                Next
            End If

            For Each col As DataColumn In cols
                DR(col.ColumnName) = Common.NotNullValue(DR(col.ColumnName), col.DataType)
                If dbType = dbTypes.SQLite And col.DataType Is GetType(Double) And tempCols.Count > 0 Then
                    For Each tempCol As TempDataColumn In tempCols
                        If tempCol.ColName = col.ColumnName Then
                            DR(tempCol.TempColName) = Converts.JulianToDate(DR(col.ColumnName))
                        End If
                    Next
                End If
            Next

            For Each tempCol As TempDataColumn In tempCols
                DT.Columns.Remove(tempCol.ColName)
                DT.Columns(tempCol.TempColName).ColumnName = tempCol.ColName
            Next

        End If

        Return DR

    End Function
    ''' <summary>
    ''' Dispatches a single-value query; types without a branch return Nothing.
    ''' </summary>
    Public Shared Function GetScalar(query As String) As Object

        Dim obj As Object = Nothing

        Select Case GetDbType()
            Case dbTypes.MySQL
                obj = MySQL.GetScalar(query)
            Case dbTypes.OleDB
                obj = OleDB.GetScalar(TranslateQueryForOleDB(query))
            Case dbTypes.SQLite
                obj = SQLite.GetScalar(TranslateQueryForSQLite(query))
        End Select

        Return obj

    End Function
    ''' <summary>
    ''' Collects the first column of every row. Types without a branch return Nothing rather than an
    ''' empty list.
    ''' </summary>
    Public Shared Function GetArrayList(query As String) As ArrayList

        Dim AL As ArrayList = Nothing

        Select Case GetDbType()
            Case dbTypes.MySQL
                AL = MySQL.GetArrayList(query)
            Case dbTypes.OleDB
                AL = OleDB.GetArrayList(TranslateQueryForOleDB(query))
            Case dbTypes.SQLite
                AL = SQLite.GetArrayList(TranslateQueryForSQLite(query))
        End Select

        Return AL

    End Function
    ''' <summary>
    ''' Returns True when the statement reports a non-zero affected-row count. Types without a
    ''' branch return False.
    ''' </summary>
    Public Shared Function ExecuteCommand(query As String) As Boolean

        Dim res As Boolean = False

        Select Case GetDbType()
            Case dbTypes.MySQL
                res = MySQL.ExecuteCommand(query)
            Case dbTypes.OleDB
                res = OleDB.ExecuteCommand(TranslateQueryForOleDB(query))
            Case dbTypes.SQLite
                res = SQLite.ExecuteCommand(TranslateQueryForSQLite(query))
        End Select

        Return res

    End Function

    ''' <summary>
    ''' Inserts or updates one row keyed on guidField = guidValue through the backend's SaveRow.
    ''' Rows here are an ArrayList of FieldValue. That SetRowValues path requires every named column
    ''' to exist.
    ''' </summary>
    Public Shared Function SaveRow(tableName As String, fieldValues As ArrayList, guidField As String, guidValue As Object, forceInsert As Boolean) As Boolean

        Dim res As Boolean = False
        Dim dbType As dbTypes = GetDbType()

        Select Case dbType
            Case dbTypes.MySQL
                res = MySQL.SaveRow(dbType, tableName, fieldValues, guidField, guidValue, forceInsert)
            Case dbTypes.OleDB
                res = OleDB.SaveRow(dbType, tableName, fieldValues, guidField, guidValue, forceInsert)
            Case dbTypes.SQLite
                res = SQLite.SaveRow(dbType, tableName, fieldValues, guidField, guidValue, forceInsert)
        End Select

        Return res

    End Function
    ''' <summary>
    ''' Same as the ArrayList form, except that its SetRowValues path skips FieldValue entries
    ''' naming columns the table lacks.
    ''' </summary>
    Public Shared Function SaveRow(tableName As String, fieldValues As List(Of FieldValue), guidField As String, guidValue As Object, forceInsert As Boolean) As Boolean

        Dim res As Boolean = False
        Dim dbType As dbTypes = GetDbType()

        Select Case dbType
            Case dbTypes.MySQL
                res = MySQL.SaveRow(dbType, tableName, fieldValues, guidField, guidValue, forceInsert)
            Case dbTypes.OleDB
                res = OleDB.SaveRow(dbType, tableName, fieldValues, guidField, guidValue, forceInsert)
            Case dbTypes.SQLite
                res = SQLite.SaveRow(dbType, tableName, fieldValues, guidField, guidValue, forceInsert)
        End Select

        Return res

    End Function
    ''' <summary>
    ''' Inserts many rows in one adapter Update. Each element of insertTableRows is one row, given
    ''' as a List(Of FieldValue) or an ArrayList of FieldValue. countUpdates receives the number of
    ''' rows written.
    ''' </summary>
    Public Shared Function SaveMultiRow(tableName As String, insertTableRows As ArrayList, guidField As String, guidFieldType As Type, Optional ByRef countUpdates As Integer = 0) As Boolean

        Dim res As Boolean = False
        Dim dbType As dbTypes = GetDbType()

        Select Case dbType
            Case dbTypes.MySQL
                res = MySQL.SaveMultiRows(dbType, tableName, insertTableRows, guidField, guidFieldType, countUpdates)
            Case dbTypes.OleDB
                res = OleDB.SaveMultiRows(dbType, tableName, insertTableRows, guidField, guidFieldType, countUpdates)
            Case dbTypes.SQLite
                res = SQLite.SaveMultiRows(dbType, tableName, insertTableRows, guidField, guidFieldType, countUpdates)
        End Select

        Return res

    End Function
    ''' <summary>
    ''' Turns every property TypeDescriptor lists for T into a FieldValue named after the property,
    ''' then saves through the List path. Properties with no matching column are therefore skipped.
    ''' Example: a T with Name and Age yields FieldValue("Name", …) and FieldValue("Age", …).
    ''' </summary>
    Public Shared Function SaveRow(Of T)(tableName As String, obj As T, guidField As String, guidValue As Object, forceInsert As Boolean) As Boolean

        Dim res As Boolean = False
        Dim dbType As dbTypes = GetDbType()

        Dim flds As New List(Of FieldValue)
        Dim props As System.ComponentModel.PropertyDescriptorCollection = System.ComponentModel.TypeDescriptor.GetProperties(GetType(T))

        For Each prop As System.ComponentModel.PropertyDescriptor In props
            flds.Add(New FieldValue(prop.Name, prop.GetValue(obj)))
        Next

        Select Case dbType
            Case dbTypes.MySQL
                res = MySQL.SaveRow(dbType, tableName, flds, guidField, guidValue, forceInsert)
            Case dbTypes.OleDB
                res = OleDB.SaveRow(dbType, tableName, flds, guidField, guidValue, forceInsert)
            Case dbTypes.SQLite
                res = SQLite.SaveRow(dbType, tableName, flds, guidField, guidValue, forceInsert)
        End Select

        Return res

    End Function

#Region "Private methods"
    ''' <summary>
    ''' Fills DT for the adapter's Update. When no row matched the key, or when forceInsert is set,
    ''' a new row is built and added; otherwise every fetched row is updated in place. With
    ''' forceInsert any fetched rows stay unchanged, so Update only inserts.
    ''' </summary>
    Private Shared Sub SetRowValues(ByRef DT As DataTable, dbType As dbTypes, tableName As String, forceInsert As Boolean, fieldValues As ArrayList, guidField As String, guidValue As Object)
        If DT.Rows.Count = 0 Or forceInsert Then

            Dim DR As DataRow = DT.NewRow
            Dim colType As Type
            For Each col As DataColumn In DT.Columns
                colType = col.DataType
                Select Case col.ColumnName.ToLower
                    ' For the key column, a string key takes guidValue, or a new
                    ' Common.NewGUID(32) value when guidValue is empty or forceInsert is set. A
                    ' non-string key, such as an auto-increment integer, is made nullable so the
                    ' row can be sent without a value.
                    Case guidField.ToLower
                        If colType Is GetType(String) Then
                            If guidValue = "" Or forceInsert Then guidValue = Common.NewGUID(32)
                            DR(col) = guidValue
                        Else
                            col.AllowDBNull = True
                        End If
                    ' Creation and change stamps get the current time as a Date, or as a Julian
                    ' number when the column is Double, as on SQLite.
                    Case "createddate", "changeddate"
                        If colType Is GetType(Date) Then
                            DR(col) = Now
                        ElseIf colType Is GetType(Double) Then
                            DR(col) = Converts.DateToJulian(Now)
                        End If
                    ' On MySQL the column is made nullable and left empty, so the row can be sent
                    ' without a value. On SQLite it gets the current Julian time, and on OleDB it
                    ' is not touched.
                    Case "robotimestamp"
                        If dbType = dbTypes.MySQL Then
                            col.AllowDBNull = True
                        ElseIf dbType = dbTypes.SQLite Then
                            DR(col) = Converts.DateToJulian(Now)
                        End If
                    Case Else
                        ' Every other column passes through Common.NotNullValue for its type, so
                        ' the new row doesn't start out with DBNull.
                        DR(col) = Common.NotNullValue(DR(col), colType)
                End Select
            Next
            ' Caller values are applied after the defaults and overwrite them, and a Date headed
            ' for a Double column is converted to Julian first. DT.Columns(colName) is used
            ' without a check, so a name the table lacks throws NullReferenceException.
            For Each fv As FieldValue In fieldValues
                Dim colName As String = fv.ColumnName
                Dim colVal As Object = fv.Value
                If TypeOf colVal Is Date And DT.Columns(colName).DataType Is GetType(Double) Then
                    colVal = Converts.DateToJulian(colVal)
                End If
                colVal = Common.NotNullValue(colVal, DT.Columns(colName).DataType)
                If fv.ColumnName.ToLower = guidField.ToLower Then
                    If DT.Columns(colName).DataType Is GetType(String) Then
                        ' A supplied string key that is empty, or already present in the table, is
                        ' replaced by a new GUID. A forced insert of an existing row's values
                        ' therefore inserts a copy rather than clashing on the key. The lookup
                        ' runs its own COUNT query.
                        If colVal = "" OrElse SELECT_COUNT_FROM_TABLE(tableName, String.Format("{0}={1}", guidField, QuoteLiteral(colVal))) > 0 Then
                            colVal = Common.NewGUID(32)
                        End If
                    End If
                End If
                DR(colName) = colVal
            Next

            DT.Rows.Add(DR)

        Else

            ' Update path: each fetched row, normally the one matched by the key, gets the
            ' caller's values, converted as above.
            For Each row As DataRow In DT.Rows
                Dim robotTimestampFieldPresent As Boolean = False

                For Each fv As FieldValue In fieldValues
                    Dim fieldType As Type = DT.Columns(fv.ColumnName).DataType
                    Dim colVal As Object = fv.Value
                    If TypeOf colVal Is Date And fieldType Is GetType(Double) Then
                        colVal = Converts.DateToJulian(colVal)
                    End If
                    row(fv.ColumnName) = Common.NotNullValue(colVal, fieldType)
                    If fv.ColumnName.ToLower = "robotimestamp" Then robotTimestampFieldPresent = True
                Next

                ' changeddate is always refreshed, and robotimestamp too unless the caller
                ' supplied it. The value is Now on MySQL, the current Julian time on SQLite, and
                ' Nothing on OleDB. IIf evaluates both branches, so DateToJulian(Now) runs on
                ' every backend.
                Dim tmstp As Object = IIf(dbType = dbTypes.MySQL, Now, IIf(dbType = dbTypes.SQLite, Converts.DateToJulian(Now), Nothing))
                If DT.Columns.Contains("changeddate") Then row("changeddate") = tmstp
                If Not robotTimestampFieldPresent And DT.Columns.Contains("robotimestamp") Then row("robotimestamp") = tmstp

            Next

        End If
    End Sub
    ''' <summary>
    ''' Same as the ArrayList overload, except that FieldValue entries naming columns DT lacks are
    ''' skipped, in both the insert and the update path.
    ''' </summary>
    Private Shared Sub SetRowValues(ByRef DT As DataTable, dbType As dbTypes, tableName As String, forceInsert As Boolean, fieldValues As List(Of FieldValue), guidField As String, guidValue As Object)
        If DT.Rows.Count = 0 Or forceInsert Then

            Dim DR As DataRow = DT.NewRow
            Dim colType As Type
            For Each col As DataColumn In DT.Columns
                colType = col.DataType
                Select Case col.ColumnName.ToLower
                    Case guidField.ToLower
                        If colType Is GetType(String) Then
                            If guidValue = "" Or forceInsert Then guidValue = Common.NewGUID(32)
                            DR(col) = guidValue
                        Else
                            col.AllowDBNull = True
                        End If
                    Case "createddate", "changeddate"
                        If colType Is GetType(Date) Then
                            DR(col) = Now
                        ElseIf colType Is GetType(Double) Then
                            DR(col) = Converts.DateToJulian(Now)
                        End If
                    Case "robotimestamp"
                        If dbType = dbTypes.MySQL Then
                            col.AllowDBNull = True
                        ElseIf dbType = dbTypes.SQLite Then
                            DR(col) = Converts.DateToJulian(Now)
                        End If
                    Case Else
                        DR(col) = Common.NotNullValue(DR(col), colType)
                End Select
            Next
            For Each fv As FieldValue In fieldValues
                Dim colName As String = fv.ColumnName
                Dim colVal As Object = fv.Value
                If DT.Columns(colName) Is Nothing Then Continue For
                If TypeOf colVal Is Date And DT.Columns(colName).DataType Is GetType(Double) Then
                    colVal = Converts.DateToJulian(colVal)
                End If
                colVal = Common.NotNullValue(colVal, DT.Columns(colName).DataType)
                If fv.ColumnName.ToLower = guidField.ToLower Then
                    If DT.Columns(colName).DataType Is GetType(String) Then
                        If colVal = "" OrElse SELECT_COUNT_FROM_TABLE(tableName, String.Format("{0}={1}", guidField, QuoteLiteral(colVal))) > 0 Then
                            colVal = Common.NewGUID(32)
                        End If
                    End If
                End If
                DR(colName) = colVal
            Next

            DT.Rows.Add(DR)

        Else

            For Each row As DataRow In DT.Rows
                Dim robotTimestampFieldPresent As Boolean = False
                For Each fv As FieldValue In fieldValues
                    Dim colName As String = fv.ColumnName
                    If DT.Columns(colName) Is Nothing Then Continue For
                    Dim fieldType As Type = DT.Columns(colName).DataType
                    Dim colVal As Object = fv.Value
                    If TypeOf colVal Is Date And fieldType Is GetType(Double) Then
                        colVal = Converts.DateToJulian(colVal)
                    End If
                    row(colName) = Common.NotNullValue(colVal, fieldType)
                    If colName.ToLower = "robotimestamp" Then robotTimestampFieldPresent = True
                Next

                Dim tmstp As Object = IIf(dbType = dbTypes.MySQL, Now, IIf(dbType = dbTypes.SQLite, Converts.DateToJulian(Now), Nothing))
                If DT.Columns.Contains("changeddate") Then row("changeddate") = tmstp
                If Not robotTimestampFieldPresent And DT.Columns.Contains("robotimestamp") Then row("robotimestamp") = tmstp

            Next

        End If
    End Sub

#End Region

#End Region

#Region "StringBuilder override"

    ''' <summary>
    ''' These overloads take the StringBuilder a query was built in, convert it to String and call
    ''' the String form.
    ''' </summary>
    Public Shared Function GetDataTable(query As StringBuilder) As DataTable
        Return GetDataTable(query.ToString)
    End Function
    Public Shared Function GetScalar(query As StringBuilder) As Object
        Return GetScalar(query.ToString)
    End Function
    Public Shared Function GetArrayList(query As StringBuilder) As ArrayList
        Return GetArrayList(query.ToString)
    End Function
    Public Shared Function ExecuteCommand(query As StringBuilder) As Boolean
        Return ExecuteCommand(query.ToString)
    End Function

#End Region

    ''' <summary>
    ''' Builds "SELECT * FROM table [WHERE condition] [LIMIT …]". limit may be one number, emitted
    ''' only when greater than 0, or "offset,count", emitted as " LIMIT offset, count"; any other
    ''' form is dropped. Examples: "5" gives " LIMIT 5", "0" gives nothing, "10,20" gives " LIMIT
    ''' 10, 20", and "1,2,3" gives nothing.
    ''' </summary>
    Private Shared Function QUERY_SELECT_FROM_TABLE(tableName As String, Optional condition As String = "", Optional limit As String = "") As String

        Dim query As New StringBuilder
        query.AppendFormat("SELECT * FROM {0}", tableName)
        If condition > "" Then
            query.AppendFormat(" WHERE {0}", condition)
        End If

        If limit > "" Then
            Dim limitA() As String = Split(limit, ",")

            If limitA.Length = 1 Then
                If IsNumeric(limitA(0)) AndAlso CInt(limitA(0)) > 0 Then
                    query.AppendFormat(" LIMIT {0}", limit)
                End If
            ElseIf limitA.Length = 2 Then
                query.AppendFormat(" LIMIT {0}, {1}", limitA(0), limitA(1))
            End If
        End If

        Return query.ToString

    End Function
    ''' <summary>
    ''' Works like the other overload, plus a column list and ORDER BY. ORDER BY is added only when
    ''' orderBy isn't NotSet and orderByColumn is non-empty. The direction comes from Enum.GetName,
    ''' which gives an unambiguous answer for ASC and DESC because only NotSet has an alias.
    ''' </summary>
    Private Shared Function QUERY_SELECT_FROM_TABLE(tableName As String, columns As String, orderByColumn As String, orderBy As OrderBY, Optional condition As String = "", Optional limit As String = "") As String

        Dim query As New StringBuilder
        query.AppendFormat("SELECT {0} FROM {1}", columns, tableName)
        If condition > "" Then
            query.AppendFormat(" WHERE {0}", condition)
        End If

        If orderBy <> OrderBY.NotSet And orderByColumn > "" Then
            query.AppendFormat(" ORDER BY {0} {1}", orderByColumn, [Enum].GetName(GetType(OrderBY), orderBy))
        End If

        If limit > "" Then
            Dim limitA() As String = Split(limit, ",")

            If limitA.Length = 1 Then
                If IsNumeric(limitA(0)) AndAlso CInt(limitA(0)) > 0 Then
                    query.AppendFormat(" LIMIT {0}", limit)
                End If
            ElseIf limitA.Length = 2 Then
                query.AppendFormat(" LIMIT {0}, {1}", limitA(0), limitA(1))
            End If
        End If

        Return query.ToString

    End Function

    ''' <summary>
    ''' Makes sure a table exists with the given fields, using the CheckDB of the session's backend.
    ''' tableFields must hold that CheckDB's own TableField structures, because each CheckTable
    ''' casts every element to its TableField type.
    ''' </summary>
    Public Shared Sub CheckDBTable(tableName As String, tableFields As ArrayList)

        Dim dbType As dbTypes = GetDbType()
        Select Case dbType
            Case dbTypes.MySQL
                MySQL.CheckDB.CheckTable(tableName, tableFields)
            Case dbTypes.OleDB
                OleDB.CheckDB.CheckTable(tableName, tableFields)
            Case dbTypes.SQLite
                SQLite.CheckDB.CheckTable(tableName, tableFields)
        End Select

    End Sub

    ''' <summary>
    ''' MySQL backend. Its query helpers open a fresh connection from GetDbConnection on each call
    ''' and close it afterwards. Row saves go through a data adapter, and CheckDB keeps the schema
    ''' up to date.
    ''' </summary>
    Public Class MySQL

        Public Class CheckDB

            ''' <summary>
            ''' Parsed server version. For MariaDB servers, their own version is also kept in the
            ''' MariaDb fields.
            ''' </summary>
            Private Class MySqlServerVersion

                Friend Property MajorVersion As Integer
                Friend Property MinorVersion As Integer
                Friend Property PatchVersion As Integer
                Friend Property IsMariaDB As Boolean
                Friend Property MariaDbMajorVersion As Integer
                Friend Property MariaDbMinorVersion As Integer
                Friend Property MariaDbPatchVersion As Integer

            End Class

            ''' <summary>
            ''' Column definition consumed by SetField. addAfterField places an added column with
            ''' AFTER, and allowNull skips NOT NULL and the derived default. defaultValue is quoted
            ''' into a DEFAULT clause, and isAutoIncrement takes precedence over any default.
            ''' </summary>
            Public Structure TableField
                Public fieldName As String
                Public fieldType As FieldType
                Public addAfterField As String
                Public allowNull As Boolean
                Public defaultValue As String
                Public isPrimaryKey As Boolean
                Public isAutoIncrement As Boolean

                Public Sub New(inFieldName As String, inFieldType As FieldType, Optional inAddAfterField As String = "", Optional inAllowNull As Boolean = False, Optional inDefaultValue As String = "", Optional inIsPrimaryKey As Boolean = False, Optional inIsAutoIncrement As Boolean = False)
                    Me.fieldName = inFieldName
                    Me.fieldType = inFieldType
                    Me.addAfterField = inAddAfterField
                    Me.allowNull = inAllowNull
                    Me.defaultValue = inDefaultValue
                    Me.isPrimaryKey = inIsPrimaryKey
                    Me.isAutoIncrement = inIsAutoIncrement
                End Sub

            End Structure

            ''' <summary>
            ''' Each name encodes an SQL type: GetFieldType splits it on "_" into type, length and
            ''' modifier. For example, varchar_255 becomes VARCHAR(255) and tinyint_1_unsigned
            ''' becomes TINYINT(1) UNSIGNED. The members from tinyint_1_unsigned through double form
            ''' the contiguous range SetField uses for its numeric default.
            ''' </summary>
            Public Enum FieldType
                varchar_2
                varchar_3
                varchar_12
                varchar_17
                varchar_20
                varchar_32
                varchar_40
                varchar_255
                tinyint_1_unsigned
                tinyint_2
                smallint_1_unsigned
                smallint_2_unsigned
                smallint_3_unsigned
                smallint_4_unsigned
                smallint_5_unsigned
                smallint_6_unsigned
                int_10_unsigned
                int_11
                bigint_20
                [double]
                timestamp
                [date]
                datetime
                text
                mediumtext
                blob
                mediumblob
                longblob
                longtext

                ' The names 003's table lists use, each the type of what its columns hold.
                ' GetFieldType reads the first declared name of a value, so these stay after the types.
                _ID_ = varchar_40
                _Link_ = varchar_40
                _String_ = varchar_255
                _String_Max_ = mediumtext
                _Int16_ = int_11
                _Int_ = int_11
                _Int64_ = bigint_20
                _Bool_ = tinyint_1_unsigned
                _Float_ = [double]
                _Date_ = [date]
                _DateTime_ = datetime
                _TimeStamp_ = timestamp
                BIGBINARY = mediumblob
                largeblob = longblob
                BLOBTEXT = text
                bool_ = tinyint_1_unsigned
                [BOOLEAN] = tinyint_1_unsigned
                [CHAR] = varchar_40
                CharGUID = varchar_40
                DATETIME_P = datetime
                double_ = [double]
                EnumInt = int_11
                EnumInt64 = bigint_20
                GUID = varchar_40
                Int = int_11
                Int64 = bigint_20
                INT_P = int_11
                INT_UNSIGNED_P = int_10_unsigned
                [INTEGER] = int_11
                KOMMAZAHL = [double]
                LONG_UNSIGNED = int_10_unsigned
                LongInt = int_11
                MediumInt = int_11
                number8 = varchar_40
                number16 = int_11
                number24 = int_11
                number32 = int_11
                number64 = bigint_20
                STRING_CI = varchar_255
                STRING_P = varchar_255
                STRING_UNICODE = varchar_255
                TEXT_UNICODE = text
                unsigned32 = int_10_unsigned
                UnsignedInt = int_10_unsigned
                VarChar128 = varchar_255
                VarChar255 = varchar_255
                varchar_512 = varchar_255

            End Enum

            ''' <summary>
            ''' Cached version shared by GetFieldType, SetField and CreateTable.
            ''' SetMySqlServerVersion fills it, and CheckTable calls that first, so these helpers
            ''' rely on CheckTable having run.
            ''' </summary>
            Private Shared pMySqlServerVersion As MySqlServerVersion

            ''' <summary>
            ''' Opens a connection, reads ServerVersion, parses it and closes the connection.
            ''' </summary>
            Private Shared Sub SetMySqlServerVersion()

                ' The version is parsed once. It is parsed again only while MajorVersion is still
                ' 0, as after a parse that found no number.
                If pMySqlServerVersion Is Nothing OrElse pMySqlServerVersion.MajorVersion = 0 Then

                    pMySqlServerVersion = New MySqlServerVersion

                    Dim dbConn As UniConnection = GetDbConnection(True)

                    If Not dbConn Is Nothing Then

                        ' Example: "8.0.36" splits into 8, 0 and 36. For
                        ' "5.5.5-10.3.39-MariaDB-log" the parts are "5.5.5", "10.3.39", "MariaDB"
                        ' and "log", and the leading 5.5.5 fills the MySQL numbers.
                        Dim versionParts As String() = Split(dbConn.ServerVersion, "-")
                        Dim versionNumbers As String() = Split(versionParts(0), ".")

                        If IsNumeric(versionNumbers(0)) Then
                            pMySqlServerVersion.MajorVersion = versionNumbers(0)
                        End If
                        If versionNumbers.Length > 1 AndAlso IsNumeric(versionNumbers(1)) Then
                            pMySqlServerVersion.MinorVersion = versionNumbers(1)
                        End If
                        If versionNumbers.Length > 2 AndAlso IsNumeric(versionNumbers(2)) Then
                            pMySqlServerVersion.PatchVersion = versionNumbers(2)
                        End If

                        ' MariaDB reports "5.5.5-10.3.x-MariaDB-..." or, without that prefix, "10.11.x-MariaDB-...":
                        ' its own version is the part before "MariaDB".
                        Dim iMariaDB As Integer = Array.FindIndex(versionParts, Function(x) x.ToLower = "mariadb")
                        ' In the example above, "MariaDB" sits at index 2, so part 1, "10.3.39",
                        ' becomes the MariaDB version. In "10.11.6-MariaDB" it sits at index 1, so
                        ' part 0 is used. Not found (-1) or found at index 0 leaves IsMariaDB
                        ' False.
                        If iMariaDB > 0 Then
                            If versionParts(iMariaDB - 1) > "" Then
                                pMySqlServerVersion.IsMariaDB = True

                                Dim mariaDbNumbers As String() = Split(versionParts(iMariaDB - 1), ".")

                                If IsNumeric(mariaDbNumbers(0)) Then
                                    pMySqlServerVersion.MariaDbMajorVersion = mariaDbNumbers(0)
                                End If
                                If mariaDbNumbers.Length > 1 AndAlso IsNumeric(mariaDbNumbers(1)) Then
                                    pMySqlServerVersion.MariaDbMinorVersion = mariaDbNumbers(1)
                                End If
                                If mariaDbNumbers.Length > 2 AndAlso IsNumeric(mariaDbNumbers(2)) Then
                                    pMySqlServerVersion.MariaDbPatchVersion = mariaDbNumbers(2)
                                End If

                            End If

                        End If

                        dbConn.Close()
                        dbConn.Dispose()

                    End If

                End If

            End Sub

            ''' <summary>
            ''' Adds missing columns to an existing table. Any exception inside the Try leads to
            ''' CreateTable with the full field list, whether it comes from probing a missing table
            ''' or from a failed ALTER.
            ''' </summary>
            Public Shared Sub CheckTable(tableName As String, tableFields As ArrayList)

                SetMySqlServerVersion()

                Try
                    Dim DT As DataTable = SELECT_FROM_TABLE_LIMIT_0(tableName)
                    Dim tf As TableField
                    For Each tfd As Object In tableFields
                        tf = tfd

                        If Not DT.Columns.Contains(tf.fieldName) Then
                            CheckDB.AddField(tableName, tf)
                        End If
                    Next
                Catch ex As Exception
                    CreateTable(tableName, tableFields)
                End Try

            End Sub

            ''' <summary>
            ''' Examples: double gives "DOUBLE", and int_10_unsigned gives "INT(10) UNSIGNED".
            ''' _String_ resolves through FirstEnumName to varchar_255, giving "VARCHAR(255)". A
            ''' second part that isn't numeric is dropped.
            ''' </summary>
            Private Shared Function GetFieldType(fieldType As FieldType) As String

                Dim ts As String() = Split(FirstEnumName(GetType(FieldType), fieldType), "_")
                Dim tip As String = ""
                Dim dim1 As String = ""
                Dim dim2 As String = ""

                If ts.Length > 0 AndAlso ts(0) > "" Then
                    tip = ts(0).ToUpper
                End If
                If ts.Length > 1 AndAlso IsNumeric(ts(1)) Then
                    dim1 = String.Format("({0})", ts(1))
                End If
                If ts.Length > 2 AndAlso ts(2) > "" Then
                    dim2 = String.Format(" {0}", ts(2).ToUpper)
                End If

                ' On non-MariaDB servers, timestamp becomes TIMESTAMP(14) when the major version
                ' is at most 4, or when major and minor are both at most 5. So 5.5 gives
                ' TIMESTAMP(14), while 5.7 and 8.0 give TIMESTAMP.
                If fieldType = FieldType.timestamp Then
                    If Not pMySqlServerVersion.IsMariaDB Then

                        If pMySqlServerVersion.MajorVersion <= 4 Or (pMySqlServerVersion.MajorVersion <= 5 And pMySqlServerVersion.MinorVersion <= 5) Then
                            dim1 = "(14)"
                        End If

                    End If
                End If

                Return String.Format("{0}{1}{2}", tip, dim1, dim2)

            End Function
            ''' <summary>
            ''' Builds CREATE TABLE from each field's SetField text, which always ends with a comma.
            ''' With a primary key, that comma stays before the key clause; without one, the last
            ''' comma is removed. The table gets utf8 and MyISAM, set through TYPE= before major 5
            ''' and through ENGINE= from 5 on.
            ''' </summary>
            Private Shared Function CreateTable(dbTable As String, tableFields As ArrayList) As Boolean

                Dim pk As String = ""
                Dim query As New StringBuilder

                query.AppendFormat("CREATE TABLE `{0}` (", dbTable)
                Dim tf As TableField
                For Each tfd As Object In tableFields
                    tf = tfd
                    query.Append(SetField(tf))
                    If tf.isPrimaryKey Then pk = tf.fieldName
                Next

                If pk > "" Then
                    query.AppendFormat(" PRIMARY KEY GUID ({0})", pk)
                Else
                    query.Remove(query.Length - 1, 1)
                End If

                query.Append(")")
                query.Append(" COLLATE='utf8_general_ci'")
                query.Append(" CHARACTER SET='utf8'")
                query.AppendFormat(" {0}=MyISAM", IIf(pMySqlServerVersion.MajorVersion < 5, "TYPE", "ENGINE"))

                Return ExecuteCommand(query.ToString)

            End Function

            ''' <summary>
            ''' Builds one column definition ending in a comma. Example: TableField("qty",
            ''' FieldType.int_11) gives " `qty` INT(11) NOT NULL DEFAULT '0',". tf is a Structure
            ''' passed ByVal, so the defaults assigned below don't reach the caller's list.
            ''' </summary>
            Private Shared Function SetField(tf As TableField) As String


                Dim query As New StringBuilder
                query.AppendFormat(" `{0}`", tf.fieldName)
                query.AppendFormat(" {0}", GetFieldType(tf.fieldType))

                ' Timestamp columns skip the null and default rules and get a server-side default.
                ' Major above 4 with minor above 5 (such as 5.7) gets DEFAULT CURRENT_TIMESTAMP ON
                ' UPDATE CURRENT_TIMESTAMP. Major above 4 with minor at most 5 (such as 5.5 or
                ' 8.0) gets NULL in front of that. Major 4 or below gets no clause.
                If tf.fieldType = FieldType.timestamp Then
                    If pMySqlServerVersion.MajorVersion > 4 Then
                        If pMySqlServerVersion.MinorVersion > 5 Then
                            query.Append(" DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP")
                        Else
                            query.Append(" NULL DEFAULT CURRENT_TIMESTAMP ON UPDATE CURRENT_TIMESTAMP")
                        End If
                    End If
                Else
                    If Not tf.allowNull Then
                        query.Append(" NOT NULL")
                        ' Only a NOT NULL column with no default gets a derived one. Date and
                        ' datetime get 12/31/1899 formatted by Common.MySqlDate, numeric types get
                        ' "0", and text and blob types get none.
                        If tf.defaultValue = "" Then
                            Select Case tf.fieldType
                                Case FieldType.[date]
                                    Dim zeroDate As Date = #12/31/1899#
                                    tf.defaultValue = Common.MySqlDate(zeroDate, False)

                                Case FieldType.datetime
                                    Dim zeroDate As Date = #12/31/1899#
                                    tf.defaultValue = Common.MySqlDate(zeroDate, True)

                                ' The range follows declared values from tinyint_1_unsigned
                                ' through double. Aliases such as _Int_ share those values, so
                                ' they fall inside it too.
                                Case FieldType.tinyint_1_unsigned To FieldType.[double]
                                    tf.defaultValue = "0"

                                Case Else
                                    tf.defaultValue = ""

                            End Select
                        End If

                    End If

                    If tf.isAutoIncrement Then
                        query.Append(" AUTO_INCREMENT")
                    ElseIf tf.defaultValue <> "" Then
                        query.AppendFormat(" DEFAULT '{0}'", tf.defaultValue)
                    End If

                End If

                query.Append(",")

                Return query.ToString

            End Function

            ''' <summary>
            ''' Adds one column, with SetField's trailing comma trimmed and AFTER added when
            ''' addAfterField is set. Example: TableField("note", FieldType.text, "name") gives
            ''' "ALTER TABLE `t` ADD  `note` TEXT NOT NULL AFTER `name`".
            ''' </summary>
            Private Shared Sub AddField(tableName As String, tf As TableField)

                Dim query As New StringBuilder
                query.AppendFormat("ALTER TABLE `{0}`", tableName)
                query.AppendFormat(" ADD {0}", SetField(tf).TrimEnd(","))
                If tf.addAfterField > "" Then
                    query.AppendFormat(" AFTER `{0}`", tf.addAfterField)
                End If

                ExecuteCommand(query.ToString)

            End Sub

            Private Sub RenameColumn(tableName As String, oldColumnName As String, newColumnName As String, fieldType As FieldType)

                Dim query As String = String.Format("ALTER TABLE {0} CHANGE {1} {2} {3}", tableName, oldColumnName, newColumnName, GetFieldType(fieldType))
                ExecuteCommand(query)

            End Sub
            Private Sub DropColumn(tableName As String, columnName As String)

                Dim query As String = String.Format("ALTER TABLE `{0}` DROP COLUMN `{1}`", tableName, columnName)
                ExecuteCommand(query)

            End Sub

        End Class

        ''' <summary>
        ''' Without a usable connection it returns an empty DataTable. The Finally closes the
        ''' connection even when Fill throws, and the exception still reaches the caller.
        ''' </summary>
        Friend Shared Function GetDataTable(query As String) As DataTable
            Dim DT As New DataTable
            Dim dbConnection As UniConnection = GetDbConnection(True)

            If Not dbConnection Is Nothing AndAlso dbConnection.State = ConnectionState.Open Then
                Dim DA As New UniDataAdapter(query, dbConnection)
                Try
                    DA.Fill(DT)
                Finally
                    dbConnection.Close()
                    dbConnection.Dispose()
                    DA.Dispose()
                End Try
            End If

            Return DT

        End Function
        ''' <summary>
        ''' Returns Nothing when no open connection is available.
        ''' </summary>
        Friend Shared Function GetScalar(query As String) As Object
            Dim obj As Object = Nothing

            Dim dbConnection As UniConnection = GetDbConnection(True)
            If Not dbConnection Is Nothing AndAlso dbConnection.State = ConnectionState.Open Then
                Dim dbCommand As New UniCommand(query, dbConnection)
                obj = dbCommand.ExecuteScalar
                dbConnection.Close()
                dbConnection.Dispose()
                dbCommand.Dispose()
            End If

            Return obj
        End Function
        ''' <summary>
        ''' Reads only column 0 of each row.
        ''' </summary>
        Friend Shared Function GetArrayList(query As String) As ArrayList
            Dim AL As New ArrayList

            Dim dbConnection As UniConnection = GetDbConnection(True)
            If Not dbConnection Is Nothing AndAlso dbConnection.State = ConnectionState.Open Then
                Dim dbCommand As New UniCommand(query, dbConnection)
                Dim dbReader As UniDataReader = dbCommand.ExecuteReader
                While dbReader.Read
                    AL.Add(dbReader.GetValue(0))
                End While
                dbReader.Close()
                dbConnection.Close()
                dbConnection.Dispose()
                dbCommand.Dispose()
            End If

            Return AL

        End Function
        ''' <summary>
        ''' Returns the affected-row count as a Boolean: any non-zero count is True.
        ''' </summary>
        Friend Shared Function ExecuteCommand(query As String) As Boolean
            Dim success As Boolean = False
            Dim dbConnection As UniConnection = GetDbConnection(True)
            If Not dbConnection Is Nothing AndAlso dbConnection.State = ConnectionState.Open Then
                Dim dbCommand As New UniCommand(query, dbConnection)
                success = CBool(dbCommand.ExecuteNonQuery)
                dbConnection.Close()
                dbConnection.Dispose()
                dbCommand.Dispose()
            End If
            Return success
        End Function

        ''' <summary>
        ''' Selects the rows with guidField = guidValue, quoting a string key and inserting anything
        ''' else as is (for example id=42). It applies the values through SetRowValues and writes
        ''' them back with an adapter Update. Returns True when at least one row was written;
        ''' without an open connection nothing is written and it returns False.
        ''' </summary>
        Friend Shared Function SaveRow(dbType As dbTypes, tableName As String, fieldValues As ArrayList, guidField As String, guidValue As Object, forceInsert As Boolean) As Boolean

            Dim updates As Integer = 0

            Dim where As String = If(TypeOf guidValue Is String, String.Format("{0}={1}", guidField, QuoteLiteral(guidValue)), String.Format("{0}={1}", guidField, guidValue))
            Dim query As String = SQL2.QUERY_SELECT_FROM_TABLE(tableName, where)

            Dim dbConnection As UniConnection = GetDbConnection(True)
            Dim DA As New UniDataAdapter(query, dbConnection)
            Dim DT As New DataTable

            If Not dbConnection Is Nothing AndAlso dbConnection.State = ConnectionState.Open Then

                '' mySqlDataAdapter.FillSchema(DT, SchemaType.Source) necessario x 2 motivi:
                '' 1. inserisce la primary_key;
                '' 2. rimuove ogni vincolo di unicit eventualmente impostato
                'con PK su pi colonne, che disabilita la modifica di una
                'riga verificandone l'effettiva unicit del record.
                DA.FillSchema(DT, SchemaType.Source)
                DA.Fill(DT)

                SetRowValues(DT, dbType, tableName, forceInsert, fieldValues, guidField, guidValue)

                ' The builder derives INSERT, UPDATE and DELETE commands from the adapter's
                ' SELECT, and with SetAllValues False an UPDATE lists only changed columns.
                ' ContinueUpdateOnError gives a failing row a RowError instead of throwing, so a
                ' rejected write shows up as a False result.
                Dim CB As New UniCommandBuilder(DA)
                CB.SetAllValues = False
                DA.ContinueUpdateOnError = True
                DA.InsertCommand = CB.GetInsertCommand
                DA.UpdateCommand = CB.GetUpdateCommand
                DA.DeleteCommand = CB.GetDeleteCommand

                updates = DA.Update(DT)
                DT.AcceptChanges()

                dbConnection.Close()
                dbConnection.Dispose()
                CB.Dispose()
                DA.Dispose()

            End If

            Return updates > 0

        End Function
        ''' <summary>
        ''' Same flow as the ArrayList overload, using the List form of SetRowValues.
        ''' </summary>
        Friend Shared Function SaveRow(dbType As dbTypes, tableName As String, fieldValues As List(Of FieldValue), guidField As String, guidValue As Object, forceInsert As Boolean) As Boolean

            Dim updates As Integer = 0

            Dim where As String = If(TypeOf guidValue Is String, String.Format("{0}={1}", guidField, QuoteLiteral(guidValue)), String.Format("{0}={1}", guidField, guidValue))
            Dim query As String = SQL2.QUERY_SELECT_FROM_TABLE(tableName, where)

            Dim dbConnection As UniConnection = GetDbConnection(True)
            Dim DA As New UniDataAdapter(query, dbConnection)
            Dim DT As New DataTable

            If Not dbConnection Is Nothing AndAlso dbConnection.State = ConnectionState.Open Then

                '' mySqlDataAdapter.FillSchema(DT, SchemaType.Source) necessario x 2 motivi:
                '' 1. inserisce la primary_key;
                '' 2. rimuove ogni vincolo di unicit eventualmente impostato
                'con PK su pi colonne, che disabilita la modifica di una
                'riga verificandone l'effettiva unicit del record.
                DA.FillSchema(DT, SchemaType.Source)
                DA.Fill(DT)

                SetRowValues(DT, dbType, tableName, forceInsert, fieldValues, guidField, guidValue)

                Dim CB As New UniCommandBuilder(DA)
                CB.SetAllValues = False
                DA.ContinueUpdateOnError = True
                DA.InsertCommand = CB.GetInsertCommand
                DA.UpdateCommand = CB.GetUpdateCommand
                DA.DeleteCommand = CB.GetDeleteCommand

                updates = DA.Update(DT)
                DT.AcceptChanges()

                dbConnection.Close()
                dbConnection.Dispose()
                CB.Dispose()
                DA.Dispose()

            End If

            Return updates > 0

        End Function
        ''' <summary>
        ''' Selects the rows whose key is '' or 0, depending on guidFieldType, to get the table's
        ''' schema; for guidField "id" with Integer, this is "id=0". Each element then becomes a
        ''' forced insert, leaving any fetched rows unchanged. The element type is decided from the
        ''' first element only, so all elements must share it.
        ''' </summary>
        Friend Shared Function SaveMultiRows(dbType As dbTypes, tableName As String, insertTableRows As ArrayList, guidField As String, guidFieldType As Type, Optional ByRef countUpdates As Integer = 0) As Boolean

            If insertTableRows.Count = 0 Then Return False

            Dim where As String = String.Format("{0}={1}", guidField, IIf(guidFieldType Is GetType(Integer), "0", "''"))
            Dim query As String = SQL2.QUERY_SELECT_FROM_TABLE(tableName, where)

            Dim dbConnection As UniConnection = GetDbConnection(True)
            Dim DA As New UniDataAdapter(query, dbConnection)
            Dim DT As New DataTable

            If Not dbConnection Is Nothing AndAlso dbConnection.State = ConnectionState.Open Then

                DA.FillSchema(DT, SchemaType.Mapped)
                DA.Fill(DT)

                If TypeOf insertTableRows(0) Is List(Of FieldValue) Then
                    For Each insertRow As List(Of FieldValue) In insertTableRows
                        ' guidValue "" makes SetRowValues generate a fresh key for each row that
                        ' has a string key column.
                        SetRowValues(DT, dbType, tableName, True, insertRow, guidField, "")
                    Next
                ElseIf TypeOf insertTableRows(0) Is ArrayList Then
                    For Each insertRow As ArrayList In insertTableRows
                        SetRowValues(DT, dbType, tableName, True, insertRow, guidField, "")
                    Next
                End If

                Dim CB As New UniCommandBuilder(DA)
                CB.SetAllValues = False
                DA.ContinueUpdateOnError = True
                DA.InsertCommand = CB.GetInsertCommand
                DA.UpdateCommand = CB.GetUpdateCommand
                DA.DeleteCommand = CB.GetDeleteCommand

                countUpdates = DA.Update(DT)
                DT.AcceptChanges()

                dbConnection.Close()
                dbConnection.Dispose()
                CB.Dispose()
                DA.Dispose()

            End If

            Return countUpdates > 0

        End Function

    End Class

    ''' <summary>
    ''' Jet backend using System.Data.OleDb. The UniConnection is used only for its stored
    ''' connection string.
    ''' </summary>
    Public Class OleDB

        ''' <summary>
        ''' Turns the session's connection string into an OleDbConnection string by replacing "MS
        ''' Access" with the Jet provider name. For example, "provider=MS Access; Data
        ''' Source=a.mdb;" becomes "provider=Microsoft.Jet.OLEDB.4.0; Data Source=a.mdb;". It needs
        ''' a non-Nothing UniConnection; GetDbConnection(False) returns one that is not opened.
        ''' </summary>
        Private Shared Function GetOleDBConnection(dbConnection As UniConnection) As System.Data.OleDb.OleDbConnection

            If Not dbConnection.State = ConnectionState.Closed Then dbConnection.Close()

            GetOleDBConnection = New System.Data.OleDb.OleDbConnection(Replace(dbConnection.ConnectionString, "MS Access", "Microsoft.Jet.OLEDB.4.0"))

        End Function

        Friend Shared Function GetDataTable(query As String) As DataTable
            Dim DT As New DataTable

            Dim dbConnection As UniConnection = GetDbConnection(False)
            Dim oleDbConnection As System.Data.OleDb.OleDbConnection = GetOleDBConnection(dbConnection)

            ' Unlike GetDbConnection, a failed Open here isn't caught and reaches the caller.
            If oleDbConnection.State = ConnectionState.Closed Or oleDbConnection.State = ConnectionState.Broken Then
                oleDbConnection.Open()
            End If

            If oleDbConnection.State = ConnectionState.Open Then
                Dim oleDbDataAdapter As New System.Data.OleDb.OleDbDataAdapter(query, oleDbConnection)
                Try
                    oleDbDataAdapter.Fill(DT)
                Finally
                    oleDbConnection.Close()
                    oleDbConnection.Dispose()
                    oleDbDataAdapter.Dispose()
                End Try
            End If

            Return DT

        End Function

        Friend Shared Function GetScalar(query As String) As Object
            Dim obj As Object = Nothing

            Dim dbConnection As UniConnection = GetDbConnection(False)
            Dim oleDbConnection As System.Data.OleDb.OleDbConnection = GetOleDBConnection(dbConnection)

            If oleDbConnection.State = ConnectionState.Closed Or oleDbConnection.State = ConnectionState.Broken Then
                oleDbConnection.Open()
            End If

            If oleDbConnection.State = ConnectionState.Open Then
                Dim oleDbCommand As New System.Data.OleDb.OleDbCommand(query, oleDbConnection)
                obj = oleDbCommand.ExecuteScalar
                oleDbConnection.Close()
                oleDbConnection.Dispose()
                oleDbCommand.Dispose()
            End If

            Return obj
        End Function

        Friend Shared Function GetArrayList(query As String) As ArrayList
            Dim AL As New ArrayList

            Dim dbConnection As UniConnection = GetDbConnection(False)
            Dim oleDbConnection As System.Data.OleDb.OleDbConnection = GetOleDBConnection(dbConnection)

            If oleDbConnection.State = ConnectionState.Closed Or oleDbConnection.State = ConnectionState.Broken Then
                oleDbConnection.Open()
            End If

            If oleDbConnection.State = ConnectionState.Open Then
                Dim oleDbCommand As New System.Data.OleDb.OleDbCommand(query, oleDbConnection)
                Dim oleDbDataReader As System.Data.OleDb.OleDbDataReader = oleDbCommand.ExecuteReader
                While oleDbDataReader.Read
                    AL.Add(oleDbDataReader.GetValue(0))
                End While
                oleDbDataReader.Close()
                oleDbConnection.Close()
                oleDbConnection.Dispose()
                oleDbCommand.Dispose()
            End If

            Return AL

        End Function

        Friend Shared Function ExecuteCommand(query As String) As Boolean
            Dim success As Boolean = False

            Dim dbConnection As UniConnection = GetDbConnection(False)
            Dim oleDbConnection As System.Data.OleDb.OleDbConnection = GetOleDBConnection(dbConnection)

            If oleDbConnection.State = ConnectionState.Closed Or oleDbConnection.State = ConnectionState.Broken Then
                oleDbConnection.Open()
            End If

            If oleDbConnection.State = ConnectionState.Open Then
                Dim oleDbCommand As New System.Data.OleDb.OleDbCommand(query, oleDbConnection)
                success = CBool(oleDbCommand.ExecuteNonQuery)
                oleDbConnection.Close()
                oleDbConnection.Dispose()
                oleDbCommand.Dispose()
            End If

            Return success

        End Function

        ''' <summary>
        ''' Same flow as MySQL.SaveRow, but without FillSchema. The builder's backtick quote prefix
        ''' and suffix wrap the generated table and column names.
        ''' </summary>
        Friend Shared Function SaveRow(dbType As dbTypes, tableName As String, fieldValues As ArrayList, guidField As String, guidValue As Object, forceInsert As Boolean) As Boolean

            Dim updates As Integer = 0

            Dim where As String = If(TypeOf guidValue Is String, String.Format("{0}={1}", guidField, QuoteLiteral(guidValue)), String.Format("{0}={1}", guidField, guidValue))
            Dim query As String = SQL2.QUERY_SELECT_FROM_TABLE(tableName, where)

            Dim dbConnection As UniConnection = GetDbConnection(False)
            Dim oleDbConnection As System.Data.OleDb.OleDbConnection = GetOleDBConnection(dbConnection)

            Dim oleDbDataAdapter As New System.Data.OleDb.OleDbDataAdapter(query, oleDbConnection)
            Dim DT As New DataTable

            If oleDbConnection.State = ConnectionState.Closed Or oleDbConnection.State = ConnectionState.Broken Then
                oleDbConnection.Open()
            End If

            If oleDbConnection.State = ConnectionState.Open Then

                oleDbDataAdapter.Fill(DT)

                SetRowValues(DT, dbType, tableName, forceInsert, fieldValues, guidField, guidValue)

                Dim CB As New System.Data.OleDb.OleDbCommandBuilder(oleDbDataAdapter)
                CB.SetAllValues = False
                CB.QuotePrefix = "`"
                CB.QuoteSuffix = "`"
                oleDbDataAdapter.ContinueUpdateOnError = True
                oleDbDataAdapter.InsertCommand = CB.GetInsertCommand
                oleDbDataAdapter.UpdateCommand = CB.GetUpdateCommand
                oleDbDataAdapter.DeleteCommand = CB.GetDeleteCommand
                updates = oleDbDataAdapter.Update(DT)
                DT.AcceptChanges()

                oleDbConnection.Close()
                oleDbConnection.Dispose()
                CB.Dispose()
                oleDbDataAdapter.Dispose()
            End If

            Return updates > 0

        End Function
        ''' <summary>
        ''' Same flow as the ArrayList overload, using the List form of SetRowValues.
        ''' </summary>
        Friend Shared Function SaveRow(dbType As dbTypes, tableName As String, fieldValues As List(Of FieldValue), guidField As String, guidValue As Object, forceInsert As Boolean) As Boolean

            Dim updates As Integer = 0

            Dim where As String = If(TypeOf guidValue Is String, String.Format("{0}={1}", guidField, QuoteLiteral(guidValue)), String.Format("{0}={1}", guidField, guidValue))
            Dim query As String = SQL2.QUERY_SELECT_FROM_TABLE(tableName, where)

            Dim dbConnection As UniConnection = GetDbConnection(False)
            Dim oleDbConnection As System.Data.OleDb.OleDbConnection = GetOleDBConnection(dbConnection)

            Dim oleDbDataAdapter As New System.Data.OleDb.OleDbDataAdapter(query, oleDbConnection)
            Dim DT As New DataTable

            If oleDbConnection.State = ConnectionState.Closed Or oleDbConnection.State = ConnectionState.Broken Then
                oleDbConnection.Open()
            End If

            If oleDbConnection.State = ConnectionState.Open Then

                oleDbDataAdapter.Fill(DT)

                SetRowValues(DT, dbType, tableName, forceInsert, fieldValues, guidField, guidValue)

                Dim CB As New System.Data.OleDb.OleDbCommandBuilder(oleDbDataAdapter)
                CB.SetAllValues = False
                CB.QuotePrefix = "`"
                CB.QuoteSuffix = "`"
                oleDbDataAdapter.ContinueUpdateOnError = True
                oleDbDataAdapter.InsertCommand = CB.GetInsertCommand
                oleDbDataAdapter.UpdateCommand = CB.GetUpdateCommand
                oleDbDataAdapter.DeleteCommand = CB.GetDeleteCommand
                updates = oleDbDataAdapter.Update(DT)
                DT.AcceptChanges()

                oleDbConnection.Close()
                oleDbConnection.Dispose()
                CB.Dispose()
                oleDbDataAdapter.Dispose()
            End If

            Return updates > 0

        End Function
        ''' <summary>
        ''' The schema probe writes the table name in backticks itself rather than going through
        ''' QUERY_SELECT_FROM_TABLE. Every row goes through the ArrayList form of SetRowValues, so
        ''' each FieldValue must name an existing column even when rows are given as List(Of
        ''' FieldValue).
        ''' </summary>
        Friend Shared Function SaveMultiRows(dbType As dbTypes, tableName As String, insertTableRows As ArrayList, guidField As String, guidFieldType As Type, Optional ByRef countUpdates As Integer = 0) As Boolean

            If insertTableRows.Count = 0 Then Return False

            Dim ws As String = "{0}=''"
            If guidFieldType Is GetType(Integer) Then ws = "{0}=0"

            Dim where As String = String.Format(ws, guidField)
            Dim query As String = String.Format("SELECT * FROM `{0}` WHERE {1}", tableName, where)

            Dim dbConnection As UniConnection = GetDbConnection(False)
            Dim oleDbConnection As System.Data.OleDb.OleDbConnection = GetOleDBConnection(dbConnection)

            Dim oleDbDataAdapter As New System.Data.OleDb.OleDbDataAdapter(query, oleDbConnection)
            Dim DT As New DataTable

            If oleDbConnection.State = ConnectionState.Closed Or oleDbConnection.State = ConnectionState.Broken Then
                oleDbConnection.Open()
            End If

            If oleDbConnection.State = ConnectionState.Open Then

                oleDbDataAdapter.Fill(DT)

                ' A row is an ArrayList or a List of FieldValue; either is read as an ArrayList.
                For Each insertRow As ICollection In insertTableRows
                    SetRowValues(DT, dbType, tableName, True, New ArrayList(insertRow), guidField, "")
                Next

                Dim CB As New System.Data.OleDb.OleDbCommandBuilder(oleDbDataAdapter)
                CB.SetAllValues = False
                CB.QuotePrefix = "`"
                CB.QuoteSuffix = "`"
                oleDbDataAdapter.ContinueUpdateOnError = True
                oleDbDataAdapter.InsertCommand = CB.GetInsertCommand
                oleDbDataAdapter.UpdateCommand = CB.GetUpdateCommand
                oleDbDataAdapter.DeleteCommand = CB.GetDeleteCommand
                countUpdates = oleDbDataAdapter.Update(DT)
                DT.AcceptChanges()

                oleDbConnection.Close()
                oleDbConnection.Dispose()
                oleDbDataAdapter.Dispose()
            End If

            Return countUpdates > 0

        End Function

        Public Class CheckDB

            ''' <summary>
            ''' Column definition for Jet: a name, a type, a default used by AlterTable, and the
            ''' primary-key flag.
            ''' </summary>
            Public Structure TableField
                Public fieldName As String
                Public fieldType As FieldType
                Public defaultValue As String
                Public isPrimaryKey As Boolean

                Public Sub New(inFieldName As String, inFieldType As FieldType, Optional inDefaultValue As String = "", Optional inIsPrimaryKey As Boolean = False)
                    Me.fieldName = inFieldName
                    Me.fieldType = inFieldType
                    Me.defaultValue = inDefaultValue
                    Me.isPrimaryKey = inIsPrimaryKey
                End Sub

            End Structure

            ''' <summary>
            ''' Aliases share a value with a base member, and GetFieldType switches on the value.
            ''' Any alias therefore yields its base type's SQL name: YESNO gives BYTE, and ftMemo
            ''' gives MEMO.
            ''' </summary>
            Public Enum FieldType
                autoincrement
                nvarchar_12
                nvarchar_20
                nvarchar_21
                nvarchar_32
                nvarchar_40
                nvarchar_50
                nvarchar_64
                nvarchar_100
                nvarchar_255
                [byte]
                smallint
                [int]
                [double]
                [date]
                datetime
                memo
                OLEObject

                ' The names 003's table lists use, each the type of what its columns hold.
                AUTOINC = nvarchar_255
                boolDBboolean = [byte]
                dateDBTimestamp = datetime
                DBTIMESTAMP = datetime
                ftBoolean = [byte]
                ftCharacter = nvarchar_255
                ftDate = datetime
                ftDecimal = [int]
                ftInt = [int]
                ftLong = [int]
                ftMemo = memo
                ftNumeric = [int]
                ftString = nvarchar_255
                ftVarBinary = OLEObject
                ftVarchar255 = memo
                guidDBGUID = nvarchar_40
                intDBinteger = [int]
                [LONG] = [int]
                LONGVARCHAR = memo
                [SHORT] = smallint
                textDBstringFirstEntry = nvarchar_255
                textDBstringLong = memo
                textDBstringLongBinary = OLEObject
                TEXTKEY = nvarchar_255
                VARCHAR = nvarchar_255
                YESNO = [byte]
            End Enum

            ''' <summary>
            ''' Adds missing columns through AlterTable. Any exception in the Try leads to
            ''' CreateTable, whether it comes from probing a missing table or from an ALTER.
            ''' </summary>
            Public Shared Sub CheckTable(tableName As String, tableFields As ArrayList)

                Try
                    Dim DT As DataTable = SELECT_FROM_TABLE_LIMIT_0(tableName)
                    Dim tf As TableField
                    For Each tfd As Object In tableFields
                        tf = tfd

                        If Not DT.Columns.Contains(tf.fieldName) Then
                            AlterTable(tableName, tf)
                        End If

                    Next

                Catch ex As Exception
                    CreateTable(tableName, tableFields)
                End Try

            End Sub

            ''' <summary>
            ''' Maps each base member to its Jet SQL type name; a value with no case returns "".
            ''' </summary>
            Private Shared Function GetFieldType(fieldType As FieldType) As String

                Dim fType As String = ""

                Select Case fieldType
                    Case FieldType.autoincrement
                        fType = "AUTOINCREMENT"
                    Case FieldType.nvarchar_12
                        fType = "NVARCHAR(12)"
                    Case FieldType.nvarchar_20
                        fType = "NVARCHAR(20)"
                    Case FieldType.nvarchar_21
                        fType = "NVARCHAR(21)"
                    Case FieldType.nvarchar_32
                        fType = "NVARCHAR(32)"
                    Case FieldType.nvarchar_40
                        fType = "NVARCHAR(40)"
                    Case FieldType.nvarchar_50
                        fType = "NVARCHAR(50)"
                    Case FieldType.nvarchar_64
                        fType = "NVARCHAR(64)"
                    Case FieldType.nvarchar_100
                        fType = "NVARCHAR(100)"
                    Case FieldType.nvarchar_255
                        fType = "NVARCHAR(255)"
                    Case FieldType.[byte]
                        fType = "BYTE"
                    Case FieldType.smallint
                        fType = "SMALLINT"
                    Case FieldType.[int]
                        fType = "INTEGER"
                    Case FieldType.[double]
                        fType = "DOUBLE"
                    Case FieldType.[date]
                        fType = "DATE"
                    Case FieldType.datetime
                        fType = "DATETIME"
                    Case FieldType.memo
                        fType = "MEMO"
                    Case FieldType.OLEObject
                        fType = "OLEObject"
                End Select

                Return fType

            End Function
            ''' <summary>
            ''' Example: TableField("qty", FieldType.int, "0") gives ALTER TABLE `t` ADD COLUMN qty
            ''' INTEGER DEFAULT "0" NOT NULL. The field name is not wrapped in backticks here,
            ''' unlike in CreateTable.
            ''' </summary>
            Private Shared Sub AlterTable(tableName As String, tableField As TableField)

                Dim query As New System.Text.StringBuilder

                query.AppendFormat("ALTER TABLE `{0}` ADD COLUMN {1} {2} DEFAULT ""{3}"" NOT NULL", tableName, tableField.fieldName, GetFieldType(tableField.fieldType), tableField.defaultValue)

                OleDB.ExecuteCommand(query.ToString)

            End Sub
            ''' <summary>
            ''' Joins every SetField clause, drops the final comma and closes the column list.
            ''' </summary>
            Private Shared Sub CreateTable(tableName As String, tableFields As ArrayList)

                Dim query As New System.Text.StringBuilder
                query.AppendFormat("CREATE TABLE `{0}` (", tableName)
                Dim tf As TableField
                For Each tfd As Object In tableFields
                    tf = tfd
                    query.Append(SetField(tf))
                Next
                query.Remove(query.Length - 1, 1)
                query.Append(")")

                OleDB.ExecuteCommand(query.ToString)

            End Sub
            ''' <summary>
            ''' The clause is a format string filled once at the end, so {0} names both the column
            ''' and its key constraint. Example: TableField("GUID", nvarchar_40, , True) gives
            ''' "`GUID` NVARCHAR(40) NOT NULL UNIQUE CONSTRAINT pkGUID PRIMARY KEY,".
            ''' </summary>
            Private Shared Function SetField(tableField As TableField) As String
                Dim fieldClause As New System.Text.StringBuilder
                fieldClause.Append("`{0}` {1}")
                If tableField.isPrimaryKey Then fieldClause.Append(" NOT NULL UNIQUE CONSTRAINT pk{0} PRIMARY KEY")
                fieldClause.Append(",")
                Return String.Format(fieldClause.ToString, tableField.fieldName, GetFieldType(tableField.fieldType))
            End Function

        End Class

    End Class

    ''' <summary>
    ''' SQLite backend over UniConnection, shaped like the MySQL class. Dates are stored as Julian
    ''' numbers and turned back into dates on the way out by GetScalar and SQL2.GetDataTable.
    ''' </summary>
    Public Class SQLite

        ''' <summary>
        ''' 5 Storage classes
        ''' Datatypes In SQLite are done in a very different manner than any other SQL database. The reason Is because it Is a self-contained embedded database, which dynamically checks the datatypes at run-time. 
        ''' In general the simple formula says if the Value Is specified In "'" quote it Is Text, If Not quoted And has "." it Is Real, If no quote And no comma it Is integer.
        ''' </summary>
        Public Class CheckDB

            ''' <summary>
            ''' Column definition for SQLite: a name, a type class, and primary-key and
            ''' autoincrement flags.
            ''' </summary>
            Public Structure TableField
                Public fieldName As String
                Public fieldType As FieldType
                Public defaultValue As String
                Public isPrimaryKey As Boolean
                Public isAutoIncrement As Boolean

                Public Sub New(inFieldName As String, inFieldType As FieldType, Optional inDefaultValue As String = "", Optional inIsPrimaryKey As Boolean = False, Optional inIsAutoIncrement As Boolean = False)
                    Me.fieldName = inFieldName
                    Me.fieldType = inFieldType
                    Me.defaultValue = inDefaultValue
                    Me.isPrimaryKey = inIsPrimaryKey
                    Me.isAutoIncrement = inIsAutoIncrement
                End Sub

            End Structure

            ''' <summary>
            ''' GetFieldType writes the first declared name of the value with underscores removed.
            ''' INTEGER_ and its aliases INT, Number and TypeInt all give "INTEGER", and DATE gives
            ''' "FLOAT".
            ''' </summary>
            Public Enum FieldType
                [NULL]
                INTEGER_
                FLOAT
                TEXT
                BLOB

                ' The names 003's table lists use, each the type of what its columns hold (dates are
                ' Julian day numbers here, as SQLiteDate writes them).
                INT = INTEGER_
                Number = INTEGER_
                TypeInt = INTEGER_
                VARCHAR = TEXT
                TypeString = TEXT
                [DATE] = FLOAT
                DATETIME = FLOAT
                TypeDate = FLOAT
            End Enum

            ''' <summary>
            ''' Same pattern as the other backends: missing columns are added one by one, and any
            ''' exception leads to CreateTable.
            ''' </summary>
            Public Shared Sub CheckTable(tableName As String, tableFields As ArrayList)

                Try
                    Dim DT As DataTable = SELECT_FROM_TABLE_LIMIT_0(tableName)
                    Dim tf As TableField
                    For Each tfd As Object In tableFields
                        tf = tfd

                        If Not DT.Columns.Contains(tf.fieldName) Then
                            AlterTableAddColumn(tableName, tf)
                        End If

                    Next

                Catch ex As Exception
                    CreateTable(tableName, tableFields)
                End Try

            End Sub
            ''' <summary>
            ''' FirstEnumName resolves an alias to its base member before the underscores are
            ''' removed.
            ''' </summary>
            Private Shared Function GetFieldType(fieldType As FieldType) As String

                Dim fType As String = FirstEnumName(GetType(FieldType), fieldType)
                fType = Replace(fType, "_", "")

                Return fType

            End Function
            ''' <summary>
            ''' Uses SetField without the trailing comma, as in ALTER TABLE t ADD COLUMN note TEXT.
            ''' </summary>
            Private Shared Sub AlterTableAddColumn(tableName As String, tableField As TableField)

                Dim query As New System.Text.StringBuilder
                query.AppendFormat("ALTER TABLE {0} ADD COLUMN {1}", tableName, SetField(tableField, False))

                ExecuteCommand(query.ToString)

            End Sub
            Private Shared Sub CreateTable(tableName As String, tableFields As ArrayList)

                Dim query As New System.Text.StringBuilder
                query.AppendFormat("CREATE TABLE {0} (", tableName)
                Dim tf As TableField
                For Each tfd As Object In tableFields
                    tf = tfd
                    query.Append(SetField(tf, True))
                Next
                query.Remove(query.Length - 1, 1)
                query.Append(")")

                ExecuteCommand(query.ToString)

            End Sub
            ''' <summary>
            ''' Example: TableField("id", INT, , True, True) with a comma gives "id INTEGER PRIMARY
            ''' KEY AUTOINCREMENT,". AUTOINCREMENT is written only together with PRIMARY KEY.
            ''' </summary>
            Private Shared Function SetField(tableField As TableField, appendComma As Boolean) As String
                Dim fieldClause As New System.Text.StringBuilder

                fieldClause.Append("{0} {1}")

                If tableField.isPrimaryKey Then
                    fieldClause.Append(" PRIMARY KEY")
                    If tableField.isAutoIncrement Then fieldClause.Append(" AUTOINCREMENT")
                End If

                If appendComma Then fieldClause.Append(",")

                Return String.Format(fieldClause.ToString, tableField.fieldName, GetFieldType(tableField.fieldType))

            End Function

        End Class

        ''' <summary>
        ''' As in MySQL.GetDataTable, it returns an empty table without an open connection, and the
        ''' Finally releases the connection when Fill throws.
        ''' </summary>
        Friend Shared Function GetDataTable(query As String) As DataTable
            Dim DT As New DataTable
            Dim dbConnection As UniConnection = GetDbConnection(True)

            If Not dbConnection Is Nothing AndAlso dbConnection.State = ConnectionState.Open Then
                Dim DA As New UniDataAdapter(query, dbConnection)
                Try
                    DA.Fill(DT)
                Finally
                    dbConnection.Close()
                    dbConnection.Dispose()
                    DA.Dispose()
                End Try
            End If

            Return DT

        End Function
        Friend Shared Function GetScalar(query As String) As Object
            Dim obj As Object = Nothing

            Dim dbConnection As UniConnection = GetDbConnection(True)
            If Not dbConnection Is Nothing AndAlso dbConnection.State = ConnectionState.Open Then
                Dim dbCommand As New UniCommand(query, dbConnection)
                obj = dbCommand.ExecuteScalar
                dbConnection.Close()
                dbConnection.Dispose()
                dbCommand.Dispose()
            End If

            ' Date columns come back as Julian numbers, so the text before the first " FROM" is
            ' searched for "date" or "timestamp". "SELECT createdDate FROM t" matches, and its
            ' Double becomes a Date, with DBNull or 0 becoming 12/31/1899. "SELECT COUNT(*) FROM
            ' t" doesn't match, and its value is returned as read.
            If query > "" AndAlso query.IndexOf(" FROM") > -1 Then
                Dim fieldName As String = Left(query, query.IndexOf(" FROM"))
                If fieldName > "" Then
                    If fieldName.ToLower.IndexOf("date") > -1 Or fieldName.ToLower.IndexOf("timestamp") > -1 Then
                        If obj Is DBNull.Value OrElse obj = 0 Then
                            Dim zeroDate As Date = #12/31/1899#
                            obj = zeroDate
                        Else
                            obj = Converts.JulianToDate(CDbl(obj))
                        End If
                    End If
                End If
            End If

            Return obj
        End Function
        Friend Shared Function GetArrayList(query As String) As ArrayList
            Dim AL As New ArrayList

            Dim dbConnection As UniConnection = GetDbConnection(True)
            If Not dbConnection Is Nothing AndAlso dbConnection.State = ConnectionState.Open Then
                Dim dbCommand As New UniCommand(query, dbConnection)
                Dim dbReader As UniDataReader = dbCommand.ExecuteReader
                While dbReader.Read
                    AL.Add(dbReader.GetValue(0))
                End While
                dbReader.Close()
                dbConnection.Close()
                dbConnection.Dispose()
                dbCommand.Dispose()
            End If

            Return AL

        End Function
        Friend Shared Function ExecuteCommand(query As String) As Boolean
            Dim success As Boolean = False
            Dim dbConnection As UniConnection = GetDbConnection(True)

            If Not dbConnection Is Nothing AndAlso dbConnection.State = ConnectionState.Open Then
                Dim dbCommand As New UniCommand(query, dbConnection)
                success = CBool(dbCommand.ExecuteNonQuery)
                dbConnection.Close()
                dbConnection.Dispose()
                dbCommand.Dispose()
            End If

            Return success
        End Function

        ''' <summary>
        ''' Same flow as MySQL.SaveRow, but FillSchema runs in Mapped mode and the generated
        ''' commands are rewritten before Update.
        ''' </summary>
        Friend Shared Function SaveRow(dbType As dbTypes, tableName As String, fieldValues As ArrayList, guidField As String, guidValue As Object, forceInsert As Boolean) As Boolean

            Dim updates As Integer = 0

            Dim where As String = If(TypeOf guidValue Is String, String.Format("{0}={1}", guidField, QuoteLiteral(guidValue)), String.Format("{0}={1}", guidField, guidValue))
            Dim query As String = QUERY_SELECT_FROM_TABLE(tableName, where)

            Dim dbConnection As UniConnection = GetDbConnection(True)
            Dim DA As New UniDataAdapter(query, dbConnection)
            Dim DT As New DataTable

            If Not dbConnection Is Nothing AndAlso dbConnection.State = ConnectionState.Open Then

                '' mySqlDataAdapter.FillSchema(DT, SchemaType.Source) necessario x 2 motivi:
                '' 1. inserisce la primary_key;
                '' 2. rimuove ogni vincolo di unicit eventualmente impostato
                'con PK su pi colonne, che disabilita la modifica di una
                'riga verificandone l'effettiva unicit del record.
                DA.FillSchema(DT, SchemaType.Mapped)
                DA.Fill(DT)

                SetRowValues(DT, dbType, tableName, forceInsert, fieldValues, guidField, guidValue)

                Dim CB As New UniCommandBuilder(DA)
                CB.SetAllValues = False
                DA.ContinueUpdateOnError = True
                DA.InsertCommand = CB.GetInsertCommand
                DA.UpdateCommand = CB.GetUpdateCommand
                DA.DeleteCommand = CB.GetDeleteCommand

                ' Where the generated SQL names the table as main.main.x, the doubled prefix is
                ' collapsed to main.x before Update runs.
                DA.InsertCommand.CommandText = Replace(DA.InsertCommand.CommandText, "main.main.", "main.")
                DA.UpdateCommand.CommandText = Replace(DA.UpdateCommand.CommandText, "main.main.", "main.")
                DA.DeleteCommand.CommandText = Replace(DA.DeleteCommand.CommandText, "main.main.", "main.")

                updates = DA.Update(DT)
                DT.AcceptChanges()

                dbConnection.Close()
                dbConnection.Dispose()
                CB.Dispose()
                DA.Dispose()

            End If

            Return updates > 0

        End Function
        Friend Shared Function SaveRow(dbType As dbTypes, tableName As String, fieldValues As List(Of FieldValue), guidField As String, guidValue As Object, forceInsert As Boolean) As Boolean

            Dim updates As Integer = 0

            Dim where As String = If(TypeOf guidValue Is String, String.Format("{0}={1}", guidField, QuoteLiteral(guidValue)), String.Format("{0}={1}", guidField, guidValue))
            Dim query As String = QUERY_SELECT_FROM_TABLE(tableName, where)

            Dim dbConnection As UniConnection = GetDbConnection(True)
            Dim DA As New UniDataAdapter(query, dbConnection)
            Dim DT As New DataTable

            If Not dbConnection Is Nothing AndAlso dbConnection.State = ConnectionState.Open Then

                '' mySqlDataAdapter.FillSchema(DT, SchemaType.Source) necessario x 2 motivi:
                '' 1. inserisce la primary_key;
                '' 2. rimuove ogni vincolo di unicit eventualmente impostato
                'con PK su pi colonne, che disabilita la modifica di una
                'riga verificandone l'effettiva unicit del record.
                DA.FillSchema(DT, SchemaType.Mapped)
                DA.Fill(DT)

                SetRowValues(DT, dbType, tableName, forceInsert, fieldValues, guidField, guidValue)

                Dim CB As New UniCommandBuilder(DA)
                CB.SetAllValues = False
                DA.ContinueUpdateOnError = True
                DA.InsertCommand = CB.GetInsertCommand
                DA.UpdateCommand = CB.GetUpdateCommand
                DA.DeleteCommand = CB.GetDeleteCommand

                DA.InsertCommand.CommandText = Replace(DA.InsertCommand.CommandText, "main.main.", "main.")
                DA.UpdateCommand.CommandText = Replace(DA.UpdateCommand.CommandText, "main.main.", "main.")
                DA.DeleteCommand.CommandText = Replace(DA.DeleteCommand.CommandText, "main.main.", "main.")

                updates = DA.Update(DT)
                DT.AcceptChanges()

                dbConnection.Close()
                dbConnection.Dispose()
                CB.Dispose()
                DA.Dispose()

            End If

            Return updates > 0

        End Function
        ''' <summary>
        ''' Same flow as OleDB.SaveMultiRows: a probe on '' or 0, then every row through the
        ''' ArrayList form of SetRowValues, so each FieldValue must name an existing column.
        ''' </summary>
        Friend Shared Function SaveMultiRows(dbType As dbTypes, tableName As String, insertTableRows As ArrayList, guidField As String, guidFieldType As Type, Optional ByRef countUpdates As Integer = 0) As Boolean

            If insertTableRows.Count = 0 Then Return False

            Dim ws As String = "{0}=''"
            If guidFieldType Is GetType(Integer) Then ws = "{0}=0"

            Dim where As String = String.Format(ws, guidField)
            Dim query As String = String.Format("SELECT * FROM `{0}` WHERE {1}", tableName, where)

            Dim dbConnection As UniConnection = GetDbConnection(True)
            Dim DA As New UniDataAdapter(query, dbConnection)
            Dim DT As New DataTable

            If Not dbConnection Is Nothing AndAlso dbConnection.State = ConnectionState.Open Then

                '' mySqlDataAdapter.FillSchema(DT, SchemaType.Source) necessario x 2 motivi:
                '' 1. inserisce la primary_key;
                '' 2. rimuove ogni vincolo di unicit eventualmente impostato
                'con PK su pi colonne, che disabilita la modifica di una
                'riga verificandone l'effettiva unicit del record.
                DA.FillSchema(DT, SchemaType.Mapped)
                DA.Fill(DT)

                ' A row is an ArrayList or a List of FieldValue; either is read as an ArrayList.
                For Each insertRow As ICollection In insertTableRows
                    SetRowValues(DT, dbType, tableName, True, New ArrayList(insertRow), guidField, "")
                Next

                Dim CB As New UniCommandBuilder(DA)
                CB.SetAllValues = False
                DA.ContinueUpdateOnError = True
                DA.InsertCommand = CB.GetInsertCommand
                DA.UpdateCommand = CB.GetUpdateCommand
                DA.DeleteCommand = CB.GetDeleteCommand

                ' Only the doubled prefix of this table's name is collapsed; for "users",
                ' main.main.users becomes main.users.
                Dim doubledName As String = String.Format("main.main.{0}", tableName)
                Dim tableNameInMain As String = String.Format("main.{0}", tableName)
                DA.InsertCommand.CommandText = Replace(DA.InsertCommand.CommandText, doubledName, tableNameInMain)
                DA.UpdateCommand.CommandText = Replace(DA.UpdateCommand.CommandText, doubledName, tableNameInMain)
                DA.DeleteCommand.CommandText = Replace(DA.DeleteCommand.CommandText, doubledName, tableNameInMain)

                countUpdates = DA.Update(DT)
                DT.AcceptChanges()

                dbConnection.Close()
                dbConnection.Dispose()
                DA.Dispose()

            End If

            Return countUpdates > 0

        End Function

    End Class

    ''' <summary>
    ''' NotSet, the default, means no ORDER BY, and _empty is an alias of it.
    ''' </summary>
    Public Enum OrderBY
        NotSet
        ASC
        DESC
        _empty = NotSet
    End Enum

    ''' <summary>
    ''' Callers spell the types three ways: MySQL/OleDB/SQLite, TypeMySQL/TypeOLEDB/TypeSQLite (003) and
    ''' sqlServer/ole/sqlite (001's C#). SQLite is declared as sqlite: VB ignores case, C# does not.
    ''' </summary>
    Public Enum dbTypes
        ''' <summary>
        ''' MSSQL has no branch in any dispatch Select Case. A connection of that type gets Nothing
        ''' or False from the dispatch methods, or an exception from GetDataTable.
        ''' </summary>
        NotSet = -1
        MySQL = 0
        OleDB = 1
        sqlite = 2
        MSSQL = 3
        TypeMySQL = MySQL
        TypeOLEDB = OleDB
        TypeSQLite = sqlite
        sqlServer = MySQL
        ole = OleDB
    End Enum

    ''' <summary>
    ''' The first declared name of an enum value. The aliases declared after a member share its value,
    ''' and [Enum].GetName may answer with any of them.
    ''' </summary>
    Friend Shared Function FirstEnumName(enumType As Type, value As Object) As String
        ' Walks the enum's public static fields, which are its members (the instance value__ field
        ' is excluded). Returns the name of the first one whose value equals value, or "" when
        ' none does. value must be boxed as enumType itself, because an Integer never equals a
        ' boxed enum; FirstEnumName(GetType(FieldType), 5) returns "".
        For Each f As Reflection.FieldInfo In enumType.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
            If f.GetValue(Nothing).Equals(value) Then Return f.Name
        Next
        Return ""
    End Function

End Class
