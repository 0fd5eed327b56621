' Reads and writes PI point values through a single PI SDK server object cached in PisCFG.PIS,
' which the routines below share. PIServerTagArraySDK, ReadPIServerValSDK and SavePIServerValSDK
' return at once when CFG.PISDK is 0, then call IsValidPIServerSDK, which loads the source's
' server, user and password and connects only when no server object is cached. Reads pass from
' ReadPIServerValSDK to ReadPIServerValsSDK and then to ReadPIServerSnapsSDK, with
' ReadPIServerPrevSnapSDK supplying the value in effect before a window. Writes go to UpdatePIVal,
' or to DeletePIVal for a missing value, stamped at GetBegDtm of the given time.
Imports System.Windows.Forms.ListBox
Imports PISDK
Namespace Torlafen.Net
Partial Module MBB_PISDK
 Public G_PIS As PISDK.Server
 ''' <summary>
 ''' Connection settings for one source plus the open server; PIS is Nothing whenever no usable
 ''' connection exists.
 ''' </summary>
 Structure TypePisCFG
  Dim SrcIdx As Integer
  Dim PIUser As String
  Dim PIServer As String
  Dim PIPass As String
  Dim PIS As PISDK.Server
 End Structure

 ''' <summary>
 ''' Shared state: IsPIServerConnSDK sets or clears PIS, and the read, delete and update routines
 ''' exit when it is Nothing.
 ''' </summary>
 Public PisCFG As TypePisCFG

 ''' <summary>
 ''' Turns the sorted point list into a one-column array, so three names give TagArr2d(2, 0); on any
 ''' failure the caller gets a single empty cell.
 ''' </summary>
 Public Sub PIServerTagArraySDK(IdxS As Integer, ByRef TagArr2d(,) As String)

  If M02_Declar.CFG.PISDK = 0 Then Exit Sub

  Dim m As Integer, NumData As Integer, i As Integer
  Dim TagArrLst() As String = {}

  ReDim TagArr2d(0, 0)
  ' ListPIServerTagsSDK returns True on failure, leaving the (0, 0) array from the ReDim above.
  If ListPIServerTagsSDK(IdxS, TagArrLst) Then Exit Sub
  If Trim(TagArrLst(0)) = "" Then
   Exit Sub
  End If

  m = UBound(TagArrLst)
  ReDim TagArr2d(m, 0)

  For i = 0 To m
   TagArr2d(i, 0) = TagArrLst(i)
  Next

 End Sub

 ''' <summary>
 ''' Returns in strMVal the value of the last interval ending at DTM2. For SNAP, or when blnLastVal
 ''' is set, the window is the one second before DTM2; otherwise it runs from GetBegDtm(DTM2), split
 ''' into BalStep-based intervals.
 ''' </summary>
 Public Sub ReadPIServerValSDK(ByVal Idx As Integer, ByVal strTag As String, ByVal DTM2 As Date,
                          ByVal blnLastVal As Boolean, ByVal AgrFun As String, ByRef strMVal As String, ByRef blnSuccess As Boolean)

  If M02_Declar.CFG.PISDK = 0 Then Exit Sub

  ' Any runtime error jumps to the end without raising, leaving strMVal empty unless it was
  ' already set.
  On Error GoTo L0

  Dim i, CalArr(5) As Integer, BalStep0 As Long
  Dim DTM1 As Date
  Dim SnapDate() As Date, strSnapVal() As String, SngSnapVal() As Single

  strMVal = ""
  blnSuccess = False

  If M02_Declar.src.FMT(Idx) Then
   M84_Libra2.ErrBeep()
   Exit Sub
  End If

  strTag = Trim(strTag)
  If strTag = "" Then
   M13_Files.SaveDebug("[ Tag name: empty")
   Exit Sub
  End If

  ' The source index doubles as the connection index for IsValidPIServerSDK.
  Dim IdxS As Integer = Idx

  Dim strMess As String = ""
  If Not IsValidPIServerSDK(IdxS, strMess) Then Exit Sub

  ' BalStep times 60 gives the interval length in seconds that ReadPIServerValsSDK expects, e.g.
  ' 15 gives 900.
  BalStep0 = M02_Declar.BDT.BalStep * 60

  If AgrFun = "SNAP" Then
   DTM1 = DateAdd("S", -1, DTM2)
  Else
   If Not blnLastVal Then
    DTM1 = M05_Common.GetBegDtm(DTM2)
   Else
    DTM1 = DateAdd("S", -1, DTM2)
   End If
  End If

  ReadPIServerValsSDK(strTag, DTM1, DTM2, BalStep0, SnapDate, strSnapVal, SngSnapVal, blnSuccess)
  If blnSuccess Then
   ' The last element is the interval ending at DTM2, so earlier intervals are ignored here.
   i = UBound(strSnapVal)
   strMVal = Trim(strSnapVal(i))
  End If

L0:
 End Sub

 ''' <summary>
 ''' A missing VarVal deletes the stored value at the period start instead of writing one; either
 ''' way blnSuccess reports the PI call.
 ''' </summary>
 Public Sub SavePIServerValSDK(IdxS As Integer, IdxT As Integer, ByVal VarID As String, ByVal DTM2 As Date,
                          ByVal VarVal As Double, ByRef blnSuccess As Boolean)

  If M02_Declar.CFG.PISDK = 0 Then Exit Sub

  blnSuccess = False

  Dim strVarID As String = Trim(VarID)
  If strVarID = "" Then
   M13_Files.SaveDebug("[ Tag name: empty")
   Exit Sub
  End If

  Dim strMess As String = ""
  If Not IsValidPIServerSDK(IdxS, strMess) Then Exit Sub

  Dim DTM1 As Date = M05_Common.GetBegDtm(DTM2)
  If M54_Import.IsValMissing(VarVal) Then
   blnSuccess = DeletePIVal(strVarID, DTM1)
   Exit Sub
  End If

  Dim strNote As String = ""
  M54_Import.ExportStatus(IdxS, IdxT, M62_Solver.SLV.StatusMax, strNote)

  ' CSng rounds to single precision and Str always uses a period with a leading space for
  ' non-negative numbers, so 1.5 becomes "1.5" after Trim.
  Dim strVal As String = Str(CSng(VarVal))
  strVal = Trim(strVal)

  blnSuccess = UpdatePIVal(strVarID, strVal, DTM1)

 End Sub

 ''' <summary>
 ''' Lists the points of the source's PI server. Returns True when they cannot be listed (the caller then keeps
 ''' its empty list).
 ''' </summary>
 Public Function ListPIServerTagsSDK(IdxS As Integer, ByRef TagArrLst() As String) As Boolean
  Dim strMess As String = ""
  ' Guarantees element 0 exists (empty) if the function fails before filling the list.
  ReDim TagArrLst(0)
  If Not IsValidPIServerSDK(IdxS, strMess) Then Return True
  Try
   Dim Names As New List(Of String)
   For Each pt As PISDK.PIPoint In PisCFG.PIS.PIPoints
    Names.Add(pt.Name)
   Next
   ' A server with no points counts as failure, like a lost connection.
   If Names.Count = 0 Then Return True
   TagArrLst = Names.ToArray()
   SortAndOrderVector(0, TagArrLst)
   Return False
  Catch ex As Exception
   M13_Files.SaveDebug("ListPIServerTagsSDK: " & ex.Message)
   Return True
  End Try
 End Function

 ''' <summary>
 ''' Values of a point for each interval of BalStep0 seconds from DTM1 to DTM2: the time-weighted average of its
 ''' recorded values (each held until the next), stamped at the interval's end. When the window is shorter than
 ''' one interval the single value is the one in effect at DTM2. The last element is the interval ending at DTM2.
 ''' </summary>
 Public Sub ReadPIServerValsSDK(ByVal strTag As String, ByVal DTM1 As Date, ByVal DTM2 As Date, ByVal BalStep0 As Long,
                                ByRef SnapDate() As Date, ByRef strSnapVal() As String, ByRef SngSnapVal() As Single,
                                ByRef blnSuccess As Boolean)
  Dim RecDate() As Date = Nothing, RecVal() As String = Nothing
  Dim ta As Date, tb As Date, n As Integer = -1
  ReDim SnapDate(0), strSnapVal(0), SngSnapVal(0)
  blnSuccess = False
  ReadPIServerSnapsSDK(strTag, DTM1, DTM2, RecDate, RecVal, blnSuccess)
  If Not blnSuccess Then
   ' No value recorded inside the window: the one in effect at its start holds throughout.
   ReDim RecDate(0), RecVal(0)
   ReadPIServerPrevSnapSDK(strTag, DTM1, RecDate(0), RecVal(0), blnSuccess)
   If Not blnSuccess Then Exit Sub
  End If
  ' A zero or negative step, or a window shorter than one step, makes the whole window a single
  ' interval; when DTM1 equals DTM2 the loop never runs and the result is failure.
  If BalStep0 <= 0 Or DateDiff("s", DTM1, DTM2) < BalStep0 Then BalStep0 = DateDiff("s", DTM1, DTM2)
  ta = DTM1
  Do While ta < DTM2
   tb = DateAdd("s", BalStep0, ta)
   ' The last interval is clipped at DTM2, so a 1000-second window with a 900-second step yields
   ' intervals of 900 and 100 seconds.
   If tb > DTM2 Then tb = DTM2
   Dim Sum As Double = 0, Span As Double = 0
   ' Example: records 10 at 10:00 and 20 at 10:20, window 10:00 to 11:00, step 1800 s. Interval to
   ' 10:30 gives (10×1200 + 20×600)/1800 = 13.33; interval to 11:00 gives 20.
   For i As Integer = 0 To UBound(RecVal)
    ' Value i holds from its stamp to the next stamp (or the window's end).
    Dim t1 As Date = If(RecDate(i) < ta, ta, RecDate(i))
    Dim t2 As Date = If(i < UBound(RecVal), RecDate(i + 1), tb)
    If t2 > tb Then t2 = tb
    Dim v As Double
    ' Values that IsAppDbl rejects add to neither Sum nor Span, so they do not dilute the average.
    If t2 > t1 AndAlso IsAppDbl(RecVal(i), v) Then
     Sum += v * (t2 - t1).TotalSeconds : Span += (t2 - t1).TotalSeconds
    End If
   Next i
   n += 1
   ReDim Preserve SnapDate(n), strSnapVal(n), SngSnapVal(n)
   SnapDate(n) = tb
   ' With no usable value the interval keeps an empty string and a zero Single.
   If Span > 0 Then
    SngSnapVal(n) = CSng(Sum / Span)
    strSnapVal(n) = Trim(Str(Sum / Span))
   End If
   ta = tb
  Loop
  ' Success depends only on the last interval having a value.
  blnSuccess = n >= 0 AndAlso strSnapVal(n) <> ""
 End Sub

 Public Function IsValidPIServerSDK(Idx As Integer, ByRef Mess As String) As Boolean

  ' Switching to another source discards the cached server so the next check reconnects with that
  ' source's credentials.
  If Not PisCFG.SrcIdx = Idx Then PisCFG.PIS = Nothing

  PisCFG.PIUser = M02_Declar.src.USR(Idx)
  PisCFG.PIPass = M02_Declar.src.PSW(Idx)
  PisCFG.PIServer = M02_Declar.src.SRV(Idx)

  Mess = ""

  IsValidPIServerSDK = False

  ' An existing server object is reused without re-checking that it is still connected.
  If PisCFG.PIS Is Nothing Then
   If Not IsPIServerReadySDK(Mess) Then
    M84_Libra2.ErrBeep()
    Exit Function
   End If
  End If

  IsValidPIServerSDK = True

 End Function

 Public Function IsPIServerReadySDK(ByRef Mess As String) As Boolean

  Dim ProcName As String = "IsPIServerReadySDK"

  M13_Files.SaveDebug("" & Now & ", " & ProcName)

  On Error GoTo L0

  Mess = ""

  ' A cached server returns True without logging in again.
  If Not PisCFG.PIS Is Nothing Then
   Return True
  End If

  Dim strSer As String = PisCFG.PIServer
  If strSer = "" Then
   Mess = ProcName & ": missing name of PI Server !"
   M13_Files.SaveDebug("" & Now & ", " & Mess)
   Exit Function
  End If

  If Not IsPIServerConnSDK(strSer, PisCFG.PIUser, PisCFG.PIPass, Mess) Then
   M13_Files.SaveDebug("" & Now & ", " & Mess)
   Exit Function
  End If

  Return True

' Reached only through the error handler, because the normal path returns before this label; the
' function then returns False.
L0:
  If Err.Number Then
   Mess = ProcName & ": " & Err.Description
   M13_Files.SaveDebug("" & Now & ", " & Mess)
   M84_Libra2.ErrBeep()
  End If

 End Function

 ''' <summary>
 ''' The server lookup runs before On Error Resume Next, so an error from it reaches the caller's
 ''' handler rather than Mess.
 ''' </summary>
 Public Function IsPIServerConnSDK(PIServer As String, PIUser As String, PIPass As String, ByRef Mess As String) As Boolean

  Dim SDK As PISDK.PISDK = New PISDK.PISDK
  PisCFG.PIS = SDK.Servers(PIServer)
  Mess = ""
  Dim strCnn As String

  On Error Resume Next
  strCnn = "UID=" & PIUser & ";PWD=" & PIPass
  PisCFG.PIS.Open(strCnn)

  If Err.Number Then
   Mess = Err.Description
  Else
   If PisCFG.PIS.Connected Then
    Mess = "Successfully connected to " & PisCFG.PIS.Name
    Return True
   End If
  End If

  ' Any failed or unconnected open clears PIS, so later calls see no connection and retry.
  PisCFG.PIS = Nothing
  Return False

  On Error GoTo 0
 End Function

 ''' <summary>
 ''' Collects non-null recorded values between DTM1 and DTM2. If the first one is later than DTM1,
 ''' the value in effect at DTM1 is put first with stamp DTM1, or "0" if none is found, so the
 ''' series covers the whole window.
 ''' </summary>
 Public Sub ReadPIServerSnapsSDK(ByVal strTag As String, ByVal DTM1 As Date,
                            ByVal DTM2 As Date, ByRef SnapDate() As Date, ByRef strSnapVal() As String, ByRef blnSuccess As Boolean)

  On Error GoTo L0

  Dim strMess As String
  Dim intFound As Integer, blnResample
  Dim Values As PISDK.PIValues
  Dim currentValue As PISDK.PIValue
  Dim Pos As Long
  Dim strValTmp As String
  Dim DTMTmp As Date
  Dim arrValTmp(0) As String
  Dim DateTmp As DateTime
  Dim blnOK As Boolean

  blnSuccess = False
  ReDim strSnapVal(0)
  ReDim SnapDate(0)

  If PisCFG.PIS Is Nothing Or strTag = "" Then Exit Sub

  Dim Calc As PISDK.IPICalculation = PisCFG.PIS
  Dim pt As PISDK.PIPoint = PisCFG.PIS.PIPoints.Item(strTag)
  Dim Data = pt.Data ' PISDK.PIData
  Dim d2 As PISDK.IPIData2 = Data
  Dim DTM As Date
  Dim strVal As String

  Values = d2.RecordedValues(DTM1, DTM2, PISDK.BoundaryTypeConstants.btInside, "", PISDK.FilteredViewConstants.fvShowFilteredState)
  Dim i As Integer = 0

  If Not Values Is Nothing Then
   If Values.Count > 0 Then
    strValTmp = ""
    For Each currentValue In Values
     If Not IsDBNull(currentValue.Value) Then

      strVal = currentValue.Value.ToString.Trim
      DTM = currentValue.TimeStamp.LocalDate

      If DTM > DTM2 Then Exit For

      If i = 0 Then

       Pos = DateDiff("s", DTM1, DTM)
       If Pos > 0 Then
        ReadPIServerPrevSnapSDK(strTag, DTM1, SnapDate(0), strSnapVal(0), blnOK)
        If blnOK = False Then
         M84_Libra2.ErrBeep()
         strSnapVal(0) = "0"
        End If
        ' Overwrites the earlier stamp from ReadPIServerPrevSnapSDK so the held value starts
        ' exactly at the window start.
        SnapDate(0) = DTM1
        i = 1
       End If

      End If

      ReDim Preserve strSnapVal(i)
      ReDim Preserve SnapDate(i)
      strSnapVal(i) = strVal
      SnapDate(i) = DTM
      i = i + 1

      strValTmp = currentValue.Value.ToString.Trim

     End If
    Next
   End If
  End If

  ' Element 0 stays empty only when no value was kept, which makes this a test for any data at
  ' all.
  blnSuccess = If(strSnapVal(0) <> "", True, False)

  Exit Sub

L0:
  strMess = strMess & vbCrLf & Err.Description

  Select Case Err.Number
   ' This error code is skipped silently; any other nonzero error is shown in a message box.
   Case -2147220469
    ' No such Time Range configured for searching.
   Case 0

   Case Else
    M84_Libra2.ErrBeep()
    MsgBox(strMess, vbOKOnly, "ReadPIServerSnapsSDK")
  End Select

 End Sub

 ''' <summary>
 ''' Fetches the latest archived value at or before DTM plus one second, so a value stamped exactly
 ''' at DTM still counts. Only numeric values succeed; otherwise strSnapVal is "No data" and
 ''' SnapDate is Nothing.
 ''' </summary>
 Public Sub ReadPIServerPrevSnapSDK(ByVal strTag As String, ByVal DTM As Date,
                               ByRef SnapDate As Date,
                               ByRef strSnapVal As String, ByRef blnSuccess As Boolean)

  On Error GoTo L0

  Dim strMess As String

  blnSuccess = False

  strTag = Trim(strTag)
  If strTag = "" Then
   M13_Files.SaveDebug("[ Tag name: empty")
   Exit Sub
  End If

  If PisCFG.PIS Is Nothing Or strTag = "" Then Exit Sub

  Dim Calc As PISDK.IPICalculation = PisCFG.PIS
  Dim pt As PISDK.PIPoint = PisCFG.PIS.PIPoints.Item(strTag)
  Dim Data As PISDK.PIData = pt.Data
  Dim d2 As PISDK.IPIData2 = Data
  Dim i As Integer, Pin As Single
  Dim DTMW As Date

  SnapDate = Nothing
  strSnapVal = "No data"
  i = 0

  DTMW = DateAdd("S", 1, DTM)
  Dim evt As PISDKCommon.PIAsynchStatus = New PISDKCommon.PIAsynchStatus
  Dim Values As PISDK.PIValues
  Dim currentValue As PISDK.PIValue
  Dim RetCode As Integer

  currentValue = d2.ArcValue(DTMW, PISDK.RetrievalTypeConstants.rtAtOrBefore, Nothing)

  If IsNumeric(currentValue.Value) Then
   SnapDate = CDate(currentValue.TimeStamp.LocalDate)
   strSnapVal = Trim(Str(currentValue.Value))
   i = i + 1
  End If

  blnSuccess = If(i > 0, True, False)

  Exit Sub

L0:
  strMess = strMess & vbCrLf & Err.Description
  MsgBox(strMess, vbOKOnly, "ReadPIServerPrevSnapSDK")

 End Sub

 ''' <summary>
 ''' Removes every value stored at exactly DateTime, since the range starts and ends there; returns
 ''' False without a call when no server is connected.
 ''' </summary>
 Public Function DeletePIVal(ByVal strTag As String, ByVal DateTime As Date) As Boolean

  If PisCFG.PIS Is Nothing Or strTag = "" Then Exit Function

  On Error GoTo L0

  Dim Err1 As Integer, Mess1 As String
  Dim pt As PISDK.PIPoint = PisCFG.PIS.PIPoints.Item(strTag)
  Dim Data As PISDK.PIData = pt.Data

  If Not Data Is Nothing Then
   ' musel se pridat Reference do vyberu programu PISDKLib - COM
   Data.RemoveValues(DateTime, DateTime, PISDK.DataRemovalConstants.drRemoveAll)
  End If

' Reached by falling through as well as on error, so a zero Err.Number means success.
L0:
  Err1 = Err.Number
  Mess1 = Err.Description

  DeletePIVal = If(Err1 = 0, True, False)

  If Err1 Then
   Dim ProcName = "DeletePIVal: "
   Dim strMess As String = "Tag: " & strTag & vbCr
   strMess = strMess & "Time stamp: " & M82_Libra.GetAppDateTimeShort(DateTime, False) & vbCr
   strMess = strMess & "Error #: " & Err1 & vbCr & Mess1
   M05_Common.ShowError(strMess, ProcName)
  End If

 End Function

 ''' <summary>
 ''' Writes the value at DateTime; dmReplaceDuplicates replaces a value already stored at that
 ''' stamp.
 ''' </summary>
 Public Function UpdatePIVal(ByVal strTag As String, ByVal strVal As String, ByVal DateTime As Date,
      Optional ByVal MergeType As Integer = 0) As Boolean

  If PisCFG.PIS Is Nothing Or strTag = "" Then Exit Function

  On Error GoTo L0

  Dim Data As PISDK.PIData
  Dim pt As PISDK.PIPoint = PisCFG.PIS.PIPoints.Item(strTag)

  Data = pt.Data
  If Not Data Is Nothing Then
   Data.UpdateValue(strVal, DateTime, PISDK.DataMergeConstants.dmReplaceDuplicates)
  End If

' Reached by falling through as well as on error; success is judged by Err.Number being zero.
L0:
  Dim Err1 As Integer = Err.Number
  Dim Mess1 As String = Err.Description

  UpdatePIVal = If(Err1 = 0, True, False)

  If Err1 Then
   Dim ProcName = "UpdatePIVal: "
   Dim strMess As String = "Tag: " & strTag & vbCr
   strMess = strMess & "Time stamp: " & M82_Libra.GetAppDateTimeShort(DateTime, False) & vbCr & vbCr & vbCr
   strMess = strMess & "Error #: " & Err1 & vbCr & Mess1
   M05_Common.ShowError(strMess, ProcName)
  End If

 End Function

End Module
End Namespace
