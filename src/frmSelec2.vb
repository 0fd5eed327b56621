' A check-list dialog that lets the user pick variables of the kind named by SEL.DstTP and returns
' the choice as a bracketed text in SEL.SelDesc. Load fills the shared Arr2D table, sorting it
' except for tag lists, then FillListbox builds the padded list rows and DescForm sets the title.
' Sizing runs once by hand after Load and again on each ResizeEnd. For tag lists, clicking an item
' shows its latest imported value and cached units. OK joins the checked rows, and only a
' non-empty result clears FrmCanceled.
Option Strict On
Option Explicit On
Namespace Torlafen.Net
Public Class frmSelec2

    ''' <summary>
    ''' Source kind (src.src) whose values are imported from dated text files: GetLatestDate finds
    ''' the newest one.
    ''' </summary>
    Friend Enum eImpSrc
        Import = 6
    End Enum

    ''' <summary>
    ''' Set once the form has been grown for a long list, so later resizes by the user are not
    ''' undone.
    ''' </summary>
    Dim L_Resized As Boolean
    ''' <summary>
    ''' Common column width of the padded names, set by FillListbox and reused when a tag row is
    ''' rewritten on click.
    ''' </summary>
    Dim L_MaxLen As Integer
    ''' <summary>
    ''' Source index of the selected tag set, used by the click handler to read values and units.
    ''' </summary>
    Dim L_SrcIdx As Integer
    ''' <summary>
    ''' One row per listed item: column 0 holds the name, and column 1 holds the text shown after it
    ''' (units for tags).
    ''' </summary>
    Dim Arr2D(,) As String

    'NOTE: Language change not fully implemented.

    Private Sub frmSelec2_Load(ByVal sender As Object, e As EventArgs) Handles MyBase.Load

        L_Resized = False
        L_MaxLen = 0
        ' Stays True unless cmdOK_Click ends with a non-empty selection.
        FrmCanceled = True
        Dim DoSort = True
        ReDim Arr2D(0, 1)

        CursorWait2Current()
        Select Case SEL.DstTP
            Case "MF"
                Strms_NonEnergArray(Arr2D, False) 'False means "Take all streams."
            Case "HF"
                Strms_EnergArray(Arr2D)
            Case "T", "P", "X", "EPS", "V"
                Univ_Array(SEL.DstTP, Arr2D)
            Case "MTAG"
                Tags_Array(SEL.SelID, Arr2D)
                ' Tag rows keep the order Tags_Array gives them.
                L_SrcIdx = GetVectorIdx(1, SEL.SelID, src.ID)
                DoSort = False
            Case "TCH"
                NTypesInHistory(Arr2D)
        End Select
        If DoSort Then SortAndOrderArray(0, Arr2D, 0)

        FillListbox(Arr2D)

        DescForm()

        CursorDefault2Current()

        'Avoid extra error message, in case of cancellation:
        If Me.DialogResult = DialogResult.Cancel Then Exit Sub

        'During the load, the Resize didn't happen.
        'The auto-size that takes place when a Resize is applied, has to be done here.
        frmSelec2_ResizeEnd(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' When nothing could be listed, the form hides itself, shows an error naming the list kind,
    ''' clears the selection and cancels.
    ''' </summary>
    Private Sub Form_Activate()
        Dim ErrMsg As String = ""
        Dim ErrMsg2 As String = ""

        If Me.lstCheck.Items.Count = 0 Then
            Select Case SEL.DstTP
                Case "MF"
                    ErrMsg2 = Me.Text
                Case "HF"
                    ErrMsg2 = Me.Text
                Case "T"
                    ErrMsg2 = Msg(243, -1)
                Case "P"
                    ErrMsg2 = Msg(866, -1)
                Case "X"
                    ErrMsg2 = Msg(872, -1)
                Case "EPS"
                    ErrMsg2 = Msg(868, -1)
                Case "V"
                    ErrMsg2 = Msg(261, -1)
                Case "MTAG"
                    ErrMsg2 = Me.Text
                Case "TCH"
                    ErrMsg2 = "Variables previously set to N:"

            End Select

            ErrMsg = Msg(1174, -1)
            Me.Hide()
            ShowError(ErrMsg, ErrMsg2 & ":")
            SEL.SelDesc = ""
            DialogResult = DialogResult.Cancel
            Exit Sub
        End If

    End Sub

    Private Sub frmSelec2_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd

        Dim NumRecords As Integer

        If Not IsArrayOK(Arr2D) Then Exit Sub

        'During the Load, the Resize event also occurs... and moves the Height.
        NumRecords = Arr2D.GetUpperBound(0) + 1
        ' Example: 30 rows add (30 - 18) * 18 = 216 pixels, limited to the working area less 90,
        ' and the form is then centred vertically. With 18 rows the height does not change.
        If NumRecords > 17 And L_Resized = False Then

            Dim F_Height As Single = Me.Height + (NumRecords - 18) * 18.0F
            If F_Height > Screen.PrimaryScreen.WorkingArea.Height - 90 Then
                F_Height = Screen.PrimaryScreen.WorkingArea.Height - 90
            End If
            Me.Height = CInt(F_Height)
            Me.Top = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height) \ 2

            L_Resized = True

        End If

        ' Leaves room under the list for the OK button plus an 18-pixel margin.
        lstCheck.Height = Me.ClientSize.Height - cmdOK.Height - 18

    End Sub

    Private Sub lstCheck_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstCheck.SelectedIndexChanged

    End Sub

    Private Sub LstCheck_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstCheck.Click

        Dim Index As Integer
        Dim VariableName As String
        Dim State As CheckState
        Dim Units As String
        Dim TargetDate As Date
        Dim Value As String
        Dim Comment As String()
        Dim Measure As Double

        'Units are given in plain in the listbox to the right of the variable name:
        If SEL.DstTP <> "MTAG" Then Exit Sub

        With lstCheck
            Index = .SelectedIndex
            If Index < 0 Then Exit Sub
            VariableName = Arr2D(Index, 0).Trim

            State = .GetItemCheckState(Index)
            ' Not Checked here means the row is being switched on, so the value is fetched.
            ' Otherwise the row goes back to the bare name.
            If State <> CheckState.Checked Then
                TargetDate = Now
                ' Import sources take the newest file date instead of the current time.
                If src.src(L_SrcIdx) = eImpSrc.Import Then
                    TargetDate = GetLatestDate(L_SrcIdx)
                End If
                Value = ""
                If IsValueImported(L_SrcIdx, VariableName, TargetDate, True, False,
                                   "SNAP",
                                   Value, Comment) Then
                    If IsAppDbl(Value, Measure) Then
                        Measure = RoundAdv(Measure, 3)
                        ' Str puts a leading space before positive numbers, which separates the
                        ' value from the units.
                        Value = Str(Measure)
                    End If
                End If

                ' Units are looked up only once per row and then kept in Arr2D.
                If String.IsNullOrEmpty(Arr2D(Index, 1)) Then
                    Units = ""
                    If IsUnitRead(L_SrcIdx, VariableName, Units) Then
                        Units = GetStandardUnit(Units)
                        Arr2D(Index, 1) = Units
                    End If
                End If

                ' Re-pads the name to L_MaxLen so the units and value line up with the other rows.
                VariableName = Arr2D(Index, 0).PadRight(L_MaxLen, CChar(" ")).Substring(0, L_MaxLen)
                .Items(Index) = VariableName & "  " & Arr2D(Index, 1) & " " & Value
            Else
                .Items(Index) = VariableName
            End If
            CursorDefault2Current()
        End With


    End Sub

    Private Sub cmdCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdCancel.Click

        SEL.SelDesc = ""
        DialogResult = DialogResult.Cancel

    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdOK.Click

        Dim idx As Integer
        Dim A1 As String = ""
        Dim A2 As String = ">]"
        Dim Generic As String = ""
        Dim Single1 As String
        Dim Single2 As String
        Dim ValArr1() As String
        Dim ValArr2() As String
        Dim ItemsCount As Integer

        ' A1 and A2 wrap each checked name, e.g. "[T<" and ">]". Tag lists use Generic instead,
        ' and TCH uses no wrapper.
        Select Case SEL.DstTP
            Case "MTAG"
                Generic = "[" & SEL.SelID & "]:["
            Case "MF", "HF"
                A1 = "[S<"
            Case "TCH"
                'Don't add tags.
            Case Else
                A1 = "[" & SEL.DstTP & "<"
        End Select

        Single1 = ""
        Single2 = ""
        ReDim ValArr1(-1)
        ReDim ValArr2(-1)

        ItemsCount = lstCheck.Items.Count
        ' For MTAG and TCH, list index idx - 1 must equal the Arr2D row. This holds because
        ' FillListbox adds every row for those kinds.
        For idx = 1 To ItemsCount
            Select Case lstCheck.GetItemCheckState(idx - 1)
                Case CheckState.Checked
                    LineSplitting(lstCheck.Items(idx - 1).ToString, " ", Single1, "")
                    Select Case SEL.DstTP
                        Case "MTAG"
                            EnhanceVectorU(ValArr1, Arr2D(idx - 1, 0))
                            EnhanceVectorU(ValArr2, Arr2D(idx - 1, 1))
                        Case "TCH"
                            EnhanceVectorU(ValArr1, Arr2D(idx - 1, 0))
                        Case Else
                            EnhanceVectorU(ValArr1, A1 & Single1 & A2)
                    End Select
            End Select
        Next

        Select Case SEL.DstTP
            Case "MTAG"
                ' Tag result: "[SelID]:[name1;name2]:[unit1;unit2]".
                Generic = Generic & JoinStrings2(";", ValArr1)
                Single2 = JoinStrings2(";", ValArr2)
                SEL.SelDesc = Generic & "]:[" & Single2 & "]"
                ' Without this, the bracket frame alone would pass the empty check below.
                If ValArr1.Length = 0 Then SEL.SelDesc = ""
            Case "TCH"
                Generic = JoinStrings2(";", ValArr1)
                SEL.SelDesc = If(Generic, "")
            Case Else
                Generic = JoinStrings2(";", ValArr1)
                SEL.SelDesc = If(Generic, "")
        End Select

        ' With nothing checked, the dialog cancels and FrmCanceled stays True.
        If String.IsNullOrEmpty(SEL.SelDesc) Then
            DialogResult = DialogResult.Cancel
            Exit Sub
        End If

        DialogResult = DialogResult.OK
        FrmCanceled = False

    End Sub

    ''' <summary>
    ''' Sets the title by list kind. For tag lists, the title also shows the tag set name.
    ''' </summary>
    Sub DescForm()

        Select Case SEL.DstTP
            Case "MF"
                Me.Text = Msg(1575, -1)
            Case "HF"
                Me.Text = Msg(71, -1)
            Case "T"
                Me.Text = Msg(244, -1)
            Case "P"
                Me.Text = Msg(867, -1)
            Case "X"
                Me.Text = Msg(873, -1)
            Case "EPS"
                Me.Text = Msg(869, -1)
            Case "V"
                Me.Text = Msg(270, -1)
            Case "MTAG"
                Me.Text = Msg(1157, -1) & " """ & SEL.SelID & """: " & Msg(1337, -1)
            Case "TCH"
                Me.Text = "Set type N in the original task:"
        End Select

        SetTooltipText(cmdOK, Msg(1831, -1), True)

    End Sub

    ''' <summary>
    ''' Arrays are reference types, so trimming here changes the caller's table too.
    ''' </summary>
    Sub FillListbox(ByVal Arr2D(,) As String)

        Dim i As Integer
        Dim ub As Integer = UBound(Arr2D)
        Dim LenItem As Integer
        Dim MaxLen As Integer = 0
        Dim Txt As String
        Dim VarName As String
        Dim Pos As Integer
        Dim ValueT As String

        For i = 0 To ub
            ' Cuts each name at its first null character. With none found, the whole string is
            ' kept before trimming.
            LenItem = InStr(Arr2D(i, 0), vbNullChar)
            If LenItem = 0 Then LenItem = Len(Arr2D(i, 0)) + 1
            Arr2D(i, 0) = Arr2D(i, 0).Substring(0, LenItem - 1).Trim
            If MaxLen < Len(Arr2D(i, 0)) Then MaxLen = Len(Arr2D(i, 0))
        Next

        lstCheck.Items.Clear()

        ' When every name is empty, the list stays empty.
        If MaxLen = 0 Then Exit Sub
        ' Short names get ten extra columns. Example: a longest name of 8 gives width 18, while 25
        ' stays 25.
        If MaxLen < 20 Then MaxLen = MaxLen + 10
        L_MaxLen = MaxLen
        For i = 0 To ub
            VarName = Arr2D(i, 0).PadRight(MaxLen, CChar(" ")).Substring(0, MaxLen)
            Pos = GetVarPos(SEL.DstTP, VarName.Trim, "")
            ValueT = GetValType(SEL.DstTP, Pos, 0)
            ' Keeps only the first character of the value type, and an empty type becomes "".
            ValueT = (ValueT & " ").Substring(0, 1).Trim
            Select Case SEL.DstTP
                Case "TCH"
                    Txt = VarName & "  " & Arr2D(i, 1)
                    lstCheck.Items.Add(Txt)
                Case Else
                    ' Other kinds list only variables whose type matches ValTP.M, so their list
                    ' can be shorter than Arr2D. OK therefore reads their names from the list
                    ' text.
                    If ValueT = ValTP.M OrElse SEL.DstTP = "MTAG" Then
                        Txt = VarName & "  " & Arr2D(i, 1)
                        lstCheck.Items.Add(Txt)
                    End If
            End Select
        Next

        lstCheck.Visible = True

    End Sub
End Class
End Namespace
