' Declares a Windows Forms window: a toolbar, a two-page tab control holding two data grids,
' labels, a code combo box, a find text box, a tag list box and a three-part status bar, plus
' form-level state such as string tables, position counters, flags, cell indexes and edit boxes.
' Dispose releases the designer component container before the base form cleans up.
Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmImp1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Controls are created by InitializeComponent, so none of the WithEvents fields can be used
    ''' before this call returns.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Try/Finally makes the base Dispose run even if disposing the component container throws.
        Try
            ' components stays Nothing when no designer component needed a container; the false
            ' disposing path, used during finalization, touches no managed objects.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdEnbloc As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator2 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdExcel As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator5 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents cmdHelp As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents grdImpC As System.Windows.Forms.DataGridView
    Friend WithEvents lblQty As System.Windows.Forms.Label
    Friend WithEvents lblTask As System.Windows.Forms.Label
    Friend WithEvents lblQtyC As System.Windows.Forms.Label
    Friend WithEvents grdImp As System.Windows.Forms.DataGridView
    Friend WithEvents tabImp As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents lblCode As System.Windows.Forms.Label
    Friend WithEvents cboCode As System.Windows.Forms.ComboBox
    Friend WithEvents txtFind As System.Windows.Forms.TextBox
    Friend WithEvents lblTag As System.Windows.Forms.Label
    Friend WithEvents lvwTag0 As System.Windows.Forms.ListBox
    Friend WithEvents sbrHelp As System.Windows.Forms.StatusStrip
    Friend WithEvents lblVariable As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblInfo As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblValue As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblMeasureCN As System.Windows.Forms.Label
    Friend WithEvents lblMeasure As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label

    Dim L_FileCode As Int32
    ''' <summary>
    ''' Both two-dimensional arrays are Nothing until dimensioned, so reading them earlier throws.
    ''' </summary>
    Dim Conc2D(,) As String
    Dim Rate2D(,) As String
    Dim BDT_Old As M02_Declar.TypeBDT
    Dim L_RatePos As Int32
    Dim L_RatePos_Old As Int32
    Dim L_ConcPos As Integer
    Dim L_ConcUsed As Boolean
    Dim L_KeyDownTxt As String
    Dim L_KeyUpTxt As String
    Dim L_Activated As Boolean
    Dim L_Checking As Boolean
    Dim L_RowIdx, L_ColIdx, L_RowIdxR, L_ColIdxR, L_RowIdxC, L_ColIdxC As Integer
    ''' <summary>
    ''' Neither edit box is created here; both stay Nothing until assigned.
    ''' </summary>
    Dim editBox As TextBox
    Dim editBoxC As TextBox
    ''' <summary>
    ''' Field initializers run before the constructor body, so this combo box exists before
    ''' InitializeComponent runs, and WithEvents lets Handles clauses attach to it.
    ''' </summary>
    Private WithEvents comboBox As ComboBox = New ComboBox()
    Private L_DV As DataView
    Private L_DGV() As DataGridView
    Private L_Src(,) As String
End Class
End Namespace
