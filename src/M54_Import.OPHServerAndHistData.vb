' Reads single values, units and tag lists from process-history servers and MySQL sources, works
' out import time windows and text-file columns, and copies values from history into the current
' task. The server readers share per-source settings and connections held in the SRC arrays,
' indexed by source number. A connection object is created lazily by the login on first use and
' kept in SRC.Ole for later queries. The two TakeHistData routines read values at the end of the
' day's window, write them into the task, and then either save the task or restore a snapshot,
' depending on the user's answer.
Namespace Torlafen.Net
Partial Module M54_Import

  Public Sub ReadOPHServerVal(Idx As Integer, strTag As String, DTM2 As Date, blnLastVal As Boolean, AgrFun As String,
                              ByRef strMVal As String, ByRef blnSuccess As Boolean)

    ' On any runtime error the sub leaves through the label, with blnSuccess as it stood when the
    ' error occurred.
    On Error GoTo Compute_Error

    strMVal = ""
    blnSuccess = False

    ' Only narrow-format sources are handled here; any other format beeps and returns with
    ' blnSuccess False and an empty value.
    If SRC.FMT(Idx) = SF_NARROW Then
      If Not blnLastVal Then
        If Not IsOPHValueRead(Idx, strTag, DTM2, AgrFun, strMVal, blnSuccess) Then Exit Sub
      Else
        ' Passing "LAST" makes IsOPHValueRead build a last-value query, whatever aggregate was
        ' requested.
        If Not IsOPHValueRead(Idx, strTag, DTM2, "LAST", strMVal, blnSuccess) Then Exit Sub
      End If
    Else
      ErrBeep()
      Exit Sub
    End If

    ' A query that runs but returns an empty string still counts as a failure.
    blnSuccess = (strMVal <> "")

Compute_Error:
  End Sub

  '-----------------------------------------------------------------------------


  Public Sub ReadMySQLServerVal(Idx As Integer, strTag As String, DTM2 As Date, blnLastVal As Boolean, AgrFun As String,
                                ByRef strMVal As String, ByRef blnSuccess As Boolean)

    Dim strQ As String = ""

    strMVal = ""
    blnSuccess = False
    ' Without a connection, the sub returns an empty value and blnSuccess False.
    If Not IsMySQLServerOpen(Idx) Then Exit Sub

    If SRC.FMT(Idx) = SF_NARROW Then
      strQ = GetMySQLServerCommonMValSQL(Idx, strTag, DTM2, blnLastVal, AgrFun)
    Else
      ErrBeep()
      Exit Sub
    End If

    ' Unlike the history-server reader, blnSuccess here comes straight from RetrieveStrValue, so
    ' an empty result can still report success.
    strMVal = RetrieveStrValue(SRC.Ole(Idx), strQ, False, blnSuccess)

  End Sub

  '-----------------------------------------------------------------------------

  Public Function IsOPHValueRead(IdxS As Integer, strTag As String, DTM2 As Date, AgrFun As String,
                               ByRef strMVal As String, ByRef blnSuccess As Boolean) As Boolean

    Dim strQ As String
    Dim blnLastVal As Boolean

    blnSuccess = False
    If strTag = "" Then Exit Function
    If Not IsOPHServerOpen(IdxS) Then Exit Function

    If SRC.FMT(IdxS) = SF_NARROW Then
      ' An empty aggregate is treated the same as "LAST", which selects a last-value query.
      blnLastVal = (AgrFun = "" OrElse AgrFun = "LAST")
      strQ = GetOPHServerCommonMValSQL(IdxS, strTag, DTM2, blnLastVal, AgrFun)
      strMVal = RetrieveStrValue(SRC.Ole(IdxS), strQ, False, blnSuccess)
    Else
      ErrBeep()
    End If

    Return blnSuccess
  End Function

  '-----------------------------------------------------------------------------

  Public Function IsOPHServerOpen(Idx As Integer) As Boolean

    ' Errors during the login are ignored, so the result depends only on whether SRC.Ole now holds
    ' a connection object.
    On Error Resume Next

    ' The login keeps its connection in SRC.Ole.
    If SRC.Ole(Idx) Is Nothing Then
      ' The empty literal is passed for ErrDesc, so the login's error message is discarded here.
      If Not LoginOPHServer(SRC.USR(Idx), SRC.Cnn(Idx), SRC.PSW(Idx), SRC.SRV(Idx), SRC.Ole(Idx), "") Then Exit Function
    End If

    Return (SRC.Ole(Idx) IsNot Nothing)

  End Function

  '-----------------------------------------------------------------------------

  Public Function LoginOPHServer(strUser As String, strDataSource As String, strPass As String, strLocation As String,
                                 ByRef Cnn As OleDb.OleDbConnection, ByRef ErrDesc As String) As Boolean

    Dim OphProvider As String
    Dim strCnn As String

    ' The cursor is saved before the wait cursor is shown, and the Finally block puts it back even
    ' if building the connection fails.
    StoreCursor()
    CursorWait2Current()
    ErrDesc = ""

    Try

      OphProvider = "Ovation Process Historian OLE DB Provider"
      strCnn = "Provider=" & OphProvider & "; Persist Security Info=False; User ID=" & strUser
      ' SRC.Cnn supplies the data source and SRC.SRV the location, in the order that
      ' IsOPHServerOpen and IsValidOPHServer pass them.
      strCnn &= "; Data source=" & strDataSource & "; Location=" & strLocation & "; Mode=ReadWrite;Password=" & strPass & ";"
      ' Constructing an OleDbConnection does not open it, so success only means that the
      ' connection string was accepted.
      Cnn = New OleDb.OleDbConnection(strCnn)

    Catch ex As Exception
      Cnn = Nothing
      ErrDesc = ex.Message
    Finally
      RestoreCursor()
    End Try

    Return Not IsNothing(Cnn)
  End Function

  '-----------------------------------------------------------------------------


  Public Function IsValidOPHServer(Frm As Form, Idx As Integer, ByRef Mess As String) As Boolean

    Dim Btxt As String

    On Error GoTo Compute_Error

    Mess = ""
    Btxt = ""

    If SRC.Obj(Idx) Is Nothing Then
      ' When the login fails, Mess becomes two localized texts plus the source ID, followed by the
      ' provider's own error text.
      If Not LoginOPHServer(SRC.USR(Idx), SRC.Cnn(Idx), SRC.PSW(Idx), SRC.SRV(Idx), SRC.Ole(Idx), Mess) Then
        Btxt = Msg(2312, -1) & " "
        Mess = Btxt & Msg(719, -1) & " " & SRC.ID(Idx) & " ... " & Mess
      End If
    End If

    ' The message bar is cleared on every path that reaches this line, including a failed login.
    MessBar(Frm, "", MessBarType.Regular)

    Return (Trim(Mess) = "")

Compute_Error:
    ' After an error the function returns its default value, False.
    If Err().Number <> 0 Then ErrBeep()
  End Function

  '-----------------------------------------------------------------------------

  Public Sub ReadOPHServerUnit(Idx As Integer, strTag As String, ByRef strMUnit As String, ByRef blnSuccess As Boolean)

    Dim strQ As String

    strMUnit = ""
    blnSuccess = False
    If strTag = "" Then Exit Sub
    ' An empty message literal is passed, so any login error text is dropped and only the
    ' True/False result is used.
    If Not IsValidOPHServer(Nothing, Idx, "") Then Exit Sub

    strQ = GetOPHServerTagunitSQL(Idx, strTag)
    strMUnit = RetrieveStrValue(SRC.Ole(Idx), strQ, False, blnSuccess)

    blnSuccess = (strMUnit <> "")

  End Sub

  '-----------------------------------------------------------------------------


  Public Function ListOPHServerTags(Idx As Integer, ByRef TagList() As String) As Long

    Dim strS As String
    Dim ii, [iN], ErrCode As Integer
    Dim ErrName, ErrDescr As String
    Dim ArrRes(,) As String
    Dim ResDS As DataSet

    On Error GoTo Compute_Error

    ErrName = "ListOPHServerTags"

    ' TagList keeps a single empty element on every early exit, which callers check for.
    ReDim TagList(0)
    If Not IsValidOPHServer(Nothing, Idx, "") Then Exit Function

    strS = GetOPHServerTaglistSQL()

    ReDim ArrRes(-1, -1)
    ResDS = GetDataset(SRC.Ole(Idx), strS)
    ReadAllCols(ResDS, ArrRes)
    ' An empty first cell means the query returned no tags, and the function returns 0 with the
    ' empty list.
    If ArrRes(0, 0) = "" Then Exit Function

    ' The first dimension counts rows, and only column 0, the tag name, is copied.
    [iN] = UBound(ArrRes)
    ReDim TagList([iN])

    For ii = 0 To [iN]
      TagList(ii) = ArrRes(ii, 0)
    Next ii

    SortAndOrderVector(0, TagList)

' Normal completion also falls through to this label, where Err().Number is 0, so the function
' returns 0 on success and the error code otherwise.
Compute_Error:
    ErrCode = Err().Number
    ErrDescr = Err().Description
    If ErrCode <> 0 Then SaveDebug(ErrCode & " - " & ErrDescr & ": " & ErrName)

    Return ErrCode
  End Function

  '-----------------------------------------------------------------------------

  Public Sub OPHServerTagArray(Idx As Integer, ByRef TagArr2d(,) As String)

    Dim mI As Integer
    Dim TagList() As String = {}

    ReDim TagArr2d(0, 0)
    If ListOPHServerTags(Idx, TagList) <> 0 Then Exit Sub
    ' Both a nonzero error code and an empty list leave TagArr2d as a single empty cell.
    If Trim(TagList(0)) = "" Then Exit Sub

    ReDim TagArr2d(UBound(TagList), 0)
    For mI = 0 To UBound(TagList)
      TagArr2d(mI, 0) = TagList(mI)
    Next mI

  End Sub

  '-----------------------------------------------------------------------------

  Public Sub TxtFileColumns(IdxS As Integer, ByRef i1 As Integer, ByRef strDateCol As String,
                            ByRef i2 As Integer, ByRef strTagCol As String, ByRef i3 As Integer, ByRef strValCol As String)

    Dim mI, NT As Integer

    i1 = 0
    i2 = 0
    i3 = 0
    strDateCol = "DATUM"
    strTagCol = ""
    strValCol = ""

    ' A result of 0 means that the header in FirstRow lacks that name; the tag and value columns
    ' come from the source settings.
    i1 = GetVectorIdx(1, strDateCol, TSRC(IdxS).FirstRow)
    i2 = GetVectorIdx(1, SRC.TCOL(IdxS), TSRC(IdxS).FirstRow)
    i3 = GetVectorIdx(1, SRC.VCOL(IdxS), TSRC(IdxS).FirstRow)

    If (i2 = 0) Or (i3 = 0) Then Exit Sub

    NT = UBound(TSRC(IdxS).FirstRow)
    strTagCol = TSRC(IdxS).FirstRow(i2)
    strValCol = TSRC(IdxS).FirstRow(i3)

    ' When no DATUM header exists, the first column other than the tag and value columns becomes
    ' the date column. For example, with the tag at 2 and the value at 3, column 1 is chosen.
    ' Column 0 is never chosen.
    If i1 = 0 Then
      strDateCol = ""
      For mI = 1 To NT
        Select Case mI
          Case i2, i3

          Case Else
            i1 = mI
            strDateCol = TSRC(IdxS).FirstRow(mI)
            Exit For
        End Select
      Next mI
    End If

  End Sub

  '-----------------------------------------------------------------------------

  Public Function GetLatestDate(Idx As Integer) As Date

    ' DBF sources, and text sources in other formats, return today's date.
    Dim dtm As Date = Today
    Dim strF As String
    Dim blnOK As Boolean

    Select Case SRC.src(Idx)

      Case SourceTP.DBF

      Case SourceTP.Text

        If SRC.FMT(Idx) = 1 Then

          If BDT.BalTime2 <> "" Then
            dtm = GetWinDateTime(BDT.BalTime2, blnOK)
          Else
            ' GetLatestTextFile returns the file's date through dtm. .TXT files are searched first
            ' and .CSV only if none is found.
            strF = GetLatestTextFile(SRC.Cnn(Idx), SRC.VTAB(Idx), ".TXT", dtm)
            blnOK = (strF <> "")
            If Not blnOK Then strF = GetLatestTextFile(SRC.Cnn(Idx), SRC.VTAB(Idx), ".CSV", dtm)
            blnOK = (strF <> "")
            If blnOK Then
              ' The file date is moved to the end of its window with GetEndDtm, unless the search
              ' left dtm at Date.MinValue.
              If dtm > Date.MinValue Then dtm = GetEndDtm(dtm)
            End If
          End If

        End If

    End Select

    Return dtm

  End Function

  '-----------------------------------------------------------------------------


  Public Sub CalcImportDates(IdxS As Integer, Datum2 As Date, ByRef DTM1 As Date, ByRef DTM2 As Date)

    ' STAMP 0 treats Datum2 as the end of its period, so the window runs from its beginning up to
    ' Datum2.
    If SRC.STAMP(IdxS) = 0 Then

      DTM1 = GetBegDtm(Datum2)
      DTM2 = Datum2

    Else

      If SRC.STAMP(IdxS) = 1 Then
        ' STAMP 1 centres the window on Datum2, reaching half the balance step either side. For
        ' example, with BalStep 60 and Datum2 at 10:00, the window runs from 09:30 to 10:30.
        DTM1 = DateAdd("s", -BDT.BalStep * 60 / 2, Datum2)
        DTM2 = DateAdd("s", BDT.BalStep * 60 / 2, Datum2)
      Else
        ' Any other STAMP value treats Datum2 as the start of the window.
        DTM1 = Datum2
        DTM2 = GetEndDtm(Datum2)
      End If
    End If

  End Sub

  ''' <summary>Moves both ends of a time window by the same number of seconds.</summary>
  Public Sub ShiftBothDatums(Seconds As Integer, ByRef DTM1 As Date, ByRef DTM2 As Date)
    ' The length of the window is unchanged, and negative Seconds moves it earlier.
    DTM1 = DTM1.AddSeconds(Seconds)
    DTM2 = DTM2.AddSeconds(Seconds)
  End Sub

  '-----------------------------------------------------------------------------

  Public Sub TakeHistDataOld(DTM1 As Date, blnSaveNewBDT As Boolean, ByRef Success As Boolean)

    '  Prepise latest data hodnoty z historie pro specifikovane ED do properties daneho datasetu.
    '  V natazeni dat se pokracuje i v pripade, ze vsechna data z nejakeho tagu nejsou na historii dispo.

    Dim dblVal, MINQ As Double
    Dim NP As Integer
    Dim arrQTP() As String = {}
    Dim arrQID() As String = {}
    Dim arrCID() As String = {}
    Dim arrName() As String = {}
    Dim arrDesc() As String = {}
    Dim arrValue() As Double = {}
    Dim arrFormat() As String = {}
    Dim arrUnit() As String = {}
    Dim arrTagID() As String = {}
    Dim arrTagUt() As String = {}
    ' Values are read at the end of the window that contains DTM1.
    Dim DTM2 As Date = GetEndDtm(DTM1)
    Dim OldTarget As String

    Success = False
    If TRG.n = 0 Then ReadTargets("")

    If TRG.n = 0 Then
      ErrBeep()
      Exit Sub
    Else

      OldTarget = BDT.ExpTarget

      ' An empty export target is temporarily replaced by the first target so that the parameters
      ' can be retrieved, and the original target is restored straight afterwards.
      If BDT.ExpTarget = "" Then BDT.ExpTarget = TRG.ID(1)
      ReDim arrName(0)
      NP = RetrieveVarParams(arrName, arrDesc, arrValue, arrFormat, arrUnit, MINQ, arrTagID, arrTagUt,
                             arrQTP, arrQID, arrCID)

      BDT.ExpTarget = OldTarget
      CloseTargets()

      If NP <> 0 Then
        ErrBeep()
        Exit Sub
      Else

        Dim blnReadM As Boolean
        Dim QTP As String = ""
        Dim strStatusM As String = ""
        Dim ValueM As String = ""
        Dim ValX As String = ""
        Dim ValY As String = ""
        Dim OldBDT As TypeBDT = CType(CloneObj(BDT), TypeBDT)
        Dim QID, CID As Integer
        Dim Idx, NT, NV As Integer
        Dim Mess, KpCapt As String

        NT = UBound(arrName)
        NV = 0
        For Idx = 0 To NT

          QTP = arrQTP(Idx)
          QID = CInt(Val(arrQID(Idx)))
          CID = CInt(Val(arrCID(Idx)))

          Dim strRawM As String = ""
          Dim strT As String = GetValType(QTP, QID, CID)
          ' Only variables with format "M" whose value type is also "M" get a query string. The
          ' other branches leave strRawM empty, so those variables are not read.
          If (arrFormat(Idx) = "M" And strT = "M") Then
            strRawM = "MVAL"
          Else
            If (arrFormat(Idx) = "C" And strT = "N") Then
            ElseIf (arrFormat(Idx) = "C" And strT = "F") Then
            ElseIf (arrFormat(Idx) = "E") Then
              strRawM = ""
            End If
          End If

          If strRawM <> "" Then
            blnReadM = IsHistValueRead_Var4(QTP, QID, CID, DTM2, False, "", strRawM, strStatusM, ValueM, ValX, ValY)
          Else
            blnReadM = False
          End If

          If blnReadM Then

            ' Only values that parse as numbers are written, and NV counts them; a failed read
            ' leaves the variable unchanged.
            If (IsAppDbl(ValueM, dblVal)) Then
              SetVarInpValue(QTP, QID, CID, dblVal)
              NV += 1
            End If
          End If

        Next Idx

        If NV = 0 Then
          ErrBeep()
          CloseHistory(False)
          Exit Sub
        Else

          KpCapt = GetTaskCapt(False, False)
          Mess = Msg(808, -1) & vbNewLine & Msg(789, -1)

          ' When saving is not requested, the values written in the loop stay in the task unsaved,
          ' and no question is asked.
          If Not blnSaveNewBDT Then
          ElseIf AnswerIsYes(KpCapt, Mess, 1) Then

            Dim OldName As String = WRK.JustName
            ' The backup and save use the name with "@MC" pruned. The original name is put back
            ' after saving.
            WRK.JustName = PrunedText(WRK.JustName, "@MC")
            If Not FileBackUp(WRK.Path & WRK.JustName & ".BDT", ".BAK") Then ErrBeep()

            BDT.BalTime2 = TSK.AutoTime2
            Task_Save()

            BDT.Solved = False
            ' After the save, the task is marked unsolved and becomes the previous-state snapshot,
            ' and the old result and warning files are deleted.
            BDT_Prev = CType(CloneObj(BDT), TypeBDT)
            Mess = Msg(676, -1)
            ShowInfo(Mess, GetTaskCapt(False, True))
            WRK.JustName = OldName
            KillFile(RF.Res)
            KillFile(RF.Wrn)
          Else
            ' If the user declines, the task is restored from the clone taken before the loop.
            BDT = CType(CloneObj(OldBDT), TypeBDT)

          End If

          CloseHistory(False)
          Success = True

        End If
      End If
    End If

  End Sub

  '-----------------------------------------------------------------------------

  Public Sub TakeHistData(DTM1 As Date, blnSaveNewBDT As Boolean, ByRef Success As Boolean)

    '  Prepise latest data hodnoty z historie pro specifikovane ED do properties daneho datasetu.
    '  V natazeni dat se pokracuje i v pripade, ze vsechna data z nejakeho tagu nejsou na historii dispo.

    Dim Offset1, Offset2, ActVal As Double
    Dim DTM2 As Date
    Dim TT(-1, -1) As Object
    Dim TD(-1, -1) As Object
    Dim NP, Idx, NV, NR, NC, IV, IT As Integer
    Dim File, TABLE, NxtTag, OffsetM, VarType, strStatusM As String
    Dim ErrVal As Double
    Dim ValueM As String = ""
    Dim ValY As String = ""
    Dim ValX As String = ""
    Dim Variab As String
    Dim blnReadM As Boolean
    Dim Mess, KpCapt As String
    Dim OldBDT As TypeBDT

    Success = False
    DTM1 = DTM1
    DTM2 = GetEndDtm(DTM1)
    OldBDT = CType(CloneObj(BDT), TypeBDT)

    NP = RetrieveTaskParams(TT)

    If NP <> 0 Then Exit Sub

    ' Arrays are reference types, so TD and TT are the same table and edits through TD also change
    ' TT.
    TD = TT
    NV = UBound(TD, 1)
    NC = UBound(TD, 2)
    NR = 0

    ' Rows run from 1. Columns 0 to 8 hold the file code, table, variable type, offset mode,
    ' Offset1, ValY, Offset2, ActVal and ValX.
    For Idx = 1 To NV

      File = TD(Idx, 0).ToString()
      TABLE = TD(Idx, 1).ToString()
      NxtTag = ""
      blnReadM = (TABLE <> "")

      ' Only the listed file codes are read, and only when their table name is non-empty.
      Select Case File
        Case "M", "MF", "HF", "S"
        Case "C"
        Case "T", "P", "X", "EPS", "V"
        Case Else
          blnReadM = False
      End Select

      If blnReadM Then

        VarType = TD(Idx, 2).ToString()
        OffsetM = TD(Idx, 3).ToString()
        IsAppDbl(TD(Idx, 4).ToString(), Offset1)
        ValY = TD(Idx, 5).ToString()
        IsAppDbl(TD(Idx, 6).ToString(), Offset2)
        IsAppDbl(TD(Idx, 7).ToString(), ActVal)
        ValX = TD(Idx, 8).ToString()

        ' Only the first character of the offset mode is kept, and that is the value compared with
        ' "F" after the read.
        OffsetM = Left(OffsetM, 1)
        ErrVal = GetErrVal(OffsetM, ValY)
        IV = GetVarPos(File, TABLE, "")
        IT = 0
        ' A "C" entry has the form name<table>. For example, "ABC<T1>" gives the tag "ABC", found
        ' among "C" variables, and the table "T1", found among "S" variables. If the tag is
        ' missing, the row is skipped.
        If File = "C" Then
          Variab = "[" & TABLE
          NxtTag = GetSubstring(Variab, "[", "<", 0, 0)
          TABLE = GetSubstring(TABLE, "<", ">", 0, 0)
          IV = GetVarPos("S", TABLE, "")
          IT = GetVarPos(File, "", Trim(NxtTag))
          If IT = 0 Then IV = 0
        Else
          Idx = Idx
        End If

        If IV > 0 Then

          strStatusM = "MVAL"

          blnReadM = IsHistValueRead_Var4(File, IV, IT, DTM2, False, "", strStatusM, OffsetM, ValueM, ValX, "")

          If (blnReadM) And (OffsetM <> "F") Then
            If (IsAppDbl(ValueM, Offset1)) Then
              ' The value read replaces column 4 (Offset1), converted back to text by CStr.
              TD(Idx, 4) = CStr(Offset1)
              NR += 1
            End If
          End If

        Else
          IV = IV
        End If
      End If

    Next Idx

    If NR = 0 Then
      ErrBeep()
    Else

      ' The edited table is written back to the task before the user is asked whether to save.
      NP = PassTaskParams(TD, False)

      KpCapt = GetTaskCapt(False, False)
      ' GetNonblank falls back to "Continue?" when message 2343 is blank.
      Mess = Msg(808, -1) & vbNewLine & GetNonblank(Msg(2343, -1), "Continue?")

      If Not blnSaveNewBDT Then
      ElseIf AnswerIsYes(KpCapt, Mess, 1) Then

        Variab = WRK.JustName
        WRK.JustName = PrunedText(WRK.JustName, "@MC")
        If Not FileBackUp(WRK.Path & WRK.JustName & ".BDT", ".BAK") Then ErrBeep()

        BDT.BalTime2 = TSK.AutoTime2
        Task_Save()
        BDT.Solved = False
        BDT_Prev = CType(CloneObj(BDT), TypeBDT)
        Mess = Msg(676, -1)
        ShowInfo(Mess, GetTaskCapt(False, True))
        WRK.JustName = Variab
        KillFile(RF.Res)
        KillFile(RF.Wrn)
      Else
        BDT = CType(CloneObj(OldBDT), TypeBDT)

      End If

      CloseHistory(False)

      Success = True

    End If

  End Sub

  '-----------------------------------------------------------------------------

  Public Function IsSrcStatusOK(StatusText As String, ColType As String, ByRef StatOper As String, ByRef StatValue As String) As Boolean

    Dim StatNum As Double
    Dim n, mI, iP As Integer
    Dim KeepGoing As Boolean
    Dim strV, strS As String
    Dim StrO As String = ""
    Dim StatList() As String = {}

    StatOper = ""
    StatValue = ""

    ' Two-character operators come first, so ">=" is not taken as ">" followed by "=".
    StatList = {">=", "<=", "<>", ">", "<", "="}

    strS = Trim(StatusText)
    n = UBound(StatList)
    strV = strS

    iP = 0
    For mI = 0 To n
      StrO = StatList(mI)
      ' The search is case-sensitive, and only an operator at position 1 counts. For example,
      ' ">=5" gives the operator ">=" and the value "5".
      iP = InStr(strS, StrO, CompareMethod.Binary)
      If iP = 1 Then
        strV = Mid(strS, Len(StrO) + 1)
        Exit For
      End If
    Next mI

    ' Text with no leading operator is compared with "=" and keeps its whole trimmed text as the
    ' value.
    If iP = 0 Then StrO = "="

    StatOper = StrO
    StatValue = strV

    KeepGoing = False

    ' "N" columns need a numeric value and "T" columns a non-empty one; any other column type
    ' fails.
    Select Case ColType

      Case "N"
        KeepGoing = IsAppDbl(strV, StatNum)

      Case "T"
        KeepGoing = (strV <> "")

      Case Else
        KeepGoing = False

    End Select

    Return KeepGoing
  End Function

  '-----------------------------------------------------------------------------

End Module
End Namespace
