Imports Torlafen.Net.M82_Libra

Imports Torlafen.Net.M62_Solver


Namespace Torlafen.Net
Partial Module M66_Calc

    Public Function UpdateStrmSymbol(strOldRef As String, blnToIdx As Boolean) As String
        'blnToIdx = True : value inside <> is a Stream ID
        'blnToIdx = False: value inside <> is a Stream index
        UpdateStrmSymbol = strOldRef
        Dim strObjAbbr = GetSubstring(strOldRef, "[", "<", 0, 0)
        ' Only stream references are rewritten; any other object reference is returned as is.
        If strObjAbbr <> "S" Then Exit Function

        Dim strID = GetSubstring(strOldRef, "<", ">", 0, 0)
        If strID = "" Then Exit Function

        Dim objIdx As Integer
        If blnToIdx Then
            objIdx = GetVectorIdx(1, strID, BDT.Strm.ID)
        Else
            ' Val reads only leading digits, so "12a" gives 12 and a non-numeric ID gives 0, which
            ' the next check rejects.
            objIdx = Val(strID)
        End If
        ' An unknown or zero index leaves the reference unchanged.
        If objIdx <= 0 Then Exit Function

        Dim strNewRef = GetStrmSymbol(objIdx)
        ' Only the symbol is refreshed; the text inside <> is kept exactly as given.
        UpdateStrmSymbol = "[" & strNewRef & "<" & strID & ">]"
    End Function

    Public Function PutValues(strFormula As String, blnArgsToBasic As Boolean, blnVarsToBasic As Boolean, blnInputVals As Boolean, ByRef ErrNum As Integer, Optional ByRef strErrMess As String = "") As String
        'blnArgsToBasic = True: Bool  Args -> Basic Args: Bool  Args values should be inserted for each iteration
        'blnVarsToBasic = True: Vars  Args -> Basic Args: Var   Args values should be inserted for each iteration
        'blnArgsToBasic = False: Basic Args -> True / False: Bool  Args values assessed if formula is used for Bool value
        'blnVarsToBasic = False: Basic Args -> Value      : Var   Args values assessed if formula is used for Var value
        'blnInputVals   = True : InputRxn/VapPress, Demand, S/T, P/VLE, T/P, VFrac, Duty, H/Duty, Pwr: filled if formula used to calculate vars for other objects
        'blnInputVals   = False: InputRxn/VapPress, Demand, S/T, P/VLE, T/P, VFrac, Duty, H/Duty, Pwr: cleared so as to not overwrite user entries
        strFormula = strFormula.Trim.ToUpper
        PutValues = strFormula
        ' An empty formula returns "" and leaves the stored flags unchanged.
        If PutValues = "" Then Exit Function
        ' These stay at module level after this call returns and are replaced on the next call.
        L_ArgsToBasic = blnArgsToBasic
        L_VarsToBasic = blnVarsToBasic
        L_InputVals = blnInputVals

        Dim strAdd = PutValues

        strAdd = PutIEE(strAdd, blnInputVals)

        strAdd = PutAVG(strAdd, blnInputVals)
        strAdd = PutAVGT(strAdd)
        strAdd = PutXPS(strAdd)
        strAdd = PutTPS(strAdd)

        Dim strCurFormula = ""
        Do
            Dim iStr As Integer
            Dim iAbbr = GetSubstring(strAdd, "[", "<", iStr, 0)
            If iAbbr = "" Then Exit Do

            Dim iStart As Integer : Dim iEnd As Integer
            Dim iDisp = GetSubstring(strAdd, "<", ">", iStart, iEnd)
            If iDisp = "" Then Exit Do

            Dim strRetVal0 = ""
            Dim strAdd2 = PutValues2(iAbbr, iDisp, ErrNum, strRetVal0)
            If ErrNum <> 0 Then
            End If

            strCurFormula &= Left(strAdd, iStr - 1) & "(" & strAdd2 & ")"
            strAdd = Mid(strAdd, iEnd + 1)
        Loop
        If strAdd <> "" Then strCurFormula &= strAdd

        strCurFormula = PutBools(strCurFormula, ErrNum)

        strCurFormula = ReplaceCode(strCurFormula, " ", "") 'Internal Calc won't work with spaces
        ' "(-2)" becomes "(0-2)", giving the binary form.
        strCurFormula = ReplaceCode(strCurFormula, "(-", "(0-") 'Internal Calc won't work with unary minus sign
        strCurFormula = ReplaceCode(strCurFormula, "(+", "(0+") 'Internal Calc won't work with unary plus sign
        strCurFormula = ReplaceCode(strCurFormula, ",-", ",0-") 'Internal Calc won't work with unary minus sign
        strCurFormula = ReplaceCode(strCurFormula, ",+", ",0+") 'Internal Calc won't work with unary plus sign

        Dim dblValue As Double = PutValues3(strCurFormula, ErrNum, strErrMess)
        ' Str always adds a leading space for non-negative values and uses a period as the decimal
        ' separator, so 2.5 becomes " 2.5" on any locale.
        PutValues = Str(dblValue)
    End Function

End Module
End Namespace
