Imports System.Data.OleDb
Imports System.Text

Namespace Torlafen.Net
''' <summary>
''' Provides Access (MDB) upsert capability.
''' - Uses ADO.NET / OleDb to interact with Access
''' - Inserts a staging table, updates existing rows, then inserts new rows
''' - Validates uniqueness of key columns before performing DB work
''' - Rollback on error to keep operations atomic
''' </summary>
Public Class AccessUpserter

    ''' <summary>
    ''' The connection string of the target MS Access database.
    ''' </summary>
    Public Property connectionString As String

    ''' <summary>
    ''' The name of the table to insert or update the data into
    ''' </summary>
    Public Property table As String

    ''' <summary>
    ''' The schema or owner of the table if any
    ''' </summary>
    Public Property schema As String


    ''' <summary>
    ''' Core upsert implementation for Access using ADO.NET (OleDbCommand).
    ''' </summary>
    Public Sub Upsert(dt As DataTable,
                      keyCols As String(),
                      updateCols As String(),
                      ByRef blnSuccess As Boolean)

        Dim i As Integer

        ' This is set first so that every early exit reports failure.
        blnSuccess = False

        ' Basic validations -------------------------------------------------
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then Exit Sub
        If String.IsNullOrWhiteSpace(connectionString) OrElse String.IsNullOrWhiteSpace(table) Then Exit Sub
        If keyCols Is Nothing OrElse keyCols.Length = 0 Then Exit Sub

        ' Validate unique key column combination to avoid cartesian inserts/updates
        Dim dupSample As String = ""
        ' Duplicate keys would let one target row match several temp rows, and the insert step
        ' would add every duplicate, so the whole call is refused before any database work.
        If Not ValidateUniqueKeys(dt, keyCols, dupSample) Then
            Exit Sub
        End If

        ' Build a unique temp table name to minimize collisions
        Dim tmpTableName As String = "tmp_up_" & Guid.NewGuid().ToString("N")

        Dim quotedTarget As String = QuoteIdentifierSimple(table)
        Dim quotedTemp As String = QuoteIdentifierSimple(tmpTableName)

        Try
            Using conn As New OleDbConnection(connectionString)
                conn.Open()

                Using tx As OleDbTransaction = conn.BeginTransaction()
                    Try
                        ' Create temp table in Access.
                        Dim createSql As New StringBuilder()
                        createSql.Append("CREATE TABLE " & quotedTemp & " (")

                        ' The temp columns follow the DataTable column order, which the positional
                        ' insert parameters rely on.
                        For i = 0 To dt.Columns.Count - 1
                            Dim col = dt.Columns(i)
                            createSql.Append(QuoteIdentifierSimple(col.ColumnName) & " " & GetAccessSqlType(col))
                            If i < dt.Columns.Count - 1 Then
                                createSql.Append(", ")
                            End If
                        Next
                        createSql.Append(");")

                        Using cmdCreate As New OleDbCommand(createSql.ToString(), conn, tx)
                            cmdCreate.ExecuteNonQuery()
                        End Using

                        ' Prepare an INSERT SQL statement for the temp table with no value and parameters
                        ' placeholders (we will add parameters matching to each row/column)
                        Dim colNames As String() = dt.Columns.Cast(Of DataColumn)().[Select](Function(c) "[" & c.ColumnName & "]").ToArray()

                        Dim paramPlaceholders As String = String.Join(", ", Enumerable.Range(0, dt.Columns.Count).[Select](Function(x) "?"))

                        Dim insertSql As String = $"INSERT INTO {quotedTemp} ({String.Join(", ", colNames)}) VALUES ({paramPlaceholders})"

                        ' Now Insert all rows into the temp table using parameterized commands
                        Using cmdIns As New OleDbCommand(insertSql, conn, tx)
                            ' Add parameters in column order
                            For Each col As DataColumn In dt.Columns
                                ' OleDb binds "?" placeholders by position, not by name, so one
                                ' parameter is added per column in the same order as the column
                                ' list.
                                cmdIns.Parameters.Add(CreateTempParameter(col))
                            Next

                            ' Prepare the command once for efficiency
                            cmdIns.Prepare()

                            ' Each row is one execution inside the same transaction, so a failure
                            ' on any row rolls back all rows.
                            For Each row As DataRow In dt.Rows
                                For p As Integer = 0 To dt.Columns.Count - 1
                                    ' A null cell is sent as DBNull so the temp column stores
                                    ' NULL.
                                    Dim val As Object = If(row.IsNull(p), DBNull.Value, row(p))
                                    cmdIns.Parameters(p).Value = val
                                Next
                                cmdIns.ExecuteNonQuery()
                            Next
                        End Using

                        ' Perform UPDATE on target table by joining temp table
                        Dim updateCandidates As New List(Of String)()
                        If updateCols IsNot Nothing AndAlso updateCols.Length > 0 Then
                            updateCandidates.AddRange(updateCols)
                        Else
                            ' default: columns present in the data table except key columns
                            For Each col As DataColumn In dt.Columns
                                ' By default every non-key column is updated. The match against
                                ' keyCols is exact and case-sensitive.
                                If Array.IndexOf(keyCols, col.ColumnName) < 0 Then updateCandidates.Add(col.ColumnName)
                            Next
                        End If

                        ' When every column is a key there is nothing to set, and matched rows are
                        ' left unchanged.
                        If updateCandidates.Count > 0 Then
                            ' Build UPDATE statement for Access using JOIN
                            Dim setClauses = updateCandidates.[Select](Function(c) $"{quotedTarget}.[{c}] = {quotedTemp}.[{c}]")
                            Dim onClauses = keyCols.[Select](Function(k) $"{quotedTarget}.[{k}] = {quotedTemp}.[{k}]")

                            ' Access accepts a joined UPDATE in this form. Because keys were
                            ' checked unique, each target row joins to at most one temp row and
                            ' gets a single set of values.
                            Dim updateSql As String = $"UPDATE {quotedTarget} INNER JOIN {quotedTemp} ON ({String.Join(" AND ", onClauses)}) SET {String.Join(", ", setClauses)};"

                            Using cmdUpd As New OleDbCommand(updateSql, conn, tx)
                                cmdUpd.ExecuteNonQuery()
                            End Using
                        End If

                        ' Insert new rows using a left join where target key is NULL
                        Dim allColNames As String() = dt.Columns.Cast(Of DataColumn)().[Select](Function(c) c.ColumnName).
                                                            Where(Function(n) True).ToArray()

                        Dim columnsList As String() = allColNames.[Select](Function(c) $"[{c}]").ToArray()

                        Dim selectList = columnsList.[Select](Function(c) quotedTemp & "." & c)
                        Dim onClauses2 = keyCols.[Select](Function(k) $"{quotedTarget}.[{k}] = {quotedTemp}.[{k}]")

                        ' A temp row with no matching target row yields NULL in every target
                        ' column after the LEFT JOIN, so testing the first key column alone picks
                        ' out the rows to insert.
                        Dim insertSql2 As String =
                            $"INSERT INTO {quotedTarget} ({String.Join(", ", columnsList)}) " &
                            $"SELECT {String.Join(", ", selectList)} " &
                            $"FROM {quotedTemp} LEFT JOIN {quotedTarget} ON ({String.Join(" AND ", onClauses2)}) " &
                            $"WHERE {quotedTarget}.[{keyCols(0)}] IS NULL;"

                        Using cmdIns As New OleDbCommand(insertSql2, conn, tx)
                            cmdIns.ExecuteNonQuery()
                        End Using


                        ' Drop temporary table in the same transaction
                        Using cmdDropTmp As New OleDbCommand($"DROP TABLE {quotedTemp};", conn, tx)
                            cmdDropTmp.ExecuteNonQuery()
                        End Using

                        ' All good commit the change
                        tx.Commit()
                        ' Success is reported only after the commit returns.
                        blnSuccess = True
                        blnSuccess = True

                    Catch ex As Exception
                        ' try best-effort rollback
                        Try
                            tx.Rollback()
                        Catch
                        End Try

                        ' The exception is swallowed, so the caller learns of the failure only
                        ' through blnSuccess.
                        blnSuccess = False
                    End Try
                End Using
            End Using

        Catch ex As Exception
            ' Errors from opening the connection or beginning the transaction also end up here as
            ' a plain false.
            blnSuccess = False
        End Try
    End Sub

    ''' <summary>
    ''' Quote a simple one-part or two-part identifier using square brackets (Access style).
    ''' Handles multiple '.'-separated segments but does not try to parse schema deeply.
    ''' </summary>
    Private Function QuoteIdentifierSimple(name As String) As String
        If String.IsNullOrEmpty(name) Then Throw New ArgumentNullException(NameOf(name))

        ' Escape closing brackets in segments that are not already bracketed.
        Dim parts = name.Split("."c)
        For i = 0 To parts.Length - 1
            Dim p = parts(i).Trim()
            ' A segment already in brackets is kept as it is. Otherwise "]" is doubled, so
            ' "dbo.My]Tab" becomes "[dbo].[My]]Tab]".
            If p.StartsWith("[") AndAlso p.EndsWith("]") Then
                parts(i) = p
            Else
                parts(i) = "[" & p.Replace("]", "]]") & "]"
            End If
        Next

        Return String.Join(".", parts)
    End Function

    ''' <summary>
    ''' Map a .NET DataColumn to a conservative Access SQL type used when creating the temp table.
    ''' This is best-effort heuristics: length and types derived from the DataTable schema.
    ''' </summary>
    Private Function GetAccessSqlType(col As DataColumn) As String
        Dim t = col.DataType

        If t Is GetType(String) Then
            Dim length = If(col.MaxLength > 0, col.MaxLength, 255)
            ' A MaxLength above 255 maps to MEMO, and anything else maps to TEXT(255). For
            ' example, 300 gives MEMO, while the unset default of -1 falls back to 255 and gives
            ' TEXT(255).
            Return If(length > 255, "MEMO", "TEXT(255)")
        End If

        If t Is GetType(Int16) OrElse t Is GetType(Int32) Then Return "LONG"
        If t Is GetType(Int64) Then Return "LONG" ' Access has no 64-bit integer type, LONG is 32-bit. Not an ideal solution.
        If t Is GetType(Double) OrElse t Is GetType(Decimal) OrElse t Is GetType(Single) Then Return "DOUBLE"
        If t Is GetType(Date) OrElse t Is GetType(DateTime) Then Return "DATETIME"
        If t Is GetType(Boolean) Then Return "YESNO"

        ' Fallback - treat as TEXT
        Return "TEXT(255)"

    End Function

    ''' <summary>
    ''' Build a typed insert parameter matching the temp column type chosen by GetAccessSqlType.
    ''' </summary>
    Private Function CreateTempParameter(col As DataColumn) As OleDbParameter
        Dim t = col.DataType

        If t Is GetType(String) Then
            If col.MaxLength > 255 Then Return New OleDbParameter With {.OleDbType = OleDbType.LongVarWChar, .Size = col.MaxLength}
            Return New OleDbParameter With {.OleDbType = OleDbType.VarWChar, .Size = 255}
        End If

        If t Is GetType(Int16) OrElse t Is GetType(Int32) OrElse t Is GetType(Int64) Then Return New OleDbParameter With {.OleDbType = OleDbType.Integer}
        If t Is GetType(Double) OrElse t Is GetType(Decimal) OrElse t Is GetType(Single) Then Return New OleDbParameter With {.OleDbType = OleDbType.Double}
        If t Is GetType(Date) Then Return New OleDbParameter With {.OleDbType = OleDbType.Date}
        If t Is GetType(Boolean) Then Return New OleDbParameter With {.OleDbType = OleDbType.Boolean}

        Return New OleDbParameter With {.OleDbType = OleDbType.VarWChar, .Size = 255}
    End Function

    ''' <summary>
    ''' Validate uniqueness of key columns combined, to avoid cartesian joins during UPDATE.
    ''' Returns False and sets dupSample if duplicates are found.
    ''' </summary>
    Private Function ValidateUniqueKeys(dt As DataTable, keyCols As String(), ByRef dupSample As String) As Boolean
        dupSample = ""
        Dim keyMap As New Dictionary(Of String, Integer)(StringComparer.Ordinal)

        For i = 0 To dt.Rows.Count - 1
            Dim row = dt.Rows(i)
            Dim sb As New StringBuilder()
            For Each k In keyCols
                ' Key parts are joined with "|". For example, ("A", 1) becomes "A|1".
                If sb.Length > 0 Then sb.Append("|")
                If dt.Columns.Contains(k) Then
                    ' A null key value and an empty string produce the same text, so they count as
                    ' the same key.
                    Dim val = If(row.IsNull(k), String.Empty, Convert.ToString(row(k)))
                    sb.Append(val)
                Else
                    ' A key column absent from the table adds the same marker to every row, so
                    ' uniqueness then rests on the other key columns.
                    sb.Append("<MISSING:" & k & ">")
                End If
            Next
            Dim key = sb.ToString()
            If keyMap.ContainsKey(key) Then
                dupSample = $"Duplicate key: {key}"
                Return False
            Else
                keyMap.Add(key, i)
            End If
        Next
        Return True
    End Function

End Class
End Namespace
