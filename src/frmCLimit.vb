' A modal dialog for choosing a percentage limit for the stream and component shown from SEL. The
' user picks either a lower bound (0 to 20) or an upper bound (100 down to 80), and can also type
' a value. SEL.SelPos records which option button is active, and so which of the two combos is
' read. On OK the chosen text is checked to be a number from 0 to 100, written back into
' SEL.SelID, and the dialog closes. The key handlers let Enter submit the dialog and filter typed
' characters.
Namespace Torlafen.Net
Public Class frmCLimit

    ''' <summary>
    ''' Holds the combo text as it was at KeyDown, which fires before KeyPress for the same key.
    ''' Limit_KeyPress passes it to NumberWithDot.
    ''' </summary>
    Dim L_KeyDownText As String
    Dim L_KeyCode As Integer

    Dim optLimit() As RadioButton
    Dim cboLimit() As ComboBox

    Private Sub frmCLimit_Load(sender As Object, e As EventArgs) Handles MyBase.Load


        ' Grouping the controls into arrays lets SEL.SelPos index the matching option button and
        ' combo pair.
        optLimit = New RadioButton() {optLimit0, optLimit1}
        cboLimit = New ComboBox() {cboLimit0, cboLimit1}
        lblStream2.Text = SEL.SelID
        lblComponent2.Text = SEL.DstTP
        'Add some value in Combo and Set in the first combo

        Dim I As Integer
        ' Both lists have seven entries and are filled in one loop, so the upper bound of the
        ' first array serves for both.
        Dim L_aszLimit0() As Object = {0, 1, 2, 3, 5, 10, 20}
        Dim L_aszLimit1() As Object = {100, 99, 98, 97, 95, 90, 80}

        cboLimit(0).Items.Clear()
        cboLimit(1).Items.Clear()
        For I = 0 To UBound(L_aszLimit0)
            cboLimit(0).Items.Add(L_aszLimit0(I))
            cboLimit(1).Items.Add(L_aszLimit1(I))
        Next

        cboLimit(0).SelectedIndex = 0
        cboLimit(1).SelectedIndex = 0

        ' Loading always starts on the lower-bound option, whatever SEL.SelPos held before.
        SEL.SelPos = 0
        optLimit(SEL.SelPos).Checked = True

        DescForm()

    End Sub
    '--------------------------------
    Private Sub optLimit0_CheckedChanged(sender As Object, e As EventArgs) Handles optLimit0.CheckedChanged

    End Sub

    ''' <summary>
    ''' The Click handlers keep SEL.SelPos in step with the checked option, because cmdOK reads the
    ''' combo at that index.
    ''' </summary>
    Private Sub optLimit0_Click(sender As Object, e As EventArgs) Handles optLimit0.Click
        SEL.SelPos = 0
    End Sub
    '--------------------------------
    Private Sub optLimit1_CheckedChanged(sender As Object, e As EventArgs) Handles optLimit1.CheckedChanged

    End Sub

    Private Sub optLimit1_Click(sender As Object, e As EventArgs) Handles optLimit1.Click
        SEL.SelPos = 1
    End Sub
    '-------------------------------------------------

Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles cmdOK.Click

        Dim L_ID As String
        Dim L_Dbl As Double

        ' Reading Text rather than the selected item means typed values are accepted as well as
        ' listed ones.
        L_ID = cboLimit(SEL.SelPos).Text

        If IsAppDbl(L_ID, L_Dbl) = False Then
            cboLimit(SEL.SelPos).Focus()
            ErrBeep()
            Exit Sub
        End If

        ' The second test shifts the value by 100, so for 100.5 it sees 0.5 and rejects it, while
        ' 100 gives 0 and passes.
        If ((IsLTZero(L_Dbl)) Or (IsGTZero(L_Dbl - 100))) Then
            cboLimit(SEL.SelPos).Focus()
            ErrBeep()
            Exit Sub
        End If

        SEL.SelID = L_ID
        ' On failure the dialog stays open with focus on the combo that holds the bad value.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles cmdCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    '-------------------------------------------------


    Public Sub DescForm()


        ' Captions are looked up by message number, and the trailing comments give their text.
        Me.Text = Msg(2260, -1)
        lblStream.Text = Msg(132, -1)
        lblComponent.Text = Msg(126, -1)

        fraLimit.Text = Msg(2261, -1) '= "Select or type"
        optLimit(0).Text = Msg(2262, -1) '= "Min.value >="
        optLimit(1).Text = Msg(2263, -1) '= "Max.value <="

        SetTooltipText(cboLimit(0), Msg(2264, -1), True)
        SetTooltipText(cboLimit(1), Msg(2264, -1), True)
        cmdOK.Text = Msg(616, -1)
        cmdCancel.Text = Msg(619, -1)

        SetHelpID(Me, 152)

    End Sub

#Region "cboLimit"


    Private Sub cboLimit0_KeyDown(sender As Object, e As KeyEventArgs) Handles cboLimit0.KeyDown

    End Sub

    Private Sub cboLimit0_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cboLimit0.KeyPress

    End Sub

    Private Sub cboLimit0_KeyUp(sender As Object, e As KeyEventArgs) Handles cboLimit0.KeyUp

    End Sub

    Private Sub cboLimit0_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboLimit0.SelectedIndexChanged

    End Sub

    ''' <summary>
    ''' This handler serves both combos and captures the text before the key takes effect.
    ''' </summary>
    Private Sub Limit_KeyDown(sender As Object, e As KeyEventArgs) Handles cboLimit0.KeyDown, cboLimit1.KeyDown

        Dim L_TXT As String

        L_KeyDownText = DirectCast(sender, ComboBox).Text
        L_TXT = DirectCast(sender, ComboBox).Text
        ' Enter runs the same validation as clicking OK.
        If (e.KeyCode = Keys.Enter) Then
            cmdOK.PerformClick()
        Else
            If (e.KeyCode = Keys.Delete) Then

                If L_TXT = "" Then
                    L_KeyCode = 0
                    ErrBeep()
                    Exit Sub
                End If

            Else
                If (e.KeyCode = Keys.Back) Then
                    If L_TXT = "" Then
                        L_KeyCode = 0
                        ErrBeep()
                        Exit Sub
                    End If
                End If

            End If
        End If

    End Sub

    Private Sub Limit_KeyPress(sender As Object, e As KeyPressEventArgs) Handles cboLimit0.KeyPress, cboLimit1.KeyPress

        Dim L_Ascii As Integer = Asc(e.KeyChar)


        ' NumberWithDot gets the character code and the text from before the key. Afterwards minus
        ' and plus are turned into character 0, so a sign can never be typed.
        NumberWithDot(L_Ascii, L_KeyDownText)

        If (L_Ascii = 45) Then L_Ascii = 0
        If (L_Ascii = 43) Then L_Ascii = 0

        e.KeyChar = Chr(L_Ascii)

    End Sub

    Private Sub Limit_KeyUp(sender As Object, e As KeyEventArgs) Handles cboLimit0.KeyUp

    End Sub

#End Region

End Class
End Namespace
