' DECLARES THE STATE OF A WINDOWS FORM: DESIGNER-BOUND CONTROLS, COLUMN AND ROW INDEX PAIRS,
' TWO-DIMENSIONAL STRING ARRAYS, ARRAYS OF LABELS AND TEXT BOXES, TWO COLORS AND AN OLEDB
' CONNECTION.
Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmFchC
    Inherits System.Windows.Forms.Form

    'REQUIRED BY THE WINDOWS FORM DESIGNER
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WITHEVENTS LETS HANDLES CLAUSES IN OTHER PARTS OF THIS PARTIAL CLASS BIND TO THESE CONTROLS'
    ''' EVENTS.
    ''' </summary>
    Friend WithEvents optCalculateA5 As System.Windows.Forms.RadioButton
    Friend WithEvents lblUnitsB5 As System.Windows.Forms.Label
    Friend WithEvents CommandB52 As System.Windows.Forms.Button
    Friend WithEvents TextB51 As System.Windows.Forms.TextBox
    Friend WithEvents LabelB50 As System.Windows.Forms.Label

   Private L_Part As Integer
   Private L_Activated As Boolean
   Private L_KeyDownText As String

   ''' <summary>
   ''' TWO INDEPENDENT COLUMN AND ROW PAIRS; EACH STARTS AT ZERO UNTIL ASSIGNED.
   ''' </summary>
   Private L_ColIdx As Integer
   Private L_RowIdx As Integer
   Private L_ColIdx2 As Integer
   Private L_RowIdx2 As Integer

   Private L_Counter As String
   Private L_Name As String

   Private L_Counter2 As String
   Private L_Name2 As String

   Private L_DifHV As Double

   ''' <summary>
   ''' EACH STRING(,) STAYS NOTHING UNTIL ALLOCATED, SO READING IT FIRST RAISES
   ''' NULLREFERENCEEXCEPTION.
   ''' </summary>
   Private L_Array As String(,)
   Private L_Array2 As String(,)
   Private L_Array3 As String(,)
   Private L_Array4 As String(,)
   Private L_Array5 As String(,)
   Private L_Array6 As String(,)
   ''' <summary>
   ''' THESE CONTROL ARRAYS ARE ALSO NOTHING UNTIL CREATED.
   ''' </summary>
   Private Title As Label()
   Private Label1 As Label()
   Private Text1 As TextBox()
   Private Label3 As Label()
   Private Text3 As TextBox()
   Private Label4 As Label()
   Private Text4 As TextBox()
   Private Label6 As Label()
   Private Text6 As TextBox()
   ''' <summary>
   ''' BOTH COLORS HOLD COLOR.EMPTY UNTIL SET.
   ''' </summary>
   Private L_ActiveColor As System.Drawing.Color
   Private L_PasiveColor As System.Drawing.Color
   Private L_cnnFCH As OleDb.OleDbConnection 'CONNECTION
End Class
End Namespace
