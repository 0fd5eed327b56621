' A modal picker lists the available node images and previews the chosen one. On load the list is
' filled with a leading placeholder entry of value "0", then an entry is preselected from the
' shared PAR values. An index in PAR.TabIdx takes precedence over a name in PAR.TabTag, and the
' other field is synchronised to the selection. Selecting an entry draws that image into three
' picture boxes through a temporary Graphics swapped into the shared gr. OK copies the last
' selection back to PAR, while Close only clears PAR.TabTag.
Namespace Torlafen.Net
Public Class frmPict
    ''' <summary>
    ''' Name and value of the last selected entry, written to PAR only when OK is clicked.
    ''' </summary>
    Dim L_PicName As String
    Dim L_PicIndex As Integer
    Dim L_Activated As Boolean

    Private Sub frmImag_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        L_Activated = False
        L_PicName = ""
        L_PicIndex = 0
        SetFontObj(Me, CFG.Charset, CFG.FName, 0.0F)
        FillImag(lstImage)
        Dim Itms As Collections.ArrayList
        Itms = New Collections.ArrayList
        ' A preselection happens only when a real image exists beside the placeholder at index 0,
        ' and the default of 1 is the first real image.
        If lstImage.Items.Count > 1 Then
            Dim ImageIdx As Integer
            ImageIdx = 1
            If PAR.TabIdx > 0 Then 'parameter value stores the tab index you want to select
                ImageIdx = GetObjectVal(PAR.TabIdx, lstImage)
                ' Any lookup result below 1, including the placeholder position 0, falls back to
                ' the first real image.
                If ImageIdx < 1 Then ImageIdx = 1
                lstImage.SelectedIndex = ImageIdx
                PAR.TabTag = CType(lstImage.SelectedItem, clsItemMembers).Text
            ElseIf PAR.TabTag <> "" Then 'parameter value stores the name of tab you want to select
                ImageIdx = GetObjectTxt(PAR.TabTag, lstImage)
                If ImageIdx < 1 Then ImageIdx = 1
                lstImage.SelectedIndex = ImageIdx
                PAR.TabIdx = CType(lstImage.SelectedItem, clsItemMembers).Value
            End If
            ' With neither PAR value set, this still selects entry 1 but leaves PAR untouched.
            lstImage.SelectedIndex = ImageIdx
        End If
        DecForm()
        Me.CenterToParent()
    End Sub

    Private Sub frmImag_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        Dim FW As Integer
        Dim FH As Integer
        FW = Me.Width
        FH = Me.Height
    End Sub

    Private Sub lstImage_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstImage.SelectedIndexChanged
        ' FillImag raises this flag while binding the DataSource, so the change events fired by
        ' binding draw nothing.
        If IgnoreClick Then Exit Sub
        Dim gr_sav As Graphics
        L_PicName = Me.lstImage.Text
        L_PicIndex = CType(lstImage.SelectedItem, clsItemMembers).Value
        ' The shared gr is saved and restored so DrawNodePict draws on this form while other users
        ' keep their own Graphics; the temporary one is disposed first.
        gr_sav = gr
        gr = GetGraphicsObject(Me)
        Dim Pict() As PictureBox
        Pict = New PictureBox() {Pict1, Pict2, Pict3}
        ' Each box's bounds in form coordinates are passed as the target rectangle for the same
        ' image index.
        For ucp = 0 To Pict.GetUpperBound(0)
            Dim ucpx1, ucpy1, ucpx2, ucpy2 As Single
            ucpx1 = Pict(ucp).Left : ucpy1 = Pict(ucp).Top
            ucpx2 = ucpx1 + Pict(ucp).Width : ucpy2 = ucpy1 + Pict(ucp).Height
            DrawNodePict(Me, L_PicIndex, ucpx1, ucpy1, ucpx2, ucpy2, RGB(0, 0, 255), Nothing)
            Me.Refresh()
        Next
        If Not gr Is Nothing Then gr.Dispose() : gr = Nothing
        gr = gr_sav
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        PAR.TabTag = L_PicName : PAR.TabIdx = L_PicIndex
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' Only the name is cleared; PAR.TabIdx keeps whatever it held.
        PAR.TabTag = ""
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Public Sub DecForm()
        Me.Text = Msg(2348, -1) 'Image selection
        Me.lblImage.Text = Msg(2156, -1) 'Image
        Me.lblDesc.Text = Msg(2347, -1) 'Description
        Me.cmdClose.Text = Msg(183, -1) 'Close
        Me.cmdHelp.Text = Msg(643, -1) 'Help
        Me.cmdOK.Text = Msg(616, -1) 'Ok
        SetTooltipText(lstImage, Msg(1789, -1), True) 'Availlable images
        SetTooltipText(lblDesc, Msg(2159, -1), True) 'Availlable states
        Me.cmdClose.ToolTipText = Msg(577, -1) ' Exit
        Me.cmdHelp.ToolTipText = Msg(1460, -1) 'Opens the help system
        Me.cmdOK.ToolTipText = Msg(2165, -1) ' Alter/update the values
        SetHelpID(Me, 172)
    End Sub

    Public Sub FillImag(ByRef Obj As ListBox)
        Dim i As Integer, ValueS As String
        Dim Itms As Collections.ArrayList
        Itms = New Collections.ArrayList
        ' CreatePictList fills this table: column 0 becomes the item value and column 1 the
        ' display text.
        Dim L_NodePict As String(,) = New String(-1, -1) {}
        CreatePictList(Me, L_NodePict)
        SortAndOrderArray(0, L_NodePict, 1)
        Obj.Items.Clear()
        ValueS = "<" + Msg(2203, -1) + ">" 'Image manquante
        Itms.Add(New clsItemMembers(ValueS, "0"))
        ' Rows start at 1, so row 0 of the table is never listed; with an upper bound of 3 the
        ' list holds the placeholder plus three images.
        For i = 1 To UBound(L_NodePict)
            Itms.Add(New clsItemMembers(L_NodePict(i, 1), L_NodePict(i, 0).Trim))
        Next
        IgnoreClick = True
        Obj.DataSource = Itms
        Obj.DisplayMember = "Text"
        Obj.ValueMember = "Value"
        IgnoreClick = False
    End Sub


    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        If keyData = Keys.Escape Then
            cmdClose.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If    ' Callback to base class
        ' Escape and F1 are mapped to Close and Help, yet the key is still passed on to the base
        ' handling.
        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
