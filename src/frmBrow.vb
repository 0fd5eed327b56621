' Shows text lines in a list box and lets the user print or copy either all of them or the
' selected block. The lines come from the file named by G_BrowFile if it exists, and otherwise
' from the G_BrowLines array. The menu and context-menu items all lead to BrowPrint and BrowClip,
' which take 1-based, inclusive row ranges. BrowPrint copies the rows into L_TextLines with slot 0
' left empty. The PrintDocument events then draw those lines page by page, using cf to remember
' the next line between PrintPage calls and L_MaxLen to decide whether to offer landscape.
Option Strict Off
Option Explicit On

Imports System.Drawing.Printing
Namespace Torlafen.Net
Public Class frmBrow

    'How its used BrowPrint
    'G_BrowFile
    'G_BrowLines

    Private WithEvents PrintDocument1 As New PrintDocument

    ''' <summary>
    ''' Lines for the current print job: BrowPrint leaves index 0 empty and fills from 1, and
    ''' PrintPage sets this to Nothing after the last page.
    ''' </summary>
    Dim L_TextLines() As String   'Array to PrintDoc()
    ''' <summary>
    ''' Length of the longest loaded line; at 85 or more, QueryPageSettings offers landscape
    ''' printing.
    ''' </summary>
    Dim L_MaxLen As Integer
    ''' <summary>
    ''' Landscape choice made on the first page of a job and reused for its later pages.
    ''' </summary>
    Dim L_Landscape As Boolean
    ''' <summary>
    ''' True when the lines came from G_BrowFile; DescForm uses it to pick the caption and the top
    ''' menu text.
    ''' </summary>
    Dim FileMode As Boolean
    ''' <summary>
    ''' Index in L_TextLines of the next line to print; 0 means no job is in progress, since
    ''' printing starts at index 1.
    ''' </summary>
    Dim cf As Integer

    Private Sub frmBrow_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Dim nItm As Integer
        Dim tmpFont As Font
        Dim inSB() As String

        SetFontObj(Me, CFG.Charset, CFG.FName, 0)
        ' Scales the size by 16 over the font's pixel height, e.g. a 9-point font 12 pixels high
        ' becomes CInt(9 * 16 / 12) = 12 points, then swaps in the charset's unproportional font
        ' at that point size so columns line up.
        tmpFont = New Font(lstFile.Font.FontFamily, CInt(lstFile.Font.Size * (16 / lstFile.Font.Height)))
        lstFile.Font = tmpFont
        lstFile.Font = GetFontObj(lstFile.Font, CFG.Charset, GetUnpropFont(CFG.Charset), lstFile.Font.SizeInPoints)

        lstFile.Items.Clear()
        nItm = 0
        inSB = New String() {}
        L_MaxLen = 0

        ' An existing named file wins; G_BrowLines is used only otherwise, and if neither has
        ' lines the list stays empty and disabled.
        If G_BrowFile <> "" AndAlso FilePresent(G_BrowFile) Then
            FileReading(G_BrowFile, inSB)
            For Each mStr As String In inSB
                ' Nothing entries are shown as empty strings so each source line keeps its own
                ' row.
                lstFile.Items.Add(If(mStr, ""))
                nItm = nItm + 1
                If L_MaxLen < Len(mStr) Then L_MaxLen = Len(mStr)
            Next
            FileMode = True
        Else
            If IsArrayOK(G_BrowLines) Then
                For i As Integer = 0 To UBound(G_BrowLines)
                    lstFile.Items.Add(If(G_BrowLines(i), ""))
                    nItm = nItm + 1
                    If L_MaxLen < Len(G_BrowLines(i)) Then L_MaxLen = Len(G_BrowLines(i))
                Next
                FileMode = False
            End If
        End If

        lstFile.Enabled = nItm > 0

        ' DescForm runs after loading because it reads FileMode.
        CenterToScreen()
        DescForm()
        MakeTopmost(Me)
    End Sub

    Private Sub frmBrow_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.Control Or e.Shift Then

        Else

        End If
    End Sub

    Private Sub frmBrow_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles MyBase.KeyPress
        Dim KeyAscii As Integer
        Dim i As Integer

        KeyAscii = Asc(e.KeyChar)
        ' Escape (27) at form level closes the form only when no row is selected.
        If KeyAscii = 27 Then
            i = lstFile.SelectedIndex
            If i < 0 Then
                mnuFile5.PerformClick()
            Else

            End If
        Else

        End If

    End Sub

    Private Sub mnuFile0_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFile0.Click
        On Error GoTo Error_000

        Dim foundLastRow As Integer, SelItm As Integer
        Dim initRow As Integer, lastRow As Integer

        foundLastRow = lstFile.Items.Count
        SelItm = lstFile.SelectedIndex + 1

        ' Rows are 1-based and inclusive, so 1 to Count covers every line.
        initRow = 1 : lastRow = foundLastRow

        If BrowPrint(initRow, lastRow) Then

        End If

        Exit Sub
Error_000:
        ErrBeep()
    End Sub

    Private Sub mnuFile1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFile1.Click
        On Error GoTo Error_000

        Dim foundLastRow As Integer, SelItm As Integer
        Dim initRow As Integer, lastRow As Integer
        Dim j As Integer

        foundLastRow = lstFile.Items.Count
        SelItm = lstFile.SelectedIndex + 1

        ' With no selection the whole list is printed; otherwise the run of adjacent selected rows
        ' around SelectedIndex is printed and deselected.
        If SelItm = 0 Then
            initRow = 1 : lastRow = foundLastRow
        Else
            lstFile.SetSelected(SelItm - 1, False)
            initRow = SelItm : lastRow = SelItm
            ' Walks upward while the row above is selected; j is 1-based, hence j - 1 for the
            ' ListBox index.
            For j = SelItm - 1 To 1 Step -1
                If SelItm = 0 Then Exit For
                If Not lstFile.GetSelected(j - 1) Then Exit For
                lstFile.SetSelected(j - 1, False)
                initRow = j
            Next

            ' Example: with 0-based indices 3, 4 and 5 selected, SelItm is 4, the upward walk
            ' stops at index 2, and the downward walk raises lastRow to 6, so rows 4 to 6 print;
            ' any gap ends the run.
            For j = SelItm + 1 To lstFile.Items.Count
                If Not lstFile.GetSelected(j - 1) Then Exit For
                lstFile.SetSelected(j - 1, False)
                lastRow = j
            Next

        End If
        If BrowPrint(initRow, lastRow) Then

        End If

        Exit Sub
Error_000:
        ErrBeep()
    End Sub

    Private Sub mnuFile2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFile2.Click
        On Error GoTo Error_000

        Dim foundLastRow As Integer, SelItm As Integer
        Dim initRow As Integer, lastRow As Integer

        foundLastRow = lstFile.Items.Count
        SelItm = lstFile.SelectedIndex + 1

        initRow = 1 : lastRow = foundLastRow

        If BrowClip(initRow, lastRow) Then

        End If

        Exit Sub
Error_000:
        ErrBeep()
    End Sub

    Private Sub mnuFile3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFile3.Click
        On Error GoTo Error_000

        Dim foundLastRow As Integer, SelItm As Integer
        Dim initRow As Integer, lastRow As Integer
        Dim j As Integer

        foundLastRow = lstFile.Items.Count
        SelItm = lstFile.SelectedIndex + 1

        ' Same run search as the print-selection handler, but the rows stay selected after
        ' copying.
        If SelItm = 0 Then
            initRow = 1 : lastRow = foundLastRow
        Else
            initRow = SelItm : lastRow = SelItm
            For j = SelItm - 1 To 1 Step -1
                If SelItm = 0 Then Exit For
                If Not lstFile.GetSelected(j - 1) Then Exit For
                initRow = j
            Next

            For j = SelItm + 1 To lstFile.Items.Count
                If Not lstFile.GetSelected(j - 1) Then Exit For
                lastRow = j
            Next

        End If

        If BrowClip(initRow, lastRow) Then

        End If

        Exit Sub
Error_000:
        ErrBeep()
    End Sub

    Private Sub mnuFile5_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuFile5.Click
        On Error GoTo Error_000
        ' Clears the list before hiding the form and handing it to UnloadForm.
        lstFile.Items.Clear()
        Hide()
        UnloadForm(Me)
        Exit Sub
Error_000:
        ErrBeep()
    End Sub

    Private Sub mnuRM0_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRM0.Click
        ' Context-menu items reuse the main menu handlers through PerformClick.
        mnuFile0.PerformClick()
    End Sub

    Private Sub mnuRM1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRM1.Click
        mnuFile1.PerformClick()
    End Sub

    Private Sub mnuRM2_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRM2.Click
        mnuFile2.PerformClick()
    End Sub

    Private Sub mnuRM3_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRM3.Click
        mnuFile3.PerformClick()
    End Sub

    Private Sub mnuRM5_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuRM5.Click
        mnuFile5.PerformClick()
    End Sub

    Private Sub lstFile_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles lstFile.KeyDown
        If e.Control Or e.Shift Then

        Else

        End If

    End Sub

    Private Sub lstFile_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles lstFile.SelectedIndexChanged
        Dim z As Boolean
    End Sub

    Private Sub lstFile_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles lstFile.KeyPress
        Dim KeyAscii As Integer
        Dim i As Integer

        KeyAscii = Asc(e.KeyChar)
        ' Escape first clears any selection; a second Escape, with nothing selected, closes the
        ' form.
        If KeyAscii = 27 Then
            i = lstFile.SelectedIndex
            If i < 0 Then
                mnuFile5.PerformClick()
            Else
                Me.lstFile.SelectedIndices.Clear()
            End If
        Else

        End If

    End Sub

    Private Sub lstFile_MouseUp(sender As Object, e As MouseEventArgs) Handles lstFile.MouseUp
        HandleMouseUp(lstFile, e)
    End Sub

    Private Sub HandleMouseUp(ByVal Control As ListBox, ByVal e As MouseEventArgs)
        If (e.Button = MouseButtons.Right) Then
            ' Shows the list's own context menu at the click point, in list coordinates.
            Control.ContextMenuStrip.Show(Control, New System.Drawing.Point(e.X, e.Y))
        End If
    End Sub

    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, _
       ByVal e As PrintPageEventArgs) Handles PrintDocument1.PrintPage


        Dim vFont As String = GetUnpropFont(CFG.Charset)
        ' Printing uses the unproportional font at the list's point size, rounded to a whole
        ' number.
        Dim vSize As Integer = CInt(lstFile.Font.SizeInPoints)
        Dim vBold As Boolean = lstFile.Font.Bold
        Dim ReadingFont As New Font(vFont, vSize, FontStyle.Regular)

        Dim LineTop As Single = e.MarginBounds.Top
        Dim PrintRow As Integer
        Dim LinesPerPage As Integer

        CursorWait2Current()

        ' A margin height of 900 over a line height of 15.3 gives 58.8, which is rounded down to 58.
        ' No more than 65 lines go on one page.
        LinesPerPage = CInt(Math.Floor(e.MarginBounds.Height / ReadingFont.GetHeight(e.Graphics)))
        If LinesPerPage > 65 Then LinesPerPage = 65

        ' cf of 0 means this is the first page; slot 0 of L_TextLines is empty, so printing starts
        ' at 1.
        If cf = 0 Then cf = 1
        PrintRow = 0
        For CountLine As Integer = cf To L_TextLines.Length - 1
            PrintRow += 1
            e.Graphics.DrawString(L_TextLines(CountLine), ReadingFont, _
                                Brushes.Black, e.MarginBounds.Left, LineTop)
            ' A page ends only when it is full and lines remain, so a last line that exactly fills
            ' the page requests no extra blank page.
            If (PrintRow >= LinesPerPage) AndAlso CountLine < L_TextLines.Length - 1 Then
                ' cf carries the next line into the following PrintPage call.
                cf = CountLine + 1
                e.HasMorePages = True
                ReadingFont.Dispose()
                Exit Sub
            Else
                e.HasMorePages = False
            End If
            ' LineTop is passed as the y coordinate. It moves down by the print font height
            ' for each line.
            LineTop = LineTop + ReadingFont.GetHeight(e.Graphics)
        Next
        e.HasMorePages = False
        ' Resetting cf lets the next job start from the first line and makes QueryPageSettings ask
        ' about orientation again.
        cf = 0 : L_TextLines = Nothing
        ReadingFont.Dispose()
        CursorDefault2Current()
    End Sub

    Private Sub PrintDocument1_QueryPageSettings(ByVal sender As Object, _
                                    ByVal e As QueryPageSettingsEventArgs) Handles PrintDocument1.QueryPageSettings
        Dim MsgTxt As String, Caption As String, i As Integer

        ' When every line is shorter than 85 characters, pages print portrait with no prompt.
        If L_MaxLen < 85 Then
            e.PageSettings.Landscape = False
            Exit Sub
        End If

        Caption = GetNonblank(Msg(2318, -1), "Page layout") 'Logical
        MsgTxt = Msg(1697, -1) & " " & Chr(34) & GetNonblank(Msg(2320, -1), "Landscape") & Chr(34) & " " 'Print in
        ' Only the first page of a job asks; later pages reuse L_Landscape.
        If cf = 0 Then
            ' vbOKCancel (1) Or vbAbortRetryIgnore (2) gives 3, the Yes/No/Cancel buttons, so i is
            ' 6 for Yes, 7 for No and 2 for Cancel.
            i = MsgBox(MsgTxt & "?", vbOKCancel Or vbAbortRetryIgnore Or vbQuestion, Caption & ":")
            ' Cancel aborts the whole print job and puts back the default cursor.
            If i = 2 Then
                CursorDefault2Current()
                e.Cancel = True
                Exit Sub
            End If
            L_Landscape = (i = 6)
        End If
        If L_Landscape Then
            e.PageSettings.Landscape = True
        End If

    End Sub

    Public Function BrowPrint(InitRow As Integer, LastRow As Integer) As Boolean
        Dim z() As String, i As Integer, n As Integer
        Dim tmpBrowLines() As String

        ' Reversed ranges are swapped, and a start below 1 is raised to 1.
        If InitRow > LastRow Then Swap(InitRow, LastRow)
        If InitRow < 1 Then InitRow = 1
        ' New String(n) gives n + 1 elements, so the copy has one spare slot after the last item.
        tmpBrowLines = New String(lstFile.Items.Count) {}
        lstFile.Items.CopyTo(tmpBrowLines, 0)

        ' z gets upper bound LastRow - InitRow + 1, leaving z(0) empty; e.g. rows 4 to 6 fill z(1)
        ' to z(3).
        ReDim Preserve z(LastRow - InitRow + 1)
        n = 0
        For i = InitRow To LastRow
            n = n + 1
            z(n) = tmpBrowLines(i - 1)
        Next
        ' An empty range, e.g. both bounds 0, returns False without showing the dialog.
        If n < 1 Then Exit Function

        ReDim L_TextLines(z.GetUpperBound(0))
        z.CopyTo(L_TextLines, 0)

        ' True is returned whether the user prints or cancels; the pages themselves come from the
        ' PrintPage and QueryPageSettings handlers.
        With New PrintDialog
            .Document = Me.PrintDocument1
            Dim dialogResult As DialogResult = .ShowDialog()
            If dialogResult = DialogResult.OK Then
                Me.PrintDocument1.Print()
            End If
        End With
        BrowPrint = True

    End Function

    Public Function BrowClip(InitRow As Integer, LastRow As Integer) As Boolean
        On Error GoTo Error_000
        Dim i As Integer, tmpStr As String

        If InitRow > LastRow Then Swap(InitRow, LastRow)
        If InitRow < 1 Then InitRow = 1

        ' The first row starts the string so that line breaks fall only between rows.
        tmpStr = lstFile.Items(InitRow - 1).ToString

        For i = InitRow + 1 To LastRow
            tmpStr = tmpStr & vbCrLf & lstFile.Items(i - 1).ToString
        Next

        ' Text that is blank after trimming leaves the clipboard untouched and returns False.
        If Trim(tmpStr) = "" Then Exit Function

        Clipboard.Clear()
        Clipboard.SetText(tmpStr, TextDataFormat.Text)
        BrowClip = True

        Exit Function
Error_000:
        ' Any error, such as a row index past the end of the list, beeps and returns False.
        If Err.Number > 0 Then ErrBeep()
        On Error GoTo 0
    End Function

    Sub DescForm()
        If FileMode Then
            ' In file mode the caption shows the file's base name and extension; otherwise it
            ' shows the task caption.
            Me.Text = Msg(1183, -1) & " " & BaseName(G_BrowFile) & BaseExt(G_BrowFile)
        Else
            Me.Text = GetTaskCapt(True, False)
        End If

        If FileMode Then
            mnuBrow.Text = Msg(1007, -1) '&File
        Else
            mnuBrow.Text = Msg(1410, -1) '&Edit
        End If
        mnuFile0.Text = Msg(1008, -1) '&Print
        mnuFile1.Text = Msg(1009, -1) 'P&rint selection
        mnuFile2.Text = Msg(1657, -1) 'To clipboard
        mnuFile3.Text = Msg(1658, -1) 'Selection to clipboard
        mnuFile5.Text = Msg(1010, -1) 'E&xit
        ' The context-menu items copy the main menu texts, so they must be set after them.
        mnuRM0.Text = mnuFile0.Text
        mnuRM1.Text = mnuFile1.Text
        mnuRM2.Text = mnuFile2.Text
        mnuRM3.Text = mnuFile3.Text
        mnuRM5.Text = mnuFile5.Text

    End Sub

End Class
End Namespace
