Imports Microsoft.VisualBasic.FileIO

Namespace Torlafen.Net
 Partial Module M92_Report

    Public Sub CompareValues(iCell As Integer, DayLen As Integer)

      Dim ResValue As Double

        If iCell < 1 Then Exit Sub
        If G_RepDay > G_StockDayCum Then Exit Sub

        ' DayLen must be non-zero. Dividing a Double by zero gives Infinity or NaN rather than an
        ' error.
        ResValue = RFR(iCell).Dbl / DayLen              ' Average value

        Select Case RFR(iCell).FN
            Case "RPS", "RPSV"                         '----- rainy-day precipitation volume
          If RFR(iCell).Type <> "D" Then CalculateSum(iCell, ResValue, DayLen)

            Case "RSK", "RSKV"
          If RFR(iCell).Type <> "D" Then CalculateSum(iCell, ResValue, DayLen)

            Case "RDA", "RDAV", "RDS", "RDSV", _
                 "RDX", "RDXV", "RDN", "RDNV", "RK", "RKV", "RSO", "RSOV", _
                 "RSC1", "RSC1V", "RSC", "RSCV"
                ' These functions take the raw Dbl as text, with no averaging or accumulation.
                RFR(iCell).str = Trim(Str(RFR(iCell).Dbl))

            Case "RPA", "RPAV"
                CalculateSum(iCell, ResValue, DayLen)
            Case "RPX", "RPXV"
                CalculateLim(iCell, ResValue, 1)
            Case "RPN", "RPNV"
                CalculateLim(iCell, ResValue, -1)
        End Select
    End Sub


    ''' <summary>
    ''' Stores the average times DayLen, which is the original total. For example, Dbl 48 with
    ''' DayLen 24 gives ResValue 2 and adds 48. The cell is accumulated only while Attr is blank.
    ''' </summary>
    Public Sub CalculateSum(iCell As Integer, ResValue As Double, DayLen As Integer)
        If Trim(RFR(iCell).Attr) = "" Then
            If Trim(RFR(iCell).str) = "" Then
                ' create summary (of average value for each hour)
                RFR(iCell).str = Trim(Str(ResValue * DayLen))
                RFR(iCell).Count = DayLen
            Else
                ' Add average value (of each hour) to summary
                RFR(iCell).str = Trim(Str(Val(RFR(iCell).str) + ResValue * DayLen))
                RFR(iCell).Count += DayLen
            End If
        End If
            ' Dbl is cleared even when Attr was already set, so a value reaching a marked cell is
            ' dropped.
            RFR(iCell).Attr = "E"
            RFR(iCell).Dbl = 0

    End Sub

    ''' <summary>
    ''' MaxSgn 1 keeps the larger value and -1 the smaller one. For example, with -1, a stored 5
    ''' against 7 stays 5.
    ''' </summary>
    Public Sub CalculateLim(iCell As Integer, ResValue As Double, MaxSgn As Integer)

        ' Best Value : Max am Tag oder Min am Tag, und entsprechend Min/Max über die Zeit
        ' Der ganze Tag bekommt alle Details vom Worst time

        MaxSgn = Math.Sign(MaxSgn)
        ' Math.Sign reduces any positive or negative factor to 1 or -1. Zero leaves the cell
        ' untouched.
        If MaxSgn = 0 Then Exit Sub

        If Trim(RFR(iCell).Attr) = "" Then
            If Trim(RFR(iCell).str) = "" Then           ' first time
                RFR(iCell).str = Trim(Str(ResValue))
            ElseIf MaxSgn * Val(RFR(iCell).str) < MaxSgn * ResValue Then
                RFR(iCell).str = Trim(Str(ResValue))
            End If
        End If

        RFR(iCell).Attr = "E"
        RFR(iCell).Dbl = 0
        ' Count is always reset to 1, since a limit stands for a single value.
        RFR(iCell).Count = 1
    End Sub

    Public Function UsedFunction_TH(ByVal TheFunction As String, _
                               ByVal intRepDay As Integer, _
                               Optional ByVal HourlyFn As Boolean = False) As Boolean

        ' Read the function of the selected report cell.
        ' Determine the settings HourlyFn = True , it has to handle the Parts of Days.
        ' Return should TheFunction hourly read.

        ' Return False, the standard reading routine applied to daily data
        ' Return True, if it needs the hourly reading.

        ' 24/2/2003: Introducing RR24

        Dim Actual_Fn As String

        HourlyFn = False

        ' basic Functions
        Actual_Fn = UCase(Trim(TheFunction))
        Select Case Actual_Fn
            Case "NP", "NP1"
                ' perhaps later, for partitioning
                HourlyFn = True
                If intRepDay <= G_PeriodLen + 1 Then _
                UsedFunction_TH = True

            Case "RK", "RKV"
                HourlyFn = True
                ' RK is read hourly only on report days 1 and 2.
                If intRepDay = 1 Or intRepDay = 2 Then UsedFunction_TH = True

            Case "RSK", "RSKV", _
                  "SRK", "SRKV", "-SRK", "-SRKV", _
                  "RRK", "RRKV", "-RRK", "-RRKV"
                HourlyFn = True
                If intRepDay <= G_PeriodLen + 1 Then _
                UsedFunction_TH = True

            Case "RR24", "RR24V", _
                  "SR24", "SR24V", "-RR24", "-RR24V", "-SR24", "-SR24V"
                HourlyFn = True
                ' The RR24 family is read hourly only on day 1.
                UsedFunction_TH = intRepDay = 1

        End Select
    End Function

    Public Function HourlyCumul(ByVal SourceChr As String, ByVal PathIdx As Integer, _
                               ByVal intRepDay As Integer, ByVal iCell As Integer, _
                               ByVal strData_TH(,) As String) As String

        ' Read eHourly the Value of the selected report cell.
        ' Cast the values in report's days

        Dim strFunction As String
        Dim HourlyFn As Boolean

        HourlyCumul = ""        ' return, if not hourly used, or could not convert

        ' Returns "" unless the cell belongs to this source and its function asks for hourly
        ' reading.
        If SourceChr = RFR(iCell).Type Then                 ' it's the table, I'm thinking of...
            If UsedFunction_TH(RFR(iCell).FN, intRepDay, HourlyFn) Then

                ' is it used for VVW  calculation? (Parameter HourlyFn)
                strFunction = RFR(iCell).FN
                Select Case strFunction
                    Case "RK", "RKV", _
                        "RSK", "RSKV", "SRK", "SRKV", "-SRK", "-SRKV", _
                        "RRK", "RRKV", "-RRK", "-RRKV"
                        HourlyCumul = HourlyCumul_Calc(SourceChr, PathIdx, intRepDay, iCell, strData_TH)

                    Case Else
                        ' NP and RR24 functions pass UsedFunction_TH but have no calculation here,
                        ' so they beep and return "".
                        ErrBeep()                             ' Error
                        ' Fnct part of the report, but not part of parsing
                End Select
            End If
        End If
    End Function


    Public Function HourlyCumul_Calc(ByVal SourceChr As String, ByVal PathIdx As Integer, _
                               ByVal intRepDay As Integer, ByVal iCell As Integer, _
                               ByVal strData_TH(,) As String) As String
        ' Problem: the rainy-day identification in VVW review is made from the daily sum of PC in DDO.
        ' Here we calculate the sum from the hourly data
        ' If the rainy-day portion is calculated, then it takes the hourly data and compare the current hour
        ' to the previous. If decreases, then the portion must be summed. (MOC definition)

        Dim lngDay As Long, intHour As Integer
        Dim AppDbl As Double
        Dim cntData As Integer
        Dim blnFilled As Boolean
        Dim strData_AP As String
        Dim Values() As Double
        Dim Total As Double, vntMult As Double

        blnFilled = False
        HourlyCumul_Calc = ""

        ' the concerned day is intRepDay = -1

        Select Case SourceChr
            ' Source "E" has no hourly data.
            Case "E" : GoTo Exit_Function
            Case "S" : If Not InUse.s(1, iCell).FilledH Then GoTo Exit_Function
            Case "R" : If Not InUse.R(1, iCell).FilledH Then GoTo Exit_Function
            Case "U" : If Not InUse.U(1, iCell).FilledH Then GoTo Exit_Function
        End Select

        ReDim Values(0)
        cntData = -1
        blnFilled = False

        ' INTERBAL RESTRICTION   STARTS
        ' 22/10/2013:
        ' The RR24 with the MOC formulae is nothing else only the increasing parts of the PC.
        ' At the end of the day, the 24 PC must be diminished with the pre-day's last hour,
        ' to avoid the offset of the last hour of the previous day.
        ' The loop should embrace to the 0 hour of the current day, only this check run for the first day.
        ' (there is any number in 0 hour of the current day, by repday = 0)
        For intHour = 1 To 24
            ' Takes every readable hour of the previous day, columns (d-1)*24+1 to d*24.
            ' Unreadable hours are skipped, so drops are measured between neighbouring filled
            ' hours.
            strData_AP = HourlyValue(SourceChr, PathIdx, iCell, intRepDay - 1, intHour, strData_TH, 1)
            If IsAppDbl(strData_AP, AppDbl) Then        ' if not, not filled
                cntData += 1
                ReDim Preserve Values(cntData)
                Values(cntData) = AppDbl
                blnFilled = True
            End If
        Next intHour
        If Not blnFilled Then Exit Function
        ' INTERBAL RESTRICTION   ENDS

        blnFilled = False
        ' Only the first readable hour of the current day is appended, so the last drop runs from
        ' the previous day's final reading into today.
        For intHour = 1 To 24                           ' fill the array for every second day hour
            strData_AP = HourlyValue(SourceChr, PathIdx, iCell, intRepDay - 0, intHour, strData_TH, 1)
            If IsAppDbl(strData_AP, AppDbl) Then        ' if not, not filled
                cntData += 1
                ReDim Preserve Values(cntData)
                Values(cntData) = AppDbl
                blnFilled = True
                Exit For
            End If
        Next intHour
        If Not blnFilled Then GoTo Exit_Function

        ' make the sum of the rainy-parts
        Total = 0
        ' Sums every drop from one collected reading to the next. For example, 3, 5, 4, 4, 1 gives
        ' drops of 1 and 3, so the total is 4. With no drops the result is "0", not "".
        For intHour = UBound(Values) - 1 To 0 Step -1
            If Values(intHour) > Values(intHour + 1) Then
                Total += Values(intHour) - Values(intHour + 1)
                blnFilled = True
            End If
        Next intHour

        If Not blnFilled Then GoTo Exit_Function
        HourlyCumul_Calc = Trim(CStr(Total))

Exit_Function:
        Exit Function

    End Function


    Public Function HourlyValue(ByVal SourceChr As String, ByVal PathIdx As Integer, _
                               ByVal iCell As Integer, ByVal intDay As Integer, _
                               ByVal intHour As Integer, _
                               ByVal strData_TH(,) As String, _
                               Optional ByVal vntMult As Object = Nothing) As String
        ' Get random TH value from the right StrData_TH,
        ' and give it back
        Dim Times As Double, AppDbl As Double
        Dim iRow As Integer
        Dim strData_TH_Sum As String
        Dim lngColumn As Integer

        ' Hours are laid out 24 per day in one row. For example, day 3, hour 5 is column 77.
        lngColumn = intDay * 24 + intHour

        ' get the actual field from the source array
        Select SourceChr
            Case "E" : ErrBeep() : Exit Function
            Case "S" : strData_TH_Sum = Dat_S.TH(InUse.s(1, iCell).TheRow, lngColumn)
            Case "R" : strData_TH_Sum = Dat_R.TH(InUse.R(1, iCell).TheRow, lngColumn)
            Case "U" : strData_TH_Sum = Dat_U.TH(InUse.U(1, iCell).TheRow, lngColumn)
            Case Else : ErrBeep() : Exit Function
        End Select

        ' Multliply the value with the selected factor
        Times = RFR(iCell).Times
        ' A parseable vntMult replaces the cell's own factor. HourlyCumul_Calc passes 1 so that
        ' drops are measured on unscaled readings.
        If Not IsNothing(vntMult) Then
            On Error Resume Next
            If IsAppDbl(CStr(vntMult), AppDbl) Then Times = AppDbl
            On Error GoTo 0
        End If

        If Not Times = 1 Then
            If IsAppDbl(strData_TH_Sum, AppDbl) Then                ' only multiply the content, if the conditions are reached
                AppDbl *= Times
                ' Str writes "." as the decimal separator and a leading space for positive
                ' numbers, hence the Trim on return.
                strData_TH_Sum = Str(AppDbl)
            End If
        End If

        Return Trim(strData_TH_Sum)

    End Function


    Public Function GetValueDbf(ByVal iCell As Integer, ByVal AddStr As String) As Double
        Dim Values As Double

        If Not IsAppDbl(AddStr, Values) Then
            AddStr = ""
            ' 8.0E+29 marks an unparseable input. Parseable input is returned scaled by the cell's
            ' Times factor.
            Values = 8.0E+29
        Else
            ' Multiply with coeff
            If Not (RFR(iCell).Times = 1) Then
                Values *= RFR(iCell).Times
                AddStr = Trim(Str(Values))
            End If
        End If

        Return Values
    End Function


    Public Sub EnhanceList2(ByRef vntList As Object, strAdd As String)
        ' Special list, consist of: String and Long back (changes)

        Dim i As Integer
        Dim lngLBound As Integer, lngUBound As Integer

        ' Blank input is ignored, so blank entries are never added.
        If Trim(strAdd) = "" Then Exit Sub

        If Not IsArray(vntList) Then ReDim vntList(1, 0)

        lngLBound = LBound(vntList, 2)
        lngUBound = UBound(vntList, 2)
        For i = lngLBound To lngUBound
            ' Matching ignores case and surrounding spaces. A repeat only increments the count.
            If UCase(vntList(0, i)) = UCase(Trim(strAdd)) Then
                vntList(1, i) += 1
                Exit Sub
            End If
        Next i
        ' already not found, so add it to the end
        i = UBound(vntList, 2)
        ' An empty last slot, as in a freshly created list, is reused instead of appended after.
        If Not Trim(vntList(0, i)) = "" Then i += 1
        ' ReDim Preserve may only resize the last dimension, which is why the layout is (field,
        ' index): row 0 holds the text, row 1 the count.
        ReDim Preserve vntList(1, (i))
        vntList(0, i) = Trim(strAdd)
        vntList(1, i) = 1
    End Sub

    Public Sub EnhanceList3(ByRef vntList As Object, strAdd As String)
        ' Special list, consist of: String

        Dim i As Integer
        Dim lngLBound As Integer, lngUBound As Integer

        If Trim(strAdd) = "" Then Exit Sub

        If Not IsArray(vntList) Then ReDim vntList(0)

        lngLBound = LBound(vntList)
        lngUBound = UBound(vntList)
        For i = lngLBound To lngUBound
            If UCase(vntList(i)) = UCase(Trim(strAdd)) Then Exit Sub
        Next i
        ' already not found, so add it to the end
        i = UBound(vntList)
        ' An empty last slot is reused rather than left as a blank entry.
        If Not Trim(vntList(i)) = "" Then i += 1
        ReDim Preserve vntList(i)
        vntList(i) = Trim(strAdd)
    End Sub

End Module
End Namespace
