' A Label that paints a filled bar behind its text. The bar's width is the Value percentage
' (0–100) of the client width. Its height is BarHeight, centred vertically, and zero means full
' height. Every setter stores or clamps its value and then calls Invalidate, so changes repaint
' through OnPaint. OnPaint draws the bar first and then lets the base Label draw its text over it.
Namespace Torlafen.Net
Public Class ClsLabelWithBar
    Inherits Label
    Private mVal As Integer = 0
    Private mbarColor As Color = Color.LightGreen
    Private mbarHeight As Integer = 0

    Protected Overrides Sub OnPaint(ByVal e As PaintEventArgs)
        Dim g = e.Graphics

        ' Division with / is floating-point, so a Value of 45 gives 0.45, and on a 200-pixel label
        ' the bar is 90 pixels wide.
        Dim pctVal As Decimal = mVal / 100
        Dim barFillBrush = New SolidBrush(Me.BarColor)
        Dim barRect As Rectangle = Me.ClientRectangle
        Dim heightVal As Integer = Me.mbarHeight

        barRect.Width = barRect.Width * pctVal

        If heightVal = 0 Then heightVal = barRect.Height
        ' This centres the bar: a 30-pixel label with BarHeight 10 gets Y = (30 - 10) / 2 = 10. An
        ' odd gap such as 9.5 is rounded to even when it is assigned to the Integer field.
        barRect.Y = (barRect.Height - heightVal) / 2
        barRect.Height = heightVal
        g.FillRectangle(barFillBrush, barRect)
        barFillBrush.Dispose()
        MyBase.OnPaint(e)
    End Sub

    <System.ComponentModel.DefaultValueAttribute(0)>
    Public Property Value() As Integer
        Get
            Return Me.mVal
        End Get
        Set(ByVal Value As Integer)
            ' Out-of-range values are clamped rather than rejected, so 150 stores 100 and -5
            ' stores 0.
            Select Case Value
                Case Is < 0
                    Me.mVal = 0
                Case Is > 100
                    Me.mVal = 100
                Case Else
                    Me.mVal = Value
            End Select
            Me.Invalidate()
        End Set
    End Property
    <System.ComponentModel.DefaultValueAttribute(GetType(Color), "LightGreen")>
    Public Property BarColor() As Color
        Get
            Return Me.mbarColor
        End Get
        Set(ByVal Value As Color)
            Me.mbarColor = Value
            Me.Invalidate()
        End Set
    End Property
    <System.ComponentModel.DefaultValueAttribute(0)>
    Public Property BarHeight() As Integer
        Get
            Return Me.mbarHeight
        End Get
        Set(ByVal Value As Integer)
            ' A negative height, or one larger than the control, becomes the control's current
            ' height, which gives a full-height bar. The check uses the height at the moment of
            ' setting and is not repeated after a resize.
            If Value > Me.Size.Height OrElse Value < 0 Then
                Me.mbarHeight = Me.Size.Height
            Else
                Me.mbarHeight = Value
            End If
            Me.Invalidate()
        End Set
    End Property
End Class
End Namespace
