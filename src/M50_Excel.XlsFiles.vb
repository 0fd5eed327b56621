' Builds, saves and tears down an Excel workbook through COM interop. ZalozSouborXLS rebuilds the
' shared G_Excel workbook so it has one sheet per name, then saves it under the given path.
' UlozSouborXLS later makes Excel visible and saves that same file in place, so it must run after
' a successful creation. CloseExcel and RCO release the COM objects, innermost first, before Excel
' is quit.
Option Explicit On

Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel

Namespace Torlafen.Net
Partial Module M50_Excel

    Public Sub CloseExcel(wsRange As Range, wsTemplateSheet As Worksheet,
wbTemplate As Workbook, xlWbs As Workbooks, xlApp As Application)

        ' Each release has its own Try, so one failing object does not stop the rest; the range,
        ' sheet and workbook are released before the Workbooks collection is closed and the
        ' application quits.
        Try
            RCO(wsRange)
            wsRange = Nothing
        Catch
        End Try
        Try
            RCO(wsTemplateSheet)
            wsTemplateSheet = Nothing
        Catch
        End Try
        Try
            RCO(wbTemplate)
            wbTemplate = Nothing
        Catch
        End Try
        Try
            xlWbs.Close()
        Catch
        End Try
        Try
            RCO(xlWbs)
            xlWbs = Nothing
        Catch
        End Try
        Try
            xlApp.Quit()
            RCO(xlApp)
            xlApp = Nothing
        Catch
        End Try

    End Sub
    Public Sub RCO(ByRef obj As Object)
        Try
            Dim RCCnt As Integer = 0
            ' ReleaseComObject returns the remaining reference count, so looping until it reaches
            ' zero drops every reference the wrapper holds.
            Do
                RCCnt = Marshal.ReleaseComObject(obj)
            Loop While (RCCnt > 0)

            If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then MsgBox("Final Released obj # " & RCCnt)
        Catch e As Exception
            MsgBox("Error releasing object" & e.ToString())
            ' Because obj is ByRef, this clears the caller's variable.
            obj = Nothing
        End Try
    End Sub

    Public Function ZalozSouborXLS(SouborXLS As String, PolePredloh As String()) As Boolean
        ' prepare Excel file
        On Error GoTo chyba
        Dim PocetPredloh, PocetSheets, I As Integer
        Dim sMsg As String = "Process interrupted "

        ' At first we can not paste values to not existing Excel sheets
        ' There are 3 normal sheets in new file after OpenFile method: Sheet1, Sheet2, Sheet3
        PocetPredloh = UBound(PolePredloh, 1)

        CloseWBooks(G_Excel)
        AddWBook(G_Wkb)

        With G_Excel.Application
            PocetSheets = .Sheets.Count
            ' Sheets are deleted from the highest index down so the indexes of the remaining
            ' sheets do not shift. Element 0 of PolePredloh is never used. With UBound 5 and 3
            ' existing sheets, nothing is deleted and two sheets are added.
            For I = PocetSheets To PocetPredloh + 1 Step -1
                .Sheets(I).Delete()
            Next

            ' zalozit chybejici sheety
            For I = 1 To PocetPredloh - PocetSheets
                .Sheets.Add()
            Next

            For I = 1 To PocetPredloh
                ' Nazvy sheetu budou stejne jako nazvy obchodnich partneru
                .Sheets(I).Name = PolePredloh(I)
                .Sheets(I).Select()
                .Columns("A:A").Select()
                .Selection.ColumnWidth = G_Excel.Application.Selection.ColumnWidth / 4
                .Range("A1").Select()
            Next

            ' This is read from the selection left on A1 of the last named sheet.
            G_ExcelFontSize = .Selection.font.Size
            .Sheets(1).Select()

            .ActiveWorkbook.SaveAs(SouborXLS, XlFileFormat.xlOpenXMLWorkbook)

        End With

' A successful run also falls through here, with Err.Number 0, and returns True.
chyba:
        CursorDefault2Current()
        If Err.Number <> 0 Then
            If Not TSK.AutoMode AndAlso
                    Not TSK.DLLMode _
            Then Call ShowErrorVBW("ZalozSouborXLS", sMsg & "when creating Excel workbook.")
            Return False
        End If
        Return True
    End Function

    Public Sub UlozSouborXLS()
        ' ulozi Excel file
        On Error GoTo chyba
        Dim sMsg As String = "Process interrupted "

        'vratit Worksheet(1) na zacatek
        G_Excel.Application.Sheets(1).Select()

        ' Excel application visible
        G_Excel.Visible = True
        G_Excel.Application.ScreenUpdating = True

        ' This saves in place, relying on the file name set by the SaveAs in ZalozSouborXLS.
        G_Excel.Application.ActiveWorkbook.Save()

chyba:
        CursorDefault2Current()
        If Err.Number <> 0 Then
            If Not TSK.AutoMode _
                    AndAlso Not TSK.DLLMode _
            Then Call ShowErrorVBW("UlozSouborXLS", sMsg & "when saving Excel workbook.")
        End If
    End Sub
End Module
End Namespace
