' Works out the phase state, temperature and enthalpy of a feed stream at a given pressure, with
' an optional expansion to a lower pressure. InitFeed drives the work: it checks the input, saves
' the shared BDT, CRT and THP structures, splits mixtures into base components, loads Wilson and
' Chao-Seader parameters, and then branches on the requested state. FeedCom and FeedSat find the
' dew and bubble temperatures through tSatCalcul, kCalcul and kValues. StateCalcul and FlashCalc
' then place the feed in the liquid, two-phase or vapor region, using hCalcul, HighPressEnth and
' EnthCorrection for the enthalpies. The helpers read module state that InitFeed must set first
' (L_StrmPos, L_PocSlozEnt, L_W, L_CS), and they change the shared BDT and CRT, which InitFeed
' copies back from its saved copies when it exits.
Namespace Torlafen.Net
Partial Module M47_Flash							'Flash calculations
'
'========================================================================================================
#Region "Globals"
	    ''' <summary>
	    ''' Task-level table of Wilson pairs. InitFeed fills it through ProvideWilsonForTask only
	    ''' while n is 0, so later calls reuse it. Each stream then works on a clone in L_W, which
	    ''' keeps the per-stream Lambda matrix out of this table.
	    ''' </summary>
	    Public G_W As TWilson
	    Public G_W_Init As TWilson
#End Region

#Region "Globals Init"
	    ''' <summary>
	    ''' Task-level Chao-Seader table, loaded once while n is 0 and cloned into L_CS for each
	    ''' stream. Its vectors are indexed by component position in BDT.C.DtbID at load time.
	    ''' </summary>
	    Public G_CS As TChaoSead
	    Public G_CS_Init As TChaoSead
#End Region

#Region "Local"
	    ''' <summary>
	    ''' Stream index set at the start of InitFeed. HighPressEnth uses it to write phase
	    ''' compositions into BDT.C.InV/OutV, and tSatCalcul passes it to GetOneCompBoilPoint. The
	    ''' helpers therefore always act on the stream InitFeed last set.
	    ''' </summary>
	    Private L_StrmPos As Integer
	    ''' <summary>
	    ''' InitFeed sets this to BDT.C.n + 1. Each enthalpy step checks that it differs from
	    ''' BDT.C.n, and the F1/Fpoc vectors keep the enthalpy in slot n+1, after the n component
	    ''' flows.
	    ''' </summary>
	    Private L_PocSlozEnt As Integer    'pocet slozek enthalpie
	    ''' <summary>
	    ''' Per-stream Chao-Seader data. kValues passes VOmega and DeltaCS to the activity model,
	    ''' FugacitaKapalinyCS reads OmegaCS, and GetOneCompBoilPoint falls back on the H25, VOm and
	    ''' DelCS vectors cloned from G_CS.
	    ''' </summary>
	    Private L_CS As TChaoSead
        ''' <summary>
        ''' Per-stream Wilson data. kValues passes Lambda to AktivKoeficientW for the liquid
        ''' activity coefficients.
        ''' </summary>
        Private L_W As TWilson
        ''' <summary>
        ''' Coefficient of each component's attraction term: a_i = L_Oa·(R·Tc)²/Pc in kValues, and
        ''' R²·Tc^2.5/Pc in FugacitaParyCS. L_Ob gives b_i = L_Ob·R·Tc/Pc. FugacitaFazeSPR uses the
        ''' ratio L_Oa/L_Ob, so all three routines rest on the same pair.
        ''' </summary>
        Private Const L_Oa As Double = 0.4274802327
        Private Const L_Ob As Double = 0.08664035
#End Region
	'===========================================================================
	Public Sub TestInitFeed(StrmPos As Integer, T As Double, P As Double, X As Double, ByRef CError As Boolean)
	'===========================================================================
		Dim ErrNum As Integer
		' Only Tout, Pout, Xout and Hout come back from InitFeed, and this test wrapper discards
		' them. It keeps only the error flag.
		Dim pExp As Double, Tout As Double, Pout As Double, Xout As Double, Hout As Double, tRB As Double, tBV As Double
		Dim StavProudu As String = "H"

		' pExp equals P, so the "H" check Pin < pExp passes, and the later expansion branch (Pin >
		' pExp) is skipped. The feed is evaluated at its own T and P only.
		pExp = P * 1.0
		' With InputVals False, every composition InitFeed writes lands in BDT.C.OutV for this
		' stream.
		Call InitFeed(StrmPos, StavProudu, T, P, pExp, Tout, Pout, Xout, Hout, tRB, tBV, ErrNum, False, False)
		' Any nonzero code counts as an error. This includes the positive InitFeed codes and the
		' negated runtime error numbers set by its handler.
		CError = ErrNum <> 0
	End Sub
	'
	'===========================================================================
	Public Sub InitFeed(StrmPos As Integer, 	'IN:	Pozice proudu
		                StavProudu As String,       'IN:
                        Tin As Double,          	'IN:
	                    Pin As Double, 	            'IN:
		                pExp As Double, 	        'IN: Tlak
                        ByRef Tout As Double, 	    'OUT: Teplota vystupu
		                ByRef Pout As Double, 	    'OUT: Tlak vystupu
		                ByRef Xout As Double, 	    'OUT: Vystupni podil
		                ByRef Hout As Double, 	    'OUT: Vystupni entalpie
		                ByRef tRB As Double, 	    'OUT:
		                ByRef tBV As Double, 	    'OUT:
		                ByRef ErrNum As Integer,    'OUT:
                        Optional ByVal InputVals As Boolean = False,
                        Optional ByVal ToBasicSI As Boolean = False)
	'Purpose: Vypocet pro vstupni proudy
	'===========================================================================
	Dim CError As Boolean
	Dim PodilPar As Double
	Dim eNast As Double
	Dim eNastKap As Double
	Dim eNastPar As Double
	Dim eRB As Double
	Dim eBV As Double
	Dim MixNum As Integer
	Dim I As Integer
	Dim Np As Double	        'Pomocne mnozstvi
	Dim NastPar As Double
	Dim NastKap As Double
	Dim eNastPoc As Double
	Dim MezNasyc As String
	' These work arrays start empty (upper bound -1). XC gets its size from IsMoleFractOK, and the
	' others are ReDim'd once BDT.C.n is known after the mixture split.
	Dim xk(-1) As Double
	Dim xp(-1) As Double
	Dim XC(-1) As Double
	Dim k0(-1) As Double
	Dim Fpoc(-1) As Double
	Dim x0() As Double
	Dim y0() As Double
	Dim k2(,) As Double
    ' Any runtime error jumps to Error_Handler. That handler stores the negated error number and
    ' copies the saved structures back.
    On Error GoTo Error_Handler

	'0. Creating the CRTmix() and THPmix() structures, saving BDT, CRT, THP and CRTmix() structures
            L_StrmPos = StrmPos
            ' Outputs are reset to -1 (Hout to 0), so every early return leaves these values. A
            ' caller can tell an unfinished result from a real one.
            ErrNum = 0
	   Tout = -1
	   Pout = -1
	   Xout = -1
		Hout = 0
		tRB = -1
		tBV = -1

	   ' The state code is checked before any shared structure is touched, so these returns need
	   ' no restore. "B" and "D" pass straight on. "H" needs Pin ≥ pExp (else code 2), and any
	   ' other code gives 3.
	   Select Case StavProudu
		   Case "B"
	      Case "D"
	      Case "H"
		      If Pin < pExp Then
	            ErrNum = 2
			   Return
		      End If
	      Case Else
	         ErrNum = 3
		      Return
		End Select

	'1. Procedure - input control
		If Not IsMoleFractOK(L_StrmPos, InputVals, ToBasicSI, Tin, Pin, 0.0, XC, CError) Then Return

		' Mixture types 1, 3, 5 and 6 are accepted. Type 2 gives code 4, type 4 gives code 5, and
		' anything else gives code 6. None of these exits needs a restore, because the save
		' happens later.
		Select Case GetMixTypeNum(L_StrmPos, XC, MixNum)
        Case 1
	    Case 2
				  ErrNum = 4
	         Return
		Case 3
		Case 4
			  ErrNum = 5
				Return
        Case 5
        Case 6
        Case Else
            ErrNum = 6
            Return
		End Select

	'2. Main Procedure
        'Saving of the the structures: BDT, CRT, THP a CRTmix()
		Dim Pom_BDT As New M02_Declar.TypeBDT
		Dim Pom_CRT As New M02_Declar.TypeCRT
		Dim Pom_THP As New M02_Declar.TypeTHP 'Pomocne originalni THP
		Dim Pom_CRTmix(-1) As M02_Declar.TypeCRT
		Dim Pom_THPmix(-1) As M02_Declar.TypeTHP

		' CRT and THP are loaded on demand when empty. A load error exits before the save, so
		' nothing needs restoring.
		If CRT.n = 0 Then
			Call ProvideCRT(ErrNum)
			If Not ErrNum = 0 Then Exit Sub
		End If
		If THP.n = 0 Then
			Call ProvideTHP(ErrNum)
			If Not ErrNum = 0 Then Exit Sub
		End If
		' The save must follow ProvideCRT/ProvideTHP, so the saved copy includes whatever those
		' calls loaded.
		Call CopyStructures(BDT, CRT, THP, CRTmix, THPmix, Pom_BDT, Pom_CRT, Pom_THP, Pom_CRTmix, Pom_THPmix)
        Dim Pom_CRT_BS As M02_Declar.TypeCRT = New M02_Declar.TypeCRT

		' From here on CRT holds the dissolved base components. BDT.C.n is rebuilt from CRT.CName
		' below, so every later component loop runs over this list.
		Call DissolveMixtureCRT(L_StrmPos, Pom_CRT_BS, True) 'Rozlozeni CRT kvuli CRTmix() bazovych slozek smesi [kmol/kmol]
		CRT = CloneObj(Pom_CRT_BS)
        Dim Pom_THP_BS As M02_Declar.TypeTHP = New M02_Declar.TypeTHP

		Call DissolveMixtureTHP(L_StrmPos, Pom_THP_BS, True) 'Rozlozeni THP kvuli THPmix() bazovych slozek smesi [kmol/kmol]
		THP = CloneObj(Pom_THP_BS)

		' Both task loaders look up BDT.C.DtbID as it stands here, before the loop below rewrites
		' BDT.C. The clones keep per-stream changes out of G_W and G_CS.
		If G_W.n = 0 Then Call ProvideWilsonForTask(G_W)
		If G_CS.n = 0 Then Call ProvideChaoSeadForTask(G_CS)

		L_W = CloneObj(G_W)
		L_CS = CloneObj(G_CS)

		' Component arrays are 1-based, with index 0 unused, so the count is UBound(CRT.CName).
		' The loop copies names, mole fractions and MW into BDT.C. InputVals picks whether
		' fractions go to InV or OutV.
		BDT.C.n = UBound(CRT.CName)
		Call RedimPresComps(BDT.Strm.n, BDT.C.n)
		For I = 1 To BDT.C.n
			BDT.C.DtbID(I) = CRT.CName(I)
			BDT.C.DtbTp(I) = 0
			If InputVals Then
			   BDT.C.InV(L_StrmPos, I) = CRT.xMole(I)
			Else
			   BDT.C.OutV(L_StrmPos, I) = CRT.xMole(I)
			End If
			BDT.C.MW(I) = CRT.MW(I)
	   Next I

		' Both parameter sets must be present and complete. If Known is False or Missing is True,
		' the call ends with code 9 after restoring the structures, so no flash is tried with
		' default parameters.
		Call ProvideWilsonForStream(L_StrmPos, Tin, Pin, L_W)
		Call ProvideChaoSeadForStream(L_StrmPos, L_CS)
		If Not L_W.Known Or L_W.Missing Then
			ErrNum = 9
			Call CopyStructures(Pom_BDT, Pom_CRT, Pom_THP, Pom_CRTmix, Pom_THPmix, BDT, CRT, THP, CRTmix, THPmix) 'Preneseni BDT, CRT, THP a CRTmix() Zpet
			Exit Sub
		End If

		If Not L_CS.Known Or L_CS.Missing Then
			ErrNum = 9
			Call CopyStructures(Pom_BDT, Pom_CRT, Pom_THP, Pom_CRTmix, Pom_THPmix, BDT, CRT, THP, CRTmix, THPmix) 'Preneseni BDT, CRT, THP a CRTmix() Zpet
			Exit Sub
		End If

		' Sizes are n+1 for 1-based use. In k2, column 1 holds the liquid fugacity coefficients,
		' column 2 the activity coefficients and column 3 the vapor fugacity coefficients. kValues
		' combines them into k0.
		ReDim x0(BDT.C.n)
		ReDim k0(BDT.C.n)
		ReDim xk(BDT.C.n)
		ReDim xp(BDT.C.n)
		ReDim y0(BDT.C.n)
		ReDim k2(BDT.C.n, 3)

		' Np = 1 sets a basis of one mole of feed. All phase amounts below (NastPar, NastKap) are
		' fractions of it.
		Np = 1.0
		BDT.BalBas = 1
		BDT.U.Conc = ConcUnits(2)

		' The liquid (xk) and vapor (xp) compositions start equal to the feed. They are the first
		' guesses for the saturation iterations.
		For I = 1 To BDT.C.n
	       xk(I) = XC(I)
	       xp(I) = XC(I)
	    Next I

		NastPar = Np
		NastKap = Np
		' Fpoc gets n component slots plus the enthalpy slot n+1. This makes the enthalpy check in
		' every helper true.
		L_PocSlozEnt = BDT.C.n + 1
		ReDim Fpoc(L_PocSlozEnt)

		' Saturated liquid feed: all Np is liquid and PodilPar is 0, so Xout ends as 1. FeedSat
		' overwrites Tout through its ByRef T with the bubble temperature at Pin, starting from
		' Tin. That temperature also becomes tBV.
		Select Case StavProudu
		Case "B"
		   Tout = Tin
		   Pout = Pin
		   MezNasyc = "B"
		   PodilPar = 0.0
		   NastPar = 0.0
		   NastKap = Np
		   Call FeedSat(MezNasyc, Tout, Pout, XC, xk, xp, x0, y0, k0, k2, Np, NastPar, NastKap, eNast, eNastKap, eNastPar, InputVals, ToBasicSI)  ' volani saturated feed
		   Call SaturatedFeed(eNast, Fpoc)
		   tBV = Tout
		' Saturated vapor feed, mirroring "B": all Np is vapor and PodilPar is 1, so Xout ends as
		' 0. The dew temperature FeedSat finds is returned as Tout and tRB.
		Case "D"
		   Tout = Tin
		   Pout = Pin
		   MezNasyc = "D"
		   PodilPar = 1.0
		   NastPar = Np
		   NastKap = 0.0
		   Call FeedSat(MezNasyc, Tout, Pout, XC, xk, xp, x0, y0, k0, k2, Np, NastPar, NastKap, eNast, eNastKap, eNastPar, InputVals, ToBasicSI)  ' volani saturated feed
		   Call SaturatedFeed(eNast, Fpoc)
		   tRB = Tout
		Case "H"
		   Tout = Tin
		   Pout = Pin
		   ' FeedCom returns the dew temperature tRB, the bubble temperature tBV, and the
		   ' saturated enthalpies eRB and eBV at Pin. If the dew result is below the bubble
		   ' result, the search is repeated from 300 above. If it still fails, the call ends with
		   ' code 7.
		   Call FeedCom(Tout, Pout, XC, xk, xp, x0, y0, k0, k2, eRB, eBV, Np, tRB, tBV, InputVals, ToBasicSI)
		   If tRB < tBV Then Call FeedCom(Tout + 300, Pout, XC, xk, xp, x0, y0, k0, k2, eRB, eBV, Np, tRB, tBV, InputVals, ToBasicSI)
		   If tRB < tBV Then
	            ErrNum = 7
				BDT = CloneObj(Pom_BDT)
				CRT = CloneObj(Pom_CRT)
				THP = CloneObj(Pom_THP)
				Return
		   End If
		   ' StateCalcul takes T by value, so Tout is unchanged. It places the feed at (Tin, Pin)
		   ' against tRB and tBV and computes its enthalpy eNast and phase split.
		   Call StateCalcul(Tout, Pout, XC, xk, xp, x0, y0, k0, k2, eRB, eBV, Np, NastPar, NastKap, eNast, eNastKap, eNastPar, PodilPar, tRB, tBV, InputVals, ToBasicSI)
		   ' Expansion case: bubble and dew data are recomputed at pExp from fresh
		   ' feed-composition guesses, starting at the old tRB. eNast from the inlet state is
		   ' kept, so FlashCalc later looks for the temperature at pExp with the same enthalpy.
		   If pExp > 0 Then
	         If Pin > pExp Then
	            Tout = tRB
	            Pout = pExp
		        Call VectCopy(XC, xk, 1, BDT.C.n)
		        Call VectCopy(XC, xp, 1, BDT.C.n)
		        Call FeedCom(Tout, Pout, XC, xk, xp, x0, y0, k0, k2, eRB, eBV, Np, tRB, tBV, InputVals, ToBasicSI)
	            Tout = Tin

			    If tRB < tBV Then
	               Call FeedCom(Tout + 300, Pout, XC, xk, xp, x0, y0, k0, k2, eRB, eBV, Np, tRB, tBV, InputVals, ToBasicSI)
	               Tout = Tin
			    End If
	         End If
	      End If

	 		' This repeats the order test for the data now in use, which is the pExp data after an
	 		' expansion. A reversed pair leaves no two-phase span for FlashCalc.
	 		If tRB < tBV Then
	        	ErrNum = 7
				Call CopyStructures(Pom_BDT, Pom_CRT, Pom_THP, Pom_CRTmix, Pom_THPmix, BDT, CRT, THP, CRTmix, THPmix)
	        	Exit Sub
		   End If

		   ' eNastPoc is the target enthalpy. FlashCalc overwrites eNast while it iterates, so the
		   ' target is copied first.
		   eNastPoc = eNast
		   ' Tin and Pin go into FlashCalc's tNast and pNast parameters; Tout and Pout come back
		   ' as the result temperature and pressure.
		   Call FlashCalc(Tin, Pin, Tout, Pout, XC, xk, xp, x0, y0, k0, k2, eNastPoc, eRB, eBV, Np, NastPar, NastKap, eNast, eNastKap, eNastPar, PodilPar, tRB, tBV, InputVals, ToBasicSI)

			' The region is chosen from the target enthalpy against the saturated values. For
			' example, with eRB = 100, eBV = 40 and eNastPoc = 70, the feed is two-phase; 100 or
			' more would be vapor, and 40 or less liquid.
			If eNastPoc >= eRB Then
	            Call VaporFeed(NastPar, eNast, eNastKap, eNastPar, XC, xp, Fpoc)	'T
		    Else
				If eNastPoc > eBV Then
					Call TwoPhaseFeed(NastKap, NastPar, eNastKap, eNastPar, xp, Fpoc)	'M
				Else
			        Call LiquidFeed(NastKap, eNast, eNastKap, eNastPar, XC, xk, Fpoc)	'L
				End If
	        End If

		Case Else
		      ErrNum = 8
				Call CopyStructures(Pom_BDT, Pom_CRT, Pom_THP, Pom_CRTmix, Pom_THPmix, BDT, CRT, THP, CRTmix, THPmix)
			   Exit Sub

		   End Select
	'3. Procedure - finish
			Xout = 1 - PodilPar
			If L_PocSlozEnt - BDT.C.n <> 0 Then
			   Hout = Fpoc(L_PocSlozEnt)
			End If

' Execution reaches this label both by falling through after a normal finish and through On Error.
' With no error Err.Number is 0, so ErrNum stays 0, and in both cases the saved structures are
' copied back into the shared ones.
Error_Handler:
         ErrNum = -Err.Number
		   Call CopyStructures(Pom_BDT, Pom_CRT, Pom_THP, Pom_CRTmix, Pom_THPmix, BDT, CRT, THP, CRTmix, THPmix)
        End Sub
	'===========================================================================
	Public Sub SaturatedFeed(eNast As Double, ByRef F1() As Double)
	'Purpose: Napousteny vstup
	'===========================================================================

		If L_PocSlozEnt - BDT.C.n <> 0 Then
			' Only the enthalpy slot is written. The component flows in F1 keep whatever they
			' already held.
			F1(L_PocSlozEnt) = eNast
		End If

	End Sub

	'===========================================================================
	Public Sub LiquidFeed(NastKap As Double, eNast As Double, ByRef eNastKap As Double, ByRef eNastPar As Double, XC() As Double, ByRef xk() As Double, ByRef F1() As Double)
	'Purpose: Nenapousteny vstup
	'===========================================================================
		Dim I As Integer

		' Everything is liquid here, so the whole enthalpy goes to the liquid part. The liquid
		' composition is reset to the feed, and the component flows are NastKap·x_i.
		eNastPar = 0.0
		eNastKap = eNast
		Call VectCopy(XC, xk, 1, BDT.C.n)

		For I = 1 To BDT.C.n
	         F1(I) = NastKap * xk(I)
	    Next I

		If L_PocSlozEnt - BDT.C.n <> 0 Then
				F1(L_PocSlozEnt) = eNastKap
		End If

	End Sub

	'===========================================================================
	Public Sub VaporFeed(NastPar As Double, eNast As Double, ByRef eNastKap As Double, ByRef eNastPar As Double, XC() As Double, ByRef xp() As Double, ByRef F1() As Double)
	'Purpose: Vstup pres rosni bod
	'===========================================================================
		Dim I As Integer

		' Everything is vapor here, so the whole enthalpy goes to the vapor part. The vapor
		' composition is reset to the feed, and the component flows are NastPar·y_i.
		eNastKap = 0.0
		eNastPar = eNast
		Call VectCopy(XC, xp, 1, BDT.C.n)

		For I = 1 To BDT.C.n
	        F1(I) = NastPar * xp(I)
	    Next I

		If L_PocSlozEnt - BDT.C.n <> 0 Then
	        F1(L_PocSlozEnt) = eNastPar
	    End If

	End Sub
	'===========================================================================
	Public Sub TwoPhaseFeed(NastKap As Double, NastPar As Double, eNastKap As Double, eNastPar As Double, xk() As Double, ByRef F1() As Double)
	'Purpose: Nenapousteny vstup
	'===========================================================================
		Dim I As Integer

		' Flows scale the passed composition by the total of both phases.
		For I = 1 To BDT.C.n
	        F1(I) = (NastKap + NastPar) * xk(I)
	    Next I

		 If L_PocSlozEnt - BDT.C.n <> 0 Then
	          ' The enthalpy slot holds the sum of the liquid and vapor enthalpies from
	          ' FlashCalc's last step.
	          F1(L_PocSlozEnt) = eNastKap + eNastPar
	     End If
	End Sub
    '===========================================================================
	Public Sub CompCalcul(ByRef RovnSyst As String, T As Double, P As Double, ByRef PodilPar As Double, XC() As Double, ByRef x0() As Double, ByRef y0() As Double, ByRef k0() As Double, ByRef k2(,) As Double)
	'===========================================================================
	Dim I As Integer, ZKoefKoi As Integer, NRestart As Integer, km As Integer, kme As Integer
	' PodilPar0 keeps the previous trial value. The halving steps below average with it.
	Dim PodilPar0 As Double = PodilPar

	   ' All k2 factors start at 1. Where AktivKoeficientW skips a component, its activity factor
	   ' keeps this 1.
	   Call MatCon(k2, 1, BDT.C.n, 1, 3)
	   ' Beta0 and Beta1 hold the previous Σx and Σy. The inner loop uses them to judge
	   ' convergence of the K values.
	   Dim Beta0 As Double = 1.0
	   Dim Beta1 As Double = 1.0

	'  Begin of the iterational loop
	   NRestart = 0
	   km = 0
	   Dim Sumar As Double, Sum As Double, RovnBusZav As Double, k1 As Double, DSum As Double, ZnaPD As Double, BetaKoef As Double

		' The outer loop solves Σx = 1 for PodilPar, for at most 30 passes. The inner loop
		' refreshes the K values and compositions at the current PodilPar, for at most 11 passes.
		Do
		   km = km + 1
		   kme = 0
		   Do While 1 = 1
		      kme = kme + 1
		      Call kValues(T, P, k2, x0, y0, k0)

			  Sumar = 0.0
		      Sum = 0.0
	          RovnBusZav = 0.0

			  ' x_i = z_i/(1 + PodilPar·(K_i − 1)) and y_i = x_i·K_i. RovnBusZav accumulates x_i(1
			  ' − K_i)/k1, which is the derivative of Σx with respect to PodilPar and serves as
			  ' the Newton slope.
			  For I = 1 To BDT.C.n
	             k1 = 1 - PodilPar * (1 - k0(I))
			     x0(I) = XC(I) / k1
			     y0(I) = x0(I) * k0(I)
	             RovnBusZav = RovnBusZav + x0(I) * (1 - k0(I)) / k1
				 Sumar = Sumar + x0(I)
	             Sum = Sum + y0(I)
	          Next I

			  ' DSum is the residual Σx − 1. It is taken before normalising, because the
			  ' normalised x always sums to 1.
			  DSum = Sumar - 1.0

	          ' Compositions are normalised so that the next kValues call sees a proper liquid and
	          ' vapor.
	          For I = 1 To BDT.C.n
	             x0(I) = x0(I) / Sumar
			     y0(I) = x0(I) * k0(I)
	   		  Next I

			  ' ZnaPD is the larger relative change of Σx and Σy since the last pass. The inner
			  ' loop stops when both change by less than 2e-7 or after 11 passes.
			  ZnaPD = GetMaxDbl(New Double() {Math.Abs(1 - Beta0 / Sumar), Math.Abs(1 - Beta1 / Sum)})

			  If kme > 10 Or ZnaPD < 0.0000002 Then Exit Do
			  Beta0 = Sumar
			  Beta1 = Sum
	       Loop

	       ' This is the converged exit. PodilPar keeps the value that satisfies the balance, and
	       ' RovnSyst is left unchanged.
	       If Math.Abs(DSum) <= 0.0000002 Then Exit Sub

		   ' On a first pass, the sign of the slope is recorded and BetaKoef is set to 2. A slope
		   ' that is not positive resets km to 0, which forces another first pass. This counts as
		   ' a restart, and after 10 restarts the loop ends.
		   If km = 1 Then
	          NRestart = NRestart + 1
			  If NRestart > 10 Then Exit Do
			  BetaKoef = 2
			  ZKoefKoi = Math.Sign(RovnBusZav)

			  If Not (ZKoefKoi > 0) Then km = 0
		   End If

	   	   ' While the slope keeps its first sign, this is a Newton step, PodilPar −
	   	   ' DSum/RovnBusZav. A sign change averages with the previous value instead. With km = 0
	   	   ' the value moves halfway to 1, for example from 0.4 to 0.7.
	   	   If ZKoefKoi = Math.Sign(RovnBusZav) And km <> 0 Then
	          PodilPar0 = PodilPar
	          PodilPar = PodilPar0 - DSum / RovnBusZav
	          BetaKoef = PodilPar
	       ElseIf km <> 0 Then
	          PodilPar = (PodilPar0 + PodilPar) / 2
	       Else
	          PodilPar = (1 + PodilPar) / 2
	       End If

	       ' A value outside [0, 1] is pulled back halfway toward the previous one.
	       If PodilPar < 0 Or PodilPar > 1 Then PodilPar = (PodilPar0 + PodilPar) / 2
	 	Loop While km < 30

	   	' Reached only when the balance was not met. BetaKoef above 1 marks the result as vapor,
	   	' and below 0 as liquid; after restarts it is still 2, so "V". PodilPar may then lie
	   	' outside [0, 1], and the callers clamp it.
	   	If BetaKoef > 1 Then
	     	RovnSyst = "V" 'Vystupni tok je par
	   	ElseIf BetaKoef < 0 Then
	     	RovnSyst = "L" 'Vystupni tok je kapalina
	   	End If
	    PodilPar = BetaKoef
	End Sub
	'===========================================================================
	Public Sub FeedCom(T As Double, P As Double, ByRef XC() As Double, ByRef xk() As Double, ByRef xp() As Double, ByRef x0() As Double, ByRef y0() As Double, ByRef k0() As Double, ByRef k2(,) As Double, ByRef eRB As Double, ByRef eBV As Double, NastCelk As Double, ByRef tRB As Double, ByRef tBV As Double, InputVals As Boolean, ToBasicSI As Boolean)
	'===========================================================================
	   Call VectCopy(xk, x0, 1, BDT.C.n)
	   ' Dew point setup: the vapor is fixed at the feed composition, and the liquid guess comes
	   ' from xk.
	   Call VectCopy(XC, y0, 1, BDT.C.n)

	   Dim I As Integer
	   Dim MezNast As Double, MezStav As Double, eCelk As Double, eKap As Double, ePar As Double
	   Dim MezNasyc As String = "D"
	   Dim RovnSyst As String
	   Dim Sumar As Double

	   ' tSatCalcul takes T both as start value and as ByRef result. After the call, T holds the
	   ' dew temperature, and that value is also the start for the bubble search below.
	   Call tSatCalcul(MezNasyc, T, P, k2, x0, y0, k0, Sumar, T)
	   tRB = T
	   ' The liquid in equilibrium at the dew point is kept in xk.
	   Call VectCopy(x0, xk, 1, BDT.C.n)
	   ' At the dew point the whole basis is vapor: hCalcul receives 0 liquid and NastCelk vapor.
	   ' Because the vapor amount equals the total, hCalcul uses the feed composition. eRB is
	   ' therefore the saturated-vapor enthalpy.
	   MezStav = 0.0
	   MezNast = NastCelk
	   Dim Kum As Double

	   If L_PocSlozEnt - BDT.C.n <> 0 Then
	      RovnSyst = "M"
	      Call hCalcul(RovnSyst, tRB, P, XC, xk, xp, y0, NastCelk, MezStav, MezNast, Kum, eCelk, eKap, ePar, InputVals, ToBasicSI)
	      eRB = eCelk
	   End If

	   ' y0 becomes K·x of the dew liquid, normalised. It is only a start guess for the vapor in
	   ' the bubble search, while x0 is fixed at the feed.
	   Sumar = 0.0
	   For I = 1 To BDT.C.n
		   y0(I) = xk(I) * k0(I)
		   Sumar = Sumar + y0(I)
	   Next I

	   Call VectMultScal(y0, 1 / Sumar, y0, 1, BDT.C.n)
	   Call VectCopy(XC, x0, 1, BDT.C.n)

	   MezNasyc = "B"
	   ' Bubble point search, starting from the dew temperature left in T.
	   Call tSatCalcul(MezNasyc, T, P, k2, x0, y0, k0, Sumar, T)
	   tBV = T
	   ' The incipient vapor at the bubble point is kept in xp. All NastCelk is passed as liquid,
	   ' so eBV is the saturated-liquid enthalpy of the feed.
	   Call VectCopy(y0, xp, 1, BDT.C.n)
	   MezStav = NastCelk
	   MezNast = 0.0

	   If L_PocSlozEnt - BDT.C.n <> 0 Then
	      RovnSyst = "M"
	      Call hCalcul(RovnSyst, tBV, P, XC, xk, xp, y0, NastCelk, MezStav, MezNast, Kum, eCelk, eKap, ePar, InputVals, ToBasicSI)
	      eBV = eCelk
	   End If
	End Sub
	'===========================================================================
	Public Sub FeedSat(MezNasyc As String, ByRef T As Double, P As Double, ByRef XC() As Double, ByRef xk() As Double, ByRef xp() As Double, ByRef x0() As Double, ByRef y0() As Double, ByRef k0() As Double, ByRef k2(,) As Double, NastCelk As Double, NastPar As Double, NastKap As Double, ByRef eNast As Double, ByRef eNastKap As Double, ByRef eNastPar As Double, InputVals As Boolean, ToBasicSI As Boolean)
	'===========================================================================
		Call VectCopy(xk, x0, 1, BDT.C.n)
		Call VectCopy(xp, y0, 1, BDT.C.n)
		Dim Sumar As Double
		Call tSatCalcul(MezNasyc, T, P, k2, x0, y0, k0, Sumar, T)
		Call VectCopy(x0, xk, 1, BDT.C.n)
		Call VectCopy(y0, xp, 1, BDT.C.n)
		Dim Kum As Double
		Dim RovnSyst As String = "M"
		eNast = 0

		If L_PocSlozEnt - BDT.C.n <> 0 Then
	        ' The caller's NastKap and NastPar choose the phase. For "B" all is liquid and for "D"
	        ' all is vapor. eNast stays 0 when there is no enthalpy slot.
	        Call hCalcul(RovnSyst, T, P, XC, xk, xp, y0, NastCelk, NastKap, NastPar, Kum, eNast, eNastKap, eNastPar, InputVals, ToBasicSI)
		End If

	End Sub
	'===========================================================================
	Public Sub tSatCalcul(MezNasyc As String, T0 As Double, P As Double, ByRef k2(,) As Double, ByRef x0() As Double, ByRef y0() As Double, ByRef k0() As Double, ByRef Sum As Double, ByRef T As Double)
	'===========================================================================
		Dim kt As Integer, kt_max As Integer, ErrNum As Integer
		' Solves Σ(K-derived composition) = 1 for T by Newton steps, using a finite-difference
		' slope.
		Dim T_pre As Double, T_nast As Double, Sum1 As Double, Sum2 As Double, Sum0 As Double, TStep As Double, FunkEps As Double
		Dim PrChyba As String
		Dim x_pre(BDT.C.n) As Double
		Dim y_pre(BDT.C.n) As Double
		Dim k0_pre(BDT.C.n) As Double
		Dim x0_nahr(BDT.C.n) As Double
		Dim y0_nahr(BDT.C.n) As Double
		Dim k0_nast(BDT.C.n) As Double

	    ' The K factors start at 1 before the first kCalcul call.
	    Call MatCon(k2, 1, BDT.C.n, 1, 3)

	    PrChyba = ""
	    kt = 0
	    ' At most 51 passes (kt 0 to 50). A pass counts as converged when |1 − Σ| is below 1e-6.
	    kt_max = 50
	    FunkEps = 0.000001
		ReDim k0(BDT.C.n)
	    T = T0
	    Sum0 = 1000

		' For one component, a boiling temperature from GetOneCompBoilPoint replaces the
		' iteration. If it is positive and raised no error, the first pass exits with K, x and y
		' all 1, and T_pre (that temperature) is returned.
		If BDT.C.n = 1 Then T_pre = GetOneCompBoilPoint(L_StrmPos, P, ErrNum)

		For kt = 0 To kt_max
		   If BDT.C.n = 1 Then
              If IsGTZero(T_pre) Then
	             If ErrNum = 0 Then
		  	   		k0_pre(1) = 1.0
			        y_pre(1) = 1.0
			        x_pre(1) = 1.0
			        Exit For
		         End If
		      End If
		   End If

		   T_pre = T
		   ' Each pass starts the composition iteration from the caller's x0 and y0 again. Only
		   ' the temperature carries over between passes.
		   Call VectCopy(x0, x_pre, 1, BDT.C.n)
		   Call VectCopy(y0, y_pre, 1, BDT.C.n)
		   ReDim k0_pre(BDT.C.n)
		   ' Sum1 is the unnormalised sum from kCalcul: Σy for "B", Σx otherwise. The temperature
		   ' is right when it equals 1.
		   Call kCalcul(MezNasyc, T_pre, P, k2, x_pre, y_pre, k0_pre, Sum1)

		   If Math.Abs(1 - Sum1) < FunkEps Then Exit For

		   ' The slope comes from a second evaluation 0.1% higher in T, run on copies so the main
		   ' vectors stay unchanged. For example, T = 350, Sum1 = 1.2 and Sum2 = 1.21 at 350.35
		   ' give a slope of 0.0571 and a step of −3.5, so T becomes 346.5.
		   T_nast = T_pre * 1.001
		   ReDim k0_nast(BDT.C.n)
		   Call VectCopy(x0, x0_nahr, 1, BDT.C.n)
		   Call VectCopy(y0, y0_nahr, 1, BDT.C.n)
		   Call kCalcul(MezNasyc, T_nast, P, k2, x0_nahr, y0_nahr, k0_nast, Sum2)
		   TStep = -(Sum1 - 1) / ((Sum2 - Sum1) / (T_nast - T_pre)) 'derivace = (Sum2-sum1)/step, step=(T_nast-T_pre)
		   ' The step is capped at ±10 so that a flat slope cannot throw T far off.
		   If Math.Abs(TStep) > 10 Then TStep = Math.Sign(TStep) * 10
		   T = T_pre + TStep
		   Sum0 = 1 - Sum1
		Next kt

		If kt > kt_max Then PrChyba = " Full number of T-iterations reached (" & Trim(Str(kt_max)) & ") "
		' The last evaluated T_pre is returned, not T_pre + TStep, so T matches the returned k0
		' and compositions. Only the side that was solved (y for "B", x otherwise) is copied back.
		T = T_pre
		Call VectCopy(k0_pre, k0, 1, BDT.C.n)
		If MezNasyc = "B" Then
		   Call VectCopy(y_pre, y0, 1, BDT.C.n)
		Else
		   Call VectCopy(x_pre, x0, 1, BDT.C.n)
		End If
		Sum = Sum1
	End Sub
   '===========================================================================
	Public Sub FlashCalc(tNast As Double, pNast As Double, ByRef T As Double, ByRef P As Double, ByRef XC() As Double, ByRef xk() As Double, ByRef xp() As Double, ByRef x0() As Double, ByRef y0() As Double, ByRef k0() As Double, ByRef k2(,) As Double, ByRef eNastPoc As Double, ByRef eRB As Double, ByRef eBV As Double, ByRef NastCelk As Double, ByRef NastPar As Double, ByRef NastKap As Double, ByRef eNast As Double, ByRef eNastKap As Double,
				ByRef eNastPar As Double, ByRef PodilPar As Double, ByRef tRB As Double, ByRef tBV As Double, InputVals As Boolean, ToBasicSI As Boolean)
   '===========================================================================
		Dim RovnSyst As String
		Dim eNastPocTmp As Double = eNastPoc
		Dim DeltaE As Double = 0.0
		Dim Dummy As Double, eNaeNastKap As Double, TRef As Double, eRef As Double, Pom_D As Double, DeltaT As Double

	   ' The region is chosen by the target enthalpy against the saturated vapor (eRB) and liquid
	   ' (eBV) enthalpies. Each branch sets a start temperature, a reference enthalpy and a first
	   ' step Pom_D.
	   Select Case eNastPocTmp
	   ' Vapor branch: start at the dew temperature. DeltaE is the gap between eRB and hCalcul's
	   ' vapor enthalpy there. It is added in the final loop so the curve joins eRB at tRB. The
	   ' step is +0.1, upward into superheat.
	   Case Is >= eRB
	          RovnSyst = "V"
	          NastKap = 0.0
	          NastPar = NastCelk
	          PodilPar = 1.0
	          Call VectCopy(XC, y0, 1, BDT.C.n)
	          T = tRB
	          Call hCalcul(RovnSyst, T, P, XC, xk, xp, y0, NastCelk, NastKap, NastPar, Dummy, eNast, eNastKap, eNastPar, InputVals, ToBasicSI)
		      eNaeNastKap = 1 - eNast / eNastPocTmp
	          TRef = tRB
	          eRef = eRB
	          DeltaE = eRB - eNast
	          Pom_D = 0.1
	   ' Two-phase branch: start at the dew temperature and step 0.1 down toward the bubble
	   ' temperature. Each step solves the phase split with CompCalcul.
	   Case Is > eBV
		      RovnSyst = "M"
	          TRef = tRB
	          eRef = eRB
	          PodilPar = 1.0
	          Pom_D = -0.1
	          T = tRB
	          ' Equal bubble and dew temperatures leave no interior temperature; the split then
	          ' follows from the saturated enthalpies at that temperature.
	          If tBV >= tRB Then
	             PodilPar = (eNastPocTmp - eBV) / (eRB - eBV)
	             NastKap = (1 - PodilPar) * NastCelk
	             NastPar = NastCelk - NastKap
	             Call hCalcul(RovnSyst, T, P, XC, xk, xp, y0, NastCelk, NastKap, NastPar, Dummy, eNast, eNastKap, eNastPar, InputVals, ToBasicSI)
	             Exit Sub
	          End If
	          Do
			     ' The trial temperature must lie strictly between tBV and tRB. The step is halved
			     ' until T + Pom_D falls inside.
			     Do
	                tNast = T + Pom_D
	                If tBV < tNast And tNast < tRB Then Exit Do
	                Pom_D = Pom_D / 2
				    If Math.Abs(Pom_D) < 0.0001 Then MsgBox("Stop")
			        tNast = tNast - Pom_D
	         	 Loop

				 Call VectCopy(xk, x0, 1, BDT.C.n)
	             Call VectCopy(xp, y0, 1, BDT.C.n)
				 T = tNast

		         ' PodilPar goes in as a start value. The clamped result decides NastKap = (1 −
		         ' PodilPar)·NastCelk and the vapor remainder before the enthalpy call.
		         Call CompCalcul(RovnSyst, T, P, PodilPar, XC, x0, y0, k0, k2)

				 Call VectCopy(x0, xk, 1, BDT.C.n)
	             Call VectCopy(y0, xp, 1, BDT.C.n)
				 If PodilPar > 1 Then PodilPar = 1
				 If PodilPar < 0 Then PodilPar = 0
		         NastKap = (1 - PodilPar) * NastCelk
				 NastPar = NastCelk - NastKap

				 Call hCalcul(RovnSyst, T, P, XC, xk, xp, y0, NastCelk, NastKap, NastPar, Dummy, eNast, eNastKap, eNastPar, InputVals, ToBasicSI)
		         eNaeNastKap = 1 - eNast / eNastPocTmp

				 ' The loop stops when the relative enthalpy error is below 2e-5, when the
				 ' enthalpy barely moved since the last step, or when the step has shrunk below
				 ' 0.001.
				 If Math.Abs(eNaeNastKap) < 0.00002 Then Exit Do
				 If Math.Abs(eRef - eNast) < 0.000001 Then Exit Do
		         If Math.Abs(Pom_D) < 0.001 Then Exit Do
	             ' Secant-style update: the step scales by (eNast − target)/(eRef − eNast). For
	             ' example, with a step of −0.1, eRef = 100, eNast = 98 and target 90, the new
	             ' step is −0.4. It is capped at ±20 and kept within the two-phase span.
	             Pom_D = (eNast - eNastPocTmp) / (eRef - eNast) * Pom_D
				 If Math.Abs(Pom_D) > 20 Then Pom_D = Math.Sign(Pom_D) * 20
		         If Pom_D < 0 Then
		            DeltaT = tBV - tNast
			        If Pom_D < DeltaT Then Pom_D = DeltaT
		         Else
		            DeltaT = tRB - tNast
			        If Pom_D > DeltaT Then Pom_D = DeltaT
		         End If
				 eRef = eNast
				 ' PodilPar is floored at 0.001 before it serves as the start for the next
				 ' CompCalcul call.
				 If PodilPar < 0.001 Then PodilPar = 0.001
			  Loop
			  Exit Sub
	   ' Liquid branch, mirroring the vapor one: start at the bubble temperature with the feed as
	   ' liquid and step 0.1 down into subcooling. DeltaE ties the curve to eBV.
	   Case Else
		      RovnSyst = "L"
	          NastPar = 0.0
	          NastKap = NastCelk
	          PodilPar = 0.0
	          Call VectCopy(XC, x0, 1, BDT.C.n)
	          T = tBV
	          Call hCalcul(RovnSyst, T, P, XC, xk, xp, y0, NastCelk, NastKap, NastPar, Dummy, eNast, eNastKap, eNastPar, InputVals, ToBasicSI)
	          eNaeNastKap = 1 - eNast / eNastPocTmp
	          TRef = tBV
	          eRef = eBV
	          DeltaE = eBV - eNast
	          Pom_D = -0.1
	   End Select

	   ' Single-phase search: each step adds DeltaE to hCalcul's enthalpy and stops within a
	   ' relative 1e-4 of the target. It uses the same secant step and ±20 cap as the two-phase
	   ' loop.
	   Do
	      T = T + Pom_D
	      Call hCalcul(RovnSyst, T, P, XC, xk, xp, y0, NastCelk, NastKap, NastPar, Dummy, eNast, eNastKap, eNastPar, InputVals, ToBasicSI)

		  eNast = eNast + DeltaE
	      eNaeNastKap = 1 - eNast / eNastPocTmp

		  If Math.Abs(eNaeNastKap) < 0.0001 Then Exit Sub
		  Pom_D = (eNast - eNastPocTmp) / (eRef - eNast) * Pom_D

		  If Math.Abs(Pom_D) > 20 Then Pom_D = Math.Sign(Pom_D) * 20
		  eRef = eNast
	   Loop
	End Sub

'===========================================================================
	Public Sub hCalcul(RovnSyst As String, T As Double, P As Double, ByRef XC() As Double, ByRef xk() As Double, ByRef xp() As Double, ByRef y0() As Double, fCelk As Double, fKap As Double, fPar As Double, ByRef MerEntalpie As Double, ByRef eCelk As Double, ByRef eKap As Double, ByRef ePar As Double, InputVals As Boolean, ToBasicSI As Boolean)
'===========================================================================
           eCelk = 0.0
           eKap = 0.0
           ePar = 0.0
           Dim FazeRes As String

		' A phase that holds only part of the total uses its own composition (xk or xp); a phase
		' holding the total uses the feed. y0 serves as scratch here, so callers find it
		' overwritten with the last phase composition used.
		If IsNonZero(fKap) Then
		    If fKap < fCelk Then
			    Call VectCopy(xk, y0, 1, BDT.C.n)
		    Else
			    Call VectCopy(XC, y0, 1, BDT.C.n)
		    End If
		    FazeRes = "L"
		    ' MerEntalpie returns the molar enthalpy of the last phase evaluated, which is the
		    ' vapor when both are present. The phase enthalpies are amount × molar enthalpy.
		    MerEntalpie = HighPressEnth(RovnSyst, FazeRes, T, P, y0, InputVals, ToBasicSI)
		    eKap = fKap * MerEntalpie
			eCelk = eCelk + eKap
	    End If

		If IsNonZero(fPar) Then
		    If fPar < fCelk Then
			    Call VectCopy(xp, y0, 1, BDT.C.n)
		    Else
			    Call VectCopy(XC, y0, 1, BDT.C.n)
		    End If
			FazeRes = "V"
		    MerEntalpie = HighPressEnth(RovnSyst, FazeRes, T, P, y0, InputVals, ToBasicSI)
		    ePar = fPar * MerEntalpie
			eCelk = eCelk + ePar
	    End If
       End Sub
	'===========================================================================
       Public Function HighPressEnth(ByVal RovnSyst As String, ByVal RovnFaze As String, ByVal T As Double,
                                     ByVal P As Double, ByVal y0() As Double, ByVal InputVals As Boolean, ByVal ToBasicSI As Boolean) As Double
	'===========================================================================
        Dim IgnoreResult As Boolean
        Dim I As Integer
		Dim DPH0 As Double, DPH1 As Double, DPH2 As Double
		Dim KumTeplota As Double = 0
		Dim KumTlak As Double = 0
		Dim Total As Double = 0
        Dim Y0sumar As Double = 0
        Dim Pomoc As Double, ZnaTeplotu As Double, ZnaDolni As Double, Znap As Double, EntalMerMol As Double
        Dim CP As Double
        Dim EnthPom As Double

        ' The loop builds mole-weighted mixture TC, PC and ZC. It also writes the phase
        ' composition into this stream's BDT entry, which GetEnthIGas and GetStrmMW then read by
        ' stream position. This loop must therefore come first.
        For I = 1 To BDT.C.n
		    Pomoc = y0(I)
            Y0sumar = Y0sumar + Pomoc
		    If InputVals Then
			    BDT.C.InV(L_StrmPos, I) = y0(I)
		    Else
			    BDT.C.OutV(L_StrmPos, I) = y0(I)
		    End If
			KumTeplota = KumTeplota + Pomoc * CRT.TC(I)
		    KumTlak = KumTlak + Pomoc * CRT.PC(I)
		    Total = Total + Pomoc * CRT.ZC(I)
	    Next I

		' DPH0 is the ideal-gas part. DPH1 and DPH2 below add the departure correction at two
		' bracketing ZC grid values.
		DPH0 = GetEnthIGas(L_StrmPos, T, P, EnthPom, CP, IgnoreResult, InputVals, ToBasicSI)

		EntalMerMol = GetStrmMW(L_StrmPos, T, P, IgnoreResult, InputVals, ToBasicSI)

	    ' A nonpositive molecular weight is replaced by 1 so the divisions below stay finite.
	    If IsLEZero(EntalMerMol) Then EntalMerMol = 1.0
	    ' If the composition sum is off by more than 0.1, the pseudo-critical values are rescaled
	    ' by the sum before use.
	    If Math.Abs(Y0sumar - 1) > 0.1 Then
	        KumTeplota = KumTeplota / Y0sumar
	        KumTlak = KumTlak / Y0sumar
	        Total = Total / Y0sumar
	        Call ErrBeep()
	    End If

	    ' ZC·100 is bracketed on the grid 23, 25, 27, 29. For example, 26.2 gives 25 and 27 with
	    ' weight 0.6. Values below 23 use the 23 set only, and values above 29 use the 29 set
	    ' only, because the weight becomes 0 or 1.
	    ZnaTeplotu = Total * 100
	    Znap = 23
        Do
            If ZnaTeplotu < Znap Then Exit Do
	        Znap = Znap + 2
		Loop
	    Select Case Znap
		Case Is < 25
		    ZnaDolni = Znap
		    Znap = Znap + 2
		    ZnaTeplotu = ZnaDolni
		Case Is > 29
		    Znap = 29
		    ZnaDolni = Znap - 2
		    ZnaTeplotu = Znap
		Case Else
		    ZnaDolni = Znap - 2
	    End Select

	    ' The two corrections are divided by the value from GetStrmMW. Together with DPH0 they
	    ' give a result on the same basis.
	    DPH1 = EnthCorrection(RovnSyst, RovnFaze, ZnaDolni, T, KumTeplota, P, KumTlak)
	    DPH2 = EnthCorrection(RovnSyst, RovnFaze, Znap, T, KumTeplota, P, KumTlak)

		DPH1 = DPH1 / EntalMerMol  'prevod na mol.hm
		DPH2 = DPH2 / EntalMerMol

	    ' Linear interpolation between the two grid corrections. The ideal-gas part DPH0 is added
	    ' unchanged.
	    HighPressEnth = DPH0 + DPH1 + (DPH2 - DPH1) * (ZnaTeplotu - ZnaDolni) / (Znap - ZnaDolni)
	End Function
	   '===========================================================================
            Public Function EnthCorrection(ByVal RovnSyst As String, ByVal RovnFaze As String, ByVal Zc100 As Double, ByVal T As Double, ByVal TC As Double, ByVal P As Double, ByVal PC As Double) As Double
	   '===========================================================================
	        Dim I As Integer
            Dim delta As Double, tau As Double
            Dim d As Double, l As Double
            Dim eps As Double
            Dim pom As Double, e_ As Double
            Dim DPH1 As Double
            Dim aGEM() As Double
            Dim bGEM() As Double
            Dim cGEM() As Double
            Dim dGEM() As Double

            Dim GEM(10) As Double

            ' Three correlation families are chosen by RovnSyst: "M", "L", and any other value.
            ' Within each family the coefficient set is picked by Zc100 at 23, 25, 27 or above, so
            ' HighPressEnth's grid values each select exactly one set.
            Select Case RovnSyst
                Case "M"
                    ' Reduced pressure Pr = P/PC. If Pr is above 1 (ln Pr > 0), it is clamped just
                    ' below 1, so that (−ln Pr) raised to a fractional power keeps a nonnegative
                    ' base.
                    delta = P / PC
                    l = Math.Log(delta)

                    If l > 0 Then
                        l = -0.00001
                        delta = Math.Exp(l)
                    End If

                    If RovnFaze = "L" Then
                        aGEM = New Double() {7.0, 4.5688, 0.333, 0.004}
                        bGEM = New Double() {6.5, 4.48, 0.3952, -0.00185}
                        cGEM = New Double() {5.8, 4.5285, 0.4115, -0.01}
                        dGEM = New Double() {5.4, 3.6485, 0.33464, -0.005694}
                    Else
                        aGEM = New Double() {7.0, 0.65135, 0.75727, 0.46108}
                        bGEM = New Double() {6.5, 0.62252, 0.76218, 0.53042}
                        cGEM = New Double() {5.8, 0.63163, 1.229, 0.55456}
                        dGEM = New Double() {5.4, 0.6747, 1.227, 0.503}
                    End If

                    For I = 1 To 4
                        Select Case Zc100
                            Case Is <= 23.0
                                GEM(I) = aGEM(I - 1)
                            Case Is <= 25.0
                                GEM(I) = bGEM(I - 1)
                            Case Is <= 27.0
                                GEM(I) = cGEM(I - 1)
                            Case Else
                                GEM(I) = dGEM(I - 1)
                        End Select
                    Next I

                    ' The liquid form is −TC·(g1 + g2·(−ln Pr)^g3)/(1 − g4·(−ln Pr)). The vapor
                    ' form is −TC·g1·Pr^g2/(1 + g3·(−ln Pr)^g4), and it is taken as 0 at Pr ≤
                    ' 0.01.
                    If RovnFaze = "L" Then
                        DPH1 = -TC * (GEM(1) + GEM(2) * (-l) ^ GEM(3)) / (1 - GEM(4) * (-l))
                    Else
                        If delta <= 0.01 Then
                            DPH1 = 0
                        Else
                            DPH1 = -TC * GEM(1) * delta ^ GEM(2) / (1 + GEM(3) * (-l) ^ GEM(4))
                        End If
                    End If

                Case "L"
                    aGEM = New Double() {0.08644293, 4.2, 12.93889, 0.77, 10.81311, 0.1568094, 0.7466842, 3.17442, 2.930566, 12.72429}
                    bGEM = New Double() {0.1074635, 4.2, 15.80132, 0.77, 15.18611, 0.1476876, 0.7800774, 3.154058, 2.988533, 12.28618}
                    cGEM = New Double() {0.1368774, 4.664, 14.56975, 0.79749, 7.812724, 0.1642482, 1.036851, 4.463472, 4.525831, 10.86085}
                    dGEM = New Double() {0.09572107, 4.2, 9.501235, 0.77, 17.30389, 0.3195707, 1.368092, 4.227096, 3.181639, 9.707447}

                    For I = 1 To 10
                        Select Case Zc100
                            Case Is <= 23.0
                                GEM(I) = aGEM(I - 1)
                            Case Is <= 25.0
                                GEM(I) = bGEM(I - 1)
                            Case Is <= 27.0
                                GEM(I) = cGEM(I - 1)
                            Case Else
                                GEM(I) = dGEM(I - 1)
                        End Select
                    Next I

                    ' This branch uses a ten-coefficient form in Pr − g2, the reduced temperature
                    ' T/TC minus g4, ln Pr and ln(T/TC). P and T must be positive for the
                    ' logarithms.
                    delta = P / PC
                    tau = T / TC

                    l = Math.Log(delta)
                    e_ = Math.Log(tau)

                    d = delta - GEM(2)
                    pom = tau - GEM(4)

                    DPH1 = -TC * (GEM(10) - GEM(1) * d - pom * (GEM(3) + GEM(5) * pom + GEM(6) * d) + l * (GEM(7) + e_ * (GEM(8) + GEM(9) * e_)))
                ' Here the coefficients are functions of the reduced temperature tau. GEM(8) is
                ' assigned only above a tau threshold that depends on the set, and below it keeps
                ' its initial 0, so the correction is 0. For example, set 23 gives 0 for tau below
                ' 0.4146.
                Case Else
                    tau = T / TC

                    Select Case Zc100
                    Case Is <= 23.0
                        GEM(1) = tau / (0.003147 * Math.Exp(6.0759 * tau) - 61.12 * (tau - 1) * Math.Exp(-19.933 * (tau - 1)) + 1.9936 * Math.Exp(-9.11 * (tau - 0.88) ^ 10))
                        GEM(2) = Math.Exp(17.671 - 17.63 * tau) + 0.17 - 1.1738 * Math.Exp(-17.193 * Math.Abs(tau - 1.05))
                        GEM(3) = Math.Exp(52.268 - 49.188 * tau) + 24.249 * Math.Exp(-920.5 * (tau - 1.1) ^ 2)
                        GEM(4) = 0.0032456 * Math.Exp(3.2917 * tau) - Math.Exp(17.3 * tau - 30.6)
                        GEM(5) = 1.9772 * Math.Exp(-2.1839 * tau)
                        GEM(6) = 0.000336 * Math.Exp(1.61 * tau) - 0.0000054 * tau ^ 11.5

                        GEM(7) = 515.0 - 250.0 * tau
                        If tau >= 0.4146 Then GEM(8) = 1 / (-0.023 + 1.0743 * (tau - 0.4146) ^ 1.8103)
                    Case Is <= 25.0
                        GEM(1) = 0.87 * Math.Exp(9.845 * (1 - tau)) + 0.023955 * Math.Exp(1.2405 * tau)
                        GEM(2) = 0.47148 * Math.Exp(39.35 * (1 - tau)) + 0.142
                        GEM(3) = 3918 * Math.Exp(122 * (1 - tau)) + 2
                        GEM(4) = tau * (1.1938 - tau * 0.20726) - 0.90649
                        GEM(5) = 3 * Math.Exp(-2.52 * tau)
                        GEM(6) = 0.004277 * (tau - 0.895) * Math.Exp(-0.946 * (tau - 0.895) ^ 2)

                        GEM(7) = -60.0 * tau + 170.0
                        If tau >= 0.5952 Then GEM(8) = 1 / (0.0853 + 1.5078 * (tau - 0.5952) ^ 1.7336)
                    Case Is <= 27.0
                        GEM(1) = 40 * Math.Exp(-5.7 * tau) / (tau - 0.81) + 0.01
                        GEM(2) = 0.35 * Math.Exp(-26.2 * (tau - 1)) / tau + 0.31
                        GEM(3) = 17.25 * Math.Exp(-16.7 * (tau - 1)) + 2.75
                        eps = tau - 2
                        GEM(4) = eps * (0.444 + eps * (-0.0215 + eps * (0.061 - 0.0404 * eps))) + 0.6564
                        If tau <= 2.25 Then
                            GEM(5) = eps * (-0.0697 + eps * (0.0734 - 0.0533 * eps * eps * eps)) + 0.0125
                        Else
                            GEM(5) = 0
                        End If
                        GEM(6) = 0.00301 * (tau - 0.8) * Math.Exp(-0.87 * (tau - 0.8) ^ 2)

                        GEM(7) = 8.5 + 10.5 * (tau - 4) ^ 2
                        If tau >= 0.4429 Then GEM(8) = 1 / (0.1052 + 1.2044 * (tau - 0.4429) ^ 2.135)
                    Case Else
                        GEM(1) = 166 * Math.Exp(-5.16 * tau) + 0.017
                        GEM(2) = 0.62 * Math.Exp(-18.4 * (tau - 1)) + 0.05
                        GEM(3) = Math.Exp(38.8 / tau - 34.2)
                        If tau >= 0.75 Then GEM(4) = 0.989 * (tau - 0.75) ^ 1.63 * Math.Exp(-0.3175 * (tau - 0.75))
                        GEM(5) = 0.215 * Math.Exp(-0.1045 * tau ^ 4.935)
                        If tau >= 0.5 Then GEM(6) = 0.0564 * (tau - 0.5) ^ 4.67 * Math.Exp(-2.869 * (tau - 0.5))

                        GEM(7) = 1.15 - 0.314 * (tau - 8.0) * (tau - 8.0) * (tau - 8.0)
                        If tau >= 0.65 Then GEM(8) = (1 - 0.0001499 * tau ^ 9.17 * Math.Exp(-1.297 * tau)) / (0.1879 + 1.0826 * (tau - 0.65) ^ 1.1726)
                    End Select
                    delta = P / PC

                    ' GEM(9) combines the tau terms with an arctangent switch in Pr. It feeds the
                    ' exponential weight in the denominator below.
                    GEM(9) = 1 - GEM(2) - GEM(4) - GEM(5) * delta + GEM(2) * (Math.Atan(GEM(3) * (1 - delta)) / Math.PI + 0.5) ^ 2

                    DPH1 = -TC * GEM(8) * delta * (1 - delta / GEM(7)) / (Math.Exp(-GEM(1) * delta * delta) * GEM(9) + GEM(4) + delta * (GEM(5) + delta * GEM(6)))
            End Select

            ' The correction is converted by GetJoule("KCAL", …) before it is returned.
            EnthCorrection = GetJoule("KCAL", DPH1, 0.0)

    End Function
	'===========================================================================
	Public Sub kCalcul(ByVal MezNasyc As String, ByVal T As Double, ByVal P As Double, ByRef k2(,) As Double, ByRef x0() As Double, ByRef y0() As Double, ByRef k0() As Double, ByRef Sum As Double)
	'===========================================================================
	        Dim I As Integer
	        Dim kte_max As Integer = 50

	        ' Sum starts at 1, so the first convergence test compares the first computed sum with
	        ' 1.
	        Sum = 1

	        Dim kte As Integer = 0
	        Dim SumOld As Double

			Dim PrChyba As String = ""

		    Do
	           SumOld = Sum
		       kte = kte + 1
	           ' K values are refreshed from the current compositions on each pass. For "B", y =
	           ' K·x is formed from the fixed liquid; otherwise x = y/K from the fixed vapor. The
	           ' unnormalised sum is kept, and the formed vector is normalised.
	           Call kValues(T, P, k2, x0, y0, k0)

	           Sum = 0

	           For I = 1 To BDT.C.n
		          If MezNasyc = "B" Then
	                 y0(I) = x0(I) * k0(I)
	                 Sum = Sum + y0(I)
	              Else
	                 x0(I) = y0(I) / k0(I)
	                 Sum = Sum + x0(I)
	              End If
	           Next I
			   For I = 1 To BDT.C.n
	              If MezNasyc = "B" Then
	                 y0(I) = y0(I) / Sum
	              Else
	                 x0(I) = x0(I) / Sum
	              End If
	           Next I
	           ' After 51 passes the loop stops without convergence. Otherwise it ends when the
	           ' sum changes by less than 1e-6 relative to the last pass. The returned Sum is the
	           ' one tSatCalcul drives to 1.
	           If kte > kte_max Then
	              PrChyba = " Full number of K-iterations reached (" & LTrim(Str(kte_max)) & ") "
	              Exit Do
	           End If
	        Loop Until Math.Abs(1 - Sum / SumOld) < 0.000001
       End Sub
	'===========================================================================
    Public Sub kValues(ByVal T As Double, ByVal P As Double, ByRef k2(,) As Double, ByRef x0() As Double, ByRef y0() As Double, ByRef k0() As Double)
	'===========================================================================
            'Nasleduje pomocna subrutinka pro vypocet fugacitnich koeficientu
            Dim I As Integer, J As Integer, Vtvar As Integer
            Dim Q As Double, RT As Double, T_Tc As Double, w As Double, w2 As Double
            Dim Beta As Double, yMEan As Double, A As Double, B As Double, C As Double
            Dim p1 As Double, p2 As Double, p3 As Double
            Dim Vm As Double, LV As Double, ZCsmes As Double
            Dim ALFA As Double, bet00 As Double, gam As Double, den As Double, g1 As Double, g2 As Double, g3 As Double
			Dim V0Omega() As Double
			Dim DeltaV0Omega() As Double
	        Dim zkratVm(BDT.C.n, BDT.C.n) As Double
			Dim Pomoc(BDT.C.n) As Double
			Dim bi(BDT.C.n) As Double
			Dim AlfaT(BDT.C.n) As Double
			ReDim V0Omega(BDT.C.n), DeltaV0Omega(BDT.C.n)

			' RT uses G_R. L_Oa and L_Ob give the per-component attraction and covolume terms.
			Q = G_R
			RT = Q * T
	        ALFA = L_Oa
	        bet00 = L_Ob
	        gam = 0.48508
	        den = 1.55171
	        g1 = 0.15613
	        g2 = 1.202
	        g3 = 0.30288
			For I = 1 To BDT.C.n

	            Pomoc(I) = ALFA * (Q * CRT.TC(I)) ^ 2 / CRT.PC(I)
                bi(I) = bet00 * Q * CRT.TC(I) / CRT.PC(I)				' -------------- b

                T_Tc = T / CRT.TC(I)
	            ' AlfaT = (1 + m(1 − √Tr))²/Tr with m = gam + den·ω − g1·ω². Components with TC
	            ' below 34 use g2·exp(−g3·Tr)/Tr instead.
	            AlfaT(I) = (1 + (gam + den * CRT.AF(I) - g1 * CRT.AF(I) ^ 2) * (1 - Math.Sqrt(T_Tc))) ^ 2 / T_Tc
	            If CRT.TC(I) < 34 Then AlfaT(I) = g2 * Math.Exp(-g3 * T_Tc) / T_Tc

                Pomoc(I) = Pomoc(I) * AlfaT(I) * T_Tc
            Next I

			Vtvar = 1

			' There are two passes: Vtvar 1 for the liquid with x0, and Vtvar 3 for the vapor with
			' y0. Vtvar is also the k2 column that FugacitaFazeSPR writes.
			Do
			   If Vtvar = 1 Then
	              Call VectCopy(x0, V0Omega, 1, BDT.C.n)
			   Else
	              Call VectCopy(y0, V0Omega, 1, BDT.C.n)
			   End If

	           Beta = 0
	           yMEan = 0
			   LV = 0
	           ZCsmes = 0

			   ' Mixture sums for the current phase: yMEan is the covolume Σz·b_i, LV the double
			   ' sum over pairs, ZCsmes Σz·Tc/Pc, and DeltaV0Omega the per-component cross sum
			   ' used in the fugacity expression.
			   For I = 1 To BDT.C.n
                  DeltaV0Omega(I) = 0
                  yMEan = yMEan + V0Omega(I) * bi(I)
	              ZCsmes = ZCsmes + V0Omega(I) * CRT.TC(I) / CRT.PC(I)
				  For J = 1 To BDT.C.n
	                 w = (1 - zkratVm(I, J)) * Math.Sqrt(CRT.TC(I) / CRT.PC(I) * AlfaT(I) * CRT.TC(J) / CRT.PC(J) * AlfaT(J))
	                 LV = LV + V0Omega(I) * V0Omega(J) * w
	                 w2 = (1 - zkratVm(I, J)) * Math.Sqrt(bi(I) * AlfaT(I) * bi(J) * AlfaT(J))
	                 DeltaV0Omega(I) = DeltaV0Omega(I) + V0Omega(J) * w2
				  Next J
			   Next I

			   LV = LV / ZCsmes

			   ' Beta is the mixture attraction term. A, B and C are the coefficients of the
			   ' volume cubic passed to SolveCubicEquation.
			   Beta = ALFA / bet00 * RT * yMEan * LV
               A = -RT / P
               B = Beta / P - yMEan * RT / P - yMEan ^ 2
               C = -Beta * yMEan / P

               Call SolveCubicEquation(A, B, C, p1, p2, p3)

			   ' The liquid takes the smallest root. If all roots coincide or the root is not
			   ' positive, the liquid falls back to the Chao-Seader fugacity and regular-solution
			   ' activity. Otherwise it uses the equation-of-state fugacity with Wilson activity.
			   If Vtvar = 1 Then
	              Vm = GetMinDbl(New Double() {p1, p2, p3})
	              If Vm = GetMaxDbl(New Double() {p1, p2, p3}) Or Vm <= 0 Then
	                 Call FugacitaKapalinyCS(T, P, k2)
	                 Call AktivKoeficientCS(T, L_CS.VOmega, L_CS.DeltaCS, x0, k2)
			      Else
			         Call FugacitaFazeSPR(Vtvar, Vm, P, RT, yMEan, LV, bi, DeltaV0Omega, k2)
			         Call AktivKoeficientW(T, Q, L_W.Lambda, x0, k2)
			      End If
               Else
	              ' The vapor takes the largest root, with the same fallback test. FugacitaParyCS
	              ' solves its own cubic and gets Vm by value, so the value here does not change.
	              Vm = GetMaxDbl(New Double() {p1, p2, p3})
		          If Vm = GetMinDbl(New Double() {p1, p2, p3}) Or Vm <= 0 Then
					 Call FugacitaParyCS(T, P, Vm, Q, y0, k2)
	              Else
	                 Call FugacitaFazeSPR(Vtvar, Vm, P, RT, yMEan, LV, bi, DeltaV0Omega, k2)
	              End If
               End If
               Vtvar = Vtvar + 2
            Loop While Vtvar <= 3

            ' K_i = γ_i·φL_i/φV_i. For example, γ = 1.2, φL = 2.0 and φV = 0.8 give K = 3.0.
            For I = 1 To BDT.C.n
	           k0(I) = k2(I, 2) * k2(I, 1) / k2(I, 3)
	        Next I
	End Sub
   '======================================================================================================
	Public Sub FugacitaKapalinyCS(ByVal T As Double, ByVal P As Double, ByRef k2(,) As Double)
	'======================================================================================================
		Dim pomC1p(10) As Double
		Dim pomCpm() As Double
		Dim Q As Double, TrC As Double, Q1 As Double, PrC As Double
		Dim w As Double, h As Double, oum As Double

		Dim I As Integer, J As Integer

	    For I = 1 To BDT.C.n
			TrC = T / CRT.TC(I)
			PrC = P / CRT.PC(I)
	        Q = TrC * TrC
	        Q1 = Q * TrC

			' The coefficient set is picked by TC: below 34, below 191, or higher. It is copied
			' into 1-based pomC1p for the formula below.
			If CRT.TC(I) < 34 Then
			    pomCpm = New Double() {1.50709, 2.74283, -0.0211, 0.00011, 0, 0.008585, 0, 0, 0, 0}
			ElseIf CRT.TC(I) < 191 Then
			    pomCpm = New Double() {1.36822, -1.54831, 0, 0.02889, -0.01076, 0.10486, -0.02529, 0, 0, 0}
			Else
			    pomCpm = New Double() {2.05135, -2.10899, 0, -0.19396, 0.02282, 0.08852, 0, -0.00872, -0.00353, 0.00203}
			End If

		   	For J = 1 To 10
	             pomC1p(J) = pomCpm(J - 1)
	      	Next J

		    ' w is the simple-fluid part of log10 of the pure-liquid fugacity coefficient, built
		    ' from reduced T and P. h is the correction term, with separate forms for Tr below and
		    ' above 1.
		    w = pomC1p(1) + pomC1p(2) / TrC + pomC1p(3) * TrC + pomC1p(4) * Q + pomC1p(5) * Q1 + (pomC1p(6) + pomC1p(7) * TrC + pomC1p(8) * Q) * PrC + (pomC1p(9) + pomC1p(10) * TrC) * PrC * PrC - Math.Log10(PrC)
	        If TrC < 1 Then
	           h = -4.23893 + 8.65808 * TrC - 1.2206 / TrC - 3.15224 * Q1 - 0.025 * (PrC - 0.6)
	        Else
	           h = 0.06131 - 0.025 * PrC
	        End If

	   	    oum = L_CS.OmegaCS(I)
            ' The coefficient is 10^(w + h·ω), where ω comes from the stream's OmegaCS.
            k2(I, 1) = 10 ^ (w + h * oum)
        Next I

    End Sub
    '===========================================================================
	Public Sub FugacitaParyCS(ByVal T As Double, ByVal P As Double, ByVal V As Double, ByVal R As Double, ByVal y0() As Double, ByRef k2(,) As Double)
	'===========================================================================
	    Dim I As Integer
        Dim p1 As Double, p2 As Double, p3 As Double
        Dim B1 As Double, Bm As Double, A2 As Double, B2 As Double, C2 As Double
        Dim OmA As Double, OmB As Double
        Dim ZnaVmr(BDT.C.n) As Double
        Dim ZnaVm3(BDT.C.n) As Double

        OmA = L_Oa
        OmB = L_Ob

        For I = 1 To BDT.C.n
            ' Per-component attraction R²·Tc^2.5/Pc and covolume R·Tc/Pc. The mixture terms follow
            ' as B1 = (Σy√a)² and Bm = Σy·b.
            ZnaVmr(I) = OmA * R ^ 2 * CRT.TC(I) ^ 2.5 / CRT.PC(I)
            ZnaVm3(I) = OmB * R * CRT.TC(I) / CRT.PC(I)
        Next I

        B1 = 0
        Bm = 0

        For I = 1 To BDT.C.n
            B1 = B1 + y0(I) * Math.Sqrt(ZnaVmr(I))
            Bm = Bm + y0(I) * ZnaVm3(I)
        Next I
        B1 = B1 * B1
		A2 = -R * T / P
        B2 = B1 / P / Math.Sqrt(T) - Bm * R * T / P - Bm * Bm
        C2 = -B1 * Bm / P / Math.Sqrt(T)

        Call SolveCubicEquation(A2, B2, C2, p1, p2, p3)

        ' The largest root is the vapor volume used in every φ below.
        V = GetMaxDbl(New Double() {p1, p2, p3})

        For I = 1 To BDT.C.n
            ' Vapor fugacity coefficient φ_i, written into column 3 of k2 as exp of its logarithm.
            k2(I, 3) = Math.Exp(-Math.Log(P * V / R / T) - Math.Log(1 - Bm / V) + ZnaVm3(I) / (V - Bm) - B1 * ZnaVm3(I) / (R * (T ^ 1.5) * Bm * (V + Bm)) + (ZnaVm3(I) / Bm - 2 * Math.Sqrt(ZnaVmr(I) / B1)) * B1 / Bm / (R * (T ^ 1.5)) * Math.Log(1 + Bm / V))
        Next I

    End Sub
    '===========================================================================
    Public Sub FugacitaFazeSPR(ByVal k As Integer, ByVal V As Double, ByVal P As Double, ByVal RT As Double, ByVal b00 As Double, ByVal F0 As Double, ByVal Bc() As Double, ByVal s3() As Double, ByRef k2(,) As Double)
    '===========================================================================
        Dim I As Integer
		Dim f1 As Double, f2 As Double, f3 As Double, eZkr As Double
        Dim ALFA As Double = L_Oa
        Dim bet00 As Double = L_Ob

        ' b here is the mixture attraction term, the same expression as Beta in kValues, built
        ' from the b00 and F0 passed in.
        Dim b As Double = ALFA / bet00 * RT * b00 * F0

        For I = 1 To BDT.C.n
            f1 = Math.Log((V + b00 + b00 * Math.Sqrt(2)) / (V + b00 - b00 * Math.Sqrt(2)))
            f2 = Math.Log(V / (V - b00))
            f3 = Math.Log((V + b00) / V)

            eZkr = P * V / RT
            Select Case ""
                Case "PR"
                    k2(I, k) = f2 + Bc(I) / (V - b00) - Math.Log(eZkr) - b / RT * Bc(I) / b00 * V / (V * V + 2 * b00 * V - b00 * b00)
                    k2(I, k) = k2(I, k) + ALFA / bet00 * (F0 * Bc(I) / b00 - 2 * s3(I) / b00) * f1 / Math.Sqrt(2) / 2
                    k2(I, k) = Math.Exp(k2(I, k))
                Case Else
                    ' ln φ_i = ln(V/(V−b)) + (b_i/b)(Z−1) − ln Z + (a-term)·ln((V+b)/V), where Z =
                    ' PV/RT. The result is stored in column k.
                    k2(I, k) = f2 + Bc(I) / b00 * (eZkr - 1) - Math.Log(eZkr)
                    k2(I, k) = k2(I, k) + ALFA / bet00 * (F0 * Bc(I) / b00 - 2 * s3(I) / b00) * f3
                    k2(I, k) = Math.Exp(k2(I, k))
            End Select
        Next I
    End Sub
	'==========================================================================
    Public Sub AktivKoeficientCS(ByVal T As Double, ByVal VOmega() As Double, ByVal Delta() As Double, ByVal x0() As Double, ByRef k2(,) As Double)
	'==========================================================================
        Dim I As Integer
        Dim XVmCSSucet As Double, VmCSSucet As Double, RTcal As Double, F As Double
        Dim VmCS(BDT.C.n) As Double

        ' The sums give the volume-weighted mean F = Σx·V·δ / Σx·V. Every γ starts at 1, and stays
        ' 1 if the total volume is zero.
        XVmCSSucet = 0
        VmCSSucet = 0
		For I = 1 To BDT.C.n
			VmCS(I) = GetVMol(I, VOmega(I), T)
			XVmCSSucet = XVmCSSucet + x0(I) * VmCS(I) * Delta(I)
			VmCSSucet = VmCSSucet + x0(I) * VmCS(I)
			k2(I, 2) = 1
        Next I

		If IsEQZero(VmCSSucet) Then Exit Sub

		F = XVmCSSucet / VmCSSucet
		' ln γ_i = V_i(δ_i − F)²/(1.98719·T). For example, V_i = 100, δ_i − F = 1 and T = 300 give
		' γ ≈ 1.18.
		RTcal = 1.98719 * T
        For I = 1 To BDT.C.n
            k2(I, 2) = Math.Exp(VmCS(I) * (Delta(I) - F) ^ 2 / RTcal)
        Next I
	End Sub
	'===========================================================================
    Public Sub AktivKoeficientW(ByVal T As Double, ByVal R As Double, ByVal Lambda(,) As Double, ByVal x0() As Double, ByRef k2(,) As Double)
	'===========================================================================
        Dim I As Integer, J As Integer, kpom As Integer
        Dim Sumar As Double
        Dim zSigmal(BDT.C.n) As Double

        ' zSigmal(i) = Σ_j x_j·Λ_ij, the denominator terms of the Wilson equation.
        For I = 1 To BDT.C.n
            Sumar = 0
            For J = 1 To BDT.C.n
                Sumar = Sumar + x0(J) * Lambda(I, J)
            Next J
            zSigmal(I) = Sumar
        Next I

        For I = 1 To BDT.C.n
            Sumar = 0
            For kpom = 1 To BDT.C.n
                If IsGTZero(zSigmal(kpom)) Then Sumar = Sumar + x0(kpom) * Lambda(kpom, I) / zSigmal(kpom)
            Next kpom
            ' ln γ_i = 1 − ln zSigmal(i) − Σ_k x_k·Λ_ki/zSigmal(k). Terms with a nonpositive
            ' zSigmal are skipped, and γ_i then keeps its earlier value in k2.
            If IsGTZero(zSigmal(I)) Then k2(I, 2) = Math.Exp(1 - Math.Log(zSigmal(I)) - Sumar)
        Next I
    End Sub
	'===========================================================================
    Public Sub StateCalcul(
		 ByVal T As Double, ByVal P As Double,
		 ByRef XC() As Double,			'IN2
		 ByRef xk() As Double,			'(Re/W)
		 ByRef xp() As Double,			'(Re/W)
		 ByRef x0() As Double,			'(Re/W)
	 	 ByRef y0() As Double,			'(Re/W)
		 ByRef k0() As Double,			'(Re/W)
		 ByRef k2(,) As Double,			'(Re/W, kk matice)
		 ByVal eRB As Double, ByVal eBV As Double,	'IN2
		 ByRef NastCelk As Double,		'(Re/W)
		 ByRef NastPar As Double,		'(Re/W)
		 ByRef NastKap As Double,		'(Re/W)
		 ByRef eNast As Double,			'(Re/W)
		 ByRef eNastKap As Double,		'(Re/W)
		 ByRef eNastPar As Double,		'(Re/W)
		 ByRef PodilPar As Double,		'(Re/W)
		 ByRef tRB As Double, ByRef tBV As Double,	'IN2
		 ByVal InputVals As Boolean, ByVal ToBasicSI As Boolean)
	'===========================================================================
		Dim KONT As Double
		Dim Eps As Double, DeltaE As Double
		Dim RovnSyst As String

		 ' The phase is classified by temperature: at or above the dew temperature it is vapor,
		 ' above the bubble temperature two-phase, otherwise liquid.
		 Select Case T
	        Case Is >= tRB
	           RovnSyst = "V"
	           NastKap = 0.0
	           NastPar = NastCelk
	           PodilPar = 1.0
	        Case Is > tBV
			   RovnSyst = "M"
	           PodilPar = 1.0
	           Call VectCopy(xk, x0, 1, BDT.C.n)
	           Call VectCopy(xp, y0, 1, BDT.C.n)
	           ' The two-phase split starts from PodilPar = 1 and the stored compositions. The
	           ' result is clamped to [0, 1] before the phase amounts are set.
	           Call CompCalcul(RovnSyst, T, P, PodilPar, XC, x0, y0, k0, k2)
	           Call VectCopy(x0, xk, 1, BDT.C.n)
	           Call VectCopy(y0, xp, 1, BDT.C.n)
	           If PodilPar < 0 Then PodilPar = 0
	           If PodilPar > 1 Then PodilPar = 1
	           NastKap = (1 - PodilPar) * NastCelk
	           NastPar = NastCelk - NastKap
			   eNast = 0
			   eNastKap = 0
			   eNastPar = 0
			   KONT = 0
	        Case Else
	           RovnSyst = "L"
	           NastPar = 0.0
	           NastKap = NastCelk
			   PodilPar = 0.0
	    End Select

		' KONT only receives the molar enthalpy and is not read afterwards.
		If L_PocSlozEnt - BDT.C.n <> 0 Then
		   Call hCalcul(RovnSyst, T, P, XC, xk, xp, y0, NastCelk, NastKap, NastPar, KONT, eNast, eNastKap, eNastPar, InputVals, ToBasicSI)
		   ' For a single phase, the enthalpy is shifted so the curve meets the saturated value.
		   ' For example, H(T) = 120, H(tRB) = 95 and eRB = 100 give eNast = 125. T is passed by
		   ' value, so its reassignment stays local.
		   Select Case RovnSyst
		   Case "V"
		      Eps = eNast
	          T = tRB
	          Call hCalcul(RovnSyst, T, P, XC, xk, xp, y0, NastCelk, NastKap, NastPar, KONT, eNast, eNastKap, eNastPar, InputVals, ToBasicSI)
	          DeltaE = eRB - eNast
	          eNast = Eps + DeltaE
		      eNastPar = eNast

		   Case "L"
		      Eps = eNast
	          T = tBV
	          Call hCalcul(RovnSyst, T, P, XC, xk, xp, y0, NastCelk, NastKap, NastPar, KONT, eNast, eNastKap, eNastPar, InputVals, ToBasicSI)
	          DeltaE = eBV - eNast
	          eNast = Eps + DeltaE
		      eNastKap = eNast
		   End Select
		End If
	End Sub
'========================================================================================================
    Public Function CalcKvaluesSRK(ByVal IUin As Short, ByVal OUin As Short,
         ByRef CNAMEin() As String, ByRef xMole() As Double, ByRef utpCRT As M02_Declar.TypeCRT, ByVal Tin As Double,
         ByVal Pin As Double, ByRef KValOut() As Double) As Integer
'========================================================================================================
' Funkce pro vypocet K-hodnot - smichana rozpoustedla resena rovnici stavu SRK; vlastni vypocet
' probiha pres proceduru PROC8D1_1
' Calculation of K values using the SRK equation of state. The calculation
' is carried out using procedure PROC8D1_1.
'
'Vstup/Input: IUin, OUin, CNAMEin(), xMole(), utpCRT, Tin, Pin
'Vystup/Output: KValOut() - vector of K values (K vapor / K liquid) [-]
'
' CNAMEin()...vector of component names [-]
' xMole()...vector of molar composition of multicomponent system [-]; xMole(i) for i =1 ... n
' utpCRT...glossary of components phys.properties - critical, acentric [-]
' Tin...system temperature [K]
' Pin....system pressure [kPa]
' KValOut()...vector of K-values (K vapor / K liquid)  [-]
'========================================================================================================
	   Dim Vm As Double				'molar volume of the system [m3/mol]
       Dim Z As Double				'system compressibility factor [-]
	   On Error GoTo Error_Handler
	   Dim VpomVect() As Double
	   Dim Kpomoc() As Double
	   Dim Ki As Integer
	   Dim NKi As Short
	   Dim CI As Integer
	   Dim ERPROCi As Short
	   Dim CERi As String

	   Ki = 1
       ' xMole is taken as 1-based, so the component count is its upper bound. The result arrays
       ' are sized to match.
       NKi = (UBound(xMole) - Ki + 1)
	   ReDim KValOut(NKi)		'komponenty smesi: 1 az nk
       ReDim VpomVect(NKi)
       ReDim Kpomoc(NKi)
       ERPROCi = 0
       ' Component names are joined with "|" into one string whose length is passed along.
       ' PROC8D1_1NET receives the first elements of the property and result arrays.
       CERi = CNAMEin(1)
       For Ki = 2 To CNAMEin.GetUpperBound(0)
           CERi = CERi & "|" & CNAMEin(Ki)
       Next Ki
       CI = Len(CERi)

       Call PROC8D1_1NET(IUin, OUin, NKi, CERi, CI, utpCRT.TC(1), utpCRT.PC(1), utpCRT.ZC(1), utpCRT.AF(1), xMole(1), Tin, Pin, Z, Vm, VpomVect(0), Kpomoc(1), ERPROCi)
       If ERPROCi = 0 Then
          For Ki = 1 To NKi
             KValOut(Ki) = 0
             ' K_i = VpomVect(i)/Kpomoc(i). The value is left at 0 where the divisor is zero.
             If IsNonZero(Kpomoc(Ki)) Then KValOut(Ki) = VpomVect(Ki) / Kpomoc(Ki)
	      Next Ki
	   End If

' Reached by fall-through as well as on error. A runtime error gives a negative code, and a
' positive code from the procedure is shifted to 100 + code.
Error_Handler:
	   If Err.Number > 0 Then ERPROCi = -Err.Number
	   If ERPROCi > 0 Then ERPROCi = 100 + ERPROCi
	   CalcKvaluesSRK = ERPROCi
    End Function
'========================================================================================================
           Private Sub MatCon(ByRef A(,) As Double, ByVal i1 As Integer, ByVal i2 As Integer, ByVal j1 As Integer, ByVal j2 As Integer)
               Dim i As Integer, j As Integer

               For i = i1 To i2
                   For j = j1 To j2
                       ' Fills the block with 1, the neutral value for the k2 factors.
                       A(i, j) = 1
                   Next j
               Next i
           End Sub
'========================================================================================================

'========================================================================================================
           Private Sub VectCopy(ByVal A() As Double, ByRef b() As Double, ByVal i1 As Integer, ByVal i2 As Integer)
               Dim i As Integer

               For i = i1 To i2
                   b(i) = A(i)
               Next i
           End Sub
'========================================================================================================

'========================================================================================================
           Private Sub VectMultScal(ByVal A() As Double, ByVal b As Double, ByRef C() As Double, ByVal i1 As Integer, ByVal i2 As Integer)
'Vynasobeni vektoru skalarem: C = A * b
'Multiplication vector A by scalar b
               Dim i As Integer

	           For i = i1 To i2
	               C(i) = A(i) * b
               Next i
            End Sub
'========================================================================================================

'========================================================================================================
            Private Sub VectZero(ByRef A() As Double, ByVal i1 As Integer, ByVal i2 As Integer)
                Dim i As Integer

                For i = i1 To i2
                    A(i) = 0
                Next i
            End Sub
'======================================================================================================

'========================================================================================================
            Private Sub MatZero(ByRef A(,) As Double, ByVal i1 As Integer, ByVal i2 As Integer,
                               ByVal j1 As Integer, ByVal j2 As Integer)
                Dim i As Integer, j As Integer

	            For i = i1 To i2
                    For j = j1 To j2
                       A(i, j) = 0
	                Next j
                Next i
	        End Sub
'========================================================================================================
#Region "WILSON"
	'===========================================================================
	<Serializable()>
	Public Structure TChaoSead
	'===========================================================================

		Public Known As Boolean    'True, if there exists some node in ChaoSead_of_task
		Public Missing As Boolean    'True, if there is some node with some missing values
		''' <summary>
		''' Per-stream vectors, indexed like BDT.C and filled by ProvideChaoSeadForStream with 1.0
		''' where no value was found.
		''' </summary>
		Public DeltaCS() As Double
		Public VOmega() As Double
		Public OmegaCS() As Double
		''' <summary>
		''' Counts components whose DelCS, VOm and OmCS are all nonzero. ProvideChaoSeadForStream
		''' treats 0 as no data.
		''' </summary>
		Public n As Integer
		Public Nm() As String    'Vector of Names
		''' <summary>
		''' Task-level vectors read from the spreadsheet by ProvideChaoSeadForTask, indexed by
		''' component position. H25 is held after multiplication by 1000.
		''' </summary>
		Public DelCS() As Double
		Public VOm() As Double
		Public OmCS() As Double
		Public H25() As Double

	End Structure

	'===========================================================================
	<Serializable()>
	Public Structure TWilson
	'===========================================================================

		Public Known As Boolean
		Public Missing As Boolean
		''' <summary>
		''' (n+1)×(n+1) matrix with 1-based use. It is built per stream by ProvideWilsonForStream,
		''' and entries with no data stay 1.
		''' </summary>
		Public Lambda(,) As Double
		''' <summary>
		''' Rows run from 1 to n, and index 0 is unused.
		''' </summary>
		Public n As Integer						'Number of Known Wilsons pairs for current task
		Public Nm1() As String				'Vector of Names of Comps1
		Public Nm2() As String				'Vector of Names of Comps2
		Public L12() As Double				'Vetor of values L12
		Public L21() As Double				'Vetor of values L21
		''' <summary>
		''' A temperature or pressure cell that does not parse keeps 8.0E+29. In
		''' ProvideWilsonForStream this makes such rows lose to any row with a measured value.
		''' </summary>
		Public T() As Double				'Vetor of values Temperatures K
		Public P() As Double				'Vetor of values Pressures Pa

	End Structure

	'===========================================================================
	Public Sub ProvideWilsonForTask(ByRef Wilson As TWilson)
	'===========================================================================
		Wilson.n = 0
		' Arrays start with only index 0. Each accepted row grows them by one through ReDim
		' Preserve.
		ReDim Wilson.Nm1(Wilson.n)
		ReDim Wilson.Nm2(Wilson.n)
		ReDim Wilson.L12(Wilson.n)
     	ReDim Wilson.L21(Wilson.n)
     	ReDim Wilson.T(Wilson.n)
     	ReDim Wilson.P(Wilson.n)

	    Dim Ir1 As Integer
	    Dim Ic1 As Integer
	    Dim Ic2 As Integer
		Dim L12pom As Double
		Dim L21pom As Double
		Dim ValPom As Double

	    Dim AppPath As String
	    AppPath = PathTo.Data & "Wilson.XLS"
	    ' Without the file, n stays 0, so InitFeed calls this loader again on every call.
	    ' ProvideWilsonForStream then leaves Missing set, which gives code 9.
	    If Not FilePresent(AppPath) Then Exit Sub

		Const GroupName As String = "Wilson" 'Jmeno skupiny = Jmeno XLS Souboru
		Dim SelectCommand As String 'Prikaz pro cteni SQL
		Dim Connection As OleDb.OleDbConnection 'Pripojeni na XL
		Dim Table As String 'Jmeno pro prikaz Select
		Dim ID1, ID2 As String
		Dim VectorAll(,) As String 'Co se precte se nahraje sem

		Table = PlusChar(GroupName, "$")
		' Rows come sorted by ID1, ID2, T and P. The loader keeps every matching row, and the
		' stream-level pick chooses among them.
		SelectCommand = "SELECT ID1,ID2,L12,L21,T,P FROM [" & Table & "] ORDER BY ID1,ID2,T,P "

		Connection = GetOleDbConnection("XLS", AppPath, "", "", "", Nothing)
		ReDim VectorAll(0, 3)
		ReadArray(Connection, SelectCommand, VectorAll, True)

		For Ir1 = 0 To UBound(VectorAll, 1)
			ID1 = Trim(VectorAll(Ir1, 0))
			ID2 = Trim(VectorAll(Ir1, 1))
			Ic1 = GetVectorIdx(1, ID1, BDT.C.DtbID)
			Ic2 = GetVectorIdx(1, ID2, BDT.C.DtbID)
		    ' A row is kept only if both IDs are components of the current BDT.C and both L12 and
		    ' L21 parse as numbers.
		    If (Ic1 > 0) And (Ic2 > 0) Then
				If IsAppDbl(VectorAll(Ir1, 2), L12pom) Then
				If IsAppDbl(VectorAll(Ir1, 3), L21pom) Then
					Wilson.n = Wilson.n + 1
					ReDim Preserve Wilson.Nm1(Wilson.n)
					ReDim Preserve Wilson.Nm2(Wilson.n)
					ReDim Preserve Wilson.L12(Wilson.n)
	   				ReDim Preserve Wilson.L21(Wilson.n)
	   				ReDim Preserve Wilson.T(Wilson.n)
	   				ReDim Preserve Wilson.P(Wilson.n)

					Wilson.Nm1(Wilson.n) = BDT.C.DtbID(Ic1)
					Wilson.Nm2(Wilson.n) = BDT.C.DtbID(Ic2)
					Wilson.L12(Wilson.n) = L12pom
					Wilson.L21(Wilson.n) = L21pom
					Wilson.T(Wilson.n) = 8.0E+29
					Wilson.P(Wilson.n) = 8.0E+29

					' Temperatures are converted from C to K and pressures from MMHG to PA,
					' matching the units ProvideWilsonForStream compares against.
					If IsAppDbl(VectorAll(Ir1, 4), ValPom) Then Wilson.T(Wilson.n) = RecalcT("C", "K", ValPom)

					If IsAppDbl(VectorAll(Ir1, 5), ValPom) Then Wilson.P(Wilson.n) = RecalcP("MMHG", "PA", ValPom)
				End If
				End If
			End If
		Next
		Connection.Dispose()
	End Sub

    '===========================================================================
    Public Sub ProvideChaoSeadForTask(ByRef CS As TChaoSead)
    '===========================================================================
        CS.n = 0
        ' The vectors are sized to BDT.C.n and indexed by component position. Components absent
        ' from the sheet keep 0.
        ReDim CS.Nm(BDT.C.n)
	    ReDim CS.DelCS(BDT.C.n)
	    ReDim CS.VOm(BDT.C.n)
	    ReDim CS.OmCS(BDT.C.n)
	    ReDim CS.H25(BDT.C.n)

        Dim I As Integer, J As Integer
		Dim Delpom As Double
		Dim Vom As Double
		Dim OMpom As Double
		Dim Vmol As Double
		Dim Tom As Double
		Dim H25pom As Double
		Dim ID As String

	    Dim AppPath As String
	    AppPath = PathTo.Data & "ChaoSead.XLS"
	    If Not FilePresent(AppPath) Then Exit Sub

		Const GroupName As String = "ChaoSead" 'Jmeno skupiny = Jmeno XLS Souboru
		Dim SelectCommand As String 'Prikaz pro cteni SQL
		Dim Connection As OleDb.OleDbConnection 'Pripojeni na XL
		Dim Table As String 'Jmeno pro prikaz Select
		Dim VectorAll(,) As String 'Co se precte se nahraje sem

		Table = PlusChar(GroupName, "$")
		SelectCommand = "SELECT ID,DeltaCS,VOMEGA,OmegaCS,Tmol,Vmol,Hvapor25 FROM [" & Table & "] ORDER BY ID "

		Connection = GetOleDbConnection("XLS", AppPath, "", "", "", Nothing)
		ReDim VectorAll(0, 6)
		ReadArray(Connection, SelectCommand, VectorAll, True)

		For I = 0 To UBound(VectorAll, 1)
		   ID = Trim(VectorAll(I, 0))
		   J = GetVectorIdx(1, ID, BDT.C.DtbID)
		   If J > 0 Then
		      Delpom = Val(PutDot(VectorAll(I, 1)))
		      Vom = Val(PutDot(VectorAll(I, 2)))	'molar volume at 25 degrees Celsius
		      OMpom = Val(PutDot(VectorAll(I, 3)))
		      ' The same ×1000 scaling applies to both reads of this column.
		      H25pom = Val(PutDot(VectorAll(I, 6))) * 1000    'H25 is in KJ/mol

			  CS.DelCS(J) = Delpom
			  CS.VOm(J) = Vom
			  CS.OmCS(J) = OMpom
			  CS.H25(J) = H25pom

		      ' A component with a blank DeltaCS, VOMEGA or OmegaCS cell gets derived values. VOm
		      ' comes from Vmol at Tom °C (25 when that cell is blank), DelCS from GetDeltaCS, and
		      ' OmCS from CRT.AF.
		      If Not (VectorAll(I, 1) <> "" And VectorAll(I, 2) <> "" And VectorAll(I, 3) <> "") Then
		         Tom = Val(PutDot(VectorAll(I, 4)))
		         If VectorAll(I, 4) = "" Then Tom = 25
		         Vmol = Val(PutDot(VectorAll(I, 5)))
		         H25pom = Val(PutDot(VectorAll(I, 6))) * 1000	' H25 is in KJ/mol

		         If VectorAll(I, 2) = "" Then
			        If VectorAll(I, 5) <> "" Then CS.VOm(J) = GetVOmega(J, Vmol, 273.15 + Tom)
		         End If

		         If VectorAll(I, 1) = "" Then
			        ' GetDeltaCS takes H25pom by reference and may compute it, so the H25 check
			        ' below can store that computed value.
			        If VectorAll(I, 2) <> "" Or VectorAll(I, 5) <> "" Then CS.DelCS(J) = GetDeltaCS(J, CS.VOm(J), H25pom)
		         End If

		         If IsEQZero(CS.H25(J)) Then
			        If IsNonZero(H25pom) Then CS.H25(J) = H25pom
		         End If

		         If VectorAll(I, 3) = "" Then CS.OmCS(J) = CRT.AF(J)
		      End If

	          ' Only components with all three values nonzero are counted and named. The stream
	          ' loader requires n > 0.
	          If IsNonZero(CS.DelCS(J)) Then
		         If IsNonZero(CS.VOm(J)) Then
			        If IsNonZero(CS.OmCS(J)) Then
				       CS.n = CS.n + 1
				       CS.Nm(J) = BDT.C.DtbID(J)
			        End If
		         End If
	          End If
		   End If
		Next
		Connection.Dispose()

	End Sub

    '===========================================================================
    Public Sub ProvideChaoSeadForStream(ByVal StrmPos As Integer, ByRef CS As TChaoSead)
	'===========================================================================
        CS.Known = False
        CS.Missing = True
		ReDim CS.DeltaCS(BDT.C.n)
        ReDim CS.VOmega(BDT.C.n)
        ReDim CS.OmegaCS(BDT.C.n)

	    If CS.n = 0 Then Exit Sub

        CS.Missing = False
		Dim I As Integer, J As Integer
		Dim Pom As String

	    ' Each component first gets 1.0, then the task values found by its own ID. Known records
	    ' whether any were found, and a zero value anywhere sets Missing.
	    For I = 1 To BDT.C.n
		    CS.DeltaCS(I) = 1.0
		    CS.VOmega(I) = 1.0
		    CS.OmegaCS(I) = 1.0
		    Pom = BDT.C.DtbID(I)
		    J = GetVectorIdx(1, Pom, BDT.C.DtbID)
		    If J > 0 Then
			    CS.DeltaCS(I) = CS.DelCS(J)
			    CS.VOmega(I) = CS.VOm(J)
			    CS.OmegaCS(I) = CS.OmCS(J)
                CS.Known = True
		    End If

		    If IsEQZero(CS.DeltaCS(I)) Or IsEQZero(CS.VOmega(I)) Or IsEQZero(CS.OmegaCS(I)) Then CS.Missing = True
	    Next I
	End Sub
	'===========================================================================
	Public Function GetVOmega(CompPos As Integer, VMolT As Double, Optional T As Double = 298.15) As Double
	'INPUT
	' CompPos - Pozice slozky
	' VMolT - Molovy objem pri teplote T
	'OUTPUT GetVOmega - Vomega
		GetVOmega = VMolT / (5.7 + 3 * T / CRT.TC(CompPos))
	End Function
	'===========================================================================
	Public Function GetVMol(CompPos As Integer, VOmega As Double, T As Double) As Double
	'INPUT
	' CompPos - Pozice slozky
	' VOmega - Vomega
	'OUTPUT
	' GetVMol - Molovy objem
		GetVMol = VOmega * (5.7 + 3 * T / CRT.TC(CompPos))
	End Function
	'===========================================================================
	Public Function GetDeltaCS(CompPos As Integer, Vomega As Double, ByRef Hvapor25 As Double) As Double
	'INPUT
	'CompPos-Pozice slozky
	'Vomega-V_Omega
	'Hvapor25-Vaporizacni entalpie pri 25 stupnich Celsia
	'OUTPUT GetDeltaCS - "delta CS" of the Chao-Seader model
		Dim DeltaCS As Double, IgnoreResult As Double, PomRESH_Er As Double
		Dim t As Double, pomDHvap_Er As Double, pomV_Om As Double
		Dim Tpom As Double = 298.15

		' Hvapor25 is by reference. When it is zero it is computed from IsEnthIGas at 298.15 and
		' scaled by MW, and the caller sees the new value.
		If IsEQZero(Hvapor25) Then                            'Parameter Hvapor25 does not exist
			If Not IsEnthIGas(CompPos, Tpom, CRT, THP, PomRESH_Er, Hvapor25, IgnoreResult) Then GoTo Error_GetDeltaCS	'...so we calculated it
			Hvapor25 = Hvapor25 * CRT.MW(CompPos)
		End If

		If IsEQZero(Hvapor25) Then
			' DeltaCS = neni
		Else
			pomV_Om = GetVMol(CompPos, Vomega, Tpom) / 1000.0
			If IsEQZero(pomV_Om) Then GoTo Error_GetDeltaCS
			' δ² = (ΔHvap − R·T)/V, with V from GetVMol divided by 1000. A negative result or a
			' zero volume jumps to the exit with δ left at 0.
			pomDHvap_Er = (Hvapor25 - G_R * Tpom) / pomV_Om
			If IsLTZero(pomDHvap_Er) Then GoTo Error_GetDeltaCS
			pomDHvap_Er = pomDHvap_Er / 1000000.0                                             'J/m^3 --> MJ/m^3
			pomDHvap_Er = RecalcH("J", "CAL", pomDHvap_Er)
			t = pomDHvap_Er ^ 0.5
			DeltaCS = t
		End If

Error_GetDeltaCS:
        GetDeltaCS = DeltaCS

	End Function
	'===========================================================================
	Public Function GetVaporH25(CompPos As Integer, Vomega As Double, DeltaCS As Double) As Double
	'INPUT
	'CompPos - Pozice slozky
	'Vomega - V_Omega
	'DeltaCS - DeltaCS
	'OUTPUT GetVaporH25
		Dim VapH As Double, Vmol As Double
		Dim Temperature As Double = 298.15

	    ' This is the inverse of GetDeltaCS: ΔHvap = δ²·V + R·T at 298.15, with the same unit
	    ' steps reversed.
	    VapH = DeltaCS ^ 2
		VapH = RecalcH("CAL", "J", VapH) * 1000000.0
		Vmol = GetVMol(CompPos, Vomega, Temperature) / 1000
        GetVaporH25 = VapH * Vmol + G_R * Temperature
	End Function
	'===========================================================================
	Public Function GetOneCompBoilPoint(StrmPos As Integer, Pin As Double, ByRef ErrNum As Integer) As Double
	'INPUT
	'Pin - Pressure [Pa]
	'OUTPUT
	'GetOneCompBoilPoint - Boil Temperature [K]
		Dim Hvapor_25 As Double = 0
		Dim BoilTemp As Double = 0

	'Kontrola zda neni velicina vice slozkova
		If BDT.C.n > 1 Then
			GetOneCompBoilPoint = 0
		Else
			Call ProvideApi(ErrNum)
			If Not ErrNum = 0 Then
				GetOneCompBoilPoint = 0
			Else
				Dim ApiPom As New M02_Declar.TypeAPI
				Call DissolveMixtureAPI(StrmPos, ApiPom)
				Api = ApiPom

				Dim Position As Integer = 1
				Dim ABPtpom As Double = Api.MeABP(1)
				Dim Qpom As Double = 0
				Dim IgnoreResult As Double = 0
				' The enthalpy comes from IsEnthIGas at the average boiling point when that
				' succeeds. Otherwise it comes from the stream's H25 or from GetVaporH25. The
				' divide and multiply by MW leave the fallback value unchanged.
				If Not IsEnthIGas(Position, ABPtpom, CRT, THP, Qpom, Hvapor_25, IgnoreResult) Then
					If IsNonZero(L_CS.H25(1)) Then
						Hvapor_25 = L_CS.H25(1)
					ElseIf IsNonZero(L_CS.VOm(1)) And IsNonZero(L_CS.DelCS(1)) Then
						Hvapor_25 = GetVaporH25(1, L_CS.VOm(1), L_CS.DelCS(1))
					Else
						ErrNum = CE.ErrNum
						Exit Function
					End If
					Hvapor_25 = Hvapor_25 / CRT.MW(1)
				End If

				Hvapor_25 = Hvapor_25 * CRT.MW(1)

				' RecalcBoilingPoint moves from the average boiling point to the requested
				' pressure using the enthalpy found above.
				BoilTemp = RecalcBoilingPoint(Api.MeABP(1), Hvapor_25, Pin)
				GetOneCompBoilPoint = BoilTemp
			End If
		End If
	End Function
#End Region
    '===========================================================================
	Public Sub CopyStructures(ByRef BDT1 As TypeBDT, ByRef CRT1 As TypeCRT, ByRef THP1 As TypeTHP, ByRef CRT1mix() As TypeCRT, ByRef THP1mix() As TypeTHP,
	ByRef BDT2 As TypeBDT, ByRef CRT2 As TypeCRT, ByRef THP2 As TypeTHP, ByRef CRT2mix() As TypeCRT, ByRef THP2mix() As TypeTHP)
	'Prenese BDT1,CRT1,THP1,CRT1mix(),THP1mix() do BDT2,CRT2,THP2,CRT2mix(),THP2mix().
	'===========================================================================
		BDT2 = CloneObj(BDT1)
		CRT2 = CloneObj(CRT1)
		THP2 = CloneObj(THP1)
		Dim n As Integer = UBound(CRT1.CName)

		' The mix arrays are resized to the upper bound of CRT1.CName and THP1.CName. The source
		' mix arrays must have at least that many entries.
		ReDim CRT2mix(n)
		For i As Integer = 0 To n
			CRT2mix(i) = CloneObj(CRT1mix(i))
		Next

		n = UBound(THP1.CName)
		ReDim THP2mix(n)
		For i As Integer = 0 To n
			THP2mix(i) = CloneObj(THP1mix(i))
		Next
	End Sub
'==========================================================================

    '===========================================================================
    Public Sub ProvideWilsonForStream(ByVal StrmPos As Integer, ByVal T As Double, ByVal P As Double, ByRef Wilson As TWilson)
    '===========================================================================
        ' Lambda(i, j) of the stream's components from the task's pairs (L12 for ID1-ID2, L21 for
        ' ID2-ID1); of several rows for one pair the one measured nearest to T, then P, is taken.
        ' Pairs without a row keep 1 (ideal), as ProvideChaoSeadForStream keeps its defaults.
        Wilson.Known = False
        Wilson.Missing = True
        ReDim Wilson.Lambda(BDT.C.n, BDT.C.n)

        Dim I As Integer, J As Integer, K As Integer, Best As Integer
        Dim Dist As Double, BestDist As Double
        For I = 1 To BDT.C.n
            For J = 1 To BDT.C.n
                Wilson.Lambda(I, J) = 1.0
            Next J
        Next I

        If Wilson.n = 0 Then Exit Sub

        Wilson.Missing = False
        For I = 1 To BDT.C.n
            For J = I + 1 To BDT.C.n
                Best = 0
                BestDist = Double.MaxValue
                For K = 1 To Wilson.n
                    If (Wilson.Nm1(K) = BDT.C.DtbID(I) And Wilson.Nm2(K) = BDT.C.DtbID(J)) Or
                       (Wilson.Nm1(K) = BDT.C.DtbID(J) And Wilson.Nm2(K) = BDT.C.DtbID(I)) Then
                        ' T dominates the distance, and the pressure gap is weighted by 1e-6. For
                        ' example, 1 K weighs the same as 1e6 Pa, so rows with the placeholder
                        ' value lose.
                        Dist = Math.Abs(Wilson.T(K) - T) + Math.Abs(Wilson.P(K) - P) * 0.000001
                        If Best = 0 Or Dist < BestDist Then Best = K : BestDist = Dist
                    End If
                Next K
                If Best > 0 Then
                    If Wilson.Nm1(Best) = BDT.C.DtbID(I) Then
                        Wilson.Lambda(I, J) = Wilson.L12(Best)
                        Wilson.Lambda(J, I) = Wilson.L21(Best)
                    Else
                        Wilson.Lambda(I, J) = Wilson.L21(Best)
                        Wilson.Lambda(J, I) = Wilson.L12(Best)
                    End If
                    Wilson.Known = True
                    ' A zero Lambda for a matched pair marks the data as incomplete, which makes
                    ' InitFeed stop with code 9.
                    If IsEQZero(Wilson.Lambda(I, J)) Or IsEQZero(Wilson.Lambda(J, I)) Then Wilson.Missing = True
                End If
            Next J
        Next I
    End Sub
End Module
End Namespace
