' Drives an import form that links model variables to external source tags: it fills the source
' combo and tag list, shows a tag's live value and unit in the three-panel message bar, and pushes
' edits from the rate grid (grdImp/Rate2D) and the concentration grid (grdImpC/Conc2D) into the
' stored import references. The methods share form state: L_RowIdx/L_ColIdx and their C
' counterparts, L_RatePos, L_ConcPos, L_ConcUsed and PAR.VarTP. SelectTabPage must run first on a
' tab change, because it sets PAR.VarTP and L_ConcUsed and refills both arrays, which
' RowColChange, the Accept and Update_Tag methods then read by row index.
Namespace Torlafen.Net
Partial Public Class frmImp1
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Reads the current value of strTag from source Idx and writes "value [unit]" to the value
    ''' panel. An empty tag only blanks that panel. For text-file sources (type 6) src.Cnn(Idx) is
    ''' temporarily pointed at the folder of the file found, so it is saved in prevCnn and restored
    ''' on failure and after the read.
    ''' </summary>
    Public Sub TagToMessBar(Frm As Form, strTag As String, Idx As Integer)
        If Trim(strTag) = "" Then ImpMessBar(" ", 3) : Exit Sub

        Dim strErr As String = ""
        Dim strMess As String = ""
        Dim strSub As String = "TagToMessBar"
        CursorWait2Current()
        ' An index beyond src.n triggers one reload of the sources, and the next line gives up if
        ' the index is still out of range.
        If Idx > src.n Then ReadSources("", "") 'opatrneho.. znovu nacita zdroje a tym padom aj Cnn
        If Idx > src.n Then CursorDefault2Current() : Exit Sub
        Dim prevCnn As String = src.Cnn(Idx)                 'opatrneho.. 
        Dim dtRead As Date = Now

        ' Type 6 sources are text files: FMT 0 reads the column layout of the file named in VTAB
        ' and uses today as the read time; other formats look up the latest file and read at the
        ' end date GetEndDtm derives from its date, keeping Now when no date is found.
        If src.src(Idx) = 6 Then
            Dim strFLD As String = ""
            If src.FMT(Idx) = 0 Then                         'format Source_XY.txt
                GetTxtFileColumns(src.VTAB(Idx), src.Cnn(Idx), strFLD, False, Nothing, Nothing)
                dtRead = Today  ' len nech nepise "File not found" sem
            Else                                          'XLS format  Source__YYYY_MM.txt
                Dim dtLast As Date
                strFLD = GetLatestTextFileEver(src.Cnn(Idx), src.VTAB(Idx), dtLast)
                If dtLast > Date.MinValue Then dtRead = GetEndDtm(dtLast)
            End If
            ' The directory of the file found (passed through PlusChar with "\") becomes the
            ' connection used by the checks and reads below.
            If strFLD <> "" Then src.Cnn(Idx) = PlusChar(IO.Path.GetDirectoryName(strFLD), "\")
        End If

        ' A source whose tag matrix has rows while a list item is selected counts as readable;
        ' otherwise IsSourceOK_Values decides. A failure logs the error with this method's name,
        ' blanks the value panel, restores the saved connection and resets the cursor.
        Dim blnOK As Boolean = (ImpTag(Idx).XTAG IsNot Nothing) AndAlso (ImpTag(Idx).XTAG.Length > 0) AndAlso lvwTag0.SelectedIndex > -1 'pokusne
        If Not blnOK Then blnOK = IsSourceOK_Values(Idx, dtRead, strErr, strMess, True)
        If Not blnOK Then
            SaveDebug(strErr & ": " & strSub) : ImpMessBar(" ", 3) : src.Cnn(Idx) = prevCnn : CursorDefault2Current() : Exit Sub
        End If

        ' The unit is wrapped in brackets for display, so "kg" becomes "[kg]"; an empty unit stays
        ' empty.
        Dim strUnit As String = "" : Dim blnUnit = IsUnitRead(Idx, strTag, strUnit)
        If strUnit <> "" Then strUnit = "[" & strUnit & "]"

        Dim strMVal As String = ""
        ' Source type 2 is read through ReadSQLServerVal. Type 4 uses IsValueImported when an Ole
        ' object exists, else the second column of the XTAG row at the selected list index. Type 6
        ' only restores the connection, so the panel shows just the unit. Other types go through
        ' IsValueImported.
        Select Case src.src(Idx)
            Case 2 : ReadSQLServerVal(Idx, strTag, dtRead, True, "SNAP", strMVal, False, False)
            Case 4 : If (src.Ole(Idx) IsNot Nothing) Then
                    IsValueImported(Idx, strTag, dtRead, True, False, "SNAP", strMVal, Nothing)
                ElseIf lvwTag0.SelectedIndex > -1 Then
                    strMVal = ImpTag(Idx).XTAG(lvwTag0.SelectedIndex, 1)
                End If
            Case 6 : src.Cnn(Idx) = prevCnn
            Case Else : Dim blnImp As Boolean = IsValueImported(Idx, strTag, dtRead, True, False, "SNAP", strMVal, Nothing)
        End Select

        ' strMVal carries the text for the value panel, whether a value or an error, followed by
        ' the bracketed unit.
        ImpMessBar(strMVal & " " & strUnit & "", 3)
        CursorDefault2Current()
    End Sub

    ''' <summary>
    ''' Clears the list and adds column 0 of every row of Vect; a null array leaves the list empty,
    ''' and "&amp; """ turns a Nothing cell into an empty string.
    ''' </summary>
    Public Sub TagsInList(ByRef Obj As ListBox, Vect(,) As String)
        Obj.Items.Clear()
        If Vect Is Nothing Then Exit Sub
        Dim LB As Integer = LBound(Vect, 1), UB As Integer = UBound(Vect, 1)
        Dim j As Integer
        For j = LB To UB : Obj.Items.Add(Vect(j, 0) & "") : Next j
    End Sub
    ''' <summary>
    ''' Returns the selected source code from cboCode, or "" when nothing is selected. The added "("
    ''' makes sure the separator is present; items built by FillCboCode have the form padded ID
    ''' followed by "(unit)".
    ''' </summary>
    Public Function GetSelSrc() As String
        GetSelSrc = ""
        Dim K As Integer = cboCode.SelectedIndex
        If K >= 0 Then
            GetSelSrc = cboCode.SelectedItem.ToString
            LineSplitting(GetSelSrc & "(", "(", GetSelSrc, "")
        End If
    End Function
    ''' <summary>
    ''' Returns the selected tag text cleaned by OdstranBileZnaky, but only while a source is
    ''' selected in cboCode; otherwise "".
    ''' </summary>
    Public Function GetSelTag() As String
        GetSelTag = ""
        Dim K As Integer = cboCode.SelectedIndex
        If K >= 0 Then
            If lvwTag0.SelectedItem IsNot Nothing Then
                GetSelTag = OdstranBileZnaky(lvwTag0.SelectedItem.ToString)
            End If
        End If
    End Function
    ''' <summary>
    ''' Any index outside 1–3 beeps and writes nothing.
    ''' </summary>
    Sub ImpMessBar(Mess As String, Optional Index As Integer = 1)
        'Index 1=ID, 2=Desc/Unit, 3=Value
        Select Case Index
            Case 1 : lblVariable.Text = Mess
            Case 2 : lblInfo.Text = Mess
            Case 3 : lblValue.Text = Mess
            Case Else : ErrBeep()
        End Select
    End Sub
    ''' <summary>
    ''' Snaps the grid height down to a whole number of rows, optionally capped by intMaxRows when
    ''' it exceeds 1. Example: height 200, header 20, row 22 with no divider gives (180/22) − 0.5 ≈
    ''' 7.68, so CInt returns 8 rows and a height of 20 + 8·22 = 196. With no rows the requested
    ''' height is used as is.
    ''' </summary>
    Sub RoundGridHeight(intHeight As Integer, ByRef dgv As DataGridView, Optional intMaxRows As Integer = 0)
        If dgv.Rows.Count > 0 Then
            Dim K = CInt((intHeight - dgv.ColumnHeadersHeight) / (dgv.Rows(0).Height + dgv.Rows(0).DividerHeight) - 0.5)
            If intMaxRows > 1 AndAlso K > intMaxRows Then K = intMaxRows
            intHeight = dgv.ColumnHeadersHeight + K * (dgv.Rows(0).Height + dgv.Rows(0).DividerHeight)
        End If
        dgv.Height = intHeight
    End Sub

    ''' <summary>
    ''' Handles a move to cell (L_RowIdx, L_ColIdx) in the rate grid. It returns the row's ID
    ''' through VarID, or "" with no other action when column 0 is empty. It locates the variable's
    ''' position from Rate2D column 0 into L_RatePos and selects the row's tag. Columns 6, 8 and 9
    ''' act as buttons.
    ''' </summary>
    Sub RowColChange(Optional ByRef VarID As String = "")
        Dim strID = grdImp.Rows(L_RowIdx).Cells(0).Value
        If IsNothing(strID) OrElse strID.ToString = "" Then VarID = "" : Exit Sub
        VarID = strID.ToString

        grdImp.CurrentCell = grdImp.Rows(L_RowIdx).Cells(L_ColIdx)
        grdImp.CurrentCell.Selected = True

        L_RatePos = GetVarPos(PAR.VarTP, Rate2D(L_RowIdx, 0), "")
        ' Non-"V" types set the import tag here; type "V" does it below, after AuxMessBar has
        ' filled the message panels.
        If PAR.VarTP <> "V" Then SetImportTag1(Rate2D(L_RowIdx, 4), Rate2D(L_RowIdx, 5), PAR.VarTP, L_RatePos, 0)

        Select Case PAR.VarTP
            Case "S"
                If L_ConcUsed Then
                    lblQtyC.Text = GetConcLabelCaption(L_RatePos, False) : lblQtyC.ForeColor = GetConcLabelColor(L_RatePos)
                    ' The concentration grid is editable only when BDT.MS at this position points
                    ' back to the same position.
                    grdImpC.Enabled = (BDT.MS(L_RatePos) = L_RatePos)
                End If
            Case "V"
                AuxMessBar(L_RatePos, L_RowIdx, VarID, PAR.VarTP)
                SetImportTag1(Rate2D(L_RowIdx, 4), Rate2D(L_RowIdx, 5), PAR.VarTP, L_RatePos, 0)
        End Select

        Select Case L_ColIdx
            Case 0
            ' Leaving on a disabled cell also skips SetButtons, in this branch and the two below.
            Case 6 : If Not IsImpCellEnabled(L_RowIdx, L_ColIdx) Then Exit Sub
                ImpButtonClick(L_RowIdx, 6)
            Case 8 : If Not IsImpCellEnabled(L_RowIdx, L_ColIdx) Then Exit Sub
                ImpButtonClick(L_RowIdx, 8)
            Case 9 : If Not IsImpCellEnabled(L_RowIdx, L_ColIdx) Then Exit Sub
                ImpButtonClick(L_RowIdx, 9)
        End Select
        SetButtons()
    End Sub
    ''' <summary>
    ''' Concentration-grid counterpart of RowColChange, driven by L_RowIdxC/L_ColIdxC. An invalid
    ''' Conc2D resets L_RowIdxC to −1 and returns VarID "".
    ''' </summary>
    Sub RowColChangeC(Optional ByRef VarID As String = "")
        VarID = ""
        If IsNothing(grdImpC.Rows(L_RowIdxC).Cells(0).Value) Then Exit Sub
        If Not IsArrayOK(Conc2D) Then
            L_RowIdxC = -1
            Exit Sub
        Else
            VarID = grdImpC.Rows(L_RowIdxC).Cells(0).Value.ToString
        End If

        ' L_ConcPos comes from a lookup of the row's ID in BDT.C.ID, and the tag is set as type
        ' "C" with rate position 0.
        L_ConcPos = GetVectorIdx(1, Conc2D(L_RowIdxC, 0), BDT.C.ID)
        SetImportTag1(Conc2D(L_RowIdxC, 4), Conc2D(L_RowIdxC, 5), "C", 0, L_ConcPos)

        Select Case L_ColIdxC
            Case 0
            Case 6 : If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then Exit Sub
                ImpCButtonClick(L_RowIdxC, 6)
            Case 8 : If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then Exit Sub
                ImpCButtonClick(L_RowIdxC, 8)
            Case 9 : If Not IsImpCCellEnabled(L_RowIdxC, L_ColIdxC) Then Exit Sub
                ImpCButtonClick(L_RowIdxC, 9)
        End Select
        SetButtonsC()
    End Sub
    ''' <summary>
    ''' Builds the grid columns and then one grid row per array row, copying each cell by index.
    ''' Column 8 becomes a Boolean (true when the text is non-empty) and column 5 is left-aligned.
    ''' Returns Nothing for an invalid array or when any step throws, such as an array wider than
    ''' the grid.
    ''' </summary>
    Function CreateDatatable(Grd As DataGridView, Arr2D(,) As String) As DataTable
        If Not IsArrayOK(Arr2D) Then Return Nothing
        Call CreateColumns(Grd)
        Dim tblResults As New DataTable
        Try
            Dim intRows As Integer = Arr2D.GetUpperBound(0)
            ' GetUpperBound is the last index, so adding intRows + 1 rows gives exactly one grid
            ' row per array row.
            Grd.Rows.Add(intRows + 1)

            For i As Integer = 0 To Arr2D.GetUpperBound(0)
                With Grd.Rows(i)
                    For j As Integer = 0 To Arr2D.GetUpperBound(1)
                        Select Case j

                            Case 0, 4 : .Cells(j).Value = Arr2D(i, j)
                            Case 1 : .Cells(j).Value = Arr2D(i, j)
                            Case 5 : .Cells(j).Value = Arr2D(i, j)
                                .Cells(j).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                            Case 8 : .Cells(8).Value = (Arr2D(i, j) <> "")
                            Case 6, 9 : .Cells(j).Value = Arr2D(i, j)
                            Case 2, 3, 7 : .Cells(j).Value = Arr2D(i, j)
                            Case Else : .Cells(j).Value = Arr2D(i, j)
                        End Select
                    Next
                End With
            Next
        Catch ex As Exception
            tblResults = Nothing
        End Try

        Return tblResults
    End Function
    ''' <summary>
    ''' Finds the widest text per column in pixels by putting the header and then every cell text
    ''' into lblMeasure and reading its width. MaxLen is resized to the grid's column count. An
    ''' invalid array leaves header widths only, and the array must have at least as many columns as
    ''' the grid.
    ''' </summary>
    Sub MeasureGrid(ByRef Grd As DataGridView, ByRef Array2D(,) As String, ByRef MaxLen() As Integer)
        'vypocet sirky stlpca
        Dim jCol As Integer, MaxCol As Integer = Grd.Columns.Count - 1
        ReDim MaxLen(MaxCol)

        With Grd
            For jCol = 0 To MaxCol
                lblMeasure.Text = .Columns(jCol).HeaderText : MaxLen(jCol) = lblMeasure.Width
            Next jCol
        End With
        If Not IsArrayOK(Array2D) Then Exit Sub
        Dim iRow As Integer, MaxRow As Integer = UBound(Array2D)
        For jCol = 0 To MaxCol
            For iRow = 0 To MaxRow
                lblMeasure.Text = Array2D(iRow, jCol)
                If MaxLen(jCol) < lblMeasure.Width Then MaxLen(jCol) = lblMeasure.Width
            Next iRow
        Next jCol
    End Sub
    ''' <summary>
    ''' Builds the combo items as padded source ID, spacer, then "(unit)", so the units line up
    ''' toward the right edge of the combo. The unit for each source is taken from column 1 of
    ''' SourceList up to the first space.
    ''' </summary>
    Sub FillCboCode()
        Dim strArrID(0, 0) As String
        SourceList(strArrID)

        Dim strArr() As String         'zdroje s unity
        Dim strArru() As String
        Dim B_Width As Integer
        Dim U_Width As Integer

        Dim I As Integer, K As Integer = UBound(strArrID, 1)
        ReDim strArru(K)
        ReDim strArr(K)

        lblMeasureCN.Text = "0123456789"
        For I = 0 To K
            LineSplitting(strArrID(I, 1) & Space(1), Space(1), strArr(I), "")
        Next I

        ' Estimates how many characters fit in the combo by measuring ten digits. Example: combo
        ' 200 px, label 80 px gives 25. With the longest ID 5 (X_Width 6) and the longest unit 3
        ' (U_Width 5), maxIDLen is 19, so 12 spaces go between the ID and "(unit)".
        B_Width = CInt(CSng(cboCode.Width / lblMeasureCN.Width) * 10) 'pocet znakov v sirke comba so zdrojmi
        Dim X_Width As Integer = GetActMaxLength(src.ID) + 1
        U_Width = GetActMaxLength(strArr) + 2

        Dim maxIDLen As Integer = B_Width - X_Width
        For I = 0 To K
            strArru(I) = (strArrID(I, 0) & Space(X_Width)).Substring(0, X_Width)
            If U_Width + 1 < maxIDLen Then strArru(I) += Space(maxIDLen - U_Width - 2)
            strArru(I) += "(" & strArr(I) & ")"
        Next I
        AddVectorItems(cboCode, strArru)
    End Sub
    ''' <summary>
    ''' Builds the message for an invalid rate cell: a heading line with the column-0 header and the
    ''' name, then texts for the value column (2) or the error column (3). Any other column returns
    ''' only the heading line.
    ''' </summary>
    Function GetValErrMess(K As Integer, RateNm As String) As String    ' .Columns(K).HeaderText
        Dim strMess As String = grdImp.Columns(0).HeaderText & " '" & RateNm & "':" & vbCrLf
        Select Case K
            Case 2 : strMess += Msg(5, -1) + grdImp.Columns(K).HeaderText + "' !" & vbCrLf & vbCrLf
                strMess += Msg(7, -1) + " " + Msg(8, -1) + "."
            Case 3 : strMess += Msg(3, -1) + grdImp.Columns(K).HeaderText + "' !" & vbCrLf & vbCrLf
                strMess += Msg(7, -1) + " " + Msg(6, -1) + "."
        End Select
        GetValErrMess = strMess
    End Function
    ''' <summary>
    ''' Same as GetValErrMess for the concentration grid, except that a column other than 2 or 3
    ''' returns "".
    ''' </summary>
    Function GetCValErrMess(K As Integer, ConcNm As String) As String   '.Columns(K).HeaderText
        Dim strMess As String = ""
        Select Case K
            Case 2 : strMess = grdImpC.Columns(0).HeaderText & " '" & ConcNm & "':" & vbCrLf & vbCrLf
                strMess += Msg(5, -1) + grdImpC.Columns(K).HeaderText + "' !"
                strMess += vbCrLf & vbCrLf + Msg(7, -1) + " " + Msg(8, -1) + "."
            Case 3 : strMess = grdImpC.Columns(0).HeaderText & " '" & ConcNm & "':" & vbCrLf & vbCrLf
                strMess += Msg(3, -1) + grdImpC.Columns(K).HeaderText + "' !"
                strMess += vbCrLf + vbCrLf + Msg(7, -1) + " " + Msg(6, -1) + "."
        End Select
        GetCValErrMess = strMess
    End Function
    ''' <summary>
    ''' Only the tag column (5) produces a message; any other column returns "".
    ''' </summary>
    Function GetTagErrMess(K As Integer, RateNm As String) As String    ' .Columns(K).HeaderText
        Dim strMess As String = ""
        Select Case K
            Case 5 : strMess += grdImp.Columns(0).HeaderText & " '" & RateNm & "':" & vbCrLf
                strMess += Msg(1637, -1) + grdImp.Columns(K).HeaderText + "' !"
                strMess += vbCrLf + vbCrLf + Msg(1638, -1)
        End Select
        GetTagErrMess = strMess
    End Function
    ''' <summary>
    ''' Like GetTagErrMess, but names both the rate row and the concentration row in the heading.
    ''' </summary>
    Function GetCTagErrMess(K As Integer, RateNm As String, ConcNm As String) As String    '.Columns(K).HeaderText 
        Dim strMess As String = ""
        Select Case K
            Case 5
                strMess += grdImp.Columns(0).HeaderText & " '" & RateNm & "':" & vbCrLf
                strMess += grdImpC.Columns(0).HeaderText & " '" & ConcNm & "':" & vbCrLf + vbCrLf
                strMess += Msg(1637, -1) + grdImpC.Columns(K).HeaderText + "' !"
                strMess += vbCrLf & vbCrLf + Msg(1638, -1)
        End Select
        GetCTagErrMess = strMess
    End Function

    ''' <summary>
    ''' Routes an accepted cell of the rate grid to the matching update; column 0 is ignored.
    ''' Clearing the tag in column 5 also blanks the dependent columns 4 and 6–9 in both the grid
    ''' and Rate2D and erases the stored import reference before Update_Ref runs. Grid cell 8 takes
    ''' False while the array stores "", matching the conversion in CreateDatatable.
    ''' </summary>
    Sub AcceptRows(RatePos As Integer, RowIndex As Integer, ColIndex As Integer, strVal As String)
        Select Case ColIndex
            Case 0
            Case 1 : Update_TP(RatePos, RowIndex)
            Case 2 : Update_VAL(RatePos, RowIndex)
            Case 3 : Update_ERR(RatePos, RowIndex)
            Case 4 : Update_Ref(RatePos, RowIndex)
            Case 5
                If strVal = "" Then
                    grdImp.Rows(RowIndex).Cells(4).Value = ""  'Ref2
                    grdImp.Rows(RowIndex).Cells(6).Value = ""  'unit
                    grdImp.Rows(RowIndex).Cells(7).Value = ""  'unit alterna
                    grdImp.Rows(RowIndex).Cells(8).Value = False  'uncert
                    grdImp.Rows(RowIndex).Cells(9).Value = ""  'Dis
                    Rate2D(RowIndex, 4) = ""  'Ref2
                    Rate2D(RowIndex, 6) = ""  'unit
                    Rate2D(RowIndex, 7) = ""  'no unit alterna
                    Rate2D(RowIndex, 8) = ""  'uncert
                    Rate2D(RowIndex, 9) = ""  'Dis
                    SetVarImpRef(PAR.VarTP, RatePos, 0, "")
                    SetButtons()
                End If
                Update_Ref(RatePos, RowIndex)
            Case 6 : Update_Ref(RatePos, RowIndex)
            Case 7 : Update_Ref(RatePos, RowIndex)
            Case 8 : Update_Ref(RatePos, RowIndex)
            Case 9 : Update_Ref(RatePos, RowIndex)
        End Select
    End Sub
    ''' <summary>
    ''' Concentration-grid counterpart of AcceptRows; the stored reference is cleared as type "C"
    ''' with both the rate and concentration positions.
    ''' </summary>
    Sub AcceptRowsC(RatePos As Integer, ConcPos As Integer, RowIndex As Integer, ColIndex As Integer, strVal As String)
        Select Case ColIndex
            Case 0
            Case 1 : UpdateC_TP(RatePos, RowIndex)
            Case 2 : UpdateC_VAL(RatePos, RowIndex)
            Case 3 : UpdateC_ERR(RatePos, RowIndex)
            Case 4 : UpdateC_Ref(RatePos, RowIndex)
            Case 5
                If strVal = "" Then
                    grdImpC.Rows(RowIndex).Cells(4).Value = ""  'Ref2
                    grdImpC.Rows(RowIndex).Cells(6).Value = ""  'unit
                    grdImpC.Rows(RowIndex).Cells(7).Value = ""  'unit alterna
                    grdImpC.Rows(RowIndex).Cells(8).Value = False  'uncert
                    grdImpC.Rows(RowIndex).Cells(9).Value = ""  'Dis
                    Conc2D(RowIndex, 4) = ""  'Ref2
                    Conc2D(RowIndex, 6) = ""  'unit
                    Conc2D(RowIndex, 7) = ""  'no unit alterna
                    Conc2D(RowIndex, 8) = ""  'uncert
                    Conc2D(RowIndex, 9) = ""  'Dis
                    SetVarImpRef("C", RatePos, ConcPos, "")
                    SetButtons()
                End If
                UpdateC_Ref(RatePos, RowIndex)
            Case 6 : UpdateC_Ref(RatePos, RowIndex)
            Case 7 : UpdateC_Ref(RatePos, RowIndex)
            Case 8 : UpdateC_Ref(RatePos, RowIndex)
            Case 9 : UpdateC_Ref(RatePos, RowIndex)
        End Select
    End Sub

    ''' <summary>
    ''' Feeds grid cell text through AcceptRows for the whole Rate2D range, or for one row and/or
    ''' column. An out-of-range OneRow or OneCol falls back to the full range. Example: OneRow 3
    ''' with OneCol −1 processes row 3 from column 0 to UBound(Rate2D, 2).
    ''' </summary>
    Sub AcceptImp(VarTP As String, Optional OneRow As Integer = -1, Optional OneCol As Integer = -1)
        Dim I_Min As Integer = 0, I_Max As Integer = UBound(Rate2D)
        If OneRow > -1 And OneRow <= I_Max Then I_Min = OneRow : I_Max = OneRow

        Dim J_Min As Integer = 0, J_Max As Integer = UBound(Rate2D, 2)
        If OneCol > -1 And OneCol <= J_Max Then J_Min = OneCol : J_Max = OneCol

        For Rn As Integer = I_Min To I_Max

            Dim strPos As Integer = GetRatePos(Rn)
            For Cn As Integer = J_Min To J_Max
                Dim StrVal As String = grdImp.Rows(Rn).Cells(Cn).Value.ToString
                AcceptRows(strPos, Rn, Cn, StrVal)
            Next
        Next

    End Sub
    ''' <summary>
    ''' Accepts one concentration row, all columns or only OneCol. Both positions are looked up once
    ''' before the loop.
    ''' </summary>
    Sub AcceptImpC(VarTP As String, RowIndex As Integer, RowIndexC As Integer, Optional OneCol As Integer = -1)
        Dim J_Min As Integer = 0, J_Max As Integer = UBound(Conc2D, 2)
        If OneCol > -1 And OneCol <= J_Max Then J_Min = OneCol : J_Max = OneCol
        Dim strPos As Integer = GetRatePos(RowIndex)
        Dim ConcPos As Integer = GetConcPos(RowIndexC)

        For Cn As Integer = J_Min To J_Max
            Dim StrVal = grdImpC.Rows(RowIndexC).Cells(Cn).Value.ToString
            AcceptRowsC(strPos, ConcPos, RowIndexC, Cn, StrVal)
        Next

    End Sub

    ''' <summary>
    ''' Switches to tab intKey and rebuilds the form for its variable type, which is taken from the
    ''' tab name. The row index resets to 0 only when the type actually changes. Negative keys do
    ''' nothing.
    ''' </summary>
    Sub SelectTabPage(intKey As Integer)
        If intKey < 0 Then Exit Sub
        ImpMessBar("")
        ImpMessBar(" ", 2)
        ImpMessBar(" ", 3)
        Dim intOldKey As Integer = intKey
        Dim VarTP_Old As String = PAR.VarTP

        tabImp.SelectedIndex = intKey
        PAR.VarTP = tabImp.TabPages(intKey).Name
        L_RatePos_Old = -1    'pri vstupe, aby to nastavilo premennu L_RateTP_Idx
        If VarTP_Old <> PAR.VarTP Then L_RowIdx = 0  'vymaze po prepinani

        Select Case PAR.VarTP                          'ConcUsed
            Case "S"
                ' "S" uses concentrations when more than one exists and at least one stream lies
                ' beyond BDT.nEnS; "IMB" uses them when there are nodes.
                L_ConcUsed = (BDT.C.n > 1) And ((BDT.Strm.n - BDT.nEnS) > 0)
            Case "IMB" : L_ConcUsed = (BDT.Node.n > 0)
            Case Else : L_ConcUsed = False
        End Select

        ' Conc2D is emptied before FillRates and then re-created as a single empty row of 10
        ' columns, so code reading it by row 0 finds a valid array until FillConcs fills it.
        Conc2D = Nothing : FillRates() : ReDim Conc2D(0, 9)
        grdImpC.Visible = L_ConcUsed : lblQtyC.Visible = L_ConcUsed
        ' L_ColIdx is saved before FillConcs and restored after it, so the rate grid's column
        ' index stays the same.
        L_ColIdxR = L_ColIdx : If L_ConcUsed Then FillConcs(L_RowIdx) : L_ColIdx = L_ColIdxR
        DescDBGrid() : ResizeGrids()
    End Sub

    ''' <summary>
    ''' Escape clicks Cancel only while comboBox is hidden; F1 clicks Help. Base processing runs for
    ''' every key.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean 'kod pre Escape a F1
        If keyData = Keys.Escape Then
            If comboBox.Visible = False Then cmdCancel.PerformClick()
        ElseIf keyData = Keys.F1 Then
            cmdHelp.PerformClick()
        End If
        Return MyBase.ProcessDialogKey(keyData)
    End Function

    ''' <summary>
    ''' Selects the row's tag (Rate2D column 5) in the tag list, scrolls to it and runs the
    ''' double-click handler; a tag not in the list clears the selection. Only with both column 4
    ''' and column 6 non-empty does it update the reference, show the live value and set the import
    ''' tag, in that order.
    ''' </summary>
    Sub Update_Tag(RatePos As Integer, GridRow As Integer)
        Dim strTag As String = ""
        If lvwTag0.Items.Count = 0 Then Exit Sub
        strTag = Rate2D(GridRow, 5)
        If strTag = "" Then Exit Sub

        Dim intIdx As Integer = lvwTag0.FindStringExact(strTag)
        If intIdx > -1 Then
            lvwTag0.SelectedIndex = intIdx
            lvwTag0.TopIndex = intIdx
            lvwTag0_DoubleClick(Nothing, Nothing)
        ElseIf lvwTag0.SelectedIndex > -1 Then
            lvwTag0.SelectedIndex = -1
        End If     'neslo najst

        If Trim(Rate2D(GridRow, 4)) = "" Then Exit Sub
        If Trim(Rate2D(GridRow, 6)) = "" Then Exit Sub
        Update_Ref(RatePos, GridRow)
        ' The source index is L_FileCode + 1, which TagToMessBar checks against src.n.
        TagToMessBar(Me, strTag, L_FileCode + 1)

        SetImportTag1(Rate2D(GridRow, 4), Rate2D(GridRow, 5), PAR.VarTP, L_RatePos, 0)

    End Sub
    ''' <summary>
    ''' Concentration version of Update_Tag. Here UpdateC_Ref runs last, after the value display and
    ''' SetImportTag1 with the recomputed L_ConcPos.
    ''' </summary>
    Sub UpdateC_Tag(RatePos As Integer, GridRow As Integer)
        Dim strTag As String = ""
        If lvwTag0.Items.Count = 0 Then Exit Sub
        strTag = Conc2D(GridRow, 5)
        If strTag = "" Then Exit Sub

        Dim intIdx As Integer = lvwTag0.FindStringExact(strTag)
        If intIdx > -1 Then
            lvwTag0.SelectedIndex = intIdx
            lvwTag0.TopIndex = intIdx
            lvwTag0_DoubleClick(Nothing, Nothing)
        ElseIf lvwTag0.SelectedIndex > -1 Then
            lvwTag0.SelectedIndex = -1
        End If     'neslo najst

        If Trim(Conc2D(GridRow, 4)) = "" Then Exit Sub
        If Trim(Conc2D(GridRow, 6)) = "" Then Exit Sub
        TagToMessBar(Me, strTag, L_FileCode + 1)

        L_ConcPos = GetVectorIdx(1, Conc2D(GridRow, 0), BDT.C.ID)
        SetImportTag1(Conc2D(GridRow, 4), Conc2D(GridRow, 5), "C", RatePos, L_ConcPos)

        UpdateC_Ref(RatePos, GridRow)
    End Sub


    ''' <summary>
    ''' "IMP" maps to 0 and "IMPC" to 1; any other GridTP leaves the function at its default of 0.
    ''' </summary>
    Function GetDgvIdx() As Integer
        Select Case GridTP
            Case "IMP" : GetDgvIdx = 0
            Case "IMPC" : GetDgvIdx = 1
        End Select
    End Function

    ''' <summary>
    ''' Shows the source/tag dialog modally. If it left no sources where there were some, the
    ''' sources are reloaded and ImpTag is resized to index src.n.
    ''' </summary>
    Sub EnblockSrcTags()
        Dim sn0 = src.n
        Dim f As New frmImpST : Dim n = f.ShowDialog() : f = Nothing
        If src.n = 0 AndAlso sn0 > 0 Then ReadSources("", "") : ReDim ImpTag(src.n)

        ' After any change, the tab whose name equals the upper-cased PAR.VarTP is selected and
        ' rebuilt through SelectTabPage.
        If Not FrmChanged Then Exit Sub
        For I As Integer = 0 To (tabImp.TabPages.Count - 1)
            If tabImp.TabPages(I).Name = PAR.VarTP.ToUpper Then tabImp.SelectedIndex = I : Call SelectTabPage(tabImp.SelectedIndex) : Exit For
        Next

    End Sub
    ''' <summary>
    ''' Shows the unit dialog modally and rebuilds the current tab in the same way when FrmChanged
    ''' is set.
    ''' </summary>
    Sub EnblockUnits()
        Dim f As New frmImpMU : Dim n = f.ShowDialog() : f = Nothing
        If Not FrmChanged Then Exit Sub
        For I As Integer = 0 To (tabImp.TabPages.Count - 1)
            If tabImp.TabPages(I).Name = PAR.VarTP.ToUpper Then tabImp.SelectedIndex = I : Call SelectTabPage(tabImp.SelectedIndex) : Exit For
        Next

    End Sub

    ''' <summary>
    ''' Fills the ID and description panels for a row and blanks the value panel. A Nothing unit in
    ''' grid column 6 leaves all panels unchanged.
    ''' </summary>
    Sub AuxMessBar(RatePos As Integer, RowIdx As Integer, VarID As String, PAR_VarTP As String)
        Dim strDesc As String = GetVarDesc(PAR_VarTP, RatePos, 0)
        Dim strUnit As String = GetVarUnit(PAR_VarTP, RatePos)   'unit       

        Dim DefaultUnit = grdImp.Rows(RowIdx).Cells(6).Value
        If DefaultUnit Is Nothing Then Exit Sub

        ' An auxiliary type of "U" is resolved through the standard form of the row's unit to a
        ' variable type, and the displayed unit is the base unit of the resulting type.
        Dim Aux_Type As String = CurrentAuxType(VarID, "", Nothing, Nothing)
        If Aux_Type = "U" Then
            Dim U_Stand As String = GetStandUnit(DefaultUnit.ToString)
            Dim G_Type As String = GetVarType(U_Stand, "")
            Aux_Type = G_Type
        End If
        strUnit = BaseUnit(Aux_Type)
        If strDesc <> "" Then
            ' The bracketed symbol is removed from the description, so "Flow [F]" becomes "Flow".
            Dim strVarSymb As String = GetSubstring(strDesc, "[", "]", 0, 0)
            strDesc = strDesc.Replace("[" & strVarSymb & "]", "").Trim
        End If
        strUnit = GetViewUnit(strUnit)
        If strUnit <> "" Then strUnit = " [" & strUnit & "]"

        ImpMessBar(" " & VarID, 1)
        ImpMessBar(" " & strDesc & strUnit, 2)
        ImpMessBar(" ", 3)
    End Sub

End Class
End Namespace
