Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports Microsoft.Office.Interop
Imports Microsoft.VisualBasic.FileIO
Namespace Torlafen.Net
Partial Module M50_Excel

    Public Sub ResultsToHTML(ByRef Frm As System.Windows.Forms.Form)

   ' Needs at least one data row below the title row, since the first table key is read from
   ' G_Arr(1, 0).
   If Not BDT.Solved Then ErrBeep() : Exit Sub

   Dim G_Arr(,) As Object = New Object(-1, -1) {}          ' Global array to write
   Dim J, K, L, KK, LRef, UB1, UB2, NV As Integer
   Dim Titles(), Cells() As String
   Dim TitleVis(0), TitleFor(0) As String
   Dim ArrWW(0)() As String ' Vector array of titles for each column
   Dim ArrFor(0)() As String ' Vector array of formats for each column
   Dim ArrRES(0)(,) As String   ' Results in form of array of tables
   Dim W(,) As String

Dim AR As String()
Dim ARi() As Integer
Dim ARf() As Integer

   Call CursorWait2Current()              ' The next code lines cause delay

   QuitExcel()

   ResultsToExcel2(G_Arr, False)        ' Get global history array

   UB1 = UBound(G_Arr, 1)
   UB2 = UBound(G_Arr, 2)

   ReDim Titles(UB2 + 1)
   ReDim Cells(UB2 + 1)

      For K = 0 To UB2
   Titles(K + 1) = G_Arr(0, K)
   ' "@" is the Excel text format; Cells is offset by one from G_Arr columns, like Titles.
   Cells(K + 1) = "@"
      Next K

   ' Leaves G_Arr columns 4 to 7 without the text format so their values stay numeric.
   For K = 4 To 7
   Cells(K + 1) = ""
   Next K

   NV = 0

   ReDim AR(NV)
   ReDim ARi(NV)
   ReDim ARf(NV)

   AR(0) = G_Arr(1, 0)
   ARi(0) = 1
   ARf(0) = 0

      ' Rows are split into tables by runs of equal keys in column 0. A key that reappears after
      ' another key starts a new table instead of joining the earlier one.
      For LRef = 1 To UB1
   If G_Arr(LRef, 0) <> AR(NV) Then

   NV = NV + 1
   ReDim Preserve AR(NV)
   ReDim Preserve ARi(NV)
   ReDim Preserve ARf(NV)
   AR(NV) = G_Arr(LRef, 0)
   ARi(NV) = LRef
   ' A new key closes the previous run on the row before it.
   ARf(NV - 1) = LRef - 1

   End If
      Next LRef

   ' The last run is never closed inside the loop, so it ends at the last row.
   If ARf(NV) = 0 Then ARf(NV) = UB1

   ReDim Preserve TitleVis(NV)
   ReDim Preserve TitleFor(NV)
   ReDim Preserve ArrWW(NV)
   ReDim Preserve ArrFor(NV)
   ReDim Preserve ArrRES(NV)

      For K = 0 To NV

   TitleVis(K) = PutSpaces(UCase(NameVarType(AR(K))))
   TitleFor(K) = AR(K)
   ArrWW(K) = Titles
   ArrFor(K) = Cells

      Next K

      For K = 0 To NV

   ' Row count is ARf - ARi + 1, e.g. rows 3 to 7 give W(4, UB2), five rows.
   ReDim W(ARf(K) - ARi(K) + 0, UB2)
   KK = -1

         For L = ARi(K) To ARf(K)

   KK = KK + 1

            For J = 0 To UB2

   W(KK, J) = G_Arr(L, J)

            Next J

         Next L

   ' Transposed like each table in ResultsToExcel2, before the sheets are saved.
   ArrRES(K) = GetTranspArray(W)

      Next K

   ' Save data to Excel when results are written

   Call PrepareExcelPath("PRINT")
   Call SaveExcelSheets(Frm, TitleVis, TitleFor, ArrWW, ArrFor, ArrRES, 7)
   Call CursorDefault2Current()


    End Sub

    Public Sub ResultsToExcel(ByRef Frm As Form, ByRef blnNoExcel As Boolean)

   If Not BDT.Solved Then ErrBeep() : Exit Sub

   ' Without EPPlus, the Excel Interop path is only tried in a 32-bit process.
   blnNoExcel = Not G_EPPlus AndAlso Not G_Bits = 32      'No valid Excel version expected for this operating system

   If blnNoExcel Then Exit Sub

   Call CursorWait2Current()              ' The next code lines cause delay

   Dim SumArr(,) As Object

   If Not G_EPPlus Then

   Call QuitExcel()
   Call CreateExcel(G_Excel, "")

   Call CursorDefault2Current()           ' Restores regular cursor form

   If IsExcelNothing(Frm, G_Excel) Then Call CursorDefault2Current() : Exit Sub
   Call AddWBook(G_Wkb)

   End If

   Call CursorWait2Current()              ' The next code lines cause delay

   Call MessBar(Frm, Msg(161, -1), MessBarType.Regular)
   ReDim SumArr(-1, -1)

   ' With blnSaveSheet True, ResultsToExcel2 writes the workbook itself in its Finally block.
   ResultsToExcel2(SumArr, True)        ' Get global history array

   Call CursorDefault2Current()           ' Restores regular cursor form

   Call QuitExcel()

       End Sub

    Public Sub ResultsToExcel2(ByRef SumArr As Object(,), Optional ByVal blnSaveSheet As Boolean = False)
'
'Stores in arrays the results from EX structure; to be postprocessed further
'
'SumArr is a general array which has to be filled with values. It supplies the
'  procedure with any subroutine which fills this array with values.
'  For this reason, the procedure has to return this completed array. It serves
'  also to use it when titles are not desirable. The characteristics of this
'  summary array: Columns are vars. and rows are periods.
'
'G_Arr stores one table for each sheet of results
'   Column 2 is the ID (if any) for this variable
'   Column 5 is the numerical value
'   Column 7 is the unit symbol
'
'   The next code lines assign the processing order for the sheets:
'   1.MF, 2.C, 3.HF, 4.T, 5.P, 6.X, 7.EPS, 8.V, 9.HTC, 10.Q, 11.QMIN, 12.GD, 13.M, 14.RE, 15.REG

Dim G_ArrFirst() As String
Dim Gx() As Integer
Dim CumDat As Boolean
Dim Sum1(,) As String
Dim G_Tab(), G_Name() As String
Dim G_Arr()(,) As String
Dim ArrWW()() As String
Dim G_ArrCell()() As String
Dim Nmb As String

   Dim N, I, J, V, K, Ix, Idx, Sh, Ky As Integer
   Dim TS As String
   Dim GrT As String
   Dim TnT As String

   ' Resets EX from EX_Init so nothing from an earlier export carries over.
   EX = CloneObj(EX_Init)
   ReDim G_ArrFirst(-1)
   ReDim Sum1(-1, -1)

   ' Table numbers in processing order; every table is looked up by J = Gx(Ky).
   Gx = {12, 11, 14, 2, 9, 10, 8, 7, 6, 5, 4, 3, 13, 1}
   Ix = UBound(Gx, 1)
   ReDim G_Name(Ix)
   ReDim G_Tab(Ix)
   ReDim G_Arr(Ix)
   ReDim ArrWW(Ix)
   ReDim G_ArrCell(Ix)

      For Sh = 0 To Ix
   G_Arr(Sh) = Nothing
      Next Sh

   Ix = -1
   GrT = "Start"
   Call SaveDebug("ResultsToExcel2", "Start")

   TnT = BDT.ExpTarget
   Idx = 0'Position

   If BDT.ExpTarget <> "" Then Idx = GetTargetIdx(BDT.ExpTarget)      ' Gets target position in TN array
   ' An unknown target is cleared for this run; the Finally block restores it from TnT even after
   ' an error.
   If Idx = 0 Then BDT.ExpTarget = ""

   Try

   For Ky = 0 To UBound(Gx, 1)                                        ' For each table
   J = Gx(Ky)
   Sh = J - 1                                                         ' Sheet pointer
   TS = ""                                                              'Time step id
   ' Names the current table in the debug message if an exception is raised.
   GrT = Trim(Str(J))
   ' Global data (12) is not built from the variable list.
   If J <> 12 Then
   Call VariableList(Sh, EX.ID, EX.Nm, True)                           ' Gets number of variables
   Call ExportInfo(Sh, EX.NmQ, EX.Ut)                                  ' Get info for the current sheet data
   K = GetMaxIdx(Sh)
      Else
   K = 1
   End If

   Call DimExcArrays(0, K, EX)                                         ' Dimension and initializes EX structure arrays

      Select Case J

         Case 1 ' MF data

   TS = "MF"
   Call ResultsToExcel3(TS, 0, EX)

      Case 2  'Concentrations:  Analyzes  data 2

   Call DimExcArrays(0, 10, EX)
   ' One block per component is stacked into Sum1: the first is copied, later ones are appended.
   ' With one component TS stays empty and no sheet is made.
   If SLV.BilSlo = 1 And BDT.C.n > 1 Then
         For V = 1 To BDT.C.n
   EX.NmC = BDT.C.ID(V)
   Call ResultsToExcel3("C", V, EX)

   If V = 1 Then
   CopyMatr(EX.ArrM, Sum1)
      Else
   Call AppendRowsToMatrix(Sum1, EX.ArrM, CumDat)
   End If
         Next V

   TS = EX.TabM & "<S>"

   CopyMatr(Sum1, EX.ArrM)
   Call ResultsToExcel4(TS, G_ArrFirst, SumArr)

   End If
   ' The combined table was already passed to ResultsToExcel4, so the common call below gets an
   ' empty tab name.
   EX.TabM = ""

         Case 3

   TS = "HF" ' HF limits data
   Call ResultsToExcel3(TS, 0, EX)

         Case 4

   TS = "T"    ' Temperature data
   Call ResultsToExcel3(TS, 0, EX)

      Case 5

   TS = "P"    ' Pressure
   Call ResultsToExcel3(TS, 0, EX)

         Case 6

   TS = "X"
   Call ResultsToExcel3(TS, 0, EX)

         Case 7

   TS = "EPS"          ' Porosity
   Call ResultsToExcel3(TS, 0, EX)

         Case 8

   TS = "V"    ' Velocity data
   Call ResultsToExcel3(TS, 0, EX)


         Case 9

   TS = "HTC"  ' Heat transfer coeff. data
   Call ResultsToExcel3(TS, 0, EX)

         Case 10

   TS = "Q"    ' Heat generation data
   Call ResultsToExcel3(TS, 0, EX)

         Case 11                                                       ' QMin data
   Call UseQminNames(EX.ID, EX.Nm, True)                               ' Qmin analysis uses Qmin names instead of variable names
   Call ResultsToExcel3("QMIN", 0, EX)
'Assigns the description of the QMin type
      For V = 1 To UBound(EX.Nm, 1)

   I = GetQminIdx(EX.Nm(V))                                           'Gets Qmin index

   EX.Nm(V - 0) = GetQminDesc(I)
   ' Nm is 1-based while ArrM rows are 0-based.
   EX.ArrM(V - 1, 0) = Msg(1585, -1)
   EX.ArrM(V - 1, 1) = GetQminDesc(I)

      Next V
   TS = "QMIN"

         Case 12                                                       ' Global data

   Dim RowG As Long
   Dim ArrGenData(,) As Object 'Miscellaneous  data to save subroutine
   ReDim ArrGenData(-1, -1)

   Call RetrievGlobData(ArrGenData) 'Retrieves initial values for table

   RowG = UBound(ArrGenData, 1)

   Dim ColNG As Integer
   ColNG = 4
   Dim UBNm As Integer

   ReDim EX.ID(RowG)
   ReDim EX.Nm(RowG)
   ' Example with RowG = 10: data rows 0-9, row 10 blank, 11 start time, 12 step, 13 description,
   ' 14 blank.
   Call RedimExcArrays(RowG + ColNG, 10, EX)

   EX.NmQ = Msg(759, -1)
   EX.Ut = "[ 1 ]"               'No sub-type for the Global Data

      For N = 1 To RowG

   EX.Nm(N - 0) = ""                    'No names are necessary for this Global Data table
   EX.ID(N - 0) = 0

   EX.ArrM(N - 1, 0) = ""
   EX.ArrM(N - 1, 1) = ArrGenData(N - 1, 0)
   EX.ArrM(N - 1, 2) = ValTP.No
   EX.ArrM(N - 1, 3) = ""
   EX.ArrM(N - 1, 4) = ""
   EX.ArrM(N - 1, 5) = ArrGenData(N - 1, 1)
   EX.ArrM(N - 1, 6) = ""
   EX.ArrM(N - 1, 7) = EX.Ut
   EX.ArrM(N - 1, 8) = ""
   EX.ArrM(N - 1, 9) = ""
         ' A row with an empty label is a spacer, so its id, value and unit are cleared too.
         If ArrGenData(N - 1, 0) = "" Then
   EX.ArrM(N - 1, 2) = ""  'Id
   EX.ArrM(N - 1, 5) = ""  'Numeric value
   EX.ArrM(N - 1, 7) = ""  'Units
         End If
      Next N

   ReDim Preserve EX.ID(RowG + ColNG)  ' Rows for additional information
   ReDim Preserve EX.Nm(RowG + ColNG)

   UBNm = UBound(EX.Nm, 1)

      For N = UBNm - ColNG To UBNm

   EX.Nm(N) = ""
   EX.ID(N) = 0

      Next N

      For N = UBNm - ColNG To UBNm

         For K = 0 To UBound(EX.ArrM, 2)

   EX.ArrM(N, K) = ""

         Next K

      Next N

   EX.ArrM(RowG + 1, 1) = Msg(2087, -1) & " (start)"

         ' Without a start time the value cell stays blank.
         If BDT.BalTime1 <> "" Then

   EX.ArrM(RowG + 1, 5) = IsoDateTimeStr(GetWinDateTime(BDT.BalTime1, False))
   EX.ArrM(RowG + 1, 7) = "[ iso ]"

         End If

   EX.ArrM(RowG + 2, 1) = Msg(2039, -1)
   EX.ArrM(RowG + 2, 5) = BDT.BalStep
   EX.ArrM(RowG + 2, 7) = "[ " & Msg(1795, -1) & " ]"

   EX.ArrM(RowG + 3, 1) = Msg(886, -1)
   EX.ArrM(RowG + 3, 5) = BDT.Desc

   EX.TabM = "GD"
   TS = EX.TabM
         Case 13 'M data

   TS = "M"
   Call ResultsToExcel3(TS, 0, EX)

         Case 14 ' REXN data

   If SLV.BilSlo = 1 And BDT.Reac.n > 0 Then
         For V = 1 To UBound(EX.Nm, 1)
   Nmb = EX.Nm(V)
   Call ResultsToExcel3("RE", V, EX)

   If V = 1 Then
   CopyMatr(EX.ArrM, Sum1)
      Else
   Call AppendRowsToMatrix(Sum1, EX.ArrM, CumDat)
   End If
         Next V

   TS = "R<N>"

   CopyMatr(Sum1, EX.ArrM)
   Call ResultsToExcel4(TS, G_ArrFirst, SumArr)
   End If
   EX.TabM = ""

         Case 15                                                       ' Phase equilibrium data

   EX.TabM = ""

         End Select

'Code lines to record into G_Arr structure

   Call ResultsToExcel4(EX.TabM, G_ArrFirst, SumArr)
    EX.TabM = ""

   If G_EPPlus OrElse Not G_Wkb Is Nothing Then
   ' Tables with no tab id (15, and 2 or 14 when skipped) produce no sheet.
   If TS = "" Then GoTo NextTable

' Columns 1 to 6 contain data for G_Arr and SumArr

   If EX.ArrM(0, 0) <> "" OrElse UBound(EX.ArrM, 2) = UBound(G_ArrFirst, 1) Then

   Ix = Ix + 1

   G_Tab(Ix) = PutSpaces(UCase(EX.NmQ))
   G_Name(Ix) = TS

   Dim TitleCols(-1) As String

   ReDim TitleCols(UBound(G_ArrFirst, 1))

      For V = 1 To UBound(TitleCols, 1)
   TitleCols(V) = "@"
      Next V

      ' GetMin keeps short title vectors within bounds.
      For V = 4 To GetMin(UBound(TitleCols, 1), 7)

   TitleCols(V) = ""

      Next V

      Select Case J

         Case 11 'QMin

   ' Values are copied into columns 3 and 4 so they survive trimming to four data columns.
   G_ArrFirst(5) = G_ArrFirst(10)

   Call DelVectItem(G_ArrFirst, 1) ' Deletes columns associations
   Call DelVectItem(TitleCols, 1)
      For V = 0 To UBound(EX.ArrM, 1)

   EX.ArrM(V, 3) = EX.ArrM(V, 5)
   EX.ArrM(V, 4) = EX.ArrM(V, 9)

      Next V

   Call DelColsArray2D(EX.ArrM, 0, 1)

   ReDim Preserve G_ArrFirst(4)
   ReDim Preserve TitleCols(4)
   ReDim Preserve EX.ArrM(UBound(EX.ArrM, 1), 3)

         Case 12

   Call DelVectItem(G_ArrFirst, 1) ' Deletes columns associations
   Call DelVectItem(TitleCols, 1)

      For V = 0 To UBound(EX.ArrM, 1)

   EX.ArrM(V, 3) = EX.ArrM(V, 5)

      Next V
   Call DelColsArray2D(EX.ArrM, 0, 1)

   ReDim Preserve G_ArrFirst(3)
   ReDim Preserve TitleCols(3)
   ReDim Preserve EX.ArrM(UBound(EX.ArrM, 1), 2)

      End Select

      G_ArrCell(Ix) = TitleCols
      ArrWW(Ix) = G_ArrFirst
      G_Arr(Ix) = GetTranspArray(EX.ArrM)
   Call SaveDebug("ResultsToExcel2_" & TS, "End")

   End If

   End If

NextTable:
   Next Ky

   ' Transposed once, after all tables are appended; ResultsToHTML reads row 0 as titles and
   ' column 0 as the table key.
   SumArr = GetTranspArray(SumArr)

   Catch exc As Exception

   Call ShowDebug("ResultsToExcel2_" & GrT, exc.Message)

   Finally

   BDT.ExpTarget = TnT

   If blnSaveSheet Then
      ' Ix counts filled sheets. Trimming drops the unused tail slots, and the Finally block still
      ' writes sheets built before an error.
      If Ix > -1 Then
   ReDim Preserve G_Tab(Ix)
   ReDim Preserve G_Name(Ix)
   ReDim Preserve G_Arr(Ix)

   ReDim Preserve G_ArrCell(Ix)
   ReDim Preserve ArrWW(Ix)

   Call SaveDebug("ResultsToExcel2", "Before Excel")
   Call PrepareExcelPath("PRINT")
   Call SaveExcelSheets(Nothing, G_Tab, G_Name, ArrWW, G_ArrCell, G_Arr, 7)
   Call SaveDebug("ResultsToExcel2", "After Excel")
      End If
   End If

   End Try

    End Sub

End Module
End Namespace
