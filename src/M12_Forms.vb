' Wraps the program's modal dialogs, message boxes and file pickers behind small Boolean helpers.
' Most helpers fill a shared global record (CRTF, PAR, TM, SEL or WRK) just before calling
' ShowDialog, the form reads and updates that record, and the helper turns the dialog result into
' True or False. The file and folder helpers first settle a starting directory and a wildcard
' pattern, then on success split the chosen path into WRK.Path, WRK.JustName and WRK.Ext; the
' extended variants also reset and set WRK.PressedOK and WRK.Checked. Other routines compute the
' working mode from the user's rank, delete tasks and histories after a confirmation, walk the
' user through chained unit selections, set window z-order and refill the recent-task menu.
' Because the records are global, each one must be filled right before its form opens and read
' right after it closes.
Option Strict Off
Option Explicit On

Imports FileDialogExtenders
Imports Torlafen.Net.CustomControls

Namespace Torlafen.Net
Module M12_Forms

        ''' <summary>
        ''' Shows the text browser for an existing file only; a missing file returns quietly. The
        ''' path goes to frmBrow through the global G_BrowFile, which is assigned before the form is
        ''' created, and the dialog result is not used.
        ''' </summary>
        Public Sub BrowseText(ByVal TheFile As String)
            If Not FilePresent(TheFile) Then Exit Sub
            G_BrowFile = TheFile
            Dim formBrow As New frmBrow
            Dim DialogResult As System.Windows.Forms.DialogResult = formBrow.ShowDialog()
        End Sub
        ''' <summary>
        ''' Puts the message straight into the form's Label1 before showing it modally; the caller
        ''' gets no result back.
        ''' </summary>
        Public Sub ShowMsgBox(ByVal InfoMess As String)
            Dim formMsgBox As New frmMsgBox
            formMsgBox.Label1.Text = InfoMess
            Dim DialogResult As System.Windows.Forms.DialogResult = formMsgBox.ShowDialog
        End Sub
        ''' <summary>
        ''' Prepares CRTF for the shared name dialog and returns True only when frmName closes with
        ''' OK. The type code selects the captions and a suggested free name, and CodeIdx is the
        ''' position a new item would take, one past the current count. Example: with BDT.Node.n =
        ''' 4, type "N" gives CodeIdx 5 and GetFreeName("N", BDT.Node.ID, 5) supplies the proposal.
        ''' "D", "HD" and "VARI" start with an empty name, and "HD" and "VARI" leave CodeIdx at 0.
        ''' An unknown code beeps and returns False without opening the form.
        ''' </summary>
        Public Function IsNameOK(ByVal TypeOfVar As String, Optional ByVal Index As Integer = -1, Optional ByVal TheName As String = "") As Boolean
            Dim TheValue As String
            Dim CodeIdx As Integer
            ' MaxLen must be set before the captions are built, because VratMaxZnaky turns it into
            ' the length hint held in slot 2.
            CRTF.MaxLen = GetMaxLength(TypeOfVar)
            ' ReDim without Preserve discards the previous captions and leaves five slots, 0 to 4.
            ' This method never fills slot 3, while IsNewNamePrepared puts its length hint there,
            ' so the two helpers use the slots differently.
            ReDim CRTF.Capt(4)
            CRTF.Capt(4) = ""
            ' UCase makes the type code case-insensitive here; the same upper-cased code is stored
            ' in CRTF.VarTP further down.
            Select Case UCase(TypeOfVar)
                Case "S"
                    CRTF.Capt(0) = Msg(365)
                    CRTF.Capt(1) = Msg(295)
                    CRTF.Capt(2) = VratMaxZnaky(CRTF.MaxLen)
                    CodeIdx = BDT.Strm.n + 1
                    TheValue = GetFreeName("S", BDT.Strm.ID, CodeIdx)
                Case "N"
                    CRTF.Capt(0) = Msg(360)
                    CRTF.Capt(1) = Msg(297)
                    CRTF.Capt(2) = VratMaxZnaky(CRTF.MaxLen)
                    CodeIdx = BDT.Node.n + 1
                    TheValue = GetFreeName("N", BDT.Node.ID, CodeIdx)
                Case "E"
                    CRTF.Capt(0) = Msg(323)
                    CRTF.Capt(1) = Msg(298)
                    CRTF.Capt(2) = VratMaxZnaky(CRTF.MaxLen)
                    CodeIdx = BDT.Exch.n + 1
                    TheValue = GetFreeName("E", BDT.Exch.ID, CodeIdx)
                Case "D"
                    CRTF.Capt(0) = Msg(531)
                    CRTF.Capt(1) = Msg(532)
                    CRTF.Capt(2) = VratMaxZnaky(CRTF.MaxLen)
                    CodeIdx = BDT.Com.n + 1
                    TheValue = ""
                Case "G"
                    CRTF.Capt(0) = Msg(557)
                    CRTF.Capt(1) = Msg(558)
                    CRTF.Capt(2) = VratMaxZnaky(CRTF.MaxLen)
                    CodeIdx = BDT.Group.n + 1
                    TheValue = GetFreeName("G", BDT.Group.ID, CodeIdx)
                Case "Y"
                    CRTF.Capt(0) = Msg(564)
                    CRTF.Capt(1) = Msg(565)
                    CRTF.Capt(2) = VratMaxZnaky(CRTF.MaxLen)
                    CodeIdx = BDT.Yield.n + 1
                    TheValue = GetFreeName("Y", BDT.Yield.ID, CodeIdx)
                ' "HD" and "VARI" build their heading from the task caption plus a bracketed
                ' message, and both share the same prompt text.
                Case "HD"
                    CRTF.Capt(0) = GetTaskCapt(False, True) & " [" & Msg(886) & "]"
                    CRTF.Capt(1) = Msg(887)
                    CRTF.Capt(2) = VratMaxZnaky(CRTF.MaxLen)
                    TheValue = ""
                Case "VARI"
                    CRTF.Capt(0) = GetTaskCapt(False, True) & " [" & Msg(2048) & "]"
                    CRTF.Capt(1) = Msg(887)
                    CRTF.Capt(2) = VratMaxZnaky(CRTF.MaxLen)
                    TheValue = ""
                Case Else
                    ErrBeep()
                    Return False
            End Select

            '1/2020  SP
            If Trim(TheName) <> "" Then
                ' A name supplied by the caller wins over the suggestion only when it is not blank
                ' after trimming, so a name of spaces alone still gets the suggested TheValue.
                CRTF.NameZ = TheName
            Else
                CRTF.NameZ = TheValue
            End If
            '1/2020  EP

            If Index > -1 Then
                ' The default Index of -1 means a new item at CodeIdx; any index of zero or more
                ' makes the dialog work on that existing position instead.
                CRTF.VarIdx = Index
            Else
                CRTF.VarIdx = CodeIdx
            End If
            CRTF.VarTP = UCase(TypeOfVar)

            ' The default instance from My.Forms is shown here, whereas the other helpers in this
            ' module create a New form for each call.
            Dim DialogResult As System.Windows.Forms.DialogResult = My.Forms.frmName.ShowDialog

            IsNameOK = (DialogResult = System.Windows.Forms.DialogResult.OK)
        End Function

        ''' <summary>
        ''' Loads PAR with the node's name, description and index, selects the node tab (2) and
        ''' opens frmNode. Returns True only on OK.
        ''' </summary>
        Public Function IsNodeParOK(ByVal TheName As String, ByVal Index As Integer, ByVal wMode As Integer) As Boolean
            PAR.NameZ = TheName
            PAR.DescZ = BDT.Node.Desc(Index)
            PAR.VarIdx = Index
            ' With wMode 1 the node's BaN flag is set to 1 before the dialog opens, so it stays
            ' set even when the user cancels.
            If wMode = 1 Then BDT.Node.BaN(PAR.VarIdx) = 1
            PAR.TabIdx = 2  'tab Node
            PAR.VarTP = ""
            PAR.wMode = wMode
            Dim theformNODE As New frmNode
            Dim DialogResult As System.Windows.Forms.DialogResult = theformNODE.ShowDialog

            IsNodeParOK = (DialogResult = System.Windows.Forms.DialogResult.OK)
        End Function
        ''' <summary>
        ''' Returns False at once for any wMode other than 4, without opening the form. Otherwise
        ''' PAR is filled for the exchanger tab (3) and the result is True only when frmExch closes
        ''' with OK.
        ''' </summary>
        Public Function IsExchParOK(ByVal TheName As String, ByVal Index As Integer, ByVal wMode As Integer) As Boolean
            If wMode <> 4 Then Exit Function
            PAR.NameZ = TheName
            PAR.DescZ = BDT.Exch.Desc(Index)
            PAR.VarIdx = Index
            If wMode = 1 Then BDT.Exch.BAL(PAR.VarIdx) = 1
            PAR.TabIdx = 3  'tab Exch
            PAR.VarTP = ""
            PAR.wMode = wMode
            Dim theformEXCH As New frmExch
            Dim DialogResult As System.Windows.Forms.DialogResult = theformEXCH.ShowDialog

            ' Exit Function leaves the default False as the result.
            If DialogResult <> System.Windows.Forms.DialogResult.OK Then Exit Function

            IsExchParOK = True
        End Function

        ''' <summary>
        ''' Asks a Yes/No question with Yes as the default button and returns True only for Yes.
        ''' Capt is the window title and Prompt the message.
        ''' </summary>
        Public Function SugAccepted(ByVal Capt As String, ByVal Prompt As String, ByVal OkCapt As String, ByVal CancelCapt As String, ByRef Checked As Integer) As Boolean
            Dim DialogResult As System.Windows.Forms.DialogResult

            DialogResult = System.Windows.Forms.MessageBox.Show(Prompt, Capt, System.Windows.Forms.MessageBoxButtons.YesNo, System.Windows.Forms.MessageBoxIcon.Question, System.Windows.Forms.MessageBoxDefaultButton.Button1)
            If DialogResult = System.Windows.Forms.DialogResult.Yes Then Return True
            Return False
        End Function
        ''' <summary>
        ''' Yes/No question that returns True only for Yes. DefButton 1 makes Yes the default; any
        ''' other value, such as 0 or 2, makes No the default.
        ''' </summary>
        Public Function AnswerIsYes(ByVal Capt As String, ByVal Prompt As String, Optional ByVal DefButton As Integer = 1) As Boolean
            Dim DialogResult As System.Windows.Forms.DialogResult
            Dim MsgBoxButtons As System.Windows.Forms.MessageBoxButtons
            Dim MsgBoxDefaultButton As System.Windows.Forms.MessageBoxDefaultButton
            MsgBoxButtons = System.Windows.Forms.MessageBoxButtons.YesNo
            MsgBoxDefaultButton = System.Windows.Forms.MessageBoxDefaultButton.Button1
            If DefButton <> 1 Then MsgBoxDefaultButton = System.Windows.Forms.MessageBoxDefaultButton.Button2
            DialogResult = System.Windows.Forms.MessageBox.Show(Prompt, Capt, MsgBoxButtons, System.Windows.Forms.MessageBoxIcon.Question, MsgBoxDefaultButton)
            Return DialogResult = System.Windows.Forms.DialogResult.Yes
        End Function
        ''' <summary>
        ''' Same as AnswerIsYes but with OK/Cancel buttons. Closing the box with Escape yields
        ''' Cancel, so the result is False.
        ''' </summary>
        Public Function AnswerIsOK(ByVal Capt As String, ByVal Prompt As String, Optional ByVal DefButton As Integer = 1) As Boolean
            Dim DialogResult As System.Windows.Forms.DialogResult
            Dim MsgBoxButtons As System.Windows.Forms.MessageBoxButtons
            Dim MsgBoxDefaultButton As System.Windows.Forms.MessageBoxDefaultButton
            MsgBoxButtons = System.Windows.Forms.MessageBoxButtons.OKCancel
            MsgBoxDefaultButton = System.Windows.Forms.MessageBoxDefaultButton.Button1
            If DefButton <> 1 Then MsgBoxDefaultButton = System.Windows.Forms.MessageBoxDefaultButton.Button2
            DialogResult = System.Windows.Forms.MessageBox.Show(Prompt, Capt, MsgBoxButtons, System.Windows.Forms.MessageBoxIcon.Question, MsgBoxDefaultButton)
            Return DialogResult = System.Windows.Forms.DialogResult.OK
        End Function
        ''' <summary>
        ''' Builds the maximum-length hint as two message texts around the number. Str puts a
        ''' leading space before a non-negative number, which Trim removes; for 20 the result is
        ''' Msg(394) &amp; " 20 " &amp; Msg(395).
        ''' </summary>
        Public Function VratMaxZnaky(ByVal PocetZnaku As Integer) As String
            Return Msg(394) & " " & Trim(Str(PocetZnaku)) & " " & Msg(395)
        End Function
        ''' <summary>
        ''' Returns the working mode to use, starting from the requested intWMode. The rank rules
        ''' apply only when TSK.AppVersion &gt; 0: a blank user ID or rank 1 gives 6, rank 3 follows
        ''' the directory rule below, and ranks above 3 give 1. Rank 2 and ranks below 1 keep the
        ''' requested mode. Example: rank 5 asking for mode 3 with OMode 310 gives 310 \ 100 = 3,
        ''' which is in the list, so 3 is kept; with OMode 250 the digit 2 is not in the list and
        ''' the result is 1.
        ''' </summary>
        Public Function GetWMode(ByVal intWMode As Integer) As Integer
            If TSK.AppVersion > 0 Then
                ' Select Case True takes the first case that holds, so a blank user ID gives mode
                ' 6 before the rank is looked at.
                Select Case True
                    Case Trim(USR.ID) = ""
                        intWMode = 6
                    Case RGT.UserRank = 1
                        intWMode = 6    'administrator
                    Case RGT.UserRank = 3
                        ' Rank 3 gets mode 2 only when working in its own user directory (either
                        ' separator), where a stream being drawn or rerouted stays in mode 3. Anywhere
                        ' else it gets mode 6.
                        If Replace(WRK.Path, "/", "\") <> Replace(PathTo.UserDir, "/", "\") Then
                            intWMode = 6    'enduser
                        ElseIf intWMode <> 3 OrElse Array.IndexOf({1, 3, 4}, WorkMode.OMode \ 100) < 0 Then
                            intWMode = 2
                        End If
                    Case RGT.UserRank > 3
                        ' A stream being drawn (OMode 1xx) or rerouted (3xx, 4xx) stays in mode 3.
                        If intWMode <> 3 OrElse Array.IndexOf({1, 3, 4}, WorkMode.OMode \ 100) < 0 Then intWMode = 1
                End Select
            End If
            ' These two overrides run even when AppVersion is 0. The TrackComp check comes last,
            ' so when both hold the result is 6, not 7.
            If G_VariMode Then intWMode = 7 'not enabled
            If ZM.TrackComp > 0 Then intWMode = 6
            Return intWMode
        End Function
    ''' <summary>
    ''' Opens a standard file-open dialog and returns True when the chosen file exists. The start
    ''' folder falls back from Path to WRK.Path, then to PathTo.Task, then to the startup folder
    ''' when that folder does not exist. On OK, WRK.Path (with a trailing backslash), JustName and
    ''' Ext are written before the existence check, so they change even when False is returned.
    ''' </summary>
    Public Function IsFileSelected(ByVal Title As String, ByVal Filter As String, ByVal Name As String, ByVal Path As String, ByVal Patt As String) As Boolean
        Dim CurrDir As String
        Dim SelectedFile As String
        CurrDir = Path
        If CurrDir = "" Then CurrDir = WRK.Path
        If CurrDir = "" Then CurrDir = PathTo.Task
        If Not System.IO.Directory.Exists(CurrDir) Then CurrDir = App_StartupPath()
        ' A pattern given as ".BDT" becomes "*.BDT" and an empty one becomes "*.*". After the
        ' first line the pattern is never empty, so Substring(0, 1) stays in range.
        If Patt = "" Then Patt = "*.*"
        If Patt.Substring(0, 1) = "." Then Patt = "*" & Patt
        ' The extension taken from the pattern is appended to the proposed name, so Name "A" with
        ' pattern "*.BDT" is proposed as "A.BDT".
        Dim TheExts As String = System.IO.Path.GetExtension(Patt)
        Dim OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog
        With OpenFileDialog1
            .Title = Title
            ' The filter has the form "description (pattern) |pattern": the text before the bar is
            ' what the dialog shows, and the part after it is the wildcard applied.
            .Filter = Filter & " (" & Patt & ") |" & Patt
            .InitialDirectory = CurrDir
            If Not String.IsNullOrEmpty(Name) Then .FileName = Name & TheExts
            .Multiselect = False
            ' AutoUpgradeEnabled False keeps the older dialog style instead of the Vista-style
            ' one.
            .AutoUpgradeEnabled = False

        End With
        If OpenFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return False
        SelectedFile = (OpenFileDialog1.FileName & "").Trim
        If SelectedFile = "" Then Return False
        ' Appending "" turns a Nothing from GetDirectoryName into an empty string, so Trim and the
        ' comparison below work.
        CurrDir = (System.IO.Path.GetDirectoryName(SelectedFile) & "").Trim
        If CurrDir = "" Then Return False
        WRK.Path = CurrDir & "\"
        WRK.JustName = System.IO.Path.GetFileNameWithoutExtension(SelectedFile)
        WRK.Ext = System.IO.Path.GetExtension(SelectedFile)
        Return System.IO.File.Exists(SelectedFile)
    End Function
    ''' <summary>
    ''' Opens the extended open dialog with the custom MyOpenFileDialogControl and returns True only
    ''' when an existing file without "@" in its name is chosen. The start folder is Path exactly as
    ''' given, with no fallback. On success WRK.Path, JustName, Ext and Checked are filled, and
    ''' SelectedFile returns the trimmed path. Frm is the dialog's owner and defaults to frmGUI.
    ''' </summary>
    Public Function IsFileSelectedExt(ByVal Title As String, ByVal Filter As String, ByVal Name As String, ByVal Path As String, ByVal Patt As String, Optional ByRef SelectedFile As String = "", Optional Frm As Windows.Forms.Form = Nothing) As Boolean
        ' The extension is read from Patt before the pattern is normalised; for ".BDT" and "*.BDT"
        ' both give ".BDT", and for an empty pattern it is empty.
        Dim TheExt As String = System.IO.Path.GetExtension(Patt)
        If Patt = "" Then Patt = "*.*"
        If Patt.Substring(0, 1) = "." Then Patt = "*" & Patt
        ' Outputs are reset first, so a cancelled dialog leaves SelectedFile empty and
        ' WRK.PressedOK False.
        SelectedFile = ""
        WRK.PressedOK = False

        Using control = New MyOpenFileDialogControl
            Dim OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog
            With OpenFileDialog1
                .InitialDirectory = Path
                .AddExtension = True
                .Filter = Filter & " (" & Patt & ") |" & Patt
                .FilterIndex = 0
                .CheckPathExists = True
                .CheckFileExists = True
                .DefaultExt = TheExt
                .Multiselect = False

                If Not String.IsNullOrEmpty(Name) Then .FileName = Name & TheExt

                .AutoUpgradeEnabled = False

                ' Without a user only the task folder is offered as a place and the checkbox is
                ' hidden. With a user the user folder is added, or offered alone when G_PrivTasks
                ' is set, and the checkbox starts unchecked with its label from the message table.
                If USR.ID = "" Then
                    FileDialogPlaces.SetPlaces(OpenFileDialog1, PathTo.Task)
                    control.chkDefault.Visible = False
                Else
                    If Not G_PrivTasks Then FileDialogPlaces.SetPlaces(OpenFileDialog1, PathTo.Task, PathTo.UserDir) Else FileDialogPlaces.SetPlaces(OpenFileDialog1, PathTo.UserDir)
                    control.chkDefault.Visible = True
                    control.chkDefault.Checked = False
                    control.chkDefault.Text = Msg(1605)
                End If

                control.FileDlgCaption = Title

                control.FileDlgOkCaption = Msg(626)

                If Not String.IsNullOrEmpty(Name) Then
                    ' The OK button is enabled at the start only when the proposed file already
                    ' exists. Path and Name are joined by plain concatenation, so Path must end
                    ' with a separator for this check to find the file.
                    If FilePresent(Path & Name & TheExt) Then control.FileDlgEnableOkBtn = True
                End If
            End With

            If Frm Is Nothing Then Frm = frmGUI

            If OpenFileDialog1.ShowDialog(control, Frm) = Windows.Forms.DialogResult.OK Then
                If Not String.IsNullOrEmpty(OpenFileDialog1.FileName) Then
                    SelectedFile = OpenFileDialog1.FileName.Trim
                    WRK.Path = System.IO.Path.GetDirectoryName(SelectedFile)
                    ' GetDirectoryName drops the trailing separator, so one is added to keep
                    ' WRK.Path usable as WRK.Path & WRK.JustName.
                    If Not WRK.Path.EndsWith("\") Then WRK.Path &= "\"
                    WRK.JustName = System.IO.Path.GetFileNameWithoutExtension(SelectedFile)
                    WRK.Ext = System.IO.Path.GetExtension(SelectedFile)

                    ' The state of the checkbox is copied into WRK.Checked before the "@" test, so
                    ' it is stored even when the name is then refused.
                    WRK.Checked = (control.chkDefault.Checked)
                    ' A file name containing "@" is refused with a warning and the function
                    ' returns False, although WRK.Path, JustName and Ext have already been
                    ' overwritten.
                    If InStr(WRK.JustName, "@") > 0 Then
                        MsgBox(Msg(2051) & " " & WRK.JustName & WRK.Ext & ":" & vbCrLf & Msg(1507), MsgBoxStyle.Exclamation)
                        WRK.PressedOK = False
                        Return False
                    End If
                    WRK.PressedOK = System.IO.File.Exists(SelectedFile)

                    Return System.IO.File.Exists(SelectedFile)
                End If
            End If
        End Using

        ' The forced collection runs only on the paths that leave the Using block without
        ' returning, that is after a cancel or an empty file name.
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()

        Return WRK.PressedOK
    End Function
    ''' <summary>
    ''' Lets the user name a file to be created: the dialog does not require the file to exist, only
    ''' its folder. The start folder uses the same fallback chain as IsFileSelected. A name rejected
    ''' by IsFileNameFree gets only a beep, and one rejected by EvalFileName gets an error box; in
    ''' both cases WRK is left unchanged and False is returned. On acceptance WRK is filled,
    ''' WRK.Checked is cleared and the result is True.
    ''' </summary>
    Public Function IsNewFileDefinedExt(ByVal Title As String, ByVal Filter As String, ByVal Name As String, ByVal Path As String, ByVal Patt As String, Optional ByRef FileToCreate As String = "") As Boolean
        Dim TheExt As String

        ' FileToCreate starts as Nothing, not an empty string. Once the user confirms, it holds
        ' the chosen path even if the name is then rejected.
        FileToCreate = Nothing
        WRK.PressedOK = False

        If String.IsNullOrEmpty(Path) Then Path = WRK.Path
        If String.IsNullOrEmpty(Path) Then Path = PathTo.Task
        If Not System.IO.Directory.Exists(Path) Then Path = App_StartupPath()
        If Patt = "" Then Patt = "*.*"
        If Patt.StartsWith(".") Then Patt = "*" & Patt
        TheExt = System.IO.Path.GetExtension(Patt)

        Using aControl = New MyOpenFileDialogControl
        Dim aDialog = New OpenFileDialog
        With aDialog
            .InitialDirectory = Path
            .AddExtension = True
            .Filter = Filter & " (" & Patt & ") |" & Patt
            .FilterIndex = 0
            .CheckFileExists = False
            .CheckPathExists = True
            .DefaultExt = TheExt
            .Multiselect = False

            ' Je-li jméno prázdné, použije se název výchozího souboru
            If Not String.IsNullOrEmpty(Name) Then .FileName = Name & TheExt

            ' Není dovoleno použít dialog v novém Windows 8 stylu
            .AutoUpgradeEnabled = False

            If USR.ID = "" Then
                FileDialogPlaces.SetPlaces(aDialog, PathTo.Task)
            Else
                FileDialogPlaces.SetPlaces(aDialog, PathTo.Task, PathTo.UserDir)
            End If


            ' The default-task checkbox is never shown for new files, and the OK button is enabled
            ' from the start because no existing file is needed.
            aControl.chkDefault.Visible = False
            ' Defaultní Titulek je 'Otevřít', uživatel může nastavit vlastní titulek
            aControl.FileDlgCaption = Title
            aControl.FileDlgOkCaption = Msg(655)
            aControl.FileDlgEnableOkBtn = True

            ' Předáme vlastníka okna jako rodičovské okno
            If aDialog.ShowDialog(aControl, My.Forms.frmGUI) = Windows.Forms.DialogResult.OK Then
                If Not String.IsNullOrEmpty(aDialog.FileName) Then
                    FileToCreate = aDialog.FileName.Trim
                    Path = System.IO.Path.GetDirectoryName(FileToCreate)
                    If Not Path.EndsWith("\") Then Path &= "\"

                    Name = System.IO.Path.GetFileNameWithoutExtension(FileToCreate)
                    If IsFileNameFree(Name, False) = False Then
                        ErrBeep()
                    ElseIf EvalFileName(Name) = False Then
                        Dim strMess As String = String.Format("File '{0}':" & vbCrLf & "Invalid file name.", FileToCreate)
                        MsgBox(strMess, MsgBoxStyle.Critical, Title)
                    Else
                        WRK.Path = Path
                        WRK.JustName = Name
                        ' The extension comes from the pattern, not from what was typed. With
                        ' pattern "*.BDT" and "new.txt" entered, JustName is "new" and Ext is
                        ' ".BDT".
                        WRK.Ext = TheExt

                        WRK.Checked = False

                        WRK.PressedOK = True
                    End If
                End If
            End If
        End With
        End Using

        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()

        Return WRK.PressedOK

    End Function

    ''' <summary>
    ''' Shows the extended save dialog, with a MySaveDialogControl built from the proposed full
    ''' path, the TaskInfo text and frmGUI as owner. Patt is not normalised here, so the caller must
    ''' pass a full wildcard such as "*.BDT". Picking an existing file is allowed. On OK, FileToSave
    ''' receives the dialog's file name untrimmed, WRK.Checked takes the checkbox, and PressedOK is
    ''' True when a name was returned. WRK.Path, JustName and Ext are not changed.
    ''' </summary>
    Public Function IsFileSavedAsExt(ByVal Title As String, ByVal Filter As String, ByVal Name As String, ByVal Path As String, ByVal Patt As String, ByVal TaskInfo As String, Optional ByRef FileToSave As String = "") As Boolean
        FileToSave = Nothing
        WRK.PressedOK = False

        Dim TheExt As String
        TheExt = System.IO.Path.GetExtension(Patt)
        Using SaveFileDialog1 As New System.Windows.Forms.SaveFileDialog
            ' Path.Combine inserts a separator only when Path lacks one; the pattern's extension
            ' is then appended to form the name shown in the custom panel.
            Dim TheName As String = System.IO.Path.Combine(Path, Name) & TheExt
            Dim control = New MySaveDialogControl(TheName, TaskInfo, My.Forms.frmGUI)
            control.FileDlgInitialDirectory = Path
            control.FileDlgCaption = Title
            control.FileDlgOkCaption = Msg(642)

            With SaveFileDialog1
                .InitialDirectory = Path
                .AddExtension = True
                .Filter = Filter & " (" & Patt & ") |" & Patt
                .FilterIndex = 0
                .CheckFileExists = False    'írání do existujícího souboru je povoleno
                .CheckPathExists = True
                .DefaultExt = TheExt
                If Not String.IsNullOrEmpty(Name) Then .FileName = Name & TheExt
                .AutoUpgradeEnabled = False
                control.chkDefault.Checked = False
                ' Without a user the checkbox is hidden; otherwise it stays in its default
                ' visibility and gets the save-specific label.
                If USR.ID = "" Then
                    FileDialogPlaces.SetPlaces(SaveFileDialog1, PathTo.Task)
                    control.chkDefault.Visible = False
                Else
                    FileDialogPlaces.SetPlaces(SaveFileDialog1, PathTo.Task, PathTo.UserDir)
                    control.chkDefault.Text = Msg(1604)
                End If

                If .ShowDialog(control, My.Forms.frmGUI) = Windows.Forms.DialogResult.OK Then
                    FileToSave = .FileName
                    WRK.Checked = (control.chkDefault.Checked)
                    WRK.PressedOK = Not String.IsNullOrEmpty(FileToSave)
                End If

            End With
        End Using

        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()

        Return WRK.PressedOK

    End Function
    ''' <summary>
    ''' Lets the user pick an existing file to delete; the dialog itself requires the file to exist.
    ''' On OK with an existing file, FileToDelete holds the trimmed path and WRK.Path and WRK.Ext
    ''' are updated, while WRK.JustName is left as it was. The file is not deleted here; the caller
    ''' acts on the result.
    ''' </summary>
    Public Function IsFileDeletedExt(ByVal Title As String, ByVal Filter As String, ByVal Name As String, ByVal Path As String, ByVal Patt As String, Optional ByRef FileToDelete As String = "") As Boolean
        ' FileToDelete starts as Nothing and PressedOK as False, so a cancel returns False with no
        ' path.
        FileToDelete = Nothing
        WRK.PressedOK = False
        Dim TheExt As String

        TheExt = System.IO.Path.GetExtension(Patt)

        If Patt = "" Then Patt = "*.*"
        If Patt.Substring(0, 1) = "." Then Patt = "*" & Patt

        Using aControl = New MyOpenFileDialogControl

            Dim dialog = New OpenFileDialog
            With dialog
                .InitialDirectory = Path

                .AddExtension = True
                .Filter = Filter & " (" & Patt & ") |" & Patt
                .FilterIndex = 0
                .CheckPathExists = True
                .CheckFileExists = True        'dovoleno mazat pouze existující soubor
                .DefaultExt = TheExt
                .Multiselect = False
                ' Je-li jméno prázdné, použije se název výchozího souboru
                If Not String.IsNullOrEmpty(Name) Then .FileName = Name & TheExt
                ' Není dovoleno použít dialog v novém Windows 8 stylu
                .AutoUpgradeEnabled = False
                If USR.ID = "" Then
                    FileDialogPlaces.SetPlaces(dialog, PathTo.Task)
                Else
                    FileDialogPlaces.SetPlaces(dialog, PathTo.Task, PathTo.UserDir)
                End If

                aControl.FileDlgCaption = Title
                aControl.FileDlgOkCaption = Msg(621)
                aControl.chkDefault.Visible = False
                If Not String.IsNullOrEmpty(Name) Then
                    If FilePresent(Path & Name & TheExt) Then
                        aControl.FileDlgEnableOkBtn = True
                    End If
                End If


                ' Předáme vlastníka okna jako rodičovské okno
                If .ShowDialog(aControl, My.Forms.frmGUI) = Windows.Forms.DialogResult.OK Then
                    If Not String.IsNullOrEmpty(.FileName) Then
                        FileToDelete = .FileName.Trim
                        WRK.PressedOK = System.IO.File.Exists(FileToDelete)
                        If WRK.PressedOK Then
                            WRK.Path = System.IO.Path.GetDirectoryName(FileToDelete)
                            If Not WRK.Path.EndsWith("\") Then WRK.Path &= "\"
                            WRK.Ext = System.IO.Path.GetExtension(FileToDelete)
                        End If
                    End If
                End If
            End With
        End Using

        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()

        Return WRK.PressedOK
    End Function
    ''' <summary>
    ''' Standard-dialog version of choosing a new file name. The choice must pass these checks in
    ''' order: a non-empty base name, no "@" anywhere in the full path (so a folder name with "@"
    ''' also fails), IsFileNameFree, an existing folder, and EvalFileName on the name with its
    ''' extension. Only then is WRK filled and True returned; whether the file exists is not
    ''' checked.
    ''' </summary>
    Public Function IsNewFileDefined(ByVal Title As String, ByVal Filter As String, ByVal Name As String, ByVal Path As String, ByVal Patt As String) As Boolean
            Dim CurrDir As String
            Dim SelectedFile As String
            Dim TheExt As String
            CurrDir = Path
            If CurrDir = "" Then CurrDir = WRK.Path
            If CurrDir = "" Then CurrDir = PathTo.Task
            If Not System.IO.Directory.Exists(CurrDir) Then CurrDir = App_StartupPath()
            If Patt = "" Then Patt = "*.*"
            If Patt.Substring(0, 1) = "." Then Patt = "*" & Patt
            TheExt = System.IO.Path.GetExtension(Patt)
            Dim OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog
        With OpenFileDialog1
            .Title = Title
            .Filter = Filter & " (" & Patt & ") |" & Patt
            .InitialDirectory = CurrDir
            If Not String.IsNullOrEmpty(Name) Then .FileName = Name & TheExt
            .Multiselect = False
            .CheckFileExists = False
            .CheckPathExists = True
        End With
            If OpenFileDialog1.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Return False
            SelectedFile = (OpenFileDialog1.FileName & "").Trim
            If SelectedFile = "" Then Return False
        If System.IO.Path.GetFileNameWithoutExtension(SelectedFile) = "" Then
            MsgBox(Msg(93), MsgBoxStyle.Exclamation, Title) : Return False
        End If
        If InStr(OpenFileDialog1.FileName, "@") > 0 Then
            ' The warning shows the full chosen path with ".BDT" appended, whatever extension was
            ' picked.
            MsgBox(Msg(2051) & " " & OpenFileDialog1.FileName & ".BDT:" & vbCrLf & Msg(1507), MsgBoxStyle.Exclamation)
            Return False
        End If
        If Not IsFileNameFree(System.IO.Path.GetFileNameWithoutExtension(SelectedFile), False) Then Return False
        CurrDir = (System.IO.Path.GetDirectoryName(SelectedFile) & "").Trim
            If CurrDir = "" Then Return False
            If Not System.IO.Directory.Exists(CurrDir) Then Return False
        If EvalFileName(System.IO.Path.GetFileName(SelectedFile)) = False Then
            Dim Text As String = String.Format("File '{0}':" & vbCrLf & "Invalid file name.", SelectedFile)
            MsgBox(Text, MsgBoxStyle.Critical, Title)
            Return False
        End If
        WRK.Path = CurrDir & "\"
        WRK.JustName = System.IO.Path.GetFileNameWithoutExtension(SelectedFile)
        WRK.Ext = System.IO.Path.GetExtension(SelectedFile)
        Return True
        End Function


    ''' <summary>
    ''' Save dialog whose title comes from Msg(389) and whose proposed name is WRK.JustName &amp;
    ''' ".BDT" when a task name is set. OverwritePrompt is off, so choosing an existing file raises
    ''' no confirmation. Returns True with FileToSave set, or False with FileToSave left as Nothing
    ''' on cancel or an empty name. WRK is not updated.
    ''' </summary>
    Public Function IsFileSavedAs(ByVal Title As String, ByVal Filter As String, ByVal Name As String, ByVal Path As String, ByVal Patt As String, Optional ByRef FileToSave As String = "") As Boolean
        FileToSave = Nothing
            Dim SaveFileDialog1 As New System.Windows.Forms.SaveFileDialog
            With SaveFileDialog1
                .Title = Msg(389)
                .Filter = Filter & " (" & Patt & ") |" & Patt
                .InitialDirectory = Path
                If WRK.JustName <> "" Then .FileName = WRK.JustName & ".BDT"
                .OverwritePrompt = False
                .AutoUpgradeEnabled = False
            End With
        If SaveFileDialog1.ShowDialog <> System.Windows.Forms.DialogResult.OK OrElse SaveFileDialog1.FileName = "" Then Exit Function
            FileToSave = SaveFileDialog1.FileName
        Return True
        End Function
        ''' <summary>
        ''' Standard open dialog for a file to delete. FileToDelete is set only on OK with a name,
        ''' and the result is whatever FilePresent reports for it. WRK is not changed.
        ''' </summary>
        Public Function IsFileDeleted(ByVal Title As String, ByVal Filter As String, ByVal Name As String, ByVal Path As String, ByVal Patt As String, Optional ByRef FileToDelete As String = "") As Boolean
        FileToDelete = Nothing
        Dim OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog
            With OpenFileDialog1
                .Title = Title
                .Filter = Filter & " (" & Patt & ") |" & Patt
                .InitialDirectory = Path
                .Multiselect = False
            End With
        If OpenFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
            If Not String.IsNullOrEmpty(OpenFileDialog1.FileName) Then FileToDelete = OpenFileDialog1.FileName
        End If
        System.GC.Collect()
        System.GC.WaitForPendingFinalizers()
        Return FilePresent(FileToDelete)
        End Function
        ''' <summary>
        ''' Shows a folder browser that starts from the same fallback chain as the file pickers.
        ''' When Path is given, the description gains a second line naming it with SubTitle.
        ''' WRK.Path, JustName and Ext are written in every case: on cancel WRK.Path becomes empty
        ''' and the result is False, because Directory.Exists("") is False. Unlike the file helpers,
        ''' the folder path gets no trailing backslash.
        ''' </summary>
        Public Function IsFolderSelected(ByVal Title As String, ByVal SubTitle As String, ByVal Name As String, ByVal Path As String, ByVal Patt As String, Optional ByVal blnNewFolderButton As Boolean = False) As Boolean
            Dim CurrDir As String
            Dim SelectedFolder As String
            CurrDir = Path
            If CurrDir = "" Then CurrDir = WRK.Path
            If CurrDir = "" Then CurrDir = PathTo.Task
            If Not System.IO.Directory.Exists(CurrDir) Then CurrDir = App_StartupPath()
            If Path <> "" Then Title = Title & vbCrLf & "(" & SubTitle & ": " & Path & ")"
            Dim FolderBrowserDialog1 As New System.Windows.Forms.FolderBrowserDialog
            With FolderBrowserDialog1
                .Description = Title
                .SelectedPath = CurrDir
                .ShowNewFolderButton = blnNewFolderButton
            End With
            If FolderBrowserDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                CurrDir = FolderBrowserDialog1.SelectedPath
            Else
                CurrDir = ""
            End If
            WRK.Path = CurrDir
            WRK.JustName = Name
            WRK.Ext = System.IO.Path.GetExtension(Patt)
            Return System.IO.Directory.Exists(CurrDir)
        End Function
    ''' <summary>
    ''' Opens one of four history views; TabIdx 0 to 3 maps to frmHist through frmHist4 and is
    ''' stored in HST.TabIdx for the form to read. Tab 0 needs IsHistCreated, and the other tabs
    ''' need HasHist2Data, with a message naming the HIST tab when data is missing. A progress text
    ''' is shown in the status bar while the form is open. It is cleared and the main window
    ''' refreshed whatever the dialog returns.
    ''' </summary>
    Public Function HistOpenOK(ByVal TabIdx As Integer) As Boolean
        Dim formHIST As Form = Nothing
        Dim DialogResult As System.Windows.Forms.DialogResult
        Dim strTaskState As String = GetHistoryName()
        If TabIdx = 0 Then
            ' The colon joins ShowError and Return on the If line, so both run only when no
            ' history exists.
            If Not IsHistCreated() Then ShowError(Msg(791), "") : Return False
        Else
            If Not HasHist2Data() Then
                Dim strMessage As String = Msg(1796) & ": " & strTaskState & vbCrLf
                strMessage &= String.Format("{0} ""{1}""", Msg(1564), HTab("HIST")) & vbCrLf & vbCrLf
                strMessage &= Msg(2018)
                MsgBox(strMessage, MsgBoxStyle.Exclamation, GetTaskCapt(False, True))
                ' The status bar is cleared on this early return as well, matching the cleanup
                ' after the dialog.
                MessBar(frmGUI, "", 4)
                Return False
            End If
        End If
        strTaskState = " '" & strTaskState & "' "

        MessBar(frmGUI, Msg(602) & strTaskState & "...", 4)
        HistOpenOK = False
        HST.TabIdx = TabIdx

        Select Case HST.TabIdx
            Case 0
                formHIST = New frmHist
            Case 1
                formHIST = New frmHist2
            Case 2
                formHIST = New frmHist3
            Case 3
                formHIST = New frmHist4

        End Select

        DialogResult = formHIST.ShowDialog
        '====================================================================================
        HistOpenOK = (DialogResult = System.Windows.Forms.DialogResult.OK)
        MessBar(frmGUI, "", 4)

        frmGUI.GUIRefresh(frmGUI)
    End Function
    ''' <summary>
    ''' Asks first whether opening stocks should be entered and opens frmStock only on Yes.
    ''' blnEntered is reset at the start and set True only when the form closes with OK.
    ''' </summary>
    Public Sub EnterOpeningStocks(ByRef blnEntered As Boolean)
        Dim DialogResult As System.Windows.Forms.DialogResult
        Dim TaskCapt As String
        Dim strQuestion As String
        blnEntered = False
        TaskCapt = GetTaskCapt(False, True)
        strQuestion = Msg(1804) & vbCrLf & Msg(1170)
        If MsgBox(strQuestion, MsgBoxStyle.YesNo + MsgBoxStyle.Question, TaskCapt) <> MsgBoxResult.Yes Then Exit Sub
        Dim formSTOCK As New frmStock
        DialogResult = formSTOCK.ShowDialog
        If DialogResult <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        blnEntered = True
    End Sub
    ''' <summary>
    ''' PAR.VarTP tells frmList which kind of auxiliary items to edit; the result is True only on
    ''' OK.
    ''' </summary>
    Public Function DefAuxiliaries(ByVal TheType As String) As Boolean
            Dim DialogResult As System.Windows.Forms.DialogResult
            PAR.VarTP = TheType

            Dim formList As New frmList
            DialogResult = formList.ShowDialog

            If DialogResult <> System.Windows.Forms.DialogResult.OK Then Exit Function

            DefAuxiliaries = True
        End Function
        ''' <summary>
        ''' Opens the compound editor and returns True only on OK.
        ''' </summary>
        Public Function DefCompounds() As Boolean
            Dim DialogResult As System.Windows.Forms.DialogResult
            Dim formComp As New frmComp
            DialogResult = formComp.ShowDialog

            DefCompounds = (DialogResult = System.Windows.Forms.DialogResult.OK)
        End Function
        ''' <summary>
        ''' Selects tab 1 and type "R" in PAR before frmReac opens; True only on OK.
        ''' </summary>
        Public Function DefReactions() As Boolean
            Dim DialogResult As System.Windows.Forms.DialogResult
            PAR.TabIdx = 1          'vybrana karta Reac
            PAR.VarTP = "R"
            Dim formReac As New frmReac
            DialogResult = formReac.ShowDialog

            DefReactions = (DialogResult = System.Windows.Forms.DialogResult.OK)
        End Function
        ''' <summary>
        ''' The result comes from the global FrmCanceled flag after the form closes, not from its
        ''' DialogResult: it is True whenever FrmCanceled is False.
        ''' </summary>
        Public Function DefFunctions() As Boolean
            Dim DialogResult As System.Windows.Forms.DialogResult
            Dim formFunc As New frmFunc
            DialogResult = formFunc.ShowDialog

            DefFunctions = (FrmCanceled = False)
        End Function
        ''' <summary>
        ''' Loads PAR with the stream's name, upper-cased type, value, formatted error and the IDs
        ''' of the two nodes it joins, then opens frmStrm. The node IDs come from the stream's SN1
        ''' and SN2 entries, which are node indices, so Index must be a valid stream index. The
        ''' error text is built by GetErrStr for the type and then passed through PutDot. Returns
        ''' True only on OK.
        ''' </summary>
        Public Function IsStrmParOK(ByVal TheName As String, ByVal TheType As String, ByVal TheVal As String, ByVal Index As Integer, ByVal wMode As Integer, ByVal ErrVal As Double) As Boolean
            Dim theformSTRM As frmStrm
            Dim DialogResult As System.Windows.Forms.DialogResult

            PAR.NameZ = TheName
            PAR.ZTP = UCase(TheType)
            PAR.ZVAL = TheVal
            PAR.ZERR = PutDot(GetErrStr(PAR.ZTP, ErrVal))
            PAR.SN1 = BDT.Node.ID(BDT.SN1(Index))
            PAR.SN2 = BDT.Node.ID(BDT.SN2(Index))
            PAR.VarIdx = Index
            PAR.wMode = wMode
            PAR.VarTP = ""
            theformSTRM = New frmStrm
            DialogResult = theformSTRM.ShowDialog()
            If DialogResult <> System.Windows.Forms.DialogResult.OK Then Exit Function

            IsStrmParOK = True
        End Function
        ''' <summary>
        ''' Fills CRTF through IsNewNamePrepared and opens frmRenam only when the type was accepted;
        ''' True only on OK.
        ''' </summary>
        Public Function RenameOK(ByVal TypeOfVar As String, ByVal Index As Integer) As Boolean
            Dim formRena As frmRenam
            Dim DialogResult As System.Windows.Forms.DialogResult
            Dim OldVarName As String = ""
            If Not IsNewNamePrepared(TypeOfVar, Index) Then Exit Function
            OldVarName = CRTF.NameZ
            formRena = New frmRenam
            DialogResult = formRena.ShowDialog()
            If DialogResult <> System.Windows.Forms.DialogResult.OK Then Exit Function
            RenameOK = True
        End Function
        ''' <summary>
        ''' Prepares CRTF for renaming the item at Index. The length hint goes in slot 3 here, and
        ''' the default prompts in slots 1 and 2 are replaced for "D" and "HD". Each known type sets
        ''' its heading and current name: "D" takes comment text, "HD" the task description, "I" an
        ''' empty name, and "VARI" sets only the heading, so NameZ keeps its previous value. An
        ''' unknown type beeps, clears MaxLen and the hint, and returns False.
        ''' </summary>
        Public Function IsNewNamePrepared(ByVal TypeOfVar As String, ByVal Index As Integer) As Boolean
        CRTF.MaxLen = GetMaxLength(TypeOfVar)
        ReDim CRTF.Capt(4)
        CRTF.Capt(3) = VratMaxZnaky(CRTF.MaxLen)
        CRTF.Capt(4) = ""
        CRTF.Capt(1) = Msg(284)
        CRTF.Capt(2) = Msg(285)
        CRTF.VarIdx = Index
        CRTF.VarTP = UCase(TypeOfVar)
        Select Case UCase(TypeOfVar)
            Case "S"
                CRTF.Capt(0) = UCase(Msg(111))
                CRTF.NameZ = BDT.Strm.ID(Index)
        Case "N"
                CRTF.Capt(0) = UCase(Msg(104))
                CRTF.NameZ = BDT.Node.ID(Index)
        Case "E"
                CRTF.Capt(0) = UCase(Msg(152))
                CRTF.NameZ = BDT.Exch.ID(Index)
            Case "D"
                CRTF.Capt(0) = UCase(Msg(245))
                CRTF.Capt(1) = Msg(529)
                CRTF.Capt(2) = Msg(530)
                CRTF.NameZ = BDT.Com.Txt(Index)
        Case "G"
                CRTF.Capt(0) = UCase(Msg(248))
                CRTF.NameZ = BDT.Group.ID(Index)
        Case "Y"
                CRTF.Capt(0) = UCase(Msg(275))
                CRTF.NameZ = BDT.Yield.ID(Index)
            Case "HD"
                CRTF.Capt(0) = GetTaskCapt(False, True) & " [" & Msg(888) & "]"
                CRTF.Capt(1) = Msg(889)
                CRTF.Capt(2) = Msg(890)
                CRTF.NameZ = BDT.Desc
        Case "I"
                CRTF.Capt(0) = UCase(Msg(155))
                CRTF.NameZ = ""

            Case "VARI"
                CRTF.Capt(0) = UCase(Msg(2048))
            Case Else
                ErrBeep()
                CRTF.MaxLen = 0
                CRTF.Capt(3) = ""
                Return False
        End Select

        Return True

        End Function
        ''' <summary>
        ''' Decides how an import ends. With intMakeup 2, missing values are first turned into
        ''' non-measured ones. When entries remain in the missing or zero tables, VerifyImpValues2
        ''' takes over and Mess is left untouched. Otherwise a failed import is only logged with its
        ''' balance interval, and blnEntered keeps the caller's value; a successful one sets Mess,
        ''' marks the task changed and sets blnEntered.
        ''' </summary>
        Public Sub VerifyImpValues(ByVal blnImported As Boolean, ByVal intMakeup As Integer, ByRef blnEntered As Boolean, ByRef Mess As String)
        If intMakeup = 2 Then SetMissingToNonmeas(G_Miss2D)
        ' If any Zero or Missing Error Code is still present ...
        If Trim(G_Miss2D(0, 0)) <> "" OrElse Trim(G_Zero2D(0, 0)) <> "" Then
            ' Only element (0, 0) of each table is inspected, so a table whose first slot is blank
            ' counts as empty.
            VerifyImpValues2(blnEntered)
            Exit Sub
        End If
        If Not blnImported Then
            SaveDebug("Import " & GetBalInterval2(BDT.BalTime2) & " failed")
        Else
            Mess = Msg(1159) & vbCrLf & Msg(676)
            TSK.TaskChanged = True
            blnEntered = True
        End If

        End Sub

        ''' <summary>
        ''' Offers manual entry when missing or zero markers remain after an import. The question
        ''' starts with a text chosen by which tables still have entries: both, only missing, or
        ''' only zero; with neither it starts directly with the main prompt. Each text is taken
        ''' through GetNonblank with a fallback, and the note in parentheses warns what happens
        ''' otherwise. blnEntered is True only when the user answers Yes and frmMan closes with OK.
        ''' </summary>
        Public Sub VerifyImpValues2(ByRef blnEntered As Boolean)
            Dim DialogResult As System.Windows.Forms.DialogResult
            Dim TaskCapt As String
            Dim strQuestion As String
            Dim strManual As String
            blnEntered = False
        TaskCapt = GetTaskCapt(False, True)
        strQuestion = ""
        If Trim(G_Miss2D(0, 0)) <> "" And Trim(G_Zero2D(0, 0)) <> "" Then
            strQuestion = Msg(2334) & vbCrLf    'There are some zero and missing error codes still present ...
        ElseIf Trim(G_Miss2D(0, 0)) <> "" Then
            strQuestion = Msg(1169) & vbCrLf
        ElseIf Trim(G_Zero2D(0, 0)) <> "" Then
            strQuestion = Msg(2331) & vbCrLf    'zero mark is still present ...
        End If

        strQuestion = strQuestion & GetNonblank(Msg(2335), Msg(1170))
        strManual = GetNonblank(Msg(2322), "Otherwise the entire import will be canceled !")
        strQuestion = strQuestion & vbCrLf & vbCrLf & "( " & strManual & " )"

        If MsgBox(strQuestion, MsgBoxStyle.YesNo + MsgBoxStyle.Question, TaskCapt) <> MsgBoxResult.Yes Then Exit Sub
        Dim formMAN As New frmMan
        DialogResult = formMAN.ShowDialog
        If DialogResult <> System.Windows.Forms.DialogResult.OK Then Exit Sub
        blnEntered = True
        End Sub
        ''' <summary>
        ''' Deletes by mode: 1 does nothing, 2 deletes a whole task after confirmation, and 3
        ''' deletes a task's history database after confirmation. An empty name returns at once with
        ''' Deleted False. The base name is compared and used without its extension, while TheName
        ''' itself appears in messages.
        ''' </summary>
        Public Sub DeleteAll(ByVal DeleteMode As Integer, ByVal ThePath As String, ByVal TheName As String, Optional ByRef Deleted As Boolean = False)
            Dim TheFile As String
            Dim PathName As String
            Dim strBaseName As String
            Dim blnActiveTask As Boolean
            Dim Capt As String
            Dim Prompt As String
            Deleted = False
            If Len(TheName) = 0 Then Exit Sub
            PathName = SlashAddition(ThePath)
            strBaseName = BaseName(TheName)
            TheFile = PathName & TheName
            Select Case DeleteMode
                Case 1
                    ' "TAB"
                Case 2
                    ' The task counts as active when folder plus base name match WRK.Path &
                    ' WRK.JustName, ignoring case: "C:\T\" & "PLANT" matches "c:\t\" & "plant".
                    blnActiveTask = (((PathName & strBaseName).ToUpper) = ((WRK.Path & WRK.JustName).ToUpper))
                    Capt = "RECON"
                    Prompt = Msg(12) & " " & strBaseName & ":"
                    If blnActiveTask Then
                        Capt = GetTaskCapt(False, True)
                        Prompt = Msg(950)
                    End If

                    ' A name containing "@" replaces the whole prompt with a different text
                    ' instead of adding the usual line.
                    If InStr(strBaseName, "@") = 0 Then
                        Prompt &= vbCrLf & Msg(614)
                    Else
                        Prompt = Msg(2051) & " " & TheName & ":" & vbCrLf & Msg(611)
                    End If
                    If AnswerIsOK(Capt, Prompt) Then
                        WRK.PressedOK = True
                        ' A history database that is open and belongs to this task is closed
                        ' before the task files are removed. The report is then removed, and so is
                        ' the server-side history when a history server is configured.
                        If HDB.Open And UCase(HDB.FullName) = UCase(PathName & strBaseName & ".ACCDB") Then CloseHistory(True)
                        Task_Kill(PathName, strBaseName)
                        DeleteReport(PathName)
                        If SQL.HServer <> "" Then DeleteTaskHistory(strBaseName, True)
                        ' Deleting the active task also clears the task name and the changed flag
                        ' and resets the task and GUI data, with their previous copies, from the
                        ' initial templates, so nothing of the deleted task stays in memory.
                        If blnActiveTask Then
                            WRK.JustName = ""
                            TSK.TaskChanged = False
                            BDT = CloneObj(BDT_Init)
                            BDT_Prev = CloneObj(BDT_Init)
                            GUI = CloneObj(GUI_Init)
                            GUI_Prev = CloneObj(GUI_Init)
                            InitReconVariables()
                            InitSolverVariables()
                        End If
                        ' The recent-task menu is rebuilt from RECON.TSK after every confirmed
                        ' task deletion.
                        PrevRuns_Fill(PathTo.Conf & "RECON.TSK")
                        Deleted = True
                    End If
            Case 3
                ' Mode 3 removes only the .ACCDB history and then refreshes HDB.Present.
                If AnswerIsOK(UCase(Msg(612)) & " " & strBaseName & ".ACCDB", Msg(611)) Then
                    KillHistoryFile(PathName, strBaseName)
                    HDB.Present = IsHistPresent("")
                    Deleted = True
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Opens the selection list of kind "TIV" with AuxType preselected. Only Cancel returns False;
    ''' any other result returns True and copies SEL.SelID into DefAuxUt. AuxType itself is not
    ''' changed.
    ''' </summary>
    Public Function IsVarTypeSelected(ByRef AuxType As String, Optional ByRef DefAuxUt As String = "") As Boolean
        Dim formSELECT As New frmSelec
        Dim DialogResult As System.Windows.Forms.DialogResult
        Dim TheType As String
        SEL.DstTP = "TIV"
        SEL.SelID = AuxType

        DialogResult = formSELECT.ShowDialog
        If DialogResult = System.Windows.Forms.DialogResult.Cancel Then Exit Function
            TheType = SEL.SelID
            DefAuxUt = TheType

        IsVarTypeSelected = True

        End Function
        ''' <summary>
        ''' Opens the selection list of kind "VTP" with AuxType preselected. Only OK continues:
        ''' AuxType takes the selected type and DefAuxUt that type's task unit from GetAuxTaskUnit,
        ''' and the result is True.
        ''' </summary>
        Public Function IsAuxTypeSelected(ByRef AuxType As String, Optional ByRef DefAuxUt As String = "") As Boolean
            Dim formSELECT As frmSelec
            Dim DialogResult As System.Windows.Forms.DialogResult
            Dim TheUnit As String
        SEL.DstTP = "VTP"
        SEL.SelID = AuxType
        formSELECT = New frmSelec
            DialogResult = formSELECT.ShowDialog
            If DialogResult <> System.Windows.Forms.DialogResult.OK Then Exit Function
            AuxType = SEL.SelID
            TheUnit = GetAuxTaskUnit(AuxType)
            DefAuxUt = TheUnit

            IsAuxTypeSelected = True

        End Function
        ''' <summary>
        ''' Maps an auxiliary type code to the unit the task uses for that quantity, taken from
        ''' BDT.U. "HTC" is built by GetHtcBaseUnit, and any other code, including an empty one,
        ''' gives "1". The match is case-sensitive, so "m" falls to the default.
        ''' </summary>
        Public Function GetAuxTaskUnit(ByVal AuxType As String) As String
            Dim TheUnit As String
            Select Case AuxType
                Case "M"
                    TheUnit = BDT.U.Mass
            Case "ML"
                    TheUnit = BDT.U.Mole
            Case "VL"
                    TheUnit = BDT.U.Volu
            Case "CT"
                    TheUnit = BDT.U.Cnt
            Case "C"
                    TheUnit = BDT.U.Conc
            Case "L"
                    TheUnit = BDT.U.Leng
            Case "D"
                    TheUnit = BDT.U.Dens
                Case "DV"
                    TheUnit = BDT.U.Visc
                Case "H"
                    TheUnit = BDT.U.Heat
                Case "SE"
                    TheUnit = BDT.U.Spen
                Case "HTC"
                    TheUnit = GetHtcBaseUnit()
                 Case Else
                    TheUnit = "1"
            End Select
            Return TheUnit
        End Function
        ''' <summary>
        ''' Fills TM, opens frmDate and returns True only on OK. TM is reset from TM_Init before and
        ''' after, and PAR.TabIdx is saved and restored, so the date form leaves no state behind. A
        ''' balance step under 60 switches from hours to minutes, and the day-start hour is read
        ''' only when the step is over 60, so a step of exactly 60 keeps 0. On OK strDate is rebuilt
        ''' as the date, followed by a space and the time when hours or minutes are in use.
        ''' </summary>
        Public Function DefineDate(ByVal strTitle As String, ByVal DateOnly As Boolean, ByVal BegTime As Boolean, ByRef strDate As String) As Boolean
            TM = CloneObj(TM_Init)
            Dim formDATE As frmDate
            Dim DialogResult As System.Windows.Forms.DialogResult
            Dim PrevTabIdx As Integer
            PrevTabIdx = PAR.TabIdx
        PAR.TabIdx = 1          'vybrana karta najednou

            TM.DateOnly = DateOnly
            TM.DateHours = Not TM.DateOnly
            If BDT.BalStep < 60 Then
                TM.DateHours = False
                TM.Minutes = True
            End If

            If strDate <> "" Then
                ' An incoming value is split into its first 10 characters as the date and
                ' everything from the 12th character on as the time, so the 11th character is
                ' taken to be the separator.
                TM.DateValue = Left(strDate, 10)
                TM.HourValue = Mid(strDate, 12)
            End If

            TM.BegTime = BegTime
            TM.BalStep = BDT.BalStep
            TM.DayHour = 0
            If BDT.BalStep > 60 Then TM.DayHour = CInt(Val(BDT.DayHour1))
            TM.Title = strTitle
            TM.YearCount = Date.Today.Year - 2000
            formDATE = New frmDate
            DialogResult = formDATE.ShowDialog

        If DialogResult = System.Windows.Forms.DialogResult.OK Then
            strDate = TM.DateValue
            If TM.DateHours Or TM.Minutes Then
                strDate = TM.DateValue & " " & TM.HourValue
            End If
        End If

            PAR.TabIdx = PrevTabIdx
            TM = CloneObj(TM_Init)
            DefineDate = (DialogResult = System.Windows.Forms.DialogResult.OK)

        End Function
        ''' <summary>
        ''' Clears the current task's history after a Yes. Without a history server, the task's
        ''' .ACCDB file is deleted. With a server, the task's history there is deleted and
        ''' HDB.TaskIdx is reset to 0. HDB.Present is recomputed whether or not anything was
        ''' deleted.
        ''' </summary>
        Public Sub ClearTaskHistTables()
            Dim DialogResult As System.Windows.Forms.DialogResult
            Dim TaskCapt As String
            Dim strActMess As String
        TaskCapt = GetTaskCapt(False, False)
        If SQL.HServer = "" Then

            strActMess = Msg(1796) & ": "
            strActMess &= vbCrLf & WRK.Path & WRK.JustName & ".ACCDB"
            strActMess &= vbCrLf & vbCrLf & Msg(611)
            If AnswerIsYes(TaskCapt, strActMess) Then
                Call KillHistoryFile(WRK.Path, WRK.JustName)
            End If
        Else
            TaskCapt = Msg(1796) & String.Format(" :  {0} ""{1}""", Msg(1310), SQL.HServer)
            strActMess = String.Format("{0} ""{1}"": ", Msg(12), WRK.JustName)
            strActMess &= vbCrLf & vbCrLf & String.Format("{0} :   {1}", Msg(1799), Msg(614))
            If AnswerIsYes(TaskCapt, strActMess) Then
                Call DeleteTaskHistory(WRK.JustName, False)
                HDB.TaskIdx = 0
            End If
        End If

        HDB.Present = IsHistPresent("")
        End Sub
        ''' <summary>
        ''' Deletes a history that the user chooses. Without a server, the user picks a .MDB or
        ''' .ACCDB file and DeleteAll mode 3 asks for confirmation before removing it. With a
        ''' server, the user picks a task history from the "HST" list, with the current task
        ''' preselected, and it is deleted without a further question.
        ''' </summary>
        Public Sub DeleteAnyTaskHistories()
            Dim SelectedHist As String

            If SQL.HServer = "" Then
                Dim TheFile As String
                Dim Patt As String = "*.MDB;*.ACCDB"
                Dim CurrDir As String
                CurrDir = WRK.Path
                If WRK.Path = "" Then CurrDir = PathTo.Task
                Dim OpenFileDialog1 As New System.Windows.Forms.OpenFileDialog
                With OpenFileDialog1
                    .Title = Msg(792)
                    .Filter = "History files (" & Patt & ") |" & Patt
                    .InitialDirectory = CurrDir
                    .Multiselect = False
                End With
                If OpenFileDialog1.ShowDialog <> System.Windows.Forms.DialogResult.OK Then Exit Sub
                If OpenFileDialog1.FileName = "" Then Exit Sub
                TheFile = System.IO.Path.GetFileName(OpenFileDialog1.FileName)
                CurrDir = (System.IO.Path.GetDirectoryName(OpenFileDialog1.FileName) & "").Trim
                If CurrDir = "" Then Exit Sub
                DeleteAll(3, CurrDir, TheFile)
            Else
                Dim DialogResult As System.Windows.Forms.DialogResult

                SEL.DstTP = "HST"
                SEL.SelID = WRK.JustName
                Dim formSELECT = New frmSelec

                DialogResult = formSELECT.ShowDialog
                If DialogResult <> Windows.Forms.DialogResult.OK Then Exit Sub


                SelectedHist = SEL.SelID
                Call DeleteTaskHistory(SelectedHist, False)

            End If
        End Sub
        ''' <summary>
        ''' Lets the user choose a unit, starting from Unit, and returns it; any cancel returns the
        ''' original Unit. GetVarType gives the unit's kind and, for kind "V", the underlying type
        ''' in TheType. The kind sets SEL.DstTP, the list filter that frmSelec reads. An
        ''' unrecognised unit (kind "") first asks which quantity is meant, and "V" there asks for
        ''' the type as well. Any other kind beeps and exits.
        ''' </summary>
        Public Function GetAuxUnit(ByVal Unit As String) As String
            Dim TheType As String = ""
            Dim TheUnit As String = ""
            Dim NewUnit As String
            Dim NewType As String
            Dim UnitType As String
        SEL.SelID = Unit
            UnitType = GetVarType(Unit, TheType)
            NewUnit = BaseUnit(UnitType)
            If UnitType = "V" Then NewUnit = BaseUnit(TheType)
            ' The default filter is the kind followed by "U*". Mass flow instead offers mass and
            ' molar flow units together, and heat flow uses the "~" suffix.
            SEL.DstTP = UnitType & "U*"

            Select Case UnitType
            Case "MF"
                    SEL.DstTP = "MFU+MLFU*"
            Case "HF"
                    SEL.DstTP = UnitType & "U~"
            Case "H", "T", "P", "X"
                    SEL.DstTP = UnitType & "U*"
                ' For kind "V" the list is filtered by the underlying type, and NewUnit keeps the
                ' original unit as the fallback proposal.
                Case "V"
                    TheUnit = TheType
                    NewUnit = Unit

                    SEL.DstTP = TheUnit & "U*"

            Case ""
                    SEL.DstTP = "STRAPVAR"
                    Dim formSELECT = New frmSelec
                    Dim DialogResult = formSELECT.ShowDialog
                    If DialogResult <> Windows.Forms.DialogResult.OK Then
                        GetAuxUnit = Unit : Exit Function
                    End If

                    Select Case SEL.SelID
                        Case "MF"
                            SEL.DstTP = "MFU+MLFU"

                    Case "V"
                            SEL.DstTP = "VTP*"
                            SEL.SelID = ""
                            formSELECT = New frmSelec
                            DialogResult = formSELECT.ShowDialog
                            If DialogResult <> Windows.Forms.DialogResult.OK Then
                                GetAuxUnit = Unit : Exit Function
                            End If
                            ' A placeholder of the form "<...>" chosen as the type ends the dialog
                            ' and returns the original unit.
                            If SEL.SelID Like "<*>" Then GetAuxUnit = Unit : Exit Function
                            SEL.DstTP = SEL.SelID & "U"
                            SEL.SelID = BaseUnit(SEL.SelID)
                        Case Else
                            SEL.DstTP = SEL.SelID & "U"
                    End Select

            Case Else
                    ErrBeep()
                    Exit Function
            End Select

            ' Shows the unit list until a real unit is chosen. Choosing "U" switches the list to
            ' "AU*" and shows it again. For kind "V", a "<...>" placeholder opens the type
            ' selection, which sets a new filter and a proposed base unit before the loop repeats.
            ' Any other choice ends the loop and is returned.
            Do
                Dim formSELECT = New frmSelec
                Dim DialogResult = formSELECT.ShowDialog()
                If DialogResult <> Windows.Forms.DialogResult.OK Then
                    GetAuxUnit = Unit : Exit Function
                End If

            If UnitType = "V" And SEL.SelID Like "<*>" Then
                Dim PrevTheUnit As String = TheUnit
                SEL.SelID = TheUnit
                TheUnit = "U"
                ' IsAuxTypeSelected sets SEL.SelID to the chosen type and NewUnit to that type's
                ' task unit; when the unit comes back empty, the type's base unit is proposed
                ' instead.
                If Not IsAuxTypeSelected(SEL.SelID, NewUnit) Then GetAuxUnit = Unit : Exit Function
                If TheUnit Like "<*>" Then GetAuxUnit = TheUnit : Exit Function
                TheUnit = PrevTheUnit
                    If SEL.SelID Like "<*>" Then GetAuxUnit = SEL.SelID : Exit Function
                    If NewUnit = "" Then NewUnit = BaseUnit(SEL.SelID)

                    SEL.DstTP = SEL.SelID & "U"
                    SEL.SelID = NewUnit
                Else
                    If SEL.SelID = "U" Then
                        SEL.DstTP = "AU*"
                    Else
                        NewType = SEL.SelID
                        Exit Do
                    End If
                End If

            Loop
            GetAuxUnit = NewType
        End Function
    ''' <summary>
    ''' Window placement values of SetWindowPos.
    ''' </summary>
    Public Enum HWND As Short
        TOPMOST = -1
        NOTOPMOST = -2
    End Enum

    ''' <summary>
    ''' Flags for SetWindowPos: NOSIZE (1) keeps the current size and NOMOVE (2) the current
    ''' position.
    ''' </summary>
    Public Enum SWP As Short
        NOSIZE = 1
        NOMOVE = 2
    End Enum

    ''' <summary>
    ''' Takes the form's window out of the topmost z-order band by passing HWND.NOTOPMOST to
    ''' SetWindowPos.
    ''' </summary>
    Public Sub MakeNonTopmost(ByRef theForm As Form)
        SetWindowPos(theForm.Handle.ToInt32, HWND.NOTOPMOST, 0, 0, 0, 0, -1)
    End Sub
    ''' <summary>
    ''' NOMOVE Or NOSIZE gives flags 3, so SetWindowPos ignores the zero position and size and
    ''' changes only the z-order, putting the window above all non-topmost windows.
    ''' </summary>
    Public Sub MakeTopmost(ByVal theForm As Form)
        Dim lngHwnd As Int32
        lngHwnd = theForm.Handle.ToInt32
        SetWindowPos(lngHwnd, HWND.TOPMOST, 0, 0, 0, 0, (SWP.NOMOVE Or SWP.NOSIZE))
    End Sub
    ''' <summary>
    ''' Hides all five recent-task menu items, loads the list from TheFile and shows the loaded
    ''' entries. Hiding first means slots left untouched by PrevRuns_Update stay hidden.
    ''' </summary>
    Public Sub PrevRuns_Fill(ByVal TheFile As String)
        '19/02/06   11:55  SP nahrazeno
        With frmGUI
            .mnuTask18.Visible = False
            .mnuTask19.Visible = False
            .mnuTask20.Visible = False
            .mnuTask21.Visible = False
            .mnuTask22.Visible = False

            PrevRuns_Load(TheFile)
            PrevRuns_Update()
        End With
        '19/02/06   11:55  EP
    End Sub
    ''' <summary>
    ''' Shows at most five recent tasks in mnuTask18 to mnuTask22. Each label is "&amp;n " followed
    ''' by the full path shortened to 30 characters, where "&amp;" makes the digit the menu's access
    ''' key. PrevTasks arrays are zero-based, hence i - 1, and entries beyond the fifth are ignored.
    ''' With G_PrivTasks the first loop stops before touching any item, and the second hides only
    ''' the slots above Pocet.
    ''' </summary>
    Public Sub PrevRuns_Update()
            Dim SFileName As String
            Dim i As Integer
            With frmGUI

                For i = 1 To PrevTasks.Pocet
                    If G_PrivTasks Then Exit For

                    SFileName = System.IO.Path.Combine(PrevTasks.Cesta(i - 1), PrevTasks.Jmeno(i - 1))
                    Select Case i
                        Case 1
                            .mnuTask18.Text = "&" & i & " " & LimitFileName(SFileName, 30)
                            .mnuTask18.Visible = True
                        Case 2
                            .mnuTask19.Text = "&" & i & " " & LimitFileName(SFileName, 30)
                            .mnuTask19.Visible = True
                        Case 3
                            .mnuTask20.Text = "&" & i & " " & LimitFileName(SFileName, 30)
                            .mnuTask20.Visible = True
                        Case 4
                            .mnuTask21.Text = "&" & i & " " & LimitFileName(SFileName, 30)
                            .mnuTask21.Visible = True
                        Case 5
                            .mnuTask22.Text = "&" & i & " " & LimitFileName(SFileName, 30)
                            .mnuTask22.Visible = True
                    End Select
                Next

                ' Hides the slots above the number of loaded tasks; when Pocet is 5 or more this
                ' loop does not run.
                For i = PrevTasks.Pocet + 1 To 5
                    Select Case i
                        Case 1
                            .mnuTask18.Visible = False
                        Case 2
                            .mnuTask19.Visible = False
                        Case 3
                            .mnuTask20.Visible = False
                        Case 4
                            .mnuTask21.Visible = False
                        Case 5
                            .mnuTask22.Visible = False
                    End Select
                Next
            End With
    End Sub
    ''' <summary>
    ''' Builds a plain-text task summary: the description in quotes followed by a blank line, then
    ''' one "label: count" line, ending in LF, for each collection with a non-zero count. An empty
    ''' task gives "". Example: no description, 12 streams and 3 nodes give two lines, the stream
    ''' count and then the node count. The yield label has "&amp;" removed so an access-key marker
    ''' does not show in the text.
    ''' </summary>
    Public Function GetTaskInfo() As String
        Dim strTaskInfo As String = ""
        If BDT.Desc <> "" Then strTaskInfo = """" & BDT.Desc & """" & vbLf & vbLf
        If BDT.Strm.n <> 0 Then strTaskInfo &= Msg(877) & ": " & BDT.Strm.n.ToString & vbLf
        If BDT.C.n <> 0 Then strTaskInfo &= Msg(408) & ": " & BDT.C.n.ToString & vbLf
        If BDT.Reac.n <> 0 Then strTaskInfo &= Msg(874) & ": " & BDT.Reac.n.ToString & vbLf
        If BDT.Node.n <> 0 Then strTaskInfo &= Msg(100) & ": " & BDT.Node.n.ToString & vbLf
        If BDT.HNode.n <> 0 Then strTaskInfo &= Msg(249) & ": " & BDT.HNode.n.ToString & vbLf
        If BDT.RNode.n <> 0 Then strTaskInfo &= Msg(101) & ": " & BDT.RNode.n.ToString & vbLf
        If BDT.Exch.n <> 0 Then strTaskInfo &= Msg(153) & ": " & BDT.Exch.n.ToString & vbLf
        If BDT.T.n <> 0 Then strTaskInfo &= Msg(243) & ": " & BDT.T.n.ToString & vbLf
        If BDT.P.n <> 0 Then strTaskInfo &= Msg(1579) & ": " & BDT.P.n.ToString & vbLf
        If BDT.X.n <> 0 Then strTaskInfo &= Msg(872) & ": " & BDT.X.n.ToString & vbLf
        If BDT.Eps.n <> 0 Then strTaskInfo &= Msg(868) & ": " & BDT.Eps.n.ToString & vbLf
        If BDT.A.n <> 0 Then strTaskInfo &= Msg(261) & ": " & BDT.A.n.ToString & vbLf
        If BDT.F.n <> 0 Then strTaskInfo &= Msg(875) & ": " & BDT.F.n.ToString & vbLf
        If BDT.UDE.n <> 0 Then strTaskInfo &= Msg(1876) & ": " & BDT.UDE.n.ToString & vbLf
        If BDT.Group.n <> 0 Then strTaskInfo &= Msg(534) & ": " & BDT.Group.n.ToString & vbLf    'seskupení
        If BDT.Yield.n <> 0 Then strTaskInfo &= Msg(2232).Replace("&", "") & ": " & BDT.Yield.n.ToString & vbLf
        If BDT.Com.n <> 0 Then strTaskInfo &= Msg(692) & ": " & BDT.Com.n.ToString & vbLf
        Return strTaskInfo
    End Function

End Module
End Namespace
