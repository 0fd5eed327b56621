' Collects a two-column summary of a solved model (warnings, item counts, solver statistics) and
' writes report tables to PDF, HTML, CSV or an Excel sheet. RetrievGlobData fills an Object array
' row by row through AppendGlobData, with column 0 holding the text and column 1 the value, then
' trims it to the rows used. The AppendRowsToMatrix and AppendColsToMatrix overloads grow 2D
' arrays in place. SaveExcelSheets picks a writer from the extension of G_Exc.NameXLS; the HTML
' path writes to G_Exc.PathXLS & G_Exc.JustNameXLS & ".HTML". SaveHTMLStart creates that file,
' AppendToFile adds to it and SaveHTMLEnd finishes it, in that order.
Imports Excel = Microsoft.Office.Interop.Excel
Imports Microsoft.Win32
Imports System.IO
Imports System.Text

Namespace Torlafen.Net
Partial Module M50_Excel

'--- Module M50_Excel((Part) Save  E X C E L -- EPPlus )

    Public Sub RetrievGlobData(ByRef GlobArr(,) As Object)
        ' Pre-sizes the array to 1001 rows by 2 columns; AppendGlobData grows it if more rows are
        ' needed, and the end of this method trims it back to the rows actually filled.
        ReDim GlobArr(1000, 1)
        Dim blnWarn As Boolean = False
        Dim strMsg As String
        ' Index of the last filled row, so -1 means empty; AppendGlobData increments it before
        ' writing, and it is passed ByRef through every call.
        Dim ii As Integer = -1

        '--------------------------------------------warnings: balances not solved
        If M02_Declar.BDT.C.n > 1 Then
            ' The balance warning is added only for a solved model with more than one C item whose
            ' BilSlo flag is zero.
            If M62_Solver.SLV.BilSlo = 0 And M02_Declar.BDT.Solved Then
                strMsg = Msg(920, -1)
                CancelCode2(strMsg, "&")
                ' For warning rows, the message goes into column 0 and the marker text Msg(1687)
                ' into column 1, because AppendGlobData writes Text to column 0 and Value to
                ' column 1.
                AppendGlobData(GlobArr, ii, Msg(1687, -1), strMsg)
                blnWarn = True
            End If
        End If
        If M02_Declar.BDT.nEnS > 0 Or M02_Declar.BDT.HNode.n > 0 Or M02_Declar.BDT.Exch.n > 0 And M02_Declar.BDT.Solved Then
            If M62_Solver.SLV.BilTep = 0 Then
                strMsg = Msg(916, -1)
                CancelCode2(strMsg, "&")
                AppendGlobData(GlobArr, ii, Msg(1687, -1), strMsg)
                blnWarn = True
            ElseIf GetDiamCount() > 0 Then
                If M02_Declar.BDT.HNode.n > 0 Then
                    If M62_Solver.SLV.BilKin = 0 Then
                        strMsg = Msg(916, -1)
                        CancelCode2(strMsg, "&")
                        AppendGlobData(GlobArr, ii, Msg(1686, -1), strMsg)
                        strMsg = Msg(1225, -1)
                        CancelCode2(strMsg, "&")
                        AppendGlobData(GlobArr, ii, Msg(1687, -1), strMsg)
                        blnWarn = True
                    End If
                End If
            End If
        End If
        If UsedUDECount() > 0 Then
            If M62_Solver.SLV.UzivVyp = 0 And M02_Declar.BDT.Solved Then
                strMsg = Msg(1223, -1)
                CancelCode2(strMsg, "&")
                AppendGlobData(GlobArr, ii, Msg(1687, -1), strMsg)
                blnWarn = True
            End If
        End If
        If M02_Declar.BDT.nHyS > 0 Or M02_Declar.BDT.Node.nHyN > 0 Then
            If M62_Solver.SLV.HydrVyp = 0 And M02_Declar.BDT.Solved Then
                strMsg = Msg(917, -1)
                CancelCode2(strMsg, "&")
                AppendGlobData(GlobArr, ii, Msg(1687, -1), strMsg)
                blnWarn = True
            End If
        End If
        If M62_Solver.SLV.SQPD = 1 And M02_Declar.BDT.Solved Then
            strMsg = Msg(921, -1)
            CancelCode2(strMsg, "&")
            AppendGlobData(GlobArr, ii, Msg(1686, -1), strMsg)
            blnWarn = True
        End If
        ' The blank separator row is added only if at least one warning row was written above.
        If blnWarn Then AppendGlobData(GlobArr, ii, "", "")

        '--------------------------------------------counts of model items
        If M02_Declar.BDT.Node.n > 0 Then AppendGlobData(GlobArr, ii, M02_Declar.BDT.Node.n, Msg(70, -1))
        If M02_Declar.BDT.HNode.n > 0 Then AppendGlobData(GlobArr, ii, M02_Declar.BDT.HNode.n, Msg(65, -1))
        If M02_Declar.BDT.Node.nHyN > 0 Then AppendGlobData(GlobArr, ii, M02_Declar.BDT.Node.nHyN, Msg(764, -1))
        If M02_Declar.BDT.Exch.n > 0 Then AppendGlobData(GlobArr, ii, M02_Declar.BDT.Exch.n, Msg(64, -1))
        ' Streams are counted without half of nStS, which is reported on its own row below; for
        ' example, Strm.n = 10 and nStS = 4 give 8 here and 2 on that row.
        If M02_Declar.BDT_Anal.Strm.n - M02_Declar.BDT_Anal.nStS / 2 > 0 Then AppendGlobData(GlobArr, ii, M02_Declar.BDT_Anal.Strm.n - M02_Declar.BDT_Anal.nStS / 2, Msg(81, -1))
        If M02_Declar.BDT_Anal.nHyS > 0 Then AppendGlobData(GlobArr, ii, M02_Declar.BDT_Anal.nHyS, Msg(765, -1))
        If M02_Declar.BDT_Anal.nStS / 2 > 0 Then AppendGlobData(GlobArr, ii, M02_Declar.BDT_Anal.nStS / 2, Msg(1762, -1))
        If M02_Declar.BDT.nEnS > 0 Then AppendGlobData(GlobArr, ii, M02_Declar.BDT.nEnS, Msg(766, -1))
        If M02_Declar.BDT.C.n > 0 Then AppendGlobData(GlobArr, ii, M02_Declar.BDT.C.n, Msg(92, -1))
        If M02_Declar.BDT.F.n > 0 Then AppendGlobData(GlobArr, ii, M02_Declar.BDT.F.n, Msg(63, -1))
        ' For T, P, X and A, the row shows the result of the matching count helper, not the .n
        ' field that gates it, and X needs more than 2 items.
        If M02_Declar.BDT.T.n > 0 Then AppendGlobData(GlobArr, ii, TemperaturesCount(), Msg(62, -1))
        If M02_Declar.BDT.P.n > 0 Then AppendGlobData(GlobArr, ii, PressuresCount(), Msg(767, -1))
        If M02_Declar.BDT.X.n > 2 Then AppendGlobData(GlobArr, ii, WetnessesCount(), Msg(786, -1))
        If M02_Declar.BDT.Eps.n > 0 Then AppendGlobData(GlobArr, ii, M02_Declar.BDT.Eps.n, Msg(905, -1))
        If M02_Declar.BDT.A.n > 0 Then AppendGlobData(GlobArr, ii, AuxiliariesCount(), Msg(1138, -1))
        If M02_Declar.BDT.Reac.n > 0 Then AppendGlobData(GlobArr, ii, M02_Declar.BDT.Reac.n, Msg(95, -1))
        If M02_Declar.BDT.RNode.n > 0 Then AppendGlobData(GlobArr, ii, M02_Declar.BDT.RNode.n, Msg(96, -1))
        ' This blank row is appended unconditionally, so ii is at least 0 after this point.
        AppendGlobData(GlobArr, ii, "", "")

        '--------------------------------------------solver statistics
        Dim nUDE As Integer = UsedUDECount() * Math.Sign(M62_Solver.SLV.UzivVyp)
        Dim dblMinQ As Double
        Dim strEqs As String = Msg(1114, -1)
        Dim strUDE As String = Msg(1241, -1)
        ' The equation and UDE labels get their extra suffix only when UDEs are counted.
        If nUDE > 0 Then
            strEqs = strEqs & " (" & Msg(2228, -1) & ")"
            strUDE = strUDE & " (" & Msg(2227, -1) & ")"
        End If
        AppendGlobData(GlobArr, ii, M62_Solver.SLV.NX, Msg(1107, -1))
        ' Several rows are differences or sums of solver fields, for example NY = 20 and nSP = 5
        ' give 15 for the Msg(1112) row; HMY + IterX gives the Msg(1115) row.
        AppendGlobData(GlobArr, ii, M62_Solver.SLV.NX - M62_Solver.SLV.nNOV, Msg(1108, -1))
        AppendGlobData(GlobArr, ii, M62_Solver.SLV.NY, Msg(1110, -1))
        AppendGlobData(GlobArr, ii, M62_Solver.SLV.nSP, Msg(1111, -1))
        AppendGlobData(GlobArr, ii, M62_Solver.SLV.NY - M62_Solver.SLV.nSP, Msg(1112, -1))
        AppendGlobData(GlobArr, ii, M62_Solver.SLV.NY - M62_Solver.SLV.HMY, Msg(1113, -1))
        AppendGlobData(GlobArr, ii, M62_Solver.SLV.NEQ, strEqs)
        AppendGlobData(GlobArr, ii, M62_Solver.SLV.HMY + M62_Solver.SLV.IterX, Msg(1115, -1))
        AppendGlobData(GlobArr, ii, nUDE, strUDE)
        AppendGlobData(GlobArr, ii, "", "")
        AppendGlobData(GlobArr, ii, M62_Solver.SLV.IterX, Msg(1109, -1))
        AppendGlobData(GlobArr, ii, "", "")

        If IsEQZero(M62_Solver.SLV.QEQ) Then
            AppendGlobData(GlobArr, ii, M62_Solver.SLV.QEQ, Msg(1116, -1))
        Else
            AppendGlobData(GlobArr, ii, M62_Solver.SLV.QEQ, Msg(1116, -1))
        End If
        If IsEQZero(M62_Solver.SLV.QMIN) Then
            AppendGlobData(GlobArr, ii, M62_Solver.SLV.QMIN, Msg(18, -1))
        Else
            AppendGlobData(GlobArr, ii, M62_Solver.SLV.QMIN, Msg(18, -1))
        End If
        If IsEQZero(M62_Solver.SLV.ChiKrit) Then
            AppendGlobData(GlobArr, ii, M62_Solver.SLV.ChiKrit, Msg(1117, -1))
        Else
            AppendGlobData(GlobArr, ii, M62_Solver.SLV.ChiKrit, Msg(1117, -1))
        End If
        ' GetMinQ supplies the value for the Msg(1779) row.
        dblMinQ = GetMinQ()
        If IsEQZero(dblMinQ) Then
            AppendGlobData(GlobArr, ii, dblMinQ, Msg(1779, -1))
        ElseIf dblMinQ < 10 Then
            AppendGlobData(GlobArr, ii, dblMinQ, Msg(1779, -1))
        Else
            AppendGlobData(GlobArr, ii, dblMinQ, Msg(1779, -1))
        End If
        AppendGlobData(GlobArr, ii, "", "")

        ' Trims the array to ii + 1 rows while keeping the column bound, so callers get exactly
        ' the filled rows.
        If ii > -1 Then
            RedimPreserveObj2(GlobArr, ii, UBound(GlobArr, 2))
        Else
            ReDim GlobArr(0, 1)
        End If
    End Sub

    ''' <summary>
    ''' Advances the row index, grows the array to that row bound when it runs past the end, and
    ''' then writes one label and value pair; Value is Object, so numbers keep their type.
    ''' </summary>
    Public Sub AppendGlobData(ByRef GlobArr(,) As Object, ByRef ii As Integer, ByVal Value As Object, ByVal Text As String)
        ii += 1
        If ii > UBound(GlobArr, 1) Then RedimPreserveObj2(GlobArr, ii, UBound(GlobArr, 2))
        GlobArr(ii, 0) = Text
        GlobArr(ii, 1) = Value
    End Sub

    ''' <summary>
    ''' Appends NewRows below Matrix. Both arrays must have the same column upper bound; otherwise
    ''' Matrix is left as it is and blnSuccess stays False. Any exception, for example from a
    ''' Nothing array, is swallowed with blnSuccess False.
    ''' </summary>
    Public Sub AppendRowsToMatrix(ByRef Matrix(,) As Object, ByVal NewRows(,) As Object, Optional ByRef blnSuccess As Boolean = False)
        blnSuccess = False
        Try
            If Not UBound(Matrix, 2) = UBound(NewRows, 2) Then Exit Sub
            Dim nRows As Integer = UBound(Matrix, 1)
            Dim nNewRows As Integer
            Dim nCols As Integer = UBound(Matrix, 2)
            nNewRows = UBound(NewRows, 1) + 1
            RedimPreserveObj2(Matrix, nRows + nNewRows, nCols)
            ' Example: Matrix rows 0..3 (nRows = 3) plus 2 new rows resizes to row bound 5, and
            ' rows 4 and 5 receive NewRows rows 0 and 1.
            For iRow As Integer = nRows + 1 To nRows + nNewRows
                For iCol As Integer = 0 To nCols
                    Matrix(iRow, iCol) = NewRows(iRow - (nRows + 1), iCol)
                Next
            Next
            blnSuccess = True
        Catch ex As Exception
        End Try
    End Sub

    Public Sub AppendRowsToMatrix(ByRef Matrix(,) As String, ByVal NewRows(,) As String, Optional ByRef blnSuccess As Boolean = False)
        blnSuccess = False
        ' Unlike the Object overload, an empty Matrix or empty NewRows returns at once with
        ' blnSuccess False, so an empty matrix is not seeded.
        If Matrix.Length = 0 Then Exit Sub
        If NewRows.Length = 0 Then Exit Sub
        Try
            Dim nRows, nNewRows As Integer
            Dim nCols As Integer = UBound(Matrix, 2)
            If Not nCols = UBound(NewRows, 2) Then Exit Sub
            nRows = UBound(Matrix, 1)
            nNewRows = UBound(NewRows, 1) + 1
            RedimPreserveStr2(Matrix, nRows + nNewRows, nCols)
            For iRow As Integer = nRows + 1 To nRows + nNewRows
                For iCol As Integer = 0 To nCols
                    Matrix(iRow, iCol) = NewRows(iRow - (nRows + 1), iCol)
                Next
            Next
            blnSuccess = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Appends NewCols to the right of Matrix, and the row bounds must match. A Nothing Matrix
    ''' simply takes the NewCols array, and in that branch blnSuccess stays False.
    ''' </summary>
    Public Sub AppendColsToMatrix(ByRef Matrix(,) As String, ByVal NewCols(,) As String, Optional ByRef blnSuccess As Boolean = False)
        blnSuccess = False
        If NewCols Is Nothing Then Exit Sub
        If Matrix Is Nothing Then
            Matrix = NewCols
        Else
            Try
                Dim nRows As Integer
                Dim nNewRows As Integer = UBound(NewCols, 1)
                Dim nCols As Integer
                Dim nNewCols As Integer = UBound(NewCols, 2)
                ' When IsArrayOK rejects the existing matrix, NewCols replaces it, and success is
                ' whatever IsArrayOK says about the result.
                If Not IsArrayOK(Matrix) Then
                    Matrix = NewCols
                    blnSuccess = IsArrayOK(Matrix)
                    Exit Sub
                End If
                nRows = UBound(Matrix, 1)
                nCols = UBound(Matrix, 2)
                If Not nRows = nNewRows Then Exit Sub
                ' ReDim Preserve can only change the last dimension, which here is the column one.
                ' Example: nCols = 1 and nNewCols = 1 give bound 3, with columns 2 and 3 filled
                ' from NewCols columns 0 and 1.
                ReDim Preserve Matrix(nRows, nCols + 1 + nNewCols)
                For iCol As Integer = nCols + 1 To nCols + 1 + nNewCols
                    For iRow As Integer = 0 To nRows
                        Matrix(iRow, iCol) = NewCols(iRow, iCol - nCols - 1)
                    Next
                Next
                blnSuccess = True
            Catch ex As Exception
            End Try
        End If
    End Sub

    '-------------------
Sub ConvertXlsxToPdf(ByVal reportXlsx As String, ByRef reportPDF As String)
    ' Cleared first, so a caller sees an empty path if loading throws; this method has no handler,
    ' so exceptions reach the caller.
    reportPDF = ""
    Dim aExcWB As New Spire.Xls.Workbook
    aExcWB.LoadFromFile(reportXlsx)

    ' The PDF name comes from G_Exc.JustNameXLS and G_Exc.PathXLS, not from reportXlsx, so it may
    ' differ from the source workbook's name.
    Dim reportName As String = M02_Declar.G_Exc.JustNameXLS
    ' A False result from IsReportKilled only beeps; the PDF is still written.
    If Not IsReportKilled(Nothing, ".PDF") Then ErrBeep()

    reportPDF = M02_Declar.G_Exc.PathXLS & reportName & ".PDF"  'new pdf
    aExcWB.SaveToFile(reportPDF, Spire.Xls.FileFormat.PDF)      'vyrobi pdf pre vsetky worksheets !!!
End Sub
    '-------------------
Sub ConvertXlsxToHtml(ByVal reportXlsx As String, ByRef reportHtml As String)
    reportHtml = ""
    Dim aExcWB As New Spire.Xls.Workbook
    aExcWB.LoadFromFile(reportXlsx)

    ' The HTML and the PDF are named from the workbook converted, beside it.
    reportHtml = Path.ChangeExtension(reportXlsx, ".HTML")        'new HTML
    ' Both files are written, but only the HTML path is returned through reportHtml.
    aExcWB.SaveToFile(reportHtml, Spire.Xls.FileFormat.Html)             'vyrobi htmlpre vsetky worksheets !!!

    aExcWB.SaveToFile(Path.ChangeExtension(reportXlsx, ".PDF"), Spire.Xls.FileFormat.PDF)      'vyrobi pdf pre vsetky worksheets !!!
End Sub
    'ok:
Sub SaveSheetsHTML(ByVal Frm As Form, ByVal vTitle() As String, ByVal vSheet() As String, ByVal aaCol()() As String,
                   ByVal aaFrm()() As String, ByVal aaArr2D()(,) As String)
    Dim ii As Integer
    Dim nSht As Integer = -1
    CursorWait2Current()

    ' nSht stays -1 for an empty sheet list, and the Try block then exits before any file work.
    If vSheet.Length > 0 Then nSht = vSheet.GetUpperBound(0)
    Dim xTitle() As String = {""}   'nazvy vypapakovane
    Dim xSheet() As String = {""}   'nazvy rozbalene

    Try
        If nSht < 0 Then Exit Try
        If aaArr2D.Length = 0 Then Exit Try
        ReDim xTitle(nSht)
        ReDim xSheet(nSht)

        For ii = 0 To nSht
            Try
                ' Each copy has its own Try, so a vTitle or vSheet shorter than the sheet list
                ' leaves Nothing in that slot instead of aborting.
                xTitle(ii) = vTitle(ii)
            Catch
            End Try
            Try                         'Title
                xSheet(ii) = vSheet(ii)
            Catch
            End Try
        Next

        ' When IsReportKilled returns False, nothing is written or opened.
        If Not IsReportKilled(Nothing, ".XLS") Then Exit Try

        ' SaveHTMLPages writes the same path that is built next and opened with the shell.
        SaveHTMLPages(Frm, vTitle, vSheet, aaCol, aaFrm, aaArr2D)

        ' save and open html output file
        Dim tempName As String = G_Exc.JustNameXLS
        Dim sName As String = G_Exc.PathXLS & G_Exc.JustNameXLS & ".HTML"
        CursorWait2Current()
        ' Process.Start opens the file with whatever program is associated with .HTML.
        System.Diagnostics.Process.Start(sName)
        CursorDefault2Current()
        ' Restores the name saved before the write, in case anything in between changed
        ' G_Exc.JustNameXLS.
        G_Exc.JustNameXLS = tempName

    Catch
        ShowErrorVBW("SaveSheetsHTML", "")
    Finally
    End Try

    ' Sits outside the Try, so the cursor is reset on every path, including errors.
    CursorDefault2Current()
End Sub
    '-----------------upMultiCOL
Sub SaveHTMLPages(ByVal Frm As Form, ByVal vTitle() As String, ByVal vSheet() As String, ByVal aaCol()() As String,
             ByVal aaFrm()() As String, ByVal aaArr2D()(,) As String)
' Any runtime error jumps to Err1, which resets the cursor and status bar and shows a message only
' when Err.Number is nonzero.
On Error GoTo Err1
    CursorWait2Current()
    Dim ii As Integer, iCol As Integer
    Dim nSht As Integer = -1                                    'last or none sheet
    If vSheet.Length > 0 Then
        nSht = vSheet.GetUpperBound(0)
    End If

    Dim xTitle() As String = {""}   'nazvy vypapakovane
    Dim xSheet() As String = {""}   'nazvy rozbalene

    ' These jumps carry no error, so they end quietly without a message box.
    If nSht < 0 Then GoTo Err1
    If aaArr2D.Length = 0 Then GoTo Err1
    ReDim xTitle(nSht)
    ReDim xSheet(nSht)

    ' Sheets without data get blank titles, so HTMLContents and HTMLTabTitle see "" for them.
    For ii = 0 To nSht
        xTitle(ii) = ""                                     'title
        xSheet(ii) = ""                                     '1.vysl.tab
        If aaArr2D(ii) IsNot Nothing Then
            xTitle(ii) = vTitle(ii)                         'Title
            xSheet(ii) = vSheet(ii)                         '1.vysl.tab
        End If
    Next
    MessBar(Frm, "Writing to HTML file", MessBarType.Regular)

    ' Unlike SaveSheetsHTML, a False result here only beeps, and writing continues.
    If Not IsReportKilled(Frm, ".HTML") Then ErrBeep()

' save html output file
    Dim sName As String = G_Exc.PathXLS & G_Exc.JustNameXLS & ".HTML"

    ' SaveHTMLStart creates the file and writes the head; everything after this is appended to it.
    SaveHTMLStart(sName)
    Dim strTab As String
    strTab = HTMLPageHead()
    strTab &= HTMLContents(nSht, xTitle)
    AppendToFile(sName, strTab)

    ' Sheets whose array is empty are skipped, but the index ii still goes to HTMLTabTitle, so
    ' numbering follows the original sheet positions.
    For ii = 0 To nSht                      'sheets rozbalene
        Dim nColC As Integer
        Dim aaArr2DII(,) As String = aaArr2D(ii)
        If IsArray(aaArr2DII) Then
            If aaArr2DII.Length > 0 Then
                ' The column count comes from aaCol(ii), not from the data width, so aaFrm(ii)
                ' must have at least as many entries; If() turns Nothing entries into "".
                nColC = UBound(aaCol(ii))   'cols skratene
                Dim vCols(nColC) As String
                Dim vForm(nColC) As String
                For iCol = 0 To nColC       'skratene stlpce (bez pripadnych INDEXOV a prazdnych stlpcov)
                    vCols(iCol) = If(aaCol(ii)(iCol), "").Trim
                    vForm(iCol) = If(aaFrm(ii)(iCol), "").Trim
                Next

                '***********************************************************************************
                AppendToFile(sName, "<br>", "<table border=0 cellpadding=0 cellspacing=0 style='border-collapse: collapse'>")

                '--------------------------------------------table title
                Dim sTitle As String = HTMLTabTitle(ii, xTitle(ii))             'title
                AppendToFile(sName, sTitle)

                '--------------------------------------------table start <table
                Dim TabStart As String = HTMLStartTab()
                AppendToFile(sName, TabStart)

                '--------------------------------------------Col headers:{{Sheet,Title}, Name}
                Dim cHead As String = HTMLColHeaders(vCols)
                AppendToFile(sName, cHead)

                '--------------------------------------------rows
                Dim vPrepared(-1) As String
                ' HTMLPrepareValues fills vPrepared from the formats and data, and
                ' HTMLSaveRowValues then writes the rows using it.
                HTMLPrepareValues(vForm, aaArr2DII, vPrepared)
                HTMLSaveRowValues(sName, aaArr2DII, vPrepared)

                '--------------------------------------------table end
                Dim TabEnd As String = HTMLEndTab()
                AppendToFile(sName, TabEnd)
                AppendToFile(sName, "<br>")
            End If
        End If
    Next

    ' Closes the document opened by SaveHTMLStart.
    SaveHTMLEnd(sName)

Err1:
    CursorDefault2Current()
    MessBar(Frm, "", MessBarType.Regular)

    ' Err.Number is nonzero only when the jump to Err1 came from a runtime error.
    If Err.Number <> 0 Then ShowErrorVBW("SaveHTMLPages", "")    'show error in MsgBox

End Sub
Public Sub SaveHTMLStart(strFile As String)
    ' A blank path writes nothing.
    If strFile.Trim = "" Then Exit Sub

    ' Deletes any old report first, then opens a new file by legacy file number.
    KillFile(strFile)
    Dim iFileNo As Integer = FreeFile()
    FileOpen(iFileNo, strFile, OpenMode.Output)

    Dim Style As String
    Style = "<style>" & vbCrLf
    Style &= "caption.a {white-space: nowrap;}" & vbCrLf
    Style &= "caption.b {white-space: normal;}" & vbCrLf          'pouzite
    Style &= "caption.c {white-space: pre;}" & vbCrLf             '<pre> white-space dolezite
    Style &= "th.c {white-space: pre;}" & vbCrLf                  'TabTitle: <th class="c"> white-space dolezite
    Style &= "</style>" & vbCrLf

    Dim html As String
    html = "<!DOCTYPE HTML>" & vbCrLf
    html &= "<html>" & vbCrLf
    html &= "<head>" & vbCrLf
    html &= "<meta charset=""windows-1250"">" & vbCrLf
    html &= "<title>RECON</title>" & vbCrLf
    html &= "</head>" & vbCrLf & vbCrLf
    html &= Style & vbCrLf
    html &= "<body style=""font-family: Arial"">" & vbCrLf
    ' The file is closed right away, so later AppendToFile calls reopen it to add content.
    PrintLine(iFileNo, html)
    FileClose(iFileNo)

End Sub

    '-------------------------------------------------------------------- CSV
    '-----------------------------------
    'ok:
Sub SaveTableToCSVFile(dt As DataTable, FullNameCSV As String)
        ' The old file is deleted before the empty check, so a Nothing or empty table leaves no
        ' file at all.
        KillFile(FullNameCSV)
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Exit Sub
        End If

        Dim sw As New StreamWriter(FullNameCSV)
        Dim sbNames As New StringBuilder()
        For Each information As DataColumn In dt.Columns
            ' Fields are separated by semicolons and written with ToString, which is the same
            ' delimiter CSVFileToExcel parses.
            sbNames.AppendFormat("{0};", information.ColumnName)
        Next

        Dim header As String = sbNames.ToString().Trim()
        ' Drops the trailing separator; for example, "A;B;" becomes "A;B".
        header = header.Substring(0, header.Length - 1) 'odsiek last ";"
        sw.WriteLine(header)

        For Each dr As DataRow In dt.Rows
            Dim sbRows As New StringBuilder()
            For Each information As DataColumn In dt.Columns
                sbRows.AppendFormat("{0};", dr(information.ColumnName).ToString())
            Next

            Dim line As String = sbRows.ToString().Trim()
            line = line.Substring(0, line.Length - 1)       'odsiek last ";"
            sw.WriteLine(line)

        Next

        ' Disposing closes the file so it can be imported or deleted later.
        sw.Flush()
        sw.Dispose()
    End Sub
    'ok:
    Sub CSVFileToExcel(ByVal FullPathCSV As String, ByVal destinationSheet As Excel.Worksheet, Optional ByVal autoFitColumns As Boolean = True)
        Dim namePage As String = Path.GetFileNameWithoutExtension(FullPathCSV)     'only name csv)
        ' Imports a semicolon-separated text file into the sheet starting at A1, using the first
        ' line as field names.
        Dim destinationCell As Excel.Range = destinationSheet.Cells(1, 1)

        ' The "TEXT;" prefix makes the query table read a text file.
        destinationSheet.QueryTables.Add("TEXT;" & FullPathCSV, destinationCell)
        ' QueryTables(1) is used for every setting, so the sheet is expected to have no other
        ' query table before this call.
        destinationSheet.QueryTables(1).Name = namePage
        destinationSheet.QueryTables(1).FieldNames = True
        destinationSheet.QueryTables(1).RowNumbers = False
        destinationSheet.QueryTables(1).FillAdjacentFormulas = False
        destinationSheet.QueryTables(1).PreserveFormatting = True
        destinationSheet.QueryTables(1).RefreshOnFileOpen = False
        destinationSheet.QueryTables(1).RefreshStyle = Excel.XlCellInsertionMode.xlInsertDeleteCells
        destinationSheet.QueryTables(1).SavePassword = False
        destinationSheet.QueryTables(1).SaveData = True
        destinationSheet.QueryTables(1).AdjustColumnWidth = True
        destinationSheet.QueryTables(1).RefreshPeriod = 0
        destinationSheet.QueryTables(1).TextFilePromptOnRefresh = False
        destinationSheet.QueryTables(1).TextFilePlatform = 437
        destinationSheet.QueryTables(1).TextFileStartRow = 1
        destinationSheet.QueryTables(1).TextFileParseType = Excel.XlTextParsingType.xlDelimited
        destinationSheet.QueryTables(1).TextFileTextQualifier = Excel.XlTextQualifier.xlTextQualifierDoubleQuote
        destinationSheet.QueryTables(1).TextFileConsecutiveDelimiter = False
        destinationSheet.QueryTables(1).TextFileTabDelimiter = False
        destinationSheet.QueryTables(1).TextFileSemicolonDelimiter = True
        destinationSheet.QueryTables(1).TextFileCommaDelimiter = False
        destinationSheet.QueryTables(1).TextFileSpaceDelimiter = False
        ' BackgroundQuery:=False makes the import finish before the autofit and deletion below.
        destinationSheet.QueryTables(1).Refresh(BackgroundQuery:=False)
        If autoFitColumns Then
            destinationSheet.QueryTables(1).Destination.EntireColumn.AutoFit()
        End If
        ' Removes only the query table definition; the imported cells stay on the sheet.
        destinationSheet.QueryTables(1).Delete()
    End Sub

    Public Sub CreateUniqueConstraint(ByRef Table As DataTable, Column1 As String, Column2 As String)
        Try
            ' Both columns are looked up by name. Add fails if existing rows already repeat a
            ' pair, and any failure leaves the table unchanged because the message is discarded.
            Dim PK_query As New UniqueConstraint({Table.Columns(Column1), Table.Columns(Column2)})
            Table.Constraints.Add(PK_query)
        Catch ex As Exception
            Dim aa As String = ex.Message
        End Try
    End Sub

    Public Sub CreatePrimaryKey(ByRef Table As DataTable, Column1 As String, Column2 As String)
        Try
            ' ADO.NET rejects a primary key when the columns hold duplicate pairs or nulls; the
            ' exception is caught and the table keeps its old key.
            Table.PrimaryKey = New DataColumn() {Table.Columns(Column1), Table.Columns(Column2)}

        Catch ex As Exception
            Dim aa As String = ex.Message
        End Try
    End Sub
    'ok:
Function HasExcelViewer(Optional ByVal ExcExtension As String = ".XLSX") As Boolean
        ' Open the entry that states what .xlsx files open with
        Dim typeExcel$ = ""

        ' Reads HKEY_CLASSES_ROOT for the extension; the default value of that key names the
        ' registered file type.
        Dim typeExcelViewer As RegistryKey = Registry.ClassesRoot.OpenSubKey(ExcExtension)

        ' If key is found, read and return its value
        If typeExcelViewer IsNot Nothing Then
            ' An empty name reads the key's default value.
            Dim value As Object = typeExcelViewer.GetValue("")

            If value IsNot Nothing Then
                typeExcel = value.ToString()
            End If
        End If

        ' True only when the extension key exists and has a non-empty default value.
        Return typeExcel <> ""
    End Function
    'ok:
    Sub SaveExcelSheets(ByVal Frm As Form, ByVal vTitle() As String, ByVal vSheet() As String, ByVal aaCol()() As String,
                 ByVal aaFrm()() As String, ByVal aaArr2D()(,) As String, Optional ByVal HeadLines As Integer = 7)
        ' The extension of G_Exc.NameXLS chooses the writer; HeadLines is passed only to the
        ' EPPlus writer.
        Dim strExt As String = Path.GetExtension(G_Exc.NameXLS)     'only name xls(m)
        ' When IsReportKilled returns False, nothing is saved and the status bar is left
        ' unchanged.
        If Not IsReportKilled(Frm, strExt) Then Exit Sub
        MessBar(Frm, Msg(1519, -1), MessBarType.Regular)


        Select Case strExt     '.XLS .XLSX .XML .HTML
            Case ".XLS", ".XLSX"            '1.NOV
                SaveSheetsEPPlus(Frm, vTitle, vSheet, aaCol, aaFrm, aaArr2D, HeadLines)         '.XLSX  .XLS
            Case ".XML"
                SaveSheetsXML(vTitle, vSheet, aaCol, aaFrm, aaArr2D)
                                                                                                '.HTML
            Case ".HTML"
                SaveSheetsHTML(Frm, vTitle, vSheet, aaCol, aaFrm, aaArr2D)
            Case Else
                ' Any other extension only beeps, and no file is written.
                ErrBeep()
        End Select

        MessBar(Frm, "", MessBarType.Regular)
    End Sub

End Module
End Namespace
