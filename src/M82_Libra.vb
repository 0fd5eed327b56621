' Provides file-system and text-parsing helpers. It checks, copies and probes files, lists folder
' contents into string arrays, splits text lines on a delimiter with optional bracket grouping,
' and adds access rules to folders and files. The parsing routines build on one another.
' LineInputing reads a line and passes it to LineSplitting to cut off a remark, and PrunedText and
' PrunedText2 wrap CancelCode and CancelCode2. LineDemount, LineDemount2 and the second ObsahDir
' return results from index 1, with slot 0 left empty. Many routines catch errors and turn them
' into False, an empty string or a message instead of rethrowing.
Imports System.IO
Imports System.Security.AccessControl

Namespace Torlafen.Net
Partial Module M82_Libra
    '----------------------------------------- B: FILE -----------------------------------------

    Public Const LOCALE_SLIST As Int32 = &HC

    ''' <summary>
    ''' ANSI entry point. lpLCData is a string buffer the call fills, and when cchData is 0 the call
    ''' writes nothing and returns the buffer size needed, including the terminating null.
    ''' </summary>
    Public Declare Function GetLocaleInfo Lib "kernel32" Alias "GetLocaleInfoA" _
    (ByVal Locale As Int32, _
    ByVal LCType As Int32, _
    ByVal lpLCData As String, _
    ByVal cchData As Int32) As Int32

    ''' <summary>
    ''' Returns the current user's locale identifier, which GetListSeparator passes to
    ''' GetLocaleInfo.
    ''' </summary>
    Public Declare Function GetUserDefaultLCID Lib "kernel32" () As Int32

    ''' <summary>
    ''' ANSI CopyFile. A nonzero bFailIfExists makes the copy fail when the target exists, and a
    ''' nonzero result means success.
    ''' </summary>
    Declare Function CopyFile Lib "kernel32" Alias "CopyFileA" (ByVal lpExistingFileName As String, ByVal lpNewFileName As String, ByVal bFailIfExists As Integer) As Integer

    ''' <summary>
    ''' Reads the user's list separator in two calls. The first, with size 0, learns the buffer
    ''' length. The second fills a buffer of that length, and everything from the first null is then
    ''' cut off. For a separator of "," the size is 2, the buffer "00" becomes "," plus a null,
    ''' InStr finds the null at 2, and Left keeps 1 character.
    ''' </summary>
    Public Function GetListSeparator(Optional ByVal ShowError As Boolean = False) As String
        'Officially you shouldn't change the List separator... so I assume it's 
        'always going to be what is set in Windows Regional settings. But this is also handy 
        'if you want to create a file(application) that will work 
        'regardless of the host locale. 
        On Error GoTo Err_Routine
        Dim LocaleInfo As String
        Dim rc As String

        Dim Size As Int32
        Dim Ret As Int32
        LocaleInfo = ""
        Dim LCID As Int32 = GetUserDefaultLCID()
        'Get the latgh of the locale info string.
        Size = GetLocaleInfo(LCID, LOCALE_SLIST, LocaleInfo, 0)
        'Build a temporary string to that size
        LocaleInfo = New String("0"c, Size)
        'grab the info into the string.
        Ret = GetLocaleInfo(LCID, LOCALE_SLIST, LocaleInfo, Size)
        'cut off the terminating null character and everything after it, and return it.
        Ret = InStr(LocaleInfo, Chr(0))
        ' Ret is reused as the position of the first null. When none is found, rc is never
        ' assigned and the function returns Nothing.
        If Ret > 0 Then
            LocaleInfo = Left$(LocaleInfo, Ret - 1)
            rc = LocaleInfo
        End If

' The normal path and the error handler both leave through this label, so rc is returned either
' way; after an error it is Nothing unless it was already set.
EndScript:
        On Error Resume Next
        Return rc


Err_Routine:
        If ShowError Then

            Dim text As String = "The following error has occured" & vbCrLf & vbCrLf _
                                         & "Error Number: " & Err.Number & vbCrLf _
                                         & "Error Source: GetListSeparator" & vbCrLf _
                                         & "Error Description: " & Err.Description

            MsgBox(text, vbCritical, "An Error has Occured!")
        End If
        ' Resume clears the error and continues at EndScript, so the caller gets a return value
        ' rather than an exception.
        Resume EndScript

    End Function

    ''' <summary>
    ''' Returns True when the directory already exists or was created, and False for a blank or
    ''' whitespace-only name. CreateDirectory also makes missing parent folders. If creation throws,
    ''' the exception text goes to ShowError and the result is False.
    ''' </summary>
    Function CreatePath(ByVal Adresar As String) As Boolean
        Dim di As DirectoryInfo

        If Trim(Adresar) = "" Then
            CreatePath = False
        Else

            Try
                If Directory.Exists(Adresar) Then
                    CreatePath = True
                Else
                    di = System.IO.Directory.CreateDirectory(Adresar)
                    CreatePath = True
                End If
                Exit Function
            Catch e As Exception
                ShowError("The process failed: " & e.ToString, "")
                CreatePath = False
            End Try
        End If

    End Function 'CreatePath

    ''' <summary>
    ''' Success is judged only by whether TrgFile exists afterwards. With a missing source no copy
    ''' is tried, yet a target left from earlier still gives True. The case-insensitive name
    ''' comparison keeps a file from being handed to KillFile and then copied onto itself. ErrMess
    ''' is cleared first and holds any copy error.
    ''' </summary>
    Public Function IsFileCopied(ByVal SrcFile As String, _
                                 ByVal TrgFile As String, _
                                 Optional ByRef ErrMess As String = "") As Boolean

        ErrMess = ""
        If FilePresent(SrcFile) Then
            If SrcFile.ToUpper <> TrgFile.ToUpper Then
                KillFile(TrgFile)
                Try
                    ' File.Copy is called without the overwrite flag, so it throws when TrgFile
                    ' still exists after KillFile, and the message lands in ErrMess.
                    System.IO.File.Copy(SrcFile, TrgFile)
                Catch ex As Exception
                    ErrMess = ex.Message
                End Try
            End If
        End If
        Return FilePresent(TrgFile)

    End Function

    ''' <summary>
    ''' Reads the next line from an open file number and keeps only the trimmed text before the
    ''' first RemMark; the remark is discarded. A file number below 1 leaves Text untouched, and at
    ''' end of file Text becomes empty. With RemMark ";" the line " x = 1 ; note" comes back as "x =
    ''' 1". An empty RemMark makes LineSplitting cut at the first space instead.
    ''' </summary>
    Sub LineInputing(ByVal File As Integer, ByRef Text As String, ByVal RemMark As String)

        Dim Remark As String = ""

        If File < 1 Then Exit Sub
        Text = ""
        If Not EOF(File) Then
            Text = LineInput(File)
        End If
        ' Text goes in ByVal and comes back through the ByRef LeftPart, so the same variable can
        ' serve as both.
        LineSplitting(Text, RemMark, Text, Remark)
    End Sub

    ''' <summary>
    ''' Removes every occurrence of code from Text, searching again from the start after each cut,
    ''' and right-trims the text just before each removed occurrence. For "a  ; b ;" with code ";",
    ''' the first pass gives "a b ;" and the second gives "a b". An empty code returns at once,
    ''' because InStr finds an empty string at position 1 and the loop would never end.
    ''' </summary>
    Public Sub CancelCode(ByRef Text As String, ByVal code As String)


        Dim ChPos As Integer
        Dim LeftPart As String
        Dim RightPart As String

        If code = "" Then Exit Sub
        Do
            ChPos = InStr(1, Text, code)
            If ChPos = 0 Then Exit Do

            ' Mid with Len(Text) as its length simply takes the rest of the string; asking for
            ' more characters than remain is allowed.
            RightPart = Mid(Text, ChPos + Len(code), Len(Text))
            LeftPart = RTrim(Mid(Text, 1, ChPos - 1))
            Text = LeftPart & RightPart

        Loop
    End Sub

    ''' <summary>
    ''' Removes code like CancelCode but keeps surrounding spaces, and resumes the search at the
    ''' position of the last cut rather than at the start. Text that forms code only after joining
    ''' is therefore kept when it begins before that position. With code "ab", "aabb" becomes "ab"
    ''' here but empty in CancelCode. With the default "&amp;", "R&amp;&amp;D" becomes "RD".
    ''' </summary>
    Public Sub CancelCode2(ByRef Text As String, Optional ByVal code As String = "&")


        Dim ChPos As Integer
        Dim LeftPart As String
        Dim RightPart As String

        If code = "" Then Exit Sub
        ChPos = 1

        Do
            ChPos = InStr(ChPos, Text, code)
            If ChPos = 0 Then Exit Do

            RightPart = Mid(Text, ChPos + Len(code), Len(Text))
            LeftPart = Mid(Text, 1, ChPos - 1)
            Text = LeftPart & RightPart

        Loop
    End Sub

    ''' <summary>
    ''' Text is ByVal, so the caller's variable is left as it was and the pruned string is returned.
    ''' </summary>
    Public Function PrunedText(ByVal Text As String, ByVal code As String) As String
        CancelCode(Text, code)
        Return Text
    End Function

    ''' <summary>
    ''' Function form of CancelCode2, leaving the caller's variable as it was.
    ''' </summary>
    Public Function PrunedText2(ByVal Text As String, ByVal code As String) As String
        CancelCode2(Text, code)
        Return Text
    End Function

    ''' <summary>
    ''' Splits strLine on strDelimiter into trimmed parts strPart(1..n), with strPart(0) empty; an
    ''' empty delimiter means one space, and a blank line leaves only slot 0. When Parentheses holds
    ''' exactly two characters, a piece that opens a bracket without closing it is not cut at that
    ''' separator. The search instead resumes past the closing bracket found in the rest of the
    ''' line. A piece holding both brackets is run through ReplaceCode for each bracket before it is
    ''' stored. With "," and "()", "a, f(x, y), b" gives three parts: "a", the ReplaceCode result of
    ''' "f(x, y)", and "b".
    ''' </summary>
    Public Sub LineDemount(ByVal strLine As String, ByRef strPart() As String, _
                           ByVal strDelimiter As String, Optional ByVal Parentheses As String = "")

        ReDim strPart(0)
        Dim operator1, Separ As String
        Dim ChkPos, SepPos, Pos1, Pos2, ChkLen As Integer
        'we'll suppose mark is the space if its home is not assigned
        Separ = strDelimiter
        If Separ = "" Then Separ = Space(1)
        ' A separator is appended so the last field is also followed by one and the loop can cut
        ' it like the others.
        operator1 = RTrim(strLine) & Separ  'we are acting from the end
        If operator1 = Separ Then Exit Sub  'nothing to demount
        Dim Part As String
        Dim Operat As String
        Dim ParLeft, ParRight As String
        ParLeft = ""
        ParRight = ""
        If Trim(Parentheses) <> "" Then
            If Len(Trim(Parentheses)) = 2 Then
                ParLeft = Left(Parentheses, 1)
                ParRight = Right(Parentheses, 1)
            End If
        End If 'assign parenhases - ok
        ReDim strPart(1)
        ChkLen = 0 : ChkPos = 1 'initialization - ok
        Do
            SepPos = InStr(ChkPos, operator1, Separ)
            ' Because the working text ends with the separator, this exit is reached once the
            ' remainder is empty or holds no separator.
            If SepPos < 1 Then Exit Sub 'every call will reach this end - ok
            Part = Left(operator1, SepPos - 1)            'take the left part - ok
            Operat = LTrim(Mid(operator1, SepPos + Len(Separ))) 'and cut it + overcome the mark - ok
            Pos1 = 0 : Pos2 = 0 'left and right parenthases - ok
            If ParLeft <> "" Then 'if needed then ....
                Pos1 = InStr(1, Part, ParLeft) 'take a parenthases left position -ok
                Pos2 = InStr(1, Part, ParRight) 'take a parenthases right position - ok
                ' and now some sanity check
                If Pos1 > 0 And Pos2 > 0 Then
                    Pos1 = 0 : Pos2 = 0
                    Part = ReplaceCode(Part, ParLeft, "") 'clean parenthases - ok
                    Part = ReplaceCode(Part, ParRight, "")
                ElseIf Pos1 > 0 Then
                    ' Only the left bracket is in this piece, so the closing one is looked for in
                    ' the remainder, counted from the start of Operat.
                    Pos2 = InStr(1, Operat, ParRight)
                End If 'LEFT ONLY -ok
            End If
            If Pos1 > 0 And Pos2 > 0 Then 'if both left and right parenthases were found ...- ok'
                ' Operat starts after the separator and its leading spaces. With exactly one space
                ' after the separator, this position lands on the closing bracket, as in "f(x,
                ' y)": SepPos 4 plus Pos2 2 plus 1 gives 7.
                ChkPos = SepPos + Pos2 + 1
            Else 'ok, lets go ahead with next part -ok
                ChkLen = ChkLen + 1

                ReDim Preserve strPart(ChkLen)

                strPart(ChkLen) = Trim(Part)
                operator1 = Operat
                ' Space(Len(Separ)) equals Separ only for an all-space delimiter. The remainder is
                ' then right-trimmed and padded with one separator again, so the loop stops once
                ' only that separator is left.
                If Separ = Space(Len(Separ)) Then
                    operator1 = RTrim(operator1) & Separ 'this kind of thing is always ok
                End If
                ' For any delimiter, stopping here drops a trailing empty field: "a," with ","
                ' yields only "a".
                If operator1 = Separ Then Exit Sub                'nothing to demount
                ChkPos = 1
            End If

        Loop
    End Sub

    ''' <summary>
    ''' Splits the same way as LineDemount, except the early stop when only the separator remains
    ''' applies to space delimiters alone. With other delimiters a trailing empty field is kept:
    ''' "a," with "," yields "a" and "" here.
    ''' </summary>
    Public Sub LineDemount2(ByVal strLine As String, ByRef strPart() As String, _
                            ByVal strDelimiter As String, Optional ByVal Parentheses As String = "")

        ReDim strPart(0)
        Dim operator1, Separ As String
        Dim ChkPos, SepPos, Pos1, Pos2, ChkLen As Integer
        'we'll suppose mark is the space if its home is not assigned
        Separ = strDelimiter
        If Separ = "" Then Separ = Space(1)
        operator1 = RTrim(strLine) & Separ  'we are acting from the end
        If operator1 = Separ Then Exit Sub  'nothing to demount
        Dim Part As String
        Dim Operat As String
        Dim ParLeft, ParRight As String
        ParLeft = ""
        ParRight = ""
        If Trim(Parentheses) <> "" Then
            If Len(Trim(Parentheses)) = 2 Then
                ParLeft = Left(Parentheses, 1)
                ParRight = Right(Parentheses, 1)
            End If
        End If 'assign parenhases - ok
        ReDim strPart(1)
        ChkLen = 0 : ChkPos = 1 'initialization - ok
        Do
            SepPos = InStr(ChkPos, operator1, Separ)
            If SepPos < 1 Then Exit Sub 'every call will reach this end - ok
            Part = Left(operator1, SepPos - 1)            'take the left part - ok
            Operat = LTrim(Mid(operator1, SepPos + Len(Separ))) 'and cut it + overcome the mark - ok
            Pos1 = 0 : Pos2 = 0 'left and right parenthases - ok
            If ParLeft <> "" Then 'if needed then ....
                Pos1 = InStr(1, Part, ParLeft) 'take a parenthases left position -ok
                Pos2 = InStr(1, Part, ParRight) 'take a parenthases right position - ok
                ' and now some sanity check
                If Pos1 > 0 And Pos2 > 0 Then
                    Pos1 = 0 : Pos2 = 0
                    Part = ReplaceCode(Part, ParLeft, "") 'clean parenthases - ok
                    Part = ReplaceCode(Part, ParRight, "")
                ElseIf Pos1 > 0 Then
                    Pos2 = InStr(1, Operat, ParRight)
                End If 'LEFT ONLY -ok
            End If
            If Pos1 > 0 And Pos2 > 0 Then 'if both left and right parenthases were found ...- ok'
                ChkPos = SepPos + Pos2 + 1
            Else 'ok, lets go ahead with next part -ok
                ChkLen = ChkLen + 1

                ReDim Preserve strPart(ChkLen)

                strPart(ChkLen) = Trim(Part)
                operator1 = Operat
                If Separ = Space(Len(Separ)) Then
                    operator1 = RTrim(operator1) & Separ 'this kind of thing is always ok
                    If operator1 = Separ Then Exit Sub 'nothing more to demount
                End If
                ChkPos = 1
            End If

        Loop
    End Sub

    ''' <summary>
    ''' Cuts the trimmed Text at the first Charact into a right-trimmed LeftPart and a left-trimmed
    ''' RightPart, with Charact itself dropped. If Charact is absent, RightPart is empty and
    ''' LeftPart is the whole trimmed text. An empty Charact means a space; "key = value" with "="
    ''' gives "key" and "value".
    ''' </summary>
    Public Sub LineSplitting(ByVal Text As String, ByVal Charact As String, ByRef LeftPart As String, ByRef RightPart As String)
        Dim ChkPos As Integer
        LeftPart = Trim(Text)
        RightPart = ""
        If Charact = "" Then Charact = Space(1)
        ChkPos = InStr(LeftPart, Charact)
        If ChkPos > 0 Then
            RightPart = LTrim(Mid(LeftPart, ChkPos + Len(Charact), Len(LeftPart)))
            LeftPart = RTrim(Mid(LeftPart, 1, ChkPos - 1))
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when Charact occurs in the trimmed Text and starts before its last
    ''' character. CharPos returns the 1-based position found, or 0. For "abc", "c" gives CharPos 3
    ''' but False, while "b" gives True; an empty Charact gives False.
    ''' </summary>
    Public Function IsCharInside(ByVal Text As String, ByVal Charact As String, _
                                      Optional ByRef CharPos As Integer = 0) As Boolean

        CharPos = 0
        Text = Trim(Text)
        If Charact = "" Then
            IsCharInside = False
        Else
            CharPos = InStr(Text, Charact)
            IsCharInside = (CharPos > 0) And (CharPos < Len(Text))
        End If

    End Function

    ''' <summary>
    ''' Lists upper-cased names in ThePath that match Pattern and have every attribute bit in
    ''' WhatContent, placing them in DirContent(1..n). ThePath is joined to the pattern and names by
    ''' plain concatenation, so it must end with a path separator. Only 0 and the single attribute
    ''' values listed are accepted. Any other value, a blank path or a missing folder returns with
    ''' the array resized to one slot, whose old content Preserve keeps.
    ''' </summary>
    Public Sub ObsahDir(ByVal ThePath As String, ByVal Pattern As String, ByRef DirContent() As String, Optional ByVal WhatContent As Integer = 0)

        Dim FoundName As String
        Dim ChkLen As Integer
        ChkLen = 0
        ReDim Preserve DirContent(ChkLen)
        ThePath = Trim(ThePath)
        If ThePath = "" Then Exit Sub
        If Not PathPresent(ThePath) Then Exit Sub
        Select Case WhatContent
            Case 0 : ' = vbNormal
            Case 1 : ' = vbReadOnly
            Case 2 : ' = vbHidden
            Case 4 : ' = vbSystem
            Case 8 : ' = vbVolume
            Case 16 : ' = vbDirectory
                ' For directories Pattern is cleared, so Dir is given ThePath alone.
                Pattern = ""
            Case 32 : ' = vbArchive
            Case Else
                Exit Sub
        End Select
        FoundName = UCase(Dir(ThePath & Pattern, WhatContent))
        Do
            If FoundName = "" Then
                Exit Do
            End If
            If (FoundName <> ".") And (FoundName <> "..") Then
                If FoundName Like UCase(Pattern) Then
                    ' With WhatContent 0 the AND is 0 and every name passes; otherwise all
                    ' requested bits must be set, since Dir with attributes also returns normal
                    ' files.
                    If (GetAttr(ThePath & FoundName) And WhatContent) = WhatContent Then
                        ChkLen = ChkLen + 1
                        ReDim Preserve DirContent(ChkLen)
                        DirContent(ChkLen) = FoundName
                    End If
                End If
            End If
            ' Dir without arguments continues the previous search, so no other Dir search may
            ' start while this loop runs.
            FoundName = UCase(Dir)
        Loop

    End Sub

    ''' <summary>
    ''' Lists file names in ThePath matching Pattern, top folder only, upper-cased and without their
    ''' folder, into DirContent(1..n) with DirContent(0) empty. Errors such as a missing folder are
    ''' caught and leave a single slot holding Nothing. Two files a.txt and b.txt end as "",
    ''' "A.TXT", "B.TXT".
    ''' </summary>
    Public Sub ObsahDir(ByVal ThePath As String, ByVal Pattern As String, ByRef DirContent() As String)
        ReDim DirContent(0)
        Dim mess As String = ""
        Try
            DirContent = Directory.GetFiles(ThePath, Pattern, SearchOption.TopDirectoryOnly)
        Catch ex As Exception
            mess = ex.Message
        Finally
        End Try
        If DirContent.Length = 0 Then ReDim DirContent(0)
        If Not String.IsNullOrEmpty(DirContent(0)) Then
            Dim Last As Integer = DirContent.Length
            ReDim Preserve DirContent(Last)
            ' Walking down from the top moves each full path one slot up without overwriting an
            ' entry not yet read. With Last 2, slot 2 takes slot 1 and slot 1 takes slot 0.
            For i As Integer = Last To 1 Step -1     ' = Length of array -1. 
                Dim TheFi As String = Path.GetFileName(DirContent(i - 1))
                DirContent(i) = TheFi.ToUpper
            Next
            DirContent(0) = ""
        End If
    End Sub

    Public Function PathPresent(ByVal ThePath As String) As Boolean
        PathPresent = Directory.Exists(ThePath)
    End Function

    ''' <summary>
    ''' Returns False for an empty name. Otherwise File.Exists is tried first, and Dir then acts as
    ''' a second check that also accepts wildcard patterns such as "*.txt" when any file matches.
    ''' </summary>
    Public Function FilePresent(ByVal TestFile As String) As Boolean

        Dim ns As String

        If TestFile = "" Then
            FilePresent = False
            Exit Function
        End If

        If System.IO.File.Exists(TestFile) Then
            Return True
        End If
        ns = Dir(TestFile)
        FilePresent = Not String.IsNullOrEmpty(ns)

    End Function



    ''' <summary>
    ''' Returns the name of the first process with a main window that has loaded a module named like
    ''' the file part of filePath, or "" when none does. The folder is ignored and the comparison is
    ''' case-sensitive. Processes whose modules cannot be read throw and are skipped.
    ''' </summary>
    Public Function GetFileProcessName(ByVal filePath As String) As String
        'takes the running processes
        Dim Processes() As Process = Process.GetProcesses()
        Dim ts As String = Path.GetFileName(filePath)
        For Each proc As Process In Processes
            Try
                If proc.MainWindowHandle <> 0 AndAlso Not proc.HasExited Then
                    Dim Modules(proc.Modules.Count - 1) As ProcessModule
                    For Each ProcMod As ProcessModule In proc.Modules
                        If ProcMod.ModuleName = ts Then
                            Return proc.ProcessName
                        End If

                    Next
                End If
            Catch ex As Exception
                Dim erMess As String = ex.Message
            End Try
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Tries to open the file read-write with no sharing, and the Using block closes it at once.
    ''' Any failure, including missing rights, counts as in use, while a missing file gives False.
    ''' </summary>
    Public Function FileInUse(ByVal sFile As String) As Boolean
        FileInUse = False

        If File.Exists(sFile) Then

            Try
                Using f As New FileStream(sFile, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
                End Using
            Catch
                FileInUse = True
            End Try

        End If

    End Function

    ''' <summary>
    ''' Runs the same probe through VB file numbers: opening with LockReadWrite fails while another
    ''' handle holds the file, and -1 asks for the default record length.
    ''' </summary>
    Public Function FileInUse2(ByVal sFile As String) As Boolean

        If File.Exists(sFile) Then

            Try
                Dim FNumb As Integer
                FNumb = FreeFile()
                FileOpen(FNumb, sFile, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite, -1)
                FileClose(FNumb)
            Catch
                Return True
            End Try

        End If

        Return False

    End Function

    ''' <summary>
    ''' Probes by renaming the file to name.tst and copying it back, which fails while another
    ''' process holds it; any exception counts as in use. On success the file at thefilename is a
    ''' fresh copy of the original, and the .tst file is removed.
    ''' </summary>
    Public Function FileInUse3(ByVal thefilename As String) As Boolean
        Try
            Dim withext As String = thefilename & ".tst"
            If System.IO.File.Exists(withext) Then
                System.IO.File.Delete(withext)
            End If

            System.IO.File.Move(thefilename, withext)
            System.IO.File.Copy(withext, thefilename)
            If System.IO.File.Exists(withext) Then
                System.IO.File.Delete(withext)
            End If

            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Moves OrigFile to OrigFile.tst, replacing any older one, and returns that path in FileCopy.
    ''' After success nothing remains at OrigFile; on failure FileCopy is "".
    ''' </summary>
    Public Function IsFileCloneCreated(ByVal OrigFile As String, _
                                           ByRef FileCopy As String) As Boolean
        Try
            FileCopy = OrigFile & ".tst"
            If System.IO.File.Exists(FileCopy) Then
                System.IO.File.Delete(FileCopy)
            End If

            System.IO.File.Move(OrigFile, FileCopy)

            Return True

        Catch ex As Exception

            FileCopy = ""

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Copies through CopyFile, where a FailIfDestExists of 0 overwrites. The result is True only
    ''' when CopyFile returned nonzero or the fallback copy did not raise an IOException.
    ''' </summary>
    Public Function APIFileCopy(ByVal srcFile As String, _
                                ByVal destFile As String, _
                       Optional ByVal FailIfDestExists As Integer = 0) As Boolean
        Dim ret As Integer

        Try
            ret = CopyFile(srcFile, destFile, FailIfDestExists)
        Catch ex As Exception When TypeOf ex Is DllNotFoundException OrElse TypeOf ex Is EntryPointNotFoundException
            ' Where kernel32 is missing (Mono off Windows) the framework makes the same copy.
            Try
                System.IO.File.Copy(srcFile, destFile, FailIfDestExists = 0)
                ret = 1
            Catch ex2 As System.IO.IOException
                ret = 0
            End Try
        End Try
        APIFileCopy = ret > 0

    End Function

    ''' <summary>
    ''' Reads the size in bytes through FileInfo. CInt throws OverflowException for files above
    ''' Int32.MaxValue bytes, and a missing file throws FileNotFoundException.
    ''' </summary>
    Public Function GetFileLenth(ByVal strFile As String) As Integer
        Dim finfo As New System.IO.FileInfo(strFile)
        GetFileLenth = CInt(finfo.Length)
    End Function

    ''' <summary>
    ''' Returns True when TestFile exists, or when BaseName gives a non-empty result and a file can
    ''' be created under that name. The file is opened for output, closed, and then deleted. On
    ''' Error Resume Next lets an open or close failure fall through to the Err checks.
    ''' </summary>
    Public Function ProperFileName(ByVal TestFile As String) As Boolean
        Dim MFile As Integer
        ProperFileName = False
        MFile = FreeFile()
        If FilePresent(TestFile) Then
            ProperFileName = True
            Exit Function
        End If
        If BaseName(TestFile) <> "" Then
            On Error Resume Next
            FileOpen(MFile, TestFile, OpenMode.Output)
            ProperFileName = Err.Number = 0
            FileClose(MFile)
            ' Err keeps the first error until cleared, so the probe file is deleted only when
            ' neither FileOpen nor FileClose raised one.
            If Err.Number = 0 Then
                Kill(TestFile)
            End If
            On Error GoTo 0
        End If
    End Function

    ''' <summary>
    ''' Accepts a name only when all of these hold: it is not blank, it does not end in a space or
    ''' dot, and it has none of " / \ : | &lt; &gt; * ? or control codes 0 to 31. It must also not
    ''' be, ignoring case, a reserved device name such as CON, NUL, CLOCK$, COM1 to COM9 or LPT1 to
    ''' LPT9. Names with an extension, such as "con.txt", pass the device test.
    ''' </summary>
    Public Function EvalFileName(ByVal Name As String) As Boolean

        Dim Forbidden As String
        Dim Count As Integer

        EvalFileName = False
        If Len(Trim(Name)) = 0 Then Exit Function
        Forbidden = Right(Name, 1)
        If Forbidden = " " Or Forbidden = "." Then Exit Function

        Forbidden = Chr(34) & "/\:|<>*?"
        For Count = 0 To 31
            Forbidden = Forbidden & Chr(Count)
        Next Count

        For Count = 1 To Len(Name)
            If InStr(1, Forbidden, Mid$(Name, Count, 1)) > 0 Then Exit Function
        Next Count

        If LCase$(Name) = "con" Or LCase$(Name) = "prn" Or LCase$(Name) = "aux" Or LCase$(Name) = "clock$" Or LCase$(Name) = "nul" Then Exit Function

        For Count = 1 To 9
            If LCase$(Name) = ("com" & Count) Or LCase$(Name) = "lpt" & Count Then Exit Function
        Next Count

        EvalFileName = True

    End Function

    ''' <summary>
    ''' Creates the folder with a new security descriptor holding one full-control rule for
    ''' UserAccount, without inheritance flags. Any failure, such as an unknown account name, is
    ''' caught and handed to ErrBeep.
    ''' </summary>
    Public Sub CreateFolder(ByVal FolderPath As String, Optional ByVal UserAccount As String = "Users")
        Try
            Dim security As DirectorySecurity = New DirectorySecurity()
            Dim userRight As FileSystemAccessRule = New FileSystemAccessRule(UserAccount, FileSystemRights.FullControl, AccessControlType.Allow)
            security.AddAccessRule(userRight)
            Dim di As DirectoryInfo = Directory.CreateDirectory(FolderPath, security)
        Catch ex As Exception
            ErrBeep()
        End Try
    End Sub

    ''' <summary>
    ''' Creates the folder when missing, then adds to its current access list a full-control rule
    ''' for the built-in Users group that child folders and files inherit. The group is taken by its
    ''' well-known SID, so its local name does not matter. Errors reach the caller.
    ''' </summary>
    Public Sub CreateFolder(ByVal FolderPath As String)
        If Not My.Computer.FileSystem.DirectoryExists(FolderPath) Then
            My.Computer.FileSystem.CreateDirectory(FolderPath)
        End If

        Dim DirectoryInfo As System.Security.AccessControl.DirectorySecurity =
            System.IO.Directory.GetAccessControl(FolderPath, AccessControlSections.Access)

        Dim BUsersSid As New System.Security.Principal.SecurityIdentifier(System.Security.Principal.WellKnownSidType.BuiltinUsersSid, Nothing)
        Dim BUsersFileSystemAccessRule As New System.Security.AccessControl.FileSystemAccessRule(BUsersSid,
            FileSystemRights.FullControl,
            InheritanceFlags.ContainerInherit _
            Or System.Security.AccessControl.InheritanceFlags.ObjectInherit,
            PropagationFlags.None,
            AccessControlType.Allow)

        DirectoryInfo.AddAccessRule(BUsersFileSystemAccessRule)
        System.IO.Directory.SetAccessControl(FolderPath, DirectoryInfo)
    End Sub

    ''' <summary>
    ''' Builds a new DirectorySecurity holding only a Modify rule for UserAccount, inherited by
    ''' subfolders and files, and applies it to the folder. Failures are caught and handed to
    ''' ErrBeep.
    ''' </summary>
    Public Sub SetFolderSecurity(ByVal FolderPath As String, Optional ByVal UserAccount As String = "Users")
        Try
            Dim folderName As String = FolderPath
            Dim dInfo As DirectoryInfo = New DirectoryInfo(folderName)
            Dim dSecurity As DirectorySecurity = New DirectorySecurity()
            dSecurity.AddAccessRule(New FileSystemAccessRule(UserAccount,
                            FileSystemRights.Modify,
                            InheritanceFlags.ContainerInherit Or InheritanceFlags.ObjectInherit,
                            PropagationFlags.None, AccessControlType.Allow))
            dInfo.SetAccessControl(dSecurity)
        Catch ex As Exception
            ErrBeep()
        End Try
    End Sub

    ''' <summary>
    ''' Adds three full-control rules for UserAccount to the folder's current access list. Two are
    ''' inherit-only, one for files below and one for subfolders below, so they do not apply to the
    ''' folder itself; the third covers the folder alone. Errors such as a missing folder are not
    ''' caught.
    ''' </summary>
    Public Sub SetSecurity(ByVal FolderName As String, Optional ByVal UserAccount As String = "Users")
        ' Get a DirectorySecurity object that we can read and write.
        Dim dirInfo As New DirectoryInfo(FolderName)
        Dim dirSecurity As DirectorySecurity = dirInfo.GetAccessControl()

        ' Add the FileSystemAccessRule to the security settings.
        dirSecurity.AddAccessRule(New FileSystemAccessRule(UserAccount,
                                                            FileSystemRights.FullControl,
                                                            InheritanceFlags.ObjectInherit,
                                                            PropagationFlags.InheritOnly,
                                                            AccessControlType.Allow))

        dirSecurity.AddAccessRule(New FileSystemAccessRule(UserAccount,
                                                    FileSystemRights.FullControl,
                                                    InheritanceFlags.ContainerInherit,
                                                    PropagationFlags.InheritOnly,
                                                    AccessControlType.Allow))
        dirSecurity.AddAccessRule(New FileSystemAccessRule(UserAccount,
                                                             FileSystemRights.FullControl,
                                                             AccessControlType.Allow))
        ' Set the new access settings.
        dirInfo.SetAccessControl(dirSecurity)
    End Sub

    ''' <summary>
    ''' Reads the file's current security, adds a rule for UserAccount with the given rights and
    ''' allow or deny type, and writes the whole set back. Failures are caught and handed to
    ''' ErrBeep.
    ''' </summary>
    Public Sub SetFileSecurity(ByVal fileName As String, ByVal UserAccount As String,
                     ByVal rights As FileSystemRights,
                     ByVal controlType As AccessControlType)
        Try
            ' Get a FileSecurity object that represents the
            ' current security settings.
            Dim fSecurity As FileSecurity = File.GetAccessControl(fileName)

            ' Add the FileSystemAccessRule to the security settings.
            fSecurity.AddAccessRule(New FileSystemAccessRule(UserAccount, rights, controlType))

            ' Set the new access settings.
            File.SetAccessControl(fileName, fSecurity)
        Catch ex As Exception
            ErrBeep()
        End Try
    End Sub

End Module
End Namespace
