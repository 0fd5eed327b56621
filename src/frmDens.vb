' Builds a density expression code and stores it in TE.UDE(0). The user picks a model through a
' selection dialog, and the argument list in the model's text decides which of the temperature,
' pressure, mass-fraction and mass-flow inputs are required. Each picker button passes data to
' frmSelec only through the shared SEL fields, which are set before ShowDialog and read back after
' OK. InitObjects resets every row, and cmdF_Click then re-enables rows, so the Enabled state of
' the picker buttons is what AcceptData reads to decide which fields must be filled. L_FuncPos3
' chooses both the code prefix and the layout of the assembled code.
Namespace Torlafen.Net
Public Class frmDens
    
    ''' <summary>
    ''' Model position returned by GetVarPos: 1 to 5 select the WD prefixes and short layouts, above
    ''' 5 the mass-flow layout, and it stays 0 until a model is chosen.
    ''' </summary>
    Dim L_FuncPos3 As Integer
    Dim L_FuncID As String
    Dim L_SelFN As String
    Dim L_SelID As String
    Dim L_Args As String
    ''' <summary>
    ''' List type handed to the selection dialog by the model button, taken from TE.ID(0) at load.
    ''' </summary>
    Dim L_ListTP As String
    Private L_Green As Color
    Private L_Pink As Color

    '-----------------------------------------------------------

    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        L_FuncPos3 = 0
        L_ListTP = TE.ID(0)
        L_Green = Color.FromArgb(255, 237, 254, 214)    'Very light green
        L_Pink = Color.FromArgb(255, 255, 240, 236)     'Very light pink

        ' InitObjects runs before a model is chosen, so the form opens with the T, P, X and
        ' mass-flow rows disabled.
        InitObjects()
        DescForm()
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Dim DensText As String = ""

        AcceptData(DensText)
        ' An empty code means AcceptData rejected the input and has already shown a message, so
        ' the dialog stays open with no result.
        If DensText = "" Then Exit Sub
        ' When IsArrayOK rejects TE.UDE, TE.Initialize runs before element 0 is written.
        If Not IsArrayOK(TE.UDE) Then TE.Initialize()
        TE.UDE(0) = DensText
        ' Setting DialogResult closes the modal dialog and hands OK back to the caller.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
    End Sub

    Private Sub cmdF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdF.Click
        ' If the picker is cancelled, txtF keeps its old text and the steps below still rerun on
        ' it.
        ButtonClick(1)
        L_SelID = txtF.Text
        If L_SelID = "" Then Exit Sub

        Dim Pos1 As Integer
        ' The text between the parentheses holds the argument letters, and T, P and X in it switch
        ' on the matching rows below.
        L_Args = GetSubstring(L_SelID, "(", ")", Pos1, 0)
        L_SelFN = L_SelID

        L_FuncPos3 = GetVarPos("F3", L_SelID, "")

        Select Case L_FuncPos3
        Case 1 To 5
          ' Str puts a leading space before positive numbers and Trim removes it, so position 2
          ' gives "WD2".
          L_FuncID = "WD" & Trim(Str(L_FuncPos3))
        Case Else
          L_FuncID = "D"
        End Select

        ' Using Pos1 - 1 as a length treats Pos1 as the one-based position of the opening
        ' parenthesis. For example, "BRINE(T,P)" with Pos1 = 6 yields "BRINE".
        L_SelFN = L_SelID.Substring(0, Pos1 - 1)

        ' The reset comes before the enabling, so rows left on by the previously chosen model are
        ' switched off again.
        InitObjects()

        lblMF.Visible = L_FuncPos3 > 5
        txtMF.Visible = L_FuncPos3 > 5
        cmdMF.Visible = L_FuncPos3 > 5
        cmdMF.Enabled = L_FuncPos3 > 5

        If InStr(L_Args, "T") > 0 Or L_FuncID = "EM" Then
            txtT.BackColor = L_Green
            cmdT.BackColor = L_Green
            cmdT.Enabled = True
        End If

        If InStr(L_Args, "P") > 0 Then
            txtP.BackColor = L_Green
            cmdP.BackColor = L_Green
            cmdP.Enabled = True
        End If

        ' Position 3 always offers X, even without X in the argument list, and lblRemX marks it as
        ' optional.
        If InStr(L_Args, "X") > 0 Or L_FuncPos3 = 3 Then
            txtX.BackColor = L_Green
            cmdX.BackColor = L_Green
            cmdX.Enabled = True
        End If

        lblRemX.Visible = cmdX.Enabled And L_FuncPos3 = 3
    End Sub

    Private Sub cmdMF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMF.Click
        ' BRINE lists the "BF" entries for the mass-flow picker, and any other model lists "MF+".
        If L_SelFN = "BRINE" Then
            SEL.DstTP = "BF"
        Else
            SEL.DstTP = "MF+"
        End If

        Dim fSel As frmSelec
        Dim iResult As DialogResult

        fSel = New frmSelec
        iResult = fSel.ShowDialog()
        If iResult = System.Windows.Forms.DialogResult.OK Then txtMF.Text = SEL.SelID
    End Sub

    Private Sub cmdT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdT.Click
        ButtonClick(2)
    End Sub

    Private Sub cmdP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdP.Click
        ButtonClick(3)
    End Sub

    Private Sub cmdX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdX.Click
        ButtonClick(4)
    End Sub

    Sub DescForm()
        ' Every caption comes from the Msg catalogue by number, so the texts follow its language.
        Me.Text = Msg(1886, -1) & ": "
        lblTitle.Text = Msg(1746, -1) & ": "

        lblMF.Text = Msg(132, -1)                       'M&ass flow
        lblF.Text = Msg(2091, -1)                       'Model
        lblT.Text = Msg(134, -1)                        'T&emperature
        lblP.Text = Msg(135, -1)                        'P&ressure
        lblX.Text = Msg(136, -1)                        'X: Mass fraction
        lblRemX.Text = Msg(1468, -1)                    'Optional: Needed for mixture of solid and solution

        cmdOK.Text = Msg(616, -1)                       'OK
        cmdCancel.Text = Msg(619, -1)                   'Cancel
        cmdHelp.Text = Msg(643, -1)                     '&Help

        SetTooltipText(cmdF, Msg(634, -1), True)
        SetTooltipText(cmdMF, Msg(634, -1), True)
        SetTooltipText(cmdT, Msg(634, -1), True)
        SetTooltipText(cmdP, Msg(634, -1), True)
        SetTooltipText(cmdX, Msg(634, -1), True)
    End Sub

    ''' <summary>
    ''' Index 1 is the model, 2 temperature, 3 pressure and 4 mass fraction. SEL.DstTP chooses which
    ''' list frmSelec shows, and SEL.SelID carries the current text in and the chosen entry back.
    ''' </summary>
    Sub ButtonClick(ByVal CmdIndex As Integer)
        Select Case CmdIndex
        Case 1
            SEL.DstTP = L_ListTP
            SEL.SelID = txtF.Text
        Case 2
            SEL.DstTP = "T*"
            SEL.SelID = txtT.Text
        Case 3
            SEL.DstTP = "P*"
            SEL.SelID = txtP.Text
        Case 4
            SEL.DstTP = "X*"
            SEL.SelID = txtX.Text
        End Select

        'View Selected
        Dim fSel As frmSelec
        Dim iResult As DialogResult

        fSel = New frmSelec
        iResult = fSel.ShowDialog()
        ' On cancel the text box keeps its earlier value.
        If Not iResult = System.Windows.Forms.DialogResult.OK Then Exit Sub

        Select Case CmdIndex
        Case 1
            txtF.Text = SEL.SelID
        Case 2
            txtT.Text = SEL.SelID
        Case 3
            txtP.Text = SEL.SelID
        Case 4
            txtX.Text = SEL.SelID
        End Select
    End Sub

    Sub InitObjects()
        ' Green marks the always-required model and mass-flow inputs. The T, P and X rows take the
        ' pink form colour and are disabled until cmdF_Click turns them on.
        Me.BackColor = L_Pink
        lblTitle.BackColor = Me.BackColor

        lblF.BackColor = Me.BackColor
        txtF.BackColor = L_Green
        cmdF.BackColor = L_Green

        lblMF.BackColor = Me.BackColor
        txtMF.BackColor = L_Green
        cmdMF.BackColor = L_Green
        lblMF.Visible = False
        txtMF.Visible = False
        cmdMF.Visible = False
        cmdMF.Enabled = False

        lblT.BackColor = Me.BackColor
        txtT.BackColor = Me.BackColor
        cmdT.BackColor = Me.BackColor
        cmdT.Enabled = False

        lblP.BackColor = Me.BackColor
        txtP.BackColor = Me.BackColor
        cmdP.BackColor = Me.BackColor
        cmdP.Enabled = False

        lblX.BackColor = Me.BackColor
        txtX.BackColor = Me.BackColor
        cmdX.BackColor = Me.BackColor
        cmdX.Enabled = False
        lblRemX.BackColor = Me.BackColor
        lblRemX.Visible = False
    End Sub

    ''' <summary>
    ''' Returns the code through DensCode. It stays empty when any required field is blank, after a
    ''' beep, a message and focus on that row's button.
    ''' </summary>
    Sub AcceptData(ByRef DensCode As String)
        Dim MF As String
        Dim T As String
        Dim P As String
        Dim X As String

        DensCode = ""

        Select Case txtF.Text
        Case ""
            ErrBeep()
            MsgBox(Msg(255, -1), MsgBoxStyle.Critical, lblTitle.Text)
            cmdF.Focus()
            Exit Sub
        Case Else
        End Select

        MF = txtMF.Text
        T = txtT.Text
        P = txtP.Text
        X = txtX.Text

        ' A field counts as required exactly when its picker button is enabled.
        If cmdMF.Enabled Then
            Select Case MF
            Case ""
                ErrBeep()
                MsgBox(Msg(59, -1), MsgBoxStyle.Critical, lblTitle.Text)  'Enter a mass flow
                cmdMF.Focus()
                Exit Sub
            Case Else
            End Select
        End If
        If cmdT.Enabled Then
            Select Case T
            Case ""
                ErrBeep()
                MsgBox(Msg(256, -1), MsgBoxStyle.Critical, lblTitle.Text)  'Enter a temperature
                cmdT.Focus()
                Exit Sub
            Case Else
            End Select
        End If

        If cmdP.Enabled Then
            Select Case P
            Case ""
                ErrBeep()
                MsgBox(Msg(257, -1), MsgBoxStyle.Critical, lblTitle.Text)  'Enter a pressure
                cmdP.Focus()
                Exit Sub
            Case Else
            End Select
        End If

        If cmdX.Enabled Then
            Select Case X
            Case ""
                ' At position 3 an empty X is accepted.
                If Not L_FuncPos3 = 3 Then
                    ErrBeep()
                    MsgBox(Msg(254, -1), MsgBoxStyle.Critical, lblTitle.Text)  'Enter the mass fraction
                    cmdX.Focus()
                    Exit Sub
                End If
            Case Else
            End Select
        End If

      If L_FuncPos3 > 5 Then       'Strm "D5(..?XB)" / Strm "D5(..?CB)"
          ' The mass-flow layout never uses X.
          X = ""
          Select Case L_FuncPos3
          Case Is = 6
          Case Is = 7
          Case Is = 8
          Case Is = 9
          Case Is = 10
          Case Is = 11
          Case Is = 12
          Case Is = 13
          Case Is = 14
          Case Is = 15
          Case Is = 16
              ' Only position 16 drops the pressure. For example, position 7 with model BRINE,
              ' mass flow "m1", T "t1" and P "p1" gives "[D<m1:BRINE:t1:p1:>]".
              P = ""
          End Select

          DensCode = "[" & L_FuncID & "<" & MF & ":" & L_SelFN & ":" & T & ":" & P & ":" & X & ">]"
      Else
          DensCode = "[" & L_FuncID & "<"
          ' Each WD layout keeps two of T, P and X. For example, position 2 with T "20" and X
          ' "0.3" gives "[WD2<20:0.3>]", and position 4 with T "20" and P "1" gives "[WD4<20:1>]".
          Select Case L_FuncPos3
          Case 1
              T = ""
              DensCode = DensCode & P & ":" & X
          Case 2
              P = ""
              DensCode = DensCode & T & ":" & X
          Case 3
              DensCode = DensCode & T & ":" & P
              ' X is appended only when filled, so position 3 gives "[WD3<20:1>]" or
              ' "[WD3<20:1:0.5>]".
              If X <> "" Then DensCode = DensCode & ":" & X
          Case 4
              X = ""
              DensCode = DensCode & T & ":" & P
          Case 5
              X = ""
              DensCode = DensCode & T & ":" & P
          End Select
          DensCode = DensCode & ">]"
      End If
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Escape and F1 act as the Cancel and Help buttons, and the key is still passed on to the
        ' base handling afterwards.
        If keyData = Keys.Escape Then
            cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function
End Class
End Namespace
