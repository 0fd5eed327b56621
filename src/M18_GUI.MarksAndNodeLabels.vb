' Lays out and draws labels on the flowsheet: marking frames and circles around nodes, exchangers
' and streams, node and exchanger names fitted into their shapes, and multi-row node information
' tables. MeasureNodeLabel and MeasureExchLabel call GetStringSize to choose a font size and
' angle, then StringPosition to centre the text. PrintLabel then draws the text at that point on
' gr. Several routines measure each table cell by temporarily writing the text into BDT.Node.ID or
' BDT.Strm.ID and shrinking the node frame in GUI.X1N..Y2N, NodeStrip or DRW.FStrm, restoring
' those shared values before returning. FillNodeInfo builds the NodeInfo table that
' NodeFrameProportion, PrintNodeLabel2 and PrintNodeLabel2V consume.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic



Namespace Torlafen.Net
Partial Module M18_GUI


    ''' <summary>
    ''' Computes the screen rectangle that encloses every non-empty StrmInfo cell. Each cell is
    ''' measured by StrmFramePosition and stacked as equal-height rows. RateX returns the first
    ''' column's share of the total width. StrmInfo may have at most two columns, because sngWidths
    ''' holds only indexes 0 and 1.
    ''' </summary>
    Public Sub StrmFramePosition2(ByVal StrmPos As Integer, ByVal Strip As Integer, ByRef StrmInfo(,) As String, ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single, ByRef RateX As Single)
        Dim i1 As Integer
        Dim i2 As Integer
        Dim s1 As String
        Dim MinSize As Integer
        Dim StrmSize As Integer
        Dim sngWidth As Single
        Dim sngHeight As Single
        Dim sngFSize As Single
        Dim sngWidths() As Single
        Dim InfoV As Integer
        Dim NewFSize As Integer
        Dim FloatFSize As Single

        s1 = BDT.Strm.ID(StrmPos)
        ' The caller's stream font size is saved here and written back at the end, because the
        ' steps below change DRW.FStrm.
        Dim FSAct = DRW.FStrm

        ' In permanent-bubble mode the minimum is 2 screen units; otherwise it is 6, and the
        ' working font is halved by integer division.
        If G_PermanentBubbles Then
            MinSize = 2
        Else
            MinSize = 6
            DRW.FStrm \= 2
        End If

        Dim FSZoom = CInt(Fix(DRW.FStrm * ZM.FactX))
        ' When the zoomed font is under MinSize, it is raised to MinSize / FactX and then stepped
        ' up by one until GetStrmFSize at this zoom reaches MinSize. There are at most MinSize
        ' extra steps. Example: FStrm 10, FactX 0.1, non-permanent: 10 \ 2 = 5, and 0.5 < 6, so
        ' FStrm becomes 60.
        If ((DRW.FStrm * ZM.FactX) < MinSize) Then
            'Changing NodePos is necessary
            DRW.FStrm = CInt(Fix(MinSize / ZM.FactX))
            'Lets say that frame will have rectangular shape
            NewFSize = MinSize
            For i1 = 1 To NewFSize
                FloatFSize = GetStrmFSize(DRW.FStrm)
                StrmSize = CInt(Fix(FloatFSize * ZM.FactX))
                If (StrmSize >= MinSize) Then Exit For
                DRW.FStrm += 1
            Next i1
        End If

        ' -1 marks "no height seen yet", so the first non-empty cell sets MinY.
        Dim MinY = -1.0#
        ReDim sngWidths(1)

        ' RateX stays 0 when every cell is empty.
        RateX = 0.0#

        'Looking for the largest string
        For i1 = 0 To UBound(StrmInfo, 1)
            For i2 = 0 To UBound(StrmInfo, 2)
                If StrmInfo(i1, i2) = "" Then
                Else
                    ' StrmFramePosition measures whatever text is in the stream ID, so each cell
                    ' is swapped in here. The real ID is restored before exit.
                    BDT.Strm.ID(StrmPos) = StrmInfo(i1, i2)
                    StrmFramePosition(StrmPos, 0, X1, Y1, X2, Y2)
                    sngWidth = X2 - X1
                    sngHeight = Y2 - Y1

                    If sngWidths(i2) < sngWidth Then sngWidths(i2) = sngWidth
                    sngFSize = sngHeight

                    If MinY < 0.0# Then
                        MinY = sngFSize
                    ElseIf MinY > sngFSize Then
                        MinY = sngFSize
                    End If

                End If
            Next i2
        Next i1

        ' Example: column widths 30 and 10 give RateX 0.75. Because the test uses Or, a table
        ' whose first column is empty gets RateX 0.
        If sngWidths(0) > 0.0# Or sngWidths(1) > 0.0# Then RateX = sngWidths(0) / (sngWidths(0) + sngWidths(1))

        'WHOLE INFO FRAME
        InfoV = 1 + UBound(StrmInfo, 1)
        ' Height is the last measured cell height times the row count. X1..Y2 still hold the frame
        ' of the last non-empty cell, or the caller's values if every cell was empty.
        sngWidth = sngWidths(0) + sngWidths(1)
        sngHeight = (Y2 - Y1) * InfoV

        'Nove coordinates - center of the whole info
        X1 = ((X1 + X2) / 2) - (sngWidth / 2)
        X2 = X1 + sngWidth
        Y1 = ((Y1 + Y2) / 2) - (sngHeight / 2)

        Y2 = Y1 + sngHeight
        ' WholeInfoOnForm receives the block size and corners before they are captured and
        ' returned to the caller.
        WholeInfoOnForm(sngWidth, sngHeight, X1, Y1, X2, Y2)

        'Captured rectangle
        sngFSize = MinY

        If Not G_PermanentBubbles Then
            Dim RectW As Single
            Dim RectH As Single
            RectW = Math.Abs(X2 - X1)
            RectH = Math.Abs(Y2 - Y1)
            ' Only in non-permanent mode is the area captured, with a 2-unit margin on the left
            ' and top and a 4-unit margin on the right and bottom.
            CaptureRectangle(X1 - 2, Y1 - 2, X1 + RectW + 4, Y1 + RectH + 4)
        End If

        'Original value is restored
        BDT.Strm.ID(StrmPos) = s1
        DRW.FStrm = FSAct
    End Sub

    ''' <summary>
    ''' Returns in RateX the share of the total width taken by the widest first-column cell. Each
    ''' cell is measured with the form's font at DRW.FNode * 3 * FactX. RateX stays 0.5 unless both
    ''' columns have a positive width. Example: widest cells of 60 and 20 give 0.75.
    ''' </summary>
    Public Sub NodeFrameProportion(ByVal NodePos As Integer, ByVal Strip As Integer, ByRef NodeInfo(,) As String, ByRef RateX As Single)

        Dim i1 As Integer
        Dim i2 As Integer
        Dim InfoV As Integer
        Dim sngHeight As Single
        Dim sngWidth As Single
        Dim sngWidths() As Single
        Dim sngHeights() As Single
        Dim s1 As String
        Dim FSInt As Single

        ReDim sngWidths(1)
        ReDim sngHeights(1)

        InfoV = 1 + UBound(NodeInfo, 1)
        ' -1 marks a column with no measured text, so the first measurement always replaces it.
        sngWidths(0) = -1
        sngWidths(1) = -1
        s1 = frmGUI.Font.Name
        FSInt = DRW.FNode * 3 * ZM.FactX


        RateX = 0.5

        'Looking for the largest string
        For i1 = 0 To InfoV - 1
            For i2 = 0 To UBound(NodeInfo, 2)
                If NodeInfo(i1, i2) = "" Then
                Else
                    MeasureText(s1, FSInt, NodeInfo(i1, i2), sngWidth, sngHeight)
                    If sngWidths(i2) < 0 Then
                        sngWidths(i2) = sngWidth
                    ElseIf sngWidths(i2) < sngWidth Then
                        sngWidths(i2) = sngWidth
                    End If
                End If
            Next i2
        Next i1

        If sngWidths(0) > 0.0# And sngWidths(1) > 0.0# Then RateX = sngWidths(0) / (sngWidths(0) + sngWidths(1))


    End Sub

    ''' <summary>
    ''' Red is used unless the background is red, in which case blue is used, so the mark stays
    ''' visible.
    ''' </summary>
    Public Function GetMarkingColor() As Integer
        GetMarkingColor = RGB(255, 0, 0)
        If GetMarkingColor = CFG.BColor Then GetMarkingColor = RGB(0, 0, 255)
    End Function

    ''' <summary>
    ''' Blue is used unless the background is blue, in which case green is used.
    ''' </summary>
    Public Function GetSerchingColor() As Integer
        GetSerchingColor = RGB(0, 0, 255)
        If GetSerchingColor = CFG.BColor Then GetSerchingColor = RGB(0, 255, 0)
    End Function

    ''' <summary>
    ''' Yellow is used, or, on a yellow background, white minus the background. Each channel is at
    ''' most 255, so the subtraction inverts channel by channel without borrowing, which turns
    ''' yellow into blue. A negative StrmPos returns the background colour itself, so anything drawn
    ''' with it matches the background.
    ''' </summary>
    Public Function GetEditingColor(ByVal StrmPos As Integer) As Integer
        If StrmPos >= 0 Then
            GetEditingColor = RGB(255, 255, 0)
            If GetEditingColor = CFG.BColor Then GetEditingColor = RGB(255, 255, 255) - CFG.BColor
        Else
            GetEditingColor = CFG.BColor
        End If
    End Function

    ''' <summary>
    ''' Green is used, or, on a green background, its inverse magenta. A negative StrmPos yields the
    ''' background colour.
    ''' </summary>
    Public Function GetEnvirColor(ByVal StrmPos As Integer) As Integer
        If StrmPos >= 0 Then
            GetEnvirColor = RGB(0, 255, 0)
            If GetEnvirColor = CFG.BColor Then GetEnvirColor = RGB(255, 255, 255) - CFG.BColor
        Else
            GetEnvirColor = CFG.BColor
        End If
    End Function

    ''' <summary>
    ''' Pen width is Strip times the sum of both zoom factors, rounded into an Integer. Example:
    ''' Strip 2 at zoom 1 gives a width of 4. The four sides are drawn as separate lines joining the
    ''' given corners.
    ''' </summary>
    Public Sub RectangularMark(ByVal Strip As Integer, ByVal Bc As Integer, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)

        Dim W As Integer
        W = 2 * Strip * (ZM.FactX + ZM.FactY) / 2

        DrawLine(X1, Y1, X2, Y1, Drawing2D.DashStyle.Solid, W, Bc)
        DrawLine(X2, Y1, X2, Y2, Drawing2D.DashStyle.Solid, W, Bc)
        DrawLine(X2, Y2, X1, Y2, Drawing2D.DashStyle.Solid, W, Bc)
        DrawLine(X1, Y2, X1, Y1, Drawing2D.DashStyle.Solid, W, Bc)
    End Sub

    ''' <summary>
    ''' Uses the same pen-width rule as RectangularMark and draws an unfilled circle of radius R1
    ''' around (cx, cy).
    ''' </summary>
    Public Sub CircleMark(ByVal Strip As Integer, ByVal Bc As Integer, ByVal cx As Single, ByVal cy As Single, ByVal R1 As Single)
        Dim W As Integer
        W = 2 * Strip * (ZM.FactX + ZM.FactY) / 2
        DrawCircle(cx, cy, R1, Drawing2D.DashStyle.Solid, Bc, False, W)
    End Sub

    ''' <summary>
    ''' Maps the exchanger centre from world to screen coordinates. The circle radius is reduced by
    ''' ExchStrip scaled by the mean zoom factor. The square bounding that inner circle is the box
    ''' that GetStringSize and StringPosition fit the exchanger ID into.
    ''' </summary>
    Public Sub MeasureExchLabel(ByVal ExchPos As Integer, ByRef LeftX As Single, ByRef TopY As Single, ByRef Angle As Single, ByRef FSize As Single)
        Dim cx As Single
        Dim cy As Single
        Dim rr As Single
        Dim r1 As Single
        Dim X1 As Single
        Dim X2 As Single
        Dim Y1 As Single
        Dim Y2 As Single
        Dim FSizeMax As Integer

        cx = (GUI.xCTR(ExchPos) - ZM.X1) * ZM.FactX
        cy = (GUI.yCTR(ExchPos) - ZM.Y1) * ZM.FactY
        rr = GUI.rCirc(ExchPos) * (ZM.FactX + ZM.FactY) / 2
        r1 = rr - (ExchStrip * (ZM.FactX + ZM.FactY) / 2)
        X1 = cx - r1
        Y1 = cy - r1
        X2 = cx + r1
        Y2 = cy + r1
        Dim s1 = BDT.Exch.ID(ExchPos)

        ' The maximum font size is stored as an Integer, so the zoomed size is rounded before the
        ' search starts.
        FSizeMax = DRW.FNode * 3 * ZM.FactX


        FSize = GetStringSize(s1, FSizeMax, Math.Abs(X2 - X1), Math.Abs(Y2 - Y1), Angle)

        StringPosition(s1, FSize, Angle, X1, Y1, X2, Y2, LeftX, TopY)
    End Sub

    ''' <summary>
    ''' Does the same job as MeasureExchLabel for a node, using the frame from NodeFramePosition
    ''' inset by NodeStrip. PrintNodeLabel2 and PrintNodeLabel2V rely on this reading the current
    ''' BDT.Node.ID and GUI frame values.
    ''' </summary>
    Public Sub MeasureNodeLabel(ByVal NodePos As Integer, ByRef LeftX As Single, ByRef TopY As Single, ByRef Angle As Single, ByRef FSize As Single)

        Dim X1 As Single
        Dim X2 As Single
        Dim Y1 As Single
        Dim Y2 As Single
        Dim FSizeMax As Integer

        NodeFramePosition(NodePos, NodeStrip, X1, Y1, X2, Y2)

        Dim s1 = BDT.Node.ID(NodePos)

        FSizeMax = DRW.FNode * 3 * ZM.FactX


        FSize = GetStringSize(s1, FSizeMax, Math.Abs(X2 - X1), Math.Abs(Y2 - Y1), Angle)

        StringPosition(s1, FSize, Angle, X1, Y1, X2, Y2, LeftX, TopY)
    End Sub

    ''' <summary>
    ''' Draws text in the form's font at FSize, using a colour given as an OLE/RGB integer. G_MenuH
    ''' is added to TopY in both branches, so callers pass coordinates that exclude the menu height.
    ''' </summary>
    Public Sub PrintLabel(ByVal strText As String, ByRef LeftX As Single, ByRef TopY As Single, ByRef Angle As Single, ByVal FSize As Single, ByVal Color As Integer)

        Dim sS1 As String
        Dim strThisFont As Font
        Dim v_RGB As Color
        Dim pPen As Pen
        Dim pBrush As SolidBrush
        Dim fmt As StringFormat
        Dim sizetext As SizeF
        Dim pos As New PointF

        fmt = New StringFormat

        sS1 = frmGUI.Font.Name
        strThisFont = New Font(frmGUI.Font.Name, FSize)

        v_RGB = System.Drawing.ColorTranslator.FromOle(Color)
        pPen = New Pen(v_RGB, 1)
        pBrush = New SolidBrush(v_RGB)

        '=========================================================================
        If Angle <> 0.0# Then
            Dim bRotate As Boolean = True
            sizetext = gr.MeasureString(strText, strThisFont)
            pos = New PointF()
            ' After a 270-degree rotation, a drawing point (px, py) lands on the screen at (py,
            ' -px). So this X puts the end of the string at screen y = TopY + G_MenuH + width and
            ' its left edge at LeftX. That matches the swapped width and height used by
            ' StringPosition.
            gr.RotateTransform(270.0F)
            'adjust text so it always lines up with 0, 0
            pos.X = -(TopY + G_MenuH + sizetext.Width)
            pos.Y = LeftX

            gr.DrawString(strText, strThisFont, pBrush, pos, fmt)
            ' ResetTransform sets gr back to identity, so any transform gr had before the call is
            ' also cleared.
            gr.ResetTransform()
        Else
            gr.DrawString(strText, strThisFont, pBrush, LeftX, TopY + G_MenuH, fmt)
        End If


        strThisFont.Dispose()
        pPen.Dispose()
        pBrush.Dispose()
        fmt.Dispose()

    End Sub

    ''' <summary>
    ''' Returns the largest font size, stepping down by 1 from FSizeMax, at which the text fits the
    ''' box either horizontally or rotated. Rotated means the text width is checked against the box
    ''' height and the text height against the box width. Angle is set to 90 only when the rotated
    ''' fit is found first. A tie at the same size keeps horizontal text. If nothing fits even at
    ''' size 1, the result is 1 with Angle 0.
    ''' </summary>
    Public Function GetStringSize(ByVal strText As String, ByVal FSizeMax As Single, ByVal sngWidth As Single, ByVal sngHeight As Single, Optional ByRef Angle As Single = 0) As Single
        Dim F As frmGUI
        Dim strThisFont As Font
        Dim sngFSize As Single
        Dim sngFSize1 As Single
        Dim sngFSizeH As Single
        Dim sngFSizeV As Single
        Dim TextWidth As Single
        Dim TextHeight As Single
        Dim i As Single
        Dim sngmaxFsize As Single
        Dim j As Integer
        Dim sizetext As SizeF

        ' A non-positive maximum falls back to 12. A fractional maximum such as 7.5 steps through
        ' 6.5, 5.5 and so on, ending at 1.5.
        If FSizeMax <= 0 Then FSizeMax = 12

        Angle = 0

        'default value
        sngFSize = 1.0#
        F = frmGUI

        j = -1
        sngFSizeH = 0.0#
        sngFSizeV = 0.0#

        sngmaxFsize = FSizeMax

        For i = sngmaxFsize To 1 Step -1

            strThisFont = New Font(F.Font.Name, i)

            sizetext = gr.MeasureString(strText, strThisFont)

            ' The Font constructor without a unit uses points, so this equals i.
            sngFSize1 = strThisFont.SizeInPoints
            TextWidth = sizetext.Width
            TextHeight = sizetext.Height

            j += 1

            ' At the maximum size, a horizontal fit returns at once with Angle 0.
            If j = 0 Then
                If TextWidth <= sngWidth Then
                    If TextHeight <= sngHeight Then
                        sngFSize = sngFSize1
                        strThisFont.Dispose()
                        Exit For
                    End If
                End If
            End If

            If sngFSizeH < 1 Then
                If TextWidth <= sngWidth Then
                    If TextHeight <= sngHeight Then sngFSizeH = sngFSize1
                End If
            End If

            If sngFSizeV < 1 Then
                If TextWidth <= sngHeight Then
                    If TextHeight <= sngWidth Then sngFSizeV = sngFSize1
                End If
            End If


            ' The loop leaves on the first size at which either orientation fits, so the result is
            ' the largest fitting size. Example: a 40 x 100 box with text measuring 60 x 15 fails
            ' horizontally (60 > 40) but fits rotated (60 <= 100, 15 <= 40), so Angle becomes 90.
            If sngFSizeH > 0 And sngFSizeV > 0 Then
                If sngFSizeH >= sngFSizeV Then
                    sngFSize = sngFSizeH
                Else
                    Angle = 90.0#
                    sngFSize = sngFSizeV
                End If
                strThisFont.Dispose()
                Exit For
            ElseIf sngFSizeH > 0 Then
                sngFSize = sngFSizeH
                strThisFont.Dispose()
                Exit For
            ElseIf sngFSizeV > 0 Then
                Angle = 90.0#
                sngFSize = sngFSizeV
                strThisFont.Dispose()
                Exit For
            Else
                strThisFont.Dispose()
            End If
        Next i


        F = Nothing
        GetStringSize = sngFSize
    End Function

    ''' <summary>
    ''' Returns the top-left point that centres the measured text in the rectangle. For rotated text
    ''' the width and height are swapped, matching how PrintLabel places vertical text. Example: box
    ''' 0..100 x 0..40 and text 60 x 15 at angle 0 give LeftX 20 and TopY 12.5.
    ''' </summary>
    Public Sub StringPosition(ByVal strText As String, ByVal FSize As Single, ByVal Angle As Single, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single, _
                            ByRef LeftX As Single, ByRef TopY As Single)
        Dim strThisFont As Font
        Dim sizetext As SizeF
        Dim TW As Single
        Dim THO As Single
        Dim cx As Single
        Dim cy As Single

        Dim sS1 As String

        sS1 = frmGUI.Font.Name
        strThisFont = New Font(sS1, FSize)

        'Position
        sizetext = gr.MeasureString(strText, strThisFont)

        TW = sizetext.Width
        THO = sizetext.Height

        cx = (X1 + X2) / 2
        cy = (Y1 + Y2) / 2
        If Angle = 0.0# Then
            LeftX = cx - (TW / 2)
            TopY = cy - (THO / 2)
        Else
            LeftX = cx - (THO / 2)
            TopY = cy - (TW / 2)
        End If

        strThisFont.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a circle just outside the exchanger, enlarged by Strip world units. It uses the error
    ''' marking colour when blnGError is set and the search colour otherwise.
    ''' </summary>
    Public Sub MarkExch(ByVal ExchPos As Integer, Optional ByVal blnGError As Boolean = True)
        'draws a mark around block
        Dim cx As Single
        Dim cy As Single
        Dim RR As Single
        Dim Strip As Integer
        Dim Bc As Integer
        ' Strip is half of NodeStrip stored as an Integer. If that is under 2 screen units at the
        ' current zoom, it is replaced by 2 / FactX, again rounded to an Integer.
        Strip = 0.5 * NodeStrip
        If Strip * ZM.FactX < 2 Then Strip = 2 / ZM.FactX

        cx = (GUI.xCTR(ExchPos) - ZM.X1) * ZM.FactX
        cy = (GUI.yCTR(ExchPos) - ZM.Y1) * ZM.FactY
        RR = ((GUI.rCirc(ExchPos) + Strip) * (ZM.FactX + ZM.FactY)) / 2

        If blnGError = True Then
            Bc = GetMarkingColor()
        Else
            Bc = GetSerchingColor()
        End If

        CircleMark(Strip, Bc, cx, cy, RR)
    End Sub

    Public Sub MarkNode(ByVal NodePos As Integer, Optional ByVal blnGError As Boolean = True)
        Dim Strip As Integer
        Dim Bc As Integer
        Dim X1 As Single
        Dim X2 As Single
        Dim Y1 As Single
        Dim Y2 As Single
        Strip = 0.5 * NodeStrip
        If Strip * ZM.FactX < 2 Then Strip = 2 / ZM.FactX

        ' The node frame is requested with the negative strip -Strip - 1, and the resulting
        ' rectangle is widened by one unit on the right and bottom before drawing.
        NodeFramePosition(NodePos, -Strip - 1, X1, Y1, X2, Y2)
        If blnGError = True Then
            Bc = GetMarkingColor()
        Else
            Bc = GetSerchingColor()
        End If
        RectangularMark(Strip, Bc, X1, Y1, X2 + 1, Y2 + 1)
    End Sub

    Public Sub MarkStrm(ByVal StrmPos As Integer, Optional ByVal blnGError As Boolean = True)
        'draws a mark around block
        Dim Strip As Integer
        Dim Bc As Integer
        Dim X1 As Single
        Dim Y1 As Single
        Dim X2 As Single
        Dim Y2 As Single
        Strip = 0.5 * NodeStrip
        If Strip * ZM.FactX < 2 Then Strip = 2 / ZM.FactX

        ' The stream frame uses -Strip - 2, and the drawn rectangle adds 2 units on the left and
        ' top and 3 units on the right and bottom.
        StrmFramePosition(StrmPos, -Strip - 2, X1, Y1, X2, Y2)

        If blnGError = True Then
            Bc = GetMarkingColor()
        Else
            Bc = GetSerchingColor()
        End If
        RectangularMark(Strip, Bc, X1 - 2, Y1 - 2, X2 + 3, Y2 + 3)
    End Sub

    ''' <summary>
    ''' Returns the direction of the vector from (X1, Y1) to (X2, Y2) in radians within [0, 2*Pi).
    ''' Atan covers only -Pi/2..Pi/2, so Pi is added for a negative dx and 2*Pi for a negative angle
    ''' with a positive dx. Example: (0,0) to (-1,-1) gives Pi/4 + Pi = 5*Pi/4. A vertical vector
    ''' gives Pi/2 when Y2 &gt; Y1; otherwise, including the zero vector, it gives 3*Pi/2.
    ''' </summary>
    Public Function UhelVektoru(ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Double
        If (X2 - X1) <> 0 Then
            UhelVektoru = System.Math.Atan((Y2 - Y1) / (X2 - X1))
            If (X2 - X1) < 0 Then
                UhelVektoru = UhelVektoru + Pi
            ElseIf UhelVektoru < 0 Then
                UhelVektoru = UhelVektoru + 2 * Pi
            End If
        ElseIf Y2 > Y1 Then
            UhelVektoru = Pi / 2
        Else
            UhelVektoru = 3 * Pi / 2
        End If
    End Function

    ''' <summary>
    ''' Reads the newest and oldest timestamps from the open history database into LastDate and
    ''' InitDate. On every failure path it beeps, returns False and leaves both dates as Nothing.
    ''' </summary>
    Public Function IsTItervalDefined(ByRef InitDate As Date, ByRef LastDate As Date) As Boolean

        'Returns first value of the interval
        'and last one
        Dim i As Integer
        Dim BegDate As Date
        Dim EndDate As Date


        InitDate = Nothing
        LastDate = Nothing

        If Not IsHistOpen() Then
            ErrBeep()
            Return False
        End If

        HDB.Sql = GetHistHighestDateSQL()
        ' A positive i after GetHistSnap is taken as a found row. Otherwise the function fails.
        HDB.Dst = GetHistSnap(HDB.Sql, i)

        If i > 0 Then
            'find lastdate
            EndDate = GetLatestEndDtm(0, Nothing)
            BegDate = GetBegDtm(EndDate)
            With HDB.Dst.Tables(0).Rows(0)
                If IsDBNull(.Item(0)) Then
                Else
                    ' The date and time are rebuilt separately and only hours and minutes are
                    ' added back, so seconds are dropped.
                    EndDate = DateValue(.Item(0).ToString)
                    Dim tEE As Date = TimeValue(.Item(0).ToString)
                    EndDate = EndDate.AddHours(tEE.Hour).AddMinutes(tEE.Minute)

                    'find initdate
                    HDB.Sql = GetHistLowestDateSQL()
                    HDB.Dst = GetHistSnap(HDB.Sql, i)
                    If i > 0 Then
                        With HDB.Dst.Tables(0).Rows(0)
                            If IsDBNull(.Item(0)) Then
                            Else
                                BegDate = DateValue(.Item(0).ToString)
                                Dim tBB As Date = TimeValue(.Item(0).ToString)
                                BegDate = BegDate.AddHours(tBB.Hour).AddMinutes(tBB.Minute)
                            End If
                        End With
                    Else
                        ErrBeep()
                        Return False
                    End If
                End If
            End With
        Else
            ErrBeep()
            Return False
        End If

        LastDate = EndDate
        ' InitDate is cut back to midnight of its day, while LastDate keeps its hour and minute.
        InitDate = DateSerial(BegDate.Year, BegDate.Month, BegDate.Day)

        Return True

    End Function

    ''' <summary>
    ''' Fits a picture of PicWPX x PicHPX into the target box while keeping its aspect ratio. The
    ''' result is stored as the image rectangle GUI.X1I..X2I, GUI.Y1I..Y2I. Non-positive targets
    ''' default to 800 x 600.
    ''' </summary>
    Public Sub CalcImageSize(ByVal PicWPX As Integer, ByVal PicHPX As Integer, ByVal intWidth As Integer, ByVal intHeight As Integer)

        If intWidth <= 0 Then intWidth = 800
        If intHeight <= 0 Then intHeight = 600

        ' When the picture is relatively taller than the box, the height is kept and the width is
        ' scaled. Otherwise the width is kept. Example: a 1000 x 500 picture in 800 x 600 gives
        ' 0.5 < 0.75, so the height becomes 800 * 0.5 = 400.
        If PicHPX / PicWPX > intHeight / intWidth Then
            intHeight = intHeight
            intWidth = intHeight * (PicWPX / PicHPX)
        Else
            intHeight = intWidth * (PicHPX / PicWPX)
            intWidth = intWidth
        End If

        GUI.Y2I = GUI.Y1I + intHeight
        GUI.X2I = GUI.X1I + intWidth

    End Sub

    ''' <summary>
    ''' Builds a table for a node with two columns: label and value. Row 0 holds the node ID and a
    ''' title chosen by the type code in RecInfoAll(0). Up to six further rows follow. Any early
    ''' exit leaves a 1 x 1 table holding an empty string, which callers can test as "no info".
    ''' </summary>
    Public Sub FillNodeInfo(ByVal NodePos As Integer, ByRef NodeInfo(,) As String, Optional ByVal LookForInfo As Boolean = True)
        Dim i As Integer
        Dim RecDesc(-1) As String
        Dim RecInfoAll(14) As String

        'Default values
        ReDim NodeInfo(0, 0)
        NodeInfo(0, 0) = ""

        If Not ZM.StrmValues Then Exit Sub
        If Not (BDT.Solved) Then Exit Sub
        If NodePos < 1 Then Exit Sub
        If Not LookForInfo Then Exit Sub

        If BDT.BalTime2 = "" Then Exit Sub

        ReDim NodeInfo(6, 1)

        ' LoadNodeInfo fills the 15 RecInfoAll slots. Slot 0 is the type code, and slots 1..14 are
        ' values whose captions come from RecDesc at the same index.
        LoadNodeInfo(BDT.BalTime2, NodePos, RecInfoAll, LookForInfo)
        If (RecInfoAll(0) & "") = "" Then Exit Sub

        NodeInfo(0, 0) = BDT.Node.ID(NodePos)
        ' Each handled type code (0 to 3) sets the title and the captions for slots 1..14. A slot
        ' with an empty caption is never shown, even if it has a value.
        Select Case (CInt(Val(RecInfoAll(0))))
            Case 0
                NodeInfo(0, 1) = Msg(2183, -1)
                ReDim RecDesc(14)
                RecDesc(0) = ""
                RecDesc(1) = Msg(2177, -1)
                RecDesc(2) = Msg(2178, -1)
                RecDesc(3) = ""
                RecDesc(4) = ""
                RecDesc(5) = ""
                RecDesc(6) = ""
                RecDesc(7) = ""
                RecDesc(8) = ""
                RecDesc(9) = ""
                RecDesc(10) = Msg(2175, -1)
                RecDesc(11) = Msg(2180, -1)
                RecDesc(12) = Msg(2181, -1)
                RecDesc(13) = ""
                RecDesc(14) = ""
            Case 1
                NodeInfo(0, 1) = Msg(2184, -1)
                ReDim RecDesc(14)
                RecDesc(0) = ""
                RecDesc(1) = Msg(2170, -1)
                RecDesc(2) = Msg(2171, -1)
                RecDesc(3) = Msg(2172, -1)
                RecDesc(4) = Msg(2173, -1)
                RecDesc(5) = Msg(2174, -1)
                RecDesc(6) = ""
                RecDesc(7) = ""
                RecDesc(8) = ""
                RecDesc(9) = ""
                RecDesc(10) = Msg(2175, -1)
                RecDesc(11) = Msg(2176, -1)
                RecDesc(12) = ""
                RecDesc(13) = ""
                RecDesc(14) = ""
            Case 2
                NodeInfo(0, 1) = Msg(2185, -1)
                ReDim RecDesc(14)
                RecDesc(0) = ""
                RecDesc(1) = Msg(2182, -1)
                RecDesc(2) = ""
                RecDesc(3) = ""
                RecDesc(4) = ""
                RecDesc(5) = ""
                RecDesc(6) = ""
                RecDesc(7) = ""
                RecDesc(8) = ""
                RecDesc(9) = ""
                RecDesc(10) = Msg(2175, -1)
                RecDesc(11) = ""
                RecDesc(12) = ""
                RecDesc(13) = ""
                RecDesc(14) = ""
            Case 3
                NodeInfo(0, 1) = Msg(2186, -1)
                ReDim RecDesc(14)
                RecDesc(0) = ""
                RecDesc(1) = Msg(2177, -1)
                RecDesc(2) = Msg(2178, -1)
                RecDesc(3) = ""
                RecDesc(4) = ""
                RecDesc(5) = ""
                RecDesc(6) = ""
                RecDesc(7) = ""
                RecDesc(8) = ""
                RecDesc(9) = ""
                RecDesc(10) = Msg(2175, -1)
                RecDesc(11) = Msg(2187, -1)
                RecDesc(12) = Msg(2188, -1)
                RecDesc(13) = ""
                RecDesc(14) = ""
        End Select
        '*
        '* Completed with information about strm
        '* Up to 6 rows
        '*
        Dim b = 0
        ' Rows are added in slot order for entries that have both a value and a non-blank caption,
        ' stopping at six. Example: type 2 with values in slots 1, 10 and 11 yields two rows,
        ' because slot 11 has no caption for type 2.
        For i = 1 To UBound(RecInfoAll)
            If (RecInfoAll(i) IsNot Nothing) AndAlso (RecInfoAll(i) <> "") Then
                If (RecDesc(i) & "").Trim <> "" Then
                    b += 1
                    NodeInfo(b, 0) = RecDesc(i)
                    NodeInfo(b, 1) = RecInfoAll(i)
                    If b = 6 Then Exit For
                End If
            End If
        Next i
        ' The table is trimmed to b + 1 rows. With no rows, the title cell is blanked so the table
        ' reads as empty.
        RedimPreserveStr2(NodeInfo, b, UBound(NodeInfo, 2))
        If b = 0 Then NodeInfo(0, 0) = ""

    End Sub

    Public Sub PrintNodeLabel(ByVal NodePos As Integer, ByVal FColor As Integer)
        Dim Angle As Single
        Dim FSize As Single
        Dim LeftX As Single
        Dim TopY As Single
        Call MeasureNodeLabel(NodePos, LeftX, TopY, Angle, FSize)
        Call PrintLabel(BDT.Node.ID(NodePos), LeftX, TopY, Angle, FSize, FColor)
    End Sub

    ''' <summary>
    ''' Draws NodeInfo as a two-column table inside the node frame. The first column takes RateX of
    ''' the width, and every row has the same height. Every value in BDT.Node.ID, NodeStrip and
    ''' GUI.X1N..Y2N that this routine changes is restored at PEH, which runs after normal
    ''' completion and, through On Error, after any error.
    ''' </summary>
    Public Sub PrintNodeLabel2(ByVal NodePos As Integer, ByVal FColor As Integer, ByRef NodeInfo(,) As String, ByVal RateX As Single)
        On Error GoTo PEH
        Dim i As Integer, j As Integer
        Dim s0 As String
        Dim Strip0 As Integer
        Dim LeftX As Single, TopY As Single, Angle As Single, FSize As Single

        Dim X1 As Integer
        Dim X2 As Integer
        Dim Y1 As Integer
        Dim Y2 As Integer

        s0 = BDT.Node.ID(NodePos)
        Strip0 = NodeStrip

        X1 = GUI.X1N(NodePos)
        X2 = GUI.X2N(NodePos)
        Y1 = GUI.Y1N(NodePos)
        Y2 = GUI.Y2N(NodePos)

        Dim InfoH = 1 + UBound(NodeInfo, 1)
        '1st column width
        Dim NodeW As Single = (GUI.X2N(NodePos) - GUI.X1N(NodePos)) * (RateX)

        'Row height
        Dim NodeH1 As Single = ((GUI.Y2N(NodePos) - GUI.Y1N(NodePos)) / (InfoH))

        ' The frame is shrunk to one first-column cell so that MeasureNodeLabel fits each string
        ' into a cell-sized box. Cells from both columns are measured in this first-column-width
        ' box.
        GUI.X2N(NodePos) = GUI.X1N(NodePos) + NodeW
        GUI.Y2N(NodePos) = GUI.Y1N(NodePos) + NodeH1

        'Measure of name of the node
        Dim TestAngle = 0.0#
        ' With NodeStrip at 0, cells are measured without the usual inset.
        NodeStrip = 0
        Dim OldFSize = -1.0#

        For i = 0 To InfoH - 1
            For j = 0 To UBound(NodeInfo, 2)
                BDT.Node.ID(NodePos) = NodeInfo(i, j)
                MeasureNodeLabel(NodePos, LeftX, TopY, Angle, FSize)

                ' The smallest font over all cells, with the angle it came with, is used for every
                ' cell so the table has one text size.
                If OldFSize < 0 Then
                    OldFSize = FSize
                    TestAngle = Angle
                ElseIf OldFSize > FSize Then
                    OldFSize = FSize
                    TestAngle = Angle
                End If
            Next j
        Next i

        'Uniform zoom for all strings
        FSize = OldFSize
        Angle = TestAngle

        'Position of marker frame
        GUI.X1N(NodePos) = X1
        GUI.X2N(NodePos) = X1 + NodeW
        Dim xx1 As Single, yy1 As Single
        Dim xx2 As Single, yy2 As Single
        NodeFramePosition(NodePos, 0, xx1, yy1, xx2, yy2)

        Dim xx1old = xx1
        Dim yy1old = yy1
        Dim Wo = xx2 - xx1
        Dim Ho = yy2 - yy1

        Dim rx1 As Single = 0, ry1 As Single = 0
        ' WholeInfoOnForm is given the first cell's frame. How far its top-left corner moves
        ' becomes the shift dX, dY applied to every cell.
        WholeInfoOnForm(Wo, Ho, xx1, yy1, rx1, ry1)

        'moving about initial position
        Dim dX = xx1 - xx1old
        Dim dY = yy1 - yy1old

        For j = 0 To InfoH - 1
            BDT.Node.ID(NodePos) = NodeInfo(j, 0)
            ' Row j spans Y1 + j*NodeH1 to Y1 + (j+1)*NodeH1. Example: a 60-high frame with 3 rows
            ' gives rows at 0-20, 20-40 and 40-60 below Y1.
            GUI.Y1N(NodePos) = Y1 + (j + 0) * NodeH1
            GUI.Y2N(NodePos) = Y1 + (j + 1) * NodeH1
            NodeFramePosition(NodePos, 0, xx1, yy1, xx2, yy2)
            xx1 = xx1 + dX
            xx2 = xx2 + dX
            yy1 = yy1 + dY
            yy2 = yy2 + dY


            StringPosition(BDT.Node.ID(NodePos), FSize, Angle, xx1, yy1, xx2, yy2, LeftX, TopY)
            ' StringPosition centres the text vertically, but the horizontal position is
            ' overridden so the text is left-aligned at the original node strip.
            LeftX = xx1 + Strip0

            PrintLabel(BDT.Node.ID(NodePos), LeftX, TopY, Angle, FSize, FColor)
        Next j

        ' The second column spans from the end of the first column to the original right edge.
        GUI.X1N(NodePos) = X1 + NodeW
        GUI.X2N(NodePos) = X2

        For j = 0 To InfoH - 1
            BDT.Node.ID(NodePos) = NodeInfo(j, 1)
            GUI.Y1N(NodePos) = Y1 + (j + 0) * NodeH1
            GUI.Y2N(NodePos) = Y1 + (j + 1) * NodeH1
            NodeFramePosition(NodePos, 0, xx1, yy1, xx2, yy2)
            xx1 = xx1 + dX
            xx2 = xx2 + dX
            yy1 = yy1 + dY
            yy2 = yy2 + dY

            StringPosition(BDT.Node.ID(NodePos), FSize, Angle, xx1, yy1, xx2, yy2, LeftX, TopY)
            LeftX = xx1 + Strip0

            PrintLabel(BDT.Node.ID(NodePos), LeftX, TopY, Angle, FSize, FColor)
        Next j

        frmGUI.GUIRefresh(frmGUI)
PEH:
        BDT.Node.ID(NodePos) = s0
        NodeStrip = Strip0
        GUI.X1N(NodePos) = X1
        GUI.X2N(NodePos) = X2
        GUI.Y1N(NodePos) = Y1
        GUI.Y2N(NodePos) = Y2

    End Sub

    ''' <summary>
    ''' Draws the label/value pairs of NodeInfoH as a single full-width column of two rows per pair:
    ''' the label indented and followed by a colon, then the value indented further. Example: 3
    ''' pairs give 6 rows. Shared node values are saved first and restored at PEH on both normal and
    ''' error exit.
    ''' </summary>
    Public Sub PrintNodeLabel2V(ByVal NodePos As Integer, ByVal FColor As Integer, ByRef NodeInfoH(,) As String)
        On Error GoTo PEH
        Dim i As Integer, j As Integer, ii As Integer

        'Saving original values
        Dim s0 As String = BDT.Node.ID(NodePos)
        Dim Strip0 = NodeStrip
        Dim x10 = GUI.X1N(NodePos)
        Dim x20 = GUI.X2N(NodePos)
        Dim y10 = GUI.Y1N(NodePos)
        Dim y20 = GUI.Y2N(NodePos)

        Dim RateX As Single = 1.0F

        'List of entries
        Dim jv = UBound(NodeInfoH, 1)
        ' The upper bounds jv*2+1 and 0 create 2*(jv+1) rows and one column.
        Dim NodeInfoV = New String(jv * 2 + 1, 0) {}
        For i = 0 To jv
            ii = i * 2
            NodeInfoV(ii, 0) = "  " & NodeInfoH(i, 0) & ":"
        Next i
        For i = 0 To jv
            ii = i * 2 + 1
            NodeInfoV(ii, 0) = "      " & NodeInfoH(i, 1)
        Next i

        Dim X As Single, Y As Single, X2 As Single, Y2 As Single
        Dim LeftX As Single, TopY As Single, Angle As Single, FSize As Single
        ' The full node frame is taken before it is shrunk, and it is what WholeInfoOnForm later
        ' adjusts to give the shift for every row.
        NodeFramePosition(NodePos, 0, X, Y, X2, Y2)

        Dim InfoV = 1 + UBound(NodeInfoV, 1)
        '1st column width
        Dim NodeW As Single = (GUI.X2N(NodePos) - GUI.X1N(NodePos)) * (RateX)

        'Row height
        Dim NodeH As Single = ((GUI.Y2N(NodePos) - GUI.Y1N(NodePos)) / (InfoV))

        GUI.X2N(NodePos) = GUI.X1N(NodePos) + NodeW
        GUI.Y2N(NodePos) = GUI.Y1N(NodePos) + NodeH

        'Measure of name of the node
        Dim TestAngle As Single = 0
        NodeStrip = 0
        Dim OldFSize As Single = -1
        ' Each row is measured in a one-row-high, full-width frame, and the smallest resulting
        ' font and its angle are kept for all rows.
        For i = 0 To InfoV - 1
            j = 0
            BDT.Node.ID(NodePos) = NodeInfoV(i, j)
            MeasureNodeLabel(NodePos, LeftX, TopY, Angle, FSize)
            If OldFSize < 0 Then
                OldFSize = FSize
                TestAngle = Angle
            ElseIf OldFSize > FSize Then
                OldFSize = FSize
                TestAngle = Angle
            End If
        Next i

        'Uniform zoom for all strings
        FSize = OldFSize
        Angle = TestAngle

        'Position of marker frame
        GUI.X1N(NodePos) = x10
        GUI.X2N(NodePos) = x10 + NodeW

        Dim px1 As Single = X
        Dim py1 As Single = Y
        WholeInfoOnForm(X2 - X, Y2 - Y, X, Y, X2, Y2)


        'moving about initial position
        Dim dX = X - px1
        Dim dY = Y - py1

        For i = 0 To InfoV - 1
            j = 0
            BDT.Node.ID(NodePos) = NodeInfoV(i, j)
            ' Row i is placed from the saved top y10 in steps of NodeH. It is then shifted by dX,
            ' dY and drawn left-aligned at the original strip.
            GUI.Y1N(NodePos) = y10 + (i + 0) * NodeH
            GUI.Y2N(NodePos) = y10 + (i + 1) * NodeH
            NodeFramePosition(NodePos, 0, X, Y, X2, Y2)
            X = X + dX
            X2 = X2 + dX
            Y = Y + dY
            Y2 = Y2 + dY


            StringPosition(BDT.Node.ID(NodePos), FSize, Angle, X, Y, X2, Y2, LeftX, TopY)
            LeftX = X + Strip0

            PrintLabel(BDT.Node.ID(NodePos), LeftX, TopY, Angle, FSize, FColor)
        Next i
PEH:
        BDT.Node.ID(NodePos) = s0
        NodeStrip = Strip0
        GUI.X1N(NodePos) = x10
        GUI.X2N(NodePos) = x20
        GUI.Y1N(NodePos) = y10
        GUI.Y2N(NodePos) = y20

    End Sub


End Module
End Namespace
