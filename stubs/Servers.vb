' Stand-in for the plant data servers that the program reaches (Oracle, SQL Server, the IN server, MySQL, IP.21,
' Ovation, OPC HDA, PI, PHD) and for the dBase provider: none can be had here. Each server answers from a local data
' file in the folder that the setting "ServerDataFolder" names (appSettings of the exe's .config; SERVERS beside the exe
' when unset): <server>.DB, an SQLite file, for the servers the code speaks SQL to; <server>.CSV, lines
' "tag;yyyy-MM-dd HH:mm:ss;value[;unit[;description]]", for the historians. <server> is the host or server name that
' the source definition gives, so an address never leaves this machine. Values and aggregates are computed from the data.
Imports System.Globalization
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Data.Sqlite

Namespace StandIns
    <Serializable>
    Public Class HistSample
        Public Time As Date
        Public Value As Double
    End Class

    Public Module ServerStandIn
        Private mFolder As String

        Public Property DataFolder As String
            Get
                If String.IsNullOrEmpty(mFolder) Then
                    mFolder = System.Configuration.ConfigurationManager.AppSettings("ServerDataFolder")
                    If String.IsNullOrEmpty(mFolder) Then mFolder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "SERVERS")
                End If
                Return mFolder
            End Get
            Set(value As String)
                mFolder = value
            End Set
        End Property

        ''' <summary>Server name from a host string: "host:1521/svc", "host\inst", "tcp:host,1433" give "host".</summary>
        Public Function HostName(ByVal strHost As String) As String
            strHost = If(strHost, "").Trim()
            If strHost.StartsWith("tcp:", StringComparison.OrdinalIgnoreCase) Then strHost = strHost.Substring(4)
            Dim i As Integer = strHost.IndexOfAny(New Char() {":"c, "\"c, ","c, "/"c})
            If i > 0 Then strHost = strHost.Substring(0, i)
            Return strHost
        End Function

        ''' <summary>The data file of a server (found whatever the case of its name), or "" when it has none.</summary>
        Public Function DataFile(ByVal strServer As String, ByVal strExt As String) As String
            Dim strName As String = HostName(strServer)
            If strName = "" OrElse Not Directory.Exists(DataFolder) Then Return ""
            For Each f As String In Directory.GetFiles(DataFolder)
                If String.Equals(Path.GetFileName(f), strName & strExt, StringComparison.OrdinalIgnoreCase) Then Return f
            Next
            Return ""
        End Function

        ''' <summary>Opens the SQLite file that serves a server; an unknown server fails as a real one would.</summary>
        Public Function OpenDatabase(ByVal strServer As String) As SqliteConnection
            Dim f As String = DataFile(strServer, ".DB")
            If f = "" Then Throw New IOException("Server '" & HostName(strServer) & "' does not exist or access denied.")
            Dim cnn As New SqliteConnection("Data Source=" & f & ";Pooling=False")
            cnn.Open()
            AddFunctions(cnn)
            Return cnn
        End Function

        ' The server functions the code's SQL calls that SQLite lacks.
        Private Sub AddFunctions(cnn As SqliteConnection)
            cnn.CreateFunction(Of String, String, String)("TO_DATE", Function(s, mask) OracleDate(s, mask))
            cnn.CreateFunction(Of String, Object, Object)("CONVERT", Function(tp, v) ConvertTo(tp, v))
            ' Matches case-sensitively by ordinal and gives 0 for a null argument, whereas SQL
            ' Server ignores case under a case-insensitive collation and gives NULL for a null
            ' argument.
            cnn.CreateFunction(Of String, String, Integer)("CHARINDEX", Function(a, b) If(b Is Nothing OrElse a Is Nothing, 0, b.IndexOf(a, StringComparison.Ordinal) + 1))
            cnn.CreateFunction(Of String, Integer, Integer, String, String)("STUFF",
                Function(s, st, n, r) If(s Is Nothing OrElse st < 1 OrElse st > s.Length, Nothing, s.Substring(0, st - 1) & r & s.Substring(Math.Min(s.Length, st - 1 + n))))
            cnn.CreateFunction(Of Object, Object, Object)("ISNULL", Function(a, b) If(a Is Nothing OrElse TypeOf a Is DBNull, b, a))
            cnn.CreateFunction(Of Object, Object, Object)("NVL", Function(a, b) If(a Is Nothing OrElse TypeOf a Is DBNull, b, a))
            cnn.CreateFunction(Of Object)("DECODE", Function(args As Object()) Decode(args))
        End Sub

        Private Function Decode(args As Object()) As Object
            For i As Integer = 1 To args.Length - 2 Step 2
                ' Object.Equals also compares types, so an integer 1 does not match a real 1.0,
                ' whereas Oracle's DECODE compares them as numbers.
                If Object.Equals(args(0), args(i)) Then Return args(i + 1)
            Next
            Return If(args.Length Mod 2 = 0, args(args.Length - 1), Nothing)
        End Function

        Private Function ConvertTo(tp As String, v As Object) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return Nothing
            Select Case UCase(tp)
                ' Only these numeric type names give a number; DATETIME and every other type give
                ' the value as text, whereas SQL Server converts to the named type.
                Case "FLOAT", "REAL", "NUMERIC", "DECIMAL", "INT", "INTEGER"
                    Return Double.Parse(CStr(v).Trim(), CultureInfo.InvariantCulture)
                Case Else
                    Return CStr(v)
            End Select
        End Function

        ''' <summary>Oracle To_date: the text read by the mask (DD, MM, YYYY, HH24, MI, SS), as an ISO date text.</summary>
        Public Function OracleDate(s As String, mask As String) As String
            Dim parts() As String = Regex.Split(s.Trim(), "[^0-9]+")
            Dim keys() As String = Regex.Split(mask.Trim().ToUpperInvariant(), "[^A-Z0-9]+")
            Dim d, m, y, h, mi, se As Integer
            d = 1 : m = 1 : y = 1
            For i As Integer = 0 To Math.Min(parts.Length, keys.Length) - 1
                Dim v As Integer = CInt(parts(i))
                Select Case keys(i)
                    Case "DD" : d = v
                    Case "MM" : m = v
                    ' YY takes the digits as the whole year, so a 24 gives year 24, whereas Oracle
                    ' puts a two-digit year into the current century.
                    Case "YYYY", "YY" : y = v
                    Case "HH24", "HH" : h = v
                    Case "MI" : mi = v
                    Case "SS" : se = v
                End Select
            Next
            ' Gives text in yyyy-MM-dd HH:mm:ss form, which SQLite compares as text, whereas
            ' Oracle's TO_DATE gives a DATE; mask elements other than these six are skipped but
            ' still use up their number.
            Return New Date(y, m, d).AddHours(h).AddMinutes(mi).AddSeconds(se).ToString("yyyy-MM-dd HH:mm:ss")
        End Function

        ''' <summary>The provider behind an OleDb connection string that a server of this folder serves, or "".</summary>
        Public Function ServerKind(connStr As String) As String
            Dim s As String = UCase(If(connStr, ""))
            If s.Contains("PROVIDER=SQLOLEDB") Then Return "SQL"
            If s.Contains("PROVIDER=MSDAORA") Then Return "ORA"
            ' OLE DB reaches an ODBC driver only through the ODBC provider (MSDASQL).
            If s.Contains("ASPENTECH SQLPLUS") AndAlso s.Contains("PROVIDER=MSDASQL") Then Return "IP21"
            If s.Contains("OVATION") Then Return "OPH"
            If s.Contains(".NET FRAMEWORK DATA PROVIDER") Then Return "MSQL"
            If s.Contains("DBASE") Then Return "DBF"
            If s.Contains("EXTENDED PROPERTIES=""EXCEL") Then Return "XLS"
            Return ""
        End Function

        Private Function ConnPart(connStr As String, ParamArray keys() As String) As String
            For Each part As String In If(connStr, "").Split(";"c)
                Dim i As Integer = part.IndexOf("="c)
                If i > 0 Then
                    Dim k As String = part.Substring(0, i).Trim()
                    For Each key As String In keys
                        If String.Equals(k, key, StringComparison.OrdinalIgnoreCase) Then Return part.Substring(i + 1).Trim().Trim(""""c)
                    Next
                End If
            Next
            Return ""
        End Function

        ''' <summary>An open SQLite connection that holds the data of the server (or dBase folder) a connection string names.</summary>
        Public Function OpenServer(connStr As String) As SqliteConnection
            Select Case ServerKind(connStr)
                Case "DBF" : Return DbaseFolder.Open(ConnPart(connStr, "Data Source"))
                Case "XLS" : Return ExcelBook.Open(ConnPart(connStr, "Data Source"))
                Case "IP21" : Return OpenDatabase(ConnPart(connStr, "Host"))
                Case "MSQL" : Return OpenDatabase(ConnPart(connStr, "Data Source", "Server", "DSN"))
                Case Else : Return OpenDatabase(ConnPart(connStr, "Server", "Data Source"))
            End Select
        End Function

        ''' <summary>
        ''' Opens an OleDb connection string that is not an Access file (the OleDb stand-in calls this): a server speaking
        ''' its own SQL gets a ServerConnection that translates each command; a dBase folder gets SQLite directly, so the
        ''' OleDb stand-in's Jet translation applies. Nothing for the providers no server here serves.
        ''' </summary>
        Public Function OpenOther(cn As System.Data.OleDb.OleDbConnection) As Common.DbConnection
            Dim connStr As String = cn.ConnectionString
            Select Case ServerKind(connStr)
                Case "" : Return Nothing
                Case "DBF", "XLS" : Return OpenServer(connStr)
                Case Else : Return New ServerConnection(connStr, OpenServer(connStr))
            End Select
        End Function

        ''' <summary>The command text in the SQL that SQLite runs, for the dialect the connection's server speaks.</summary>
        Public Function ServerSql(connStr As String, sql As String) As String
            Select Case ServerKind(connStr)
                Case "ORA" : Return OracleSql(sql)
                Case "SQL" : Return TransactSql(sql)
                Case "MSQL" : Return MySql(sql)
                Case "IP21" : Return IP21Sql(sql)
                Case "OPH" : Return OvationSql(sql)
                Case Else : Return sql
            End Select
        End Function

        Private Const TablesView As String = "(SELECT 'MAIN' AS owner, upper(name) AS table_name FROM sqlite_master WHERE type='table')"
        ''' <summary>
        ''' data_type is SQLite's declared column type in capitals and owner is always 'MAIN', not
        ''' Oracle's type names and schema owners.
        ''' </summary>
        Private Const ColumnsView As String = "(SELECT 'MAIN' AS owner, upper(m.name) AS table_name, upper(p.name) AS column_name, upper(p.type) AS data_type FROM sqlite_master m, pragma_table_info(m.name) p WHERE m.type='table')"

        Public Function OracleSql(sql As String) As String
            sql = Regex.Replace(sql, "\)\s*WHERE\s+ROWNUM\s*<=?\s*(\d+)", ") LIMIT $1", RegexOptions.IgnoreCase)
            sql = Regex.Replace(sql, "\bFROM\s+DUAL\b", "", RegexOptions.IgnoreCase)
            sql = Regex.Replace(sql, "\ball_tab_columns\b", ColumnsView, RegexOptions.IgnoreCase)
            sql = Regex.Replace(sql, "\ball_tables\b", TablesView, RegexOptions.IgnoreCase)
            Return WithoutOwner(sql)
        End Function

        ''' <summary>Owner-qualified tables (OWNER.TAB, [dbo].[TAB]): the data file is the owner's schema.</summary>
        Private Function WithoutOwner(sql As String) As String
            Return Regex.Replace(sql, "\b(FROM|INTO|UPDATE|JOIN)\s+(\[?\w+\]?)\.(\[?\w+\]?)", "$1 $3", RegexOptions.IgnoreCase)
        End Function

        Public Function TransactSql(sql As String) As String
            ' Dates the program writes as #MM/dd/yyyy HH:mm:ss# (Jet style) are taken as the quoted text SQL Server compares.
            sql = Regex.Replace(sql, "#(\s*\d{1,4}[/.-]\d{1,2}[/.-]\d{1,4}[^#]*)#",
                                Function(m) "'" & Date.Parse(m.Groups(1).Value.Trim(), CultureInfo.InvariantCulture).ToString("yyyy-MM-dd HH:mm:ss") & "'")
            sql = Regex.Replace(sql, "\bCONVERT\s*\(\s*(\w+)\s*,", "CONVERT('$1',", RegexOptions.IgnoreCase)
            sql = Regex.Replace(sql, "\bINFORMATION_SCHEMA\.TABLES\b", "(SELECT upper(name) AS TABLE_NAME FROM sqlite_master WHERE type='table')", RegexOptions.IgnoreCase)
            sql = Regex.Replace(sql, "\bINFORMATION_SCHEMA\.COLUMNS\b", Regex.Replace(ColumnsView, "\b(table_name|column_name|data_type)\b", Function(m) m.Value.ToUpperInvariant()), RegexOptions.IgnoreCase)
            ' The IN server's retrieval mode is the way it samples; the stand-in reads the stored rows.
            sql = Regex.Replace(sql, "\bwwRetrievalMode\s*=\s*'\w+'", "1=1", RegexOptions.IgnoreCase)
            Return TopToLimit(WithoutOwner(sql))
        End Function

        Public Function MySql(sql As String) As String
            Dim m As Match = Regex.Match(sql, "^\s*show\s+tables\s+like\s+('[^']*')", RegexOptions.IgnoreCase)
            ' The rows come in a column called name, whereas MySQL names that column Tables_in_
            ' followed by the database name and the pattern.
            If m.Success Then Return "SELECT name FROM sqlite_master WHERE type='table' AND name LIKE " & m.Groups(1).Value
            Return Regex.Replace(sql, "\bCast\s*\((.+?)\s+As\s+Numeric\s*\)", "CAST($1 AS REAL)", RegexOptions.IgnoreCase)
        End Function

        Private Function TopToLimit(sql As String) As String
            Dim m As Match = Regex.Match(sql, "^\s*SELECT\s+TOP\s*\(?\s*(\d+)\s*\)?\s+", RegexOptions.IgnoreCase)
            If Not m.Success Then Return sql
            Return "SELECT " & sql.Substring(m.Length).TrimEnd().TrimEnd(";"c) & " LIMIT " & m.Groups(1).Value
        End Function

        ''' <summary>
        ''' IP.21 SQLplus: the Aggregates table is computed from the raw rows of table History(name, ts, value) for the tag
        ''' and the time range its WHERE names (one period: the range).
        ''' </summary>
        Public Function IP21Sql(sql As String) As String
            sql = sql.Trim().TrimEnd(";"c)
            Dim m As Match = Regex.Match(sql, "FROM\s+Aggregates\s+WHERE\s+name\s*=\s*('[^']*')\s+AND\s+ts\s+BETWEEN\s+'([^']*)'\s+AND\s+'([^']*)'.*$", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then
                Dim t1 As String = IP21Time(m.Groups(2).Value), t2 As String = IP21Time(m.Groups(3).Value)
                Return sql.Substring(0, m.Index) & "FROM (SELECT name, max(ts) AS ts, avg(value) AS avg FROM History WHERE name=" & m.Groups(1).Value &
                       " AND ts>='" & t1 & "' AND ts<'" & t2 & "' GROUP BY name) AS Aggregates"
            End If
            Return TopToLimit(sql)
        End Function

        Private Function IP21Time(s As String) As String
            Return Date.ParseExact(s.Trim(), "dd-MMM-yy HH:mm:ss.f", CultureInfo.InvariantCulture).ToString("yyyy-MM-dd HH:mm:ss")
        End Function

        ''' <summary>Ovation: ProcessedData(#t1#, #t2#, ..., 'tag') is the time average of table History(name, ts, value).</summary>
        Public Function OvationSql(sql As String) As String
            Dim m As Match = Regex.Match(sql, "FROM\s+ProcessedData\s*\(\s*#([^#]*)#\s*,\s*#([^#]*)#.*'([^']*)'\s*\)", RegexOptions.IgnoreCase Or RegexOptions.Singleline)
            If m.Success Then
                Dim t1 As Date = Date.Parse(m.Groups(1).Value, CultureInfo.InvariantCulture), t2 As Date = Date.Parse(m.Groups(2).Value, CultureInfo.InvariantCulture)
                Dim Agr As String = If(Regex.IsMatch(sql, "OPH_MINIMUM", RegexOptions.IgnoreCase), "min", If(Regex.IsMatch(sql, "OPH_MAXIMUM", RegexOptions.IgnoreCase), "max", "avg"))
                Return "SELECT " & Agr & "(value) AS F_VALUE FROM History WHERE name='" & m.Groups(3).Value.Replace("'", "''") & "' AND ts>='" &
                       t1.ToString("yyyy-MM-dd HH:mm:ss") & "' AND ts<'" & t2.ToString("yyyy-MM-dd HH:mm:ss") & "'"
            End If
            Return TopToLimit(sql)
        End Function

        '---------------- historians: samples of each tag from <server>.CSV ----------------
        <Serializable>
    Public Class HistData
            Public Samples As New Dictionary(Of String, List(Of HistSample))(StringComparer.OrdinalIgnoreCase)
            Public Units As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Public Descriptions As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
            Public FilePath As String

            Public Function Has(tag As String) As Boolean
                Return Samples.ContainsKey(If(tag, ""))
            End Function

            ''' <summary>Writes a value at a time, replacing one already stored there, and saves the file.</summary>
            Public Sub Put(tag As String, t As Date, v As Double)
                If Not Samples.ContainsKey(tag) Then Samples(tag) = New List(Of HistSample)
                Samples(tag).RemoveAll(Function(x) x.Time = t)
                Samples(tag).Add(New HistSample With {.Time = t, .Value = v})
                Samples(tag).Sort(Function(a, b) a.Time.CompareTo(b.Time))
                Save()
            End Sub

            Public Sub Remove(tag As String, t1 As Date, t2 As Date)
                If Samples.ContainsKey(tag) Then Samples(tag).RemoveAll(Function(x) x.Time >= t1 AndAlso x.Time <= t2)
                Save()
            End Sub

            Private Sub Save()
                Dim lines As New List(Of String)
                For Each kv In Samples
                    Dim first As Boolean = True
                    For Each s In kv.Value
                        Dim line As String = kv.Key & ";" & s.Time.ToString("yyyy-MM-dd HH:mm:ss") & ";" & s.Value.ToString("R", CultureInfo.InvariantCulture)
                        If first Then
                            Dim u As String = "", d As String = ""
                            Units.TryGetValue(kv.Key, u) : Descriptions.TryGetValue(kv.Key, d)
                            If u <> "" OrElse d <> "" Then line &= ";" & u & ";" & d
                            first = False
                        End If
                        lines.Add(line)
                    Next
                Next
                File.WriteAllLines(FilePath, lines)
            End Sub

            ''' <summary>Samples in [t1, t2] (inside).</summary>
            Public Function Recorded(tag As String, t1 As Date, t2 As Date) As List(Of HistSample)
                If Not Has(tag) Then Return New List(Of HistSample)
                Return Samples(tag).FindAll(Function(x) x.Time >= t1 AndAlso x.Time <= t2)
            End Function

            ''' <summary>The last sample at or before t, or Nothing.</summary>
            Public Function AtOrBefore(tag As String, t As Date) As HistSample
                If Not Has(tag) Then Return Nothing
                Return Samples(tag).FindLast(Function(x) x.Time <= t)
            End Function

            ''' <summary>Time-weighted average over [t1, t2]: each value holds until the next one.</summary>
            Public Function TimeAverage(tag As String, t1 As Date, t2 As Date) As Double?
                If Not Has(tag) OrElse t2 <= t1 Then
                    Dim s = AtOrBefore(tag, t2)
                    If s Is Nothing Then Return Nothing
                    Return s.Value
                End If
                Dim list = Samples(tag)
                Dim cur As HistSample = AtOrBefore(tag, t1)
                Dim tPrev As Date = t1, sum As Double = 0, span As Double = 0
                For Each s In list
                    If s.Time <= t1 Then Continue For
                    If s.Time > t2 Then Exit For
                    If cur IsNot Nothing Then sum += cur.Value * (s.Time - tPrev).TotalSeconds : span += (s.Time - tPrev).TotalSeconds
                    cur = s : tPrev = s.Time
                Next
                If cur IsNot Nothing AndAlso t2 > tPrev Then sum += cur.Value * (t2 - tPrev).TotalSeconds : span += (t2 - tPrev).TotalSeconds
                If span <= 0 Then
                    If cur Is Nothing Then Return Nothing
                    Return cur.Value
                End If
                Return sum / span
            End Function
        End Class

        ''' <summary>The samples of a historian, read from its data file; Nothing when the server has no file.</summary>
        Public Function ReadHistorian(strServer As String) As HistData
            Dim f As String = DataFile(strServer, ".CSV")
            If f = "" Then Return Nothing
            Dim h As New HistData With {.FilePath = f}
            For Each line As String In File.ReadAllLines(f)
                Dim p() As String = line.Split(";"c)
                If p.Length < 3 Then Continue For
                Dim t As Date, v As Double
                If Not Date.TryParse(p(1).Trim(), CultureInfo.InvariantCulture, DateTimeStyles.None, t) Then Continue For
                If Not Double.TryParse(p(2).Trim(), NumberStyles.Float, CultureInfo.InvariantCulture, v) Then Continue For
                Dim tag As String = p(0).Trim()
                If Not h.Samples.ContainsKey(tag) Then h.Samples(tag) = New List(Of HistSample)
                h.Samples(tag).Add(New HistSample With {.Time = t, .Value = v})
                If p.Length > 3 AndAlso p(3).Trim() <> "" Then h.Units(tag) = p(3).Trim()
                If p.Length > 4 AndAlso p(4).Trim() <> "" Then h.Descriptions(tag) = p(4).Trim()
            Next
            For Each l In h.Samples.Values
                l.Sort(Function(a, b) a.Time.CompareTo(b.Time))
            Next
            Return h
        End Function
    End Module

    ''' <summary>A server's connection: the commands' text is turned from the server's SQL into SQLite's on execution.</summary>
    Public Class ServerConnection
        Inherits Common.DbConnection
        Private mConn As String
        Friend Inner As SqliteConnection
        Public Sub New(connStr As String, cn As SqliteConnection)
            mConn = connStr : Inner = cn
        End Sub
        Public Overrides Property ConnectionString As String
            Get
                Return mConn
            End Get
            Set(value As String)
                mConn = value
            End Set
        End Property
        Public Overrides ReadOnly Property Database As String
            Get
                Return If(Inner Is Nothing, "", Inner.Database)
            End Get
        End Property
        Public Overrides ReadOnly Property DataSource As String
            Get
                Return If(Inner Is Nothing, "", Inner.DataSource)
            End Get
        End Property
        Public Overrides ReadOnly Property ServerVersion As String
            Get
                ' This stub gives fixed text whatever the data file, whereas a real connection
                ' reports the version of its server.
                Return "16.0"
            End Get
        End Property
        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return If(Inner Is Nothing, ConnectionState.Closed, Inner.State)
            End Get
        End Property
        ''' <summary>
        ''' Does nothing in this stub, whereas the ADO.NET providers switch the connection to the
        ''' named database.
        ''' </summary>
        Public Overrides Sub ChangeDatabase(databaseName As String)
        End Sub
        Public Overrides Sub Close()
            If Inner IsNot Nothing Then Inner.Close()
        End Sub
        Public Overrides Sub Open()
            If Inner.State <> ConnectionState.Open Then Inner.Open()
        End Sub
        ''' <summary>
        ''' isolationLevel is ignored and the SQLite transaction begins at its default level,
        ''' whereas the providers begin at the level asked for.
        ''' </summary>
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As Common.DbTransaction
            Return Inner.BeginTransaction()
        End Function
        Protected Overrides Function CreateDbCommand() As Common.DbCommand
            Return New ServerCommand(Me)
        End Function
    End Class

    Public Class ServerCommand
        Inherits Common.DbCommand
        Private ReadOnly mConn As ServerConnection
        Private ReadOnly mCmd As SqliteCommand
        Friend Sub New(cn As ServerConnection)
            mConn = cn : mCmd = cn.Inner.CreateCommand()
        End Sub
        Public Overrides Property CommandText As String
        ''' <summary>
        ''' CommandTimeout, CommandType and UpdatedRowSource are kept but never passed to the SQLite
        ''' command, so a timeout or a stored-procedure command type has no effect here.
        ''' </summary>
        Public Overrides Property CommandTimeout As Integer
        Public Overrides Property CommandType As CommandType
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
        ''' <summary>
        ''' Setting the connection is ignored and the command stays on the connection that created
        ''' it, whereas DbCommand.Connection can be reassigned.
        ''' </summary>
        Protected Overrides Property DbConnection As Common.DbConnection
            Get
                Return mConn
            End Get
            Set(value As Common.DbConnection)
            End Set
        End Property
        Protected Overrides ReadOnly Property DbParameterCollection As Common.DbParameterCollection
            Get
                Return mCmd.Parameters
            End Get
        End Property
        Protected Overrides Property DbTransaction As Common.DbTransaction
            Get
                Return mCmd.Transaction
            End Get
            Set(value As Common.DbTransaction)
                mCmd.Transaction = CType(value, SqliteTransaction)
            End Set
        End Property
        Private Function Prepared() As SqliteCommand
            mCmd.CommandText = ServerStandIn.ServerSql(mConn.ConnectionString, CommandText.Trim())
            Return mCmd
        End Function
        ''' <summary>
        ''' Cancel and Prepare do nothing in this stub.
        ''' </summary>
        Public Overrides Sub Cancel()
        End Sub
        Public Overrides Sub Prepare()
        End Sub
        Public Overrides Function ExecuteNonQuery() As Integer
            Return Prepared().ExecuteNonQuery()
        End Function
        Public Overrides Function ExecuteScalar() As Object
            Return Prepared().ExecuteScalar()
        End Function
        Protected Overrides Function CreateDbParameter() As Common.DbParameter
            Return mCmd.CreateParameter()
        End Function
        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As Common.DbDataReader
            Return Prepared().ExecuteReader(behavior)
        End Function
    End Class

    ''' <summary>A data reader of a server stand-in: the rows SQLite reads, as the server's reader gives them.</summary>
    Public Class ServerReader
        Inherits Common.DbDataReader
        Private ReadOnly r As SqliteDataReader
        Public Sub New(reader As SqliteDataReader)
            r = reader
        End Sub
        Public Overrides ReadOnly Property Depth As Integer
            Get
                Return r.Depth
            End Get
        End Property
        Public Overrides ReadOnly Property FieldCount As Integer
            Get
                Return r.FieldCount
            End Get
        End Property
        Public Overrides ReadOnly Property HasRows As Boolean
            Get
                Return r.HasRows
            End Get
        End Property
        Public Overrides ReadOnly Property IsClosed As Boolean
            Get
                Return r.IsClosed
            End Get
        End Property
        Public Overrides ReadOnly Property RecordsAffected As Integer
            Get
                Return r.RecordsAffected
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(ordinal As Integer) As Object
            Get
                Return r(ordinal)
            End Get
        End Property
        Default Public Overrides ReadOnly Property Item(name As String) As Object
            Get
                Return r(name)
            End Get
        End Property
        Public Overrides Function GetBoolean(ordinal As Integer) As Boolean
            Return r.GetBoolean(ordinal)
        End Function
        Public Overrides Function GetByte(ordinal As Integer) As Byte
            Return r.GetByte(ordinal)
        End Function
        Public Overrides Function GetBytes(ordinal As Integer, dataOffset As Long, buffer() As Byte, bufferOffset As Integer, length As Integer) As Long
            Return r.GetBytes(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetChar(ordinal As Integer) As Char
            Return r.GetChar(ordinal)
        End Function
        Public Overrides Function GetChars(ordinal As Integer, dataOffset As Long, buffer() As Char, bufferOffset As Integer, length As Integer) As Long
            Return r.GetChars(ordinal, dataOffset, buffer, bufferOffset, length)
        End Function
        Public Overrides Function GetDataTypeName(ordinal As Integer) As String
            Return r.GetDataTypeName(ordinal)
        End Function
        Public Overrides Function GetDateTime(ordinal As Integer) As Date
            Return r.GetDateTime(ordinal)
        End Function
        Public Overrides Function GetDecimal(ordinal As Integer) As Decimal
            Return r.GetDecimal(ordinal)
        End Function
        Public Overrides Function GetDouble(ordinal As Integer) As Double
            Return r.GetDouble(ordinal)
        End Function
        Public Overrides Function GetEnumerator() As IEnumerator
            Return r.GetEnumerator()
        End Function
        Public Overrides Function GetFieldType(ordinal As Integer) As Type
            Return r.GetFieldType(ordinal)
        End Function
        Public Overrides Function GetFloat(ordinal As Integer) As Single
            Return r.GetFloat(ordinal)
        End Function
        Public Overrides Function GetGuid(ordinal As Integer) As Guid
            Return r.GetGuid(ordinal)
        End Function
        Public Overrides Function GetInt16(ordinal As Integer) As Short
            Return r.GetInt16(ordinal)
        End Function
        Public Overrides Function GetInt32(ordinal As Integer) As Integer
            Return r.GetInt32(ordinal)
        End Function
        Public Overrides Function GetInt64(ordinal As Integer) As Long
            Return r.GetInt64(ordinal)
        End Function
        Public Overrides Function GetName(ordinal As Integer) As String
            Return r.GetName(ordinal)
        End Function
        Public Overrides Function GetOrdinal(name As String) As Integer
            Return r.GetOrdinal(name)
        End Function
        Public Overrides Function GetSchemaTable() As DataTable
            Return r.GetSchemaTable()
        End Function
        Public Overrides Function GetString(ordinal As Integer) As String
            ' Any column type is turned into invariant text here, whereas SqlDataReader and
            ' OleDbDataReader throw an InvalidCastException for a column that does not hold text.
            Return Convert.ToString(r.GetValue(ordinal), Globalization.CultureInfo.InvariantCulture)
        End Function
        Public Overrides Function GetValue(ordinal As Integer) As Object
            Return r.GetValue(ordinal)
        End Function
        Public Overrides Function GetValues(values() As Object) As Integer
            Return r.GetValues(values)
        End Function
        Public Overrides Function IsDBNull(ordinal As Integer) As Boolean
            Return r.IsDBNull(ordinal)
        End Function
        Public Overrides Function NextResult() As Boolean
            Return r.NextResult()
        End Function
        Public Overrides Function Read() As Boolean
            Return r.Read()
        End Function
        Public Overrides Sub Close()
            r.Close()
        End Sub
    End Class

    ''' <summary>The dBase provider: the .DBF files of a folder, loaded as tables of an in-memory SQLite database.</summary>
    Public Module DbaseFolder
        Public Function Open(strFolder As String) As SqliteConnection
            If Not Directory.Exists(strFolder) Then Throw New IOException("'" & strFolder & "' is not a valid path.")
            ' The tables live only in memory, so inserts and updates never reach the .DBF files,
            ' whereas the Jet dBase provider writes to them.
            Dim cnn As New SqliteConnection("Data Source=:memory:")
            cnn.Open()
            For Each f As String In Directory.GetFiles(strFolder)
                If Path.GetExtension(f).ToUpperInvariant() = ".DBF" Then LoadTable(cnn, f)
            Next
            Return cnn
        End Function

        ' dBase III/IV table: a 32-byte header, 32-byte field descriptors ended by &H0D, then fixed-length records.
        Private Sub LoadTable(cnn As SqliteConnection, strFile As String)
            Dim b() As Byte = File.ReadAllBytes(strFile)
            Dim nRec As Integer = BitConverter.ToInt32(b, 4), hdrLen As Integer = BitConverter.ToInt16(b, 8), recLen As Integer = BitConverter.ToInt16(b, 10)
            Dim names As New List(Of String), types As New List(Of Char), lens As New List(Of Integer)
            Dim p As Integer = 32
            While p < hdrLen - 1 AndAlso b(p) <> &HD
                names.Add(Text.Encoding.ASCII.GetString(b, p, 11).TrimEnd(ChrW(0), " "c))
                types.Add(ChrW(b(p + 11)))
                lens.Add(b(p + 16))
                p += 32
            End While
            Dim tab As String = Path.GetFileNameWithoutExtension(strFile)
            Dim cols As New List(Of String)
            For i As Integer = 0 To names.Count - 1
                cols.Add("[" & names(i) & "] " & If(types(i) = "N"c OrElse types(i) = "F"c, "REAL", "TEXT"))
            Next
            Using cmd = cnn.CreateCommand()
                cmd.CommandText = "CREATE TABLE [" & tab & "] (" & String.Join(",", cols) & ")"
                cmd.ExecuteNonQuery()
                For r As Integer = 0 To nRec - 1
                    Dim o As Integer = hdrLen + r * recLen
                    If o + recLen > b.Length Then Exit For
                    If b(o) = &H2A Then Continue For ' deleted
                    Dim vals As New List(Of String)
                    Dim q As Integer = o + 1
                    cmd.Parameters.Clear()
                    For i As Integer = 0 To names.Count - 1
                        Dim s As String = Text.Encoding.GetEncoding(1252).GetString(b, q, lens(i)).Trim()
                        q += lens(i)
                        Dim v As Object = s
                        ' Only N, F and D fields are converted: logical (L) fields stay as text
                        ' such as T or F, memo (M) fields as the text of their block number, and
                        ' dates as ISO text, whereas the Jet dBase provider gives Boolean, memo
                        ' text and DateTime values.
                        Select Case types(i)
                            Case "N"c, "F"c
                                Dim d As Double
                                v = If(Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d), CObj(d), DBNull.Value)
                            Case "D"c
                                v = If(s.Length = 8, s.Substring(0, 4) & "-" & s.Substring(4, 2) & "-" & s.Substring(6, 2) & " 00:00:00", CObj(DBNull.Value))
                        End Select
                        cmd.Parameters.AddWithValue("@p" & i, v)
                        vals.Add("@p" & i)
                    Next
                    cmd.CommandText = "INSERT INTO [" & tab & "] VALUES (" & String.Join(",", vals) & ")"
                    cmd.ExecuteNonQuery()
                Next
            End Using
        End Sub
    End Module
End Namespace
