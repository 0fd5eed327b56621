' Handles mouse work on the network graph form: a Control+left-click drag marker, screen layout
' switching, rubber-band rectangle normalising, starting an area move, and opening the pinch
' dialog. IsAreaDown uses MouseRectangle to read the NewBox corners and records the press point in
' MouseBeg. It then gathers node, exchanger and description lists into NED, checks that any active
' item is among them, and draws frames for every listed item.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Namespace Torlafen.Net
Partial Public Class frmGUI
    Inherits System.Windows.Forms.Form

#Region "Main"

    'Functional variables, related to ..
    '   Selecting one or more Nodes or Arrows for drawing or manipulation

#End Region
#Region "Draw the Network Graph"

    Public Function ToDragSchema( _
            ByVal Button As MouseButtons, _
            ByVal Shift As Integer, _
            ByVal x As Single, _
            ByVal y As Single) As Boolean

        ToDragSchema = False
        ' Matches only when Shift is exactly 2 (Control alone), so Ctrl+Shift (3) does not start a
        ' drag.
        If (Button = MouseButtons.Left And Shift = 2) Then 'control
            ' Not binds only to the first comparison, so a drag is allowed outside map mode, or in
            ' any mode when the object mode is multiple, environment or unknown.
            If Not (WorkMode.wMode = euWorkMode.mdsMap) Or (WorkMode.OMode = eeObjToDraw.odMultiple) Or (WorkMode.OMode = eeObjToDraw.odEnvironm) Or (WorkMode.OMode = eeObjToDraw.odUnknown) Then
                ' The label is shown and enabled for drop only while its text is empty; later
                ' calls just move it.
                If lblDrag0.Text = VB.vbNullString Then
                    lblDrag0.Text = "X"
                    lblDrag0.Visible = True
                    lblDrag0.AllowDrop = True
                End If
                ' Centres the label on the pointer: with width 20 and x 100, Left becomes 90.
                lblDrag0.Left = x - lblDrag0.Width / 2
                lblDrag0.Top = y - lblDrag0.Height / 2
                ToDragSchema = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Only 0, 1 and 4 do anything; other values are ignored, as are the Boolean results.
    ''' </summary>
    Public Sub SetScreen(ByVal ZM_MenuPres As Integer)
        Select Case ZM_MenuPres
            Case 0
                If Not OneScreen() Then
                End If
            Case 1  'Norm
                If Not NormalScreen(0.0, 0.0) Then
                End If
            Case 4
                If Not WorkScreen() Then
                End If

        End Select
    End Sub

    ''' <summary>
    ''' For example, X1 50 with width -30 gives X2 20, and the swap yields 20 and 50, so (X1,Y1) is
    ''' always the top-left corner.
    ''' </summary>
    Public Sub MouseRectangle(ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single)
        'First corner of the rectangle
        X1 = NewBox.X1
        Y1 = NewBox.Y1
        'Opposite corner = first corner plus width and height
        X2 = NewBox.X1 + NewBox.Width
        Y2 = NewBox.Y1 + NewBox.Height
        ' For left-up corner:
        If X1 > X2 Then Swap(X1, X2)
        If Y1 > Y2 Then Swap(Y1, Y2)
    End Sub

    Public Function IsAreaDown(ByRef x As Single, ByRef y As Single) As Boolean
        Dim i As Integer
        Dim nP As Integer, wN As Integer
        Dim j As Integer, r As Integer, k As Integer
        Dim nE As Integer, nD As Integer
        Dim S As Integer, nS As Integer
        Dim X1 As Single, Y1 As Single
        Dim X2 As Single, Y2 As Single

        'Rectangle - begin of coordinates
        MouseRectangle(X1, Y1, X2, Y2)

        MouseBeg.X = x
        MouseBeg.Y = y

        'Collect the selected Nodes, Exchangers and Descriptions ..
        StartNSFrac(NodeSFrac, NED.n)
        ListExchToMove(NED.E)
        ListDescToMove(NED.D)
        wN = UBound(NED.n)
        r = UBound(NED.E)
        j = UBound(NED.D)

        ' The loops run from 1, so an upper bound of 0 means an empty list; with nothing selected
        ' the previous work mode is restored.
        If wN = 0 And r = 0 And j = 0 Then
            ErrBeep()
            WorkMode = PrevWorkMode
            IsAreaDown = False
            Exit Function
        End If
        ' An active node whose lookup in NED.n returns 0 rejects the press, but unlike the empty
        ' case WorkMode stays unchanged.
        If L_ActNode > 0 Then
            If GetVarVectorIdx(1, L_ActNode, NED.n) = 0 Then
                ErrBeep()
                IsAreaDown = False
                Exit Function
            End If
        End If
        If L_ActExch > 0 Then
            If GetVarVectorIdx(1, L_ActExch, NED.E) = 0 Then
                ErrBeep()
                IsAreaDown = False
                Exit Function
            End If
        End If
        If L_ActDesc > 0 Then
            If GetVarVectorIdx(1, L_ActDesc, NED.D) = 0 Then
                ErrBeep()
                IsAreaDown = False
                Exit Function
            End If
        End If
        'Draw the selected streams and Nodes
        For i = 1 To wN
            nP = NED.n(i)
            L_Dragged = L_ActNode
            nS = BDT.Node.nInS(nP)
            For k = 1 To nS
                ' Stream entries in InS are stored signed, so the absolute value is taken before
                ' drawing.
                S = Math.Abs(BDT.Node.InS(nP, k))
                DrawStrm(-S)
            Next
            DrawNodeFrame(-nP)
        Next
        'Draw the selected Exchangers
        For i = 1 To r
            nE = NED.E(i)
            L_Dragged = L_ActExch
            DrawExchFrame(-nE)
        Next
        'Draw the selected Description
        For i = 1 To j
            nD = NED.D(i)
            L_Dragged = L_ActDesc
            ' X1 to Y2 are passed here and then give the frame size and the marker box.
            DescFramePosition(nD, 0, X1, Y1, X2, Y2)
            DrawDescFrame(-nD, X2 - X1, Y2 - Y1)
            'Draw the selection marker
            DrawBoxShape(X1, Y1, X2, Y2, True)
        Next
        IsAreaDown = True
    End Function

    Public Sub RunPinch()
        ' Shown modally, so Dispose runs only after the dialog closes.
        Dim fPinch = New frmPinch
        fPinch.ShowDialog()
        fPinch.Dispose()
    End Sub

#End Region
#Region "GL.Drawing"

#End Region

End Class
End Namespace
