' Declares the designer half of a Windows Forms form as fields: numbered text boxes, labels and
' radio buttons in two group boxes, five tab pages, and a button, plus private state and control
' arrays. Each WithEvents field lets handlers attach to that control's events with Handles
' clauses. The arrays near the end let numbered controls be reached by index once they are filled.
Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class frmSrc
    Inherits System.Windows.Forms.Form

    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' The digits in these names are kept as they stand. The numbers run 10 to 16, then 20.
    ''' </summary>
    Friend WithEvents txtSource20 As System.Windows.Forms.TextBox
    Friend WithEvents txtSource16 As System.Windows.Forms.TextBox
    Friend WithEvents txtSource15 As System.Windows.Forms.TextBox
    Friend WithEvents txtSource14 As System.Windows.Forms.TextBox
    Friend WithEvents txtSource13 As System.Windows.Forms.TextBox
    Friend WithEvents txtSource12 As System.Windows.Forms.TextBox
    Friend WithEvents txtSource11 As System.Windows.Forms.TextBox
    Friend WithEvents txtSource10 As System.Windows.Forms.TextBox
    Friend WithEvents lblUnit As System.Windows.Forms.Label
    Friend WithEvents lblTag As System.Windows.Forms.Label
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents lblSource6 As System.Windows.Forms.Label
    Friend WithEvents lblSource5 As System.Windows.Forms.Label
    Friend WithEvents lblSource4 As System.Windows.Forms.Label
    Friend WithEvents lblSource3 As System.Windows.Forms.Label
    Friend WithEvents lblSource2 As System.Windows.Forms.Label
    Friend WithEvents lblSource1 As System.Windows.Forms.Label
    Friend WithEvents lblSource0 As System.Windows.Forms.Label
    ''' <summary>
    ''' The radio buttons declared after each group box carry that box's name stem. They are
    ''' numbered from 0, and optBasis5 is declared further down.
    ''' </summary>
    Friend WithEvents fraBasis As System.Windows.Forms.GroupBox
    Friend WithEvents optBasis3 As System.Windows.Forms.RadioButton
    Friend WithEvents optBasis4 As System.Windows.Forms.RadioButton
    Friend WithEvents optBasis1 As System.Windows.Forms.RadioButton
    Friend WithEvents optBasis2 As System.Windows.Forms.RadioButton
    Friend WithEvents optBasis0 As System.Windows.Forms.RadioButton
    Friend WithEvents fraFormat As System.Windows.Forms.GroupBox
    Friend WithEvents optFormat1 As System.Windows.Forms.RadioButton
    Friend WithEvents optFormat0 As System.Windows.Forms.RadioButton
    Friend WithEvents txtGrid4 As System.Windows.Forms.TextBox
    Friend WithEvents txtGrid3 As System.Windows.Forms.TextBox
    Friend WithEvents txtGrid2 As System.Windows.Forms.TextBox
    Friend WithEvents txtGrid1 As System.Windows.Forms.TextBox
    Friend WithEvents txtGrid0 As System.Windows.Forms.TextBox
    Friend WithEvents lblGrid4 As System.Windows.Forms.Label
    Friend WithEvents lblGrid3 As System.Windows.Forms.Label
    Friend WithEvents lblGrid2 As System.Windows.Forms.Label
    Friend WithEvents lblGrid1 As System.Windows.Forms.Label
    Friend WithEvents lblGrid0 As System.Windows.Forms.Label
    ''' <summary>
    ''' Each tab page is referred to only by its field name; nothing here gives it text or contents.
    ''' </summary>
    Friend WithEvents OPC As System.Windows.Forms.TabPage
    Friend WithEvents IP21 As System.Windows.Forms.TabPage
    Friend WithEvents LIMS As System.Windows.Forms.TabPage
    Friend WithEvents lblUnitHdr As System.Windows.Forms.Label
    Friend WithEvents lblTagHdr As System.Windows.Forms.Label
    Friend WithEvents lblValueHdr As System.Windows.Forms.Label
    Friend WithEvents OPH As System.Windows.Forms.TabPage
    Friend WithEvents MSQL As System.Windows.Forms.TabPage
    Friend WithEvents optBasis5 As System.Windows.Forms.RadioButton
    Friend WithEvents lblOra0 As System.Windows.Forms.Label
    Friend WithEvents cmdOraInfo As System.Windows.Forms.Button

    ''' <summary>
    ''' It is declared without bounds, so it stays Nothing until it is ReDim'd or assigned, and
    ''' indexing it before then throws a NullReferenceException.
    ''' </summary>
    Private Grid2D(,) As String
    Private L_RowIdx As Integer
    ''' <summary>
    ''' A single statement declares two String fields. Both start as Nothing, not as empty strings.
    ''' </summary>
    Private KeyDownTxt As String, KeyUpTxt As String
    ''' <summary>
    ''' A Boolean field starts as False until code sets it.
    ''' </summary>
    Private L_Activated As Boolean
    Private SRC_Old As M02_Declar.TypeSRC
    ''' <summary>
    ''' The characters the file box refuses: a folder's path (dBase, text) and a file's full path
    ''' (Access, Excel) alike may hold none of the characters invalid in a path.
    ''' </summary>
    Private L_InvalidPathChars() As Char = IO.Path.GetInvalidPathChars(), L_InvalidFileChars() As Char = IO.Path.GetInvalidPathChars()
    ''' <summary>
    ''' Like Grid2D, this stays Nothing until it is allocated.
    ''' </summary>
    Private L_BasisCPT() As Integer


    ''' <summary>
    ''' These arrays hold no elements at declaration. Code that loops over them or indexes them
    ''' needs them filled first, for example optBasis(0) referring to optBasis0, or it throws a
    ''' NullReferenceException.
    ''' </summary>
    Private optFormat() As System.Windows.Forms.RadioButton
    Private optBasis() As System.Windows.Forms.RadioButton
    Private optTimestamp() As System.Windows.Forms.RadioButton
    Private txtGrid() As System.Windows.Forms.TextBox
    Private txtSource() As System.Windows.Forms.TextBox
    Private cboSource() As System.Windows.Forms.ComboBox
End Class
End Namespace
