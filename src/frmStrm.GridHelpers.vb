' Fills, sizes and checks the form's four grids (rate, concentration, pipe and pump) and writes
' recalculated rate and pump values back to them. Each grid mirrors a form-level two-dimensional
' string array, and the Write routines update both the array and the grid. Each Fill routine
' clears its grid, copies every array cell, styles special columns and then calls the matching
' ResizeGrid routine, so the column layout from the CreateColumns routines must match the indexes
' used there. Much of the code reads shared state in M02_Declar.BDT. IsStrmPropModelOK snapshots
' BDT and M62_Solver.SLV and restores them afterwards. ApplyMixture reads lblCSum2, which
' FillStrm_Conc sets.
Namespace Torlafen.Net
Partial Public Class frmStrm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Checks Grd row by row through M34_Grid.IsGridCellOK, passing the label text that VarTP
    ''' selects. An empty grid returns False. On the first failing cell, the column is stored in
    ''' L_ColIdx and the function returns False. An unrecognised VarTP leaves ok False, so the first
    ''' cell fails.
    ''' </summary>
    Function IsGridAccepted(ByRef Grd As DataGridView, ByVal VarTP As String, Optional ByVal ShowError As Boolean = False, Optional ByVal ColIdx As Integer = -1) As Boolean
        Dim nRow As Integer = -1
        With Grd
            If .Rows.Count = 0 Then Return False
        End With
        Dim ok As Boolean

        For Each Row As DataGridViewRow In Grd.Rows
            nRow += 1
            Dim nColIni, nColFin As Integer
            nColIni = 0 : nColFin = Grd.Columns.Count - 1
            ' A ColIdx inside the column range narrows the check to that one column. For example,
            ' with 6 columns ColIdx 3 checks only column 3, while the default -1 keeps columns 0
            ' to 5.
            If ColIdx >= nColIni And ColIdx <= nColFin Then nColIni = ColIdx : nColFin = ColIdx
            For nCol As Integer = nColIni To nColFin
                ok = False
                Select Case VarTP
                    Case "S" : ok = M34_Grid.IsGridCellOK(Grd, VarTP, Me.lblMVal.Text, nRow, nCol, ShowError)
                    Case "C" : ok = M34_Grid.IsGridCellOK(Grd, VarTP, Me.lblCVal.Text, nRow, nCol, ShowError)
                    Case "PIPE" : ok = M34_Grid.IsGridCellOK(Grd, VarTP, Me.lblPipe.Text, nRow, nCol, ShowError)
                    Case "PUMP" : ok = M34_Grid.IsGridCellOK(Grd, VarTP, Me.lblPump.Text, nRow, nCol, ShowError)
                End Select
                ' Exit Function returns the function's default value, which is False.
                If ok = False Then L_ColIdx = nCol : Exit Function
            Next
        Next Row
        Return True
    End Function

    ''' <summary>
    ''' Builds one grdRate row per first-dimension entry of Rate2D. If Rate2D(0,0) is empty, the
    ''' grid is left untouched. Columns 2 and 5 are centred and take lblMaster's colour, and column
    ''' 5 also gets tooltip message 1740.
    ''' </summary>
    Sub FillStrm_Rate()
        If String.IsNullOrEmpty(Me.Rate2D(0, 0)) Then Exit Sub
        If Me.grdRate.Rows.Count > 0 Then Me.grdRate.Rows.Clear()
        For n As Integer = 0 To Me.Rate2D.GetUpperBound(0)
            Dim Pos As Integer = Me.grdRate.Rows.Add()
            With Me.grdRate.Rows.Item(Pos)
                For L As Integer = 0 To Me.Rate2D.GetUpperBound(1)
                    .Cells(L).Value = Me.Rate2D(n, L)
                    .Cells(L).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                    If L = 2 OrElse L = 5 Then
                        .Cells(L).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        .Cells(L).Style.BackColor = Me.lblMaster.BackColor
                    End If
                    If L = 5 Then .Cells(5).ToolTipText = M11_DESC2.Msg(1740, -1)
                Next L
            End With
        Next n
        ResizeGrid_Rate()
    End Sub

    ''' <summary>
    ''' Uses the same row-building pattern as FillStrm_Rate on grdConc. Columns 3 and 4 get tooltips
    ''' with the calculated value and the absolute error, looked up by the 1-based component index n
    ''' + 1. The routine ends by writing the rounded sum of column 3 to lblCSum2.
    ''' </summary>
    Sub FillStrm_Conc()
        If String.IsNullOrEmpty(Me.Conc2D(0, 0)) Then Exit Sub
        If Me.grdConc.Rows.Count > 0 Then Me.grdConc.Rows.Clear()
        Dim blnDependent As Boolean = (Me.chkDepend.CheckState = System.Windows.Forms.CheckState.Checked)
        For n As Integer = 0 To Me.Conc2D.GetUpperBound(0)
            Dim Pos As Integer = Me.grdConc.Rows.Add()
            With Me.grdConc.Rows.Item(Pos)
                For L As Integer = 0 To Me.Conc2D.GetUpperBound(1)
                    Dim wOut As String = Me.Conc2D(n, L)
                    .Cells(L).Value = wOut
                    .Cells(L).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                    If L = 2 OrElse L = 5 Then
                        .Cells(L).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
                        .Cells(L).Style.BackColor = Me.lblMaster.BackColor
                    End If
                    If L = 3 Then .Cells(L).ToolTipText = GetCalcConcTip(M02_Declar.PAR.VarIdx, n + 1)
                    If L = 4 Then .Cells(L).ToolTipText = GetCalcConcTip(M02_Declar.PAR.VarIdx, n + 1, True)
                    If L = 5 Then .Cells(5).ToolTipText = M11_DESC2.Msg(1740, -1)
                    Me.Conc2D(n, L) = wOut
                Next L
                ' Runs after the column loop, so the first two cells always end up with the form's
                ' back colour.
                .Cells(0).Style.BackColor = Me.BackColor
                .Cells(1).Style.BackColor = Me.BackColor
            End With
        Next n
        ' Clears the default selection of the first cell. A row is guaranteed to exist because
        ' element (0,0) passed the empty check.
        Me.grdConc.Rows(0).Cells(0).Selected = False
        ResizeGrid_Conc()
        Me.lblCSum2.Text = M05_Common.Round4(GetInputConcSum())
    End Sub

    ''' <summary>
    ''' The = "" test is also True when the element is Nothing. Columns 2 and above are coloured
    ''' like lblMaster, matching the button columns from CreateColumnsPipe.
    ''' </summary>
    Sub FillStrm_Pipe()
        If Me.Pipe2D(0, 0) = "" Then Exit Sub
        If Me.grdPipe.Rows.Count > 0 Then Me.grdPipe.Rows.Clear()
        For n As Integer = 0 To Me.Pipe2D.GetUpperBound(0)
            Dim nRow As Integer = Me.grdPipe.Rows.Add()
            With Me.grdPipe.Rows.Item(nRow)
                For L As Integer = 0 To Me.Pipe2D.GetUpperBound(1)
                    .Cells(L).Value = Me.Pipe2D(n, L)
                    .Cells(L).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                    If L > 1 Then .Cells(L).Style.BackColor = Me.lblMaster.BackColor
                Next L
            End With
        Next n
        Me.grdPipe.Rows(0).Cells(0).Selected = False
        ResizeGrid_Pipe()
    End Sub

    ''' <summary>
    ''' Copies Pump2D into grdPump with left alignment only. Row 0 holds the pump count and the four
    ''' curve coefficients written by WritePumpCurve.
    ''' </summary>
    Sub FillStrm_Pump()
        If Me.Pump2D(0, 0) = "" Then Exit Sub
        If Me.grdPump.Rows.Count > 0 Then Me.grdPump.Rows.Clear()
        For n As Integer = 0 To Me.Pump2D.GetUpperBound(0)
            Dim nRow As Integer = Me.grdPump.Rows.Add()
            With Me.grdPump.Rows.Item(nRow)
                For L As Integer = 0 To Me.Pump2D.GetUpperBound(1)
                    .Cells(L).Value = Me.Pump2D(n, L)
                    .Cells(L).Style.Alignment = DataGridViewContentAlignment.MiddleLeft
                Next L
            End With
        Next n
        Me.grdPump.Rows(0).Cells(0).Selected = False
        ResizeGrid_Pump()
    End Sub

    ''' <summary>
    ''' Splits the grid width minus 16 into six fixed fractions that sum to 1.0. For example, a
    ''' width of 516 gives gWidth 500 and columns of 90, 150, 50, 70, 65 and 75. The routine
    ''' requires at least six columns.
    ''' </summary>
    Sub ResizeGrid_Rate()
        If Me.grdRate.Columns.Count = 0 Then Exit Sub
        Dim FontW As Integer = 25
        Dim gWidth As Integer = Me.grdRate.Width - 16
        Me.grdRate.RowHeadersVisible = False
        Me.grdRate.RowHeadersWidth = M82_Libra.GetMaxInt(4, 0 * FontW)
        Me.grdRate.Columns(0).Width = gWidth * 0.18
        Me.grdRate.Columns(1).Width = gWidth * 0.3
        Me.grdRate.Columns(2).Width = gWidth * 0.1
        Me.grdRate.Columns(3).Width = gWidth * 0.14
        Me.grdRate.Columns(4).Width = gWidth * 0.13
        Me.grdRate.Columns(5).Width = gWidth * 0.15
    End Sub

    ''' <summary>
    ''' Uses the same six-column split as ResizeGrid_Rate.
    ''' </summary>
    Sub ResizeGrid_Conc()
        If Me.grdConc.Columns.Count = 0 Then Exit Sub
        Dim FontW As Integer = 25
        Dim gWidth As Integer = Me.grdConc.Width - 16
        Me.grdConc.RowHeadersVisible = False
        Me.grdConc.RowHeadersWidth = M82_Libra.GetMaxInt(4, 0 * FontW)
        Me.grdConc.Columns(0).Width = gWidth * 0.18
        Me.grdConc.Columns(1).Width = gWidth * 0.3
        Me.grdConc.Columns(2).Width = gWidth * 0.1
        Me.grdConc.Columns(3).Width = gWidth * 0.14
        Me.grdConc.Columns(4).Width = gWidth * 0.13
        Me.grdConc.Columns(5).Width = gWidth * 0.15
    End Sub

    ''' <summary>
    ''' Gives every column (Width - 1) \ 5 by integer division. For example, a width of 401 gives 80
    ''' per column, which fits the five columns from CreateColumnsPipe.
    ''' </summary>
    Sub ResizeGrid_Pipe()
        If Me.grdPipe.Columns.Count = 0 Then Exit Sub
        Dim FontW As Integer = 25
        Dim gWidth As Integer = Me.grdPipe.Width - 16
        Me.grdPipe.RowHeadersVisible = False
        Me.grdPipe.RowHeadersWidth = M82_Libra.GetMaxInt(4, 0 * FontW)
        For n As Integer = 0 To Me.grdPipe.Columns.Count - 1
            Me.grdPipe.Columns(n).Width = (Me.grdPipe.Width - 1) \ 5
        Next n
    End Sub

    ''' <summary>
    ''' Uses the same equal five-way split as ResizeGrid_Pipe.
    ''' </summary>
    Sub ResizeGrid_Pump()
        If Me.grdPump.Columns.Count = 0 Then Exit Sub
        Dim FontW As Integer = 25
        Dim gWidth As Integer = Me.grdPump.Width - 16
        Me.grdPump.RowHeadersVisible = False
        Me.grdPump.RowHeadersWidth = M82_Libra.GetMaxInt(4, 0 * FontW)
        For n As Integer = 0 To Me.grdPump.Columns.Count - 1
            Me.grdPump.Columns(n).Width = (Me.grdPump.Width - 1) \ 5
        Next n
    End Sub

    ''' <summary>
    ''' Sums column 3 of grdConc using Val, which reads the leading numeric part of the text and
    ''' gives 0 for non-numeric text. For example, "0.25", "abc" and "0.75" sum to 1.0. Cells
    ''' holding Nothing are skipped.
    ''' </summary>
    Function GetInputConcSum() As Double
        Dim dS As Double = 0
        For n As Integer = 0 To Me.grdConc.Rows.Count - 1
            If IsNothing(Me.grdConc.Rows(n).Cells(3).Value) = False Then
                Dim dVal As Double = Val(Me.grdConc.Rows(n).Cells(3).Value.ToString)
                If M82_Libra.IsNonZero(dVal) Then dS += dVal
            End If
        Next n
        Return dS
    End Function

    ''' <summary>
    ''' Tests whether a property model is available for the stream at StrmPos. Mess receives a text
    ''' naming the stream and the error. Unit conversion and solver preparation run against the
    ''' global BDT and SLV, so both are deep-copied first and restored at L0. The result stays True
    ''' if UnitsBDT or PrepareOutV returns False.
    ''' </summary>
    Function IsStrmPropModelOK(ByVal StrmPos As Integer, ByRef Mess As String) As Boolean
        Dim nErr As Integer
        Dim tBDT As New M02_Declar.TypeBDT
        Dim tSLV As New M62_Solver.TypeSLV
        tBDT = M03_Declar2.CloneObj(M02_Declar.BDT)
        tSLV = M03_Declar2.CloneObj(M62_Solver.SLV)
        IsStrmPropModelOK = True
        ' From here on, any runtime error jumps to L0, so the globals are restored on the error
        ' path as well.
        On Error GoTo L0
        Mess = ""
        M38_Units.BasicUnitFactors(M02_Declar.BDT.U.Flow, M02_Declar.BDT.U.Conc, M02_Declar.BDT.U.Temp,
            M02_Declar.BDT.U.Pres, M02_Declar.BDT.U.Wetn, M02_Declar.BDT.U.Heat, M02_Declar.BDT.U.Leng, M02_Declar.BDT.U.Dens,
            M02_Declar.BDT.U.Visc, M02_Declar.BDT.U.Volu, M02_Declar.BDT.U.Spen)
        M62_Solver.SLV.BilSlo = 0
        ' BilSlo becomes 1 only when more than one component is defined.
        If M02_Declar.BDT.C.n > 1 Then M62_Solver.SLV.BilSlo = 1
        If M38_Units.UnitsBDT(True, True) = True Then
            If M62_Solver.PrepareOutV() = True Then
                If M33_Tests.IsStrmModelAvailable(StrmPos, nErr) = False Then
                    Mess = M11_DESC2.Msg(132, -1) & " " & M02_Declar.BDT.Strm.ID(StrmPos) & ": " & M64_Solver2.ErrDescHS(nErr)
                    IsStrmPropModelOK = False
                End If
            End If
        End If
' The normal path also falls through to this label, so the restore always runs.
L0:
        M02_Declar.BDT = M03_Declar2.CloneObj(tBDT)
        M62_Solver.SLV = M03_Declar2.CloneObj(tSLV)
        ' Any error raised after the handler was set makes the result False, even when the model
        ' test itself passed.
        If Err.Number <> 0 Then IsStrmPropModelOK = False
    End Function

    ''' <summary>
    ''' Shows the calculated value and the absolute error of the stream. The labels stay visible
    ''' only if BDT is solved and StrmPos is within BDT_Solv's stream count. Streams of type NN show
    ''' the NN marker instead of numbers.
    ''' </summary>
    Sub ShowCalcValues(ByVal StrmPos As Integer)
        Me.lblMCalc1.Visible = M02_Declar.BDT.Solved
        Me.lblMCalc2.Visible = M02_Declar.BDT.Solved
        Me.lblMCalc3.Visible = M02_Declar.BDT.Solved
        Me.lblMCalc2.Text = M05_Common.Round4(M02_Declar.BDT.Strm.OutV(StrmPos))
        Me.lblMCalc3.Text = M05_Common.Round4(M02_Declar.BDT.Strm.AbsErr(StrmPos))
        If M02_Declar.BDT.Solved = True And StrmPos <= M02_Declar.BDT_Solv.Strm.n Then
            If M02_Declar.BDT_Solv.Strm.Tp(StrmPos) = M02_Declar.ValTP.NN Then
                Me.lblMCalc2.Text = M02_Declar.ValTP.NN
                Me.lblMCalc3.Text = M02_Declar.ValTP.NN
            End If
        Else
            Me.lblMCalc1.Visible = False
            Me.lblMCalc2.Visible = False
            Me.lblMCalc3.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Builds the tooltip for a concentration cell. StrmPos is first mapped through BDT.MS. The
    ''' result is an empty string when the model is unsolved or the mapped position exceeds
    ''' BDT_Solv's stream count. AbsErr chooses the error text instead of the value text.
    ''' </summary>
    Function GetCalcConcTip(StrmPos As Integer, ConcPos As Integer, Optional ByVal AbsErr As Boolean = False) As String
        Dim sTip1 As String = ""
        Dim sTip2 As String = ""
        StrmPos = M02_Declar.BDT.MS(StrmPos)
        If M02_Declar.BDT.Solved = True And StrmPos <= M02_Declar.BDT_Solv.Strm.n Then
            If M02_Declar.BDT_Solv.C.Tp(StrmPos, ConcPos) = M02_Declar.ValTP.NN Then
                sTip1 = M02_Declar.ValTP.NN
                sTip2 = M02_Declar.ValTP.NN
            Else
                sTip1 = M11_DESC2.Msg(1139, -1) & "  " & M05_Common.Round4(M02_Declar.BDT.C.OutV(StrmPos, ConcPos))
                sTip2 = M11_DESC2.Msg(1591, -1) & "  " & M05_Common.Round4(M02_Declar.BDT.C.AbsErr(StrmPos, ConcPos))
            End If
        End If
        If AbsErr Then Return sTip2 Else Return sTip1
    End Function

    ''' <summary>
    ''' Rescales the cubic head curve H(V) = A + BV + CV² + DV³ with r = OldRate / NewRate. B is
    ''' multiplied by r, C by r² and D by r³, so the new curve at V equals the old curve at rV. For
    ''' example, with r = 2, B doubles, C is multiplied by 4 and D by 8.
    ''' </summary>
    Sub WritePumpCurve(ByVal StrmPos As Integer, ByVal OldRate As Double, ByVal NewRate As Double)
        M02_Declar.BDT.PPump(StrmPos, 0) = M02_Declar.BDT.PPump(StrmPos, 0)
        M02_Declar.BDT.PPump(StrmPos, 1) = M02_Declar.BDT.PPump(StrmPos, 1) * (OldRate / NewRate)
        M02_Declar.BDT.PPump(StrmPos, 2) = M02_Declar.BDT.PPump(StrmPos, 2) * (OldRate / NewRate) ^ 2
        M02_Declar.BDT.PPump(StrmPos, 3) = M02_Declar.BDT.PPump(StrmPos, 3) * (OldRate / NewRate) ^ 3

        ' Coefficients 0 to 3 go to Pump2D and grid columns 1 to 4, because column 0 holds the
        ' pump count. Each value is rounded to 10 places.
        For nCol As Integer = 1 To 4
            Pump2D(0, nCol) = Trim(Str(M05_Common.RoundAdv(M02_Declar.BDT.PPump(StrmPos, nCol - 1), 10)))
            ' Setting CurrentCell moves the grid selection to the cell being written.
            Me.grdPump.CurrentCell = Me.grdPump.Rows(0).Cells(nCol)
            Me.grdPump.CurrentCell.Value = Pump2D(0, nCol)
        Next nCol
    End Sub

    ''' <summary>
    ''' Stores NewRate in column 3 of row 0. When the type in column 2 is "M" and column 4 holds a
    ''' value that does not end in "%", column 4 is scaled by NewRate / OldRate. For example, "2"
    ''' with rates 10 and 15 becomes "3". A percentage is left unchanged.
    ''' </summary>
    Sub WriteStreamRate(ByVal StrmPos As Integer, ByVal OldRate As Double, ByVal NewRate As Double)
        Rate2D(0, 3) = Trim(Str(M05_Common.RoundAdv(NewRate, 10)))
        Me.grdRate.CurrentCell = Me.grdRate.Rows(0).Cells(3)
        Me.grdRate.CurrentCell.Value = Rate2D(0, 3)
        If Me.Rate2D(0, 2) = "M" Then
            If Not String.IsNullOrEmpty(Rate2D(0, 3)) Then
                If Not String.IsNullOrEmpty(Rate2D(0, 4)) Then
                    ' Last is called only after the non-empty check, so it never runs on an empty
                    ' string.
                    If Rate2D(0, 4).Last <> "%" Then
                        ' A zero OldRate skips the scaling, which avoids dividing by zero.
                        If M82_Libra.IsEQZero(OldRate) Then GoTo LOut
                        Rate2D(0, 4) = Trim(Str(Val(Rate2D(0, 4)) * NewRate / OldRate))
                        Me.grdRate.CurrentCell = Me.grdRate.Rows(0).Cells(4)
                        ' The grid shows the value rounded to 6 places, while Rate2D keeps the
                        ' unrounded text.
                        Me.grdRate.CurrentCell.Value = Trim(Str(M05_Common.RoundAdv(Val(Rate2D(0, 4)), 6)))
                    End If
                End If
            End If
        End If
LOut:
        Me.grdRate.Refresh()
    End Sub

    ''' <summary>
    ''' Evaluates the curve in Horner form at the per-pump rate V = rate / nPump. For example, with
    ''' A = 10, B = 1, C = D = 0, a rate of 20 and 2 pumps, V is 10 and the head is 20. A head that
    ''' is not above zero, or a pump count of zero, blanks the label.
    ''' </summary>
    Sub WritePumpHead(ByVal StrmPos As Integer)
        Dim nPump As Integer = M02_Declar.BDT.NPump(StrmPos)
        Dim dHead As Double = 0.0#
        If nPump > 0 Then
            Dim A As Double = M02_Declar.BDT.PPump(StrmPos, 0)
            Dim B As Double = M02_Declar.BDT.PPump(StrmPos, 1)
            Dim C As Double = M02_Declar.BDT.PPump(StrmPos, 2)
            Dim D As Double = M02_Declar.BDT.PPump(StrmPos, 3)
            Dim V As Double = Val(Rate2D(0, 3)) / nPump
            dHead = A + (B + (C + D * V) * V) * V
        End If
        If M82_Libra.IsGTZero(dHead) Then
            Me.lblPump3.Text = "P = " & Str(M05_Common.RoundAdv(dHead, 6)) & " "
        Else
            Me.lblPump3.Text = ""
        End If
        ' Keeps the label right-aligned 5 pixels inside the grid's right edge.
        Me.lblPump3.Left = Me.grdPump.Left + Me.grdPump.Width - Me.lblPump3.Width - 5
    End Sub

    ''' <summary>
    ''' Clears the current cell in the other three grids so only one grid holds a cell. It then
    ''' records the focused grid's current cell in L_CurrentCell. The other three Focus routines
    ''' follow the same pattern.
    ''' </summary>
    Sub FocusRate()
        Me.grdPipe.CurrentCell = Nothing
        Me.grdConc.CurrentCell = Nothing
        Me.grdPump.CurrentCell = Nothing
        Me.grdRate.Focus()
        L_CurrentCell = Me.grdRate.CurrentCell
    End Sub

    Sub FocusConc()
        Me.grdRate.CurrentCell = Nothing
        Me.grdPipe.CurrentCell = Nothing
        Me.grdPump.CurrentCell = Nothing
        Me.grdConc.Focus()
        L_CurrentCell = Me.grdConc.CurrentCell
    End Sub

    Sub FocusPipe()
        Me.grdRate.CurrentCell = Nothing
        Me.grdConc.CurrentCell = Nothing
        Me.grdPump.CurrentCell = Nothing
        Me.grdPipe.Focus()
        L_CurrentCell = Me.grdPipe.CurrentCell
    End Sub

    Sub FocusPump()
        Me.grdRate.CurrentCell = Nothing
        Me.grdConc.CurrentCell = Nothing
        Me.grdPipe.CurrentCell = Nothing
        Me.grdPump.Focus()
        L_CurrentCell = Me.grdPump.CurrentCell
    End Sub

    ''' <summary>
    ''' Always acts on grdConc, locking columns 2 and 5 of every row when blnDependent is True and
    ''' unlocking them otherwise.
    ''' </summary>
    Sub SetReadOnlyCells(ByRef Grd As DataGridView, ByVal blnDependent As Boolean)
        For I = 0 To Me.grdConc.Rows.Count - 1
            With Me.grdConc.Rows(I)
                For J = 0 To .Cells.Count - 1
                    If J = 2 Then .Cells(J).ReadOnly = blnDependent       'Type
                    If J = 5 Then .Cells(J).ReadOnly = blnDependent       'Proc
                Next J
            End With
        Next I
    End Sub

    ''' <summary>
    ''' Adds the six columns in a fixed order. The Fill and Resize routines depend on these indexes:
    ''' type is column 2, raw value is column 3 (summed by GetInputConcSum) and the button column is
    ''' 5.
    ''' </summary>
    Sub CreateColumns(ByRef Grd As DataGridView, ByVal HeaderID As String)
        With Grd
            .Columns.Add(M34_Grid.GetTextColumn("ID", HeaderID, "Must be unique"))
            .Columns.Add(M34_Grid.GetTextColumn("Desc", M11_DESC2.Msg(124, -1), "Any description text"))
            .Columns.Add(M34_Grid.GetComboColumn("Tp", M11_DESC2.Msg(121, -1), M11_DESC2.Msg(993, -1)))
            .Columns.Add(M34_Grid.GetTextColumn("InV", M11_DESC2.Msg(1626, -1), "Raw value"))
            .Columns.Add(M34_Grid.GetTextColumn("MErr", M11_DESC2.Msg(998, -1), M11_DESC2.Msg(995, -1)))
            .Columns.Add(M34_Grid.GetButtonColumn("Proc", M11_DESC2.Msg(2088, -1), M11_DESC2.Msg(1883, -1)))
            Me.lblPostproc.Text = "+ " & M11_DESC2.Msg(2107, -1)
            .MultiSelect = False
            .BackgroundColor = Me.BackColor
        End With
    End Sub

    ''' <summary>
    ''' Adds five pipe columns, of which the last three are button columns.
    ''' </summary>
    Sub CreateColumnsPipe(ByVal HeaderID As String)
        With Me.grdPipe
            .Columns.Add(M34_Grid.GetTextColumn("L", HeaderID, ""))
            .Columns.Add(M34_Grid.GetTextColumn("D", M11_DESC2.Msg(831, -1), ""))
            .Columns.Add(M34_Grid.GetButtonColumn("EPS", M11_DESC2.Msg(191, -1), ""))
            .Columns.Add(M34_Grid.GetButtonColumn("T1", M11_DESC2.Msg(930, -1), ""))
            .Columns.Add(M34_Grid.GetButtonColumn("T2", M11_DESC2.Msg(931, -1), ""))
            .MultiSelect = False
            .BackgroundColor = Me.BackColor
        End With
    End Sub

    ''' <summary>
    ''' Adds the pump count column followed by the four curve coefficient columns A to D.
    ''' </summary>
    Sub CreateColumnsPump(ByVal HeaderID As String)
        With Me.grdPump
            .Columns.Add(M34_Grid.GetTextColumn("N", HeaderID, ""))
            .Columns.Add(M34_Grid.GetTextColumn("A", M11_DESC2.Msg(826, 0), ""))
            .Columns.Add(M34_Grid.GetTextColumn("B", M11_DESC2.Msg(827, 0), ""))
            .Columns.Add(M34_Grid.GetTextColumn("C", M11_DESC2.Msg(828, 0), ""))
            .Columns.Add(M34_Grid.GetTextColumn("D", M11_DESC2.Msg(829, 0), ""))
            .MultiSelect = False
            .BackgroundColor = Me.BackColor
        End With

    End Sub

    ''' <summary>
    ''' Escape clicks Cancel and F1 clicks Help. The key is then still passed to the base class.
    ''' </summary>
    Protected Overrides Function ProcessDialogKey(ByVal keyData As System.Windows.Forms.Keys) As Boolean
        Select Case keyData
            Case Keys.Escape : Me.cmdCancel.PerformClick()
            Case Keys.F1 : Me.cmdHelp.PerformClick()
        End Select
        Return MyBase.ProcessDialogKey(keyData) ' Ensure base class still processes the key
    End Function

    ''' <summary>
    ''' With no master stream, returns the combo's current selection. Otherwise looks up FlowBas at
    ''' PAR.VarIdx in cboMBase. A lookup below zero falls back to 0 when the combo has items; if the
    ''' combo is empty, the negative value is returned.
    ''' </summary>
    Function GetMBaseIdx(ByVal MasterStrm As Integer) As Integer
        If Me.L_MasterStrm = 0 Then
            Return Me.cboMBase.SelectedIndex
        Else
            Dim nPos As Integer = M82_Libra.GetObjectVal(M02_Declar.BDT.FlowBas(M02_Declar.PAR.VarIdx), Me.cboMBase)
            If nPos < 0 Then If Me.cboMBase.Items.Count > 0 Then nPos = 0
            Return nPos
        End If
    End Function

    ''' <summary>
    ''' Follows the same fallback as GetMBaseIdx, but looks up ConcBas for L_MasterStrm.
    ''' </summary>
    Function GetCBaseIdx(ByVal MasterStrm As Integer) As Integer
        If Me.L_MasterStrm = 0 Then
            Return Me.cboCBase.SelectedIndex
        Else
            Dim nPos As Integer = M82_Libra.GetObjectVal(M02_Declar.BDT.ConcBas(Me.L_MasterStrm), Me.cboCBase)
            If nPos < 0 Then If Me.cboCBase.Items.Count > 0 Then nPos = 0
            Return nPos
        End If
    End Function

    ''' <summary>
    ''' Hides the mixture controls first and shows them again only if every check passes. The checks
    ''' are: not excluded, items present, stream type value not 1, composition not dependent, and
    ''' either a zero concentration sum or at most one component. For example, a sum of 0.5 with 3
    ''' components keeps them hidden.
    ''' </summary>
    Sub ApplyMixture()
        Me.lblMixture.Visible = False
        Me.cboMixture.Visible = False
        If Me.L_MixExcluded Then Exit Sub
        If Me.cboMixture.Items.Count = 0 Then Exit Sub

        Dim tPos As Integer = CInt(CType(Me.cboStrmType.SelectedItem, clsItemMembers).Value)
        If tPos = 1 Then Exit Sub 'total stream
        If Me.chkDepend.CheckState = System.Windows.Forms.CheckState.Checked Then Exit Sub   'fixed composition
        If Val(Me.lblCSum2.Text) <> 0 Then If M02_Declar.BDT.C.n > 1 Then Exit Sub

        Me.lblMixture.Visible = True
        Me.cboMixture.Visible = True
    End Sub

    ''' <summary>
    ''' Loads mixtures from the data file with the SQL from GetMixsSQL. Column 0 becomes the key and
    ''' column 1 the displayed text. A duplicate key makes Dictionary.Add throw, and that call is
    ''' outside the Try.
    ''' </summary>
    Sub FillMixs()
        Dim n As Integer, Mess As String = ""
        Dim sql, Data2D(-1, -1) As String
        sql = M29_SQL.GetMixsSQL("", "")
        Call M24_Base.FileToArray(M02_Declar.PathTo.Data, "RFCH.ACCDB", sql, Data2D)
        Dim cList As New Dictionary(Of String, String)
        'Create List of items
        For n = 0 To UBound(Data2D)
            Call cList.Add(Data2D(n, 0), Data2D(n, 1))
        Next
        M02_Declar.IgnoreClickOld = M02_Declar.IgnoreClick
        ' IgnoreClick is raised while the binding runs and then reset to its saved value.
        M02_Declar.IgnoreClick = True
        Try
            Me.cboMixture.DataSource = New System.Windows.Forms.BindingSource(cList, Nothing)
            Me.cboMixture.DisplayMember = "Value"
            Me.cboMixture.ValueMember = "Key"
        Catch ex As Exception
            Mess = ex.Message : Call M84_Libra2.ErrBeep()
        End Try
        Me.cboMixture.SelectedIndex = -1
        M02_Declar.IgnoreClick = M02_Declar.IgnoreClickOld
    End Sub

    ''' <summary>
    ''' AnalyzeDtbName returns index arrays whose UBound is used as the count, so items are read
    ''' from index 1. Incorrect receives the missing IDs first and then the wrong ones. For example,
    ''' 2 missing and 1 wrong fill slots 0 to 2 of a four-element array.
    ''' </summary>
    Sub CheckDtbNames(ByRef nMissing As Integer, ByRef nWrong As Integer,
            Optional ByRef Incorrect() As String = Nothing)
        Dim Pos As Integer
        Dim XOK(), XWrong(), XMissing() As Integer
        Call M40_FCH.AnalyzeDtbName(XOK, XWrong, XMissing)
        nMissing = UBound(XMissing) : nWrong = UBound(XWrong)
        Incorrect = Nothing
        If nMissing + nWrong = 0 Then Exit Sub
        ReDim Incorrect(nMissing + nWrong)
        For I As Integer = 1 To nMissing
            Pos = XMissing(I)
            Incorrect(I - 1) = M02_Declar.BDT.C.ID(Pos)
        Next I
        For I As Integer = 1 To nWrong
            Pos = XWrong(I)
            Incorrect(nMissing - 1 + I) = M02_Declar.BDT.C.ID(Pos)
        Next I
    End Sub

    ''' <summary>
    ''' Clamps nRows to the range 1 to C.n and returns the clamped value through ByRef. When C.n is
    ''' 0, nRows ends as 0.
    ''' </summary>
    Function GetConcHeight(ByRef nRows As Integer) As Integer
        If nRows < 1 Then nRows = 1
        If nRows > M02_Declar.BDT.C.n Then nRows = M02_Declar.BDT.C.n
        Return M34_Grid.GetGridHeight(Me.grdConc, nRows)
    End Function

    ''' <summary>
    ''' If any component names are missing or wrong, builds a message with the count and sets
    ''' L_MixExcluded. That flag makes later calls to this routine and to ApplyMixture exit with the
    ''' mixture controls hidden.
    ''' </summary>
    Sub CheckCurComps(ByRef Mess As String)
        Mess = ""
        Me.lblMixture.Visible = False
        Me.cboMixture.Visible = False
        If Me.L_MixExcluded Then Exit Sub

        Dim nWrong, nMissing As Integer
        Call Me.CheckDtbNames(nMissing, nWrong)
        If nMissing + nWrong > 0 Then
            Mess = M11_DESC2.Msg(879, -1) & ":  " + M11_DESC2.Msg(1230, -1)
            Mess &= vbCrLf & M11_DESC2.Msg(1717, -1) & ": " & Str(nMissing + nWrong)
            Mess &= vbCrLf & vbCrLf & M11_DESC2.Msg(1507, -1)
            Me.L_MixExcluded = True
        Else
            Me.lblMixture.Visible = True
            Me.cboMixture.Visible = True
        End If
    End Sub

End Class
End Namespace
