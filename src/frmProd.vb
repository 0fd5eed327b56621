' Dialog that edits one of four alternative parameter sets for the node selected by PAR.VarIdx.
' Load fills it through LoadNodeInfo, OK writes it back through SaveHistInfo, and Excel exports
' the chosen set as a two-row sheet. The four radio buttons pick a set, only that set's group box
' is enabled, and L_Index holds the pick, or -1 before there is one. Each of the 40 Text1 and
' Label1 slots is column + 10 × group; columns 0–7 are real controls and 8–9 are Nothing. Columns
' 0–4 and 5–7 map to slots 1–5 and 10–12 of the 15-entry L_Values and L_Labels arrays, and per-box
' key handlers share L_KeyDownTxt and route input through Text1_KeyPress, Text1_KeyUp and
' MoveToNeighbor by slot number.
Namespace Torlafen.Net
Public Class frmProd
    ''' <summary>
    ''' Text of the active box captured on KeyDown and KeyUp; Text1_KeyUp passes the KeyDown
    ''' snapshot to Text_KeyUp together with the box.
    ''' </summary>
    Dim L_KeyDownTxt As String, L_KeyUpTxt As String
    ''' <summary>
    ''' Selected group 0–3, or -1 until a radio button handler runs; it picks the slot block 10 ×
    ''' L_Index used by ReadForm, the key filters and the export.
    ''' </summary>
    Dim L_Index As Integer
    ''' <summary>
    ''' Labels and values of the selected group in a 15-slot layout: slot 0 holds the group number,
    ''' slots 1–5 columns 0–4 and slots 10–12 columns 5–7; no box of this form maps to slots 6–9 or
    ''' 13–14.
    ''' </summary>
    Dim L_Labels() As String
    Dim L_Values() As String
    Dim Option1(3) As RadioButton
    Dim Frame1(3) As GroupBox
    ''' <summary>
    ''' Text1 and Label1 use 40 slots so that index = column + 10 × group, e.g. Text127 sits in slot
    ''' 27, group 2, column 7.
    ''' </summary>
    Dim Label1(39) As Label
    Dim Text1(39) As TextBox

    Private Sub frmProd_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Any error jumps to EndSub, which skips the remaining steps including FormDesc and ends
        ' the dialog as Cancel.
        On Error GoTo EndSub

        CursorWait2Current()

        Me.Font = GetFontObj(Me.Font, CFG.Charset, CFG.FName)

        ' The arrays must be built before any step below indexes them; the Nothing entries keep
        ' each group starting on a multiple of 10.
        Option1 = New RadioButton() {Option10, Option11, Option12, Option13}
        Frame1 = New GroupBox() {Frame10, Frame11, Frame12, Frame13}

        Text1 = New TextBox() {Text10, Text11, Text12, Text13, Text14, Text15, Text16, Text17, Nothing, Nothing, Text110, Text111, Text112, Text113, Text114, Text115, Text116, Text117, Nothing, Nothing, Text120, Text121, Text122, Text123, Text124, Text125, Text126, Text127, Nothing, Nothing, Text130, Text131, Text132, Text133, Text134, Text135, Text136, Text137, Nothing, Nothing}
        Label1 = New Label() {Label10, Label11, Label12, Label13, Label14, Label15, Label16, Label17, Nothing, Nothing, Label110, Label111, Label112, Label113, Label114, Label115, Label116, Label117, Nothing, Nothing, Label120, Label121, Label122, Label123, Label124, Label125, Label126, Label127, Nothing, Nothing, Label130, Label131, Label132, Label133, Label134, Label135, Label136, Label137, Nothing, Nothing}

        ' Slots whose box and label are hidden for good, matching the empty label entries in
        ' FormDesc: group 0 keeps columns 0, 1, 5, 6, 7; group 1 columns 0–6; group 2 columns 0
        ' and 5; group 3 columns 0, 1, 5, 6, 7.
        Dim intArr() As Integer = {2, 3, 4, 17, 21, 22, 23, 24, 26, 27, 32, 33, 34}
        ' LoadNodeInfo receives L_Values already sized to 15 entries.
        ReDim L_Values(14)
        ReDim L_Labels(14)

        L_Index = -1
        Dim I, J As Integer

        For J = 0 To UBound(intArr)
            I = intArr(J)
            Label1(I).Visible = False
            Text1(I).Visible = False
            Text1(I).Text = ""
        Next J

        ' All groups start disabled; the Checked assignment below, or a later click, enables one
        ' of them through Option1_Click.
        For I = LBound(Frame1) To UBound(Frame1)
            Frame1(I).Enabled = False
        Next I

        ' The IsNothing test skips the padding slots 8, 9, 18, 19 and so on.
        For I = LBound(Text1) To UBound(Text1)
            If IsNothing(Text1(I)) = False Then
                Text1(I).Text = ""
            End If
        Next I

        ' A blank slot 0 after this call means no group was stored, and the dialog opens with
        ' nothing selected and OK off.
        LoadNodeInfo(BDT.BalTime2, PAR.VarIdx, L_Values, True)

        ' OK stays off until Option1_Click runs, so cmdOK_Click never passes an L_Index of -1 to
        ' ReadForm.
        cmdOK.Enabled = False
        ' Trim also makes an all-space slot 0 count as blank.
        If Trim(L_Values(0)) <> "" Then
            L_Index = Val(L_Values(0))
            ' Worked case: L_Index 2 and I 0 give J 20, so Text1(20) gets L_Values(1); in the
            ' second loop I 5 gives J 25 from L_Values(10). Hidden boxes get text as well, but
            ' ReadForm ignores them. A slot 0 outside 0–3 makes the indexing fail and sends Load
            ' to EndSub.
            For I = 0 To 4
                J = I + 10 * L_Index
                Text1(J).Text = L_Values(1 + I)
            Next I

            For I = 5 To 7
                J = I + 10 * L_Index
                Text1(J).Text = L_Values(5 + I)
            Next I

            ' Setting Checked raises CheckedChanged, which calls Option1_Click to enable this
            ' group's frame and OK and to set L_Index again.
            Option1(L_Index).Checked = True
        End If

        ' Fills the labels of all four groups, not only the selected one.
        FormDesc()

' Reached on success and on error alike, so the wait cursor is reset in both cases, and G_LoadErr
' records whether Load failed.
EndSub:
        CursorDefault2Current()
        G_LoadErr = (Err.Number <> 0)
        On Error GoTo 0
        If G_LoadErr = True Then
            ErrBeep()
            DialogResult = DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' ReadForm must run first: SaveHistInfo takes the arrays as they stand, and an earlier export
    ''' may have blanked slot 0, which ReadForm rewrites with the group number.
    ''' </summary>
    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        ReadForm(L_Index, L_Labels, L_Values)
        SaveHistInfo(BDT.BalTime2, PAR.VarIdx, L_Values)

        DialogResult = DialogResult.OK
    End Sub

    Private Sub cmdExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExcel.Click
        Dim ShTitle, NodeName As String

        ' The title is the window title that FormDesc builds; the sheet is named NODE.
        ShTitle = Text
        NodeName = "NODE"
        ' Index 0 of both arrays stays unset; entry 1 holds the selected group's name and entry 2
        ' the Msg(1626) text, each paired with "@".
        Dim LabNode(2), LabVal(UBound(LabNode)) As String
        ' With L_Index -1 no case matches, and the Exit below stops before anything is written.
        Select Case L_Index
            Case 0 : LabNode(1) = Msg(2183, -1)
            Case 1 : LabNode(1) = Msg(2184, -1)
            Case 2 : LabNode(1) = Msg(2185, -1)
            Case 3 : LabNode(1) = Msg(2186, -1)
        End Select
        LabNode(2) = Msg(1626, -1)
        LabVal(1) = "@" : LabVal(2) = "@"
        If L_Index < 0 Then Exit Sub
        ' GetResultArray reads L_Labels and L_Values, not the boxes, so they are refreshed here
        ' first.
        ReadForm(L_Index, L_Labels, L_Values)
        G_Exc.Arr = GetResultArray()
        PrepareExcelPath("PRINT")
        ' Every argument is a one-element array, so a single sheet is written with ShTitle, the
        ' NODE name and the table.
        SaveExcelSheets(Me, {ShTitle}, {NodeName}, {LabNode}, {LabVal}, {G_Exc.Arr}, 7)
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ' Passes the form's Tag as text, so Tag must hold a value by the time Help is clicked.
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click
        DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' Each radio button passes its fixed group number; CheckedChanged fires both when a button
    ''' becomes checked and when it is cleared, and Option1_Click runs for either without testing
    ''' Checked.
    ''' </summary>
    Private Sub Option10_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Option10.CheckedChanged
        Option1_Click(0)
    End Sub

    Private Sub Option11_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Option11.CheckedChanged
        Option1_Click(1)
    End Sub

    Private Sub Option12_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Option12.CheckedChanged
        Option1_Click(2)
    End Sub

    Private Sub Option13_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Option13.CheckedChanged
        Option1_Click(3)
    End Sub


    Private Sub Text10_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text10.TextChanged
    End Sub

    ''' <summary>
    ''' All boxes share this three-handler pattern, differing only in the slot number: KeyDown
    ''' stores the text before the key acts and lets MoveToNeighbor handle Enter and the arrow keys.
    ''' </summary>
    Private Sub Text10_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text10.KeyDown
        L_KeyDownTxt = Text1(0).Text
        MoveToNeighbor(e.KeyCode, 0)
    End Sub
    ''' <summary>
    ''' KeyAscii goes ByRef so Text1_KeyPress can replace or zero it, and the result is written back
    ''' as the event's character.
    ''' </summary>
    Private Sub Text10_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text10.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(0, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    ''' <summary>
    ''' KeyUp records the new text and lets Text1_KeyUp process the key against the KeyDown
    ''' snapshot.
    ''' </summary>
    Private Sub Text10_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text10.KeyUp
        L_KeyUpTxt = Text1(0).Text
        Text1_KeyUp(0, CInt(e.KeyCode))
    End Sub

    Private Sub Text11_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text11.KeyDown
        L_KeyDownTxt = Text1(1).Text
        MoveToNeighbor(e.KeyCode, 1)
    End Sub
    Private Sub Text11_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text11.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(1, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text11_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text11.KeyUp
        L_KeyUpTxt = Text1(1).Text
        Text1_KeyUp(1, CInt(e.KeyCode))
    End Sub

    Private Sub Text12_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text12.KeyDown
        L_KeyDownTxt = Text1(2).Text
        MoveToNeighbor(e.KeyCode, 2)
    End Sub
    Private Sub Text12_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text12.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(2, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text12_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text12.KeyUp
        L_KeyUpTxt = Text1(2).Text
        Text1_KeyUp(2, CInt(e.KeyCode))
    End Sub


    Private Sub Text13_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text13.KeyDown
        L_KeyDownTxt = Text1(3).Text
        MoveToNeighbor(e.KeyCode, 3)
    End Sub
    Private Sub Text13_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text13.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(3, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text13_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text13.KeyUp
        L_KeyUpTxt = Text1(3).Text
        Text1_KeyUp(3, CInt(e.KeyCode))
    End Sub

    Private Sub Text14_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text14.KeyDown
        L_KeyDownTxt = Text1(4).Text
        MoveToNeighbor(e.KeyCode, 4)
    End Sub
    Private Sub Text14_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text14.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(4, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text14_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text14.KeyUp
        L_KeyUpTxt = Text1(4).Text
        Text1_KeyUp(4, CInt(e.KeyCode))
    End Sub

    Private Sub Text15_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text15.KeyDown
        L_KeyDownTxt = Text1(5).Text
        MoveToNeighbor(e.KeyCode, 5)
    End Sub
    Private Sub Text15_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text15.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(5, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text15_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text15.KeyUp
        L_KeyUpTxt = Text1(5).Text
        Text1_KeyUp(5, CInt(e.KeyCode))
    End Sub

    Private Sub Text16_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text16.KeyDown
        L_KeyDownTxt = Text1(6).Text
        MoveToNeighbor(e.KeyCode, 6)
    End Sub
    Private Sub Text16_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text16.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(6, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text16_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text16.KeyUp
        L_KeyUpTxt = Text1(6).Text
        Text1_KeyUp(6, CInt(e.KeyCode))
    End Sub


    Private Sub Text17_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text17.KeyDown
        L_KeyDownTxt = Text1(7).Text
        MoveToNeighbor(e.KeyCode, 7)
    End Sub
    Private Sub Text17_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text17.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(7, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text17_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text17.KeyUp
        L_KeyUpTxt = Text1(7).Text
        Text1_KeyUp(7, CInt(e.KeyCode))
    End Sub


    ''' <summary>
    ''' Group 1 boxes, slots 10–17.
    ''' </summary>
    Private Sub Text110_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text110.KeyDown
        L_KeyDownTxt = Text1(10).Text
        MoveToNeighbor(e.KeyCode, 10)
    End Sub
    Private Sub Text110_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text110.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(10, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text110_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text110.KeyUp
        L_KeyUpTxt = Text1(10).Text
        Text1_KeyUp(10, CInt(e.KeyCode))
    End Sub

    Private Sub Text111_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text111.KeyDown
        L_KeyDownTxt = Text1(11).Text
        MoveToNeighbor(e.KeyCode, 11)
    End Sub
    Private Sub Text111_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text111.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(11, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text111_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text111.KeyUp
        L_KeyUpTxt = Text1(11).Text
        Text1_KeyUp(11, CInt(e.KeyCode))
    End Sub

    Private Sub Text112_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text112.KeyDown
        L_KeyDownTxt = Text1(12).Text
        MoveToNeighbor(e.KeyCode, 12)
    End Sub
    Private Sub Text112_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text112.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(12, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text112_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text112.KeyUp
        L_KeyUpTxt = Text1(12).Text
        Text1_KeyUp(12, CInt(e.KeyCode))
    End Sub


    Private Sub Text113_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text113.KeyDown
        L_KeyDownTxt = Text1(13).Text
        MoveToNeighbor(e.KeyCode, 13)
    End Sub
    Private Sub Text113_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text113.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(13, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text113_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text113.KeyUp
        L_KeyUpTxt = Text1(13).Text
        Text1_KeyUp(13, CInt(e.KeyCode))
    End Sub

    Private Sub Text114_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text114.KeyDown
        L_KeyDownTxt = Text1(14).Text
        MoveToNeighbor(e.KeyCode, 14)
    End Sub
    Private Sub Text114_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text114.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(14, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text114_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text114.KeyUp
        L_KeyUpTxt = Text1(14).Text
        Text1_KeyUp(14, CInt(e.KeyCode))
    End Sub

    Private Sub Text115_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text115.KeyDown
        L_KeyDownTxt = Text1(15).Text
        MoveToNeighbor(e.KeyCode, 15)
    End Sub
    Private Sub Text115_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text115.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(15, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text115_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text115.KeyUp
        L_KeyUpTxt = Text1(15).Text
        Text1_KeyUp(15, CInt(e.KeyCode))
    End Sub

    Private Sub Text116_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text116.KeyDown
        L_KeyDownTxt = Text1(16).Text
        MoveToNeighbor(e.KeyCode, 16)
    End Sub
    Private Sub Text116_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text116.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(16, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text116_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text116.KeyUp
        L_KeyUpTxt = Text1(16).Text
        Text1_KeyUp(16, CInt(e.KeyCode))
    End Sub


    Private Sub Text117_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text117.KeyDown
        L_KeyDownTxt = Text1(17).Text
        MoveToNeighbor(e.KeyCode, 17)
    End Sub
    Private Sub Text117_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text117.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(17, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text117_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text117.KeyUp
        L_KeyUpTxt = Text1(17).Text
        Text1_KeyUp(17, CInt(e.KeyCode))
    End Sub

    ''' <summary>
    ''' Group 2 boxes, slots 20–27.
    ''' </summary>
    Private Sub Text120_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text120.KeyDown
        L_KeyDownTxt = Text1(20).Text
        MoveToNeighbor(e.KeyCode, 20)
    End Sub
    Private Sub Text120_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text120.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(20, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text120_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text120.KeyUp
        L_KeyUpTxt = Text1(20).Text
        Text1_KeyUp(20, CInt(e.KeyCode))
    End Sub

    Private Sub Text121_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text121.KeyDown
        L_KeyDownTxt = Text1(21).Text
        MoveToNeighbor(e.KeyCode, 21)
    End Sub
    Private Sub Text121_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text121.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(21, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text121_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text121.KeyUp
        L_KeyUpTxt = Text1(21).Text
        Text1_KeyUp(21, CInt(e.KeyCode))
    End Sub

    Private Sub Text122_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text122.KeyDown
        L_KeyDownTxt = Text1(22).Text
        MoveToNeighbor(e.KeyCode, 22)
    End Sub
    Private Sub Text122_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text122.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(22, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text122_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text122.KeyUp
        L_KeyUpTxt = Text1(22).Text
        Text1_KeyUp(22, CInt(e.KeyCode))
    End Sub


    Private Sub Text123_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text123.KeyDown
        L_KeyDownTxt = Text1(23).Text
        MoveToNeighbor(e.KeyCode, 23)
    End Sub
    Private Sub Text123_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text123.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(23, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text123_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text123.KeyUp
        L_KeyUpTxt = Text1(23).Text
        Text1_KeyUp(23, CInt(e.KeyCode))
    End Sub

    Private Sub Text124_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text124.KeyDown
        L_KeyDownTxt = Text1(24).Text
        MoveToNeighbor(e.KeyCode, 24)
    End Sub
    Private Sub Text124_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text124.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(24, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text124_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text124.KeyUp
        L_KeyUpTxt = Text1(24).Text
        Text1_KeyUp(24, CInt(e.KeyCode))
    End Sub

    Private Sub Text125_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text125.KeyDown
        L_KeyDownTxt = Text1(25).Text
        MoveToNeighbor(e.KeyCode, 25)
    End Sub
    Private Sub Text125_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text125.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(25, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text125_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text125.KeyUp
        L_KeyUpTxt = Text1(25).Text
        Text1_KeyUp(25, CInt(e.KeyCode))
    End Sub

    Private Sub Text126_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text126.KeyDown
        L_KeyDownTxt = Text1(26).Text
        MoveToNeighbor(e.KeyCode, 26)
    End Sub
    Private Sub Text126_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text126.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(26, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text126_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text126.KeyUp
        L_KeyUpTxt = Text1(26).Text
        Text1_KeyUp(26, CInt(e.KeyCode))
    End Sub


    Private Sub Text127_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text127.KeyDown
        L_KeyDownTxt = Text1(27).Text
        MoveToNeighbor(e.KeyCode, 27)
    End Sub
    Private Sub Text127_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text127.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(27, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text127_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text127.KeyUp
        L_KeyUpTxt = Text1(27).Text
        Text1_KeyUp(27, CInt(e.KeyCode))
    End Sub

    ''' <summary>
    ''' Group 3 boxes, slots 30–37.
    ''' </summary>
    Private Sub Text130_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text130.KeyDown
        L_KeyDownTxt = Text1(30).Text
        MoveToNeighbor(e.KeyCode, 30)
    End Sub
    Private Sub Text130_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text130.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(30, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text130_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text130.KeyUp
        L_KeyUpTxt = Text1(30).Text
        Text1_KeyUp(30, CInt(e.KeyCode))
    End Sub

    Private Sub Text131_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text131.KeyDown
        L_KeyDownTxt = Text1(31).Text
        MoveToNeighbor(e.KeyCode, 31)
    End Sub
    Private Sub Text131_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text131.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(31, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text131_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text131.KeyUp
        L_KeyUpTxt = Text1(31).Text
        Text1_KeyUp(31, CInt(e.KeyCode))
    End Sub

    Private Sub Text132_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text132.KeyDown
        L_KeyDownTxt = Text1(32).Text
        MoveToNeighbor(e.KeyCode, 32)
    End Sub
    Private Sub Text132_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text132.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(32, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text132_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text132.KeyUp
        L_KeyUpTxt = Text1(32).Text
        Text1_KeyUp(32, CInt(e.KeyCode))
    End Sub


    Private Sub Text133_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text133.KeyDown
        L_KeyDownTxt = Text1(33).Text
        MoveToNeighbor(e.KeyCode, 33)
    End Sub
    Private Sub Text133_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text133.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(33, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text133_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text133.KeyUp
        L_KeyUpTxt = Text1(33).Text
        Text1_KeyUp(33, CInt(e.KeyCode))
    End Sub

    Private Sub Text134_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text134.KeyDown
        L_KeyDownTxt = Text1(34).Text
        MoveToNeighbor(e.KeyCode, 34)
    End Sub
    Private Sub Text134_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text134.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(34, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text134_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text134.KeyUp
        L_KeyUpTxt = Text1(34).Text
        Text1_KeyUp(34, CInt(e.KeyCode))
    End Sub

    Private Sub Text135_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text135.KeyDown
        L_KeyDownTxt = Text1(35).Text
        MoveToNeighbor(e.KeyCode, 35)
    End Sub
    Private Sub Text135_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text135.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(35, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text135_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text135.KeyUp
        L_KeyUpTxt = Text1(35).Text
        Text1_KeyUp(35, CInt(e.KeyCode))
    End Sub

    Private Sub Text136_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text136.KeyDown
        L_KeyDownTxt = Text1(36).Text
        MoveToNeighbor(e.KeyCode, 36)
    End Sub
    Private Sub Text136_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text136.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(36, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text136_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text136.KeyUp
        L_KeyUpTxt = Text1(36).Text
        Text1_KeyUp(36, CInt(e.KeyCode))
    End Sub

    Private Sub Text137_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text137.KeyDown
        L_KeyDownTxt = Text1(37).Text
        MoveToNeighbor(e.KeyCode, 37)
    End Sub
    Private Sub Text137_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text137.KeyPress
        Dim KeyAscii As Integer = Asc(e.KeyChar)
        Text1_KeyPress(37, KeyAscii)
        e.KeyChar = Chr(KeyAscii)
    End Sub

    Private Sub Text137_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text137.KeyUp
        L_KeyUpTxt = Text1(37).Text
        Text1_KeyUp(37, CInt(e.KeyCode))
    End Sub

    ''' <summary>
    ''' Builds the window title, the four option captions, the labels of every group and the button
    ''' texts and tooltips; Load calls it after the boxes are filled.
    ''' </summary>
    Public Sub FormDesc()

        Text = Msg(50, -1) & " " & BDT.Node.ID(PAR.VarIdx)
        ' The description in parentheses is added only when it is not empty.
        If Not BDT.Node.Desc(PAR.VarIdx) = "" Then Text = Text & " (" & BDT.Node.Desc(PAR.VarIdx) & ")"

        Dim I, J, K As Integer
        Dim LabsProd() As String = Nothing
        ' LabsProd uses the same 15-slot layout as L_Labels: entries 1–5 label columns 0–4 and
        ' entries 10–12 label columns 5–7.
        For I = LBound(Option1) To UBound(Option1)

            Select Case I
                ' "&1" to "&4" make the digits the options' access keys.
                Case 0 : Option1(I).Text = "&1-" & Msg(2183, -1) : LabsProd = New String() {"", Msg(2177, -1), Msg(2178, -1), "", "", "", "", "", "", "", Msg(2175, -1), Msg(2180, -1), Msg(2181, -1), "", ""}
                Case 1 : Option1(I).Text = "&2-" & Msg(2184, -1) : LabsProd = New String() {"", Msg(2170, -1), Msg(2171, -1), Msg(2172, -1), Msg(2173, -1), Msg(2174, -1), "", "", "", "", Msg(2175, -1), Msg(2176, -1), "", "", ""}
                Case 2 : Option1(I).Text = "&3-" & Msg(2185, -1) : LabsProd = New String() {"", Msg(2182, -1), "", "", "", "", "", "", "", "", Msg(2175, -1), "", "", "", ""}
                Case 3 : Option1(I).Text = "&4-" & Msg(2186, -1) : LabsProd = New String() {"", Msg(2177, -1), Msg(2178, -1), "", "", "", "", "", "", "", Msg(2175, -1), Msg(2187, -1), Msg(2188, -1), "", ""}
            End Select
            ' K - 1 turns entry J into column J - 1, e.g. group 3 entry 2 gives K 32 and sets
            ' Label1(31). Skipping empty entries also keeps the loop off the Nothing slots, since
            ' entries 6–9 are empty in every case.
            For J = 1 To 9
                If Not LabsProd(J) = "" Then
                    K = J + I * 10
                    Label1(K - 1).Text = LabsProd(J)
                End If
            Next J
            ' K - 5 turns entries 10–12 into columns 5–7, e.g. group 1 entry 11 gives K 21 and
            ' sets Label1(16); entries 9, 13 and 14 are empty in every case, so columns 4, 8 and 9
            ' are never touched here.
            For J = 9 To UBound(LabsProd)
                If Not LabsProd(J) = "" Then
                    K = J + I * 10
                    Label1(K - 5).Text = LabsProd(J)
                End If
            Next J
        Next I

        ' Appended after the loop, so the title reads Msg(50), the node ID, the optional
        ' description and then this text.
        Me.Text = Me.Text & ": " & Msg(2194, -1)

        ' The & characters are stripped so the captions show no access-key underline.
        lblOK.Text = Msg(616, -1).Replace("&", "")
        lblExcel.Text = Msg(1301, -1).Replace("&", "")
        lblCancel.Text = Msg(619, -1).Replace("&", "")

        lblHelp.Text = Msg(643, -1).Replace("&", "")

        cmdOK.ToolTipText = Msg(22, -1)
        cmdCancel.ToolTipText = Msg(23, -1)
        cmdExcel.ToolTipText = Msg(1464, -1)
        cmdHelp.ToolTipText = Msg(962, -1)
        SetHelpID(Me, 141)
    End Sub

    ''' <summary>
    ''' Enables only the frame whose number matches Index, records the group in L_Index and turns OK
    ''' on. The other groups' boxes keep their text, because ReadForm reads only the selected group.
    ''' </summary>
    Private Sub Option1_Click(ByVal Index As Integer)
        Dim I As Integer

        For I = LBound(Frame1) To UBound(Frame1)
            Frame1(I).Enabled = (Index = I)
        Next I

        L_Index = Index
        cmdOK.Enabled = True
    End Sub

    Private Sub Text1_KeyDown(ByVal Index As Integer, ByVal KeyCode As Integer, ByVal Shift As Integer)
        L_KeyDownTxt = Text1(Index).Text
    End Sub

    ''' <summary>
    ''' The limit 4 + 10 × L_Index is column 4 of the selected group. With L_Index 1 it is 14, so
    ''' slots 15 and 16 (columns 5 and 6) lose only the double quote (34) and the apostrophe (39),
    ''' while slots 10–14 go through AllowedKeys with mode "V".
    ''' </summary>
    Private Sub Text1_KeyPress(ByVal Index As Integer, ByRef KeyAscii As Integer)
        If Index > 4 + 10 * L_Index Then
            Select Case KeyAscii
                Case 34, 39
                    ' Zeroing KeyAscii makes the caller write Chr(0) back instead of the quote,
                    ' and a beep signals the refusal.
                    KeyAscii = 0 : ErrBeep()
            End Select
            Exit Sub
        End If

        Select Case KeyAscii
            ' In KeyPress these are character codes, so only Enter skips AllowedKeys.
            Case 13
            Case Else
                AllowedKeys("V", KeyAscii)
        End Select
    End Sub

    ''' <summary>
    ''' Uses the same limit, so columns 5–7 of the selected group never reach Text_KeyUp.
    ''' </summary>
    Private Sub Text1_KeyUp(ByVal Index As Integer, ByRef KeyCode As Integer)
        If Index > 4 + 10 * L_Index Then Exit Sub

        Select Case KeyCode
            ' 13 is Enter and 37–40 are the Left, Up, Right and Down key codes, which
            ' MoveToNeighbor already handled on KeyDown. Any other key passes the box and its
            ' KeyDown text to Text_KeyUp, and the result becomes L_KeyUpTxt.
            Case 13, 37 To 40
            Case Else
                Text_KeyUp(Text1(Index), L_KeyDownTxt, KeyCode)
                L_KeyUpTxt = Text1(Index).Text
        End Select
    End Sub

    ''' <summary>
    ''' Moves focus to the nearest visible, enabled box before or after Idx in slot order, wrapping
    ''' at either end. The upward scan records the lowest (FocLftIdx) and nearest (FocLftRank)
    ''' candidate below Idx; the downward scan records the highest (FocRgtIdx) and nearest
    ''' (FocRgtRank) candidate above it.
    ''' </summary>
    Sub MoveToNeighbor(ByRef Key As System.Windows.Forms.Keys, ByVal Idx As Integer)
        Dim FocLftIdx As Integer = -1
        Dim FocLftRank As Integer = -1

        Dim FocRgtIdx As Integer = -1
        Dim FocRgtRank As Integer = -1

        Dim i As Integer, N As Integer
        For i = 0 To Idx - 1
            If Not IsNothing(Text1(i)) Then
                If Text1(i).Visible AndAlso Text1(i).Enabled Then
                    If FocLftIdx < 0 Then FocLftIdx = i
                    FocLftRank = i
                End If
            End If
        Next
        For i = Text1.GetUpperBound(0) To Idx + 1 Step -1
            If Not IsNothing(Text1(i)) Then
                If Text1(i).Visible AndAlso Text1(i).Enabled Then
                    If FocRgtIdx < 0 Then FocRgtIdx = i
                    FocRgtRank = i
                End If
            End If
        Next

        ' The previous box is the nearest one below, or the highest one above when none is below;
        ' the next box is the nearest one above, or the lowest one below. Example: if only slots
        ' 10–16 qualify, Down from 16 goes to 10 and Up from 10 goes to 16.
        N = FocLftRank
        If N < 0 Then N = FocRgtIdx

        i = FocRgtRank
        If i < 0 Then i = FocLftIdx

        Select Case Key
            ' Return and Down always move to the next box.
            Case Keys.Return, Keys.Down
                Text1(i).Focus()
            ' Right and Left leave the box only when the caret is at the end or the start of its
            ' text; otherwise they move the caret as usual.
            Case Keys.Right
                If Text1(Idx).SelectionStart = Text1(Idx).TextLength Then Text1(i).Focus()
            Case Keys.Left
                If Text1(Idx).SelectionStart = 0 Then Text1(N).Focus()
            Case Keys.Up
                Text1(N).Focus()
        End Select
    End Sub


    ''' <summary>
    ''' Rebuilds Labels and Values from group Index using Load's column-to-slot map (columns 0–4 to
    ''' slots 1–5, columns 5–7 to slots 10–12). Both are ByRef, so the ReDim replaces the caller's
    ''' arrays, and slots of hidden boxes or labels stay Nothing.
    ''' </summary>
    Sub ReadForm(ByVal Index As Integer, ByRef Labels() As String, ByRef Values() As String)

        ReDim Values(14) : ReDim Labels(14)

        ' Str puts a leading space before a positive number, e.g. Str(1) = " 1", which Load's Trim
        ' and Val read back as 1.
        Values(0) = Str(Index) : Labels(0) = Str(Index)
        Dim I, J As Integer

        For I = 0 To 4
            J = I + 10 * Index

            ' The Visible test leaves hidden columns as Nothing, and GetResultArray drops them.
            If Text1(J).Visible Then Values(1 + I) = Text1(J).Text & ""
            If Label1(J).Visible Then Labels(1 + I) = Label1(J).Text & ""
        Next I

        For I = 5 To 7
            J = I + 10 * Index

            If Text1(J).Visible Then Values(5 + I) = Text1(J).Text & ""
            If Label1(J).Visible Then Labels(5 + I) = Label1(J).Text & ""
        Next I

    End Sub

    ''' <summary>
    ''' Turns L_Labels and L_Values into a 2-row table with labels in row 0 and values in row 1.
    ''' Column 0 is blank, and each slot whose label or value is non-empty adds one column, packed
    ''' to the left. VB string comparison treats Nothing as "", so slots ReadForm left unset add
    ''' none.
    ''' </summary>
    Function GetResultArray() As String(,)
        Dim I, J As Integer

        ' Seven data columns fit the largest group, group 1, which shows seven boxes (columns
        ' 0–6).
        Dim RowCount As Integer = 2 : Dim ColCount As Integer = 7
        ' This removes the group number from the fields; cmdOK_Click calls ReadForm again before
        ' saving, which restores it.
        L_Values(0) = "" : L_Labels(0) = ""


        Dim Arr(RowCount - 1, ColCount) As String
        J = 0

        Arr(0, J) = "" : Arr(1, J) = ""
        For I = 0 To 4
            If L_Labels(1 + I) <> "" Or L_Values(1 + I) <> "" Then
                J = J + 1
                Arr(0, J) = L_Labels(1 + I)
                Arr(1, J) = L_Values(1 + I)
            End If
        Next I

        For I = 5 To ColCount
            If L_Labels(5 + I) <> "" Or L_Values(5 + I) <> "" Then
                J = J + 1
                Arr(0, J) = L_Labels(5 + I)
                Arr(1, J) = L_Values(5 + I)
            End If
        Next I

        ' Trims the table to columns 0–J; J starts at 0, so the test always holds. Example: group
        ' 2 with both boxes filled ends as 2 × 3, with the blank column, column 0 and column 5.
        If J >= 0 Then ReDim Preserve Arr(RowCount - 1, J)

        Return (Arr)
    End Function

    ''' <summary>
    ''' Escape and F1 click Cancel and Help. The base method still runs afterwards and its result is
    ''' returned, so other dialog keys keep their normal handling.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            Case Keys.Escape
                cmdCancel.PerformClick()
            Case Keys.F1
                cmdHelp.PerformClick()
        End Select
        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
