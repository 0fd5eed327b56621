Imports Oracle.ManagedDataAccess.Client
Namespace Torlafen.Net
Module OraHelper

    ''' <summary>
    ''' Prints the owner-qualified name and row count of one table, or a not-found message.
    ''' </summary>
    Sub QTN()
        Dim connString As String = "User Id=user_tis;Password=<password>;Data Source=192.168.50.203:1521/orc1;"
        Dim tableName As String = "TD31_2020"

        Dim qualified As String = GetQualifiedTableName(connString, tableName)
        If qualified IsNot Nothing Then
            Console.WriteLine("✅ Tabulka nalezena: " & qualified)
            ' Příklad použití v dotazu:
            Using conn As New OracleConnection(connString)
                conn.Open()
                Dim cmd As New OracleCommand($"SELECT COUNT(*) FROM {qualified}", conn)
                ' Convert.ToInt32 throws OverflowException when the count exceeds 2,147,483,647
                ' rows.
                Dim count As Integer = Convert.ToInt32(cmd.ExecuteScalar())
                Console.WriteLine("Počet řádků: " & count)
            End Using
        Else
            Console.WriteLine("❌ Tabulka nebyla nalezena.")
        End If
    End Sub

    Sub PrimaryKey()
        Dim connString As String = "User Id=user_tis;Password=<password>;Data Source=192.168.50.203:1521/orc1;"
        ' The owner is passed, so only that schema's key columns are read.
        Dim pkColumns = GetPrimaryKeyColumns(connString, "TD31_2020", "user_tis")

        If pkColumns.Count > 0 Then
            Console.WriteLine("✅ Primární klíč tabulky EMP: " & String.Join(", ", pkColumns))
        Else
            Console.WriteLine("❌ Tabulka EMP nemá primární klíč nebo není viditelná.")
        End If
    End Sub

    ''' <summary>
    ''' Vrací plně kvalifikované jméno tabulky ve formátu OWNER.TABLE_NAME
    ''' </summary>
    ''' <param name="connectionString">Připojovací řetězec k Oracle databázi</param>
    ''' <param name="tableName">Název tabulky bez vlastníka</param>
    ''' <returns>Plně kvalifikované jméno, např. "user_tis.TD31_2020", nebo Nothing pokud tabulka neexistuje</returns>
    Function GetQualifiedTableName(connectionString As String, tableName As String) As String
        Using conn As New OracleConnection(connectionString)
            conn.Open()

            ' all_tables lists only tables the connected user can access, so Nothing also means
            ' not visible. Only the first row is read, and without ORDER BY the chosen owner is
            ' not fixed when several schemas hold this name.
            Dim sql As String = "
                SELECT owner, table_name 
                FROM all_tables 
                WHERE table_name = :tbl"

            Using cmd As New OracleCommand(sql, conn)
                ' Unquoted names are stored uppercase in the data dictionary and = compares
                ' exactly, so "td31_2020" finds TD31_2020.
                cmd.Parameters.Add(":tbl", tableName.ToUpper()) ' Oracle je case-insensitive, ale uppercase je bezpečné

                Using reader As OracleDataReader = cmd.ExecuteReader()
                    If reader.Read() Then
                        Dim owner As String = reader.GetString(0)
                        Dim tab As String = reader.GetString(1)
                        Return $"{owner}.{tab}"
                    End If
                End Using
            End Using
        End Using

        Return Nothing ' tabulka nebyla nalezena
    End Function

    ''' <summary>
    ''' Vrací seznam sloupců, které tvoří primární klíč zadané tabulky
    ''' </summary>
    ''' <param name="connectionString">Připojovací řetězec k Oracle databázi</param>
    ''' <param name="tableName">Název tabulky bez vlastníka</param>
    ''' <param name="owner">Volitelně název vlastníka (user/schema), např. "user_tis"</param>
    ''' <returns>List(Of String) se jmény sloupců, které tvoří PK (prázdný pokud nemá PK nebo není viditelná)</returns>
    Function GetPrimaryKeyColumns(connectionString As String, tableName As String, Optional owner As String = Nothing) As List(Of String)
        Dim pkColumns As New List(Of String)

        Using conn As New OracleConnection(connectionString)
            conn.Open()

            ' Constraint names are unique only within one owner, hence the join on both owner and
            ' name.
            Dim sql As String = "
                SELECT acc.column_name
                FROM all_constraints ac
                JOIN all_cons_columns acc 
                    ON ac.constraint_name = acc.constraint_name 
                    AND ac.owner = acc.owner
                WHERE ac.constraint_type = 'P'
                    AND ac.table_name = :tbl"

            ' Without an owner, key columns of every visible table with this name come back in one
            ' list.
            If Not String.IsNullOrEmpty(owner) Then
                sql &= " AND ac.owner = :own"
            End If

            ' Composite key columns come in key order, e.g. a key on (A, B) yields A, then B.
            sql &= " ORDER BY acc.position"

            Using cmd As New OracleCommand(sql, conn)
                ' Parameters bind by position by default, so :tbl must be added before :own to
                ' match their order in the SQL.
                cmd.Parameters.Add(":tbl", tableName.ToUpper())
                If Not String.IsNullOrEmpty(owner) Then
                    cmd.Parameters.Add(":own", owner.ToUpper())
                End If

                Using reader As OracleDataReader = cmd.ExecuteReader()
                    While reader.Read()
                        pkColumns.Add(reader.GetString(0))
                    End While
                End Using
            End Using
        End Using

        ' The list is empty when the table has no primary key or is not accessible.
        Return pkColumns
    End Function
End Module
End Namespace
