' Dispatches a property-request code to one of several thermodynamic property routines and returns
' the resulting value as a Double, reporting status through blnSuccess and ErrNum. Most branches
' read temperature, pressure and wetness with GetVarValue and convert them with RecalcVAL when
' L_ArgsToBasic is set. They then call the property routine and convert the result into task units
' unless L_VarsToBasic is set. Several branches change shared stream state before the call, either
' the concentration base in BDT.ConcBas or the C and ELM structures, and write it back afterwards,
' so the write-back must stay after the call. A raised CError turns the result into 0 with a
' negative ErrNum, and runtime errors jump to a handler that returns 0.
Namespace Torlafen.Net
Partial Module M66_Calc

#Region "Properties"

    '----------------------------------------------
    Public Function ModelProperty(ByVal Func As String, ByVal FuncPos As Integer, ByVal StrmPos As Integer, ByVal TempPos As Integer,
                                  ByVal PresPos As Integer, ByVal WetnPos As Integer, ByVal ConcPos As Integer,
                                  ByRef blnSuccess As Boolean, Optional ByRef ErrNum As Integer = 0) As Double

        ' Press, Temp and Wetn start at 0 on every call, so a branch that reads only some of them
        ' passes 0 for the others to its property routine.
        Dim i As Integer, Cp As Double, Press As Double, Temp As Double, Wetn As Double, blnError As Boolean, phPos As Integer
        Dim T1 As Double, T2 As Double, IsbarPos As Integer
        Dim phase As Integer, SavConcBase As Integer
        ' C and ELM are filled only on the L_InputVals paths of GETD, GETD2 and GETE, where they
        ' hold copies used to put BDT.C and M02_Declar.ELM back after the call.
        Dim C As New TypeC, ELM As New TypeELM
        Dim GasDens As Double
        Dim CError As Boolean

        ' Both outputs are reset first, so values left over from the caller are not kept.
        ErrNum = 0
        blnSuccess = False

        ' From here on any runtime error jumps to ErrHandler, which returns 0 with ErrNum taken
        ' from Err.Number.
        On Error GoTo ErrHandler

        ' Each Case handles a family of codes, and an unrecognised code falls to Case Else.
        Select Case Func
            Case "GETH", "GETH2"

                Temp = GetVarValue("T", TempPos, 0, L_InputVals)
                If L_ArgsToBasic Then Temp = RecalcVAL(Temp, uFactT, uRefT, True)

                ' FuncPos picks the path. A value of 0 is rejected with ErrNum -5. A positive
                ' value goes to GetStrmEnth with stream 0 and zero pressure and wetness. A
                ' negative value takes the stream-based path below.
                If FuncPos = 0 Then
                    blnSuccess = False
                    ErrNum = -5
                    Return 0
                ElseIf FuncPos > 0 Then
                    Press = 0
                    ' CError is the error flag returned by the calculation; True means the value is
                    ' discarded.
                    ModelProperty = GetStrmEnth(0, FuncPos, Temp, Press, 0, CError, L_InputVals, L_ArgsToBasic)
                    If CError = False Then
                        ' The enthalpy is converted from J/KG into the task's enthalpy unit only
                        ' when L_VarsToBasic is False; otherwise it stays in basic units.
                        If Not L_VarsToBasic Then ModelProperty = RecalcToTaskUnits("SE", "J/KG", ModelProperty, 0)
                        blnSuccess = True
                    Else
                        ModelProperty = 0
                        ErrNum = -5
                    End If
                Else
                    'C-phase calculations
                    Press = GetVarValue("P", PresPos, 0, L_InputVals)
                    If L_ArgsToBasic Then Press = RecalcVAL(Press, uFactP, uRefP, True)
                    Wetn = GetVarValue("X", WetnPos, 0, L_InputVals)
                    If L_ArgsToBasic Then Wetn = RecalcVAL(Wetn, uFactX, 0, True)

                    'Temporarily clear concentration base
                    If Not L_InputVals Then
                        ' The stream's concentration base is saved and replaced by BDT.BalBas only
                        ' when live values are used; the write-back after the enthalpy call
                        ' returns the stream to its defined base.
                        SavConcBase = BDT.ConcBas(BDT.MS(StrmPos))
                        BDT.ConcBas(BDT.MS(StrmPos)) = BDT.BalBas
                    End If

                    ' For FuncPos -8, a missing pressure position or a zero pressure becomes
                    ' 101325 Pa before the call; other negative positions pass Press as read.
                    If FuncPos = -8 Then
                        If PresPos = 0 OrElse IsEQZero(Press) Then Press = 101325 'Pa
                    End If

                    'Based on PF_STRM_ENTH_X
                    If FuncPos = -3 And WetnPos > 0 Then
                        ' GetStrmEnthX is used only when FuncPos is -3 and a wetness position was
                        ' given. For example, FuncPos -3 with WetnPos 0 falls back to GetStrmEnth.
                        ModelProperty = GetStrmEnthX(StrmPos, FuncPos, Temp, Press, Wetn, CError, L_InputVals, L_ArgsToBasic)
                    Else
                        ModelProperty = GetStrmEnth(StrmPos, FuncPos, Temp, Press, Wetn, CError, L_InputVals, L_ArgsToBasic)
                    End If

                    'Reinstate defined concentration base
                    If Not L_InputVals Then BDT.ConcBas(BDT.MS(StrmPos)) = SavConcBase

                    'Check no error occured during calculation
                    If CError = False Then
                        If Not L_VarsToBasic Then ModelProperty = RecalcToTaskUnits("SE", "J/KG", ModelProperty, 0)
                        blnSuccess = True
                    Else
                        ModelProperty = 0
                        ErrNum = -5
                    End If
                End If

                ' This sets ErrNum -5 for every unsuccessful GETH path, including those where
                ' CError already set it.
                If blnSuccess = False Then ErrNum = -5

            Case "GETSP", "GETSP2", "GETSPB" 'Based on CSD
                ' GETSP2 uses the mean of the pipe's two end temperatures. For example, 300 and
                ' 320 give 310. The other two codes read TempPos directly.
                If Func = "GETSP2" Then
                    T1 = GetVarValue("T", BDT.T1Pipe(StrmPos), 0, L_InputVals)
                    T2 = GetVarValue("T", BDT.T2Pipe(StrmPos), 0, L_InputVals)
                    Temp = (T1 + T2) / 2    'Average temperature
                Else
                    Temp = GetVarValue("T", TempPos, 0, L_InputVals)
                End If

                ' The averaged temperature is converted as a single value after averaging.
                If L_ArgsToBasic Then Temp = RecalcVAL(Temp, uFactT, uRefT, True)

                'When Func = "GETSPB" force Balance Stream and Balance Concentration Base calculations
                '(December 2019 - previous versions which defined "SpeedSnd" as the Speed of Sound for a stream phase
                'revealed a bug which needed a distinction amongst what was the current phase PF during a Pressure Drop calculation.
                'Such distinction was necessary for the calculation of the Speed of Sound within the GTDS section
                'of that Pressure Drop code).
                If Func = "GETSPB" Then
                    ' GETSPB passes the real stream position with the fixed code -16, while GETSP
                    ' and GETSP2 pass stream 0 with code -2. Either result is converted as a
                    ' pressure from PA.
                    ModelProperty = GetSP(StrmPos, -16, Temp, CError, L_InputVals, 0)
                Else
                    ModelProperty = GetSP(0, -2, Temp, CError, L_InputVals, 0)
                End If

                If CError = False Then
                    If Not L_VarsToBasic Then ModelProperty = RecalcToTaskUnits("P", "PA", ModelProperty, 0)
                    blnSuccess = True 'No error detected
                Else
                    ModelProperty = 0
                    ErrNum = -5
                End If

                If blnSuccess = False Then ErrNum = -5

            Case "GETST", "GETSTB" 'Based on CSD
                ' This is the pressure-driven counterpart of GETSP: it reads a pressure and
                ' returns a temperature converted from K.
                Press = GetVarValue("P", PresPos, 0, L_InputVals)
                If L_ArgsToBasic Then Press = RecalcVAL(Press, uFactP, uRefP, True)

                If Func = "GETST" Then
                    ' The Case admits only these two codes, so exactly one of the two GetST calls
                    ' runs.
                    ModelProperty = GetST(0, -1, Press, CError, L_InputVals, 0)
                ElseIf Func = "GETSTB" Then
                    ModelProperty = GetST(StrmPos, -16, Press, CError, L_InputVals, 0)
                End If

                If CError = False Then
                    If Not L_VarsToBasic Then ModelProperty = RecalcToTaskUnits("T", "K", ModelProperty, 0)
                    blnSuccess = True 'No error detected
                Else
                    ModelProperty = 0
                    ErrNum = -5
                End If

                If blnSuccess = False Then ErrNum = -5

            Case "GETTEQ", "GETPEQ"
                Temp = GetVarValue("T", TempPos, 0, L_InputVals)
                Press = GetVarValue("P", PresPos, 0, L_InputVals)
                Wetn = GetVarValue("X", WetnPos, 0, L_InputVals)

                If L_ArgsToBasic Then
                    Temp = RecalcVAL(Temp, uFactT, uRefT, True)
                    Press = RecalcVAL(Press, uFactP, uRefP, True)
                    Wetn = RecalcVAL(Wetn, uFactX, 0, True)
                End If

                ' Wetness above 0.5 selects phase 1 and anything else selects phase 2. For
                ' example, 0.8 gives 1, while 0.5 itself gives 2. IIf returns an Object that is
                ' converted to Integer on assignment.
                phase = IIf(Wetn > 0.5, 1, 2)

                If Func = "GETTEQ" Then
                    ModelProperty = GetTEQ(phase, Temp, Press, CError, 0)
                    ' The unit conversion runs before CError is checked. On failure the converted
                    ' value is then overwritten with 0.
                    If Not L_VarsToBasic Then ModelProperty = RecalcToTaskUnits("T", "K", ModelProperty, 0)
                ElseIf Func = "GETPEQ" Then
                    ModelProperty = GetPEQ(phase, Temp, Press, CError, 0)
                    If Not L_VarsToBasic Then ModelProperty = RecalcToTaskUnits("P", "PA", ModelProperty, 0)
                End If

                If CError = False Then
                    blnSuccess = True 'No error detected
                Else
                    ModelProperty = 0
                    ErrNum = -5
                End If

                If blnSuccess = False Then ErrNum = -5

            Case "GETD"
                ' in this COM system there is better use of dens(FuncPos) toidentify phase in input variable for this property
                phPos = FuncPos

                Temp = GetVarValue("T", TempPos, 0, L_InputVals)
                If L_ArgsToBasic Then Temp = RecalcVAL(Temp, uFactT, uRefT, True)
                ' A non-positive temperature is rejected only when it came from a real position.
                ' With TempPos 0, the zero is kept so that the default further down can apply.
                If IsLEZero(Temp) And TempPos > 0 Then
                    ErrNum = -5
                    Return 0
                End If

                Press = GetVarValue("P", PresPos, 0, L_InputVals)
                If L_ArgsToBasic Then Press = RecalcVAL(Press, uFactP, uRefP, True)
                If IsLEZero(Press) And PresPos > 0 Then
                    ErrNum = -5
                    Return 0
                End If

                Wetn = GetVarValue("X", WetnPos, 0, L_InputVals)
                If L_ArgsToBasic Then Wetn = RecalcVAL(Wetn, uFactX, 0, True)

                '
                'enable property vals in mass fractions (also important for deposition)
                '
                'Temporarily clear concentration base
                If L_InputVals Then
                    ' With L_InputVals set, BDT.C and M02_Declar.ELM are cloned whole. The loop
                    ' then overwrites this stream's OutV entries with its InV values, scaled
                    ' through uFactC when L_ArgsToBasic is set, and the clones are copied back
                    ' after the call.
                    C = CType(CloneObj(BDT.C), TypeC)
                    ELM = CType(CloneObj(M02_Declar.ELM), TypeELM)
                    ' The loop runs from 1 to BDT.C.n, so with n equal to 0 it changes nothing.
                    For i = 1 To BDT.C.n                         'StrmMassFrac->StrmMoleFrac
                        BDT.C.OutV(BDT.MS(StrmPos), i) = BDT.C.InV(BDT.MS(StrmPos), i)
                        If L_ArgsToBasic Then BDT.C.OutV(BDT.MS(StrmPos), i) = RecalcVAL(BDT.C.OutV(BDT.MS(StrmPos), i), uFactC, 0, True)
                    Next i
                Else
                    ' This path indexes the stream through Math.Abs(StrmPos), so a negative
                    ' StrmPos addresses the same BDT.MS entry as its positive value.
                    SavConcBase = BDT.ConcBas(BDT.MS(Math.Abs(StrmPos)))
                    BDT.ConcBas(BDT.MS(Math.Abs(StrmPos))) = BDT.BalBas
                End If

                ' Both values are replaced only when both are zero, giving 273.15 and 101325 Pa.
                ' For example, Temp 0 with Press 200000 is passed unchanged.
                If IsEQZero(Temp) And IsEQZero(Press) Then
                    Temp = 273.15
                    Press = 101325 'Pa
                End If

                ' The last argument is False in both modes; with L_InputVals set, the composition
                ' seen is the InV data copied into OutV above. GasDens receives a value here that
                ' this branch does not return.
                ModelProperty = GetStrmDensM(StrmPos, phPos, Temp, Press, Wetn, GasDens, CError, False)

                'Reinstate defined concentration base
                If L_InputVals Then
                    BDT.C = CType(CloneObj(C), TypeC)
                    M02_Declar.ELM = CType(CloneObj(ELM), TypeELM)
                Else
                    BDT.ConcBas(BDT.MS(Math.Abs(StrmPos))) = SavConcBase
                End If

                'Check no error occured during calculation
                If CError = False Then
                    ' GETD reports success only through ErrNum 0, because blnSuccess is not set in
                    ' this branch. A CError gives ErrNum -13 rather than -5.
                    If Not L_VarsToBasic Then ModelProperty = RecalcToTaskUnits("D", "KG/M^3", ModelProperty, 0)
                    ErrNum = 0
                Else
                    ErrNum = -13
                End If

                ' This zeroes the result whenever ErrNum is non-zero, so a failed call never
                ' returns a partial density.
                If ErrNum <> 0 Then ModelProperty = 0

            Case "GETD2"
                phPos = FuncPos

                Temp = GetVarValue("T", TempPos, 0, L_InputVals)
                If L_ArgsToBasic Then Temp = RecalcVAL(Temp, uFactT, uRefT, True)
                ' The input guards match GETD, so a non-positive temperature or pressure from a
                ' real position returns 0 with ErrNum -5.
                If IsLEZero(Temp) And TempPos > 0 Then
                    ErrNum = -5
                    Return 0
                End If

                Press = GetVarValue("P", PresPos, 0, L_InputVals)
                If L_ArgsToBasic Then Press = RecalcVAL(Press, uFactP, uRefP, True)
                If IsLEZero(Press) And PresPos > 0 Then
                    ErrNum = -5
                    Return 0
                End If

                Wetn = GetVarValue("X", WetnPos, 0, L_InputVals)
                If L_ArgsToBasic Then Wetn = RecalcVAL(Wetn, uFactX, 0, True)
                '
                'enable property vals in mass fractions (also important for deposition)
                '
                'Temporarily clear concentration base
                If L_InputVals Then
                    ' The same clone-and-copy of InV into OutV as in GETD prepares the composition
                    ' when L_InputVals is set.
                    C = CType(CloneObj(BDT.C), TypeC)
                    ELM = CType(CloneObj(M02_Declar.ELM), TypeELM)
                    For i = 1 To BDT.C.n                         'StrmMassFrac->StrmMoleFrac
                        BDT.C.OutV(BDT.MS(StrmPos), i) = BDT.C.InV(BDT.MS(StrmPos), i)
                        If L_ArgsToBasic Then BDT.C.OutV(BDT.MS(StrmPos), i) = RecalcVAL(BDT.C.OutV(BDT.MS(StrmPos), i), uFactC, 0, True)
                    Next i
                Else
                    SavConcBase = BDT.ConcBas(BDT.MS(Math.Abs(StrmPos)))
                End If

                ' After these defaults, ConcPos decides the routine: a positive ConcPos calls
                ' GetCompDensPure for that component, and otherwise GetCompDensMix is called, the
                ' only one that receives L_ArgsToBasic and GasDens.
                If IsEQZero(Temp) And IsEQZero(Press) Then
                    Temp = 273.15
                    Press = 101325 'Pa
                End If

                ' in this COM system there is better use of dens(FuncPos) toidentify phase in input variable for this property
                If ConcPos > 0 Then 'Calculate condensed density (No composition info)

                    'Based on DENSB
                    ModelProperty = GetCompDensPure(StrmPos, ConcPos, 0, L_InputVals, Temp, Press, Wetn, CError)

                Else 'Calculate condensed density (with component info)

                    'Based on PF_DENS_COND
                    ModelProperty = GetCompDensMix(StrmPos, 0, L_InputVals, L_ArgsToBasic, Temp, Press, Wetn, CError, GasDens)

                End If

                'Reinstate defined concentration base
                If L_InputVals Then
                    ' The restore runs whichever density routine was chosen, so the C and ELM
                    ' clones or the saved base are written back before the error check.
                    BDT.C = CType(CloneObj(C), TypeC)
                    M02_Declar.ELM = CType(CloneObj(ELM), TypeELM)
                Else
                    BDT.ConcBas(BDT.MS(Math.Abs(StrmPos))) = SavConcBase
                End If

                'Check no error occured during calculation
                If CError = False Then
                    If Not L_VarsToBasic Then ModelProperty = RecalcToTaskUnits("D", "KG/M^3", ModelProperty, 0)
                    ErrNum = 0
                Else
                    ErrNum = -13
                End If

                ' As in GETD, only ErrNum shows the outcome here, with -13 on a CError.
                If ErrNum <> 0 Then ModelProperty = 0

            Case "GETWD1", "GETWD2", "GETWD3", "GETWD4", "GETWD5"
                ' The digit at the end of the code is not read; FuncPos alone decides which inputs
                ' are read, and it is passed negated to GetDensWaterX, so FuncPos 3 becomes -3.
                phPos = FuncPos 'AUX_WATER_DENS

                ' With phPos 1, only pressure is read here, and otherwise temperature. phPos 1 or
                ' 2 then adds wetness, and higher values add pressure. So phPos 1 leaves Temp at
                ' 0, phPos 2 leaves Press at 0, and phPos 3 ends with all three because the block
                ' below also reads wetness.
                If phPos = 1 Then
                    Press = GetVarValue("P", PresPos, 0, L_InputVals)
                    If L_ArgsToBasic Then Press = RecalcVAL(Press, uFactP, uRefP, True)
                Else
                    Temp = GetVarValue("T", TempPos, 0, L_InputVals)
                    If L_ArgsToBasic Then Temp = RecalcVAL(Temp, uFactT, uRefT, True)
                End If

                If phPos <= 2 Then
                    Wetn = GetVarValue("X", WetnPos, 0, L_InputVals)
                    If L_ArgsToBasic Then Wetn = RecalcVAL(Wetn, uFactX, 0, True)
                Else
                    Press = GetVarValue("P", PresPos, 0, L_InputVals)
                    If L_ArgsToBasic Then Press = RecalcVAL(Press, uFactP, uRefP, True)
                End If

                'For GBS, osmolality assumes mass fraction being keyed; also water density
                'feed to this function as a molal scale concentration
                If phPos = 3 Then
                    Wetn = GetVarValue("X", WetnPos, 0, L_InputVals)
                    If L_ArgsToBasic Then Wetn = RecalcVAL(Wetn, uFactX, 0, True)
                End If

                ModelProperty = GetDensWaterX(-phPos, Temp, Press, Wetn, GasDens, CError)

                If CError = False Then
                    ' The density is converted into the task's density unit BDT.U.Dens through
                    ' RecalcD, not RecalcToTaskUnits as in GETD.
                    If Not L_VarsToBasic Then ModelProperty = RecalcD("KG/M^3", BDT.U.Dens, ModelProperty)
                    blnSuccess = True
                End If
                ' The colon puts both statements under the single-line If, so the result becomes 0
                ' and ErrNum becomes -5 only when blnSuccess is still False.
                If blnSuccess = False Then ModelProperty = 0 : ErrNum = -5

            Case "GETE"
                '
                'enable property vals in mass fractions (also important for deposition)
                '	not necessary a "C" element in Temp variable

                ' in this COM system there is better use of dens(FuncPos) toidentify phase in input variable for this property
                phPos = FuncPos
                Temp = GetVarValue("T", TempPos, 0, L_InputVals)
                If L_ArgsToBasic Then Temp = RecalcVAL(Temp, uFactT, uRefT, True)
                ' Like the density branches, a zero read from position 0 is let through, while a
                ' non-positive value from a real position returns 0 with ErrNum -5.
                If IsLEZero(Temp) AndAlso TempPos > 0 Then
                    ErrNum = -5
                    Return 0
                End If

                Press = GetVarValue("P", PresPos, 0, L_InputVals)
                If L_ArgsToBasic Then Press = RecalcVAL(Press, uFactP, uRefP, True)
                If IsLEZero(Press) And PresPos > 0 Then
                    ErrNum = -5
                    Return 0
                End If

                Wetn = GetVarValue("X", WetnPos, 0, L_InputVals)
                If L_ArgsToBasic Then Wetn = RecalcVAL(Wetn, uFactX, 0, True)

                'Temporarily clear concentration base
                If L_InputVals Then
                    ' The composition is prepared exactly as in GETD, with the clones restored
                    ' after GetStrmEntro.
                    C = CType(CloneObj(BDT.C), TypeC)
                    ELM = CType(CloneObj(M02_Declar.ELM), TypeELM)
                    For i = 1 To BDT.C.n                         'StrmMassFrac->StrmMoleFrac
                        BDT.C.OutV(BDT.MS(StrmPos), i) = BDT.C.InV(BDT.MS(StrmPos), i)
                        If L_ArgsToBasic Then BDT.C.OutV(BDT.MS(StrmPos), i) = RecalcVAL(BDT.C.OutV(BDT.MS(StrmPos), i), uFactC, 0, True)
                    Next i
                Else
                    SavConcBase = BDT.ConcBas(BDT.MS(Math.Abs(StrmPos)))
                    BDT.ConcBas(BDT.MS(Math.Abs(StrmPos))) = BDT.BalBas
                End If

                ' Both trailing flags are passed as False, so with L_InputVals set the routine
                ' works on the OutV values copied above.
                ModelProperty = GetStrmEntro(StrmPos, phPos, Temp, Press, Wetn, CError, False, False)

                'Reinstate defined concentration base
                If L_InputVals Then
                    BDT.C = CType(CloneObj(C), TypeC)
                    M02_Declar.ELM = CType(CloneObj(ELM), TypeELM)
                Else
                    BDT.ConcBas(BDT.MS(Math.Abs(StrmPos))) = SavConcBase
                End If

                'Check no error occured during calculation
                If CError = False Then
                    ' Entropy is converted from the basic CP unit into the specific-heat unit
                    ' built from BDT.U.Spen and BDT.U.Temp, because per-mass entropy has the same
                    ' energy per mass per temperature dimension as specific heat.
                    If Not L_VarsToBasic Then ModelProperty = RecalcCP(BaseUnit("CP"), GetSHeatUnit(BDT.U.Spen, BDT.U.Temp), ModelProperty)
                    ErrNum = 0
                Else
                    ErrNum = -13
                End If

                If ErrNum <> 0 Then ModelProperty = 0

            Case "GETWE1", "GETWE2", "GETWE3", "GETWE4", "GETWE5"
                ' Input selection follows the same phPos rules as GETWD. GetEntroWaterX also
                ' receives -phPos but takes no gas-density argument.
                phPos = FuncPos 'AUX_WATER_DENS

                If phPos = 1 Then
                    Press = GetVarValue("P", PresPos, 0, L_InputVals)
                    If L_ArgsToBasic Then Press = RecalcVAL(Press, uFactP, uRefP, True)
                Else
                    Temp = GetVarValue("T", TempPos, 0, L_InputVals)
                    If L_ArgsToBasic Then Temp = RecalcVAL(Temp, uFactT, uRefT, True)
                End If

                If phPos <= 2 Then
                    Wetn = GetVarValue("X", WetnPos, 0, L_InputVals)
                    If L_ArgsToBasic Then Wetn = RecalcVAL(Wetn, uFactX, 0, True)
                Else
                    Press = GetVarValue("P", PresPos, 0, L_InputVals)
                    If L_ArgsToBasic Then Press = RecalcVAL(Press, uFactP, uRefP, True)
                End If

                'For GBS, osmolality assumes mass fraction being keyed; also water density
                'feed to this function as a molal scale concentration
                If phPos = 3 Then
                    Wetn = GetVarValue("X", WetnPos, 0, L_InputVals)
                    If L_ArgsToBasic Then Wetn = RecalcVAL(Wetn, uFactX, 0, True)
                End If

                ModelProperty = GetEntroWaterX(-phPos, Temp, Press, Wetn, CError)

                If CError = False Then
                    If Not L_VarsToBasic Then ModelProperty = RecalcCP(BaseUnit("CP"), GetSHeatUnit(BDT.U.Spen, BDT.U.Temp), ModelProperty)
                    blnSuccess = True 'No error detected
                End If

                ' As in GETWD, both parts after the colon run only on failure.
                If blnSuccess = False Then ModelProperty = 0 : ErrNum = -5

            Case "GETMW"
                'Get temperature and pressure BULK values always!
                TempPos = BDT.sTemp(StrmPos).Var
                PresPos = BDT.SPres(StrmPos).Var

                Temp = GetVarValue("T", TempPos, 0, L_InputVals)
                Press = GetVarValue("P", PresPos, 0, L_InputVals)
                ' The input conversion here depends on L_VarsToBasic, and the same flag is passed
                ' on to GetStrmMW.
                If L_VarsToBasic Then
                    Temp = RecalcVAL(Temp, uFactT, uRefT, True)
                    Press = RecalcVAL(Press, uFactP, uRefP, True)
                End If
                ModelProperty = GetStrmMW(StrmPos, Temp, Press, CError, L_InputVals, L_VarsToBasic)

                ' blnSuccess is taken straight from CError, and no unit conversion is applied to
                ' the molecular weight.
                blnSuccess = Not CError

                If blnSuccess = False Then ModelProperty = 0 : ErrNum = -5

            ' An unknown code beeps, sets ErrNum -9 and jumps to ExitPoint, which returns
            ' ModelProperty still at 0 because nothing has assigned it.
            Case Else
                'Model property not recognized by Libra
                ErrBeep() : ErrNum = -9 : GoTo ExitPoint

        End Select

' Every Case that finishes normally falls through End Select to this label.
ExitPoint:
        ' This Return keeps the handler code below from running on the normal path.
        Return ModelProperty

ErrHandler:

        ' Err.Number holds the Visual Basic runtime error that caused the jump.
        ErrNum = Err.Number

        'Convert true error values from Visual Basic to True Libra error code (negative get returned to caller)
        If ErrNum = 5 Then ErrNum = -ErrNum
        ' Only runtime errors 5, 6 and 11 are negated. For example, an overflow (6) comes back as
        ' ErrNum -6, while any other error number is returned unchanged as a positive value.
        If ErrNum = 6 Then ErrNum = -ErrNum
        If ErrNum = 11 Then ErrNum = -ErrNum

        ' The handler returns 0 directly, and blnSuccess keeps whatever value it had when the
        ' error was raised.
        Return 0

    End Function

#End Region

End Module

End Namespace
