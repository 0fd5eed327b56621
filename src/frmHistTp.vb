' Lists the models that already have type history on the current history server and starts error
' management (ErrMan) for the model the user picks. Picking a "<...>" placeholder row instead
' opens a model, solves it, analyses its errors and enters it in the history. Load gets the server
' ID and builds the list through TasksHavingHistory, FillTaskCombo and FillHeader. Each list row
' is fixed-width text: the model name in the first L_MaxLen(0) columns and its folder from column
' L_MaxLen(0)+2. MissingTask and ObnovNazevUlohy read the rows back by those same offsets, so
' L_FullLen and L_MaxLen must not change between filling and reading the list. IgnoreClick is set
' around every selection made in code, so that only a user's choice reaches
' cboTask_SelectedIndexChanged.
Imports System.IO

Namespace Torlafen.Net
Public Class frmHistTp

#Region "Format Alt + Tab list and Taskbar"

    Private Declare Unicode Function GetWindowLongPtr Lib "user32.dll" _
       Alias "GetWindowLongPtrW" (ByVal hWnd As IntPtr,
       ByVal nIndex As Integer) As IntPtr
    Private Declare Unicode Function SetWindowLongPtr Lib "user32.dll" _
       Alias "SetWindowLongPtrW" (ByVal hWnd As IntPtr,
       ByVal nIndex As Integer, ByVal dwNewLong As IntPtr) As IntPtr
    ''' <summary>
    ''' Index -20 makes the window-long calls read or write the extended style, and WS_EX_APPWINDOW
    ''' is the extended-style bit that gives a window a taskbar button.
    ''' </summary>
    Const GWL_EXSTYLE As Integer = (-20)
    Const WS_EX_APPWINDOW As Integer = &H40000

    Private Declare Function ShowWindow Lib "user32.dll" _
   (hWnd As IntPtr, nCmdShow As Integer) As Boolean
    Const SW_SHOW As Integer = 5
    Const SW_HIDE As Integer = 0

    Private Declare Unicode Function GetWindowLong32 Lib "user32.dll" Alias "GetWindowLongW" (ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer
    Private Declare Unicode Function SetWindowLong32 Lib "user32.dll" Alias "SetWindowLongW" (ByVal hWnd As IntPtr, ByVal nIndex As Integer, ByVal dwNewLong As Integer) As Integer

    ''' <summary>
    ''' In a 64-bit process (IntPtr.Size = 8) the extended style is read through GetWindowLongPtrW
    ''' and narrowed to Integer. In a 32-bit process it is read through GetWindowLongW, because
    ''' 32-bit user32.dll has no GetWindowLongPtrW export. The extended style is a 32-bit value in
    ''' both cases.
    ''' </summary>
    Private Function GetWindowExStyle(ByVal hWnd As System.IntPtr) As Integer
        If IntPtr.Size = 8 Then Return CInt(GetWindowLongPtr(hWnd, GWL_EXSTYLE).ToInt64)
        Return GetWindowLong32(hWnd, GWL_EXSTYLE)
    End Function

#End Region

#Region "Variables, Disposed, Constructor, Load, Activated, Close"

    ''' <summary>
    ''' FileBDT and FileCFG hold the chosen model's main file and its .CFG file. MissingTask sets
    ''' both, and ProcessOldModel passes FileBDT to ErrMan.
    ''' </summary>
    Dim FileCFG As String
    Dim FileBDT As String
    Dim ConfWIQ As String
    Dim TaskOK As Boolean       'ExistTask
    ''' <summary>
    ''' Load fills this through GetHistServerID. A non-empty value makes the first Activated report
    ''' it and close the form.
    ''' </summary>
    Dim Problem As String

    ''' <summary>
    ''' Set by the first clean activation, so that later activations and the drop-down handler know
    ''' the form is fully up.
    ''' </summary>
    Dim L_Activated As Boolean
    Dim L_SelID As String
    Dim L_SqlID As String
    ''' <summary>
    ''' Each row holds the model name in column 0, its description in column 1 and its folder in
    ''' column 2. An empty L_Task(0, 0) means there are no models.
    ''' </summary>
    Dim L_Task(,) As String
    ''' <summary>
    ''' Width of one list row in characters. FillHeader and SlozRadekKomba pad every row to this
    ''' width.
    ''' </summary>
    Dim L_FullLen As Integer
    ''' <summary>
    ''' Filled by MeasureLength from L_Task. Element 0 is the width of the name column, and element
    ''' 2 caps how many path characters a row shows.
    ''' </summary>
    Dim L_MaxLen() As Integer
    Const L_DocName As String = "Program ErrMan.pdf"

    Private Sub frmHistTp_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        CursorWait2Current()

        L_Activated = False
        L_SelID = ""
        Problem = ""

        ' G_CurForm is set before anything else, so that shared routines called during Load
        ' already see this form as the current one.
        G_CurForm = Me
        ' The title is message 695 with the "&" accelerator removed and the "..." of the menu text
        ' dropped.
        Me.Text = PrunedText(Msg(695, -1), "&").Replace("...", "")    ' the menu item: Type history

        Try

            ' PathTo.App is filled from the program folder only when nothing has set it yet,
            ' because DerivePaths builds the other paths from it.
            If PathTo.App = "" Then PathTo.App = SlashAddition(UCase(My.Application.Info.DirectoryPath))

            'Depends on A/ PathTo.App, PathTo.Docs, PathTo.UserDir, B/ PathTo.Start 
            DerivePaths()

            lblData.Text = ""
            FileBDT = ""
            FileCFG = ""
            TaskOK = False

            Dim Idx As Integer

            Dim x1 As String = ""
            Dim x2 As String = ""
            ' GetHistServerID returns the history server ID and also fills x2 and Problem. When x2
            ' comes back empty, the description is looked up instead in the SQL source list, where
            ' GetVectorIdx gives an index above 0 for a matching ID.
            L_SqlID = GetHistServerID(x1, x2, Problem)
            lblData.Text = L_SqlID
            If L_SqlID <> "" And x2 = "" Then
                ReadSources("SQL", "")
                Idx = GetVectorIdx(1, L_SqlID, src.ID)
                If Idx > 0 Then x2 = src.SRV(Idx)
            End If
            ' The label reads as "ID  [description]". SelectSqlServer later takes everything
            ' before the first space as the ID.
            If x2 <> "" Then lblData.Text = L_SqlID & "  [" & x2 & "]"

            ' Shrinking the array to a single empty cell gives TasksHavingHistory its "no models"
            ' starting state.
            ReDim L_Task(0, 0)

            TasksHavingHistory(L_SqlID, L_Task)

            ' Binding the list moves the selection. Without IgnoreClick, that move would run
            ' cboTask_SelectedIndexChanged and start opening a model while the form is still
            ' loading.
            IgnoreClick = True
            Dim MaxLen0 As Integer = 1
            ' FillTaskCombo clears WRK.JustName, so the open task's name is put back after it.
            Dim JustName As String = WRK.JustName
            FillTaskCombo(cboTask, L_Task, MaxLen0)
            WRK.JustName = JustName
            IgnoreClick = False
            ' FillTaskCombo sets MaxLen0 to -1 when there are no models, and then the header shows
            ' only "Model" without the "Path" column.
            FillHeader(MaxLen0, lblHeader)

            DescForm()

            ' Rank "7" is the full rank (see DescForm), so the administration label and login
            ' picture are shown only to users below it.
            lblAdministration.Visible = (USR.Rank <> "7")
            imgRegister.Visible = (USR.Rank <> "7")

        Catch ex As Exception
            ShowError("frmHistTp_Load", Me.Text & ":")
        End Try

    End Sub

    Private Sub frmHistTp_Activated() Handles Me.Activated
        ' Activated fires each time the form regains focus, so everything after this check runs
        ' only up to the first clean activation.
        If L_Activated Then
            Exit Sub
        ElseIf Problem <> "" Then
            Dim Mess As String
            Mess = Problem
            Me.Hide()
            ShowError(Mess, Me.Text & ":")
            UnloadForm(Me)
        Else
            L_Activated = True
        End If

    End Sub

    Private Sub Form_Unload(ByVal Cancel As Integer)
        BDT_Start = CType(CloneObj(BDT_Init), TypeBDT)
        App_Stop()
        App_End()
    End Sub

    Private Sub cboTask_DropDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboTask.DropDown
        If Not L_Activated Then Exit Sub
        If cboTask.Items.Count > 1 Then Exit Sub

    End Sub

    Private Sub cboTask_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboTask.SelectedIndexChanged
        Dim Txt As String
        Dim nRow As Integer
        Dim nCmb As Integer

        ' Binding or selecting in code sets IgnoreClick, so only a user's choice gets past this
        ' point.
        If IgnoreClick Then Exit Sub

        Txt = cboTask.Text
        ' Only the "<...>" placeholder rows start a new model here. Choosing a listed model does
        ' nothing until imgCalc is clicked.
        If Not Txt Like "<*>" Then Exit Sub

        ' When neither the work path nor the task folder is set, both default to the TASK
        ' subfolder of the program folder, with a trailing backslash.
        If WRK.Path = "" AndAlso PathTo.Task = "" Then
            PathTo.Task = Path.Combine(PathTo.App, "TASK") & "\"
            WRK.Path = PathTo.Task
        End If
        ' A VersionNum of 0 is taken to mean that the main configuration has not been read yet. In
        ' that case it is read and the application started before a model is opened.
        If CFG.VersionNum = 0 Then
            ReadMainConfig()
            App_Start("")
        End If

        ' Stops here when Task_Open returns False. Otherwise WRK.Path, WRK.JustName and WRK.Ext
        ' describe the newly opened model.
        If Not Task_Open(Me) Then Exit Sub

        Dim MaxLen0 As Integer = 1
        Dim Ndel As Integer = 0
        Dim nRows As Integer = L_Task.GetUpperBound(1)
        Dim ActBDT As String
        ' With no listed models, L_Task is given three columns so that ProcessNewModel can work
        ' with it.
        If L_Task(0, 0) = "" Then
            ReDim L_Task(0, 2)
        Else
            ' Ndel is the number of rows. The loop below starts at row 1.
            Ndel = L_Task.GetUpperBound(0) + 1
            ActBDT = PathTo.Task & WRK.JustName & WRK.Ext

            For nRow = 1 To Ndel - 1
                Dim ActBDT2 As String = L_Task(nRow, 2) & "\" & L_Task(nRow, 0) & WRK.Ext
                ' Paths are compared in upper case, because file names on Windows ignore case;
                ' "C:\M\A.BDT" matches "c:\m\a.bdt".
                If ActBDT.ToUpper = ActBDT2.ToUpper Then
                    For nCmb = 0 To cboTask.Items.Count - 1
                        Dim ActItm As String = ObnovNazevUlohy(cboTask, nCmb, MaxLen0)

                        ' When the opened model is already in the list, its row is selected
                        ' instead of running the model again. The selection is made under
                        ' IgnoreClick so that this handler does not run a second time.
                        If ActItm <> "" AndAlso ActBDT.ToUpper = ActItm.ToUpper Then
                            IgnoreClick = True
                            cboTask.SelectedIndex = nCmb
                            IgnoreClick = False
                            Exit Sub
                        End If
                    Next
                End If
            Next
        End If

        ' Reached only when the opened model is not yet in the list.
        ProcessNewModel(MaxLen0)

    End Sub

#End Region

#Region "Event procedures "

    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        ' Setting DialogResult on a form shown modally closes it.
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmdHelp.Click
        CursorWait2Current()

        ' The manual is opened with whatever program the system associates with .pdf files.
        If FilePresent(PathTo.Docs & L_DocName) Then
            Process.Start(PathTo.Docs & L_DocName)
        Else
            ErrBeep()
            MsgBox("Document ""Program ErrMan.pdf"" not found!", MsgBoxStyle.Exclamation, Me.Text)
        End If


        CursorDefault2Current()
    End Sub

    Private Sub cmdData_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdData.Click
        SelectSqlServer(L_SqlID)
    End Sub

    ''' <summary>
    ''' The checks run in this order on purpose. MissingModel rejects empty and placeholder text, so
    ''' MissingTask, which parses the selected row, only ever sees a model row.
    ''' </summary>
    Private Sub imgCalc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgCalc.Click
        If MissingData() Then Exit Sub
        If MissingModel() Then Exit Sub

        If MissingTask() Then Exit Sub

        ProcessOldModel()
    End Sub

    Private Sub imgRegister_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles imgRegister.Paint
        ' The login is asked for when the picture is first drawn, not at each repaint (the dialog
        ' closing repaints it); a click on the picture asks again.
        RemoveHandler imgRegister.Paint, AddressOf imgRegister_Paint
        LoginUser()
    End Sub
    Private Sub imgRegister_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles imgRegister.Click
        LoginUser()
    End Sub

#End Region

#Region "Procedures to activate form"

    ''' <summary>
    ''' Shows the user ID and the rank as "Full" for rank "7" and "Limited" otherwise. LoginUser
    ''' calls this again after a login.
    ''' </summary>
    Sub DescForm()
        lblUserName.Text = USR.ID

        If USR.Rank = "7" Then
            lblRank.Text = "Full"
        Else
            lblRank.Text = "Limited"
        End If

        cmdClose.Text = "&Quit"

    End Sub

    ''' <summary>
    ''' The database button is enabled only for rank "7".
    ''' </summary>
    Sub SetButtons()
        Dim User As Boolean
        User = (USR.Rank = "7")

        cmdData.Enabled = User

        SetHelpID(Me, 170)
    End Sub

    ''' <summary>
    ''' Returns True when ErrMan must not run. This covers a missing model file, a refused history
    ''' change, and the removal of a model from the history.
    ''' </summary>
    Function MissingTask() As Boolean
        Dim Mess As String
        Dim Pom As String
        Dim TB As String
        Dim Idx As Integer
        Dim Txt As String

        Mess = ""

        'selecting A/ row index, B/ whole row
        Idx = CInt(CType(cboTask.SelectedItem, clsItemMembers).Value)
        ' The item's Value is its position in the bound list, so it also indexes Items. The row
        ' text is then split at the name column. For example, with L_MaxLen(0) = 6, the row
        ' "PUMP01 C:\M" gives "C:\M\" plus "PUMP01.BDT", which is "C:\M\PUMP01.BDT".
        TB = CType(cboTask.Items(Idx), clsItemMembers).Text

        'A/ takes away the name of model from the row of list
        'B/ adds always new path into row of equal list
        Pom = TB.Substring(L_MaxLen(0) + 1).Trim() & "\"
        Pom = Pom & TB.Substring(0, L_MaxLen(0)).Trim() & ".BDT"
        FileBDT = Pom

        'file A/ name of model and B/ path are derived from the last row of list
        FileCFG = Path.ChangeExtension(FileBDT, ".CFG")
        ' The WRK fields are pointed at the chosen model, because ProperHistory, DeleteTaskHistory
        ' and the history calls all work on WRK.
        WRK.Path = BasePath(FileBDT) & "\"
        WRK.JustName = BaseName(FileBDT)
        WRK.Ext = ".BDT"

        Dim InitMess As String
        InitMess = "Model """ & BaseName(FileBDT) & """" & vbNewLine
        InitMess = InitMess & "Path """ & BasePath(FileBDT) & """" & vbNewLine & vbNewLine
        Txt = "Model """ & WRK.JustName & """"
        ' The model's description from L_Task, when there is one, is added to the message caption
        ' in parentheses.
        Idx = GetRowIdx(0, WRK.JustName, L_Task, 0)
        If L_Task(Idx, 1) <> "" Then Txt &= " (" & L_Task(Idx, 1) & ")"

        ' When the file exists, ProperHistory decides the result, with BackToHdb True so that its
        ' question offers to move the storage back to this server.
        TaskOK = FilePresent(FileBDT)
        If TaskOK Then
            If ProperHistory(InitMess, Txt, True) Then
                MissingTask = False
                Exit Function
            Else
                MissingTask = True
                Exit Function
            End If
        Else
            ' The model file is gone. The user is asked whether to drop the model from the
            ' history, and refusing stops the run.
            ErrBeep()
            Dim WhatAC As Integer
            WhatAC = 0

            Mess = Mess & InitMess & "Main file of the model not found:" & vbNewLine
            Mess = Mess & "History of error management become needless." & vbNewLine & vbNewLine
            Mess = Mess & "Remove given model from the history ?"

            If Not AnswerIsYes(lblTitle.Text & ":", Mess, 2) Then
                Mess = "Can't continue due to missing model definition."
                MsgBox(Mess, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, Txt + ":")
                MissingTask = True
                Exit Function
            End If

            ' WhatAC is 0 here, so the whole history of the model is deleted, after a second
            ' confirmation because the deletion is permanent.
            Select Case WhatAC
                Case 0
                    Mess = "Historical database: " & L_SqlID & vbNewLine
                    Mess = Mess & "Removing whole history of the model will be permanent." & vbNewLine & vbNewLine
                    Mess = Mess & Msg(162, 0) & vbNewLine & vbNewLine
                    If Not AnswerIsYes(Txt + ":", Mess, 2) Then
                        MissingTask = True
                        Exit Function
                    End If
                    DeleteTaskHistory(WRK.JustName, True)
                Case 5
                    Dim Ans As Boolean
                    Mess = "Historical database: " & L_SqlID & vbNewLine
                    Mess = Mess & "Table for error management: " & HTab("HIST5") & vbNewLine & vbNewLine
                    Mess = Mess & "Removing model from the table will be permanent." & vbNewLine & vbNewLine
                    Mess = Mess & Msg(162, 0) & vbNewLine & vbNewLine
                    If Not AnswerIsYes(Txt + ":", Mess, 2) Then
                        MissingTask = True
                        Exit Function
                    End If
                    DeleteTaskHist5Type(WRK.JustName, Ans)
                    If Not Ans Then
                        ErrBeep()
                        Mess = "Removing model from history of error management failed !"
                        MsgBox(Mess, MsgBoxStyle.Critical, Txt + ":")
                        MissingTask = True
                        Exit Function
                    End If
            End Select

            ' The removed model's row is also taken out of the list. The function still returns
            ' True, so ErrMan does not start.
            Idx = cboTask.SelectedIndex
            UpdateTaskCombo(Idx)

            MissingTask = True
            Exit Function
        End If


    End Function

    ''' <summary>
    ''' An empty database label means that neither Load nor SelectSqlServer has found a history
    ''' server.
    ''' </summary>
    Function MissingData() As Boolean
        Dim Mess As String
        Dim Ans As Boolean
        Ans = True

        If lblData.Text = "" Then
            ErrBeep()
            Mess = "Missing name of database"
            MsgBox(Mess, MsgBoxStyle.Exclamation, lblTitle.Text & ":")
        Else
            Ans = False
        End If

        MissingData = Ans

    End Function

    Function MissingModel() As Boolean
        ' This local Problem hides the form field of the same name, so the check leaves the Load
        ' result untouched.
        Dim Problem As Boolean
        Dim Mess As String

        Problem = False
        If cboTask.Text = "" OrElse cboTask.Text Like "<*>" Then
            ErrBeep()
            Mess = Msg(56, -1) & "." & vbNewLine & Msg(1507, -1)
            MsgBox(Mess, MsgBoxStyle.Exclamation, lblTitle.Text & ":")
            Problem = True

        End If
        MissingModel = Problem
    End Function

    Sub SelectSqlServer(ByVal SqlID As String)
        Dim SEL0 As TypeSel
        Dim FORM As frmSelec
        Dim DLG As DialogResult
        ' SEL is shared with frmSelec. A copy is taken first and restored at the end, so the
        ' dialog's changes do not outlive this call.
        SEL0 = CType(CloneObj(SEL), TypeSel)

        ' The dialog is given the "SQL-" type and the current ID, taken as the first word of the
        ' database label.
        SEL.DstTP = "SQL-"
        LineSplitting(lblData.Text, " ", SEL.SelID, "")

        FORM = New frmSelec()
        DLG = FORM.ShowDialog()
        If DLG = DialogResult.OK Then
            ReduceMultispaces(SEL.SelDesc)
            SqlID = SEL.SelID
            lblData.Text = SqlID & "  [" & SEL.SelDesc & "]"
            ' The chosen ID is written as HISTORY/TYP in ConfWIQ only when the dialog closes with
            ' OK.
            SaveCfgHistory(ConfWIQ, SqlID)
        End If

        SEL = CType(CloneObj(SEL0), TypeSel)

    End Sub

    ''' <summary>
    ''' Prefers the HISTORY/TYP key. When it is empty, falls back to HISTORY/DTB and copies that
    ''' value into TYP, so the next read finds TYP directly.
    ''' </summary>
    Sub LoadFromHistory(FileCFG As String, ByRef SqlID As String)
        Dim Pom1 As String = ""
        Dim Pom2 As String = ""
        SqlID = ""
        If CFG_From(FileCFG, "HISTORY", "TYP", Pom1, True) Then SqlID = Pom1
        If SqlID <> "" Then Exit Sub

        If CFG_From(FileCFG, "HISTORY", "DTB", Pom2, True) Then SqlID = Pom2

        If SqlID <> "" Then SaveCfgHistory(FileCFG, SqlID)
    End Sub
    Sub SaveCfgHistory(FileCFG As String, SqlID As String)
        If Not CFG_To(FileCFG, "HISTORY", "TYP", SqlID) Then ErrBeep()
    End Sub

    Sub TasksHavingHistory(SqlID As String, ByRef Task(,) As String)

        ReDim Task(0, 0)
        ' With no server ID the array stays a single empty cell, which callers read as "no
        ' models".
        If SqlID = "" Then Exit Sub

        TasksWithHistory(SqlID, Task)
        ' The server ID is saved to ConfWIQ only when at least one model was found.
        If Task(0, 0) = "" Then Exit Sub
        SaveCfgHistory(ConfWIQ, SqlID)

    End Sub


    ''' <summary>
    ''' Rebuilds the list from TaskID. Each model row is followed by a test, and only models for
    ''' which HasHist5Data finds data become list items. MaxLen0 decides whether rows get a path
    ''' column.
    ''' </summary>
    Sub FillTaskCombo(ByRef cboTask As ComboBox, ByRef TaskID(,) As String, Optional ByRef MaxLen0 As Integer = -1)
        Dim ActItm As String
        Dim i1a As Integer  'index of row

        'be list empty, old content is completely deleted and becomes a new source
        cboTask.DataSource = Nothing
        ' Items can be cleared only after the DataSource binding has been removed.
        cboTask.Items.Clear()
        cboTask.Items.Add("<Insert model ?>")
        ' lblMeasure holds ten characters in the combo's monospaced font, so its width divided by
        ' ten is one character. With the designer sizes, (622 - 30) / 48 * 10 = 123.3, and CInt
        ' makes that 123 columns for each list row (and for the header, listed models or not).
        L_FullLen = CInt((cboTask.Width - 30) / lblMeasure.Width * 10)

        ' With no models the list keeps only "<Insert model ?>", and MaxLen0 = -1 tells FillHeader
        ' to leave out the Path column.
        If TaskID(0, 0) = "" Then
            MaxLen0 = -1
            Exit Sub
        End If

        Dim k1 As Integer
        ' L_MaxLen must be measured before any row is built, because SlozRadekKomba places the
        ' path by its element 0.
        MeasureLength(TaskID, L_MaxLen, False)
        k1 = L_FullLen - (L_MaxLen(0) + 2)

        Dim AllModel As Boolean

        Dim lst As New ArrayList()
        Dim nItem As Integer = -1

        For i1a = 0 To UBound(TaskID, 1)

            Dim FileBDT As String = TaskID(i1a, 2) & "\" & TaskID(i1a, 0) & ".BDT"
            AllModel = True
            If AllModel Then

                'derive new item for the list
                'A/ takes away the name of model from that row of list
                'B/ adds always new path into row of equal list
                WRK.JustName = TaskID(i1a, 0)
                ' HasHist5Data("") is called with no model name, so it depends on WRK.JustName and
                ' the HDB fields set just before it for this model.
                HDB.Accessible = True
                HDB.Accessible = IsHistPresent(WRK.JustName)
                HDB.TaskIdx = 0
                HDB.TaskIdx = GetHistTaskCounter(WRK.JustName, "", "", False)

                Dim HasData As Boolean
                HasData = HasHist5Data("")
                If HasData Then

                    ActItm = SlozRadekKomba(TaskID, i1a, MaxLen0)

                    ' "<Another model ?>" is added once, in front of the first model that has
                    ' data, and takes Value "0". Model items then take Values 1, 2 and so on, in
                    ' step with their positions.
                    If lst.Count() = 0 Then
                        nItem += 1
                        lst.Add(New clsItemMembers("<Another model ?>", 0.ToString))
                    End If

                    nItem += 1
                    lst.Add(New clsItemMembers(ActItm, nItem.ToString))

                End If
                ' The name is cleared after each row. That is why callers such as Load put the
                ' open model's name back afterwards.
                WRK.JustName = ""

            End If
        Next
        ' Binding to lst replaces the item added to Items above. DisplayMember and ValueMember
        ' show Text and return Value.
        cboTask.DataSource = lst
        cboTask.DisplayMember = "Text"
        cboTask.ValueMember = "Value"

    End Sub

    ''' <summary>
    ''' Adds one model as row i2 of the task table and appends a matching item, with Value i2, to
    ''' the bound list.
    ''' </summary>
    Sub EnhanceTaskCombo(ByRef cboTask As ComboBox, ByRef TaskID(,) As String,
                     i2 As Integer, j2 As Integer, Path As String, Desc As String, JustName As String, Optional ByRef MaxLen0 As Integer = -1)
        Dim ActItm As String

        Dim ListObj As ArrayList
        ListObj = New ArrayList()
        ListObj = CType(cboTask.DataSource, ArrayList)

        ' The array is enlarged to at least i2 rows and j2 columns while its contents are kept,
        ' before row i2 is written.
        RedimPreserveStr2(L_Task, i2, j2)
        TaskID(i2, 0) = JustName
        TaskID(i2, 1) = Desc
        TaskID(i2, 2) = Path

        'derive new item for the list
        'A/ takes away the name of model from that row of list
        'B/ adds always new path into row of equal list
        ActItm = SlozRadekKomba(TaskID, i2, MaxLen0)
        ListObj.Add(New clsItemMembers(ActItm, i2.ToString))

        cboTask.DataSource = ListObj

    End Sub

    ''' <summary>
    ''' The header is padded to the same width as the rows. "Path" starts at column L_MaxLen(0)+2,
    ''' so with L_MaxLen(0) = 6 the header reads "Model  Path", in line with the paths below it.
    ''' </summary>
    Sub FillHeader(MaxLen0 As Integer, ByRef lbL As Label)
        Dim Txt As String
        Txt = Space(L_FullLen)
        Mid(Txt, 1) = "Model"
        If MaxLen0 > -1 Then Mid(Txt, L_MaxLen(0) + 2) = "Path"
        lbL.Text = Txt
    End Sub

    Sub LoginUser()
        ' A full-rank user is not asked to log in again.
        If USR.Rank = "7" Then Exit Sub

        Dim FORM As frmLogin2
        FORM = New frmLogin2()
        FORM.StartPosition = FormStartPosition.CenterScreen
        Select Case FORM.ShowDialog()
            Case DialogResult.OK
                ' After a successful login the user folder is created when it is missing. If it
                ' still does not exist, the rank labels and buttons are not refreshed.
                If Not Directory.Exists(PathTo.UserDir) Then Directory.CreateDirectory(PathTo.UserDir)
                If Not Directory.Exists(PathTo.UserDir) Then
                    ShowError("User_Registered: Can't create '" & PathTo.UserDir & "'!", "")
                    Exit Sub
                End If
            ' Cancel leaves the form as it is. Any other result goes on to refresh the rank labels
            ' and buttons.
            Case DialogResult.Cancel
                Exit Sub
        End Select

        DescForm()
        SetButtons()
    End Sub

    ''' <summary>
    ''' Removes list item Idx, renumbers the remaining items and keeps a nearby row selected.
    ''' IgnoreClick stays on for the whole rebuild.
    ''' </summary>
    Sub UpdateTaskCombo(Idx As Integer)
        If Idx < 0 Then
            ErrBeep()
            Exit Sub
        End If

        IgnoreClick = True
        Try
            ' Get existing list source, if possible
            Dim Source As ArrayList
            ' When the list was never bound, the current items are copied instead, so both cases
            ' are handled the same way below.
            If cboTask.DataSource IsNot Nothing Then
                Source = CType(cboTask.DataSource, ArrayList)
            Else
                ' If source isn't pre-set, copy from Items
                Source = New ArrayList()
                For Each item As Object In cboTask.Items
                    Source.Add(item)
                Next
            End If

            If Idx < 0 OrElse Idx >= Source.Count Then Exit Sub

            ' Remove the item at the index
            Source.RemoveAt(Idx)

            ' Renumber the remaining items
            Dim NewSource As New ArrayList()
            ' Values are renumbered to match positions, because MissingTask uses an item's Value
            ' as its index. For example, removing index 2 from four items turns the old item 3
            ' into Value "2".
            For j As Integer = 0 To Source.Count - 1
                Dim Itm As Object = Source(j)
                If TypeOf Itm Is clsItemMembers Then
                    Dim Mbr As clsItemMembers = CType(Itm, clsItemMembers)
                    NewSource.Add(New clsItemMembers(Mbr.Text, j.ToString))
                Else
                    NewSource.Add(New clsItemMembers(Itm.ToString, j.ToString))
                End If
            Next

            ' BeginUpdate and EndUpdate keep the combo from redrawing at each step of the rebuild.
            cboTask.BeginUpdate()
            Try
                ' Unbind and reset
                cboTask.DataSource = Nothing
                cboTask.Items.Clear()

                ' Reassign the new list
                cboTask.DataSource = NewSource
                cboTask.DisplayMember = "Text"
                cboTask.ValueMember = "Value"

                ' Try to keep same index selected
                If NewSource.Count > 0 Then
                    ' The same position stays selected. When the last item was removed, the new
                    ' last item is selected instead.
                    Dim newIndex = Math.Min(Idx, NewSource.Count - 1)
                    cboTask.SelectedIndex = newIndex
                Else
                    cboTask.SelectedIndex = -1
                End If
            Finally
                cboTask.EndUpdate()
            End Try
            ' Force repaint or Text reevaluation
            cboTask.Refresh()
        Finally
            ' The Finally block resets IgnoreClick even if the rebuild throws, so later user
            ' choices still reach the handler.
            IgnoreClick = False
        End Try
    End Sub

    Sub UpdateTaskComboOld(Idx As Integer)
        If Idx < 0 Then
            ErrBeep()
            Exit Sub
        End If

        IgnoreClick = True

        Dim Source As ArrayList = Nothing
        If cboTask.DataSource IsNot Nothing Then
            Source = CType(cboTask.DataSource, ArrayList)
        Else
            Source = New ArrayList()
            For Each item As Object In cboTask.Items
                Source.Add(item)
            Next
        End If

        Dim NewIdx As Integer
        NewIdx = Math.Max(0, Math.Min(If(Idx < Source.Count - 1, Idx, Idx - 1), Source.Count - 1))

        If Idx > -1 AndAlso Idx < Source.Count Then
            Source.RemoveAt(Idx)

            cboTask.DataSource = Nothing
            cboTask.Items.Clear()

            cboTask.DataSource = Source
            cboTask.DisplayMember = "Text"
            cboTask.ValueMember = "Value"

            If Source.Count > 0 Then
                cboTask.SelectedIndex = CInt(IIf(NewIdx >= 0, NewIdx, 0))
            Else
                cboTask.SelectedIndex = -1
            End If
        End If

        cboTask.Refresh()
        IgnoreClick = False
    End Sub

    Sub InTaskbar()

    End Sub

#End Region

#Region "Run A/ Solver to solve model, B/ ErrMan to reduce the error in current model"

    ''' <summary>
    ''' Solves the current model and reports the outcome through its ByRef arguments. Status is the
    ''' value from GetMinQ, and intResult is the RunBase code, where 0 means success.
    ''' </summary>
    Sub RunSelTask(ByRef Status As Double, ByRef Mess As String, ByRef intResult As Integer)

        Status = 9999999

        Mess = ""
        ' The source list is read only when it is still empty (src.n = 0), and it is closed again
        ' after the run.
        If src.n = 0 Then ReadSources("", "")
        intResult = RunBase(0, Nothing, Nothing, Nothing, 0)
        CloseSources()

        Status = GetMinQ()

        Select Case intResult
            Case 0
                Mess = Msg(1924, -1)    'Dokonceno-Done
                Mess = Mess & "."
                ' A Status of at most 1 is reported as converged. Anything above 1 adds the "did
                ' not converge" message.
                If Status <= 1 Then
                    Mess = Mess & vbNewLine & Msg(1037, -1) & "." & vbNewLine & vbNewLine   'Model converged 
                Else
                    Mess = Mess & vbNewLine & vbNewLine & Msg(800, -1) & " " & Msg(543, -1) & " !" & vbNewLine   'This model did not converged
                End If
                Mess = Mess & "Status = " & Round4(Status) & vbNewLine

            ' For any non-zero code, the message is built from message 775 and the DLL's
            ' description of that code.
            Case Else
                ErrBeep()
                Mess = Msg(775, -1)     'Chyba
                Mess = Mess & vbNewLine & ErrDescDLL(intResult)
        End Select

        KillFile(RF.Res)
        KillFile(RF.Wrn)
        BDT.Solved = False

    End Sub

    ''' <summary>
    ''' Makes sure the model's configuration stores its history on the current server (L_SqlID).
    ''' Returns False when the user refuses the change or writing the configuration fails.
    ''' </summary>
    Function ProperHistory(InitMess As String, Capt As String, BackToHdb As Boolean) As Boolean
        Dim Mess As String
        Dim FileCFG As String
        FileCFG = WRK.Path & WRK.JustName & ".CFG"

        'Load the historical database from the configuration of the model
        Dim Source As String

        ' Reads the model's HISTORY/DTB entry.
        If CFG_From(FileCFG, "HISTORY", "DTB", Source, True) Then
            'tag HIST_TYPOM is homeless
        End If
        If Source <> L_SqlID Then
            ErrBeep()
            ' An empty storage entry is shown to the user as "MS Access".
            Source = IIf(Source = "", "MS Access", Source).ToString

            Mess = InitMess & "The model currently stores its history in """ & Source & """:" & vbNewLine
            If BackToHdb Then
                Mess = Mess & "Update the storage back to """ & L_SqlID & """ ?"
            Else
                Mess = Mess & "Update the storage from """ & Source & """ to """ & L_SqlID & """ ?"
            End If


            ' Refusing the change ends with an information message and a False result, and the
            ' configuration is left as it was.
            If Not AnswerIsYes(Capt + ":", Mess, 2) Then
                Capt = "Model """ & WRK.JustName & """"
                Mess = "Historical database: " & Source & vbNewLine
                Mess = Mess & "Can't continue due to improper historical database."
                MsgBox(Mess, MsgBoxStyle.OkOnly + MsgBoxStyle.Information, Capt + ":")
                ProperHistory = False
                Exit Function
            End If
            ' The new server is written as HISTORY/DTB. If the write fails, False is returned
            ' without any message.
            If Not CFG_To(FileCFG, "HISTORY", "DTB", L_SqlID) Then
                ProperHistory = False
                Exit Function
            End If

        End If

        ProperHistory = True
    End Function

    ''' <summary>
    ''' Rebuilds "folder\name.BDT" from the text of a list row, as MissingTask does. Rows no longer
    ''' than the name column plus two characters give "".
    ''' </summary>
    Function ObnovNazevUlohy(ByRef cboTask As ComboBox, rowIdx As Integer, Optional ByRef MaxLen0 As Integer = -1) As String
        Dim ActItm As String
        ActItm = CType(cboTask.Items(rowIdx), clsItemMembers).Text
        If ActItm.Length <= L_MaxLen(0) + 2 Then Return ""

        Dim Pom, Desc, Path As String

        'A/ takes away the name of model from that row of list
        'B/ adds always new path into row of equal list
        Pom = ActItm.Substring(L_MaxLen(0) + 1).Trim() & "\"
        Desc = ActItm.Substring(0, L_MaxLen(0)).Trim() & ".BDT"
        Path = Pom

        Return (Path & Desc)

    End Function

    ''' <summary>
    ''' Builds the fixed-width text of row i, L_FullLen characters long. The name starts at column
    ''' 1, and when MaxLen0 &gt; -1 the path starts at column L_MaxLen(0)+2.
    ''' </summary>
    Function SlozRadekKomba(ByRef TaskID(,) As String, i As Integer, Optional ByRef MaxLen0 As Integer = -1) As String
        Dim Dlz As Integer
        Dim Txt As String

        ' A negative row index, such as a failed GetRowIdx lookup, gives "", which matches no list
        ' item.
        If i < 0 Then Return ""

        Dlz = L_FullLen

        Txt = Space(Dlz)
        Mid(Txt, 1) = TaskID(i, 0)

        If MaxLen0 > -1 Then
            Dim now0 As Integer = L_FullLen - (L_MaxLen(0) + 2) 'rezerva
            Dim now1 As Integer = L_MaxLen(0) + 2            'začátek
            ' The path is cut to the smallest of the measured cap, its own length and the space
            ' left. For example, with L_FullLen = 123 and L_MaxLen(0) = 6, the path starts at
            ' column 8, and a 140-character path with a cap of 140 is cut to 115 characters.
            Dim nowN As Integer = GetMin({L_MaxLen(2), TaskID(i, 2).Length, now0})
            Mid(Txt, now1) = TaskID(i, 2).Substring(0, nowN)
        End If

        SlozRadekKomba = Txt

    End Function

    ''' <summary>
    ''' Brings a newly opened model into the type history. It solves the model, analyses its errors,
    ''' lets frmElim act on them, stores an "original" record, and then rebuilds and reselects the
    ''' list.
    ''' </summary>
    Sub ProcessNewModel(Optional ByRef MaxLen0 As Integer = -1)

        Dim GErrResult As Integer

        Dim BilSlo As Boolean
        ' Both flags are derived from counts in BDT and passed to SetAutoRunParams as 1 or 0.
        BilSlo = (BDT.C.n > 1)

        Dim BilTep As Boolean
        BilTep = (BDT.nEnS + BDT.HNode.n + BDT.Exch.n > 0)
        SetAutoRunParams(BDT.Vari.ID, CInt(IIf(BilSlo, 1, 0)), CInt(IIf(BilTep, 1, 0)))

        Dim Capt As String
        Dim InitMess As String

        InitMess = "Model """ & WRK.JustName & """" & vbNewLine
        InitMess = InitMess & "Path """ & WRK.Path & """" & vbNewLine & vbNewLine
        Capt = lblTitle.Text

        ' The history storage is checked before solving, so a refusal stops everything before the
        ' run.
        If Not ProperHistory(InitMess, Capt, False) Then Exit Sub

        Dim Mess As String
        Dim Status As Double

        Dim JustName As String
        Dim OldTarget As String

        Mess = ""
        JustName = WRK.JustName
        ' The export target and the three G_No* flags are saved, changed for this run, and
        ' restored right after it. The run therefore does no export and no history writing, but
        ' does import.
        OldTarget = BDT.ExpTarget
        BDT.ExpTarget = ""

        Dim RunItem(2) As Boolean
        RunItem(0) = G_NoExport
        RunItem(1) = G_NoHistory
        RunItem(2) = G_NoImport

        G_NoExport = True
        G_NoHistory = True
        G_NoImport = False

        Dim intResult As Integer
        RunSelTask(Status, Mess, intResult)

        G_NoExport = RunItem(0)
        G_NoHistory = RunItem(1)
        G_NoImport = RunItem(2)

        BDT.ExpTarget = OldTarget

        Capt = GetTaskCapt(False, True)

        ' A failed run stops with a message. A run that did not converge (Status above 1) stops
        ' unless the user chooses to go on.
        Select Case intResult
            Case 0
                If Status > 1 Then
                    ErrBeep()
                    Mess = Mess & vbNewLine & vbNewLine & Msg(162, -1)
                    If Not AnswerIsYes(Capt & ":", Mess, 2) Then Exit Sub
                End If
            Case Else
                ErrBeep()
                Mess = Mess & vbNewLine & vbNewLine & Msg(422, -1)
                MsgBox(Mess, MsgBoxStyle.Critical, Capt)
                Exit Sub
        End Select

        ' The analysis works on BDT_Anal loaded into BDT. The global BDT, BDT_Solv and SLV are
        ' saved as clones beforehand and restored right after AnalGErr.
        Dim BDT1 As TypeBDT
        Dim SLV1 As TypeSLV
        Dim BDT2 As TypeBDT
        'CloneObj keeps the saved copies independent of the global structures
        BDT1 = CType(CloneObj(BDT), TypeBDT)
        BDT2 = CType(CloneObj(BDT_Solv), TypeBDT)
        SLV1 = CType(CloneObj(SLV), TypeSLV)

        BDT = CType(CloneObj(BDT_Anal), TypeBDT)
        ' The ratio for the analysis is taken from G_SRatioBene through Val.
        SLV.SRatio = Val(G_SRatioBene)
        GErrResult = AnalGErr(RF.GER, Grid2D)

        BDT = CType(CloneObj(BDT1), TypeBDT)
        BDT_Solv = CType(CloneObj(BDT2), TypeBDT)
        SLV = CType(CloneObj(SLV1), TypeSLV)

        ' When AnalGErr leaves Grid2D without a table, there is no error to reduce.
        If Grid2D(0, 0) = "" Then
            'the analysis has not created the error table
            Dim HasTpChanges As Boolean
            Dim Grd2D(-1, -1) As String
            HasTpChanges = HasTaskTypeChanges(Grd2D)

            Mess = "Model """ & WRK.JustName & """:" & vbNewLine & vbNewLine
            Mess = Mess & Msg(1037, 0) & ":" & vbNewLine 'Model converged
            Mess = Mess & "Status = " & Round4(Status) & vbNewLine & vbNewLine

            ' With no type changes either, only message 1507 is shown. Otherwise the user may open
            ' frmEditTp in "GEE" mode on the model file, and the task is saved when that form
            ' returns OK.
            If Not HasTpChanges Then
                Mess = Mess & Msg(1507, 0)
                MsgBox(Mess, MsgBoxStyle.Exclamation, lblTitle.Text & ":")
                Exit Sub
            Else
                Mess = Mess & Msg(162, -1)
                If AnswerIsYes(GetTaskCapt(False, False), Mess, 1) Then
                    Dim OldFile As String
                    OldFile = (UCase(Trim(WRK.Path & WRK.JustName & WRK.Ext)))
                    ParAC.Ac = "GEE"
                    ParAC.Task = OldFile
                    Dim FORM As frmEditTp
                    FORM = New frmEditTp()
                    If FORM.ShowDialog() = DialogResult.OK Then Task_Save()
                End If
                Exit Sub
            End If

        End If

        ' frmElim works on the error table, and the model is then entered into the history.
        Dim EFL As frmElim
        EFL = New frmElim()
        EFL.ShowDialog()
        ' The model is entered in the type history with its original types, as frmElim enters it before a first change:
        ' the task is loaded again, now with its storage on the history server.
        Task_Load()
        SaveHist5Rec(Now, "original", "original", 0)

        ' The list is rebuilt from the server, so the model just added appears in it.
        ReDim L_Task(0, 0)
        TasksHavingHistory(L_SqlID, L_Task)

        FillTaskCombo(cboTask, L_Task, MaxLen0)
        FillHeader(MaxLen0, lblHeader)

        ' WRK.JustName is restored because FillTaskCombo cleared it.
        WRK.JustName = JustName

        'selecting row of the list according to WRK.JustName
        Dim RowIdx As Integer
        ' The model's row in L_Task is found by name. A missing row is signalled with a beep.
        RowIdx = GetRowIdx(0, WRK.JustName, L_Task, 0)
        If RowIdx < 0 Then
            ErrBeep()
        End If

        IgnoreClick = True
        ' The row text is rebuilt with SlozRadekKomba and matched exactly against the list, under
        ' IgnoreClick so that selecting it does not run the model again.
        cboTask.SelectedIndex = cboTask.FindStringExact(SlozRadekKomba(L_Task, RowIdx, MaxLen0))
        IgnoreClick = False

    End Sub

    ''' <summary>
    ''' Runs ErrMan on the model chosen in the list, with export and history off and import on. It
    ''' depends on MissingTask having set FileBDT just before.
    ''' </summary>
    Sub ProcessOldModel()

        ParAC.NoExport = True
        ParAC.NoHistory = True
        ParAC.NoImport = False
        RunErrMan(FileBDT)

    End Sub

#End Region

End Class
End Namespace
