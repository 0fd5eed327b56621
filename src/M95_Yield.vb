' Builds yield reports for the selected node groups over a chosen period. RunYields resets the
' shared report buffers in M92_Report, stores the period and calls VytezkyHlavniDleSkupiny, which
' asks for the output file name, checks it and then writes through EPPlus, an XLS workbook or XML
' sheets. For each group, VytvorSeznamMakrouzlu or VytvorSeznamUzlu collects the member node IDs
' into a sorted upper-case list. VytvorSeznamProudu and ZaradProud then split the streams into
' inputs and outputs of that group. ZpracujProudy reads stream values through ReadFromHistory and
' adds totals and percentage shares, and RozdilProudu relates the outputs to the input totals and
' forms input-minus-output differences. The arithmetic helpers carry the marker values 8.0E+29 and
' 9.0E+29 through the calculations instead of throwing, and the last routines fill form lists with
' yields and their members.
Option Explicit On

Imports System.Windows.Forms
Imports Spire.Xls

Imports DocumentFormat.OpenXml.Drawing

Namespace Torlafen.Net
Module M95_Yield

    ''' <summary>
    ''' Prefix for the error texts that the helpers below show. VytezkyHlavniDleSkupiny sets it at
    ''' its start, so messages raised during a run begin with this text.
    ''' </summary>
    Private L_Interrupted As String

    ''' <summary>
    ''' Entry point for a yield report over BegDate24..EndDate24. TheCount only becomes part of the
    ''' suggested file name.
    ''' </summary>
    Sub RunYields(BegDate24 As Date, EndDate24 As Date, ByVal TheCount As Integer)
        On Error GoTo Err_Renamed

        ' Shrinks every shared report buffer before the run, so values left from an earlier report
        ' cannot leak into this one.
        ReDim M92_Report.InUse.R(1, 0)
        ReDim M92_Report.Src_R(1)
        ReDim M92_Report.RFR(0)
        M92_Report.RFR(0).Initialize()
        ReDim M92_Report.G_DailyArr2(0, 0)
        ReDim M92_Report.G_NonNum(0)
        ReDim M92_Report.Pass(0)
        M92_Report.Pass(0) = ""
        M92_Report.BookFullNameAct = ""

        M92_Report.G_PeriodStart24 = BegDate24
        M92_Report.G_PeriodEnd24 = EndDate24
        ' An end value with hour 0 is treated as a bare date and moved to 23:00, so the last day
        ' is covered by the period.
        If DateAndTime.Hour(M92_Report.G_PeriodEnd24) = 0 Then
            M92_Report.G_PeriodEnd24 = M92_Report.G_PeriodEnd24.AddHours(23)
        End If
        ' The date-only copies drop the time part, so G_PeriodLen counts whole calendar days
        ' inclusively. A start and end two days apart give 3, and an end before the start is
        ' clamped to 1.
        M92_Report.G_PeriodStart = DateSerial(Year(BegDate24), Month(BegDate24), BegDate24.Day)
        M92_Report.G_PeriodEnd = DateSerial(Year(EndDate24), Month(EndDate24), EndDate24.Day)
        M92_Report.G_PeriodLen = DateDiff(DateInterval.Day, M92_Report.G_PeriodStart, M92_Report.G_PeriodEnd) + 1
        If M92_Report.G_PeriodLen < 1 Then M92_Report.G_PeriodLen = 1

        M92_Report.Count_R = 0

        ' Workbooks still open in G_Excel are closed before a new report file is created or
        ' overwritten.
        CloseWBooks(G_Excel)

        M92_Report.gstrUserName = USR.ID

        Dim Success As Boolean
        ' Returns False on cancel, on a bad name or date code, on an empty stream set or on any
        ' caught error. In those cases the Excel instance is shut down.
        Success = VytezkyHlavniDleSkupiny(BegDate24, EndDate24, TheCount)

        If Success = False Then
            QuitExcel()
        End If

        MessBar(G_CurForm, "", 4)
        RefreshForm(G_CurForm)

' Reached both by falling through after a normal run and by the On Error jump, so the buffers are
' shrunk again on either path.
Err_Renamed:
        ReDim M92_Report.RFR(0)
        ReDim M92_Report.G_DailyArr2(0, 0)
        ReDim M92_Report.G_NonNum(0)
        ReDim M92_Report.Src_R(1)
        ReDim M92_Report.InUse.R(0, 0)
    End Sub

    ''' <summary>
    ''' Drives one report: it gets and checks the file name, builds the node and stream lists as a
    ''' precheck, and then hands PolePred (the group names, from index 1) to the writer for the
    ''' chosen format. An exit through the Err_Renamed label leaves the default result False.
    ''' </summary>
    Function VytezkyHlavniDleSkupiny(ByVal BegDate24 As Date, ByVal EndDate24 As Date,
                                     ByVal TheCount As Integer) As Boolean
        Dim Out, FName, MsgStr As String
        Dim Uzly() As String
        Dim DateCode As DateTime
        Dim PolePred() As String

        Try

            L_Interrupted = "Process interrupted "

            ' The suggested name is "YIELDS", then TheCount without spaces, then the end date as
            ' six digits yyMMdd. For example, TheCount 3 gives "YIELDS3" followed by those six
            ' digits.
            FName = "YIELDS" & Trim(Str(TheCount)) & Format(EndDate24, "yyMMdd")
            Out = InputBox(Msg(37, -1), GetTaskCapt(False, True), FName)
            ' InputBox gives an empty string when the user cancels or clears the box, and both are
            ' treated as an abort.
            If Out = "" Then GoTo Err_Renamed

            Dim Success As Boolean = EvalFileName(Out)
            If Not Success Then
                MsgStr = "File '" & Out & "':" & vbNewLine & "Invalid file name."
                MsgBox(MsgStr, vbCritical, "Report on Yields")
                Return False
            End If

            FName = GetDecodedName(Out, DateCode)
            ' GetDecodedName yields the date encoded in the name. Only dates from 20 years back up
            ' to tomorrow are accepted.
            If DateCode > Now.Date.AddDays(1) Or DateCode < Now.Date.AddYears(-20) Then
                MsgStr = "File '" & Out & "':" & vbNewLine
                ' Right(Space(6) & Out, 6) shows the last six characters of the name, left-padded
                ' when the name is shorter.
                MsgStr = MsgStr & "Date code '" & Right(Space(6) & Out, 6) & "':" & vbNewLine & vbNewLine
                MsgBox(MsgStr & "Bad date code in file name.", vbCritical, "Report on Yields")
                Return False
            End If

            ' The decoded name is dropped again; the file is written under exactly the name the
            ' user typed.
            FName = Out

            CursorWait2Current()

            MsgStr = "Preparing data for yields ..."
            MessBar(G_CurForm, MsgStr, 4)

            ' Sized to the node count so that ZaradString gets an allocated array.
            ' VytvorSeznamMakrouzlu trims it to the real count afterwards.
            ReDim Uzly(BDT.Node.n)

            If Not VytvorSeznamMakrouzlu(PolePred, Uzly) Then
                Success = False
                GoTo Err_Renamed
            End If

            Dim Vstupy() As String
            Dim Vystupy() As String
            Success = VytvorSeznamProudu(Uzly, Vstupy, Vystupy)
            If Not Success Then GoTo Err_Renamed

            ' Both lists keep index 0 unused, so each UBound is a count. Poc = 0 therefore means
            ' there is neither an input nor an output stream.
            Dim Poc As Integer = UBound(Vstupy) + UBound(Vystupy)

            If Poc = 0 Then
                MsgStr = "No streams related to yields found within selected time period "
                MsgStr = MsgStr & vbNewLine & "Calculations of yields canceled."
                MsgBox(MsgStr, MsgBoxStyle.Critical, Nothing)
                GoTo Err_Renamed
            End If

            If G_EPPlus Then

                Try
                    G_Exc.FullNameXLSX = System.IO.Path.Combine(G_PathToXlsAct, FName & ".XLSX")

                    ' Stops with False when the target workbook is still open elsewhere, because
                    ' it is deleted and rewritten next.
                    If Not IsEPPlusClosed(G_Exc.FullNameXLSX, True) Then Return False

                    KillFile(G_Exc.FullNameXLSX)
                    ZalozVytezkyDoEPPlus(G_Exc.FullNameXLSX, PolePred)

                    Return True

                Catch ex As Exception
                    ErrBeep()
                    If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then ShowErrorNET("VytezkyHlavniDleSkupiny", ex, L_Interrupted & "when calculating yields of macronodes")
                End Try

            Else

                Try

                    Dim PlnJmeno As String
                    ' With G_Bits = 32 the report goes through an Excel instance as .XLS, and that
                    ' instance is restarted and checked first. Otherwise the report is produced as
                    ' .XML. Here the folder is joined by plain concatenation, unlike the
                    ' Path.Combine above, so G_PathToXlsAct has to end with a separator.
                    If G_Bits = 32 Then
                        QuitExcel()
                        If Not IsExcelObjOK(MsgStr) Then
                            MsgBox(MsgStr, vbCritical Or MsgBoxStyle.OkOnly)
                            Return False
                        End If

                        G_Exc.NameXLS = FName & ".XLS"
                        PlnJmeno = G_PathToXlsAct & FName & ".XLS"

                    Else

                        G_Exc.NameXLS = FName & ".XML"
                        PlnJmeno = G_PathToXlsAct & FName & ".XML"

                    End If

                    ' The old file is removed first. If it is still there afterwards (for example
                    ' because it is locked), the run ends with False rather than writing on top of
                    ' it.
                    KillFile(PlnJmeno)

                    If FilePresent(PlnJmeno) Then GoTo Err_Renamed

                    Dim FileExt = IO.Path.GetExtension(PlnJmeno)

                    ' G_Exc.NameXLS has to be set before ZpracujSkupinu runs, because that
                    ' function reads its extension to decide whether to save the XML sheets. The
                    ' XLS path creates the workbook first and saves it only after every group
                    ' succeeded.
                    If FileExt = ".XLS" Then
                        Success = False
                        If ZalozSouborXLS(PlnJmeno, PolePred) Then
                            Success = ZpracujSkupinu(PolePred)
                            If Success Then UlozSouborXLS()
                        End If

                    ElseIf FileExt = ".XML" Then

                        Success = ZpracujSkupinu(PolePred)
                        If Success Then
                        End If

                    End If

                    If Not Success Then GoTo Err_Renamed

                    ' Records the full path of the written file. On the EPPlus path the name is
                    ' kept in G_Exc.FullNameXLSX instead.
                    BookFullNameAct = PlnJmeno
                    Return True

                Catch ex As Exception
                    ErrBeep()
                End Try

            End If

        Catch e As Exception
            If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then ShowErrorNET("VytezkyHlavniDleSkupiny", e, L_Interrupted & "when calculating yields of macronodes")
        Finally
            ' The Finally block runs on every exit path, including Return and GoTo Err_Renamed.
            ' This is how the wait cursor set by CursorWait2Current is always reset.
            Uzly = Nothing
            CursorDefault2Current()
        End Try

Err_Renamed:

    End Function


    ''' <summary>
    ''' Fills PolePredloh(1..n) with the names of the selected, non-empty groups, and
    ''' UzlySkupin(1..Poc) with their member node IDs, sorted, upper-cased and without duplicates.
    ''' UzlySkupin has to be allocated on entry because ZaradString reads its UBound.
    ''' </summary>
    Function VytvorSeznamMakrouzlu(ByRef PolePredloh() As String, ByRef UzlySkupin() As String) As Boolean

        On Error GoTo Err_Renamed

        Dim Poc As Integer = 0
        Dim Ind2, yielpos, NoOfNodesInYield As Integer
        Dim NodesInYieldByQTP() As String
        Dim NodesInYieldByID() As String

        Dim pom As Integer

        Dim n As Integer = 0

        ReDim PolePredloh(n)

        ' loop through all macronodes
        For pom = 0 To UBound(G_SelGroup)
            ' G_SelGroup is 0-based and G_GroupName is 1-based, so the flag at pom belongs to the
            ' name at pom + 1.
            If G_SelGroup(pom) = True Then

                yielpos = GetVectorIdx(1, G_GroupName(pom + 1), BDT.Yield.ID)
                ' number of nodes belonging to yield
                NoOfNodesInYield = GetNYM(yielpos)
                ' all nodes belonging to yield
                YieldMembers(yielpos, NodesInYieldByQTP, NodesInYieldByID)

                If G_GroupName(pom + 1) <> "" Then

                    n = n + 1

                    ReDim Preserve PolePredloh(n)

                    ' Without G_MultiRep only the first selected group is taken, and its node list
                    ' comes from G_SelTemplates(1..) instead of the yield members. Exit For ends
                    ' the scan there, so PolePredloh then holds exactly one name.
                    If G_MultiRep = False Then
                        ' vypis pro predlohu vsechny uzly
                        PolePredloh(n) = G_GroupName(pom + 1)
                        For Ind2 = 1 To UBound(G_SelTemplates)
                            ZaradString(G_SelTemplates(Ind2), Poc, UzlySkupin)
                        Next Ind2
                        Exit For
                    End If

                    ' YieldMembers returns 0-based arrays, hence Ind2 - 1, while ZaradString
                    ' stores from index 1.
                    For Ind2 = 1 To NoOfNodesInYield
                        ZaradString(NodesInYieldByID(Ind2 - 1), Poc, UzlySkupin)
                    Next Ind2
                    PolePredloh(n) = G_GroupName(pom + 1)

                End If
            End If
        Next pom

        ' Trims the array to the collected count. Index 0 stays unused, and with no nodes only
        ' that slot is left.
        ReDim Preserve UzlySkupin(Poc)
        VytvorSeznamMakrouzlu = True

' Reached on success as well, so Err.Number decides whether a message is shown. Messages are
' suppressed in automatic or DLL mode, and the function then returns False.
Err_Renamed:
        CursorDefault2Current()

        If Err.Number <> 0 Then
            If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then ShowErrorVBW("VytvorSeznamMakrouzlu", L_Interrupted & "when calculating yields of macronodes")
        End If
    End Function

    ''' <summary>
    ''' Same collection as VytvorSeznamMakrouzlu, but only for the one group named VybranaPredloha.
    ''' ZpracujSkupinu calls it once per report sheet. Poc starts at 0, so any earlier content of
    ''' UzlySkupin is overwritten from index 1 and then cut off by the final ReDim.
    ''' </summary>
    Function VytvorSeznamUzlu(ByVal VybranaPredloha As String, ByRef UzlySkupin() As String) As Boolean

        On Error GoTo Err_Renamed

        Dim Poc As Integer = 0
        Dim Ind2, pom As Integer

        Dim yielpos, NoOfNodesInYield As Integer
        Dim NodesInYieldByQTP() As String
        Dim NodesInYieldByID() As String

        ' ZaradString needs an existing array, so a missing one is created with only slot 0.
        If Not IsArrayOK(UzlySkupin) Then ReDim UzlySkupin(0)

        ' loop through all macronodes
        For pom = 0 To UBound(G_SelGroup)
            If G_SelGroup(pom) = True Then

                yielpos = GetVectorIdx(1, G_GroupName(pom + 1), BDT.Yield.ID)
                ' number of nodes belonging to yield
                NoOfNodesInYield = GetNYM(yielpos)
                ' all nodes belonging to yield
                YieldMembers(yielpos, NodesInYieldByQTP, NodesInYieldByID)

                If G_GroupName(pom + 1) = VybranaPredloha Then

                    If G_MultiRep = False Then
                        ' vypis pro predlohu vsechny uzly
                        For Ind2 = 1 To UBound(G_SelTemplates)
                            ZaradString(G_SelTemplates(Ind2), Poc, UzlySkupin)
                        Next Ind2
                        Exit For
                    End If

                    For Ind2 = 1 To NoOfNodesInYield
                        ZaradString(NodesInYieldByID(Ind2 - 1), Poc, UzlySkupin)
                    Next Ind2

                End If
            End If
        Next pom

        ReDim Preserve UzlySkupin(Poc)
        VytvorSeznamUzlu = True

Err_Renamed:
        CursorDefault2Current()

        If Err.Number <> 0 Then
            If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then ShowErrorVBW("VytvorSeznamUzlu", L_Interrupted & "when calculating yields of macronodes")
        End If
    End Function


    ''' <summary>
    ''' Inserts PridavanyString, upper-cased, into the sorted list PoleStr(1..PocetStringu). It
    ''' grows the array as needed and raises the count; a string that is already present is skipped.
    ''' </summary>
    Sub ZaradString(ByVal PridavanyString As String,
                    ByRef PocetStringu As Integer, ByRef PoleStr() As String)

        Dim Index1 As Integer
        Dim NovyIndex As Integer
        Dim MaxIndex As Integer

        ' The first entry goes straight to index 1 without a search, whatever older content the
        ' array holds.
        If PocetStringu = 0 Then
            PocetStringu = 1
            If UBound(PoleStr) < PocetStringu Then ReDim Preserve PoleStr(PocetStringu)
            PoleStr(PocetStringu) = UCase(PridavanyString)

        Else
            ' A negative result from SeekSort is taken as the insert position, negated; zero or a
            ' positive result means the string is already there and nothing changes. With the list
            ' A, C and "B" giving -2, C moves to index 3, B goes to index 2, and the count becomes
            ' 3.
            NovyIndex = SeekSort(1, PocetStringu, PoleStr, UCase(PridavanyString))
            If NovyIndex < 0 Then
                NovyIndex = -NovyIndex
                ' The array must reach at least index PocetStringu + 1 so that the shift loop can
                ' move the last entry up by one.
                MaxIndex = GetMaxInt(PocetStringu + 1, NovyIndex)
                If UBound(PoleStr) < MaxIndex Then ReDim Preserve PoleStr(MaxIndex)
                For Index1 = PocetStringu To NovyIndex Step -1
                    PoleStr(Index1 + 1) = PoleStr(Index1)
                Next Index1
                PoleStr(NovyIndex) = UCase(PridavanyString)
                PocetStringu = PocetStringu + 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Splits the streams whose EnS entry is 0 into inputs and outputs of the node group, both
    ''' 1-based with slot 0 empty. Streams inside the group and streams that do not touch the group
    ''' appear in neither list.
    ''' </summary>
    Function VytvorSeznamProudu(ByVal UzlySkupin() As String, ByRef Vstupy() As String,
                                ByRef Vystupy() As String) As Boolean
        Dim Ind, PV, PZ, Strm As Integer

        On Error GoTo Err_Renamed

        ReDim Vstupy(0)
        ReDim Vystupy(0)

        PV = 0
        PZ = 0
        With BDT
            For Strm = 1 To .Strm.n
                If .EnS(Strm) = 0 Then
                    Debug.Print(.Strm.ID(Strm))
                    Ind = ZaradProud(Strm, UzlySkupin)
                    Select Case Ind
                        Case 1 ' jde o vstup
                            PV = PV + 1
                            ReDim Preserve Vstupy(PV)
                            Vstupy(PV) = .Strm.ID(Strm)
                        Case 0
                            ' nepozaduje se v makrouzlu
                        Case -1 ' jde o vystup
                            PZ = PZ + 1
                            ReDim Preserve Vystupy(PZ)
                            Vystupy(PZ) = .Strm.ID(Strm)
                    End Select
                End If
            Next Strm
        End With

        VytvorSeznamProudu = True

Err_Renamed:
        CursorDefault2Current()

        If Err.Number <> 0 Then
            If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then ShowErrorVBW("VytvorSeznamProudu", L_Interrupted & "when calculating yields of macronodes")
        End If
    End Function

    ''' <summary>
    ''' Returns 1 when the stream ends at a group node and starts outside the group, -1 when it
    ''' starts at a group node and ends outside, and 0 otherwise. With the group {A, B}, X→A gives
    ''' 1, A→B gives 0 and B→Y gives -1.
    ''' </summary>
    Function ZaradProud(ByVal StrmPos As Integer, ByVal UzlySkupin() As String) As Integer

        Dim IndPom, Pocet As Integer
        Dim Ind1, Ind2 As Integer
        Dim Uzl, NStart, NKonec As String

        Pocet = UBound(UzlySkupin)
        ZaradProud = 0
        With BDT
            For IndPom = 1 To Pocet
                Uzl = Trim(UCase(UzlySkupin(IndPom)))
                NStart = Trim(UCase(.Node.ID(.SN1(StrmPos))))
                NKonec = Trim(UCase(.Node.ID(.SN2(StrmPos))))

                Ind1 = GetVectorIdx(1, NStart, UzlySkupin)
                Ind2 = GetVectorIdx(1, NKonec, UzlySkupin)
                ' A stream with both ends inside the group is internal and is never a yield input
                ' or output. GetVectorIdx searches from index 1, and a result above 0 means the ID
                ' was found.
                If Ind1 > 0 And Ind2 > 0 Then
                    ' jde o makroproud
                    ZaradProud = 0
                    Exit For
                ElseIf NKonec = Uzl Then
                    ' jde o vstup
                    ZaradProud = 1
                    Exit For
                ElseIf NStart = Uzl Then
                    ' jde o vystup
                    ZaradProud = -1
                    Exit For
                End If
            Next IndPom

        End With


    End Function


    ''' <summary>
    ''' Builds and writes one sheet per group name in PolePredloh(1..). For each group it computes
    ''' the input table, the output table and the difference row, and VytezkyDoExcelu collects each
    ''' sheet into per-group arrays at slot i - 1. In XML mode these arrays are saved together only
    ''' after the loop.
    ''' </summary>
    Function ZpracujSkupinu(ByVal PolePredloh() As String) As Boolean
        Dim i, UzlyPoc, pocet, pomI, pom As Integer
        Dim UzlySkupin() As String
        Dim VstupySkupin() As String
        Dim VystupySkupin() As String
        Dim prutoky(,) As String
        Dim prutokySP(,) As String
        Dim prutokyRozdil(,) As String
        Dim Jmeno As String
        Dim Indikator As String
        Dim vntYieldMacroNode As String

        On Error GoTo Err_Renamed

        ' The result arrays have pomI slots (0..pomI - 1), one for each group name. With no group
        ' names pom is -1, so the arrays are empty and the loop does not run.
        pomI = UBound(PolePredloh)
        pom = pomI - 1

        Dim VysledekVytezky(pom) As String
        Dim UzlyVytezku(pom) As String
        Dim VstupProudy(pom)() As String
        Dim IndexyProudu(pom)() As Integer
        Dim PlusHistoryInputsVytezek(pom)() As String
        Dim PlusHistoryOutputsVytezek(pom)() As String
        Dim VstuprutyProudu(pom)(,) As String
        Dim VystuprutyProudu(pom)(,) As String
        Dim RozdilyProudu(pom)(,) As String

        For i = 1 To pomI

            Indikator = PolePredloh(i)
            Jmeno = "Calculating yields for " & Indikator
            MessBar(G_CurForm, Jmeno, 4)

            If VytvorSeznamUzlu(Indikator, UzlySkupin) Then

                UzlyPoc = UBound(UzlySkupin)

                If VytvorSeznamProudu(UzlySkupin, VstupySkupin, VystupySkupin) Then

                    ZpracujProudy(VstupySkupin, prutoky)
                    ' Row 0 holds the totals; its column 0 gets a caption text instead of a stream
                    ' ID.
                    prutoky(0, 0) = Msg(2212, -1)

                    pocet = UBound(VystupySkupin)
                    ReDim prutokySP(pocet, 8)
                    ZpracujProudy(VystupySkupin, prutokySP)
                    prutokySP(0, 0) = Msg(2213, -1)

                    ' Recomputes the output shares against the input totals and creates the
                    ' single-row difference table.
                    RozdilProudu(prutoky, prutokySP, prutokyRozdil)

                    prutokyRozdil(0, 0) = Msg(447, -1)

                End If

                vntYieldMacroNode = GetYieldMacroNode(UzlySkupin)

                VytezkyDoExcelu(vntYieldMacroNode, Indikator, prutoky, prutokySP, prutokyRozdil, i - 1, VysledekVytezky,
                            UzlyVytezku, IndexyProudu, VstupProudy, PlusHistoryInputsVytezek, PlusHistoryOutputsVytezek,
                            VstuprutyProudu, VystuprutyProudu, RozdilyProudu)

            End If

        Next i

        Select Case IO.Path.GetExtension(G_Exc.NameXLS)
            Case ".XML"
                SaveYieldSheetsXML(VysledekVytezky, UzlyVytezku, IndexyProudu, VstupProudy, PlusHistoryInputsVytezek,
                        PlusHistoryOutputsVytezek, VstuprutyProudu, VystuprutyProudu, RozdilyProudu)
        End Select

        ZpracujSkupinu = True

Err_Renamed:
        CursorDefault2Current()

        If Err.Number <> 0 Then
            If Not TSK.AutoMode AndAlso Not TSK.DLLMode Then ShowErrorVBW("ZpracujSkupinu", L_Interrupted & "when saving Excel workbook.")
        End If
    End Function


    ''' <summary>
    ''' Divides two values given as text. If either operand equals 8.0E+29 or 9.0E+29, or the text
    ''' does not convert, the result is 9.0E+29. Division by zero gives Infinity or NaN for doubles
    ''' rather than an exception, and the last line maps those to 9.0E+29 too. Example: "50" / "200"
    ''' = 0.25, and "50" / "0" gives 9.0E+29.
    ''' </summary>
    Function Podil(ByVal Prvni As String, ByVal Druhe As String) As Double
        Dim Upr1, Upr2 As Double


        Try

            Upr1 = CDbl(Prvni)
            Upr2 = CDbl(Druhe)

            Select Case Upr2
                Case 9.0E+29
                    Podil = 9.0E+29
                Case 8.0E+29
                    Podil = 9.0E+29
                Case Else
                    Select Case Upr1
                        Case 9.0E+29
                            Podil = 9.0E+29
                        Case 8.0E+29
                            Podil = 9.0E+29
                        Case Else
                            Podil = Upr1 / Upr2
                    End Select
            End Select

        Catch
            Podil = 9.0E+29
        End Try

        If Double.IsInfinity(Podil) OrElse Double.IsNaN(Podil) Then Podil = 9.0E+29

    End Function


    ''' <summary>
    ''' Multiplies the way Podil divides: a marker operand or an infinite product gives 9.0E+29.
    ''' </summary>
    Function Nasobeni(ByVal Prvni As Double, ByVal Druhe As Double) As Double
        Dim Upr1, Upr2 As Double

        Nasobeni = 9.0E+29

        Try

            Upr1 = Prvni
            Upr2 = Druhe

            Select Case Upr2
                Case 9.0E+29
                    Nasobeni = 9.0E+29
                Case 8.0E+29
                    Nasobeni = 9.0E+29
                Case Else
                    Select Case Upr1
                        Case 9.0E+29
                            Nasobeni = 9.0E+29
                        Case 8.0E+29
                            Nasobeni = 9.0E+29
                        Case Else
                            Nasobeni = Upr1 * Upr2
                    End Select
            End Select

        Catch
            Nasobeni = 9.0E+29
        End Try

        If Double.IsInfinity(Nasobeni) Then Nasobeni = 9.0E+29

    End Function

    ''' <summary>
    ''' Adds two values where 8.0E+29 marks a missing value and counts as absent, so "8E+29" + "12"
    ''' = 12. A 9.0E+29 operand, a conversion failure or an infinite sum gives 9.0E+29, and two
    ''' absent values give 8.0E+29.
    ''' </summary>
    Function Pricteni(ByVal Prvni As String, ByVal Druhe As String) As Double
        Dim Upr1, Upr2 As Double

        Pricteni = 9.0E+29

        Try

            Upr1 = CDbl(Prvni)
            Upr2 = CDbl(Druhe)

            ' The first operand is checked first. When it is 8.0E+29, the second operand is
            ' returned unchanged, whatever it holds.
            Select Case Upr1
                Case 9.0E+29
                    Pricteni = 9.0E+29
                Case 8.0E+29
                    Pricteni = Upr2
                Case Else
                    Select Case Upr2
                        Case 9.0E+29
                            Pricteni = 9.0E+29
                        Case 8.0E+29
                            Pricteni = Upr1
                        Case Else
                            Pricteni = Upr1 + Upr2
                    End Select

            End Select
        Catch
            Pricteni = 9.0E+29
        End Try

        If Double.IsInfinity(Pricteni) Then Pricteni = 9.0E+29

    End Function

    ''' <summary>
    ''' Subtracts Druhe from Prvni with the same markers. An absent subtrahend returns Prvni, an
    ''' absent minuend returns -Druhe (for example "8E+29" − "30" = -30), and 9.0E+29 or a
    ''' conversion failure gives 9.0E+29. Because Druhe is checked first, a Druhe of 8.0E+29 returns
    ''' Prvni as it stands.
    ''' </summary>
    Function Odecteni(ByVal Prvni As String, ByVal Druhe As String) As Double
        Dim Upr1, Upr2 As Double

        Odecteni = 9.0E+29

        Try

            Upr1 = CDbl(Prvni)
            Upr2 = CDbl(Druhe)

            Select Case Upr2
                Case 9.0E+29
                    Odecteni = 9.0E+29
                Case 8.0E+29
                    Odecteni = Upr1
                Case Else
                    Select Case Upr1
                        Case 9.0E+29
                            Odecteni = 9.0E+29
                        Case 8.0E+29
                            Odecteni = -Upr2
                        Case Else
                            Odecteni = Upr1 - Upr2
                    End Select

            End Select

        Catch
            Odecteni = 9.0E+29
        End Try

        If Double.IsInfinity(Odecteni) Then Odecteni = 9.0E+29


    End Function

    ''' <summary>
    ''' Rounds num half away from zero. A negative Decim gives the number of decimal places, and
    ''' zero or a positive Decim rounds to that power of ten. A blank Decim, |Decim| &gt; 9 or num =
    ''' 0 return num unchanged.
    ''' </summary>
    Function RoundNum(num As Double, ByVal Decim As String) As Double
        Dim Poradi, Desetin As Integer
        Dim Vysledek As Double
        Dim Remain As Double
        Dim Dat As String
        Dim Sign As Integer
        Const BreakLimit As Double = 0.49

        On Error GoTo Err_Renamed

        If LTrim(RTrim(Decim)) = "" Then
            RoundNum = num
            Exit Function
        End If

        Sign = Math.Sign(num)

        Dat = LTrim(Str(num))

        ' Val reads the leading number of the text, so for example "2x" counts as 2.
        Desetin = Val(Decim)

        If Math.Abs(Desetin) > 9 Then
            RoundNum = num
            Exit Function
        End If

        If num = 0 Then
            RoundNum = num
            Exit Function
        End If

        Select Case Desetin
            Case Is < 0
                ' Poradi is the base-10 order of |num|, rounded to an Integer. With Decim = -2,
                ' num = 0.0001 gives Poradi -4, and -4 < -3, so the result is 0.
                Poradi = Math.Log(Math.Abs(num)) / Math.Log(10)
                If Poradi < Desetin - 1 Then
                    RoundNum = 0
                    Exit Function
                Else
                    ' Adding half a unit of the last kept digit and then truncating gives the
                    ' rounding. With Decim = -2: 3.14659 → 314.659 → 314 → 3.14.
                    Vysledek = num + (Sign * (5 * 10 ^ (Desetin - 1)))
                    Vysledek = Vysledek * 1.0 * 10 ^ Math.Abs(Desetin)
                    Vysledek = Fix(Vysledek)
                    Vysledek = Vysledek / (1.0 * 10 ^ Math.Abs(Desetin))
                End If

                Remain = num - Vysledek
                If Remain * 10 ^ (Math.Abs(Desetin)) >= BreakLimit And Sign > 0 Then
                    'jde o prekroceni vysledku na dalsi rad
                End If

                RoundNum = Vysledek

            Case Is >= 0
                Poradi = Math.Log(Math.Abs(num)) / Math.Log(10)
                If Poradi < Desetin - 1 Then
                    RoundNum = 0
                    Exit Function
                Else
                    ' With Decim = 2: 1234 + 50 = 1284 → 12.84 → 12 → 1200. The value 60 gives 110
                    ' → 1 → 100, and 40 gives 0.
                    Vysledek = num + (Sign * (5 * 10 ^ (Desetin - 1)))
                    Vysledek = Vysledek / (1.0 * 10 ^ Math.Abs(Desetin))
                    Vysledek = Fix(Vysledek)
                    Vysledek = Vysledek * 10 ^ Math.Abs(Desetin)
                End If

                Remain = num - Vysledek
                RoundNum = Vysledek
        End Select

Err_Renamed:
        ' On a runtime error the function returns whatever Vysledek held when the error happened.
        If Err.Number <> 0 Then RoundNum = Vysledek


    End Function


    ''' <summary>
    ''' Reads one history value of a stream into vntVal as text. vntVal is "N" when the stream type
    ''' or function code is not accepted, and the text of 8.0E+29 when the history has no value ("N"
    ''' or "*").
    ''' </summary>
    Sub ReadFromHistory(ByVal StrmID As String, ByVal Func As String, ByRef vntVal As String)

        Dim Func2, CurrSymb As String
        Dim Prom, RFRi As Integer
        Dim Res() As String

        Func2 = Func
        vntVal = "N"

        Prom = GetVarPos("S", StrmID, "")
        CurrSymb = GetStrmSymbol(Prom)

        ' The lookup always uses slot 1 of the shared RFR array, which RunYields resets. A nested
        ' call overwrites it, which is harmless because the first result is already in vntVal.
        RFRi = 1

        ReDim RFR(RFRi)
        RFR(RFRi).Initialize()

        With RFR(RFRi)
            .Txt = StrmID
            ' Only VarTP.MF and VarTP.M streams are read. For any other type the routine beeps and
            ' leaves vntVal as "N".
            Select Case CurrSymb
                Case VarTP.MF, VarTP.M ' VarMol

                Case Else
                    ErrBeep()
                    Exit Sub
            End Select
            .From = CurrSymb

            Select Case Func
                Case "RDS", "RPS", "RDSV", "RPSV", "RSO", "RSOV", "RSC1", "RSC1V", "RSC", "RSCV"

                    Select Case Func
                        Case "RDS", "RPS"
                            ' For a VarTP.M stream the requested function is replaced by RSC or
                            ' RSCV, which needs a second read and a subtraction further below.
                            If CurrSymb = VarTP.M Then Func = "RSC"

                        Case "RDSV", "RPSV"
                            If CurrSymb = VarTP.M Then Func = "RSCV"

                        Case "RSO", "RSOV"
                        Case "RSC1", "RSC1V"
                        Case "RSC", "RSCV"

                    End Select

                Case Else
                    ErrBeep()
                    Exit Sub
            End Select
            .FN = Func
            .Type = "R"
            .No = 1
            .tag = WRK.Path
            .Mater = WRK.JustName
            .Into = ""
            .Dbl = 0
            .str = ""
            .Count = 0
            .Times = 1
            .Attr = "E"
            .Cell = 1 ' r
        End With

        ReDim InUse.R(1, RFRi)
        List_R(RFRi, RFR(RFRi).No, RFR(RFRi).FN, RFR(RFRi).tag, RFR(RFRi).Mater, RFR(RFRi).Txt)
        Res = GetRecValues(RFR(RFRi), "")
        If Res Is Nothing OrElse Res.Length = 0 Then ReDim Res(0)
        ProcessRecValues2(RFR(RFRi), Res, RFR(RFRi).Type, vntVal)

        ' Missing history is turned into the marker 8.0E+29 as text. Pricteni treats that marker
        ' as an absent summand.
        If vntVal = "N" Or vntVal = "*" Then vntVal = CDbl(8.0E+29).ToString : GoTo Err_Renamed

        ' Only RSC and RSCV go on to a second read: RSC1 or RSC1V when the original request
        ' started with "RD", otherwise RSO or RSOV. Those codes end at Case Else in the nested
        ' call, so the recursion is one level deep. Example: an RSC value of 120 and an RSC1 value
        ' of 20 give 100.
        Select Case Func
            Case "RSC"
                Func = "RSO"
                If Func2 Like "RD*" Then Func = "RSC1"
            Case "RSCV"
                Func = "RSOV"
                If Func2 Like "RD*" Then Func = "RSC1V"
            Case Else
                Exit Sub
        End Select

        Dim vntPlusVal As String
        ReadFromHistory(StrmID, Func, vntPlusVal)
        ' When the second value is missing, the first value is kept as it is.
        If vntPlusVal = "N" Or vntPlusVal = "*" Or vntPlusVal = CDbl(8.0E+29).ToString Then Exit Sub

        vntVal = (CDbl(vntVal) - CDbl(vntPlusVal)).ToString

Err_Renamed:


    End Sub

    Sub ZpracujProudy(ByVal Proudy() As String, ByRef vntPrutoky(,) As String)


        Dim I, Cnt, ix As Integer
        Dim Val As String
        Dim Vysledek As Double


        Cnt = UBound(Proudy)
        ReDim vntPrutoky(Cnt, 8)

        ' Without streams, only the totals row is set, to "0" in every value column, and no
        ' history is read.
        If Cnt = 0 Then
            For ix = 1 To UBound(vntPrutoky, 2)
                vntPrutoky(0, ix) = "0"
            Next ix

            Exit Sub
        End If

        For I = 1 To Cnt
            'Proud
            vntPrutoky(I, 0) = Proudy(I)

            ' The daily calculation reads all four quantities; the monthly one reads only the
            ' increments in columns 5 and 7. G_PlusMeasuredData gates the mass columns 1 and 5 in
            ' both modes.
            If G_PlusClosingDay Then ' Denni vypocet g_dnymer = true
                If G_PlusMeasuredData Then

                    ReadFromHistory(Proudy(I), "RDS", Val) ' Hmotnostni prutok
                    vntPrutoky(I, 1) = Val

                    ReadFromHistory(Proudy(I), "RPS", Val) ' Prirustek hmotnostniho prutoku
                    vntPrutoky(I, 5) = Val

                End If

                ReadFromHistory(Proudy(I), "RDSV", Val) ' Objemovy hmotnostni prutok
                vntPrutoky(I, 3) = Val

                ReadFromHistory(Proudy(I), "RPSV", Val) ' Prirustek objemoveho hmotnostniho prutoku
                vntPrutoky(I, 7) = Val

            Else '----------------------------------------------------------------------------------------------------------
                ' Mesicni vypocet g_dnymer=false 

                If G_PlusMeasuredData Then
                    ReadFromHistory(Proudy(I), "RPS", Val) ' Prirustek hmotnostniho prutoku
                    vntPrutoky(I, 5) = Val
                End If

                ReadFromHistory(Proudy(I), "RPSV", Val) ' Prirustek objemoveho hmotnostniho prutoku
                vntPrutoky(I, 7) = Val

            End If
        Next I

        ' Row 0 starts as a copy of row 1, and the next loop adds rows 2..Cnt through Pricteni, so
        ' missing values are skipped instead of spoiling the sum.
        For ix = 1 To UBound(vntPrutoky, 2)
            vntPrutoky(0, ix) = vntPrutoky(1, ix)
        Next ix

        For I = 2 To Cnt

            If G_PlusClosingDay Then ' Denni vypocet g_dnymer = true


                If G_PlusMeasuredData Then
                    ' Suma hmotnostniho prutoku
                    vntPrutoky(0, 1) = Pricteni(vntPrutoky(0, 1), vntPrutoky(I, 1)).ToString

                    ' Suma prirustku hmotnostniho prutoku
                    vntPrutoky(0, 5) = Pricteni(vntPrutoky(0, 5), vntPrutoky(I, 5)).ToString
                End If

                ' Suma objemoveho hmotnostniho prutoku
                vntPrutoky(0, 3) = Pricteni(vntPrutoky(0, 3), vntPrutoky(I, 3)).ToString

                ' Suma prirustku objemoveho hmotnostniho prutoku
                vntPrutoky(0, 7) = Pricteni(vntPrutoky(0, 7), vntPrutoky(I, 7)).ToString

            Else '----------------------------------------------------------------------------------------------------------
                ' Mesicni vypocet g_dnymer=false 


                If G_PlusMeasuredData Then
                    ' Suma prirustku hmotnostniho prutoku
                    vntPrutoky(0, 5) = Pricteni(vntPrutoky(0, 5), vntPrutoky(I, 5)).ToString
                End If

                ' Suma prirustku objemoveho hmotnostniho prutoku
                vntPrutoky(0, 7) = Pricteni(vntPrutoky(0, 7), vntPrutoky(I, 7)).ToString

            End If
        Next I


        ' Starting at row 0 also gives the totals row its share, which is 100 whenever the total
        ' is non-zero and valid. Example: inputs of 30 and 70 make a total of 100 and shares of 30
        ' and 70.
        For I = 0 To Cnt

            If G_PlusClosingDay Then ' Denni vypocet g_dnymer = true

                If G_PlusMeasuredData Then
                    ' Podil hmotnostniho prutoku
                    vntPrutoky(I, 2) = CDbl(8.0E+29).ToString
                    ' Podil prirustku hmotnostniho prutoku
                    vntPrutoky(I, 6) = CDbl(8.0E+29).ToString

                    ' In daily mode a zero total leaves the share at the marker 8.0E+29. The
                    ' monthly branch divides without this check, and there Podil returns 9.0E+29
                    ' for a zero total.
                    If CDbl(vntPrutoky(0, 1)) <> 0 Then
                        Vysledek = Nasobeni(Podil(vntPrutoky(I, 1), vntPrutoky(0, 1)), 100)
                        vntPrutoky(I, 2) = Vysledek.ToString
                        If IsValNonmeasured(Vysledek) = True Then vntPrutoky(I, 2) = "N"
                    End If

                    ' Podil prirustku hmotnostniho prutoku

                    If CDbl(vntPrutoky(0, 5)) <> 0 Then
                        Vysledek = Nasobeni(Podil(vntPrutoky(I, 5), vntPrutoky(0, 5)), 100)
                        vntPrutoky(I, 6) = Vysledek.ToString
                        If IsValNonmeasured(Vysledek) = True Then vntPrutoky(I, 6) = "N"
                    End If

                End If

                ' Podil objemoveho hmotnostniho prutoku
                vntPrutoky(I, 4) = CDbl(8.0E+29).ToString
                ' Podil prirustku objemoveho hmotnostniho prutoku
                vntPrutoky(I, 8) = CDbl(8.0E+29).ToString

                If CDbl(vntPrutoky(0, 3)) <> 0 Then
                    Vysledek = Nasobeni(Podil(vntPrutoky(I, 3), vntPrutoky(0, 3)), 100)
                    vntPrutoky(I, 4) = Vysledek.ToString
                    If IsValNonmeasured(Vysledek) = True Then vntPrutoky(I, 4) = "N"
                End If

                If CDbl(vntPrutoky(0, 7)) <> 0 Then
                    Vysledek = Nasobeni(Podil(vntPrutoky(I, 7), vntPrutoky(0, 7)), 100)
                    vntPrutoky(I, 8) = Vysledek.ToString
                    If IsValNonmeasured(Vysledek) = True Then vntPrutoky(I, 8) = "N"
                End If


            Else '----------------------------------------------------------------------------------------------------------
                ' Mesicni vypocet g_dnymer=false 

                If G_PlusMeasuredData Then

                    ' Podil prirustku hmotnostniho prutoku

                    Vysledek = Nasobeni(Podil(vntPrutoky(I, 5), vntPrutoky(0, 5)), 100)
                    vntPrutoky(I, 6) = Vysledek.ToString
                    If IsValNonmeasured(Vysledek) = True Then vntPrutoky(I, 6) = "N"
                End If

                ' Podil prirustku objemoveho hmotnostniho prutoku

                Vysledek = Nasobeni(Podil(vntPrutoky(I, 7), vntPrutoky(0, 7)), 100)
                vntPrutoky(I, 8) = Vysledek.ToString
                If IsValNonmeasured(Vysledek) = True Then vntPrutoky(I, 8) = "N"

            End If
        Next I

    End Sub

    ''' <summary>
    ''' Turns the output shares in aOut into percentages of the input totals in aInp row 0,
    ''' overwriting the shares that ZpracujProudy computed against the output total. It also builds
    ''' aDif as a single row of input total minus output total for each value and share column.
    ''' </summary>
    Sub RozdilProudu(ByRef aInp(,) As String, ByRef aOut(,) As String, ByRef aDif(,) As String)
        Dim i, valInp, valOut As Integer

        ReDim aDif(0, UBound(aInp, 2))

        valInp = UBound(aInp, 1)
        valOut = UBound(aOut, 1)

        For i = 0 To valOut

            If G_PlusClosingDay Then ' Denni vypocet g_dnymer = true

                If G_PlusMeasuredData Then
                    ' Podil hmotnostniho prutoku
                    aOut(i, 2) = CDbl(8.0E+29).ToString
                    ' Podil prirustku hmotnostniho prutoku
                    aOut(i, 6) = CDbl(8.0E+29).ToString

                    ' Example: an input total of 100 with outputs of 60 and 30 gives output shares
                    ' of 60 and 30 and an output total share of 90.
                    If CDbl(aInp(0, 1)) <> 0 Then aOut(i, 2) = Nasobeni(Podil(aOut(i, 1), aInp(0, 1)), 100).ToString
                    If CDbl(aInp(0, 5)) <> 0 Then aOut(i, 6) = Nasobeni(Podil(aOut(i, 5), aInp(0, 5)), 100).ToString
                End If

                ' Podil objemoveho hmotnostniho prutoku
                aOut(i, 4) = CDbl(8.0E+29).ToString
                ' Podil prirustku objemoveho hmotnostniho prutoku
                aOut(i, 8) = CDbl(8.0E+29).ToString

                If CDbl(aInp(0, 3)) <> 0 Then aOut(i, 4) = Nasobeni(Podil(aOut(i, 3), aInp(0, 3)), 100).ToString
                If CDbl(aInp(0, 7)) <> 0 Then aOut(i, 8) = Nasobeni(Podil(aOut(i, 7), aInp(0, 7)), 100).ToString

            Else '----------------------------------------------------------------------------------------------------------
                ' Mesicni vypocet g_dnymer=false 

                If G_PlusMeasuredData Then
                    ' Podil prirustku hmotnostniho prutoku
                    aOut(i, 6) = CDbl(8.0E+29).ToString
                    If CDbl(aInp(0, 5)) <> 0 Then aOut(i, 6) = Nasobeni(Podil(aOut(i, 5), aInp(0, 5)), 100).ToString
                End If

                ' Podil prirustku objemoveho hmotnostniho prutoku
                aOut(i, 8) = CDbl(8.0E+29).ToString
                If CDbl(aInp(0, 7)) <> 0 Then aOut(i, 8) = Nasobeni(Podil(aOut(i, 7), aInp(0, 7)), 100).ToString

            End If
        Next i

        ' In that example the difference row gets 100 − 90 = 10 for the value and, because the
        ' input totals row holds a share of 100, also 10 for the share.
        If G_PlusClosingDay Then ' Denni vypocet g_dnymer = true

            If G_PlusMeasuredData Then
                ' Rozdil hmotnostniho prutoku
                aDif(0, 1) = Odecteni(aInp(0, 1), aOut(0, 1)).ToString
                ' Rozdil podilu hmotnostniho prutoku
                aDif(0, 2) = Odecteni(aInp(0, 2), aOut(0, 2)).ToString

                ' Rozdil prirustku hmotnostniho prutoku
                aDif(0, 5) = Odecteni(aInp(0, 5), aOut(0, 5)).ToString
                ' Rozdil podilu prirustku hmotnostniho prutoku
                aDif(0, 6) = Odecteni(aInp(0, 6), aOut(0, 6)).ToString
            End If

            ' Rozdil objemoveho hmotnostniho prutoku
            aDif(0, 3) = Odecteni(aInp(0, 3), aOut(0, 3)).ToString
            ' Rozdil podilu objemoveho hmotnostniho prutoku
            aDif(0, 4) = Odecteni(aInp(0, 4), aOut(0, 4)).ToString

            ' Rozdil prirustku objemoveho hmotnostniho prutoku
            aDif(0, 7) = Odecteni(aInp(0, 7), aOut(0, 7)).ToString
            ' Rozdil podilu prirustku objemoveho hmotnostniho prutoku
            aDif(0, 8) = Odecteni(aInp(0, 8), aOut(0, 8)).ToString

        Else '----------------------------------------------------------------------------------------------------------
            ' Mesicni vypocet g_dnymer=false 

            If G_PlusMeasuredData Then
                ' Rozdil prirustku hmotnostniho prutoku
                aDif(0, 5) = Odecteni(aInp(0, 5), aOut(0, 5)).ToString
                ' Rozdil podilu prirustku hmotnostniho prutoku
                aDif(0, 6) = Odecteni(aInp(0, 6), aOut(0, 6)).ToString
            End If

            ' Rozdil prirustku objemoveho hmotnostniho prutoku
            aDif(0, 7) = Odecteni(aInp(0, 7), aOut(0, 7)).ToString
            ' Rozdil podilu prirustku objemoveho hmotnostniho prutoku
            aDif(0, 8) = Odecteni(aInp(0, 8), aOut(0, 8)).ToString

        End If

    End Sub

    ''' <summary>
    ''' Joins Uzly(1..n), so A and B give "[ A, B ]". With no nodes the brackets are empty.
    ''' </summary>
    Function GetYieldMacroNode(Uzly() As String) As String
        Dim Txt As String
        Dim ind, Cnt As Integer

        If UBound(Uzly) >= 1 Then Txt = Uzly(1)
        Cnt = UBound(Uzly)
        For ind = 2 To Cnt
            Txt = Txt & ", " & Uzly(ind)
        Next ind
        GetYieldMacroNode = "[ " & Txt & " ]"
    End Function

    ''' <summary>
    ''' Fills the combo box with a placeholder entry from message 564, followed by all yield IDs in
    ''' the order SortVector gives. Ind(i) is the position of the i-th yield in that order.
    ''' </summary>
    Sub FillYield(ByRef Obj As ComboBox)
        Dim i, VectPos As Integer
        Dim Ind() As Integer

        SortVector(1, BDT.Yield.ID, Ind)

        Obj.Items.Clear()
        Obj.Items.Add("<" & Msg(564, -1) & ">")

        For i = 1 To BDT.Yield.n
            VectPos = Ind(i)
            Obj.Items.Add(BDT.Yield.ID(VectPos))
        Next i
    End Sub

    ''' <summary>
    ''' The same filling as FillYield, for a ListBox.
    ''' </summary>
    Sub FillYield2(ByVal Obj As ListBox)
        Dim i, VectPos As Integer
        Dim Ind() As Integer

        SortVector(1, BDT.Yield.ID, Ind)

        Obj.Items.Clear()
        Obj.Items.Add("<" & Msg(564, -1) & ">")

        For i = 1 To BDT.Yield.n
            VectPos = Ind(i)
            Obj.Items.Add(BDT.Yield.ID(VectPos))
        Next i
    End Sub

    ''' <summary>
    ''' Shows the member nodes of one yield. Obj.Tag holds the yield position only while the list is
    ''' filled, and an empty string otherwise.
    ''' </summary>
    Sub FillYieldMembers(ByVal Obj As ListBox, ByVal YieldPos As Integer)
        Dim Members() As String
        Dim UserIDs() As String
        Dim IDs() As String


        Obj.Items.Clear()
        Obj.Tag = ""
        YieldMembers(YieldPos, Members, UserIDs)

        ' With no members, YieldMembers leaves a single unset element, which VB's string
        ' comparison treats as equal to "".
        If Members(0) = "" Then Exit Sub

        ReDim IDs(UBound(Members))
        FillInList2(Obj, IDs, 1, UserIDs)
        Obj.Tag = Trim(YieldPos.ToString)

    End Sub

    ''' <summary>
    ''' Returns the members of a yield as two parallel 0-based arrays. VectQTP gets column 0 of
    ''' Memb, and VectQID gets the node ID at the position stored in column 1. With no members both
    ''' arrays keep only slot 0.
    ''' </summary>
    Sub YieldMembers(ByVal YieldPos As Integer, ByRef VectQTP() As String,
                    ByRef VectQID() As String)
        Dim i, NoOfNodesInYield As Integer
        Dim PosI, NodePos As Integer
        Dim QTPI As String

        ReDim VectQTP(0)
        ReDim VectQID(0)

        NoOfNodesInYield = GetNYM(YieldPos)

        If NoOfNodesInYield = 0 Then Exit Sub

        ReDim VectQTP(NoOfNodesInYield - 1)
        ReDim VectQID(NoOfNodesInYield - 1)
        For i = 1 To NoOfNodesInYield
            QTPI = BDT.Yield.Memb(YieldPos, i, 0)
            PosI = i - 1
            VectQTP(PosI) = QTPI
            ' Column 1 stores the node position as text, and Val turns it into the index into
            ' BDT.Node.ID.
            NodePos = Val(BDT.Yield.Memb(YieldPos, i, 1))
            VectQID(PosI) = BDT.Node.ID(NodePos)
        Next i

    End Sub

    ''' <summary>
    ''' Balance steps in minutes (BDT.BalStep): an hour, or a whole day.
    ''' </summary>
    Public Enum eBalStep
        BalLat = 60
        BalDay = 1440
    End Enum

    ''' <summary>
    ''' Exchanges two members of a yield, all three columns of Memb.
    ''' </summary>
    Public Sub SwapYieldMembers(ByVal YieldPos As Integer, ByVal MembPos1 As Integer, ByVal MembPos2 As Integer)
        Dim k As Integer, Tmp As String
        For k = 0 To 2
            Tmp = BDT.Yield.Memb(YieldPos, MembPos1, k)
            BDT.Yield.Memb(YieldPos, MembPos1, k) = BDT.Yield.Memb(YieldPos, MembPos2, k)
            BDT.Yield.Memb(YieldPos, MembPos2, k) = Tmp
        Next k
    End Sub

End Module
End Namespace
