' Reads per-day Excel workbooks into the report's Dat_E arrays. GetDataXls maps each book's files
' to day columns counted back from today. It then finds each book row's oldest and newest column
' overall, within the report period and within the period-end month, and reads the columns oldest
' first. BookInUse and FunctionInUse use those bounds to decide whether a book, and each sheet
' entry's function, needs a given day: daily functions store one cell in Dat_E.TD, while the
' others pass a running position to WriteData_E_Spec. Days with no file are collected and shown
' once through MissingInfo; AddWBook2 and ReprotectGroups are separate workbook helpers.
Imports Microsoft.Office.Interop.Excel

Namespace Torlafen.Net
Partial Module M92_Report

    Public Sub GetDataXls()

        Dim ThePath As String
        Dim LastBName As String
        Dim TheFile As String
        Dim FileDate As Date
        Dim Act As Date
        ' Rows are book rows and columns are day offsets, where column 1 is today and column N is
        ' N-1 days earlier; each cell holds the coded file name or is empty.
        Dim AllFiles(,) As String
        ' Chng(r) equals r only for rows that some InUse entry points at; other slots stay 0, so
        ' later loops over Count_E fall back to row 0 for those rows.
        Dim Chng() As Integer
        Dim TempFiles() As String

        Dim UseIdx As Integer
        Dim ThisFile As Integer
        Dim ShtIdx As Integer
        Dim SheetName As String
        Dim DateText As String
        Dim FileMask As String
        Dim ExBName As String
        Dim wsD As Object
        Dim FirstCell As Integer
        Dim LastRow As Integer
        Dim Atr As Integer
        Dim AtRow As Integer

        Dim BookRow As Integer
        Dim ThisRow As Integer
        Dim ThisDay As Integer
        ' These six arrays hold, per book row, column indexes found while scanning from oldest to
        ' newest: "First" is the highest (oldest) column, "Last" the lowest (newest), and 0 means
        ' no file.
        Dim FirstEver() As Integer
        Dim LastEver() As Integer
        Dim PeriodFirst() As Integer
        Dim PeriodLast() As Integer
        Dim MonthFirst() As Integer
        Dim MonthLast() As Integer
        Dim Val As Object
        Dim SavInto As String
        Dim ActFirst As Integer
        Dim InUseB As Boolean

        Dim ErrMess As String
        Dim ErrInfo As String

        If Count_E < 1 Then Exit Sub
        On Error GoTo ErrHand

        ReDim AllFiles(Count_E, 0)
        ReDim Chng(Count_E)
        ReDim TempFiles(0)

        ReDim FirstEver(Count_E)
        ReDim LastEver(Count_E)
        ReDim PeriodFirst(Count_E)
        ReDim PeriodLast(Count_E)
        ReDim MonthFirst(Count_E)
        ReDim MonthLast(Count_E)

        ' TD's second index is the day counted back from G_PeriodEnd, 1 being the period end
        ' itself, limited to G_StockDayCum.
        ReDim Dat_E.TD(Count_E, G_StockDayCum)
        ReDim Dat_E.AN(Count_E)
        ReDim Dat_E.Miss(1)

        ErrMess = "GetDataXls "
        ErrInfo = "Mapping files"

        CursorWait2Current()

        'Looping
        Act = Now.Date
        For UseIdx = 1 To UBound(InUse.E, 2)
            BookRow = InUse.E(1, UseIdx).TheRow
            If BookRow > 0 Then Chng(BookRow) = BookRow
            ThePath = UCase(Trim(InUse.E(1, UseIdx).ThePath))
            LastBName = UCase(Trim(InUse.E(1, UseIdx).TheBook))
            ' FilledD stops a book row's directory from being scanned again, so each book row is
            ' listed at most once.
            If LastBName <> "" And Not InUse.E(1, UseIdx).FilledD Then
                'Reading in
                FileMask = LastBName & "??????.XLS"
                ObsahDir(ThePath, FileMask, TempFiles, 0)
                For ThisFile = UBound(TempFiles) To 1 Step -1
                    TheFile = UCase(GetDecodedName(TempFiles(ThisFile), FileDate))
                    If TheFile = LastBName And FileDate > Date.MinValue Then
                        ' A file dated today gives column 1 and one dated three days ago gives
                        ' column 4; future-dated files give 0 or less and are dropped.
                        FirstCell = DateDiff(DateInterval.Day, FileDate, Act, FirstDayOfWeek.Sunday) + 1
                        If FirstCell > 0 Then
                            If FirstCell > UBound(AllFiles, 2) Then ReDim Preserve AllFiles(Count_E, FirstCell)
                            AllFiles(BookRow, FirstCell) = UCase(GetCodedName(True, LastBName, FileDate) & ".XLS")
                            InUse.E(1, UseIdx).FilledD = True
                        End If
                    End If
                Next
                ' Later entries sharing the book row get the same FilledD, so their identical
                ' directory scan is skipped.
                For LastRow = UseIdx + 1 To UBound(InUse.E, 2)
                    If BookRow = InUse.E(1, LastRow).TheRow Then InUse.E(1, LastRow).FilledD = InUse.E(1, UseIdx).FilledD
                Next
            End If
        Next
        ' Widening to the period start makes sure the later loops reach the whole report period
        ' even when no file is that old.
        FirstCell = DateDiff(DateInterval.Day, G_PeriodStart, Act, FirstDayOfWeek.Sunday) + 1
        If FirstCell > UBound(AllFiles, 2) Then ReDim Preserve AllFiles(Count_E, FirstCell)
        ReDim TempFiles(0)

        ErrInfo = "Evaluating time span"
        For ThisFile = 1 To Count_E
            ThisRow = Chng(ThisFile)
            ' Scanning from the oldest column down means the first hit sets the "First" value and
            ' the last hit the "Last" value; with files in columns 5, 4 and 2, FirstEver is 5 and
            ' LastEver is 2.
            For FirstCell = UBound(AllFiles, 2) To 1 Step -1
                LastBName = UCase(Trim(AllFiles(ThisRow, FirstCell)))
                If LastBName <> "" Then
                    TheFile = UCase(GetDecodedName(BaseName(LastBName), FileDate))
                    If FirstEver(ThisRow) = 0 Then FirstEver(ThisRow) = FirstCell
                    LastEver(ThisRow) = FirstCell
                    If FileDate <= G_PeriodEnd And FileDate >= G_PeriodStart Then
                        If PeriodFirst(ThisRow) = 0 Then PeriodFirst(ThisRow) = FirstCell
                        PeriodLast(ThisRow) = FirstCell
                    End If
                    If Month(FileDate) = Month(G_PeriodEnd) And Year(FileDate) = Year(G_PeriodEnd) Then
                        If MonthFirst(ThisRow) = 0 Then MonthFirst(ThisRow) = FirstCell
                        MonthLast(ThisRow) = FirstCell
                    End If
                End If
            Next
        Next

        wsD = Nothing

        ErrInfo = "Starting reading"
        For FirstCell = UBound(AllFiles, 2) To 1 Step -1
            ' ThisDay shifts the today-based column to a period-end-based day: with G_PeriodEnd
            ' two days before today, column 3 gives ThisDay 1, and FileDate equals G_PeriodEnd.
            ThisDay = FirstCell - DateDiff(DateInterval.Day, G_PeriodEnd, Act, FirstDayOfWeek.Sunday)
            FileDate = G_PeriodEnd.AddDays(-ThisDay + 1)
            For ThisFile = 1 To Count_E
                ThisRow = Chng(ThisFile)
                ' BookInUse also sets UseIdx, through CellIdx, to the InUse entry it stopped at;
                ' that entry's path is used to open the file or to name a missing one.
                InUseB = BookInUse(ThisRow, Act, FirstCell, FirstEver(ThisRow), LastEver(ThisRow), PeriodFirst(ThisRow), PeriodLast(ThisRow), MonthFirst(ThisRow), MonthLast(ThisRow), UseIdx)
                ThePath = UCase(Trim(InUse.E(1, UseIdx).ThePath))
                LastBName = UCase(Trim(AllFiles(ThisRow, FirstCell)))
                'Reading in
                If LastBName <> "" And InUseB Then
                    MessBar(G_CurForm, Msg(1920, -1) & " " & UCase(LastBName) & ".XLS ...", 4)
                    ErrInfo = "Opening - " & LastBName
                    ExBName = LastBName
                    If IsWBookOpen3(ThePath & LastBName, 0, G_Wkb, wsD) Then
                        ExBName = LastBName
                        ErrInfo = "Going through sheets - " & LastBName
                        For ShtIdx = 1 To wsD.Application.Activeworkbook.Sheets.Count
                            ErrInfo = "Taking sheet name - " & LastBName & ", #" & ShtIdx
                            SheetName = UCase(Trim(wsD.Application.Activeworkbook.Sheets(ShtIdx).Name))
                            ' Each sheet is matched against every InUse entry for this book row,
                            ' so several entries can read from the same sheet.
                            For UseIdx = 1 To UBound(InUse.E, 2)
                                SavInto = UCase(Trim(InUse.E(1, UseIdx).TheSheet))
                                If ThisFile = InUse.E(1, UseIdx).TheRow And SavInto = SheetName Then
                                    If FunctionInUse(RFR(UseIdx).FN, Act, FirstCell, FirstEver(ThisFile), LastEver(ThisFile), PeriodFirst(ThisFile), PeriodLast(ThisFile), MonthFirst(ThisFile), MonthLast(ThisFile), ActFirst) Then
                                        ErrInfo = "Activating sheet - " & CStr(ShtIdx)
                                        wsD.Application.Activeworkbook.Sheets(ShtIdx).Activate()

                                        ErrInfo = "Reading values - " & CStr(ShtIdx)
                                        ' An ActFirst of -1 marks a daily function: one cell is
                                        ' read for this day, and FunctionInUse has already checked
                                        ' that ThisDay lies within TD's range.
                                        If ActFirst < 0 Then
                                            Val = wsD.Application.Range(RFR(UseIdx).From).Text
                                            ' Cell text that IsAppDbl rejects is stored as text
                                            ' and flags the row in Dat_E.AN; numeric text is
                                            ' replaced by the cell's raw value.
                                            If IsAppDbl(Val, 0) Then
                                                Val = wsD.Application.Range(RFR(UseIdx).From).Value
                                            Else
                                                Dat_E.AN(ThisFile) = True
                                            End If
                                            Dat_E.TD(ThisFile, ThisDay) = Val
                                        Else
                                            ' AtRow counts the files after the range start up to
                                            ' and including this column; with ActFirst 5, files in
                                            ' 5, 4 and 2 and FirstCell 2, AtRow is 2, and the
                                            ' start file itself gets 0.
                                            AtRow = 0
                                            For LastRow = ActFirst - 1 To FirstCell Step -1
                                                If Trim(AllFiles(ThisFile, LastRow)) <> "" Then AtRow += 1
                                            Next
                                            ' For date functions the date decoded from the file
                                            ' name is passed on, and From is replaced by Into
                                            ' before the write.
                                            If DateInUse(RFR(UseIdx).FN) Then
                                                TheFile = GetDecodedName(BaseName(LastBName), FileDate)
                                                DateText = CStr(FileDate)
                                                RFR(UseIdx).From = RFR(UseIdx).Into
                                            Else
                                                DateText = ""
                                            End If
                                            Atr = 0
                                            WriteData_E_Spec(wsD, DateText, UseIdx, AtRow, Atr)
                                            ' WriteData_E_Spec can change the active workbook, so
                                            ' the source book is reactivated before its next sheet
                                            ' is taken by index.
                                            wsD.Application.Workbooks(ExBName).Activate()
                                        End If
                                    End If
                                End If
                            Next
                        Next ShtIdx
                        ErrInfo = "Closing - " & ExBName
                        CloseWBook(ExBName)
                    Else
                        ErrBeep()
                    End If
                ElseIf InUseB Then
                    ' A needed day with no file is reported only when it falls inside the stored
                    ' day range; the expected name is rebuilt from the entry's book name and that
                    ' day's date.
                    If 1 <= ThisDay And ThisDay <= G_StockDayCum Then
                        LastBName = GetCodedName(True, Trim(InUse.E(1, UseIdx).TheBook), FileDate) & ".XLS"
                        EnhanceList3(Dat_E.Miss(1).Names, LastBName)
                    End If
                End If
            Next
        Next

        ErrInfo = "Leaving"

        MessBar(G_CurForm, "", 4)

        MissingInfo(Dat_E.Miss(1).Names, Msg(1953, -1) & ":")

        ' Clearing Miss after it is shown keeps the list from carrying into the next run.
        ReDim Dat_E.Miss(0)

        CursorDefault2Current()
        Exit Sub

' Only the one listed error code resumes at the next statement; any other error closes the open
' book, restores the cursor and ends the run, and with G_MultiRep set no message is shown.
ErrHand:
        If Not G_MultiRep Then
            If Err.Number = -2147417851 Then
                ShowErrorVBW(ErrMess & ErrInfo, "")
            Else
                ShowErrorVBW(ErrMess & ErrInfo, "Can't continue")
            End If
        End If
        If Err.Number = -2147417851 Then
            Resume Next
        End If
        CloseWBook(ExBName)
        CursorDefault2Current()

    End Sub

    ''' <summary>
    ''' The result is True as soon as one InUse entry of the book row accepts the day; CellIdx is
    ''' left at that entry, or at the last entry scanned when none accepts.
    ''' </summary>
    Public Function BookInUse(ByVal intFile As Integer, ByVal LastDate As Date, ByVal intDay As Integer, ByVal FirstEver As Integer, ByVal LastEver As Integer, ByVal PeriodFirst As Integer, ByVal PeriodLast As Integer, ByVal MonthFirst As Integer, ByVal MonthLast As Integer, Optional ByRef CellIdx As Integer = -1) As Boolean

        Dim ThisDay As Long
        Dim ActDay As Long
        Dim ActDate As Date
        Dim ThisDate As Date
        Dim Cht As Integer

        ' ThisDate is the date of the row's oldest file and ActDate is the date of column intDay,
        ' both found with the same period-end shift that GetDataXls uses.
        ThisDay = FirstEver - DateDiff(DateInterval.Day, G_PeriodEnd, LastDate, FirstDayOfWeek.Sunday)
        ThisDate = G_PeriodEnd.AddDays(-ThisDay + 1)
        ActDay = intDay - DateDiff(DateInterval.Day, G_PeriodEnd, LastDate, FirstDayOfWeek.Sunday)
        ActDate = G_PeriodEnd.AddDays(-ActDay + 1)
        For Cht = 1 To UBound(InUse.E, 2)
            CellIdx = Cht
            If intFile = InUse.E(1, Cht).TheRow Then
                Select Case RFR(Cht).FN
                    Case "VALL", "DALL"
                        If DateDiff("d", ThisDate, ActDate) >= 0 Then Return True
                    Case "VMON", "DMON"
                        ' Columns grow older as they rise, so "Last" is the lower bound and
                        ' "First" the upper one.
                        If MonthLast <= intDay And intDay <= MonthFirst Then Return True
                    Case "VPER", "DPER"
                        If PeriodLast <= intDay And intDay <= PeriodFirst Then Return True
                    Case "VNEW", "DNEW"
                        If intDay = LastEver Then Return True
                    ' The result of this branch is returned at once, even when it is False, so
                    ' entries after the first in-range entry of another function are not checked.
                    Case Else
                        'evaluation of UnusedFunction for obsolete functions
                        If 1 <= ActDay And ActDay <= G_StockDayCum Then Return Not UnusedFunctionAll("E", ActDay)
                End Select
            End If
        Next Cht

        Return False

    End Function

    ''' <summary>
    ''' Returns True only when every RFR entry of the given Type reports unused for the day; it
    ''' stops at the first used one and gives True when no entry has that Type.
    ''' </summary>
    Public Function UnusedFunctionAll(ByVal TheSource As String, ByVal intRepDay As Integer) As Boolean

        Dim Chge As Integer
        Dim retBoolean As Boolean

        retBoolean = True
        For Chge = 1 To UBound(RFR)
            If RFR(Chge).Type = TheSource Then
                If Not UnusedFunction(RFR(Chge).FN, intRepDay) Then
                    retBoolean = False
                    Exit For
                End If
            End If
        Next

        Return retBoolean

    End Function

    ''' <summary>
    ''' Mirrors BookInUse for one function and sets ActFirst to the column where its range starts,
    ''' which GetDataXls counts from; the function name is trimmed and upper-cased first.
    ''' </summary>
    Public Function FunctionInUse(ByVal TheFunction As String, ByVal LastDate As Date, ByVal intDay As Integer, ByVal FirstEver As Integer, ByVal LastEver As Integer, ByVal PeriodFirst As Integer, ByVal PeriodLast As Integer, ByVal MonthFirst As Integer, ByVal MonthLast As Integer, ByRef ActFirst As Integer) As Boolean

        Dim ActDay As Integer

        FunctionInUse = False
        ActDay = intDay - DateDiff(DateInterval.Day, G_PeriodEnd, LastDate, FirstDayOfWeek.Sunday)
        Select Case UCase(Trim(TheFunction))
            Case "VALL", "DALL"
                FunctionInUse = True
                ActFirst = FirstEver
            Case "VMON", "DMON"
                ' Only the month's oldest column is checked here, so any newer column also
                ' qualifies.
                If intDay <= MonthFirst Then
                    FunctionInUse = True
                    ActFirst = MonthFirst
                End If
            Case "VPER", "DPER"
                If PeriodLast <= intDay And intDay <= PeriodFirst Then
                    FunctionInUse = True
                    ActFirst = PeriodFirst
                End If
            Case "VNEW", "DNEW"
                If intDay = LastEver Then
                    FunctionInUse = True
                    ActFirst = LastEver
                End If
            Case Else
                ' ActDay matches GetDataXls's ThisDay, so this range check also keeps the TD index
                ' in bounds.
                If 1 <= ActDay And ActDay <= G_StockDayCum Then
                    FunctionInUse = True
                    ActFirst = -1
                End If
        End Select

    End Function

    ''' <summary>
    ''' A non-array argument is treated as an empty list, and a single blank entry means there is
    ''' nothing to show.
    ''' </summary>
    Public Sub MissingInfo(ByVal Dat_Miss As Object, ByVal strMessStart As String)

        Dim Xls As Integer
        Dim UB As Integer
        Dim SavString As String

        If Not IsArray(Dat_Miss) Then
            ReDim Dat_Miss(0)
        End If
        UB = UBound(Dat_Miss)
        If UB < 1 Then
            If Trim(Dat_Miss(0)) = "" Then Exit Sub
        End If

        SavString = strMessStart
        For Xls = 0 To UB
            SavString = SavString & vbCr & Space(10) & Dat_Miss(Xls)
            ' When there are more than 16 names (UB above 15), entries up to index 11 are shown
            ' and Msg(1954) is added; with 20 names, 12 are listed before that line.
            If Xls > 10 Then
                If UB > 15 Then
                    SavString = SavString & vbCr & Space(10) & Msg(1954, -1)
                    Exit For
                End If
            End If
        Next
        MessInfo(SavString, 48)
        Exit Sub

    End Sub

    ''' <summary>
    ''' The new workbook is returned through objWkb, and G_Excel is used when no instance is given.
    ''' </summary>
    Public Sub AddWBook2(ByRef objWkb As Workbook, ByVal SheetName As String, Optional ByVal objExcel As Microsoft.Office.Interop.Excel.Application = Nothing)

        Dim Cht As Integer
        Dim ErrMess As String

        If objExcel Is Nothing Then
            objExcel = G_Excel
        End If

        ' The instance setting is set to 1 so the new book has a single sheet, and the saved value
        ' is restored afterwards.
        Cht = objExcel.Application.SheetsInNewWorkbook
        objExcel.Application.SheetsInNewWorkbook = 1

        On Error GoTo ErrHand

        objWkb = objExcel.Application.Workbooks.Add

        ' A failed rename is ignored, so the book is still returned with its default sheet name.
        On Error Resume Next
        objWkb.Application.ActiveWorkbook.Sheets(1).Name = SheetName
        On Error GoTo 0

        On Error GoTo ErrHand
        objExcel.Application.SheetsInNewWorkbook = Cht

        objWkb.Application.DisplayAlerts = False
        Exit Sub

ErrHand:
        Select Case Err.Number
            ' For this error code a workbook is added through objExcel after passing it to
            ' CreateExcel; this path returns without renaming the sheet or restoring the
            ' sheet-count setting, and any other error returns silently.
            Case -2147023174
                ErrMess = ""
                CreateExcel(objExcel, ErrMess)
                objWkb = objExcel.Application.Workbooks.Add
                Exit Sub
            Case Else
                Exit Sub
        End Select

    End Sub

    Public Sub ReprotectGroups(ByRef Obj As System.Windows.Forms.Form, ByVal Mess As String, ByVal ThePath As String, ByVal TheFile() As String, ByVal TheExt As String, ByVal ThePass As String)

        Dim Cht As Integer
        Dim FullName As String

        ' A blank password makes the whole call do nothing, so no message or cursor change
        ' happens.
        If Trim(ThePass) = "" Then Exit Sub

        MessBar(Obj, Mess, 4)
        Obj.Refresh()
        CursorWait2Current()
        ' Names are read from index 1, so element 0 of TheFile is never used.
        For Cht = 1 To UBound(TheFile)
            ' The parts are joined directly, so ThePath must already end with a separator and
            ' TheExt must include its dot.
            FullName = ThePath & TheFile(Cht) & TheExt
            ReprotectSheets(FullName, ThePass)
        Next
        CursorDefault2Current()
        MessBar(Obj, "", 4)

        Exit Sub

    End Sub

End Module
End Namespace
