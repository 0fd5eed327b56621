' Handles the form's menu commands for accessory dialogs, display and unit options, solver actions
' and history export, each choosing its action by menu index in a Select Case. They share global
' task state: the working task BDT and solver settings SLV, the saved baselines BDT_Prev and
' GUI_Prev, the history copy BDT_Hist, and the TSK.TaskChanged flag recomputed from those
' baselines. Risky edits follow one pattern: take a deep copy with CloneObj, run a dialog or
' operation, then restore the copy on cancel or rollback. Solver_Click first runs a gate that
' checks and saves a changed task, and only then dispatches the chosen command.
Imports Torlafen.Net.M02_Declar
Imports Torlafen.Net.M03_Declar2
Imports Torlafen.Net.M05_Common
Imports Torlafen.Net.M06_Common2
Imports Torlafen.Net.M07_Common3
Imports Torlafen.Net.M08_System
Imports Torlafen.Net.M11_DESC2
Imports Torlafen.Net.M12_Forms
Imports Torlafen.Net.M13_Files
Imports Torlafen.Net.M14_GOTO
Imports Torlafen.Net.M16_Files2
Imports Torlafen.Net.M19_Draw
Imports Torlafen.Net.M33_Tests
Imports Torlafen.Net.M38_Units
Imports Torlafen.Net.M54_Import
Imports Torlafen.Net.M59_Variant
Imports Torlafen.Net.M62_Solver
Imports Torlafen.Net.M64_Solver2
Imports Torlafen.Net.M82_Libra
Imports Torlafen.Net.M84_Libra2

Namespace Torlafen.Net
Partial Public Class frmGUI
	Inherits System.Windows.Forms.Form

#Region " Accessories "
	''' <summary>
	''' The Def* and DefAuxiliaries results are ignored. After any index, TaskChanged is recomputed
	''' against the BDT_Prev/GUI_Prev baseline. Indices 8 to 10 do nothing but that recompute.
	''' </summary>
	Private Sub Accessories_Click(ByVal Index As Integer)
		Select Case Index
			Case 0
				If DefCompounds() Then
				End If
				EnableFlowsheetParams()
			Case 1 'Reactions &Material    
				' Leaving here also skips the TaskChanged recompute at the end of the method.
				If IsVarUnknown("C") Then
					Exit Sub
				End If
				If DefReactions() Then
				End If
			Case 2 'Functions
				If DefFunctions() Then
				End If
			Case 3 'Kinetic parameters
				If DefAuxiliaries("T") Then
				End If
				' Indices 3 to 5 uncheck the flowsheet parameters, while index 0 enables them
				' instead.
				UncheckFlowsheetParams()
			Case 4 'Energy
				If DefAuxiliaries("P") Then
				End If
				UncheckFlowsheetParams()
			Case 5 'Auxiliaries
				If DefAuxiliaries("X") Then
				End If
				UncheckFlowsheetParams()
			Case 6 'Errors
				If DefAuxiliaries("EPS") Then
				End If
			Case 7 'Variant case
				If DefAuxiliaries("V") Then
				End If
			Case 8 'Steam Table             
			Case 9 'Flowsheet frames               
			Case 10 'About 
			Case 11 'Steam at Saturation                
				Dim Demo As New frmH2O
				Dim Res As DialogResult = Demo.ShowDialog()
		End Select
		TSK.TaskChanged = IsTaskChanged(BDT_Prev, GUI_Prev)
	End Sub

	''' <summary>
	''' Index is stored in the shared Par.TabIdx before the frmUDE dialog opens. The dialog's result
	''' is not used.
	''' </summary>
	Public Sub AccessoriesUE_Click(ByVal Index As Integer)
		Par.TabIdx = Index
		Dim Res As DialogResult
		Dim Dlg As New frmUDE
		Res = Dlg.ShowDialog()
	End Sub
#End Region

#Region " Options "
	Private Sub Options_Click(ByVal Index As Integer)
		Dim AtmP As Double, Txt1 As String, Txt3 As String, Txt2 As String, Iter1 As Integer
		Dim H As New TypeBDT
		Dim Sl As New TypeSLV
		Select Case Index
			Case 0 'Language Selected  

				Dim Res As DialogResult = frmLang.ShowDialog()

			Case 1 'Computation Limits 

				' The task's bare name is placed in Par.TabTag before the limits and font dialogs
				' open.
				Par.TabTag = WRK.JustName
				Dim D As New frmLimits
				Dim Res As DialogResult = D.ShowDialog
				' Runs whatever the limits dialog returned.
				DescMenuTask11()

			Case 2 'Font Settings  

				Par.TabTag = WRK.JustName
				Dim Dlg As New frmFonts
				Dim Res As DialogResult = Dlg.ShowDialog()
				If Res = DialogResult.OK Then
					DrawSchema(False)
				End If

			Case 3 'Saving As         

				' BDT.Desc and the caption change only when RenameOK succeeds.
				If RenameOK("HD", 0) Then
					BDT.Desc = CRTF.NameZ
					Text = GetTaskCapt(True, True)
				End If

			Case 4 'Meas./Basic units  
				' BDT and SLV are snapshotted in H and Sl so every outcome of the units dialog can
				' be rolled back. Txt1 is a signature built from all unit names plus atmospheric
				' pressure in pascals at single precision, so any unit or pressure change makes it
				' differ.
				BDT.Solved = False
				H = DirectCast(CloneObj(BDT), TypeBDT)
				Sl = DirectCast(CloneObj(SLV), TypeSLV)
				Call BasicUnitFactors(BDT.U.Flow, BDT.U.Conc, BDT.U.Temp, BDT.U.Pres, BDT.U.Wetn, BDT.U.Heat, BDT.U.Leng, BDT.U.Dens, BDT.U.Visc, BDT.U.Volu, BDT.U.Spen)
				AtmP = GetPascal(BDT.U.Pres, BDT.AtmPres, 0, 1)
				Txt1 = BDT.U.Flow + BDT.U.Conc + BDT.U.Temp + BDT.U.Pres + BDT.U.Wetn + BDT.U.Heat +
				   BDT.U.Spen + BDT.U.Leng + BDT.U.Volu + BDT.U.Dens + BDT.U.Visc + BDT.U.HTC +
				   Str(CSng(AtmP))
				' While the dialog is open, the task is held in basic units, flagged by BasicSI.
				If UnitsBDT(True, False) Then           'calculate Basic Units 
					BDT.BasicSI = True
				End If
				Par.VarTP = ""
				Dim Dlg As New frmUnits
				Dim Res As DialogResult = Dlg.ShowDialog()
				If FrmChanged Then
					AtmP = GetPascal(BDT.U.Pres, BDT.AtmPres, 0, 1)
					Txt2 = BDT.U.Flow + BDT.U.Conc + BDT.U.Temp + BDT.U.Pres + BDT.U.Wetn + BDT.U.Heat +
						  BDT.U.Spen + BDT.U.Leng + BDT.U.Volu + BDT.U.Dens + BDT.U.Visc + BDT.U.HTC +
						  Str(CSng(AtmP))
					' The loop repeats until one branch exits. An unchanged signature restores the
					' snapshots but keeps BalStep and BalTime2 from the dialog. Yes to the first
					' question converts to the new real units. Yes to the second restores the
					' originals. If both answers are no, Txt2 never changes, so the questions are
					' simply asked again.
					Do
						If Txt2 = Txt1 Then
							Iter1 = BDT.BalStep : Txt3 = BDT.BalTime2
							BDT = DirectCast(CloneObj(H), TypeBDT)
							SLV = DirectCast(CloneObj(Sl), TypeSLV)
							BDT.BalStep = Iter1 : BDT.BalTime2 = Txt3
							If BDT.BalTime2 <> H.BalTime2 Or BDT.BalStep <> H.BalStep Then
								Text = GetTaskCapt(True, True)
							End If
							Exit Do
						ElseIf AnswerIsYes(Text, Msg(969, -1) + vbCrLf + Msg(970, -1), 1) Then 'accept Fakes
							Call BasicUnitFactors(BDT.U.Flow, BDT.U.Conc, BDT.U.Temp, BDT.U.Pres, BDT.U.Wetn, BDT.U.Heat,
								 BDT.U.Leng, BDT.U.Dens, BDT.U.Visc, BDT.U.Volu, BDT.U.Spen)       'calculate factors 
							If UnitsBDT(False, False) Then           'calculate "real" units 
								If ORI_UpdateUnits() Then
									' BasicSI is cleared only when both the conversion and
									' ORI_UpdateUnits succeed. The relative errors from H are
									' restored either way.
									BDT.BasicSI = False
								End If
							End If
							Call RestoreRelErrors(H)
							Exit Do
						ElseIf AnswerIsYes("", Msg(971, -1), 1) Then 'RETURN to original 
							BDT = DirectCast(CloneObj(H), TypeBDT)
							SLV = DirectCast(CloneObj(Sl), TypeSLV)
							TSK.TaskChanged = IsBDTChanged(BDT_Prev, "", Nothing)
							Exit Do
						End If
					Loop
				Else
					' With no change in the dialog, the whole snapshot is restored, which also
					' undoes the basic-unit conversion above.
					BDT = DirectCast(CloneObj(H), TypeBDT)
					SLV = DirectCast(CloneObj(Sl), TypeSLV)
				End If

			Case 5 'Gridlines

			Case 6 'scroll bars 
				' Each toggle flips a ZM flag and mirrors it on the menu check.
				ZM.Scrollbars = Not ZM.Scrollbars
				mnuOptions6.Checked = ZM.Scrollbars
				GUI_SetScrolls()
			Case 7 'grid
				ZM.GridLines = Not ZM.GridLines
				mnuOptions7.Checked = ZM.GridLines
				DrawSchema(False)
			Case 8 ' stream values 
				ZM.StrmValues = Not ZM.StrmValues
				mnuOptions8.Checked = ZM.StrmValues
				G_PermanentBubbles = mnuOptions8.Checked
				DrawSchema(False)
			Case 9 ' Force KVNF or not
			Case 10 ' open comment file         
				Call OpenCommentFile()
		End Select
	End Sub
#End Region

#Region " Solver "
	''' <summary>
	''' The command runs in two stages: a gate that may refuse it, then the action. TaskChangedOld
	''' keeps the flag's entry value so that menus are rebuilt at the end only if the gate changed
	''' it. Early exits skip that rebuild.
	''' </summary>
	Private Sub Solver_Click(Index As Integer)
		Dim LogSize As Integer
		Dim Txt1 As String = "", Txt2 As String = ""
		Dim PrevForm As Form
		Dim BDT0 As New TypeBDT        'initialization
		Dim Answer As Boolean       'for Control Gate
		Dim Txt3 As String, time0 As Date

		GUI_Click(8)            'invokes immediate textboxes presentation

		TaskChangedOld = TSK.TaskChanged             'for future check..
		TSK.TaskChanged = IsTaskChanged(BDT_Prev, GUI_Prev)            'for Control Gate

		Select Case Index
			Case 0
				RF.LOG = RF.Err
				StartError(RF.LOG, True, PutSpaces(Msg(712, -1)))
				APP_DoEvents()
				' During a variant run, starting instead resets BDT from the baseline and BDT_Vari
				' from BDT_Init, and skips the task check.
				If BDT_Vari.Vari.ID > 0 Then 'during MonteCarlo/variant run   
					BDT = DirectCast(CloneObj(BDT_Prev), TypeBDT)
					BDT.Solved = False
					BDT_Vari = DirectCast(CloneObj(BDT_Init), TypeBDT)
					Text = GetTaskCapt(True, True)
					DrawSchema(False)
				Else
					time0 = Now
					Answer = IsTaskOK(RF.LOG, "", Me)             'special IMMEDIATE checking
					If Not Answer Then
						Txt2 = Msg(775, -1) + vbCrLf + Msg(422, -1)
						ShowError(Txt2, GetTaskCapt(False, True))
						AppendToFile(RF.LOG, "", Txt2)
						BrowseText(RF.LOG)
						GUIRefresh()        'possibly some irredeemable modifications
						Exit Sub
					End If
					DefResultFiles(WRK.Path, WRK.JustName)             'define *.RES, *.REP files
					DeleteReport(WRK.Path)
					' A changed task must be saved before solving, and saving moves the baselines
					' to the current task. Declining the save cancels the start.
					If TSK.TaskChanged Then
						If IsTaskSaved() Then
							BDT_Prev = DirectCast(CloneObj(BDT), TypeBDT)
							GUI_Prev = DirectCast(CloneObj(GUI), TypeGUI)
						Else
							Exit Sub
						End If
					End If
				End If
			Case Else
				' Every command except Start is refused while the task has unsaved changes.
				If TSK.TaskChanged Then
					Txt2 = Msg(808, -1) + vbCrLf + Msg(821, -1)         'reconsider!
					ShowError(Txt2, GetTaskCapt(False, True))
					Exit Sub
				End If
		End Select

		' The flag is not cleared after saving in the Start path, so a freshly saved task also
		' gets its history reset from BDT_Init.
		If TSK.TaskChanged Then
			BDT_Hist = DirectCast(CloneObj(BDT_Init), TypeBDT)
		End If
		' G_CurForm is remembered so it can be put back if the solver start is declined.
		PrevForm = G_CurForm : RF.LOG = RF.Err : StartError(RF.LOG, True, "") : G_CurForm = Me

		Select Case Index
			Case 0 'Solver Start 
				BDT_Vari = DirectCast(CloneObj(BDT_Init), TypeBDT)
				If Not IsSolverStarted() Then
					G_CurForm = PrevForm
					Exit Sub
				End If
				StartError(RF.LOG, True, "")
				If ZM.TrackComp > 0 Or pctDesc1.Visible Then pctDesc1.Visible = False : ZM.TrackComp = 0
				SingleRun(LogSize)
				WorkMode.OMode = 0
				' Work mode 6 survives the end of a run. Any other mode returns to 0.
				If WorkMode.wMode <> 6 Then WorkMode.wMode = 0
				SetMenuSolver()
				GUIMessBar(Me, Txt1, 4)         'clean Messages
				If FilePresent(RF.LOG) Then
					RetrieveNonmeasVars(RF.LOG, Nothing, 0)
					' The log is shown, and copied to the warnings file if that file is missing,
					' only when its size exceeds LogSize.
					If LogSize < My.Computer.FileSystem.GetFileInfo(RF.LOG).Length Then
						BrowseText(RF.LOG)
						If Not FilePresent(RF.Wrn) Then
							If Not IsFileCopied(RF.LOG, RF.Wrn, "") Then
								ErrBeep()
							End If
						End If
					End If
				End If
				Txt3 = WRK.Path + WRK.JustName + ".CFG"
				' If the iteration limit differs from CFG, the task's .CFG file is reread. SLV
				' takes IterMax and IterTwice only when that read succeeds.
				If SLV.IterMax <> CFG.IterMax Then
					If CFG_FromIter(Txt3) Then
						SLV.IterMax = CFG.IterMax
						SLV.IterTwice = CFG.IterTwice
					End If
				End If

			Case 1 'Abort Run 
			Case 2 'See Results 
				BrowseText(RF.Res)
			Case 3 'Results to History 
			Case 4 'History to Task 
				' BDT is temporarily replaced by the history copy so that ResultsToHistory works
				' on it, then restored from BDT0.
				BDT0 = DirectCast(CloneObj(BDT), TypeBDT)
				BDT = DirectCast(CloneObj(BDT_Hist), TypeBDT)
				ResultsToHistory(Me)
				BDT = DirectCast(CloneObj(BDT0), TypeBDT)
			Case 5 'Show Results 
			Case 6 'View Warnings Files 
				BrowseText(RF.Wrn)

			Case 7 'See Non-Measured Variables  (inactive automatically)
			Case 8 'Classic Solver 
				If RunClas() = 0 Then 'Main item--------------------------------------
				End If
			Case 9 'Error Analysis 
				If RunGErr(True) = 0 Then 'Main item--------------------------------------
				End If
			Case 10 'Extended Solver 
				If RunSolv() = 0 Then 'Main item
				End If
			Case 11 'Error Propagation Analysis 
				If RunGErr(False) = 0 Then 'Main Item
				End If
			Case 12 'Property Estimation 
				If RunProp() = 0 Then 'Main Item
				End If
			Case 13 'Sensitivity Analysis 
				If RunSen() = 0 Then 'Main Item
				End If

			Case 14 '(de) 

			Case 15 'Manual 

				' Manual updating is refused during a variant run.
				If BDT_Vari.Vari.ID > 0 Then
					Txt2 = Msg(2077, -1) + "!" + vbCrLf + Msg(422, -1)
					MsgBox(Txt2, MsgBoxStyle.Exclamation, GetTaskCapt(False, True))
					Exit Sub
				End If
				Txt2 = Msg(2025, -1) + " (N):" + vbCrLf
				Txt2 = Txt2 + Msg(2012, -1)         'updating
				If AnswerIsOK(GetTaskCapt(False, True), Txt2, 1) Then
					Dim Guesses(-1, -1) As String, Improper2D(-1, -1) As String
					UpdateGuesses(Guesses, False, Improper2D)   'update BDT.Vars from Guesses in RESULT.TXT
					AcceptUpdates(Improper2D)      'update *.*
					' Improper2D is emptied before the measurement pass so that the second
					' AcceptUpdates gets only that pass's entries.
					Improper2D = New String(-1, -1) {}
					UpdateMeasurement(Improper2D)  'update BDT.Vars of measured values
					AcceptUpdates(Improper2D)           'update *.*
					BDT.Solved = False
					' Zeroing SLV.IT marks the next round as subject to stabilization.
					SLV.IT = 0        'new round will be subject to stabilization
					If Not BDT.Solved Then
						DrawSchema(False)
					End If
				End If

			Case 16 'Monte Carlo 
				RunMonteCarlo()

			Case 17 'Simulations 

				' The current task is remembered around the simulations and restored afterwards.
				RememberTask()
				RunSimulations()
				RestoreTask()
				SetAllMenus()

			Case 18 '(de)

			Case 19 'Variants 

				Txt3 = RF.LOG
				Answer = IsTaskOK(Txt3, "", Me)             'see if Task is prepared for work

				If Not Answer Then        'initial errors exist
					Txt2 = Msg(775, -1) + vbCrLf + Msg(422, -1)     'cancelled
					ShowError(Txt2, GetTaskCapt(False, True))
					GUIRefresh()        'possibly some irredeemable modifications
					Exit Sub
				End If
				' Remembered ensures that the catch block restores the task only if RememberTask
				' actually ran. On failure, it also resets the work modes and menus that were set
				' for the variant run.
				Dim Remembered As Boolean = False
				Try
					BDT_Curr = DirectCast(CloneObj(BDT), TypeBDT)
					BDT_Curr2 = DirectCast(CloneObj(BDT), TypeBDT)
					RememberTask()
					Remembered = True
					WorkMode.wMode = 7 : WorkMode.OMode = 1800
					Dim Sames(-1, -1) As String
					VariantsAsBase(Nothing, Sames)                 'fix Step and Vari
					SameToExcel(Sames)
					SetMenuVariants()         'initialize Variants in menu
					ClearValuesInAllVariants()        'clear values in all variants
					' Clicking the first variants item reads the variants from the text file
					' before CloseVariants recalculates them.
					mnuVariants0.PerformClick()         'read from TXT-file
					CloseVariants()                     're-calculate and close
				Catch ex As Exception
					ErrBeep()
					If Remembered Then
						RestoreTask()
						WorkMode.OMode = 0
						If WorkMode.wMode <> 6 Then WorkMode.wMode = 0
						SetAllMenus()
					End If
					ShowError(ex.Message, GetTaskCapt(False, True))
				Finally
				End Try
			Case 20 '(de)
				RunPinch()
			Case 21 'What Is Question?
				Dim Demo As New frmWIQ
				Dim Res As DialogResult = Demo.ShowDialog()
				' After the dialog closes, previous runs are reloaded from RECON.TSK in the
				' configuration folder.
				PrevRuns_Load(PathTo.Conf + "RECON.TSK")

			Case 22 'Edit TP table 
				RememberTask()
				Dim Dlg As New frmEditTp
				Dim Res As DialogResult = Dlg.ShowDialog()
				' Any result other than Cancel saves the task and deletes the result and warning
				' files. It then makes the edited task the new unsolved baseline. Cancel restores
				' the remembered task.
				If Res <> DialogResult.Cancel Then
					Task_Save() : KillFile(RF.Res) : KillFile(RF.Wrn)
					BDT.Solved = False
					BDT_Prev = DirectCast(CloneObj(BDT), TypeBDT)
					InitBaseTask()
				Else
					RestoreTask()
				End If

		End Select

		If TaskChangedOld <> TSK.TaskChanged Then
			SetAllMenus()       'update Menu
		End If

	End Sub

	''' <summary>
	''' The export works on the history copy swapped into BDT. The working task is restored from
	''' BDT0 on every path, including the error exit, and indices other than 0 and 1 only swap and
	''' restore.
	''' </summary>
	Public Sub SolverExport_Click(ByVal Index As Integer)
		Dim BDT0 As New TypeBDT
		BDT0 = DirectCast(CloneObj(BDT), TypeBDT)
		BDT = DirectCast(CloneObj(BDT_Hist), TypeBDT)
		Select Case Index
			Case 0 'Export to Fake
				SaveToFakeTarget(Me)
			Case 1 'Accept Fake/Export to Target 
				' An empty BalTime2 on the history copy blocks the target export with an error.
				If BDT.BalTime2 = "" Then
					Dim Txt As String = Msg(2087, -1) + " " + Msg(1206, -1) : ShowError(Txt, "SaveToTarget")
					BDT = DirectCast(CloneObj(BDT0), TypeBDT)
					Exit Sub
				Else
					SaveToTarget(Me)
				End If
		End Select
		BDT = DirectCast(CloneObj(BDT0), TypeBDT)
	End Sub
#End Region

End Class
End Namespace
