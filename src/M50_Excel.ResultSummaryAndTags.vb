' Collects result tables into one growing summary array, builds the class, import-tag and
' export-tag text shown for each result variable, and formats ranges in a live Excel workbook.
' ResultsToExcel4 reads EX.ArrM, passes it to ResultsToSumArr, and then relabels the first column
' name from EX.TabM. GetClass, GetITag and GetETag all pick a field from the BDT structure by
' variable type (QTP) and index ii; the C type also uses CID and the index mapping BDT.MS.
' FormatTheRange selects a range and then calls FormatTheRangeBorders, which works on whatever
' range is currently selected.
Option Strict Off
Option Explicit On

Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.VisualBasic.FileIO
Namespace Torlafen.Net
Partial Module M50_Excel
    '
    Public Sub ResultsToExcel4(SheetNm As String, ByRef ColNm() As String, ByRef SumArr(,) As Object)
        '
        '--- Tabular, list of variables
        '
        If Trim(SheetNm) = "" Then
            '     not called for now
            Exit Sub
        End If
        '
        If UBound(EX.ArrM, 2) < 1 Then Exit Sub
        '
        Dim j1, j2 As Integer
        ' EX.ArrM has records along dimension 1 and attributes along dimension 2, as
        ' ResultsToSumArr reads it.
        j1 = UBound(EX.ArrM, 2)
        j2 = UBound(EX.ArrM, 1)
        ' ResultsToSumArr copies rows 0 to j2-1, so an upper bound of 0 would add nothing;
        ' stopping here skips that empty call.
        If j2 <= 0 Then Exit Sub
        '
        ResultsToSumArr(EX.ArrM, ColNm, SumArr)
        '
        If G_EPPlus = False Then
            '   CLOSED XLSB BOOK
            If G_Wkb Is Nothing Then
                Exit Sub
            End If
        End If
        '
        Select Case EX.TabM
            Case VarTP.MF, VarTP.HF, VarTP.M
                ColNm(1) = Msg(132, -1)     '-- stream number
                '
            Case VarTP.C
                ColNm(1) = Msg(126, -1) & " <" & Msg(132, -1) & ">"   '-- stage number
                '
            Case VarTP.Re
                ColNm(1) = Msg(105, -1) & " <" & Msg(50, -1) & ">"
                '
            Case VarTP.Q, VarTP.HTC
                ColNm(1) = Msg(542, -1)   '-- RUN
                '
                '
        End Select

    End Sub
    '
    Public Sub ResultsToSumArr(ByRef ExcArrM(,) As Object, ByRef ColNm() As String, ByRef SumArr(,) As Object)
        '
        Dim j1, j2 As Integer
        '
        If UBound(ExcArrM, 2) < 1 Then
            ' With no attribute columns, ColNm shrinks to a single empty slot and SumArr is left
            ' unchanged.
            ReDim ColNm(0 To 0)
            Exit Sub
        End If
        '
        j1 = UBound(ExcArrM, 2)
        j2 = UBound(ExcArrM, 1)
        '
        ReDim ColNm(0 To j1)
        ' Slot 0 stays blank and slots 1 to 10 get fixed headings, whatever the width j1 of
        ' ExcArrM.
        ColNm(0) = ""
        ColNm(1) = Msg(1870, -1) '-- case ID
        ColNm(2) = Msg(124, -1)  '-Tp
        ColNm(3) = Msg(121, -1)  ' Value
        ColNm(4) = Msg(1626, -1) ' Metric
        ColNm(5) = Msg(998, -1)  '-Unit
        ColNm(6) = Msg(1663, -1)  '-Nitro
        ColNm(7) = Msg(1665, -1)  '-Visc
        ColNm(8) = Msg(721, -1)  '-T
        ColNm(9) = Msg(1666, -1)  '-Char1
        ColNm(10) = Msg(1667, -1) '-char2
        '
        If j2 <= 0 Then Exit Sub
        '
        Dim i0, irow, icol, j As Integer
        Dim i As Long
        '
        If Not IsArrayOK(SumArr) Then
            ' SumArr is laid out transposed: row r holds attribute r and each column holds one
            ' record. On the first call, column 0 is created as a label column: row 0 gets the
            ' Value text and rows 1 to j1 get the headings.
            ReDim SumArr(0 To j1, 0 To 0)
            SumArr(0, 0) = Msg(121, -1) '-Value
            For i = 1 To j1
                SumArr(i, 0) = ColNm(i)
            Next i
        End If
        ' Each call appends j2 new columns after the existing ones. For example, a first call with
        ' j2=3 gives i0=0, grows the array to columns 0..3 and fills 1..3. A second call with j2=2
        ' then gives i0=3, irow=4 and fills columns 4..5.
        i0 = UBound(SumArr, 2)  'Col before new table
        irow = i0 + 1
        ' ReDim Preserve can only change the last dimension, which is why records are stored as
        ' columns and the row count stays j1.
        ReDim Preserve SumArr(0 To j1, 0 To i0 + j2) 'new Col in array
        For i = 0 To j2 - 1
            ' Row 0 of each new column records the table type that was current when it was added,
            ' so tables of different types can share the array.
            SumArr(0, irow + i) = EX.TabM
            For j = 0 To j1 - 1
                ' Source column j goes to row j+1 because row 0 holds the type.
                SumArr(j + 1, irow + i) = ExcArrM(i, j)
            Next j
        Next i
    End Sub
    '
    '
    Public Function GetErr(TheType As String, TheErr As Double) As String
        '
        Select Case TheType
            Case ValTP.M
                ' A negative TheErr marks a percentage. For example, -5 gives " 5%" and 0.2 gives
                ' " .2". Str puts a leading space before non-negative numbers.
                If IsGEZero(TheErr) Then
                    GetErr = Str(TheErr)
                Else
                    GetErr = Str(-TheErr) & "%"
                End If
                '
            Case ValTP.f
                GetErr = "0"
                '
            Case Else
                GetErr = ""
        End Select

    End Function
    '
    Public Function GetClass(QTP As String, ii As Integer, Optional CID As Integer = 0) As String
        '
        Dim TheValue As String = ValTP.n
        '
        Select Case QTP
            Case VarTP.MF
                TheValue = BDT.Strm.Tp(ii)
            Case VarTP.C
                TheValue = BDT.C.Tp(BDT.MS(ii), CID)
            Case VarTP.HF
                TheValue = BDT.Strm.Tp(ii)
            Case VarTP.T
                TheValue = BDT.T.Tp(ii)
            Case VarTP.P
                TheValue = BDT.P.Tp(ii)
            Case VarTP.X
                TheValue = BDT.X.Tp(ii)
            Case VarTP.Eps
                TheValue = BDT.Eps.Tp(ii)
            Case VarTP.V
                TheValue = BDT.A.Tp(ii)
            Case VarTP.M
                TheValue = BDT.Strm.Tp(ii)
        End Select
        ' The loaded value is kept in TheValue and is assigned as the result after this block.
        If BDT.Solved Then
            Select Case QTP
                Case VarTP.MF
                    GetClass = BDT_Anal.Strm.Tp(ii)
                Case VarTP.C
                    GetClass = BDT_Anal.C.Tp(BDT.MS(ii), CID)
                Case VarTP.HF
                    GetClass = BDT_Anal.Strm.Tp(ii)
                Case VarTP.T
                    GetClass = BDT_Anal.T.Tp(ii)
                Case VarTP.P
                    GetClass = BDT_Anal.P.Tp(ii)
                Case VarTP.X
                    GetClass = BDT_Anal.X.Tp(ii)
                Case VarTP.Eps
                    GetClass = BDT_Anal.Eps.Tp(ii)
                Case VarTP.V
                    GetClass = BDT_Anal.A.Tp(ii)
                Case VarTP.M
                    GetClass = BDT_Anal.Strm.Tp(ii)
            End Select
        End If
        GetClass = TheValue
        '
    End Function
    '
    Public Function GetITag(QTP As String, ii As Integer, Optional CID As Integer = 0) As String
        '
        Dim TheTarget As String = ""
        Dim IMPTag As String = ""
        Dim IMPVar As String = ""
        Dim ImpRef As String = ""
        Dim VarUnits As String
        '
        Select Case QTP
            Case VarTP.MF
                ImpRef = BDT.Strm.ImpRef(ii)
            Case VarTP.C
                ' For C, BDT.MS(ii) first maps ii to the index used by BDT.C, and CID picks the
                ' second index; GetETag does the same.
                ImpRef = BDT.C.ImpRef(BDT.MS(ii), CID)  'Format multi lines
            Case VarTP.HF
                ImpRef = BDT.Strm.ImpRef(ii)
            Case VarTP.T
                ImpRef = BDT.T.ImpRef(ii)
            Case VarTP.P
                ImpRef = BDT.P.ImpRef(ii)
            Case VarTP.X
                ImpRef = BDT.X.ImpRef(ii)
            Case VarTP.Eps
                ImpRef = BDT.Eps.ImpRef(ii)
            Case VarTP.V
                ImpRef = BDT.A.ImpRef(ii)
            Case VarTP.M
                ImpRef = BDT.Strm.ImpRef(ii)
        End Select
        '
        If ImpRef = "" Then
            GetITag = ""
            Exit Function
        End If
        '
        VarUnits = ""
        ' TheTarget, IMPVar and VarUnits are read after this call, so they serve as its outputs.
        IMP_Unpack(ImpRef, "", TheTarget, IMPVar, VarUnits, "", "", "", False)
        '
        If IMPVar <> "" Then
            ' When the reference carries no units, the task's unit for this type fills the
            ' brackets. For example, target "T1" and variable "FI101" with a unit of kg/h give
            ' "T1:FI101[kg/h]".
            If VarUnits = "" Then VarUnits = GetTaskUnit(QTP, False)
            IMPVar = TheTarget & ":" & IMPVar & "[" & VarUnits & "]" & IMPTag
        End If
        GetITag = IMPVar
        '
    End Function
    '
    Public Function GetETag(QTP As String, ii As Integer, Optional CID As Integer = 0) As String
        '
        Dim Exp As String = ""
        Dim Exp2 As String = ""
        Dim Exp1 As String = ""
        '
        Select Case QTP
            Case VarTP.MF
                Exp = BDT.Strm.ExpTag(ii)
            Case VarTP.C
                Exp = BDT.C.ExpTag(BDT.MS(ii), CID)
            Case VarTP.HF
                Exp = BDT.Strm.ExpTag(ii)
            Case VarTP.T
                Exp = BDT.T.ExpTag(ii)
            Case VarTP.P
                Exp = BDT.P.ExpTag(ii)
            Case VarTP.X
                Exp = BDT.X.ExpTag(ii)
            Case VarTP.Eps
                Exp = BDT.Eps.ExpTag(ii)
            Case VarTP.V
                Exp = BDT.A.ExpTag(ii)
            Case VarTP.M
                Exp = BDT.Strm.ExpTag(ii)
            Case VarTP.QMIN
                Exp = BDT.ExpQmin
                ' QMIN has a single global export tag and returns here, before the export target
                ' checks below. If the tag unpacks to no name, a name is generated and SQL.EPrefix
                ' is put in front of it.
                EXP_Unpack(Exp, GetVarUnit("QMIN", 0), Exp1, Exp2, True)
                If Exp1 = "" Then
                    Exp1 = GetQminName(1, 0)
                    Exp1 = Trim(SQL.EPrefix) & Exp1
                End If
                GetETag = Exp1
                Exit Function
            Case VarTP.HTC
                Exp = BDT.Exch.ExpTagHTC(ii)
            Case VarTP.Q
                Exp = BDT.Exch.ExpTagQ(ii)
        End Select
        '
        If BDT.ExpTarget = "" Then
            GetETag = ""
            Exit Function
        End If
        '
        Dim j As Integer
        '
        j = GetTargetIdx(BDT.ExpTarget)
        If j = 0 Then
            GetETag = ""
            Exit Function
        End If
        '
        If Exp <> "" Then
            Dim Exp0 As String
            Exp0 = GetTaskUnit(QTP, False)
            ' Exp0 first holds the task unit passed to EXP_Unpack. The name read back in Exp1 and
            ' the unit in Exp2 are then used to build the tag.
            EXP_Unpack(Exp, Exp0, Exp1, Exp2, False)
            If Exp1 <> "" Then
                Dim Delim As String
                Dim Delim2 As String
                Delim = TRG.Delim(j)
                Delim2 = TRG.DELIM2(j)
                If TRG.CALC(j) <> "" Then
                    ' PREF2 of 0 puts the target's CALC text before the name, and any other value
                    ' puts it after. For example, CALC "AVG", DELIM2 "_", name "TI5" and unit
                    ' "degC" give "AVG_TI5[degC]" or "TI5_AVG[degC]".
                    If TRG.PREF2(j) = 0 Then
                        Exp0 = TRG.CALC(j) & Delim2 & Exp1
                    Else
                        Exp0 = Exp1 & Delim2 & TRG.CALC(j)
                    End If
                    Exp1 = Exp0 & "[" & Exp2 & "]"
                    GetETag = Exp1
                    Exit Function
                End If
            End If
        End If
        '
        Dim ExportTrg As String
        Dim ExportVar As String
        Dim ExportID As String
        Dim VarUnit As String
        '
        ExportTrg = GetExportName(QTP, ii, CID, j)
        ExportVar = GetVarName2(ExportTrg, j, 1)
        ' GetVarID takes a reaction extent by reaction node and its place there, not by node and
        ' reaction as GetExportName does.
        If QTP <> VarTP.Re Then ExportID = GetVarID(QTP, ii, CID)
        VarUnit = GetTaskUnit(QTP, True)
        Exp1 = ExportVar & VarUnit
        GetETag = Exp1
        '
    End Function
    '
    '
    Public Sub FormatTheRange(ByRef objBook As Object, iRowStart As Integer, iColStart As Integer, VertShift As Integer, HorzShift As Integer, FtSize As Integer, Align As Integer, FtBold As Boolean, OutsideBord As Boolean, InsideVert As Boolean, InsideHorz As Boolean, Optional ColWidth As Integer = -1)
        '
        If FtSize = 0 Then FtSize = 10
        '
        objBook.application.Range(objBook.application.Cells(iRowStart, iColStart), objBook.application.Cells(iRowStart, iColStart).Offset(VertShift, HorzShift)).Select
        '
        With objBook.application.Selection
            .font.Size = FtSize
            .font.Bold = FtBold
            .HorizontalAlignment = Align
        End With
        '
        FormatTheRangeBorders(objBook, OutsideBord, 7, -4138)
        FormatTheRangeBorders(objBook, OutsideBord, 10, -4138)
        FormatTheRangeBorders(objBook, OutsideBord, 8, -4138)
        FormatTheRangeBorders(objBook, OutsideBord, 9, -4138)
        FormatTheRangeBorders(objBook, InsideVert, 11, 2)
        FormatTheRangeBorders(objBook, InsideHorz, 12, 2)
        '
        If ColWidth > -1 Then
            With objBook.application.Selection
                If ColWidth > 0 Then
                    .ColumnWidth = ColWidth
                    .ShrinkToFit = True
                Else
                    .ShrinkToFit = False
                End If
            End With
        End If
        '
        objBook.application.Range(objBook.application.Cells(iRowStart, iColStart), objBook.application.Cells(iRowStart, iColStart).Offset(VertShift, HorzShift)).Select
    End Sub
    '
    Public Sub FormatTheRangeBorders(ByRef objBook As Object, TheBoard As Boolean, TheEdge As Integer, TheWeight As Integer)
        '
        If TheBoard = True Then
            ' This acts on the current Selection, so it must follow a Select. Errors raised while
            ' setting the border are skipped, so the formatting still completes.
            On Error Resume Next
            With objBook.application.Selection.Borders(TheEdge)
                .LineStyle = xlContinuous
                .Weight = TheWeight
                .ColorIndex = xlAutomatic
            End With
            On Error GoTo 0
        End If
    End Sub
    '
    Public Function IsExcelNothing(ByRef Frm As System.Windows.Forms.Form, ByRef objExcel As Microsoft.Office.Interop.Excel.Application) As Boolean
        '
        If objExcel Is Nothing Then
            ' When Excel is not available, the user sees an error, the form's message bar is
            ' reset, and True tells the caller to stop.
            Dim MsgTxt As String = Msg(802, -1)
            ShowError(MsgTxt, GetTaskCapt(False, True))
            MessBar(Frm, "", MessBarType.Regular)
            IsExcelNothing = True
        Else
            IsExcelNothing = False
        End If
        '
    End Function
    '
End Module
End Namespace
