' Builds the solver's export list of variables and supplies the checks used when those values are
' exported. RetrieveVarParams scans BDT in a fixed order and fills ten parallel arrays, one slot
' per exported quantity, then appends a QMIN entry or returns a code when nothing qualifies.
' IsOutOfExport, IsOutOfExportC and ElimValueNN decide per value whether it is exported or
' replaced by 8.0E+29. These decisions use the OutOfExp flags, GetMinQ and SLV.StatusMax.
' GetKineticHNS is separate: it gathers stream and node conditions and returns the result of
' GetStrmKEn.
Option Strict Off
Option Explicit On

Namespace Torlafen.Net
Partial Module M64_Solver2
    ''' <summary>
    ''' Fills VarID, VarDesc, VarVal, ValueTP, VarUT, TagID, TagUt, QTP, QIDX and QIDX2 so that one
    ''' index means the same variable in every array. The order is streams (total, then components),
    ''' T, P, X, EPS, V, reactive extents, HTC, Q, and finally QMIN. The function returns 0 when
    ''' QMIN is added. It returns 10, 11 or 8 when no variable qualifies, and minus the error number
    ''' on a runtime error.
    ''' </summary>
    Function RetrieveVarParams(ByRef VarID() As String, ByRef VarDesc() As String, ByRef VarVal() As Double, _
                            ByRef ValueTP() As String, ByRef VarUT() As String, _
                            ByRef MINQ As Double, ByRef TagID() As String, _
                            ByRef TagUt() As String, _
                            Optional ByRef QTP() As String = Nothing, _
                            Optional ByRef QIDX() As String = Nothing, _
                            Optional ByRef QIDX2() As String = Nothing _
                            ) As Integer

        'rotina que atribui valores as variaves de projeto (qdo da sua resolue no Solver)

        On Error GoTo L0

        Dim i As Integer
        Dim J As Integer
        Dim n As Integer
        Dim NTotal As Integer
        Dim k As Integer        'its S stream number
        Dim VarName As String
        Dim strTP As String
        Dim ETag As String
        Dim TRGS As TypeTRG
        Dim TGID As Integer

        Dim MTag As String
        Dim MUnit As String
        Dim EUnit As String

        TGID = 0
        MTag = ""
        MUnit = ""

        ' TRG is saved here and restored at L0, which is reached both normally and through On
        ' Error, so changes made to TRG during the scan never outlive the call.
        TRGS = M03_Declar2.CloneObj(TRG)

        ' TGID stays 0 without an ExpTarget; it shapes every export name and later picks return
        ' code 11 or 8.
        If BDT.ExpTarget <> "" Then TGID = GetTargetIdx(BDT.ExpTarget)


        'determina n maximo de variaveis existentes 
        n = 3 * (BDT.Strm.n * (1 + BDT.C.n) + BDT.T.n + BDT.P.n + BDT.X.n + BDT.Eps.n + BDT.A.n)
        ' This is an upper bound with three slots per item, and Exch.n is counted twice because
        ' both the HTC loop and the Q loop use it. Example: 2 streams, 3 components and everything
        ' else zero gives 3*(2*(1+3)) = 24, +1 = 25, so indexes run 0..25.
        n += 3 * (BDT.Node.n * BDT.Reac.n + BDT.Exch.n + BDT.Exch.n) + 1
        ReDim VarID(n)
        ReDim VarDesc(n)
        ReDim VarVal(n)
        ReDim ValueTP(n)
        ReDim VarUT(n)
        ReDim TagID(n)
        ReDim TagUt(n)
        ReDim QTP(n)
        ReDim QIDX(n)
        ReDim QIDX2(n)

        'search unk stream values
        n = 0
        ' NTotal is handed to every RetrieveVarType call and is only reset once the QMIN slot is
        ' known.
        NTotal = n
        For k = 1 To BDT.Strm.n

            'total flow + compounds (inclui propriedades globais e fisicas)
            VarName = GetExportName("S", k, 0, TGID)

            ' Only the first character of the stored type code is kept as the value type.
            strTP = Left(BDT.Strm.Tp(k), 1) '  "M"
            Call AnalImpRef("S", k, 0, "", MTag, MUnit, "", "", "")
            EXP_Unpack(BDT.Strm.ExpTag(k), MUnit, ETag, EUnit, True)

            ' An item is listed when it has an export tag, or unconditionally when OutOfExp2(3) is
            ' 0; the same test guards every later loop.
            If ETag <> "" Or BDT.OutOfExp2(3) = 0 Then

                Call VarParams_All(n, "S", k, 0, strTP, VarName, TGID, MTag, MUnit, ETag, EUnit, ValueTP, VarID, VarDesc, VarVal, VarUT, TagID, TagUt)

                ' The stream entry is recorded as "MF" or "M" (chosen by StS) when EnS is 0, and
                ' as "HF" otherwise.
                If BDT.EnS(k) = 0 Then
                    If BDT.StS(k) = 0 Then
                        'a entalpia na maioria dos solvers, no caso de varivel apenas, tem que estar visvel. No entanto creio que o caso de Qmin cai dentro requer tambm que seja Zmin (s mudo)
                        RetrieveVarType("MF", k, 0, n, NTotal, QTP, QIDX, QIDX2)
                    Else
                        RetrieveVarType("M", k, 0, n, NTotal, QTP, QIDX, QIDX2)
                    End If
                Else
                    RetrieveVarType("HF", k, 0, n, NTotal, QTP, QIDX, QIDX2)
                End If
            End If

            ' Components are listed only for more than one component and EnS(k) = 0. Their type
            ' and reference come from the model stream BDT.MS(k), while the name and export tag
            ' use k itself.
            If BDT.C.n > 1 Then
                If BDT.EnS(k) = 0 Then
                    For i = 1 To BDT.C.n

                        VarName = GetExportName("C", k, i, TGID)

                        strTP = Left(BDT.C.Tp(BDT.MS(k), i), 1)  ' "C"

                        Call AnalImpRef("C", BDT.MS(k), i, "", MTag, MUnit, "", "", "")
                        EXP_Unpack(BDT.C.ExpTag(k, i), MUnit, ETag, EUnit, True)

                        If ETag <> "" Or BDT.OutOfExp2(3) = 0 Then

                            Call VarParams_All(n, "C", k, i, strTP, VarName, TGID, MTag, MUnit, ETag, EUnit, ValueTP, VarID, VarDesc, VarVal, VarUT, TagID, TagUt)
                            RetrieveVarType("C", k, i, n, NTotal, QTP, QIDX, QIDX2)
                        End If

                    Next i
                End If
            End If

        Next k

        'temperatures
        For i = 1 To BDT.T.n
            VarName = GetExportName("T", i, 0, TGID)

            strTP = Left(BDT.T.Tp(i), 1) '  "M"
            Call AnalImpRef("T", i, 0, "", MTag, MUnit, "", "", "")
            EXP_Unpack(BDT.T.ExpTag(i), MUnit, ETag, EUnit, True)

            If ETag <> "" Or BDT.OutOfExp2(3) = 0 Then

                Call VarParams_All(n, "T", i, 0, strTP, VarName, TGID, MTag, MUnit, ETag, EUnit, ValueTP, VarID, VarDesc, VarVal, VarUT, TagID, TagUt)
                RetrieveVarType("T", i, 0, n, NTotal, QTP, QIDX, QIDX2)
            End If
        Next i


        'pressures
        For i = 1 To BDT.P.n
            VarName = GetExportName("P", i, 0, TGID)

            strTP = Left(BDT.P.Tp(i), 1) '  "M"
            Call AnalImpRef("P", i, 0, "", MTag, MUnit, "", "", "")
            EXP_Unpack(BDT.P.ExpTag(i), MUnit, ETag, EUnit, True)
            If ETag <> "" Or BDT.OutOfExp2(3) = 0 Then
                Call VarParams_All(n, "P", i, 0, strTP, VarName, TGID, MTag, MUnit, ETag, EUnit, ValueTP, VarID, VarDesc, VarVal, VarUT, TagID, TagUt)
                RetrieveVarType("P", i, 0, n, NTotal, QTP, QIDX, QIDX2)
            End If
        Next i

        'QUALITIES
        For i = 1 To BDT.X.n
            VarName = GetExportName("X", i, 0, TGID)

            strTP = Left(BDT.X.Tp(i), 1)     ' "X"
            Call AnalImpRef("X", i, 0, "", MTag, MUnit, "", "", "")
            EXP_Unpack(BDT.X.ExpTag(i), MUnit, ETag, EUnit, True)
            If ETag <> "" Or BDT.OutOfExp2(3) = 0 Then
                Call VarParams_All(n, "X", i, 0, strTP, VarName, TGID, MTag, MUnit, ETag, EUnit, ValueTP, VarID, VarDesc, VarVal, VarUT, TagID, TagUt)
                RetrieveVarType("X", i, 0, n, NTotal, QTP, QIDX, QIDX2)
            End If
        Next i

        'uncertain log
        For i = 1 To BDT.Eps.n
            VarName = GetExportName("EPS", i, 0, TGID)

            strTP = Left(BDT.Eps.Tp(i), 1) '  "M"
            Call AnalImpRef("EPS", i, 0, "", MTag, MUnit, "", "", "")
            EXP_Unpack(BDT.Eps.ExpTag(i), MUnit, ETag, EUnit, True)
            If ETag <> "" Or BDT.OutOfExp2(3) = 0 Then
                Call VarParams_All(n, "EPS", i, 0, strTP, VarName, TGID, MTag, MUnit, ETag, EUnit, ValueTP, VarID, VarDesc, VarVal, VarUT, TagID, TagUt)
                RetrieveVarType("EPS", i, 0, n, NTotal, QTP, QIDX, QIDX2)
            End If
        Next i

        'goal seek vars
        For i = 1 To BDT.A.n

            VarName = GetExportName("V", i, 0, TGID)

            strTP = Left(BDT.A.Tp(i), 1) '  "M"
            Call AnalImpRef("V", i, 0, "", MTag, MUnit, "", "", "")
            EXP_Unpack(BDT.A.ExpTag(i), MUnit, ETag, EUnit, True)

            If ETag <> "" Or BDT.OutOfExp2(3) = 0 Then

                Call VarParams_All(n, "V", i, 0, strTP, VarName, TGID, MTag, MUnit, ETag, EUnit, ValueTP, VarID, VarDesc, VarVal, VarUT, TagID, TagUt)
                RetrieveVarType("V", i, 0, n, NTotal, QTP, QIDX, QIDX2)
            End If


        Next i

        MTag = ""
        MUnit = ""
        'reactive flows (if there) (new version)
        For i = 1 To BDT.RNode.n
            For J = 1 To BDT.RNode.NR(i)
                VarName = GetExportName("RE", BDT.RNode.Node(i), BDT.RNode.Reac(i, J), TGID)

                strTP = ValTP.n
                MUnit = GetRExtentUnit(BDT.U.Flow)

                EXP_Unpack(BDT.RNode.ExpTagRE(i, J), MUnit, ETag, EUnit, True)
                If ETag <> "" Or BDT.OutOfExp2(3) = 0 Then
                    ' VarParams_R writes straight into slot n, and n advances only when it returns
                    ' True. A rejected entry's slot is therefore overwritten by the next one, but
                    ' RetrieveVarType is still called for it.
                    If VarParams_R("RE", i, J, VarName, TGID, MTag, MUnit, ETag, EUnit, ValueTP(n), VarID(n), VarDesc(n), _
                                   VarVal(n), VarUT(n), TagID(n), TagUt(n)) = True Then
                        n = n + 1
                    End If
                    RetrieveVarType("RE", i, J, n, NTotal, QTP, QIDX, QIDX2)
                End If
            Next J
        Next i

        'Exchangers HTC (new version)
        For i = 1 To BDT.Exch.n

            'flow  (new version)
            VarName = GetExportName("HTC", i, 0, TGID)
            strTP = ValTP.n
            MUnit = BDT.U.HTC

            EXP_Unpack(BDT.Exch.ExpTagHTC(i), MUnit, ETag, EUnit, True)
            If ETag <> "" Or BDT.OutOfExp2(3) = 0 Then
                ' Same slot-reuse rule as for reactive extents, using the HTC unit directly.
                If VarParams_R("HTC", i, 0, VarName, TGID, MTag, MUnit, ETag, EUnit, ValueTP(n), VarID(n), VarDesc(n), _
                               VarVal(n), VarUT(n), TagID(n), TagUt(n)) = True Then
                    n = n + 1
                End If
                RetrieveVarType("HTC", i, 0, n, NTotal, QTP, QIDX, QIDX2)
            End If

        Next i

        'Exchangers total heat flow
        For i = 1 To BDT.Exch.n
            'flow  (new version)
            VarName = GetExportName("Q", i, 0, TGID)

            strTP = ValTP.n
            ' The heat-flow unit is derived from the flow and heat units.
            MUnit = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)

            EXP_Unpack(BDT.Exch.ExpTagQ(i), MUnit, ETag, EUnit, True)

            If ETag <> "" Or BDT.OutOfExp2(3) = 0 Then
                If VarParams_R("Q", i, 0, VarName, TGID, MTag, MUnit, ETag, EUnit, ValueTP(n), VarID(n), VarDesc(n), _
                               VarVal(n), VarUT(n), TagID(n), TagUt(n)) = True Then
                    n = n + 1
                End If
                RetrieveVarType("Q", i, 0, n, NTotal, QTP, QIDX, QIDX2)
            End If
        Next i


        ' Walks back over empty trailing slots so that n ends on the last filled VarID, or on -1
        ' when none was filled. Example: entries in 0..4 with n = 5 empty gives n = 4.
        Do
            If n < 0 Then
                Exit Do
            End If
            If VarID(n) <> "" Then
                Exit Do
            End If
            n = n - 1
        Loop

        MINQ = GetMinQ()

        ' QMIN is appended after the last variable, or at index 0 when no variable exists but
        ' ExpQmin is set. ReDim Preserve keeps the entries already filled.
        If n >= 0 Or BDT.ExpQmin <> "" Then
            'add Qmin variable if n >= 0
            n = n + 1
            NTotal = n


            MUnit = GetVarUnit("QMIN", 0)
            EXP_Unpack(BDT.ExpQmin, MUnit, ETag, EUnit, True)

            ' Without an explicit QMIN tag, a default name is built from GetQminName prefixed by
            ' the trimmed SQL.EPrefix.
            If String.IsNullOrEmpty(ETag) Then
                ETag = GetQminName(1, 0)
                ETag = Trim(SQL.EPrefix) & ETag
            End If

            'increase vector dimensions
            ReDim Preserve VarID(n)
            ReDim Preserve VarDesc(n)
            ReDim Preserve VarVal(n)
            ReDim Preserve ValueTP(n)
            ReDim Preserve VarUT(n)
            ReDim Preserve TagID(n)
            ReDim Preserve TagUt(n)
            ReDim Preserve QTP(n)
            ReDim Preserve QIDX(n)
            ReDim Preserve QIDX2(n)

            ' The description is set only when VarParams_Qmin succeeds, and it is localised
            ' through Msg unless in DLL mode. The QTP, QIDX and QIDX2 fields are set in every
            ' case.
            If VarParams_Qmin("QMIN", 0, 0, MTag, MUnit, ETag, EUnit, ValueTP(n), VarID(n), VarVal(n), VarUT(n), TagID(n), TagUt(n)) = True Then
                VarDesc(n) = "Rel.value of least-square function"
                If TSK.DLLMode = False Then VarDesc(n) = Msg(1631, -1) 'Rel.value of least-square function"
            End If
            QTP(n) = "QMIN"
            QIDX(n) = "1"
            QIDX2(n) = "0"
        Else
            'either residence time is variable (do not use or available variables as unknowns
            n = 0
            ' When nothing qualifies, every array shrinks to one slot. The result is 10 without a
            ' target, 11 with a target whose index is 0, and 8 otherwise.
            ReDim VarID(n)
            ReDim VarDesc(n)
            ReDim VarVal(n)
            ReDim ValueTP(n)
            ReDim VarUT(n)
            ReDim TagID(n)
            ReDim TagUt(n)
            ReDim QTP(n)
            ReDim QIDX(n)
            ReDim QIDX2(n)
            If BDT.ExpTarget = "" Then
                RetrieveVarParams = 10
            Else
                If TGID = 0 Then    'will not export F0,A0 component (a targets)
                    '...then keep this F0/A0 file equal/smaller than the DTF/RTF file (under the same SIMSEP)"
                    RetrieveVarParams = 11
                Else
                    RetrieveVarParams = 8
                End If
            End If
        End If

L0:
        ' A runtime error is reported as a negative result, so callers can tell it apart from the
        ' positive codes.
        If Err.Number <> 0 Then RetrieveVarParams = -Err.Number

        TRG = M03_Declar2.CloneObj(TRGS)

    End Function
    ''' <summary>
    ''' Returns True when the value is out of export, and False when it must be exported. Some False
    ''' paths also set dblVal to 8.0E+29. Example: ValueTP "C", QTP "T", OutOfExp2(1) = 0, StatusMax
    ''' = 5, MinQ = 7 sets dblVal to 8.0E+29 and returns False.
    ''' </summary>
    Function IsOutOfExport(ValueTP As String, QTP As String, Optional ByRef dblVal As Double = 0) As Boolean

        Dim MinQ As Double
        Dim pos As Integer

        Dim out1 As Boolean


        out1 = True
        ' MinQ is read once and shared by every branch below.
        MinQ = GetMinQ()    'relative least squares function

        Select Case ValueTP

            Case "M"

                If BDT.OutOfExp2(0) = 1 Then
                    Return out1
                End If
            Case "C"

                Select Case QTP
                    Case "QMIN"
                        ' For QMIN only dblVal is capped at 999; the result still comes from the
                        ' per-type flag lookup at the end.
                        If MinQ > 999 Then dblVal = 999

                    Case Else

                        If BDT.OutOfExp2(1) = 1 Then
                            Return out1
                        End If

                        If SLV.StatusMax > 0 Then
                            If MinQ > SLV.StatusMax Then
                                dblVal = 8.0E+29
                                out1 = False
                                Return out1
                            End If
                        End If
                        If MinQ >= 999 Then
                            dblVal = 8.0E+29
                            out1 = False
                            Return out1
                        End If

                End Select

            Case "E"
                If BDT.OutOfExp2(2) = 1 Then
                    Return out1
                End If

                ' For "E" the 999 limit is tested before StatusMax, while for "C" StatusMax comes
                ' first; both set the same value and result.
                If MinQ >= 999 Then
                    dblVal = 8.0E+29
                    out1 = False
                    Return out1
                ElseIf SLV.StatusMax > 0 Then
                    If MinQ > SLV.StatusMax Then
                        dblVal = 8.0E+29
                        out1 = False
                        Return out1
                    End If
                End If


        End Select

        ' Any case not settled above falls back to the per-quantity flag found through
        ' GetVarVectorIdx. The result is True only when that flag is 1.
        pos = GetVarVectorIdx(0, QTP, G_OutOfExp)
        With BDT
            If .OutOfExp(pos) = 1 Then
                'OK continue
            Else
                out1 = False

            End If
        End With

        Return out1

    End Function

    ''' <summary>
    ''' Only component quantities (VarTP.C) with no export tag can be excluded. Exclusion happens
    ''' when AreCompsBalanced(Idx) is False, or when the model stream's value type is ValTP.f and
    ''' its input, output and error are all zero.
    ''' </summary>
    Function IsOutOfExportC(ValueTP As String, QTP As String, Idx As Integer, Idx2 As Integer) As Boolean
        Dim MS As Integer
        Dim ExpUnit As String
        Dim ExpTag As String
        Dim stType As String
        Dim VInPUT As Double
        Dim VOPUT As Double
        ' This local Err hides the Visual Basic Err object inside this function.
        Dim Err As Double
        ExpTag = ""
        ExpUnit = ""
        stType = ""

        IsOutOfExportC = False

        If (QTP = VarTP.C) Then
            Call EXP_Unpack(BDT.C.ExpTag(Idx, Idx2), ExpUnit, ExpTag, stType, True)

            If ExpTag = "" Then
                'checar tmb fixo, nao exportado
                If AreCompsBalanced(Idx) = False Then
                    IsOutOfExportC = True 'componentes com variaveis independentes 
                Else
                    'ID stream modelo / idx2 nao existe -> nao tem comp
                    MS = BDT.MS(Idx)
                    stType = GetValType(QTP, MS, Idx2)
                    If stType = ValTP.f Then

                        'se (existir), experimentar/pegar INPUT/out 
                        'condicao indeterminação variavel exportada e mandar para Solver
                        VInPUT = GetVarInpValue(QTP, MS, Idx2)
                        VOPUT = GetVarOutValue(QTP, MS, Idx2)
                        Err = GetVarError(QTP, MS, Idx2)

                        ' A negative error is read as a percentage of the output value. Example:
                        ' Err = -2 with VOPUT = 50 gives |(-2*50)/100| = 1.
                        If Err < 0 Then Err = Math.Abs(Err * VOPUT / 100)

                        If IsNonZero(VInPUT) Or IsNonZero(VOPUT) Or IsNonZero(Err) _
                        Then
                            'OK continue
                        Else
                            'variavel gerada que NAO DEVE SER EXPORTADA (isso funciona apenas para componentes)
                            IsOutOfExportC = True
                        End If
                    Else
                        'OK continue
                    End If


                End If

            End If
        End If

    End Function

    ''' <summary>
    ''' For value types other than "M", a quantity whose type in BDT_Solv is ValTP.NN comes back as
    ''' 8.0E+29; otherwise VarVal is returned unchanged. An exception from the lookup is swallowed,
    ''' and the Finally check still runs on whatever value holds.
    ''' </summary>
    Function ElimValueNN(ValueTP As String, QTP As String, VarVal As Double, Idx As Integer, Idx2 As Integer) As Double
        Dim value As String
        value = ""

        If ValueTP = "M" Then

        Else

            Try
                value = GetValTypeX(QTP, Idx, Idx2, BDT_Solv)
            Catch ex As Exception

            Finally
                If value = ValTP.NN Then
                    VarVal = 8.0E+29
                End If

            End Try
        End If
        Return VarVal
    End Function

    ''' <summary>
    ''' Returns 0 with CError False when the diameter is not positive. It returns 0 with CError True
    ''' when GetStrmKEn reports failure through hnKE, and otherwise its result. Dens is filled by
    ''' GetStrmKEn.
    ''' </summary>
    Function GetKineticHNS(HNodePos As Integer, StrmPos As Integer, _
                               IStrmPos As Integer, FlowCor As Double, _
                               ByRef Dens As Double, _
                               ByRef CError As Boolean, Optional ByVal ToBasicSI As Boolean = False) As Double

        Dim EntroPos As Integer
        Dim tempC As Double
        Dim Press As Double
        Dim XWet As Double
        Dim SG As Double
        Dim Kenth As Double
        Dim Mw As Double
        Dim ModId As Integer
        Dim ModIdV As Integer
        Dim hnKE As Boolean
        Dim Diam As Double
        Dim WetnPos As Integer

        ' Outputs are cleared first, so an early exit leaves Dens at 0 and CError False.
        CE.ErrNum = 0
        Dens = 0
        CError = False

        Diam = GetDiamVal(StrmPos)
        If IsLEZero(Diam) Then
            GetKineticHNS = 0
            Exit Function
        End If

        ' Temperature, pressure, wetness and SG come from the incoming stream at the node, while
        ' ModIdV comes from StrmPos itself.
        Call ParamsHN(HNodePos, IStrmPos, False, ModId, tempC, Press, XWet, SG, WetnPos, EntroPos)
        'ModId based on the incoming petro. stream (as that providing the sg)
        Call ParamsS(StrmPos, ModIdV, 0, 0, 0, False, False)

        'convert flow to Basic international units (C,Pa)

        If ToBasicSI Then
            ' With ToBasicSI the inputs are converted to K, Pa and a fraction, and the same flag
            ' is passed on to GetStrmKEn.
            tempC = RecalcT(BDT.U.Temp, "K", tempC)
            Press = RecalcP(BDT.U.Pres, "PA", Press)
            XWet = RecalcX(BDT.U.Wetn, "%/100", XWet)
            If IsGTZero(SG) Then
                'not need for now
            End If
        End If

        ' A non-positive pressure is replaced by the node's pressure output only when HyN for that
        ' node is above zero; otherwise it stays as it was.
        If IsLEZero(Press) Then
            'check incomming stream pressure
            Dim XPos As Integer
            XPos = BDT.HNode.Node(HNodePos)
            If BDT.Node.HyN(BDT.HNode.Node(HNodePos)) > 0 Then
                Press = BDT.P.OutV(BDT.Node.Pres(XPos))
            End If
        End If
        ' A stream without its own model falls back to GetFakeModel of the node-side model.
        If ModIdV = 0 Then
            ModIdV = GetFakeModel(ModId)        'use original model
        End If
        Kenth = GetStrmKEn(StrmPos, ModIdV, FlowCor, tempC, Press, XWet, ToBasicSI, Dens, hnKE)

        CError = Not hnKE
        If CError Then GetKineticHNS = 0 : Exit Function
        GetKineticHNS = Kenth

    End Function


End Module
End Namespace
