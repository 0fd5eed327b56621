' Provides Excel interop helpers for a pinch network sheet. One draws a square marker centred in a
' cell range with a text label, one applies a fixed landscape A4 print layout, and one builds R1C1
' range text. ExchNetPosition locates an exchange in the NetGrid string table and counts the free
' columns on each side of it. Each drawing or layout call acts on whatever sheet is active in the
' Excel application passed in.
Namespace Torlafen.Net
Partial Module GALSAREN_Pinch

    Public Sub CreateExchShape(objExc As Microsoft.Office.Interop.Excel.Application, ShapeType As Integer,
                               ByVal sAddress As String, sTitle As String)
        Dim nLeft, nTop As Single
        Dim nWidth, nHeight As Single
        Dim backColor As Integer = RGB(255, 255, 255)
        Dim lineBackColor As Integer = RGB(255, 255, 255)

        With objExc
            With .ActiveSheet.Range(sAddress)
                ' The marker is a square whose side equals the range height, centred horizontally.
                ' For example, Left 100, Width 60 and Height 20 give nLeft = 100 + 30 - 10 = 120
                ' and a 20 by 20 square.
                nLeft = .Left + (.Width / 2) - (.Height / 2)
                nTop = .Top
                nWidth = .Height
                nHeight = .Height
            End With

            With .ActiveSheet.Shapes
                ' The new shape is selected so that the following block can style it through
                ' Selection.ShapeRange, which means this step changes the user's current
                ' selection.
                .AddShape(ShapeType, nLeft, nTop, nWidth, nHeight).Select()
                With objExc.Selection.ShapeRange
                    .Fill.Visible = True
                    .Fill.Solid()
                    .Fill.ForeColor.RGB = backColor ' color
                    .Fill.Transparency = 0

                    .Line.Weight = 0.75
                    .Line.DashStyle = 1
                    .Line.Style = 1 ' msoLineSingle
                    .Line.Transparency = 0.5
                    .Line.Visible = True
                    .Line.ForeColor.RGB = RGB(0, 0, 255)
                    .Line.BackColor.RGB = lineBackColor
                End With
            End With

            Dim txtCommentSize As Integer = 8
            Dim bold As Boolean = False
            Dim italic As Boolean = False
            ' The label is shifted up and left from the square's corner by a fraction of the font
            ' size: 8/3 ≈ 2.67 points left and 8/6 ≈ 1.33 points up.
            nLeft = nLeft - txtCommentSize / 3
            nTop = nTop - txtCommentSize / 6
            .ActiveSheet.Shapes.AddTextEffect(0, sTitle, "Arial", txtCommentSize, bold, italic, nLeft, nTop)

        End With
    End Sub

    Public Sub SheetPageSetup(objExc As Microsoft.Office.Interop.Excel.Application)
        With objExc.ActiveSheet
            With .PageSetup
                ' Print titles and the print area are cleared before the layout is set, so the
                ' whole used sheet prints.
                .PrintTitleRows = ""
                .PrintTitleColumns = ""
            End With
            .PageSetup.PrintArea = ""
            With .PageSetup
                .LeftMargin = objExc.Application.InchesToPoints(0.708661417322835)
                .RightMargin = objExc.Application.InchesToPoints(0.708661417322835)
                .TopMargin = objExc.Application.InchesToPoints(0.78740157480315)
                .BottomMargin = objExc.Application.InchesToPoints(0.78740157480315)
                .HeaderMargin = objExc.Application.InchesToPoints(0.31496062992126)
                .FooterMargin = objExc.Application.InchesToPoints(0.31496062992126)
                .PrintHeadings = False
                .PrintGridlines = False
                .PrintComments = Microsoft.Office.Interop.Excel.XlPrintLocation.xlPrintNoComments
                .CenterHorizontally = False
                .CenterVertically = False
                .Orientation = Microsoft.Office.Interop.Excel.XlPageOrientation.xlLandscape
                .Draft = False
                .PaperSize = Microsoft.Office.Interop.Excel.XlPaperSize.xlPaperA4
                .FirstPageNumber = Microsoft.Office.Interop.Excel.Constants.xlAutomatic
                .Order = Microsoft.Office.Interop.Excel.XlOrder.xlDownThenOver
                .BlackAndWhite = False
                ' Turning Zoom off lets FitToPagesWide and FitToPagesTall take effect, squeezing
                ' the sheet onto a single page.
                .Zoom = False
                .FitToPagesWide = 1
                .FitToPagesTall = 1
                .PrintErrors = Microsoft.Office.Interop.Excel.XlPrintErrors.xlPrintErrorsDisplayed
                .OddAndEvenPagesHeaderFooter = False
                .DifferentFirstPageHeaderFooter = False
                .ScaleWithDocHeaderFooter = True
                .AlignMarginsHeaderFooter = True
            End With
        End With
    End Sub

    Public Function GetValRange(intR1 As Integer, intC1 As Integer, intR2 As Integer, intC2 As Integer) As String
        ' Builds R1C1 notation. For example, (2, 3, 5, 7) gives "R2C3:R5C7".
        GetValRange = "R" & intR1 & "C" & intC1 & ":R" & intR2 & "C" & intC2
    End Function

    Public Sub ExchNetPosition(NetGrid(,) As String, ListCS() As String, ExchID As String,
                           ByRef iRow As Integer, ByRef jCol As Integer, ByRef nEmptyL As Integer,
                           ByRef nEmptyR As Integer, ByRef blnSuccess As Boolean)
        ' All outputs are reset first. iRow and jCol keep their last lookup values when no match
        ' is found, so callers should trust them only if blnSuccess is True.
        iRow = -1
        jCol = -1
        nEmptyL = 0
        nEmptyR = 0
        blnSuccess = False
        Dim i, j As Integer
        Dim CS As String

        ' ListCS is tried in order, and the first entry is used whose row index is above 4 and
        ' whose row has ExchID in a column above 4.
        For i = 0 To UBound(ListCS)
            CS = ListCS(i)
            iRow = M82_Libra.GetRowIdx(5, CS, NetGrid, 1)
            If iRow > 4 Then
                jCol = M82_Libra.GetColIdx(5, ExchID, NetGrid, iRow)
                If jCol > 4 Then
                    blnSuccess = True
                    Exit For
                End If
            End If
        Next

        If Not blnSuccess Then Exit Sub

        ' Counts empty cells to the left, down to column 5 at most. The count stops at a filled
        ' cell or at a column whose header in row 0 is G_PINCH. For example, with jCol 8, columns
        ' 7 and 6 empty and column 5 filled, nEmptyL = 2.
        For j = jCol - 1 To 5 Step -1
            If NetGrid(iRow, j) = "" Then
                If NetGrid(0, j) <> G_PINCH Then
                    nEmptyL = nEmptyL + 1
                Else
                    Exit For 'run into another pinch
                End If
            Else
                Exit For ' run into next company
            End If
        Next

        ' The same count runs rightward up to the last column of NetGrid, with the same stopping
        ' rules.
        For j = jCol + 1 To UBound(NetGrid, 2)
            If NetGrid(iRow, j) = "" Then
                If NetGrid(0, j) <> G_PINCH Then
                    nEmptyR = nEmptyR + 1
                Else
                    Exit For 'run into another pinch
                End If
            Else
                Exit For ' run into next company
            End If
        Next
    End Sub

End Module
End Namespace
