' Drawing and hit-testing helpers for a flowsheet editor's nodes, exchangers, streams and notes.
' Stored positions are in drawing units and become form client pixels as (value - ZM.X1) *
' ZM.FactX, with the drawing lying G_MenuH below the form top. Drag routines move stream ends by
' the mouse delta MouseNow - MouseBeg, converted back to drawing units. StartNewNode and
' StartNewExch grow the BDT arrays, validate the new item and shrink them again on failure.
' GUI_ModeMess turns the current WorkMode into status text, and the thin frmGUI wrappers drop any
' exception raised by the form.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Namespace Torlafen.Net
Partial Module M18_GUI
    ''' <summary>
    ''' Shared surface that ReturnRectangle draws on and that MinNodeSize and MinExchSize measure
    ''' text with; it must be set before those calls, because only ReturnRectangle catches a
    ''' failure.
    ''' </summary>
    Public gr As System.Drawing.Graphics 'graphics
    ''' <summary>
    ''' Image that ReturnRectangle copies back at scale 1; its Finally sets it to Nothing, so each
    ''' bitmap is drawn at most once.
    ''' </summary>
    Public bmBubble As System.Drawing.Bitmap
    ''' <summary>
    ''' Cached whole-screen capture: TakeWholeImage fills it only while it is Nothing, and
    ''' ReturnRectangle reads from it when scaling.
    ''' </summary>
    Public bmScreen As System.Drawing.Bitmap

    ''' <summary>
    ''' Restores a rectangle on the form and on gr. At scale 1 it draws bmBubble shifted down by
    ''' G_MenuH; otherwise it copies a scaled region of bmScreen. Example with X1=10, Y1=20, X2=110,
    ''' Y2=70, scale 2 and G_TitlH=30: source (20, 100, 200, 160), destination (10, 20, 100, 80).
    ''' </summary>
    Public Sub ReturnRectangle()
        Dim ScaleWidth As Double, ScaleHeight As Double
        Dim X As Integer, Y As Integer
        Dim X1 As Single, Y1 As Single, X2 As Single, Y2 As Single

        If bmBubble Is Nothing Then
            SaveDebug("ReturnRectangle: bitmap nothing")
            Exit Sub
        End If
        ' These early exits leave the Try block unentered, so bmBubble is kept and the cursor is
        ' not reset.
        If bmBubble.Width = 0 Or bmBubble.Height = 0 Then Exit Sub

        X = 0 : Y = 0
        ' ReadScreenParams supplies ScaleWidth and ScaleHeight; only when both are exactly 1 is
        ' the bubble bitmap drawn directly.
        ReadScreenParams(X, Y, ScaleWidth, ScaleHeight, False)

        Try
            ReturnRectanglePosition(X1, Y1, X2, Y2)
            If ScaleWidth = 1 And ScaleHeight = 1 Then
                ' Both the form's own graphics and gr receive the same image, so the visible
                ' window and gr's target stay alike.
                frmGUI.CreateGraphics.DrawImage(bmBubble, X1, Y1 + G_MenuH, X2 - X1, Y2 - Y1)
                gr.DrawImage(bmBubble, X1, Y1 + G_MenuH, X2 - X1, Y2 - Y1)
            Else
                Dim source As New RectangleF(X1 * ScaleWidth, (Y1 + G_TitlH) * ScaleHeight, (X2 - X1) * ScaleWidth, (Y2 - Y1 + G_TitlH) * ScaleHeight)
                Dim destination As New RectangleF(X1, Y1, X2 - X1, Y2 - Y1 + G_TitlH)
                gr.DrawImage(bmScreen, destination, source, GraphicsUnit.Pixel)
                frmGUI.CreateGraphics.DrawImage(bmScreen, destination, source, GraphicsUnit.Pixel)
            End If

        Catch ex As Exception
            ErrBeep()
            SaveDebug("CaptureRectangle: " & ex.Message)
        Finally
            ' Runs after either drawing path and after a caught error alike.
            bmBubble = Nothing
            CursorDefault2Current()
        End Try
    End Sub

    ''' <summary>
    ''' Captures the screen once, sized by ReadPixels, then hands the same Bitmap instance to every
    ''' caller until bmScreen is reset elsewhere.
    ''' </summary>
    Public Function TakeWholeImage() As Bitmap
        Dim ScreenWidth As Integer, ScreenHeight As Integer
        If bmScreen Is Nothing Then  'take screens image....
            Dim X0 As Integer = 0
            Dim Y0 As Integer = 0
            Dim X As Integer = 0
            Dim Y As Integer = 0
            ReadPixels(X0, Y0, X, Y, ScreenWidth, ScreenHeight, False)
            bmScreen = CaptureScreen(0, 0, ScreenWidth, ScreenHeight)
        End If
        Return bmScreen
    End Function

    ''' <summary>
    ''' Copies the screen area at (X, Y) into a new bitmap at its origin; the Graphics is released
    ''' before returning, and the bitmap goes to the caller. A zero Width or Height makes the Bitmap
    ''' constructor throw.
    ''' </summary>
    Public Function TakePartImage(ByVal X As Integer, ByVal Y As Integer, ByVal Width As Integer, ByVal Height As Integer) As Bitmap
        Dim objImage As New Bitmap(Width, Height)
        Dim objGraphics As Graphics = Graphics.FromImage(objImage)
        objGraphics.CopyFromScreen(X, Y, 0, 0, objImage.Size)
        objGraphics.Dispose()

        Return objImage
    End Function

    ''' <summary>
    ''' Chooses the status text from WorkMode.wMode, then from WorkMode.OMode within modes 2 to 5,
    ''' and shows it in message bar slot 4. An OMode not listed under its mode exits without
    ''' touching the bar, so the previous text stays. Example: wMode 4 with OMode 700 shows
    ''' Msg(333).
    ''' </summary>
    Public Sub GUI_ModeMess()
        Dim Mess As String
        Select Case WorkMode.wMode
            Case 0
                Mess = " "
            Case 2
                Select Case WorkMode.OMode
                    Case 100
                        Mess = Msg(313, -1) 'drawing new node"
                    Case 101
                        Mess = Msg(322, -1) 'drawing new exchanger"
                    Case 900
                        Mess = Msg(327, -1) 'drawing node streams"
                    Case 1100
                        Mess = Msg(343, -1) 'drawing new stream"
                    Case 1000
                        Mess = Msg(336, -1) 'drawing new streams mix point"
                    Case 700
                        Mess = Msg(334, -1) 'drawing new feed stream"
                    Case 701
                        Mess = Msg(356, -1) 'drawing new feed to stream"
                    Case 800
                        Mess = Msg(358, -1) 'drawing new product stream"
                    Case 1200
                        Mess = Msg(1974, -1) 'drawing new node cooling stream"
                    Case 1300
                        Mess = Msg(1975, -1) 'drawing new node heating stream"
                    Case 1400
                        Mess = Msg(1976, -1) 'drawing new node cooling streams"
                    Case 1500
                        Mess = Msg(1977, -1) 'drawing new node heating streams"
                    Case 1700
                        ' In every mode where both appear, OMode 1700 reuses the text chosen for
                        ' 1100.
                        Mess = Msg(343, -1) 'drawing new decision information"
                    Case Else
                        Exit Sub
                End Select
            Case 4
                Select Case WorkMode.OMode
                    Case 100
                        Mess = Msg(328, -1) 'moving nodes"
                    Case 101
                        Mess = Msg(329, -1) 'moving exchangers"
                    Case 900
                        Mess = Msg(330, -1) 'moving node labels"
                    Case 1100
                        Mess = Msg(331, -1) '"streams"
                    Case 1000
                        Mess = Msg(332, -1) '"streams mix point"
                    Case 700
                        Mess = Msg(333, -1) '"feed stream"
                    Case 701
                        Mess = Msg(355, -1) '"feed to nodes"
                    Case 800
                        Mess = Msg(357, -1) '"product stream"
                    Case 1200
                        Mess = Msg(1978, -1) 'moving cooling stream"
                    Case 1300
                        Mess = Msg(1979, -1) 'moving heating stream"
                    Case 1400
                        Mess = Msg(1980, -1) 'moving node cooling streams"
                    Case 1500
                        Mess = Msg(1981, -1) 'moving node heating streams"
                    Case 1700
                        Mess = Msg(331, -1) '"decision information"
                    Case Else
                        Exit Sub
                End Select
            Case 3
                Select Case WorkMode.OMode
                    Case 100
                        Mess = Msg(341, -1) 'sizing nodes
                    Case 101
                        Mess = Msg(338, -1) 'sizing exchangers
                    Case 300
                        Mess = Msg(347, -1) 'position of node label
                    Case 400
                        Mess = Msg(348, -1) 'position of exchanger label
                    Case 401
                        Mess = Msg(344, -1)  'position of stream group number
                    Case 900
                        Mess = Msg(342, -1)
                    Case 1100
                        Mess = Msg(352, -1)
                    Case 1000
                        Mess = Msg(351, -1)
                    Case 600
                        Mess = Msg(350, -1)
                    Case 700
                        Mess = Msg(335, -1)
                    Case 1300
                        Mess = Msg(1982, -1) 'sizing cooling stream
                    Case 1400
                        Mess = Msg(1983, -1) 'sizing heating stream
                    Case 1500
                        Mess = Msg(1984, -1) 'sizing node cooling streams
                    Case 1700
                        Mess = Msg(352, -1) 'streams
                    Case Else
                        Exit Sub
                End Select
            Case 5
                Select Case WorkMode.OMode
                    Case 100
                        Mess = Msg(385, -1)
                    Case 700
                        Mess = Msg(393, -1)
                    Case 1000
                        Mess = Msg(396, -1)
                    Case 1100
                        Mess = Msg(513, -1)
                    Case 1700
                        Mess = Msg(513, -1)
                    Case Else
                        Exit Sub
                End Select
            Case 6
                Mess = Msg(353, -1)
            Case 7            'Choose column to be the front one
                ' Mode 7 joins two messages with ": ".
                Mess = Msg(2076, -1) & ": " & Msg(2075, -1)
            Case Else
                Mess = Msg(386, -1)
        End Select

        ' An empty WRK.JustName overrides every case above, even mode 0, with the same text as an
        ' unknown mode.
        If WRK.JustName = "" Then Mess = Msg(386, -1)

        GUI_MessBar(Mess, 4)

    End Sub

    ''' <summary>
    ''' Forwards to the form and discards any exception, so a failed status update never reaches the
    ''' caller; the three wrappers below follow the same rule.
    ''' </summary>
    Public Sub GUI_MessBar(ByVal Mess As String, ByVal vntIndex As Integer)
        Try
            frmGUI.GUIMessBar(frmGUI, Mess, vntIndex)
        Catch ex As Exception

        End Try
    End Sub

    Public Sub GUI_UncheckFlowsheetParams()
        Try
            frmGUI.UncheckFlowsheetParams()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub GUI_CheckFlowsheetParams()
        Try
            frmGUI.CheckFlowsheetParams()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub GUI_InfoLabel(ByVal Mess As String)
        Try
            frmGUI.GUIInfoLabel(frmGUI, Mess)
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Returns True when the point lies outside the frame that NodeFramePosition gives for the
    ''' strip width, and then snaps xBorder or yBorder onto the crossed node edge in window pixels.
    ''' Otherwise both equal the point.
    ''' </summary>
    Public Function IsNodeStripHit(ByVal NodePos As Integer, ByVal X As Single, ByVal Y As Single, ByRef xBorder As Single, ByRef yBorder As Single) As Boolean
        'it returns xBorder, yBorder of inside the node
        Dim X1 As Single, Y1 As Single, X2 As Single, Y2 As Single
        Dim Strip1 As Integer

        IsNodeStripHit = False
        ' A position below 0 or above BDT.Node.n returns False without setting xBorder or yBorder.
        If NodePos < 0 Then Exit Function
        If NodePos > BDT.Node.n Then Exit Function

        Strip1 = NodeStrip

        ' A strip that would be 2 pixels or less on screen is widened by half. Example: NodeStrip
        ' 2 with FactX 0.5 gives 1, so 3 is passed.
        If Strip1 * ZM.FactX > 2 Then
            NodeFramePosition(NodePos, Strip1, X1, Y1, X2, Y2)
        Else
            NodeFramePosition(NodePos, 1.5 * Strip1, X1, Y1, X2, Y2)
        End If

        ' The frame counts from below the menu bar, so G_MenuH is added to compare with the window
        ' Y.
        IsNodeStripHit = Not (X >= X1 And Y >= Y1 + G_MenuH And X <= X2 And Y <= Y2 + G_MenuH)

        xBorder = X : yBorder = Y
        If IsNodeStripHit Then
            '      end scroonen border
            If X < X1 Then xBorder = (GUI.X1N(NodePos) - ZM.X1) * ZM.FactX : yBorder = Y
            If X > X2 Then xBorder = (GUI.X2N(NodePos) - ZM.X1) * ZM.FactX : yBorder = Y
            ' These checks run in order, so at a corner the Y edge wins and xBorder reverts to the
            ' mouse X.
            If Y < Y1 + G_MenuH Then xBorder = X : yBorder = (GUI.Y1N(NodePos) - ZM.Y1) * ZM.FactY + G_MenuH
            If Y > Y2 + G_MenuH Then xBorder = X : yBorder = (GUI.Y2N(NodePos) - ZM.Y1) * ZM.FactY + G_MenuH

        End If
    End Function

    ''' <summary>
    ''' True when the point lies in the ring between rCirc - ExchStrip and rCirc, scaled by the mean
    ''' of FactX and FactY. The inner bound is excluded and the outer included. Example: r=20,
    ''' ExchStrip=4, both factors 1: distances above 16 up to 20.
    ''' </summary>
    Public Function NodeSizing_Circ(ByVal NodePos As Integer, ByVal X As Single, ByVal Y As Single) As Boolean
        Dim IDist As Double, Offset As Integer

        Offset = ExchStrip
        NodeSizing_Circ = False
        IDist = Math.Sqrt(((GUI.xCTR(NodePos) - ZM.X1) * ZM.FactX - X) * ((GUI.xCTR(NodePos) - ZM.X1) * ZM.FactX - X) + ((GUI.yCTR(NodePos) - ZM.Y1) * ZM.FactY - Y + G_MenuH) * ((GUI.yCTR(NodePos) - ZM.Y1) * ZM.FactY - Y + G_MenuH))
        If (GUI.rCirc(NodePos) - Offset) * (ZM.FactX + ZM.FactY) / 2 >= IDist Then Exit Function
        If IDist > (GUI.rCirc(NodePos) * (ZM.FactX + ZM.FactY) / 2) Then Exit Function

        NodeSizing_Circ = True
    End Function

    ''' <summary>
    ''' True inside a square reaching NodeStrip drawing units either way from the (X2N, Y2N) corner,
    ''' bounds included. Example: X2N=100, NodeStrip=3, ZM.X1=0, FactX=1 accepts X from 97 to 103.
    ''' </summary>
    Public Function NodeSizing_Rect(ByVal NodePos As Integer, ByVal X As Single, ByVal Y As Single) As Boolean
        Dim Offset As Integer 'Size of the drawing strip in twips
        Offset = NodeStrip

        NodeSizing_Rect = (X >= (GUI.X2N(NodePos) - Offset - ZM.X1) * ZM.FactX And Y >= (GUI.Y2N(NodePos) - Offset - ZM.Y1) * ZM.FactY + G_MenuH And X <= (GUI.X2N(NodePos) + Offset - ZM.X1) * ZM.FactX And Y <= (GUI.Y2N(NodePos) + Offset - ZM.Y1) * ZM.FactY + G_MenuH)
    End Function

    Public Sub MoveIncidStrm(ByVal NodePos As Integer, ByVal StrmPos As Integer, ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single)
        ' And binds tighter than Or, so the first point moves when the stream starts at the node
        ' with SDir 1 or ends there with SDir -1. Otherwise the last point of segment PPL moves. A
        ' 10-pixel drag at FactX 2 moves it 5 units.
        If BDT.SN1(StrmPos) = NodePos And GUI.SDir(StrmPos) = 1 Or BDT.SN2(StrmPos) = NodePos And GUI.SDir(StrmPos) = -1 Then
            X1 = GUI.X1F(StrmPos, 1) + (MouseNow.X - MouseBeg.X) / ZM.FactX
            Y1 = GUI.Y1F(StrmPos, 1) + (MouseNow.Y - MouseBeg.Y) / ZM.FactY
            X2 = GUI.X2F(StrmPos, GUI.PPL(StrmPos))
            Y2 = GUI.Y2F(StrmPos, GUI.PPL(StrmPos))
        Else
            X1 = GUI.X1F(StrmPos, 1)
            Y1 = GUI.Y1F(StrmPos, 1)
            X2 = GUI.X2F(StrmPos, GUI.PPL(StrmPos)) + (MouseNow.X - MouseBeg.X) / ZM.FactX
            Y2 = GUI.Y2F(StrmPos, GUI.PPL(StrmPos)) + (MouseNow.Y - MouseBeg.Y) / ZM.FactY
        End If
    End Sub

    ''' <summary>
    ''' Computes the stream end that touches a node being dragged and returns True when that end was
    ''' clamped or shifted. The end is always returned in X1, Y1 or X2, Y2; the other pair keeps the
    ''' stored values.
    ''' </summary>
    Public Function IncidStrmAffected(ByVal NodePos As Integer, ByVal StrmPos As Integer, ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single) As Boolean
        IncidStrmAffected = False 'heat stream line does not affect the stream connected
        ' NodeStrip / 2 yields a fraction, which VB rounds to even on conversion: NodeStrip 5
        ' gives 2, and 3 gives 2.
        Dim xSmall As Integer = NodeStrip / 2
        X1 = GUI.X1F(StrmPos, 1)
        Y1 = GUI.Y1F(StrmPos, 1)
        X2 = GUI.X2F(StrmPos, GUI.PPL(StrmPos))
        Y2 = GUI.Y2F(StrmPos, GUI.PPL(StrmPos))
        If BDT.SN1(StrmPos) = NodePos And GUI.SDir(StrmPos) = 1 Or BDT.SN2(StrmPos) = NodePos And GUI.SDir(StrmPos) = -1 Then
            ' An end within xSmall of X1N is treated as sitting on that edge, so only its Y is
            ' clamped. An end near Y1N has only its X clamped.
            Dim isVerticalX As Boolean = Math.Abs(GUI.X1F(StrmPos, 1) - GUI.X1N(NodePos)) < xSmall
            Dim isVerticalY As Boolean = Math.Abs(GUI.Y1F(StrmPos, 1) - GUI.Y1N(NodePos)) < xSmall
            If isVerticalX Then
                Y1 = StraightStrm_LimitY1(Y1, NodePos, xSmall, IncidStrmAffected)
            ElseIf isVerticalY Then
                X1 = StraightStrm_LimitX1(X1, NodePos, xSmall, IncidStrmAffected)
            Else
                ' Any other end follows the mouse in both axes, is clamped into the dragged frame,
                ' and is then shifted by xSmall in both axes.
                X1 = GUI.X1F(StrmPos, 1) + (MouseNow.X - MouseBeg.X) / ZM.FactX
                X1 = StraightStrm_LimitX1(X1, NodePos, xSmall, IncidStrmAffected)
                Y1 = GUI.Y1F(StrmPos, 1) + (MouseNow.Y - MouseBeg.Y) / ZM.FactY
                Y1 = StraightStrm_LimitY1(Y1, NodePos, xSmall, IncidStrmAffected)
                X1 += xSmall
                Y1 += xSmall
                IncidStrmAffected = True 'initial positions will be updated
            End If

        Else
            ' The far end is compared against the same X1N and Y1N edges as the first branch.
            Dim isVerticalX As Boolean = Math.Abs(GUI.X2F(StrmPos, GUI.PPL(StrmPos)) - GUI.X1N(NodePos)) < xSmall
            Dim isVerticalY As Boolean = Math.Abs(GUI.Y2F(StrmPos, GUI.PPL(StrmPos)) - GUI.Y1N(NodePos)) < xSmall
            If isVerticalX Then
                Y2 = StraightStrm_LimitY2(Y2, NodePos, xSmall, IncidStrmAffected)
            ElseIf isVerticalY Then
                X2 = StraightStrm_LimitX2(X2, NodePos, xSmall, IncidStrmAffected)
            Else
                X2 = GUI.X2F(StrmPos, GUI.PPL(StrmPos)) + (MouseNow.X - MouseBeg.X) / ZM.FactX
                X2 = StraightStrm_LimitX2(X2, NodePos, xSmall, IncidStrmAffected)
                Y2 = GUI.Y2F(StrmPos, GUI.PPL(StrmPos)) + (MouseNow.Y - MouseBeg.Y) / ZM.FactY
                Y2 = StraightStrm_LimitY2(Y2, NodePos, xSmall, IncidStrmAffected)
                X2 += xSmall
                Y2 += xSmall
                IncidStrmAffected = True 'initial positions will be updated
            End If
        End If
    End Function

    ''' <summary>
    ''' Keeps X1 between X1N + Small and the dragged right edge (X2N plus the mouse delta in drawing
    ''' units) minus Small. It sets Affected only when it clamps and never clears it. The tests
    ''' round X1 and RightEdge with CInt: with X1N=100, X2N=200, a 20-pixel drag at FactX 2 and
    ''' Small 2, 101.4 becomes 102, while 208.4 stays because 208 is not above 210 - 2.
    ''' </summary>
    Public Function StraightStrm_LimitX1(ByVal X1 As Single, ByVal NodePos As Integer, ByVal Small As Integer, ByRef Affected As Boolean) As Single
        Dim RightEdge As Single = GUI.X2N(NodePos) + (MouseNow.X - MouseBeg.X) / ZM.FactX
        If CInt(X1) < GUI.X1N(NodePos) + Small Then
            X1 = GUI.X1N(NodePos) + Small
            Affected = True
        ElseIf CInt(X1) > CInt(RightEdge) - Small Then
            X1 = RightEdge - Small
            Affected = True
        End If

        StraightStrm_LimitX1 = X1
    End Function

    ''' <summary>
    ''' Applies the same rule as StraightStrm_LimitX1 to the far end X2.
    ''' </summary>
    Public Function StraightStrm_LimitX2(ByVal X2 As Single, ByVal NodePos As Integer, ByVal Small As Integer, ByRef Affected As Boolean) As Single
        Dim RightEdge As Single = GUI.X2N(NodePos) + (MouseNow.X - MouseBeg.X) / ZM.FactX
        If CInt(X2) < GUI.X1N(NodePos) + Small Then
            X2 = GUI.X1N(NodePos) + Small
            Affected = True
        ElseIf CInt(X2) > CInt(RightEdge) - Small Then
            X2 = RightEdge - Small
            Affected = True
        End If

        StraightStrm_LimitX2 = X2
    End Function

    ''' <summary>
    ''' Keeps Y1 between Y1N + Small and the dragged lower edge (Y2N plus the vertical mouse delta
    ''' over FactY) minus Small, with the same CInt rounding and one-way Affected flag.
    ''' </summary>
    Public Function StraightStrm_LimitY1(ByVal Y1 As Single, ByVal NodePos As Integer, ByVal Small As Integer, ByRef Affected As Boolean) As Single
        Dim LowerEdge As Single = GUI.Y2N(NodePos) + (MouseNow.Y - MouseBeg.Y) / ZM.FactY
        If CInt(Y1) < GUI.Y1N(NodePos) + Small Then
            Y1 = GUI.Y1N(NodePos) + Small
            Affected = True
        ElseIf CInt(Y1) > CInt(LowerEdge) - Small Then
            Y1 = LowerEdge - Small
            Affected = True
        End If

        StraightStrm_LimitY1 = Y1
    End Function

    ''' <summary>
    ''' Applies the StraightStrm_LimitY1 rule to the far end Y2.
    ''' </summary>
    Public Function StraightStrm_LimitY2(ByVal Y2 As Single, ByVal NodePos As Integer, ByVal Small As Integer, ByRef Affected As Boolean) As Single
        Dim LowerEdge As Single = GUI.Y2N(NodePos) + (MouseNow.Y - MouseBeg.Y) / ZM.FactY
        If CInt(Y2) < GUI.Y1N(NodePos) + Small Then
            Y2 = GUI.Y1N(NodePos) + Small
            Affected = True
        ElseIf CInt(Y2) > CInt(LowerEdge) - Small Then
            Y2 = LowerEdge - Small
            Affected = True
        End If

        StraightStrm_LimitY2 = Y2
    End Function

    ''' <summary>
    ''' Places the stream label at the midpoint of one segment. By default it is the middle segment,
    ''' rounded up: PPL 4 gives Int(2.5) = 2, PPL 5 gives 3 and PPL 1 gives 1. A nonzero FractPos
    ''' picks the segment directly, with no range check.
    ''' </summary>
    Public Sub LabelPos_Strm(ByVal StrmPos As Integer, Optional ByVal FractPos As Integer = 0)
        Dim HalfN As Integer

        'position of the stream label
        If FractPos = 0 Then HalfN = Int(1 / 2 + GUI.PPL(StrmPos) / 2) Else HalfN = FractPos

        GUI.X1S(StrmPos) = (GUI.X1F(StrmPos, HalfN) + GUI.X2F(StrmPos, HalfN)) / 2
        GUI.Y1S(StrmPos) = (GUI.Y1F(StrmPos, HalfN) + GUI.Y2F(StrmPos, HalfN)) / 2
    End Sub

    ''' <summary>
    ''' Adds an exchanger centred where the drag began, with a radius reaching the release point. A
    ''' failed name check adds nothing, and a failed parameter check removes the new entry again.
    ''' </summary>
    Public Sub StartNewExch(ByVal X As Single, ByVal Y As Single)
        'start new Exchanger with circle buble    

        If Not IsNameOK("E", -1, "") Then
            frmGUI.GUIRefresh(frmGUI)
            Exit Sub
        End If

        'protect nodes in database
        BDT.Exch.n = BDT.Exch.n + 1
        ' Runs after every change of the count, before index n is written here and again after the
        ' rollback below.
        UpdateArrays()

        BDT.Exch.ID(BDT.Exch.n) = CRTF.NameZ
        BDT.Exch.Desc(BDT.Exch.n) = ""
        BDT.Exch.Area(BDT.Exch.n) = 0
        BDT.Exch.Pass(BDT.Exch.n) = 1
        BDT.Exch.CS(BDT.Exch.n) = 0
        BDT.Exch.HS(BDT.Exch.n) = 0
        ' Slots 0 to 3 of each inlet and outlet table start at zero.
        For I As Integer = 0 To 3
            BDT.Exch.CI(BDT.Exch.n, I) = 0
            BDT.Exch.CO(BDT.Exch.n, I) = 0
            BDT.Exch.HI(BDT.Exch.n, I) = 0
            BDT.Exch.HO(BDT.Exch.n, I) = 0
        Next I

        If Not IsExchParOK(BDT.Exch.ID(BDT.Exch.n), BDT.Exch.n, 4) Then
            'protect parameters
            BDT.Exch.n = BDT.Exch.n - 1
            UpdateArrays()
            frmGUI.GUIRefresh(frmGUI)
            Exit Sub
        Else
            Dim rad As Double
            ' The release point is a window point; newBox counts from below the menu bar.
            rad = Math.Sqrt((newBox.X1 - X) * (newBox.X1 - X) + (newBox.Y1 - (Y - G_MenuH)) * (newBox.Y1 - (Y - G_MenuH)))
            GUI.rCirc(BDT.Exch.n) = rad / ZM.FactX
            ' Screen to drawing units: ZM.X1 + screen / FactX. With ZM.X1=50, FactX=2 and screen
            ' 100 the result is 100; the radius is divided by FactX alike.
            GUI.xCTR(BDT.Exch.n) = ZM.X1 + newBox.X1 / ZM.FactX
            GUI.yCTR(BDT.Exch.n) = ZM.Y1 + newBox.Y1 / ZM.FactY
            DrawExch(BDT.Exch.n, DRW.FNode, 0)
            TSK.TaskChanged = True
        End If
    End Sub
    ''' <summary>
    ''' Adds a node from a dragged box. Y1 and Y2 are converted without removing G_MenuH, so they
    ''' must already count from below the menu bar, as newBox does.
    ''' </summary>
    Public Sub StartNewNode(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)
        If Not IsNameOK("N", -1, "") Then
            frmGUI.GUIRefresh(frmGUI)
            Exit Sub
        End If

        'protect nodes in database
        BDT.Node.n = BDT.Node.n + 1
        UpdateArrays()

        BDT.Node.ID(BDT.Node.n) = CRTF.NameZ
        BDT.Node.BaN(BDT.Node.n) = 1

        If Not IsNodeParOK(BDT.Node.ID(BDT.Node.n), BDT.Node.n, 2) Then
            'protect parameters
            BDT.Node.n = BDT.Node.n - 1
            UpdateArrays()
            frmGUI.GUIRefresh(frmGUI)
            Exit Sub
        Else
            GUI.X1N(BDT.Node.n) = ZM.X1 + X1 / ZM.FactX
            GUI.Y1N(BDT.Node.n) = ZM.Y1 + Y1 / ZM.FactY
            GUI.X2N(BDT.Node.n) = ZM.X1 + X2 / ZM.FactX
            GUI.Y2N(BDT.Node.n) = ZM.Y1 + Y2 / ZM.FactY
            DrawNode(BDT.Node.n, DRW.FNode, True, False)
            TSK.TaskChanged = True
        End If
    End Sub
    ''' <summary>
    ''' Minimum frame size is the node ID's text extent in drawing units, plus a strip on each side,
    ''' plus 2. Example: text 60 by 15 pixels, both factors 1.5, NodeStrip 3: MinW 40+6+2 = 48 and
    ''' MinH 10+8 = 18.
    ''' </summary>
    Public Sub MinNodeSize(ByVal NodePos As Integer, ByVal FSize As Single, ByRef MinH As Integer, ByRef MinW As Integer)

        FSize = GetNodeFSize(FSize)
        Dim FName As String = frmGUI.Font.Name
        Dim fnt As Font = New Font(FName, FSize)

        Dim size As SizeF = gr.MeasureString(BDT.Node.ID(NodePos), fnt)

        Dim widthInText As Single = size.Width
        Dim heightInText As Single = size.Height
        MinH = heightInText / ZM.FactY + 2 * NodeStrip + 2
        MinW = widthInText / ZM.FactX + 2 * NodeStrip + 2

    End Sub
    ''' <summary>
    ''' Minimum diameter is the diagonal of the ID's text box plus a strip each side. The sum of
    ''' squares is rounded into Integer before the root. Example: 30 by 40 units gives 2500, root
    ''' 50, plus 4 with ExchStrip 2 gives 54.
    ''' </summary>
    Public Sub MinExchSize(ByVal ExchPos As Integer, ByVal FSize As Single, ByRef MinD As Integer)

        FSize = GetNodeFSize(FSize)
        Dim FName As String = frmGUI.Font.Name
        Dim fnt As Font = New Font(FName, FSize)

        Dim size As SizeF = gr.MeasureString(BDT.Exch.ID(ExchPos), fnt)

        Dim widthInText As Single = size.Width
        Dim heightInText As Single = size.Height
        MinD = (heightInText / ZM.FactY) ^ 2 + (widthInText / ZM.FactX) ^ 2

        MinD = Math.Sqrt(MinD) + 2 * ExchStrip
    End Sub
    ''' <summary>
    ''' Sets the colours, draws the circle and its label, then widens the drawing limits by the
    ''' circle's bounding box.
    ''' </summary>
    Public Sub DrawExch(ByVal ExchPos As Integer, ByVal FSize As Integer, ByVal ExchResized As Object)
        Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double

        SetColor_Circ(ExchPos)
        M19_Draw.DrawExchFrame(ExchPos)

        Dim eXL As Single, eYL As Single, eAngle As Single, eFSize As Single
        MeasureExchLabel(ExchPos, eXL, eYL, eAngle, eFSize)
        PrintLabel(BDT.Exch.ID(ExchPos), eXL, eYL, eAngle, eFSize, G_FColor)

        x1 = GUI.xCTR(ExchPos) - GUI.rCirc(ExchPos)
        y1 = GUI.yCTR(ExchPos) - GUI.rCirc(ExchPos)
        x2 = GUI.xCTR(ExchPos) + GUI.rCirc(ExchPos)
        y2 = GUI.yCTR(ExchPos) + GUI.rCirc(ExchPos)
        UpdateLimits(x1, y1, x2, y2)
    End Sub
    ''' <summary>
    ''' Colour first, since DrawDescLabel is called after G_FColor is set.
    ''' </summary>
    Public Sub DrawDesc(ByVal DescPos As Integer)

        SetColor_Desc(DescPos)
        DrawDescLabel(DescPos)

    End Sub

    ''' <summary>
    ''' Foreground colour G_FColor and node fill BDT.NColor; a negative position draws in the
    ''' background colour, which erases.
    ''' </summary>
    Public Sub SetNodeColor(ByVal NodePos As Integer)
        If NodePos < 0 Then
            G_FColor = CFG.BColor
            BDT.NColor = CFG.BColor
        Else
            ' Subtracting each packed channel from 255 gives the colour opposite the background:
            ' black 0 gives white.
            G_FColor = RGB(255, 255, 255) - CFG.BColor
            BDT.NColor = CFG.NColor
        End If
    End Sub

    ''' <summary>
    ''' Same rule as SetNodeColor, using the exchanger fill BDT.EColor.
    ''' </summary>
    Public Sub SetColor_Circ(ByVal ExchPos As Integer)
        If ExchPos < 0 Then
            G_FColor = CFG.BColor
            BDT.EColor = CFG.BColor
        Else
            G_FColor = RGB(255, 255, 255) - CFG.BColor
            BDT.EColor = CFG.EColor
        End If
    End Sub

    ''' <summary>
    ''' Only the foreground colour changes; a negative position paints in the background colour.
    ''' </summary>
    Public Sub SetColor_Desc(ByVal DescPos As Integer)
        G_FColor = If(DescPos < 0, CFG.BColor, RGB(255, 255, 255) - CFG.BColor)
    End Sub

    ''' <summary>
    ''' Hit tests take form client coordinates, as the mouse events give them; the drawing lies
    ''' G_MenuH lower. The last object drawn, which lies on top, is found first.
    ''' A node is hit inside its frame. StripHit is True on its edge strip, where streams attach,
    ''' and FX, FY then give the point on the edge (IsNodeStripHit).
    ''' </summary>
    Public Function IsNodeHit(ByVal X As Single, ByVal Y As Single, ByRef NodePos As Integer, ByRef StripHit As Boolean, ByRef FX As Single, ByRef FY As Single) As Boolean
        Dim X1, Y1, X2, Y2 As Single
        ' FX and FY start as the click point, so a miss returns it unchanged.
        NodePos = 0 : StripHit = False : FX = X : FY = Y
        For i As Integer = BDT.Node.n To 1 Step -1
            NodeFramePosition(i, 0, X1, Y1, X2, Y2)
            If X >= X1 AndAlso X <= X2 AndAlso Y - G_MenuH >= Y1 AndAlso Y - G_MenuH <= Y2 Then
                NodePos = i
                StripHit = IsNodeStripHit(i, X, Y, FX, FY)
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' A stream is hit within a few pixels of one of its segments, or on its label.
    ''' </summary>
    Public Function IsStrmHit(ByVal X As Single, ByVal Y As Single, ByRef StrmPos As Integer) As Boolean
        Dim X1, Y1, X2, Y2 As Single
        ' Tolerance is the scaled line thickness plus 2, but never under 4 pixels. Example: SThick
        ' 3 at both factors 2 gives 8.
        Dim Tol As Double = Math.Max(4, DRW.SThick * (ZM.FactX + ZM.FactY) / 2 + 2)
        Dim PY As Single = Y - G_MenuH
        StrmPos = 0
        For i As Integer = BDT.Strm.n To 1 Step -1
            StrmFramePosition(i, 0, X1, Y1, X2, Y2)
            ' The frame from StrmFramePosition is tested before any of this stream's segments.
            If X >= X1 AndAlso X <= X2 AndAlso PY >= Y1 AndAlso PY <= Y2 Then StrmPos = i : Return True
            For j As Integer = 1 To GUI.PPL(i)
                ' Segment ends are converted to the same below-menu pixels as PY.
                X1 = CSng((GUI.X1F(i, j) - ZM.X1) * ZM.FactX) : Y1 = CSng((GUI.Y1F(i, j) - ZM.Y1) * ZM.FactY)
                X2 = CSng((GUI.X2F(i, j) - ZM.X1) * ZM.FactX) : Y2 = CSng((GUI.Y2F(i, j) - ZM.Y1) * ZM.FactY)
                If DistToSegment(X, PY, X1, Y1, X2, Y2) <= Tol Then StrmPos = i : Return True
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' Projects the point onto the segment, with T clamped to 0..1 so the nearest end counts beyond
    ''' the segment. A zero-length segment measures to its start. Example: (5,3) to (0,0)-(10,0)
    ''' gives 3, and (15,4) gives about 6.4.
    ''' </summary>
    Private Function DistToSegment(ByVal X As Double, ByVal Y As Double, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
        Dim L2 As Double = (X2 - X1) ^ 2 + (Y2 - Y1) ^ 2
        Dim T As Double = 0
        If L2 > 0 Then T = Math.Max(0, Math.Min(1, ((X - X1) * (X2 - X1) + (Y - Y1) * (Y2 - Y1)) / L2))
        Return Math.Sqrt((X - X1 - T * (X2 - X1)) ^ 2 + (Y - Y1 - T * (Y2 - Y1)) ^ 2)
    End Function

    ''' <summary>
    ''' An exchanger is hit inside its circle.
    ''' </summary>
    Public Function IsExchHit(ByVal X As Single, ByVal Y As Single, ByRef ExchPos As Integer) As Boolean
        ExchPos = 0
        For i As Integer = BDT.Exch.n To 1 Step -1
            ' The centre goes to pixels and the click drops by G_MenuH; the radius is scaled by
            ' the mean of both factors.
            Dim DX As Double = (GUI.xCTR(i) - ZM.X1) * ZM.FactX - X
            Dim DY As Double = (GUI.yCTR(i) - ZM.Y1) * ZM.FactY - (Y - G_MenuH)
            If Math.Sqrt(DX * DX + DY * DY) <= GUI.rCirc(i) * (ZM.FactX + ZM.FactY) / 2 Then ExchPos = i : Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' A note is hit inside its frame.
    ''' </summary>
    Public Function IsDescHit(ByVal X As Single, ByVal Y As Single, ByRef DescPos As Integer) As Boolean
        Dim X1, Y1, X2, Y2 As Single
        DescPos = 0
        ' Walks BDT.Com from the last entry, testing each frame from DescFramePosition.
        For i As Integer = BDT.Com.n To 1 Step -1
            DescFramePosition(i, 0, X1, Y1, X2, Y2)
            If X >= X1 AndAlso X <= X2 AndAlso Y - G_MenuH >= Y1 AndAlso Y - G_MenuH <= Y2 Then DescPos = i : Return True
        Next
        Return False
    End Function
End Module
End Namespace
