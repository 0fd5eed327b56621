' Declares the record structures the solver module works with: timestamps, per-node error entries,
' result text fields, and solver state with its counters, tolerances and work arrays. It also
' resets the base task records from their initial copies. ImproveEstimates refines one stream's
' composition estimate and acts only when j equals the component count. It first builds mole
' fractions and stores them in the form BDT.BalBas selects. It then flags each component as
' ValTP.f or ValTP.n in both BDT.C and BDT.A.
Namespace Torlafen.Net
Partial Module M62_Solver


''' <summary>
''' record for hosekpers - definition
''' </summary>
Public Structure TypeDTM
    Dim start As Date
    Dim Finish As Date
    Dim BegTime As Date
    Dim EndTime As Date
    Dim Created As Date
    Dim DebugTime As Date
End Structure

''' <summary>
''' Marked Serializable, like TypeRF and TypeSLV but unlike TypeDTM, so its values can go through
''' .NET serialization.
''' </summary>
<Serializable> Public Structure TypeCE
    Dim Iter As Integer
    Dim NodeTP As String
    Dim NodeID As String
    Dim StrmID As String
    Dim ErrNum As Integer
    Dim Ignore As Boolean
    Dim Quantity As String
    Dim Temp As Double
    Dim Pres As Double
End Structure

<Serializable> Public Structure TypeRF
    Dim Res As String
    Dim Wrn As String
    Dim CLS As String
    Dim GER As String
    Dim SLV As String
    Dim PRP As String
    Dim SEN As String
    Dim Err As String
    Dim LOG As String
    Dim Txt As String
    Dim IMB As String
    Dim FIX As String
    Dim Top As String
End Structure

''' <summary>
''' Holds solver settings, counters and array workspaces together; every array field is Nothing in a
''' fresh value until something allocates it.
''' </summary>
<Serializable> Public Structure TypeSLV
    Dim BilTep As Integer
    Dim BilKin As Integer
    Dim BilSlo As Integer
    Dim HydrVyp As Integer
    Dim UzivVyp As Integer
    Dim BezNorm As Integer
    Dim QXB As Double
    Dim QEB As Double
    Dim QNH As Double

    Dim SQPD As Integer
    Dim SQP As Integer
    Dim IterMax As Integer
    Dim IterTwice As Integer

    Dim EpsA As Double
    Dim EpsR As Double
    Dim StatusMax As Double

    Dim QX As Double
    Dim QY As Double
    Dim QEQ As Double
    Dim QMIN As Double
    Dim ChiKrit As Double
    Dim SRatio As Double

    Dim NEQ As Integer
    Dim NX As Integer
    Dim NY As Integer

    Dim NNBil As Integer
    Dim HMY As Integer
    Dim nNOV As Integer
    Dim nSP As Integer
    Dim IterX As Integer
    Dim PrevIT As Integer
    Dim IT As Integer

    Dim IterLimit, TimeLimit As Integer

    Dim SQPRuns As Integer

    Dim iEQ As Integer

    Dim KGX, KGY As Integer
    Dim IY(,) As Integer
    Dim IX(,) As Integer
    Dim iGX() As Integer
    Dim iGY() As Integer
    Dim iSP() As Integer
    Dim GX() As Double
    Dim GY() As Double
    Dim GR(,) As Double
    Dim GRS() As Double
    Dim iPX() As Integer
    Dim iPY() As Integer
    Dim jPY() As Integer
    Dim GC() As Double
    ''' <summary>
    ''' One Dim declares thirteen Double arrays at once; like the other arrays here, each starts as
    ''' Nothing.
    ''' </summary>
    Dim GCres() As Double,
        s() As Double, SV() As Double, SY() As Double,
        Y() As Double, Ypuv() As Double,
        GL() As Double, GV() As Double, GVpuv() As Double,
        xPlus() As Double, xVyr() As Double, VK() As Double,
        GL1() As Double
    Dim RExt(,) As Double
    Dim iHmot() As Integer
    Dim iKonc(,) As Integer
    Dim iTep() As Integer
    Dim iTlak() As Integer
    Dim iVlh() As Integer
    Dim iEps() As Integer
    Dim iRuz() As Integer
    Dim IRPOS(,) As Integer
    Dim TaskSolved As Boolean
    Dim TooMuchIter As Boolean

End Structure

''' <summary>
''' Resets all six BDT working records and SLV_Prev from the initial records through CloneObj, so
''' every copy starts from the same initial state.
''' </summary>
Sub InitBaseTask()
    BDT_Base = CloneObj(BDT_Init)
    BDT_Start = CloneObj(BDT_Init)
    BDT_BasePrev = CloneObj(BDT_Init)
    BDT_BaseHist = CloneObj(BDT_Init)
    BDT_BaseAnal = CloneObj(BDT_Init)
    BDT_BaseSolv = CloneObj(BDT_Init)
    SLV_Prev = CloneObj(SLV_Init)
End Sub

''' <summary>
''' The parameter i selects the stream for DissolveMixtures, WettingStream and row BDT.MS(i). The
''' parameter k is the BDT.A index of the stream's last component, and CError is passed on to every
''' helper.
''' </summary>
Sub ImproveEstimates(ByVal i As Integer, ByVal j As Integer, ByVal k As Integer, ByRef CError As Boolean)

    ' Any j other than BDT.C.n returns at once with nothing changed, so the work runs once per
    ' stream.
    If j <> BDT.C.n Then Exit Sub

    Dim ii, iAI, SteamPos, WaterPos As Integer
    Dim MW As Double
    Dim InOutTPc() As Double = New Double() {}
    Dim InOutV() As Double = New Double() {}
    Dim Zm As Boolean
    Dim Zn As Boolean
    SteamPos = GetSteamPos()
    WaterPos = GetWaterPos()

    Dim CompNo As Integer
    Dim xMoleSC As Double
    Dim xMole() As Double = New Double() {}
    Dim xMas() As Double = New Double() {}
    ' xMole is filled by DissolveMixtures and then passed through WettingStream before
    ' CalcStreamMW reads it, so this order has to stay.
    DissolveMixtures(i, False, xMole)
    WettingStream(i, False, False, CompNo, xMoleSC, CError, xMole)
    CalcStreamMW(xMole, MW, CError)


    Dim BasMW As Double
    ' With BalBas 0, mass fractions are stored. With 1, the xMole values go in unchanged. Any
    ' other value leaves OutV and InV untouched.
    If BDT.BalBas = 0 Then
        BasMW = 0
        MolToMasFract(xMole, xMas, BasMW, CError)
        For ii = 1 To BDT.C.n
            BDT.C.OutV(BDT.MS(i), ii) = xMas(ii)
            BDT.C.InV(BDT.MS(i), ii) = xMas(ii)
        Next ii
    ElseIf BDT.BalBas = 1 Then
        For ii = 1 To BDT.C.n
            BDT.C.OutV(BDT.MS(i), ii) = xMole(ii)
            BDT.C.InV(BDT.MS(i), ii) = xMole(ii)
        Next ii
    End If


    For iAI = 1 To BDT.C.n
        CError = True 'here only
        ' This maps component iAI onto the stream's block in BDT.A. For example, with n = 3 and k
        ' = 10, ii runs 8, 9, 10.
        ii = k + iAI - BDT.C.n
        ' A component counts as fixed-at-zero only when its A entry is type f and its value tests
        ' as zero.
        Zm = BDT.A.Tp(ii) = ValTP.f And IsEQZero(BDT.A.InV(ii))
        If Zm Then
            BDT.C.Tp(BDT.MS(i), iAI) = ValTP.f
            ' With ConcBas at 10 or more, the steam component is freed when SWater(i) is 0, and
            ' the water component is freed otherwise.
            Zn = BDT.ConcBas(BDT.MS(i)) >= 10
            If Zn Then
                If BDT.SWater(i) = 0 Then
                    If iAI = SteamPos Then
                        BDT.C.Tp(BDT.MS(i), iAI) = ValTP.n
                        BDT.A.Tp(ii) = ValTP.n
                        ' A non-empty SSteam(i) puts the A entry back to f, while the C entry
                        ' stays n.
                        If BDT.SSteam(i) <> "" Then BDT.A.Tp(ii) = ValTP.f
                    End If
                Else
                    If iAI = WaterPos Then BDT.C.Tp(BDT.MS(i), iAI) = ValTP.n
                End If
            End If
        Else
            ' Any component not fixed at zero is marked n in C, and its A type is left as it was.
            BDT.C.Tp(BDT.MS(i), iAI) = ValTP.n
        End If
    Next iAI


End Sub

Sub CreateVirtUDE2()

End Sub

End Module

End Namespace
