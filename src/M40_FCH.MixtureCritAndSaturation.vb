' Builds mixture property sets from stored component lists, and supplies water and brine
' saturation values plus region corrections for the steam tables. ReadMixComps2 loads an entry's
' rows (name, fraction, molecular weight) from the database once and caches them in FCH.vaMixC.
' ProvideMixTHP uses those rows to fill per-component thermal coefficients, appends components not
' seen before to the shared THPall library, and averages the result through CalcMixtureTHP into
' slot j of the caller's set. The CalcMixture routines average by mole fraction over 1-based
' arrays, skip non-positive fractions and report problems as a count in ErrOut. GetSP and GetST
' return saturation pressure and temperature, using an ice-curve formula below the water tables'
' minimum, and FindNearestEquiPoint uses both to move a point into the requested steam region.
Imports System.Data.OleDb
Imports System.Math

Namespace Torlafen.Net
Partial Module M40_FCH

#Region "  Mixtures"

  ''' <summary>
  ''' Fills slot j of utpTHP with thermal coefficients for database entry j and returns its
  ''' molecular weight in MWm. A one-row component list is handled as a pure component. Longer lists
  ''' are expanded into utpTHPmix(j), one slot per component starting at 1, and then averaged.
  ''' </summary>
  Public Sub ProvideMixTHP(ByVal j As Integer, ByVal cnn As OleDbConnection, _
                           ByRef utpTHP As TypeTHP, ByRef utpTHPmix() As TypeTHP, _
                           Optional ByRef MWm As Double = 0)

    Dim i As Integer
    Dim tmpResult As Integer
    Dim intDim As Integer
    Dim Comp2D(,) As String = New String(-1, -1) {}
    Dim MW As Double
    Dim A As Double, b As Double, C As Double, d As Double
    Dim e As Double, f As Double, G As Double
    Dim TminM As Double, TmaxM As Double
    Dim ErrOut As Integer

    MWm = 0

    ' An entry with no component rows still comes back with one row whose name is empty, so it
    ' takes the single-component path below.
    ReadMixComps(BDT.C.DtbID(j), -1, Comp2D)

    ' UBound on a two-dimensional array gives the first dimension's upper bound, so intDim is the
    ' number of component rows.
    intDim = UBound(Comp2D) + 1

    If intDim = 1 Then
      ' A positive index means the component's coefficients are already in the shared THPall
      ' library, so they are copied instead of read again.
      tmpResult = M82_Libra.GetVectorIdx(1, Comp2D(0, 0), THPall.CName)

      If tmpResult > 0 Then
        CopyCompTHP(tmpResult, THPall, j, utpTHP)

      Else
        ' The component is not cached yet, so it is loaded straight into slot j. The slot then
        ' gets entry j's own molecular weight, position and type, and xMole is set to -1, the same
        ' marker the multi-component path stores in THPall and in the mixture result.
        ProvideCompTHP(Comp2D(0, 0), j, cnn, BDT.C.MW(j), utpTHP, 0)

        utpTHP.xMole(j) = -1
        utpTHP.MW(j) = BDT.C.MW(j)
        utpTHP.cPos(j) = BDT.C.DtbPos(j)
        utpTHP.CTp(j) = BDT.C.DtbTp(j)

        ' Grows THPall by one slot and copies the new entry in. CName is switched to the component
        ' name during the copy so the library is keyed the way GetVectorIdx looks it up, then set
        ' back to the database ID for the caller's slot.
        tmpResult = UBound(THPall.CName) + 1
        RedimPresTHP(tmpResult, THPall)
        utpTHP.CName(j) = Comp2D(0, 0)
        CopyCompTHP(j, utpTHP, tmpResult, THPall)
        utpTHP.CName(j) = BDT.C.DtbID(j)
      End If

      MWm = utpTHP.MW(j)
      Exit Sub
    End If

    ' Sizes the mixture set for intDim components. Slot 0 is left nameless because every loop here
    ' and in CalcMixtureTHP runs from 1.
    RedimTHP(intDim, utpTHPmix(j))
    utpTHPmix(j).CName(0) = ""
    ' MWm comes from CetCustomMW2, not from the fraction-weighted MW that CalcMixtureTHP returns;
    ' the two are compared below.
    MWm = M40_FCH.CetCustomMW2(BDT.C.DtbID(j), -1, Comp2D)
  
    ' Row i-1 of Comp2D maps to slot i. Column 0 is the name, 1 the mole fraction and 2 the
    ' molecular weight, all as text passed through PutDot and then Val.
    For i = 1 To intDim
      tmpResult = M82_Libra.GetVectorIdx(1, Comp2D(i - 1, 0), THPall.CName)

      If tmpResult > 0 Then
        CopyCompTHP(tmpResult, THPall, i, utpTHPmix(j))
        ' A library hit keeps the library's coefficients but takes the fraction from this
        ' mixture's list.
        utpTHPmix(j).xMole(i) = Val(PutDot(Comp2D(i - 1, 1)))

      Else
        ' For a component new to the library, the row's molecular weight is passed in and also
        ' written over the slot, and its counter and type come from LookForCompCounter. It is then
        ' appended to THPall with xMole -1, so library entries do not carry this mixture's
        ' fraction.
        ProvideCompTHP(Comp2D(i - 1, 0), i, cnn, Val(PutDot(Comp2D(i - 1, 2))), utpTHPmix(j), j)
        utpTHPmix(j).CName(i) = Comp2D(i - 1, 0)
        utpTHPmix(j).xMole(i) = Val(PutDot(Comp2D(i - 1, 1)))
        utpTHPmix(j).MW(i) = Val(PutDot(Comp2D(i - 1, 2)))

        utpTHPmix(j).cPos(i) = LookForCompCounter(Comp2D(i - 1, 0), utpTHPmix(j).CTp(i))

        tmpResult = UBound(THPall.CName) + 1
        RedimPresTHP(tmpResult, THPall)
        CopyCompTHP(i, utpTHPmix(j), tmpResult, THPall)
        THPall.xMole(tmpResult) = -1
      End If
    Next i

    ' Any nonzero ErrOut from the averaging leaves slot j of utpTHP unchanged, although MWm is
    ' already set.
    CalcMixtureTHP(utpTHPmix(j).xMole, utpTHPmix(j).MW, utpTHPmix(j), _
                   MW, A, b, C, d, _
                   e, f, G, TminM, _
                   TmaxM, ErrOut)

    If ErrOut = 0 Then
      If BDT.C.DtbTp(j) = -1 Then
        ' For entries of type -1, a nonzero relative difference between the stored and averaged
        ' molecular weight only sounds ErrBeep; the values are still stored.
        If IsNonZero((MWm - MW) / MWm) Then ErrBeep()
      End If

      ' Slot j then describes the mixture as one pseudo-component: the averaged coefficients and
      ' limits, the database ID and the CetCustomMW2 weight.
      utpTHP.A(j) = A
      utpTHP.b(j) = b
      utpTHP.C(j) = C
      utpTHP.D(j) = d
      utpTHP.E(j) = e
      utpTHP.f(j) = f
      utpTHP.G(j) = G

      utpTHP.Tmin(j) = TminM
      utpTHP.Tmax(j) = TmaxM

      utpTHP.CName(j) = BDT.C.DtbID(j)
      utpTHP.xMole(j) = -1
      utpTHP.MW(j) = MWm
      utpTHP.cPos(j) = BDT.C.DtbPos(j)
      utpTHP.CTp(j) = BDT.C.DtbTp(j)
    End If
  End Sub

  ''' <summary>
  ''' Mixes critical constants over components 1 to UBound(xMole), skipping index 0 and any
  ''' component with a non-positive fraction. Every ordered pair (i, j) contributes, including the
  ''' diagonal. Dividing by the squared fraction sum means the fractions need not add to 1. ErrOut
  ''' counts each zero MW, TC or PC among the used components, plus one if nothing could be mixed.
  ''' </summary>
  Public Sub CalcMixtureCrit(ByRef xMole() As Double, ByRef MW() As Double, _
                             ByRef utpCRT As TypeCRT, _
                             ByRef MWm As Double, _
                             ByRef TCM As Double, ByRef PCM As Double, ByRef VCM As Double, ByRef ZCM As Double, ByRef AFM As Double, _
                             ByRef ErrOut As Integer)
  
    Dim j As Integer, jj As Integer
    Dim mVCMi As Double = 0
    ' Turns each component's ZC, TC and PC into a volume V = R*ZC*TC/PC.
    Dim pmRUniv As Double = 8314.5
    Dim mVCMij As Double
    Dim sngSumXi As Double
    Dim xM2 As Double

    ErrOut = 0

    MWm = 0
    TCM = 0
    PCM = 0
    VCM = 0
    ZCM = 0
    AFM = 0

    j = UBound(xMole)

    For jj = 1 To j
      If IsGTZero(xMole(jj)) Then
        If IsEQZero(MW(jj)) Then ErrOut += 1
        If IsEQZero(utpCRT.TC(jj)) Then ErrOut += 1
        If IsEQZero(utpCRT.PC(jj)) Then ErrOut += 1

        AFM += xMole(jj) * utpCRT.AF(jj)

        If IsGTZero(utpCRT.PC(jj)) Then
          ' A component with a non-positive PC skips the pair sums entirely but still counts
          ' toward AFM, MWm and the fraction sum.
          mVCMi = pmRUniv * utpCRT.ZC(jj) * utpCRT.TC(jj) / utpCRT.PC(jj)

          Dim i As Integer
          For i = 1 To j
            If IsGTZero(xMole(i)) Then
              If IsGTZero(utpCRT.PC(i)) Then
                mVCMij = pmRUniv * utpCRT.ZC(i) * utpCRT.TC(i) / utpCRT.PC(i)
                ' The volume pair term is the cube of the mean cube root: Vi = 1 and Vj = 8 give
                ' ((1 + 2)/2)^3 = 3.375.
                VCM += xMole(jj) * xMole(i) * ((mVCMi ^ (1 / 3) + mVCMij ^ (1 / 3)) / 2) ^ 3

                Dim sngTCij As Double

                ' The temperature pair term is the mean of the two TC values, scaled by a factor
                ' that depends only on the ratio of the two volumes.
                sngTCij = GetMixtureCritCorr(mVCMi, mVCMij)

                TCM += xMole(jj) * xMole(i) * (utpCRT.TC(jj) + utpCRT.TC(i)) / 2 * sngTCij
              End If
            End If
          Next
        End If

        MWm += MW(jj) * xMole(jj)

        sngSumXi += xMole(jj)
      End If
    Next jj

    ' A zero fraction sum or zero mixed volume would divide by zero below. The routine then
    ' returns early with the outputs holding unnormalised sums.
    If IsEQZero(sngSumXi) Or IsEQZero(VCM) Then
      ErrOut += 1
      Exit Sub
    End If

    xM2 = sngSumXi * sngSumXi

    AFM /= sngSumXi
  
    ' ZCM is derived from the averaged AF value rather than averaged from ZC; for example, AFM =
    ' 0.2 gives 0.291 - 0.016 = 0.275.
    ZCM = 0.291 - 0.08 * AFM

    VCM /= xM2
  
    TCM /= xM2
    ' PCM uses the per-component volume relation rearranged, PC = ZC*R*TC/V.
    PCM = ZCM * pmRUniv * TCM / VCM

    MWm /= sngSumXi
  End Sub

  ''' <summary>
  ''' Takes the mole-fraction average of coefficients A to G and of MW over components with a
  ''' positive fraction. ErrOut counts each used component with zero MW, or with A and b both zero,
  ''' plus one for a zero fraction sum, in which case the outputs stay raw sums.
  ''' </summary>
  Public Sub CalcMixtureTHP(ByRef xMole() As Double, ByRef MW() As Double, _
                            ByRef utpTHP As TypeTHP, _
                            ByRef MWm As Double, _
                            ByRef AM As Double, ByRef BM As Double, ByRef CM As Double, ByRef DM As Double, _
                            ByRef EM As Double, ByRef FM As Double, ByRef GM As Double, ByRef TminM As Double, _
                            ByRef TmaxM As Double, _
                            ByRef ErrOut As Integer)
  
    Dim j As Integer, jj As Integer
    Dim tmpSumX As Double

    ErrOut = 0

    MWm = 0
    tmpSumX = 0
    
    AM = 0
    BM = 0
    CM = 0
    DM = 0
    EM = 0
    FM = 0
    GM = 0
    TminM = 0
    TmaxM = 0
    
    j = UBound(xMole)

    For jj = 1 To j
      If IsGTZero(xMole(jj)) Then
        If IsEQZero(MW(jj)) Then ErrOut += 1
        If IsEQZero(System.Math.Abs(utpTHP.A(jj)) + System.Math.Abs(utpTHP.b(jj))) Then ErrOut += 1

        MWm += MW(jj) * xMole(jj)
      
        AM += utpTHP.A(jj) * xMole(jj)
        BM += utpTHP.b(jj) * xMole(jj)
        CM += utpTHP.C(jj) * xMole(jj)
        DM += utpTHP.D(jj) * xMole(jj)
        EM += utpTHP.E(jj) * xMole(jj)
        FM += utpTHP.f(jj) * xMole(jj)
        GM += utpTHP.G(jj) * xMole(jj)
        
        ' TminM starts at 0 and keeps the largest component Tmin, so the mixture's lower limit is
        ' the highest of its components' limits.
        If IsGEZero(utpTHP.Tmin(jj) - TminM) Then TminM = utpTHP.Tmin(jj)

        If IsGEZero(utpTHP.Tmax(jj) - TmaxM) Then TmaxM = utpTHP.Tmax(jj)
        
        tmpSumX += xMole(jj)
      End If
    Next jj

    If IsEQZero(tmpSumX) Then
      ErrOut += 1
      Exit Sub
    End If
       
    MWm /= tmpSumX
       
    AM /= tmpSumX
    BM /= tmpSumX
    CM /= tmpSumX
    DM /= tmpSumX
    EM /= tmpSumX
    FM /= tmpSumX
    GM /= tmpSumX
         
  End Sub

  ''' <summary>
  ''' Takes plain mole-fraction averages of TC, PC, VC and MW, with no pair terms. ErrOut counts
  ''' each zero value among used components, plus one for a zero fraction sum. For example,
  ''' fractions 0.5 and 0.5 with TC 300 and 500 give TCM = 400.
  ''' </summary>
  Public Sub CalcMixtureCritHC(ByRef xMole() As Double, ByRef MW() As Double, ByRef utpCRT As TypeCRT, ByRef MWm As Double, ByRef TCM As Double, ByRef PCM As Double, _
                               ByRef VCM As Double, _
                               ByRef ErrOut As Integer)
  
    Dim j As Integer, jj As Integer
    Dim tmpSumX As Double
    Dim TCij As Double
    Dim PCij As Double
    Dim VCij As Double

    ErrOut = 0
    MWm = 0
    tmpSumX = 0
    TCM = 0
    PCM = 0
    VCM = 0
  
    j = UBound(xMole)

    For jj = 1 To j
      If IsGTZero(xMole(jj)) Then
        If IsEQZero(MW(jj)) Then ErrOut += 1

        TCij = utpCRT.TC(jj)
        If IsEQZero(TCij) Then ErrOut += 1

        PCij = utpCRT.PC(jj)
        If IsEQZero(PCij) Then ErrOut += 1

        VCij = utpCRT.VC(jj)
        If IsEQZero(VCij) Then ErrOut += 1

        TCM += TCij * xMole(jj)
        PCM += PCij * xMole(jj)
        VCM += VCij * xMole(jj)
        MWm += MW(jj) * xMole(jj)
      
        tmpSumX += xMole(jj)
      End If
    Next jj

    If IsEQZero(tmpSumX) Then
      ErrOut += 1
      Exit Sub
    End If
       
    TCM /= tmpSumX
    PCM /= tmpSumX
    VCM /= tmpSumX
    MWm /= tmpSumX
  End Sub

  ''' <summary>
  ''' Reads fractions and molecular weights straight from the Comp2D text rows, with row i-1
  ''' matching utpAPI index i, and averages Zra, AFsrk and MW by fraction. A component with zero Vol
  ''' is counted in ErrOut and left out of the volume sums, but it still counts in the fraction sum.
  ''' </summary>
  Public Sub CalcMixtureApi(ByRef Comp2D(,) As String, ByRef utpAPI As TypeAPI, _
                            ByRef MWm As Double, _
                            ByRef ZRAm As Double, ByRef AFsrkM As Double, ByRef Vm As Double, _
                            ByRef ErrOut As Integer)
  
    Dim j As Integer, i As Integer
    Dim tmpSumX As Double
    Dim MWij As Double
    Dim xij As Double
    Dim Vm2 As Double
    Dim Vm3 As Double
  
    ErrOut = 0
    MWm = 0
    ZRAm = 0
  
    AFsrkM = 0
    Vm = 0
  
    tmpSumX = 0
    Vm2 = 0
    Vm3 = 0
  
    j = UBound(Comp2D) + 1

    For i = 1 To j
      xij = Val(PutDot(Comp2D(i - 1, 1)))
      MWij = Val(PutDot(Comp2D(i - 1, 2)))
  
      If IsGTZero(xij) Then
        If IsEQZero(MWij) Then ErrOut += 1

        MWm += MWij * xij

        ZRAm += utpAPI.Zra(i) * xij
        AFsrkM += utpAPI.AFsrk(i) * xij

        If IsEQZero(utpAPI.Vol(i)) Then
          ErrOut += 1
        Else
          Vm += utpAPI.Vol(i) * xij
          Vm2 += (utpAPI.Vol(i) ^ (2 / 3)) * xij
          Vm3 += (utpAPI.Vol(i) ^ (1 / 3)) * xij
        End If

        tmpSumX += xij
      End If
    Next i

    If IsEQZero(tmpSumX) Then
      ErrOut += 1
      Exit Sub
    End If
  
    MWm /= tmpSumX
    ZRAm /= tmpSumX
    AFsrkM /= tmpSumX
    ' Vm blends the linear, two-thirds and one-third power averages of Vol. One component with Vol
    ' = 8 and fraction 1 gives (8 + 3*4*2)/4 = 8, which recovers the pure value.
    Vm = (Vm + 3 * Vm2 * Vm3) / 4 / tmpSumX
  End Sub
  
  ''' <summary>
  ''' Returns the pair factor used by CalcMixtureCrit. The volumes become a ratio of at least 1, so
  ''' argument order does not matter; 2 and 6 give 3, which lies in the 2.5 to 3.5 band with factors
  ''' 1.085 and 1.175. The band ends, its two factors and the ratio go to GetInterpol. Above 4.5 the
  ''' band ends at the ratio itself and both factors are 1.285. A runtime error returns the initial
  ''' 1.
  ''' </summary>
  Public Function GetMixtureCritCorr(ByVal dblVCi As Double, ByVal dblVCj As Double) As Double
  
    On Error GoTo L0
  
    Dim dblCorr As Double = 1
    Dim dblRatio As Double
    Dim dblCorrLo As Double
    Dim dblCorrHi As Double
    Dim dblR1 As Double
    Dim dblR2 As Double

    dblRatio = dblVCi / dblVCj
    If dblRatio < 1 Then dblRatio = 1 / dblRatio

    Select Case dblRatio

      Case Is <= 2.5
        dblR1 = 1
        dblR2 = 2.5
        dblCorrLo = 0.985
        dblCorrHi = 1.085
      
      Case Is <= 3.5
        dblR1 = 2.5
        dblR2 = 3.5
        dblCorrLo = 1.085
        dblCorrHi = 1.175
      
      Case Is <= 4
        dblR1 = 3.5
        dblR2 = 4
        dblCorrLo = 1.175
        dblCorrHi = 1.22
      
      Case Is <= 4.5
        dblR1 = 4
        dblR2 = 4.5
        dblCorrLo = 1.22
        dblCorrHi = 1.285
      
      Case Else
        dblR1 = 4.5
        dblR2 = dblRatio
        dblCorrLo = 1.285
        dblCorrHi = 1.285

    End Select

    dblCorr = GetInterpol(dblCorrLo, dblCorrHi, dblR1, dblR2, dblRatio)

L0:

    Return dblCorr
  End Function
  
  ''' <summary>
  ''' Resets Comp2D to a single empty cell and leaves it that way for an empty name; otherwise
  ''' ReadMixComps2 fills the rows.
  ''' </summary>
  Public Sub ReadMixComps(ByVal strCName As String, ByVal CTp As Integer, ByRef Comp2D(,) As String)
    ReDim Comp2D(0, 0)

    If strCName = "" Then Exit Sub

    ReadMixComps2(strCName, Comp2D)
  End Sub

  ''' <summary>
  ''' Loads the rows of the database entry named strCName into Comp2D as (name, fraction, weight)
  ''' text. FCH.vaMixC serves as a per-entry cache indexed by the entry's position. Success is True
  ''' only when at least one named row results; otherwise Comp2D is one empty row of three columns.
  ''' </summary>
  Public Sub ReadMixComps2(ByVal strCName As String, ByRef Comp2D(,) As String, Optional ByRef Success As Boolean = False)
  
    Dim i As Integer

    Success = False

    ReDim Comp2D(0, 2)
    Comp2D(0, 0) = ""
    If strCName = "" Then Exit Sub

    i = GetItemPosition(1, strCName, BDT.C.DtbID)
    ' GetItemPosition gives 0 when the name is not in BDT.C.DtbID, and the cache is not touched
    ' then.
    If i = 0 Then Exit Sub

    Dim strSQLQuery As String = ""
    Dim strI As String = BDT.C.DtbPos(i).ToString
  
    ' The cache is grown to BDT.C.n before it is indexed, keeping earlier entries, so entries
    ' added since the last call still have a slot.
    ReDim Preserve FCH.vaMixC(BDT.C.n)
    Comp2D = FCH.vaMixC(i)

    ' Nothing means this entry has not been loaded yet, or its last load found no rows, so the
    ' database is queried.
    If Comp2D Is Nothing Then
      With BDT.C
        ' Negative types are mixtures read from the mixture table with component names and
        ' weights. Other entries are read through GetChemCompsSQL, with ID as the name, ATOMS as
        ' the fraction column and AW as the weight column.
        Select Case .DtbTp(i)
          Case Is < 0
            strSQLQuery = GetMixCompsSQL(strI, _
                          "CC2.NAME,M.FRACT, CC2.MW", _
                          "CC2.NAME")
            
          Case Is >= 0
            strSQLQuery = GetChemCompsSQL(1, strI, _
                          "CE.ID AS NAME,E.ATOMS AS FRACT,CE.AW AS MW", _
                          "CE.ID", True, "")

        End Select
      End With

      LoadFCH(strSQLQuery, Comp2D)

      If Comp2D IsNot Nothing AndAlso Comp2D(0, 0) <> "" Then
        ' Ensures three columns even if the query returned fewer.
        ReDim Preserve Comp2D(UBound(Comp2D), 2)

        If BDT.C.DtbTp(i) < 0 Then
          With BDT.C

            For j As Integer = 0 To UBound(Comp2D)
              Dim Tp As Integer = 0
              ' For mixtures, each component's weight is looked up again from its own record and
              ' replaces the queried one only when it is positive. Str puts a leading space before
              ' positive numbers, hence the Trim.
              strI = Str(LookForCompCounter(Comp2D(j, 0), Tp))

              Dim sngMW As Double = LookForCompMW(Comp2D(j, 0), strI, Tp)

              Comp2D(j, 1) = PutDot(Comp2D(j, 1))
              If IsGTZero(sngMW) Then
                Comp2D(j, 2) = Trim(Str(sngMW))
              End If
            Next
          End With
        End If

        FCH.vaMixC(i) = Comp2D
      End If
    End If

    ' An empty result is cached as Nothing, so the next call queries again instead of reusing it.
    If Comp2D Is Nothing OrElse Comp2D(0, 0) = "" Then
      ReDim Comp2D(0, 2)
      FCH.vaMixC(i) = Nothing
    Else
      FCH.vaMixC(i) = Comp2D
      Success = True
    End If
  End Sub
  
#End Region

  ''' <summary>
  ''' Returns the saturation pressure at T for FuncPos -2 (water) or -16 (brine, via GetVPresBrine).
  ''' For water, T at or above GetWaterMinT()+1 uses CalcSteam2 and T at or below the minimum uses
  ''' the ice curve. The one-degree gap between them is bridged by GetInterpol, from the steam value
  ''' at min+1 to the ice value at min.
  ''' </summary>
  Public Function GetSP(ByVal StrmPos As Integer, ByVal FuncPos As Integer, ByVal T As Double, ByRef CError As Boolean, _
                        Optional InputVals As Boolean = False, Optional ByRef ErrNumSP As Integer = 0) As Double
    On Error GoTo L2
  
    Dim tmp1 As Double
    Dim ErrNum2 As Integer
    Dim tmpStmdP As Double
    Dim sngMinT As Double

    tmp1 = 0
    ErrNum2 = 0

    ErrNumSP = 0

    sngMinT = GetWaterMinT()
    tmpStmdP = sngMinT + 1
  
    Dim Psat1, Psat2 As Double

    Select Case FuncPos

      Case -16
        tmp1 = GetVPresBrine(StrmPos, T, 0, CError, False)

      Case -2
        If T >= tmpStmdP Then
          ErrNum2 = CalcSteam2(T, tmp1, 0, 0, 0, 0, 0, 0)

        ElseIf T > sngMinT Then
          ErrNum2 = CalcSteam2(tmpStmdP, Psat1, 0, 0, 0, 0, 0, 0)
          If ErrNum2 = 0 Then
            Psat2 = GetSatPresOverIce(sngMinT)
            If IsGTZero(Psat2) Then
              tmp1 = GetInterpol(Psat1, Psat2, tmpStmdP, sngMinT, T)
            End If
          End If
        Else
          tmp1 = GetSatPresOverIce(T)
          If IsLEZero(tmp1) Then
            ErrNum2 = 4
          End If
        End If

      Case Else: GoTo idle
    
    End Select

' This is the shared exit and error target. ErrNumSP keeps the routine's own code, and a runtime
' error replaces ErrNum2 with the negated error number. CError is set only for positive codes, so
' a runtime error alone leaves it False.
L2:

    ErrNumSP = ErrNum2
    If Err.Number <> 0 Then ErrNum2 = -Err.Number
    CError = (ErrNum2 > 0)
    CE.ErrNum = ErrNum2

    GetSP = tmp1
    Exit Function

' Only an unsupported FuncPos reaches here. The function value stays at its default 0 and
' CE.ErrNum is cleared.
idle:
    ErrBeep()
    CError = True
    CE.ErrNum = 0
  End Function

  ''' <summary>
  ''' Evaluates an exponential fit in T, returning -1 when T is not above 0.266 or a runtime error
  ''' occurs. GetSteamDewPoint is its algebraic inverse, so the two can be chained from T to P and
  ''' back.
  ''' </summary>
  Public Function GetSatPresOverIce(ByVal T As Double) As Double

    On Error GoTo L0

    Dim tmp1 As Double
    Dim pmTrial As Double
  
    pmTrial = -1

    tmp1 = 0.266

    If IsGTZero(((T) - (tmp1))) Then
      pmTrial = Exp(-6140.4 / (T - tmp1) + 28.916)
    End If

L0:

    GetSatPresOverIce = pmTrial
  
  End Function

  ''' <summary>
  ''' Builds the base-10 logarithm of the pressure from four T-dependent terms plus Log10(1013.246),
  ''' raises 10 to it and multiplies by 100. At T = 373.16 every T-dependent term is zero, so the
  ''' result is 1013.246*100 = 101324.6.
  ''' </summary>
  Public Function GetSatPresOverLWater(ByVal T As Double) As Double
  
    On Error GoTo L0

    Dim tmp1 As Double
    Dim pmTrial As Double
  
    pmTrial = -1

    tmp1 = 0

    tmp1 = tmp1 - 7.90298 * (373.16 / T - 1)
    tmp1 = tmp1 + 5.02808 * Log10(373.16 / T)
    tmp1 = tmp1 - 0.00000013816 * (10 ^ (11.344 * (1 - T / 373.16)) - 1)
    tmp1 = tmp1 + 0.0081328 * (10 ^ (-3.49149 * (373.16 / T - 1)) - 1)
    tmp1 = tmp1 + Log10(1013.246)

    pmTrial = 10 ^ tmp1
    pmTrial *= 100

L0:

    GetSatPresOverLWater = pmTrial
  
  End Function

  ''' <summary>
  ''' Returns the saturation temperature at P, mirroring GetSP: FuncPos -1 is water, -16 brine, and
  ''' anything else beeps and sets CError. The water split point is the pressure GetSP gives at
  ''' 273.15. Above it CalcSteam1 is used, at or below GetWaterMinP() the ice-curve inverse
  ''' GetSteamDewPoint, and GetInterpol in between.
  ''' </summary>
  Public Function GetST(ByVal StrmPos As Integer, ByVal FuncPos As Integer, ByVal P As Double, ByRef CError As Boolean, _
                        Optional InputVals As Boolean = False, Optional ByRef ErrNumST As Integer = 0) As Double
    On Error GoTo L2
  
    Dim tmp1 As Double
    Dim ErrNum2 As Integer
    Dim sngMinP As Double

    tmp1 = 0
    ErrNum2 = 0

    ErrNumST = 0
  
    sngMinP = GetWaterMinP()

    Const STREAMPOSICION = 0
    Const SUBSTRACTFUNCION = -2

    Const TENTHTRIPLETTEMP = 273.15
    Dim dblStLimT As Double

    Dim blnErr As Boolean = False
    ' This call also writes CE.ErrNum, which the shared exit overwrites.
    dblStLimT = GetSP(STREAMPOSICION, SUBSTRACTFUNCION, TENTHTRIPLETTEMP, blnErr)

    Dim Tsat1, Tsat2 As Double

    Const STREAMPOSICION2 = 0
    Const SUBSTRACTFUNCION2 = -1

    Select Case FuncPos
      Case -1
        If P >= dblStLimT Then
          ErrNum2 = CalcSteam1(P, tmp1, 0, 0, 0, 0, 0, 0)

        ElseIf P > sngMinP Then
          ErrNum2 = CalcSteam1(dblStLimT, Tsat1, 0, 0, 0, 0, 0, 0)

          If ErrNum2 = 0 Then
            Tsat2 = GetSteamDewPoint(sngMinP)

            If IsGTZero(Tsat2) Then
              tmp1 = GetInterpol(Tsat1, Tsat2, dblStLimT, sngMinP, P)
            End If
          End If
        Else
          tmp1 = GetSteamDewPoint(P)

          If IsLEZero(tmp1) Then
            ErrNum2 = 2
          End If
        End If

      Case -16
        ' Brine temperature is the water saturation temperature at P plus GetBPEBrine at that
        ' temperature. The recursive call sets CError and CE.ErrNum, but the shared exit
        ' recomputes both from this call's ErrNum2.
        tmp1 = GetST(STREAMPOSICION2, SUBSTRACTFUNCION2, P, CError)
        tmp1 += GetBPEBrine(StrmPos, tmp1, P, CError, False)
    
      Case Else: GoTo idle
    
    End Select

L2:

    ErrNumST = ErrNum2
    If Err.Number <> 0 Then ErrNum2 = -Err.Number
    CError = (ErrNum2 > 0)
    CE.ErrNum = ErrNum2

    GetST = tmp1
    Exit Function

idle:
    ErrBeep()
    CError = True
    CE.ErrNum = 0
  End Function

  ''' <summary>
  ''' Runs FindNearestEquiPoint on copies of (t, P) and returns only the adjusted temperature.
  ''' GetPEQ is identical but returns the pressure, so a caller needing both runs the search twice.
  ''' </summary>
  Public Function GetTEQ(ByVal intReg As Integer, ByVal t As Double, ByVal P As Double, ByRef CError As Boolean, _
                         Optional ByRef ErrNum As Integer = 0) As Double
    Dim T2 As Double
    Dim P2 As Double
  
    T2 = t
    P2 = P

    FindNearestEquiPoint(intReg, T2, P2, ErrNum)
  
    CError = (ErrNum > 0)
  
    GetTEQ = T2
  End Function

  Public Function GetPEQ(ByVal intReg As Integer, ByVal t As Double, ByVal P As Double, ByRef CError As Boolean, _
                         Optional ByRef ErrNum As Integer = 0) As Double
    Dim T2 As Double
    Dim P2 As Double

    T2 = t
    P2 = P

    FindNearestEquiPoint(intReg, T2, P2, ErrNum)
  
    CError = (ErrNum > 0)
  
    GetPEQ = P2
  End Function

  ''' <summary>
  ''' Solving P = exp(-6140.4/(T - 0.266) + 28.916) for T gives this expression. A non-positive P,
  ''' where Log is undefined, or a runtime error gives -1.
  ''' </summary>
  Public Function GetSteamDewPoint(ByVal P As Double) As Double
  
    Dim tmp1 As Double

    GetSteamDewPoint = -1
  
    On Error GoTo L0

    tmp1 = 0.266
    If IsGTZero(P) Then
      GetSteamDewPoint = -6140.4 / (Log(P) - 28.916) + tmp1
    End If

L0:
  
  End Function
  
  ''' <summary>
  ''' Returns the heat capacity for custom function FuncPos, with the form chosen by the integer
  ''' part of BDT.F.Coef(FuncPos, 0). Form 1 is a quadratic in the converted temperature, 2 a closed
  ''' form using coefficients 1 and 2, and 3 the slope of GetEnthCustom. Any other form beeps and
  ''' sets CError, and early exits return 0.
  ''' </summary>
  Function GetCustomHT(ByVal FuncPos As Integer, ByVal T As Double, ByVal P As Double, ByRef CError As Boolean) As Double
    Dim tmp As Double

    Dim sngMinT As Double
    Dim sngTL1 As Double
    Dim sngTL2 As Double
    Dim sngH1 As Double
    Dim sngH2 As Double
  
    tmp = 0
    CE.ErrNum = 0
    CError = False
  
    If Int(BDT.F.Coef(FuncPos, 0)) = 1 Then
      'Heat capacity poly See for details: 011_Poly_Coef_Calc
      T = RecalcT("K", "C", T)

      ' Horner form of c3*T^2 + c2*T + c1, scaled by 1000. With c1 = 2, c2 = 0.01, c3 = 0.0001 at
      ' converted T = 100 it gives ((0.0001*100 + 0.01)*100 + 2)*1000 = 4000.
      tmp = GetFCoef(FuncPos, 3, False)
      tmp = tmp * T + GetFCoef(FuncPos, 2, False)
      tmp = tmp * T + GetFCoef(FuncPos, 1, False)
      tmp *= 1000

    ElseIf Int(BDT.F.Coef(FuncPos, 0)) = 2 Then
      'Heat capacity Rackett See details: 010_Rackett_Coef_Calc
      'To compute the heat: heat of vaporization(mass basis), liquid density
      'and molecular weight used i molar average weighting to compute the
      'mixture properties
      T = RecalcT("K", "C", T)

      tmp = 4.1868 * (0.403 + 0.0009 * T)
      tmp = tmp * (0.0547 * GetFCoef(FuncPos, 2, False) + 0.35) / Sqrt(GetFCoef(FuncPos, 1, False))
      tmp *= 1000

    ElseIf Int(BDT.F.Coef(FuncPos, 0)) = 3 Then
      'Enthalpy: See details in 013_Calc
      sngMinT = GetPetroMinT()

      ' SpanForT supplies two temperatures around T. If the lower one is below GetPetroMinT(), the
      ' span is slid up keeping its width. A zero-width span is an error because its width is the
      ' divisor below.
      SpanForT(T, sngTL1, sngTL2)
      If IsLTZero(sngTL1 - sngMinT) Then
        sngTL2 = sngMinT + (sngTL2 - sngTL1)
        sngTL1 = sngMinT
      End If
      CError = IsEQZero(sngTL1 - sngTL2)
      If CError Then Exit Function

      sngH1 = GetEnthCustom(FuncPos, sngTL1, P, 0, CError)
      If CError Then Exit Function

      sngH2 = GetEnthCustom(FuncPos, sngTL2, P, 0, CError)
      If CError Then Exit Function

      ' The enthalpy difference over the temperature difference is the mean heat capacity across
      ' the span.
      tmp = (sngH1 - sngH2) / (sngTL1 - sngTL2)

    Else
      ErrBeep()
      CError = True
      Exit Function
    End If
  
    GetCustomHT = tmp
  End Function


#Region "Equilibrium point routines"

  ''' <summary>
  ''' Moves (t, P) into region intReg (1 or 2) when RegionASME97 puts it elsewhere. t and P change
  ''' only when a candidate is accepted. ErrNum is 0 when the point is
  ''' already inside or a candidate is accepted, and the saturation call's code when that call
  ''' fails.
  ''' </summary>
  Public Sub FindNearestEquiPoint(ByVal intReg As Integer, ByRef t As Double, ByRef P As Double, ByRef ErrNum As Integer)
    Dim Count As Integer
    Dim i As Integer

    Dim tmpT As Double
    Dim tmpP As Double

    Dim ErrNum2 As Integer

    Dim bolAux As Boolean

    Dim newReg As Integer

    Dim tmp1 As Double
    Dim tmp2 As Double
  
    tmpT = t
    tmpP = P
  
    ErrNum = 2

    ' The third argument of RegionASME97 is only scratch here; tmp1 is reused right after for the
    ' saturation temperature.
    newReg = RegionASME97(tmpT, tmpP, tmp1)

    If (newReg = intReg) Then
      ErrNum = 0
      Exit Sub
    End If
  
    ' tmp1 becomes the saturation temperature at the input pressure and tmp2 the saturation
    ' pressure at the input temperature. Together they are the starting point handed to the region
    ' helpers.
    tmp1 = GetST(0, -1, tmpP, bolAux, False, ErrNum2)
  
    If bolAux Then
      ErrNum = ErrNum2
      Exit Sub
    End If

    ErrNum = 4
  
    tmp2 = GetSP(0, -2, tmpT, bolAux, False, ErrNum2)
  
    If bolAux Then
      ErrNum = ErrNum2
      Exit Sub
    End If

    ' The helpers get the original point as T0/P0 and the saturation pair as TE/PE. On failure
    ' they restore TE/PE, so tmp1 and tmp2 still hold the saturation values that the fallback
    ' search measures from.
    If (intReg = 1) Then
      EquiPointForLiquid(tmpT, tmpP, tmp1, tmp2, ErrNum)

    ElseIf (intReg = 2) Then
      EquiPointForVapor(tmpT, tmpP, tmp1, tmp2, ErrNum)

    End If

    If ErrNum = 0 Then
      t = tmp1
      P = tmp2
      Exit Sub
    End If

    Count = 25

    Dim intArrReg(Count) As Integer
    Dim tmpArrT(Count) As Double
    Dim tmpArrP(Count) As Double

    Dim dT As Double
    Dim dp As Double
    Dim dTStep As Double
    Dim dpStep As Double

    ' Fallback search. Candidates move away from the input by half the distance to saturation,
    ' then by 25 more steps of 1/50 each, ending at the full distance. For region 1 with T = 400
    ' and saturation at 410, dT = -10 and T runs 395, 394.8, ..., 390 while P rises by matching
    ' steps.
    dT = tmpT - tmp1
    dp = tmpP - tmp2

    dTStep = dT / 2
    dpStep = dp / 2

    If intReg = 1 Then
      tmpArrT(0) = tmpT - Math.Abs(dTStep)
      tmpArrP(0) = tmpP + Math.Abs(dpStep)
    ElseIf intReg = 2 Then
      tmpArrT(0) = tmpT + Math.Abs(dTStep)
      tmpArrP(0) = tmpP - Math.Abs(dpStep)
    End If

    dTStep = (dT) / Count / 2
    dpStep = (dp) / Count / 2

    For i = 1 To Count
      If intReg = 1 Then
        tmpArrT(i) = tmpArrT(i - 1) - Math.Abs(dTStep)
        tmpArrP(i) = tmpArrP(i - 1) + Math.Abs(dpStep)
      ElseIf intReg = 2 Then
        tmpArrT(i) = tmpArrT(i - 1) + Math.Abs(dTStep)
        tmpArrP(i) = tmpArrP(i - 1) - Math.Abs(dpStep)
      End If

      ' A candidate with non-positive T or P stops generation.
      If IsLEZero(tmpArrT(i)) OrElse IsLEZero(tmpArrP(i)) Then
        Count = Count - 1
        Exit For
      End If
    Next i
  
    ' The first candidate that lands in the requested region wins. If none does, t and P stay
    ' untouched and ErrNum stays 4 from the helper.
    For i = 0 To Count
      intArrReg(i) = RegionASME97(tmpArrT(i), tmpArrP(i), tmp1)

      If intArrReg(i) = intReg Then
        t = tmpArrT(i)
        P = tmpArrP(i)
        ErrNum = 0

        Exit For
      End If
    Next i

  End Sub

  ''' <summary>
  ''' Tries two nudges from the saturation point (TE, PE) toward region 1 and keeps the first one
  ''' RegionASME97 accepts, setting ErrNum to 0. Otherwise it restores TE and PE and leaves ErrNum
  ''' at 4.
  ''' </summary>
  Public Sub EquiPointForLiquid(ByVal T0 As Double, ByVal P0 As Double, ByRef TE As Double, ByRef PE As Double, _
                                ByRef ErrNum As Integer)
    Dim ErrNum2 As Integer
    Dim bolAux As Boolean

    Dim tmpT As Double
    Dim tmpP As Double

    Dim reg As Integer
    Dim tmp1 As Double

    Dim dT As Double
    Dim dp As Double

    ErrNum = 4

    tmpT = TE
    tmpP = PE

    dT = T0 - tmpT
    dp = P0 - tmpP

    ' Verify whether decreasing the temperature the point falls into region 1
    If dT < 0.05 Then
      Dim dTdec As Double = 0.05

      ' The cooler trial sits 0.05 below the saturation temperature, so Tsat 410 gives 409.95. Its
      ' pressure is the larger of the saturation pressure there and the starting PE, so the
      ' pressure never drops.
      TE = tmpT - dTdec

      PE = GetSP(0, -2, TE, bolAux, False, ErrNum2)

      PE = GetMax(PE, tmpP)

      reg = RegionASME97(TE, PE, tmp1)

      If reg = 1 Then
        ErrNum = 0
        Exit Sub
      End If
    End If

    ' Verify whether increasing the pressure the point falls into region 1
    If System.Math.Abs(dp) < 300 Then
      Dim dpInc As Double = 300

      ' The pressure trial raises PE by 300 and caps TE at the starting saturation temperature, so
      ' the point is no warmer than where it began.
      PE = tmpP + dpInc

      TE = GetST(0, -1, PE, bolAux, False, ErrNum2)

      TE = GetMin(TE, tmpT)

      reg = RegionASME97(TE, PE, tmp1)

      If reg = 1 Then
        ErrNum = 0
        Exit Sub
      End If
    End If

    TE = tmpT
    PE = tmpP
  End Sub

  ''' <summary>
  ''' Mirrors EquiPointForLiquid, aimed at region 2. A warmer trial sits 0.05 above the saturation
  ''' temperature with its pressure capped at the starting PE. A second trial sits 300 below the
  ''' starting pressure with its temperature floored at the starting TE.
  ''' </summary>
  Public Sub EquiPointForVapor(ByVal T0 As Double, ByVal P0 As Double, ByRef TE As Double, ByRef PE As Double, _
                               ByRef ErrNum As Integer)
    Dim ErrNum2 As Integer
    Dim bolAux As Boolean

    Dim tmpT As Double
    Dim tmpP As Double

    Dim reg As Integer
    Dim tmp1 As Double

    Dim dT As Double
    Dim dp As Double

    ErrNum = 4

    tmpT = TE
    tmpP = PE

    dT = T0 - tmpT
    dp = P0 - tmpP

    ' Verify whether increasing the temperature the point falls into region 2
    If System.Math.Abs(dT) < 0.05 Then
      ' This trial needs |dT| under 0.05. The pressure trial below runs whenever dp is under 300,
      ' including any negative dp.
      Dim dTinc As Double = 0.05

      TE = tmpT + dTinc

      PE = GetSP(0, -2, TE, bolAux, False, ErrNum2)

      PE = GetMin(PE, tmpP)

      reg = RegionASME97(TE, PE, tmp1)

      If reg = 2 Then
        ErrNum = 0
        Exit Sub
      End If
    End If

    ' Verify whether decreasing the pressure the point falls into region 2
    If dp < 300 Then
      Dim dpDec As Double = 300

      PE = tmpP - dpDec

      TE = GetST(0, -1, PE, bolAux, False, ErrNum2)

      TE = GetMax(TE, tmpT)

      reg = RegionASME97(TE, PE, tmp1)

      If reg = 2 Then
        ErrNum = 0
        Exit Sub
      End If
    End If

    TE = tmpT
    PE = tmpP
  End Sub

#End Region

End Module
End Namespace
