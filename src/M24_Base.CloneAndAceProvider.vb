' Copies Access databases through the ACE OLEDB 16.0 provider, and checks for and installs that
' provider. CloneDatabase rebuilds a fresh target file in four passes over one source connection
' and one destination connection: tables with their data, then primary keys, then indexes read
' from the source's system tables, then foreign keys. Each later pass depends on the tables
' created in the first pass. CleanAccessFile instead pushes each user table into a new file with
' SELECT INTO from the source connection. AceProviderCheck relies on AceProviderAvailable, which
' simply tries to open a connection, and offers to run the bundled installer. The last two
' routines map table keys to temp-table names and copy a temp file over a database file.
Imports System.IO

Namespace Torlafen.Net
Partial Module M24_Base

    ''' <summary>
    ''' Reports its outcome through blnSuccess and ErrMess. A primary-key failure records the
    ''' message and carries on, while a foreign-key failure ends the sub at once. Exceptions raised
    ''' while opening the connections or copying tables are not caught here and reach the caller.
    ''' </summary>
    Public Sub CloneDatabase(ByVal srcPath As String, ByVal dstPath As String, ByRef blnSuccess As Boolean, Optional ByRef ErrMess As String = "")

        blnSuccess = True
        ErrMess = ""

        ' The target must start from a new empty file, because CREATE TABLE fails for a table name
        ' that already exists.
        If IO.File.Exists(dstPath) Then IO.File.Delete(dstPath)
        CreateEmptyAccess(dstPath)

        ' lngItem holds the last filled slot, starting at -1. The first MSys name therefore raises
        ' it to 0 and lands in slot 0 without growing the array.
        Dim strTabsToPreprocess(0) As String
        Dim lngItem As Integer = -1
        ' Pass 3 runs only when the schema listing showed both MSysIndexes and MSysColumns.
        Dim blnHasIndexes As Boolean
        Dim blnHasColumns As Boolean

        Dim srcConnString As String =
        "Provider=Microsoft.ACE.OLEDB.16.0;Data Source=" & srcPath & ";"

        Dim dstConnString As String =
        "Provider=Microsoft.ACE.OLEDB.16.0;Data Source=" & dstPath & ";"

        Using srcConn As New OleDb.OleDbConnection(srcConnString)
            Using dstConn As New OleDb.OleDbConnection(dstConnString)
                srcConn.Open()
                dstConn.Open()

                '-----------------------------------------------------------------------
                '1: Nejprve vytvoříme struktuře tabulek v cílové databázi
                '-----------------------------------------------------------------------

                'Procházíme tabulky v aktuální databázi (mimo systémové)

                Dim tables As DataTable = srcConn.GetSchema("Tables")
                For Each row As DataRow In tables.Rows
                    ' SYSTEM TABLE rows are accepted so that MSys names reach the Else branch,
                    ' where they are recorded instead of copied.
                    If row("TABLE_TYPE").ToString = "TABLE" OrElse row("TABLE_TYPE").ToString = "SYSTEM TABLE" Then
                        Dim tableName As String = row("TABLE_NAME").ToString
                        If Not tableName.StartsWith("MSys") Then
                            'Clone the table
                            Console.WriteLine(String.Format("Kopíruji tabulku {0}...", tableName))

                            ' The restriction array is catalog, schema, table, so only this
                            ' table's columns are returned.
                            Dim columns As DataTable = srcConn.GetSchema("Columns", {Nothing, Nothing, tableName})

                            Dim columnDefs As New List(Of String)
                            For Each colrow As DataRow In columns.Rows
                                Dim colName As String = colrow("COLUMN_NAME").ToString
                                ' Only the name and a mapped type are carried over; size,
                                ' nullability and defaults are not, so a text column of any length
                                ' becomes TEXT(255).
                                Dim colType As String = OleDbTypeName(CInt(colrow("DATA_TYPE")))
                                columnDefs.Add($"[{colName}] {colType}")
                            Next

                            'V access jednu tabulku na straně zdroje zkopírujeme na stranu cíl
                            Dim createSql As String = $"CREATE TABLE [{tableName}] ({String.Join(", ", columnDefs)})"
                            Using cmd As New OleDb.OleDbCommand(createSql, dstConn)
                                cmd.ExecuteNonQuery()
                            End Using
                            ' The destination connection pulls the rows straight from the source
                            ' file through the IN clause. Apostrophes in the path are doubled to
                            ' keep the literal valid, e.g. C:\O'Neil\a.accdb becomes
                            ' C:\O''Neil\a.accdb.
                            Dim insertSql As String = $"INSERT INTO [{tableName}] SELECT * FROM [{tableName}] IN '{srcPath.Replace("'", "''")}'"
                            Using cmd As New OleDb.OleDbCommand(insertSql, dstConn)
                                cmd.ExecuteNonQuery()
                            End Using
                        Else
                            lngItem = lngItem + 1
                            ReDim Preserve strTabsToPreprocess(lngItem)
                            strTabsToPreprocess(lngItem) = tableName
                            If tableName = "MSysIndexes" Then blnHasIndexes = True
                            If tableName = "MSysColumns" Then blnHasColumns = True
                        End If
                    End If
                Next
                '-----------------------------------------------------------------------
                '2: Úplně první je nutno získat tabulku primárních klíčů
                '-----------------------------------------------------------------------
                'Z aktuální databáze načteme schéma indexů a primární klíče přepíšeme do nově 
                'vzniklé cílové databáze.

                Dim indexes As DataTable = srcConn.GetSchema("Indexes")

                ' Keeps only primary-key rows and groups them by table, so a composite key yields
                ' one constraint listing all its columns.
                Dim grouped = indexes.AsEnumerable().
                Where(Function(r) r.Field(Of Boolean)("PRIMARY_KEY")).
                GroupBy(Function(r) r.Field(Of String)("TABLE_NAME"))

                For Each grp As IGrouping(Of String, DataRow) In grouped
                    Dim tableName As String = grp.Key
                    Dim colList As String = String.Join(", ",
                            grp.Select(Function(r) $"[{r("COLUMN_NAME")}]"))
                    ' The constraint name is derived from the table, e.g. table Orders gets
                    ' PK_Orders.
                    Dim pkName As String = "PK_" & tableName
                    Dim sql As String =
                            $"ALTER TABLE [{tableName}] ADD CONSTRAINT [{pkName}] PRIMARY KEY ({colList})"
                    ' An error with this HResult is skipped silently. Any other error keeps the
                    ' latest message, clears blnSuccess, and lets the loop continue with the next
                    ' table.
                    Try
                        Using cmd As New OleDb.OleDbCommand(sql, dstConn)
                            cmd.ExecuteNonQuery()
                        End Using
                    Catch ex As Exception When ex.HResult = -2147467259
                        'Ignorovat: PK už existuje (případně jiný stejný název)
                    Catch ex2 As Exception
                        ErrMess = ex2.Message
                        blnSuccess = False
                    End Try
                Next

                '-----------------------------------------------------------------------
                '3: Indexy
                '-----------------------------------------------------------------------
                If blnHasIndexes AndAlso blnHasColumns Then

                    ' Prints the column names of MSysIndexes to the console; the reader is closed
                    ' before the main query runs.
                    Using cmd As New OleDb.OleDbCommand("SELECT TOP 1 * FROM MSysIndexes", srcConn)
                        Using reader = cmd.ExecuteReader()
                            For i As Integer = 0 To reader.FieldCount - 1
                                Console.WriteLine($"{i}: {reader.GetName(i)}")
                            Next
                        End Using
                    End Using

                    ' Each row is one index column, with the table name taken from MSysObjects.
                    ' The bit tests on Attributes are labelled as unique, primary and ignore-nulls
                    ' flags, but only IsUnique is read below.
                    Dim sql =
                            "SELECT " &
                            "i.Name AS IndexName, " &
                            "t.Name AS TableName, " &
                            "c.Name AS ColumnName, " &
                            "(i.Attributes AND 2) <> 0 AS IsUnique, " &
                            "(i.Attributes AND 1) <> 0 AS IsPrimary, " &
                            "(i.Attributes AND 32) <> 0 AS IgnoreNulls, " &
                            "c.OrdinalPosition, " &
                            "c.Flags " &
                            "FROM ((MSysIndexes AS i " &
                            "INNER JOIN MSysObjects AS t ON i.ObjectId = t.Id) " &
                            "INNER JOIN MSysColumns AS c ON i.Id = c.IndexId) " &
                            "WHERE t.Type = 1 AND LEFT(t.Name,4) <> 'MSys' " &
                            "ORDER BY t.Name, i.Name, c.OrdinalPosition; "

                    Using cmd As New OleDb.OleDbCommand(sql, srcConn)
                        Using reader As OleDb.OleDbDataReader = cmd.ExecuteReader()
                            Dim currentIndex As String = Nothing
                            Dim currentTable As String = Nothing
                            Dim currentUnique As Boolean = False
                            Dim columns As New List(Of String)

                            ' Rows come ordered by table, index and column position, and a new
                            ' index starts when the table or the name changes. The ORDER BY must
                            ' stay in step with this grouping.
                            While reader.Read()
                                Dim idxName As String = reader("IndexName").ToString()
                                ' On the first row currentIndex is Nothing, so nothing is flushed.
                                ' For the rows (T1,IX1,A), (T1,IX1,B), (T1,IX2,C), the third row
                                ' flushes IX1 on T1 with [A], [B].
                                If (idxName <> currentIndex OrElse reader("TableName").ToString() <> currentTable) AndAlso currentIndex IsNot Nothing Then
                                    ' Index hotový, vytvoříme
                                    CreateIndex(dstConn, currentTable, currentIndex, columns, currentUnique)
                                    columns.Clear()
                                End If
                                currentIndex = idxName
                                currentTable = reader("TableName").ToString()
                                ' Uniqueness is taken from the latest row, which assumes every row
                                ' of one index carries the same flag.
                                currentUnique = CBool(reader("IsUnique"))
                                columns.Add("[" & reader("ColumnName").ToString() & "]")
                            End While
                            ' Poslední index
                            If currentIndex IsNot Nothing AndAlso columns.Count > 0 Then
                                ' The last group never meets a change of name, so it has to be
                                ' flushed after the loop.
                                CreateIndex(dstConn, currentTable, currentIndex, columns, currentUnique)
                            End If
                        End Using
                    End Using
                End If

                '-----------------------------------------------------------------------
                '4: Nakonec přepíšema do nově vzniklé cílové databáze relace mezi tabulkami
                '-----------------------------------------------------------------------
                'Nejprve na straně zdroje vyhledáme všechny uživatelské vztahy jimiž jsou tabulky
                'mezi sebou svázány a potom jednoduchým výčtem na cíli SQL skriptem "ALTER TABLE"
                'je přepíšeme do aktuální cílové databáze.

                Dim fks As DataTable = Nothing
                ' If the provider lacks this schema, the message is kept but success is left
                ' alone; fks stays Nothing and pass 4 is skipped.
                Try
                    fks = srcConn.GetSchema("ForeignKeys")
                Catch exNS As Exception When exNS.HResult = -2147024809 'Not supported by the current OLEDB provider.
                    ErrMess = exNS.Message
                Catch ex As Exception
                    ErrMess = ex.Message
                    blnSuccess = False
                End Try

                If Not fks Is Nothing Then
                    ' Schema rows are grouped by relation name, so each relation yields one
                    ' constraint over all its columns.
                    For Each fkGrp In fks.AsEnumerable().GroupBy(Function(r) r("FK_NAME").ToString())
                        ' The first row supplies the table names, which all rows of one relation
                        ' share.
                        Dim fkRow As DataRow = fkGrp.First()
                        Dim fkName As String = fkGrp.Key
                        Dim tableName As String = fkRow("FK_TABLE_NAME").ToString()
                        ' The "], [" separator, together with the outer brackets in the SQL, turns
                        ' columns A and B into [A], [B].
                        Dim columnName As String = String.Join("], [", fkGrp.Select(Function(r) r("FK_COLUMN_NAME").ToString()))
                        Dim refTable As String = fkRow("PK_TABLE_NAME").ToString()
                        Dim refColumn As String = String.Join("], [", fkGrp.Select(Function(r) r("PK_COLUMN_NAME").ToString()))

                        Dim sql As String = $"ALTER TABLE [{tableName}] ADD CONSTRAINT [{fkName}] " &
                                                $"FOREIGN KEY ([{columnName}]) REFERENCES [{refTable}] ([{refColumn}])"

                        ' The first failed constraint leaves the sub. The Using blocks still
                        ' dispose the connections, but the KillProcess calls and the final success
                        ' text are skipped.
                        Try
                            Using cmd As New OleDb.OleDbCommand(sql, dstConn)
                                cmd.ExecuteNonQuery()
                            End Using
                        Catch ex As Exception
                            ErrMess = ex.Message
                            blnSuccess = False
                            Exit Sub
                        End Try
                    Next
                End If

                ' Errors while closing are ignored, and Finally makes sure KillProcess runs for
                ' each path even if closing throws.
                Try
                    Try
                        srcConn.Close()
                        srcConn.Dispose()
                    Catch ex As Exception
                    End Try
                Finally
                    KillProcess(srcPath)
                End Try

                Try
                    Try
                        dstConn.Close()
                        dstConn.Dispose()
                    Catch ex As Exception
                    End Try
                Finally
                    KillProcess(dstPath)
                End Try

            End Using
        End Using

        ' This text replaces whatever ErrMess held only while blnSuccess is still True.
        If blnSuccess Then ErrMess = "Databáze naklonována."

    End Sub
    ''' <summary>
    ''' Flushes one grouped index. colList already holds bracketed names, e.g. unique IX on T with
    ''' [A], [B] gives CREATE UNIQUE INDEX [IX] ON [T] ([A], [B]). Failures are only written to the
    ''' console and do not touch the caller's success flag.
    ''' </summary>
    Private Sub CreateIndex(ByVal conn As OleDb.OleDbConnection, ByVal tableName As String, ByVal idxName As String, ByVal colList As List(Of String), ByVal isUnique As Boolean)

        Dim sql As String
        If isUnique Then
            sql = $"CREATE UNIQUE INDEX [{idxName}] ON [{tableName}] ({String.Join(", ", colList)})"
        Else
            sql = $"CREATE INDEX [{idxName}] ON [{tableName}] ({String.Join(", ", colList)})"
        End If

        Try
            Using cmd As New OleDb.OleDbCommand(sql, conn)
                cmd.ExecuteNonQuery()
            End Using
        Catch ex As Exception
            Console.WriteLine($"Index {idxName} na {tableName} nešel vytvořit: {ex.Message}")
        End Try
    End Sub
    ''' <summary>
    ''' Maps a DATA_TYPE value from the Columns schema to an Access DDL type, e.g. 3 gives INTEGER
    ''' and 203 gives MEMO. Any code not listed falls back to TEXT(255).
    ''' </summary>
    Private Function OleDbTypeName(oleDbType As Integer) As String
        Select Case oleDbType
            Case 2 : Return "SMALLINT"
            Case 3 : Return "INTEGER"
            Case 20 : Return "BIGINT"
            Case 131 : Return "DECIMAL(28,8)"
            Case 5 : Return "DOUBLE"
            Case 6 : Return "CURRENCY"
            Case 4 : Return "SINGLE"
            Case 11 : Return "YESNO"
            Case 7, 133, 134, 135 : Return "DATETIME"
            Case 130, 202 : Return "TEXT(255)"
            Case 201, 203 : Return "MEMO"
            Case 128, 204 : Return "BINARY"
            Case 205 : Return "OLEOBJECT"
            Case 72 : Return "GUID"
            Case Else : Return "TEXT(255)"
        End Select
    End Function

    ''' <summary>
    ''' newPath is ByRef, so when the caller passes an empty path it gets back the generated one.
    ''' blnSuccess stays False unless every user table is copied.
    ''' </summary>
    Public Sub CleanAccessFile(ByVal oldPath As String, ByRef newPath As String, ByRef blnSuccess As Boolean)

        ' Výsledek operace
        blnSuccess = False

        If newPath = "" Then
            ' Vytvoříme novou cestu ke starému výchozí souboru
            Dim dir As String = Path.GetDirectoryName(oldPath)
            Dim baseName As String = Path.GetFileNameWithoutExtension(oldPath)
            Dim extension As String = Path.GetExtension(oldPath)
            ' GetRandomFileName already contains a dot, so C:\d\a.accdb yields something like
            ' C:\d\x1y2z3w4.q5r.accdb.
            Dim unique As String = Path.GetRandomFileName()
            ' Bezpečně spojit složku + nový název + původní přípona
            newPath = Path.Combine(dir, unique) & extension
        End If
        ' The target file must exist before the IN clause below can write into it.
        CreateEmptyAccess(newPath)

        Dim strProvider As String = "Microsoft.ACE.OLEDB.16.0"
        Dim fullSourceString As String = "Provider=" & strProvider & ";Data Source=" + oldPath + ";"
        Dim intTotalTables As Integer = 0
        Dim intTransferTables As Integer = 0

        ' Vytvoříme spojení s datovým zdrojem
        Using srcConn As New OleDb.OleDbConnection(fullSourceString)
            srcConn.Open()

            Dim fullNewSourceString As String = "Provider=" & strProvider & ";Data Source=" + newPath + ";"

            Using destConn As New OleDb.OleDbConnection(fullNewSourceString)
                destConn.Open()

                'Procházíme tabulky v aktuální databázi (mimo systémové)
                Dim tables As DataTable = srcConn.GetSchema("Tables")
                For Each row As DataRow In tables.Rows
                    Dim tableName As String = row("TABLE_NAME").ToString()
                    Dim tableType As String = row("TABLE_TYPE").ToString()

                    ' Only plain user tables are counted; other table types are ignored.
                    If tableType = "TABLE" AndAlso Not tableName.StartsWith("MSys") Then
                        intTotalTables += 1

                        'V access jednu tabulku na straně zdroje zkopírujeme na stranu cíl
                        Dim createSql As String = $"Select * INTO [{tableName}] In '' [MS Access;DATABASE={newPath}] FROM [{tableName}]"

                        ' A failing table is skipped without a message, but it leaves
                        ' intTransferTables short of intTotalTables.
                        Try
                            Using cmd As New OleDb.OleDbCommand(createSql, srcConn)
                                cmd.ExecuteNonQuery()
                            End Using
                            intTransferTables += 1
                        Catch ex As Exception
                            ' Tabulka už existuje v cílové databázi
                        End Try
                    End If
                Next

                destConn.Close()
                destConn.Dispose()
            End Using

            srcConn.Close()
            srcConn.Dispose()
        End Using

        ' Success needs at least one user table and all of them copied. For example, 5 counted and
        ' 4 copied gives False, and 0 tables also gives False.
        blnSuccess = intTotalTables > 0 AndAlso intTotalTables = intTransferTables

    End Sub

    ''' <summary>
    ''' When the provider is missing, asks the user, then looks for AccessDatabaseEngine.exe in the
    ''' application folder, runs it with /passive /norestart and waits for it to finish.
    ''' </summary>
    Public Sub AceProviderCheck()
        Dim strMessage As String = ""
        Dim blnInstalOk As Boolean = AceProviderAvailable()
        If blnInstalOk Then
            strMessage = "Provider ACE OLEDB 16.0 detected."
        Else
            ErrBeep()
            strMessage = "Urgently needed provider ""ACE OLEDB 16.0"" is missing." + vbCrLf + vbCrLf + "Install it ?" + vbCrLf + vbCrLf
            strMessage += "Important note:" + vbCrLf + "You must run Recon with full administrator rights!"
            ' --- Question
            If MsgBox(strMessage, MsgBoxStyle.YesNo + MsgBoxStyle.Question) <> MsgBoxResult.Yes Then Exit Sub
            ' Sestavíme výchozí cestu 
            Dim strIntallationFile As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "AccessDatabaseEngine.exe")
            ' Kontrola existence installeru
            If Not File.Exists(strIntallationFile) Then
                ErrBeep()
                strMessage = "Installation file """ & strIntallationFile & """ not found."
                MsgBox(strMessage, MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly)
                Exit Sub
            End If
            ' --- Install process
            Dim proc As New Process()
            Try
                proc.StartInfo.FileName = strIntallationFile
                proc.StartInfo.Arguments = "/passive /norestart"
                ' The installer is started directly without a runas verb, so it runs with the
                ' rights of this process; hence the prompt's note about administrator rights.
                proc.StartInfo.UseShellExecute = False
                proc.Start()
                ' Blocks the calling thread until the installer exits. A nonzero exit code is
                ' reported as a failure, except 3010: installed, restart needed (/norestart).
                proc.WaitForExit()
                If proc.ExitCode <> 0 AndAlso proc.ExitCode <> 3010 Then
                    ErrBeep()
                    strMessage = "Installing """ & strIntallationFile & """ failed with exit code " & proc.ExitCode & "."
                    MsgBox(strMessage, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
                    Exit Sub
                End If
                strMessage = "Installation complete." + vbCrLf + "Application restart recommended."
                MsgBox(strMessage, MsgBoxStyle.Information + MsgBoxStyle.OkOnly)
            Catch ex As Exception
                ErrBeep()
                strMessage = "Installing """ & strIntallationFile & """ failed:" + vbCrLf + vbCrLf
                strMessage += ex.Message
                MsgBox(strMessage, MsgBoxStyle.Critical + MsgBoxStyle.OkOnly)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the Engines key under HKLM can be opened. A missing key or any
    ''' exception gives False.
    ''' </summary>
    Public Function JeAccessEngine2016Nainstalovan() As Boolean
        Try
            ' registrace pro 64-bitovou verzi (nejčastější případ pro aplikace AnyCPU nebo x64)
            Dim regKey As String = "SOFTWARE\Microsoft\Office\16.0\Access Connectivity Engine\Engines"
            Using key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey(regKey, False)
                If key IsNot Nothing Then
                    Return True
                End If
            End Using
        Catch ex As Exception
            Return False
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Starts the installer with the runas verb and blocks until it exits. Only exit code 0 is
    ''' reported as success here, so a restart-pending 3010 shows the warning box.
    ''' </summary>
    Public Sub NainstalujDatabaseEngine(cestaKExe As String)
        Try
            Dim startInfo As New ProcessStartInfo() With {
            .FileName = cestaKExe,
            .Arguments = "/passive /norestart",
            .Verb = "runas" ' Spustí elevated instalaci
        }

            Dim proc = Process.Start(startInfo)
            proc.WaitForExit()

            If proc.ExitCode = 0 Then
                MessageBox.Show("Komponenta byla úspěšně nainstalována.", "Hotovo", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Else
                MessageBox.Show($"Instalace skončila s kódem: {proc.ExitCode}. Ověřte práva správce.", "Chyba", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If

        Catch ex As Exception
            MessageBox.Show($"Nepodařilo se spustit instalátor: {ex.Message}", "Chyba", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub


    ''' <summary>
    ''' Any failure to open Empty.ACCDB, whether from a missing provider or a missing file, yields
    ''' False. PathTo.Conf is concatenated directly, so it must end with a path separator.
    ''' </summary>
    Public Function AceProviderAvailable() As Boolean

        ' metoda testuje, zda lze vznést spojení v provideru ACE OLEDB 16.0.
        Try
            Dim connStr As String = "Provider=Microsoft.ACE.OLEDB.16.0;Data Source=" & PathTo.Conf & "Empty.ACCDB;"
            Using conn As New OleDb.OleDbConnection(connStr)
                conn.Open()
                conn.Close()
                conn.Dispose()
            End Using
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Several source table keys share one temp table, e.g. HIST3 gives TEMP_HST. Unknown keys
    ''' return an empty string, and so does IMAG after the beep.
    ''' </summary>
    Public Function GetTempTabAccess(ByVal strTab As String) As String
        'Pomocná data do dočasných souborů - alternativa GetTempTab

        GetTempTabAccess = ""

        Select Case strTab

            Case "HIST", "HIST2", "HIST3", "HIST4", "HIST5"
                GetTempTabAccess = "TEMP_HST"

            Case "SOURCES", "TARGETS"
                GetTempTabAccess = "TEMP_SRC"

            Case "TANK", "TANK2", "DENS", "DENS2", "VISC", "VISC2", "AUX", "AUX2"
                GetTempTabAccess = "TEMP_STR"

            Case "USERS"
                GetTempTabAccess = "TEMP_USR"

            Case "VARIANTS", "VARIANTS2"
                GetTempTabAccess = "TEMP_VAR"

            Case "CHEMCOMP", "CHEMELEM", "CRIT", "VAPORCP", "FHEAT", "MIX", "ELEM", "PETRO", "ALIAS"
                GetTempTabAccess = "TEMP_FCH"

            Case "INPUTS", "OUTPUTS"
                GetTempTabAccess = "TEMP_WIQ"

            Case "IMAG"
                ErrBeep()

        End Select

    End Function

    ''' <summary>
    ''' Nothing happens when the temp file is absent. A failed copy only sounds ErrBeep and raises
    ''' no error.
    ''' </summary>
    Public Sub ApplyTempTabAccess(ByVal strTempFile As String, ByRef FileACCDB As String)
        'Pokud dočasný soubor existuje, zkopírujeme ho do souboru databáze.
        If FilePresent(strTempFile) Then
            If Not IsFileCopied(strTempFile, FileACCDB, "") Then ErrBeep()
        End If
    End Sub

End Module
End Namespace
