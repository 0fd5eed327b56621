Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEditTp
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
        Me.grdTp = New System.Windows.Forms.DataGridView()
        Me.colVar = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colValue = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.cmdOK = New System.Windows.Forms.Button()
        Me.cmdCancel = New System.Windows.Forms.Button()
        CType(Me.grdTp, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        Me.colVar.HeaderText = "" : Me.colVar.Name = "colVar" : Me.colVar.ReadOnly = True : Me.colVar.Width = 50
        Me.colID.HeaderText = "ID" : Me.colID.Name = "colID" : Me.colID.ReadOnly = True : Me.colID.Width = 160
        Me.colValue.HeaderText = "" : Me.colValue.Name = "colValue" : Me.colValue.ReadOnly = True : Me.colValue.Width = 100
        Me.colType.HeaderText = "TP" : Me.colType.Name = "colType" : Me.colType.Width = 60
        Me.grdTp.AllowUserToAddRows = False
        Me.grdTp.AllowUserToDeleteRows = False
        Me.grdTp.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.grdTp.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colVar, Me.colID, Me.colValue, Me.colType})
        Me.grdTp.Location = New System.Drawing.Point(8, 8) : Me.grdTp.Size = New System.Drawing.Size(420, 380) : Me.grdTp.Name = "grdTp"
        Me.grdTp.RowHeadersVisible = False
        Me.cmdOK.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cmdOK.Location = New System.Drawing.Point(242, 396) : Me.cmdOK.Size = New System.Drawing.Size(90, 27) : Me.cmdOK.Name = "cmdOK"
        Me.cmdCancel.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.cmdCancel.Location = New System.Drawing.Point(338, 396) : Me.cmdCancel.Size = New System.Drawing.Size(90, 27) : Me.cmdCancel.Name = "cmdCancel"
        Me.CancelButton = Me.cmdCancel
        Me.ClientSize = New System.Drawing.Size(436, 432)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.grdTp, Me.cmdOK, Me.cmdCancel})
        Me.MinimizeBox = False
        Me.Name = "frmEditTp"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        CType(Me.grdTp, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents grdTp As System.Windows.Forms.DataGridView
    Friend WithEvents colVar As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colValue As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents cmdOK As System.Windows.Forms.Button
    Friend WithEvents cmdCancel As System.Windows.Forms.Button
End Class
End Namespace
