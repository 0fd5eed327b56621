' Loads the source-editing form. It resets the form's flags, then sizes its text boxes from the
' column widths of the SOURCES table, using a connection from ProvideSources or, failing that,
' DSOURCES.ACCDB in the configuration folder. It then gathers the numbered controls into arrays,
' selects default options and combo entries, and sets up the tabs. Any error jumps to Errl, which
' closes the connection and restores the cursor.
Option Explicit On
Imports System.Data.OleDb
Namespace Torlafen.Net
Partial Public Class frmSrc
    Inherits System.Windows.Forms.Form

    Private Sub frmSrc_Load(sender As Object, e As EventArgs) Handles MyBase.Load
Dim B As OleDbConnection, Q As String, F As Integer, NS As Boolean, V As Integer, ColSize As Integer, BoxIdx As Integer
        Dim V_SRC() As String, L() As Integer, H_SRC() As String
Dim k As Integer
        On Error GoTo Errl
        CursorWait2Current()
        Font = GetFontObj(Font, CFG.Charset, CFG.FName)
        FrmChanged = False
        L_Activated = False
        IgnoreClick = False
        SRC_Old = CloneObj(SRC_Init)
'* apertura della connessione per le Sources
        B = Nothing
        ' ProvideSources may hand back an open connection in B; only when B is still Nothing is
        ' the file opened here.
        ProvideSources(B, NS)
        Q = PathTo.Conf & "DSOURCES.ACCDB"
        If B Is Nothing Then B = GetOleDbConnection("MDB", Q)
        ReDim optFormat(1), optBasis(5), optTimestamp(2)
        optFormat(0) = optFormat0 : optFormat(1) = optFormat1
        optTimestamp(0) = optTimestamp0 : optTimestamp(1) = optTimestamp1 : optTimestamp(2) = optTimestamp2
        optBasis(0) = optBasis0 : optBasis(1) = optBasis1 : optBasis(2) = optBasis2 : optBasis(3) = optBasis3 : optBasis(4) = optBasis4 : optBasis(5) = optBasis5
        ReDim txtGrid(4)
        txtGrid(0) = txtGrid0 : txtGrid(1) = txtGrid1 : txtGrid(2) = txtGrid2 : txtGrid(3) = txtGrid3 : txtGrid(4) = txtGrid4
        DefineSourceBoxesVector(txtSource)
        ReDim cboSource(6)
        cboSource(0) = Nothing
     ' Slot 0 stays Nothing so that indexes match cboSource1 to cboSource6, which is why the loop
     ' below starts at 1.
     cboSource(1) = cboSource1 : cboSource(2) = cboSource2 : cboSource(3) = cboSource3 : cboSource(4) = cboSource4 : cboSource(5) = cboSource5 : cboSource(6) = cboSource6
        H_SRC = {"ID", "CNN", "USR", "SRV", "PSW"}
        K = UBound(H_SRC)
        For F = 0 To K
            V = GetColSize(B, "SOURCES", H_SRC(F))
            ' A size of 0 or less leaves the box's existing MaxLength; the columns ID to PSW map
            ' in order onto txtGrid0 to txtGrid4.
            If V > 0 Then txtGrid(F).MaxLength = V
        Next
        ' L pairs by position with V_SRC, so the fifth entry sends UKCOL's width to txtSource(14).
        L = {10, 11, 12, 13, 14, 16, 20, 21, 24, 25, 30, 34, 35, 36}
        V_SRC = {"VTAB", "TCOL", "DCOL", "VCOL", "UKCOL", "QCOL", "TTAB", "TCOLT", "UKCOLT", "UCOLT", "UTAB", "UKCOLU", "UCOLU", "QVAL"}
        K = UBound(V_SRC)
        For F = 0 To K
            ColSize = GetColSize(B, "SOURCES", V_SRC(F))
            BoxIdx = L(F)
            If ColSize > 0 Then txtSource(BoxIdx).MaxLength = ColSize
        Next
        B.Close()
        IgnoreClick = True
        DescForm()
        optFormat(0).Checked = True
        optBasis(0).Checked = True
        For F = 1 To cboSource.GetUpperBound(0)
            ' Empty combos are left with no selection.
            If cboSource(F).Items.Count > 0 Then cboSource(F).SelectedIndex = 0
        Next
        IgnoreClick = False
        L_Activated = True
        tabSource.TabPages.RemoveAt(11)
        k = tabSource.TabPages.Count
        ' The twelfth page is removed before counting, so there is one -1 entry for each remaining
        ' page.
        ReDim L_BasisCPT(k - 1)
        For F = 0 To L_BasisCPT.GetUpperBound(0)
            L_BasisCPT(F) = -1
        Next
        tabSource.SelectedIndex = -1
        ' Going through -1 makes 0 a real change even when page 0 was already selected.
        tabSource.SelectedIndex = 0
        SetSourceCombo(Me.BackColor, txtGrid0.BackColor)
        txtSource26.Visible = False
        frmSrc_Resize(Nothing, Nothing)
        CenterToParent()
        tabSource.DrawMode = TabDrawMode.OwnerDrawFixed

' The normal path also reaches here with Err.Number at 0, so it only closes the connection and restores the cursor.
Errl:
        If Not B Is Nothing Then B.Close()
        If Err.Number <> 0 Then ErrBeep()
        CursorDefault2Current()
    End Sub
End Class
End Namespace
