' Writes report sections for a solved balance to an open file and to the log: an import table with
' master tags, an export table for the selected target, and log lines for errors and missing
' imports. Helpers split long code strings at operators, load ID/description pairs from XML, list
' dependent streams through the master map BDT.MS, and build converted concentration data and flow
' factors for export. In BDT.MS, a stream i is a master when MS(i) = i. TakeConcForExport changes
' the global BDT temporarily and restores it from a snapshot.
Namespace Torlafen.Net
	Partial Module M13_Files
		'Saving solved values - second part.
		'===================================

		Sub DTA_SaveImport2(FileNum As Integer, MaxLen As Integer, TheName As String, TheType As String,
			TheDesc As String, TheCode As String, TheTag As String, TheUnit As String,
			TheMin As String, TheLast As String, ByRef MasterTag As String, ByRef intCount As Integer)

			''Called from M13_Files.DTA_SaveImport
			''--------------------------

			Dim Ln2 As String
			Dim intPos As Integer
			Dim MessName As String

			' A row is written only if at least one of code, tag or unit is non-blank, so rows
			' that are all blank neither print nor advance the counter.
			If Trim(TheCode + TheTag + TheUnit) = "" Then Exit Sub

			' intCount is ByRef and shared across calls from the caller, so the header block is
			' printed once, before the first row that is actually written.
			If intCount = 0 Then
				G_SB.PrintLine(FileNum, " ")
				G_SB.PrintLine(FileNum, " ")
				G_SB.PrintLine(FileNum, " " + PutSpaces(UCase(Msg(1666))))
				G_SB.PrintLine(FileNum, " ")
				' Heading widths match the row widths below: with MaxLen = 20 they are 21, 5, 11,
				' 33, 11 and 25 characters, 106 in total, and the dashed underline takes the same
				' length.
				Ln2 = FmtTxt(Msg(184), MaxLen + 1, True) & FmtTxt(Msg(121), 5, True) & FmtTxt(Msg(953), 11, True) & FmtTxt(Msg(202), 33, True) & FmtTxt(Msg(205), 11, True) & FmtTxt(Msg(2127), MaxLen + 5, True)
				G_SB.PrintLine(FileNum, " " + Ln2)
				G_SB.PrintLine(FileNum, " " & New String("-"c, Len(Ln2)))
			End If

			TheUnit = GetShortUnitJ(TheUnit)

			'Saving the master tag into the code -------------------------
			'[500 FC003] Feed flow m^3/s from [501 FC003]
			'[502 -999]
			'[AI560] [AI554]

			MasterTag = GetSubstring(MasterTag, "[", "]")

			' intPos receives where the "<...>" part starts in TheName; 0 means no such part, and
			' then the name is never split.
			MessName = GetSubstring(TheName, "<", ">", intPos)
			' A long name with an angle-bracket part prints across two lines: the text before "<"
			' on the data row, then a "..." line that carries the rest.
			If (Len(TheName) <= MaxLen) Or intPos = 0 Then
				Ln2 = FmtTxt(TheName, MaxLen + 1, True) & FmtTxt(TheType, 5, True) & FmtTxt(TheCode, 11, True) & FmtTxt(TheTag, 33, True) & FmtTxt(TheUnit, 11, True) & FmtTxt(MasterTag, MaxLen + 5, True)
			Else
				Ln2 = FmtTxt(Microsoft.VisualBasic.Left(TheName, intPos - 1), MaxLen + 1, True) & FmtTxt(TheType, 5, True) & FmtTxt(TheCode, 11, True) & FmtTxt(TheTag, 33, True) & FmtTxt(TheUnit, 11, True) & FmtTxt(MasterTag, MaxLen + 5, True)
				G_SB.PrintLine(FileNum, " " + Ln2)
				' Mid starts at intPos, so the continuation line begins with the "<" itself.
				Ln2 = "..." & FmtTxt(Mid(TheName, intPos), MaxLen + 3, True)
			End If
			G_SB.PrintLine(FileNum, " " + Ln2)
			intCount += 1
		End Sub

		Public Sub DTA_SaveExport(FileNum As Integer)
			''---------------------------

			Dim ln2 As String
			Dim k, ToPos As Integer
			Dim TheView, TheName, TheType, TheCode As String
			Dim M2(,) As String

			' Without an export target chosen, no export section is written.
			If BDT.ExpTarget = "" Then Exit Sub

			ToPos = GetTargetIdx(BDT.ExpTarget)

			' An unknown target (index below 1) only beeps, and the file gets nothing.
			If ToPos < 1 Then
				ErrBeep()
				Exit Sub
			End If

			M2 = GetExportTags(5)
			If Not IsArrayOK(M2) Then Exit Sub

			G_SB.PrintLine(FileNum, " ")
			G_SB.PrintLine(FileNum, " ")
			G_SB.PrintLine(FileNum, " " + PutSpaces(UCase(Msg(1667))))
			G_SB.PrintLine(FileNum, " " + Msg(1510) + ": " & BDT.ExpTarget)   'From the drop-down list of the main grid
			G_SB.PrintLine(FileNum, " ")

			' Column widths 20 + 35 + 11 + 11 give a 77-character heading, and each row in the
			' loop below uses the same widths.
			ln2 = FmtTxt(Msg(202), 20, True) & FmtTxt(Msg(124), 35, True) & FmtTxt(Msg(205), 11, True) & FmtTxt(Msg(1626), 11, True)
			G_SB.PrintLine(FileNum, " " + ln2)
			G_SB.PrintLine(FileNum, " " & New String("-"c, Len(ln2)))
			G_SB.PrintLine(FileNum, " ")

			' M2 holds one export tag per second-dimension index, with rows 0 to 3 holding view,
			' name, type and code.
			For k = 0 To UBound(M2, 2)

				TheView = M2(0, k)

				TheName = M2(1, k)
				TheType = M2(2, k)
				TheCode = M2(3, k)

				ln2 = FmtTxt(TheView, 20, True) & FmtTxt(TheName, 35, True) & FmtTxt(TheType, 11, True) & FmtTxt(TheCode, 11, True)
				G_SB.PrintLine(FileNum, " " + ln2)

			Next

			G_SB.PrintLine(FileNum, " ")
		End Sub

		''' <summary>
		''' Splits strCode into chunks of at most intLen characters, cutting before the last + - * /
		''' found in each window. Example: "A+BC*D" with intLen 4 gives "A", "+BC", "*D". If a
		''' window has no operator, it is cut hard at intLen.
		''' </summary>
		Public Sub BreakCode(strCode As String, intLen As Integer, ByRef strBreak() As String)
			''----------------------------------------

			Dim tt, k As Integer
			Dim StrMem As String

			Dim strSep As String

			ReDim strBreak(0)

			strCode = Trim(strCode)

			' intLen of 0 or less means no splitting, and the whole trimmed string is returned as
			' one element.
			If (intLen <= 0) Or (Len(strCode) <= intLen) Then
				strBreak(0) = strCode
				Exit Sub
			End If

			k = -1

			strSep = "+-*/"
			Do While Not (Len(strCode) = 0)

				k += 1
				ReDim Preserve strBreak(k)

				If Len(strCode) <= intLen Then
					strBreak(k) = strCode
					Exit Do
				Else
					StrMem = Microsoft.VisualBasic.Left(strCode, intLen)

					' The scan stops at position 2 and never uses 1, so every chunk has at least
					' one character and the loop always shortens strCode.
					For tt = intLen To 2 Step -1
						If InStr(strSep, Mid(StrMem, tt, 1)) > 0 Then
							StrMem = Microsoft.VisualBasic.Left(strCode, tt - 1)
							Exit For
						End If
					Next

					strBreak(k) = StrMem
					strCode = Mid(strCode, Len(StrMem) + 1)
				End If
			Loop
		End Sub

		Public Sub AppendMessage(ErrNum As Integer, Optional SpareMess As String = "")
			''----------------------------------------

			Dim strMess As String

			' Zero logs nothing. A positive number uses the DLL text, then SpareMess, then a
			' generic "Error #n". A negative number always logs the generic text and ignores
			' SpareMess.
			Select Case ErrNum
				Case 0
				Case Is > 0
					strMess = ErrDescDLL(ErrNum)
					If strMess = "" Then strMess = SpareMess
					If strMess = "" Then strMess = "Error #" & ErrNum
					AppendToFile(RF.LOG, strMess)
					Exit Sub
				Case Is < 0
					strMess = "Error #" & ErrNum
					AppendToFile(RF.LOG, strMess)
			End Select
		End Sub

		Public Sub AppendMissingValues(Miss2D(,) As String)
			''----------------------------------------

			Dim i As Integer
			Dim strLine As String
			Dim strSource As String = ""
			Dim strTag As String = ""

			' An empty first cell is taken to mean there is no missing value, so not even the
			' heading line is logged.
			If Miss2D(0, 0) = "" Then Exit Sub

			strLine = "Balance: " & GetBalInterval2(BDT.BalTime2)
			AppendToFile(RF.LOG, strLine)

			For i = 0 To UBound(Miss2D, 1)
				' Only column 2 of each row is used; IMP_Unpack pulls the source and tag out of
				' that packed string.
				IMP_Unpack(Miss2D(i, 2), "", strSource, strTag, "", "", "", "", False)
				strLine = "Source " & strSource & "; "
				strLine = strLine & "Tag " & strTag & "; Missing value"
				AppendToFile(RF.LOG, strLine)
			Next

			AppendToFile(RF.LOG, "Make-up for missing imports: Standard values as unmeasured")
		End Sub

		Sub FillImageArray(strFileXML As String, ByRef Array2D(,) As String)
			''Fills column 0 - actual codes, (column 1 - composed codes in a list - not used currently)
			'========================================
			Dim strID As String
			Dim strDESCR As String

			' If the file is absent, Array2D is left exactly as the caller passed it.
			If FilePresent(strFileXML) = False Then Exit Sub

			' Once the file exists, the caller gets at least one empty row, even when the XML has
			' no table or no rows.
			ReDim Array2D(0, 1)

			Using Reader_1 As Xml.XmlReader = Xml.XmlReader.Create(strFileXML)
			Dim DS_1 As New System.Data.DataSet
			Dim DV_1 As System.Data.DataView
			DS_1.ReadXml(Reader_1)

			Dim num, k As Integer
			Dim objDRV As System.Data.DataRowView

			If DS_1.Tables.Count > 0 Then
				DV_1 = New System.Data.DataView(DS_1.Tables(0)) 'Data from the temporary file populate the in-memory table

				' Rows are copied in the order of the view sorted by ID, not in file order.
				DV_1.Sort = "ID"

				num = DV_1.Table.Rows.Count
				' Exiting inside the Using block still disposes the reader.
				If num = 0 Then Exit Sub

				ReDim Array2D(num - 1, 1)
				k = -1
				For Each objDRV In DV_1
					strID = objDRV.Row("ID")
					strDESCR = objDRV.Row("DESCR")

					k += 1
					Array2D(k, 0) = strID
					Array2D(k, 1) = strDESCR
				Next

			Else

			End If

			Reader_1.Close()
			DS_1.Dispose()
			DS_1 = Nothing
			End Using
		End Sub

		Public Function GetDependents(StrmPos As Integer, Optional MaxCount As Integer = 0) As String
			Dim i, intC As Integer

			Dim strID() As String
			ReDim strID(0)
			intC = 0

			GetDependents = ""

			' Only a master stream has dependents. These are the other streams whose MS entry
			' points to StrmPos and which are not their own master. Element 0 is left unset, and
			' IDs start at index 1.
			If StrmPos = BDT.MS(StrmPos) Then
				For i = 1 To BDT.Strm.n
					If StrmPos = i Then Continue For
					If i = BDT.MS(i) Then Continue For
					If StrmPos <> BDT.MS(i) Then Continue For

					intC += 1
					ReDim Preserve strID(intC)
					strID(intC) = BDT.Strm.ID(i)
				Next
			End If

			' Trims long lists to MaxCount shown entries. Example: intC = 10 and MaxCount = 3 give
			' strID(9) = "...", and indices 8 down to 2 are blanked, leaving ID 1, "..." and ID
			' 10.
			If (MaxCount > 1) AndAlso ((intC - MaxCount) > 2) Then
				strID(intC - 1) = "..."
				For i = (intC - 2) To (intC - 2) - (intC - MaxCount - 1) Step -1
					strID(i) = ""
				Next
			End If

			GetDependents = JoinStrings2(", ", strID)
		End Function

		Sub PrintDependentStreams()
			Dim i As Integer

			For i = 1 To BDT.Strm.n
				If i = BDT.MS(i) Then Continue For
				' Prints, for each dependent stream, its index, its ID, its master's ID and its
				' master's index.
				Debug.Print(i.ToString, BDT.Strm.ID(i), BDT.Strm.ID(BDT.MS(i)), BDT.MS(i).ToString)
			Next
		End Sub

		Sub PrintMasterStreams()
			Dim i, k As Integer

			For i = 1 To BDT.Strm.n
				If i <> BDT.MS(i) Then Continue For
				For k = 1 To BDT.Strm.n
					' For each master i, lists every other stream k that is not its own master and
					' points to i. This compares all pairs, n² checks in total.
					If i <> k And k <> BDT.MS(k) And i = BDT.MS(k) Then
						Debug.Print(i.ToString, BDT.Strm.ID(i), BDT.Strm.ID(k), k.ToString)
					End If
				Next
			Next
		End Sub

		'IOC 24 Concentration basis for stream flows in export to Excel
		'Aimed at achieving meaningful comparison with chemical formulas based on target specification
		'Must be called before creating the single, post-solution file
		Public Sub TakeConcForExport(ByRef TargetConcBas As Integer, ByRef BDT_C As TypeC)
			''----------------------------------------------

			Dim bIsMaxConcReached, bIsDissolVolAccepted As Boolean
			Dim i, s, k As Integer
			Dim InSS1, InSS2, AfterSS1, AfterSS2, VolErr2, AbsErr2 As Double()

			ReDim InSS1(-1), InSS2(-1), AfterSS1(-1), AfterSS2(-1), VolErr2(-1), AbsErr2(-1)
			TargetConcBas = 0

			' The outputs are reset first, so every early exit returns target basis 0 and the
			' initial C structure.
			BDT_C = CloneObj(BDTc_Init)

			If BDT.BalBas = 4 Then Exit Sub
			k = GetVarVectorIdx(0, "C", G_OutOfExp)
			If BDT.OutOfExp(3) > 0 Then Exit Sub 'Measurement basis must be Regular
			If BDT.OutOfExp(13) = 0 Then Exit Sub
			If BDT.ExpTarget = "" Then Exit Sub
			If BDT.Solved = False Then Exit Sub
			If BDT.BalTime2 = "" Then Exit Sub
			If WorkMode.wMode = 6 Then Exit Sub
			If TSK.AppVersion < 3 Then Exit Sub
			If (SLV.BilSlo = 0) And (BDT.C.n > 1) Then Exit Sub

			' OutOfExp(13) is a 1-based option, so 1 maps to basis 0 and 2 maps to basis 1.
			TargetConcBas = BDT.OutOfExp(13) - 1

			' The snapshot is taken before SwapVirtValues changes BDT. It is restored at the end
			' on every path from here, including errors sent to L0.
			Dim s_Virtual As TypeBDT = CloneObj(BDT)

			On Error GoTo L0

			Call SwapVirtValues()

			For i = 1 To BDT.Strm.n
				' Only streams with EnS = 0 are converted. Each takes its values from its master
				' s, so dependents copy the master's converted concentrations.
				If BDT.EnS(i) = 0 Then

					s = BDT.MS(i)

					If BDT.BalBas = TargetConcBas Then
					ElseIf (BDT.BalBas = 1) And (TargetConcBas = 0) Then

						BDT.ConcBas(s) = 1
						Call CalcMassFractions(s, InSS1, bIsMaxConcReached)
						Call CalcMassFractions(s, AfterSS1, bIsMaxConcReached, 0)

						ReDim AbsErr2(BDT.C.n)

						For k = 1 To BDT.C.n
							AbsErr2(k) = BDT.C.AbsErr(s, k)
							If IsNonZero(BDT.C.OutV(s, k)) Then
								' The absolute error is scaled by the ratio of the new value to
								' the old one. Example: OutV 0.2, converted 0.25 and AbsErr 0.01
								' give 0.0125. A zero old value keeps the error as it was.
								AbsErr2(k) = (AfterSS1(k) / BDT.C.OutV(s, k)) * BDT.C.AbsErr(s, k)
							End If

							BDT.C.InV(i, k) = InSS1(k)
							BDT.C.OutV(i, k) = AfterSS1(k)
							BDT.C.AbsErr(i, k) = AbsErr2(k)
							' The type is taken from the snapshot, not from the swapped BDT.
							BDT.C.Tp(i, k) = s_Virtual.C.Tp(s, k)
						Next

					ElseIf (BDT.BalBas = 0) And (TargetConcBas = 1) Then

						Dim CList(-1) As Double
						Call MakeConcVector(s, True, CList)
						Dim DensityOrQ As Double = 0
						Call CalcMoleFractions(CList, InSS2, DensityOrQ, bIsDissolVolAccepted)

						Call MakeConcVector(s, False, CList)
						DensityOrQ = 0
						Call CalcMoleFractions(CList, AfterSS2, DensityOrQ, bIsDissolVolAccepted)

						ReDim AbsErr2(BDT.C.n)

						For k = 1 To BDT.C.n
							AbsErr2(k) = BDT.C.AbsErr(s, k)
							If IsNonZero(BDT.C.OutV(s, k)) Then
								AbsErr2(k) = (AfterSS2(k) / BDT.C.OutV(s, k)) * BDT.C.AbsErr(s, k)
							End If

							BDT.C.InV(i, k) = InSS2(k)
							BDT.C.OutV(i, k) = AfterSS2(k)
							BDT.C.AbsErr(i, k) = AbsErr2(k)
							BDT.C.Tp(i, k) = s_Virtual.C.Tp(s, k)
						Next

					Else 'Should not occur with this basis
						' Any other pair of bases restores both the output and BDT, then gives up.
						BDT_C = CloneObj(BDTc_Init)
						BDT = CloneObj(s_Virtual)
						ErrBeep()
						Exit Sub
					End If
				End If
			Next

			For i = 1 To BDT.Strm.n
				For k = 1 To BDT.C.n
					' The fractions are turned into the user's concentration unit for every stream
					' and component, not only for the converted ones.
					BDT.C.InV(i, k) = RecalcC("%/100", BDT.U.Conc, BDT.C.InV(i, k))
					BDT.C.OutV(i, k) = RecalcC("%/100", BDT.U.Conc, BDT.C.OutV(i, k))
					BDT.C.AbsErr(i, k) = RecalcC("%/100", BDT.U.Conc, BDT.C.AbsErr(i, k))
				Next
			Next

L0:
			' After an error, the jump lands here with a nonzero Err, so BDT_C keeps its initial
			' value.
			If Err.Number = 0 Then
				BDT_C = CloneObj(BDT.C)
			End If

			BDT = CloneObj(s_Virtual)

		End Sub

		'Creates Flow factor for converting numbers in internal base (mg/s) to a different unit.
		'Used when exporting values to MS Excel.
		'=====================================
		Public Function GetFlowFact(StrmPos As Integer) As Double
			''---------------------------------------------

			Dim FF As Double

			' Flow streams with EnS = 0 use the stream's "MF" factor times StockFact, and EnS = 1
			' uses uFactHF. Any other EnS value leaves the result at 0, and streams with nonzero
			' StS use uFactM.
			If BDT.StS(StrmPos) = 0 Then
				If BDT.EnS(StrmPos) = 0 Then
					FF = GetStreamFact("MF", StrmPos)
					GetFlowFact = FF * BDT.StockFact
				ElseIf BDT.EnS(StrmPos) = 1 Then
					GetFlowFact = uFactHF
				End If
			Else
				GetFlowFact = uFactM
			End If
		End Function

	End Module
End Namespace
