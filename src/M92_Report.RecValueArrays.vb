' Builds report value arrays from history records and reduces them according to the cell's
' function code. GetRecValueArrayForVar and GetRecValueArrayForTag return rows where row 0 is a
' date, row 1 is an hour offset and row 2 is the value, with one column per record. They read
' these either by SQL or by taking one reading per hour or day, and they can convert mass-flow
' units through UpdateValArray. MultiplyArrays combines two such arrays, using the relation that
' SplitText parses from a tag. GetRecValues2 places each record into a slot per day or hour, and
' GetSrcValues2 reduces that vector into the cell result. The remaining routines build file names,
' sort a list box and collect file attributes.
Imports System.IO

Namespace Torlafen.Net
Partial Module M92_Report

    ''' <summary>
    ''' Reduces an hourly vector to the cell result selected by the cell's FN code, scaled by
    ''' cellRFR.Times. The vector is returned unchanged when the tag has no "|", when FN ends in
    ''' "24", or when the data is not hourly. The branch tests run in order, so RD?*, RP* and RS?*
    ''' take a name before the ??RD?* per-day branch is considered. A name like "RPRDA", for
    ''' example, is handled as RP*.
    ''' </summary>
    Function GetSrcValues2(ByRef cellRFR As TypeRFR,
                          ByVal strTag As String,
                          ByVal DayCount As Integer,
                          ByVal blnHourly As Boolean,
                          ByVal vntVal24() As String) _
                 As String()
        Dim vntRes As String() = Nothing

        Dim strFN As String
        Dim strDayVal As String
        Dim lngDim1 As Integer
        Dim lngDim2 As Integer
        Dim intI As Integer
        Dim intN As Integer
        Dim dblTimeFact As Double

        ' Normalizing to trimmed upper case lets the uppercase Like patterns below match
        ' regardless of padding and input case.
        strFN = UCase(Trim(cellRFR.FN))
        vntRes = vntVal24

        ' this is bypassed for tags
        If InStr(strTag, "|") = 0 Then Return vntRes
        If Right(strFN, 2) = "24" Then Return vntRes
        If Not blnHourly Then Return vntRes

        ' Every reduced value is multiplied by this factor, but only when the reducing helper
        ' reports a positive count in intN.
        dblTimeFact = cellRFR.Times
        vntRes = vntVal24

        ' User for the report
        If strFN Like "USER" Then
            vntRes = {gstrUserName}

        ElseIf strFN Like "RD?*" Then
            ' All RD codes reduce the whole vector from index 0 into one result element.
            ReDim vntRes(0)
            intN = 0
            If strFN Like "RDA*" Then
                vntRes(0) = GetVectAvg(0, vntVal24, intN).ToString
            ElseIf strFN Like "RDX*" Then
                vntRes(0) = GetVectMax(0, vntVal24, intN).ToString
            ElseIf strFN Like "RDN*" Then
                vntRes(0) = GetVectMin(0, vntVal24, intN).ToString
            ElseIf strFN Like "RDS*" Then
                vntRes(0) = GetVectSum(0, vntVal24, intN).ToString
                ' The sum is divided by the count, so RDS yields a mean before scaling. For
                ' example, a sum of 120 over 24 counted hours gives 5, and with Times = 24 the
                ' final value is 120.
                If intN > 0 Then vntRes(0) = (CDbl(vntRes(0)) / intN).ToString
            ElseIf strFN Like "RDL*" Then
                lngDim1 = UBound(vntVal24)
                vntRes(0) = GetVectLast(lngDim1, vntVal24, intN)
            End If
            If intN > 0 Then
                vntRes(0) = (CDbl(vntRes(0)) * dblTimeFact).ToString
            End If

            ' "*" marks a result for which no value could be produced.
            If Trim(vntRes(0) & "") = "" Then vntRes(0) = "*"

        ElseIf strFN Like "RP*" Then
            ReDim vntRes(0)
            vntRes(0) = ""
            intN = 0
            If strFN Like "RPA*" Then
                vntRes(0) = GetVectAvg(0, vntVal24, intN).ToString
            ElseIf strFN Like "RPX*" Then
                vntRes(0) = GetVectMax(0, vntVal24, intN).ToString
            ElseIf strFN Like "RPN*" Then
                vntRes(0) = GetVectMin(0, vntVal24, intN).ToString
            ElseIf strFN Like "RPS*" Then
                ' A missing vector becomes a one-element array so that the per-day ReDim Preserve
                ' below has something to resize.
                If Not IsArrayOK(vntVal24) Then
                    ReDim vntVal24(0)
                End If

                ' Days run from last to first. Each pass shortens the vector to intI*24 elements,
                ' so day intI occupies the final 24 slots starting at (intI-1)*24. Day sums are
                ' divided by their own count and scaled before being added up. For example, 48
                ' over 24 hours plus 24 over 12 hours with Times = 1 gives 2 + 2 = 4.
                For intI = DayCount To 1 Step -1
                    ReDim Preserve vntVal24(0 To (intI * 24 - 1))
                    strDayVal = GetVectSum((intI - 1) * 24, vntVal24, intN).ToString
                    ' A day with no counted values adds nothing to the running total.
                    If intN > 0 Then
                        strDayVal = (CDbl(strDayVal) / intN * dblTimeFact).ToString
                        If Trim(vntRes(0) & "") = "" Then
                            vntRes(0) = strDayVal
                        ElseIf Trim(strDayVal & "") <> "" Then
                            vntRes(0) = (CDbl(vntRes(0)) + CDbl(strDayVal)).ToString
                        Else
                            vntRes(0) = ""
                        End If
                    End If
                Next
                ' Each day is scaled by Times above, so the scaling below is not applied again.
                intN = 0
                If Trim(vntRes(0) & "") = "" Then vntRes(0) = "*"

            ElseIf strFN Like "RPL*" Then
                lngDim2 = UBound(vntVal24)
                vntRes(0) = GetVectLast(lngDim2, vntVal24, intN)
            End If
            If intN > 0 Then
                vntRes(0) = (CDbl(vntRes(0)) * dblTimeFact).ToString
            End If

            If Trim(vntRes(0) & "") = "" Then vntRes(0) = "*"

        ElseIf strFN Like "RS?*" Then

            ' RS codes take only the last value of the vector.
            ReDim vntRes(0)
            intN = 0
            vntRes(0) = ""
            If IsArrayOK(vntVal24) Then
                lngDim2 = UBound(vntVal24)
                vntRes(0) = GetVectLast(lngDim2, vntVal24, intN)
            End If

            If intN > 0 Then
                vntRes(0) = (CDbl(vntRes(0)) * dblTimeFact).ToString
            End If
            If Trim(vntRes(0) & "") = "" Then vntRes(0) = "*"

        ElseIf strFN Like "??RD?*" Then
            ' Produces one result per day, stored at index intI-1, using the same day windows as
            ' the RPS loop.
            ReDim vntRes(DayCount - 1)
            If Not IsArrayOK(vntVal24) Then
                ReDim vntVal24(0)
            End If

            For intI = DayCount To 1 Step -1
                ReDim Preserve vntVal24(0 To (intI * 24 - 1))
                intN = 0
                If strFN Like "??RDA*" Then
                    vntRes(intI - 1) = GetVectAvg((intI - 1) * 24, vntVal24, intN).ToString
                ElseIf strFN Like "??RDX*" Then
                    vntRes(intI - 1) = GetVectMax((intI - 1) * 24, vntVal24, intN).ToString
                ElseIf strFN Like "??RDN*" Then
                    vntRes(intI - 1) = GetVectMin((intI - 1) * 24, vntVal24, intN).ToString
                ElseIf strFN Like "??RDS*" Then
                    vntRes(intI - 1) = GetVectSum((intI - 1) * 24, vntVal24, intN).ToString
                ElseIf strFN Like "??RDL*" Then
                    lngDim1 = UBound(vntVal24)
                    vntRes(intI - 1) = GetVectLast(lngDim1, vntVal24, intN)
                End If
                If intN > 0 Then
                    vntRes(intI - 1) = (CDbl(vntRes(intI - 1)) * dblTimeFact).ToString
                End If
                If Trim(vntRes(intI - 1) & "") = "" Then vntRes(intI - 1) = "*"
            Next

        Else
            ReDim vntRes(0)
            vntRes(0) = "*"
        End If

        ' When Addr currently holds an empty string, the whole result is replaced by a single "N",
        ' discarding anything computed above.
        If TypeName(cellRFR.Addr.Offset(0, 0).Value) = "String" Then
            If cellRFR.Addr.Offset(0, 0).Value = "" Then
                ReDim vntRes(0)
                vntRes(0) = "N"
            End If
        End If

        Return vntRes
    End Function

    ''' <summary>
    ''' Splits strTag at the first strSplitChar into strTag1 and strTag2, then strips any relational
    ''' operator and numeric limit from strTag2. For example, "A | B &gt;= 5" split on "|" gives
    ''' "A", "B", "&gt;=" and 5. If the split character is absent, all outputs are cleared and
    ''' strTag is left untouched.
    ''' </summary>
    Sub SplitText(ByVal strSplitChar As String,
                  ByRef strTag As String,
                  ByRef strTag1 As String,
                  ByRef strTag2 As String,
                  Optional ByRef strRelat2 As String = "",
                  Optional ByRef dblLimit2 As Double = 0)
        Dim intI As Integer
        Dim vntTST() As String
        Dim intJ As Integer
        Dim strRelat As String
        Dim strLim As String

        strTag1 = ""
        strTag2 = ""
        strRelat2 = ""
        ' This value is the limit reported whenever no valid relation is found.
        dblLimit2 = 8.0E+29

        intI = InStr(strTag, strSplitChar)
        If intI = 0 Then Exit Sub

        strTag1 = Trim(Left(strTag, intI - 1))
        strTag2 = Trim(Mid(strTag, intI + 1))

        ' check 2nd formula
        If strTag2 = "" Then
            ' A trailing separator with nothing after it reduces strTag to the part before it and
            ' leaves no second tag.
            strTag = strTag1
            strTag1 = ""
            strTag2 = ""

        Else
            ' Two-character operators come first so that "<=" is not taken as "<" followed by "=".
            ' The first listed operator found anywhere in strTag2 wins.
            vntTST = {"<=", ">=", "<>", "!=", "<", ">", "="}
            For intI = 0 To UBound(vntTST)
                strRelat = vntTST(intI)
                intJ = InStr(strTag2, strRelat)
                If intJ > 0 Then
                    strRelat2 = Trim(Mid(strTag2, intJ, Len(strRelat)))
                    strLim = Mid(strTag2, intJ + Len(strRelat))
                    strTag2 = Trim(Left(strTag2, intJ - 1))
                    ' If the text after the operator is not a number, the relation is dropped and
                    ' the default limit is restored.
                    If Not IsAppDbl(strLim, dblLimit2) Then
                        strRelat2 = ""
                        dblLimit2 = 8.0E+29
                    End If
                    Exit For
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Combines two record arrays column by column on the value row (index 2). With no relation,
    ''' each result is the product of the two values. With a relation, the first value is kept only
    ''' where the second value passes the comparison against dblLimit2, and the cell is left blank
    ''' otherwise. Columns are counted from vntArr1, so vntArr2 needs at least as many columns.
    ''' </summary>
    Function MultiplyArrays(ByRef vntArr1(,) As String,
                            ByRef vntArr2(,) As String,
                            Optional ByRef strRelat2 As String = "",
                            Optional ByVal dblLimit2 As Double = 0) _
                 As String(,)
        Dim vntRes As String(,) = Nothing

        Dim lngC As Integer
        Dim strv1 As String
        Dim strv2 As String
        Dim dblv1 As Double
        Dim dblv2 As Double

        If Not IsArrayOK(vntArr1) Then Return vntRes
        If Not IsArrayOK(vntArr2) Then Return vntRes

        ' Array assignment shares the reference, so the result is written into vntArr1 itself and
        ' the caller's first array is changed in place.
        vntRes = vntArr1
        For lngC = 0 To UBound(vntRes, 2)
            ' Both values are read before the preset on the next lines blanks the cell, so this
            ' order must stay.
            strv1 = Trim(vntArr1(2, lngC) & "")
            strv2 = Trim(vntArr2(2, lngC) & "")
            vntRes(2, lngC) = ""    ' preset the multiplied value

            If IsAppDbl(strv1, dblv1) Then
                If IsAppDbl(strv2, dblv2) Then
                    ' Given limit 5 and values 10 and 7: ">" keeps "10", while the same test with
                    ' 3 as the second value leaves "". With no relation, the result is "70". A
                    ' relation string not listed here leaves every cell blank.
                    Select Case strRelat2
                        Case ">"
                            If IsGTZero(dblv2 - dblLimit2) Then
                                vntRes(2, lngC) = (dblv1).ToString
                            End If
                        Case ">="
                            If IsGEZero(dblv2 - dblLimit2) Then
                                vntRes(2, lngC) = (dblv1).ToString
                            End If
                        Case "="
                            If IsEQZero(dblv2 - dblLimit2) Then
                                vntRes(2, lngC) = (dblv1).ToString
                            End If
                        Case "<>", "!="
                            If IsNonZero(dblv2 - dblLimit2) Then
                                vntRes(2, lngC) = (dblv1).ToString
                            End If
                        Case "<="
                            If IsLEZero(dblv2 - dblLimit2) Then
                                vntRes(2, lngC) = (dblv1).ToString
                            End If
                        Case "<"
                            If IsLTZero(dblv2 - dblLimit2) Then
                                vntRes(2, lngC) = (dblv1).ToString
                            End If
                        Case ""
                            vntRes(2, lngC) = (dblv1 * dblv2).ToString
                    End Select
                End If
            End If
        Next

        Return vntRes
    End Function

    ''' <summary>
    ''' Turns record columns into a flat vector with one slot per day, or per hour when blnHourly is
    ''' set, counted from BegDate. Records with a blank date are skipped, and a later record for the
    ''' same slot overwrites an earlier one.
    ''' </summary>
    Function GetRecValues2(ByVal BegDate As Date,
                           ByVal DayCount As Integer,
                           ByVal blnHourly As Boolean,
                           ByVal vntArr(,) As String) _
                 As String()
        Dim vntRes As String() = Nothing

        Dim intDim As Integer
        Dim lngC As Integer
        Dim intRecIdx As Integer
        Dim dblDBL As Double
        Dim TheDate As Date

        If Not IsArrayOK(vntArr) Then
            ' An empty input becomes a 1x1 array. That has fewer than three rows, so the loop
            ' below beeps and returns empty slots.
            ReDim vntArr(0, 0)
        End If

        'overwrite vntVal, because the structure of the record differs from the result...
        intDim = UBound(vntArr)

        If Not blnHourly Then
            ' ReDim Preserve may only resize the last dimension. Here it pads missing columns with
            ' Nothing or drops surplus columns beyond the window.
            ReDim Preserve vntArr(0 To intDim, 0 To DayCount - 1)
            ReDim vntRes(0 To DayCount - 1)
        Else
            ReDim Preserve vntArr(0 To intDim, 0 To DayCount * 24 - 1)
            ReDim vntRes(0 To DayCount * 24 - 1)
        End If

        For lngC = 0 To UBound(vntArr, 2)
            If intDim < 2 Then
                ErrBeep()
                Exit For
            End If

            If Trim(vntArr(0, lngC) & "") <> "" Then
                ' The slot is the date plus the hour offset, measured from BegDate. For example, a
                ' record for BegDate's day with offset "5" lands in hourly slot 5. A record
                ' outside the window gives an index outside vntRes, and the assignment throws.
                TheDate = CDate(vntArr(0, lngC)).AddHours(Val(vntArr(1, lngC)))
                If Not blnHourly Then
                    intRecIdx = DateDiff("d", BegDate, TheDate)
                Else
                    intRecIdx = DateDiff("h", BegDate, TheDate)
                End If
                ' Numeric values are rewritten in Double's string form, and other text is copied
                ' as is.
                If IsAppDbl(vntArr(2, lngC), dblDBL) Then
                    vntRes(intRecIdx) = dblDBL.ToString
                Else
                    vntRes(intRecIdx) = vntArr(2, lngC)
                End If
            End If
        Next

        Return vntRes
    End Function

    ''' <summary>
    ''' Reads a variable's history for the window from BegDate to DayCount days later. It either
    ''' runs an aggregating SQL query or, when blnLastVal is set, takes one reading at the end of
    ''' each hour or day. blnSuccess turns true once any data is obtained. Early exits return
    ''' Nothing, not the empty array.
    ''' </summary>
    Function GetRecValueArrayForVar(ByVal VarPos As Integer,
                                    ByVal CompPos As Integer,
                                    ByVal BegDate As Date,
                                    ByVal DayCount As Integer,
                                    ByVal AgrFun As String,
                                    ByVal ValCol As String,
                                    ByVal VarTP As String,
                                    ByVal blnLastVal As Boolean,
                                    ByVal blnDaySum As Boolean,
                                    ByVal blnHourly As Boolean,
                                    ByRef blnSuccess As Boolean) _
                 As String(,)

        Dim strSQL As String
        Dim strVal As String
        Dim strVU As String
        Dim vntArr(,) As String
        Dim iHour As Integer
        Dim dayBeg1 As Date
        Dim dayEnd1 As Date
        Dim strMT As String = ""
        Dim strErr As String = ""

        strSQL = ""
        strVal = ""   ' use for Unit conversion value
        strVU = ""   ' use for Unit
        ' An empty two-dimensional array is the default result when no branch fills it.
        ReDim vntArr(-1, -1)

        ' don't read history, if there are no columns
        blnSuccess = False
        If DayCount = 0 Then Exit Function


        ' don't read history, if the date index was not filled
        If Not IsHistOpen() Then Exit Function

        dayBeg1 = BegDate
        dayEnd1 = BegDate.AddDays(DayCount)

        ' get values from history
        If Not blnLastVal Then
            strSQL = GetHist2ArrayVarSQL(VarTP, VarPos, CompPos, dayBeg1, dayEnd1, AgrFun, ValCol, blnHourly)
            vntArr = RetrieveColValues_JET(HDB.Ole, strSQL, False, blnSuccess)

        Else
            If blnHourly Then
                ReDim vntArr(0 To 2, 0 To DayCount * 24 - 1)
                ' Each reading is taken at the end of its hour but stored under the hour's start
                ' with offset "0". For example, the read at BegDate+1h is labeled BegDate. Hours
                ' that fail to read keep Nothing in all three rows.
                For iHour = 1 To DayCount * 24
                    dayEnd1 = DateAdd("h", iHour, BegDate)
                    If IsHistValueRead_Var4(VarTP, VarPos, CompPos, dayEnd1, True, "",
                        ValCol, strMT, strVal, strVU, strErr) Then
                        vntArr(0, iHour - 1) = CStr(dayEnd1.AddHours(-1))
                        vntArr(1, iHour - 1) = "0"
                        vntArr(2, iHour - 1) = strVal
                        blnSuccess = True
                    End If
                Next

            Else
                ReDim vntArr(0 To 2, 0 To DayCount - 1)
                For iHour = 1 To DayCount
                    dayEnd1 = BegDate.AddDays(iHour)
                    If IsHistValueRead_Var4(VarTP, VarPos, CompPos, dayEnd1, True, "",
                        ValCol, strMT, strVal, strVU, strErr) Then
                        vntArr(0, iHour - 1) = CStr(dayEnd1.AddDays(-1))
                        vntArr(1, iHour - 1) = "0"
                        vntArr(2, iHour - 1) = strVal
                        blnSuccess = True
                    End If
                Next
            End If
        End If

        ' get daily sum
        If blnDaySum Then
            ' By now dayEnd1 equals the window end on every path, because each loop finishes on
            ' BegDate plus the full period. The reading is used only for its unit strVU, and only
            ' the MF, HF and Q variable types are converted.
            If IsHistValueRead_Var4(VarTP, VarPos, CompPos, dayEnd1, True, "",
                    ValCol, strMT, strVal, strVU, strErr) Then
                Select Case VarTP
                    Case "MF", "HF", "Q"
                        UpdateValArray(strVU, vntArr)
                End Select
            End If
        End If

        GetRecValueArrayForVar = vntArr

    End Function

    ''' <summary>
    ''' Converts every numeric value in row 2 from kilograms per the time unit taken from strMUnit
    ''' into "KG/D", using RecalcMF. Non-numeric cells are left alone.
    ''' </summary>
    Sub UpdateValArray(ByVal strMUnit As String,
                       ByRef vntArr(,) As String)

        Dim intU As Integer
        Dim lngC As Integer
        Dim strUni As String = ""

        Dim Index As Integer
        Dim UnitArray(,) As String = New String(-1, -1) {}

        Dim Value As Double

        If Not IsArrayOK(vntArr) Then Exit Sub

        strMUnit = UCase(Trim(strMUnit))
        LineSplitting(UCase(strMUnit), "/", "", strUni)

        UnitsArray("TM", UnitArray)
        ' Only a time unit listed in the "TM" units table is converted. Any other unit leaves the
        ' array untouched.
        Index = GetArrayIdx(0, strUni, UnitArray, 0)
        If Index < 0 Then Exit Sub

        ' The source unit is rebuilt as "KG/" plus the time unit, so whatever mass unit came in
        ' strMUnit is not used.
        strMUnit = "KG/" & strUni
        strUni = "KG/D"
        For lngC = 0 To UBound(vntArr, 2)
            If IsAppDbl(vntArr(2, lngC), Value) Then
                vntArr(2, lngC) = RecalcMF(strMUnit, strUni, Value).ToString
            End If
        Next


    End Sub

    ''' <summary>
    ''' Works like GetRecValueArrayForVar, but for a tag, with its own SQL builder and reader. Here
    ''' the status strST from the day-sum read, not a passed type, decides whether units are
    ''' converted.
    ''' </summary>
    Function GetRecValueArrayForTag(ByVal TheTag As String,
                                    ByVal BegDate As Date,
                                    ByVal DayCount As Integer,
                                    ByVal blnLastVal As Boolean,
                                    ByVal AgrFun As String,
                                    ByVal ValCol As String,
                                    ByVal blnDaySum As Boolean,
                                    ByVal blnHourly As Boolean,
                                    ByRef blnSuccess As Boolean) _
                 As String(,)

        Dim strSQL As String
        Dim strVal As String
        Dim strVU As String
        Dim strST As String
        Dim vntArr(,) As String
        Dim iHour As Integer
        Dim dayBeg1 As Date
        Dim dayEnd1 As Date

        strSQL = ""
        strVal = ""   ' use for Unit conversion value
        strVU = ""
        strST = ""
        strVal = ""
        Dim strErr As String = ""
        ReDim vntArr(-1, -1)

        ' don't read history, if there are no columns
        blnSuccess = False
        If DayCount = 0 Then Exit Function

        ' don't read history, if the date index was not filled
        If Not IsHistOpen() Then Exit Function

        dayBeg1 = BegDate
        dayEnd1 = BegDate.AddDays(DayCount)

        ' get values from history
        If Not blnLastVal Then
            strSQL = GetHist2ArrayTagSQL(TheTag, dayBeg1, dayEnd1, AgrFun, ValCol, blnHourly)
            vntArr = RetrieveColValues_JET(HDB.Ole, strSQL, False, blnSuccess)

        Else
            If blnHourly Then
                ReDim vntArr(0 To 2, 0 To DayCount * 24 - 1)
                For iHour = 1 To DayCount * 24

                    dayEnd1 = DateAdd("h", iHour, BegDate)
                    If IsHistValueRead_Tag4(TheTag, dayEnd1, True, ValCol, strST,
                        strVal, strVU, strErr) Then
                        ' The Date result is stored into the String array through implicit
                        ' conversion.
                        vntArr(0, iHour - 1) = DateAdd("h", -1, dayEnd1)
                        vntArr(1, iHour - 1) = "0"
                        vntArr(2, iHour - 1) = strVal
                        blnSuccess = True
                    End If
                Next

            Else
                ReDim vntArr(0 To 2, 0 To DayCount - 1)
                For iHour = 1 To DayCount
                    dayEnd1 = BegDate.AddDays(iHour)
                    If IsHistValueRead_Tag4(TheTag, dayEnd1, True, ValCol, strST,
                        strVal, strVU, strErr) Then
                        ' Daily readings are labeled one hour before the day's end. For example,
                        ' the read at day 2 00:00 is stored as day 1 23:00, which still falls in
                        ' day slot 0 in GetRecValues2.
                        vntArr(0, iHour - 1) = dayEnd1.AddHours(-1)
                        vntArr(1, iHour - 1) = "0"
                        vntArr(2, iHour - 1) = strVal
                        blnSuccess = True
                    End If
                Next
            End If
        End If


        If blnDaySum Then
            ' The unit is read at the window end, which matches the final dayEnd1 of the loops
            ' above.
            If IsHistValueRead_Tag4(TheTag, BegDate.AddDays(DayCount), True, ValCol, strST,
                    strVal, strVU, strErr) Then
                Select Case strST
                    Case "MF", "HF", "Q"
                        UpdateValArray(strVU, vntArr)
                End Select
            End If
        End If

        GetRecValueArrayForTag = vntArr

    End Function

    ''' <summary>
    ''' Returns pathXlsx unchanged unless blnAppendCode is set. Otherwise it inserts TheDate as six
    ''' digits (yyMMdd) between the file name and its extension in the same directory, so
    ''' "report.xlsx" becomes "report" plus the date code plus ".xlsx".
    ''' </summary>
    Function GetCodedName(ByVal blnAppendCode As Boolean,
                          ByVal pathXlsx As String,
                          ByVal TheDate As Date) As String

        Dim PathDir As String
        Dim FleB4Ext As String
        Dim FileExt As String
        Dim Fle As String

        GetCodedName = pathXlsx
        If Not blnAppendCode Then Exit Function

        ' Appending "" turns a Nothing directory, such as for a bare file name, into "" so that
        ' Path.Combine still works.
        PathDir = Path.GetDirectoryName(pathXlsx) & ""
        FileExt = Path.GetFileName(pathXlsx) & ""
        FleB4Ext = Path.GetFileNameWithoutExtension(pathXlsx) & ""
        FileExt = Path.GetExtension(pathXlsx) & ""

        Fle = FleB4Ext & Format(TheDate, "yyMMdd") & FileExt
        GetCodedName = Path.Combine(PathDir, Fle)

    End Function

    ''' <summary>
    ''' Sorts a list box by copying each item's text into a vector, sorting it with
    ''' SortAndOrderVector and refilling the list with FillInList. An empty list still passes a
    ''' one-element array whose element is Nothing.
    ''' </summary>
    Sub SortList(ByVal TheList As ListBox)

        Dim lngC As Integer
        Dim vntSort() As String

        ReDim vntSort(0)
        If TheList.Items.Count > 0 Then ReDim vntSort(0 To TheList.Items.Count - 1)

        For lngC = 0 To TheList.Items.Count - 1
            vntSort(lngC) = TheList.Items.Item(lngC).ToString
        Next

        SortAndOrderVector(0, vntSort)

        FillInList(TheList, vntSort)

    End Sub

    ''' <summary>
    ''' Adds attributes for each file to TimeAttr through GetFileAttrOne. The files come from a
    ''' directory listing of ThePath filtered by TheExt when TheObj is Nothing, or otherwise from
    ''' TheObj's late-bound List entries with TheExt appended.
    ''' </summary>
    Sub GetFileAttr(ByVal ThePath As String,
                    ByVal TheObj As Object,
                    ByVal TheExt As String,
                    ByRef TimeAttr() As String)

        Dim lngC As Integer
        Dim strFN As String

        If TheObj Is Nothing Then
            Dim ListValue As String() = New String(0) {}
            ObsahDir(ThePath, "*" & TheExt, ListValue, 0)
            ' Element 0 of the listing is not treated as a file name. Names are read from index 1
            ' onward.
            For lngC = 1 To UBound(ListValue)
                strFN = ListValue(lngC)
                GetFileAttrOne(ThePath, strFN, TimeAttr)
            Next
            ReDim ListValue(0)

        Else
            ' The late-bound list is walked from 1 to ListCount inclusive.
            For lngC = 1 To TheObj.ListCount
                strFN = TheObj.List(lngC) + TheExt
                GetFileAttrOne(ThePath, strFN, TimeAttr)
            Next
        End If

    End Sub

End Module
End Namespace
