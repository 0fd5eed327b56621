' A Windows Forms window is declared here through its constructor, its Dispose override, a set of
' event-bound control fields (buttons, text boxes, radio buttons, labels, a group box, a check
' box, a combo box and toolbar items) and private per-form state. Construction runs
' InitializeComponent. Dispose releases the components container before handing off to the base
' Form.
Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmStrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' InitializeComponent is the only call made here, so any setup of the control fields happens
    ''' inside it; until then every field below holds Nothing, zero, False or an empty Color.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes MyBase.Dispose run even when components.Dispose throws, so the
        ' form's own window resources are still released.
        Try
            ' A False disposing value means the call comes from finalization, where other managed
            ' objects must not be touched, and the Nothing check covers a form whose container was
            ' never created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Because these fields are WithEvents, any Handles clauses on them attach when a control is
    ''' assigned and detach from the previous control when the field is reassigned.
    ''' </summary>
    Friend WithEvents cmdDens0 As System.Windows.Forms.Button
    Friend WithEvents txtDens0 As System.Windows.Forms.TextBox
    Friend WithEvents cmdVisc1 As System.Windows.Forms.Button
    Friend WithEvents txtVisc1 As System.Windows.Forms.TextBox
    Friend WithEvents cmdVisc0 As System.Windows.Forms.Button
    Friend WithEvents txtVisc0 As System.Windows.Forms.TextBox
    Friend WithEvents fraModel As System.Windows.Forms.GroupBox
    Friend WithEvents lblModel3 As System.Windows.Forms.Label
    Friend WithEvents cmdModel3 As System.Windows.Forms.Button
    Friend WithEvents txtModel3 As System.Windows.Forms.TextBox
    Friend WithEvents lblModel2 As System.Windows.Forms.Label
    Friend WithEvents cmdModel2 As System.Windows.Forms.Button
    Friend WithEvents txtModel2 As System.Windows.Forms.TextBox
    Friend WithEvents lblModel1 As System.Windows.Forms.Label
    Friend WithEvents cmdModel1 As System.Windows.Forms.Button
    Friend WithEvents txtModel1 As System.Windows.Forms.TextBox
    Friend WithEvents lblModel0 As System.Windows.Forms.Label
    Friend WithEvents cmdModel0 As System.Windows.Forms.Button
    Friend WithEvents txtModel0 As System.Windows.Forms.TextBox
    Friend WithEvents chkModel As System.Windows.Forms.CheckBox
    Friend WithEvents optDens1 As System.Windows.Forms.RadioButton
    Friend WithEvents optDens0 As System.Windows.Forms.RadioButton
    Friend WithEvents optVisc1 As System.Windows.Forms.RadioButton
    Friend WithEvents optVisc0 As System.Windows.Forms.RadioButton
    Friend WithEvents txtDiam As System.Windows.Forms.TextBox
    Friend WithEvents lblDiam As System.Windows.Forms.Label
    Friend WithEvents lblDiam1 As System.Windows.Forms.Label
    Friend WithEvents lblCSum2 As System.Windows.Forms.Label
    Friend WithEvents lblCSum1 As System.Windows.Forms.Label
    Friend WithEvents lblMCalc3 As System.Windows.Forms.Label
    Friend WithEvents lblPump2 As System.Windows.Forms.Label
    Friend WithEvents lblPump3 As System.Windows.Forms.Label
    Friend WithEvents cmdInfo As System.Windows.Forms.ToolStripButton
    Friend WithEvents sepInfo As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents lblPostproc As System.Windows.Forms.Label
    Friend WithEvents lblMixture As Label
    Friend WithEvents cboMixture As ComboBox

        ''' <summary>
        ''' Dim at class level declares Private instance fields, so each open form keeps its own
        ''' copy of this state.
        ''' </summary>
        Dim L_Title As String
        Dim L_PrevStrmType As Integer
        Dim L_Pink As System.Drawing.Color
        Dim L_MasterStrm, L_MasterStrmOld As Integer
        Dim L_DependStrm, L_DependStrmOld As Boolean
        Dim L_EachDtbNameOK As Boolean
        Dim L_KeyDownTxt, L_KeyUpTxt As String
        Dim L_Activated As Boolean

        ''' <summary>
        ''' These arrays are declared without bounds and stay Nothing until ReDim or an assignment
        ''' gives them storage, so indexing them earlier throws.
        ''' </summary>
        Dim Rate2D(,) As String
        Dim Conc2D(,) As String
        Dim Pump2D(,) As String
        Dim Pipe2D(,) As String

        Dim L_RowIdx, L_ColIdx As Integer
        Dim L_EditRate As System.Windows.Forms.TextBox
        Dim L_EditConc As System.Windows.Forms.TextBox
        Dim L_EditPipe As TextBox
        Dim L_EditPump As System.Windows.Forms.TextBox
        ''' <summary>
        ''' This is the only field with an initializer, so it holds a fresh TypeBDT from
        ''' construction on, while the other object fields start as Nothing.
        ''' </summary>
        Dim BDT_Old As New Torlafen.Net.M02_Declar.TypeBDT
        Dim L_CurrentCell As System.Windows.Forms.DataGridViewCell

        Dim L_MixExcluded As Boolean
End Class
End Namespace
