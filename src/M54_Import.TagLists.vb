' Builds and caches the list of tag names each import source offers, and gathers the rate,
' concentration and user-function tables shown for a model variable. LoadTagList checks the source
' with IsSourceOK_Tags, which also yields the query, then calls LoadTagList2. LoadTagList2 picks a
' reader by source type, and every reader fills a 2D string array whose column 0 holds the tags.
' ImpTag(i).Known is the shared cache flag, and while it is set neither loader reads that source
' again. The Retrieve routines fill paired import/export arrays, and CombineImpExp folds the
' export columns and the function IDs into the import array.
Imports System.Data.OleDb

Namespace Torlafen.Net
Partial Module M54_Import

    ''' <summary>
    ''' Fills Unique from index 1 with the IDs tied to stream position StrmPos for kind VarTP,
    ''' leaving slot 0 unused; an unknown VarTP returns with only slot 0 and no sorting.
    ''' </summary>
    Public Sub StrmVarList(StrmPos As Integer, VarTP As String, ByRef Unique() As String, Optional ToSort As Boolean = True)
        'returns all streams, T (one stream pipe), EPS , etc attached to this stream
        Dim i As Integer, Vect() As Integer

        ' An upper bound of 0 is the "nothing found" result that callers and the sort check below
        ' rely on.
        ReDim Unique(0)

        Select Case VarTP
            Case "S"
                ReDim Unique(1)
                Unique(1) = BDT.Strm.ID(StrmPos)
            Case "T"
                ' Each pipe index is written into the slot of the same number, so the same pipe at
                ' both ends fills one slot only, e.g. T1Pipe = T2Pipe = 3 sets only Vect(3).
                ReDim Vect(BDT.T.n)
                Vect(BDT.T1Pipe(StrmPos)) = BDT.T1Pipe(StrmPos)
                Vect(BDT.T2Pipe(StrmPos)) = BDT.T2Pipe(StrmPos)
                CondenseVect(Vect)
                ReDim Unique(UBound(Vect))
                For i = 1 To UBound(Vect)
                    Unique(i) = BDT.T.ID(Vect(i))
                Next
            Case "EPS"
                ReDim Unique(1)
                Unique(1) = BDT.Eps.ID(BDT.EpsPipe(StrmPos))
            Case Else
                Exit Sub
        End Select

        ' Sorting is skipped when the caller asks for it, or when there is nothing past the unused
        ' slot 0.
        If Not ToSort Or UBound(Unique) = 0 Then Exit Sub

        SortAndOrderVector(1, Unique)

    End Sub
    Public Sub LoadTagList(SrcIdx As Integer)
        Dim strPath As String
        Dim strSQL As String
        Dim strColRowMismatch As String

        strPath = ""
        strSQL = ""
        strColRowMismatch = ""

        ' Grows the cache to the current source count and keeps the entries already loaded, so
        ' SrcIdx is in range and earlier results survive.
        ReDim Preserve ImpTag(src.n)
        If ImpTag(SrcIdx).Known Then Return
        ReDim ImpTag(SrcIdx).XTAG(0, 0)

        ' The latest date goes to the source check, which fills strSQL, strPath and any column/row
        ' mismatch text through its ByRef arguments.
        Dim LD As Date = GetLatestDate(SrcIdx)


        'retrieve list of tags admitted on chosen source
        If IsSourceOK_Tags(SrcIdx, LD, strSQL, strPath, strColRowMismatch) Then
            LoadTagList2(SrcIdx, strSQL, strPath)
        Else
            If strColRowMismatch <> "" Then MsgBox(strColRowMismatch, MsgBoxStyle.Exclamation)
        End If


        If Not ImpTag(SrcIdx).XTAG Is Nothing Then
            ' Walks backwards so that deleting a row does not shift rows not yet visited.
            For r = UBound(ImpTag(SrcIdx).XTAG, 1) To 0 Step -1
                If ImpTag(SrcIdx).XTAG(r, 0) = "" Then DelRowsArray2D(ImpTag(SrcIdx).XTAG, r, 1)
            Next
            ' Known is set only when row 0 still holds a tag after pruning, so an empty or failed
            ' load is tried again on the next call.
            ImpTag(SrcIdx).Known = Not (String.IsNullOrEmpty(ImpTag(SrcIdx).XTAG(0, 0)))
        End If

    End Sub

    ''' <summary>
    ''' Runs under On Error Resume Next, so a failing reader does not throw to the caller; any error
    ''' number above zero afterwards resets the list to one empty cell. The wait cursor is shown
    ''' around the whole read.
    ''' </summary>
    Public Sub LoadTagList2(Idx As Integer, strSQL As String, strPath As String)
        Dim R As Integer

        If ImpTag(Idx).Known Then Exit Sub

        CursorWait2Current()
        ReDim ImpTag(Idx).XTAG(0, 0)
        On Error Resume Next
        Select Case src.src(Idx)
            Case SourceTP.Oracle
                ' The global flag chooses which of the source's two connection objects runs the
                ' same query.
                If G_OraClient Then
                    ReadArray(src.Ole(Idx), strSQL, ImpTag(Idx).XTAG, True)
                Else
                    ReadArray(src.Ora(Idx), strSQL, ImpTag(Idx).XTAG, True)
                End If
            Case SourceTP.SQLServer
                ReadArray(src.Ole(Idx), strSQL, ImpTag(Idx).XTAG, True)
            Case SourceTP.Access
                ReadArray(src.Ole(Idx), strSQL, ImpTag(Idx).XTAG, True)
            Case SourceTP.Excel
                If strSQL <> "" Then

                    ' Narrow sheets list their tags in rows returned by the query, while other
                    ' layouts use the table's column names as tags.
                    If src.FMT(Idx) = SF_NARROW Then
                        ReadArray(src.Ole(Idx), strSQL, ImpTag(Idx).XTAG, True)
                        ' R has not been assigned yet and is still 0, so this removes an empty
                        ' first row.
                        If ImpTag(Idx).XTAG(0, 0) = "" Then DelRowsArray2D(ImpTag(Idx).XTAG, R, 1)
                    Else
                        ReadColumnNames(src.Ole(Idx), src.VTAB(Idx), ImpTag(Idx).XTAG)
                        ' A negative index means the DCOL name is not among the columns, and the
                        ' list is then left unsorted.
                        R = GetArrayIdx(0, src.DCOL(Idx), ImpTag(Idx).XTAG, 0)
                        If R >= 0 Then
                            DelRowsArray2D(ImpTag(Idx).XTAG, R, 1)
                            SortAndOrderArray(0, ImpTag(Idx).XTAG, 0)
                        End If
                    End If
                Else

                    Dim C As Integer = GetVectorIdx(0, "", src.ID) 'Blanket or SQL
                    Dim found As Boolean
                    ' With no query text, the Excel tags are read through the SQLite helper.
                    ReadExcelTagsViaSQLite(Idx, ImpTag(Idx).XTAG, found)
                End If


            Case SourceTP.DBF 'DBF
                Dim SourceType As String = "DBF"
                Dim DBFCnn As String = src.Cnn(Idx)
                Dim OLEDBPrv As String = ""
                Dim OLEDBPas As String = ""
                Dim ExcelVers As String = ""
                Dim ErrMsg As String = Nothing

                ' Opens a separate OleDb connection built from the source's connection string,
                ' with blank provider, password and version settings.
                Dim conx As OleDbConnection = GetOleDbConnection(SourceType, DBFCnn, OLEDBPrv, OLEDBPas, ExcelVers, ErrMsg)

                ReadArray(conx, strSQL, ImpTag(Idx).XTAG, True)
            Case SourceTP.Text
                If src.FMT(Idx) = SF_NARROW Then
                    TextTagArray(Idx, ImpTag(Idx).XTAG)
                Else
                    TextTagArrayCPT(Idx, ImpTag(Idx).XTAG)
                End If
            Case SourceTP.INServer
                ReadArray(src.Ole(Idx), strSQL, ImpTag(Idx).XTAG, True)
            Case SourceTP.PIServer
                PIServerTagArray(ImpTag(Idx).XTAG)  'ok
                PIServerTagArraySDK(Idx, ImpTag(Idx).XTAG)
            Case SourceTP.PHDServer
                PHDServerTagArray(Idx, ImpTag(Idx).XTAG)
            Case SourceTP.OPCServer
                OPCServerTagArray(Idx, ImpTag(Idx).XTAG)
            Case SourceTP.IP21Server
                ReadArray(src.Ole(Idx), strSQL, ImpTag(Idx).XTAG, True)
            Case SourceTP.LIMSServer
                LIMSServerTagArray(Idx, ImpTag(Idx).XTAG)
            Case SourceTP.OPHServer
                OPHServerTagArray(Idx, ImpTag(Idx).XTAG)
            Case SourceTP.MySQLServer
                ReadArray(src.Ole(Idx), strSQL, ImpTag(Idx).XTAG, True)
        End Select

        If Err.Number > 0 Then
            ReDim ImpTag(Idx).XTAG(0, 0)
        End If

        On Error GoTo 0

        CursorDefault2Current()

    End Sub

    ''' <summary>
    ''' Reads the text file found for today, finds the TCOL column by name in the header line, and
    ''' collects the distinct values of later non-blank lines. It returns them sorted in a
    ''' one-column array. If the file is missing or the header lacks the column, it returns one
    ''' empty cell.
    ''' </summary>
    Public Sub TextTagArray(Idx As Integer, ByRef TagArr2d(,) As String)
        Dim n1 As Integer, n9 As Integer, FileNum As Integer
        Dim FilePath As String = "", txtRow As String = "", BuffStr As String
        Dim vntTxtRow() As String

        Dim strColRowMismatch As String
        Dim strTagCol As String = ""
        Dim strTag As String
        Dim StrTagVect() As String

        ReDim vntTxtRow(-1)
        ReDim StrTagVect(-1)
        ReDim TagArr2d(0, 0)

        ' FilePath is filled by the presence check and is used only when it returns True.
        If Not TxtFilePresent(Idx, src.VTAB(Idx), Date.Today, FilePath) Then Exit Sub

        strTagCol = UCase(src.TCOL(Idx))

        n9 = 0
        n1 = 0

        BuffStr = GetTxtSeparator(FilePath)

        FileNum = FreeFile()
        FileOpen(FileNum, FilePath, OpenMode.Input)
        Try

            Do Until EOF(FileNum)
                txtRow = LineInput(FileNum)
                n9 += 1
                ' Upper-casing makes the header match case-insensitive and returns tags in upper
                ' case; double quotes are removed before the line is split.
                txtRow = ReplaceCode(UCase(txtRow), Chr(34), "")
                LineDemount(txtRow, vntTxtRow, BuffStr, "")
                If n9 = 1 Then
                    ' A result of 0 means the column name was not found, and the file is closed
                    ' before leaving.
                    n1 = GetVectorIdx(1, strTagCol, vntTxtRow)
                    If n1 = 0 Then
                        FileClose(FileNum)
                        Exit Sub
                    End If
                Else
                    If txtRow <> "" Then
                        EnhanceVectorU(StrTagVect, vntTxtRow(n1))
                    End If
                End If
            Loop
        Catch
            ' Closes the file before rethrowing, so the error reaches the caller's error handling
            ' without leaving the file number open.
            FileClose(FileNum)
            Throw
        End Try


        FileClose(FileNum)

        SortAndOrderVector(0, StrTagVect)

        ' When no data rows were read, StrTagVect has upper bound -1 and the result array has no
        ' rows.
        ReDim TagArr2d(UBound(StrTagVect), 0)
        For n1 = 0 To UBound(StrTagVect)
            TagArr2d(n1, 0) = StrTagVect(n1)
        Next n1

    End Sub
    ''' <summary>
    ''' Reads tags from the newest matching file, the one whose name sorts last among VTAB followed
    ''' by eight characters with .TXT, or .CSV if no .TXT matches. It always takes column 1 and does
    ''' not look up TCOL.
    ''' </summary>
    Public Sub TextTagArrayCPT(Idx As Integer, ByRef TagArr2d(,) As String)
        Dim n1 As Integer, n9 As Integer, FileNum As Integer
        Dim FilePath As String, txtRow As String, BuffStr As String
        Dim vntTxtRow() As String

        Dim strTagCol As String
        Dim strTag As String
        Dim StrTagVect() As String
        Dim ArrFil1() As String

        ReDim vntTxtRow(-1)
        ReDim StrTagVect(-1)
        ReDim TagArr2d(0, 0)
        ReDim ArrFil1(0)

        ObsahDir(src.Cnn(Idx), src.VTAB(Idx) & "????????.TXT", ArrFil1, 0)
        If UBound(ArrFil1) = 0 Then ObsahDir(src.Cnn(Idx), src.VTAB(Idx) & "????????.CSV", ArrFil1, 0)
        ' An upper bound of 0 means neither pattern matched any file.
        If UBound(ArrFil1) = 0 Then Exit Sub
        SortAndOrderVector(1, ArrFil1)


        ' After sorting, the last entry is the name that sorts highest, so the directory in Cnn
        ' must end with a separator for the path to join.
        FilePath = src.Cnn(Idx) & ArrFil1(UBound(ArrFil1))

        strTagCol = UCase(src.TCOL(Idx))

        n9 = 0
        n1 = 0

        BuffStr = GetTxtSeparator(FilePath)

        FileNum = FreeFile()
        FileOpen(FileNum, FilePath, OpenMode.Input)

        Do Until EOF(FileNum)
            txtRow = LineInput(FileNum)
            n9 += 1
            txtRow = ReplaceCode(UCase(txtRow), Chr(34), "")
            LineDemount(txtRow, vntTxtRow, BuffStr, "")
            If n9 = 1 Then
                ' The header line is skipped, and the tag column is fixed at index 1.
                n1 = 1
            Else
                If txtRow <> "" Then
                    EnhanceVectorU(StrTagVect, vntTxtRow(n1))
                End If
            End If
        Loop


        FileClose(FileNum)

        SortAndOrderVector(0, StrTagVect)

        ReDim TagArr2d(UBound(StrTagVect), 0)
        For n1 = 0 To UBound(StrTagVect)
            TagArr2d(n1, 0) = StrTagVect(n1)
        Next n1

    End Sub


    Public Sub PHDServerTagArray(Idx As Integer, ByRef TagArr2d(,) As String)
        Dim Tag_List() As String
        Dim TagV As Integer
        Dim n1 As Integer

        ReDim Tag_List(-1)
        ReDim TagArr2d(0, 0)

        ' A True result from the listing call is treated as failure and leaves the single empty
        ' cell.
        If ListPHDServerTags(Idx, Tag_List) Then Exit Sub

        ' An empty first entry means the server returned no tags.
        If Trim(Tag_List(0)) = "" Then Exit Sub 'at least one tag should be listed

        ReDim TagArr2d(UBound(Tag_List), 0)
        For n1 = 0 To UBound(Tag_List)
            TagArr2d(n1, 0) = Tag_List(n1)
        Next n1

    End Sub


    ''' <summary>
    ''' For each kind, Put_Rates runs twice with opposite import flags, so ArrR and ArrR2 get the
    ''' two directions for the same ID list. ConcUsed is set only for S (more than one component),
    ''' RE (any reactions) and IMB (any nodes); an unknown kind leaves both arrays untouched.
    ''' </summary>
    Public Sub RetrieveRates(blnImport As Boolean, VarTP As String, VarIdx As Integer, ByRef ArrR(,) As String, ByRef ArrR2(,) As String, ByRef ConcUsed As Boolean)
        Dim b As Boolean

        ConcUsed = False
        Select Case VarTP
            Case "S"
                ConcUsed = BDT.C.n > 1
                Put_Rates(blnImport, VarTP, VarIdx, BDT.Strm.ID, ArrR)
                Put_Rates(Not blnImport, VarTP, VarIdx, BDT.Strm.ID, ArrR2)
            Case "T"
                Put_Rates(blnImport, VarTP, VarIdx, BDT.T.ID, ArrR)
                Put_Rates(Not blnImport, VarTP, VarIdx, BDT.T.ID, ArrR2)
            Case "P"
                Put_Rates(blnImport, VarTP, VarIdx, BDT.P.ID, ArrR)
                Put_Rates(Not blnImport, VarTP, VarIdx, BDT.P.ID, ArrR2)
            Case "X"
                Put_Rates(blnImport, VarTP, VarIdx, BDT.X.ID, ArrR)
                Put_Rates(Not blnImport, VarTP, VarIdx, BDT.X.ID, ArrR2)
            Case "EPS"
                Put_Rates(blnImport, VarTP, VarIdx, BDT.Eps.ID, ArrR)
                Put_Rates(Not blnImport, VarTP, VarIdx, BDT.Eps.ID, ArrR2)
            Case "V"
                Put_Rates(blnImport, VarTP, VarIdx, BDT.A.ID, ArrR)
                Put_Rates(Not blnImport, VarTP, VarIdx, BDT.A.ID, ArrR2)
            Case "RE"
                ConcUsed = BDT.Reac.n > 0
                Put_Rates(blnImport, VarTP, VarIdx, BDT.Node.ID, ArrR)
                Put_Rates(Not blnImport, VarTP, VarIdx, BDT.Node.ID, ArrR2)
            Case "Q"
                Put_Rates(blnImport, VarTP, VarIdx, BDT.Exch.ID, ArrR)
                Put_Rates(Not blnImport, VarTP, VarIdx, BDT.Exch.ID, ArrR2)
            Case "HTC"
                Put_Rates(blnImport, VarTP, VarIdx, BDT.Exch.ID, ArrR)
                Put_Rates(Not blnImport, VarTP, VarIdx, BDT.Exch.ID, ArrR2)
            Case "IMB"
                ConcUsed = BDT.Node.n > 0
                ' IMB takes its kind and index from PAR rather than from the arguments.
                Put_Rates(blnImport, PAR.VarTP, PAR.VarIdx, BDT.Node.ID, ArrR)
                Put_Rates(Not blnImport, PAR.VarTP, PAR.VarIdx, BDT.Node.ID, ArrR2)
            Case "QMIN"
                Put_Qmin(blnImport, ArrR)
                Put_Qmin(Not blnImport, ArrR2)
        End Select
    End Sub

    Public Sub RetrieveConcs(blnImport As Boolean, VarTP As String, RatePos As Integer, ByRef ArrC(,) As String, ByRef ArrC2(,) As String)

        Select Case VarTP
            Case "S"
                ' Streams with a nonzero EnS entry get no concentration tables, and both arrays
                ' stay as passed in.
                If BDT.EnS(RatePos) <> 0 Then Exit Sub
                Put_Concs(blnImport, RatePos, ArrC)
                Put_Concs(Not blnImport, RatePos, ArrC2)
            Case "RE"
                Put_Reacs(blnImport, RatePos, ArrC)
                Put_Reacs(Not blnImport, RatePos, ArrC2)
            Case "IMB"
                Put_Imbals(blnImport, RatePos, ArrC)
                Put_Imbals(Not blnImport, RatePos, ArrC2)
        End Select

    End Sub
    ''' <summary>
    ''' Gives each row of ArrR a two-column entry: the function ID goes into column 0 when its Used
    ''' value is 0, or into column 1 when it is 3. Rows with no function or any other Used value
    ''' stay Nothing.
    ''' </summary>
    Public Sub RetrieveFuncs(VarTP As String, ByRef ArrR(,) As String, ByRef ArrR3(,) As String)
        Dim FuncPos As Integer

        Dim strUDEID As String

        Dim n2 As Integer = UBound(ArrR, 1)
        ReDim ArrR3(n2, 1)

        For i = 0 To n2
            FuncPos = GetUserFuncIdx(VarTP, ArrR(i, 0))
            If FuncPos = 0 Then Continue For

            If BDT.UDE.Used(FuncPos) = 0 Then
                ArrR3(i, 0) = BDT.UDE.ID(FuncPos)
            ElseIf BDT.UDE.Used(FuncPos) = 3 Then
                ArrR3(i, 1) = BDT.UDE.ID(FuncPos)
            End If

        Next i

    End Sub
    Public Sub RetrieveFuncsC(VarTP As String, RatePos As Integer, ByRef ArrR(,) As String, ByRef ArrR3(,) As String)
        Dim FuncPos As Integer

        Dim strUDEID As String

        Dim n2 As Integer = UBound(ArrR, 1)
        ReDim ArrR3(n2, 1)

        For i = 0 To n2
            strUDEID = ArrR(i, 0)
            FuncPos = GetUserFuncIdxC(RatePos, VarTP, strUDEID)
            If FuncPos = 0 Then Continue For

            If BDT.UDE.Used(FuncPos) = 0 Then
                ArrR3(i, 0) = BDT.UDE.ID(FuncPos)
            ElseIf BDT.UDE.Used(FuncPos) = 3 Then
                ArrR3(i, 1) = BDT.UDE.ID(FuncPos)
            End If

        Next i

    End Sub

    ''' <summary>
    ''' Returns the UDE index kept in the Prep table at the variable's position, or 0 when the
    ''' variable is not found. It also returns 0 for C and RE, and when the kind has no members.
    ''' Kinds not listed below, such as Q or HTC, also return 0.
    ''' </summary>
    Public Function GetUserFuncIdx(VarTP As String, VarID As String) As Integer

        Dim FuncPos As Integer
        Dim StrmPos As Integer, TPos As Integer, PPos As Integer, XPos As Integer, EPSPos As Integer, Aux As Integer

        FuncPos = GetVarPos(VarTP, VarID, "")

        If FuncPos = 0 Then Return 0

        Select Case VarTP
            Case "S"
                If BDT.Strm.n = 0 Then Return 0
            Case "C", "RE"
                Return 0
            Case "T"
                If BDT.T.n = 0 Then Return 0
            Case "P"
                If BDT.P.n = 0 Then Return 0
            Case "X"
                If BDT.X.n = 0 Then Return 0
            Case "EPS"
                If BDT.Eps.n = 0 Then Return 0
            Case "V"
                If BDT.A.n = 0 Then Return 0
        End Select

        Aux = 0
        Select Case VarTP
            Case "S"
                Aux = BDT.PrepS(FuncPos).UDE
            Case "T"
                Aux = BDT.PrepT(FuncPos).UDE
            Case "P"
                Aux = BDT.PrepP(FuncPos).UDE
            Case "X"
                Aux = BDT.PrepX(FuncPos).UDE
            Case "EPS"
                Aux = BDT.PrepEps(FuncPos).UDE
            Case "V"
                Aux = BDT.PrepAux(FuncPos).UDE
        End Select

        Return Aux

    End Function
    ''' <summary>
    ''' Only component kind C is served; the UDE comes from PrepC indexed by stream position and
    ''' component position, and 0 means none.
    ''' </summary>
    Public Function GetUserFuncIdxC(StrmPos As Integer, VarTP As String, CompID As String) As Integer
        Dim FuncPos, Aux As Integer


        Select Case VarTP
            Case "C" 'Conc, Reac
                If BDT.C.n = 0 Then Return 0
            Case Else
                Return 0
        End Select

        FuncPos = GetVarPos(VarTP, "", CompID)

        If FuncPos = 0 Then Return 0

        Aux = 0
        Select Case VarTP
            Case "C" 'Conc, Reac
                Aux = BDT.PrepC(StrmPos, FuncPos).UDE
        End Select

        Return Aux

    End Function

    ''' <summary>
    ''' Copies the export columns 4 to 7 of ArrR2 into columns 10 to 13 of ArrR, and the import and
    ''' export function IDs into columns 14 and 15.
    ''' </summary>
    Public Sub CombineImpExp(vntFrm() As String, ByRef ArrR(,) As String, ByRef ArrR2(,) As String, ByRef ArrR3(,) As String)
        Dim n1 As Integer, n2 As Integer

        n1 = UBound(ArrR, 1)
        n2 = UBound(vntFrm) - 1

        ' The column bound comes from the form vector, e.g. UBound(vntFrm) = 16 gives columns 0 to
        ' 15, which column 15 below needs. ReDim Preserve can resize only the last dimension, so
        ' the row count n1 stays the same.
        ReDim Preserve ArrR(n1, n2)
        ReDim Preserve ArrR2(n1, n2)
        ReDim Preserve ArrR3(n1, 1)

        'ArrR3() format : 0/ImpUDE, 1/ExpUDE
        For i1 = 0 To n1
            'necessary to avoid trouble later, namely while checking user defined functions
            ArrR(i1, 10) = ArrR2(i1, 4)
            ArrR(i1, 11) = ArrR2(i1, 5)
            ArrR(i1, 12) = ArrR2(i1, 6)
            ArrR(i1, 13) = ArrR2(i1, 7)
            ArrR(i1, 14) = ArrR3(i1, 0)
            ArrR(i1, 15) = ArrR3(i1, 1)
        Next i1

    End Sub


End Module
End Namespace
