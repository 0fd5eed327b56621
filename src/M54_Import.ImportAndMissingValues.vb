' Imports measured values from external sources into the shared BDT data and builds text rows
' describing missing or imported values. IsImportOK drives the import: it snapshots BDT, runs the
' source tests, gets the end time, checks source availability, runs RunImport and RunImport2, then
' hands the tag parameters on through PassTagParams. Every failure or stop restores BDT from that
' snapshot. GetMissValues builds one nine-field row per variable. AppendMeasInputValue stores
' these rows as columns, and AppendMissValue stores them as rows; PruneVariables reads the row
' layout back into tag arrays. GetOpeningValue runs a one-variable import with a fallback to the
' stored input value.
Namespace Torlafen.Net
Partial Module M54_Import
  
  ''' <summary>
  ''' Each column of Arr2D (shaped (8, n)) is one variable's nine GetMissValues fields. Only
  ''' variables whose value type equals ValTP.M are appended. The variable index sits in the second
  ''' dimension because ReDim Preserve can resize only the last dimension.
  ''' </summary>
  Public Sub AppendMeasInputValue(VarTP As String, i As Integer, j As Integer, ByRef Arr2D As String(,))
    Dim k, cLast As Integer
    Dim vArr As Object()
    
    ' If IsArrayOK rejects Arr2D, it restarts as a single empty column, so the UBound calls below
    ' have something to measure.
    If Not IsArrayOK(Arr2D) Then ReDim Arr2D(8, 0)
    Dim StrTP As String = GetValType(VarTP, i, j)
    If StrTP <> ValTP.M Then Return
    
    cLast = UBound(Arr2D, 2)
    ' An empty first cell means only the placeholder column exists, so that column is reused
    ' instead of a new one being added.
    If Arr2D(0, 0) = "" Then
      ReDim Arr2D(8, 0)
    Else
      ReDim Preserve Arr2D(UBound(Arr2D, 1), cLast + 1)
    End If
    
    cLast = UBound(Arr2D, 2)
    ' Copies all entries of the returned row (indices 0 to 8) into the newest column.
    vArr = GetMissValues(VarTP, i, j)
    For k = 0 To UBound(vArr, 1)
      Arr2D(k, cLast) = CStr(vArr(k))
    Next k

  End Sub
  
  ''' <summary>
  ''' Field layout: 0 ID, 1 symbol, 2 import reference, 3 type, 4 input value padded by
  ''' GetAdjustedStr to width 14, 5 error text, 6 the type code VTP, 7 i and 8 j as text. For a VTP
  ''' matching no Case, fields 0 to 5 stay Nothing.
  ''' </summary>
  Public Function GetMissValues(VTP As String, i As Integer, j As Integer) As String()
    Dim Arr(8) As String
    
    Select Case VTP
      ' The stream codes read the stream tables at i; only the "C" case uses j.
      Case "S", "MF", "HF", "M"
        Arr(0) = BDT.Strm.ID(i)
        Arr(1) = M62_Solver.GetStrmSymbol(i)
        Arr(2) = BDT.Strm.ImpRef(i)
        Arr(3) = BDT.Strm.Tp(i)
        Arr(4) = GetAdjustedStr(BDT.Strm.InV(i).ToString, 14)
        Arr(5) = GetErrStr(BDT.Strm.Tp(i), BDT.Strm.MErr(i))
     
      Case "C"
        ' For "C", i indexes BDT.MS, which gives the stream position, and j is the component, so
        ' the ID reads as component<stream>. PruneVariables later takes the stream ID back out
        ' from between "<" and ">".
        Arr(0) = BDT.C.ID(j) & "<" & BDT.Strm.ID(BDT.MS(i)) & ">"
        Arr(1) = VarTP.C & "<" & VarTP.s & ">"
        Arr(2) = BDT.C.ImpRef(BDT.MS(i), j)
        Arr(3) = BDT.C.Tp(BDT.MS(i), j)
        Arr(4) = GetAdjustedStr(BDT.C.InV(BDT.MS(i), j).ToString, 14)
        Arr(5) = GetErrStr(BDT.C.Tp(BDT.MS(i), j), BDT.C.MErr(BDT.MS(i), j))

      Case "T"
        Arr(0) = BDT.T.ID(i)
        Arr(1) = VarTP.T
        Arr(2) = BDT.T.ImpRef(i)
        Arr(3) = BDT.T.Tp(i)
        Arr(4) = GetAdjustedStr(BDT.T.InV(i).ToString, 14)
        Arr(5) = GetErrStr(BDT.T.Tp(i), BDT.T.MErr(i))

      Case "P"
        Arr(0) = BDT.P.ID(i)
        Arr(1) = VarTP.P
        Arr(2) = BDT.P.ImpRef(i)
        Arr(3) = BDT.P.Tp(i)
        Arr(4) = GetAdjustedStr(BDT.P.InV(i).ToString, 14)
        Arr(5) = GetErrStr(BDT.P.Tp(i), BDT.P.MErr(i))

      Case "X"
        Arr(0) = BDT.X.ID(i)
        Arr(1) = VarTP.X
        Arr(2) = BDT.X.ImpRef(i)
        Arr(3) = BDT.X.Tp(i)
        Arr(4) = GetAdjustedStr(BDT.X.InV(i).ToString, 14)
        Arr(5) = GetErrStr(BDT.X.Tp(i), BDT.X.MErr(i))

      Case "EPS"
        Arr(0) = BDT.Eps.ID(i)
        Arr(1) = VarTP.Eps
        Arr(2) = BDT.Eps.ImpRef(i)
        Arr(3) = BDT.Eps.Tp(i)
        Arr(4) = GetAdjustedStr(BDT.Eps.InV(i).ToString, 14)
        Arr(5) = GetErrStr(BDT.Eps.Tp(i), BDT.Eps.MErr(i))

      Case "V"
        Arr(0) = BDT.A.ID(i)
        Arr(1) = VarTP.V
        Arr(2) = BDT.A.ImpRef(i)
        Arr(3) = BDT.A.Tp(i)
        Arr(4) = GetAdjustedStr(BDT.A.InV(i).ToString, 14)
        Arr(5) = GetErrStr(BDT.A.Tp(i), BDT.A.MErr(i))

    End Select
    ' Compares trimmed string forms, so the padding from GetAdjustedStr does not matter; an input
    ' value equal to 8.0E+29 is shown as an empty field.
    If Trim(Arr(4)) = Trim((8.0E+29).ToString) Then Arr(4) = ""
    Arr(6) = VTP
    ' Stored as trimmed text; PruneVariables reads columns 7 and 8 back with Val.
    Arr(7) = Trim(i.ToString)
    Arr(8) = Trim(j.ToString)
    Return Arr
  End Function
  
  ''' <summary>
  ''' Shows the DefineDate dialog for the import end time. On confirmation, EndTime becomes the
  ''' converted balance time and the function returns True. On cancel, EndTime gets back its entry
  ''' value and the function returns False by default. PAR.TabIdx is 0 during the dialog and
  ''' restored afterwards, and TM is reset from a clone of TM_Init in both outcomes.
  ''' </summary>
  Public Function IsEndTimeSet(ByRef EndTime As String) As Boolean
    Dim TabSave As Integer
    Dim SaveTime As String
    Dim ImpTime, Mess As String
    
    TabSave = PAR.TabIdx
    SaveTime = EndTime
    PAR.TabIdx = 0
    ' The default drops minutes: at 14:37 it is today at 14:00.
    If EndTime = "" Then EndTime = GetAppDateTime(Today.AddHours(Date.Now.Hour), False)
    ImpTime = GetBalTime1(EndTime)
    
    Mess = Msg(803, -1) & "  ( " & UCase(Msg(511, -1)) & " )"
    If DefineDate(Mess, BDT.BalStep = 1440, True, ImpTime) Then
      ' When BalStep is 1440, the dialog yields only a date, so the hour from BDT.DayHour1 is
      ' appended as two digits, e.g. "6" becomes " 06:00".
      If BDT.BalStep = 1440 Then ImpTime = ImpTime & " " & Format(Val(BDT.DayHour1), "00") & ":00"
      EndTime = GetBalTime2(ImpTime)
      IsEndTimeSet = True
    Else
      EndTime = SaveTime
    End If
    GUIRefreshForLib()
    PAR.TabIdx = TabSave
    TM = CType(CloneObj(TM_Init), TypeTime)
  
  End Function
  
  ''' <summary>
  ''' TmpBDT is cloned before any change. Each early return copies it back, so a failed, cancelled
  ''' or stopped run leaves BDT as it was on entry. blnStop and G_Stop are rechecked after each
  ''' APP_DoEvents call between stages. After a stop the result stays False. Otherwise the result is
  ''' Not blnError. In AutoMode an error is cleared, so the function returns True without calling
  ''' ViewImports.
  ''' </summary>
  Public Function IsImportOK(Frm As Form, FromIdx As Integer, intMakeup As Integer, blnStop As Boolean, ByRef Mess As String, Optional MissingOnly As Boolean = False, Optional ByRef NoImport As Boolean = False) As Boolean
    Dim intTagCount As Integer
    Dim j As Integer
    Dim strS As String
    Dim blnError, blnSrcErr, blnAnyChange, blnRestored As Boolean
    Dim RatePos(-1), ConcPos(-1) As Integer
    Dim SrcID(-1), TagName(-1), VarTP(-1), TP(-1) As String
    Dim MeasValue(-1), RValue(-1), EValue(-1) As Double
    Dim MUnit(-1), MinVal(-1), LastVal(-1), MasterTag(-1), UsedSrcID(-1) As String
    Dim TmpBDT, TmpBDT0 As TypeBDT
    
    NoImport = False
    TmpBDT = CType(CloneObj(BDT), TypeBDT)
    
    If RF.LOG <> RF.Err Then
      AppendToFile(RF.LOG, GetAppDateTime(Now, True) & ": " & Msg(460, -1) & " ...")
    End If
    
    APP_DoEvents()
    If Not (blnStop OrElse G_Stop) Then
      blnAnyChange = False
      blnError = False
      blnSrcErr = False
      
      BDT.BalTime2 = BDT.BalTime2
      
      ReDim SrcID(0)
      If Not IsImportTestOK(FromIdx, intMakeup, Mess) Then
        BDT = CType(CloneObj(TmpBDT), TypeBDT)
        Return False
      Else
        ' Fills the parallel arrays, one entry per tag, and returns the tag count.
        intTagCount = RetrieveITagParams(SrcID, TagName, RatePos, ConcPos, VarTP, TP, MeasValue,
                                         RValue, EValue, MUnit, True, MinVal, LastVal, MasterTag)
        ' With NoImport set, the second source test is skipped, and UsedSrcID stays empty.
        If intTagCount = 5 Then
          NoImport = True
        Else
          If Not IsImportTest2OK(FromIdx, intTagCount, SrcID, UsedSrcID, Mess) Then
            BDT = CType(CloneObj(TmpBDT), TypeBDT)
            Return False
          End If
        End If
      End If
      
      APP_DoEvents()
      If Not (blnStop OrElse G_Stop) Then
        Mess = ""
        ' An automatic task with a preset end time skips the dialog; otherwise cancelling the
        ' dialog aborts the import.
        If TSK.AutoMode And TSK.AutoTime2 <> "" Then
          BDT.BalTime2 = TSK.AutoTime2
        Else
          If Not IsEndTimeSet(BDT.BalTime2) Then
            BDT = CType(CloneObj(TmpBDT), TypeBDT)
            Return False
          End If
        End If
        
        BDT.BalTime1 = GetBalTime1(BDT.BalTime2)
        APP_DoEvents()
        CursorWait2Current()
        strS = Msg(460, -1) & ": " & Msg(1879, -1) & " ..."
        If Frm IsNot Nothing Then GUI_MessBar(strS, 4)
        ' With FromIdx 0, the sources in UsedSrcID are checked at BalTime2: all of them must be
        ' available through AreSourcesAvailable unless G_NoCalc is set, in which case
        ' IsAnySourceAvailable is used. Any other FromIdx only needs IsHistOpen.
        If FromIdx = 0 Then
          If Not G_NoCalc Then
            blnSrcErr = Not AreSourcesAvailable(UsedSrcID, BDT.BalTime2)
          Else
            blnSrcErr = Not IsAnySourceAvailable(UsedSrcID, BDT.BalTime2)
          End If
        Else
          blnSrcErr = Not IsHistOpen()
        End If
        CursorDefault2Current()
        If blnSrcErr Then
          AppendToFile(RF.LOG, Msg(235, -1) & " -> " & Msg(1507, -1))
          BDT = CType(CloneObj(TmpBDT), TypeBDT)
          Return False
        End If
        APP_DoEvents()
        
        strS = Msg(311, -1) & " " & GetBalInterval2(BDT.BalTime2) & " ... "
        If Frm IsNot Nothing Then GUI_MessBar(strS, 4)
        CursorWait2Current()
        Dim ImportTime As String = BDT.BalTime2
        ' MissingOnly narrows the tag arrays to the variables in Grid2D that have a source and
        ' tag, and imports at BalTime1 instead of BalTime2.
        If MissingOnly Then
          PruneVariables(Grid2D, SrcID, TagName, RatePos, ConcPos, VarTP, TP,
                         MeasValue, EValue, MUnit, MinVal, LastVal)
          ImportTime = BDT.BalTime1
        End If
        
        RunImport(FromIdx, ImportTime, SrcID, TagName, RatePos, ConcPos, VarTP, TP,
                  MeasValue, EValue, MUnit, MinVal, LastVal, blnStop, blnAnyChange, blnSrcErr, blnError, Frm)
        RunImport2(FromIdx, SrcID, TagName, RatePos, ConcPos, VarTP, TP, MinVal, MasterTag,
                   MeasValue)
        
        RestoreNonmeasured(True, blnRestored, Nothing)
        CursorDefault2Current()
        APP_DoEvents()
        If Not (blnStop OrElse G_Stop) Then
          If blnSrcErr Then
            AppendToFile(RF.LOG, "", Msg(1507, -1))
            BDT = CType(CloneObj(TmpBDT), TypeBDT)
            Return False
          End If
          ' The result grids are emptied before PassTagParams refills them; a non-zero return
          ' counts as failure.
          ReDim Grid2D(0, 8), G_Miss2D(0, 8), G_Zero2D(0, 8), G_Import2D(0, 4)
          j = PassTagParams(SrcID, TagName, MeasValue, False)
          If j <> 0 Then
            AppendToFile(RF.LOG, "", Msg(1507, -1))
            BDT = CType(CloneObj(TmpBDT), TypeBDT)
            Return False
          End If
          
          If intMakeup > 0 Then
            ' Every value takes back its original; PassTagParams below puts the imported ones over them again.
            If Not ORI_Unpack() Then
              Mess = Msg(420, -1) & " -> " & Msg(1507, -1)
              AppendToFile(RF.LOG, Mess)
              BDT = CType(CloneObj(TmpBDT), TypeBDT)
              Return False
            End If
            ' This time G_Import2D gets one row per tag before the second pass.
            ReDim Grid2D(0, 8), G_Miss2D(0, 8), G_Zero2D(0, 8), G_Import2D(TagName.GetUpperBound(0), 4)
            j = PassTagParams(SrcID, TagName, MeasValue, False)
            
            If j <> 0 Then
              AppendToFile(RF.LOG, "", Msg(1507, -1))
              BDT = CType(CloneObj(TmpBDT), TypeBDT)
              Return False
            End If
            
            ' blnAnyChange is recomputed here against the entry snapshot, but only in the makeup
            ' branch.
            TmpBDT0 = TmpBDT
            blnAnyChange = IsBDTChanged(TmpBDT0, "", Nothing)
          End If
          If blnAnyChange Then TSK.TaskChanged = blnAnyChange
        End If
      End If
    End If
    
    CursorDefault2Current()
    If blnStop OrElse G_Stop Then
      Mess = Msg(573, -1)
      AppendToFile(RF.LOG, Mess)
      BDT = CType(CloneObj(TmpBDT), TypeBDT)
    Else
      IsImportOK = Not blnError
      If IsImportOK Then
        ViewImports()
      Else
        If TSK.AutoMode Then blnError = False
        If Not blnError And Not G_NoCalc Then NoteWayOfMakeup(intMakeup)
        IsImportOK = Not blnError
      End If
    End If
  End Function
  
  ''' <summary>
  ''' Does nothing in AutoMode or when G_Import2D has no first entry. If neither G_Miss2D nor
  ''' G_Zero2D holds entries, the user must confirm first. Otherwise the transposed G_Import2D goes
  ''' to one sheet through SaveExcelSheets. Afterwards G_Import2D shrinks to one empty row, so a
  ''' repeated call returns early.
  ''' </summary>
  Public Sub ViewImports()
  
    If TSK.AutoMode Then Return
    
    If G_Import2D Is Nothing OrElse G_Import2D(0, 0) = "" Then Return
    
    If G_Miss2D(0, 0) = "" AndAlso G_Zero2D(0, 0) = "" Then
      If Not AnswerIsYes(Msg(963, -1), PrunedText(Msg(1090, -1), "&") & " ?", 1) Then Return
    End If
    
    Dim ImpTime As String = GetBalInterval2(BDT.BalTime2)
    Dim strS As String = Msg(1666, -1) & " " & ImpTime
    Dim SheetName As String = Msg(1666, -1)
    Dim colCnt As Integer = 5
    ' Entries 1 to 5 are filled from message texts; entry 0 and all of ColFormat stay Nothing.
    Dim ColAlignm(colCnt), ColFormat(colCnt) As String
    
    ColAlignm(1) = Msg(953, -1)
    ColAlignm(2) = Msg(1001, -1)
    ColAlignm(3) = Msg(724, -1)
    ColAlignm(4) = Msg(721, -1)
    ColAlignm(5) = Msg(276, -1)

    
    If G_Import2D.Length = 0 OrElse G_Import2D(0, 0) = "" Then
      Dim ErrMess As String = Msg(235, -1) & " !"
      ShowInfo(ErrMess, strS & ":")
    Else
      G_Exc.Arr = GetTranspArray(G_Import2D)
      PrepareExcelPath("PRINT")
      SaveExcelSheets(Nothing, New String() {strS}, New String() {SheetName}, New String()() {ColAlignm},
                      New String()() {ColFormat}, New String()(,) {G_Exc.Arr}, 7)
      ReDim G_Import2D(0, UBound(G_Import2D, 2))
    End If
    
  End Sub
  
  ''' <summary>
  ''' Reads rows of Arr2D in the GetMissValues layout. For each row, AnalImpRef resolves the source,
  ''' tag, unit, minimum and last value. Rows with both a source and a tag are packed from index 0,
  ''' and the arrays are then trimmed to that count. Example: of four rows, only rows 1 and 3
  ''' qualify, so every array ends with two entries. If no row qualifies or Arr2D(0,0) is empty, the
  ''' arrays keep the full row count.
  ''' </summary>
  Public Sub PruneVariables(Arr2D As String(,), ByRef SrcID As String(), ByRef TagNm As String(), ByRef RatePos As Int32(),
                            ByRef ConcPos As Int32(), ByRef VarTP As String(), ByRef Tp As String(),
                            ByRef MValue As Double(), ByRef EValue As Double(), ByRef MUnit As String(), ByRef MinVal As String(), ByRef LastVal As String())
    Dim i As Integer
    Dim SrcIdx As Integer = -1
    Dim ImpRef, ImpSrc, ImpVar, ImpUnit, ImpMinVal, ImpLastVal, VarDesc As String
    Dim LastPos As Integer = Arr2D.GetUpperBound(0)
    
    ImpSrc = ""
    ImpVar = ""
    ImpUnit = ""
    ImpMinVal = ""
    ImpLastVal = ""
    VarDesc = ""
    ImpRef = ""
    
    ' ReDim without Preserve clears every array, so MValue and EValue come back as zeros.
    ReDim SrcID(LastPos), TagNm(LastPos), RatePos(LastPos), ConcPos(LastPos), VarTP(LastPos),
          Tp(LastPos), MValue(LastPos), EValue(LastPos), MUnit(LastPos), MinVal(LastPos),
          LastVal(LastPos)
    SrcID(0) = ""
    TagNm(0) = ""
    LastVal(0) = ""
    If String.IsNullOrEmpty(Arr2D(0, 0)) Then Return
    
    Dim ri, ci As Integer
    Dim VarName As String
    Dim StrmID As String
    
    For i = 0 To LastPos
      ImpRef = Arr2D(i, 0)
      VarDesc = Arr2D(i, 6)
      ri = CInt(Val(Arr2D(i, 7)))
      ci = CInt(Val(Arr2D(i, 8)))
      VarName = ""
      ' For components, ri starts as a BDT.MS index. When the stream's name contains "&PZ", the
      ' stream is looked up by the ID between the brackets instead. Either way, ri is then mapped
      ' through BDT.MS.
      If VarDesc = "C" Then
        StrmID = GetSubstring(ImpRef, "<", ">", 0, 0)
        VarName = GetVarName("S", ri, ci)
        If InStr(VarName, "&PZ") > 0 Then
          ri = GetVarPos("S", StrmID, "")
        End If
        ri = BDT.MS(ri)
      Else
        VarName = GetVarName(VarDesc, ri, ci)
        If InStr(VarName, "&PZ") > 0 Then
          ri = GetVarPos(VarDesc, ImpRef, "")
        End If
      End If
      
      AnalImpRef(VarDesc, ri, ci, ImpSrc, ImpVar, ImpUnit, ImpMinVal, ImpLastVal, "")
      If Not String.IsNullOrEmpty(ImpSrc) AndAlso
         Not String.IsNullOrEmpty(ImpVar) Then
        SrcIdx += 1
        
        VarTP(SrcIdx) = VarDesc
        ' RatePos and ConcPos keep the raw indices from columns 7 and 8; the adjusted ri only
        ' feeds AnalImpRef.
        RatePos(SrcIdx) = CInt(Val(Arr2D(i, 7)))
        ConcPos(SrcIdx) = CInt(Val(Arr2D(i, 8)))
        
        SrcID(SrcIdx) = ImpSrc
        TagNm(SrcIdx) = ImpVar
        MUnit(SrcIdx) = ImpUnit
        Tp(SrcIdx) = ""
        Tp(SrcIdx) = GetValType(VarDesc, RatePos(SrcIdx), ConcPos(SrcIdx))
        MinVal(SrcIdx) = ImpMinVal
        LastVal(SrcIdx) = ImpLastVal
      End If
    Next i
      
    If SrcIdx < 0 Then Return
      
    ReDim Preserve SrcID(SrcIdx), TagNm(SrcIdx), RatePos(SrcIdx), ConcPos(SrcIdx), VarTP(SrcIdx),
      Tp(SrcIdx), MValue(SrcIdx), EValue(SrcIdx), MUnit(SrcIdx), MinVal(SrcIdx), LastVal(SrcIdx)

  End Sub

  ''' <summary>
  ''' Runs RunImport1 for one variable at ImpTime, using single-entry arrays with empty source and
  ''' tag names. On TagError it returns GetVarInpValue's current input value, SubstVal stays True,
  ''' MErr is untouched and StockDesc shows the unit. On success it returns the imported value, sets
  ''' MType and MErr, clears SubstVal and puts ImpTime0(0) in StockDesc. For "M", SFlowBas starts
  ''' from BDT.FlowBas; after a successful import it comes from GetBalanceBasis.
  ''' </summary>
  Public Function GetOpeningValue(QTP As String, StrmPos As Int32, CompPos As Int32, ImpTime As String,
                                  ByRef StockDesc As String, ByRef MType As String, ByRef MErr As Double,
                                  ByRef SubstVal As Boolean, Optional ByRef SFlowBas As Int32 = 0) As Double

    Dim TmpStrmPos, TmpCompPos As Int32
    Dim Changed, TagError, SrcError As Boolean
    Dim ImpMinVal As String = ""
    Dim ImpUnits As String = ""
    Dim ImpValue As Double
    Dim ImpSrcID, ImpTagNm As String()
    Dim ImpPos, ImpSubPos As Int32()
    Dim ImpVarTP, ImpValTp As String()
    Dim ImpMValue, ImpMError As Double()
    Dim ImpTime0, MinValList, ImpUnitList As String()

    TagError = False

    StockDesc = ""
    MType = MType
    SubstVal = False
    ImpValue = 8.0E+29

    If QTP = "M" Then SFlowBas = BDT.FlowBas(StrmPos)
    TmpStrmPos = StrmPos
    TmpCompPos = CompPos
    SubstVal = True

    ReDim ImpSrcID(0), ImpTagNm(0), ImpPos(0), ImpSubPos(0), ImpVarTP(0), ImpValTp(0),
          ImpMValue(0), ImpMError(0), ImpTime0(0), MinValList(0), ImpUnitList(0)

    ImpSrcID(0) = ""
    ImpTagNm(0) = ""
    ImpVarTP(0) = ""
    ImpValTp(0) = ""
    ImpTime0(0) = ImpTime
    ImpPos(0) = TmpStrmPos
    ImpSubPos(0) = TmpCompPos
    ImpVarTP(0) = QTP
    ImpValTp(0) = GetValType(QTP, TmpStrmPos, TmpCompPos)

    AnalImpRef(ImpVarTP(0), ImpPos(0), ImpSubPos(0), "", "", "", ImpMinVal, ImpUnits, "")
    ' ImpMinVal is cleared, so MinValList(0) is always passed as "".
    ImpMinVal = ""
    MinValList(0) = ImpMinVal
    ImpUnitList(0) = ImpUnits

    APP_DoEvents()

    RunImport1(2, ImpTime, ImpSrcID(0), ImpTagNm(0), ImpPos(0), ImpSubPos(0),
               ImpVarTP(0), ImpValTp(0), ImpMValue(0), ImpMError(0), ImpUnits, MinValList(0), ImpUnitList(0), False,
               Changed, SrcError, TagError, "", 0.0)
    APP_DoEvents()

    If TagError Then
      ImpValue = GetVarInpValue(ImpVarTP(0), TmpStrmPos, TmpCompPos)
      StockDesc = Msg(1803, -1) & "  [" & GetVarUnit(ImpVarTP(0), TmpStrmPos) & "]"
    Else
      MType = ImpValTp(0)
      ImpValue = ImpMValue(0)
      MErr = ImpMError(0)
      StockDesc = Msg(1799, -1) & "  [" & ImpTime0(0) & "]"
      SubstVal = False
      If QTP = "M" Then SFlowBas = GetBalanceBasis(ImpTime0(0))
    End If
    Return ImpValue
  End Function
  
  ''' <summary>
  ''' The row counterpart of AppendMeasInputValue, with no value-type filter. Arr2D must already
  ''' exist with columns 0 to 8. An empty first cell means row 0 is overwritten; otherwise
  ''' RedimPreserveStr2 adds a row. Example: a blank (0, 8) array gets its row 0, and the next call
  ''' grows it to (1, 8) and fills row 1.
  ''' </summary>
  Public Sub AppendMissValue(VarTP As String, i As Integer, j As Integer, ByRef Arr2D As String(,))
    Dim k, r As Integer
    Dim vArr As String()
    
    r = UBound(Arr2D, 1)
    If Arr2D(0, 0) <> "" Then RedimPreserveStr2(Arr2D, r + 1, UBound(Arr2D, 2))
    r = UBound(Arr2D, 1)
    vArr = GetMissValues(VarTP, i, j)
    For k = 0 To UBound(vArr, 1)
      Arr2D(r, k) = vArr(k)
    Next k

  End Sub
  
End Module
End Namespace
