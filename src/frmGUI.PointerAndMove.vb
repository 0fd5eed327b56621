' Scrolls the schema so a node, stream or exchanger comes into view, re-checks a selected item's
' parameters, picks the cursor from the item under the pointer, and draws the outline shapes while
' a description, exchanger or node is moved or resized. WorkMode.wMode selects the item kind (2
' node, 3 stream, 4 exchanger, 5 description) and WorkMode.OMode the operation; the move routines
' accept 701 for moving and, for exchangers and nodes, 800 for resizing. A node drag runs
' NodeMoveBeg, then NodeMove on each pointer step, then NodeMoveEnd: the first sets MouseBeg,
' MouseNow and MouseOld to the press point and sizes TempSFrac, the second fills TempSFrac and SF
' for the incident streams and draws outlines, and the last passes each affected entry to
' TakeSFrac and shrinks TempSFrac. ZM.X1/ZM.Y1 act as the scroll origin in drawing units and
' ZM.FactX/ZM.FactY convert between drawing units and pixels.
Option Strict Off
Option Explicit On

Namespace Torlafen.Net
Partial Public Class frmGUI
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scrolls only along an axis where the item's reference point lies outside the visible span,
    ''' and then puts that point at the middle of the span. For example, with PixX 800 and ItX 1000,
    ''' ZM.X1 grows by 600 and the item ends up 400 units in. A point already inside [0, PixX]
    ''' leaves that axis unchanged, even if the rest of the item is cut off.
    ''' </summary>
    Public Sub MarkItem(ByVal strVarTP As String, ByVal ItemPos As Integer)

        Dim PixX, PixY As Double
        Dim ItX, ItY As Single
        Dim ItPos As Integer
        Dim DontScrollSaved As Boolean

        ' Visible width and height in drawing units, found by dividing the pixel size by the zoom
        ' factor.
        PixX = GetPixelsX() / ZM.FactX
        PixY = GetPixelsY() / ZM.FactY
        Select Case strVarTP
            Case "N" : ItX = GUI.X1N(ItemPos) - ZM.X1 : ItY = GUI.Y1N(ItemPos) - ZM.Y1
            ' StrmFramePosition yields the stream's frame position in pixels, so it is divided
            ' back to drawing units to match the node and exchanger cases.
            Case "S" : StrmFramePosition(ItemPos, 0, ItX, ItY, 0, 0)
                ItX = ItX / ZM.FactX : ItY = ItY / ZM.FactY
            Case "E" : ItX = GUI.xCTR(ItemPos) - ZM.X1 : ItY = GUI.yCTR(ItemPos) - ZM.Y1
        End Select
        If ItX < 0 Then
            ZM.X1 = ZM.X1 + ItX - PixX / 2
            If ZM.X1 < hsbGui.Minimum Then ZM.X1 = hsbGui.Minimum
        ElseIf ItX > PixX Then
            ZM.X1 = ZM.X1 + ItX - PixX / 2
            If ZM.X1 > hsbGui.Maximum Then ZM.X1 = hsbGui.Maximum
        End If
        If ItY < 0 Then
            ZM.Y1 = ZM.Y1 + ItY - PixY / 2
            If ZM.Y1 < vsbGui.Minimum Then ZM.Y1 = vsbGui.Minimum
        ElseIf ItY > PixY Then
            ZM.Y1 = ZM.Y1 + ItY - PixY / 2
            If ZM.Y1 > vsbGui.Maximum Then ZM.Y1 = vsbGui.Maximum
        End If
        ' The flag is saved and restored rather than cleared, so a value of True set by a caller
        ' survives this call.
        DontScrollSaved = L_DontScroll
        L_DontScroll = True
        ' The Single origin is rounded into an Integer and clamped again, because an axis that was
        ' not scrolled may still hold a value outside the scroll bar range.
        ItPos = ZM.X1 : If ItPos > hsbGui.Maximum Then ItPos = hsbGui.Maximum
        If ItPos < hsbGui.Minimum Then ItPos = hsbGui.Minimum
        hsbGui.Value = ItPos
        ItPos = ZM.Y1 : If ItPos > vsbGui.Maximum Then ItPos = vsbGui.Maximum
        If ItPos < vsbGui.Minimum Then ItPos = vsbGui.Minimum
        vsbGui.Value = ItPos
        ' The Tag keeps the new position as text alongside the Value.
        hsbGui.Tag = Trim(hsbGui.Value.ToString)
        vsbGui.Tag = Trim(vsbGui.Value.ToString)
        L_DontScroll = DontScrollSaved
        ' The schema is redrawn at the new origin before the item is marked, so the mark is drawn
        ' over the fresh picture.
        DrawSchema(False)
        Select Case strVarTP
            Case "N" : MarkNode(ItemPos, False)
            Case "S" : MarkStrm(ItemPos, False)
            Case "E" : MarkExch(ItemPos, False)
        End Select

    End Sub

    ''' <summary>
    ''' The ItemPos argument is ignored and recomputed from SEL.SelID. The item is redrawn only when
    ''' its parameter check passes. SEL.SelID is then reread from the ID array at that index, so it
    ''' follows whatever ID the entry holds after the check.
    ''' </summary>
    Public Sub ItemParams(ByVal strVarTP As String, ByVal ItemPos As Integer)

        Select Case strVarTP
            Case "N" : ItemPos = GetVectorIdx(1, SEL.SelID, BDT.Node.ID)
                If IsNodeParOK(SEL.SelID, ItemPos, WorkMode.wMode) Then DrawNode(ItemPos, DRW.FNode, True, False)
                SEL.SelID = BDT.Node.ID(ItemPos)
            Case "S" : ItemPos = GetVectorIdx(1, SEL.SelID, BDT.Strm.ID)
                If IsStrmParOK(SEL.SelID, BDT.Strm.Tp(ItemPos), Str(CSng(BDT.Strm.InV(ItemPos))), ItemPos, WorkMode.wMode, BDT.Strm.MErr(ItemPos)) Then DrawStrmLabel(ItemPos)
                SEL.SelID = BDT.Strm.ID(ItemPos)
            Case "E" : ItemPos = GetVectorIdx(1, SEL.SelID, BDT.Exch.ID)
                If IsExchParOK(SEL.SelID, ItemPos, WorkMode.wMode) Then DrawExch(ItemPos, DRW.FNode, 0)
                SEL.SelID = BDT.Exch.ID(ItemPos)
        End Select

    End Sub

    ''' <summary>
    ''' wMode 0 restores the default cursor, and 2 to 5 hand off to the routine for that item kind.
    ''' Any other mode leaves the cursor as it is.
    ''' </summary>
    Public Sub SetMousePointer(ByVal X As Single, ByVal Y As Single)

        If WorkMode.wMode = 0 Then
            CursorDefault2Current()
        Else
            Select Case WorkMode.wMode
                Case 2 : Call PointerNode(X, Y)
                Case 3 : Call PointerStrm(X, Y)
                Case 4 : Call PointerExch(X, Y)
                Case 5 : Call PointerDesc(X, Y)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Each Pointer routine re-checks wMode itself, so it does nothing when called directly in the
    ''' wrong mode. Here OMode 100 shows the cross whether or not a description is under the
    ''' pointer.
    ''' </summary>
    Public Sub PointerDesc(ByVal X As Single, ByVal Y As Single)

        Dim DescHit As Boolean
        Dim DescPos As Integer

        If Not WorkMode.wMode = 5 Then Exit Sub
        DescHit = IsDescHit(X, Y, DescPos)
        If DescHit Then
            Select Case WorkMode.OMode
                Case 100 : CursorCross2Current()
                Case 700 : CursorSizeAll2Current()
                Case 1000 : CursorArrow2Current()
                Case 1100 : CursorHelp2Current()
            End Select
        Else
            Select Case WorkMode.OMode
                Case 100 : CursorCross2Current()
                Case Else : CursorDefault2Current()
            End Select
        End If

    End Sub

    Public Sub PointerExch(ByVal X As Single, ByVal Y As Single)

        Dim ExchHit, StrmHit As Boolean

        If Not WorkMode.wMode = 4 Then Exit Sub
        ' L_SrcNode is handed to the hit test and then, in the 700 case, to NodeSizing_Circ, so
        ' the sizing check works on the same exchanger the hit test used.
        ExchHit = IsExchHit(X, Y, L_SrcNode)
        Select Case WorkMode.OMode
            Case 100
                StrmHit = IsStrmHit(X, Y, 0)
                If ExchHit Or StrmHit Then CursorDefault2Current() Else CursorCross2Current()
            Case 700
                ' The nested one-line If gives three outcomes: on the sizing spot NWSE, elsewhere
                ' on the exchanger SizeAll, and off it the default cursor.
                If ExchHit Then If NodeSizing_Circ(L_SrcNode, X, Y) Then CursorSizeNWSE2Current() Else CursorSizeAll2Current() Else CursorDefault2Current()
            Case 1100
                If ExchHit Then CursorHelp2Current() Else CursorDefault2Current()
            Case 900, 1000
                If ExchHit Then CursorArrow2Current() Else CursorDefault2Current()
        End Select
        If ExchHit Then
        Else
        End If

    End Sub

    Public Sub PointerNode(ByVal X As Single, ByVal Y As Single)

        Dim NodeHit, StrmHit, StripHit As Boolean
        Dim FX, FY As Single

        If Not WorkMode.wMode = 2 Then Exit Sub
        ' FX and FY are filled by the hit test but are not used here.
        NodeHit = IsNodeHit(X, Y, L_SrcNode, StripHit, FX, FY)
        Select Case WorkMode.OMode
            Case 100
                StrmHit = IsStrmHit(X, Y, 0)
                If NodeHit Or StrmHit Then CursorDefault2Current() Else CursorCross2Current()
            Case 700
                ' Works like the exchanger case, but uses the rectangle sizing test.
                If NodeHit Then If NodeSizing_Rect(L_SrcNode, X, Y) Then CursorSizeNWSE2Current() Else CursorSizeAll2Current() Else CursorDefault2Current()
            Case 900, 1000
                If NodeHit Then CursorArrow2Current() Else CursorDefault2Current()
            Case 1100
                If NodeHit Then CursorHelp2Current() Else CursorDefault2Current()
            ' OMode 1650 and 1660 fix the cursor regardless of what is under the pointer.
            Case 1650
                CursorSizeNWSE2Current()
            Case 1660
                CursorSizeAll2Current()
        End Select

    End Sub

    Public Sub PointerStrm(ByVal X As Single, ByVal Y As Single)

        Dim NodeOK, StripHit As Boolean
        Dim SP As Integer
        Dim XP, YP As Single
        Dim StrmHit As Boolean

        If Not WorkMode.wMode = 3 Then Exit Sub
        ' The branches depend on whether a stream is under the pointer; the fraction ranges grow
        ' with CFG.FractMax, and the first matching Case wins.
        StrmHit = IsStrmHit(X, Y, SP)
        If StrmHit Then
            Select Case WorkMode.OMode

                Case 100 To 99 + CFG.FractMax
                    CursorDefault2Current()

                Case 300
                    ' With no active stream, a stream under the pointer shows the cross.
                    If L_ActStrm = 0 Then CursorCross2Current() Else CursorDefault2Current()

                Case 400 To 399 + CFG.FractMax
                    CursorDefault2Current()

                Case 700
                    CursorSizeAll2Current()

                Case 701
                    CursorArrow2Current()

                Case 1000
                    CursorCross2Current()

                Case 1100
                    CursorHelp2Current()

                Case Else
                    CursorArrow2Current()

            End Select
        Else
            NodeOK = IsNodeHit(X, Y, L_SrcNode, StripHit, XP, YP)
            Select Case WorkMode.OMode

                Case 100 To 99 + CFG.FractMax
                    If NodeOK And Not StripHit Then CursorDefault2Current() Else CursorCross2Current()

                Case 300
                    ' Parsed as: no active stream gives the default cursor; otherwise a node body
                    ' (not its strip) gives the default cursor, and anything else the cross.
                    If L_ActStrm = 0 Then CursorDefault2Current() Else If NodeOK And Not StripHit Then CursorDefault2Current() Else CursorCross2Current()

                Case 400 To 399 + CFG.FractMax
                    If NodeOK And Not StripHit Then CursorDefault2Current() Else CursorCross2Current()

                Case 700
                    CursorDefault2Current()

                Case 701
                    CursorArrow2Current()

                Case 1000
                    CursorDefault2Current()

                Case 1100
                    CursorDefault2Current()

                Case 900, 600
                    CursorDefault2Current()

                Case Else
                    CursorArrow2Current()

            End Select

        End If
        ' StripHit is set only in the branch that missed every stream, so a stream hit always
        ' ends in a Refresh.
        If StripHit Then
            ' A strip hit draws the stream handle only when the current cursor is the cross, and
            ' does nothing otherwise.
            If System.Windows.Forms.Cursor.Current = Cursors.Cross Then
                DrawStrmHandle(XP, YP, L_SrcNode, True)
            Else
            End If
        Else
            ' Any move that is not over a strip repaints the form.
            Call Me.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Only mode 701 is handled, and a description index below 1 is ignored. X and Y are not
    ''' changed here, while XOLD and YOLD are returned as the base for the next step's delta.
    ''' </summary>
    Public Sub DescMove(ByVal TheMode As Integer, ByVal TheDesc As Integer, ByRef X As Single, ByRef Y As Single,
                        ByRef XOLD As Integer, ByRef YOLD As Integer)

        Dim CaStep As Integer
        Dim X1, Y1, X2, Y2 As Single

        If TheDesc < 1 Then Exit Sub
        L_Dragged = TheDesc
        CaStep = 0
        Select Case TheMode
            Case 701
                ' The pixel delta is converted to drawing units. For example, 30 pixels at FactX
                ' 1.5 moves X1D by 20.
                GUI.X1D(TheDesc) = GUI.X1D(TheDesc) + (X - XOLD) / ZM.FactX
                GUI.Y1D(TheDesc) = GUI.Y1D(TheDesc) + (Y - YOLD) / ZM.FactY
                DescFramePosition(TheDesc, CaStep, X1, Y1, X2, Y2)
                ' The parentheses pass copies of the frame values, so DrawBoxShape cannot change
                ' them.
                DrawBoxShape((X1), (Y1), (X2), (Y2), True)
                XOLD = X : YOLD = Y
                ' When the pointer has run past the frame, the base is pinned to the frame edge.
                ' For example, with X2 200 and the pointer at 230, XOLD becomes 200, and a next
                ' pointer at 235 gives a delta of 35, so the box catches up with the pointer.
                If XOLD < CInt(X1) Then XOLD = X1
                If XOLD > CInt(X2) Then XOLD = X2
                ' The frame is in drawing-area coordinates, the pointer's Y counts the menu bar.
                If YOLD < CInt(Y1) + G_MenuH Then YOLD = Y1 + G_MenuH
                If YOLD > CInt(Y2) + G_MenuH Then YOLD = Y2 + G_MenuH
            Case Else : ErrBeep()
        End Select

    End Sub

    ''' <summary>
    ''' Reads MouseBeg and MouseNow but does not set them. The outline uses the total offset since
    ''' the press, not the last step.
    ''' </summary>
    Public Sub ExchMove(ByVal TheMode As Integer, ByVal TheExch As Integer)

        Dim NewRad, DistBeg, DistNow As Double

        If TheExch < 1 Then Exit Sub
        L_Dragged = TheExch
        Select Case TheMode

            Case 701
                ' The circle's bounding box is the centre ± radius in pixels, shifted by the
                ' pointer offset. For example, with xCTR 50, ZM.X1 10, radius 5, FactX 2 and an
                ' offset of +6, X1 is 76 and Width is 20.
                NewBox.X1 = (GUI.xCTR(TheExch) - ZM.X1 - GUI.rCirc(TheExch)) * ZM.FactX + (MouseNow.X - MouseBeg.X)
                NewBox.Y1 = (GUI.yCTR(TheExch) - ZM.Y1 - GUI.rCirc(TheExch)) * ZM.FactY + (MouseNow.Y - MouseBeg.Y)
                NewBox.Width = (GUI.xCTR(TheExch) - ZM.X1 + GUI.rCirc(TheExch)) * ZM.FactX + (MouseNow.X - MouseBeg.X) - NewBox.X1
                NewBox.Height = (GUI.yCTR(TheExch) - ZM.Y1 + GUI.rCirc(TheExch)) * ZM.FactY + (MouseNow.Y - MouseBeg.Y) - NewBox.Y1
                DrawCircShape((NewBox.X1), (NewBox.Y1), (NewBox.X1 + NewBox.Width), (NewBox.Y1 + NewBox.Height), True)

            Case 800
                DistBeg = System.Math.Sqrt((GUI.xCTR(TheExch) - ZM.X1 - MouseBeg.X / ZM.FactX) ^ 2 +
                                           (GUI.yCTR(TheExch) - ZM.Y1 - MouseBeg.Y / ZM.FactY) ^ 2)
                DistNow = System.Math.Sqrt((GUI.xCTR(TheExch) - ZM.X1 - MouseNow.X / ZM.FactX) ^ 2 +
                                           (GUI.yCTR(TheExch) - ZM.Y1 - MouseNow.Y / ZM.FactY) ^ 2)
                ' The radius changes by how much farther the pointer now is from the centre than
                ' at the press. For example, DistBeg 10 and DistNow 14 turn a radius of 5 into 9.
                NewRad = GUI.rCirc(TheExch) + (DistNow - DistBeg)
                MinExchSize(TheExch, 1, G_MinNodeH)
                ' Below the floor, the radius is held at the floor and MouseNow is reset to
                ' MouseOld, which discards the pointer position that would have shrunk it further.
                If NewRad < G_MinNodeH / 2 * (ZM.FactX + ZM.FactY) / 2 Then
                    NewRad = G_MinNodeH / 2 * (ZM.FactX + ZM.FactY) / 2
                    MouseNow.X = MouseOld.X
                    MouseNow.Y = MouseOld.Y
                End If
                NewBox.X1 = (GUI.xCTR(TheExch) - ZM.X1 - NewRad) * ZM.FactX
                NewBox.Y1 = (GUI.yCTR(TheExch) - ZM.Y1 - NewRad) * ZM.FactY
                NewBox.Width = (GUI.xCTR(TheExch) - ZM.X1 + NewRad) * ZM.FactX - NewBox.X1
                NewBox.Height = (GUI.yCTR(TheExch) - ZM.Y1 + NewRad) * ZM.FactY - NewBox.Y1
                DrawCircShape((NewBox.X1), (NewBox.Y1), (NewBox.X1 + NewBox.Width), (NewBox.Y1 + NewBox.Height), True)

            ' An unknown mode returns before MouseOld is updated.
            Case Else
                ErrBeep()
                Exit Sub

        End Select
        MouseOld.X = MouseNow.X
        MouseOld.Y = MouseNow.Y

    End Sub

    Public Sub NodeMoveBeg(ByVal TheMode As Integer, ByVal TheNode As Integer, ByVal X As Single, ByVal Y As Single)

        Dim I As Integer
        Dim AffectStrm As Boolean

        MouseBeg.X = X
        MouseBeg.Y = Y
        MouseNow.X = MouseBeg.X
        MouseNow.Y = MouseBeg.Y
        MouseOld.X = MouseBeg.X
        MouseOld.Y = MouseBeg.Y

        ' TempSFrac gets one slot per incident stream at indexes 1 to nInS. NodeMove and
        ' NodeMoveEnd index it the same way, so this call must come first.
        ReDim TempSFrac(BDT.Node.nInS(TheNode))
        For I = 1 To BDT.Node.nInS(TheNode)
            If TheMode = 701 Then
                AffectStrm = True
            ElseIf TheMode = 800 Then
                ' In resize mode, only streams whose geometry IncidStrmAffected reports as touched
                ' are drawn. Other modes leave AffectStrm False, so nothing is drawn.
                AffectStrm = IncidStrmAffected(TheNode, Math.Abs(BDT.Node.InS(TheNode, I)), 0, 0, 0, 0)
            End If
            ' InS entries may be negative, so the sign is removed. The negated index is the form
            ' this file passes to DrawStrm before a stream's geometry changes, and the positive
            ' one after.
            If AffectStrm Then DrawStrm(-Math.Abs(BDT.Node.InS(TheNode, I)))
        Next I

    End Sub

    Public Sub NodeMove(ByVal TheMode As Integer, ByVal NodePos As Integer, ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single)

        Dim AffectStrm As Boolean
        Dim I, [IS] As Integer
        Dim AffStr() As Boolean
        Dim StepNo As String

        ' StepNo records the stage reached, so the error handler can report where a failure
        ' happened.
        If NodePos < 1 Then Exit Sub
        StepNo = "Position #1"
        L_Dragged = NodePos
        On Error GoTo errHandler
        Select Case TheMode

            Case 701
            Case 800
                Call MinNodeSize(NodePos, 1, G_MinNodeH, G_MinNodeW)
                ' NewBox.X1 and Y1 are not set here, so width and height are measured from the
                ' left and top that NewBox already holds.
                NewBox.Width = (GUI.X2N(NodePos) - ZM.X1) * ZM.FactX + (MouseNow.X - MouseBeg.X) - NewBox.X1
                NewBox.Height = (GUI.Y2N(NodePos) - ZM.Y1) * ZM.FactY + (MouseNow.Y - MouseBeg.Y) - NewBox.Y1
                ' A pointer that would make the node smaller than the minimum is reverted, so
                ' MouseOld keeps the last accepted position for the next step.
                If NewBox.Width < G_MinNodeW * ZM.FactX Then MouseNow.X = MouseOld.X
                If NewBox.Height < G_MinNodeH * ZM.FactY Then MouseNow.Y = MouseOld.Y

            Case Else : ErrBeep() : Exit Sub

        End Select
        StepNo = "Position #2"
        ReDim AffStr(BDT.Node.nInS(NodePos))
        ' A first pass collects the frame of every affected stream into SF, and a second pass
        ' draws them. The caller's X1 to Y2 are handed to each per-stream call and copied into
        ' SF(I) afterwards.
        For I = 1 To BDT.Node.nInS(NodePos)
            [IS] = Math.Abs(BDT.Node.InS(NodePos, I))
            Select Case TheMode
                Case 701
                    Call MoveIncidStrm(NodePos, [IS], X1, Y1, X2, Y2)
                    AffectStrm = True
                Case 800
                    AffectStrm = IncidStrmAffected(NodePos, [IS], X1, Y1, X2, Y2)
            End Select
            AffStr(I) = AffectStrm
            If AffectStrm Then
                StepNo = "Position #3, Inc.stream #" & Trim(Str(I))
                SF(I).X1 = X1 : SF(I).Y1 = Y1 : SF(I).X2 = X2 : SF(I).Y2 = Y2 : SF(I).Used = True
                StepNo = "Position #4, Inc.stream #" & Trim(Str(I))
            Else
            End If
        Next I
        StepNo = "Position #5"
        For I = 1 To BDT.Node.nInS(NodePos)
            If AffStr(I) Then
                [IS] = Math.Abs(BDT.Node.InS(NodePos, I))
                ' Each affected stream's fractions are rebuilt into its TempSFrac slot, which
                ' NodeMoveEnd later hands to TakeSFrac.
                Call StartSFrac(TempSFrac(I), NodePos, [IS])
                Call DrawStrmShape(TempSFrac(I), NodePos, [IS], SF(I).X1, SF(I).Y1, SF(I).X2, SF(I).Y2)
            End If
        Next I
        StepNo = "Position #6"
        Call DrawNodeShape(NodePos, TheMode)
        MouseOld.X = MouseNow.X
        MouseOld.Y = MouseNow.Y
' Reached on both the normal path and an error jump, so the error number decides whether to
' report.
errHandler:
        If Err.Number <> 0 Then Call ShowErrorVBW("NodeMove", StepNo)

    End Sub

    ''' <summary>
    ''' Clears the SF marks, then handles each incident stream: an affected one is redrawn in
    ''' negated form, its TempSFrac slot is passed to TakeSFrac and its label is placed again, and
    ''' it is then redrawn; an unaffected one is only redrawn.
    ''' </summary>
    Public Sub NodeMoveEnd(ByVal TheMode As Integer, ByVal NodePos As Integer, ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)

        Dim NodeID As String
        Dim AffStr As Boolean
        Dim I, [IS] As Integer

        NodeID = BDT.Node.ID(NodePos)
        For I = 1 To BDT.Node.nInS(NodePos)
            SF(I).Used = False
            [IS] = Math.Abs(BDT.Node.InS(NodePos, I))
            If TheMode = 701 Then
                AffStr = True
            ElseIf TheMode = 800 Then
                AffStr = IncidStrmAffected(NodePos, [IS], X1, Y1, X2, Y2)
            Else
                ' An unknown mode exits at the first stream and skips the shrink of TempSFrac; a
                ' node with no streams gives no beep.
                ErrBeep()
                Exit Sub
            End If
            If AffStr Then
                DrawStrm(-[IS])
                Call TakeSFrac(TempSFrac(I), [IS])
                Call LabelPos_Strm([IS], 0)
                Call DrawStrm([IS])
            Else
                DrawStrm([IS])
            End If
        Next I
        ' Shrinks TempSFrac back to a single slot once the drag is finished.
        ReDim TempSFrac(0)

    End Sub

End Class
End Namespace
