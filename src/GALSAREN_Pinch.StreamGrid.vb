Namespace Torlafen.Net
Partial Module GALSAREN_Pinch

    ''' <summary>
    ''' Adds one GridHS column for each exchanger of StrmID that is in Above2D, or in Cross2D with
    ''' its column 1 share zero and column 2 share nonzero. Stream j goes in row j + 1 because row 0
    ''' holds the exchanger names.
    ''' </summary>
    Public Sub HotstreamAbove(StrmID As String, j As Integer, i2 As Integer, Hot(,) As String, Above2D(,) As String, Cross2D(,) As String, ByRef nExchHS As Integer, ByRef GridHS(,) As String)
        Dim indH1 As Integer 'first index in array with HS
        Dim indH2 As Integer 'last index in array with HS
        Dim indHC As Integer 'index in array for StrmID in Above2D or Cross2D
        Dim a As Single 'Cp for index in the Cross2D
        Dim T As Single 'Ttarg for index in the Cross2D
        Dim ExchID As String
        Dim IDblock As String, IDunit As String

        indH1 = GetRowIdx(0, StrmID, Hot, 1)
        indH2 = GetRowLastIdx(0, StrmID, Hot, 1) 'Locating HS in Hot array

        'Processing hot stream StrmID
        For indH1 = indH2 To indH1 Step -1
            ' Rows between the first and last match may belong to other streams.
            If Hot(indH1, 1) = StrmID Then
                ExchID = Hot(indH1, 0)

                indHC = GetRowIdx(0, ExchID, Above2D, 0) 'If this HS is already in Above2D then it's fine 

                If indHC < 0 Then
                    indHC = GetRowIdx(0, ExchID, Cross2D, 0)
                    If indHC > -1 Then 'If HS is in Cross2D try here
                        a = Val(Cross2D(indHC, 2))
                        T = Val(Cross2D(indHC, 1))
                        ' Val gives 0 for blank or non-numeric text, so an empty share counts as
                        ' zero.
                        If a <> 0 And T = 0 Then
                            'print to GridHS array
                        Else
                            indHC = -1
                        End If
                    End If
                End If

                If indHC > -1 Then
                    nExchHS = nExchHS + 1
                    ' ReDim Preserve can grow only the last dimension, so i2 must equal the
                    ' current row bound of GridHS. Columns 0-3 hold the stream data from
                    ' PrepareGridHS, so exchanger columns start at 4.
                    ReDim Preserve GridHS(i2, 3 + nExchHS)
                    SplitExchName(ExchID, IDblock, IDunit)
                    GridHS(0, 3 + nExchHS) = IDblock
                    GridHS(j + 1, 3 + nExchHS) = IDblock
                End If
            End If
        Next 'Next indH1
    End Sub

    ''' <summary>
    ''' Writes into the single column PinchColHS, so nExchHS is not changed. Rows are scanned from
    ''' last to first and each match overwrites the cell, so the first matching Hot row wins.
    ''' </summary>
    Public Sub HotstreamCross(StrmID As String, j As Integer, PinchColHS As Integer, i2 As Integer, Hot(,) As String, Above2D(,) As String, Cross2D(,) As String, ByRef nExchHS As Integer, ByRef GridHS(,) As String)
        Dim indH1 As Integer 'first index in array with HS
        Dim indH2 As Integer 'last index in array with HS
        Dim indHC As Integer 'index in array for StrmID in Cross2D
        Dim a As Single 'Cp for index in the Cross2D
        Dim T As Single 'Ttarg for index in the Cross2D
        Dim ExchID As String
        Dim IDblock As String, IDunit As String

        indH1 = GetRowIdx(0, StrmID, Hot, 1)
        indH2 = GetRowLastIdx(0, StrmID, Hot, 1) 'Locating HS in Hot array

        'Processing hot stream StrmID
        For indH1 = indH2 To indH1 Step -1
            If Hot(indH1, 1) = StrmID Then
                ExchID = Hot(indH1, 0)

                'If HS is crossing the pinch point - print to GridHS array
                indHC = GetRowIdx(0, ExchID, Cross2D, 0)
                If indHC > -1 Then 'If it IS among CP entries - the end is below
                    a = Val(Cross2D(indHC, 2))
                    T = Val(Cross2D(indHC, 1))
                    If a <> 0 And T <> 0 Then
                    Else
                        indHC = -1
                    End If
                End If

                If indHC > -1 Then
                    SplitExchName(ExchID, IDblock, IDunit)
                    GridHS(j + 1, PinchColHS) = IDblock
                End If
            End If
        Next 'Next indH1
    End Sub

    ''' <summary>
    ''' Takes Cross2D entries with column 2 zero and column 1 nonzero, or any entry found in
    ''' Under2D.
    ''' </summary>
    Public Sub HotstreamUnder(StrmID As String, j As Integer, i2 As Integer, Hot(,) As String, Cross2D(,) As String, Under2D(,) As String, ByRef nExchHS As Integer, ByRef GridHS(,) As String)
        Dim indH1 As Integer 'first index in array with HS
        Dim indH2 As Integer 'last index in array with HS
        Dim indHC As Integer 'index in array for StrmID in Cross2D
        Dim a As Single 'Cp for index in the Cross2D
        Dim T As Single 'Ttarg for index in the Cross2D
        Dim ExchID As String
        Dim IDblock As String, IDunit As String

        indH1 = GetRowIdx(0, StrmID, Hot, 1)
        indH2 = GetRowLastIdx(0, StrmID, Hot, 1) 'Locating HS in Hot array

        'Processing hot stream StrmID
        For indH1 = indH2 To indH1 Step -1
            If Hot(indH1, 1) = StrmID Then
                ExchID = Hot(indH1, 0)

                indHC = GetRowIdx(0, ExchID, Cross2D, 0)
                If indHC > -1 Then 'If it IS among CP entries - the end is below
                    a = Val(Cross2D(indHC, 2))
                    T = Val(Cross2D(indHC, 1))
                    If a = 0 And T <> 0 Then
                    Else
                        indHC = -1
                    End If
                End If
                'Seek in Under2D separately if already found in Cross2D: in that case accpt is not true
                If indHC < 0 Then _
                indHC = GetRowIdx(0, ExchID, Under2D, 0)

                'Printing to GridHS
                If indHC > -1 Then
                    nExchHS = nExchHS + 1
                    ReDim Preserve GridHS(i2, 3 + nExchHS)
                    SplitExchName(ExchID, IDblock, IDunit)
                    GridHS(0, 3 + nExchHS) = IDblock
                    GridHS(j + 1, 3 + nExchHS) = IDblock
                End If
            End If
        Next 'Next indH1
    End Sub

    ''' <summary>
    ''' In Cold, column 4 is the stream ID and column 0 the exchanger. The cold shares are in
    ''' Cross2D columns 3 and 4, and the first matching row wins the PinchColHS cell.
    ''' </summary>
    Public Sub ColdstreamCross(StrmID As String, j As Integer, PinchColHS As Integer, i2 As Integer, Cold(,) As String, Above2D(,) As String, Cross2D(,) As String, ByRef nExchCS As Integer, ByRef GridCS(,) As String)
        Dim indC1 As Integer 'first index in array with CS
        Dim indC2 As Integer 'last index in array with CS
        Dim indCC As Integer 'index in array for StrmID in Cross2D
        Dim a As Single 'Cp for index in the Cross2D
        Dim T As Single 'Ttarg for index in the Cross2D
        Dim ExchID As String
        Dim IDblock As String, IDunit As String
        indC1 = GetRowIdx(0, StrmID, Cold, 4)
        indC2 = GetRowLastIdx(0, StrmID, Cold, 4) 'Locating CS in Cold array

        'Going along the CS streams
        For indC2 = indC2 To indC1 Step -1
            If Cold(indC2, 4) = StrmID Then
                ExchID = Cold(indC2, 0)

                'If the CS is crossing the pinch - print it to GridCS array
                indCC = GetRowIdx(0, ExchID, Cross2D, 0) 'If this CS is also crossing - label it
                If indCC > -1 Then
                    a = Val(Cross2D(indCC, 4))
                    T = Val(Cross2D(indCC, 3))
                    If a <> 0 And T <> 0 Then
                    Else
                        indCC = -1
                    End If
                End If

                'Printing to GridCS if CS found in Cross2D
                If indCC > -1 Then
                    SplitExchName(ExchID, IDblock, IDunit)
                    ExchID = IDblock
                    ' For ENVIRON blocks the unit name is written instead of the block name.
                    If IDblock = "ENVIRON" Then ExchID = IDunit
                    GridCS(1 + j, PinchColHS) = ExchID
                End If
            End If
        Next 'Next indC2
    End Sub

    Public Sub ColdstreamUnder(StrmID As String, j As Integer, i2 As Integer, Cold(,) As String, Cross2D(,) As String, Under2D(,) As String, ByRef nExchCS As Integer, ByRef GridCS(,) As String)
        Dim indC1 As Integer 'first index in array with CS
        Dim indC2 As Integer 'last index in array with CS
        Dim indCC As Integer 'index in array for StrmID in Cross2D
        Dim a As Single 'Cp for index in the Cross2D
        Dim T As Single 'Ttarg for index in the Cross2D
        Dim ExchID As String
        Dim IDblock As String, IDunit As String
        indC1 = GetRowIdx(0, StrmID, Cold, 4)
        indC2 = GetRowLastIdx(0, StrmID, Cold, 4) 'Locating CS in Cold array

        'Going along the CS streams
        For indC2 = indC2 To indC1 Step -1
            If Cold(indC2, 4) = StrmID Then
                ExchID = Cold(indC2, 0)

                indCC = GetRowIdx(0, ExchID, Cross2D, 0)
                If indCC > -1 Then
                    a = Val(Cross2D(indCC, 4))
                    T = Val(Cross2D(indCC, 3))
                    If a = 0 And T <> 0 Then
                    Else
                        indCC = -1
                    End If
                End If
                'Seek in Under2D separately if already found in Cross2D: in that case accpt is not true
                If indCC < 0 Then _
                indCC = GetRowIdx(0, ExchID, Under2D, 0)

                'Printing to GridCS
                If indCC > -1 Then
                    nExchCS = nExchCS + 1
                    ReDim Preserve GridCS(i2, 3 + nExchCS)
                    SplitExchName(ExchID, IDblock, IDunit)
                    ExchID = IDblock
                    If IDblock = "ENVIRON" Then ExchID = IDunit
                    GridCS(0, 3 + nExchCS) = ExchID
                    GridCS(1 + j, 3 + nExchCS) = ExchID
                End If
            End If
        Next 'Next indC2
    End Sub

    ''' <summary>
    ''' Row 0 is the header; rows 1 to n take one stream each from ListHS. GridHS must already have
    ''' at least UBound(ListHS) + 2 rows and 4 columns. Tsupply comes from the last Hot row of the
    ''' stream and Ttarget from the first.
    ''' </summary>
    Public Sub PrepareGridHS(ForGrid2D(,) As String, Hot(,) As String, ListHS() As String, ByRef nHot As Integer, ByRef GridHS(,) As String)
        Dim indH1 As Integer, indH2 As Integer, i As Integer
        Dim StrmID As String
        Dim ID1 As String, ID2 As String
        nHot = 0
        GridHS(0, 0) = "EXCH"

        'Adding entries to GridHS: end-points of the HS listed in Hot array
        For i = 0 To UBound(ListHS)
            StrmID = ListHS(i)
            indH1 = GetRowIdx(0, StrmID, Hot, 1)
            indH2 = GetRowLastIdx(0, StrmID, Hot, 1) 'Locating HS in Hot array

            'Two last parameteres in the HS entry of the GridHS
            nHot = nHot + 1
            GridHS(nHot, 0) = "HS"
            GridHS(nHot, 1) = StrmID
            ' Str(Val()) turns blank or non-numeric text into " 0".
            GridHS(nHot, 2) = Str(Val(Hot(indH2, 2))) 'Tsupply
            GridHS(nHot, 3) = Str(Val(Hot(indH1, 3))) 'Ttarget
        Next i

        For i = 0 To UBound(ForGrid2D)
            Call SplitExchName(ForGrid2D(i, 0), ID1, ID2)
            If ID1 <> "" Then Exit For
        Next i
    End Sub

    Public Sub PrepareGridCS(ForGrid2D(,) As String, Cold(,) As String, ListCS() As String, ByRef nCold As Integer, ByRef GridCS(,) As String)
        Dim indC1 As Integer, indC2 As Integer, i As Integer
        Dim StrmID As String
        Dim ID1 As String, ID2 As String
        nCold = 0
        GridCS(0, 0) = "EXCH"

        For i = 0 To UBound(ListCS)
            StrmID = ListCS(i)
            indC1 = GetRowIdx(0, StrmID, Cold, 4)
            indC2 = GetRowLastIdx(0, StrmID, Cold, 4) 'Locating CS in Cold array

            'Filling the last two fields of GridCS(i,j)
            nCold = nCold + 1
            GridCS(nCold, 0) = "CS"
            GridCS(nCold, 1) = StrmID
            ' Copied as text without Str(Val()), so blanks stay blank.
            GridCS(nCold, 2) = Cold(indC2, 6) 'Ttarget
            GridCS(nCold, 3) = Cold(indC1, 5) 'Tsupply
        Next i

        For i = 0 To UBound(ForGrid2D)
            Call SplitExchName(ForGrid2D(i, 0), ID1, ID2)
            If ID2 <> "" Then
                nCold = nCold + 1
                Exit For
            End If
        Next i
    End Sub

    Public Sub PrepareGrid(Exch2D(,) As String, PinchNum As Integer, tpHS() As Double, tpCS() As Double, ByRef ForGrid2D(,) As String, ByRef Under2D(,) As String, ByRef Cross2D(,) As String, ByRef Above2D(,) As String)
        'Returning the exchanger coordinates: Tsupply, Ttarget, Cp, if available
        Dim i As Integer, k As Integer, indEx As Integer, in1 As Integer, in2 As Integer, j As Integer, Ncols As Integer
        Dim HC As Single, CC As Single, Hthr As Single, Cthr As Single
        Dim indC01 As Integer, indC02 As Integer, indC03 As Integer, indC1 As Integer
        Dim eH As Double, eC As Double
        Dim ExchID As String, StrmType As String, StrmID As String
        Dim C As String, H As String
        Dim ArrC() As String, ArrH() As String
        Dim CC2D(,) As String, HC2D(,) As String, NC2D(,) As String, Zero As Single
        ' PinchNum counts from 1, while tpHS and tpCS are indexed from 0.
        Dim j10 As Integer = PinchNum - 1
        'Zero - accuracy: all the differences smaller than it - becomes zero

        '1. Copying Exch2D and adjutinh the columns, assigning HC and CC to HS and CS
        indEx = UBound(Exch2D, 1) : Ncols = UBound(Exch2D, 2) + 5
        ' ReDim Preserve can change only the last dimension, so ForGrid2D must arrive unallocated
        ' or already with indEx + 1 rows. Columns up to 11 are written and Exch2D column 6 is
        ' read, so Exch2D needs at least 7 columns; Ncols is then at least 11.
        ReDim Preserve ForGrid2D(indEx, Ncols)

        ' Layout: column 0 is the exchanger ID, 1-3 the hot side (Exch2D columns 2, 4, 5), 4-6 the
        ' cold side, 7 the Exch2D column 6 value, and 8-11 the shares filled by PrepareExch.
        For i = 0 To indEx
            StrmType = Exch2D(i, 1)
            ForGrid2D(i, 0) = Exch2D(i, 0)
            If StrmType = "HS" Then
                ForGrid2D(i, 1) = Exch2D(i, 2)
                ForGrid2D(i, 2) = Exch2D(i, 4)
                ForGrid2D(i, 3) = Exch2D(i, 5)
                ForGrid2D(i, 4) = ""
                ForGrid2D(i, 5) = ""
                ForGrid2D(i, 6) = ""
            ElseIf StrmType = "CS" Then
                ForGrid2D(i, 1) = ""
                ForGrid2D(i, 2) = ""
                ForGrid2D(i, 3) = ""
                ForGrid2D(i, 4) = Exch2D(i, 2)
                ForGrid2D(i, 5) = Exch2D(i, 4)
                ForGrid2D(i, 6) = Exch2D(i, 5)
            End If
            ForGrid2D(i, 7) = Exch2D(i, 6)
            ForGrid2D(i, 8) = ""
            ForGrid2D(i, 9) = ""
            ForGrid2D(i, 10) = ""
            ForGrid2D(i, 11) = ""
        Next

        For i = 0 To indEx
            ExchID = ForGrid2D(i, 0)
            Call PrepareExch(ExchID, i, j10, tpHS, tpCS, ForGrid2D)
        Next i

        'Producing the list of all exchangers
        Dim ListExch() As String
        For i = 0 To indEx
            ExchID = ForGrid2D(i, 0)
            Call EnhanceVectorU(ListExch, ExchID)
        Next i

        ' Sized for every row before merging, which bounds the number of rows left after it.
        ReDim CC2D(indEx, 4)
        ReDim HC2D(indEx, 4)
        ReDim NC2D(indEx, 4)

        ' This merge must run before the blank rows are removed. It reads Exch2D at ForGrid2D row
        ' indices, which match only while ForGrid2D is still a row-for-row copy. Only the first
        ' and last rows of an ID are merged; any rows between them stay as separate entries.
        For k = 0 To UBound(ListExch)
            ExchID = ListExch(k)
            indC01 = GetRowIdx(0, ExchID, ForGrid2D, 0)
            indC02 = -1
            If indC01 >= 0 Then
                indC02 = GetRowLastIdx(0, ExchID, ForGrid2D, 0)
                If indC02 > indC01 Then
                    If ForGrid2D(indC02, 1) <> "" Then
                        StrmType = "HS"
                        ForGrid2D(indC01, 1) = Exch2D(indC02, 2)
                        ForGrid2D(indC01, 2) = Exch2D(indC02, 4)
                        ForGrid2D(indC01, 3) = Exch2D(indC02, 5)
                        ForGrid2D(indC01, 8) = ForGrid2D(indC02, 8)
                        ForGrid2D(indC01, 9) = ForGrid2D(indC02, 9)
                    ElseIf ForGrid2D(indC02, 4) <> "" Then
                        StrmType = "CS"
                        ForGrid2D(indC01, 4) = Exch2D(indC02, 2)
                        ForGrid2D(indC01, 5) = Exch2D(indC02, 4)
                        ForGrid2D(indC01, 6) = Exch2D(indC02, 5)
                        ForGrid2D(indC01, 10) = ForGrid2D(indC02, 10)
                        ForGrid2D(indC01, 11) = ForGrid2D(indC02, 11)
                    End If
                    ' A blank ID marks the row for removal by the compaction below.
                    ForGrid2D(indC02, 0) = ""
                End If
            End If
        Next k

        'Deleting the blank rows
        indC01 = -1
        ' Copying down in place works because the target row indC01 never exceeds the source row
        ' i.
        For i = 0 To indEx
            If ForGrid2D(i, 0) <> "" Then
                indC01 = indC01 + 1
                For j = 0 To Ncols : ForGrid2D(indC01, j) = ForGrid2D(i, j) : Next j
            End If
        Next i

        'Special case - empty output
        If indC01 = -1 Then
            ' ReDim cannot make a zero-row array, so an empty result is one blank row.
            ReDim ForGrid2D(0, Ncols)
        Else
            RedimPreserveStr2(ForGrid2D, indC01, Ncols)
        End If

        'Arrays for checking the exchangers to be removed from fGrid if Cp=0
        Dim Zero3 As Single = 0.001, StrmID2 As String
        indC01 = -1 : indC02 = -1 : indC03 = -1

        For i = 0 To UBound(ForGrid2D)
            StrmID = ForGrid2D(i, 0)
            StrmType = ForGrid2D(i, 1)
            StrmID2 = ForGrid2D(i, 4)

            HC = CSng(Val(ForGrid2D(i, 8)))
            CC = CSng(Val(ForGrid2D(i, 9)))
            Cthr = CSng(Val(ForGrid2D(i, 10)))
            Hthr = CSng(Val(ForGrid2D(i, 11)))
            ' This test must come first: an exchanger whose four shares are all near zero is zeroed and
            ' kept out of all three tables, rather than caught by the exact-zero test for the
            ' above case.
            If Math.Abs(CC) + Math.Abs(HC) + Math.Abs(Hthr) + Math.Abs(Cthr) < Zero3 Then
                ForGrid2D(i, 8) = "0" : ForGrid2D(i, 9) = "0" : ForGrid2D(i, 10) = "0" : ForGrid2D(i, 11) = "0"

                'Seeking this exchanger in the Exch2D and removign its heat
                indC1 = GetRowIdx(0, StrmID, Exch2D, 0)
                ' Elements of Exch2D change in the caller's array even though it is passed ByVal.
                ' Both the first and last rows are zeroed because the merge left one ForGrid2D row
                ' for up to two Exch2D rows.
                Exch2D(indC1, 6) = "0" 'Removing its heat from Exch2D

                'Repeting the same procedure for all DOTTED sections
                indC1 = GetRowLastIdx(0, StrmID, Exch2D, 0)
                Exch2D(indC1, 6) = "0" 'Removing its heat from Exch2D

            ElseIf HC = 0 And Cthr = 0 Then
                'Above the pinch
                indC03 = indC03 + 1
                ' The shares are compared to zero exactly, in Single. Columns 8 and 10 both zero
                ' means the hot part at or below tpHS and the cold part at or below tpCS are
                ' empty.
                NC2D(indC03, 0) = ForGrid2D(i, 0)
                NC2D(indC03, 1) = ForGrid2D(i, 8)
                NC2D(indC03, 2) = ForGrid2D(i, 9)
                NC2D(indC03, 3) = ForGrid2D(i, 10)
                NC2D(indC03, 4) = ForGrid2D(i, 11)

            ElseIf CC = 0 And Hthr = 0 Then
                'Under the pinch
                indC01 = indC01 + 1
                ' Columns 9 and 11 both zero: nothing lies above the pinch temperature on either
                ' side.
                CC2D(indC01, 0) = ForGrid2D(i, 0)
                CC2D(indC01, 1) = ForGrid2D(i, 8)
                CC2D(indC01, 2) = ForGrid2D(i, 9)
                CC2D(indC01, 3) = ForGrid2D(i, 10)
                CC2D(indC01, 4) = ForGrid2D(i, 11)

            Else
                'Crossing the pinch
                indC02 = indC02 + 1
                HC2D(indC02, 0) = ForGrid2D(i, 0)
                HC2D(indC02, 1) = ForGrid2D(i, 8)
                HC2D(indC02, 2) = ForGrid2D(i, 9)
                HC2D(indC02, 3) = ForGrid2D(i, 10)
                HC2D(indC02, 4) = ForGrid2D(i, 11)
            End If
        Next i

        If indC01 = -1 Then ReDim CC2D(0, 4)
        If indC02 = -1 Then ReDim HC2D(0, 4)
        If indC03 = -1 Then ReDim NC2D(0, 4)

        ' CC2D becomes Under2D, HC2D becomes Cross2D and NC2D becomes Above2D. In all three,
        ' columns 1-4 hold ForGrid2D columns 8-11.
        RedimPreserveStr2(CC2D, indC01, 4) : Call CopyMatr(CC2D, Under2D)
        RedimPreserveStr2(HC2D, indC02, 4) : Call CopyMatr(HC2D, Cross2D)
        RedimPreserveStr2(NC2D, indC03, 4) : Call CopyMatr(NC2D, Above2D)


    End Sub

    ''' <summary>
    ''' Splits the column 7 value of row i at tpHS(PinchPos) for a hot side or tpCS(PinchPos) for a
    ''' cold side, in proportion to the temperature span. Columns 8 and 9 take the hot parts, 10 and
    ''' 11 the cold parts; the part at or below the pinch temperature always goes to the first
    ''' column of each pair.
    ''' </summary>
    Public Sub PrepareExch(ExchID As String, i As Integer, PinchPos As Integer, tpHS() As Double, tpCS() As Double, ByRef ForGrid2D(,) As String)
        Dim StrmType As String, ValCp As Double, Rat As Double, ReadOK As Boolean
        Dim Shs As Double, Thm As Double, Shc As Double, Tcd As Double

        ' With both side columns empty, StrmType stays Nothing and only column 7 is rewritten.
        If ForGrid2D(i, 1) <> "" Then
            StrmType = "HS"
        ElseIf ForGrid2D(i, 4) <> "" Then
            StrmType = "CS"
        End If

        ' If a read fails, the text is left unchanged and the Double stays 0, which then takes
        ' part in the comparisons below.
        ReadOK = IsAppDbl(ForGrid2D(i, 7), ValCp) 'Reading the current Cp value
        ' Str writes a leading space for non-negative numbers; Val ignores it when the value is
        ' read back.
        If ReadOK Then ForGrid2D(i, 7) = Str(ValCp)

        If StrmType = "HS" Then
            ReadOK = IsAppDbl(ForGrid2D(i, 2), Shs)
            If ReadOK Then ForGrid2D(i, 2) = Str(Shs)
            ReadOK = IsAppDbl(ForGrid2D(i, 3), Thm)
            If ReadOK Then ForGrid2D(i, 3) = Str(Thm)

            ' The comparisons run in Single, so a temperature equal to the pinch in Single
            ' precision falls to a whole-part branch and a split never yields a zero share. The
            ' strict tests on both sides also imply Shs > Thm, so Rat never divides by zero.
            If CSng(Thm) < CSng(tpHS(PinchPos)) And CSng(Shs) > CSng(tpHS(PinchPos)) Then
                '1. The heat needs to be aplit
                Rat = (tpHS(PinchPos) - Thm) / (Shs - Thm)
                ' Example: Shs 150, Thm 100, pinch 120, column 7 value 500. Rat = 20/50 = 0.4, so
                ' column 8 gets 200 and column 9 gets 300.
                ForGrid2D(i, 8) = Str(Rat * ValCp) : ForGrid2D(i, 9) = Str((1 - Rat) * ValCp)
            ElseIf CSng(Shs) <= CSng(tpHS(PinchPos)) Then
                'The entire is boe the pinch
                ForGrid2D(i, 8) = ForGrid2D(i, 7)
            ElseIf CSng(Thm) >= CSng(tpHS(PinchPos)) Then
                'The ENTIRE is below the pinch
                ForGrid2D(i, 9) = ForGrid2D(i, 7)
            End If


        ElseIf StrmType = "CS" Then
            ReadOK = IsAppDbl(ForGrid2D(i, 5), Shc)
            If ReadOK Then ForGrid2D(i, 5) = Str(Shc)
            ReadOK = IsAppDbl(ForGrid2D(i, 6), Tcd)
            If ReadOK Then ForGrid2D(i, 6) = Str(Tcd)

            If CSng(Shc) < CSng(tpCS(PinchPos)) And CSng(Tcd) > CSng(tpCS(PinchPos)) Then
                '1. The heat needs to be aplit
                Rat = (tpCS(PinchPos) - Shc) / (Tcd - Shc)
                ' Example: Shc 40, Tcd 90, pinch 60, value 500. Rat = 20/50 = 0.4, so column 10
                ' gets 200 and column 11 gets 300.
                ForGrid2D(i, 10) = Str(Rat * ValCp) : ForGrid2D(i, 11) = Str((1 - Rat) * ValCp)
            ElseIf CSng(Tcd) <= CSng(tpCS(PinchPos)) Then
                'The entire is boe the pinch
                ForGrid2D(i, 10) = ForGrid2D(i, 7)
            ElseIf CSng(Shc) >= CSng(tpCS(PinchPos)) Then
                'The ENTIRE is below the pinch
                ForGrid2D(i, 11) = ForGrid2D(i, 7)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the smallest gap (column 1 minus column 2) over the merged curve
    ''' points exceeds Tmin by more than Zero5. Example: gaps of 30 and 15 give Tthr = 15, so with
    ''' Tmin 10 the result is True. An exception or an empty curve gives False, with Tthr and Hthr
    ''' left at 8.0E+29 and Df as built up to that point.
    ''' </summary>
    Public Function IsThreshhold(ByVal Tmin As Double, ByVal tTI() As Double, ByVal eHC() As Double, ByVal eCC() As Double,
     ByRef Tthr As Double, ByRef Hthr As Double, ByRef Df(,) As Double) As Boolean
        'Returns TRUE if Tmin can be increased. Df contains the updated values of the Cummulative {Heat-Area} curve for new Tmin

        Dim i As Integer, j As Integer, nCC As Integer, nHC As Integer
        Dim nch As Integer, iPH As Integer, iPC As Integer, spH As Double, spC As Double
        Dim Tch As Double, Hch As Double
        Dim HCorig As Boolean
        Dim CCIsolatedorig As Boolean
        Dim Merged As Boolean
        Dim CCCurve(,) As String
        Dim HCCurve(,) As Double
        Dim CCIsolated(,) As Double
        Dim TH As Single
        Dim HH2D(,) As Single, CC2D(,) As Single
        Dim DFj(,) As Double

        ReDim Df(0, 3)
        Tthr = 8.0E+29 : Hthr = 8.0E+29

        Try
            'Processing the original coldstream without curtain the Cold Composite
            Call GetCCs(Tmin, tTI, eHC, eCC, CCCurve)

            'Setting the HC to local variables instead of arrays (interpolating if necessary)

            Dim nTI As Integer, nHCmax As Integer, nHC1 As Integer
            Dim H As Double
            nTI = UBound(tTI, 1)

            'HC
            Dim HCj(,) As Double
            Dim I1j(,) As Double

            ReDim HCj(nTI, 2) : ReDim I1j(nTI, 2)
            nHC = -1 : nCC = -1

            ' Only CCCurve rows with a value in column 1 (column 3 below) are kept, so the two
            ' curves may have different point counts. CDbl throws on non-numeric text, which ends
            ' in the Catch and False.
            For i = 0 To nTI
                If CCCurve(i, 1) <> "" Then
                    nCC = nCC + 1
                    HCj(nCC, 0) = CDbl(CCCurve(i, 1))
                    HCj(nCC, 1) = CDbl(CCCurve(i, 0))
                    HCj(nCC, 2) = 8.0E+29
                End If
            Next i
            ' Exit Function here returns the default False.
            If nCC > -1 Then RedimPreserveDbl2(HCj, nCC, 2) Else Exit Function

            'Setting the initial area to the cold curve
            nCC = -1
            For i = 0 To nTI
                If CCCurve(i, 3) <> "" Then
                    nCC = nCC + 1
                    I1j(nCC, 0) = CDbl(CCCurve(i, 3))
                    I1j(nCC, 1) = 8.0E+29
                    I1j(nCC, 2) = CDbl(CCCurve(i, 2))
                End If
            Next i
            If nCC > -1 Then RedimPreserveDbl2(I1j, nCC, 2) Else Exit Function

            nCC = UBound(HCj, 1) : nHC = UBound(I1j, 1)
            ReDim CC2D(nCC, 2) : ReDim HH2D(nHC, 2)
            Dim diHH As Single, diCC As Single, biHH As Single, biCC As Single
            Dim Fphi(,) As Double, CCj2D(,) As Double, Mergedf(,) As Double

            '-------------------------Major settings for all j-intervals ----------------------------
            For i = nCC To 0 Step -1
                'Taking each interval from the HC composite and checking if any of the lines pass through it
                H = HCj(i, 0) : TH = CSng(H)
                ' I1j is taken to be ascending in column 0. Its first and last keys serve as the
                ' range bounds, and the search stops at the first segment containing TH. HCj
                ' points outside the range keep 8.0E+29 in column 2.
                HH2D(0, 0) = I1j(0, 0) : HH2D(nHC, 0) = I1j(nHC, 0)

                If TH < HH2D(0, 0) Or TH > HH2D(nHC, 0) Then
                    'NOT WITHIN BOUNDS
                ElseIf Math.Abs(TH - HH2D(0, 0)) < CSng(Zero5) Then
                    'BOUNDARY POINTS - ENTITY REMAINS WHERE IT WAS ORIGINALLY
                    HCj(i, 2) = I1j(0, 2)
                Else
                    For j = 1 To nHC
                        'Going along cold curve components
                        HH2D(j - 1, 0) = I1j(j - 1, 0) : HH2D(j - 0, 0) = I1j(j - 0, 0)

                        'Segment of Cold curve is passing through Hot point coordinates TH
                        If TH >= HH2D(j - 1, 0) And TH <= HH2D(j, 0) Then
                            HCj(i, 2) = GetInterpol(I1j(j - 1, 2), I1j(j, 2),
                            I1j(j - 1, 0), I1j(j, 0), H)
                            Exit For
                        End If
                    Next j
                End If
            Next i 'next i: across the j-intervals

            '-------------------------Major settings for all i-intervals ----------------------------

            For i = nHC To 0 Step -1
                'Taking each interval from the CC composite and checking if any of the lines pass through it
                H = I1j(i, 0) : TH = CSng(H)
                ' Same rule with the roles swapped: HCj must be ascending in column 0.
                CC2D(0, 0) = HCj(0, 0) : CC2D(nCC, 0) = HCj(nCC, 0)

                If TH < CC2D(0, 0) Or TH > CC2D(nCC, 0) Then
                    'NOT WITHIN BOUNDS
                ElseIf Math.Abs(TH - CC2D(0, 0)) < CSng(Zero5) Then
                    'BOUNDARY POINTS - ENTITY REMAINS WHERE IT WAS ORIGINALLY
                    I1j(i, 1) = HCj(0, 1)
                Else
                    For j = 1 To nCC
                        'Going along hot curve components
                        CC2D(j - 1, 0) = HCj(j - 1, 0) : CC2D(j - 0, 0) = HCj(j - 0, 0)

                        'Segment of Hot curve is passing through Cold point coordinates TH
                        If TH >= CC2D(j - 1, 0) And TH <= CC2D(j, 0) Then
                            I1j(i, 1) = GetInterpol(HCj(j - 1, 1), HCj(j, 1),
                                HCj(j - 1, 0), HCj(j, 0), H)
                            Exit For
                        End If
                    Next j
                End If
            Next i 'next i: across the i-intervals

            'Removing the composite entries where cold/hot composite point does not fall
            For j = nCC To 0 Step -1
                ' Deleting from the end keeps the indices still to be visited valid.
                If IsValMissing(HCj(j, 2)) Then
                    DelArrayRows(HCj, j, 1) : nCC = nCC - 1
                End If
            Next j

            For i = nHC To 0 Step -1
                If IsValMissing(I1j(i, 1)) Then
                    DelArrayRows(I1j, i, 1) : nHC = nHC - 1
                End If
            Next i

            'Adding the FCp interlacing values to HA values
            MergedF = MergeMatrices(HCj, I1j, Merged)
            If MatrixOrdered(0, 5, MergedF, Fphi) Then
            End If

            nCC = UBound(Fphi, 1) : nHC = UBound(Fphi, 2) + 1
            ReDim Df(nCC, nHC)

            ' spH starts from row 0. The strict > in Single keeps the first row on ties.
            spH = Fphi(0, 1) - Fphi(0, 2) : Hch = Fphi(0, 0)
            For i = 0 To nCC
                'Searching through HC-A pairs
                For j = 0 To nHC - 1
                    Df(i, j) = Fphi(i, j)
                Next j

                Df(i, nHC) = Df(i, 1) - Df(i, 2)

                'Searching for and remembering the minimum
                If CSng(spH) > CSng(Df(i, nHC)) Then
                    spH = Df(i, nHC) : Hch = Df(i, 0)
                End If
            Next i

            'Removing the repeated rows
            For i = nCC - 1 To 0 Step -1
                ' This runs after the minimum search, so removing duplicates cannot change Tthr.
                ' Keys equal in Single count as duplicates and the first of each run is kept.
                ' Going backwards keeps i + 1 in range as rows are removed.
                If CSng(Df(i, 0)) = CSng(Df(i + 1, 0)) Then
                    DelArrayRows(Df, i + 1, 1)
                    nCC = nCC - 1
                End If
            Next i

            ' Both outputs are rounded to Single precision.
            Tthr = CSng(spH) : Hthr = CSng(Hch)
            Return (Tthr - Tmin) > Zero5

        Catch ex As Exception

        Finally

        End Try

        'Reading the composite curves: otherwise - quit the procedure
        Return False

    End Function

    Public Sub HeatCurves(ByVal nTI As Integer, tTI() As Double, ByRef iHC1 As Integer, ByRef iHC2 As Integer, ByRef SumHC As Double,
                          ByRef eHC() As Double, ByRef iCC1 As Integer, ByRef iCC2 As Integer, ByRef SumCC As Double,
                          ByRef eCC() As Double, ByRef eSurp() As Double, ByRef Typ As Integer)

        'Calculates the heat and the area for the specified temperature interval provided the derivatives of Hot-, Cold-curves are defined

        'Sub Integrates the dcdt() and dhdt() curves separately over tTI() interval
        Dim HA1 As Double, CA1 As Double
        HA1 = 0 : CA1 = 0 : Typ = -1

        ' Exactly one branch runs: once the first two fail, iCC2 is either <= iHC1 or greater. The
        ' Typ set by the called sub is overwritten with 10, 11 or 20 in the first three branches
        ' and kept only in the last.
        If iCC1 > iHC2 Then
            Call NonOverlappingCurves(nTI, tTI, iHC1, iHC2, HA1, SumHC, eHC, iCC1, iCC2, CA1, SumCC, eCC, eSurp, Typ)
            Typ = 10 'NonOverlapping
        ElseIf iCC1 = iHC2 Then
            Call OverlappingCurves(nTI, tTI, iHC1, iHC2, HA1, SumHC, eHC, iCC1, iCC2, CA1, SumCC, eCC, eSurp, Typ)
            Typ = 11 'Touching
        ElseIf iCC2 <= iHC1 Then
            Call OverlappingCurves(nTI, tTI, iHC1, iHC2, HA1, SumHC, eHC, iCC1, iCC2, CA1, SumCC, eCC, eSurp, Typ)
            Typ = 20 'TwoUnitsOverlap
        ElseIf iCC2 > iHC1 Then
            Call OverlappingCurves(nTI, tTI, iHC1, iHC2, HA1, SumHC, eHC, iCC1, iCC2, CA1, SumCC, eCC, eSurp, Typ)
        End If
    End Sub


End Module
End Namespace
