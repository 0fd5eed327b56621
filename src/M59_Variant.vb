' Keeps "variants" of a task: sets of per-variable overrides stored in the variants database held
' in VDB. Each variant has one VARIANTS row (ID, description, VPARAM) and one VARIANTS2 row for
' each variable whose value type, error or value differs from the original task. Saving compares
' the live BDT against BDT_Base, deletes the variant's old VARIANTS2 rows and writes only the
' differing variables. Applying clones BDT_Base into BDT and replays the stored rows onto it,
' checking each stored name against the current position so that stale rows are logged instead of
' applied. The X-suffixed helpers read or write one field of a given TypeBDT by variable-type
' code, while ExportCFG_To and ExportCFG_From move per-variant export tags between BDT and an
' "@V<VID>.EXP" file beside the task. VDB is shared module state: the read routines return empty
' results when IsVariOpen fails, and several of them reuse VDB.Sql and VDB.Rst as scratch.
Namespace Torlafen.Net
Module M59_Variant

    ''' <summary>
    ''' Table names used when SQL builders are given a table (single-row deletion, history updates)
    ''' and by SaveVari2's bulk insert; ClearVariValues, IsVariantsRead, IsVari2Read and GetVari2Ds
    ''' spell VARIANTS and VARIANTS2 literally, so a rename has to change those strings as well.
    ''' </summary>
    Public Const G_TabVar As String = "VARIANTS"
    Public Const G_TabVar2 As String = "VARIANTS2"

    ''' <summary>
    ''' Column names of the VARIANTS table; GetVariCols and IsVariantsRead repeat the same three
    ''' names as literals, in this order.
    ''' </summary>
    Public Const fldVID As String = "VID" '         Long
    Public Const fldVDESC As String = "VDESC" '     Text
    Public Const fldVPARAM As String = "VPARAM"  'Long

    ''' <summary>
    ''' Single shared handle on the variants database; every query and update in this module runs on
    ''' VDB.Dbs, and IsVariantDeleted and CloseVariants reset its flags.
    ''' </summary>
    Public VDB As TypeVDB
    Public VDB_Init As TypeVDB

    ''' <summary>
    ''' Dbs is the connection and Rst a DataSet used as scratch by reads, which set it back to
    ''' Nothing afterwards. Sql holds the text of the last query built by the readers, and Present
    ''' and Opened are flags that CloseVariants clears.
    ''' </summary>
    Public Structure TypeVDB
        'Variants
        Dim Dbs As System.Data.OleDb.OleDbConnection
        Dim Rst As System.Data.DataSet
        Dim Sql As String
        Dim Present As Boolean
        Dim Opened As Boolean
    End Structure

    ''' <summary>
    ''' Prunes the stored rows of variant VID. A row is deleted when its variable no longer resolves
    ''' to the stored position, or when it repeats the original task (same value type, or for a UDE
    ''' the same used status). Afterwards VVAL is set to null on every remaining row of the variant.
    ''' The column positions read below follow the layout returned by Variant2Array.
    ''' </summary>
    Public Sub ClearVariValues(ByVal VID As Integer)
        Dim i As Integer, nVari2 As Integer
        Dim ValTP As String, Tag As String
        Dim MType As String
        Dim QType As String
        Dim vCID As Integer, vQID As Integer, VarPos As Integer
        Dim nUde As Double
        Dim aUde As Integer, bUde As Integer

        'define the values that are in VARIANTS2-TAB to change the values of variables
        Dim VariUsed2D(,) As String = New String(-1, -1) {}

        ' Variant2Array first resets the array to one empty cell, so a closed database or a
        ' variant without rows ends the sub at the next check without touching the database.
        Variant2Array(VID, VariUsed2D)

        'check whether we found variables
        If VariUsed2D(0, 0) = "" Then Exit Sub

        ' Upper bound of the row dimension; each row is one stored variable of the variant.
        nVari2 = UBound(VariUsed2D, 1)

        For i = 0 To nVari2
            ' Column 8 holds the variable name, which GetVarPos turns into the variable's current
            ' position so that renumbered or removed variables can be detected.
            Tag = VariUsed2D(i, 8)

            'variables
            QType = VariUsed2D(i, 1)
            MType = VariUsed2D(i, 5)
            vQID = Val(VariUsed2D(i, 2))
            vCID = Val(VariUsed2D(i, 3))

            'get position of variables
            VarPos = GetVarPos(QType, Tag, "")

            ' The row is judged only when the name still maps to the stored QID and the stored CID
            ' does not exceed BDT.C.n. For example, a row stored with QID 4 whose name now
            ' resolves to 5 falls to the Else branch, where it is deleted and logged.
            If vQID = VarPos And vCID <= BDT.C.n Then
                'get the actual value of variable in original task:
                ValTP = GetValTypeX(QType, vQID, vCID, BDT_Base)

                'get new value from variant:
                If QType = "UDE" Then
                    ' For a UDE the comparison is between used statuses. The base status from
                    ' BDT_Base, cast to Integer, replaces ValTP, and the stored status from column
                    ' 6 replaces MType; both are formatted with Trim(Str()) so they compare as
                    ' plain digits. Base 2 and stored "2" give "2" = "2", so the row is deleted.
                    nUde = GetVarInpValueX(QType, vQID, vCID, BDT_Base)
                    aUde = Val(VariUsed2D(i, 6))
                    bUde = CInt(nUde)
                    MType = Trim(Str(aUde))
                    ValTP = Trim(Str(bUde))
                End If

                ' Equal means the row changes nothing relative to the original task, so keeping it
                ' would only add work when the variant is applied.
                If MType = ValTP Then
                    'can be deleted this value from database of variant, because it is same as in original task
                    DeleteVariantVariable2(VID, QType, vQID, vCID)
                End If

            Else
                'variables from variant-tab2 are not same with the same database of original task
                'it is because some variables disappear in the meantime

                'delete these variables from db of variant
                DeleteVariantVariable2(VID, QType, vQID, vCID)

                ' The log entry names the variant, type, name, stored value type and positions of
                ' the dropped row, so the discarded variable can be traced afterwards.
                Dim LogMsg As String = "QID/CID: " & Msg(514, -1)
                LogMsg = LogMsg & " ... "
                LogMsg = LogMsg & "VID=" & VID.ToString.Trim & ","
                LogMsg = LogMsg & "QTP=" & QType & ","
                LogMsg = LogMsg & "QNM=" & Tag & ","
                LogMsg = LogMsg & "MTP=" & MType & ","
                LogMsg = LogMsg & "QID=" & vQID.ToString.Trim & ","
                LogMsg = LogMsg & "CID=" & vCID.ToString.Trim & " "

                AppendToFile(RF.LOG, LogMsg) 'log file
            End If
        Next i

        'delete all these values from variants-db (including stream and component stream)
        'it means that database of variants contains as default the same initial values of original task
        'variants only change these values into some other - suggested and checked - values

        Dim sSql2 As String = "UPDATE VARIANTS2 SET VVAL = null WHERE VID = " & Str(VID) & " "

        ' Runs after the loop, so it touches only rows that survived the pruning; it clears VVAL
        ' alone, leaving value type, error and name columns in place, and the result of ExecuteDML
        ' is ignored.
        If Not ExecuteDML(VDB.Dbs, sSql2, True) Then 'delete values of variants in vari-db
        End If

    End Sub

    ''' <summary>
    ''' Calls ClearVariValues for every variant ID listed by VariantsArray, taking the ID from
    ''' column 0 of each row; nothing happens when the list is empty.
    ''' </summary>
    Public Sub ClearValuesInAllVariants()
        Dim i As Integer, nvari As Integer, xVID As Integer

        Dim AllVari2D As String(,) = New String(-1, -1) {}

        VariantsArray(AllVari2D)

        ' VariantsArray starts from a (0, 2) array, so an empty first cell means no variants were
        ' read.
        If String.IsNullOrEmpty(AllVari2D(0, 0)) Then Exit Sub

        nvari = UBound(AllVari2D, 1)

        For i = 0 To nvari
            xVID = Val(AllVari2D(i, 0))

            'delete all values from vari2db for this var
            ClearVariValues(xVID)
        Next i

    End Sub

    ''' <summary>
    ''' Has no statements; a call leaves database and task state unchanged.
    ''' </summary>
    Public Sub ClearVariants()
    End Sub

    ''' <summary>
    ''' Builds Same2D with one row per match, in columns VID, type, name, unit, base value type and
    ''' variant value type. Matches are the task variables in BaseArr (rows from 1; columns 0 to 3
    ''' hold type, name, unit and value type) that appear with the same identity in a variant's
    ''' VARIANTS2 rows, followed per variant by UDE rows whose stored status equals the live one.
    ''' Row 0 stays empty as a header slot, which SameToExcel removes before export.
    ''' </summary>
    Public Sub VariantsAsBase(ByVal BaseArr As Object(,), ByRef Same2D As String(,))
        'read all valid variables here in double 2 dim array

        Dim i As Integer, j As Integer, k As Integer, n As Integer
        Dim VariType As String, VariName As String, VariUnit As String, VariValType As String
        Dim CompTyp As String, VariName2 As String, VariValType2 As String
        Dim VarIOK As Boolean
        Dim VID As Integer, QID As Integer, CID As Integer, CompID As Integer, nQID As Integer, nCID As Integer
        Dim nBase As Integer, MaxVari As Integer

        Dim VariUsed2D(,) As String = New String(-1, -1) {}

        ' Same2D is valid before any early exit: a one-row, six-column array that callers such as
        ' SameToExcel treat as "no rows".
        Same2D = New String(0, 5) {}

        ' ProvideParams is asked to fill BaseArr when IsArrayOK rejects it; any nonzero result
        ' ends the routine with the empty Same2D.
        If Not IsArrayOK(BaseArr) Then
            If ProvideParams(BaseArr) <> 0 Then Exit Sub
        End If

        'read all variants
        Dim Vari2D(,) As String = New String(-1, -1) {}
        VariantsArray(Vari2D)

        If Vari2D(0, 0) = "" Then Exit Sub 'no variants

        nBase = UBound(BaseArr, 1)
        ' Sized to the task variable count plus the header row before matching, grown when more rows
        ' match, then trimmed to n rows at the end.
        ReDim Same2D(nBase + 1, UBound(Same2D, 2))

        n = 0

        For i = 0 To UBound(Vari2D, 1)  'for all variants

            VID = Val(Vari2D(i, 0))

            ' With an empty type filter IsVari2Read returns all rows of the variant; when it
            ' returns False the variant contributes nothing.
            VarIOK = IsVari2Read(VID, 0, 0, "", VariUsed2D)

            If VarIOK Then

                For j = 1 To nBase

                    VariType = BaseArr(j, 0)
                    VariName = BaseArr(j, 1)
                    VariUnit = BaseArr(j, 2)
                    VariValType = BaseArr(j, 3)

                    ' nQID 0 marks a variable that cannot be matched; the inner loop exits at once
                    ' for it, which is how GD and QMIN rows are skipped after the jump to Nxt.
                    nQID = 0 : nCID = 0

                    If VariType = "GD" Then
                        GoTo Nxt

                    ElseIf VariType = "QMIN" Then
                        GoTo Nxt

                    ElseIf VariType = "C" Then
                        ' Component names have the form "component<stream>". Prefixing "[" lets
                        ' GetSubstring take the text between "[" and "<" as the component, while
                        ' the text inside "<" and ">" is the stream. For "H2O<S3>", s1 is "H2O"
                        ' and CompType is "S3", so nQID becomes the index of stream S3 and nCID
                        ' the index of component H2O.
                        Dim CompName As String = "[" & VariName
                        Dim sLeft As String = "["
                        Dim sRight As String = "<"
                        Dim s1 As String = Trim(GetSubstring(CompName, sLeft, sRight, 0, 0))
                        Dim CompType As String = Trim(GetSubstring(VariName, "<", ">", 0, 0))
                        nQID = GetVariableIdx("S", CompType)
                        nCID = GetVariableIdx("C", s1)

                    Else
                        ' Non-component variables are looked up by type and name, with no
                        ' component index.
                        nQID = GetVariableIdx(VariType, VariName)
                        nCID = 0

                    End If

Nxt:
                    ' Recomputed for every task variable, although VariUsed2D does not change
                    ' inside the j loop.
                    MaxVari = UBound(VariUsed2D, 1)

                    For k = 0 To MaxVari
                        If nQID = 0 Then Exit For

                        'analyze all variables used in this variant
                        QID = Val(VariUsed2D(k, 0))
                        CompTyp = VariUsed2D(k, 1)
                        CID = Val(VariUsed2D(k, 2))
                        VariName2 = VariUsed2D(k, 3)
                        CompID = Val(VariUsed2D(k, 4))
                        VariValType2 = VariUsed2D(k, 7)

                        ' A row counts as the same variable only when all five tests pass: column
                        ' 0 equals VID, the types are equal, the positions agree (column 2 against
                        ' nQID, column 4 against nCID), the names are equal and the value types
                        ' are equal.
                        If VID = QID Then
                            If VariType = CompTyp Then
                                If nQID = CID And nCID = CompID Then
                                    If VariName = VariName2 Then
                                        If VariValType = VariValType2 Then
                                            n = n + 1
                                            ' RedimPreserveStr2 grows only the row dimension; the
                                            ' column count stays at six.
                                            If n > UBound(Same2D, 1) Then RedimPreserveStr2(Same2D, n, UBound(Same2D, 2))
                                            Same2D(n, 0) = Vari2D(i, 0)
                                            Same2D(n, 1) = CompTyp
                                            Same2D(n, 2) = VariName
                                            Same2D(n, 3) = VariUnit
                                            Same2D(n, 4) = VariValType
                                            Same2D(n, 5) = VariValType2
                                        End If
                                    End If
                                End If
                            End If

                        End If
                    Next k

                Next j

                ' Second pass over the same rows for UDEs. Column 2 gives the UDE position and
                ' column 8 the stored status, and a row is added only when that status equals
                ' BDT.UDE.Used at that position, with YesNoUDE text in both value-type columns.
                ' MaxVari is the bound left by the j loop.
                For k = 0 To MaxVari

                    If VariUsed2D(k, 1) = "UDE" Then
                        nQID = Val(VariUsed2D(k, 2))
                        nCID = Val(VariUsed2D(k, 8))

                        If nCID = BDT.UDE.Used(nQID) Then

                            n = n + 1
                            If n > UBound(Same2D, 1) Then RedimPreserveStr2(Same2D, n, UBound(Same2D, 2))

                            Same2D(n, 0) = Vari2D(i, 0)
                            Same2D(n, 1) = VariUsed2D(k, 1)
                            Same2D(n, 2) = BDT.UDE.ID(nQID)
                            Same2D(n, 3) = BDT.UDE.Desc(nQID)
                            Same2D(n, 4) = YesNoUDE(nQID)
                            Same2D(n, 5) = YesNoUDE(nQID)

                        End If
                    End If

                Next k

            End If


        Next i

        ' Final size: with no matches a single empty row (UBound 0), otherwise rows 0 to n, so
        ' UBound(Same2D, 1) equals the match count.
        If n = 0 Then
            ReDim Same2D(0, UBound(Same2D, 2))
        Else
            RedimPreserveStr2(Same2D, n, UBound(Same2D, 2))
        End If

    End Sub

    ''' <summary>
    ''' Turns a UDE used status into one of two message texts: -1 and 2 give message 1686, 0 and 1
    ''' give message 1687, and 3 or any other status gives an empty string.
    ''' </summary>
    Public Function YesNoUDE(ByVal UdePos As Integer) As String
        Dim Ret As String = ""

        Select Case BDT.UDE.Used(UdePos)
            Case -1, 2
                Ret = Msg(1686, -1) 'Check NO
            Case 0, 1
                Ret = Msg(1687, -1) 'Check YES
            Case 3
        End Select

        Return Ret

    End Function

    ''' <summary>
    ''' Exports Same2D as one text-formatted sheet to the user print folder. The empty header row is
    ''' removed, the rest is transposed into G_Exc.Arr, and the headings are supplied separately.
    ''' Nothing is written when Same2D has only its header row.
    ''' </summary>
    Public Sub SameToExcel(Same2D As String(,))
        Dim i As Integer, ncx As Integer

        If UBound(Same2D, 1) = 0 Then Exit Sub

        G_Exc.PathXLS = PathTo.UserPrint
        If G_Exc.PathXLS = "" Then G_Exc.PathXLS = PathTo.User

        Dim ErrTitle1 As String
        ErrTitle1 = Msg(808, -1) + " Some variables disappear from the database of variants:"
        ErrTitle1 = UCase(ErrTitle1)

        Dim WsTitle As String
        WsTitle = Msg(2051, -1)

        ' ncx is the column count, 6 for arrays built by VariantsAsBase. Hdr and ColFmt run from 0
        ' to ncx; index 0 stays unused and indexes 1 to 6 line up with Same2D columns 0 to 5.
        ncx = UBound(Same2D, 2) + 1

        Dim Hdr(ncx) As String
        Dim ColFmt(ncx) As String

        Hdr(1) = "Var #"
        Hdr(2) = Msg(121, -1)
        Hdr(3) = Msg(781, -1)
        Hdr(4) = Msg(124, -1)
        Hdr(5) = Msg(12, -1)
        Hdr(6) = Msg(2051, -1)
        For i = 1 To ncx
            ' "@" is Excel's text number format, so IDs and value-type codes are not reinterpreted
            ' as numbers.
            ColFmt(i) = "@"
        Next

        ' Removes row 0 (the empty slot VariantsAsBase keeps) before transposing, so the sheet
        ' starts with data.
        DelRowsArray2D(Same2D, 0, 1) 'delete header

        G_Exc.Arr = GetTranspArray(Same2D)

        PrepareExcelPath("PRINT")

        ' One sheet: title, sheet name, heading row, formats and data are each passed as
        ' one-element arrays; the final 7 is passed through unchanged.
        SaveExcelSheets(Nothing, New String() {ErrTitle1}, New String() {WsTitle}, New String()() {Hdr}, New String()() {ColFmt}, New String()(,) {G_Exc.Arr}, 7)

    End Sub

    ''' <summary>
    ''' Lists the variables of variant VID that differ from BDT_Base. DiffArr2D is oriented (field,
    ''' row): 0 display ID, 1 description, 2 base value type, 3 base error (measured only), 4
    ''' variant value type, 5 variant error, 6 group code, 7 base value, 8 variant value. Rows are
    ''' filled from 0, and the array is trimmed to the rows used.
    ''' </summary>
    Public Sub Variant2Diff(ByVal VID As Integer, ByRef DiffArr2D As String(,))
        Dim i As Integer, nonz As Integer
        Dim QType As String, QID As Integer, CID As Integer
        Dim AppVariUnit As String, ValType As String, VarVal As Double, VarError As Double
        Dim VariUnit As String, VariValType As String, VariVal As String, VariError As String, VariVal2 As String
        Dim AppVariVal_S As String, AppVariError_S As String
        Dim HasDiff As Boolean
        Dim AppVariantsDbl As Double, AppVariVal As Double, AppVariVal2 As Double

        On Error GoTo ErrorHandler

        Dim VariUsed2D(,) As String = New String(-1, -1) {}

        Variant2Array(VID, VariUsed2D)

        ' Pre-sized to one column per stored row, the most that can differ; nonz is the last
        ' filled column, and -1 means none yet.
        ReDim DiffArr2D(8, UBound(VariUsed2D, 1))
        nonz = -1

        For i = 0 To UBound(VariUsed2D, 1)  'for all variables

            ' Variant2Array leaves a (0, 0) array when nothing was read; its second bound of 0
            ' ends the loop before the empty row is examined.
            If UBound(VariUsed2D, 2) = 0 Then Exit For

            QType = VariUsed2D(i, 1)
            QID = Val(VariUsed2D(i, 2))
            CID = Val(VariUsed2D(i, 3))

            ' Base-task side: unit, value type, input value and error, all taken from BDT_Base.
            AppVariUnit = GetVarUnitX(QType, QID, BDT_Base)      'variables in actual app
            ValType = GetValTypeX(QType, QID, CID, BDT_Base)
            VarVal = GetVarInpValueX(QType, QID, CID, BDT_Base)
            VarError = GetVarErrorX(QType, QID, CID, BDT_Base)

            ' Variant side, read from fixed columns of the stored row.
            VariUnit = VariUsed2D(i, 4)             'variables in variant
            VariValType = VariUsed2D(i, 5)
            VariVal = VariUsed2D(i, 6)
            VariError = VariUsed2D(i, 7)
            VariVal2 = VariUsed2D(i, 10)

            AppVariVal_S = Str(VarVal)
            AppVariError_S = ""

            ' The base error is reported only for measured variables; for other types column 3
            ' stays empty.
            If ValType = ValTP.M Then
                AppVariError_S = Str(VarError)
            End If

            HasDiff = False
            ' Differing value types make the row a difference. For UDE the test below replaces
            ' this result whenever the stored value parses.
            If ValType <> VariValType Then '1 = difference
                HasDiff = True
            End If

            'Value change in factor
            If QType = "UDE" Then

                ' For UDE the stored value is the used status. Both sides are cast to Integer and
                ' compared, so base 1 against stored "2" gives HasDiff True, while an unparsable
                ' stored value keeps the value-type result.
                If IsAppDbl(VariVal, AppVariantsDbl) Then
                    HasDiff = Not (CInt(VarVal) = CInt(AppVariantsDbl))
                End If

            Else

                ' Measured variables are checked on error and value, fixed ones on value only;
                ' other value types are judged by the value-type test alone.
                If VariValType = ValTP.M Then

                    ' Column 7 holds the stored error; it is compared with the base error only
                    ' when it parses as a number.
                    If IsAppDbl(VariError, AppVariVal) Then

                        ' A positive stored error recorded in another unit is first converted into
                        ' the task unit, so equal errors in different units are not reported.
                        If AppVariVal > 0 And AppVariUnit <> VariUnit Then
                            AppVariVal = RecalcToTaskUnits(QType, VariUnit, AppVariVal, QID)
                        End If

                        ' Any nonzero difference in error, or a base value type that is not
                        ' measured, marks the row.
                        If IsNonZero(VarError - AppVariVal) Or ValType <> ValTP.M Then
                            HasDiff = True
                        End If

                    End If

                    ' Column 10 (VVAL) is the stored value override; an empty or unparsable cell
                    ' adds no difference.
                    If IsAppDbl(VariVal2, AppVariVal2) Then
                        If IsNonZero(VarVal - AppVariVal2) Then
                            HasDiff = True
                        End If
                    End If

                ElseIf VariValType = ValTP.f Then

                    If IsAppDbl(VariVal2, AppVariVal2) Then
                        If IsNonZero(VarVal - AppVariVal2) Then
                            HasDiff = True
                        End If
                    End If

                End If

            End If

            If HasDiff Then

                nonz = nonz + 1

                ' Plain variables get their own ID; component variables get
                ' "componentID<streamID>", the same form VariantsAsBase parses.
                If CID = 0 Then
                    DiffArr2D(0, nonz) = GetVarID(QType, QID, 0)
                Else
                    DiffArr2D(0, nonz) = GetVarID(QType, 0, CID) + "<" + GetVarID("S", QID, 0) + ">"
                End If

                DiffArr2D(1, nonz) = GetVarDesc(QType, QID, CID)

                DiffArr2D(2, nonz) = ValType

                DiffArr2D(3, nonz) = AppVariError_S

                DiffArr2D(4, nonz) = VariValType

                DiffArr2D(5, nonz) = VariError

                ' Group code: stream-type variables are grouped as "S", and everything else by its
                ' own type.
                If QType = "S" Or QType = "MF" Or QType = "HF" Or QType = "M" Then
                    DiffArr2D(6, nonz) = "S"

                ElseIf QType = "UDE" Then 'user defined equations
                    ' UDE rows show message texts instead of value types: status 1 or below gives
                    ' message 1686 and higher statuses give message 1687, for the base status in
                    ' column 2 and the stored status in column 4.
                    DiffArr2D(2, nonz) = IIf(CInt(VarVal) <= 1, Msg(1686, -1), Msg(1687, -1)).ToString  'check yes-no
                    DiffArr2D(4, nonz) = IIf(CInt(AppVariantsDbl) <= 1, Msg(1686, -1), Msg(1687, -1)).ToString 'check yes-no
                    ' An empty stored VVAL is replaced by the stored status, so column 8 is never
                    ' blank for a UDE row.
                    If VariVal2 = "" Then VariVal2 = Str(CInt(AppVariantsDbl))
                    DiffArr2D(6, nonz) = QType
                Else
                    DiffArr2D(6, nonz) = QType
                End If

                DiffArr2D(7, nonz) = Str(VarVal)
                DiffArr2D(8, nonz) = VariVal2

            End If

        Next i 'Vari #

        'no difference found:
        If nonz < 0 Then

            ' No differences leaves a single empty column (8, 0); otherwise only the filled
            ' columns are kept.
            ReDim DiffArr2D(8, 0)

        Else
            ReDim Preserve DiffArr2D(8, nonz)

        End If

' Reached on normal completion as well; ErrBeep runs only when an error was raised, and DiffArr2D
' then keeps whatever had been filled so far.
ErrorHandler:

        If Err.Number > 0 Then
            ErrBeep()
        End If

    End Sub

    ''' <summary>
    ''' Returns the highest VID in VARIANTS. The result is 0 with blnSuccess False when the database
    ''' is closed or the query fails; otherwise it is Val of the returned text, so an empty table
    ''' also yields 0.
    ''' </summary>
    Public Function GetMaxVariantID(Optional ByRef blnSuccess As Boolean = False) As Integer
        Dim strRst As String
        Dim sSql As String

        blnSuccess = False

        'check whether vari-db is open
        If Not IsVariOpen() Then
            Return 0
        End If

        sSql = GetMaxVariantID_SQL()
        strRst = RetrieveStrValue(VDB.Dbs, sSql, False, blnSuccess)
        ' Exit Function returns the Integer default of 0.
        If Not blnSuccess Then Exit Function

        Return CInt(Val(strRst))

    End Function

    ''' <summary>
    ''' Column list for VARIANTS, in the order VID, VDESC, VPARAM that readers of the variant list
    ''' rely on.
    ''' </summary>
    Public Function GetVariCols() As String
        GetVariCols = "VID,VDESC,VPARAM"
    End Function

    ''' <summary>
    ''' Current VARIANTS2 column list: the ten older columns plus VVAL, giving eleven columns with
    ''' VVAL at index 10, the index that ApplyVariant, Variant2Diff and CopyVari2 read.
    ''' </summary>
    Public Function GetVari2Cols() As String
        GetVari2Cols = GetVari2ColsOld() & ",VVAL"
    End Function

    ''' <summary>
    ''' Column list for tables without VVAL; IsVari2Read and GetVari2Ds fall back to it when
    ''' IsVari2Updated returns False.
    ''' </summary>
    Public Function GetVari2ColsOld() As String
        GetVari2ColsOld = "VID,QTP,QID,QNM,CID,CNM,QUT,MTP,MVAL,MERR"
    End Function

    ''' <summary>
    ''' Fills Array2D with the variant list from GetVariantList_SQL. On a closed database it stays a
    ''' (0, 2) array with an empty first cell, which callers test.
    ''' </summary>
    Public Sub VariantsArray(ByRef Array2D As String(,))
        'read all variants here in 2 dim array

        On Error GoTo ErrorHandler

        ReDim Array2D(0, 2)

        'check whether vari-db is open
        If Not IsVariOpen() Then Exit Sub

        VDB.Sql = GetVariantList_SQL()
        VDB.Rst = GetDataset(VDB.Dbs, VDB.Sql)

        ReadAllCols(VDB.Rst, Array2D)
        ReadArray(VDB.Dbs, VDB.Sql, Array2D, True)

' Reached on success and on error, so the DataSet reference is always dropped.
ErrorHandler:

        VDB.Rst = Nothing

    End Sub

    ''' <summary>
    ''' Turns each row of the variant list into one padded text line. Column values are placed at
    ''' character positions 1, 6 and 50, and the last column's numeric code (0 to 2) is first
    ''' replaced by its label. Arrays are references even when passed ByVal, so the caller's last
    ''' column is overwritten with the label too.
    ''' </summary>
    Public Sub VariantsVector(Array2D(,) As String, ByRef Vector() As String)
        Dim IFrom(2) As Integer
        Dim IValue(2) As String
        Dim Pos(2) As Integer

        ' Labels are indexed by the code stored in the last column; a code outside 0 to 2 raises
        ' an index error.
        IFrom(0) = 0 : IValue(0) = "A(M+G)"
        IFrom(1) = 1 : IValue(1) = "B(M+C)"
        IFrom(2) = 2 : IValue(2) = "C(R+C)"

        ' Start positions of columns 0, 1 and 2, so Array2D must not have more than three columns.
        Pos(0) = 1
        Pos(1) = 6
        Pos(2) = 50

        Dim i As Integer, j As Integer, ValIdx As Integer
        Dim nx As Integer, ny As Integer

        'make an 1-dim vector
        ReDim Vector(0)

        If Not IsArrayOK(Array2D) Then Exit Sub

        If Array2D(0, 0) = "" Then Exit Sub
        nx = UBound(Array2D, 1)
        ny = UBound(Array2D, 2)

        ReDim Vector(nx)
        For i = 0 To nx

            ValIdx = Val(Array2D(i, ny))

            Array2D(i, ny) = IValue(ValIdx)

            ' Mid used as a statement overwrites characters without changing the length, so each
            ' line is built in a 100-space buffer and anything past column 100 is cut. Row {"3",
            ' "Base", "1"} puts "3" at 1, "Base" at 6 and "B(M+C)" at 50, and the trailing spaces
            ' are then trimmed.
            Vector(i) = Space(100)

            For j = 0 To ny

                Mid(Vector(i), Val(Pos(j))) = Array2D(i, j)

            Next j

            Vector(i) = Trim(Vector(i))

        Next

    End Sub

    ''' <summary>
    ''' Chooses the caption for a variant selector. An empty Vari gives the base-case caption ("0",
    ''' five spaces, message 2058) with VariID "0", and a single entry is used directly with the ID
    ''' from Vari2D. Otherwise VariID is looked up in column 0 of Vari2D and the matching line of
    ''' Vari is returned. An ID that is not found keeps the caption passed in, and an empty VariID
    ''' falls back to the base case.
    ''' </summary>
    Public Function GetVariCaption(ByVal VariCaption As String, ByVal Vari2D As String(,), Vari() As String, Optional ByRef VariID As String = "") As String

        If Vari(0) = "" Then
            VariCaption = "0" + Space(5) + Msg(2058, -1)
            VariID = "0"
            Return VariCaption
        End If

        If UBound(Vari, 1) = 0 Then
            VariCaption = Vari(0)
            VariID = Vari2D(0, 0)

        Else
            If VariID <> "" Then

                ' The index found in Vari2D is used directly in Vari, so both must list the
                ' variants in the same order, as VariantsVector produces.
                Dim i As Integer = GetArrayIdx(0, VariID, Vari2D, 0)
                If i > -1 Then VariCaption = Vari(i)
            Else
                VariCaption = "0" + Space(5) + Msg(2058, -1)
                VariID = "0"
            End If
        End If

        Return VariCaption
    End Function

    ''' <summary>
    ''' Reads every VARIANTS2 row of VID through GetVari2Contents_SQL; it leaves a single empty cell
    ''' when the database is closed, and any error is swallowed by the handler.
    ''' </summary>
    Public Sub Variant2Array(ByVal VID As Integer, ByRef Array2D As String(,))
        On Error GoTo ErrorHandler

        ReDim Array2D(0, 0)

        'check whether vari-db is open
        If Not IsVariOpen() Then Exit Sub

        VDB.Sql = GetVari2Contents_SQL(VID)
        ReadArray(VDB.Dbs, VDB.Sql, Array2D, True)

ErrorHandler:

    End Sub

    ''' <summary>
    ''' Removes one task variable from the variant data. Types Q, HTC, RE and QMIN are never
    ''' touched; components use the component SQL builders and all other types use the variable
    ''' builders. Both statements run, and their results are ignored.
    ''' </summary>
    Public Sub DeleteVariantVariable(ByVal QTP As String, ByVal QID As Integer)
        Dim sSql1 As String = ""
        Dim sSql2 As String = ""

        Select Case QTP
            Case "Q", "HTC", "RE", "QMIN"
                Exit Sub
            Case "C"
                sSql1 = GetDeleteVariCompSQL(QTP, QID)
                sSql2 = GetUpdateVariCompSQL(QTP, QID)

            Case Else
                sSql1 = GetDeleteVariVarSQL(QTP, QID)
                sSql2 = GetUpdateVariVarSQL(QTP, QID)

        End Select

        If ExecuteDML(VDB.Dbs, sSql1, True) Then
        End If

        If ExecuteDML(VDB.Dbs, sSql2, True) Then 'delete values of variants in vari-db
        End If

    End Sub

    ''' <summary>
    ''' Deletes the single VARIANTS2 row of variant VID identified by type, QID and CID; the result
    ''' is ignored.
    ''' </summary>
    Public Sub DeleteVariantVariable2(ByVal VID As Integer, ByVal QTP As String, ByVal QID As Integer, ByVal CID As Integer)
        Dim sSql1 As String = GetDeleteVariVar2_SQL(VID, QTP, QID, CID, G_TabVar2)
        If ExecuteDML(VDB.Dbs, sSql1, True) Then
            'delete values of variants in vari-db
        End If

    End Sub

    ''' <summary>
    ''' Marks the variants database as absent and not opened and drops the references held in VDB;
    ''' errors raised along the way are ignored.
    ''' </summary>
    Public Sub CloseVariants()
        On Error Resume Next
        VDB.Present = False
        VDB.Opened = False
        VDB.Rst = Nothing
        VDB.Dbs = Nothing
        On Error Resume Next

    End Sub

    ''' <summary>
    ''' Fills a ComboBox with the variant list, each item a fixed-width line with ID, description
    ''' and parameter; WithBaseCase adds a first item "0", message 2058, "0" for the original task.
    ''' ColCount limits how many list columns are kept, to at most three, because IPos has three
    ''' positions.
    ''' </summary>
    Public Sub FillVariants(ByRef TheList As ComboBox, ByVal ColCount As Integer, Optional ByVal WithBaseCase As Boolean = False)
        Dim i As Integer, j As Integer, Pos As Integer
        Dim Temp As String
        Dim Vari2D As String(,) = New String(-1, -1) {}

        VariantsArray(Vari2D)

        If ColCount < 1 Then ColCount = 1
        ' ReDim Preserve may change only the last dimension, which is the column count here;
        ' columns beyond ColCount are dropped.
        ReDim Preserve Vari2D(UBound(Vari2D, 1), ColCount - 1)

        Dim IPos() As Integer
        ReDim IPos(2)

        IPos(0) = 1
        IPos(1) = 6
        IPos(2) = 56

        Dim ex As Exception, ExErr As String

        ' Items cannot be changed while a DataSource is bound, so the binding is removed before
        ' clearing; any exception is caught and its message ignored.
        Try
            TheList.DataSource = Nothing
            TheList.Items.Clear()
        Catch ex
            ExErr = ex.Message
        End Try

        If WithBaseCase Then

            ' An empty list is not grown; its single empty row is overwritten by the base case,
            ' giving exactly one item.
            If Trim(Vari2D(0, 0)) <> "" Then
                RedimPreserveStr2(Vari2D, UBound(Vari2D, 1) + 1, UBound(Vari2D, 2))
            End If

            ' Rows are shifted down starting from the bottom, so each row is copied before it is
            ' overwritten, which frees row 0.
            For i = UBound(Vari2D, 1) To 1 Step -1
                For j = 0 To UBound(Vari2D, 2)
                    Vari2D(i, j) = Vari2D(i - 1, j)
                Next j
            Next i

            If ColCount > 0 Then Vari2D(0, 0) = "0"
            If ColCount > 1 Then Vari2D(0, 1) = Msg(2058, -1)
            If ColCount > 2 Then Vari2D(0, 2) = "0"
        End If


        For i = 0 To UBound(Vari2D, 1)
            Temp = Space(100)
            For j = 0 To UBound(Vari2D, 2)
                ' For the first and last column, the start moves by 3 minus the digit count of the
                ' position number itself, not of the value. With three columns, column 0 starts at
                ' 1 + 3 - 1 = 3, column 1 at 6 and column 2 at 56 + 3 - 2 = 57, so row {"12",
                ' "Summer", "1"} becomes "  12 Summer" with "1" at position 57.
                Pos = Val(IPos(j))
                If j = 0 Or j = UBound(Vari2D, 2) Then
                    Pos = Pos + 3 - Len(Trim(Pos.ToString))
                End If
                Mid(Temp, Pos) = Vari2D(i, j)
            Next j
            ' Column 1 is overwritten with the whole line after all the row's columns were placed,
            ' and AddArrayItems2 is then given column indexes 1 and 0.
            Vari2D(i, 1) = Temp.TrimEnd()
        Next i

        AddArrayItems2(TheList, Vari2D, 1, 0)


    End Sub

    ''' <summary>
    ''' Reads the description and parameter of one VID from VARIANTS. Both outputs are empty unless
    ''' the read succeeds, and the function returns the success flag, which is False when the
    ''' database is closed.
    ''' </summary>
    Public Function IsVariantsRead(ByVal VID As Integer, ByRef strVDesc As String, ByRef strVParam As String) As Boolean
        Dim strRst0 As String 'first column of record
        Dim blnSuccess As Boolean
        Dim sSql As String

        strRst0 = "" 'first column of record
        strVDesc = ""
        strVParam = ""

        blnSuccess = False

        'check whether vari-db is open
        If Not IsVariOpen() Then
            IsVariantsRead = False 'only return if the DB is not open
            Exit Function
        End If

        sSql = "SELECT VID,VDESC,VPARAM FROM VARIANTS WHERE VID=" & VID & " "
        Retrieve4StrValues_JET(VDB.Dbs, sSql, False, strRst0, strVDesc, strVParam, "", blnSuccess, True)
        IsVariantsRead = blnSuccess

    End Function

    ''' <summary>
    ''' Loads variant VID into the live task. After the header checks it optionally runs
    ''' PrepareVariant, replaces BDT with a fresh clone of BDT_Base, stores the variant's ID,
    ''' description and parameter in BDT.Vari, and replays the VARIANTS2 rows with ApplyVariant.
    ''' Returns True once ApplyVariant has run, whatever its success flag; returns False for VID 0,
    ''' a closed database or a missing VARIANTS row.
    ''' </summary>
    Public Function IsVariantApplied(Optional ByVal Frm As Form = Nothing, Optional ByVal VID As Integer = 0, Optional ByVal ChangeInV As Boolean = False) As Boolean
        Dim bx As Boolean

        On Error GoTo ErrorHandler

        ' 0 is the ID of the original task, which has no variant to apply.
        If VID = 0 Then Return False

        'check whether vari-db is open
        If Not IsVariOpen() Then Return False

        StoreCursor()
        CursorWait2Current()

        MessBar(Frm, Msg(613, -1) & " " & VID & "...", MessBarType.Regular) ' reading task data...

        Dim VDESC As String = "", VParamS As String = "", VPARAM As Integer

        ' When no VARIANTS row can be read, the function ends with its default value of False.
        If Not IsVariantsRead(VID, VDESC, VParamS) Then
            RestoreCursor()
            Exit Function
        End If

        VPARAM = CInt(Val(VParamS))

        'change 3rd params if necessary
        If ChangeInV Then PrepareVariant(VPARAM)

        'start again from the original task
        BDT = CloneObj(BDT_Base)

        ' Set after the clone, since the clone brings BDT_Base's variant fields along.
        BDT.Vari.ID = VID
        BDT.Vari.Desc = VDESC
        BDT.Vari.Param = VPARAM
        BDT.Vari.Updated = False

        ApplyVariant(VID, bx)
        ' Updated is cleared again after ApplyVariant; GetVari2Ds sets it when it reads rows.
        BDT.Vari.Updated = False

        RestoreCursor()
        Return True

' Reached only on error, since the normal path returns above; the function then returns False
' unless Resume_AfterError chooses to resume at the next statement.
ErrorHandler:
        If Err.Number > 0 Then

            CursorDefault2Current()

            If Resume_AfterError(Err.Number, Err.Description, "") Then
                Resume Next
            End If
        End If

        ' In automatic or DLL mode the message bar is left unchanged.
        If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then
            MessBar(Frm, "", MessBarType.Regular)
        End If

        RestoreCursor()

    End Function

    ''' <summary>
    ''' Outputs "" and 0 when the VARIANTS row cannot be read; Val and then CInt turn the stored
    ''' text into the parameter, so a non-numeric value gives 0.
    ''' </summary>
    Public Sub ReadVariParams(ByVal VID As Integer, ByRef VDESC As String, ByRef VParam As Integer)
        Dim strVDesc As String = "" 'VDESC
        Dim strVParamS As String = "" 'VParamS

        VDESC = ""
        VParam = 0

        If IsVariantsRead(VID, strVDesc, strVParamS) Then
            VDESC = strVDesc
            VParam = CInt(Val(strVParamS))
        End If

    End Sub

    ''' <summary>
    ''' For a variant whose VPARAM is 1 or 2, copies column 6 of BaseArr into column 4 and sets it
    ''' as the input value of each task variable. Parameter 1 does so only where MyBDT has value
    ''' type n and MyBDT_S's type is not NN; parameter 2 does so wherever MyBDT_S's type is not NN.
    ''' GD and QMIN rows are never changed.
    ''' </summary>
    Public Sub ValuesForVariant(ByVal VID As Integer, ByVal BaseArr As Object(,), ByRef MyBDT As TypeBDT, ByRef MyBDT_S As TypeBDT)

        Dim Vari2D As String(,)
        Dim i As Integer, j As Integer
        Dim QType As String, VariValTP As String
        Dim VariID As String, VParam As Integer
        Dim ValType As String, NewVal As Double
        Dim VariIOK As Boolean
        Dim VarPos As Integer, CompPos As Integer
        Dim nbx As Integer, nvx As Integer, nvb As Integer
        Dim VDesc As String = ""

        ' VParam receives VPARAM; 0 means nothing is applied.
        ReadVariParams(VID, VDesc, VParam)

        'define certain variables used for VID
        If VParam = 0 Then Exit Sub

        Vari2D = New String(-1, -1) {}
        VariIOK = IsVari2Read(VID, 0, 0, "", Vari2D)
        nvb = VParam

        nbx = UBound(BaseArr, 1)
        nvx = UBound(Vari2D, 1)

        For i = 1 To nbx

            QType = BaseArr(i, 0)
            VariID = BaseArr(i, 1)

            VarPos = 0 : CompPos = 0
            VariIOK = False

            If QType = "GD" Then
                VariIOK = True

            ElseIf QType = "QMIN" Then
                VariIOK = True

            ElseIf QType = "C" Then
                ' Same "component<stream>" parsing as in VariantsAsBase, giving stream and
                ' component positions.
                Dim CompName As String = "[" & VariID
                Dim sLeft As String = "["
                Dim sRight As String = "<"
                Dim s1 As String = Trim(GetSubstring(CompName, sLeft, sRight, 0, 0))
                Dim CompType As String = Trim(GetSubstring(VariID, "<", ">", 0, 0))
                VarPos = GetVariableIdx("S", CompType)
                CompPos = GetVariableIdx("C", s1)

            Else
                VarPos = GetVariableIdx(QType, VariID)
                CompPos = 0

            End If

            For j = 0 To nvx
                Exit For
            Next j


            If Not VariIOK Then

                'actual valtype of variable of actual task
                VariValTP = GetValTypeX(QType, VarPos, CompPos, MyBDT)

                'get valtype of variable in variant-task
                ValType = GetValTypeX(QType, VarPos, CompPos, MyBDT_S)

                Select Case nvb
                    Case 0

                    Case 1
                        'use value only if valtype is n
                        If VariValTP = ValTP.n Then
                            If ValType <> ValTP.NN Then
                                ' BaseArr is an array, so the change to column 4 is visible to the
                                ' caller despite ByVal.
                                BaseArr(i, 4) = BaseArr(i, 6)
                                ' The value is written through SetVarInpValue, which takes no
                                ' TypeBDT, so neither MyBDT nor MyBDT_S is changed here;
                                ' non-numeric text is skipped.
                                If IsAppDbl(BaseArr(i, 4), NewVal) Then SetVarInpValue(QType, VarPos, CompPos, NewVal)
                            End If
                        End If

                    Case 2
                        'use value as given in variant-tab
                        If ValType <> ValTP.NN Then
                            BaseArr(i, 4) = BaseArr(i, 6)
                            If IsAppDbl(BaseArr(i, 4), NewVal) Then SetVarInpValue(QType, VarPos, CompPos, NewVal)
                        End If

                End Select

            End If

        Next i

    End Sub

    ''' <summary>
    ''' Edits the export settings of variant VID. Its EXP file is loaded into BDT and frmExp is
    ''' shown; on OK the settings are written back to the file and the Excel browser is opened. BDT
    ''' is restored from a snapshot after Cancel or an error, and both work modes are restored on
    ''' every path past the type check.
    ''' </summary>
    Public Sub ExportFromVariant(ByVal VID As Integer)

        Dim OldWorkMode As Integer = WorkMode.OMode
        Dim OldWMode As Integer = WorkMode.wMode

        PAR.TabIdx = 0
        ' An empty type from GetAnyForExport ends the routine before anything but PAR has been
        ' changed.
        PAR.VarTP = GetAnyForExport()

        If PAR.VarTP = "" Then Exit Sub

        On Error GoTo ErrorHandler

        ' Snapshot taken before ExportCFG_From overwrites export tags in BDT.
        Dim dxBDT As TypeBDT = CloneObj(BDT)
        Dim btnRet As DialogResult

        ExportCFG_From(VID)

        Dim frmx As New frmExp()

        btnRet = frmx.ShowDialog()
        frmx.Dispose()

        If btnRet = DialogResult.OK Then
            ExportCFG_To(VID)

            BrowseExcel(Nothing, 1)
        End If

ErrorHandler:

        ' btnRet is still DialogResult.None when an error occurs before the dialog, so that path
        ' restores BDT too.
        If btnRet <> DialogResult.OK Or Err.Number <> 0 Then
            BDT = CloneObj(dxBDT) 'prepare reset BD
        End If

        WorkMode.OMode = OldWorkMode
        WorkMode.wMode = OldWMode

    End Sub

    ''' <summary>
    ''' Writes the export tags of all task variables into the variant's EXP file. Each non-empty tag
    ''' goes under a section named after the variable type, keyed by the variable's ID, followed by
    ''' the OUT and OUT2 lists from BDT.OutOfExp and BDT.OutOfExp2. Nothing is written for an
    ''' unnamed task, in DLL mode or without an export target.
    ''' </summary>
    Public Sub ExportCFG_To(ByVal VID As Integer)
        If WRK.JustName = "" Then Exit Sub

        'when filter and target for export are not set, stop
        If TSK.DLLMode Then Exit Sub
        If BDT.ExpTarget = "" Then Exit Sub

        Dim Section As String
        Dim KeyText As String
        Dim i As Integer, j As Integer
        Dim nVari2 As Integer
        Dim QTp As String, CNm As String, QID As Integer, CID As Integer
        Dim vQNm As String, vCNm As String
        Dim n As Integer
        Dim AttName As String
        Dim TaskFile1 As String = WRK.Path & WRK.JustName & "@V" & VID & ".EXP"

        ' The old file is deleted before the target is validated, so an invalid target leaves no
        ' file.
        KillFile(TaskFile1)

        Dim MySrc As Integer, Targ As Integer, Msg As String

        'Find source target numbers. Jump if improper Target.
        '---------------------------------------------------
        MySrc = GetSourceIdx(BDT.ExpTarget)
        Targ = GetTargetIdx(BDT.ExpTarget)

        ' Both the source index and the target index must be 1 or more.
        If Targ < 1 Or MySrc < 1 Then

            If BDT.ExpTarget <> "" Then
                Msg = "Unknown export target"
                Msg = Msg & " " & ChrW(Asc("""")) & BDT.ExpTarget & ChrW(Asc(""""))
            Else
                Msg = "Export target undefined"
            End If

            ShowError(Msg & " !", "ExportCFG_To")
            Exit Sub
        End If

        Dim dBDT As TypeC
        ' BDT.C is replaced by BDTc only while RetrieveVarParams runs, and only when both have the
        ' same component count; dBDT restores it right after.
        dBDT = CloneObj(BDT.C)
        If BDTc.n = BDT.C.n Then BDT.C = CloneObj(BDTc)

        'Define Var & Constraint Variables
        '--------------------------------------
        Dim NamVar() As String, DescVar() As String, ValVar() As Double, TpVar() As String, UntVar() As String
        Dim QMin As Double
        Dim TagIDVar() As String, TagUtVar() As String, TypeVar() As String, IndVar() As String, IndVar2() As String

        ReDim NamVar(0) 'if there is no variable
        n = RetrieveVarParams(NamVar, DescVar, ValVar, TpVar, UntVar, QMin, TagIDVar, TagUtVar, TypeVar, IndVar, IndVar2)

        BDT.C = CloneObj(dBDT)

        'Check Variable presence in Filter & Export Report
        '-------------------------------------------------

        If n <> 0 Then Exit Sub
        ' A nonzero n or an empty first name means there is no variable list, and the file then
        ' gets no variable entries.
        If NamVar(0) = "" Then Exit Sub

        nVari2 = UBound(TagIDVar, 1)

        For i = 0 To nVari2

            QID = CInt(IndVar(i))
            CID = CInt(IndVar2(i))
            CNm = ""
            vCNm = ""
            vQNm = ""
            KeyText = ""

            QTp = TypeVar(i)

            'find export tag for streams etc.
            Select Case QTp

                ' Each case picks the section and the stored export tag for its type; RE/NR, Q and
                ' HTC have no section and instead remember a node or exchanger name used in the
                ' key below.
                Case "S", "MF", "HF", "M"
                    Section = "[STREAMS]"
                    KeyText = BDT.Strm.ExpTag(QID)

                Case "C"
                    Section = "[COMPONENTS]"
                    CNm = GetVarID("S", QID, 0)
                    KeyText = BDT.C.ExpTag(QID, CID)

                Case "T"
                    Section = "[TEMPERATURES]"
                    KeyText = BDT.T.ExpTag(QID)

                Case "P"
                    Section = "[PRESSURES]"
                    KeyText = BDT.P.ExpTag(QID)

                Case "X"
                    KeyText = BDT.X.ExpTag(QID)
                    Section = "[WETNESSES]"

                Case "V"
                    Section = "[AUXILIARIES]"
                    KeyText = BDT.A.ExpTag(QID)

                Case "EPS"
                    Section = "[ROUGHNESSES]"
                    KeyText = BDT.Eps.ExpTag(QID)

                Case "QMIN"
                    Section = "[QMINTAG]"
                    KeyText = BDT.ExpQmin

                Case "RE", "NR"
                    Section = ""
                    vCNm = GetVarID("RN", QID, 0)
                    KeyText = BDT.RNode.ExpTagRE(QID, CID)

                Case "Q"
                    Section = ""
                    vQNm = GetVarID(QTp, QID, 0)
                    KeyText = BDT.Exch.ExpTagQ(QID)

                Case "HTC"
                    Section = ""
                    vQNm = GetVarID(QTp, QID, 0)
                    KeyText = BDT.Exch.ExpTagHTC(QID)

                Case Else
                    Section = ""

            End Select

            ' Strips the brackets, so "[STREAMS]" becomes the section name "STREAMS".
            Section = GetSubstring(Section, "[", "]", 0, 0)

            ' Components append "<streamID>" to the key, while RE/NR and Q/HTC rebuild the key
            ' with GetVarID("NR", ...) and append the remembered name in angle brackets.
            ' ExportCFG_From builds the same keys, so both routines must change together.
            AttName = GetVarID(QTp, QID, CID)

            If CNm <> "" Then AttName = AttName & "<" & CNm & ">"

            If vCNm <> "" Then
                AttName = GetVarID("NR", QID, CID)
                AttName = AttName & "<" & vCNm & ">"
            End If

            If vQNm <> "" Then
                AttName = GetVarID("NR", QID, CID)
                AttName = AttName & "<" & vQNm & ">"
            End If

            ' Empty tags are not written, and CFG_To's result is ignored.
            If KeyText <> "" Then
                If Not CFG_To(TaskFile1, Section, AttName, KeyText) Then
                End If
            End If

        Next i 'Task Variable


        'define out-of-export variables
        Section = GetSubstring("[OUTOFEXPORT]", "[", "]", 0, 0)

        'write out-of-export variables into an *.exp file
        Dim AttList As String = CStr(BDT.OutOfExp(0))
        ' Both lists start from element 0 and are joined with commas; for OutOfExp = {1, 0, 3},
        ' AttList is "1,0,3".
        Dim AttList2 As String = CStr(BDT.OutOfExp2(0))
        For j = 1 To UBound(BDT.OutOfExp, 1)
            AttList = AttList & "," & CStr(BDT.OutOfExp(j))
        Next

        For j = 1 To UBound(BDT.OutOfExp2, 1)
            AttList2 = AttList2 & "," & CStr(BDT.OutOfExp2(j))
        Next

        If Not CFG_To(TaskFile1, Section, "OUT", AttList) Then
        End If
        If Not CFG_To(TaskFile1, Section, "OUT2", AttList2) Then
        End If

    End Sub

    ''' <summary>
    ''' Reverse of ExportCFG_To. It reads the variant's EXP file, sets every variable's export tag
    ''' in BDT from a key built the same way, then refills BDT.OutOfExp and BDT.OutOfExp2 from the
    ''' OUT and OUT2 lists. Without the file, with an unnamed task, in DLL mode or without an export
    ''' target, BDT is left unchanged.
    ''' </summary>
    Public Sub ExportCFG_From(ByVal VID As Integer)
        If WRK.JustName = "" Then Exit Sub

        'when filter and target for export are not set, stop
        If TSK.DLLMode Then Exit Sub
        If BDT.ExpTarget = "" Then Exit Sub

        Dim Section As String
        Dim i As Integer, j As Integer, n As Integer
        Dim TaskFile1 As String = WRK.Path & WRK.JustName & "@V" & VID & ".EXP"

        ' A missing file means the variant keeps the tags already in BDT.
        If Not FilePresent(TaskFile1) Then Exit Sub
        If Len(TaskFile1) = 0 Then Exit Sub

        Dim MySrc As Integer, xTrg As Integer, Msg As String

        'Find source target numbers. Jump if improper Target.
        '---------------------------------------------------
        MySrc = GetSourceIdx(BDT.ExpTarget)
        xTrg = GetTargetIdx(BDT.ExpTarget)

        If xTrg < 1 Or MySrc < 1 Then
            If BDT.ExpTarget <> "" Then
                Msg = "Unknown export target"
                Msg = Msg & " " & ChrW(Asc("""")) & BDT.ExpTarget & ChrW(Asc(""""))
            Else
                Msg = "Export target undefined"
            End If

            ShowError(Msg & " !", "ExportCFG_To")
            Exit Sub
        End If

        Dim dBDT As TypeC
        dBDT = CloneObj(BDT.C)
        ' Same temporary swap of BDT.C with BDTc as in ExportCFG_To, so both routines list the
        ' same variables.
        If BDTc.n = BDT.C.n Then BDT.C = CloneObj(BDTc)

        'Define Var & Constraint Variables
        '--------------------------------------
        Dim NamVar() As String, DescVar() As String, ValVar() As Double, TpVar() As String, UntVar() As String
        Dim n2 As Double
        Dim TagIDVar() As String, TagUtVar() As String, TypeVar() As String, IndVar() As String, IndVar2() As String
        Dim AttList As String, AttList2 As String

        ReDim NamVar(0) 'if there is no variable
        n = RetrieveVarParams(NamVar, DescVar, ValVar, TpVar, UntVar, n2, TagIDVar, TagUtVar, TypeVar, IndVar, IndVar2)

        BDT.C = CloneObj(dBDT)

        'Check Variable presence in Filter & Export Report
        '-------------------------------------------------
        If n <> 0 Then Exit Sub
        If NamVar(0) = "" Then Exit Sub

        Dim QTp As String, CNm As String, QID As Integer, CID As Integer
        Dim vQNm As String, vCNm As String
        Dim nVari2 As Integer
        Dim AttName As String

        nVari2 = UBound(TagIDVar, 1)

        Dim ix As Integer = 0

        For i = 0 To nVari2

            QID = CInt(IndVar(i))
            CID = CInt(IndVar2(i))
            CNm = ""
            vCNm = ""
            vQNm = ""
            Dim xValue As String = ""
            QTp = TypeVar(i)

            'find export section for streams etc.
            Select Case QTp

                Case "S", "MF", "HF", "M"
                    Section = "[STREAMS]"

                Case "C"
                    Section = "[COMPONENTS]"
                    CNm = GetVarID("S", QID, 0)

                Case "T"
                    Section = "[TEMPERATURES]"

                Case "P"
                    Section = "[PRESSURES]"

                Case "X"
                    Section = "[WETNESSES]"

                Case "V"
                    Section = "[AUXILIARIES]"

                Case "EPS"
                    Section = "[ROUGHNESSES]"

                Case "QMIN"
                    Section = "[QMINTAG]"

                Case "RE", "NR"
                    Section = ""
                    vCNm = GetVarID("RN", QID, 0)

                Case "Q"
                    Section = ""
                    vQNm = GetVarID(QTp, QID, 0)

                Case "HTC"
                    Section = ""
                    vQNm = GetVarID(QTp, QID, 0)

                Case Else
                    Section = ""

            End Select

            Section = GetSubstring(Section, "[", "]", 0, 0)

            AttName = GetVarID(QTp, QID, CID)

            If CNm <> "" Then AttName = AttName & "<" & CNm & ">"

            If vCNm <> "" Then
                AttName = GetVarID("NR", QID, CID)
                AttName = AttName & "<" & vCNm & ">"
            End If

            If vQNm <> "" Then
                AttName = GetVarID("NR", QID, CID)
                AttName = AttName & "<" & vQNm & ">"
            End If

            'query for export tag of variable - if initial file has appropriate record

            If CFG_From(TaskFile1, Section, AttName, xValue, False) Then
            End If

            If xValue <> "" Then ix = ix + 1

            'write variable into its attribute in var array

            Select Case QTp

                ' The value read is stored even when empty, so a variable absent from the file
                ' loses its export tag.
                Case "S", "MF", "HF", "M"
                    BDT.Strm.ExpTag(QID) = xValue

                Case "C"
                    BDT.C.ExpTag(QID, CID) = xValue

                Case "T"
                    BDT.T.ExpTag(QID) = xValue
                Case "P"
                    BDT.P.ExpTag(QID) = xValue
                Case "X"
                    BDT.X.ExpTag(QID) = xValue
                Case "V"
                    BDT.A.ExpTag(QID) = xValue
                Case "EPS"
                    BDT.Eps.ExpTag(QID) = xValue
                Case "QMIN"
                    BDT.ExpQmin = xValue
                Case "RE", "NR"
                    BDT.RNode.ExpTagRE(QID, CID) = xValue
                Case "Q"
                    BDT.Exch.ExpTagQ(QID) = xValue
                Case "HTC"
                    BDT.Exch.ExpTagHTC(QID) = xValue
                Case Else
                    Section = ""
            End Select

        Next i 'variable

        'read out-of-export variables from an *.exp file
        Section = GetSubstring("[OUTOFEXPORT]", "[", "]", 0, 0)

        AttList = ""
        AttList2 = ""

        If CFG_From(TaskFile1, Section, "OUT", AttList, False) Then
        End If

        If CFG_From(TaskFile1, Section, "OUT2", AttList2, False) Then
        End If

        'splits parts of the AttList according to commas and writes them into AttList-vector
        Dim AttList_S As String() = New String() {}
        ' LineDemount splits at commas; the loops below start at element 1 and store at j - 1,
        ' treating its output as 1-based. Entries beyond the list length keep their previous
        ' values.
        LineDemount(AttList, AttList_S, ",", "")

        Dim AttList2_S As String() = New String() {}
        LineDemount(AttList2, AttList2_S, ",", "")

        For j = 1 To UBound(AttList_S, 1)
            ' Val turns each piece into a number, so text that is not numeric becomes 0.
            BDT.OutOfExp(j - 1) = Val(AttList_S(j))
        Next

        For j = 1 To UBound(AttList2_S, 1)
            BDT.OutOfExp2(j - 1) = Val(AttList2_S(j))
        Next

    End Sub

    ''' <summary>
    ''' Replays the VARIANTS2 rows of variant VID onto the live BDT. For each row the stored name
    ''' must still match the variable at the stored position; then the value type, the error and,
    ''' when VVAL is set, the input value are written. UDEs switched from -1 to 0 that
    ''' IsUserEquationFree reports as not free are queued and handled in a second pass. nChanges
    ''' receives the row upper bound, and Success turns True only after both passes finish without
    ''' error.
    ''' </summary>
    Public Sub ApplyVariant(ByVal VID As Integer, ByRef Success As Boolean, Optional ByRef nChanges As Integer = -1)
        Dim i As Integer
        Dim QType As String, vTag As String, vCNam As String, VariUnit As String, VariValType As String
        Dim NewValS As String, NewVal2 As String, NewVal As String
        Dim VarPos As Integer, CompPos As Integer
        Dim OldValTP As String, OldVal As Double
        Dim NewDblVal As Double, MyValue As Double
        Dim VariIOK As Boolean
        Dim aUdePos As Integer, cUdePos As Integer
        Dim VariParam As Integer
        Dim LogMsg As String

        On Error GoTo ErrorHandler

        Success = False
        nChanges = -1

        'read variables of the variant from VARIANTS2 and change the task according to them
        Dim vResult As Boolean

        Dim ChangedVariant2D(,) As String = New String(-1, -1) {}
        vResult = IsVari2Read(VID, 0, 0, "", ChangedVariant2D)

        ' Set before the result check, so a variant without rows reports 0, the bound of the (0,
        ' 0) array that IsVari2Read leaves.
        nChanges = UBound(ChangedVariant2D, 1)
        If vResult = False Then Exit Sub

        Dim Acnt As Integer = -1 'counter of UDEs to be recalculated
        Dim VariDesc As String = ""

        ' VariDesc receives the description and VariParam the VPARAM value. VariParam above 0
        ' also copies applied values to the output values.
        ReadVariParams(VID, VariDesc, VariParam)

        Dim nVari2 As Integer
        Dim NewVariantArr2D(,) As String

        nVari2 = UBound(ChangedVariant2D, 1)
        ' One queue slot per stored row, which is enough since each row queues at most one UDE;
        ' Acnt is the last used slot.
        ReDim NewVariantArr2D(nVari2, 3)

        For i = 0 To nVari2  'for all variables

            QType = ChangedVariant2D(i, 1)
            VarPos = Val(ChangedVariant2D(i, 2))     'QID
            CompPos = Val(ChangedVariant2D(i, 4))    'CID

            ' Rows stored with the generic stream type are resolved to the type symbol of that
            ' stream before any lookup.
            If QType = "S" Then QType = GetStrmSymbol(VarPos)

            vTag = ChangedVariant2D(i, 3)            'QNM
            vCNam = ChangedVariant2D(i, 5)           'CNM
            VariUnit = ChangedVariant2D(i, 6)        'QUT
            VariValType = ChangedVariant2D(i, 7)     'MTP
            NewValS = ChangedVariant2D(i, 8)         'MVAL
            NewVal2 = ChangedVariant2D(i, 9)         'MERR
            NewVal = ChangedVariant2D(i, 10)         'VVAL

            ' CID 0 marks a plain variable. Its name at the stored position must equal the stored
            ' QNM; otherwise the row is logged and skipped, so it cannot change a different
            ' variable after renumbering.
            If CompPos = 0 Then

                'check whether variable is present in task
                '------------------------------------
                VariIOK = (vTag = GetVarName(QType, VarPos, 0))

                If Not VariIOK Then
                    LogMsg = "Variant #" & VID & ": "
                    LogMsg = LogMsg & "Variable [" & QType & "<" & vTag & ">] not found !"
                    AppendToFile(RF.LOG, LogMsg) 'log file
                Else

                    'actual valtype of variable of actual task
                    OldValTP = GetValType(QType, VarPos, 0)

                    ' The value type is written before the error and the value, so the error
                    ' handling below follows the variant's type, not the old one.
                    SetValType(QType, VarPos, 0, VariValType) 'specify valuetype

                    If QType = "C" Then

                        ErrBeep() 'wrong position !

                    ElseIf QType = "UDE" Then 'user defined equations

                        'write used status of UDE, but only if it exists in the variant
                        aUdePos = BDT.UDE.Used(VarPos)
                        ' Val of an empty string is 0, which is why the status is applied only
                        ' when MVAL is not empty.
                        cUdePos = Val(NewValS)

                        If NewValS <> "" Then

                            BDT.UDE.Used(VarPos) = cUdePos

                            ' Only a change from -1 to 0 queues the UDE; IsUserEquationFree
                            ' returns, through its ByRef arguments, the variable name and
                            ' positions that the second pass sets.
                            If cUdePos = 0 And aUdePos = -1 Then
                                Dim MojRet1 As String = ""
                                Dim dMojRet2 As String = ""
                                Dim iMojRet3 As Integer, iMojRet4 As Integer

                                If Not IsUserEquationFree(VarPos, iMojRet4, iMojRet3, MojRet1, dMojRet2) Then
                                    Acnt = Acnt + 1
                                    NewVariantArr2D(Acnt, 0) = dMojRet2
                                    NewVariantArr2D(Acnt, 1) = Str(iMojRet4)
                                    NewVariantArr2D(Acnt, 2) = Str(iMojRet3)
                                    NewVariantArr2D(Acnt, 3) = Str(VarPos)
                                End If
                            End If
                        End If

                    Else

                        ' For type M the stored error is applied when it parses; for type z both
                        ' value and error are zeroed; for any other type only the error is zeroed.
                        If VariValType = ValTP.M Then

                            If IsAppDbl(NewVal2, MyValue) Then
                                SetVarError(QType, VarPos, 0, MyValue)
                            End If

                        ElseIf VariValType = ValTP.z Then
                            SetVarInpValue(QType, VarPos, 0, 0.0#)
                            SetVarError(QType, VarPos, 0, 0.0#)
                        Else
                            SetVarError(QType, VarPos, 0, 0.0#)

                        End If

                    End If

                    'change the value of the variable to the one stored in the variant
                    If NewVal <> "" Then
                        ' The input value is replaced only when VVAL is set and numeric; with
                        ' VPARAM above 0 the same value also becomes the output value.
                        OldVal = GetVarInpValue(QType, VarPos, 0)
                        If IsAppDbl(NewVal, NewDblVal) Then
                            SetVarInpValue(QType, VarPos, 0, NewDblVal)
                            If VariParam > 0 Then
                                SetVarOutValue(QType, VarPos, 0, NewDblVal)
                            End If
                        End If
                    End If

                End If

            Else

                ' Component rows are applied only for streams where AreCompsBalanced holds, and
                ' both the component name and the stream name must match the stored names.
                If AreCompsBalanced(VarPos) Then

                    'check whether variables present in task
                    VariIOK = (vCNam = GetVarName("C", VarPos, CompPos))

                    If VariIOK Then
                        VariIOK = (vTag = GetVarName("S", VarPos, 0))
                    End If

                    If Not VariIOK Then
                        LogMsg = "Variant #" & VID & ": "
                        LogMsg = LogMsg & "Variable [" & QType & "<" & vTag & "," & vCNam & ">] not found !"
                        AppendToFile(RF.LOG, LogMsg) 'log file
                    Else

                        'keep old value type and write the one of the variant
                        OldValTP = BDT.C.Tp(VarPos, CompPos)
                        ' Component value types live in BDT.C.Tp, indexed by stream and component.
                        BDT.C.Tp(VarPos, CompPos) = VariValType

                        ' A row with a component position must have type "C"; otherwise ErrBeep
                        ' sounds and the error handling is skipped, while the stored value below
                        ' is still written.
                        If QType <> "C" Then

                            ErrBeep() 'wrong position !

                        ElseIf QType = "UDE" Then

                            aUdePos = BDT.UDE.Used(VarPos)
                            cUdePos = Val(NewValS)

                            If NewValS <> "" Then

                                BDT.UDE.Used(VarPos) = cUdePos

                                If cUdePos = 0 And aUdePos = -1 Then
                                    Dim MojRet1 As String = ""
                                    Dim dMojRet2 As String = ""
                                    Dim iMojRet3 As Integer, iMojRet4 As Integer

                                    If Not IsUserEquationFree(VarPos, iMojRet4, iMojRet3, MojRet1, dMojRet2) Then
                                        Acnt = Acnt + 1
                                        NewVariantArr2D(Acnt, 0) = dMojRet2
                                        NewVariantArr2D(Acnt, 1) = Str(iMojRet4)
                                        NewVariantArr2D(Acnt, 2) = Str(iMojRet3)
                                        NewVariantArr2D(Acnt, 3) = Str(VarPos)
                                    End If
                                End If
                            End If

                        Else

                            ' Same rule as for plain variables, applied to BDT.C.MErr and
                            ' BDT.C.InV.
                            If VariValType = ValTP.M Then

                                If IsAppDbl(NewVal2, MyValue) Then
                                    BDT.C.MErr(VarPos, CompPos) = MyValue
                                End If

                            ElseIf VariValType = ValTP.z Then
                                BDT.C.InV(VarPos, CompPos) = 0.0#
                                BDT.C.MErr(VarPos, CompPos) = 0.0#

                            Else
                                BDT.C.MErr(VarPos, CompPos) = 0.0#

                            End If

                        End If

                        If NewVal <> "" Then
                            OldVal = BDT.C.InV(VarPos, CompPos)
                            If IsAppDbl(NewVal, NewDblVal) Then
                                BDT.C.InV(VarPos, CompPos) = NewDblVal
                                If VariParam > 0 Then
                                    BDT.C.OutV(VarPos, CompPos) = NewDblVal
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        Next i

        Dim VariName As String
        Dim QPos As Integer, CPos As Integer

        ' Second pass over the queued UDEs: PreprocessOneVar runs for the returned variable, then
        ' that variable's input value is also set as its output value.
        For i = 0 To Acnt

            'setting values for calculation of UDEs which are not free
            VariName = NewVariantArr2D(i, 0)
            QPos = Val(NewVariantArr2D(i, 1))
            CPos = Val(NewVariantArr2D(i, 2))
            VarPos = Val(NewVariantArr2D(i, 3))

            PreprocessOneVar(VariName, QPos, CPos)
            OldVal = GetVarInpValue(VariName, QPos, CPos) 'recalculate UDE - we have to have one fixed value
            SetVarOutValue(VariName, QPos, CPos, OldVal)

        Next

' Reached on success too; on error the message is shown and Success stays False.
ErrorHandler:
        If Err.Number <> 0 Then
            ShowErrorVBW("ApplyVariant", "")
            Exit Sub
        End If

        Success = True

    End Sub

    ''' <summary>
    ''' Reads the VARIANTS2 rows of one variant into Array2D. When strQType is given, only rows of
    ''' that type and QID are returned, further limited to that CID when cPos is above 0. Returns
    ''' True when the first cell is non-empty; a closed database or any exception gives False.
    ''' </summary>
    Public Function IsVari2Read(ByVal VID As Integer, ByVal QPos As Integer, ByVal cPos As Integer, ByVal strQType As String, ByRef Array2D As String(,)) As Boolean

        ReDim Array2D(0, 0)  'no record found

        'check whether vari-db is open
        If Not IsVariOpen() Then Return False

        Dim aFile1 As String = WRK.Path & WRK.JustName & "@V.ACCDB"

        Dim FldList As String = GetVari2Cols()

        'check whether all fields of VARIANTS2-tab are present in the database
        If Not IsVari2Updated() Then
            ' Tables without VVAL are read with the ten older columns, so their rows have no index
            ' 10.
            FldList = GetVari2ColsOld()
        End If

        'a new array is dimensioned and contains for each variant/variant variable certain record
        'in addition, tab2-array contains record from crossed table which contains strQType variable
        Dim bResult As Boolean = False
        Try

            Dim sSql As String = "SELECT " & FldList & " FROM VARIANTS2 WHERE VID=" & VID & " "
            If strQType = "" Then
                'catch everything
            Else
                ' Apostrophes in the type are doubled for the SQL literal, while VID, QID and CID
                ' are integers appended as digits. For VID 5, type "T", QID 2 and cPos 0, the
                ' filter reads WHERE VID=5 AND QTP='T' AND QID=2.
                sSql = sSql & " AND QTP='" & Replace(strQType, "'", "''") & "' AND QID=" & QPos & " "
                If cPos > 0 Then sSql = sSql & "AND CID=" & cPos & " "
            End If

            VDB.Sql = sSql

            VDB.Rst = GetDataset(VDB.Dbs, VDB.Sql)
            ReadAllCols(VDB.Rst, Array2D)

            ' Length is checked first, so an empty array never reaches the index.
            bResult = (Array2D.Length > 0 AndAlso Not String.IsNullOrEmpty(Array2D(0, 0)))

        Catch ex As Exception

        Finally
            VDB.Rst = Nothing
        End Try

        Return bResult

    End Function

    ''' <summary>
    ''' Saves the live BDT as variant BDT.Vari.ID after confirmation. ID 0 is refused, a failed
    ''' IsTaskOK check shows an error, and the question says whether the ID is new or existing. The
    ''' function is set to True only after SaveVariant is called.
    ''' </summary>
    Public Function IsVariantSaved(ByVal Frm As Form) As Boolean
        Dim LOG As String
        Dim Ans As String

        LOG = ""
        Ans = ""

        If BDT.Vari.ID = 0 Then
            ErrBeep()
            Return False
        End If

        If Not IsTaskOK(RF.LOG, LOG, Frm) Then

            Ans = Msg(775, -1) & vbNewLine
            Ans = Ans & Msg(422, -1)

            ShowError(Ans, GetTaskCapt(False, True))

            Frm.Refresh()
            Return False

        End If

        Dim MaxVariantID As Integer
        Dim bResult As Boolean = False
        ' bResult is ignored; a failed query gives a maximum of 0, so any positive ID is announced
        ' as a new variant.
        MaxVariantID = GetMaxVariantID(bResult)
        LOG = Msg(2052, -1) & " #" & BDT.Vari.ID

        'if new variant, write message that a new variant will be created
        If BDT.Vari.ID > MaxVariantID Then
            LOG = Msg(2055, -1) & " #" & BDT.Vari.ID
        End If

        'ask whether you want to save the changes in the variant
        LOG = LOG & ":" & vbCrLf & Msg(2053, -1) & " ?"

        If MsgBox(LOG, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, GetTaskCapt(False, True)) = vbNo Then
            Return False
        End If

        On Error GoTo ErrorHandler

        CursorWait2Current()

        MessBar(Frm, Msg(613, -1) & " " & BDT.Vari.ID & "...", MessBarType.Regular) ' reading task data...

        'check whether tables VARIABLES and VARIANTS exist in vari-db
        If AreVariantsCreated(VDB.Dbs, True) Then
            ' SaveVariant replaces all rows of the current ID with those computed from the live
            ' BDT.
            SaveVariant()
            BDT.Solved = False 'once current variant changed, make add2cb (in plot) possible

            IsVariantSaved = True
        End If

ErrorHandler:
        If Err.Number > 0 Then
            If Resume_AfterError(Err.Number, Err.Description, "") Then
                Resume Next
            End If
            ErrBeep()
        End If

        If Not TSK.AutoMode Then
            MessBar(Frm, "", MessBarType.Regular)
        End If

        CursorDefault2Current()

    End Function

    ''' <summary>
    ''' Saves edits made to the loaded variant VID, where BDT_Curr2 holds the variant as loaded and
    ''' BDT_Curr is the target. When IsBDTChanged reports BDT_Curr2 as changed, UpdateVariant copies
    ''' the differences between BDT and BDT_Curr2 into BDT_Curr, which is then loaded into BDT and
    ''' saved through IsVariantSaved. A refused or failed save restores BDT from BDTx; a successful
    ''' one resets both BDT_Curr and BDT_Curr2 to the saved state.
    ''' </summary>
    Public Sub SaveCurrVariant(ByVal Frm As Form, ByVal VID As Integer)
        'checks whether current variant is same with variant2

        If VID = 0 Then Exit Sub

        Dim BDTx As TypeBDT
        BDTx = CloneObj(BDT) 'save new/changed task

        Dim r As Boolean
        Dim LOG As String

        BDT_Curr2.Vari.ID = VID
        LOG = ""
        r = IsBDTChanged(BDT_Curr2, "", Nothing)

        'if initial variant was changed, save old again here
        If r Then UpdateVariant(BDT, BDT_Curr2, BDT_Curr)

        BDT_Curr.Vari.ID = VID
        r = IsBDTChanged(BDT_Curr2, LOG, Nothing)

        'if initial variant was changed
        If r Then

            BDT = CloneObj(BDT_Curr)

            If Not IsVariantSaved(Frm) Then
                ErrBeep()
                BDT = CloneObj(BDTx)
            Else    'ok prepare BDT_Curr again

                BDT_Curr = CloneObj(BDT)
                BDT_Curr2 = CloneObj(BDT)   'preserve non-changed variant

            End If

        End If

    End Sub

    ''' <summary>
    ''' Saves the current task as a new variant whose ID is one above the current maximum, once the
    ''' rename dialog confirms a description. A VARIANTS row is created, the changes are merged into
    ''' BDT_Curr with UpdateVariant, BDT takes the new ID and description, and the rows and EXP file
    ''' are copied from variant VID. If the VARIANTS row cannot be created, BDT is restored.
    ''' </summary>
    Public Sub SaveCurrVariantAs(ByVal Frm As Form, ByVal VID As Integer)
        Dim NewVariantID As Integer, newVariantDesc As String, BDT_Prep As TypeBDT, Success As Boolean
        Dim VariParam As Integer

        If VID = 0 Then Exit Sub

        Dim bResult As Boolean = False
        NewVariantID = GetMaxVariantID(bResult)
        ' A maximum of 0 (no variants, or a failed query) ends the routine.
        If NewVariantID = 0 Then Exit Sub
        newVariantDesc = BDT.Vari.Desc
        VariParam = WorkMode.wMode

        ' wMode is set to 0 only while RenameOK runs and is restored on both paths; the proposed
        ' description travels in and out through CRTF.NameZ.
        WorkMode.wMode = 0
        CRTF.NameZ = newVariantDesc

        If Not RenameOK("VARI", 0) Then
            WorkMode.wMode = VariParam
            Exit Sub
        End If

        WorkMode.wMode = VariParam
        newVariantDesc = CRTF.NameZ

        BDT_Prep = CloneObj(BDT)

        ' Set before SaveTabVariant, because the new VARIANTS row is written from BDT.Vari.
        BDT.Vari.ID = NewVariantID + 1
        BDT.Vari.Desc = newVariantDesc

        'check whether tables VARIABLES and VARIANTS exist in vari-db
        If AreVariantsCreated(VDB.Dbs, True) Then
            'make new variant in VARIANTS
            SaveTabVariant(BDT.Vari.ID, newVariantDesc, BDT.Vari.Param, Success)
        End If

        ' Success stays False when the tables do not exist, since SaveTabVariant is then never
        ' called.
        If Not Success Then
            ErrBeep() 'restore BDT as before
            BDT = CloneObj(BDT_Prep)
        Else
            UpdateVariant(BDT, BDT_Curr2, BDT_Curr) 'variant-update
            BDT = CloneObj(BDT_Curr)

            ' Set again because BDT was replaced by BDT_Curr just above.
            BDT.Vari.ID = NewVariantID + 1
            BDT.Vari.Desc = newVariantDesc

            ' Copies the VARIANTS2 rows and the EXP file from the current variant VID into the new
            ' ID; rows already stored under the new ID are deleted first.
            CopyVari2(VID, BDT.Vari.ID)

            BDT.Solved = False 'once current variant changed, make add2cb (in plot) possible
            DrawSchema(False)

        End If

    End Sub


    'Save Variant
    '********************************************************

    Public Sub SaveTabVariant(ByVal VID As Integer, ByVal VDesc As String, ByVal VParam As Integer, Optional ByRef Success As Boolean = False)
        'write into VariDB - table VARIANTS the actual/changed task
        'vari-db gets opened when task is opened in solver

        On Error GoTo ErrorHandler

        ' Insert first; when it fails an update is tried, so saving an existing ID overwrites its
        ' description and parameter. When both fail, a warning line goes to the log and Success
        ' stays False.
        Success = False
        Dim sSql As String = GetInsertVari_SQL(VID, VDesc, VParam)
        If ExecuteDML(VDB.Dbs, sSql, False) Then

            Success = True

            Exit Sub

        End If

        'entry for this ID already exists in VARIANTS
        sSql = GetUpdateVari_SQL(VID, VDesc, VParam)
        If ExecuteDML(VDB.Dbs, sSql, False) Then

            Success = True

            Exit Sub
        End If

        Dim LogMsg As String = Msg(MsgNum.NoAdd, -1) & ": VID=" & VID.ToString.Trim & " " 'Warning, Unsaved record!
        AppendToFile(RF.LOG, LogMsg) 'log file
        Exit Sub

ErrorHandler:
        ShowErrorVBW("SaveTabVariant", "")

    End Sub

    ''' <summary>
    ''' Same insert-then-update pattern for one VARIANTS2 row. Callers pass the text "null" for
    ''' fields they do not set, and how that text is stored is decided by GetInsertVari2_SQL and
    ''' GetUpdateVari2_SQL. The log line identifies the row by VID, type, QID and CID.
    ''' </summary>
    Public Sub SaveVari2Row(ByVal VID As Integer, ByVal QTP As String, ByVal QID As Integer, ByVal QNM As String, ByVal CID As Integer, ByVal CNM As String, ByVal QUT As String, ByVal MTp As String, _
                            ByVal MVal As String, ByVal MErr As String, ByVal VVal As String, Optional ByRef Success As Boolean = False)
        'write into VariDB - table VARIANTS2 the actual/changed task
        'vari-db gets opened when task is opened in solver

        On Error GoTo ErrorHandler

        Success = False
        Dim sSql As String = GetInsertVari2_SQL(VID, QTP, QID, QNM, CID, CNM, QUT, MTp, MVal, MErr, VVal)
        If ExecuteDML(VDB.Dbs, sSql, False) Then

            Success = True

            Exit Sub

        End If

        'entry for this ID already exists in VARIANTS2
        sSql = GetUpdateVari2_SQL(VID, QTP, QID, QNM, CID, CNM, QUT, MTp, MVal, MErr, VVal)
        If ExecuteDML(VDB.Dbs, sSql, False) Then

            Success = True

            Exit Sub

        End If

        Dim LogMsg As String = Msg(MsgNum.NoAdd, -1) & ": VID=" & VID.ToString & ",QTP=" & QTP & ",QID=" & QID.ToString & ",CID=" & CID.ToString & " " 'Warning, Unsaved record!
        AppendToFile(RF.LOG, LogMsg) 'log file
        Exit Sub

ErrorHandler:
        ShowErrorVBW("SaveVari2Row", "")

    End Sub

    ''' <summary>
    ''' Deletes variant VID with DeleteVariant and then marks VDB as not opened. Returns True once
    ''' the deletion calls have run, whatever their Success, and False when the database is closed.
    ''' </summary>
    Public Function IsVariantDeleted(ByVal Frm As Form, ByVal VID As Integer) As Boolean

        '******************************************
        '  delete actual record in solver from VARIANTS AND VARIANTS2 table
        '  after deletion, close vari-db, so it is deleted from a list in starting window
        '*****************************************

        On Error GoTo ErrorHandler

        Dim bR As Boolean

        'check whether vari-db is open
        If Not IsVariOpen() Then Exit Function

        CursorWait2Current()
        MessBar(Frm, Msg(597, -1) & " " & WRK.JustName & "@V.ACCDB...", MessBarType.Regular)  ' opening task db ...

        DeleteVariant(VID, bR)

        'close properly before exit
        VDB.Rst = Nothing
        VDB.Opened = False

        IsVariantDeleted = True

ErrorHandler:
        If Err.Number > 0 Then
            If Resume_AfterError(Err.Number, Err.Description, "") Then
                Resume Next
            End If
        End If

        MessBar(Frm, "", MessBarType.Regular)
        CursorDefault2Current()

    End Function

    ''' <summary>
    ''' Order is the EXP file first, then VARIANTS2 rows, then the VARIANTS row, then both history
    ''' updates. Success reflects only the last history update.
    ''' </summary>
    Public Sub DeleteVariant(ByVal VID As Integer, ByRef Success As Boolean)

        ' The EXP file is deleted first because DeleteVariExt skips the deletion when VID exceeds
        ' the highest ID in VARIANTS; removing the VARIANTS row first could lower that maximum and
        ' leave the file behind.
        Success = False

        'delete export file of the variant
        DeleteVariExt(VID, ".EXP")

        'delete records of this VID from VARIANTS2 and VARIANTS
        DeleteVari2(VID, Success)
        DeleteVari(VID, Success)

        Dim sSql1 As String
        Dim sSql2 As String

        sSql1 = GetUpdateHistVariants_SQL(VID, G_TabVar2)
        Success = ExecuteDML(VDB.Dbs, sSql1, True)

        sSql2 = GetUpdateHistVariants_SQL(VID, G_TabVar)
        Success = ExecuteDML(VDB.Dbs, sSql2, True)

    End Sub

    ''' <summary>
    ''' Deletes the VARIANTS row of VID; Success reports ExecuteDML's result.
    ''' </summary>
    Public Sub DeleteVari(ByVal VID As Integer, ByRef Success As Boolean)

        Success = False
        Dim sSql As String = GetDeleteVariant_SQL(VID)
        If ExecuteDML(VDB.Dbs, sSql, True) Then
            Success = True
        End If

    End Sub

    ''' <summary>
    ''' Deletes all VARIANTS2 rows of VID; SaveVariant and CopyVari2 call this before writing, so no
    ''' stale or duplicate rows remain.
    ''' </summary>
    Public Sub DeleteVari2(ByVal VID As Integer, ByRef Success As Boolean)

        Success = False
        Dim sSql As String = GetDeleteVariant2_SQL(VID)
        If ExecuteDML(VDB.Dbs, sSql, True) Then
            Success = True
        End If

    End Sub

    ''' <summary>
    ''' Returns the value-type code of a variable in the given TypeBDT. Components read row
    ''' xBDT.MS(Idx) of C.Tp. E, Q, HTC, NR, RE, UE, UDE and UF have no stored type and return
    ''' ValTP.n, while QMIN and any other code return an empty string.
    ''' </summary>
    Public Function GetValTypeX(ByVal VarTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer, ByVal xBDT As TypeBDT) As String
        Dim Res As String = ""

        Select Case VarTP

            Case "S", "MF", "HF", "M"
                Res = xBDT.Strm.Tp(Idx)
            Case "C"
                Res = xBDT.C.Tp(xBDT.MS(Idx), Idx2)
            Case "T"
                Res = xBDT.T.Tp(Idx)
            Case "P"
                Res = xBDT.P.Tp(Idx)
            Case "X"
                Res = xBDT.X.Tp(Idx)
            Case "EPS"
                Res = xBDT.Eps.Tp(Idx)
            Case "V"
                Res = xBDT.A.Tp(Idx)
            Case "QMIN"
                Res = ""
            Case "E", "Q"
                Res = ValTP.n
            Case "HTC"
                Res = ValTP.n
            Case "NR", "RE"
                Res = ValTP.n
            Case "UE", "UDE", "UF"
                Res = ValTP.n

        End Select

        GetValTypeX = Res
    End Function

    ''' <summary>
    ''' Writes a value type into xBDT for the types that store one; components write row
    ''' xBDT.MS(Idx), and the remaining listed codes are accepted without effect.
    ''' </summary>
    Public Sub SetValTypeX(ByVal VarTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer,
                         ByRef strValTP As String, ByRef xBDT As TypeBDT)

        Select Case VarTP

            Case "S", "MF", "HF", "M"
                xBDT.Strm.Tp(Idx) = strValTP
            Case "C"
                xBDT.C.Tp(xBDT.MS(Idx), Idx2) = strValTP
            Case "T"
                xBDT.T.Tp(Idx) = strValTP
            Case "P"
                xBDT.P.Tp(Idx) = strValTP
            Case "X"
                xBDT.X.Tp(Idx) = strValTP
            Case "EPS"
                xBDT.Eps.Tp(Idx) = strValTP
            Case "V"
                xBDT.A.Tp(Idx) = strValTP
            Case "QMIN"

            Case "E", "Q"

            Case "HTC"

            Case "NR", "RE"

            Case "UDE"

        End Select

    End Sub

    ''' <summary>
    ''' Returns the input value of a variable from xBDT. UDE types give their used status, and the
    ''' aliases read the matching array (SP, &amp; and ~ temperatures, ST pressures, MW streams, @
    ''' auxiliaries). Types without a stored input give 0, "#" gives 0 after ErrBeep, and components
    ''' read row xBDT.MS(Idx).
    ''' </summary>
    Public Function GetVarInpValueX(ByVal VarTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer, ByVal xBDT As TypeBDT) As Double
        Dim Res As Double

        Select Case VarTP

            Case "S", "MF", "HF", "M"
                Res = xBDT.Strm.InV(Idx)
            Case "C"
                Res = xBDT.C.InV(xBDT.MS(Idx), Idx2)
            Case "T"
                Res = xBDT.T.InV(Idx)
            Case "P"
                Res = xBDT.P.InV(Idx)
            Case "X"
                Res = xBDT.X.InV(Idx)
            Case "EPS"
                Res = xBDT.Eps.InV(Idx)
            Case "V"
                Res = xBDT.A.InV(Idx)
            Case "QMIN"
                Res = 0.0#
            Case "E", "Q"
                Res = 0.0#
            Case "HTC"
                Res = 0.0#
            Case "NR", "RE"
                Res = 0.0#
            Case "UE", "UDE", "UF"
                'value of UDE is its used status
                Res = xBDT.UDE.Used(Idx)
            Case "SP"
                Res = xBDT.T.InV(Idx)
            Case "ST"
                Res = xBDT.P.InV(Idx)
            Case "MW"
                Res = xBDT.Strm.InV(Idx)
            Case "@"
                Res = xBDT.A.InV(Idx)
            Case "&"
                Res = xBDT.T.InV(Idx)
            Case "~"
                Res = xBDT.T.InV(Idx)
            Case "#"
                ErrBeep()
        End Select

        GetVarInpValueX = Res

    End Function

    ''' <summary>
    ''' Mirror of GetVarInpValueX for writing. A component value is written only when xBDT.MS(Idx)
    ''' equals Idx, so any other stream index is silently skipped, and UDE receives the value as its
    ''' used status.
    ''' </summary>
    Public Sub SetVarInpValueX(ByVal VarTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer, ByVal dblVal As Double, ByRef xBDT As TypeBDT)

        Select Case VarTP

            Case "S", "MF", "HF", "M"
                xBDT.Strm.InV(Idx) = dblVal
            Case "C"
                If Idx <> xBDT.MS(Idx) Then Exit Sub
                xBDT.C.InV(Idx, Idx2) = dblVal
            Case "T"
                xBDT.T.InV(Idx) = dblVal
            Case "P"
                xBDT.P.InV(Idx) = dblVal
            Case "X"
                xBDT.X.InV(Idx) = dblVal
            Case "EPS"
                xBDT.Eps.InV(Idx) = dblVal
            Case "V"
                xBDT.A.InV(Idx) = dblVal
            Case "QMIN"

            Case "E", "Q"

            Case "HTC"

            Case "NR", "RE"

            Case "UDE"
                xBDT.UDE.Used(Idx) = dblVal
            Case "SP"
                xBDT.T.InV(Idx) = dblVal
            Case "ST"
                xBDT.P.InV(Idx) = dblVal
            Case "MW"
                xBDT.Strm.InV(Idx) = dblVal
            Case "@"
                xBDT.A.InV(Idx) = dblVal
            Case "&"
                xBDT.T.InV(Idx) = dblVal
            Case "~"
                xBDT.T.InV(Idx) = dblVal
            Case "#"
                ErrBeep()
        End Select

    End Sub

    ''' <summary>
    ''' Same dispatch as SetVarInpValueX but writing output values; UDE again receives the value as
    ''' its used status.
    ''' </summary>
    Public Sub SetVarOutValueX(ByVal VarTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer, ByVal dblVal As Double, ByRef xBDT As TypeBDT)

        Select Case VarTP

            Case "S", "MF", "HF", "M"
                xBDT.Strm.OutV(Idx) = dblVal
            Case "C"
                If Idx <> xBDT.MS(Idx) Then Exit Sub
                xBDT.C.OutV(Idx, Idx2) = dblVal
            Case "T"
                xBDT.T.OutV(Idx) = dblVal
            Case "P"
                xBDT.P.OutV(Idx) = dblVal
            Case "X"
                xBDT.X.OutV(Idx) = dblVal
            Case "EPS"
                xBDT.Eps.OutV(Idx) = dblVal
            Case "V"
                xBDT.A.OutV(Idx) = dblVal
            Case "QMIN"

            Case "E", "Q"

            Case "HTC"

            Case "NR", "RE"

            Case "UDE"
                xBDT.UDE.Used(Idx) = dblVal
            Case "SP"
                xBDT.T.OutV(Idx) = dblVal
            Case "ST"
                xBDT.P.OutV(Idx) = dblVal
            Case "MW"
                xBDT.Strm.OutV(Idx) = dblVal
            Case "@"
                xBDT.A.OutV(Idx) = dblVal
            Case "&"
                xBDT.T.OutV(Idx) = dblVal
            Case "~"
                xBDT.T.OutV(Idx) = dblVal
            Case "#"
                ErrBeep()
        End Select

    End Sub

    ''' <summary>
    ''' Same dispatch writing absolute errors; UDE again receives the value as its used status.
    ''' </summary>
    Public Sub SetVarAbsErrorX(ByVal VarTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer, ByVal dblVal As Double, ByRef xBDT As TypeBDT)

        Select Case VarTP

            Case "S", "MF", "HF", "M"
                xBDT.Strm.AbsErr(Idx) = dblVal
            Case "C"
                If Idx <> xBDT.MS(Idx) Then Exit Sub
                xBDT.C.AbsErr(Idx, Idx2) = dblVal
            Case "T"
                xBDT.T.AbsErr(Idx) = dblVal
            Case "P"
                xBDT.P.AbsErr(Idx) = dblVal
            Case "X"
                xBDT.X.AbsErr(Idx) = dblVal
            Case "EPS"
                xBDT.Eps.AbsErr(Idx) = dblVal
            Case "V"
                xBDT.A.AbsErr(Idx) = dblVal
            Case "QMIN"

            Case "E", "Q"

            Case "HTC"

            Case "NR", "RE"

            Case "UDE"
                xBDT.UDE.Used(Idx) = dblVal
            Case "SP"
                xBDT.T.AbsErr(Idx) = dblVal
            Case "ST"
                xBDT.P.AbsErr(Idx) = dblVal
            Case "MW"
                xBDT.Strm.AbsErr(Idx) = dblVal
            Case "@"
                xBDT.A.AbsErr(Idx) = dblVal
            Case "&"
                xBDT.T.AbsErr(Idx) = dblVal
            Case "~"
                xBDT.T.AbsErr(Idx) = dblVal
            Case "#"
                ErrBeep()
        End Select

    End Sub

    ''' <summary>
    ''' Returns the unit text for a variable type from xBDT's unit settings. A stream "S" takes the
    ''' heat-flow unit when EnS is 1, the "M" stream unit when StS is 1, and otherwise the "MF"
    ''' unit. Dimensionless codes return "1", and IMB and unknown codes return an empty string.
    ''' </summary>
    Public Function GetVarUnitX(ByVal VarTP As String, ByVal VarPos As Integer, ByVal xBDT As TypeBDT) As String
        Dim Res As String = ""
        Dim xx As String = ""

        Select Case VarTP

            Case "S"
                If xBDT.EnS(VarPos) = 1 Then

                    Res = GetHFlowUnit(xBDT.U.Flow, xBDT.U.Heat)

                ElseIf xBDT.StS(VarPos) = 1 Then

                    Res = GetStreamUnit("M", xBDT.FlowBas(VarPos), False)

                Else

                    Res = GetStreamUnit("MF", xBDT.FlowBas(VarPos), False)

                End If

            Case "MF"

                Res = GetStreamUnit("MF", xBDT.FlowBas(VarPos), False)

            Case "HF"

                Res = GetHFlowUnit(xBDT.U.Flow, xBDT.U.Heat)

            Case "M"

                Res = GetStreamUnit("M", xBDT.FlowBas(VarPos), False)

            Case "C"

                Res = xBDT.U.Conc

            Case "T"

                Res = xBDT.U.Temp

            Case "P"

                Res = xBDT.U.Pres

            Case "X"

                Res = xBDT.U.Wetn

            Case "EPS"

                Res = xBDT.U.Leng

            Case "V"

                ' GetAuxBaseUt's return value replaces whatever it left in Res.
                xx = GetAuxBaseUt(VarPos, "", Res, "")
                Res = xx

            Case "L"

                Res = xBDT.U.Leng

            Case "A"

                ' The area unit is the length unit with "^2"; for example "m" gives "m^2".
                Res = xBDT.U.Leng + "^2"

            Case "D"

                Res = xBDT.U.Dens

            Case "DV"

                Res = xBDT.U.Visc

            Case "Q"

                Res = GetHFlowUnit(xBDT.U.Flow, xBDT.U.Heat)

            Case "HTC"

                Res = xBDT.U.HTC

            Case "NR", "RE"

                Res = GetRExtentUnit(xBDT.U.Flow)

            Case "RH"

                Res = xBDT.U.Heat

            Case "SE"

                Res = xBDT.U.Spen

            Case "CP"

                Res = GetSHeatUnit(xBDT.U.Spen, xBDT.U.Temp)

            Case "QMIN"

                Res = "1"

            Case "CHI"

                Res = "1"

            Case "IT"

                Res = "1"

            Case "STAT"

                Res = "1"

            Case "FREE"

                Res = "1"

            Case "RED"

                Res = "1"

            Case "UO"

                Res = "1"

            Case "VARI"

                Res = "1"

            Case "QMIN2"

                Res = "1"

            Case "INDEP"

                Res = "1"

            Case "IMB"

                Res = ""

        End Select

        GetVarUnitX = Res

    End Function

    ''' <summary>
    ''' Returns the measurement error from xBDT; components read row xBDT.MS(Idx), and types without
    ''' a stored error, including UDE, return 0.
    ''' </summary>
    Public Function GetVarErrorX(ByVal VarTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer, ByVal xBDT As TypeBDT) As Double
        Dim Res As Double

        Select Case VarTP

            Case "S", "MF", "HF", "M"
                Res = xBDT.Strm.MErr(Idx)
            Case "C"
                Res = xBDT.C.MErr(xBDT.MS(Idx), Idx2)
            Case "T"
                Res = xBDT.T.MErr(Idx)
            Case "P"
                Res = xBDT.P.MErr(Idx)
            Case "X"
                Res = xBDT.X.MErr(Idx)
            Case "EPS"
                Res = xBDT.Eps.MErr(Idx)
            Case "V"
                Res = xBDT.A.MErr(Idx)
            Case "E", "Q"
                Res = 0.0#
            Case "HTC"
                Res = 0.0#
            Case "NR", "RE"
                Res = 0.0#
            Case "QMIN"
                Res = 0.0#
            Case "UDE"
                Res = 0.0#
        End Select

        GetVarErrorX = Res
    End Function

    ''' <summary>
    ''' Writes a measurement error; components are written only when xBDT.MS(Idx) equals Idx, and
    ''' types without a stored error are ignored.
    ''' </summary>
    Public Sub SetVarErrorX(ByVal VarTP As String, ByVal Idx As Integer, ByVal Idx2 As Integer, ByVal dblErr As Double, ByRef xBDT As TypeBDT)

        Select Case VarTP

            Case "S", "MF", "HF", "M"
                xBDT.Strm.MErr(Idx) = dblErr
            Case "C"
                If Idx <> xBDT.MS(Idx) Then Exit Sub
                xBDT.C.MErr(Idx, Idx2) = dblErr
            Case "T"
                xBDT.T.MErr(Idx) = dblErr
            Case "P"
                xBDT.P.MErr(Idx) = dblErr
            Case "X"
                xBDT.X.MErr(Idx) = dblErr
            Case "EPS"
                xBDT.Eps.MErr(Idx) = dblErr
            Case "V"
                xBDT.A.MErr(Idx) = dblErr

            Case "E", "Q"

            Case "HTC"

            Case "NR", "RE"

            Case "QMIN"

            Case "UDE"

        End Select

    End Sub

    ''' <summary>
    ''' Resets BDT to a clone of BDT_Base, stores VariParam, and rewrites input values for types S,
    ''' T, P, X, EPS and V, then for component values; UDEs are left to ApplyVariant.
    ''' </summary>
    Public Sub PrepareVariant(ByVal VariParam As Integer)
        'prepare BDT - variables with unknown parameters (display type) must be replaced with value

        BDT = CloneObj(BDT_Base) 'so original file values of stream rates are not changed
        BDT.Vari.Param = VariParam

        PrepareVariRates("S", VariParam)
        PrepareVariRates("T", VariParam)
        PrepareVariRates("P", VariParam)
        PrepareVariRates("X", VariParam)
        PrepareVariRates("EPS", VariParam)
        PrepareVariRates("V", VariParam)

        PrepareVariConc(VariParam)

    End Sub

    ''' <summary>
    ''' For each variable of VarTP, chooses between the input and the output value by VariParam. 0
    ''' keeps the input; 1 takes the output when the live value type is n and BDT_Solv's type is not
    ''' NN; 2 takes the output whenever BDT_Solv's type is not NN. Example: parameter 1, live type
    ''' n, a BDT_Solv type that is not NN and output 12.5 make the input 12.5. The value is written
    ''' back even when unchanged, and an exception ends the loop with a message.
    ''' </summary>
    Public Sub PrepareVariRates(ByVal VarTP As String, ByVal VariParam As Integer)
        'prepare BDT - variables with unknown parameters must be replaced with value
        'StreamRates
        '--------------------------------------

        If VarTP = "C" Then Exit Sub
        If VarTP = "UDE" Then Exit Sub 'UDEs are prepared when applying

        Dim i As Integer, n As Integer, VarValue As Double
        Dim xVarTP As String = VarTP
        n = GetVarCount(VarTP)

        Try
            For i = 1 To n
                ' Each stream is resolved to its own type symbol; component values are handled by
                ' PrepareVariConc.
                If VarTP = "S" Then xVarTP = GetStrmSymbol(i) 'only for streams, not for component streams

                Dim VarName As String = GetVarName(xVarTP, i, 0)
                Dim OldValTP As String = GetValType(xVarTP, i, 0)
                Dim NewValTP As String = GetValTypeX(xVarTP, i, 0, BDT_Solv)

                VarValue = GetVarInpValue(xVarTP, i, 0)

                'get variable proper for chasing method
                Select Case VariParam

                    Case 0
                        'there is nothing to prepare

                    Case 1
                        If OldValTP = ValTP.n Then
                            If NewValTP <> ValTP.NN Then
                                VarValue = GetVarOutValue(xVarTP, i, 0)
                            End If
                        End If

                    Case 2
                        If NewValTP <> ValTP.NN Then
                            VarValue = GetVarOutValue(xVarTP, i, 0)
                        End If

                End Select

                Call SetVarInpValueX(xVarTP, i, 0, VarValue, BDT)

            Next i

        Catch ex As Exception
            ShowErrorNET("PrepareVariRates", ex, "")
        End Try

    End Sub

    ''' <summary>
    ''' Same rule as PrepareVariRates for component values. It compares BDT.C.Tp with BDT_Solv.C.Tp
    ''' at each stream and component, writes BDT.C.InV directly, and skips streams where
    ''' AreCompsBalanced fails.
    ''' </summary>
    Public Sub PrepareVariConc(ByVal VariParam As Integer)
        'prepare BDT - variables with unknown parameters must be replaced with value
        'StreamConcs 
        '--------------------------------------

        Dim VarValue As Double
        Dim i As Integer, j As Integer
        Dim xVarTP As String = "C"

        Try
            For i = 1 To BDT.Strm.n

                'only if stream-pos of component stream is same with i
                If Not AreCompsBalanced(i) Then Continue For

                For j = 1 To BDT.C.n

                    Dim VarName As String = GetVarName("S", i, 0)
                    Dim CompName As String = GetVarName(xVarTP, i, j)
                    Dim OldValTP As String = BDT.C.Tp(i, j)
                    Dim NewValTP As String = BDT_Solv.C.Tp(i, j)
                    VarValue = BDT.C.InV(i, j)

                    Select Case VariParam

                        Case 0
                            'there is nothing to prepare

                        Case 1
                            If OldValTP = ValTP.n Then
                                If NewValTP <> ValTP.NN Then
                                    VarValue = BDT.C.OutV(i, j)
                                End If
                            End If

                        Case 2
                            'use value as given in variant-tab
                            If NewValTP <> ValTP.NN Then
                                VarValue = BDT.C.OutV(i, j)
                            End If

                    End Select

                    BDT.C.InV(i, j) = VarValue
                Next j

            Next i

        Catch ex As Exception
            ShowErrorNET("PrepareVariConcs", ex, "")
        End Try

    End Sub


    ''' <summary>
    ''' Copies the rows and EXP file of variant OldVID to NewVID. Target rows are deleted first so
    ''' the copy replaces them, then each source row is saved under the new ID. If the source has no
    ''' rows, the routine beeps and stops, leaving the target with no rows and no copied EXP file.
    ''' </summary>
    Public Sub CopyVari2(ByVal OldVID As Integer, ByVal NewVID As Integer)
        'in tab VARIANTS2 find the records with this VID
        'if there, write all data into the same table with different VID

        Dim Success As Boolean
        DeleteVari2(NewVID, Success)

        Dim Vari2D = New String(-1, -1) {}
        Success = IsVari2Read(OldVID, 0, 0, "", Vari2D)
        If Success = False Then ErrBeep() : Exit Sub

        Dim i As Integer
        Dim pTP As String, pQ As Integer, pQNm As String, pC As Integer, pCNm As String, pUnt As String, pMTp As String, pMVal As String, pMErr As String, pVVal As String
        Dim MaxIdx As Integer

        MaxIdx = UBound(Vari2D, 1)
        For i = 0 To MaxIdx

            pTP = Vari2D(i, 1)
            pQ = Val(Vari2D(i, 2))
            pQNm = Vari2D(i, 3)
            pC = Val(Vari2D(i, 4))
            pCNm = Vari2D(i, 5)
            pUnt = Vari2D(i, 6)
            pMTp = Vari2D(i, 7)
            pMVal = Vari2D(i, 8)
            pMErr = Vari2D(i, 9)
            pVVal = Vari2D(i, 10)

            SaveVari2Row(NewVID, pTP, pQ, pQNm, pC, pCNm, pUnt, pMTp, pMVal, pMErr, pVVal)

        Next i

        CopyVariExt(OldVID, NewVID, ".EXP")

    End Sub

    ''' <summary>
    ''' Rewrites the stored rows of BDT.Vari.ID. All old rows are deleted first, then only variables
    ''' differing from BDT_Base are saved, so a variable reverted to its original value loses its
    ''' row.
    ''' </summary>
    Public Sub SaveVariant()
        Dim VID As Integer, Success As Boolean

        VID = BDT.Vari.ID

        DeleteVari2(VID, Success)

        SaveVariRates("S", VID)
        SaveVariRates("T", VID)
        SaveVariRates("P", VID)
        SaveVariRates("X", VID)
        SaveVariRates("EPS", VID)
        SaveVariRates("V", VID)

        SaveVariRates("UDE", VID)

        SaveVariConc(VID)
    End Sub

    ''' <summary>
    ''' Saves one VARIANTS2 row for each variable of VarTP that differs from BDT_Base. UDEs are
    ''' saved when the integer used status differs, with the status in MVAL. Other variables are
    ''' saved when the value type differs or, for type M, when the rounded value or error differs;
    ''' the row stores the value type, the error (type M only), and VVAL only when the value
    ''' changed.
    ''' </summary>
    Public Sub SaveVariRates(ByVal VarTP As String, ByVal VID As Integer)
        If VarTP = "C" Then Exit Sub
        Dim MyVar As String = VarTP
        Dim OldValTP As String, BaseValTP As String, Unit As String, Idx As Integer
        Dim VarValue As Double, VarValueX As Double, VarError As Double, VarErrorX As Double
        Dim VarID As String

        Dim n As Integer = GetVarCount(VarTP)

        Try

            For Idx = 1 To n

                ' Streams are saved under their own type symbol, matching what ApplyVariant does
                ' with stored "S" rows.
                If VarTP = "S" Then MyVar = GetStrmSymbol(Idx)

                OldValTP = GetValType(MyVar, Idx, 0)
                BaseValTP = GetValTypeX(MyVar, Idx, 0, BDT_Base)
                Unit = GetVarUnit(VarTP, Idx)

                VarValue = GetVarInpValue(MyVar, Idx, 0)
                VarValueX = GetVarInpValueX(MyVar, Idx, 0, BDT_Base)

                Dim MType As String = "null"
                Dim NewVal As String = "null"
                Dim NewVal2 As String = "null"

                If MyVar = "UDE" Then

                    ' Only differing UDEs get a row, with unit "1" and type n and no error or
                    ' value override.
                    If CInt(VarValue) <> CInt(VarValueX) Then 'save only changed UDE

                        NewVal = Str(CInt(VarValue))

                        SaveVari2Row(VID, "UDE", Idx, BDT.UDE.ID(Idx), 0, "", "1", ValTP.n, NewVal, "null", "null")

                    End If

                Else

                    'compare both the old and new value type
                    MType = OldValTP
                    VarError = GetVarError(MyVar, Idx, 0)
                    VarErrorX = GetVarErrorX(MyVar, Idx, 0, BDT_Base)

                    Dim nDec As Integer = 5
                    ' Both sides go through RoundOff with 5 before comparing, so differences that
                    ' it rounds away are not saved.
                    VarValue = RoundOff(VarValue, nDec)
                    VarValueX = RoundOff(VarValueX, nDec)
                    VarError = RoundOff(VarError, nDec)
                    VarErrorX = RoundOff(VarErrorX, nDec)

                    Dim changeValType As Boolean = (MType <> BaseValTP)
                    Dim changeVarVal As Boolean = IsNonZero(VarValue - VarValueX)
                    ' Value and error changes count only for measured variables, while a
                    ' value-type change counts for every type.
                    changeVarVal = changeVarVal And (MType = ValTP.M)
                    Dim changeVarError As Boolean = IsNonZero(VarError - VarErrorX)
                    changeVarError = changeVarError And (MType = ValTP.M)

                    NewVal = Trim(Str(VarValue))

                    Select Case MType

                        Case ValTP.M 'M
                            NewVal2 = Trim(Str(VarError))

                        Case ValTP.n, ValTP.f, ValTP.z

                    End Select

                    If changeValType Or changeVarVal Or changeVarError Then

                        VarID = GetVarID(MyVar, Idx, 0)
                        ' VVAL stays "null" unless the value itself changed, so ApplyVariant then
                        ' leaves the input value alone; MVAL is always "null" here.
                        If Not changeVarVal Then NewVal = "null"

                        SaveVari2Row(VID, MyVar, Idx, VarID, 0, "", Unit, MType, "null", NewVal2, NewVal)

                    End If

                End If
            Next Idx

        Catch ex As Exception
            MessageBox.Show(ex.Message, "SaveVariRates: " & VarTP)
        End Try

    End Sub

    ''' <summary>
    ''' Component counterpart of SaveVariRates, for streams where AreCompsBalanced holds. A row of
    ''' type "C" is saved, with the stream as QID/QNM and the component as CID/CNM, when the value
    ''' type differs from BDT_Base or, for type M, when the value or error differs.
    ''' </summary>
    Public Sub SaveVariConc(ByVal VID As Integer)

        Try
            Dim i As Integer, j As Integer
            Dim OldValTP As String, BaseValTP As String, Unit As String
            Dim VarValue As Double, VarValueX As Double, VarError As Double, VarErrorX As Double
            Dim VarID As String, CompName As String

            For i = 1 To BDT.Strm.n 'StrNum

                'only if stream-pos of component stream is same with i
                If Not AreCompsBalanced(i) Then Continue For

                For j = 1 To BDT.C.n 'ConNum

                    'get valType of BDT.C used until now (can be changed)
                    OldValTP = BDT.C.Tp(i, j)

                    'get original value type from the base task
                    BaseValTP = GetValTypeX("C", i, j, BDT_Base)

                    Dim changeValType As Boolean = (OldValTP <> BaseValTP)

                    VarValue = BDT.C.InV(i, j)
                    VarValueX = BDT_Base.C.InV(i, j)
                    VarError = GetVarError("C", i, j)
                    VarErrorX = GetVarErrorX("C", i, j, BDT_Base)

                    Dim nDec As Integer = 5
                    VarValue = RoundOff(VarValue, nDec)
                    VarValueX = RoundOff(VarValueX, nDec)
                    VarError = RoundOff(VarError, nDec)
                    VarErrorX = RoundOff(VarErrorX, nDec)

                    Dim NewVal As String = "null"
                    Dim NewVal2 As String = "null"

                    Dim changeVarVal As Boolean = IsNonZero(VarValue - VarValueX)
                    changeVarVal = changeVarVal And (OldValTP = ValTP.M)
                    Dim changeVarError As Boolean = IsNonZero(VarError - VarErrorX)
                    changeVarError = changeVarError And (OldValTP = ValTP.M)

                    NewVal = Str(VarValue)
                    Select Case OldValTP

                        Case ValTP.M 'M 
                            NewVal2 = Str(VarError)

                        Case ValTP.n, ValTP.f, ValTP.z

                    End Select

                    If changeValType Or changeVarVal Or changeVarError Then

                        VarID = GetVarID("S", i, 0)
                        CompName = GetVarID("C", i, j)
                        Unit = GetVarUnit("C", 0)

                        ' As for rates, VVAL is kept only when the value changed.
                        If Not changeVarVal Then NewVal = "null"

                        SaveVari2Row(VID, "C", i, VarID, j, CompName, Unit, OldValTP, "null", NewVal2, NewVal)

                    End If

                Next j

            Next i


        Catch ex As Exception
            MessageBox.Show(ex.Message, "SaveVariConc: C")
        End Try

    End Sub

    ''' <summary>
    ''' Three-way merge: for each variable of the listed types and each component value, the fields
    ''' that differ between NewBDT and OldBDT (value type, input value, error) are copied into
    ''' TrgBDT. Fields equal in both keep TrgBDT's own value. Example: old 80, new 85, target 80
    ''' makes the target 85; old and new both 80 with target 90 leaves the target at 90.
    ''' </summary>
    Public Sub UpdateVariant(ByVal NewBDT As TypeBDT, ByVal OldBDT As TypeBDT, ByRef TrgBDT As TypeBDT)
        'transfer the changes between NewBDT and OldBDT into TrgBDT
        '--------------------------------------
        Dim xx As Integer, n As Integer, j As Integer, i As Integer, Key1 As String
        Dim Arr() As String = New String() {"", VarTP.s, VarTP.T, VarTP.P, VarTP.X, VarTP.Eps, VarTP.V, VarTP.UDE}
        Dim ValTP_N As String, Unit_N As String, ValVal_N As Double, ValErr_N As Double
        Dim ValTP_O As String, Unit_O As String, ValVal_O As Double, ValErr_O As Double

        xx = NewBDT.Vari.ID

        For i = 1 To UBound(Arr)

            Key1 = Arr(i)
            n = GetVarCount(Key1)

            For j = 1 To n

                Unit_N = GetVarUnitX(Key1, j, NewBDT)
                ValTP_N = GetValTypeX(Key1, j, 0, NewBDT)
                ValVal_N = GetVarInpValueX(Key1, j, 0, NewBDT)
                ValErr_N = GetVarErrorX(Key1, j, 0, NewBDT)

                Unit_O = GetVarUnitX(Key1, j, OldBDT)
                ValTP_O = GetValTypeX(Key1, j, 0, OldBDT)
                ValVal_O = GetVarInpValueX(Key1, j, 0, OldBDT)
                ValErr_O = GetVarErrorX(Key1, j, 0, OldBDT)

                If ValTP_N <> ValTP_O Then
                    SetValTypeX(Key1, j, 0, ValTP_N, TrgBDT)
                End If

                If IsNonZero(ValVal_N - ValVal_O) Then
                    SetVarInpValueX(Key1, j, 0, ValVal_N, TrgBDT)
                End If

                If IsNonZero(ValErr_N - ValErr_O) Then
                    SetVarErrorX(Key1, j, 0, ValErr_N, TrgBDT)
                End If

            Next j
        Next i

        'now do the same for conc
        Key1 = "C"
        n = GetVarCount("S")

        ' Component stream positions run from 0, and component positions from 1 to the live task's
        ' BDT.C.n.
        For i = 0 To n

            For j = 1 To BDT.C.n

                Unit_N = GetVarUnitX(Key1, 0, NewBDT)
                ValTP_N = GetValTypeX(Key1, i, j, NewBDT)
                ValVal_N = GetVarInpValueX(Key1, i, j, NewBDT)
                ValErr_N = GetVarErrorX(Key1, i, j, NewBDT)

                Unit_O = GetVarUnitX(Key1, 0, OldBDT)
                ValTP_O = GetValTypeX(Key1, i, j, OldBDT)
                ValVal_O = GetVarInpValueX(Key1, i, j, OldBDT)
                ValErr_O = GetVarErrorX(Key1, i, j, OldBDT)

                If ValTP_N <> ValTP_O Then
                    SetValTypeX(Key1, i, j, ValTP_N, TrgBDT)
                End If

                If IsNonZero(ValVal_N - ValVal_O) Then
                    SetVarInpValueX(Key1, i, j, ValVal_N, TrgBDT)
                End If

                If IsNonZero(ValErr_N - ValErr_O) Then
                    SetVarErrorX(Key1, i, j, ValErr_N, TrgBDT)
                End If

            Next j
        Next i

    End Sub

    ''' <summary>
    ''' Reads all VARIANTS2 rows of VID both as a DataSet, which is returned, and into Array2D,
    ''' using the shorter column list for tables without VVAL. Returns Nothing when the database is
    ''' closed, and an exception is swallowed.
    ''' </summary>
    Public Function GetVari2Ds(ByVal VID As Integer, Optional ByRef Array2D As String(,) = Nothing) As DataSet

        ReDim Array2D(0, 0)  'no record found

        'check whether vari-db is open
        If Not IsVariOpen() Then Return Nothing

        Dim aFile1 As String = WRK.Path & WRK.JustName & "@V.ACCDB"

        'a new array is dimensioned and contains for each variant/variant variable certain record

        Dim FldList As String = GetVari2Cols()
        ' The VARIANTS2 column check runs on every call, so the column list always matches the
        ' table; the flag is still set here and IsVariantApplied resets it.
        'check whether all fields of VARIANTS2-tab are present in the database
        If Not IsVari2Updated() Then
            FldList = GetVari2ColsOld()
        End If
        If Not BDT.Vari.Updated Then
            BDT.Vari.Updated = True
        End If

        Dim bResult As DataSet = Nothing
        Try
            Dim sSql As String = "SELECT " & FldList & " FROM VARIANTS2 WHERE VID=" & VID & " "
            bResult = GetDataset(VDB.Dbs, sSql)
            ReadAllCols(bResult, Array2D)

        Catch ex As Exception

        Finally
            VDB.Rst = Nothing

        End Try

        Return bResult

    End Function

    Public Sub SaveVari2(ByVal con As OleDb.OleDbConnection, ByRef Array2D As String(,))
        'append table VARIANTS2 with SET OF VARIABLES given by Array2D
        '1. save data from Array2D into csv file
        '2. copy variables from this csv file into DB of Variants

        Dim TabName As String, FileCSV As String
        TabName = G_TabVar2

        'Disk file path
        FileCSV = WRK.Path & WRK.JustName & "@V.CSV"

        'make CSV-file with data from Array2D into variants-db-folder
        MakeVari2CSV(FileCSV, Array2D)

        If IsNothing(con) Then con = VDB.Dbs
        If con.State <> ConnectionState.Open Then con.Open()

        'Create the Command object and initialize
        Dim cmd As New OleDb.OleDbCommand
        cmd.Connection = con
        cmd.CommandType = CommandType.Text
        ' The text driver takes the folder as Database and the file name with its dot replaced by
        ' "#"; HDR=NO makes the first line count as data.
        cmd.CommandText = "INSERT INTO " & TabName & " SELECT * FROM [Text;FMT=Delimited;HDR=NO;IMEX=2;CharacterSet=437;ACCDB=NO;Database=" & System.IO.Path.GetDirectoryName(FileCSV) & "].[" & System.IO.Path.GetFileName(FileCSV).Replace(".", "#") & "]"

        Try
            cmd.ExecuteNonQuery()
        Finally
            'Close the Connection
            con.Close()
            cmd.Dispose()
        End Try

    End Sub


    'Creates CSV File from an array for access-import
    Sub MakeVari2CSV(ByVal FileCSV As String, ByVal Array2D As String(,))
        Dim i As Integer
        Dim VarFile As Integer

        'File exists?
        KillFile(FileCSV)
        ' The old file is deleted first; if it is still there, nothing is written, so old rows are
        ' not inserted again.
        If FilePresent(FileCSV) = True Then ErrBeep() : Exit Sub

        Try
            VarFile = FreeFile()
            FileOpen(VarFile, FileCSV, OpenMode.Output)

            ' Row 0 is skipped, and writing stops at the first row with an empty column 0;
            ' WriteLine writes the eleven values separated by commas, with strings in quotes.
            For i = 1 To Array2D.GetUpperBound(0)

                If String.IsNullOrEmpty(Array2D(i, 0)) Then Exit For

                WriteLine(VarFile, Array2D(i, 0), Array2D(i, 1), Array2D(i, 2), Array2D(i, 3), Array2D(i, 4), Array2D(i, 5), Array2D(i, 6), Array2D(i, 7), Array2D(i, 8), Array2D(i, 9), Array2D(i, 10))

            Next i

        Catch ex As Exception
            ErrBeep()
        Finally
            FileClose(VarFile)
        End Try

    End Sub


    ''' <summary>
    ''' Deletes the variant's file with extension Ext only when VID does not exceed the highest ID
    ''' in VARIANTS.
    ''' </summary>
    Public Sub DeleteVariExt(ByVal VID As Integer, ByVal Ext As String)
        'deletes the EXP file of the variant from the task folder

        Dim VariantName As String = WRK.Path & WRK.JustName & "@V" & VID & Ext

        Dim bResult As Boolean = False
        Dim MaxVariantID As Integer = GetMaxVariantID(bResult)
        If VID > MaxVariantID Then Exit Sub

        KillFile(VariantName) 'delete file in any case

    End Sub

    Public Sub CopyVariExt(ByVal OldVID As Integer, ByVal NewVID As Integer, ByVal Ext As String)
        'Copy the file of one variant into the file of another variant

        Dim TaskFile2 As String = WRK.Path & WRK.JustName & "@V" & OldVID & Ext
        Dim TaskFile1 As String = WRK.Path & WRK.JustName & "@V" & NewVID & Ext
        ' The target is removed first so the copy does not meet an existing file; the result of
        ' APIFileCopy is ignored.
        KillFile(TaskFile1)

        Dim ResultOK As Boolean
        ResultOK = APIFileCopy(TaskFile2, TaskFile1, 0)

    End Sub

    ''' <summary>
    ''' Position of a data source in src by its ID (0 when unknown); the sources are read first
    ''' when none are loaded.
    ''' </summary>
    Public Function GetSourceIdx(ByVal SrcID As String) As Integer
        If Trim(SrcID) = "" Then Return 0
        ' Sources are read only when none are loaded; if there are still none, the result is 0.
        If src.n = 0 Then ReadSources("", "")
        If src.n = 0 Then Return 0
        ' Math.Max turns any negative result of GetVectorIdx into 0.
        Return Math.Max(GetVectorIdx(1, Trim(SrcID), src.ID), 0)
    End Function

End Module
End Namespace
