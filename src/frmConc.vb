Namespace Torlafen.Net
''' <summary>
''' This dialog edits the equation in TE slot 1. It reads SEL.DstTP on load and on OK leaves the new
''' ID, description and body in TE.
''' </summary>
Public Class frmConc


    'CONVERSION
    Dim L_EqPos As Integer 'UDE position (1 if exists; else 0)
    Dim L_ID As String 'UDE equation (old)
    Dim L_Code As String 'UDE code (old)
    Dim L_Desc As String 'UDE description (old)
    Dim L_KeyDownTxt As String
    Dim L_KeyUpTxt As String

    Dim L_DstTP As String 'Destination type
    Dim L_StrmPos As Integer 'Position of Selected Stream
    Dim L_CompPos As Integer 'Position of selected component
    Dim L_StrmID As String 'ID of selected stream
    Dim L_CompID As String 'ID of selected component
    Dim L_AuxID As String 'ID of variable
    Dim L_ConcUnit As String 'Concentration units in screen (different from units in ASSET-BDT)
    Dim L_AuxPos As Integer '

    Dim L_AuxUnit As String


    'ARRAY OF CONCENTRATION UNIT - WITH DESCRIPTION AND VALUE
    Dim L_Conc2D(,) As String 'ID of variable concentration

    Private Sub frmConc_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        L_DstTP = SEL.DstTP
        L_StrmPos = 0
        L_CompPos = 0
        L_AuxPos = 0
        L_StrmID = ""
        L_CompID = ""
        L_AuxID = ""
        L_ConcUnit = BDT.U.Conc

        ' L_EqPos is compared with the lookup of the typed name in cmdOK_Click to detect a clash
        ' with another equation.
        L_EqPos = GetVectorIdx(1, TE.ID(1), BDT.UDE.ID) '...position of UDE in array
        ' These are the values before editing. cmdOK_Click compares against them to tell a rename
        ' from a change.
        L_ID = TE.ID(1)
        L_Code = TE.UDE(1)
        L_Desc = TE.Desc(1)

        '...Form description
        DescForm()


        '_____________________________________________
        'Derive concentration units array from ASSET
        ConcUnitList(L_Conc2D)
        '_____________________________________________


        '_______________________
        'Fill initial form data
        cboComp.Items.Clear()
        For iC As Integer = 1 To BDT.C.n
            ' Components whose database ID is Steam or Water are not offered as targets.
            ' AcceptData handles them through iSt and iW.
            If BDT.C.DtbID(iC) <> "Steam" And BDT.C.DtbID(iC) <> "Water" Then cboComp.Items.Add(BDT.C.ID(iC))
        Next iC

        ' An empty array makes UBound return -1, so the loop adds nothing if UnitsArray fills no
        ' rows. Column 0 holds the unit name.
        Dim U2D(-1, -1) As String
        UnitsArray("C", U2D)
        cboUnit.Items.Clear()
        For iC As Integer = 0 To UBound(U2D, 1)
            cboUnit.Items.Add(U2D(iC, 0))
        Next iC


        ' All positions are still 0 here, so SetControls leaves cmdOK disabled and the results
        ' blank.
        SetControls()

        '_______________________

    End Sub

    Private Sub txtName_TextChanged(sender As Object, e As EventArgs) Handles txtName.TextChanged

    End Sub

    Private Sub txtName_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtName.KeyPress
        Dim KeyAscii As Integer

        ' Names are upper-cased before filtering. The code returned by AllowedKeys replaces the
        ' typed key.
        KeyAscii = Asc(e.KeyChar.ToString.ToUpper)
        AllowedKeys("NAME", KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub txtDesc_TextChanged(sender As Object, e As EventArgs) Handles txtDesc.TextChanged

    End Sub

    Private Sub txtDesc_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtDesc.KeyPress
        Dim KeyAscii As Integer

        ' Descriptions keep their case.
        KeyAscii = Asc(e.KeyChar.ToString)
        AllowedKeys("DESC", KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

        Dim UDE() As String = {}
        Dim DstTP As String
        Dim MsgTitle, Msg2 As String
        Dim ErrNum As Integer
        Dim newID As String

        If DataOK() = False Then Exit Sub


        '...Accept data on screen and derive UDE to calculate final results
        DstTP = L_DstTP
        AcceptData(DstTP, UDE, ErrNum)
        '___________________________________________________________________


        '...Verify if UDE is new or exists
        '_______________________________________________________
        MsgTitle = Msg(229, -1) & " " & Chr(34) & txtName.Text & Chr(34) & ":"
        TE.Ext(1) = "" 'External UDE code
        TE.Ext(2) = ""
        TE.ID(1) = txtName.Text 'UDE equation
        TE.ID(2) = ""
        TE.Pos(1) = GetVectorIdx(1, TE.ID(1), BDT.UDE.ID) '..position of new UDE in the calculation sequence

        ' An entry with a blank body is treated as if the name were not in use.
        If BDT.UDE.Body(TE.Pos(1)) = "" Then TE.Pos(1) = 0 '...this is a rare case of blank definitions to avoid

        If TE.Pos(1) > 0 And (BDT.UDE.Used(TE.Pos(1)) = 0 Or BDT.UDE.Used(TE.Pos(1)) = 3) Then
            newID = BDT.UDE.ID(TE.Pos(1))
        End If
        ' newID stays Nothing unless it is set above, and VB compares Nothing equal to "". So this
        ' block runs only when the name belongs to an equation whose Used value is 0 or 3.
        If newID <> "" Then
            MsgTitle = Msg(229, -1) & " " & Chr(34) & newID & Chr(34) & ": "
            MsgTitle = MsgTitle & frmUDE.GetTypeDesc(newID)
            Msg2 = Msg(233, -1) 'Equation exists
            MsgBox(Msg2, MsgBoxStyle.Exclamation, MsgTitle)
            txtName.Focus()
            Exit Sub
        End If
        '_______________________________________________________


        '...UDE is new or exists! => verify if user wants to change it
        '___________________________________________________________________

        '...Verify the UDE name is unique
        If TE.Pos(1) > 0 And L_EqPos > 0 And TE.Pos(1) <> L_EqPos Then
            Msg2 = Msg(233, -1) & vbCrLf '...equation exists
            Msg2 = Msg2 & Msg(892, -1) '...continues the same?
        ElseIf TE.ID(1) = L_ID Then
            Dim ModifDef As Boolean = (txtDesc.Text <> L_Desc Or TE.UDE(1) <> L_Code)
            If ModifDef = True Then
                Msg2 = Msg(811, -1) '..changes to UDE
            End If
        Else
            Msg2 = Msg(284, -1) & " " & L_ID & vbCrLf '...renaming from 
            Msg2 = Msg2 & Msg(225, -1) & " " & TE.ID(1) & vbCrLf & vbCrLf
            Msg2 = Msg2 & Msg(1743, -1) '...  This could be treated as a new equation (not recommended)     
        End If

        ' Msg2 stays Nothing when no case sets it, so no question is asked.
        If Msg2 <> "" Then
            ' TE.Ext, TE.ID and TE.Pos were already overwritten above, so leaving here keeps those
            ' new values.
            If MsgBox(Msg2, MsgBoxStyle.YesNo Or MsgBoxStyle.Question, MsgTitle) <> MsgBoxResult.Yes Then Exit Sub
        End If
        '___________________________________________________________________


        '...New equation definition successfully accepted

        TE.Desc(1) = txtDesc.Text
        TE.Desc(2) = ""
        TE.UDE(1) = UDE(1)

        ' Setting DialogResult closes the modal dialog. The caller reads TE slot 1.
        DialogResult = DialogResult.OK

    End Sub


    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        ' ... Purpose: Call help file by ID number
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub


    Private Sub cmdStrm_Click(sender As Object, e As EventArgs) Handles cmdStrm.Click
        Dim d As DialogResult
        Dim frm As frmSelec

        'Default Stream-ID
        SEL.DstTP = L_DstTP
        ' SEL is shared with frmSelec and must be filled before ShowDialog.
        SEL.SelID = L_StrmID
        SEL.SelPos = 0
        '__________________

        'Set up selection form (FORM)
        frm = New frmSelec
        d = frm.ShowDialog()

        If d <> System.Windows.Forms.DialogResult.OK Then Exit Sub

        txtStrm.Text = SEL.SelID
        L_StrmID = SEL.SelID
        L_StrmPos = GetVectorIdx(1, L_StrmID, BDT.Strm.ID)

        SetControls()

    End Sub

    Private Sub cboComp_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboComp.SelectedIndexChanged
        L_CompID = cboComp.Text
        L_CompPos = GetVectorIdx(1, L_CompID, BDT.C.ID)

        'RUNS A DEFAULT FCH IF NEEDED
        If IsLEZero(BDT.C.MW(L_CompPos)) = True Then
            Dim ErrNum As Integer = 0
            ProvideMW(ErrNum) '...ask for a default to continue
        End If
        '_______________________________

        SetControls()
    End Sub

    Private Sub cmdAux_Click(sender As Object, e As EventArgs) Handles cmdAux.Click

        Dim d As DialogResult
        Dim frm As frmSelec

        'Default variable-ID
        SEL.DstTP = "V"
        SEL.SelID = txtAux.Text
        SEL.SelPos = 0
        '__________________


        'Set up selection form (FORM)
        frm = New frmSelec
        d = frm.ShowDialog()

        If d <> System.Windows.Forms.DialogResult.OK Then Exit Sub

        txtAux.Text = SEL.SelID
        L_AuxID = SEL.SelID
        L_AuxPos = GetVectorIdx(1, L_AuxID, BDT.A.ID)

        SetControls()

    End Sub

    Private Sub cboUnit_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboUnit.SelectedIndexChanged
        ' L_ConcUnit sets the fraction factor that AcceptData applies to the variable.
        L_ConcUnit = cboUnit.Text
        SetResults()
    End Sub

    Sub DescForm()
        Dim Title As String
        Dim Title2 As String

        Me.Text = Msg(1101, -1) & ":" '...enter equation [LABEL]


        Title = ""
        Title2 = ""
        '...Stream-ID:
        Select Case L_DstTP
            ' L_DstTP also picks the help topic below. Any other type leaves the titles blank and
            ' sets no help ID.
            Case "WMS" : Title = (Msg(2111, -1) & " / " & Msg(2112, -1)) : Title2 = GetConcUnitsDesc(11)
            Case "MCMS" : Title = Msg(2111, -1) : Title2 = GetConcUnitsDesc(1)
        End Select


        lblTitle.Text = Msg(2121, -1) & ":  " & UCase(Title & "  < - >  " & Title2) '...average component concentration  
        lblEquation.Text = Msg(229, -1) & "" '...enter equation [LABEL]
        lblDesc.Text = Msg(124, -1) '...description
        txtName.Text = TE.ID(1) '...equation
        txtDesc.Text = TE.Desc(1) '...equation description

        '...Component and variable selection
        fraComp.Text = Msg(132, -1) & " && " & Msg(126, -1) & " : " '... Stream & Component :
        lblStrm.Text = Msg(132, -1) '...stream
        txtStrm.Text = L_StrmID
        lblStrm2.Text = "" '...stream name
        SetTooltipText(cmdStrm, Msg(1789, -1), True) '...Select stream

        lblComp.Text = Msg(126, -1) '...component"
        lblComp2.Text = "" '...component name
        SetTooltipText(cboComp, Msg(1789, -1), True) '...Select component

        fraAux.Text = Msg(1091, -1) & " && " & Msg(205, -1) & " : " '...auxiliary && unit


        lblAux.Text = Msg(833, -1) '...variable
        SetTooltipText(cmdAux, Msg(1789, -1), True) '...Select variable
        lblAux2.Text = "" '...variable name

        lblUnit.Text = Msg(205, -1)
        SetTooltipText(cboUnit, Msg(1791, -1), True) '...Select unit

        fraRes.Text = Msg(228, -1) & ": " & Msg(186, -1) & " ... "

        lblResIN.Text = Msg(433, -1) '...original value
        lblResIN2.Text = "" '...original value
        lblResOUT.Text = Msg(1590, -1) & "" '...reconciled value
        lblResOUT2.Text = "" '...reconciled value

        cmdOK.Text = Msg(616, -1) '...accept
        cmdCancel.Text = Msg(619, -1) '...cancel
        cmdHelp.Text = Msg(643, -1) '...help

        Select Case L_DstTP
            Case "WMS" : SetHelpID(Me, 154)
            Case "MCMS" : SetHelpID(Me, 158)
        End Select


    End Sub

    Function DataOK() As Boolean
        Dim sMsg As String
        Dim bTitle As String

        DataOK = False
        bTitle = Me.Text

        '...1. Verify an UDE name is provided
        '_______________________________________________________________________
        If Trim(txtName.Text) = "" Then
            sMsg = Msg(423, -1) & vbCrLf
            sMsg = sMsg & Msg(424, -1)
            ShowError(sMsg, bTitle)
            txtName.Focus()
            Exit Function
        End If
        '_______________________________________________________________________


        '...2. Verify a valid component, variable and unit are selected
        '____________________________________________________________________________
        If Trim(cboComp.Text) = "" Then
            sMsg = Msg(423, -1) & vbCrLf
            sMsg = sMsg & Msg(41, -1)
            ShowError(sMsg, bTitle)
            cboComp.Focus()
            Exit Function
        End If

        sMsg = lblAux.Text
        If txtAux.Text = "" Then
            sMsg = sMsg & vbCrLf & Msg(729, -1) '...not selected
            ShowError(sMsg, bTitle)
            cmdAux.Focus()
            Exit Function
        End If

        If Trim(cboUnit.Text) = "" Then
            sMsg = Msg(423, -1) & vbCrLf
            sMsg = sMsg & Msg(41, -1)
            ShowError(sMsg, bTitle)
            cboUnit.Focus()
            Exit Function
        End If
        '____________________________________________________________________________


        '...Verify molecular weights on molar basis
        '_______________________________________________________________
        Dim i As Integer
        Dim iConcBas As Integer = BDT.ConcBas(BDT.MS(L_StrmPos))
        Dim ErrNum As Integer = 0

        ' Molar basis divides every contributing flow by its MW, so each one must be positive.
        If iConcBas = 0 Then
            'Set default molecular weight
            If IsEQZero(BDT.C.MW(1)) = True Then ProvideMW(ErrNum)

            'Check if molar flows are non-zero for all components in the mixture
            For i = 1 To BDT.C.n
                If BDT.C.Tp(BDT.MS(L_StrmPos), i) = ValTP.f And IsEQZero(BDT.C.InV(BDT.MS(L_StrmPos), i)) = True Then Continue For
                If IsLEZero(BDT.C.MW(i)) = True Then
                    sMsg = Msg(126, -1) & " " & Chr(34) & BDT.C.ID(i) & Chr(34) & ":"
                    sMsg = sMsg & vbCrLf & Msg(1277, -1) & " - " & Msg(1806, -1)
                    ShowError(sMsg, bTitle)
                    Exit Function
                End If
            Next i
        End If

        'Exit function
        DataOK = True

    End Function

    Sub AcceptData(ByVal DstTP As String, ByRef UDE() As String, ByRef ErrNum As Integer)

        Dim i, iC, iA, iConcBas, iSt, iW, iSS As Integer
        Dim sUDE_T, sUDE_B, sUDE_Bs As String 'Top UDE, Bottom UDE
        Dim Fval As Double


        ErrNum = 0
        ' Only slot 1 carries the equation, and slot 2 is cleared.
        ReDim UDE(2)

        '...Collect stram, component and unit indexes --------------
        iSS = L_StrmPos
        Dim ID As String = cboComp.Text
        iC = GetVectorIdx(1, ID, BDT.C.ID)
        ID = txtAux.Text
        iA = GetVectorIdx(1, ID, BDT.A.ID)
        iConcBas = BDT.ConcBas(BDT.MS(L_StrmPos))
        iSt = GetSteamPos()
        iW = GetWaterPos()
        '...----------------------------------------------------------------


        '...Calculate auxiliary variable (units ok)
        '_____________________________________________________________________________________

        '...translate variable into fraction (units allowed)
        Dim FracVal As Double = GetFraction(L_ConcUnit, BDT.A.InV(L_AuxPos), Fval)
        ' Str always writes "." as the decimal separator and puts a leading space before positive
        ' numbers, hence Trim; for example Str(0.01) gives " .01", which becomes ".01".
        UDE(1) = "[V<" & Trim(Str(iA)) & ">]*" & Trim(Str(Fval))
        '_____________________________________________________________________________________


        '___________________________________________________________________
        'Build XXX (bottom) and xxx (top) expressions according to basis
        ErrNum = 0
        sUDE_T = ""
        sUDE_B = ""
        sUDE_Bs = ""


        ' iConcBas 0 builds molar terms (flow divided by MW) and 1 builds mass terms. Any other
        ' value leaves all three parts empty.
        Select Case iConcBas

            Case 0 'XXX and xxx (molar basis) = X
                For i = 1 To BDT.C.n
                    ' This skip test must match the one in DataOK. Components fixed at zero are
                    ' left out of the sums and are not checked for MW.
                    If BDT.C.Tp(BDT.MS(L_StrmPos), i) = ValTP.f And IsEQZero(BDT.C.InV(BDT.MS(L_StrmPos), i)) = True Then Continue For
                    If IsGTZero(BDT.C.MW(i)) = True Then
                        sUDE_T = sUDE_T & "[C<" & Trim(Str(BDT.MS(L_StrmPos))) & ":" & Trim(Str(i)) & ">]/"
                        sUDE_T = sUDE_T & Trim(Str(BDT.C.MW(i))) & "+"
                        ' Select Case takes the first matching branch, so the target component is
                        ' never added to the steam/water sum, even if iC equals iSt or iW.
                        Select Case i
                            Case iC
                                sUDE_B = "([C<" & Trim(Str(BDT.MS(L_StrmPos))) & ":" & Trim(Str(iC)) & ">]/"
                                sUDE_B = sUDE_B & Trim(Str(BDT.C.MW(iC))) & ")"

                            Case iSt, iW
                                sUDE_Bs = sUDE_Bs & "[C<" & Trim(Str(BDT.MS(L_StrmPos))) & ":" & Trim(Str(i)) & ">]/"
                                sUDE_Bs = sUDE_Bs & Trim(Str(BDT.C.MW(i))) & "+"
                        End Select
                    Else
                        ' A component with non-positive MW in molar basis counts as an error. Then
                        ' only the variable term is left in UDE(1), and SetResults shows no
                        ' values.
                        ErrNum = ErrNum + 1 '...Low flow compared to tolerance
                    End If
                Next i

            Case 1 'XXX and xxx (mass basis) = W
                For i = 1 To BDT.C.n
                    If BDT.C.Tp(BDT.MS(L_StrmPos), i) = ValTP.f And IsEQZero(BDT.C.InV(BDT.MS(L_StrmPos), i)) = True Then Continue For
                    sUDE_T = sUDE_T & "[C<" & Trim(Str(BDT.MS(L_StrmPos))) & ":" & Trim(Str(i)) & ">]+"
                    Select Case i
                        Case iC
                            sUDE_B = "([C<" & Trim(Str(BDT.MS(L_StrmPos))) & ":" & Trim(Str(iC)) & ">])"

                        Case iSt, iW
                            sUDE_Bs = sUDE_Bs & "[C<" & Trim(Str(BDT.MS(L_StrmPos))) & ":" & Trim(Str(i)) & ">]+"
                    End Select
                Next i

        End Select


        If ErrNum = 0 Then

            '...Bottom divisor factor
            '__________________________________________________________
            If sUDE_T <> "" Then sUDE_T = "(" & sUDE_T & "0)"
            ' If the target component was skipped as fixed at zero, the numerator becomes (0).
            If sUDE_B = "" Then sUDE_B = "(0)"
            If sUDE_Bs <> "" Then sUDE_Bs = "(" & sUDE_Bs & "0)"
            '__________________________________________________________


            '...Build mass equation
            Select Case L_DstTP
                ' WMS subtracts the steam and water terms from the total before dividing. MCMS
                ' divides by the full total.
                Case "WMS" : UDE(1) = UDE(1) & "-" & sUDE_B & "/(" & sUDE_T & "-" & sUDE_Bs & ")"
                Case "MCMS" : UDE(1) = UDE(1) & "-" & sUDE_B & "/(" & sUDE_T & ")"
            End Select

        End If


        'Not applying here.
        UDE(2) = ""

    End Sub


    Sub SetControls()

        Dim s As Integer
        Dim iSI, iSJ, iConcBas As Integer
        Dim uC As String = ""
        Dim bValue As String = ""
        Dim bUnit As String = ""
        Dim bValueA As String = ""

        'Get selected stream-ID
        If L_StrmPos > 0 Then
            iSI = BDT.SN1(L_StrmPos)
            iSJ = BDT.SN2(L_StrmPos)
            iConcBas = BDT.ConcBas(BDT.MS(L_StrmPos))
            uC = BDT.U.Conc & " " & GetConcUnitsDesc(iConcBas)
            lblStrm2.Text = Msg(740, -1) & ":  " & BDT.Node.ID(iSI) _
            & " -> " & BDT.Node.ID(iSJ)
        End If


        '...No unit selection availble
        cboUnit.Enabled = (BDT.BalBas <> 4)


        'Get concentration value for the component selected
        If L_CompPos > 0 Then
            bValue = Round4(BDT.C.InV(L_StrmPos, L_CompPos))
            lblComp2.Text = GetNonblank(BDT.C.DtbID(L_CompPos), BDT.C.Desc(L_CompPos))

            If L_StrmPos > 0 Then lblComp2.Text = bValue & " [" & uC & "]  " & lblComp2.Text
        End If


        'Get selected Variable-ID
        If L_AuxPos > 0 Then

            Dim TP As String = "V"
            Dim DescX As String = BDT.A.Desc(L_AuxPos)

            UnitFromDesc(TP, DescX, bUnit) 'Units from description in BDT
            L_AuxUnit = BDT.U.Conc 'Units for this case

            ' A unit read from the variable description is used only if cboUnit lists it.
            ' Otherwise the unit falls back to BDT.U.Conc.
            If bUnit <> "" Then
                s = GetObjectIdx(bUnit, cboUnit)
                If s > -1 Then
                    L_AuxUnit = bUnit
                Else
                    s = GetObjectIdx(L_AuxUnit, cboUnit)
                End If
            Else
                s = GetObjectIdx(L_AuxUnit, cboUnit)
            End If

            ' An index of -1 clears the selection, which keeps cmdOK disabled. When the index
            ' changes, cboUnit_SelectedIndexChanged runs SetResults before the call below.
            cboUnit.SelectedIndex = s

            bValueA = Round4(BDT.A.InV(L_AuxPos))
            lblAux2.Text = bValueA & " ;  " & GetNonblank(BDT.A.Desc(L_AuxPos), GetTaskUnit("V", True))

        End If


        SetResults()
    End Sub
    Sub SetResults()

        Dim ErrNum2, ErrNum3, ErrNum1 As Integer


        'Determine conditions to allow arithmetic operations --------------------------------------
        cmdOK.Enabled = (L_StrmPos * L_CompPos * L_AuxPos > 0 And cboUnit.SelectedIndex > -1)
        ' VB And does not short-circuit, so BDT.C.MW(L_CompPos) is read even when L_CompPos is 0.
        cmdOK.Enabled = (cmdOK.Enabled And IsGTZero(BDT.C.MW(L_CompPos)))
        '-------------------------------------------------------------------------------------------

        '...Calculate results
        lblResIN2.Text = ""
        lblResOUT2.Text = ""
        If cmdOK.Enabled = False Then Exit Sub

        Dim sValIn As String = ""
        Dim sValOut As String = ""
        Dim UDE() As String = {}

        AcceptData(L_DstTP, UDE, ErrNum1)
        ' A non-zero error count from AcceptData leaves both result labels blank.
        If ErrNum1 <> 0 Then Exit Sub '...quit if error

        UDE(1) = ConvertReferences(UDE(1), False)
        CalculateUDE("", "", UDE(1), (PAR.TabIdx = 1), True, sValIn, False, ErrNum2)

        ' Reconciled values exist only after a solve. If there is none, ErrNum3 stays 0 and the
        ' reconciled label stays blank with its normal color.
        If BDT.Solved = True Then
            CalculateUDE("", "", UDE(1), (PAR.TabIdx = 1), False, sValOut, False, ErrNum3)
        End If

        lblResIN2.ForeColor = IIf(ErrNum2 = 0, lblResIN.ForeColor, Color.Red)
        lblResOUT2.ForeColor = IIf(ErrNum3 = 0, lblResOUT.ForeColor, Color.Red)

        ' IIf evaluates both branches and returns Object, so the result is converted with
        ' ToString.
        lblResIN2.Text = IIf(ErrNum2 = 0, sValIn, Msg(1303, -1) & " #" & ErrNum2).ToString
        lblResOUT2.Text = IIf(ErrNum3 = 0, sValOut, Msg(1303, -1) & " #" & ErrNum3).ToString

    End Sub

    ''' <summary>
    ''' ToolStripButtons cannot act as the form's Cancel button, so Escape and F1 are routed to them
    ''' here. The base handler still runs.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        If keyData = Keys.Escape Then
            Me.cmdCancel.PerformClick() 'Close dialog box by clicking on cancel
        ElseIf keyData = Keys.F1 Then
            Me.cmdHelp.PerformClick() 'Show help by clicking on HELP button
        End If

        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
