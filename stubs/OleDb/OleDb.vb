' Stand-in for System.Data.OleDb, which Mono does not implement (and there is no Jet engine here):
' the OleDb classes that mExeSQL and FrmLogin use, on the System.Data.Common base classes, handing
' the work to SQLite through Mono.Data.Sqlite. The connection string's "data source" names the
' SQLite database file; provider, extended properties and password are ignored. "?" parameters
' are bound by position, as OleDb does; Jet's "select top N ..." is sent as "... limit N".
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Data.Common
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public NotInheritable Class OleDbConnection
        Inherits DbConnection
        Private mConnectionString As String = ""
        Friend Sqlite As SqliteConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            mConnectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return mConnectionString
            End Get
            Set(ByVal value As String)
                mConnectionString = value
            End Set
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Dim builder As New DbConnectionStringBuilder With {.ConnectionString = mConnectionString}
                ' Backslashes in the path come back as slashes here; OleDb does not change the
                ' data source.
                Return CStr(builder("data source")).Replace("\"c, "/"c)
            End Get
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' Before the first Open, Sqlite is Nothing, so this throws NullReferenceException;
                ' OleDb throws InvalidOperationException for a closed connection.
                Return Sqlite.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                If Sqlite Is Nothing Then Return ConnectionState.Closed
                Return Sqlite.State
            End Get
        End Property

        Public Overrides Sub Open()
            ' Each call makes a new SQLite connection without checking State, so a second Open
            ' replaces the first connection without closing it. OleDb throws
            ' InvalidOperationException when the connection is already open.
            Sqlite = New SqliteConnection("Data Source=" & DataSource)
            Sqlite.Open()
        End Sub

        Public Overrides Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Close()
        End Sub

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException()
        End Sub

        Public Shadows Function BeginTransaction() As OleDbTransaction
            Return New OleDbTransaction(Me, Sqlite.BeginTransaction())
        End Function

        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            ' The requested isolation level is dropped and SQLite's default is used; OleDb passes
            ' it to the provider.
            Return BeginTransaction()
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OleDbCommand("", Me)
        End Function

        ''' <summary>
        ''' The command builder reads how parameters are written: by position, as "?".
        ''' </summary>
        Public Overrides Function GetSchema(ByVal collectionName As String) As DataTable
            ' The same one-row table comes back whatever collection is asked for; OleDb returns
            ' the named schema collection.
            Dim info As New DataTable(collectionName)
            info.Columns.Add(DbMetaDataColumnNames.ParameterMarkerFormat)
            info.Columns.Add(DbMetaDataColumnNames.ParameterNameMaxLength, GetType(Integer))
            info.Rows.Add("?", 0)
            Return info
        End Function
    End Class

    Public NotInheritable Class OleDbTransaction
        Inherits DbTransaction
        Private ReadOnly mConnection As OleDbConnection
        Friend ReadOnly Sqlite As SqliteTransaction

        Friend Sub New(ByVal connection As OleDbConnection, ByVal transaction As SqliteTransaction)
            mConnection = connection
            Sqlite = transaction
        End Sub

        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return mConnection
            End Get
        End Property

        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return Sqlite.IsolationLevel
            End Get
        End Property

        Public Overrides Sub Commit()
            Sqlite.Commit()
        End Sub

        Public Overrides Sub Rollback()
            Sqlite.Rollback()
        End Sub
    End Class

    Public NotInheritable Class OleDbCommand
        Inherits DbCommand
        Private mConnection As OleDbConnection
        Private mTransaction As OleDbTransaction
        Private ReadOnly mParameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String)
            CommandText = cmdText
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal connection As OleDbConnection)
            CommandText = cmdText
            mConnection = connection
        End Sub

        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        ''' <summary>
        ''' CommandType is kept but ignored: ToSqlite always sends CommandText as SQL text, while
        ''' OleDb also handles StoredProcedure and TableDirect.
        ''' </summary>
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.None

        Public Shadows Property Connection As OleDbConnection
            Get
                Return mConnection
            End Get
            Set(ByVal value As OleDbConnection)
                mConnection = value
            End Set
        End Property

        Protected Overrides Property DbConnection As DbConnection
            Get
                Return mConnection
            End Get
            Set(ByVal value As DbConnection)
                mConnection = CType(value, OleDbConnection)
            End Set
        End Property

        Public Shadows Property Transaction As OleDbTransaction
            Get
                Return mTransaction
            End Get
            Set(ByVal value As OleDbTransaction)
                mTransaction = value
            End Set
        End Property

        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return mTransaction
            End Get
            Set(ByVal value As DbTransaction)
                mTransaction = CType(value, OleDbTransaction)
            End Set
        End Property

        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return mParameters
            End Get
        End Property

        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return mParameters
            End Get
        End Property

        ''' <summary>
        ''' Cancel and Prepare do nothing in this stub. In OleDb, Prepare asks the provider to
        ''' compile the command and needs an open connection.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub

        Public Overrides Sub Prepare()
        End Sub

        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OleDbParameter()
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = ToSqlite()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using cmd As SqliteCommand = ToSqlite()
                Return cmd.ExecuteScalar()
            End Using
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function

        Public Shadows Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
            Return New OleDbDataReader(ToSqlite().ExecuteReader(behavior))
        End Function

        Protected Overrides Function ExecuteDbDataReader(ByVal behavior As CommandBehavior) As DbDataReader
            Return ExecuteReader(behavior)
        End Function

        ''' <summary>
        ''' The SQLite command: Jet's "top N" made a limit, parameters bound in order, unnamed.
        ''' </summary>
        Private Function ToSqlite() As SqliteCommand
            ' Only text that is one select starting with "select top N" is rewritten. For example,
            ' "select top 1 * from mysystable order by lastlogin desc " becomes "select * from
            ' mysystable order by lastlogin desc limit 1", with trailing blanks and semicolons
            ' dropped. A top in a subquery or after distinct is sent unchanged.
            Dim sql As String = Regex.Replace(CommandText, "^\s*select\s+top\s+(\d+)\s+([\s\S]*?)[\s;]*$", "select $2 limit $1", RegexOptions.IgnoreCase)
            Dim cmd As New SqliteCommand(sql, mConnection.Sqlite)
            ' No check is made that a command on a connection with an open transaction carries
            ' that transaction. OleDb throws InvalidOperationException when a command runs without
            ' the connection's pending transaction.
            If mTransaction IsNot Nothing Then cmd.Transaction = mTransaction.Sqlite
            ' Only Value is used: the name, DbType, Size and Direction are ignored, so output
            ' parameters never get a value back.
            For Each p As OleDbParameter In mParameters
                Dim value As Object = p.Value
                ' A parameter left without a value is sent as NULL here; OleDb reports an error
                ' that no value was given.
                If value Is Nothing OrElse TypeOf value Is Type Then value = DBNull.Value
                cmd.Parameters.Add(New SqliteParameter With {.Value = value})
            Next
            Return cmd
        End Function
    End Class

    Public NotInheritable Class OleDbParameter
        Inherits DbParameter

        Public Sub New()
        End Sub

        Public Sub New(ByVal name As String, ByVal value As Object)
            ParameterName = name
            Me.Value = value
        End Sub

        Public Overrides Property DbType As DbType = DbType.Object
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value As Object

        Public Overrides Sub ResetDbType()
            DbType = DbType.Object
        End Sub
    End Class

    Public NotInheritable Class OleDbParameterCollection
        Inherits DbParameterCollection
        Private ReadOnly mList As New List(Of OleDbParameter)

        ''' <summary>
        ''' No parameter is refused here: Nothing, a duplicate, or one already in another collection
        ''' is added. OleDb throws ArgumentNullException or ArgumentException in those cases.
        ''' </summary>
        Public Overloads Function Add(ByVal value As OleDbParameter) As OleDbParameter
            mList.Add(value)
            Return value
        End Function

        Public Overloads Function Add(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Return Add(New OleDbParameter(parameterName, value))
        End Function

        Public Overloads Overrides Function Add(ByVal value As Object) As Integer
            mList.Add(CType(value, OleDbParameter))
            Return mList.Count - 1
        End Function

        Default Public Shadows Property Item(ByVal parameterName As String) As OleDbParameter
            Get
                ' A name that is not in the list gives index -1 and so an
                ' ArgumentOutOfRangeException from the list; OleDb throws
                ' IndexOutOfRangeException.
                Return mList(IndexOf(parameterName))
            End Get
            Set(ByVal value As OleDbParameter)
                mList(IndexOf(parameterName)) = value
            End Set
        End Property

        Public Overrides Sub AddRange(ByVal values As Array)
            For Each value As Object In values
                Add(value)
            Next
        End Sub

        Public Overrides Sub Clear()
            mList.Clear()
        End Sub

        Public Overrides Function Contains(ByVal value As Object) As Boolean
            Return mList.Contains(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function Contains(ByVal value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function

        Public Overrides Sub CopyTo(ByVal array As Array, ByVal index As Integer)
            CType(mList, ICollection).CopyTo(array, index)
        End Sub

        Public Overrides ReadOnly Property Count As Integer
            Get
                Return mList.Count
            End Get
        End Property

        Public Overrides Function GetEnumerator() As IEnumerator
            Return mList.GetEnumerator()
        End Function

        Protected Overrides Function GetParameter(ByVal index As Integer) As DbParameter
            Return mList(index)
        End Function

        Protected Overrides Function GetParameter(ByVal parameterName As String) As DbParameter
            Return mList(IndexOf(parameterName))
        End Function

        Public Overrides Function IndexOf(ByVal value As Object) As Integer
            Return mList.IndexOf(TryCast(value, OleDbParameter))
        End Function

        Public Overrides Function IndexOf(ByVal parameterName As String) As Integer
            Return mList.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Overrides Sub Insert(ByVal index As Integer, ByVal value As Object)
            mList.Insert(index, CType(value, OleDbParameter))
        End Sub

        Public Overrides Sub Remove(ByVal value As Object)
            mList.Remove(CType(value, OleDbParameter))
        End Sub

        Public Overrides Sub RemoveAt(ByVal index As Integer)
            mList.RemoveAt(index)
        End Sub

        Public Overrides Sub RemoveAt(ByVal parameterName As String)
            mList.RemoveAt(IndexOf(parameterName))
        End Sub

        Protected Overrides Sub SetParameter(ByVal index As Integer, ByVal value As DbParameter)
            mList(index) = CType(value, OleDbParameter)
        End Sub

        Protected Overrides Sub SetParameter(ByVal parameterName As String, ByVal value As DbParameter)
            mList(IndexOf(parameterName)) = CType(value, OleDbParameter)
        End Sub

        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return mList
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Reads the rows of a SQLite reader.
    ''' </summary>
    Public NotInheritable Class OleDbDataReader
        Inherits DbDataReader
        Private ReadOnly mReader As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            mReader = reader
        End Sub

        Default Public Overrides ReadOnly Property Item(ByVal ordinal As Integer) As Object
            Get
                Return mReader(ordinal)
            End Get
        End Property

        Default Public Overrides ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return mReader(name)
            End Get
        End Property

        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return mReader.Depth
            End Get
        End Property

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return mReader.FieldCount
            End Get
        End Property

        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return mReader.HasRows
            End Get
        End Property

        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return mReader.IsClosed
            End Get
        End Property

        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return mReader.RecordsAffected
            End Get
        End Property

        Public Overrides Sub Close()
            mReader.Close()
        End Sub

        Public Overrides Function Read() As Boolean
            Return mReader.Read()
        End Function

        Public Overrides Function NextResult() As Boolean
            Return mReader.NextResult()
        End Function

        Public Overrides Function GetSchemaTable() As DataTable
            Return mReader.GetSchemaTable()
        End Function

        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        Public Overrides Function GetName(ByVal ordinal As Integer) As String
            Return mReader.GetName(ordinal)
        End Function

        Public Overrides Function GetOrdinal(ByVal name As String) As Integer
            Return mReader.GetOrdinal(name)
        End Function

        Public Overrides Function GetDataTypeName(ByVal ordinal As Integer) As String
            Return mReader.GetDataTypeName(ordinal)
        End Function

        Public Overrides Function GetFieldType(ByVal ordinal As Integer) As Type
            Return mReader.GetFieldType(ordinal)
        End Function

        Public Overrides Function GetValue(ByVal ordinal As Integer) As Object
            Return mReader.GetValue(ordinal)
        End Function

        Public Overrides Function GetValues(ByVal values As Object()) As Integer
            Return mReader.GetValues(values)
        End Function

        Public Overrides Function IsDBNull(ByVal ordinal As Integer) As Boolean
            Return mReader.IsDBNull(ordinal)
        End Function

        Public Overrides Function GetBoolean(ByVal ordinal As Integer) As Boolean
            Return mReader.GetBoolean(ordinal)
        End Function

        Public Overrides Function GetByte(ByVal ordinal As Integer) As Byte
            Return mReader.GetByte(ordinal)
        End Function

        Public Overrides Function GetBytes(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer As Byte(), ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return mReader.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetChar(ByVal ordinal As Integer) As Char
            Return mReader.GetChar(ordinal)
        End Function

        Public Overrides Function GetChars(ByVal ordinal As Integer, ByVal dataOffset As Long, ByVal buffer As Char(), ByVal bufferOffset As Integer, ByVal length As Integer) As Long
            Return mReader.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function

        Public Overrides Function GetDateTime(ByVal ordinal As Integer) As Date
            Return mReader.GetDateTime(ordinal)
        End Function

        Public Overrides Function GetDecimal(ByVal ordinal As Integer) As Decimal
            Return mReader.GetDecimal(ordinal)
        End Function

        Public Overrides Function GetDouble(ByVal ordinal As Integer) As Double
            Return mReader.GetDouble(ordinal)
        End Function

        Public Overrides Function GetFloat(ByVal ordinal As Integer) As Single
            Return mReader.GetFloat(ordinal)
        End Function

        Public Overrides Function GetGuid(ByVal ordinal As Integer) As Guid
            Return mReader.GetGuid(ordinal)
        End Function

        Public Overrides Function GetInt16(ByVal ordinal As Integer) As Short
            Return mReader.GetInt16(ordinal)
        End Function

        Public Overrides Function GetInt32(ByVal ordinal As Integer) As Integer
            Return mReader.GetInt32(ordinal)
        End Function

        Public Overrides Function GetInt64(ByVal ordinal As Integer) As Long
            Return mReader.GetInt64(ordinal)
        End Function

        Public Overrides Function GetString(ByVal ordinal As Integer) As String
            Return mReader.GetString(ordinal)
        End Function
    End Class

    Public Delegate Sub OleDbRowUpdatingEventHandler(ByVal sender As Object, ByVal e As OleDbRowUpdatingEventArgs)
    Public Delegate Sub OleDbRowUpdatedEventHandler(ByVal sender As Object, ByVal e As OleDbRowUpdatedEventArgs)

    Public NotInheritable Class OleDbRowUpdatingEventArgs
        Inherits RowUpdatingEventArgs

        Public Sub New(ByVal dataRow As DataRow, ByVal command As IDbCommand, ByVal statementType As StatementType, ByVal tableMapping As DataTableMapping)
            MyBase.New(dataRow, command, statementType, tableMapping)
        End Sub

        Public Shadows Property Command As OleDbCommand
            Get
                Return CType(MyBase.Command, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.Command = value
            End Set
        End Property
    End Class

    Public NotInheritable Class OleDbRowUpdatedEventArgs
        Inherits RowUpdatedEventArgs

        Public Sub New(ByVal dataRow As DataRow, ByVal command As IDbCommand, ByVal statementType As StatementType, ByVal tableMapping As DataTableMapping)
            MyBase.New(dataRow, command, statementType, tableMapping)
        End Sub

        Public Shadows ReadOnly Property Command As OleDbCommand
            Get
                Return CType(MyBase.Command, OleDbCommand)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' RowUpdating and RowUpdated are raised for each row, to handlers in the order they were
    ''' attached; the command left in RowUpdating's event args is the one executed.
    ''' </summary>
    Public NotInheritable Class OleDbDataAdapter
        Inherits DbDataAdapter

        Public Event RowUpdating As OleDbRowUpdatingEventHandler
        Public Event RowUpdated As OleDbRowUpdatedEventHandler

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            SelectCommand = New OleDbCommand(selectCommandText, selectConnection)
        End Sub

        Public Shadows Property SelectCommand As OleDbCommand
            Get
                Return CType(MyBase.SelectCommand, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.SelectCommand = value
            End Set
        End Property

        Public Shadows Property InsertCommand As OleDbCommand
            Get
                Return CType(MyBase.InsertCommand, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.InsertCommand = value
            End Set
        End Property

        Public Shadows Property UpdateCommand As OleDbCommand
            Get
                Return CType(MyBase.UpdateCommand, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.UpdateCommand = value
            End Set
        End Property

        Public Shadows Property DeleteCommand As OleDbCommand
            Get
                Return CType(MyBase.DeleteCommand, OleDbCommand)
            End Get
            Set(ByVal value As OleDbCommand)
                MyBase.DeleteCommand = value
            End Set
        End Property

        Protected Overrides Function CreateRowUpdatingEvent(ByVal dataRow As DataRow, ByVal command As IDbCommand, ByVal statementType As StatementType, ByVal tableMapping As DataTableMapping) As RowUpdatingEventArgs
            Return New OleDbRowUpdatingEventArgs(dataRow, command, statementType, tableMapping)
        End Function

        Protected Overrides Function CreateRowUpdatedEvent(ByVal dataRow As DataRow, ByVal command As IDbCommand, ByVal statementType As StatementType, ByVal tableMapping As DataTableMapping) As RowUpdatedEventArgs
            Return New OleDbRowUpdatedEventArgs(dataRow, command, statementType, tableMapping)
        End Function

        Protected Overrides Sub OnRowUpdating(ByVal value As RowUpdatingEventArgs)
            RaiseEvent RowUpdating(Me, CType(value, OleDbRowUpdatingEventArgs))
        End Sub

        Protected Overrides Sub OnRowUpdated(ByVal value As RowUpdatedEventArgs)
            RaiseEvent RowUpdated(Me, CType(value, OleDbRowUpdatedEventArgs))
        End Sub
    End Class

    ''' <summary>
    ''' Derives insert, update and delete from the adapter's select and its key columns.
    ''' </summary>
    Public NotInheritable Class OleDbCommandBuilder
        Inherits DbCommandBuilder

        Public Sub New(ByVal adapter As OleDbDataAdapter)
            QuotePrefix = "["
            QuoteSuffix = "]"
            DataAdapter = adapter
        End Sub

        ''' <summary>
        ''' Left empty, so derived insert, update and delete parameters get no type, size or
        ''' precision from the table's schema, as OleDb's builder gives them. SQLite then binds each
        ''' value by its own type.
        ''' </summary>
        Protected Overrides Sub ApplyParameterInfo(ByVal parameter As DbParameter, ByVal row As DataRow, ByVal statementType As StatementType, ByVal whereClause As Boolean)
        End Sub

        Protected Overrides Function GetParameterName(ByVal parameterOrdinal As Integer) As String
            Return "p" & parameterOrdinal
        End Function

        Protected Overrides Function GetParameterName(ByVal parameterName As String) As String
            Return parameterName
        End Function

        Protected Overrides Function GetParameterPlaceholder(ByVal parameterOrdinal As Integer) As String
            Return "?"
        End Function

        Private Sub OleDbRowUpdatingHandler(ByVal sender As Object, ByVal e As OleDbRowUpdatingEventArgs)
            RowUpdatingHandler(e)
        End Sub

        Protected Overrides Sub SetRowUpdatingHandler(ByVal adapter As DbDataAdapter)
            If adapter Is DataAdapter Then
                RemoveHandler CType(adapter, OleDbDataAdapter).RowUpdating, AddressOf OleDbRowUpdatingHandler
            Else
                AddHandler CType(adapter, OleDbDataAdapter).RowUpdating, AddressOf OleDbRowUpdatingHandler
            End If
        End Sub
    End Class

End Namespace
