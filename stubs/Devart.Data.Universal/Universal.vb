' Stand-in for Devart.Data.Universal (UniConnection, UniCommand, UniDataAdapter, UniDataReader, UniCommandBuilder).
' It reads the "provider=" key of the connection string and hands the work on to MySqlConnector (provider=MySQL)
' or to Mono's Mono.Data.Sqlite (provider=SQLite).

Public Class UniConnection
    Inherits DbConnection

    Friend Inner As DbConnection
    Friend Provider As String = ""
    Private _connectionString As String = ""

    Public Sub New()
    End Sub

    Public Sub New(connectionString As String)
        Me.ConnectionString = connectionString
    End Sub

    Public Overrides Property ConnectionString As String
        Get
            Return _connectionString
        End Get
        Set(value As String)
            _connectionString = value
            Dim builder As New DbConnectionStringBuilder()
            builder.ConnectionString = value
            Provider = If(builder.ContainsKey("provider"), CStr(builder("provider")), "")
            builder.Remove("provider")
            Select Case Provider.ToLowerInvariant()
                Case "mysql"
                    builder.Remove("Unicode")
                    Inner = New MySqlConnector.MySqlConnection(builder.ConnectionString)
                Case "sqlite"
                    builder.Remove("FailIfMissing")
                    builder.Remove("Locking")
                    Inner = New Mono.Data.Sqlite.SqliteConnection(builder.ConnectionString)
                ' Any provider other than MySQL or SQLite throws here, as soon as the connection
                ' string is set, while Devart's UniConnection also serves other providers, such as
                ' Oracle, SQL Server and PostgreSQL.
                Case Else
                    Throw New NotSupportedException("Provider not supported by this stand-in: " & Provider)
            End Select
        End Set
    End Property

    Public Overrides ReadOnly Property Database As String
        Get
            Return Inner.Database
        End Get
    End Property

    Public Overrides ReadOnly Property DataSource As String
        Get
            Return Inner.DataSource
        End Get
    End Property

    Public Overrides ReadOnly Property ServerVersion As String
        Get
            Return Inner.ServerVersion
        End Get
    End Property

    Public Overrides ReadOnly Property State As ConnectionState
        Get
            Return If(Inner Is Nothing, ConnectionState.Closed, Inner.State)
        End Get
    End Property

    Public Overrides Sub ChangeDatabase(databaseName As String)
        Inner.ChangeDatabase(databaseName)
    End Sub

    Public Overrides Sub Close()
        If Inner IsNot Nothing Then Inner.Close()
    End Sub

    Public Overrides Sub Open()
        Inner.Open()
    End Sub

    Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
        Return Inner.BeginTransaction(isolationLevel)
    End Function

    Protected Overrides Function CreateDbCommand() As DbCommand
        Return New UniCommand("", Me)
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing AndAlso Inner IsNot Nothing Then Inner.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class

Public Class UniCommand
    Inherits DbCommand

    Friend Inner As DbCommand
    Private _connection As UniConnection

    Friend Sub New(inner As DbCommand, connection As UniConnection)
        Me.Inner = inner
        _connection = connection
    End Sub

    Public Sub New(commandText As String, connection As UniConnection)
        _connection = connection
        Inner = connection.Inner.CreateCommand()
        Inner.CommandText = commandText
    End Sub

    Public Shadows Function ExecuteReader() As UniDataReader
        Return New UniDataReader(Inner.ExecuteReader())
    End Function

    Public Overrides Property CommandText As String
        Get
            Return Inner.CommandText
        End Get
        Set(value As String)
            Inner.CommandText = value
        End Set
    End Property

    Public Overrides Property CommandTimeout As Integer
        Get
            Return Inner.CommandTimeout
        End Get
        Set(value As Integer)
            Inner.CommandTimeout = value
        End Set
    End Property

    Public Overrides Property CommandType As CommandType
        Get
            Return Inner.CommandType
        End Get
        Set(value As CommandType)
            Inner.CommandType = value
        End Set
    End Property

    Public Overrides Property DesignTimeVisible As Boolean

    Public Overrides Property UpdatedRowSource As UpdateRowSource
        Get
            Return Inner.UpdatedRowSource
        End Get
        Set(value As UpdateRowSource)
            Inner.UpdatedRowSource = value
        End Set
    End Property

    Protected Overrides Property DbConnection As DbConnection
        Get
            Return _connection
        End Get
        Set(value As DbConnection)
            _connection = CType(value, UniConnection)
            Inner.Connection = _connection.Inner
        End Set
    End Property

    Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
        Get
            Return Inner.Parameters
        End Get
    End Property

    Protected Overrides Property DbTransaction As DbTransaction
        Get
            Return Inner.Transaction
        End Get
        Set(value As DbTransaction)
            Inner.Transaction = value
        End Set
    End Property

    Public Overrides Sub Cancel()
        Inner.Cancel()
    End Sub

    Public Overrides Function ExecuteNonQuery() As Integer
        Return Inner.ExecuteNonQuery()
    End Function

    Public Overrides Function ExecuteScalar() As Object
        Return Inner.ExecuteScalar()
    End Function

    Public Overrides Sub Prepare()
        Inner.Prepare()
    End Sub

    Protected Overrides Function CreateDbParameter() As DbParameter
        Return Inner.CreateParameter()
    End Function

    Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
        Return New UniDataReader(Inner.ExecuteReader(behavior))
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then Inner.Dispose()
        MyBase.Dispose(disposing)
    End Sub

End Class

Public Class UniDataReader
    Inherits DbDataReader

    Private ReadOnly _inner As DbDataReader

    Friend Sub New(inner As DbDataReader)
        _inner = inner
    End Sub

    Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
        Get
            Return _inner(ordinal)
        End Get
    End Property

    Default Public Overrides ReadOnly Property Item(name As String) As Object
        Get
            Return _inner(name)
        End Get
    End Property

    Public Overrides ReadOnly Property Depth As Integer
        Get
            Return _inner.Depth
        End Get
    End Property

    Public Overrides ReadOnly Property FieldCount As Integer
        Get
            Return _inner.FieldCount
        End Get
    End Property

    Public Overrides ReadOnly Property HasRows As Boolean
        Get
            Return _inner.HasRows
        End Get
    End Property

    Public Overrides ReadOnly Property IsClosed As Boolean
        Get
            Return _inner.IsClosed
        End Get
    End Property

    Public Overrides ReadOnly Property RecordsAffected As Integer
        Get
            Return _inner.RecordsAffected
        End Get
    End Property

    Public Overrides Sub Close()
        _inner.Close()
    End Sub

    Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
        Return _inner.GetBoolean(ordinal)
    End Function

    Public Overrides Function GetByte(ordinal As Integer) As Byte
        Return _inner.GetByte(ordinal)
    End Function

    Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
        Return _inner.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetChar(ordinal As Integer) As Char
        Return _inner.GetChar(ordinal)
    End Function

    Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
        Return _inner.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
    End Function

    Public Overrides Function GetDataTypeName(ordinal As Integer) As String
        Return _inner.GetDataTypeName(ordinal)
    End Function

    Public Overrides Function GetDateTime(ordinal As Integer) As Date
        Return _inner.GetDateTime(ordinal)
    End Function

    Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
        Return _inner.GetDecimal(ordinal)
    End Function

    Public Overrides Function GetDouble(ordinal As Integer) As Double
        Return _inner.GetDouble(ordinal)
    End Function

    Public Overrides Function GetEnumerator() As Collections.IEnumerator
        Return CType(_inner, Collections.IEnumerable).GetEnumerator()
    End Function

    Public Overrides Function GetFieldType(ordinal As Integer) As Type
        Return _inner.GetFieldType(ordinal)
    End Function

    Public Overrides Function GetFloat(ordinal As Integer) As Single
        Return _inner.GetFloat(ordinal)
    End Function

    Public Overrides Function GetGuid(ordinal As Integer) As Guid
        Return _inner.GetGuid(ordinal)
    End Function

    Public Overrides Function GetInt16(ordinal As Integer) As Short
        Return _inner.GetInt16(ordinal)
    End Function

    Public Overrides Function GetInt32(ordinal As Integer) As Integer
        Return _inner.GetInt32(ordinal)
    End Function

    Public Overrides Function GetInt64(ordinal As Integer) As Long
        Return _inner.GetInt64(ordinal)
    End Function

    Public Overrides Function GetName(ordinal As Integer) As String
        Return _inner.GetName(ordinal)
    End Function

    Public Overrides Function GetOrdinal(name As String) As Integer
        Return _inner.GetOrdinal(name)
    End Function

    Public Overrides Function GetSchemaTable() As DataTable
        Return _inner.GetSchemaTable()
    End Function

    Public Overrides Function GetString(ordinal As Integer) As String
        Return _inner.GetString(ordinal)
    End Function

    Public Overrides Function GetValue(ordinal As Integer) As Object
        Return _inner.GetValue(ordinal)
    End Function

    Public Overrides Function GetValues(values() As Object) As Integer
        Return _inner.GetValues(values)
    End Function

    Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
        Return _inner.IsDBNull(ordinal)
    End Function

    Public Overrides Function NextResult() As Boolean
        Return _inner.NextResult()
    End Function

    Public Overrides Function Read() As Boolean
        Return _inner.Read()
    End Function

End Class

''' <summary>
''' Devart's UniDataAdapter derives from DbDataAdapter. This stub only implements IDisposable and
''' offers just the members below, so it cannot be passed where a DbDataAdapter or IDataAdapter is
''' expected.
''' </summary>
Public Class UniDataAdapter
    Implements IDisposable

    Friend ReadOnly Inner As DbDataAdapter
    Friend ReadOnly Connection As UniConnection
    Private _insert, _update, _delete As UniCommand

    Public Sub New(selectCommandText As String, connection As UniConnection)
        Me.Connection = connection
        Dim selectCommand As DbCommand = connection.Inner.CreateCommand()
        selectCommand.CommandText = selectCommandText
        If TypeOf connection.Inner Is MySqlConnector.MySqlConnection Then
            Inner = New MySqlConnector.MySqlDataAdapter(CType(selectCommand, MySqlConnector.MySqlCommand))
        Else
            Inner = New Mono.Data.Sqlite.SqliteDataAdapter(CType(selectCommand, Mono.Data.Sqlite.SqliteCommand))
        End If
    End Sub

    Public Property ContinueUpdateOnError As Boolean
        Get
            Return Inner.ContinueUpdateOnError
        End Get
        Set(value As Boolean)
            Inner.ContinueUpdateOnError = value
        End Set
    End Property

    Public Property InsertCommand As UniCommand
        Get
            Return _insert
        End Get
        Set(value As UniCommand)
            _insert = value
            Inner.InsertCommand = value.Inner
        End Set
    End Property

    Public Property UpdateCommand As UniCommand
        Get
            Return _update
        End Get
        Set(value As UniCommand)
            _update = value
            Inner.UpdateCommand = value.Inner
        End Set
    End Property

    Public Property DeleteCommand As UniCommand
        Get
            Return _delete
        End Get
        Set(value As UniCommand)
            _delete = value
            Inner.DeleteCommand = value.Inner
        End Set
    End Property

    Public Function Fill(dataTable As DataTable) As Integer
        Return Inner.Fill(dataTable)
    End Function

    Public Function FillSchema(dataTable As DataTable, schemaType As SchemaType) As DataTable
        Return Inner.FillSchema(dataTable, schemaType)
    End Function

    Public Function Update(dataTable As DataTable) As Integer
        Return Inner.Update(dataTable)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Inner.Dispose()
    End Sub

End Class

''' <summary>
''' Devart's UniCommandBuilder derives from DbCommandBuilder. This stub only wraps one and
''' implements IDisposable, so it exposes only the members below.
''' </summary>
Public Class UniCommandBuilder
    Implements IDisposable

    Private ReadOnly _adapter As UniDataAdapter
    Private ReadOnly _inner As DbCommandBuilder

    Public Sub New(adapter As UniDataAdapter)
        _adapter = adapter
        If TypeOf adapter.Inner Is MySqlConnector.MySqlDataAdapter Then
            _inner = New MySqlConnector.MySqlCommandBuilder(CType(adapter.Inner, MySqlConnector.MySqlDataAdapter))
            AddHandler CType(adapter.Inner, MySqlConnector.MySqlDataAdapter).RowUpdating, AddressOf OmitNullColumns
        Else
            _inner = New Mono.Data.Sqlite.SqliteCommandBuilder(CType(adapter.Inner, Mono.Data.Sqlite.SqliteDataAdapter))
        End If
    End Sub

    ''' <summary>
    ''' An INSERT leaves out the columns the new row holds no value for (DBNull), so MySQL fills them: a
    ''' TIMESTAMP column (RoboTimeStamp) with the current time, an AUTO_INCREMENT key with the next
    ''' number. MySqlConnector's builder would write NULL there.
    ''' </summary>
    Private Shared Sub OmitNullColumns(sender As Object, e As MySqlConnector.MySqlRowUpdatingEventArgs)
        If e.StatementType <> StatementType.Insert Then Return
        Dim insert As MySqlConnector.MySqlCommand = CType(CType(e, RowUpdatingEventArgs).Command, MySqlConnector.MySqlCommand)
        Dim kept As List(Of MySqlConnector.MySqlParameter) = insert.Parameters.Cast(Of MySqlConnector.MySqlParameter).Where(Function(p) Not IsDBNull(e.Row(p.SourceColumn))).ToList
        If kept.Count = insert.Parameters.Count Then Return
        ' "INSERT INTO `db`.`table` (`a`, `b`) VALUES (@p1, @p2)"
        Dim command As New MySqlConnector.MySqlCommand(String.Format("{0} ({1}) VALUES ({2})", insert.CommandText.Substring(0, insert.CommandText.IndexOf(" (")),
                                                                     String.Join(", ", kept.Select(Function(p) "`" & p.SourceColumn & "`")),
                                                                     String.Join(", ", kept.Select(Function(p) p.ParameterName))), insert.Connection, insert.Transaction)
        For Each p As MySqlConnector.MySqlParameter In kept
            command.Parameters.AddWithValue(p.ParameterName, e.Row(p.SourceColumn))
        Next
        CType(e, RowUpdatingEventArgs).Command = command
    End Sub

    ''' <summary>False: an UPDATE sets the changed columns only.</summary>
    Public Property SetAllValues As Boolean
        Get
            Return _inner.SetAllValues
        End Get
        Set(value As Boolean)
            _inner.SetAllValues = value
        End Set
    End Property

    Public Function GetInsertCommand() As UniCommand
        Return New UniCommand(_inner.GetInsertCommand(), _adapter.Connection)
    End Function

    Public Function GetUpdateCommand() As UniCommand
        Return New UniCommand(_inner.GetUpdateCommand(), _adapter.Connection)
    End Function

    Public Function GetDeleteCommand() As UniCommand
        Return New UniCommand(_inner.GetDeleteCommand(), _adapter.Connection)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        _inner.Dispose()
    End Sub

End Class
