' Writes tag values for one timestamp into Excel workbooks and holds the Excel automation helpers
' that these writers share. SaveExcelValsEnBlock reads the whole sheet through an open OleDb
' connection into a DataTable and updates or inserts one row per tag. It then closes that
' connection, restarts Excel through QuitExcel and CreateExcel, and rewrites the sheet from a CSV
' copy of the table before saving. SaveExcelValsEnBlockSQLite hands the same values to
' ExcelUpserter instead. G_Excel and G_Wkb are the shared instance and workbook; CreateExcel quits
' any running instance first, so a workbook must be opened after that call, as
' SaveExcelValsEnBlock does. The remaining functions convert string matrices for sheets, measure
' cell extents and save the current workbook for display.
Option Strict Off
Option Explicit On
Imports Microsoft.Office.Interop
Imports System.Data.OleDb
Imports System.Math
Imports System.IO
Imports Torlafen.Net.Domain
Imports Torlafen.Net
Namespace Torlafen.Net
Partial Module M50_Excel
	
	Public G_ExcelFontSize As Integer
	Public G_PlusClosingDay As Boolean
    Public G_PlusMeasuredData As Boolean
	
	''' <summary>
	''' Pairs each name with its value as text and lets ExcelUpserter write them to the workbook at
	''' SRC.Cnn(IdxS), sheet TRG.VTAB(IdxT), stamped with the time from GetExportDtm. The text comes
	''' from VarVal(i).ToString() under the current culture, so 1.5 may become "1,5". VarVal needs
	''' at least as many elements as VarNm. Narrow sources also pass their tag and value column
	''' names, while wide sources pass only the timestamp column. Any exception leaves blnSuccess
	''' False and shows no message.
	''' </summary>
	Public Sub SaveExcelValsEnBlockSQLite(ByVal IdxS As Integer, ByVal IdxT As Integer, ByVal VarNm() As String, ByVal DTM2 As Date, ByVal VarVal() As Double, ByRef blnSuccess As Boolean)
		
		Dim i As Integer
		Dim strTSh As String
		Dim stpAct As Date
        Dim VarArr(0, 0) As String
        Dim strCnnExc As String
        Dim VarExc As ExcelUpserter
		
		blnSuccess = False
		
		strTSh = TRG.VTAB(IdxT)
		
		Dim stpTmp As Date
		stpTmp = GetExportDtm(IdxS, DTM2, stpAct)
		
		ReDim VarArr(UBound(VarNm), 1)
		For i = 0 To UBound(VarNm)
			VarArr(i, 0) = VarNm(i)
			VarArr(i, 1) = VarVal(i).ToString()
		Next i
		
        strCnnExc = SRC.Cnn(IdxS)
		
		VarExc = New ExcelUpserter
		
		With VarExc
			.tagExports = VarArr
			.pathXlsx = strCnnExc
			.sheet = strTSh
			
			.timestamp = SRC.DCOL(IdxS)
			
			Try
                If SRC.FMT(IdxS) = SF_NARROW Then
                    .tag = SRC.TCOL(IdxS)
                    .value = SRC.VCOL(IdxS)
                    .ExportToExcelNarrow(stpTmp)
                Else
                    .ExportToExcelWide(stpTmp)
                End If
				
				blnSuccess = True
			Catch ex As Exception
			End Try
		End With
		
	End Sub
	
	''' <summary>
	''' Requires an OleDb connection for the source, which is opened if it is closed. The method
	''' returns with blnSuccess False if the connection is missing or cannot be opened, or if the
	''' first name is empty. A matching row is one whose date column lies in the half-open window
	''' from stpAct to DTM2 (after ShiftBothDatums) and whose tag column equals the name. New rows
	''' are stamped with stpTmp. blnSuccess turns True only after the workbook has been saved.
	''' </summary>
	Public Sub SaveExcelValsEnBlock(ByVal IdxS As Integer, ByVal IdxT As Integer, ByVal VarNm() As String, ByVal DTM2 As Date, ByVal VarVal() As Double, ByRef blnSuccess As Boolean)
		
		blnSuccess = False
		
		If SRC.Ole(IdxS) Is Nothing Then Exit Sub
		
		If SRC.Ole(IdxS).State <> ConnectionState.Open Then
			SRC.Ole(IdxS).Open()
		End If
		
		If SRC.Ole(IdxS).State <> ConnectionState.Open Then Exit Sub
		
		If VarNm.Length = 0 OrElse String.IsNullOrEmpty(VarNm(0)) Then Exit Sub
		
		Dim i, iUpd, iIns, iNotRec, iNotUpd As Integer
        Dim strTSh As String
        Dim strVTAB As String
        Dim VarVAF As Object
        Dim strDtmFrom, strDtmStop, strDtmOrig As String
        Dim stpTmp As Date
        Dim stpAct As Date
		
		Dim VarTtl As Integer
		
		Dim dscEXCEL As New OleDbDataAdapter
		Dim dstEXCEL As New DataSet
		
		Dim strIns As String
        Dim strSql_NEW As String
        Dim strCnnEXC As String
        Dim strMess As String
        Dim varLen As Integer
		Dim intKols As Integer
		Dim objArr() As Object
		
        Dim strRecLine As String
        Dim strCellVal As String
		
		Dim strOra_DTM As String
		Dim strOra_VAR As String
		Dim val As Object
		Dim strWhere As String
		Dim dtbRST As System.Data.DataTable
		Dim drs() As DataRow
		Dim drw As DataRow
        Dim vdtm As DateTime

        strTSh = GetTargetSheet(IdxT)
        strVTAB = TRG.VTAB(IdxT)

        stpTmp = GetExportDtm(IdxS, DTM2, stpAct)
        Call ShiftBothDatums(-1, stpAct, DTM2)

        strDtmOrig = IsoDateTimeStr(stpTmp)
		' DataTable.Select reads #...# date literals in invariant, US month/day order, so both
		' window bounds use the US format, while the message titles use the ISO form.
		strDtmFrom = USDateTimeStr(stpAct)
		strDtmStop = USDateTimeStr(DTM2)

        VarTtl = UBound(VarNm)

        Dtm.start = Now
        Call CursorWait2Current()

        strSql_NEW = "select * from [" & strTSh & "] "
		
		dscEXCEL.SelectCommand = New OleDbCommand(strSql_NEW, SRC.Ole(IdxS))
		
        Try
            dscEXCEL.Fill(dstEXCEL)
            dstEXCEL.Tables(0).TableName = strVTAB
        Catch ex As Exception
            Call CursorDefault2Current()
            Call ErrBeep()
            Call ShowError(ex.Message & " !", "SaveExcelValsEnBlock")
            Exit Sub
        End Try

		dtbRST = dstEXCEL.Tables(0)
        varLen = dtbRST.Columns.Count
        ReDim objArr(varLen - 1)
		
		For i = 0 To varLen - 1
			objArr(i) = dtbRST.Columns(i).ColumnName
        Next i
		
        intKols = dstEXCEL.Tables(0).Rows.Count

        Dim TAGCOL As String
        Dim VALCOL As String

        ' Wide sheets are matched on the fixed TAGNAME and TAGVALUE columns; narrow sheets use the
        ' source's configured tag and value columns.
        If SRC.FMT(IdxS) = SF_NARROW Then
            TAGCOL = SRC.TCOL(IdxS)
            VALCOL = SRC.VCOL(IdxS)
        Else
            TAGCOL = "TAGNAME"
            VALCOL = "TAGVALUE"
        End If

        ' The key on date plus tag makes adding a second row with the same date and tag throw, and
        ' the insert branch below counts that case in iNotRec.
        CreatePrimaryKey(dstEXCEL.Tables(0), SRC.DCOL(IdxS), TAGCOL)
		
		iIns = 0
		iNotRec = 0
		
		iUpd = 0
		iNotUpd = 0
		
		For i = 0 To VarTtl
			
			' Values are narrowed to Single before they are stored; values that IsValMissing flags
			' are written as empty cells.
			val = CSng(VarVal(i))
			If IsValMissing(VarVal(i)) Then val = DBNull.Value
			
			' Single quotes in a tag are doubled for the filter, so the tag A'B is matched with
			' 'A''B'.
			strWhere = "[" & SRC.DCOL(IdxS) & "] >= #" & strDtmFrom & "# AND " & "[" & SRC.DCOL(IdxS) & "] < #" & strDtmStop & "# AND " & "[" & TAGCOL & "] = '" & Replace(VarNm(i), "'", "''") & "' "

			drs = dstEXCEL.Tables(0).Select(strWhere)
			
			' When several rows match, only the first one is updated.
			If drs.Length = 0 Then
				
				drw = dstEXCEL.Tables(0).NewRow
                Try
                    drw(SRC.DCOL(IdxS)) = stpTmp
                    drw(TAGCOL) = VarNm(i)
                    drw(VALCOL) = val
                    dstEXCEL.Tables(0).Rows.Add(drw)
                    iIns = iIns + 1
                Catch ex As Exception
                    'A violation of the PRIMARY KEY constraint '
                    iNotRec = iNotRec + 1
                End Try
                
            Else
				
				Try
					drs(0)(VALCOL) = val
					iUpd = iUpd + 1
				Catch ex As Exception
					'A violation of the PRIMARY KEY constraint '
					iNotUpd = iNotUpd + 1
				End Try
			End If
			
		Next i
		
        Dtm.Finish = Now
        strOra_DTM = GetTimeSpan(Dtm.start, Dtm.Finish, 0)
		
		If iNotRec > 0 Then
            MsgBox("Not recognized: " & CStr(iNotRec), MsgBoxStyle.Information, strDtmOrig)
        End If
		
		If iNotUpd > 0 Then
            MsgBox("Not updated: " & CStr(iNotUpd), MsgBoxStyle.Information, strDtmOrig)
		End If

        Dtm.start = Now

        ' The file path is read from the connection before it is closed, and it is reused to open,
        ' rewrite and save the workbook through Excel.
        strCnnEXC = SRC.Ole(IdxS).DataSource

        ' The OleDb connection is closed before Excel opens the same file, and QuitExcel followed
        ' by CreateExcel gives a fresh Excel instance.
        SRC.Ole(IdxS).Close()
        Call QuitExcel()
        Call CreateExcel(G_Excel)
        Call AddWBook(G_Wkb)
		
		Try
            ' UpdateLinks 0 opens the file without updating external links; the True in tenth
            ' place is the Editable argument.
            G_Wkb = G_Excel.Application.Workbooks.Open( _
       (strCnnEXC), 0, _
       System.Reflection.Missing.Value, System.Reflection.Missing.Value, _
       System.Reflection.Missing.Value, System.Reflection.Missing.Value, _
       System.Reflection.Missing.Value, System.Reflection.Missing.Value, _
       System.Reflection.Missing.Value, True, System.Reflection.Missing.Value, _
       System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, _
       System.Reflection.Missing.Value)
        Catch ex As Exception
            Call CursorDefault2Current()
            Call ErrBeep()
            Call ShowError(ex.Message & " !", "SaveExcelValsEnBlock")
            Exit Sub
        End Try

        ' Activating the sheet is needed because the clearing below works on Selection, and only
        ' cells of the active sheet can be selected.
        If strVTAB <> GetActiveWSheetName(G_Wkb) Then
            G_Wkb.Application.ActiveWorkbook.Sheets(strVTAB).Activate()
        End If

        'Save dataset in comma-separated-values (csv) file
        Dim intDecimal As Integer = 2
        Dim intThousand As Integer = 1

        Dim strCSVnam As String
        ' ".XLSX" must be replaced before ".XLS": "A.XLSX" gives "A.CSV", the other order would
        ' give "A.CSVX". Replace compares as text, so extensions in any case are mapped.
        strCSVnam = Replace(strCnnEXC, ".XLSX", ".CSV", 1, -1, CompareMethod.Text)
        strCSVnam = Replace(strCSVnam, ".XLS", ".CSV", 1, -1, CompareMethod.Text)
        ' The CSV file is written beside the workbook, so data.xlsx gives data.CSV.
        Call SaveTableToCSVFile(dstEXCEL.Tables(0), strCSVnam)
        'reload csv file in excel worksheet
        G_Wkb.Application.ActiveWorkbook.Sheets(strVTAB).Cells.Select()
        G_Wkb.Application.Selection.ClearContents()
        G_Wkb.Application.ActiveWorkbook.Sheets(strVTAB).Cells(1, 1).Select()
        Call CSVFileToExcel(strCSVnam, G_Wkb.Application.ActiveWorkbook.Sheets(strVTAB), True)
		
		Try
            ' A failed save is kept in strMess, which leaves blnSuccess False below.
            G_Wkb.Application.ActiveWorkbook.SaveAs(strCnnEXC, Excel.XlFileFormat.xlOpenXMLWorkbook, _
                System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, _
                Excel.XlSaveAsAccessMode.xlNoChange, System.Reflection.Missing.Value, System.Reflection.Missing.Value, System.Reflection.Missing.Value, _
                System.Reflection.Missing.Value, System.Reflection.Missing.Value)

        Catch ex As Exception
            strMess = ex.Message
        End Try
		
		' The workbook is closed without saving because SaveAs has already written it; each COM
		' object is then released and Excel is quit.
		ReleaseObject(G_Wkb.Worksheets(1))
        G_Wkb.Close(False, System.Reflection.Missing.Value, System.Reflection.Missing.Value)
        ReleaseObject(G_Wkb)
        G_Excel.Workbooks.Close()
        ReleaseObject(G_Excel.Workbooks)
        G_Excel.Quit()
        ReleaseObject(G_Excel)

		Call CursorDefault2Current()
       
        Dtm.Finish = Now
        strOra_VAR = GetTimeSpan(Dtm.start, Dtm.Finish, 0)

        blnSuccess = (strMess Is Nothing)

    End Sub

	''' <summary>
	''' Turns a string matrix into an object matrix with the same bounds, ready to be written to a
	''' range, with numeric text converted to Double according to the per-column codes in strFrm.
	''' </summary>
	Public Function GetObjectArray(ByVal strArr2D(,) As String, ByVal strFrm() As String) As Object(,)
		
		Dim i, c As Integer
		Dim intRowMax, intColMax As Integer
        Dim strMSG As String
        Dim dblVal As Double
		
		intRowMax = UBound(strArr2D, 1)
		intColMax = UBound(strArr2D, 2)
		
		Dim objArr2D(intRowMax, intColMax) As Object
		For i = 0 To intRowMax
			For c = 0 To intColMax
				objArr2D(i, c) = strArr2D(i, c)
				
				Try
					' strFrm is 1-based per column. "@" keeps the cell as text; other cells become
					' Double when the whole text is a number (IsAppDbl's rule of the decimal point,
					' but IsAppDbl accepts any text that is not empty, so titles and headers would
					' become 0). If strFrm is too short, the cell stays a string.
					If strFrm(c + 1) <> "@" AndAlso strArr2D(i, c) IsNot Nothing Then
						Dim Txt As String = strArr2D(i, c).Trim
						' Text without a comma is parsed in the invariant culture, so "1.5" gives
						' 1.5 anywhere. Text with a comma uses the current culture, so "1,5" gives
						' 1.5 under a comma-decimal culture. Under a point-decimal culture,
						' "1,234" fails because Float allows no thousands separator, and the cell
						' stays a string.
						Dim Cult As Globalization.CultureInfo = If(Txt.IndexOf(",") < 0, Globalization.CultureInfo.InvariantCulture, Globalization.CultureInfo.CurrentCulture)
						If Double.TryParse(Txt, Globalization.NumberStyles.Float, Cult, dblVal) Then
							objArr2D(i, c) = dblVal
						End If
					End If
				Catch ex As Exception
					' An index past the end of strFrm lands here and leaves the cell as its
					' original string.
					strMSG = ex.Message
				Finally
				End Try
			Next c
		Next i
		
		GetObjectArray = objArr2D
		
	End Function

	''' <summary>
	''' Quits any instance that objExc holds, then starts a new one through late binding and sets
	''' its caption to G_ExcCapt. On any failure objExc ends as Nothing and ErrMess holds the
	''' exception text; on success ErrMess is empty.
	''' </summary>
	Public Sub CreateExcel(ByRef objExc As Excel.Application, Optional ByRef ErrMess As String = "")
		
		ErrMess = ""
		
		Try
			If Not objExc Is Nothing Then
				objExc.Application.Quit()
			End If
		Catch ex As Exception
			ErrMess = ex.Message
			objExc = Nothing
			Exit Sub
		End Try
		
		Try
			objExc = Nothing
			objExc = CreateObject("Excel.Application")
		Catch ex As Exception
			ErrMess = ex.Message
			objExc = Nothing
			Exit Sub
		End Try
		
		Try
            objExc.Caption = G_ExcCapt
		Catch ex As Exception
			ErrMess = ex.Message
			objExc = Nothing
		End Try
		
	End Sub
	''' <summary>
	''' Closes all workbooks of G_Excel, then quits it and clears G_Wkb and G_Excel, ignoring errors
	''' from the quit. It does nothing when G_Excel is Nothing.
	''' </summary>
	Public Sub QuitExcel()
        If G_Excel Is Nothing Then Exit Sub
        CloseWBooks(G_Excel)
        On Error Resume Next
		G_Wkb = Nothing
		G_Excel.Quit()
		G_Excel = Nothing
		On Error GoTo 0

    End Sub	
	Public Sub CloseWBooks(ByRef objExc As Excel.Application)
		
		If objExc Is Nothing Then Exit Sub
		
		On Error GoTo L0
		
		' Closes the last workbook repeatedly until none remain, with alerts turned off so no save
		' prompt appears. The first error jumps to L0 and ends the loop, leaving any remaining
		' workbooks open.
		Do While objExc.Application.Workbooks.Count > 0
			objExc.Application.Workbooks(objExc.Application.Workbooks.Count).Application.DisplayAlerts = False
            objExc.Application.Workbooks(objExc.Application.Workbooks.Count).Close()
		Loop 
		
L0: 
    End Sub

    ''' <summary>
    ''' Each call starts a new Excel instance in G_Excel through CreateExcel, quitting any earlier
    ''' one. On failure, Mess takes message 802 and the result is False.
    ''' </summary>
    Public Function IsExcelObjOK(ByRef Mess As String) As Boolean
		
		Mess = ""
		
		CreateExcel(G_Excel)
		
		If G_Excel Is Nothing Then
            Mess = Msg(802, -1)
            Return False
        End If

		IsExcelObjOK = True
		
	End Function
	
	
	''' <summary>
	''' Sums the heights of rows intRow1 through intRow2, inclusive, in column 1 of the active
	''' sheet, in points. The sign follows the direction: rows 5 to 3 at 15 points each give -45,
	''' and equal rows give that one row's height.
	''' </summary>
	Public Function GetCellVert(ByVal objBook As Excel.Workbook, ByVal intRow1 As Integer, ByVal intRow2 As Integer) As Single
		
		Dim intSdir, i As Integer
		
		intSdir = Sign(intRow2 - intRow1)
		If intSdir = 0 Then
			intSdir = 1
		End If
		
		GetCellVert = 0
		For i = intRow1 To intRow2 Step intSdir
			GetCellVert = GetCellVert + objBook.Application.ActiveSheet.Cells(i, 1).RowHeight
		Next i
		
		GetCellVert = intSdir * GetCellVert
		
	End Function
	
	''' <summary>
	''' Takes the width of the row-1 range spanning the two columns of the active sheet, then
	''' applies the direction's sign. Columns 3 to 1 give minus the width of A1:C1, and equal
	''' columns give one column's width.
	''' </summary>
	Public Function GetCellHorz(ByRef objBook As Excel.Workbook, ByVal intCol1 As Integer, ByVal intCol2 As Integer) As Single
		
		Dim intSdir, i As Integer
		intSdir = Sign(intCol2 - intCol1)
		If intSdir = 0 Then
			intSdir = 1
		End If
		
		GetCellHorz = 0
		With objBook.Application.ActiveSheet
			GetCellHorz = .Range(.Cells(1, intCol1), .Cells(1, intCol1).Offset(0, intCol2 - intCol1)).Width
		End With
		
		GetCellHorz = intSdir * GetCellHorz
		
	End Function
	
	''' <summary>
	''' Returns vntValArr filled by LoadRst from table 0 when a DataSet is given, or vntValArr
	''' unchanged when none is. A failed load, or no DataSet and no array, returns Nothing.
	''' </summary>
	Public Function GetExcelArr(ByVal objRst As DataSet, ByVal vntValArr(,) As String) As String(,)
		
		Dim strRow As String
		
		Dim blnload As Boolean
		
		If Not objRst Is Nothing Then
			blnload = LoadRst(objRst, 0, vntValArr)
		Else
			If IsArray(vntValArr) Then
				blnload = True
			Else
				blnload = False
			End If
		End If
		
		If Not blnload Then GetExcelArr = Nothing : Exit Function
		
		GetExcelArr = vntValArr
		
	End Function
	
	''' <summary>
	''' Builds the sheet matrix of header and data rows. strCol is 1-based, and only its non-empty
	''' entries become output columns, packed from column 0. vntValArr is indexed by column first
	''' and row second.
	''' </summary>
	Public Function GetExcelWholeArr(ByVal HeadLines As Integer, ByVal lngExcRows As Integer, ByRef lngExcCols As Integer, ByVal strCol() As String, ByVal strFrm() As String, ByVal vntValArr(,) As String) As String(,)
		
		Dim i, iCnt As Integer
		Dim lngCnt As Integer
		Dim vntTmpArr(,) As String
		Dim strLine As String
		Dim strLabl As String
		Dim strVal As String
		Dim strHead As String
		Dim k, ir, m As Integer
        Dim lng_upp As Long
		Dim intMulti As Integer
		
		On Error GoTo L0
		
		Const conOrigin As Integer = 1
		
		strVal = ""
		
		ReDim vntTmpArr(-1, -1)
		
		' A header holding a line feed is split over two rows, which shifts every data row down by
		' one (intMulti).
		intMulti = 0
		For i = 1 To UBound(strCol, 1)
			If InStr(strCol(i), vbLf) > 0 Then
				intMulti = 1
				Exit For
			End If
		Next i
		
		' The fixed cells below need a row upper bound of at least 4 and a column upper bound of
		' at least 1. Too small a size raises an error, which jumps to L0 and returns the matrix
		' as far as it was filled.
		ReDim vntTmpArr(lngExcRows + intMulti, lngExcCols)
		
		vntTmpArr(1, 1) = ""
		
		If lngExcCols >= 3 Then
			vntTmpArr(1, 3) = ""
        End If

		vntTmpArr(2, 1) = ""
		vntTmpArr(3, 1) = ""
		vntTmpArr(3, 2) = ""
		vntTmpArr(4, 1) = ""
		
		iCnt = -1
		For i = 1 To UBound(strCol, 1)
			If strCol(i) <> "" Then
				iCnt = iCnt + 1
				k = InStr(strCol(i), vbLf)
				If k = 0 Then
					' Headers go to row HeadLines - 1, and the text after a line feed goes to row
					' HeadLines.
					vntTmpArr(HeadLines - 1, iCnt) = strCol(i)
				Else
					vntTmpArr(HeadLines - 1 + 0, iCnt) = Left(strCol(i), k - 1)
					vntTmpArr(HeadLines - 1 + 1, iCnt) = Mid(strCol(i), k + 1)
				End If
			End If
		Next i
		
		lng_upp = UBound(vntValArr, 2) + 1
        Dim lclEXClinnr As Integer
        Dim lclEXRlinnr As Integer


        ' Data rows span as many rows as vntValArr has in its second dimension. With HeadLines 5,
        ' no line feed and three value rows, ir runs from 6 to 8 and fills matrix rows 5 to 7 from
        ' value rows 0 to 2.
        lclEXClinnr = HeadLines + 1 + intMulti
        lclEXRlinnr = HeadLines + lng_upp + intMulti

		lngCnt = -1

        For ir = lclEXClinnr To lclEXRlinnr

            iCnt = -1
            For i = 1 To UBound(strCol, 1)
                If strCol(i) <> "" Then
                    ' vntValArr is read by the original strCol index (i - 1), while the output
                    ' column is the packed iCnt.
                    strVal = Trim(vntValArr(i - 1, ir - (HeadLines + 1 + intMulti)) & "")
                    iCnt = iCnt + 1
                    vntTmpArr(ir - 1, iCnt) = strVal
                    If strVal <> "" Then
                        lngCnt = iCnt
                    End If
                End If
            Next i
        Next ir

        'redim matrix, adjust ubound
        If iCnt < 0 Then
        Else
            ' ReDim Preserve may change only the last dimension. Columns are cut to the number of
            ' non-empty headers, and lngExcCols reports that number back to the caller.
            ReDim Preserve vntTmpArr(lngExcRows + intMulti, iCnt)
            lngExcCols = iCnt + 1
        End If

L0: 
		If Err.Number > 0 Then
			Call ErrBeep()
		End If
		
        GetExcelWholeArr = vntTmpArr
		
	End Function
	
	''' <summary>
	''' Saves G_Wkb in Excel 97-2003 format as FileName plus ".XLS" in the user print folder, or in
	''' the user folder when that is empty. Any old file is deleted first, and alerts are off during
	''' the save. The folder text is joined directly to FileName, so it must end with a separator. A
	''' saved workbook is then shown maximized with its first sheet active; otherwise messages 404
	''' and 405 report the path.
	''' </summary>
	Public Sub DataToExcel(ByVal FileName As String)
		
		Dim strPath As String
		
		Call CursorWait2Current()
		
		strPath = PathTo.UserPrint
        If strPath = "" Then strPath = PathTo.User
		
		Call KillFile(strPath & FileName & ".XLS")
		
		G_Wkb.Application.DisplayAlerts = False
		Call SaveBookAs(G_Wkb, strPath & FileName & ".XLS", Excel.XlFileFormat.xlExcel8, "", "")
		G_Wkb.Application.DisplayAlerts = True

        Call MessBar(frmGUI, "", MessBarType.Regular)

        Call CursorDefault2Current()
		
		If G_Wkb.Saved Then
            
            G_Excel.Application.Visible = True
            G_Excel.Application.ScreenUpdating = True
            G_Excel.Application.WindowState = Excel.XlWindowState.xlMaximized
            On Error Resume Next
            G_Excel.Sheets(1).Activate()
            On Error GoTo 0

        Else

            Call ShowError(Msg(404, -1) & " '" & strPath & FileName & ".XLS" & "':" & vbCrLf & Msg(405, -1), "")
        End If
		
	End Sub
	
End Module
End Namespace
