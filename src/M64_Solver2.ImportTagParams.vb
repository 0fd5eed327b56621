Namespace Torlafen.Net
    Partial Module M64_Solver2
        ''' <summary>
        ''' Retrieve info/params for TAGs to be run by Optimizer and put into an Array
        ''' this simplifies later handling of TAG names, values and other parameters
        ''' </summary>
        ''' <param name="SrcID">Source Unit ID (SRK unit Id for drawing normally, but not always)</param>
        ''' <param name="TagNm">Name of Tag to be optimized</param>
        ''' <param name="RatePos">Position Associated with this Stream (by Rate Position)- typically same as Array pos in BDT</param>
        ''' <param name="ConcPos">Position Associated with this Stream (by Conc Position)- the coordinate position for given variable VarTyp</param>
        ''' <param name="VarTP">Variable Type: varTP (S for Stream, C for Component, T for Temperature, P for Pressure, EPS for Epsilon-effectiveness, V=value)</param>
        ''' <param name="Tp">Name of the Variable (in system terms eg NCV or individual ASH variable name)</param>
        ''' <param name="MValue">Measured Value</param>
        ''' <param name="RValue">Reconcilled Value</param>
        ''' <param name="EValue">Error Value</param>
        ''' <param name="MUnit">Measurement Unit for this item</param>
        ''' <returns>0 normally; 5 if no Tags found; -ve for Error</returns>
        Function RetrieveITagParams(ByRef SrcID() As String, ByRef TagNm() As String, ByRef RatePos() As Integer, ByRef ConcPos() As Integer,
                                    ByRef VarTP() As String, ByRef Tp() As String, ByRef MValue() As Double, ByRef RValue() As Double, ByRef EValue() As Double,
                                    ByRef MUnit() As String, ByVal blnAbsError As Boolean, Optional ByRef MinVal() As String = Nothing, Optional ByRef LastVal() As String = Nothing,
                                    Optional ByRef MasterTag() As String = Nothing) As Integer
            Dim TaskUt As String, StrID As String, StrNm As String, StrUn As String
            Dim StrMinVal As String, StrLastVal As String, StrMasterTg As String
            Dim n As Integer, k As Integer, i As Integer

            ' After an error the arrays stay at their full upper-limit length with only part of
            ' them filled, so callers should check for a negative result before using them.
            On Error GoTo ErrHand
            'first establish upper limits
            i = BDT.Strm.n * (1 + BDT.C.n) + BDT.T.n + BDT.P.n + BDT.X.n + BDT.Eps.n + BDT.A.n

            'set list length to max number and trim list at end
            ReDim SrcID(i), TagNm(i), RatePos(i), ConcPos(i), VarTP(i), Tp(i) 'set upper limit
            ' ReDim sets the upper bound, so each array holds i+1 slots. For example, 3 streams, 2
            ' components and 1 temperature give 3*(1+2)+1 = 10, so the arrays cover indices 0..10.
            ReDim MValue(i), RValue(i), EValue(i), MUnit(i) 'set upper limit
            ' These optional arrays are created here even when the caller omitted them, so the
            ' later writes never hit Nothing.
            ReDim MinVal(i), LastVal(i), MasterTag(i) 'set upper limit

            ' Starts at -1 so the first tag found lands at index 0, and n always holds the last
            ' filled index.
            n = -1
            'Get all Mass Rate variables and add if used
            For i = 1 To BDT.Strm.n

                'check if Stream or Process Tag is used
                TaskUt = GetVarUnit("S", i) 'Streams only for Rate variables)
                IMP_Unpack(BDT.Strm.ImpRef(i), TaskUt, StrID, StrNm, StrUn, StrMinVal, StrLastVal, StrMasterTg, False)

                If Trim(StrNm) <> "" Then
                    n = n + 1
                    SrcID(n) = StrID
                    TagNm(n) = StrNm
                    RatePos(n) = i
                    MValue(n) = BDT.Strm.InV(i)
                    RValue(n) = BDT.Strm.OutV(i)
                    ' blnAbsError picks absolute errors over MErr for every variable type alike.
                    If blnAbsError Then
                        EValue(n) = BDT.Strm.AbsErr(i)
                    Else
                        EValue(n) = BDT.Strm.MErr(i)
                    End If
                    ' The type code comes from GetStrmSymbol and is not always "S", so callers
                    ' must not test rate rows against "S" alone.
                    VarTP(n) = GetStrmSymbol(i)  'S for Stream or SHS, BD or others depending on source of mass balanced streams
                    Tp(n) = BDT.Strm.Tp(i)
                    MUnit(n) = StrUn
                    MinVal(n) = StrMinVal
                    LastVal(n) = StrLastVal
                    MasterTag(n) = StrMasterTg
                End If

                'get concentrations only if stream is mass balanced
                If AreCompsBalanced(i) = True Then
                    For k = 1 To BDT.C.n
                        TaskUt = GetVarUnit("C", i)
                        IMP_Unpack(BDT.C.ImpRef(i, k), TaskUt, StrID, StrNm, StrUn, StrMinVal, StrLastVal, StrMasterTg, False)

                        'check if available
                        If Trim(StrNm) <> "" Then
                            n = n + 1
                            SrcID(n) = StrID
                            TagNm(n) = StrNm
                            RatePos(n) = i
                            ' ConcPos is set only for component rows. Every other row keeps the 0
                            ' left by the initial ReDim.
                            ConcPos(n) = k
                            MValue(n) = BDT.C.InV(i, k)
                            RValue(n) = BDT.C.OutV(i, k)
                            If blnAbsError Then
                                EValue(n) = BDT.C.AbsErr(i, k)
                            Else
                                EValue(n) = BDT.C.MErr(i, k)
                            End If
                            VarTP(n) = "C"
                            Tp(n) = BDT.C.Tp(i, k)
                            MUnit(n) = StrUn
                            MinVal(n) = StrMinVal
                            LastVal(n) = StrLastVal
                            MasterTag(n) = StrMasterTg
                        End If
                    Next k
                End If
            Next i

            'Get temperatures
            For i = 1 To BDT.T.n
                TaskUt = GetVarUnit("T", i)
                IMP_Unpack(BDT.T.ImpRef(i), TaskUt, StrID, StrNm, StrUn, StrMinVal, StrLastVal, StrMasterTg, False)

                'check if available
                If Trim(StrNm) <> "" Then
                    n = n + 1
                    SrcID(n) = StrID
                    TagNm(n) = StrNm
                    ' For non-stream variables this holds the index within that variable's own
                    ' list, not a stream position.
                    RatePos(n) = i
                    MValue(n) = BDT.T.InV(i)
                    RValue(n) = BDT.T.OutV(i)
                    If blnAbsError Then
                        EValue(n) = BDT.T.AbsErr(i)
                    Else
                        EValue(n) = BDT.T.MErr(i)
                    End If
                    VarTP(n) = "T"
                    Tp(n) = BDT.T.Tp(i)
                    MUnit(n) = StrUn
                    MinVal(n) = StrMinVal
                    LastVal(n) = StrLastVal
                    MasterTag(n) = StrMasterTg
                End If
            Next i

            'Get pressures
            For i = 1 To BDT.P.n
                TaskUt = GetVarUnit("P", i)
                IMP_Unpack(BDT.P.ImpRef(i), TaskUt, StrID, StrNm, StrUn, StrMinVal, StrLastVal, StrMasterTg, False)

                'check if available
                If Trim(StrNm) <> "" Then
                    n = n + 1
                    SrcID(n) = StrID
                    TagNm(n) = StrNm
                    RatePos(n) = i
                    MValue(n) = BDT.P.InV(i)
                    RValue(n) = BDT.P.OutV(i)
                    If blnAbsError Then
                        EValue(n) = BDT.P.AbsErr(i)
                    Else
                        EValue(n) = BDT.P.MErr(i)
                    End If
                    VarTP(n) = "P"
                    Tp(n) = BDT.P.Tp(i)
                    MUnit(n) = StrUn
                    MinVal(n) = StrMinVal
                    LastVal(n) = StrLastVal
                    MasterTag(n) = StrMasterTg
                End If
            Next i

            'Get X  variables
            For i = 1 To BDT.X.n
                TaskUt = GetVarUnit("X", i)
                IMP_Unpack(BDT.X.ImpRef(i), TaskUt, StrID, StrNm, StrUn, StrMinVal, StrLastVal, StrMasterTg, False)

                'check if available
                If Trim(StrNm) <> "" Then
                    n = n + 1
                    SrcID(n) = StrID
                    TagNm(n) = StrNm
                    RatePos(n) = i
                    MValue(n) = BDT.X.InV(i)
                    RValue(n) = BDT.X.OutV(i)
                    If blnAbsError Then
                        EValue(n) = BDT.X.AbsErr(i)
                    Else
                        EValue(n) = BDT.X.MErr(i)
                    End If
                    VarTP(n) = "X"
                    Tp(n) = BDT.X.Tp(i)
                    MUnit(n) = StrUn
                    MinVal(n) = StrMinVal
                    LastVal(n) = StrLastVal
                    MasterTag(n) = StrMasterTg
                End If
            Next i

            'Get EPS- effectiveness variables
            For i = 1 To BDT.Eps.n
                TaskUt = GetVarUnit("EPS", i)
                IMP_Unpack(BDT.Eps.ImpRef(i), TaskUt, StrID, StrNm, StrUn, StrMinVal, StrLastVal, StrMasterTg, False)

                'check if available
                If Trim(StrNm) <> "" Then
                    n = n + 1
                    SrcID(n) = StrID
                    TagNm(n) = StrNm
                    RatePos(n) = i
                    MValue(n) = BDT.Eps.InV(i)
                    RValue(n) = BDT.Eps.OutV(i)
                    If blnAbsError Then
                        EValue(n) = BDT.Eps.AbsErr(i)
                    Else
                        EValue(n) = BDT.Eps.MErr(i)
                    End If
                    VarTP(n) = "EPS"
                    Tp(n) = BDT.Eps.Tp(i)
                    MUnit(n) = StrUn
                    MinVal(n) = StrMinVal
                    LastVal(n) = StrLastVal
                    MasterTag(n) = StrMasterTg
                End If
            Next i

            'Get other variables
            For i = 1 To BDT.A.n
                TaskUt = GetVarUnit("V", i)
                IMP_Unpack(BDT.A.ImpRef(i), TaskUt, StrID, StrNm, StrUn, StrMinVal, StrLastVal, StrMasterTg, False)

                'check if available
                If Trim(StrNm) <> "" Then
                    n = n + 1
                    SrcID(n) = StrID
                    TagNm(n) = StrNm
                    RatePos(n) = i
                    MValue(n) = BDT.A.InV(i)
                    RValue(n) = BDT.A.OutV(i)
                    If blnAbsError Then
                        EValue(n) = BDT.A.AbsErr(i)
                    Else
                        EValue(n) = BDT.A.MErr(i)
                    End If
                    VarTP(n) = "V"
                    Tp(n) = BDT.A.Tp(i)
                    MUnit(n) = StrUn
                    MinVal(n) = StrMinVal
                    LastVal(n) = StrLastVal
                    MasterTag(n) = StrMasterTg

                End If
            Next i

            ' n = 0 still means one tag was found, at index 0.
            If n >= 0 Then 'n = 0 for at least one tag found
                'trim arrays to final length
                ReDim Preserve SrcID(n), TagNm(n), RatePos(n), ConcPos(n), VarTP(n), Tp(n)
                ReDim Preserve MValue(n), RValue(n), EValue(n), MUnit(n)
                ReDim Preserve MinVal(n), LastVal(n), MasterTag(n)
            Else
                'if no Tags found, make arrays with one blank entry to avoid failure
                n = 0
                ' With no tags, every array is left holding one default entry at index 0, so
                ' callers that index element 0 do not fail. Check the return value of 5 rather
                ' than the array contents.
                ReDim SrcID(n), TagNm(n), RatePos(n), ConcPos(n), VarTP(n), Tp(n)
                ReDim MValue(n), RValue(n), EValue(n), MUnit(n)
                ReDim Preserve MinVal(n), LastVal(n), MasterTag(n)
                Return 5 ' Error Code 5 (No Tags found)
            End If
ErrHand:
            ' Success also falls through to here, so the result is 0 only because Err.Number is 0
            ' when no error was raised; any runtime error returns its number negated.
            Return -Err.Number
        End Function

        ''' <summary>
        ''' Retrieve all current params for a given Solver scenario/Task
        ''' All params stored in a Param Array for now
        ''' </summary>
        ''' <param name="ValArr">Array of parameters on the ParamList </param>
        ''' <returns>0 normally; -ve for Error </returns>
        ''' <remarks>Later may give more specific info on params stored</remarks>
        Function RetrieveTaskParams(ByRef ValArr As Object(,)) As Integer
            On Error GoTo ErrHand
            'First handle Excel
            M50_Excel.QuitExcel()
            CursorWait2Current()

            ' Any array from an earlier call is dropped before ValArr is handed, by reference, to
            ' the export.
            ValArr = Nothing
            M50_Excel.ResultsToExcel2(ValArr, False)
' Reached both on success and on error, so the wait cursor is always restored. The result is 0
' unless an error was raised.
ErrHand:
            CursorDefault2Current()
            Return -Err.Number
        End Function
    End Module
End Namespace
