Option Explicit On
Imports System.Drawing.Printing
Imports System.Drawing.Drawing2D
Namespace Torlafen.Net
''' <summary>
''' Preview dialog that prints the schema on one page or as four 2x2 tiles. tileIdx is the zero-based
''' index of the next tile and carries over between PrintPage calls.
''' </summary>
Public Class ClsSchemaPreviewDialog : Inherits PrintPreviewDialog
    Private tileIdx As Int32

    Public Sub New()
        MyBase.New()
        ' Maximized from the start: set in Shown, Mono keeps the first size.
        WindowState = FormWindowState.Maximized
    End Sub

    Private Sub MyPrintPreviewDialog_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        'GrisClaro & Ivory
        DirectCast(sender, ClsSchemaPreviewDialog).Text = "Print Schema"
        ' The dialog's own tool strip is trimmed where it is one (Mono's dialog has a tool bar,
        ' which is kept as it is).
        Dim ts As ToolStrip = Controls.OfType(Of ToolStrip)().FirstOrDefault()
        If ts IsNot Nothing AndAlso ts.Items("printToolStripButton") IsNot Nothing Then TrimToolStrip(ts)

        ' With no configured printer, the default printer is used in landscape. The page is set
        ' before the document goes to the preview, which lays it out at once.
        Dim Doc As PrintDocument = PrepareMyDocument()
        If Not G_SchemaPrinter = "" Then
            Doc.PrinterSettings.PrinterName = G_SchemaPrinter
            Doc.DefaultPageSettings.Landscape = G_PrinterLandscape
        Else
            Doc.DefaultPageSettings.Landscape = True
        End If
        Document = Doc
        PrintPreviewControl.BackColor = Color.Ivory
        WindowState = FormWindowState.Maximized

        Text = GetTaskCapt(False, False)
    End Sub

    Private Sub TrimToolStrip(ByVal ts As ToolStrip)
        Dim ToolStripButton1 As ToolStripItem = ts.Items("printToolStripButton")
        Dim ToolStripSeparator1 As ToolStripItem = ts.Items("separatorToolStripSeparator")
        Dim ToolStripButton2 As ToolStripItem = ts.Items("onePageToolStripButton")
        Dim ToolStripButton3 As ToolStripItem = ts.Items("twoPagesToolStripButton")
        Dim ToolStripButton4 As ToolStripItem = ts.Items("threePagesToolStripButton")
        Dim ToolStripButton5 As ToolStripItem = ts.Items("fourPagesToolStripButton")
        Dim ToolStripButton6 As ToolStripItem = ts.Items("sixPagesToolStripButton")
        Dim ToolStripLabel1 As ToolStripItem = ts.Items("pageToolStripLabel")
        ToolStripLabel1.Text = "&Page"
        'Replace the print button with one that shows the printer dialog
        Dim PrintButton As ToolStripItem = ts.Items.Add(ToolStripButton1.Text, ToolStripButton1.Image, New EventHandler(AddressOf MyPrintItemClicked))
        PrintButton.DisplayStyle = ToolStripItemDisplayStyle.Image
        ts.Items.Insert(0, PrintButton)
        ts.Items.Remove(ToolStripButton1)
        ts.Items.Remove(ToolStripButton6)
        ts.Items.Remove(ToolStripButton4)
        ts.Items.Remove(ToolStripButton3)
        ' This must match the condition in OnMyPrintPage that selects four pages. The one-page and
        ' four-page view buttons are kept only when tiling applies.
        If G_PrintWholeSchema AndAlso (ZM.LimX2 > 800 Or ZM.LimY2 > 600) Then
        Else
            ts.Items.Remove(ToolStripButton5) '2,2
            ts.Items.Remove(ToolStripButton2) '1,1
            ts.Items.Remove(ToolStripSeparator1)
        End If
    End Sub

    Private Sub MyPrintItemClicked(sender As Object, e As EventArgs) 'Show the printer dialog box
        Dim MyPrintDialog As New PrintDialog
        Try
            With MyPrintDialog
                .AllowSelection = True
                .ShowNetwork = True
                .Document = Me.Document
            End With

            If MyPrintDialog.ShowDialog = DialogResult.OK Then
                Me.Document.Print()
            End If
        Catch ex As Exception
            MsgBox("Print Error: " & ex.Message)
        End Try
    End Sub

    Private Function PrepareMyDocument() As PrintDocument 'Create and return a PrintDocument
        Dim MyDoc As New PrintDocument
        AddHandler MyDoc.PrintPage, AddressOf OnMyPrintPage
        Return MyDoc
    End Function

    ''' <summary>
    ''' Called once per printed page. The screen client area is scaled to fit the page margins.
    ''' </summary>
    Friend Sub OnMyPrintPage(sender As Object, e As Printing.PrintPageEventArgs)
        Dim ScrWidth, ScrHeight As Integer
        MaximumClientSize(Me, G_MenuH, G_HelpH, ScrWidth, ScrHeight)
        Dim rectImp As New RectangleF(0, 0, CSng(ScrWidth), CSng(ScrHeight))
        'Rectangle di stampa                     'Rettangolo sorgente
        Dim rectTo As New RectangleF(e.MarginBounds.X, e.MarginBounds.Y, e.MarginBounds.Width, e.MarginBounds.Height)
        Dim rectFrom As New Rectangle(e.MarginBounds.X, e.MarginBounds.Y, e.MarginBounds.Width, e.MarginBounds.Height)
        Dim rapStampa As Single = rectTo.Height / rectTo.Width
        Dim rapSchema As Single = rectImp.Height / rectImp.Width

        ' For example, margins of 1000x700 (ratio 0.7) and a screen of 1600x900 (ratio 0.5625)
        ' take the width branch: the ratio is 1000/1600 = 0.625 and the frame height is 900*0.625
        ' = 563.
        Dim scaledRatio As Single
        'dimensiona in modo da stampare in orizzontale tutto lo schema
        If rapSchema > rapStampa Then
            scaledRatio = rectTo.Height / rectImp.Height
            rectFrom.Width = CInt(rectImp.Width * scaledRatio)
            rectFrom.Height = CInt(rectImp.Height * scaledRatio)
        Else
            scaledRatio = rectTo.Width / rectImp.Width
            rectFrom.Height = CInt(rectImp.Height * scaledRatio)
            rectFrom.Width = rectFrom.Width

        End If
        ' DrawSchema and ClearPageMargins draw on gr, so it is pointed at the printer graphics and
        ' restored at the end.
        Dim gr_save As Graphics = gr
        gr = e.Graphics
        'copy zoom data 
        Dim zmCopy1 As TypeZM = CloneObj(ZM)
        Dim numtotMultiPage As Int32 = 1
        If G_PrintWholeSchema AndAlso (ZM.LimX2 > 800 Or ZM.LimY2 > 600) Then
            numtotMultiPage = 4 '2 in orizzontale per 2 in verticale
        End If

        Dim multiPageRatio As Single = scaledRatio
        If numtotMultiPage > 1 Then multiPageRatio *= 2 'compenso in piccolo scalato
        ZM.FactY *= multiPageRatio
        ZM.FactX *= multiPageRatio

        ' The one-page case offsets the current view. The tiles set absolute origins: page 2 is
        ' one frame width to the right, page 3 one frame height down, page 4 both.
        Dim pageNum As Int32 = tileIdx + 1
        Select Case pageNum
            Case 1
                If numtotMultiPage = 1 Then
                    ZM.X1 -= rectFrom.X / ZM.FactX
                    ZM.Y1 += (G_MenuH - rectFrom.Y) / ZM.FactY
                    e.HasMorePages = False
                    tileIdx = 0
                Else
                    ZM.X1 = (-rectFrom.X) / ZM.FactX
                    ZM.Y1 = (G_MenuH - rectFrom.Y) / ZM.FactY
                End If
            Case 2 '2
                ZM.X1 = (rectFrom.Width - rectFrom.X) / ZM.FactX
                ZM.Y1 = (G_MenuH - rectFrom.Y) / ZM.FactY
            Case 3 '3
                ZM.X1 = (-rectFrom.X) / ZM.FactX
                ZM.Y1 = (G_MenuH + rectFrom.Height - rectFrom.Y) / ZM.FactY
            Case 4 '4
                ZM.X1 = (rectFrom.Width - rectFrom.X) / ZM.FactX
                ZM.Y1 = (G_MenuH + rectFrom.Height - rectFrom.Y) / ZM.FactY
                ' The reset lets the next print or preview start again from the first tile.
                e.HasMorePages = False
                tileIdx = 0
        End Select
        DrawSchema(True)
        'Draw rectangle around schema
        Dim col As Color = Color.LightGray
        Dim drpen As New Pen(col, 1)
        drpen.DashStyle = DashStyle.Dot
        gr.DrawRectangle(drpen, rectFrom)
        drpen.Dispose()
        ' Blanks everything outside the frame, so drawing that overflows it does not print.
        ClearPageMargins(rectFrom, e.PageBounds)

        'Print titles
        Dim xpos As Single = rectFrom.X
        ' The title sits three font heights above the frame, in the complement of the background
        ' color.
        Dim ypos As Single = rectFrom.Y - 3 * FontHeight
        Dim inutile As Single
        Select Case pageNum
            Case 1
                Dim Labeltxt As String = GetTaskCapt(True, True)
                PrintLabel(Labeltxt, xpos, ypos, inutile, Me.Font.SizeInPoints, RGB(255, 255, 255) - CFG.BColor)
            Case 2
                Dim Labeltxt As String = "Page(1, 2)"
                PrintLabel(Labeltxt, xpos, ypos, inutile, Me.Font.SizeInPoints, RGB(255, 255, 255) - CFG.BColor)
            Case 3
                Dim Labeltxt As String = "Page(2, 1)"
                PrintLabel(Labeltxt, xpos, ypos, inutile, Me.Font.SizeInPoints, RGB(255, 255, 255) - CFG.BColor)
            Case 4
                Dim Labeltxt As String = "Page(2, 2)"
                PrintLabel(Labeltxt, xpos, ypos, inutile, Me.Font.SizeInPoints, RGB(255, 255, 255) - CFG.BColor)
        End Select
        e.HasMorePages = False

        ' While tiles remain, tileIdx advances and the print system calls this handler again.
        If pageNum < numtotMultiPage Then
            tileIdx += 1 'I'm going to print again
            e.HasMorePages = True
        End If

        'Restores ZoomFactors for Monitor
        ZM = CloneObj(zmCopy1)
        gr = gr_save
    End Sub

    ''' <summary>
    ''' Fills the four strips around the frame with white and leaves a 1-pixel gap so the dotted
    ''' border stays visible. It draws on gr, so it must run while gr is the printer graphics.
    ''' </summary>
    Private Sub ClearPageMargins(ByVal FrameSize As Rectangle, ByVal PageBounds As Rectangle)
        'Clean margins
        Dim Rect As Rectangle = New Rectangle
        'top
        Rect = FrameSize
        Rect.X = 0
        Rect.Y = 0
        Rect.Height = FrameSize.Top - 1
        Rect.Width = PageBounds.Width
        gr.FillRectangle(Brushes.White, Rect)
        'bottom
        Rect = FrameSize
        Rect.X = 0
        Rect.Y = FrameSize.Bottom + 1
        Rect.Height = PageBounds.Bottom - FrameSize.Bottom - 1
        Rect.Width = PageBounds.Width
        gr.FillRectangle(Brushes.White, Rect)
        'right
        Rect = FrameSize
        Rect.X = FrameSize.Right + 1
        Rect.Y = 0
        Rect.Height = PageBounds.Height
        Rect.Width = PageBounds.Right - FrameSize.Right - 1
        gr.FillRectangle(Brushes.White, Rect)
        'left
        Rect = FrameSize
        Rect.X = 0
        Rect.Y = 0
        Rect.Height = PageBounds.Height
        Rect.Width = FrameSize.X - 1
        gr.FillRectangle(Brushes.White, Rect)
    End Sub

End Class
End Namespace
