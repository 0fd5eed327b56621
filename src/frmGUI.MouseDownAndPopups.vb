' Reacts to mouse presses and right-clicks on the drawing form, using the shared WorkMode state.
' WorkMode.wMode decides which of DescDown, ExchDown, NodeDown or StrmDown acts, and
' WorkMode.OMode decides the step inside it. A handled press usually records the press point in
' NewLine/NewBox, L_X1old/L_Y1old or MouseBeg, draws a preview shape, moves OMode on (for example
' 100 to 101, or 700 to 701 or 800) and refreshes the status through GUI_ModeMess. EditListOf and
' FindAndMark run the frmSelec dialog around a saved copy of SEL. The Popup methods rebuild a
' right-click menu from a main menu's items and keep it in L_PopupLast so it is disposed when
' replaced.
Imports Torlafen.Net.M02_Declar
Imports Torlafen.Net.M03_Declar2
Imports Torlafen.Net.M05_Common
Imports Torlafen.Net.M07_Common3
Imports Torlafen.Net.M11_DESC2
Imports Torlafen.Net.M18_GUI
Imports Torlafen.Net.M19_Draw
Imports Torlafen.Net.M59_OutXYZ
Imports Torlafen.Net.M80_FileINI
Imports Torlafen.Net.M82_Libra
Imports Torlafen.Net.M84_Libra2

Namespace Torlafen.Net
Partial Public Class frmGUI
    Inherits Form

#Region "Manejo Mouse"

    ''' <summary>
    '''  Proceso de acciones en función del estado y el momento del pulsado de tecla
    ''' </summary>
    Sub DescDown(ByVal Button As MouseButtons, ByVal Shift As Integer, ByVal X As Single, ByVal Y As Single)
        ' Acts only while wMode is 5; in any other mode the press is ignored here.
        If WorkMode.wMode <> 5 Then Exit Sub
        Select Case WorkMode.OMode
            Case 100

                ' In OMode 100 the press only records the start point and refreshes the message;
                ' unlike ExchDown and NodeDown, OMode is left at 100.
                StoreCoordinates(Shift, X, Y)
                GUI_ModeMess()

            Case 700
                Dim xIni As Single
                Dim yIni As Single

                Dim xFin As Single
                Dim yFin As Single

                Dim Lim As Integer = 0

                ' Needs a positive L_ActDesc; zero or negative leaves OMode at 700 and draws
                ' nothing.
                If L_ActDesc > 0 Then
                    ' OMode is changed before GUI_ModeMess so the message reflects the new step.
                    WorkMode.OMode = 701

                    GUI_ModeMess()

                    ' DescFramePosition fills the four bounds by reference (Lim is 0); they size
                    ' the frame redraw and the box outline that follow.
                    DescFramePosition(L_ActDesc, Lim, xIni, yIni, xFin, yFin)
                    ' The frame is passed the negated index plus its width and height; bounds
                    ' (10,20)-(110,70) give 100 by 50.
                    DrawDescFrame(0 - L_ActDesc, xFin - xIni, yFin - yIni)
                    DrawBoxShape(xIni, yIni, xFin, yFin, True)

                    ' The press point is kept as the reference for later pointer movement.
                    L_X1old = X
                    L_Y1old = Y
                End If


            ' OModes 1000, 1100 and 1700 are accepted but do nothing.
            Case 1000
            Case 1100

            Case 1700

        End Select

    End Sub
    ''' <summary>Proceso de acciones en función del estado y el momento del pulsado de tecla
    ''' <param name="Button"> Tecla pulsada</param>
    ''' <param name="Shift"> estado de las teclas especiales</param>
    ''' <param name="X"> Posición Eje X</param>
    ''' <param name="Y"> Posición Eje Y</param>
    ''' <remarks></remarks>

    Sub ExchDown(ByVal Button As MouseButtons, ByVal Shift As Integer, ByVal X As Single, ByVal Y As Single)
        ' Acts only while wMode is 4.
        If WorkMode.wMode <> 4 Then Exit Sub
        Select Case WorkMode.OMode
            Case 100
                ' Once BDT.Exch.n reaches Max.NE, a new item is refused with message 324 and OMode
                ' stays at 100.
                If BDT.Exch.n >= Max.NE Then
                    Dim strMsg As String = Msg(324, -1)
                    ShowError(strMsg, GetTaskCapt(False, True))
                    Exit Sub
                End If

                ' The circle preview uses the raw press point with radius NodeStrip: press (50,60)
                ' with NodeStrip 5 gives box (45,55)-(55,65). NewBox, in contrast, holds Y minus
                ' G_MenuH.
                StoreCoordinates(Shift, X, Y)
                DrawCircShape(X - NodeStrip, Y - NodeStrip, X + NodeStrip, Y + NodeStrip, True)
                WorkMode.OMode = 101
                GUI_ModeMess()

            Case 700
                ' Needs a positive L_ActExch; otherwise the press does nothing.
                If L_ActExch <= 0 Then Exit Sub
                ' A True result from NodeSizing_Circ for the press point selects OMode 800,
                ' otherwise 701; the reference point chosen below depends on this.
                If NodeSizing_Circ(L_ActExch, X, Y) Then
                    WorkMode.OMode = 800
                Else
                    WorkMode.OMode = 701
                End If
                GUI_ModeMess()

                ' G_FColor is swapped for CFG.BColor only for this DrawExch call and restored
                ' straight after, so later drawing keeps the normal colour.
                Dim OldFColor As Integer = G_FColor
                G_FColor = CFG.BColor
                DrawExch(L_ActExch, DRW.FNode, 0)
                G_FColor = OldFColor
                ' NewBox becomes the circle's bounding square in screen units: subtract ZM.X1/Y1,
                ' then scale by FactX/FactY. With xCTR 100, ZM.X1 40, rCirc 10 and FactX 2, X1 =
                ' (100-40-10)*2 = 100 and Width = 2*10*2 = 40.
                NewBox.X1 = ((GUI.xCTR(L_ActExch) - ZM.X1 - GUI.rCirc(L_ActExch)) * ZM.FactX)
                NewBox.Y1 = ((GUI.yCTR(L_ActExch) - ZM.Y1 - GUI.rCirc(L_ActExch)) * ZM.FactY)
                NewBox.Width = (2 * GUI.rCirc(L_ActExch) * ZM.FactX)
                NewBox.Height = (2 * GUI.rCirc(L_ActExch) * ZM.FactY)
                ' Draws the same bounding square, computed inline, as the circle outline.
                DrawCircShape((GUI.xCTR(L_ActExch) - ZM.X1 - GUI.rCirc(L_ActExch)) * ZM.FactX, (GUI.yCTR(L_ActExch) - ZM.Y1 - GUI.rCirc(L_ActExch)) * ZM.FactY, (GUI.xCTR(L_ActExch) - ZM.X1 + GUI.rCirc(L_ActExch)) * ZM.FactX, (GUI.yCTR(L_ActExch) - ZM.Y1 + GUI.rCirc(L_ActExch)) * ZM.FactY, True)

                ' MouseBeg keeps the raw press point in both OModes.
                MouseBeg.X = X
                MouseBeg.Y = Y
                ' For 800 the reference is the circle centre on screen, e.g. (100-40)*2 = 120. For
                ' 701 it is the press point itself.
                If WorkMode.OMode = 800 Then
                    L_X1old = (GUI.xCTR(L_ActExch) - ZM.X1) * ZM.FactX
                    L_Y1old = (GUI.yCTR(L_ActExch) - ZM.Y1) * ZM.FactY
                ElseIf WorkMode.OMode = 701 Then
                    L_X1old = X
                    L_Y1old = Y
                End If

            ' OModes 800 to 1800 listed here are accepted but change nothing.
            Case 800

            Case 900

            Case 1000

            Case 1100

            Case 1200

            Case 1300

            Case 1400


            Case 1500

            Case 1600


            Case 1650

            Case 1660


            Case 1700

            Case 1800

        End Select


    End Sub
    Sub NodeDown(ByVal Button As MouseButtons, ByVal Shift As Integer, ByVal X As Single, ByVal Y As Single)
        Dim strMsg As String = ""
        ' Acts only while wMode is 2.
        If WorkMode.wMode <> 2 Then Exit Sub
        Select Case WorkMode.OMode
            Case 100
                ' At Max.NN items, a new one is refused with message 319 followed by the limit in
                ' parentheses.
                If BDT.Node.n >= Max.NN Then
                    strMsg = Msg(319, -1) & " (" & Max.NN & ")"
                    ShowError(strMsg, GetTaskCapt(False, True))
                    Exit Sub
                End If

                ' A new item is started only when L_ActNode is 0; otherwise message 361 is shown
                ' and OMode stays at 100.
                If L_ActNode = 0 Then
                    StoreCoordinates(Shift, X, Y)
                    ' The starting preview is a square of side 3*NodeStrip at NewBox's corner,
                    ' which StoreCoordinates just set. With NodeStrip 4 it is 12 pixels wide.
                    DrawBoxShape(NewBox.X1, NewBox.Y1, NewBox.X1 + 3 * NodeStrip, NewBox.Y1 + 3 * NodeStrip, True)
                    WorkMode.OMode = 101
                    GUI_ModeMess()
                Else
                    strMsg = Msg(361, -1)
                    ShowError(strMsg, GetTaskCapt(False, True))
                End If

            Case 700
                If L_ActNode <= 0 Then
                    Exit Sub
                End If
                ' A True result from NodeSizing_Rect selects OMode 800, otherwise 701. NodeMoveBeg
                ' then receives that choice.
                If NodeSizing_Rect(L_ActNode, X, Y) Then
                    WorkMode.OMode = 800
                Else
                    WorkMode.OMode = 701
                End If
                ' MouseBeg is set before the frame redraw and NodeMoveBeg, so both start from the
                ' same press point.
                MouseBeg.X = X
                MouseBeg.Y = Y
                GUI_ModeMess()
                DrawNodeFrame(0 - L_ActNode)
                NodeMoveBeg(WorkMode.OMode, L_ActNode, X, Y)

            Case 800
            Case 900

            Case 1000

            Case 1100

            ' Select Case does not fall through, so 1200 to 1500 do nothing; only 1600 runs the
            ' code below.
            Case 1200
            Case 1300
            Case 1400
            Case 1500
            Case 1600
                ' In OMode 1600 the same starting square as in OMode 100 is drawn and OMode moves
                ' to 1601, without a GUI_ModeMess refresh.
                StoreCoordinates(Shift, X, Y)
                DrawBoxShape(NewBox.X1, NewBox.Y1, NewBox.X1 + 3 * NodeStrip, NewBox.Y1 + 3 * NodeStrip, True)
                WorkMode.OMode = 1601

            ' For 1650/1660 the press point does not place the box. Its corner comes from
            ' ZM.LimX1/LimY1 in screen units. G_MenuH is added so the subtraction in
            ' StoreCoordinates cancels it.
            Case 1650, 1660

                Dim X1 As Integer = (ZM.LimX1 * ZM.FactX)
                Dim Y1 As Integer = CInt(ZM.LimY1 * ZM.FactY) + G_MenuH

                StoreCoordinates(Shift, X1, Y1)
                ' The box first spans the limits and is then enlarged so height is at least width
                ' times ZM.ZoomXtoY. Width 200, height 100 and ratio 0.75 raise height to 150; the
                ' width test (200 < 150/0.75) then fails. Neither side ever shrinks.
                Dim boxWidth As Double = CInt((ZM.LimX2 - ZM.LimX1) * ZM.FactX)
                Dim boxHeight As Double = CInt((ZM.LimY2 - ZM.LimY1) * ZM.FactY)
                If boxHeight < boxWidth * ZM.ZoomXtoY Then boxHeight = boxWidth * ZM.ZoomXtoY
                If boxWidth < boxHeight / ZM.ZoomXtoY Then boxWidth = boxHeight / ZM.ZoomXtoY

                NewBox.Width = CInt(boxWidth)
                NewBox.Height = CInt(boxHeight)

                DrawBoxShape(NewBox.X1, NewBox.Y1, NewBox.X1 + NewBox.Width, NewBox.Y1 + NewBox.Height, True)
                ' The actual press point is saved in MouseOld because X and Y are overwritten
                ' next.
                MouseOld.X = X
                MouseOld.Y = Y

                ' The pointer is moved to the box's far corner (NewBox.X1 + Width, NewBox.Y1 +
                ' Height).
                X = NewBox.X1 + NewBox.Width
                Y = NewBox.Y1 + NewBox.Height
                SetMousePointer(X, Y)

                ' Each variant advances to its own follow-up step: 1650 to 1651 and 1660 to 1661.
                If WorkMode.OMode = 1650 Then
                    WorkMode.OMode = 1651
                Else
                    WorkMode.OMode = 1661
                End If


            Case 1700
            Case 1800

            ' OMode 2000 starts a one-pixel box at the press point and moves to 2001.
            Case 2000
                StoreCoordinates(Shift, X, Y)
                DrawBoxShape(X, Y, X + 1, Y + 1, True)
                WorkMode.OMode = 2001

            Case 2002

                ' OMode 2002 passes the press point to IsAreaDown and makes no other change here.
                If Not IsAreaDown(X, Y) Then Exit Sub

        End Select

    End Sub
    ''' <summary>Proceso de acciones en función del estado y el momento del pulsado de tecla
    ''' <param name="Button"> Tecla pulsada</param>
    ''' <param name="Shift"> estado de las teclas especiales</param>
    ''' <param name="X"> Posición Eje X</param>
    ''' <param name="Y"> Posición Eje Y</param>
    ''' <remarks></remarks>
    Sub StrmDown(ByVal Button As MouseButtons, ByVal Shift As Integer, ByVal X As Single, ByVal Y As Single)
        ' Filled by StrmFramePosition in OMode 700.
        Dim xIni As Single
        Dim yIni As Single
        Dim xFin As Single
        Dim yFin As Single
        ' Acts only while wMode is 3.
        If WorkMode.wMode <> 3 Then Exit Sub
        Select Case WorkMode.OMode
            Case 700

                ' Needs a positive L_ActStrm; otherwise the press does nothing.
                If L_ActStrm <= 0 Then Exit Sub
                WorkMode.OMode = 701
                GUI_ModeMess()
                ' StrmFramePosition fills the four bounds by reference; they size the box outline
                ' drawn below.
                StrmFramePosition(L_ActStrm, 0, xIni, yIni, xFin, yFin)
                ' CFG.SColorL is swapped for the editing colour only while DrawStrmLabel runs,
                ' then restored so other labels keep their colour.
                Dim Old As Integer = CFG.SColorL
                CFG.SColorL = GetEditingColor(Math.Abs(L_ActStrm))
                DrawStrmLabel(Math.Abs(L_ActStrm))
                CFG.SColorL = Old
                DrawBoxShape(xIni, yIni, xFin, yFin, True)
                ' The press point is kept as the reference for later pointer movement.
                L_X1old = X
                L_Y1old = Y

        End Select


    End Sub

    ''' <summary>
    ''' Copies the press point into NewLine and NewBox, subtracting G_MenuH from Y: Y 130 with
    ''' G_MenuH 24 stores 106. When Shift is 2, NewLine keeps its current end point and only its
    ''' start moves. Any other value collapses the line onto the point. NewBox always restarts at
    ''' zero size.
    ''' </summary>
    Sub StoreCoordinates(ByVal Shift As Integer, ByVal X As Single, ByVal Y As Single)

        NewLine.X1 = X
        NewLine.Y1 = Y - G_MenuH

        If Shift <> 2 Then NewLine.X2 = X
        If Shift <> 2 Then NewLine.Y2 = Y - G_MenuH

        NewBox.X1 = X
        NewBox.Y1 = Y - G_MenuH
        NewBox.Width = 0
        NewBox.Height = 0

    End Sub

#End Region

    ''' <summary>
    ''' Shows frmSelec for strVarTP repeatedly until it closes with anything other than OK. After
    ''' each OK, ItemParams runs and vItem's value is written to SEL.SelPos before the dialog
    ''' reopens. SEL is saved first and restored at the end, and OMode is reset to 0.
    ''' </summary>
    Sub EditListOf(ByVal strVarTP As String)

        Dim vItem As Integer
        Dim frmE As frmSelec
        Dim result As DialogResult

        ' Everything the dialogs change in SEL is undone at the end by restoring this copy.
        SEL_Old = CloneObj(SEL)
        SEL.SelPos = 0
        SEL.SelID = ""

        Do
            ' DstTP is reset before every showing, so the dialog always lists strVarTP items.
            SEL.DstTP = strVarTP
            frmE = New frmSelec()
            result = frmE.ShowDialog()
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed here
            ' on each pass.
            frmE.Dispose()

            'Toma los valores de retorno si el diálogo fué cerrado con OK
            If result <> DialogResult.OK Then
                Exit Do
            Else
                ItemParams(strVarTP, vItem)
                SEL.SelPos = vItem
            End If


        Loop

        ' Leaving the loop also ends the current step: OMode 0, refreshed message and default
        ' cursor.
        WorkMode.OMode = 0
        GUI_ModeMess()
        CursorDefault2Current()
        SEL = CloneObj(SEL_Old)


    End Sub

    ''' <summary>Busca y marca un objeto entre los de los listados de elementos</summary>
    ''' <returns>None</returns>
    ''' <remarks>None</remarks>
    Sub FindAndMark(ByVal strVarTP As String)

        ' Shows frmSelec once; Cancel restores SEL and leaves. On OK the chosen SelID is looked up
        ' in the ID list for "N", "S" or "E" and the found index is marked. Any other code leaves
        ' vItem at 0 for MarkItem.
        Dim vItem As Integer
        Dim frmE As frmSelec
        Dim result As DialogResult

        SEL_Old = CloneObj(SEL)
        SEL.SelPos = 0
        SEL.SelID = ""

        SEL.DstTP = strVarTP
        frmE = New frmSelec()
        result = frmE.ShowDialog()
        frmE.Dispose()

        'Toma los valores de retorno se el diálogo es cerrado con OK
        If result <> DialogResult.OK Then
            SEL = CloneObj(SEL_Old)
            Exit Sub
        End If

        ' The type code picks which BDT ID list is searched; GetVectorIdx gets 1 and the chosen
        ' SelID.
        Select Case strVarTP
            Case "N"
                vItem = GetVectorIdx(1, SEL.SelID, BDT.Node.ID)
            Case "S"
                vItem = GetVectorIdx(1, SEL.SelID, BDT.Strm.ID)
            Case "E"
                vItem = GetVectorIdx(1, SEL.SelID, BDT.Exch.ID)
        End Select

        MarkItem(strVarTP, vItem)


        ' SEL is restored on success too, so the dialog's choice lasts only for this lookup.
        SEL = CloneObj(SEL_Old)

    End Sub


    ''' <summary>
    ''' Right button only. A disabled mnuExchangers gives an error beep and no menu. Otherwise wMode
    ''' becomes 4 and a popup is built by copying the menu's items.
    ''' </summary>
    Sub PopupExch(ByVal Control As Form, ByVal e As MouseEventArgs)

        If e.Button <> MouseButtons.Right Then Exit Sub
        If mnuExchangers.Enabled = False Then
            ErrBeep()
        Else
            WorkMode.wMode = 4
            ' Enable1 is false in G_VariMode; Enable2 needs TSK.AppVersion 3 or higher. Both go to
            ' SetMenuExchangers before the items are copied.
            Dim Enable1 As Boolean = (G_VariMode = False)
            Dim Enable2 As Boolean = (TSK.AppVersion >= 3)
            SetMenuExchangers(Enable1, Enable2)
            ' Entry 4 also needs at least one item in BDT.Exch, applied after SetMenuExchangers.
            mnuExchangers4.Enabled = Enable1 AndAlso BDT.Exch.n > 0

            Dim mnu As New ContextMenuStrip
            ' Q counts every drop-down entry, separators included, so each case number is a
            ' position in the list. A menu item at a position with no case is copied without a
            ' Click handler.
            Dim Q As Integer = -1
            For Each itm In mnuExchangers.DropDownItems
                Dim t As Type = itm.GetType
                Q += 1
                If t Is GetType(ToolStripMenuItem) Then
                    Dim mm As New ToolStripMenuItem
                    mm.Name = CType(itm, ToolStripMenuItem).Name
                    mm.Text = CType(itm, ToolStripMenuItem).Text
                    mnu.Items.Add(mm)
                    Select Case Q
                        Case 0
                            ' Each copy is enabled only if both the parent menu and its matching
                            ' source entry are enabled, and it reuses that entry's Click handler.
                            mm.Enabled = mnuExchangers.Enabled And mnuExchangers0.Enabled
                            AddHandler mm.Click, AddressOf mnuExchangers0_Click
                        Case 1
                            mm.Enabled = mnuExchangers.Enabled And mnuExchangers1.Enabled
                            AddHandler mm.Click, AddressOf mnuExchangers1_Click
                        Case 2
                            mm.Enabled = mnuExchangers.Enabled And mnuExchangers2.Enabled
                            AddHandler mm.Click, AddressOf mnuExchangers2_Click
                        Case 3
                            mm.Enabled = mnuExchangers.Enabled And mnuExchangers3.Enabled
                            AddHandler mm.Click, AddressOf mnuExchangers3_Click
                        Case 4
                            mm.Enabled = mnuExchangers.Enabled And mnuExchangers4.Enabled
                            AddHandler mm.Click, AddressOf mnuExchangers4_Click
                        Case 6
                            mm.Enabled = mnuExchangers.Enabled And mnuExchangers6.Enabled
                            AddHandler mm.Click, AddressOf mnuExchangers6_Click
                        Case 7
                            mm.Enabled = mnuExchangers.Enabled And mnuExchangers7.Enabled
                            AddHandler mm.Click, AddressOf mnuExchangers7_Click
                        Case 8
                            mm.Enabled = mnuExchangers.Enabled And mnuExchangers8.Enabled
                            AddHandler mm.Click, AddressOf mnuExchangers8_Click
                        Case 9
                            mm.Enabled = mnuExchangers.Enabled And mnuExchangers9.Enabled
                            AddHandler mm.Click, AddressOf mnuExchangers9_Click
                        Case 11
                            mm.Enabled = mnuExchangers.Enabled And mnuExchangers11.Enabled
                            AddHandler mm.Click, AddressOf mnuExchangers11_Click
                        Case 12
                            mm.Enabled = mnuExchangers.Enabled And mnuExchangers12.Enabled
                            AddHandler mm.Click, AddressOf mnuExchangers12_Click
                        Case 13
                            mm.Enabled = mnuExchangers.Enabled And mnuExchangers13.Enabled
                            AddHandler mm.Click, AddressOf mnuExchangers13_Click

                    End Select
                ElseIf t Is GetType(ToolStripSeparator) Then
                    ' Separators are copied so the popup keeps the main menu's grouping.
                    Dim sp As New ToolStripSeparator
                    sp.Name = CType(itm, ToolStripSeparator).Name
                    sp.Text = CType(itm, ToolStripSeparator).Text
                    mnu.Items.Add(sp)
                End If

            Next
            ' The previous popup is disposed before being replaced, so only the newest one stays
            ' alive.
            If L_PopupLast IsNot Nothing Then L_PopupLast.Dispose()
            L_PopupLast = mnu
            ' The popup becomes the form's context menu and opens at the click point in the form's
            ' coordinates.
            Control.ContextMenuStrip = mnu
            Control.ContextMenuStrip.Show(Control, New Point(e.X, e.Y))
            ' RMouse keeps where the right-click happened.
            RMouse.X = e.X
            RMouse.Y = e.Y
            ' Show returns at once, so in G_VariMode wMode is already 7 before any item is
            ' clicked.
            If G_VariMode = True Then WorkMode.wMode = 7

        End If

    End Sub

    ''' <summary>
    ''' Same popup build as PopupExch for mnuNodes, with wMode set to 2.
    ''' </summary>
    Sub PopupNode(ByVal Control As Form, ByVal e As MouseEventArgs)

        If e.Button <> MouseButtons.Right Then Exit Sub
        If Me.mnuNodes.Enabled = False Then
            ErrBeep()
        Else


            ' Enable1 reads wMode before it is overwritten with 2 below; a wMode of 6, or
            ' G_VariMode, disables it.
            Dim Enable1 As Boolean = WorkMode.wMode <> 6 AndAlso G_VariMode = False
            Dim Enable2 As Boolean = (TSK.AppVersion >= 3)

            WorkMode.wMode = 2

            SetMenuNodes(Enable1, Enable2)

            Dim mnu As New ContextMenuStrip
            Dim Q As Integer = -1
            For Each itm In mnuNodes.DropDownItems
                Dim t As Type = itm.GetType
                Q += 1
                If t Is GetType(ToolStripMenuItem) Then
                    Dim mm As New ToolStripMenuItem
                    mm.Name = CType(itm, ToolStripMenuItem).Name
                    mm.Text = CType(itm, ToolStripMenuItem).Text
                    mnu.Items.Add(mm)
                    Select Case Q
                        Case 0
                            mm.Enabled = mnuNodes.Enabled And mnuNodes0.Enabled
                            AddHandler mm.Click, AddressOf mnuNodes0_Click
                        Case 1
                            mm.Enabled = mnuNodes.Enabled And mnuNodes1.Enabled
                            AddHandler mm.Click, AddressOf mnuNodes1_Click
                        Case 2
                            mm.Enabled = mnuNodes.Enabled And mnuNodes2.Enabled
                            AddHandler mm.Click, AddressOf mnuNodes2_Click
                        Case 3
                            mm.Enabled = mnuNodes.Enabled And mnuNodes3.Enabled
                            AddHandler mm.Click, AddressOf mnuNodes3_Click
                        Case 4
                            ' Position 4 is always enabled, whatever the state of the parent or
                            ' source entry.
                            mm.Enabled = True
                            AddHandler mm.Click, AddressOf mnuNodes4_Click
                        Case 6
                            mm.Enabled = mnuNodes.Enabled And mnuNodes6.Enabled
                            AddHandler mm.Click, AddressOf mnuNodes6_Click
                        Case 7
                            mm.Enabled = mnuNodes.Enabled And mnuNodes7.Enabled
                            AddHandler mm.Click, AddressOf mnuNodes7_Click
                        Case 9
                            mm.Enabled = mnuNodes.Enabled And mnuNodes9.Enabled
                            AddHandler mm.Click, AddressOf mnuNodes9_Click
                        Case 10
                            mm.Enabled = mnuNodes.Enabled And mnuNodes10.Enabled
                            AddHandler mm.Click, AddressOf mnuNodes10_Click
                        Case 11
                            mm.Enabled = mnuNodes.Enabled And mnuNodes11.Enabled
                            AddHandler mm.Click, AddressOf mnuNodes11_Click
                        Case 12
                            mm.Enabled = mnuNodes.Enabled And mnuNodes12.Enabled
                            AddHandler mm.Click, AddressOf mnuNodes12_Click
                        Case 14
                            mm.Enabled = mnuNodes.Enabled And mnuNodes14.Enabled
                            AddHandler mm.Click, AddressOf mnuNodes14_Click
                        Case 15
                            mm.Enabled = mnuNodes.Enabled And mnuNodes15.Enabled
                            AddHandler mm.Click, AddressOf mnuNodes15_Click
                        Case 16
                            mm.Enabled = mnuNodes.Enabled And mnuNodes16.Enabled
                            AddHandler mm.Click, AddressOf mnuNodes16_Click

                    End Select
                ElseIf t Is GetType(ToolStripSeparator) Then
                    Dim sp As New ToolStripSeparator
                    sp.Name = CType(itm, ToolStripSeparator).Name
                    sp.Text = CType(itm, ToolStripSeparator).Text
                    mnu.Items.Add(sp)
                End If

            Next
            If L_PopupLast IsNot Nothing Then L_PopupLast.Dispose()
            L_PopupLast = mnu
            Control.ContextMenuStrip = mnu
            Control.ContextMenuStrip.Show(Control, New Point(e.X, e.Y))
            RMouse.X = e.X
            RMouse.Y = e.Y
            If G_VariMode = True Then WorkMode.wMode = 7

        End If

    End Sub

    ''' <summary>
    ''' Same popup build for mnuStreams with wMode 3; a disabled menu just returns, without the beep
    ''' used by the other popups.
    ''' </summary>
    Sub PopupStrm(ByVal Control As Form, ByVal e As MouseEventArgs)

        If e.Button <> MouseButtons.Right Then Exit Sub
        If Me.mnuStreams.Enabled = False Then Exit Sub

        WorkMode.wMode = 3
        Dim Enable1 As Boolean = G_VariMode = False
        Dim Enable2 As Boolean = (TSK.AppVersion >= 3)
        SetMenuStreams(Enable1, Enable2)

        Dim mnu As New ContextMenuStrip
        Dim Q As Integer = -1
        For Each itm In mnuStreams.DropDownItems
            Dim t As Type = itm.GetType
            Q += 1
            If t Is GetType(ToolStripMenuItem) Then
                Dim mm As New ToolStripMenuItem
                mm.Name = CType(itm, ToolStripMenuItem).Name
                mm.Text = CType(itm, ToolStripMenuItem).Text
                mnu.Items.Add(mm)
                Select Case Q
                    Case 0
                        mm.Enabled = mnuStreams.Enabled And mnuStreams0.Enabled
                        AddHandler mm.Click, AddressOf mnuStreams0_Click
                    Case 1
                        mm.Enabled = mnuStreams.Enabled And mnuStreams1.Enabled
                        AddHandler mm.Click, AddressOf mnuStreams1_Click
                    Case 2
                        mm.Enabled = mnuStreams.Enabled And mnuStreams2.Enabled
                        AddHandler mm.Click, AddressOf mnuStreams2_Click
                    Case 3
                        mm.Enabled = mnuStreams.Enabled And mnuStreams3.Enabled
                        AddHandler mm.Click, AddressOf mnuStreams3_Click
                    Case 4
                        mm.Enabled = mnuStreams.Enabled And mnuStreams4.Enabled
                        AddHandler mm.Click, AddressOf mnuStreams4_Click
                    Case 5
                        mm.Enabled = mnuStreams.Enabled And mnuStreams5.Enabled
                        AddHandler mm.Click, AddressOf mnuStreams5_Click
                    Case 6
                        ' Position 6 is always enabled, whatever the state of the parent or source
                        ' entry.
                        mm.Enabled = True
                        AddHandler mm.Click, AddressOf mnuStreams6_Click
                    Case 8
                        mm.Enabled = mnuStreams.Enabled And mnuStreams8.Enabled
                        AddHandler mm.Click, AddressOf mnuStreams8_Click
                    Case 9
                        mm.Enabled = mnuStreams.Enabled And mnuStreams9.Enabled
                        AddHandler mm.Click, AddressOf mnuStreams9_Click
                    Case 10
                        mm.Enabled = mnuStreams.Enabled And mnuStreams10.Enabled
                        AddHandler mm.Click, AddressOf mnuStreams10_Click
                    Case 12
                        mm.Enabled = mnuStreams.Enabled And mnuStreams12.Enabled
                        AddHandler mm.Click, AddressOf mnuStreams12_Click
                    Case 13
                        mm.Enabled = mnuStreams.Enabled And mnuStreams13.Enabled
                        AddHandler mm.Click, AddressOf mnuStreams13_Click
                    Case 14
                        mm.Enabled = mnuStreams.Enabled And mnuStreams14.Enabled
                        AddHandler mm.Click, AddressOf mnuStreams14_Click

                End Select
            ElseIf t Is GetType(ToolStripSeparator) Then
                Dim sp As New ToolStripSeparator
                sp.Name = CType(itm, ToolStripSeparator).Name
                sp.Text = CType(itm, ToolStripSeparator).Text
                mnu.Items.Add(sp)
            End If

        Next
        If L_PopupLast IsNot Nothing Then L_PopupLast.Dispose()
        L_PopupLast = mnu
        Control.ContextMenuStrip = mnu
        Control.ContextMenuStrip.Show(Control, New Point(e.X, e.Y))
        RMouse.X = e.X
        RMouse.Y = e.Y
        If G_VariMode = True Then WorkMode.wMode = 7

    End Sub

End Class
End Namespace
