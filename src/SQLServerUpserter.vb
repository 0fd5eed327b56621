Imports System.Data.SqlClient
Imports System.Data
Imports System.Text
Imports System.Linq

Namespace Torlafen.Net
''' <summary>
''' Writes a DataTable into Me.schema.Me.table. Errors are caught and reported through blnSuccess,
''' and every early return leaves it False.
''' </summary>
Public Class SQLServerUpserter

    Public Property connectionString As String
    Public Property schema As String = "dbo"
    Public Property table As String

    ' optional knobs
    Public Property BulkCopyTimeout As Integer = 600  ' seconds
    ''' <summary>
    ''' Both bulk copies send rows in batches of this size.
    ''' </summary>
    Public Property BulkCopyBatchSize As Integer = 5000 ' rows per batch (optional)

    ''' <summary>
    ''' Inserts rows from `dt` into destination table using SqlBulkCopy and the IDENTITY column
    ''' is NOT actually generated at the DB(but preserved from dt), this can be done using the KeepIdentity option.
    ''' </summary>
    ''' <param name="dt">DataTable containing rows to insert. An Identity column must exist in the table </param>
    ''' <param name="blnSuccess">Will be set to True if the insert succeeds </param>
    Public Sub BulkInsert(ByVal dt As DataTable, ByRef blnSuccess As Boolean)
        ' Set first so an empty table, a blank connection string or table, or any error all report
        ' False.
        blnSuccess = False
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Return
        End If
        If String.IsNullOrWhiteSpace(Me.connectionString) OrElse String.IsNullOrWhiteSpace(Me.table) Then
            Return
        End If

        Try
            Using conn As New SqlConnection(Me.connectionString)
                conn.Open()

                ' KeepIdentity writes the IDENTITY values from dt instead of letting the server
                ' generate them. With no transaction, rows from batches already sent stay in the
                ' table if a later batch fails, while blnSuccess stays False.
                Using bcp As New SqlBulkCopy(conn, SqlBulkCopyOptions.KeepIdentity, Nothing) ' do not use transaction here
                    ' Me.schema is used as given here; only Upsert falls back to dbo when it is
                    ' blank.
                    bcp.DestinationTableName = $"{QuoteIdentifierSimple(Me.schema)}.{QuoteIdentifierSimple(Me.table)}"
                    bcp.BatchSize = Me.BulkCopyBatchSize
                    bcp.BulkCopyTimeout = Me.BulkCopyTimeout

                    ' By name mapping (safe)
                    For Each col As DataColumn In dt.Columns
                        Try
                            ' Mapping by name lets dt columns come in any order. Once mappings
                            ' exist, only mapped columns are copied, and every dt column name must
                            ' exist in the destination table.
                            bcp.ColumnMappings.Add(col.ColumnName, col.ColumnName)
                        Catch
                            ' ignore (unlikely, names are unique)
                        End Try
                    Next

                    bcp.WriteToServer(dt)
                End Using

                blnSuccess = True
            End Using

        Catch ex As Exception
            blnSuccess = False
        End Try
    End Sub
    ' ------------------------------------------------------------------------------------
    ' Upsert: staged bulk import + MERGE (atomic, fast, idempotent)
    ' - dt: DataTable with rows (columns can be compatible with table/identity)
    ' - keyCols: natural key columns used to decide "same row" (array of column names)
    ' - schema / table: target SQL Server schema and table (schema default "dbo")
    ' - updateCols: columns to UPDATE when matched (if empty -> update all non-key columns)
    ' - identity columns: if dt holds non-empty values for the target identity column,
    '   IDENTITY_INSERT is switched ON around the MERGE.
    ' - blnSuccess: set to True on success; errors are caught and leave it False
    ' ------------------------------------------------------------------------------------
    Public Sub Upsert(ByVal dt As DataTable, ByVal keyCols() As String, ByVal updateCols() As String, ByRef blnSuccess As Boolean)
        blnSuccess = False
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Return
        End If
        If String.IsNullOrWhiteSpace(Me.connectionString) OrElse String.IsNullOrWhiteSpace(Me.table) Then
            Return
        End If
        If keyCols Is Nothing OrElse keyCols.Length = 0 Then
            Return
        End If

        ' --- In-memory key uniqueness check (fast abort)
        Dim dupSample As String = ""
        ' MERGE fails when one target row is matched by several source rows, and unmatched
        ' duplicates would be inserted twice. Duplicate keys therefore abort here, before any
        ' connection is opened.
        If Not ValidateUniqueKeys(dt, keyCols, dupSample) Then
            blnSuccess = False
        Else
            ' Prerequisites: a SQL Server connection, destination table exists, dt contains 
            '  column names that match the DB table (column names must match names in SQL.)

            Try
                Using conn As New SqlConnection(Me.connectionString)
                    conn.Open()

                    ' create a temp table in the same DB
                    ' we use a transaction so the whole operation is atomic
                    Using tx As SqlTransaction = conn.BeginTransaction()
                        Try
                            ' 1) create temp table matching target column names & types (flexible)
                            Dim tempTable As String = "#tmp_" & Guid.NewGuid().ToString("N")
                            ' choose a simple per-column type: map CLR types to SQL types minimally (ok)
                            Dim sbCreate As New StringBuilder()
                            ' Every column is nullable and typed from its CLR type only, so the
                            ' MERGE converts values to the target column types implicitly.
                            sbCreate.Append("CREATE TABLE " & tempTable & " (")
                            For i As Integer = 0 To dt.Columns.Count - 1
                                Dim col As DataColumn = dt.Columns(i)
                                ' quote column name safely
                                sbCreate.Append(QuoteIdentifierSimple(col.ColumnName) & " " & GetSqlType(col))
                                If i < dt.Columns.Count - 1 Then
                                    sbCreate.Append(", ")
                                End If
                            Next
                            sbCreate.Append(");")
                            Using cmdCreate As New SqlCommand(sbCreate.ToString(), conn, tx)
                                cmdCreate.CommandTimeout = 180
                                cmdCreate.ExecuteNonQuery()
                            End Using

                            ' 2) Bulk copy into temp table using SqlBulkCopy (fast)
                            Using bcp As New SqlBulkCopy(conn, SqlBulkCopyOptions.KeepIdentity, tx)
                                ' The transaction must be passed because the connection has one
                                ' open. The temp table has no IDENTITY column, so KeepIdentity has
                                ' no effect on this copy.
                                bcp.DestinationTableName = tempTable
                                bcp.BatchSize = Me.BulkCopyBatchSize
                                bcp.BulkCopyTimeout = Me.BulkCopyTimeout

                                ' Map by name:
                                For Each col As DataColumn In dt.Columns
                                    Try
                                        bcp.ColumnMappings.Add(col.ColumnName, col.ColumnName)
                                    Catch
                                        ' ignore - if mapping fails for a column we continue
                                    End Try
                                Next
                                bcp.WriteToServer(dt)
                            End Using

                            ' 3) Determine schema and table, schema defaults to dbo
                            Dim schemaName As String = If(String.IsNullOrWhiteSpace(Me.schema), "dbo", Me.schema)
                            Dim tableName As String = Me.table

                            ' Detect identity columns on target table. If dt includes non-null identity values,
                            ' IDENTITY_INSERT is set ON while inserting and OFF after.
                            Dim identityCols As List(Of String) = GetIdentityColumns(conn, schemaName, tableName, tx)
                            Dim identityInsertNeeded As Boolean = False
                            ' One non-blank identity value in any row turns IDENTITY_INSERT on for
                            ' the whole MERGE. Every inserted row then has to carry its own
                            ' identity value.
                            If identityCols.Count > 0 Then
                                ' If any identityCol exists in dt and contains a non-null, non-empty value for any row -> set ON
                                For Each idCol In identityCols
                                    If dt.Columns.Contains(idCol) Then
                                        ' check for non-null values
                                        For Each r As DataRow In dt.Rows
                                            If Not r.IsNull(idCol) Then
                                                ' non-empty check
                                                If Convert.ToString(r(idCol)).Trim() <> "" Then
                                                    identityInsertNeeded = True
                                                    Exit For
                                                End If
                                            End If
                                        Next
                                    End If
                                    If identityInsertNeeded Then Exit For
                                Next
                            End If

                            ' 4) Build MERGE statement (match on keyCols). Update columns default to all columns except keyCols.
                            Dim destSchema As String = QuoteIdentifierSimple(schemaName)
                            Dim destTable As String = QuoteIdentifierSimple(tableName)
                            Dim destFull As String = destSchema & "." & destTable
                            Dim sourceTempFull As String = tempTable

                            ' ON clause
                            Dim onPredicates As New List(Of String)()
                            For Each k As String In keyCols
                                Dim kq As String = QuoteIdentifierSimple(k)
                                ' Equality never matches NULL, so a source row with a NULL key is
                                ' inserted again on every call.
                                onPredicates.Add($"TARGET.{kq} = SOURCE.{kq}")
                            Next
                            Dim onClause = String.Join(" AND ", onPredicates)

                            ' column name list (quoted)
                            Dim colListLocal As New List(Of String)()
                            For Each c As DataColumn In dt.Columns
                                Dim colq = QuoteIdentifierSimple(c.ColumnName)
                                colListLocal.Add(colq)
                            Next

                            ' update column list
                            Dim updateColsFinal As New List(Of String)
                            ' An explicit updateCols list is used as given. The default compares
                            ' unquoted names with keyCols case-sensitively, so keyCols must match
                            ' the dt column names exactly.
                            If updateCols IsNot Nothing AndAlso updateCols.Length > 0 Then
                                For Each uc In updateCols
                                    If Not String.IsNullOrWhiteSpace(uc) Then updateColsFinal.Add(uc)
                                Next
                            Else
                                ' default: update all columns except key columns
                                For Each s As String In colListLocal
                                    ' compare underlying column name
                                    Dim colName = s.Trim(New Char() {"["c, "]"c})
                                    ' if colName not a keyCol, include it
                                    If Array.IndexOf(keyCols, colName) < 0 Then
                                        updateColsFinal.Add(colName)
                                    End If
                                Next
                            End If

                            ' -- whether or not we are inserting the identity values from dt,
                            '    remove any identity from the UPDATE list (identity cannot be updated)
                            If identityCols.Count > 0 Then
                                ' SQL Server rejects an UPDATE of an identity column. Walking
                                ' backwards keeps the indexes valid while items are removed.
                                For i As Integer = updateColsFinal.Count - 1 To 0 Step -1
                                    If identityCols.Contains(updateColsFinal(i), StringComparer.OrdinalIgnoreCase) Then
                                        updateColsFinal.RemoveAt(i)
                                    End If
                                Next
                            End If

                            ' UPDATE SET list: TARGET.[col] = SOURCE.[col]
                            Dim updatePairs As New List(Of String)
                            For Each uc In updateColsFinal
                                Dim ucq = QuoteIdentifierSimple(uc)
                                updatePairs.Add($"TARGET.{ucq} = SOURCE.{ucq}")
                            Next

                            ' INSERT column list and VALUES: exclude identity columns when identityInsertNeeded = False
                            ' (the DB assigns them)
                            Dim insertColsLocal As New List(Of String)()
                            For Each s As String In colListLocal
                                Dim colNameUnquoted = s.Trim(New Char() {"["c, "]"c})
                                ' Without IDENTITY_INSERT the identity columns are left out, so
                                ' the server generates their values.
                                If identityInsertNeeded OrElse Not identityCols.Contains(colNameUnquoted, StringComparer.OrdinalIgnoreCase) Then
                                    insertColsLocal.Add(s)
                                End If
                            Next

                            Dim insertCols = String.Join(", ", insertColsLocal) ' for column name list
                            Dim insertVals = String.Join(", ", insertColsLocal.Select(Function(c) "SOURCE." & c)) ' for values list

                            ' 4b)  Enable IDENTITY_INSERT ON when identityInsertNeeded = True ----
                            If identityInsertNeeded Then
                                ' IDENTITY_INSERT can be ON for only one table per session, and it
                                ' must be ON before the MERGE inserts explicit identity values.
                                Using cmdIi As New SqlCommand($"SET IDENTITY_INSERT {destFull} ON;", conn, tx)
                                    cmdIi.ExecuteNonQuery()
                                End Using
                            End If

                            ' 5) MERGE statement (MERGE executes atomically; syntax must end with semicolon)
                            Dim sbMerge As New StringBuilder()
                            sbMerge.AppendLine($"MERGE INTO {destFull} AS TARGET")
                            sbMerge.AppendLine($"USING {sourceTempFull} AS SOURCE")
                            sbMerge.AppendLine($"ON ({onClause})")
                            ' With no update columns the WHEN MATCHED branch is left out, so
                            ' existing rows stay untouched and only new keys are inserted.
                            If updatePairs.Count > 0 Then
                                sbMerge.AppendLine("WHEN MATCHED THEN")
                                sbMerge.AppendLine($"    UPDATE SET {String.Join(", ", updatePairs)}")
                            End If
                            sbMerge.AppendLine("WHEN NOT MATCHED BY TARGET THEN")
                            sbMerge.AppendLine($"    INSERT ({insertCols})")
                            ' MERGE must end with a semicolon, which also separates it from the
                            ' DROP in the same batch.
                            sbMerge.AppendLine($"    VALUES ({insertVals});")

                            ' Drop temp table after merge ----
                            sbMerge.AppendLine($"DROP TABLE {tempTable};")

                            Using cmdMerge As New SqlCommand(sbMerge.ToString(), conn, tx)
                                ' 0 means no time limit for the merge.
                                cmdMerge.CommandTimeout = 0
                                cmdMerge.ExecuteNonQuery()
                            End Using

                            ' Disable IDENTITY_INSERT after merge ----
                            If identityInsertNeeded Then
                                Using cmdIiOff As New SqlCommand($"SET IDENTITY_INSERT {destFull} OFF;", conn, tx)
                                    cmdIiOff.ExecuteNonQuery()
                                End Using
                            End If

                            ' Commit ----
                            tx.Commit()
                            blnSuccess = True

                        Catch ex As Exception
                            Try
                                ' Rollback can throw when the server has already ended the
                                ' transaction. That error is ignored so the result is still
                                ' reported as False.
                                tx.Rollback()
                            Catch
                            End Try
                            blnSuccess = False
                        End Try
                    End Using
                End Using
            Catch ex As Exception

                blnSuccess = False
            End Try
        End If
    End Sub
    ' Return true if unique, false if duplicate found, and place a sample of the
    ' duplicated composite key in dupSample for diagnostics.
    Private Function ValidateUniqueKeys(ByVal dt As DataTable, ByVal keyCols() As String, ByRef dupSample As String) As Boolean
        dupSample = ""
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Return True
        End If
        If keyCols Is Nothing OrElse keyCols.Length = 0 Then
            Return True
        End If

        ' Dictionary to hold composite-key -> first row index seen
        Dim seen As New Dictionary(Of String, Integer)(StringComparer.Ordinal)
        ' Build these strings row by row
        For rowIdx As Integer = 0 To dt.Rows.Count - 1
            ' Key values are joined with | after Convert.ToString, so NULL and an empty string
            ' give the same key. For example, (NULL, 5) and ("", 5) both give "|5".
            Dim r As DataRow = dt.Rows(rowIdx)
            Dim sb As New StringBuilder()
            For i As Integer = 0 To keyCols.Length - 1
                Dim kc As String = keyCols(i)
                If sb.Length > 0 Then sb.Append("|") ' Separator
                If dt.Columns.Contains(kc) Then
                    Dim val As String = If(r.IsNull(kc), String.Empty, Convert.ToString(r(kc)))
                    sb.Append(val)
                Else
                    ' If data table is missing a key column, use a placeholder to show an incomplete key
                    sb.Append("<MISSING:" & kc & ">")
                End If
            Next
            Dim keyStr As String = sb.ToString()
            If seen.ContainsKey(keyStr) Then
                ' Row numbers in the message are 1-based, so a clash between the first and third
                ' rows reads "rows 1 and 3".
                dupSample = "Duplicate key: '" & keyStr & "' (rows " & seen(keyStr).ToString() & " and " & (rowIdx + 1).ToString() & ")"
                Return False
            Else
                seen.Add(keyStr, rowIdx + 1)
            End If
        Next

        Return True
    End Function

    ' Return a list of identity column names for the given schema.table.
    Private Function GetIdentityColumns(ByVal conn As SqlConnection, ByVal schemaName As String, ByVal tableName As String, Optional ByVal tx As SqlTransaction = Nothing) As List(Of String)
        Dim result As New List(Of String)()
        ' Returns an empty list when the table is not found. Names are compared under the database
        ' collation.
        Dim sql As String = "SELECT c.name FROM sys.schemas s JOIN sys.tables t ON s.schema_id = t.schema_id JOIN sys.columns c ON c.object_id = t.object_id WHERE s.name = @schema AND t.name = @table AND c.is_identity = 1;"
        Using cmd As New SqlCommand(sql, conn)
            ' A command on a connection with an open transaction must be enlisted in it, or
            ' ADO.NET refuses to execute it.
            If tx IsNot Nothing Then cmd.Transaction = tx
            cmd.Parameters.AddWithValue("@schema", schemaName)
            cmd.Parameters.AddWithValue("@table", tableName)
            Using rdr As SqlDataReader = cmd.ExecuteReader()
                While rdr.Read()
                    result.Add(Convert.ToString(rdr.GetValue(0)))
                End While
            End Using
        End Using
        Return result
    End Function

    ''' <summary>
    ''' Splits the name on dots and brackets each part, so "dbo.My]T" becomes "[dbo].[My]]T]". A
    ''' part already in brackets with no lone ] inside is kept as is. Null or empty input is
    ''' returned unchanged.
    ''' </summary>
    Private Function QuoteIdentifierSimple(ByVal name As String) As String
        If String.IsNullOrEmpty(name) Then Return name
        Dim parts = name.Split("."c)
        For i As Integer = 0 To parts.Length - 1
            Dim p = parts(i).Trim()
            If p.StartsWith("[") AndAlso p.EndsWith("]") AndAlso Not p.Substring(1, p.Length - 2).Replace("]]", "").Contains("]") Then
                parts(i) = p
            Else
                parts(i) = "[" & p.Replace("]", "]]") & "]"
            End If
        Next
        Return String.Join(".", parts)
    End Function

    ' Basic mapping from CLR-type to a SQLServer type used for temp table creation.
    ' This is intentionally conservative - you may want to change to nullable types that match your destination.
    Private Function GetSqlType(ByVal col As DataColumn) As String
        ' DECIMAL(38,8) holds at most 8 fractional digits, and DATETIME2 keeps the full 100 ns
        ' precision of DateTime. Types not listed, such as Guid or Byte, fall back to
        ' NVARCHAR(MAX).
        Dim t = col.DataType
        If t Is GetType(Integer) OrElse t Is GetType(Int32) Then Return "INT NULL"
        If t Is GetType(Long) OrElse t Is GetType(Int64) Then Return "BIGINT NULL"
        If t Is GetType(Short) OrElse t Is GetType(Int16) Then Return "SMALLINT NULL"
        If t Is GetType(Double) OrElse t Is GetType(Single) Then Return "FLOAT NULL"
        If t Is GetType(Decimal) Then Return "DECIMAL(38,8) NULL"
        If t Is GetType(Boolean) Then Return "BIT NULL"
        If t Is GetType(DateTime) Then Return "DATETIME2 NULL"
        If t Is GetType(Byte()) Then Return "VARBINARY(MAX) NULL"
        ' fallback
        Return "NVARCHAR(MAX) NULL"
    End Function

End Class
End Namespace
