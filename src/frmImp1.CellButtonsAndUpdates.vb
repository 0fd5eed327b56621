' Handles the cell buttons of two import grids and writes the edited cells back into BDT. grdImp
' rows mirror Rate2D and grdImpC rows mirror Conc2D. A click picks a selector mode in SEL.DstTP
' and a starting value in SEL.SelID, shows frmSelec modally, and reads the chosen SEL.SelID back.
' It then stores that value in the array and the grid cell, and refreshes the type code and, once
' source, tag and unit are all filled, the import reference. The form fields L_RatePos and
' L_ConcPos carry positions between calls, and UpdateC_VAL and UpdateC_ERR index components by the
' L_ConcPos that UpdateC_TP last set.
Option Strict Off
Option Explicit On

Namespace Torlafen.Net
Partial Public Class frmImp1
    Inherits System.Windows.Forms.Form

#Region " private declarations "

#End Region

#Region " Aux subroutines "

    ''' <summary>
    ''' Checks the last three columns of every row in Arr2D: value type, value and error, in that
    ''' order. ColCount defaults to the grid's column count, so with four columns it checks columns
    ''' 1, 2 and 3. It stops at the first bad cell, reports it once, and leaves that cell selected
    ''' and in view.
    ''' </summary>
    Sub CheckData(ByVal Grd As DataGridView, ByVal Arr2D(,) As String, ByRef Success As Boolean, Optional ByVal MaxColCount As Integer = 0)

        Success = False
        Dim i As Integer
        Dim X As Double
        Dim col As Integer
        Dim ColCount As Integer = Grd.Columns.Count
        If MaxColCount > 0 Then ColCount = MaxColCount
        Dim IsNum As Boolean
        Dim tps As String
        Dim mesg As String
        ' UBound without a dimension argument gives the row bound, so i walks the rows; Exit For
        ' leaves i and col on the failing cell for the handling after the loop.
        For i = 0 To UBound(Arr2D)
            ' ====  check VALUE TP

            col = ColCount - 3
            tps = UCase(Trim(Arr2D(i, col)))
            If Not IsValTpProper(tps) Then
                mesg = Grd.Columns(0).HeaderText & " '" & Arr2D(i, 0) & "':" & vbCrLf
                mesg = mesg & Msg(3, -1) & Grd.Columns(col).HeaderText & "' !"
                mesg = mesg & vbCrLf & vbCrLf & Msg(4, -1)
                Exit For
            End If

            ' ====  check VALUE
            col = ColCount - 2
            If Not IsAppDbl(Arr2D(i, col), X) Then
                mesg = Grd.Columns(0).HeaderText & " '" & Arr2D(i, 0) & "':" & vbCrLf
                mesg = mesg & Msg(3, -1) & Grd.Columns(col).HeaderText & "' !"
                mesg = mesg & vbCrLf & vbCrLf & Msg(7, -1) & "."
                Exit For
            End If
            ' A zero value is rejected only when the type column holds ValTP.n, and this test
            ' compares trimmed text without upper-casing it.
            If X = 0 Then
                If Trim(Arr2D(i, col - 1)) = ValTP.n Then
                    mesg = Grd.Columns(0).HeaderText & " '" & Arr2D(i, 0) & "':" & vbCrLf
                    mesg = mesg & Msg(5, -1) & Grd.Columns(col).HeaderText & "' !"
                    mesg = mesg & vbCrLf & vbCrLf & Msg(7, -1) & " " & Msg(8, -1) & "."
                    Exit For
                End If
            End If


            ' ====  check ERROR
            col = ColCount - 1
            ' The error cell is checked only for ValTP.M rows. A trailing "%" is dropped before
            ' parsing and the number must be positive, so "5%" and "0.2" pass while "0" and "-2%"
            ' fail.
            If Trim(Arr2D(i, col - 2)) = ValTP.M Then
                IsNum = IsAppDbl(MinusChar(Arr2D(i, col), "%"), X)
                If Not IsNum Or X <= 0 Then
                    mesg = Grd.Columns(0).HeaderText & " '" & Arr2D(i, 0) & "':" & vbCrLf
                    mesg = mesg & Msg(3, -1) & Grd.Columns(col).HeaderText & "' !"
                    mesg = mesg & vbCrLf & vbCrLf & Msg(7, -1) & " " & Msg(6, -1) & "."
                    Exit For
                End If
            End If


        Next

        ' A finished loop leaves i one past the last row, which is the only way Success becomes
        ' True.
        If i > UBound(Arr2D) Then
            Success = True
        Else
            '####### call ERROR if data checks failed
            ShowError(mesg, "")
            ' The row and column come from the failed check, so focus lands on the exact cell
            ' named in the message.
            Grd.CurrentCell = Grd.Rows(i).Cells(col)
            Grd.Rows(i).Cells(col).Selected = True
            Grd.FirstDisplayedCell = Grd.CurrentCell
            Grd.Focus()
        End If

    End Sub

    ''' <summary>
    ''' Handles a button click in grdImp, choosing the selector mode by column: 1 type code, 4 data
    ''' source, 5 source tag, 6 unit, 8 sign, 9 mole/mass fraction variable. Every other column only
    ''' beeps. Columns 1 to 6 share the tail below, which stores the choice and may rebuild the
    ''' reference.
    ''' </summary>
    Private Sub ImpButtonClick(ByVal RowIndex As Integer, ByVal ColIndex As Integer)

        Dim SrcID As String
        Dim SrcPos As Integer
        Dim ImpTagWrk As TypeValDCS
        ' RowTag holds the tag column (5). A unit cannot be chosen for a row without a tag.
        Dim RowTag As String = Trim(Rate2D(RowIndex, 5))  '  Tag
        Dim Uid As String
        Dim Tag As String
        Dim StrmPos As Integer
        Dim DstVar As String
        Dim ValType As String
        Dim DstTPOld As String
        Dim DlgRes As Windows.Forms.DialogResult


        Select Case ColIndex

            Case 1  ' tp / code
                ' Mode 7 opens the type selector as "TPZ" instead of "TP".
                If PAR.wMode = 7 Then
                    SEL.DstTP = "TPZ"
                Else
                    SEL.DstTP = "TP"
                End If
                SEL.SelID = Rate2D(RowIndex, ColIndex)
                If frmSelec.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
            Case 4  ' data source
                SEL.DstTP = "DS"
                SEL.SelID = Rate2D(RowIndex, 4) '  SEL.i.val
                If frmSelec.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
            Case 5  ' source tag
                SrcID = Rate2D(RowIndex, 4) '  data source id
                ' A tag can be picked only after a data source is set, and only from app version 3
                ' on; GetSourceIdx must also find that source (index 1 or more).
                If Trim(SrcID) = "" OrElse TSK.AppVersion < 3 Then ' if 2.7 because in the old structure it makes no sense  
                    ErrBeep()
                    Exit Sub
                End If
                SrcPos = GetSourceIdx(SrcID)
                If SrcPos < 1 Then
                    ErrBeep()
                    Exit Sub
                End If
                ' known tags -------------------
                If Not ImpTag(SrcPos).Known Then
                    ' The source's tag list loads once; it counts as Known only when its first
                    ' entry exists and is not blank, so a source with no tags is reloaded on each
                    ' click.
                    LoadTagList(SrcPos)
                    ImpTag(SrcPos).Known = ImpTag(SrcPos).XTAG(0, 0) IsNot Nothing
                    If ImpTag(SrcPos).Known Then ImpTag(SrcPos).Known = (ImpTag(SrcPos).XTAG(0, 0).ToString.Trim <> "")
                End If
                ' A clone of this source's tags is published in G_ImpTag for the dialog to use. It
                ' is reset to a clone of ImpVal_Init straight after the dialog, even on cancel.
                ' "TL*" is used for a source with known tags and "TL" otherwise.
                ImpTagWrk = CType(CloneObj(ImpTag(SrcPos)), TypeValDCS)
                G_ImpTag = ImpTagWrk
                ' unknown TAG --------------------
                SEL.DstTP = "TL*"
                If Not ImpTag(SrcPos).Known Then SEL.DstTP = "TL"
                SEL.SelID = Rate2D(RowIndex, 5)
                DlgRes = frmSelec.ShowDialog
                G_ImpTag = CType(CloneObj(ImpVal_Init), TypeValDCS)
                If DlgRes = Windows.Forms.DialogResult.Cancel Then Exit Sub

            Case 6  ' unit
                ' With no tag, the unit cell is cleared in both the array and the grid, the edit
                ' is committed, and the method leaves.
                If RowTag = "" Then
                    ErrBeep()
                    Rate2D(RowIndex, 6) = ""
                    grdImp.CurrentCell.Value = ""
                    AcceptLastChange()
                    Exit Sub
                End If
                ' On app versions below 3, a unit cannot be picked while the row has a data
                ' source.
                If RowTag = "" OrElse TSK.AppVersion < 3 Then ' if 2.7 because in the old structure it makes no sense
                    SrcID = Trim(Rate2D(RowIndex, 4)) '  data source id
                    If SrcID <> "" Then
                        ErrBeep()
                        Exit Sub
                    End If
                End If


                ' The selector starts on the standard form of the unit now in the cell; the tail
                ' converts the result back with GetViewUnit.
                SEL.SelID = GetStandUnit(Rate2D(RowIndex, 6))
                Select Case PAR.VarTP

                    Case "S"  ' streams
                        ' The stream is found by the row's name in column 0. When there is no unit
                        ' or stream symbol yet, the default unit is a heat-flow unit for enthalpy
                        ' streams (EnS = 1), and otherwise a unit built from the stream symbol and
                        ' flow basis.
                        StrmPos = GetVectorIdx(1, Rate2D(RowIndex, 0), BDT.Strm.ID)
                        SEL.DstTP = GetStrmSymbol(StrmPos)
                        Uid = SEL.SelID
                        If SEL.SelID = "" Or SEL.DstTP = "" Then
                            If BDT.EnS(StrmPos) = 1 Then ' enthalpy
                                Uid = GetHFlowUnit(BDT.U.Flow, BDT.U.Heat)
                            Else
                                Uid = GetStreamUnit(SEL.DstTP, BDT.FlowBas(StrmPos), False)
                            End If
                        End If

                        ' The mode is the stream symbol plus "U", or plus "U*" when
                        ' IsEachDtbNameOK passes. Balance basis 4 replaces all of this with "CTU".
                        If BDT.BalBas <> 4 Then
                            Dim WrongPos As Integer = 0
                            If Not IsEachDtbNameOK(WrongPos) Then
                                SEL.DstTP += "U"
                            Else
                                SEL.DstTP += "U*"
                            End If
                        Else
                            SEL.DstTP = "CTU"
                        End If
                        SEL.SelID = Uid


                    Case "EPS"   ' embodied properties (vectors)
                        SEL.DstTP = "LU" ' length
                        Uid = BDT.U.Leng

                    Case "V"     ' variables (vectors)
                        Tag = Rate2D(RowIndex, 0).Trim
                        Dim U2 As String = ""
                        Dim Y() As String = Nothing
                        Dim Z() As String = Nothing
                        ValType = CurrentAuxType(Tag, U2, Y, Z)
                        ' For auxiliary type "U", mode and selection are cleared so that
                        ' StillNoAuxUnit fills them; when it returns False, nothing is chosen.
                        If ValType = "U" Then
                            ' below 
                            SEL.DstTP = ""
                            SEL.SelID = ""
                        End If
                        ' A "U" mode becomes "AU*". Otherwise "U" is appended when a unit is
                        ' already known and "U*" when it is not, before PruneDstTP adjusts the
                        ' mode.
                        If StillNoAuxUnit(True, RowIndex, Rate2D(RowIndex, 0), SEL.SelID, SEL.DstTP) Then
                            If SEL.DstTP = "U" Then
                                SEL.DstTP = "AU*"
                            Else
                                If SEL.SelID <> "" Then
                                    SEL.DstTP += "U" ' unit
                                Else
                                    SEL.DstTP += "U*"
                                End If
                                PruneDstTP(SEL.DstTP)
                            End If
                        Else
                            Exit Sub
                        End If

                    Case Else  ' other unit heading
                        SEL.DstTP = PAR.VarTP + "U"

                End Select

                ' Uid is the fallback only when the branch above left no selection, for example
                ' the length unit for "EPS".
                If SEL.SelID = "" Then SEL.SelID = Uid
                Select Case PAR.VarTP
                    Case "S"   ' streams
                        Do
                            If frmSelec.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
                            ' A result in angle brackets asks for a flow basis instead of a unit.
                            ' The "SFT" dialog starts on the stream's current basis, the unit is
                            ' rebuilt for the chosen basis, and the unit dialog reopens in "U*"
                            ' mode. The loop ends only when a plain unit comes back or on cancel.
                            If SEL.SelID Like "<*>" Then
                                SEL.DstTP = "SFT"
                                SEL.SelID = Trim(Str(BDT.FlowBas(StrmPos)))
                                If frmSelec.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub
                                Uid = GetStreamUnit(GetStrmSymbol(StrmPos), CInt(Val(SEL.SelID)), False)
                                SEL.SelID = Uid
                                SEL.DstTP = GetStrmSymbol(StrmPos) + "U*"
                            Else
                                Exit Do
                            End If
                        Loop

                    Case "V"     ' variables
                        Do
                            DstTPOld = SEL.DstTP
                            ' "CTU" is shown to the dialog as "CTU*" and restored afterwards, so
                            ' the next pass starts from the stored mode.
                            If SEL.DstTP = "CTU" Then SEL.DstTP = "CTU*"
                            DlgRes = frmSelec.ShowDialog
                            SEL.DstTP = DstTPOld
                            If DlgRes = Windows.Forms.DialogResult.Cancel Then Exit Sub
                            ' An angle-bracket result first asks for an auxiliary type through
                            ' IsAuxTypeSelected; a "U" result goes straight on. Either way, the
                            ' unit dialog reopens in "AU*" or "<type>U*" mode until a plain unit
                            ' is chosen or the dialog is cancelled.
                            If SEL.SelID Like "<*>" Or SEL.SelID = "U" Then
                                If SEL.SelID Like "<*>" Then
                                    ValType = "U"
                                    If Not IsAuxTypeSelected(ValType, Uid) Then Exit Sub
                                    SEL.DstTP = ValType
                                    SEL.SelID = Uid
                                End If
                                If SEL.DstTP = "U" Then
                                    SEL.DstTP = "AU*"
                                Else
                                    ValType = GetAuxType(SEL.SelID, 0)
                                    SEL.DstTP = ValType + "U*"
                                End If
                            Else
                                Exit Do
                            End If
                        Loop

                    Case Else
                        If frmSelec.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub

                End Select


            Case 8  ' sign
                ' No dialog is shown for the sign; it is flipped. A ticked cell gives "" and an
                ' unticked one gives "L", and the tail stores the tick as SEL.SelID <> "", so each
                ' click toggles it.
                If grdImp.Rows(RowIndex).Cells(ColIndex).Value Then
                    SEL.SelID = ""
                Else
                    SEL.SelID = "L"
                End If


            ' Only stream rows have a fraction variable.
            Case 9  ' variable mole/mass fraction
                If PAR.VarTP <> "S" Then
                    ErrBeep()
                    Exit Sub
                End If

                SEL.DstTP = "MVAR*"
                SEL.SelID = Rate2D(RowIndex, ColIndex)

                SEL.SelPos = GetVarPos(PAR.VarTP, Rate2D(RowIndex, 0), "")

                ' Unlike the other cases, a cancel here does not leave the method, so the common
                ' tail below still runs with SEL.SelID as the dialog left it.
                If frmSelec.ShowDialog <> Windows.Forms.DialogResult.Cancel Then
                    ' update
                    If SEL.SelID = "" Then
                        Rate2D(RowIndex, ColIndex) = ""
                    Else
                        Rate2D(RowIndex, ColIndex) = SEL.SelID
                    End If
                    L_RatePos = GetVarPos(PAR.VarTP, Rate2D(RowIndex, 0), "")
                    If Trim(Rate2D(RowIndex, 4)) <> "" Then
                        Update_Ref(L_RatePos, RowIndex)
                    ElseIf Trim(Rate2D(RowIndex, 9)) <> "" Then

                        DstVar = ConvertReferences(Rate2D(RowIndex, 9), True)
                        BDT.Strm.ImpRef(L_RatePos) = "?:?[?]" & DstVar
                    Else
                        BDT.Strm.ImpRef(L_RatePos) = ""
                    End If
                End If

            Case Else
                ErrBeep()
                Exit Sub

        End Select


        If ColIndex = 6 Then SEL.SelID = GetViewUnit(SEL.SelID)
        Rate2D(RowIndex, ColIndex) = SEL.SelID
        grdImp.Rows(RowIndex).Cells(ColIndex).Selected = True

        ' IgnoreClick is raised while the cell value is set so that the grid's own click handling
        ' skips this change. It is then restored to its earlier value rather than to False.
        IgnoreClickOld = IgnoreClick
        IgnoreClick = True
        If ColIndex <> 8 Then
            grdImp.Rows(RowIndex).Cells(ColIndex).Value = SEL.SelID
        Else
            grdImp.Rows(RowIndex).Cells(ColIndex).Value = (SEL.SelID <> "")
        End If
        IgnoreClick = IgnoreClickOld
        ' A new type code is pushed into BDT at once, at the position derived from the row.
        If ColIndex = 1 Then Update_TP(GetRatePos(RowIndex), RowIndex)

        ' The import reference is rebuilt only when data source, tag and unit are all non-blank.
        ' It uses whatever L_RatePos currently holds.
        If Trim(Rate2D(RowIndex, 4)) = "" Then Exit Sub 'data source
        If Trim(Rate2D(RowIndex, 5)) = "" Then Exit Sub 'tag
        If Trim(Rate2D(RowIndex, 6)) = "" Then Exit Sub 'unit
        Update_Ref(L_RatePos, RowIndex)

    End Sub

    ''' <summary>
    ''' Does the same job for grdImpC and Conc2D, with fewer choices. A unit dialog exists only for
    ''' streams ("CU") and reaction properties ("REU"), and the fraction column only beeps.
    ''' Positions come from L_RatePos rather than from the row.
    ''' </summary>
    Private Sub ImpCButtonClick(ByVal RowIndex As Integer, ByVal ColIndex As Integer)

        Dim SrcID As String
        Dim SrcPos As Integer
        Dim ImpTagWrk As TypeValDCS
        Dim DlgRes As Windows.Forms.DialogResult


        Select Case ColIndex

            Case 1  ' tp / code(s)
                If PAR.wMode = 7 Then
                    SEL.DstTP = "TPZ"
                Else
                    SEL.DstTP = "TP"
                End If
                SEL.SelID = Conc2D(RowIndex, 1)
                If frmSelec.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub

            Case 4  ' data source
                SEL.DstTP = "DS"
                SEL.SelID = Conc2D(RowIndex, 4)
                If frmSelec.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub

            Case 5  ' source Tag
                SrcID = Trim(Conc2D(RowIndex, 4)) '  data source id
                If SrcID = "" OrElse TSK.AppVersion < 3 Then   'if 2.7 because in the old structure data sources do not exist
                    ErrBeep()
                    Exit Sub
                End If
                SEL.SelID = Conc2D(RowIndex, 5)
                SrcPos = GetSourceIdx(Conc2D(RowIndex, 4))
                If SrcPos < 1 Then
                    ErrBeep()
                    Exit Sub
                End If
                ' known tags -------------------
                If Not ImpTag(SrcPos).Known Then
                    LoadTagList(SrcPos)
                    ImpTag(SrcPos).Known = ImpTag(SrcPos).XTAG(0, 0) IsNot Nothing
                    If ImpTag(SrcPos).Known Then ImpTag(SrcPos).Known = (ImpTag(SrcPos).XTAG(0, 0).ToString.Trim <> "")
                End If
                ImpTagWrk = CType(CloneObj(ImpTag(SrcPos)), TypeValDCS)
                G_ImpTag = ImpTagWrk
                ' unknown TAG --------------------
                SEL.DstTP = "TL*"
                If Not ImpTag(SrcPos).Known Then SEL.DstTP = "TL"
                SEL.SelID = Conc2D(RowIndex, 5)
                DlgRes = frmSelec.ShowDialog
                G_ImpTag = CType(CloneObj(ImpVal_Init), TypeValDCS)
                If DlgRes = Windows.Forms.DialogResult.Cancel Then Exit Sub

            Case 6  ' unit
                ' Below app version 3, or when the row has no tag, a unit cannot be chosen while a
                ' data source is set.
                If Trim(Conc2D(RowIndex, 5)) = "" OrElse TSK.AppVersion < 3 Then ' if 2.7 because in the old structure unit is permitted also without a tag
                    SrcID = Trim(Conc2D(RowIndex, 4))   '  data source Id
                    If SrcID <> "" Then
                        ErrBeep()
                        Exit Sub
                    End If
                End If

                SEL.SelID = Conc2D(RowIndex, 6)
                Select Case PAR.VarTP

                    Case "S"  ' streams
                        SEL.DstTP = "CU"
                        If frmSelec.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub

                    Case "RE"  ' reaction properties
                        SEL.SelID = Conc2D(RowIndex, 6)
                        SEL.DstTP = "REU"
                        ' With no unit yet, the reaction-extent selector starts on the unit
                        ' derived from the flow unit.
                        If SEL.SelID = "" Then
                            SEL.SelID = GetRExtentUnit(BDT.U.Flow)
                        End If
                        If frmSelec.ShowDialog = Windows.Forms.DialogResult.Cancel Then Exit Sub

                    ' For imbalances and other kinds no dialog is shown, and SEL.SelID keeps the
                    ' cell's current unit, so the tail stores it unchanged.
                    Case "IMB"  ' imbalances

                    Case Else  ' other unit heading

                End Select

            Case 8  ' sign
                If grdImpC.Rows(RowIndex).Cells(ColIndex).Value Then
                    SEL.SelID = ""
                Else
                    SEL.SelID = "L"
                End If

            Case 9  ' variable mole/mass fraction
                ErrBeep()
                Exit Sub

        End Select

        Conc2D(RowIndex, ColIndex) = SEL.SelID
        grdImpC.Rows(RowIndex).Cells(ColIndex).Selected = True

        IgnoreClickOld = IgnoreClick
        IgnoreClick = True
        If ColIndex <> 8 Then
            grdImpC.Rows(RowIndex).Cells(ColIndex).Value = SEL.SelID
        Else
            grdImpC.Rows(RowIndex).Cells(ColIndex).Value = (SEL.SelID <> "")
        End If
        IgnoreClick = IgnoreClickOld
        ' UpdateC_TP also sets L_ConcPos, which the reference update and the value and error
        ' updates rely on.
        If ColIndex = 1 Then UpdateC_TP(L_RatePos, RowIndex)

        If Trim(Conc2D(RowIndex, 4)) = "" Then Exit Sub 'datasource
        If Trim(Conc2D(RowIndex, 5)) = "" Then Exit Sub 'tag
        If Trim(Conc2D(RowIndex, 6)) = "" Then Exit Sub 'unit
        UpdateC_Ref(L_RatePos, RowIndex)

    End Sub

#End Region

#Region " update the Base Data (BDT) "

    ''' <summary>
    ''' Copies the type code from column 1 into the Tp array of the BDT section chosen by PAR.VarTP.
    ''' Kinds not listed are ignored, and RatePos is used as given.
    ''' </summary>
    Private Sub Update_TP(ByVal RatePos As Integer, ByVal intRow As Integer) 'change from Stream to New base
        Dim SrcValId As String

        SrcValId = Rate2D(intRow, 1)
        Select Case PAR.VarTP
            Case "S"  '########################  stremar
                BDT.Strm.Tp(RatePos) = SrcValId
            Case "T"
                BDT.T.Tp(RatePos) = SrcValId
            Case "P"
                BDT.P.Tp(RatePos) = SrcValId
            Case "X"
                BDT.X.Tp(RatePos) = SrcValId
            Case "EPS"
                BDT.Eps.Tp(RatePos) = SrcValId
            Case "V"
                BDT.A.Tp(RatePos) = SrcValId
            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Writes a component's type code, only for streams and only when RatePos is its own main
    ''' stream (BDT.MS(RatePos) = RatePos). The component position comes from looking up the row
    ''' name in BDT.C.ID.
    ''' </summary>
    Private Sub UpdateC_TP(ByVal RatePos As Integer, ByVal intRow As Integer)
        Dim SrcValId As String
        If RatePos < 1 Then Exit Sub

        'now find ConcPos 
        If PAR.VarTP <> "S" Then Exit Sub
        If RatePos <> BDT.MS(RatePos) Then Exit Sub                          ' if not the main stream 

        SrcValId = Conc2D(intRow, 1)
        ' L_ConcPos is kept as a form field because UpdateC_VAL and UpdateC_ERR index BDT.C with
        ' it rather than looking the component up again.
        L_ConcPos = GetVectorIdx(1, Conc2D(intRow, 0), BDT.C.ID)
        BDT.C.Tp(RatePos, L_ConcPos) = SrcValId

    End Sub

    ''' <summary>
    ''' Parses column 2 and stores it in the InV array of the section chosen by PAR.VarTP; text that
    ''' does not parse leaves the old value.
    ''' </summary>
    Private Sub Update_VAL(ByVal RatePos As Integer, ByVal intRow As Integer)
        Dim SrcVal As Double
        Dim SrcValId As String

        SrcValId = Rate2D(intRow, 2)
        If IsAppDbl(SrcValId, SrcVal) Then
            Select Case PAR.VarTP
                Case "S"  '########################  stremar
                    BDT.Strm.InV(RatePos) = SrcVal
                Case "T"
                    BDT.T.InV(RatePos) = SrcVal
                Case "P"
                    BDT.P.InV(RatePos) = SrcVal
                Case "X"
                    BDT.X.InV(RatePos) = SrcVal
                Case "EPS"
                    BDT.Eps.InV(RatePos) = SrcVal
                Case "V"
                    BDT.A.InV(RatePos) = SrcVal
            End Select
        End If


    End Sub

    ''' <summary>
    ''' Stores a component value only for a main stream and only when it parses and is not negative,
    ''' so "-0.1" leaves the old value in place.
    ''' </summary>
    Private Sub UpdateC_VAL(ByVal RatePos As Integer, ByVal intRow As Integer)
        Dim SrcVal As Double
        Dim SrcValId As String

        If RatePos < 1 Then Exit Sub
        If RatePos <> BDT.MS(RatePos) Then Exit Sub    ' if not the main stream 

        SrcValId = Conc2D(intRow, 2)
        If IsAppDbl(SrcValId, SrcVal) Then
            If SrcVal >= 0 Then
                BDT.C.InV(RatePos, L_ConcPos) = SrcVal
            End If

        End If

    End Sub

    ''' <summary>
    ''' Parses the error in column 3 with any "%" removed and stores its magnitude. A percentage is
    ''' stored negated, so "5%" becomes -5 while "5" and "-5" both become 5. Blank text is accepted
    ''' as well, and unparsable text leaves BDT untouched.
    ''' </summary>
    Private Sub Update_ERR(ByVal RatePos As Integer, ByVal intRow As Integer)
        Dim SrcErr As Double
        Dim SrcErrS As String

        SrcErrS = Trim(Rate2D(intRow, 3))
        ' Or evaluates both sides, so IsAppDbl runs even on blank text.
        If SrcErrS = "" Or IsAppDbl(MinusChar(SrcErrS, "%"), SrcErr) Then
            SrcErr = Math.Abs(SrcErr)
            If SrcErrS.EndsWith("%") Then
                SrcErr = -SrcErr
            End If
            Select Case PAR.VarTP

                Case "S"  ' #########################################  imports on stremar
                    BDT.Strm.MErr(RatePos) = SrcErr
                Case "T"
                    BDT.T.MErr(RatePos) = SrcErr
                Case "P"
                    BDT.P.MErr(RatePos) = SrcErr
                Case "X"
                    BDT.X.MErr(RatePos) = SrcErr
                Case "EPS"
                    BDT.Eps.MErr(RatePos) = SrcErr
                Case "V"
                    BDT.A.MErr(RatePos) = SrcErr

            End Select
        End If

    End Sub

    ''' <summary>
    ''' Follows the same sign rule for a component's error, for the main stream only, at the
    ''' component last found by UpdateC_TP.
    ''' </summary>
    Private Sub UpdateC_ERR(ByVal RatePos As Integer, ByVal intRow As Integer)
        Dim SrcErr As Double
        Dim SrcErrS As String

        If RatePos < 1 Then Exit Sub

        If RatePos <> BDT.MS(RatePos) Then Exit Sub    ' if not the main stream 
        'find component in stream
        SrcErrS = Trim(Conc2D(intRow, 3))
        If SrcErrS = "" Or IsAppDbl(MinusChar(SrcErrS, "%"), SrcErr) Then
            SrcErr = Math.Abs(SrcErr)
            If SrcErrS.EndsWith("%") Then
                SrcErr = -SrcErr
            End If
            BDT.C.MErr(RatePos, L_ConcPos) = SrcErr
        End If

    End Sub

#End Region


End Class
End Namespace
