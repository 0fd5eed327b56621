' Runs a Monte-Carlo series: the base calculation (RunBase) is repeated a chosen number of times,
' each time for the next time period, and each run's status, Qmin and iteration figures are
' gathered into a per-run table and a summary. Load snapshots the globals BDT, WRK, SLV, BDT_Vari,
' HDB and SQL.HServer into the *_Orig fields. RunMonte rebuilds BDT and SLV from those snapshots
' before every run, and RestoreOriginals writes all of them back when the form closes or fails to
' load. Results go from FillMonteRow into ResArr, then to fixed-width text through SaveResArray
' and SaveResArray2, and finally to a two-sheet workbook through CreateExcel. L_Running blocks
' closing and a second start, while L_Stop and G_Stop end the loop between runs.
Namespace Torlafen.Net
Public Class frmMonte
    ''' <summary>
    ''' Set by the Stop button and read once per iteration, after APP_DoEvents and before the next
    ''' run starts; RunMonte clears it again at its end.
    ''' </summary>
    Dim L_Stop As Boolean
    ''' <summary>
    ''' True only inside RunMonte's loop and summary; while set, Start is ignored, closing is
    ''' cancelled and FormClosed skips RestoreOriginals.
    ''' </summary>
    Dim L_Running As Boolean
    ''' <summary>
    ''' Run counts offered in List1, in the same order as its rows, so List1.SelectedIndex indexes
    ''' this array directly.
    ''' </summary>
    Dim L_Number() As Integer
    Dim L_HServer As String
    Dim L_JustName As String
    Dim L_FileACCDB As String                                'the file name of Access database with MC history
    ''' <summary>
    ''' Path of the text report; if RF.LOG cannot be copied to it, it is replaced by RF.LOG itself.
    ''' </summary>
    Dim L_TaskMCA As String
    Dim L_TaskXLS As String
    ''' <summary>
    ''' Snapshots filled by StoreOriginals through CloneObj and CloneHDB; RestoreOriginals writes
    ''' them back, and RunMonte rebuilds BDT and SLV from them before every run.
    ''' </summary>
    Dim BDT_Orig As TypeBDT
    Dim WRK_Orig As TypeWRK
    Dim SLV_Orig As TypeSLV
    Dim HDB_Orig As New TypeHDB
    Dim BDT_Vari_Orig As TypeBDT

    ''' <summary>
    ''' Any error jumps to Fin, where G_LoadErr records the failure so that Activated can restore
    ''' the globals and cancel the dialog.
    ''' </summary>
    Private Sub frmMonte_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        Dim tc1 As Integer
        Dim vStr As String, fmt As String
        Dim TtlMsc As Double
        Dim BaseRunSpan As TimeSpan
        Dim vntItems() As String
        Dim strMDB As String                                    'name of the file JustName.mdb
        '
        On Error GoTo Fin
        CursorWait2Current()                              'cursor to hourglass

        Font = GetFontObj(Font, CFG.Charset, CFG.FName)

        ' Must run before WRK.JustName is changed below; otherwise the snapshot would already hold
        ' the "@MC" name and RestoreOriginals could not undo it.
        StoreOriginals()
        '
        SQL.HServer = ""
        L_JustName = WRK_Orig.JustName

        '
        WRK.JustName &= "@MC"
        L_FileACCDB = WRK.Path & WRK.JustName & ".ACCDB"
        ' When only the older .MDB exists for the "@MC" name, IsHistConverted is invoked on it.
        If Not FilePresent(L_FileACCDB) Then
            strMDB = WRK.Path & WRK.JustName & ".MDB"
            If FilePresent(strMDB) Then
                If IsHistConverted(WRK.JustName) Then

                End If
            End If
        End If
        '
        L_Number = {1, 10, 20, 50, 100, 200, 500, 1000, 2000, 5000, 10000, 20000}
        ' With a 1440 step (per day), ReDim Preserve to upper bound 8 keeps the first nine counts,
        ' 1 to 2000, and drops 5000, 10000 and 20000.
        If BDT.BalStep = 1440 Then ReDim Preserve L_Number(8)
        '
        BaseRunSpan = Dtm.Finish.Subtract(Dtm.start)
        TtlMsc = BaseRunSpan.TotalMilliseconds               'total milliseconds taken for base run
        List1.Items.Clear()
        For tc1 = 0 To UBound(L_Number)
            ' Each row is a 100-character padded string: the count ends at column 9, "|" sits at
            ' column 17 and the estimate starts at column 21; e.g. "500" has length 3, so it is
            ' written from column 7.
            vStr = Space(100)
            fmt = L_Number(tc1)
            Mid(vStr, 10 - Len(fmt)) = fmt
            If TtlMsc > 0 Then
                ' Seconds = count × base milliseconds / 1000; e.g. 200 runs with a 1500 ms base
                ' run give 300 s for GetTimeString.
                fmt = GetTimeString(L_Number(tc1) * TtlMsc / 1000)
                Mid(vStr, 21) = fmt
            Else
                ' With a zero or negative base-run time no estimate can be computed, so Msg(2034)
                ' is shown instead.
                Mid(vStr, 21) = Msg(2034)
            End If

            Mid(vStr, 17) = "|"
            List1.Items.Add(vStr)
        Next
        '
        ReDim vntItems(2)
        vntItems(0) = "1"
        vntItems(1) = "2"
        vntItems(2) = "3"
        AddVectorItems(cboSQP, vntItems)
        cboSQP.SelectedIndex = GetVectorIdx(0, SLV.SQP.ToString, vntItems)
        ' RunMonte writes the box back as SQPD = Abs(CInt(Checked)), which gives 0 or 1.
        chkQuadratic.Checked = (SLV.SQPD <> 0)
        ' Column 0 holds ten times the factor shown in column 1 (5 ↔ 0.5 … 50 ↔ 5.0); the
        ' selection is found from G_TimesMC × 10, and RunMonte divides the selected value by 10.
        Dim perturb(4, 1) As String
        perturb(0, 0) = "5"
        perturb(1, 0) = "10"
        perturb(2, 0) = "20"
        perturb(3, 0) = "30"
        perturb(4, 0) = "50"
        perturb(0, 1) = "0.5"
        perturb(1, 1) = "1.0"
        perturb(2, 1) = "2.0"
        perturb(3, 1) = "3.0"
        perturb(4, 1) = "5.0"
        AddArrayItems2(cboPerturb, perturb, 1, 0)
        ' A zero factor would match no entry, so it defaults to 1, which selects the "10" / "1.0"
        ' entry.
        If G_TimesMC = 0 Then
            G_TimesMC = 1
        End If
        cboPerturb.SelectedIndex = GetObjectIdx2(Str(G_TimesMC * 10), cboPerturb)
        '
        L_Running = False
        L_Stop = False
        cmdStart.Enabled = False
        cmdTrend.Enabled = False
        '
        sepStop.Visible = False
        cmdStop.Visible = False
        ProgressBar1.Visible = False

        SetHelpID(Me, 109)
        DescForm()
        MessBar(Me, "")
        Label4.Text = ""
' Reached both normally and after an error; Err.Number is non-zero only when an error occurred.
Fin:
        CursorDefault2Current()
        G_LoadErr = (Err.Number <> 0)
    End Sub
    ''' <summary>
    ''' Load failed, so the globals are put back and the dialog is cancelled before the user can
    ''' act.
    ''' </summary>
    Private Sub frmMonte_Activated(sender As Object, e As System.EventArgs) Handles MyBase.Activated
        If G_LoadErr Then
            RestoreOriginals()
            '
            ErrBeep()
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
        '
    End Sub
    Private Sub frmMonte_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' The close request is refused during a run; RunMonte also disables the Close button.
        If L_Running Then e.Cancel = True
    End Sub
    Private Sub frmMonte_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Globals are restored only when no run is active.
        If L_Running Then
            Me.DialogResult = Windows.Forms.DialogResult.None
        Else
            RestoreOriginals()
        End If
    End Sub
    Private Sub cmdStart_Click(sender As System.Object, e As System.EventArgs) Handles cmdStart.Click
        ' Ignores a second start and starts nothing without a row, since RunMonte indexes L_Number
        ' with SelectedIndex.
        If L_Running Then Exit Sub
        If List1.SelectedIndex < 0 Then Exit Sub
        '
        RunMonte()
    End Sub
    Private Sub cmdStop_Click(sender As System.Object, e As System.EventArgs) Handles cmdStop.Click
        ' Only raises the flags; RunMonte sees them at its next check, so the run already in
        ' progress finishes first.
        L_Stop = True
        G_Stop = True
    End Sub
    Private Sub cmdHelp_Click(sender As System.Object, e As System.EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Tag.ToString)
    End Sub
    Private Sub cmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles cmdClose.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub cmdTrend_Click(sender As System.Object, e As System.EventArgs) Handles cmdTrend.Click
        ViewMonteTrends()
    End Sub
    Private Sub List1_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles List1.SelectedIndexChanged
        cmdStart.Enabled = True
        ' Unlike the Click handlers, this enables Trend on the file's presence alone, without
        ' requiring chkDatabase.
        cmdTrend.Enabled = FilePresent(L_FileACCDB)
    End Sub
    Private Sub List1_Click(sender As System.Object, e As System.EventArgs) Handles List1.Click
        cmdStart.Enabled = True
        cmdTrend.Enabled = FilePresent(L_FileACCDB) And chkDatabase.Checked
    End Sub
    Private Sub List1_DoubleClick(sender As System.Object, e As System.EventArgs) Handles List1.DoubleClick
        cmdStart.Enabled = True
        cmdTrend.Enabled = FilePresent(L_FileACCDB) And chkDatabase.Checked
        ' A double-click both selects a row and starts the run at once.
        cmdStart_Click(Nothing, Nothing)
    End Sub

    Private Sub cboSQP_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboSQP.SelectedIndexChanged

    End Sub

    Private Sub chkDatabase_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkDatabase.CheckedChanged
        cmdTrend.Enabled = FilePresent(L_FileACCDB) And chkDatabase.Checked
    End Sub

    ''' <summary>
    ''' Fills captions from Msg texts; "&amp;" is stripped from button captions so no access-key
    ''' marker is shown.
    ''' </summary>
    Sub DescForm()
        Text = GetTaskCapt(False)

        Label1.Text = Msg(2031)
        Label2.Text = Msg(2032)
        Label3.Text = Msg(2033)

        cmdStart.Text = Msg(571).Replace("&", "")
        cmdTrend.Text = Msg(1986)
        cmdStop.Text = Msg(572).Replace("&", "")
        cmdHelp.Text = Msg(643).Replace("&", "")
        cmdClose.Text = Msg(183).Replace("&", "")
        chkQuadratic.Text = Msg(921)
        lblSQP.Text = Msg(2010)
        chkDatabase.Text = Msg(694) & " (" & Msg(1480) & ") "
        lblPerturb.Text = lblPerturb.Text
    End Sub
    ''' <summary>
    ''' Returns the period start reached by stepping back Steps periods from a base time; RunMonte
    ''' then moves forward one period per run with GetEndDtm.
    ''' </summary>
    Function GetInitDate(ByVal Steps As Integer) As Date
        Dim dtStart As Date
        Dim DateOK As Boolean
        Dim ii As Integer
        '
        If BDT.BalTime2 <> "" Then
            BDT.BalTime1 = GetBalTime1(BDT.BalTime2)
            dtStart = GetWinDateTime(BDT.BalTime1, DateOK)
        Else
            If BDT.BalStep = 1440 Then                                    'period is per day
                dtStart = Today.AddDays(-1)
            Else
                ' Today.AddHours(Now.Hour) truncates to the current full hour, e.g. 14:37 gives
                ' 14:00, before GetBegDtm is applied.
                dtStart = GetBegDtm(Today.AddHours(Now.Hour))                        'get the starting (current) time
            End If
        End If
        '
        For ii = 1 To Steps                         'step backward in time
            dtStart = GetBegDtm(dtStart)
        Next
        '
        GetInitDate = dtStart
    End Function
    ''' <summary>
    ''' Closes any open history and copies the "TEMP_HST" .ACCDB template with CopyTaskFile;
    ''' RunMonte calls this once at the start of every series.
    ''' </summary>
    Public Sub CreateHistoryMC()
        CursorWait2Current()                             'cursor to hourglass

        CloseHistory()                              'close original history if open
        CopyTaskFile(PathTo.Conf, "TEMP_HST", ".ACCDB", "")
        '
        CursorDefault2Current()                ' cursor to previous status
    End Sub
    ''' <summary>
    ''' Opens history through HistOpenOK(3) with G_MonteCarlo temporarily true and TSK.AutoTime2
    ''' temporarily set to the original BalTime2; both are reset afterwards and the history is
    ''' closed again.
    ''' </summary>
    Sub ViewMonteTrends()
        '-rather than code the task to be processed here, I just call 
        '-the global history function that exists already because both jobs
        '-are using history trends and sending them to excel

        CloseHistory()                              'close original history if open
        '
        Dim BDT_TMP As TypeBDT
        Dim bt2 As String
        '
        '-this section is needed because HistOpenOK will fail on clearing
        '-the next BDT record due to the active Monte-Carlo flag
        G_MonteCarlo = True                                      'just for HistOpenOK
        BDT_TMP = CType(CloneObj(BDT), TypeBDT)
        bt2 = TSK.AutoTime2
        TSK.AutoTime2 = BDT_Orig.BalTime2
        ' TSK.AutoTime2 is saved in bt2 first so the caller's value is put back right after this
        ' call.
        If Not HistOpenOK(3) Then

        End If
        TSK.AutoTime2 = bt2
        ' If opening history altered BDT, BDT_Orig takes the new values so that RestoreOriginals
        ' keeps them on close.
        If IsBDTChanged(BDT_TMP, "") Then
            BDT_Orig = CType(CloneObj(BDT), TypeBDT)
        End If

        BDT_TMP = CType(CloneObj(BDT_Init), TypeBDT)
        '
        G_MonteCarlo = False
        CloseHistory()                              'close original history if open
    End Sub
    ''' <summary>
    ''' Writes the per-run table as text; row 0 (headers) carries Mess2, the dashed separator line,
    ''' then come rows 1 to the upper bound, then two blank spacer lines.
    ''' </summary>
    Sub SaveResArray(ByVal Mess2 As String, ByVal ResArr(,) As String)  '10.4.2012
        Dim ii As Integer
        If Not IsArrayOK(ResArr) Then Exit Sub
        ' An empty first cell of the header row means the table was never filled, so nothing is
        ' written.
        If ResArr(0, 1) = "" Then Exit Sub
        '
        ii = 0
        ' Column 2 is always passed as "", and ResArr's column 2 is not read.
        SaveResults(ResArr(ii, 1), "", ResArr(ii, 3), ResArr(ii, 4), ResArr(ii, 5), ResArr(ii, 6), ResArr(ii, 7), ResArr(ii, 8), Mess2)
        For ii = 1 To UBound(ResArr)
            SaveResults(ResArr(ii, 1), "", ResArr(ii, 3), ResArr(ii, 4), ResArr(ii, 5), ResArr(ii, 6), ResArr(ii, 7), ResArr(ii, 8), "")
        Next
        SaveResults("", "", "", "", "", "", "", "", "")
        SaveResults("", "", "", "", "", "", "", "", "")
    End Sub
    ''' <summary>
    ''' Builds an 11×5 summary array (rows 0–10, with column 0 unused) and writes it. Rows 4 and 8
    ''' are blank spacers. ByRef lets RunMonte edit row 3 afterwards and pass the array to
    ''' CreateExcel.
    ''' </summary>
    Sub SaveResArray2(ByVal ii As Integer, ByVal strAvg As String, ByVal strMax As String, ByVal ColMax As String, ByVal Col3 As String, ByVal Col4 As String, ByVal strQmin As String, ByVal strQminCrit As String, ByVal strQminVar As String, ByVal strDoR As String, ByVal strStatCrit As String, ByVal Mess2 As String, ByRef ResArr2(,) As String)
        ReDim ResArr2(10, 4)
        '
        '-build array
        ResArr2(0, 1) = Msg(184)
        ResArr2(0, 2) = Msg(124)
        ResArr2(0, 3) = Msg(724)
        ResArr2(0, 4) = Msg(1141)

        ResArr2(1, 1) = "S-AVG"
        ResArr2(1, 2) = "Average Status"
        ResArr2(1, 3) = strAvg
        ResArr2(1, 4) = ""
        ResArr2(2, 1) = "S-MAX"
        ResArr2(2, 2) = "Maximum Status"
        ResArr2(2, 3) = strMax
        ' ii is the number of successful runs; with none, no worst-run reference is shown.
        ResArr2(2, 4) = CStr(IIf(ii > 0, ColMax, ""))

        ResArr2(3, 1) = "S-BAD(>1)"
        ResArr2(3, 2) = Col4
        ResArr2(3, 3) = Col3
        ResArr2(3, 4) = ""
        ResArr2(4, 1) = ""
        ResArr2(4, 2) = ""
        ResArr2(4, 3) = ""
        ResArr2(4, 4) = ""
        ResArr2(5, 1) = "Qmin-AVG"
        ResArr2(5, 2) = "Average Qmin"
        ResArr2(5, 3) = strQmin
        ResArr2(5, 4) = ""
        ResArr2(6, 1) = "Qmin-CRIT"
        ResArr2(6, 2) = "Qmin critical"
        ResArr2(6, 3) = strQminCrit
        ResArr2(6, 4) = ""
        ResArr2(7, 1) = "Qmin-VAR"
        ResArr2(7, 2) = "Qmin variance"
        ResArr2(7, 3) = strQminVar
        ResArr2(7, 4) = ""
        ResArr2(8, 1) = ""
        ResArr2(8, 2) = ""
        ResArr2(8, 3) = ""
        ResArr2(8, 4) = ""
        ResArr2(9, 1) = "DoR"
        ResArr2(9, 2) = Msg(1109, 0)
        ResArr2(9, 3) = strDoR
        ResArr2(9, 4) = ""
        ResArr2(10, 1) = "S-MEAN"
        ResArr2(10, 2) = "DoR/Qmin-CRIT"
        ResArr2(10, 3) = strStatCrit
        ResArr2(10, 4) = ""
        '
        '-pomocné proměnné
        Dim ii2 As Integer, Rkk2 As Integer '5.4.2012
        '
        Rkk2 = UBound(ResArr2)
        ii2 = 0
        SaveResults2(ResArr2(ii2, 1), ResArr2(ii2, 2), ResArr2(ii2, 3), ResArr2(ii2, 4), Mess2)
        For ii2 = 1 To Rkk2
            SaveResults2(ResArr2(ii2, 1), ResArr2(ii2, 2), ResArr2(ii2, 3), ResArr2(ii2, 4), "")
        Next
    End Sub
    ''' <summary>
    ''' Builds an 80-character line with fields starting at columns 1, 11, 15, 26, 30, 40, 49 and
    ''' 62. The Mid statement replaces characters without changing the length, so overlong fields
    ''' are cut off at column 80. The same line goes to both RF.LOG and L_TaskMCA.
    ''' </summary>
    Sub SaveResults(ByVal Col1 As String, ByVal Col2 As String, ByVal Col3 As String, ByVal Col4 As String, ByVal Col5 As String, ByVal Col6 As String, ByVal Col7 As String, ByVal Col8 As String, Optional ByVal Mess2 As String = "")
        Dim Txt As String
        Txt = Space(80)
        Mid(Txt, 1) = FmtTxt(Col1, 10)
        Mid(Txt, 11) = Col2
        Mid(Txt, 15) = FmtTxt(Trim(Col3), 10)
        Mid(Txt, 26) = Col4
        Mid(Txt, 30) = FmtTxt(Trim(Col5), 10)
        Mid(Txt, 40) = FmtTxt(Col6, 8)
        Mid(Txt, 49) = FmtTxt(Trim(Col7), 8)
        Mid(Txt, 62) = Col8
        If Mess2 <> "" Then
            AppendToFile(RF.LOG, Txt, Mess2)
            AppendToFile(L_TaskMCA, Txt, Mess2)
        Else
            AppendToFile(RF.LOG, Txt)
            AppendToFile(L_TaskMCA, Txt)
        End If

    End Sub
    ''' <summary>
    ''' Four-field version for the summary: fields start at columns 3, 14, 38 and 62 in an
    ''' 80-character line, written to both files.
    ''' </summary>
    Sub SaveResults2(ByVal Col1 As String, ByVal Col2 As String, ByVal Col3 As String, ByVal Col4 As String, Optional ByVal Mess2 As String = "")
        Dim Txt As String
        Txt = Space(80)
        Mid(Txt, 3) = FmtTxt(Col1, 10, True)
        Mid(Txt, 14) = Col2
        Mid(Txt, 38) = FmtTxt(Trim(Col3), 10)
        Mid(Txt, 62) = Col4
        If Mess2 <> "" Then
            AppendToFile(RF.LOG, Txt, Mess2)
            AppendToFile(L_TaskMCA, Txt, Mess2)
        Else
            AppendToFile(RF.LOG, Txt)
            AppendToFile(L_TaskMCA, Txt)
        End If
    End Sub
    Public Sub StoreOriginals()
        '
        L_HServer = SQL.HServer
        BDT_Orig = CType(CloneObj(BDT), TypeBDT)
        WRK_Orig = CType(CloneObj(WRK), TypeWRK)
        SLV_Orig = CType(CloneObj(SLV), TypeSLV)
        BDT_Vari_Orig = CType(CloneObj(BDT_Vari), TypeBDT)
        CloneHDB(HDB, HDB_Orig)

    End Sub
    ''' <summary>
    ''' Mirror of StoreOriginals; it is meaningful only after StoreOriginals has filled the *_Orig
    ''' fields.
    ''' </summary>
    Public Sub RestoreOriginals()
        SQL.HServer = L_HServer
        BDT = CType(CloneObj(BDT_Orig), TypeBDT)
        '
        WRK = CType(CloneObj(WRK_Orig), TypeWRK)
        SLV = CType(CloneObj(SLV_Orig), TypeSLV)
        BDT_Vari = CType(CloneObj(BDT_Vari_Orig), TypeBDT)
        CloneHDB(HDB_Orig, HDB)
    End Sub

    ''' <summary>
    ''' Uses exponent form when |dblVal| exceeds 10^(n1-1); with n1=8, n2=3, 12345678.9 goes to
    ''' FmtExp(...,1,2), while 123.4 goes to FmtNum(123.4,8,3).
    ''' </summary>
    Function GetValString(ByVal dblVal As Double, ByVal n1 As Integer, ByVal n2 As Integer) As String
        Dim strVal As String
        strVal = ""
        If Math.Abs(dblVal) > 10 ^ (n1 - 1) Then
            strVal = FmtExp(dblVal, 1, n2 - 1)
        Else
            strVal = FmtNum(dblVal, n1, n2)
        End If
        '
        GetValString = strVal
    End Function

    ''' <summary>
    ''' Maps Enter, Escape and F1 to Start, Close and Help; PerformClick does nothing on a disabled
    ''' button, so during a run these keys have no effect. The key is still passed to the base
    ''' class.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean

        'Mainform shortcuts
        If keyData = Keys.Enter Then
            '
            cmdStart.PerformClick()
        ElseIf keyData = Keys.Escape Then
            '
            cmdClose.PerformClick()
        ElseIf keyData = Keys.F1 Then
            '
            cmdHelp.PerformClick()
        End If
        '
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    ''' <summary>
    ''' Builds two sheets, a summary from ResArr2 and a per-run "MC" sheet from ResArr. For each
    ''' sheet the headers come from row 0, then row 0 and column 0 are removed and the data is
    ''' transposed before SaveExcelSheets.
    ''' </summary>
    Public Sub CreateExcel(ByVal ResArr(,) As String, ByVal ResArr2(,) As String)
        Dim col As Integer, row As Integer, ii As Integer
        Dim ExDif As Integer = 1                                                '5.4.2012
        Dim h1() As String, w1() As String
        Dim tName(ExDif) As String                                              '7.6.2010
        Dim tSheets(ExDif) As String                                           '7.6.2010
        ' Per-sheet jagged arrays: index 0 is the summary sheet, index 1 the per-run sheet.
        Dim tRow1(ExDif)(,) As String                                           '5.4.2012
        Dim tHead(ExDif)() As String                                            '7.6.2010
        Dim tFormats(ExDif)() As String                                         '5.4.2012
        '
        tRow1(0) = Nothing
        tRow1(1) = Nothing
        '
        row = UBound(ResArr2)
        col = UBound(ResArr2, 2)
        tName(0) = Label1.Text & ": " & UCase(Msg(2038))
        tSheets(0) = Msg(2038, 0)
        ReDim h1(col)
        ReDim w1(col)
        For ii = 1 To col
            w1(ii) = "@"                                   ' .. text format for 2D array
        Next
        ' The value column gets no text format, so its numbers keep number formatting.
        w1(3) = ""                                                      'because of dots formatting for a number
        h1(1) = ResArr2(0, 1)                                         'row 0 is tHead
        h1(2) = ResArr2(0, 2)                                         'row 0 is tHead
        h1(3) = ResArr2(0, 3)                                         'row 0 is tHead
        h1(4) = ResArr2(0, 4)                                         'row 0 is tHead
        tHead(0) = h1                                                       'tHead(0) is header column sheet 1
        tFormats(0) = w1                                                    'tFormats(0) is default format array col 1
        tRow1(0) = ResArr2                                    'tRow1(0) is first sheet 2D array (without tHead) 
        '
        '-It is usefull to take away columns we do not need
        DelRowsArray2D(tRow1(0), 0, 1)                      '1 row 0 is tHead
        DelColsArray2D(tRow1(0), 0, 1)
        tRow1(0) = GetTranspArray(tRow1(0))

        tRow1(1) = ResArr
        ' Column 4 is deleted before column 2 so that index 4 still addresses its original column;
        ' this leaves columns 0,1,3,5,6,7,8, whose headers become h1(1..6).
        DelColsArray2D(tRow1(1), 4, 1)
        DelColsArray2D(tRow1(1), 2, 1)

        row = UBound(tRow1(1))
        col = UBound(tRow1(1), 2)
        tName(1) = Label1.Text
        tSheets(1) = "MC"
        ReDim h1(col)
        ReDim w1(col)
        ' Only the last column (comment or date) is formatted as text.
        w1(col) = "@"                                   ' .. text format for the last column
        h1(1) = tRow1(1)(0, 1)                          'row 0 is tHead
        h1(2) = tRow1(1)(0, 2)                          'row 0 is tHead 
        h1(3) = tRow1(1)(0, 3)                          'row 0 is tHead
        h1(4) = tRow1(1)(0, 4)                          'row 0 is tHead 
        h1(5) = tRow1(1)(0, 5)
        h1(6) = tRow1(1)(0, 6)
        tHead(1) = h1                                                       'tHead(1) is header column sheet 2
        tFormats(1) = w1
        '
        '-It is usefull to take away columns we do not need
        DelRowsArray2D(tRow1(1), 0, 1)                      '1 row 0 is tHead
        DelColsArray2D(tRow1(1), 0, 1)
        tRow1(1) = GetTranspArray(tRow1(1))
        '
        DefinePathForExcel()                                                    '13.6.2014
        PrepareExcelPath("PRINT")
        SaveExcelSheets(Nothing, tName, tSheets, tHead, tFormats, tRow1, 7) '18.6.2014 
    End Sub
    ''' <summary>
    ''' Runs the selected number of base runs: it locks the UI, prepares the report file and
    ''' history, loops over the periods, then computes the summary, writes text and Excel output,
    ''' and resets BDT and SLV.
    ''' </summary>
    Sub RunMonte()
        '------------------------------------------------------------------------------------------
        Dim DtmMC As TypeDTM                                        'start and end time of the Monte-Carlo run
        Dim Ret As Integer
        Dim TimStr As String = "", TimTotal As String
        Dim Txt As String, Txt2 As String = ""
        Dim GEtxt As String = ""                                    'message of an unsuccessful run
        Dim QminAvg As Double, QminCritAvg As Double
        Dim JrNo As Integer, IterLim As Integer
        Dim rr As Double
        '
        Dim GEcount As Integer                                      'number of successful results
        Dim ResCount As Integer                                     'number of results with Status > 1
        Dim StatSum As Double                                       'sum of Status for Stat-Avg calc
        Dim QminSum As Double                                       'sum of Qmin for Qmin-Avg calc
        Dim StatTmp As Double, StatMax As Double
        Dim dtGEmax As Date
        Dim ii2 As Integer                                          'that is index of StatMax
        Dim DateTime As Date, DateTime2 As Date
        Dim MiliSec As Double
        Dim Begin2 As Date
        Dim TimSpn As TimeSpan
        Dim NN As Integer
        Dim PrevNoSaving As Boolean
        '
        Dim ResArr(,) As String
        Dim mcHist() As Object
        Dim ColStat As String
        Dim QminCrit As Double                                    'critical Qmin of the run
        Dim ColG As String
        Dim ColT As String
        Dim strQmin As String
        Dim DoR As Integer                                          'sum of IterX of the successful results
        Dim DoRAvg As Double
        Dim StatAll As Double                                       'sum of critical Qmin
        Dim StatCrit As String                                      'really just Qmin critical (post 9.6.2016)
        '
        Dim ResArr2(,) As String                                                '5.4.2012
        Dim BegMC As Date                                   'BegMC is the date and time of the Monte-Carlo step
        '
        Dim qm() As Integer                                                     'IterX results
        Dim qmin() As Double                                                    'Qmin results                 '4.4.2012
        Dim qvar As Double                                       'variance of qmin
        '
        Dim DIG As Integer, DEC As Integer                                      'precision for GetValString
        Dim strStatMax As String
        Dim TmpStr As String
        Dim TmpDig As String
        Dim strStatAvg As String
        Dim strQminAvg As String
        Dim strDoR As String
        Dim strStatCrit As String                                               '15.6.2016
        Dim strQminVar As String                                                '16.6.2016
        Dim strGE As String = ""
        '
        '-this stores the start and ending times
        DtmMC.start = Now
        DtmMC.Finish = DtmMC.start
        DtmMC.BegTime = Now
        DtmMC.EndTime = DtmMC.BegTime

        ' The dialog's SQP settings go into SLV now and again in every iteration, because SLV is
        ' rebuilt from SLV_Orig before each run.
        SLV.SQPD = Math.Abs(CInt(chkQuadratic.Checked))
        SLV.SQP = CInt(Val(cboSQP.Text))
        CreateHistoryMC()
        '
        L_Running = True
        ProgressBar1.Visible = True
        sepStop.Visible = True
        cmdStop.Visible = True
        cmdStart.Enabled = False
        cmdClose.Enabled = False
        cmdHelp.Enabled = False
        List1.Enabled = False
        ProgressBar1.Minimum = 0
        ' The maximum is the chosen run count; it also sizes ResArr and bounds the loop.
        ProgressBar1.Maximum = L_Number(List1.SelectedIndex)
        TSK.AutoMode = True
        ' RF.LOG is pointed at RF.Err for this series; that file is deleted by KillFile at the
        ' end.
        RF.LOG = RF.Err
        '
        strGE = Msg(2031)
        StartError(RF.LOG, True, strGE)
        '
        L_TaskMCA = WRK.Path & WRK.JustName & ".MCA"                   '20.4.2012
        DefinePathForExcel()                                                    '13.6.2014
        PrepareExcelPath("PRINT")                                               '13.6.2014
        L_TaskXLS = IO.Path.Combine(G_Exc.PathXLS, G_Exc.NameXLS)             '20.4.2012

        ' If the log cannot be copied to the .MCA path, the report lines go to RF.LOG only.
        If Not IsFileCopied(RF.LOG, L_TaskMCA) Then              '9.12.2011
            ErrBeep()
            L_TaskMCA = RF.LOG
        End If
        MessBar(Me, strGE & "...")
        Label4.Text = strGE & "..."
        '
        GEcount = 0
        ResCount = 0
        ' A very low starting value, so the first successful run always becomes the maximum.
        StatMax = -8.0E+29
        dtGEmax = Date.MinValue
        ' The perturbation value is stored ×10; e.g. 20 gives G_TimesMC = 2.
        G_TimesMC = CSng(CType(cboPerturb.SelectedItem, clsItemMembers).Value) / 10
        '
        '-start time for the estimate of the remaining time
        Begin2 = Now
        ' Two spaces plus 76 dashes, a 78-character separator that is passed as Mess2 with the
        ' header rows.
        TimStr = Space(2) & "".PadRight(76, "-"c)
        '
        '-this section constructs the length of the array for later use in Excel
        ReDim ResArr(ProgressBar1.Maximum, 8)
        '
        '======================================================================================================
        '-Save columns titles (8 columns)
        strGE = IIf(chkDatabase.Checked, Msg(2087), Msg(1141)).ToString
        ' Element 1 is 0, which sends this header row to ResArr row 0; element 2 is not read by
        ' FillMonteRow.
        mcHist = {"", 0, "", Msg(1249) & "-S", "", "Qmin", "DoR", Msg(1250), strGE}                                  '4.8.2012
        FillMonteRow(mcHist, ResArr)
        '======================================================================================================

        NN = ProgressBar1.Maximum - ProgressBar1.Minimum
        ' NN equals the run count, so the series starts that many periods before the base time.
        BegMC = GetInitDate(NN)

        PrevNoSaving = G_NoSaving
        ' Forced on for the runs and restored from PrevNoSaving after the loop.
        G_NoSaving = True              'because we are saving into monte history database
        If IsHistCreated() Then

        End If
        '
        ReDim qm(0)
        ReDim qmin(0)
        ' Precision for GetValString: values above 10^7 switch to exponent form with 2 decimals.
        DIG = 8
        DEC = 3                                                                 '19.12.2014
        '
        G_MonteCarlo = True
        ' Reseeds the VB random-number generator from the system timer once per series.
        Randomize()
        Dim zeroStep As Integer = ProgressBar1.Minimum + 1
        Dim lastStep As Integer = ProgressBar1.Maximum
        IterLim = GetIterLimit()
        '
        For JrNo = zeroStep To lastStep
            ' BegMC advances one period per run, and DateTime is one period beyond it; that later
            ' time becomes the run's BalTime2.
            BegMC = GetEndDtm(BegMC)                                                      '8.6.2011
            DateTime = GetEndDtm(BegMC)                                             '9.8.2016 contr to GetInitDate
            ProgressBar1.Value = JrNo
            ' BDT is rebuilt each run, from BDT_Vari when its Vari.ID is non-zero and otherwise
            ' from BDT_Orig, so nothing left by the previous RunBase carries over.
            If BDT_Vari.Vari.ID = 0 Then
                BDT = CType(CloneObj(BDT_Orig), TypeBDT)
            Else
                BDT = CType(CloneObj(BDT_Vari), TypeBDT)                             '5.4.2012
            End If
            BDT.BalTime2 = GetAppDateTimeShort(DateTime)
            SLV = CType(CloneObj(SLV_Orig), TypeSLV)
            SLV.SQPD = Math.Abs(CInt(chkQuadratic.Checked))
            SLV.SQP = CInt(Val(cboSQP.Text))
            '
            APP_DoEvents()
            ' APP_DoEvents just above lets a Stop click arrive; the loop exits before the next
            ' run, and the remaining ResArr rows stay unfilled.
            If L_Stop OrElse G_Stop Then
                Exit For                                                                  '9.12.2011
            End If
            G_CurForm = Nothing
            ' The original name is active only during RunBase and swapped back right after it.
            Swap(WRK.JustName, L_JustName)
            strGE = Msg(1013) & " (" & Msg(2039) & " #" & JrNo & "/" & lastStep & ")"
            Label4.Text = strGE
            MessBar(Me, strGE)
            Me.Refresh()
            G_MonteCarlo = True
            Ret = RunBase(0)                                       '16.6.2016
            Swap(WRK.JustName, L_JustName)
            APP_DoEvents()
            strGE = ""
            '
            If Ret = 0 And Math.Abs(SLV.QMIN) < Math.Sqrt(1.7976931348623E+308) Then                        'save only feasible solutions into Monte history
                GEcount += 1
                ReDim Preserve qm(GEcount)
                ReDim Preserve qmin(GEcount)
                '=================================================
                qm(GEcount) = SLV.IterX
                qmin(GEcount) = SLV.QMIN
                QminCrit = SLV.ChiKrit
                ' A GetMinQ result above 1 counts toward ResCount and marks the row with "!" and
                ' "Gross Error".
                StatTmp = GetMinQ()
                If StatTmp > 1 Then ResCount += 1
                DoR += SLV.IterX
                QminSum += qmin(GEcount)
                StatSum += StatTmp                                          'sum for average Stat
                StatAll += QminCrit
                ' Keeps the worst status together with its period and its run number ii2, which is
                ' used in the summary and by the debug branch below.
                If StatMax < StatTmp Then
                    StatMax = StatTmp
                    dtGEmax = BegMC                                              'date of the worst result
                    ii2 = JrNo
                End If
                GEtxt = ""
                strQmin = GetValString(SLV.QMIN, DIG, DEC)
            Else
                GEtxt = Msg(2115)                                    '13.6.2016
                strQmin = ""
            End If
            TmpStr = GetValString(StatTmp, DIG, DEC)
            ' Unsuccessful runs show ValTP.NN here, and the whole status group is then blanked
            ' when GEtxt is set.
            ColG = CStr(IIf(Ret = 0, TmpStr, ValTP.NN))                         '4.8.2012
            ColStat = CStr(IIf(StatTmp > 1, "!", ""))                            '4.8.2012
            ColT = Trim(Str(SLV.IterX))
            strGE = ""
            '
            If chkDatabase.Checked Then
                strGE = GetAppDateTimeShort(BegMC)                     '26.10.2016
                strGE = CStr(IIf(StatTmp > 1, "Gross Error", strGE))
            Else
                strGE = CStr(IIf(StatTmp > 1, "Gross Error", ""))
            End If
            If GEtxt <> "" Then
                ColG = "" : ColStat = "" : strQmin = "" : strGE = GEtxt
            End If
            mcHist = {"", JrNo, "", ColG, ColStat, strQmin, ColT, SLV.IT, strGE}                                  '4.8.2012
            FillMonteRow(mcHist, ResArr)
            '
            '-estimate of the remaining time
            DateTime2 = Now
            TimSpn = DateTime2.Subtract(Begin2)
            MiliSec = TimSpn.TotalMilliseconds
            If MiliSec > 0 Then
                MiliSec *= (lastStep - ProgressBar1.Value) / (ProgressBar1.Value - zeroStep + 1)
                strGE = Msg(2037) & " " & GetTimeString(MiliSec / 1000)
                Label4.Text = strGE & "..."
                MessBar(Me, strGE & "...")
            End If
            '
            If Ret = 0 Then
                If chkDatabase.Checked Then                '6.6.2016
                    strGE = Msg(1796) & "..."
                    Label4.Text = strGE
                    MessBar(Me, strGE)
                    Me.Refresh()
                    If CFG.Debug <> 0 Then
                        ' In debug mode, when this run has just become the worst one, the .BDT
                        ' file under the current name is deleted before saving.
                        If ii2 = JrNo Then
                            KillFile(WRK.Path & WRK.JustName & ".BDT")
                        End If
                    End If
                    SaveMonteHist()
                    Cekacka(10)
                End If
            End If
        Next
        '
        '-reset flag
        CloseHistory()
        G_NoSaving = PrevNoSaving
        '
        WorkMode.wMode = 0
        WorkMode.OMode = 0
        G_MonteCarlo = False
        TSK.AutoMode = False
        '
        L_Running = False
        sepStop.Visible = False
        cmdStop.Visible = False
        ProgressBar1.Visible = False
        cmdStart.Enabled = True
        cmdClose.Enabled = True
        cmdHelp.Enabled = True
        List1.Enabled = True

        '--the results must be evaluated.. 23.4.2012
        strStatAvg = ValTP.NN
        strStatMax = ValTP.NN
        strQminAvg = ""
        StatCrit = ""
        strStatCrit = ""
        strQminVar = ""
        strDoR = ""
        qvar = 0
        If GEcount > 0 Then
            ' All averages are taken over successful runs only (GEcount), not over all runs.
            rr = StatSum / GEcount                                             '4.2.2011
            DoRAvg = DoR / GEcount
            QminAvg = QminSum / GEcount                                          '12.4.2012
            QminCritAvg = StatAll / GEcount
            strStatMax = GetValString(StatMax, DIG, DEC)
            strStatAvg = GetValString(rr, DIG, DEC)                               '4.2.2011
            strQminAvg = GetValString(QminAvg, DIG, DEC)
            ' Uses QminCrit as left by the last successful run, while QminCritAvg feeds the ratio
            ' below.
            StatCrit = GetValString(QminCrit, DIG, DEC)                            '9.6.2016
            strStatCrit = GetValString(0, DIG, DEC)
            ' The ratio DoRAvg / QminCritAvg is computed only for a non-zero denominator;
            ' otherwise it stays at a formatted 0.
            If IsNonZero(QminCritAvg) Then strStatCrit = GetValString(DoRAvg / QminCritAvg, DIG, DEC)
            '
            strDoR = GetValString(DoRAvg, DIG + DEC - 1, 1)                          '16.6.2016
            ' Sum of squared deviations; it is divided by GEcount - 1 further down only when at
            ' least two runs succeeded, e.g. qmin 2 and 4 give (1+1)/1 = 2.
            For JrNo = 1 To GEcount
                qvar += (qmin(JrNo) - QminAvg) ^ 2
            Next
        End If
        '
        strGE = Msg(1933) & " """ & WRK.JustName & ".MCA"" ..."
        MessBar(Me, strGE)
        Me.Refresh()

        ' The per-run table is written before the summary, so the report lists runs first.
        SaveResArray(TimStr, ResArr)
        If GEcount > 1 Then
            qvar /= (GEcount - 1)
            strQminVar = GetValString(qvar, DIG, DEC)
        End If
        ' Share of successful runs with status above 1, e.g. 3 of 40 gives "7.50 %"; with no
        ' successes it is 0.
        TmpStr = Format(If(GEcount > 0, ResCount * 100 / GEcount, 0.0), "0.00") & " %"
        strGE = "Gross Error detected"
        TmpDig = Msg(2039) & Str(ii2)
        ' An empty array; SaveResArray2 redimensions and fills it ByRef.
        ReDim ResArr2(-1, -1)
        SaveResArray2(GEcount, strStatAvg, strStatMax, TmpDig, TmpStr, strGE, strQminAvg, StatCrit, strQminVar, strDoR, strStatCrit, TimStr, ResArr2)
        ' The text report already holds "7.50 %"; for the workbook the cell is changed to the bare
        ' number, and the unit moves to column 4.
        ResArr2(3, 3) = Trim(MinusChar(TmpStr, "%"))                        '27.12.2016
        ResArr2(3, 4) = "[%]"
        '
        '-total processing time
        DtmMC.Finish = Now
        TimTotal = GetTimeSpan(DtmMC.start, DtmMC.Finish)
        TimTotal = FmtTxt(TimTotal, 12, False, "  " & Msg(1246), 32)
        Cekacka(1000)
        MessBar(Me, "")
        Me.Refresh()
        '
        If L_Stop OrElse G_Stop Then                '12.12.2011
            Txt = "  " & Msg(2036)
            Txt = Txt & vbNewLine & "  " & Msg(2039) & "  " & GEcount & " / " & lastStep
            Txt2 = Txt
        Else
            Txt = "  " & Msg(2035)
            Txt2 = Txt & vbNewLine & TimTotal & vbNewLine & vbNewLine
            Txt2 &= Msg(33) & vbNewLine
            Txt2 &= " """ & L_TaskXLS & """" & vbNewLine
            Txt2 &= " """ & L_TaskMCA & """" & vbNewLine
        End If

        AppendToFile(RF.LOG, "", Txt)
        AppendToFile(L_TaskMCA, "", Txt)                          '5.4.2012
        MessBar(Me, Txt)
        Label4.Text = Txt
        Me.Refresh()

        AppendToFile(RF.LOG, TimTotal)
        AppendToFile(L_TaskMCA, TimTotal)                       '14.4.2011
        'report the success or failure of the run
        ShowInfo(Txt2, "Monte-Carlo:")
        '
        If FileLen(L_TaskMCA) > 0 Then
            Cekacka(500)                '5.8.2013
            Txt = Msg(1933) & " """ & WRK.JustName & ".XLS"" ..."                      '26.8.2011
            MessBar(Me, Txt)
            Me.Refresh()
            If lastStep > 1 Then
                CreateExcel(ResArr, ResArr2)
            Else
                BrowseText(L_TaskMCA)
            End If
        ElseIf FileLen(RF.LOG) > 0 Then
            BrowseText(RF.LOG)
        Else
            ErrBeep()
        End If
        ' RF.LOG is deleted after the outcome has been shown.
        KillFile(RF.LOG)
        L_Stop = False                                                           '4.1.2011
        ' BDT and SLV return to their snapshots; the remaining globals are restored only when the
        ' form closes.
        BDT = CType(CloneObj(BDT_Orig), TypeBDT)
        SLV = CType(CloneObj(SLV_Orig), TypeSLV)
        '
        cmdTrend.Enabled = FilePresent(L_FileACCDB) And chkDatabase.Checked
    End Sub
    ''' <summary>
    ''' The row index comes from Val(vntRow(1)) and must lie within ResArr's row bounds. Str adds a
    ''' leading space for positive numbers, e.g. " 5". Column 2 is always blank, and elements 0 and
    ''' 2 are not read.
    ''' </summary>
    Sub FillMonteRow(ByVal vntRow() As Object, ByRef ResArr(,) As String)
        Dim mcIterX As Integer
        mcIterX = CInt(Val(vntRow(1)))             'col 1 is the row number
        ResArr(mcIterX, 1) = Str(mcIterX)
        ResArr(mcIterX, 2) = ""
        ResArr(mcIterX, 3) = vntRow(3).ToString
        ResArr(mcIterX, 4) = vntRow(4).ToString
        ResArr(mcIterX, 5) = vntRow(5).ToString
        ResArr(mcIterX, 6) = vntRow(6).ToString
        ResArr(mcIterX, 7) = vntRow(7).ToString
        ResArr(mcIterX, 8) = vntRow(8).ToString
    End Sub

    ''' <summary>
    ''' Writes the current run's record with SaveHistRec(False), then lets pending UI messages run.
    ''' </summary>
    Public Sub SaveMonteHist()
        'uloží aktuální IterX do Monte histories (*.accdb) file
        SaveHistRec(False)
        APP_DoEvents()
    End Sub
End Class
End Namespace
