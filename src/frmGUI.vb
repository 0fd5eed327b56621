Imports System.Math
Imports System.ComponentModel
Imports System.IO
Imports System.Threading

Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmGUI
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer

    Friend WithEvents mnuSolver20 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSolver22 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents lblMeasure As System.Windows.Forms.Label
    Friend WithEvents mnuRM21 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemZoom3 As System.Windows.Forms.ToolStripMenuItem
    ''' <summary>
    ''' Separator; same cast rule as mnuProgram5.
    ''' </summary>
    Friend WithEvents mnuSystemData6 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuSystemData7 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemData8 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemData5 As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuSystemData9 As System.Windows.Forms.ToolStripMenuItem

    Dim L_Shift As Integer          'quantity of items, that are not visible in SldProject(x)-frame
    Dim L_ToLayout As Integer       'is greather than 0, if scrollbars are used for scrolling
    Dim L_Activated As Boolean      'frmGUI is active form
    Dim L_SchemaDrawn As Boolean    'First save of System-schema must check, if picture box is empty. L_schemadrawn is TRUE then
    Dim L_DontScroll As Boolean     'update scroll bars (tasks, streams)
    Dim L_ActStrm As Integer        'active stream number
    Dim L_ActNode As Integer        'active node number
    Dim L_ActExch As Integer        'active exchanger number
    Dim L_ActDesc As Integer        'active description number
    ''' <summary>
    ''' These form-level fields keep their values between separate mouse events. Each starts at 0
    ''' until assigned.
    ''' </summary>
    Dim L_SrcNode As Integer
    Dim L_TrgNode As Integer
    Dim L_Dragged As Integer
    Dim L_X1old As Integer
    Dim L_Y1old As Integer
    Dim L_Reroute As Boolean
    Dim L_PrevNWorkMode As M02_Declar.TypeWorkMode
    ''' <summary>
    ''' Declared without bounds, so it is Nothing until ReDim or an assignment gives it elements;
    ''' indexing it before then throws NullReferenceException. Unlike optComp0 it is not WithEvents,
    ''' so events of the buttons it holds need AddHandler rather than a Handles clause.
    ''' </summary>
    Private optComp() As RadioButton


    ''' <summary>
    ''' Form-level, so the values survive from one mouse event to the next. The Integer fields start
    ''' at 0 and mdown, valx and valy start False until assigned.
    ''' </summary>
    Dim startx As Integer
    Dim starty As Integer
    Dim endy As Integer
    Dim endx As Integer
    Dim finalx As Integer
    Dim finaly As Integer
    Dim mdown As Boolean
    Dim valx As Boolean
    Dim valy As Boolean
    Dim difx As Integer
    Dim dify As Integer
    ''' <summary>
    ''' System.Threading.Timer runs its callback on a thread-pool thread, not the UI thread, so any
    ''' control touched from the callback has to be reached through Invoke or BeginInvoke. Keeping
    ''' the timer in this field keeps it reachable; a timer with no live reference can be collected
    ''' and stop firing. It keeps firing until Dispose or Change stops it.
    ''' </summary>
    Private MyTimer As System.Threading.Timer
End Class
End Namespace
