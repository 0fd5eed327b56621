' Writes the stock sections of balance result reports to a file number that is already open,
' through G_SB printing, and adds two file helpers. The single-component report uses
' SaveResSingle_Stock and SaveResSingle_StockStream, and the multi-component report uses
' SaveResMulti_Stock and SaveResMulti_StockStream. Each of these walks the streams in SPOS order
' and keeps only active ones (EnS 0 and StS 1). Where a stream's basis differs from BalBas, each
' prints a second pass with values from SwapVirtValues, called in pairs. SaveResStart creates a
' result file with its start line, and MergeFiles appends one text file to another.
Imports System.IO

Namespace Torlafen.Net
Partial Module M13_Files


    ''' <summary>
    ''' Writes one table of stock rows for the single report. With blnPrevStock False, the first
    ''' loop lists active streams whose ID lacks "&amp;PZ". With True, the second loop lists those
    ''' whose ID contains "&amp;PZ". The loop not chosen exits on its first pass.
    ''' </summary>
    Public Sub SaveResSingle_Stock(ByVal FileNum As Integer, ByVal blnPrevStock As Boolean, ByVal ImpTime As String, ByVal blnRealSingle As Boolean)
        Dim pos0 As Integer, pos1 As Integer, i As Integer, s As Integer, vs As Integer, SeqPos As Integer, StrmPos As Integer
        Dim blnStockStream As Boolean, uFact As Double, InV As Double, OutV As Double, AbsErr As Double
        Dim Str As String, LenHead As Integer
        Dim tmpOut As Double, tmpOutS As String

        'intrare stocuri
        If BDT.nStS > 0 Then
            G_SB.PrintLine(FileNum, " ")
            ' This title choice and the choice of loop below both follow blnPrevStock, so the
            ' title always matches the set of rows printed.
            If blnPrevStock = True Then
                G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(87)))
            Else
                G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(89)))
            End If
            G_SB.PrintLine(FileNum, " " & ImpTime)
            G_SB.PrintLine(FileNum, " ")
            ' blnRealSingle picks the header layout, and the first loop picks the matching
            ' GetResLine or GetResLine2 with the same flag.
            If blnRealSingle = True Then
                Str = GetHeadLine("S", Msg(1870), Msg(1074))
            Else
                Str = GetHeadLine2(Msg(132), Msg(126), Msg(1074))
            End If
            G_SB.PrintUnderlined(FileNum, Str, "-") 'regula
            ' Every result row is padded or cut to LenHead before its unit is appended. LenHead
            ' stays 0 when nStS is 0, but both loops then exit before using it.
            LenHead = Len(Str)
        End If
        For i = 1 To BDT.Strm.n
            ' These checks exit on the first iteration, so no rows print when there are no stock
            ' streams or when the other set was asked for.
            If BDT.nStS = 0 Then Exit For
            If blnPrevStock Then Exit For 'intrari stocuri
            StrmPos = SPOS(i)
            If BDT.EnS(StrmPos) = 0 And BDT.StS(StrmPos) = 1 Then 'stream active
                If InStr(BDT.Strm.ID(StrmPos), "&PZ") = 0 Then  'nu se trateaza stocurile &PZ
                    blnStockStream = False
                    ' Runs at most twice per stream. The first pass uses the stream's own values
                    ' and unit. The second pass (blnStockStream True) uses values swapped in by
                    ' SwapVirtValues and scaled by uFactM. When FlowBas equals BalBas, only one
                    ' row is printed.
                    Do 'ciclu stream stoc
                        If blnStockStream = True Then 'intrare stoc virtual
                            ' SwapVirtValues changes the shared values read below. The second call
                            ' at the end of this pass swaps them back before the loop is left, so
                            ' later streams and callers see the original values.
                            SwapVirtValues()
                            uFact = uFactM
                        Else
                            uFact = GetStreamFact("M", StrmPos) 'intrarea normala
                        End If
                        ' Stored values are divided by the unit factor. For example, InV 2500 with
                        ' uFact 1000 is shown as 2.5.
                        InV = BDT.Strm.InV(StrmPos) / uFact 'intrari stoc
                        OutV = BDT.Strm.OutV(StrmPos) / uFact 'iesiri stoc
                        AbsErr = BDT.Strm.AbsErr(StrmPos) / uFact 'erori absolute stoc

                        If blnRealSingle = True Then
                            Str = GetResLine("S", BDT.Strm.Tp(StrmPos), BDT.Strm.ID(StrmPos), InV, OutV, AbsErr)
                        Else
                            ' FindFix100 fills pos0, which selects the component ID shown in the
                            ' GetResLine2 row.
                            FindFix100(BDT.MS(StrmPos), pos0, pos1) 'pozitie incarcat fix
                            Str = GetResLine2(BDT.Strm.Tp(StrmPos), BDT.Strm.ID(StrmPos), BDT.C.ID(pos0), InV, OutV, AbsErr)
                        End If

                        If blnStockStream = False Then
                            ' The row is padded with spaces, or truncated, to LenHead so that the
                            ' unit starts in the same column on every row. For example, a
                            ' 52-character row with LenHead 60 gets 8 spaces, then the two-space
                            ' gap and the unit.
                            Str = Left(Str & Space(LenHead), LenHead) & "  " & GetStreamUnit("M", BDT.FlowBas(StrmPos))
                            ' A liquid-volume basis gets an extra note in parentheses after its
                            ' unit.
                            If BDT.FlowBas(StrmPos) = eBasis.LiqVol Then Str = Str & "(" & Msg(2110) & ")"
                            G_SB.PrintLine(FileNum, Str)
                        Else
                            ' On the swapped pass, the row is printed with the balance-basis unit
                            ' only when the stream's flow basis differs from BalBas.
                            If BDT.FlowBas(StrmPos) <> BDT.BalBas Then 'unitatea functie de intrarea virtuala
                                Str = Left(Str & Space(LenHead), LenHead) & "  " & GetStreamUnit("M", BDT.BalBas)
                                G_SB.PrintLine(FileNum, Str)
                            End If
                        End If
                        If blnStockStream = True Then
                            SwapVirtValues() 'iesire functie stream virtual
                            Exit Do
                        End If
                        ' A stream already on the balance basis needs no second, swapped row.
                        If BDT.FlowBas(StrmPos) = BDT.BalBas Then Exit Do
                        blnStockStream = True 'intrare stoc virtual
                    Loop 'ciclu stream stoc/virtual
                End If
            End If
        Next i
        ' Mirrors the first loop for the "&PZ" streams, used when blnPrevStock is True.
        For i = 1 To BDT.Strm.n
            If BDT.nStS = 0 Then Exit For
            If blnPrevStock = False Then Exit For 'iesiri stocuri
            StrmPos = SPOS(i)
            If BDT.EnS(StrmPos) = 0 And BDT.StS(StrmPos) = 1 Then 'stream active
                If InStr(BDT.Strm.ID(StrmPos), "&PZ") > 0 Then  'sunt intrarile de stoc ca iesiri din unitati
                    blnStockStream = False
                    Do 'ciclu stream stoc
                        If blnStockStream = True Then 'intrare stoc virtual
                            SwapVirtValues()
                            uFact = uFactM
                        Else
                            uFact = GetStreamFact("M", StrmPos) 'intrarea normala
                        End If
                        InV = BDT.Strm.InV(StrmPos) / uFact 'intrari stoc
                        OutV = BDT.Strm.OutV(StrmPos) / uFact 'iesiri stoc
                        AbsErr = BDT.Strm.AbsErr(StrmPos) / uFact 'erori absolute stoc

                        ' This loop always builds the "S" row with GetResLine, whatever
                        ' blnRealSingle is.
                        Str = GetResLine("S", BDT.Strm.Tp(StrmPos), BDT.Strm.ID(StrmPos), InV, OutV, AbsErr)

                        If blnStockStream = False Then
                            Str = Left(Str & Space(LenHead), LenHead) & "  " & GetStreamUnit("M", BDT.FlowBas(StrmPos))
                            If BDT.FlowBas(StrmPos) = eBasis.LiqVol Then Str = Str & "(" & Msg(2110) & ")"
                            G_SB.PrintLine(FileNum, Str)
                        Else
                            If BDT.FlowBas(StrmPos) <> BDT.BalBas Then 'unitatea functie de intrarea virtuala
                                Str = Left(Str & Space(LenHead), LenHead) & "  " & GetStreamUnit("M", BDT.BalBas)
                                G_SB.PrintLine(FileNum, Str)
                            End If
                        End If
                        If blnStockStream = True Then
                            SwapVirtValues() 'iesire functie stream virtual
                            Exit Do
                        End If
                        If BDT.FlowBas(StrmPos) = BDT.BalBas Then Exit Do
                        blnStockStream = True 'intrare stoc virtual
                    Loop 'ciclu stream stoc/virtual
                End If
            End If
        Next i
        ' The closing blank line is written only when the stock section was started above.
        If BDT.nStS > 0 Then G_SB.PrintLine(FileNum, " ")
    End Sub

    ''' <summary>
    ''' Prints stock rows for each active stream whose ID lacks "&amp;PZ" and has a companion
    ''' variable named ID &amp; "&amp;PZ". Each row shows the stream's values minus the companion's.
    ''' After the nStS check, the header is always printed, even if no stream qualifies.
    ''' </summary>
    Public Sub SaveResSingle_StockStream(ByVal FileNum As Integer, ByVal blnRealSingle As Boolean)
        If BDT.nStS = 0 Then Exit Sub
        Dim s As Integer, SeqPos As Integer, StrmPos As Integer, PosStockVar As Integer, PZPos As Integer
        Dim blnStockStream As Boolean, uFact As Double, InV As Double, OutV As Double, AbsErr As Double
        Dim Str As String, LenHead As Integer, pos0 As Integer, pos1 As Integer, i As Integer, BasF As Integer
        Dim tmpOut As Double, tmpOutS As String

        '---- head ----
        If blnRealSingle = True Then
            Str = GetHeadLine("S", Msg(1870), Msg(1074))
        Else
            Str = GetHeadLine2(Msg(132), Msg(126), Msg(1074))
        End If
        LenHead = Len(Str)
        G_SB.PrintUnderlined(FileNum, Str, "-") 'regula
        For i = 1 To BDT.Strm.n 'iesiri stocuri
            StrmPos = SPOS(i)
            If BDT.EnS(StrmPos) = 0 And BDT.StS(StrmPos) = 1 Then 'stream active
                BasF = BDT.FlowBas(StrmPos)
                PZPos = InStr(BDT.Strm.ID(StrmPos), "&PZ")
                PosStockVar = 0
                ' PosStockVar stays 0 for IDs that already contain "&PZ". Only streams with a
                ' positive companion position are printed.
                If PZPos = 0 Then PosStockVar = GetVarPos("M", BDT.Strm.ID(StrmPos) & "&PZ") 'sunt intrarile de stoc ca iesiri din unitati
                If PosStockVar > 0 Then 'exista stoc
                    blnStockStream = False 'incep cu stream intrare M
                    Do 'ciclu stream stoc
                        If blnStockStream = True Then 'intrare stoc ca iesire din unitate
                            SwapVirtValues()
                            uFact = uFactM
                        Else
                            uFact = GetStreamFact("M", StrmPos) 'intrarea normala
                        End If
                        ' The companion's value is subtracted before scaling. For example, InV 120
                        ' minus 20 with uFact 10 gives 10. On the swapped pass, both terms come
                        ' from the swapped values. AbsErr is the stream's own and is not
                        ' differenced.
                        InV = (BDT.Strm.InV(StrmPos) - BDT.Strm.InV(PosStockVar)) / uFact 'diferenta intre intrari si variabila stoc
                        OutV = (BDT.Strm.OutV(StrmPos) - BDT.Strm.OutV(PosStockVar)) / uFact 'diferenta intre iesiri si variabila stoc
                        AbsErr = BDT.Strm.AbsErr(StrmPos) / uFact 'erori absolute stoc

                        If blnRealSingle = True Then
                            Str = GetResLine("S", BDT.Strm.Tp(StrmPos), BDT.Strm.ID(StrmPos), InV, OutV, AbsErr)
                        Else
                            FindFix100(BDT.MS(StrmPos), pos0, pos1) 'pozitie incarcat fix
                            Str = GetResLine2(BDT.Strm.Tp(StrmPos), BDT.Strm.ID(StrmPos), BDT.C.ID(pos0), InV, OutV, AbsErr)
                        End If

                        If blnStockStream = False Then
                            Str = Left(Str & Space(LenHead), LenHead) & "  " & GetStreamUnit("M", BDT.FlowBas(StrmPos))
                            If BDT.FlowBas(StrmPos) = eBasis.LiqVol Then Str = Str & "(" & Msg(2110) & ")"
                            G_SB.PrintLine(FileNum, Str)
                        Else
                            If BDT.FlowBas(StrmPos) <> BDT.BalBas Then 'unitatea functie de intrarea virtuala
                                Str = Left(Str & Space(LenHead), LenHead) & "  " & GetStreamUnit("M", BDT.BalBas)
                                G_SB.PrintLine(FileNum, Str)
                            End If
                        End If
                        If blnStockStream = True Then
                            SwapVirtValues() 'iesire functie stream virtual
                            Exit Do
                        End If
                        ' The swapped pass is skipped when the flow basis already equals BalBas.
                        If BDT.FlowBas(StrmPos) = BDT.BalBas Then Exit Do
                        blnStockStream = True 'intrare stoc virtual
                    Loop 'ciclu stream stoc/virtual
                End If
            End If
        Next i
        ' Always ends the table with a blank line.
        G_SB.PrintLine(FileNum, " ")
    End Sub


    ''' <summary>
    ''' Builds a short property text for a TypeRHC record: molar mass, then density with its
    ''' temperature. Each part is added only when its value is nonzero, and the parts are joined
    ''' with "; ".
    ''' </summary>
    Public Function GetStrmParams(ByVal utpRHC As TypeRHC) As String
        Dim strRes As String, strMW As String, strDens As String

        strRes = ""

        If IsNonZero(utpRHC.MW) Then
            ' Values are rounded to 3 places by RoundAdv. Str puts a leading space before positive
            ' numbers, which Trim removes.
            strRes = strRes & "; " & Msg(1784) & " = " & Trim(Str(RoundAdv(utpRHC.MW, 3))) & " " & MassUnits(1) & "/" & MoleUnits(1)
        End If

        If IsNonZero(utpRHC.Dens) Then 'afisare densitate
            strDens = Trim(Str(RoundAdv(utpRHC.Dens, 3)))
            ' strMW holds the rounded temperature T here; it is printed in parentheses after the
            ' density.
            strMW = Trim(Str(RoundAdv(utpRHC.T, 3)))
            strRes = strRes & "; " & Msg(1771) & " = " & strDens & " " & BDT.U.Dens
            strRes = strRes & " (" & strMW & " " & BDT.U.Temp & ")"
        End If

        ' Mid from position 2 drops the first ";" and Trim drops the following space. For example,
        ' "; A = 1; B = 2" becomes "A = 1; B = 2". With both values zero, the result is "".
        GetStrmParams = Trim(Mid(strRes, 2))
    End Function

    ''' <summary>
    ''' Returns the component position to treat as water in the component rows, or 0 for none. It is
    ''' 0 whenever SConcBas is below eBasis.ConcPct.
    ''' </summary>
    Public Function GetWaterPosForRes(ByVal StrmPos As Integer, ByVal SConcBas As Integer) As Integer
        Dim WaterPos As Integer

        WaterPos = 0
        If SConcBas < eBasis.ConcPct Then Return WaterPos

        ' A positive SWater takes the position from GetWaterPos. Otherwise it comes from
        ' GetSteamPos, whether or not SSteam is set.
        If BDT.SWater(StrmPos) > 0 Then
            WaterPos = GetWaterPos()
        ElseIf BDT.SSteam(StrmPos) <> "" Then
            WaterPos = GetSteamPos()
        Else
            WaterPos = GetSteamPos()
        End If

        GetWaterPosForRes = WaterPos
    End Function

    ''' <summary>
    ''' Creates or overwrites strFile and writes a header, the import time, the upper-cased title, a
    ''' ruled column header and one START line. A blank or whitespace-only name does nothing. This
    ''' uses plain PrintLine rather than G_SB.
    ''' </summary>
    Public Sub SaveResStart(strFile As String)
        If Trim(strFile) = "" Then Exit Sub

        Dim FileNum As Integer, Str As String

        FileNum = FreeFile()
        FileOpen(FileNum, strFile, OpenMode.Output)
        Call SaveHeader2(FileNum, " ")
        Call SaveImpTime(FileNum, " ")

        PrintLine(FileNum, " " & PutSpaces(Msg(1125)).ToUpper)
        PrintLine(FileNum, " ")

        Str = FmtTxt(Msg(14), 5, True, , 0) & FmtTxt(Msg(15), 11, False, , 3) &
              FmtTxt(Msg(16), 11, False, , 3) & FmtTxt(Msg(17), 13, False, , 3) &
              FmtTxt(Msg(18), 13, False, , 3)
        ' PrintUnderlined writes the header row followed by a rule of "-".
        PrintUnderlined(FileNum, " " & Str, "-")

        ' The single data row shows SLV.QEQ in exponential form through FmtExp, labelled " START".
        PrintLine(FileNum, FmtTxt(FmtExp(SLV.QEQ, 1, 4, 2), 13, False, " START", 8))

        ' The file is closed before returning, and the FreeFile number is not kept.
        FileClose(FileNum)
    End Sub

    ''' <summary>
    ''' Prints one block per selected active stream. Each block has a title with the stream's node,
    ''' a property line, a ruled header, a total row and the component rows. blnPrevStock False
    ''' selects streams without "&amp;PZ". True selects "&amp;PZ" streams, shown without the suffix.
    ''' </summary>
    Public Sub SaveResMulti_Stock(ByVal FileNum As Integer, ByVal blnPrevStock As Boolean, ByVal ImpTime As String)
        Dim pos0 As Integer, s As Integer, vs As Integer, i As Integer
        Dim PosStockVar As Integer, PrevConc As Integer, SeqPos As Integer
        Dim WaterPos As Integer, StrmPos As Integer, BasFlow As Integer, BasConc As Integer
        Dim Name As TextBox, Prev As TextBox, Res As TextBox, Err As TextBox
        Dim NumCFix As Integer, NumCFree As Integer, blnStockStream As Boolean
        Dim uFact As Double, InV As Double, OutV As Double, AbsErr As Double
        Dim Str As String, SS As String, StrConcUnits As String, strMF As String, LenHead As Integer

        'intrare stocuri
        If BDT.nStS = 0 Then Exit Sub
        G_SB.PrintLine(FileNum, " ")
        If blnPrevStock = True Then
            G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(87)))
        Else
            G_SB.PrintLine(FileNum, " " & PutSpaces(Msg(89)))
        End If
        G_SB.PrintLine(FileNum, " " & ImpTime)
        G_SB.PrintLine(FileNum, " ")
        For i = 1 To BDT.Strm.n
            StrmPos = SPOS(i)
            If BDT.EnS(StrmPos) = 0 And BDT.StS(StrmPos) = 1 Then 'stream active
                BasFlow = BDT.FlowBas(StrmPos)
                BasConc = BDT.ConcBas(BDT.MS(StrmPos))
                Str = ""
                s = InStr(BDT.Strm.ID(StrmPos), "&PZ")
                ' Str stays "" for streams of the set not selected, and the check below skips
                ' them.
                If s = 0 And blnPrevStock = False Then
                    Str = Msg(90) & " " & BDT.Strm.ID(StrmPos)
                ElseIf s > 0 And blnPrevStock = True Then
                    ' Left(ID, s - 1) keeps the text before "&PZ". For example, "F12&PZ" gives
                    ' "F12".
                    Str = Msg(88) & " " & Left(BDT.Strm.ID(StrmPos), s - 1)
                End If
                If Str <> "" Then
                    ' SN1 gives the node whose ID is shown in parentheses after the title.
                    strMF = Msg(50) & " " & BDT.Node.ID(BDT.SN1(StrmPos))
                    G_SB.PrintLine(FileNum, " " & Str & "  (" & strMF & ")")
                    SS = GetStrmParams(RHC(StrmPos)) 'proprietati
                    '------ compozitie ----
                    If BDT.MS(StrmPos) <> StrmPos And BDT.C.n > 1 Then
                        If SS <> "" Then SS = SS & "; "
                        SS = SS & Msg(907) & " = " & BDT.Strm.ID(BDT.MS(StrmPos))
                    End If
                    If SS <> "" Then G_SB.PrintLine(FileNum, " " & Space(4) & SS)
                    G_SB.PrintLine(FileNum, " ")
                    ' The index column heading takes the first 4 characters of its message,
                    ' padded. LenHead is measured on this whole line, leading space included.
                    Str = " " & Left(Msg(38) & Space(4), 4) & Trim(GetHeadLine("C", Msg(1870), Msg(1074)))
                    G_SB.PrintUnderlined(FileNum, Str, "-") 'regula
                    ' WaterPos is 0 unless the composition basis is at least ConcPct, and then no
                    ' component is singled out.
                    WaterPos = GetWaterPosForRes(StrmPos, BasConc) 'restul fiind 0,apa, abur sau altceva
                    LenHead = Len(Str)

                    blnStockStream = False
                    ' Same two-pass loop as the single report. Here only one pass is made when
                    ' both the flow basis and the composition basis of the MS stream equal BalBas.
                    Do 'ciclu stream stoc
                        If blnStockStream = True Then 'intrare stoc virtual
                            SwapVirtValues()
                            uFact = uFactM
                        Else
                            uFact = GetStreamFact("M", StrmPos) 'intrarea normala
                        End If

                        InV = BDT.Strm.InV(StrmPos) / uFact 'intrari stoc
                        OutV = BDT.Strm.OutV(StrmPos) / uFact 'iesiri stoc
                        AbsErr = BDT.Strm.AbsErr(StrmPos) / uFact 'erori absolute stoc

                        ' The total row is indented 4 spaces so that it sits under the index
                        ' column.
                        Str = Space(4) & GetResLine("C", BDT.Strm.Tp(StrmPos), Msg(1805), InV, OutV, AbsErr)
                        If blnStockStream = False Then
                            ' This GetStreamUnit call passes an extra False that the single report
                            ' does not use.
                            Str = Left(Str & Space(LenHead), LenHead) & "  " & GetStreamUnit("M", BasFlow, False)
                            If BasFlow = eBasis.LiqVol Then Str = Str & "(" & Msg(2110) & ")"
                            G_SB.PrintLine(FileNum, Str)
                            ' From here, strMF holds the concentration unit text appended to the
                            ' component rows of this pass.
                            strMF = GetConcUnitsDesc(BasConc)
                        Else
                            If BDT.FlowBas(StrmPos) <> BDT.BalBas Then 'unitatea functie de intrarea virtuala
                                Str = Left(Str & Space(LenHead), LenHead) & "  " & GetStreamUnit("M", BDT.BalBas)
                                G_SB.PrintLine(FileNum, Str)
                            End If
                            strMF = GetConcUnitsDesc(BDT.BalBas)
                        End If

                        vs = BDT.MS(StrmPos)
                        ' FindFix100 fills NumCFix and NumCFree, used as an inclusive range of
                        ' component positions. If NumCFix is greater than NumCFree, no component
                        ' rows are printed.
                        FindFix100(vs, NumCFix, NumCFree) 'pozitii incarcate fix sau libere
                        For pos0 = NumCFix To NumCFree
                            ' On the swapped pass, component rows are left out when the
                            ' composition basis already equals BalBas, so only the total row
                            ' changes.
                            If blnStockStream = True Then
                                If BDT.ConcBas(BDT.MS(StrmPos)) = BDT.BalBas Then Exit For
                            End If
                            ' Component values come from the composition stream vs and are scaled
                            ' by uFactC, not by uFact.
                            InV = BDT.C.InV(vs, pos0) / uFactC
                            OutV = BDT.C.OutV(vs, pos0) / uFactC
                            AbsErr = BDT.C.AbsErr(vs, pos0) / uFactC

                            ' Each component row starts with its position number, 4 characters
                            ' wide.
                            Str = FmtNum(pos0, 4, 0) & GetResLine("C", BDT.C.Tp(vs, pos0), BDT.C.ID(pos0), InV, OutV, AbsErr)
                            Str = Left(Str & Space(LenHead), LenHead) & "  " & GetTaskUnit("C") & strMF
                            If pos0 = WaterPos Then 'este aici trecuta componenta cu apa
                                If blnStockStream = False Then
                                    Str = FmtNum(pos0, 4, 0) & GetResLine("C", ValTP.f, BDT.C.ID(pos0), 0, 0, 0)
                                    Str = Left(Str & Space(LenHead), LenHead) & "  " & GetTaskUnit("C") & strMF
                                End If
                            End If
                            ' On the first pass the water component is skipped. On the swapped
                            ' pass it is printed with its real values.
                            If pos0 = WaterPos And blnStockStream = False Then GoTo NextPos0
                            ' A row is printed if the component's type is ValTP.M or any of its
                            ' three values is nonzero. A component with other types and all-zero
                            ' values is omitted.
                            If BDT.C.Tp(vs, pos0) = ValTP.M Or IsNonZero(InV) Or IsNonZero(OutV) Or IsNonZero(AbsErr) Then
                                G_SB.PrintLine(FileNum, Str)
                            End If
NextPos0:
                        Next pos0
                        ' A blank line follows each pass, so the swapped rows form their own
                        ' group.
                        G_SB.PrintLine(FileNum, " ")

                        If blnStockStream = True Then
                            SwapVirtValues() 'iesire functie stream virtual
                            Exit Do
                        End If
                        ' A second pass is needed when either the flow basis or the composition
                        ' basis differs from BalBas.
                        If BDT.FlowBas(StrmPos) = BDT.BalBas Then 'unitatea functie de intrarea primara
                            If BDT.ConcBas(BDT.MS(StrmPos)) = BDT.BalBas Then Exit Do
                        End If
                        blnStockStream = True 'intrare stoc virtual
                    Loop 'ciclu stream stoc/virtual
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Multi-component counterpart of SaveResSingle_StockStream. It prints a block only for active
    ''' streams without "&amp;PZ" that have an ID &amp; "&amp;PZ" companion variable, and the total
    ''' row shows the stream minus the companion.
    ''' </summary>
    Public Sub SaveResMulti_StockStream(ByVal FileNum As Integer)
        If BDT.nStS = 0 Then Exit Sub
        Dim pos0 As Integer, s As Integer, vs As Integer, i As Integer
        Dim PosStockVar As Integer, PrevConc As Integer, SeqPos As Integer
        Dim WaterPos As Integer, StrmPos As Integer, BasF As Integer, BasC As Integer
        Dim Name As TextBox, Prev As TextBox, Res As TextBox, Err As TextBox
        Dim NumCFix As Integer, NumCFree As Integer, PZPos As Integer
        Dim uFact As Double, InV As Double, OutV As Double, AbsErr As Double
        Dim Str As String, SS As String, StrConcUnits As String, strMF As String, LenHead As Integer
        Dim blnStockStream As Boolean

        For i = 1 To BDT.Strm.n
            StrmPos = SPOS(i)
            If BDT.EnS(StrmPos) = 0 And BDT.StS(StrmPos) = 1 Then 'stream active
                BasF = BDT.FlowBas(StrmPos)
                BasC = BDT.ConcBas(BDT.MS(StrmPos))
                strMF = ""
                PZPos = InStr(BDT.Strm.ID(StrmPos), "&PZ")
                PosStockVar = 0
                If PZPos = 0 Then
                    ' strMF first holds the block title. It is later reused for the concentration
                    ' units.
                    strMF = Msg(1076) & "  " & BDT.Strm.ID(StrmPos)
                    PosStockVar = GetVarPos("M", BDT.Strm.ID(StrmPos) & "&PZ") 'sunt intrarile de stoc ca iesiri din unitati
                End If
                If PosStockVar > 0 Then 'exista stoc
                    G_SB.PrintLine(FileNum, " " & strMF)
                    SS = GetStrmParams(RHC(StrmPos)) 'proprietati
                    '------ compozitie ----
                    If BDT.MS(StrmPos) <> StrmPos And BDT.C.n > 1 Then
                        If SS <> "" Then SS = SS & "; "
                        SS = SS & Msg(907) & " = " & BDT.Strm.ID(BDT.MS(StrmPos))
                    End If
                    If SS <> "" Then G_SB.PrintLine(FileNum, " " & Space(4) & SS)
                    G_SB.PrintLine(FileNum, " ")
                    Str = " " & Left(Msg(38) & Space(4), 4) & Trim(GetHeadLine("C", Msg(1870), Msg(1074)))
                    G_SB.PrintUnderlined(FileNum, Str, "-") 'regula
                    WaterPos = GetWaterPosForRes(StrmPos, BasC) 'restul fiind 0,apa, abur sau altceva
                    LenHead = Len(Str)

                    blnStockStream = False
                    Do 'ciclu stream stoc
                        If blnStockStream = True Then 'intrare stoc ca iesire din unitate
                            SwapVirtValues()
                            uFact = uFactM
                        Else
                            uFact = GetStreamFact("M", StrmPos) 'intrarea normala
                        End If

                        ' The total row is differenced against the companion. For example, OutV 50
                        ' minus 15 with uFact 1 gives 35.
                        InV = (BDT.Strm.InV(StrmPos) - BDT.Strm.InV(PosStockVar)) / uFact 'diferenta intre intrari si variabila stoc
                        OutV = (BDT.Strm.OutV(StrmPos) - BDT.Strm.OutV(PosStockVar)) / uFact 'diferenta intre iesiri si variabila stoc
                        AbsErr = BDT.Strm.AbsErr(StrmPos) / uFact 'erori absolute stoc

                        Str = Space(4) & GetResLine("C", BDT.Strm.Tp(StrmPos), Msg(1153), InV, OutV, AbsErr)
                        If blnStockStream = False Then
                            Str = Left(Str & Space(LenHead), LenHead) & "  " & GetStreamUnit("M", BDT.FlowBas(StrmPos))
                            If BDT.FlowBas(StrmPos) = eBasis.LiqVol Then Str = Str & "(" & Msg(2110) & ")"
                            G_SB.PrintLine(FileNum, Str)
                            strMF = GetConcUnitsDesc(BasC)
                        Else
                            If BDT.FlowBas(StrmPos) <> BDT.BalBas Then 'unitatea functie de intrarea virtuala
                                Str = Left(Str & Space(LenHead), LenHead) & "  " & GetStreamUnit("M", BDT.BalBas)
                                G_SB.PrintLine(FileNum, Str)
                            End If
                            strMF = GetConcUnitsDesc(BDT.BalBas)
                        End If

                        vs = BDT.MS(StrmPos)
                        FindFix100(vs, NumCFix, NumCFree) 'pozitii incarcate fix sau libere
                        For pos0 = NumCFix To NumCFree
                            If blnStockStream = True Then
                                If BDT.ConcBas(BDT.MS(StrmPos)) = BDT.BalBas Then Exit For
                            End If
                            ' Component rows use the composition stream's own values, with no
                            ' companion subtracted.
                            InV = BDT.C.InV(vs, pos0) / uFactC
                            OutV = BDT.C.OutV(vs, pos0) / uFactC
                            AbsErr = BDT.C.AbsErr(vs, pos0) / uFactC

                            Str = FmtNum(pos0, 4, 0) & GetResLine("C", BDT.C.Tp(vs, pos0), BDT.C.ID(pos0), InV, OutV, AbsErr)
                            Str = Left(Str & Space(LenHead), LenHead) & "  " & GetTaskUnit("C") & strMF
                            If pos0 = WaterPos Then 'este aici trecuta componenta cu apa
                                If blnStockStream = False Then
                                    Str = FmtNum(pos0, 4, 0) & GetResLine("C", ValTP.f, BDT.C.ID(pos0), 0, 0, 0)
                                    Str = Left(Str & Space(LenHead), LenHead) & "  " & GetTaskUnit("C") & strMF
                                End If
                            End If
                            If pos0 = WaterPos And blnStockStream = False Then GoTo NextPos0
                            If BDT.C.Tp(vs, pos0) = ValTP.M Or IsNonZero(InV) Or IsNonZero(OutV) Or IsNonZero(AbsErr) Then
                                G_SB.PrintLine(FileNum, Str)
                            End If
NextPos0:
                        Next pos0
                        G_SB.PrintLine(FileNum, " ")

                        If blnStockStream = True Then
                            SwapVirtValues() 'iesire functie stream virtual
                            Exit Do
                        End If
                        ' Only one pass is made when both bases already match BalBas.
                        If BDT.FlowBas(StrmPos) = BDT.BalBas Then 'unitatea functie de intrarea primara
                            If BDT.ConcBas(BDT.MS(StrmPos)) = BDT.BalBas Then Exit Do
                        End If
                        blnStockStream = True 'intrare stoc virtual
                    Loop 'ciclu stream stoc/virtual
                End If
            End If
        Next i
    End Sub

    ''' <summary>
    ''' Appends every line of strFile2, prefixed with InitSp, to the end of strFile1 through
    ''' AppendToFile. A blank name for either file makes it do nothing.
    ''' </summary>
    Public Sub MergeFiles(strFile1 As String, strFile2 As String, Optional InitSp As String = "")
        strFile1 = strFile1.Trim
        If strFile1 = "" Then Exit Sub
        strFile2 = strFile2.Trim
        If strFile2 = "" Then Exit Sub

        Dim Str As String
        Dim FileNum As Integer
        Str = ""

        FileNum = FreeFile()
        FileOpen(FileNum, strFile1, OpenMode.Input)
        ' Reads through strFile1 only to keep its last line in Str.
        Do While Not EOF(FileNum)
            Str = LineInput(FileNum)
        Loop
        FileClose(FileNum)
        ' When the last line has text, a blank line is appended first as a separator. An empty
        ' file leaves Str "", so no separator is added.
        If Trim(Str) <> "" Then AppendToFile(strFile1, "")
        ' From here on, an error while opening or reading strFile2, or while appending, jumps to
        ' NextLine. That closes the file number and ends the merge, and lines already appended
        ' stay in strFile1.
        On Error GoTo NextLine
        FileNum = FreeFile()
        FileOpen(FileNum, strFile2, OpenMode.Input)
        Do While Not EOF(FileNum)
            Str = LineInput(FileNum)
            ' AppendToFile is given the path for each line, so strFile1 is written once per line
            ' of strFile2.
            AppendToFile(strFile1, InitSp & Str)
        Loop
NextLine:
        FileClose(FileNum)
    End Sub

End Module
End Namespace
