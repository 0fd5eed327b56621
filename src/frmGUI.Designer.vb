Namespace Torlafen.Net
Partial Class frmGUI
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer
    Private dlgPrint As New PrintDialog
    Private dlgPrintPreview As New PrintPreviewDialog
    Dim myCallback As New System.Threading.TimerCallback(AddressOf Tick)

    Public Sub New()
        InitializeComponent()
    End Sub

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then components.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.HorizMenu = New System.Windows.Forms.MenuStrip()
        Me.ContextMenuStrip1 = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.sbrHelp = New System.Windows.Forms.StatusStrip()
        Me.lblHelp = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblInfo = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblProgress = New ClsLabelWithBar2()
        Me.lblUser = New System.Windows.Forms.ToolStripStatusLabel()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.lblRecon = New System.Windows.Forms.ToolStripStatusLabel()
        Me.hsbGui = New System.Windows.Forms.HScrollBar()
        Me.vsbGui = New System.Windows.Forms.VScrollBar()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblTitle2 = New System.Windows.Forms.Label()
        Me.pctDesc1 = New System.Windows.Forms.Panel()
        Me.optComp0 = New System.Windows.Forms.RadioButton()
        Me.cmdCloseDesc1 = New System.Windows.Forms.Button()
        Me.lblDrag0 = New System.Windows.Forms.Label()
        Me.lblMeasure = New System.Windows.Forms.Label()
        Me.mnuProgram = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgram0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgram1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgram2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgram3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgramAdmin0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgramAdmin1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgramAdmin2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuProgramAdmin4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgramAdmin5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgramAdmin6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator3 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuProgramAdmin8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgramAdmin9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgramAdmin10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgramAdmin11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuProgramAdmin13 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuProgramAdmin15 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgramAdmin16 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgram4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgramHelp0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgramHelp1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgramHelp2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuProgram5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuProgram6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTask3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTask6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask7 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTask8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaskImport0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaskImport1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaskImport2ToolStripMenuItem = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTaskImport3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaskImport4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem25 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTaskImport6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaskImport7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem26 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTaskImport9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask10 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTask11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaskHistory0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaskHistory1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaskHistory2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaskHistory3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaskHistory4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaskHistory5 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTaskHistory6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaskReports0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaskReports1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem28 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTaskReports3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask13 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaskYields0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaskYields1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTaskYields2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTaskYields3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask14 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask15 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask16 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask17 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTask18 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask19 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask20 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask21 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask22 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuTask23 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuTask24 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystem0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystem1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSystem2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemZoom0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemZoom1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemZoom2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemZoom3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemZoom4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator11 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSystemZoom6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystem3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemImage0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemImage1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSystemImage2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemImage3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystem4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemLayout0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemLayout1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystem5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemPrint0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemPrint1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystem6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSystem7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystem8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemData0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemData1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemData2 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSystemData3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemData4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemData5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemData6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSystemData7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemData8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystemData9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystem9 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSystem10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystem11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystem12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystem13 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystem14 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystem15 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSystem16 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSystem17 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSystem18 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNodes = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNodes0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNodes1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNodes2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNodes3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNodes4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem9 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuNodes6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNodes7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem10 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuNodes9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNodes10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNodes11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNodes12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator12 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuNodes14 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNodes15 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNodes16 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStreams = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStreams0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStreams1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStreams2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStreams3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStreams4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStreams5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStreams6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem12 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuStreams8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStreams9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStreams10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem13 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuStreams12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStreams13 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuStreams14 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExchangers = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExchangers0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExchangers1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExchangers2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExchangers3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExchangers4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem14 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExchangers6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExchangers7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExchangers8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExchangers9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem15 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuExchangers11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExchangers12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuExchangers13 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDesc = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDesc0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDesc1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDesc2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuDesc3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAccessories = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAccessories0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAccessories1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAccessories2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAccessories3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAccessories4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAccessories5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAccessories6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAccessories7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem8 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAccessories9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAccessoriesUE0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAccessoriesUE1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuAccessoriesUE2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator10 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuAccessories11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem17 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuOptions6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuOptions8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator15 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuOptions10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem18 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSolver2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolverReport0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator14 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSolverReport2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolverReport3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolverReport4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolverReport5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolverExport0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolverExport1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver7 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSolver8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver13 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver14 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSolver15 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver16 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver17 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver18 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuSolver19 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver20 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver21 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuSolver22 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariants = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariants0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariants1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariants2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariants3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariSolver0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuVariSolver2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariSolver6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator6 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuVariSolver8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariSolver9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariSolver10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariSolver11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariSolver12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariSolver13 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariants4 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariSolver20 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator7 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuVariSolver22 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariSolver26 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator8 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuVariSolver28 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariSolver29 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariSolver210 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariSolver211 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariSolver212 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuVariSolver213 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripMenuItem22 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuVariants6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator17 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuVariants8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuInterrupt = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM0 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM1 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM2 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM3 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM4 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRM5 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM6 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM7 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM8 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM9 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM10 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM11 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM12 = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator13 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRM14 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM15 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM16 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM17 = New System.Windows.Forms.ToolStripSeparator()
        Me.mnuRM18 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM19 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM20 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM21 = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuRM22 = New System.Windows.Forms.ToolStripMenuItem()
        Me.HorizMenu.SuspendLayout()
        Me.ContextMenuStrip1.SuspendLayout()
        Me.sbrHelp.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pctDesc1.SuspendLayout()
        Me.SuspendLayout()
        '
        'HorizMenu
        '
        Me.HorizMenu.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuProgram, Me.mnuTask, Me.mnuSystem, Me.mnuNodes, Me.mnuStreams, Me.mnuExchangers, Me.mnuDesc, Me.mnuAccessories, Me.mnuOptions, Me.mnuSolver, Me.mnuVariants, Me.mnuInterrupt})
        Me.HorizMenu.Location = New System.Drawing.Point(0, 0)
        Me.HorizMenu.Name = "HorizMenu"
        Me.HorizMenu.Size = New System.Drawing.Size(800, 24)
        Me.HorizMenu.TabIndex = 0
        '
        'ContextMenuStrip1
        '
        Me.ContextMenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuRM0, Me.mnuRM1, Me.mnuRM2, Me.mnuRM3, Me.mnuRM4, Me.mnuRM5, Me.mnuRM6, Me.mnuRM7, Me.mnuRM8, Me.mnuRM9, Me.mnuRM10, Me.mnuRM11, Me.mnuRM12, Me.ToolStripSeparator13, Me.mnuRM14, Me.mnuRM15, Me.mnuRM16, Me.mnuRM17, Me.mnuRM18, Me.mnuRM19, Me.mnuRM20, Me.mnuRM21, Me.mnuRM22})
        Me.ContextMenuStrip1.Name = "ContextMenuStrip1"
        '
        'sbrHelp
        '
        Me.sbrHelp.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.lblHelp, Me.lblInfo, Me.lblProgress, Me.lblUser, Me.ToolStripStatusLabel1, Me.lblRecon})
        Me.sbrHelp.Location = New System.Drawing.Point(0, 602)
        Me.sbrHelp.Name = "sbrHelp"
        Me.sbrHelp.Size = New System.Drawing.Size(800, 22)
        Me.sbrHelp.TabIndex = 1
        '
        'lblHelp
        '
        Me.lblHelp.Name = "lblHelp"
        Me.lblHelp.Spring = True
        Me.lblHelp.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblInfo
        '
        Me.lblInfo.Name = "lblInfo"
        Me.lblInfo.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        '
        'lblProgress
        '
        Me.lblProgress.AutoSize = False
        Me.lblProgress.Name = "lblProgress"
        Me.lblProgress.Size = New System.Drawing.Size(80, 17)
        '
        'lblUser
        '
        Me.lblUser.Name = "lblUser"
        Me.lblUser.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        '
        'lblRecon
        '
        Me.lblRecon.Name = "lblRecon"
        Me.lblRecon.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
        '
        'hsbGui
        '
        Me.hsbGui.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.hsbGui.Name = "hsbGui"
        Me.hsbGui.Size = New System.Drawing.Size(783, 17)
        Me.hsbGui.TabIndex = 2
        '
        'vsbGui
        '
        Me.vsbGui.Dock = System.Windows.Forms.DockStyle.Right
        Me.vsbGui.Name = "vsbGui"
        Me.vsbGui.Size = New System.Drawing.Size(17, 561)
        Me.vsbGui.TabIndex = 3
        '
        'Panel1
        '
        Me.Panel1.BackColor = System.Drawing.Color.Transparent
        Me.Panel1.Controls.Add(Me.lblTitle2)
        Me.Panel1.Controls.Add(Me.lblTitle)
        Me.Panel1.Location = New System.Drawing.Point(200, 200)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(400, 120)
        Me.Panel1.TabIndex = 4
        '
        'lblTitle
        '
        Me.lblTitle.Dock = System.Windows.Forms.DockStyle.Top
        Me.lblTitle.Font = New System.Drawing.Font("Microsoft Sans Serif", 24.0!, System.Drawing.FontStyle.Bold)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(400, 60)
        Me.lblTitle.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'lblTitle2
        '
        Me.lblTitle2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.lblTitle2.Name = "lblTitle2"
        Me.lblTitle2.TextAlign = System.Drawing.ContentAlignment.TopCenter
        '
        'pctDesc1
        '
        Me.pctDesc1.AutoScroll = True
        Me.pctDesc1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pctDesc1.Controls.Add(Me.cmdCloseDesc1)
        Me.pctDesc1.Controls.Add(Me.optComp0)
        Me.pctDesc1.Location = New System.Drawing.Point(8, 32)
        Me.pctDesc1.Name = "pctDesc1"
        Me.pctDesc1.Size = New System.Drawing.Size(180, 240)
        Me.pctDesc1.TabIndex = 5
        Me.pctDesc1.Visible = False
        '
        'optComp0
        '
        Me.optComp0.AutoSize = True
        Me.optComp0.Location = New System.Drawing.Point(6, 30)
        Me.optComp0.Name = "optComp0"
        Me.optComp0.TabIndex = 1
        Me.optComp0.Visible = False
        '
        'cmdCloseDesc1
        '
        Me.cmdCloseDesc1.Location = New System.Drawing.Point(150, 2)
        Me.cmdCloseDesc1.Name = "cmdCloseDesc1"
        Me.cmdCloseDesc1.Size = New System.Drawing.Size(24, 22)
        Me.cmdCloseDesc1.TabIndex = 0
        Me.cmdCloseDesc1.Text = "X"
        '
        'lblDrag0
        '
        Me.lblDrag0.AutoSize = True
        Me.lblDrag0.Name = "lblDrag0"
        Me.lblDrag0.Visible = False
        '
        'lblMeasure
        '
        Me.lblMeasure.AutoSize = True
        Me.lblMeasure.Name = "lblMeasure"
        Me.lblMeasure.Visible = False
        '
        'mnuProgram
        '
        Me.mnuProgram.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuProgram0, Me.mnuProgram1, Me.mnuProgram2, Me.mnuProgram3, Me.mnuProgram4, Me.mnuProgram5, Me.mnuProgram6})
        Me.mnuProgram.Name = "mnuProgram"
        '
        'mnuProgram0
        '
        Me.mnuProgram0.Name = "mnuProgram0"
        '
        'mnuProgram1
        '
        Me.mnuProgram1.Name = "mnuProgram1"
        '
        'mnuProgram2
        '
        Me.mnuProgram2.Name = "mnuProgram2"
        '
        'mnuProgram3
        '
        Me.mnuProgram3.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuProgramAdmin0, Me.mnuProgramAdmin1, Me.mnuProgramAdmin2, Me.ToolStripSeparator2, Me.mnuProgramAdmin4, Me.mnuProgramAdmin5, Me.mnuProgramAdmin6, Me.ToolStripSeparator3, Me.mnuProgramAdmin8, Me.mnuProgramAdmin9, Me.mnuProgramAdmin10, Me.mnuProgramAdmin11, Me.ToolStripSeparator4, Me.mnuProgramAdmin13, Me.ToolStripSeparator5, Me.mnuProgramAdmin15, Me.mnuProgramAdmin16})
        Me.mnuProgram3.Name = "mnuProgram3"
        '
        'mnuProgramAdmin0
        '
        Me.mnuProgramAdmin0.Name = "mnuProgramAdmin0"
        '
        'mnuProgramAdmin1
        '
        Me.mnuProgramAdmin1.Name = "mnuProgramAdmin1"
        '
        'mnuProgramAdmin2
        '
        Me.mnuProgramAdmin2.Name = "mnuProgramAdmin2"
        '
        'ToolStripSeparator2
        '
        Me.ToolStripSeparator2.Name = "ToolStripSeparator2"
        '
        'mnuProgramAdmin4
        '
        Me.mnuProgramAdmin4.Name = "mnuProgramAdmin4"
        '
        'mnuProgramAdmin5
        '
        Me.mnuProgramAdmin5.Name = "mnuProgramAdmin5"
        '
        'mnuProgramAdmin6
        '
        Me.mnuProgramAdmin6.Name = "mnuProgramAdmin6"
        '
        'ToolStripSeparator3
        '
        Me.ToolStripSeparator3.Name = "ToolStripSeparator3"
        '
        'mnuProgramAdmin8
        '
        Me.mnuProgramAdmin8.Name = "mnuProgramAdmin8"
        '
        'mnuProgramAdmin9
        '
        Me.mnuProgramAdmin9.Name = "mnuProgramAdmin9"
        '
        'mnuProgramAdmin10
        '
        Me.mnuProgramAdmin10.Name = "mnuProgramAdmin10"
        '
        'mnuProgramAdmin11
        '
        Me.mnuProgramAdmin11.Name = "mnuProgramAdmin11"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        '
        'mnuProgramAdmin13
        '
        Me.mnuProgramAdmin13.Name = "mnuProgramAdmin13"
        '
        'ToolStripSeparator5
        '
        Me.ToolStripSeparator5.Name = "ToolStripSeparator5"
        '
        'mnuProgramAdmin15
        '
        Me.mnuProgramAdmin15.Name = "mnuProgramAdmin15"
        '
        'mnuProgramAdmin16
        '
        Me.mnuProgramAdmin16.Name = "mnuProgramAdmin16"
        '
        'mnuProgram4
        '
        Me.mnuProgram4.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuProgramHelp0, Me.mnuProgramHelp1, Me.mnuProgramHelp2})
        Me.mnuProgram4.Name = "mnuProgram4"
        '
        'mnuProgramHelp0
        '
        Me.mnuProgramHelp0.Name = "mnuProgramHelp0"
        '
        'mnuProgramHelp1
        '
        Me.mnuProgramHelp1.Name = "mnuProgramHelp1"
        '
        'mnuProgramHelp2
        '
        Me.mnuProgramHelp2.Name = "mnuProgramHelp2"
        '
        'mnuProgram5
        '
        Me.mnuProgram5.Name = "mnuProgram5"
        '
        'mnuProgram6
        '
        Me.mnuProgram6.Name = "mnuProgram6"
        '
        'mnuTask
        '
        Me.mnuTask.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTask0, Me.mnuTask1, Me.mnuTask2, Me.mnuTask3, Me.mnuTask4, Me.mnuTask5, Me.mnuTask6, Me.mnuTask7, Me.mnuTask8, Me.mnuTask9, Me.mnuTask10, Me.mnuTask11, Me.mnuTask12, Me.mnuTask13, Me.mnuTask14, Me.mnuTask15, Me.mnuTask16, Me.mnuTask17, Me.mnuTask18, Me.mnuTask19, Me.mnuTask20, Me.mnuTask21, Me.mnuTask22, Me.mnuTask23, Me.mnuTask24})
        Me.mnuTask.Name = "mnuTask"
        '
        'mnuTask0
        '
        Me.mnuTask0.Name = "mnuTask0"
        '
        'mnuTask1
        '
        Me.mnuTask1.Name = "mnuTask1"
        '
        'mnuTask2
        '
        Me.mnuTask2.Name = "mnuTask2"
        '
        'mnuTask3
        '
        Me.mnuTask3.Name = "mnuTask3"
        '
        'mnuTask4
        '
        Me.mnuTask4.Name = "mnuTask4"
        '
        'mnuTask5
        '
        Me.mnuTask5.Name = "mnuTask5"
        '
        'mnuTask6
        '
        Me.mnuTask6.Name = "mnuTask6"
        '
        'mnuTask7
        '
        Me.mnuTask7.Name = "mnuTask7"
        '
        'mnuTask8
        '
        Me.mnuTask8.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTaskImport0, Me.mnuTaskImport1, Me.mnuTaskImport2ToolStripMenuItem, Me.mnuTaskImport3, Me.mnuTaskImport4, Me.ToolStripMenuItem25, Me.mnuTaskImport6, Me.mnuTaskImport7, Me.ToolStripMenuItem26, Me.mnuTaskImport9})
        Me.mnuTask8.Name = "mnuTask8"
        '
        'mnuTaskImport0
        '
        Me.mnuTaskImport0.Name = "mnuTaskImport0"
        '
        'mnuTaskImport1
        '
        Me.mnuTaskImport1.Name = "mnuTaskImport1"
        '
        'mnuTaskImport2ToolStripMenuItem
        '
        Me.mnuTaskImport2ToolStripMenuItem.Name = "mnuTaskImport2ToolStripMenuItem"
        '
        'mnuTaskImport3
        '
        Me.mnuTaskImport3.Name = "mnuTaskImport3"
        '
        'mnuTaskImport4
        '
        Me.mnuTaskImport4.Name = "mnuTaskImport4"
        '
        'ToolStripMenuItem25
        '
        Me.ToolStripMenuItem25.Name = "ToolStripMenuItem25"
        '
        'mnuTaskImport6
        '
        Me.mnuTaskImport6.Name = "mnuTaskImport6"
        '
        'mnuTaskImport7
        '
        Me.mnuTaskImport7.Name = "mnuTaskImport7"
        '
        'ToolStripMenuItem26
        '
        Me.ToolStripMenuItem26.Name = "ToolStripMenuItem26"
        '
        'mnuTaskImport9
        '
        Me.mnuTaskImport9.Name = "mnuTaskImport9"
        '
        'mnuTask9
        '
        Me.mnuTask9.Name = "mnuTask9"
        '
        'mnuTask10
        '
        Me.mnuTask10.Name = "mnuTask10"
        '
        'mnuTask11
        '
        Me.mnuTask11.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTaskHistory0, Me.mnuTaskHistory1, Me.mnuTaskHistory2, Me.mnuTaskHistory3, Me.mnuTaskHistory4, Me.mnuTaskHistory5, Me.mnuTaskHistory6})
        Me.mnuTask11.Name = "mnuTask11"
        '
        'mnuTaskHistory0
        '
        Me.mnuTaskHistory0.Name = "mnuTaskHistory0"
        '
        'mnuTaskHistory1
        '
        Me.mnuTaskHistory1.Name = "mnuTaskHistory1"
        '
        'mnuTaskHistory2
        '
        Me.mnuTaskHistory2.Name = "mnuTaskHistory2"
        '
        'mnuTaskHistory3
        '
        Me.mnuTaskHistory3.Name = "mnuTaskHistory3"
        '
        'mnuTaskHistory4
        '
        Me.mnuTaskHistory4.Name = "mnuTaskHistory4"
        '
        'mnuTaskHistory5
        '
        Me.mnuTaskHistory5.Name = "mnuTaskHistory5"
        '
        'mnuTaskHistory6
        '
        Me.mnuTaskHistory6.Name = "mnuTaskHistory6"
        '
        'mnuTask12
        '
        Me.mnuTask12.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTaskReports0, Me.mnuTaskReports1, Me.ToolStripMenuItem28, Me.mnuTaskReports3})
        Me.mnuTask12.Name = "mnuTask12"
        '
        'mnuTaskReports0
        '
        Me.mnuTaskReports0.Name = "mnuTaskReports0"
        '
        'mnuTaskReports1
        '
        Me.mnuTaskReports1.Name = "mnuTaskReports1"
        '
        'ToolStripMenuItem28
        '
        Me.ToolStripMenuItem28.Name = "ToolStripMenuItem28"
        '
        'mnuTaskReports3
        '
        Me.mnuTaskReports3.Name = "mnuTaskReports3"
        '
        'mnuTask13
        '
        Me.mnuTask13.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuTaskYields0, Me.mnuTaskYields1, Me.mnuTaskYields2, Me.mnuTaskYields3})
        Me.mnuTask13.Name = "mnuTask13"
        '
        'mnuTaskYields0
        '
        Me.mnuTaskYields0.Name = "mnuTaskYields0"
        '
        'mnuTaskYields1
        '
        Me.mnuTaskYields1.Name = "mnuTaskYields1"
        '
        'mnuTaskYields2
        '
        Me.mnuTaskYields2.Name = "mnuTaskYields2"
        '
        'mnuTaskYields3
        '
        Me.mnuTaskYields3.Name = "mnuTaskYields3"
        '
        'mnuTask14
        '
        Me.mnuTask14.Name = "mnuTask14"
        '
        'mnuTask15
        '
        Me.mnuTask15.Name = "mnuTask15"
        '
        'mnuTask16
        '
        Me.mnuTask16.Name = "mnuTask16"
        '
        'mnuTask17
        '
        Me.mnuTask17.Name = "mnuTask17"
        '
        'mnuTask18
        '
        Me.mnuTask18.Name = "mnuTask18"
        '
        'mnuTask19
        '
        Me.mnuTask19.Name = "mnuTask19"
        '
        'mnuTask20
        '
        Me.mnuTask20.Name = "mnuTask20"
        '
        'mnuTask21
        '
        Me.mnuTask21.Name = "mnuTask21"
        '
        'mnuTask22
        '
        Me.mnuTask22.Name = "mnuTask22"
        '
        'mnuTask23
        '
        Me.mnuTask23.Name = "mnuTask23"
        '
        'mnuTask24
        '
        Me.mnuTask24.Name = "mnuTask24"
        '
        'mnuSystem
        '
        Me.mnuSystem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSystem0, Me.mnuSystem1, Me.mnuSystem2, Me.mnuSystem3, Me.mnuSystem4, Me.mnuSystem5, Me.mnuSystem6, Me.mnuSystem7, Me.mnuSystem8, Me.mnuSystem9, Me.mnuSystem10, Me.mnuSystem11, Me.mnuSystem12, Me.mnuSystem13, Me.mnuSystem14, Me.mnuSystem15, Me.mnuSystem16, Me.mnuSystem17, Me.mnuSystem18})
        Me.mnuSystem.Name = "mnuSystem"
        '
        'mnuSystem0
        '
        Me.mnuSystem0.Name = "mnuSystem0"
        '
        'mnuSystem1
        '
        Me.mnuSystem1.Name = "mnuSystem1"
        '
        'mnuSystem2
        '
        Me.mnuSystem2.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSystemZoom0, Me.mnuSystemZoom1, Me.mnuSystemZoom2, Me.mnuSystemZoom3, Me.mnuSystemZoom4, Me.ToolStripSeparator11, Me.mnuSystemZoom6})
        Me.mnuSystem2.Name = "mnuSystem2"
        '
        'mnuSystemZoom0
        '
        Me.mnuSystemZoom0.Name = "mnuSystemZoom0"
        '
        'mnuSystemZoom1
        '
        Me.mnuSystemZoom1.Name = "mnuSystemZoom1"
        '
        'mnuSystemZoom2
        '
        Me.mnuSystemZoom2.Name = "mnuSystemZoom2"
        '
        'mnuSystemZoom3
        '
        Me.mnuSystemZoom3.Name = "mnuSystemZoom3"
        Me.mnuSystemZoom3.Text = "Move area"
        '
        'mnuSystemZoom4
        '
        Me.mnuSystemZoom4.Name = "mnuSystemZoom4"
        '
        'ToolStripSeparator11
        '
        Me.ToolStripSeparator11.Name = "ToolStripSeparator11"
        '
        'mnuSystemZoom6
        '
        Me.mnuSystemZoom6.Name = "mnuSystemZoom6"
        '
        'mnuSystem3
        '
        Me.mnuSystem3.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSystemImage0, Me.mnuSystemImage1, Me.mnuSystemImage2, Me.mnuSystemImage3})
        Me.mnuSystem3.Name = "mnuSystem3"
        '
        'mnuSystemImage0
        '
        Me.mnuSystemImage0.Name = "mnuSystemImage0"
        '
        'mnuSystemImage1
        '
        Me.mnuSystemImage1.Name = "mnuSystemImage1"
        '
        'mnuSystemImage2
        '
        Me.mnuSystemImage2.Name = "mnuSystemImage2"
        '
        'mnuSystemImage3
        '
        Me.mnuSystemImage3.Name = "mnuSystemImage3"
        '
        'mnuSystem4
        '
        Me.mnuSystem4.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSystemLayout0, Me.mnuSystemLayout1})
        Me.mnuSystem4.Name = "mnuSystem4"
        '
        'mnuSystemLayout0
        '
        Me.mnuSystemLayout0.Name = "mnuSystemLayout0"
        '
        'mnuSystemLayout1
        '
        Me.mnuSystemLayout1.Name = "mnuSystemLayout1"
        '
        'mnuSystem5
        '
        Me.mnuSystem5.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSystemPrint0, Me.mnuSystemPrint1})
        Me.mnuSystem5.Name = "mnuSystem5"
        '
        'mnuSystemPrint0
        '
        Me.mnuSystemPrint0.Name = "mnuSystemPrint0"
        '
        'mnuSystemPrint1
        '
        Me.mnuSystemPrint1.Name = "mnuSystemPrint1"
        '
        'mnuSystem6
        '
        Me.mnuSystem6.Name = "mnuSystem6"
        '
        'mnuSystem7
        '
        Me.mnuSystem7.Name = "mnuSystem7"
        '
        'mnuSystem8
        '
        Me.mnuSystem8.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSystemData0, Me.mnuSystemData1, Me.mnuSystemData2, Me.mnuSystemData3, Me.mnuSystemData4, Me.mnuSystemData5, Me.mnuSystemData6, Me.mnuSystemData7, Me.mnuSystemData8, Me.mnuSystemData9})
        Me.mnuSystem8.Name = "mnuSystem8"
        '
        'mnuSystemData0
        '
        Me.mnuSystemData0.Name = "mnuSystemData0"
        '
        'mnuSystemData1
        '
        Me.mnuSystemData1.Name = "mnuSystemData1"
        '
        'mnuSystemData2
        '
        Me.mnuSystemData2.Name = "mnuSystemData2"
        '
        'mnuSystemData3
        '
        Me.mnuSystemData3.Name = "mnuSystemData3"
        '
        'mnuSystemData4
        '
        Me.mnuSystemData4.Name = "mnuSystemData4"
        '
        'mnuSystemData5
        '
        Me.mnuSystemData5.Name = "mnuSystemData5"
        '
        'mnuSystemData6
        '
        Me.mnuSystemData6.Name = "mnuSystemData6"
        '
        'mnuSystemData7
        '
        Me.mnuSystemData7.Name = "mnuSystemData7"
        '
        'mnuSystemData8
        '
        Me.mnuSystemData8.Name = "mnuSystemData8"
        '
        'mnuSystemData9
        '
        Me.mnuSystemData9.Name = "mnuSystemData9"
        '
        'mnuSystem9
        '
        Me.mnuSystem9.Name = "mnuSystem9"
        '
        'mnuSystem10
        '
        Me.mnuSystem10.Name = "mnuSystem10"
        '
        'mnuSystem11
        '
        Me.mnuSystem11.Name = "mnuSystem11"
        '
        'mnuSystem12
        '
        Me.mnuSystem12.Name = "mnuSystem12"
        '
        'mnuSystem13
        '
        Me.mnuSystem13.Name = "mnuSystem13"
        '
        'mnuSystem14
        '
        Me.mnuSystem14.Name = "mnuSystem14"
        '
        'mnuSystem15
        '
        Me.mnuSystem15.Name = "mnuSystem15"
        '
        'mnuSystem16
        '
        Me.mnuSystem16.Name = "mnuSystem16"
        '
        'mnuSystem17
        '
        Me.mnuSystem17.Name = "mnuSystem17"
        '
        'mnuSystem18
        '
        Me.mnuSystem18.Name = "mnuSystem18"
        '
        'mnuNodes
        '
        Me.mnuNodes.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuNodes0, Me.mnuNodes1, Me.mnuNodes2, Me.mnuNodes3, Me.mnuNodes4, Me.ToolStripMenuItem9, Me.mnuNodes6, Me.mnuNodes7, Me.ToolStripMenuItem10, Me.mnuNodes9, Me.mnuNodes10, Me.mnuNodes11, Me.mnuNodes12, Me.ToolStripSeparator12, Me.mnuNodes14, Me.mnuNodes15, Me.mnuNodes16})
        Me.mnuNodes.Name = "mnuNodes"
        '
        'mnuNodes0
        '
        Me.mnuNodes0.Name = "mnuNodes0"
        '
        'mnuNodes1
        '
        Me.mnuNodes1.Name = "mnuNodes1"
        '
        'mnuNodes2
        '
        Me.mnuNodes2.Name = "mnuNodes2"
        '
        'mnuNodes3
        '
        Me.mnuNodes3.Name = "mnuNodes3"
        '
        'mnuNodes4
        '
        Me.mnuNodes4.Name = "mnuNodes4"
        '
        'ToolStripMenuItem9
        '
        Me.ToolStripMenuItem9.Name = "ToolStripMenuItem9"
        '
        'mnuNodes6
        '
        Me.mnuNodes6.Name = "mnuNodes6"
        '
        'mnuNodes7
        '
        Me.mnuNodes7.Name = "mnuNodes7"
        '
        'ToolStripMenuItem10
        '
        Me.ToolStripMenuItem10.Name = "ToolStripMenuItem10"
        '
        'mnuNodes9
        '
        Me.mnuNodes9.Name = "mnuNodes9"
        '
        'mnuNodes10
        '
        Me.mnuNodes10.Name = "mnuNodes10"
        '
        'mnuNodes11
        '
        Me.mnuNodes11.Name = "mnuNodes11"
        '
        'mnuNodes12
        '
        Me.mnuNodes12.Name = "mnuNodes12"
        '
        'ToolStripSeparator12
        '
        Me.ToolStripSeparator12.Name = "ToolStripSeparator12"
        '
        'mnuNodes14
        '
        Me.mnuNodes14.Name = "mnuNodes14"
        '
        'mnuNodes15
        '
        Me.mnuNodes15.Name = "mnuNodes15"
        '
        'mnuNodes16
        '
        Me.mnuNodes16.Name = "mnuNodes16"
        '
        'mnuStreams
        '
        Me.mnuStreams.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuStreams0, Me.mnuStreams1, Me.mnuStreams2, Me.mnuStreams3, Me.mnuStreams4, Me.mnuStreams5, Me.mnuStreams6, Me.ToolStripMenuItem12, Me.mnuStreams8, Me.mnuStreams9, Me.mnuStreams10, Me.ToolStripMenuItem13, Me.mnuStreams12, Me.mnuStreams13, Me.mnuStreams14})
        Me.mnuStreams.Name = "mnuStreams"
        '
        'mnuStreams0
        '
        Me.mnuStreams0.Name = "mnuStreams0"
        '
        'mnuStreams1
        '
        Me.mnuStreams1.Name = "mnuStreams1"
        '
        'mnuStreams2
        '
        Me.mnuStreams2.Name = "mnuStreams2"
        '
        'mnuStreams3
        '
        Me.mnuStreams3.Name = "mnuStreams3"
        '
        'mnuStreams4
        '
        Me.mnuStreams4.Name = "mnuStreams4"
        '
        'mnuStreams5
        '
        Me.mnuStreams5.Name = "mnuStreams5"
        '
        'mnuStreams6
        '
        Me.mnuStreams6.Name = "mnuStreams6"
        '
        'ToolStripMenuItem12
        '
        Me.ToolStripMenuItem12.Name = "ToolStripMenuItem12"
        '
        'mnuStreams8
        '
        Me.mnuStreams8.Name = "mnuStreams8"
        '
        'mnuStreams9
        '
        Me.mnuStreams9.Name = "mnuStreams9"
        '
        'mnuStreams10
        '
        Me.mnuStreams10.Name = "mnuStreams10"
        '
        'ToolStripMenuItem13
        '
        Me.ToolStripMenuItem13.Name = "ToolStripMenuItem13"
        '
        'mnuStreams12
        '
        Me.mnuStreams12.Name = "mnuStreams12"
        '
        'mnuStreams13
        '
        Me.mnuStreams13.Name = "mnuStreams13"
        '
        'mnuStreams14
        '
        Me.mnuStreams14.Name = "mnuStreams14"
        '
        'mnuExchangers
        '
        Me.mnuExchangers.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuExchangers0, Me.mnuExchangers1, Me.mnuExchangers2, Me.mnuExchangers3, Me.mnuExchangers4, Me.ToolStripMenuItem14, Me.mnuExchangers6, Me.mnuExchangers7, Me.mnuExchangers8, Me.mnuExchangers9, Me.ToolStripMenuItem15, Me.mnuExchangers11, Me.mnuExchangers12, Me.mnuExchangers13})
        Me.mnuExchangers.Name = "mnuExchangers"
        '
        'mnuExchangers0
        '
        Me.mnuExchangers0.Name = "mnuExchangers0"
        '
        'mnuExchangers1
        '
        Me.mnuExchangers1.Name = "mnuExchangers1"
        '
        'mnuExchangers2
        '
        Me.mnuExchangers2.Name = "mnuExchangers2"
        '
        'mnuExchangers3
        '
        Me.mnuExchangers3.Name = "mnuExchangers3"
        '
        'mnuExchangers4
        '
        Me.mnuExchangers4.Name = "mnuExchangers4"
        '
        'ToolStripMenuItem14
        '
        Me.ToolStripMenuItem14.Name = "ToolStripMenuItem14"
        '
        'mnuExchangers6
        '
        Me.mnuExchangers6.Name = "mnuExchangers6"
        '
        'mnuExchangers7
        '
        Me.mnuExchangers7.Name = "mnuExchangers7"
        '
        'mnuExchangers8
        '
        Me.mnuExchangers8.Name = "mnuExchangers8"
        '
        'mnuExchangers9
        '
        Me.mnuExchangers9.Name = "mnuExchangers9"
        '
        'ToolStripMenuItem15
        '
        Me.ToolStripMenuItem15.Name = "ToolStripMenuItem15"
        '
        'mnuExchangers11
        '
        Me.mnuExchangers11.Name = "mnuExchangers11"
        '
        'mnuExchangers12
        '
        Me.mnuExchangers12.Name = "mnuExchangers12"
        '
        'mnuExchangers13
        '
        Me.mnuExchangers13.Name = "mnuExchangers13"
        '
        'mnuDesc
        '
        Me.mnuDesc.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuDesc0, Me.mnuDesc1, Me.mnuDesc2, Me.mnuDesc3})
        Me.mnuDesc.Name = "mnuDesc"
        '
        'mnuDesc0
        '
        Me.mnuDesc0.Name = "mnuDesc0"
        '
        'mnuDesc1
        '
        Me.mnuDesc1.Name = "mnuDesc1"
        '
        'mnuDesc2
        '
        Me.mnuDesc2.Name = "mnuDesc2"
        '
        'mnuDesc3
        '
        Me.mnuDesc3.Name = "mnuDesc3"
        '
        'mnuAccessories
        '
        Me.mnuAccessories.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAccessories0, Me.mnuAccessories1, Me.mnuAccessories2, Me.mnuAccessories3, Me.mnuAccessories4, Me.mnuAccessories5, Me.mnuAccessories6, Me.mnuAccessories7, Me.ToolStripMenuItem8, Me.mnuAccessories9, Me.ToolStripSeparator10, Me.mnuAccessories11})
        Me.mnuAccessories.Name = "mnuAccessories"
        '
        'mnuAccessories0
        '
        Me.mnuAccessories0.Name = "mnuAccessories0"
        '
        'mnuAccessories1
        '
        Me.mnuAccessories1.Name = "mnuAccessories1"
        '
        'mnuAccessories2
        '
        Me.mnuAccessories2.Name = "mnuAccessories2"
        '
        'mnuAccessories3
        '
        Me.mnuAccessories3.Name = "mnuAccessories3"
        '
        'mnuAccessories4
        '
        Me.mnuAccessories4.Name = "mnuAccessories4"
        '
        'mnuAccessories5
        '
        Me.mnuAccessories5.Name = "mnuAccessories5"
        '
        'mnuAccessories6
        '
        Me.mnuAccessories6.Name = "mnuAccessories6"
        '
        'mnuAccessories7
        '
        Me.mnuAccessories7.Name = "mnuAccessories7"
        '
        'ToolStripMenuItem8
        '
        Me.ToolStripMenuItem8.Name = "ToolStripMenuItem8"
        '
        'mnuAccessories9
        '
        Me.mnuAccessories9.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuAccessoriesUE0, Me.mnuAccessoriesUE1, Me.mnuAccessoriesUE2})
        Me.mnuAccessories9.Name = "mnuAccessories9"
        '
        'mnuAccessoriesUE0
        '
        Me.mnuAccessoriesUE0.Name = "mnuAccessoriesUE0"
        '
        'mnuAccessoriesUE1
        '
        Me.mnuAccessoriesUE1.Name = "mnuAccessoriesUE1"
        '
        'mnuAccessoriesUE2
        '
        Me.mnuAccessoriesUE2.Name = "mnuAccessoriesUE2"
        '
        'ToolStripSeparator10
        '
        Me.ToolStripSeparator10.Name = "ToolStripSeparator10"
        '
        'mnuAccessories11
        '
        Me.mnuAccessories11.Name = "mnuAccessories11"
        Me.mnuAccessories11.Text = "Steam at saturation"
        '
        'mnuOptions
        '
        Me.mnuOptions.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuOptions0, Me.mnuOptions1, Me.mnuOptions2, Me.mnuOptions3, Me.mnuOptions4, Me.ToolStripMenuItem17, Me.mnuOptions6, Me.mnuOptions7, Me.mnuOptions8, Me.ToolStripSeparator15, Me.mnuOptions10})
        Me.mnuOptions.Name = "mnuOptions"
        '
        'mnuOptions0
        '
        Me.mnuOptions0.Name = "mnuOptions0"
        '
        'mnuOptions1
        '
        Me.mnuOptions1.Name = "mnuOptions1"
        '
        'mnuOptions2
        '
        Me.mnuOptions2.Name = "mnuOptions2"
        '
        'mnuOptions3
        '
        Me.mnuOptions3.Name = "mnuOptions3"
        '
        'mnuOptions4
        '
        Me.mnuOptions4.Name = "mnuOptions4"
        '
        'ToolStripMenuItem17
        '
        Me.ToolStripMenuItem17.Name = "ToolStripMenuItem17"
        '
        'mnuOptions6
        '
        Me.mnuOptions6.Name = "mnuOptions6"
        '
        'mnuOptions7
        '
        Me.mnuOptions7.Name = "mnuOptions7"
        '
        'mnuOptions8
        '
        Me.mnuOptions8.Name = "mnuOptions8"
        '
        'ToolStripSeparator15
        '
        Me.ToolStripSeparator15.Name = "ToolStripSeparator15"
        '
        'mnuOptions10
        '
        Me.mnuOptions10.Name = "mnuOptions10"
        '
        'mnuSolver
        '
        Me.mnuSolver.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSolver0, Me.ToolStripMenuItem18, Me.mnuSolver2, Me.mnuSolver3, Me.mnuSolver4, Me.mnuSolver5, Me.mnuSolver6, Me.mnuSolver7, Me.mnuSolver8, Me.mnuSolver9, Me.mnuSolver10, Me.mnuSolver11, Me.mnuSolver12, Me.mnuSolver13, Me.mnuSolver14, Me.mnuSolver15, Me.mnuSolver16, Me.mnuSolver17, Me.mnuSolver18, Me.mnuSolver19, Me.mnuSolver20, Me.mnuSolver21, Me.mnuSolver22})
        Me.mnuSolver.Name = "mnuSolver"
        '
        'mnuSolver0
        '
        Me.mnuSolver0.Name = "mnuSolver0"
        '
        'ToolStripMenuItem18
        '
        Me.ToolStripMenuItem18.Name = "ToolStripMenuItem18"
        '
        'mnuSolver2
        '
        Me.mnuSolver2.Name = "mnuSolver2"
        '
        'mnuSolver3
        '
        Me.mnuSolver3.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSolverReport0, Me.ToolStripSeparator14, Me.mnuSolverReport2, Me.mnuSolverReport3, Me.mnuSolverReport4, Me.mnuSolverReport5})
        Me.mnuSolver3.Name = "mnuSolver3"
        '
        'mnuSolverReport0
        '
        Me.mnuSolverReport0.Name = "mnuSolverReport0"
        '
        'ToolStripSeparator14
        '
        Me.ToolStripSeparator14.Name = "ToolStripSeparator14"
        '
        'mnuSolverReport2
        '
        Me.mnuSolverReport2.Name = "mnuSolverReport2"
        '
        'mnuSolverReport3
        '
        Me.mnuSolverReport3.Name = "mnuSolverReport3"
        '
        'mnuSolverReport4
        '
        Me.mnuSolverReport4.Name = "mnuSolverReport4"
        '
        'mnuSolverReport5
        '
        Me.mnuSolverReport5.Name = "mnuSolverReport5"
        '
        'mnuSolver4
        '
        Me.mnuSolver4.Name = "mnuSolver4"
        '
        'mnuSolver5
        '
        Me.mnuSolver5.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuSolverExport0, Me.mnuSolverExport1})
        Me.mnuSolver5.Name = "mnuSolver5"
        '
        'mnuSolverExport0
        '
        Me.mnuSolverExport0.Name = "mnuSolverExport0"
        '
        'mnuSolverExport1
        '
        Me.mnuSolverExport1.Name = "mnuSolverExport1"
        '
        'mnuSolver6
        '
        Me.mnuSolver6.Name = "mnuSolver6"
        '
        'mnuSolver7
        '
        Me.mnuSolver7.Name = "mnuSolver7"
        '
        'mnuSolver8
        '
        Me.mnuSolver8.Name = "mnuSolver8"
        '
        'mnuSolver9
        '
        Me.mnuSolver9.Name = "mnuSolver9"
        '
        'mnuSolver10
        '
        Me.mnuSolver10.Name = "mnuSolver10"
        '
        'mnuSolver11
        '
        Me.mnuSolver11.Name = "mnuSolver11"
        '
        'mnuSolver12
        '
        Me.mnuSolver12.Name = "mnuSolver12"
        '
        'mnuSolver13
        '
        Me.mnuSolver13.Name = "mnuSolver13"
        '
        'mnuSolver14
        '
        Me.mnuSolver14.Name = "mnuSolver14"
        '
        'mnuSolver15
        '
        Me.mnuSolver15.Name = "mnuSolver15"
        '
        'mnuSolver16
        '
        Me.mnuSolver16.Name = "mnuSolver16"
        '
        'mnuSolver17
        '
        Me.mnuSolver17.Name = "mnuSolver17"
        '
        'mnuSolver18
        '
        Me.mnuSolver18.Name = "mnuSolver18"
        '
        'mnuSolver19
        '
        Me.mnuSolver19.Name = "mnuSolver19"
        '
        'mnuSolver20
        '
        Me.mnuSolver20.Name = "mnuSolver20"
        '
        'mnuSolver21
        '
        Me.mnuSolver21.Name = "mnuSolver21"
        Me.mnuSolver21.Text = "What-if..."
        '
        'mnuSolver22
        '
        Me.mnuSolver22.Name = "mnuSolver22"
        Me.mnuSolver22.Text = "TP table..."
        '
        'mnuVariants
        '
        Me.mnuVariants.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuVariants0, Me.mnuVariants1, Me.mnuVariants2, Me.mnuVariants3, Me.mnuVariants4, Me.ToolStripMenuItem22, Me.mnuVariants6, Me.ToolStripSeparator17, Me.mnuVariants8})
        Me.mnuVariants.Name = "mnuVariants"
        '
        'mnuVariants0
        '
        Me.mnuVariants0.Name = "mnuVariants0"
        '
        'mnuVariants1
        '
        Me.mnuVariants1.Name = "mnuVariants1"
        '
        'mnuVariants2
        '
        Me.mnuVariants2.Name = "mnuVariants2"
        '
        'mnuVariants3
        '
        Me.mnuVariants3.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuVariSolver0, Me.ToolStripSeparator1, Me.mnuVariSolver2, Me.mnuVariSolver6, Me.ToolStripSeparator6, Me.mnuVariSolver8, Me.mnuVariSolver9, Me.mnuVariSolver10, Me.mnuVariSolver11, Me.mnuVariSolver12, Me.mnuVariSolver13})
        Me.mnuVariants3.Name = "mnuVariants3"
        '
        'mnuVariSolver0
        '
        Me.mnuVariSolver0.Name = "mnuVariSolver0"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        '
        'mnuVariSolver2
        '
        Me.mnuVariSolver2.Name = "mnuVariSolver2"
        '
        'mnuVariSolver6
        '
        Me.mnuVariSolver6.Name = "mnuVariSolver6"
        '
        'ToolStripSeparator6
        '
        Me.ToolStripSeparator6.Name = "ToolStripSeparator6"
        '
        'mnuVariSolver8
        '
        Me.mnuVariSolver8.Name = "mnuVariSolver8"
        '
        'mnuVariSolver9
        '
        Me.mnuVariSolver9.Name = "mnuVariSolver9"
        '
        'mnuVariSolver10
        '
        Me.mnuVariSolver10.Name = "mnuVariSolver10"
        '
        'mnuVariSolver11
        '
        Me.mnuVariSolver11.Name = "mnuVariSolver11"
        '
        'mnuVariSolver12
        '
        Me.mnuVariSolver12.Name = "mnuVariSolver12"
        '
        'mnuVariSolver13
        '
        Me.mnuVariSolver13.Name = "mnuVariSolver13"
        '
        'mnuVariants4
        '
        Me.mnuVariants4.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuVariSolver20, Me.ToolStripSeparator7, Me.mnuVariSolver22, Me.mnuVariSolver26, Me.ToolStripSeparator8, Me.mnuVariSolver28, Me.mnuVariSolver29, Me.mnuVariSolver210, Me.mnuVariSolver211, Me.mnuVariSolver212, Me.mnuVariSolver213})
        Me.mnuVariants4.Name = "mnuVariants4"
        '
        'mnuVariSolver20
        '
        Me.mnuVariSolver20.Name = "mnuVariSolver20"
        '
        'ToolStripSeparator7
        '
        Me.ToolStripSeparator7.Name = "ToolStripSeparator7"
        '
        'mnuVariSolver22
        '
        Me.mnuVariSolver22.Name = "mnuVariSolver22"
        '
        'mnuVariSolver26
        '
        Me.mnuVariSolver26.Name = "mnuVariSolver26"
        '
        'ToolStripSeparator8
        '
        Me.ToolStripSeparator8.Name = "ToolStripSeparator8"
        '
        'mnuVariSolver28
        '
        Me.mnuVariSolver28.Name = "mnuVariSolver28"
        '
        'mnuVariSolver29
        '
        Me.mnuVariSolver29.Name = "mnuVariSolver29"
        '
        'mnuVariSolver210
        '
        Me.mnuVariSolver210.Name = "mnuVariSolver210"
        '
        'mnuVariSolver211
        '
        Me.mnuVariSolver211.Name = "mnuVariSolver211"
        '
        'mnuVariSolver212
        '
        Me.mnuVariSolver212.Name = "mnuVariSolver212"
        '
        'mnuVariSolver213
        '
        Me.mnuVariSolver213.Name = "mnuVariSolver213"
        '
        'ToolStripMenuItem22
        '
        Me.ToolStripMenuItem22.Name = "ToolStripMenuItem22"
        '
        'mnuVariants6
        '
        Me.mnuVariants6.Name = "mnuVariants6"
        '
        'ToolStripSeparator17
        '
        Me.ToolStripSeparator17.Name = "ToolStripSeparator17"
        '
        'mnuVariants8
        '
        Me.mnuVariants8.Name = "mnuVariants8"
        '
        'mnuInterrupt
        '
        Me.mnuInterrupt.Name = "mnuInterrupt"
        '
        'mnuRM0
        '
        Me.mnuRM0.Name = "mnuRM0"
        '
        'mnuRM1
        '
        Me.mnuRM1.Name = "mnuRM1"
        '
        'mnuRM2
        '
        Me.mnuRM2.Name = "mnuRM2"
        '
        'mnuRM3
        '
        Me.mnuRM3.Name = "mnuRM3"
        '
        'mnuRM4
        '
        Me.mnuRM4.Name = "mnuRM4"
        '
        'mnuRM5
        '
        Me.mnuRM5.Name = "mnuRM5"
        '
        'mnuRM6
        '
        Me.mnuRM6.Name = "mnuRM6"
        '
        'mnuRM7
        '
        Me.mnuRM7.Name = "mnuRM7"
        '
        'mnuRM8
        '
        Me.mnuRM8.Name = "mnuRM8"
        '
        'mnuRM9
        '
        Me.mnuRM9.Name = "mnuRM9"
        '
        'mnuRM10
        '
        Me.mnuRM10.Name = "mnuRM10"
        '
        'mnuRM11
        '
        Me.mnuRM11.Name = "mnuRM11"
        '
        'mnuRM12
        '
        Me.mnuRM12.Name = "mnuRM12"
        '
        'ToolStripSeparator13
        '
        Me.ToolStripSeparator13.Name = "ToolStripSeparator13"
        '
        'mnuRM14
        '
        Me.mnuRM14.Name = "mnuRM14"
        '
        'mnuRM15
        '
        Me.mnuRM15.Name = "mnuRM15"
        '
        'mnuRM16
        '
        Me.mnuRM16.Name = "mnuRM16"
        '
        'mnuRM17
        '
        Me.mnuRM17.Name = "mnuRM17"
        '
        'mnuRM18
        '
        Me.mnuRM18.Name = "mnuRM18"
        '
        'mnuRM19
        '
        Me.mnuRM19.Name = "mnuRM19"
        '
        'mnuRM20
        '
        Me.mnuRM20.Name = "mnuRM20"
        '
        'mnuRM21
        '
        Me.mnuRM21.Name = "mnuRM21"
        Me.mnuRM21.Text = "Move area"
        '
        'mnuRM22
        '
        Me.mnuRM22.Name = "mnuRM22"
        '
        'frmGUI
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 624)
        Me.Controls.Add(Me.pctDesc1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.lblDrag0)
        Me.Controls.Add(Me.lblMeasure)
        Me.Controls.Add(Me.vsbGui)
        Me.Controls.Add(Me.hsbGui)
        Me.Controls.Add(Me.sbrHelp)
        Me.Controls.Add(Me.HorizMenu)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.DoubleBuffered = True
        Me.KeyPreview = True
        Me.MainMenuStrip = Me.HorizMenu
        Me.Name = "frmGUI"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.HorizMenu.ResumeLayout(False)
        Me.HorizMenu.PerformLayout()
        Me.ContextMenuStrip1.ResumeLayout(False)
        Me.sbrHelp.ResumeLayout(False)
        Me.sbrHelp.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.pctDesc1.ResumeLayout(False)
        Me.pctDesc1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub
End Class
End Namespace
