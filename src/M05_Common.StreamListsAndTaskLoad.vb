' Builds sorted ID/description lists of streams filtered by kind, rebuilds per-node incidence
' tables from stream end nodes, finds a reaction's slot within a reaction node, and loads a task
' from its main file. Every list builder follows one pattern: size a two-column array to the
' stream count, walk the streams in the ID order from SortVector, fill the matching rows, then
' trim to the filled rows or leave one empty row. Task_Load snapshots the global state objects and
' checks the file version against the running program. It then reads configuration and history
' settings and loads through BDT_LoadAndUpdate, restoring the snapshots on failure. File names
' come from WRK.Path and WRK.JustName, so these must be set before Task_Load runs.
Namespace Torlafen.Net
Partial Module M05_Common

  Sub UpdateVariants()

    ' DelRec is read from index 1, so an upper bound of 0 means there is nothing to delete and the
    ' variant store is left untouched.
    If UBound(BDT.DelRec) = 0 Then Exit Sub
    If Not IsVariOpen() Then Exit Sub

    Dim i As Integer
    Dim j As Integer
    Dim k As Integer
    Dim strTp As String

    For i = 1 To UBound(BDT.DelRec)
      strTp = BDT.DelRec(i).Tp
      j = BDT.DelRec(i).ID
      k = BDT.DelRec(i).ID2
      ' Each record is deleted by its type and first ID; the store is closed only after the whole
      ' list is processed.
      DeleteVariantVariable(strTp, j)
    Next i

    CloseVariants()

    VDB.Present = True

  End Sub
  'array "ID_Desc" with all streams
  Sub Strms_AllArray(ByRef Array2D(,) As String)
    ' Rows 0 to Strm.n give one more row than any filter can fill, so the row index cannot pass
    ' the bound during the loop.
    ReDim Array2D(BDT.Strm.n, 1)
    Dim i As Integer
    Dim Pos As Integer
    Dim PosC As Integer
    Dim Order() As Integer = {}
    ' SortVector fills Order so that Order(i), for i from 1 to n, is the array position of the
    ' i-th stream in ID order.
    SortVector(1, BDT.Strm.ID, Order)
    ' PosC holds the last filled row, so starting at -1 puts the first match in row 0.
    PosC = -1
    For i = 1 To BDT.Strm.n
      PosC = PosC + 1
      Pos = Order(i)
      Array2D(PosC, 0) = BDT.Strm.ID(Pos)
      Array2D(PosC, 1) = BDT.Strm.Desc(Pos)
    Next i
    ' With no rows filled the result is one empty row, not an empty array, so callers can always
    ' read row 0. For example, n=3 with all three listed gives PosC=2 and rows 0..2.
    If PosC < 0 Then
      ReDim Array2D(0, 1)
    Else
      RedimPreserveStr2(Array2D, PosC, 1)
    End If
  End Sub
  'array "ID_Desc" with all non-energetic streams
  Sub Strms_NonEnergArray(ByRef Array2D(,) As String, Optional InclStock As Boolean = False)
    ReDim Array2D(BDT.Strm.n, 1)
    Dim i As Integer
    Dim Pos As Integer
    Dim PosC As Integer
    Dim Order() As Integer = {}
    SortVector(1, BDT.Strm.ID, Order)
    PosC = -1
    For i = 1 To BDT.Strm.n
      ' Streams with non-zero EnS are always dropped; streams with non-zero StS are dropped unless
      ' InclStock is True.
      If BDT.EnS(Order(i)) <> 0 Then Continue For
      If BDT.StS(Order(i)) <> 0 And InclStock = False Then Continue For
      PosC = PosC + 1
      Pos = Order(i)
      Array2D(PosC, 0) = BDT.Strm.ID(Pos)
      Array2D(PosC, 1) = BDT.Strm.Desc(Pos)
    Next i
    If PosC < 0 Then
      ReDim Array2D(0, 1)
    Else
      RedimPreserveStr2(Array2D, PosC, 1)
    End If
  End Sub
  'array "ID_Desc" with all energetic streams
  Sub Strms_EnergArray(ByRef Array2D(,) As String)
    ReDim Array2D(BDT.Strm.n, 1)
    Dim i As Integer
    Dim Pos As Integer
    Dim PosC As Integer
    Dim Order() As Integer = {}
    SortVector(1, BDT.Strm.ID, Order)
    PosC = -1
    For i = 1 To BDT.Strm.n
      ' This is the opposite of the EnS test in Strms_NonEnergArray, and there is no StS test, so
      ' energetic streams are listed whatever their StS.
      If BDT.EnS(Order(i)) = 0 Then Continue For
      PosC = PosC + 1
      Pos = Order(i)
      Array2D(PosC, 0) = BDT.Strm.ID(Pos)
      Array2D(PosC, 1) = BDT.Strm.Desc(Pos)
    Next i
    If PosC < 0 Then
      ReDim Array2D(0, 1)
    Else
      RedimPreserveStr2(Array2D, PosC, 1)
    End If
  End Sub


  'array "ID_Desc" with Heat fluxes between nodes
  Sub ListOfHeatFluxes(ByRef Array2D(,) As String)
    ReDim Array2D(BDT.Strm.n, 1)
    Dim Order() As Integer = {}
    SortVector(1, BDT.Strm.ID, Order)
    Dim sA As Integer = -1
    Dim i As Integer
    For i1 = 1 To BDT.Strm.n
      Dim Pos As Integer = Order(i1)
      ' Only strictly positive EnS qualifies here, unlike the non-zero test in Strms_EnergArray.
      If BDT.EnS(Pos) > 0 Then
        Dim Pos1 As Integer = BDT.SN1(Pos)
        Dim Pos2 As Integer = BDT.SN2(Pos)
        ' GetHNodePos runs before the end-node check, so an end at 0 looks up Node.ID(0); that
        ' result is then ignored by the Pos1/Pos2 test.
        Dim k1 As Integer = GetHNodePos(BDT.Node.ID(Pos1))
        Dim k2 As Integer = GetHNodePos(BDT.Node.ID(Pos2))
        If Pos1 > 0 And Pos2 > 0 Then
          If k1 > 0 And k2 > 0 Then
            Dim nInp As Integer = CountNonEnStrm(Pos1)
            Dim nOut As Integer = CountNonEnStrm(Pos2)
            ' Both end nodes need more than one non-energetic stream. A node pair with counts 2
            ' and 3 is listed; if either count is 1, the stream is not listed.
            If nInp > 1 And nOut > 1 Then
              sA = sA + 1
              Array2D(sA, 0) = BDT.Strm.ID(Pos)
              Array2D(sA, 1) = BDT.Strm.Desc(Pos)
            End If
          End If
        End If
      End If
    Next i1
    If sA < 0 Then
      ReDim Array2D(0, 1)
    Else
      RedimPreserveStr2(Array2D, sA, 1)
    End If
  End Sub
  'array "ID_Desc" with Brine "fluxes" between nodes
  Sub ListOfBrineFluxes(ByRef Array2D(,) As String)
    ReDim Array2D(BDT.Strm.n, 1)
    Dim i As Integer
    Dim Conc As Double
    Dim Order() As Integer = Nothing
    SortVector(1, BDT.Strm.ID, Order)
    Dim sA As Integer = -1
    For i1 = 1 To BDT.Strm.n
      i = Order(i1)
      ' Whether a stream is included depends only on IsStrmBrine called with True; the
      ' concentration it returns is not used for the choice.
      If IsStrmBrine(i, Conc, True) Then
        sA = sA + 1
        Array2D(sA, 0) = BDT.Strm.ID(i)
        Array2D(sA, 1) = BDT.Strm.Desc(i)
      End If
    Next i1
    If sA < 0 Then
      ReDim Array2D(0, 1)
    Else
      RedimPreserveStr2(Array2D, sA, 1)
    End If
  End Sub
  'array "ID_Desc" of water and brine
  Sub WaterAndBrine(ByRef Array2D(,) As String)
    ' Always exactly two fixed rows with IDs "H2O" and "BRINE"; only the descriptions are
    ' localized through Msg.
    ReDim Array2D(1, 1)
    Array2D(0, 0) = "H2O"
    Array2D(0, 1) = Msg(2294, -1)
    Array2D(1, 0) = "BRINE"
    Array2D(1, 1) = Msg(2293, -1)
  End Sub
  'array "ID_Desc" of all water/salt streams
  Sub WStrms_Array(ByRef Array2D(,) As String)
    ReDim Array2D(BDT.Strm.n, 1)
    Dim i As Integer
    Dim k As Integer
    Dim Pos As Integer
    Dim cB As Integer
    Dim Order() As Integer = {}
    SortVector(1, BDT.Strm.ID, Order)
    Dim GasPos As Integer = GetSteamPos()
    Dim WatPos As Integer = GetWaterPos()
    Dim sA As Integer = -1
    For i1 = 1 To BDT.Strm.n
      i = Order(i1)
      If BDT.EnS(i) <> 0 Then Continue For
      If BDT.StS(i) <> 0 Then Continue For
      ' Only a stream whose MS entry points to itself passes, so a group of streams sharing one MS
      ' entry adds a single row.
      If i <> BDT.MS(i) Then Continue For
      cB = BDT.ConcBas(BDT.MS(i))
      ' ConcBas values of 1 or less pass, so this list is wider than MCStrms_Array, which needs
      ' exactly 0.
      If cB > 1 Then Continue For
      ' If neither the steam nor the water position is found (sum not positive), every stream is
      ' skipped and the result is one empty row.
      If GasPos + WatPos <= 0 Then
        Continue For
      End If
      ' Fractions are read from the concentration row of the stream's MS entry and converted with
      ' GetFraction in the unit BDT.U.Conc.
      Dim frW As Double = GetFraction(BDT.U.Conc, BDT.C.InV(BDT.MS(i), WatPos), 1)
      Dim frS As Double = GetFraction(BDT.U.Conc, BDT.C.InV(BDT.MS(i), GasPos), 1)
      ' Streams that are pure water or pure steam (fraction 1) are skipped, and so are streams
      ' containing neither. For example, frW=0.7 and frS=0 is listed, frW=1 is skipped, and 0 with
      ' 0 is skipped.
      If IsEQZero(1 - frW) Or IsEQZero(1 - frS) Then
        Continue For
      ElseIf IsEQZero(frW) And IsEQZero(frS) Then
        Continue For
      End If
      sA = sA + 1
      Array2D(sA, 0) = BDT.Strm.ID(i)
      Array2D(sA, 1) = BDT.Strm.Desc(i)
    Next i1
    If sA < 0 Then
      ReDim Array2D(0, 1)
    Else
      RedimPreserveStr2(Array2D, sA, 1)
    End If
  End Sub
  'array "ID_Desc" of all multicomponent streams
  Sub MCStrms_Array(ByRef Array2D(,) As String)
    ReDim Array2D(BDT.Strm.n, 1)
    Dim i As Integer
    Dim k As Integer
    Dim Pos As Integer
    Dim cB As Integer
    Dim Order() As Integer = {}
    SortVector(1, BDT.Strm.ID, Order)
    Dim sA As Integer = -1
    For i1 = 1 To BDT.Strm.n
      i = Order(i1)
      If BDT.EnS(i) <> 0 Then Continue For
      If BDT.StS(i) <> 0 Then Continue For
      If i <> BDT.MS(i) Then Continue For
      cB = BDT.ConcBas(BDT.MS(i))
      If cB <> 0 Then Continue For
      sA = sA + 1
      Array2D(sA, 0) = BDT.Strm.ID(i)
      Array2D(sA, 1) = BDT.Strm.Desc(i)
    Next i1
    If sA < 0 Then
      ReDim Array2D(0, 1)
    Else
      RedimPreserveStr2(Array2D, sA, 1)
    End If
  End Sub
  ''' <summary>
  ''' For each node, nInS counts touching streams. InS stores the stream index, positive when the
  ''' node is the SN2 end and negative when it is the SN1 end, and NeN stores the node at the other
  ''' end. Row 0 collects the inner ends of streams that touch node 0.
  ''' </summary>
  Sub IncidStreams()
    ReDim BDT.Node.nInS(BDT.Node.n)
    Dim i As Integer
    Dim n2 As Integer = 0
    ' InS keeps its previous column count (0 if unset); ReDim without Preserve clears all earlier
    ' entries.
    If IsArrayOK(BDT.Node.InS) Then n2 = UBound(BDT.Node.InS, 2)
    ReDim BDT.Node.InS(BDT.Node.n, n2)
    Dim nn As Integer = 0
    If IsArrayOK(BDT.Node.NeN) Then nn = UBound(BDT.Node.NeN, 2)
    ' NeN keeps at least 2 columns and is widened with ReDim Preserve, to Max.NN rows, whenever a
    ' node's count passes the current width.
    If nn < 2 Then nn = 2
    Dim k1 As Integer
    Dim k2 As Integer
    Dim k As Integer
    Dim InletNumber As Integer
    For i = 1 To BDT.Strm.n
      ' A stream whose two ends are the same node adds nothing to the tables.
      If BDT.SN1(i) <> BDT.SN2(i) Then
        BDT.Node.nInS(BDT.SN2(i)) = BDT.Node.nInS(BDT.SN2(i)) + 1
        BDT.Node.nInS(BDT.SN1(i)) = BDT.Node.nInS(BDT.SN1(i)) + 1
        ' Example: stream 5 from node 2 to node 7 gives InS(7,k)=5, InS(2,k)=-5, NeN(7,k)=2 and
        ' NeN(2,k)=7.
        BDT.Node.InS(BDT.SN2(i), BDT.Node.nInS(BDT.SN2(i))) = i
        BDT.Node.InS(BDT.SN1(i), BDT.Node.nInS(BDT.SN1(i))) = -i
        If BDT.Node.nInS(BDT.SN2(i)) > nn Then
          nn = BDT.Node.nInS(BDT.SN2(i))
          ReDim Preserve BDT.Node.NeN(Max.NN, nn)
        End If
        BDT.Node.NeN(BDT.SN2(i), BDT.Node.nInS(BDT.SN2(i))) = BDT.SN1(i)
        If BDT.Node.nInS(BDT.SN1(i)) > nn Then
          nn = BDT.Node.nInS(BDT.SN1(i))
          ReDim Preserve BDT.Node.NeN(Max.NN, nn)
        End If
        BDT.Node.NeN(BDT.SN1(i), BDT.Node.nInS(BDT.SN1(i))) = BDT.SN2(i)
      End If
    Next i

    ' Streams with an end at node 0 are counted first, so NeN can be widened when their number
    ' exceeds CFG.IncidMax.
    For i = 1 To BDT.Strm.n
      If BDT.SN1(i) = 0 Or BDT.SN2(i) = 0 Then
        InletNumber = InletNumber + 1
      End If
    Next i
    If InletNumber > CFG.IncidMax Then
      ReDim Preserve BDT.Node.NeN(Max.NN, InletNumber)
    End If
    ' The first loop also counted node 0. Resetting it here and recounting makes NeN(0,k) the
    ' non-zero end of the k-th stream that touches node 0.
    BDT.Node.nInS(0) = 0
    For i = 1 To BDT.Strm.n
      If BDT.SN1(i) = 0 Or BDT.SN2(i) = 0 Then
        BDT.Node.nInS(0) = BDT.Node.nInS(0) + 1
        If BDT.SN1(i) = 0 Then BDT.Node.NeN(0, BDT.Node.nInS(0)) = BDT.SN2(i)
        If BDT.SN2(i) = 0 Then BDT.Node.NeN(0, BDT.Node.nInS(0)) = BDT.SN1(i)
      End If
    Next i

  End Sub
  'incoming -> outgoing
  Sub IncidStreams_InOut(ByVal NodePos As Integer,
          ByRef InpNumber As Integer, ByRef PotNumber As Integer)
    ' Every stream is counted, so a stream with both ends at NodePos raises both counts, unlike in
    ' IncidStreams.
    InpNumber = 0
    PotNumber = 0
    Dim i As Integer
    For i = 1 To BDT.Strm.n
      If BDT.SN2(i) = NodePos Then InpNumber = InpNumber + 1
      If BDT.SN1(i) = NodePos Then PotNumber = PotNumber + 1
    Next i
  End Sub
  ''' <summary>
  ''' Matching ignores case and is limited to the reactions listed for the node. It returns the
  ''' 1-based slot in that list, not the global reaction position; the first match wins, and 0 means
  ''' not found or an empty list.
  ''' </summary>
  Function GetNReacPos(ByVal RNodePos As Integer, ByVal strNReac As String) As Integer
    strNReac = strNReac.ToUpper
    Dim NReacPos As Integer = 0
    Dim LOOpos As Integer
    Dim ReacPos As Integer
    Dim strID As String
    For LOOpos = 1 To BDT.RNode.NR(RNodePos)
      ReacPos = BDT.RNode.Reac(RNodePos, LOOpos)
      strID = BDT.Reac.ID(ReacPos).ToUpper
      If strNReac = strID Then
        NReacPos = LOOpos
        Exit For
      End If
    Next LOOpos
    Return NReacPos
  End Function
  Function Task_Load() As Boolean
    Dim intTypeFile As Integer
    Dim intTaskVersion As Integer
    Dim intRequiredEXEVersion As Integer
    Dim log_Ok As Boolean
    Dim strLine1 As String = ""
    Dim strMsg As String = ""
    Dim strLine3 As String = ""
    Dim strMainFile As String
    Dim strFileBDT As String
    Dim strFileCFG As String
    Dim strFileGRT As String
    CursorWait2Current()
    ' Clones of the five state objects let the failure path at lab999 put back the state from
    ' before the load.
    Dim BDT_Save As TypeBDT : BDT_Save = New TypeBDT
    Dim GUI_Save As TypeGUI : GUI_Save = New TypeGUI
    Dim DCS_Save As TypeDCS : DCS_Save = New TypeDCS
    Dim SRC_Save As TypeSRC : SRC_Save = New TypeSRC
    Dim TRG_Save As TypeTRG : TRG_Save = New TypeTRG
    BDT_Save = CType(CloneObj(BDT), TypeBDT)
    GUI_Save = CType(CloneObj(GUI), TypeGUI)
    DCS_Save = CType(CloneObj(DCS), TypeDCS)
    SRC_Save = CType(CloneObj(src), TypeSRC)
    TRG_Save = CType(CloneObj(TRG), TypeTRG)
    strMainFile = WRK.Path & WRK.JustName & ".BDT"
    strFileBDT = strMainFile
    strFileCFG = WRK.Path & WRK.JustName & ".CFG"
    strFileGRT = WRK.Path & WRK.JustName & ".GRT"
    G_LAST_KEY = ""
    ' The main file must exist and hold at least 10 bytes.
    If FilePresent(strMainFile) = False OrElse FileLen(strMainFile) < 10 Then
      strMsg = "Main file of the task not found."
      If TSK.DLLMode Then
      Else
        strMsg = Msg(459, -1)
      End If
      strMsg = strMsg & vbCrLf & strMainFile
      GoTo lab999
    Else
      intTypeFile = FreeFile()
      FileOpen(intTypeFile, strMainFile, OpenMode.Input)
      ' The first two comma-delimited fields are read: a version text and a header marker.
      Input(intTypeFile, strLine1)
      Input(intTypeFile, strLine3)
      FileClose(intTypeFile)
      log_Ok = False
      intTaskVersion = GetVersionNum(strLine1)
      ' A file claiming version 8202 or later is treated as 8106 unless its second field is
      ' "[TITLE]", so it is read by BDT_Load816.
      If intTaskVersion >= 8202 Then
        If strLine3 <> "[TITLE]" Then intTaskVersion = 8106
      End If
      intRequiredEXEVersion = GetRequiredVersionEXE(intTaskVersion)
      ' The running version is read once and kept in the globals for later loads.
      If G_Version = "" Then
        G_Version = GetCurVersion()
        G_VersionNum = GetVersionNum(G_Version)
      End If
      ' If the program is older than the file requires, AutoRep aborts, AutoMode and DLLMode carry
      ' on, and interactive use asks with No as the default. Answering No clears the message, so
      ' no error dialog follows.
      If G_VersionNum < intRequiredEXEVersion Then
        strMsg = Msg(1392, -1) & ": " & Msg(797, -1) & G_Version
        strMsg = strMsg & vbCrLf & Msg(12, -1) & ": " & Msg(797, -1) & strLine1
        strMsg = strMsg & vbCrLf & vbCrLf & Msg(2202, -1)
        If TSK.AutoRep Then
          GoTo lab999
        Else
          If TSK.AutoMode Then
          ElseIf TSK.DLLMode Then
          Else
            strMsg = strMsg & vbCrLf & Msg(162, -1)
            If MsgBox(strMsg, vbCritical + vbYesNo + vbDefaultButton2, GetTaskCapt(True, False)) <> vbYes Then
              strMsg = ""
              GoTo lab999
            End If
          End If
        End If
      End If
      ' A configuration read failure only beeps; loading continues.
      If TaskCFG_From(strFileCFG) = False Then
        ErrBeep()
      End If
      strMsg = Msg(779, -1) & " ..."
      If PAR.wMode <> eERunMode.UserDebug And TSK.AutoMode = False Then GUI_MessBar(strMsg, 4)
      If SQL.HServer <> "" Then
        HDB.Accessible = True
        Dim strHTask As String : strHTask = IO.Path.GetFileNameWithoutExtension(strMainFile)
        Dim TaskHist_Idx As Integer = GetHistTaskCounter(strHTask, "", "", False)
        If strHTask = WRK.JustName Then HDB.TaskIdx = TaskHist_Idx
        ' History is marked inaccessible only when the task counter is 0 and there is no Ole
        ' connection.
        If TaskHist_Idx = 0 AndAlso HDB.Ole Is Nothing Then
          HDB.Accessible = False
          strMsg = Msg(1310, -1) & ": " & SQL.HServer & vbCrLf
          strMsg = strMsg & Msg(1796, -1) & " " & Msg(948, -1)
          ShowError(strMsg, GetTaskCapt(False, False))
        Else
          HDB.Accessible = True
        End If
      End If

      If PAR.wMode <> eERunMode.UserDebug And TSK.AutoMode = False Then
        strMsg = Msg(770, -1)
        GUI_MessBar(strMsg, 4)
      End If
      ' Only a positive version is loaded; otherwise log_Ok stays False and the failure message is
      ' built.
      If intTaskVersion > 0 Then
        log_Ok = BDT_LoadAndUpdate(strFileBDT, intTaskVersion)
      ElseIf FilePresent(strFileGRT) = False Then
        ErrBeep()
      Else
        ErrBeep()
      End If
      If log_Ok = False Then
        strMsg = ""
        ' G_LAST_KEY is cleared at the start, so any key set during loading appears as a prefix to
        ' the error.
        If G_LAST_KEY <> "" Then
          strMsg = G_LAST_KEY & ":" & vbCrLf
        End If
        If TSK.DLLMode = False Then
          strMsg = strMsg & Msg(427, -1)
        End If
      Else
        ' On success the CFG file is created if missing, node 0 is named "ENVIRON", and import
        ' tags and solver variables are reset. Result files are defined, the open stores are
        ' closed, and presence flags are recomputed.
        If FilePresent(strFileCFG) = False Then
          CreateTaskCFG(strFileCFG)
        End If
        BDT.Node.ID(0) = "ENVIRON"
        BDT.BalTime1 = GetBalTime1(BDT.BalTime2)
        ReDim ImpTag(0)
        ImpTag(0) = CType(CloneObj(ImpVal_Init), TypeValDCS)
        InitSolverVariables()
        DefResultFiles(WRK.Path, WRK.JustName)
        CloseHistory(True)
        CloseSources()
        CloseTargets()
        CloseVariants()
        CloseFCH()
        HDB.Present = IsHistPresent("")
        VDB.Present = FilePresent(WRK.Path & WRK.JustName & "@V.ACCDB")
        BDT_Save = CType(CloneObj(BDT_Init), TypeBDT)
        GUI_Save = CType(CloneObj(GUI_Init), TypeGUI)
        DCS_Save = CType(CloneObj(DCS_Init), TypeDCS)
        SRC_Save = CType(CloneObj(SRC_Init), TypeSRC)
        TRG_Save = CType(CloneObj(TRG_Init), TypeTRG)
        HST_2 = CType(CloneObj(HST_Init), TypeHST)
        HST_3 = CType(CloneObj(HST_Init), TypeHST)
        G_DefPos = 0
        GUI_UncheckFlowsheetParams()
        G_PermanentBubbles = False
        CursorDefault2Current()
        Return True
      End If
    End If
' All five objects are restored from the snapshots, while HST_2 and HST_3 are reset to their
' initial values rather than restored.
lab999:
    CursorDefault2Current()
    BDT = CType(CloneObj(BDT_Save), TypeBDT)
    GUI = CType(CloneObj(GUI_Save), TypeGUI)
    DCS = CType(CloneObj(DCS_Save), TypeDCS)
    src = CType(CloneObj(SRC_Save), TypeSRC)
    TRG = CType(CloneObj(TRG_Save), TypeTRG)
    HST_2 = CType(CloneObj(HST_Init), TypeHST)
    HST_3 = CType(CloneObj(HST_Init), TypeHST)
    ' AutoRep logs the message with line feeds removed; AutoMode and DLLMode report nothing;
    ' interactive use shows a dialog only when a message remains.
    If TSK.AutoRep Then
      strMsg = ReplaceCode(strMsg, vbLf, "")
      AddMess(strMsg)
    ElseIf TSK.AutoMode Then
    ElseIf TSK.DLLMode Then
    Else
      If strMsg <> "" Then ShowError(strMsg, GetTaskCapt(False, True))
    End If
    Return False
  End Function
  Function BDT_LoadAndUpdate(ByVal strFileBDT As String, ByVal intVersionBDT As Integer) As Boolean
    ' Branches are tested from the newest bound down, so the first bound the version reaches picks
    ' the loader. For example, 10250 skips 11001 and 10300 and uses BDT_Load1020.
    Select Case intVersionBDT
      Case Is >= 11001
        If BDT_Load(strFileBDT) Then
          ' BDT_Update receives the file's original version. When a loader fails, control falls
          ' through to the final Return False.
          Return BDT_Update(strFileBDT, intVersionBDT)
        Else
        End If
      Case Is >= 10300
        If BDT_Load1030(strFileBDT) Then
          Return BDT_Update(strFileBDT, intVersionBDT)
        Else
        End If
      Case Is >= 10200
        If BDT_Load1020(strFileBDT) Then
          Return BDT_Update(strFileBDT, intVersionBDT)
        Else
        End If
      Case Is >= 10004
        If BDT_Load1004(strFileBDT) Then
          Return BDT_Update(strFileBDT, intVersionBDT)
        Else
        End If
      Case Is >= 10000
        If BDT_Load1000(strFileBDT) Then
          Return BDT_Update(strFileBDT, intVersionBDT)
        Else
        End If
      Case Is >= 8202
        If BDT_Load822(strFileBDT) Then
          Return BDT_Update(strFileBDT, intVersionBDT)
        Else
        End If
      Case Is >= 8106
        If BDT_Load816(strFileBDT) Then
          Return BDT_Update(strFileBDT, intVersionBDT)
        Else
        End If
      Case Is >= 8105
        If BDT_Load815(strFileBDT) Then
          Return BDT_Update(strFileBDT, intVersionBDT)
        Else
        End If
      Case Is >= 8003
        If BDT_Load803(strFileBDT) Then
          Return BDT_Update(strFileBDT, intVersionBDT)
        Else
        End If
      Case Is >= 8000
        If BDT_Load800(strFileBDT) Then
          Return BDT_Update(strFileBDT, intVersionBDT)
        Else
        End If
      ' Versions below 8000 have no loader; the call beeps and fails.
      Case Else
        ErrBeep()
        Return False
    End Select
    Return False
  End Function

End Module
End Namespace
