Namespace Torlafen.Net
Module M55_Import2

  '------------------------------------------------
  ' Read PHD tag unit
  '------------------------------------------------
  Public Sub ReadPHDServerUnit(IdxS As Integer, strTag As String, ByRef strMUnit As String,
                                    ByRef blnSuccess As Boolean)
    Dim phdItems As Object
    Dim phdItem As Object
    Dim phdObject As Object

    strMUnit = "" : blnSuccess = False
    If Trim(strTag) = "" Then Exit Sub

    If Not IsPHDServerOpen(IdxS) Then Exit Sub
    '=============================================================
    phdObject = src.Obj(IdxS)

    phdItems = phdObject.tags
    ' The PHD object comes from src and keeps tags from earlier calls. Clearing them means the
    ' fetch returns only this tag.
    phdItems.RemoveAll()

    phdItems.Add(strTag)

    phdObject.Fetch()
    phdItem = phdItems(strTag)
    If phdItem IsNot Nothing Then
      strMUnit = phdItem.Units
    End If

    CloseObject(phdItem)
    CloseObject(phdItems)
    CloseObject(phdObject)
    ' A tag that is found but has a blank unit still counts as failure.
    blnSuccess = (strMUnit <> "")
  End Sub

  '------------------------------------------------
  ' 
  '------------------------------------------------
  Public Function GetPHDValue(PHDObject As Object, strTag As String) As String
    Dim phdItems, phdItem, varData()
    Dim varTime(), varStatus()
    Dim varValue As Object
    Dim dblValue As Double
    Dim i As Integer
    Dim strMVal As String

    varData = New Object() {} : varTime = New Object() {} : varStatus = New Object() {}
    strMVal = ""

    phdItems = PHDObject.tags
    ' The fetch covers whatever tags are already on the object, so the caller must have added
    ' strTag first.
    PHDObject.Fetch()
    phdItem = phdItems(strTag)

    If phdItem IsNot Nothing Then
      phdItem.UnpackData(varData, varTime, varStatus)
      i = 0
      If Not IsNothing(varData) Then

        If IsArray(varData) Then
          ' Only the first returned sample is used. Later samples are ignored.
          varValue = varData(i)
          Select Case VarType(varValue)
            Case vbInteger To vbCurrency ' 3 - 6
              dblValue = varValue
              ' Str always writes a period as the decimal separator and puts a leading space
              ' before positive numbers, which Trim removes.
              strMVal = Trim(Str(dblValue))
            Case vbString
              ' A string value is kept only if IsAppDbl parses it. All other variant types return
              ' "".
              If IsAppDbl(CStr(varValue), dblValue) Then strMVal = Trim(Str(dblValue))
            Case Else
          End Select
        End If
      End If
    End If

    Return strMVal
  End Function

  '------------------------------------------------------
  ' Returns true if SNX servis has been open success.
  ' Otherwise returns false.
  '------------------------------------------------------
  Public Function IsPHDRead _
                        (strTabTp As String, strConn As String, User As String,
                         Pass As String, BegDate As Date, EndDate As Date, ByRef strTag() As String,
                         ByRef dtmValX() As Date, ByRef strArrY(,) As String, ByRef blnTagData() As Boolean,
                         Optional ByRef strErr As String = "") _
                        As Integer

    Dim phdObject, phdSeries
    Dim RowID, i, j, ColID As Integer
    Dim lngFreq As Long, strROffset As String

    Dim strMVal As String, strMTime As String, iMVal As Integer
    Dim strUnit As String
    Dim varData() As Object, varMVal
    Dim varTime() As Object = New Object() {}
    Dim varStatus() As Object = New Object() {}
    Dim dblMVal As Double, DatMVal As Date
    Dim lbn As Integer, ubn As Integer
    Dim LBnd As Integer, UBnd As Integer, nUBnd As Integer

    '------------------
    ' Control input   
    '------------------           

    If IsNothing(BegDate) Then IsPHDRead = 1 : Exit Function
    If IsNothing(EndDate) Then IsPHDRead = 2 : Exit Function

    '-----------------------------    
    ' Setting of command parameters 
    '-----------------------------
    strTabTp = strTabTp.ToUpper()
    ' The frequency is in seconds: "D" samples every 86400 s (one day), "H" every 3600 s (one
    ' hour) and "M" every 360 s, which is six minutes. Any other type returns 3 before any object
    ' is created.
    Select Case strTabTp ' Definice DB

      Case "D"
        lngFreq = 86400
      Case "H"
        lngFreq = 3600
      Case "M"
        lngFreq = 360
      Case Else
        IsPHDRead = 3  ' Bad type
        Exit Function
    End Select

    ' This offset is passed with the reduction frequency in NastavRedukci.
    strROffset = "BEFORE"

    '------------------
    ' Create Obejct.      
    '------------------
    If Not ZalozPhdObjekt(phdObject, strErr) Then IsPHDRead = 4 : Exit Function
    '----------------- 
    ' Set Host Name.
    '----------------- 
    If Not NastavHost(phdObject, strConn, strErr) Then IsPHDRead = 5 : Exit Function
    '------
    ' Login
    '------
    If User <> "" Then
      ' With an empty user name no login is tried and the read goes on without one.
      If Not LoginPhd(phdObject, strConn, User, Pass, strErr) Then
        IsPHDRead = 6 : Exit Function
      End If
    End If
    '-----------------------------
    ' Set sample frequency (sekundy) 
    '-----------------------------      
    If Not NastavFrekvenci(phdObject, lngFreq, strErr) Then IsPHDRead = 7 : Exit Function

    '-----------------------------
    ' Set reduction method.
    '-----------------------------   
    If Not NastavMetodu(phdObject, "InterpolateRaw", strErr) Then IsPHDRead = 8 : Exit Function

    '----------------------------------------------
    ' Set sample frequency and offset for reduction.
    '----------------------------------------------   
    If Not NastavRedukci(phdObject, lngFreq, strROffset, 0, strErr) Then IsPHDRead = 9 : Exit Function

    '-----------------------------
    ' Add tag. PHD Server
    '----------------------------- 
    lbn = strTag.GetLowerBound(0)
    ubn = strTag.GetUpperBound(0)
    phdObject.RemoveAll()

    For i = lbn To ubn
      ' Any tag that cannot be added stops the whole read with code 10.
      If Not PridejTag(phdObject, strTag(i), "Average", strErr) Then IsPHDRead = 10 : Exit Function
    Next

    '----------------------------------
    ' Set start and end time.
    '----------------------------------
    If Not NastavCasy(phdObject, BegDate, EndDate, strErr) Then IsPHDRead = 11 : Exit Function


    '----------------------
    ' Fetch the data.
    '----------------------  
    phdObject.Fetch()
    ReDim dtmValX(0)
    ' The outputs are sized before any data is read: one row per tag and one column. For example,
    ' tags 0..2 give a 3 x 1 array.
    ReDim strArrY(ubn - lbn, 0)
    ReDim blnTagData(ubn - lbn)
    Try
      For RowID = lbn To ubn '
        ' Tags are read back by name, in the same order as the input array, so row RowID - lbn
        ' belongs to strTag(RowID).
        phdSeries = phdObject.Tags(strTag(RowID)) ' Get the appropriate tag object.
        strUnit = phdSeries.units
        ' Unpack the data.
        phdSeries.UnpackData(varData, varTime, varStatus)

        nUBnd = varData.GetUpperBound(0)
        LBnd = varData.GetLowerBound(0) + 1 - 1 ' Collect the array
        UBnd = varData.GetUpperBound(0) ' Collect the array
        '-----------------------------------------------
        ' Aloocate memory for the whole arrays
        '-----------------------------------------------  
        If RowID = lbn Then
          ReDim dtmValX(UBnd - LBnd)
          ReDim strArrY(ubn - lbn, UBnd - LBnd)
        End If

        blnTagData(RowID - lbn) = False
        For ColID = LBnd To UBnd
          DatMVal = varTime(ColID)
          strMVal = ""
          ' A sample with negative status leaves an empty cell, but its time is still stored.
          If CInt(varStatus(ColID)) >= 0 Then
            Try
              ' A missing sample comes back as the NullValue "" set in PridejTag. CDbl fails on
              ' it, and the swallowed error leaves the cell empty.
              strMVal = CDbl(varData(ColID)).ToString().Trim
            Catch
            End Try
            ' This flag is set once any sample whose status is not negative converts to a number.
            If strMVal <> "" Then blnTagData(RowID - lbn) = True
          End If
          ' Every tag rewrites the shared time axis at the same positions, so after the loop it
          ' holds the times of the last tag.
          dtmValX(ColID - LBnd) = DatMVal
          strArrY(RowID - lbn, ColID - LBnd) = strMVal
        Next ' ColID

      Next

    Catch
      ' Any failure while unpacking or filling the arrays gives return code 12. The arrays may
      ' then be partly filled.
      IsPHDRead = 12 : Exit Function
    End Try

    '----------------
    ' Destroy Obejct.      
    '----------------    
    If Not ZrusPhdObjekt(phdObject) Then IsPHDRead = 13 : Exit Function

    IsPHDRead = 0
  End Function

  '------------------------------------------------------
  ' Creates a new phd object.
  '------------------------------------------------------
  Public Function ZalozPhdObjekt(ByRef phdObject As Object, Optional ByRef strErr As String = "") As Boolean
    Try
      ' This is a late-bound COM object. If Visual PHD is not registered on the machine, creation
      ' fails and the error text goes back through strErr.
      phdObject = CreateObject("VisualPHD.Data")
      phdObject.UseRemoteAPI = True
      ZalozPhdObjekt = True
    Catch
      strErr = PopisBehoveChyby("ZalozPhdObjekt")
      Return False
    End Try
  End Function

  '------------------------------------------------------
  ' Destroy of PHD object 
  '------------------------------------------------------
  Public Function ZrusPhdObjekt(ByRef phdObject As Object) As Boolean
    Try
      ' This only clears the caller's reference. Logout is not called here.
      phdObject = Nothing
      Return True
    Catch
    End Try
  End Function

  '------------------------------------------------------    
  ' Set Host Name. Default value connects to the local machine.
  '------------------------------------------------------
  Public Function NastavHost(ByRef phdObject As Object, strConn As String, Optional ByRef strErr As String = "") As Boolean
    If phdObject Is Nothing Then Return False
    Try
      '  RAD_PHD PHD_Host
      phdObject.HostName = strConn
      strErr = ""
      Return True
    Catch
      strErr = PopisBehoveChyby("NastavHost")
      Return False
    End Try
  End Function

  '------------------------------------------------------    
  ' LogIn.
  ' This method needs to be called before querying the historian
  ' or when the Historian asks for  a valid login and password.
  '------------------------------------------------------
  Public Function LoginPhd(ByRef phdObject As Object, strConn As String, User As String, Pass As String,
                       Optional ByRef strErr As String = "") _
                  As Boolean
    If phdObject Is Nothing Then
      ' NastavHost rejects Nothing, so a missing object always ends here with False. The caller
      ' must create the object first.
      If Not NastavHost(phdObject, strConn, strErr) Then LoginPhd = False : Exit Function
    End If

    If phdObject Is Nothing Then Return False
    Try
      'RAD_PHD/PHD_Login
      phdObject.Login(User, Pass)
      Return True
    Catch
      strErr = PopisBehoveChyby("LoginPHD")
      Return False
    End Try
  End Function

  '------------------------------------------------------
  ' LogOut. 
  'Releases any resources associated with Visual PHD and 
  'should be called when the software component that 
  'uses the object is done with it. 
  ' its usage is not required, unless the Lifetime
  ' property has been set to a non-zero value.
  '------------------------------------------------------
  Public Function LogoutPhd(ByRef phdObject As Object, Optional ByRef strErr As String = "") As Boolean
    If phdObject Is Nothing Then Return False
    Try
      'RAD_PHD/PHD_Logout
      phdObject.Logout()
      Return True
    Catch
      strErr = PopisBehoveChyby("LogoutPHD")
      Return False
    End Try
  End Function

  '------------------------------------------------------    
  ' Changes in the SampleFrequency property cause a data fetch with new values.
  ' The DataSeries readonly-collection object will automatically be refilled
  ' with new data series objects for the new fetch cycle.
  '------------------------------------------------------
  Public Function NastavFrekvenci(ByRef phdObject As Object, lngFreq As Long, Optional ByRef strErr As String = "") As Boolean
    Try
      phdObject.SampleFrequency = lngFreq ' frekvence (sekund)
      NastavFrekvenci = True
    Catch
      strErr = PopisBehoveChyby("NastavFrekvenci")
      Return False
    End Try

  End Function

  '------------------------------------------------------    
  ' Which data points to retrieve (before, after, interpolated...) .
  '------------------------------------------------------
  Public Function NastavMetodu(ByRef phdObject As Object, strMethod As String, Optional ByRef strErr As String = "") As Boolean
    Try
      ' Possible values:
      '  sample
      '  previous
      '  next
      '  average
      '  total
      phdObject.SampleMethod = strMethod
      NastavMetodu = True
    Catch
      strErr = PopisBehoveChyby("NastavMetodu")
      Return False
    End Try

  End Function

  '------------------------------------------------------    
  ' Specifiy the reduction point frequency and offset.
  '------------------------------------------------------
  Public Function NastavRedukci _
                    (ByRef phdObject As Object, lngFreq As Long, strROffset As String, intConfid As Integer,
                     Optional ByRef strErr As String = "") _
                    As Boolean
    Try
      ' Frequency and Offset
      phdObject.ReductionFrequency = lngFreq
      phdObject.ReductionOffset = strROffset
      phdObject.UseSampleFrequency = False  ' Note that by default, UseSampleFrequency is True, indicating
      ' that Individual series may be set to values other than
      ' the global sample frequency when added via the
      ' DataSetSeriesAdd method. To use during Fetch, Ensure
      ' this flag is set to False.

      phdObject.MinimumConfidence = intConfid ' Pokusy do 1.9.2014  
      ' použital  0: nebere se ohled jestli data jsou dobrá 100: pouze dobrá data.
      NastavRedukci = True
    Catch
      strErr = PopisBehoveChyby("NastavRedukci")
      Return False
    End Try

  End Function

  '------------------------------------------------------    
  ' Add Tag. PHD Server
  '------------------------------------------------------
  Public Function PridejTag(ByRef phdObject As Object, strTagName As String, ReductionType As String, Optional ByRef strErr As String = "") As Boolean
    ' An empty reduction type falls back to "average".
    If ReductionType = "" Then ReductionType = "average"

    Try
      phdObject.Tags.Add(strTagName)
      ' Missing values come back as empty strings instead of a numeric placeholder.
      phdObject.Tags(strTagName).NullValue = ""
      phdObject.Tags(strTagName).ReductionType = ReductionType
      PridejTag = True
    Catch
      strErr = PopisBehoveChyby("PridejTag")
      Return False
    End Try

  End Function

  '------------------------------------------------------    
  ' Set start and end time.
  '------------------------------------------------------
  Public Function NastavCasy(ByRef phdObject As Object, BegDate As Date, EndDate As Date, Optional ByRef strErr As String = "") As Boolean
    Try
      ' the start and end times for the window of time to retrieve.
      phdObject.StartTime = BegDate ' ' cas od
      phdObject.EndTime = EndDate '   ' cas do
      NastavCasy = True
    Catch
      strErr = PopisBehoveChyby("NastavCasy")
      Return False
    End Try

  End Function

  '--------------------------------------------
  ' Vrací popis běhové chyby.
  ' Returns: a string.
  '--------------------------------------------
  Public Function PopisBehoveChyby(strProcedura As String) As String
    Dim str1 As String

    str1 = "[" & strProcedura & "]" & vbCrLf
    ' This reads the global Err object, so it must be called inside the Catch before another error
    ' replaces it. Output looks like "[NastavHost]", a line break, then "#<number> -
    ' <description>".
    str1 = str1 & "#" & Err.Number.ToString & " - " & Err.Description

    Return str1
  End Function

  '--------------------------------------------
  ' Naplní TagList jmény tagů PHD serveru.
  ' Returns: číslo chyby (0 = OK).
  '--------------------------------------------
  Public Function ListPHDServerTags(Idx As Integer, ByRef TagList() As String) As Integer
    On Error GoTo RET1
    Dim Items, Item, PHDObject As Object, strErr As String
    Dim i, nErr As Long, N As Long
    Dim Error_Check As Object, strName As String

    strErr = "ListPHDServerTags"
    ' The caller always gets at least a one-element array, even when no names are found.
    ReDim TagList(0)

    PHDObject = src.Obj(Idx)

    Items = PHDObject.tags
    nErr = 0

    N = Items.Count
    ' The PHD tag collection is indexed from 1.
    For i = 1 To N
      Item = Items(i)
      Error_Check = Item.CheckError
      ' Only tags whose CheckError is not DBNull are listed, and nErr counts them.
      If Not IsDBNull(Error_Check) Then
        nErr = nErr + 1
        ReDim Preserve TagList(nErr - 1)
        TagList(nErr - 1) = Trim(Item.tagname)
        ' Null characters in the name are stripped.
        TagList(nErr - 1) = MinusChar(TagList(nErr - 1), vbNullChar)
      End If
    Next
    CloseObject(Item)
    CloseObject(Items)
    CloseObject(PHDObject)

    ' When nothing was collected, the list stays as a single empty element and the result is 0.
    If nErr = 0 Then ListPHDServerTags = 0 : Exit Function
    SortAndOrderVector(0, TagList)

RET1:
    If Err.Number <> 0 Then SaveDebug(Err.Number & " - " & Err.Description & ": " & strErr)
    ' On the normal path Err.Number is 0. After an error, it is logged and its number is returned.
    ListPHDServerTags = Err.Number
  End Function

  '------------------------------------------------------------------------
  ' Cíl: ENG:
  ' Returns a string value of tag value from OPC Server.
  ' If Error or value is not OK then returns the blank (empty string).
  ' Note: Proměnná DTM2 je čas konce pro AGR_FUN = "AVG" Pokud je LAST tak konec DelTime
  '       Proměnná strError není nastavena na ""
  '------------------------------------------------------------------------
  Public Sub ReadOPCServerVal(Idx As Integer, strTag As String, DTM2 As Date, blnLastVal As Boolean,
                                   AgrFun As String, ByRef strMVal As String, ByRef blnSuccess As Boolean)
    On Error GoTo RET1

    strMVal = "" : blnSuccess = False

    ' Only format 0 is read. Other formats beep and return with blnSuccess False.
    If src.FMT(Idx) = SF_NARROW Then
      If Not blnLastVal Then
        If Not IsOPCValueRead(Idx, strTag, DTM2, AgrFun, strMVal) Then Exit Sub
      Else
        ' When blnLastVal is set, the LAST read is used and AgrFun is ignored.
        If Not IsOPCValueRead(Idx, strTag, DTM2, "LAST", strMVal) Then Exit Sub
      End If
      '----------------------------------------------------------------------------------------------------
    Else ' = DATA_MDB, = DATA_DS
      ErrBeep() : ErrBeep() : ErrBeep() : Exit Sub
    End If

    blnSuccess = (strMVal <> "")

RET1:
  End Sub

  '----------------------------------------------------
  ' Finds out goodtime for last trend (find gooodtime) string
  '
  ' Note: Proměnná DTM2 je čas konce pro AGR_FUN = "AVG" Pokud je LAST tak konec DelTime
  '       Proměnná strError není nastavena na ""
  '----------------------------------------------------
  Public Function IsOPCValueRead(IdxS As Integer, strTag As String,
                                 DTM2 As Date,
                                 AgrFun As String, ByRef strMVal As String) As Boolean

    On Error GoTo RET1
    Dim DTM1 As Date
    Dim strError As String
    Dim RetVal As Integer
    Dim Item As GBHDAAutomation.OPCHDAItem

    strError = "" : strMVal = ""

    If Trim(strTag) = "" Then Return False

    ' A connection is opened only when no server object is stored for this index yet.
    If IsNothing(src.Obj(IdxS)) Then
      If Not IsValidOPCServer(Nothing, IdxS, strError) Then Return False
    End If

    OPC.HDAServer = src.Obj(IdxS) ' Connection was successful.
    ' The OPC globals are shared between calls, so the previous item handle is released before a
    ' new item is requested.
    RetVal = ReleaseHDAItemHandle(OPC.HDAServer)
    OPC.ItemHandle = -1 ' Necessary for unsigned short phlItem
    Item = GetHDAItem(OPC.HDAServer, strTag, 1, OPC.ItemHandle)
    OPC.ServerHandle = Item.ServerHandle

    ' https://www.grouptec.net/Docs/GBHDAAutomation__ReadHDARaw.html
    ' Reads raw data on the basis of sampling, with or without boundary values. 
    ' This method is supported only for servers that have the HDA_READRAW bit 
    ' set in the OPCHDAServerDescription.Capabilities property.
    ' Retuns only one value

    If AgrFun <> "LAST" Then
      ' Other aggregates read from GetBegDtm(DTM2) up to DTM2.
      DTM1 = GetBegDtm(DTM2)
    Else
      ' LAST reads a one-second window ending at DTM2. For example, DTM2 = 10:00:00 reads 09:59:59
      ' to 10:00:00.
      DTM1 = DateAdd("S", -1, DTM2)
    End If
    strMVal = RetrieveOPCValue(OPC.HDAServer, IdxS, strTag, DTM1, DTM2, "", "")

RET1:
    If Err.Number <> 0 Then MsgBox(" " & Err.Description, vbCritical, "IsOPCValueRead")
    ' Any error shows a message box and returns False. A clean run returns True even when no value
    ' came back, so callers test strMVal.
    Return Err.Number = 0
  End Function

  '------------------------------------------------------------------------
  ' Cíl: ENG: Returns the unit of a tag from OPC Server. If Error or unit is not OK then
  '           Returns the string (empty).
  '------------------------------------------------------------------------
  Public Sub ReadOPCServerUnit(IdxS As Integer, strTag As String,
                                    ByRef strMUnit As String, ByRef blnSuccess As Boolean)
    Dim RetVal As Integer, Item As GBHDAAutomation.OPCHDAItem
    Dim Values() As GBHDAAutomation.OPCHDAHistory, Errors() As Integer
    Dim strError As String
    Dim iaAttrIDs() As Integer
    Dim strMStrVal As String, dtmMDateVal As Date

    strError = "" : strMUnit = "" : blnSuccess = False


    If Trim(strTag) = "" Then Exit Sub

    If src.Obj(IdxS) Is Nothing Then ' Pokud neexistuje připoj
      If Not IsValidOPCServer(Nothing, IdxS, strError) Then Exit Sub
    End If

    OPC.HDAServer = src.Obj(IdxS) ' Connection was successful.
    RetVal = ReleaseHDAItemHandle(OPC.HDAServer)
    OPC.ItemHandle = -1 ' Necessary for unsigned short phlItem

    Item = GetHDAItem(OPC.HDAServer, strTag, 1, OPC.ItemHandle)
    ' The item cannot be resolved for this tag, so the routine returns with an empty unit and
    ' failure.
    If Item Is Nothing Then
      Exit Sub
    End If
    OPC.ServerHandle = Item.ServerHandle

    '----------------------------------------
    '    Support only for Unit attribute 
    'dtmbr_helplib_ServerRef_con.htm
    '----------------------------------------
    '' Vrací jen pro Unit, value, a time (Item Browser: items2.opa)
    Const cMaxAttIds As Integer = 4
    Values = New GBHDAAutomation.OPCHDAHistory() {}
    Dim ServerErr() As Integer = New Integer() {}

    ' Slot 0 stays 0. Attribute IDs 1 to 3 are placed in slots 1 to 3.
    ReDim iaAttrIDs(0 To cMaxAttIds - 1)
    iaAttrIDs(1) = 1 ' sUnit = "1"          ' fano_tech_procinfo
    iaAttrIDs(2) = 2 '    StartTime = "2"  ' starttime
    iaAttrIDs(3) = 3 ' EndTime = "3"       ' endtime

    ' Values(0) nobsahovalo žádné informace
    ' ItemValueID: 65537
    ' Values(1) = Values.Item((1)).DataValue;  vrácená hodnota  "F"     Object
    ' ItemValueID: 2                           Integer
    ' Values(2) = Values.Item((2)).DataValue;  vrácená hodnota  "" řetězec ""
    ' ItemValueID: Integer                     Integer
    ' StartTime Ve tvaru DateTime
    ' Values(4) = Values.Item((3)).DataValue   vrácená hodnota  ""
    ' ItemValueID 3                            Integer

    Try
      ' NOW and -1Y are OPC HDA relative times, where -1Y means one year back. A failure here is
      ' only recorded in strError.
      Call ReadHDAAttributes(OPC.HDAServer, "NOW", "-1Y", iaAttrIDs, Values, ServerErr)
    Catch ex As Exception
      strError = ex.Message
    End Try
    If Values IsNot Nothing AndAlso Values.Length > 3 AndAlso Not IsNothing(Values(3)) Then
      Try
        strMUnit = CStr(Values(3).Item(1).DataValue) ' item did not work but ItemValue (1) worked
      Catch ex As Exception
        strError = ex.Message
      End Try
    End If

    If Values IsNot Nothing AndAlso Values.Length > 2 AndAlso Not IsNothing(Values(2)) Then
      strMStrVal = CStr(Values(2).Item(1).DataValue)
    End If

    If IsArrayOK(ServerErr) Then
      If UBound(ServerErr) > 0 Then
        Dim strDescriptErroCode As String = GetErrorCode(ServerErr(1))
      End If
    End If

    blnSuccess = (strMUnit <> "")
  End Sub

  '------------------------------------------------------------------------
  ' Cíl: ENG: Returns the unit of a tag from IP21 Server. If Error or unit is not OK then 
  '           Returns the blank (string empty).
  '------------------------------------------------------------------------

  Public Sub ReadIP21ServerUnit(Idx As Integer, strTag As String,
                                     ByRef strMUnit As String, ByRef blnSuccess As Boolean)
    Dim strError As String
    Dim strMStrVal As String, dtmMDateVal As Date

    strError = "" : strMUnit = "" : blnSuccess = False

    If Trim(strTag) = "" Then Exit Sub

    If Not IsValidIP21Server(Nothing, Idx, strError) Then Exit Sub
    ErrBeep()

    '---------------------------------------------------------------------
    blnSuccess = (strMUnit <> "")
  End Sub ' ReadIP21ServerUnit

  '------------------------------------------------------------------------
  ' Cíl: ENG: Returns the unit of a tag from LIMS Server. If Error or unit is not OK then 
  '           Returns the blank (string empty).
  '------------------------------------------------------------------------
  Public Sub ReadLIMSServerUnit(Idx As Integer, strTag As String,
                                     ByRef strMUnit As String, ByRef blnSuccess As Boolean)
    Dim strError As String
    Dim strMStrVal As String, dtmMDateVal As Date

    strError = "" : strMUnit = "" : blnSuccess = False

    If Trim(strTag) = "" Then Exit Sub

    If Not IsValidLIMSServer(Nothing, Idx, strError) Then Exit Sub
    ErrBeep()

    '---------------------------------------------------------------------
    blnSuccess = (strMUnit <> "")
  End Sub ' ReadLIMSServerUnit

  '------------------------------------------------------------------------
  ' Cíl: Returns a string value of tag value from IP21 Server. 
  ' If Error or value is not OK, then it returns the blank (an empty string)
  '------------------------------------------------------------------------
  Public Sub ReadIP21ServerVal(Idx As Integer, strTag As String, DTM2 As Date,
                              blnLastVal As Boolean, AgrFun As String, ByRef strMVal As String,
                              ByRef blnSuccess As Boolean)
    On Error GoTo RET1
    Dim strError As String = "", strExcel As String
    strMVal = "" : blnSuccess = False

    ' The IP21 connection is checked again on every read. If the check fails, the routine leaves
    ' with an empty value.
    If Not IsValidIP21Server(Nothing, Idx, strError) Then Exit Sub

    If src.FMT(Idx) = SF_NARROW Then
      strExcel = GetIP21ServerCommonMValSQL(Idx, strTag, DTM2, blnLastVal, AgrFun)
      ' The command text is built for this tag and time, then run on the OLE connection stored for
      ' the index.
      ' The query gives name, ts and avg: the value is the third column.
      Dim Row() As String = Nothing
      ReadSingleRow(src.Ole(Idx), strExcel, Row, blnSuccess)
      If Row IsNot Nothing AndAlso UBound(Row) >= 2 Then strMVal = Row(2)
      '----------------------------------------------------------------------------------------------------
    Else ' = DATA_MDB, = DATA_DS
      ErrBeep() : ErrBeep() : ErrBeep() : Exit Sub
    End If
    ' Success is recomputed from a non-empty value and replaces the flag returned by
    ' RetrieveStrValue.
    blnSuccess = (strMVal <> "")
    blnSuccess = (strMVal <> "")

' Runtime errors jump here and leave blnSuccess False.
RET1:
  End Sub

  '------------------------------------------------------------------------
  ' Cíl: ENG: Returns a string value of tag value from LIMS Server. If Error or value is not OK then 
  '           Returns the blank (string empty).
  ' Note: Proměnná DTM2 je čas konce pro AGR_FUN = "AVG" Pokud je LAST tak konec DelTime
  '       Proměnná strError není nastavena na ""
  '------------------------------------------------------------------------
  Public Sub ReadLIMSServerVal(Idx As Integer, strTag As String,
                            DTM2 As Date, blnLastVal As Boolean, AgrFun As String,
                            ByRef strMVal As String, ByRef blnSuccess As Boolean)
    On Error GoTo RET1

    strMVal = "" : blnSuccess = False

    ' Only format 0 is read. Other formats beep and return with blnSuccess False.
    If src.FMT(Idx) = SF_NARROW Then
      If Not blnLastVal Then
        If Not IsLIMSValueRead(Idx, strTag, DTM2, AgrFun, strMVal) Then Exit Sub
      Else
        ' When blnLastVal is set, the LAST read is used and AgrFun is ignored.
        If Not IsLIMSValueRead(Idx, strTag, DTM2, "LAST", strMVal) Then Exit Sub
      End If
      '----------------------------------------------------------------------------------------------------
    Else ' = DATA_MDB, = DATA_DS
      ErrBeep() : ErrBeep() : ErrBeep() : Exit Sub
    End If

    blnSuccess = (strMVal <> "")

RET1:
  End Sub ' ReadLIMSServerVal

End Module
End Namespace
