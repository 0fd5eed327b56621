' Loads and saves configuration held in Access databases: language texts, image descriptions, user
' records and, mostly, the SOURCES and TARGETS definitions in DSOURCES.ACCDB. Read paths run a
' query into a string matrix, through FileToArray or a DataAdapter, then copy it row by row into
' the shared src and TRG structures. Those structures are 1-based, so matrix row 0 lands in slot
' 1. Save paths first confirm the table with IsAccessTableCreated, then try one DML statement and
' fall back to the opposite one. The functions return 0 for success, 1 for a failed statement and
' 2 for a missing table. The enums and constants at the end give the numeric codes that
' GetSourceIndex and the src fields use.
Namespace Torlafen.Net
Module M26_Base2
   '
   Public Sub ReadTexts_MDB(FileACCDB As String, ByRef LangMat As String(,), Optional Idx1 As Integer = 0)
      '----------------------------------------------------------
      'cteni textu z resource TEThh.ACCDB
      '----------------------------------------------------------
      Dim cnnStr As String, cnnOLE As OleDb.OleDbConnection
      Dim strSQL As String, strIdx1 As String
      Dim cmd As OleDb.OleDbCommand
      Dim adp As OleDb.OleDbDataAdapter
      Dim dst As DataSet
      Dim Arr2D As String(,), NC As Integer, NR As Integer, LangMatN As String(,)
      '
      If FilePresent(FileACCDB) = False Then Exit Sub
      ' When the file is missing the sub returns at once and LangMat keeps whatever the caller
      ' passed in. Otherwise it reads TEXTS, trims the index field, adds a blank row and
      ' transposes the result into LangMat.
      cnnStr = GetConnectString("MDB", FileACCDB, "", "", "", "True", "")
      cnnOLE = New OleDb.OleDbConnection(cnnStr)
      If cnnOLE Is Nothing Then Exit Sub
      '
      cnnOLE.Open()
      ' With no filter every text row is read, sorted by IDX1, so row order follows the stored
      ' index.
      strSQL = "Select LANG0,LANG1,LANG2,LANG3,LANG4, IDX1 From TEXTS Order By IDX1 "
      If Idx1 > 0 Then
         ' IDX1 is matched as four-digit text. For Idx1 = 7, "0000" & 7 gives "00007", and
         ' Right(…, 4) keeps "0007".
         strIdx1 = Strings.Right("0000" & Idx1, 4)
         strSQL = "Select LANG0,LANG1,LANG2,LANG3,LANG4, IDX1 From TEXTS WHERE IDX1='" & strIdx1 & "' "
      End If
      adp = New OleDb.OleDbDataAdapter
      adp.SelectCommand = New OleDb.OleDbCommand(strSQL)
      adp.SelectCommand.Connection = cnnOLE
      dst = New DataSet
      ' Fill opens nothing itself here because the connection is already open. The DataSet keeps
      ' its rows after the adapter is disposed and the connection closed on the next lines.
      adp.Fill(dst)
      adp.Dispose()
      cnnOLE.Close()
      '
      Arr2D = New String(-1, -1) {}
      ReadAllCols(dst, Arr2D)
      NC = Arr2D.GetUpperBound(0)
      NR = Arr2D.GetUpperBound(1)
      ' ReDim Preserve may only resize the last dimension. This removes its final entry, the slot
      ' left after the five LANG fields, where the last selected field, IDX1, sits.
      ReDim Preserve Arr2D(NC, NR - 1)
      '
      If Idx1 = 0 Then
         'kod Group = 0 --> doplnim prazdny jazyk 
      End If
      '
      ReDim LangMatN(0, NR - 1)
      ' LangMatN is one row whose second dimension matches the trimmed Arr2D, and its entries are
      ' Nothing. Merging it with the text rows gives the blank language slot that the Group 0 note
      ' above refers to.
      Arr2D = MergeMatrices(LangMatN, Arr2D, False)
      ' Turns the merged matrix around into the caller's LangMat, so the dimension the two ReDims
      ' worked on becomes the first one.
      TransposeMatrix(Arr2D, LangMat, True)
      '
   End Sub
   ''' <summary>
   ''' Copies every row of the IMAG table in RIMAG.MDB to RIMAG.XML in the same folder, replacing
   ''' any earlier export through DataSet.WriteXml.
   ''' </summary>
   Public Sub ReadImages_MDB()
      '-------------------------------------
      'read DB table IMAGES to XML
      '------------------------------------
      Dim Cnn As OleDb.OleDbConnection, Cmd As OleDb.OleDbCommand, strSQL As String
      Dim Dts As DataSet
      '--Open the connection and recordset
      Dim cnnStr As String = GetConnectString("MDB", PathTo.Conf & "RIMAG.MDB", "", "", "", "True", "")
      Cnn = New OleDb.OleDbConnection(cnnStr)
      Cnn.Open()
      Cmd = Cnn.CreateCommand
      strSQL = "SELECT ID,DESCR,WPX,HPX,BYTES FROM IMAG "
      Cmd.CommandText = strSQL
      ' Cmd serves only to carry the SQL text; GetDataset receives the connection and the text,
      ' not the command object.
      Dts = GetDataset(Cnn, Cmd.CommandText)
      ' These names become the root element and the per-row element of the written XML.
      Dts.DataSetName = "Imags"
      Dts.Tables(0).TableName = "Imag"
      Dts.WriteXml(PathTo.Conf & "RIMAG.XML")
      Cnn.Dispose()
   End Sub
   ''' <summary>
   ''' Loads the source definitions of one type into src. An empty column list hands over to the
   ''' one-argument overload, which also checks that the file exists.
   ''' </summary>
   Public Sub ReadSources(strVarTP As String, strCols As String)
      '---------------------------------------------
      'variable information from Resources
      '--------------------------------------------
      Dim SrcIdx As Integer, strSQL As String, cnnOLE As OleDb.OleDbConnection, strID As String
      Dim Arr2D As String(,) = New String(-1, -1) {}
      Dim blnOK As Boolean
      ' Only the case of a type without columns is delegated. An empty strVarTP continues here and
      ' maps to index 0 in GetSourceIndex.
      If strVarTP <> "" AndAlso strCols = "" Then ReadSources(strVarTP) : Return
      strID = ""
      cnnOLE = Nothing
      '
      'kontrola predcasne zmeny zdrojaku
      If TSK.DLLMode = False AndAlso TSK.AutoMode = False Then
         ' Only in interactive runs, when neither DLLMode nor AutoMode is set, is ProvideSources
         ' asked to prepare the sources first. A failure only beeps, and loading goes on.
         ProvideSources(Nothing, blnOK)
         If blnOK = False Then ErrBeep()
         cnnOLE = GetOleDbConnection("MDB", PathTo.Conf & "DSOURCES.ACCDB", "", "", "", Nothing)
         If IsExcelSourceUpdated(cnnOLE) = True Then
         End If
         cnnOLE = Nothing
      End If
      '
      SrcIdx = GetSourceIndex(strVarTP)
      ' The query depends on both the numeric type from GetSourceIndex and the requested column
      ' list.
      strSQL = GetSourceSQL(SrcIdx, strCols)
      FileToArray(PathTo.Conf, "DSOURCES.ACCDB", strSQL, Arr2D)
      FillSrcStruct(Arr2D)
      ' Whatever TSRC held before is discarded, leaving a single element, after every successful
      ' load.
      ReDim TSRC(0)
   End Sub
   ''' <summary>
   ''' Skips the query and FillSrcStruct entirely when DSOURCES.ACCDB is absent or strVarTP is
   ''' empty, so src then keeps its previous contents.
   ''' </summary>
   Public Sub ReadSources(strVarTP As String)
      '---------------------------------------------
      'variable information from Resources
      '--------------------------------------------
      Dim SrcIdx As Integer, strSQL As String, cnnOLE As OleDb.OleDbConnection, strID As String
      Dim Arr2D As String(,)
      strID = ""
      cnnOLE = Nothing
      ' Starts as a 1 by 1 matrix, so Arr2D(0, 0) exists even before FileToArray fills it.
      Arr2D = New String(0, 0) {}
      If FilePresent(PathTo.Conf & "DSOURCES.ACCDB") Then
         If strVarTP <> "" Then
            SrcIdx = GetSourceIndex(strVarTP)
            strSQL = GetSourceSQL(SrcIdx, "")
            FileToArray(PathTo.Conf, "DSOURCES.ACCDB", strSQL, Arr2D)
            FillSrcStruct(Arr2D)
         End If
      End If
      ReDim TSRC(0)
   End Sub
   ''' <summary>
   ''' Writes source slot ItemIdx, trying an insert first. strVarTP is not read here.
   ''' </summary>
   Public Sub SaveSourceNew(strVarTP As String, ItemIdx As Integer)
      '--------------------------------------------------------------
      'insert 1 definition
      '--------------------------------------------------------------
      Dim SrcIdx As Integer = ItemIdx
      Dim strSQL As String, strMsg As String, cnnOLE As OleDb.OleDbConnection = Nothing
      If IsAccessTableCreated(PathTo.Conf & "DSOURCES.ACCDB", "SOURCES", cnnOLE, True) Then
         strSQL = GetInsertSourceSQL(SrcIdx)
         If ExecuteDML(cnnOLE, strSQL, False) Then Return
         '
         strSQL = GetUpdateSourceSQL(SrcIdx, "")
         If ExecuteDML(cnnOLE, strSQL, False) Then Return
         strMsg = Msg(719, -1) & " '" & src.ID(SrcIdx) & "':" & vbNewLine & Msg(273, -1)
      Else
         strMsg = Msg(718, -1) & " - SOURCES"
      End If
      ShowError(strMsg, "")
   End Sub
   ''' <summary>
   ''' Saves source slot ItemIdx, trying an update first with strID passed to the update builder,
   ''' and falls back to an insert. Errors are always shown, and the code tells the caller which
   ''' case occurred.
   ''' </summary>
   Public Function SaveSourceOld(strVarTP As String, ItemIdx As Integer, strID As String) As Integer
      '--------------------------------------------------------
      'save 1 source definition (rewrite)
      '  0 = OK 1 = Cannot Update  2 = Table not created 
      '--------------------------------------------------------
      Dim rc As Integer, SrcIdx As Integer = ItemIdx
      Dim strSQL As String, strMsg As String, cnnOLE As OleDb.OleDbConnection = Nothing
      If IsAccessTableCreated(PathTo.Conf & "DSOURCES.ACCDB", "SOURCES", cnnOLE, True) Then
         strSQL = GetUpdateSourceSQL(SrcIdx, strID)
         If ExecuteDML(cnnOLE, strSQL, False) Then Return 0
         '
         strSQL = GetInsertSourceSQL(SrcIdx)
         If ExecuteDML(cnnOLE, strSQL, False) Then Return 0
         strMsg = Msg(719, -1) & " '" & src.ID(SrcIdx) & "':" & vbNewLine & Msg(273, -1)
         rc = 1
      Else
         strMsg = Msg(718, -1) & " - SOURCES" : rc = 2
      End If
      ShowError(strMsg, "")
      Return rc
   End Function
   ''' <summary>
   ''' Changes a target ID from strOldID to strNewID through one update. Unlike the save paths there
   ''' is no fallback statement, so a failed rename returns 1.
   ''' </summary>
   Public Function RenameTarget(strOldID As String, strNewID As String, Optional ViewErr As Boolean = False) As Integer
      '-------------------------------------------------------------------
      'rename Target ID in TARGET
      ' return:   0 = OK 1 = False Update   2 = Table Not created 
      '-------------------------------------------------------------------
      Dim rc As Integer
      Dim strSQL As String, strMsg As String, cnnOLE As OleDb.OleDbConnection = Nothing
      If IsAccessTableCreated(PathTo.Conf & "DSOURCES.ACCDB", "TARGETS", cnnOLE, True) Then
         'rename 
         strSQL = GetRenameTargetSQL(strOldID, strNewID)
         If ExecuteDML(cnnOLE, strSQL, False) Then Return 0
         rc = 1
      Else
         rc = 2
      End If
      ' With ViewErr False the caller gets only the code and no message box, which suits batch or
      ' silent callers.
      If ViewErr = False Then Return rc
      '
      If rc = 1 Then
         strMsg = Msg(979, -1) & " '" & strNewID & "':" & vbNewLine & Msg(273, -1)
      Else
         strMsg = Msg(785, -1) & " - TARGETS"
      End If
      ShowError(strMsg, "")
      Return rc
   End Function
   ''' <summary>
   ''' Deletes one source by ID. Unlike DeleteTarget it always shows an error on failure, because it
   ''' has no ViewErr switch.
   ''' </summary>
   Public Function DeleteSource(strID As String) As Integer
      '----------------------------------------
      ' 0 =  OK   1 = Cannot Delete  2 = Table not created
      '----------------------------------------
      Dim rc As Integer, strSQL As String, strMsg As String, cnnOLE As OleDb.OleDbConnection = Nothing
      If IsAccessTableCreated(PathTo.Conf & "DSOURCES.ACCDB", "SOURCES", cnnOLE, True) Then
         strSQL = GetDeleteSourceSQL(strID)
         If ExecuteDML(cnnOLE, strSQL, False) Then Return 0
         strMsg = Msg(719, -1) & " '" & strID & "':" & vbNewLine & Msg(891, -1)
         rc = 1
      Else
         strMsg = Msg(718, -1) & " - SOURCES" : rc = 2
      End If
      ShowError(strMsg, "")
      Return rc
   End Function
   ''' <summary>
   ''' Deletes one target by ID and shows an error only when ViewErr is True.
   ''' </summary>
   Public Function DeleteTarget(strID As String, Optional ViewErr As Boolean = False) As Integer
      '-------------------------------------------------------
      ' 0 =  OK   1 = Cannot Delete  2 = Table not created
      '-------------------------------------------------------
      Dim rc As Integer, strSQL As String, strMsg As String, cnnOLE As OleDb.OleDbConnection = Nothing
      rc = 0
      If IsAccessTableCreated(PathTo.Conf & "DSOURCES.ACCDB", "TARGETS", cnnOLE, True) Then
         strSQL = GetDeleteTargetSQL(strID)
         If ExecuteDML(cnnOLE, strSQL, False) Then Return 0
         rc = 1
      Else
         rc = 2
      End If
      If ViewErr = False Then Return rc
      If rc = 1 Then
         strMsg = Msg(979, -1) & " '" & strID & "':" & vbNewLine & Msg(891, -1)
      Else
         strMsg = Msg(785, -1) & " - TARGETS"
      End If
      ShowError(strMsg, "")
      Return rc
   End Function
   Public Function GetSourceIndex(strVarTP As String) As Integer
      '------------------------------------------------------------------------
      'variable information from Resources
      '------------------------------------------------------------------------
      GetSourceIndex = 0
      ' Maps a type code to the SourceTP number, for example "PIS" gives 8, equal to
      ' SourceTP.PIServer. A code not in the list, including an empty one, leaves the preset
      ' result 0.
      Select Case strVarTP
         Case "ORA" : Return 1
         Case "SQL" : Return 2
         Case "MDB" : Return 3
         Case "XLS" : Return 4
         Case "DBF" : Return 5
         Case "TXT" : Return 6
         Case "INS" : Return 7
         Case "PIS" : Return 8
         Case "PHD" : Return 9
         Case "OPC" : Return 10
         Case "IP21" : Return 11
         Case "LIMS" : Return 12
         Case "OPH" : Return 13
         Case "MSQL" : Return 14
      End Select
   End Function
   ''' <summary>
   ''' Replaces all src entries with the rows of Arr2D, which needs at least 27 columns, 0 through
   ''' 26, in the order the loop reads them. Row I - 1 goes to slot I, and slot 0 is not written.
   ''' </summary>
   Public Sub FillSrcStruct(Arr2D As String(,))
      '------------------------------------------------------
      ' Fill SRC structures
      '------------------------------------------------------ 
      Dim I As Integer
      src.n = 0 : src.n_Old = 0
      ' An empty first cell means the query gave no rows, so src.n stays 0 and the loop below does
      ' not run. For a matrix with first-dimension upper bound 4, src.n becomes 5.
      If Arr2D(0, 0) <> "" Then src.n = Arr2D.GetUpperBound(0) + 1
      ' Runs after src.n is set and before any slot is written, so the arrays are sized from the
      ' new count.
      UpdateSrcArrays()
      For I = 1 To src.n
         src.ID(I) = Arr2D(I - 1, 0)
         src.Cnn(I) = Arr2D(I - 1, 1)
         src.USR(I) = Arr2D(I - 1, 2)
         src.SRV(I) = Arr2D(I - 1, 3)
         'source
         src.PSW(I) = GetCodedBF("http://www.vendor.example", Arr2D(I - 1, 4), "D")
         src.VTAB(I) = Arr2D(I - 1, 5)
         src.TCOL(I) = Arr2D(I - 1, 6)
         src.DCOL(I) = Arr2D(I - 1, 7)
         src.VCOL(I) = Arr2D(I - 1, 8)
         src.UKCOL(I) = Arr2D(I - 1, 9)
         src.QCOL(I) = Arr2D(I - 1, 10)
         src.QVAL(I) = Arr2D(I - 1, 11)
         src.TTAB(I) = Arr2D(I - 1, 12)
         'storage
         src.TCOLT(I) = Arr2D(I - 1, 13)
         src.UKCOLT(I) = Arr2D(I - 1, 14)
         src.UCOLT(I) = Arr2D(I - 1, 15)
         src.UTAB(I) = Arr2D(I - 1, 16)
         src.UKCOLU(I) = Arr2D(I - 1, 17)
         src.UCOLU(I) = Arr2D(I - 1, 18)
         'type/format
         src.TTP(I) = Arr2D(I - 1, 19)
         src.DTP(I) = Arr2D(I - 1, 20)
         src.VTP(I) = Arr2D(I - 1, 21)
         src.QTP(I) = Arr2D(I - 1, 22)
         ' Prefixing "0" turns an empty cell into "0", giving 0, and "12" into "012", giving 12. A
         ' text such as "-3" becomes "0-3", which Val reads as 0.
         src.src(I) = CInt(Val("0" & Arr2D(I - 1, 23)))
         src.FMT(I) = CInt(Val("0" & Arr2D(I - 1, 24)))
         src.BASIS(I) = CInt(Val("0" & Arr2D(I - 1, 25)))
         src.STAMP(I) = CInt(Val("0" & Arr2D(I - 1, 26)))
         'ancilary (workspace) variables
         src.TStep(I) = 0 'time step sum in seconds 
         src.Ole(I) = Nothing : src.Ora(I) = Nothing
         ' Failure times start one month before the current time rather than at the current time.
         src.OleFailed(I) = Now.AddMonths(-1) : src.OraFailed(I) = Now.AddMonths(-1)
         src.ds(I) = Nothing : src.dsf(I) = Nothing : src.rf(I) = ""
         ' PICnn is forced to False on the next line, so the disconnect can run only on the first
         ' pass of the loop, and its result is overwritten.
         If src.PICnn Then src.PICnn = DisconnectPIServer() <> 0
         src.PICnn = False

      Next I
   End Sub
   '
   Public Sub ReadTargets(strCols As String)
      '-------------------------------------------------------------
      ' read targets
      '-------------------------------------------------------------
      Dim strSQL As String, Arr2D As String(,) = New String(-1, -1) {}, blnOK As Boolean
      ' Same interactive-only ProvideSources check as in ReadSources, before the TARGETS query is
      ' read into TRG.
      If TSK.DLLMode = False AndAlso TSK.AutoMode = False Then
         ProvideSources(Nothing, blnOK)
         If blnOK = False Then ErrBeep()
      End If
      strSQL = GetTargetSQL(strCols)
      FileToArray(PathTo.Conf, "DSOURCES.ACCDB", strSQL, Arr2D)
      FillTrgType(Arr2D)
   End Sub
   ''' <summary>
   ''' Returns the localized name for storage types 1 to 14. Any other number returns Nothing,
   ''' because no Case matches and the result is never assigned.
   ''' </summary>
   Public Function GetStorageType(NumType As Integer) As String
      '----------------------------------------------------------------
      'explicate storage type
      '----------------------------------------------------------------
      Select Case NumType
         Case 1 : GetStorageType = Msg(1309, -1)
         Case 2 : GetStorageType = Msg(1310, -1)
         Case 3 : GetStorageType = Msg(1311, -1)
         Case 4 : GetStorageType = Msg(1374, -1)
         Case 5 : GetStorageType = Msg(1312, -1)
         Case 6 : GetStorageType = Msg(1313, -1)
         Case 7 : GetStorageType = Msg(1375, -1)
         Case 8 : GetStorageType = Msg(1376, -1)
         Case 9 : GetStorageType = Msg(2085, -1)
         Case 10 : GetStorageType = Msg(2243, -1)
         Case 11 : GetStorageType = Msg(2255, -1)
         Case 12 : GetStorageType = Msg(2256, -1)
         Case 13 : GetStorageType = Msg(2310, -1)
         Case 14 : GetStorageType = Msg(2313, -1)
      End Select
   End Function
   ''' <summary>
   ''' Replaces all TRG entries from Arr2D, which needs 28 columns, 0 through 27, again with 1-based
   ''' slots. VTAB takes column 5, or column 4 when column 5 is empty.
   ''' </summary>
   Public Sub FillTrgType(Arr2D As String(,))
      '-----------------------------------------------------------
      ' Fill TRG structures
      '-----------------------------------------------------------
      Dim I As Integer
      TRG.n = 0
      ' Empty first cell means no rows; otherwise the count is the first-dimension upper bound
      ' plus one, as in FillSrcStruct.
      If Arr2D(0, 0) <> "" Then TRG.n = Arr2D.GetUpperBound(0) + 1
      UpdateTrgArrays()
      For I = 1 To TRG.n
         TRG.ID(I) = Arr2D(I - 1, 0)
         ' Val of an empty string is already 0, so these three columns need no "0" prefix.
         TRG.TRG(I) = CInt(Val(Arr2D(I - 1, 1)))
         TRG.FMT(I) = CInt(Val(Arr2D(I - 1, 2)))
         TRG.BASIS(I) = CInt(Val(Arr2D(I - 1, 3)))
         'Fill target arrays
         TRG.VTAB(I) = Arr2D(I - 1, 5) : If TRG.VTAB(I) = "" Then TRG.VTAB(I) = Arr2D(I - 1, 4)
         TRG.VCOL(I) = Arr2D(I - 1, 6)
         TRG.MF(I) = Arr2D(I - 1, 7)
         TRG.C(I) = Arr2D(I - 1, 8)
         TRG.HF(I) = Arr2D(I - 1, 9)
         TRG.M(I) = Arr2D(I - 1, 10)
         TRG.T(I) = Arr2D(I - 1, 11)
         TRG.P(I) = Arr2D(I - 1, 12)
         TRG.X(I) = Arr2D(I - 1, 13)
         TRG.Eps(I) = Arr2D(I - 1, 14)
         TRG.A(I) = Arr2D(I - 1, 15)
         TRG.HTC(I) = Arr2D(I - 1, 16)
         TRG.Q(I) = Arr2D(I - 1, 17)
         TRG.Re(I) = Arr2D(I - 1, 18)
         TRG.QMIN(I) = Arr2D(I - 1, 19)
         TRG.Delim(I) = Arr2D(I - 1, 20)
         ' Both PREF columns go through the "0" prefix, so an empty cell gives 0.
         TRG.PREF(I) = CInt(Val("0" & Arr2D(I - 1, 21)))
         TRG.Msrd(I) = Arr2D(I - 1, 22)
         TRG.CALC(I) = Arr2D(I - 1, 23)
         TRG.AbsErr(I) = Arr2D(I - 1, 24)
         TRG.DELIM2(I) = Arr2D(I - 1, 25)
         TRG.PREF2(I) = CInt(Val("0" & Arr2D(I - 1, 26)))
         TRG.CSV(I) = Arr2D(I - 1, 27)
      Next I
   End Sub
   '
   Public Function SaveTarget(TrgIdx As Integer, strID As String, Optional ViewErr As Boolean = False) As Integer
      '------------------------------------------------------------------------
      ' 0 = OK   1 = Cannot Update    2 = Table not created
      '------------------------------------------------------------------------
      Dim rc As Integer, strMsg As String, strSQL As String, cnnOLE As OleDb.OleDbConnection = Nothing
      ' Update is tried before insert, so an existing target is rewritten in place and a new one
      ' is added only when the update fails.
      If IsAccessTableCreated(PathTo.Conf & "DSOURCES.ACCDB", "TARGETS", cnnOLE, True) Then
         strSQL = GetUpdateTargetSQL(TrgIdx, "")
         If ExecuteDML(cnnOLE, strSQL, False) Then Return 0
         strSQL = GetInsertTargetSQL(TrgIdx)
         If ExecuteDML(cnnOLE, strSQL, False) Then Return 0
         rc = 1
      Else
         rc = 2
      End If
      ' As in RenameTarget, failures stay silent unless ViewErr is True.
      If ViewErr = False Then Return rc
      If rc = 1 Then
         strMsg = Msg(979, -1) & " '" & TRG.ID(TrgIdx) & "':" & vbNewLine & Msg(273, -1)
      Else
         strMsg = Msg(785, -1) & " - TARGETS"
      End If
      ShowError(strMsg, "")
      Return rc
   End Function
   ''' <summary>
   ''' Copies a DataSet into Pole with the two dimensions of ReadAllCols' matrix swapped. PocetVet
   ''' gets the size of that matrix's first dimension. It returns True on success and False, with
   ''' PocetVet 0 and Pole Nothing, on a Nothing input or any runtime error.
   ''' </summary>
   Public Function LoadRst(objRst As System.Data.DataSet, ByRef PocetVet As Integer, ByRef Pole As String(,)) As Boolean
      '-----------------------------------------------------------------------------------
      ' Read to field array from Resultset
      '-----------------------------------------------------------------------------------
      On Error GoTo ChybaRst
      Dim I As Integer, J As Integer, Arr2D As String(,), NC As Integer, NR As Integer
      ' Outputs are cleared first, so a Nothing DataSet returns False with both cleared.
      PocetVet = 0 : Pole = Nothing
      If objRst Is Nothing Then Return False
      '
      Arr2D = New String(-1, -1) {}
      ReadAllCols(objRst, Arr2D)
      NC = Arr2D.GetUpperBound(0)
      NR = Arr2D.GetUpperBound(1)
      ' Example: an Arr2D with bounds (2, 4) gives Pole with bounds (4, 2) and PocetVet 3.
      ReDim Pole(NR, NC)
      For I = 0 To NC
         For J = 0 To NR
            Pole(J, I) = Arr2D(I, J)
         Next J
      Next I
      PocetVet = NC + 1
      Return True
ChybaRst:
      ' The message is shown only for a real error number. The outputs are cleared again because
      ' the loop may have partly filled Pole.
      If Err.Number > 0 Then ShowErrorVBW("LoadRst", "")
      PocetVet = 0 : Pole = Nothing
      ' LoadRst was never assigned on this path, so it returns False.
      Return LoadRst
   End Function
   ''' <summary>
   ''' Exports the USERS table of RUSERS.MDB in the user folder to pathXML. Every row gets a
   ''' constant LNG of 0.
   ''' </summary>
   Public Sub ConvertUsersMDBtoXML(pathXML As String, ByRef blnXML As Boolean)
      '-------------------------------------------------------------------------
      ' convert RESOURCE-file to XML
      '-------------------------------------------------------------------------
      Dim cnnStr As String, pathMDB As String, strSQL As String, errMsg As String, ds As DataSet
      Dim Cnn As OleDb.OleDbConnection, adp As OleDb.OleDbDataAdapter
      '
      blnXML = False
      '
      pathMDB = IO.Path.Combine(PathTo.User, "RUSERS.MDB")
      ' The Jet OLE DB connection string is built here directly instead of through
      ' GetConnectString, as the other readers do.
      cnnStr = String.Format("Provider={0};Data Source={1}", "Microsoft.Jet.OLEDB.4.0", pathMDB)
      Cnn = New OleDb.OleDbConnection(cnnStr)
      ' "0 as LNG" adds a column that is 0 for every exported user.
      strSQL = "SELECT ID,DSC,0 as LNG,RNK,PSW FROM USERS "
      errMsg = ""
      Try
         Cnn.Open()
         Dim Cmd As OleDb.OleDbCommand = New OleDb.OleDbCommand(strSQL, Cnn)
         adp = New OleDb.OleDbDataAdapter
         adp.SelectCommand = Cmd
         ds = New DataSet
         adp.Fill(ds)
         ds.DataSetName = "Users"
         ds.Tables(0).TableName = "User"
         SaveDebug("ConvertUsersMDBtoXML: MDB " & pathMDB)
         SaveDebug("ConvertUsersMDBtoXML: rows " & ds.Tables(0).Rows.Count)
         ds.WriteXml(pathXML)
         adp.Dispose()
      Catch ex As Exception
         errMsg = ex.Message
         SaveDebug("ConvertUsersMDBtoXML: err " & errMsg)
         ErrBeep()
      Finally
         Cnn.Close()
         ' blnXML reflects whether pathXML exists after the attempt, so a file already there from
         ' an earlier run also gives True.
         blnXML = FilePresent(pathXML)
      End Try
   End Sub
   ''' <summary>Error handler of the admin screens: restores the cursor and reports where the error came from.</summary>
   Public Sub ErrHandling_CatchBlock(strWhere As String)
      ' The cursor is restored before the message box appears. Err.Description is read from the
      ' current VB error state, so this must run before that error is cleared.
      CursorDefault2Current()
      ShowErrorVBW(strWhere, Err.Description)
   End Sub
End Module

''' <summary>Source types, as GetSourceIndex numbers them (src.src).</summary>
Public Enum SourceTP
   Oracle = 1
   SQLServer = 2
   Access = 3
   Excel = 4
   DBF = 5
   Text = 6
   INServer = 7
   PIServer = 8
   PHDServer = 9
   OPCServer = 10
   IP21Server = 11
   LIMSServer = 12
   OPHServer = 13
   MySQLServer = 14
End Enum

''' <summary>Where a source stamps a value in its interval (src.STAMP): end, middle, start.</summary>
Public Enum DatumKind
   Right = 0
   Middle = 1
   Left = 2
End Enum

Public Enum MessBarType
   Regular = 4
End Enum

''' <summary>Header lines of the sheets SaveExcelSheets writes for each kind of data.</summary>
Public Enum DATA_TP
   IMPORT = 7
End Enum

Public Enum ComputationMode
   QualityMode = 9
End Enum

''' <summary>
''' Integer copies of the SourceTP values, so code can compare src.src with a plain constant; each
''' value equals the GetSourceIndex number of the matching type code.
''' </summary>
Public Module M26_SourceKinds
   Public Const SRC_ORA As Integer = SourceTP.Oracle
   Public Const SRC_SQLS As Integer = SourceTP.SQLServer
   Public Const SRC_ACC As Integer = SourceTP.Access
   Public Const SRC_XLS As Integer = SourceTP.Excel
   Public Const SRC_DBF As Integer = SourceTP.DBF
   Public Const SRC_TXT As Integer = SourceTP.Text
   Public Const SRC_INF As Integer = SourceTP.INServer
   Public Const SRC_PI_ As Integer = SourceTP.PIServer
   Public Const SRC_PHD As Integer = SourceTP.PHDServer
   Public Const SRC_OPC As Integer = SourceTP.OPCServer
   Public Const SRC_IP2 As Integer = SourceTP.IP21Server
   Public Const SRC_LIMS As Integer = SourceTP.LIMSServer
   Public Const SRC_OPH As Integer = SourceTP.OPHServer
   Public Const SRC_MYS As Integer = SourceTP.MySQLServer
   ''' <summary>src.FMT of a narrow source (one row per tag and time); 1 is wide.</summary>
   Public Const SF_NARROW As Integer = 0
End Module

End Namespace
