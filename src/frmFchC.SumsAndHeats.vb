' Loads grid arrays from RFCH.ACCDB through SQL builders and reshapes them, shows a sum or
' molecular weight for the selected row, keeps a scrollbar in step with Grid, shows combustion
' heats and copies reagent rows back in. The methods share form state: L_RowIdx is the current
' row, L_Array, L_Array2, L_Array5 and L_Array6 hold grid data, and L_Part tells the save and
' record routines which part they act on. Each cmdSave click and the IsRecordSame call follow an
' assignment to L_Part, and CopyPreviousParams leaves it at 0.
Namespace Torlafen.Net
Partial Public Class frmFchC
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Loads component rows for a mix and returns them transposed, so the first index is the field
    ''' and the second is the row.
    ''' </summary>
    Public Function GetGridGrid2Array2(intPart As Integer) As String(,)
        Dim I As Integer
        Dim K As Integer
        Dim strSQL As String
        Dim vntArr As String(,) = Nothing
        Dim strArr As String(,)
        Dim strCompFld As String

        strCompFld = "CC.NAME,CC.CAS,CC.TP_DESC,CC.MW,CC2.NAME,M.FRACT"
        strSQL = M29_SQL.GetMixCompsSQL("", strCompFld, "")
        'Obtain the data

        M24_Base.FileToArray(M02_Declar.PathTo.Data, "RFCH.ACCDB", strSQL, vntArr)
        'May contains NULL s

        ReDim strArr(0, 0)
        ' When the first cell is blank the function exits before assigning its result, so the
        ' caller gets Nothing rather than the one-cell strArr.
        If Trim(vntArr(0, 0)) = "" Then Exit Function

        ' Transpose example: 3 rows of 6 fields arrive as vntArr(2,5) and leave as strArr(5,2).
        ReDim strArr(UBound(vntArr, 2), UBound(vntArr, 1))
        For I = 0 To UBound(vntArr, 1) 'Rows

            For K = 0 To UBound(vntArr, 2)
                strArr(K, I) = vntArr(I, K)
            Next K
        Next I
        GetGridGrid2Array2 = strArr   'Return the array
    End Function

    ''' <summary>
    ''' Same load-and-transpose as GetGridGrid2Array2, but the SQL depends on intPart and blnComps,
    ''' and a blank first cell also yields Nothing.
    ''' </summary>
    Public Function GetFchArray(intPart As Integer, blnComps As Boolean) As String(,)
        Dim I As Integer
        Dim K As Integer
        Dim strSQL As String
        Dim vntArr As String(,) = Nothing
        Dim strArr As String(,)

        strSQL = M30_SQL2.GetFchArraySQL(intPart, blnComps, "")


        'Obtain the data
        M24_Base.FileToArray(M02_Declar.PathTo.Data, "RFCH.ACCDB", strSQL, vntArr)
        'May contains NULL s

        ReDim strArr(0, 0)
        If Trim(vntArr(0, 0)) = "" Then Exit Function

        ReDim strArr(UBound(vntArr, 2), UBound(vntArr, 1))
        For I = 0 To UBound(vntArr, 1) 'Rows

            For K = 0 To UBound(vntArr, 2)
                strArr(K, I) = vntArr(I, K)
            Next K
        Next I
        GetFchArray = strArr   'Return the array
    End Function

    ''' <summary>
    ''' Expects the field-first layout from GetFchArray and, for part 1 with components, merges
    ''' adjacent columns that share the ID in field 0.
    ''' </summary>
    Public Function GetFchArrayModif(intPart As Integer, blnComps As Boolean, vntExcArr As String(,)) As String(,)

        Dim strArr As String(,)
        Dim strOldID As String
        Dim lngFirst As Integer
        Dim lngLast As Integer
        Dim lngNewIDx As Integer
        Dim i As Integer
        Dim k As Integer

        strArr = vntExcArr
        Select Case intPart
            Case 1
                If blnComps And M82_Libra.IsArrayOK(vntExcArr) Then
                    lngLast = UBound(vntExcArr, 1)
                    ' At least three fields are needed, because the last two are folded into one;
                    ' with fewer the input comes back unchanged.
                    If lngLast > 1 Then
                        lngFirst = lngLast - 1
                        ' The result has one field fewer; the column count starts at the input's
                        ' and is cut down once the merge is done.
                        ReDim strArr(lngFirst, UBound(vntExcArr, 2))
                        strOldID = ""
                        strArr(lngFirst, 0) = ""
                        lngNewIDx = -1
                        For i = 0 To UBound(vntExcArr, 2)
                            ' Only consecutive columns are compared, so an ID that comes back
                            ' after a different one starts a new column.
                            If strOldID <> vntExcArr(0, i) Then
                                lngNewIDx = lngNewIDx + 1
                                For k = 0 To lngFirst - 1
                                    strArr(k, lngNewIDx) = vntExcArr(k, i)
                                Next k
                                strOldID = vntExcArr(0, i)
                                ' Example with four fields:
                                ' (ID1,x,A,0.5),(ID1,x,B,0.2),(ID2,y,C,1) become
                                ' (ID1,x,"A:0.5/B:0.2") and (ID2,y,"C:1").
                                strArr(lngFirst, lngNewIDx) = vntExcArr(lngFirst, i) & ":" & vntExcArr(lngLast, i)

                            Else
                                strArr(lngFirst, lngNewIDx) = strArr(lngFirst, lngNewIDx) &
                                              "/" & vntExcArr(lngFirst, i) & ":" & vntExcArr(lngLast, i)
                            End If
                        Next i
                        ' Keeps only the columns filled; lngNewIDx is at least 0 here because the
                        ' first column always differs from the empty starting ID.
                        ReDim Preserve strArr(lngFirst, lngNewIDx)
                    End If
                End If

            Case Else
        End Select
        ' For any other part, or when blnComps is False, this is the same array that was passed
        ' in.
        GetFchArrayModif = strArr
    End Function

    ''' <summary>
    ''' Fills the sum labels for the item strID and relabels Grid2's third column to match.
    ''' </summary>
    Public Sub FillSum(strID As String)

        ' The labels are cleared before the blank-ID check, so a blank ID leaves them empty.
        ClearLabels2()

        Dim dblSUM As Double
        Dim dblVal As Double
        Dim I As Integer
        Dim dblLocVal As Double


        If Trim(strID) = "" Then Exit Sub

        ' A "0" in field 3 of the current L_Array row switches the display to the item's molecular
        ' weight instead of a sum.
        If L_Array(L_RowIdx, 3) = "0" Then
            dblLocVal = M40_FCH.GetCompTabMW(strID)
            dblLocVal = M05_Common.RoundAdv(dblLocVal, 3)

            lblSumaUnit.Text = M11_DESC2.Msg(2023, -1)
            Label1(8).Text = "n"
            lblSuma.Text = "MW"

        Else
            dblSUM = 0
            For I = 0 To L_Array2.GetUpperBound(0)
                ' Values IsAppDbl rejects, such as blanks, are skipped, so they add nothing to the
                ' sum.
                If M82_Libra.IsAppDbl(L_Array2(I, 2), dblVal) Then
                    dblSUM = dblSUM + dblVal
                End If
            Next I
            dblLocVal = dblSUM

            lblSumaUnit.Text = M11_DESC2.Msg(1894, -1)
            Label1(8).Text = M11_DESC2.Msg(1894, -1)
            lblSuma.Text = "SUM"
        End If
        ' Str puts a leading space before non-negative numbers, e.g. 12.3456 shows as " 12.346".
        lblSumaVal.Text = Str(M05_Common.RoundAdv(dblLocVal, 3))
        Grid2.Columns(2).HeaderText = Label1(8).Text

    End Sub


    ''' <summary>
    ''' Needs at least one grid row, since Rows(0) is read.
    ''' </summary>
    Public Sub UpdateScrollbar()
        ' update the scrollbar control so that it matches the datagridview
        ' scroll value and has a range of values that match the number of rows
        ' (note: this requires at least the first column to be visible)

        Dim visRows As Integer

        Me.VScrollBar1.Minimum = 0
        Me.VScrollBar1.Maximum = Me.Grid.Rows.Count - 1
        Me.VScrollBar1.SmallChange = 1

        'set the proper number of visible rows
        With Me.Grid
            visRows = .Rows.GetRowCount(DataGridViewElementStates.Displayed)

            If .Rows(0).Height > 0 Then
                ' Example: a client height of 200 and a row height of 22 give 9.09 + 0.5 = 9.59,
                ' which CInt makes 10.
                visRows = CInt((.ClientSize.Height / .Rows(0).Height) + 0.5)
                Me.VScrollBar1.LargeChange = visRows
            ElseIf Me.Grid.Visible Then
                'probably won't lead to proper results, but better than crashing
                Me.VScrollBar1.LargeChange = visRows
            End If
        End With


        'Here I added the Largechange to the Maximum (I guess it has to be done this way)
        Me.VScrollBar1.Maximum = Me.Grid.Rows.Count - 1 + Me.VScrollBar1.LargeChange
        ' Maximum was raised by LargeChange because a scrollbar's Value can be dragged only up to
        ' Maximum - LargeChange + 1. Setting a Value outside Minimum..Maximum throws, so L_RowIdx
        ' must lie in that range.
        Me.VScrollBar1.Value = L_RowIdx
    End Sub

    ''' <summary>
    ''' Shows the lower and higher combustion heat boxes only when one of the two calculate options
    ''' is checked, and fills both from the item counter.
    ''' </summary>
    Public Sub CalcCombustionHeats()
        'Calculate Combustion Heats

        Dim dblFHeat As Double = 0
        Dim dblCHeatLower As Double
        Dim dblCHeatHigher As Double
        Dim ErrNum As Integer
        Dim blnYesNo As Boolean
        Dim strQ As String
        Dim blnOK As Boolean
        Dim strA51 As String
        Dim strB51 As String

        ' Sets part 5 before the controls are touched, so later actions on this page refer to the
        ' calculated params.
        L_Part = 5

        blnYesNo = (optCalculateA5.Checked = True Or optCalculateB5.Checked = True)

        lblUnitsA5.Visible = blnYesNo
        LabelA50.Visible = blnYesNo
        TextA51.Visible = blnYesNo
        CommandA52.Visible = blnYesNo

        lblUnitsB5.Visible = blnYesNo
        LabelB50.Visible = blnYesNo
        TextB51.Visible = blnYesNo
        CommandB52.Visible = blnYesNo

        If Not blnYesNo Then Exit Sub

        ' Only the box and button of the checked option can be edited; the other pair is greyed
        ' with L_PasiveColor.
        If optCalculateA5.Checked = True Then
            TextA51.Enabled = True
            TextA51.BackColor = L_ActiveColor
            TextB51.Enabled = False
            TextB51.BackColor = L_PasiveColor
            CommandA52.Enabled = True
            CommandB52.Enabled = False
        Else
            TextA51.Enabled = False
            TextA51.BackColor = L_PasiveColor
            TextB51.Enabled = True
            TextB51.BackColor = L_ActiveColor
            CommandB52.Enabled = True
            CommandA52.Enabled = False
        End If

        Dim strCName As String = Text1(1).Text
        Dim strCCounter As String = Text1(0).Text

        strQ = strCCounter
        ' The heats returned are divided by 1000 and rounded to one decimal, e.g. 802310 becomes "
        ' 802.3".
        blnOK = M43_Burn.IsTableCHeatCalc(strQ, dblFHeat, dblCHeatLower, dblCHeatHigher, ErrNum)
        If blnOK = True Then 'We have to calc
            dblCHeatLower = dblCHeatLower / 1000
            strA51 = Str(M05_Common.RoundAdv(dblCHeatLower, 1))
            TextA51.Text = strA51
            TextA51.Select()

            dblCHeatHigher = dblCHeatHigher / 1000
            strB51 = Str(M05_Common.RoundAdv(dblCHeatHigher, 1))
            TextB51.Text = strB51
            ' Selected last, so focus ends in the higher-heat box.
            TextB51.Select()
        Else
            ' When no calculation applies, both boxes are emptied rather than left with old
            ' values.
            TextA51.Text = ""
            TextB51.Text = ""
        End If

    End Sub

    ''' <summary>
    ''' Clears the calculated params, and also part 6 when strType is "2", then re-adds each reagent
    ''' row from L_Array2 that IsRecordSame does not match.
    ''' </summary>
    Public Sub CopyPreviousParams(strType As String)
        Dim I As Integer
        Dim K As Integer
        Dim LastRow As Integer
        Dim LastCol As Integer
        Dim strArr(,) As String
        Dim NewVals() As String

        Dim blnSame As Boolean

        ReDim strArr(-1, -1)

        If strType = "2" Then

            L_Part = 6 'calculated params
            LastRow = L_Array6.GetUpperBound(0)
            LastCol = L_Array6.GetUpperBound(1)
            ' ReDim without Preserve keeps the bounds but resets every element to Nothing, and
            ' that empty array is then saved as part 6.
            ReDim L_Array6(LastRow, LastCol)
            cmdSave.PerformClick()

        End If


        L_Part = 5 'calculated params
        LastRow = L_Array5.GetUpperBound(0)
        LastCol = L_Array5.GetUpperBound(1)
        ' Part 5 is cleared and saved the same way for every strType.
        ReDim L_Array5(LastRow, LastCol)
        cmdSave.PerformClick() 'Save calculated params row (delete)


        L_Part = 1 'Reagents
        LastRow = L_Array2.GetUpperBound(0)
        LastCol = L_Array2.GetUpperBound(1)
        ' The reagent rows are copied first, so the loop below reads a fixed snapshot while
        ' ClearGrid2 and AddNewItem2 run.
        ReDim strArr(LastRow, LastCol)

        'Load strArr
        For I = 0 To LastRow
            For K = 0 To LastCol
                strArr(I, K) = L_Array2(I, K)
            Next K
        Next I

        ClearGrid2()
        For I = 0 To LastRow
            ' Fields 0 to 2 of each row go to Text1(6) to Text1(8), where IsRecordSame and the
            ' counter and name below read them.
            Text1(6).Text = strArr(I, 0)
            Text1(7).Text = strArr(I, 1)
            Text1(8).Text = strArr(I, 2)
            ReDim NewVals(-1)

            ' Each row is loaded into Text1(6..8) and added only when IsRecordSame reports no
            ' match. NewVals is emptied first for every row.
            blnSame = IsRecordSame(L_Part, NewVals)
            If Not blnSame Then
                L_Counter2 = Text1(6).Text
                L_Name2 = Text1(7).Text
                AddNewItem2(L_Counter, L_Name, L_Counter2, L_Name2, NewVals)
            End If

        Next I

        ' Leaves no part selected once the copy is finished.
        L_Part = 0
    End Sub

    'Keypress event of the form, keyboard shortcuts. For more shortcuts add more cases with KeyCode
    Protected Overrides Function ProcessDialogKey(keyData As Keys) As Boolean
        ' Escape and F1 click cmdClose and cmdHelp. The base result is still returned, so the key
        ' is not marked handled here.
        Select Case keyData
            Case Keys.Escape
                cmdClose.PerformClick()

            Case Keys.F1
                cmdHelp.PerformClick()
        End Select

        Return MyBase.ProcessDialogKey(keyData)
    End Function

End Class
End Namespace
