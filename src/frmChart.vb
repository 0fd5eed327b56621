Imports System.Windows.Forms.DataVisualization.Charting

Namespace Torlafen.Net
''' <summary>
''' Trend chart of the tags in TR (M46_Group) over a time span ending at GRP.LastDate, read from the task history
''' by ReadForTrend. ShowTrend, frmHist4 and frmGRP fill GRP, SPN and TR and open it. With more tags than
''' GRP.ChartCount one tag is shown at a time: GRP.Pos (from 1) chooses it and receives the last choice.
''' </summary>
Public Class frmChart

    Private L_Loading As Boolean
    Private L_DescY()() As String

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
        Dim InitDate As Date = CalcXDate(SPN.XUnit, GRP.LastDate, -Span)

        chtTrend.Series.Clear()
        With chtTrend.ChartAreas(0).AxisX
            .LabelStyle.Format = If(SPN.XUnit = "H", "dd.MM HH:mm", "dd.MM.yy")
            .Minimum = InitDate.ToOADate
            .Maximum = GRP.LastDate.ToOADate
        End With
        Dim Shown As Integer = 0
        For Each i As Integer In lstTags.SelectedIndices
            If Shown >= Math.Max(1, GRP.ChartCount) Then Exit For
            Shown += 1
            TR(i).PointCount = 0
            ReDim TR(i).Arr(3, 0)
            TR(i).DescY = CType(L_DescY(i).Clone, String())
            ReadForTrend(InitDate, GRP.LastDate, GRP.QLimit, i)
            If TR(i).PointCount > 0 Then
                Trend_Cut(TR(i), GRP.LastDate, Span)
                Trend_Steps(TR(i))
                Trend_Drift(TR(i))
            End If
            AddSeries(i, 1)
            AddSeries(i, 2)
        Next
        CursorDefault2Current()
    End Sub

    Private Sub AddSeries(ByVal i As Integer, ByVal Row As Integer)
        Dim s As New Series(TR(i).tag & " - " & TR(i).DescY(Row)) With {
            .ChartType = SeriesChartType.Line, .XValueType = ChartValueType.DateTime, .BorderWidth = 2}
        If SPN.Markers Then s.MarkerStyle = MarkerStyle.Circle
        For k As Integer = 0 To TR(i).PointCount - 1
            If IsNothing(TR(i).Arr(3, k)) OrElse IsNothing(TR(i).Arr(Row, k)) Then Continue For
            s.Points.AddXY(CDate(TR(i).Arr(3, k)), CDbl(TR(i).Arr(Row, k)))
        Next
        If s.Points.Count > 0 Then chtTrend.Series.Add(s)
    End Sub

    Private Sub Options_Changed(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSpan.SelectedIndexChanged, chkSteps.CheckedChanged, chkMarkers.CheckedChanged, chkDrift.CheckedChanged, lstTags.SelectedIndexChanged
        DrawTrends()
    End Sub

    Private Sub cmdExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdExcel.Click
        TrendToExcel(Me, GRP.Name)
    End Sub

    Private Sub frmChart_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        If lstTags.SelectionMode = SelectionMode.One AndAlso lstTags.SelectedIndex >= 0 Then GRP.Pos = lstTags.SelectedIndex + 1
    End Sub

End Class
End Namespace
