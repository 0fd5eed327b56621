' Builds an entropy code string from a chosen model function and its temperature, pressure,
' wetness and stream arguments. Choosing a function through the shared SEL selector fills txtF.
' cmdF_Click then parses that function's argument list and position, resets the inputs with
' InitObjects, and enables and highlights only the inputs the function takes. Each argument button
' reuses the same selector through SEL.DstTP and SEL.SelID. On OK, AcceptData checks every enabled
' input and builds a code such as "[WE4<t:p>]", which is stored in TE.UDE(00) before the dialog
' closes with OK.
Namespace Torlafen.Net
  Public Class frmEntro

    '-------------------------------------- frmEntro ----------------------------------------
    'Поскольку формула содержит два аргумента (T, P),то arg3 - название формулы
    Private L_FuncPos2 As Integer               '(начин.с 1) файл File_Name(), в котором содержится F1$
    ''' <summary>
    ''' Working name "WE" followed by L_FuncPos2, e.g. position 4 gives "WE4". AcceptData uses it
    ''' for positions up to 5, while L_FuncNW is used for 6 to 10.
    ''' </summary>
    Private L_FuncW As String                   'Раб.название F1$ в массиве File_Name() 
    Private L_FuncNW As String                  'Нейтр.название F1$ в массиве File_Name() 
    Private L_SelFN As String                   'Имя выбранного файла
    Private L_SelID As String                   'ID
    ''' <summary>
    ''' Text between the parentheses of the selected function; cmdF_Click enables the T, P and X
    ''' inputs when this text contains those letters.
    ''' </summary>
    Private L_Args As String
    ''' <summary>
    ''' Type filter passed to the selector when a function is chosen; it is read from TE.ID(00) at
    ''' load.
    ''' </summary>
    Private L_ListTP As String
    ''' <summary>
    ''' Green marks the inputs the selected function needs; pink is the form background and is used
    ''' for inactive inputs.
    ''' </summary>
    Private L_Green As Color
    Private L_Pink As Color

    ''' <summary>
    ''' L_FuncPos2 starts at 0, which AcceptData treats as no function chosen. The colours must be
    ''' set before InitObjects, which paints the controls with them; DescForm then sets the
    ''' captions.
    ''' </summary>
    Private Sub Form_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      L_FuncPos2 = 0
      L_ListTP = TE.ID(00)
      L_Green = Color.FromArgb(255, 237, 254, 214)
      L_Pink = Color.FromArgb(255, 255, 240, 236)
      Me.BackColor = L_Pink

      InitObjects()
      DescForm()
    End Sub

    '-------------------------------------- OK_Click ----------------------------------------
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
      ' Stays empty when AcceptData finds missing input, so the dialog stays open for correction.
      Dim EntroCode As String = ""

      AcceptData(EntroCode)
      If EntroCode = "" Then Exit Sub
      ' TE.UDE is created and initialised only when it is not yet a usable array; otherwise only
      ' element 0 is overwritten here.
      If Not IsArrayOK(TE.UDE) Then TE.Initialize()        'Создание/очистка и присвоение начальных значений массивам
      TE.UDE(00) = EntroCode
      ' Setting DialogResult closes the modal form and returns OK to the caller.
      Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

    '-------------------------------------- Cancel_Click ------------------------------------- 
    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
      Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    '-------------------------------------- HELP_Click --------------------------------------- 
    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
    End Sub

    '-------------------------------------- Function (F$) -------------------------------------- 
    Private Sub cmdF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdF.Click
      Dim StartPos As Integer   '=1-St(StartPos-1){(X,p)} или =2-(StartPos+1){(p,X)} (2.1-St(StartPos-1){(X,p,i)} или =2.2-(StartPos+1){(p,X,i)})
   
      ' Opens the selector, which writes the chosen function into txtF on OK. On cancel, txtF
      ' keeps its previous text and the parsing below still runs on it.
      ButtonClick(1)
      L_SelID = txtF.Text
      If L_SelID = "" Then Exit Sub

      ' GetSubstring returns the text between the parentheses and reports a position through
      ' StartPos. The Substring call below takes the first StartPos - 1 characters of the
      ' selection as L_SelFN.
      L_Args = GetSubstring(L_SelID, "(", ")", StartPos, 0)
      L_SelFN = L_SelID        'f3=F3(T,P,Mf)
      ' This position decides the code prefix, the argument layout in AcceptData, and whether the
      ' stream row is shown (only above 5).
      L_FuncPos2 = GetVarPos("F4", L_SelID, "")
      ' Substring(0, StartPos - 1) requires the StartPos filled in by GetSubstring to be at least 1.
      L_SelFN = L_SelID.Substring(0, StartPos - 1)
      L_FuncW = "WE" + Trim(Str(L_FuncPos2))
      L_FuncNW = "NWE"
      ' Resets every input to disabled and unhighlighted so that enables from a previously chosen
      ' function do not carry over; typed texts are kept.
      InitObjects()
      'Другой Flow
      lblMF.Visible = (L_FuncPos2 > 5)
      txtMF.Visible = (L_FuncPos2 > 5)
      cmdMF.Visible = (L_FuncPos2 > 5)
      cmdMF.Enabled = (L_FuncPos2 > 5)

      ' InStr finds the letter anywhere in the argument text, e.g. "T,P,Mf" enables both T and P.
      If InStr(L_Args, "T") > 0 Then
        txtT.BackColor = L_Green
        cmdT.BackColor = L_Green
        cmdT.Enabled = True
      End If

      If InStr(L_Args, "P") > 0 Then
        txtP.BackColor = L_Green
        cmdP.BackColor = L_Green
        cmdP.Enabled = True
      End If

      ' Position 3 always offers wetness, and lblRemX then marks it as optional. AcceptData lets
      ' it stay empty for that position.
      If InStr(L_Args, "X") > 0 Or L_FuncPos2 = 3 Then          'F3:P,T
        txtX.BackColor = L_Green
        cmdX.BackColor = L_Green
        cmdX.Enabled = True
      End If

      lblRemX.Visible = cmdX.Enabled And L_FuncPos2 = 3
    End Sub

    '-------------------------------------- MF ----------------------------------------
    Private Sub cmdMF_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdMF.Click

      ' The selector filter depends on the function name: "BRINE" uses "BF", and every other name
      ' uses "MF+". The chosen ID comes back through SEL.SelID.
      If L_SelFN = "BRINE" Then SEL.DstTP = "BF" Else SEL.DstTP = "MF+"         'BRINE(MF,T,P,X)
      Dim SelectForm As New frmSelec
      Dim SelDlg = SelectForm.ShowDialog()

      If SelDlg <> System.Windows.Forms.DialogResult.OK Then Exit Sub
      txtMF.Text = SEL.SelID
    End Sub

    '-------------------------------------- T ------------------------------------------- 
    Private Sub cmdT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdT.Click
      ButtonClick(2)
    End Sub

    '-------------------------------------- P ------------------------------------------- 
    Private Sub cmdP_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdP.Click
      ButtonClick(3)
    End Sub

    '-------------------------------------- X --------------------------------------
    Private Sub cmdX_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdX.Click
      ButtonClick(4)
    End Sub

    '-------------------------------------- DescForm ----------------------------------------
    Sub DescForm()
      ' Captions and tooltips are read from the message table by number; all five selector buttons
      ' share one tooltip text.
      Me.Text = Msg(1886, -1) + ": "                                          'Entropy
      lblTitle.Text = Msg(1905, -1) + ": "                                    'Model param
      lblMF.Text = Msg(132, -1)                                               'Stream
      lblF.Text = Msg(2091, -1)                                               'Model
      lblT.Text = Msg(134, -1)                                                'Temperature
      lblP.Text = Msg(135, -1)                                                'Pressure
      lblX.Text = Msg(136, -1)                                                'Wetness
      lblRemX.Text = Msg(1468, -1)                                            'Optional
      cmdOK.Text = Msg(616, -1)                                               'OK 
      cmdCancel.Text = Msg(619, -1)                                           'Cancel 
      cmdHelp.Text = Msg(643, -1)
      SetTooltipText(cmdF, Msg(634, -1), True)   'Select Func
      SetTooltipText(cmdMF, Msg(634, -1), True)
      SetTooltipText(cmdT, Msg(634, -1), True)
      SetTooltipText(cmdP, Msg(634, -1), True)
      SetTooltipText(cmdX, Msg(634, -1), True)
    End Sub

    '-------------------------------------- ButtonClick ----------------------------------------
    Sub ButtonClick(ByVal CmdIndex As Integer)
      ' SEL is the shared channel to frmSelec. DstTP sets which kind of list it offers and SelID
      ' carries the current text in; after OK, SEL.SelID holds the choice.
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
      Dim SelectForm As New frmSelec
      Dim SelDlg = SelectForm.ShowDialog()
      SelectForm.Dispose()
      ' Any result other than OK leaves the matching text box unchanged.
      If SelDlg <> System.Windows.Forms.DialogResult.OK Then Exit Sub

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

    '------------------------------------------ InitObjects --------------------------------------
    Sub InitObjects()
      ' The function and stream inputs are always green. T, P and X start in the background colour
      ' and disabled until cmdF_Click enables the ones the function takes, and the stream row
      ' starts hidden.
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

    '------------------------------------------ AcceptData --------------------------------------
    Public Sub AcceptData(ByRef EntroCode As String)
      Dim SF As String
      Dim SF_MF As String
      Dim SF_X As String
      Dim SF_P As String
      Dim SF_T As String
      '-------------------------------------- ErrChk ----------------------------------------
      EntroCode = ""
      SF = txtF.Text
      ' Each failed check beeps, shows a message titled with lblTitle, focuses the matching button
      ' and returns with EntroCode still empty.
      If SF = "" Then ErrBeep() : MsgBox(Msg(255, -1), 16, lblTitle.Text) : cmdF.Focus() : Exit Sub          'Select func
      'S$ (µµµ$(001:002)=cFF(002)=F1:µµµ$(003)=cFR(003)=MF:µµµ$(004)=cFR(004)=T:µµµ$(005)=cFR(005)=P) или
      '                    (µµµ$(004)=cFR(004)=P:µµµ$(005)=cFR(005)=T)
      SF_MF = txtMF.Text                                                                            'Stream
      SF_T = txtT.Text
      SF_P = txtP.Text
      SF_X = txtX.Text
      ' Only inputs enabled for the current function are required, so disabled ones may be blank.
      If cmdMF.Enabled Then
        If SF_MF = "" Then ErrBeep() : MsgBox(Msg(59, -1), 16, lblTitle.Text) : cmdMF.Focus() : Exit Sub    'Stream
      End If

      If cmdT.Enabled Then
        If SF_T = "" Then ErrBeep() : MsgBox(Msg(256, -1), 16, lblTitle.Text) : cmdT.Focus() : Exit Sub     'Temperature
      End If

      If cmdP.Enabled Then
        If SF_P = "" Then ErrBeep() : MsgBox(Msg(257, -1), 16, lblTitle.Text) : cmdP.Focus() : Exit Sub     'Pressure
      End If

      If cmdX.Enabled Then                          'F3:P,T
        If SF_X = "" And L_FuncPos2 <> 3 Then ErrBeep() : MsgBox(Msg(254, -1), 16, lblTitle.Text) : cmdX.Focus() : Exit Sub       'Wetness
      End If
      '-------------------------------------- Formula ----------------------------------------
      Select Case L_FuncPos2
        Case 0
          ErrBeep()
          Exit Sub
        Case Is <= 5
          EntroCode = L_FuncW
        Case Is <= 10
          EntroCode = L_FuncNW
      End Select

      ' Arguments go between "<" and ">", separated by ":", inside square brackets.
      EntroCode = "[" + EntroCode + "<"

      ' Positions 6, 7 and 9 add no arguments, which gives "[NWE<>]".
      Select Case L_FuncPos2
        ' Positions 1 and 2 put pressure or temperature before wetness, e.g. P "p1", X "x1" gives
        ' "[WE1<p1:x1>]".
        Case 1                                                                                       'F1:P,X
          SF_T = ""
          EntroCode = EntroCode + SF_P + ":" + SF_X
        Case 2                                                                                       'F2:T,X
          SF_P = ""
          EntroCode = EntroCode + SF_T + ":" + SF_X
        ' With T "t1", P "p1" and X empty this gives "[WE3<t1:p1>]"; with X "x1" it becomes
        ' "[WE3<t1:p1:x1>]".
        Case 3                                                                                       'F3:P,T,[x]
          EntroCode = EntroCode + SF_T + ":" + SF_P
          If SF_X <> "" Then EntroCode = EntroCode + ":" + SF_X
        Case 4                                                                                       'F4:T,P
          SF_X = ""
          EntroCode = EntroCode + SF_T + ":" + SF_P
        ' Like position 4, temperature comes before pressure.
        Case 5                                                                                       'F5:P,T
          SF_X = ""
          EntroCode = EntroCode + SF_T + ":" + SF_P
        ' SF_X is cleared first, so the code ends with an empty last field. For example, stream
        ' "m1", name "BRINE", T "t1" and P "p1" give "[NWE<m1:BRINE:t1:p1:>]".
        Case 8                                                                                       '8NW:X,Wi или F8:Mf,Wi,T,p
          SF_X = ""
          EntroCode = EntroCode + SF_MF + ":" + L_SelFN + ":" + SF_T + ":" + SF_P + ":" + SF_X
        Case 10                                                                                      '10.i.NWFL,STEAM:Mf,T,p или 10.i.F21:Mf,T,p
          SF_X = ""
          EntroCode = EntroCode + SF_MF + ":" + L_SelFN + ":" + SF_T + ":" + SF_P + ":" + SF_X
      End Select

      EntroCode = EntroCode + ">]"
    End Sub

        ''' <summary>
        ''' Esc and F1 are routed to the Cancel and Help buttons before the base dialog key handling
        ''' runs. The Help handler is empty, so F1 shows nothing.
        ''' </summary>
        Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
            '----------------- ESC, F1 ---------------
            If (keyData = Keys.Escape) Then
                cmdCancel.PerformClick()
            ElseIf (keyData = Keys.F1) Then
                cmdHelp.PerformClick()
            End If
            Return MyBase.ProcessDialogKey(keyData)
        End Function
    End Class
End Namespace
