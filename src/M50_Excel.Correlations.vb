' Moves statistical results into Excel through this module's sheet helpers. HistToHTML closes
' Excel and splits each input table into a header row, column labels and a transposed body. It
' then hands these parallel per-sheet arrays to SaveExcelSheets. CorrelationsToExcel keeps only
' the correlation-matrix variables that strVarID also lists, reorders them to follow strVarID, and
' fills the shared G_Exc.Arr before calling CorrelationsToExcel2. Both calls are preceded by
' PrepareExcelPath("PRINT"). The IsWBookOpen variants open a workbook and report success by
' whether Open raised an error.
Imports Microsoft.Office.Interop
Imports CTA = Microsoft.Office.Core.MsoTriState
Imports CXL = Microsoft.Office.Interop.Excel
Imports VB = Microsoft.VisualBasic
Imports Torlafen.Net.M13_Other2

Namespace Torlafen.Net
Partial Module M50_Excel


  Public Sub HistToHTML(ByRef Frm As Form, ByVal aaArr2D As String()(,))

    Call CursorWait2Current()

    '---------------------------------------------------------------
    ' Quit Excel
    '---------------------------------------------------------------
    Call QuitExcel()
    
    '------------------------------------
    ' Loop over the input variables
    '------------------------------------
    Dim intColB As Integer
    Dim intColD_Max As Integer = UBound(aaArr2D, 1)
    Dim strColD(intColD_Max) As String
    Dim strColB(intColD_Max) As String
    ' Each of these arrays holds one entry per sheet, indexed by intColD, and they are passed
    ' together to SaveExcelSheets.
    Dim aaColD_Top(intColD_Max)() As String
    Dim aaColB_Top(intColD_Max)() As String
    Dim aaColD(intColD_Max)(,) As String
    Dim intColD As Integer
    For intColD = 0 To intColD_Max
      Dim aaArr As String(,) = aaArr2D(intColD)

      Dim intColB_Max As Integer = UBound(aaArr, 2)
      ' Header arrays are one longer than the column count because slot 0 is left empty and column
      ' c is stored at c+1.
      Dim aColB_Top(intColB_Max + 1) As String
      Dim aColD_Top(intColB_Max + 1) As String

      For intColB = 0 To intColB_Max
        aColB_Top(intColB + 1) = aaArr(0, intColB)
        aColD_Top(intColB + 1) = "@"
      Next

      ' Blanks slots 3 to intColB_Max, so "@" remains at slots 1, 2 and the last. With five
      ' columns (max 4), slots 1, 2 and 5 keep "@".
      For intColB = 2 To intColB_Max - 1
        aColD_Top(intColB + 1) = ""
      Next

      '---------------------------------------------------------------
      ' Delete the first row
      '---------------------------------------------------------------
      Call DelRowsArray2D(aaArr, 0, 1)

      Dim intRow_Max As Integer = UBound(aaArr, 1)

      aaColB_Top(intColD) = aColB_Top
      aaColD_Top(intColD) = aColD_Top

      Dim strVar As String = ""
      Dim strID_Occurr As String = ""
      LineSplitting(aaArr(intColD, 0), "_", strVar, strID_Occurr)
      Dim strID_Occur As String = Msg(1133, -1)
      Dim strM_Occurr_Ending As String = Msg(1139, -1)
      Dim strType As String = NameVarType(strVar)
      ' If the part after "_" is exactly "M", message 1133 is used as the ending; any other suffix
      ' uses message 1139.
      Dim strEnding As String = CStr(IIf(strID_Occurr = "M", strID_Occur, strM_Occurr_Ending))

      strColD(intColD) = UCase(PutSpaces(strType & " - " & strEnding))
      strColB(intColD) = aaArr(intColD, 0)
      aaColD(intColD) = GetTranspArray(aaArr)

    Next

    '------------------------------------------
    ' Save the arrays
    '------------------------------------------
    Call PrepareExcelPath("PRINT")

    Call SaveExcelSheets(Frm, strColD, strColB, aaColB_Top, aaColD_Top, aaColD, 7)

    Call CursorDefault2Current()

  End Sub

  Public Function IsWBookOpen(ByVal FullName As String, ByVal intLinks As Integer, ByRef objWkb As CXL.Workbook) As Boolean

    ' The workbook used for Application is the one AddWBook supplies. The workbook returned by
    ' Open is not kept here.
    Call AddWBook(objWkb)

    On Error Resume Next
    Call objWkb.Application.Workbooks.Open(FullName, intLinks)

    ' The result is True only when Open raised no error; intLinks is passed as Open's UpdateLinks
    ' argument.
    IsWBookOpen = (Err.Number = 0)

    On Error Resume Next

  End Function

  Public Function IsWBookOpen2(ByVal FullName As String, ByVal intLinks As Integer, ByVal objWkb As CXL.Workbook, ByRef objNew As CXL.Workbook) As Boolean

    On Error Resume Next
    ' The third Open argument, ReadOnly=True, opens the file read-only. IsWBookOpen3 differs only
    ' by passing False.
    objNew = objWkb.Application.Workbooks.Open(FullName, intLinks, True)

    IsWBookOpen2 = (Err.Number = 0)

    On Error Resume Next

  End Function

  Public Function IsWBookOpen3(ByVal FullName As String, ByVal intLinks As Integer, ByVal objWkb As CXL.Workbook, ByRef objNew As CXL.Workbook) As Boolean

    On Error Resume Next
    objNew = objWkb.Application.Workbooks.Open(FullName, intLinks, False)

    IsWBookOpen3 = (Err.Number = 0)

    On Error Resume Next

  End Function

  Public Sub CorrelationsToExcel(ByRef intVarPos() As Integer, ByRef strVarID() As String, ByRef dblNormAdj() As Double)

    Dim intV As Integer
    Dim intV2 As Integer
    Dim intV2_Out As Integer
    Dim intV_Max As Integer
    Dim intVer As Integer

    Dim strCaption As String
    Dim strFName As String

    Dim strVar2() As String = {}
    Dim aCovar(,) As Double = {}
    Dim aSD(,) As Double = {}
    Dim aCorrel(,) As Double = {}
    Dim intIdxG() As Integer
    Call GetCovarMatrices(strVar2, aCovar, aSD, aCorrel)

    strCaption = Msg(2204, -1) & " " & Msg(2205, 0)  ' Matrix of correlation
    strFName = "R2-MC"

    ' First pass: intIdxG maps each matrix variable to its index in strVarID, or to -1, and
    ' intV_Max counts the matches minus one.
    ReDim intIdxG(UBound(strVar2, 1))

    intV_Max = -1
    For intV = 0 To UBound(strVar2, 1)
      intV2 = GetVectorIdx(0, strVar2(intV), strVarID)
      If intV2 >= 0 Then
        intV_Max += 1
      End If
      intIdxG(intV) = intV2
    Next

    Dim aCorrel2(intV_Max, intV_Max) As String

    intVer = -1
    ' Second pass: copies only matched rows and columns into the square aCorrel2 and shifts names
    ' forward in place. This is safe because intVer never exceeds intV. With {A,B,C} and only A
    ' and C matched, aCorrel2 becomes 2x2 over A and C.
    For intV = 0 To UBound(strVar2, 1)
      If intIdxG(intV) >= 0 Then

        intVer += 1

        strVar2(intVer) = strVar2(intV)

        intV_Max = -1
        For intV2 = 0 To UBound(strVar2, 1)
          If intIdxG(intV2) >= 0 Then
            intV_Max += 1
            aCorrel2(intVer, intV_Max) = CStr(aCorrel(intV, intV2))
          End If
        Next

      End If
    Next

    ReDim Preserve intIdxG(intVer)
    ReDim Preserve strVar2(intVer)

    '---------------------------------------------
    ' Multiple Correlations
    '---------------------------------------------
    For intV = 0 To UBound(strVar2, 1)
      ' Maps each row to the compacted position of the caller's variable, so rows follow strVarID
      ' order. A miss beeps and marks the row with -1.
      intV2 = GetVarVectorIdx(0, strVarID(intV), strVar2)
      If intV2 > -1 Then
        intIdxG(intV) = GetVarVectorIdx(0, strVarID(intV), strVar2)
      Else
        intIdxG(intV) = -1
        Call ErrBeep()
      End If
    Next

    ' Adds one column for the position, one for the name and one for the adjustment, plus the
    ' 1-based offset. Three variables give intV_Max = 6.
    intV_Max = UBound(strVar2, 1) + 4 ' Columns

    intV_Max = GetMinInt(intV_Max, 255)

    Dim strTypes(intV_Max) As String
    Dim strForms(UBound(strTypes, 1)) As String

    strTypes(1) = "#"
    strTypes(2) = Msg(1551, -1)
    strTypes(intV_Max) = Msg(1130, -1)

    ' Rows are the header plus one per variable, and columns run to intV_Max-1. Entry k of
    ' strTypes/strForms describes Arr column k-1. With three variables, Arr is (3,5): column 0
    ' holds the position, 1 the name, 2 to 4 the correlations and 5 the adjustment.
    ReDim G_Exc.Arr(UBound(strForms, 1) - 1 - 2, UBound(strForms, 1) - 1)

    strForms(1) = "0"
    strForms(2) = "@"
    strForms(intV_Max) = "0.000"

    Dim intIdxG_Cur As Integer

    For intV = 0 To UBound(strVar2, 1)

      strForms(intV + 2 + 1) = "0.00"
      strTypes(intV + 2 + 1) = "-9"

      ' Variable Position
      intIdxG_Cur = intIdxG(intV)
      If intIdxG_Cur > -1 Then

        G_Exc.Arr(0, intV + 1 + 1) = strVar2(intIdxG(intV))
        G_Exc.Arr(intV + 1, 1) = strVar2(intIdxG(intV))

        ' Variable Code (+)
        G_Exc.Arr(intV + 1, 0) = CStr(intVarPos(intV) + 1)

        G_Exc.Arr(intV + 1, intV_Max - 1) = CStr(dblNormAdj(intV))

        For intV2 = 0 To UBound(strVar2, 1)
          If intIdxG(intV2) > -1 Then
            ' Looks up both variables through their compacted positions, so the matrix comes out
            ' reordered into strVarID order.
            G_Exc.Arr(intV + 1, intV2 + 1 + 1) = aCorrel2(intIdxG(intV), intIdxG(intV2))
          End If
        Next

      End If

    Next

    Call PrepareExcelPath("PRINT")

    Call CorrelationsToExcel2(Nothing, strCaption, strFName, strTypes, strForms, G_Exc.Arr, 7)

  End Sub

End Module
End Namespace
