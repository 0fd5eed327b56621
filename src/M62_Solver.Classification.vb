' Post-solution routines that work on the module-wide problem data BDT and the solver state SLV.
' Two routines copy input values back into BDT from another TypeBDT for entries flagged in
' BDT.UDE. Reconc derives a bias vector and a spread measure from the solver's sparse Jacobian.
' AnalClas writes a classification report, handing the optional file number to AnalClasNN, which
' lists variables tied to solver rows nSP+1..NY, and to AnalClasMC, which lists expert-class
' variables. Both sections fill a string table with a row counter that starts at -1, then trim,
' sort and print it, and file number 0 means nothing is printed.
Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices.Marshal
Imports VB = Microsoft.VisualBasic

Namespace Torlafen.Net
Partial Module M62_Solver

    ''' <summary>
    ''' Copies InV values from SolvBDT into the global BDT, one variable group at a time, but only
    ''' where the Prep entry points to a UDE item (k &gt; 0) whose Used flag is 0; every other
    ''' variable keeps BDT's current value. The same index i is used in both structures, so SolvBDT
    ''' must have BDT's array layout.
    ''' </summary>
    Public Sub RestorePreprocVals(SolvBDT As TypeBDT)
        '------------------------------------------------------------------------------
        'keep reconciled values for all undeterminate variables
        Dim i As Integer, j As Integer, k As Integer

        If BDT.UDE.n = 0 Then Exit Sub

        For i = 1 To BDT.Strm.n
            k = BDT.PrepS(i).UDE
            If k > 0 Then
                ' Streams whose ID contains "&PZ" are left untouched here, and so are all of their
                ' components in the next loop.
                If InStr(BDT.Strm.ID(i), "&PZ") = 0 Then
                    If BDT.UDE.Used(k) = 0 Then
                        BDT.Strm.InV(i) = SolvBDT.Strm.InV(i)
                    End If
                End If
            End If
        Next i

        For i = 1 To BDT.Strm.n
            If InStr(BDT.Strm.ID(i), "&PZ") = 0 Then
                For j = 1 To BDT.C.n
                    ' The balance test depends only on the stream but is re-evaluated for every
                    ' component j; a stream that fails it keeps all of its component values.
                    If AreCompsBalanced(i) Then
                        k = BDT.PrepC(i, j).UDE
                        If k > 0 Then
                            If BDT.UDE.Used(k) = 0 Then
                                BDT.C.InV(i, j) = SolvBDT.C.InV(i, j)
                            End If
                        End If
                    End If
                Next j
            End If
        Next i

        ' Temperatures, pressures, X, Eps and auxiliary values follow the same rule, each with its
        ' own Prep array (PrepAux for auxiliaries).
        For i = 1 To BDT.T.n
            k = BDT.PrepT(i).UDE
            If k > 0 Then
                If BDT.UDE.Used(k) = 0 Then
                    BDT.T.InV(i) = SolvBDT.T.InV(i)
                End If
            End If
        Next i

        For i = 1 To BDT.P.n
            k = BDT.PrepP(i).UDE
            If k > 0 Then
                If BDT.UDE.Used(k) = 0 Then
                    BDT.P.InV(i) = SolvBDT.P.InV(i)
                End If
            End If
        Next i

        For i = 1 To BDT.X.n
            k = BDT.PrepX(i).UDE
            If k > 0 Then
                If BDT.UDE.Used(k) = 0 Then
                    BDT.X.InV(i) = SolvBDT.X.InV(i)
                End If
            End If
        Next i

        For i = 1 To BDT.Eps.n
            k = BDT.PrepEps(i).UDE
            If k > 0 Then
                If BDT.UDE.Used(k) = 0 Then
                    BDT.Eps.InV(i) = SolvBDT.Eps.InV(i)
                End If
            End If
        Next i

        For i = 1 To BDT.A.n
            k = BDT.PrepAux(i).UDE
            If k > 0 Then
                If BDT.UDE.Used(k) = 0 Then
                    BDT.A.InV(i) = SolvBDT.A.InV(i)
                End If
            End If
        Next i
    End Sub
    ''' <summary>
    ''' For each UDE item flagged Used = 3, FindPostUDF looks up the linked variables. When the
    ''' lookup succeeds, only the first returned variable (index 0 of VarType and VarPos) gets its
    ''' input value copied from OrigBDT into the current data. Items whose lookup fails are skipped
    ''' without notice.
    ''' </summary>
    Public Sub RestorePostprocVals(OrigBDT As TypeBDT)
        '------------------------------------------------------------------------------
        'restore old values of input variables in case of postprocessing
        Dim VarType() As String
        Dim ItemID1 As String, VarTP As String, ItemID3 As String
        Dim VarID() As String
        Dim ValueTP() As String
        Dim p_Dou As Double
        Dim bFound As Boolean
        Dim VarPos() As Integer
        Dim i As Integer, UDF As Integer

        If BDT.UDE.n = 0 Then Exit Sub

        For UDF = 1 To BDT.UDE.n
            If BDT.UDE.Used(UDF) = 3 Then
                bFound = FindPostUDF(UDF, VarType, VarID, VarPos, ValueTP)

                If bFound Then
                    ItemID1 = BDT.UDE.ID(UDF)
                    i = VarPos(0)
                    VarTP = VarType(0)
                    ItemID3 = GetVarID(VarTP, i, 0)

                    ' GetVarInpValueX is given OrigBDT explicitly and SetVarInpValue is not, so
                    ' the value moves from OrigBDT into the data that SetVarInpValue acts on.
                    p_Dou = GetVarInpValueX(VarTP, i, 0, OrigBDT)
                    SetVarInpValue(VarTP, i, 0, p_Dou)

                End If
            End If
        Next UDF
    End Sub
    ''' <summary>
    ''' Works on SLV in place: it builds the packed matrix GRS from Jacobian rows HMY+1..HMY+IterX
    ''' and the weights s, then calls InverseGRS. It then uses GRS to form the multipliers GL, the
    ''' vector GV and the scalar QX, and copies GV to GVpuv. Returns 0 on success or when IterX
    ''' &lt;= 0 (nothing is computed), -1 when InverseGRS fails, and the negated error number after
    ''' a runtime error.
    ''' </summary>
    Public Function Reconc(intSSDDO As Integer) As Integer
        '------------------------------------------------------------------------
        'PURPOSE: Analyze solution uncertainty due to unidentifiable amounts with
        '         objective function F=0.
        'INPUT:   intSSDDO=0 - first dev. of F with respect to z at z(intSSDDO) must be 0
        '         intSSDDO<>0 - otherwise
        Dim i As Integer, j As Integer, k As Integer, ik As Integer, l As Integer, prom As Double
        Dim Av As String = ".Start"
        On Error GoTo err_
        Dim TimeStart As Date = Now

        If SLV.IterX <= 0 Then Reconc = 0 : Exit Function

        'determine uncertainty of the function
        On Error Resume Next
        SLV.QX = 0
        If Err.Number <> 0 Then
            If IsEQZero(SLV.QX) Then Err.Number = 0 Else ErrBeep()
        End If
        On Error GoTo err_

        Av = ".Matrix AFAT"
#Disable Warning BC42016 ' Conversion from 'Double' to 'Integer' may lose precision.
        ' GRS holds the lower triangle of an IterX x IterX symmetric matrix row by row, starting
        ' at 1: (1,1)=1, (2,1)=2, (2,2)=3, (3,1)=4, so IterX = 3 fills 6 cells. ReDim zeroes it,
        ' which the accumulation below relies on.
        ReDim SLV.GRS(SLV.IterX * (SLV.IterX + 1) / 2 + 2)
        ik = 1
        For i = 1 To SLV.IterX
            For j = 1 To i
                ' Only the columns after the first IterX, up to NX - nNOV, contribute; IX holds
                ' positions into GX, and 0 there means no entry, so the column is skipped.
                For k = SLV.IterX + 1 To SLV.NX - SLV.nNOV
                    If SLV.IX(SLV.HMY + i, k) = 0 Then GoTo DalsiK1
                    If SLV.IX(SLV.HMY + j, k) = 0 Then GoTo DalsiK1
                    SLV.GRS(ik) = SLV.GRS(ik) + SLV.GX(SLV.IX(SLV.HMY + i, k)) * SLV.GX(SLV.IX(SLV.HMY + j, k)) * SLV.s(SLV.iPX(k))
DalsiK1:
                Next k
                ik = ik + 1
            Next j
        Next i

        For j = 1 To SLV.IterX
#Disable Warning BC42016 ' Conversion from 'Double' to 'Integer' may lose precision.
            ' (j+1)*j/2 is the packed index of the diagonal cell (j,j): j = 3 gives 6. The product
            ' is always even, so the conversion to Integer is exact.
            k = (j + 1) * j / 2
#Enable Warning BC42016 ' Conversion from 'Double' to 'Integer' may lose precision.
            ' The first IterX columns add only their own weight on the diagonal, which is what an
            ' identity block in those columns would contribute.
            SLV.GRS(k) = SLV.GRS(k) + SLV.s(SLV.iPX(j))
        Next j

        'compute inverse with respect to biases
        If Not InverseGRS(SLV.IterX) Then Reconc = -1 : Exit Function
#Enable Warning BC42016 ' Conversion from 'Double' to 'Integer' may lose precision.
        ' GR is a zero-based, full symmetric copy of GRS as left by InverseGRS, each entry
        ' multiplied by 1.96^2 = 3.8416; both halves come from the same packed cell.
        ReDim SLV.GR(0 To SLV.IterX - 1, 0 To SLV.IterX - 1)
        ik = 1
        For i = 1 To SLV.IterX
            For j = 1 To i
                SLV.GR(i - 1, j - 1) = SLV.GRS(ik) * 1.96 ^ 2
                SLV.GR(j - 1, i - 1) = SLV.GR(i - 1, j - 1)
                ik = ik + 1
            Next j
        Next i


        Av = ".Lagrange multiplicators"
        ' With intSSDDO = 0, VK and GL1 are not computed, and the multipliers use GC instead.
        If intSSDDO = 0 Then GoTo GoDo_6
        'compute matrix DK=DF/DZ
        For j = 1 To SLV.NX
            SLV.VK(j) = SLV.xVyr(SLV.iPX(j)) - SLV.xPlus(SLV.iPX(j))
        Next j

        'compute constraints vector
#Disable Warning BC42016 ' Conversion from 'Double' to 'Integer' may lose precision.
        ReDim SLV.GL1(SLV.IterX)
#Enable Warning BC42016 ' Conversion from 'Double' to 'Integer' may lose precision.
        For i = 1 To SLV.IterX
            SLV.GL1(i) = 0
            For j = 1 To SLV.NX - SLV.nNOV
                If SLV.IX(i + SLV.HMY, j) = 0 Then GoTo NextLM2
                ' GL1(i) is row HMY+i of the sparse Jacobian times VK, taken over the first NX -
                ' nNOV columns.
                SLV.GL1(i) = SLV.GL1(i) + SLV.GX(SLV.IX(i + SLV.HMY, j)) * SLV.VK(j)
NextLM2:
            Next j
        Next i

GoDo_6:
        Av = ".Lagrange multiplicators 2"
        For i = 1 To SLV.IterX
            ' GL is cleared in both branches before the products below are added.
            SLV.GL(i) = 0
            For j = 1 To SLV.IterX
                If i < j Then
                    ' Packed index for i < j reads cell (j,i): i = 1, j = 3 gives 1 + 3 = 4,
                    ' matching (3,1), so GRS is read as a full symmetric matrix.
                    prom = SLV.GRS(CInt(i + (j - 1) * j / 2))
                Else
                    prom = SLV.GRS(CInt(j + (i - 1) * i / 2))
                End If

                ' The right-hand side is -GC at rows HMY+j when intSSDDO = 0 and GL1 otherwise, so
                ' GL is GRS times that vector.
                If intSSDDO = 0 Then
                    SLV.GL(i) = SLV.GL(i) - prom * SLV.GC(SLV.HMY + j)
                Else
                    SLV.GL(i) = SLV.GL(i) + prom * SLV.GL1(j)
                End If
            Next j
        Next i

        Av = ".Vector of biases"
        For j = 1 To SLV.NX
            SLV.GV(j) = 0
        Next j

        ' Columns past the first IterX get s times the transposed Jacobian times GL; when IterX
        ' equals NX - nNOV there are no such columns.
        If SLV.IterX <> SLV.NX - SLV.nNOV Then
            For j = SLV.IterX + 1 To SLV.NX - SLV.nNOV
                For i = 1 To SLV.IterX
                    If SLV.IX(i + SLV.HMY, j) = 0 Then GoTo NextV
                    SLV.GV(j) = SLV.GV(j) + SLV.GX(SLV.IX(i + SLV.HMY, j)) * SLV.s(SLV.iPX(j)) * SLV.GL(i)
NextV:
                Next i
            Next j
        End If

        ' The first IterX entries reduce to weight times multiplier; entries beyond NX - nNOV stay
        ' 0 from the clearing loop.
        For i = 1 To SLV.IterX
            SLV.GV(i) = SLV.s(SLV.iPX(i)) * SLV.GL(i)
        Next i
        If intSSDDO = 0 Then GoTo GoNext1
        For j = 1 To SLV.NX - SLV.nNOV
            SLV.GV(j) = SLV.GV(j) - SLV.VK(j)
        Next j

GoNext1:
        For j = 1 To SLV.NX - SLV.nNOV
            SLV.QX = AddSquare(SLV.QX, SLV.GV(j))
        Next j
        ' QX started at 0 and collects the GV entries through AddSquare; it is then square-rooted
        ' and divided by the count plus 0.001, which keeps the divisor nonzero when NX equals
        ' nNOV.
        SLV.QX = Math.Sqrt(SLV.QX) / (SLV.NX - SLV.nNOV + 0.001)

        'values for objective function
        For j = 1 To SLV.NX
            SLV.GVpuv(j) = SLV.GV(j)
        Next j

        Reconc = 0
        Exit Function
err_:
        ' Av names the last stage reached, so the text passed to QuitProcess shows where the error
        ' arose.
        Call QuitProcess("Reconc" & Av)
        Reconc = -Err.Number
    End Function
    ''' <summary>
    ''' Drives the classification report. It resets Clas and opens strFile for output only when the
    ''' name is not empty (FileNum stays 0 otherwise). It then writes the header, the undetermined
    ''' section and the expert-class section, and closes the file. Returns 0 on success, also when
    ''' IterX = 0 ends the report early; on failure it returns the negated error number and writes
    ''' an error line.
    ''' </summary>
    Public Function AnalClas(strFile As String, Optional ByRef Clas(,) As String = Nothing) As Integer
        'PURPOSE: analyze spread of results, and report variables
        'INPUT: DATA from BDT
        Dim FileNum As Integer, strNote(,) As String, MC2(,) As String
        Dim i As Integer, j As String

        On Error GoTo err_

        CursorWait2Current()

        ' Clas is reset even when AnalClasMC is never reached, so the caller gets an empty table
        ' rather than older content.
        ReDim Clas(0, 0)

        'open file for classification list
        FileNum = 0
        If strFile <> "" Then
            FileNum = FreeFile()
            FileOpen(FileNum, strFile, OpenMode.Output)
        End If

        SaveHeader(FileNum, " ")

        SaveImpTime(FileNum, " ")
        '----------------------------------------------------------------
        PrintUnderlined(FileNum, " " & Msg(1027, -1), "=")
        If FileNum <> 0 Then PrintLine(FileNum, " ")

        ' MC2 starts empty and serves as the notes table for both sections, which refill it
        ' through NotesOnTypes when they print.
        ReDim MC2(-1, -1)

        'analysis of NODEs
        If SLV.nSP = SLV.NY Then
            If FileNum <> 0 Then
                PrintLine(FileNum, " " & Msg(1028, -1))
                PrintLine(FileNum, " ")
            End If
        Else
            i = 0
            ' nSP < NY here, so there are solver rows beyond nSP whose variables can be listed.
            Call AnalClasNN(FileNum, MC2)
        End If

        ' With IterX = 0 the expert-class section is skipped, and the function returns its default
        ' 0.
        If SLV.IterX = 0 Then
            FileClose(FileNum)
            CursorDefault2Current()
            Exit Function
        End If

        'analysis of variables with distribution given by expert classes
        If SLV.NX > SLV.nNOV Then Call AnalClasMC(FileNum, MC2, Clas)

        If FileNum <> 0 Then
            PrintLine(FileNum, " ")
            PrintLine(FileNum, " " & Msg(1089, -1))
            PrintLine(FileNum, " ")
        End If

        FileClose(FileNum)
        CursorDefault2Current()
        AnalClas = 0
        Exit Function
err_:
        AnalClas = -Err.Number
        Call QuitProcess("AnalClas")
        If FileNum <> 0 Then
            PrintLine(FileNum, " " & Msg(1163, -1))
            PrintLine(FileNum, " ")
        End If
        FileClose(FileNum)
        CursorDefault2Current()
    End Function

    ''' <summary>
    ''' Lists each variable whose solver position equals iPY of a row in nSP+1..NY and whose type
    ''' code begins with ValTP.n, as item and description, sorted by item. CountNN returns the row
    ''' count even when FileNum = 0; in that case nothing is printed and strNote is left untouched.
    ''' </summary>
    Public Sub AnalClasNN(FileNum As Integer, ByRef strNote(,) As String, Optional ByRef CountNN As Integer = 0)
        'PURPOSE: analysis of NODEs
        Dim i As Integer, r As Integer, n As Integer, ItemSpace As String, Qlen As Integer, McLen As Integer
        Dim s As Integer, c As Integer, rn As Integer, k As Integer

        CountNN = 0
        If SLV.nSP = SLV.NY Then Exit Sub

        ' Upper bound on rows: one per stream and per stream component, one per reaction per
        ' reaction node, and one for every T, P, X, Eps, auxiliary and extra auxiliary value.
        n = (BDT.Strm.n * (1 + BDT.C.n) + BDT.Reac.n * BDT.RNode.n + BDT.T.n + BDT.P.n + BDT.X.n + BDT.Eps.n + BDT.A.n + BDT.nViA)
        Dim MC2(n, 1) As String

        ' r is the index of the last filled row; each append increments it before writing, so an
        ' empty table has r = -1.
        r = -1
        For i = SLV.nSP + 1 To SLV.NY
            Call AnalClasNN2(i, BDT.Strm.Tp, "S", SLV.iHmot, r, MC2)

            For s = 1 To BDT.Strm.n
                If SLV.BilSlo = 0 Then Exit For
                If AreCompsBalanced(s) Then
                    For c = 1 To BDT.C.n
                        ' Component and reaction-node rows get no description, so their column 1
                        ' stays empty.
                        If Left(BDT.C.Tp(s, c), 1) = ValTP.n And SLV.iPY(i) = SLV.iKonc(s, c) Then
                            r = r + 1
                            MC2(r, 0) = GetItemDesc("C", s, c)
                        End If
                    Next c
                End If
            Next s

            For rn = 1 To BDT.RNode.n
                If SLV.BilSlo = 0 Then Exit For
                If BDT.Reac.n = 0 Then Exit For
                For k = 1 To BDT.RNode.NR(rn)
                    If SLV.iPY(i) = SLV.IRPOS(rn, k) Then
                        r = r + 1
                        MC2(r, 0) = GetItemDesc("NR", rn, k)
                    End If
                Next k
            Next rn

            Call AnalClasNN2(i, BDT.T.Tp, "T", SLV.iTep, r, MC2)
            Call AnalClasNN2(i, BDT.P.Tp, "P", SLV.iTlak, r, MC2)
            Call AnalClasNN2(i, BDT.X.Tp, "X", SLV.iVlh, r, MC2)
            Call AnalClasNN2(i, BDT.Eps.Tp, "EPS", SLV.iEps, r, MC2)
            Call AnalClasNN2(i, BDT.A.Tp, "V", SLV.iRuz, r, MC2)

            Dim LevNote As String = Msg(2292, -1)
            ' Extra auxiliary values sit after the first A.n entries of A.Tp and iRuz. Their
            ' description is the fixed LevNote text, and their item text passes through
            ' ConvertReferences.
            For j As Integer = BDT.A.n + 1 To BDT.A.n + BDT.nViA
                If Left(BDT.A.Tp(j), 1) = ValTP.n AndAlso SLV.iPY(i) = SLV.iRuz(j) Then
                    r = r + 1
                    MC2(r, 0) = GetItemDesc("V", j, 0)
                    MC2(r, 0) = ConvertReferences(MC2(r, 0), False)
                    MC2(r, 1) = LevNote
                End If

            Next
        Next i

        If r < 0 Then Exit Sub
        CountNN = r + 1

        If FileNum = 0 Then Exit Sub

        ' The table is trimmed to r+1 rows before sorting so that the unused rows stay out of the
        ' list.
        RedimPreserveStr2(MC2, r, MC2.GetUpperBound(1))

        SortAndOrderArray(0, MC2, 0)

        Qlen = Len(Msg(1035, -1))
        McLen = Len(Msg(124, -1))
        For i = 0 To r
            If Qlen < Len(Trim(MC2(i, 0))) Then Qlen = Len(Trim(MC2(i, 0)))
            If McLen < Len(Trim(MC2(i, 1))) Then McLen = Len(Trim(MC2(i, 1)))
        Next i

        'printing
        ItemSpace = Space(Qlen + 2 + McLen + 1)
        ' Mid as a statement overwrites characters in place without changing the string's length,
        ' so each text lands at a fixed column and any overflow is cut.
        Mid(ItemSpace, 1) = Msg(1035, -1)
        Mid(ItemSpace, 1 + Qlen + 2) = Msg(124, -1)
        PrintLine(FileNum, " " & ItemSpace)
        PrintLine(FileNum, " " & New String("-"c, Qlen + 2 + McLen))

        For i = 0 To r
            ItemSpace = Space(Qlen + 2 + McLen)
            Mid(ItemSpace, 1) = MC2(i, 0)
            ' Data rows place column 1 one position earlier than the header does but use a
            ' two-space prefix, so both land at printed column Qlen + 4.
            Mid(ItemSpace, 1 + Qlen + 1) = MC2(i, 1)
            PrintLine(FileNum, "  " & ItemSpace)
        Next i

        'notes
        PrintLine(FileNum, " ")

        PrintLine(FileNum, "  " & Msg(1029, -1) & ": " & Trim((SLV.NY - SLV.nSP).ToString))
        PrintLine(FileNum, "  (" & Msg(1031, -1) & ")")
        PrintLine(FileNum, " ")
        PrintLine(FileNum, " " & Msg(1038, -1))
        ' NotesOnTypes fills strNote from column 0 of the sorted table; printing stops at its
        ' first empty entry.
        NotesOnTypes(MC2, 0, strNote)

        For i = 0 To UBound(strNote)
            If strNote(i, 0) = "" Then Exit For
            PrintLine(FileNum, "  " & strNote(i, 0) & strNote(i, 1))
        Next i

        PrintLine(FileNum, " ")

    End Sub
    ''' <summary>
    ''' Appends one row for each variable of type Tp, from 1 to GetVarCount(Tp), whose type code
    ''' starts with ValTP.n and whose position iVar(j) equals iPY(i). intRows is incremented before
    ''' writing, so it must enter as the last filled row (-1 for an empty table).
    ''' </summary>
    Public Sub AnalClasNN2(i As Integer, ValTp2() As String, Tp As String, iVar() As Integer, ByRef intRows As Integer, ByRef strPrint(,) As String)
        'PURPOSE: get all undetermined NODEs
        'INPUT:
        '   Tp: variable type
        '   ValTp2() ' from current Problem structure
        '   iVar() ' from current solution structure
        'OUTPUT:
        '   strPrint(,)
        '   intRows

        Dim EX As Integer, Vals As String
        EX = GetVarCount(Tp)
        For j As Integer = 1 To EX
            Vals = Left(ValTp2(j), 1)
            If Vals = ValTP.n Then
                If SLV.iPY(i) = iVar(j) Then
                    intRows = intRows + 1
                    strPrint(intRows, 0) = GetItemDesc(Tp, j, 0)
                    strPrint(intRows, 1) = GetVarDesc(Tp, j, 0)
                End If
            End If
        Next j
    End Sub
    ''' <summary>
    ''' Lists variables whose type code starts with ValTP.MC and whose position occurs among the
    ''' first NX - nNOV entries of iPX. Rows go into MC2 (six print columns) and Clas (seven
    ''' columns), with n as the shared last-row index. Only MC2 is sorted, so afterwards its rows no
    ''' longer line up with Clas by index.
    ''' </summary>
    Public Sub AnalClasMC(FileNum As Integer, ByRef strNote(,) As String, ByRef Clas(,) As String)
        'PURPOSE: analysis of variables with distribution given by expert classes
        Dim i As Integer, j As Integer, ItemSpace As String, n As Integer
        Dim INum As String, Mean As Double
        Dim StD As Double
        Dim MC2(,) As String

        If SLV.NX <= SLV.nNOV Then Exit Sub

        n = (BDT.Strm.n * (1 + BDT.C.n) + BDT.Reac.n * BDT.RNode.n + BDT.T.n + BDT.P.n + BDT.X.n + BDT.Eps.n + BDT.A.n + BDT.nViA)
        ' Same row bound as in AnalClasNN; n is then reused as the row counter.
        ReDim MC2(n, 5)
        ReDim Clas(n, 6)
        Dim Found As Boolean = False

        'analysis of stream structures 
        n = -1
        Dim ListValTP As String = ""
        Dim Mi As Double
        Dim ArrayMi(-1) As Double


        Call AnalClasMC2(BDT.Strm.Tp, "S", SLV.iHmot, Clas, n, MC2)
        For i = 1 To BDT.Strm.n
            If SLV.BilSlo = 0 Then Exit For
            If AreCompsBalanced(i) Then
                For j = 1 To BDT.C.n
                    ListValTP = Left(BDT.C.Tp(i, j), 2)
                    If ListValTP = ValTP.MC And BDT.MS(i) = i Then
                        ' Exit For keeps each component to one row even if its position occurred
                        ' more than once among the first NX - nNOV entries.
                        For k As Integer = 1 To SLV.NX - SLV.nNOV
                            If SLV.iPX(k) = SLV.iKonc(i, j) Then
                                ' AnalClasMC3 fills Mi and ArrayMi for the item, and
                                ' AnalClasAddRow formats them into both tables.
                                Call AnalClasMC3("C", i, j, Mi, ArrayMi)
                                Call AnalClasAddRow("C", i, j, Mi, ArrayMi, MC2, Clas, n)
                                Exit For
                            End If
                        Next k
                    End If
                Next j
            End If
        Next i

        Call AnalClasMC2(BDT.T.Tp, "T", SLV.iTep, Clas, n, MC2)
        Call AnalClasMC2(BDT.P.Tp, "P", SLV.iTlak, Clas, n, MC2)
        Call AnalClasMC2(BDT.X.Tp, "X", SLV.iVlh, Clas, n, MC2)
        Call AnalClasMC2(BDT.Eps.Tp, "EPS", SLV.iEps, Clas, n, MC2)
        Call AnalClasMC2(BDT.A.Tp, "V", SLV.iRuz, Clas, n, MC2)

        'analysis of variables with distribution given by expert classes in REACTIONS 
        For i = BDT.A.n + 1 To BDT.A.n + BDT.nViA
            ListValTP = Left(BDT.A.Tp(i), 2)

            If ListValTP = ValTP.MC Then
                For k As Integer = 1 To SLV.NX - SLV.nNOV
                    If SLV.iPX(k) = SLV.iRuz(i) Then
                        Call AnalClasMC3("V", i, 0, Mi, ArrayMi)
                        Call AnalClasAddRow("V", i, 0, Mi, ArrayMi, MC2, Clas, n)
                        Exit For
                    End If
                Next k
            End If
        Next i

        If n >= 0 AndAlso FileNum <> 0 Then
            If SLV.nSP <> SLV.NY Then PrintLine(FileNum, " ")
            PrintLine(FileNum, " " & PutSpaces(Msg(1032, -1)))
            PrintLine(FileNum, " ")

            Dim MCLen() As Integer = {1, 0, 0, 0, 0, 0}
            Dim UB As Integer = MC2.GetUpperBound(1)
            For k As Integer = 1 To UB
                ' Column starts are cumulative widths taken from row 0, beginning at 1: widths 20,
                ' 12 and 12 give starts 1, 21, 33 and 45. Rows are printed by plain concatenation,
                ' so the header matches them only if every row has row 0's widths.
                MCLen(k) = MCLen(k - 1) + (MC2(0, k - 1).Length)
            Next k

            Dim NUM1 As String = Msg(1532, -1)
            Dim NUM As String
            Dim NUM2 As String = Msg(1034, -1)
            ' NUM2 is the trimmed text of message 1034 before its first "="; without an "=" the
            ' Substring call raises, and the error reaches AnalClas's handler.
            NUM2 = NUM2.Substring(0, NUM2.IndexOf("="c)).Trim
            NUM = Msg(205, -1)
            MCLen(UB) = MCLen(UB - 1) + 5 + NUM.Length
            Dim s As String = New String(" "c, 100)
            Mid(s, MCLen(0) + 0) = Msg(121, -1)
            Mid(s, MCLen(0) + 5) = Msg(184, -1)
            ' NUM1 ends two characters before MCLen(2), which right-aligns it in front of the
            ' third column.
            Mid(s, MCLen(2) - NUM1.Length - 1) = NUM1
            ' NUM2 is centred between the starts of the third and sixth columns: starts 33 and 69
            ' with a 10-character label give (33 + 69 - 10) / 2 = 46.
            Mid(s, CInt((MCLen(2) + MCLen(5) - NUM2.Length) / 2)) = NUM2
            Mid(s, MCLen(5) + 1) = NUM

            Dim Beta As String = "Beta: "
            Dim Beta90 As String = Beta & "90%"
            Dim Beta95 As String = Beta & "95%"
            Dim Beta99 As String = Beta & "99%"
            ' The Beta line and the separator take their length from the trimmed header, so
            ' neither extends past the header text.
            Dim s1 As String = New String(" "c, s.Trim.Length)
            Mid(s1, MCLen(3) - Beta90.Length - 1) = Beta90
            Mid(s1, MCLen(4) - Beta95.Length - 1) = Beta95
            Mid(s1, MCLen(5) - Beta99.Length - 1) = Beta99

            Dim ListSeparator As String = New String("-"c, s.Trim.Length)

            PrintLine(FileNum, " " & s.TrimEnd())
            PrintLine(FileNum, " " & s1.TrimEnd())
            PrintLine(FileNum, " " & ListSeparator)
            ' Both tables are cut to n+1 rows, which drops the unused rows of the upper bound.
            RedimPreserveStr2(Clas, n, 6)
            RedimPreserveStr2(MC2, n, 5)
            SortAndOrderArray(0, MC2, 0)
            For i = 0 To n
                PrintLine(FileNum, MC2(i, 0) & MC2(i, 1) & MC2(i, 2) & MC2(i, 3) & MC2(i, 4) & MC2(i, 5))
            Next i
            PrintLine(FileNum, " ")
            PrintLine(FileNum, " " & Msg(1038, -1))
            PrintLine(FileNum, "  " & Msg(1033, -1))
            PrintLine(FileNum, "  " & Msg(1034, -1))

            PrintLine(FileNum, " ")
            NotesOnTypes(MC2, 0, strNote)
            For i = 0 To UBound(strNote)
                If strNote(i, 0) = "" Then Exit For
                PrintLine(FileNum, "  " & strNote(i, 0) & strNote(i, 1))
            Next i
        ElseIf FileNum <> 0 Then
            ' With no expert-class rows, only message 1053 is written.
            PrintLine(FileNum, " " & Msg(1053, -1))
        End If
        If FileNum <> 0 Then PrintLine(FileNum, " ")
    End Sub

End Module

End Namespace
