' Numeric axis scaling, per-control balloon tooltips, row-wise joining of 2-D arrays and small
' string and date helpers share one module, next to a read-only text/value pair class.
' CalcMeterScale turns a raw min/max into round bounds and a step for a given tick count. Tooltips
' live in a module-level dictionary with one ToolTip per control: SetTooltipText creates or reuses
' it, GetTooltipText reads it, and the control's Disposed event frees it. The MergeMatrices
' overloads append the second array's rows below the first and report success through a ByRef
' flag.
Option Explicit On


Namespace Torlafen.Net
Partial Module M82_Libra
    'https://www.program-transformation.org/Transform/MakingSimpleSimple
    Public Sub CalcMeterScale(ByVal dblMinY As Double, ByVal dblMaxY As Double, ByVal dblVal As Double,
                              ByVal iYTicky As Integer, ByRef minY As Double, ByRef maxY As Double,
                              Optional ByRef stepY As Double = 0)
        ' Returns through minY, maxY and stepY a range holding the inputs, split into about
        ' iYTicky steps; e.g. 3..87 with 5 ticks snaps min to 0, starts with step 10 (0..90),
        ' grows the step to 20 because 9 steps are too many, then rounds the top to 100, giving
        ' 0..100 with stepY 20.
        Dim frakce As Double, frakceMax As Double, celychiselnas As Double = 1, iLoop As Integer

        minY = dblMinY
        maxY = dblMaxY
        ' A supplied dblVal extends only the side it falls outside; the ElseIf is skipped once min
        ' moves.
        If Not IsValMissing(dblVal) Then
            If minY > dblVal Then
                minY = dblVal
            ElseIf maxY < dblVal Then
                maxY = dblVal
            End If
        End If
        ' A zero-width range would feed Log10 a zero below, so it is widened by 10% each side, or
        ' to -0.1..0.1 when both ends are zero.
        If minY = maxY Then
            If maxY = 0 Then
                minY = -0.1
                maxY = 0.1
            Else
                minY -= Math.Abs(minY) * 0.1
                maxY += Math.Abs(maxY) * 0.1
            End If
        End If

        ' When the nearer end is within a twentieth of the far end, the axis is anchored at zero,
        ' e.g. 3..87 becomes 0..87.
        If maxY > 0 And minY > 0 And minY < maxY / 20 Then
            minY = 0
        End If
        If maxY < 0 And minY < 0 And -maxY < -minY / 20 Then
            maxY = 0
        End If

        Dim celkovyRozsah As Double = maxY - minY
        ' For a range crossing zero only the larger side sets the magnitude, so -30..80 is sized
        ' on 80 rather than 110.
        If maxY > 0 And minY < 0 Then celkovyRozsah = GetMaxDbl(maxY, -minY)

        Dim radVelikosti As Double = Math.Log10(celkovyRozsah)
        ' intR1 is the trial step, the power of ten at or below the range, e.g. 10 for 87.
        Dim intR1 As Double = Math.Pow(10, Math.Floor(radVelikosti))

        ' Int floors, so frakce starts at the step multiple at or below minY; the loop only
        ' corrects a product that lands above minY, and every loop here is capped at about 20
        ' passes.
        frakce = Int(minY / intR1) * intR1
        iLoop = 0
        Do While (frakce > minY And iLoop < 20)
            iLoop += 1
            frakce = (Math.Floor(frakce / intR1) - celychiselnas) * intR1
        Loop
        iLoop = 0
        ' The top is raised to the smallest step multiple at or above maxY.
        frakceMax = Int(maxY / intR1) * intR1
        Do While (frakceMax < maxY And iLoop < 20)
            iLoop += 1
            frakceMax = (Math.Ceiling(frakceMax / intR1) + celychiselnas) * intR1
        Loop

        iLoop = 0
        Dim reducer As Double = 2
        ' While the span holds iYTicky or more steps, the step grows by ×2 and ×2.5 alternately,
        ' giving 10, 20, 50, 100.
        Do Until (frakceMax - frakce) / intR1 < iYTicky OrElse iLoop > 20
            iLoop += 1
            intR1 *= reducer
            If reducer = 2 Then
                reducer = 2.5
            Else
                reducer = 2
            End If
        Loop

        iLoop = 0
        reducer = 2
        ' If the span holds fewer than iYTicky/2.5 steps, the step shrinks by ÷2 and ÷2.5
        ' alternately (10, 5, 2, 1) so coarse scales get more divisions.
        Do While (frakceMax - frakce) / intR1 < iYTicky / 2.5 And iLoop < 20
            iLoop += 1
            intR1 /= reducer
            If reducer = 2 Then
                reducer = 2.5
            Else
                reducer = 2
            End If
        Loop

        iLoop = 0
        ' Bounds are rounded again because the step may have changed; the 1e-14 on the top keeps a
        ' quotient that falls just short of a whole number through rounding from being floored one
        ' step too low.
        frakce = Int(minY / intR1) * intR1
        Do While (frakce > minY And iLoop < 20)
            iLoop += 1
            frakce = (Math.Floor(frakce / intR1) - celychiselnas) * intR1
        Loop
        iLoop = 0
        frakceMax = Int(maxY / intR1 + 1.0E-14) * intR1
        Do While (frakceMax < maxY And iLoop < 20)
            iLoop += 1
            frakceMax = (Math.Ceiling(frakceMax / intR1) + celychiselnas) * intR1
        Loop

        minY = frakce
        maxY = frakceMax
        ' stepY is the final span divided by iYTicky, so it need not equal the rounding step
        ' intR1.
        stepY = (maxY - minY) / iYTicky
    End Sub
    ''' <summary>
    ''' Entries are added by SetTooltipText and removed when their control is disposed.
    ''' </summary>
    Private ReadOnly _toolTips As New System.Collections.Generic.Dictionary(Of Control, ToolTip)
    Private Sub OnTooltipControlDisposed(sender As Object, e As System.EventArgs)
        ' Removing the entry before disposing keeps the dictionary from holding a disposed ToolTip
        ' and the dead control.
        Dim ctr As Control = DirectCast(sender, Control)
        Dim toolTip1 As ToolTip = Nothing
        If _toolTips.TryGetValue(ctr, toolTip1) Then
            _toolTips.Remove(ctr)
            toolTip1.Dispose()
        End If
    End Sub
    Public Sub SetTooltipText(Ctr As Control, MyToolTipText As String, Optional ShowAlways As Boolean = True)
        Dim toolTip1 As ToolTip = Nothing
        ' The Disposed handler is attached only when the ToolTip is first created, so repeated
        ' calls do not stack handlers.
        If Not _toolTips.TryGetValue(Ctr, toolTip1) Then
            toolTip1 = New ToolTip()
            _toolTips(Ctr) = toolTip1
            AddHandler Ctr.Disposed, AddressOf OnTooltipControlDisposed
        End If
        toolTip1.IsBalloon = True
        ' Force the ToolTip text to be displayed whether Or Not the form is active.
        toolTip1.ShowAlways = ShowAlways
        ' Clearing and hiding first drops the previous text and closes any balloon still showing
        ' it.
        toolTip1.RemoveAll()
        toolTip1.Hide(Ctr)

        ' Set up the ToolTip text.
        toolTip1.SetToolTip(Ctr, MyToolTipText)
    End Sub
    Public Function GetTooltipText(Ctr As Control) As String
        Dim toolTip1 As ToolTip = Nothing
        ' Nothing, or a control never given text through SetTooltipText, yields an empty string.
        If Ctr Is Nothing OrElse Not _toolTips.TryGetValue(Ctr, toolTip1) Then Return ""
        Return toolTip1.GetToolTip(Ctr)
    End Function

    Public Function MergeMatrices(Matrix1 As String(,), Matrix2 As String(,), Optional ByRef blnSuccess As Boolean = False) As String(,)
        Dim k As Integer, n As Integer, radky1 As Integer, radky2 As Integer, sloupce As Integer

        ' blnSuccess stays False on any early return or caught exception; an empty input returns
        ' the other array as it is.
        blnSuccess = False
        If Matrix1.Length = 0 Then Return Matrix2
        If Matrix2.Length = 0 Then Return Matrix1
        Try
            sloupce = UBound(Matrix1, 2)
            If sloupce <> UBound(Matrix2, 2) Then
                ' Matrix2 is padded or cut to Matrix1's column count; ReDim Preserve may change
                ' only this last dimension.
                ReDim Preserve Matrix2(UBound(Matrix2, 1), sloupce)
            End If
            radky1 = UBound(Matrix1, 1)
            radky2 = UBound(Matrix2, 1) + 1
            ' Matrix1 grows to last row radky1 + radky2; e.g. 3 rows (upper bound 2) plus 2 rows
            ' gives upper bound 4, and rows 3..4 receive Matrix2 rows 0..1.
            RedimPreserveStr2(Matrix1, radky1 + radky2, sloupce)

            For k = radky1 + 1 To radky1 + radky2
                For n = 0 To sloupce
                    Matrix1(k, n) = Matrix2(k - (radky1 + 1), n)
                Next n
            Next k
            blnSuccess = True
        Catch ex1 As Exception
        End Try
        Return Matrix1
    End Function
    Public Function MergeMatrices(Matrix1 As Double(,), Matrix2 As Double(,), Optional ByRef blnSuccess As Boolean = False) As Double(,)
        Dim k As Integer, n As Integer, radky1 As Integer, radky2 As Integer, sloupce As Integer

        blnSuccess = False
        If Matrix1.Length = 0 Then Return Matrix2
        If Matrix2.Length = 0 Then Return Matrix1
        Try
            sloupce = UBound(Matrix1, 2)
            ' Unlike the String overload, a column mismatch returns Nothing instead of padding.
            If sloupce <> UBound(Matrix2, 2) Then Return Nothing
            radky1 = UBound(Matrix1, 1)
            radky2 = UBound(Matrix2, 1) + 1
            RedimPreserveDbl2(Matrix1, radky1 + radky2, sloupce)

            For k = radky1 + 1 To radky1 + radky2
                For n = 0 To sloupce
                    Matrix1(k, n) = Matrix2(k - (radky1 + 1), n)
                Next n
            Next k
            blnSuccess = True
        Catch ex1 As Exception
        End Try
        Return Matrix1
    End Function
    Public Function MergeMatrices(Matrix1 As Object(,), Matrix2 As Object(,), Optional ByRef blnSuccess As Boolean = False) As Object(,)
        Dim k As Integer, n As Integer, radky1 As Integer, radky2 As Integer, sloupce As Integer

        blnSuccess = False
        ' Here a Nothing in the first cell also counts as an empty array.
        If Matrix1.Length = 0 OrElse IsNothing(Matrix1(0, 0)) Then Return Matrix2
        If Matrix2.Length = 0 OrElse IsNothing(Matrix2(0, 0)) Then Return Matrix1
        Try
            sloupce = UBound(Matrix1, 2)
            If sloupce <> UBound(Matrix2, 2) Then Return Nothing
            radky1 = UBound(Matrix1, 1)
            radky2 = UBound(Matrix2, 1) + 1
            RedimPreserveObj2(Matrix1, radky1 + radky2, sloupce)

            For k = radky1 + 1 To radky1 + radky2
                For n = 0 To sloupce
                    Matrix1(k, n) = Matrix2(k - (radky1 + 1), n)
                Next n
            Next k
            blnSuccess = True
        Catch ex1 As Exception
        End Try
        Return Matrix1
    End Function

    Public Function GetNonblank(ParamArray vntVal() As Object) As String
        Dim n As Integer = -1, strVal As String = ""

        ' An empty ParamArray has UBound -1, so the loop is skipped and "" returned.
        If Not IsNothing(vntVal) Then n = UBound(vntVal)
        For i = 0 To n
            ' The first argument that is not Nothing, not DBNull and not empty as text wins; later
            ' ones are ignored.
            If Not IsNothing(vntVal(i)) Then
                If Not IsDBNull(vntVal(i)) Then
                    If vntVal(i).ToString <> "" Then
                        strVal = vntVal(i).ToString
                        Exit For
                    End If
                End If
            End If
        Next i
        Return strVal
    End Function
    Public Function GetStringPart(Text As String, Separator As Char, Optional PartIdx As Integer = 0) As String
        Dim strParts() As String = Text.Split(Separator)
        ' Growing the array to PartIdx makes absent parts Nothing, so "a; b" split on ';' gives
        ' "b" for index 1 and "" for index 3.
        ReDim Preserve strParts(PartIdx)
        Return If(strParts(PartIdx), "").Trim
    End Function

    Public Function NormalizeTs(dt As DateTime) As DateTime
        ' Drops the fraction of a second; the result's Kind is Unspecified whatever dt's was.
        Return New DateTime(dt.Year, dt.Month, dt.Day, dt.Hour, dt.Minute, dt.Second)
    End Function
End Module

''' <summary>
''' Read-only text/value pair; the constructor takes the text first and the value second.
''' </summary>
Public Class clsItemMembers
    Private _Value As String
    Private _Text As String
    Public Sub New(ByVal strText As String, ByVal strValue As String)
        _Value = strValue
        _Text = strText
    End Sub
    Public ReadOnly Property Value() As String
        Get
            Return _Value
        End Get
    End Property
    Public ReadOnly Property Text() As String
        Get
            Return _Text
        End Get
    End Property
End Class
End Namespace
