' Finishes mouse gestures on the schema canvas: dragging a selected group of nodes, exchangers and
' descriptions, moving a stream label, and the left-button release in each edit mode for
' descriptions, exchangers, nodes and streams. AreaMove draws outline previews of the selection
' shifted by the pointer's travel since MouseBeg, and AreaUp adds the same travel, divided by the
' zoom factors ZM.FactX and ZM.FactY, to the stored schema coordinates. The release handlers
' branch on WorkMode.OMode: codes such as 101, 701 and 800 finish a gesture begun earlier and
' return to mode 100 or 700, while 900 to 1500 act on the object under the pointer. StrmUp builds
' a new or rerouted stream one segment per click in the shared SF array and hands it to
' StartNewStrm or TakeNewSegments when the path ends. Most edits set TSK.TaskChanged, and many
' clear BDT.Solved before DrawSchema redraws.
Option Explicit On

Imports System.Drawing.Color
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Math
Imports System.Runtime.InteropServices.Marshal
Imports System.Windows.Forms.ComboBox
Imports System.Windows.Forms.MouseButtons
Imports System.Windows.Forms.PaintEventArgs
Imports System.Windows.Forms.ScrollBars

Imports Torlafen.Net.frmGUI
Imports Torlafen.Net.M02_Declar
Imports Torlafen.Net.M04_DescExch
Imports Torlafen.Net.M05_Common
Imports Torlafen.Net.M06_Common2
Imports Torlafen.Net.M07_Common3
Imports Torlafen.Net.M08_Common4
Imports Torlafen.Net.M09_CHEM
Imports Torlafen.Net.M15_DB2
Imports Torlafen.Net.M18_GUI
Imports Torlafen.Net.M19_Draw
Imports Torlafen.Net.M29_BASFunc
Imports Torlafen.Net.M33_Tests
Imports Torlafen.Net.M38_Solv2
Imports Torlafen.Net.M58_History
Imports Torlafen.Net.M59_Trend
Imports Torlafen.Net.M84_Libra2

Namespace Torlafen.Net
Partial Public Class frmGUI
    Inherits Form

#Region " VARIABLES "

#End Region

#Region " AREA AND SELECTION ROUTINES "

    ' //==============================//
    ' // MOVE SELECTED AREA ON SCREEN //
    ' //==============================//

    Sub AreaMove()
        Dim I As Integer, J As Integer, StrmNo As Integer, NodIdx As Integer, TotInS As Integer
        Dim iMax1 As Integer, iMax2 As Integer, iMax3 As Integer, ExchID As Integer, i_ID As Integer
        Dim dID As String
        Dim SegNo As Integer
        Dim TheStrm As New TypeSFrac
        Dim X1#, Y1#, X2#, Y2#, nx#, ny#, nDx#, nDy#
        Dim NewX1 As Single, NewY1 As Single, NewX2 As Single, NewY2 As Single

        ' The selection is read from NED.n (node indexes), NED.E (exchanger indexes) and NED.D
        ' (description indexes), each from index 1 to its UBound. When all three bounds are 0
        ' nothing is selected, and the call only beeps.
        iMax1 = UBound(NED.n)
        iMax2 = UBound(NED.E)
        iMax3 = UBound(NED.D)
        If iMax1 = 0 And iMax2 = 0 And iMax3 = 0 Then
            ErrBeep()
            Exit Sub
        End If

        ' Any runtime error jumps to ErrExit, where dID names the last stage reached so the
        ' message shows where it failed.
        On Error GoTo ErrExit

        ' The offset is the total pixel travel since the press, not since the last move. Each call
        ' therefore draws from the stored, unmoved coordinates plus the full offset. For example,
        ' a press at (100,50) with the pointer now at (130,40) gives nDx 30 and nDy -10.
        nDx = MouseNow.X - MouseBeg.X
        nDy = MouseNow.Y - MouseBeg.Y

        dID = "Position #1"

        ' First pass: for each selected node, every incoming stream fraction and then the node box
        ' are previewed.
        For I = 1 To iMax1

            NodIdx = NED.n(I)
            L_Dragged = NodIdx

            TotInS = BDT.Node.nInS(NodIdx)
            For J = 1 To TotInS

                StrmNo = BDT.Node.InS(NodIdx, J)
                ExchID = System.Math.Abs(StrmNo)

                TheStrm = CloneObj(NodeSFrac(NodIdx).StrmFrac(J))

                ' Stream ends are held in schema units. The pixel offset is divided by the zoom
                ' factor before it is added, and the sum is turned back into pixels. With
                ' X1(1)=10, nDx=30, FactX=2 and ZM.X1=0, nx is 25 and X1 is 50 pixels.
                nx = TheStrm.X1(1) + nDx / ZM.FactX
                ny = TheStrm.Y1(1) + nDy / ZM.FactY

                X1 = (nx - ZM.X1) * ZM.FactX
                Y1 = (ny - ZM.Y1) * ZM.FactY

                ' The far end comes from the last segment, index TheStrm.n.
                nx = TheStrm.X2(TheStrm.n) + nDx / ZM.FactX
                ny = TheStrm.Y2(TheStrm.n) + nDy / ZM.FactY

                X2 = (nx - ZM.X1) * ZM.FactX
                Y2 = (ny - ZM.Y1) * ZM.FactY

                DrawStrmShape(TheStrm, NodIdx, StrmNo, X1, Y1, X2, Y2)

            Next J

            ' Here the box is converted to pixels first and the pixel offset is added afterwards.
            ' The result matches the schema-unit route used for the stream ends.
            X1 = (GUI.X1N(NodIdx) - ZM.X1) * ZM.FactX + nDx
            Y1 = (GUI.Y1N(NodIdx) - ZM.Y1) * ZM.FactY + nDy
            X2 = (GUI.X2N(NodIdx) - ZM.X1) * ZM.FactX + nDx
            Y2 = (GUI.Y2N(NodIdx) - ZM.Y1) * ZM.FactY + nDy
            ' NewBox keeps only the box drawn last, so with several nodes selected it holds the
            ' last node's preview.
            NewBox.X1 = X1 : NewBox.Y1 = Y1
            NewBox.X2 = X2 : NewBox.Y2 = Y2
            NewBox.Width = NewBox.X2 - NewBox.X1
            NewBox.Height = NewBox.Y2 - NewBox.Y1

            DrawBoxShape(NewBox.X1, NewBox.Y1, NewBox.X2, NewBox.Y2, False)

        Next I

        dID = "Position #2"

        For I = 1 To iMax1

            NodIdx = NED.n(I)
            L_Dragged = NodIdx

            TotInS = BDT.Node.nInS(NodIdx)
            For J = 1 To TotInS

                StrmNo = BDT.Node.InS(NodIdx, J)
                ExchID = System.Math.Abs(StrmNo)

                TheStrm = CloneObj(NodeSFrac(NodIdx).StrmFrac(J))

                ' Only fractions flagged Inside are drawn again in this pass. Their ends come from
                ' the GUI.X1F..Y2F arrays, indexed by the stream number with its sign removed by
                ' Abs.
                If TheStrm.Inside Then

                    X1 = (GUI.X1F(ExchID, 1) - ZM.X1) * ZM.FactX + nDx
                    Y1 = (GUI.Y1F(ExchID, 1) - ZM.Y1) * ZM.FactY + nDy

                    X2 = (GUI.X2F(ExchID, TheStrm.n) - ZM.X1) * ZM.FactX + nDx
                    Y2 = (GUI.Y2F(ExchID, TheStrm.n) - ZM.Y1) * ZM.FactY + nDy

                    DrawStrmShape(TheStrm, NodIdx, ExchID, X1, Y1, X2, Y2)

                End If

            Next J

        Next I

        dID = "Position #3"

        For I = 1 To iMax2

            ExchID = NED.E(I)

            ' Each exchanger is previewed as the square around its circle: centre minus and plus
            ' radius, in schema units, then converted to pixels with the offset added. With xCTR
            ' 20, rCirc 5, ZM.X1 0, FactX 2 and nDx 30, X1 is 60 and X2 is 80.
            X1 = (GUI.xCTR(ExchID) - ZM.X1 - GUI.rCirc(ExchID)) * ZM.FactX + nDx
            Y1 = (GUI.yCTR(ExchID) - ZM.Y1 - GUI.rCirc(ExchID)) * ZM.FactY + nDy
            X2 = (GUI.xCTR(ExchID) - ZM.X1 + GUI.rCirc(ExchID)) * ZM.FactX + nDx
            Y2 = (GUI.yCTR(ExchID) - ZM.Y1 + GUI.rCirc(ExchID)) * ZM.FactY + nDy

            DrawCircShape(X1, Y1, X2, Y2, False)

        Next I

        dID = "Position #4"

        For I = 1 To iMax3

            i_ID = NED.D(I)
            L_Dragged = i_ID

            ' DescFramePosition returns the description frame in pixels through X1..Y2, so the
            ' pixel offset is added directly.
            SegNo = 0
            Call DescFramePosition(i_ID, SegNo, X1, Y1, X2, Y2)

            NewX1 = X1 + nDx
            NewY1 = Y1 + nDy

            NewX2 = X2 + nDx
            NewY2 = Y2 + nDy

            DrawBoxShape(NewX1, NewY1, NewX2, NewY2, False)

        Next I

        ' MouseOld records the pointer; NodeUp's modes 1651 and 1661 compare MouseNow with it.
        MouseOld.X = MouseNow.X : MouseOld.Y = MouseNow.Y

ErrExit:
        ' Refresh runs only when the pointer has moved more than one pixel on either axis. ErrExit
        ' is also reached on the normal path, where Err.Number is 0 and no message is shown.
        If Abs(nDx) > 1 OrElse Abs(nDy) > 1 Then Refresh()
        If Err.Number Then Call ShowErrorVBW("AreaMove", dID)

    End Sub

    ' //============================//
    ' // END MOVE SELECTED AREA ON  //
    ' //   SCREEN , GIVE NEW COORD  //
    ' //============================//

    Sub AreaUp()
        Dim I As Integer, J As Integer, NodIdx As Integer, iMax1 As Integer, nDx#, nDy#
        Dim ExchID As Integer, StrmNo As Integer, iMax2 As Integer, iMax3 As Integer, DesID As Integer
        Dim dID As String
        Dim TheStrm As New TypeSFrac
        Dim X1 As Single
        Dim Y1 As Single
        Dim X2 As Single
        Dim Y2 As Single, TotInS As Integer

        ' This uses the same empty-selection test as AreaMove, so preview and commit agree on when
        ' anything moves.
        iMax1 = UBound(NED.n)
        iMax2 = UBound(NED.E)
        iMax3 = UBound(NED.D)
        If iMax1 = 0 And iMax2 = 0 And iMax3 = 0 Then
            ErrBeep()
            Exit Sub
        End If

        On Error GoTo ErrExit

        ' This is the same pixel travel AreaMove previewed. Divided by the zoom factors, it lands
        ' the objects where the last preview was drawn: nDx 30 with FactX 2 moves them 15 schema
        ' units.
        nDx = MouseNow.X - MouseBeg.X
        nDy = MouseNow.Y - MouseBeg.Y

        dID = "Position #1"

        For I = 1 To iMax1

            NodIdx = NED.n(I)

            ' Both corners shift by the same amount, so the node keeps its size.
            GUI.X1N(NodIdx) += nDx / ZM.FactX
            GUI.Y1N(NodIdx) += nDy / ZM.FactY
            GUI.X2N(NodIdx) += nDx / ZM.FactX
            GUI.Y2N(NodIdx) += nDy / ZM.FactY

            TotInS = BDT.Node.nInS(NodIdx)
            For J = 1 To TotInS

                StrmNo = BDT.Node.InS(NodIdx, J)
                ExchID = System.Math.Abs(StrmNo)

                TheStrm = CloneObj(NodeSFrac(NodIdx).StrmFrac(J))

                ' The fraction's first and last points shift by the same schema distance as the
                ' node box.
                X1 = TheStrm.X1(1) + nDx / ZM.FactX
                Y1 = TheStrm.Y1(1) + nDy / ZM.FactY
                X2 = TheStrm.X2(TheStrm.n) + nDx / ZM.FactX
                Y2 = TheStrm.Y2(TheStrm.n) + nDy / ZM.FactY

                ' Fractions flagged Env or Inside are passed to ShiftEnvironStream. All others go
                ' through ShapeOutputStream and then ShapeInputStream, and both calls receive the
                ' same shifted end points.
                If (TheStrm.Env) OrElse (TheStrm.Inside) Then
                    ShiftEnvironStream(TheStrm, X1, Y1, X2, Y2)
                Else
                    ShapeOutputStream(TheStrm, X1, Y1, X2, Y2)
                    ShapeInputStream(TheStrm, X1, Y1, X2, Y2)
                End If

                ' The reshaped fraction is stored under the stream number without its sign. Only
                ' after that does LabelPos_Strm run for the stream.
                TakeSFrac(TheStrm, ExchID)
                LabelPos_Strm(ExchID, 0)

            Next J

        Next I


        dID = "Position #2"

        ' For an exchanger, only its centre moves; rCirc is left unchanged.
        For I = 1 To iMax2
            ExchID = NED.E(I)
            GUI.xCTR(ExchID) += nDx / ZM.FactX
            GUI.yCTR(ExchID) += nDy / ZM.FactY
        Next I


        dID = "Position #3"

        ' For a description, only its anchor point X1D/Y1D is stored, so that is all that moves.
        For I = 1 To iMax3
            DesID = NED.D(I)
            GUI.X1D(DesID) += nDx / ZM.FactX
            GUI.Y1D(DesID) += nDy / ZM.FactY
        Next I

        MouseOld.X = MouseNow.X
        MouseOld.Y = MouseNow.Y

ErrExit:
        If Err.Number Then Call ShowErrorVBW("AreaUp", dID)

    End Sub

    ' //===========================================//
    ' // END MOVE SELECTED FAKE STREAM  ON SCREEN  //
    ' //===========================================//

    Sub StrmMove(TheMode As Integer,
                 TheStrm As Integer, ByRef X As Single, ByRef Y As Single,
                 ByRef XOLD As Integer, ByRef YOLD As Integer)

        ' Stream indexes start at 1, and lower values are ignored.
        If TheStrm < 1 Then Exit Sub

        ' L_Dragged is set before the mode check, so it holds the stream even when the mode is not
        ' 701 and the call only beeps.
        L_Dragged = TheStrm

        Dim X1!, Y1!, X2!, Y2!

        If TheMode = 701 Then

            ' The anchor X1S/Y1S moves by the pointer travel since XOLD/YOLD, in schema units.
            ' With X=120, XOLD=100 and FactX=2, it moves 10 units. The frame is then read back in
            ' pixels and drawn.
            GUI.X1S(TheStrm) += (X - XOLD) / ZM.FactX
            GUI.Y1S(TheStrm) += (Y - YOLD) / ZM.FactY
            Call StrmFramePosition(TheStrm, 0, X1, Y1, X2, Y2)
            DrawBoxShape(X1, Y1, X2, Y2, True)
            ' XOLD and YOLD are ByRef, so the caller's reference point becomes the current pointer
            ' position, clamped to the frame. With a frame from 50 to 150, X=170 gives XOLD 150.
            ' The Y bounds add G_MenuH, the same offset StrmUp subtracts from pointer Y.
            XOLD = X : YOLD = Y
            If XOLD < X1 Then XOLD = X1
            If XOLD > X2 Then XOLD = X2
            If YOLD < Y1 + G_MenuH Then YOLD = Y1 + G_MenuH
            If YOLD > Y2 + G_MenuH Then YOLD = Y2 + G_MenuH

        Else
            ErrBeep()

        End If

    End Sub

#End Region

#Region " EVENT DRIVEN ROUTINES "

    ' //==============================//
    ' // LEFT CLICK EVENT BASED ON    //
    ' //      OPERATION MODE          //
    ' //==============================//

    Sub DescUp(X As Single, Y As Single)

        ' Clicks at or beyond the left or top edge are ignored.
        If X <= 0 Then Exit Sub
        If Y <= 0 Then Exit Sub

        Select Case WorkMode.OMode
            Case 100
                ' A new description needs IsNameOK to accept it and a name that is not blank after
                ' Trim. The count is set to CRTF.VarIdx and the arrays are resized before index n
                ' is written.
                If IsNameOK("D", -1, "") AndAlso Trim(CRTF.NameZ) <> "" Then
                    BDT.Com.n = CRTF.VarIdx : UpdateArrays()
                    BDT.Com.Txt(BDT.Com.n) = CRTF.NameZ
                    ' The anchor is the top-left of NewBox converted from pixels to schema units.
                    ' With NewBox.X1 60, FactX 2 and ZM.X1 10, it is 40.
                    GUI.X1D(BDT.Com.n) = ZM.X1 + NewBox.X1 / ZM.FactX
                    GUI.Y1D(BDT.Com.n) = ZM.Y1 + NewBox.Y1 / ZM.FactY
                    TSK.TaskChanged = True
                    BDT.Solved = False : DrawSchema(False)
                End If

                '************************************************************************
            Case 700

            ' This ends a drag: the schema is redrawn, the mode returns to 700 and nothing is
            ' marked dragged.
            Case 701, 800   'Move fake stream

                DrawSchema(False) : WorkMode.OMode = 700 : GUI_ModeMess()
                L_Dragged = 0 : TSK.TaskChanged = True

                '************************************************************************
            Case 900
                '************************************************************************
            Case 1000
                If L_ActDesc > 0 Then
                    ' Deletion waits for confirmation; the question is Msg(519) followed by the
                    ' description text.
                    If AnswerIsYes(GetTaskCapt(False, True), Msg(519, -1) & BDT.Com.Txt(L_ActDesc) & "' ?", 1) Then
                        Call DelDescription(L_ActDesc)
                        BDT.Solved = False : DrawSchema(False)
                    End If
                End If

            Case 1100
                If L_ActDesc > 0 Then
                    If RenameOK("D", L_ActDesc) Then
                        ' The label is drawn with the negative index while it still has the old
                        ' text, and drawn again with the positive index after the text and colour
                        ' change.
                        Call DrawDescLabel(-L_ActDesc)

                        BDT.Com.Txt(L_ActDesc) = CRTF.NameZ
                        Call SetColor_Desc(L_ActDesc)
                        Call DrawDescLabel(L_ActDesc)

                        ' A solved task is drawn from its solved copy, which keeps the old text:
                        ' the results are dropped, as after a node or stream rename.
                        BDT.Solved = False : TSK.TaskChanged = True : DrawSchema(False)
                    End If
                End If

                '******************************
            Case 1600
                '******************************
            Case 1650
                '*****************************
            Case 1660

                '*****************************
            Case 1700

                '**************************************************************************
            Case 1800
        End Select

    End Sub

    ' //=====================================================================


    Sub ExchUp(X As Single, Y As Single)

        If X <= 0 Then Exit Sub
        If Y <= 0 Then Exit Sub

        Dim ExchIdx As Integer

        Select Case WorkMode.OMode

            Case 100

            ' The exchanger is started at the click, and the mode returns to 100.
            Case 101
                '*****************************
                StartNewExch(X, Y) : WorkMode.OMode = 100 : GUI_ModeMess()
                '************************************************************************

            Case 300

            Case 400
                '************************************************************************
            Case 600

                '************************************************************************
            Case 700

                '************************************************************************
            Case 701

                ' The new centre is the middle of NewBox, converted to schema units. With
                ' NewBox.X1 40, Width 20, FactX 2 and ZM.X1 5, xCTR is 30.
                GUI.xCTR(L_ActExch) = (NewBox.X1 + NewBox.Width / 2) / ZM.FactX + ZM.X1
                GUI.yCTR(L_ActExch) = (NewBox.Y1 + NewBox.Height / 2) / ZM.FactY + ZM.Y1

                WorkMode.OMode = 700 : DrawSchema(False) : GUI_ModeMess()
                L_Dragged = 0 : TSK.TaskChanged = True
            Case 800

                ' The radius is the average of the box's width and height in schema units, halved.
                ' A 40 by 40 pixel box at factor 2 gives (20+20)/4 = 10.
                GUI.rCirc(L_ActExch) = (NewBox.Width / ZM.FactX + NewBox.Height / ZM.FactY) / 4

                WorkMode.OMode = 700 : DrawSchema(False) : GUI_ModeMess()
                L_Dragged = 0 : TSK.TaskChanged = True

                '************************************************************************
            Case 900
                ' L_SrcNode is handed to IsExchHit and from then on used as the exchanger index.
                If IsExchHit(X, Y, L_SrcNode) Then
                    If RenameOK("E", L_SrcNode) Then
                        BDT.Exch.ID(L_SrcNode) = CRTF.NameZ
                        BDT.Solved = False : TSK.TaskChanged = True : DrawSchema(False)
                    End If
                End If

            Case 1000
                If IsExchHit(X, Y, L_SrcNode) Then
                    ' The exchanger is deleted only when IsExchFree agrees. This branch itself
                    ' does not redraw.
                    If IsExchFree(L_SrcNode) Then Call DelExchanger(L_SrcNode)
                End If
                '******************************

            Case 1100   'Edit Exchanger data
                If IsExchHit(X, Y, L_SrcNode) Then
                    If IsExchParOK(BDT.Exch.ID(L_SrcNode), L_SrcNode, WorkMode.wMode) Then
                        DrawExch(L_SrcNode, DRW.FNode, 0)
                    End If
                End If

                '************************************************************************
            Case 1200
                If IsExchHit(X, Y, L_SrcNode) Then
                    ' PAR.TabIdx 3 and PAR.VarIdx tell frmBal which exchanger to show; the dialog
                    ' is disposed once closed. The cursor is restored whether or not anything was
                    ' hit.
                    PAR.TabIdx = 3 : PAR.VarIdx = L_SrcNode
                    Dim Dial = New frmBal() : Dial.ShowDialog() : Dial.Dispose()
                End If
                CursorDefault2Current()
                '************************************************************************
            Case 1300
                If IsExchHit(X, Y, L_SrcNode) Then
                    PAR.TabIdx = 3 : PAR.VarTP = "S" : PAR.VarIdx = L_SrcNode
                    frmImp.ShowDialog(Me)
                End If
                CursorDefault2Current()
                '************************************************************************
            Case 1400
                If IsExchHit(X, Y, L_SrcNode) Then
                    PAR.TabIdx = 3 : PAR.VarTP = "S" : PAR.VarIdx = L_SrcNode
                    frmExp.ShowDialog(Me)
                End If
                CursorDefault2Current()
                '******************************
            Case 1500
                If IsExchHit(X, Y, L_SrcNode) Then
                    ' HST.ExpIdx is forced to 2 only for this trend and then restored, so the
                    ' earlier setting survives.
                    ExchIdx = HST.ExpIdx
                    HST.ExpIdx = 2
                    ShowTrend("E", L_SrcNode)
                    HST.ExpIdx = ExchIdx
                End If
                CursorDefault2Current()
                '************************************************************************
            Case 1600
                '************************************************************************
            Case 1650
                '*****************************
            Case 1660
                '************************************************************************
            Case 1700
                ' In modes 1700 and 1800, the result of IsExchParOK leads to no further action
                ' here.
                If IsExchHit(X, Y, L_SrcNode) Then
                    If IsExchParOK(BDT.Exch.ID(L_SrcNode), L_SrcNode, WorkMode.wMode) Then
                    End If
                End If

                '************************************************************************
            Case 1800
                If IsExchHit(X, Y, L_SrcNode) Then
                    If IsExchParOK(BDT.Exch.ID(L_SrcNode), L_SrcNode, WorkMode.wMode) Then
                    End If
                End If
                '*****************************
        End Select

    End Sub



    ' //=====================================================================

    ''' <summary>
    ''' Left-click release in node mode (wMode 2); also replayed at the right-click position by the
    ''' node menu items.
    ''' </summary>
    Sub NodeUp(X As Single, Y As Single)

        Dim NodePos As Integer, Inside As Boolean, FX, FY As Single
        Dim X1, Y1, X2, Y2 As Single

        Select Case WorkMode.OMode

            Case 101
                ' End of the box of a new node; a click without a drag gives a node of 80 by 40.
                MouseRectangle(X1, Y1, X2, Y2)
                ' A box narrower or shorter than 3*NodeStrip pixels is widened to 80 by 40 schema
                ' units, scaled to pixels. At FactX 2, X2 becomes X1+160.
                If X2 - X1 < 3 * NodeStrip Then X2 = X1 + CSng(80 * ZM.FactX)
                If Y2 - Y1 < 3 * NodeStrip Then Y2 = Y1 + CSng(40 * ZM.FactY)
                StartNewNode(X1, Y1, X2, Y2)
                WorkMode.OMode = 100 : GUI_ModeMess() : DrawSchema(False)

            Case 701, 800
                ' End of a move or a resize: the streams take their reshaped fractions, then the
                ' node its new frame.
                NodePos = L_ActNode
                ' The node is changed only if the pointer left MouseBeg. A click without movement
                ' still returns the mode to 700.
                If NodePos > 0 AndAlso (MouseNow.X <> MouseBeg.X OrElse MouseNow.Y <> MouseBeg.Y) Then
                    NodeMove(WorkMode.OMode, NodePos, X1, Y1, X2, Y2)
                    NodeMoveEnd(WorkMode.OMode, NodePos, X1, Y1, X2, Y2)
                    ' The new frame comes from NewBox converted to schema units, with the far
                    ' corner taken from X1+Width. With NewBox.X1 40, Width 100, FactX 2 and ZM.X1
                    ' 0, the node spans 20 to 70.
                    GUI.X1N(NodePos) = ZM.X1 + NewBox.X1 / ZM.FactX
                    GUI.Y1N(NodePos) = ZM.Y1 + NewBox.Y1 / ZM.FactY
                    GUI.X2N(NodePos) = ZM.X1 + (NewBox.X1 + NewBox.Width) / ZM.FactX
                    GUI.Y2N(NodePos) = ZM.Y1 + (NewBox.Y1 + NewBox.Height) / ZM.FactY
                    TSK.TaskChanged = True
                End If
                WorkMode.OMode = 700 : L_Dragged = 0 : DrawSchema(False) : GUI_ModeMess()

            Case 900 To 1500
                ' Modes 900 to 1500 need a node under the pointer. A miss leaves at once, before
                ' the cursor is restored.
                If Not IsNodeHit(X, Y, NodePos, Inside, FX, FY) Then Exit Sub
                Select Case WorkMode.OMode
                    Case 900
                        If RenameOK("N", NodePos) Then
                            ' A solved task is drawn from its solved copy, which keeps the old
                            ' name: the results are dropped, as after other edits.
                            BDT.Node.ID(NodePos) = CRTF.NameZ
                            BDT.Solved = False : TSK.TaskChanged = True : DrawSchema(False)
                        End If
                    Case 1000
                        ' The node is deleted only when IsNodeFree agrees.
                        If IsNodeFree(NodePos) Then DelNode(NodePos) : DrawSchema(False)
                    Case 1100
                        If IsNodeParOK(BDT.Node.ID(NodePos), NodePos, WorkMode.wMode) Then DrawSchema(False)
                    Case 1200
                        PAR.TabIdx = 2 : PAR.VarIdx = NodePos
                        Dim Dial As New frmBal() : Dial.ShowDialog()
                    Case 1300
                        PAR.TabIdx = 2 : PAR.VarTP = "S" : PAR.VarIdx = NodePos
                        frmImp.ShowDialog(Me)
                    Case 1400
                        PAR.TabIdx = 2 : PAR.VarTP = "S" : PAR.VarIdx = NodePos
                        frmExp.ShowDialog(Me)
                    Case 1500
                        ShowTrend("N", NodePos)
                End Select
                CursorDefault2Current()

            Case 1601
                ' End of the zoom box: the box fills the window.
                MouseRectangle(X1, Y1, X2, Y2)
                ' The previous mode comes back before the size check, so even a rejected box ends
                ' zoom mode.
                WorkMode = CloneObj(L_PrevNWorkMode)
                ' A box smaller than 4 pixels on either side is refused.
                If X2 - X1 < 4 OrElse Y2 - Y1 < 4 Then ErrBeep() : DrawSchema(False) : Exit Sub
                ' F is the smaller of the window-to-box ratios, so the whole box fits. Both
                ' factors scale by the same F, which keeps the aspect ratio. An 800 by 600 window
                ' and a 200 by 100 box give ratios 4 and 6, so F is 4.
                Dim F As Double = Math.Min(GetPixelsX() / (X2 - X1), GetPixelsY() / (Y2 - Y1))
                ' The new origin is the box's top-left in schema units. It must be computed with
                ' the old factors, before they are multiplied.
                ZM.X1 = ZM.X1 + X1 / ZM.FactX
                ZM.Y1 = ZM.Y1 + Y1 / ZM.FactY
                ZM.FactX = ZM.FactX * F
                ZM.FactY = ZM.FactY * F
                ZM.MenuPres = 2
                SetMenuSystemZoom() : GUI_SetScrolls() : DrawSchema(False)
                CursorDefault2Current()

            Case 1651, 1661
                ' Second click of a re-layout: the schema (or, from the image menu, the background
                ' image) is scaled so that its box takes the new size.
                If MouseNow.X = MouseOld.X AndAlso MouseNow.Y = MouseOld.Y Then Exit Sub
                ' OldW is the schema's current width in pixels, from its limits. The scale factor
                ' is NewBox.Width/OldW, applied about (LimX1, LimY1): a 400-pixel schema dragged
                ' to 600 pixels scales by 1.5.
                Dim OldW As Double = (ZM.LimX2 - ZM.LimX1) * ZM.FactX
                If OldW <= 0 OrElse NewBox.Width <= 0 Then ErrBeep() : Exit Sub
                ' The first argument is 1 only when L_ToLayout is 1; otherwise it is 0.
                ResizeSchema(If(L_ToLayout = 1, 1, 0), NewBox.Width / OldW, ZM.LimX1, ZM.LimY1)
                WorkMode = CloneObj(L_PrevNWorkMode)
                ZM.MenuPres = 4
                TSK.TaskChanged = True
                MeasureSchema() : DrawSchema(False) : SetMenuSystemZoom()
                CursorDefault2Current()

            Case 2001
                ' The area is chosen; a press inside it starts the move.
                MouseRectangle(X1, Y1, X2, Y2)
                ' Choosing the area only switches to mode 2002; the next release there commits the
                ' move.
                WorkMode.OMode = 2002
                DrawBoxShape(X1, Y1, X2, Y2, True)

            Case 2002
                ' AreaUp writes the shifted coordinates; GUI_Click(13) then follows.
                AreaUp()
                TSK.TaskChanged = True
                GUI_Click(13)

        End Select

    End Sub

    ''' <summary>
    ''' Left-click release in stream mode (wMode 3); also replayed at the right-click position by
    ''' the stream menu items. A new stream starts on a node's edge or, away from nodes, in the
    ''' environment; each further click adds a break point, and a click on a node's edge, or a
    ''' click with Ctrl, ends it (the latter in the environment).
    ''' </summary>
    Sub StrmUp(Button As MouseButtons, Shift As Integer, X As Single, Y As Single)

        Dim StrmPos, NodePos, k As Integer
        Dim Inside, NodeOK As Boolean
        Dim FX, FY As Single

        ' Clicks at or beyond the left or top edge are ignored.
        If X <= 0 OrElse Y <= 0 Then Exit Sub
        NodeOK = IsNodeHit(X, Y, NodePos, Inside, FX, FY)
        ' Away from any node, NodePos is 0 (the environment) and FX/FY are the raw click point.
        If Not NodeOK Then NodePos = 0 : FX = X : FY = Y

        Select Case WorkMode.OMode

            Case 100
                ' No new stream is started once the count has reached Max.NS.
                If BDT.Strm.n >= Max.NS Then ErrBeep() : Exit Sub
                L_SrcNode = NodePos
                ' The start point is stored in schema units after G_MenuH is taken from pointer Y,
                ' while NewLine keeps it in pixels. With FY 130, G_MenuH 30, FactY 2 and ZM.Y1 0,
                ' Y1 is 50.
                SF(1).X1 = ZM.X1 + FX / ZM.FactX : SF(1).Y1 = ZM.Y1 + (FY - G_MenuH) / ZM.FactY
                NewLine.X1 = FX : NewLine.Y1 = FY - G_MenuH
                WorkMode.OMode = 101 : GUI_ModeMess()

            ' OMode encodes the segment being drawn: 101 and up for a new stream, 401 and up for a
            ' reroute. k = OMode Mod 100 is the segment number, so 403 gives k=3.
            Case 101 To 99 + CFG.FractMax, 401 To 399 + CFG.FractMax
                k = WorkMode.OMode Mod 100
                Dim Ends As Boolean
                Dim Target As Integer
                If WorkMode.OMode < 400 Then
                    ' A new stream ends on a node other than its source. With Shift=2 it ends in
                    ' the environment (Target 0), even when a node is under the pointer.
                    Ends = (NodeOK AndAlso NodePos <> L_SrcNode) OrElse Shift = 2
                    Target = If(Shift = 2, 0, NodePos)
                Else
                    ' A rerouted stream ends on its own target node.
                    Target = BDT.SN2(L_Dragged)
                    ' A reroute keeps its target from SN2. An environment target ends only with
                    ' Shift=2, and a node target ends only on a click on that node.
                    Ends = If(Target = 0, Shift = 2, NodeOK AndAlso NodePos = Target)
                End If
                ' Segment k takes the clicked point as its end before the decision, so it holds
                ' either way.
                SF(k).X2 = ZM.X1 + FX / ZM.FactX : SF(k).Y2 = ZM.Y1 + (FY - G_MenuH) / ZM.FactY
                If Ends Then
                    ' A new stream whose target equals its source is refused. This happens when a
                    ' stream started away from nodes (L_SrcNode 0) is ended with Shift=2.
                    If Target = L_SrcNode AndAlso WorkMode.OMode < 400 Then ErrBeep() : Exit Sub
                    If WorkMode.OMode < 400 Then
                        StartNewStrm(L_SrcNode, Target, k)
                        WorkMode.OMode = 100
                    Else
                        TakeNewSegments(L_Dragged, k)
                        WorkMode.OMode = 300
                    End If
                    ' ReDim without Preserve clears SF at the same size, so the next stream starts
                    ' from blank segments.
                    ReDim SF(UBound(SF))
                    DrawSchema(False) : GUI_ModeMess()
                ElseIf k + 1 < CFG.FractMax Then
                    SF(k + 1).X1 = SF(k).X2 : SF(k + 1).Y1 = SF(k).Y2
                    NewLine.X1 = FX : NewLine.Y1 = FY - G_MenuH
                    WorkMode.OMode += 1
                Else
                    ErrBeep()
                End If

            Case 300
                ' The stream to reroute is redrawn from its source end.
                If Not IsStrmHit(X, Y, StrmPos) Then Exit Sub
                L_Dragged = StrmPos
                ' The path is restarted from the source end: the first segment's start when SDir
                ' is 1, otherwise the last segment's end, at index PPL.
                If GUI.SDir(StrmPos) = 1 Then
                    SF(1).X1 = GUI.X1F(StrmPos, 1) : SF(1).Y1 = GUI.Y1F(StrmPos, 1)
                Else
                    SF(1).X1 = GUI.X2F(StrmPos, GUI.PPL(StrmPos)) : SF(1).Y1 = GUI.Y2F(StrmPos, GUI.PPL(StrmPos))
                End If
                L_SrcNode = BDT.SN1(StrmPos)
                NewLine.X1 = (SF(1).X1 - ZM.X1) * ZM.FactX : NewLine.Y1 = (SF(1).Y1 - ZM.Y1) * ZM.FactY
                WorkMode.OMode = 401 : GUI_ModeMess()

            Case 701
                ' End of a label move.
                DrawSchema(False) : WorkMode.OMode = 700 : GUI_ModeMess()
                L_Dragged = 0 : TSK.TaskChanged = True

            Case 600, 900 To 1500
                If Not IsStrmHit(X, Y, StrmPos) Then Exit Sub
                Select Case WorkMode.OMode
                    Case 600
                        ' Reversed: the nodes swap and the arrow goes to the other end.
                        Dim N1 As Integer = BDT.SN1(StrmPos)
                        ' SN1 and SN2 swap and SDir flips sign, and IncidStreams then runs on the
                        ' new ends.
                        BDT.SN1(StrmPos) = BDT.SN2(StrmPos) : BDT.SN2(StrmPos) = N1
                        GUI.SDir(StrmPos) = -GUI.SDir(StrmPos)
                        IncidStreams()
                        BDT.Solved = False : TSK.TaskChanged = True : DrawSchema(False)
                    Case 900
                        If RenameOK("S", StrmPos) Then
                            BDT.Strm.ID(StrmPos) = CRTF.NameZ
                            BDT.Solved = False : TSK.TaskChanged = True : DrawSchema(False)
                        End If
                    Case 1000
                        ' Deletion needs IsStrmFree and a confirmation. The question uses the menu
                        ' caption with its '&' removed.
                        If IsStrmFree(StrmPos) AndAlso AnswerIsOK(GetTaskCapt(False, True), mnuStreams5.Text.Replace("&", "") & " '" & BDT.Strm.ID(StrmPos) & "' ?", 1) Then
                            DelStream(StrmPos)
                            BDT.Solved = False : TSK.TaskChanged = True : DrawSchema(False)
                        End If
                    Case 1100
                        ' The stream value is passed to the editor as a string through
                        ' Str(CSng()). Mode 1200 has no case here, so a hit only restores the
                        ' cursor.
                        If IsStrmParOK(BDT.Strm.ID(StrmPos), BDT.Strm.Tp(StrmPos), Str(CSng(BDT.Strm.InV(StrmPos))), StrmPos, WorkMode.wMode, BDT.Strm.MErr(StrmPos)) Then DrawSchema(False)
                    Case 1300
                        PAR.TabIdx = 1 : PAR.VarTP = "S" : PAR.VarIdx = StrmPos
                        frmImp.ShowDialog(Me)
                    Case 1400
                        PAR.TabIdx = 1 : PAR.VarTP = "S" : PAR.VarIdx = StrmPos
                        frmExp.ShowDialog(Me)
                    Case 1500
                        ShowTrend("S", StrmPos)
                End Select
                CursorDefault2Current()

        End Select

    End Sub

    ''' <summary>
    ''' A new stream from node Src to node Trg (0 = environment) along segments SF(1..nSeg), with
    ''' its name and parameters asked for as a new node's are; cancelling either drops it. Its
    ''' value starts at 1, as the stream editor takes no zero.
    ''' </summary>
    Sub StartNewStrm(ByVal Src As Integer, ByVal Trg As Integer, ByVal nSeg As Integer)
        ' If the name is refused, nothing has been changed yet.
        If Not IsNameOK("S", -1, "") Then Exit Sub

        ' The count grows before UpdateArrays, so the arrays have a slot at the new index i.
        BDT.Strm.n = BDT.Strm.n + 1
        UpdateArrays()
        Dim i As Integer = BDT.Strm.n
        BDT.Strm.ID(i) = CRTF.NameZ
        BDT.Strm.Desc(i) = "" : BDT.Strm.Tp(i) = ValTP.n : BDT.Strm.InV(i) = 1 : BDT.Strm.MErr(i) = 0
        BDT.Strm.OrigSet(i) = "" : BDT.Strm.ImpRef(i) = "" : BDT.Strm.ExpTag(i) = ""
        BDT.SN1(i) = Src : BDT.SN2(i) = Trg
        ' MS(i) points to the stream itself, and the EnS, HyS and StS flags start at 0.
        BDT.MS(i) = i : BDT.EnS(i) = 0 : BDT.HyS(i) = 0 : BDT.StS(i) = 0
        ' With a single component, it gets type ValTP.f and the value RecalcC gives for 100 "%" in
        ' BDT.U.Conc.
        If BDT.C.n = 1 Then
            BDT.C.Tp(i, 1) = ValTP.f
            BDT.C.InV(i, 1) = RecalcC("%", BDT.U.Conc, 100)
        End If
        ' Segments, colour, incidence and dependent counts are all set before the editor opens, so
        ' IsStrmParOK sees the stream as complete.
        TakeNewSegments(i, nSeg)
        SetColor_Strm(i)
        IncidStreams()
        CountDependentStreams()

        ' If the editor rejects the stream, the count drops by one, removing the last index, and
        ' the arrays, incidence and dependent counts are rebuilt.
        If Not IsStrmParOK(BDT.Strm.ID(i), BDT.Strm.Tp(i), Str(CSng(BDT.Strm.InV(i))), i, 3, BDT.Strm.MErr(i)) Then
            BDT.Strm.n = BDT.Strm.n - 1
            UpdateArrays()
            IncidStreams()
            CountDependentStreams()
            Exit Sub
        End If
        ' The energy, hydraulic and stock counts are refreshed only for an accepted stream.
        BDT.nEnS = EnergyStreamsCount() : BDT.nHyS = HydraulicStreamsCount() : BDT.nStS = StockStreamsCount(True)
        BDT.Solved = False
        TSK.TaskChanged = True
    End Sub

    ''' <summary>
    ''' Stream StrmPos takes segments SF(1..nSeg), drawn from its source to its target.
    ''' </summary>
    Sub TakeNewSegments(ByVal StrmPos As Integer, ByVal nSeg As Integer)
        GUI.PPL(StrmPos) = nSeg
        ' SDir is reset to 1 because SF always runs from source to target. StrmUp's mode 300
        ' starts SF(1) at the source end whatever the old SDir was.
        GUI.SDir(StrmPos) = 1
        For j As Integer = 1 To nSeg
            GUI.X1F(StrmPos, j) = SF(j).X1 : GUI.Y1F(StrmPos, j) = SF(j).Y1
            GUI.X2F(StrmPos, j) = SF(j).X2 : GUI.Y2F(StrmPos, j) = SF(j).Y2
        Next
        ' The label is placed only after all segment coordinates are stored.
        LabelPos_Strm(StrmPos, 0)
        TSK.TaskChanged = True
    End Sub

#End Region

End Class

End Namespace
