' Creates tables in Microsoft Access databases over OLE DB from a fixed catalogue of column and
' index definitions keyed by table name, and reads query results back as string arrays. The
' catalogue is the pair GetAccessTableCols and GetAccessTableIdxCols, which must agree on column
' names for each table. The create routines turn those strings into CREATE TABLE and CREATE UNIQUE
' INDEX statements. The two retrieval routines wrap their work in StoreCursor/CursorWait2Current
' and RestoreCursor, and route any runtime error to a shared label that optionally shows the
' failing SQL.
Namespace Torlafen.Net
Partial Module M24_Base

    '--- tables for reading and writing

    Sub CreateAccessTable(Dbs As OleDb.OleDbConnection, strTab As String)
        ' For a name missing from the catalogue the column list is "" (after a beep), so the
        ' statement gets an empty column list. strTab is not bracketed, so it must be a bare
        ' identifier, as all catalogue names are.
        Dim strCols As String = GetAccessTableCols(strTab)
        Dim strCLM As String = "CREATE TABLE " & strTab & " (" & strCols & ") "
        ExecuteSQL(Dbs, strCLM)
    End Sub
    ''' <summary>
    ''' Creates the database file if it is missing, then creates the table only when the schema
    ''' query finds no table of that name. An existing table is left as it is, even if its columns
    ''' differ from Cols.
    ''' </summary>
    Public Sub CreateAccessTable(filePath As String, TabName As String, Cols As String, IdxCols As String)
        Dim strMsg As String = ""
        ' Needs the ACE 16.0 OLE DB provider installed; filePath is put into the connection string
        ' as is.
        Dim strCnn As String = "Provider=Microsoft.ACE.OLEDB.16.0;Data Source=" & filePath & ";"
        If FilePresent(filePath) = False Then
            CreateEmptyAccess(filePath)
        End If
        Dim cnn As New OleDb.OleDbConnection(strCnn)
        cnn.Open()
        ' The restriction array is catalog, schema, table name and table type. Filtering to
        ' "TABLE" and TabName gives zero rows exactly when the table does not exist yet.
        Dim dt = cnn.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, TabName, "TABLE"})
        cnn.Close()

        If dt.Rows.Count = 0 Then
            Dim strCreate As String = "CREATE TABLE [" & TabName & "] (" & Cols & ")"
            Dim cmd As New OleDb.OleDbCommand(strCreate, cnn)

            ' A failure is reported in a message box titled with the file name and not rethrown.
            ' The index step below still runs after a failed create, and its own error then shows
            ' as well.
            Try
                cnn.Open()
                cmd.ExecuteNonQuery()
                cnn.Close()
            Catch ex As Exception
                cnn.Close()
                strMsg = ex.Message
                ErrBeep()
                MsgBox(strMsg, vbExclamation, System.IO.Path.GetFileName(filePath))
            End Try

            ' WITH DISALLOW NULL rejects rows with a null in any index column. The statement is
            ' built even when IdxCols is empty, but it only runs for a non-empty list.
            Dim strIdx = "CREATE UNIQUE INDEX LINE_ID ON [" & TabName & "] (" & IdxCols & ") WITH DISALLOW NULL "
            If IdxCols <> "" Then
                Dim cmd2 As New OleDb.OleDbCommand(strIdx, cnn)
                Try
                    cnn.Open()
                    cmd2.ExecuteNonQuery()
                    cnn.Close()
                Catch ex As Exception
                    cnn.Close()
                    strMsg = ex.Message
                    ErrBeep()
                    MsgBox(strMsg, vbExclamation, System.IO.Path.GetFileName(filePath))
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Meant to follow CreateAccessTable(Dbs, strTab) for the same name, because the index columns
    ''' must exist in the new table. Names that map to "" get no index at all.
    ''' </summary>
    Sub CreateAccessTableIdx(ByRef cnn As OleDb.OleDbConnection, strTab As String)
        Dim strIdxCols = GetAccessTableIdxCols(strTab)

        If strIdxCols = "" Then Exit Sub
        Dim strSQL = "CREATE UNIQUE INDEX LINE_ID ON " & strTab & " (" & strIdxCols & ") WITH DISALLOW NULL "
        ExecuteSQL(cnn, strSQL)
    End Sub

    ''' <summary>
    ''' Returns Jet DDL column definitions. In these, text(n) is a sized string, short and long are
    ''' integers, COUNTER is an autonumber and longbinary holds raw bytes. COUNT is bracketed
    ''' because it is a reserved word. For example, "USERS" gives four text columns, and its index
    ''' entry "ID" makes ID unique. Unknown names return "" with a beep.
    ''' </summary>
    Function GetAccessTableCols(strTab As String) As String

        GetAccessTableCols = ""

        Select Case strTab
            Case "USERS"
                GetAccessTableCols = "ID text(8),DSC text(32),RNK text(1),PSW text(48) "

            Case "HIST"
                GetAccessTableCols = "[COUNT] COUNTER,QTP   text(4) NOT NULL,QID   short NOT NULL,QNM   text(16),CID   short NOT NULL,CNM   text(16) "

            Case "HIST2"
                GetAccessTableCols = "IDX  short NOT NULL,DTM  date NOT NULL,CD   short NOT NULL,QUT  text(16),MTP  text(1),MTAG text(64),MVAL double,RVAL double,MERR double "

            Case "HIST3"
                GetAccessTableCols = "IDX  short NOT NULL,DTM  date NOT NULL,CD   short NOT NULL,COMM text(255) "

            Case "HIST4"
                GetAccessTableCols = "IDX  short NOT NULL,DTM  date NOT NULL,CD   short NOT NULL,TP   short NOT NULL,QUT  text(16),VAL1 double,VAL2 double,VAL3 double,VAL4 double,VAL5 double,VAL6 double,VAL7 double,VAL8 double,VAL9 double,TXT1 text(64),TXT2 text(64),TXT3 text(64),TXT4 text(64),TXT5 text(64) "

            Case "HIST5"
                GetAccessTableCols = "IDX  short NOT NULL,NUM  short NOT NULL,DTM  date NOT NULL,USR  text(16) NOT NULL,QUT  text(16),MTP  text(1),MVAL double,MERR double,COMM text(90),DTM2 date,USR2 text(16) "

            Case "SOURCES"
                GetAccessTableCols = "ID    text(10) NOT NULL,CNN   text(255) NOT NULL,USR   text(32),SRV   text(32),PSW   text(48),VTAB  text(32),TCOL text(16),DCOL text(16),VCOL text(16),UKCOL text(16),QCOL text(16),QVAL text(12),TTAB  text(32),TCOLT text(16),UKCOLT text(16),UCOLT text(16),UTAB  text(32),UKCOLU text(16),UCOLU text(18),TTP   text(1),DTP   text(1),VTP   text(1),QTP   text(1),SRC   short NOT NULL,FMT   short NOT NULL,BASIS short NOT NULL,STAMP short "

            Case "TARGETS"
                GetAccessTableCols = "ID    text(10) NOT NULL,VTAB  text(32),MF    text(5),C     text(5),HF    text(5),M     text(5),T     text(5),P     text(5),X     text(5),EPS   text(5),A     text(5),HTC   text(5),Q     text(5),RE    text(5),QMIN  text(5),DELIM text(2),PREF  short NOT NULL,MSRD  text(5),CALC  text(5),ERR   text(5),DELIM2 text(2),PREF2 short NOT NULL, CSV   text(255) "

            ' Header tables for curves: one row per curve ID with units, dead value and axis
            ' limits, keyed by a primary key on ID.
            Case "TANK", "DENS", "VISC", "AUX"
                GetAccessTableCols = "ID    text(10) CONSTRAINT CONSTRAINT_1 PRIMARY KEY,DESCR text(32),XUNIT text(15) NOT NULL,YUNIT text(15) NOT NULL,VDEAD double,XMIN  double,XMAX  double,YMIN  double,YMAX  double "

            ' Point tables for the same curves. The composite key (ID, XVAL) allows one YVAL per X
            ' per curve, so duplicate X points for a curve are rejected.
            Case "TANK2", "DENS2", "VISC2", "AUX2"
                GetAccessTableCols = "ID     text(10) NOT NULL,XVAL   double   NOT NULL,YVAL   double   NOT NULL,CONSTRAINT CONSTRAINT_2 PRIMARY KEY (ID,XVAL) "

            Case "CHEMCOMP"
                GetAccessTableCols = "[COUNT] COUNTER,NAME text(50) NOT NULL,CAS text(10),MW double,TYPE short NOT NULL,TP_DESC text(25),USER_DEF short NOT NULL,FORMULA text(50) "

            Case "CHEMELEM"
                GetAccessTableCols = "[COUNT] Counter,ID text(10) NOT NULL,NAME text(50) NOT NULL,TYPE short NOT NULL,TP_DESC text(25),AW double NOT NULL,USER_DEF short NOT NULL "

            Case "CRIT"
                GetAccessTableCols = "IDX short NOT NULL,NAME text(50),TC double NOT NULL,PC double NOT NULL,VC double,ZC double NOT NULL,OMEGA double NOT NULL,REMARK text(50) "

            Case "VAPORCP"
                GetAccessTableCols = "IDX short NOT NULL,NAME text(50),A double NOT NULL,B double NOT NULL,C double NOT NULL,D double NOT NULL,E double NOT NULL,REMARK text(50) "

            Case "FHEAT"
                GetAccessTableCols = "IDX short NOT NULL,NAME text(50),HEAT double NOT NULL,REMARK text(50) "

            Case "MIX"
                GetAccessTableCols = "IDX short NOT NULL,IDX2 short NOT NULL,NAME text(50),FRACT double NOT NULL"

            Case "ELEM"
                GetAccessTableCols = "IDX short NOT NULL,IDX2 short NOT NULL,ID text(10),ATOMS double NOT NULL"

            Case "ALIAS"
                GetAccessTableCols = "IDX short NOT NULL,NAME text(50) NOT NULL,ALIAS text(50) NOT NULL"

            Case "PETRO"
                GetAccessTableCols = "IDX short NOT NULL,NAME text(50),SPGR double,MEABP double,KV100 double,KV210 double,REMARK text(50) "

            Case "VARIANTS"
                GetAccessTableCols = "VID short,VDESC text(50),VPARAM short "

            Case "VARIANTS2"
                GetAccessTableCols = "VID short,QTP text(4),QID short,QNM text(16),CID short,CNM text(16),QUT text(16),MTP text(1),MVAL double,MERR text(16), VVAL double"

            Case "IMAG"
                GetAccessTableCols = "ID    text(16),DESCR text(32),WPX   long,HPX   long,BYTES longbinary "

            Case "INPUTS", "OUTPUTS"
                GetAccessTableCols = "TYPE    text(4),NAME    text(16),DESCR   text(64),OLDVAL  double,UNIT    text(16),NEWVAL  double,MAXDIF  double,DIF     double"

            Case Else
                ErrBeep()
        End Select
    End Function
    ''' <summary>
    ''' Each list names columns that GetAccessTableCols defines for the same table name. "" means
    ''' CreateAccessTableIdx creates no index, which is also the result for unknown names (without a
    ''' beep).
    ''' </summary>
    Function GetAccessTableIdxCols(strTab As String) As String
        Select Case strTab
            Case "USERS"
                GetAccessTableIdxCols = "ID"

            Case "HIST"
                GetAccessTableIdxCols = "QTP,QID,CID"

            Case "HIST2", "HIST3"
                GetAccessTableIdxCols = "IDX,DTM,CD"

            Case "HIST4"
                GetAccessTableIdxCols = "IDX,DTM,CD"

            Case "HIST5"
                GetAccessTableIdxCols = "IDX,NUM,DTM"

            Case "SOURCES"
                GetAccessTableIdxCols = "ID"

            Case "TARGETS"
                GetAccessTableIdxCols = "ID"

            Case "TANK", "DENS", "VISC", "AUX"
                GetAccessTableIdxCols = "ID"

            Case "TANK2", "DENS2", "VISC2", "AUX2"
                'these tables have their primary key constraint containing the index - don't need to create an additional index
                Return ""

            Case "CHEMCOMP"
                GetAccessTableIdxCols = "NAME"

            Case "CHEMELEM"
                GetAccessTableIdxCols = "ID"

            ' With no unique index here, these tables accept repeated IDX values.
            Case "CRIT", "VAPORCP"

                Return ""

            Case "MIX"
                GetAccessTableIdxCols = "IDX,IDX2"

            Case "ELEM"
                GetAccessTableIdxCols = "IDX,IDX2"

            Case "ALIAS"
                GetAccessTableIdxCols = "ALIAS"

            Case "FHEAT"
                GetAccessTableIdxCols = "IDX"

            Case "PETRO"
                GetAccessTableIdxCols = "IDX"

            Case "VARIANTS"
                GetAccessTableIdxCols = "VID"

            Case "VARIANTS2"
                GetAccessTableIdxCols = "VID,QTP,QID,CID"

            Case "IMAG"
                GetAccessTableIdxCols = "ID"

            Case "INPUTS", "OUTPUTS"
                GetAccessTableIdxCols = "TYPE,NAME"

            Case Else
                GetAccessTableIdxCols = ""

        End Select
    End Function

    '--- dbf improved code
    Sub CreateDbfTableIdx(Dbs As OleDb.OleDbConnection, strTab As String, strCol As String)

        ' The index is named after the table plus "1", so table "CUST" gets index "CUST1". strCol
        ' may be a comma-separated list of columns.
        Dim strSQL As String = "CREATE UNIQUE INDEX " & strTab & "1 ON " & strTab & " (" & strCol & ")"
        ExecuteSQL(Dbs, strSQL)

    End Sub


    '--- Retrieve cols	

    Function RetrieveColValues_JET(cnn As OleDb.OleDbConnection, strSQL As String, blnShowError As Boolean, ByRef Success As Boolean) As String(,)
        ' Any runtime error jumps to Err_Renamed, leaving Success False and the result Nothing
        ' unless it was already set. The normal path also falls through that label with Err.Number
        ' 0, so no message shows then.
        On Error GoTo Err_Renamed
        StoreCursor()
        CursorWait2Current()

        Success = False

        Dim Dst As DataSet = GetDataset(cnn, strSQL)

        If IsNothing(Dst) = False Then
            RetrieveColValues_JET = GetColValues2(Dst)
            ' GetColValues2 returns Nothing for a missing dataset, zero rows or zero columns, and
            ' IsArrayOK decides whether the result counts as success.
            Success = IsArrayOK(RetrieveColValues_JET)
        End If


Err_Renamed:
        RestoreCursor()
        ' The message is Msg(363) followed by CR LF and the SQL text, or Msg(364) alone when no
        ' SQL was given.
        If Err.Number <> 0 Then
            If blnShowError Then
                CursorDefault2Current()
                If strSQL <> "" Then
                    ShowErrorVBW("RetrieveColValues_JET", Msg(363) & Chr(13) & Chr(10) & strSQL)
                Else
                    ShowErrorVBW("RetrieveColValues_JET", Msg(364))
                End If
            End If
        End If
        RestoreCursor()
    End Function
    ''' <summary>
    ''' Returns up to the first four column values of the first result row, trimmed. blnClose is
    ''' passed through to ReadArray.
    ''' </summary>
    Sub Retrieve4StrValues_JET(ByRef cnn As OleDb.OleDbConnection, strSQL As String, blnShowError As Boolean, ByRef strMVal As String, ByRef strMVal2 As String, ByRef strMVal3 As String, ByRef strMVal4 As String, ByRef Success As Boolean, Optional blnClose As Boolean = True)
        On Error GoTo Err_Renamed
        StoreCursor()
        CursorWait2Current()

        strMVal = ""
        strMVal2 = ""
        strMVal3 = ""
        strMVal4 = ""
        Success = False

        Dim strR(,) As String = {}
        ReadArray(cnn, strSQL, strR, blnClose)
        ' Here the array is indexed (row, column), the opposite of GetColValues2. With two columns
        ' ucol is 1, so strMVal2 is filled and strMVal3 and strMVal4 stay "". If ReadArray leaves
        ' the array empty, the access below raises an error that the label handles.
        Dim ucol As Integer = strR.GetUpperBound(1)
        ' If(x, "") turns a Nothing element into "" before Trim.
        strMVal = If(strR(0, 0), "").Trim
        If ucol > 0 Then
            strMVal2 = If(strR(0, 1), "").Trim
        End If
        If ucol > 1 Then
            strMVal3 = If(strR(0, 2), "").Trim
        End If
        If ucol > 2 Then
            strMVal4 = If(strR(0, 3), "").Trim
        End If
        Dim strAll As String = strMVal & strMVal2 & strMVal3 & strMVal4

        ' Success needs at least one non-blank value, so a row whose four values all trim to ""
        ' counts as failure.
        Success = (strAll <> "")

Err_Renamed:
        RestoreCursor()
        If Err.Number <> 0 Then
            If blnShowError Then
                CursorDefault2Current()
                If strSQL <> "" Then
                    ShowErrorVBW("Retrieve4StrValues_JET", Msg(363) & Chr(13) & Chr(10) & strSQL)
                Else
                    ShowErrorVBW("Retrieve4StrValues_JET", Msg(364))
                End If
            End If
        End If
        RestoreCursor()
    End Sub
    ''' <summary>
    ''' Reads one column of the first table into a row-ordered array, with nulls as "". strCol is
    ''' first tried as a column name, then converted with CInt as a position. The default "0"
    ''' therefore means the first column unless a column is actually named "0". A name that is
    ''' neither present nor numeric makes CInt throw.
    ''' </summary>
    Function GetColValues(Dst As DataSet, Optional strCol As String = "0") As String()
        If IsNothing(Dst) Then Return Nothing

        'first fetch records to dataview
        Dim dv As New DataView(Dst.Tables(0))

        Dim I As Integer = dv.Table.Rows.Count
        If I = 0 Then Return Nothing

        Dim dr As DataRowView

        Dim mVals(I - 1) As String
        Dim J As Integer = -1

        Dim mVal As String
        For Each dr In dv
            Dim objVal As Object = If(dv.Table.Columns.Contains(strCol), dr.Row(strCol), dr.Row(CInt(strCol)))
            mVal = If(IsDBNull(objVal), "", CStr(objVal))
            J += 1
            mVals(J) = mVal
        Next
        Return mVals

    End Function
    ''' <summary>
    ''' Returns all columns as mVals(column, row), so dimension 0 runs over columns and dimension 1
    ''' over rows. For 3 rows by 2 columns, the array is mVals(1, 2). Nulls become "".
    ''' </summary>
    Function GetColValues2(Dst As DataSet, Optional strCol As String = "0") As String(,)
        If IsNothing(Dst) Then Return Nothing

        'first fetch records to dataview
        Dim dv As New DataView(Dst.Tables(0))

        Dim I As Integer = dv.Table.Rows.Count
        If I = 0 Then Return Nothing

        Dim J As Integer = dv.Table.Columns.Count
        If J = 0 Then Return Nothing


        Dim dr As DataRowView

        Dim mVals(J - 1, I - 1) As String
        Dim K As Integer = -1

        For Each dr In dv
            K += 1
            'get all column values
            For L = 0 To J - 1
                Dim mVal As String = ""
                'beware potential null reference!!
                If IsDBNull(dr.Row(L)) = False Then
                    ' Every comma becomes a dot, in text columns as well as numbers. A value "3,5"
                    ' is stored as "3.5".
                    mVal = CStr(dr.Row(L)).Replace(",", ".")
                End If
                'store all column values
                mVals(L, K) = mVal
            Next
        Next
        Return mVals

    End Function


End Module
End Namespace
