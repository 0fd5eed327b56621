Option Strict Off
Option Explicit On

Namespace Torlafen.Net
''' <summary>
''' Every function here returns the text of one SQL statement and runs nothing itself, so executing
''' the string is left to the caller. Text values are wrapped in single quotes after passing through
''' EscapeSqlText. Integer and double arguments are joined straight into the text, and so are table
''' names, column lists and the value arrays.
''' </summary>
Module M29_SQL
    '--------- M29_SQL -----------------------------  ver. 9.1.7  10-07-2025  -----

    '============ M29_SQL.GetColSizeSQL ======================================== 11-06-2018 
    Function GetColSizeSQL(strConnectType As String, strTab As String, strCol As String, Optional IdxS As Integer = 0) As String
        '----------------------------------------------------- vrsi 5.1.3 + 11.5.0
        GetColSizeSQL = ""
        ' The dialect is chosen by the exact string in strConnectType. "ORA" measures with
        ' length(), "SQL" with datalength() on bracketed names (a byte count, not a character
        ' count), and "MDB" with len(). "DBF" does not ask for a maximum at all; it returns the
        ' column from the first row, so the caller has to judge the size from that value. Listed
        ' types without a query call ErrBeep and return "". An unlisted string also returns "",
        ' but with no beep.
        Select Case strConnectType
            Case "ORA"
                ' The table is qualified with src.SRV(IdxS) and a dot. IdxS defaults to 0, so a
                ' call without it takes the qualifier from entry 0. For example, SRV(0)="S",
                ' strTab="T" and strCol="V" give "SELECT max(length(V)) FROM S.T ".
                GetColSizeSQL = "SELECT max(length(" & strCol & ")) FROM " & src.SRV(IdxS) & "." & strTab & " "
            Case "SQL"
                ' For example, ("SQL","T1","NAME") yields "SELECT max(datalength([NAME])) FROM
                ' [T1] ", with the trailing space that every branch leaves.
                GetColSizeSQL = "SELECT max(datalength([" & strCol & "])) FROM [" & strTab & "] "
            Case "MDB"
                GetColSizeSQL = "SELECT max(len([" & strCol & "])) FROM [" & strTab & "] "
            Case "XLS"
                ' The "XLS" branch and every branch after it, down to "MSQL", only call ErrBeep.
                ' The function result keeps the "" set before the Select Case.
                Call ErrBeep()
            Case "DBF"
                GetColSizeSQL = "SELECT TOP 1 [" & strCol & "] FROM [" & strTab & "] "
            Case "TXT"
                Call ErrBeep()
            Case "INS"
                Call ErrBeep()
            Case "PIS"
                Call ErrBeep()
            Case "PHD"
                Call ErrBeep()
            Case "OPC"
                Call ErrBeep()
            Case "IP21"
                Call ErrBeep()
            Case "LIMS"
                Call ErrBeep()
            Case "OPH"
                Call ErrBeep()
            Case "MSQL"
                Call ErrBeep()
        End Select
    End Function

    '============ M29_SQL.GetTrgColSizeSQL ======================================== 11-06-2018 
    Function GetTrgColSizeSQL(IdxS As Integer, IdxT As Integer, strTab As String, strCol As String) As String
        '------------------------------------------------------------- vrsi 2.7.0 + 11.5.0
        Dim strSrcTab As String = ""
        ' The result starts empty so that target types without a query return "". The branch is
        ' picked from the integer TRG.TRG(IdxT), not from a type string as in GetColSizeSQL; the
        ' trailing comments name the constant each number stands for. Each branch that builds SQL
        ' fetches at most one row of the column, never a maximum.
        GetTrgColSizeSQL = ""
        Select Case TRG.TRG(IdxT)
            Case 1 'TRG.CONNECT_TYPE_ORA
                ' This type has no TOP keyword, so the plain select is wrapped as a subquery and
                ' cut to one row with ROWNUM<=1. The table is qualified with src.SRV(IdxS) even
                ' though the branch was chosen from the target list. For example, strCol "V",
                ' strTab "T" and SRV "S" give "SELECT V FROM (SELECT V FROM S.T ) WHERE ROWNUM<=1
                ' ".
                strSrcTab = "SELECT " & strCol & " FROM " & src.SRV(IdxS) & "." & strTab & " "
                GetTrgColSizeSQL = "SELECT " & strCol & " FROM (" & strSrcTab & ") WHERE ROWNUM<=1 "
            Case 2 'TRG.CONNECT_TYPE_SQL
                ' Types 2, 3 and 5 build identical text, "SELECT TOP 1 [col] FROM [tab] ". Only
                ' the executing connection differs.
                GetTrgColSizeSQL = "SELECT TOP 1 [" & strCol & "] FROM [" & strTab & "] "
            Case 3 'TRG.CONNECT_TYPE_MDB
                GetTrgColSizeSQL = "SELECT TOP 1 [" & strCol & "] FROM [" & strTab & "] "
            Case 4 'TRG.CONNECT_TYPE_XLS
                ' Type 4 and types 6 through 14 produce no query: they call ErrBeep and leave "".
                ' A number outside 1 to 14 also gives "", without a beep.
                Call ErrBeep()
            Case 5 'TRG.CONNECT_TYPE_DBF
                GetTrgColSizeSQL = "SELECT TOP 1 [" & strCol & "] FROM [" & strTab & "] "
            Case 6 'TRG.CONNECT_TYPE_TXT
                Call ErrBeep()
            Case 7 'TRG.CONNECT_TYPE_INS
                Call ErrBeep()
            Case 8 'TRG.CONNECT_TYPE_PIS
                Call ErrBeep()
            Case 9 'TRG.CONNECT_TYPE_PHD
                Call ErrBeep()
            Case 10 'TRG.CONNECT_TYPE_OPC
                Call ErrBeep()
            Case 11 'TRG.CONNECT_TYPE_IP21
                Call ErrBeep()
            Case 12 'TRG.CONNECT_TYPE_LIMS
                Call ErrBeep()
            Case 13 'TRG.CONNECT_TYPE_OPH
                Call ErrBeep()
            Case 14 'TRG.CONNECT_TYPE_MSQL
                Call ErrBeep()
        End Select
    End Function

    '============ M29_SQL.GetDeleteVariCompSQL =================================  7.4.4  15-01-2019 
    Function GetDeleteVariCompSQL(QTP As String, CID As Integer) As String
        '----------------------------------------------------- vrsi 12.9.0 + 2.1.0
        GetDeleteVariCompSQL = "DELETE FROM VARIANTS2 WHERE QTP='" & EscapeSqlText(QTP) & "' AND CID=" & CID & " "
    End Function

    '============ M29_SQL.GetDeleteVariVarSQL =================================  7.4.4  15-01-2019 
    Function GetDeleteVariVarSQL(QTP As String, QID As Integer) As String
        '----------------------------------------------------- vrsi 12.9.0 + 2.1.0
        Dim strSQL As String
        ' QTP values "MF", "M" and "HF" share one group, and the delete also takes rows stored as
        ' 'C' for the same QID. "N" is mapped to rows stored with QTP 'RE'. Any other QTP is
        ' matched literally. GetUpdateVariVarSQL uses the same grouping to shift the QID values
        ' above the removed one. For example, ("HF",3) gives "DELETE FROM VARIANTS2 WHERE QTP IN
        ' ('MF','M','HF','C') AND QID=3 ".
        Select Case QTP
            Case "MF", "M", "HF"
                strSQL = "DELETE FROM VARIANTS2 WHERE QTP IN ('MF','M','HF','C') AND QID=" & QID & " "
            Case "N"
                strSQL = "DELETE FROM VARIANTS2 WHERE QTP='RE' AND QID=" & QID & " "
            Case Else
                strSQL = "DELETE FROM VARIANTS2 WHERE QTP='" & EscapeSqlText(QTP) & "' AND QID=" & QID & " "
        End Select
        ' The Select Case comparison is case-sensitive under VB's default binary string compare.
        ' So "m" or "n" falls to Case Else and is matched literally instead of being grouped or
        ' mapped.
        GetDeleteVariVarSQL = strSQL
    End Function

    '============ M29_SQL.GetDeleteVari2_SQL =================================  7.4.4  15-01-2019 
    Function GetDeleteVariVar2_SQL(VID As Integer, QTP As String, QID As Integer, CID As Integer, strTab As String) As String
        '----------------------------------------------------- vrsi 12.8.4
        Dim strSQL As String
        ' For any QTP other than "C", rows are matched by VID, QTP and QID, and CID is ignored.
        ' For "C", CID is added, so only one component entry of that QID goes. strTab is used as
        ' given. For example, (2,"C",4,1,"H") gives "DELETE FROM H WHERE VID=2 AND QTP='C' AND
        ' QID=4 AND CID=1 ".
        If QTP <> "C" Then
            strSQL = "DELETE FROM " & strTab & " WHERE VID=" & VID & " AND QTP='" & EscapeSqlText(QTP) & "' AND QID=" & QID & " "
        Else
            strSQL = "DELETE FROM " & strTab & " WHERE VID=" & VID & " AND QTP='C' AND QID=" & QID & " AND CID=" & CID & " "
        End If
        GetDeleteVariVar2_SQL = strSQL
    End Function

    '============ M29_SQL.GetUpdateVariCompSQL =================================  7.4.4  18-01-2019 
    Function GetUpdateVariCompSQL(QTP As String, CID As Integer) As String
        '----------------------------------------------------- vrsi 7.5.4 + 10.4.2
        GetUpdateVariCompSQL = "UPDATE VARIANTS2 SET CID=CID-1 WHERE QTP='" & EscapeSqlText(QTP) & "' AND CID>" & CID & " "
    End Function

    '============ M29_SQL.GetUpdateVariVarSQL =================================  7.4.4  18-01-2019 
    Function GetUpdateVariVarSQL(QTP As String, QID As Integer) As String
        '----------------------------------------------------- vrsi 7.5.4 + 10.4.2
        Dim strSQL As String
        ' The QTP grouping matches GetDeleteVariVarSQL. The strict ">" leaves the row at QID
        ' itself untouched and lowers each higher QID in the group by one. For example, if the row
        ' at QID 3 has been deleted and rows 4 and 5 remain, this statement makes them 3 and 4, so
        ' the numbering has no gap.
        Select Case QTP
            Case "MF", "M", "HF"
                strSQL = "UPDATE VARIANTS2 SET QID=QID-1 WHERE QTP IN ('MF','M','HF','C') AND QID>" & QID & " "
            Case "N"
                strSQL = "UPDATE VARIANTS2 SET QID=QID-1 WHERE QTP='RE' AND QID>" & QID & " "
            Case Else
                strSQL = "UPDATE VARIANTS2 SET QID=QID-1 WHERE QTP='" & EscapeSqlText(QTP) & "' AND QID>" & QID & " "
        End Select
        GetUpdateVariVarSQL = strSQL
    End Function

    '============ M29_SQL.GetUpdateHistVariants_SQL =================================  7.4.4  18-01-2019 
    Function GetUpdateHistVariants_SQL(VID As Integer, strTab As String) As String
        '----------------------------------------------------- vrsi 7.4.4
        GetUpdateHistVariants_SQL = "UPDATE " & strTab & " SET VID=VID-1 WHERE VID>" & VID & " "
    End Function

    '============ M29_SQL.GetInsertVari_SQL =================================  7.4.4  18-01-2019 
    Function GetInsertVari_SQL(VID As Integer, VDesc As String, VParam As Integer) As String
        '----------------------------------------------------- vrsi 7.4.4
        Dim strVCols As String
        ' The values are written as VID, quoted description, VParam. They line up with the column
        ' list only if GetVariCols names three columns in that order.
        Dim strVVals As String
        strVCols = GetVariCols()
        ' The trailing & "" adds nothing. VID and VParam become text through implicit conversion,
        ' so (1,"Base",0) gives "1,'Base',0".
        strVVals = VID & ",'" & EscapeSqlText(VDesc) & "'," & VParam & ""
        GetInsertVari_SQL = "INSERT INTO VARIANTS (" & strVCols & ") VALUES(" & strVVals & ")"
    End Function

    '============ M29_SQL.GetUpdateVari_SQL =================================  7.4.4  18-01-2019 
    Function GetUpdateVari_SQL(VID As Integer, VDesc As String, VParam As Integer) As String
        '-----------------------------------------------------vrsi 7.4.4
        GetUpdateVari_SQL = "UPDATE VARIANTS "
        ' VID appears in both SET and WHERE with the same value, so the key never changes; in
        ' effect only VDESC and VPARAM are rewritten. For example, (2,"New",5) gives "UPDATE
        ' VARIANTS SET VID=2,VDESC='New',VPARAM=5 WHERE VID=2 ".
        GetUpdateVari_SQL = GetUpdateVari_SQL & "SET VID=" & VID & ",VDESC='" & EscapeSqlText(VDesc) & "',VPARAM=" & VParam & " "
        GetUpdateVari_SQL = GetUpdateVari_SQL & "WHERE VID=" & VID & " "
    End Function

    '============ M29_SQL.GetInsertVari2_SQL =================================  9.1.7  10-07-2025 
    Function GetInsertVari2_SQL(VID As Integer, QTP As String, QID As Integer, QNM As String, CID As Integer,
                                     CNM As String, QUT As String, MTp As String, MVal As String, MErr As String, VVal As String) As String
        '----------------------------------------------------- vrsi 9.1.7
        Dim strSQL As String
        Dim strVCols As String
        Dim strVVals As String
        Dim Vmval As String
        Dim Vmerr As String
        Dim VVval As String
        ' The eleven values below follow the order VID, QTP, QID, QNM, CID, CNM, QUT, MTP, MVAL,
        ' MERR, VVAL. That order has to match the column list from GetVari2Cols.
        strVCols = GetVari2Cols()
        ' MVal, MErr and VVal are trimmed and then placed in the text without quotes. They must
        ' therefore already be numeric literals or end up as the word null.
        Vmval = Trim(MVal)
        VVval = Trim(VVal)
        Vmerr = Trim(MErr)
        ' MERR is kept only when MTp is exactly "M", and MTp "N" also empties VVAL. The blank
        ' checks that follow turn any remaining empty value into null. For example, MTp "N", MVal
        ' " 5 ", MErr "0.1" and VVal "7" end as 5, null, null.
        If MTp <> "M" Then Vmerr = "null"
        If MTp = "N" Then VVval = "null"
        If Vmval = "" Then Vmval = "null"
        If Vmerr = "" Then Vmerr = "null"
        If VVval = "" Then VVval = "null"
        ' Only the text fields go through EscapeSqlText; the three measured values are inserted
        ' raw, after the null rules above.
        strVVals = VID & ",'" & EscapeSqlText(QTP) & "'," & QID & ",'" & EscapeSqlText(QNM) & "'," & CID & ",'" & EscapeSqlText(CNM) & "','" & EscapeSqlText(QUT) & "','" & EscapeSqlText(MTp) & "'," & Vmval & "," & Vmerr & "," & VVval & ""
        strSQL = "INSERT INTO VARIANTS2 (" & strVCols & ") VALUES(" & strVVals & ")"
        GetInsertVari2_SQL = strSQL
    End Function

    '============ M29_SQL.GetUpdateVari2_SQL =================================  9.1.7  10-07-2025 
    Function GetUpdateVari2_SQL(VID As Integer, QTP As String, QID As Integer, QNM As String, CID As Integer,
                                     CNM As String, QUT As String, MTp As String, MVal As String, MErr As String, VVal As String) As String
        '----------------------------------------------------- vrsi 9.1.7
        Dim strSQL As String, strUpd As String, strWhere As String, strSet As String
        Dim Vmval As String
        Dim Vmerr As String
        Dim VVval As String
        ' The trimming and null rules repeat those of GetInsertVari2_SQL line for line. Both
        ' builders therefore store the same values for the same input.
        Vmval = Trim(MVal)
        VVval = Trim(VVal)
        Vmerr = Trim(MErr)
        If MTp <> "M" Then Vmerr = "null"
        If MTp = "N" Then VVval = "null"
        If Vmval = "" Then Vmval = "null"
        If Vmerr = "" Then Vmerr = "null"
        If VVval = "" Then VVval = "null"
        '-----------------------------------------------
        strUpd = "UPDATE VARIANTS2 "
        ' SET lists the columns by name, so here VVAL coming before MERR does not matter, although
        ' the insert uses a different order. The key columns VID, QTP, QID and CID are written
        ' with the same values the WHERE clause matches, so an update never moves a row to another
        ' key.
        strSet = "SET VID=" & VID & ",QTP='" & EscapeSqlText(QTP) & "',QID=" & CStr(QID) & ",QNM='" & EscapeSqlText(QNM) & "',CID=" & CStr(CID) & ",CNM='" & EscapeSqlText(CNM) & "',QUT='" & EscapeSqlText(QUT) & "',MTP='" & EscapeSqlText(MTp) & "',MVAL=" & Vmval & ",VVAL=" & VVval & ",MERR=" & Vmerr & " "
        ' The row is identified by the four columns VID, QTP, QID and CID together.
        strWhere = "WHERE VID=" & VID & " AND QTP='" & EscapeSqlText(QTP) & "' AND QID=" & QID & " AND CID=" & CID & " "
        strSQL = strUpd & strSet & strWhere
        GetUpdateVari2_SQL = strSQL
        '-----------------------------------------------
    End Function

    '------------  M29_SQL.GetSourceSQL -------------------------------  ver. 2.9  23-01-2017  -------------------------
    Function GetSourceSQL(SrcIdx As Integer, strCols As String) As String
        '------------------------------------------------------------------- vrsi 2.7.0
        If Trim(strCols) = "" Then strCols = GetAllSourceCols()
        ' A blank or space-only strCols is replaced by the full list from GetAllSourceCols. For
        ' example, GetSourceSQL(0,"") gives "SELECT ID,CNN,...,STAMP FROM SOURCES ORDER BY ID ".
        GetSourceSQL = "SELECT " & strCols & " FROM SOURCES "
        ' An SrcIdx of zero or below returns every row. A positive value filters on the SRC
        ' column, so (2,"ID") gives "SELECT ID FROM SOURCES WHERE SRC=2 ORDER BY ID ".
        If SrcIdx > 0 Then
            'PRINT record
            GetSourceSQL = GetSourceSQL & "WHERE SRC=" & SrcIdx & " "
        End If
        GetSourceSQL = GetSourceSQL & "ORDER BY ID "
    End Function

    '------------  M29_SQL.GetTargetSQL ----------------------------------  ver. 1.1  23-01-2017  --------------------
    Function GetTargetSQL(strCols As String) As String
        '--------------------------------------------------------------vrsi 2.4.2
        strCols = strCols.Trim
        ' A blank strCols selects the listing form. It joins SOURCES B to TARGETS A on ID and
        ' returns A.ID, SRC renamed TRG, FMT, BASIS and B.VTAB, followed by the fixed column list.
        ' A non-blank strCols reads TARGETS alone, ordered by ID.
        If strCols = "" Then
            'listing
            strCols = "A.VTAB,B.VCOL,MF,C,HF,M,T,P,X,EPS,A,HTC,Q,RE,QMIN,DELIM,PREF,MSRD,CALC,ERR,DELIM2,PREF2,CSV "
            ' The fixed list starts with A.VTAB and B.VCOL, so the listing returns both tables'
            ' VTAB. The remaining names are unqualified, so each must exist in only one of the two
            ' joined tables.
            GetTargetSQL = "SELECT A.ID,SRC as TRG,FMT,BASIS,B.VTAB," & strCols & " FROM SOURCES B, TARGETS A WHERE B.ID=A.ID ORDER BY A.ID "
        Else
            GetTargetSQL = "SELECT " & strCols & " FROM TARGETS ORDER BY ID "
        End If
    End Function

    '============ M29_SQL.GetDeleteSourceSQL ================================= 7.4.4  23-01-2017 
    Function GetDeleteSourceSQL(strID As String) As String
        '----------------------------------------------------- vrsi 7.4.4
        GetDeleteSourceSQL = "DELETE FROM SOURCES WHERE ID='" & EscapeSqlText(strID) & "' "
    End Function

    '============ M29_SQL.GetDeleteTargetSQL ================================= 7.4.4  15-01-2019 
    Function GetDeleteTargetSQL(strID As String) As String
        '----------------------------------------------------- vrsi 7.4.4
        GetDeleteTargetSQL = "DELETE FROM TARGETS WHERE ID='" & EscapeSqlText(strID) & "' "
    End Function

    '============ M29_SQL.GetInsertSourceSQL ================================= 7.4.4  23-01-2017 
    Function GetInsertSourceSQL(ItemIdx As Integer) As String
        '----------------------------------------------------- vrsi 2.7.8
        Dim IDX As Integer
        ' IDX is simply ItemIdx, and it indexes every src array. All of them must hold an entry at
        ' that position.
        Dim strSCols As String, strSVals As String
        IDX = ItemIdx
        ' The values follow the column order of GetAllSourceCols: 23 quoted text fields from ID to
        ' QTP, then SRC, FMT, BASIS and STAMP as unquoted numbers.
        strSCols = GetAllSourceCols()
        ' src.PSW(IDX) is not stored as it stands. It first goes through GetCodedBF with the "E"
        ' argument, and that result is escaped and stored. The four numeric fields are turned into
        ' text with ToString and trimmed.
        strSVals = "'" & EscapeSqlText(src.ID(IDX)) & "','" & EscapeSqlText(src.Cnn(IDX)) & "','" & EscapeSqlText(src.USR(IDX)) & "','" & EscapeSqlText(src.SRV(IDX)) & "','" & EscapeSqlText(GetCodedBF("http://www.vendor.example", src.PSW(IDX), "E")) & "','" & EscapeSqlText(src.VTAB(IDX)) & "','" & EscapeSqlText(src.TCOL(IDX)) & "','" & EscapeSqlText(src.DCOL(IDX)) & "','" & EscapeSqlText(src.VCOL(IDX)) & "','" & EscapeSqlText(src.UKCOL(IDX)) & "','" & EscapeSqlText(src.QCOL(IDX)) & "','" & EscapeSqlText(src.QVAL(IDX)) & "','" & EscapeSqlText(src.TTAB(IDX)) & "','" & EscapeSqlText(src.TCOLT(IDX)) & "','" & EscapeSqlText(src.UKCOLT(IDX)) & "','" & EscapeSqlText(src.UCOLT(IDX)) & "','" & EscapeSqlText(src.UTAB(IDX)) & "','" & EscapeSqlText(src.UKCOLU(IDX)) & "','" & EscapeSqlText(src.UCOLU(IDX)) & "','" & EscapeSqlText(src.TTP(IDX)) & "','" & EscapeSqlText(src.DTP(IDX)) & "','" & EscapeSqlText(src.VTP(IDX)) & "','" & EscapeSqlText(src.QTP(IDX)) & "'," & Trim(src.src(IDX).ToString) & "," & Trim(src.FMT(IDX).ToString) & "," & Trim(src.BASIS(IDX).ToString) & "," & Trim(src.STAMP(IDX).ToString) & " "
        GetInsertSourceSQL = "INSERT INTO SOURCES (" & strSCols & ") VALUES(" & strSVals & ")"
    End Function

    '============ M29_SQL.GetUpdateSourceSQL ================================= 7.4.4  23-01-2017 
    Function GetUpdateSourceSQL(ItemIdx As Integer, strID As String) As String
        '----------------------------------------------------- vrsi 7.4.4
        Dim IDX As Integer
        ' The same column set and the same GetCodedBF treatment of PSW as in GetInsertSourceSQL
        ' apply. The difference is that each value is named in SET.
        Dim strUpd As String, strSet As String, strWhere As String
        IDX = ItemIdx
        ' A blank strID means the row is found by the current src.ID(IDX). Passing the old ID
        ' instead renames the record, because SET writes the new src.ID while WHERE looks for
        ' strID. For example, strID "OLD" and src.ID "NEW" give "SET ID='NEW',... WHERE ID='OLD'
        ' ".
        If Trim(strID) = "" Then strID = src.ID(IDX)
        '-----------------------------------------------
        strUpd = "UPDATE SOURCES "
        strSet = "SET ID='" & EscapeSqlText(src.ID(IDX)) & "',CNN='" & EscapeSqlText(src.Cnn(IDX)) & "',USR='" & EscapeSqlText(src.USR(IDX)) & "',SRV='" & EscapeSqlText(src.SRV(IDX)) & "',PSW='" & EscapeSqlText(GetCodedBF("http://www.vendor.example", src.PSW(IDX), "E")) & "',VTAB='" & EscapeSqlText(src.VTAB(IDX)) & "',TCOL='" & EscapeSqlText(src.TCOL(IDX)) & "',DCOL='" & EscapeSqlText(src.DCOL(IDX)) & "',VCOL='" & EscapeSqlText(src.VCOL(IDX)) & "',UKCOL='" & EscapeSqlText(src.UKCOL(IDX)) & "',QCOL='" & EscapeSqlText(src.QCOL(IDX)) & "',QVAL='" & EscapeSqlText(src.QVAL(IDX)) & "',TTAB='" & EscapeSqlText(src.TTAB(IDX)) & "',TCOLT='" & EscapeSqlText(src.TCOLT(IDX)) & "',UKCOLT='" & EscapeSqlText(src.UKCOLT(IDX)) & "',UCOLT='" & EscapeSqlText(src.UCOLT(IDX)) & "',UTAB='" & EscapeSqlText(src.UTAB(IDX)) & "',UKCOLU='" & EscapeSqlText(src.UKCOLU(IDX)) & "',UCOLU='" & EscapeSqlText(src.UCOLU(IDX)) & "',TTP='" & EscapeSqlText(src.TTP(IDX)) & "',DTP='" & EscapeSqlText(src.DTP(IDX)) & "',VTP='" & EscapeSqlText(src.VTP(IDX)) & "',QTP='" & EscapeSqlText(src.QTP(IDX)) & "',SRC=" & Trim(src.src(IDX).ToString) & ",FMT=" & Trim(src.FMT(IDX).ToString) & ",BASIS=" & Trim(src.BASIS(IDX).ToString) & ",STAMP=" & Trim(src.STAMP(IDX).ToString) & " "
        strWhere = "WHERE ID='" & EscapeSqlText(strID) & "' "
        '-----------------------------------------------
        GetUpdateSourceSQL = strUpd & strSet & strWhere
    End Function

    '============ M29_SQL.GetInsertTargetSQL ================================= 7.4.4  23-01-2017 
    Function GetInsertTargetSQL(ItemIdx As Integer) As String
        '----------------------------------------------------- vrsi 7.4.4
        Dim IDX As Integer
        ' The values follow GetAllTargetCols: 23 fields, of which only PREF and PREF2 are
        ' unquoted. Note that TRG.AbsErr feeds the ERR column.
        Dim strTCols As String, strTVals As String
        IDX = ItemIdx
        strTCols = GetAllTargetCols()
        ' PREF and PREF2 go into the text raw, without escaping. They must convert to a valid
        ' numeric literal.
        strTVals = "'" & EscapeSqlText(TRG.ID(IDX)) & "','" & EscapeSqlText(TRG.VTAB(IDX)) & "','" & EscapeSqlText(TRG.MF(IDX)) & "','" & EscapeSqlText(TRG.C(IDX)) & "','" & EscapeSqlText(TRG.HF(IDX)) & "','" & EscapeSqlText(TRG.M(IDX)) & "','" & EscapeSqlText(TRG.T(IDX)) & "','" & EscapeSqlText(TRG.P(IDX)) & "','" & EscapeSqlText(TRG.X(IDX)) & "','" & EscapeSqlText(TRG.Eps(IDX)) & "','" & EscapeSqlText(TRG.A(IDX)) & "','" & EscapeSqlText(TRG.HTC(IDX)) & "','" & EscapeSqlText(TRG.Q(IDX)) & "','" & EscapeSqlText(TRG.Re(IDX)) & "','" & EscapeSqlText(TRG.QMIN(IDX)) & "','" & EscapeSqlText(TRG.Delim(IDX)) & "'," & TRG.PREF(IDX) & ",'" & EscapeSqlText(TRG.Msrd(IDX)) & "','" & EscapeSqlText(TRG.CALC(IDX)) & "','" & EscapeSqlText(TRG.AbsErr(IDX)) & "','" & EscapeSqlText(TRG.DELIM2(IDX)) & "'," & TRG.PREF2(IDX) & ",'" & EscapeSqlText(TRG.CSV(IDX)) & "' "
        GetInsertTargetSQL = "INSERT INTO TARGETS (" & strTCols & ") VALUES(" & strTVals & ")"
    End Function

    '============ M29_SQL.GetRenameTargetSQL ================================= 9.1.7  10-07-2025 
    Function GetRenameTargetSQL(strOldID As String, strNewID As String) As String
        '-------------------------------------------------------------------------- vrsi 9.1.7
        Dim strUpd As String, strSet As String, strWhere As String
        '---------------------------------------------------------------------- vrsi 7.4.4
        strUpd = "UPDATE TARGETS "
        ' Only ID changes, and every TARGETS row with the old ID gets the new one. For example,
        ' ("A","B") gives "UPDATE TARGETS SET ID='B' WHERE ID='A' ".
        strSet = "SET ID='" & EscapeSqlText(strNewID) & "' "
        strWhere = "WHERE ID='" & EscapeSqlText(strOldID) & "' "
        GetRenameTargetSQL = strUpd & strSet & strWhere
    End Function

    '============ M29_SQL.GetUpdateTargetSQL ================================= 7.4.4  15-01-2019 
    Function GetUpdateTargetSQL(ItemIdx As Integer, strID As String) As String
        '----------------------------------------------------- vrsi 7.4.4
        Dim IDX As Integer
        Dim strUpd As String, strSet As String, strWhere As String
        IDX = ItemIdx
        ' As in GetUpdateSourceSQL, a blank strID falls back to TRG.ID(IDX). A non-blank old ID
        ' lets SET give the row a new ID.
        If Trim(strID) = "" Then strID = TRG.ID(IDX)
        '----------------------------------------------------- vrsi 7.4.4
        strUpd = "UPDATE TARGETS "
        ' All 23 target columns are rewritten by name. PREF and PREF2 are unquoted, and ERR takes
        ' TRG.AbsErr, matching GetInsertTargetSQL.
        strSet = "SET ID='" & EscapeSqlText(TRG.ID(IDX)) & "',VTAB='" & EscapeSqlText(TRG.VTAB(IDX)) & "',MF='" & EscapeSqlText(TRG.MF(IDX)) & "',C='" & EscapeSqlText(TRG.C(IDX)) & "',HF='" & EscapeSqlText(TRG.HF(IDX)) & "',M='" & EscapeSqlText(TRG.M(IDX)) & "',T='" & EscapeSqlText(TRG.T(IDX)) & "',P='" & EscapeSqlText(TRG.P(IDX)) & "',X='" & EscapeSqlText(TRG.X(IDX)) & "',EPS='" & EscapeSqlText(TRG.Eps(IDX)) & "',A='" & EscapeSqlText(TRG.A(IDX)) & "',HTC='" & EscapeSqlText(TRG.HTC(IDX)) & "',Q='" & EscapeSqlText(TRG.Q(IDX)) & "',RE='" & EscapeSqlText(TRG.Re(IDX)) & "',QMIN='" & EscapeSqlText(TRG.QMIN(IDX)) & "',DELIM='" & EscapeSqlText(TRG.Delim(IDX)) & "',PREF=" & TRG.PREF(IDX) & ",MSRD='" & EscapeSqlText(TRG.Msrd(IDX)) & "',CALC='" & EscapeSqlText(TRG.CALC(IDX)) & "',ERR='" & EscapeSqlText(TRG.AbsErr(IDX)) & "',DELIM2='" & EscapeSqlText(TRG.DELIM2(IDX)) & "',PREF2=" & TRG.PREF2(IDX) & ", CSV='" & EscapeSqlText(TRG.CSV(IDX)) & "' "
        strWhere = "WHERE ID='" & EscapeSqlText(strID) & "' "        '---------------------------------------------------------------------- vrsi 7.4.4
        GetUpdateTargetSQL = strUpd & strSet & strWhere
    End Function

    '------------  M29_SQL.GetStrapUnits_SQL --------------------------  ver. 11.3.6  09-06-2021  ----------------------
    Function GetStrapUnits_SQL(StrapID As String, strTab As String, strCols As String) As String
        '-------------------------------------------------------- vrsi 9.9.2
        If strCols = "" Then strCols = "XUNIT,YUNIT"
        ' The default applies only when strCols is exactly "", since nothing is trimmed here. For
        ' example, ("T1","STRAPS","") gives "SELECT XUNIT,YUNIT FROM STRAPS WHERE ID = 'T1' ".
        GetStrapUnits_SQL = "SELECT " & strCols & " FROM " & strTab & " WHERE ID = '" & EscapeSqlText(StrapID) & "' "
    End Function

    '------------  M29_SQL.GetStrapTables_SQL -------------------------- ver. 11.3.6  ------------------------
    Function GetStrapTables_SQL(strTab As String, strCols As String) As String
        '-------------------------------------------------------- vrsi 9.9.2
        If strCols = "" Then strCols = "*"
        ' An empty strCols selects every column, and the rows come back ordered by ID.
        GetStrapTables_SQL = "SELECT " & strCols & " FROM " & strTab & " ORDER BY ID "
    End Function

    '------------  M29_SQL.GetStrapValues_SQL -------------------------- ver. 11.3.6  ------------------------
    Function GetStrapValues_SQL(strID As String, strTab2 As String, strCols As String) As String
        '-------------------------------------------------------- vrsi 9.9.2
        If strCols = "" Then strCols = "XVAL,YVAL"
        ' The points of one ID come back in ascending XVAL order.
        GetStrapValues_SQL = "SELECT " & strCols & " FROM " & strTab2 & " WHERE ID='" & EscapeSqlText(strID) & "' ORDER BY XVAL "
    End Function

    '------------  M29_SQL.GetStrapValues2_SQL ------------------------- ver. 11.3.6  -------------------------
    Function GetStrapValues2_SQL(strID As String, strTab2 As String, strCols As String, dblXVal As Double) As String
        '------------------------------------------------------------------- vrsi 10.4.0
        Dim dblTrapXval As String
        ' The default column pair is XVAL,YVAL, the same as in the other point queries.
        If strCols = "" Then strCols = "XVAL,YVAL"
        ' Str formats the double with a period as decimal separator and puts a leading space
        ' before non-negative numbers, which Trim removes. For example, 12.5 becomes "12.5".
        dblTrapXval = Trim(Str(dblXVal))
        ' The first part asks for up to two points with XVAL at or below the given value. The
        ' second part asks for up to two points strictly above it. A point exactly at dblXVal
        ' therefore belongs only to the lower part.
        GetStrapValues2_SQL = "SELECT TOP 2 " & strCols & " FROM " & strTab2 & " WHERE ID='" & EscapeSqlText(strID) & "' AND XVAL<=" & dblTrapXval & " ORDER BY XVAL desc "
        ' UNION rather than UNION ALL drops rows that are identical in the selected columns. So
        ' the result holds at most four rows around dblXVal.
        GetStrapValues2_SQL = GetStrapValues2_SQL & "UNION SELECT TOP 2 " & strCols & " FROM " & strTab2 & " WHERE ID='" & EscapeSqlText(strID) & "' AND XVAL>" & dblTrapXval & " ORDER BY XVAL asc "
    End Function

    '------------  M29_SQL.GetStrapPrevVal_SQL ------------------------- ver. 11.3.6  24-06-2021
    Function GetStrapPrevVal_SQL(strStrpID As String, strTab2 As String, strCols As String, dblXVal As Double) As String
        '------------------------------------------------------------------- vrsi 9.9.2 + 11.3.6
        Dim dblStrapXval As String
        If strCols = "" Then strCols = "XVAL,YVAL"
        ' The numeric text is built as in GetStrapValues2_SQL: Str, then Trim, with a period as
        ' decimal separator.
        dblStrapXval = Trim(Str(dblXVal))
        ' The test is strictly "<", so a point exactly at dblXVal is not returned. For example,
        ' with XVAL 10, 20 and 30 and a request at 20, this returns the row at 10.
        GetStrapPrevVal_SQL = "SELECT TOP 1 " & strCols & " FROM " & strTab2 & " WHERE ID='" & EscapeSqlText(strStrpID) & "' AND XVAL<" & dblStrapXval & " ORDER BY XVAL desc "
    End Function

    '------------  M29_SQL.GetStrapNextVal_SQL ------------------------- ver. 11.3.6  24-06-2021
    Function GetStrapNextVal_SQL(strStrpID As String, strTab2 As String, strCols As String, dblXVal As Double) As String
        '------------------------------------------------------------------- vrsi 9.9.2 + 11.3.6
        Dim dblStrapXval As String
        If strCols = "" Then strCols = "XVAL,YVAL"
        dblStrapXval = Trim(Str(dblXVal))
        ' The strictly ">" test mirrors GetStrapPrevVal_SQL, so an exact match is returned by
        ' neither. For example, with XVAL 10, 20 and 30 and a request at 20, this returns 30.
        GetStrapNextVal_SQL = "SELECT TOP 1 " & strCols & " FROM " & strTab2 & " WHERE ID='" & EscapeSqlText(strStrpID) & "' AND XVAL>" & dblStrapXval & " ORDER BY XVAL asc "
    End Function

    '------------  M29_SQL.GetInsertStrap_SQL -------------------------- ver. 11.3.6  ------------------------
    Function GetInsertStrap_SQL(intPart As Integer, strID As String, strTab As String, vntVal() As String) As String
        '-------------------------------------------------------------------- vrsi 2.7.0
        Dim IerCol As Integer
        Dim strSQL As String = ""
        Dim strScols As String = ""
        Dim strSVals As String = ""
        Dim strFields() As String
        strScols = ""
        strSVals = ""
        ' An intPart other than 0 or 1 leaves strSQL as "", and the caller gets an empty string.
        Select Case intPart
            Case 0 'strapping tables
                ' For part 0, vntVal must hold at least nine entries, indexes 0 to 8, in the order
                ' of strFields. The ID is taken from vntVal(0), so strID is not used in this
                ' branch.
                strFields = {"ID", "DESCR", "XUNIT", "YUNIT", "VDEAD", "XMIN", "XMAX", "YMIN", "YMAX"}
                strScols = "ID,DESCR,XUNIT,YUNIT"
                strSVals = "'" & EscapeSqlText(vntVal(0)) & "','" & EscapeSqlText(vntVal(1)) & "','" & EscapeSqlText(vntVal(2)) & "','" & EscapeSqlText(vntVal(3)) & "'"
                ' Entries 4 to 8 are added only when not blank. They go in unquoted, so they must
                ' be numeric text, and blank ones are left out of both lists so the table's
                ' default applies. For example, if only vntVal(5) is "0", the columns end with
                ' ",XMIN" and the values with ",0".
                For IerCol = 4 To 8 Step 1
                    If Trim(vntVal(IerCol)) <> "" Then
                        strScols = strScols & "," & strFields(IerCol)
                        strSVals = strSVals & "," & vntVal(IerCol)
                    End If
                Next IerCol
                strSQL = "INSERT INTO " & strTab & " (" & strScols & ") VALUES(" & strSVals & ")"
            Case 1 'strapping values
                'XVAL,YVAL
                strScols = "ID,XVAL,YVAL"
                ' Here the ID comes from strID, and vntVal(0) and vntVal(1) are XVAL and YVAL,
                ' both unquoted.
                strSVals = "'" & EscapeSqlText(strID) & "'," & vntVal(0) & "," & vntVal(1) & " "
                strSQL = "INSERT INTO " & strTab & " (" & strScols & ") VALUES(" & strSVals & ")"
            Case Else
        End Select
        GetInsertStrap_SQL = strSQL
    End Function

    '------------  M29_SQL.GetUpdateStrap_SQL -------------------------- ver. 11.3.6  ------------------------
    Function GetUpdateStrap_SQL(intPart As Integer, strID As String, strID2 As String, strTab As String, vntVal() As String) As String
        '------------------------------------------------------------------- vrsi 11.3.6
        Dim IerCol As Integer
        Dim strSQL As String = ""
        Dim strUpd As String = ""
        Dim strWhere As String = ""
        Dim strSet As String = ""
        Dim strFields() As String
        Select Case intPart
            Case 0 'strapping tables
                ' Part 0 always sets all nine columns. Unlike the insert, a blank entry from 4 to
                ' 8 becomes an explicit NULL rather than being left out.
                strFields = {"ID", "DESCR", "XUNIT", "YUNIT", "VDEAD", "XMIN", "XMAX", "YMIN", "YMAX"}
                strUpd = "UPDATE " & strTab & " "
                strSet = "SET " & strFields(0) & "='" & EscapeSqlText(vntVal(0)) & "'," & strFields(1) & "='" & EscapeSqlText(vntVal(1)) & "'," & strFields(2) & "='" & EscapeSqlText(vntVal(2)) & "'," & strFields(3) & "='" & EscapeSqlText(vntVal(3)) & "'"
                For IerCol = 4 To 8
                    If Trim(vntVal(IerCol)) <> "" Then
                        strSet = strSet & "," & strFields(IerCol) & "=" & vntVal(IerCol)
                    Else
                        strSet = strSet & "," & strFields(IerCol) & "=NULL"
                    End If
                Next IerCol
                strSet = strSet & " "
                ' WHERE uses strID while SET writes vntVal(0) into ID, so the table can be renamed
                ' in the same statement.
                strWhere = "WHERE " & strFields(0) & "='" & EscapeSqlText(strID) & "' "
            Case 1 'strapping values
                strUpd = "UPDATE " & strTab & " "
                ' In part 1, vntVal(0) is the ID and vntVal(1) and vntVal(2) are XVAL and YVAL,
                ' one index later than in GetInsertStrap_SQL. When the ID is unchanged, the single
                ' point whose old XVAL is strID2 is rewritten. For example,
                ' ("T1","5",{"T1","6","9"}) gives "SET ID='T1',XVAL=6,YVAL=9 WHERE ID='T1' AND
                ' XVAL=5 ".
                If strID = vntVal(0) Then
                    strSet = "SET ID='" & EscapeSqlText(vntVal(0)) & "',XVAL=" & vntVal(1) & ",YVAL=" & vntVal(2) & " "
                    strWhere = "WHERE ID='" & EscapeSqlText(strID) & "' AND XVAL=" & strID2 & " "
                Else
                    ' When vntVal(0) differs from strID, only the ID is moved, on every point of
                    ' strID. The XVAL and YVAL entries are then ignored.
                    strSet = "SET ID='" & EscapeSqlText(vntVal(0)) & "' "
                    strWhere = "WHERE ID='" & EscapeSqlText(strID) & "' "
                End If
            Case Else
        End Select
        ' For any other intPart all three parts are still "", so the result is an empty string.
        strSQL = strUpd & strSet & strWhere
        GetUpdateStrap_SQL = strSQL
    End Function

    '------------  M29_SQL.GetDeleteStrap_SQL -------------------------- ver. 11.3.6  ------------------------
    Function GetDeleteStrap_SQL(intPart As Integer, strID As String, strID2 As String, strTab As String) As String
        GetDeleteStrap_SQL = ""
        Select Case intPart
            Case 0 'strapping tables
                ' A part 0 statement touches only strTab. Points stored in another table under the
                ' same ID stay unless a part 1 statement is also run on that table.
                GetDeleteStrap_SQL = "DELETE FROM " & strTab & " WHERE ID='" & EscapeSqlText(strID) & "' "
            Case 1 'strapping values
                ' An empty strID2 removes every point of the ID. Otherwise only the point whose
                ' XVAL equals strID2 goes, with strID2 inserted unquoted. For example, ("T1","5")
                ' gives "... WHERE ID='T1' AND XVAL=5 ".
                If strID2 = "" Then
                    GetDeleteStrap_SQL = "DELETE FROM " & strTab & " WHERE ID='" & EscapeSqlText(strID) & "' "
                Else
                    GetDeleteStrap_SQL = "DELETE FROM " & strTab & " WHERE ID='" & EscapeSqlText(strID) & "' AND XVAL=" & strID2 & " "
                End If
            ' An intPart other than 0 or 1 returns "".
            Case Else
        End Select
    End Function

    '============ M29_SQL.GetCritSQL ========================================= 11.4.3  14-01-2022 
    Function GetCritSQL(CompID As String) As String
        '-------------------------------------------------------------------- vrsi 9.2.2 + 11.4.3
        Dim strWT As String, strSQL As String
        strWT = "CC.TYPE>=0"
        ' The query joins CHEMCOMP to CRIT through COUNT=IDX and keeps only components with
        ' TYPE>=0 and a positive PC. There is no TOP, so several rows with the same NAME yield
        ' several result rows.
        strSQL = "SELECT TC,PC,ZC,OMEGA FROM CHEMCOMP CC,CRIT C WHERE " & strWT & " AND CC.COUNT=C.IDX AND C.PC>0  AND CC.NAME='" & EscapeSqlText(CompID) & "' "
        GetCritSQL = strSQL
    End Function

    '============ M29_SQL.GetElemCounterSQL ================================== 11.3.1  28-05-2021 
    Function GetElemCounterSQL(ElemID As String) As String
        '-------------------------------------------------------------------- vrsi 9.8.1 + 11.3.1 + 11.3.6
        GetElemCounterSQL = "SELECT TOP 1 COUNT FROM CHEMELEM WHERE ID='" & EscapeSqlText(ElemID) & "' "
    End Function

    '============ M29_SQL.GetElemUserDefSQL ================================== 2.7.8  11-04-2020 
    Function GetElemUserDefSQL(strECounter As String) As String
        '-------------------------------------------------------------------- vrsi 2.7.8
        GetElemUserDefSQL = "SELECT TOP 1 USER_DEF FROM CHEMELEM WHERE COUNT=" & strECounter & " "
    End Function

    '============ M29_SQL.GetAllCompCountersSQL ============================== 11.4.8  04-09-2022 
    Function GetAllCompCountersSQL(CNames As String) As String
        '-------------------------------------------------------------------- vrsi 9.9.2 + 11.4.8
        GetAllCompCountersSQL = "SELECT COUNT,NAME,TYPE FROM CHEMCOMP WHERE NAME in (" & CNames & ") "
    End Function

    '============ M29_SQL.GetCompCounterSQL ================================== 9.2.2  06-11-2015 
    Function GetCompCounterSQL(strCName As String) As String
        '-------------------------------------------------------------------- vrsi 9.2.2
        GetCompCounterSQL = "SELECT TOP 1 COUNT,TYPE FROM CHEMCOMP WHERE NAME='" & EscapeSqlText(strCName) & "' "
    End Function

    '============ M29_SQL.GetCompNameSQL ===================================== 2.7.9  27-05-2020 
    Function GetCompNameSQL(strCCounter As Integer) As String
        '-------------------------------------------------------------------- vrsi 2.7.9
        GetCompNameSQL = "SELECT TOP 1 NAME,TYPE FROM CHEMCOMP WHERE COUNT=" & strCCounter & " "
    End Function

    '============ M29_SQL.GetCompTypeSQL ===================================== 9.9.2  14-02-2019 
    Function GetCompTypeSQL(strCCounter As String) As String
        '-------------------------------------------------------------------- vrsi 9.9.2
        GetCompTypeSQL = "SELECT TOP 1 TYPE,NAME FROM CHEMCOMP WHERE COUNT=" & strCCounter & " "
    End Function

    '============ M29_SQL.GetCompCasSQL ====================================== 1.9.2  04-06-2013 
    Function GetCompCasSQL(strCCounter As String) As String
        '-------------------------------------------------------------------- vrsi 1.9.2
        GetCompCasSQL = "SELECT TOP 1 CAS,NAME FROM CHEMCOMP WHERE COUNT=" & strCCounter & " "
    End Function

    '============ M29_SQL.GetCompUserDefSQL ================================== 11.3.8  24-06-2021 
    Function GetCompUserDefSQL(strCCounter As String) As String
        '-------------------------------------------------------------------- vrsi 11.3.8
        GetCompUserDefSQL = "SELECT TOP 1 USER_DEF FROM CHEMCOMP WHERE COUNT=" & strCCounter & " "
    End Function

    '============ M29_SQL.GetCompSumXSQL ===================================== 9.9.2  15-02-2019 
    Function GetCompSumXSQL(strCCounter As String) As String
        '-------------------------------------------------------------------- vrsi 9.9.2
        Dim strElem As String, strMix As String
        ' An empty counter becomes the bare word NULL. "COUNT=NULL" is never true in SQL, so the
        ' query returns no rows instead of failing.
        If strCCounter = "" Then strCCounter = "NULL"
        ' Components with TYPE>=0 sum their ELEM atom counts. Mixes (TYPE<0) sum their MIX
        ' fractions instead. Without GROUP BY each half collapses to one aggregate row, and the
        ' HAVING clause drops it when the sum is null, that is, when nothing matched.
        strElem = "SELECT SUM(E.ATOMS) AS SUMA FROM CHEMCOMP CC,ELEM E WHERE CC.COUNT=E.IDX AND CC.TYPE>=0 AND CC.COUNT=" & strCCounter & " HAVING NOT SUM(E.ATOMS) IS NULL "
        strMix = "SELECT SUM(M.FRACT) AS SUMA FROM CHEMCOMP CC,MIX M WHERE CC.COUNT=M.IDX AND CC.TYPE <0 AND M.IDX=" & strCCounter & " HAVING NOT SUM(M.FRACT) IS NULL "
        ' For example, a component with ELEM rows of 2 and 1 atoms returns SUMA 3. A mix with
        ' fractions 0.6 and 0.4 returns 1.
        GetCompSumXSQL = strElem & "UNION " & strMix
    End Function

    '============ M29_SQL.GetAllCompMWsSQL =================================== 9.2.2  21-01-2020 
    Function GetAllCompMWsSQL(strCCounters As String) As String
        '-------------------------------------------------------------------- vrsi 2.7.8 + 9.8.6
        Dim strSQL As String = "", strMix As String = "", strElem As String = "", strOil As String = ""
        ' An empty counter list returns "" at once. Otherwise strCCounters is inserted as the
        ' contents of an IN list, so it must be a comma-separated list of numbers.
        If strCCounters = "" Then
            Return ""
        Else
            ' A mix's molar mass is the sum over its members of FRACT times ATOMS times the
            ' element's AW. MIX.IDX2 points to the member's ELEM rows through E.IDX, and E.IDX2
            ' points to CHEMELEM.
            strMix = "SELECT CC.COUNT AS CCOUNT,SUM(M.FRACT*E.ATOMS*CE.AW) AS MW FROM CHEMCOMP CC,ELEM E, CHEMELEM CE, MIX M WHERE E.IDX2=CE.COUNT AND M.IDX2=E.IDX AND CC.COUNT=M.IDX AND CC.TYPE <0 AND CC.COUNT in (" & strCCounters & ") GROUP BY CC.COUNT HAVING NOT SUM(M.FRACT*E.ATOMS*CE.AW) IS NULL "
            ' A TYPE=0 component sums ATOMS times AW. For example, 2 atoms at AW 1.008 plus 1 atom
            ' at 15.999 gives MW 18.015.
            strElem = "SELECT CC.COUNT AS CCOUNT,SUM(E.ATOMS*CE.AW) AS MW FROM CHEMCOMP CC,ELEM E, CHEMELEM CE WHERE E.IDX2=CE.COUNT AND CC.COUNT=E.IDX AND CC.TYPE=0 AND CC.COUNT in (" & strCCounters & ") GROUP BY CC.COUNT HAVING NOT SUM(E.ATOMS*CE.AW) IS NULL "
            ' Components with TYPE>0 get the constant 100. They do so only when they have ELEM
            ' rows joined to CHEMELEM; the HAVING clause exists just to drop components without
            ' such rows.
            strOil = "SELECT CC.COUNT AS CCOUNT,100 AS MW FROM CHEMCOMP CC,ELEM E, CHEMELEM CE WHERE E.IDX2=CE.COUNT AND CC.COUNT=E.IDX AND CC.TYPE>0 AND CC.COUNT in (" & strCCounters & ") GROUP BY CC.COUNT HAVING NOT SUM(E.ATOMS/CE.AW) IS NULL "
            ' The three branches cover TYPE<0, =0 and >0, and each groups by CC.COUNT. So a
            ' counter yields one row from the branch matching its type. UNION ALL keeps the rows
            ' without a duplicate check.
            strSQL = strMix & "UNION ALL " & strElem & "UNION ALL " & strOil
        End If
        GetAllCompMWsSQL = strSQL
    End Function

    '============ M29_SQL.GetCompMwSQL ======================================= 2.7.8  11-04-2020 
    Function GetCompMwSQL(strCCounter As String) As String
        '-------------------------------------------------------------------- vrsi 2.7.8 + 9.8.6
        Dim strElem As String, strMix As String, strOil As String
        ' This is the single-counter form of GetAllCompMWsSQL. There is no CCOUNT column and no
        ' GROUP BY. An empty counter becomes NULL, which matches no row.
        If strCCounter = "" Then strCCounter = "NULL"
        strMix = "SELECT SUM(M.FRACT*E.ATOMS*CE.AW) AS MW FROM CHEMCOMP CC,ELEM E, CHEMELEM CE, MIX M WHERE E.IDX2=CE.COUNT AND M.IDX2=E.IDX AND CC.COUNT=M.IDX AND CC.TYPE <0 AND CC.COUNT=" & strCCounter & " HAVING NOT SUM(M.FRACT*E.ATOMS*CE.AW) IS NULL "
        strElem = "SELECT SUM(E.ATOMS*CE.AW) AS MW FROM CHEMCOMP CC,ELEM E, CHEMELEM CE WHERE E.IDX2=CE.COUNT AND CC.COUNT=E.IDX AND CC.TYPE=0 AND CC.COUNT=" & strCCounter & " HAVING NOT SUM(E.ATOMS*CE.AW) IS NULL "
        ' As in the list form, TYPE>0 gives 100 only if element rows exist. Each branch aggregates
        ' to at most one row, and the three TYPE filters are disjoint.
        strOil = "SELECT 100 AS MW FROM CHEMCOMP CC,ELEM E, CHEMELEM CE WHERE E.IDX2=CE.COUNT AND CC.COUNT=E.IDX AND CC.TYPE>0 AND CC.COUNT=" & strCCounter & " HAVING NOT SUM(E.ATOMS/CE.AW) IS NULL "
        GetCompMwSQL = strMix & "UNION ALL " & strElem & "UNION ALL " & strOil
    End Function

    '============ M29_SQL.GetCurrentMwSQL ==================================== 9.8.7  06-04-2021 
    Function GetCurrentMwSQL(strCCounter As String) As String
        '-------------------------------------------------------------------- vrsi 9.8.7
        If strCCounter = "" Then strCCounter = "NULL"
        ' This reads the MW value already stored in CHEMCOMP rather than computing it from the
        ' elements as GetCompMwSQL does. Comparing the two results shows whether the stored value
        ' is current.
        GetCurrentMwSQL = "SELECT CC.MW FROM CHEMCOMP CC WHERE CC.COUNT=" & strCCounter & " "
    End Function

    '============ M29_SQL.GetAllCompFHeatsSQL ================================ 9.2.2  21-01-2020 
    Function GetAllCompFHeatsSQL(CCounters As String) As String
        '-------------------------------------------------------------------- vrsi 2.7.8 + 9.1.5 + 9.2.2
        Dim strSQL As String = "", strMix As String = "", strElem As String = ""
        ' An empty counter list gives "". The list is inserted raw into IN (...).
        If CCounters = "" Then Return ""
        ' Components with TYPE>=0 read their FHEAT row directly, with no aggregation, so a
        ' component with several FHEAT rows yields several rows.
        strElem = "SELECT CC.COUNT AS CCOUNT,F.HEAT AS FHEAT FROM CHEMCOMP CC,FHEAT F WHERE CC.COUNT=F.IDX AND CC.TYPE>=0 AND CC.COUNT in (" & CCounters & ") "
        ' A mix's heat is the fraction-weighted sum of its members' heats. For example, 0.5 of a
        ' member at -100 and 0.5 at -50 gives -75.
        strMix = "SELECT CC.COUNT AS CCOUNT,SUM(M.FRACT*F.HEAT) AS FHEAT FROM CHEMCOMP CC,FHEAT F, MIX M WHERE M.IDX2=F.IDX AND CC.COUNT=M.IDX AND CC.TYPE <0 AND CC.COUNT in (" & CCounters & ") GROUP BY CC.COUNT HAVING NOT SUM(M.FRACT*F.HEAT) IS NULL "
        strSQL = strElem & "UNION ALL " & strMix & " "
        GetAllCompFHeatsSQL = strSQL
    End Function

    '============ M29_SQL.GetCompFHeatSQL ==================================== 9.2.2  20-02-2020 
    Function GetCompFHeatSQL(strCCounter As String) As String
        '-------------------------------------------------------------------- vrsi 2.7.8 + 9.1.5 + 9.8.6 + 9.2.2
        Dim strSQL As String = "", strMix As String = "", strElem As String = ""
        ' An empty counter returns "". When called from GetChemCompsSQL this branch is not reached
        ' with "", because that function has already replaced "" by NULL or "0".
        If strCCounter = "" Then Return ""
        strElem = "SELECT F.HEAT AS FHEAT FROM CHEMCOMP CC,FHEAT F WHERE CC.COUNT=F.IDX AND CC.TYPE>=0 AND CC.COUNT=" & strCCounter & " "
        ' The sum has no alias, but a UNION takes its column names from the first SELECT, so the
        ' value still arrives as FHEAT.
        strMix = "SELECT SUM(M.FRACT*F.HEAT) FROM CHEMCOMP CC,FHEAT F, MIX M WHERE M.IDX2=F.IDX AND CC.COUNT=M.IDX AND CC.TYPE <0 AND CC.COUNT=" & strCCounter & " HAVING NOT SUM(M.FRACT*F.HEAT) IS NULL "
        strSQL = strElem & "UNION ALL " & strMix & " "
        GetCompFHeatSQL = strSQL
    End Function

    '============ M29_SQL.GetChemCompsSQL ==================================== 11.4.0  24-10-2021 
    Function GetChemCompsSQL(intPart As Integer, strCCounter As String, strCols As String, strOrder As String, blnComps As Boolean,
                             Optional strCName As String = "") As String
        '-------------------------------------------------------------------- vrsi 9.2.2 + 11.4.0
        Dim strSQL As String = "", strAdd As String = "", strELEMtp As String = ""
        ' The counter is trimmed and a blank becomes NULL, so every branch that filters on it
        ' matches nothing instead of producing broken SQL. strCols is not trimmed, so only an
        ' exactly empty string takes the defaults below.
        strCCounter = Trim(strCCounter)
        If strCCounter = "" Then strCCounter = "NULL"
        strOrder = Trim(strOrder)
        Select Case intPart
            Case 0 'LIST CHEMCOMPS
                strAdd = ""
                ' blnComps chooses between CHEMCOMP and CHEMELEM. Both lists keep only TYPE>=0, so
                ' mixes are left out; those are listed by GetMixsSQL.
                If blnComps Then
                    If strCName <> "" Then strAdd = " AND NAME='" & EscapeSqlText(strCName) & "' "
                    'ZMENS vsech sloupcu v LIST-CHEMICAL COMPONENTS
                    If strCols = "" Then strCols = "COUNT,NAME,CAS,TYPE,TP_DESC,MW"
                    strSQL = "SELECT " & strCols & " FROM CHEMCOMP WHERE TYPE>=0 " & strAdd & "ORDER BY NAME "
                Else
                    ' For elements, strCName filters on ID, not NAME. The default columns rename
                    ' ID to CAS and AW to MW, so the same reader can take either list.
                    If strCName <> "" Then strAdd = " AND ID='" & EscapeSqlText(strCName) & "' "
                    'ZMENS vsech sloupcu v LIST-CHEMICAL ELEMENTS
                    If strCols = "" Then strCols = "COUNT,NAME,ID AS CAS,TYPE,TP_DESC,AW AS MW"
                    strSQL = "SELECT " & strCols & " FROM CHEMELEM WHERE TYPE>=0 " & strAdd & "ORDER BY NAME "
                End If
            Case 1 'COMPOSITION
                ' For a component, its ELEM rows are joined to CHEMELEM and ordered by element
                ' counter unless strOrder says otherwise.
                If blnComps Then
                    'ZMENS vsech sloupcu v LIST-COMPOSITION
                    If strCols = "" Then strCols = "E.IDX2,CE.ID,E.ATOMS"
                    If strOrder = "" Then strOrder = "E.IDX2"
                    strSQL = "SELECT " & strCols & " FROM CHEMCOMP CC, ELEM E, CHEMELEM CE WHERE E.IDX=CC.COUNT AND E.IDX2=CE.COUNT AND CC.TYPE>=0 AND E.IDX=" & strCCounter & " ORDER BY " & strOrder & " "
                Else
                    'ZMENS vsech sloupcu v LIST-COMPOSITION
                    If strCols = "" Then strCols = "CE.COUNT AS IDX2,CE.ID,1 AS ATOMS"
                    If strOrder = "" Then strOrder = "CE.COUNT"
                    strELEMtp = strCCounter
                    strSQL = "SELECT " & strCols & " FROM CHEMELEM CE WHERE CE.COUNT=" & strELEMtp & " ORDER BY " & strOrder & " "
                End If
            ' Part 2 has no query: it calls ErrBeep and returns "".
            Case 2 'sipka v JEDNOTKY
                ErrBeep()
                Return ""
            Case 3 'HIGHLIGHTED VAPOR PRES CP
                If strCols = "" Then strCols = "A,B,C,D,E"
                ' For elements the counter is forced to "0", so these property reads take the row
                ' with IDX 0.
                If blnComps = False Then strCCounter = "0"
                strSQL = "SELECT TOP 1 " & strCols & " FROM VAPORCP WHERE IDX=" & strCCounter & " ORDER BY IDX "
            Case 4 'HIGHLIGHTED CRITICAL TPZO
                If strCols = "" Then strCols = "TC,PC,ZC,OMEGA"
                If blnComps = False Then strCCounter = "0"
                strSQL = "SELECT TOP 1 " & strCols & " FROM CRIT WHERE IDX=" & strCCounter & " ORDER BY IDX "
            Case 5 'HIGHLIGHTED FHEATS
                If blnComps = False Then strCCounter = "0"
                ' Part 5 ignores strCols and delegates to GetCompFHeatSQL. The counter it passes
                ' has already been turned into NULL or "0".
                strSQL = GetCompFHeatSQL(strCCounter)
            Case 6 'HIGHLIGHTED PETRO
                If strCols = "" Then strCols = "SPGR,MEABP,KV100,KV210"
                If blnComps = False Then strCCounter = "0"
                strSQL = "SELECT TOP 1 " & strCols & " FROM PETRO WHERE IDX=" & strCCounter & " ORDER BY IDX "
            ' An unknown intPart returns "".
            Case Else
        End Select
        GetChemCompsSQL = strSQL
    End Function

    '============ M29_SQL.GetCompElemsSQL ==================================== 1.9.0  21-11-2013 
    Function GetCompElemsSQL(strCName As String) As String
        '-------------------------------------------------------------------- vrsi 9.2.0
        Dim strSQL As String, strElem As String, strMix As String
        ' An empty name is replaced by the text NULL. Here it is quoted, so the filter compares
        ' NAME with the string 'NULL' rather than with SQL null.
        If strCName = "" Then strCName = "NULL"
        ' Components with TYPE>=0 list each element with its atom count and AW.
        strElem = "SELECT E.IDX2,CE.ID,E.ATOMS,CE.AW FROM CHEMCOMP CC,ELEM E, CHEMELEM CE WHERE E.IDX2=CE.COUNT AND CC.COUNT=E.IDX AND CC.TYPE>=0 AND CC.NAME='" & EscapeSqlText(strCName) & "' ORDER BY E.IDX2 "
        ' For a mix, each element's atoms are summed over the members, weighted by FRACT, and
        ' grouped so every element appears once. For example, 0.6 of a member with one C and 0.4
        ' of a member with two C give C 1.4.
        strMix = "SELECT E.IDX2,CE.ID,SUM(M.FRACT*E.ATOMS) AS ATOMS,CE.AW FROM CHEMCOMP CC,ELEM E, CHEMELEM CE, MIX M WHERE E.IDX2=CE.COUNT AND M.IDX2=E.IDX AND CC.COUNT=M.IDX AND CC.TYPE<0 AND CC.NAME='" & EscapeSqlText(strCName) & "' GROUP BY E.IDX2,CE.ID,CE.AW "
        ' The final ORDER BY E.IDX2 sorts the combined rows by element counter. UNION also removes
        ' identical rows.
        strSQL = strElem & "UNION " & strMix & "ORDER BY E.IDX2 "
        GetCompElemsSQL = strSQL
    End Function

    '============ M29_SQL.GetMixsSQL ========================================= 9.1.2  09-06-2015 
    Function GetMixsSQL(strCols As String, Optional strName As String = "") As String
        '-------------------------------------------------------------------- vrsi 9.1.2
        '****************************************************** list existing M I X E S    
        Dim strSQL As String, strAdd As String
        strAdd = ""
        ' A non-empty strName limits the list to that one mix name.
        If strName <> "" Then strAdd = " AND NAME='" & EscapeSqlText(strName) & "' "
        'ZMENS vsech sloupcu v LIST-CHEMICAL COMPONENTS
        If strCols = "" Then strCols = "COUNT,NAME,CAS,TYPE,TP_DESC,MW"
        ' The list includes every component with TYPE<0. GetMixCompsSQL looks only at TYPE=-1.
        strSQL = "SELECT " & strCols & " FROM CHEMCOMP WHERE TYPE < 0 " & strAdd & "ORDER BY NAME "
        GetMixsSQL = strSQL
    End Function

    '============ M29_SQL.GetMixCompsSQL ===================================== 9.1.2  09-06-2015 
    Function GetMixCompsSQL(strCCounter As String, strCols As String, strOrder As String) As String
        '-------------------------------------------------------------------- vrsi 9.1.2
        Dim strSQL As String
        strCols = Trim(strCols)
        ' CHEMCOMP is joined twice: CC is the mix and CC2 is each member named through MIX.IDX2.
        If strCols = "" Then strCols = "M.IDX2,CC2.NAME,M.FRACT"
        strOrder = Trim(strOrder)
        If strOrder = "" Then strOrder = "CC.NAME,CC2.NAME"
        ' An exactly empty counter lists the members of every TYPE=-1 mix, ordered by mix name and
        ' then member name. The counter is not trimmed, so "  " takes the single-mix branch.
        If strCCounter = "" Then 'ALL MIXES
            strSQL = "SELECT " & strCols & " FROM CHEMCOMP CC,CHEMCOMP CC2,MIX M WHERE M.IDX2=CC2.COUNT AND CC.TYPE=-1 AND CC.COUNT=M.IDX ORDER BY " & strOrder & " "
        Else 'COMPONENTS per MIX
            ' For example, counter 7 with the defaults gives "SELECT M.IDX2,CC2.NAME,M.FRACT FROM
            ' ... AND CC.COUNT=7 ORDER BY CC.NAME,CC2.NAME ".
            strSQL = "SELECT " & strCols & " FROM CHEMCOMP CC,CHEMCOMP CC2,MIX M WHERE M.IDX2=CC2.COUNT AND CC.COUNT=M.IDX AND CC.TYPE=-1 AND CC.COUNT=" & strCCounter & " ORDER BY " & strOrder & " "
        End If
        GetMixCompsSQL = strSQL
    End Function

    '============ M29_SQL.GetVariantList_SQL ================================= 7.4.4  23-01-2017 
    Function GetVariantList_SQL() As String
        '----------------------------------------------------- vrsi 2.7.8
        GetVariantList_SQL = "SELECT DISTINCT VID,VDESC,VPARAM FROM VARIANTS ORDER BY VID "
    End Function

    '============ M29_SQL.GetVari2Contents_SQL =============================== 7.4.4  23-01-2017 
    Function GetVari2Contents_SQL(VID As Integer) As String
        '----------------------------------------------------- vrsi 7.4.4
        GetVari2Contents_SQL = "SELECT VID,QTP,QID,CID,QUT,MTP,MVAL,MERR,QNM,CNM,VVAL FROM VARIANTS2 "
        ' A VID of zero or below returns the rows of every variant. A positive VID limits them to
        ' that variant.
        If VID > 0 Then GetVari2Contents_SQL = GetVari2Contents_SQL & "WHERE VID= " & VID & " "
        ' The rows are sorted by QNM descending, not by the key columns.
        GetVari2Contents_SQL = GetVari2Contents_SQL & "ORDER BY QNM desc "
    End Function

    '============ M29_SQL.GetMaxVariantID_SQL ================================ 7.4.4  23-01-2017 
    Function GetMaxVariantID_SQL() As String
        '----------------------------------------------------- vrsi 7.4.4
        GetMaxVariantID_SQL = "SELECT MAX(VID) as MAXVID FROM VARIANTS "
    End Function

    '============ M29_SQL.GetDeleteVariant_SQL =============================== 3.4.0  23-01-2014 
    Function GetDeleteVariant_SQL(VID As Integer) As String
        ' used by DELETE_VARIANT_INIT, DELETE_VAR_DATA, DELETE_VARIANT, UPDATE_VARIANT_CURRENTS
        '-------------------------------------------------------------------- vrsi 3.4.0
        GetDeleteVariant_SQL = "DELETE FROM VARIANTS WHERE VID =" & VID & " "
    End Function

    '============ M29_SQL.GetDeleteVariant2_SQL ============================== 3.4.0  24-01-2014 
    Function GetDeleteVariant2_SQL(VID As Integer) As String
        ' used by DELETE_VARIANT_INIT, DELETE_VAR_DATA
        '-------------------------------------------------------------------- vrsi 3.4.0
        GetDeleteVariant2_SQL = "DELETE FROM VARIANTS2 WHERE VID =" & VID & " "
    End Function

    ''' <summary>
    ''' This column order fixes the value order in GetInsertSourceSQL and is the default list in
    ''' GetSourceSQL.
    ''' </summary>
    Function GetAllSourceCols() As String
        '-------------------------------------------------------------------------------------- vrsi 2.7.0
        GetAllSourceCols = "ID,CNN,USR,SRV,PSW,VTAB,TCOL,DCOL,VCOL,UKCOL,QCOL,QVAL,TTAB,TCOLT,UKCOLT,UCOLT,UTAB,UKCOLU,UCOLU,TTP,DTP,VTP,QTP,SRC,FMT,BASIS,STAMP"
    End Function

    ''' <summary>
    ''' This order fixes the value order in GetInsertTargetSQL. The trailing space sits before the
    ''' closing parenthesis of the column list.
    ''' </summary>
    Function GetAllTargetCols() As String
        '-------------------------------------------------------------------------------------- vrsi 2.7.5
        GetAllTargetCols = "ID,VTAB,MF,C,HF,M,T,P,X,EPS,A,HTC,Q,RE,QMIN,DELIM,PREF,MSRD,CALC,ERR,DELIM2,PREF2,CSV "
    End Function

    ''' <summary>
    ''' Each single quote is doubled, so text such as it's becomes it''s and stays inside a quoted
    ''' literal. Nothing else is changed.
    ''' </summary>
    Private Function EscapeSqlText(value As String) As String
        ' doubles single quotes so the value stays inside a quoted SQL literal
        Return Replace(value, "'", "''")
    End Function

End Module

End Namespace
