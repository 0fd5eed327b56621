' Runs an elimination dialog for suspect measurements. The user picks suspects, and for each pick
' the task is reloaded, that quantity is made nonmeasured and the solver is rerun; the measured
' value, the recomputed value, their difference and a status are collected for each run. Load
' builds L_GErr2D from the shared Grid2D, drops rows whose name matches one of the items BDT.A.n+1
' to BDT.A.n+BDT.nViA, fills lstSuspect in reverse row order and snapshots SLV, BDT and WRK.
' cmdStart fills lstResults and L_Status, and cmdAccept then applies one chosen elimination to the
' task. cmdExcel and the results selection cut the fixed-width result rows back apart with L_Pos2.
' L_Part switches between the selection panel Elim0 and the results panel Elim1 through
' SetButtons, and closing the form puts SLV back from its snapshot.
Namespace Torlafen.Net
Public Class frmElim

    '***************************************************************************
    'Funkce pro stejne nazvane menu funkce MENELIM.CPP ve VC40(respektive 30).
    '***************************************************************************

    Private L_Part As Integer
    ''' <summary>
    ''' Stop request, set by cmdStop or by a selected name that can't be found in lstSuspect.
    ''' cmdStart's loop tests it together with the shared G_Stop, and both are cleared when the run
    ''' ends.
    ''' </summary>
    Private L_Stop As Boolean
    Private L_Running As Boolean
    ''' <summary>
    ''' Number of leading characters of a result row that cmdAccept treats as the variable
    ''' description; DescForm sets it to 25.
    ''' </summary>
    Private L_DescLen As Integer
    ''' <summary>
    ''' Minimum statistic from GetMinQ at load, before any elimination, shown in lblResults8 for
    ''' comparison with the best run in lblResults5.
    ''' </summary>
    Private L_PrevStatus As Double
    ''' <summary>
    ''' Input value of each lstSuspect entry at load, in list display order.
    ''' </summary>
    Private L_PrevVal() As Double

    ''' <summary>
    ''' Trimmed copy of Grid2D without the excluded rows. Column 0 holds the variable name, columns
    ''' 1 and 3 are shown in lstSuspect, and column 1 is parsed as the value for correlations. Its
    ''' rows run in reverse order relative to lstSuspect.
    ''' </summary>
    Private L_GErr2D(,) As String
    ''' <summary>
    ''' Column widths of a result row: 5 and 19 for the two name parts, five numeric columns of 10,
    ''' and 3 for the status type at the end. Rows, the header and the Excel export are all cut with
    ''' these widths, so a change here affects all three.
    ''' </summary>
    Private L_Pos2() As Integer

    ''' <summary>
    ''' Solver settings captured at load and written back into SLV when the form closes.
    ''' </summary>
    Private SLV_Old As New TypeSLV

    ''' <summary>
    ''' One entry per lstSelec item from the last start: the GetMinQ statistic after a successful
    ''' solve, or -1 after a failed one. SelecIdxOfResult relies on the -1 marks to map result rows
    ''' back to selections.
    ''' </summary>
    Private L_Status() As Double

    ''' <summary>
    ''' Copies of BDT and WRK, taken at the end of load on both the success and the error path.
    ''' </summary>
    Private MyBDT As TypeBDT
    Private MyWRK As TypeWRK

    Private Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hwnd As Long, ByVal nIndex As Long) As Long
    Private Declare Function SetWindowLong Lib "user32" Alias "SetWindowLongA" (ByVal hwnd As Long, ByVal nIndex As Long, ByVal dwNewLong As Long) As Long

    Private Const GWL_EXSTYLE As Integer = (-20)
    Private Const WS_EX_APPWINDOW As Integer = &H40000                                      'Force to show the window icon in TaskBar

    Private Declare Function ShowWindow Lib "USER32.DLL" (ByVal hwnd As Long, ByVal nCmdShow As Long) As Long

    Private Const SW_SHOW As Long = 5                                                       'Constant for displaying the window
    Private Const SW_HIDE As Long = 0                                                       'Constant for hide the window

    '***************************************************************************
    Private Sub frmElim_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        On Error GoTo ErrLbl

        Dim POS1, POS2, J1, Idx, Idx2 As Integer
        Dim sItem As String

        ' Snapshot taken before anything on this form can alter SLV; frmElim_FormClosed restores
        ' it.
        SLV_Old = CType(CloneObj(SLV), TypeSLV)

        CursorWait2Current()
        '------------------------------------------------------------------------
        '       L - lokalni konstanty.
        '------------------------------------------------------------------------
        '       Nastaveni fontu.
        Font = GetFontObj(Font, CFG.Charset, CFG.FName, 0)
        ReDim L_Pos2(7)
        L_Pos2(0) = 5
        L_Pos2(1) = 19
        L_Pos2(2) = 10
        L_Pos2(3) = 10
        L_Pos2(4) = 10
        L_Pos2(5) = 10
        L_Pos2(6) = 10
        L_Pos2(7) = 3
        '------------------------------------------------------------------------
        'Uvodni inicializace formulare.
        '------------------------------------------------------------------------
        L_Part = 0

        '-- PART I --
        '------------------------------------------------------------------------
        'Pocatecni nastaveni promennych a prikazovych tlacitek.
        '------------------------------------------------------------------------
        lstSelec.Items.Clear()
        lstResults.Items.Clear()
        lstSuspect.Items.Clear()
        ' L_GErr2D gets the same bounds as Grid2D before any rows are removed from it.
        ReDim L_GErr2D(UBound(Grid2D, 1), UBound(Grid2D, 2))
        For i = 0 To UBound(Grid2D, 1)
            For j = 0 To UBound(Grid2D, 2)
                L_GErr2D(i, j) = Grid2D(i, j).Trim
            Next j
        Next i
        ' S1 holds one description per item from BDT.A.n+1 to BDT.A.n+BDT.nViA, so its index is
        ' the item number minus BDT.A.n+1. For example, with A.n = 10 and nViA = 3 it has entries
        ' 0 to 2 for items 11 to 13.
        Dim S1(BDT.A.n + BDT.nViA - (BDT.A.n + 1)) As String
        For i = BDT.A.n + 1 To BDT.A.n + BDT.nViA                                           'Zapamatovani plustairich a vazebnich rovnic
            AnalVirtAux(BDT.A.ID(i), POS1, POS2)                                            'Solver.vb
            ' A zero second position selects the S kind of description; otherwise the C kind is
            ' built from both positions.
            If POS2 = 0 Then
                sItem = GetItemDesc("S", POS1, 0)
            Else
                sItem = GetItemDesc("C", POS1, POS2)
            End If
            S1(i - (BDT.A.n + 1)) = sItem
        Next i
        ' Walking from the last row down keeps the indices of rows not yet visited valid when
        ' DelArrayRows removes a row.
        For i = UBound(L_GErr2D, 1) To 0 Step -1                                            'Odstraneni vazebnich rovnic z podezrelych
            J1 = GetVectorIdx(0, Trim(L_GErr2D(i, 0)), S1)
            If J1 > -1 Then
                DelArrayRows(L_GErr2D, i, 1)                                                'Libra.vb
            End If
        Next i
        ' Rows are added from last to first, so lstSuspect item k corresponds to L_GErr2D row
        ' Count-1-k. cmdAdd, cmdAddAll and cmdCorrel depend on this mapping.
        For i = UBound(L_GErr2D, 1) To 0 Step -1                                            'Inicializace seznamu podezrelych mereni
            ' If the first row's name is empty, the list is left empty.
            If L_GErr2D(0, 0) = "" Then Exit For
            FillInList3(lstSuspect, {L_GErr2D(i, 0)}, 24, {L_GErr2D(i, 1)}, 35, {L_GErr2D(i, 3)})
        Next i
        '------------------------------------------------------------------------
        'Vsechny varianty vypoctu (cele, jen hodnoty, jen hodnoty+chyby),
        'inicializace prikazovych tlacitek, naplneni zacatecniho seznamu:
        'ListBox27 - merene veliciny (podezrele)
        '------------------------------------------------------------------------
        ReDim L_PrevVal(lstSuspect.Items.Count - 1)
        ' Each list item is parsed back into the solver identification (QTP, Idx, Idx2) so its
        ' current input value can be read.
        For i = 0 To lstSuspect.Items.Count - 1
            Dim sDesc As String = lstSuspect.Items.Item(i).ToString
            Dim QTP As String = ""
            AnalItemDesc(sDesc, QTP, Idx, Idx2)
            L_PrevVal(i) = GetVarInpValue(QTP, Idx, Idx2)
        Next i
        L_PrevStatus = GetMinQ()
        GridEdit = False
        '------------------------------------------------------------------------
        'Pomocne promenne programu
        '------------------------------------------------------------------------
        L_Running = False
        L_Stop = False
        G_Stop = False
        '------------------------------------------------------------------------
        'Nastaveni viditelnosti
        '------------------------------------------------------------------------
        Elim1.Visible = False
        ' DescForm must run after L_Pos2 is filled, because the result header is built from those
        ' widths.
        DescForm()
        L_Part = 0
        SetButtons()
' Reached both by falling through after a successful load and through On Error, so the cursor
' reset and the snapshots below run in either case. A nonzero Err.Number marks the load as failed
' and cancels the dialog.
ErrLbl:
        CursorDefault2Current()                                                             'Common3.vb
        G_LoadErr = If(Err.Number <> 0, True, False)
        If G_LoadErr Then ErrBeep() : DialogResult = System.Windows.Forms.DialogResult.Cancel

        MyBDT = CType(CloneObj(BDT), TypeBDT)
        MyWRK = CType(CloneObj(WRK), TypeWRK)

    End Sub

    Private Sub frmElim_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        ' Both panels get the same position and the form's height, so SetButtons can switch
        ' between them by visibility alone.
        Elim0.Parent = Me : Elim1.Parent = Me
        Elim1.Top = Elim0.Top : Elim1.Left = Elim0.Left
        Elim0.Height = Me.Height : Elim1.Height = Me.Height
    End Sub

    Private Sub frmElim_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' Clears the shared grid and restores the solver settings from the load snapshot, undoing
        ' any SLV changes made while the form was open.
        Grid2D = New String(0, 0) {}
        CloseSources()
        L_GErr2D = Nothing
        SLV = CType(CloneObj(SLV_Old), TypeSLV)
    End Sub

    Private Sub lstSuspect_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstSuspect.SelectedIndexChanged
    End Sub
    Private Sub lstSuspect_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSuspect.DoubleClick
        cmdAdd_Click(Nothing, Nothing)
        SetButtons()
    End Sub
    Private Sub lstSelec_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSelec.SelectedIndexChanged
    End Sub
    Private Sub lstSelec_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstSelec.DoubleClick
        cmdRemove_Click(Nothing, Nothing)
        SetButtons()
    End Sub

    ''' <summary>
    ''' In the results panel, the last L_Pos2(7) = 3 characters of the row hold the status type
    ''' written by cmdStart. For example, a row ending in "  2" gives 2 and its description is
    ''' shown; 0 or a blank leaves the label empty.
    ''' </summary>
    Private Sub lstResults_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstResults.SelectedIndexChanged
        SetButtons()
        lblResults9.Text = ""
        If Not Elim0.Visible Then
            Dim sRes = lstResults.Text
            Dim StatusVar As Integer = CInt(Val(Trim(Mid(sRes, Len(sRes) - L_Pos2(7) + 1))))  'Typ (#) ukladam na posledni pozici jako INT
            If StatusVar > 0 Then
                Dim sDesc = GetStatDesc(StatusVar)
                lblResults9.Text = ChrW(&H22) & "?" & ChrW(&H22) & " :  " & sDesc
            End If
        End If
    End Sub
    Private Sub lstResults_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstResults.Click
    End Sub
    '***************************************************************************
    Private Sub cmdAddAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAddAll.Click
        '--------------------------------------------------------------------
        'Prida vsechny merene veliciny do seznamu pro vypocet.
        '--------------------------------------------------------------------
        Dim S1 As String
        ' When both lists have the same count, all suspects are taken as already selected, so the
        ' click only beeps.
        If lstSuspect.Items.Count = lstSelec.Items.Count Then ErrBeep() : Exit Sub          'Libra2.vb
        lstSelec.Items.Clear()
        ' Walking the rows from last to first reproduces the lstSuspect display order in lstSelec.
        For i = lstSuspect.Items.Count - 1 To 0 Step -1
            S1 = " " & L_GErr2D(i, 0).Trim
            lstSelec.Items.Add(S1)
        Next
        SetButtons()
    End Sub

    Private Sub cmdAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAdd.Click
        '--------------------------------------------------------------------
        'Prida puvodni merene veliciny na konec seznamu. Pokud se polozka
        'uz v seznamu nachazi, vznikne chybovy zvuk a polozka se neprida.
        '--------------------------------------------------------------------
        Dim APos = lstSuspect.SelectedIndex
        If APos < 0 Then ErrBeep() : Exit Sub
        ' Converts the display index to the L_GErr2D row, since lstSuspect lists the rows in
        ' reverse. For example, with 5 items, display index 1 is row 3.
        Dim sVar = L_GErr2D(lstSuspect.Items.Count - 1 - APos, 0)
        APos = GetListboxIdx(sVar, lstSelec)                                                'Libra.vb
        ' A non-negative index means the name is already in lstSelec.
        If Not APos < 0 Then ErrBeep() : Exit Sub
        lstSelec.Items.Add(" " & sVar.Trim)                                                 'Na konec seznamu
        SetButtons()
    End Sub

    Private Sub cmdRemove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdRemove.Click
        '--------------------------------------------------------------------
        'Odstrani danou polozku ze seznamu. Pokud je polozka na konci seznamu,
        'nastavi se pozice na ten nejblizsi radek, jinak dosahne sve prvotni
        'hodnoty.
        '--------------------------------------------------------------------
        Dim APos = lstSelec.SelectedIndex
        If APos < 0 Then ErrBeep() : Exit Sub
        lstSelec.Items.RemoveAt(APos)
        SetButtons()
        ' After a removal the selection stays on the same index, or moves to the new last item.
        ' For example, removing index 2 of 3 items selects index 1.
        If lstSelec.Items.Count = 0 Then Exit Sub
        If APos > lstSelec.Items.Count - 1 Then APos = lstSelec.Items.Count - 1
        lstSelec.SelectedIndex = APos
    End Sub

    Private Sub cmdRemoveAll_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdRemoveAll.Click
        '--------------------------------------------------------------------
        'Odstrani vsechny veliciny ze seznamu.
        '--------------------------------------------------------------------
        lstSelec.Items.Clear()
        SetButtons()
    End Sub

    Private Sub cmdStart_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdStart.Click
        '--------------------------------------------------------------------
        'Spusteni vypoctu.
        '--------------------------------------------------------------------
        L_Part = 1
        cmdStop.Visible = True

        SetButtons()

        '-- PART II --
        '--------------------------------------------------------------------
        'Vypocet a ukladani do seznamu.
        '--------------------------------------------------------------------
        Dim i, ii, jBest, Poz1, Poz2, Poz3, Poz4, Poz5, Poz6, Poz7, Poz8, Poz9, Status As Integer
        Dim StatVal As Long
        Dim strVar, SolVal, True_Err, DytCekS, PraCekS, VarVyst, sItem As String
        Dim Stat, VarNaměř, VarOut As Double
        ' Sentinel larger than any expected statistic, so the first successful run becomes the
        ' best. jBest stays -1 if no run succeeds.
        Dim BesStat As Double = 8.0E+29
        jBest = -1
        lstResults.Items.Clear()
        lblResults5.Text = ""
        lblResults9.Text = ""

        ProgressBar1.Minimum = 0
        ' One progress step per selected variable.
        ProgressBar1.Maximum = ProgressBar1.Minimum + lstSelec.Items.Count

        ProgressBar1.Value = ProgressBar1.Minimum
        TSK.AutoMode = True                                                                 'Skryti dialogu v Function Solve (Solver.vb)
        '*****Toto jsem pridal, protoze jinak to pada - component GEE je pres proceduru Solve v Solver.vb
        ReDim L_Status(lstSelec.Items.Count - 1)

        For i = 0 To lstSelec.Items.Count - 1
            ProgressBar1.Value = ProgressBar1.Value + 1
            strVar = RTrim(lstSelec.Items(i).ToString)
            ' The selected name plus " *" is matched as a pattern against lstSuspect. A failed
            ' match stops the whole run rather than skipping the entry.
            ii = GetListboxIdx_Like(strVar & " *", lstSuspect)                              'Libra.vb
            If ii < 0 Then
                ErrBeep() : MessBar(Me, Msg(1163, -1), 4)
                L_Stop = True : G_Stop = True
            Else
                AnalItemDesc(strVar, sItem, Poz1, Poz2)                                     'Vlastni zjisteni parametru promenne
                True_Err = Msg(1191, -1) & " " & Trim(strVar) & " ..."
                MessBar(Me, True_Err, 4)
            End If
            ' Lets a cmdStop click be processed between solves; the stop flags are tested right
            ' after.
            APP_DoEvents()
            If L_Stop Or G_Stop Then Exit For
            '------------------------------------------------------------------------
            'Aktualizace souboru ROD/STA
            Task_Load()
            SetVarNonmeas(sItem, Poz1, Poz2)
            If src.n = 0 Then ReadSources("", "")
            '------------------------------------------------------------------------
            Status = RunBase(0, Nothing, Nothing, Nothing, 0)
            CloseSources()
            ' Preset to -1 so a failed solve, which adds no result row, is skipped by
            ' SelecIdxOfResult; a success overwrites it below.
            L_Status(i) = -1

            ' A failed solve beeps, shows the error text and pauses before the next variable, and
            ' adds no row.
            If Not Status = 0 Then
                ErrBeep() : True_Err = ErrDescDLL(Status)
                MessBar(Me, True_Err & " !", 4)
                Cekacka(1000)
            Else
                '--------------------------------------------------------------------
                'Ulozeni provedeneho vypoctu do seznamu.
                '--------------------------------------------------------------------
                VarOut = GetVarOutValue(sItem, Poz1, Poz2)
                VarNaměř = GetVarInpValue(sItem, Poz1, Poz2)
                Stat = GetMinQ()
                L_Status(i) = Stat
                Dim Idx1 = 0, Idx2 = 0
                StatVal = GetStatVal(Idx1, Idx2)
                DytCekS = ""
                ' StatVal is shown only when nonzero. Otherwise the last column stays blank, which
                ' lstResults_SelectedIndexChanged reads as 0.
                If Not StatVal = 0 Then DytCekS = Trim(Str(StatVal))
                strVar = " " & Trim(strVar)
                ' The name column spans L_Pos2(0)+L_Pos2(1) = 24 characters, matching the two
                ' header columns built in DescForm.
                Poz3 = L_Pos2(0) + L_Pos2(1)
                Poz4 = L_Pos2(2)
                Poz5 = L_Pos2(3)
                Poz6 = L_Pos2(4)
                Poz7 = L_Pos2(5)
                Poz8 = L_Pos2(6)
                Poz9 = L_Pos2(7)
                '------------------------------------------------------------------------
                'Zaokrouhleni vypocteneho prirustku a zbytkove lze pouzit pro zobrazeni,
                'zatim jsou vsak pouze zkracene.
                '------------------------------------------------------------------------
                PraCekS = Round(VarNaměř)
                VarVyst = Round(VarOut)
                SolVal = Round(VarNaměř - VarOut)
                ' The row holds the name, measured value, recomputed value, measured minus
                ' recomputed, SLV.QMIN, this run's statistic and the status type, each padded to
                ' its L_Pos2 width. For example, measured 105.4 and recomputed 100.2 give 105, 100
                ' and 5.
                strVar = FmtTxt(strVar, Poz3, True, "", 0) + FmtTxt(PraCekS, Poz4, False, "", 0) + FmtTxt(VarVyst, Poz5, False, "", 0) +
                 FmtTxt(SolVal, Poz6, False, "", 0) + FmtTxt(PutDot(FmtExp(SLV.QMIN, 1, 3, 2)), Poz7, False, "", 0) +
                 FmtTxt(PutDot(FmtExp(Stat, 1, 3, 2)), Poz8, False, "", 0) + FmtTxt(DytCekS, Poz9, False, "", 0)
                '************************************************************************************
                lstResults.Items.Add(strVar)
                ' The lowest statistic wins. jBest is the index of its row in lstResults, which
                ' differs from i when earlier solves failed.
                If (BesStat > Stat) Then
                    BesStat = Stat
                    jBest = lstResults.Items.Count - 1
                End If
                lblResults5.Text = PutDot(FmtExp(BesStat, 1, 3, 2))
            End If
        Next i

        '********************************************************************
        WorkMode.wMode = 0
        WorkMode.OMode = 0
        Task_Load()
        KillFile(RF.Res)
        KillFile(RF.Wrn)
        BDT.Solved = False
        My.Forms.frmGUI.SetMenuSolver()
        TSK.AutoMode = False                                                                'Opet povoleni zobrazeni okna
        '********************************************************************
        sepStop.Visible = False : cmdStop.Visible = False

        ' Preselects the best row, or clears the selection when no run succeeded.
        lstResults.SelectedIndex = jBest
        SetButtons()

        If Not L_Stop Then
            MessBar(Me, Msg(722, -1) & " !", 4)
        Else
            MessBar(Me, Msg(720, -1) & " !", 4)
        End If
        L_Stop = False : G_Stop = False
        ProgressBar1.Visible = False

        Exit Sub

    End Sub

    Private Sub cmdAccept_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdAccept.Click
        '--------------------------------------------------------------------
        'Akceptace vysledku merici velicina neni v rozporu, tudiz akceptace
        'jiz nic neprovede a neni treba provadet Solve.
        '--------------------------------------------------------------------
        Dim Idx, Idx2 As Integer
        Dim sItem As String
        Dim Sel33 As Integer
        Dim APos = lstResults.SelectedIndex
        If APos < 0 Then ErrBeep() : Exit Sub
        ' Maps the result row index to the lstSelec index whose L_Status entry belongs to that
        ' row.
        APos = SelecIdxOfResult(APos)
        If lstResults.SelectedIndex < 0 Then ErrBeep() : Exit Sub
        Dim sVar = lstResults.Items(lstResults.SelectedIndex).ToString
        ' The first L_DescLen characters hold the variable description written by cmdStart, which
        ' AnalItemDesc turns back into QTP and indices.
        Dim sVar1 = sVar.Substring(0, L_DescLen)
        AnalItemDesc(sVar1, sItem, Idx, Idx2)                                               'Vlastni zjisteni parametru promenne

        '************************************************************************
        'Na konec procedury bych zde poznamenal precteni zdrojovych dat. Dale 
        'pak vymazani souboru *.RES, *.WAR, *.* a nastaveni BDT.Solved = False
        '************************************************************************

        Task_Load()
        SetVarNonmeas(sItem, Idx, Idx2)
        If src.n = 0 Then ReadSources("", "")
        Dim SS = Msg(184, -1) & " " & ReplaceCode(Trim(sVar1), "  ", " ") & ": " & vbCrLf
        Dim Status = RunBase(0, Nothing, Nothing, Nothing, 0)
        CloseSources()

        KillFile(RF.Res)
        KillFile(RF.Wrn)
        BDT.Solved = False
        My.Forms.frmGUI.SetMenuSolver()

        Dim ss1 = GetTaskCapt(False, True)
        Dim ssX = SS
        ssX &= Msg(127, -1) & vbCrLf
        ' The statistic stored for this variable by cmdStart, not the solve just done, decides the
        ' message: 1.0 or less gets one text, while above 1.0 gets a warning with a beep.
        ParAC.StatusGEE = L_Status(APos)
        Dim ss2 = "Status = " & Round4(L_Status(APos))
        If L_Status(APos) <= 1.0 Then
            ssX &= vbCrLf & Msg(1037, -1) & ":" & vbCrLf
            ParAC.MessGEE = Msg(1037, -1) & ":" & vbCrLf
        Else
            ErrBeep() : ssX &= vbCrLf & Msg(800, -1) & " " & Msg(543, -1) & " !" & vbCrLf
            ParAC.MessGEE = Msg(543, -1) & " !" & vbCrLf
        End If
        ParAC.MessGEE &= ss2
        ssX &= ss2 & vbCrLf & vbCrLf
        ssX &= Msg(633, -1)                                                                 'Pokracovat ve vypoctu (k dalsim chybam) ?
        ' Answering no returns without changes, except in GEE mode. There a status of 1.0 or less
        ' closes the form, and a higher status goes on to apply the change.
        Dim bAnswer = AnswerIsYes(ss1, ssX, 1)
        If Not bAnswer Then
            If ParAC.Ac = "GEE" Then
                If L_Status(APos) <= 1.0 Then
                    UnloadForm(Me) : Exit Sub
                End If
            Else
                Exit Sub
            End If
        End If

        '************************************************************************
        Task_Load()
        '************************************************************************
        Dim Uhrn = HasHist5Data("")                                                         'Lib_Modif.vb
        If Not Uhrn Then SaveHist5Rec(Now, "original", "original", 0)                       'Lib_Modif.vb
        '********************************************************************
        SetVarNonmeas(sItem, Idx, Idx2)
        Dim bChangeInTypes As Boolean
        StoreTypeChanges(sItem, Idx, Idx2, bChangeInTypes)                                  'Lib_Modif.vb

        '**** Opraveni prenosu nemerenych veliciny v menu "Unknowns" na
        '     "Instrumenty" v klasicke MERENI_2
        '************************************************************************
        If Sel33 = 1 Then
            If ORI_Pack() Then FileBackUp(WRK.Path & WRK.JustName & ".BDT", ".BAK")
        End If
        '************************************************************************
        If bChangeInTypes Then Task_Save()
        '********************************************************************
        KillFile(RF.Res)
        KillFile(RF.Wrn)
        BDT.Solved = False
        cmdClose_Click(Nothing, Nothing)
        GridEdit = True
        Exit Sub

    End Sub

    Private Function SelecIdxOfResult(ByVal RPos As Integer) As Integer
        ' Result rows exist only for successful runs, so row RPos belongs to the RPos-th
        ' lstSelec entry whose status is not -1.
        For k = 0 To UBound(L_Status)
            If L_Status(k) <> -1 Then
                If RPos = 0 Then Return k
                RPos -= 1
            End If
        Next k
        Return -1
    End Function

    Private Sub cmdBack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdBack.Click
        '--------------------------------------------------------------------
        'Back
        '--------------------------------------------------------------------
        Elim1.Visible = False
        L_Part = 0
        SetButtons()
    End Sub

    Private Sub cmdExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExcel.Click
        '--------------------------------------------------------------------------------
        'Export 2D TABULKY PUVODNICH VELICIN DO EXCELU
        '--------------------------------------------------------------------------------
        Dim Idx, Idx2 As Integer
        Dim Txt1, Txt2, Skratka01 As String
        Dim strSrcID As String = "", strTag As String = "", QTP As String = ""             'Popisek veliciny 
        ' Without results there is nothing to export.
        If lstResults.Items.Count = 0 Then Exit Sub
        PrepareExcelPath("PRINT")
        Txt1 = lblResults.Text
        Txt2 = Msg(607, 0)
        Dim title(10) As String
        Dim Typ(10) As String
        ' One row per result plus one spare row that stays empty, and columns 0 to 10.
        Dim SRR2(lstResults.Items.Count, UBound(title)) As String
        Skratka01 = Mid(lblResults2.Text, 1)                                                'Nacteni popisku sloupcu

        ' Header labels are cut from lblResults2 with the same L_Pos2 widths used for the rows;
        ' the first two columns are typed "@".
        For PP = 1 To 8
            title(PP) = Trim(Mid(Skratka01, 1, L_Pos2(PP - 1)))
            Skratka01 = Mid(Skratka01, L_Pos2(PP - 1) + 1)
            If PP < 3 Then Typ(PP) = "@"
        Next
        ' The title(8) set by the loop is replaced here, and titles 9 and 10 are added for the
        ' columns filled from AnalImpRef.
        title(8) = Msg(1141, -1) : title(9) = Msg(953, -1) : title(10) = Msg(952, -1)
        Typ(9) = "@" : Typ(10) = "@"

        For ZE = 1 To UBound(SRR2, 1)
            Skratka01 = Mid(lstResults.Items.Item(ZE - 1).ToString, 1)                      'Nastaveni promenne pro typ a index
            'Analyza kategorie a indexu 1.promenne

            AnalItemDesc(Skratka01, QTP, Idx, Idx2)                                         'Vlastni zjisteni parametru promenne
            ' Columns 8 and 9 take the source ID and tag; the rest of the row is cut by L_Pos2
            ' below.
            AnalImpRef(QTP, Idx, Idx2, strSrcID, strTag, "", "", "", "")
            SRR2(ZE - 1, 8) = strSrcID
            SRR2(ZE - 1, 9) = strTag
            ' Cuts the first eight columns off the row by the L_Pos2 widths. For example, widths 5
            ' and 19 take characters 1 to 5, then 6 to 24.
            For XjMx = 1 To 8
                SRR2(ZE - 1, XjMx - 1) = Trim(Mid(Skratka01, 1, L_Pos2(XjMx - 1)))          'Nacteni popisku sloupcu
                Skratka01 = Mid(Skratka01, L_Pos2(XjMx - 1) + 1)
            Next
        Next
        ' After transposing, the first index is the column and the second is the row.
        G_Exc.Arr = GetTranspArray(SRR2)

        ' Rows with an empty first cell, such as the spare row, keep column 7 as it is; the others
        ' have the status number replaced by its description.
        For i = 0 To UBound(G_Exc.Arr, 2)
            If Not Trim(G_Exc.Arr(0, i)) = "" Then G_Exc.Arr(7, i) = GetStatDesc(CInt(Val(G_Exc.Arr(7, i))))
        Next i

        SaveExcelSheets(Me, {Txt1}, {Txt2}, {title}, {Typ}, {G_Exc.Arr}, 7)

    End Sub

    Private Sub cmdStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdStop.Click
        '**********************************************************************
        '**** Doplnena kontrola f-ce StatPrejLocal (MP22.CPP)
        '**********************************************************************
        'necha dobehnout jeden vypocet dokud se nevypne
        'v cyklu pry se pak to dokonci
        '-----------------------------------------------
        L_Stop = True
        G_Stop = True
    End Sub
    '***************************************************************************
    Private Sub cmdCorrel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCorrel.Click
        '**********************************************************************
        '**** Vypocet a tisk tabulky korelacnich koeficientu ****
        '**********************************************************************
        If lstSelec.Items.Count = 0 Then Exit Sub
        Dim bAns As Boolean
        Dim Stat As Integer
        Dim i, j, k As Integer
        ' Correlations need a solved task. If it isn't solved, one solve runs with dialogs hidden,
        ' and the previous AutoMode is restored afterwards.
        If Not BDT.Solved Then
            If src.n = 0 Then ReadSources("", "")
            bAns = TSK.AutoMode
            TSK.AutoMode = True
            Stat = RunBase(0, Nothing, Nothing, Nothing, 0)
            TSK.AutoMode = bAns
            CloseSources()
            If Not Stat = 0 Then
                ErrBeep()
                Dim ss2 = ErrDescDLL(Stat)
                MsgBox(ss2, vbCritical, GetTaskCapt(False, False))
            End If
        End If
        ' If the solve failed the task is still unsolved, and nothing is exported.
        If Not BDT.Solved Then Exit Sub
        Dim NumVar = lstSelec.Items.Count - 1
        Dim aPointer(NumVar) As Integer
        Dim VarName(NumVar) As String
        Dim VarValue(NumVar) As Double
        j = -1
        ' Rows are taken from last to first, so i is the lstSuspect display index. Only rows
        ' present in lstSelec fill the next slot j.
        For i = 0 To UBound(L_GErr2D, 1)
            k = GetListboxIdx(L_GErr2D(UBound(L_GErr2D, 1) - i, 0), lstSelec)
            If k < 0 Then Continue For
            j = j + 1
            aPointer(j) = i
            VarName(j) = Trim(L_GErr2D(UBound(L_GErr2D, 1) - i, 0))
            ' A value that IsAppDbl can't parse still keeps its name and pointer in the arrays.
            If Not IsAppDbl(L_GErr2D(UBound(L_GErr2D, 1) - i, 1), VarValue(j)) Then Continue For
        Next
        CorrelationsToExcel(aPointer, VarName, VarValue)
    End Sub

    Private Sub cmdHelp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdHelp.Click
        ShowHelpByID(Me, Me.Tag.ToString)
    End Sub
    Private Sub cmdClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdClose.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    Public Sub SetButtons()
        ' L_Part 0 shows the selection panel; any other value shows the results panel.
        Elim0.Visible = L_Part = 0
        Elim1.Visible = L_Part <> 0
        Elim0.Parent = Me : Elim1.Parent = Me

        If L_Part = 0 Then
            cmdStart.Enabled = If(lstSelec.Items.Count > 0, True, False)
            cmdCorrel.Enabled = If(lstSelec.Items.Count > 1, True, False)
            sepCorrel.Visible = True
            cmdCorrel.Visible = True
            sepStop.Visible = False : cmdStop.Visible = False
            cmdBack.Enabled = False : cmdAccept.Enabled = False
            cmdClose.Enabled = True : cmdHelp.Enabled = True

            ProgressBar1.Visible = False
        Else
            cmdStart.Enabled = False
            sepCorrel.Visible = False : cmdCorrel.Visible = False
            ' In the results panel, a visible cmdStop means a run is in progress. While it is,
            ' accepting, going back, closing and help are disabled and the progress bar shows.
            sepStop.Visible = cmdStop.Visible
            cmdStop.Visible = cmdStop.Visible
            cmdAccept.Enabled = If(lstResults.SelectedIndex >= 0, True, False) And Not cmdStop.Visible
            cmdBack.Enabled = Not cmdStop.Visible
            cmdClose.Enabled = Not cmdStop.Visible : cmdHelp.Enabled = Not cmdStop.Visible

            ProgressBar1.Visible = cmdStop.Visible
        End If

        ' Excel export is offered only in the results panel after a run that finished without
        ' being stopped.
        sepExcel.Visible = Elim1.Visible And Not cmdStop.Visible And Not L_Stop
        cmdExcel.Visible = Elim1.Visible And Not cmdStop.Visible And Not L_Stop

    End Sub
    Public Sub DescForm()
        'Captiony, labely
        Dim S1 As String
        Me.Text = GetTaskCapt(False, True) & ": " & Msg(607, -1)
        ' The solver ratio is compared as a Single against each preset so small floating-point
        ' differences don't block a match; no suffix is added when none match.
        If CSng(SLV.SRatio) = CSng(Val(G_SRatioStrict)) Then
            Me.Text += " (" & Msg(1726, -1) & ")"
        ElseIf CSng(SLV.SRatio) = CSng(Val(G_SRatioDetailed)) Then
            Me.Text += " (" & Msg(1727, -1) & ")"
        ElseIf CSng(SLV.SRatio) = CSng(Val(G_SRatioDef)) Then
            Me.Text += " (" & Msg(2295, -1) & ")"
        ElseIf CSng(SLV.SRatio) = CSng(Val(G_SRatioBene)) Then
            Me.Text += " (" & Msg(1728, -1) & ")"
        End If
        ' A begin date or a second balance time adds the balance interval to the caption.
        If Not (ParAC.BegDate = "") Or Not BDT.BalTime2 = "" Then 'specialni vyrovnani
            Me.Text += " ... " & Msg(803, -1) & " " & GetBalInterval2(BDT.BalTime2)
        End If
        '**********************************************************************************
        lblSuspect.Text = PutSpaces(Msg(1156, -1))
        S1 = FmtTxt(Msg(121, -1), 5, True, "", 0) & FmtTxt(Msg(184, -1), 19, True, "", 0) & FmtTxt(Msg(1130, -1), 12, False, "", 0) & FmtTxt(Msg(1132, -1), 13, False, "", 0)
        lblSuspect2.Text = "  " & S1
        lblElim2.Text = " " & FmtTxt(Msg(121, -1), 5, True, "", 0) & FmtTxt(Msg(184, -1), 19, True, "", 0)
        lblResults.Text = Msg(1189, -1) : lblElim.Text = Msg(1190, -1)
        ' The result header uses the L_Pos2 widths, so cmdExcel can cut it into titles the same
        ' way it cuts the rows.
        S1 = FmtTxt(Msg(121, -1), L_Pos2(0), True, "", 0) & FmtTxt(Msg(184, -1), L_Pos2(1), True, "", 0) &
                FmtTxt(Msg(1133, -1), L_Pos2(2), False, "", 0) & FmtTxt(Msg(1139, -1), L_Pos2(3), False, "", 0) & FmtTxt(Msg(1140, -1), L_Pos2(4), False, "", 0) & FmtTxt(Msg(670, -1), L_Pos2(5), False, "", 0) & FmtTxt(Msg(1249, -1), L_Pos2(6), False, "", 0) & FmtTxt("?", L_Pos2(7), False, "", 0)
        lblResults2.Text = S1
        L_DescLen = 25

        Dim Popis1 = Msg(286, -1) & " - " & Msg(398, -1)
        Dim Popis2 = Msg(286, -1) & " - " & Msg(399, -1)
        ' Both labels are padded to the longer of the two texts so their colons line up.
        Dim Popis = GetMaxInt({Len(Popis1), Len(Popis2)})

        lblResults3.Text = FmtTxt(Popis1, Popis, True, "", 0) & ": " & SLV.IterX - 1
        lblResults6.Text = FmtTxt(Popis2, Popis, True, "", 0) & ": " & SLV.IterX
        lblElim.Top = lblSuspect.Top : lblElim2.Top = lblSuspect2.Top

        lblResults3.Left = lstResults.Left : lblResults6.Left = lstResults.Left
        Dim Popis3 = Msg(541, -1)
        Dim Popis4 = Msg(671, -1)
        Dim Popis5 = GetMaxInt({Len(Popis3), Len(Popis4)})
        lblResults4.Text = FmtTxt(Popis3, Popis5, True, "", 0) & ": "
        lblResults7.Text = FmtTxt(Popis4, Popis5, True, "", 0) & ": "
        lblResults5.Text = "" : lblResults8.Text = PutDot(FmtExp(L_PrevStatus, 1, 3, 2))
        lblResults9.Text = ""
        ' The status labels are right-aligned to the edge of lstResults, with their captions
        ' placed just to the left.
        lblResults5.Left = lstResults.Left + lstResults.Width - lblResults8.Width
        lblResults4.Left = lblResults5.Left - lblResults4.Width
        lblResults7.Left = lblResults4.Left
        lblResults8.Left = lblResults5.Left
        lblResults9.Left = lstResults.Left                                                  'Typ (#)

        'Texty na tlacitkach a tooltipy
        '******************************
        cmdStart.Text = Msg(571, -1) : cmdAccept.Text = Msg(1623, -1) : cmdBack.Text = Msg(1624, -1)
        cmdCorrel.Text = "Correlations" : cmdStop.Text = Msg(572, -1)
        cmdClose.Text = Msg(183, -1) : cmdExcel.Text = Msg(1301, -1).Replace("&", "") : cmdHelp.Text = Msg(643, -1).Replace("&", "")
        cmdStart.ToolTipText = Msg(576, -1) : cmdAccept.ToolTipText = Msg(1831, -1) : cmdBack.ToolTipText = Msg(1833, -1)
        cmdCorrel.ToolTipText = "Calculates correlation coefficients" : cmdStop.ToolTipText = Msg(1832, -1)
        cmdExcel.ToolTipText = Msg(1464, -1) : cmdClose.ToolTipText = Msg(577, -1)
        cmdHelp.ToolTipText = Msg(1460, -1)

        SetTooltipText(lstSuspect, Msg(539, -1), True) : SetTooltipText(lstSelec, Msg(540, -1), True)
        SetTooltipText(lstResults, Msg(634, -1), True)
        SetTooltipText(cmdAdd, Msg(896, -1), True) : SetTooltipText(cmdRemove, Msg(897, -1), True)
        SetTooltipText(cmdAddAll, Msg(918, -1), True) : SetTooltipText(cmdRemoveAll, Msg(919, -1), True)

        'Help link
        '**********
        SetHelpID(Me, 96)

    End Sub
    Public Sub AnalItemDesc(ByVal strItem As String, ByRef QTP As String, ByRef Idx As Integer, ByRef Idx2 As Integer)
        '------------------------------------------------------------------------
        'Analyza a ziskani identifikace veliciny (takoveho parametru promenne,
        'ktery pouziva Solver - QTP,Idx,Idx2).

        Dim S1, S2 As String
        Dim PosCC As Integer

        ' Text up to the first space is the quantity type QTP; the remainder may contain a "<...>"
        ' part.
        LineSplitting(strItem, " ", QTP, S1)
        S2 = GetSubstring(S1, "<", ">", PosCC, 0)

        Idx = 0 : Idx2 = 0
        ' Without a bracketed part, the first word of the remainder is looked up as the name under
        ' QTP.
        If PosCC = 0 Then
            'Tad se jedna o plustairi veliciny (kategorii nema).
            LineSplitting(S1, " ", S1, "")
            Idx = GetVarPos(QTP, S1, "")
        ElseIf QTP = "C" Then
            'Tad se jedna o modelune (stari nazvy).
            S1 = S1.Substring(0, PosCC - 1)
            Swap(S1, S2)
            Idx = GetVarPos("S", S1, "")
            Idx2 = GetVarPos(QTP, "", S2)
        Else
            ' Any other type with a bracketed part only beeps, and Idx and Idx2 stay 0.
            ErrBeep()
        End If
    End Sub

    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        ' Escape and F1 trigger the close and help buttons, and the key still goes on to the base
        ' handling.
        If keyData = Keys.Escape Then
            cmdClose.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    '***************************************************************************
    Public Sub SaveElimResStart(ByVal strFile As String, ByVal Variable As String, ByVal Mess As String)

        '   Variable = Surovina  "name.typei.index", "name.typem.merenikk"
        '   Mess = Hlaseni       /stav/ prerusovany vypocet
        strFile = Trim(strFile)
        ' An empty path writes nothing.
        If strFile = "" Then Exit Sub
        Dim fn As Integer = FreeFile()
        ' Output mode replaces any existing content of the file.
        FileOpen(fn, strFile, OpenMode.Output)
        SaveHeader2(fn, " ")
        PrintLine(fn, " " & UCase(PutSpaces(Variable)))
        PrintLine(fn, " " & Mess)
        PrintLine(fn, " ")                                                      'prazdny radek
        FileClose(fn)

    End Sub

    Public Sub InTaskbar()
        'Display minimize and maximize
        Dim lngStyle As Long
        ' In GEE mode the window gets the app-window extended style so it has its own taskbar
        ' button; otherwise that bit is removed if it is set.
        lngStyle = GetWindowLong(Me.Handle.ToInt32, GWL_EXSTYLE)
        If Not ParAC.Ac = "GEE" Then
            If (lngStyle And WS_EX_APPWINDOW) Then lngStyle -= WS_EX_APPWINDOW
        Else
            lngStyle = lngStyle Or WS_EX_APPWINDOW
        End If
        SetWindowLong(Me.Handle.ToInt32, GWL_EXSTYLE, lngStyle)
        ' The window is hidden and shown again with the new style so the taskbar picks up the
        ' change.
        ShowWindow(Me.Handle.ToInt32, SW_HIDE)
        SetWindowLong(Me.Handle.ToInt32, GWL_EXSTYLE, lngStyle)
        ShowWindow(Me.Handle.ToInt32, SW_SHOW)
    End Sub

End Class
End Namespace
