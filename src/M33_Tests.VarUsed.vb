' Scans the model held in BDT for references to one item, which is chosen by a type code and a
' position. It gathers the hits into a two-dimensional string array. GetVarUsed picks a branch
' from the upper-cased code, and each branch walks several BDT tables in a fixed order. Each match
' goes to EnhanceArr2D as a usage text plus an ID and a description, along with the result array
' and the running Count, so entries come out grouped by table in scan order. IsInUDE, IsInGrp and
' IsInImpRef test UDE bodies, groups and import references, and two ByRef flags report whether a
' matching UDE has Used set to 0 or 3.
#Region "Imports"

Imports System.IO
Imports System.Text.RegularExpressions

#End Region

Namespace Torlafen.Net
Partial Module M33_Tests


    ''' <summary>
    ''' Returns the array built through EnhanceArr2D for the item at VarPos of kind TheType. Count,
    ''' InPreproc and InPostproc are outputs that are reset at entry, so after the call they
    ''' describe only this call. TheType is matched without regard to case, and an unrecognised code
    ''' yields the empty array.
    ''' </summary>
    Public Function GetVarUsed(
    ByVal TheType As String,
    ByVal VarPos As Integer,
    ByRef Count As Integer,
    Optional ByRef InPreproc As Boolean = False,
    Optional ByRef InPostproc As Boolean = False
    ) As String(,)




        ' v maps F, T, P and X to 0 through 3 and is the third index of BDT.HNode.Func; it stays
        ' -1 for every other code, and those branches never read it.
        Dim v As Integer
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        ' Text receives the ';'-separated list that IsInImpRef reports, and Parameters holds the
        ' pieces after LineDemount splits it.
        Dim Text As String = ""
        Dim Desc As String = ""
        Dim Parameters() As String = {}
        ' Bounds of -1 give an array with no elements in either dimension, which is what callers
        ' get when nothing matches.
        Dim VarUsed(-1, -1) As String
        ' The flags below are only ever set to True and never back to False, so without this reset
        ' a caller's earlier values would leak through.
        Count = 0
        InPreproc = False
        InPostproc = False

        ' Upper-casing lets 'f', 'eps' or 'ue' select the same branch as their capital forms;
        ' TheType is ByVal, so the caller's string is untouched.
        TheType = UCase(TheType)
        v = -1
        ' Only these four codes set v; the literal column numbers used against BDT.Exch in the F,
        ' T, P and X branches (0, 1, 2, 3) follow the same order.
        Select Case TheType
            Case "F"
                v = 0
            Case "T"
                v = 1
            Case "P"
                v = 2
            Case "X"
                v = 3
        End Select

        Select Case TheType
            ' The four codes share one branch, and IsInUDE below is always asked about 'S',
            ' whichever of the four came in.
            Case "S", "MF", "HF", "M"

                With BDT.Strm
                    ' With BDT.Strm.n at 0, Exit Function leaves without a Return, so the caller
                    ' receives the function's default value, Nothing, rather than the empty
                    ' VarUsed array the other paths return; Count and the flags keep their reset
                    ' values.
                    If .n = 0 Then Exit Function

                    Dim spos As Integer = VarPos
                    Dim TypeText As String = NameVarType(TheType)
                    ' A nonzero SN1 or SN2 at this position indexes BDT.Node, and each one found
                    ' adds an entry labelled with Msg(444) or Msg(443) respectively. Unlike most
                    ' entries, the node ID sits inside the usage text, while the ID and
                    ' description columns carry the stream's own data.
                    If BDT.SN1(spos) <> 0 Then EnhanceArr2D(VarUsed, Msg(50) & " " & BDT.Node.ID(BDT.SN1(spos)) & ": " & Msg(444), BDT.Strm.ID(spos), BDT.Strm.Desc(spos), Count)
                    If BDT.SN2(spos) <> 0 Then EnhanceArr2D(VarUsed, Msg(50) & " " & BDT.Node.ID(BDT.SN2(spos)) & ": " & Msg(443), BDT.Strm.ID(spos), BDT.Strm.Desc(spos), Count)

                    With BDT.Exch
                        For i = 1 To .n
                            ' HS and CS are tested separately, so an exchanger that holds this
                            ' position in both adds two entries; spos and VarPos have the same
                            ' value here.
                            If BDT.Exch.HS(i) = spos Then
                                Desc = Msg(542) & " " & BDT.Exch.ID(i) & ": " & Msg(441) 'Used as heat transfer stream
                                EnhanceArr2D(VarUsed, Desc, BDT.Strm.ID(spos), BDT.Strm.Desc(spos), Count)
                            End If
                            If BDT.Exch.CS(i) = VarPos Then
                                Desc = Msg(542) & " " & BDT.Exch.ID(i) & ": " & Msg(442) 'Used as cold stream
                                EnhanceArr2D(VarUsed, Desc, BDT.Strm.ID(spos), BDT.Strm.Desc(spos), Count)
                            End If
                        Next
                    End With

                    With BDT.UDE
                        For i = 1 To .n
                            ' Used(i) decides the label: 0 gives a 'UDF:' text and raises
                            ' InPreproc, 3 gives a 'UDF:' text and raises InPostproc, and any
                            ' other value gives a 'UDE:' text without touching the flags. Every
                            ' later branch repeats this mapping with its own code passed to
                            ' IsInUDE.
                            If IsInUDE(BDT.UDE.Body(i), "S", spos) Then
                                Select Case BDT.UDE.Used(i)
                                    Case 0
                                        Desc = "UDF: " & Msg(2088)
                                        InPreproc = True
                                    Case 3
                                        Desc = "UDF: " & Msg(2107)
                                        InPostproc = True
                                    Case Else
                                        Desc = "UDE: " & Msg(2091)
                                End Select
                                ' UDE entries carry the UDE's own ID and description, not those of
                                ' the item being searched for.
                                EnhanceArr2D(VarUsed, Desc, BDT.UDE.ID(i), BDT.UDE.Desc(i), Count)
                            End If

                        Next
                    End With
                End With
            Case "C"
                'This is modified so that components are allowed to be deleted SOLO if they are not present in reactions
                'Rather than just if it is not present in any streams.

                'Check if it is the last component as it will always be used be machinery to treat the cases in which
                'there are no components in reaction.

                With BDT.C
                    ' With BDT.C.n equal to 1, the function returns at once with the empty array
                    ' and Count 0, so none of the reaction, UDE or group checks below run.
                    If .n = 1 Then Return VarUsed
                End With

                'Check if it is used in a reaction
                With BDT.Reac
                    For i = 1 To .n
                        ' Any nonzero SC(i, VarPos) counts as a use; VarPos is used directly as
                        ' the second index of SC, so it must lie within that array's bounds.
                        If .SC(i, VarPos) <> 0 Then EnhanceArr2D(VarUsed, Msg(105), BDT.Reac.ID(i), BDT.Reac.Desc(i), Count)
                    Next
                End With

                With BDT.UDE
                    For i = 1 To .n
                        If IsInUDE(BDT.UDE.Body(i), "C", VarPos) Then
                            Select Case BDT.UDE.Used(i)
                                Case 0
                                    Desc = "UDF: " & Msg(2088)
                                    InPreproc = True
                                Case 3
                                    Desc = "UDF: " & Msg(2107)
                                    InPostproc = True
                                Case Else
                                    Desc = "UDE: " & Msg(2091)
                            End Select
                            EnhanceArr2D(VarUsed, Desc, BDT.UDE.ID(i), BDT.UDE.Desc(i), Count)
                        End If
                    Next
                End With

                'Check for groups
                With BDT.Group
                    For i = 1 To .n
                        ' Str puts a leading space before non-negative numbers, so Trim turns 5
                        ' into '5' before the text reaches IsInGrp. For 'C' and 'RE', the position
                        ' goes in the fourth argument and the third is left empty; the T, P, X,
                        ' EPS and V branches use the third slot instead.
                        If IsInGrp(i, "C", "", Trim(Str(VarPos))) Then EnhanceArr2D(VarUsed, PrunedText(Msg(379), "&"), BDT.Group.ID(i), "", Count)
                    Next
                End With


            Case "R"

                With BDT.RNode
                    For i = 1 To .n
                        ' Only RNode rows whose InvR is 0 are considered. There is no Exit For, so
                        ' a row that lists VarPos in several j slots adds one entry per slot.
                        For j = 1 To .NR(i)
                            If BDT.RNode.InvR(i) = 0 Then
                                If VarPos = .Reac(i, j) Then
                                    ' RNode.Node(i) gives the BDT.Node index whose ID and
                                    ' description label the entry.
                                    k = .Node(i)
                                    EnhanceArr2D(VarUsed, Msg(302), BDT.Node.ID(k), BDT.Node.Desc(k), Count)
                                End If
                            End If
                        Next
                    Next
                End With

                With BDT.UDE
                    For i = 1 To .n
                        If IsInUDE(BDT.UDE.Body(i), "R", VarPos) Then
                            Select Case BDT.UDE.Used(i)
                                Case 0
                                    Desc = "UDF: " & Msg(2088)
                                    InPreproc = True
                                Case 3
                                    Desc = "UDF: " & Msg(2107)
                                    InPostproc = True
                                Case Else
                                    Desc = "UDE: " & Msg(2091)
                            End Select
                            EnhanceArr2D(VarUsed, Desc, BDT.UDE.ID(i), BDT.UDE.Desc(i), Count)
                        End If
                    Next
                End With

                'Check for groups
                With BDT.Group
                    For i = 1 To .n
                        ' Groups are queried with the code 'RE', while IsInUDE above is given 'R'.
                        If IsInGrp(i, "RE", "", Trim(Str(VarPos))) Then EnhanceArr2D(VarUsed, PrunedText(Msg(379), "&"), BDT.Group.ID(i), "", Count)
                    Next
                End With

            Case "F"

                'Check if the variable is in exchanger data
                With BDT.Exch
                    For i = 1 To .n
                        ' Column 0 is compared, the same slot v selects for 'F'. Or joins CI with
                        ' CO and HI with HO, so each pair yields at most one entry per exchanger,
                        ' labelled Msg(442) or Msg(441).
                        If BDT.Exch.CI(i, 0) = VarPos Or BDT.Exch.CO(i, 0) = VarPos Then EnhanceArr2D(VarUsed, Msg(376) & ": " & Msg(442), BDT.Exch.ID(i), BDT.Exch.Desc(i), Count)
                        If BDT.Exch.HI(i, 0) = VarPos Or BDT.Exch.HO(i, 0) = VarPos Then EnhanceArr2D(VarUsed, Msg(376) & ": " & Msg(441), BDT.Exch.ID(i), BDT.Exch.Desc(i), Count)
                    Next
                End With

                'Variable is used as specification
                With BDT.HNode
                    For i = 1 To .n
                        ' The inner bound comes from BDT.Node.nInS of the node this HNode row
                        ' points at. Exit For leaves only the j loop, so each HNode row adds at
                        ' most one entry while the outer scan continues. For example, with v 0 and
                        ' VarPos 7, a row whose Func(i, 2, 0) and Func(i, 4, 0) both equal 7 adds
                        ' a single entry, found at j = 2.
                        For j = 1 To BDT.Node.nInS(.Node(i))
                            If VarPos = .Func(i, j, v) Then
                                EnhanceArr2D(VarUsed, Msg(377), BDT.Node.ID(.Node(i)), BDT.Node.Desc(.Node(i)), Count)
                                Exit For
                            End If
                        Next
                    Next
                End With

                'Check if variable is used in a UDE   
                With BDT.UDE
                    For i = 1 To .n
                        If IsInUDE(BDT.UDE.Body(i), "F", VarPos) Then
                            Select Case BDT.UDE.Used(i)
                                Case 0
                                    Desc = "UDF: " & Msg(2088)
                                    InPreproc = True
                                Case 3
                                    Desc = "UDF: " & Msg(2107)
                                    InPostproc = True
                                Case Else
                                    Desc = "UDE: " & Msg(2091)
                            End Select
                            EnhanceArr2D(VarUsed, Desc, BDT.UDE.ID(i), BDT.UDE.Desc(i), Count)
                        End If
                    Next
                End With

            Case "T"

                'Check if the variable is in exchanger data   
                With BDT.Exch
                    For i = 1 To .n
                        ' Column 1 here, matching v = 1 for 'T'.
                        If BDT.Exch.CI(i, 1) = VarPos Or BDT.Exch.CO(i, 1) = VarPos Then EnhanceArr2D(VarUsed, Msg(376) & ": " & Msg(442), BDT.Exch.ID(i), BDT.Exch.Desc(i), Count)
                        If BDT.Exch.HI(i, 1) = VarPos Or BDT.Exch.HO(i, 1) = VarPos Then EnhanceArr2D(VarUsed, Msg(376) & ": " & Msg(441), BDT.Exch.ID(i), BDT.Exch.Desc(i), Count)
                    Next
                End With

                'Variable is used as specification
                With BDT.HNode
                    For i = 1 To .n
                        For j = 1 To BDT.Node.nInS(.Node(i))
                            If VarPos = .Func(i, j, v) Then
                                EnhanceArr2D(VarUsed, Msg(377), BDT.Node.ID(.Node(i)), BDT.Node.Desc(.Node(i)), Count)
                                Exit For
                            End If
                        Next
                    Next
                End With

                'Check if variable is used as pipe line temperature
                With BDT.Strm
                    For i = 1 To .n
                        ' T1Pipe and T2Pipe are tested independently, so a stream referencing
                        ' VarPos in both adds two identical Msg(777) entries.
                        If BDT.T1Pipe(i) = VarPos Then EnhanceArr2D(VarUsed, Msg(777), BDT.Strm.ID(i), BDT.Strm.Desc(i), Count)
                        If BDT.T2Pipe(i) = VarPos Then EnhanceArr2D(VarUsed, Msg(777), BDT.Strm.ID(i), BDT.Strm.Desc(i), Count)
                    Next
                End With

                'Check if variable is in streams
                With BDT.Strm
                    For i = 1 To .n
                        ' Only the Var field of sTemp(i) is compared.
                        If BDT.sTemp(i).Var = VarPos Then EnhanceArr2D(VarUsed, Msg(132), BDT.Strm.ID(i), BDT.Strm.Desc(i), Count)
                    Next
                End With

                'Check if variable is used in a UDE
                With BDT.UDE
                    For i = 1 To .n
                        If IsInUDE(BDT.UDE.Body(i), "T", VarPos) Then
                            Select Case BDT.UDE.Used(i)
                                Case 0
                                    Desc = "UDF: " & Msg(2088)
                                    InPreproc = True
                                Case 3
                                    Desc = "UDF: " & Msg(2107)
                                    InPostproc = True
                                Case Else
                                    Desc = "UDE: " & Msg(2091)
                            End Select
                            EnhanceArr2D(VarUsed, Desc, BDT.UDE.ID(i), BDT.UDE.Desc(i), Count)
                        End If
                    Next
                End With

                'Check for groups
                With BDT.Group
                    For i = 1 To .n
                        If IsInGrp(i, "T", Trim(Str(VarPos)), "") Then EnhanceArr2D(VarUsed, PrunedText(Msg(379), "&"), BDT.Group.ID(i), "", Count)
                    Next
                End With

                ' When IsInImpRef reports a match, LineDemount splits Text on ';' into Parameters.
                ' The loop then reads the pieces in pairs from index 1, as an ID followed by a
                ' description, and skips index 0. For example, with Parameters = {x, "A", "a",
                ' "B", "b"}, UBound is 4, so i takes 1 and 3 and two entries, A and B, are added.
                If IsInImpRef("T", VarPos, Text) Then
                    LineDemount(Text, Parameters, ";")
                    For i = 1 To UBound(Parameters) Step 2
                        EnhanceArr2D(VarUsed, Msg(963) & ": " & Msg(1617), Parameters(i), Parameters(i + 1), Count)
                    Next
                End If

            Case "P"

                'Check if the variable is in exchanger data
                With BDT.Exch
                    For i = 1 To .n
                        ' Column 2 here, matching v = 2 for 'P'.
                        If BDT.Exch.CI(i, 2) = VarPos Or BDT.Exch.CO(i, 2) = VarPos Then EnhanceArr2D(VarUsed, Msg(376) & ": " & Msg(442), BDT.Exch.ID(i), BDT.Exch.Desc(i), Count)
                        If BDT.Exch.HI(i, 2) = VarPos Or BDT.Exch.HO(i, 2) = VarPos Then EnhanceArr2D(VarUsed, Msg(376) & ": " & Msg(441), BDT.Exch.ID(i), BDT.Exch.Desc(i), Count)
                    Next
                End With

                'Check if the variable is a pressure specification in a fixed node

                With BDT.Node
                    For i = 1 To .n
                        ' A node whose Pres equals VarPos gets exactly one entry: Msg(898) when
                        ' HyN(i) is 1, otherwise the Msg(50) and Msg(1805) text.
                        If BDT.Node.Pres(i) = VarPos Then
                            If BDT.Node.HyN(i) = 1 Then
                                EnhanceArr2D(VarUsed, Msg(898), BDT.Node.ID(i), BDT.Node.Desc(i), Count)
                            Else
                                EnhanceArr2D(VarUsed, Msg(50) & " - " & Msg(1805), BDT.Node.ID(i), BDT.Node.Desc(i), Count) 'Variable is used as a pressure specification
                            End If
                        End If
                    Next
                End With

                'Variable is used as specification
                With BDT.HNode
                    For i = 1 To .n
                        For j = 1 To BDT.Node.nInS(.Node(i))
                            If VarPos = .Func(i, j, v) Then
                                EnhanceArr2D(VarUsed, Msg(377), BDT.Node.ID(.Node(i)), BDT.Node.Desc(.Node(i)), Count)
                                Exit For
                            End If
                        Next
                    Next
                End With

                'Check if variable is in streams
                With BDT.Strm
                    For i = 1 To .n
                        ' SPres(i).Var is the only stream field compared for this code.
                        If BDT.SPres(i).Var = VarPos Then EnhanceArr2D(VarUsed, Msg(132), BDT.Strm.ID(i), BDT.Strm.Desc(i), Count)
                    Next
                End With

                'Check if variable is used in a UDE
                With BDT.UDE
                    For i = 1 To .n
                        If IsInUDE(BDT.UDE.Body(i), "P", VarPos) Then
                            Select Case BDT.UDE.Used(i)
                                Case 0
                                    Desc = "UDF: " & Msg(2088)
                                    InPreproc = True
                                Case 3
                                    Desc = "UDF: " & Msg(2107)
                                    InPostproc = True
                                Case Else
                                    Desc = "UDE: " & Msg(2091)
                            End Select
                            EnhanceArr2D(VarUsed, Desc, BDT.UDE.ID(i), BDT.UDE.Desc(i), Count)
                        End If
                    Next
                End With

                'Check for groups
                With BDT.Group
                    For i = 1 To .n
                        If IsInGrp(i, "P", Trim(Str(VarPos)), "") Then EnhanceArr2D(VarUsed, PrunedText(Msg(379), "&"), BDT.Group.ID(i), "", Count)
                    Next
                End With

                If IsInImpRef("P", VarPos, Text) Then
                    LineDemount(Text, Parameters, ";")
                    For i = 1 To UBound(Parameters) Step 2
                        EnhanceArr2D(VarUsed, Msg(963) & ": " & Msg(1617), Parameters(i), Parameters(i + 1), Count)
                    Next
                End If


            Case "X"

                'Check if the variable is in exchanger data
                With BDT.Exch
                    For i = 1 To .n
                        ' Column 3 here, matching v = 3 for 'X'.
                        If BDT.Exch.CI(i, 3) = VarPos Or BDT.Exch.CO(i, 3) = VarPos Then EnhanceArr2D(VarUsed, Msg(376) & ": " & Msg(442), BDT.Exch.ID(i), BDT.Exch.Desc(i), Count)
                        If BDT.Exch.HI(i, 3) = VarPos Or BDT.Exch.HO(i, 3) = VarPos Then EnhanceArr2D(VarUsed, Msg(376) & ": " & Msg(441), BDT.Exch.ID(i), BDT.Exch.Desc(i), Count)
                    Next
                End With

                'Variable is used as specification
                With BDT.HNode
                    For i = 1 To .n
                        For j = 1 To BDT.Node.nInS(.Node(i))
                            If VarPos = .Func(i, j, v) Then
                                EnhanceArr2D(VarUsed, Msg(377), BDT.Node.ID(.Node(i)), BDT.Node.Desc(.Node(i)), Count)
                                Exit For
                            End If
                        Next
                    Next
                End With

                'Check if variable is in streams
                With BDT.Strm
                    For i = 1 To .n
                        ' SWetn(i).Var and SWater(i) are independent tests, so one stream can add
                        ' two identical Msg(132) entries.
                        If BDT.SWetn(i).Var = VarPos Then EnhanceArr2D(VarUsed, Msg(132), BDT.Strm.ID(i), BDT.Strm.Desc(i), Count)
                        If BDT.SWater(i) = VarPos Then EnhanceArr2D(VarUsed, Msg(132), BDT.Strm.ID(i), BDT.Strm.Desc(i), Count)
                    Next
                End With

                'Check if variable is used in a UDE
                With BDT.UDE
                    For i = 1 To .n
                        If IsInUDE(BDT.UDE.Body(i), "X", VarPos) Then
                            Select Case BDT.UDE.Used(i)
                                Case 0
                                    Desc = "UDF: " & Msg(2088)
                                    InPreproc = True
                                Case 3
                                    Desc = "UDF: " & Msg(2107)
                                    InPostproc = True
                                Case Else
                                    Desc = "UDE: " & Msg(2091)
                            End Select
                            EnhanceArr2D(VarUsed, Desc, BDT.UDE.ID(i), BDT.UDE.Desc(i), Count)
                        End If
                    Next
                End With

                'Check for groups
                With BDT.Group
                    For i = 1 To .n
                        If IsInGrp(i, "X", Trim(Str(VarPos)), "") Then EnhanceArr2D(VarUsed, PrunedText(Msg(379), "&"), BDT.Group.ID(i), "", Count)
                    Next
                End With

                If IsInImpRef("X", VarPos, Text) Then
                    LineDemount(Text, Parameters, ";")
                    For i = 1 To UBound(Parameters) Step 2
                        EnhanceArr2D(VarUsed, Msg(963) & ": " & Msg(1617), Parameters(i), Parameters(i + 1), Count)
                    Next
                End If

            Case "EPS"
                'Check if variable is in streams
                With BDT.Strm
                    For i = 1 To .n
                        ' This branch checks streams, UDEs, groups and import references; v stays
                        ' -1 and is not read.
                        If BDT.EpsPipe(i) = VarPos Then EnhanceArr2D(VarUsed, Msg(132), BDT.Strm.ID(i), BDT.Strm.Desc(i), Count)
                    Next
                End With

                'Check if variable is used in a UDE
                With BDT.UDE
                    For i = 1 To .n
                        If IsInUDE(BDT.UDE.Body(i), "EPS", VarPos) Then
                            Select Case BDT.UDE.Used(i)
                                Case 0
                                    Desc = "UDF: " & Msg(2088)
                                    InPreproc = True
                                Case 3
                                    Desc = "UDF: " & Msg(2107)
                                    InPostproc = True
                                Case Else
                                    Desc = "UDE: " & Msg(2091)
                            End Select
                            EnhanceArr2D(VarUsed, Desc, BDT.UDE.ID(i), BDT.UDE.Desc(i), Count)
                        End If
                    Next
                End With

                'Check for groups
                With BDT.Group
                    For i = 1 To .n
                        If IsInGrp(i, "EPS", Trim(Str(VarPos)), "") Then EnhanceArr2D(VarUsed, PrunedText(Msg(379), "&"), BDT.Group.ID(i), "", Count)
                    Next
                End With

                If IsInImpRef("EPS", VarPos, Text) Then
                    LineDemount(Text, Parameters, ";")
                    For i = 1 To UBound(Parameters) Step 2
                        EnhanceArr2D(VarUsed, Msg(963) & ": " & Msg(1617), Parameters(i), Parameters(i + 1), Count)
                    Next
                End If


            Case "V"

                'Check if variable is in streams
                With BDT.Strm
                    For i = 1 To .n
                        ' SDens(i).Var and SVisc(i).Var are separate tests, so a stream matching
                        ' both adds two identical entries.
                        If BDT.SDens(i).Var = VarPos Then EnhanceArr2D(VarUsed, Msg(132), BDT.Strm.ID(i), BDT.Strm.Desc(i), Count)

                        If BDT.SVisc(i).Var = VarPos Then EnhanceArr2D(VarUsed, Msg(132), BDT.Strm.ID(i), BDT.Strm.Desc(i), Count)
                    Next
                End With

                'Check if variable is used in a UDE
                With BDT.UDE
                    For i = 1 To .n
                        If IsInUDE(BDT.UDE.Body(i), "V", VarPos) Then
                            Select Case BDT.UDE.Used(i)
                                Case 0
                                    Desc = "UDF: " & Msg(2088)
                                    InPreproc = True
                                Case 3
                                    Desc = "UDF: " & Msg(2107)
                                    InPostproc = True
                                Case Else
                                    Desc = "UDE: " & Msg(2091)
                            End Select
                            EnhanceArr2D(VarUsed, Desc, BDT.UDE.ID(i), BDT.UDE.Desc(i), Count)
                        End If
                    Next
                End With

                'Check for groups
                With BDT.Group
                    For i = 1 To .n
                        If IsInGrp(i, "V", Trim(Str(VarPos)), "") Then EnhanceArr2D(VarUsed, PrunedText(Msg(379), "&"), BDT.Group.ID(i), "", Count)
                    Next
                End With

                'Check if it is used in a component

                With BDT.C
                    For i = 1 To .n
                        ' IsInComp, IsInReac and IsInFunc each receive the row index, the code 'V'
                        ' and VarPos. A match is labelled with that row's ID and description under
                        ' Msg(1226), Msg(2199) or Msg(2201) respectively.
                        If IsInComp(i, "V", VarPos) Then EnhanceArr2D(VarUsed, Msg(1226), BDT.C.ID(i), BDT.C.Desc(i), Count)
                    Next
                End With

                'Check if it is used in a reaction
                With BDT.Reac
                    For i = 1 To .n
                        If IsInReac(i, "V", VarPos) Then EnhanceArr2D(VarUsed, Msg(2199), BDT.Reac.ID(i), BDT.Reac.Desc(i), Count)
                    Next
                End With

                'Check if variable is in a function
                With BDT.F
                    For i = 1 To .n
                        If IsInFunc(i, "V", VarPos) Then EnhanceArr2D(VarUsed, Msg(2201), BDT.F.ID(i), BDT.F.Desc(i), Count)
                    Next
                End With

                ' The import-reference parameters are paired exactly as in the T branch.
                If IsInImpRef("V", VarPos, Text) Then
                    LineDemount(Text, Parameters, ";")
                    For i = 1 To UBound(Parameters) Step 2
                        EnhanceArr2D(VarUsed, Msg(963) & ": " & Msg(1617), Parameters(i), Parameters(i + 1), Count)
                    Next
                End If


            Case "UE", "UDE", "UF"

                With BDT
                    ' A VarPos of 0 returns the empty array at once, so a zero position can never
                    ' match .UDE fields that hold 0.
                    If VarPos = 0 Then Return VarUsed

                    Dim UDEPos As Integer = VarPos

                    'Check if the function is in streams
                    With .Strm
                        For i = 1 To .n
                            If BDT.SDens(i).UDE = UDEPos Then
                                Desc = Msg(132) & ": " & Msg(1227) 'Density
                                EnhanceArr2D(VarUsed, Desc, BDT.Strm.ID(i), BDT.Strm.Desc(i), Count)
                            End If

                            If BDT.SVisc(i).UDE = UDEPos Then
                                Desc = Msg(132) & ": " & Msg(1228) 'Viscosity
                                EnhanceArr2D(VarUsed, Desc, BDT.Strm.ID(i), BDT.Strm.Desc(i), Count)
                            End If

                            ' The label follows a precedence: EnS(i) = 1 wins, then StS(i) = 1,
                            ' else the pressure text. For example, a stream with EnS 0 and StS 1
                            ' gets Msg(1805) alone, with no Msg(132) prefix.
                            If BDT.PrepS(i).UDE = UDEPos Then
                                If BDT.EnS(i) = 1 Then
                                    Desc = Msg(132) & ": " & Msg(1143)  'Energy
                                ElseIf BDT.StS(i) = 1 Then
                                    Desc = Msg(1805) 'Variable is used as a pressure specification
                                Else
                                    Desc = Msg(132) & ": " & Msg(1142)  'Pressure
                                End If
                                ' .ID and .Desc resolve against the innermost With, which is
                                ' BDT.Strm here.
                                EnhanceArr2D(VarUsed, Desc, .ID(i), .Desc(i), Count)
                            End If
                        Next
                    End With

                    With BDT.Strm
                        For i = 1 To .n
                            With BDT.C
                                For j = 1 To .n
                                    ' AreCompsBalanced receives only i but is called once per j,
                                    ' and only streams it accepts are searched. The entry ID joins
                                    ' the stream and BDT.C IDs, for example 'S1: W', so each
                                    ' stream and entry pair gets its own row.
                                    If AreCompsBalanced(i) Then
                                        If BDT.PrepC(i, j).UDE = UDEPos Then
                                            ' StS(i) = 1 switches to the Msg(1805) form; otherwise
                                            ' the Msg(132) form is used.
                                            If BDT.StS(i) = 1 Then
                                                Desc = Msg(1805) & ": " & Msg(188) 'Variable is used as a pressure specification for composition
                                            Else
                                                Desc = Msg(132) & ": " & Msg(188)  'Composition
                                            End If
                                            EnhanceArr2D(VarUsed, Desc, BDT.Strm.ID(i) & ": " & BDT.C.ID(j), BDT.Strm.Desc(i), Count)
                                        End If
                                    End If
                                Next
                            End With
                        Next
                    End With

                    With BDT
                        ' Each remaining table is paired with its own Prep array and label: PrepT
                        ' with BDT.T, PrepP with BDT.P, PrepX with BDT.X, PrepEps with BDT.Eps and
                        ' PrepAux with BDT.A. No match in this branch sets InPreproc or
                        ' InPostproc.
                        For i = 1 To .T.n
                            If .PrepT(i).UDE = UDEPos Then EnhanceArr2D(VarUsed, Msg(134), .T.ID(i), .T.Desc(i), Count) 'Used in temperature function
                        Next

                        For i = 1 To .P.n
                            If .PrepP(i).UDE = UDEPos Then EnhanceArr2D(VarUsed, Msg(135), .P.ID(i), .P.Desc(i), Count) 'Used in pressure function
                        Next

                        For i = 1 To .X.n
                            If .PrepX(i).UDE = UDEPos Then EnhanceArr2D(VarUsed, Msg(136), .X.ID(i), .X.Desc(i), Count) 'Used in vapor fraction function
                        Next

                        For i = 1 To .Eps.n
                            If .PrepEps(i).UDE = UDEPos Then EnhanceArr2D(VarUsed, Msg(191), .Eps.ID(i), .Eps.Desc(i), Count)
                        Next

                        For i = 1 To .A.n
                            If .PrepAux(i).UDE = UDEPos Then EnhanceArr2D(VarUsed, Msg(1091), .A.ID(i), .A.Desc(i), Count) 'Used in auxiliar functions
                        Next
                    End With
                End With
            ' Unrecognised codes fall through to the empty array, with Count 0 and both flags
            ' False.
            Case Else

        End Select

        ' Branches that did not return early arrive here with the array in whatever state their
        ' EnhanceArr2D calls left it.
        Return VarUsed

    End Function


End Module
End Namespace
