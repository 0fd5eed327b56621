' Builds the output-file paths for a case and reads and writes the unit, stream, node, reaction
' and reactor sections of a saved data file, all through the shared BDT structure. Each Load
' routine reads with Input in exactly the field order its Save counterpart writes with
' G_SB.WriteLine, so any field added to one side must be added to the other at the same position.
' Load routines read a count first and call UpdateArrays before filling arrays indexed up to that
' count, then recompute derived counts. The header and balance-time writers do nothing when given
' file number 0.
Namespace Torlafen.Net
Partial Module M13_Files

    Public Sub DefResultFiles(ThePath As String, JustName As String)

        RF.CLS = ThePath & "REPORT.CLS"

        RF.GER = ThePath & "REPORT.GER"
        RF.SLV = ThePath & "REPORT.SLV"
        RF.PRP = ThePath & "REPORT.PRP"
        RF.SEN = ThePath & "REPORT.SEN"

        ' Per-user files are blank when there is no user path, sit directly in the user folder
        ' when there is no user ID, and otherwise go in a subfolder named after the ID;
        ' PathTo.UserDir is only assigned in that last branch.
        If PathTo.User = "" Then
            RF.IMB = ""
            RF.FIX = ""
            RF.Top = ""
        ElseIf USR.ID = "" Then
            RF.IMB = PathTo.User & "REPORT.IMB"
            RF.FIX = PathTo.User & "REPORT.FIX"
            RF.Top = PathTo.User & "REPORT.TOP"
        Else
            PathTo.UserDir = PathTo.User & USR.ID & "\"
            RF.IMB = PathTo.UserDir & "REPORT.IMB"
            RF.FIX = PathTo.UserDir & "REPORT.FIX"
            RF.Top = PathTo.UserDir & "REPORT.TOP"
        End If

        ' Res, Wrn and Txt are cleared before the JustName check, so an empty JustName leaves them
        ' blank rather than holding names from an earlier call.
        RF.Err = ThePath & "RECON.ERR"
        RF.Res = ""
        RF.Wrn = ""
        RF.Txt = ""

        If JustName <> "" Then
            RF.Res = ThePath & JustName & ".RES"
            RF.Wrn = ThePath & JustName & ".WRN"
            RF.Txt = ThePath & JustName & ".TXT"
        End If

        ' RF_Vari starts from RF's values, keeping the shared report, error and per-user paths,
        ' and only the per-case names get the "@V" suffix.
        RF_Vari = CloneObj(RF)
        RF_Vari.Res = ""
        RF_Vari.Wrn = ""
        RF_Vari.Txt = ""
        If JustName <> "" Then
            RF_Vari.Res = ThePath & JustName & "@V.RES"
            RF_Vari.Wrn = ThePath & JustName & "@V.WRN"
            RF_Vari.Txt = ThePath & JustName & "@V.TXT"
        End If

        ' RF_Auto keeps only the error and per-user paths from RF; GER and WRN are set in the
        ' LogBook folder, and only when both the LogBook path and JustName are non-empty.
        RF_Auto = CloneObj(RF)
        RF_Auto.CLS = ""
        RF_Auto.GER = ""
        RF_Auto.SLV = ""
        RF_Auto.PRP = ""
        RF_Auto.SEN = ""
        RF_Auto.Res = ""
        RF_Auto.Wrn = ""
        RF_Auto.Txt = ""
        If PathTo.LogBook <> "" And JustName <> "" Then
            RF_Auto.GER = PathTo.LogBook & JustName & ".GER"
            RF_Auto.Wrn = PathTo.LogBook & JustName & ".WRN"
        End If

    End Sub

    ''' <summary>
    ''' Writes three lines: the application caption, the task caption and a blank line, each
    ''' prefixed by LeftSp.
    ''' </summary>
    Public Sub SaveHeader2(ByVal FileNum As Integer, ByVal LeftSp As String)
        'if name queried, if stream changes, if new case

        Dim AppCapt As String, TaskCapt As String, TempID As Integer

        If FileNum = 0 Then Exit Sub

        AppCapt = GetAppCapt(True)
        TaskCapt = GetTaskCapt(True, False)
        ' When a temporary ID exists but the current ID is 0, the temporary ID is swapped in so
        ' GetTaskCapt builds the caption from it. The local TempID then restores the ID to its
        ' previous value of 0.
        If BDT.Vari.TempID > 0 Then
            If BDT.Vari.ID = 0 Then
                TempID = BDT.Vari.ID
                BDT.Vari.ID = BDT.Vari.TempID
                TaskCapt = GetTaskCapt(True, False)
                BDT.Vari.ID = TempID
            End If
        End If

        PrintLine(FileNum, LeftSp & AppCapt)
        PrintLine(FileNum, LeftSp & TaskCapt)
        PrintLine(FileNum, LeftSp)

    End Sub

    ''' <summary>
    ''' The balance-interval line and its trailing blank line are written only when BalTime2 is not
    ''' blank. The caption falls back to "Balance" when Msg returns an empty string.
    ''' </summary>
    Public Sub SaveImpTime(ByVal FileNum As Integer, ByVal LeftSp As String)

        Dim BalCapt As String

        If FileNum = 0 Then Exit Sub

        BalCapt = Msg(482, -1) 'this is not done now ----------------
        If BalCapt = "" Then BalCapt = "Balance"

        With BDT
            If Trim(.BalTime2) <> "" Then
                PrintLine(FileNum, LeftSp & BalCapt & ": " & GetBalInterval2(.BalTime2))
                PrintLine(FileNum, LeftSp)
            End If
        End With

    End Sub

    ''' <summary>
    ''' Reads the fourteen unit fields in the order SaveUnits writes them; because SaveUnits trims
    ''' and upper-cases each field, reloaded units come back in upper case.
    ''' </summary>
    Public Sub LoadUnits(ByVal FileNum As Integer)

        With BDT.U
            Input(FileNum, .Flow)
            Input(FileNum, .Conc)
            Input(FileNum, .Temp)
            Input(FileNum, .Heat)
            Input(FileNum, .Pres)
            Input(FileNum, .Leng)
            Input(FileNum, .Dens)
            Input(FileNum, .Visc)
            Input(FileNum, .Wetn)
            Input(FileNum, .Volu)
            Input(FileNum, .Spen)
            Input(FileNum, .Mass)
            Input(FileNum, .Mole)
            Input(FileNum, .Cnt)
        End With

    End Sub

    Public Sub LoadStreams(ByVal FileNum As Integer)
        Dim i As Integer, j As Integer, PhysState As Integer
        Dim TempStr As String, TempID As String, TempDesc0 As String

        TempStr = ""

        'Lee los datos guardados de las corrientes
        With BDT
            ' The stream count must be read before UpdateArrays is called and before any
            ' per-stream array is filled.
            Input(FileNum, .Strm.n)
            Call UpdateArrays()
            For i = 1 To .Strm.n
                Input(FileNum, .Strm.ID(i))
                Input(FileNum, .Strm.Desc(i))
                Input(FileNum, .Strm.Tp(i))
                Input(FileNum, .Strm.InV(i))
                Input(FileNum, .Strm.MErr(i))
                Input(FileNum, .Strm.OrigSet(i))
                Input(FileNum, .Strm.ImpRef(i))
                Input(FileNum, .Strm.ExpTag(i))

                Input(FileNum, .SN1(i))
                Input(FileNum, .SN2(i))

                Input(FileNum, .MS(i))
                Input(FileNum, .EnS(i))
                Input(FileNum, .HyS(i))
                Input(FileNum, .StS(i))
                Input(FileNum, .ConcBas(i))
                Input(FileNum, .FlowBas(i))
                Input(FileNum, .SWater(i))
                Input(FileNum, .SSteam(i))
                ' These two fields are read only to consume what SaveStreams writes as
                ' nStateVariables and TempStr, which are always 0 and an empty string; the values
                ' are discarded.
                Input(FileNum, PhysState)
                Input(FileNum, TempStr)

                Input(FileNum, .PrepS(i).UDE)

                ' The branches are tested in the same priority as in SaveStreams: energy, then
                ' stock, then hydraulic, then all others. Energy streams carry no extra fields
                ' here.
                If .EnS(i) = 1 Then
                ElseIf .StS(i) = 1 Then
                    Input(FileNum, .SModel(i).Var)
                ElseIf .HyS(i) = 1 Then
                    Input(FileNum, .LPipe(i))
                    Input(FileNum, .DPipe(i))
                    Input(FileNum, .T1Pipe(i))
                    Input(FileNum, .T2Pipe(i))
                    Input(FileNum, .EpsPipe(i))
                    Input(FileNum, .PRPipe(i))
                    Input(FileNum, .NPump(i))
                    Input(FileNum, .PPump(i, 0))
                    Input(FileNum, .PPump(i, 1))
                    Input(FileNum, .PPump(i, 2))
                    Input(FileNum, .PPump(i, 3))
                    Input(FileNum, .SModel(i).Var)
                Else
                    ' For other streams, a model value of -1 marks that three state values follow.
                    ' For example, a saved model of 0 with temperature 80, pressure 2 and wetness
                    ' 0 is written as -1 followed by 80, 2 and 0, and is loaded back as model 0
                    ' with those three values.
                    Input(FileNum, .SDiam(i).Val)
                    Input(FileNum, .SModel(i).Var)
                    If .SModel(i).Var < 0 Then
                        .SModel(i).Var = 0
                        Input(FileNum, .sTemp(i).Var)
                        Input(FileNum, .SPres(i).Var)
                        Input(FileNum, .SWetn(i).Var)
                    End If
                End If

                ' A positive model means the temperature, pressure and wetness follow. Otherwise
                ' density and its UDE follow, plus viscosity and its UDE for hydraulic streams.
                If .SModel(i).Var > 0 Then
                    Input(FileNum, .sTemp(i).Var)
                    Input(FileNum, .SPres(i).Var)
                    Input(FileNum, .SWetn(i).Var)
                Else
                    Input(FileNum, .SDens(i).Var)
                    Input(FileNum, .SDens(i).UDE)
                    If .HyS(i) = 1 Then
                        Input(FileNum, .SVisc(i).Var)
                        Input(FileNum, .SVisc(i).UDE)
                    End If
                End If

                ' Each component is one text line split on commas. ReDim Preserve gives at least
                ' ten elements, so missing trailing fields become empty strings instead of raising
                ' index errors. String fields have their quotes stripped, and Val turns
                ' non-numeric text into 0.
                If AreCompsBalanced(i) Then
                    Dim vSegments() As String = {}

                    For j = 1 To .C.n
                        Dim Line As String = LineInput(FileNum)
                        LineDemount(Line, vSegments, ",", "")
                        ReDim Preserve vSegments(9)

                        .C.Tp(i, j) = PrunedText(vSegments(1), """")
                        .C.InV(i, j) = Val(vSegments(2))
                        .C.MErr(i, j) = Val(vSegments(3))

                        .C.OrigSet(i, j) = PrunedText(vSegments(4), """")
                        .C.ImpRef(i, j) = PrunedText(vSegments(5), """")
                        .C.ExpTag(i, j) = PrunedText(vSegments(6), """")

                        .PrepC(i, j).UDE = CInt(Val(vSegments(7)))

                        vSegments(8) = CStr(0)
                        vSegments(9) = ""
                    Next
                ' A stream whose components are not balanced and that has a single component gets
                ' type ValTP.f and an input of 100 % converted into the current concentration
                ' unit.
                ElseIf .C.n = 1 Then
                    .C.Tp(i, 1) = ValTP.f
                    .C.InV(i, 1) = RecalcC("%", .U.Conc, 100)
                End If

                SetColor_Strm(i)
            Next i

            ' Dependent streams and the energy, hydraulic and stock counts are recomputed only
            ' after every stream has been read.
            CountDependentStreams()
            RedimPresGUI(CFG.IncidMax, 254)

            .nEnS = EnergyStreamsCount()
            .nHyS = HydraulicStreamsCount()
            .nStS = StockStreamsCount(True)
        End With
    End Sub

    Public Sub SaveUnits(ByVal FileNum As Integer)
        G_SB.WriteLine(FileNum, UCase(Trim(BDT.U.Flow)),
            UCase(Trim(BDT.U.Conc)), UCase(Trim(BDT.U.Temp)),
            UCase(Trim(BDT.U.Heat)), UCase(Trim(BDT.U.Pres)),
            UCase(Trim(BDT.U.Leng)), UCase(Trim(BDT.U.Dens)),
            UCase(Trim(BDT.U.Visc)), UCase(Trim(BDT.U.Wetn)),
            UCase(Trim(BDT.U.Volu)), UCase(Trim(BDT.U.Spen)),
            UCase(Trim(BDT.U.Mass)), UCase(Trim(BDT.U.Mole)), UCase(Trim(BDT.U.Cnt)))
    End Sub

    ''' <summary>
    ''' Only the first nStreams streams are written, and the count is also returned ByRef. For
    ''' example, with 10 streams, StockStreamsCount(False) = 4 and nStS = 3, nStreams is 9 and
    ''' stream 10 is not saved.
    ''' </summary>
    Public Sub SaveStreams(ByVal FileNum As Integer, ByRef nStreams As Integer)
        Dim i As Integer, j As Integer
        Dim nStateVariables As Integer
        Dim TempStr As String, aStockStreamsCount As Integer

        nStateVariables = 0
        TempStr = ""

        aStockStreamsCount = StockStreamsCount(False)
        nStreams = BDT.Strm.n - (aStockStreamsCount - BDT.nStS)

        'Save input data of streams
        With BDT
            nStateVariables = 0
            TempStr = ""

            G_SB.WriteLine(FileNum, nStreams)
            For i = 1 To nStreams

                G_SB.WriteLine(FileNum, .Strm.ID(i), .Strm.Desc(i), .Strm.Tp(i),
                    .Strm.InV(i), .Strm.MErr(i),
                    .Strm.OrigSet(i), .Strm.ImpRef(i), .Strm.ExpTag(i),
                    .SN1(i), .SN2(i),
                    .MS(i), .EnS(i), .HyS(i), .StS(i), .ConcBas(i), .FlowBas(i),
                    .SWater(i), .SSteam(i),
                    nStateVariables, TempStr)

                G_SB.WriteLine(FileNum, .PrepS(i).UDE)

                If .EnS(i) = 1 Then  'No se ha tocado la corriente de Calor

                ElseIf .StS(i) = 1 Then
                    G_SB.WriteLine(FileNum, .SModel(i).Var)
                ElseIf .HyS(i) = 1 Then  'se ha tocado la corriente hidráulica
                    G_SB.WriteLine(FileNum, .LPipe(i), .DPipe(i), .T1Pipe(i),
                        .T2Pipe(i), .EpsPipe(i), .PRPipe(i))
                    G_SB.WriteLine(FileNum, .NPump(i), .PPump(i, 0), .PPump(i, 1),
                        .PPump(i, 2), .PPump(i, 3))
                    G_SB.WriteLine(FileNum, .SModel(i).Var)
                Else
                    G_SB.WriteLine(FileNum, .SDiam(i).Val)
                    If .SModel(i).Var > 0 Then
                        G_SB.WriteLine(FileNum, .SModel(i).Var)
                    Else
                        ' The -1 marker is written only when temperature, pressure and wetness sum
                        ' to a positive value. A zero or negative sum writes 0, so LoadStreams
                        ' skips reading those three values.
                        If Math.Sign(.sTemp(i).Var + .SPres(i).Var + .SWetn(i).Var) > 0 Then
                            G_SB.WriteLine(FileNum, -1)
                            G_SB.WriteLine(FileNum, .sTemp(i).Var, .SPres(i).Var, .SWetn(i).Var)
                        Else
                            G_SB.WriteLine(FileNum, 0)
                        End If
                    End If
                End If

                If .SModel(i).Var > 0 Then
                    G_SB.WriteLine(FileNum, .sTemp(i).Var, .SPres(i).Var, .SWetn(i).Var)
                Else
                    G_SB.WriteLine(FileNum, .SDens(i).Var, .SDens(i).UDE)
                    If .HyS(i) = 1 Then
                        G_SB.WriteLine(FileNum, .SVisc(i).Var, .SVisc(i).UDE)
                    End If
                End If

                ' Components are written only for streams where AreCompsBalanced is true, matching
                ' the condition LoadStreams uses to read them.
                If AreCompsBalanced(i) Then
                    For j = 1 To .C.n
                        G_SB.WriteLine(FileNum, .C.Tp(i, j), .C.InV(i, j), .C.MErr(i, j),
                            .C.OrigSet(i, j), .C.ImpRef(i, j), .C.ExpTag(i, j),
                            GetPrepC(i, j), nStateVariables, TempStr)
                    Next
                End If
            Next i
        End With
    End Sub
    ''' <summary>
    ''' Returns 0 if reading PrepC(i, j) raises any exception, for example when the array does not
    ''' reach those indices, so saving continues.
    ''' </summary>
    Public Function GetPrepC(ByVal i As Integer, ByVal j As Integer) As Integer
        Try
            Return BDT.PrepC(i, j).UDE
        Catch ex As Exception
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Node records run from index 0 to n, which is n + 1 records, the same range SaveNodes writes.
    ''' UpdateArrays and IncidStreams run after the count is read and before the records are filled.
    ''' </summary>
    Public Sub LoadNodes(ByVal FileNum As Integer)
        Dim i As Integer, TempState As String

        TempState = ""

        With BDT.Node
            Input(FileNum, .n)
            Call UpdateArrays()
            Call IncidStreams()
            For i = 0 To .n
                Input(FileNum, .ID(i))
                Input(FileNum, .Desc(i))
                Input(FileNum, .BaN(i))
                Input(FileNum, .HyN(i))
                Input(FileNum, .Pict(i))
                ' The state field is read and discarded; SaveNodes always writes it as an empty
                ' string.
                Input(FileNum, TempState)
                ' Only hydraulic nodes carry the two extra fields, HyH and Pres.
                If .HyN(i) = 1 Then
                    Input(FileNum, .HyH(i))
                    Input(FileNum, .Pres(i))
                End If
            Next i
            ' The hydraulic node count is recomputed from the flags that were just loaded.
            .nHyN = HydraulicNodesCount()
        End With
    End Sub

    Public Sub SaveNodes(ByVal FileNum As Integer)
        Dim i As Integer, TempState As String

        TempState = ""

        'Save input data of nodes
        With BDT.Node
            G_SB.WriteLine(FileNum, .n)
            For i = 0 To .n
                G_SB.WriteLine(FileNum, .ID(i), .Desc(i), .BaN(i),
                    .HyN(i), .Pict(i), TempState)
                If .HyN(i) = 1 Then G_SB.WriteLine(FileNum, .HyH(i), .Pres(i))
            Next i
        End With
    End Sub

    ''' <summary>
    ''' Reads a reaction layout that starts with one discarded field and holds only SC per
    ''' component, with no SCA or HeatA values. SaveReactions does not write this layout.
    ''' </summary>
    Public Sub LoadReactions1000(ByVal FileNum As Integer)
        Dim i As Integer, j As Integer, VariantID As String, TempState As String

        Input(FileNum, TempState)

        With BDT
            Input(FileNum, .Reac.n)
            Call UpdateArrays()
            For i = 1 To .Reac.n
                Input(FileNum, .Reac.ID(i))
                Input(FileNum, .Reac.Desc(i))
                For j = 1 To .C.n
                    Input(FileNum, .Reac.SC(i, j))
                Next
                Input(FileNum, .Reac.Heat(i))
            Next i
        End With
    End Sub

    ''' <summary>
    ''' The per-component loop depends on the component count .C.n, so components must be loaded
    ''' before reactions.
    ''' </summary>
    Public Sub LoadReactions(ByVal FileNum As Integer)
        Dim i As Integer, j As Integer
        With BDT
            Input(FileNum, .Reac.n)
            Call UpdateArrays()
            For i = 1 To .Reac.n
                Input(FileNum, .Reac.ID(i))
                Input(FileNum, .Reac.Desc(i))
                For j = 1 To .C.n
                    Input(FileNum, .Reac.SC(i, j))
                    Input(FileNum, .Reac.SCA(i, j))
                Next
                Input(FileNum, .Reac.Heat(i))
                Input(FileNum, .Reac.HeatA(i))
            Next i
        End With

    End Sub

    ''' <summary>
    ''' Writes the same layout LoadReactions reads: ID and description, then one SC/SCA pair for
    ''' each component, then Heat and HeatA.
    ''' </summary>
    Public Sub SaveReactions(ByVal FileNum As Integer)
        Dim i As Integer, j As Integer

        'Save reactions
        With BDT
            G_SB.WriteLine(FileNum, .Reac.n)
            For i = 1 To .Reac.n
                G_SB.WriteLine(FileNum, .Reac.ID(i), .Reac.Desc(i))
                For j = 1 To .C.n
                    G_SB.WriteLine(FileNum, .Reac.SC(i, j), .Reac.SCA(i, j))
                Next
                G_SB.WriteLine(FileNum, .Reac.Heat(i), .Reac.HeatA(i))
            Next i
        End With
    End Sub

    Public Sub SaveReactors(ByVal FileNum As Integer)
        Dim i As Integer, j As Integer

        With BDT.RNode
            G_SB.WriteLine(FileNum, .n)
            For i = 1 To .n

                ' Saving changes the in-memory data: when InvR is 1, NR is set to 0 before it is
                ' written, so no reaction lines follow for that reactor.
                If BDT.RNode.InvR(i) = 1 Then BDT.RNode.NR(i) = 0

                G_SB.WriteLine(FileNum, .Node(i), .InvR(i), .NR(i), .ReH(i))
                For j = 1 To .NR(i)
                    If BDT.RNode.InvR(i) = 1 Then BDT.RNode.ExpTagRE(i, j) = "0"
                    G_SB.WriteLine(FileNum, .Reac(i, j), .ExpTagRE(i, j))
                Next
            Next i
        End With
    End Sub

End Module
End Namespace
