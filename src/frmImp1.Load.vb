' Prepares the import form when it loads. It sets up a hidden autocomplete combo box and reads the
' data sources if none are loaded. It then builds the tab strip from the variable categories that
' hold data, selects the tab matching PAR.VarTP, and seeds the rate and concentration positions
' and the import tag from the first row of Rate2D. LoadStep labels each stage, so a failure inside
' the Try reports where it happened, sets G_LoadErr and cancels the dialog. Sizing and centring
' run after the Try unless one of the two early returns was taken.
Namespace Torlafen.Net
Partial Public Class frmImp1
    Inherits System.Windows.Forms.Form

    Private Sub frmImp1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim LoadStep As String
        Dim li As Integer
        Dim lj As Integer

        ' The wait cursor set here is restored by CursorDefault2Current on both early returns and
        ' at the end of the method, which the error path also reaches.
        CursorWait2Current()
        comboBox.Visible = False
        comboBox.DropDownStyle = ComboBoxStyle.DropDown
        comboBox.AutoCompleteMode = AutoCompleteMode.SuggestAppend
        comboBox.AutoCompleteSource = AutoCompleteSource.ListItems
        ' The combo starts hidden with a single empty item, and committed selections go to
        ' ComboBox_SelectionChanged.
        comboBox.Items.AddRange(New String() {""})
        Me.Controls.Add(comboBox)

        AddHandler comboBox.SelectionChangeCommitted, AddressOf ComboBox_SelectionChanged
        L_DGV = {grdImp, grdImpC}
        lvwTag0.BackColor = Color.FromArgb(255, 237, 255, 214)
        cboCode.BackColor = lvwTag0.BackColor
        LoadStep = ""
        Try

            Font = GetFontObj(Me.Font, CFG.Charset, CFG.FName, 0)
            G_LoadErr = False

            ' The task-changed flag is snapshotted in TaskChangedOld, and the form's own changed,
            ' activated and checking flags are cleared.
            TaskChangedOld = TSK.TaskChanged
            FrmChanged = False
            L_Activated = False
            L_Checking = False

            ' Citazione di accodamento
            ' ========================
            LoadStep = "MDB"
            ' LoadStep names the current step and is shown in the error message if the load fails.
            GUI_MessBar(Msg(1920, -1) & " """ & PathTo.Conf & "DSOURCES.ACCDB"" ...", 4)

            ' Sources are read only when none are loaded. ImpTag is then sized 0 To src.n, so it
            ' keeps one slot even when src.n stays 0.
            If src.n = 0 Then
                ReadSources("", "")
            End If
            ReDim ImpTag(0 To src.n)

            If src.n > 0 Then
                ' The code combo is filled only when sources exist and AppVersion is at least 3.
                If TSK.AppVersion >= 3 Then FillCboCode()
            End If

            L_Activated = False

            BDT_Old = CloneObj(BDT)

            ' Remove all tabs but 'Store'
            For index As Integer = tabImp.TabCount - 1 To 1 Step -1
                tabImp.TabPages.RemoveAt(index)
            Next
            ' Removing tabs from the last index down keeps the remaining indices valid. Only tab 0
            ' survives and is renamed "S".
            tabImp.TabPages(0).Name = "S"
            tabImp.TabPages(0).Text = "S"

            LoadStep = "Add Tabs"
            Dim lst() As String
            ReDim lst(-1)
            ' With TabIdx 0, tab 0 takes the type from GetAnyForImport, and every other category
            ' with rows is added except the one tab 0 already shows. For example, tp "T" with
            ' BDT.P.n = 2 gives the tabs T and P.
            Select Case PAR.TabIdx
                Case 0
                    Dim tp As String = GetAnyForImport()
                    tabImp.TabPages(0).Name = tp
                    tabImp.TabPages(0).Text = tp
                    With tabImp.TabPages
                        If BDT.T.n > 0 And tp <> "T" Then .Add("T", "T")
                        If BDT.P.n > 0 And tp <> "P" Then .Add("P", "P")
                        If BDT.X.n > 0 And tp <> "X" Then .Add("X", "X")
                        If BDT.Eps.n > 0 And tp <> "EPS" Then .Add("EPS", "EPS")
                        If BDT.A.n > 0 And tp <> "V" Then .Add("V", "V")
                    End With
                Case 1
                    With tabImp.TabPages
                        ' In cases 1 to 3, a tab is added only when the last entry of the list
                        ' filled by the *VarList call is non-empty.
                        StrmVarList(PAR.VarIdx, "T", lst, False)
                        If lst(UBound(lst)) <> "" Then
                            .Add("T", "T")
                        End If
                        StrmVarList(PAR.VarIdx, "EPS", lst, False)
                        If lst(UBound(lst)) <> "" Then
                            .Add("EPS", "EPS")
                        End If
                    End With
                Case 2
                    With tabImp.TabPages
                        NodeVarList(PAR.VarIdx, "T", lst, False)
                        If lst(UBound(lst)) <> "" Then
                            .Add("T", "T")
                        End If
                        NodeVarList(PAR.VarIdx, "P", lst, False)
                        If lst(UBound(lst)) <> "" Then
                            .Add("P", "P")
                        End If
                        NodeVarList(PAR.VarIdx, "X", lst, False)
                        If lst(UBound(lst)) <> "" Then
                            .Add("X", "X")
                        End If
                    End With
                Case 3
                    With tabImp.TabPages
                        ExchVarList(PAR.VarIdx, "T", lst, False)
                        If lst(UBound(lst)) <> "" Then
                            .Add("T", "T")
                        End If
                        ExchVarList(PAR.VarIdx, "P", lst, False)
                        If lst(UBound(lst)) <> "" Then
                            .Add("P", "P")
                        End If
                        ExchVarList(PAR.VarIdx, "X", lst, False)
                        If lst(UBound(lst)) <> "" Then
                            .Add("X", "X")
                        End If
                    End With
            End Select

            ' Selezione tab
            LoadStep = "Sel Tab"
            L_RatePos = 0
            L_ConcPos = 0
            With tabImp
                ' Selection starts at -1, so a tab is chosen only when its name equals the
                ' upper-cased PAR.VarTP and its category has rows. Otherwise no tab stays
                ' selected.
                .SelectedIndex = -1
                For Ix As Integer = 0 To .TabPages.Count - 1
                    If .TabPages(Ix).Name = UCase(PAR.VarTP) Then
                        Select Case .TabPages(Ix).Name
                            Case "S"
                                If BDT.Strm.n > 0 Then .SelectedIndex = Ix
                            Case "T"
                                If BDT.T.n > 0 Then .SelectedIndex = Ix
                            Case "P"
                                If BDT.P.n > 0 Then .SelectedIndex = Ix
                            Case "X"
                                If BDT.X.n > 0 Then .SelectedIndex = Ix
                            Case "EPS"
                                If BDT.Eps.n > 0 Then .SelectedIndex = Ix
                            Case "V"
                                If BDT.A.n > 0 Then .SelectedIndex = Ix
                        End Select
                        If .SelectedIndex >= 0 Then
                            Exit For
                        End If
                    End If
                Next
            End With

            DescForm()

            ' Both guards cancel the dialog, clear the message bar and restore the cursor.
            ' Returning also skips the resizing after the Try.
            If tabImp.TabPages.Count = 0 Then
                ShowError(Msg(595, -1), "") ' Nessuna variabile calcolata ! 
                DialogResult = Windows.Forms.DialogResult.Cancel
                GUI_MessBar("", 4)
                CursorDefault2Current()
                Return
            End If

            Dim CTot As Integer
            ' C counts as n - 1, so a lone C entry adds nothing. With BDT.C.n = 1 and every other
            ' count 0, CTot is 0 and message 893 is shown.
            CTot = BDT.Strm.n + (BDT.C.n - 1) + BDT.T.n + BDT.P.n + BDT.X.n + BDT.Eps.n + BDT.A.n
            If CTot < 1 Then ' Nessuna variabile letta effettuare prima la lettura degli inputs di Sessante a Teorico
                ShowError(Msg(893, -1), "")
                DialogResult = Windows.Forms.DialogResult.Cancel
                GUI_MessBar("", 4)
                CursorDefault2Current()
                Return
            End If

            LoadStep = "ImpTag 1"
            L_DV = GetExportSet()

            IgnoreClick = False

            ' The rate position comes from row 0. The concentration position stays 0 unless
            ' GetConcPos runs below.
            L_RatePos = GetRatePos(0)
            L_ConcPos = 0

            LoadStep = "ImpTag 2"
            ' Concentrations and the import tag are set up only when the first rate row has a
            ' non-empty first column. Columns 4 and 5 of that row go to SetImportTag1.
            If Rate2D(0, 0) <> "" Then
                LoadStep = "ImpTag 3"
                Put_Concs(True, L_RatePos, Conc2D)

                L_ConcPos = GetConcPos(0)

                lblQtyC.Text = GetConcText()
                If PAR.VarTP = "S" Then
                    lblQtyC.ForeColor = GetConcLabelColor(L_RatePos)
                    ' For type "S", the concentration grid is enabled only when BDT.MS at the rate
                    ' position equals that position.
                    grdImpC.Enabled = (BDT.MS(L_RatePos) = L_RatePos)
                End If

                LoadStep = "ImpTag 4"
                SetImportTag1(Rate2D(0, 4), Rate2D(0, 5), PAR.VarTP, L_RatePos, 0)
            End If

            LoadStep = "ImpTag 5"

            ' When no code is selected, the first code is chosen and L_FileCode is reset to 0. The
            ' first tag is then selected and scrolled to the top if the tag list has items but
            ' none is selected.
            If cboCode.Items.Count > 0 Then
                If cboCode.SelectedIndex < 0 Then
                    L_FileCode = 0
                    cboCode.SelectedIndex = 0
                    If lvwTag0.Items.Count > 0 Then
                        If lvwTag0.SelectedItems.Count = 0 Then
                            lvwTag0.SelectedIndex = 0
                            lvwTag0.TopIndex = 0
                        End If
                    End If
                End If
            End If
            IgnoreClick = False

            CenterToParent()

        Catch ex As Exception
            ' A failure flags G_LoadErr, shows the LoadStep label with the message and cancels the
            ' dialog, but execution still continues to the sizing below.
            G_LoadErr = True
            Dim str As String = ex.Message()
            ErrBeep()
            MsgBox(LoadStep & ":" & vbCrLf & str, MsgBoxStyle.Critical, "frmImp1_Load")
            DialogResult = Windows.Forms.DialogResult.Cancel

        Finally

        End Try
        ''''''''''''''''''''''''''''''''''''''''''''''''
        If PAR.TabIdx = 0 Then
            ' The height follows the largest category count plus C.n + 3. Below 17 rows it is a
            ' fixed 497. For la = 10 and lb = 10, lc = 45 and ld = 525, then the height is the
            ' smaller of 525 and lj - 220.
            Call ScreenResolution(li, lj)
            Dim la As Single = GetMax({BDT.Strm.n, BDT.T.n, BDT.P.n, BDT.X.n, BDT.Eps.n, BDT.A.n})
            Dim lb As Single = BDT.C.n + 3
            If la + lb < 17 Then
                Me.Height = 497
            Else
                Dim lc As Single = (la + lb - 17) * 15
                Dim ld As Single = 480 + lc
                Me.Height = GetMin({ld, lj - 220})
            End If
        End If
        CenterToScreen()
        GUI_MessBar("", 4)

        ' Tabs switch to owner-drawn fixed size only after they have all been built and selected.
        tabImp.DrawMode = TabDrawMode.OwnerDrawFixed

        CursorDefault2Current()
    End Sub
End Class
End Namespace
