' Lays out and enables this form's source-editing controls according to a source type code string
' such as "ORA", "XLS" or "OPC", and builds and checks the data shown in its grid. DBGrid_Resize
' sizes the columns of dbgSource and lines up the txtGrid/lblGrid edit boxes with them.
' SetControls sets captions and the enabled state of buttons, option groups and source fields.
' FillGridArray copies the src table into a string array, GetFreeName_Source proposes an unused
' source ID, and AreSourceColumnsOK checks that the configured column names exist in the source. A
' type code matching no case leaves the settings of that Select untouched.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.Math
Imports Oracle.ManagedDataAccess.Client

Namespace Torlafen.Net
Partial Public Class frmSrc
    Inherits System.Windows.Forms.Form

    Public Sub DBGrid_Resize(ByVal strVarTP As String)
        Dim c As Single
        Dim i As Integer
        ' Total width shared among the columns is the grid width less 16, and each case gives the
        ' columns fractions of it. For example, a 516-wide grid gives cTot 500 and 100 per column
        ' for the five-column server types. Fractional results are rounded when assigned to the
        ' integer widths.
        Dim cTot As Integer = dbgSource.Width - 16
        ' Boxes and labels 1-4 are first shown, and the cases below then hide the boxes their type
        ' does not use; txtGrid0 is not touched here.
        txtGrid1.Visible = True
        txtGrid2.Visible = True
        txtGrid3.Visible = True
        txtGrid4.Visible = True

        lblGrid1.Visible = True
        lblGrid2.Visible = True
        lblGrid3.Visible = True
        lblGrid4.Visible = True

        Select Case strVarTP

            ' Server-type sources use all five columns at 20% each. The password button takes the
            ' path button's position and replaces it.
            Case "ORA", "SQL", "INS", "PIS", "PHD", "LIMS", "OPH", "MSQL"

                With dbgSource
                    .Columns(0).Width = cTot * 0.2
                    .Columns(1).Width = cTot * 0.2
                    .Columns(2).Width = cTot * 0.2
                    .Columns(3).Width = cTot * 0.2
                    .Columns(4).Width = cTot * 0.2
                End With
                txtGrid2.Width = dbgSource.Columns(2).Width
                txtGrid3.Width = dbgSource.Columns(3).Width
                txtGrid4.Width = dbgSource.Columns(4).Width

                txtGrid2.Visible = True
                txtGrid3.Visible = True
                txtGrid4.Visible = True

                cmdPass.Left = cmdPath.Left
                cmdPass.Visible = True
                cmdPath.Visible = False

            ' Only columns 0, 1 and 3 stay shown, at 20/40/40%. All five boxes are re-sized from
            ' the columns so the hidden ones shrink with them.
            Case "OPC"
                With dbgSource
                    .Columns(0).Width = cTot * 0.2
                    .Columns(1).Width = cTot * 0.4
                    ' Columns 2 and 4 get their least width as well as being hidden, so the label
                    ' loop below collapses their text boxes.
                    .Columns(2).Visible = False
                    .Columns(2).Width = .Columns(2).MinimumWidth
                    .Columns(3).Width = cTot * 0.4
                    .Columns(4).Visible = False
                    .Columns(4).Width = .Columns(4).MinimumWidth
                End With
                txtGrid0.Width = dbgSource.Columns(0).Width
                txtGrid1.Width = dbgSource.Columns(1).Width
                txtGrid2.Width = dbgSource.Columns(2).Width
                txtGrid3.Width = dbgSource.Columns(3).Width
                txtGrid4.Width = dbgSource.Columns(4).Width

                txtGrid1.Visible = True
                txtGrid2.Visible = False
                txtGrid3.Visible = True
                txtGrid4.Visible = False

                cmdPass.Left = cmdPath.Left
                cmdPass.Visible = False
                cmdPath.Visible = False

            ' Columns 1 and 2 are collapsed and hidden, leaving columns 0, 3 and 4 at 20/40/40%.
            Case "IP21"
                With dbgSource
                    .Columns(0).Width = cTot * 0.2
                    .Columns(1).Width = .Columns(1).MinimumWidth
                    .Columns(2).Width = .Columns(2).MinimumWidth
                    .Columns(3).Width = cTot * 0.4
                    .Columns(4).Width = cTot * 0.4
                    .Columns(1).Visible = False
                    .Columns(2).Visible = False
                End With
                txtGrid0.Width = dbgSource.Columns(0).Width
                txtGrid1.Width = dbgSource.Columns(1).Width
                txtGrid2.Width = dbgSource.Columns(2).Width
                txtGrid3.Width = dbgSource.Columns(3).Width
                txtGrid4.Width = dbgSource.Columns(4).Width

                txtGrid1.Visible = False
                txtGrid2.Visible = False
                txtGrid3.Visible = True
                txtGrid4.Visible = True

                cmdPass.Left = cmdPath.Left
                cmdPass.Visible = True
                cmdPath.Visible = False

            ' File-type sources have two columns at 20/80%. Boxes 2-4 get width 0, so the loop
            ' below stacks them at box 2's left edge, and the path button is shown instead of the
            ' password button.
            Case "MDB", "XLS", "DBF", "TXT"
                With dbgSource
                    .Columns(0).Width = cTot * 0.2
                    .Columns(1).Width = cTot * 0.8
                End With
                txtGrid2.Visible = False
                txtGrid3.Visible = False
                txtGrid4.Visible = False
                txtGrid2.Width = 0
                txtGrid3.Width = 0
                txtGrid4.Width = 0

                cmdPass.Visible = False
                cmdPath.Visible = True

        End Select
        ' Done after the Select, so the first two boxes match their columns for every type,
        ' including codes no case handles.
        txtGrid0.Width = dbgSource.Columns(0).Width
        txtGrid1.Width = dbgSource.Columns(1).Width

        ' Labels
        Dim txtGrid = New TextBox() {txtGrid0, txtGrid1, txtGrid2, txtGrid3, txtGrid4}
        Dim lblGrid = New Label() {lblGrid0, lblGrid1, lblGrid2, lblGrid3, lblGrid4}
        ' Each box starts where the previous one ends, but a previous box 10 wide or less adds
        ' nothing, so collapsed boxes take no room. Example with 100-wide columns and txtGrid0 at
        ' left 8: boxes 1-4 land at 108, 208, 308 and 408. Each label follows its box.
        For i = 1 To 4
            c = 0
            If txtGrid(i - 1).Width > 10 Then c = txtGrid(i - 1).Width
            txtGrid(i).Left = txtGrid(i - 1).Left + c
            lblGrid(i).Left = txtGrid(i).Left
        Next
    End Sub

    Public Sub SetControls(ByVal strVarTP As String)
        ' New and Save need admin rights and a non-empty ID in the first edit box. Delete needs
        ' admin rights and a non-empty first cell in Grid2D.
        cmdNew.Enabled = (RGT.Admin = True) And (txtGrid0.Text <> "")
        cmdSave.Enabled = cmdNew.Enabled
        cmdDelete.Enabled = (RGT.Admin = True) And (Grid2D(0, 0) <> "")
        cmdCancel.Enabled = IsSrcChanged((SRC_Old))
        cmdCheck.Enabled = True

        txtGrid0.Enabled = RGT.Admin
        txtGrid1.Enabled = RGT.Admin
        txtGrid2.Enabled = RGT.Admin
        txtGrid3.Enabled = RGT.Admin
        txtGrid4.Enabled = RGT.Admin

        fraFormat.Enabled = RGT.Admin
        fraBasis.Enabled = RGT.Admin
        fraTimestamp.Enabled = RGT.Admin

        fraSource.Enabled = RGT.Admin
        optFormat(1).Enabled = True
        optBasis(0).Enabled = True
        optBasis(1).Enabled = True
        optBasis(2).Enabled = True
        optBasis(3).Enabled = True
        optBasis(4).Enabled = True
        optBasis(5).Enabled = True

        ' These shared captions are reset on every call. The per-type changes below, such as the
        ' text appended for TXT, therefore start from these defaults and do not pile up on
        ' repeated calls.
        optBasis(2).Text = Msg(1297) 'B : Both
        lblQValue.Text = Msg(1363) & "  "

        lblSource0.Text = Msg(1339)
        optFormat(1).Text = Msg(701)
        lblSource0.Text = Msg(1339)
        lblSource1.Text = Msg(1340)
        lblSource2.Text = Msg(1341)
        lblSource3.Text = Msg(1342)

        Select Case strVarTP

            Case "ORA", "SQL", "MSQL", "MDB"

                If optFormat(1).Checked Then
                    If BasisEnabledOK(strVarTP) Then
                    End If
                End If

            Case "XLS"
                lblSource0.Text = Msg(1354)
                optFormat(1).Text = Msg(994)
                If optFormat(0).Checked Then
                    lblSource2.Text = Msg(1341)
                    lblSource3.Text = Msg(1342)
                Else
                    lblSource2.Text = Msg(2302) ' Quality Column Name
                    lblSource3.Text = Msg(2303) ' Quality Column Value
                    txtSource11.Text = ""
                    txtSource13.Text = Msg(2067)
                End If

            Case "DBF"
                ' With format 0 only basis option 0 stays enabled for DBF.
                If optFormat(0).Checked Then
                    optBasis(1).Enabled = False
                    optBasis(2).Enabled = False
                    optBasis(3).Enabled = False
                    optBasis(4).Enabled = False
                    optBasis(5).Enabled = False
                ElseIf optFormat(1).Checked Then
                    optBasis(5).Enabled = False
                    optBasis(3).Enabled = False
                    optBasis(2).Text = Msg(1296) ' Q : Qualified values
                End If

            Case "TXT"
                ' With format 0 only basis options 0 and 1 stay enabled for TXT. Format 1 expects
                ' file names ending in a yyyyMMdd date.
                If optFormat(0).Checked Then
                    dbgSource.Columns(1).HeaderText = Msg(98) & " ( *.TXT / *.CSV)"
                    optBasis(2).Enabled = False
                    optBasis(3).Enabled = False
                    optBasis(4).Enabled = False
                    optBasis(5).Enabled = False
                    lblSource0.Text = Msg(487)
                ElseIf optFormat(1).Checked Then
                    optBasis(2).Text = optBasis(2).Text & " / " & Msg(1296)
                    dbgSource.Columns(1).HeaderText = Msg(98) & " ( *yyyyMMdd.TXT / *yyyyMMdd.CSV)"
                    lblSource0.Text = Msg(2305)
                    lblSource1.Text = Msg(2306)
                    lblSource2.Text = Msg(2307)
                    txtSource11.Text = Msg(1468)
                    txtSource12.Text = "hh:mm:ss"
                End If
                lblGrid0.Text = dbgSource.Columns(0).HeaderText

            Case "INS"
                optFormat(1).Enabled = False

            Case "PIS"
                lblQValue.Text = Msg(1364) & "  "
                optFormat(1).Enabled = False

            Case "PHD"
                lblQValue.Text = Msg(1364) & "  "
                optFormat(1).Enabled = False
                optFormat(1).Enabled = False

            Case "OPC"
                lblQValue.Text = Msg(1363) & "  "
                optFormat(1).Enabled = False

            Case "IP21", "LIMS"
                optFormat(1).Enabled = False

            Case "OPH"
                optFormat(1).Enabled = False

        End Select

        ' IgnoreClick is held True while SetEnabledOpt runs and is then restored to its saved
        ' value rather than to False, so a caller that had it set keeps it.
        IgnoreClickOld = IgnoreClick
        IgnoreClick = True
        SetEnabledOpt(optFormat, 0)
        SetEnabledOpt(optBasis, 0)
        IgnoreClick = IgnoreClickOld
        ' The basis frame shows only for format 1 and never for XLS.
        fraBasis.Visible = (optFormat(1).Checked) And (strVarTP <> "XLS")
        fraTimestamp.Visible = ViewTimestamps(strVarTP, PAR.VarIdx)

        Dim i As Integer
        ' Every source field 10-36 and combo 1-6 is first disabled and painted with the form
        ' colour. The code below re-enables only what the type uses, painting it with txtGrid0's
        ' colour.
        For i = 10 To 36
            SetSourceEnabled(i, False)
            SetSourceBackColor(i, BackColor)
        Next
        For i = 1 To 6
            cboSource(i).BackColor = BackColor
            cboSource(i).Enabled = False
        Next

        Select Case strVarTP

            ' Live server types return here with every source field and combo still disabled.
            Case "PIS", "INS", "PHD", "OPC", "IP21", "LIMS", "OPH"
                Exit Sub

            Case "SQL", "MSQL"
                ' With format 1 this returns with all fields and combos disabled. Combo 3 takes
                ' combo 2's colour, which at this point is the form colour.
                If optFormat(1).Checked Then
                    cboSource(3).BackColor = cboSource(2).BackColor
                    cboSource(3).Enabled = False
                    txtSource(10).Enabled = False
                    Exit Sub
                End If

            Case "ORA", "MDB", "DBF"
                ' With format 1 only combo 3 is enabled and painted as editable.
                If optFormat(1).Checked Then
                    cboSource(3).BackColor = txtGrid0.BackColor
                    cboSource(3).Enabled = True
                    Exit Sub
                End If

        End Select

        ' Reached for file types and for database types with format 0. GetEnabledSources supplies
        ' the field indices to enable, which are walked from 0 to the array's upper bound.
        Dim iEn() As Integer = GetEnabledSources(strVarTP)
        Dim iENU As Integer = UBound(iEn)
        i = 0
        While i <= iENU
            Dim Idx As Integer = iEn(i)
            SetSourceEnabled(Idx, True)
            SetSourceBackColor(Idx, txtGrid0.BackColor)
            i = i + 1
        End While

        ' The combo boxes that get enabled depend on the type: none for XLS and TXT, 1-2 for DBF,
        ' and all six otherwise.
        Select Case strVarTP

            Case "XLS", "TXT"

            Case "DBF"
                For i = 1 To 2
                    cboSource(i).BackColor = txtGrid0.BackColor
                    cboSource(i).Enabled = True
                Next

            Case Else
                For i = 1 To 6
                    cboSource(i).BackColor = txtGrid0.BackColor
                    cboSource(i).Enabled = True
                Next

        End Select

    End Sub

    Public Function GetFreeName_Source(ByVal strVarTP As String) As String
        Dim i As Integer
        Dim S As String = ""
        Dim FreeNo As Integer
        ' Starts as an empty two-dimensional array rather than Nothing before FileToArray fills
        ' it.
        Dim StoredSources(,) As String = New String(-1, -1) {}

        ' Overwrites the shared GridSQL with the query for stored source IDs, read from
        ' DSOURCES.ACCDB in the configuration path.
        GridSQL = GetSourceSQL(0, "ID")
        FileToArray(PathTo.Conf, "DSOURCES.ACCDB", GridSQL, StoredSources)

        Dim FreeNm As String = DefaoultSrcID(strVarTP)

        ' Tries the type's default prefix followed by 1 to 255 and stops at the first name found
        ' neither among stored sources nor in column 0 of Grid2D; a negative index means not
        ' found. Example: with P1 and P2 taken, P3 is returned. If all 255 are taken, the loop
        ' ends and the last name tried, with suffix 255, is returned.
        For i = 1 To 255
            S = FreeNm & CStr(i)
            FreeNo = GetArrayIdx(0, S, StoredSources)
            If FreeNo < 0 Then
                FreeNo = GetArrayIdx(0, S, Grid2D)
                If FreeNo < 0 Then Exit For
            End If
        Next
        GetFreeName_Source = S

    End Function

    Public Sub FillGridArray(ByVal strVarTP As String, ByRef Arr2D(,) As String)
        Dim r As Integer
        Dim n0 As Integer = 0
        ' Keeps the array's current row upper bound, or 0 if IsArrayOK rejects it. ReDim without
        ' Preserve below clears all contents, so only that size survives.
        If IsArrayOK(Arr2D) Then n0 = UBound(Arr2D)

        ' Server types get five columns (0-4) and file types two (0-1). An unmatched code leaves
        ' the array as it was, with its old contents.
        Select Case strVarTP

            Case "ORA", "SQL", "PIS", "INS", "PHD", "OPC", "IP21", "LIMS", "MSQL"
                ReDim Arr2D(n0, 4)
            Case "OPH"
                ReDim Arr2D(n0, 4)
            Case "MDB", "XLS", "DBF", "TXT"
                ReDim Arr2D(n0, 1)

        End Select

        ' src is 1-based and the array 0-based, so source r goes to row r-1. The array must
        ' already have at least src.n rows, or indexing fails.
        For r = 1 To src.n
            Arr2D(r - 1, 0) = src.ID(r)
            Arr2D(r - 1, 1) = src.Cnn(r)
            ' A column upper bound above 1 means the five-column layout. The password is shown as
            ' one asterisk per character, e.g. six characters become ******.
            If UBound(Arr2D, 2) > 1 Then
                Arr2D(r - 1, 2) = src.USR(r)
                Arr2D(r - 1, 3) = src.SRV(r)
                Arr2D(r - 1, 4) = New String("*"c, Len(src.PSW(r)))
            End If
        Next

    End Sub

    Public Function AreSourceColumnsOK(ByVal SrcIdx As Integer, ByRef Mess As String, ByRef SrcAccessible As Boolean) As Boolean
        Dim Cols() As String
        Dim ColTypes() As String
        Dim i As Integer

        ' SourceColumns fills the accessibility flag, the message and the column name and type
        ' lists.
        SourceColumns(SrcIdx, SrcAccessible, Mess, Cols, ColTypes)
        If (Not SrcAccessible) OrElse (Cols Is Nothing) Then
            ' The message returned by SourceColumns is kept, and the failure note is appended to
            ' it.
            Mess = Mess & vbCrLf & "Source not accessible"
            Return False
        End If

        Dim NotFoundCols As Integer = 0
        ' On the accessible path the message from SourceColumns is discarded; from here on Mess
        ' only gathers one line per missing column.
        Mess = ""

        ' Each configured column name is looked up in Cols. An empty name is skipped rather than
        ' counted as missing.
        If src.TCOL(SrcIdx) <> "" Then
            i = GetVectorIdx(0, src.TCOL(SrcIdx), Cols)
            If i < 0 Then
                NotFoundCols = NotFoundCols + 1
                Mess = Mess & String.Format("Column ""{0}"" not found in database table ""{1}"" !", src.TCOL(SrcIdx), src.VTAB(SrcIdx)) & vbCrLf
            End If
        End If

        If src.DCOL(SrcIdx) <> "" Then
            i = GetVectorIdx(0, src.DCOL(SrcIdx), Cols)
            If i < 0 Then
                NotFoundCols = NotFoundCols + 1
                Mess = Mess & String.Format("Column ""{0}"" not found in database table ""{1}"" !", src.DCOL(SrcIdx), src.VTAB(SrcIdx)) & vbCrLf
            End If
        End If

        If src.VCOL(SrcIdx) <> "" Then
            i = GetVectorIdx(0, src.VCOL(SrcIdx), Cols)
            If i < 0 Then
                NotFoundCols = NotFoundCols + 1
                Mess = Mess & String.Format("Column ""{0}"" not found in database table ""{1}"" !", src.VCOL(SrcIdx), src.VTAB(SrcIdx)) & vbCrLf
            End If
        End If

        ' The QCOL column is checked only when QVAL is set too.
        If (src.QCOL(SrcIdx) <> "") AndAlso (src.QVAL(SrcIdx) <> "") Then
            i = GetVectorIdx(0, src.QCOL(SrcIdx), Cols)
            If i < 0 Then
                NotFoundCols = NotFoundCols + 1
                Mess = Mess & String.Format("Column ""{0}"" not found in database table ""{1}"" !", src.QCOL(SrcIdx), src.VTAB(SrcIdx)) & vbCrLf
            End If
        End If

        ' With no misses the result is True, and Mess becomes a confirmation naming the table, or
        ' stays empty when VTAB is empty. Example: two missing names give two message lines and
        ' False.
        If NotFoundCols = 0 Then
            If src.VTAB(SrcIdx) <> "" Then
                Mess = String.Format("Table ""{0}"": All column names confirmed", src.VTAB(SrcIdx))
            End If
            Return True
        End If
        Return False
    End Function

End Class
End Namespace
