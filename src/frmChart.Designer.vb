Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChart
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.zgcTrend = New ZedGraph.ZedGraphControl()
        Me.lstTags = New System.Windows.Forms.ListBox()
        Me.lblSpan = New System.Windows.Forms.Label()
        Me.cboSpan = New System.Windows.Forms.ComboBox()
        Me.chkSteps = New System.Windows.Forms.CheckBox()
        Me.chkMarkers = New System.Windows.Forms.CheckBox()
        Me.chkDrift = New System.Windows.Forms.CheckBox()
        Me.cmdExcel = New System.Windows.Forms.Button()
        Me.cmdClose = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'zgcTrend
        '
        Me.zgcTrend.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.zgcTrend.Location = New System.Drawing.Point(8, 8)
        Me.zgcTrend.Name = "zgcTrend"
        Me.zgcTrend.Size = New System.Drawing.Size(600, 440)
        Me.zgcTrend.TabIndex = 0
        '
        'lstTags
        '
        Me.lstTags.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstTags.IntegralHeight = False
        Me.lstTags.Location = New System.Drawing.Point(616, 8)
        Me.lstTags.Name = "lstTags"
        Me.lstTags.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended
        Me.lstTags.Size = New System.Drawing.Size(176, 250)
        Me.lstTags.TabIndex = 1
        '
        'lblSpan
        '
        Me.lblSpan.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lblSpan.Location = New System.Drawing.Point(616, 266)
        Me.lblSpan.Name = "lblSpan"
        Me.lblSpan.Size = New System.Drawing.Size(176, 18)
        Me.lblSpan.TabIndex = 2
        Me.lblSpan.Text = "Time span"
        '
        'cboSpan
        '
        Me.cboSpan.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cboSpan.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboSpan.Location = New System.Drawing.Point(616, 286)
        Me.cboSpan.Name = "cboSpan"
        Me.cboSpan.Size = New System.Drawing.Size(176, 21)
        Me.cboSpan.TabIndex = 3
        '
        'chkSteps
        '
        Me.chkSteps.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkSteps.Location = New System.Drawing.Point(616, 314)
        Me.chkSteps.Name = "chkSteps"
        Me.chkSteps.Size = New System.Drawing.Size(176, 20)
        Me.chkSteps.TabIndex = 4
        Me.chkSteps.Text = "Steps"
        '
        'chkMarkers
        '
        Me.chkMarkers.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkMarkers.Location = New System.Drawing.Point(616, 336)
        Me.chkMarkers.Name = "chkMarkers"
        Me.chkMarkers.Size = New System.Drawing.Size(176, 20)
        Me.chkMarkers.TabIndex = 5
        Me.chkMarkers.Text = "Markers"
        '
        'chkDrift
        '
        Me.chkDrift.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.chkDrift.Location = New System.Drawing.Point(616, 358)
        Me.chkDrift.Name = "chkDrift"
        Me.chkDrift.Size = New System.Drawing.Size(176, 20)
        Me.chkDrift.TabIndex = 6
        Me.chkDrift.Text = "Drift"
        '
        'cmdExcel
        '
        Me.cmdExcel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdExcel.Location = New System.Drawing.Point(616, 390)
        Me.cmdExcel.Name = "cmdExcel"
        Me.cmdExcel.Size = New System.Drawing.Size(176, 26)
        Me.cmdExcel.TabIndex = 7
        Me.cmdExcel.Text = "Excel"
        '
        'cmdClose
        '
        Me.cmdClose.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.cmdClose.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.cmdClose.Location = New System.Drawing.Point(616, 422)
        Me.cmdClose.Name = "cmdClose"
        Me.cmdClose.Size = New System.Drawing.Size(176, 26)
        Me.cmdClose.TabIndex = 8
        Me.cmdClose.Text = "Close"
        '
        'frmChart
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.cmdClose
        Me.ClientSize = New System.Drawing.Size(800, 456)
        Me.Controls.Add(Me.zgcTrend)
        Me.Controls.Add(Me.lstTags)
        Me.Controls.Add(Me.lblSpan)
        Me.Controls.Add(Me.cboSpan)
        Me.Controls.Add(Me.chkSteps)
        Me.Controls.Add(Me.chkMarkers)
        Me.Controls.Add(Me.chkDrift)
        Me.Controls.Add(Me.cmdExcel)
        Me.Controls.Add(Me.cmdClose)
        Me.MinimizeBox = False
        Me.Name = "frmChart"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Trend"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents zgcTrend As ZedGraph.ZedGraphControl
    Friend WithEvents lstTags As System.Windows.Forms.ListBox
    Friend WithEvents lblSpan As System.Windows.Forms.Label
    Friend WithEvents cboSpan As System.Windows.Forms.ComboBox
    Friend WithEvents chkSteps As System.Windows.Forms.CheckBox
    Friend WithEvents chkMarkers As System.Windows.Forms.CheckBox
    Friend WithEvents chkDrift As System.Windows.Forms.CheckBox
    Friend WithEvents cmdExcel As System.Windows.Forms.Button
    Friend WithEvents cmdClose As System.Windows.Forms.Button
End Class
End Namespace
