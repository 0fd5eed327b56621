' Makes sure the program's Access databases exist in ACCDB form, converting legacy MDB files,
' applying prepared templates from the configuration folder, or creating them when nothing else is
' available. The Provide* routines choose a route, and the Is*Converted wrappers pass a fixed
' table list to IsAccessConverted. That function prepares the target from a template and then
' calls ConvertMdbToAccdb for each table in turn. IsAccessCompacted compacts a database in place
' through DAO and falls back to rebuilding it with AccdbToAccdb. The outcome of each route is
' judged by whether the target file exists afterwards, not by the return value of the step that
' was tried.
Imports System.Data.OleDb
Imports System.IO
Imports System.Text
Imports Microsoft.Office.Interop.Access.Dao


Namespace Torlafen.Net
Partial Module M24_Base

    ''' <summary>
    ''' Tries up to four ways of providing RFCH.ACCDB, in this order: an existing legacy MDB in the
    ''' data folder, a prepared ACCDB template in Conf, a prepared MDB in Conf, and finally creating
    ''' it from scratch. Only the first route that applies is taken. blnSuccess ends True exactly
    ''' when the ACCDB exists at the end.
    ''' </summary>
    Public Sub ProvideFchs(ByRef blnSuccess As Boolean)

        Dim Src_Path As String
        Dim ExistsAcc As Boolean
        Dim ExistsMdb As Boolean

        ' The target sits in the data folder, while both templates are looked up in the
        ' configuration folder.
        Src_Path = PathTo.Data & "RFCH.ACCDB"

        ExistsAcc = FilePresent(Src_Path)
        ' An existing ACCDB is accepted as it is, with no check of its tables, so nothing below
        ' ever overwrites it.
        If ExistsAcc Then
            blnSuccess = True
            Return
        End If

        'Je tu pripravny ACCDB?
        Dim flpTempAcc As String
        Dim flpTempMdb As String
        Dim flpMdb As String
        ' These paths are only probed for existence. A template is used only when no legacy
        ' RFCH.MDB exists in the data folder.
        flpTempAcc = PathTo.Conf & "TEMP_FCH.ACCDB"
        flpTempMdb = PathTo.Conf & "TEMP_FCH.MDB"
        flpMdb = PathTo.Data & "RFCH.MDB"

        'Konverze MDB => ACCDB
        ExistsMdb = FilePresent(flpMdb)
        ' The ElseIf chain picks one route. If a legacy MDB is present but its conversion fails,
        ' the templates are not tried as a fallback on this call.
        If ExistsMdb Then
            ExistsAcc = IsFchConverted(flpMdb, Src_Path)

        ElseIf FilePresent(flpTempAcc) Then 'Mame v "Conf" k dispozici "predpriraveny" ACCDB
            ApplyTempTabAccess(flpTempAcc, Src_Path)

        ElseIf FilePresent(flpTempMdb) Then 'Mame v "Conf" k dispozici "predpriraveny" MDB
            ExistsAcc = IsFchConverted(flpTempMdb, Src_Path)

        Else
            ' Creation is the last resort. A failure is signalled only by a beep, and the real
            ' result comes from the file check below.
            Dim conAX As OleDbConnection = Nothing
            Dim ret As Boolean
            ret = AreFchsCreated(conAX)
            If Not ret Then
                ErrBeep()
            End If

        End If
        ' Success is decided by the file on disk, so every branch, including a silent failure, is
        ' judged the same way.
        blnSuccess = FilePresent(Src_Path)

    End Sub

    ''' <summary>
    ''' Same fallback chain as ProvideFchs for DSOURCES.ACCDB, except that the legacy MDB and the
    ''' target both live in the configuration folder. When nothing can be converted, the caller's
    ''' connection is handed to the creation routine.
    ''' </summary>
    Public Sub ProvideSources(connSrc As OleDbConnection, ByRef blnSuccess As Boolean)

        Dim Src_Path As String
        Dim ExistsAcc As Boolean
        Dim ExistsMdb As Boolean

        ' Unlike the FCH and STRAPS databases, this one is kept under PathTo.Conf rather than
        ' PathTo.Data.
        Src_Path = PathTo.Conf & "DSOURCES.ACCDB"

        ExistsAcc = FilePresent(Src_Path)
        If ExistsAcc Then
            blnSuccess = True
            Return
        End If

        'Je tu pripravny ACCDB?
        Dim flpTempAcc As String
        Dim flpTempMdb As String
        Dim flpMdb As String
        flpTempAcc = PathTo.Conf & "TEMP_SRC.ACCDB"
        flpTempMdb = PathTo.Conf & "TEMP_SRC.MDB"
        flpMdb = PathTo.Conf & "DSOURCES.MDB"

        'Konverze MDB => ACCDB
        ExistsMdb = FilePresent(flpMdb)
        If ExistsMdb Then
            ExistsAcc = IsSrcConverted(flpMdb, Src_Path)

        ElseIf FilePresent(flpTempAcc) Then 'Mame v "Conf" k dispozici "predpriraveny" ACCDB
            ApplyTempTabAccess(flpTempAcc, Src_Path)

        ElseIf FilePresent(flpTempMdb) Then 'Mame v "Conf" k dispozici "predpriraveny" MDB
            ExistsAcc = IsSrcConverted(flpTempMdb, Src_Path)

        ElseIf Not AreSourcesCreated(connSrc) Then
            ErrBeep()

        End If
        blnSuccess = FilePresent(Src_Path)

    End Sub

    ''' <summary>
    ''' Same fallback chain as ProvideFchs, applied to STRAPS.ACCDB with the TEMP_STR templates and
    ''' the STRAPS table set.
    ''' </summary>
    Public Sub ProvideStraps(ByRef blnSuccess As Boolean)

        Dim Src_Path As String
        Dim ExistsAcc As Boolean
        Dim ExistsMdb As Boolean

        Src_Path = PathTo.Data & "STRAPS.ACCDB"

        ExistsAcc = FilePresent(Src_Path)
        If ExistsAcc Then
            blnSuccess = True
            Return
        End If

        'Je tu pripravny ACCDB?
        Dim flpTempAcc As String
        Dim flpTempMdb As String
        Dim flpMdb As String
        flpTempAcc = PathTo.Conf & "TEMP_STR.ACCDB"
        flpTempMdb = PathTo.Conf & "TEMP_STR.MDB"
        flpMdb = PathTo.Data & "STRAPS.MDB"

        'Konverze MDB => ACCDB
        ExistsMdb = FilePresent(flpMdb)
        If ExistsMdb Then
            ExistsAcc = IsStrapConverted(flpMdb, Src_Path)

        ElseIf FilePresent(flpTempAcc) Then 'Mame v "Conf" k dispozici "predpriraveny" ACCDB
            ApplyTempTabAccess(flpTempAcc, Src_Path)

        ElseIf FilePresent(flpTempMdb) Then 'Mame v "Conf" k dispozici "predpriraveny" MDB
            ExistsAcc = IsStrapConverted(flpTempMdb, Src_Path)

        Else
            Dim conAX As OleDbConnection = Nothing
            Dim ret As Boolean
            ret = AreStrapsCreated(conAX)
            If Not ret Then
                ErrBeep()
            End If

        End If
        blnSuccess = FilePresent(Src_Path)

    End Sub

    ''' <summary>
    ''' Converts the FCH database only when the ACCDB is missing and the MDB exists. Otherwise it
    ''' just reports whether the ACCDB is present. A conversion is logged to RF.LOG only when
    ''' IsAccessConverted reports success.
    ''' </summary>
    Public Function IsFchConverted(ByVal File_MDB As String, ByVal File_ACCDB As String) As Boolean

        Dim ExistsAcc As Boolean
        Dim ExistsMdb As Boolean

        '3) Existuje "novej" ACCDB FCH databaze?
        ExistsAcc = FilePresent(File_ACCDB)
        If Not ExistsAcc Then

            '2.2) Neexistuje ACCDB, proverim existenci "mdb" FCH databaze.
            ExistsMdb = FilePresent(File_MDB)
            If Not ExistsMdb Then Return False 'Nelze nic udelat, neni ACCDB ani MDB FCH databaze

            '2.3) Je v MDB databazi dostupna vsechna Fch data a muze se konvertovat?
            Dim s() As String = {"CHEMCOMP", "CHEMELEM", "CRIT", "VAPORCP", "FHEAT", "MIX", "ELEM", "PETRO", "ALIAS"}
            ' All nine tables must convert. IsAccessConverted deletes the partial ACCDB on the
            ' first failing table.
            ExistsAcc = IsAccessConverted(File_MDB, File_ACCDB, s)
            If ExistsAcc Then
                AppendToFile(RF.LOG, $"File ""RFCH.MDB"" converted to ""RFCH.ACCDB""")
            End If
        End If

        '3.2) Finalni vysledek
        ExistsAcc = FilePresent(File_ACCDB)
        ' Re-reading the file state means a pre-existing ACCDB returns True without any conversion
        ' attempt.
        Return ExistsAcc

    End Function

    ''' <summary>
    ''' Converts unconditionally, without first checking whether the ACCDB already exists. Callers
    ''' such as ProvideStraps check that themselves before calling.
    ''' </summary>
    Public Function IsStrapConverted(ByVal SrcMDB As String, ByVal SrcACCDB As String) As Boolean

        Dim ExistsAcc As Boolean
        Dim Tables() As String

        ' The eight table names are passed in this order, and IsAccessConverted converts them in
        ' the same order.
        Tables = {"TANK", "TANK2", "DENS", "DENS2", "VISC", "VISC2", "AUX", "AUX2"}
        ExistsAcc = IsAccessConverted(SrcMDB, SrcACCDB, Tables)
        If ExistsAcc Then
            ' The log name is derived from the MDB path. For example, C:\x\TEMP_STR.MDB is logged
            ' as TEMP_STR.MDB converted to TEMP_STR.ACCDB, even though the target file has a
            ' different name.
            Dim fName As String = Path.GetFileNameWithoutExtension(SrcMDB)
            AppendToFile(RF.LOG, $"File ""{fName}.MDB"" converted to ""{fName}.ACCDB""")
        End If
        If Not ExistsAcc Then
            ' Removes whatever a failed conversion left behind, including the case where no
            ' template was found. The final existence check therefore returns False.
            KillFile(SrcACCDB)
        End If

        'Finalni vysledek
        ExistsAcc = FilePresent(SrcACCDB)
        Return ExistsAcc

    End Function

    ''' <summary>
    ''' Same pattern as IsStrapConverted, for the two-table sources database: convert, log on
    ''' success, delete the target on failure, then report whether the target exists.
    ''' </summary>
    Public Function IsSrcConverted(ByVal SrcMDB As String, ByVal SrcACCDB As String) As Boolean

        Dim ExistsAcc As Boolean
        Dim Tables() As String

        Tables = {"SOURCES", "TARGETS"}
        ExistsAcc = IsAccessConverted(SrcMDB, SrcACCDB, Tables)
        If ExistsAcc Then
            Dim fName As String = Path.GetFileNameWithoutExtension(SrcMDB)
            AppendToFile(RF.LOG, $"File ""{fName}.MDB"" converted to ""{fName}.ACCDB""")
        End If
        If Not ExistsAcc Then
            KillFile(SrcACCDB)
        End If

        'Finalni vysledek
        ExistsAcc = FilePresent(SrcACCDB)
        Return ExistsAcc

    End Function

    ''' <summary>
    ''' Same convert, log, delete-on-failure pattern, here for a database made of the INPUTS and
    ''' OUTPUTS tables.
    ''' </summary>
    Public Function IsWiqConverted(ByVal WiqMDB As String, ByVal WiqACCDB As String) As Boolean

        Dim ExistsAcc As Boolean
        Dim Tables() As String

        Tables = {"INPUTS", "OUTPUTS"}
        ExistsAcc = IsAccessConverted(WiqMDB, WiqACCDB, Tables)
        If ExistsAcc Then
            Dim fName As String = Path.GetFileNameWithoutExtension(WiqMDB)
            AppendToFile(RF.LOG, $"File ""{fName}.MDB"" converted to ""{fName}.ACCDB""")
        End If
        If Not ExistsAcc Then
            KillFile(WiqACCDB)
        End If

        'Finalni vysledek
        ExistsAcc = FilePresent(WiqACCDB)
        Return ExistsAcc

    End Function

    ''' <summary>
    ''' Same convert, log, delete-on-failure pattern for a database holding the VARIANTS and
    ''' VARIANTS2 tables.
    ''' </summary>
    Public Function IsVariConverted(ByVal VariantsMDB As String, ByVal VariantsACCDB As String) As Boolean

        Dim ExistsAcc As Boolean
        Dim Tables() As String

        Tables = {"VARIANTS", "VARIANTS2"}
        ExistsAcc = IsAccessConverted(VariantsMDB, VariantsACCDB, Tables)
        If ExistsAcc Then
            Dim fName As String = Path.GetFileNameWithoutExtension(VariantsMDB)
            AppendToFile(RF.LOG, $"File ""{fName}.MDB"" converted to ""{fName}.ACCDB""")
        End If
        If Not ExistsAcc Then
            KillFile(VariantsACCDB)
        End If

        'Finalni vysledek
        ExistsAcc = FilePresent(VariantsACCDB)
        Return ExistsAcc

    End Function

    ''' <summary>
    ''' Builds both paths from WRK.Path and the task name, and converts the five HIST tables only
    ''' when the ACCDB is missing and the MDB exists. For example, task A1 gives A1.ACCDB and A1.MDB
    ''' in WRK.Path.
    ''' </summary>
    Public Function IsHistConverted(ByVal TaskName As String) As Boolean

        Dim Src_Path As String
        Dim ExistsAcc As Boolean
        Dim ExistsMdb As Boolean

        '1) Zjistim cestu k ACCDB verzi HIST databaze.
        Src_Path = WRK.Path & TaskName & ".ACCDB"

        '2) Existuje "novej" ACCDB databaze?
        ExistsAcc = FilePresent(Src_Path)
        If Not ExistsAcc Then

            '2.2) Neexistuje ACCDB, proverim existenci "mdb" databaze.
            Dim flpMdb As String
            ' The MDB is looked for beside the ACCDB, with the same base name.
            flpMdb = WRK.Path & TaskName & ".MDB"
            ExistsMdb = FilePresent(flpMdb)
            If Not ExistsMdb Then Return False 'Nelze nic udelat, neni ACCDB ani MDB HIST databaze

            '2.3) Je v MDB databazi dostupna vsechna Hist data a muze se konvertovat?
            Dim s(4) As String
            s(0) = "HIST"
            s(1) = "HIST2"
            s(2) = "HIST3"
            s(3) = "HIST4"
            s(4) = "HIST5"
            ' IsAccessConverted deletes the partial ACCDB itself on failure, so the final check
            ' below returns False in that case.
            ExistsAcc = IsAccessConverted(flpMdb, Src_Path, s)
            If ExistsAcc Then
                AppendToFile(RF.LOG, $"File ""{TaskName}.MDB"" converted to ""{TaskName}.ACCDB""")
            End If
        End If

        '3) Finalni vysledek
        ExistsAcc = FilePresent(Src_Path)
        Return ExistsAcc

    End Function

    ''' <summary>
    ''' Fills FileACCDB from FileMDB table by table, and stops at the first failure. Returns False
    ''' for a Nothing or empty list, when no table has a template, or when any table fails.
    ''' Otherwise it returns whether FileACCDB exists.
    ''' </summary>
    Public Function IsAccessConverted(ByVal FileMDB As String, ByVal FileACCDB As String, ByVal Tables() As String) As Boolean

        Dim i As Integer
        Dim imax As Integer
        Dim flpTempAcc As String = ""

        ' A Nothing list cannot be converted.
        If Tables Is Nothing Then
            Return False
        End If

        ' For an empty array the upper bound is -1, so the search loop never runs, flpTempAcc
        ' stays empty and the function returns False.
        imax = Tables.GetUpperBound(0)

        'Proverim existenci prazdne databaze (ACCDB). Bud je v PathTo.Conf, nebo se zde provede "vlozeni" tabulek
        For i = 0 To imax
            ' Takes the template name of the first listed table that has one. Only that single
            ' template is used for the whole database.
            flpTempAcc = GetTempTabAccess(Tables(i))

            If flpTempAcc <> "" Then Exit For
        Next

        If flpTempAcc = "" Then Return False

        Dim flpAcc As String
        ' The template is always looked up in the configuration folder. A template name of
        ' TEMP_STR, for example, resolves to PathTo.Conf & TEMP_STR.ACCDB.
        flpAcc = PathTo.Conf & flpTempAcc & ".ACCDB"

        Dim Exists As Boolean

        ' The template path comes first and the target second. The loop below opens FileACCDB, so
        ' this call must leave a database with the listed tables at that path.
        ApplyTempTabAccess(flpAcc, FileACCDB)

        For i = 0 To imax
            ' Exists is passed ByRef and receives the success flag for this one table.
            ConvertMdbToAccdb(FileMDB, FileACCDB, Tables(i), Exists)
            If Not Exists Then
                ' The process that holds the target is ended before the file is deleted, so a
                ' failed conversion does not leave a half-filled database behind.
                KillProcess(FileACCDB)
                KillFile(FileACCDB)
                Return False
            End If
        Next

        '2.4) Finalni vysledek
        Exists = FilePresent(FileACCDB)
        Return Exists

    End Function

    ''' <summary>
    ''' Compacts sourceAccdb through a numbered scratch file, for example RFCH.ACCDB via
    ''' RFCH.1.ACCDB. If DAO compaction fails, it rebuilds the scratch file with empty tables and
    ''' copies the rows into it. Only the RFCH, DSOURCES and STRAPS databases can be rebuilt this
    ''' way. Any other name beeps and returns False.
    ''' </summary>
    Public Function IsAccessCompacted(ByVal sourceAccdb As String) As Boolean

        Dim blnSuccess As Boolean
        Dim cilAccdb As String = ""
        Dim strMess As String = ""

        For ix As Integer = 1 To 9
            ' ChangeExtension replaces only the last extension. For example, D:\d\STRAPS.ACCDB
            ' with ix = 3 becomes D:\d\STRAPS.3.ACCDB.
            cilAccdb = Path.ChangeExtension(sourceAccdb, $".{ix}{".ACCDB"}")
            KillFile(cilAccdb)
            ' A scratch file that could not be deleted, for instance because it is locked, is
            ' skipped, and the next number up to 9 is tried.
            If Not File.Exists(cilAccdb) Then
                ' On success the scratch file has already been moved over the source, so nothing
                ' else is needed.
                SafeCompactAndRepair(sourceAccdb, cilAccdb, blnSuccess)
                If blnSuccess Then
                    Return True
                End If

                'Zde to ještě potřebujeme zkusit
                Dim TableList() As String = {}
                ' The connection is only constructed here and passed to the creation routine,
                ' which builds the tables in the scratch file.
                Dim cs As String = $"Provider={"Microsoft.ACE.OLEDB.16.0"};Data Source={cilAccdb}"
                Dim connX As New OleDbConnection(cs)

                ' The file name alone selects the table set, compared in upper case, so the folder
                ' and the letter case of the name do not matter.
                Select Case Path.GetFileName(sourceAccdb).ToUpper
                    Case "RFCH.ACCDB"
                        CreateFchTables(connX, cilAccdb, strMess, TableList)

                    Case "DSOURCES.ACCDB"
                        CreateSourceTables(connX, cilAccdb, strMess, TableList)

                    Case "STRAPS.ACCDB"
                        CreateStrapTables(connX, cilAccdb, strMess, TableList)

                    Case Else 'Chybyny typ databáze
                        ErrBeep()
                        Return False

                End Select

                ' The source is read and the scratch file written. The TableList filled by the
                ' creation routine decides which tables are copied.
                AccdbToAccdb(sourceAccdb, cilAccdb, TableList)
                ApplyTempTabAccess(cilAccdb, sourceAccdb)

                Return True
            End If
        Next

        ' Nothing converts to False for a Boolean, so nine unusable scratch names give False.
        Return Nothing
    End Function

    ''' <summary>
    ''' Compacts an ACCDB with DAO into tempAccdb, or into name.temp.accdb when tempAccdb is empty,
    ''' and then replaces the original with the compacted copy. blnSuccess is True only if the whole
    ''' replacement finishes. A lock file that persists, or any exception, is reported in a message
    ''' box instead of being thrown.
    ''' </summary>
    Public Sub SafeCompactAndRepair(ByVal sourceAccdb As String,
                                     ByVal tempAccdb As String,
                                     ByRef blnSuccess As Boolean)

        ' Nastavení úspěchu na false před pokusem
        blnSuccess = False

        ' Nastavení cesty k databázi
        Dim strDBPath As String = sourceAccdb

        ' Cesta k zámku .laccdb
        Dim strLockFilePath As String = Path.ChangeExtension(strDBPath, ".laccdb")

        ' Example: with an empty tempAccdb, D:\d\RFCH.ACCDB gives D:\d\RFCH.temp.accdb.
        Dim strTempPath As String = IIf(tempAccdb <> "", tempAccdb, Path.ChangeExtension(strDBPath, ".temp.accdb")).ToString

        ' Uvolnění veškerých referencí a databázových zámků
        GC.Collect()
        ' Collecting and waiting for finalizers lets undisposed connections in this process close
        ' before the lock file is checked. ReleaseObjectPool then drops pooled OLE DB connections
        ' that would still hold the file open.
        GC.WaitForPendingFinalizers()

        ' Uvolnění OLE DB pool
        OleDbConnection.ReleaseObjectPool()

        ' Počkáme, až soubor není zamčen
        If File.Exists(strLockFilePath) Then
            ' Waits a single second. A lock that is still present after that aborts with
            ' blnSuccess still False, and the source is untouched.
            System.Threading.Thread.Sleep(1000) ' Počkej 1 sekundu pro zajištění uvolnění zámku
            If File.Exists(strLockFilePath) Then
                MessageBox.Show("Databázi nelze zkomprimovat. Soubor je stále uzamčen (existuje soubor .laccdb). Ujistěte se, že jsou zavřeny všechny formuláře a spojení.", "Chyba údržby", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub
            End If
        End If

        ' Provedení komprimace a opravy
        Try
            ' A DAO engine instance is created inside the Try, so a failure to create the COM
            ' object is reported by the same handler.
            Dim dbe As New DBEngine

            ' Pokud existuje dočasná databáze, smažeme ji
            If File.Exists(strTempPath) Then
                File.Delete(strTempPath)
            End If

            ' Komprimace databáze do dočasného souboru
            dbe.CompactDatabase(strDBPath, strTempPath)

            ' Pokud komprimace proběhla úspěšně, nahrazujeme původní databázi
            File.Delete(strDBPath)
            ' The original is deleted before the move. If the move fails, only the compacted temp
            ' file holds the data.
            File.Move(strTempPath, strDBPath)

            ' Databáze byla úspěšně zkomprimována a opravena
            blnSuccess = True
            Console.WriteLine("Komprimace úspěšně dokončena.")
        Catch ex As Exception
            ' V případě chyby informujeme uživatele
            MessageBox.Show(String.Format("Při komprimaci došlo k chybě: {0}", ex.Message), "Chyba", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ' Úklid dočasné databáze
            If File.Exists(strTempPath) AndAlso File.Exists(strDBPath) Then
                ' The temp file is removed only while the original still exists. After the
                ' original has been deleted, the temp copy is kept because it is then the only
                ' copy.
                File.Delete(strTempPath)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same delete-temp, compact, replace sequence as SafeCompactAndRepair, but with no lock check
    ''' and no exception handling. Any failure propagates to the caller, and blnSuccess stays False.
    ''' </summary>
    Public Sub CompactAndRepair(ByVal zdrojAccdb As String,
                             ByVal cilAccdb As String,
                             ByRef blnSuccess As Boolean)

        ' Nastavení úspěchu na false před pokusem
        blnSuccess = False

        Dim dbe = New DBEngine
        Dim strDBPath As String = zdrojAccdb
        Dim strTempPath As String = cilAccdb

        ' Pokud existuje dočasná databáze, smažeme ji
        If File.Exists(strTempPath) Then
            File.Delete(strTempPath)
        End If

        ' Komprimace databáze do dočasného souboru
        dbe.CompactDatabase(strDBPath, strTempPath)

        ' Pokud komprimace proběhla úspěšně, nahradíme původní databázi
        File.Delete(strDBPath)
        ' The target path is reused as the scratch file, so after this call cilAccdb no longer
        ' exists and zdrojAccdb holds the compacted data.
        File.Move(strTempPath, strDBPath)

        ' Databáze byla úspěšně zkomprimována
        blnSuccess = True
        Console.WriteLine("Databáze byla úspěšně zkomprimována přes DAO!")
    End Sub

    ''' <summary>
    ''' Copies each named table, in the order given, from one ACCDB to another that must already
    ''' contain those tables. An exception in any table stops the rest.
    ''' </summary>
    Public Sub AccdbToAccdb(ByVal zdrojAccdb As String,
                             ByVal cilAccdb As String,
                             ByVal tabulky() As String)
        Dim strZdrojDb As String = zdrojAccdb
        Dim strCilDb As String = cilAccdb
        Dim kopirovaneTabulky As String() = tabulky

        ' Kopírování jednotlivých tabulek
        For Each tabulka In kopirovaneTabulky
            Console.WriteLine($"Kopíruji tabulku: {tabulka}...")
            ZkopirujTabulkuSeZachovanimID(strZdrojDb, strCilDb, tabulka)
        Next

        Console.WriteLine("Všechny tabulky byly úspěšně zkopírovány!")

    End Sub

    ''' <summary>
    ''' Appends every row of one table from zdrojDb to the same-named table in cilDb, including all
    ''' columns, so key values are written as they are in the source. The target table must already
    ''' exist with the same column names.
    ''' </summary>
    Public Sub ZkopirujTabulkuSeZachovanimID(ByVal zdrojDb As String, ByVal cilDb As String, ByVal tabulka As String)
        ' Načtení dat pomocí DataAdapter
        Dim zdrojData As New DataTable()
        ' Both databases are opened with the ACE 12.0 provider, while the conversion code
        ' elsewhere in the module uses ACE 16.0.
        Using connZdroj As New OleDbConnection($"Provider=Microsoft.ACE.OLEDB.12.0;Data Source={zdrojDb};")
            Using cmdSelect As New OleDbCommand($"SELECT * FROM [{tabulka}]", connZdroj)
                Using adapter As New OleDbDataAdapter(cmdSelect)
                    adapter.Fill(zdrojData)
                End Using
            End Using
        End Using

        ' Pokud není co kopírovat, skočíme na další tabulku
        If zdrojData.Rows.Count = 0 Then Return

        ' Kopírování dat pomocí OleDbDataAdapter
        Using connCil As New OleDbConnection($"Provider=Microsoft.ACE.OLEDB.12.0;Data Source={cilDb};")
            ' The source connection is already closed at this point. Rows stay in memory in
            ' zdrojData, so the whole table is held in memory at once.
            connCil.Open()

            Using adapter As New OleDbDataAdapter()
                ' Vytvoření INSERT příkazu
                Dim insertCmd As New OleDbCommand()
                insertCmd.Connection = connCil

                ' Sestavení SQL příkazu pro vkládání dat
                Dim columnsBuilder As New StringBuilder()
                Dim paramsBuilder As New StringBuilder()

                ' Přidání jednotlivých sloupců do INSERT příkazu
                For i As Integer = 0 To zdrojData.Columns.Count - 1
                    Dim column As DataColumn = zdrojData.Columns(i)
                    columnsBuilder.Append($"[{column.ColumnName}]")
                    ' Placeholders are positional. Their order must match the order in which the
                    ' parameters are added below.
                    paramsBuilder.Append("?")

                    If i < zdrojData.Columns.Count - 1 Then
                        columnsBuilder.Append(", ")
                        paramsBuilder.Append(", ")
                    End If

                    ' Přidání parametru pro každý sloupec
                    Dim param As New OleDbParameter()
                    ' SourceColumn lets the adapter fill each parameter from the same-named column
                    ' of each row being inserted.
                    param.SourceColumn = column.ColumnName
                    insertCmd.Parameters.Add(param)
                Next

                ' For columns ID and NAME in table T this gives INSERT INTO [T] ([ID], [NAME])
                ' VALUES (?, ?).
                insertCmd.CommandText = $"INSERT INTO [{tabulka}] ({columnsBuilder}) VALUES ({paramsBuilder})"
                adapter.InsertCommand = insertCmd

                ' Označení všech řádků jako nových
                For Each row As DataRow In zdrojData.Rows
                    ' Fill leaves rows Unchanged, and Update only runs InsertCommand for rows in
                    ' the Added state. Without this step nothing would be written.
                    row.SetAdded() ' Převedení řádku na nový záznam
                Next

                ' Spuštění samotného exportu
                adapter.Update(zdrojData)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Copies one table from the MDB into an existing ACCDB table, matching columns by name and
    ''' filling missing source columns with DBNull. When a key column is reported, rows are sorted
    ''' by it, the key is left out of the INSERT, and each gap in its numbering is filled with
    ''' marker rows that are deleted at the end. blnSuccess is True only if no error was recorded.
    ''' </summary>
    Public Sub ConvertMdbToAccdb(ByVal mdbPath As String, ByVal accdbPath As String, ByVal myTable As String, ByRef blnSuccess As Boolean)

        Dim ErrNumm As Integer = 0
        Dim ErrMsge As String = ""
        Dim myCaptErr As String = "Table {0}, counter {1}, Error: {2}"

        Dim ProviderMDB As String
        Dim ProviderACCDB As String

        ' Only the .mdb extension selects the Jet 4.0 provider. Any other file, such as an ACCDB
        ' used as a template source, is read with ACE 16.0.
        ProviderMDB = If(mdbPath.ToLower.EndsWith(".mdb"), "Microsoft.Jet.OLEDB.4.0",
            "Microsoft.ACE.OLEDB.16.0")

        ProviderACCDB = "Microsoft.ACE.OLEDB.16.0"

        Dim connectionStringMDB As String = $"Provider={ProviderMDB};Data Source={mdbPath}"
        Dim connectionStringACCDB As String = $"Provider={ProviderACCDB};Data Source={accdbPath}"
        Dim errText As Object = ""

        Try
            Using connMDB As New OleDbConnection(connectionStringMDB)

                ' A False result ends the conversion here, and blnSuccess is then whatever
                ' IsSourceAccess set.
                If Not IsSourceAccess(connMDB, myTable, blnSuccess) Then Return
                connMDB.Open()

                'V INPUT databazi Access musime pouzit tabulku (i tuto tabulka MDB nesmi byt uplne prazdna)
                Dim SQLcmd As String = "Select * FROM " & myTable & " "
                ' The table name is concatenated into the SQL without brackets, so it must be a
                ' plain name.
                Dim srcAdapter As New OleDbDataAdapter(SQLcmd, connMDB)
                Dim srcDataSet As New DataSet
                srcAdapter.Fill(srcDataSet, myTable)

                '3a) Tady musem vratit data ve správném poradí.
                Dim revSort As Integer = -1
                Dim KlicCol As String = ""
                Dim SortedList(,) As String = Nothing
                ' resColl lists text columns as name and size pairs for the resize step.
                ' SortedList, when not Nothing, gives the key column name at (0,0) and a number at
                ' (0,1). A value above -1 enables key handling.
                Dim resColl As String(,) = GetAccessTableTextCols(mdbPath, myTable, SortedList)
                If SortedList IsNot Nothing Then
                    KlicCol = SortedList(0, 0)
                    revSort = CInt(SortedList(0, 1))
                End If

                Dim srcDataView As New DataView(srcDataSet.Tables(myTable))
                ' Sorting ascending by the key is required, because the gap filling below assumes
                ' the key values arrive in increasing order.
                If revSort > -1 Then
                    srcDataView.Sort = srcDataSet.Tables(myTable).Columns(KlicCol).ToString & " ASC"
                End If

                Dim srcDataTable As DataTable = Nothing
                srcDataTable = srcDataView.ToTable

                'Existuje tabulka v CILOVE ACCESS databazi?
                Using connACCDB As New OleDbConnection(connectionStringACCDB)
                    If Not IsTargetAccess(connACCDB, myTable, blnSuccess) Then Return

                    ' This reads the target table only to learn its columns, their types and
                    ' maximum lengths for the INSERT parameters.
                    Dim destAdapter As New OleDbDataAdapter(SQLcmd, connACCDB)
                    Dim destDataSet As New DataSet
                    destAdapter.Fill(destDataSet, myTable)

                    Dim destDataTable As DataTable = Nothing
                    destDataTable = destDataSet.Tables(myTable)

                    Dim destLastColIdx As Integer
                    destLastColIdx = destDataTable.Columns.Count - 1

                    '4) Vlastnosti sloupcu cilove tabulky
                    Dim destColNames() As String
                    Dim destColParams() As String
                    Dim destColTypes() As String
                    Dim destColMaxLeng() As Integer

                    ' The returned arrays are index-aligned per column: names, parameter
                    ' placeholders, types and maximum lengths.
                    ColumnProperties(destDataTable, myTable, destColNames, destColParams, destColTypes, destColMaxLeng)

                    '5) Vlastnosti sloupcu zdrojove tabulky
                    Dim srcColNames() As String
                    Dim srcColParams() As String
                    Dim srcColTypes() As String
                    Dim srcColMaxLeng() As Integer
                    Dim srcLastColIdx As Integer

                    srcLastColIdx = srcDataTable.Columns.Count - 1
                    ColumnProperties(srcDataTable, myTable, srcColNames, srcColParams, srcColTypes, srcColMaxLeng)
                    Dim srcLastRowIdx As Integer = srcDataTable.Rows.Count - 1

                    'Vypustim zvolenou "KlicCol" (obvykle sloupec RUN_ID) ze zdroje i cile
                    Dim srcKeyColIdx As Integer = -1
                    Dim destDelKeyColIdx As Integer = -1

                    ' The key is removed from the name, parameter and type lists of both source
                    ' and target, so the INSERT never supplies it. srcKeyColIdx keeps the original
                    ' column position and is used to read the key from each row.
                    If revSort > -1 Then
                        srcKeyColIdx = GetVectorIdx(0, KlicCol, srcColNames)
                        destDelKeyColIdx = GetVectorIdx(0, KlicCol, destColNames)

                        If srcKeyColIdx > -1 Then
                            DelVectItem(srcColNames, srcKeyColIdx)
                            DelVectItem(srcColParams, srcKeyColIdx)
                            DelVectItem(srcColTypes, srcKeyColIdx)
                            srcLastColIdx = srcLastColIdx - 1
                        End If

                        If destDelKeyColIdx > -1 Then
                            DelVectItem(destColNames, destDelKeyColIdx)
                            DelVectItem(destColParams, destDelKeyColIdx)
                            DelVectItem(destColTypes, destDelKeyColIdx)
                            destLastColIdx = destLastColIdx - 1
                        End If
                    End If


                    '5+) Seznam sloupcu cilove tabulky pro SQL "INSERT"
                    Dim insFields = Join(destColNames, ",")

                    '5++) Seznam parametru pro SQL "INSERT"
                    Dim insParams = Join(destColParams, ",")

                    'Potrebuji vedst vysledek.
                    Dim RowRead = 0
                    ' RowRead counts how many key positions have been filled so far. srcRowPos is
                    ' the current row's key value, and AddRows counts the marker rows inserted.
                    Dim srcRowPos = 0
                    Dim AddRows = 0

                    Dim PosKeyCol As Integer = -1
                    ' This marker value goes into every filler row, and the final DELETE matches
                    ' on it.
                    Dim PosKeyVal As Object = "999"

                    connACCDB.Open()

                    'SQL dotaz bez GROUP BY a bez ORDER BY
                    Dim sql_Ins = "INSERT INTO " & myTable & " (" & insFields & ") VALUES (" & insParams & ") "

                    ' One command is reused for every insert. Its parameters are cleared and
                    ' rebuilt for each row.
                    Dim oleCmdIns As New OleDbCommand(sql_Ins, connACCDB)

                    Dim myValue As Object

                    'Hlavnim loopem cyklime radky zdrojove tabulky, hodnoty vkladame do sloupcu cilove tabulky
                    For Each srcRow As DataRow In srcDataTable.Rows

                        'Chybejici (smazane) radky doplnime pomocnymi zaznamy, aby klic zustal zachovan
                        If srcKeyColIdx > -1 Then

                            ' Example: keys 1, 2, 5. For key 5, RowRead becomes 3 and srcRowPos
                            ' becomes 5, so the While loop inserts two filler rows, for positions
                            ' 3 and 4, and leaves RowRead at 5 before the real row is inserted.
                            RowRead += 1

                            Try
                                'Hodnota klice
                                errText = srcRow(srcKeyColIdx)

                                'Prevod klice na cislo pro pripadne vlozeni smazanych radku
                                srcRowPos = CInt(srcRow(srcKeyColIdx).ToString)

                                'Nechejme to nastrkat tam "deleted rows"
                                While RowRead < srcRowPos

                                    'Pocet doplnenych radku
                                    AddRows += 1

                                    ' A filler row copies the current source row's values, and
                                    ' only the marker column is overwritten.
                                    RowRead += 1

                                    oleCmdIns.Parameters.Clear()

                                    'Parametry pro vsechny sloupce cilove tabulky
                                    For destPosC = 0 To destLastColIdx
                                        ' Target columns that are missing from the source get
                                        ' DBNull.
                                        Dim srcPosC = Array.IndexOf(srcColNames, destColNames(destPosC))
                                        Dim destValueC As Object = If(srcPosC > -1, srcRow(srcColNames(srcPosC)), DBNull.Value)

                                        'Prvni sloupec, ktery neni Date ani Boolean, ponese znacku smazaneho radku
                                        If PosKeyCol = -1 Then
                                            ' The marker column is fixed once, on the first filler
                                            ' row, as the first target column that is neither
                                            ' DateTime nor Boolean. Example: types DateTime,
                                            ' String, Int32 give PosKeyCol = 1, which is then used
                                            ' for every later filler row.
                                            Select Case destColTypes(destPosC)
                                                Case "System.DateTime"       'Intentional cancellation of Date
                                                Case "System.Boolean"        'Intentional cancellation of Boolean
                                                Case Else
                                                    PosKeyCol = destPosC
                                            End Select
                                        End If

                                        'Delete data - special handling
                                        If PosKeyCol > -1 AndAlso PosKeyCol = destPosC Then
                                            ' The marker replaces the copied value only in the
                                            ' marker column.
                                            destValueC = PosKeyVal
                                        End If

                                        AddParameter(oleCmdIns, destColNames(destPosC), destColTypes(destPosC), destColMaxLeng(destPosC), destValueC)

                                    Next

                                    Try
                                        'Provedeni "INSERT" pomocneho zaznamu za smazany radek
                                        ErrMsge = ""

                                        Dim RowsAffected As Integer = oleCmdIns.ExecuteNonQuery()
                                        ' Anything other than exactly one affected row is treated
                                        ' as a failure and goes to the handler below.
                                        If Not RowsAffected = 1 Then
                                            ErrMsge = "Insert 1 se neprovedl."
                                            Throw New Exception(ErrMsge)
                                        End If

                                    Catch ex As Exception

                                        ErrMsge = ex.Message
                                        ErrNumm = ex.HResult
                                        ' For this single HResult the code beeps and carries on
                                        ' with the next filler row. Any other error leaves the
                                        ' While loop, and the real row is still attempted.
                                        If ErrNumm = -2147467259 Then
                                            ErrBeep()
                                        Else
                                            Exit While
                                        End If

                                    Finally

                                        'END of INSERT (Insert "missing")
                                        If ErrMsge <> "" Then
                                            SaveDebug("ConvertMdbToAccdb - " & ErrMsge)
                                        End If

                                    End Try

                                End While

                                srcRowPos = srcRowPos
                                ' Brings the counter in step with the key just handled, so the
                                ' next row's gap is measured from this key. A non-numeric key
                                ' makes CInt throw, and the handler then stops the whole row loop.
                                RowRead = srcRowPos

                            Catch ex As Exception

                                ErrMsge = ex.Message
                                ErrNumm = ex.HResult
                                ' A failure in the key handling stops all remaining rows. ErrNumm
                                ' stays nonzero, so blnSuccess becomes False.
                                Exit For

                            Finally

                                If ErrMsge <> "" Then
                                    ErrMsge = String.Format(myCaptErr, myTable, RowRead, ErrMsge)
                                    SaveDebug("ConvertMdbToAccdb 1 - " & ErrMsge)
                                End If

                            End Try
                        End If

                        'Normalni pruchod. Nechame udelat "INSERT" aktualniho radku.
                        oleCmdIns.Parameters.Clear()

                        ' The real row is always inserted, with or without key handling, using the
                        ' same name matching as for the filler rows.
                        For destPosI = 0 To destLastColIdx
                            Dim srcPosI = Array.IndexOf(srcColNames, destColNames(destPosI))
                            myValue = DBNull.Value

                            If srcPosI > -1 Then
                                myValue = srcRow(srcColNames(srcPosI))
                            End If

                            AddParameter(oleCmdIns, destColNames(destPosI), destColTypes(destPosI), destColMaxLeng(destPosI), myValue)

                        Next

                        Try
                            'Provedeni "INSERT" (destDataRow)
                            ErrMsge = ""

                            Dim RowsAffected As Integer = oleCmdIns.ExecuteNonQuery()
                            ' Each source row must produce exactly one inserted row.
                            If Not RowsAffected = 1 Then
                                ErrMsge = "Insert 2 se neprovedl."
                                Throw New Exception(ErrMsge)
                            End If

                        Catch ex As Exception

                            ErrMsge = ex.Message
                            ErrNumm = ex.HResult
                            ' The first failed insert ends the row loop. Rows already inserted
                            ' stay in the target, and ErrNumm makes the result False.
                            Exit For

                        Finally

                            'Insert
                            If ErrMsge <> "" Then
                                ErrMsge = String.Format(myCaptErr, myTable, RowRead, ErrMsge)
                                SaveDebug("ConvertMdbToAccdb 2 - " & ErrMsge)
                            End If

                        End Try

                    Next


                    'Upravime velikosti textovych sloupcu v cilove ACCDB databazi
                    For RowRead = 0 To UBound(resColl)    '1D rozměr : Check
                        ' RowRead is reused as the index into resColl's first dimension. Each
                        ' entry is a text column name and its current size.
                        Dim aName As String = resColl(RowRead, 0)
                        Dim aSize As Integer = CInt(resColl(RowRead, 1))
                        Dim dSize As Integer = M98_ADONET.GetDefColSize(myTable, aName)

                        ' Widens a column when the default size is larger, and narrows a
                        ' 255-character column to a smaller default. Example: aSize 50 and dSize
                        ' 80 resize to 80. aSize 255 and dSize 40 resize to 40. aSize 100 and
                        ' dSize 40 stay at 100. A dSize of 0 or less never resizes.
                        If dSize > 0 AndAlso (dSize > aSize Or (aSize = 255 AndAlso dSize < 255)) Then
                            M98_ADONET.ResizeAccessCol(connACCDB, myTable, aName, dSize)
                        End If
                    Next

                    ' Without a key column no marker rows exist, so both connections are closed
                    ' here and the result comes from ErrNumm alone.
                    If srcKeyColIdx = -1 Then
                        connACCDB.Close()
                        ReleaseAllComObjects(connACCDB)
                        connMDB.Close()
                        ReleaseAllComObjects(connMDB)
                        blnSuccess = (ErrNumm = 0)
                        Return
                    End If

                    '9+) Pomocne zaznamy za smazane radky (se znackou PosKeyVal) opet smazeme.
                    If ErrNumm = 0 AndAlso AddRows > 0 Then

                        ' The DELETE runs only after an error-free pass that added filler rows, so
                        ' PosKeyCol has been set by then.
                        Dim rowIDcol As String = destColNames(PosKeyCol)
                        Dim rowIDval As String = PosKeyVal.ToString
                        ' String marker columns need the value quoted. Other types compare against
                        ' the bare value.
                        If destColTypes(PosKeyCol) = "System.String" Then
                            rowIDval = "'" & rowIDval & "'"
                        End If

                        Dim delSql As String = "DELETE FROM " & myTable & " WHERE " & rowIDcol & " = " & rowIDval & " "
                        If Not M98_ADONET.ExecuteDML(connACCDB, delSql, True) Then
                            ' A failed cleanup is recorded as a nonzero ErrNumm, so the marker
                            ' rows stay in the table and blnSuccess becomes False.
                            ErrNumm = 123
                        End If

                    End If

                    connACCDB.Close()
                    ReleaseAllComObjects(connACCDB)

                End Using
                connMDB.Close()
                ReleaseAllComObjects(connMDB)

            End Using
            ' Reached after both Using blocks. Any error recorded in the row loops turns the
            ' result False.
            blnSuccess = (ErrNumm = 0)

        Catch ex As Exception

            ErrMsge = ex.Message
            ErrNumm = ex.HResult
            ' Any exception not handled in the loops, including failures to open or fill, ends up
            ' here, and the result becomes False.
            blnSuccess = False

        End Try
    End Sub

    ''' <summary>
    ''' Lists the names of the user tables in an MDB or ACCDB through an ADOX catalog on an ADODB
    ''' connection. Returns an empty array when there are none.
    ''' </summary>
    Public Function GetAccessTables(ByVal dbPath As String) As String()

        Dim ErrMsge As String = ""
        ' A path ending in .mdb uses Jet 4.0. Any other path uses ACE 12.0.
        Dim DefProvider As String = If(dbPath.ToLower.EndsWith(".mdb"), "Provider=Microsoft.Jet.OLEDB.4.0", "Provider=Microsoft.ACE.OLEDB.12.0")
        Dim MyTabCount As Integer = -1
        Dim MyTables() As String = {}

        'Create a new ADODB Connection with OLEDB to local MS Access SQL data.
        Dim adoConnection As New ADODB.Connection

        adoConnection.Open($"{DefProvider};Data Source={dbPath}")

        ' Create an ADOX Catalog object
        Dim adoCatalog As New ADOX.Catalog

        ' Connect the catalog to the Access database
        adoCatalog.ActiveConnection = adoConnection

        ' Loop through each table in the catalog
        For Each adoTable As ADOX.Table In adoCatalog.Tables
            ' Only catalog entries of type TABLE are kept. Views, linked tables and system tables
            ' report other types and are skipped.
            If Not String.Equals(adoTable.Type, "TABLE", StringComparison.OrdinalIgnoreCase) Then
                Continue For
            End If

            MyTabCount += 1
            ' The array grows by one slot per table, so its length always equals the number of
            ' tables found.
            ReDim Preserve MyTables(MyTabCount)
            MyTables(MyTabCount) = adoTable.Name

        Next
        adoConnection.Close()
        ReleaseAllComObjects(adoConnection)

        ' The names come back in the catalog's enumeration order.
        Return MyTables

    End Function
End Module
End Namespace
