' Maintains program-wide tables held as parallel arrays with 1-based slots and a count field `n`,
' and builds lookup data from them and from databases. `DelDataSource` and `DelDataTarget` remove
' a row by shifting every array down one slot. `AddDataTarget` appends a target copied from a
' source row and then calls `TargetDefaults`. After each change to `src.n` or `TRG.n`,
' `UpdateArrays` is called. The list builders return two-column string arrays (column 0 an ID or
' label, column 1 a description). The table helpers turn OleDb query results or a `DataTable` into
' 0-based `Object(,)` grids and search a `DataTable` for a text value.
Namespace Torlafen.Net
Partial Module M05_Common

    ''' <summary>
    ''' Sets `BDT.X` to exactly two entries: slot 1 with input and output values of 100 and slot 2
    ''' with zero. Both have type `ValTP.f`, zero error and empty import reference and export tag.
    ''' The count is set and `RedimPresWetness` is called before any slot is written.
    ''' </summary>
    Public Sub DefaultMoistures()
        Dim ID As Integer
        Dim i As Integer
        BDT.X.n = 2
        Call RedimPresWetness(BDT.X.n)
        ID = 1
        BDT.X.ID(ID) = Msg(515, 0)   'xdry
        BDT.X.Desc(ID) = Msg(516) 'mass dry fraction
        BDT.X.Tp(ID) = ValTP.f
        BDT.X.InV(ID) = 100#
        BDT.X.MErr(ID) = 0#
        BDT.X.OutV(ID) = 100#
        BDT.X.ImpRef(ID) = ""
        BDT.X.ExpTag(ID) = ""

        ID = 2
        BDT.X.ID(ID) = Msg(517, 0)   'VoidFrac
        BDT.X.Desc(ID) = Msg(518) 'Void Fraction
        BDT.X.Tp(ID) = ValTP.f
        BDT.X.InV(ID) = 0#
        BDT.X.MErr(ID) = 0#
        BDT.X.OutV(ID) = 0#
        BDT.X.ImpRef(ID) = ""
        BDT.X.ExpTag(ID) = ""
    End Sub

    Public Sub DelDataSource(ByVal SrcPos As Integer)
        Dim i As Integer
        ' Positions of zero or below are ignored; a valid position is 1 to `src.n`.
        If (SrcPos < 1) Then Exit Sub
        ' Each later row moves down one slot, overwriting the deleted one. For example, with `n` =
        ' 4, deleting 2 copies row 3 into 2 and row 4 into 3, and the count then drops to 3.
        ' Deleting the last row runs no iterations and only lowers the count.
        For i = SrcPos To src.n - 1
            src.ID(i) = src.ID(i + 1)
            src.Cnn(i) = src.Cnn(i + 1)
            src.SRV(i) = src.SRV(i + 1)
            src.USR(i) = src.USR(i + 1)
            src.PSW(i) = src.PSW(i + 1)
            src.VTAB(i) = src.VTAB(i + 1)
            src.TCOL(i) = src.TCOL(i + 1)
            src.DCOL(i) = src.DCOL(i + 1)
            src.VCOL(i) = src.VCOL(i + 1)
            src.UKCOL(i) = src.UKCOL(i + 1)
            src.QCOL(i) = src.QCOL(i + 1)
            src.QVAL(i) = src.QVAL(i + 1)
            src.TTAB(i) = src.TTAB(i + 1)
            src.TCOLT(i) = src.TCOLT(i + 1)
            src.UKCOLT(i) = src.UKCOLT(i + 1)
            src.UCOLT(i) = src.UCOLT(i + 1)
            src.UTAB(i) = src.UTAB(i + 1)
            src.UKCOLU(i) = src.UKCOLU(i + 1)
            src.UCOLU(i) = src.UCOLU(i + 1)
            src.TTP(i) = src.TTP(i + 1)
            src.DTP(i) = src.DTP(i + 1)
            src.VTP(i) = src.VTP(i + 1)
            src.QTP(i) = src.QTP(i + 1)
            src.src(i) = src.src(i + 1)
            src.FMT(i) = src.FMT(i + 1)
            src.BASIS(i) = src.BASIS(i + 1)
            src.STAMP(i) = src.STAMP(i + 1)
            src.TStep(i) = src.TStep(i + 1)
            ' The `Ole`, `Ora` and `Obj` arrays may be unallocated, so they are shifted only when
            ' present. Each failure flag moves together with its connection.
            If (src.Ole IsNot Nothing) Then
                src.Ole(i) = src.Ole(i + 1)
                src.OleFailed(i) = src.OleFailed(i + 1)
            End If
            If (src.Ora IsNot Nothing) Then
                src.Ora(i) = src.Ora(i + 1)
                src.OraFailed(i) = src.OraFailed(i + 1)
            End If
            If (src.Obj IsNot Nothing) Then src.Obj(i) = src.Obj(i + 1)
            src.ds(i) = src.ds(i + 1)
            src.dsf(i) = src.dsf(i + 1)
            src.rf(i) = src.rf(i + 1)
        Next i
        ' The count drops only after the shift, and `UpdateArrays` runs after that.
        src.n = src.n - 1
        Call UpdateArrays()
    End Sub

    ''' <summary>
    ''' `IdxS` selects the source whose ID, type, format, basis, table and column are copied into a
    ''' new target at the end of `TRG`.
    ''' </summary>
    Public Sub AddDataTarget(ByVal IdxS As Integer)
        Dim IDX As Integer
        ' Raising `TRG.n` and calling `UpdateArrays` come before the writes at the new index
        ' `TRG.n`.
        TRG.n = TRG.n + 1
        Call UpdateArrays()
        IDX = TRG.n
        TRG.ID(IDX) = src.ID(IdxS)
        TRG.TRG(IDX) = src.src(IdxS)
        TRG.FMT(IDX) = src.FMT(IdxS)
        TRG.BASIS(IDX) = src.BASIS(IdxS)
        TRG.VTAB(IDX) = src.VTAB(IdxS)
        TRG.VCOL(IDX) = src.VCOL(IdxS)
        ' The remaining per-target fields are filled only by `TargetDefaults`, so a new target
        ' always starts from the same defaults.
        Call TargetDefaults(IDX)
    End Sub

    ''' <summary>
    ''' Resets one target's formatting fields at `IdxT`. Variable-kind fields take the matching
    ''' `VarTP` members, and the letter markers, delimiters, prefixes and CSV text get fixed values.
    ''' `AddDataTarget` calls this after copying the source fields.
    ''' </summary>
    Public Sub TargetDefaults(ByVal IdxT As Integer)
        TRG.MF(IdxT) = "F"
        TRG.C(IdxT) = VarTP.C
        TRG.HF(IdxT) = VarTP.H
        TRG.M(IdxT) = VarTP.M
        TRG.T(IdxT) = VarTP.T
        TRG.P(IdxT) = VarTP.P
        TRG.X(IdxT) = VarTP.X
        TRG.Eps(IdxT) = "E"
        TRG.A(IdxT) = VarTP.V
        TRG.HTC(IdxT) = VarTP.HTC
        TRG.Q(IdxT) = VarTP.Q
        TRG.Re(IdxT) = VarTP.Re
        TRG.QMIN(IdxT) = VarTP.QMIN
        TRG.Delim(IdxT) = ":"
        TRG.PREF(IdxT) = 0
        TRG.Msrd(IdxT) = "M"
        TRG.CALC(IdxT) = "C"
        TRG.AbsErr(IdxT) = "E"
        TRG.DELIM2(IdxT) = "."
        TRG.PREF2(IdxT) = 1
        TRG.CSV(IdxT) = ""
    End Sub

    Public Sub DelDataTarget(ByVal TrgPos As Integer)
        Dim i As Integer
        ' Positions below 1 are ignored. The shift works the same way as in `DelDataSource`: each
        ' later target moves down one slot, then `TRG.n` is lowered and `UpdateArrays` runs.
        If (TrgPos < 1) Then Exit Sub
        For i = TrgPos To TRG.n - 1
            TRG.ID(i) = TRG.ID(i + 1)
            TRG.VTAB(i) = TRG.VTAB(i + 1)
            TRG.VSIZE(i) = TRG.VSIZE(i + 1)
            TRG.MF(i) = TRG.MF(i + 1)
            TRG.C(i) = TRG.C(i + 1)
            TRG.HF(i) = TRG.HF(i + 1)
            TRG.M(i) = TRG.M(i + 1)
            TRG.T(i) = TRG.T(i + 1)
            TRG.P(i) = TRG.P(i + 1)
            TRG.X(i) = TRG.X(i + 1)
            TRG.Eps(i) = TRG.Eps(i + 1)
            TRG.A(i) = TRG.A(i + 1)
            TRG.HTC(i) = TRG.HTC(i + 1)
            TRG.Q(i) = TRG.Q(i + 1)
            TRG.Re(i) = TRG.Re(i + 1)
            TRG.QMIN(i) = TRG.QMIN(i + 1)
            TRG.Delim(i) = TRG.Delim(i + 1)
            TRG.PREF(i) = TRG.PREF(i + 1)
            TRG.Msrd(i) = TRG.Msrd(i + 1)
            TRG.CALC(i) = TRG.CALC(i + 1)
            TRG.AbsErr(i) = TRG.AbsErr(i + 1)
            TRG.DELIM2(i) = TRG.DELIM2(i + 1)
            TRG.PREF2(i) = TRG.PREF2(i + 1)
            ' The type, format, basis and column AddDataTarget took from the source move with the
            ' target; the connection state in src stays indexed by source.
            TRG.TRG(i) = TRG.TRG(i + 1)
            TRG.FMT(i) = TRG.FMT(i + 1)
            TRG.BASIS(i) = TRG.BASIS(i + 1)
            TRG.VCOL(i) = TRG.VCOL(i + 1)
            TRG.CSV(i) = TRG.CSV(i + 1)
        Next
        TRG.n = TRG.n - 1
        Call UpdateArrays()
    End Sub

    'Purpose: deletes value of varID in database FilDB at the time N
    'used in epsi trends
    Public Sub DeleteTrendValue(TrendPos As Integer)
        Dim QTP As String = "", QID As Integer, CID As Integer, wdt As Date
        Dim success As Boolean

        ' Nothing happens when `IsHistPresent("")` is false. When history is present but
        ' `IsHistOpen` is false, the method also returns without deleting.
        If Not IsHistPresent("") Then Exit Sub

        If IsHistOpen() Then
            QTP = TR(TrendPos).QTP
            QID = TR(TrendPos).QID
            CID = TR(TrendPos).CID
            ' A trend of type "S" is keyed by the stream symbol from `GetStrmSymbol(QID)` rather
            ' than by the letter itself.
            If QTP = "S" Then QTP = GetStrmSymbol(QID)
            ' The selected X position of the trend is turned into a date. If that conversion
            ' fails, the user hears `ErrBeep` and no value is deleted.
            wdt = GetWinDateTime(TR(TrendPos).SelX, success)
            If success = False Then
                ErrBeep()
                Exit Sub
            End If
            DeleteHistVarValue(QTP, QID, CID, wdt)
        End If
    End Sub

#Region "List of procedures"

    ''' <summary>
    ''' Lists the ID and description of each `BDT.HNode` node that has a result from `FirstEnStrm`
    ''' above zero and more than one stream counted by `CountNonEnStrm`.
    ''' </summary>
    Public Sub ListOfTurbines(ByRef Array2D As String(,))
        Dim i As Integer
        Dim NodePtr As Integer
        Dim Idx As Integer
        Dim Nfirst As Integer
        Dim n As Integer

        ' The array is first sized to `BDT.Node.n` + 1 rows, an upper bound on the entries that
        ' can qualify, and cut down at the end.
        ReDim Array2D(BDT.Node.n, 1)
        Idx = -1
        For i = 1 To BDT.HNode.n
            NodePtr = BDT.HNode.Node(i)
            Nfirst = 0
            If FirstEnStrm(NodePtr, Nfirst) > 0 Then
                n = CountNonEnStrm(NodePtr)
                If n > 1 Then
                    Idx = Idx + 1
                    Array2D(Idx, 0) = BDT.Node.ID(NodePtr)
                    Array2D(Idx, 1) = BDT.Node.Desc(NodePtr)
                End If
            End If
        Next
        ' With no match the result is one empty row rather than a zero-length array, so callers
        ' can test for emptiness with `Array2D(0, 0) = ""`.
        If Idx < 0 Then
            ReDim Array2D(0, 1)
        Else
            Call RedimPreserveStr2(Array2D, Idx, 1)
        End If
    End Sub

    ''' <summary>
    ''' Fills `Array2D` from `Univ_Array` and keeps only the rows whose ID starts with `strFilter`,
    ''' ignoring case. An empty filter becomes "*", which keeps every row.
    ''' </summary>
    Public Sub ListOfIsentropics(ByVal VarTP As String, ByVal strFilter As String,
                                 ByRef Array2D As String(,))
        Dim i As Integer
        Dim Idx As Integer

        Call Univ_Array(VarTP, Array2D)
        ' `Univ_Array` signals an empty list with a blank first cell, and that list is returned
        ' unchanged.
        If Array2D(0, 0) = "" Then Exit Sub
        ' The filter becomes a `Like` prefix pattern. For example, " ab" turns into "AB*", which
        ' matches "ABC1" but not "XAB".
        strFilter = Trim(UCase(strFilter)) & "*"
        Idx = -1
        For i = 0 To UBound(Array2D)
            If UCase(Array2D(i, 0)) Like strFilter Then
                Idx = Idx + 1
                ' Kept rows are packed toward the top in place. Because `Idx` never exceeds `i`, a
                ' row is never overwritten before it has been read.
                Array2D(Idx, 0) = Array2D(i, 0)
                Array2D(Idx, 1) = Array2D(i, 1)
            End If
        Next
        ' If nothing matches, a single empty row is returned, as in `ListOfTurbines`.
        If Idx < 0 Then
            ReDim Array2D(0, 1)
        Else
            Call RedimPreserveStr2(Array2D, Idx, 1)
        End If
    End Sub

    ''' <summary>
    ''' Always returns six fixed pass labels. Row 0 gets its own description message, and rows 1 to
    ''' 5 share a second one.
    ''' </summary>
    Public Sub ListOfPasses(ByRef Array2D As String(,))
        Dim i As Integer
        Dim MaxPass As Integer

        MaxPass = 5
        ReDim Array2D(MaxPass, 1)
        Array2D(0, 0) = " 1 - 1"
        Array2D(1, 0) = " 1 - 2"
        Array2D(2, 0) = " 2 - 4"
        Array2D(3, 0) = " 3 - 6"
        Array2D(4, 0) = " 4 - 8"
        Array2D(5, 0) = " 5 -10"
        Array2D(0, 1) = Msg(2247)
        For i = 1 To MaxPass
            Array2D(i, 1) = Msg(1632)
        Next i
    End Sub

    ''' <summary>
    ''' Starts `strFullName` with `strCommandLine` only when no process name begins with
    ''' `strProgCapt` and the file exists. It returns True exactly when `strMess` stayed empty, that
    ''' is, when the start was attempted. Otherwise `strMess` holds the reason for the caller to
    ''' show.
    ''' </summary>
    Public Function Run_ExternalExe(ByVal strProgCapt As String, ByVal strFullName As String,
       ByVal strCommandLine As String, ByRef strMess As String) As Boolean
        strMess = ""
        If Not IsProcessRunning(strProgCapt) Then
            If FilePresent(strFullName) Then
                Dim p As New ProcessStartInfo()
                p.FileName = strFullName
                p.Arguments = strCommandLine
                p.WindowStyle = ProcessWindowStyle.Normal
                ' The started process is not awaited or tracked; the function returns as soon as
                ' `Process.Start` does.
                Process.Start(p)
            Else
                strMess = Msg(1392) & " '" & strFullName & "' " & Msg(488) & vbCrLf & vbCrLf
                strMess = strMess & Msg(1394)
            End If
        Else
            strMess = Msg(1392) & " '" & strFullName & "' " & Msg(1395) & vbCrLf
            strMess = strMess & Msg(1391)
            ' Only the already-running case beeps. A missing file just fills `strMess`.
            ErrBeep()
        End If
        Return (strMess = "")
    End Function

    Public Function IsProcessRunning(ByVal name As String) As Boolean
        For Each clsProcess As Process In Process.GetProcesses()
            ' Matching uses a case-sensitive prefix, so the name "calc" also matches a process
            ' named "calculator".
            If clsProcess.ProcessName.StartsWith(name) Then
                Return True
            End If
        Next
        Return False
    End Function
#End Region

#Region "List of functions"
    ''' <summary>
    ''' Returns the heading text for the six variable types "S", "T", "P", "X", "EPS" and "V"; any
    ''' other type gives an empty string. `VarsDesc` always receives the alias form from
    ''' `GetVarsDesc`.
    ''' </summary>
    Public Function GetVarListDesc(ByVal VarTP As String, Optional ByRef VarsDesc As String = "") As String
        Dim strVarDesc As String = ""

        VarsDesc = GetVarsDesc(VarTP, True)
        Select Case VarTP
            Case "S" : strVarDesc = Msg(84) & ": " & Msg(163)  'Stream ;Stream Variables
            Case "T" : strVarDesc = Msg(244) 'Temperature
            Case "P" : strVarDesc = Msg(867) 'Pressure
            Case "X" : strVarDesc = Msg(873) 'Moist/Fract
            Case "EPS" : strVarDesc = Msg(869) 'Wet foot
            Case "V" : strVarDesc = Msg(270) 'Velocity
        End Select
        GetVarListDesc = strVarDesc
    End Function

    'returns a list of variables in the database "source", or in the array
    'i.e. can be used as ComboBox Lists when symbol is choosed from the list
    'or as a description of a variable in the listview
    Public Function GetVarsDesc(ByVal VarTP As String, Optional ByVal blnUseAlias As Boolean = False,
                                Optional ByVal Lang As Integer = -1) As String
        Dim VarsDesc As String = ""

        ' A negative `Lang`, the default, means the current user's language from `USR.Lang`.
        If Lang < 0 Then Lang = USR.Lang
        Select Case VarTP
            Case "S" : VarsDesc = Msg(260, Lang)  'symbol
            Case "T" : VarsDesc = Msg(243, Lang)  'temperature
            Case "P" : VarsDesc = Msg(870, Lang)  'pressure
            Case "X" : VarsDesc = Msg(872, Lang)  'moist/fract
            Case "EPS" : VarsDesc = Msg(868, Lang) 'wet foot
            Case "V" : VarsDesc = Msg(261, Lang)  'velocity
            Case "RE" : VarsDesc = Msg(54, Lang)
            Case "HTC" : VarsDesc = Msg(536, Lang)
            Case "Q" : VarsDesc = Msg(537, Lang) 'heat flow
            Case "IMB" : VarsDesc = Msg(2081, Lang) 'imbalance
            Case "QMIN" : VarsDesc = Msg(556, Lang)
        End Select
        ' With aliases on, only "S" and "QMIN" get different text. Other types keep the
        ' description from the first `Select`.
        If blnUseAlias Then
            Select Case VarTP
                Case "S" : VarsDesc = Msg(877, Lang)
                Case "QMIN" : VarsDesc = Msg(1585, Lang)
                Case Else
            End Select
        End If
        GetVarsDesc = VarsDesc
    End Function

    ''' <summary>
    ''' Splits a packed colour integer with red in the low byte, green in the next and blue above
    ''' them. For example, 66051 gives `Red` 3 (66051 Mod 256), `Green` 2 (258 Mod 256) and `Blue` 1
    ''' (Int(1.007)).
    ''' </summary>
    Public Sub DemountRGB(ByVal MyColor As Integer, ByRef Red As Integer, ByRef Green As Integer, ByRef Blue As Integer)
        Red = MyColor Mod 256
        Green = Int(MyColor / 256) Mod 256
        Blue = Int(MyColor / 65536)
    End Sub

    '20230718
    ''' <summary>
    ''' Transforms a table into object array
    ''' </summary>
    ''' <param name="cnnString">Connection string</param>
    ''' <param name="sqlString">Command</param>
    ''' <returns>object array</returns>
    Public Function TableArray(ByVal cnnString As String, ByVal sqlString As String) As Object(,)
        ' Rows are collected in a list first because the reader does not give the row count until
        ' it has been read to the end.
        Dim data As New List(Of Object())
        Dim columnsCount As Integer = 0
        ' The connection, command and reader are all disposed when the function leaves, so the
        ' returned array holds the only copy of the values.
        Using connection As New OleDb.OleDbConnection(cnnString)
            Using command As New OleDb.OleDbCommand(sqlString, connection)
                connection.Open()
                Using reader As OleDb.OleDbDataReader = command.ExecuteReader()
                    columnsCount = reader.FieldCount
                    While reader.Read()
                        Dim rowValues(columnsCount - 1) As Object
                        reader.GetValues(rowValues)
                        data.Add(rowValues)
                    End While
                End Using
            End Using
        End Using
        Dim rowsCount = data.Count
        ' With zero rows the first dimension has upper bound -1, so the caller gets an empty array
        ' rather than Nothing.
        Dim twoDArray(rowsCount - 1, columnsCount - 1) As Object
        For i = 0 To rowsCount - 1
            For j = 0 To columnsCount - 1
                twoDArray(i, j) = data(i)(j)
            Next
        Next
        Return twoDArray
    End Function

    '20230718
    ''' <summary>
    ''' Transforms a table into object array
    ''' </summary>
    ''' <param name="cmd">OleDbCommand</param>
    ''' <returns>object array</returns>
    Public Function TableArray(ByVal cmd As OleDb.OleDbCommand) As Object(,)
        Dim data As New List(Of Object())
        Dim columnsCount As Integer = 0
        Using reader As OleDb.OleDbDataReader = cmd.ExecuteReader()
            columnsCount = reader.FieldCount
            While reader.Read()
                Dim rowValues(columnsCount - 1) As Object
                reader.GetValues(rowValues)
                data.Add(rowValues)
            End While
        End Using

        Dim rowsCount = data.Count
        Dim twoDArray(rowsCount - 1, columnsCount - 1) As Object
        For i = 0 To rowsCount - 1
            For j = 0 To columnsCount - 1
                twoDArray(i, j) = data(i)(j)
            Next
        Next
        Return twoDArray
    End Function

    '20230718
    ''' <summary>
    ''' Transforms a table into object array
    ''' </summary>
    ''' <param name="cnnString">Connection string</param>
    ''' <param name="sqlString">Command</param>
    ''' <returns>object array</returns>
    Public Function TableArrayQ(ByVal cnnString As String, ByVal sqlString As String) As Object(,)
        Dim dt As New DataTable()
        Using connection As New OleDb.OleDbConnection(cnnString)
            Using command As New OleDb.OleDbCommand(sqlString, connection)
                connection.Open()
                dt.Load(command.ExecuteReader())
            End Using
        End Using
        If dt Is Nothing Then Return Nothing
        Dim rowsCount = dt.Rows.Count
        Dim columnsCount = dt.Columns.Count
        Dim result(rowsCount - 1, columnsCount - 1) As Object

        For i = 0 To rowsCount - 1
            Dim row As Object() = dt.Rows(i).ItemArray
            For j = 0 To columnsCount - 1
                result(i, j) = row(j)
            Next
        Next

        Return result
    End Function

    '20230718
    ''' <summary>
    ''' Transforms a table into object array
    ''' </summary>
    ''' <param name="dt">DataTable</param>
    ''' <returns>object array</returns>
    Public Function TableArrayQ(ByVal dt As DataTable) As Object(,)
        If dt Is Nothing Then Return Nothing
        Dim rowsCount = dt.Rows.Count
        Dim columnsCount = dt.Columns.Count
        Dim result(rowsCount - 1, columnsCount - 1) As Object

        For i = 0 To rowsCount - 1
            Dim row As Object() = dt.Rows(i).ItemArray
            For j = 0 To columnsCount - 1
                result(i, j) = row(j)
            Next
        Next

        Return result
    End Function

    '20240114
    ''' <summary>
    ''' Vyhledá řádek tabulky, v němž je daný text hledaný ve sloupci daného jména nebo ve všech tech názvech sloupců,
    ''' v nichž se hledaný text nachází.
    ''' </summary>
    ''' <param name="Tabulka">Prohledávaná tabulka</param>
    ''' <param name="nazevSloupce">Název sloupce, v němž se bude primárně hledat</param>
    ''' <param name="hledanyText">Hledaný text</param>
    ''' <param name="nalezenySloupec">Název sloupce, ve kterém je daný text nalezen</param>
    ''' <returns>Nalezený řádek. Pokud není nalezen, vrací nic.</returns>
    Public Function NajdiRadekTabulky(ByVal Tabulka As System.Data.DataTable, ByVal nazevSloupce As String,
                              ByVal hledanyText As String, Optional ByRef nalezenySloupec As String = "") As System.Data.DataRow
        nalezenySloupec = ""
        Dim Sloupec As String = nazevSloupce
        Dim radek As System.Data.DataRow = Nothing
        ' Single quotes are doubled so the text can sit inside a quoted literal in a
        ' `DataTable.Select` expression.
        Dim hledanyTextFiltr As String = Replace(hledanyText, "'", "''")

        ' Nejprve hledáme text v daném sloupci
        Dim condition As String = String.Format("{0} = '{1}'", Sloupec, hledanyTextFiltr)
        Dim rows As System.Data.DataRow() = Tabulka.Select(condition)

        ' An exact match in the named column wins, and that column name is reported.
        If rows.Length > 0 Then
            radek = rows(0)
            nalezenySloupec = Sloupec
            Return radek
        Else
            ' Nejprve sestavíme pole s podmínkami pro jednotlivé sloupce
            Dim conditions As New List(Of String)()
            For Each sloupec1 As System.Data.DataColumn In Tabulka.Columns
                ' Each column is converted to text, so the fallback also finds numbers and other
                ' non-string values written as the search text.
                conditions.Add(String.Format("Convert([{0}], 'System.String') = '{1}'", sloupec1.ColumnName, hledanyTextFiltr))
            Next
            Dim condition1 As String = String.Join(" OR ", conditions)

            ' Pokud není nalezen, hledáme jej ve všech ostatních sloupcích
            Dim rows1 As DataRow() = Tabulka.Select(condition1)

            If rows1.Length > 0 Then
                ' Pokud je text nalezen, vezmeme první nalezený řádek
                radek = rows1(0)

                ' A projdeme všechny sloupce tohoto nalezeného řádku, abychom našli ten sloupec, kde se hledaný text nachází
                For Each sloupec1 As DataColumn In Tabulka.Columns
                    ' Reporting the column looks only at string-typed cells and tests for a
                    ' case-insensitive substring. If the match came from a non-string column,
                    ' `nalezenySloupec` stays empty even though a row is returned.
                    If (TypeOf radek(sloupec1) Is String) AndAlso (CType(radek(sloupec1), String).IndexOf(hledanyText,
                                                                  StringComparison.CurrentCultureIgnoreCase) >= 0) Then
                        nalezenySloupec = sloupec1.ColumnName
                        Exit For
                    End If
                Next

                Return radek
            Else
                ' `radek` is still Nothing here, so no match gives Nothing and an empty
                ' `nalezenySloupec`.
                Return radek
            End If
        End If
    End Function
#End Region

End Module
End Namespace
