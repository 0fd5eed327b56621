' Writes one yield table for the sheet named AktVytezek: item rows of inputs and their summary
' line, item rows of outputs and their summary line, and a difference line. YieldTabColumns
' supplies the column names, per-column formats, units and the columns to autofit, and vColIdx
' picks which data columns appear and in what order. For an .XLS target the sub writes straight
' into that sheet of the open workbook, moving down block by block with a running row offset. For
' an .XML target it writes no cells and instead stores titles, columns, formats and the three data
' arrays in slot SheetIdx of the ByRef arrays. Any other extension does nothing.
Imports System.IO
Namespace Torlafen.Net
Partial Module M50_Excel

  ''' <summary>
  ''' Row 0 of aInp, aOut and aDif is written as a bold line of its own, and rows 1 and up are the
  ''' item rows. Display position i shows data column vColIdx(i) of each array.
  ''' </summary>
  Public Sub VytezkyDoExcelu(ByVal ObsahMakrouzlu As String, ByVal AktVytezek As String, ByVal aInp As String(,), ByVal aOut As String(,), ByVal aDif As String(,),
       ByVal SheetIdx As Integer, ByRef vSheet As String(), ByRef vTitle As String(), ByRef aaIdx As Integer()(), ByRef aaTit As String()(), ByRef aaCol As String()(), ByRef aaFrm As String()(),
       ByRef aaInp()(,) As String, ByRef aaOut()(,) As String, ByRef aaDif()(,) As String
  ) '20170824
    Dim a, i, j As Integer
    Dim strAutoFit As String = ""
    Dim vCol As String() = {}
    Dim vColIdx As Integer() = {}
    Dim vFrm As String() = {}
    Dim vUnits As String() = {}

    'vsechny sloupecky 
    Call YieldTabColumns(vCol, vFrm, vColIdx, vUnits, strAutoFit)

    Dim xTxtDateEnd As String = GetAppDate(G_PeriodEnd)
    Dim xTxtTaskStart As String = "1"
    Dim xTxtPeriodCapt As String = GetAppDate(G_PeriodStart) & " - " & GetAppDate(G_PeriodEnd)
    ' Str puts a leading space before non-negative numbers, and Trim removes it.
    Dim xTxtPeriodLen As String = Trim(Str(G_PeriodLen))
    ' A one-day period is captioned with the end date alone instead of "start - end".
    If G_PeriodLen = 1 Then xTxtPeriodCapt = xTxtDateEnd
    Dim xPocReceptura As String = Msg(992, -1)
    Dim xObdobi As String = Msg(788, -1)
    Dim xObdobi2 As String = Msg(1333, -1) & ":  " & GetAppDate(Now.Date) & " " & GetAppTime(Now)
    Dim xPocPracovnik As String = Msg(1334, -1) & ": " & USR.ID
    Dim xPocAppName As String = GetTaskCapt(True, False)
    Dim xPocTitle As String = PrunedText(Msg(2232, -1), "&") & ": " & Msg(51, -1) & " " & AktVytezek & " " & ObsahMakrouzlu

    Select Case Path.GetExtension(G_Exc.NameXLS)
      Case Is = ".XLS"
        Dim okAlert As Boolean = True '#ClipBoard 20160226 XP
        Dim iAS As Integer = 9 'radek s nazvy sloupecku, kam se zacina kopirovat
        Dim I_Col As Integer = 4
        ' iCorr counts the rows used below row iAS. Each block starts at row iAS + iCorr and adds
        ' its own height plus any blank spacer row.
        Dim iCorr As Integer = 0

        With G_Excel.Application.Sheets(AktVytezek)
          .Select() 'takhle se dela, az budou hodnoty
          With .Cells(iAS + iCorr, 2)

            ' Each cell holds the column name with its unit one row below, so the header uses
            ' rows 10 and 11 and is underlined.
            For i = 0 To UBound(vColIdx)
              a = vColIdx(i)
              Call ZapisHodnotu(.Offset(1, i), vCol(a), vFrm(0), True)
              Call ZapisHodnotu(.Offset(2, i), vUnits(a), vFrm(0), True)
              .Offset(2, i).HorizontalAlignment = -4108
            Next

            Call DolniCara(.Offset(2, 0), .Offset(2, UBound(vColIdx)), True)
            ' Adding 3 puts the input anchor at row 12, and items are written from offset 1, so
            ' they start at row 13 and row 12 stays blank.
            iCorr += 2 + 1
          End With
          With .Cells(iAS + iCorr, 2)
            For i = 0 To UBound(vColIdx)
              a = vColIdx(i)
              For j = 1 To UBound(aInp)
                Call ZapisHodnotu(.Offset(j, i), aInp(j, a), vFrm(a), False)
              Next
            Next
            ' With UBound(aInp) = 4, items fill rows 13 to 16 and iCorr becomes 9, so the input
            ' summary lands on row 18 after a blank row 17.
            iCorr += UBound(aInp) + 1 + 1
          End With

          With .Cells(iAS + iCorr, 2)
            For i = 0 To UBound(vColIdx)
              a = vColIdx(i)
              Call ZapisHodnotu(.Offset(0, i), aInp(0, a), vFrm(a), True)
            Next
            Call DolniCara(.Offset(0, 0), .Offset(0, UBound(vColIdx)), False)
            iCorr += 1
          End With

          With .Cells(iAS + iCorr, 2)

            For i = 0 To UBound(vColIdx)
              a = vColIdx(i)
              For j = 1 To UBound(aOut)
                Call ZapisHodnotu(.Offset(j, i), aOut(j, a), vFrm(a), False)
              Next
            Next
            ' Continuing the example with UBound(aOut) = 2, outputs fill rows 20 and 21, iCorr
            ' becomes 14 and the output summary sits on row 23.
            iCorr += UBound(aOut) + 1 + 1
          End With

          With .Cells(iAS + iCorr, 2)
            For i = 0 To UBound(vColIdx)
              a = vColIdx(i)
              Call ZapisHodnotu(.Offset(0, i), aOut(0, a), vFrm(a), True)
            Next
            Call DolniCara(.Offset(0, 0), .Offset(0, UBound(vColIdx)), False)
            ' The extra 1 leaves a blank row, so in the example the difference line lands on row
            ' 25.
            iCorr += 1 + 1
          End With

          With .Cells(iAS + iCorr, 2)
            ' Only row 0 of aDif is written, as a single line with no underline.
            For i = 0 To UBound(vColIdx) 'NoZero
              a = vColIdx(i)
              Call ZapisHodnotu(.Offset(0, i), aDif(0, a), vFrm(a), True)
            Next
          End With

          'vyplni tabulku, pokud existuje
          Call RamecTabulkyExcelu(.Cells(iAS + 1, 2).Offset(0, 0), .Cells(iAS, 2).Offset(iCorr, UBound(vColIdx)))

          'sirky sloupecku
          .Columns(strAutoFit).EntireColumn.AutoFit()

          ' Inside this With, .Offset counts from B1, so row offsets 1 to 7 give rows 2 to 8 and
          ' column offset 4 gives column F. The nested .Cells calls in the frame lines below also
          ' resolve relative to B1.
          With .Cells(1, 2)
            .Value = GetAppCapt(True)
            .font.Size = 12
            .font.Bold = True
            .Offset(1, 0).Value = xObdobi2
            .Offset(1, 0).font.Bold = False
            .Offset(1, I_Col).Value = xPocPracovnik
            .Offset(1, I_Col).font.Bold = False
            .Offset(2, I_Col).Value = ""
            .Offset(2, I_Col).font.Bold = False
            .Offset(3, 0).Value = xPocAppName
            .Offset(3, 0).font.Size = 11
            .Offset(3, 0).font.Bold = True
            .Offset(4, 0).Value = xPocTitle
            .Offset(4, 0).font.Size = 11
            .Offset(4, 0).font.Bold = True
            .Offset(4, 0).font.Underline = False
            Call ZapisHodnotu(.Offset(6, 0), xPocReceptura & ":", vFrm(0), True)
            Call ZapisHodnotu(.Offset(7, 0), xObdobi & ":", vFrm(0), True)
            ' When there is a closing day, the end date and the start value go in column C, and
            ' the period moves to column G if both flags are set or to column E otherwise. Without
            ' a closing day the period goes in column C. Format "0" writes the second line as a
            ' whole number.
            If G_PlusClosingDay And G_PlusMeasuredData Then
              Call ZapisHodnotu(.Offset(6, 1), xTxtDateEnd, vFrm(0), False)
              Call ZapisHodnotu(.Offset(7, 1), xTxtTaskStart, "0", False)
              Call ZapisHodnotu(.Offset(6, 5), xTxtPeriodCapt, vFrm(0), False)
              Call ZapisHodnotu(.Offset(7, 5), xTxtPeriodLen, "0", False)
              Call RamecTabulkyExcelu(.Cells(iAS + 1, 2).Offset(0, 0), .Cells(iAS, 2).Offset(iCorr, 3))
            ElseIf G_PlusClosingDay Then
              Call ZapisHodnotu(.Offset(6, 1), xTxtDateEnd, vFrm(0), False)
              Call ZapisHodnotu(.Offset(7, 1), xTxtTaskStart, "0", False)
              Call ZapisHodnotu(.Offset(6, 3), xTxtPeriodCapt, vFrm(0), False)
              Call ZapisHodnotu(.Offset(7, 3), xTxtPeriodLen, "0", False)
              Call RamecTabulkyExcelu(.Cells(iAS + 1, 2).Offset(0, 0), .Cells(iAS, 2).Offset(iCorr, 1))
            ElseIf G_PlusMeasuredData Then
              Call ZapisHodnotu(.Offset(6, 1), xTxtPeriodCapt, vFrm(0), False)
              Call ZapisHodnotu(.Offset(7, 1), xTxtPeriodLen, "0", False)
              Call RamecTabulkyExcelu(.Cells(iAS + 1, 2).Offset(0, 0), .Cells(iAS, 2).Offset(iCorr, 3))
            Else
              Call ZapisHodnotu(.Offset(6, 1), xTxtPeriodCapt, vFrm(0), False)
              Call ZapisHodnotu(.Offset(7, 1), xTxtPeriodLen, "0", False)
              Call RamecTabulkyExcelu(.Cells(iAS + 1, 2).Offset(0, 0), .Cells(iAS, 2).Offset(iCorr, 1))
            End If
          End With
          Call .Range("A1").Select() 'takhle se dela, az budou hodnoty
        End With


      Case Is = ".XML"

        ' Only slot SheetIdx is filled, so the caller must size every ByRef array to hold that
        ' index.
        Dim x As Integer = SheetIdx
        vSheet(x) = AktVytezek
        vTitle(x) = xPocTitle
        aaTit(x) = vCol
        Dim ubTitTab As Integer = vCol.GetUpperBound(0)

        ' ReDim without Preserve gives aaTit(x) a fresh array of vCol's length with empty entries.
        ' It therefore no longer shares vCol, and only the slots set below carry text.
        ReDim aaTit(x)(ubTitTab)

        ' Each title cell packs two lines joined by vbLf, matching rows 7 and 8 of the .XLS
        ' layout. Index 5 requires vCol to have at least six entries when both flags are set.
        aaTit(x)(0) = xPocReceptura & vbLf & xObdobi

        If G_PlusClosingDay And G_PlusMeasuredData Then
          aaTit(x)(1) = xTxtDateEnd & vbLf & xTxtTaskStart
          aaTit(x)(5) = xTxtPeriodCapt & vbLf & xTxtPeriodLen
        ElseIf G_PlusClosingDay Then
          aaTit(x)(1) = xTxtDateEnd & vbLf & xTxtTaskStart
          aaTit(x)(3) = xTxtPeriodCapt & vbLf & xTxtPeriodLen
        ElseIf G_PlusMeasuredData Then
          aaTit(x)(1) = xTxtPeriodCapt & vbLf & xTxtPeriodLen
        Else
          aaTit(x)(1) = xTxtPeriodCapt & vbLf & xTxtPeriodLen
        End If

        aaIdx(x) = vColIdx
        ' This shares vCol's array, so the loop appends the units into vCol itself. vUnits must
        ' be at least as long as vCol.
        aaCol(x) = vCol
        For i = 0 To ubTitTab
          aaCol(x)(i) &= vbLf & vUnits(i)
        Next
        ' These slots hold the same arrays that were passed in, not copies, so later changes to
        ' them show through here.
        aaFrm(x) = vFrm
        aaInp(x) = aInp
        aaOut(x) = aOut
        aaDif(x) = aDif
    End Select
  End Sub

End Module
End Namespace
