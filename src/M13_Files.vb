' Serialises the in-memory model held in BDT (plus its GUI layout) into a sectioned text file, and
' adds helpers for backup copies, version strings, log appends and configuration defaults.
' BDT_Save builds the whole file in the shared G_SB buffer, one section per entry of G_BDT_KEYS,
' and writes it to disk only at the end. G_BDT_KEYS must be filled before a save, and [STREAMS]
' must come before [STRMLAYOUT] in it. CFG_Defaults resets CFG and finishes through
' CON_UpdateColors, which maps every colour field through GetUpdatedColor.
Option Strict Off
Option Explicit On

Namespace Torlafen.Net
Partial Module M13_Files
    ''' <summary>
    ''' Section headers in output order; each entry is printed as its own line, followed by that
    ''' section's data.
    ''' </summary>
    Public G_BDT_KEYS() As String
    ''' <summary>
    ''' Buffer shared by BDT_Save and its Save* helpers; BDT_Save replaces it on every call.
    ''' </summary>
    Public G_SB As ClsSBuilder
    ''' <summary>
    ''' Returns True once the buffer has been built and handed to SaveOnDisk; returns False when a
    ''' guard refuses the save or an exception is caught.
    ''' </summary>
    Public Function BDT_Save(ByVal FileBDT As String) As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim ok As Boolean
        Dim msg As String
        Dim k As Integer
        Dim Version As String
        Dim nStr As Integer
        Dim key As String
        msg = ""
        ' A BasicSI model or an active Vari ID blocks saving: it beeps and returns False without
        ' touching the file.
        If BDT.BasicSI Then ErrBeep() : Exit Function
        If BDT.Vari.ID > 0 Then ErrBeep() : Exit Function
        Try
            ' Refreshes the stream and node counts stored in BDT before any section is written.
            CountDependentStreams()
            BDT.nEnS = EnergyStreamsCount()
            BDT.nHyS = HydraulicStreamsCount()
            BDT.nStS = StockStreamsCount(True)
            BDT.Node.nHyN = HydraulicNodesCount()
            G_SB = New ClsSBuilder()
            G_SB.sb = New System.Text.StringBuilder
            Version = G_Version
            ' k is never assigned and stays 0; the parentheses pass a copy, so no callee can
            ' change it.
            G_SB.WriteLine((k), Version)
            ' Unknown keys still get their header line, then only a beep from Case Else, so the
            ' file keeps the same section order as G_BDT_KEYS.
            For n1 As Integer = 0 To UBound(G_BDT_KEYS)
                key = G_BDT_KEYS(n1)
                G_SB.PrintLine((k), key)
                Select Case key
                    Case "[TITLE]"
                        G_SB.WriteLine((k), BDT.Desc & "")
                    Case "[UNITS]"
                        SaveUnits(k)
                    Case "[ATMPRES]"
                        G_SB.WriteLine((k), BDT.AtmPres)
                    Case "[COMPONENTS]"
                        G_SB.WriteLine((k), BDT.C.n)
                        For i = 1 To BDT.C.n
                            G_SB.WriteLine((k), BDT.C.ID(i), BDT.C.Desc(i) & "", BDT.C.DtbID(i) & "", BDT.C.CHL(i) & "", BDT.C.NEC(i))
                            ' NEC may be negative, so its absolute value gives the element-line
                            ' count; NEC = -2 writes its sign on the component line, then two
                            ' EC/ECX lines.
                            For j = 1 To Math.Abs(BDT.C.NEC(i))
                                G_SB.WriteLine((k), BDT.C.EC(i, j), BDT.C.ECX(i, j))
                            Next j
                        Next i
                    Case "[STREAMS]"
                        ' nStr starts at 0 and only this call can change it, so if [STREAMS] came
                        ' after [STRMLAYOUT], no stream layout would be written.
                        SaveStreams(k, nStr)
                    Case "[NODES]"
                        SaveNodes(k)
                    Case "[REACTIONS]"
                        SaveReactions(k)
                    Case "[REACTORS]"
                        SaveReactors(k)
                    Case "[TEMPERATURES]"
                        SaveVariables(k, BDT.T, BDT.PrepT)
                    Case "[PRESSURES]"
                        SaveVariables(k, BDT.P, BDT.PrepP)
                    Case "[WETNESSES]"
                        SaveVariables(k, BDT.X, BDT.PrepX)
                    Case "[ROUGHNESSES]"
                        SaveVariables(k, BDT.Eps, BDT.PrepEps)
                    Case "[AUXILIARIES]"
                        SaveVariables(k, BDT.A, BDT.PrepAux)
                    Case "[FUNCTIONS]"
                        SaveHeatFunctions(k)
                    Case "[EXCHANGERS]"
                        SaveHeatExchangers(k)
                    Case "[HEATNODES]"
                        SaveHeatNodes(k)
                    Case "[EQUATIONS]"
                        G_SB.WriteLine((k), BDT.UDE.n)
                        For i = 1 To BDT.UDE.n
                            ' Writes the ReplaceCode result back into BDT.UDE.Desc, so the model
                            ' itself keeps single quotes where double quotes were, not only the
                            ' file.
                            BDT.UDE.Desc(i) = ReplaceCode(BDT.UDE.Desc(i), Chr(34), Chr(39))
                            G_SB.WriteLine((k), BDT.UDE.ID(i), BDT.UDE.Desc(i) & "", BDT.UDE.Body(i), BDT.UDE.Used(i))
                        Next i
                    Case "[GROUPS]"
                        G_SB.WriteLine((k), BDT.Group.n)
                        Dim NGM As Integer
                        For i = 1 To BDT.Group.n
                            G_SB.WriteLine((k), BDT.Group.ID(i))
                            ' Each group is saved as its ID, its member count from GetNGM, then
                            ' one line per member with the three Memb slots 0 to 2.
                            NGM = GetNGM(i)
                            G_SB.WriteLine((k), NGM)
                            For j = 1 To NGM
                                G_SB.WriteLine((k), BDT.Group.Memb(i, j, 0), BDT.Group.Memb(i, j, 1), BDT.Group.Memb(i, j, 2))
                            Next j
                        Next i
                    Case "[YIELDS]"
                        G_SB.WriteLine((k), BDT.Yield.n)
                        Dim NYM As Integer
                        For i = 1 To BDT.Yield.n
                            G_SB.WriteLine((k), BDT.Yield.ID(i))
                            NYM = GetNYM(i)
                            G_SB.WriteLine((k), NYM)
                            For j = 1 To NYM
                                G_SB.WriteLine((k), BDT.Yield.Memb(i, j, 0), BDT.Yield.Memb(i, j, 1), BDT.Yield.Memb(i, j, 2))
                            Next j
                        Next i
                    Case "[COMMENTS]"
                        G_SB.WriteLine((k), BDT.Com.n)
                        For i = 1 To BDT.Com.n
                            G_SB.WriteLine((k), BDT.Com.Txt(i))
                        Next i
                    Case "[STRMLAYOUT]"
                        ' One header line per stream, then PPL(i) segment lines; only the first
                        ' segment line is prefixed with PPL, so with PPL = 3 a reader sees a
                        ' five-value line then two four-value lines.
                        For i = 1 To nStr
                            G_SB.WriteLine((k), BDT.Strm.ID(i), GUI.SDir(i), GUI.X1S(i), GUI.Y1S(i))
                            For j = 1 To GUI.PPL(i)
                                If j = 1 Then
                                    G_SB.WriteLine((k), GUI.PPL(i), GUI.X1F(i, j), GUI.Y1F(i, j), GUI.X2F(i, j), GUI.Y2F(i, j))
                                Else
                                    G_SB.WriteLine((k), GUI.X1F(i, j), GUI.Y1F(i, j), GUI.X2F(i, j), GUI.Y2F(i, j))
                                End If
                            Next j
                        Next i
                    Case "[NODELAYOUT]"
                        For i = 1 To BDT.Node.n
                            G_SB.WriteLine((k), BDT.Node.ID(i), GUI.X1N(i), GUI.Y1N(i), GUI.X2N(i), GUI.Y2N(i))
                        Next i
                    Case "[EXCHLAYOUT]"
                        For i = 1 To BDT.Exch.n
                            G_SB.WriteLine((k), BDT.Exch.ID(i), GUI.xCTR(i), GUI.yCTR(i), GUI.rCirc(i))
                        Next i
                    Case "[COMMLAYOUT]"
                        For i = 1 To BDT.Com.n
                            G_SB.WriteLine((k), BDT.Com.Txt(i), GUI.X1D(i), GUI.Y1D(i))
                        Next i
                    Case "[IMAGLAYOUT]"
                        G_SB.WriteLine((k), GUI.ID & "", GUI.X1I, GUI.Y1I, GUI.X2I, GUI.Y2I)
                    Case "[INTERVALS]"
                        G_SB.WriteLine((k), BDT.DayHour1 & "")
                        G_SB.WriteLine((k), BDT.BalStep)
                    Case "[TARGET]"
                        G_SB.WriteLine((k), BDT.ExpTarget & "")
                    Case "[QMINTAG]"
                        G_SB.WriteLine((k), BDT.ExpQmin & "")
                    Case "[LASTIMPORT]"
                        G_SB.WriteLine((k), BDT.BalTime2 & "")
                    Case "[OUTOFEXPORT]"
                        ' Two arrays are written back to back in this one section.
                        G_SB.WriteLineArr((k), BDT.OutOfExp)
                        G_SB.WriteLineArr((k), BDT.OutOfExp2)
                    Case Else
                        ErrBeep()
                End Select
            Next n1
            ok = True
            ' The old file is deleted before the buffer is written.
            KillFile(FileBDT)
            G_SB.SaveOnDisk(FileBDT)
            ' Drops the text buffer once it is on disk; G_SB itself stays set until the next save.
            G_SB.sb = Nothing
            SaveHistComm(BDT.BalTime2 & "")
        Catch ex As Exception
            msg = ex.Message
        Finally
            FileClose(k)
        End Try
        Return ok
    End Function
    ''' <summary>
    ''' Copies strFile to a sibling file built from the folder part, BaseName and strExt, and
    ''' reports whether that copy now exists.
    ''' </summary>
    Public Function FileBackUp(ByVal strFile As String, Optional ByVal strExt As String = ".BAK") As Boolean
        Dim ok As Boolean
        ' An empty extension falls back to the same ".BAK" default as an omitted one.
        If strExt = "" Then strExt = ".BAK"
        Dim strPath As String = PlusChar(BasePath(strFile), "\")
        Dim strFil As String = BaseName(strFile)
        Dim strFic As String = strPath & strFil & strExt
        KillFile(strFic)
        ' The copy is only attempted when the old backup really went away, so a locked old backup
        ' makes the function return False.
        If Not FilePresent(strFic) Then
            Call IsFileCopied(strFile, strFic, "")
            ok = FilePresent(strFic)
        End If
        Return ok
    End Function
    Public Function GetCurVersion() As String
        Dim strVers As String
        Dim tabVers() As String
        Dim iub As Integer
        strVers = My.Application.Info.Version.ToString
        tabVers = strVers.Split(".")
        iub = tabVers.GetUpperBound(0)
        tabVers(iub - 1) = tabVers(iub)
        ReDim Preserve tabVers(iub - 1)
        Return String.Join(".", tabVers)
    End Function
    Public Function GetVersionNum(ByVal strVersion As String) As Short
        strVersion = Trim(strVersion)
        If strVersion = "" Then Return 0
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim m As Integer
        Dim nVersNum As Integer
        ' Unparseable text returns 0, the same as an empty string.
        If Not VersionKnown(strVersion, i, j, k, m) Then Return nVersNum
        nVersNum = i * 1000 + j * 100 + k * 0 + m
        Return nVersNum
    End Function
    Public Function VersionKnown(ByVal strVersion As String, ByRef intMajor As Integer,
                      ByRef intMinor As Integer, ByRef intBuild As Integer, ByRef intRevision As Integer) As Boolean
        ' Returns False with the ByRef outputs untouched when the text is empty or has fewer than
        ' three dot fields; fields past the fourth are ignored.
        strVersion = (strVersion & "").Trim
        If strVersion = "" Then Return False
        Dim VItems() As String = strVersion.Split(".")
        If VItems.Length < 3 Then Return False
        ' A three-field version is read as major.minor.revision: the third value moves to the
        ' revision slot and build becomes "0".
        If VItems.Length = 3 Then ReDim Preserve VItems(3) : VItems(3) = VItems(2) : VItems(2) = "0"
        ' From here on a False return leaves all four outputs at -1; they only get real values
        ' once every field passes IsAppInt.
        intMajor = -1
        intMinor = -1
        intBuild = -1
        intRevision = -1
        Dim Major As Integer, Minor As Integer, Build As Integer, Revision As Integer
        If Not IsAppInt(VItems(0), Major) Then Return False
        If Not IsAppInt(VItems(1), Minor) Then Return False
        If Not IsAppInt(VItems(2), Build) Then Return False
        If Not IsAppInt(VItems(3), Revision) Then Return False
        intMajor = Major
        intMinor = Minor
        intBuild = Build
        intRevision = Revision
        Return True
    End Function
    ''' <summary>
    ''' Appends each parameter as one line to strFile, or to RF.LOG when strFile is blank, and in
    ''' automatic mode may copy the lines into the RF_Auto.Wrn file.
    ''' </summary>
    Public Sub AppendToFile(ByVal strFile As String, ByVal ParamArray vntPar() As Object)
        If Not IsArray(vntPar) Then Exit Sub
        Dim i As Integer, strTmp As String
        strFile = Trim(strFile & "")
        If strFile = "" Then strFile = Trim(RF.LOG)
        If strFile = "" Then Exit Sub
        ' Any error jumps to L0, which closes whichever file handle is current and ends the Sub
        ' silently.
        On Error GoTo L0
        Dim nSav As Integer = FreeFile()
        FileOpen(nSav, strFile, OpenMode.Append)
        For i = 0 To UBound(vntPar)
            strTmp = vntPar(i)
            PrintLine(nSav, strTmp)
        Next
        ' Mirroring needs automatic mode, a warnings file that differs from the target ignoring
        ' case but shares its folder, and a target whose name lacks "_DEBUG.LOG" (InStr here
        ' compares case-sensitively).
        If TSK.AutoMode And RF_Auto.Wrn <> "" Then
            If UCase(RF_Auto.Wrn) <> UCase(strFile) Then
                Dim arr() As String = {}
                Dim strPathBase1 As String = UCase(BasePath(RF_Auto.Wrn))
                Dim strPathBase2 As String = UCase(BasePath(strFile))
                If strPathBase1 = strPathBase2 Then
                    If InStr(strFile, "_DEBUG.LOG") = 0 Then
                        ' The log file is closed first, so the handle closed at L0 is the warnings
                        ' file.
                        FileClose(nSav) : nSav = FreeFile()
                        FileOpen(nSav, RF_Auto.Wrn, OpenMode.Append)
                        For i = 0 To UBound(vntPar)
                            strTmp = vntPar(i)
                            ' Lines for which GetShallowSubstring finds a "[ ... )" part are left
                            ' out of the warnings file; lines starting with "..." are copied
                            ' unchanged.
                            If GetShallowSubstring(strTmp, "[", ")") = "" Then
                                If Left(strTmp, 3) <> "..." Then        'message of overflowing
                                    ' Splits on ":"; with pieces A:B:C, a date in B turns the line
                                    ' into "C", otherwise a date in C empties that last piece and
                                    ' the pieces are joined again.
                                    LineDemount(strTmp, arr, ":")
                                    If UBound(arr) > 0 Then
                                        Dim bDate As Boolean, dt As Date
                                        dt = GetWinDateTime(arr(1), bDate)
                                        If bDate Then 'skip first column containing timestamp
                                            strTmp = arr(UBound(arr))
                                        Else 'Last column contains timestamp?
                                            dt = GetWinDateTime(arr(UBound(arr)), bDate)
                                            If bDate Then 'then skip it
                                                arr(UBound(arr)) = ""
                                                strTmp = JoinStrings2(":", arr)
                                            End If
                                        End If
                                    End If
                                End If
                                PrintLine(nSav, strTmp)
                            End If
                        Next
                    End If
                End If
            End If
        End If
L0:     FileClose(nSav)
    End Sub
    ''' <summary>
    ''' Values 0 to 15 are treated as QBColor palette indexes and converted; any other value is
    ''' returned as is, so 12 becomes QBColor(12) and 255 stays 255.
    ''' </summary>
    Public Function GetUpdatedColor(ByVal Color As Integer, ByVal Updated As Boolean) As Integer
        GetUpdatedColor = Color
        Select Case Color
            Case 0 To 15
                GetUpdatedColor = QBColor(Color)
            Case Else
                GetUpdatedColor = Color
        End Select
        If GetUpdatedColor <> Color Then Updated = True
    End Function
    ''' <summary>
    ''' Resets every configuration field to its built-in default, including the font from the
    ''' default charset.
    ''' </summary>
    Public Sub CFG_Defaults()
        CFG.Lang = 0
        CFG.Debug = 0
        CFG.VersionNum = G_VersionNum
        CFG.Charset = GetDefaultCharset()
        CFG.FName = GetDefaultFont(CFG.Charset)
        CFG.PISDK = 1
        CFG.QXB = 0.001
        CFG.QEB = 0.01
        CFG.QNH = 0.001
        CFG.SQP = 1
        CFG.SQPD = 0
        CFG.IterMax = 10
        CFG.IterTwice = 0
        CFG.EpsA = 0.00000000000001
        CFG.EpsR = 0.0001
        CFG.IncidMax = 50
        CFG.FractMax = 20
        CFG.PrevMax = 6
        CFG.BColor = 16777215
        CFG.NColor = 14737632
        CFG.NColorN = 16777215
        CFG.NColorR = 65535
        CFG.NColorH = 12640511
        CFG.NColorHy = 65280
        CFG.EColor = 12632319
        CFG.SColorL = 16777215
        CFG.SColorM = 8421504
        CFG.SColorD = 16711680
        CFG.SColorH = 255
        CFG.SColorHy = 65280
        CFG.CColor = 16711680
        CFG.SThick = 2
        CFG.FNode = 5
        CFG.FStrm = 5
        CFG.FCom = 5
        CFG.HServer = ""
        CFG.Target2 = ""
        CFG.Encoding = GetDefaultEncoding()
        CFG.Chunk = GetDefaultcHUNK()
        ' All default colours here are above 15, so this pass leaves them unchanged; it matters
        ' for colours that hold palette indexes.
        CON_UpdateColors(False)
    End Sub
    ''' <summary>
    ''' Runs all thirteen colour fields of CFG through GetUpdatedColor, so any field holding a 0 to
    ''' 15 palette index is replaced by its QBColor value.
    ''' </summary>
    Public Sub CON_UpdateColors(ByVal Updated As Boolean)
        Updated = False
        CFG.BColor = GetUpdatedColor(CFG.BColor, Updated)
        CFG.NColor = GetUpdatedColor(CFG.NColor, Updated)
        CFG.NColorN = GetUpdatedColor(CFG.NColorN, Updated)
        CFG.NColorR = GetUpdatedColor(CFG.NColorR, Updated)
        CFG.NColorH = GetUpdatedColor(CFG.NColorH, Updated)
        CFG.NColorHy = GetUpdatedColor(CFG.NColorHy, Updated)
        CFG.EColor = GetUpdatedColor(CFG.EColor, Updated)
        CFG.SColorL = GetUpdatedColor(CFG.SColorL, Updated)
        CFG.SColorM = GetUpdatedColor(CFG.SColorM, Updated)
        CFG.SColorD = GetUpdatedColor(CFG.SColorD, Updated)
        CFG.SColorH = GetUpdatedColor(CFG.SColorH, Updated)
        CFG.SColorHy = GetUpdatedColor(CFG.SColorHy, Updated)
        CFG.CColor = GetUpdatedColor(CFG.CColor, Updated)
    End Sub
End Module
End Namespace
