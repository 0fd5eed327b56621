Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmUDE
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdPS As System.Windows.Forms.Button
    Friend WithEvents cmdInfo As System.Windows.Forms.Button
    Friend WithEvents cmdDown As System.Windows.Forms.Button
    Friend WithEvents cmdUp As System.Windows.Forms.Button
    Friend WithEvents cmdClip As System.Windows.Forms.Button
    Friend WithEvents cmdMol As System.Windows.Forms.Button
    Friend WithEvents cmdBest As System.Windows.Forms.Button
    Friend WithEvents cmdStod As System.Windows.Forms.Button
    Friend WithEvents cmdBest2 As System.Windows.Forms.Button

    ''' <summary>
    ''' The fields below are not WithEvents, so no Handles clause can bind to them. Being Private,
    ''' they can only be changed by code inside frmUDE, and each form instance holds its own copy.
    ''' </summary>
    Private BDT_Old As M02_Declar.TypeBDT
    ''' <summary>
    ''' A Boolean field starts as False in every new instance until code assigns it.
    ''' </summary>
    Private L_Activated As Boolean
    ''' <summary>
    ''' Integer fields start at 0 in every new instance, so any code reading one before assignment
    ''' sees 0.
    ''' </summary>
    Private L_KeyCode As Integer
    Private L_Shift As Integer
    Private L_EqPos As Integer

    ' ******************************************************************************************
    '   EQUATION TEXT AND LISTS
    '
    ''' <summary>
    ''' Puts Txt into the equation at the caret, over any selection. A function inserted with
    ''' empty parentheses leaves the caret between them for its argument.
    ''' </summary>
    Private Sub Code_Append(ByVal Txt As String)
        Dim Pos As Integer = txtCode.SelectionStart
        txtCode.SelectedText = Txt
        Pos += Txt.Length
        If Txt.EndsWith("()") Then Pos -= 1
        txtCode.Focus()
        txtCode.SelectionStart = Pos
        txtCode.SelectionLength = 0
    End Sub

    ''' <summary>
    ''' A quantity of the kind IDChars chosen in frmSelec, given back as an equation reference
    ''' such as [T&lt;T101&gt;]; flows of streams are written with S.
    ''' </summary>
    Private Function QtySelected(ByVal IDChars As String, ByRef Code As String, ByRef Pos As Integer) As Boolean
        Code = ""
        SEL.DstTP = IDChars
        SEL.SelID = ""
        SEL.SelPos = 0
        Dim F As New frmSelec
        If F.ShowDialog() <> Windows.Forms.DialogResult.OK OrElse SEL.SelID = "" Then Return False
        Dim TP As String = MinusChar(IDChars, "+")
        If TP = "MF" OrElse TP = "HF" OrElse TP = "MF+M" Then TP = "S"
        Code = "[" & TP & "<" & SEL.SelID & ">]"
        Pos = SEL.SelPos
        Return True
    End Function

    ''' <summary>
    ''' The equations of one tab, as CountUdes counts them: 0 preprocessing functions (Used 0 and
    ''' -1), 1 model equations in and out of use (Used 1 and 2), 2 postprocessing (Used 3).
    ''' </summary>
    Private Sub FillListUDE(ByVal TheList As ListBox, ByVal TabIdx As Integer)
        IgnoreClickOld = IgnoreClick
        IgnoreClick = True
        TheList.Items.Clear()
        For i As Integer = 1 To BDT.UDE.n
            Dim Used As Integer = BDT.UDE.Used(i)
            Dim OfTab As Boolean
            Select Case TabIdx
                Case 0 : OfTab = (Used = 0 OrElse Used = -1)
                Case 1 : OfTab = (Used = 1 OrElse Used = 2)
                Case Else : OfTab = (Used = 3)
            End Select
            If OfTab Then TheList.Items.Add(BDT.UDE.ID(i))
        Next
        IgnoreClick = IgnoreClickOld
    End Sub

    ''' <summary>
    ''' The property models (IHF) that the equations may call.
    ''' </summary>
    Private Sub FillListUDE2(ByVal TheList As ListBox, ByVal TabIdx As Integer)
        Dim Fct2D(,) As String = New String(-1, -1) {}
        TheList.Items.Clear()
        FillFuncArray4(Fct2D)
        For i As Integer = 0 To UBound(Fct2D, 1)
            If Fct2D(i, 0) <> "" Then TheList.Items.Add(Fct2D(i, 0))
        Next
    End Sub

    Private Sub SetControls()
        chkInUse.Visible = (PAR.TabIdx = 1)
        lblUsed.Visible = (PAR.TabIdx <> 1)
        cmdDelete.Enabled = lstEquation.Items.Count > 0
        cmdHTC.Enabled = BDT.Exch.n > 0
        cmdHTC2.Enabled = BDT.nEnS > 0
        lblModels.Visible = lstEquation2.Items.Count > 0
        lstEquation2.Visible = lblModels.Visible
    End Sub

    Private Sub DescForm()
        Select Case PAR.TabIdx
            Case 0 : Me.Text = Msg(1906, -1)
            Case 1 : Me.Text = Msg(1907, -1)
            Case 2 : Me.Text = Msg(1897, -1)
            Case Else : Me.Text = Msg(2107, -1)
        End Select
        Me.Text = PrunedText(Me.Text, "&")
        lblTitle.Text = GetTaskCapt(False, True)
        SetHelpID(Me, 104)
    End Sub

    ''' <summary>
    ''' The kind of equation ID, as the task data listing names it.
    ''' </summary>
    Public Function GetTypeDesc(ByVal ID As String) As String
        Dim Pos As Integer = GetVectorIdx(1, ID, BDT.UDE.ID)
        If Pos < 1 Then Return ""
        Select Case BDT.UDE.Used(Pos)
            Case 0 : Return Msg(2088, -1)
            Case 3 : Return Msg(2107, -1)
            Case Else : Return Msg(2091, -1)
        End Select
    End Function

    ''' <summary>
    ''' A flow kept from going negative: {Code.GE.0}.
    ''' </summary>
    Private Function GetNonNegativeCondition(ByVal Code As String) As String
        Return "{" & Code & ".GE.0}"
    End Function

    ''' <summary>
    ''' A limit of the concentration of a component in a stream, chosen in frmCLimit as a
    ''' minimum (.GE.) or a maximum (.LE.) in percent.
    ''' </summary>
    Private Function CLimitSet(ByVal StrmCode As String, ByVal CompCode As String, ByRef UDE As String) As Boolean
        UDE = ""
        SEL_Old = CloneObj(SEL)
        SEL.SelID = GetSubstring(StrmCode, "<", ">")
        SEL.DstTP = GetSubstring(CompCode, "<", ">")
        Dim F As New frmCLimit
        Dim OK As Boolean = (F.ShowDialog() = Windows.Forms.DialogResult.OK)
        If OK Then UDE = "{" & MergeCodes("C", StrmCode, CompCode) & If(SEL.SelPos = 0, ".GE.", ".LE.") & SEL.SelID & "}"
        SEL = CloneObj(SEL_Old)
        SEL.ForUDF = (PAR.TabIdx = 3)
        Return OK
    End Function

    ''' <summary>
    ''' An equation of an exchanger's heat transfer coefficient or duty starts with
    ''' [HTC&lt;E&gt;] or [Q&lt;E&gt;].
    ''' </summary>
    Private Function IsEquationForExch(ByVal Code As String, ByRef ExchID As String, ByRef ExchTP As String, ByRef ExchAux As Integer) As Boolean
        Code = UCase(Trim(Code))
        ExchAux = 0
        For Each TP As String In {"HTC", "Q"}
            If Code.StartsWith("[" & TP & "<") Then
                ExchTP = TP
                ExchID = GetSubstring(Code, "<", ">")
                Return GetVectorIdx(1, ExchID, BDT.Exch.ID) > 0
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' The equation being edited has a name and a text.
    ''' </summary>
    Private Function IsCurrUDEOK() As Boolean
        Return Trim(txtName.Text) <> "" AndAlso Trim(txtCode.Text) <> ""
    End Function

    Private Function IsHFluxSelected(ByRef StrmID As String) As Boolean
        Dim Code As String = "", Pos As Integer
        If Not QtySelected("HF", Code, Pos) Then Return False
        StrmID = GetSubstring(Code, "<", ">")
        Return StrmID <> ""
    End Function

    ''' <summary>
    ''' A concentration equation built in frmConc (WMS dry basis, MCMS molar), taken into the
    ''' task as the exchanger equations are.
    ''' </summary>
    Private Sub CreateConcUDE(ByVal ConcTP As String)
        Dim EqPos As Integer
        SEL_Old = CloneObj(SEL)
        SEL.DstTP = ConcTP
        TE.Initialize()
        TE.ID(1) = txtName.Text
        TE.Desc(1) = txtDesc.Text
        TE.UDE(1) = txtCode.Text
        Dim F As New frmConc
        If F.ShowDialog() = Windows.Forms.DialogResult.OK AndAlso TE.ID(1) <> "" Then
            If TE.Pos(1) = 0 Then
                AddEquation(TE.ID(1), TE.Desc(1), TE.UDE(1), PAR.TabIdx, EqPos)
            Else
                UpdateEquation(TE.ID(1), TE.Desc(1), TE.UDE(1), BDT.UDE.Used(TE.Pos(1)), EqPos)
            End If
            FillListUDE(lstEquation, PAR.TabIdx)
            lstEquation.SelectedIndex = GetListboxIdx(TE.ID(1), lstEquation)
            txtName.Text = TE.ID(1)
            txtDesc.Text = TE.Desc(1)
            txtCode.Text = ConvertReferences(TE.UDE(1), False)
            L_EqPos = EqPos
        End If
        TE.Initialize()
        SEL = CloneObj(SEL_Old)
        SEL.ForUDF = (PAR.TabIdx = 3)
    End Sub
End Class
End Namespace
