' Restores task variables that are not measured and still hold zero or near-zero values, and turns
' composite "component<stream>" references into names and positions. It also builds export names
' and fills one row per exported quantity (measured, calculated, error) for each task variable.
' RestoreNonmeasured reads the task table through RetrieveTaskParams and uses DemountStreamComp
' for component rows. VarParams_All calls VarParams_M, VarParams_R and VarParams_E in that order
' against a shared row counter. Tag name and unit pass between them through ByRef strings that
' TagParams clears after first use, so only the first row that calls it carries the tag.
Option Strict Off
Option Explicit On

Namespace Torlafen.Net
Partial Module M64_Solver2
    ''' <summary>
    ''' Keeps the task rows whose position flag matches ValTP.n and sets those with zero values
    ''' through SetVarInpValue. Restored receives type, ID1 and ID2 for each reset row. With
    ''' blnFlowZeros set, rows for streams that have an ImpRef are reverted and dropped, and
    ''' blnRestored becomes True only if rows remain.
    ''' </summary>
    Public Sub RestoreNonmeasured(blnFlowZeros As Boolean, ByRef blnRestored As Boolean, Optional ByRef Restored As String(,) = Nothing)
        Dim TaskVar(,) As Object
        Dim strMsg As String
        Dim i As Integer
        Dim rc As Integer
        Dim j As Integer
        Dim Ci As Integer
        Dim VarVal As Double
        Dim rst As Boolean
        Dim strTP As String
        Dim strID1 As String
        Dim strID2 As String
        Dim strPos As String
        Dim CompPos As Integer
        Dim VarPos As Integer
        Dim nvar As Integer

        On Error GoTo Err_Handler

        blnRestored = False
        Restored = Nothing

        ReDim TaskVar(-1, -1)
        ReDim TaskVar(0, 1)
        rc = 0
        rc = RetrieveTaskParams(TaskVar)
        ' A nonzero rc is a failure. Every negative code is reported as a run-time error, and the
        ' message shows the absolute value of the code.
        If rc Then
            Dim errdesc As String
            errdesc = ""
            Select Case rc
                Case Is < 0
                    errdesc = "Run-time error"
                Case 8
                    errdesc = "No variable in the task"
                Case 10
                    errdesc = "Export target undefined"
                Case 11
                    errdesc = "Defined export target unknown"
                Case Else
                    errdesc = "Unspecified error"
            End Select
            strMsg = "Retrieving task variables failed" & vbCrLf & vbCrLf
            strMsg = strMsg & "Error #" & Str(Math.Abs(rc)) & ": " & errdesc

            ShowError(strMsg & " !", "RestoreNonmeasured")
            Exit Sub
        End If

        ' nvar is the last column index, so each copied row keeps all its columns.
        nvar = UBound(TaskVar, 2)
        j = -1
        ' Row 0 is never copied. Rows are compacted in place from index 0, and j always stays
        ' below i, so no row that has not yet been read gets overwritten.
        For i = 1 To UBound(TaskVar, 1)
            strTP = CStr(TaskVar(i, 0))
            strID1 = CStr(TaskVar(i, 1))
            Select Case strTP
                Case "S", "MF", "HF", "M", "C", "X", "EPS", "V", "T", "P"
                    ' Only the first character of column 3 is compared with ValTP.n.
                    strPos = Left(TaskVar(i, 3), 1)
                    rst = True
                    If strTP = "C" Then
                        ' A component row is kept only when its stream position equals BDT.MS at
                        ' that same position.
                        DemountStreamComp(strID1, "", "", VarPos, CompPos)
                        rst = (VarPos = BDT.MS(VarPos))
                        If Not rst Then
                            i = i
                        End If
                    End If
                    If strPos = ValTP.n And rst Then
                        j = j + 1
                        For Ci = 0 To nvar
                            TaskVar(j, Ci) = TaskVar(i, Ci)
                        Next
                    End If
            End Select
        Next

        ' When no row qualifies, the routine exits with Restored Nothing and blnRestored False.
        If j < 0 Then
            Exit Sub
        End If
        RedimPreserveObj2(TaskVar, j, nvar)

        ' k counts the rows written. Column 3 is filled only for flow rows whose stream has a
        ' non-empty ImpRef, and it holds that stream's position.
        ReDim Restored(j, 3)
        Dim k As Integer
        k = -1
        For i = 0 To j
            ' Column 4 holds the variable's current value in task units.
            VarVal = CDbl(TaskVar(i, 4))
            strTP = CStr(TaskVar(i, 0))
            strID1 = CStr(TaskVar(i, 1))
            strID2 = CStr(TaskVar(i, 2))
            strPos = Left(TaskVar(i, 3), 1)
            If strTP <> "C" Then
                VarPos = GetVarPos(strTP, strID1, "")
                CompPos = 0
            Else
                DemountStreamComp(strID1, "", "", VarPos, CompPos)
            End If
            Select Case strTP
                Case "S", "MF", "HF", "M"
                    If IsEQZero(VarVal) Then
                        k = k + 1
                        SetVarInpValue(strTP, VarPos, 0, 1)
                        Restored(k, 0) = strTP
                        Restored(k, 1) = strID1
                        Restored(k, 2) = strID2
                        If BDT.Strm.ImpRef(VarPos) <> "" Then
                            Restored(k, 3) = VarPos.ToString
                        End If
                    End If
                Case "C", "X", "EPS", "V"
                    If IsEQZero(VarVal) Then
                        k = k + 1
                        SetVarInpValue(strTP, VarPos, CompPos, 1)
                        Restored(k, 0) = strTP
                        Restored(k, 1) = strID1
                        Restored(k, 2) = strID2
                    End If
                Case "T"
                    ' Temperature is converted with GetKelvin from the task unit before the test,
                    ' so the limit of 1 applies to the converted value, not the raw entry.
                    VarVal = GetKelvin(BDT.U.Temp, VarVal, 0, 1)
                    If VarVal < 1 Then
                        k = k + 1
                        SetVarInpValue(strTP, VarPos, 0, 1)

                        Restored(k, 0) = strTP
                        Restored(k, 1) = strID1
                        Restored(k, 2) = strID2
                    End If
                Case "P"
                    ' Pressure is converted with GetPascal in the same way before the same limit
                    ' of 1 is applied.
                    VarVal = GetPascal(BDT.U.Pres, VarVal, 0, 1)
                    If VarVal < 1 Then
                        k = k + 1
                        SetVarInpValue(strTP, VarPos, 0, 1)

                        Restored(k, 0) = strTP
                        Restored(k, 1) = strID1
                        Restored(k, 2) = strID2
                    End If
                Case Else
                    i = i
            End Select
        Next

        ' Nothing matched the zero tests, so Restored is returned as Nothing.
        If k = -1 Then
            Restored = Nothing
            Exit Sub
        End If

        ' Without blnFlowZeros every reset row is kept and column 3 is cut off. blnRestored stays
        ' False on this path.
        If Not blnFlowZeros Then
            RedimPreserveStr2(Restored, k, 2)
            Exit Sub
        Else
            Dim k0 As Integer
            k0 = k
            ' The loop runs backwards so that deleting row i cannot shift rows still to be
            ' visited. An empty column 3 converts to 0, which skips non-flow rows. Example: k=2
            ' with positions in rows 0 and 2 deletes both and leaves k0=0, one row.
            For i = k To 0 Step -1
                VarPos = CInt(Restored(i, 3))
                If VarPos > 0 Then
                    k0 = k0 - 1
                    ' For these rows SetVarInpValue is called again with zeros in the last two
                    ' arguments instead of 1, and the row is then removed.
                    SetVarInpValue(Restored(i, 0), VarPos, 0, 0)
                    DelRowsArray2D(Restored, i, 1)
                End If
            Next
            If k0 > -1 Then
                RedimPreserveStr2(Restored, k0, 2)
                blnRestored = True
            End If
        End If

Exit_Err_Handler:
        Exit Sub
' Any run-time error in the routine shows its description and leaves through Exit_Err_Handler, so
' later steps are skipped.
Err_Handler:
        strMsg = Err.Description
        ShowError(strMsg & " !", "RestoreNonmeasured")
        Resume Exit_Err_Handler
    End Sub

    ''' <summary>
    ''' Splits a reference such as "H2O&lt;S1&gt;" into stream ID "S1" and component ID "H2O". It
    ''' then looks up the stream's index in BDT.Strm.ID and the component's position through
    ''' GetVarPos.
    ''' </summary>
    Public Sub DemountStreamComp(CompStream As String, ByRef StrmID As String, ByRef CompID As String, ByRef StrmPos As Integer, ByRef CompPos As Integer)
        Dim SubPos As Integer

        ' Outputs are reset first, so every early exit leaves empty IDs and zero positions.
        StrmID = ""
        CompID = ""
        StrmPos = 0
        CompPos = 0

        CompStream = Trim(CompStream)
        If CompStream = "" Then Exit Sub
        StrmID = GetSubstring(CompStream, "<", ">", SubPos, 0)
        ' With SubPos 0, CompID stays empty and both positions stay 0. StrmID keeps whatever
        ' GetSubstring returned.
        If SubPos = 0 Then Exit Sub
        CompID = Trim(Left(CompStream, SubPos - 1))
        StrmPos = GetVectorIdx(1, StrmID, BDT.Strm.ID)
        CompPos = GetVarPos("C", "", CompID)
    End Sub

    ''' <summary>
    ''' Builds an export name from the variable type, the positions and the target at TrgPos.
    ''' Whenever the target's name part for that type is empty, the result is an empty string.
    ''' </summary>
    Public Function GetExportName(VarTP As String, RatePos As Integer, ConcPos As Integer, TrgPos As Integer) As String
        Dim k As Integer
        Dim i02 As Integer
        Dim strdel As String
        Dim str01 As String
        Dim str0 As String

        k = RatePos
        i02 = ConcPos
        strdel = Trim(TRG.Delim(TrgPos))
        Select Case VarTP
            Case "S"
                str01 = BDT.Strm.ID(k)
                ' A plain stream takes the HF part when BDT.EnS is 1. Otherwise it takes the M
                ' part when BDT.StS is 1, and the MF part in all other cases.
                If BDT.EnS(k) = 1 Then
                    If TRG.HF(TrgPos) = "" Then Return ""
                    str0 = TRG.HF(TrgPos)
                Else
                    If BDT.StS(k) = 1 Then
                        If TRG.M(TrgPos) = "" Then Return ""
                        str0 = TRG.M(TrgPos)
                    Else
                        If TRG.MF(TrgPos) = "" Then Return ""
                        str0 = TRG.MF(TrgPos)
                    End If
                End If
            Case "MF"
                If TRG.MF(TrgPos) = "" Then Return ""
                str01 = BDT.Strm.ID(k)
                str0 = TRG.MF(TrgPos)
            Case "HF"
                If TRG.HF(TrgPos) = "" Then Return ""
                str01 = BDT.Strm.ID(k)
                str0 = TRG.HF(TrgPos)
            Case "M"
                If TRG.M(TrgPos) = "" Then Return ""
                str01 = BDT.Strm.ID(k)
                str0 = TRG.M(TrgPos)
            Case "C"
                If TRG.C(TrgPos) = "" Then Return ""
                ' Component names take the form "component<stream>", the same form
                ' DemountStreamComp parses.
                str01 = BDT.C.ID(i02) & "<" & BDT.Strm.ID(k) & ">"
                str0 = TRG.C(TrgPos)
            Case "T"
                If TRG.T(TrgPos) = "" Then Return ""
                str01 = BDT.T.ID(k)
                str0 = TRG.T(TrgPos)
            Case "P"
                If TRG.P(TrgPos) = "" Then Return ""
                str01 = BDT.P.ID(k)
                str0 = TRG.P(TrgPos)
            Case "X"
                If TRG.X(TrgPos) = "" Then Return ""
                str01 = BDT.X.ID(k)
                str0 = TRG.X(TrgPos)
            Case "EPS"
                If TRG.Eps(TrgPos) = "" Then Return ""
                str01 = BDT.Eps.ID(k)
                str0 = TRG.Eps(TrgPos)
            Case "V"
                If TRG.A(TrgPos) = "" Then Return ""
                str01 = BDT.A.ID(k)
                str0 = TRG.A(TrgPos)
            Case "Q"
                If TRG.Q(TrgPos) = "" Then Return ""
                str01 = BDT.Exch.ID(k)
                str0 = TRG.Q(TrgPos)
            Case "HTC"
                If TRG.HTC(TrgPos) = "" Then Return ""
                str01 = BDT.Exch.ID(k)
                str0 = TRG.HTC(TrgPos)
            Case "RE"
                If TRG.Re(TrgPos) = "" Then Return ""
                str01 = BDT.Reac.ID(i02) & "<" & BDT.Node.ID(k) & ">"
                str0 = TRG.Re(TrgPos)
            Case "QMIN"
                ' QMIN uses BDT.ExpQmin as is, with no target part and no delimiter.
                str01 = BDT.ExpQmin
                str0 = ""
            Case Else
                ' An unknown type beeps and yields an empty name.
                ErrBeep()
                Return ""
        End Select

        If str01 = "" Then
            Return ""
        Else
            If str0 = "" Then
                str01 = str01
            Else
                ' PREF 0 puts the target part in front. Example: part "FLOW", delimiter "_", ID
                ' "S1" gives "FLOW_S1", and any other PREF gives "S1_FLOW".
                If TRG.PREF(TrgPos) = 0 Then
                    str01 = str0 & strdel & str01
                Else
                    str01 = str01 & strdel & str0
                End If
            End If
            ' Appending "" turns a Nothing EPrefix into an empty string before Trim. The prefix
            ' then goes in front of every non-empty name.
            str01 = (SQL.EPrefix & "").Trim() & str01
            GetExportName = str01
        End If
    End Function

    ''' <summary>
    ''' Fills up to three consecutive slots from K: measured, calculated and error. K grows only
    ''' when a call returns True, so a failed call's slot is reused by the next one. The arrays must
    ''' have room up to K+2.
    ''' </summary>
    Public Sub VarParams_All(ByRef K As Integer, QTP As String, i As Integer, j As Integer, strTP As String, strID As String, TrgPos As Integer, ByRef strMTag As String, ByRef strMUnit As String, strETag As String, strEUnit As String, ByRef VarTP() As String, ByRef VarID() As String, ByRef VarDesc() As String, ByRef VarVal() As Double, ByRef VarUT() As String, ByRef TagID() As String, ByRef TagUt() As String)
        If Not String.IsNullOrEmpty(SQL.EPrefix) AndAlso Not String.IsNullOrEmpty(strETag) Then
            strETag = strETag
        End If

        If VarParams_M(QTP, i, j, strTP, strID, TrgPos, strMTag, strMUnit, strETag, strEUnit, VarTP(K), VarID(K), VarDesc(K), VarVal(K), VarUT(K), TagID(K), TagUt(K)) Then
            K += 1
        End If
        If VarParams_R(QTP, i, j, strID, TrgPos, strMTag, strMUnit, strETag, strEUnit, VarTP(K), VarID(K), VarDesc(K), VarVal(K), VarUT(K), TagID(K), TagUt(K)) Then
            K += 1
        End If
        If VarParams_E(QTP, i, j, strID, TrgPos, strMTag, strMUnit, strETag, strEUnit, VarTP(K), VarID(K), VarDesc(K), VarVal(K), VarUT(K), TagID(K), TagUt(K)) Then
            K += 1
        End If
    End Sub

    ''' <summary>
    ''' Fills the measured-value row. It returns False without touching the slot unless the type is
    ''' ValTP.M, or ValTP.f with a non-empty tag.
    ''' </summary>
    Public Function VarParams_M(QTP As String, i As Integer, j As Integer, strTP As String, SystID As String, TrgPos As Integer, ByRef strMTag As String, ByRef strMUnit As String, strETag As String, strEUnit As String, ByRef VarTP As String, ByRef VarID As String, ByRef VarDesc As String, ByRef VarVal As Double, ByRef VarUT As String, ByRef TagID As String, ByRef TagUt As String) As Boolean
        Dim S As String
        ' And binds tighter than Or, so the tag test applies only to ValTP.f.
        If strTP = ValTP.M Or strTP = ValTP.f And strMTag <> "" Then 'strID self.id di strm o comp
            S = GetVarName2(SystID, TrgPos, 0)
            If S <> "" Or strETag <> "" Then
                VarTP = "M"
                ' The external tag is used only when both strETag and TRG.Msrd are non-empty.
                ' PREF2 0 puts Msrd before the tag, joined by the trimmed DELIM2. Otherwise the
                ' default name and unit are used.
                If strETag <> "" And TRG.Msrd(TrgPos) <> "" Then 'Ho definito un target esterno
                    VarID = strETag
                    If TRG.Msrd(TrgPos) <> "" Then
                        If TRG.PREF2(TrgPos) = 0 Then
                            VarID = TRG.Msrd(TrgPos) & Trim(TRG.DELIM2(TrgPos)) & VarID
                        Else
                            VarID = VarID & Trim(TRG.DELIM2(TrgPos)) & TRG.Msrd(TrgPos)
                        End If
                    End If
                    VarUT = strEUnit
                Else 'Target di default
                    VarID = S
                    VarUT = GetVarUnit(QTP, i)
                End If
                VarDesc = GetVarDesc2(QTP, i, j)
                VarVal = GetVarInpValue(QTP, i, j)
                ' The input value is converted to the unit chosen above (VarUT), so the value
                ' matches the reported unit.
                VarVal = RecalcFromTaskUnits(QTP, VarUT, VarVal, i)
                VarParams_M = VarID <> ""
            End If
            ' Clears strMTag and strMUnit through ByRef, so VarParams_R and VarParams_E that
            ' follow get empty tags.
            TagParams(strMTag, strMUnit, TagID, TagUt)
        End If
    End Function

    ''' <summary>
    ''' Fills the calculated-value row with type "C". It uses name index 1 and the TRG.CALC part,
    ''' and follows the same external/default choice as VarParams_M.
    ''' </summary>
    Public Function VarParams_R(QTP As String, i As Integer, j As Integer, SystID As String, TrgPos As Integer, ByRef strMTag As String, ByRef strMUnit As String, strETag As String, strEUnit As String, ByRef VarTP As String, ByRef VarID As String, ByRef VarDesc As String, ByRef VarVal As Double, ByRef VarUT As String, ByRef TagID As String, ByRef TagUt As String) As Boolean
        Dim S As String
        Dim r01 As Double

        S = GetVarName2(SystID, TrgPos, 1)
        If S <> "" Or strETag <> "" Then
            VarTP = "C"
            If strETag <> "" And TRG.CALC(TrgPos) <> "" Then 'Ho definito un target esterno
                VarID = strETag
                If TRG.CALC(TrgPos) <> "" Then
                    If TRG.PREF2(TrgPos) = 0 Then
                        VarID = TRG.CALC(TrgPos) & Trim(TRG.DELIM2(TrgPos)) & strETag
                    Else
                        VarID = strETag & Trim(TRG.DELIM2(TrgPos)) & TRG.CALC(TrgPos)
                    End If
                End If
                VarUT = strEUnit
            Else 'Target di default
                VarID = S
                VarUT = GetVarUnit(QTP, i)
            End If
            VarDesc = GetVarDesc2(QTP, i, j)
            r01 = GetVarAErr(QTP, i, j)
            ' The output value is used only when the absolute error is zero or more. Otherwise the
            ' fixed value 8.0E+29 is written.
            If IsGEZero(r01) Then
                VarVal = GetVarOutValue(QTP, i, j)
                VarVal = RecalcFromTaskUnits(QTP, VarUT, VarVal, i)
            Else
                VarVal = 8.0E+29
            End If
            VarParams_R = VarID <> ""
        End If
        ' TagParams runs even when no row is filled. After VarParams_M has taken the tag, this row
        ' gets empty TagID and TagUt.
        TagParams(strMTag, strMUnit, TagID, TagUt)
    End Function

    ''' <summary>
    ''' Fills the error row with type "E" only when the absolute error is zero or more. It does not
    ''' call TagParams, so TagID and TagUt in this slot stay as passed in.
    ''' </summary>
    Public Function VarParams_E(QTP As String, i As Integer, j As Integer, SystID As String, TrgPos As Integer, ByRef strMTag As String, ByRef strMUnit As String, strETag As String, strEUnit As String, ByRef VarTP As String, ByRef VarID As String, ByRef VarDesc As String, ByRef VarVal As Double, ByRef VarUT As String, ByRef TagID As String, ByRef TagUt As String) As Boolean
        Dim S As String
        Dim r01 As Double

        S = GetVarName2(SystID, TrgPos, 2)

        If S <> "" Or strETag <> "" Then
            r01 = GetVarAErr(QTP, i, j)
            If IsGEZero(r01) Then
                VarTP = "E"
                If strETag <> "" And TRG.AbsErr(TrgPos) <> "" Then 'Ho definito un target esterno
                    VarID = strETag
                    If TRG.AbsErr(TrgPos) <> "" Then
                        If TRG.PREF2(TrgPos) = 0 Then
                            VarID = TRG.AbsErr(TrgPos) & Trim(TRG.DELIM2(TrgPos)) & strETag
                        Else
                            VarID = strETag & Trim(TRG.DELIM2(TrgPos)) & TRG.AbsErr(TrgPos)
                        End If
                    End If
                    VarUT = strEUnit
                Else 'Target di default
                    VarID = S
                    VarUT = GetVarUnit(QTP, i)
                End If
                VarDesc = GetVarDesc2(QTP, i, j)
                VarVal = RecalcFromTaskUnits(QTP, VarUT, r01, i)

                ' Subtracting the converted zero removes any fixed offset in the conversion.
                ' Example: if the conversion is x-273.15, an error of 2 gives -271.15 minus
                ' -273.15, which is 2.
                VarVal = VarVal - (RecalcFromTaskUnits(QTP, VarUT, 0, i))

                VarParams_E = VarID <> ""
            End If
        End If
    End Function
    ''' <summary>
    ''' Fills a row with the minimum Q from GetMinQ only when an external tag is given. It always
    ''' passes the tag on through TagParams.
    ''' </summary>
    Public Function VarParams_Qmin(QTP As String, i As Integer, j As Integer, ByRef strMTag As String, ByRef strMUnit As String, strETag As String, strEUnit As String, ByRef VarTP As String, ByRef VarID As String, ByRef VarVal As Double, ByRef VarUT As String, ByRef TagID As String, ByRef TagUt As String) As Boolean
        If strETag <> "" Then 'Ho definito un target esterno
            VarTP = "C"
            VarID = strETag
            VarUT = strEUnit
            VarVal = GetMinQ()
        End If
        TagParams(strMTag, strMUnit, TagID, TagUt)
        ' With strETag empty, VarID keeps the caller's value, so the result reflects what was
        ' passed in.
        VarParams_Qmin = VarID <> ""
    End Function


    ''' <summary>
    ''' Copies a non-blank tag and its unit to the outputs, otherwise empties them. It then clears
    ''' the ByRef inputs, so a tag is handed out once.
    ''' </summary>
    Public Sub TagParams(ByRef tagname As String, ByRef TagUnit As String, ByRef TagID As String, ByRef TagUt As String)
        TagID = ""
        TagUt = ""
        If Trim(tagname) <> "" Then
            TagID = tagname
            TagUt = TagUnit
        End If
        tagname = ""
        TagUnit = ""
    End Sub

End Module
End Namespace
