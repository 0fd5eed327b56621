' Runs what-if simulations on a task: the form loads an input-variable table and an
' output-variable table from an .ACCDB file beside the work file, solves a base case for a chosen
' timestamp, lets the user type new input values, then solves again and shows how the outputs
' change. Load checks the task, fills ds1/ds2 and their string snapshots, lists timestamps and
' calls ApplyBalTime, which runs UpdateBaseTask to read values and solve before both grids are
' filled. Edits pass through OnUpdate into ds1. StartSimulating turns the Dif column into
' L_VariArr, solves through RunWhatTask and refills the output grid. BDT state is saved on load
' and put back by the closing handler, and status text reaches listeners through the ValueUpdated
' event.
Imports System.Data.OleDb
Imports Torlafen.Net.M02_Declar
Imports Torlafen.Net.M05_Common
Imports Torlafen.Net.M07_Common3
Imports Torlafen.Net.M11_DESC2
Imports Torlafen.Net.M24_Base
Imports Torlafen.Net.M33_Tests
Imports Torlafen.Net.M34_Grid
Imports Torlafen.Net.M50_Excel
Imports Torlafen.Net.M54_Import
Imports Torlafen.Net.M58_History
Imports Torlafen.Net.M59_Variant
Imports Torlafen.Net.M61_WIQ
Imports Torlafen.Net.M62_Solver
Imports Torlafen.Net.M64_Solver2
Imports Torlafen.Net.M82_Libra
Imports Torlafen.Net.M84_Libra2
Imports Torlafen.Net.M86_Libra3

Namespace Torlafen.Net
Partial Public Class frmWIQ3
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' ds1/cnn1 hold the input-variable table and ds2/cnn2 the output-variable table; both grids
    ''' are refilled from these datasets, and ds1's column 7 (Dif) is what StartSimulating turns
    ''' into new input values.
    ''' </summary>
    Private ds1, ds2 As DataSet
    Private cnn1, cnn2 As OleDbConnection
    ''' <summary>
    ''' Paths built in Load from the work file's folder and base name: the what-if database, the
    ''' .BDT file and the .CFG file read by CFG_FromWiq and CFG_FromExport.
    ''' </summary>
    Private WiqACCDB As String
    Private FileBDT As String
    Private FileCFG As String
    ''' <summary>
    ''' DtbID names the value source passed to DefBalTimes and ApplyBalTime; VariID is parsed with
    ''' Val, and a result above zero selects the variant that ApplyBalTime runs and the number shown
    ''' in the title.
    ''' </summary>
    Private DtbID As String
    Private VariID As String
    ''' <summary>
    ''' Text and Date forms of the chosen period start; cboDate1's handler compares a new selection
    ''' with the text form so that picking the same timestamp again does nothing.
    ''' </summary>
    Private L_IsoBalTime1 As String
    Private L_BalTime1 As Date
    ''' <summary>
    ''' Task value matrices whose loops in this file start at row 1: ValArr is the working copy,
    ''' L_TimeArr the values as read before solving, L_BaseArr the solved base case, L_VariArr the
    ''' what-if inputs and L_WhatArr the what-if results. Column 4 holds the value passed to the
    ''' task, and UpdateDbgrid reads column 6 as the displayed result.
    ''' </summary>
    Private ValArr(,) As Object
    Private L_TimeArr(,) As Object
    Private L_BaseArr(,) As Object
    Private L_VariArr(,) As Object
    Private L_WhatArr(,) As Object
    ''' <summary>
    ''' Set when the first cell of the input (1) or output (2) table is not empty; Load and
    ''' Activated both stop the form unless both are True.
    ''' </summary>
    Private ParamsKnown1 As Boolean
    Private ParamsKnown2 As Boolean
    Private KeyDownTxt As String
    Private KeyUpTxt As String
    ''' <summary>
    ''' String snapshots of the input and output tables, taken on load and again at the end of
    ''' ApplyBalTime; OnUpdate finds an edited row's MaxDif limit in column 5 of OrigIn2D.
    ''' </summary>
    Private OrigIn2D(,) As String
    Private OrigOut2D(,) As String
    ''' <summary>
    ''' Copy of BDT_Prev taken on load and written back by the closing handler, so closing the form
    ''' leaves BDT_Prev as it was before.
    ''' </summary>
    Private BDT_Old As TypeBDT
    ''' <summary>
    ''' Display width per column, merged from both tables and passed to ResizeWiqGrid.
    ''' </summary>
    Private MaxLen As Integer()
    ''' <summary>
    ''' Selectable period starts, newest first and one balance step apart, built by DefBalTimes and
    ''' listed in cboDate1.
    ''' </summary>
    Private DtmVect() As Date
    ''' <summary>
    ''' Import-tag lists filled by FindTaskITags and RetrieveTaskITags; L_IRowIdx maps a ValArr row
    ''' to an index into L_ITagNm, L_IUnit and the value array from ReadNewValues, with -1 for a row
    ''' without a tag.
    ''' </summary>
    Private L_ITagSrc() As String
    Private L_SrcList() As String
    Private L_ITagCount() As Integer
    Private L_ISrcID() As String
    Private L_ITagNm() As String
    Private L_IUnit() As String
    Private L_IRowIdx() As Integer
    Private Const G_SigFig As Integer = 5
    ''' <summary>
    ''' Raised through SendUpdates to send status text, bar index and colour to listeners;
    ''' myScheduleInfo is one object reused for every message.
    ''' </summary>
    Public Event ValueUpdated As ValueUpdatedEventHandler
    Private myScheduleInfo As New ScheduleInfo
    ''' <summary>
    ''' TextBox of the NewVal cell being edited in grdEdit1; the key handlers are attached to it
    ''' while that cell is edited. L_KeyDownTxt keeps the text from before a key so L_EditBox_KeyUp
    ''' can restore it.
    ''' </summary>
    Private L_EditBox As TextBox = Nothing
    Private L_KeyDownTxt As String
    Private L_KeyUpTxt As String

    ''' <summary>
    ''' Builds the form's state in a fixed order: paths, saved BDT state, task check, both tables,
    ''' column widths, configuration, task values, timestamps and finally the base case through
    ''' ApplyBalTime. Any failure before the tables are known releases resources through the closing
    ''' handler and sets DialogResult to Cancel, which frmWIQ3_Activated then acts on.
    ''' </summary>
    Private Sub frmWIQ3_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        IgnoreClick = False
        Me.BackColor = Color.FromArgb(255, 237, 254, 214)
        CursorWait2Current()

        ' All three files sit beside the work file and share its base name; the database name adds
        ' the @W suffix.
        FileBDT = WRK.Path & WRK.JustName & ".BDT"
        FileCFG = WRK.Path & WRK.JustName & ".CFG"
        WiqACCDB = WRK.Path & WRK.JustName & "@W.ACCDB"

        ParamsKnown1 = False
        ParamsKnown2 = False
        ' BDT_Prev is saved here for the closing handler, and BDT is reset from BDT_Start, the
        ' same state the closing handler restores.
        BDT_Old = CloneObj(BDT_Prev)
        BDT = CloneObj(BDT_Start)

        Dim Solved As Boolean, TaskMess As String
        ' IsTaskOK fills TaskMess and reports whether the task can be used; nothing below runs for
        ' a task that fails.
        TaskMess = "" : Solved = IsTaskOK(RF.LOG, TaskMess, Me)

        If Not Solved Then
            CursorDefault2Current()
            ParentMessBar("Erroneous task", 1)
            ParentMessBar("Can't continue!", 2)
            ' The closing handler is called directly to release what is open and restore the saved
            ' BDT state; with DialogResult set to Cancel, frmWIQ3_Activated unloads the form.
            frmWIQ3_Closing(Nothing, Nothing)
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close() : Exit Sub
        End If

        ' colX1 and colX2 start empty, so a table that is not read adds no widths.
        Dim colX1(-1) As Integer, colX2(-1) As Integer
        Dim in2D(,) As String, out2D(,) As String
        Dim rr As Integer, cc As Integer, ii As Integer
        ' When AreWiqCreated is False, OrigIn2D stays unset and ParamsKnown1 stays False, which
        ' stops the load further down.
        If AreWiqCreated(WiqACCDB, cnn1, False) Then
            OpenWiqInputs(cnn1, WiqACCDB)
            ReadAllCols(ds1, OrigIn2D)
            rr = 0 : cc = 0
            ' The matrix is widened to the dataset's column count so every column gets a width
            ' entry; ReDim Preserve may only change the last dimension, which is why rr is kept.
            ' Example: a 10-row matrix ending at column 6 with an 8-column dataset becomes
            ' OrigIn2D(9, 7).
            If OrigIn2D.Length > 0 Then rr = UBound(OrigIn2D, 1) : cc = UBound(OrigIn2D, 2)
            If cc < ds1.Tables(0).Columns.Count - 1 Then
                cc = ds1.Tables(0).Columns.Count - 1
                ReDim Preserve OrigIn2D(rr, cc)
            End If
            ReDim colX1(cc) : MeasureLength(OrigIn2D, colX1, True)
            ' A table counts as present only when its first row's Type cell holds text.
            ParamsKnown1 = Not OrigIn2D(0, 0) = ""
        End If

        ' Same steps for the output table, filling ds2, OrigOut2D and colX2.
        If AreWiqCreated(WiqACCDB, cnn2, False) Then
            OpenWiqOutputs(cnn2, WiqACCDB)
            ReadAllCols(ds2, OrigOut2D)
            rr = 0 : cc = 0
            If OrigOut2D.Length > 0 Then rr = UBound(OrigOut2D, 1) : cc = UBound(OrigOut2D, 2)
            If cc < ds2.Tables(0).Columns.Count - 1 Then
                cc = ds2.Tables(0).Columns.Count - 1
                ReDim Preserve OrigOut2D(rr, cc)
            End If
            ReDim colX2(cc) : MeasureLength(OrigOut2D, colX2, True)
            ParamsKnown2 = Not OrigOut2D(0, 0) = ""
        End If
        ' Both length vectors are read at the same index; a column that the output table lacks
        ' counts as length 0.
        ReDim MaxLen(UBound(colX1, 1))
        For ii = 0 To UBound(MaxLen, 1)
            MaxLen(ii) = GetMax({colX1(ii), If(ii <= UBound(colX2, 1), colX2(ii), 0)})
        Next ii
        ' Column 5 is MaxDif in CreateColumns' order; its width entry is forced to 0 before MaxLen
        ' reaches ResizeWiqGrid.
        MaxLen(5) = 0

        ' Both tables must hold data, otherwise the form is cancelled the same way as for a failed
        ' task.
        If Not ParamsKnown1 Or Not ParamsKnown2 Then
            CursorDefault2Current()
            ParentMessBar("Input and/or output tables empty", 1)
            ParentMessBar("Can't continue!", 2)
            frmWIQ3_Closing(Nothing, Nothing)
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close() : Exit Sub
        End If

        ' CFG_FromWiq sets DtbID and VariID from the .CFG file; a failure only beeps and leaves
        ' them as they were.
        If Not CFG_FromWiq(FileCFG, DtbID, VariID) Then ErrBeep()
        DescForm()

        Dim ErrMess As String
        ErrMess = ""
        ' When the export settings can be read, their prefix goes to SQL.EPrefix; IsMaxTimestamp
        ' searches tags with CFG.EPrefix.
        If CFG_FromExport(FileCFG) Then SQL.EPrefix = CFG.EPrefix

        ' ValArr is erased so TakeFromTask fills a fresh matrix; RetrieveTaskITags then fills the
        ' tag lists, whose first name IsMaxTimestamp uses for its first query.
        Erase ValArr : TakeFromTask(ValArr, ErrMess, Solved)
        Call RetrieveTaskITags(ValArr, L_ISrcID, L_ITagNm, L_IUnit, L_IRowIdx, False, True)

        If Not Solved Then
            Panels1.Text = "Reading array from task failed" : sbrHelp.Refresh()
        End If

        Panels1.Text = "Looking for timestamps..."
        ParentMessBar(Panels1.Text, 1)
        ' Finds the newest stored timestamp and fills DtmVect; L_BalTime1 is passed ByRef and
        ' comes back rounded to a step boundary.
        DefBalTimes(DtbID, L_BalTime1)

        ' IgnoreClick stops the programmatic selection from running cboDate1_SelectedIndexChanged,
        ' which would solve the base case a second time.
        IgnoreClick = True : FillComboTime(DtmVect, L_BalTime1) : IgnoreClick = False
        Panels1.Text = "Looking for values of " & L_IsoBalTime1 & "..."
        ParentMessBar(Panels1.Text, 1)
        Erase L_TimeArr, L_BaseArr, L_VariArr, L_WhatArr
        ' Reads values for the chosen period, solves the base case and fills both grids;
        ' L_IsoBalTime1 comes back as the rounded period start.
        Call ApplyBalTime(L_BalTime1, DtbID, ValArr, L_TimeArr, L_BaseArr, L_VariArr, L_WhatArr, L_IsoBalTime1)
        ParentMessBar(" ", 1) : lblChange.Visible = False
        ' G_CurForm lets Timer1_Tick send iteration messages to this form's panel.
        G_CurForm = Me
        CursorDefault2Current()

        ' One call to the resize handler lays out the grids and the labels above them for the
        ' loaded columns.
        frmWIQ3_Resize(Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Runs on every activation: a Cancel left by Load unloads the form at once; otherwise the form
    ''' is hidden, an error listing each table without data is shown and the form unloads when
    ''' either table is missing.
    ''' </summary>
    Private Sub frmWIQ3_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If Me.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
            Call UnloadForm(Me)
            GoTo Exit_Sub
        End If

        Dim ErrText As String

        ' Each missing table adds its grid title on its own line below the heading.
        ErrText = "Missing table(s): " & Chr(13) & Chr(10)
        If Not ParamsKnown1 Then ErrText = ErrText & Chr(13) & Chr(10) & lblTitle1.Text & ":"
        If Not ParamsKnown2 Then ErrText = ErrText & Chr(13) & Chr(10) & lblTitle2.Text & ":"

        If Not ParamsKnown1 Or Not ParamsKnown2 Then
            Me.Hide()
            ShowError(ErrText, Me.Text & ":")
            Call UnloadForm(Me) : Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            GoTo Exit_Sub
        End If

Exit_Sub:
    End Sub

    ''' <summary>
    ''' Undoes the session: disposes both datasets, closes both connections, clears the TSK mode
    ''' flags, sets FrmCanceled and restores BDT_Prev and BDT to their states from before the form
    ''' opened. It never reads its arguments, which is why Load can call it with Nothing.
    ''' </summary>
    Private Sub frmWIQ3_Closing(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        If Not ds1 Is Nothing Then ds1.Dispose()
        If Not cnn1 Is Nothing Then cnn1.Close() : cnn1 = Nothing
        If Not ds2 Is Nothing Then ds2.Dispose()
        If Not cnn2 Is Nothing Then cnn2.Close() : cnn2 = Nothing
        TSK.DLLMode = False : TSK.AutoMode = False
        FrmCanceled = True : IgnoreClick = False

        BDT_Prev = CloneObj(BDT_Old)
        BDT = CloneObj(BDT_Start)
        L_BalTime1 = Nothing
    End Sub

    ''' <summary>
    ''' Keeps the form at least 1000 by 430 and splits the width left of the button panel between
    ''' the two grids side by side, with a gap of twice grdEdit1's left margin between them.
    ''' </summary>
    Private Sub frmWIQ3_Resize(sender As Object, e As System.EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then Exit Sub
        Dim MinWidth As Integer, MinHeight As Integer
        MinWidth = 1000 : MinHeight = 430
        If Me.Width < MinWidth Then Me.Width = MinWidth
        If Me.Height < MinHeight Then Me.Height = MinHeight

        Dim hh As Integer
        ' Grid height leaves room for the status bar plus a 20-pixel margin.
        hh = Me.ClientSize.Height - sbrHelp.Height - 20
        Dim ww As Integer
        ww = Me.ClientSize.Width - pctButtons.Width - 8
        ' Example: client width 1200, pctButtons 100 wide and grdEdit1.Left 10 give ww = (1200 -
        ' 100 - 8 - 40) / 2 = 526, so grdEdit2 starts at 10 + 526 + 20 = 556.
        ww = (ww - 4 * grdEdit1.Left) / 2

        grdEdit1.Width = ww : grdEdit2.Width = ww
        grdEdit1.Left = grdEdit1.Left : grdEdit2.Left = grdEdit1.Left + grdEdit1.Width + 2 * grdEdit1.Left
        grdEdit1.Height = hh - grdEdit1.Top : grdEdit2.Height = grdEdit1.Height

        lblTitle1.Left = grdEdit1.Left : lblTitle2.Left = grdEdit2.Left
        cmdDate1.Left = grdEdit1.Left + grdEdit1.Width - cmdDate1.Width
        cboDate1.Left = grdEdit2.Left
        Call ResizeGrid1() : Call ResizeGrid2()

        ' Each of the three status panels takes a third of the width beside the button panel.
        Panels1.Width = (Me.ClientRectangle.Width - pctButtons.Width) \ 3 : Panels2.Width = Panels1.Width : Panels3.Width = Panels1.Width
    End Sub
    ''' <summary>
    ''' Can be called from any thread: off the UI thread it calls itself again through Invoke, so
    ''' Panels1 is only changed on the thread that owns the form.
    ''' </summary>
    Sub UpdateStatus(ByVal text As String)
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of String)(AddressOf UpdateStatus), New Object() {text})
        Else
            Panels1.Text = text
        End If
    End Sub

    ''' <summary>
    ''' Timer1 runs while StartSimulating works so Timer1_Tick can show G_IterMess; the message is
    ''' cleared before and after so no old text appears.
    ''' </summary>
    Private Sub cmdStart_Click(sender As Object, e As System.EventArgs) Handles cmdStart.Click
        G_IterMess = "" : Timer1.Enabled = True : Timer1.Start()
        Call StartSimulating()
        G_IterMess = "" : Timer1.Stop() : Timer1.Enabled = False
    End Sub

    ''' <summary>
    ''' Unloads the form with a Cancel result and sets FrmCanceled.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As System.EventArgs) Handles cmdCancel.Click
        Call UnloadForm(Me) : Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        FrmCanceled = True
    End Sub

    ''' <summary>
    ''' Exports both tables through WhatIfReport.
    ''' </summary>
    Private Sub cmdExcel_Click(sender As Object, e As System.EventArgs) Handles cmdExcel.Click
        Call WhatIfReport()
    End Sub
    ''' <summary>
    ''' Solves the base case again for a newly chosen timestamp: BDT is reset to BDT_Start, the task
    ''' values are read again and ApplyBalTime refills both grids, so any what-if edits are lost.
    ''' Nothing happens while IgnoreClick is set or when the choice lies within one second of the
    ''' current one.
    ''' </summary>
    Private Sub cboDate1_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles cboDate1.SelectedIndexChanged
        If IgnoreClick Then Exit Sub
        Dim dtmChangeAll As Date, dtmSelected1 As Date
        dtmSelected1 = CDate(cboDate1.Text)
        If Math.Abs(DateDiff("s", dtmSelected1, CDate(L_IsoBalTime1))) < 1 Then Exit Sub
        L_IsoBalTime1 = cboDate1.Text
        Erase L_TimeArr, L_BaseArr, L_VariArr, L_WhatArr
        Dim Success As Boolean, ErrMess As String
        ErrMess = "" : Panels1.ForeColor = Color.Black : Panels3.ForeColor = Color.Black
        BDT = BDT_Start
        Call TakeFromTask(ValArr, ErrMess, Success)
        ' An empty string is passed for the ByRef ISO text, so the value ApplyBalTime computes is
        ' thrown away; L_IsoBalTime1 already holds the combo text.
        Call ApplyBalTime(dtmSelected1, DtbID, ValArr, L_TimeArr, L_BaseArr, L_VariArr, L_WhatArr, "")

        Call ResizeGrid1() : Call ResizeGrid2()
        lblChange.Visible = False
    End Sub
    ''' <summary>
    ''' Undoes all edits: in both grids NewVal (column 6) goes back to OldVal (column 3) and Dif
    ''' (column 7) to 0, in the grid and in the dataset row at the same index. The dataset needs the
    ''' change too, because UpdateVariArr reads Dif from ds1 when a run starts. Each matched ValArr
    ''' row takes back the column 4 value UpdateBaseTask saved in L_TimeArr.
    ''' </summary>
    Private Sub cmdRestore_Click(sender As Object, e As System.EventArgs) Handles cmdRestore.Click
        Dim RR As Integer
        Dim ItemY As String, ItemN As String, ii As Integer

        For RR = 0 To grdEdit1.Rows.Count - 1
            grdEdit1.Rows(RR).Cells(6).Value = grdEdit1.Rows(RR).Cells(3).Value
            grdEdit1.Rows(RR).Cells(7).Value = 0
            ItemY = grdEdit1.Rows(RR).Cells(0).Value.ToString
            ItemN = grdEdit1.Rows(RR).Cells(1).Value.ToString
            ' Rows are matched to ValArr by Type (column 0) and Name (column 1).
            ii = GetValArrayRow(1, ItemY, ItemN, ValArr)
            If ii > -1 Then ValArr(ii, 4) = L_TimeArr(ii, 4) Else ii = ii
            ds1.Tables(0).Rows(RR).Item(6) = grdEdit1.Rows(RR).Cells(3).Value
            ds1.Tables(0).Rows(RR).Item(7) = 0
        Next RR
        grdEdit1.Update() : ResizeGrid1()

        For RR = 0 To grdEdit2.Rows.Count - 1
            grdEdit2.Rows(RR).Cells(6).Value = grdEdit2.Rows(RR).Cells(3).Value
            grdEdit2.Rows(RR).Cells(7).Value = 0
            ItemY = grdEdit2.Rows(RR).Cells(0).Value.ToString
            ItemN = grdEdit2.Rows(RR).Cells(1).Value.ToString
            ii = GetValArrayRow(1, ItemY, ItemN, ValArr)
            If ii > -1 Then ValArr(ii, 4) = L_TimeArr(ii, 4) Else ii = ii
            ds2.Tables(0).Rows(RR).Item(6) = grdEdit2.Rows(RR).Cells(3).Value
            ds2.Tables(0).Rows(RR).Item(7) = 0
        Next RR
        grdEdit2.Update() : ResizeGrid2()
        lblChange.Visible = False

        Panels1.Text = "Ready to start"
        Panels2.Text = "Define timestamp and inputs..."
        Panels3.Text = ""
        ParentMessBar(Panels1.Text, 1)
    End Sub
    Private Sub grdEdit1_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdEdit1.CellContentClick
    End Sub
    Private Sub grdEdit1_CellStyleContentChanged(sender As Object, e As System.Windows.Forms.DataGridViewCellStyleContentChangedEventArgs) Handles grdEdit1.CellStyleContentChanged
    End Sub
    Private Sub grdEdit2_CellContentClick(sender As System.Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdEdit2.CellContentClick
    End Sub
    Private Sub grdEdit2_CellEndEdit(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdEdit2.CellEndEdit
    End Sub
    Private Sub grdEdit2_CurrentCellDirtyStateChanged(sender As System.Object, e As System.EventArgs) Handles grdEdit2.CurrentCellDirtyStateChanged
    End Sub
    ''' <summary>
    ''' Colours each row's Dif cell just before it is painted; see FormatRow.
    ''' </summary>
    Private Sub grdEdit1_RowPrePaint(sender As System.Object, e As System.Windows.Forms.DataGridViewRowPrePaintEventArgs) Handles grdEdit1.RowPrePaint
        FormatRow(grdEdit1.Rows(e.RowIndex))
    End Sub
    ''' <summary>
    ''' Ending any edit in grdEdit1 runs OnUpdate, which acts only on column 6.
    ''' </summary>
    Private Sub grdEdit1_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdEdit1.CellEndEdit
        Call OnUpdate()
    End Sub
    Private Sub grdEdit2_RowPrePaint(sender As System.Object, e As System.Windows.Forms.DataGridViewRowPrePaintEventArgs) Handles grdEdit2.RowPrePaint
        FormatRow(grdEdit2.Rows(e.RowIndex))
    End Sub
    ''' <summary>
    ''' GridEdit records that the input grid holds a change not yet committed.
    ''' </summary>
    Private Sub grdEdit1_CurrentCellDirtyStateChanged(sender As System.Object, e As System.EventArgs) Handles grdEdit1.CurrentCellDirtyStateChanged
        If grdEdit1.IsCurrentCellDirty Then GridEdit = True
    End Sub
    ''' <summary>
    ''' Detaches the key handlers when the cell is left so the reused editing TextBox stops
    ''' filtering keys in other cells. RemoveHandler with a new delegate works because delegates to
    ''' the same method on the same instance compare equal.
    ''' </summary>
    Private Sub grdEdit1_CellLeave(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdEdit1.CellLeave
        If Not L_EditBox Is Nothing Then
            RemoveHandler L_EditBox.KeyDown, New KeyEventHandler(AddressOf L_EditBox_KeyDown)
            RemoveHandler L_EditBox.KeyPress, New KeyPressEventHandler(AddressOf L_EditBox_KeyPress)
            RemoveHandler L_EditBox.KeyUp, New KeyEventHandler(AddressOf L_EditBox_KeyUp)
        End If
    End Sub
    ''' <summary>
    ''' Key filtering is hooked up only for column 6 (NewVal), the one editable column.
    ''' </summary>
    Private Sub grdEdit1_EditingControlShowing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewEditingControlShowingEventArgs) Handles grdEdit1.EditingControlShowing
        If grdEdit1.CurrentCell.ColumnIndex <> 6 Then Exit Sub
        L_EditBox = CType(e.Control, TextBox)
        If Not L_EditBox Is Nothing Then
            AddHandler L_EditBox.KeyDown, New KeyEventHandler(AddressOf L_EditBox_KeyDown)
            AddHandler L_EditBox.KeyPress, New KeyPressEventHandler(AddressOf L_EditBox_KeyPress)
            AddHandler L_EditBox.KeyUp, New KeyEventHandler(AddressOf L_EditBox_KeyUp)
        End If
    End Sub
    ''' <summary>
    ''' Filters typed characters: backspace, plus, minus and digits pass unchanged, comma and dot
    ''' both become the character from GetDelim, and any other key is replaced by character code 0.
    ''' </summary>
    Private Sub L_EditBox_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        If grdEdit1.CurrentCell.ColumnIndex <> 6 Then Exit Sub
        Dim keyCode As Integer = Asc(e.KeyChar)

        If keyCode = 8 Then Exit Sub

        Select Case True
            Case keyCode = 45 OrElse keyCode = 43
                ' Allow minus and plus sign
            Case keyCode >= 48 AndAlso keyCode <= 57
                ' Allow numbers
            Case keyCode = 44 OrElse keyCode = 46
                ' Allow comma and dot
                keyCode = Asc(GetDelim)
            Case Else
                keyCode = 0
        End Select
        e.KeyChar = Chr(keyCode)
    End Sub
    ''' <summary>
    ''' Saves the cell text from before the key for L_EditBox_KeyUp to restore.
    ''' </summary>
    Private Sub L_EditBox_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If grdEdit1.CurrentCell.ColumnIndex <> 6 Then Exit Sub
        L_KeyDownTxt = grdEdit1.CurrentCell.EditedFormattedValue.ToString
    End Sub
    ''' <summary>
    ''' After each key the trimmed text is checked with IsValueTextOK; on failure the cell gets back
    ''' the text saved on key down and the caret moves to its end, so a bad key leaves the value as
    ''' it was.
    ''' </summary>
    Private Sub L_EditBox_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        If grdEdit1.CurrentCell.ColumnIndex <> 6 Then Exit Sub
        L_KeyUpTxt = grdEdit1.CurrentCell.EditedFormattedValue.ToString.Trim
        If Not IsValueTextOK(L_KeyUpTxt) Then
            ErrBeep()
            grdEdit1.CurrentCell.Value = L_KeyDownTxt
            grdEdit1.RefreshEdit()
            L_EditBox.SelectionLength = 0
            L_EditBox.SelectionStart = L_KeyDownTxt.Length
        End If
    End Sub
    ''' <summary>
    ''' Applies the widths to grdEdit1 and marks the second-to-last column (NewVal with eight
    ''' columns) editable in yellow with a red header. lblEdit and cmdRestore are placed just above
    ''' the grid, cmdRestore over Dif with that column's width, and both move 17 pixels left while
    ''' the vertical scrollbar shows.
    ''' </summary>
    Sub ResizeGrid1()
        If grdEdit1.Columns.Count = 0 Then Exit Sub
        Dim N1 As Integer, p As Integer
        N1 = grdEdit1.Columns.Count - 1
        grdEdit1.RowHeadersVisible = False
        ResizeWiqGrid(grdEdit1, MaxLen)
        grdEdit1.Columns(N1 - 1).ReadOnly = False
        grdEdit1.Columns(N1 - 1).DefaultCellStyle.BackColor = Color.LightYellow
        grdEdit1.EnableHeadersVisualStyles = False
        grdEdit1.Columns(N1 - 1).HeaderCell.Style.ForeColor = Color.Red
        grdEdit1.Columns(N1 - 1).HeaderCell.Style.BackColor = Color.Yellow
        lblEdit.Top = grdEdit1.Top - lblEdit.Height
        If (grdEdit1.Columns.Count > 6) Then
            lblEdit.Left = grdEdit1.Left + grdEdit1.Width - grdEdit1.Columns(7).Width - lblEdit.Width
            If IsScrollbarVisible(grdEdit1) Then lblEdit.Left -= 17
            cmdRestore.Left = lblEdit.Left + lblEdit.Width
            cmdRestore.Top = grdEdit1.Top - cmdRestore.Height
            cmdRestore.Width = grdEdit1.Columns(7).Width
        End If
    End Sub
    ''' <summary>
    ''' Same sizing for grdEdit2, with lblChange right-aligned above it and moved 17 pixels left
    ''' while the scrollbar shows.
    ''' </summary>
    Sub ResizeGrid2()
        If grdEdit2.Columns.Count = 0 Then Exit Sub
        Dim N2 As Integer, p As Integer
        N2 = grdEdit2.Columns.Count - 1
        grdEdit2.RowHeadersVisible = False
        ResizeWiqGrid(grdEdit2, MaxLen)
        lblChange.Top = grdEdit2.Top - lblChange.Height
        If (grdEdit2.Columns.Count > 6) Then
            lblChange.Left = grdEdit2.Left + grdEdit2.Width - lblChange.Width
            If IsScrollbarVisible(grdEdit2) Then lblChange.Left -= 17
        End If
    End Sub
    ''' <summary>
    ''' Sets the captions; the title shows the work-file name plus the variant number when VariID
    ''' parses above 0, e.g. VariID "3" adds " /#3", while a non-numeric VariID parses to 0 and adds
    ''' nothing.
    ''' </summary>
    Sub DescForm()
        Me.Text = "What-if Simulations"
        cmdStart.ToolTipText = "Solve task"
        cmdCancel.ToolTipText = "Forget and leave"
        Dim WiqText As String, iVarID As Integer
        WiqText = WRK.JustName
        iVarID = Val(VariID)
        If iVarID > 0 Then WiqText = WiqText & " /#" & iVarID
        lblTitle.Text = Msg(12, -1) & " '" & WiqText & "': What-If Queries"
        lblTitle1.Text = "Input (influencing) variables"
        lblTitle2.Text = "Output (influenced) variables"
    End Sub
    ''' <summary>
    ''' Loads the input table. The connection is created only when the caller's is Nothing, and
    ''' because it is ByRef it is kept in the caller's variable (cnn1 from Load) for reuse. The
    ''' query comes from GetWiq3SQL and its result replaces ds1; nothing changes when the file is
    ''' absent or no connection can be made.
    ''' </summary>
    Sub OpenWiqInputs(ByRef cnn As OleDbConnection, ByVal FileWiqMDB As String)
        If Not FilePresent(FileWiqMDB) Then Exit Sub
        Dim sqlIn As String
        If cnn Is Nothing Then cnn = GetOleDbConnection("MDB", FileWiqMDB, "", "", "", Nothing)
        If cnn Is Nothing Then Exit Sub
        sqlIn = GetWiq3SQL("INPUTS")
        If cnn.State <> ConnectionState.Open Then cnn.Open()
        Dim dtaV As OleDbCommand, dtaA As New OleDbDataAdapter
        Dim dts As New DataSet
        dtaV = New OleDbCommand(sqlIn, cnn) : dtaA.SelectCommand = dtaV
        dtaA.Fill(dts) : dtaA.Dispose() : ds1 = dts
    End Sub
    ''' <summary>
    ''' Same as OpenWiqInputs for the output query, replacing ds2.
    ''' </summary>
    Sub OpenWiqOutputs(ByRef cnn As OleDbConnection, ByVal FileWiqMDB As String)
        If Not FilePresent(FileWiqMDB) Then Exit Sub
        Dim sqlIn As String
        If cnn Is Nothing Then cnn = GetOleDbConnection("MDB", FileWiqMDB, "", "", "", Nothing)
        If cnn Is Nothing Then Exit Sub
        sqlIn = GetWiq3SQL("OUTPUTS")
        If cnn.State <> ConnectionState.Open Then cnn.Open()
        Dim dtaV As OleDbCommand, dtaA As New OleDbDataAdapter
        Dim dts As New DataSet
        dtaV = New OleDbCommand(sqlIn, cnn) : dtaA.SelectCommand = dtaV
        dtaA.Fill(dts) : dtaA.Dispose() : ds2 = dts
    End Sub
    ''' <summary>
    ''' Fills DtmVect with selectable period starts, newest first. IsMaxTimestamp supplies the
    ''' newest stored timestamp and a count; when none is found the newest comes from BDT.BalTime2
    ''' through GetBalTime1 if it is set, else from the current time, and only one entry is listed.
    ''' Example: BalStep 60, newest 10:00 and nDifs 3 give 10:00, 09:00, 08:00 and 07:00.
    ''' </summary>
    Sub DefBalTimes(ByVal WiqSource As String, ByRef NewestDate As Date)
        ReDim DtmVect(0)
        Dim ii As Integer, nDifs As Integer
        Dim dtmCur As Date, dtmOK As Boolean, strTemp As String
        dtmCur = NewestDate : dtmOK = IsMaxTimestamp(WiqSource, 0, NewestDate, nDifs)

        If Not dtmOK Then
            '---Timestamps NOT FOUND in the source table time range:
            NewestDate = RoundBegDate(Now)
            '---Use the last WIQ period which immediately precedes NewestDate:
            If BDT.BalTime2 <> "" Then
                BDT.BalTime1 = GetBalTime1(BDT.BalTime2)
                strTemp = IsoDateTimeStr(GetWinDateTime(BDT.BalTime1, False))
                NewestDate = CDate(strTemp)
            End If
            nDifs = 0
        End If

        '---Round down to integral multiples of BalStep:
        NewestDate = RoundBegDate(NewestDate)

        '---Fill the vector of timestamps going back from NewestDate
        ReDim DtmVect(nDifs)
        For ii = 0 To nDifs
            ' BalStep counts minutes, so entry ii lies ii steps before NewestDate.
            DtmVect(ii) = DateAdd("n", -(ii * BDT.BalStep), NewestDate)
        Next ii

    End Sub
    ''' <summary>
    ''' Matching uses a difference under one second rather than equality. When no date matches, no
    ''' item is selected and L_IsoBalTime1 takes whatever text the combo then shows.
    ''' </summary>
    Sub FillComboTime(ByVal dtmValX() As Date, ByVal dtmToSelect As Date)
        'Fill the cboDate1 combo with the dates from dtmValX and try to select dtmToSelect
        cboDate1.Items.Clear()
        If Not IsArrayOK(dtmValX) Then Exit Sub
        Dim ii As Integer, jj As Integer
        jj = -1
        For ii = 0 To UBound(dtmValX, 1)
            Dim x As String
            x = IsoDateTimeStr(dtmValX(ii))
            cboDate1.Items.Add(x)
            If Math.Abs(CInt(DateDiff("s", dtmValX(ii), dtmToSelect))) < 1 Then jj = ii
        Next ii
        If jj > -1 Then cboDate1.SelectedIndex = jj
        L_IsoBalTime1 = cboDate1.Text
    End Sub
    ''' <summary>
    ''' Finds the newest timestamp of the last 14 days in the source's value table, trying three
    ''' queries in turn and returning True at the first that yields a date: the newest row of the
    ''' first import tag, then the newest row of any tag starting with CFG.EPrefix, then the newest
    ''' row of the whole table. nStamps comes from CountPointsX over a window set by BalStep,
    ''' whichever query succeeds.
    ''' </summary>
    Function IsMaxTimestamp(ByVal WiqSource As String, ByVal StatusVal As Double, ByRef MaxDate As Date, ByRef nStamps As Integer) As Boolean
        MaxDate = Nothing : nStamps = 0
        Dim dtmNow As Date, dtmPrevious As Date, myBalStep As Integer
        dtmNow = RoundBegDate(Now)
        ' Example: with BalStep 15 and a rounded current time of 14:30, the count runs from 02:30
        ' to 14:30; before noon the current hour count is subtracted instead.
        Select Case BDT.BalStep
            Case 1440 ' ie 1 day
                dtmPrevious = DateAdd("d", -14, dtmNow) ' 2 weeks earlier
            Case 30, 60 ' ie 30 or 60 minutes
                dtmPrevious = DateAdd("d", -1, dtmNow) ' Day earlier
            Case 10, 15 ' ie 10 or 15 minutes
                If Hour(dtmNow) >= 12 Then
                    dtmPrevious = DateAdd("h", -12, dtmNow) ' 12 hours earlier
                Else
                    dtmPrevious = DateAdd("h", -Hour(dtmNow), dtmNow) ' Morning: Midnight (00:00)
                End If
            Case 5, 6 ' ie 5 or 6 minutes
                If Hour(dtmNow) >= 6 Then
                    dtmPrevious = DateAdd("h", -6, dtmNow) ' 6 hours earlier
                Else
                    dtmPrevious = DateAdd("h", -Hour(dtmNow), dtmNow)
                End If
            Case Else
                dtmPrevious = DateAdd("h", -1, dtmNow) ' Hour earlier
        End Select

        nStamps = CountPointsX(dtmPrevious, dtmNow)

        Dim strTimeStmp As String, strDateSel As String, blnIsSrcOK As Boolean
        Dim IdxS As Integer, IdxT As Integer, Qry As Integer, iDetectTags As Integer
        Dim FldName As String, strTemp As String, strTblPfx As String, strTblName As String
        Dim strSelectFrom As String, strGroupBy As String, strOrderBy As String, strWhere As String
        Dim strSQL As String, strV As String, dtmV As Date, WantedTag As String, ii As Integer

        strOrderBy = "" : strTemp = ""
        Call FindIndexes(WiqSource, IdxS, IdxT)
        blnIsSrcOK = IsSourceOK_Tags(IdxS, dtmNow, "", src.Cnn(IdxS), strTemp)
        strTblPfx = "DBO." : strTblName = TRG.VTAB(IdxT)
        If CFG_FromExport(FileCFG) Then SQL.EPrefix = CFG.EPrefix

        ' The SQL filter always looks back 14 days from now, whatever BalStep is.
        dtmPrevious = DateAdd("d", -14, dtmNow) ' 2 weeks earlier
        strDateSel = "'" & IsoDateTimeStr(dtmPrevious) & "'"
        strWhere = "timestmp >= " & strDateSel & " "
        strSelectFrom = "FROM " & strTblPfx & strTblName & " "
        strWhere = "WHERE " & strWhere & " "
        '-----------------------------------------------------------------------------------------
        If L_ITagNm(0) <> "" Then
            strTimeStmp = "SELECT top 1 timestmp "
            strOrderBy = "Order By timestmp desc "
            ' Single quotes in the tag name are doubled so the name stays one SQL string literal.
            WantedTag = "tagname ='" & Replace(L_ITagNm(0), "'", "''") & "' "
            MaxDate = GetTimestamp(src.Ole(IdxS), strTimeStmp & strSelectFrom, strWhere, strOrderBy, StatusVal, WantedTag)
            ' MaxDate > Nothing holds only when a date later than the default date came back.
            If MaxDate > Nothing Then Return True
        End If
        '-----------------------------------------------------------------------------------------
        If CFG.EPrefix <> "" Then
            strTimeStmp = "SELECT MAX(timestmp) as timestmp "
            WantedTag = "tagname Like '" & Replace(CFG.EPrefix, "'", "''") & "%' "
            MaxDate = GetTimestamp(src.Ole(IdxS), strTimeStmp & strSelectFrom, strWhere, strOrderBy, StatusVal, WantedTag)
            If MaxDate > Nothing Then Return True
        End If
        '-----------------------------------------------------------------------------------------
        strTimeStmp = "SELECT MAX(timestmp) as timestmp "
        WantedTag = ""
        MaxDate = GetTimestamp(src.Ole(IdxS), strTimeStmp & strSelectFrom, strWhere, strOrderBy, StatusVal, WantedTag)
        Return MaxDate > Nothing
    End Function
    ''' <summary>
    ''' Appends the optional status limit and tag filter to the WHERE text and reads the timestmp
    ''' column of the result. A StatusVal of 0 adds no status condition, which is how IsMaxTimestamp
    ''' calls it.
    ''' </summary>
    Private Function GetTimestamp(ByVal ObjDtb As OleDbConnection, ByVal strSelectFrom As String, ByVal strWhere As String, ByVal strOrderBy As String, ByVal StatusVal As Double, ByVal WantedTag As String) As Date
        Dim strSQL As String, dbs As DataSet, ArrZ(-1) As String, strTemp As String, dtmV As Date = Nothing
        strSQL = strSelectFrom
        If StatusVal > 0 Then strTemp = "[status] <= " & StatusVal & " " : strWhere = strWhere & " and " & strTemp
        If WantedTag <> "" Then strWhere = strWhere & " and " & WantedTag
        strSQL = strSQL & strWhere & strOrderBy
        dbs = GetDataset(ObjDtb, strSQL) : ReadOneCol(dbs, "timestmp", ArrZ)
        ' Element 0 of ArrZ is skipped and the first value is read from element 1; an empty
        ' result, a failed query, "null" or an empty string leaves the date as Nothing.
        If IsArrayOK(ArrZ) Then If UBound(ArrZ) > 0 Then If ArrZ(1) <> "null" And ArrZ(1) & "" <> "" Then dtmV = ArrZ(1)
        If dbs IsNot Nothing Then dbs.Dispose()
        Return dtmV
    End Function
    ''' <summary>
    ''' Returns the first of %/100, %, PPT or PPM found at position 1 or 2 of the unit text, else an
    ''' empty string; %/100 is tried before % so it is not reported as plain %. Example: "[%]" gives
    ''' "%" and " PPM" gives "PPM", but "mg PPM" gives "".
    ''' </summary>
    Function CleanConcUnits(ByVal OldUnit As String) As String
        Dim T As Integer, strUnit As String, ii As Integer, strHlp As String
        strUnit = "" : strHlp = "" : strHlp = Trim(OldUnit)
        Dim ConcUnits() As String
        ReDim ConcUnits(3)
        ConcUnits(0) = "%/100" : ConcUnits(1) = "%" : ConcUnits(2) = "PPT" : ConcUnits(3) = "PPM"
        For ii = 0 To UBound(ConcUnits, 1)
            T = InStr(OldUnit, ConcUnits(ii))
            If T = 1 Or T = 2 Then
                strUnit = ConcUnits(ii) : Exit For
            End If
        Next ii : CleanConcUnits = strUnit
    End Function
    ''' <summary>
    ''' Rebuilds ds1 from Arr2D through GetWiqDst, binds it to grdEdit1 and resizes that grid; it
    ''' always works on cnn1, ds1 and grdEdit1.
    ''' </summary>
    Sub UpdateWiqTable(ByRef Db As OleDbConnection, ByVal FileWiqMDB As String, ByVal WiqTable As String, ByRef Arr2D(,) As String)
        If Not FilePresent(FileWiqMDB) Then Exit Sub
        ds1 = GetWiqDst(cnn1, FileWiqMDB, WiqTable, Arr2D)
        grdEdit1.DataSource = ds1.Tables(0)
        grdEdit1.Update() : ResizeGrid1()
    End Sub
    ''' <summary>
    ''' Checks and applies a value typed into NewVal (column 6) of the current input row. The row
    ''' must exist in OrigIn2D and the text must parse with IsAppDbl. When the row's MaxDif is above
    ''' 0 and the change exceeds it, the value is clamped to OldVal plus or minus MaxDif and the
    ''' user is told. OldVal, NewVal and Dif are then rounded, written to the grid and copied into
    ''' ds1 for StartSimulating.
    ''' </summary>
    Sub OnUpdate()
        If grdEdit1.RowCount = 0 Then Exit Sub
        If grdEdit1.CurrentCell.ColumnIndex <> 6 Then Exit Sub
        Dim I2 As Integer, BaseY As String, BaseT As String, ii As Integer, kk As Integer
        Dim diff As Double, Value1 As Double, Value As Double
        Dim MaxDif As Double, ii0 As Integer, jj As Integer
        Dim ErrText As String

        I2 = grdEdit1.CurrentRow.Index
        BaseY = grdEdit1.Rows(I2).Cells(0).Value.ToString
        BaseT = grdEdit1.Rows(I2).Cells(1).Value.ToString
        ii0 = GetValArrayRow(0, BaseY, BaseT, OrigIn2D)
        If ii0 < 0 Then Exit Sub
        jj = I2

        Dim strValue2 As String : strValue2 = grdEdit1.CurrentCell.EditedFormattedValue.ToString

        If strValue2 = "" Then ErrBeep() : Exit Sub
        Dim dblBase As Double, dblValue2 As Double, dblError As Double : Dim dblMax As Double, dblMin As Double
        dblBase = CDbl(grdEdit1.Rows(jj).Cells(3).Value.ToString())
        dblValue2 = 0

        '---Return if the new value is not a valid number:
        If Not IsAppDbl(strValue2, dblValue2) Then Exit Sub
        ' dblError here is OldVal minus the new value, the opposite sign of the Dif stored later.
        dblError = dblBase - dblValue2
        Dim blnChanged As Boolean : blnChanged = False : Value = dblValue2
        ii = GetValArrayRow(1, BaseY, BaseT, ValArr)

        ' A match at row 0 of ValArr is ignored, so only rows from 1 on are changed.
        If ii > 0 Then
            '---Check the permitted value range for the corrected variable:
            Dim BaseArrRows As Integer
            BaseArrRows = UBound(OrigIn2D, 1)
            MaxDif = 0
            For kk = 0 To BaseArrRows
                If OrigIn2D(kk, 0) = BaseY AndAlso OrigIn2D(kk, 1) = BaseT Then
                    If OrigIn2D(kk, 5) <> "" Then
                        '---Found the maximum permitted difference:
                        MaxDif = CDbl(OrigIn2D(kk, 5)) : Exit For
                    End If
                End If
            Next kk

            ' A MaxDif of 0 or an empty one means no limit. Example: OldVal 100, typed 112, MaxDif
            ' 5: dblError -12 is cut to -5, the value becomes 105 and the message shows the range
            ' 95 to 105.
            If MaxDif > 0 Then
                If Math.Abs(dblError) > MaxDif Then
                    dblError = MaxDif * Math.Sign(dblError) : dblValue2 = dblBase - dblError
                    ErrBeep() : GridEdit = True : blnChanged = True
                End If
            End If
            ValArr(ii, 4) = dblValue2
        End If

        ' Dif is recomputed as new value minus OldVal, so the clamped example above stores 5.
        dblError = RoundOff(dblValue2 - dblBase, 4) : dblBase = RoundOff(dblBase, 5)
        dblValue2 = RoundOff(dblValue2, 5)
        grdEdit1.Rows(jj).Cells(3).Value = dblBase
        grdEdit1.Rows(jj).Cells(6).Value = dblValue2
        grdEdit1.Rows(jj).Cells(7).Value = dblError : grdEdit1.Update()

        ' Every grid column except 5 (MaxDif) is copied into the ds1 row at the same index, so ds1
        ' keeps its own MaxDif while NewVal and Dif follow the edit.
        For Each AClmn As DataGridViewColumn In grdEdit1.Columns
            If AClmn.Index <> 5 Then ds1.Tables(0).Rows(jj).Item(AClmn.Index) = grdEdit1.Rows(jj).Cells(AClmn.Index).Value
        Next AClmn


        ' The message box appears only when the value was clamped.
        ResizeGrid1() : If Not blnChanged Then Exit Sub
        ErrText = Msg(184, -1) & ": " & BaseY & " " & BaseT & Chr(13) & Chr(10) & Chr(13) & Chr(10)
        ErrText = ErrText & "Entered value: " & RoundOff(Value, 5) & Chr(13) & Chr(10)
        ErrText = ErrText & "Permitted range: " & "[ " & Str(dblBase - MaxDif) & " ;  " & Str(dblBase + MaxDif) & "]" & Chr(13) & Chr(10) & Chr(13) & Chr(10)
        ErrText = ErrText & "Adjusted value: " & Str(dblValue2)
        MsgBox(ErrText, MsgBoxStyle.Exclamation, "Updating input values:")
    End Sub
    'NOTE: As long as this sub remains in frmWIQ3, it must REMAIN PUBLIC
    Public Sub TakeFromTask(ByRef ValArr(,) As Object, ByRef ErrMess As String, ByRef Success As Boolean)
        ErrMess = "" : Success = False
        Dim ErrCode As Integer : ErrCode = 0
        If ErrCode = 0 Then
            Call CursorWait2Current() : ErrCode = ProvideParams(ValArr)
            Call CursorDefault2Current()
            If ErrCode <> 0 Then
                ErrMess = "Reading array from task failed" & Chr(13) & Chr(10)
            End If
        End If
        Success = (ErrCode = 0)
    End Sub
    ''' <summary>
    ''' Shows the solving status and returns RunModel's error code; every caller here treats 0 as
    ''' success.
    ''' </summary>
    Function RunTaskModel() As Integer
        Panels1.Text = "Solving model..." : sbrHelp.Refresh()
        Dim ErrCode As Integer : ErrCode = RunModel(False) : Return ErrCode
    End Function
    ''' <summary>
    ''' Prepares one timestamp. The period runs from BalTime1 rounded by RoundBegDate to the end
    ''' from GetEndDtm, and UpdateBaseTask reads values for it and solves the base case into
    ''' BaseArr. If that fails while ValArr exists, BaseArr becomes a copy of ValArr so the grids
    ''' still show values. With a variant, VariArr comes from a model run after ApplyVariant;
    ''' otherwise it is a copy of BaseArr.
    ''' </summary>
    Sub ApplyBalTime(ByVal BalTime1 As Date, ByVal DtbID As String, ByRef ValArr(,) As Object, ByRef TimeArr(,) As Object, ByRef BaseArr(,) As Object, ByRef VariArr(,) As Object, ByRef WhatArr(,) As Object, ByRef IsoBalTime1 As String)
        Dim jj As Integer, RR As Integer, Vari As Integer, Solved As Boolean, ErrCode As Integer
        Dim strMessBar As String, dtmBalTime1 As Date, dtmBalTime2 As Date
        strMessBar = "" : dtmBalTime1 = RoundBegDate(BalTime1)
        dtmBalTime2 = GetEndDtm(dtmBalTime1)
        IsoBalTime1 = IsoDateTimeStr(dtmBalTime1)
        Panels1.Text = "" : Panels2.Text = "Looking for values of " & IsoBalTime1 & "..." : Panels3.Text = ""
        sbrHelp.Refresh() : Erase VariArr, WhatArr : G_NoPreproc = False
        Call UpdateBaseTask(DtbID, dtmBalTime1, dtmBalTime2, ValArr, TimeArr, BaseArr, strMessBar, Solved)

        If Not Solved Then
            If IsNothing(ValArr) Then
            ElseIf IsNothing(BaseArr) Then
                CopyMatr(ValArr, BaseArr)
            End If
            Solved = Not IsNothing(BaseArr)
        End If

        If Solved Then
            Call CopyMatr(BaseArr, WhatArr) : jj = UBound(WhatArr, 1)
            ' Column 4 of each data row takes the solved value from column 6; since UpdateDbgrid
            ' shows column 6 minus column 4 as Dif, every Dif right after a new timestamp is 0.
            For RR = 1 To jj : WhatArr(RR, 4) = WhatArr(RR, 6) : Next RR
            Vari = Val(VariID)
            If Vari = 0 Then
                Call CopyMatr(BaseArr, VariArr)

            Else
                ' BDT_Base takes BDT's state before ApplyVariant changes it.
                BDT_Base = CloneObj(BDT)
                Call ApplyVariant(Vari, Solved, -1)
                If Solved Then
                    Call CursorWait2Current() : Call TakeFromTask(VariArr, strMessBar, Solved)
                    Call PrepareVariValues(Vari, VariArr) : ErrCode = PassTaskParams(VariArr, False)
                    Panels1.Text = ""
                    Panels2.Text = "Variant #" & Vari & "..."
                    Panels1.Text = "" : sbrHelp.Refresh() : ParentMessBar(Panels2.Text, 2)
                    ' SLV.SQPD is set to 0 for the variant run and put back afterwards, so its
                    ' setting survives the run.
                    Dim iSQPD As Integer : iSQPD = SLV.SQPD : SLV.SQPD = 0
                    G_NoPreproc = False : ErrCode = RunTaskModel() : SLV.SQPD = iSQPD
                    G_NoPreproc = False : Panels2.Text = " " : sbrHelp.Refresh()
                    ParentMessBar(Panels2.Text, 2) : If ErrCode = 0 Then ErrCode = ProvideParams(VariArr)
                End If
            End If

        Else
            ParentMessBar(strMessBar, 1) : Panels1.Text = strMessBar : sbrHelp.Refresh()
        End If

        ' Both grids are refilled from the same BaseArr and WhatArr; UpdateDbgrid matches rows by
        ' Type and Name, so each table finds its own rows.
        Call UpdateDbgrid(grdEdit1, ds1, "INPUTS", BaseArr, WhatArr, strMessBar) : Call ResizeGrid1()
        Call UpdateDbgrid(grdEdit2, ds2, "OUTPUTS", BaseArr, WhatArr, strMessBar) : Call ResizeGrid2()
        Panels1.Text = "Ready to start" : Panels2.Text = "Define timestamp and inputs..." : Panels3.Text = ""
        ParentMessBar(Panels1.Text, 1)
        ' The refreshed tables become the snapshots OnUpdate checks edits against.
        Call ReadAllCols(ds1.Copy(), OrigIn2D)
        Call ReadAllCols(ds2.Copy(), OrigOut2D)
    End Sub

    ''' <summary>
    ''' Solves the model for what-if inputs already passed to the task. On success the results go
    ''' into WhatArr through ProvideParams; Solved comes from BDT.Solved rather than the error code,
    ''' Status from GetMinQ and CalcInfo from the description of GetStatVal's result.
    ''' </summary>
    Sub RunWhatTask(ByRef Solved As Boolean, ByRef Status As Double, ByRef CalcInfo As String, ByRef WhatArr(,) As Object)
        Solved = False : Status = -1 : Erase WhatArr : CalcInfo = ""
        Call CursorWait2Current()
        Panels1.Text = "" : Panels2.Text = "What-if model..." : Panels3.Text = ""
        sbrHelp.Refresh() : ParentMessBar(Panels2.Text, 2)
        Dim ErrCode As Integer : ErrCode = RunTaskModel()
        Panels2.Text = " " : sbrHelp.Refresh() : ParentMessBar(Panels2.Text, 2)
        If ErrCode <> 0 Then ErrBeep() Else ErrCode = ProvideParams(WhatArr)
        Call CursorDefault2Current() : Solved = BDT.Solved
        Status = GetMinQ() : Dim iStatVal As Integer, iStatC As Integer = 0, iStatW As Integer = 0
        iStatVal = GetStatVal(iStatC, iStatW) : CalcInfo = GetStatDesc(iStatVal)
    End Sub
    ''' <summary>
    ''' Reads values for BegTime to EndTime and solves the base case. ReadNewValues supplies values
    ''' for the task's import tags, and codes 0 and 5 both count as a usable read. Each tagged
    ''' ValArr row takes its value into column 4 and its unit as "[unit]" into column 8; ValArr is
    ''' then copied into TimeArr, passed to the task, solved and, after a good solve, read back and
    ''' copied into BaseArr.
    ''' </summary>
    Sub UpdateBaseTask(ByVal WiqSource As String, ByVal BegTime As Date, ByVal EndTime As Date, ByRef ValArr(,) As Object, ByRef TimeArr(,) As Object, ByRef BaseArr(,) As Object, ByRef ErrMess As String, ByRef Success As Boolean)
        Dim ErrCode As Integer, strText As String, QArr(-1) As Double
        Dim I As Integer, nn As Integer, ii As Integer, jj As Integer, RetCode As Integer
        TimeArr = Nothing : BaseArr = Nothing : ErrMess = ""
        ' ValArr is read from the task only when it is not already filled.
        If Not IsArrayOK(ValArr) Then Call TakeFromTask(ValArr, ErrMess, Success)
        Call CursorWait2Current()

        RetCode = 0
        ' Without a first import tag nothing is read, and the task is solved with the values it
        ' already holds.
        If L_ITagNm(0) <> "" Then
            Call FindTaskITags(L_ITagSrc, L_SrcList, L_ITagCount, True) : Call CommentTaskITags(WiqSource, L_SrcList, L_ITagCount)
            Call RetrieveTaskITags(ValArr, L_ISrcID, L_ITagNm, L_IUnit, L_IRowIdx, False, True)
            RetCode = ReadNewValues(WiqSource, BegTime, EndTime, L_ITagNm, QArr, ErrMess)

            If ErrMess <> "" Then
                ErrBeep() : MsgBox(ErrMess, MsgBoxStyle.Information, "UpdateBaseTask:")
            End If

        Else
            ErrBeep() : ErrBeep() : ParentMessBar("No import tag ...", 1, Color.Red) : System.Threading.Thread.Sleep(1000)
        End If

        If RetCode <> 0 And RetCode <> 5 Then
            ErrMess = "Reading dtb values failed"
            ParentMessBar(ErrMess, 1) : ErrBeep()
            MsgBox(ErrMess, MsgBoxStyle.Information, "UpdateBaseTask:")
        End If

        Call CursorDefault2Current()
        ' From here on any runtime error jumps to Err_Exit, which shows strText and ends the
        ' application; strText is rebuilt for each row below so the report names the row, tag and
        ' array sizes in use.
        On Error GoTo Err_Exit
        strText = "Starting update"

        If RetCode = 0 Or RetCode = 5 Then
            If L_ITagNm(0) <> "" Then
                ParentMessBar(strText, 1) : ErrMess = "" : Dim iOut As Integer
                nn = UBound(ValArr, 1) : iOut = 0

                For ii = 1 To nn
                    jj = L_IRowIdx(ii)
                    If jj > -1 Then
                        If Not IsNothing(ValArr(ii, 1)) Then
                            strText = "ValArr() row: " & ii
                            strText = strText & Chr(13) & Chr(10) & "ValArr(,) tag: " & ValArr(ii, 1).ToString
                            strText = strText & Chr(13) & Chr(10) & "L_IRowIdx() count: " & CStr(UBound(L_IRowIdx, 1) + 1)
                            strText = strText & Chr(13) & Chr(10) & "dblMValue() count: " & CStr(UBound(QArr, 1) + 1)
                            strText = strText & Chr(13) & Chr(10) & "ii: " & jj
                            ' Entries equal to 8.0E+29 are skipped, so the task keeps its earlier
                            ' value for that row.
                            If QArr(jj) <> 8.0E+29 Then
                                iOut = iOut + 1 : ValArr(ii, 4) = QArr(jj) : ValArr(ii, 8) = "[" & L_IUnit(jj) & "]"
                            End If
                        End If
                    End If
                Next ii
            End If
            strText = "Update complete"
            ParentMessBar(strText, 1)
        End If

        ' TimeArr keeps the values as read, before solving; cmdRestore resets ValArr column 4 from
        ' it.
        Call CopyMatr(ValArr, TimeArr) : RetCode = PassTaskParams(ValArr, False)

        If RetCode <> 0 Then
            ErrMess = "Applying new values failed" : ErrBeep()
            MsgBox(ErrMess, MsgBoxStyle.Information, "UpdateBasetask:")
        End If

        Panels1.Text = "Solving model..." : Panels2.Text = "Base-case model..." : Panels3.Text = ""
        ParentMessBar(Panels1.Text, 1) : ParentMessBar(Panels2.Text, 2) : Call CursorWait2Current()
        ' Timer1 runs during the solve so Timer1_Tick can show iteration messages.
        G_IterMess = "" : Timer1.Enabled = True : Timer1.Start() : RetCode = RunTaskModel()
        Call CursorDefault2Current() : G_IterMess = "" : Timer1.Stop() : Timer1.Enabled = False
        Panels2.Text = " " : ParentMessBar(Panels2.Text, 2)

        If RetCode = 0 Then
            RetCode = ProvideParams(ValArr) : Call CopyMatr(ValArr, BaseArr)

        Else
            ' A solver error is added to any earlier read message rather than replacing it.
            If ErrMess = "" Then
                ErrMess = ErrDescDLL(RetCode) : ErrBeep()
            Else
                ErrMess = ErrMess & Chr(13) & Chr(10) & ErrDescDLL(RetCode)
            End If
        End If

        If ErrMess <> "" And Me.Visible Then
            ErrBeep()
            MsgBox(ErrMess, MsgBoxStyle.Critical, "When updating base task:")
        End If

        ' Success needs code 0 and no message, so a read warning makes it False even after a good
        ' solve; ApplyBalTime then keeps the BaseArr already built.
        Success = (RetCode = 0 And ErrMess = "")

Err_Exit:
        ' Err_Exit is also reached after normal completion, when Err.Number is 0 and nothing
        ' happens.
        If Err.Number <> 0 Then
            strText = strText & Chr(13) & Chr(10) & "Can't continue!"
            ShowErrorVBW("UpdateBaseTask", strText)
            Call App_End()
        End If
    End Sub
    ''' <summary>
    ''' Builds the report array, indexed column first and row second, with the input table above the
    ''' output table and column 5 (MaxDif) left out. Column 0 is copied as text; other cells that
    ''' parse with IsAppDbl are rewritten with Double.ToString, the rest stay as they are. Each
    ''' block has a title row, a marker row ("EDITED" over the input NewVal, "CHANGED" over the
    ''' output Dif once column 5 is dropped) and then its rows.
    ''' </summary>
    Function GetWhatifArray() As String(,)
        Dim ii As Integer, kk As Integer
        Dim Arr1 As String(,), Arr2 As String(,), mm As Integer, NSELS As Integer
        Dim CellDbl As Double
        ReDim Arr1(-1, -1), Arr2(-1, -1) : ReadAllCols(ds1, Arr1) : ReadAllCols(ds2, Arr2)
        Dim WiqRow0 As Integer, RowX As Integer, NCOLS As Integer, WiqRow10 As Integer, RowIn As Integer
        ' mm leaves room for both tables plus title, marker and gap rows; NSELS is the input
        ' column count less the dropped column, so eight columns give report columns 0 to 6.
        RowIn = 1 : mm = UBound(Arr1, 1) + UBound(Arr2, 1) + 8 : NSELS = UBound(Arr1, 2) - 1
        Dim out2D(NSELS, mm) As String
        WiqRow0 = RowIn : out2D(2, WiqRow0) = lblTitle1.Text : out2D(5, WiqRow0 + 1) = "EDITED"
        WiqRow0 = WiqRow0 + 1 + 1 : NCOLS = -1

        For ii = 0 To UBound(Arr1, 2)
            If ii <> 5 Then
                NCOLS = NCOLS + 1
                For kk = 0 To UBound(Arr1, 1)
                    If ii = 0 Then
                        out2D(NCOLS, WiqRow0 + kk) = Arr1(kk, ii)
                    Else
                        If IsAppDbl(Arr1(kk, ii), CellDbl) Then
                            out2D(NCOLS, WiqRow0 + kk) = CellDbl.ToString()
                        Else
                            out2D(NCOLS, WiqRow0 + kk) = Arr1(kk, ii)
                        End If
                    End If
                Next kk
            End If
        Next ii
        ' Example: input rows at 3 to 6 (UBound 3) make WiqRow0 3 + 3 + 2 = 8, so the output title
        ' goes to row 8, its marker to row 9 and its data from row 10.
        WiqRow0 = WiqRow0 + UBound(Arr1, 1) + 2
        WiqRow10 = WiqRow0

        out2D(2, WiqRow0) = lblTitle2.Text : out2D(6, WiqRow0 + 1) = "CHANGED"
        WiqRow0 = WiqRow0 + 1 + 1 : NCOLS = -1
        For ii = 0 To UBound(Arr2, 2)
            If ii <> 5 Then
                NCOLS = NCOLS + 1
                For kk = 0 To UBound(Arr2, 1)
                    If ii = 0 Then
                        out2D(NCOLS, WiqRow0 + kk) = Arr2(kk, ii)
                    Else
                        If IsAppDbl(Arr2(kk, ii), CellDbl) Then
                            out2D(NCOLS, WiqRow0 + kk) = CellDbl.ToString()
                        Else
                            out2D(NCOLS, WiqRow0 + kk) = Arr2(kk, ii)
                        End If
                    End If
                Next kk
            End If
        Next ii
        Return out2D
    End Function
    ''' <summary>
    ''' Exports the what-if tables through SaveExcelSheets. Header captions come from grdEdit1's
    ''' columns except the sixth (MaxDif) and are stored from index 1. When L_VariArr holds 22 or
    ''' more elements, a second sheet is built first from its leading rows and seven columns, then
    ''' transposed. BDT.Vari.ID is set to VariID only for the save and restored afterwards.
    ''' </summary>
    Sub WhatIfReport()
        Dim FormTitle As String, QueryName As String
        FormTitle = "" : QueryName = ""
        Dim hCapt(-1) As String, vCapt(-1) As String
        PrepareExcelPath("PRINT")

        Dim ii As Integer, jj As Integer, nn As Integer, nRows As Integer
        FormTitle = Me.Text : QueryName = "WIQ"
        '================================================================= Inputs sheet
        Dim iiSize As Integer, T As Integer, Base1 As Integer
        Base1 = 0 : nn = grdEdit1.Columns.Count - 1 : ReDim hCapt(nn), vCapt(nn)
        For ii = 1 To grdEdit1.Columns.Count
            If ii <> 6 Then
                Base1 = Base1 + 1 : hCapt(Base1) = grdEdit1.Columns(ii - 1).HeaderText
            End If
        Next ii

        G_Exc.Arr = GetWhatifArray()
        If L_VariArr.Length < 22 Then
            T = BDT.Vari.ID : BDT.Vari.ID = CInt(VariID)
            Call SaveExcelSheets(Me, {FormTitle}, {QueryName}, {hCapt}, {vCapt}, {G_Exc.Arr}, 7)
            BDT.Vari.ID = T

        Else
            '------------------------------------------------------------------- GoalSeek sheet
            Dim intRows As Integer, intCols As Integer, ArrW(,) As String, ArrQ(,) As String    '---Set array size:
            Dim myCaptX() As String, myCaptY() As String
            ' At most 35 rows (0 to 34) and 7 columns of L_VariArr are taken; row 0 provides the
            ' column captions.
            intRows = Math.Min(34, UBound(L_VariArr, 1)) : intCols = 6
            ReDim ArrQ(intRows, intCols)
            '---Assign array values:
            For ii = 0 To intRows
                For jj = 0 To intCols
                    ArrQ(ii, jj) = L_VariArr(ii, jj).ToString
                Next jj
            Next ii

            ReDim myCaptX(intCols), myCaptY(intCols)
            For jj = 1 To intCols
                ii = jj : myCaptY(jj) = ArrQ(0, jj)
            Next jj
            Call DelArrayCols(ArrQ, 3, 3) : Call DelArrayCols(ArrQ, 0, 2)
            myCaptY(6) = myCaptY(4) : Call DelVectorItems(myCaptY, 3, 3) : Call DelVectorItems(myCaptY, 1, 1)
            Call DelVectorItems(myCaptX, 3, 3) : Call DelVectorItems(myCaptX, 1, 1) : ArrQ(0, 0) = Msg(1600, -1)
            ' Cell (0,1) takes SLV.IT, and cell (1,1) gets SLV.SQP added in brackets when SLV.SQPD
            ' is above 0.
            ArrQ(0, 1) = SLV.IT.ToString : If SLV.SQPD > 0 Then ArrQ(1, 1) = ArrQ(1, 1) & " ( " & SLV.SQP & " )"
            ArrQ = GetTranspArray(ArrQ)

            Dim ExcelSheet(1) As String, SheetText(1) As String
            Dim Hdr1D()() As String, Hdr2D()() As String, Excel2D()(,) As String
            SheetText(0) = PutSpaces(Msg(759, -1)) : SheetText(1) = PutSpaces(FormTitle).ToUpper
            ExcelSheet(0) = "GD" : ExcelSheet(1) = QueryName
            Hdr1D = New String()() {myCaptY, hCapt}
            Hdr2D = New String()() {myCaptX, vCapt}
            Excel2D = New String()(,) {ArrQ, G_Exc.Arr}


            T = BDT.Vari.ID : BDT.Vari.ID = CInt(VariID)
            SaveExcelSheets(Me, SheetText, ExcelSheet, Hdr1D, Hdr2D, Excel2D, 7)
            BDT.Vari.ID = T
        End If
    End Sub
    ''' <summary>
    ''' Writes OldVal, NewVal and Dif into each dataset row whose Type and Name match a data row of
    ''' BaseArr, then refills the grid from the dataset. OldVal is BaseArr column 6 and Dif is
    ''' WhatArr column 6 minus column 4, set to 0 when smaller than 1E-6 in size. Unmatched rows are
    ''' listed in ErrMess as unknown tags; a match at row 0 is neither updated nor counted.
    ''' </summary>
    Sub UpdateDbgrid(ByRef grd As ClsDataGridView, ByRef ds As DataSet, ByVal WiqTable As String, ByVal BaseArr(,) As Object, ByVal WhatArr(,) As Object, ByRef ErrMess As String)
        Dim RR As Integer, II As Integer, jj As Integer, tags As Integer, nn As Integer, nUnknown As Integer
        Dim yBase As String, tBase As String
        Dim xBase As Double, mBase As Double, yBase2 As Double, yBase3 As Double
        Dim xVari As Double, mVari As Double, yVari2 As Double, yVari3 As Double, dif As Double
        Dim qBase As Boolean, qVari As Boolean, numFmt As Integer, othFmt As Integer, numTyp As Integer
        Dim strTemp As String, strMess0 As String, strItem As String, TagMess As String
        yBase = "" : tBase = "" : strTemp = ""
        ErrMess = "" : TagMess = ""
        If ds Is Nothing Then Exit Sub
        nn = ds.Tables(0).Rows.Count - 1
        If nn < 0 Then Exit Sub
        qBase = IsArrayOK(BaseArr)
        qVari = IsArrayOK(WhatArr)
        numFmt = 5
        tags = 0

        For RR = 0 To nn
            Dim row As DataRow
            row = ds.Tables(0).Rows(RR)
            yBase = row.Item("Type").ToString
            tBase = row.Item("Name").ToString
            II = GetValArrayRow(1, yBase, tBase, BaseArr)

            If II > 0 Then
                jj = II : tags = tags + 1
                strTemp = WiqTable & " rows updated: " & CStr(tags)
                yBase2 = 0 : xBase = 0 : xVari = 0 : mVari = 0 : mBase = 0 : dif = 0
                ' An unreadable column 6 falls back to column 4, and an unreadable column 4 leaves
                ' 0.
                If qBase Then
                    If Not IsAppDbl(BaseArr(II, 4), yBase2) Then
                    End If
                    If Not IsAppDbl(BaseArr(II, 6), xBase) Then xBase = yBase2
                    mBase = yBase2 - xBase
                    If IsLEZero(Math.Abs(mBase) - 0.000001) Then mBase = 0
                    mBase = RoundOff(mBase, numFmt - 2)
                End If

                ' Without a valid WhatArr, dif stays 0 and NewVal equals OldVal.
                If qVari Then
                    If IsAppDbl(WhatArr(II, 4), xVari) Then
                    End If
                    If IsAppDbl(WhatArr(II, 6), mVari) Then
                    End If
                    dif = RoundOff(mVari - xVari, numFmt)
                    If IsLEZero(Math.Abs(dif) - 0.000001) Then dif = 0
                End If
                row.Item("Type") = yBase : row.Item("Name") = tBase
                ' NewVal is OldVal plus Dif to five significant digits (the Dif column shows three). For
                ' example, with OldVal 50 and a what-if change from 50 to 52.5, Dif is 2.5 and NewVal is 52.5.
                row.Item("OldVal") = RoundOff(xBase, numFmt) : row.Item("NewVal") = RoundOff(xBase + dif, numFmt)
                row.Item("Dif") = RoundOff(dif, numFmt - 2)

            ElseIf II < 0 Then
                nUnknown = nUnknown + 1 : TagMess = TagMess & yBase & " " & tBase & Chr(13) & Chr(10)
            End If
        Next RR
        Call FillRows(grd, ds)
        If nUnknown > 0 Then ErrMess = "Unknown tags: " & CStr(nUnknown) & " of " & CStr(nn + 1) & Chr(13) & Chr(10) & TagMess
    End Sub
    ''' <summary>
    ''' Turns the edited input table into what-if inputs: for each dataset row matched in VariArr by
    ''' Type and Name, column 4 becomes BaseArr column 6 plus the row's Dif (column 7); base 100 and
    ''' Dif 5 give 105. The index found in VariArr is also used in BaseArr, so both must share row
    ''' order. Rows whose Dif or base value does not parse keep their value.
    ''' </summary>
    Sub UpdateVariArr(ByVal rs As DataSet, ByVal BaseArr(,) As Object, ByRef VariArr(,) As Object)
        Dim ii As Integer, RR As Integer, jj As Integer, rBase As String, cBase As String, nn As Integer
        Dim xBase As Double, mDif As Double
        If rs Is Nothing Then Exit Sub
        With rs
            If .Tables(0).Rows.Count = 0 Then Exit Sub
            If IsNothing(BaseArr) Then Exit Sub
            nn = .Tables(0).Rows.Count - 1
            For RR = 0 To nn
                rBase = .Tables(0).Rows(RR).ItemArray(0).ToString
                cBase = .Tables(0).Rows(RR).ItemArray(1).ToString
                ii = GetValArrayRow(1, rBase, cBase, VariArr)

                If ii > 0 Then
                    If IsAppDbl(.Tables(0).Rows(RR).ItemArray(7).ToString(), mDif) Then
                        If IsAppDbl(BaseArr(ii, 6), xBase) Then
                            VariArr(ii, 4) = xBase + mDif
                        End If
                    End If
                End If
            Next RR
        End With
    End Sub
    ''' <summary>
    ''' Sets column 4 of each matched WhatArr row to BaseArr column 6, so UpdateDbgrid's Dif becomes
    ''' what-if result minus base result. Example: base 40 and what-if 43.2 show Dif 3.2 and NewVal
    ''' 40 + 3.2 = 43.2.
    ''' </summary>
    Sub UpdateWhatArr(ByVal rs As DataSet, ByVal BaseArr(,) As Object, ByRef WhatArr(,) As Object)
        Dim ii As Integer, RR As Integer, jj As Integer, rBase As String, cBase As String, nn As Integer
        Dim xBase As Double
        If rs Is Nothing Then Exit Sub
        With rs
            If .Tables(0).Rows.Count = 0 Then Exit Sub
            If IsNothing(BaseArr) Then Exit Sub
            nn = .Tables(0).Rows.Count - 1
            For RR = 0 To nn
                rBase = .Tables(0).Rows(RR).ItemArray(0).ToString
                cBase = .Tables(0).Rows(RR).ItemArray(1).ToString
                ii = GetValArrayRow(1, rBase, cBase, WhatArr)
                If ii > 0 Then
                    If IsAppDbl(BaseArr(ii, 6), xBase) Then
                        WhatArr(ii, 4) = xBase
                    End If
                End If
            Next RR
        End With
    End Sub
    ''' <summary>
    ''' Colours the Dif cell by sign: pink below zero, light green above and white at zero. Rows
    ''' whose Dif is not a number are left as they are, and styling errors are ignored.
    ''' </summary>
    Private Sub FormatRow(myrow As DataGridViewRow)
        Dim dblMax As Double
        If Not IsAppDbl(myrow.Cells("dif").Value.ToString, dblMax) Then Exit Sub

        Try
            myrow.DefaultCellStyle.BackColor = Color.White
            If IsLTZero(dblMax) Then
                myrow.Cells("dif").Style.BackColor = Color.FromArgb(255, 255, 220, 236)
            ElseIf IsGTZero(dblMax) Then
                myrow.Cells("dif").Style.BackColor = Color.FromArgb(255, 192, 255, 192)
            Else
                myrow.Cells("dif").Style.BackColor = Color.White
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sends text for bar Index (1 or 2 in this file) to ValueUpdated listeners. Any colour other
    ''' than the default turns the text red, whichever colour is passed; otherwise it is black. The
    ''' same myScheduleInfo object is changed and sent each time, so a listener that keeps it sees
    ''' later messages.
    ''' </summary>
    Sub ParentMessBar(ByVal Text As String, ByVal Index As Integer, Optional ByVal FColor As Color = Nothing)
        myScheduleInfo.Name = Text
        myScheduleInfo.Index = Index
        myScheduleInfo.ForeColor = CType(IIf(FColor = Nothing, Color.Black, Color.Red), System.Drawing.Color)
        Me.SendUpdates(myScheduleInfo)
    End Sub
    ''' <summary>
    ''' Wraps the info in ValueUpdatedEventArgs and raises ValueUpdated; with no handler attached
    ''' nothing happens.
    ''' </summary>
    Private Sub SendUpdates(ByVal schedule As ScheduleInfo)
        Dim args As New ValueUpdatedEventArgs(schedule)
        RaiseEvent ValueUpdated(Me, args)
    End Sub

    ''' <summary>
    ''' Creates the eight columns in the order the rest of the form indexes them: type, name, descr,
    ''' oldval, unit, maxdif, newval, dif as 0 to 7. FormatRow finds "dif" by name; only newval is
    ''' given the text "Enter your value".
    ''' </summary>
    Sub CreateColumns(ByRef dgv As DataGridView)
        Dim colNm() As String = New String() {"type", "name", "descr", "oldval", "unit", "maxdif", "newval", "dif"}
        Dim colTp() As String = New String() {Msg(121, -1), Msg(184, -1), Msg(124, -1), Msg(1626, -1), Msg(205, -1), "MaxDif", "NewVal", "Dif"}
        Dim colHd() As String = New String() {"", "", "", "", "", "", "Enter your value", ""}
        With dgv
            .Columns.Clear()
            For ii As Integer = 0 To colNm.GetUpperBound(0)
                .Columns.Add(GetTextColumn(colNm(ii), colTp(ii), colHd(ii)))
            Next
            .MultiSelect = False
            .BackgroundColor = Me.BackColor
        End With
    End Sub
    ''' <summary>
    ''' Reads the dataset into a string matrix and fills the grid from it.
    ''' </summary>
    Sub FillRows(ByVal grd As DataGridView, ByVal ds As DataSet)
        Dim Arr2D(-1, -1) As String
        Call ReadAllCols(ds, Arr2D)
        Call FillRows(grd, Arr2D)
    End Sub

    ''' <summary>
    ''' Replaces the grid rows with the matrix contents, creating columns first when the grid has
    ''' none. A matrix that fails IsArrayOK leaves the grid untouched; an empty first cell leaves it
    ''' cleared. Columns 0 to 4 and 7 are read-only, 3 and 7 right-aligned, column 6 is the editable
    ''' yellow input and column 5 keeps the defaults. With TSK.AppVersion below 3 every cell takes
    ''' the form's background.
    ''' </summary>
    Sub FillRows(ByVal grd As DataGridView, ByVal Arr2D(,) As String)
        grd.BackgroundColor = Me.BackColor
        If Not IsArrayOK(Arr2D) Then Exit Sub

        With grd
            .Rows.Clear()
            If grd.Columns.Count = 0 Then CreateColumns(grd)
            If String.IsNullOrEmpty(Arr2D(0, 0)) Then Exit Sub

            Dim nRows As Integer : nRows = Arr2D.GetUpperBound(0)
            ' All rows are added in one call and then filled by index.
            Dim RowIdx As Integer : RowIdx = .Rows.Add(nRows + 1)

            For ii As Integer = 0 To nRows
                RowIdx = ii
                With .Rows.Item(RowIdx)
                    Dim nCols As Integer = Arr2D.GetUpperBound(1)
                    For jj As Integer = 0 To nCols
                        .Cells(jj).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                        .Cells(jj).Style.BackColor = Color.White
                        .Cells(jj).Value = Arr2D(ii, jj)

                        Select Case jj
                            Case 0, 1, 2, 4
                                .Cells(jj).ReadOnly = True
                            Case 3, 7
                                .Cells(jj).Style.Alignment = DataGridViewContentAlignment.MiddleRight
                                .Cells(jj).ReadOnly = True
                            Case 6 ' Input
                                .Cells(jj).Style.Alignment = DataGridViewContentAlignment.MiddleRight
                                .Cells(jj).Style.BackColor = Color.LightYellow
                                .Cells(jj).ReadOnly = False
                        End Select

                        If TSK.AppVersion < 3 Then .Cells(jj).Style.BackColor = Me.BackColor
                    Next
                End With

            Next
            .ScrollBars = ScrollBars.Vertical
        End With
    End Sub
    ''' <summary>
    ''' Runs one what-if case: the pending edit is applied, ds1's Dif column becomes L_VariArr
    ''' through UpdateVariArr, and PassTaskParams hands it to the task. If accepted, RunWhatTask
    ''' solves and fills L_WhatArr, UpdateWhatArr sets its comparison column to the base result, and
    ''' the output grid is refilled with the changes. The panels show the outcome, in red when
    ''' unsolved.
    ''' </summary>
    Sub StartSimulating()
        ' OnUpdate acts only when the current cell is in column 6.
        grdEdit1_CellEndEdit(Nothing, Nothing) ' Provide the last possibly input
        Dim Solved As Boolean, Status As Double, CalcInfo As String, StatValue As Integer
        CalcInfo = "" : Dim strWhatMess As String = "" : Dim strCalcInfo As String = ""
        Panels1.ForeColor = Color.Black : Panels2.ForeColor = Color.Black : Panels3.ForeColor = Color.Black
        Panels1.Text = "" : Panels2.Text = "" : Panels3.Text = "" : Call sbrHelp.Refresh() : APP_DoEvents()
        Call UpdateVariArr(ds1, L_BaseArr, L_VariArr)
        StatValue = PassTaskParams(L_VariArr, False)

        If StatValue <> 0 Then
            Solved = False : ErrBeep()
        Else
            Call RunWhatTask(Solved, Status, strWhatMess, L_WhatArr) : Call UpdateWhatArr(ds2, L_BaseArr, L_WhatArr) : ErrBeep()
        End If

        If Not Solved Then
            ErrBeep() : Panels1.Text = "Task not solved !" : Panels1.ForeColor = Color.Red
        Else

            If strWhatMess = "" Then
                strWhatMess = "Task solved" : Panels1.ForeColor = Color.Green
            Else
                Dim iStatC As Integer = 0, iStatW As Integer = 0
                StatValue = GetStatVal(iStatC, iStatW)
                Panels1.Text = strWhatMess
                If StatValue > 0 Then Panels1.ForeColor = Color.Red
                If StatValue = 1 Or StatValue = 3 Then Panels3.ForeColor = Color.Red
            End If

            ' Status is shown as 0 when smaller than 1E-6 in size and as 9999999 when its size
            ' exceeds 1E6, even for a negative value.
            If Math.Abs(Status) < 0.000001 Then Status = 0 Else If Math.Abs(Status) > 1000000.0# Then Status = 9999999.0#
            Panels1.Text = strWhatMess : Panels2.Text = "Status = " & Str(RoundOff(Status, 6)) : Panels3.Text = "Iterations = " & Str(SLV.IT) : Call sbrHelp.Refresh()
            lblChange.Visible = True : Call UpdateDbgrid(grdEdit2, ds2, "OUTPUTS", L_BaseArr, L_WhatArr, strCalcInfo) : Call ResizeGrid2()
            ' The combo is refilled and the same date selected under IgnoreClick, so the base case
            ' is not solved again.
            Dim dtmSelected2 As Date : dtmSelected2 = CDate(cboDate1.Text)
            IgnoreClick = True : Call FillComboTime(DtmVect, dtmSelected2) : IgnoreClick = False
        End If
    End Sub
    ''' <summary>
    ''' Shows the latest G_IterMess while a solve runs: a current form named FRMWIQ sends it to the
    ''' owner's first bar, FRMWIQ3 puts it in Panels1; an empty message or any other form name shows
    ''' nothing.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick
        If G_IterMess = "" Then Exit Sub
        Select Case G_CurForm.Name.ToUpper
            Case "FRMWIQ"
                ParentMessBar(G_IterMess, 1) ' Fill in the left (1st) ribbon
            Case "FRMWIQ3"
                Panels1.Text = G_IterMess : Call sbrHelp.Refresh()
        End Select
    End Sub

End Class
End Namespace
