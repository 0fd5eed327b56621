' Fills the source-definition boxes of frmSrc with default table and column names for each source
' type code, and rebuilds the source grid. ViewDefaults is the entry point: it settles the basis
' index for the selected tab, then dispatches on the type code to one ViewDefaults routine. Each
' routine reads or sets the optFormat option pair and writes the txtSource boxes and cboSource
' combos. Their Success value tells the caller whether to keep the defaults. FillGrid sizes the
' shared Grid2D array from src.n, has it filled, then builds dbgSource's columns and rows from it
' and reselects a row.
Imports C = Torlafen.Net.M74_Const
Imports A = Torlafen.Net.M82_Libra
Imports D = Torlafen.Net.M84_Libra2
Imports Torlafen.Net.M84_Libra2

Namespace Torlafen.Net

Partial Public Class frmSrc
    Inherits Form

    ''' <summary>
    ''' Returns the field numbers that apply to a type code, using the same numbers as the txtSource
    ''' box names. TXT and XLS give a longer list when optFormat(0) is checked. For example, XLS
    ''' gives {10, 12} when optFormat(0) is not checked.
    ''' </summary>
    Public Function GetEnabledSources(ByVal strVarTP As String) As Integer()
        Select Case strVarTP
        Case "TXT"
            If optFormat(0).Checked = True Then
                GetEnabledSources = {10, 11, 13}
            Else
                GetEnabledSources = {10}
            End If
        Case "XLS"
            If optFormat(0).Checked = True Then
                GetEnabledSources = {10, 11, 12, 13, 20, 21, 25}
            Else
                GetEnabledSources = {10, 12}
            End If
        Case "INS"
            GetEnabledSources = {10, 11, 12, 13, 16, 20, 21, 24, 30, 34, 35, 36}
        Case "PIS"
            GetEnabledSources = {10, 11, 12, 13, 16, 20, 21, 25, 36}
        Case "PHD"
            ' New Integer(0) {} is a one-element array holding 0, not an empty array. Callers get
            ' one entry for PHD, OPC, IP21, LIMS and OPH.
            GetEnabledSources = New Integer(0) {}
        Case "OPC"
            GetEnabledSources = New Integer(0) {}
        Case "IP21"
            GetEnabledSources = New Integer(0) {}
        Case "LIMS"
            GetEnabledSources = New Integer(0) {}
        Case "OPH"
            GetEnabledSources = New Integer(0) {}
        Case Else
            ' Any unlisted code, including ORA, SQL, MDB, DBF and MSQL, gets this full list. The
            ' list is not in ascending order, because 35 comes before 34.
            GetEnabledSources = {10, 11, 12, 13, 14, 16, 20, 21, 24, 25, 30, 35, 34, 36}
        End Select
    End Function

    ''' <summary>
    ''' Fills in defaults for the selected tab's source type. True tells FillBoxes to keep them
    ''' instead of loading the stored column boxes; OPC, IP21, LIMS and OPH take Success by value,
    ''' so they return False and their stored definition is loaded over the defaults.
    ''' The basis choice is cached per tab in L_BasisCPT, where -1 means nothing has been chosen yet
    ''' for that tab.
    ''' </summary>
    Public Function ViewDefaults(ByVal strVarTP As String) As Boolean
        Dim BasisIdx As Integer
        Dim Success As Boolean

        Dim n As Integer

        ' L_BasisCPT has one slot per tab page, so each tab keeps its own basis.
        n = tabSource.SelectedIndex
        If L_BasisCPT(n) = -1 Then
            ' This runs only on a tab's first visit. The index that BasisEnabledOK leaves in
            ' BasisIdx is cached only when it accepts the type.
            If BasisEnabledOK(strVarTP, BasisIdx) Then
                L_BasisCPT(n) = BasisIdx
            Else
                ' When the basis is rejected and optFormat(1) is checked, the function returns
                ' False before any box is touched. Otherwise it goes on with the slot still at -1,
                ' so BasisIdx becomes -1. ViewDefaultsCPT and ViewDefaultsMDB both exit at once in
                ' that case, because optFormat(1) is unchecked.
                If optFormat(1).Checked Then ViewDefaults = False : Exit Function
            End If
        Else
            ' After the first visit, the cache follows whatever the optBasis option group
            ' currently shows.
            L_BasisCPT(n) = A.GetOptIdx(optBasis)
        End If

        BasisIdx = L_BasisCPT(n)


        Select Case strVarTP
        Case "ORA", "SQL", "DBF", "MSQL"
            ViewDefaultsCPT(strVarTP, BasisIdx, Success)
        Case "MDB"
            ViewDefaultsMDB(BasisIdx, Success)
        Case "XLS"
            ' XLS fills nothing here and reports False, so the stored definition is loaded.
            Success = False
        Case "TXT"
            ViewDefaultsTXT(Success)

        Case "INS"
            ViewDefaultsINS(Success)
        Case "PIS"
            ViewDefaultsPIS(Success)
        Case "PHD"
            ViewDefaultsPHD(Success)
        Case "OPC"
            ViewDefaultsOPC(Success)
        Case "IP21"
            ViewDefaultsIP21(Success)
        Case "LIMS"
            ViewDefaultsLIMS(Success)
        Case "OPH"
            ViewDefaultsOPH(Success)


        Case Else
            ' Success is still at its default of False here, so an unknown code also returns
            ' False.
            ErrBeep()
        End Select

        ViewDefaults = Success
    End Function


    ''' <summary>
    ''' Works only in the optFormat(1) mode. In the other mode it reports False and leaves every box
    ''' as it was. The value table is MVALUES and the unit table is MUNITS, and both are joined on
    ''' TAGNAME.
    ''' </summary>
    Public Sub ViewDefaultsMDB(ByVal BasisIdx As Integer, ByRef Success As Boolean)
        Success = optFormat(1).Checked

        If Not Success Then Exit Sub

        txtSource10.Text = "MVALUES"
        txtSource11.Text = "TAGNAME"
        txtSource12.Text = "DATUM"
        txtSource13.Text = ""
        txtSource14.Text = ""
        txtSource16.Text = ""
        txtSource36.Text = ""

        txtSource20.Text = "MUNITS"
        txtSource21.Text = "TAGNAME"
        txtSource24.Text = ""
        txtSource25.Text = "TAGUNIT"
        txtSource30.Text = ""
        txtSource34.Text = ""
        txtSource35.Text = ""

        ' Each combo gets the index that GetObjectIdx_Like finds for the pattern. An index of -1
        ' leaves a combo with no selection, as done for cboSource6.
        cboSource1.SelectedIndex = A.GetObjectIdx_Like("T*", cboSource1)
        cboSource2.SelectedIndex = A.GetObjectIdx_Like("D*", cboSource2)
        cboSource3.SelectedIndex = A.GetObjectIdx_Like("N*", cboSource3)
        cboSource6.SelectedIndex = -1

    End Sub

    Public Sub ViewDefaultsINS(ByRef Success As Boolean)
        ' Forces the optFormat(0) mode before filling, so Success comes back True whenever that
        ' check takes.
        If optFormat(0).Checked = False Then optFormat(0).Checked = True
        Success = optFormat(0).Checked

        ' The names come from Msg entries 1490 to 1499. Entry 1491 fills both the value-table and
        ' unit-table tag columns, and 1496 fills both 24 and 34, so each pair always shows the
        ' same text.
        txtSource10.Text = Msg(1490, 0) ' "MVALUES"
        txtSource11.Text = Msg(1491, 0) ' "TAGNAME"
        txtSource12.Text = Msg(1492, 0) ' "DATUM"
        txtSource13.Text = Msg(1493, 0) ' "CASKONV"
        txtSource14.Text = ""
        txtSource15.Text = ""
        txtSource16.Text = Msg(1494, 0) ' "STSREF"

        txtSource20.Text = Msg(1495, 0) ' "MUNITS"
        txtSource21.Text = Msg(1491, 0) ' "TAGNAME"
        txtSource22.Text = ""        ' "TAGTYP"
        txtSource23.Text = ""        ' "UNITSTSREF"
        txtSource24.Text = Msg(1496, 0) '"UNITSTPCOD"
        txtSource25.Text = ""        '"TAGUNIT"
        txtSource26.Text = ""        '"UNITCOMMENT"

        txtSource30.Text = Msg(1497, 0) ' "MCODES"
        txtSource31.Text = ""        '"EXPBOOL"
        txtSource32.Text = ""        '"WATCHVAL"
        txtSource33.Text = ""        '"WATCHTYP"
        txtSource34.Text = Msg(1496, 0) '"TPCOD"
        txtSource35.Text = Msg(1498, 0) '"BRIEFTXT"
        txtSource36.Text = Msg(1499, 0) '"GOODNESS"

        cboSource1.SelectedIndex = A.GetObjectIdx_Like("T*", cboSource1)
        cboSource2.SelectedIndex = A.GetObjectIdx_Like("D*", cboSource2)
        cboSource3.SelectedIndex = A.GetObjectIdx_Like("N*", cboSource3)
        cboSource6.SelectedIndex = A.GetObjectIdx_Like("N*", cboSource6)
    End Sub

    ''' <summary>
    ''' Follows the same pattern as ViewDefaultsINS but uses Msg entries 1536 to 1545. Entry 1537
    ''' serves both tag columns, and the 30 to 35 group is left blank.
    ''' </summary>
    Public Sub ViewDefaultsPIS(ByRef Success As Boolean)
        If optFormat(0).Checked = False Then optFormat(0).Checked = True
        Success = optFormat(0).Checked

        txtSource10.Text = Msg(1536, 0) ' "MVALUES"
        txtSource11.Text = Msg(1537, 0) ' "TAGNAME"
        txtSource12.Text = Msg(1538, 0) ' "DATUM"
        txtSource13.Text = Msg(1539, 0) '    "CASKONV"
        txtSource14.Text = ""
        txtSource15.Text = ""
        txtSource16.Text = Msg(1540, 0) ' "STSREF"

        txtSource20.Text = Msg(1542, 0) '   "MCODES"
        txtSource21.Text = Msg(1537, 0) ' "TAGNAME"
        txtSource22.Text = "" '                      '"TAGTYP"
        txtSource23.Text = "" '                      '"AVG/MIN/MAX"
        txtSource24.Text = "" '                      ' "PERIOD"
        txtSource25.Text = Msg(1543, 0) ' "JEDNOTKA"
        txtSource26.Text = ""

        txtSource30.Text = "" '                      '"MPOM1"
        txtSource31.Text = "" '                      '"MPOM2"
        txtSource32.Text = "" '                      '"MPOM3"
        txtSource33.Text = "" '                      '"MPOM4"
        txtSource34.Text = "" '                      '"MPOM5"
        txtSource35.Text = "" '                      '"MPOM6"
        txtSource36.Text = Msg(1545, 0) ' "GOODNESS"

        cboSource1.SelectedIndex = A.GetObjectIdx_Like("T*", cboSource1)
        cboSource2.SelectedIndex = A.GetObjectIdx_Like("D*", cboSource2)
        cboSource3.SelectedIndex = A.GetObjectIdx_Like("N*", cboSource3)
        cboSource6.SelectedIndex = A.GetObjectIdx_Like("N*", cboSource6)
    End Sub

    ''' <summary>
    ''' Clears every name. It sets only the STSREF box to MinConfidence and the goodness box to 0,
    ''' and reports Success through its ByRef argument.
    ''' </summary>
    Public Sub ViewDefaultsPHD(ByRef Success As Boolean)
        If optFormat(0).Checked = False Then optFormat(0).Checked = True
        Success = optFormat(0).Checked

        txtSource10.Text = ""         '  "MVALUES"
        txtSource11.Text = ""         ' "TAGNAME"
        txtSource12.Text = ""         ' "DATUM"
        txtSource13.Text = ""         '    "CASKONV"
        txtSource14.Text = ""         '    "Source"
        txtSource15.Text = ""         '    "filter"
        txtSource16.Text = "MinConfidence" ' "STSREF"

        txtSource20.Text = ""         '   "MCODES"
        txtSource21.Text = ""         ' "TAGNAME"
        txtSource22.Text = ""         ' "AVG/MIN/MAX"
        txtSource23.Text = ""         ' "PERIOD"
        txtSource24.Text = ""         ' "JEDNOTKA"
        txtSource25.Text = ""
        txtSource26.Text = ""

        txtSource30.Text = ""         ' "MPOM1"
        txtSource31.Text = ""         ' "MPOM2"
        txtSource32.Text = ""         ' "MPOM3"
        txtSource33.Text = ""         ' "MPOM4"
        txtSource34.Text = ""         ' "MPOM5"
        txtSource35.Text = ""         ' "MPOM6"
        txtSource36.Text = "0"        ' "Goodness"

        cboSource1.SelectedIndex = A.GetObjectIdx_Like("T*", cboSource1)
        cboSource2.SelectedIndex = A.GetObjectIdx_Like("D*", cboSource2)
        cboSource3.SelectedIndex = A.GetObjectIdx_Like("N*", cboSource3)
        cboSource6.SelectedIndex = A.GetObjectIdx_Like("N*", cboSource6)
    End Sub

    ''' <summary>
    ''' Clears every column name and puts only the Msg 1499 text into the goodness box.
    ''' </summary>
    Public Sub ViewDefaultsOPC(ByVal Success As Boolean)
        If optFormat(0).Checked = False Then optFormat(0).Checked = True
        Success = optFormat(0).Checked

        txtSource10.Text = ""         '  "MVALUES"
        txtSource11.Text = ""         ' "TAGNAME"
        txtSource12.Text = ""         ' "DATUM"
        txtSource13.Text = ""         '    "CASKONV"
        txtSource14.Text = ""         '    "FilterField"
        txtSource15.Text = ""         '    "FilterValues"
        txtSource16.Text = ""         ' "STSREF"

        txtSource20.Text = ""         '   "MCODES"
        txtSource21.Text = ""         ' "TAGNAME"
        txtSource22.Text = ""         ' "AVG/MIN/MAX"
        txtSource23.Text = ""         ' "PERIOD"
        txtSource24.Text = ""         ' "JEDNOTKA"
        txtSource25.Text = ""
        txtSource26.Text = ""

        txtSource30.Text = ""         ' "MPOM1"
        txtSource31.Text = ""         ' "MPOM2"
        txtSource32.Text = ""         ' "MPOM3"
        txtSource33.Text = ""         ' "MPOM4"
        txtSource34.Text = ""         ' "MPOM5"
        txtSource35.Text = ""         ' "MPOM6"
        txtSource36.Text = Msg(1499, 0)  ' "Goodness"

        cboSource1.SelectedIndex = A.GetObjectIdx_Like("T*", cboSource1)
        cboSource2.SelectedIndex = A.GetObjectIdx_Like("D*", cboSource2)
        cboSource3.SelectedIndex = A.GetObjectIdx_Like("N*", cboSource3)
        cboSource6.SelectedIndex = A.GetObjectIdx_Like("N*", cboSource6)
    End Sub

    ''' <summary>
    ''' Differs from the OPC and LIMS routines in two ways. The goodness box gets the literal good,
    ''' and cboSource6 uses the T* pattern instead of N*.
    ''' </summary>
    Public Sub ViewDefaultsIP21(ByVal Success As Boolean)
        If optFormat(0).Checked = False Then optFormat(0).Checked = True
        Success = optFormat(0).Checked

        txtSource10.Text = ""         '  "MVALUES"
        txtSource11.Text = ""         ' "TAGNAME"
        txtSource12.Text = ""         ' "DATUM"
        txtSource13.Text = ""         '    "CASKONV"
        txtSource14.Text = ""         '    "FilterField"
        txtSource15.Text = ""         '    "FilterValues"
        txtSource16.Text = ""         ' "STSREF"

        txtSource20.Text = ""         '   "MCODES"
        txtSource21.Text = ""         ' "TAGNAME"
        txtSource22.Text = ""         ' "AVG/MIN/MAX"
        txtSource23.Text = ""         ' "PERIOD"
        txtSource24.Text = ""         ' "JEDNOTKA"
        txtSource25.Text = ""
        txtSource26.Text = ""

        txtSource30.Text = ""         ' "MPOM1"
        txtSource31.Text = ""         ' "MPOM2"
        txtSource32.Text = ""         ' "MPOM3"
        txtSource33.Text = ""         ' "MPOM4"
        txtSource34.Text = ""         ' "MPOM5"
        txtSource35.Text = ""         ' "MPOM6"
        txtSource36.Text = "good"  ' "Goodness"

        cboSource1.SelectedIndex = A.GetObjectIdx_Like("T*", cboSource1)
        cboSource2.SelectedIndex = A.GetObjectIdx_Like("D*", cboSource2)
        cboSource3.SelectedIndex = A.GetObjectIdx_Like("N*", cboSource3)
        cboSource6.SelectedIndex = A.GetObjectIdx_Like("T*", cboSource6)
    End Sub

    ''' <summary>
    ''' Clears every text box, including goodness. Only the four combos get a selection.
    ''' </summary>
    Public Sub ViewDefaultsLIMS(ByVal Success As Boolean)
        If optFormat(0).Checked = False Then optFormat(0).Checked = True
        Success = optFormat(0).Checked

        txtSource10.Text = ""         '  "MVALUES"
        txtSource11.Text = ""         ' "TAGNAME"
        txtSource12.Text = ""         ' "DATUM"
        txtSource13.Text = ""         '    "CASKONV"
        txtSource14.Text = ""         '    "FilterField"
        txtSource15.Text = ""         '    "FilterValues"
        txtSource16.Text = ""         ' "STSREF"

        txtSource20.Text = ""         '   "MCODES"
        txtSource21.Text = ""         ' "TAGNAME"
        txtSource22.Text = ""         ' "AVG/MIN/MAX"
        txtSource23.Text = ""         ' "PERIOD"
        txtSource24.Text = ""         ' "JEDNOTKA"
        txtSource25.Text = ""
        txtSource26.Text = ""

        txtSource30.Text = ""         ' "MPOM1"
        txtSource31.Text = ""         ' "MPOM2"
        txtSource32.Text = ""         ' "MPOM3"
        txtSource33.Text = ""         ' "MPOM4"
        txtSource34.Text = ""         ' "MPOM5"
        txtSource35.Text = ""         ' "MPOM6"
        txtSource36.Text = ""  ' "Goodness"

        cboSource1.SelectedIndex = A.GetObjectIdx_Like("T*", cboSource1)
        cboSource2.SelectedIndex = A.GetObjectIdx_Like("D*", cboSource2)
        cboSource3.SelectedIndex = A.GetObjectIdx_Like("N*", cboSource3)
        cboSource6.SelectedIndex = A.GetObjectIdx_Like("N*", cboSource6)
    End Sub

    Public Sub ViewDefaultsOPH(ByVal Success As Boolean)
        If optFormat(0).Checked = False Then optFormat(0).Checked = True
        Success = optFormat(0).Checked

        'C (Txt, XLS): 
        '    "ProcData"; "MTagId" (<> ID); "DATUM" (<> DTM); "MVALUE"; "FlagM";  ; "ORIG_VALUE"; "quality"; "0"    ; ....
        'Client (SQL):
        '    "ProcDataColWise"; "id" ; "Timestamp";TimeAverage; ""; ""    ; "sts";                                "status"
        'PiHistClient (SQL): 
        '    "PiHist";     "id";     "TimeStamp"; "value"; "colstat"; "";   ; "sts_code";
        'PiHistCBasic (SQL)
        '    "PiComp2";    "id";     "TimeStamp"; "Value"; "";                        ;  ""    ; "sts";
        txtSource10.Text = "ProcDataColWise" '  "MVALUES"
        ' The column names below fit the ProcDataColWise layout listed in the comment above. Point
        ' metadata comes from cfg_pt_name and pt_attrib, joined through id.
        txtSource11.Text = "id" ' "TAGNAME"
        txtSource12.Text = "Timestamp"        ' "DATUM"
        txtSource13.Text = "Timeaverage"         '    "CASKONV"
        txtSource14.Text = ""         '    "FilterField"
        txtSource15.Text = ""         '    "FilterValues"
        txtSource16.Text = "sts"      ' "STSREF"

        txtSource20.Text = "cfg_pt_name"         '   "MCODES"
        txtSource21.Text = "name"         ' "TAGNAME"
        txtSource22.Text = ""         ' "AVG/MIN/MAX"
        txtSource23.Text = ""         ' "PERIOD"
        txtSource24.Text = "id"         ' "JEDNOTKA"
        txtSource25.Text = ""
        txtSource26.Text = ""

        txtSource30.Text = "pt_attrib"         ' "MPOM1"
        txtSource31.Text = ""         ' "MPOM2"
        txtSource32.Text = ""         ' "MPOM3"
        txtSource33.Text = ""         ' "MPOM4"
        txtSource34.Text = "id"         ' "MPOM5"
        txtSource35.Text = "engineering_units"         ' "MPOM6"
        txtSource36.Text = ""  ' "Goodness"

        cboSource1.SelectedIndex = A.GetObjectIdx_Like("T*", cboSource1)
        cboSource2.SelectedIndex = A.GetObjectIdx_Like("D*", cboSource2)
        cboSource3.SelectedIndex = A.GetObjectIdx_Like("N*", cboSource3)
        cboSource6.SelectedIndex = A.GetObjectIdx_Like("N*", cboSource6)
    End Sub

    ''' <summary>
    ''' Handles the database types in the optFormat(1) mode. The basis index picks the value table
    ''' name, and a common tail then resets the shared boxes. When optFormat(1) is unchecked, it
    ''' reports False and changes nothing.
    ''' </summary>
    Public Sub ViewDefaultsCPT(ByVal strVarTP As String, ByVal BasisIdx As Integer, ByRef Success As Boolean)
        Success = optFormat(1).Checked
        If Not Success Then Exit Sub

        Select Case strVarTP
        Case "ORA", "MDB", "DBF"
            ' An index outside 0 to 5, such as the -1 left by an unset basis, matches no case. The
            ' table, tag and date boxes keep their previous text.
            Select Case BasisIdx
            Case 0    ' "TD31"
                txtSource(10).Text = "TD31"
                txtSource(11).Text = "CISLO"
                txtSource(12).Text = "MESIC"
                ' TD31 uses a MESIC column, and TM10 has no tag or date column. Both leave the
                ' date combo cleared, while the other bases select a D* entry.
                cboSource(2).SelectedIndex = -1
            Case 1    ' "TM60"
                txtSource(10).Text = "TM60"
                txtSource(11).Text = "CISLO"
                txtSource(12).Text = "DATUM"
                cboSource(2).SelectedIndex = A.GetObjectIdx_Like("D*", cboSource(2))
            Case 2    ' "TM30"
                txtSource(10).Text = "TM30"
                txtSource(11).Text = "CISLO"
                txtSource(12).Text = "DATUM"
                cboSource(2).SelectedIndex = A.GetObjectIdx_Like("D*", cboSource(2))
            Case 3    ' "TM10"
                txtSource(10).Text = "TM10"
                txtSource(11).Text = ""
                txtSource(12).Text = ""
                cboSource(2).SelectedIndex = -1
            Case 4    ' "TM06"
                txtSource(10).Text = "TM06"
                txtSource(11).Text = "CISLO"
                txtSource(12).Text = "DATUM"
                cboSource(2).SelectedIndex = A.GetObjectIdx_Like("D*", cboSource(2))

            Case 5    ' "TM05"
                txtSource(10).Text = "TM05"
                txtSource(11).Text = "CISLO"
                txtSource(12).Text = "DATUM"
                cboSource(2).SelectedIndex = A.GetObjectIdx_Like("D*", cboSource(2))
            End Select
            ' "MCODES"
            txtSource(20).Text = "TS35"
            txtSource(21).Text = "CISLO"
            txtSource(24).Text = ""
            ' The unit table is TS35, keyed by CISLO, with the unit in MJ.
            txtSource(25).Text = "MJ"

            cboSource(3).SelectedIndex = A.GetObjectIdx_Like("T*", cboSource(3))

        Case "SQL", "MSQL"
            Select Case BasisIdx
            ' Basis 0 sets no table name, so txtSource(10) keeps its current text.
            Case 0
            Case 1    ' "TM60"
                txtSource(10).Text = "DATA60"
            Case 2    ' "TM30"
                txtSource(10).Text = "DATA15"
            Case 3    ' "TM10"
                txtSource(10).Text = "DATA10"
            Case 4    ' "TM06"
                txtSource(10).Text = "DATA6"
            Case 5    ' "TM05"
                txtSource(10).Text = "DATA5"
            End Select

            ' The SQL table name comes only from the basis choice, so its box is locked against
            ' editing.
            txtSource(10).Enabled = False
            txtSource(11).Text = "TAGNAME"
            txtSource(12).Text = "DTM"
            txtSource(13).Text = "Thhnn"
            ' This clears txtSource(21), and it is cleared again below along with the rest of the
            ' unit-table group.
            txtSource(21).Text = ""
            cboSource(2).SelectedIndex = A.GetObjectIdx_Like("D*", cboSource(2))

            txtSource(20).Text = "" ' TS35"
            txtSource(21).Text = ""
            txtSource(24).Text = ""
            txtSource(25).Text = ""
            cboSource(3).SelectedIndex = A.GetObjectIdx_Like("N*", cboSource(3))
        Case Else
            txtSource(13).Text = ""
        End Select

        ' DBF first passes through the ORA branch and then swaps in a short table name. For
        ' example, BasisIdx 1 first writes TM60 and then TH. Bases 3 and 5 match nothing here, so
        ' they keep TM10 and TM05.
        If strVarTP = "DBF" Then
            Select Case BasisIdx
            Case 0    ' "TD31"
                txtSource(10).Text = "TD"
            Case 1    ' "TM60"
                txtSource(10).Text = "TH"
            Case 2    ' "TM30"
                txtSource(10).Text = "TP"
            Case 3    ' "TM10"
            Case 4    ' "TM06"
                txtSource(10).Text = "TM"
            End Select
        End If
        ' This tail runs for every type that got past the format check.
        txtSource(14).Text = "" ' "AVG/MIN/MAX"
        txtSource(16).Text = "" ' "STSREF"
        txtSource(36).Text = "" ' "GOODNESS"
        cboSource(1).SelectedIndex = A.GetObjectIdx_Like("T*", cboSource(1))
        cboSource(6).SelectedIndex = -1
        txtSource(30).Text = "" '                      '"MPOM1"
        txtSource(34).Text = "" '                      '"TAGID"
        txtSource(35).Text = "" '                      '"JEDNOTKA"
    End Sub

    ''' <summary>
    ''' Only sets the combos, and only in the optFormat(0) mode. In the other mode it reports False
    ''' with no change.
    ''' </summary>
    Public Sub ViewDefaultsXLS(ByRef Success As Boolean)
        Success = optFormat(0).Checked

        If Not Success Then Exit Sub
        cboSource1.SelectedIndex = A.GetObjectIdx_Like("T*", cboSource1)
        cboSource2.SelectedIndex = A.GetObjectIdx_Like("D*", cboSource2)
        cboSource3.SelectedIndex = A.GetObjectIdx_Like("N*", cboSource3)
        cboSource6.SelectedIndex = -1
    End Sub

    Public Sub ViewDefaultsTXT(ByRef Success As Boolean)
        ' Success needs the optFormat(1) mode, but the four combos below are reset in either mode.
        Success = optFormat(1).Checked

        If Success Then
            txtSource11.Text = "" ' "TAGNAME"
            txtSource13.Text = "" ' "CASKONV"
        End If
        cboSource1.SelectedIndex = A.GetObjectIdx_Like("T*", cboSource1)
        cboSource2.SelectedIndex = -1
        cboSource3.SelectedIndex = A.GetObjectIdx_Like("N*", cboSource3)
        cboSource6.SelectedIndex = -1
    End Sub

    Public Sub FillGrid(ByVal strVarTP As String, ByVal RowIdx As Integer)
        ' The grid array always has at least one row of five cells. With src.n = 3 it becomes
        ' Grid2D(2, 4); with src.n = 0 a single row stays, and its first cell marks the grid as
        ' empty.
        ReDim Grid2D(0, 4)
        If src.n > 0 Then ReDim Grid2D(src.n - 1, 4)
        ' FillGridArray must fill Grid2D before CreateColumns and FillRows read it, because both
        ' depend on its contents and bounds.
        FillGridArray(strVarTP, Grid2D)
        CreateColumns(strVarTP)
        FillRows()
        DBGrid_Resize(strVarTP)
        DBGrid_Desc(strVarTP)
        DBGrid_Prop(Grid2D)
        dbgSource.Refresh()

        ' Reselection is skipped when the grid is empty, when RowIdx is outside 0 to the upper
        ' bound, or when that row has no key. For example, with src.n = 3, RowIdx 3 exceeds the
        ' bound of 2 and nothing is selected.
        If String.IsNullOrEmpty(Grid2D(0, 0)) Then Exit Sub
        If RowIdx < 0 Then Exit Sub
        If RowIdx > Grid2D.GetUpperBound(0) Then Exit Sub
        If String.IsNullOrEmpty(Grid2D(RowIdx, 0)) Then Exit Sub
        ' Any failure to select the cell is swallowed, so the grid is still shown even with no row
        ' highlighted.
        Try
            dbgSource.Rows(RowIdx).Cells(0).Selected = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the grid's columns for a type code. The database and historian types get an ID
    ''' column plus C1 to C4, which matches the five cells per row of Grid2D. The four file types
    ''' get ID plus C1. Any other code gets no columns.
    ''' </summary>
    Public Sub CreateColumns(ByVal strVarTP As String)
        With dbgSource
            .Rows.Clear()
            .Columns.Clear()
            Select Case strVarTP
            Case "ORA", "SQL", "INS", "PIS", "PHD", "OPC", "IP21", "LIMS", "OPH", "MSQL"
                .Columns.Add(GetTextColumn("ID", Msg(781, -1), ""))
                .Columns.Add(GetTextColumn("C1", "C1", ""))
                .Columns.Add(GetTextColumn("C2", "C2", ""))
                .Columns.Add(GetTextColumn("C3", "C3", ""))
                .Columns.Add(GetTextColumn("C4", "C4", ""))
            Case "MDB", "XLS", "DBF", "TXT"
                .Columns.Add(GetTextColumn("ID", Msg(781, -1), ""))
                .Columns.Add(GetTextColumn("C1", "C1", ""))
            End Select
            ' Full-row, single selection means selecting cell 0 in FillGrid highlights exactly one
            ' whole row.
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .RowHeadersVisible = False
            .BackgroundColor = BackColor
        End With
    End Sub

    Public Sub FillRows()
        dbgSource.Rows.Clear()
        ' A first row with an empty key is the placeholder from FillGrid's minimum size, so the
        ' grid is left with no rows.
        If Not A.IsArrayOK(Grid2D) Then Exit Sub
        If String.IsNullOrEmpty(Grid2D(0, 0)) Then Exit Sub

        ' Adds one grid row for each row of Grid2D, copying every cell of that row into the
        ' matching cell by position.
        For i As Integer = 0 To Grid2D.GetUpperBound(0)
            Dim RowNo As Integer = dbgSource.Rows.Add()
            With dbgSource.Rows(RowNo)
                For j As Integer = 0 To Grid2D.GetUpperBound(1)
                    .Cells(j).Value = Grid2D(i, j)
                Next
            End With
        Next
        dbgSource.ScrollBars = ScrollBars.Vertical
    End Sub


End Class
End Namespace
