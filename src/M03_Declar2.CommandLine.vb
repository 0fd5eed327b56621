' Turns a raw command line into slash switches and reads those switch lines back. UpdateCommand
' handles four input forms. A line already starting with "/" passes through. A line with RECON_
' words becomes an /A=RM login line. A line starting with A becomes an /A=AR line with a day
' number and optional text. Any other line is searched for a task file, dates, a minute step and
' -NOE/-NOH flags to build an /A=AC line. The reader functions split a switch line with
' CommandParser into keys and values that share an index, find keys with GetVectorIdx from index
' 1, and clear their ByRef outputs first so nothing from an earlier call survives.
Imports Torlafen.Net.M02_Declar
Imports Torlafen.Net.M77_AppOperat
Imports Torlafen.Net.M82_Libra


Namespace Torlafen.Net
Partial Module M03_Declar2

    ''' <summary>
    ''' Returns the rewritten line, or "" for a blank input; only the "/" form is returned without
    ''' being rebuilt from ParVct.
    ''' </summary>
    Public Function UpdateCommand(ByVal CmdLine As String) As String

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer

        Dim WrdVal As String
        Dim WrkVct() As String
        Dim ParVct() As String
        Dim ParVal As String

        Dim FstChr As String

        Dim Intv As Integer

        Dim BufDate As Date
        Dim WorkDay As Integer

        Dim IdxPos1 As Integer

        Dim InitPos As Integer
        Dim LastPos As Integer

        Dim FnConf1 As Boolean
        Dim SubPath As String
        Dim TaskPath As String
        Dim JustName As String
        Dim VID As Integer

        Dim BufLen As Integer ' 220210
        Dim IsDate As Boolean
        Dim DatTim1 As String
        Dim DatTim2 As String
        Dim DatTim3 As String

        ' Every later keyword match runs on uppercase text, so lowercase keywords still match, but
        ' copied values such as user names, passwords and task text come out uppercase too.
        CmdLine = UCase(Trim(CmdLine))
        If CmdLine = "" Then
            UpdateCommand = ""
            Exit Function
        End If

        WrdVal = ""
        ReDim WrkVct(-1)
        ReDim ParVct(-1)

        CmdLine = OdstranBileZnaky(CmdLine)
        FstChr = Microsoft.VisualBasic.Left(CmdLine, 1)
        ' An empty branch: a line in switch form is kept as it is after uppercasing and the
        ' OdstranBileZnaky pass.
        If FstChr = "/" Then
        ElseIf InStr(CmdLine, "RECON_USER:") > 0 Then ' 190103
            LineDemount(CmdLine, WrkVct, " ", "")
            i = UBound(WrkVct)
            ' ParVct gets the same upper bound as the word list so word j maps to slot j; slot 0
            ' is overwritten with the action switch, and a word matching none of the three
            ' prefixes leaves its slot unset.
            ReDim ParVct(i)
            ParVct(0) = "/A=RM"
            For j = 1 To i
                WrdVal = Trim(WrkVct(j))
                If InStr(WrdVal, "RECON_USER:") = 1 Then
                    ' The value is everything after the first colon, trimmed.
                    ParVct(j) = "/uN=" & Trim(Mid(WrdVal, InStr(WrdVal, ":") + 1))

                ElseIf InStr(WrdVal, "RECON_PASS:") = 1 Then
                    ParVct(j) = "/uP=" & Trim(Mid(WrdVal, InStr(WrdVal, ":") + 1))
                ElseIf InStr(WrdVal, "RECON_LANG:") = 1 Then
                    ParVal = Trim(Mid(WrdVal, InStr(WrdVal, ":") + 1))
                    ' The language is clamped through Val: "RECON_LANG:7" gives "4",
                    ' "RECON_LANG:X" gives Val 0 and so "0", and "2" stays "2".
                    If Val(ParVal) <= 0.0# Then ParVal = "0"    ' 190109
                    If Val(ParVal) > 4.0# Then ParVal = "4"     ' 190109
                    ParVct(j) = "/uL=" & ParVal                 ' 190109
                End If

            Next
            CmdLine = JoinStrings2(" ", ParVct)
        ElseIf FstChr = "A" Then
            ' The scan stops at the first word in one of the four A forms, so at most one day and
            ' one text switch follow "/A=AR".
            k = 0
            ReDim ParVct(0)
            ParVct(0) = "/A=AR"
            LineDemount(CmdLine, WrkVct, " ", "")
            i = UBound(WrkVct)
            For j = 1 To i
                WrdVal = Trim(WrkVct(j))
                IdxPos1 = InStr(WrdVal, ":")

                If WrdVal = "A" Then
                    Intv = 4
                    BufDate = Now()
                    ' The value 4 cast to DateInterval is DateInterval.Day, so this is yesterday
                    ' at midnight; run on the first of a month it yields the last day of the month
                    ' before, such as 30 or 31.
                    BufDate = DateAdd(CType(Intv, DateInterval), -1, BufDate.Date)
                    WorkDay = BufDate.Day

                    k = UBound(ParVct) + 1
                    ReDim Preserve ParVct(k)
                    ParVct(k) = "/eD /nD=" & Trim(Str(WorkDay))
                    Exit For

                ElseIf WrdVal Like "A#" Or
                        WrdVal Like "A##" Or
                        WrdVal Like "A###" Then

                    ' "A7" gives Mid from position 2, so "/eD /nD=7"; the day is taken as written.
                    WorkDay = Val(Mid(WrdVal, 2))
                    k = UBound(ParVct) + 1
                    ReDim Preserve ParVct(k)
                    ParVct(k) = "/eD /nD=" & Trim(Str(WorkDay))
                    Exit For

                ElseIf InStr(WrdVal, "A:") = 1 Then
                    Intv = 4
                    BufDate = Now()
                    BufDate = DateAdd(CType(Intv, DateInterval), -1, BufDate.Date)
                    WorkDay = BufDate.Day

                    ' Two slots are added here: k-1 receives the day and k the text, so "A:LOG"
                    ' yields "/eD /nD=" plus yesterday's day and "/t=LOG".
                    k = UBound(ParVct) + 1 + 1
                    ReDim Preserve ParVct(k)
                    ParVct(k - 1) = "/eD /nD=" & Trim(Str(WorkDay))
                    ' IdxPos1 is the first colon, so all text after it, including further colons,
                    ' becomes the /t value.
                    ParVct(k - 0) = "/t=" & Trim(Mid(WrdVal, IdxPos1 + 1))
                    Exit For

                ElseIf WrdVal Like "A#:*" Or
               WrdVal Like "A##:*" Or
               WrdVal Like "A###:*" Then
                    InitPos = 0
                    LastPos = 0
                    ' GetSubstring takes the digits between "A" and the colon, so "A12:LOG" yields
                    ' "/nD=12" and "/t=LOG".
                    WorkDay = Val(GetSubstring(WrdVal, "A", ":", InitPos, LastPos))
                    k = UBound(ParVct) + 1 + 1
                    ReDim Preserve ParVct(k)
                    ParVct(k - 1) = "/eD /nD=" & Trim(Str(WorkDay))
                    ParVct(k - 0) = "/t=" & Trim(Mid(WrdVal, IdxPos1 + 1))
                    Exit For
                End If

            Next
            CmdLine = JoinStrings2(" ", ParVct)
        Else

            ' Builds an /A=AC line; FnConf1 records whether a task file has been found.
            FnConf1 = False

            ' A quoted name is tried first and a bracketed one second; InitPos and LastPos come
            ' back marking the span that is cut out at the end of this block.
            SubPath = Trim(GetSubstring2(CmdLine, """", InitPos, LastPos))
            If SubPath = "" Then SubPath = Trim(GetSubstring(CmdLine, "[", "]", InitPos, LastPos))
            ReDim ParVct(0)

            If SubPath <> "" Then

                AnalyzeTaskName(SubPath, TaskPath, JustName, VID)
                SubPath = TaskPath & JustName & ".BDT"
                If FilePresent(SubPath) Then
                    If VID > 0 Then
                        JustName = JustName & "@V" & Trim(Str(VID))
                    End If

                    FnConf1 = True
                    ' ParVct was just resized to one slot, so k is 1 and slots 0 and 1 receive the
                    ' action and the task name.
                    k = UBound(ParVct) + 1 ' 220705
                    ReDim Preserve ParVct(k)
                    ParVct(k - 1) = "/A=AC"
                    ParVct(k - 0) = "/tN=" & Trim(TaskPath & JustName & ".BDT")
                End If

                ' The quoted or bracketed span is removed whether or not its file exists, so its
                ' text is never reread as a date, step or flag.
                CmdLine = Trim(Left(CmdLine, InitPos - 1)) & " " & Trim(Mid(CmdLine, LastPos + 1))   '220210
                CmdLine = Trim(CmdLine)                                                            '220210

            End If

            LineDemount(UCase(CmdLine), WrkVct, " ", "")
            i = UBound(WrkVct)

            ' Without a quoted or bracketed match, the first word whose .BDT file exists becomes
            ' the task; blanking it keeps later passes from reading it again.
            If Not FnConf1 Then

                For j = 1 To i

                    WrdVal = Trim(WrkVct(j))

                    If WrdVal <> "" Then

                        AnalyzeTaskName(WrdVal, TaskPath, JustName, VID)       ' 210830
                        SubPath = TaskPath & JustName & ".BDT"
                        If FilePresent(SubPath) Then
                            If VID > 0 Then
                                JustName = JustName & "@V" & Trim(Str(VID))
                            End If

                            FnConf1 = True
                            k = UBound(ParVct) + 1 ' 220705
                            ReDim Preserve ParVct(k)
                            ParVct(k - 1) = "/A=AC"
                            ParVct(k - 0) = "/tN=" & Trim(TaskPath & JustName & ".BDT")
                            WrkVct(j) = ""                            '220210
                            Exit For

                        End If
                    End If

                Next
            End If

            ' Each pass below reads only words not yet blanked and blanks what it uses, so one
            ' word feeds at most one switch, and the order of dates, step, -NOE and -NOH decides
            ' which switch wins.
            For j = 1 To i

                WrdVal = Trim(WrkVct(j))

                If WrdVal <> "" Then

                    ' GetWinDateTime sets IsDate, and GetAppDateTime is asked to keep the time
                    ' part only when the word is longer than 11 characters.
                    DatTim1 = GetAppDateTime(GetWinDateTime(WrdVal, IsDate), Len(WrdVal) > 11) '  220117

                    If IsDate Then

                        ' The first date found becomes /d1 and the second /d2; any further date is
                        ' left in WrkVct and so is not passed on.
                        If DatTim2 = "" Then
                            DatTim2 = Microsoft.VisualBasic.Left(DatTim1, 16)
                            ' A short, date-only word keeps the first 10 characters; a longer one
                            ' keeps 16, covering the date with hours and minutes.
                            If Len(WrdVal) < 11 Then
                                DatTim2 = Microsoft.VisualBasic.Left(DatTim2, 10)
                            End If
                            k = UBound(ParVct) + 1
                            ReDim Preserve ParVct(k)
                            ParVct(k) = "/d1=" & DatTim2
                            WrkVct(j) = ""
                        ElseIf DatTim3 = "" Then
                            DatTim3 = Microsoft.VisualBasic.Left(DatTim1, 16)
                            If Len(WrdVal) < 11 Then
                                DatTim3 = Microsoft.VisualBasic.Left(DatTim3, 10)
                            End If
                            k = UBound(ParVct) + 1
                            ReDim Preserve ParVct(k)
                            ParVct(k) = "/d2=" & DatTim3
                            WrkVct(j) = ""
                        End If

                    End If

                End If

            Next


            For j = 1 To i  '220503

                WrdVal = Trim(WrkVct(j))
                If WrdVal <> "" Then

                    ' Only a numeric word is the step (IsAppInt takes any text as 0), so a switch
                    ' such as "-NOE" after the date stays a switch.
                    If IsNumeric(WrdVal) AndAlso IsAppInt(WrdVal, BufLen) Then

                        ' The step is clamped to one day of minutes: "2000" gives "/dS=1440" and
                        ' "0" gives "/dS=1".
                        If BufLen > 1440 Then
                            BufLen = 1440
                        ElseIf BufLen < 1 Then
                            BufLen = 1
                        End If

                        k = UBound(ParVct) + 1
                        ReDim Preserve ParVct(k)
                        ParVct(k) = "/dS=" & Trim(Str(BufLen))
                        WrkVct(j) = ""
                        Exit For

                    End If

                End If

            Next


            For j = 1 To i

                WrdVal = Trim(WrkVct(j))
                If WrdVal <> "" Then '220503

                    ' InStr equal to 1 is a prefix match, so any word beginning with -NOE counts;
                    ' only the first such word adds /nE.
                    If InStr(WrdVal, "-NOE") = 1 Then

                        k = UBound(ParVct) + 1
                        ReDim Preserve ParVct(k)
                        ParVct(k) = "/nE"
                        WrkVct(j) = ""
                        Exit For

                    End If

                End If

            Next

            For j = 1 To i

                WrdVal = Trim(WrkVct(j))
                If WrdVal <> "" Then '220503

                    ' The same prefix rule applies to -NOH, and only its first match adds /nH.
                    If InStr(WrdVal, "-NOH") = 1 Then

                        k = UBound(ParVct) + 1
                        ReDim Preserve ParVct(k)
                        ParVct(k) = "/nH"
                        WrkVct(j) = ""
                        Exit For

                    End If

                End If

            Next

            ' Only ParVct is joined, so words that no pass consumed are dropped from the result.
            CmdLine = JoinStrings2(" ", ParVct)

        End If

        UpdateCommand = CmdLine
    End Function

    ''' <summary>
    ''' Returns the trimmed value paired with key A; an upper bound of 0 from CommandParser is taken
    ''' to mean no key-value pairs, since lookups begin at index 1.
    ''' </summary>
    Public Function GetProcessRequired(ByVal CmdLine As String) As String

        Dim i As Integer
        Dim WrkVct() As String
        Dim ParVct() As String

        CmdLine = UCase(Trim(CmdLine))
        If CmdLine = "" Then
            GetProcessRequired = ""
            Exit Function
        End If

        CommandParser(CmdLine, WrkVct, ParVct)
        i = UBound(WrkVct) '150611
        If i = 0 Then
            GetProcessRequired = ""
            Exit Function
        End If

        ' The value is read from ParVct at the index where "A" was found in WrkVct.
        i = GetVectorIdx(1, "A", WrkVct)
        If i > 0 Then
            GetProcessRequired = Trim(ParVct(i))
        Else

        End If


    End Function

    ''' <summary>
    ''' Returns True only for a line with distinct source and target codes, a file and a working
    ''' folder, filling the ByRef outputs from the keys found along the way.
    ''' </summary>
    Public Function IsDataPumpingRequired(ByVal CmdLine As String,
                                      ByRef ProcID As String,
                                      ByRef BegDate As String,
                                      ByRef EndDate As String,
                                      ByRef StepMinutes As Integer,
                                      ByRef SrcID As String,
                                      ByRef TrgID As String,
                                      ByRef FileID As String,
                                      ByRef PerStamp As Integer,
                                      ByRef AvgVal As Boolean,
                                      ByRef RecVal As Boolean) As Boolean

        Dim j As Integer

        Dim ParVct() As String
        Dim OptVct() As String

        Dim WrkDir As String
        Dim ParVal As String ' 210612

        Dim ReqKey() As String

        Dim ParNum As Integer

        ' Outputs are cleared first, so a False return leaves only values read during this call.
        ProcID = ""
        BegDate = ""
        EndDate = ""
        StepMinutes = 0S
        SrcID = ""
        TrgID = ""
        FileID = ""
        PerStamp = 0S
        AvgVal = False
        RecVal = False

        If String.IsNullOrEmpty(CmdLine) Then
            IsDataPumpingRequired = False 'Failure
        Else

            ReDim ParVct(-1)
            ReDim OptVct(-1)

            CommandParser(CmdLine, ParVct, OptVct)

            ' IsArrayOK guards the UBound call on the next line.
            If Not IsArrayOK(ParVct) Then
                IsDataPumpingRequired = False 'Failure
                Exit Function
            End If

            ParNum = UBound(ParVct)
            If ParNum = 0 Then
                IsDataPumpingRequired = False 'Failure
            Else

                ' Concatenating with "" turns a Nothing path into "", so the final WrkDir test can
                ' catch it.
                WrkDir = PathTo.App & ""

                ' The Select below branches on each key's position in this table, so an entry and
                ' its Case number must stay aligned.
                ReDim ReqKey(10)

                ReqKey(0) = "a"     'proc code
                ReqKey(1) = "d1"    'proc date beg
                ReqKey(2) = "d2"    'proc date end
                ReqKey(3) = "tS"    'time step
                ReqKey(4) = "sN"    'source pdb code
                ReqKey(5) = "tN"    'target pdb code
                ReqKey(6) = "fN"    'file
                ReqKey(7) = "pT"    'Period stamp
                ReqKey(8) = "aV"    'Averaging
                ReqKey(9) = "rV"    'Recover Values
                ReqKey(10) = "pA"   'Remote PDB path to add

                'Parameters Verification
                Dim ReqNum As Integer
                Dim k As Integer
                ReqNum = UBound(ReqKey)
                Dim ParKey2 As String

                For k = 0 To ReqNum

                    ' Keys are uppercased before lookup, so the mixed case in the table is only
                    ' for reading.
                    ParKey2 = UCase(ReqKey(k))
                    j = GetVectorIdx(1, ParKey2, ParVct)

                    If j > 0 Then

                        ' A Nothing value is replaced with "" so the Trim, Val and empty tests
                        ' below always see a string.
                        If String.IsNullOrEmpty(OptVct(j)) Then OptVct(j) = ""

                        Select Case k


                            '-------------------------------------------------------------------------------------------
                            Case 0  'PROGRAM CODE
                                ProcID = Trim(OptVct(j))
                                ProcID = UCase(ProcID)
                                ' Key A is checked first, so a wrong action returns False before
                                ' any other output is filled; when no A key is present this check
                                ' never runs.
                                If Not ProcID = "PUMP" Then
                                    IsDataPumpingRequired = False 'Failure
                                    Exit Function
                                End If
                            '-------------------------------------------------------------------------------------------
                            Case 1  'PROCESSING DATE BEG
                                BegDate = OptVct(j)

                                '--------------------------------------------------------------
                            Case 2  'PROCESSING DATE END
                                EndDate = OptVct(j)
                                '-------------------------------------------------------------------------------------------
                            Case 3  ' Minutes Step
                                ParVal = OptVct(j)
                                ' Val turns non-numeric text into 0, which the clamp raises to 1;
                                ' "3000" is lowered to 1440 and "90" stays.
                                StepMinutes = Val(ParVal)

                                If StepMinutes < 1 Then
                                    StepMinutes = 1
                                ElseIf StepMinutes > 1440 Then
                                    StepMinutes = 1440
                                End If

                        '-------------------------------------------------------------------------------------------
                            Case 4  'SOURCE DATABASE CODE
                                SrcID = OptVct(j)
                        '-------------------------------------------------------------------------------------------
                            Case 5  'TARGET DATABASE CODE
                                TrgID = OptVct(j)
                        '-------------------------------------------------------------------------------------------
                            Case 6  'DATABASE INPUT FILE
                                FileID = OnDisk(OptVct(j))
                        '-------------------------------------------------------------------------------------------
                            Case 7  ' Period stamp
                                PerStamp = Val(OptVct(j))
                        '-------------------------------------------------------------------------------------------
                            Case 8  ' Averaging
                                ' The mere presence of the key turns averaging on; its value is
                                ' ignored, and the same holds for recovery below.
                                AvgVal = True
                        '-------------------------------------------------------------------------------------------
                            Case 9  ' Recovery
                                RecVal = True
                            Case 10   ' Remote path
                                ' PathTo.App is changed during parsing, only for an existing
                                ' folder, and stays changed even if the checks below return False.
                                OptVct(j) = OnDisk(OptVct(j))
                                If PathPresent(OptVct(j)) Then
                                    WrkDir = SlashAddition(OptVct(j))
                                    PathTo.App = WrkDir
                                End If

                        End Select ' Case k

                    End If


                Next k

                ' The checks run in order: source set, target set, source and target different,
                ' file set, working folder set.
                If SrcID = "" Then
                    IsDataPumpingRequired = False 'Failure
                ElseIf TrgID = "" Then
                    IsDataPumpingRequired = False 'Failure
                ElseIf SrcID = TrgID Then
                    IsDataPumpingRequired = False 'Failure
                ElseIf FileID = "" Then
                    IsDataPumpingRequired = False 'Failure
                ElseIf WrkDir = "" Then
                    IsDataPumpingRequired = False 'Failure
                Else
                    IsDataPumpingRequired = True ' Success
                End If

            End If

        End If

    End Function

    ''' <summary>
    ''' Reads a login line of the kind UpdateCommand builds from RECON_ words; True needs action RM,
    ''' a user name and a password.
    ''' </summary>
    Public Function IsRunningUnderRM(ByVal CmdLine As String,
                                     ByRef username As String,
                                     ByRef UserPass As String,
                                     ByRef UserLang As String) As Boolean

        Dim j As Integer

        Dim ParVct() As String
        Dim OptVct() As String

        Dim ParKey As String
        Dim ParNum As Integer

        username = ""
        UserPass = ""
        ' The language defaults to "0", the same value UpdateCommand's lower clamp produces.
        UserLang = "0"

        If String.IsNullOrEmpty(CmdLine) Then
            IsRunningUnderRM = False 'Failure
        Else

            ReDim ParVct(-1)
            ReDim OptVct(-1)

            CommandParser(CmdLine, ParVct, OptVct)

            If Not IsArrayOK(ParVct) Then
                IsRunningUnderRM = False 'Failure
                Exit Function
            End If

            ParNum = UBound(ParVct)
            If ParNum = 0 Then
                IsRunningUnderRM = False 'Failure
                Exit Function
            End If

            Dim ReqKey() As String

            ReDim ReqKey(3)

            ReqKey(0) = "a"     'PROC CODE
            ReqKey(1) = "uN"    'user name
            ReqKey(2) = "uP"    'user pass
            ReqKey(3) = "uL"    'user lang


            'Parameters Verification
            Dim ReqNum As Integer
            Dim k As Integer
            ReqNum = UBound(ReqKey)
            Dim ParKey2 As String


            For k = 0 To ReqNum

                ParKey2 = UCase(ReqKey(k))
                j = GetVectorIdx(1, ParKey2, ParVct)

                If j > 0 Then

                    If String.IsNullOrEmpty(OptVct(j)) Then OptVct(j) = ""

                    Select Case k

                        '-------------------------------------------------------------------------------------------
                        Case 0  'PROGRAM CODE
                            ' The action is trimmed and uppercased before comparison, so "rm" is
                            ' accepted too.
                            ParKey = UCase(Trim(OptVct(j)))
                            If Not ParKey = "RM" Then
                                IsRunningUnderRM = False 'Failure  
                                Exit Function
                            End If

                        '-------------------------------------------------------------------------------------------
                        Case 1  'user name
                            username = OptVct(j)

                        '-------------------------------------------------------------------------------------------
                        Case 2  'user pass
                            UserPass = OptVct(j)

                        '-------------------------------------------------------------------------------------------
                        Case 3  'user lang
                            UserLang = OptVct(j)

                     '-------------------------------------------------------------------------------------------
                    End Select

                End If


            Next

            ' The language is optional, and a line without an A key can still succeed here.
            If username = "" Then
                IsRunningUnderRM = False 'Failure
            ElseIf UserPass = "" Then
                IsRunningUnderRM = False 'Failure
            Else
                IsRunningUnderRM = True
            End If

        End If

    End Function

    ''' <summary>
    ''' Fills user name, rank, language and installation path from the switches, then starts the
    ''' application and returns True.
    ''' </summary>
    Public Function IsRunningUnderPDIS(ByVal CmdLine As String,
                                       ByRef UserName As String,
                                       ByRef UserRank As String,
                                       ByRef UserLang As String,
                                       ByRef PDISPath As String) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim ParKey As String
        Dim ParVct() As String
        Dim OptVct() As String


        UserName = ""
        UserRank = ""
        UserLang = "0"
        PDISPath = ""

        ' In Visual Basic, comparing Nothing with "" using = gives True, so a null line also
        ' returns False here.
        If CmdLine = "" Then
            IsRunningUnderPDIS = False
            Exit Function
        End If

        CommandParser(CmdLine, ParVct, OptVct)
        i = UBound(ParVct)
        If i = 0 Then
            IsRunningUnderPDIS = False
            Exit Function
        End If

        Dim ParMan() As String

        ReDim ParMan(4)
        ParMan(0) = "a"     ' PROCESS
        ParMan(1) = "uN"    ' USER NAME
        ParMan(2) = "uR"    ' USER RANK
        ParMan(3) = "uL"    ' USER LANGUAGE
        ParMan(4) = "dA"    ' PDIS installation path

        For j = 0 To UBound(ParMan)
            ParKey = ParMan(j).ToUpper
            k = GetVectorIdx(1, ParKey, ParVct)
            If k > 0 Then

                Select Case j
                    Case 0 'PROCESS
                        ParKey = OptVct(k)
                        ' The value is compared as is, without the trimming and case folding used
                        ' for the RM check.
                        If Not ParKey = "PDIS" Then
                            IsRunningUnderPDIS = False
                            Exit Function
                        End If
                    Case 1 ' USER NAME
                        UserName = OptVct(k)
                    Case 2 ' USER RANK
                        UserRank = OptVct(k)
                    Case 3 ' USER LANGUAGE
                        UserLang = OptVct(k)
                    Case 4 'PDIS installation path
                        PDISPath = SlashAddition(OptVct(k))
                End Select

            Else


            End If

        Next
        ' Any line reaching this point, whether its A value is PDIS or it has no A key, runs
        ' App_Start and returns True; no other value is checked.
        Call App_Start("") ' 231020
        IsRunningUnderPDIS = True
    End Function

End Module
End Namespace
