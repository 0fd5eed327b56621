' Draws a progress bar with centred text straight onto a PictureBox. It uses a Graphics created
' once in the constructor, not the Paint event, so a repaint of the control can wipe the drawing
' until Draw runs again. Update only turns a fraction into the stored percentage, and the property
' setters only store values. Neither of them redraws, so callers must follow them with Draw. Reset
' zeroes value, percentage and text and redraws at once. CurValue and MaxValue are stored but play
' no part in drawing, which works from the percentage alone.
Namespace Torlafen.Net
Public Class ClsProgress
    Private _pictureBox As PictureBox
    Private _graphics As Graphics
    Private _fgColor As Color
    Private _bgColor As Color
    Private _tColor As Color
    Private _font As Font
    Private _border As Boolean
    Private _percent As Integer
    Private _text As String
    Private _value As Double
    Private _maximum As Integer

    ''' <summary>
    ''' Maximum is only stored. The 9-point Arial font is created here, and Reset then draws an
    ''' empty bar immediately.
    ''' </summary>
    Public Sub New(pb As PictureBox, fgColor As Color, bgColor As Color, tColor As Color, Maximum As Integer, Optional ByVal [Border] As Boolean = False)
        _fgColor = fgColor
        _bgColor = bgColor
        _tColor = tColor
        _border = [Border]
        _pictureBox = pb
        _maximum = Maximum

        _graphics = _pictureBox.CreateGraphics()

        ' Založí písmo pro zápis procent
        _font = New Font("Arial", 9)

        ' Reset progress initially back to 0
        Reset()
    End Sub

    Public Property Border() As Boolean
        Get
            Return _border
        End Get
        Set(value As Boolean)
            _border = value
        End Set
    End Property

    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(value As String)
            _text = value
        End Set
    End Property

    Public Property MaxValue() As Integer
        Get
            Return _maximum
        End Get
        Set(value As Integer)
            _maximum = value
        End Set
    End Property

    Public Property CurValue() As Double
        Get
            Return _value
        End Get
        Set(value As Double)
            _value = value
        End Set
    End Property

    Public Property ForeColor() As Color
        Get
            Return _fgColor
        End Get
        Set(value As Color)
            _fgColor = value
        End Set
    End Property

    Public Property BackColor() As Color
        Get
            Return _bgColor
        End Get
        Set(value As Color)
            _bgColor = value
        End Set
    End Property

    Public Property TextColor() As Color
        Get
            Return _tColor
        End Get
        Set(value As Color)
            _tColor = value
        End Set
    End Property

    ''' <summary>
    ''' This is true only at exactly 100. Update reaches 100 for any fraction of 0.996 or more,
    ''' through rounding and clamping.
    ''' </summary>
    Public ReadOnly Property Finished() As Boolean
        Get
            If _percent = 100 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property Percent() As Integer
        Get
            Return Me._percent
        End Get
    End Property

    Public Sub Reset()
        ' Reset variables back to 0
        _value = 0.0
        _percent = 0
        _text = ""

        Call Draw()
    End Sub

    ''' <summary>
    ''' CInt rounds to the nearest integer, so 0.996 becomes 100 and 0.004 becomes 0. Only the upper
    ''' end is clamped to 100. Nothing is drawn until Draw is called.
    ''' </summary>
    Public Sub Update(fraction As Double)
        _percent = CInt(fraction * 100)
        If _percent > 100 Then _percent = 100
    End Sub

    ''' <summary>
    ''' Each call paints three layers: the background over the whole client area, then the optional
    ''' border and the inset fill, then the text. The first layer therefore covers whatever an
    ''' earlier call left behind.
    ''' </summary>
    Public Sub Draw()
        Dim rectangle As New Rectangle()
        Dim width As Integer

        ' Vyplní pozadí kontejneru
        rectangle = _pictureBox.ClientRectangle
        Using bgBrush As New SolidBrush(_bgColor)
            _graphics.FillRectangle(bgBrush, rectangle)
        End Using

        ' Pokud je vykreslován rámeček, je posunut všechen vnitřní obsah
        If _border Then
            Dim b As New Rectangle()

            b = _pictureBox.ClientRectangle
            Dim p As New Pen(_tColor, 1)

            ' Shrinking the rectangle keeps the 1-pixel outline's right and bottom edges inside
            ' the client area.
            b.Height -= 2
            b.Width -= 3

            _graphics.DrawRectangle(p, b)
            p.Dispose()

            ' With a border the fill is inset 4 pixels on each side, otherwise 3. A 200-pixel-wide
            ' box thus gives a 192- or 194-pixel track.
            rectangle.X += 4
            rectangle.Y += 4
            rectangle.Width -= 8
            rectangle.Height -= 8
        Else
            ' Jiank jen lehce krátíme obdélník
            rectangle.X += 3
            rectangle.Y += 3
            rectangle.Width -= 6
            rectangle.Height -= 6
        End If

        ' Nakreslí obdélník se škálovanou šíkou odpovídající hodnotě (Poměr hodnoty k tenké čáře)
        width = CInt((rectangle.Width * _percent / 100.0))
        rectangle.Width = width
        Using fgBrush As New SolidBrush(_fgColor)
            _graphics.FillRectangle(fgBrush, rectangle)
        End Using

        ' Vyplní text ukazatele
        Dim size As SizeF = _graphics.MeasureString(_text, _font)
        ' The text is centred on the whole client area, not on the inset track, using its measured
        ' size.
        Dim x As Single = CSng(_pictureBox.ClientRectangle.Width / 2) - (size.Width / 2)
        Dim y As Single = CSng(_pictureBox.ClientRectangle.Height / 2) - (size.Height / 2)
        Dim coordinates As New PointF(x, y)

        Using textBrush As New SolidBrush(_tColor)
            _graphics.DrawString(_text, _font, textBrush, coordinates)
        End Using
    End Sub
End Class
End Namespace
