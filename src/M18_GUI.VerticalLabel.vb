Imports Torlafen.Net.M02_Declar
Imports System.Runtime.InteropServices

Namespace Torlafen.Net
Partial Module M18_GUI
    ''' <summary>
    ''' CAPTUREBLT is combined by OR with one of the other codes.
    ''' </summary>
    Public Enum TernaryRasterOperations As UInteger
        ''' <summary>dest = source</summary>
        SRCCOPY = &HCC0020
        ''' <summary>dest = source OR dest</summary>
        SRCPAINT = &HEE0086
        ''' <summary>dest = source AND dest</summary>
        SRCAND = &H8800C6
        ''' <summary>dest = source XOR dest</summary>
        SRCINVERT = &H660046
        ''' <summary>dest = source AND (NOT dest)</summary>
        SRCERASE = &H440328
        ''' <summary>dest = (NOT source)</summary>
        NOTSRCCOPY = &H330008
        ''' <summary>dest = (NOT src) AND (NOT dest)</summary>
        NOTSRCERASE = &H1100A6
        ''' <summary>dest = (source AND pattern)</summary>
        MERGECOPY = &HC000CA
        ''' <summary>dest = (NOT source) OR dest</summary>
        MERGEPAINT = &HBB0226
        ''' <summary>dest = pattern</summary>
        PATCOPY = &HF00021
        ''' <summary>dest = DPSnoo</summary>
        PATPAINT = &HFB0A09
        ''' <summary>dest = pattern XOR dest</summary>
        PATINVERT = &H5A0049
        ''' <summary>dest = (NOT dest)</summary>
        DSTINVERT = &H550009
        ''' <summary>dest = BLACK</summary>
        BLACKNESS = &H42
        ''' <summary>dest = WHITE</summary>
        WHITENESS = &HFF0062
        ''' <summary>
        ''' Capture window as seen on screen.  This includes layered windows 
        ''' such as WPF windows with AllowsTransparency="true"
        ''' </summary>
        CAPTUREBLT = &H40000000
    End Enum

    ''' <summary>
    ''' Idx2 is read only for "C"; an unknown type code returns 0.
    ''' </summary>
    Function GetPrepIdx(VarTP As String, Idx As Integer, Optional Idx2 As Integer = 0) As Integer
        Select Case VarTP
            Case "S"
                GetPrepIdx = BDT.PrepS(Idx).UDE
            Case "C"
                GetPrepIdx = BDT.PrepC(Idx, Idx2).UDE
            Case "T"
                GetPrepIdx = BDT.PrepT(Idx).UDE
            Case "P"
                GetPrepIdx = BDT.PrepP(Idx).UDE
            Case "X"
                GetPrepIdx = BDT.PrepX(Idx).UDE
            Case "EPS"
                GetPrepIdx = BDT.PrepEps(Idx).UDE
            Case "V"
                GetPrepIdx = BDT.PrepAux(Idx).UDE
        End Select
    End Function

End Module

''' <summary>
''' The Control for rotated text in .NET
''' </summary>
Public Class VerticalLabel
    Inherits Control

    Private _caption As String
    Public Property caption As String
        Get
            Return Me._caption
        End Get
        Set(ByVal Value As String)
            Me._caption = Value
            reDraw()
        End Set
    End Property

    Private _rotatedSize As Size
    Private Property rotatedSize As Size
        Get
            Return Me._rotatedSize
        End Get
        Set(ByVal Value As Size)
            Me._rotatedSize = Value
        End Set
    End Property
    Private _upToDown As Boolean = False
    Public Property upToDown As Boolean
        Get
            Return Me._upToDown
        End Get
        Set(ByVal Value As Boolean)
            Me._upToDown = Value
            ' Turning either way needs the same size, so only a repaint is needed.
            Invalidate()
        End Set
    End Property

    Public Overloads Overrides Property Font As Font
        Get
            Return MyBase.Font
        End Get
        Set(ByVal Value As Font)
            MyBase.Font = Value
            reDraw()
        End Set
    End Property

    Public Overloads Overrides Property ForeColor As Color
        Get
            Return MyBase.ForeColor
        End Get
        Set(ByVal Value As Color)
            MyBase.ForeColor = Value
            reDraw()
        End Set
    End Property

    Private Sub reDraw()
        'calculate height and width
        Dim realSize As Size
        Using g As Graphics = CreateGraphics()
            realSize = g.MeasureString(caption, Font).ToSize()
        End Using
        ' Width and height are swapped because the caption is drawn sideways.
        rotatedSize = New Size(realSize.Height, realSize.Width)
        ' Minimum and maximum are equal, so the control always fits the measured caption exactly.
        MinimumSize = rotatedSize
        MaximumSize = rotatedSize
        Invalidate()
    End Sub

    Protected Overloads Overrides Sub onCreateControl()
        'set the initial text
        MyBase.onCreateControl()
        ' An empty caption falls back to the control's name.
        caption = If(caption = "", Me.Name, caption)
        reDraw()
    End Sub

    Protected Overloads Overrides Sub onPaint(ByVal e As System.Windows.Forms.PaintEventArgs)

        'rotate the graphics context
        Using brush As New SolidBrush(MyBase.ForeColor)
        If upToDown Then
            ' A 90° turn maps the text's downward axis onto negative x, so drawing at y =
            ' -rotatedSize.Width (the text height) moves the caption back into the visible area,
            ' reading top to bottom.
            e.Graphics.rotateTransform(90)
            e.Graphics.DrawString(caption, Font, brush, 0, -rotatedSize.Width)
        Else
            ' At 270° the text runs toward negative y, so x = -rotatedSize.Height (the text
            ' length) keeps it in view, reading bottom to top.
            e.Graphics.rotateTransform(270)
            e.Graphics.DrawString(caption, Font, brush, -rotatedSize.Height, 0)

        End If
        End Using
        ' Reset before the base call so Paint handlers get an unrotated surface.
        e.Graphics.ResetTransform()
        MyBase.OnPaint(e)
    End Sub
End Class

End Namespace
