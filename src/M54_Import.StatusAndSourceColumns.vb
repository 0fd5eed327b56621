' Builds SQL fragments for status columns, finds the columns each kind of data source offers,
' locates dated text files and reads their headers, and pulls block, tag and unit data from SQL
' Server. Every method takes a source index into the shared src arrays and reads that source's
' settings from them. ImportStatus and ExportStatus both ask IsStatColNumeric whether their value
' must be quoted. SourceColumns picks a per-kind check and column reader by src.src and hands
' Excel sources to SheetTagsKnown. The three SQL Server readers fill a SQLServerImporter whose
' connection string comes from SQLServerConnectionString.
Namespace Torlafen.Net
Partial Module M54_Import

   ''' <summary>
   ''' Returns in ImpStatus a condition to append after the status column: an operator and a number
   ''' for numeric columns, or a quoted equality, IN or NOT IN list for text. The operator REo and
   ''' value REv come from parsing src.QVAL with IsSrcStatusOK. Text statuses are ranked in the
   ''' order GOOD, DOUBTFUL, BAD, and the operator picks a slice of that list.
   ''' </summary>
   Public Sub ImportStatus(IdxS As Integer, ByRef ImpStatus As String)
      '------------------------------------------
      ' IN:  function computes a status SQL code
      ' IN:  the non-empty elements in the input structures imply
      '      that we want to use the status in the
      '      data source, given in column QCol 
      '      After import rows are filtered by status range QVal
      ' OUT: the "values" in the argument list need to be quoted
      '------------------------------------------
      Dim b1 As Boolean
      Dim b2 As Boolean
      Dim b3 As Boolean
      Dim REo As String = ""
      Dim REv As String = ""
      Dim iEv As Double

      Dim StatVect() As String
      Dim strStat As String
      Dim strType As String
      Dim strCode As String

      Dim idx As Integer
      Dim lovect As Integer

      ' Cleared first, so every early exit returns an empty string, which adds no status filter.
      ImpStatus = ""
      If src.QCOL(IdxS) = "" Then Exit Sub
      If src.QTP(IdxS) = "" Then Exit Sub

      Dim CopyOfImp() As String
      ReDim CopyOfImp(-1)

      strCode = UCase(src.QVAL(IdxS))
      ' Only the first letter of the configured type counts, so for example "Text" and "T" both
      ' give "T".
      strType = Left(UCase(src.QTP(IdxS)), 1)

      ' The Boolean result is not consulted here; the call counts as usable only when both the
      ' operator and the value came back non-empty.
      b1 = IsSrcStatusOK(strCode, strType, REo, REv)
      If REo = "" Then Exit Sub
      If REv = "" Then Exit Sub

      b2 = IsStatColNumeric(IdxS)
      b3 = IsAppDbl(REv, iEv)
      ' src.QTP is rewritten in the shared state to "T", or to "N" when both the column and the
      ' value are numeric. If the column is numeric but the value is not, the sub exits with an
      ' empty result and src.QTP is left as "T".
      src.QTP(IdxS) = "T"
      If b2 Then
         If Not b3 Then Exit Sub
         src.QTP(IdxS) = "N"
      End If

      strType = src.QTP(IdxS)
      If src.QTP(IdxS) = "N" Then
         ' Numeric case, where operator and value are joined directly. For example, ">=" and "2"
         ' give ">=2 ".
         ImpStatus = REo & REv & " "
      Else
         StatVect = {"GOOD", "DOUBTFUL", "BAD"}
         ' REv is split at commas, and from here on only the element at index 1 of CopyOfImp is
         ' used as the status value.
         LineDemount(REv, CopyOfImp, ",", "")
         lovect = UBound(CopyOfImp)
         If lovect > 1 Then lovect = 1
         REv = CopyOfImp(1)
         idx = GetVarVectorIdx(0, REv, StatVect)
         ' A name outside the three ranked statuses becomes a one-entry list with idx -2. Such a
         ' name is accepted only with "=" or "<>", because every other operator exits here and
         ' ranking has no meaning for it.
         If idx = -1 Then
            idx = idx - 1
            StatVect = {REv}
            If REo = "=" Then
            ElseIf REo = "<>" Then
            Else
               Exit Sub
            End If
         End If

         ' ">" keeps the entries before idx, which are the better ones. For example, ">DOUBTFUL"
         ' (idx 1) leaves {GOOD}. ">GOOD" (idx 0) leaves all three entries.
         If REo = ">" Then
            If idx > 0 Then
               ReDim Preserve StatVect(idx - 1)
            End If

         ElseIf REo = ">=" Then
            ' ">=" keeps the entries up to and including idx. For example, ">=DOUBTFUL" leaves
            ' {GOOD, DOUBTFUL}.
            ReDim Preserve StatVect(idx)

         ElseIf REo = "<=" Then
            If idx > 0 Then
               DelItemsVect(StatVect, 0, idx - 1)
            End If

         ElseIf REo = "<>" Then
            If idx > -1 Then
               DelItemsVect(StatVect, idx, 1)
            End If

         ElseIf REo = "<" Then
            If idx < 0 Then
            ElseIf idx = UBound(StatVect) Then
            Else
               DelItemsVect(StatVect, 0, idx)
            End If
         Else
         End If

         ' Single quotes are doubled so each value can sit inside an SQL string literal. For
         ' example, O'K becomes O''K and is emitted as 'O''K'.
         REv = Replace(REv, "'", "''")
         If StatVect IsNot Nothing Then
            For iEsc As Integer = 0 To UBound(StatVect)
               StatVect(iEsc) = Replace(StatVect(iEsc), "'", "''")
            Next
         End If

         ' Output shapes: "='GOOD' " for "=", " NOT IN ('BAD') " for "<>", and for the other
         ' operators " IN ('GOOD','DOUBTFUL') " built from the remaining StatVect entries.
         If REo = "=" Then
            ImpStatus = REo & "'" & REv & "' "
         Else
            If REo = "<>" Then
               ImpStatus = " NOT IN ('" & REv & "') "
            Else
               REv = "'" & JoinStrings3("','", StatVect) & "'"
               ImpStatus = " IN (" & REv & ") "
            End If
         End If
         If strType = "N" Then CancelCode(ImpStatus, "'")
      End If

   End Sub

   ''' <summary>
   ''' Returns in ExpStatus the status value to write on export. It is derived from the level
   ''' returned by GetMinQ and the scale top StatusMax. It is empty when the status column or type
   ''' is unset, or when StatusMax is not positive. It is quoted when the column is not numeric.
   ''' </summary>
   Public Sub ExportStatus(IdxS As Integer,
                           IdxT As Integer,
                           StatusMax As Double,
                           ByRef ExpStatus As String)
      '--------------------------------------------------------------
      ' IN:  IdxS is the index into src to the data source column
      '--------------------------------------------------------------
      ExpStatus = ""
      If src.QCOL(IdxS) = "" Then Exit Sub
      If src.QTP(IdxS) = "" Then Exit Sub
      If IsLEZero(StatusMax) Then Exit Sub

      Dim StLevel As Double = GetMinQ()
      Dim StatusVal As Double
      Dim blnNumeric As Boolean

      Select Case StatusMax
         Case Is <= 0
            ExpStatus = ""
            Exit Sub
         ' A scale of at most 1 is all-or-nothing. The result is "100" when the level reaches no
         ' higher than StatusMax, and empty otherwise.
         Case Is <= 1
            ExpStatus = IIf(StLevel <= StatusMax, "100", "").ToString
         Case Else
            If StLevel <= 1 Then
               ExpStatus = "100"
            ElseIf StLevel < StatusMax Then
               ' Maps level 1 to 100 and falls linearly toward 0 at StatusMax. For example,
               ' StatusMax 5 and StLevel 3 give 100 - (100/4)*2 = 50. A level at or above
               ' StatusMax gives an empty value.
               StatusVal = 100 - (100 / (StatusMax - 1)) * (StLevel - 1)
               ' Str puts a leading space before positive numbers, and Trim removes it.
               ExpStatus = Trim(Str(StatusVal))
            Else
               ExpStatus = ""
            End If
      End Select
      blnNumeric = IsStatColNumeric(IdxS)
      ' Quoting also applies to an empty result, which turns into ''.
      If Not blnNumeric Then
         ExpStatus = "'" & ExpStatus & "'"
      End If
   End Sub

   ''' <summary>
   ''' Starts from src.QTP = "N" as the answer. When GetColTypeSQL supplies a query and
   ''' RetrieveStrValue succeeds on the source's connection, that answer is replaced by whether the
   ''' returned type is exactly "NUMBER".
   ''' </summary>
   Function IsStatColNumeric(IdxS As Integer) As Boolean

      IsStatColNumeric = (src.QTP(IdxS) = "N")

      Dim b1 As Boolean
      Dim ColType As String
      Dim strSQL As String = GetColTypeSQL(src.src(IdxS), src.VTAB(IdxS), src.QCOL(IdxS))
      If strSQL = "" Then Exit Function

      ColType = RetrieveStrValue(src.Ole(IdxS), strSQL, False, b1)
      If Not b1 Then Exit Function

      Return (ColType = "NUMBER")
   End Function

   ''' <summary>
   ''' Dispatches on the source kind in src.src. For each kind it confirms the connection or file
   ''' and the table, then fills Columns and ColTypes. SrcAccessible turns True only after those
   ''' checks pass. ErrMess is filled only by the Oracle and SQL Server branches; the other kinds
   ''' report failure through SrcAccessible alone. An exception ends the call, and SrcAccessible
   ''' keeps the value it had reached.
   ''' </summary>
   Public Sub SourceColumns(SrcIdx As Integer,
                            ByRef SrcAccessible As Boolean,
                            ByRef ErrMess As String,
                            ByRef Columns() As String,
                            Optional ByRef ColTypes() As String = Nothing)
      '-------------------------------------------
      ' Mode 1|2 / Ora|SQLS
      ' Deliver all columns for a given table.
      ' IN:  "SrcIdx" is the index of the source
      ' OUT: SrcAccessible - TRUE=success
      '      ErrMess - error message on failure
      '      ColTypes - the .NET type of the column
      '-------------------------------------------
      Dim SrcIsOpen As Boolean = False
      Dim SrcIsValid As Boolean = False
      ' Outputs are reset first, so any early exit leaves not-accessible, no columns and no types.
      SrcAccessible = False
      Columns = Nothing
      ColTypes = Nothing
      ErrMess = ""

      Dim dtmNow As Date = Now()
      ' The date that picks year-suffixed Oracle tables and dated DBF files, derived from the
      ' current time by GetBegDtm.
      Dim dtmFileDt As Date = GetBegDtm(dtmNow)
      Dim strErr As String = ""
      Dim strMess As String = ""
      Dim idx As Integer = SrcIdx
      Dim strTab As String = ""

      Try
         Select Case src.src(idx)
            Case SRC_ORA
               SrcIsValid = True
               ' G_OraClient chooses which connection object serves Oracle, src.Ole or src.Ora.
               ' The same flag is tested again for the table check and the column read, so all
               ' three steps use one connection.
               If G_OraClient Then
                  If src.Ole(idx) Is Nothing Then SrcIsValid = False
               Else
                  If src.Ora(idx) Is Nothing Then SrcIsValid = False
               End If
               If Not SrcIsValid Then
                  SrcIsValid = IsValidOracle(Nothing, idx, strErr, strMess)
               End If
               If Not SrcIsValid Then
                  ErrMess = Msg(859) & " """ & src.ID(idx) & """"
                  Exit Sub
               End If

               ' Narrow sources use src.VTAB as the table name. Other formats append "_" and the
               ' four-digit year of dtmFileDt.
               If src.FMT(idx) = SF_NARROW Then
                  strTab = src.VTAB(idx)
               Else
                  strTab = src.VTAB(idx) & "_" & Format(dtmFileDt, "yyyy")
               End If
               If G_OraClient Then
                  SrcIsOpen = OraTabPresent(src.Ole(idx), strTab)
               Else
                  SrcIsOpen = OraTabPresent(src.Ora(idx), strTab)
               End If
               If Not SrcIsOpen Then
                  strErr = Msg(1157) & " " & src.ID(idx) & "; " & Msg(960) & strTab & "'."
                  ErrMess = strErr
                  Exit Sub
               End If

               ' Set before the column read, so a present table counts as accessible even if no
               ' columns come back.
               SrcAccessible = True
               If G_OraClient Then
                  GetOraTableColumns(src.SRV(idx), strTab, src.Ole(idx), Columns, ColTypes)
               Else
                  GetOraTableColumns(src.SRV(idx), strTab, src.Ora(idx), Columns, ColTypes)
               End If

            Case SRC_SQLS
               ' Whether the SQL Server source is usable is judged by src.Ole being set after the
               ' validation attempt, not by the attempt's return value.
               If src.Ole(idx) Is Nothing Then
                  SrcIsValid = IsValidSQLServer(Nothing, SrcIdx, strErr, strMess)
               End If
               If src.Ole(idx) Is Nothing Then
                  ErrMess = Msg(881) & " """ & src.ID(idx) & """"
                  Exit Sub
               End If
               strTab = src.VTAB(idx)
               SrcIsOpen = SqlTabPresent(src.Ole(idx), strTab)
               If Not SrcIsOpen Then
                  strErr = Msg(1157) & " " & src.ID(idx) & "; " & Msg(1428) & strTab & "'"
                  ErrMess = strErr
                  Exit Sub
               End If
               SrcAccessible = True
               ' Columns are read from the fixed schema "DBO".
               GetSQLTableColumns("DBO", strTab, src.Ole(idx), Columns, ColTypes)

            Case SRC_ACC
               ' For Access, src.Cnn holds the database file path. A missing file ends the call
               ' before any connection is tried.
               If Not FilePresent(src.Cnn(idx)) Then
                  strErr = Msg(1157) & " " & src.ID(idx) & "; " & Msg(978) & " '" & src.Cnn(idx) & "' " & Msg(488)
                  Exit Sub
               End If
               If src.Ole(idx) Is Nothing Then
                  SrcIsValid = IsAccessOpen(SrcIdx)
               End If
               If src.Ole(idx) Is Nothing Then
                  Exit Sub
               End If
               strTab = src.VTAB(idx)
               SrcIsOpen = MdbTabPresent(src.Ole(idx), strTab)
               If Not SrcIsOpen Then
                  strErr = Msg(1157) & " " & src.ID(idx) & "; " & Msg(1427) & strTab & "'"
                  strMess = strErr
                  Exit Sub
               End If
               SrcAccessible = True
               GetAccessTableColumns(strTab, src.Ole(idx), Columns, ColTypes)

            Case SRC_XLS
               If Not FilePresent(src.Cnn(idx)) Then
                  strErr = Msg(1157) & " " & src.ID(idx) & "; " & Msg(1283) & " '" & src.Cnn(idx) & "' " & Msg(488)
                  Exit Sub
               End If
               ' Excel checks and column reading happen in SheetTagsKnown, which fills Columns and
               ' ColTypes itself.
               SrcIsValid = SheetTagsKnown(idx, -1, strErr, Columns, ColTypes)
               If Not SrcIsValid Then Exit Sub
               SrcAccessible = True

            Case SRC_DBF
               Dim DbfPath, DbfName As String
               DbfPath = ""
               ' Narrow DBF sources are the file src.VTAB & ".DBF" in the folder src.Cnn. For
               ' other formats, the second character of src.VTAB and dtmFileDt pick the dated file
               ' name and folder, and the table name is that file's base name.
               If src.FMT(idx) = SF_NARROW Then
                  DbfName = src.Cnn(idx) & src.VTAB(idx) & ".DBF"
                  DbfPath = src.Cnn(idx)
                  strTab = src.VTAB(idx)
               Else
                  Dim chL As String = Mid(src.VTAB(idx), 2, 1)
                  DbfName = GetNameDbf(chL, dtmFileDt)
                  strTab = BaseName(DbfName)
                  DbfPath = GetPathDbf(chL, src.Cnn(idx), dtmFileDt)
                  DbfName = DbfPath & DbfName
               End If

               If Not FilePresent(DbfName) Then
                  strErr = Msg(1157) & " " & src.ID(idx) & "; " & Msg(978) & " '" & DbfName & "' " & Msg(488)
                  Exit Sub
               End If
               ' Accessible as soon as the file exists. If IsDbfOpen then fails, Columns stays
               ' Nothing.
               SrcAccessible = True
               SrcIsOpen = IsDbfOpen(SrcIdx, DbfPath)
               If SrcIsOpen Then
                  GetDbfTableColumns(strTab, src.Ole(idx), Columns, ColTypes)

                  ' For format 1 with a named src.DCOL, that column is appended as DateTime. For
                  ' example, columns at indexes 0 to 2 gain src.DCOL at index 3.
                  If src.FMT(idx) = 1 Then
                     If Columns IsNot Nothing AndAlso src.DCOL(idx) <> "" Then
                        Dim lov As Integer = Columns.GetUpperBound(0) + 1
                        ReDim Preserve Columns(lov)
                        ReDim Preserve ColTypes(lov)
                        Columns(lov) = src.DCOL(idx)
                        ColTypes(lov) = "DateTime"
                     End If
                  End If
               End If

            Case SRC_TXT
               Dim FileName As String = ""
               If src.FMT(idx) = SF_NARROW Then
                  ' The text readers set FileName and SrcAccessible themselves; narrow and other
                  ' formats use different readers.
                  GetTxtFileColumns(src.VTAB(idx), src.Cnn(idx), FileName, SrcAccessible, Columns, ColTypes)
               Else
                  GetTxtFileColumnsCpt(src.VTAB(idx), src.Cnn(idx), FileName, SrcAccessible, Columns, ColTypes)
               End If
               If Not SrcAccessible Then
                  strErr = strErr & vbCrLf & Msg(1157) & " " & src.ID(idx) & "; " & Msg(946) & " '" & FileName & "' " & Msg(488)
                  Exit Sub
               End If

            Case SRC_INF
               '----------------------------------
               ' Infoplus Server
               '----------------------------------
               If src.Ole(idx) Is Nothing Then
                  SrcIsValid = IsValidINServer(Nothing, SrcIdx, strErr, "")
               End If
               If src.Ole(idx) Is Nothing Then Exit Sub

               strTab = src.VTAB(idx)
               SrcIsOpen = SqlTabPresent(src.Ole(idx), strTab)
               If Not SrcIsOpen Then
                  strErr = Msg(1157) & " " & src.ID(idx) & "; " & Msg(1428) & strTab & "'"
                  Exit Sub
               End If
               SrcAccessible = True

               ' These servers have no table to inspect, so the four configured names are returned
               ' in the order TCOL, DCOL, VCOL, QCOL. ColTypes gets the same length with every
               ' entry left Nothing.
               ReDim Columns(3)
               Columns(0) = src.TCOL(idx)
               Columns(1) = src.DCOL(idx)
               Columns(2) = src.VCOL(idx)
               Columns(3) = src.QCOL(idx)
               ReDim ColTypes(Columns.GetUpperBound(0))

            Case SRC_PI_
               '----------------------------------
               ' PI Server with PI SDK
               '----------------------------------

               If CFG.PISDK = 0 Then
                  ' CFG.PISDK = 0 selects the non-SDK validation; any other value uses the SDK
                  ' check.
                  SrcIsValid = IsValidPIServer(Nothing, idx, strErr, "RCN7")
                  If Not SrcIsValid Then Exit Sub
               Else
                  SrcIsValid = IsValidPIServerSDK(idx, strErr)
                  If Not SrcIsValid Then Exit Sub
               End If
               SrcAccessible = True

               ReDim Columns(3)
               Columns(0) = src.TCOL(idx)
               Columns(1) = src.DCOL(idx)
               Columns(2) = src.VCOL(idx)
               Columns(3) = src.QCOL(idx)
               ReDim ColTypes(Columns.GetUpperBound(0))

            Case SRC_PHD
               '----------------------------------
               ' PHD Server with PHD SDK
               '----------------------------------
               SrcIsValid = IsValidPHDServer(Nothing, idx, strErr)
               If Not SrcIsValid Then Exit Sub
               SrcAccessible = True

               ' Only a single empty column name is returned for this kind, which keeps Columns
               ' non-Nothing for the caller.
               ReDim Columns(0)
               Columns(0) = ""
               ReDim ColTypes(Columns.GetUpperBound(0))

            Case SRC_OPC
               '----------------------------------
               ' OPC Server with OPC DA 2.50
               ' Columns and ColTypes not given here
               '----------------------------------
               SrcIsValid = IsValidOPCServer(Nothing, idx, strErr)
               If Not SrcIsValid Then Exit Sub
               SrcAccessible = True

               ReDim Columns(0)
               Columns(0) = ""
               ReDim ColTypes(Columns.GetUpperBound(0))

            Case SRC_IP2
               '----------------------------------
               ' IP21 Server with IP21 API
               '----------------------------------
               SrcIsValid = IsValidIP21Server(Nothing, SrcIdx, strErr)
               If Not SrcIsValid Then Exit Sub
               SrcAccessible = True

               ReDim Columns(0)
               Columns(0) = ""
               ReDim ColTypes(Columns.GetUpperBound(0))

            Case SRC_LIMS
               ' LIMS is marked accessible after validation, but Columns and ColTypes stay
               ' Nothing.
               SrcIsValid = IsValidLIMSServer(Nothing, idx, strErr)
               If Not SrcIsValid Then Exit Sub
               SrcAccessible = True

               ' No GetOraTableColumns()

            Case SRC_OPH
               SrcIsValid = IsValidOPHServer(Nothing, idx, strErr)
               If Not SrcIsValid Then Exit Sub
               SrcAccessible = True

               ReDim Columns(0)
               Columns(0) = ""
               ReDim ColTypes(Columns.GetUpperBound(0))

            Case SRC_MYS
               If src.Ole(idx) Is Nothing Then
                  SrcIsValid = IsValidMySQLServer(Nothing, idx, strErr)
               End If
               If src.Ole(idx) Is Nothing Then Exit Sub

               strTab = src.VTAB(idx)
               If Not MySqlTabPresent(src.Ole(idx), strTab, "") Then
                  strErr = Msg(1157) & " " & src.ID(idx) & "; " & Msg(1428) & strTab & "'"
                  Exit Sub
               End If
               SrcAccessible = True

               ' The SQL Server reader (TOP 1, DBO.) is not MySQL; the provider's column list is.
               ReadColumnNames(src.Ole(idx), strTab, Columns, ColTypes)

            ' Unknown source kinds return not accessible and no columns.
            Case Else
         End Select

      Catch ex As Exception
         ' The message is held only locally, so the caller sees just the outputs set before the
         ' exception.
         strErr = ex.Message
      End Try

   End Sub

   ''' <summary>
   ''' Fills Columns (and ColTypes on the OLE path) for an Excel source and returns whether that
   ''' worked. Because Mess is passed by value, callers learn the outcome only from the Boolean and
   ''' the filled arrays.
   ''' </summary>
   Public Function SheetTagsKnown(Idx As Integer,
                                  IdxT As Integer,
                                  Mess As String,
                                  ByRef Columns() As String,
                                  Optional ByRef ColTypes() As String = Nothing) As Boolean
      '-------------------------------------------------
      ' Mode 1/Xls
      '-------------------------------------------------
      Mess = ""
      Dim blnIsEnabledDataConnection As Boolean = False

      ' Three modes are possible. A 32-bit process uses the OLE connection path below. Otherwise,
      ' if G_EPPlus is set, the SQLite path is used. Anything else is rejected at once.
      If G_Bits = 32 Then
         ' Access settings: Allow use of Access "Jet" DB Engine connection

      ElseIf G_EPPlus Then
         blnIsEnabledDataConnection = True

      Else
         ' If EPPlus mode not supported:
         Mess = Msg(719) & " " & src.ID(Idx) & ": " & vbCrLf &
                Msg(406) & " '" & src.Cnn(Idx) & "'."
         Return False
      End If

      If blnIsEnabledDataConnection Then

         ' Files that IsRealXls accepts are converted with ConvertFormatToXlsx before their
         ' columns are read through SQLite.
         If IsRealXls(src.Cnn(Idx)) Then
            ConvertFormatToXlsx(src.Cnn(Idx))
         End If
         Dim strTable = src.VTAB(Idx)
         Dim blnSuccess = False
         ' Only Columns is filled on this path; ColTypes is left as the caller passed it.
         ReadExcelColsViaSQLite(Idx, Columns, blnSuccess)

         If blnSuccess = False Then
            Mess = Msg(1095) & " - " & strTable         ' reading Excel ColumnNames via SQLite
            Return False
         End If

      Else
         ' Opening is attempted only when no connection exists. Its outcome is judged by testing
         ' src.Ole again, not by the return value of IsExcelOpen.
         If src.Ole(Idx) Is Nothing Then
            If IsExcelOpen(Idx) Then
            End If
         End If

         If src.Ole(Idx) Is Nothing Then
            Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(406) & " - " & src.Cnn(Idx)
            Return False
         End If

         ' The sheet is looked up by its name with "$" applied through PlusChar.
         Dim SheetName As String = PlusChar(src.VTAB(Idx), "$")
         If Not XlsSheetPresent(src.Ole(Idx), SheetName) Then
            Mess = Msg(1157) & " " & src.ID(Idx) & "; " & Msg(1284) & SheetName & "'"
            Return False
         End If

         ' Fills together columns + coltypes
         GetExcelTableColumns(src.VTAB(Idx), src.Ole(Idx), Columns, ColTypes)
      End If

      Return True
   End Function

   ''' <summary>
   ''' Returns the full path of the newest file named VTab, then up to eight characters, then VExt,
   ''' in folder VPath, and sets VDate from those characters read as yyyyMMdd. The names are sorted
   ''' and walked from the last one back, so the highest suffix is tried first. A suffix that
   ''' IsAppInt rejects, or one that is not a real calendar date, is skipped in favour of the next
   ''' lower name. It returns "" with VDate Nothing when no file qualifies. Directory.GetFiles
   ''' throws if VPath does not exist, and that exception is not caught here.
   ''' </summary>
   Function GetLatestTextFile(VPath As String,
                              VTab As String,
                              VExt As String,
                              Optional ByRef VDate As Date = Nothing) As String
      '--------------------------------------------------
      ' Get latest date File for VTAB & VEXt
      '--------------------------------------------------
      Dim iRC As Integer
      Dim strYMD As String
      Dim strErr As String = ""
      VDate = Nothing
      Dim FList() As String = System.IO.Directory.GetFiles(VPath, VTab & "????????" & VExt, IO.SearchOption.TopDirectoryOnly)
      Array.Sort(FList)
      If FList.Length > 0 Then
         For iRC = FList.GetUpperBound(0) To 0 Step -1
            Dim FB As String = System.IO.Path.GetFileNameWithoutExtension(FList(iRC))
            strYMD = FB.Substring(VTab.Length)

            If IsAppInt(strYMD, 0) Then
               ' The digits are read as year, month and day. An impossible day or month makes the
               ' Date constructor throw, and the catch moves on to the next name.
               Dim vDay As Integer = Val(strYMD.Substring(6, 2))
               Dim vMonth As Integer = Val(strYMD.Substring(4, 2))
               Dim vYear As Integer = Val(strYMD.Substring(0, 4))
               Try
                  VDate = New Date(vYear, vMonth, vDay)
                  Return FList(iRC)
               Catch ex As Exception
                  strErr = ex.Message
               End Try
            End If
         Next

      End If

      ' No latest file
      Return ""
   End Function

   ''' <summary>
   ''' Runs GetLatestTextFile for ".TXT" and for ".CSV" and returns whichever file carries the later
   ''' date, with a TXT file winning a tie. When neither exists, it returns a pattern path built
   ''' from VPath, VTab and "yyyyMMdd.*", and VDate stays Nothing. VPath is concatenated directly,
   ''' so it needs its trailing separator.
   ''' </summary>
   Function GetLatestTextFileEver(VPath As String,
                                  VTab As String,
                                  Optional ByRef VDate As Date = Nothing) As String
      '--------------------------------------------------
      ' Get latest file for VTAB  - TXT & CSV
      '--------------------------------------------------
      VDate = Nothing
      Dim dtmTXT As Date
      Dim dtmCSV As Date
      Dim strTXT As String = GetLatestTextFile(VPath, VTab, ".TXT", dtmTXT)
      Dim strCSV As String = GetLatestTextFile(VPath, VTab, ".CSV", dtmCSV)

      If strTXT <> "" AndAlso strCSV <> "" Then
         If dtmTXT >= dtmCSV Then
            VDate = dtmTXT
            Return strTXT
         Else
            VDate = dtmCSV
            Return strCSV
         End If

      ElseIf strTXT <> "" Then
         VDate = dtmTXT
         Return strTXT

      ElseIf strCSV <> "" Then
         VDate = dtmCSV
         Return strCSV

      Else
         ' No latest file
         Return VPath & VTab & "yyyyMMdd" & ".*"
      End If
   End Function

   ''' <summary>
   ''' Reads the first line of strFile, upper-cases it, removes double quotes and splits it on the
   ''' separator chosen by GetTxtSeparator, which opens the file a second time. Types gets the same
   ''' length as Cols with every entry Nothing. An empty file leaves both arrays Nothing.
   ''' </summary>
   Public Sub ReadHeaderLine(ByVal strFile As String,
                             ByRef Cols() As String,
                             ByRef Types() As String)
      '----------------------------------------------
      ' Finds the header line in a export text file
      '----------------------------------------------
      Cols = Nothing
      Types = Nothing
      Dim HeaderLine As String = Nothing

      Using reader As IO.StreamReader = New IO.StreamReader(strFile)
         Do
            HeaderLine = reader.ReadLine
            ' ReadLine returns Nothing only at end of stream, so the loop stops at the first line
            ' read.
            If HeaderLine IsNot Nothing Then Exit Do
         Loop Until reader.EndOfStream
      End Using

      If HeaderLine Is Nothing Then Exit Sub

      HeaderLine = ReplaceCode(UCase(HeaderLine), Chr(34), "")
      Dim sep As String = GetTxtSeparator(strFile)
      Cols = HeaderLine.Split(sep.ToCharArray())
      ReDim Types(Cols.GetUpperBound(0))
   End Sub

   ''' <summary>The column separator of a text source: the first of ";", tab and "," found in its header line.</summary>
   Public Function GetTxtSeparator(ByVal strFile As String) As String
      Dim HeaderLine As String = ""
      If FilePresent(strFile) Then
         Using reader As New IO.StreamReader(strFile)
            ' Appending "" turns the Nothing returned for an empty file into "", so the Contains
            ' calls below cannot fail. A missing file also leaves an empty header, which yields
            ' ",".
            HeaderLine = reader.ReadLine & ""
         End Using
      End If
      For Each sep As String In {";", vbTab, ","}
         If HeaderLine.Contains(sep) Then Return sep
      Next
      Return ","
   End Function

   ''' <summary>
   ''' Uses the VB Like operator with its own wildcard syntax (*, ?, #, [list]). Appending "" lets a
   ''' Nothing text be matched as an empty string.
   ''' </summary>
   Public Function LikeString(ByVal strText As String, ByVal strPattern As String) As Boolean
      Return (strText & "") Like strPattern
   End Function

   ''' <summary>
   ''' Computes the minute differences between consecutive timestamps in DataVect and returns the
   ''' smallest, found through GetMinInt. ISO mode parses with IsDate and the implicit Date
   ''' conversion; otherwise GetWinTime parses. Pairs that fail to parse are skipped.
   ''' </summary>
   Function GetTextDataStep(DataVect() As String,
                            blnIsoDatum As Boolean
                            ) As Integer
      '-------------------------------------------------------------
      ' Get minimum time difference between records
      ' in Minutes
      '-------------------------------------------------------------
      Dim lo As Integer = 1440
      Dim up As Integer = DataVect.GetUpperBound(0)
      ' An empty first entry moves the start to index 2, so the pair (0,1) is not compared.
      Dim i1 As Integer = IIf(DataVect(0) <> "", 1, 2)
      ' Seeded with 1440 (minutes in a day), so the result never exceeds one day. A vector with no
      ' parsable pair returns 1440. For example, times 10:00, 10:15 and 10:45 give {1440, 15, 30},
      ' and the result is 15.
      Dim ivect() As Integer = {1440}
      Dim v As Integer = 0
      For i = i1 To up
         Dim b1 As Boolean
         Dim d1 As Date
         Dim d2 As Date
         If blnIsoDatum Then
            b1 = IsDate(DataVect(i - 1)) AndAlso IsDate(DataVect(i - 0))
            If b1 Then
               d1 = DataVect(i - 1)
               d2 = DataVect(i - 0)
            End If
         Else
            d1 = GetWinTime(DataVect(i - 1), b1)
            If b1 Then d2 = GetWinTime(DataVect(i - 0), b1)
         End If

         If b1 Then
            v += 1
            ReDim Preserve ivect(v)
            ivect(v) = DateDiff(DateInterval.Minute, d1, d2)
         End If
      Next
      lo = GetMinInt(ivect)
      Return lo
   End Function

   ''' <summary>
   ''' Reads a whole import window from SQL Server in one pass through SQLServerImporter, in narrow
   ''' or wide format according to src.FMT. It returns column heads, tag names and a two-dimensional
   ''' value table. blnSuccess is True only when at least one tag and a value table came back.
   ''' </summary>
   Public Sub ReadSQLServerValsEnBlock(Idx As Integer,
                                       DTM2 As Date,
                                       ByRef SourceCols() As String,
                                       ByRef SourceTags() As String,
                                       ByRef SourceVals(,) As String,
                                       ByRef blnSuccess As Boolean)
      '-------------------------------------------------------------------------
      ' Import data from SQL Server in Block
      ' Mode 2 / SQLS
      '-------------------------------------------------------------------------
      blnSuccess = False
      Dim dtmFROM As Date
      Dim dtmUNTL As Date
      CalcImportDates(Idx, DTM2, dtmFROM, dtmUNTL)

      ' Must be taken as days
      Dim DTMS As Date = dtmFROM
      Select Case src.STAMP(Idx)
         ' The window edges are nudged by 250 ms. With Left or Right stamping both edges move
         ' earlier; with any other stamping both move later.
         Case Is = DatumKind.Left
            dtmFROM = dtmFROM.AddMilliseconds(-250)
            dtmUNTL = dtmUNTL.AddMilliseconds(-250)

         Case Is = DatumKind.Right
            dtmFROM = dtmFROM.AddMilliseconds(-250)
            dtmUNTL = dtmUNTL.AddMilliseconds(-250)

         Case Else
            dtmFROM = dtmFROM.AddMilliseconds(+250)
            dtmUNTL = dtmUNTL.AddMilliseconds(+250)
      End Select

      Dim ffEnBlock As New SQLServerImporter With {
         .connectionString = SQLServerConnectionString(Idx),
         .table = src.VTAB(Idx),
         .timestamp = src.DCOL(Idx),
         .tag = src.TCOL(Idx)}

      If src.FMT(Idx) = SF_NARROW Then
         ffEnBlock.value = src.VCOL(Idx)
         ffEnBlock.ProcessValuesNarrow(dtmFROM, dtmUNTL, blnSuccess, False)
      Else
         ffEnBlock.ProcessValuesWide(dtmFROM, dtmUNTL, blnSuccess, False)
      End If

      SourceCols = ffEnBlock.colHeads
      SourceTags = ffEnBlock.tagNames
      SourceVals = ffEnBlock.tagImports
      ffEnBlock = Nothing

      ' A value table without tag names is discarded, so success requires tags as well as values.
      If SourceTags Is Nothing OrElse SourceTags.Length = 0 Then SourceVals = Nothing
      blnSuccess = SourceVals IsNot Nothing

      If blnSuccess Then
         Dim up1 = SourceVals.GetUpperBound(0)
         Dim up2 = SourceVals.GetUpperBound(1) + 1
         up2 = 10
         ' Only the last dimension can change under ReDim Preserve. The resize leaves column index
         ' 10 as the final column of every row, dropping any columns beyond it, and each row's
         ' column 10 gets DTMS as text.
         ReDim Preserve SourceVals(up1, up2)
         For iTim = 0 To up1
            SourceVals(iTim, up2) = DTMS.ToString
         Next
      End If
   End Sub

   ''' <summary>
   ''' Fetches, for the window CalcImportDates gives for the current time after ShiftBothDatums(-1,
   ''' ...), each tag with its value. Row i of NameArr holds the tag in column 0 and the value as
   ''' text in column 1, with "" for a missing value. Success requires a non-empty first tag name.
   ''' </summary>
   Public Sub ReadSQLServerTags(Idx As Integer,
                                ByRef NameArr(,) As String,
                                ByRef blnSuccess As Boolean)
      '----------------------------------------------------
      ' Mode 5 SQL Server
      ' In:  Idx is an index into the source table
      ' Out: NameArr(,) contains the tag names and values
      '----------------------------------------------------
      NameArr = Nothing
      blnSuccess = False

      Dim dtmFROM As Date
      Dim dtmUNTL As Date
      CalcImportDates(Idx, Now, dtmFROM, dtmUNTL)
      ShiftBothDatums(-1, dtmFROM, dtmUNTL)

      Dim ffTail As New SQLServerImporter With {
         .connectionString = SQLServerConnectionString(Idx),
         .table = src.VTAB(Idx),
         .timestamp = src.DCOL(Idx),
         .tag = src.TCOL(Idx)}

      If src.FMT(Idx) = SF_NARROW Then
         ffTail.value = src.VCOL(Idx)
         ' Unlike the block read, these calls pass True as the last argument.
         ffTail.ProcessValuesNarrow(dtmFROM, dtmUNTL, blnSuccess, True)
      Else
         ffTail.ProcessValuesWide(dtmFROM, dtmUNTL, blnSuccess, True)
      End If

      Dim Heads() As String = ffTail.colHeads
      Dim Tags() As String = ffTail.tagNames
      Dim Values() As Object = ffTail.tagValues
      ffTail = Nothing

      If Tags IsNot Nothing Then
         Dim up As Integer = Tags.GetUpperBound(0)
         ReDim NameArr(up, 1)
         For i = 0 To up
            NameArr(i, 0) = Tags(i)
            ' Values is indexed by the tag positions, so it is read as one entry per tag name.
            NameArr(i, 1) = IIf(Values(i) IsNot Nothing, Values(i), "").ToString
         Next
         blnSuccess = (Tags(0) <> "")
      End If
   End Sub

   ''' <summary>
   ''' Lists each tag with its unit from the table src.TTAB, using src.TCOLT and src.UCOLT, in the
   ''' same two-column NameArr layout as ReadSQLServerTags. Only narrow sources are handled; any
   ''' other format gives an error beep and no result.
   ''' </summary>
   Public Sub ReadSQLServerUnits(Idx As Integer,
                                 ByRef NameArr(,) As String,
                                 ByRef blnSuccess As Boolean)
      '----------------------------------------------------
      ' Mode 5 SQL Server
      '----------------------------------------------------
      NameArr = Nothing
      blnSuccess = False
      If src.FMT(Idx) <> SF_NARROW Then
         ErrBeep()
         Exit Sub
      End If

      Dim ffTail As New SQLServerImporter With {
         .connectionString = SQLServerConnectionString(Idx),
         .table = src.TTAB(Idx),
         .tag = src.TCOLT(Idx),
         .unit = src.UCOLT(Idx)}
      ffTail.ProcessTagUnits(blnSuccess)
      Dim Tags() As String = ffTail.tagNames
      Dim Units() As Object = ffTail.tagUnits
      ffTail = Nothing

      If Tags IsNot Nothing Then
         Dim up As Integer = Tags.GetUpperBound(0)
         ReDim NameArr(up, 1)
         For i = 0 To up
            NameArr(i, 0) = Tags(i)
            NameArr(i, 1) = IIf(Units(i) IsNot Nothing, Units(i), "").ToString
         Next
         blnSuccess = (Tags(0) <> "")
      End If
   End Sub

   ''' <summary>
   ''' Builds a SQL Server connection string with SQL authentication from src.SRV, src.Cnn, src.USR
   ''' and src.PSW, with a 180-second connection timeout. The values are inserted exactly as stored.
   ''' </summary>
   Public Function SQLServerConnectionString(Idx As Integer) As String
      Dim cCnn As String =
                   "Data Source=" & src.SRV(Idx) & "; " &
                   "Initial Catalog=" & src.Cnn(Idx) & "; " &
                   "User ID=" & src.USR(Idx) & "; " &
                   "Password=" & src.PSW(Idx) & ";Connection Timeout=180 "
      Return cCnn
   End Function


End Module
End Namespace
