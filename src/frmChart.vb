Imports ZedGraph

Namespace Torlafen.Net
''' <summary>
''' Trend chart of the tags in TR (M46_Group) over a time span ending after GRP.LastDate, read from the task history
''' by ReadForTrend and drawn with ZedGraph (Mono's System.Windows.Forms.DataVisualization draws nothing). ShowTrend,
''' frmHist4 and frmGRP fill GRP, SPN and TR and open it. With more tags than GRP.ChartCount one tag is shown at a
''' time: GRP.Pos (from 1) chooses it and receives the last choice.
''' </summary>
Public Class frmChart

    Private L_Loading As Boolean
    Private L_DescY()() As String
    Private ReadOnly L_Colors() As Color = {Color.Blue, Color.Red, Color.Green, Color.DarkOrange, Color.Purple, Color.Teal, Color.Brown, Color.Black}

    Private Sub frmChart_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        L_Loading = True
        Me.Font = GetFontObj(Me.Font, CFG.Charset, CFG.FName, 0)
        Text = GRP.Name
        ReDim L_DescY(GRP.TagCount - 1)
        For i As Integer = 0 To GRP.TagCount - 1
            lstTags.Items.Add(TR(i).tag & If(TR(i).Unit <> "", " [" & TR(i).Unit & "]", ""))
            L_DescY(i) = CType(TR(i).DescY.Clone, String())
        Next
        If GRP.TagCount <= Math.Max(1, GRP.ChartCount) Then
            For i As Integer = 0 To lstTags.Items.Count - 1
                lstTags.SetSelected(i, True)
            Next
        ElseIf lstTags.Items.Count > 0 Then
            lstTags.SelectionMode = SelectionMode.One
            lstTags.SelectedIndex = If(GRP.Pos >= 1 AndAlso GRP.Pos <= GRP.TagCount, GRP.Pos - 1, 0)
        End If
        For k As Integer = 1 To SPN.Count
            cboSpan.Items.Add(SPN.Span(k) & " " & If(SPN.XUnit = "H", "h", "d"))
        Next
        If cboSpan.Items.Count > 0 Then cboSpan.SelectedIndex = Math.Min(Math.Max(SPN.DefPos, 1), cboSpan.Items.Count) - 1
        chkSteps.Checked = SPN.Steps
        chkMarkers.Checked = SPN.Markers
        chkDrift.Checked = SPN.Drift
        L_Loading = False
        DrawTrends()
    End Sub

    ''' <summary>Reads the chosen tags for the chosen span from the history and draws measured and reconciled values.</summary>
    Public Sub DrawTrends()
        If L_Loading Then Exit Sub
        CursorWait2Current()
        Dim Span As Integer
        Span_Change(cboSpan.SelectedIndex + 1, Span)
        SPN.CurSpan = Span
        SPN.Steps = chkSteps.Checked
        SPN.Markers = chkMarkers.Checked
        SPN.Drift = chkDrift.Checked
        ' The chart ends at GRP.ZeroDate, the midnight after GRP.LastDate, and begins Span hours or days before it;
        ' the callers read GRP.ZeroDate and SPN.CurSpan back when it closes.
        Dim InitDate As Date
        SetDates(SPN.XUnit, GRP.LastDate, Span, GRP.ZeroDate, InitDate)

        Dim Pane As GraphPane = zgcTrend.GraphPane
        Pane.CurveList.Clear()
        Pane.Title.Text = GRP.Name
        Pane.XAxis.Title.Text = Msg(924, -1)
        Pane.YAxis.Title.Text = ""
        Pane.XAxis.Type = AxisType.Date
        Pane.XAxis.Scale.Format = If(SPN.XUnit = "H", "dd.MM HH:mm", "dd.MM.yy")
        Pane.XAxis.Scale.Min = New XDate(InitDate)
        Pane.XAxis.Scale.Max = New XDate(GRP.ZeroDate)
        Dim Shown As Integer = 0
        For Each i As Integer In lstTags.SelectedIndices
            If Shown >= Math.Max(1, GRP.ChartCount) Then Exit For
            Shown += 1
            TR(i).PointCount = 0
            ReDim TR(i).Arr(3, 0)
            TR(i).DescY = CType(L_DescY(i).Clone, String())
            ReadForTrend(InitDate, GRP.ZeroDate, GRP.QLimit, i)
            If TR(i).PointCount > 0 Then
                Trend_Cut(TR(i), GRP.ZeroDate, Span)
                Trend_Steps(TR(i))
                Trend_Drift(TR(i))
            End If
            AddCurve(i, 1)
            AddCurve(i, 2)
        Next
        zgcTrend.AxisChange()
        zgcTrend.Invalidate()
        CursorDefault2Current()
    End Sub

    ''' <summary>One curve of TR(i): row 1 of its Arr holds the measured values, row 2 the reconciled, row 3 the time stamps.</summary>
    Private Sub AddCurve(ByVal i As Integer, ByVal Row As Integer)
        Dim Points As New PointPairList()
        For k As Integer = 0 To TR(i).PointCount - 1
            If IsNothing(TR(i).Arr(3, k)) OrElse IsNothing(TR(i).Arr(Row, k)) Then Continue For
            Points.Add(New XDate(CDate(TR(i).Arr(3, k))), CDbl(TR(i).Arr(Row, k)))
        Next
        If Points.Count = 0 Then Exit Sub
        Dim Clr As Color = L_Colors((2 * i + Row - 1) Mod L_Colors.Length)
        Dim Curve As LineItem = zgcTrend.GraphPane.AddCurve(TR(i).tag & " - " & TR(i).DescY(Row), Points, Clr, If(SPN.Markers, SymbolType.Circle, SymbolType.None))
        Curve.Line.Width = 2
    End Sub

    Private Sub Options_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSpan.SelectedIndexChanged, chkSteps.CheckedChanged, chkMarkers.CheckedChanged, chkDrift.CheckedChanged, lstTags.SelectedIndexChanged
        DrawTrends()
    End Sub

    Private Sub cmdExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExcel.Click
        TrendToExcel(Me, GRP.Name)
    End Sub

    Private Sub frmChart_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If lstTags.SelectionMode = SelectionMode.One AndAlso lstTags.SelectedIndex >= 0 Then GRP.Pos = lstTags.SelectedIndex + 1
    End Sub

End Class
End Namespace
