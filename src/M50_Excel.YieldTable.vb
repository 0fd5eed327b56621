' Builds and formats Excel report tables through COM interop. YieldTabColumns returns parallel
' arrays of nine column titles, formats and units, plus the indices and AutoFit range of the
' columns to show, chosen by two global flags. The border routines select a range on the shared
' G_Excel application and draw on the selection, so they change the user's selection as a side
' effect. ZapisHodnotu writes a single cell and turns two sentinel values into text. The sheet
' helpers activate a sheet or read sheet names through the application's active workbook.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop
Imports System
Imports System.Net.Mail
Imports Microsoft.VisualBasic.FileIO

Namespace Torlafen.Net
Partial Module M50_Excel

  ''' <summary>
  ''' vTitles, vFrm and vUnits always hold nine entries at matching positions, and vIndices picks
  ''' the positions that become columns. strAutoFit spans one column per index starting at B, so
  ''' five indices give B:F and nine give B:J.
  ''' </summary>
  Public Sub YieldTabColumns(ByRef vTitles() As String, ByRef vFrm() As String, ByRef vIndices() As Integer, ByRef vUnits() As String,
                             ByRef strAutoFit As String)
    ' 20130201
    vTitles = New String() {M11_DESC2.Msg(132, -1), M11_DESC2.Msg(194, -1), M11_DESC2.Msg(2237, -1), M11_DESC2.Msg(195, -1), M11_DESC2.Msg(2237, -1), M11_DESC2.Msg(194, -1), M11_DESC2.Msg(2237, -1), M11_DESC2.Msg(195, -1), M11_DESC2.Msg(2237, -1)}
    ' The combined test must come first, because the ElseIf branches below would otherwise catch
    ' the case where both flags are set.
    If (G_PlusClosingDay And G_PlusMeasuredData) Then
      vIndices = New Integer() {0, 1, 2, 3, 4, 5, 6, 7, 8}
      strAutoFit = "B:J"
    ElseIf (G_PlusClosingDay) Then
      vIndices = New Integer() {0, 3, 4, 7, 8}
      strAutoFit = "B:F"
    ElseIf G_PlusMeasuredData Then
      vIndices = New Integer() {0, 5, 6, 7, 8}
      strAutoFit = "B:F"
    Else
      ' With neither flag set, only positions 0, 7 and 8 remain. Every branch keeps those three.
      vIndices = New Integer() {0, 7, 8}
      strAutoFit = "B:D"
    End If

    Dim strTVals_MassT, strTVals_MassT_ABR, strTVals_MassDay, strTVals_MassDay_ABR As String
    Dim dblTVal_MassT As Double
    Dim strTime, strTimeABR As String
    Dim strMassVal, strMassVal_ABR As String
    strTimeABR = ""
    ' strTimeABR is set to empty before this call and is then passed to GetTimeMult below.
    strMassVal = M38_Units.GetMassUnit(M02_Declar.BDT.U.Flow, strTimeABR)
    strMassVal_ABR = "D"
    ' The day abbreviation is "D" unless the language is 0, in which case it is "DAY".
    If M02_Declar.USR.Lang = 0 Then strMassVal_ABR = "DAY"
    strTVals_MassDay = strMassVal & "/" & strMassVal_ABR                          ' D  <--  DAY
    dblTVal_MassT = M38_Units.GetTimeMult(strMassVal_ABR) / M38_Units.GetTimeMult(strTimeABR) ' svetovy den
    ' When the period length is 1, the mass units at positions 5 and 7 also become the per-day
    ' unit.
    If M92_Report.G_PeriodLen = 1 Then strMassVal = strTVals_MassDay

    ' Position 0 has no unit and uses text format "@". Each "%" unit sits at the same position as
    ' the "0.0" format in vFrm.
    vUnits = New String() {"", strTVals_MassDay, "%", strTVals_MassDay, "%", strMassVal, "%", strMassVal, "%"}
    Dim FrmN2 As String = "##,##0.000"
    Dim FrmP1 As String = "0.0"
    vFrm = New String() {"@", FrmN2, FrmP1, FrmN2, FrmP1, FrmN2, FrmP1, FrmN2, FrmP1}
  End Sub

  Public Sub DolniCara(Range1 As Object, Range2 As Object, parBold As Boolean)
    Dim Excel As Microsoft.Office.Interop.Excel.Application

    ' Under Resume Next, any failing COM call, such as a missing application, is skipped and the
    ' routine still ends without raising an error.
    On Error Resume Next              ' Defer error trapping.
    Excel = M02_Declar.G_Excel.Application
    Dim strVersion As String
    ' Val keeps the leading number and Str adds a sign space that Trim removes, so "16.0" becomes
    ' "16".
    strVersion = Trim(Str(Val(Excel.Version)))
    Excel.Range(Range1, Range2).Select()

    ' Versions 5 and 7 use the numeric border index and set only the weight. Newer versions also
    ' set a continuous line style first.
    If strVersion = "5" Or strVersion = "7" Then
      With Excel.Selection.Borders(-4107)  'xlBottom
        If parBold Then
          .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlMedium 'xlMedium
        Else
          .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin  'xlThin
        End If
      End With
    Else
      With Excel.Selection.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom)
        .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous  'xlContinuous
        If parBold Then
          .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlMedium 'xlMedium
        Else
          .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin  'xlThin
        End If
      End With
    End If
    Excel = Nothing
  End Sub

  Public Sub RamecTabulkyExcelu(Range1, Range2)
    Dim Excel As Microsoft.Office.Interop.Excel.Application

    On Error Resume Next              ' Defer error trapping.
    Excel = M02_Declar.G_Excel.Application
    Dim strVersion As String
    strVersion = Trim(Str(Val(Excel.Version)))

    ' For example, a version string of "9" exits without drawing anything, while "16" continues.
    If Val(strVersion) < 10 Then Exit Sub

    Excel.Range(Range1, Range2).Select()

    ' Both diagonals and the inside vertical lines are cleared, and the four outer edges get thin
    ' continuous lines. Inside horizontal borders are left as they were.
    With Excel.Selection.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalDown)
      .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone 'xlNone -4142
    End With
    With Excel.Selection.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlDiagonalUp)
      .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone 'xlNone -4142
    End With
    With Excel.Selection.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeLeft)
      .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous  'xlContinuous
      .ColorIndex = 0
      .TintAndShade = 0
      .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin        'xlThin
    End With
    With Excel.Selection.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeTop)
      .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous  'xlContinuous
      .ColorIndex = 0
      .TintAndShade = 0
      .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin        'xlThin
    End With
    With Excel.Selection.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeBottom)
      .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous  'xlContinuous
      .ColorIndex = 0
      .TintAndShade = 0
      .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin        'xlThin
    End With
    With Excel.Selection.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlEdgeRight)
      .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous  'xlContinuous
      .ColorIndex = 0
      .TintAndShade = 0
      .Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin        'xlThin
    End With
    With Excel.Selection.Borders(Microsoft.Office.Interop.Excel.XlBordersIndex.xlInsideVertical)
      .LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlLineStyleNone   'xlNone
    End With

    Excel = Nothing
  End Sub

  Public Sub ZapisHodnotu(Bunka As Object, vntVstup As Object, vntFormat As String, Optional blnBold As Boolean = False)
    ' 20110614 upraveno pro "9e29" a "8e29"
    Dim vntVal As Double
    ' Text format or non-numeric input is written unchanged.
    If (vntFormat = "@") Or (Not (IsNumeric(vntVstup))) Then
      Bunka.Value = vntVstup           'jestlize je format text
      Bunka.font.Bold = blnBold
      Bunka.NumberFormat = vntFormat
    Else
      vntVal = CType(vntVstup, Double)
      ' Select Case compares Doubles for exact equality, so only an exact sentinel value becomes
      ' blank or "N". Every other number is written with vntFormat.
      Select Case vntVal
        Case G_MissValMark
          Bunka.NumberFormat = "@"
          Bunka.Value = " "
          Bunka.font.Bold = blnBold
          Bunka.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight 'xlRight
        Case G_NonmeasMark
          Bunka.NumberFormat = "@"
          Bunka.Value = "N"
          Bunka.font.Bold = blnBold
          Bunka.HorizontalAlignment = Microsoft.Office.Interop.Excel.XlHAlign.xlHAlignRight 'xlRight
        Case Else
        Bunka.Value = vntVal
        Bunka.font.Bold = blnBold
        Bunka.NumberFormat = vntFormat

      End Select
    End If
  End Sub

  ''' <summary>
  ''' The sheet is looked up in the application's active workbook, not necessarily in WBook. Any
  ''' SystemException, which includes COM errors, falls back to sheet 1. Only an
  ''' ArgumentOutOfRangeException from that fallback is swallowed.
  ''' </summary>
  Public Sub ActivateSheet(ByRef WBook As Microsoft.Office.Interop.Excel.Workbook, ByRef strSheetName As String)
    Dim strErr As String
    ' Activate the sheet
    If strSheetName <> "" Then
      Try
        WBook.Application.ActiveWorkbook.Sheets(strSheetName).Activate()
      Catch ex As SystemException
        strErr = ex.Message
        Try
          WBook.Application.ActiveWorkbook.Sheets(1).Activate()
        Catch ex2 As System.ArgumentOutOfRangeException
          strErr = ex.Message
        End Try
      End Try

    End If
    ' The ByRef name is overwritten with the sheet that is actually active, so an empty input
    ' returns the current sheet's name.
    strSheetName = WBook.Application.ActiveWorkbook.ActiveSheet.Name
  End Sub

  Public Function GetWSheetName(ByRef WBook As Microsoft.Office.Interop.Excel.Workbook, ByVal SheetNameAct As String) As String
    ' This returns the name as Excel stores it. An unknown name is not handled here.
    GetWSheetName = WBook.Application.Worksheets.[_Default](SheetNameAct).Name
  End Function

  'this is based on provided sheet index
  Public Function GetWSheetName2(ByVal intSheet As Integer) As String
    ' Excel sheet indexes start at 1.
    GetWSheetName2 = M02_Declar.G_Wkb.Application.Worksheets.[_Default](intSheet).Name
  End Function

  Public Function GetActiveWSheetName(ByRef WBook As Microsoft.Office.Interop.Excel.Workbook) As String
    GetActiveWSheetName = WBook.Application.ActiveSheet.Name
  End Function


End Module
End Namespace
