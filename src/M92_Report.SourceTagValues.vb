' Builds report values for one tag of a data source over a run of days, either daily or hourly.
' GetSrcValuesForTag is the entry point: it splits a compound tag on "|", fetches each part
' through GetSrcValuesForTag2, combines two parts with MultiplyArrays, and passes the resulting
' grid to GetRecValues2. GetSrcValueArrayForTag fills a grid with three rows (date, hour, value)
' by querying IsValueImported per day or per hour. For formatted sources it uses
' GetHourlyValuesCpt to reduce sub-hourly readings to 24 hourly values. src.FMT and src.BASIS
' choose the query path, and the shared BDT.BalStep is changed while querying and restored
' afterwards.
Namespace Torlafen.Net
Partial Module M92_Report


Public Function GetSrcValuesForTag(ByVal SrcIdx As Integer, ByVal strTag As String,
                                   ByVal AgrFun As String, _
                                   ByVal blnLastVal As Boolean, ByVal BegDate As Date,
                                   ByVal DayCount As Integer,
                                   ByVal blnDaySum As Boolean, ByVal blnHourly As Boolean) As String()

Dim strValues() As String
Dim blnSuccess As Boolean
Dim dblLimit2 As Double
Dim strRelat2 As String
Dim Tag1 As String
Dim Tag2 As String
Dim saTags1(,) As String
Dim saTags2(,) As String
Dim saTags(,) As String


strRelat2 = ""
Tag1 = ""
Tag2 = ""
ReDim saTags(-1, -1)
ReDim saTags1(-1, -1)
ReDim saTags2(-1, -1)
ReDim strValues(-1)
' The result starts as an empty array, so every early exit through ExitSub returns no values
' rather than Nothing.
GetSrcValuesForTag = strValues


' In last-value mode on a BASIS 0 source the start moves back one day, and the shifted date is
' used both for fetching and for GetRecValues2.
If blnLastVal Then
  If src.BASIS(SrcIdx) = 0 Then
    BegDate = DateAdd("d", -1, BegDate)
  End If
End If


' SplitText fills Tag1, Tag2, the relation and the limit from strTag. The tag is handled as a pair
' only when both tags come back non-empty.
SplitText("|", strTag, Tag1, Tag2, strRelat2, dblLimit2)
If (Tag1 <> "") And (Tag2 <> "") Then
  ' Both parts are fetched with the same options; if either fails, the whole tag is abandoned and
  ' the empty array is returned.
  saTags1 = GetSrcValuesForTag2(SrcIdx, Tag1, AgrFun, blnLastVal, BegDate, DayCount, blnDaySum, blnHourly, blnSuccess)
  If blnSuccess = False Then
    GoTo ExitSub
  End If
  
  saTags2 = GetSrcValuesForTag2(SrcIdx, Tag2, AgrFun, blnLastVal, BegDate, DayCount, blnDaySum, blnHourly, blnSuccess)
  If blnSuccess = False Then
    GoTo ExitSub
  End If
  
  saTags = MultiplyArrays(saTags1, saTags2, strRelat2, dblLimit2)
Else
  ' A plain tag, or a "|" string missing one side, is fetched whole under strTag.
  saTags = GetSrcValuesForTag2(SrcIdx, strTag, AgrFun, blnLastVal, BegDate, DayCount, blnDaySum, blnHourly, blnSuccess)
  If blnSuccess = False Then
    GetSrcValuesForTag = strValues
    GoTo ExitSub
  End If
End If


strValues = GetRecValues2(BegDate, DayCount, blnHourly, saTags)

GetSrcValuesForTag = strValues

ExitSub:
End Function


''' <summary>
''' Wraps the grid fetch. When daily sums are requested and IsUnitRead reports a unit for the tag,
''' the grid is passed through UpdateValArray with that unit. On failure the function value is left
''' unassigned, so callers test blnSuccess rather than the result.
''' </summary>
Public Function GetSrcValuesForTag2(ByVal SrcIdx As Integer, ByVal strTag As String, ByVal AgrFun As String,
                                    ByVal blnLastVal As Boolean, ByVal BegDate As Date,
                                    ByVal DayCount As Integer, ByVal blnDaySum As Boolean,
                                    ByVal blnHourly As Boolean,
                                    ByRef blnSuccess As Boolean) As String(,)

Dim sUnit1 As String
Dim saTags(,) As String


sUnit1 = ""
ReDim saTags(-1, -1)

saTags = GetSrcValueArrayForTag(SrcIdx, strTag, AgrFun, blnLastVal, BegDate, _
                                DayCount, blnHourly, blnSuccess)
If blnSuccess = False Then
Else
  If blnDaySum = True Then
    If IsUnitRead(SrcIdx, strTag, sUnit1) = True Then
      UpdateValArray(sUnit1, saTags)
    End If
  End If
  
  GetSrcValuesForTag2 = saTags
End If


End Function


''' <summary>
''' Returns a grid whose row 0 is the date, row 1 the hour as text and row 2 the value, with one
''' column per day or per hour. blnSuccess becomes True once any slot receives data; slots without
''' data keep no value.
''' </summary>
Public Function GetSrcValueArrayForTag(ByVal SrcIdx As Integer, ByVal strTag As String, ByVal AgrFun As String,
                                       ByVal blnLastVal As Boolean, ByVal BegDate As Date, ByVal DayCount As Integer,
                                       ByVal blnHourly As Boolean, ByRef blnSuccess As Boolean) As String(,)

Dim DayIdx As Integer
Dim HourIdx As Integer
Dim ArrIdx As Integer
Dim BalStepOrig As Integer
Dim blnDataIn As Boolean
Dim LastDate As Date
Dim TagDate As Date
Dim NextDate As Date
Dim sVal As String
Dim dblVal As Double
Dim sHour() As String
Dim saTags(,) As String


sVal = ""
ReDim sHour(-1)
ReDim saTags(-1, -1)


blnSuccess = False

' A zero day count returns at once with blnSuccess False.
If DayCount = 0 Then GoTo ExitSub


' Hourly output from a formatted source (FMT > 0) needs a sub-daily BASIS, so BASIS 0 gives up
' here.
If (blnHourly = True) And (src.FMT(SrcIdx) > 0) Then
  If (src.BASIS(SrcIdx) = 0) Then GoTo ExitSub
End If


' BDT.BalStep is shared state overwritten for each query below, so its value is kept and restored
' at the end.
BalStepOrig = BDT.BalStep

If blnHourly = False Then
  ' Example: DayCount 3 gives 3 columns for daily output, or 72 for hourly.
  ReDim saTags(2, DayCount - 1)
Else
  ReDim saTags(2, DayCount * 24 - 1)
End If


' This daily loop exits at once in hourly mode, and the hourly loop below does the reverse.
For DayIdx = 1 To DayCount
  If blnHourly = True Then
    Exit For
  End If

  ' AgrFun is ByVal, so the AVG default affects only this call.
  If AgrFun = "" And blnLastVal = False Then AgrFun = "AVG"
  LastDate = DateAdd("d", DayIdx - 1, BegDate)
  ArrIdx = DayIdx - 1
  saTags(0, ArrIdx) = LastDate
  saTags(1, ArrIdx) = "0"
  If src.FMT(SrcIdx) = 0 Then
    BDT.BalStep = 1440
    ' Each day is queried at the following midnight, the end of that day's period. FMT 0 sources
    ' use a step of 1440 minutes.
    TagDate = DateAdd("d", 1, LastDate)
    blnDataIn = IsValueImported(SrcIdx, strTag, TagDate, blnLastVal,
                                False, AgrFun, sVal)
  Else
    TagDate = DateAdd("d", 1, LastDate)
    blnDataIn = IsValueImported(SrcIdx, strTag, TagDate,
                                blnLastVal, ((src.BASIS(SrcIdx)) > 0), AgrFun, sVal, sHour)
  End If
  If blnDataIn = True Then
    If IsAppDbl(sVal, dblVal) = True Then
      saTags(2, ArrIdx) = CStr(dblVal)
    Else
      saTags(2, ArrIdx) = sVal
    End If
    blnSuccess = True
  End If
Next DayIdx


For DayIdx = 1 To DayCount
  If blnHourly = False Then Exit For
  
  If src.FMT(SrcIdx) = 0 Then
    If AgrFun = "" And blnLastVal = False Then AgrFun = "AVG"
    LastDate = DateAdd("d", DayIdx - 1, BegDate)
    For HourIdx = 1 To 24
      TagDate = DateAdd("h", HourIdx, LastDate)
      ' Example: day 2, hour 1 gives (1*24)+1-1 = 24, the first column of the second day. TagDate
      ' is the end of that hour, while row 1 stores its starting hour 0.
      ArrIdx = ((DayIdx - 1) * 24) + HourIdx - 1
      saTags(0, ArrIdx) = LastDate
      saTags(1, ArrIdx) = Trim(Str(HourIdx - 1))
      BDT.BalStep = 60
      blnDataIn = IsValueImported(SrcIdx, strTag, TagDate, blnLastVal, False, AgrFun, sVal)
      If blnDataIn Then
        If IsAppDbl(sVal, dblVal) = True Then
          saTags(2, ArrIdx) = CStr(dblVal)
        Else
          saTags(2, ArrIdx) = sVal
        End If
        blnSuccess = True
      End If
    Next HourIdx
    
  Else
    LastDate = DateAdd("d", DayIdx - 1, BegDate)
    NextDate = DateAdd("d", 1, LastDate)
    ' FMT > 0 sources are queried once per day. sHour receives that day's raw readings, which
    ' GetHourlyValuesCpt folds into 24 hourly strings using AgrFun, or LAST in last-value mode.
    blnDataIn = IsValueImported(SrcIdx, strTag, NextDate,
                                blnLastVal, ((src.BASIS(SrcIdx)) > 0), AgrFun, sVal, sHour)

    If blnLastVal Then AgrFun = "LAST"
    sHour = GetHourlyValuesCpt(SrcIdx, AgrFun, sHour)
    
    ' If the reduction yields no array, that day's 24 columns stay empty in every row.
    If IsArrayOK(sHour) = True Then
      For HourIdx = 1 To 24
        NextDate = LastDate.AddHours(HourIdx)
        ArrIdx = ((DayIdx - 1) * 24) + HourIdx - 1
        saTags(0, ArrIdx) = LastDate
        saTags(1, ArrIdx) = Trim(Str(HourIdx - 1))
        sVal = sHour(HourIdx - 1)
        If IsNothing(sVal) = True Then sVal = ""
        If IsAppDbl(sVal, dblVal) Then
          saTags(2, ArrIdx) = CStr(dblVal)
        Else
          saTags(2, ArrIdx) = sVal
        End If
        ' Success is set for each hour here, even when the hourly string is blank.
        blnSuccess = True
      Next HourIdx
    End If

  End If


Next DayIdx

' The early exits above happen before BalStep is changed, so no path leaves it modified.
BDT.BalStep = BalStepOrig

GetSrcValueArrayForTag = saTags

ExitSub:
End Function


''' <summary>
''' Reduces one day's readings to 24 hourly strings according to BASIS: 1 expects 24 values, 2
''' expects 48 and 4 expects 240, while 0 and 3 collect nothing. A negative SrcIdx or a non-array
''' input leaves the result Nothing.
''' </summary>
Public Function GetHourlyValuesCpt(ByVal SrcIdx As Integer, AgrFun As String, vntMVal As Object) As String()

Dim ItemIdx2 As Integer
Dim HourIdx As Integer
Dim ItemIdx3 As Integer
Dim blnMOK As Boolean
Dim AvgTemp As Double
Dim AvgCount() As Integer
Dim sHrLogItem() As String
Dim dblMaxOrg() As Double
Dim dblMinOrg() As Double
Dim dblSumOrg() As Double
Dim dblLastVal2() As Double


If SrcIdx < 0 Then GoTo ExitSub

If Not IsArrayOK(vntMVal) Then GoTo ExitSub

ReDim dblSumOrg(24 - 1)
ReDim dblMaxOrg(24 - 1)
ReDim dblMinOrg(24 - 1)
ReDim dblLastVal2(24 - 1)
ReDim AvgCount(24 - 1)
ReDim sHrLogItem(24 - 1)


blnMOK = False

Select Case src.BASIS(SrcIdx)
  Case 0
  
  Case 1    'Hourly Data
    ' vntMVal is passed ByVal by default, so ReDim Preserve resizes only the local copy to the
    ' expected count. Entries that IsAppDbl cannot parse are skipped.
    ReDim Preserve vntMVal(24 - 1)
    For ItemIdx2 = 1 To 24
      If IsAppDbl(CStr(vntMVal(ItemIdx2 - 1)), AvgTemp) = True Then
        HourIdx = ItemIdx2 - 1
        dblSumOrg(HourIdx) = dblSumOrg(HourIdx) + AvgTemp
        dblLastVal2(HourIdx) = AvgTemp
        If AvgCount(HourIdx) = 0 Then
          dblMaxOrg(HourIdx) = AvgTemp
          dblMinOrg(HourIdx) = AvgTemp
        End If
        If dblMaxOrg(HourIdx) < AvgTemp Then dblMaxOrg(HourIdx) = AvgTemp
        If dblMinOrg(HourIdx) > AvgTemp Then dblMinOrg(HourIdx) = AvgTemp
        AvgCount(HourIdx) = AvgCount(HourIdx) + 1
        blnMOK = True
      End If
    Next ItemIdx2
    
  Case 2    'Half Hourly
    ReDim Preserve vntMVal(48 - 1)
    For ItemIdx2 = 1 To 48
      If IsAppDbl(CStr(vntMVal(ItemIdx2 - 1)), AvgTemp) = True Then
        ' Example: half-hour item 48 maps to 47\2 = hour 23.
        HourIdx = (ItemIdx2 - 1) \ 2
        dblSumOrg(HourIdx) = dblSumOrg(HourIdx) + AvgTemp
        dblLastVal2(HourIdx) = AvgTemp
        ' The first parsed value of an hour seeds both its max and its min.
        If AvgCount(HourIdx) = 0 Then
          dblMaxOrg(HourIdx) = AvgTemp
          dblMinOrg(HourIdx) = AvgTemp
        End If
        If dblMaxOrg(HourIdx) < AvgTemp Then dblMaxOrg(HourIdx) = AvgTemp
        If dblMinOrg(HourIdx) > AvgTemp Then dblMinOrg(HourIdx) = AvgTemp
        AvgCount(HourIdx) = AvgCount(HourIdx) + 1
        blnMOK = True
      End If
    Next ItemIdx2
        
  Case 3
    ErrBeep()
    
  Case 4  'Tenth Hourly Data
    ReDim Preserve vntMVal(240 - 1)
    For ItemIdx2 = 1 To 240
      If IsAppDbl(CStr(vntMVal(ItemIdx2 - 1)), AvgTemp) = True Then
        ' Example: item 37 gives 36\10 = 3, so tenth-hour items 31 to 40 fall in hour 3.
        HourIdx = (ItemIdx2 - 1) \ 10
        dblSumOrg(HourIdx) = dblSumOrg(HourIdx) + AvgTemp
        dblLastVal2(HourIdx) = AvgTemp
        If AvgCount(HourIdx) = 0 Then
          dblMaxOrg(HourIdx) = AvgTemp
          dblMinOrg(HourIdx) = AvgTemp
        End If
        If dblMaxOrg(HourIdx) < AvgTemp Then dblMaxOrg(HourIdx) = AvgTemp
        If dblMinOrg(HourIdx) > AvgTemp Then dblMinOrg(HourIdx) = AvgTemp
        AvgCount(HourIdx) = AvgCount(HourIdx) + 1
        blnMOK = True
      End If
    Next ItemIdx2
    
End Select


' Hours with no parsed reading stay unset. LAST is the latest reading in input order, and an
' unknown or empty AgrFun falls back to the average.
If blnMOK = True Then
  For ItemIdx3 = 0 To UBound(AvgCount)
    If AvgCount(ItemIdx3) > 0 Then
      Select Case AgrFun
        Case "AVG"
          sHrLogItem(ItemIdx3) = CStr(dblSumOrg(ItemIdx3) / AvgCount(ItemIdx3))
        Case "MAX"
          sHrLogItem(ItemIdx3) = CStr(dblMaxOrg(ItemIdx3))

        Case "MIN"
          sHrLogItem(ItemIdx3) = CStr(dblMinOrg(ItemIdx3))

        Case "SUM"
            sHrLogItem(ItemIdx3) = CStr(dblSumOrg(ItemIdx3))

        Case "LAST"
          sHrLogItem(ItemIdx3) = CStr(dblLastVal2(ItemIdx3))
                      
        Case Else
          sHrLogItem(ItemIdx3) = CStr(dblSumOrg(ItemIdx3) / AvgCount(ItemIdx3))
      End Select
    End If

  Next ItemIdx3
End If


GetHourlyValuesCpt = sHrLogItem

ExitSub:
End Function


End Module
End Namespace
