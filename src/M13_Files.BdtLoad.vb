Option Strict Off
Option Explicit On

Namespace Torlafen.Net

''' <summary>
''' Run mode of PAR.wMode in which a task loads without progress texts in the status bar.
''' </summary>
Public Enum eERunMode
    UserDebug = 99
End Enum

''' <summary>
''' Columns of the heat-node array built by HNodes_CurrArray.
''' </summary>
Public Enum eHNode
    Pos = 0
End Enum

''' <summary>
''' Third index of BDT.HNode.Func: heat function, temperature, pressure and wetness of an inlet,
''' in the order SaveHeatNodes writes them.
''' </summary>
Public Enum eFunc
    F = 0
    T = 1
    P = 2
    X = 3
End Enum

''' <summary>
''' Flow bases (BDT.FlowBas: 3 is the liquid volume) and the first concentration basis given in
''' percent of the dry basis (BDT.ConcBas 10 and up).
''' </summary>
Public Enum eBasis
    LiqVol = 3
    ConcPct = 10
End Enum

Public Enum FBasT
    FromPer = 3
End Enum

''' <summary>
''' Storage kinds and bases of a general item in the source and target lists. The codes of
''' GetStorageType (1 to 14) and of the bases (0 SI, 1 EngUS) never take these values.
''' </summary>
Public Enum TGF
    Litems = 100
End Enum

Public Enum RA
    Masses = 100
    Grams = 101
    MolVol = 102
    MassVol = 103
    MolMass = 104
End Enum

Public Enum RTF
    Vm = 100
    Dens = 101
End Enum

Partial Module M13_Files

    ''' <summary>
    ''' Readers of the task file by version (BDT_LoadAndUpdate picks one). The file is a list of
    ''' [KEY] sections in the layout BDT_Save writes; each version reads the sections it finds.
    ''' Variable lists without a UDE line (10602 and older) are told by LoadVariables from the
    ''' version on the first line; files older than 10004 keep reactions without SCA and HeatA.
    ''' </summary>
    Public Function BDT_Load(ByVal strFileBDT As String) As Boolean
        Return BDT_LoadSections(strFileBDT, False)
    End Function

    Public Function BDT_Load1030(ByVal strFileBDT As String) As Boolean
        Return BDT_LoadSections(strFileBDT, False)
    End Function

    Public Function BDT_Load1020(ByVal strFileBDT As String) As Boolean
        Return BDT_LoadSections(strFileBDT, False)
    End Function

    Public Function BDT_Load1004(ByVal strFileBDT As String) As Boolean
        Return BDT_LoadSections(strFileBDT, False)
    End Function

    Public Function BDT_Load1000(ByVal strFileBDT As String) As Boolean
        Return BDT_LoadSections(strFileBDT, True)
    End Function

    Private Function BDT_LoadSections(ByVal strFileBDT As String, ByVal OldReactions As Boolean) As Boolean
        Dim FileNum As Integer = FreeFile()
        Dim strVersion As String = ""
        Dim key As String = ""
        Dim intVersion As Integer
        Dim nStr As Integer
        Dim NextKey As String = ""
        Dim ok As Boolean
        Try
            FileOpen(FileNum, strFileBDT, OpenMode.Input)
            Input(FileNum, strVersion)
            intVersion = GetVersionNum(strVersion)
            ReduceReconVariables()
            Do While NextKey <> "" OrElse Not EOF(FileNum)
                If NextKey <> "" Then key = NextKey : NextKey = "" Else Input(FileNum, key)
                G_LAST_KEY = key
                Select Case key
                    Case "[TITLE]"
                        Input(FileNum, BDT.Desc)
                    Case "[UNITS]"
                        LoadUnits(FileNum)
                        BDT.BalBas = GetBalanceBasis(BDT.U.Flow)
                    Case "[ATMPRES]"
                        Input(FileNum, BDT.AtmPres)
                    Case "[COMPONENTS]"
                        LoadComponents(FileNum)
                    Case "[STREAMS]"
                        LoadStreams(FileNum)
                        nStr = BDT.Strm.n
                    Case "[NODES]"
                        LoadNodes(FileNum)
                    Case "[REACTIONS]"
                        If OldReactions Then LoadReactions1000(FileNum) Else LoadReactions(FileNum)
                    Case "[REACTORS]"
                        LoadReactors(FileNum)
                    Case "[TEMPERATURES]"
                        LoadVariables(FileNum, intVersion, BDT.T, BDT.PrepT)
                    Case "[PRESSURES]"
                        LoadVariables(FileNum, intVersion, BDT.P, BDT.PrepP)
                    Case "[WETNESSES]"
                        LoadVariables(FileNum, intVersion, BDT.X, BDT.PrepX)
                    Case "[ROUGHNESSES]"
                        LoadVariables(FileNum, intVersion, BDT.Eps, BDT.PrepEps)
                    Case "[AUXILIARIES]"
                        LoadVariables(FileNum, intVersion, BDT.A, BDT.PrepAux)
                    Case "[FUNCTIONS]"
                        LoadHeatFunctions(FileNum)
                    Case "[EXCHANGERS]"
                        LoadHeatExchangers(FileNum)
                    Case "[HEATNODES]"
                        LoadHeatNodes(FileNum)
                    Case "[EQUATIONS]"
                        LoadEquations(FileNum)
                    Case "[GROUPS]"
                        LoadGroups(FileNum, BDT.Group)
                    Case "[YIELDS]"
                        LoadGroups(FileNum, BDT.Yield)
                    Case "[COMMENTS]"
                        LoadComments(FileNum)
                    Case "[STRMLAYOUT]"
                        NextKey = LoadStrmLayout(FileNum, nStr)
                    Case "[NODELAYOUT]"
                        LoadNodeLayout(FileNum)
                    Case "[EXCHLAYOUT]"
                        LoadExchLayout(FileNum)
                    Case "[COMMLAYOUT]"
                        LoadCommLayout(FileNum)
                    Case "[IMAGLAYOUT]"
                        Input(FileNum, GUI.ID)
                        Input(FileNum, GUI.X1I)
                        Input(FileNum, GUI.Y1I)
                        Input(FileNum, GUI.X2I)
                        Input(FileNum, GUI.Y2I)
                    Case "[INTERVALS]"
                        Input(FileNum, BDT.DayHour1)
                        Input(FileNum, BDT.BalStep)
                    Case "[TARGET]"
                        Input(FileNum, BDT.ExpTarget)
                    Case "[QMINTAG]"
                        Input(FileNum, BDT.ExpQmin)
                    Case "[LASTIMPORT]"
                        Input(FileNum, BDT.BalTime2)
                    Case "[OUTOFEXPORT]"
                        BDT.OutOfExp = LoadIntLine(FileNum)
                        BDT.OutOfExp2 = LoadIntLine(FileNum)
                    Case Else
                        ' A section this reader does not know cannot be skipped, since its length
                        ' is unknown. G_LAST_KEY names it in the error message.
                        Return False
                End Select
            Loop
            G_LAST_KEY = ""
            CountDependentStreams()
            ok = True
        Catch ex As Exception
            ok = False
        Finally
            FileClose(FileNum)
        End Try
        Return ok
    End Function

    Public Sub LoadComponents(ByVal FileNum As Integer)
        Dim i As Integer, j As Integer
        With BDT.C
            Input(FileNum, .n)
            UpdateArrays()
            For i = 1 To .n
                Input(FileNum, .ID(i))
                Input(FileNum, .Desc(i))
                Input(FileNum, .DtbID(i))
                Input(FileNum, .CHL(i))
                Input(FileNum, .NEC(i))
                ' EC and ECX grow with the largest |NEC| read so far.
                UpdateArrays()
                For j = 1 To Math.Abs(.NEC(i))
                    Input(FileNum, .EC(i, j))
                    Input(FileNum, .ECX(i, j))
                Next j
            Next i
        End With
    End Sub

    Public Sub LoadReactors(ByVal FileNum As Integer)
        Dim i As Integer, j As Integer
        With BDT.RNode
            Input(FileNum, .n)
            UpdateArrays()
            For i = 1 To .n
                Input(FileNum, .Node(i))
                Input(FileNum, .InvR(i))
                Input(FileNum, .NR(i))
                Input(FileNum, .ReH(i))
                For j = 1 To .NR(i)
                    Input(FileNum, .Reac(i, j))
                    Input(FileNum, .ExpTagRE(i, j))
                Next j
            Next i
        End With
    End Sub

    Public Sub LoadHeatFunctions(ByVal FileNum As Integer)
        Dim k As Integer, c As Integer
        With BDT.F
            Input(FileNum, .n)
            UpdateArrays()
            For k = 1 To .n
                Input(FileNum, .ID(k))
                Input(FileNum, .Desc(k))
                For c = 0 To 4
                    Input(FileNum, .Coef(k, c))
                Next c
                For c = 0 To 4
                    Input(FileNum, .CoefA(k, c))
                Next c
            Next k
        End With
    End Sub

    Public Sub LoadHeatExchangers(ByVal FileNum As Integer)
        Dim k As Integer, c As Integer
        Dim intDum As Integer
        Dim strDum As String = ""
        With BDT.Exch
            Input(FileNum, .n)
            UpdateArrays()
            For k = 1 To .n
                Input(FileNum, .ID(k))
                Input(FileNum, .Desc(k))
                Input(FileNum, .Area(k))
                Input(FileNum, .Pass(k))
                Input(FileNum, .BAL(k))
                Input(FileNum, .ExpTagQ(k))
                Input(FileNum, .ExpTagHTC(k))
                Input(FileNum, intDum)
                Input(FileNum, strDum)
                Input(FileNum, .CS(k))
                For c = 0 To 3 : Input(FileNum, .CI(k, c)) : Next c
                For c = 0 To 3 : Input(FileNum, .CO(k, c)) : Next c
                Input(FileNum, .HS(k))
                For c = 0 To 3 : Input(FileNum, .HI(k, c)) : Next c
                For c = 0 To 3 : Input(FileNum, .HO(k, c)) : Next c
            Next k
        End With
    End Sub

    Public Sub LoadHeatNodes(ByVal FileNum As Integer)
        Dim h As Integer, k As Integer, c As Integer
        Dim nIn As Integer
        With BDT.HNode
            Input(FileNum, .n)
            UpdateArrays()
            For k = 1 To .n
                Input(FileNum, .Node(k))
                Input(FileNum, nIn)
                ' Rows follow only for inlets that are not energy streams, as SaveHeatNodes writes.
                For h = 1 To nIn
                    If BDT.EnS(Math.Abs(BDT.Node.InS(.Node(k), h))) = 0 Then
                        For c = 0 To 3
                            Input(FileNum, .Func(k, h, c))
                        Next c
                    End If
                Next h
            Next k
        End With
    End Sub

    Public Sub LoadEquations(ByVal FileNum As Integer)
        Dim i As Integer
        With BDT.UDE
            Input(FileNum, .n)
            UpdateArrays()
            For i = 1 To .n
                Input(FileNum, .ID(i))
                Input(FileNum, .Desc(i))
                Input(FileNum, .Body(i))
                Input(FileNum, .Used(i))
            Next i
        End With
    End Sub

    Public Sub LoadGroups(ByVal FileNum As Integer, ByRef Grp As TypeGroup)
        Dim i As Integer, j As Integer, nMemb As Integer
        Input(FileNum, Grp.n)
        UpdateArrays()
        For i = 1 To Grp.n
            Input(FileNum, Grp.ID(i))
            Input(FileNum, nMemb)
            For j = 1 To nMemb
                Input(FileNum, Grp.Memb(i, j, 0))
                Input(FileNum, Grp.Memb(i, j, 1))
                Input(FileNum, Grp.Memb(i, j, 2))
            Next j
        Next i
    End Sub

    Public Sub LoadComments(ByVal FileNum As Integer)
        Dim i As Integer
        Input(FileNum, BDT.Com.n)
        UpdateArrays()
        For i = 1 To BDT.Com.n
            Input(FileNum, BDT.Com.Txt(i))
        Next i
    End Sub

    ''' <summary>
    ''' Reads the stream layout line by line: a stream line starts with its quoted ID, and the
    ''' segment lines that follow it start with a number (the first one with the segment count).
    ''' A stream without segments has none. Returns the [KEY] line that ends the section.
    ''' </summary>
    Public Function LoadStrmLayout(ByVal FileNum As Integer, ByVal nStr As Integer) As String
        Dim i As Integer, j As Integer
        Dim Line As String
        Dim Parts() As String
        Do While Not EOF(FileNum)
            Line = Trim(LineInput(FileNum))
            If Line.StartsWith("[") Then Return Line
            If Line.StartsWith("""") Then
                i += 1
                j = 0
                Parts = Line.Substring(Line.LastIndexOf("""") + 1).TrimStart(","c).Split(","c)
                GUI.SDir(i) = CInt(Val(Parts(0)))
                GUI.X1S(i) = CInt(Val(Parts(1)))
                GUI.Y1S(i) = CInt(Val(Parts(2)))
                GUI.PPL(i) = 0
            ElseIf Line <> "" AndAlso i > 0 AndAlso i <= nStr Then
                Parts = Line.Split(","c)
                If j = 0 Then GUI.PPL(i) = CInt(Val(Parts(0))) : Parts = Parts.Skip(1).ToArray()
                j += 1
                GUI.X1F(i, j) = CInt(Val(Parts(0)))
                GUI.Y1F(i, j) = CInt(Val(Parts(1)))
                GUI.X2F(i, j) = CInt(Val(Parts(2)))
                GUI.Y2F(i, j) = CInt(Val(Parts(3)))
            End If
        Loop
        Return ""
    End Function

    Public Sub LoadNodeLayout(ByVal FileNum As Integer)
        Dim i As Integer
        Dim strID As String = ""
        For i = 1 To BDT.Node.n
            Input(FileNum, strID)
            Input(FileNum, GUI.X1N(i))
            Input(FileNum, GUI.Y1N(i))
            Input(FileNum, GUI.X2N(i))
            Input(FileNum, GUI.Y2N(i))
        Next i
    End Sub

    Public Sub LoadExchLayout(ByVal FileNum As Integer)
        Dim i As Integer
        Dim strID As String = ""
        For i = 1 To BDT.Exch.n
            Input(FileNum, strID)
            Input(FileNum, GUI.xCTR(i))
            Input(FileNum, GUI.yCTR(i))
            Input(FileNum, GUI.rCirc(i))
        Next i
    End Sub

    Public Sub LoadCommLayout(ByVal FileNum As Integer)
        Dim i As Integer
        Dim strTxt As String = ""
        For i = 1 To BDT.Com.n
            Input(FileNum, strTxt)
            Input(FileNum, GUI.X1D(i))
            Input(FileNum, GUI.Y1D(i))
        Next i
    End Sub

    ''' <summary>
    ''' Reads one line of comma separated integers, as WriteLineArr writes it.
    ''' </summary>
    Private Function LoadIntLine(ByVal FileNum As Integer) As Integer()
        Dim Parts() As String = LineInput(FileNum).Split(","c)
        Dim Arr(UBound(Parts)) As Integer
        For i As Integer = 0 To UBound(Parts)
            Arr(i) = CInt(Val(Parts(i)))
        Next i
        Return Arr
    End Function

    ''' <summary>
    ''' Restores the values, types and errors stored in OrigSet (the counterpart of ORI_Pack),
    ''' converted from the stored unit into the task's unit. Entries without OrigSet stay.
    ''' </summary>
    Public Function ORI_Unpack() As Boolean
        Dim i As Integer, j As Integer
        On Error GoTo ErrH
        For i = 1 To BDT.Strm.n
            If BDT.Strm.OrigSet(i) <> "" Then
                AnalOriginalPar("S", i, BDT.Strm.OrigSet(i), BDT.Strm.Tp(i), BDT.Strm.InV(i), BDT.Strm.MErr(i))
            End If
            If AreCompsBalanced(i) Then
                For j = 1 To BDT.C.n
                    If BDT.C.OrigSet(i, j) <> "" Then
                        AnalOriginalPar("C", i, BDT.C.OrigSet(i, j), BDT.C.Tp(i, j), BDT.C.InV(i, j), BDT.C.MErr(i, j))
                    End If
                Next j
            End If
        Next i
        ORI_UnpackVars("T", BDT.T)
        ORI_UnpackVars("P", BDT.P)
        ORI_UnpackVars("X", BDT.X)
        ORI_UnpackVars("EPS", BDT.Eps)
        ORI_UnpackVars("V", BDT.A)
ErrH:
        Return Err.Number = 0
    End Function

    Private Sub ORI_UnpackVars(ByVal ParTp As String, ByRef TypV As TypeV)
        For i As Integer = 1 To TypV.n
            If TypV.OrigSet(i) <> "" Then
                AnalOriginalPar(ParTp, i, TypV.OrigSet(i), TypV.Tp(i), TypV.InV(i), TypV.MErr(i))
            End If
        Next i
    End Sub

    ''' <summary>
    ''' A flow in the stream's unit (TheVal / Fact) whose size is below the zero-flow limit of the
    ''' settings counts as zero.
    ''' </summary>
    Public Function ApplyFLimit(ByVal VarTP As String, ByVal FLimit As Double, ByVal TheVal As Double, ByVal Fact As Double) As Double
        Dim FlowVal As Double = TheVal
        If Fact <> 0 Then FlowVal = TheVal / Fact
        If Math.Abs(FlowVal) < FLimit Then Return 0
        Return FlowVal
    End Function

End Module
End Namespace
