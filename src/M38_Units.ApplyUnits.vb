' Converts the model's stored values between user-chosen units and basic SI, with ToBasicSI
' picking the direction. Each ApplyUnits_ routine rewrites one entry of a BDT table in place. It
' converts the error first with RecalcERR, which can turn a negative percentage into an absolute
' error using the still-unconverted input value, and then the values with RecalcVAL and
' RecalcAbsErr. UnitsSLV rescales the solver arrays s and SV for measured variables by the square
' of each quantity's factor, but only once the data is solved. The remaining functions supply the
' shared arithmetic, a Monte Carlo perturbation of an input value, and unit name and description
' lookups by type code.
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Torlafen.Net
Partial Module M38_Units

    ''' <summary>
    ''' Converts pressure entry PresPos in place. MErr has to be converted before InV, because
    ''' RecalcERR reads InV to turn a percentage error into an absolute one; converting InV first
    ''' would apply uFactP to that error twice.
    ''' </summary>
    Public Sub ApplyUnits_Pres(ByVal PresPos As Integer, ByVal ToBasicSI As Boolean,
                               ByVal ToAbsError As Boolean)
        Dim i As Integer
        i = PresPos
        BDT.P.MErr(i) = RecalcERR(BDT.P.MErr(i), BDT.P.Tp(i), BDT.P.InV(i), uFactP, ToBasicSI, ToAbsError)
        ' Only pressure values carry the offset uRefP. MErr and AbsErr take the factor alone,
        ' since shifting the zero point does not change a spread.
        BDT.P.InV(i) = RecalcVAL(BDT.P.InV(i), uFactP, uRefP, ToBasicSI)
        BDT.P.OutV(i) = RecalcVAL(BDT.P.OutV(i), uFactP, uRefP, ToBasicSI)
        BDT.P.AbsErr(i) = RecalcAbsErr(BDT.P.AbsErr(i), uFactP, ToBasicSI)
    End Sub

    ''' <summary>
    ''' Same order as the pressure routine, but with uFactX and a zero offset, so values are only
    ''' scaled.
    ''' </summary>
    Public Sub ApplyUnits_Wetn(ByVal WetnPos As Integer, ByVal ToBasicSI As Boolean,
                               ByVal ToAbsError As Boolean)
        Dim i As Integer
        i = WetnPos
        BDT.X.MErr(i) = RecalcERR(BDT.X.MErr(i), BDT.X.Tp(i), BDT.X.InV(i), uFactX, ToBasicSI, ToAbsError)
        BDT.X.InV(i) = RecalcVAL(BDT.X.InV(i), uFactX, 0.0, ToBasicSI)
        BDT.X.OutV(i) = RecalcVAL(BDT.X.OutV(i), uFactX, 0.0, ToBasicSI)
        BDT.X.AbsErr(i) = RecalcAbsErr(BDT.X.AbsErr(i), uFactX, ToBasicSI)
    End Sub

    ''' <summary>
    ''' Same order again, using the length factor uFactL with no offset.
    ''' </summary>
    Public Sub ApplyUnits_Eps(ByVal EpsPos As Integer, ByVal ToBasicSI As Boolean,
                               ByVal ToAbsError As Boolean)
        Dim i As Integer
        i = EpsPos
        BDT.Eps.MErr(i) = RecalcERR(BDT.Eps.MErr(i), BDT.Eps.Tp(i), BDT.Eps.InV(i), uFactL, ToBasicSI, ToAbsError)
        BDT.Eps.InV(i) = RecalcVAL(BDT.Eps.InV(i), uFactL, 0.0, ToBasicSI)
        BDT.Eps.OutV(i) = RecalcVAL(BDT.Eps.OutV(i), uFactL, 0.0, ToBasicSI)
        BDT.Eps.AbsErr(i) = RecalcAbsErr(BDT.Eps.AbsErr(i), uFactL, ToBasicSI)
    End Sub

    ''' <summary>
    ''' MMult is fixed at 1.0, so the values and AbsErr come back unchanged. The only effect is
    ''' RecalcERR turning a negative percentage error into an absolute one when ToAbsError is set.
    ''' </summary>
    Public Sub ApplyUnits_Aux(ByVal AuxPos As Integer, ByVal ToBasicSI As Boolean,
                              ByVal ToAbsError As Boolean)
        Dim MMult As Double
        Dim i As Integer
        MMult = 1.0
        i = AuxPos
        BDT.A.MErr(i) = RecalcERR(BDT.A.MErr(i), BDT.A.Tp(i), BDT.A.InV(i), MMult, ToBasicSI, ToAbsError)
        BDT.A.InV(i) = RecalcVAL(BDT.A.InV(i), MMult, 0.0, ToBasicSI)
        BDT.A.OutV(i) = RecalcVAL(BDT.A.OutV(i), MMult, 0.0, ToBasicSI)
        BDT.A.AbsErr(i) = RecalcAbsErr(BDT.A.AbsErr(i), MMult, ToBasicSI)
    End Sub

    Public Sub ApplyUnits_Exch(ByVal ExchPos As Integer, ByVal ToBasicSI As Boolean)
        Dim i As Integer
        i = ExchPos
        BDT.Exch.Q(i) = RecalcVAL(BDT.Exch.Q(i), uFactHF, 0.0, ToBasicSI)
        BDT.Exch.QC(i) = RecalcVAL(BDT.Exch.QC(i), uFactHF, 0.0, ToBasicSI)
        BDT.Exch.QH(i) = RecalcVAL(BDT.Exch.QH(i), uFactHF, 0.0, ToBasicSI)
        ' Area takes the square of the length factor, so a uFactL of 0.001 scales it by 1e-6.
        BDT.Exch.Area(i) = RecalcVAL(BDT.Exch.Area(i), uFactL ^ 2, 0.0, ToBasicSI)
        If ToBasicSI Then
            ' Both helpers convert from their first unit to their second: the user unit first here.
            BDT.Exch.LMTD(i) = RecalcTD(BDT.U.Temp, BaseUnit("T"), BDT.Exch.LMTD(i))
            BDT.Exch.HTC(i) = RecalcHTC(BDT.U.HTC, BaseUnit("HTC"), BDT.Exch.HTC(i))
        Else
            BDT.Exch.LMTD(i) = RecalcTD(BaseUnit("T"), BDT.U.Temp, BDT.Exch.LMTD(i))
            BDT.Exch.HTC(i) = RecalcHTC(BaseUnit("HTC"), BDT.U.HTC, BDT.Exch.HTC(i))
        End If
        ' StockFact is applied after the unit factor, and both steps are pure multiplications. For
        ' example, a Q of 5 with uFactHF 2 and StockFact 10 becomes 100, and the reverse call
        ' divides it back to 5.
        If ToBasicSI Then
            BDT.Exch.Q(i) *= BDT.StockFact
            BDT.Exch.QC(i) *= BDT.StockFact
            BDT.Exch.QH(i) *= BDT.StockFact
        Else
            BDT.Exch.Q(i) /= BDT.StockFact
            BDT.Exch.QC(i) /= BDT.StockFact
            BDT.Exch.QH(i) /= BDT.StockFact
        End If
    End Sub

    ''' <summary>
    ''' Converts every column 1 to NR(RNodePos) of row RNodePos in RExt; an NR of 0 leaves the row
    ''' untouched.
    ''' </summary>
    Public Sub ApplyUnits_RExtent(ByVal RNodePos As Integer, ByVal ToBasicSI As Boolean)
        Dim MType As String
        Dim FactRE As Double
        Dim k As Integer
        Dim j As Integer
        MType = "RE"
        ' The fourth argument is the literal 0.0, so any offset GetVarFact could return is dropped
        ' and these values are only scaled.
        FactRE = GetVarFact(MType, 0, "", 0.0)
        k = RNodePos
        For j = 1 To BDT.RNode.NR(RNodePos)
            BDT.RNode.RExt(k, j) = RecalcVAL(BDT.RNode.RExt(k, j), FactRE, 0.0, ToBasicSI)
        Next j
    End Sub

    Public Function UnitsSLV(ByVal ToBasicSI As Boolean) As Boolean
        On Error GoTo Errs
        Dim z As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        Dim dblVFactAux As Double
        Dim dblVFactFlow As Double

        Dim sVType As String
        ' Unsolved data has nothing to rescale, and this is reported as success.
        If Not BDT.Solved Then Return True
        z = BDT.Strm.n
        For i = 1 To z
            sVType = VB.Left(BDT.Strm.Tp(i), 1)
            ' The flow factor depends on the stream's flags: EnS(i)=1 selects uFactHF, StS(i)=1
            ' selects uFactM, and otherwise uFactMF is used.
            If BDT.EnS(i) = 1 Then
                If sVType = ValTP.M Then
                    ' Only the first NX - nNOV entries of iPX are searched. A measured variable
                    ' whose index is not among them keeps its s and SV as they are.
                    For j = 1 To SLV.NX - SLV.nNOV
                        If SLV.iHmot(i) = SLV.iPX(j) Then
                            ' s and SV take the square of the factor with no offset, so a factor
                            ' of 10 multiplies them by 100.
                            SLV.s(SLV.iHmot(i)) = RecalcVAL(SLV.s(SLV.iHmot(i)), uFactHF ^ 2, 0.0, ToBasicSI)
                            SLV.SV(SLV.iHmot(i)) = RecalcVAL(SLV.SV(SLV.iHmot(i)), uFactHF ^ 2, 0.0, ToBasicSI)
                        End If
                    Next j
                End If
            ElseIf BDT.StS(i) = 1 Then
                If sVType = ValTP.M Then
                    For j = 1 To SLV.NX - SLV.nNOV
                        If SLV.iHmot(i) = SLV.iPX(j) Then
                            dblVFactFlow = uFactM
                            SLV.s(SLV.iHmot(i)) = RecalcVAL(SLV.s(SLV.iHmot(i)), dblVFactFlow ^ 2, 0.0, ToBasicSI)
                            SLV.SV(SLV.iHmot(i)) = RecalcVAL(SLV.SV(SLV.iHmot(i)), dblVFactFlow ^ 2, 0.0, ToBasicSI)
                        End If
                    Next j
                End If
            Else
                If sVType = ValTP.M Then
                    For j = 1 To SLV.NX - SLV.nNOV
                        If SLV.iHmot(i) = SLV.iPX(j) Then
                            dblVFactFlow = uFactMF
                            SLV.s(SLV.iHmot(i)) = RecalcVAL(SLV.s(SLV.iHmot(i)), dblVFactFlow ^ 2, 0.0, ToBasicSI)
                            SLV.SV(SLV.iHmot(i)) = RecalcVAL(SLV.SV(SLV.iHmot(i)), dblVFactFlow ^ 2, 0.0, ToBasicSI)
                        End If
                    Next j
                End If
            End If
            ' *******************************************Coeff
            If SLV.BilSlo = 1 Then
                If AreCompsBalanced(i) Then
                    For k = 1 To BDT.C.n
                        sVType = VB.Left(BDT.C.Tp(i, k), 1)
                        If sVType = ValTP.M Then
                            For j = 1 To SLV.NX - SLV.nNOV
                                If SLV.iKonc(i, k) = SLV.iPX(j) Then
                                    SLV.s(SLV.iKonc(i, k)) = RecalcVAL(SLV.s(SLV.iKonc(i, k)), uFactC ^ 2, 0.0, ToBasicSI)
                                    SLV.SV(SLV.iKonc(i, k)) = RecalcVAL(SLV.SV(SLV.iKonc(i, k)), uFactC ^ 2, 0.0, ToBasicSI)
                                End If
                            Next j
                        End If
                    Next k
                End If
            End If
        Next i

        z = BDT.T.n
        For i = 1 To z
            sVType = VB.Left(BDT.T.Tp(i), 1)
            If sVType = ValTP.M Then
                For j = 1 To SLV.NX - SLV.nNOV
                    If SLV.iTep(i) = SLV.iPX(j) Then
                        SLV.s(SLV.iTep(i)) = RecalcVAL(SLV.s(SLV.iTep(i)), uFactT ^ 2, 0.0, ToBasicSI)
                        SLV.SV(SLV.iTep(i)) = RecalcVAL(SLV.SV(SLV.iTep(i)), uFactT ^ 2, 0.0, ToBasicSI)
                    End If
                Next j
            End If
        Next i
        z = BDT.P.n
        For i = 1 To z
            sVType = VB.Left(BDT.P.Tp(i), 1)
            If sVType = ValTP.M Then
                For j = 1 To SLV.NX - SLV.nNOV
                    If SLV.iTlak(i) = SLV.iPX(j) Then
                        ' Here pressure uses uFactP squared without uRefP, unlike the pressure
                        ' values in ApplyUnits_Pres.
                        SLV.s(SLV.iTlak(i)) = RecalcVAL(SLV.s(SLV.iTlak(i)), uFactP ^ 2, 0.0, ToBasicSI)
                        SLV.SV(SLV.iTlak(i)) = RecalcVAL(SLV.SV(SLV.iTlak(i)), uFactP ^ 2, 0.0, ToBasicSI)
                    End If
                Next j
            End If
        Next i

        ' The loop runs nViX entries past X.n, so BDT.X.Tp and SLV.iVlh must hold X.n + nViX
        ' items; the auxiliary loop below likewise covers A.n + nViA.
        z = BDT.X.n + BDT.nViX
        For i = 1 To z
            sVType = VB.Left(BDT.X.Tp(i), 1)
            If sVType = ValTP.M Then
                For j = 1 To SLV.NX - SLV.nNOV
                    If SLV.iVlh(i) = SLV.iPX(j) Then
                        SLV.s(SLV.iVlh(i)) = RecalcVAL(SLV.s(SLV.iVlh(i)), uFactX ^ 2, 0.0, ToBasicSI)
                        SLV.SV(SLV.iVlh(i)) = RecalcVAL(SLV.SV(SLV.iVlh(i)), uFactX ^ 2, 0.0, ToBasicSI)
                    End If
                Next j
            End If
        Next i

        z = BDT.Eps.n
        For i = 1 To z
            sVType = VB.Left(BDT.Eps.Tp(i), 1)
            If sVType = ValTP.M Then
                For j = 1 To SLV.NX - SLV.nNOV
                    If SLV.iEps(i) = SLV.iPX(j) Then
                        SLV.s(SLV.iEps(i)) = RecalcVAL(SLV.s(SLV.iEps(i)), uFactL ^ 2, 0.0, ToBasicSI)
                        SLV.SV(SLV.iEps(i)) = RecalcVAL(SLV.SV(SLV.iEps(i)), uFactL ^ 2, 0.0, ToBasicSI)
                    End If
                Next j
            End If
        Next i

        z = BDT.A.n + BDT.nViA
        For i = 1 To z
            sVType = VB.Left(BDT.A.Tp(i), 1)
            If sVType = ValTP.M Then
                ' The factor is 1, so the auxiliary loop writes back the same values.
                dblVFactAux = 1.0
                For j = 1 To SLV.NX - SLV.nNOV
                    If SLV.iRuz(i) = SLV.iPX(j) Then
                        SLV.s(SLV.iRuz(i)) = RecalcVAL(SLV.s(SLV.iRuz(i)), dblVFactAux ^ 2, 0.0, ToBasicSI)
                        SLV.SV(SLV.iRuz(i)) = RecalcVAL(SLV.SV(SLV.iRuz(i)), dblVFactAux ^ 2, 0.0, ToBasicSI)
                    End If
                Next j
            End If
        Next i
' Errs is reached both by falling through, where Err.Number is 0 and True is returned, and by a
' jump on any error, which returns False. Entries rescaled before the error stay rescaled.
Errs:
        Return Err.Number = 0
    End Function

    ''' <summary>
    ''' The two branches are exact inverses. With ref 1 and mult 100, a value of 2 becomes (2+1)*100
    ''' = 300, and 300/100 - 1 gives 2 back.
    ''' </summary>
    Public Function RecalcVAL(ByVal dblVal As Double, ByVal dblMult As Double,
                              ByVal dblRef As Double, ByVal ToBasicSI As Boolean) As Double
        ' Transform calculation values from input units to basic SI (ToBasicSI=True)
        ' Or do backward transformation
        If ToBasicSI Then
            dblVal = (dblVal + dblRef) * dblMult
        Else
            ' A dblMult of zero gives Infinity or NaN here, since Double division raises no
            ' exception.
            dblVal = dblVal / dblMult - dblRef
        End If
        Return dblVal
    End Function

    Public Function GetMonteCarlo(ByVal dblErr As Double, ByVal strTP As String,
                                  ByVal dblInVal As Double) As Double
        Dim NewSigma As Double
        Dim MCdif As Double
        Dim GaussVal As Double
        ' MCdif keeps its default 0 unless Monte Carlo is on, the type starts with the measured
        ' code and dblErr is above zero; otherwise dblInVal is returned unchanged.
        NewSigma = 0.0#
        strTP = VB.Left(strTP, 1)
        If G_MonteCarlo Then
            If strTP = ValTP.M Then
                If IsGTZero(dblErr) Then
                    ' An error of 3.919928 gives a NewSigma of 2. The shift added to dblInVal is
                    ' then 2 times the GetGauss draw times G_TimesMC.
                    NewSigma = dblErr / 1.959964
                    GaussVal = GetGauss()
                    MCdif = NewSigma * GaussVal * G_TimesMC
                End If
            End If
        End If
        Return dblInVal + MCdif
    End Function

    ''' <summary>
    ''' dblInVal is passed ByRef but only read. It must still be in the same units as dblErr when a
    ''' percentage is turned into an absolute error.
    ''' </summary>
    Public Function RecalcERR(ByVal dblErr As Double, ByVal strTP As String,
                     ByRef dblInVal As Double, ByVal dblMult As Double,
                     ByVal ToBasicSI As Boolean, ByVal ToAbsError As Boolean) As Double
        ' Transform calculation values from input units to basic SI (ToBasicSI=True)
        ' Or do backward transformation
        strTP = VB.Left(strTP, 1)
        If ToAbsError Then
            ' A negative error on a measured value is read as a percentage of the input. For
            ' example, -2 with an input of 50 gives |(-2)*50/100| = 1, which is then scaled by
            ' dblMult.
            If IsLTZero(dblErr) And strTP = ValTP.M Then
                dblErr = Math.Abs(dblErr * dblInVal / 100.0)
            End If
        End If
        If ToBasicSI Then
            dblErr *= dblMult
        Else
            dblErr /= dblMult
        End If
        Return dblErr
    End Function

    Public Function RecalcAbsErr(ByVal dblAbsErr As Double, ByVal dblMult As Double,
                                 ByVal ToBasicSI As Boolean) As Double
        ' A negative AbsErr is returned unchanged in both directions; only zero or positive values
        ' are scaled.
        If dblAbsErr < 0.0 Then Return dblAbsErr
        ' Transform calculation values from input units to basic SI (ToBasicSI=True)
        ' Or do backward transformation
        If ToBasicSI Then
            Return dblAbsErr * dblMult
        Else
            Return dblAbsErr / dblMult
        End If
    End Function

    Public Function RecalcArgUDE(ByVal VarTP As String, ByVal dblVal As Double,
                                 ByVal ToBasicSI As Boolean, ByVal Idx As Integer) As Double
        Dim xFact As Double
        Dim xRef As Double
        ' xRef starts at 0. If GetVarFact sets it through its fourth argument, that offset goes
        ' into RecalcVAL along with the factor.
        xFact = GetVarFact(VarTP, Idx, "", xRef)
        dblVal = RecalcVAL(dblVal, xFact, xRef, ToBasicSI)
        Return dblVal
    End Function

    Public Function GetOneUnit(ByVal UnitTp As String, ByVal i As Integer, _
                        Optional ByRef MoleBal As Boolean = False) As String
        ' The type code is trimmed and upper-cased first, so " m " matches "M". An unknown code
        ' leaves the result as "".
        UnitTp = VB.Trim(VB.UCase(UnitTp))
        GetOneUnit = ""
        Select Case UnitTp
            Case "M"
                GetOneUnit = MassUnits(i)
            Case "ML"
                GetOneUnit = MoleUnits(i, False)
            Case "VL"
                GetOneUnit = VoluUnits(i)
            Case "CT"
                GetOneUnit = CountUnits(i)
            Case "H"
                GetOneUnit = HeatUnits(i)
            Case "E"
                GetOneUnit = EnerUnits(i)
            Case "SE"
                GetOneUnit = SpenUnits(i)
            Case "TM"
                GetOneUnit = TimeUnits(i)
            Case "C"
                GetOneUnit = ConcUnits(i)
            Case "T"
                GetOneUnit = TempUnits(i)
            Case "P"
                GetOneUnit = PresUnits(i)
            Case "X"
                GetOneUnit = WetnUnits(i)
            Case "L"
                GetOneUnit = LengUnits(i)
            Case "D"
                GetOneUnit = DensUnits(i)
            Case "DV"
                GetOneUnit = ViscUnits(i)
            Case "HTC"     ' Heat Transfer Coeff.
                GetOneUnit = HTCUnits(i)
        End Select
        Return VB.Trim(GetOneUnit)
    End Function

    Public Function GetOneDesc(ByVal UnitTp As String, ByVal MUnit As String,
                               Optional ByRef MoleBal As Boolean = False) As String
        GetOneDesc = ""
        ' Unlike GetOneUnit, UnitTp is matched exactly, without trimming or upper-casing. So "m"
        ' or "M " returns "", as does any unknown code.
        Select Case UnitTp
            Case "M"
                GetOneDesc = GetMassDesc(MUnit)
            Case "ML"
                GetOneDesc = GetMoleDesc(MUnit)
            Case "VL"
                GetOneDesc = GetVoluDesc(MUnit)
            Case "CT"
                GetOneDesc = GetCountDesc(MUnit)
            Case "C"
                GetOneDesc = GetConcDesc(MUnit)
            Case "H"
                GetOneDesc = GetHeatDesc(MUnit)
            Case "E"
                GetOneDesc = GetEnerDesc(MUnit)
            Case "SE"
                GetOneDesc = GetSpenDesc(MUnit)
            Case "TM"
                GetOneDesc = GetTimeDesc(MUnit)
            Case "T"
                GetOneDesc = GetTempDesc(MUnit)
            Case "P"
                GetOneDesc = GetPresDesc(MUnit)
            Case "X"
                GetOneDesc = GetWetnDesc(MUnit)
            Case "L"
                GetOneDesc = GetLengDesc(MUnit)
            Case "D"
                GetOneDesc = GetDensDesc(MUnit)
            Case "DV"
                GetOneDesc = GetViscDesc(MUnit)
            Case "HTC"  ' Heat Trans Coeff.
                GetOneDesc = GetHTCDesc(MUnit)
        End Select
    End Function

End Module
End Namespace
