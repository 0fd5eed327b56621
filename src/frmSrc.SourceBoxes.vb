' Moves data source definitions between the shared Src arrays and the form's grid and source
' boxes, and validates what the user entered. FillBoxes blocks click handling, optionally clears
' and fills the grid boxes through FillGridBoxes, then either picks combo defaults or copies the
' stored columns through FillSourceBoxes. AcceptBoxes runs the other way: grid fields first, then
' options, source text boxes and combo first letters go into Src at the same index, and fields the
' chosen format does not use are blanked. IsSourceOK, with IsSrcParOK and IsSrcParNeeded, stops at
' the first bad entry, shows a message and focuses that box.
Namespace Torlafen.Net
Partial Public Class frmSrc
    Inherits Form

    ' Time and date formats of a CSV source (kept for the text source boxes).
    Private FmtZeitCsv As String = ""
    ''' <summary>
    ''' ClearBoxes resets both format strings to empty together with the boxes.
    ''' </summary>
    Private FmtDatumCsv As String = ""

#Region "A3310 VALIDATE SOURCE DATA"
    'AP50: A6020 VALIDATE SOURCE DATA
    Function IsSourceOK(strVarTP As String) As Boolean
        'IsSourceOk=True, if all present information is consistent

        Dim i As Integer, SourceIdx As Integer
        ' The name is trimmed and upper-cased only for the emptiness test; the caption built below
        ' uses the raw text.
        Dim SourceName As String = UCase(Trim(txtGrid0.Text))
        Dim FldName As String, FldText As String
        Dim Capt As String, Msg1 As String

        ' An empty name is rejected unless the strVarTP argument is PHD, in which case validation
        ' goes on with no name.
        If SourceName = "" Then
            If strVarTP <> "PHD" Then 'allow for variant MailBox: No classic history. Only Iconics
                Msg1 = Msg(1300, -1)
                ShowError(Msg1, "")
                txtGrid0.Focus()
                ' Exit Function leaves the Boolean result at its default False, which is how every
                ' failed check in this function reports failure.
                Exit Function
            End If
        End If

        ' The caption is built once and passed to every error message below, so each error names
        ' the source as typed.
        Capt = Msg(719, -1) & " '" & txtGrid0.Text & "':"
        ' Only visible grid fields 1 to 4 are checked, and the first empty required one stops
        ' validation with its box focused.
        For i = 1 To 4
            If IsGridTextVisible(i) Then
                FldName = GetGridLabel(i) & ":" & vbNewLine
                FldText = GetGridText(i)

                '^670
                Select Case PAR.VarTP

                    ' Blanking FldName exempts a field from the required check; this switch reads
                    ' PAR.VarTP, not the strVarTP argument. PIS, PHD and IP21 require only field
                    ' 3, OPH only field 1, OPC skips fields 2 and 4, MSQL skips field 3, and any
                    ' other variant requires all visible fields.
                    Case "PIS"
                        If i <> 3 Then FldName = ""

                    Case "PHD"
                        If i <> 3 Then FldName = ""

                    Case "OPC"
                        If (i = 2) Or (i = 4) Then FldName = ""

                    Case "IP21"
                        If i <> 3 Then FldName = ""

                    Case "OPH"
                        If i <> 1 Then FldName = ""

                    Case "MSQL"
                        If i = 3 Then FldName = ""

                    Case Else

                End Select

                If FldName <> "" Then
                    If FldText = "" Then
                        FldName = FldName & Msg(1308, -1) '...fehlt
                        '-------------------------
                        ShowError(FldName, Capt)
                        '-------------------------
                        FocusGridText(i)
                        Exit Function
                    End If
                End If
            End If
        Next

        ' With the second format option checked and a variant other than XLS, the column checks
        ' are skipped and the source passes on the grid checks alone.
        If optFormat(1).Checked = True And PAR.VarTP <> "XLS" Then Return True 'VBPat changed from dataview to fileview

        '^010 Quell-Variante:
        Dim OraOK, lDate As Boolean
        ' OraOK is True when any of boxes 20, 21, 24 or 25 holds non-blank text, lDate when any of
        ' 30, 34 or 35 does. For example, only txtSource30 filled gives OraOK False and lDate
        ' True.
        OraOK = (Trim(txtSource20.Text) & Trim(txtSource21.Text) & Trim(txtSource24.Text) & Trim(txtSource25.Text)) <> ""
        lDate = (Trim(txtSource30.Text) & Trim(txtSource34.Text) & Trim(txtSource35.Text)) <> ""

        '^012
        Dim arrEnabled() As Integer
        ' Only the parameter indices returned for this variant are checked, in the returned order,
        ' and the first failure ends the loop.
        arrEnabled = GetEnabledSources(strVarTP)
        Dim EndIdx As Integer = UBound(arrEnabled)
        For i = 0 To EndIdx
            SourceIdx = arrEnabled(i)
            Select Case SourceIdx
                Case 10 'Tabelle
                    If Not IsSrcParOK(strVarTP, SourceIdx, Capt) Then Exit Function
                Case 11 'Datum
                    If Not IsSrcParOK(strVarTP, SourceIdx, Capt) Then Exit Function
                Case 12 'Zeit
                    If Not IsSrcParOK(strVarTP, SourceIdx, Capt) Then Exit Function
                Case 13 'Variable
                    If Not IsSrcParOK(strVarTP, SourceIdx, Capt) Then Exit Function
                Case 14 'Unique
                    ' Box 14 is required here only when the third group is used without the
                    ' second; when both are used, the block after the loop demands that it be
                    ' empty instead.
                    If (Not OraOK) And lDate Then ' otherwise IsSrcParNeeded
                        If Not IsSrcParOK(strVarTP, SourceIdx, Capt) Then Exit Function
                    End If
                Case 16 'Qualitäts-Spalte
                    ' The quality column is required only when a quality value is entered in box
                    ' 36; case 36 below applies the same pairing the other way round.
                    If Trim(txtSource36.Text) <> "" Then 'at most one of both needed
                        If Not IsSrcParOK(strVarTP, SourceIdx, Capt) Then Exit Function
                    End If

                Case 20 'Tabelle
                    If OraOK Then
                        If Not IsSrcParOK(strVarTP, SourceIdx, Capt) Then Exit Function
                    End If
                Case 21 'Datum
                    If OraOK Then
                        If Not IsSrcParOK(strVarTP, SourceIdx, Capt) Then Exit Function
                    End If
                Case 24 'Unique
                    ' Box 24 is checked here only when both groups are in use and box 25 is empty.
                    If (OraOK And lDate And Trim(txtSource25.Text) = "") Then 'otherwise IsSrcParNeeded
                        If Not IsSrcParOK(strVarTP, SourceIdx, Capt) Then Exit Function
                    End If
                Case 25 'DateVal
                    ' Box 25 is required here when the second group is used without the third.
                    If (OraOK And Not lDate) Then 'otherwise IsSrcParNeeded
                        If Not IsSrcParOK(strVarTP, SourceIdx, Capt) Then Exit Function
                    End If

                Case 30 'Tabelle
                    If lDate Then
                        If Not IsSrcParOK(strVarTP, SourceIdx, Capt) Then Exit Function
                    End If
                Case 34 'Unique
                    ' Once table box 30 holds text, its unique and date columns 34 and 35 must
                    ' both be filled.
                    If (Trim(txtSource30.Text) <> "") Then 'source U: Value Unique always needed
                        If Not IsSrcParOK(strVarTP, SourceIdx, Capt) Then Exit Function
                    End If
                Case 35 'DateVal
                    If (Trim(txtSource30.Text) <> "") Then 'source U: Value Date always needed
                        If Not IsSrcParOK(strVarTP, SourceIdx, Capt) Then Exit Function
                    End If
                Case 36 'S-Value
                    If Trim(txtSource16.Text) <> "" Then

                        If Not IsSrcParOK(strVarTP, SourceIdx, Capt) Then Exit Function

                    End If
                Case Else
            End Select
        Next

        '^520
        If (OraOK And lDate) Then 'source O and U: incomplete data
            ' With both groups in use, boxes 14 and 25 must be empty while 24, 34 and 35 must be
            ' filled; IsSrcParNeeded fails on any text, IsSrcParOK on none.
            If Not IsSrcParNeeded(strVarTP, 14, Capt) Then Exit Function 'Source O'  Date
            If Not IsSrcParNeeded(strVarTP, 25, Capt) Then Exit Function 'Source O'  Date

            If Not IsSrcParOK(strVarTP, 24, Capt) Then Exit Function 'Source O's  Unique
            If Not IsSrcParOK(strVarTP, 34, Capt) Then Exit Function 'Source U's  Unique
            If Not IsSrcParOK(strVarTP, 35, Capt) Then Exit Function 'Source U's  Date

        ElseIf OraOK Then 'source O incomplete data
            ' Second group only: boxes 14 and 24 must be empty and box 25 filled.
            If Not IsSrcParNeeded(strVarTP, 14, Capt) Then Exit Function 'Source O's  Time

            If Not IsSrcParNeeded(strVarTP, 24, Capt) Then Exit Function 'Source O's  Unique
            If Not IsSrcParOK(strVarTP, 25, Capt) Then Exit Function 'Source O's  Date

        ElseIf lDate Then 'source U incomplete data

            ' Third group only: boxes 14, 34 and 35 must all be filled.
            If Not IsSrcParOK(strVarTP, 14, Capt) Then Exit Function 'Source O's  Time
            If Not IsSrcParOK(strVarTP, 34, Capt) Then Exit Function 'Source U's  Unique
            If Not IsSrcParOK(strVarTP, 35, Capt) Then Exit Function 'Source U's  Date
        End If

        ' Reached only when every check above has passed.
        Return True

    End Function

    ''' <summary>
    ''' Passes only when the box for ParIdx is empty; any text shows message 1398, focuses that box
    ''' and returns False.
    ''' </summary>
    Function IsSrcParNeeded(strVarTP As String, ParIdx As Integer, Capt As String) As Boolean

        'Two parameters of one source which belong together are validated
        '(An incomplete source is not exported.)

        Dim Msg As String
        Dim Txt As String = GetSourceText(ParIdx)
        If Txt <> "" Then
            Msg = M11_DESC2.Msg(1398, -1)
            ShowError(Msg, Capt)
            FocusSource(ParIdx)
            Return False

        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Passes when the box text is non-empty and, for index 36 only, IsSrcStatusOK also accepts it.
    ''' </summary>
    Function IsSrcParOK(strVarTP As String, ParIdx As Integer, Capt As String) As Boolean
        'one source or one single source parameter is validated

        Dim Txt As String = GetSourceText(ParIdx)
        Dim IsOk As Boolean

        Select Case ParIdx
            Case 36
                ' The quality type is passed as the upper-cased first letter of cboSource6, so
                ' that combo needs at least one character of text, or Substring(0, 1) throws.
                IsOk = IsSrcStatusOK(Txt, cboSource6.Text.Substring(0, 1).ToUpper, "", "")
            Case Else
                IsOk = True
        End Select

        ' Or evaluates both operands, so IsOk is always computed before the message choice.
        If Txt = "" Or Not IsOk Then
            Dim Msg As String
            Select Case ParIdx
                ' An empty table box gets a message that depends on the variant, with TXT and XLS
                ' each having their own; box 36 has its own text, and every other box gets a
                ' shared message.
                Case 10, 20, 30

                    Select Case strVarTP

                        Case "TXT"
                            Msg = M11_DESC2.Msg(1396, -1)
                        Case "XLS"
                            Msg = M11_DESC2.Msg(1379, -1)
                        Case Else
                            Msg = M11_DESC2.Msg(1390, -1)

                    End Select

                Case 36
                    Msg = M11_DESC2.Msg(1230, -1)
                Case Else
                    Msg = M11_DESC2.Msg(1393, -1)
            End Select
            ShowError(Msg, Capt)
            FocusSource(ParIdx)
            Return False
        Else
            Return True
        End If

    End Function

#End Region 'validate source data

#Region "A3310 CLEAR BOXES"

    Sub ClearBoxes()

        ' Errors from single assignments are ignored so that the remaining boxes and both format
        ' strings are still reset.
        On Error Resume Next

        txtGrid0.Text = ""
        txtGrid1.Text = ""
        txtGrid2.Text = ""
        txtGrid3.Text = ""
        txtGrid4.Text = ""

        txtSource10.Text = ""
        txtSource11.Text = ""
        txtSource12.Text = ""
        txtSource13.Text = ""
        txtSource14.Text = ""
        txtSource15.Text = ""
        txtSource16.Text = ""

        txtSource20.Text = ""
        txtSource21.Text = ""
        txtSource22.Text = ""
        txtSource23.Text = ""
        txtSource24.Text = ""
        txtSource25.Text = ""
        txtSource26.Text = ""

        txtSource30.Text = ""
        txtSource31.Text = ""
        txtSource32.Text = ""
        txtSource33.Text = ""
        txtSource34.Text = ""
        txtSource35.Text = ""
        txtSource36.Text = ""

        FmtZeitCsv = ""
        FmtDatumCsv = ""

        ' Restores normal error handling for the caller.
        On Error GoTo 0

    End Sub

#End Region 'CLEAR BOXES

#Region "A3400 FILL DIALOG BOXES"

    Sub FillBoxes(strVarTP As String, ItemIdx As Integer, Optional InclGridBoxes As Boolean = True)
        'AP30: A3400 DISPLAY SOURCE SPECIFICATIONS

        IgnoreClickOld = IgnoreClick 'record if IgnoreClick where called from cmdAccept or from FillBoxes
        ' IgnoreClick stays True for the whole fill so that setting controls does not trigger
        ' lstSource_Click; the previous value is restored after the Try block, even when filling
        ' throws.
        IgnoreClick = True    'inhibits execution of lstSource_Click when called by program

        If InclGridBoxes Then  'is true from AcceptBoxes, but False from UpdateListBox
            FillGridBoxes(strVarTP, ItemIdx)
        End If

        ' Index 0 also counts as new and gets a free name, but only indices of 1 or more load the
        ' format and basis options from Src.
        If ItemIdx < 1 Then 'new Item
            txtGrid0.Text = GetFreeName_Source(strVarTP)
        Else 'existing source definition
            optFormat(Src.FMT(ItemIdx)).Checked = True
            optBasis(Src.BASIS(ItemIdx)).Checked = True
        End If
        ' The timestamp option is loaded for index 0 too, so a new item at 0 keeps Src.STAMP(0)
        ' while its name is replaced.
        If ItemIdx > -1 Then optTimestamp(Src.STAMP(ItemIdx)).Checked = True

        '^610
        Dim TransferError As String = ""
        ' ViewDefaults decides the branch: True keeps the old connection values and only sets
        ' combos, while False copies the stored columns into the boxes.
        Dim OldConnection As Boolean = ViewDefaults(strVarTP)

        ' Exceptions while filling are caught so that IgnoreClick is restored below. The message
        ' is kept in TransferError and shown.
        Try

            If OldConnection Then 'strVarTP = "ORA" Or "MDB" Or "DBF" Or "TXT" Or "SQL" Or "MSQL"

                Select Case strVarTP 'use old values instead of from .src-files
                    ' Selects the first value-type entry matching the stored first letter of
                    ' Src.VTP.
                    Case "ORA", "MDB", "DBF"
                        'Special Catch: Initialize Table Combo if Source:Default Table is not yet defined
                        cboSource(3).SelectedIndex = GetObjectIdx_Like(Src.VTP(ItemIdx) & "*", cboSource(3))
                    Case "SQL", "MSQL"
                        cboSource(3).SelectedIndex = GetObjectIdx_Like(Src.VTP(ItemIdx) & "*", cboSource(3))
                    Case "TXT"
                        txtSource(10).Text = Src.VTAB(ItemIdx)
                        cboSource(3).SelectedIndex = GetObjectIdx_Like(Src.VTP(ItemIdx) & "*", cboSource(3))

                    Case Else
                End Select

            Else
                ' XLS sources run ViewDefaultsXLS(False) before their columns are copied in.
                If strVarTP = "XLS" Then ViewDefaultsXLS(False) 'setApplicationFiles False/True
                FillSourceBoxes(strVarTP, ItemIdx) '3450

            End If
        Catch ex As Exception
            ' The error is shown, and control still reaches the restore of IgnoreClick below.
            TransferError = ex.Message
            ShowError(TransferError, "")

        End Try
        IgnoreClick = IgnoreClickOld

    End Sub

    Sub FillGridBoxes(strVarTP As String, ItemIdx As Integer)

        ' Every box is cleared first, so a negative index leaves an empty form after the beep.
        ClearBoxes()

        If ItemIdx < 0 Then
            ErrBeep()
            Exit Sub
        End If

        Dim i As Integer
        i = ItemIdx

        '^380 source listbox: item with highest number
        If Src.ID Is Nothing Then 'np
            ' When the source arrays are not allocated yet, the count is set to 0 and
            ' RedimPresSources sizes them before any element is read.
            Src.n = 0
            RedimPresSources(Src.n)
            Src.n_Old = Src.n
        End If

        Select Case strVarTP
            Case "ORA", "SQL", "PIS", "INS", "PHD", "LIMS", "OPH", "MSQL"
                ' If(x, "") turns a Nothing entry into an empty box.
                txtGrid0.Text = If(Src.ID(i), "")
                txtGrid1.Text = If(Src.Cnn(i), "")
                txtGrid2.Text = If(Src.USR(i), "")
                txtGrid3.Text = If(Src.SRV(i), "")
                txtGrid4.Text = If(Src.PSW(i), "")

                'Special catch for ORA: visibility of info-button
                Dim NoOraConnect As Boolean = (txtGrid1.Text = "") OrElse (txtGrid1.Text.IndexOf("/"c) < 1)

                ' NoOraConnect is True for an empty connection or one whose first slash is missing
                ' or at position 0; for example, "/db" gives IndexOf 0, so it is True. The label
                ' shows only for ORA without an Oracle client; the info button shows only for ORA
                ' with one.
                lblOra0.Visible = If((strVarTP = "ORA") AndAlso (Not G_OraClient), NoOraConnect, False)
                cmdOraInfo.Visible = (strVarTP = "ORA") AndAlso G_OraClient

            ' File-based variants use just the name and connection boxes, matching the fields
            ' AcceptGridBoxes stores for them.
            Case "MDB", "XLS", "DBF", "TXT"
                txtGrid0.Text = If(Src.ID(i), "")
                txtGrid1.Text = If(Src.Cnn(i), "")

            Case "OPC" 'AP20
                txtGrid0.Text = If(Src.ID(i), "")
                txtGrid1.Text = If(Src.Cnn(i), "")
                txtGrid3.Text = If(Src.SRV(i), "")

            ' IP21 leaves the connection and user boxes as cleared.
            Case "IP21"
                txtGrid0.Text = If(Src.ID(i), "")
                txtGrid3.Text = If(Src.SRV(i), "")
                txtGrid4.Text = If(Src.PSW(i), "")

            Case Else
        End Select

    End Sub

    Sub FillSourceBoxes(strVarTP As String, ItemIdx As Integer)

        Dim i As Integer = ItemIdx
        '-----------------------  Datenquelle  -----------------------

        txtSource10.Text = Src.VTAB(i)
        ' Each box receives the stored column of the same item, and AcceptSourceBoxes writes them
        ' back through TakeSourceBoxes.
        txtSource11.Text = Src.TCOL(i)
        txtSource12.Text = Src.DCOL(i)
        txtSource13.Text = Src.VCOL(i)
        txtSource14.Text = Src.UKCOL(i)
        txtSource16.Text = Src.QCOL(i)
        txtSource36.Text = Src.QVAL(i)

        txtSource20.Text = Src.TTAB(i)
        txtSource21.Text = Src.TCOLT(i)
        txtSource24.Text = Src.UKCOLT(i)
        txtSource25.Text = Src.UCOLT(i)

        txtSource30.Text = Src.UTAB(i)
        txtSource34.Text = Src.UKCOLU(i)
        txtSource35.Text = Src.UCOLU(i)

        Select Case strVarTP

            Case "TXT"
                ' For TXT, the date and quality type combos are deselected and the value type is
                ' set to the first entry matching "N*".
                cboSource2.SelectedIndex = -1

                '^515
                cboSource3.SelectedIndex = GetObjectIdx_Like("N*", cboSource3)
                cboSource6.SelectedIndex = -1
            Case "XLS"
                cboSource2.SelectedIndex = GetObjectIdx_Like("D*", cboSource2)

                '^515
                If Src.FMT(i) = 0 Then
                    ' Both branches pick the "N*" value type; only a non-zero format also
                    ' deselects cboSource1.
                    cboSource3.SelectedIndex = GetObjectIdx_Like("N*", cboSource3)
                Else
                    cboSource1.SelectedIndex = -1
                    cboSource3.SelectedIndex = GetObjectIdx_Like("N*", cboSource3)
                End If
                cboSource6.SelectedIndex = -1
            Case Else
                '^515
                cboSource3.SelectedIndex = GetObjectIdx_Like(Src.VTP(i) & "*", cboSource3)
                cboSource6.SelectedIndex = GetObjectIdx_Like(Src.QTP(i) & "*", cboSource6)

                If Src.FMT(i) = 0 Then

                    If strVarTP = "DBF" Then
                        ' DBF in format 0 has its value type fixed to the "N*" entry and the combo
                        ' disabled.
                        cboSource(3).SelectedIndex = GetObjectIdx_Like("N*", cboSource(3))
                        cboSource(3).BackColor = fraSource.BackColor
                        cboSource(3).Enabled = False
                    ElseIf strVarTP = "SQL" Then
                        cboSource(2).SelectedIndex = GetObjectIdx_Like("D*", cboSource(2)) 'timestamp only rather than date/time
                    ElseIf strVarTP = "MSQL" Then
                        cboSource(2).SelectedIndex = GetObjectIdx_Like("D*", cboSource(2))
                    Else

                    End If
                End If
        End Select

    End Sub

#End Region 'FILL DIALOG BOXES

#Region "A3500 ACCEPT FORM ENTRIES"

    Sub AcceptBoxes(strVarTP As String, ItemIdx As Integer)
        'AP30: A3500 ACCEPT UPDATED RECORD FIELDS

        Dim i As Integer = ItemIdx
        'array src  7
        Src.src(i) = GetSourceIndex(strVarTP)

        ' Grid fields are written before the source fields, all at the same index.
        AcceptGridBoxes(strVarTP, ItemIdx)
        AcceptSourceBoxes(strVarTP, ItemIdx)

    End Sub

    Sub AcceptGridBoxes(strVarTP As String, ItemIdx As Integer)

        Dim i As Integer = ItemIdx
        'array id 0
        Select Case strVarTP
            ' The name is upper-cased but not trimmed, while the other grid fields are trimmed;
            ' OPC and IP21 store empty text for the fields they do not show.
            Case "ORA", "SQL", "INS", "PIS", "PHD", "LIMS", "OPH", "MSQL" 'AP50
                Src.ID(i) = UCase(txtGrid0.Text)
                Src.Cnn(i) = Trim(txtGrid1.Text)
                Src.USR(i) = Trim(txtGrid2.Text)
                Src.SRV(i) = Trim(txtGrid3.Text)
                Src.PSW(i) = Trim(txtGrid4.Text)
            Case "MDB", "XLS", "DBF", "TXT"
                Src.ID(i) = UCase(txtGrid0.Text)
                Src.Cnn(i) = Trim(txtGrid1.Text)
            Case "OPC" 'AP20
                Src.ID(i) = UCase(txtGrid0.Text)
                Src.Cnn(i) = Trim(txtGrid1.Text)
                Src.USR(i) = ""
                Src.SRV(i) = Trim(txtGrid3.Text)
                Src.PSW(i) = ""
            Case "IP21"
                Src.ID(i) = UCase(txtGrid0.Text)
                Src.Cnn(i) = ""
                Src.USR(i) = ""
                Src.SRV(i) = Trim(txtGrid3.Text)
                Src.PSW(i) = Trim(txtGrid4.Text)
            Case Else

        End Select

    End Sub

    Sub AcceptSourceBoxes(strVarTP As String, ItemIdx As Integer)

        Dim i As Integer = ItemIdx

        ' The raw option, box and combo values are copied first, so the format-specific clearing
        ' below overwrites them and decides what is stored.
        TakeSourceOptions(i)
        TakeSourceBoxes(i)
        TakeSourceCombos(i)

        Dim SrcFmt As Integer
        SrcFmt = GetOptIdx(optFormat)
        '1=DataBase
        Src.FMT(i) = SrcFmt

        If SrcFmt = 0 Then

            Select Case strVarTP

                Case "TXT"
                    Src.VTAB(i) = BaseName(Src.VTAB(i))   'don't store with 3 letter

                Case "PHD"
                    Src.QCOL(i) = ""   'would make IsSrcParNeeded pass

                Case Else

            End Select

        ElseIf SrcFmt = 1 Then 'database

            ' For the database format, the per-column, third-group and quality fields are blanked
            ' whatever the boxes held.
            Src.VCOL(i) = ""
            Src.UKCOL(i) = ""    'leere Parameter in *.src löschen
            Src.QCOL(i) = ""
            Src.UKCOLT(i) = ""

            Src.UTAB(i) = ""
            Src.UKCOLU(i) = ""
            Src.UCOLU(i) = ""

            Src.QVAL(i) = ""
            Src.QTP(i) = ""

            Select Case strVarTP
                ' XLS and TXT blank further columns, and SQL and MSQL force the time type to "T",
                ' overriding the letter just taken from cboSource1.
                Case "XLS"
                    Src.TCOL(i) = ""
                    Src.VCOL(i) = ""

                Case "TXT" 'ind=08
                    Src.TCOL(i) = ""
                    Src.DCOL(i) = ""
                    Src.DTP(i) = ""

                Case "SQL", "MSQL" 'AP50
                    Src.TTP(i) = "T"
                Case Else

            End Select
        End If

    End Sub

    Sub TakeSourceOptions(ByVal i As Integer)
        '--------------------    Format und Inkrement    --------------------

        Src.BASIS(i) = GetOptIdx(optBasis)
        ' Each option group is stored as the index GetOptIdx returns, which FillBoxes uses again
        ' to check the same option.
        Src.STAMP(i) = GetOptIdx(optTimestamp)

    End Sub

    Sub TakeSourceBoxes(ByVal i As Integer)

        Src.VTAB(i) = txtSource(10).Text
        Src.TCOL(i) = txtSource(11).Text
        Src.DCOL(i) = txtSource(12).Text
        Src.VCOL(i) = txtSource(13).Text
        Src.UKCOL(i) = txtSource(14).Text
        Src.QCOL(i) = txtSource(16).Text

        Src.TTAB(i) = txtSource(20).Text
        Src.TCOLT(i) = txtSource(21).Text
        Src.UKCOLT(i) = txtSource(24).Text
        Src.UCOLT(i) = txtSource(25).Text

        Src.UTAB(i) = txtSource(30).Text
        Src.UKCOLU(i) = txtSource(34).Text
        Src.UCOLU(i) = txtSource(35).Text
        ' The quality value comes from box 36, the one IsSrcParOK checks with IsSrcStatusOK.
        Src.QVAL(i) = txtSource(36).Text
    End Sub

    Sub TakeSourceCombos(ByVal i As Integer)
        '--------------------    Combos    --------------------
        Src.TTP(i) = Strings.Left(cboSource(1).Text, 1)
        ' Only the first character of each combo text is stored; an empty combo text stores an
        ' empty string.
        Src.DTP(i) = Strings.Left(cboSource(2).Text, 1)
        Src.VTP(i) = Strings.Left(cboSource(3).Text, 1)
        Src.QTP(i) = Strings.Left(cboSource(6).Text, 1)
    End Sub

#End Region 'ACCEPT FORM ENTRIES


End Class
End Namespace
