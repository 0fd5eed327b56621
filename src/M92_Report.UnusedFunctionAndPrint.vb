' Helpers for report generation with Excel. UnusedFunction maps a report function code and a
' report day to whether that code is inactive on that day, using the shared period and stock-day
' globals. MessBar_Set shows a progress message only when the workbook being filled changes.
' PrintBookOut checks the printer with IsValidPrinter before printing. EmptyValues resets the RFR
' entries of cumulative-style codes.
Imports System.Drawing.Printing
Imports Microsoft.Office.Interop
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.Windows.Forms

Namespace Torlafen.Net
Partial Module M92_Report

#Region "INFO: Che funzione ha la riga ?"

    ''' <summary>
    ''' Codes are trimmed and upper-cased before matching. Any unlisted code keeps the default True,
    ''' so it counts as unused on every day.
    ''' </summary>
    Function UnusedFunction(TheFunction As String, intRepDay As Integer) As Boolean

        Dim Unused4Day As Boolean

        Unused4Day = True
        Select Case UCase(Trim(TheFunction))
            Case "+>RDA", "+>RDAV", "SRK", "SRKV"
                ' Range codes stay active through the whole period: with G_PeriodLen = 7, day 7
                ' gives False (used) and day 8 gives True.
                Unused4Day = intRepDay > G_PeriodLen
            Case "->RDA", "->RDAV", "-SRK", "-SRKV"
                Unused4Day = intRepDay > G_PeriodLen
            Case "+^RDA", "+^RDAV", "RRK", "RRKV"
                Unused4Day = intRepDay > G_PeriodLen
            Case "-^RDA", "-^RDAV", "-RRK", "-RRKV"
                Unused4Day = intRepDay > G_PeriodLen
            Case "RDA", "RDAV", "RDS", "RDSV", "RDX",
                "RDXV", "RDN", "RDNV"
                ' Single-day codes are used only on day 1.
                Unused4Day = intRepDay <> 1
            Case "RPS", "RPSV"
                Unused4Day = intRepDay > G_PeriodLen
            Case "RK", "RKV", "RR24", "RR24V", "SR24", "SR24V", "-RR24", "-RR24V", "-SR24", "-SR24V"
                Unused4Day = intRepDay <> 1
            Case "RSK", "RSKV"
                Unused4Day = intRepDay > G_PeriodLen
            Case "RSO", "RSOV"
                ' Opening and closing stock codes are tied to one configured day each rather than
                ' to the period length.
                Unused4Day = intRepDay <> G_StockDayCum
            Case "RSC1", "RSC1V"
                Unused4Day = intRepDay <> G_StockDayOne
            Case "RSC", "RSCV"
                Unused4Day = intRepDay <> 1
            Case "RPA", "RPAV", "RPX", "RPXV", "RPN", "RPNV"
                Unused4Day = intRepDay > G_PeriodLen
            Case "KSR", "KSRV", "-KSR", "-KSRV"
                Unused4Day = intRepDay > G_PeriodLen
            Case "KRR", "KRRV", "-KRR", "-KRRV"
                Unused4Day = intRepDay > G_PeriodLen
            Case "NP", "NP1"
                Unused4Day = intRepDay > G_PeriodLen
            Case "ZL", "ZL1"
                Unused4Day = intRepDay <> 1
        End Select

        Return Unused4Day

    End Function

#End Region

#Region "INFO: Visual Progress bar of reading"
    Sub MessBar_Set(FilledBook As String, ByRef FilledBookOld As String, Mess As String)
        ' INFO: Se il file è cambiato imposta il testo e lo mostra
        If FilledBook <> FilledBookOld Then
            Dim ThatIndice As Integer = GetVectorIdx(1, FilledBook, G_GroupName)
            ' Chr(32) is a space between the message and the workbook file name.
            MessBar(G_CurForm, Mess & Chr(32) & G_GroupName(ThatIndice) & ".XLSX ...", 4)
            FilledBookOld = FilledBook
        End If
    End Sub
#End Region

    Sub PrintBookOut(PosCase As Boolean, TheBook As Excel.Workbook, ThePrinter As String)

        Dim TheSheet As Integer
        Dim RetPrint As String
        Dim TheOldPrinter As String
        Dim NewPrint As Printing.PrintDocument = New Printing.PrintDocument

        RetPrint = NewPrint.PrinterSettings.PrinterName

        ' When PosCase is False nothing is printed.
        If PosCase = False Then Exit Sub
        TheOldPrinter = RetPrint
        If IsValidPrinter(ThePrinter) = False Then Exit Sub

        ' Errors are suppressed so a sheet that fails to print does not stop the remaining sheets.
        On Error Resume Next

        For TheSheet = 1 To TheBook.Sheets.Count
            ' Sheets whose names start with "~" are skipped.
            If Left(TheBook.Sheets(TheSheet).Name, 1) <> "~" Then
                TheBook.Sheets(TheSheet).PrintOut(ActivePrinter:=ThePrinter)
            End If
        Next TheSheet

        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' Returns True only for a non-blank name that exactly matches an installed printer name; the
    ''' comparison is case-sensitive.
    ''' </summary>
    Function IsValidPrinter(ThePrinter As String) As Boolean

        Dim TheName As String

        IsValidPrinter = False
        If Trim(ThePrinter) = "" Then
            IsValidPrinter = False
        Else
            If Drawing.Printing.PrinterSettings.InstalledPrinters.Count = 0 Then
                IsValidPrinter = False
            Else
                For Each TheName In Drawing.Printing.PrinterSettings.InstalledPrinters
                    If TheName = ThePrinter Then IsValidPrinter = True : Exit For
                Next TheName
            End If
        End If

    End Function

#Region "INFO: Empty Cum, Opn and Cls"

    Sub EmptyValues(iCell As Integer)

        ' FN is compared without trimming or upper-casing, unlike UnusedFunction, so only exact
        ' code strings are reset.
        Select Case RFR(iCell).FN

            Case "+>RDA", "+>RDAV", "+^RDA", "+^RDAV", "SRK", "SRKV", "RRK", "RRKV",
            "->RDA", "->RDAV", "-^RDA", "-^RDAV", "-SRK", "-SRKV", "-RRK", "-RRKV",
            "KSR", "KSRV", "KRR", "KRRV", "-KSR", "-KSRV", "-KRR", "-KRRV"

                RFR(iCell).Dbl = 0
                RFR(iCell).str = ""
                RFR(iCell).Count = 0
                ' Attr "E" marks the entry as emptied. Entries for other codes are left unchanged.
                RFR(iCell).Attr = "E"

        End Select
    End Sub

#End Region

End Module
End Namespace
