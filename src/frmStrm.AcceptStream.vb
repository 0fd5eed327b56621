' Drives the stream editing form. The SetStream routines show, hide and enable controls for the
' chosen stream type, and AcceptStrm copies the edited controls and grid buffers back into the
' shared BDT arrays for the stream at PAR.VarIdx. SetStreamHy and SetStreamSt both call
' SetWaterItems and MoveCombosAndUnits, and SetStreamHy also switches on the pipe and pump items
' through ViewHyItems. SetStream_Depend loads the master link into L_DependStrm and L_MasterStrm,
' which AcceptStrm compares with L_DependStrmOld and L_MasterStrmOld to keep MS and NDS in step.
Namespace Torlafen.Net
Partial Public Class frmStrm
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Lays out the form for a hydraulic stream: shows the concentration grid and the density,
	''' viscosity and model frames, hides the particle diameter controls, and ends by placing the
	''' combos and applying the mixture.
	''' </summary>
	Public Sub SetStreamHy()
		chkReduct.Visible = True

		'Hydraulic streams are allowed only in case of more than 1 stream
		'and more than 1 component
		chkDepend.Visible = (BDT.Strm.n > 1 And BDT.C.n > 1)
		lblCVal.Visible = True
		lblCVal1.Visible = True
		' The two basis combos are shown for every balance basis except Prs.
		cboCBase.Visible = (BDT.BalBas <> EnuBalBas.Prs)
		cboMBase.Visible = (BDT.BalBas <> EnuBalBas.Prs)
		' The master label and button follow the dependence check box, so they appear only for a
		' stream already marked dependent.
		lblMaster.Visible = (chkDepend.CheckState = CheckState.Checked)
		cmdMaster.Visible = (chkDepend.CheckState = CheckState.Checked)

		grdConc.Visible = True
		chkDiam.Visible = False
		lblDiam.Visible = False
		lblDiam1.Visible = False
		txtDiam.Visible = False

		lblCSum1.Visible = (BDT.C.n > 1)
		lblCSum2.Visible = (BDT.C.n > 1)

		SetWaterItems()

		fraDens.Visible = True
		fraVisc.Visible = True
		fraModel.Visible = True

		ViewHyItems(True)

		lblMVal.Text = Msg(118, -1)
		If cboMBase.SelectedIndex > -1 Then
			' Both units come from the selected stream type: the True call fills the displayed
			' text and the False call fills the Tag.
			lblMVal1.Text = GetStreamUnit("MF", CInt(CType(cboStrmType.SelectedItem, clsItemMembers).Value), True)
			lblMVal1.Tag = GetStreamUnit("MF", CInt(CType(cboStrmType.SelectedItem, clsItemMembers).Value), False)
		End If

		' The pipe and pump grids are editable only when the selected position of the type combo
		' equals StrmTp.Hyd.
		grdPipe.Enabled = (cboStrmType.SelectedIndex = StrmTp.Hyd)
		grdPump.Enabled = (cboStrmType.SelectedIndex = StrmTp.Hyd)

		MoveCombosAndUnits()

		ApplyMixture()
	End Sub

	''' <summary>
	''' Lays out a stock stream by starting from the material layout, then hiding the diameter
	''' controls and relabelling the flow field.
	''' </summary>
	Public Sub SetStreamSt()
		ResizeStrapAndDiam(1)
		SetStreamMat()

		chkDiam.Visible = False
		lblDiam.Visible = False
		lblDiam1.Visible = False
		txtDiam.Visible = False

		SetWaterItems()

		SetTooltipText(chkDens, Msg(1745, -1), True)

		lblMVal.Text = Msg(1764, -1)
		If cboMBase.SelectedIndex > -1 Then
			' Only the label text is refreshed here, with the "M" unit kind; the Tag keeps
			' whatever it held before.
			lblMVal1.Text = GetStreamUnit("M", CInt(CType(cboStrmType.SelectedItem, clsItemMembers).Value), True)
		End If

		MoveCombosAndUnits()
	End Sub

	''' <summary>
	''' One switch for all pipe and pump controls, so the hydraulic items appear or disappear
	''' together.
	''' </summary>
	Public Sub ViewHyItems(ByVal Bool As Boolean)
		lblPipe.Visible = Bool
		lblPump.Visible = Bool
		lblPump1.Visible = Bool
		lblPump2.Visible = Bool
		lblPump3.Visible = Bool
		grdPipe.Visible = Bool
		grdPump.Visible = Bool
	End Sub

	Public Sub SetWaterItems()
		Dim bAnyWater As Boolean
		Dim bWaterSteam As Boolean
		Dim L_AnyWater As Integer
		Dim L_ConcBas As Integer
		Select Case CInt(CType(cboStrmType.SelectedItem, clsItemMembers).Value)
			Case StrmTp.Enc
				bWaterSteam = False
				bAnyWater = False
			Case Else
				bWaterSteam = True
				L_AnyWater = GetAnyWaterPos()
				L_ConcBas = CInt(CType(cboCBase.SelectedItem, clsItemMembers).Value)
				' Water options are enabled only for basis 10 or 11 with a water component
				' present. For example, basis 10 with water at position 3 enables them, but basis
				' 12 or basis 5 does not. A GetAnyWaterPos result of 0 also leaves them disabled.
				bAnyWater = (L_ConcBas >= 10)
				bAnyWater = bAnyWater And (L_AnyWater > 0)
				bAnyWater = bAnyWater And (CInt(CType(cboCBase.SelectedItem, clsItemMembers).Value) <> 12)
		End Select

		' Steam is offered only for non-stock streams, while the water controls stay visible for
		' every non-energy stream; energy streams hide them all.
		chkSteam.Visible = (bWaterSteam And (BDT.StS(PAR.VarIdx) = 0))
		chkWater.Visible = bWaterSteam
		lblWater.Visible = bWaterSteam
		txtWater.Visible = bWaterSteam
		cmdWater.Visible = bWaterSteam

		chkSteam.Enabled = (bWaterSteam And bAnyWater)
		chkWater.Enabled = (bWaterSteam And bAnyWater)
		' The label, text box and button copy the water check box's enabled state, so all three
		' are enabled together.
		lblWater.Enabled = chkWater.Enabled
		txtWater.Enabled = chkWater.Enabled
		cmdWater.Enabled = chkWater.Enabled

		optDens1.Visible = (BDT.StS(PAR.VarIdx) = 0)
		txtDens1.Visible = (BDT.StS(PAR.VarIdx) = 0)
		cmdDens1.Visible = (BDT.StS(PAR.VarIdx) = 0)
	End Sub

	''' <summary>
	''' Energy streams, and data with fewer than two streams or two components, never show the
	''' dependence controls.
	''' </summary>
	Public Sub SetStream_Depend()
		' IgnoreClick stays True while CheckState is set from the data and is cleared before
		' ApplyMixture runs.
		IgnoreClick = True
		If BDT.EnS(PAR.VarIdx) = 1 Then
			chkDepend.Visible = False
			lblMaster.Visible = False
			cmdMaster.Visible = False
		ElseIf BDT.Strm.n < 2 Or BDT.C.n < 2 Then
			chkDepend.Visible = False
			lblMaster.Visible = False
			cmdMaster.Visible = False
		Else
			' A stream whose master index equals its own index is independent; L_MasterStrm 0
			' records that no master is chosen.
			If BDT.MS(PAR.VarIdx) = PAR.VarIdx Then
				chkDepend.CheckState = CheckState.Unchecked
				chkDepend.Visible = True
				lblMaster.Visible = False
				cmdMaster.Visible = False
				L_DependStrm = False
				L_MasterStrm = 0
			Else
				L_DependStrm = True
				L_MasterStrm = BDT.MS(PAR.VarIdx)
				lblMaster.Text = BDT.Strm.ID(BDT.MS(PAR.VarIdx))
				chkDepend.CheckState = CheckState.Checked
				chkDepend.Visible = True
				lblMaster.Visible = True
				cmdMaster.Visible = True
			End If
		End If
		IgnoreClick = False
		ApplyMixture()
	End Sub

	''' <summary>
	''' Writes the form's edits for stream PAR.VarIdx into BDT. The order is: dependence counts,
	''' then type flags, component values and pipe data. Every property reference is then zeroed and
	''' rebuilt from the checked controls, and the totals are recounted last.
	''' </summary>
	Public Sub AcceptStrm()
		Dim L_MixTop As Integer
		Dim i As Integer
		Dim bType As Integer
		Dim StrmType As Integer
		Dim L_Temp As Integer
		Dim L_BaseDens As Integer
		Dim L_ConcBas As Integer
		Dim L_SPres As Integer
		Dim L_SWetn As Integer
		Dim L_WaterType As Integer
		Dim Model As String
		Dim L_ModelStr As String(,)
		Dim MyTemp As Double
		Dim MyErr As Double

		MyTemp = BDT.Strm.InV(PAR.VarIdx)
		MyErr = BDT.Strm.MErr(PAR.VarIdx)

		If Str(CSng(MyTemp)) <> Str(CSng(BDT.Strm.InV(PAR.VarIdx))) Then
			BDT.Strm.InV(PAR.VarIdx) = MyTemp
		End If
		If Str(CSng(MyErr)) <> Str(CSng(BDT.Strm.MErr(PAR.VarIdx))) Then
			BDT.Strm.MErr(PAR.VarIdx) = MyErr
		End If

		' MS holds each stream's master (itself when independent) and NDS counts dependents per
		' master. For example, stream 4 moving from master 2 to master 5 gives MS(4)=5, raises
		' NDS(5) by one and lowers NDS(2) by one.
		If L_DependStrm And L_DependStrmOld Then		'depending before and now
			If L_MasterStrm <> L_MasterStrmOld Then
				BDT.MS(PAR.VarIdx) = L_MasterStrm
				BDT.NDS(L_MasterStrm) = BDT.NDS(L_MasterStrm) + 1
				BDT.NDS(L_MasterStrmOld) = BDT.NDS(L_MasterStrmOld) - 1
			End If
		ElseIf L_DependStrm Then							'depending
			BDT.MS(PAR.VarIdx) = L_MasterStrm
			BDT.NDS(L_MasterStrm) = BDT.NDS(L_MasterStrm) + 1
		ElseIf L_DependStrmOld Then						'independent
			BDT.NDS(BDT.MS(PAR.VarIdx)) = BDT.NDS(BDT.MS(PAR.VarIdx)) - 1
			BDT.MS(PAR.VarIdx) = PAR.VarIdx
		End If

		If cboStrmType.SelectedIndex > -1 Then
			StrmType = CInt(CType(cboStrmType.SelectedItem, clsItemMembers).Value)
		End If

		' Check boxes that do not apply to the type are cleared, so the later reads of chkDiam,
		' chkDens and chkVisc store nothing for them.
		Select Case StrmType
			Case StrmTp.Mat
				chkVisc.CheckState = CheckState.Unchecked
			Case StrmTp.Enc  'Energy
				chkDiam.CheckState = CheckState.Unchecked
				chkDens.CheckState = CheckState.Unchecked
				chkVisc.CheckState = CheckState.Unchecked
			Case StrmTp.Hyd  'Hydraulic
				chkDiam.CheckState = CheckState.Unchecked
			Case StrmTp.Sto  'Stock
				chkDiam.CheckState = CheckState.Unchecked
				chkDens.CheckState = CheckState.Unchecked
				chkVisc.CheckState = CheckState.Unchecked
		End Select

		BDT.EnS(PAR.VarIdx) = 0
		BDT.HyS(PAR.VarIdx) = 0
		BDT.StS(PAR.VarIdx) = 0

		If StrmType = StrmTp.Enc Then	'Energy stream
			BDT.EnS(PAR.VarIdx) = 1
			' An energy stream cannot stay dependent: its old master loses one dependent and the
			' stream becomes its own master.
			If BDT.MS(PAR.VarIdx) <> PAR.VarIdx Then
				BDT.NDS(BDT.MS(PAR.VarIdx)) = BDT.NDS(BDT.MS(PAR.VarIdx)) - 1
				BDT.MS(PAR.VarIdx) = PAR.VarIdx
			End If
			For i = 1 To BDT.C.n   		'All component wise (concentrations) variables are set to zero/missing value
				BDT.C.Tp(PAR.VarIdx, i) = ""
				BDT.C.InV(PAR.VarIdx, i) = 0
				BDT.C.MErr(PAR.VarIdx, i) = 0
				BDT.C.AbsErr(PAR.VarIdx, i) = 0
				BDT.C.ImpRef(PAR.VarIdx, i) = ""
				BDT.C.ExpTag(PAR.VarIdx, i) = ""
				BDT.C.OrigSet(PAR.VarIdx, i) = ""
				BDT.C.Comm(PAR.VarIdx, i) = ""
			Next
		ElseIf (BDT.MS(PAR.VarIdx) = PAR.VarIdx) And (BDT.C.n > 1) Then		'Not an energy stream
			For i = 1 To BDT.C.n   	'All component wise (concentrations) variables are also set
				BDT.C.Tp(PAR.VarIdx, i) = Conc2D(i - 1, 2)
				If Not IsAppDbl(Conc2D(i - 1, 3), BDT.C.InV(PAR.VarIdx, i)) Then
					BDT.C.InV(PAR.VarIdx, i) = 0
				End If
				BDT.C.MErr(PAR.VarIdx, i) = GetErrVal(BDT.C.Tp(PAR.VarIdx, i), Conc2D(i - 1, 4))
				BDT.PrepC(PAR.VarIdx, i).UDE = 0
				If Trim(Conc2D(i - 1, 5)) <> "" Then
					BDT.PrepC(PAR.VarIdx, i).UDE = GetVarPos("UE", Conc2D(i - 1, 5), "")
				End If
			Next
		ElseIf BDT.C.n > 1 Then		'Not an energy stream (and dependent from an other stream)
			For i = 1 To BDT.C.n   	'All component wise (concentrations) variables are set to zero/missing value
				BDT.C.Tp(PAR.VarIdx, i) = ""
				BDT.C.InV(PAR.VarIdx, i) = 0
				BDT.C.MErr(PAR.VarIdx, i) = 0
				BDT.C.AbsErr(PAR.VarIdx, i) = 0
				BDT.C.ImpRef(PAR.VarIdx, i) = ""
				BDT.C.ExpTag(PAR.VarIdx, i) = ""
				BDT.C.OrigSet(PAR.VarIdx, i) = ""
				BDT.C.Comm(PAR.VarIdx, i) = ""
			Next
		End If
		If StrmType = StrmTp.Hyd Then
			BDT.HyS(PAR.VarIdx) = 1
			' Row 0 of Pipe2D holds two numbers, zeroed when rejected, and three IDs that are
			' turned into indexes into the Eps and T lists.
			If Not IsAppDbl(Pipe2D(0, 0), BDT.LPipe(PAR.VarIdx)) Then
				BDT.LPipe(PAR.VarIdx) = 0
			End If
			If Not IsAppDbl(Pipe2D(0, 1), BDT.DPipe(PAR.VarIdx)) Then
				BDT.DPipe(PAR.VarIdx) = 0
			End If
			BDT.EpsPipe(PAR.VarIdx) = GetVectorIdx(1, Pipe2D(0, 2), BDT.Eps.ID)
			BDT.T1Pipe(PAR.VarIdx) = GetVectorIdx(1, Pipe2D(0, 3), BDT.T.ID)
			BDT.T2Pipe(PAR.VarIdx) = GetVectorIdx(1, Pipe2D(0, 4), BDT.T.ID)
			BDT.NPump(PAR.VarIdx) = CInt(Val(Pump2D(0, 0)))
			' Pump grid column i maps to PPump entry i-1, because column 0 holds the pump count.
			For i = 1 To grdPump.Columns.Count - 1
				If Not (IsAppDbl(Pump2D(0, i), BDT.PPump(PAR.VarIdx, i - 1))) Then
					BDT.PPump(PAR.VarIdx, i - 1) = 0
				End If
			Next
			' The check state is stored as its integer value: 0 when unchecked, 1 when checked.
			BDT.PRPipe(PAR.VarIdx) = CInt(chkReduct.CheckState)
		Else
			BDT.LPipe(PAR.VarIdx) = 0
			BDT.DPipe(PAR.VarIdx) = 0
			BDT.EpsPipe(PAR.VarIdx) = 0
			BDT.T1Pipe(PAR.VarIdx) = 0
			BDT.T2Pipe(PAR.VarIdx) = 0
			BDT.NPump(PAR.VarIdx) = 0
			BDT.PPump(PAR.VarIdx, 0) = 0
			BDT.PPump(PAR.VarIdx, 1) = 0
			BDT.PPump(PAR.VarIdx, 2) = 0
			BDT.PPump(PAR.VarIdx, 3) = 0
			BDT.PRPipe(PAR.VarIdx) = 0
		End If
		If StrmType = StrmTp.Sto Then
			BDT.StS(PAR.VarIdx) = 1
		End If

		'These compositions are set to zero
		BDT.SModel(PAR.VarIdx).Var = 0
		' Along with SModel above, every property reference is zeroed before being rebuilt, so an
		' option left unchecked in the form ends as 0.
		BDT.sTemp(PAR.VarIdx).Var = 0
		BDT.SPres(PAR.VarIdx).Var = 0
		BDT.SWetn(PAR.VarIdx).Var = 0
		BDT.PrepS(PAR.VarIdx).UDE = 0

		BDT.SDiam(PAR.VarIdx).Val = 0

		BDT.SDens(PAR.VarIdx).Var = 0
		BDT.SDens(PAR.VarIdx).UDE = 0

		BDT.SVisc(PAR.VarIdx).Var = 0
		BDT.SVisc(PAR.VarIdx).UDE = 0

		BDT.SWater(PAR.VarIdx) = 0
		BDT.SSteam(PAR.VarIdx) = ""

		' Column 5 of the rate buffer may name a user equation for the stream, stored as its "UE"
		' position.
		If Rate2D(0, 5) <> "" Then
			BDT.PrepS(PAR.VarIdx).UDE = GetVarPos("UE", Rate2D(0, 5), "")
		End If

		' A diameter is kept only for streams that are neither hydraulic nor energy, and Val
		' stores 0 for non-numeric text.
		If BDT.HyS(PAR.VarIdx) = 0 Then				'Not a hydraulic stream
			If BDT.EnS(PAR.VarIdx) = 0 Then			'Not an energy stream
				If chkDiam.CheckState = CheckState.Checked Then
					BDT.SDiam(PAR.VarIdx).Val = Val(txtDiam.Text)
				End If
			End If
		End If

		' Trimming and upper-casing gives the lookups and Like patterns one spelling: " h2o(t,x)"
		' becomes "H2O(T,X)".
		Model = UCase(Trim(txtModel0.Text))

		L_MixTop = 0
		L_Temp = 0
		L_SPres = 0
		L_SWetn = 0
		L_WaterType = 0

		If cboCBase.SelectedIndex > -1 Then
			L_ConcBas = CInt(CType(cboCBase.SelectedItem, clsItemMembers).Value)
		End If

		'If models are checked in the form, the string (Model), temperature, pressure
		'and wetness are read here :
		If chkModel.CheckState = CheckState.Checked Then
			If Model <> "" Then
				FillModelArray(L_ModelStr)
				' The array index is shifted by one, so the model at index 0 is stored as 1 and
				' L_MixTop 0 still means no model.
				L_MixTop = 1 + GetArrayIdx(0, Model, L_ModelStr, 0)
			End If
			' These are indexes into the T, P and X ID lists; they stay 0 when the model box is
			' unchecked or a field is blank.
			If Trim(txtModel1.Text) <> "" Then L_Temp = GetVectorIdx(1, txtModel1.Text, BDT.T.ID)
			If Trim(txtModel2.Text) <> "" Then L_SPres = GetVectorIdx(1, txtModel2.Text, BDT.P.ID)
			If Trim(txtModel3.Text) <> "" Then L_SWetn = GetVectorIdx(1, txtModel3.Text, BDT.X.ID)
		End If

		'Also if steam or water is chekced its index from list of available water avriants is read  : 
		If (chkWater.CheckState = CheckState.Checked And chkWater.Enabled = True) Then
			If Trim(txtWater.Text) <> "" Then L_WaterType = GetVectorIdx(1, txtWater.Text, BDT.X.ID)
		End If

		If cboMBase.SelectedIndex > -1 Then
			L_BaseDens = CInt(CType(cboMBase.SelectedItem, clsItemMembers).Value)
		End If

		If BDT.EnS(PAR.VarIdx) = 0 Then		'for all not energy streams

			' For a water, steam or wetness basis, the state variables are stored here only when
			' no model is chosen and the stream is neither hydraulic nor given a positive
			' diameter.
			Select Case L_ConcBas
				Case 10, 11, 12		'Water, steam or wetness fraction is set as basis
					Select Case True
						Case L_MixTop = 0 'No model is set
							If StrmType = StrmTp.Hyd Then
								'Only for liquid streams -
								'- Temperature, - pressure and - vapour fraction can be constant
							ElseIf Val(txtDiam.Text) > 0 Then
								'in case particle diameter is set abroe zero
							Else
								'if any other options are set, temperature, pressure and wetness
								'percentage will be set accordingly to the active tab sheet
								BDT.sTemp(PAR.VarIdx).Var = L_Temp
								BDT.SPres(PAR.VarIdx).Var = L_SPres
								BDT.SWetn(PAR.VarIdx).Var = L_SWetn
							End If
						Case Else
					End Select
				Case Else					'Not water or steam
					Select Case L_BaseDens
						Case 3
					End Select
			End Select

			If chkModel.CheckState = CheckState.Checked Then
				BDT.SModel(PAR.VarIdx).Var = L_MixTop             	'A model is used, check which one
			End If

			' Water takes precedence: the steam marker "S" is stored only when the water option is
			' not in effect.
			If chkWater.CheckState = CheckState.Checked And chkWater.Enabled = True Then  'Water is checked
				BDT.SWater(PAR.VarIdx) = L_WaterType				'and its type is set
			ElseIf chkSteam.CheckState = CheckState.Checked And chkSteam.Enabled = True Then
				'No water type is set, if only steam is cheched - then the
				'only steam variable is set to be non zero
				BDT.SSteam(PAR.VarIdx) = "S"
			End If
		End If

		' Energy streams skip density. Otherwise, the first option stores a variable position
		' ("V") and the second a user equation position ("UE").
		If BDT.EnS(PAR.VarIdx) = 1 Then
		ElseIf chkDens.CheckState = CheckState.Checked Then
			If optDens0.Checked = True Then
				bType = 0
				BDT.SDens(PAR.VarIdx).Var = _
				GetVarPos("V", txtDens0.Text, "")
			ElseIf optDens1.Checked = True Then
				bType = 1
				BDT.SDens(PAR.VarIdx).UDE = _
				GetVarPos("UE", txtDens1.Text, "")
			End If
		End If
		' Viscosity is stored only for hydraulic streams; other streams jump to Cont3 with SVisc
		' left at 0.
		If BDT.EnS(PAR.VarIdx) = 1 Then
		ElseIf BDT.HyS(PAR.VarIdx) = 0 Then
			GoTo Cont3
		ElseIf chkVisc.CheckState = CheckState.Checked Then
			If optVisc0.Checked = True Then
				bType = 0
				BDT.SVisc(PAR.VarIdx).Var = _
				GetVarPos("V", txtVisc0.Text, "")
			ElseIf optVisc1.Checked = True Then
				bType = 1
				BDT.SVisc(PAR.VarIdx).UDE = _
				GetVarPos("UE", txtVisc1.Text, "")
			End If
		End If
Cont3:

		' Non-empty model text overrides the basis block above, using the values read earlier (0
		' when chkModel is unchecked). Like's ? matches one character. A model not of form
		' H2O(?,X) stores temperature and pressure, plus wetness for bases of 10 or more. H2O(T,X)
		' stores temperature and wetness, and any other H2O(?,X), such as H2O(P,X), stores
		' pressure and wetness.
		If txtModel0.Text <> "" Then
			Select Case True
				Case StrmType = StrmTp.Hyd
				Case Not (Model Like "H2O(?,X)")
					BDT.sTemp(PAR.VarIdx).Var = L_Temp
					BDT.SPres(PAR.VarIdx).Var = L_SPres
					If L_ConcBas >= 10 Then
						BDT.SWetn(PAR.VarIdx).Var = L_SWetn
					End If
				Case Model Like "H2O(T,X)"
					BDT.sTemp(PAR.VarIdx).Var = L_Temp
					BDT.SWetn(PAR.VarIdx).Var = L_SWetn
				Case Else
					BDT.SPres(PAR.VarIdx).Var = L_SPres
					BDT.SWetn(PAR.VarIdx).Var = L_SWetn
			End Select
		End If

		' The flow basis is stored whenever one is chosen, but the concentration basis only for
		' independent non-energy streams.
		If cboMBase.SelectedIndex > -1 Then BDT.FlowBas(PAR.VarIdx) = L_BaseDens
		If cboCBase.SelectedIndex > -1 Then
			If BDT.MS(PAR.VarIdx) = PAR.VarIdx And BDT.EnS(PAR.VarIdx) = 0 Then
				BDT.ConcBas(PAR.VarIdx) = L_ConcBas
				' With a basis of 10 or more, the water and steam components are forced to value 0
				' with type ValTP.f, overriding what the component loop stored.
				If L_ConcBas >= 10 Then
					Dim L_WaterPos As Integer
					L_WaterPos = GetWaterPos()
					If L_WaterPos > 0 Then
						BDT.C.InV(PAR.VarIdx, L_WaterPos) = 0
						BDT.C.Tp(PAR.VarIdx, L_WaterPos) = ValTP.f
					End If

					L_WaterPos = GetSteamPos()
					If L_WaterPos > 0 Then
						BDT.C.InV(PAR.VarIdx, L_WaterPos) = 0
						BDT.C.Tp(PAR.VarIdx, L_WaterPos) = ValTP.f
					End If
				End If

			End If
		End If
		' Clearing first means unchecking the box removes the comment.
		BDT.Strm.Comm(PAR.VarIdx) = ""
		If chkComment.CheckState = CheckState.Checked Then
			BDT.Strm.Comm(PAR.VarIdx) = Trim(txtComment.Text)
		End If
		' Recounting after the flags are set lets the totals reflect this stream's new type.
		BDT.nHyS = HydraulicStreamsCount()
		BDT.nEnS = EnergyStreamsCount()
		BDT.nStS = StockStreamsCount(True)
	End Sub
End Class
End Namespace
