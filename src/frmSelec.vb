' Builds a list of selectable items for the category code held in SEL.DstTP, shows it in the list
' view and writes the chosen row back into SEL. The Load handler fills the matrix Arr2D, which has
' one row per item with the tag in column 0 and the description in column 1. It may append a
' marker row or a blank row, then sets the caption, fills the list, preselects an item and sizes
' the form once through the ResizeEnd handler. TakeItem, run on double-click or Enter, stores the
' selection and closes with OK; Escape or an empty list closes with Cancel. The right-click menu
' and TakeItem share G_TagC, so a component or node picked in one selection can be merged into a
' code built in a later one.
Namespace Torlafen.Net
Partial Public Class frmSelec

    ''' <summary>
    ''' Filled in Load and read afterwards by Form_Activate and ResizeEnd, so it must still hold the
    ''' shown rows. Its column count also sets how many list view columns ResizeEnd adds up.
    ''' </summary>
    Private Arr2D(,) As String
    Private L_BalBasis As Integer
    ''' <summary>
    ''' Makes the automatic sizing in ResizeEnd run only once, so later resizes by the user are not
    ''' undone.
    ''' </summary>
    Private L_Resized As Boolean
    '
    '==============
    Private Sub frmSelec_Load(ByVal sender As Object, ByVal E As EventArgs) Handles MyBase.Load
        '==============
        Dim blnSort As Boolean
        Dim ListFont As System.Drawing.Font
        Dim FromPos As Integer, ToPos As Integer
        Dim IdxLong As Integer
        Dim ArrCSTR(,) As String
        Dim ArrCSTR2(,) As String
        Dim ArrCSTR3(,) As String
        '
        M02_Declar.FrmCanceled = True
        L_Resized = False
        ' True makes ApplyList sort the list by the first column. A category that sets it to False
        ' keeps the order it was filled in.
        blnSort = True
        ' Marker row "<...>" with Msg(589), appended by the "~" cases and several unit cases. Some
        ' unit cases first replace its description with Msg(1790).
        ReDim ArrCSTR(0, 1)
        ArrCSTR(0, 0) = "<...>"
        ArrCSTR(0, 1) = Msg(589)
        ' Its tag is set only by the HTC2+/HTC3+ cases; its description stays as ReDim leaves it.
        ReDim ArrCSTR2(0, 1)
        ' A row of two empty strings that many "*" cases append as a blank entry. ET* gives it a
        ' tag instead.
        ReDim ArrCSTR3(0, 1)
        ArrCSTR3(0, 0) = ""
        ArrCSTR3(0, 1) = ""
        ' Starts the list as one row of two columns, so a code that matches no case still leaves
        ' Arr2D(0, 0) readable for the checks after the Select.
        ReDim Arr2D(0, 1)
        '
        lvwTag0.Items.Clear()
        lvwTag0.Columns.Clear()
        ' Paired with CursorDefault2Current after the list is filled.
        CursorWait2Current()
        '
        Select Case SEL.DstTP
            Case "TASKVAR"
                TaskVars_TypeArray(Arr2D)
                blnSort = False
            Case "STRAPVAR"
                StrapVars_TypeArray(Arr2D)
                blnSort = False


            Case "C"
                Univ_Array("C", Arr2D)
            Case "CA", "CA*"
                FillCompArray2(Arr2D)
                If SEL.DstTP = "CA*" Then AppendRowsToMatrix(Arr2D, ArrCSTR3)
            Case "DCA", "DCA*"
                FillCompArray3(Arr2D)
                If SEL.DstTP = "DCA*" Then AppendRowsToMatrix(Arr2D, ArrCSTR3)
            Case "NMA*"
                FillCompArray4(Arr2D)
                AppendRowsToMatrix(Arr2D, ArrCSTR3)


            Case "EA", "EA*"
                FillElemArray(Arr2D)
                If SEL.DstTP = "EA*" Then AppendRowsToMatrix(Arr2D, ArrCSTR3)
            Case "N"
                Univ_Array("N", Arr2D)
            Case "HN"
                HNodes_CurrArray(Arr2D)
            Case "RN"
                RNodes_CurrArray(Arr2D)
            Case "HNODE"
                HNodes_FreeArray(Arr2D)
            Case "RNODE"
                RNodes_FreeArray(Arr2D)
            Case "NREAC"
                ReDim Arr2D(0, 1)
                NReacs_FreeArray(SEL.SelPos, Arr2D)
            Case "NR", "RE"
                NReacs_CurrArray(SEL.SelPos, Arr2D)
            Case "R"
                Univ_Array("R", Arr2D)
            Case "PT"
                ListOfTurbines(Arr2D)
            Case "TID"
                ListOfIsentropics("T", Msg(2272, 0), Arr2D)
                ' The blank row is appended only when the list already has a tag, so an empty
                ' result does not gain an extra row. An extra row would make the empty-list check
                ' after the Select pass.
                If Arr2D(0, 0) <> "" Then AppendRowsToMatrix(Arr2D, ArrCSTR3)
            Case "XID"
                ListOfIsentropics("X", Msg(2273, 0), Arr2D)
                If Arr2D(0, 0) <> "" Then AppendRowsToMatrix(Arr2D, ArrCSTR3)
            Case "VID"
                ListOfIsentropics("V", Msg(2274, 0), Arr2D)
                If Arr2D(0, 0) <> "" Then AppendRowsToMatrix(Arr2D, ArrCSTR3)
            Case "VID2"
                ListOfIsentropics("V", Msg(2317, 0), Arr2D)
            Case "E", "HTC", "Q"
                Univ_Array("E", Arr2D)
            Case "PASS"
                ListOfPasses(Arr2D)


            Case "S"
                Strms_AllArray(Arr2D)
                blnSort = False
            Case "S~"
                Strms_AllArray(Arr2D)
                ' Unlike "S", this case leaves blnSort True, so the list is sorted with the marker
                ' row included. ApplyList then adds one more row for this code.
                AppendRowsToMatrix(Arr2D, ArrCSTR)
            Case "MVAR", "MVAR*"
                MasterVarArray(Arr2D)
                If Arr2D(0, 0) <> "" Then
                    If SEL.DstTP = "MVAR*" Then
                        AppendRowsToMatrix(Arr2D, ArrCSTR3)
                    End If
                End If
            Case "MF"
                Strms_NonEnergArray(Arr2D)
            Case "MF+"
                Strms_NonEnergArray(Arr2D, True)
            Case "MF+M"
                Strms_NonEnergArray(Arr2D, True)
            Case "MF~"
                Strms_NonEnergArray(Arr2D)
                AppendRowsToMatrix(Arr2D, ArrCSTR)
            Case "HF"
                Strms_EnergArray(Arr2D)


            Case "HF~"
                Strms_EnergArray(Arr2D)
                AppendRowsToMatrix(Arr2D, ArrCSTR)
            Case "PHF"
                ListOfHeatFluxes(Arr2D)
            Case "MS"
                MStrm_Array(SEL.SelPos, Arr2D)
            Case "WMS"
                WStrms_Array(Arr2D)
            Case "MCMS"
                MCStrms_Array(Arr2D)


            Case "BF"
                ListOfBrineFluxes(Arr2D)
                blnSort = False
            Case "WB"
                WaterAndBrine(Arr2D)
                blnSort = False


            Case "T"
                Univ_Array("T", Arr2D)
            Case "TH1", "TH2", "TC1", "TC2"
                Univ_Array("T", Arr2D)


            Case "T*"
                Univ_Array("T", Arr2D)
                If Arr2D(0, 0) <> "" Then AppendRowsToMatrix(Arr2D, ArrCSTR3)
            Case "T~"
                Univ_Array("T", Arr2D)
                AppendRowsToMatrix(Arr2D, ArrCSTR)


            Case "P"
                Univ_Array("P", Arr2D)
            Case "P*"
                Univ_Array("P", Arr2D)
                If Arr2D(0, 0) <> "" Then AppendRowsToMatrix(Arr2D, ArrCSTR3)
            Case "P~"
                Univ_Array("P", Arr2D)
                AppendRowsToMatrix(Arr2D, ArrCSTR)


            Case "X"
                Univ_Array("X", Arr2D)
            Case "X*"
                Univ_Array("X", Arr2D)
                If Arr2D(0, 0) <> "" Then AppendRowsToMatrix(Arr2D, ArrCSTR3)
            Case "X~"
                Univ_Array("X", Arr2D)
                AppendRowsToMatrix(Arr2D, ArrCSTR)


            Case "EPS"
                Univ_Array("EPS", Arr2D)
            Case "EPS*"
                Univ_Array("EPS", Arr2D)
                If Arr2D(0, 0) <> "" Then AppendRowsToMatrix(Arr2D, ArrCSTR3)
            Case "EPS~"
                Univ_Array("EPS", Arr2D)
                AppendRowsToMatrix(Arr2D, ArrCSTR)


            Case "V"
                Univ_Array("V", Arr2D)
            Case "V*"
                Univ_Array("V", Arr2D)
                If Arr2D(0, 0) <> "" Then AppendRowsToMatrix(Arr2D, ArrCSTR3)
            Case "V~"
                Univ_Array("V", Arr2D)
                AppendRowsToMatrix(Arr2D, ArrCSTR)


            Case "HTC2", "HTC2+"
                ' Uses the "V" list with a fixed label. The "+" variants add a row whose tag
                ' starts "<+ New", and its description is left unset.
                ListOfIsentropics("V", "HTC", Arr2D)
                If InStr(SEL.DstTP, "+") > 0 Then
                    ArrCSTR2(0, 0) = "<+ New HTC ...>"
                    AppendRowsToMatrix(Arr2D, ArrCSTR2)
                End If
            Case "HTC3", "HTC3+"
                ListOfIsentropics("V", "DUTY", Arr2D)
                If InStr(SEL.DstTP, "+") > 0 Then
                    ArrCSTR2(0, 0) = "<+ New DUTY ...>"
                    AppendRowsToMatrix(Arr2D, ArrCSTR2)
                End If
            Case "TP"
                Type_Array(Arr2D)
            Case "TPZ"
                Type_Array2(Arr2D)
            Case "FTP"
                FType_Array(Arr2D)
            Case "VTP"
                VType_Array(Arr2D)
                blnSort = False
            Case "VTP*"
                VType_Array(Arr2D)
                AppendRowsToMatrix(Arr2D, ArrCSTR)
                blnSort = False
            Case "SFT"
                SFlowType_Array(Arr2D)
                blnSort = False
            Case "LV"
                ReDim Arr2D(1, 1)
                Arr2D(0, 0) = "A"
                Arr2D(0, 1) = Msg(1971)
                Arr2D(1, 0) = "L"
                Arr2D(1, 1) = Msg(1972)
                blnSort = False
            Case "TIV"
                IType_Array(Arr2D)
                blnSort = False
            Case "MFU", "MFU*", "REU"


                ' The basis is kept in L_BalBasis. The first letter of the code, "M" for MFU/MFU*
                ' or "R" for REU, picks the unit family.
                L_BalBasis = GetBalanceBasis(SEL.SelID)
                Units_Array2(SEL.DstTP.Substring(0, 1), L_BalBasis, Arr2D)
                If SEL.DstTP.EndsWith("*") Then
                    AppendRowsToMatrix(Arr2D, ArrCSTR)
                End If
                blnSort = False
            Case "MFU+MLFU", "MFU+MLFU*"
                ' Builds the list for basis 0 in Arr2D and the list for basis 1 in a separate
                ' matrix, then joins them. The second matrix starts with bounds (-1, -1), which
                ' means no elements, so Units_Array2 fills it from nothing.
                Units_Array2(SEL.DstTP.Substring(0, 1), 0, Arr2D)


                Dim EmptyArr2D(,) As String
                ReDim EmptyArr2D(-1, -1)
                Units_Array2(SEL.DstTP.Substring(0, 1), 1, EmptyArr2D)
                AppendRowsToMatrix(Arr2D, EmptyArr2D)
                If SEL.DstTP.EndsWith("*") Then
                    AppendRowsToMatrix(Arr2D, ArrCSTR)
                End If
                blnSort = False
            Case "HFU", "HFU*", "HFU~"
                ' Always uses basis 0. HFU* adds the blank row and HFU~ adds the marker row.
                Units_Array2(SEL.DstTP.Substring(0, 1), 0, Arr2D)
                If SEL.DstTP = "HFU*" Then AppendRowsToMatrix(Arr2D, ArrCSTR3)
                If SEL.DstTP = "HFU~" Then AppendRowsToMatrix(Arr2D, ArrCSTR)
                blnSort = False
            Case "CU", "TU", "PU", "XU"
                ' The first letter ("C", "T", "P" or "X") names the unit family.
                UnitsArray(SEL.DstTP.Substring(0, 1), Arr2D)
                blnSort = False
            Case "CU*", "TU*", "PU*", "XU*"
                UnitsArray(SEL.DstTP.Substring(0, 1), Arr2D)
                If SEL.DstTP.EndsWith("*") Then AppendRowsToMatrix(Arr2D, ArrCSTR)
                blnSort = False
            Case "VU", "DVU", "DU", "HU", "SEU", "HTCU", "LU"
                ' Drops the final "U" to get the family, for example "DVU" gives "DV", "HTCU"
                ' gives "HTC" and "LU" gives "L".
                UnitsArray(SEL.DstTP.Substring(0, Len(SEL.DstTP) - 1), Arr2D)
                blnSort = False
            Case "VU*", "DVU*", "DU*", "HU*", "SEU*", "HTCU*", "LU*"
                ' Drops the trailing "U*", for example "HTCU*" gives "HTC" and "SEU*" gives "SE".
                UnitsArray(SEL.DstTP.Substring(0, Len(SEL.DstTP) - 2), Arr2D)
                ArrCSTR(0, 1) = Msg(1790) '<Current Units>
                AppendRowsToMatrix(Arr2D, ArrCSTR)
                blnSort = False
            Case "MU", "MU*", "MLU", "MLU*"
                L_BalBasis = GetBalanceBasis(SEL.SelID)
                ' MU and MLU both get the same basis-dependent list here; only their captions
                ' differ in GetSelCapt3.
                Units_Array3(L_BalBasis, Arr2D)
                If SEL.DstTP.EndsWith("*") Then
                    ArrCSTR(0, 1) = Msg(1790) '<Current Units>
                    AppendRowsToMatrix(Arr2D, ArrCSTR)
                End If
                blnSort = False
            Case "VLU", "VLU*", "CTU", "CTU*"
                ' The first two letters, "VL" or "CT", name the family.
                UnitsArray(SEL.DstTP.Substring(0, 2), Arr2D)
                If SEL.DstTP.EndsWith("*") Then
                    ArrCSTR(0, 1) = Msg(1790) '<Current Units>
                    AppendRowsToMatrix(Arr2D, ArrCSTR)
                End If
                blnSort = False
            Case "AU", "AU*", "UU", "UU*"
                ' A fixed single row with tag "1"; the "*" variants add the marker row below it.
                ReDim Arr2D(0, 1)
                Arr2D(0, 0) = "1"
                Arr2D(0, 1) = Msg(1201) '" (no units)"
                If SEL.DstTP.EndsWith("*") Then
                    ArrCSTR(0, 1) = Msg(1790) '<Current Units>
                    AppendRowsToMatrix(Arr2D, ArrCSTR)
                End If
                blnSort = False
            Case "QMINU"
                ReDim Arr2D(0, 1)
                Arr2D(0, 0) = "1"
                Arr2D(0, 1) = Msg(1168) '"Gallons"
                blnSort = False
            Case "PM", "PM*"
                FillModelArray(Arr2D)
                If SEL.DstTP = "PM*" Then AppendRowsToMatrix(Arr2D, ArrCSTR3)
                blnSort = False
            Case "F4", "F4*"
                FillModelArray4(Arr2D)
                If SEL.DstTP = "F4*" Then AppendRowsToMatrix(Arr2D, ArrCSTR3)
                blnSort = False


            Case "F-"
                FillFuncArray(Arr2D)
            Case "F"
                FillFuncArray2(Arr2D)
                blnSort = False


            Case "F+", "EM"
                FillFuncArray3(Arr2D)
                blnSort = False


            Case "ASME"
                FillFuncArray4(Arr2D)
                blnSort = False
            Case "UE"
                Univ_Array("UE", Arr2D)
            Case "UF"
                UF_Array(Arr2D)
            Case "UF2"
                UF2_Array(Arr2D)
            Case "UF3"
                UF3_Array(Arr2D)
            Case "GE"
                GErr_Array(Arr2D)
                blnSort = False
            Case "STRP"
                FillStrapArray("TANK", Arr2D)
                blnSort = False


            Case "DENS"
                FillStrapArray("DENS", Arr2D)
                blnSort = False


            Case "VISC"
                FillStrapArray("VISC", Arr2D)
                blnSort = False


            Case "AUX"
                FillStrapArray("AUX", Arr2D)
                blnSort = False


            Case "IMG"
                FillImageArray("IMAG", Arr2D)
                blnSort = False
            Case "EP", "EP-", "PS", "PS-"
                Solver_VarArray(Arr2D)
                ' The "-" variants pass the solver list through ClearVirtAuxs before it is shown.
                If SEL.DstTP.EndsWith("-") Then
                    ClearVirtAuxs(Arr2D)
                End If
                blnSort = False


            Case "PSN"
                Solver_VarArray2(ValTP.n, Arr2D)
                blnSort = False


            Case "PSM"
                Solver_VarArray2(ValTP.M, Arr2D)
                blnSort = False


            Case "ET"
                Targets_Array(Arr2D)
                blnSort = False


            Case "ET*"
                Targets_Array(Arr2D)
                ' The blank row gets an upper-cased tag in angle brackets built from Msg(2138). It
                ' is merged with the targets if there are any; otherwise it becomes the whole
                ' list.
                ArrCSTR3(0, 0) = "<" & Msg(2138).ToUpper & ">"
                If Arr2D(0, 0) <> "" Then
                    Arr2D = MergeMatrices(ArrCSTR3, Arr2D, True)
                Else
                    Arr2D = ArrCSTR3
                End If
                blnSort = False
            Case "DS", "DS*"
                Sources_List(Arr2D)
                If SEL.DstTP.EndsWith("*") Then
                    AppendRowsToMatrix(Arr2D, ArrCSTR3)
                End If


            Case "DS+"
                src.n = 0
                SourceList(Arr2D)
            Case "TDS"
                TaskSources_List(Arr2D)
            Case "TIU", "TIU-"
                ' The "-" suffix is passed on as the Boolean argument.
                TaskImportUnits_List(Arr2D, SEL.DstTP.EndsWith("-"))
            Case "TL", "TL*"
                TagList_Array(Arr2D)
                If SEL.DstTP.EndsWith("*") Then
                    AppendRowsToMatrix(Arr2D, ArrCSTR3)
                End If
                blnSort = False
            Case "VARI"
                VariantsArray(Arr2D)
                ' ReDim Preserve can only change the last dimension, so this keeps every row and
                ' drops the last column. For example, bounds (r, 2) become (r, 1).
                ReDim Preserve Arr2D(UBound(Arr2D, 1), UBound(Arr2D, 2) - 1)
                blnSort = False


            Case "VARI0"
                ' The "0" row is built three columns wide, the same width that the trim below cuts
                ' back by one after the variants are appended.
                ReDim Arr2D(0, 2)
                Arr2D(0, 0) = "0"
                Arr2D(0, 1) = Msg(2058)
                Dim Arr2DCurr(,) As String
                ReDim Arr2DCurr(-1, -1)
                VariantsArray(Arr2DCurr)
                AppendRowsToMatrix(Arr2D, Arr2DCurr)
                ReDim Preserve Arr2D(UBound(Arr2D, 1), UBound(Arr2D, 2) - 1)
                blnSort = False


            Case "WIQ"
                Dim ArrStr() As String
                ReDim ArrStr(-1)


                FileReading(PathTo.Conf & "RECON.WIQ", ArrStr)
                ' Each line read from the file becomes one row of a single-column matrix, so the
                ' list has only a tag column.
                ReDim Arr2D(UBound(ArrStr), 0)
                For IdxLong = 0 To UBound(ArrStr)
                    Arr2D(IdxLong, 0) = ArrStr(IdxLong)
                Next
                blnSort = False
            Case "SIM"
                Dim ArrFilesExt(,) As String


                ' When no simulation file is found ToPos becomes 0, so the new-simulation tag is
                ' "<1>". If ToPos came back as 4, the tag would be "<5>".
                If Not IsAnySimulFile(".CFG", FromPos, ToPos) Then
                    ToPos = 0
                End If
                ToPos = ToPos + 1
                ReDim Arr2D(0, 3)
                Arr2D(0, 0) = "<" & CStr(ToPos) & ">"
                Arr2D(0, 1) = Msg(929) '"<New Simulation>"
                ' Existing simulations come back four columns wide. They are appended only when
                ' the first tag is filled, and then every row is cut back to columns 0 and 1.
                ReDim ArrFilesExt(0, 3)
                SimulationsArray(ArrFilesExt)
                If ArrFilesExt(0, 0) <> "" Then
                    AppendRowsToMatrix(Arr2D, ArrFilesExt)
                End If
                ReDim Preserve Arr2D(UBound(Arr2D, 1), 1)
                blnSort = False


            Case "MUM"
                ReDim Arr2D(2, 1)
                Arr2D(0, 0) = "0"
                Arr2D(0, 1) = Msg(584)
                Arr2D(1, 0) = "1"
                Arr2D(1, 1) = Msg(585)
                Arr2D(2, 0) = "2"
                Arr2D(2, 1) = Msg(586)
                blnSort = False
            Case "PRN"
                PrinterArray(Arr2D)
            Case "SQL"
                Server_Array("SQL", Arr2D)
                If Arr2D(0, 0) <> "" Then
                    AppendRowsToMatrix(Arr2D, ArrCSTR3)
                End If


            Case "SQL-"
                ' Narrows the list to a single column before Server_Array fills it; unlike "SQL",
                ' no blank row is appended.
                ReDim Arr2D(0, 0)
                Server_Array("SQL", Arr2D)
            Case "HST"
                History_Array(Arr2D)


        End Select
        '
        SetFontObj(Me, CFG.Charset, CFG.FName)
        ' Sets the caption from GetSelCapt, plus the tooltip and help ID.
        DescForm_Selec()


        '~~~ LISTVIEW
        '========
        ListFont = New System.Drawing.Font(lvwTag0.Font.FontFamily, CInt(lvwTag0.Font.Size * (15 / lvwTag0.Font.Height)))
        lvwTag0.Font = ListFont
        ' Turns a Nothing tag, left by a case that never filled the row, into an empty string for
        ' the tests below.
        Arr2D(0, 0) = Arr2D(0, 0) & ""
        ' The list is shown when the first tag is filled or there is more than one row. Otherwise
        ' it stays hidden, and Form_Activate reports that there are no items.
        If Arr2D(0, 0) <> "" OrElse UBound(Arr2D, 1) > 0 Then
            If SEL.DstTP = "LV" Then
                ' Blanks the tag "A" of the first list-mode row in both the field and the shown
                ' list. TakeItem then returns an empty SelID for that row, and the right-click
                ' menu ignores it.
                Arr2D(0, 0) = ""
            End If
            ApplyList(Arr2D, blnSort)
        Else
            lvwTag0.Visible = False
            ErrBeep()
        End If
        CursorDefault2Current()
        '
        Form_Activate()
        '
        If Me.DialogResult = System.Windows.Forms.DialogResult.Cancel Then
            ' Form_Activate set Cancel because the list was empty, so sizing and centering are
            ' skipped.
            Exit Sub
        End If
        '
        frmSelec_ResizeEnd(Nothing, Nothing)


        ' Runs after the one-time sizing, so the form is centered at its final size.
        CenterToScreen()
        '
    End Sub
    '==========================
    Private Sub frmSelec_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        '==========================
        If Not IsArrayOK(Arr2D) Then Exit Sub
        ' The size is set only on the first call, from Load; ResizeEnd events caused later by the
        ' user return here.
        If L_Resized Then Exit Sub
        '
        Dim ViewRows As Integer, MaxViewRows As Integer
        ' Row count of the list. It is capped below so the form fits the screen's working area
        ' with seven rows to spare; for example, a 50-row fit gives at most 43 visible rows.
        ViewRows = Arr2D.GetUpperBound(0) + 1
        MaxViewRows = GetViewRows(lvwTag0, Screen.PrimaryScreen.WorkingArea.Height) - 5 - 2
        If ViewRows > MaxViewRows Then ViewRows = MaxViewRows
        '
        Dim dx, dy As Integer
        ' dx and dy are the form's non-client size around the list's client area, so adding them
        ' to the wanted list size gives the form size.
        dx = Width - lvwTag0.ClientSize.Width
        dy = Height - lvwTag0.ClientSize.Height
        '
        Dim NewHeight As Integer
        NewHeight = GetViewHeight(lvwTag0, ViewRows)


        ' =========== ADJUSTMENTS
        Height = NewHeight + dy
        '
        ' =========== WIDTH
        Dim w, j As Integer
        w = 0
        ' Adds one list view column width per Arr2D column, which relies on FillListView having
        ' created at least that many columns.
        For j = 0 To UBound(Arr2D, 2)
            w = w + lvwTag0.Columns(j).Width
        Next
        ' Leaves room for a vertical scrollbar so the columns are not cut off when the rows
        ' overflow.
        Width = w + dx + SystemInformation.VerticalScrollBarWidth


        ' Set last, so an early return above (an invalid array) lets a later resize try again.
        L_Resized = True
    End Sub
    ''' <summary>
    ''' Reports an empty list or preselects an item. A single row with a blank tag counts as empty:
    ''' it hides the form, shows an error built from the caption, and sets Cancel, which Load
    ''' checks. Otherwise it selects the row whose tag matches SEL.SelID, or else the row at the
    ''' 1-based SEL.SelPos.
    ''' </summary>
    Private Sub Form_Activate()
        '~~~~~~~~~~~~~~~~~~~~~~~~
        Dim StrPrompt As String, StatusTxt As String
        Dim Lvitem As ListViewItem


        StrPrompt = ""
        StatusTxt = ""
        If UBound(Arr2D) = 0 And Arr2D(0, 0) = "" Then
            StatusTxt = GetSelCapt(StrPrompt)
            StrPrompt = GetSelCapt2()
            If StrPrompt <> "" Then StrPrompt = StrPrompt & ": "
            ' The prompt is the caption text from GetSelCapt2 followed by ": ", a line break and
            ' Msg(1174). The status text comes from GetSelCapt4.
            StrPrompt = StrPrompt & vbNewLine & Msg(1174) '"No List of Items Available"
            StatusTxt = GetSelCapt4()
            ' Hidden before the error box appears, so only the message stays on screen.
            Me.Hide()
            ShowError(StrPrompt, StatusTxt)
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Else
            Lvitem = Nothing
            If SEL.SelID IsNot Nothing Then
                ' Only an item whose tag equals SelID exactly is selected.
                For Each LvCand As ListViewItem In lvwTag0.Items
                    If String.Equals(LvCand.Text, SEL.SelID) Then
                        Lvitem = LvCand
                        Exit For
                    End If
                Next
            End If
            If Lvitem IsNot Nothing Then
                lvwTag0.Items(Lvitem.Index).Selected = True
                lvwTag0.Items(Lvitem.Index).EnsureVisible()
            ElseIf 1 <= SEL.SelPos And SEL.SelPos <= lvwTag0.Items.Count Then
                lvwTag0.Items(SEL.SelPos - 1).Selected = True
                lvwTag0.Items(SEL.SelPos - 1).EnsureVisible()
            End If


        End If
        '

    End Sub
    '
    Private Sub lvwTag0_SelectedIndexChanged(ByVal sender As System.Object, ByVal E As System.EventArgs) Handles lvwTag0.SelectedIndexChanged
        '=================
        '
    End Sub
    '=============================
    Private Sub lvwTag0_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lvwTag0.DoubleClick
        '=============================
        TakeItem()
    End Sub
    '
    Private Sub lvwTag0_KeyPress(ByVal sender As System.Object, ByVal E As System.Windows.Forms.KeyPressEventArgs) Handles lvwTag0.KeyPress
        '================
        Select Case Asc(E.KeyChar)
            ' The key character is compared with Keys values; Enter (13) and Escape (27) equal the
            ' carriage-return and escape character codes.
            Case Keys.Enter
                TakeItem()
            Case Keys.Escape
                ' Escape cancels without touching SEL.
                FrmCanceled = True
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel


        End Select


    End Sub
    Private Sub lvwTag0_KeyUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwTag0.KeyUp
        '==========
        If e.Control And e.KeyCode = Keys.C Then
            If lvwTag0.SelectedItems.Count = 0 Then Exit Sub
            ' Ctrl+C copies only the tag of the first selected item.
            With lvwTag0.SelectedItems(0)
                Dim S_Selected As String = .Text
                Clipboard.Clear()
                Clipboard.SetText(S_Selected)
            End With
        End If
        '
    End Sub
    Private Sub mnuClip0_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuClip0.Click
        '============
        Dim tag As String = ""
        Dim desc As String = ""
        '
        LineSplitting(mnuClip0.Text, ":", tag, desc)
        Clipboard.Clear()
        Clipboard.SetText(desc)
    End Sub


    Private Sub mnuClip1_Click_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuClip1.Click
        '=============
        Dim tag As String = ""
        Dim desc As String = ""

        ' Same as mnuClip0, but for the description menu entry.
        LineSplitting(mnuClip1.Text, ":", tag, desc)
        Clipboard.Clear()
        Clipboard.SetText(desc)


    End Sub
    ''' <summary>
    ''' A right-click builds the two copy-menu texts from the selected row's tag and description. In
    ''' UDF mode it instead builds a bracketed code for the tag entry, and may merge in G_TagC from
    ''' an earlier selection.
    ''' </summary>
    Private Sub lvwTag0_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lvwTag0.MouseUp
        '=============
        Dim S_Tag As String
        Dim S_Desc As String
        Dim L_StrTemp As String
        '
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
            If lvwTag0.SelectedItems.Count = 0 Then Exit Sub
            With lvwTag0.SelectedItems(0)
                S_Tag = .Text
                ' Rows with a blank tag, such as the appended blank rows, get no menu.
                If S_Tag = "" Then Exit Sub
                S_Desc = ""
                If .SubItems.Count > 1 Then S_Desc = .SubItems(1).Text


                ' The description entry is hidden when the row has no description.
                mnuClip1.Visible = S_Desc <> ""
                mnuClip0.Text = Msg(1218) & "  " & S_Tag
                mnuClip1.Text = Msg(1219) & "  " & S_Desc
                '
                If SEL.ForUDF Then


                    L_StrTemp = MinusChar(SEL.DstTP, "+")
                    ' Flow codes are shown as stream codes, so "MF" and "HF" both become "S".
                    If L_StrTemp = "MF" Then L_StrTemp = "S"
                    If L_StrTemp = "HF" Then L_StrTemp = "S"
                    If L_StrTemp = "MF+M" Then L_StrTemp = "S"


                    ' Wraps the tag in the code form, for example tag "W1" with code "S" gives
                    ' "[S<W1>]".
                    S_Tag = "[" & L_StrTemp & "<" & S_Tag & ">]"


                    ' C and RN keep G_TagC so it is there for a later MF+ or NR selection; MF+ and
                    ' NR merge it into their code and clear it; every other code just clears it.
                    Select Case SEL.DstTP
                        Case "C"
                        Case "RN"
                        Case "MF+"
                            S_Tag = MergeCodes("C", S_Tag, "[C<" & G_TagC & ">]")
                            G_TagC = ""
                        Case "NR"
                            S_Tag = MergeCodes("NR", "[RN<" & G_TagC & ">]", S_Tag)
                            G_TagC = ""
                        Case Else
                            G_TagC = ""
                    End Select


                    ' In UDF mode the tag entry shows the merged code after Msg(202) and ":  #U:".
                    mnuClip0.Text = Msg(202) & ":  #U:" & S_Tag


                End If
            End With
        End If
    End Sub
    Public Sub DescForm_Selec()
        '===============


        Text = GetSelCapt("")
        SetTooltipText(lvwTag0, Msg(1193), True)
        SetHelpID(Me, 64)
    End Sub
    ''' <summary>
    ''' The parameter is ignored and replaced by GetSelCapt2. The result is Msg(1789), plus ": " and
    ''' the trimmed label when that label is not empty.
    ''' </summary>
    Public Function GetSelCapt(ByVal strPrompt As String) As String
        '=============================
        Dim L_StrRes As String
        L_StrRes = Msg(1789)


        strPrompt = GetSelCapt2()
        If strPrompt <> "" Then L_StrRes = L_StrRes & ": " & Trim(strPrompt)


        Return L_StrRes
    End Function
    Public Function GetSelCapt2() As String
        '=============================
        Dim L_StrRes As String
        '
        L_StrRes = ""
        ' Maps the category code to a label. Unit codes go to GetSelCapt3, and codes with no case
        ' give an empty label, which leaves the caption as Msg(1789) alone.
        Select Case SEL.DstTP
            Case "STRAPVAR"
                L_StrRes = Msg(589)
            Case "MFU", "HFU", "CU", "TU", "PU", "XU"
                L_StrRes = GetSelCapt3()


            Case "MFU*", "HFU*", "HFU~", "CU*", "TU*", "PU*", "XU*"
                L_StrRes = GetSelCapt3()
            Case "MFU+MLFU", "MFU+MLFU*"
                L_StrRes = GetSelCapt3()


            Case "MU", "MLU", "VU", "VLU", "DVU", "DU", "HU", "SEU", "LU", "CTU"
                L_StrRes = GetSelCapt3()


            Case "MU*", "MLU*", "VU*", "VLU*", "DVU*", "DU*", "HU*", "SEU*", "LU*", "CTU*"
                L_StrRes = GetSelCapt3()


            Case "AU", "AU*", "UU", "UU*", "HTCU", "HTCU*"
                L_StrRes = GetSelCapt3()


            Case "S", "S~"
                L_StrRes = Msg(132) '"Streams:"
            Case "WMS", "MCMS"
                L_StrRes = Msg(132) '"Streams:"
            Case "BF"
                L_StrRes = Msg(132) '"Streams:"
            Case "WB"
                L_StrRes = Msg(2295)
            Case "MS"
                L_StrRes = Msg(907) '"Multi-stream:"
            Case "MF", "MF+", "MF~"
                L_StrRes = Msg(1171)
            Case "HF", "HF~", "PHF"
                L_StrRes = Msg(1690)
            Case "DC", "DC*"


                L_StrRes = Msg(126) & " (" & LCase(Msg(879)) & ")" '"Components"
            Case "C", "CA", "CA*"
                L_StrRes = Msg(126) '"Components"
            Case "DCA", "DCA*", "NMA*"
                L_StrRes = Msg(126) '"Components"
            Case "EA", "EA*"
                L_StrRes = Msg(1859) '"Elements"
            Case "R"
                L_StrRes = Msg(105) '"Reactions"
            Case "NREAC"
                L_StrRes = Msg(1137)
            Case "T", "T*", "T~", "TID"
                L_StrRes = Msg(134) '"Temperature"
            Case "TH1"
                L_StrRes = Msg(441) & " - " & Msg(1707) '"Hot Stream" &...
            Case "TH2"
                L_StrRes = Msg(441) & " - " & Msg(1708) '"Hot Stream" &...
            Case "TC1"
                L_StrRes = Msg(442) & " - " & Msg(1707) '"Cold Stream" &...
            Case "TC2"
                L_StrRes = Msg(442) & " - " & Msg(1708) '"Cold Stream" &...
            Case "P", "P*", "P~"
                L_StrRes = Msg(135) '"Pressure"
            Case "X", "X*", "X~", "XID"
                L_StrRes = Msg(136)
            Case "EPS", "EPS*", "EPS~"
                L_StrRes = Msg(191) '"Epsilon Factor"
            Case "V", "V*", "V~", "VID", "VID2", "HTC2"
                L_StrRes = Msg(833) '"Volume"
            Case "STRP"
                L_StrRes = Msg(1742) '"StripChart"
            Case "DENS"
                L_StrRes = Msg(1902) '"Liquid DensityChart"
            Case "VISC"
                L_StrRes = Msg(1903) '"LiquidViscosityChart"
            Case "AUX"
                L_StrRes = Msg(1867) '"AuxiliaryChart"
            Case "EP", "EP-", "PS", "PS-"
                L_StrRes = Msg(1084) '"Specifications"
            Case "PSN"
                L_StrRes = Msg(130) '"Dependent Variable"
            Case "PSM"
                L_StrRes = Msg(129) '"Independent Variable"
            Case "F-", "F", "F+", "EM"


                L_StrRes = Msg(1847) '"Functions"
            Case "UE"
                L_StrRes = Msg(1101) '"Text/Label"
            Case "UF", "UF2", "UF3"
                L_StrRes = Msg(1886) '"User-Defined Function"
            Case "GE"
                L_StrRes = Msg(1625) '"Error Codes"
            Case "ET", "ET*"
                L_StrRes = Msg(1510) '"Target External Variables"
            Case "DS", "DS*", "DS+", "TDS"
                L_StrRes = Msg(719) '"Data Sources"
            Case "LV"
                L_StrRes = Msg(1973) '"List Mode"
            Case "TP", "TPZ"
                L_StrRes = Msg(878) '"Type"
            Case "VTP", "VTP*"
                L_StrRes = Msg(1790)
            Case "FTP"
                L_StrRes = Msg(847) '"Funct Type"
            Case "TIV"
                L_StrRes = Msg(589)
            Case "N"
                L_StrRes = Msg(50)
            Case "RNODE"
                L_StrRes = Msg(1199) '"Guessed Reaction Branches"
            Case "HNODE"
                L_StrRes = Msg(1192) '"Calculated Reaction Branches"
            Case "RN"
                L_StrRes = Msg(645) '"Rec Nodes"
            Case "NR", "RE"
                ' Includes the ID of the node found through SEL.SelPos, so SelPos must be a valid
                ' position there.
                L_StrRes = Msg(646) & " " & BDT.Node.ID(BDT.RNode.Node(SEL.SelPos))
            Case "PT"
                L_StrRes = Msg(2266)
            Case "E"
                L_StrRes = Msg(542)
            Case "Q"
                L_StrRes = Msg(193) '"Mteq Constants Set"
            Case "HTC"
                L_StrRes = Msg(1104) '"Heat Balance Step"


            Case "PASS"
                L_StrRes = Msg(913)


            Case "PM", "PM*"
                L_StrRes = Msg(1860) '"NonLinear Model"
            Case "REU"
                L_StrRes = Msg(2019)
            Case "VARI", "VARI0"
                L_StrRes = Msg(2051)
            Case "SIM"
                L_StrRes = Msg(2249)
            Case "MUM"
                L_StrRes = Msg(583) & "..."
            Case "PRN"
                L_StrRes = "Printer"
            Case "SFT"
                L_StrRes = Msg(2122)
            Case "SQL", "SQL-"
                L_StrRes = "SQL Server"
            Case "HST"
                L_StrRes = "History"
            Case "MVAR", "MVAR*"


                L_StrRes = Msg(2127) '"Master Variables"
            Case "TASKVAR"


                L_StrRes = Msg(589)


        End Select
        '
        '
        Return L_StrRes
    End Function
    Public Function GetSelCapt3() As String
        '=======================================
        '
        '
        Dim L_StrPrefix As String
        Dim L_StrSuffix As String


        ' The result is Msg(197), with the lower-cased suffix in parentheses when the code has
        ' one; for example, "CU" gives Msg(197) & " (" & LCase(Msg(188)) & ")". AU and UU get no
        ' suffix.
        L_StrPrefix = Msg(197)
        L_StrSuffix = ""


        Select Case SEL.DstTP


            Case "MFU"
                L_StrSuffix = Msg(1575)


            Case "MFU*"
                L_StrSuffix = Msg(1575)


            Case "HFU", "HFU*", "HFU~"
                L_StrSuffix = Msg(1577)


            Case "MFU+MLFU", "MFU+MLFU*"
                L_StrSuffix = Msg(163) '"Mass Flowrate"


            Case "CU", "CU*"
                L_StrSuffix = Msg(188)


            Case "TU", "TU*"
                L_StrSuffix = Msg(1578)


            Case "PU", "PU*"
                L_StrSuffix = Msg(1579)


            Case "XU", "XU*"
                L_StrSuffix = Msg(1580)


            Case "DVU", "DVU*"
                L_StrSuffix = Msg(1786)


            Case "DU", "DU*"
                L_StrSuffix = Msg(1785)


            Case "HU", "HU*"
                L_StrSuffix = Msg(1787)


            Case "SEU", "SEU*"
                L_StrSuffix = Msg(1105)


            Case "LU", "LU*"
                L_StrSuffix = Msg(1782)


            Case "HTCU", "HTCU*"


                L_StrSuffix = Msg(1290)


            Case "MU", "MU*"
                L_StrSuffix = Msg(1780)


            Case "MLU", "MLU*"
                L_StrSuffix = Msg(1715)


            Case "CTU", "CTU*"
                L_StrSuffix = Msg(1858)


            Case "VU", "VU*", "VLU", "VLU*"
                L_StrSuffix = Msg(1781)


            Case "AU", "AU*", "UU", "UU*"
                L_StrSuffix = ""
        End Select


        If L_StrSuffix <> "" Then
            L_StrPrefix = L_StrPrefix & " (" & LCase(L_StrSuffix) & ")"
        End If
        '
        Return L_StrPrefix
    End Function
    '===========================================================
    Public Function GetSelCapt4() As String
        '=============================
        Dim L_StrRes As String
        '
        L_StrRes = ""


        ' The listed codes leave the status text empty; any other code gets the task caption from
        ' GetTaskCapt. Load uses this only for the empty-list error.
        Select Case SEL.DstTP
            Case "EA", "CA", "DCA", "TP", "TPZ", "FTP", "ET"
            Case "EA*", "CA*", "DCA*", "NMA*", "ET*"
            Case "MFU", "HFU", "CU", "TU", "PU", "XU"
            Case "MU", "VU", "VLU", "DVU", "DU", "HU", "LU"
            Case "MU*", "VU*", "VLU*", "DVU*", "DU*", "HU*", "SEU*", "LU*"
            Case "AU", "UU"
            Case "AU*", "UU*"
            Case "VTP"
            Case Else
                L_StrRes = GetTaskCapt(False, True)
        End Select
        '
        Return L_StrRes
    End Function
    '==============================================
    Public Sub ApplyList(ByVal Arr2D(,) As String, ByVal blnSort As Boolean)
        '====================================
        If blnSort Then
            ' Sorts by the first column (index 0) when the Load case left blnSort True.
            SortAndOrderArray(0, Arr2D)
        End If


        Select Case SEL.DstTP
            Case "S~", "T~", "P~", "X~", "EPS~", "V~"
                ' For the "~" stream and property codes, RedimPreserveStr2 is called with a row
                ' bound one above the current one; for example, upper bound 4 becomes 5.
                RedimPreserveStr2(Arr2D, UBound(Arr2D, 1) + 1, UBound(Arr2D, 2))
        End Select


        ' The result of FillListView is not acted on.
        If Not FillListView(lvwTag0, Arr2D) Then
        End If


    End Sub
    '==============================
    Public Sub TakeItem()
        '==============================
        Dim TagName As String


        ' Does nothing without a selection, so the form stays open and FrmCanceled stays True.
        If lvwTag0.SelectedItems.Count = 0 Then Exit Sub
        With lvwTag0.SelectedItems(0)
            TagName = .Text
            ' The tag and the column-1 description become SEL.SelID and SEL.SelDesc; some codes
            ' below also set SelPos or rewrite SelID.
            SEL.SelID = TagName
            SEL.SelDesc = ""
            If .SubItems.Count > 1 Then SEL.SelDesc = .SubItems(1).Text
            '
            Select Case SEL.DstTP
                Case "EM"
                    ' Here SelPos is the 0-based list index, whereas Form_Activate reads SelPos as
                    ' 1-based.
                    SEL.SelPos = lvwTag0.SelectedIndices(0)
                Case "EP", "PS", "EP-", "PS-"
                    Try
                        ' SelPos is taken from the third column; if that column is missing, the
                        ' error is swallowed and SelPos keeps its old value.
                        SEL.SelPos = Val(.SubItems(2).Text)
                    Catch ex As Exception
                    End Try
                Case "PASS"
                    SEL.SelPos = lvwTag0.SelectedIndices(0)
                Case "PSN", "PSM"


                    ' Splits the tag at a space. The first part overwrites SEL.DstTP and the rest
                    ' becomes TagName, so the inner Select and the G_TagC checks below see the
                    ' item's own code.
                    LineSplitting(TagName, " ", SEL.DstTP, TagName)


                    Select Case SEL.DstTP
                        Case "C", "NR"
                            ' Builds "inner:prefix" from the tag; a tag "X<A>" gives "A" from
                            ' between the angle brackets and "X" from between "[" and "<", so
                            ' SelID becomes "A:X".
                            SEL.SelID = GetSubstring(TagName, "<", ">") & _
                                        ":" & GetSubstring("[" & TagName, "[", "<")
                        Case Else
                            SEL.SelID = TagName


                    End Select


            End Select


            If SEL.DstTP = "C" Then
                ' Keeps the picked component tag for the next right-click merge in MouseUp. This
                ' can also happen after a PSN/PSM item rewrote DstTP to "C".
                G_TagC = TagName
            End If
            If SEL.DstTP = "RN" Then
                G_TagC = TagName
            End If
        End With
        ' Closes the dialog as accepted; FrmCanceled is cleared so callers see a real selection.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        FrmCanceled = False
    End Sub
End Class
End Namespace
