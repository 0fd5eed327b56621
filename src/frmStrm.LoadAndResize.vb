' Initialises the stream edit form and lays out its controls. Load snapshots BDT into BDT_Old,
' colours the form, builds the columns of the four grids and fills them. It then enables controls
' by work mode, user rank and balance basis, and forces one layout pass. Activated puts the first
' editable cell of grdRate in focus on the form's first activation. Resize keeps a minimum size
' and stacks the rate, concentration, pipe and pump grids vertically, sizing the concentration
' grid to the space left. L_Activated is the shared gate: Resize does nothing while it is False,
' and Activated only selects a cell while it is False.
Imports System.Math
Imports Torlafen.Net
Namespace Torlafen.Net
Partial Public Class frmStrm
    Inherits System.Windows.Forms.Form

    '---------------------------------------------------------------------------------------
    ' Procedure : frmStrm_Load
    ' Date      : 09/27/05
    ' Purpose   :
    '---------------------------------------------------------------------------------------
    Private Sub frmStrm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Initialization
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        CursorWait2Current()
        ' Any Resize raised while the controls are being set up returns at once, because
        ' L_Activated is False.
        L_Activated = False
        Font = M96_CharSet.GetFontObj(Font, CFG.Charset, CFG.FName, 0)

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        L_ColIdx = -1

        'Save a copy of the input data 
        BDT_Old = CloneObj(BDT)

        ' This one colour is applied to the form, the check boxes, the frames and the option
        ' buttons, and later to both grid backgrounds through BackColor.
        L_Pink = Color.FromArgb(245, 245, 226)
        BackColor = L_Pink

        'Color
        chkComment.BackColor = L_Pink
        chkDens.BackColor = L_Pink
        chkDepend.BackColor = L_Pink
        chkDiam.BackColor = L_Pink
        chkModel.BackColor = L_Pink
        chkReduct.BackColor = L_Pink
        chkSteam.BackColor = L_Pink
        chkVisc.BackColor = L_Pink
        chkWater.BackColor = L_Pink
        fraDens.BackColor = L_Pink
        fraModel.BackColor = L_Pink
        fraSort.BackColor = L_Pink
        fraVisc.BackColor = L_Pink
        optDens0.BackColor = L_Pink
        optDens1.BackColor = L_Pink
        optVisc0.BackColor = L_Pink
        optVisc1.BackColor = L_Pink

        'TaskChanged tool
        TaskChangedOld = TSK.TaskChanged

        FrmChanged = False
        FrmCanceled = False
        L_MixExcluded = False

        'Configurazione del GRID
        grdRate.Enabled = False
        grdConc.Enabled = False
        grdPipe.Enabled = False
        grdPump.Enabled = False

        cboCBase.Enabled = False
        cboMBase.Enabled = False

        ' All four grids get their columns before FillStrm and DescForm run.
        CreateColumns(grdRate, Msg(132, -1))
        CreateColumns(grdConc, Msg(126, -1))
        CreateColumnsPipe(Msg(830, -1))
        CreateColumnsPump(Msg(840, -1))
        lblCSum2.Text = "0"
        FillStrm()
        DescForm() 'Vengono inizializzate tutte le label piu' importanti del form

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        'Moving HEADING label contal Strem Type
        lblStrmName1.Left = lblStrmName.Left + lblStrmName.Width + 50
        ' The From value label is placed right of whichever caption ends further right, From or
        ' Into, plus 50; the Into value label copies that position so both values line up. For
        ' example, From ending at 70 and Into at 90 gives 140.
        lblFromNode1.Left = lblFromNode.Left + lblFromNode.Width
        If lblFromNode1.Left < lblIntoNode.Left + lblIntoNode.Width Then _
                lblFromNode1.Left = lblIntoNode.Left + lblIntoNode.Width
        lblFromNode1.Left = lblFromNode1.Left + 50
        lblIntoNode1.Left = lblFromNode1.Left
        ShowCalcValues(PAR.VarIdx) 'Mostra il valore di MCalc e CCalc


        chkComment.Visible = True
        txtComment.Visible = False

        ' In this mode the diameter, model, density and viscosity controls are editable only when
        ' the balance basis is not Prs. The plain And means IsHistPresent is called even when
        ' BalTime2 is empty.
        If PAR.wMode = EnuWMode.RDt Then
            chkDiam.Enabled = (BDT.BalBas <> EnuBalBas.Prs)
            txtDiam.Enabled = chkDiam.Enabled
            fraModel.Enabled = (BDT.BalBas <> EnuBalBas.Prs)
            chkModel.Enabled = fraModel.Enabled
            fraDens.Enabled = (BDT.BalBas <> EnuBalBas.Prs)
            chkDens.Enabled = fraDens.Enabled
            fraVisc.Enabled = fraDens.Enabled
            chkVisc.Enabled = fraVisc.Enabled
            chkComment.Enabled = (BDT.BalTime2 <> "" And IsHistPresent(""))
            If BDT.Strm.Comm(PAR.VarIdx) <> "" Then
                chkComment.CheckState = System.Windows.Forms.CheckState.Checked
                txtComment.Text = BDT.Strm.Comm(PAR.VarIdx)
            End If
        End If

        ' Import and export need a non-blank user ID, rank 3 or more, AppVersion 3 or more and
        ' wMode other than 7. Export mirrors import, and visibility follows enabled, so the
        ' buttons and their separators are hidden rather than greyed out.
        Dim L_LogIn As Boolean = (Trim(USR.ID) <> "" And RGT.UserRank >= 3)
        cmdImports.Enabled = (TSK.AppVersion >= 3 And L_LogIn)
        cmdImports.Enabled = cmdImports.Enabled And PAR.wMode <> 7
        cmdExports.Enabled = cmdImports.Enabled
        cmdImports.Visible = cmdImports.Enabled
        sepImports.Visible = cmdImports.Enabled

        cmdExports.Visible = cmdExports.Enabled
        sepExports.Visible = cmdExports.Enabled

        L_Title = Msg(132, -1)


        grdRate.BackgroundColor = BackColor
        grdConc.BackgroundColor = BackColor
        grdRate.BorderStyle = BorderStyle.None
        grdConc.BorderStyle = BorderStyle.None


        ' Raising the flag lets this one forced layout run, and lowering it afterwards lets the
        ' first Activated event select the starting cell.
        L_Activated = True
        frmStrm_Resize(Nothing, Nothing)
        L_Activated = False
        If WindowState <> FormWindowState.Maximized Then CenterToParent()
        CursorDefault2Current()

        ' The plain And means IsAccessoryInModel is called even when either count is zero.
        lblPostproc.Visible = BDT.UDE.n > 0 And BDT.Strm.n > 0 And
                           Not IsAccessoryInModel("S", PAR.VarIdx, "")
        ApplyMixture()

    End Sub


    '---------------------------------------------------------------------------------------
    ' Procedure : frmStrm_Activated
    ' Date      : 19/12/01
    ' Purpose   :
    '---------------------------------------------------------------------------------------
    Private Sub frmStrm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        'Errore

        ' On Error Resume Next
        If grdRate.Visible Then
            ' Only the first activation after Load picks a cell; this needs grdRate to have at
            ' least one row. If column 0 is read-only, the cursor starts in column 1.
            If Not L_Activated Then
                If grdRate.Columns(0).ReadOnly Then
                    grdRate.Rows(0).Cells(1).Selected = True
                    grdRate.CurrentCell = grdRate.Rows(0).Cells(1)
                Else
                    grdRate.Rows(0).Cells(0).Selected = True
                    grdRate.CurrentCell = grdRate.Rows(0).Cells(0)
                End If
                FocusRate()
            End If
        End If

        ' Later activations keep the user's current cell, and from here on Resize does its full
        ' layout.
        L_Activated = True
        ' On Error GoTo 0

    End Sub
    '---------------------------------------------------------------------------------------
    ' Procedure : frmStrm_Resize
    ' Date      : 21/11/01
    ' Purpose   : Il form flxGrid nel Resize: ridisegna in un modo appropriato
    '             la posizione di tutte le label,grid,scrollbar e rm.Text
    '---------------------------------------------------------------------------------------
    Private Sub frmStrm_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ' A minimized form is skipped because its client area cannot hold the layout.
        If Not L_Activated Then Exit Sub
        If WindowState = FormWindowState.Minimized Then Exit Sub

        Dim L_Height As Integer, L_Width As Integer
        Dim NWMin As Integer = 600, NHMin As Integer = 415
        ' The form is clamped to at least 600 by 415; setting Width or Height raises Resize again,
        ' and that pass sees the clamped size.
        If Width < NWMin Then Width = NWMin
        If Height < NHMin Then Height = NHMin
        L_Height = ClientSize.Height
        ' The width available to the grids excludes the tool strip.
        L_Width = ClientSize.Width - ToolStrip1.Width

        ' L_Rif is the vertical step used to stack labels and grids; L_Dist2 is the left margin.
        Dim L_Dist2 As Integer = 5
        Dim L_Dist3 As Integer = 17
        Dim L_Rif As Integer = 19

        'Moving HEADING label contal Strem Type
        lblStrmName1.Left = lblStrmName.Left + lblStrmName.Width + 4

        'Moving HEADING and MASS VALUE label
        lblMVal.Left = L_Dist2
        grdRate.Left = L_Dist2
        lblCVal.Left = L_Dist2
        grdConc.Left = L_Dist2
        lblPipe.Left = L_Dist2
        grdPipe.Left = L_Dist2
        lblPump.Left = L_Dist2
        grdPump.Left = L_Dist2

        'Moving BDM extra option button and text box
        fraDens.Left = fraSort.Left + fraSort.Width - fraDens.Width
        fraVisc.Left = fraDens.Left
        fraModel.Left = fraDens.Left

        chkDiam.Left = L_Dist2
        lblDiam.Left = 0 * L_Dist2 + chkDiam.Left
        lblDiam1.Left = txtDiam.Left + txtDiam.Width + 1

        ' *** Gestione della visualizzazione del MIXTURE Name 
        lblMaster.Left = fraSort.Left - lblMaster.Width - L_Dist3
        chkDepend.Left = lblMaster.Left
        cboMixture.Left = lblMaster.Left - cboMixture.Width - L_Dist3
        lblMixture.Left = cboMixture.Left

        'Riduce il Grid ed i legami ai Comboboxes
        grdPipe.Width = L_Width - fraDens.Width - L_Dist2 - L_Dist3
        grdPump.Width = grdPipe.Width
        lblPump1.Left = lblPump.Left + lblPump.Width + 5
        lblPump2.Left = lblPump1.Left + lblPump1.Width + 5

        'Moving WATER button
        cmdWater.Left = txtWater.Left + txtWater.Width - cmdWater.Width
        chkSteam.Left = chkWater.Left

        L_Dist3 = 0

        grdRate.Height = GetGridHeight(grdRate, 1)
        grdPipe.Height = grdRate.Height
        grdPump.Height = grdRate.Height
        lblMVal1.Top = lblMVal.Top
        lblCVal1.Top = lblCVal.Top
        lblMCalc1.Top = grdRate.Top - lblMCalc1.Height - 2
        lblMCalc2.Top = lblMCalc1.Top
        lblMCalc3.Top = lblMCalc1.Top
        lblCSum1.Top = grdConc.Top - lblCSum1.Height - 2
        lblCSum2.Top = lblCSum1.Top

        ' A first lblPipe.Top reserves 3.5 steps plus the pipe and pump heights at the bottom, and
        ' the space above it sets the row count of the concentration grid. With height 600 and
        ' 40-pixel grids this gives 454; with grdConc.Top at 150 the space is 276.
        lblPipe.Top = CInt(L_Height - 3.5 * L_Rif - grdPipe.Height - grdPump.Height)
        Dim L_Rows As Integer = GetGridRows(grdConc, CInt(lblPipe.Top - grdConc.Top - 1.5 * L_Rif))
        grdConc.Height = GetConcHeight(L_Rows)
        lblPipe.Top = CInt(grdConc.Top + grdConc.Height + 1.1 * L_Rif)
        ' With one or two rows, lblPipe moves down by that many row heights, which needs grdConc
        ' to have row 0.
        If L_Rows = 1 OrElse L_Rows = 2 Then lblPipe.Top = lblPipe.Top + grdConc.Rows(0).Height * L_Rows
        grdPipe.Top = lblPipe.Top + L_Rif
        lblPump.Top = CInt(grdPipe.Top + grdPipe.Height + 0.5 * L_Rif)
        lblPump1.Top = lblPump.Top
        lblPump2.Top = lblPump.Top
        lblPump3.Top = lblPump.Top

        grdPump.Top = lblPump.Top + L_Rif
        fraModel.Top = lblPipe.Top - lblPipe.Height
        ' For Hyd streams the model frame ends below lblModel0, and for every other type below
        ' lblModel3; the density and viscosity frames stack under it.
        If cboStrmType.SelectedIndex = StrmTp.Hyd Then
            fraModel.Height = lblModel0.Top + lblModel0.Height + 7
        Else
            fraModel.Height = lblModel3.Top + lblModel3.Height + 7
        End If
        fraDens.Top = fraModel.Top + fraModel.Height
        fraVisc.Top = fraDens.Top + fraDens.Height

        chkReduct.Top = lblPipe.Top
        chkReduct.Left = grdPipe.Left + grdPipe.Width - chkReduct.Width

        ResizeGrid_Rate()
        ResizeGrid_Conc()
        ResizeGrid_Pipe()
        ResizeGrid_Pump()
        ' This is computed after ResizeGrid_Pump, so it uses the pump grid width as that call
        ' leaves it.
        lblPump3.Left = grdPump.Left + grdPump.Width - lblPump3.Width - 5

        ResizeStrapAndDiam(1)
        MoveCombosAndUnits()
        MoveComment()

        ' The label sits above grdRate at the left edge of its last column when that column is
        ' index 5; grdRate needs at least six columns.
        lblPostproc.Left = L_Dist2 + grdRate.Width - grdRate.Columns(5).Width - 16
        lblPostproc.Top = grdRate.Top - lblPostproc.Height

    End Sub

End Class
End Namespace
