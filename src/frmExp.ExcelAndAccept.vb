' Exports the rate and concentration tables of every tab page to Excel sheets, and copies edits
' from the rate grid (grdImp) and the concentration grid (grdImpC) back through update routines
' chosen by column. ExportToExcel walks the tabs and builds a transposed string matrix for each
' sheet through RetrieveRates or RetrieveConcs, MarkExcluded or MarkExcludedC, RetrieveFuncs and
' CombineImpExp, then passes all sheets to SaveExcelSheets. MarkExcludedC changes PAR.VarTP and
' chkExclVariableC, so ExportToExcel saves both first and puts them back at the end.
' AcceptLastChange commits the cell being edited into Rate2D or Conc2D, and AcceptExp or
' AcceptExpC then send each cell to AcceptRows or AcceptRowsC by column index. The remaining
' routines fill and preselect the concentration-basis combo, fit a grid to whole rows, copy
' exclusion arrays, count streams by concentration basis and build message texts.
Namespace Torlafen.Net
Partial Public Class frmExp
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Appends one column to ArrC and fills it with an exclusion mark for every row. For "S" the
    ''' flag comes from the G_OutOfExp entry for "C", and for "RE" from the entry for "RE" itself,
    ''' both read from L_OutOfExp. "IMB" returns with the new column left empty, and any other QTP
    ''' beeps and returns the same way. One flag fills the whole column, so every row gets the same
    ''' mark.
    ''' </summary>
    Public Sub MarkExcludedC(ByVal QTP As String, ByRef ArrC(,) As String)
        Dim i As Integer, p As Integer
        Dim COutAllTemp As Boolean, VariableType As String
        ' ReDim Preserve may only resize the last dimension, so the new column is added there and
        ' the row count stays UBound(ArrC, 0) + 1.
        Dim j As Integer = ArrC.GetUpperBound(1) + 1
        ReDim Preserve ArrC(ArrC.GetUpperBound(0), j)
        Select Case QTP
            Case "S"
                p = GetVarVectorIdx(0, "C", G_OutOfExp)
                COutAllTemp = L_OutOfExp(p)
                For i = 0 To ArrC.GetUpperBound(0)
                    ArrC(i, j) = L_OutOfExp(p).ToString
                Next
            Case "RE"
                p = GetVarVectorIdx(0, QTP, G_OutOfExp)
                COutAllTemp = L_OutOfExp(p)
                For i = 0 To ArrC.GetUpperBound(0)
                    ArrC(i, j) = L_OutOfExp(p).ToString
                Next
            Case "IMB"
                Return
            Case Else
                ErrBeep()
                Return
        End Select
        ' Converts the column to marks: a value whose Val is zero becomes an empty string and any
        ' other value becomes "x", so "1" gives "x" and "0" gives "".
        For i = 0 To ArrC.GetUpperBound(0)
            p = Val(ArrC(i, j))
            If p = 0 Then
                ArrC(i, j) = ""
            Else
                ArrC(i, j) = "x"
            End If
        Next
        VariableType = QTP
        ' The checkbox is set while PAR.VarTP is blank, and afterwards PAR.VarTP is left as QTP,
        ' not its earlier value. A caller that needs the old type must save and restore it, as
        ' ExportToExcel does.
        PAR.VarTP = ""
        chkExclVariableC.Checked = COutAllTemp
        PAR.VarTP = QTP
    End Sub

    ''' <summary>
    ''' Builds one string matrix per sheet, stored column-first as (column, row), with a name, ID,
    ''' header and format entry in parallel arrays. Every tab page except an "RE" tab gives a rate
    ''' sheet named from the tab text. When RetrieveRates reports ConcUsed, "S" and "RE" tabs also
    ''' give one concentration sheet that lists the sub-rows of every rate.
    ''' </summary>
    Public Sub ExportToExcel(ByVal tabImp As TabControl, ByVal grdImp As DataGridView, ByVal strHeadCapt As String)
        Dim c As Integer, r As Integer, Target_TPi As Integer, Target_TPk As Integer, Target_TPx As Integer
        Dim TargetTPiName As String, StmVariableType As String, tmpMatrix(,) As String
        Dim nRateCol As Integer, nRateRow As Integer, NumSub As Integer, TPx As Integer, ConcIdx As Integer
        Dim cExpNm() As String, cExpID() As String, cExpData()(,) As String
        Dim Hdr()() As String, ColFormats()() As String
        Dim tmpRates(-1, -1) As String, tmpConc(-1, -1) As String, tmpFuncs(-1, -1) As String
        Dim tmpRateExcl(-1, -1) As String, tmpConcExcl(-1, -1) As String, tmpConcFuncs(-1, -1) As String
        Dim R_VarTags() As String = {"", M11_DESC2.Msg(781, -1), M11_DESC2.Msg(121, -1),
                                       M11_DESC2.Msg(1626, -1), M11_DESC2.Msg(998, -1),
                                       M11_DESC2.Msg(953, -1), M11_DESC2.Msg(952, -1),
                                       M11_DESC2.Msg(721, -1), M11_DESC2.Msg(1449, -1),
                                       M11_DESC2.Msg(1969, -1), M11_DESC2.Msg(2127, -1),
                                       M11_DESC2.Msg(1509, -1), M11_DESC2.Msg(1634, -1),
                                       M11_DESC2.Msg(721, -1), M11_DESC2.Msg(2104, -1),
                                       M11_DESC2.Msg(2088, -1), M11_DESC2.Msg(2107, -1),
                                       M11_DESC2.Msg(124, -1)}
        Dim C_VarTags() As String = {"", M11_DESC2.Msg(126, -1) & "  " & "<" & M11_DESC2.Msg(132, -1) & ">",
                                       M11_DESC2.Msg(121, -1),
                                       M11_DESC2.Msg(1626, -1), M11_DESC2.Msg(998, -1),
                                       M11_DESC2.Msg(953, -1), M11_DESC2.Msg(952, -1),
                                       M11_DESC2.Msg(721, -1), M11_DESC2.Msg(1449, -1),
                                       M11_DESC2.Msg(1969, -1), M11_DESC2.Msg(2127, -1),
                                       M11_DESC2.Msg(1509, -1), M11_DESC2.Msg(1634, -1),
                                       M11_DESC2.Msg(721, -1), M11_DESC2.Msg(2104, -1),
                                       M11_DESC2.Msg(2088, -1), M11_DESC2.Msg(2107, -1),
                                       M11_DESC2.Msg(124, -1) & "  " & "<" & M11_DESC2.Msg(132, -1) & ">"}
        Dim RE_VarTags() As String = {"", M11_DESC2.Msg(105, -1) & "  " & "<" & M11_DESC2.Msg(50, -1) & ">",
                                       M11_DESC2.Msg(121, -1),
                                       M11_DESC2.Msg(1626, -1), M11_DESC2.Msg(998, -1),
                                       M11_DESC2.Msg(953, -1), M11_DESC2.Msg(952, -1),
                                       M11_DESC2.Msg(721, -1), M11_DESC2.Msg(1449, -1),
                                       M11_DESC2.Msg(1969, -1), M11_DESC2.Msg(2127, -1),
                                       M11_DESC2.Msg(1509, -1), M11_DESC2.Msg(1634, -1),
                                       M11_DESC2.Msg(721, -1), M11_DESC2.Msg(2104, -1),
                                       M11_DESC2.Msg(2088, -1), M11_DESC2.Msg(2107, -1),
                                       M11_DESC2.Msg(124, -1) & "  " & "<" & M11_DESC2.Msg(50, -1) & ">"}
        ' R_ColFormats and the three tag arrays each have 18 entries with a blank at index 0, and they
        ' must stay the same length.
        Dim R_ColFormats() As String = {"", "@", "@", "", "", "@", "@", "@", "@", "@", "@", "@", "@", "@", "@", "@", "@", "@"}
        ' allVarIdx is the index of the last sheet added. Starting at -1 puts the first sheet at
        ' 0, over the placeholder slot made by the ReDims below. If no tab yields a sheet, that
        ' slot stays Nothing and is still passed to SaveExcelSheets.
        Dim allVarIdx As Integer = -1, ConcUsed As Boolean
        ReDim cExpNm(0) : ReDim cExpID(0) : ReDim cExpData(0)
        ReDim Hdr(0) : ReDim ColFormats(0)
        ' PAR.VarTP and every exclusion checkbox are saved here because MarkExcludedC changes them
        ' while sheets are built; they are put back after the sheets are saved.
        Dim varTPsave As String = PAR.VarTP, VarTPxClicked As Boolean
        Dim tmpChk() As Boolean
        ReDim tmpChk(UBound(chkExclVariable))
        For r = 0 To UBound(tmpChk) : tmpChk(r) = chkExclVariable(r).Checked : Next r
        VarTPxClicked = chkExclVariableC.Checked
        With tabImp
            For TPx = 0 To .TabPages.Count - 1
                ' The tab page Name is the variable type passed to every retrieval call, while its
                ' Text becomes the sheet name.
                StmVariableType = .TabPages(TPx).Name
                '== rates 
                RetrieveRates(False, StmVariableType, PAR.VarIdx, tmpRateExcl, tmpRates, ConcUsed)
                ' Rate pipeline for the tab: RetrieveRates above fills the table, its exclusion
                ' array and ConcUsed; then MarkExcluded, RetrieveFuncs and CombineImpExp run with
                ' R_ColFormats. ConcUsed is set again for each tab and decides below whether that
                ' tab also gets a concentration sheet.
                MarkExcluded(StmVariableType, tmpRateExcl)
                RetrieveFuncs(StmVariableType, tmpRates, tmpFuncs)
                CombineImpExp(R_ColFormats, tmpRates, tmpRateExcl, tmpFuncs)
                ' nRateRow and nRateCol are upper bounds, not counts. nRateCol is also the index
                ' of the last column, which receives the variable description below.
                nRateRow = UBound(tmpRates, 1) : nRateCol = UBound(tmpRates, 2)
                ' RE tabs get no rate sheet. Their only sheet is the concentration sheet below,
                ' and only when ConcUsed is set.
                If StmVariableType <> "RE" Then
                    allVarIdx = allVarIdx + 1
                    ReDim Preserve cExpNm(allVarIdx)
                    ReDim Preserve cExpID(allVarIdx)
                    ReDim Preserve cExpData(allVarIdx)
                    ReDim Preserve Hdr(allVarIdx)
                    ReDim Preserve ColFormats(allVarIdx)
                    ' The tab text goes through CancelCode with "&" before it becomes part of the
                    ' sheet name "caption: tab text".
                    TargetTPiName = .TabPages(TPx).Text : CancelCode(TargetTPiName, "&")
                    cExpNm(allVarIdx) = strHeadCapt & ": " & TargetTPiName
                    cExpID(allVarIdx) = StmVariableType
                    Hdr(allVarIdx) = R_VarTags
                    ColFormats(allVarIdx) = R_ColFormats
                    ' The table is transposed: tmpRates is (row, column) but sheets are stored
                    ' (column, row), so a table with 4 rows and 18 columns gives tmpMatrix(17, 3).
                    ReDim tmpMatrix(UBound(tmpRates, 2), UBound(tmpRates, 1))
                    For Target_TPi = 0 To nRateRow
                        For Target_TPk = 0 To nRateCol
                            tmpMatrix(Target_TPk, Target_TPi) = tmpRates(Target_TPi, Target_TPk)
                            ' Select Case takes the first case that matches, so if nRateCol were
                            ' 0, 3 or 7 the last-column description would not be applied. Column 0
                            ' gets a leading apostrophe, which in Excel keeps the cell as text,
                            ' and any non-empty column 7 becomes "L".
                            Select Case Target_TPk
                                Case 0
                                    tmpMatrix(Target_TPk, Target_TPi) = "'" & tmpMatrix(Target_TPk, Target_TPi)
                                Case 3
                                    If tmpMatrix(Target_TPk, Target_TPi).EndsWith("%") Then
                                    End If
                                Case 7
                                    If tmpMatrix(Target_TPk, Target_TPi) <> "" Then tmpMatrix(Target_TPk, Target_TPi) = "L"
                                Case nRateCol
                                    ' rate name
                                    ' use original names with prefix and suffix 
                                    Target_TPx = GetVarPos(StmVariableType, tmpRates(Target_TPi, 0), "")
                                    tmpRates(Target_TPi, Target_TPk) = GetVarDesc(StmVariableType, Target_TPx, 0)
                                    tmpMatrix(Target_TPk, Target_TPi) = tmpRates(Target_TPi, Target_TPk)
                            End Select
                        Next Target_TPk
                    Next Target_TPi
                    cExpData(allVarIdx) = tmpMatrix
                End If
                ' Only "S" and "RE" tabs give a concentration sheet. "S" is skipped when
                ' BDT.Strm.n equals BDT.nEnS, and Continue For moves to the next tab page without
                ' adding a sheet.
                If ConcUsed Then
                    If StmVariableType = "S" Then
                        If BDT.Strm.n - BDT.nEnS = 0 Then Continue For
                    ElseIf StmVariableType = "RE" Then
                    Else
                        Continue For
                    End If
                    allVarIdx = allVarIdx + 1
                    ReDim Preserve cExpNm(allVarIdx)
                    ReDim Preserve cExpID(allVarIdx)
                    ReDim Preserve cExpData(allVarIdx)
                    ReDim Preserve Hdr(allVarIdx)
                    ReDim Preserve ColFormats(allVarIdx)
                    If StmVariableType = "S" Then
                        cExpNm(allVarIdx) = strHeadCapt & ": " & M11_DESC2.Msg(170, -1) & " " & M05_Common.GetTaskUnit("C", True)
                        cExpID(allVarIdx) = "C<S>"
                        Hdr(allVarIdx) = C_VarTags
                    ElseIf StmVariableType = "RE" Then
                        cExpNm(allVarIdx) = strHeadCapt & ": " & M11_DESC2.Msg(54, -1) & " " & M05_Common.GetTaskUnit("RE", True)
                        cExpID(allVarIdx) = "R<N>"
                        Hdr(allVarIdx) = RE_VarTags
                    End If
                    ColFormats(allVarIdx) = R_ColFormats
                    If StmVariableType = "S" Then
                        ' Allocates the rate count times (n + 1) rows as the upper bound. For 3
                        ' rates and BDT.C.n = 4 that is 3 × 5 = 15, so 16 rows; the rows not
                        ' needed are trimmed after the loop.
                        ReDim tmpMatrix(UBound(tmpRates, 2), (UBound(tmpRates, 1) + 1) * (BDT.C.n + 1))
                    ElseIf StmVariableType = "RE" Then
                        ReDim tmpMatrix(UBound(tmpRates, 2), (UBound(tmpRates, 1) + 1) * (BDT.Reac.n + 1))
                    End If
                    ' numRowsTot rises by 1 before each rate's block is written at numRowsTot + k,
                    ' so one row before every block stays unset. For "S" with two rates, BDT.C.n =
                    ' 3 and three concentration rows each: the first block fills rows 1-3 and
                    ' numRowsTot becomes 4. The second block fills rows 5-7 and numRowsTot ends at
                    ' 8, so the matrix is trimmed to rows 0-7 with rows 0 and 4 unset.
                    Dim numRowsTot As Integer = 0
                    For Target_TPi = 0 To UBound(tmpRates, 1)
                        numRowsTot = numRowsTot + 1
                        TargetTPiName = tmpRates(Target_TPi, 0)
                        If StmVariableType = "S" Then
                            Target_TPx = GetVarPos(StmVariableType, tmpRates(Target_TPi, 0), "")
                            ' A rate whose BDT.EnS entry is 1 gets no block. numRowsTot has
                            ' already risen by 1 for it, so it leaves one more unset row.
                            If BDT.EnS(Target_TPx) = 1 Then
                                Continue For
                            End If
                            ' RetrieveConcs refills tmpConc and tmpConcExcl for this rate. "S"
                            ' looks the position up under "S" and uses "C" for RetrieveFuncs,
                            ' while "RE" looks it up under "N".
                            RetrieveConcs(False, StmVariableType, Target_TPx, tmpConcExcl, tmpConc)
                            ' Each call changes PAR.VarTP and chkExclVariableC; both are restored
                            ' at the end of this method.
                            MarkExcludedC("S", tmpConcExcl)
                            RetrieveFuncs("C", tmpConc, tmpConcFuncs)
                            CombineImpExp(R_ColFormats, tmpConc, tmpConcExcl, tmpConcFuncs)
                        ElseIf StmVariableType = "RE" Then
                            Target_TPx = GetVarPos("N", tmpRates(Target_TPi, 0), "")
                            RetrieveConcs(False, StmVariableType, Target_TPx, tmpConcExcl, tmpConc)
                            MarkExcludedC(StmVariableType, tmpConcExcl)
                            RetrieveFuncs(StmVariableType, tmpConc, tmpConcFuncs)
                            CombineImpExp(R_ColFormats, tmpConc, tmpConcExcl, tmpConcFuncs)
                        End If
                        ' nRateRow and nRateCol are reused here as the bounds of this
                        ' concentration table.
                        nRateRow = UBound(tmpConc, 1) : nRateCol = UBound(tmpConc, 2)
                        For Target_TPk = 0 To nRateRow
                            Dim TargetTPkName As String = tmpConc(Target_TPk, 0)
                            For c = 0 To nRateCol
                                ' If() turns a Nothing entry into an empty string, so the EndsWith
                                ' and the comparison below never meet Nothing.
                                tmpMatrix(c, numRowsTot + Target_TPk) = If(tmpConc(Target_TPk, c), "")
                                Select Case c
                                    Case 0
                                        ' Column 0 keeps the concentration name with a leading
                                        ' apostrophe and adds the rate name in angle brackets, so
                                        ' name A under rate R1 becomes 'A  <R1>.
                                        tmpMatrix(c, numRowsTot + Target_TPk) = "'" & tmpMatrix(c, numRowsTot + Target_TPk) & "  " & "<" & tmpRates(Target_TPi, 0) & ">"
                                    Case 3
                                        If tmpMatrix(c, numRowsTot + Target_TPk).EndsWith("%") Then
                                        End If
                                    Case 7
                                        If tmpMatrix(c, numRowsTot + Target_TPk) <> "" Then tmpMatrix(c, numRowsTot + Target_TPk) = "L"
                                    Case nRateCol
                                        If StmVariableType = "S" Then
                                            'concentration sub variable name
                                            'use DtbID for validated imports, Desc for those calculated at runtime 
                                            ConcIdx = GetVectorIdx(1, TargetTPkName, BDT.C.ID)
                                            ' The concentration is found by its ID. BDT.C.DtbID
                                            ' wins over BDT.C.Desc, and when both are empty the
                                            ' last column keeps the value copied from tmpConc,
                                            ' without the rate suffix.
                                            If BDT.C.DtbID(ConcIdx) <> "" Then
                                                tmpMatrix(c, numRowsTot + Target_TPk) = BDT.C.DtbID(ConcIdx) & "  " & "<" & tmpRates(Target_TPi, 0) & ">"
                                            ElseIf BDT.C.Desc(ConcIdx) <> "" Then
                                                tmpMatrix(c, numRowsTot + Target_TPk) = BDT.C.Desc(ConcIdx) & "  " & "<" & tmpRates(Target_TPi, 0) & ">"
                                            End If
                                        ElseIf StmVariableType = "RE" Then
                                            'reaction sub variable name
                                            ConcIdx = GetVectorIdx(1, TargetTPkName, BDT.Reac.ID)
                                            ' A reaction's last column is replaced only when
                                            ' BDT.Reac.Desc is non-empty; otherwise the copied
                                            ' value stays.
                                            If BDT.Reac.Desc(ConcIdx) <> "" Then
                                                tmpMatrix(c, numRowsTot + Target_TPk) = BDT.Reac.Desc(ConcIdx) & "  " & "<" & tmpRates(Target_TPi, 0) & ">"
                                            End If
                                        End If
                                End Select
                            Next c
                        Next Target_TPk
                        ' "S" advances by BDT.C.n however many rows tmpConc held, whereas "RE"
                        ' advances by the actual row count of tmpConc.
                        If StmVariableType = "S" Then
                            If BDT.EnS(Target_TPx) = 0 Then numRowsTot = numRowsTot + BDT.C.n
                        ElseIf StmVariableType = "RE" Then
                            numRowsTot = numRowsTot + UBound(tmpConc, 1) + 1
                        End If
                    Next Target_TPi
                    ' Trims the row dimension, the last one so Preserve is allowed, to numRowsTot
                    ' rows. When numRowsTot is 0 the matrix keeps its allocated size.
                    If numRowsTot > 0 Then ReDim Preserve tmpMatrix(UBound(tmpMatrix, 1), numRowsTot - 1)
                    cExpData(allVarIdx) = tmpMatrix
                End If
            Next TPx
        End With
        ' Sheets were collected in tab order, and swapping entries i and n-i reverses them. With 4
        ' sheets (n = 3, NumSub = 1) 0 and 3 swap, then 1 and 2. With 5 sheets the middle one
        ' swaps with itself. ColFormats needs no swap because every entry is R_ColFormats.
        nRateCol = UBound(cExpNm)
        If nRateCol > 0 Then
            NumSub = nRateCol \ 2
            For Target_TPi = 0 To NumSub
                Swap(cExpNm(Target_TPi), cExpNm(nRateCol - Target_TPi))
                Swap(cExpID(Target_TPi), cExpID(nRateCol - Target_TPi))
                Swap(Hdr(Target_TPi), Hdr(nRateCol - Target_TPi))
                Swap(cExpData(Target_TPi), cExpData(nRateCol - Target_TPi))
            Next Target_TPi
        End If
        ' PrepareExcelPath("PRINT") runs before SaveExcelSheets. The arrays passed to
        ' SaveExcelSheets were built in step, so each index describes one sheet.
        PrepareExcelPath("PRINT")
        SaveExcelSheets(Nothing, cExpNm, cExpID, Hdr, ColFormats, cExpData, 7)
        ' PAR.VarTP is blank while the checkboxes are set back, as in MarkExcludedC, and then
        ' returns to the value saved on entry.
        PAR.VarTP = ""
        For r = 0 To UBound(tmpChk) : chkExclVariable(r).Checked = tmpChk(r) : Next r
        chkExclVariableC.Checked = VarTPxClicked
        PAR.VarTP = varTPsave
    End Sub

    ''' <summary>
    ''' Index defaults to 1. Any value outside 1-3 only beeps and shows nothing.
    ''' </summary>
    Public Sub ExpMessBar(ByVal Mess As String, Optional ByVal Index As Integer = 1)
        Select Case Index
            Case 1 : lblVariable.Text = Mess
            Case 2 : lblInfo.Text = Mess
            Case 3 : lblValue.Text = Mess
            Case Else : ErrBeep()
        End Select
    End Sub

    Public Sub RoundGridHeight(ByVal intHeight As Integer, ByRef dgv As DataGridView, Optional ByVal intMaxRows As Integer = 0)
        Dim intNumRows As Integer
        If dgv.Rows.Count > 0 Then
            ' The division is floating point, and subtracting 0.5 before the implicit conversion
            ' to Integer brings the result close to rounding down. With intHeight 200, a header of
            ' 25 and rows of 22 plus a 1-pixel divider: 175 / 23 = 7.61, minus 0.5 gives 7.11, so
            ' 7 rows and a height of 25 + 7 × 23 = 186.
            intNumRows = ((intHeight - dgv.ColumnHeadersHeight) / (dgv.Rows(0).Height + dgv.Rows(0).DividerHeight)) - 0.5
            ' intMaxRows caps the count only when it is above 1, so 0 or 1 means no cap. A grid
            ' without rows gets intHeight unchanged.
            If (intMaxRows > 1 AndAlso intNumRows > intMaxRows) Then intNumRows = intMaxRows
            intHeight = dgv.ColumnHeadersHeight + (intNumRows * (dgv.Rows(0).Height + dgv.Rows(0).DividerHeight))
        End If
        dgv.Height = intHeight
    End Sub

    ''' <summary>
    ''' Copies element by element into the existing BDT_OutOfExp array. The loop bound comes from
    ''' BDT_OutOfExp, so intOutOfExp must have at least as many entries.
    ''' </summary>
    Public Sub AcceptOuts(ByVal intOutOfExp() As Integer, ByRef BDT_OutOfExp() As Integer)
        Dim i As Integer
        For i = 0 To UBound(BDT_OutOfExp)
            BDT_OutOfExp(i) = intOutOfExp(i)
        Next
    End Sub

    ''' <summary>
    ''' Reverse of AcceptOuts, with the same bound: intOutOfExp must be at least as long as
    ''' BDT_OutOfExp.
    ''' </summary>
    Public Sub RestoreOuts(ByVal BDT_OutOfExp() As Integer, ByRef intOutOfExp() As Integer)
        Dim i As Integer
        For i = 0 To UBound(BDT_OutOfExp)
            intOutOfExp(i) = BDT_OutOfExp(i)
        Next
    End Sub

    ''' <summary>
    ''' ReDim without Preserve gives 13 zeroed counters, indices 0-12, so every BDT.ConcBas value
    ''' counted must lie in that range. A stream counts only when its BDT.EnS entry is 0 and BDT.MS
    ''' maps it to itself. MaxTP ends as the highest basis seen, or -1 when none is counted; for
    ''' example, ConcBas values 2, 2, 5 give CountTP(2) = 2, CountTP(5) = 1 and MaxTP = 5.
    ''' </summary>
    Public Sub CountConcTypes(ByRef CountTP() As Integer, Optional ByRef MaxTP As Integer = -1)
        Dim i As Integer, x As Integer
        ReDim CountTP(12)
        MaxTP = -1
        ' Streams are numbered from 1 to BDT.Strm.n here.
        For i = 1 To BDT.Strm.n
            If BDT.EnS(i) = 0 AndAlso i = BDT.MS(i) Then
                x = BDT.ConcBas(i)
                CountTP(x) = CountTP(x) + 1
                If MaxTP < x Then MaxTP = x
            End If
        Next
    End Sub

    ''' <summary>
    ''' cboCbase stays empty and disabled when BDT.BalBas is 4, when BDT.C.n is 1, when BDT.Strm.n
    ''' equals BDT.nEnS, or when IsEachDtbNameOK(0) fails. Otherwise it is bound to three items: a
    ''' blank entry valued "-1", then GetConcUnitsDesc(0) and GetConcUnitsDesc(1) valued "0" and
    ''' "1".
    ''' </summary>
    Public Sub FillCBase()
        Dim CBaseItems As New ArrayList()
        cboCbase.Items.Clear()
        cboCbase.Enabled = False
        If BDT.BalBas = 4 Then Return  '' currently no input of pseudoconcentration simulations
        If BDT.C.n = 1 Or BDT.Strm.n = BDT.nEnS Then Return
        If Not IsEachDtbNameOK(0) Then Return
        CBaseItems.Add(New clsItemMembers("", "-1"))
        CBaseItems.Add(New clsItemMembers(GetConcUnitsDesc(0), 0.ToString))
        CBaseItems.Add(New clsItemMembers(GetConcUnitsDesc(1), 1.ToString))
        cboCbase.Enabled = True
        If cboCbase.Enabled Then
            cboCbase.DataSource = CBaseItems
            cboCbase.DisplayMember = "Text"
            cboCbase.ValueMember = "Value"
        End If
        ' Nothing is selected after binding; SetCBase picks a default when the combo is next
        ' shown.
        If cboCbase.Items.Count > 0 Then cboCbase.SelectedIndex = -1
    End Sub

    ''' <summary>
    ''' Label and combo become visible only when the combo has items, PAR.VarTP is "S",
    ''' chkExclVariableC is unchecked and stream StrmPos has a BDT.EnS entry of 0; in every other
    ''' case both stay hidden.
    ''' </summary>
    Public Sub SetCBase(ByVal StrmPos As Integer)
        lblCBase.Visible = False : cboCbase.Visible = False
        If cboCbase.Items.Count = 0 Then Return
        If PAR.VarTP <> "S" Then Return
        If chkExclVariableC.Checked Then Return
        ' With no selection, index 0 (the blank item) is chosen when the "C" entry of BDT.OutOfExp
        ' is positive. Otherwise the index becomes BDT.OutOfExp(13), because vMax + 1 undoes the
        ' minus 1. With the three items FillCBase adds, that value must be 0-2 or the ComboBox
        ' throws.
        If cboCbase.SelectedIndex < 0 Then
            Dim p As Integer = GetVarVectorIdx(0, "C", G_OutOfExp)
            Dim vMax As Integer = BDT.OutOfExp(13) - 1
            If BDT.OutOfExp(p) > 0 Then
                cboCbase.SelectedIndex = 0
            Else
                cboCbase.SelectedIndex = vMax + 1
            End If
        End If
        If cboCbase.SelectedIndex < 0 Then Return
        lblCBase.Visible = (BDT.EnS(StrmPos) = 0)
        cboCbase.Visible = (BDT.EnS(StrmPos) = 0)
    End Sub

    ''' <summary>
    ''' Returns the combo index, not a unit code: 1 for GetConcUnitsDesc(0) and 2 for
    ''' GetConcUnitsDesc(1). It returns 0 for the blank item, for no selection, when the combo is
    ''' disabled, or when the "C" entry of BDT.OutOfExp is nonzero.
    ''' </summary>
    Public Function GetTargetCBase(ByRef cboCBase As ComboBox) As Integer
        Dim i As Integer, p As Integer
        GetTargetCBase = 0
        If cboCBase.Enabled Then
            p = GetVarVectorIdx(0, "C", G_OutOfExp)
            If BDT.OutOfExp(p) Then Return 0  '' all concentrations out of expression
            i = cboCBase.SelectedIndex
            If i > -1 Then Return i
        End If
    End Function

    ''' <summary>
    ''' Routes one rate-grid cell by column index. Columns 0, 4 and 7, and any index not listed,
    ''' change nothing; the update routines receive only the rate position and the grid row.
    ''' </summary>
    Public Sub AcceptRows(ByVal RatePos As Integer, ByVal RowIndex As Integer, ByVal ColIndex As Integer, ByVal strVal As String)
        Select Case ColIndex
            Case 0 '' Variable blank
                '' replicate name 
            Case 1 '' Type
                Update_TP(RatePos, RowIndex)
            Case 2 '' Value
                Update_VAL(RatePos, RowIndex)
            Case 3 '' Error
                Update_ERR(RatePos, RowIndex)
            Case 4 ''  Uncert
                '' replicate name
            Case 5, 6 '' Ref, Tag
                Update_Ref(RatePos, RowIndex)
            Case 7 '' Desc
                '' replicate name 
        End Select
    End Sub

    ''' <summary>
    ''' Counterpart of AcceptRows for the concentration grid, calling the UpdateC_ routines with the
    ''' same column-to-routine mapping.
    ''' </summary>
    Public Sub AcceptRowsC(ByVal RatePos As Integer, ByVal ConcPos As Integer, ByVal RowIndex As Integer, ByVal ColIndex As Integer, ByVal strVal As String)
        Select Case ColIndex
            Case 0 '' Variable
                '' replicate name 
            Case 1 '' Type
                UpdateC_TP(RatePos, RowIndex)
            Case 2 '' Value
                UpdateC_VAL(RatePos, RowIndex)
            Case 3 '' Error
                UpdateC_ERR(RatePos, RowIndex)
            Case 4 ''  Uncert
                '' replicate name
            Case 5, 6 '' Ref, Tag
                UpdateC_Ref(RatePos, RowIndex)
            Case 7 '' Desc
                '' replicate name 
        End Select
    End Sub

    ''' <summary>
    ''' Covers every row and column of Rate2D, or one row or one column when OneRow or OneCol is in
    ''' range; a negative or too large value falls back to the full range. Grid rows must line up
    ''' with Rate2D rows, and every cell in range needs a Value that is not Nothing, or ToString
    ''' throws.
    ''' </summary>
    Public Sub AcceptExp(ByVal VarTP As String, Optional ByVal OneRow As Integer = -1, Optional ByVal OneCol As Integer = -1)
        Dim r As Integer, c As Integer, intRatePos As Integer, strVal As String
        Dim fstRow As Integer = 0, lstRow As Integer = UBound(Rate2D, 1)
        If OneRow > -1 And OneRow <= lstRow Then fstRow = OneRow : lstRow = OneRow
        Dim fstCol As Integer = 0, lstCol As Integer = UBound(Rate2D, 2)
        If OneCol > -1 And OneCol <= lstCol Then fstCol = OneCol : lstCol = OneCol
        For r = fstRow To lstRow
            ' Each grid row is mapped to its rate position once, and all its columns share that
            ' position.
            intRatePos = GetRatePos(r)
            For c = fstCol To lstCol
                strVal = grdImp.Rows.Item(r).Cells(c).Value.ToString()
                AcceptRows(intRatePos, r, c, strVal)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Handles one concentration row: RowIndex is the rate-grid row used by GetRatePos, and
    ''' RowIndexC is the grdImpC row whose cells are read. Columns span the second dimension of
    ''' Conc2D unless OneCol narrows them.
    ''' </summary>
    Public Sub AcceptExpC(ByVal VarTP As String, ByVal RowIndex As Integer, ByVal RowIndexC As Integer, Optional ByVal OneCol As Integer = -1)
        Dim c As Integer, intRatePos As Integer, intConcPos As Integer, strVal As String
        Dim fstCol As Integer = 0, lstCol As Integer = UBound(Conc2D, 2)
        If OneCol > -1 And OneCol <= lstCol Then fstCol = OneCol : lstCol = OneCol
        intRatePos = GetRatePos(RowIndex)
        intConcPos = GetConcPos(RowIndexC)
        For c = fstCol To lstCol
            strVal = grdImpC.Rows.Item(RowIndexC).Cells(c).Value.ToString
            AcceptRowsC(intRatePos, intConcPos, RowIndexC, c, strVal)
        Next
    End Sub

    ''' <summary>
    ''' In each grid, the cell being edited has its EditedFormattedValue written into the cell and
    ''' into Rate2D or Conc2D at the same row and column, and only that cell is passed on. grdImp
    ''' needs a current cell whenever it has rows; grdImpC is handled only while it is visible.
    ''' </summary>
    Public Sub AcceptLastChange()
        Dim rateIdx As Integer = -1, concIdx As Integer = -1
        With grdImp
            If .Rows.Count = 0 Then Exit Sub
            If Not IsNothing(.CurrentCell.EditedFormattedValue) Then
                rateIdx = .CurrentCell.RowIndex
                .CurrentCell.Value = .CurrentCell.EditedFormattedValue
                Rate2D(rateIdx, (.CurrentCell.ColumnIndex)) = .CurrentCell.Value.ToString()
                AcceptExp(PAR.VarTP, rateIdx, .CurrentCell.ColumnIndex)
            End If
        End With
        With grdImpC
            If .Visible AndAlso .Rows.Count > 0 Then
                If Not IsNothing(.CurrentCell.EditedFormattedValue) Then
                    concIdx = .CurrentCell.RowIndex
                    .CurrentCell.Value = .CurrentCell.EditedFormattedValue
                    Conc2D(concIdx, (.CurrentCell.ColumnIndex)) = .CurrentCell.Value.ToString()
                    ' rateIdx is the rate grid's current row. It is still -1 when that grid's
                    ' cell had no edited value.
                    AcceptExpC(PAR.VarTP, rateIdx, concIdx, .CurrentCell.ColumnIndex)
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' The first line names the rate under column 0's header. K 2 and K 3 each add a message text,
    ''' the header of column K and a closing text; any other K returns only the first line.
    ''' </summary>
    Public Function GetValErrMess(ByVal K As Integer, ByVal RateNm As String) As String
        GetValErrMess = grdImp.Columns(0).HeaderText & " '" & RateNm & "':" & vbCrLf
        Select Case K
            Case 2
                GetValErrMess = GetValErrMess & M11_DESC2.Msg(5, -1) & grdImp.Columns(K).HeaderText & "' !" & vbCrLf & vbCrLf
                GetValErrMess = GetValErrMess & M11_DESC2.Msg(7, -1) & " " & M11_DESC2.Msg(8, -1) & "."
            Case 3
                GetValErrMess = GetValErrMess & M11_DESC2.Msg(3, -1) & grdImp.Columns(K).HeaderText & "' !" & vbCrLf & vbCrLf
                GetValErrMess = GetValErrMess & M11_DESC2.Msg(7, -1) & " " & M11_DESC2.Msg(6, -1) & "."
        End Select
    End Function

    ''' <summary>
    ''' Unlike GetValErrMess, this returns an empty string for any K other than 2 or 3, and puts a
    ''' blank line after the name line.
    ''' </summary>
    Public Function GetCValErrMess(ByVal K As Integer, ByVal ConcNm As String) As String
        GetCValErrMess = ""
        Select Case K
            Case 2
                GetCValErrMess = grdImpC.Columns(0).HeaderText & " '" & ConcNm & "':" & vbCrLf & vbCrLf
                GetCValErrMess = GetCValErrMess & M11_DESC2.Msg(5, -1) & grdImpC.Columns(K).HeaderText & "' !"
                GetCValErrMess = GetCValErrMess & vbCrLf & vbCrLf & M11_DESC2.Msg(7, -1) & " " & M11_DESC2.Msg(8, -1) & "."

            Case 3
                GetCValErrMess = grdImpC.Columns(0).HeaderText & " '" & ConcNm & "':" & vbCrLf & vbCrLf
                GetCValErrMess = GetCValErrMess & M11_DESC2.Msg(3, -1) & grdImpC.Columns(K).HeaderText & "' !"
                GetCValErrMess = GetCValErrMess & vbCrLf & vbCrLf & M11_DESC2.Msg(7, -1) & " " & M11_DESC2.Msg(6, -1) & "."
        End Select
    End Function

    ''' <summary>
    ''' Only K = 5 yields text; any other K gives an empty string.
    ''' </summary>
    Public Function GetTagErrMess(ByVal K As Integer, ByVal RateNm As String) As String
        GetTagErrMess = ""
        Select Case K
            Case 5
                GetTagErrMess = GetTagErrMess & grdImp.Columns(0).HeaderText & " '" & RateNm & "':" & vbCrLf
                GetTagErrMess = GetTagErrMess & M11_DESC2.Msg(1637, -1) & grdImp.Columns(K).HeaderText & "' !"
                GetTagErrMess = GetTagErrMess & vbCrLf & vbCrLf & M11_DESC2.Msg(1638, -1)
        End Select
    End Function

    ''' <summary>
    ''' Names the rate under grdImp's first header and the concentration under grdImpC's, then takes
    ''' the header of column K from grdImpC. Again only K = 5 yields text.
    ''' </summary>
    Public Function GetCTagErrMess(ByVal K As Integer, ByVal RateNm As String, ByVal ConcNm As String) As String
        GetCTagErrMess = ""
        Select Case K
            Case 5
                GetCTagErrMess = GetCTagErrMess & grdImp.Columns(0).HeaderText & " '" & RateNm & "':" & vbCrLf
                GetCTagErrMess = GetCTagErrMess & grdImpC.Columns(0).HeaderText & " '" & ConcNm & "':" & vbCrLf & vbCrLf
                GetCTagErrMess = GetCTagErrMess & M11_DESC2.Msg(1637, -1) & grdImpC.Columns(K).HeaderText & "' !"
                GetCTagErrMess = GetCTagErrMess & vbCrLf & vbCrLf & M11_DESC2.Msg(1638, -1)
        End Select
    End Function

End Class
End Namespace
