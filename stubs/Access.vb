' Stand-in for Access automation (Microsoft.Office.Interop.Access), ADOX, ADODB and DAO: the Access database engine
' can't be had here. The .ACCDB/.MDB files are SQLite files (see stubs/OleDb.vb); these classes work on the same
' files through it. Only the members the program calls: reading a file's tables, columns and keys (ADOX over an
' ADODB connection), creating an empty file (ADOX Catalog.Create), compacting a file (DAO CompactDatabase, SQLite
' VACUUM INTO), running DDL and reading table definitions (DAO.DBEngine.120 by CreateObject).
Imports System.Data.OleDb
Imports System.Runtime.InteropServices
Imports Microsoft.Data.Sqlite

Namespace Microsoft.Office.Interop.Access
    Public Enum AcFileFormat
        acFileFormatAccess2 = 2
        acFileFormatAccess95 = 7
        acFileFormatAccess97 = 8
        acFileFormatAccess2000 = 9
        acFileFormatAccess2002 = 10
        acFileFormatAccess2007 = 12
    End Enum
    Public Enum AcQuitOption
        acQuitPrompt = 0
        acQuitSaveAll = 1
        acQuitSaveNone = 2
    End Enum

    ''' <summary>Access itself: only which file format a database has (all files here are of the current format).</summary>
    Public Class Application
        Public Class Project
            Public Property FileFormat As AcFileFormat = AcFileFormat.acFileFormatAccess2007
        End Class
        Public ReadOnly Property CurrentProject As Project
        ''' <summary>
        ''' Opens the file and closes it again at once, only to show that it can be opened, and
        ''' ignores exclusive and bstrPassword. Access keeps the database open until it is closed or
        ''' Access quits.
        ''' </summary>
        Public Sub OpenCurrentDatabase(filepath As String, Optional exclusive As Boolean = False, Optional bstrPassword As String = "")
            Dim cnn As New OleDbConnection("Data Source=" & filepath)
            cnn.Open()
            cnn.Close()
            _CurrentProject = New Project
        End Sub
        ''' <summary>
        ''' Only drops CurrentProject and ignores option, whereas Access's Quit closes the
        ''' application and saves or discards changes as the option says.
        ''' </summary>
        Public Sub Quit(Optional option1 As AcQuitOption = AcQuitOption.acQuitSaveAll)
            _CurrentProject = Nothing
        End Sub
    End Class
    Public Class Form
    End Class

    Namespace Dao
        ''' <summary>The DAO engine: compacting a database, opening one to run SQL and read its table definitions.</summary>
        <ComVisible(True), ProgId("DAO.DBEngine.120")>
        Public Class DBEngine
            ''' <summary>Writes a compacted copy of src to dst (dst must not exist).</summary>
            Public Sub CompactDatabase(src As String, dst As String, Optional dstLocale As Object = Nothing, Optional options As Object = Nothing, Optional password As Object = Nothing)
                ' Throws an IOException where DAO raises a COM error; dstLocale, options and
                ' password are ignored.
                If IO.File.Exists(dst) Then Throw New IO.IOException("Database '" & dst & "' already exists.")
                Using cnn As New OleDbConnection("Data Source=" & src)
                    cnn.Open()
                    Using cmd = cnn.CreateCommand()
                        cmd.CommandText = "VACUUM INTO " & "'" & JetSql.NativePath(dst).Replace("'", "''") & "'"
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
            End Sub
            ''' <summary>
            ''' Ignores options, readOnly1 and connect, so a read-only request has no effect here,
            ''' unlike DAO.
            ''' </summary>
            Public Function OpenDatabase(name As String, Optional options As Object = Nothing, Optional readOnly1 As Object = Nothing, Optional connect As Object = Nothing) As Database
                Return New Database(name)
            End Function
        End Class

        Public Class Database
            Private ReadOnly _cnn As OleDbConnection
            Friend Sub New(name As String)
                _cnn = New OleDbConnection("Data Source=" & name)
                _cnn.Open()
            End Sub
            Public Sub Execute(query As String, Optional options As Object = Nothing)
                Using cmd As New OleDbCommand(query, _cnn)
                    cmd.ExecuteNonQuery()
                End Using
            End Sub
            Public ReadOnly Property TableDefs(name As String) As TableDef
                Get
                    ' Rereads the schema on every access and throws KeyNotFoundException for an
                    ' unknown name, where DAO raises a COM error. Each TableDef carries only its
                    ' field names and autoincrement flags.
                    Dim t = ADOX.Catalog.ReadTables(_cnn).FirstOrDefault(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
                    If t Is Nothing Then Throw New KeyNotFoundException("Item not found in this collection: " & name)
                    Return New TableDef With {.Name = t.Name, .Fields = t.Columns.Select(Function(c) New Field With {.Name = c.Name, .Autoincrement = c.AutoIncrement}).ToList}
                End Get
            End Property
            Public Sub Close()
                _cnn.Close()
            End Sub
        End Class
        Public Class TableDef
            Public Property Name As String
            Public Property Fields As List(Of Field)
        End Class
        Public Class Field
            Public Property Name As String
            Public Property Autoincrement As Boolean
        End Class
    End Namespace
End Namespace

Namespace ADOX
    Public Enum DataTypeEnum
        adSmallInt = 2
        adInteger = 3
        adSingle = 4
        adDouble = 5
        adCurrency = 6
        adDate = 7
        adBoolean = 11
        adUnsignedTinyInt = 17
        adUnsignedSmallInt = 18
        adUnsignedInt = 19
        adGUID = 72
        adNumeric = 131
        adVarChar = 200
        adLongVarChar = 201
        adVarWChar = 202
        adLongVarWChar = 203
        adVarBinary = 204
        adLongVarBinary = 205
    End Enum
    Public Enum KeyTypeEnum
        adKeyPrimary = 1
        adKeyForeign = 2
        adKeyUnique = 3
    End Enum
    <Flags>
    Public Enum ColumnAttributesEnum
        adColFixed = 1
        adColNullable = 2
    End Enum

    Public Class [Property]
        Public Property Name As String
        Public Property Value As Object
    End Class
    Public Class Properties
        Private ReadOnly _items As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Default Public ReadOnly Property Item(name As String) As [Property]
            Get
                ' Throws KeyNotFoundException where ADOX raises a COM error, and only the
                ' properties added in this file exist.
                If Not _items.ContainsKey(name) Then Throw New KeyNotFoundException("Item cannot be found in the collection: " & name)
                Return New [Property] With {.Name = name, .Value = _items(name)}
            End Get
        End Property
        Friend Sub Add(name As String, value As Object)
            _items(name) = value
        End Sub
    End Class

    Public Class Column
        Public Property Name As String
        Public Property Type As DataTypeEnum
        Public Property DefinedSize As Integer
        Public Property Attributes As ColumnAttributesEnum
        Public ReadOnly Property Properties As New Properties
        Friend ReadOnly Property AutoIncrement As Boolean
            Get
                Return CBool(Properties("Autoincrement").Value)
            End Get
        End Property
    End Class
    Public Class Key
        Public Property Name As String
        Public Property Type As KeyTypeEnum
        Public Property RelatedTable As String
        Public ReadOnly Property Columns As New List(Of Column)
    End Class
    Public Class Table
        Public Property Name As String
        Public Property Type As String = "TABLE"
        Public ReadOnly Property Columns As New List(Of Column)
        Public ReadOnly Property Keys As New List(Of Key)
    End Class

    ''' <summary>The tables of the file an ADODB connection has open, with their columns and keys.</summary>
    Public Class Catalog
        Public Property ActiveConnection As Object
        Public ReadOnly Property Tables As List(Of Table)
            Get
                ' Builds new Table objects from the file on every read, so, unlike the ADOX Tables
                ' collection, this list has no Append, and changes made to it never reach the
                ' file.
                Return ReadTables(DirectCast(ActiveConnection, ADODB.Connection).Inner)
            End Get
        End Property

        ''' <summary>Creates an empty database file named by the connection string's Data Source.</summary>
        Public Function Create(connectString As String) As Object
            Dim cnn As New OleDbConnection(connectString)
            Dim file As String = cnn.DataSource
            If IO.File.Exists(file) Then Throw New IO.IOException("Database already exists.")
            JetSql.EnsureProvider()
            Using cn As New SqliteConnection(New SqliteConnectionStringBuilder With {.DataSource = JetSql.NativePath(file), .Mode = SqliteOpenMode.ReadWriteCreate, .Pooling = False}.ToString)
                cn.Open()
                Using cmd = cn.CreateCommand()
                    cmd.CommandText = "CREATE TABLE t_(a); DROP TABLE t_"
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            ActiveConnection = New ADODB.Connection
            DirectCast(ActiveConnection, ADODB.Connection).Open(connectString)
            Return ActiveConnection
        End Function

        Friend Shared Function ReadTables(cnn As OleDbConnection) As List(Of Table)
            Dim list As New List(Of Table)
            Dim tabs = cnn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, {Nothing, Nothing, Nothing, Nothing})
            For Each tr As DataRow In tabs.Rows
                Dim t As New Table With {.Name = CStr(tr("TABLE_NAME")), .Type = CStr(tr("TABLE_TYPE"))}
                If t.Name = "sqlite_sequence" Then Continue For
                Dim cols = cnn.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, {Nothing, Nothing, t.Name, Nothing})
                Dim info = Pragma(cnn, "SELECT name, type, pk, (SELECT count(*) FROM sqlite_master WHERE name=@t AND sql LIKE '%AUTOINCREMENT%') FROM pragma_table_info(@t)", t.Name)
                For Each cr As DataRow In cols.Rows
                    Dim name As String = CStr(cr("COLUMN_NAME"))
                    Dim pi = info.First(Function(r) String.Equals(CStr(r(0)), name, StringComparison.OrdinalIgnoreCase))
                    Dim c As New Column With {.Name = name, .Type = AdoType(CStr(pi(1))),
                        .DefinedSize = If(IsDBNull(cr("CHARACTER_MAXIMUM_LENGTH")), 0, CInt(cr("CHARACTER_MAXIMUM_LENGTH"))),
                        .Attributes = If(CBool(cr("IS_NULLABLE")), ColumnAttributesEnum.adColNullable, 0)}
                    c.Properties.Add("Autoincrement", CLng(pi(2)) > 0 AndAlso CLng(pi(3)) > 0 AndAlso CStr(pi(1)).ToUpperInvariant = "INTEGER")
                    c.Properties.Add("Default", If(IsDBNull(cr("COLUMN_DEFAULT")), Nothing, cr("COLUMN_DEFAULT")))
                    ' Fixed values here, not the precision and scale a provider would report.
                    c.Properties.Add("NumericPrecision", If(c.Type = DataTypeEnum.adDouble, 15, 0))
                    c.Properties.Add("NumericScale", 0)
                    t.Columns.Add(c)
                Next
                Dim pk = info.Where(Function(r) CLng(r(2)) > 0).OrderBy(Function(r) CLng(r(2))).ToList
                If pk.Count > 0 Then
                    ' The key is always named PrimaryKey, and foreign keys get names made from the
                    ' table and SQLite's key id, rather than the names an Access file stores.
                    Dim k As New Key With {.Name = "PrimaryKey", .Type = KeyTypeEnum.adKeyPrimary}
                    For Each r In pk
                        k.Columns.Add(KeyColumn(CStr(r(0)), CStr(r(0))))
                    Next
                    t.Keys.Add(k)
                End If
                For Each ix In Pragma(cnn, "SELECT name FROM pragma_index_list(@t) WHERE [unique]=1 AND origin='c'", t.Name)
                    Dim k As New Key With {.Name = CStr(ix(0)), .Type = KeyTypeEnum.adKeyUnique}
                    If k.Name.StartsWith(t.Name & "_", StringComparison.OrdinalIgnoreCase) Then k.Name = k.Name.Substring(t.Name.Length + 1)
                    For Each r In Pragma(cnn, "SELECT name FROM pragma_index_info(@t)", CStr(ix(0)))
                        k.Columns.Add(KeyColumn(CStr(r(0)), CStr(r(0))))
                    Next
                    t.Keys.Add(k)
                Next
                Dim fks = Pragma(cnn, "SELECT id, [table], [from], [to] FROM pragma_foreign_key_list(@t) ORDER BY id, seq", t.Name)
                For Each g In fks.GroupBy(Function(r) CLng(r(0)))
                    Dim k As New Key With {.Name = t.Name & "_FK" & g.Key, .Type = KeyTypeEnum.adKeyForeign, .RelatedTable = CStr(g.First()(1))}
                    For Each r In g
                        k.Columns.Add(KeyColumn(CStr(r(2)), If(IsDBNull(r(3)), CStr(r(2)), CStr(r(3)))))
                    Next
                    t.Keys.Add(k)
                Next
                list.Add(t)
            Next
            Return list
        End Function
        Private Shared Function KeyColumn(name As String, related As String) As Column
            Dim c As New Column With {.Name = name}
            c.Properties.Add("RelatedColumn", related)
            Return c
        End Function
        Private Shared Function Pragma(cnn As OleDbConnection, sql As String, arg As String) As List(Of Object())
            Dim rows As New List(Of Object())
            Using cmd = DirectCast(cnn.Inner, SqliteConnection).CreateCommand()
                cmd.CommandText = sql
                cmd.Parameters.AddWithValue("@t", arg)
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        Dim v(r.FieldCount - 1) As Object
                        r.GetValues(v)
                        rows.Add(v)
                    End While
                End Using
            End Using
            Return rows
        End Function
        Private Shared Function AdoType(decl As String) As DataTypeEnum
            Select Case JetSql.OleType(decl)
                Case OleDbType.SmallInt : Return DataTypeEnum.adSmallInt
                Case OleDbType.Integer : Return DataTypeEnum.adInteger
                Case OleDbType.BigInt : Return DataTypeEnum.adNumeric
                Case OleDbType.UnsignedTinyInt : Return DataTypeEnum.adUnsignedTinyInt
                Case OleDbType.Single : Return DataTypeEnum.adSingle
                Case OleDbType.Double : Return DataTypeEnum.adDouble
                Case OleDbType.Currency : Return DataTypeEnum.adCurrency
                Case OleDbType.Numeric : Return DataTypeEnum.adNumeric
                Case OleDbType.Date : Return DataTypeEnum.adDate
                Case OleDbType.Boolean : Return DataTypeEnum.adBoolean
                Case OleDbType.LongVarWChar : Return DataTypeEnum.adLongVarWChar
                Case OleDbType.LongVarBinary : Return DataTypeEnum.adLongVarBinary
                Case OleDbType.Binary : Return DataTypeEnum.adVarBinary
                Case OleDbType.Guid : Return DataTypeEnum.adGUID
            End Select
            Return DataTypeEnum.adVarWChar
        End Function
    End Class
End Namespace

Namespace ADODB
    ''' <summary>A connection for an ADOX catalog: the same file through stubs/OleDb.vb.</summary>
    Public Class Connection
        Friend Inner As OleDbConnection
        Public Sub Open(Optional connectionString As String = "", Optional userID As String = "", Optional password As String = "", Optional options As Integer = -1)
            Inner = New OleDbConnection(connectionString)
            Inner.Open()
        End Sub
        Public Sub Close()
            ' A connection that was never opened is closed silently here, whereas ADODB raises an
            ' error when Close is called on a closed connection.
            If Inner IsNot Nothing Then Inner.Close()
        End Sub
    End Class
End Namespace
