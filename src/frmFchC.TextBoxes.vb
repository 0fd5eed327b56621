' Handles keyboard, focus and scroll events for the entry boxes of a form that edits one compound
' record, and sets the form's captions. Each GotFocus handler stores a group number in L_Part and
' passes it to SetEnabled. KeyDown handlers save the box text in the shared L_KeyDownText.
' KeyPress then hands that saved text to a filter, and several KeyUp handlers write it back. Arrow
' and Return keys at the edges of a box move focus along a fixed chain that loops through the
' Text3, Text4, 51 and Text6 boxes. IgnoreClick is raised while RefillGrid2 runs, so guarded
' handlers skip the events it causes.
Namespace Torlafen.Net
Partial Public Class frmFchC
   Inherits System.Windows.Forms.Form

   ''' <summary>
   ''' Sends each typed character through NameWithoutDiacritics and converts the code back to a
   ''' character afterwards. If the call changes KeyAscii, the changed character is what the box
   ''' receives.
   ''' </summary>
   Private Sub Text11_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles Text11.KeyPress
      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NameWithoutDiacritics(KeyAscii)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   ''' <summary>
   ''' Focus on Text12, Combo14 or Text15 sets part 0, the number SetEnabled receives for this
   ''' group.
   ''' </summary>
   Private Sub Text12_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text12.GotFocus
      L_Part = 0
      SetEnabled(L_Part)
   End Sub

   ''' <summary>
   ''' Saves the text as it was before this key. Focus leaves the box only when the caret is at an
   ''' edge: Left at position 0 goes to Text11, and Right at the end goes to Combo14. With "ABC" and
   ''' the caret at 1, Left only moves the caret. In an empty box both edges are the same place, so
   ''' either arrow leaves.
   ''' </summary>
   Private Sub Text12_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Text12.KeyDown
      L_KeyDownText = Text12.Text
      If Text12.SelectionStart = 0 Then If e.KeyCode = Keys.Left Then Text11.Focus()
      If Text12.SelectionStart = Text12.Text.Length Then If e.KeyCode = Keys.Right Then Combo14.Focus()
   End Sub

   Private Sub Text12_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text12.TextChanged
   End Sub

   ''' <summary>
   ''' Shows the chosen item's text in Text14 and its Value in Text13. Text13 is cleared first, so
   ''' with SelectedIndex -1 it stays empty instead of keeping the previous value. Items must be
   ''' clsItemMembers, or the CType cast throws InvalidCastException. The handler does nothing while
   ''' IgnoreClick is set, which VScrollBar1_Scroll does during RefillGrid2.
   ''' </summary>
   Private Sub Combo14_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Combo14.SelectedIndexChanged
      If IgnoreClick Then Exit Sub
      L_Part = 0
      SetEnabled(0)
      Text14.Text = Combo14.Text
      Text13.Text = ""
      If Combo14.SelectedIndex >= 0 Then
         Text13.Text = CType(Combo14.SelectedItem, clsItemMembers).Value
      End If
      ' Runs last so SetButtons sees the two boxes just filled.
      SetButtons()
   End Sub

   ''' <summary>
   ''' Focusing the combo also counts as part 0.
   ''' </summary>
   Private Sub Combo14_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Combo14.GotFocus
      L_Part = 0
      SetEnabled(L_Part)
   End Sub

   Private Sub Text15_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text15.TextChanged
   End Sub

   Private Sub Text15_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text15.GotFocus
      L_Part = 0
      SetEnabled(L_Part)
   End Sub

   ''' <summary>
   ''' Left and Right only move focus. Every other key saves the current text so Text15_KeyUp can
   ''' put it back, which keeps typing from changing the box.
   ''' </summary>
   Private Sub Text15_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text15.KeyDown
      Select Case e.KeyCode
         Case Keys.Left
            Combo14.Focus()
         Case Keys.Right
            Text1(7).Focus()
         Case Else
            L_KeyDownText = Text15.Text
      End Select
   End Sub

   ''' <summary>
   ''' Pairs with the Case Else in Text15_KeyDown: whatever the key changed is overwritten by the
   ''' text saved before it.
   ''' </summary>
   Private Sub Text15_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Text15.KeyUp
      Text15.Text = L_KeyDownText
   End Sub

   ''' <summary>
   ''' Text17 and Text18 share part 1.
   ''' </summary>
   Private Sub Text17_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text17.GotFocus
      L_Part = 1
      SetEnabled(L_Part)
   End Sub

   ''' <summary>
   ''' The text is saved from Text1(7), and Text17_KeyUp writes it back to Text1(7). If one side is
   ''' changed to point at another box, the other side must change with it.
   ''' </summary>
   Private Sub Text17_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text17.KeyDown
      Select Case e.KeyCode
         Case Keys.Left
            Text1(5).Focus()
         Case Keys.Right
            Text1(8).Focus()
         Case Else
            L_KeyDownText = Text1(7).Text
      End Select
   End Sub

   ''' <summary>
   ''' Every typed character is replaced by "0" and then marked handled, so the control inserts
   ''' nothing.
   ''' </summary>
   Private Sub Text17_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text17.KeyPress
      e.KeyChar = "0"c
      e.Handled = True
   End Sub

   Private Sub Text17_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Text17.KeyUp
      ' Restores the text saved in KeyDown, so keys do not change this box.
      Text1(7).Text = L_KeyDownText
   End Sub

   Private Sub Text17_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text17.TextChanged
   End Sub

   Private Sub Text18_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text18.GotFocus
      L_Part = 1
      SetEnabled(L_Part)
   End Sub

   ''' <summary>
   ''' Only the left edge moves focus here: Left at caret 0 goes to Text1(7). With no Right exit,
   ''' Right at the end of the text stays in the box.
   ''' </summary>
   Private Sub Text18_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text18.KeyDown
      L_KeyDownText = Text1(8).Text
      If Text1(8).SelectionStart = 0 Then If e.KeyCode = Keys.Left Then Text1(7).Focus()
   End Sub

   ''' <summary>
   ''' KeyDown has already run for this keystroke, so L_KeyDownText holds the text from before the
   ''' key. NumberWithDot gets that text along with the key code, and whatever code it leaves
   ''' becomes the inserted character.
   ''' </summary>
   Private Sub Text18_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text18.KeyPress
      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub Text21_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text21.TextChanged
   End Sub

   ''' <summary>
   ''' Same character filter as Text11.
   ''' </summary>
   Private Sub Text21_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text21.KeyPress
      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NameWithoutDiacritics(KeyAscii)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub Text25_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text25.TextChanged
   End Sub

   ''' <summary>
   ''' Works like Text15: Left goes back to Combo14, Right goes forward to Text1(7), and other keys
   ''' save the text for Text25_KeyUp to restore.
   ''' </summary>
   Private Sub Text25_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text25.KeyDown
      Select Case e.KeyCode
         Case Keys.Left
            Combo14.Focus()
         Case Keys.Right
            Text1(7).Focus()
         Case Else
            L_KeyDownText = Text25.Text
      End Select
   End Sub

   Private Sub Text25_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Text25.KeyUp
      Text25.Text = L_KeyDownText
   End Sub

   ''' <summary>
   ''' SetButtons runs on every edit of these numeric boxes, so button state follows the text as it
   ''' is typed.
   ''' </summary>
   Private Sub Text30_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text30.TextChanged
      SetButtons()
   End Sub

   ''' <summary>
   ''' Text30 to Text34 share part 3.
   ''' </summary>
   Private Sub Text30_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text30.GotFocus
      L_Part = 3
      SetEnabled(L_Part)
   End Sub

   ''' <summary>
   ''' First box of the Text3 row. Left or Up at caret 0 wraps to the last Text6 box, found by upper
   ''' bound, which closes the loop Text3, Text4, Text51, Text6, Text3. Return, Right or Down at the
   ''' end of the text move to Text3(1). The save line must stay first so KeyPress gets the text
   ''' from before the key.
   ''' </summary>
   Private Sub Text30_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text30.KeyDown
      L_KeyDownText = Text3(0).Text
      If Text3(0).SelectionStart = 0 Then
         Select Case e.KeyCode
            Case Keys.Left, Keys.Up
               Text6(Text6.GetUpperBound(0)).Focus()
         End Select
      End If
      If Text3(0).SelectionStart = Text3(0).Text.Length Then
         Select Case e.KeyCode
            Case Keys.Return, Keys.Right, Keys.Down
               Text3(1).Focus()
         End Select
      End If
   End Sub

   ''' <summary>
   ''' Like every numeric box below, the code passes through NumberWithDot together with the text
   ''' saved in KeyDown, and the resulting code becomes the typed character.
   ''' </summary>
   Private Sub Text30_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text30.KeyPress

      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub Text31_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text31.TextChanged
      SetButtons()
   End Sub

   Private Sub Text31_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text31.GotFocus
      L_Part = 3
      SetEnabled(L_Part)
   End Sub

   ''' <summary>
   ''' Middle boxes of a row step one index back on Left or Up at caret 0, and one index forward on
   ''' Return, Right or Down at the end. In "0.25" with the caret at 4, Down moves to Text3(2); with
   ''' the caret at 2 it only affects the caret.
   ''' </summary>
   Private Sub Text31_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text31.KeyDown
      L_KeyDownText = Text3(1).Text
      If Text3(1).SelectionStart = 0 Then
         Select Case e.KeyCode
            Case Keys.Left, Keys.Up
               Text3(0).Focus()
         End Select
      End If
      If Text3(1).SelectionStart = Text3(1).Text.Length Then
         Select Case e.KeyCode
            Case Keys.Return, Keys.Right, Keys.Down
               Text3(2).Focus()
         End Select
      End If
   End Sub

   Private Sub Text31_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text31.KeyPress

      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub Text32_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text32.TextChanged
      SetButtons()
   End Sub

   Private Sub Text32_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text32.GotFocus
      L_Part = 3
      SetEnabled(L_Part)
   End Sub

   Private Sub Text32_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text32.KeyDown
      L_KeyDownText = Text3(2).Text
      If Text3(2).SelectionStart = 0 Then
         Select Case e.KeyCode
            Case Keys.Left, Keys.Up
               Text3(1).Focus()
         End Select
      End If
      If Text3(2).SelectionStart = Text3(2).Text.Length Then
         Select Case e.KeyCode
            Case Keys.Return, Keys.Right, Keys.Down
               Text3(3).Focus()
         End Select
      End If
   End Sub

   Private Sub Text32_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text32.KeyPress

      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub Text33_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text33.TextChanged
      SetButtons()
   End Sub

   Private Sub Text33_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text33.GotFocus
      L_Part = 3
      SetEnabled(L_Part)
   End Sub

   Private Sub Text33_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text33.KeyDown
      L_KeyDownText = Text3(3).Text
      If Text3(3).SelectionStart = 0 Then
         Select Case e.KeyCode
            Case Keys.Left, Keys.Up
               Text3(2).Focus()
         End Select
      End If
      If Text3(3).SelectionStart = Text3(3).Text.Length Then
         Select Case e.KeyCode
            Case Keys.Return, Keys.Right, Keys.Down
               Text3(4).Focus()
         End Select
      End If
   End Sub

   Private Sub Text33_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text33.KeyPress
      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub Text34_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text34.TextChanged
      SetButtons()
   End Sub

   Private Sub Text34_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text34.GotFocus
      L_Part = 3
      SetEnabled(L_Part)
   End Sub

   ''' <summary>
   ''' Last Text3 box: the forward exit goes to Text4(0), the start of the next row.
   ''' </summary>
   Private Sub Text34_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text34.KeyDown
      L_KeyDownText = Text3(4).Text
      If Text3(4).SelectionStart = 0 Then
         Select Case e.KeyCode
            Case Keys.Left, Keys.Up
               Text3(3).Focus()
         End Select
      End If
      If Text3(4).SelectionStart = Text3(4).Text.Length Then
         Select Case e.KeyCode
            Case Keys.Return, Keys.Right, Keys.Down
               Text4(0).Focus()
         End Select
      End If
   End Sub

   Private Sub Text34_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text34.KeyPress

      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub Text40_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text40.TextChanged
      SetButtons()
   End Sub

   ''' <summary>
   ''' Text40 to Text43 share part 4.
   ''' </summary>
   Private Sub Text40_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text40.GotFocus
      L_Part = 4
      SetEnabled(L_Part)
   End Sub

   ''' <summary>
   ''' The backward exit uses Text3.GetUpperBound(0) rather than a fixed index, so it reaches the
   ''' last Text3 box however many the array holds.
   ''' </summary>
   Private Sub Text40_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text40.KeyDown
      L_KeyDownText = Text4(0).Text
      If Text4(0).SelectionStart = 0 Then
         Select Case e.KeyCode
            Case Keys.Left, Keys.Up
               Text3(Text3.GetUpperBound(0)).Focus()
         End Select
      End If
      If Text4(0).SelectionStart = Text4(0).Text.Length Then
         Select Case e.KeyCode
            Case Keys.Return, Keys.Right, Keys.Down
               Text4(1).Focus()
         End Select
      End If
   End Sub

   Private Sub Text40_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text40.KeyPress

      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub Text41_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text41.TextChanged
      SetButtons()
   End Sub

   Private Sub Text41_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text41.GotFocus
      L_Part = 4
      SetEnabled(L_Part)
   End Sub

   Private Sub Text41_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text41.KeyDown
      L_KeyDownText = Text4(1).Text
      If Text4(1).SelectionStart = 0 Then
         Select Case e.KeyCode
            Case Keys.Left, Keys.Up
               Text4(0).Focus()
         End Select
      End If
      If Text4(1).SelectionStart = Text4(1).Text.Length Then
         Select Case e.KeyCode
            Case Keys.Return, Keys.Right, Keys.Down
               Text4(2).Focus()
         End Select
      End If
   End Sub

   Private Sub Text41_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text41.KeyPress

      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub Text42_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text42.TextChanged
      SetButtons()
   End Sub

   Private Sub Text42_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text42.GotFocus
      L_Part = 4
      SetEnabled(L_Part)
   End Sub

   Private Sub Text42_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text42.KeyDown
      L_KeyDownText = Text4(2).Text
      If Text4(2).SelectionStart = 0 Then
         Select Case e.KeyCode
            Case Keys.Left, Keys.Up
               Text4(1).Focus()
         End Select
      End If
      If Text4(2).SelectionStart = Text4(2).Text.Length Then
         Select Case e.KeyCode
            Case Keys.Return, Keys.Right, Keys.Down
               Text4(3).Focus()
         End Select
      End If
   End Sub

   Private Sub Text42_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text42.KeyPress

      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub Text43_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text43.TextChanged
      SetButtons()
   End Sub

   Private Sub Text43_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text43.GotFocus
      L_Part = 4
      SetEnabled(L_Part)
   End Sub

   ''' <summary>
   ''' The forward exit leaves the Text4 row for Text51.
   ''' </summary>
   Private Sub Text43_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text43.KeyDown
      L_KeyDownText = Text4(3).Text
      If Text4(3).SelectionStart = 0 Then
         Select Case e.KeyCode
            Case Keys.Left, Keys.Up
               Text4(2).Focus()
         End Select
      End If
      If Text4(3).SelectionStart = Text4(3).Text.Length Then
         Select Case e.KeyCode
            Case Keys.Return, Keys.Right, Keys.Down
               Text51.Focus()
         End Select
      End If
   End Sub

   Private Sub Text43_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text43.KeyPress
      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub Text51_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text51.TextChanged
      SetButtons()
   End Sub

   ''' <summary>
   ''' Besides setting part 5, this enables cmdSave only when Text51 holds something other than
   ''' spaces: "  " disables it, and " 7 " enables it. This handler checks it on focus, while edits
   ''' go through Text51_TextChanged and SetButtons.
   ''' </summary>
   Private Sub Text51_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text51.GotFocus
      L_Part = 5
      SetEnabled(L_Part)
      Text51.Focus()
      cmdSave.Enabled = Text51.Text.Trim <> ""
   End Sub

   ''' <summary>
   ''' The forward exit goes to TextA51 when it is both Visible and Enabled, otherwise straight to
   ''' Text6(0). TextB51 is not a forward target from here. The backward exit goes to the last Text4
   ''' box by upper bound.
   ''' </summary>
   Private Sub Text51_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text51.KeyDown
      L_KeyDownText = Text51.Text
      If Text51.SelectionStart = 0 Then
         Select Case e.KeyCode
            Case Keys.Left, Keys.Up
               Text4(Text4.GetUpperBound(0)).Focus()
         End Select
      End If
      If Text51.SelectionStart = Text51.Text.Length Then
         Select Case e.KeyCode
            Case Keys.Return, Keys.Right, Keys.Down
               If TextA51.Visible AndAlso TextA51.Enabled Then
                  TextA51.Focus()
               Else
                  Text6(0).Focus()
               End If
         End Select
      End If
   End Sub

   Private Sub Text51_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text51.KeyPress

      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub TextA51_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextA51.TextChanged
      SetButtons()
   End Sub

   ''' <summary>
   ''' TextA51 and TextB51 share part 5 with Text51.
   ''' </summary>
   Private Sub TextA51_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles TextA51.GotFocus
      L_Part = 5
      SetEnabled(L_Part)
   End Sub

   ''' <summary>
   ''' Both exits are fixed: back to Text51 and forward to Text6(0), whatever the state of TextB51.
   ''' </summary>
   Private Sub TextA51_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextA51.KeyDown
      L_KeyDownText = TextA51.Text
      If TextA51.SelectionStart = 0 Then
         Select Case e.KeyCode
            Case Keys.Left, Keys.Up
               Text51.Focus()
         End Select
      End If
      If TextA51.SelectionStart = TextA51.Text.Length Then
         Select Case e.KeyCode
            Case Keys.Return, Keys.Right, Keys.Down
               Text6(0).Focus()
         End Select
      End If
   End Sub

   Private Sub TextA51_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TextA51.KeyPress

      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub TextB51_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles TextB51.TextChanged
      SetButtons()
   End Sub

   Private Sub TextB51_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles TextB51.GotFocus
      L_Part = 5
      SetEnabled(L_Part)
   End Sub

   ''' <summary>
   ''' Same exits as TextA51: back to Text51 and forward to Text6(0).
   ''' </summary>
   Private Sub TextB51_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles TextB51.KeyDown
      L_KeyDownText = TextB51.Text
      If TextB51.SelectionStart = 0 Then
         Select Case e.KeyCode
            Case Keys.Left, Keys.Up
               Text51.Focus()
         End Select
      End If
      If TextB51.SelectionStart = TextB51.Text.Length Then
         Select Case e.KeyCode
            Case Keys.Return, Keys.Right, Keys.Down
               Text6(0).Focus()
         End Select
      End If
   End Sub

   Private Sub TextB51_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles TextB51.KeyPress
      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub Text60_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text60.TextChanged
      SetButtons()
   End Sub

   ''' <summary>
   ''' Text60 to Text63 share part 6.
   ''' </summary>
   Private Sub Text60_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text60.GotFocus
      L_Part = 6
      SetEnabled(L_Part)
   End Sub

   ''' <summary>
   ''' The backward exit takes the first usable part-5 box, trying TextB51, then TextA51, then
   ''' Text51. Each of the first two must be both Visible and Enabled. If TextB51 is hidden and
   ''' TextA51 is shown and enabled, focus goes to TextA51.
   ''' </summary>
   Private Sub Text60_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text60.KeyDown
      L_KeyDownText = Text6(0).Text
      If Text6(0).SelectionStart = 0 Then
         Select Case e.KeyCode
            Case Keys.Left, Keys.Up
               If TextB51.Visible AndAlso TextB51.Enabled Then
                  TextB51.Focus()
               ElseIf TextA51.Visible AndAlso TextA51.Enabled Then
                  TextA51.Focus()
               Else
                  Text51.Focus()
               End If
         End Select
      End If
      If Text6(0).SelectionStart = Text6(0).Text.Length Then
         Select Case e.KeyCode
            Case Keys.Return, Keys.Right, Keys.Down
               Text6(1).Focus()
         End Select
      End If
   End Sub

   Private Sub Text60_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text60.KeyPress

      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub Text61_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text61.GotFocus
      L_Part = 6
      SetEnabled(L_Part)
   End Sub

   Private Sub Text61_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text61.KeyDown
      L_KeyDownText = Text6(1).Text
      If Text6(1).SelectionStart = 0 Then
         Select Case e.KeyCode
            Case Keys.Left, Keys.Up
               Text6(0).Focus()
         End Select
      End If
      If Text6(1).SelectionStart = Text6(1).Text.Length Then
         Select Case e.KeyCode
            Case Keys.Return, Keys.Right, Keys.Down
               Text6(2).Focus()
         End Select
      End If
   End Sub

   Private Sub Text61_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text61.KeyPress

      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub Text62_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text62.TextChanged
      SetButtons()
   End Sub

   Private Sub Text62_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text62.GotFocus
      L_Part = 6
      SetEnabled(L_Part)
   End Sub

   Private Sub Text62_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text62.KeyDown
      L_KeyDownText = Text6(2).Text
      If Text6(2).SelectionStart = 0 Then
         Select Case e.KeyCode
            Case Keys.Left, Keys.Up
               Text6(1).Focus()
         End Select
      End If
      If Text6(2).SelectionStart = Text6(2).Text.Length Then
         Select Case e.KeyCode
            Case Keys.Return, Keys.Right, Keys.Down
               Text6(3).Focus()
         End Select
      End If
   End Sub

   Private Sub Text62_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text62.KeyPress
      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   Private Sub Text63_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Text63.TextChanged
      SetButtons()
   End Sub

   Private Sub Text63_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles Text63.GotFocus
      L_Part = 6
      SetEnabled(L_Part)
   End Sub

   ''' <summary>
   ''' Last Text6 box: the forward exit wraps to Text3(0), completing the loop.
   ''' </summary>
   Private Sub Text63_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Text63.KeyDown
      L_KeyDownText = Text6(3).Text
      If Text6(3).SelectionStart = 0 Then
         Select Case e.KeyCode
            Case Keys.Left, Keys.Up
               Text6(2).Focus()
         End Select
      End If
      If Text6(3).SelectionStart = Text6(3).Text.Length Then
         Select Case e.KeyCode
            Case Keys.Return, Keys.Right, Keys.Down
               Text3(0).Focus()
         End Select
      End If
   End Sub

   Private Sub Text63_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles Text63.KeyPress
      Dim KeyAscii As Integer = Asc(e.KeyChar)
      NumberWithDot(KeyAscii, L_KeyDownText)
      e.KeyChar = Chr(KeyAscii)
   End Sub

   ''' <summary>
   ''' Moves the grid selection to the scrolled-to row and reloads through RefillGrid2, but only
   ''' when the thumb is released (EndScroll). Scroll events of any other type do nothing. The
   ''' equality check uses the raw NewValue before clamping, so scrolling back to the current row is
   ''' ignored.
   ''' </summary>
   Private Sub VScrollBar1_Scroll(ByVal sender As Object, ByVal e As ScrollEventArgs) Handles VScrollBar1.Scroll
      If IgnoreClick Then Exit Sub
      If L_RowIdx = e.NewValue Then Exit Sub
      Select Case e.Type
         Case ScrollEventType.EndScroll
            With Grid
               L_RowIdx = e.NewValue
               ' Clamps to the last row: with 10 rows and NewValue 12, L_RowIdx becomes 9. With
               ' zero rows the result is -1, so the grid needs at least one row when this runs.
               If L_RowIdx > Grid.Rows.Count - 1 Then L_RowIdx = Grid.Rows.Count - 1
               ' L_ColIdx keeps the current column, so the same column is selected on the new row.
               .Rows(L_RowIdx).Cells(L_ColIdx).Selected = True
               .Rows(L_RowIdx).Visible = True
               .CurrentCell = .Rows(L_RowIdx).Cells(L_ColIdx)
            End With
            ' TabControl1 is disabled and IgnoreClick is raised around RefillGrid2, so user input
            ' and the guarded handlers (this one and Combo14_SelectedIndexChanged) skip events the
            ' refill raises. Both are restored in reverse order afterwards.
            TabControl1.Enabled = False
            IgnoreClick = True
            Call RefillGrid2()
            IgnoreClick = False
            TabControl1.Enabled = True
            ' Reapplies the enabled state of the current part after the refill.
            SetEnabled(L_Part)
      End Select
   End Sub

   ''' <summary>
   ''' Fills the captions, unit labels, button texts and tooltips from Msg(id, -1) and sets help id
   ''' 97. It reads L_Array(L_RowIdx, 3), so L_Array must hold a row at L_RowIdx before this is
   ''' called.
   ''' </summary>
   Public Sub DescForm()
      Me.Text = Msg(1852, -1) & ": " & Msg(242, -1) & " (RFCH.ACCDB)"
      TabControl1.TabPages(0).Text = "1: " & Msg(1837, -1)
      TabControl1.TabPages(1).Text = "2: " & Msg(2222, -1)
      Title(0).Text = Msg(242, -1) 'R.compound
      Title(1).Text = Msg(1837, -1) 'Identif.
      Title(3).Text = Msg(1838, -1) 'Molecule
      Title(4).Text = Msg(935, -1) 'Subst.
      Title(5).Text = Msg(1842, -1) 'Critical properties
      Title(6).Text = Msg(957, -1) 'Other properties
      lblUnits3.Text = Msg(1840, -1) & " " & Msg(1988, -1) & ", K"
      lblUnits30.Text = Msg(1988, -1) 'K
      lblUnits40.Text = "K"
      lblUnits41.Text = "MPa"
      lblUnits61.Text = "K"
      lblUnits62.Text = "cSt"
      lblUnits63.Text = lblUnits62.Text
      lblUnits5.Text = Msg(1988, -1)  'Coeff.
      lblUnitsA5.Text = Msg(1855, -1) 'T.interval.
      lblUnitsB5.Text = lblUnitsA5.Text 'T.interval.
      cmdClose.Text = Msg(183, -1) 'Close
      cmdNew.Text = Msg(1382, -1) 'Nov tok
      cmdSave.Text = Msg(624, -1) 'Shrani
      cmdDelete.Text = Msg(621, -1) 'Izbrisi
      cmdExcel.Text = Msg(1301, -1) 'Excel
      cmdHelp.Text = Msg(643, -1) 'Help
      cmdClose.ToolTipText = Msg(577, -1) 'Close
      cmdNew.ToolTipText = Msg(220, -1) 'Nov tok
      cmdSave.ToolTipText = Msg(1397, -1) 'Shrani
      cmdDelete.ToolTipText = Msg(219, -1) 'Izbrisi
      cmdExcel.ToolTipText = Msg(1464, -1) 'Izvoz
      cmdHelp.ToolTipText = Msg(1460, -1) 'Help
      Label1(0).Text = "Counter"
      Label1(1).Text = Msg(1991, -1)
      Label1(2).Text = "CAS"
      Label1(3).Text = Msg(1866, -1) '"Kemijska formula"
      Label1(4).Text = Msg(1866, -1) '"Strukt. formula"
      Label1(5).Text = "MW"
      Label21.Text = Msg(445, -1) 'Formula
      Label22.Text = "CAS"
      Label24.Text = Msg(1866, -1) 'SiStrukt.
      Label25.Text = "MW"
      Label1(6).Text = "Counter"
      Label1(7).Text = Msg(1859, -1)
      ' A "0" in column 3 of the current row selects the Msg 2023 unit and the caption "n". Any
      ' other value uses Msg 1894 for both.
      If L_Array(L_RowIdx, 3) = "0" Then
         lblSumaUnit.Text = Msg(2023, -1)
         Label1(8).Text = "n"
      Else
         lblSumaUnit.Text = Msg(1894, -1)
         Label1(8).Text = Msg(1894, -1)
      End If
      Label30.Text = "A"
      Label31.Text = "B"
      Label32.Text = "C"
      Label33.Text = "D"
      Label34.Text = "E"
      Label40.Text = "Tc"
      Label41.Text = "Pc"
      Label42.Text = "Zc"
      Label43.Text = "Omega"
      Label50.Text = Msg(1990, -1) '<html><body>IUPAC<br><b>NAME<b></body></html>
      LabelA50.Text = Msg(1989, -1) 'Stand. immis
      LabelB50.Text = Msg(1869, -1) 'Viskoz.
      optCalculateA5.Text = Msg(1868, -1) & " ..."
      optCalculateB5.Text = "... " & Msg(1878, -1)
      Label60.Text = "Sp.gravity"
      Label62.Text = "K.visc@100F"
      Label63.Text = "K.visc@210F"
      ' Maximum lengths come from GetDefColSize for CHEMCOMP NAME and CAS, so typed input stops at
      ' whatever limits that call returns.
      Text1(1).MaxLength = GetDefColSize("CHEMCOMP", "NAME")
      Text1(2).MaxLength = GetDefColSize("CHEMCOMP", "CAS")
      Call SetTooltipText(TextA51, Msg(1767, -1), True) '"Stand. immiscibility: TRUE=Yes; FALSE=No"
      Call SetTooltipText(TextB51, Msg(1767, -1), True) '"Stand. immiscibility: TRUE=Yes; FALSE=No"
      Call SetTooltips()

      SetHelpID(Me, 97)
      lblHelpBar.Text = Msg(11, -1)
   End Sub

End Class
End Namespace
