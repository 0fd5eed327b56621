' Lets the user choose a scenario task (a .BDT file), a database and a variant, and then runs the
' calculation window frmWIQ3 while two status panels show its progress. On load it takes copies of
' the global BDT and GUI and restores them on close. It then takes the last task from the
' RECON.WIQ list in the CONF folder, or asks for one up to three times. UpdateForm builds the
' .BDT, .CFG and @W.ACCDB paths from WRK, reloads the task and fills the labels, and SetButtons
' enables the buttons by USR.Rank. A load failure is stored in Problem, and frmWIQ_Activated
' reports it and closes the form.
Imports System.IO


Namespace Torlafen.Net
Public Class frmWIQ

    ''' <summary>
    ''' Database ID chosen in cmdData_Click or read from the task's CFG by UpdateForm. Its label
    ''' shows it as "ID  [desc]", and imgCalc_Click passes it to CFG_ToWiq.
    ''' </summary>
    Dim DtbID As String             ' 19-10-2022
    ''' <summary>
    ''' Variant ID as text. UpdateForm empties it for each new task, and SetButtons treats the value
    ''' "0" as no variant.
    ''' </summary>
    Dim VariID As String
    Dim FileCFG As String
    Dim WiqACCDB As String
    Dim WiqMDB As String
    Dim FileBDT As String
    ''' <summary>
    ''' Full path of RECON.WIQ, a list with one task path per line and the most recent first.
    ''' </summary>
    Dim ConfWIQ As String
    Dim TaskOK As Boolean
    ''' <summary>
    ''' Holds an error message when the task could not be loaded. UpdateForm clears it once a load
    ''' succeeds.
    ''' </summary>
    Dim Problem As String
    Dim Vari2D(,) As String
    Dim Vari() As String
    Dim Targ2D(,) As String
    ''' <summary>
    ''' True when VariantsArray returned a non-empty first cell. cmdVari is enabled only while it is
    ''' set.
    ''' </summary>
    Dim L_MoreVariants As Boolean

    ''' <summary>
    ''' Copies taken on load so that frmWIQ_Closed can put back the global BDT and GUI as they were
    ''' before this form changed them.
    ''' </summary>
    Dim BDT_Old As TypeBDT ' 10-07-2024
    Dim GUI_Old As TypeGUI

    Private Const L_DocName As String = "WIQ.pdf"
    ''' <summary>
    ''' Rebuilt on every ValueUpdated event from frmWIQ3.
    ''' </summary>
    Dim mySchedule As New ScheduleInfo()
    Dim myScheduleList As New List(Of ScheduleInfo)

    ''' <summary>
    ''' Kept as a field so that the ValueUpdated handler can be removed and the child disposed once
    ''' its dialog has closed.
    ''' </summary>
    Dim ChildFrmWIQ3 As frmWIQ3


    Private Sub frmWIQ_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Carichiamo l'ambiente di lavoro produttivo ..
        '------------------------------------------------------------------------------------------------------------

        ' 10-07-2024 储存旧的BDT和GUI
        Problem = ""
        ' Copied before anything in this form can change BDT or GUI.
        BDT_Old = CloneObj(BDT)
        GUI_Old = CloneObj(GUI)
        ' 15-07-2024 כרגע ייתכן ש-PathTo.App השתנה 
        '            הוא מכוון לכרטיסיה RECON ולא לכרטיסיה WIQ, לכן יש לשחזר את הנתיב של WIQ
        G_CurForm = Me ' 20-07-2024 
        ' Falls back to the executable's folder, passed through UCase and SlashAddition, when no
        ' application path was set.
        If PathTo.App = "" Then
            PathTo.App = SlashAddition(UCase(My.Application.Info.DirectoryPath))
        End If
        ' Called only after PathTo.App has a value.
        DerivePaths()

        lblTask.Text = ""
        lblData.Text = ""
        lblVari.Text = ""
        WiqACCDB = ""
        FileBDT = ""
        FileCFG = ""
        TaskOK = False
        If PathTo.Conf = "" Then PathTo.Conf = PathTo.App & "CONF\"
        ConfWIQ = PathTo.Conf & "RECON.WIQ"
        ' Without a current task, the first line of RECON.WIQ (the most recent task) is split into
        ' folder, name and extension in WRK.
        If WRK.JustName = "" Then ' 之前设置的变量通过调用RECON保存到文件中了，所有在这里我们从文件中加载这些变量即可

            ' 10-07-2024 這些訊息來自RECON及其卡片
            LoadFromConfWIQ(ConfWIQ, FileBDT) ' 读取FileBDT
            WRK.Path = BasePath(FileBDT)         '  到底是路径
            WRK.Path = UCase(SlashAddition(WRK.Path))
            WRK.JustName = BaseName(FileBDT)     '  到底是名称
            WRK.Ext = BaseExt(FileBDT)           '  到底是扩展名

        End If

        ' Offers the task picker at most three times and stops as soon as WRK.JustName is set. If
        ' it is still empty after three tries, the form unloads.
        For iTry = 1 To 3
            If WRK.JustName = "" Then SelectTask()
            If WRK.JustName <> "" Then Exit For ' 要么exit ， 要么再试三次
        Next

        If WRK.JustName = "" Then
            Call UnloadForm(Me)
        Else

            ' The progress bar stays hidden until a calculation starts.
            sbrHelp.Visible = False
            DescForm()      '    中文：用户描述
            UpdateForm()    '    中文：更新窗体
            imgRegister.Visible = (USR.Rank <> "7")    '  中文：了解rank

        End If

    End Sub

    Private Sub frmWIQ_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated
        ' An empty Problem means the task loaded, so only the panels are laid out again. Otherwise
        ' the form hides, shows the message, unloads and returns Cancel.
        If Problem = "" Then
            frmWIQ_Resize(Nothing, Nothing)
        Else
            Dim myProblem As String
            myProblem = Problem
            Me.Hide()
            Call ShowError(myProblem, Me.Text & ":")
            Call UnloadForm(Me)

            DialogResult = DialogResult.Cancel
        End If

    End Sub

    Private Sub frmWIQ_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Dim tmpSize As Integer

        ' Splits the width left beside ToolStrip1 equally with integer division, e.g. a client
        ' width of 1001 and a toolstrip width of 201 give 400 to each panel.
        tmpSize = (Me.ClientSize.Width - ToolStrip1.Width) \ 2
        Panels1.Width = tmpSize ' 平分两个区域
        Panels2.Width = tmpSize

    End Sub

    Private Sub frmWIQ_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        ' 10-07-2024 這些訊息來自VARI ??? UPDATE ??? 
        BDT = CloneObj(BDT_Old) ' 将BDT重置为旧值
        BDT_Start = CloneObj(BDT_Init)
        GUI = CloneObj(GUI_Old)
        Dim MainApp As String = UCase(My.Application.Info.AssemblyName)
        MainApp = Path.GetFileNameWithoutExtension(MainApp)

        ' Only when the running assembly's name contains WIQ does closing this form also stop and
        ' end the application.
        If InStr(MainApp, "WIQ") > 0 Then
            Call App_Stop()
            App_End()
        End If
    End Sub

    Private Sub cmdClose_Click(sender As Object, e As EventArgs) Handles cmdClose.Click
        Call UnloadForm(Me)
    End Sub

    Private Sub cmdHelp_Click(sender As Object, e As EventArgs) Handles cmdHelp.Click
        Dim L_YN As Boolean = True

        Call CursorWait2Current()
        ' Opens WIQ.pdf from PathTo.Docs with the system's default handler, or beeps and warns
        ' when the file is absent.
        If FilePresent(PathTo.Docs & L_DocName) Then
            Dim L_FileName As String = PathTo.Docs & L_DocName
            System.Diagnostics.Process.Start(L_FileName)
        Else
            Call ErrBeep()
            MsgBox("Document """ & L_DocName & """ not found!", MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton1, Me.Text)
        End If
        Call CursorDefault2Current()
    End Sub
    Private Sub cmdAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAbout.Click
        Dim ChildForm As New frmWAbout
        Dim result As DialogResult
        result = ChildForm.ShowDialog()

    End Sub
    Public Sub UpdateStatus(ByVal [text] As String)
        ' A call from a non-UI thread is re-sent through Invoke so that Panels1 is only touched on
        ' the form's thread.
        If Me.InvokeRequired Then
            Me.Invoke(New Action(Of String)(AddressOf UpdateStatus), text)
        Else
            Panels1.Text = text
        End If
    End Sub

    ' Calculations
    '---------------------------------------------------------------------------------------------------------------------------------------------
    Private Sub imgCalc_Click(sender As Object, e As EventArgs) Handles imgCalc.Click

        ' The checks run in the order task, variant, data, and each shows its own message. The
        ' calculation stops at the first one that fails.
        If MissingTask() Then Exit Sub
        If MissingVari() Then Exit Sub
        If MissingData() Then Exit Sub

        ' Writes the database and variant choices into the task's CFG and then reads the task
        ' configuration back. If either step fails, it only beeps and nothing runs.
        If Not CFG_ToWiq(FileCFG, DtbID, VariID) Then
            Call ErrBeep()
        ElseIf Not TaskCFG_From(FileCFG) Then
            Call ErrBeep()
        Else

            ' Moves this task to the head of RECON.WIQ, so the next load of the form starts from
            ' it.
            Call SaveToConfWIQ(ConfWIQ, FileBDT)
            Call SetButtons()

            Call CursorWait2Current()
            Application.DoEvents()
            Panels1.Text = "Preparing data..."
            Panels2.Text = ""

            sbrHelp.Visible = True ' RECON hasn't it
            sbrHelp.Refresh()
            ChildFrmWIQ3 = New frmWIQ3()
            ' The handler is attached before the modal dialog opens so that its progress messages
            ' reach Panels1 and Panels2 while it runs.
            AddHandler ChildFrmWIQ3.ValueUpdated, AddressOf ChildFrmWIQ3_ValueUpdated
            ChildFrmWIQ3.ShowDialog()
            ' After Cancel the progress bar stays visible; any other result hides it.
            If ChildFrmWIQ3.DialogResult = DialogResult.Cancel Then

            Else
                sbrHelp.Visible = False

            End If

            RemoveHandler ChildFrmWIQ3.ValueUpdated, AddressOf ChildFrmWIQ3_ValueUpdated
            ChildFrmWIQ3.Dispose()

            ' Makes this form current again now that the child has closed.
            G_CurForm = Me '  set current here

            Panels1.Text = ""
            Panels2.Text = ""
            sbrHelp.Refresh()
            Call CursorDefault2Current()
        End If

    End Sub

    Private Sub imgRegister_Click(sender As Object, e As EventArgs) Handles imgRegister.Click
        Dim ChildForm As New frmLogin2
        Dim result As DialogResult

        result = ChildForm.ShowDialog()
        ' Cancel beeps and leaves the form as it is. Any other result refreshes the user labels
        ' and buttons, since the rank may have changed.
        Select Case result
            Case DialogResult.OK
            Case DialogResult.Cancel
                Call ErrBeep()
                Exit Sub
        End Select
        Call DescForm()
        Call SetButtons()
    End Sub

    Private Sub cmdInputs_Click(sender As Object, e As EventArgs) Handles cmdInputs.Click

        Try
            Dim L_Title As String = "Table of inputs"

            ' The input table opens only when MissingTask passes. Any exception is shown after the
            ' current Problem text.
            If MissingTask() Then Exit Sub

            Dim ChildForm As New frmWIQ1
            Dim result As DialogResult

            result = ChildForm.ShowDialog()
        Catch ex As Exception
            Call ErrBeep()
            MsgBox(Problem & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try

    End Sub

    Private Sub cmdOutputs_Click(sender As Object, e As EventArgs) Handles cmdOutputs.Click

        Try
            Dim L_Title As String = "Table of outputs"

            If MissingTask() Then Exit Sub

            Dim ChildForm As New frmWIQ2
            Dim result As DialogResult

            result = ChildForm.ShowDialog()
        Catch ex As Exception
            Call ErrBeep()
            MsgBox(Problem & vbCrLf & ex.Message, MsgBoxStyle.Critical, Me.Text)
        End Try

    End Sub

    Private Sub cmdTask_Click(sender As Object, e As EventArgs) Handles cmdTask.Click
        ' SEL is shared with frmSelec, so it is saved here and restored at the end whatever the
        ' dialog returns.
        Dim SelOld As TypeSel = CloneObj(SEL)

        SEL.DstTP = "WIQ"
        If PathTo.Conf = "" Then PathTo.Conf = PathTo.App & "CONF\"
        ' Preselects the current task's path when one is loaded.
        If WRK.JustName <> "" Then SEL.SelID = FileBDT
        Dim ChildForm As New frmSelec
        Select Case ChildForm.ShowDialog()
            Case DialogResult.OK
                ' On OK, SEL.SelID holds the chosen task path. It is split into WRK in the same
                ' way as on load, and then UpdateForm reloads everything.
                FileBDT = SEL.SelID
                WRK.Path = BasePath(FileBDT)
                WRK.Path = UCase(SlashAddition(WRK.Path))
                WRK.JustName = BaseName(FileBDT)
                WRK.Ext = BaseExt(FileBDT)

                Call UpdateForm() ' What if scenario (table)
        End Select
        SEL = CloneObj(SelOld)
    End Sub
    Private Sub cmdAllTask_Click(sender As Object, e As EventArgs) Handles cmdAllTask.Click
        'All list info
        Call SelectTask()

    End Sub

    Private Sub cmdData_Click(sender As Object, e As EventArgs) Handles cmdData.Click
        Dim SelOld As TypeSel = CloneObj(SEL)

        SEL.DstTP = "SQL-"
        ' Takes the first space-separated piece of the label (the ID in "ID  [desc]") as the
        ' preselection.
        Call LineSplitting(lblData.Text, " ", SEL.SelID, "")
        Dim ChildForm As New frmSelec
        Select Case ChildForm.ShowDialog()
            Case DialogResult.OK
                Call ReduceMultispaces(SEL.SelDesc)
                DtbID = SEL.SelID
                lblData.Text = DtbID & "  [" & SEL.SelDesc & "]"
                ' The label is updated before the ID is written under WIQ/DTB in the CFG, so a
                ' failed write only beeps.
                If Not CFG_To(FileCFG, "WIQ", "DTB", DtbID) Then Call ErrBeep()
        End Select

        SEL = CloneObj(SelOld)
    End Sub

    Private Sub cmdVari_Click(sender As Object, e As EventArgs) Handles cmdVari.Click
        ' Le Varianti
        '----------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim VariID As Integer
        Dim ChildForm As frmSelec
        Dim SelOld As TypeSel
        Dim newData As String

        ' Without a loaded task, there is no CFG to write the variant into.
        If WRK.JustName = "" Then
            Call ErrBeep()
            Exit Sub
        End If

        SelOld = CloneObj(SEL)
        SEL.DstTP = "VARI0"
        SEL.SelID = Trim(Me.VariID)
        ChildForm = New frmSelec

        Select Case ChildForm.ShowDialog()

            Case DialogResult.OK
                Me.VariID = SEL.SelID
                If Not CFG_To(FileCFG, "WIQ", "VARI", Me.VariID) Then
                    Call ErrBeep()
                End If

                ' Val turns the chosen ID into a number, e.g. "3" becomes 3 and non-numeric text
                ' becomes 0.
                VariID = CType(Val(SEL.SelID), Integer)
                newData = SEL.SelID & "  [" & SEL.SelDesc & "]"
                ' For a positive ID with no description from the selector, ReadVariParams supplies
                ' one. If that is empty as well, the label shows the bare ID.
                If VariID > 0 And SEL.SelDesc = "" Then
                    Dim VariDesc As String = ""
                    Dim Kind As Integer
                    Call ReadVariParams(VariID, VariDesc, Kind)

                    newData = SEL.SelID

                    If VariDesc <> "" Then
                        newData = SEL.SelID & "  [" & VariDesc & "]"
                    End If

                End If
                lblVari.Text = newData

        End Select

        SEL = CloneObj(SelOld)
    End Sub

    Public Sub DescForm()
        ' Utente e membro di Ateneo
        '----------------------------------------------------------------------------------------------------------------------------------------------------------------
        lblUserName.Text = USR.ID
        If USR.Rank = "7" Then
            lblRank.Text = "Full"
        Else
            lblRank.Text = "Limited"
        End If

        Call SetTooltipText(imgRegister, "Click to register", True)
    End Sub

    Public Sub SetButtons()
        ' Defines the status of buttons
        '----------------------------------------------------------------------------------------------------------------------------------------------------------------
        cmdTask.Enabled = FilePresent(ConfWIQ)
        ' Here VariID is the string field, so the kind label shows only when a variant is set and
        ' it is not "0".
        lblKind.Visible = (lblVari.Text) <> "" And VariID <> "0"
        ' Rank "7" unlocks the selection and table buttons. The variant button also needs more
        ' than one variant available.
        Dim L_YN As Boolean = (USR.Rank = "7")

        cmdAllTask.Enabled = L_YN
        cmdData.Enabled = L_YN
        cmdVari.Enabled = L_YN And L_MoreVariants
        cmdInputs.Enabled = L_YN
        cmdOutputs.Enabled = L_YN

    End Sub

    ''' <summary>
    ''' Returns True after showing a message when the task label is empty or FileBDT does not exist.
    ''' Returns False when both are present.
    ''' </summary>
    Public Function MissingTask() As Boolean
        ' Check if model has been set for calculations
        '----------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim L_YN As Boolean = True

        If lblTask.Text = "" Then
            Call ErrBeep()
            MsgBox(Msg(56, -1), MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton1, lblTitle.Text & ":")
        ElseIf Not FilePresent(FileBDT) Then
            Call ErrBeep()
            MsgBox(Msg(57, -1), MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton1, lblTitle.Text & ":")
        Else
            L_YN = False
        End If
        MissingTask = L_YN
    End Function

    Public Function MissingVari() As Boolean
        ' Verifichiamo se è stata impostata la Variante
        '----------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim L_V_ACCDB As String = WRK.Path & WRK.JustName & "@V.ACCDB"
        Dim L_YN As Boolean = True

        If lblVari.Text = "" Then
            Call ErrBeep()
            MsgBox(Msg(56, -1), MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton1, lblTitle.Text & ":")
        ElseIf Not FilePresent(WiqACCDB) AndAlso Not FilePresent(L_V_ACCDB) Then
            Call ErrBeep()
            MsgBox(Msg(57, -1), MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton1, lblTitle.Text & ":")
        Else
            L_YN = False
        End If
        MissingVari = L_YN

    End Function

    ''' <summary>
    ''' Checks only that a database label is present, not that the database exists.
    ''' </summary>
    Public Function MissingData() As Boolean
        ' Verifichiamo se sono stati definiti i dati
        '----------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim L_YN As Boolean = True

        If lblData.Text = "" Then
            Call ErrBeep()
            MsgBox("Missing name of database", MsgBoxStyle.Exclamation + MsgBoxStyle.DefaultButton1, lblTitle.Text & ":")
        Else
            L_YN = False
        End If
        MissingData = L_YN

    End Function

    Public Sub SelectTask()
        ' WIQ works on BDT scenarios with preselected VARIX
        '----------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim Scenario As Boolean

        ' Opens a .BDT file picker that starts at WRK.Path. The form is refreshed only when the
        ' picker returns True and WRK.JustName is non-empty.
        Scenario = IsFileSelectedExt(Msg(31, -1), Msg(33, -1), "", WRK.Path, ".BDT", "", Nothing)
        If Scenario Then
            If WRK.JustName <> "" Then UpdateForm() ' What if scenario (table)
        End If

    End Sub

    ''' <summary>
    ''' Shows the chosen scenario WRK: loads its task as BDT_Start, reads its what-if database
    ''' and variant from the task's .CFG and sets labels and buttons. A task that can't be loaded
    ''' is reported through Problem (frmWIQ_Activated).
    ''' </summary>
    Public Sub UpdateForm()
        Call CursorWait2Current()
        FileBDT = WRK.Path & WRK.JustName & ".BDT"
        FileCFG = WRK.Path & WRK.JustName & ".CFG"
        WiqACCDB = WRK.Path & WRK.JustName & "@W.ACCDB"
        ' Cleared first so that values from the previous task do not survive when the new CFG
        ' lacks them.
        lblTask.Text = "" : lblData.Text = "" : lblVari.Text = ""
        DtbID = "" : VariID = ""
        TaskOK = Task_Load()
        If Not TaskOK Then
            Problem = Msg(57, -1) & vbCrLf & FileBDT
        Else
            Problem = ""
            ' BDT_Start keeps a copy of the freshly loaded BDT.
            BDT_Start = CloneObj(BDT)
            lblTask.Text = WRK.JustName & "  [" & BDT.Desc & "]"
            If CFG_FromWiq(FileCFG, DtbID, VariID) Then
                If DtbID <> "" Then lblData.Text = DtbID
                If VariID <> "" Then
                    Dim VariDesc As String = "", Kind As Integer
                    ' A description is looked up only for an ID whose numeric value is positive.
                    If Val(VariID) > 0 Then ReadVariParams(CInt(Val(VariID)), VariDesc, Kind)
                    lblVari.Text = VariID & If(VariDesc <> "", "  [" & VariDesc & "]", "")
                End If
            End If
            ' Starts as an empty two-dimensional array, so Length is 0 if VariantsArray adds
            ' nothing.
            Dim Vari2DAll(,) As String = New String(-1, -1) {}
            VariantsArray(Vari2DAll)
            L_MoreVariants = Vari2DAll.Length > 0 AndAlso Vari2DAll(0, 0) <> ""
        End If
        Call DescForm()
        Call SetButtons()
        Call CursorDefault2Current()
    End Sub

    ''' <summary>
    ''' Keeps RECON.WIQ as a most-recent-first list with FileBDT on the first line.
    ''' </summary>
    Public Sub SaveToConfWIQ(ConfWIQ As String, FileBDT As String)
        Dim ConfNew() As String = {}
        Dim vCfg() As String = {}
        Dim idx1, idx2 As Integer


        If Not FilePresent(ConfWIQ) Then
            AppendToFile(ConfWIQ, FileBDT)
        Else
            FileReading(ConfWIQ, vCfg)
            idx1 = -1

            ' Compacts the list in place so that only paths whose files still exist remain. idx1
            ' ends as the last kept index, or -1 when none are kept.
            For i = 0 To UBound(vCfg)
                If FilePresent(vCfg(i)) Then
                    idx1 = idx1 + 1
                    vCfg(idx1) = vCfg(i)
                End If
            Next

            ' Verifichiamo se ci sono file vuoti
            '---------------------------------------------------------------------------------------------------------------------------------------------------------------
            If idx1 = UBound(vCfg) Then
                'Ok nulla da fare
            ElseIf idx1 > -1 Then
                ' When some entries were dropped, the shortened list is written back.
                ReDim Preserve vCfg(idx1)
                FileWriting(ConfWIQ, vCfg)
            Else
                ' When no listed file exists any more, FileBDT is appended and the method returns.
                AppendToFile(ConfWIQ, FileBDT)
                Exit Sub
            End If

            ' Position of FileBDT among the surviving entries. It is skipped below so the path is
            ' not listed twice.
            idx2 = GetVectorIdx(0, FileBDT, vCfg)

            ' Eliminiamo tutto
            '---------------------------------------------------------------------------------------------------------------------------------------------------------------
            Call KillFile(ConfWIQ)
            Call AppendToFile(ConfWIQ, FileBDT)

            ' Rebuilds the file as FileBDT followed by the surviving entries at indexes 0 to 4.
            ' For example, survivors A,B,C,D,E,F with FileBDT=C give C,A,B,D,E. An empty list
            ' leaves only FileBDT.
            For i = 0 To GetMin(4, UBound(vCfg))
                If i <> idx2 Then
                    AppendToFile(ConfWIQ, vCfg(i))
                End If
            Next

        End If

    End Sub


    Public Sub LoadFromConfWIQ(ConfWIQ As String, ByRef FileBDT As String)
        ' serve per DB, WIQ in formato SQL
        ' ModuleData 1 e 2 dovranno usarla
        '---------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim vCfg() As String = {}

        ' The first line is the most recent task written by SaveToConfWIQ.
        FileReading(ConfWIQ, vCfg)
        FileBDT = vCfg(0)

    End Sub


    ''' <summary>
    ''' Returns every line of the list, not just the first.
    ''' </summary>
    Public Sub LoadWholeConfWIQ(ConfWIQ As String, ByRef strLine() As String)
        ' serve per BDT
        FileReading(ConfWIQ, strLine)
    End Sub

    Private Sub ChildFrmWIQ3_ValueUpdated(ByVal sender As Object, ByVal e As ValueUpdatedEventArgs)
        ' 处理接收到的值，并更新形式或执行其他操作
        mySchedule = New ScheduleInfo()
        mySchedule.Name = e.Schedule.Name
        mySchedule.Index = e.Schedule.Index
        mySchedule.ForeColor = e.Schedule.ForeColor
        ' Index 1 goes to Panels1 and index 2 to Panels2. Any other index only beeps.
        Select Case mySchedule.Index
            Case 1
                Panels1.Text = mySchedule.Name
                Panels1.ForeColor = mySchedule.ForeColor

            Case 2
                Panels2.Text = mySchedule.Name
                Panels2.ForeColor = mySchedule.ForeColor
            Case Else
                Call ErrBeep()
        End Select
        ' Refreshing here makes the message appear while the modal calculation dialog is still
        ' running.
        sbrHelp.Refresh()

    End Sub
End Class
End Namespace
