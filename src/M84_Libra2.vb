' Collects general-purpose helpers: string-array edits and lookups, date formatting and calendar
' boundaries, directory listing, creation and removal, culture-tolerant number parsing, keystroke
' filters, renames, and random and triangle math. Every keystroke filter takes KeyAscii by
' reference and either passes it, rewrites it, or sets it to 0 with a beep to refuse the key, and
' several build on UpperAndNoSpace and JustOneDelim. SpecDir and WholeDir fill arrays from slot 1
' and leave slot 0 unwritten, and File_List and KillDirectory rely on that layout. No module-level
' state is kept; only GetGauss holds Static values between calls.
Namespace Torlafen.Net
Module M84_Libra2

    ''' <summary>
    ''' Appends ThePlus unless it is blank or already present, comparing trimmed and upper-cased
    ''' text. A blank last slot is reused instead of growing the array, so {"A",""} plus "b" gives
    ''' {"A","b"} while {"A","B"} plus "c" gives {"A","B","c"}. TheList must hold at least one
    ''' element, because its last slot is read.
    ''' </summary>
    Sub EnhanceList(ByRef TheList() As String, ThePlus As String)
        Dim i As Integer
        Dim ItemValue As String

        ' Appending "" turns a Nothing argument into an empty string before trimming, so Nothing
        ' counts as blank.
        ThePlus = (ThePlus & "").Trim
        If ThePlus = "" Then GoTo L_EXIT
        For i = 0 To UBound(TheList)
            ItemValue = (TheList(i) & "").Trim.ToUpper
            If ItemValue = ThePlus.ToUpper Then GoTo L_EXIT
        Next i
        i = TheList.GetUpperBound(0)
        If ((TheList(i)) & "").Trim <> "" Then
            i = i + 1
        End If
        ' When the blank last slot is reused, i equals the current bound and this ReDim keeps the
        ' size unchanged.
        ReDim Preserve TheList(i)
        TheList(i) = ThePlus
L_EXIT:
    End Sub 'EnhanceList

    ''' <summary>
    ''' Returns the zero-based index of the first element equal to vntItem after upper-casing both,
    ''' or -1 when vntItem is Nothing, vntArr is not an array, or nothing matches; for "abc" in
    ''' {"X","ABC","abc"} the result is 1, because the loop stops at the first hit.
    ''' </summary>
    Function GetPosInArray(vntItem As Object, vntArr As Object()) As Integer
        Dim GetPosInArray2 As Integer
        Dim I As Integer

        GetPosInArray2 = -1
        If IsNothing(vntItem) Then GoTo L_EXIT
        If Not IsArray(vntArr) Then GoTo L_EXIT

        For I = 0 To UBound(vntArr)
            If UCase(vntItem) = UCase(vntArr(I)) Then
                GetPosInArray2 = I
                Exit For
            End If
        Next I
L_EXIT:
        GetPosInArray = GetPosInArray2

    End Function 'GetPosInArray

    Function GetAppDateShort(WinDate) As String
        Dim Day2 As String
        Dim Month2 As String
        Dim Year2 As String
        ' CDate runs on every part, so WinDate may be a Date or parseable text; text CDate cannot
        ' parse throws here.
        Day2 = Format(CDate(WinDate).Day, "00")
        Month2 = Format(CDate(WinDate).Month, "00")
        Year2 = Format(CDate(WinDate).Year, "0000")

        ' Day and month are padded to two digits and the four-digit year loses its first two
        ' characters, so day 7 of month 3 gives "07.03." followed by the last two year digits.
        GetAppDateShort = Day2 & "." & Month2 & "." & Year2.Substring(2)
    End Function

    Public Function GetAppMonth(WinDate As Date) As String
        ' Zero-padded month, a slash, then the four-digit year, e.g. month 3 gives "03/" and the
        ' year.
        GetAppMonth = Format(Month(WinDate), "00") & "/" & Format(Year(WinDate), "0000")
    End Function 'GetAppMonth


    Function GetOraTime(WinDate As Date) As String
        ' 24-hour time with each part padded to two digits and dots between, so 9:05:07 PM gives
        ' "21.05.07".
        GetOraTime = Format(Hour(WinDate), "00") & "." & _
            Format(Minute(WinDate), "00") & "." & Format(Second(WinDate), "00")
    End Function

    Function GetYearDays(ActDate As Date) As Integer
        If Date.IsLeapYear(ActDate.Year) Then
            GetYearDays = 366
        Else
            GetYearDays = 365
        End If
    End Function


    ''' <summary>
    ''' Deletes the files in strPath, then lists its subfolders with SpecDir and attribute 16.
    ''' Because Pos is reset to 0 on every pass, only the first listed subfolder (slot 1) is
    ''' entered: its files are removed, KillDirectory recurses into it, and strMainDir is extended
    ''' by that name. When a listing finds no subfolder, DeleteDir removes what remains below the
    ''' current strMainDir and the loop ends. TheEnd limits the loop to 101 passes.
    ''' </summary>
    Sub KillDirectory(strPath As String)
        Dim TheEnd As Integer
        Dim Pos As Integer
        Dim strMainDir As String

        If Trim(strPath) = "" Then GoTo L_EXIT
        If Not PathPresent(strPath) Then GoTo L_EXIT
        strMainDir = SlashAddition(strPath)

        KillFile(strMainDir & "*.*")
        TheEnd = 0
        Do
            If TheEnd > 100 Then Exit Do
            Pos = 0
            TheEnd = TheEnd + 1
            Dim tmpContent(0) As String
            ' SpecDir fills subfolder names from slot 1 on, so a bound above 0 means at least one
            ' subfolder was found.
            SpecDir(strMainDir, "", tmpContent, 16)
            If UBound(tmpContent) > 0 Then
                Pos = Pos + 1
                If Pos > UBound(tmpContent) Then Exit Do
                strMainDir = strMainDir & tmpContent(Pos) & "\"
                KillFile(strMainDir & "*.*")
                KillDirectory(strMainDir)
            Else
                ErrBeep()
                DeleteDir(strMainDir)
                strPath = strMainDir
                Exit Do
            End If
        Loop
L_EXIT:
    End Sub 'KillDirectory


    ''' <summary>
    ''' Deletes the files directly in strPath, makes the parent folder the current drive and
    ''' directory, and removes the folder by its bare name with RmDir. Errors from the drive change
    ''' onward are ignored, so a folder that still holds subfolders or undeletable files stays in
    ''' place without an error. The process's current drive and directory remain changed afterward.
    ''' </summary>
    Sub RemoveDir(strPath As String)
        Dim strBasePath As String
        Dim strDir2Remove As String

        strBasePath = BasePath(SlashRemoving(strPath))
        strDir2Remove = BaseName(SlashRemoving(strPath))
        KillFile(SlashAddition(strPath) & "*.*")
        On Error Resume Next
        ' Only the first character of the parent path is passed, the drive letter for a path such
        ' as C:\Data.
        ChDrive(Left(strBasePath, 1))
        ChDir(strBasePath)

        RmDir(strDir2Remove)

        strPath = SlashAddition(strBasePath)
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Recursively empties and deletes every subfolder through TraverseDirectory, then deletes the
    ''' files directly inside strPath; strPath itself is kept. Failures on single files and
    ''' subfolders are swallowed by the helpers rather than raised.
    ''' </summary>
    Sub DeleteDir(strPath As String)
        Dim di As New System.IO.DirectoryInfo(strPath)
        For Each dirTreeItem As System.IO.DirectoryInfo In di.GetDirectories
            TraverseDirectory(dirTreeItem)
        Next
        CleanAllFilesInDirectory(di)
    End Sub 'DeleteDir

    ''' <summary>
    ''' Post-order walk: children are emptied and deleted before their parent, since
    ''' DirectoryInfo.Delete without the recursive flag only removes an empty folder.
    ''' </summary>
    Private Sub TraverseDirectory(ByVal di As System.IO.DirectoryInfo)
        For Each dirItem As System.IO.DirectoryInfo In di.GetDirectories
            Try
                TraverseDirectory(dirItem)
            Catch ex As Exception
            End Try
        Next
        CleanAllFilesInDirectory(di)
        ' Only files are counted here; if a child folder survived, Delete throws and the Try keeps
        ' the walk going with the next sibling.
        If di.GetFiles.Length = 0 Then
            Try
                di.Delete()
            Catch ex As Exception
            End Try
        End If
    End Sub 'TraverseDirectory

    ''' <summary>
    ''' Clearing IsReadOnly first lets read-only files be deleted, and any file that still fails is
    ''' skipped. The 50 ms pause after each deletion adds up: 200 files take at least 10 seconds.
    ''' </summary>
    Private Sub CleanAllFilesInDirectory(ByVal DirectoryToClean As System.IO.DirectoryInfo)
        For Each dirFilesItem As System.IO.FileInfo In DirectoryToClean.GetFiles
            Try
                dirFilesItem.IsReadOnly = False
                dirFilesItem.Delete()
                System.Threading.Thread.Sleep(50)
            Catch ex As Exception

            End Try
        Next
    End Sub 'CleanAllFilesInDirectory

    ''' <summary>
    ''' Returns True when strVal, trimmed and upper-cased, converts with CDbl after separator
    ''' handling, and False for blank or unconvertible text. When both a dot and a comma occur, the
    ''' one appearing first is passed to CancelCode and then ignored; e.g. "1.234,5" has DotPos 2
    ''' and CommaPos 6, so the dot goes to CancelCode and only the comma is considered. The
    ''' remaining separator is swapped for the other one if CDbl rejects the matching probe "1.0" or
    ''' "1,0".
    ''' </summary>
    Public Function NumContent(strVal As String, TheValue As Object) As Boolean
        Dim TmpVal As Double
        Dim DotPos As Integer, CommaPos As Integer
        NumContent = False
        strVal = UCase(Trim(strVal))
        TheValue = Val(strVal)
        If strVal = "" Then GoTo L_EXIT

        DotPos = InStr(strVal, ".")
        CommaPos = InStr(strVal, ",")
        ' With Resume Next active, a failing CDbl sets Err.Number instead of throwing; the checks
        ' below read it and reset it to 0 so a later check is not misled.
        On Error Resume Next

        If (DotPos > 0 And CommaPos > 0) Then
            If DotPos > CommaPos Then
                CancelCode(strVal, ",")
                CommaPos = 0
            Else
                CancelCode(strVal, ".")
                DotPos = 0
            End If
        End If

        If DotPos > 0 Then
            TmpVal = CDbl("1.0")
            If Err.Number > 0 Then
                Mid(strVal, DotPos, 1) = ","
                Err.Number = 0
            End If
        Else
            If (CommaPos > 0) Then
                TmpVal = CDbl("1,0")
                If Err.Number > 0 Then
                    Mid(strVal, CommaPos, 1) = "."
                    Err.Number = 0
                End If
            End If
        End If

        TmpVal = CDbl(strVal)
        If Err.Number = 0 Then
            TheValue = TmpVal
            NumContent = True
        Else
            Err.Number = 0
            TheValue = 0
        End If

        On Error GoTo 0
L_EXIT:
    End Function 'NumContent

    ''' <summary>
    ''' Creates each missing folder along ThePath one level at a time. The code treats PathArr(1) as
    ''' the drive part and builds the path outward from it, so C:\A\B checks C:\A\ and then C:\A\B\,
    ''' creating whichever is absent. Empty segments, as from doubled separators, are skipped; the
    ''' current drive is switched as a side effect.
    ''' </summary>
    Sub PathCreate(ThePath As String)
        If Trim(ThePath) = "" Then Exit Sub
        Dim N As Integer, MakeDir As String
        Dim PathArr() As String

        LineDemount(ThePath, PathArr, "\", "")
        If PathArr(1) <> "" Then ChDrive(Left(PathArr(1), 1))
        MakeDir = PathArr(1) & "\"
        For N = 2 To UBound(PathArr)
            If PathArr(N) <> "" Then
                MakeDir = MakeDir & PathArr(N) & "\"
                If Not PathPresent(MakeDir) Then MkDir(MakeDir)
            End If
        Next N
    End Sub 'PathCreate


    ''' <summary>
    ''' Removes one trailing dot only, so "a.." becomes "a.", and empty input is returned unchanged.
    ''' </summary>
    Function RemoveEndingDot(ByVal Value As String) As String
        RemoveEndingDot = Value
        If Value = "" Then
            Exit Function
        ElseIf Right(Value, 1) = "." Then
            RemoveEndingDot = Left(Value, Len(Value) - 1)
        End If
    End Function 'RemoveEndingDot

    ''' <summary>
    ''' Replaces each character IsNumeric accepts with strNewChr, left to right, e.g. "a1b22" with
    ''' "#" gives "a#b##". Pos jumps past the inserted text, so digits inside strNewChr are never
    ''' rescanned; with an empty strNewChr Pos stays put while the string shrinks, so digits are
    ''' simply removed.
    ''' </summary>
    Function ReplaceDigits(strText As String, strNewChr As String) As String
        Dim Pos As Integer
        ReplaceDigits = strText
        If strText = "" Then Exit Function
        Pos = 1
        Do
            If IsNumeric(Mid(strText, Pos, 1)) Then
                strText = Left(strText, Pos - 1) & strNewChr & Mid(strText, Pos + 1)
                Pos = Pos + Len(strNewChr)
            Else
                Pos = Pos + 1
            End If
            If Pos > Len(strText) Then Exit Do
        Loop
        ReplaceDigits = strText
    End Function

    ''' <summary>
    ''' Fills DirContent from slot 1 with the entries of ThePath matching Pattern whose attributes
    ''' contain every bit of WhatContent; a bound of 0 means nothing was found, which also results
    ''' from a blank or missing path or an unsupported WhatContent. ThePath is joined directly to
    ''' Pattern and to entry names, so the code expects it to end with a separator.
    ''' </summary>
    Sub SpecDir(ThePath As String, Pattern As String, ByRef DirContent() As String, WhatContent As Integer)
        Dim Attrs As Integer, ItemPos As Integer
        Dim FileName As String

        ItemPos = 0
        ' Preserve shrinks any earlier content down to slot 0, which this routine never writes.
        ReDim Preserve DirContent(ItemPos)

        If Trim(ThePath) = "" Then Exit Sub
        If Not PathPresent(ThePath) Then Exit Sub

        Select Case WhatContent
            Case 0, 1, 2, 4, 8
            Case 16
                ' For attribute 16 the pattern is cleared, so Dir lists every entry of ThePath and
                ' the mask test below keeps the folders.
                Pattern = ""
            Case 32
            Case Else
                Exit Sub
        End Select
        FileName = Dir(ThePath & Pattern, WhatContent)
        Do While FileName <> ""
            If FileName <> "." And FileName <> ".." Then
                Attrs = GetAttr(ThePath & FileName)
                ' Dir with an attribute also returns plain files, so this test keeps only entries
                ' having all requested bits; with 0 every entry passes, since any value And 0
                ' equals 0.
                If (Attrs And WhatContent) = WhatContent Then
                    ItemPos = ItemPos + 1
                    ReDim Preserve DirContent(ItemPos)
                    DirContent(ItemPos) = FileName
                End If
            End If
            FileName = Dir()
        Loop
    End Sub 'SpecDir


    ''' <summary>
    ''' Lists every entry of ThePath except "." and ".." from slot 1 on, passing attribute 55 to Dir
    ''' with no further filtering; a blank or missing path leaves only slot 0.
    ''' </summary>
    Sub WholeDir(ThePath As String, DirContent As String())
        Dim Attrs As Integer, ItemPos As Integer
        Dim FileName As String
        ItemPos = 0
        ReDim Preserve DirContent(ItemPos)
        If Trim(ThePath) = "" Then Exit Sub
        If Not PathPresent(ThePath) Then Exit Sub

        Attrs = 55
        FileName = Dir(ThePath & "*.*", Attrs)
        Do While FileName <> ""
            If FileName <> "." And FileName <> ".." Then
                ItemPos = ItemPos + 1
                ReDim Preserve DirContent(ItemPos)
                DirContent(ItemPos) = FileName
            End If
            FileName = Dir()
        Loop
    End Sub

    ''' <summary>
    ''' Removes slot vntPos by shifting later items down one and shrinking the array, so
    ''' {"a","b","c"} at position 1 becomes {"a","c"}. A position past the end skips the shift but
    ''' still drops the last item.
    ''' </summary>
    Sub DelVectItem(ByRef Vect As String(), vntPos As Integer)
        Dim I As Integer

        For I = vntPos To UBound(Vect) - 1
            Vect(I) = Vect(I + 1)
        Next I
        If UBound(Vect) > LBound(Vect) Then
            ReDim Preserve Vect(UBound(Vect) - 1)
        Else
            ' With a single element, ReDim without Preserve recreates the array, leaving that slot
            ' as Nothing.
            ReDim Vect(LBound(Vect))
        End If
    End Sub 'DelVectItem


    ''' <summary>
    ''' Returns 31 December of ActDate's year; the count in vntDayRemain includes both ends, so it
    ''' is 1 when ActDate is that day.
    ''' </summary>
    Function Dec31st(ActDate As Date, Optional ByVal vntDayRemain As Integer = 0) As Date
        Dim WinYear As Integer
        Dim DecDay As Date

        WinYear = Year(ActDate)
        DecDay = DateSerial(WinYear, 12, 31)
        vntDayRemain = DateDiff(DateInterval.Day, ActDate, DecDay) + 1
        Dec31st = DecDay
    End Function


    ''' <summary>
    ''' Bubble sort, ascending on upper-cased values, over the whole array including slot 0. Each
    ''' outer pass carries the largest remaining item to position K, and the sort stops after the
    ''' first pass without a swap.
    ''' </summary>
    Sub OrderVector(TheVector As String())
        Dim K As Integer, N As Integer
        Dim Repeating As Boolean

        For K = UBound(TheVector) To LBound(TheVector) + 1 Step -1
            Repeating = False
            For N = LBound(TheVector) + 1 To K
                If UCase(TheVector(N)) < UCase(TheVector(N - 1)) Then
                    Swap(TheVector(N - 1), TheVector(N))
                    Repeating = True
                End If
            Next
            If Not Repeating Then GoTo L_EXIT
        Next
L_EXIT:
    End Sub

    ''' <summary>
    ''' Returns 1 January of ActDate's year; vntDayPos is the day of the year, 1 for that day
    ''' itself.
    ''' </summary>
    Function GetNewYear(ByVal ActDate As Date, Optional ByVal vntDayPos As Integer = 0) As Date
        Dim WinYear As Integer, TheDay As Date

        WinYear = Year(ActDate)
        TheDay = DateSerial(WinYear, 1, 1)
        vntDayPos = DateDiff(DateInterval.Day, TheDay, ActDate) + 1
        GetNewYear = TheDay
    End Function


    ''' <summary>
    ''' Returns the first day of ActDate's month; vntDayPos is the day of the month, e.g. 15 on the
    ''' 15th.
    ''' </summary>
    Function GetMonth1st(ByVal ActDate As Date, Optional ByVal vntDayPos As Integer = 0) As Date
        Dim WinYear As Integer, WinMonth As Integer, TheDay As Date

        WinYear = Year(ActDate)
        WinMonth = Month(ActDate)
        TheDay = DateSerial(WinYear, WinMonth, 1)
        vntDayPos = DateDiff(DateInterval.Day, TheDay, ActDate) + 1
        GetMonth1st = TheDay
    End Function


    ''' <summary>
    ''' Lists files in strPath whose names end with strExt (attribute 0 passes every entry), reduces
    ''' each name with BaseName and sorts them. Slot 0 is never filled, and as an empty string it
    ''' sorts below any name, so it stays first.
    ''' </summary>
    Sub File_List(strPath As String, strGroup As String(), strExt As String)
        Dim I As Integer

        ReDim strGroup(0)
        SpecDir(strPath, "*" & strExt, strGroup, 0)
        If UBound(strGroup) < 1 Then Exit Sub
        For I = 1 To UBound(strGroup)
            strGroup(I) = BaseName(strGroup(I))
        Next
        OrderVector(strGroup)
    End Sub


    ''' <summary>
    ''' True when the COM object with this ProgID can be created, False when CreateObject raises;
    ''' the object serves only as a probe.
    ''' </summary>
    Function ThisIsOraClient() As Boolean
        On Error GoTo L0
        Dim XSession As Object

        ThisIsOraClient = True
        XSession = CreateObject("OracleInProcServer.XOraSession")
        On Error GoTo 0
        Exit Function
L0:
        ThisIsOraClient = False
        On Error GoTo 0
    End Function

    ''' <summary>
    ''' Reads column strCol of Dst through GetRstColumn and searches it with GetPosInArray, so the
    ''' match ignores case and True means an index above -1.
    ''' </summary>
    Function ItemPresent(Dst As DataSet, strCol As String, vntItem As Object, Optional ItemPos As Integer = 0) As Boolean
        Dim vntArr() As Object, TestPos As Integer

        vntArr = GetRstColumn(Dst, strCol)
        TestPos = -1
        TestPos = GetPosInArray(vntItem, vntArr)
        ItemPresent = TestPos > -1
        ItemPos = TestPos
    End Function


    ''' <summary>
    ''' Backspace and Ctrl+C/V/X codes pass untouched. Letters and digits also pass in their typed
    ''' case, because the routine exits before the final assignment. A comma becomes a dot, the
    ''' listed operators and brackets pass, and any other key is refused with a beep.
    ''' </summary>
    Sub CodeWithoutDiacritics(ByRef KeyAscii As Integer)
        Dim strChar As String

        If KeyAscii = 8 Then Exit Sub   'Backspace
        If KeyAscii = 3 Then Exit Sub   'Ctrl+C
        If KeyAscii = 22 Then Exit Sub  'Ctrl+V
        If KeyAscii = 24 Then Exit Sub  'Ctrl+X

        strChar = UCase(Chr(KeyAscii))
        If strChar Like "[A-Z]" Or strChar Like "[0-9]" Then Exit Sub
        Select Case strChar
            Case "."
            Case ","
                strChar = "."
            Case "^", "*", "/", "<", ">"
            Case "-", "+"
            Case "(", ")", "[", "]", "_", "{", "}"
            Case Else
                ErrBeep()
                KeyAscii = 0
                Exit Sub
        End Select
        KeyAscii = Asc(strChar)
    End Sub

    ''' <summary>
    ''' Same scheme as CodeWithoutDiacritics with a different punctuation set: colon, $, #, %, _,
    ''' backslash, slash, &lt;, &gt;, - and + pass, while ^, *, brackets and parentheses are
    ''' refused.
    ''' </summary>
    Sub CodeWithoutDiacritics2(ByRef KeyAscii As Integer)
        Dim strChar As String

        If KeyAscii = 8 Then Exit Sub   'Backspace
        If KeyAscii = 3 Then Exit Sub   'Ctrl+C
        If KeyAscii = 22 Then Exit Sub  'Ctrl+V
        If KeyAscii = 24 Then Exit Sub  'Ctrl+X
        strChar = Chr(KeyAscii)

        If UCase(strChar) Like "[A-Z]" Or strChar Like "[0-9]" Then Exit Sub
        Select Case strChar
            Case ":"
            Case "."
            Case ","
                strChar = "."
            Case "$", "#", "%", "_", "\", "/", "<", ">"
            Case "-", "+"
            Case Else
                ErrBeep()
                KeyAscii = 0
                Exit Sub
        End Select
        KeyAscii = Asc(strChar)
    End Sub


    ''' <summary>
    ''' Upper-cases the key and refuses a space with a beep.
    ''' </summary>
    Sub UpperAndNoSpace(ByRef KeyAscii As Integer)
        Dim Znak As String
        Znak = UCase(Chr(KeyAscii))
        If Znak <> " " Then
            KeyAscii = Asc(Znak)
        Else
            ErrBeep()
            KeyAscii = 0
        End If
    End Sub

    ''' <summary>
    ''' Refuses the key when it equals the first character of Delim and strKeyDownText already
    ''' contains Delim, so typing "." into "1.5" is refused. Any other key, including an earlier 0,
    ''' passes untouched.
    ''' </summary>
    Sub JustOneDelim(ByRef KeyAscii As Integer, strKeyDownText As String, Optional Delim As String = ".")
        If Delim = "" Then Exit Sub
        If KeyAscii <> Asc(Delim) Then Exit Sub
        If InStr(strKeyDownText, Delim) > 0 Then
            KeyAscii = 0
            ErrBeep()
        End If
    End Sub

    ''' <summary>
    ''' Keeps typed text in dd.mm.yyyy shape as characters are added at the end. Comma, slash and
    ''' hyphen become dots, and a dot is allowed only when the text is 2 or 5 characters long. A
    ''' digit typed at length 2 or 5 is turned into a dot with a beep, so typing 0 after "12" gives
    ''' "12." and the 0 must be typed again. At length 10 the key is refused.
    ''' </summary>
    Sub DateWithTwoDots(ByRef KeyAscii As Integer, strKeyDownText As String)
        Dim strChar As String
        If KeyAscii = 8 Then Exit Sub   'Backspace
        strChar = Chr(KeyAscii)
        If strChar Like "[0-9]" Or strChar = "." Then
            KeyAscii = Asc(strChar)
        ElseIf strChar = "," Then
            KeyAscii = Asc(".")
        ElseIf strChar = "/" Then
            KeyAscii = Asc(".")
        ElseIf strChar = "-" Then
            KeyAscii = Asc(".")
        Else
            ErrBeep()
            KeyAscii = 0
        End If
        If KeyAscii = Asc(".") Then
            If Len(strKeyDownText) <> 2 And Len(strKeyDownText) <> 5 Then
                KeyAscii = 0
                ErrBeep()
            End If
        Else
            If Len(strKeyDownText) = 2 Or Len(strKeyDownText) = 5 Then
                KeyAscii = Asc(".")
                ErrBeep()
            ElseIf Len(strKeyDownText) = 10 Then
                KeyAscii = 0
                ErrBeep()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Allows only digits and hyphens. Digits are refused once the text is 10 characters long. A
    ''' hyphen is refused at the start, at length 9, right after another hyphen, or when the text
    ''' already has two hyphens, so a third hyphen after "50-00-0" is refused.
    ''' </summary>
    Sub CASNumber(ByRef KeyAscii As Integer, strKeyDownText As String)
        Dim strChar As String
        Dim LenPos As Integer
        If KeyAscii = 8 Then Exit Sub   'Backspace
        strChar = Chr(KeyAscii)
        If strChar Like "[0-9]" Or strChar = "-" Then
            KeyAscii = Asc(strChar)
        Else
            ErrBeep()
            KeyAscii = 0
        End If
        If KeyAscii = Asc("-") Then
            LenPos = InStr(strKeyDownText, "-")

            If Len(strKeyDownText) = 0 Or Len(strKeyDownText) = 9 Then
                KeyAscii = 0
                ErrBeep()
            ElseIf Right(strKeyDownText, 1) = "-" Then
                KeyAscii = 0
                ErrBeep()
            ElseIf InStr(LenPos + 1, strKeyDownText, "-") > LenPos Then
                KeyAscii = 0
                ErrBeep()
            End If
        Else
            If Len(strKeyDownText) > 9 Then
                KeyAscii = 0
                ErrBeep()
            End If
        End If
    End Sub


    ''' <summary>
    ''' Upper-cases the key and allows letters, digits and the first character of Delim, which
    ''' JustOneDelim permits only once in the text.
    ''' </summary>
    Sub NameWithOneDelim(ByRef KeyAscii As Integer, strKeyDownText As String, Optional Delim As String = ".")
        Dim strChar As String

        If KeyAscii = 8 Then Exit Sub   'Backspace
        UpperAndNoSpace(KeyAscii)
        If KeyAscii = 0 Then GoTo L_EXIT
        strChar = UCase(Chr(KeyAscii))
        If strChar Like "[A-Z]" Or strChar Like "[0-9]" Then
            KeyAscii = Asc(strChar)
        ElseIf strChar = Left(Delim, 1) Then
        Else
            ErrBeep()
            KeyAscii = 0
        End If

        If KeyAscii = 0 Then GoTo L_EXIT
        JustOneDelim(KeyAscii, strKeyDownText, Delim)
        If KeyAscii = 0 Then GoTo L_EXIT
L_EXIT:
    End Sub

    ''' <summary>
    ''' Every character of Delim is an allowed separator, each at most once. JustOneDelim acts only
    ''' when the key equals the character it is given, so with Delim "._" and text "A.B" a second
    ''' "." is refused while "_" is accepted.
    ''' </summary>
    Sub NameWithSpecDelims(ByRef KeyAscii As Integer, strKeyDownText As String, Optional Delim As Object = ".")
        Dim strChar As String
        Dim Pos As Integer

        If KeyAscii = 8 Then Exit Sub   'Backspace
        UpperAndNoSpace(KeyAscii)
        If KeyAscii = 0 Then GoTo L_EXIT
        strChar = UCase(Chr(KeyAscii))
        If strChar Like "[A-Z]" Or strChar Like "[0-9]" Then
            KeyAscii = Asc(strChar)
        ElseIf InStr(UCase(CStr(Delim)), strChar) > 0 Then
        Else
            ErrBeep()
            KeyAscii = 0
        End If

        If KeyAscii = 0 Then GoTo L_EXIT
        For Pos = 1 To Len(CStr(Delim))
            JustOneDelim(KeyAscii, strKeyDownText, Mid(CStr(Delim), Pos, 1))
            If KeyAscii = 0 Then GoTo L_EXIT
        Next

L_EXIT:
    End Sub

    ''' <summary>
    ''' The delimiter may repeat but not as the first character or directly after another delimiter,
    ''' so after "A." a second dot is refused.
    ''' </summary>
    Sub NameWithManyDelims(ByRef KeyAscii As Integer, strKeyDownText As String, Optional Delim As String = ".")
        Dim strChar As String

        If KeyAscii = 8 Then Exit Sub   'Backspace
        UpperAndNoSpace(KeyAscii)
        If KeyAscii = 0 Then GoTo L_EXIT
        strChar = UCase(Chr(KeyAscii))
        If strChar Like "[A-Z]" Or strChar Like "[0-9]" Then
            KeyAscii = Asc(strChar)
        ElseIf strChar = Left(Delim, 1) Then
        Else
            ErrBeep()
            KeyAscii = 0
        End If

        If KeyAscii = 0 Then GoTo L_EXIT
        If KeyAscii <> Asc(Delim) Then GoTo L_EXIT
        If strKeyDownText = "" Then
            KeyAscii = 0
            ErrBeep()
        ElseIf Right(strKeyDownText, 1) = Delim Then
            KeyAscii = 0
            ErrBeep()
        End If

        If KeyAscii = 0 Then GoTo L_EXIT
L_EXIT:
    End Sub

    ''' <summary>
    ''' Allows only letters and digits, upper-cased.
    ''' </summary>
    Sub NameWithoutDelim(ByRef KeyAscii As Integer)
        Dim strChar As String

        If KeyAscii = 8 Then Exit Sub   'Backspace
        UpperAndNoSpace(KeyAscii)
        If KeyAscii = 0 Then GoTo L_EXIT
        strChar = UCase(Chr(KeyAscii))
        If strChar Like "[A-Z]" Or strChar Like "[0-9]" Then
            KeyAscii = Asc(strChar)
        Else
            ErrBeep()
            KeyAscii = 0
        End If

L_EXIT:
    End Sub

    ''' <summary>
    ''' Letters, digits, space and . , / \ - ( ) [ ] pass in their typed case, since KeyAscii is
    ''' never reassigned; anything else is refused with a beep.
    ''' </summary>
    Sub NameWithoutDiacritics(ByRef KeyAscii As Integer)
        Dim strChar As String

        If KeyAscii = 8 Then Exit Sub   'Backspace
        strChar = UCase(Chr(KeyAscii))
        If strChar Like "[A-Z]" Or strChar Like "[0-9]" Then
            '                         pokracuje
        ElseIf strChar = " " Then
            GoTo L_EXIT
        ElseIf strChar = "." Then
            GoTo L_EXIT
        ElseIf strChar = "," Then
            GoTo L_EXIT
        ElseIf strChar = "/" Then
            GoTo L_EXIT
        ElseIf strChar = "\" Then
            GoTo L_EXIT
        ElseIf strChar = "-" Then
            GoTo L_EXIT
        ElseIf strChar = "(" Then
            GoTo L_EXIT
        ElseIf strChar = ")" Then
            GoTo L_EXIT
        ElseIf strChar = "[" Then
            GoTo L_EXIT
        ElseIf strChar = "]" Then
            GoTo L_EXIT
        Else
            ErrBeep()
            KeyAscii = 0
        End If
L_EXIT:
    End Sub

    ''' <summary>
    ''' Upper-cased letters and digits pass, plus % and _, the wildcard characters of SQL LIKE.
    ''' </summary>
    Sub NameWithWilds(ByRef KeyAscii As Integer)
        Dim strChar As String

        If KeyAscii = 8 Then Exit Sub
        UpperAndNoSpace(KeyAscii)
        If KeyAscii = 0 Then GoTo L_EXIT
        strChar = UCase(Chr(KeyAscii))
        If strChar Like "[A-Z]" Or strChar Like "[0-9]" Then
            KeyAscii = Asc(strChar)
        ElseIf strChar = "%" Then
        ElseIf strChar = "_" Then
        Else
            ErrBeep()
            KeyAscii = 0
        End If
        If KeyAscii = 0 Then GoTo L_EXIT
L_EXIT:
    End Sub

    ''' <summary>
    ''' Allows digits, dot, hyphen and a comma typed as a dot; the dot and the hyphen may each
    ''' appear only once in the text.
    ''' </summary>
    Sub NumberWithDot(ByRef KeyAscii As Integer, strKeyDownText As String)
        Dim strChar As String
        If KeyAscii = 8 Then Exit Sub   'Backspace
        strChar = Chr(KeyAscii)
        If strChar Like "[0-9]" Or strChar = "." Then
            KeyAscii = Asc(strChar)
        ElseIf strChar = "," Then
            KeyAscii = Asc(".")
        ElseIf strChar = "-" Then
            KeyAscii = Asc(strChar)
        Else
            ErrBeep()
            KeyAscii = 0
        End If
        JustOneDelim(KeyAscii, strKeyDownText, ".")
        ' If the first call refused the key, KeyAscii is 0, which never equals Asc("-"), so the
        ' key is not refused twice.
        JustOneDelim(KeyAscii, strKeyDownText, "-")
        If KeyAscii = 0 Then GoTo L_EXIT
L_EXIT:
    End Sub

    Sub NumberWithoutDot(ByRef KeyAscii As Integer)
        Dim strChar As String

        If KeyAscii = 8 Then Exit Sub   'Backspace
        strChar = Chr(KeyAscii)
        If strChar Like "[0-9]" Then
            KeyAscii = Asc(strChar)
        Else
            ErrBeep()
            KeyAscii = 0
        End If
    End Sub


    ''' <summary>
    ''' Refuses any character found in InvalidChars, which includes a space, and any key once the
    ''' text holds 31 characters, Excel's limit for sheet names.
    ''' </summary>
    Sub ExcelSheetName(ByRef KeyAscii As Integer, strKeyDownText As String)
        Dim InvalidChars As String
        Dim strChar As String

        InvalidChars = "@[/\\*'?[\]:]+""" & Space(1)
        strChar = Chr(KeyAscii)
        If InStr(1, InvalidChars, strChar) > 0 Then
            ErrBeep()
            KeyAscii = 0
        ElseIf Len(strKeyDownText) >= 31 Then
            ErrBeep()
            KeyAscii = 0
        End If
    End Sub

    ''' <summary>
    ''' Trims every element in place; the changes reach the caller's array, and each element becomes
    ''' a String.
    ''' </summary>
    Sub TrimItem(Item() As Object)
        Dim N As Integer
        If Not IsArray(Item) Then Exit Sub
        For N = 0 To UBound(Item)
            Item(N) = Trim(Item(N))
        Next N
    End Sub

    ''' <summary>
    ''' Returns an Integer, so True converts to -1 on success and False to 0 on failure.
    ''' RenameDirectory takes nova as a bare new name; any failure, including a nova that holds a
    ''' path, jumps to L0 and returns 0.
    ''' </summary>
    Function Prejmenuj_Adresar(ByVal stara As String, ByVal nova As String) As Integer
        On Error GoTo L0

        stara = SlashRemoving(stara)
        nova = SlashRemoving(nova)
        Prejmenuj_Adresar = False
        FileIO.FileSystem.RenameDirectory(stara, nova)

        Prejmenuj_Adresar = True
        Exit Function
L0:
        Exit Function
    End Function

    ''' <summary>
    ''' True after a successful rename; any exception is swallowed and reported as False.
    ''' </summary>
    Function RenameFile(ByVal stara As String, ByVal nova As String) As Boolean
        Try
            Call FileIO.FileSystem.RenameFile(stara, nova)
            RenameFile = True
        Catch ex As Exception
            RenameFile = False
        End Try
    End Function

    ''' <summary>
    ''' Three beeps in a row, for a stronger warning than ErrBeep.
    ''' </summary>
    Sub ErrBeep3()
        ErrBeep()
        ErrBeep()
        ErrBeep()
    End Sub


    Sub ErrBeep()
        Beep()
    End Sub


    ''' <summary>
    ''' Polar form of the Box-Muller method: each accepted pair yields two independent deviates, one
    ''' returned now and one kept in the Static spare for the next call.
    ''' </summary>
    Function GetGauss() As Double
        ' Generate a gaussian random value, with mean 0 and variance 1.
        Static SpareGaussianDeviate As Double
        Static Gaussianskip As Boolean
        Dim U1 As Double
        Dim U2 As Double
        Dim S As Double

        If Gaussianskip Then
            Gaussianskip = False
            GetGauss = SpareGaussianDeviate
        Else
            Do
                U1 = 2 * Rnd() - 1
                U2 = 2 * Rnd() - 1
                S = U1 * U1 + U2 * U2
            Loop While S > 1
            ' Scaling by sqrt(-2 ln S / S) turns both coordinates of the in-circle point into
            ' standard normal values.
            S = Math.Sqrt(-2 * Math.Log(S) / S)
            SpareGaussianDeviate = U1 * S
            Gaussianskip = True
            GetGauss = U2 * S
        End If
    End Function

    ''' <summary>
    ''' Basic Box-Muller using a radius and a cosine; Randomize reseeds from the system timer on
    ''' every call. Rnd lies in [0,1), so 1 - Rnd() is never 0 and Log stays finite.
    ''' </summary>
    Function GetGauss2() As Double
        Dim X As Double
        Dim Y As Double

        Randomize()

        X = System.Math.Sqrt(-2 * Math.Log(1 - Rnd()))
        Y = System.Math.Cos(Rnd() * 2 * Math.PI)

        Return X * Y
    End Function

    ''' <summary>
    ''' Law of cosines; for sides 3, 4 and 5 the cosine is (9+16-25)/24 = 0, giving pi/2 radians and
    ''' GammaD 90. Sides that cannot form a triangle push the cosine outside [-1,1], and Math.Acos
    ''' then returns NaN.
    ''' </summary>
    Function GetAngle(ByVal a As Double, ByVal b As Double, ByVal c As Double, Optional ByRef GammaD As Double = 0) As Double
        Dim cosGamma As Double
        Dim GammaR As Double
        ' returns the angle gamma between sides a and b in radians
        ' side c is opposite of gamma
        cosGamma = (a * a + b * b - c * c) / (2 * a * b)
        GammaR = System.Math.Acos(cosGamma)
        GammaD = GammaR * 180 / Math.PI
        GetAngle = GammaR
    End Function
End Module
End Namespace
