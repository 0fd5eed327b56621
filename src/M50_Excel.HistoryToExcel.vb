' Exports stored history values to Excel worksheets. HistToExcel2 walks every exported variable
' type, and HistToExcel3 walks the members of one group. For each variable, ReadForExcel fills the
' shared EX structure. HistToExcel4 then turns EX.ArrM or EX.ArrR into header-plus-rows tables
' with statistics rows, appending them to aaVarArr and aaTotArr. HistToExcel5 consumes aaVarArr
' and fills the next slots of the sheet arrays, advancing the sheet counter. The order
' ReadForExcel, HistToExcel4, HistToExcel5 must hold for each variable, and PreserveExcelArrays
' and SaveExcelSheets run only once the counter shows at least one sheet.
Option Strict Off
Option Explicit On

Imports System.Math

Namespace Torlafen.Net
Partial Module M50_Excel

#Region "EXCEL EXPORT: History variables (see TASK_ELE in alphabetical order)"

    ''' <summary>
    ''' Exports all variable types between DTM1 and DTM2. Each type is read into EX once. The sheet
    ''' kinds chosen by HST.ExpIdx are then exported, unless a case clears its flag or already
    ''' exported inside a per-item loop.
    ''' </summary>
    Public Sub HistToExcel2(ByVal DTM1 As Date, ByVal DTM2 As Date, ByRef aaTotArr()(,) As String, ByRef aaVarArr()(,) As String)

        Dim nSht As Integer
        Dim lp, i1, i2, i3, ity As Integer
        Dim bMol, bReq As Boolean
        Dim SheetM, SheetR As String
        ' Indices run downward, so ity (i2 + 1) goes from 15 to 1. Sheets are appended in call
        ' order, so sheet order follows this array.
        Dim vGP() As Integer = {14, 13, 12, 11, 10, 9, 8, 7, 6, 5, 4, 3, 2, 1, 0}

        ' Sheet capacity counts the fixed types plus the component and reaction sheets, times 4.
        ' The component and reaction loops add one sheet
        ' per component or reaction and value kind, beyond the fixed types.
        Dim nMaxSht As Integer = (UBound(vGP) + 2 * BDT.C.n + BDT.Reac.n) * 4
        Dim vTitle() As String = Nothing, vSheet() As String = Nothing
        Dim aaFrm()() As String = Nothing, aaCol()() As String = Nothing
        Dim aaArr2D()(,) As String = Nothing

        StartExcelArrays(nMaxSht, vTitle, vSheet, aaCol, aaFrm, aaArr2D)
        ' -1 means no sheet yet. HistToExcel5 increments before writing, so the first sheet lands
        ' in slot 0.
        nSht = -1

        ' Any runtime error jumps to ErrExit. That still saves the sheets completed so far, and
        ' sFunc names the type that failed.
        On Error GoTo ErrExit
        Dim sFunc As String = "Start"

        SheetM = Msg(194, -1)
        SheetR = Msg(195, -1)

        'Init of EX structure
        EX = CloneObj(EX_Init)

        For i1 = 0 To UBound(vGP)
            i2 = vGP(i1)
            ity = i2 + 1

            sFunc = Trim(Str(ity))
            ' Cleared per type, so HistToExcel5's IsArrayOK check finds nothing until HistToExcel4
            ' has built tables for this type.
            aaVarArr = Nothing

            ' Type 12 (i2 = 11) is never exported here. HistToExcel3 reuses that index for group
            ' sheets.
            If ity <> 12 Then

                ' ExpIdx 0 exports only the mol sheet kind, 1 only the req kind, and 2 both; other
                ' values export neither. The flags are recomputed each type because several cases
                ' clear them.
                bMol = (HST.ExpIdx = 0 Or HST.ExpIdx = 2)
                bReq = (HST.ExpIdx = 1 Or HST.ExpIdx = 2)

                'Variable name and sheet names. Only once
                VariableList(i2, EX.ID, EX.Nm, True)
                NameExportSheets(i2, EX.TabM, EX.TabR)
                ExportInfo(i2, EX.NmQ, EX.Ut)

                'Redim init 0 to MaxIdx
                DimExcArrays(0, GetMaxIdx(i2), EX)

                Select Case ity

                    'For variables not taken into account previously:
                    Case 1
                        'Flows
                        ReadForExcel(DTM1, DTM2, "MF", 0, 0, HST.QLimit, EX)

                    ' Each component gets its own sheets with suffix "_" & lp, from the last
                    ' component down to the first. With one component or fewer, the branch reads
                    ' nothing.
                    Case 2
                        'Conc. components
                        If BDT.C.n > 1 Then
                            For lp = BDT.C.n To 1 Step -1
                                'Redim init 0 to MaxIdx
                                DimExcArrays(0, GetMaxIdx(i2), EX)
                                i3 = lp
                                EX.NmC = BDT.C.ID(i3)
                                'Data to export arrays
                                ReadForExcel(DTM1, DTM2, "C", 0, i3, HST.QLimit, EX)
                                If bReq Then
                                    HistToExcel4(EX.TabR & "_" & lp, SheetR, aaTotArr, aaVarArr)
                                    HistToExcel5(nSht, EX.TabR & "_" & lp, EX.NmQ, SheetR, Msg(126, -1) & " " & UCase(EX.NmC), aaVarArr, vTitle, vSheet, aaCol, aaFrm, aaArr2D)
                                End If
                                If bMol Then
                                    HistToExcel4(EX.TabM & "_" & lp, SheetM, aaTotArr, aaVarArr)
                                    HistToExcel5(nSht, EX.TabM & "_" & lp, EX.NmQ, SheetM, Msg(126, -1) & " " & UCase(EX.NmC), aaVarArr, vTitle, vSheet, aaCol, aaFrm, aaArr2D)
                                End If
                            Next lp
                        End If
                        ' Cleared so the shared export after the Select does not write the last
                        ' component's EX a second time.
                        bMol = False
                        bReq = False

                    Case 3
                        'Enthalpy flows
                        ReadForExcel(DTM1, DTM2, "HF", 0, 0, HST.QLimit, EX)

                    Case 4
                        'Temperature
                        ReadForExcel(DTM1, DTM2, "T", 0, 0, HST.QLimit, EX)

                    Case 5
                        'Pressures
                        ReadForExcel(DTM1, DTM2, "P", 0, 0, HST.QLimit, EX)

                    Case 6
                        'Molar fractions
                        ReadForExcel(DTM1, DTM2, "X", 0, 0, HST.QLimit, EX)

                    Case 7
                        'Activity coefficient
                        ReadForExcel(DTM1, DTM2, "EPS", 0, 0, HST.QLimit, EX)

                    Case 8
                        'Volumes
                        ReadForExcel(DTM1, DTM2, "V", 0, 0, HST.QLimit, EX)

                    Case 9
                        'Heat Tr. Coeffic.
                        ReadForExcel(DTM1, DTM2, "HTC", 0, 0, HST.QLimit, EX)
                        ' Types 9, 10 and 11 export only the req sheet kind.
                        bMol = False

                    Case 10
                        'Heats
                        ReadForExcel(DTM1, DTM2, "Q", 0, 0, HST.QLimit, EX)
                        bMol = False

                    Case 11
                        'QMIN
                        UseQminNames(EX.ID, EX.Nm, True)
                        ReadForExcel(DTM1, DTM2, "QMIN", 0, 0, HST.QLimit, EX)
                        bMol = False

                        ' Starts at 1, so slot 0 of EX.Nm keeps its value. The names filled by
                        ' UseQminNames are replaced after reading.
                        For lp = 1 To UBound(EX.Nm)
                            'Set free input name
                            i3 = GetQminIdx(EX.Nm(lp))
                            EX.Nm(lp) = GetQminDesc(i3)
                        Next lp

                    Case 13
                        'Mass mean diameters
                        ReadForExcel(DTM1, DTM2, "M", 0, 0, HST.QLimit, EX)

                    Case 14
                        'Reactionns
                        If BDT.Reac.n > 1 Then
                            ' Reactions are sized by BDT.RNode.n instead of GetMaxIdx, and only
                            ' the req kind is exported; bMol is ignored here.
                            For lp = BDT.Reac.n To 1 Step -1
                                'Redim init 0 to MaxIdx
                                DimExcArrays(0, BDT.RNode.n, EX)
                                i3 = lp
                                EX.NmC = BDT.Reac.ID(i3)
                                'Data to export arrays
                                ReadForExcel(DTM1, DTM2, "RE", 0, i3, HST.QLimit, EX)
                                If bReq Then
                                    HistToExcel4(EX.TabR & "_" & lp, SheetR, aaTotArr, aaVarArr)
                                    HistToExcel5(nSht, EX.TabR & "_" & lp, EX.NmQ, SheetR, Msg(105, -1) & " " & UCase(EX.NmC), aaVarArr, vTitle, vSheet, aaCol, aaFrm, aaArr2D)
                                End If
                            Next lp
                        End If
                        bMol = False
                        bReq = False

                    ' Two passes. The first read (last argument 1) is exported right away. After
                    ' reinitialising EX, the second read (argument 2) gets unit "[%]" and
                    ' "%"-prefixed tab names, and the shared block below writes it under those
                    ' distinct names.
                    Case 15
                        'import/export
                        If BDT.Node.n > 0 Then
                            ReadForExcel(DTM1, DTM2, VarTP.IMB, 0, 1, HST.QLimit, EX)
                            If bReq Then
                                HistToExcel4(EX.TabR, SheetR, aaTotArr, aaVarArr)
                                HistToExcel5(nSht, EX.TabR, EX.NmQ, SheetR, "", aaVarArr, vTitle, vSheet, aaCol, aaFrm, aaArr2D)
                            End If
                            If bMol Then
                                HistToExcel4(EX.TabM, SheetM, aaTotArr, aaVarArr)
                                HistToExcel5(nSht, EX.TabM, EX.NmQ, SheetM, "", aaVarArr, vTitle, vSheet, aaCol, aaFrm, aaArr2D)
                            End If
                            'Reinit
                            DimExcArrays(0, GetMaxIdx(i2), EX)
                            EX.Ut = "[%]"
                            ReadForExcel(DTM1, DTM2, VarTP.IMB, 0, 2, HST.QLimit, EX)
                            EX.TabM = "%" & EX.TabM
                            EX.TabR = "%" & EX.TabR
                        End If

                End Select

                ' Shared export for every type whose flags the Select left set.
                If bReq Then
                    HistToExcel4(EX.TabR, SheetR, aaTotArr, aaVarArr)
                    HistToExcel5(nSht, EX.TabR, EX.NmQ, SheetR, "", aaVarArr, vTitle, vSheet, aaCol, aaFrm, aaArr2D)
                End If
                If bMol Then
                    HistToExcel4(EX.TabM, SheetM, aaTotArr, aaVarArr)
                    HistToExcel5(nSht, EX.TabM, EX.NmQ, SheetM, "", aaVarArr, vTitle, vSheet, aaCol, aaFrm, aaArr2D)
                End If

            End If
        Next

        '---------
ErrExit:
        ' Err.Number is non-zero only when control arrived by the error jump; normal completion
        ' falls through with 0.
        If Err.Number <> 0 Then
            ShowDebug("HistToExcel2_" & sFunc, Err.Description)
        End If

        ' No sheet was produced, so nothing is saved.
        If nSht < 0 Then
            Exit Sub
        End If

        PreserveExcelArrays(nSht, vTitle, vSheet, aaCol, aaFrm, aaArr2D)
        PrepareExcelPath("PRINT")
        SaveExcelSheets(Nothing, vTitle, vSheet, aaCol, aaFrm, aaArr2D, 7)

    End Sub

    ''' <summary>
    ''' Exports all members of group GroupPos as one table. EX.Nm and EX.UtG are indexed by member
    ''' position + 1.
    ''' </summary>
    Public Sub HistToExcel3(ByVal GroupPos As Integer, ByVal InitDate As Date, ByVal LastDate As Date, _
                            ByRef aaTotArr()(,) As String, ByRef aaVarArr()(,) As String)

        Dim bMF, bReq As Boolean
        Dim nSht As Integer
        Dim SheetM, SheetR As String

        Dim nMaxSht, NVar, i2 As Integer
        Dim vTitle() As String = Nothing, vSheet() As String = Nothing
        Dim aaFrm()() As String = Nothing, aaCol()() As String = Nothing
        Dim aaArr2D()(,) As String = Nothing

        Dim vQTP() As String = {}, vQID() As String = {}
        Dim Symb As String
        Dim P1, P2 As Integer

        Dim lpTheVar1, lpTheVar2, lpTheVar4 As Integer

        GroupMembers(GroupPos, vQTP, vQID)
        ' An empty group produces no file.
        If vQTP(0) = "" Then Exit Sub

        SheetM = Msg(194, -1)
        SheetR = Msg(195, -1)

        ' Index 11 is the type HistToExcel2 skips, so group exports reuse its sheet names and
        ' info.
        NameExportSheets(11, EX.TabM, EX.TabR)
        ExportInfo(11, EX.NmQ, EX.Ut)

        DimExcArrays(0, UBound(vQTP) + 1, EX)

        'Sheet title
        EX.NmQ = BDT.Group.ID(HST.GrpIdx)

        'Max space for vars. used in human and python names
        NVar = GetMax(New Integer() {BDT.Strm.n, BDT.C.n, _
                                     BDT.T.n, BDT.P.n, BDT.X.n, _
                                     BDT.Eps.n, BDT.A.n, BDT.Exch.n})
        ' The arrays must fit both positions returned by GetVarPos and member slots. For example,
        ' 3 members with a largest count of 20 gives NVar 20 and arrays 0 to 20.
        NVar = GetMax(New Integer() {NVar, UBound(vQTP) + 1})

        ReDim EX.ID(NVar)
        ReDim EX.Nm(NVar)
        ReDim EX.UtG(NVar)

        bMF = (HST.ExpIdx = 0 Or HST.ExpIdx = 2)
        bReq = (HST.ExpIdx = 1 Or HST.ExpIdx = 2)

        nMaxSht = NVar * 4 'VarTP
        StartExcelArrays(nMaxSht, vTitle, vSheet, aaCol, aaFrm, aaArr2D)

        'Initialization of array for sheets and numbers
        nSht = -1

        For i2 = 0 To UBound(vQTP)
            ' Any type containing "C" takes this branch. Its vQID holds the component name
            ' before "<" and the stream symbol between "<" and ">".
            If InStr(vQTP(i2), "C") > 0 Then
                'CASE: Comp  vQTP(i2) = <index> desc
                Symb = GetSubstring(vQID(i2), "<", ">", P1, P2)
                ' lpTheVar1 is the stream position and lpTheVar2 the component position. P1 is
                ' where "<" sits, so Left(..., P1 - 1) is the component name.
                lpTheVar1 = GetVarPos("S", Symb, "")
                lpTheVar2 = GetVarPos("C", "", Left(vQID(i2), P1 - 1))
                EX.ID(lpTheVar2) = i2 + 1
                vQTP(i2) = "C"
                EX.UtG(i2 + 1) = GetTaskUnit("C", True)

            ElseIf vQTP(i2) = VarTP.IMB Then
                'CASE: Mas or Mol B
                Symb = GetSubstring(vQID(i2), "<", ">", P1, P2)
                lpTheVar1 = GetVarPos("N", Symb, "")
                ' The selector is the first character's numeric value clamped to 1..2. A leading
                ' "3" becomes 2, and a non-digit (Val 0) becomes 1. Selector 2 gets unit "[%]".
                lpTheVar2 = CInt(Val(Left(vQID(i2), 1)))
                If lpTheVar2 < 1 Then lpTheVar2 = 1
                If lpTheVar2 > 2 Then lpTheVar2 = 2
                EX.ID(lpTheVar2) = i2 + 1
                EX.UtG(i2 + 1) = GetTaskUnit("MF", True)
                If lpTheVar2 = 2 Then EX.UtG(i2 + 1) = "[%]"
            Else
                'CASE: Others    vQTP(i2) = <special> desc
                lpTheVar1 = GetVarPos(vQTP(i2), vQID(i2), "")
                lpTheVar2 = 0
                ' Here EX.ID is keyed by the variable position, not by member slot.
                EX.ID(lpTheVar1) = i2 + 1

                'TASK_ELE name
                If InStr(vQTP(i2), "S") > 0 Then
                    ' For stream-type members, the type passed to ReadForExcel and GetTaskUnit
                    ' becomes the stream's symbol.
                    lpTheVar4 = GetVarPos(vQTP(i2), vQID(i2), "")
                    vQTP(i2) = GetStrmSymbol(lpTheVar4)
                End If

                'Units:
                EX.UtG(i2 + 1) = GetTaskUnit(vQTP(i2), True)
                'Volumen: Need more than one variable
                If vQTP(i2) = "V" Then
                    ' Volume units come from the member's description, overriding GetTaskUnit.
                    EX.UtG(i2 + 1) = AuxUnitFromDesc2(vQID(i2), "[SI]", False)
                End If

            End If
            EX.Nm(i2 + 1) = vQID(i2)

            ' Reads the member's values using the type and positions worked out above.
            ReadForExcel(InitDate, LastDate, vQTP(i2), lpTheVar1, lpTheVar2, HST.QLimit, EX)

        Next i2

        SynchExcArrays(InitDate, EX)

        ' Scans from the end for the first time value of 0 that follows a positive one, and keeps
        ' rows up to that positive one. For example, ValT {0,60,120,0,0}: at i2=4 the previous
        ' value is also 0; at i2=3, ValT(2)=120 > 0, so rows 0..2 are kept. Indices 0 and 1 are
        ' never compared.
        For i2 = UBound(EX.ValT) To 2 Step -1
            'if the first ten or second mass vars are equal to zero:
            'ex: solid mass in output from mixer
            If EX.ValT(i2) = 0 And EX.ValT(i2 - 1) > 0 Then
                'remove last 10 quantities
                RedimExcArrays(i2 - 1, UBound(EX.ArrM, 2), EX)
                Exit For
            End If
        Next

        If bReq Then
            HistToExcel4(EX.TabR, SheetR, aaTotArr, aaVarArr)
            ' The title is Msg 241 followed by the quoted upper-case group name.
            HistToExcel5(nSht, EX.TabR, Msg(241, -1) & " """ & UCase(EX.NmQ) & """ ", SheetR, "", aaVarArr, vTitle, vSheet, aaCol, aaFrm, aaArr2D)
        End If
        If bMF Then
            HistToExcel4(EX.TabM, SheetM, aaTotArr, aaVarArr)
            HistToExcel5(nSht, EX.TabM, Msg(241, -1) & " """ & UCase(EX.NmQ) & """ ", SheetM, "", aaVarArr, vTitle, vSheet, aaCol, aaFrm, aaArr2D)
        End If
        If nSht < 0 Then Exit Sub

        PreserveExcelArrays(nSht, vTitle, vSheet, aaCol, aaFrm, aaArr2D)
        PrepareExcelPath("PRINT")
        SaveExcelSheets(Nothing, vTitle, vSheet, aaCol, aaFrm, aaArr2D, 7)

    End Sub

    ''' <summary>
    ''' Builds tables from EX for the sheet kind TheTp. Columns are variables 1..ni and rows are
    ''' times 0..nc, followed by a blank row and Avg, Min, Max and StDev rows. Wide data is split
    ''' into several tables, each appended to aaVarArr and aaTotArr.
    ''' </summary>
    Public Sub HistToExcel4(ByVal SheetNm As String, ByVal TheTp As String, ByRef aaTotArr()(,) As String, ByRef aaVarArr()(,) As String)

        Dim MExtA(,) As String
        Dim lf, nf, iL, i1, nc, nk, n2 As Integer
        Dim ni As Integer
        Dim vHV() As String
        Dim x As Double
        Dim dtm As Date

        SheetNm = (SheetNm & "").Trim
        If SheetNm = "" Then Exit Sub

        Dim sFunc As String = "Start"
        Try


            Dim SheetM, SheetR As String
            SheetM = Msg(194, -1)
            SheetR = Msg(195, -1)

            ' TheTp selects EX.ArrM or EX.ArrR by comparing with the same two Msg texts. Variable
            ' column 0 is not exported, so an upper bound below 1 means nothing to write.
            If TheTp = SheetM Then
                If UBound(EX.ArrM, 2) < 1 Then Exit Sub
                ni = UBound(EX.ArrM, 2)
            ElseIf TheTp = SheetR Then
                If UBound(EX.ArrR, 2) < 1 Then Exit Sub
                ni = UBound(EX.ArrR, 2)
            End If

            sFunc = "Sheet size"

            'nf: inferior limit
            'nk: num cols

            'Max num variables per Sheet
            If Not G_Wkb Is Nothing AndAlso G_Wkb.Application.Sheets.Count > 0 Then
                nk = G_Wkb.Application.Sheets(1).Columns.Count - 1
                nc = G_Wkb.Application.Sheets(1).Rows.Count - 10
            Else
                nk = 255
                nc = 65000
            End If

            nf = 0
            ' lf is the last variable of the current chunk. With ni=600 and nk=255, the chunks are
            ' 1..255, 256..510 and 511..600.
            lf = GetMinInt(New Integer() {ni, nk})

            'Sheet: Progr. & Time vector: reserve space for t1R and t2R
            nc = GetMinInt(New Integer() {UBound(EX.ValT), nc})
            ' Five spare slots hold the separator and the four statistics labels.
            ReDim vHV(nc + 5)

            sFunc = "Date vect"
            For iL = 0 To nc
                ' ValT holds minutes from EX.InitDate. With a daily step (1440), midnight rows
                ' show only the date and other rows show the hour.
                dtm = DateAdd("n", EX.ValT(iL), EX.InitDate)
                If BDT.BalStep = 1440 Then
                    If Hour(dtm) = 0 Then
                        vHV(iL) = Format(dtm, "yyyy-MM-dd")
                    Else
                        vHV(iL) = Format(dtm, "yyyy-MM-dd HH:00")
                    End If
                Else
                    vHV(iL) = Format(dtm, "yyyy-MM-dd HH:mm")
                End If

                'Det the last row for m000:
                If iL > 0 Then
                    ' A decrease in time ends the valid rows. For ValT {0,60,120,0}, the check at
                    ' iL=3 sets nc to 2.
                    If EX.ValT(iL) < EX.ValT(iL - 1) Then
                        nc = iL - 1
                        ReDim Preserve vHV(nc + 5)
                        vHV(iL) = ""
                        Exit For
                    End If
                End If
            Next iL

            'Un decene mas
            If nc > 0 Then
                ' Labels go at nc+2 to nc+5, the same rows where the statistics are stored below.
                ' A single time row (nc = 0) gets no statistics.
                n2 = nc + 1

                vHV(n2) = "" : n2 += 1
                vHV(n2) = "Avg" : n2 += 1
                vHV(n2) = "Min" : n2 += 1
                vHV(n2) = "Max" : n2 += 1
                vHV(n2) = "StDev" : n2 += 1
            End If

            Dim vHN(0, 0) As String, vHU(0, 0) As String
            Dim SerieLoc(,) As String

            Dim vStat(,) As Double
            Dim n1, i2, i4, nVal As Integer

            Dim idtot As Integer
            Dim sN As String

            sFunc = "Table values"
            'Ranges of variables in sheet
            sN = ""
            Do While True

                'Set header in Excel sheet
                ReDim vHN(0, lf - nf - 1)
                ReDim vHU(0, lf - nf - 1)

                ReDim SerieLoc(nc + 5, lf - nf - 1)

                'Data in rows (under header): from TASK_ELE library
                i4 = 0
                'in fact: 2nd col is Natural name:
                'm0xxx = natural name

                For i1 = nf + 1 To lf
                    i4 += 1
                    vHN(0, i4 - 1) = EX.Nm(i1)
                    vHU(0, i4 - 1) = EX.Ut
                    ' Group exports show each member's own unit instead of the single EX.Ut.
                    If HST.GrpIdx > 0 Then vHU(0, i4 - 1) = EX.UtG(i1)
                Next i1

                'Names and units of variables in Sheet
                For i1 = 0 To nc
                    For i4 = nf + 1 To lf
                        If TheTp = SheetM Then
                            SerieLoc(i1, i4 - nf - 1) = EX.ArrM(i1, i4)
                        ElseIf TheTp = SheetR Then
                            SerieLoc(i1, i4 - nf - 1) = EX.ArrR(i1, i4)
                        End If
                    Next i4
                Next i1

                'Diferent actions if the next sheet has to be done
                'vHV = column, vHN = header name, vHU = header unita
                'SerieLoc = Table contents

                'Compute statistical values: Avg, Min, Max, SD
                '(vHu, vHN)
                '(vHV, SerieLoc)
                ReDim vStat(5, lf - nf)

                ' vStat rows: 0 count, 1 sum, 2 mean, 3 min, 4 max, 5 sum of squares (later the
                ' variance). Cells that IsAppDbl rejects are skipped, and column index i1 - nf
                ' starts at 1.
                If nc > 0 Then
                    For i2 = 0 To nc
                        For i1 = nf + 1 To lf
                            If IsAppDbl(SerieLoc(i2, i1 - nf - 1), x) Then
                                vStat(0, i1 - nf) += 1
                                vStat(1, i1 - nf) += x
                                If vStat(0, i1 - nf) = 1 Then
                                    vStat(3, i1 - nf) = x
                                    vStat(4, i1 - nf) = x
                                Else
                                    If IsGEZero(vStat(3, i1 - nf) - x) Then vStat(3, i1 - nf) = x
                                    If IsLEZero(vStat(4, i1 - nf) - x) Then vStat(4, i1 - nf) = x
                                End If
                                vStat(5, i1 - nf) += x * x
                            End If
                        Next i1
                    Next i2

                    For i1 = nf + 1 To lf
                        nVal = CInt(vStat(0, i1 - nf))
                        If nVal > 0 Then
                            ' Sample variance (Σx² − (Σx)²/n)/(n−1). For values 2 and 4: (20 −
                            ' 36/2)/1 = 2, giving StDev √2 ≈ 1.414 and mean 3.
                            If nVal > 1 Then vStat(5, i1 - nf) = (vStat(5, i1 - nf) - vStat(1, i1 - nf) ^ 2 / nVal) / (nVal - 1)
                            vStat(2, i1 - nf) = vStat(1, i1 - nf) / nVal
                            SerieLoc(nc + 2, i1 - nf - 1) = vStat(2, i1 - nf)
                            SerieLoc(nc + 3, i1 - nf - 1) = vStat(3, i1 - nf)
                            SerieLoc(nc + 4, i1 - nf - 1) = vStat(4, i1 - nf)
                            ' StDev stays blank for a single value or a non-positive variance.
                            If nVal > 1 And IsGTZero(vStat(5, i1 - nf)) Then SerieLoc(nc + 5, i1 - nf - 1) = Sqrt(vStat(5, i1 - nf))
                            vStat(0, i1 - nf) = 0
                            vStat(1, i1 - nf) = 0
                        End If
                    Next i1
                End If

                'Write in array WRIT TITLES: nLine, DistanceX, NameList
                '(vHu, vHN)
                '(vHV, SerieLoc)
                n1 = UBound(SerieLoc, 1)
                n2 = UBound(SerieLoc, 2)
                ' Column 0 holds the sheet name, column 1 the time label, columns 2..n2+2 the
                ' variables and the last column the unit. Row 0 is the header.
                ReDim MExtA(n1 + 1, n2 + 3)

                MExtA(0, 0) = Msg(121, -1)
                MExtA(0, 1) = Msg(924, -1)
                For i4 = 0 To UBound(vHN, 2)
                    MExtA(0, 2 + i4) = vHN(0, i4)
                Next i4
                MExtA(0, n2 + 3) = Msg(197, -1)

                For i1 = 0 To n1
                    ' Rows with a blank time label, such as the separator row, stay empty.
                    If vHV(i1) <> "" Then
                        MExtA(i1 + 1, 0) = SheetNm
                        MExtA(i1 + 1, 1) = vHV(i1)
                        For i4 = 0 To n2
                            MExtA(i1 + 1, 2 + i4) = SerieLoc(i1, i4)
                        Next i4
                        MExtA(i1 + 1, n2 + 3) = EX.Ut
                    End If
                Next i1

                '1 neutral element should be converted in data array
                idtot = -1
                ' sN counts the tables built in this call. The first resets aaVarArr to one slot
                ' and later ones append, while aaTotArr keeps growing across calls.
                If sN = "" Then
                    ReDim aaVarArr(0)
                Else
                    ReDim Preserve aaVarArr(UBound(aaVarArr) + 1)
                End If

                'Make the global data array
                If Not IsArrayOK(aaTotArr) Then
                    idtot = 0 : ReDim aaTotArr(0)
                Else
                    idtot = UBound(aaTotArr) + 1
                    ReDim Preserve aaTotArr(idtot)
                End If
                aaTotArr(idtot) = MExtA

                ' For groups, the unit column is dropped and a units row is inserted at row 1.
                ' Column i4 takes EX.UtG(i4 - 1).
                If HST.GrpIdx > 0 Then
                    'Not export sdunits
                    DelColsArray2D(MExtA, n2 + 3, 1)

                    'Add one row to transport units
                    InsRowsArray2D(MExtA, 1, 1)
                    For i4 = 2 To n2 + 3 - 1
                        MExtA(1, i4) = EX.UtG(i4 - 1)
                    Next i4
                End If

                aaVarArr(UBound(aaVarArr)) = MExtA : sN = Trim(Str(Val(sN) + 1))
                ' Moves on to the next chunk of at most nk variables until column ni is covered.
                If lf >= ni Then Exit Do
                nf = lf
                If ni - lf > nk Then lf += nk Else lf = ni
            Loop

        Catch exc As Exception
            ' The message names the sheet and the stage reached. Tables appended before the error
            ' remain.
            ShowDebug("HistToExcel4_" & SheetNm & "_" & sFunc, exc.Message)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Turns each table in aaVarArr into one sheet slot, increasing nSheets by one per table. The
    ''' caller must size the sheet arrays so nSheets stays inside them.
    ''' </summary>
    Public Sub HistToExcel5(ByRef nSheets As Integer, ByVal SheetNm As String, ByVal TheVarType As String, ByVal TheValTp As String, ByVal CompNm As String, ByRef aaVarArr()(,) As String, ByRef vTitle() As String, ByRef vSheet() As String, ByRef aaCol()() As String, ByRef aaFrm()() As String, ByRef aaArr2D()(,) As String)

        '1 neutral element should be converted in data array
        If Not IsArrayOK(aaVarArr) Then Exit Sub

        Dim i2, im, nx As Integer

        'Preprocess information of contents in Excel sheets
        'Header for Sheets with data in columns
        'Header freeze pane
        'Range of the format
        Dim n2 As Integer = UBound(aaVarArr(0), 2)
        Dim vCol(n2) As String
        Dim vFrm(UBound(vCol)) As String

        For i2 = 1 To n2
            vCol(i2) = aaVarArr(0)(0, i2) 'First element
            vFrm(i2) = ""
        Next i2
        vFrm(1) = "@"
        If HST.GrpIdx = 0 Then
            vFrm(n2) = "@"
        End If

        'Sheets with DTM values
        nx = UBound(aaVarArr)
        ' Tables are emitted last to first. Three chunks of tab "T" become sheets "T(2)", "T(1)"
        ' and "T".
        For im = nx To 0 Step -1
            Dim MTEMPA(,) As String = aaVarArr(im)

            nSheets += 1

            If CompNm = "" Then
                vTitle(nSheets) = UCase(TheVarType & "  -  " & TheValTp)
            Else
                vTitle(nSheets) = CompNm & ": " & UCase(TheVarType & "  -  " & TheValTp)
            End If
            vSheet(nSheets) = SheetNm & IIf(im = 0, "", "(" & Trim(Str(im)) & ")")

            aaCol(nSheets) = vCol
            aaFrm(nSheets) = vFrm

            'Delete first rows (not required)
            DelRowsArray2D(MTEMPA, 0, 1)

            'Erase dates and avg-min-max: delete first column (not required)
            DelColsArray2D(MTEMPA, 0, 1)

            ' The table is transposed before it is stored in the sheet slot.
            aaArr2D(nSheets) = GetTranspArray(MTEMPA) 'transpose

        Next im

    End Sub

#End Region

End Module
End Namespace
