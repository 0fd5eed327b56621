' Maps integer indexes and type codes onto the form's individually named controls: the source text
' boxes numbered 10–16, 20–26 and 30–36, the grid text boxes and labels 0–4, and six source combo
' boxes. Most lookups use a Select Case per control, while SetSourceEnabled and SetSourceBackColor
' go through the txtSource array and need a box at the given slot; DefineSourceBoxesVector builds
' such an array. Type codes pick help IDs, default IDs and the states of the timestamp and basis
' options, and some timestamp branches also reset the item's STAMP in M02_Declar.src. Escape and
' F1 are routed to the cancel and help buttons.
Imports System.Data.OleDb

Namespace Torlafen.Net
    Partial Public Class frmSrc
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Only indexes 10–16, 20–26 and 30–36 are mapped, so any other value, including the gaps
        ''' 17–19 and 27–29, does nothing. A disabled box is skipped rather than focused.
        ''' </summary>
        Public Sub FocusSource(ByVal Index As Integer)
            Select Case Index
                Case 10
                    If txtSource10.Enabled Then txtSource10.Focus()
                Case 11
                    If txtSource11.Enabled Then txtSource11.Focus()
                Case 12
                    If txtSource12.Enabled Then txtSource12.Focus()
                Case 13
                    If txtSource13.Enabled Then txtSource13.Focus()
                Case 14
                    If txtSource14.Enabled Then txtSource14.Focus()
                Case 15
                    If txtSource15.Enabled Then txtSource15.Focus()
                Case 16
                    If txtSource16.Enabled Then txtSource16.Focus()
                Case 20
                    If txtSource20.Enabled Then txtSource20.Focus()
                Case 21
                    If txtSource21.Enabled Then txtSource21.Focus()
                Case 22
                    If txtSource22.Enabled Then txtSource22.Focus()
                Case 23
                    If txtSource23.Enabled Then txtSource23.Focus()
                Case 24
                    If txtSource24.Enabled Then txtSource24.Focus()
                Case 25
                    If txtSource25.Enabled Then txtSource25.Focus()
                Case 26
                    If txtSource26.Enabled Then txtSource26.Focus()
                Case 30
                    If txtSource30.Enabled Then txtSource30.Focus()
                Case 31
                    If txtSource31.Enabled Then txtSource31.Focus()
                Case 32
                    If txtSource32.Enabled Then txtSource32.Focus()
                Case 33
                    If txtSource33.Enabled Then txtSource33.Focus()
                Case 34
                    If txtSource34.Enabled Then txtSource34.Focus()
                Case 35
                    If txtSource35.Enabled Then txtSource35.Focus()
                Case 36
                    If txtSource36.Enabled Then txtSource36.Focus()
            End Select
        End Sub

        Public Sub SetSourceEnabled(ByVal Index As Integer, ByVal Bool As Boolean)
            ' A Nothing slot, such as 0–9 or 17, returns before the assignment, and any exception
            ' raised while setting Enabled is swallowed, so the call never reports failure.
            If txtSource(Index) Is Nothing Then Exit Sub
            Try
                txtSource(Index).Enabled = Bool
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Uses the same index set as FocusSource; an unmapped index leaves strText as Nothing, so
        ''' callers receive Nothing rather than an empty string.
        ''' </summary>
        Public Function GetSourceText(ByVal Index As Integer) As String
            Dim strText As String = Nothing
            Select Case Index
                Case 10
                    strText = txtSource10.Text
                Case 11
                    strText = txtSource11.Text
                Case 12
                    strText = txtSource12.Text
                Case 13
                    strText = txtSource13.Text
                Case 14
                    strText = txtSource14.Text
                Case 15
                    strText = txtSource15.Text
                Case 16
                    strText = txtSource16.Text
                Case 20
                    strText = txtSource20.Text
                Case 21
                    strText = txtSource21.Text
                Case 22
                    strText = txtSource22.Text
                Case 23
                    strText = txtSource23.Text
                Case 24
                    strText = txtSource24.Text
                Case 25
                    strText = txtSource25.Text
                Case 26
                    strText = txtSource26.Text
                Case 30
                    strText = txtSource30.Text
                Case 31
                    strText = txtSource31.Text
                Case 32
                    strText = txtSource32.Text
                Case 33
                    strText = txtSource33.Text
                Case 34
                    strText = txtSource34.Text
                Case 35
                    strText = txtSource35.Text
                Case 36
                    strText = txtSource36.Text
            End Select
            Return strText
        End Function

        ''' <summary>
        ''' Unlike FocusSource, there is no Enabled check here. Indexes outside 0–4 do nothing.
        ''' </summary>
        Public Sub FocusGridText(ByVal Index As Integer)
            Select Case Index
                Case 0
                    txtGrid0.Focus()
                Case 1
                    txtGrid1.Focus()
                Case 2
                    txtGrid2.Focus()
                Case 3
                    txtGrid3.Focus()
                Case 4
                    txtGrid4.Focus()
            End Select
        End Sub

        ''' <summary>
        ''' Returns Nothing for any index outside 0–4.
        ''' </summary>
        Public Function GetGridText(ByVal Index As Integer) As String
            Dim strText As String = Nothing
            Select Case Index
                Case 0
                    strText = txtGrid0.Text
                Case 1
                    strText = txtGrid1.Text
                Case 2
                    strText = txtGrid2.Text
                Case 3
                    strText = txtGrid3.Text
                Case 4
                    strText = txtGrid4.Text
            End Select
            Return strText
        End Function

        ''' <summary>
        ''' Reads the caption of the label paired with grid box Index. Indexes outside 0–4 give
        ''' Nothing.
        ''' </summary>
        Public Function GetGridLabel(ByVal Index As Integer) As String
            Dim strText As String = Nothing
            Select Case Index
                Case 0
                    strText = lblGrid0.Text
                Case 1
                    strText = lblGrid1.Text
                Case 2
                    strText = lblGrid2.Text
                Case 3
                    strText = lblGrid3.Text
                Case 4
                    strText = lblGrid4.Text
            End Select
            Return strText
        End Function

        ''' <summary>
        ''' An index outside 0–4 reports False, so a caller can loop over any range without checking
        ''' bounds first.
        ''' </summary>
        Public Function IsGridTextVisible(ByVal Index As Integer) As Boolean
            Select Case Index
                Case 0
                    Return txtGrid0.Visible
                Case 1
                    Return txtGrid1.Visible
                Case 2
                    Return txtGrid2.Visible
                Case 3
                    Return txtGrid3.Visible
                Case 4
                    Return txtGrid4.Visible
                Case Else
                    Return False
            End Select
        End Function

        Public Sub SetSourceBackColor(ByVal Index As Integer, ByVal BColor As Color)
            If txtSource(Index) Is Nothing Then Exit Sub
            Try
                txtSource(Index).BackColor = BColor
            Catch ex As Exception
            End Try
        End Sub

        Public Sub SetSourceCombo(ByVal BColor As Color, ByVal BColor2 As Color)
            ' Each combo is enabled only when it offers a real choice (more than one item) and is
            ' visible whenever it has at least one item. For example, one item gives a visible but
            ' disabled combo, three items give an enabled one, and zero items hide it.
            cboSource1.Enabled = cboSource1.Items.Count > 1
            cboSource2.Enabled = cboSource2.Items.Count > 1
            cboSource3.Enabled = cboSource3.Items.Count > 1
            cboSource4.Enabled = cboSource4.Items.Count > 1
            cboSource5.Enabled = cboSource5.Items.Count > 1
            cboSource6.Enabled = cboSource6.Items.Count > 1
            cboSource1.Visible = cboSource1.Items.Count > 0
            cboSource2.Visible = cboSource2.Items.Count > 0
            cboSource3.Visible = cboSource3.Items.Count > 0
            cboSource4.Visible = cboSource4.Items.Count > 0
            cboSource5.Visible = cboSource5.Items.Count > 0
            cboSource6.Visible = cboSource6.Items.Count > 0
            ' Every combo first gets BColor, then enabled ones are repainted with BColor2, so each
            ' ends with exactly one of the two colours. With one item a combo keeps BColor; with
            ' three it shows BColor2.
            cboSource1.BackColor = BColor
            cboSource2.BackColor = BColor
            cboSource3.BackColor = BColor
            cboSource4.BackColor = BColor
            cboSource5.BackColor = BColor
            cboSource6.BackColor = BColor
            If cboSource1.Enabled Then cboSource1.BackColor = BColor2
            If cboSource2.Enabled Then cboSource2.BackColor = BColor2
            If cboSource3.Enabled Then cboSource3.BackColor = BColor2
            If cboSource4.Enabled Then cboSource4.BackColor = BColor2
            If cboSource5.Enabled Then cboSource5.BackColor = BColor2
            If cboSource6.Enabled Then cboSource6.BackColor = BColor2
        End Sub

        Public Sub TextGrid_KeyPress(ByVal Index As Integer, ByRef e As KeyPressEventArgs)
            ' Grid box 0 is filtered with the NAME rule and every other index with DESC2. The code
            ' in intKey is written back to e.KeyChar afterwards, so the typed character is
            ' whatever AllowedKeys leaves in intKey.
            Dim intKey As Integer = Asc(e.KeyChar)
            Select Case Index
                Case 0
                    M33_Tests.AllowedKeys("NAME", intKey)
                Case Else
                    M33_Tests.AllowedKeys("DESC2", intKey)
            End Select
            e.KeyChar = Chr(intKey)
        End Sub

        Public Sub TextGrid_KeyPress2(ByRef e As KeyPressEventArgs, ByVal charArray As Char())
            ' Backspace always passes, so the user can still delete text even if vbBack appears in
            ' charArray.
            If e.KeyChar = vbBack Then Exit Sub
            Dim intKey As Integer = Asc(e.KeyChar)
            ' Each character in charArray is forbidden. For example, with charArray {";", "'"},
            ' typing ";" matches, intKey becomes 0, a beep sounds, and the scan stops. KeyChar is
            ' then set to Chr(0) instead of ";".
            For Each chrItem As Char In charArray
                Dim intItem As Integer = Asc(chrItem)
                If intKey = intItem Then
                    intKey = 0
                    M84_Libra2.ErrBeep()
                    Exit For
                End If
            Next
            e.KeyChar = Chr(intKey)
        End Sub

        Public Sub SourceHelp(ByVal strVarTP As String)
            Dim intHelpID As Integer
            ' An unlisted type such as OPC leaves intHelpID at 0, and that 0 is still passed to
            ' SetHelpID.
            Select Case strVarTP
                Case "ORA"
                    intHelpID = 76
                Case "SQL"
                    intHelpID = 77
                Case "MDB"
                    intHelpID = 78
                Case "XLS"
                    intHelpID = 79
                Case "DBF"
                    intHelpID = 80
                Case "TXT"
                    intHelpID = 81
                Case "INS"
                    intHelpID = 82
                Case "PIS"
                    intHelpID = 83
                Case "PHD"
                    intHelpID = 133
            End Select
            M10_Desc.SetHelpID(Me, intHelpID)
        End Sub

        Public Function ViewTimestamps(ByVal strVarTP As String, ByVal ItemIdx As Integer) As Boolean
            Dim i As Integer
            Dim blnView As Boolean
            ' Every timestamp option is re-enabled first so that states left by a previously
            ' selected type do not carry over. This also happens when ItemIdx is negative, just
            ' before returning False.
            For i = 0 To optTimestamp.GetUpperBound(0)
                optTimestamp(i).Enabled = True
            Next
            If ItemIdx < 0 Then
                Return False
            Else
                Select Case strVarTP
                    ' For SQL and MSQL with format option 1 checked, only timestamp option 1 is
                    ' disabled; with any other format all three stay enabled.
                    Case "SQL", "MSQL"
                        blnView = True
                        If optFormat(1).Checked Then
                            optTimestamp(0).Enabled = True
                            optTimestamp(1).Enabled = False
                            optTimestamp(2).Enabled = True
                        End If
                    Case "XLS"
                        blnView = True
                    Case "TXT"
                        blnView = True
                        ' For TXT with format 0, option 0 is forced and the item's STAMP is set to
                        ' 0 to match, with options 1 and 2 locked. Any other format disables only
                        ' option 1.
                        If optFormat(0).Checked Then
                            optTimestamp(0).Checked = True
                            M02_Declar.src.STAMP(ItemIdx) = 0
                            optTimestamp(1).Enabled = False
                            optTimestamp(2).Enabled = False
                        Else
                            optTimestamp(1).Enabled = False
                        End If
                    ' For these types the timestamp choice is fixed to option 0 and STAMP is
                    ' zeroed for the item, so the stored value cannot disagree with the locked
                    ' options.
                    Case "OPC", "PIS", "PHD", "IP21", "OPH"
                        blnView = True
                        optTimestamp(0).Checked = True
                        M02_Declar.src.STAMP(ItemIdx) = 0
                        optTimestamp(1).Enabled = False
                        optTimestamp(2).Enabled = False
                    Case Else
                        ' Any other type shows the timestamp options only while format option 0 is
                        ' checked. XLS, by contrast, always shows them with all options enabled.
                        blnView = optFormat(0).Checked
                End Select
                Return blnView
            End If
        End Function

        Public Function BasisEnabledOK(ByVal strSrcTP As String, Optional ByRef FirstBasis As Integer = -1) As Boolean
            Dim i As Integer
            Dim blnOK As Boolean = True
            ' FirstBasis starts at 0 and reports the index of the first usable basis option. It is
            ' -1 when the basis cannot be used, and the return value is then False.
            FirstBasis = 0
            ' The caption of option 2 is reset to message 1297 on every call before the
            ' type-specific change. This stops repeated TXT calls from appending " / " text more
            ' than once.
            optBasis(2).Text = M11_DESC2.Msg(1297, -1)
            For i = 0 To optBasis.GetUpperBound(0)
                optBasis(i).Enabled = True
            Next
            Select Case strSrcTP
                ' ORA and DBF swap in message 1296, disable options 3 and 5, and keep FirstBasis
                ' 0.
                Case "ORA", "DBF"
                    optBasis(2).Text = M11_DESC2.Msg(1296, -1)
                    optBasis(3).Enabled = False
                    optBasis(5).Enabled = False
                ' Options 0 and 4 are disabled, so FirstBasis is 1, the lowest option still
                ' enabled.
                Case "SQL", "MSQL"
                    optBasis(0).Enabled = False
                    optBasis(4).Enabled = False
                    FirstBasis = 1
                Case "MDB"
                    optBasis(5).Enabled = False
                Case "XLS"
                    ' XLS leaves every option enabled but still returns False with FirstBasis -1.
                    FirstBasis = -1
                    blnOK = False
                Case "TXT"
                    ' TXT shows both captions joined, for example "<1297 text> / <1296 text>".
                    optBasis(2).Text = optBasis(2).Text & " / " & M11_DESC2.Msg(1296, -1)
                    FirstBasis = 0
                Case Else
                    ' Unknown types disable every basis option.
                    For i = 0 To optBasis.GetUpperBound(0)
                        optBasis(i).Enabled = False
                    Next
                    FirstBasis = -1
                    blnOK = False
            End Select
            Return blnOK
        End Function

        Public Sub DefineSourceBoxesVector(ByRef txtSource As TextBox())
            ReDim txtSource(36)
            ' The literal has 37 entries, indexes 0–36, so slot N holds txtSourceN and slots 0–9,
            ' 17–19 and 27–29 hold Nothing. Because the parameter is ByRef, the caller's variable
            ' receives this new array.
            txtSource = New TextBox() {Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing,
                                       txtSource10, txtSource11, txtSource12, txtSource13, txtSource14, txtSource15, txtSource16, Nothing, Nothing, Nothing,
                                       txtSource20, txtSource21, txtSource22, txtSource23, txtSource24, txtSource25, txtSource26, Nothing, Nothing, Nothing,
                                       txtSource30, txtSource31, txtSource32, txtSource33, txtSource34, txtSource35, txtSource36}
        End Sub

        Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
            ' The matching button is clicked first, and the key is then still passed to the base
            ' class for normal processing.
            If keyData = Keys.Escape Then
                cmdCancel.PerformClick()
            ElseIf keyData = Keys.F1 Then
                cmdHelp.PerformClick()
            End If
            Return MyBase.ProcessDialogKey(keyData)
        End Function

        Public Function DefaoultSrcID(ByVal strVarTP As String) As String
            ' An unlisted type returns "NEWSRC". Most codes map to themselves, but XLS becomes
            ' "EXC" and IP21 becomes "IP".
            Dim strID As String = "NEWSRC"
            Select Case strVarTP
                Case "ORA"
                    strID = "ORA"
                Case "SQL"
                    strID = "SQL"
                Case "MDB"
                    strID = "MDB"
                Case "XLS"
                    strID = "EXC"
                Case "DBF"
                    strID = "DBF"
                Case "TXT"
                    strID = "TXT"
                Case "INS"
                    strID = "INS"
                Case "PIS"
                    strID = "PIS"
                Case "PHD"
                    strID = "PHD"
                Case "OPC"
                    strID = "OPC"
                Case "IP21"
                    strID = "IP"
                Case "LIMS"
                    strID = "LIMS"
                Case "OPH"
                    strID = "OPH"
                Case "MSQL"
                    strID = "MSQL"
            End Select
            Return strID
        End Function
    End Class
End Namespace
