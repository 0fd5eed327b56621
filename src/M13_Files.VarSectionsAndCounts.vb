' Reads and writes the variable, heat-function, heat-exchanger and heat-node sections of a
' sequential model file, counts different kinds of items in the shared BDT model, and writes debug
' logs. LoadVariables and SaveVariables must match field for field: placeholder values are written
' and read back so the record layout stays fixed. The per-node helpers walk BDT.Node.InS, take the
' absolute value of each entry to get a stream position, and classify that stream by the EnS, StS
' and HyS flag arrays. The global counts treat any ID containing "&PZ" as generated by the
' program. The debug routines reload CFG.Debug from RECON.CFG while CFG.VersionNum is 0, and they
' append to files in the LOGBOOK folder.
Namespace Torlafen.Net
Partial Module M13_Files

    ' _________________________________________________ PUBLIC SUBS _______________________________________________

    Public Sub LoadVariables(ByVal FileNum As Integer, ByVal intVersion As Integer, ByRef TypV As TypeV, ByRef PrepV() As TypePrep)

        Dim k As Integer
        Dim intDum As Integer
        Dim strDum1 As String = ""
        Dim strDum2 As String = ""
        Dim strDum3 As String = ""

        'From v.1.6.2. .UDE instead of .Prep (String)

        Input(FileNum, TypV.n)
        ' The count must be read before UpdateArrays runs and before the loop fills TypV at
        ' indices 1 to n, so the order of these steps matters.
        UpdateArrays()

        ' Each record has eight real fields and then an integer and a string that are read and
        ' thrown away. These match the intDum and strDum1 placeholders that SaveVariables writes.
        For k = 1 To TypV.n
            Input(FileNum, TypV.ID(k))
            Input(FileNum, TypV.Desc(k))
            Input(FileNum, TypV.Tp(k))
            Input(FileNum, TypV.InV(k))
            Input(FileNum, TypV.MErr(k))
            Input(FileNum, TypV.OrigSet(k))
            Input(FileNum, TypV.ImpRef(k))
            Input(FileNum, TypV.ExpTag(k))
            Input(FileNum, intDum)
            Input(FileNum, strDum1)
            ' UDE is reset first so that files at version 10602 or lower, which have no UDE field,
            ' leave 0 and not a stale value. For example, version 10602 reads nothing more, while
            ' 10700 also reads UDE and one discarded string.
            PrepV(k).UDE = 0
            If intVersion > 10602 Then
                Input(FileNum, PrepV(k).UDE)
                Input(FileNum, strDum3)
            End If
        Next k

    End Sub

    Public Sub SaveVariables(ByVal FileNum As Integer, ByRef TypV As TypeV, ByRef PrepV() As TypePrep)

        Dim k As Integer
        Dim intDum As Integer
        Dim strDum1 As String = ""
        Dim strDum2 As String = ""
        Dim strDum3 As String = ""

        'From v.1.6.2. .UDE instead of .Prep (String)

        G_SB.WriteLine(FileNum, TypV.n)
        For k = 1 To TypV.n
            ' Tp is cut to its first character. Appending "" turns a Nothing string into an empty
            ' field. intDum is always 0 and strDum1 is always empty; they only keep the layout.
            G_SB.WriteLine(FileNum, TypV.ID(k), TypV.Desc(k) & "", Left(TypV.Tp(k), 1), TypV.InV(k), TypV.MErr(k), TypV.OrigSet(k) & "", TypV.ImpRef(k) & "", TypV.ExpTag(k) & "", intDum, strDum1)
            ' This second line is always written, so a saved file only reads back correctly on the
            ' intVersion > 10602 path of LoadVariables.
            G_SB.WriteLine(FileNum, PrepV(k).UDE, strDum3)
        Next k

    End Sub

    Public Sub SaveHeatFunctions(ByVal FileNum As Integer)

        Dim k As Integer

        ' The section is the count, then two lines per function: ID and description, then ten
        ' numbers (Coef at 0 to 4, followed by CoefA at 0 to 4).
        G_SB.WriteLine(FileNum, BDT.F.n)
        For k = 1 To BDT.F.n
            G_SB.WriteLine(FileNum, BDT.F.ID(k), BDT.F.Desc(k) & "")
            G_SB.WriteLine(FileNum, BDT.F.Coef(k, 0), BDT.F.Coef(k, 1), BDT.F.Coef(k, 2), BDT.F.Coef(k, 3), BDT.F.Coef(k, 4), BDT.F.CoefA(k, 0), BDT.F.CoefA(k, 1), BDT.F.CoefA(k, 2), BDT.F.CoefA(k, 3), BDT.F.CoefA(k, 4))
        Next k

    End Sub

    Public Sub SaveHeatExchangers(ByVal FileNum As Integer)

        Dim k As Integer
        Dim intDum As Integer
        Dim strDum As String = ""

        G_SB.WriteLine(FileNum, BDT.Exch.n)
        For k = 1 To BDT.Exch.n
            ' Each exchanger takes three lines: a header ending with two placeholders, then CS
            ' with four CI and four CO values, then HS with four HI and four HO values in the same
            ' pattern.
            G_SB.WriteLine(FileNum, BDT.Exch.ID(k), BDT.Exch.Desc(k) & "", BDT.Exch.Area(k), BDT.Exch.Pass(k), BDT.Exch.BAL(k), BDT.Exch.ExpTagQ(k) & "", BDT.Exch.ExpTagHTC(k) & "", intDum, strDum)
            G_SB.WriteLine(FileNum, BDT.Exch.CS(k), BDT.Exch.CI(k, 0), BDT.Exch.CI(k, 1), BDT.Exch.CI(k, 2), BDT.Exch.CI(k, 3), BDT.Exch.CO(k, 0), BDT.Exch.CO(k, 1), BDT.Exch.CO(k, 2), BDT.Exch.CO(k, 3))
            G_SB.WriteLine(FileNum, BDT.Exch.HS(k), BDT.Exch.HI(k, 0), BDT.Exch.HI(k, 1), BDT.Exch.HI(k, 2), BDT.Exch.HI(k, 3), BDT.Exch.HO(k, 0), BDT.Exch.HO(k, 1), BDT.Exch.HO(k, 2), BDT.Exch.HO(k, 3))
        Next k

    End Sub

    Public Sub SaveHeatNodes(ByVal FileNum As Integer)

        Dim h As Integer, k As Integer
        Dim intDum As Integer

        G_SB.WriteLine(FileNum, BDT.HNode.n)
        For k = 1 To BDT.HNode.n
            ' The count written is every stream entering the node, but only non-energy streams get
            ' a Func line. With three inputs, one of them energy, the header says 3 and two Func
            ' lines follow, so a reader must re-check EnS to know how many lines to read.
            G_SB.WriteLine(FileNum, BDT.HNode.Node(k), BDT.Node.nInS(BDT.HNode.Node(k)))
            For h = 1 To BDT.Node.nInS(BDT.HNode.Node(k))
                ' InS entries can be negative, and their absolute value is the stream position
                ' used to index EnS.
                intDum = Math.Abs(BDT.Node.InS(BDT.HNode.Node(k), h))
                If BDT.EnS(intDum) = 0 Then
                    G_SB.WriteLine(FileNum, BDT.HNode.Func(k, h, 0), BDT.HNode.Func(k, h, 1), BDT.HNode.Func(k, h, 2), BDT.HNode.Func(k, h, 3))
                End If
            Next h
        Next k

    End Sub

    ''' <summary>
    ''' The return value is the index j within the node's input list, not the stream position, which
    ''' goes to StrmPos. With InS = {-7, 4}, EnS(7) = 1 and EnS(4) = 0, the function returns 2 and
    ''' sets StrmPos to 4.
    ''' </summary>
    Public Function FirstNonEnStrm(ByVal NodePos As Integer, ByRef StrmPos As Integer) As Integer

        'Return the position of a first non energy stream entering a node
        'Return also the corresponding stream position in the StrmPos variable
        'Return 0 if no non energy stream enters the node

        Dim j As Integer, intPos As Integer

        FirstNonEnStrm = 0
        StrmPos = 0
        For j = 1 To BDT.Node.nInS(NodePos)
            intPos = Math.Abs(BDT.Node.InS(NodePos, j))
            If BDT.EnS(intPos) = 0 Then
                FirstNonEnStrm = j
                StrmPos = intPos
                Exit For
            End If
        Next j

    End Function

    Public Function FirstEnStrm(ByVal NodePos As Integer, ByRef StrmPos As Integer) As Integer

        'Return the position of a first energy stream entering a node
        'Return also the corresponding stream position in the StrmPos variable
        'Return 0 if no energy_stream enters the node 

        Dim j As Integer, intPos As Integer

        FirstEnStrm = 0
        StrmPos = 0
        For j = 1 To BDT.Node.nInS(NodePos)
            intPos = Math.Abs(BDT.Node.InS(NodePos, j))
            ' EnS is tested here as a Boolean, so any nonzero value counts as an energy stream.
            ' The other routines test for exactly 0 or exactly 1.
            If BDT.EnS(intPos) Then
                FirstEnStrm = j
                StrmPos = intPos
                Exit For
            End If
        Next j

    End Function

    Public Function CountNonEnStrm(ByVal NodePos As Integer) As Integer

        'Return the number of non energy streams entering a node

        Dim j As Integer, intPos As Integer

        CountNonEnStrm = 0
        For j = 1 To BDT.Node.nInS(NodePos)
            intPos = Math.Abs(BDT.Node.InS(NodePos, j))
            If BDT.EnS(intPos) = 0 Then
                CountNonEnStrm += 1
            End If
        Next j

    End Function

    ''' <summary>
    ''' Each non-energy input adds its master stream, formatted by Str, through EnhanceList. The
    ''' result is UBound + 1, so slot 0 is counted too. With no non-energy inputs the array stays as
    ''' ReDim left it, and the result is 1.
    ''' </summary>
    Public Function CountMasterStreams(ByVal NodePos As Integer) As Integer

        Dim j As Integer, intPos As Integer
        Dim MS() As String = {}

        ' Cond. il 10/06/05 per dimens. dinam. matrici
        ReDim MS(0)
        For j = 1 To BDT.Node.nInS(NodePos)
            intPos = Math.Abs(BDT.Node.InS(NodePos, j))
            If BDT.EnS(intPos) = 0 Then
                EnhanceList(MS, Str(BDT.MS(intPos)))
            End If
        Next j
        CountMasterStreams = MS.GetUpperBound(0) + 1

    End Function

    Public Sub CountDependentStreams()

        Dim k As Integer

        ' The ReDim resets every count to 0 for slots 0 to Strm.n. Each stream whose master is
        ' another stream adds one to that master's count, and self-mastered streams add nothing.
        ' For example, MS = {1, 1, 3} gives NDS(1) = 1 and NDS(3) = 0.
        ReDim BDT.NDS(BDT.Strm.n)
        For k = 1 To BDT.Strm.n
            If Not k = BDT.MS(k) Then BDT.NDS(BDT.MS(k)) += 1
        Next k

    End Sub

    ''' <summary>
    ''' Gives the same result as CountNonEnStrm by the same test.
    ''' </summary>
    Public Function NonEnStrmCount(ByVal NodePos As Integer) As Integer

        'Return number of non energy streams entering a node

        Dim k As Integer, intPos As Integer

        NonEnStrmCount = 0
        For k = 1 To BDT.Node.nInS(NodePos)
            intPos = Math.Abs(BDT.Node.InS(NodePos, k))
            If BDT.EnS(intPos) = 0 Then
                NonEnStrmCount += 1
            End If
        Next k

    End Function

    ''' <summary>
    ''' The return variable starts at 0 without being set explicitly. Only EnS exactly 1 is counted,
    ''' unlike FirstEnStrm.
    ''' </summary>
    Public Function EnergyStreamsCount() As Integer

        Dim k As Integer

        For k = 1 To BDT.Strm.n
            If BDT.EnS(k) = 1 Then EnergyStreamsCount += 1
        Next k

    End Function

    Public Function HydraulicStreamsCount() As Integer

        Dim k As Integer

        HydraulicStreamsCount = 0
        For k = 1 To BDT.Strm.n
            If BDT.HyS(k) = 1 Then HydraulicStreamsCount += 1
        Next k

    End Function

    Public Function HydraulicStreamsCount2() As Integer

        Dim k As Integer

        HydraulicStreamsCount2 = 0
        For k = 1 To BDT.Strm.n
            ' And does not short-circuit, so PRPipe is read even when HyS is not 1. A stream is
            ' counted only when both SN1 and SN2 are nonzero.
            If BDT.HyS(k) = 1 And BDT.PRPipe(k) = 0 Then
                If BDT.SN1(k) <> 0 And BDT.SN2(k) <> 0 Then
                    HydraulicStreamsCount2 += 1
                End If
            End If
        Next k

    End Function

    ''' <summary>
    ''' InStr returns 0 when "&amp;PZ" is absent. With the default StandardOnly = True, a stock
    ''' stream whose ID contains "&amp;PZ" is left out, and with False every StS = 1 stream counts.
    ''' </summary>
    Public Function StockStreamsCount(Optional ByVal StandardOnly As Boolean = True) As Integer

        'Return number of thermohydraulic streams excluding those generated by the Program
        'if StandardOnly = True only (those generated by the model)
        'else
        'returns number of thermohydraulic streams including those generated by the Program

        Dim k As Integer

        StockStreamsCount = 0
        For k = 1 To BDT.Strm.n
            If BDT.StS(k) = 1 Then
                If StandardOnly Then
                    If InStr(BDT.Strm.ID(k), "&PZ") = 0 Then StockStreamsCount += 1
                Else
                    StockStreamsCount += 1
                End If
            End If
        Next k

    End Function

    ''' <summary>
    ''' Temperatures, pressures, wetnesses and auxiliaries below all use the same "&amp;PZ"
    ''' exclusion on their own ID arrays.
    ''' </summary>
    Public Function TemperaturesCount() As Integer

        'Return number of temperatures excluding those generated by the Program

        Dim k As Integer

        TemperaturesCount = 0
        For k = 1 To BDT.T.n
            If InStr(BDT.T.ID(k), "&PZ") = 0 Then TemperaturesCount += 1
        Next k

    End Function

    Public Function PressuresCount() As Integer

        'Return number of pressures excluding those generated by the Program

        Dim k As Integer

        PressuresCount = 0
        For k = 1 To BDT.P.n
            If InStr(BDT.P.ID(k), "&PZ") = 0 Then PressuresCount += 1
        Next k

    End Function

    Public Function WetnessesCount() As Integer

        'Return number of wetnesses excluding those generated by the Program

        Dim k As Integer

        WetnessesCount = 0
        For k = 1 To BDT.X.n
            If InStr(BDT.X.ID(k), "&PZ") = 0 Then WetnessesCount += 1
        Next k

    End Function

    Public Function AuxiliariesCount() As Integer

        'Return number of auxiliaries excluding those generated by the Program

        Dim k As Integer

        AuxiliariesCount = 0
        For k = 1 To BDT.A.n
            If InStr(BDT.A.ID(k), "&PZ") = 0 Then AuxiliariesCount += 1
        Next k

    End Function

    ''' <summary>
    ''' Counts inputs with StS = 1 and does not apply the "&amp;PZ" exclusion.
    ''' </summary>
    Public Function StockStreamsSNodeCount(ByVal NodePos As Integer) As Integer

        'Return number of thermohydraulic streams entering a node

        Dim h As Integer, intPos As Integer

        StockStreamsSNodeCount = 0
        For h = 1 To BDT.Node.nInS(NodePos)
            intPos = Math.Abs(BDT.Node.InS(NodePos, h))
            If BDT.StS(intPos) = 1 Then StockStreamsSNodeCount += 1
        Next h

    End Function

    Public Function BalancedExchCount() As Integer

        Dim k As Integer

        BalancedExchCount = 0
        For k = 1 To BDT.Exch.n
            If BDT.Exch.BAL(k) = 1 Then BalancedExchCount += 1
        Next k

    End Function

    Public Function BalancedHNodeCount() As Integer

        Dim k As Integer

        BalancedHNodeCount = 0
        For k = 1 To BDT.HNode.n
            ' HNode.Node holds a node position, and the balance flag is read from the general node
            ' table at that position.
            If BDT.Node.BaN(BDT.HNode.Node(k)) = 1 Then
                BalancedHNodeCount += 1
            End If
        Next k

    End Function

    Public Function HydraulicNodesCount() As Integer

        Dim k As Integer

        HydraulicNodesCount = 0
        For k = 1 To BDT.Node.n
            If BDT.Node.HyN(k) = 1 Then
                HydraulicNodesCount += 1
            End If
        Next k

    End Function

    Public Function UsedUDECount() As Integer

        Dim k As Integer

        UsedUDECount = 0
        For k = 1 To BDT.UDE.n
            If BDT.UDE.Used(k) = 1 Then
                UsedUDECount += 1
            End If
        Next k

    End Function

    Public Function UsedVirtUDECount() As Integer

        'Return the number of any USED VIRTUAL User defined equations, if any

        Dim k As Integer

        UsedVirtUDECount = 0
        ' Virtual equations sit in slots n + 1 to n + nViA after the regular ones, which
        ' UsedUDECount alone covers. When nViA is 0 the loop does not run and the result is 0.
        For k = BDT.UDE.n + 1 To BDT.UDE.n + BDT.nViA
            If BDT.UDE.Used(k) = 1 Then
                UsedVirtUDECount += 1
            End If
        Next k

    End Function

    Public Function VirtAuxsCount() As Integer
        ' Virtual entries are stored after the first n IDs, so their number is the spare length.
        ' For example, UBound 12 with n = 10 gives 2.
        VirtAuxsCount = UBound(BDT.A.ID) - BDT.A.n
    End Function

    Public Function VirtWetnsCount() As Integer
        VirtWetnsCount = UBound(BDT.X.ID) - BDT.X.n
    End Function

    Public Sub Debug_Print(ByVal strMess As String)

        Dim file_ As String

        ' Debug.Print always runs. The file write happens only when CFG.Debug is nonzero, and
        ' while VersionNum is 0 that flag is read again from the config on every call.
        Debug.Print(strMess)

        If CFG.VersionNum = 0 Then CFG.Debug = GetDebugVal()

        If CFG.Debug = 0 Then Exit Sub
        ' All messages go to one fixed file name with no date, unlike the daily files of SaveDebug
        ' and ShowDebug.
        file_ = PathTo.LogBook & "DEBUG_PRINT.LOG"
        AppendToFile(file_, strMess)

    End Sub

    Public Sub SaveDebug(ByVal ParamArray vntPar() As Object)

        Dim m As Integer
        Dim strT As String
        Dim strFile As String

        'Save debug info into LOGBOOK DEBUG file

        If CFG.VersionNum = 0 Then CFG.Debug = GetDebugVal()

        If CFG.Debug = 0 Then Exit Sub

        If IsArray(vntPar) = False Then Exit Sub

        strFile = PathTo.LogBook & Format(Date.Today, "yyyyMMdd") & "_DEBUG.LOG"

        For m = 0 To UBound(vntPar)
            ' Appending "" turns a Nothing argument into an empty string, so it is skipped as
            ' blank. The user ID is added last, so the line reads timestamp, user, task name, then
            ' the message.
            strT = vntPar(m) & ""
            If Trim(strT) = "" Then
                GoTo Skip
            End If
            If Not Trim(WRK.JustName) = "" Then strT = WRK.JustName & "; " & strT
            If Not Trim(USR.ID) = "" Then strT = USR.ID & "; " & strT

            strT = String.Format("{0:yyyy-MM-dd HH:mm:ss} {1}", DateTime.Now, strT)
            AppendToFile(strFile, strT)
Skip:
        Next m

    End Sub

    Public Function GetDebugVal() As Integer

        'Return the debug value:
        '0 - No debug
        '1 - Debug enable

        GetDebugVal = 0
        Dim strT As String = ""
        ' Default CONF and LOGBOOK folders under PathTo.App are filled in when unset, so the paths
        ' built from them here and in the debug writers are not empty-based.
        If PathTo.Conf = "" Then PathTo.Conf = PathTo.App & "CONF\"
        If PathTo.LogBook = "" Then PathTo.LogBook = PathTo.App & "LOGBOOK\"
        ' Reads the DEBUG key of the WINTIS section. Val gives 0 for text that is not numeric, so
        ' such a value turns debugging off.
        If CFG_From(PathTo.Conf & "RECON.CFG", "WINTIS", "DEBUG", strT, False) Then
            GetDebugVal = CInt(Val(strT))
        End If

    End Function

    Public Sub ShowDebug(ByVal ParamArray vntPar() As Object)

        'Shows the elements of the debug file

        Dim m As Integer
        Dim strMess As String = ""
        Dim strT As String
        Dim strFile As String

        If IsArray(vntPar) = False Then Exit Sub

        ' With debugging off, every non-null argument is shown in one ShowError message, one per
        ' line, and nothing is written to a file.
        If CFG.Debug = 0 Then
            If IsArray(vntPar) Then
                For m = 0 To UBound(vntPar)
                    If Not IsNothing(vntPar(m)) Then
                        strMess &= vntPar(m).ToString & vbCrLf
                    End If
                Next m
                If Not strMess = "" Then ShowError(strMess, "")
            End If
            Exit Sub
        End If

        strFile = PathTo.LogBook & Format(Date.Today, "yyyyMMdd") & "_DEBUG.LOG"

        If IsArray(vntPar) Then
            For m = 0 To UBound(vntPar)
                If Not IsNothing(vntPar(m)) Then
                    strT = vntPar(m).ToString.Trim
                Else
                    strT = ""
                End If
                If Not strT = "" Then
                    If Not Trim(USR.ID) = "" Then strT = USR.ID & "; " & strT
                    ' Each non-blank argument is stamped with the time and user. After the loop
                    ' the program beeps and opens the whole daily log, not just the new lines.
                    strT = GetAppDateTime(Now, True) & "; " & strT
                    AppendToFile(strFile, strT)
                End If
            Next m
        End If

        ErrBeep()
        BrowseText(strFile)

    End Sub

    Public Sub DeleteReport(ByVal ThePath As String)
        Dim k As Integer
        Dim VRep() As String

        ReDim VRep(0)

        ' ObsahDir fills VRep with the files matching REPORT.*. Deletion starts at index 1, so
        ' slot 0 is never used as a file name.
        ObsahDir(ThePath, "REPORT.*", VRep, 0)
        For k = 1 To UBound(VRep)
            KillFile(ThePath & VRep(k))
        Next k

        VRep = Nothing

    End Sub

    Public Sub SaveHeader(ByVal FileNum As Integer, ByVal LeftSp As String)

        'Save the report header

        If FileNum = 0 Then Exit Sub

        ' FileNum 0 means nothing is written. The header is the application caption, then the task
        ' caption only when a task name is set, then a line holding just the indent.
        PrintLine(FileNum, LeftSp & GetAppCapt(True))
        If Not WRK.JustName = "" Then PrintLine(FileNum, LeftSp & GetTaskCapt(True, True))
        PrintLine(FileNum, LeftSp)

    End Sub

End Module
End Namespace
