Imports System.Data.OleDb
Imports System.IO
Imports System.Reflection
Imports ADOX
Imports ADOX.DataTypeEnum

Namespace Torlafen.Net
Partial Module ConvertMDB


    ''' <summary>
    ''' Convert a full .MDB (Access 97/2000) to a new .ACCDB (Access 2007+),
    ''' including table definitions, field data types and primary keys,
    ''' then copy all data from the old MDB.
    ''' Compatible with .NET Framework 4.8—no out-of-process Access UI calls.
    ''' </summary>
    ''' <param name="sourceMdb">Full path to the .MDB file</param>
    ''' <param name="targetAccdb">Full path for the new .ACCDB file</param>
    ''' <param name="blnSuccess">Set to False if any step fails</param>
    Public Sub ConvertWholeMDB(sourceMdb As String,
                               targetAccdb As String,
                               ByRef blnSuccess As Boolean)

        Dim strError As String = ""
        blnSuccess = True

        ' --- STEP 1: load schema (tables, columns, keys) ---
        ' For DSOURCES and STRAPS the schema is loaded from the TEMP_SRC.ACCDB or TEMP_STR.ACCDB file.
        Dim strTempFileName As String = sourceMdb
        Select Case Path.GetFileNameWithoutExtension(sourceMdb)
            Case "DSOURCES"
                strTempFileName = PathTo.Conf & "TEMP_SRC.ACCDB"
            Case "STRAPS"
                strTempFileName = PathTo.Conf & "TEMP_STR.ACCDB"
        End Select


        Dim tableSchema As List(Of TableInfo)
        Try
            ' The schema may come from a temp file while the rows still come from sourceMdb, so
            ' every table and column named in that file must also exist in the source, or
            ' GetOrdinal in CopyAllData throws.
            tableSchema = LoadSchema(strTempFileName)

            ' --- STEP 2: create the target ACCDB and build all tables/keys ---
            CreateEmptyAccdb(targetAccdb)

            ' Tables must exist before CopyAllData inserts into them. Auto-number handling runs
            ' last, after the rows are in place.
            CreateTables(targetAccdb, tableSchema)

            ' --- STEP 3: copy data row-by-row from the old MDB into new ACCDB ---
            CopyAllData(sourceMdb, targetAccdb, tableSchema)

            ' --- STEP 4: fix auto-number fields ---
            ConvertAutoNumbers(targetAccdb, tableSchema)
        Catch ex As Exception
            ' Any failure stops the remaining steps. A partly built target file may be left on
            ' disk.
            strError = ex.Message
            blnSuccess = False
        End Try

    End Sub

    Public Sub CompactAccdbViaSelfCopy(
            sourceAccdb As String,
            ByRef blnSuccess As Boolean)


        ' STEP 1: Dim temp target
        Dim strError As String = ""
        blnSuccess = True

        'Do not use temp converting file during file import (to avoid cross-thread issues)
        Dim strTargetAccdb As String = ""
        Dim i As Integer = 1
        Do
            ' The target name replaces the last character of the source path with a digit, so
            ' "x.accdb" becomes "x.accd1". Up to nine names are tried. If none can be freed, the
            ' name ending in 9 is used.
            strTargetAccdb = sourceAccdb.Substring(0, sourceAccdb.Length - 1) & i
            ' Make room
            KillFile(strTargetAccdb)
            If File.Exists(strTargetAccdb) = False Then
                Exit Do
            End If
            i = i + 1
        Loop While i <= 9

        Dim tableSchema As List(Of TableInfo)

        Try
            tableSchema = LoadSchema(sourceAccdb)

            '  --- STEP 2: create the target ACCDB and build all tables/keys ---
            CreateEmptyAccdb(strTargetAccdb)

            CreateTables(strTargetAccdb, tableSchema)

            ' --- STEP 3: copy
            CopyAllData(sourceAccdb, strTargetAccdb, tableSchema)

            ' --- STEP 4: fix auto-number fields
            ConvertAutoNumbers(strTargetAccdb, tableSchema)
        Catch ex As Exception
            strError = ex.Message
            blnSuccess = False
            ' Leaving here keeps the source file untouched whenever any rebuild step fails.
            Exit Sub
        End Try

        ' --- STEP 5: Cleanup the old file
        KillProcess(sourceAccdb)

        ' The source is deleted only after the rebuilt copy is complete. If Move then fails, the
        ' source path is empty and the rebuilt data remains under strTargetAccdb.
        Try
            ' Normal case
            File.Delete(sourceAccdb)
            File.Move(strTargetAccdb, sourceAccdb)
        Catch ex As Exception

            strError = ex.Message
            blnSuccess = False
        End Try


    End Sub

#Region "Schema Structures and Table/Key Creation"

    ''' <summary>
    ''' Holds column metadata for a table/query: name, data type, length, attributes, etc.
    ''' </summary>
    Public Class ColumnInfo
        ''' <summary>  The field name as defined in the database. </summary>
        Public Property Name As String

        ''' <summary> The ADOX DataTypeEnum value (adVarWChar, adInteger, etc.). </summary>
        Public Property DataType As DataTypeEnum

        ''' <summary> Defined length (in characters) for text fields </summary>
        Public Property Length As Integer

        ''' <summary> numeric precision for number fields </summary>
        Public Property Precision As Integer

        ''' <summary> numeric scale for number fields </summary>
        Public Property Scale As Integer

        ''' <summary> True if this field is an AutoNumber/Counter field. </summary>
        Public Property IsAutoNumber As Boolean

        ''' <summary>True if this field is NOT nullable (NOT NULL constraint)</summary>
        Public Property IsRequired As Boolean

        ''' <summary>Default value expression (e.g. =Date() or "ABC"), if any</summary>
        Public Property DefaultValue As String
    End Class

    ''' <summary>Holds key information for “unique” or “primary” key defintion</summary>
    Public Class KeyInfo
        ''' <summary>Name of the key (index) on the table</summary>
        Public Property Name As String

        ''' <summary>KeyTypeEnum: adKeyPrimary or adKeyForeign, etc.</summary>
        Public Property KeyType As KeyTypeEnum

        ''' <summary>List of physical column names participating in this key</summary>
        Public Property Columns As New List(Of String)

        ''' <summary>For relations: name of the parent table</summary>
        Public Property RelatedTable As String

        ''' <summary>For relations: name of the parent-side columns</summary>
        Public Property RelatedColumns As New List(Of String)

    End Class

    ''' <summary>Meta data for indexes</summary>
    Private Class IndexDefinition
        Public Property Name As String
        Public Property FieldNames As New List(Of String)
        Public Property IsUnique As Boolean
        Public Property IsPrimary As Boolean
    End Class

    ''' <summary>Holds all schema metadata for one table</summary>
    Public Class TableInfo
        ''' <summary>Physical table name in the original DB</summary>
        Public Property Name As String

        ''' <summary>Collection of columns belonging to the table</summary>
        Public Property Columns As New List(Of ColumnInfo)

        ''' <summary>Collection of key definitions (primary/foreign)</summary>
        Public Property Keys As New List(Of KeyInfo)

    End Class

    ''' <summary>
    ''' Open the database via ADOX and read
    ''' ➊ every user table of the worked database
    ''' ➋ every column of every table (type, length, default, nullability…).
    ''' ➌ every PRIMARY KEY that exists in the source database.
    ''' ➍ all EXISTING FK (names + mapping) with ADOX. 
    ''' </summary>
    ''' <returns>
    ''' A list of <see cref="TableInfo"/> objects ready to be passed to
    ''' <see cref="CreateTables"/> and the key-building routine.
    ''' </returns>
    Private Function LoadSchema(dbPath As String) As List(Of TableInfo)

        Dim strError As String = ""

        ' --- 0.  Pick an OLE-DB provider that matches the file type ----------
        Dim provider As String =
          If(dbPath.ToLower.EndsWith(".mdb"),
             "Provider=Microsoft.Jet.OLEDB.4.0",
             "Provider=Microsoft.ACE.OLEDB.12.0")

        ' --- 1.  Open with ADODB (read-only is enough) -----------------------
        Dim cn As New ADODB.Connection
        ' The provider is chosen by extension. Only ".mdb", in any letter case, gets Jet. Every
        ' other file is opened with ACE.
        cn.Open($"{provider};Data Source={dbPath}")

        Dim cat As New ADOX.Catalog
        cat.ActiveConnection = cn

        Dim schema As New List(Of TableInfo)

        ' --- 2.  Walk the Tables collection ---------------------------------
        For Each tbl As ADOX.Table In cat.Tables
            ' Only plain user tables pass this filter. System tables and other table kinds never
            ' reach CreateTables or CopyAllData.
            If Not String.Equals(tbl.Type, "TABLE", StringComparison.OrdinalIgnoreCase) _
            Then Continue For

            Dim ti As New TableInfo With {.Name = tbl.Name}

            ' Columns
            For Each col As ADOX.Column In tbl.Columns
                ' A column counts as required when the adColNullable attribute is absent.
                Dim ci As New ColumnInfo With {
                    .Name = col.Name,
                    .DataType = col.Type,
                    .Length = col.DefinedSize,
                    .IsRequired = Not col.Attributes.HasFlag(
                                        ADOX.ColumnAttributesEnum.adColNullable)
                }

                ' Auto-increment flag (for AutoNumber / Counter)
                Try
                    ' A provider without this property throws here, and the column then stays
                    ' non-auto-number.
                    Dim flag As Object = col.Properties("Autoincrement").Value
                    If flag IsNot Nothing Then ci.IsAutoNumber = CBool(flag)
                Catch
                    ' Silently ignore for providers that do not use this key
                End Try

                ' Default value (e.g.Date())
                Try
                    Dim def As Object = col.Properties("Default").Value
                    If def IsNot Nothing Then
                    End If
                Catch
                End Try

                ' Number scale / precision
                Try
                    Dim scale As Object = col.Properties("NumericScale").Value
                    If scale IsNot Nothing Then ci.Scale = CInt(scale)
                Catch
                End Try

                Try
                    Dim prec As Object = col.Properties("NumericPrecision").Value
                    If prec IsNot Nothing Then ci.Precision = CInt(prec)
                Catch
                End Try

                ti.Columns.Add(ci)
            Next col

            ' --- 3.  Keys (primary & relations) --------------------------------
            Try
                For Each k As ADOX.Key In tbl.Keys
                    Dim ki As New KeyInfo With {
                        .Name = k.Name,
                        .KeyType = k.Type
                    }

                    ' For FKs: capture child ⇄ parent column pairs
                    For Each cCol As ADOX.Column In k.Columns
                        ki.Columns.Add(cCol.Name)

                        ' .Related.Columns exists only for a FK
                        Try
                            ' When a column has no RelatedColumn, its own name is stored, so
                            ' RelatedColumns always has one entry per entry in Columns, in the
                            ' same order.
                            Dim relCol As Object = cCol.Properties("RelatedColumn").Value
                            If relCol IsNot Nothing _
                                Then ki.RelatedColumns.Add(CStr(relCol)) _
                            Else ki.RelatedColumns.Add(cCol.Name)
                        Catch
                            ki.RelatedColumns.Add(cCol.Name) ' defensive fallback
                        End Try
                    Next cCol

                    ' Related table for the FK
                    If k.Type = KeyTypeEnum.adKeyForeign Then
                        ' RelatedTable stays Nothing for every key type except foreign keys.
                        ki.RelatedTable = k.RelatedTable
                    End If

                    ti.Keys.Add(ki)
                Next k

                ' This Add sits inside the key Try, so if reading a table's keys throws, the whole
                ' table is left out of the schema and is then neither created nor copied.
                schema.Add(ti)
            Catch ex As Exception
                strError = ex.Message
                ' might throw with some providers if no key exists
            End Try
        Next tbl

        Return schema
    End Function

    ''' <summary>
    ''' Create a new accessDB (accdb)
    ''' </summary>
    ''' <param name="filePath">Name of new access file (accdb)</param>
    Private Sub CreateEmptyAccdb(filePath As String)

        ' Any existing file at this path is removed, because the catalog cannot create a database
        ' over an existing file.
        If File.Exists(filePath) Then File.Delete(filePath)

        ' create a catalog object and create a new database 
        Dim cat As New ADOX.Catalog
        ' The new file is always created through ACE, whatever extension filePath has.
        cat.Create($"Provider=Microsoft.ACE.OLEDB.12.0;Data Source={filePath}")

    End Sub

    ''' <summary>
    ''' -   Open the existing ACCDB file ;
    ''' -   Loop over saved schema ;
    ''' -   Execute the Access SQL CREATE TABLE command, providing :
    '''      » column definitions (map <see cref="ColumnInfo"/> to the appropriate SQL type) ;
    '''      »  PRIMARY KEYS ;
    '''      »  text length. 
    ''' </summary>
    ''' <param name="accdb">The name ACCDB file to be populated</param>
    ''' <param name="schema">The list of tables (with columns & keys) coming from <see cref="LoadSchema"/></param>
    Private Sub CreateTables(accdb As String, schema As List(Of TableInfo))

        ' 1) Start the DAO engine
        Dim db As Object = CreateObject("DAO.DBEngine.120")

        ' 2) Build the schema in the destination file
        db = db.OpenDatabase(accdb)
        ' Tables are created in schema order. Only primary keys become constraints here, so no
        ' cross-table constraint can depend on this order.
        For Each tbl As TableInfo In schema

            ' Columns
            Dim colDefs As New List(Of String)
            For Each col As ColumnInfo In tbl.Columns
                Dim sqlType As String = MapColumnTypeForSql(col)
                If col.IsRequired Then sqlType &= " NOT NULL"

                If Not String.IsNullOrWhiteSpace(col.DefaultValue) Then
                    ' Dangerous (needs full translation)
                End If

                ' Brackets let names that contain spaces or reserved words pass through the DDL.
                colDefs.Add($"[{col.Name}] {sqlType}")

            Next col

            ' Primary keys
            For Each pk In tbl.Keys.Where(Function(x) x.KeyType = KeyTypeEnum.adKeyPrimary)
                Dim pkCols As String = String.Join(", ", pk.Columns.Select(Function(x) $"[{x}]"))
                ' The original key name is reused as the constraint name.
                colDefs.Add($"CONSTRAINT [{pk.Name}] PRIMARY KEY ({pkCols})")
            Next pk

            ' Create the table
            Dim ddl As String = $"CREATE TABLE [{tbl.Name}] ({String.Join(", ", colDefs)})"

            ' We use DAO rather than ADOX as ADOX is unable to create an auto-increment field.
            db.Execute(ddl)

        Next tbl
        ' Closing and releasing here keeps this DAO session from still holding the file when the
        ' next steps open it.
        db.Close()
        ReleaseAllComObjects(db)

    End Sub
    ''' <summary>
    ''' Copies every row of every schema table from sourceDb into targetAccdb. All columns are
    ''' inserted, including auto-number ones, so the original values are written explicitly. Values
    ''' are coerced to the column's recorded type where possible.
    ''' </summary>
    Private Sub CopyAllData(sourceDb As String, targetAccdb As String, schema As List(Of TableInfo))

        ' Build appropriate OleDb connection strings
        Dim srcProvider = If(sourceDb.ToLower.EndsWith(".mdb"),
                         "Provider=Microsoft.Jet.OLEDB.4.0",
                         "Provider=Microsoft.ACE.OLEDB.12.0")
        Dim srcConn As String =
        $"{srcProvider};Data Source={sourceDb}"
        Dim dstConn As String =
        $"Provider=Microsoft.ACE.OLEDB.12.0;Data Source={targetAccdb}"

        ' One destination connection serves all tables. A fresh source connection is opened for
        ' each table.
        Using dest As New OleDbConnection(dstConn)
            dest.Open()

            For Each tbl In schema
                ' System tables are already filtered in LoadSchema

                Using src As New OleDbConnection(srcConn)
                    src.Open()

                    Using readCmd As New OleDbCommand($"SELECT * FROM [{tbl.Name}]", src)
                        Using rdr = readCmd.ExecuteReader
                            ' An empty table is skipped. Continue For leaves the Using blocks, so
                            ' the reader and source connection are still disposed.
                            If Not rdr.HasRows Then
                                Continue For
                            End If

                            ' Build lists of column names and parameter markers
                            Dim colsList = tbl.Columns _
                            .Select(Function(c) $"[{c.Name}]").ToList
                            ' OleDb binds parameters by position, not by name, so these @names are
                            ' only labels and the Parameters collection must stay in the same
                            ' order as tbl.Columns.
                            Dim paramList = tbl.Columns _
                            .Select(Function(c) $"@{c.Name}").ToList

                            ' Insert SQL for the ACCDB
                            Dim insertSql =
                            $"INSERT INTO [{tbl.Name}] " &
                            $"({String.Join(", ", colsList)}) " &
                            $"VALUES ({String.Join(", ", paramList)})"

                            Using cmd As New OleDbCommand(insertSql, dest)
                                cmd.Parameters.Clear()
                                ' Pre-create parameters
                                For Each c In tbl.Columns
                                    Dim p As New OleDbParameter(
                                    $"@{c.Name}", MapAdoTypeToOleDbType(c.DataType))
                                    If c.DataType = adVarWChar OrElse
                                   c.DataType = adVarChar Then
                                        ' Only variable-length text parameters get a Size. A
                                        ' length of 0 keeps the provider default.
                                        If c.Length > 0 Then p.Size = c.Length
                                    End If
                                    cmd.Parameters.Add(p)
                                Next
                                ' Loop through each row of the MDB table

                                While rdr.Read
                                    For i As Integer = 0 To tbl.Columns.Count - 1
                                        Dim c As ColumnInfo = tbl.Columns(i)
                                        ' GetOrdinal throws when the source reader has no column
                                        ' of this name, which aborts the whole conversion.
                                        Dim ordinal As Integer = rdr.GetOrdinal(c.Name)
                                        ' Null stays DBNull and skips every conversion below.
                                        Dim raw As Object = If(rdr.IsDBNull(ordinal), DBNull.Value, rdr.GetValue(ordinal))

                                        ' Convert based on expected type
                                        If raw IsNot DBNull.Value Then
                                            Select Case c.DataType
                                                Case DataTypeEnum.adDouble, DataTypeEnum.adNumeric

                                                    ' The invariant culture is tried first, so the
                                                    ' current culture is consulted only when that fails.
                                                    ' If both fail, the value is passed unchanged.
                                                    If TypeOf raw IsNot Double Then
                                                        ' Try both invariant and current culture
                                                        Dim parsed As Double
                                                        If Double.TryParse(Convert.ToString(raw, System.Globalization.CultureInfo.InvariantCulture),
                                                        System.Globalization.NumberStyles.Any,
                                                        System.Globalization.CultureInfo.InvariantCulture,
                                                        parsed) Then
                                                            raw = parsed
                                                        ElseIf Double.TryParse(Convert.ToString(raw),
                                                    Globalization.NumberStyles.Any,
                                                    Globalization.CultureInfo.CurrentCulture,
                                                    parsed) Then
                                                            raw = parsed
                                                        Else
                                                            ' leave as is
                                                        End If
                                                    End If

                                                Case DataTypeEnum.adInteger

                                                    If TypeOf raw IsNot Integer Then
                                                        Dim asLng As Long
                                                        If Long.TryParse(Convert.ToString(raw),
                                                        System.Globalization.NumberStyles.Any,
                                                        System.Globalization.CultureInfo.InvariantCulture,
                                                        asLng) Then
                                                            ' Convert.ToInt32 throws OverflowException for a
                                                            ' value that fits in Long but not in Integer, for
                                                            ' example "3000000000", and that aborts the
                                                            ' conversion.
                                                            raw = Convert.ToInt32(asLng)
                                                        End If
                                                    End If

                                                Case DataTypeEnum.adDate

                                                    If TypeOf raw IsNot Date Then
                                                        Dim parsedDate As DateTime
                                                        ' Strings are read with the invariant culture, so
                                                        ' slashed dates are taken month first. An unparsable
                                                        ' string is passed unchanged.
                                                        If DateTime.TryParse(Convert.ToString(raw), System.Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, parsedDate) Then
                                                            raw = parsedDate
                                                        End If
                                                    End If

                                                Case DataTypeEnum.adSingle

                                                Case DataTypeEnum.adCurrency

                                            End Select

                                        End If

                                        ' The parameter index i matches the column index only
                                        ' because parameters were added in tbl.Columns order
                                        ' above.
                                        cmd.Parameters(i).Value = raw
                                    Next
                                    ' One INSERT runs per row, outside any transaction, so rows
                                    ' written before a failure stay in the target.
                                    cmd.ExecuteNonQuery
                                End While

                            End Using
                        End Using
                    End Using
                End Using
            Next

            dest.Close()
            ReleaseAllComObjects(dest)

        End Using

    End Sub

    ''' <summary>
    ''' Turns a stored default value into an Access SQL literal. An empty or blank default gives "".
    ''' </summary>
    Private Function FormatDefaultLiteral(c As ColumnInfo) As String

        Dim def As String = c.DefaultValue
        Dim txt As String
        Dim dt As Date
        Dim num As Double

        If String.IsNullOrWhiteSpace(def) Then Return ""

        Select Case c.DataType
            Case adVarChar, adVarWChar, adLongVarWChar
                txt = def.Trim
                ' A default already wrapped in single quotes is returned as is.
                If txt.StartsWith("'") _
                    And txt.EndsWith("'") Then Return txt
                ' Escape single quotes inside the raw default value
                txt = txt.Replace("'", "''")
                ' Inner quotes are doubled, so abc'd becomes 'abc''d'.
                Return $"'{txt}'"

            Case adDate
                If Date.TryParse(def,
                    Globalization.CultureInfo.InvariantCulture,
                    Globalization.DateTimeStyles.None, dt) Then

                    ' Access date literals use # delimiters. A default that does not parse is
                    ' still wrapped in #, unchanged.
                    Return "#" & dt.ToString("yyyy-MM-dd HH:mm:ss") & "#"
                Else
                    Return "#" & def & "#"
                End If

            Case adSmallInt, adInteger, adDouble, adCurrency, adNumeric
                ' Clean numeric literal (remove non-numeric noise)
                If Double.TryParse(def,
                    Globalization.NumberStyles.Any,
                    Globalization.CultureInfo.InvariantCulture,
                    num) Then

                    ' NumberStyles.Any accepts group separators, so "1,000.5" becomes 1000.5.
                    Return num.ToString(Globalization.CultureInfo.InvariantCulture)
                Else
                    ' Fallback to raw text (no quotes)
                    Return def
                End If

            Case Else
                ' Last-chance: treat as text literal
                Dim escaped As String = def.Replace("'", "''")
                Return $"'{escaped}'"

        End Select

    End Function

    ''' <summary>
    ''' This must stay consistent with MapColumnTypeForSql: adNumeric is sent as Double because that
    ''' column is created as DOUBLE.
    ''' </summary>
    Private Function MapAdoTypeToOleDbType(t As DataTypeEnum) As OleDbType
        Select Case t
            Case adVarChar, adVarWChar, adLongVarWChar
                Return OleDbType.VarWChar
            Case adInteger
                Return OleDbType.Integer
            Case adSmallInt
                Return OleDbType.SmallInt
            Case adDouble, adNumeric
                Return OleDbType.Double
            Case adCurrency
                Return OleDbType.Currency
            Case adDate
                Return OleDbType.Date
            Case Else
                ' Types with no case here, such as GUID or boolean columns that were created as
                ' TEXT(255), are passed as Variant.
                Return OleDbType.Variant
        End Select
    End Function

    ''' <summary>
    ''' After the copy, makes every column that was an AutoNumber in the source one in the target
    ''' too, where CREATE TABLE did not already make it so.
    ''' </summary>
    Private Sub ConvertAutoNumbers(accdb As String, schema As List(Of TableInfo))
        Dim db As Object = CreateObject("DAO.DBEngine.120")
        db = db.OpenDatabase(accdb)
        For Each tbl As TableInfo In schema
            For Each col As ColumnInfo In tbl.Columns.Where(Function(c) c.IsAutoNumber)
                If ColumnExistsInTable(db, tbl.Name, col.Name) AndAlso Not IsFieldAutoNumber(db, tbl.Name, col.Name) Then
                    db.Execute($"ALTER TABLE [{tbl.Name}] ALTER COLUMN [{col.Name}] COUNTER")
                End If
            Next col
        Next tbl
        db.Close()
        ReleaseAllComObjects(db)
    End Sub

    ''' <summary>
    ''' Simple ColumnExists for DAO.TableDef Returns true if there is such field
    ''' </summary>
    ''' <param name="db">Object Database</param>
    ''' <param name="tableName">Name of the table</param>
    ''' <param name="columnName">Name of the column</param>
    ''' <returns>True/False</returns>
    Private Function ColumnExistsInTable(db As Object, tableName As String, columnName As String) As Boolean
        ' Names are compared case-insensitively. Any error, such as an unknown table, gives False.
        Dim tdf As Object
        Try
            tdf = db.TableDefs(tableName)
            For Each f In tdf.Fields
                Dim v = GetProp(f, "Name")
                If v IsNot Nothing Then
                    ' normal case
                    If String.Equals(CStr(v), columnName, StringComparison.OrdinalIgnoreCase) Then
                        Return True
                    End If

                Else
                    If String.Equals(f.Name, columnName, StringComparison.OrdinalIgnoreCase) Then
                        Return True
                    End If
                End If
            Next
        Catch
            ' table missing
        End Try
        Return False
    End Function

    '----------------------------------------------------------------------------------------
    ' GetProp – robust property accessor for late-bound COM objects
    ' Used with late-binding to properties which the TypeLib does not
    ' expose in a unique fashion, or not IntelliSense-friendly. 
    '----------------------------------------------------------------------------------------

    Private Function GetProp(obj As Object,
                         propName As String) As Object
        ' It tries the normal PROPERTY GET first.
        ' If that throws, it retries the same call with the GET | FIELD flags.
        ' Finally it gives up and returns Nothing

        ' --- quick exit when the COM object itself is null -------------
        If obj Is Nothing Then Return Nothing

        ' --- 1st attempt : straight   property   invocation -----------
        Try
            ' On a COM object this goes through late binding. When both attempts fail, Nothing
            ' comes back, so callers cannot tell a missing property from one whose value is
            ' Nothing.
            Return obj.GetType.InvokeMember(
               propName,
               BindingFlags.GetProperty,
               Nothing, obj, Nothing)
        Catch
            ' --- 2nd attempt : FIELD invocation ----
            Try
                Return obj.GetType.InvokeMember(
                   propName,
                   BindingFlags.GetField Or BindingFlags.GetProperty,
                   Nothing, obj, Nothing)
            Catch
                ' --- all failed => act as if the property did not exist ---
                Return Nothing
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Map ADOX column data type / attributes to an Access‐SQL data type string.
    ''' </summary>
    Private Function MapColumnTypeForSql(col As ColumnInfo) As String

        Dim length As Integer

        Select Case col.DataType

            Case adVarChar, adVarWChar
                ' Text length is kept between 1 and 255: 50 gives TEXT(50), while 0 or 300 gives
                ' TEXT(255).
                length = If(col.Length > 0 AndAlso col.Length <= 255, col.Length, 255)
                Return $"TEXT({length})"

            Case adLongVarChar, adLongVarWChar
                Return "MEMO"

            Case adInteger
                ' Access Integer = 4 bytes
                If col.IsAutoNumber Then Return "COUNTER"
                Return "INTEGER"

            Case adSmallInt
                ' Access Smallint = 2 bytes
                Return "SHORT"

            Case adUnsignedSmallInt, adUnsignedInt
                Return "INTEGER"

            Case adDouble, adNumeric
                Return "DOUBLE"

            Case adCurrency
                Return "CURRENCY"

            Case adDate
                Return "DATETIME"

            Case Else
                ' Any other ADOX type (guid, timestamp, etc.):
                ' treat as a text fall back to “TEXT(255)”.
                Return $"TEXT(255)"
        End Select

    End Function

    ''' <summary>
    ''' The first field whose name matches case-insensitively decides the result. Whenever the
    ''' Autoincrement property cannot be read as a value, the answer is False.
    ''' </summary>
    Private Function IsFieldAutoNumber(
            ByVal db As Object,
            ByVal tableName As String,
            ByVal fieldName As String) As Boolean

        '------------------------------------------------------------------
        '  Never mind the bitness or the provider version (ACE, Jet, ADOX)
        '  the routine inspects the Autoincrement property of the field;
        '  the Attributes are only read when that property fails.
        '------------------------------------------------------------------
        Try
            Dim tdf As Object = db.TableDefs(tableName)

            For Each f In tdf.Fields
                Dim v = GetProp(f, "Name")
                If v IsNot Nothing Then
                    ' normal case
                    If String.Equals(CStr(v), fieldName, StringComparison.OrdinalIgnoreCase) Then
                        ' --- 1st test : Autoincrement property ---------------------
                        Try
                            Dim raw = GetProp(f, "Autoincrement")
                            If raw IsNot Nothing Then Return CBool(raw)
                        Catch
                            ' --- 2nd test : Attributes ---------
                            Try
                                Dim attrs = GetProp(f, "Attributes")
                                If attrs IsNot Nothing Then
                                End If
                            Catch
                            End Try

                            ' definitely not a counter (Probably a TEXT fields in accdb).
                            Return False
                        End Try
                    End If

                Else
                    If String.Equals(f.Name, fieldName, StringComparison.OrdinalIgnoreCase) Then
                        Try
                            Dim raw = GetProp(f, "Autoincrement")
                            If raw IsNot Nothing Then Return CBool(raw)
                        Catch
                        End Try
                    End If
                End If

            Next f

        Catch
            ' Runtime error (unknown table / field)   fallthrough → False
        End Try

        ' A missing table or field, or any error, ends here as False.
        Return False     ' Default answer 
    End Function

#End Region


End Module
End Namespace
