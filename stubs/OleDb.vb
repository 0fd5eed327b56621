' Stand-in for System.Data.OleDb with the Access database engine (Jet/ACE) behind it: neither can be had under Mono.
' An .ACCDB/.MDB file is an SQLite file here (Microsoft.Data.Sqlite); the Jet SQL the program sends is translated
' where SQLite differs (JetSql below), and values come back typed as Jet gives them. Only the members the program
' calls. A type declared here wins over Mono's System.Data.OleDb of the same name.
' Other providers (Excel, text, dBase, SQL Server, ...) are not Access files: OleDbConnection.OpenOther hands them to
' the plant-server stand-ins (stubs/Servers.vb); when that returns a SqliteConnection the Jet translation applies to
' it as well.
Imports System.Data.Common
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Namespace System.Data.OleDb

    ''' <summary>
    ''' Imitates the OleDb client over SQLite. OleDbConnection opens an .ACCDB/.MDB path as an
    ''' SQLite file, or passes any other provider to OpenOther. OleDbCommand translates the Jet SQL
    ''' through JetSql, binds the values for SQLite by position and wraps the engine's reader in
    ''' OleDbDataReader, which retypes each value from the column's declared type. SQLite errors
    ''' come back as OleDbException with a Jet error code. This enum lacks some of the library's
    ''' members, such as IDispatch, IUnknown, Filetime, Chapter, PropVariant and VarNumeric; the
    ''' members it has carry the library's values.
    ''' </summary>
    Public Enum OleDbType
        Empty = 0
        SmallInt = 2
        [Integer] = 3
        [Single] = 4
        [Double] = 5
        Currency = 6
        [Date] = 7
        BSTR = 8
        [Error] = 10
        [Boolean] = 11
        [Variant] = 12
        [Decimal] = 14
        TinyInt = 16
        UnsignedTinyInt = 17
        UnsignedSmallInt = 18
        UnsignedInt = 19
        BigInt = 20
        UnsignedBigInt = 21
        Guid = 72
        Binary = 128
        [Char] = 129
        WChar = 130
        Numeric = 131
        DBDate = 133
        DBTime = 134
        DBTimeStamp = 135
        VarChar = 200
        LongVarChar = 201
        VarWChar = 202
        LongVarWChar = 203
        VarBinary = 204
        LongVarBinary = 205
    End Enum

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Columns As New Guid("c8b52214-5cf3-11ce-ade5-00aa0044773d")
        Public Shared ReadOnly Indexes As New Guid("c8b5221e-5cf3-11ce-ade5-00aa0044773d")
    End Class

    ''' <summary>An engine error, with the HRESULT that Jet gives for its kind (the callers test ErrorCode).</summary>
    <Serializable>
    Public NotInheritable Class OleDbException
        Inherits DbException
        ''' <summary>
        ''' The constructor is public here, unlike the library's. The exception carries only the
        ''' given HRESULT and no Errors collection of provider errors, which the library's
        ''' OleDbException has.
        ''' </summary>
        Public Sub New(message As String, errorCode As Integer, inner As Exception)
            MyBase.New(message, inner)
            HResult = errorCode
        End Sub
        Public Overrides ReadOnly Property ErrorCode As Integer
            Get
                Return HResult
            End Get
        End Property
        ''' <summary>
        ''' Only a SqliteException is converted. Any other exception, including one from a
        ''' non-SQLite inner connection or an InvalidCastException from a value conversion, reaches
        ''' the caller as it is, not as OleDbException. For example, a UNIQUE violation (SQLite code
        ''' 19) comes back as ErrorCode -2147217873.
        ''' </summary>
        Friend Shared Function From(ex As Exception) As Exception
            Dim sx = TryCast(ex, SqliteException)
            If sx Is Nothing Then Return ex
            Dim m As String = sx.Message
            Dim code As Integer = -2147467259                                           ' E_FAIL
            If sx.SqliteErrorCode = 19 Then
                code = -2147217873                                                      ' duplicate key, null in a required field
            ElseIf m.Contains("no such table") Then
                code = -2147217865                                                      ' input table not found
            ElseIf m.Contains("no such column") Then
                code = -2147217904                                                      ' no value given for parameters
            ElseIf m.Contains("syntax error") OrElse m.Contains("incomplete input") Then
                code = -2147217900
            End If
            Return New OleDbException(m, code, sx)
        End Function
    End Class

    Public NotInheritable Class OleDbConnection
        Inherits DbConnection

        ''' <summary>Opens a connection string that is not an Access file: the plant-server stand-ins (stubs/Servers.vb).</summary>
        Public Shared OpenOther As Func(Of OleDbConnection, DbConnection) = AddressOf StandIns.ServerStandIn.OpenOther

        Private _cs As String = ""
        Private _state As ConnectionState = ConnectionState.Closed
        Friend Inner As DbConnection
        Friend Tx As OleDbTransaction

        Public Sub New()
        End Sub
        Public Sub New(connectionString As String)
            _cs = If(connectionString, "")
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return _cs
            End Get
            Set(value As String)
                _cs = If(value, "")
            End Set
        End Property
        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property
        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Part("Data Source")
            End Get
        End Property
        Public ReadOnly Property Provider As String
            Get
                Return Part("Provider")
            End Get
        End Property
        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return If(Inner Is Nothing, "", Inner.ServerVersion)
            End Get
        End Property
        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return _state
            End Get
        End Property

        ''' <summary>A value of the connection string, e.g. Part("Data Source"); "" when absent.</summary>
        Public Function Part(key As String) As String
            Try
                Dim b As New DbConnectionStringBuilder With {.ConnectionString = _cs}
                Dim v As Object = Nothing
                If b.TryGetValue(key, v) Then Return CStr(v)
            Catch
            End Try
            Return ""
        End Function

        ''' <summary>True for a database of the Jet/ACE providers (no Extended Properties: those name Excel, text, dBase), or with no provider an .ACCDB/.MDB file.</summary>
        Public ReadOnly Property IsAccessFile As Boolean
            Get
                Dim p As String = Provider.ToUpperInvariant
                If p.StartsWith("MICROSOFT.JET.OLEDB") OrElse p.StartsWith("MICROSOFT.ACE.OLEDB") Then Return Part("Extended Properties") = ""
                Dim ext As String = IO.Path.GetExtension(DataSource).ToUpperInvariant
                Return p = "" AndAlso (ext = ".ACCDB" OrElse ext = ".MDB")
            End Get
        End Property

        Public Overrides Sub Open()
            If _state = ConnectionState.Open Then Throw New InvalidOperationException("The connection is already open.")
            If _cs = "" Then Throw New InvalidOperationException("The ConnectionString property has not been initialized.")
            If IsAccessFile Then
                Dim file As String = DataSource
                If Not IO.File.Exists(JetSql.NativePath(file)) Then Throw New OleDbException("Could not find file '" & file & "'.", -2147467259, Nothing)
                ' The file always opens read-write and unpooled. Of the connection string only
                ' Provider, Data Source and Extended Properties are read, so keys such as Mode or
                ' a database password have no effect, whereas the Jet provider honors them.
                Dim sb As New SqliteConnectionStringBuilder With {.DataSource = JetSql.NativePath(file), .Mode = SqliteOpenMode.ReadWrite, .Pooling = False}
                Dim cn As New SqliteConnection(sb.ToString)
                Try
                    JetSql.EnsureProvider()
                    cn.Open()
                    Using cmd = cn.CreateCommand()
                        cmd.CommandText = "SELECT count(*) FROM sqlite_master"          ' an Access or other file fails here
                        cmd.ExecuteScalar()
                    End Using
                Catch ex As Exception
                    cn.Dispose()
                    Throw New OleDbException("Unrecognized database format '" & file & "'. " & ex.Message, -2147467259, ex)
                End Try
                JetSql.AddFunctions(cn)
                Inner = cn
            ElseIf OpenOther IsNot Nothing Then
                Inner = OpenOther(Me)
                If Inner Is Nothing Then Throw New OleDbException("The provider can't open '" & DataSource & "'.", -2147467259, Nothing)
                If Inner.State <> ConnectionState.Open Then Inner.Open()
                If TypeOf Inner Is SqliteConnection Then JetSql.AddFunctions(DirectCast(Inner, SqliteConnection))
            Else
                ' The library throws InvalidOperationException for a provider that is not
                ' registered on the machine; this stub throws OleDbException instead.
                Throw New OleDbException("The provider of '" & _cs & "' is not available here.", -2147467259, Nothing)
            End If
            _state = ConnectionState.Open
        End Sub

        Public Overrides Sub Close()
            Tx = Nothing
            If Inner IsNot Nothing Then
                Inner.Dispose()
                Inner = Nothing
            End If
            _state = ConnectionState.Closed
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                Close()
                _cs = ""
            End If
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Throw New NotSupportedException()
        End Sub

        Public Shadows Function BeginTransaction() As OleDbTransaction
            Return DirectCast(BeginDbTransaction(IsolationLevel.Unspecified), OleDbTransaction)
        End Function
        ''' <summary>
        ''' The isolationLevel argument is ignored: the engine's transaction starts at its own
        ''' default, and IsolationLevel then reports the engine's level. There is no open check
        ''' either. On a closed connection Inner is Nothing, whereas the library throws
        ''' InvalidOperationException there.
        ''' </summary>
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Tx = New OleDbTransaction(Me, Inner.BeginTransaction())
            Return Tx
        End Function

        Public Shadows Function CreateCommand() As OleDbCommand
            Return New OleDbCommand("", Me)
        End Function
        Protected Overrides Function CreateDbCommand() As DbCommand
            Return CreateCommand()
        End Function

        Public Shared Sub ReleaseObjectPool()
            SqliteConnection.ClearAllPools()
        End Sub

        Private Function Sqlite() As SqliteConnection
            If _state <> ConnectionState.Open Then Throw New InvalidOperationException("The connection is not open.")
            If TypeOf Inner Is StandIns.ServerConnection Then Return DirectCast(Inner, StandIns.ServerConnection).Inner
            Return TryCast(Inner, SqliteConnection)
        End Function

        ''' <summary>The OLE DB schema rowsets Tables and Columns, filtered by the restrictions (catalog, schema, table, type or column).</summary>
        Public Function GetOleDbSchemaTable(schema As Guid, restrictions As Object()) As DataTable
            ' Only the third restriction (table name) and the fourth (table type for Tables,
            ' column name for Columns) filter the rows, and both match without regard to case. The
            ' catalog and schema restrictions are read into r but never used, while the library
            ' passes all of them to the provider.
            Dim r(3) As String
            If restrictions IsNot Nothing Then
                For i As Integer = 0 To Math.Min(3, restrictions.Length - 1)
                    If restrictions(i) IsNot Nothing AndAlso Not IsDBNull(restrictions(i)) Then r(i) = CStr(restrictions(i))
                Next
            End If
            If schema = OleDbSchemaGuid.Tables Then Return JetSql.TablesRowset(Sqlite(), r(2), r(3))
            If schema = OleDbSchemaGuid.Columns Then Return JetSql.ColumnsRowset(Sqlite(), r(2), r(3))
            ' Indexes and every other rowset end here, although OleDbSchemaGuid declares Indexes
            ' and the library's Jet provider returns an index rowset for it.
            Throw New ArgumentException("Schema rowset not supported: " & schema.ToString)
        End Function

        Public Overrides Function GetSchema(collectionName As String) As DataTable
            Return GetSchema(collectionName, Nothing)
        End Function
        ''' <summary>
        ''' Only Tables and Columns answer. The library also answers MetaDataCollections, DataTypes,
        ''' Restrictions, Indexes, Views and others, which end here in ArgumentException.
        ''' </summary>
        Public Overrides Function GetSchema(collectionName As String, restrictionValues As String()) As DataTable
            Dim r As Object() = If(restrictionValues Is Nothing, Nothing, restrictionValues.Cast(Of Object).ToArray)
            Select Case collectionName.ToUpperInvariant
                Case "TABLES" : Return GetOleDbSchemaTable(OleDbSchemaGuid.Tables, r)
                Case "COLUMNS" : Return GetOleDbSchemaTable(OleDbSchemaGuid.Columns, r)
            End Select
            Throw New ArgumentException("Schema collection not supported: " & collectionName)
        End Function
    End Class

    Public NotInheritable Class OleDbTransaction
        Inherits DbTransaction
        Private ReadOnly _cnn As OleDbConnection
        Friend ReadOnly Inner As DbTransaction
        Friend Sub New(cnn As OleDbConnection, inner As DbTransaction)
            _cnn = cnn
            Me.Inner = inner
        End Sub
        Public Shadows ReadOnly Property Connection As OleDbConnection
            Get
                Return _cnn
            End Get
        End Property
        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return _cnn
            End Get
        End Property
        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return Inner.IsolationLevel
            End Get
        End Property
        Public Overrides Sub Commit()
            Inner.Commit()
            If _cnn.Tx Is Me Then _cnn.Tx = Nothing
        End Sub
        Public Overrides Sub Rollback()
            Inner.Rollback()
            If _cnn.Tx Is Me Then _cnn.Tx = Nothing
        End Sub
    End Class

    Public NotInheritable Class OleDbParameter
        Inherits DbParameter
        ''' <summary>
        ''' OleDbType starts as VarWChar and is never inferred from Value. For example, a parameter
        ''' given only an Int32 value still reports DbType.String, whereas the library infers the
        ''' type from the value while none has been set.
        ''' </summary>
        Private _type As OleDbType = OleDbType.VarWChar
        Private _typeSet As Boolean
        Public Sub New()
        End Sub
        Public Sub New(name As String, value As Object)
            ParameterName = name
            Me.Value = value
        End Sub
        Public Sub New(name As String, dataType As OleDbType)
            ParameterName = name
            OleDbType = dataType
        End Sub
        Public Sub New(name As String, dataType As OleDbType, size As Integer)
            Me.New(name, dataType)
            Me.Size = size
        End Sub
        Public Sub New(name As String, dataType As OleDbType, size As Integer, sourceColumn As String)
            Me.New(name, dataType, size)
            Me.SourceColumn = sourceColumn
        End Sub
        Public Property OleDbType As OleDbType
            Get
                Return _type
            End Get
            Set(value As OleDbType)
                _type = value
                _typeSet = True
            End Set
        End Property
        Public Overrides Property DbType As DbType
            Get
                Select Case _type
                    Case OleDbType.SmallInt : Return DbType.Int16
                    Case OleDbType.Integer : Return DbType.Int32
                    Case OleDbType.BigInt : Return DbType.Int64
                    Case OleDbType.Double : Return DbType.Double
                    Case OleDbType.Single : Return DbType.Single
                    Case OleDbType.Boolean : Return DbType.Boolean
                    Case OleDbType.Date, OleDbType.DBDate, OleDbType.DBTimeStamp : Return DbType.DateTime
                    Case OleDbType.Currency, OleDbType.Decimal, OleDbType.Numeric : Return DbType.Decimal
                    Case OleDbType.Binary, OleDbType.VarBinary, OleDbType.LongVarBinary : Return DbType.Binary
                    Case Else : Return DbType.String
                End Select
            End Get
            Set(value As DbType)
                ' The mapping is coarser than the library's. DbType.Date and DbType.DateTime both
                ' become Date, Decimal becomes Currency, and AnsiString, Guid, Byte and the
                ' remaining kinds all become VarWChar. The library maps these separately, for
                ' example DateTime to DBTimeStamp, Decimal to Decimal and Guid to Guid.
                Select Case value
                    Case DbType.Int16 : OleDbType = OleDbType.SmallInt
                    Case DbType.Int32 : OleDbType = OleDbType.Integer
                    Case DbType.Int64 : OleDbType = OleDbType.BigInt
                    Case DbType.Double : OleDbType = OleDbType.Double
                    Case DbType.Single : OleDbType = OleDbType.Single
                    Case DbType.Boolean : OleDbType = OleDbType.Boolean
                    Case DbType.Date, DbType.DateTime : OleDbType = OleDbType.Date
                    Case DbType.Decimal, DbType.Currency : OleDbType = OleDbType.Currency
                    Case DbType.Binary : OleDbType = OleDbType.VarBinary
                    Case Else : OleDbType = OleDbType.VarWChar
                End Select
            End Set
        End Property
        Public Overrides Sub ResetDbType()
            _type = OleDbType.VarWChar
            _typeSet = False
        End Sub
        ''' <summary>
        ''' Direction, Size, IsNullable and the source settings are only stored. Prepared binds each
        ''' value whole, and nothing is ever written back into an output or return-value parameter,
        ''' as the library does for such parameters.
        ''' </summary>
        Public Overrides Property Direction As ParameterDirection = ParameterDirection.Input
        Public Overrides Property IsNullable As Boolean
        Public Overrides Property ParameterName As String = ""
        Public Overrides Property Size As Integer
        Public Overrides Property SourceColumn As String = ""
        Public Overrides Property SourceColumnNullMapping As Boolean
        Public Overrides Property SourceVersion As DataRowVersion = DataRowVersion.Current
        Public Overrides Property Value As Object

        ''' <summary>The value as SQLite stores it: dates as ISO text, booleans 1/0, decimals as doubles.</summary>
        Friend Function SqliteValue() As Object
            Dim v As Object = Value
            If v Is Nothing OrElse IsDBNull(v) Then Return DBNull.Value
            If _typeSet Then
                Select Case _type
                    Case OleDbType.Date, OleDbType.DBDate, OleDbType.DBTimeStamp
                        If Not TypeOf v Is DateTime Then v = Convert.ToDateTime(v, CultureInfo.CurrentCulture)
                    Case OleDbType.Double, OleDbType.Single, OleDbType.Currency, OleDbType.Decimal, OleDbType.Numeric
                        If TypeOf v Is String Then v = Double.Parse(CStr(v), CultureInfo.CurrentCulture)
                End Select
            End If
            If TypeOf v Is DateTime Then Return JetSql.IsoDate(CDate(v))
            If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
            If TypeOf v Is Decimal Then Return CDbl(v)
            Return v
        End Function
    End Class

    Public NotInheritable Class OleDbParameterCollection
        Inherits DbParameterCollection
        Private ReadOnly _items As New List(Of OleDbParameter)

        Public Overloads Function Add(p As OleDbParameter) As OleDbParameter
            _items.Add(p)
            Return p
        End Function
        ''' <summary>
        ''' A null argument is added as a null entry, and the same parameter can be added twice. The
        ''' library throws ArgumentNullException for the first and ArgumentException for the second.
        ''' </summary>
        Public Overloads Overrides Function Add(value As Object) As Integer
            _items.Add(DirectCast(value, OleDbParameter))
            Return _items.Count - 1
        End Function
        Public Overloads Function Add(name As String, value As Object) As OleDbParameter
            Return Add(New OleDbParameter(name, value))
        End Function
        Public Overloads Function Add(name As String, dataType As OleDbType) As OleDbParameter
            Return Add(New OleDbParameter(name, dataType))
        End Function
        Public Overloads Function Add(name As String, dataType As OleDbType, size As Integer) As OleDbParameter
            Return Add(New OleDbParameter(name, dataType, size))
        End Function
        Public Overloads Function Add(name As String, dataType As OleDbType, size As Integer, sourceColumn As String) As OleDbParameter
            Return Add(New OleDbParameter(name, dataType, size, sourceColumn))
        End Function
        Public Function AddWithValue(name As String, value As Object) As OleDbParameter
            Return Add(New OleDbParameter(name, value))
        End Function
        Public Overrides Sub AddRange(values As Array)
            For Each p As Object In values
                Add(p)
            Next
        End Sub
        Public Overrides Sub Clear()
            _items.Clear()
        End Sub
        Public Overrides Function Contains(value As Object) As Boolean
            Return _items.Contains(TryCast(value, OleDbParameter))
        End Function
        Public Overrides Function Contains(value As String) As Boolean
            Return IndexOf(value) >= 0
        End Function
        Public Overrides Sub CopyTo(array As Array, index As Integer)
            DirectCast(_items, ICollection).CopyTo(array, index)
        End Sub
        Public Overrides ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property
        Public Overrides Function GetEnumerator() As IEnumerator
            Return _items.GetEnumerator()
        End Function
        Public Overrides Function IndexOf(value As Object) As Integer
            Return _items.IndexOf(TryCast(value, OleDbParameter))
        End Function
        Public Overrides Function IndexOf(parameterName As String) As Integer
            Return _items.FindIndex(Function(p) String.Equals(p.ParameterName, parameterName, StringComparison.OrdinalIgnoreCase))
        End Function
        Public Overrides Sub Insert(index As Integer, value As Object)
            _items.Insert(index, DirectCast(value, OleDbParameter))
        End Sub
        Public Overrides Sub Remove(value As Object)
            _items.Remove(DirectCast(value, OleDbParameter))
        End Sub
        Public Overrides Sub RemoveAt(index As Integer)
            _items.RemoveAt(index)
        End Sub
        Public Overrides Sub RemoveAt(parameterName As String)
            _items.RemoveAt(IndexOf(parameterName))
        End Sub
        Default Public Shadows Property Item(index As Integer) As OleDbParameter
            Get
                Return _items(index)
            End Get
            Set(value As OleDbParameter)
                _items(index) = value
            End Set
        End Property
        ''' <summary>
        ''' A name that is not in the collection makes IndexOf return -1, so the list throws
        ''' ArgumentOutOfRangeException. The library throws IndexOutOfRangeException naming the
        ''' parameter; the same holds for RemoveAt and GetParameter/SetParameter by name.
        ''' </summary>
        Default Public Shadows Property Item(parameterName As String) As OleDbParameter
            Get
                Return _items(IndexOf(parameterName))
            End Get
            Set(value As OleDbParameter)
                _items(IndexOf(parameterName)) = value
            End Set
        End Property
        Protected Overrides Function GetParameter(index As Integer) As DbParameter
            Return _items(index)
        End Function
        Protected Overrides Function GetParameter(parameterName As String) As DbParameter
            Return _items(IndexOf(parameterName))
        End Function
        Protected Overrides Sub SetParameter(index As Integer, value As DbParameter)
            _items(index) = DirectCast(value, OleDbParameter)
        End Sub
        Protected Overrides Sub SetParameter(parameterName As String, value As DbParameter)
            _items(IndexOf(parameterName)) = DirectCast(value, OleDbParameter)
        End Sub
        Public Overrides ReadOnly Property SyncRoot As Object
            Get
                Return _items
            End Get
        End Property
    End Class

    Public NotInheritable Class OleDbCommand
        Inherits DbCommand
        Implements ICloneable
        Private _cnn As OleDbConnection
        Private _tx As OleDbTransaction
        Private ReadOnly _params As New OleDbParameterCollection

        Public Sub New()
        End Sub
        Public Sub New(cmdText As String)
            CommandText = cmdText
        End Sub
        Public Sub New(cmdText As String, connection As OleDbConnection)
            CommandText = cmdText
            _cnn = connection
        End Sub
        Public Sub New(cmdText As String, connection As OleDbConnection, transaction As OleDbTransaction)
            Me.New(cmdText, connection)
            _tx = transaction
        End Sub

        Public Overrides Property CommandText As String = ""
        Public Overrides Property CommandTimeout As Integer = 30
        Public Overrides Property CommandType As CommandType = CommandType.Text
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource = UpdateRowSource.Both
        Public Shadows Property Connection As OleDbConnection
            Get
                Return _cnn
            End Get
            Set(value As OleDbConnection)
                _cnn = value
            End Set
        End Property
        Protected Overrides Property DbConnection As DbConnection
            Get
                Return _cnn
            End Get
            Set(value As DbConnection)
                _cnn = DirectCast(value, OleDbConnection)
            End Set
        End Property
        Public Shadows Property Transaction As OleDbTransaction
            Get
                Return _tx
            End Get
            Set(value As OleDbTransaction)
                _tx = value
            End Set
        End Property
        Protected Overrides Property DbTransaction As DbTransaction
            Get
                Return _tx
            End Get
            Set(value As DbTransaction)
                _tx = DirectCast(value, OleDbTransaction)
            End Set
        End Property
        Public Shadows ReadOnly Property Parameters As OleDbParameterCollection
            Get
                Return _params
            End Get
        End Property
        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                Return _params
            End Get
        End Property
        Public Shadows Function CreateParameter() As OleDbParameter
            Return New OleDbParameter()
        End Function
        Protected Overrides Function CreateDbParameter() As DbParameter
            Return New OleDbParameter()
        End Function
        ''' <summary>
        ''' Prepare and Cancel do nothing here, so a running statement is not stopped by Cancel. The
        ''' library passes both to the provider.
        ''' </summary>
        Public Overrides Sub Prepare()
        End Sub
        Public Overrides Sub Cancel()
        End Sub
        Public Function Clone() As Object Implements ICloneable.Clone
            Dim c As New OleDbCommand(CommandText, _cnn, _tx) With {.CommandType = CommandType, .CommandTimeout = CommandTimeout, .UpdatedRowSource = UpdatedRowSource}
            For Each p As OleDbParameter In _params
                c.Parameters.Add(New OleDbParameter(p.ParameterName, p.OleDbType, p.Size, p.SourceColumn) With {
                    .Value = p.Value, .Direction = p.Direction, .IsNullable = p.IsNullable,
                    .SourceColumnNullMapping = p.SourceColumnNullMapping, .SourceVersion = p.SourceVersion})
            Next
            Return c
        End Function

        ''' <summary>The engine's command for this text, translated, with the parameters bound in order.</summary>
        Private Function Prepared(ByRef special As String) As DbCommand
            If _cnn Is Nothing Then Throw New InvalidOperationException("ExecuteReader: Connection property has not been initialized.")
            If _cnn.State <> ConnectionState.Open Then Throw New InvalidOperationException("ExecuteReader requires an open and available Connection. The connection's current state is closed.")
            Dim cmd As DbCommand = _cnn.Inner.CreateCommand()
            ' The command always runs in the connection's pending transaction, and its own
            ' Transaction property is never read. A command that does not carry the pending
            ' transaction therefore raises no error, whereas the library throws
            ' InvalidOperationException for it.
            If _cnn.Tx IsNot Nothing Then cmd.Transaction = _cnn.Tx.Inner
            cmd.CommandTimeout = CommandTimeout
            Dim text As String = CommandText
            ' Only TableDirect is rewritten. A StoredProcedure command goes to the engine as its
            ' text, so a saved query name alone is not run the way the Jet provider runs it.
            If CommandType = CommandType.TableDirect Then text = "SELECT * FROM [" & text & "]"
            If TypeOf cmd Is SqliteCommand Then
                Dim names As New List(Of String)
                cmd.CommandText = JetSql.Translate(text, names, special)
                For i As Integer = 0 To names.Count - 1
                    ' Values are taken by position in the collection, not by name. A value missing
                    ' for a name is bound as NULL and surplus values are dropped, whereas the Jet
                    ' provider fails with "No value given for one or more required parameters".
                    Dim p As New SqliteParameter(names(i), If(i < _params.Count, _params(i).SqliteValue(), DBNull.Value))
                    cmd.Parameters.Add(p)
                Next
            Else
                cmd.CommandText = text
                For Each p As OleDbParameter In _params
                    Dim q = cmd.CreateParameter()
                    q.ParameterName = p.ParameterName
                    q.Value = If(p.Value, DBNull.Value)
                    cmd.Parameters.Add(q)
                Next
            End If
            Return cmd
        End Function

        Public Overrides Function ExecuteNonQuery() As Integer
            Dim special As String = Nothing
            Try
                Using cmd = Prepared(special)
                    If special = "ALTER COLUMN" Then Return JetSql.AlterColumn(DirectCast(cmd, SqliteCommand))
                    Return cmd.ExecuteNonQuery()
                End Using
            Catch ex As Exception
                Throw OleDbException.From(ex)
            End Try
        End Function

        Public Overrides Function ExecuteScalar() As Object
            Using r = ExecuteReader()
                If r.Read() AndAlso r.FieldCount > 0 Then Return r.GetValue(0)
            End Using
            Return Nothing
        End Function

        Public Shadows Function ExecuteReader() As OleDbDataReader
            Return ExecuteReader(CommandBehavior.Default)
        End Function
        Public Shadows Function ExecuteReader(behavior As CommandBehavior) As OleDbDataReader
            Dim special As String = Nothing
            Dim cmd As DbCommand = Nothing
            Try
                cmd = Prepared(special)
                Dim rd As DbDataReader = cmd.ExecuteReader(behavior And Not CommandBehavior.CloseConnection)
                Return New OleDbDataReader(rd, cmd, If((behavior And CommandBehavior.CloseConnection) <> 0, _cnn, Nothing))
            Catch ex As Exception
                If cmd IsNot Nothing Then cmd.Dispose()
                Throw OleDbException.From(ex)
            End Try
        End Function
        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return ExecuteReader(behavior)
        End Function
    End Class

    ''' <summary>Rows as Jet types them: the declared column type decides (short -> Int16, date -> DateTime ...).</summary>
    Public NotInheritable Class OleDbDataReader
        Inherits DbDataReader
        Private ReadOnly _r As DbDataReader
        Private ReadOnly _cmd As DbCommand
        Private ReadOnly _closeCnn As OleDbConnection
        Private ReadOnly _types As Type()
        Private _closed As Boolean

        Friend Sub New(r As DbDataReader, cmd As DbCommand, closeCnn As OleDbConnection)
            _r = r
            _cmd = cmd
            _closeCnn = closeCnn
            ReDim _types(r.FieldCount - 1)
            For i As Integer = 0 To r.FieldCount - 1
                _types(i) = JetSql.ClrType(DeclType(i))
            Next
        End Sub
        Private Function DeclType(i As Integer) As String
            ' without a declared type (an expression) the engine names the storage class of the value: no Jet type then
            Try
                Dim d As String = If(_r.GetDataTypeName(i), "")
                If d = "INTEGER" OrElse d = "REAL" OrElse d = "TEXT" OrElse d = "BLOB" Then Return ""
                Return d
            Catch
                Return ""
            End Try
        End Function

        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return _r.FieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return _r.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return _closed
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return _r.RecordsAffected
            End Get
        End Property
        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return 0
            End Get
        End Property
        Public Overrides Function Read() As Boolean
            Return _r.Read()
        End Function
        Public Overrides Function NextResult() As Boolean
            Return _r.NextResult()
        End Function
        Public Overrides Sub Close()
            If _closed Then Return
            _closed = True
            _r.Dispose()
            _cmd.Dispose()
            If _closeCnn IsNot Nothing Then _closeCnn.Close()
        End Sub
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides Function GetName(ordinal As Integer) As String
            Return _r.GetName(ordinal)
        End Function
        Public Overrides Function GetOrdinal(name As String) As Integer
            Return _r.GetOrdinal(name)
        End Function
        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            ' The result is the declared column type as written in the table, such as "text(16)",
            ' or "" for an expression. The library's reader returns OLE DB type names such as
            ' DBTYPE_I4.
            Return DeclType(ordinal)
        End Function
        ''' <summary>
        ''' A column with no Jet type is typed from the engine's storage class. Text reports Object,
        ''' because such text may hold an ISO date that GetValue returns as a Date.
        ''' </summary>
        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            If _types(ordinal) IsNot Nothing Then Return _types(ordinal)
            Dim t As Type = GetType(Object)                                             ' text may hold a date: typed by value
            Try
                Dim st As Type = _r.GetFieldType(ordinal)
                If st Is GetType(Long) Then t = GetType(Integer)
                If st Is GetType(Double) Then t = GetType(Double)
                If st Is GetType(Byte()) Then t = GetType(Byte())
            Catch
            End Try
            Return t
        End Function
        Public Overrides Function GetValue(ordinal As Integer) As Object
            If _r.IsDBNull(ordinal) Then Return DBNull.Value
            Return JetSql.Typed(_r.GetValue(ordinal), _types(ordinal))
        End Function
        Public Overrides Function GetValues(values As Object()) As Integer
            Dim n As Integer = Math.Min(values.Length, FieldCount)
            For i As Integer = 0 To n - 1
                values(i) = GetValue(i)
            Next
            Return n
        End Function
        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return _r.IsDBNull(ordinal)
        End Function
        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return GetValue(ordinal)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return GetValue(GetOrdinal(name))
            End Get
        End Property
        ''' <summary>
        ''' The typed getters convert whatever GetValue returns, so GetInt32 on a Double column
        ''' rounds it and GetBoolean accepts numbers or "True"/"False" text. The library's reader
        ''' throws InvalidCastException whenever the column's type differs from the one asked for.
        ''' </summary>
        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return Convert.ToBoolean(GetValue(ordinal))
        End Function
        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return Convert.ToByte(GetValue(ordinal))
        End Function
        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer As Byte(), bufferOffset As Integer, length As Integer) As Long
            Return _r.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return Convert.ToChar(GetValue(ordinal))
        End Function
        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer As Char(), bufferOffset As Integer, length As Integer) As Long
            Return _r.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return Convert.ToDateTime(GetValue(ordinal))
        End Function
        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return Convert.ToDecimal(GetValue(ordinal))
        End Function
        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return Convert.ToDouble(GetValue(ordinal))
        End Function
        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return Convert.ToSingle(GetValue(ordinal))
        End Function
        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return _r.GetGuid(ordinal)
        End Function
        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return Convert.ToInt16(GetValue(ordinal))
        End Function
        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return Convert.ToInt32(GetValue(ordinal))
        End Function
        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return Convert.ToInt64(GetValue(ordinal))
        End Function
        Public Overrides Function GetString(ordinal As Integer) As String
            Dim v As Object = GetValue(ordinal)
            If TypeOf v Is String Then Return CStr(v)
            Throw New InvalidCastException("Specified cast is not valid.")
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return New DbEnumerator(Me)
        End Function

        ''' <summary>The columns as Jet describes them, with the key a unique index gives where the table has no primary key.</summary>
        Public Overrides Function GetSchemaTable() As DataTable
            Dim t As DataTable = _r.GetSchemaTable()
            If t Is Nothing Then Return Nothing
            For Each name As String In {"IsKey", "IsUnique", "IsAutoIncrement", "IsLong", "IsReadOnly", "IsRowVersion", "IsHidden"}
                If Not t.Columns.Contains(name) Then t.Columns.Add(name, GetType(Boolean))
            Next
            If Not t.Columns.Contains("ProviderType") Then t.Columns.Add("ProviderType", GetType(Integer))
            t.Columns("DataType").ReadOnly = False
            For Each c As DataColumn In t.Columns
                c.ReadOnly = False
            Next
            Dim cn = TryCast(_cmd.Connection, SqliteConnection)
            Dim keyTables As New Dictionary(Of String, HashSet(Of String))(StringComparer.OrdinalIgnoreCase)
            For i As Integer = 0 To t.Rows.Count - 1
                Dim row As DataRow = t.Rows(i)
                Dim decl As String = DeclType(i)
                row("DataType") = If(JetSql.ClrType(decl), GetFieldType(i))
                row("ProviderType") = CInt(JetSql.OleType(decl))
                row("ColumnSize") = JetSql.TextSize(decl)
                row("IsLong") = JetSql.OleType(decl) = OleDbType.LongVarWChar OrElse JetSql.OleType(decl) = OleDbType.LongVarBinary
                row("IsRowVersion") = False
                row("IsHidden") = False
                row("IsReadOnly") = Convert.IsDBNull(row("BaseColumnName"))
                If t.Columns.Contains("BaseCatalogName") Then row("BaseCatalogName") = DBNull.Value
                If t.Columns.Contains("BaseSchemaName") Then row("BaseSchemaName") = DBNull.Value
                If Convert.IsDBNull(row("IsKey")) Then row("IsKey") = False
                If Convert.IsDBNull(row("IsUnique")) Then row("IsUnique") = False
                If Convert.IsDBNull(row("IsAutoIncrement")) Then row("IsAutoIncrement") = False
                Dim tbl As String = If(Convert.IsDBNull(row("BaseTableName")), "", CStr(row("BaseTableName")))
                If cn IsNot Nothing AndAlso tbl <> "" AndAlso Not keyTables.ContainsKey(tbl) Then keyTables(tbl) = JetSql.KeyColumns(cn, tbl)
            Next
            ' Jet reports the columns of a unique index as the key when the table has no primary key
            For Each kv In keyTables
                Dim rows = t.Rows.Cast(Of DataRow).Where(Function(r) String.Equals(r("BaseTableName").ToString, kv.Key, StringComparison.OrdinalIgnoreCase)).ToList
                If rows.Any(Function(r) CBool(r("IsKey"))) Then Continue For
                Dim have = rows.Select(Function(r) r("BaseColumnName").ToString).ToList
                If kv.Value.Count = 0 OrElse Not kv.Value.All(Function(k) have.Contains(k, StringComparer.OrdinalIgnoreCase)) Then Continue For
                For Each r In rows
                    If kv.Value.Contains(r("BaseColumnName").ToString) Then r("IsKey") = True
                Next
            Next
            Return t
        End Function
    End Class

    Public NotInheritable Class OleDbDataAdapter
        Inherits DbDataAdapter

        ''' <summary>
        ''' RowUpdating uses the general RowUpdatingEventArgs, where the library declares it with
        ''' OleDbRowUpdatingEventArgs. There is no RowUpdated event here.
        ''' </summary>
        Public Event RowUpdating As EventHandler(Of RowUpdatingEventArgs)

        Public Sub New()
        End Sub
        Public Sub New(selectCommand As OleDbCommand)
            Me.SelectCommand = selectCommand
        End Sub
        Public Sub New(selectCommandText As String, selectConnection As OleDbConnection)
            Me.New(New OleDbCommand(selectCommandText, selectConnection))
        End Sub
        Public Sub New(selectCommandText As String, selectConnectionString As String)
            Me.New(New OleDbCommand(selectCommandText, New OleDbConnection(selectConnectionString)))
        End Sub

        Public Shadows Property SelectCommand As OleDbCommand
            Get
                Return DirectCast(MyBase.SelectCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.SelectCommand = value
            End Set
        End Property
        Public Shadows Property InsertCommand As OleDbCommand
            Get
                Return DirectCast(MyBase.InsertCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.InsertCommand = value
            End Set
        End Property
        Public Shadows Property UpdateCommand As OleDbCommand
            Get
                Return DirectCast(MyBase.UpdateCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.UpdateCommand = value
            End Set
        End Property
        Public Shadows Property DeleteCommand As OleDbCommand
            Get
                Return DirectCast(MyBase.DeleteCommand, OleDbCommand)
            End Get
            Set(value As OleDbCommand)
                MyBase.DeleteCommand = value
            End Set
        End Property

        Protected Overrides Sub OnRowUpdating(value As RowUpdatingEventArgs)
            RaiseEvent RowUpdating(Me, value)
        End Sub
    End Class

    Public NotInheritable Class OleDbCommandBuilder
        Inherits DbCommandBuilder

        Public Sub New()
            ' Brackets are set as the quote prefix and suffix from the start, while the library's
            ' builder leaves both empty until they are assigned.
            QuotePrefix = "["
            QuoteSuffix = "]"
        End Sub
        Public Sub New(adapter As OleDbDataAdapter)
            Me.New()
            DataAdapter = adapter
        End Sub
        Public Shadows Property DataAdapter As OleDbDataAdapter
            Get
                Return DirectCast(MyBase.DataAdapter, OleDbDataAdapter)
            End Get
            Set(value As OleDbDataAdapter)
                MyBase.DataAdapter = value
            End Set
        End Property
        ''' <summary>
        ''' Only the update command has a typed shadow. GetInsertCommand and GetDeleteCommand come
        ''' from DbCommandBuilder and return DbCommand, where the library returns OleDbCommand.
        ''' </summary>
        Public Shadows Function GetUpdateCommand() As OleDbCommand
            Return DirectCast(MyBase.GetUpdateCommand(), OleDbCommand)
        End Function
        Protected Overrides Sub ApplyParameterInfo(parameter As DbParameter, datarow As DataRow, statementType As StatementType, whereClause As Boolean)
            ' Only the OleDb type is copied from the schema row's ProviderType. Precision and
            ' scale are not set, which the library also applies when the schema row gives them.
            DirectCast(parameter, OleDbParameter).OleDbType = CType(CInt(datarow("ProviderType")), OleDbType)
        End Sub
        Protected Overrides Function GetParameterName(parameterOrdinal As Integer) As String
            Return "p" & parameterOrdinal.ToString(CultureInfo.InvariantCulture)
        End Function
        Protected Overrides Function GetParameterName(parameterName As String) As String
            Return "@" & parameterName
        End Function
        Protected Overrides Function GetParameterPlaceholder(parameterOrdinal As Integer) As String
            Return "?"
        End Function
        Public Overrides Function QuoteIdentifier(unquotedIdentifier As String) As String
            ' The QuotePrefix and QuoteSuffix properties are not consulted, and a "]" inside the
            ' name is not doubled. The library builds the quoted name from those properties and
            ' doubles an embedded suffix.
            Return "[" & unquotedIdentifier & "]"
        End Function
        Protected Overrides Sub SetRowUpdatingHandler(adapter As DbDataAdapter)
            Dim a = DirectCast(adapter, OleDbDataAdapter)
            If adapter Is MyBase.DataAdapter Then
                RemoveHandler a.RowUpdating, AddressOf OnRowUpdating
            Else
                AddHandler a.RowUpdating, AddressOf OnRowUpdating
            End If
        End Sub
        Private Sub OnRowUpdating(sender As Object, e As RowUpdatingEventArgs)
            RowUpdatingHandler(e)
        End Sub
    End Class

    ''' <summary>
    ''' Jet SQL on SQLite: the statement is re-written token by token where the two differ; what both read alike passes
    ''' unchanged ([brackets], aggregates). Dates are stored as ISO text 'yyyy-MM-dd HH:mm:ss', which sorts and
    ''' compares as the dates do.
    ''' </summary>
    Public NotInheritable Class JetSql
        Private Sub New()
        End Sub
        Private Shared _provider As Boolean

        Friend Shared Sub EnsureProvider()
            If _provider Then Return
            Try
                SQLitePCL.raw.SetProvider(New SQLitePCL.SQLite3Provider_e_sqlite3())
            Catch ex As Exception
                Throw New OleDbException("The SQLite engine (e_sqlite3) can't be loaded: " & ex.Message, -2147467259, ex)
            End Try
            _provider = True
        End Sub

        ''' <summary>
        ''' The file as the native engine must name it: the program writes paths with backslashes and in any case, which
        ''' Mono's file functions map (MONO_IOMAP) but SQLite does not. Each part is matched as the folder spells it.
        ''' </summary>
        Public Shared Function NativePath(file As String) As String
            If IO.Path.DirectorySeparatorChar = "\"c Then Return file
            If IO.File.Exists(file.Replace("\"c, "/"c)) Then Return file.Replace("\"c, "/"c)
            Dim parts = file.Replace("\"c, "/"c).Split("/"c)
            Dim p As String = If(parts(0) = "", "/", parts(0))
            For i As Integer = 1 To parts.Length - 1
                If parts(i) = "" Then Continue For
                Dim exact As String = IO.Path.Combine(p, parts(i))
                Dim found As String = Nothing
                Try
                    found = IO.Directory.GetFileSystemEntries(p).FirstOrDefault(Function(e) IO.Path.GetFileName(e) = parts(i))
                    If found Is Nothing Then found = IO.Directory.GetFileSystemEntries(p).FirstOrDefault(Function(e) String.Equals(IO.Path.GetFileName(e), parts(i), StringComparison.OrdinalIgnoreCase))
                Catch
                End Try
                p = If(found, exact)
            Next
            Return p
        End Function

        Public Shared Function IsoDate(d As Date) As String
            If d.Millisecond = 0 Then Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
            Return d.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        End Function

        Private Shared ReadOnly IsoRx As New Regex("^\d{4}-\d{2}-\d{2}( \d{2}:\d{2}(:\d{2}(\.\d+)?)?)?$")

        ''' <summary>A stored value in the CLR type Jet gives for the column (t), or, without a declared type, as stored (ISO text as a date).</summary>
        Friend Shared Function Typed(v As Object, t As Type) As Object
            If t Is Nothing Then
                If TypeOf v Is String AndAlso IsoRx.IsMatch(CStr(v)) Then Return ToDate(v)
                If TypeOf v Is Long Then
                    Dim l As Long = CLng(v)
                    If l >= Integer.MinValue AndAlso l <= Integer.MaxValue Then Return CInt(l)
                End If
                Return v
            End If
            If t Is GetType(Date) Then Return ToDate(v)
            If t Is GetType(Boolean) Then Return Convert.ToDouble(v, CultureInfo.InvariantCulture) <> 0
            If t Is GetType(String) Then
                If TypeOf v Is Double Then Return CDbl(v).ToString("R", CultureInfo.InvariantCulture)
                Return Convert.ToString(v, CultureInfo.InvariantCulture)
            End If
            If t Is GetType(Byte()) Then Return If(TypeOf v Is Byte(), v, Encoding.UTF8.GetBytes(v.ToString))
            If TypeOf v Is String Then
                Dim d As Double
                If Not Double.TryParse(CStr(v), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return v
                v = d
            End If
            Return Convert.ChangeType(v, t, CultureInfo.InvariantCulture)
        End Function

        Friend Shared Function ToDate(v As Object) As Object
            If TypeOf v Is String Then
                Dim d As Date
                If Date.TryParse(CStr(v), CultureInfo.InvariantCulture, DateTimeStyles.None, d) Then Return d
                Return v
            End If
            Return Date.FromOADate(Convert.ToDouble(v, CultureInfo.InvariantCulture))
        End Function

        ''' <summary>The OLE DB type of a declared column type, e.g. "text(16)" -> WChar, "short" -> SmallInt.</summary>
        Friend Shared Function OleType(decl As String) As OleDbType
            Dim d As String = Regex.Replace(If(decl, "").ToUpperInvariant, "\s*\(.*$", "").Trim
            Select Case d
                Case "" : Return OleDbType.Variant
                Case "SHORT", "SMALLINT", "INTEGER2" : Return OleDbType.SmallInt
                Case "LONG", "INT", "INTEGER", "INTEGER4", "COUNTER", "AUTOINCREMENT" : Return OleDbType.Integer
                Case "BIGINT" : Return OleDbType.BigInt
                Case "BYTE", "TINYINT", "INTEGER1" : Return OleDbType.UnsignedTinyInt
                Case "SINGLE", "REAL", "FLOAT4", "IEEESINGLE" : Return OleDbType.Single
                Case "DOUBLE", "FLOAT", "FLOAT8", "NUMBER", "IEEEDOUBLE" : Return OleDbType.Double
                Case "CURRENCY", "MONEY" : Return OleDbType.Currency
                Case "DECIMAL", "NUMERIC", "DEC" : Return OleDbType.Numeric
                Case "DATE", "DATETIME", "TIME", "TIMESTAMP" : Return OleDbType.Date
                Case "BIT", "YESNO", "LOGICAL", "LOGICAL1", "BOOLEAN" : Return OleDbType.Boolean
                Case "MEMO", "LONGTEXT", "LONGCHAR", "NOTE", "NTEXT" : Return OleDbType.LongVarWChar
                Case "LONGBINARY", "OLEOBJECT", "GENERAL", "IMAGE", "BLOB" : Return OleDbType.LongVarBinary
                Case "BINARY", "VARBINARY" : Return OleDbType.Binary
                Case "GUID", "UNIQUEIDENTIFIER" : Return OleDbType.Guid
            End Select
            Return OleDbType.WChar                                                      ' TEXT, CHAR, VARCHAR, STRING ...
        End Function

        Friend Shared Function ClrType(decl As String) As Type
            Select Case OleType(decl)
                Case OleDbType.Variant : Return Nothing
                Case OleDbType.SmallInt : Return GetType(Short)
                Case OleDbType.Integer : Return GetType(Integer)
                Case OleDbType.BigInt : Return GetType(Long)
                Case OleDbType.UnsignedTinyInt : Return GetType(Byte)
                Case OleDbType.Single : Return GetType(Single)
                Case OleDbType.Double : Return GetType(Double)
                Case OleDbType.Currency, OleDbType.Numeric : Return GetType(Decimal)
                Case OleDbType.Date : Return GetType(Date)
                Case OleDbType.Boolean : Return GetType(Boolean)
                Case OleDbType.LongVarBinary, OleDbType.Binary : Return GetType(Byte())
                Case OleDbType.Guid : Return GetType(Guid)
            End Select
            Return GetType(String)
        End Function

        ''' <summary>The size of a text column ("text(16)" -> 16; text without size 255, memo and others as Jet reports them).</summary>
        Friend Shared Function TextSize(decl As String) As Integer
            Dim m = Regex.Match(If(decl, ""), "\(\s*(\d+)")
            Select Case OleType(decl)
                Case OleDbType.WChar : Return If(m.Success, CInt(m.Groups(1).Value), 255)
                Case OleDbType.LongVarWChar, OleDbType.LongVarBinary : Return 1073741823
                Case OleDbType.SmallInt : Return 2
                Case OleDbType.Integer, OleDbType.Single : Return 4
                Case OleDbType.UnsignedTinyInt, OleDbType.Boolean : Return If(OleType(decl) = OleDbType.Boolean, 2, 1)
                Case OleDbType.Binary : Return If(m.Success, CInt(m.Groups(1).Value), 510)
                Case OleDbType.Guid : Return 16
            End Select
            Return 8
        End Function

        ''' <summary>The functions of Jet SQL that the program uses and SQLite lacks, as SQL functions of the connection.</summary>
        Friend Shared Sub AddFunctions(cn As SqliteConnection)
            cn.CreateFunction(Of Object)("DATESERIAL", Function(a As Object()) IsoDate(New Date(CInt(a(0)), 1, 1).AddMonths(CInt(a(1)) - 1).AddDays(CInt(a(2)) - 1)), True)
            cn.CreateFunction(Of Object)("YEAR", Function(a As Object()) DatePart(a, Function(d) d.Year), True)
            cn.CreateFunction(Of Object)("MONTH", Function(a As Object()) DatePart(a, Function(d) d.Month), True)
            cn.CreateFunction(Of Object)("DAY", Function(a As Object()) DatePart(a, Function(d) d.Day), True)
            cn.CreateFunction(Of Object)("HOUR", Function(a As Object()) DatePart(a, Function(d) d.Hour), True)
            cn.CreateFunction(Of Object)("CDBL", Function(a As Object()) ToDouble(a(0)), True)
        End Sub
        Private Shared Function IsNull(v As Object) As Boolean
            Return v Is Nothing OrElse Convert.IsDBNull(v)
        End Function
        Private Shared Function DatePart(a As Object(), f As Func(Of Date, Integer)) As Object
            If IsNull(a(0)) Then Return DBNull.Value
            Dim d As Object = ToDate(a(0))
            If Not TypeOf d Is Date Then Return DBNull.Value
            Return f(CDate(d))
        End Function
        Private Shared Function ToDouble(v As Object) As Object
            If IsNull(v) Then Return DBNull.Value
            If TypeOf v Is String Then
                Dim d As Double
                If Double.TryParse(CStr(v).Trim.Replace(","c, "."c), NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
                Throw New InvalidCastException("Data type mismatch in criteria expression.")
            End If
            Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
        End Function

        '--- the translation ---------------------------------------------------------------------------------------

        Private Enum TK
            Space
            Word
            Quoted      ' [name] or `name`
            Str         ' 'text' (already in SQLite form)
            Num
            Param
            Punct
        End Enum
        Private Structure Tok
            Dim Kind As TK
            Dim Text As String
            Sub New(k As TK, t As String)
                Kind = k
                Text = t
            End Sub
            Function Is_(word As String) As Boolean
                Return Kind = TK.Word AndAlso String.Equals(Text, word, StringComparison.OrdinalIgnoreCase)
            End Function
        End Structure

        ''' <summary>A Jet date literal (the text between # #) as ISO text; two-digit years as Jet reads them (00-29 -> 20xx).</summary>
        Public Shared Function JetDate(lit As String) As String
            Dim s As String = lit.Trim
            Dim m = Regex.Match(s, "^(\d{1,2})[/.-](\d{1,2})[/.-](\d{2,4})(?:\s+(.*))?$")
            Dim y, mo, d As Integer
            Dim timePart As String = ""
            If m.Success Then
                mo = CInt(m.Groups(1).Value) : d = CInt(m.Groups(2).Value) : y = CInt(m.Groups(3).Value)
                If m.Groups(3).Value.Length <= 2 Then y += If(y < 30, 2000, 1900)
                timePart = m.Groups(4).Value
            Else
                m = Regex.Match(s, "^(\d{4})-(\d{1,2})-(\d{1,2})(?:[ T](.*))?$")
                If Not m.Success Then
                    Dim t As Date
                    If Date.TryParse(s, CultureInfo.InvariantCulture, DateTimeStyles.None, t) Then Return IsoDate(t)
                    Throw New OleDbException("Syntax error in date in query expression '#" & lit & "#'.", -2147217900, Nothing)
                End If
                y = CInt(m.Groups(1).Value) : mo = CInt(m.Groups(2).Value) : d = CInt(m.Groups(3).Value)
                timePart = m.Groups(4).Value
            End If
            Dim result As New Date(y, mo, d)
            If timePart.Trim <> "" Then
                Dim tt As Date
                If Not Date.TryParse("2000-01-01 " & timePart.Trim, CultureInfo.InvariantCulture, DateTimeStyles.None, tt) Then
                    Throw New OleDbException("Syntax error in date in query expression '#" & lit & "#'.", -2147217900, Nothing)
                End If
                result = result.Add(tt.TimeOfDay)
            End If
            Return IsoDate(result)
        End Function

        Private Shared Function Tokenize(sql As String, names As List(Of String)) As List(Of Tok)
            Dim toks As New List(Of Tok)
            Dim i As Integer = 0
            Dim n As Integer = sql.Length
            Dim q As Integer = 0
            While i < n
                Dim c As Char = sql(i)
                Dim j As Integer = i + 1
                If Char.IsWhiteSpace(c) Then
                    While j < n AndAlso Char.IsWhiteSpace(sql(j)) : j += 1 : End While
                    toks.Add(New Tok(TK.Space, " "))
                ElseIf c = "'"c OrElse c = """"c Then                                 ' Jet reads "text" as a string too
                    Dim sb As New StringBuilder
                    Do
                        If j >= n Then Throw New OleDbException("Syntax error in string in query expression.", -2147217900, Nothing)
                        If sql(j) = c Then
                            If j + 1 < n AndAlso sql(j + 1) = c Then
                                sb.Append(c) : j += 2 : Continue Do
                            End If
                            j += 1 : Exit Do
                        End If
                        sb.Append(sql(j)) : j += 1
                    Loop
                    toks.Add(New Tok(TK.Str, "'" & sb.ToString.Replace("'", "''") & "'"))
                ElseIf c = "["c OrElse c = "`"c Then
                    Dim close As Char = If(c = "["c, "]"c, "`"c)
                    j = sql.IndexOf(close, i + 1)
                    If j < 0 Then Throw New OleDbException("Invalid bracketing of name.", -2147217900, Nothing)
                    j += 1
                    toks.Add(New Tok(TK.Quoted, "[" & sql.Substring(i + 1, j - i - 2) & "]"))
                ElseIf c = "#"c Then
                    j = sql.IndexOf("#"c, i + 1)
                    If j < 0 Then Throw New OleDbException("Syntax error in date in query expression.", -2147217900, Nothing)
                    j += 1
                    toks.Add(New Tok(TK.Str, "'" & JetDate(sql.Substring(i + 1, j - i - 2)) & "'"))
                ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso j < n AndAlso Char.IsDigit(sql(j))) Then
                    While j < n AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "."c OrElse ((sql(j) = "+"c OrElse sql(j) = "-"c) AndAlso (sql(j - 1) = "E"c OrElse sql(j - 1) = "e"c)))
                        j += 1
                    End While
                    toks.Add(New Tok(TK.Num, sql.Substring(i, j - i)))
                ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "$"c Then
                    While j < n AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c OrElse sql(j) = "$"c) : j += 1 : End While
                    toks.Add(New Tok(TK.Word, sql.Substring(i, j - i)))
                ElseIf c = "?"c Then
                    q += 1
                    Dim nm As String = "@p" & q & "_"
                    names.Add(nm)
                    toks.Add(New Tok(TK.Param, nm))
                ElseIf (c = "@"c OrElse c = ":"c) AndAlso j < n AndAlso (Char.IsLetter(sql(j)) OrElse sql(j) = "_"c) Then
                    While j < n AndAlso (Char.IsLetterOrDigit(sql(j)) OrElse sql(j) = "_"c) : j += 1 : End While
                    Dim nm As String = "@" & sql.Substring(i + 1, j - i - 1)
                    If Not names.Contains(nm, StringComparer.OrdinalIgnoreCase) Then names.Add(nm)   ' one value for each name, as Jet binds them
                    toks.Add(New Tok(TK.Param, nm))
                ElseIf (c = "<"c OrElse c = ">"c OrElse c = "!"c) AndAlso j < n AndAlso (sql(j) = "="c OrElse sql(j) = ">"c) Then
                    j += 1
                    toks.Add(New Tok(TK.Punct, sql.Substring(i, 2)))
                Else
                    toks.Add(New Tok(TK.Punct, c.ToString))
                End If
                i = j
            End While
            Return toks
        End Function

        Private Shared Function Words(toks As List(Of Tok)) As List(Of Integer)
            Return Enumerable.Range(0, toks.Count).Where(Function(k) toks(k).Kind <> TK.Space).ToList
        End Function

        ''' <summary>
        ''' Jet SQL as SQLite reads it. names receives the parameter names in the order of their values;
        ''' special is "ALTER COLUMN" where the statement needs more than one SQLite statement (AlterColumn).
        ''' </summary>
        Public Shared Function Translate(sql As String, names As List(Of String), ByRef special As String) As String
            special = Nothing
            Dim toks = Tokenize(If(sql, "").Trim.TrimEnd(";"c), names)
            Dim w = Words(toks)
            If w.Count = 0 Then Return ""
            Dim first As String = toks(w(0)).Text.ToUpperInvariant
            Select Case first
                Case "SELECT", "(" : Return Join(SelectTop(toks))
                Case "DELETE"
                    ' DELETE [*|T.*] FROM T [alias] WHERE ...
                    Dim f As Integer = w.FindIndex(Function(k) toks(k).Is_("FROM"))
                    For k As Integer = 1 To f - 1
                        toks(w(k)) = New Tok(TK.Space, "")
                    Next
                    If f > 0 AndAlso f + 2 < w.Count AndAlso toks(w(f + 2)).Kind = TK.Word AndAlso Not toks(w(f + 2)).Is_("WHERE") AndAlso Not toks(w(f + 2)).Is_("AS") Then
                        toks(w(f + 2)) = New Tok(TK.Word, "AS " & toks(w(f + 2)).Text)
                    End If
                    Return Join(SelectTop(toks))
                Case "UPDATE"
                    If w.Count > 3 AndAlso toks(w(2)).Kind = TK.Word AndAlso Not toks(w(2)).Is_("SET") AndAlso Not toks(w(2)).Is_("AS") Then
                        toks(w(2)) = New Tok(TK.Word, "AS " & toks(w(2)).Text)
                    End If
                    Return Join(SelectTop(toks))
                Case "INSERT"
                    Return Join(SelectTop(toks))
                Case "CREATE"
                    If w.Count > 2 AndAlso toks(w(1)).Is_("TABLE") Then Return CreateTable(toks, w)
                    Dim ix As Integer = If(toks(w(1)).Is_("UNIQUE"), 2, 1)
                    If toks(w(ix)).Is_("INDEX") AndAlso w.Count > ix + 3 Then
                        ' index names are per table in Jet, per file in SQLite; WITH PRIMARY/DISALLOW NULL/IGNORE NULL dropped
                        Dim tbl As String = Unquote(toks(w(ix + 3)).Text)
                        toks(w(ix + 1)) = New Tok(TK.Quoted, "[" & tbl & "_" & Unquote(toks(w(ix + 1)).Text) & "]")
                        Dim wi As Integer = w.FindIndex(Function(k) toks(k).Is_("WITH"))
                        If wi > 0 Then toks.RemoveRange(w(wi), toks.Count - w(wi))
                    End If
                    Return Join(toks)
                Case "DROP"
                    If w.Count >= 5 AndAlso toks(w(1)).Is_("INDEX") AndAlso toks(w(3)).Is_("ON") Then
                        Return "DROP INDEX [" & Unquote(toks(w(4)).Text) & "_" & Unquote(toks(w(2)).Text) & "]"
                    End If
                    Return Join(toks)
                Case "ALTER"
                    If w.Count > 5 AndAlso toks(w(3)).Is_("ALTER") Then
                        special = "ALTER COLUMN"
                        Dim c As Integer = If(toks(w(4)).Is_("COLUMN"), 5, 4)
                        Return Unquote(toks(w(2)).Text) & vbLf & Unquote(toks(w(c)).Text) & vbLf & ColumnType(toks.GetRange(w(c) + 1, toks.Count - w(c) - 1), False)
                    End If
                    If w.Count > 4 AndAlso toks(w(3)).Is_("ADD") AndAlso Not toks(w(4)).Is_("CONSTRAINT") Then
                        Dim c As Integer = If(toks(w(4)).Is_("COLUMN"), 5, 4)
                        Return "ALTER TABLE " & toks(w(2)).Text & " ADD COLUMN " & toks(w(c)).Text & " " & ColumnType(toks.GetRange(w(c) + 1, toks.Count - w(c) - 1), False)
                    End If
                    Return Join(toks)
            End Select
            Return Join(toks)
        End Function

        Private Shared Function Unquote(s As String) As String
            If s.StartsWith("[") AndAlso s.EndsWith("]") Then Return s.Substring(1, s.Length - 2)
            Return s
        End Function

        Private Shared Function Join(toks As IEnumerable(Of Tok)) As String
            Dim sb As New StringBuilder
            For Each t In toks
                sb.Append(t.Text)
            Next
            Return sb.ToString.Trim
        End Function

        ''' <summary>
        ''' SELECT [DISTINCT] TOP n ... -> SELECT ... LIMIT n, at every depth. Where selects are joined by UNION and one
        ''' of them carries its own TOP or ORDER BY, it becomes SELECT * FROM (...) so that they stay its own.
        ''' </summary>
        Private Shared Function SelectTop(toks As List(Of Tok)) As List(Of Tok)
            Dim out As New List(Of Tok)
            Dim i As Integer = 0
            While i < toks.Count
                Dim t = toks(i)
                If t.Is_("SELECT") Then
                    out.AddRange(Segment(toks, i, i))
                Else
                    If t.Is_("DISTINCTROW") Then t = New Tok(TK.Word, "DISTINCT")
                    out.Add(t)
                    i += 1
                End If
            End While
            Return out
        End Function

        ''' <summary>A compound select from start (at depth 0 of it) to its closing paren or the end, which last receives.</summary>
        Private Shared Function Segment(toks As List(Of Tok), start As Integer, ByRef last As Integer) As List(Of Tok)
            Dim parts As New List(Of List(Of Tok))
            Dim tops As New List(Of String)
            Dim ordered As New List(Of Boolean)
            Dim cur As New List(Of Tok)
            Dim top As String = Nothing
            Dim hasOrder As Boolean, hasGroup As Boolean
            Dim depth As Integer = 0
            Dim i As Integer = start
            Dim unions As New List(Of String)
            While i < toks.Count
                Dim t = toks(i)
                If t.Kind = TK.Punct AndAlso t.Text = "(" Then
                    ' an inner select is translated on its own
                    Dim k As Integer = i + 1
                    While k < toks.Count AndAlso toks(k).Kind = TK.Space : k += 1 : End While
                    cur.Add(t)
                    If k < toks.Count AndAlso toks(k).Is_("SELECT") Then
                        cur.AddRange(Segment(toks, k, i))
                        If i < toks.Count Then cur.Add(toks(i)) : i += 1                 ' its closing paren
                        Continue While
                    End If
                    depth += 1
                    i += 1
                    Continue While
                End If
                If t.Kind = TK.Punct AndAlso t.Text = ")" Then
                    If depth = 0 Then Exit While
                    depth -= 1
                End If
                If depth = 0 AndAlso t.Is_("UNION") Then
                    parts.Add(cur) : tops.Add(top) : ordered.Add(hasOrder)
                    Dim u As String = "UNION"
                    Dim k As Integer = i + 1
                    While k < toks.Count AndAlso (toks(k).Kind = TK.Space OrElse toks(k).Is_("ALL"))
                        If toks(k).Is_("ALL") Then u = "UNION ALL"
                        k += 1
                    End While
                    unions.Add(u)
                    cur = New List(Of Tok) : top = Nothing : hasOrder = False : hasGroup = False
                    i = k
                    Continue While
                End If
                If depth = 0 AndAlso t.Is_("ORDER") Then hasOrder = True
                If depth = 0 AndAlso t.Is_("GROUP") Then hasGroup = True
                ' Jet takes HAVING without GROUP BY over the whole select (SELECT 100 ... HAVING NOT SUM(x) IS NULL); SQLite only with a group
                If depth = 0 AndAlso t.Is_("HAVING") AndAlso Not hasGroup Then cur.Add(New Tok(TK.Word, "GROUP BY NULL ")) : hasGroup = True
                If depth = 0 AndAlso t.Is_("TOP") AndAlso top Is Nothing Then
                    Dim k As Integer = i + 1
                    While k < toks.Count AndAlso toks(k).Kind = TK.Space : k += 1 : End While
                    If k < toks.Count AndAlso toks(k).Kind = TK.Num Then
                        top = toks(k).Text
                        i = k + 1
                        Continue While
                    End If
                End If
                If t.Is_("DISTINCTROW") Then t = New Tok(TK.Word, "DISTINCT")
                cur.Add(t)
                i += 1
            End While
            parts.Add(cur) : tops.Add(top) : ordered.Add(hasOrder)
            last = i
            Dim out As New List(Of Tok)
            For p As Integer = 0 To parts.Count - 1
                Dim body As String = Join(parts(p))
                If tops(p) IsNot Nothing Then body &= " LIMIT " & tops(p)
                If parts.Count > 1 AndAlso (tops(p) IsNot Nothing OrElse (ordered(p) AndAlso p < parts.Count - 1)) Then
                    body = "SELECT * FROM (" & body & ")"
                End If
                If p > 0 Then out.Add(New Tok(TK.Word, " " & unions(p - 1) & " "))
                out.Add(New Tok(TK.Word, body))
            Next
            Return out
        End Function

        ''' <summary>A Jet column type and its constraints as SQLite takes them (COUNTER -> INTEGER PRIMARY KEY AUTOINCREMENT, text compared without case as Jet does).</summary>
        Private Shared Function ColumnType(rest As List(Of Tok), inTable As Boolean) As String
            Dim w = Words(rest)
            If w.Count = 0 Then Return ""
            Dim type As String = rest(w(0)).Text
            Dim k As Integer = 1
            If k < w.Count AndAlso rest(w(k)).Text = "(" Then                           ' a size: text(16), decimal(10,2)
                While k < w.Count AndAlso rest(w(k)).Text <> ")"
                    type &= rest(w(k)).Text : k += 1
                End While
                If k < w.Count Then type &= ")" : k += 1
            End If
            type = type.ToLowerInvariant                                                ' the engine names storage classes in capitals
            Dim tail As String = If(k < w.Count, Join(rest.Skip(w(k))), "")
            If Not inTable Then tail = Regex.Replace(tail, "\bNOT\s+NULL\b", "", RegexOptions.IgnoreCase)
            Select Case OleType(type)
                Case OleDbType.Integer
                    If type.StartsWith("counter") OrElse type.StartsWith("autoincrement") Then
                        If tail.ToUpperInvariant.Contains("PRIMARY KEY") OrElse Not inTable Then Return ("integer " & tail).Trim
                        Return ("integer PRIMARY KEY AUTOINCREMENT " & tail).Trim
                    End If
                Case OleDbType.WChar
                    If Not type.Contains("(") Then type &= "(255)"
                    Return (type & " COLLATE NOCASE " & tail).Trim
                Case OleDbType.LongVarWChar
                    Return ("longtext COLLATE NOCASE " & tail).Trim
            End Select
            Return (type & " " & tail).Trim
        End Function

        Private Shared Function CreateTable(toks As List(Of Tok), w As List(Of Integer)) As String
            Dim open As Integer = toks.FindIndex(Function(t) t.Kind = TK.Punct AndAlso t.Text = "(")
            If open < 0 Then Return Join(toks)
            Dim sb As New StringBuilder("CREATE TABLE " & toks(w(2)).Text & " (")
            Dim depth As Integer = 0
            Dim cur As New List(Of Tok)
            Dim defs As New List(Of String)
            For k As Integer = open + 1 To toks.Count - 1
                Dim t = toks(k)
                If t.Kind = TK.Punct AndAlso t.Text = "(" Then depth += 1
                If t.Kind = TK.Punct AndAlso t.Text = ")" Then
                    If depth = 0 Then Exit For
                    depth -= 1
                End If
                If depth = 0 AndAlso t.Kind = TK.Punct AndAlso t.Text = "," Then
                    defs.Add(ColumnDef(cur)) : cur = New List(Of Tok)
                Else
                    cur.Add(t)
                End If
            Next
            defs.Add(ColumnDef(cur))
            Return sb.ToString & String.Join(", ", defs.Where(Function(d) d <> "")) & ")"
        End Function
        Private Shared Function ColumnDef(def As List(Of Tok)) As String
            Dim w = Words(def)
            If w.Count = 0 Then Return ""
            If def(w(0)).Is_("CONSTRAINT") OrElse def(w(0)).Is_("PRIMARY") OrElse def(w(0)).Is_("UNIQUE") OrElse def(w(0)).Is_("FOREIGN") Then Return Join(def)
            If w.Count = 1 Then Return def(w(0)).Text & " text(255) COLLATE NOCASE"
            Return (def(w(0)).Text & " " & ColumnType(def.GetRange(w(0) + 1, def.Count - w(0) - 1), True)).Trim
        End Function

        ''' <summary>ALTER TABLE t ALTER COLUMN c type: SQLite keeps the data as it is, so only the declared type is rewritten.</summary>
        Friend Shared Function AlterColumn(cmd As SqliteCommand) As Integer
            Dim p = cmd.CommandText.Split(ChrW(10))
            Dim tbl As String = p(0), col As String = p(1), type As String = p(2).Trim
            cmd.CommandText = "SELECT sql FROM sqlite_master WHERE type='table' AND name=@t COLLATE NOCASE"
            cmd.Parameters.Clear()
            cmd.Parameters.AddWithValue("@t", tbl)
            Dim ddl As String = TryCast(cmd.ExecuteScalar(), String)
            If ddl Is Nothing Then Throw New OleDbException("Table '" & tbl & "' not found.", -2147217865, Nothing)
            Dim rx As New Regex("((?:^|[(,])\s*(?:\[" & Regex.Escape(col) & "\]|" & Regex.Escape(col) & ")\s+)([^,]*?)(\s*(?:,|\)\s*$))", RegexOptions.IgnoreCase)
            Dim m = rx.Match(ddl)
            If Not m.Success Then Throw New OleDbException("Column '" & col & "' not found.", -2147217904, Nothing)
            Dim ddl2 As String = ddl.Substring(0, m.Groups(2).Index) & type & ddl.Substring(m.Groups(2).Index + m.Groups(2).Length)
            cmd.Parameters.Clear()
            cmd.CommandText = "PRAGMA schema_version"
            Dim v As Long = CLng(cmd.ExecuteScalar())
            cmd.CommandText = "PRAGMA writable_schema=ON"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "UPDATE sqlite_master SET sql=@s WHERE type='table' AND name=@t COLLATE NOCASE"
            cmd.Parameters.AddWithValue("@s", ddl2)
            cmd.Parameters.AddWithValue("@t", tbl)
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            cmd.CommandText = "PRAGMA schema_version=" & (v + 1).ToString(CultureInfo.InvariantCulture)
            cmd.ExecuteNonQuery()
            cmd.CommandText = "PRAGMA writable_schema=OFF"
            cmd.ExecuteNonQuery()
            Return 0
        End Function

        '--- schema rowsets ----------------------------------------------------------------------------------------

        Friend Shared Function TablesRowset(cn As SqliteConnection, table As String, type As String) As DataTable
            Dim t As New DataTable("Tables")
            For Each c In {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE"}
                t.Columns.Add(c, GetType(String))
            Next
            t.Columns.Add("TABLE_GUID", GetType(Guid))
            t.Columns.Add("DESCRIPTION", GetType(String))
            t.Columns.Add("TABLE_PROPID", GetType(Long))
            t.Columns.Add("DATE_CREATED", GetType(Date))
            t.Columns.Add("DATE_MODIFIED", GetType(Date))
            If cn Is Nothing Then Return t
            Using cmd = cn.CreateCommand()
                cmd.CommandText = "SELECT name, type FROM sqlite_master WHERE type IN ('table','view') ORDER BY name"
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        Dim name As String = r.GetString(0)
                        Dim tt As String = If(r.GetString(1) = "view", "VIEW", If(name.StartsWith("sqlite_") OrElse name.StartsWith("MSys"), "SYSTEM TABLE", "TABLE"))
                        If table IsNot Nothing AndAlso Not String.Equals(name, table, StringComparison.OrdinalIgnoreCase) Then Continue While
                        If type IsNot Nothing AndAlso Not String.Equals(tt, type, StringComparison.OrdinalIgnoreCase) Then Continue While
                        t.Rows.Add(Nothing, Nothing, name, tt)
                    End While
                End Using
            End Using
            Return t
        End Function

        Friend Shared Function ColumnsRowset(cn As SqliteConnection, table As String, column As String) As DataTable
            Dim t As New DataTable("Columns")
            For Each c In {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "COLUMN_NAME"}
                t.Columns.Add(c, GetType(String))
            Next
            t.Columns.Add("COLUMN_GUID", GetType(Guid))
            t.Columns.Add("COLUMN_PROPID", GetType(Long))
            t.Columns.Add("ORDINAL_POSITION", GetType(Long))
            t.Columns.Add("COLUMN_HASDEFAULT", GetType(Boolean))
            t.Columns.Add("COLUMN_DEFAULT", GetType(String))
            t.Columns.Add("COLUMN_FLAGS", GetType(Long))
            t.Columns.Add("IS_NULLABLE", GetType(Boolean))
            t.Columns.Add("DATA_TYPE", GetType(Integer))
            t.Columns.Add("TYPE_GUID", GetType(Guid))
            t.Columns.Add("CHARACTER_MAXIMUM_LENGTH", GetType(Long))
            t.Columns.Add("CHARACTER_OCTET_LENGTH", GetType(Long))
            t.Columns.Add("NUMERIC_PRECISION", GetType(Integer))
            t.Columns.Add("NUMERIC_SCALE", GetType(Short))
            t.Columns.Add("DATETIME_PRECISION", GetType(Long))
            t.Columns.Add("DESCRIPTION", GetType(String))
            If cn Is Nothing Then Return t
            For Each row As DataRow In TablesRowset(cn, table, Nothing).Rows
                Dim name As String = CStr(row("TABLE_NAME"))
                Using cmd = cn.CreateCommand()
                    cmd.CommandText = "SELECT cid, name, type, [notnull], dflt_value FROM pragma_table_info(@t)"
                    cmd.Parameters.AddWithValue("@t", name)
                    Using r = cmd.ExecuteReader()
                        While r.Read()
                            Dim col As String = r.GetString(1)
                            If column IsNot Nothing AndAlso Not String.Equals(col, column, StringComparison.OrdinalIgnoreCase) Then Continue While
                            Dim decl As String = r.GetString(2)
                            Dim ot = OleType(decl)
                            Dim nr = t.NewRow()
                            nr("TABLE_NAME") = name
                            nr("COLUMN_NAME") = col
                            nr("ORDINAL_POSITION") = r.GetInt64(0) + 1
                            nr("COLUMN_HASDEFAULT") = Not r.IsDBNull(4)
                            If Not r.IsDBNull(4) Then nr("COLUMN_DEFAULT") = r.GetString(4)
                            nr("IS_NULLABLE") = r.GetInt64(3) = 0
                            nr("DATA_TYPE") = CInt(If(ot = OleDbType.LongVarWChar, OleDbType.WChar, If(ot = OleDbType.Variant, OleDbType.WChar, ot)))
                            nr("COLUMN_FLAGS") = If(ot = OleDbType.LongVarWChar OrElse ot = OleDbType.LongVarBinary, 128L, 0L)
                            If ot = OleDbType.WChar OrElse ot = OleDbType.LongVarWChar Then
                                nr("CHARACTER_MAXIMUM_LENGTH") = CLng(If(ot = OleDbType.LongVarWChar, 0, TextSize(decl)))
                                nr("CHARACTER_OCTET_LENGTH") = 2L * CLng(nr("CHARACTER_MAXIMUM_LENGTH"))
                            End If
                            t.Rows.Add(nr)
                        End While
                    End Using
                End Using
            Next
            Return t
        End Function

        ''' <summary>The primary key columns of a table, else those of its first unique index.</summary>
        Friend Shared Function KeyColumns(cn As SqliteConnection, table As String) As HashSet(Of String)
            Dim keys As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            Using cmd = cn.CreateCommand()
                cmd.CommandText = "SELECT name FROM pragma_table_info(@t) WHERE pk > 0"
                cmd.Parameters.AddWithValue("@t", table)
                Using r = cmd.ExecuteReader()
                    While r.Read() : keys.Add(r.GetString(0)) : End While
                End Using
                If keys.Count > 0 Then Return keys
                cmd.CommandText = "SELECT ii.name FROM pragma_index_list(@t) il, pragma_index_info(il.name) ii WHERE il.[unique] = 1 AND il.name = (SELECT name FROM pragma_index_list(@t) WHERE [unique] = 1 ORDER BY seq DESC LIMIT 1)"
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        If Not r.IsDBNull(0) Then keys.Add(r.GetString(0))
                    End While
                End Using
            End Using
            Return keys
        End Function
    End Class
End Namespace
