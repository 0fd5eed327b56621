' Builds the row array utpEX.ArrM for one result sheet, chosen by the sheet type QTP, by reading
' values from the shared BDT data and the solver statistics in SLV. Each case walks the names in
' utpEX.Nm from index 1, finds each name's position in the matching BDT list, and appends a row at
' the zero-based counter ii. A row has ten columns: name, description, class, input value, error
' type, output value, absolute error, unit, input tag and estimated tag. The arrays are sized
' first through M58_History.DimExcArrays, and the reaction case sizes them again; only the
' concentration case trims them afterwards. utpEX is passed ByRef, so the caller gets the filled
' arrays, the sheet name in TabM and the last unit and component name written.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient

Imports System.Net.NetworkInformation

Imports System.Runtime.ExceptionServices
Imports Microsoft.VisualBasic.Logging
Imports System.Security.Cryptography


Namespace Torlafen.Net
Partial Module M50_Excel


    ''' <summary>
    ''' CID means different things by case: the component index for concentrations, an index into
    ''' utpEX.Nm for reactions, and a selector between total and component balances for imbalances.
    ''' </summary>
    Public Sub ResultsToExcel3(QTP As String, CID As Integer, ByRef utpEX As TypeEX)
        'Extract data results for a specific sheet QTP - results organized into multidimensional array

        Dim i As Integer, i1 As Integer


        ' h is the column count handed to the array sizing routines; each row writes columns 0
        ' through 9.
        Dim ii As Integer, j As Integer, h As Integer = 10
        'Operations for Variables
        Dim ar_let As String, Phs As Integer
        Dim RID As Integer, EID As Integer


        Dim sstm As String, sdesc As String

        Dim kph As Integer, cph As Integer

        Dim An As Integer

        Dim Tp As Integer

        Dim cm As Double

        ' Names are read from index 1, so An is the number of names and slot 0 of Nm is never
        ' used.
        An = UBound(utpEX.Nm)
        ' With no names, the method returns before TabM is set or any array is sized.
        If An <= 0 Then Exit Sub

        utpEX.TabM = QTP
        M58_History.DimExcArrays(An, h, utpEX)

        ' Rows are pre-incremented, so the first kept name lands in row 0 while names start at 1.
        ii = -1

        ' The flow cases (MF, C, HF and M) skip names whose stream symbol does not match, so they
        ' can write fewer rows than An; the other cases write one row per name.
        Select Case QTP
            Case VarTP.MF
                For i = 1 To UBound(utpEX.Nm)
                    ' i1 is the name's position in the stream arrays, and every BDT.Strm column
                    ' for this row is read at that position.
                    i1 = GetItemPosition(1, utpEX.Nm(i), BDT.Strm.ID)
                    ar_let = GetStrmSymbol(i1)

                    If ar_let = VarTP.MF Then
                        ' The unit is rebuilt for each kept stream from its flow basis, so after
                        ' the loop utpEX.Ut holds the unit of the last kept row.
                        kph = BDT.FlowBas(i1)
                        utpEX.Ut = GetStreamUnit("MF", kph, True)

                        ii = ii + 1
                        utpEX.ArrM(ii, 0) = BDT.Strm.ID(i1)           'Item Name
                        utpEX.ArrM(ii, 1) = BDT.Strm.Desc(i1)         'Description
                        utpEX.ArrM(ii, 2) = GetClass(QTP, i1)        'Item Class
                        utpEX.ArrM(ii, 3) = BDT.Strm.InV(i1)         'Value
                        utpEX.ArrM(ii, 4) = GetErr(BDT.Strm.Tp(i1), BDT.Strm.MErr(i1))        'Type of error
                        utpEX.ArrM(ii, 5) = BDT.Strm.OutV(i1)        'Value
                        utpEX.ArrM(ii, 6) = BDT.Strm.AbsErr(i1)      'Value
                        utpEX.ArrM(ii, 7) = utpEX.Ut                  'UNIT
                        utpEX.ArrM(ii, 8) = GetITag(QTP, i1)         'Tag input value
                        utpEX.ArrM(ii, 9) = GetETag(QTP, i1)         'Tag estimated value
                    End If
                Next i

            Case VarTP.C
                For i = 1 To UBound(utpEX.Nm)
                    i1 = GetItemPosition(1, utpEX.Nm(i), BDT.Strm.ID)

                    ar_let = GetStrmSymbol(i1)

                    ' A stream is kept only when BDT.MS maps it to itself and its symbol is not
                    ' HF; BDT.MS(i1) then becomes the first index into the BDT.C arrays, with CID
                    ' choosing the component.
                    If ((i1 = BDT.MS(i1)) AndAlso ar_let <> VarTP.HF) Then
                        cph = BDT.ConcBas(BDT.MS(i1))
                        ' The unit string is the task unit followed by the concentration unit
                        ' text, wrapped in square brackets.
                        utpEX.Ut = "[" + GetTaskUnit("C", False) + GetConcUnitsDesc(cph) + "]"

                        ii = ii + 1
                        ' The row name joins the component name and the stream ID, so NmC "A" with
                        ' stream "S1" gives "A <S1>".
                        utpEX.ArrM(ii, 0) = utpEX.NmC + " <" + BDT.Strm.ID(i1) + ">"
                        utpEX.ArrM(ii, 1) = BDT.Strm.Desc(i1)
                        utpEX.ArrM(ii, 2) = GetClass(QTP, BDT.MS(i1), CID)
                        utpEX.ArrM(ii, 3) = BDT.C.InV(BDT.MS(i1), CID)
                        utpEX.ArrM(ii, 4) = GetErr(BDT.C.Tp(BDT.MS(i1), CID), BDT.C.MErr(BDT.MS(i1), CID))
                        utpEX.ArrM(ii, 5) = BDT.C.OutV(BDT.MS(i1), CID)
                        utpEX.ArrM(ii, 6) = BDT.C.AbsErr(BDT.MS(i1), CID)
                        utpEX.ArrM(ii, 7) = utpEX.Ut
                        utpEX.ArrM(ii, 8) = GetITag(QTP, i1, CID)
                        utpEX.ArrM(ii, 9) = GetETag(QTP, i1, CID)
                    End If
                Next i

                ' Trims the arrays to the rows actually written: 5 names with 3 kept leaves ii at
                ' 2, which gives 3 rows. When nothing is kept, the size set by DimExcArrays stays.
                If ii > -1 Then M58_History.RedimExcArrays(ii + 1, h, utpEX)

            Case VarTP.HF
                For i = 1 To UBound(utpEX.Nm)
                    i1 = GetItemPosition(1, utpEX.Nm(i), BDT.Strm.ID)
                    ar_let = GetStrmSymbol(i1)

                    ' The same layout as the MF case, but it keeps only streams whose symbol is
                    ' HF.
                    If ar_let = VarTP.HF Then
                        kph = BDT.FlowBas(i1)
                        utpEX.Ut = GetStreamUnit("HF", kph, True)

                        ii = ii + 1
                        utpEX.ArrM(ii, 0) = BDT.Strm.ID(i1)             'Item Name
                        utpEX.ArrM(ii, 1) = BDT.Strm.Desc(i1)          'Description
                        utpEX.ArrM(ii, 2) = GetClass(QTP, i1)          'Item Class
                        utpEX.ArrM(ii, 3) = BDT.Strm.InV(i1)           'Value
                        utpEX.ArrM(ii, 4) = GetErr(BDT.Strm.Tp(i1), BDT.Strm.MErr(i1))        'Type of error
                        utpEX.ArrM(ii, 5) = BDT.Strm.OutV(i1)          'Value
                        utpEX.ArrM(ii, 6) = BDT.Strm.AbsErr(i1)        'Value
                        utpEX.ArrM(ii, 7) = utpEX.Ut                    'UNIT
                        utpEX.ArrM(ii, 8) = GetITag(QTP, i1)           'Tag input value
                        utpEX.ArrM(ii, 9) = GetETag(QTP, i1)           'Tag estimated value
                    End If
                Next i

            ' The T, P, X and Eps cases have no filter and never set utpEX.Ut, so column 7 holds
            ' whatever unit utpEX carried when the method was called.
            Case VarTP.T
                For i = 1 To UBound(utpEX.Nm)
                    i1 = GetItemPosition(1, utpEX.Nm(i), BDT.T.ID)

                    ii = ii + 1
                    utpEX.ArrM(ii, 0) = BDT.T.ID(i1)               'Item Name
                    utpEX.ArrM(ii, 1) = BDT.T.Desc(i1)           'Description
                    utpEX.ArrM(ii, 2) = GetClass(QTP, i1)        'Item Class
                    utpEX.ArrM(ii, 3) = BDT.T.InV(i1)          'Value
                    utpEX.ArrM(ii, 4) = GetErr(BDT.T.Tp(i1), BDT.T.MErr(i1))        'Type of error
                    utpEX.ArrM(ii, 5) = BDT.T.OutV(i1)         'Value
                    utpEX.ArrM(ii, 6) = BDT.T.AbsErr(i1)       'Value
                    utpEX.ArrM(ii, 7) = utpEX.Ut                 'UNIT
                    utpEX.ArrM(ii, 8) = GetITag(QTP, i1)       'Tag input value
                    utpEX.ArrM(ii, 9) = GetETag(QTP, i1)       'Tag estimated value
                Next i

            Case VarTP.P
                For i = 1 To UBound(utpEX.Nm)
                    i1 = GetItemPosition(1, utpEX.Nm(i), BDT.P.ID)

                    ii = ii + 1
                    utpEX.ArrM(ii, 0) = BDT.P.ID(i1)               'Item Name
                    utpEX.ArrM(ii, 1) = BDT.P.Desc(i1)           'Description
                    utpEX.ArrM(ii, 2) = GetClass(QTP, i1)        'Item Class
                    utpEX.ArrM(ii, 3) = BDT.P.InV(i1)          'Value
                    utpEX.ArrM(ii, 4) = GetErr(BDT.P.Tp(i1), BDT.P.MErr(i1))        'Type of error
                    utpEX.ArrM(ii, 5) = BDT.P.OutV(i1)         'Value
                    utpEX.ArrM(ii, 6) = BDT.P.AbsErr(i1)       'Value
                    utpEX.ArrM(ii, 7) = utpEX.Ut                 'UNIT
                    utpEX.ArrM(ii, 8) = GetITag(QTP, i1)       'Tag input value
                    utpEX.ArrM(ii, 9) = GetETag(QTP, i1)       'Tag estimated value
                Next i

            Case VarTP.X
                For i = 1 To UBound(utpEX.Nm)
                    i1 = GetItemPosition(1, utpEX.Nm(i), BDT.X.ID)

                    ii = ii + 1
                    utpEX.ArrM(ii, 0) = BDT.X.ID(i1)               'Item Name
                    utpEX.ArrM(ii, 1) = BDT.X.Desc(i1)           'Description
                    utpEX.ArrM(ii, 2) = GetClass(QTP, i1)        'Item Class
                    utpEX.ArrM(ii, 3) = BDT.X.InV(i1)          'Value
                    utpEX.ArrM(ii, 4) = GetErr(BDT.X.Tp(i1), BDT.X.MErr(i1))        'Type of error
                    utpEX.ArrM(ii, 5) = BDT.X.OutV(i1)         'Value
                    utpEX.ArrM(ii, 6) = BDT.X.AbsErr(i1)       'Value
                    utpEX.ArrM(ii, 7) = utpEX.Ut                 'UNIT
                    utpEX.ArrM(ii, 8) = GetITag(QTP, i1)       'Tag input value
                    utpEX.ArrM(ii, 9) = GetETag(QTP, i1)       'Tag estimated value
                Next i

            Case VarTP.Eps
                For i = 1 To UBound(utpEX.Nm)
                    i1 = GetItemPosition(1, utpEX.Nm(i), BDT.Eps.ID)

                    ii = ii + 1
                    utpEX.ArrM(ii, 0) = BDT.Eps.ID(i1)               'Item Name
                    utpEX.ArrM(ii, 1) = BDT.Eps.Desc(i1)           'Description
                    utpEX.ArrM(ii, 2) = GetClass(QTP, i1)        'Item Class
                    utpEX.ArrM(ii, 3) = BDT.Eps.InV(i1)          'Value
                    utpEX.ArrM(ii, 4) = GetErr(BDT.Eps.Tp(i1), BDT.Eps.MErr(i1))        'Type of error
                    utpEX.ArrM(ii, 5) = BDT.Eps.OutV(i1)         'Value
                    utpEX.ArrM(ii, 6) = BDT.Eps.AbsErr(i1)       'Value
                    utpEX.ArrM(ii, 7) = utpEX.Ut                 'UNIT
                    utpEX.ArrM(ii, 8) = GetITag(QTP, i1)       'Tag input value
                    utpEX.ArrM(ii, 9) = GetETag(QTP, i1)       'Tag estimated value
                Next i

            ' Auxiliary values can be converted to a unit named in their description. BDT.A is
            ' changed in place for the row and then restored.
            Case VarTP.V
                For i = 1 To UBound(utpEX.Nm)
                    i1 = GetItemPosition(1, utpEX.Nm(i), BDT.A.ID)

                    ii = ii + 1


                    sstm = ""
                    ' sdesc is a copy, so UnitFromDesc can change it without touching BDT.A.Desc,
                    ' which is still the text written in column 1.
                    sdesc = BDT.A.Desc(i1)   'Vozimo ga u van metode jer moze doci do promene Sdesc
                    ' sstm comes back with the unit taken from the description; when it stays
                    ' empty, the values are written unconverted and the unit is not changed.
                    Call UnitFromDesc("V", sdesc, sstm)
                    ' The original input, output and absolute error are saved here so they can be
                    ' put back after the row is written.
                    cm = BDT.A.InV(i1)

                    Dim cOutV As Double = BDT.A.OutV(i1)
                    Dim cAbsErr As Double = BDT.A.AbsErr(i1)

                    If sstm <> "" Then
                        ' The three values are converted in BDT.A itself, so the row-writing lines
                        ' below read the converted numbers.
                        BDT.A.InV(i1) = RecalcAuxValue(Tp, BDT.A.InV(i1), sstm, False)
                        BDT.A.OutV(i1) = RecalcAuxValue(Tp, BDT.A.OutV(i1), sstm, False)
                        BDT.A.AbsErr(i1) = RecalcAuxValue(Tp, BDT.A.AbsErr(i1), sstm, False)
                        ' Ut changes only for rows that have a unit in their description;
                        ' otherwise the previous row's unit carries over.
                        utpEX.Ut = String.Format("[{0}]", sstm)
                    End If

                    utpEX.ArrM(ii, 0) = BDT.A.ID(i1)               'Item Name
                    utpEX.ArrM(ii, 1) = BDT.A.Desc(i1)           'Description
                    utpEX.ArrM(ii, 2) = GetClass(QTP, i1)        'Item Class
                    utpEX.ArrM(ii, 3) = BDT.A.InV(i1)          'Value
                    utpEX.ArrM(ii, 4) = GetErr(BDT.A.Tp(i1), BDT.A.MErr(i1))        'Type of error
                    utpEX.ArrM(ii, 5) = BDT.A.OutV(i1)         'Value
                    utpEX.ArrM(ii, 6) = BDT.A.AbsErr(i1)       'Value
                    utpEX.ArrM(ii, 7) = utpEX.Ut                 'UNIT
                    utpEX.ArrM(ii, 8) = GetITag(QTP, i1)       'Tag input value
                    utpEX.ArrM(ii, 9) = GetETag(QTP, i1)       'Tag estimated value


                    ' Restoring the saved values keeps BDT.A in its own units. Without this, each
                    ' export would convert values that were already converted.
                    BDT.A.InV(i1) = cm : BDT.A.OutV(i1) = cOutV : BDT.A.AbsErr(i1) = cAbsErr

                Next i

            ' Exchanger rows fill only the output column, with BDT.Exch.HTC, and use class ValTP.n
            ' and empty strings for the input and error columns.
            Case VarTP.HTC
                For i = 1 To UBound(utpEX.Nm)
                    i1 = GetItemPosition(1, utpEX.Nm(i), BDT.Exch.ID)

                    ii = ii + 1
                    utpEX.ArrM(ii, 0) = BDT.Exch.ID(i1)            'Item Name
                    utpEX.ArrM(ii, 1) = BDT.Exch.Desc(i1)        'Description
                    utpEX.ArrM(ii, 2) = ValTP.n        'Item Class
                    utpEX.ArrM(ii, 3) = ""                           'Value
                    utpEX.ArrM(ii, 4) = ""        'Type of error
                    utpEX.ArrM(ii, 5) = BDT.Exch.HTC(i1)           'Value
                    utpEX.ArrM(ii, 6) = ""                           'Value
                    utpEX.ArrM(ii, 7) = utpEX.Ut                      'UNIT
                    utpEX.ArrM(ii, 8) = GetITag(QTP, i1)           'Tag input value
                    utpEX.ArrM(ii, 9) = GetETag(QTP, i1)           'Tag estimated value
                Next i

            ' Same layout as HTC, but the output column holds BDT.Exch.Q.
            Case VarTP.Q
                For i = 1 To UBound(utpEX.Nm)
                    i1 = GetItemPosition(1, utpEX.Nm(i), BDT.Exch.ID)

                    ii = ii + 1
                    utpEX.ArrM(ii, 0) = BDT.Exch.ID(i1)                      'Item Name
                    utpEX.ArrM(ii, 1) = BDT.Exch.Desc(i1)                  'Description
                    utpEX.ArrM(ii, 2) = ValTP.n    'Item Class
                    utpEX.ArrM(ii, 3) = ""                                     'Value
                    utpEX.ArrM(ii, 4) = ""                    'Type of error
                    utpEX.ArrM(ii, 5) = BDT.Exch.Q(i1)                       'Value
                    utpEX.ArrM(ii, 6) = ""                                     'Value
                    utpEX.ArrM(ii, 7) = utpEX.Ut                                'UNIT
                    utpEX.ArrM(ii, 8) = GetITag(QTP, i1)                     'Tag input value
                    utpEX.ArrM(ii, 9) = GetETag(QTP, i1)                     'Tag estimated value
                Next i

            ' The minimum sheet lists solver statistics instead of BDT items: the name at position
            ' i is paired with MP(i).
            Case VarTP.QMIN
                Dim Qmin As Double, IDL0 As Integer, xx As Long, MP() As Double

                Qmin = GetMinQ()
                IDL0 = 0
                EID = 0
                ' IDL0 and EID are both set to zero before GetStatVal; its result is stored in
                ' MP(4).
                xx = GetStatVal(IDL0, EID)
                ReDim MP(10)
                ' MP(0) is set but never written, because the loop below starts at index 1.
                MP(0) = 0 : MP(1) = Qmin : MP(2) = SLV.ChiKrit : MP(3) = SLV.IT : MP(4) = xx : MP(5) = SLV.NY - SLV.HMY
                MP(6) = SLV.IterX : MP(7) = SLV.NY - SLV.nSP : MP(8) = BDT.Vari.ID : MP(9) = SLV.QMIN
                MP(10) = SLV.HMY + SLV.IterX
                For i = 1 To UBound(utpEX.Nm)
                    ' No lookup is done here; the name's own index is used directly as the MP
                    ' index.
                    i1 = i
                    ii = ii + 1
                    utpEX.ArrM(ii, 0) = utpEX.Nm(i1)               'Item Name
                    utpEX.ArrM(ii, 1) = ""          'Description
                    utpEX.ArrM(ii, 2) = ValTP.n      'Item Class
                    utpEX.ArrM(ii, 3) = ""          'Value
                    utpEX.ArrM(ii, 4) = ""        'Type of error
                    utpEX.ArrM(ii, 5) = MP(i1)       'Value
                    utpEX.ArrM(ii, 6) = ""          'Value
                    utpEX.ArrM(ii, 7) = utpEX.Ut  'UNIT
                    utpEX.ArrM(ii, 8) = ""                                     'Tag input value
                    utpEX.ArrM(ii, 9) = ""                     'Tag estimated value
                    ' Only the first row gets an estimated tag; every other tag cell stays an
                    ' empty string.
                    If i = 1 Then utpEX.ArrM(ii, 9) = GetETag(QTP, i1)
                Next i

            Case VarTP.M              'Mass flows
                For i = 1 To UBound(utpEX.Nm)
                    i1 = GetItemPosition(1, utpEX.Nm(i), BDT.Strm.ID)

                    ar_let = GetStrmSymbol(i1)

                    ' Same layout as the MF case, but it keeps only streams whose symbol is M and
                    ' uses the "M" stream unit.
                    If (ar_let = VarTP.M) Then
                        kph = BDT.FlowBas(i1)
                        utpEX.Ut = GetStreamUnit("M", kph, True)

                        ii = ii + 1
                        utpEX.ArrM(ii, 0) = BDT.Strm.ID(i1)               'Item Name
                        utpEX.ArrM(ii, 1) = BDT.Strm.Desc(i1)            'Description
                        utpEX.ArrM(ii, 2) = GetClass(QTP, i1)        'Item Class
                        utpEX.ArrM(ii, 3) = BDT.Strm.InV(i1)           'Value
                        utpEX.ArrM(ii, 4) = GetErr(BDT.Strm.Tp(i1), BDT.Strm.MErr(i1))        'Type of error
                        utpEX.ArrM(ii, 5) = BDT.Strm.OutV(i1)          'Value
                        utpEX.ArrM(ii, 6) = BDT.Strm.AbsErr(i1)        'Value
                        utpEX.ArrM(ii, 7) = utpEX.Ut                    'UNIT
                        utpEX.ArrM(ii, 8) = GetITag(QTP, i1)           'Tag input value
                        utpEX.ArrM(ii, 9) = GetETag(QTP, i1)           'Tag estimated value
                    End If
                Next i

            Case VarTP.Re
                ' The node is found by the name at index CID, and IsReacNode decides whether the
                ' node has reactions, with RID then used as its reaction node index.
                i = M82_Libra.GetItemPosition(1, utpEX.Nm(CID), BDT.Node.ID)
                If (IsReacNode(i, RID)) Then

                    ' The arrays are sized again from the node's reaction count, replacing the
                    ' size based on An that was set before the Select.
                    Call M58_History.DimExcArrays(BDT.RNode.NR(RID), h, utpEX)
                    Dim SOS(,) As String
                    ' SOS starts empty, is filled by NReacs_CurrArray and is then reordered, so
                    ' rows follow the sorted order rather than the stored reaction order.
                    ReDim SOS(-1, -1)

                    Call NReacs_CurrArray(RID, SOS)
                    Call SortAndOrderArray(0, SOS, 0)
                    For Phs = 1 To BDT.RNode.NR(RID)
                        ii = ii + 1
                        ' Each sorted entry's key in column 0 is mapped back to position j in the
                        ' node's reaction list, and i1 becomes that reaction's index.
                        j = GetNReacPos(RID, SOS(Phs - 1, 0))
                        i1 = BDT.RNode.Reac(RID, j)

                        'Vodjenje IDL i unit se sa ovog mesta
                        utpEX.NmC = BDT.Reac.ID(BDT.RNode.Reac(RID, j))       'Component sheet
                        utpEX.Ut = GetTaskUnit("RE", True)
                        utpEX.ArrM(ii, 0) = utpEX.NmC + " <" + BDT.Node.ID(i) + ">"              'Item Name
                        utpEX.ArrM(ii, 1) = BDT.Reac.Desc(BDT.RNode.Reac(RID, j))                'Description
                        utpEX.ArrM(ii, 2) = ValTP.n                                  'Item Class
                        utpEX.ArrM(ii, 3) = ""                                      'Value
                        utpEX.ArrM(ii, 4) = ""                                    'Type of error
                        utpEX.ArrM(ii, 5) = BDT.RNode.RExt(RID, j)                               'Value
                        utpEX.ArrM(ii, 6) = ""                                      'Value
                        utpEX.ArrM(ii, 7) = utpEX.Ut                                        'UNIT
                        ' Both tags are looked up with the node position i and the reaction index
                        ' i1.
                        utpEX.ArrM(ii, 8) = GetITag(QTP, i, i1)           'Tag input value
                        utpEX.ArrM(ii, 9) = GetETag(QTP, i, i1)           'Tag estimated value
                    Next Phs
                End If

            Case VarTP.IMB
                ' Node balance rows take their input and output sums from NodeBal.
                Dim BIn(,) As String, BOut(,) As String, NBal(,) As String
                Dim NInV As Double, CInV As Double, NOutV As Double, COutV As Double
                ' The work arrays and sums are reset once before the loop, not for each node.
                ReDim BIn(-1, -1) : ReDim BOut(-1, -1) : ReDim NBal(-1, -1) : NInV = 0 : NOutV = 0
                ' This loop runs to BDT.Node.n rather than to the upper bound of utpEX.Nm, and it
                ' still reads Nm(i) for each step.
                For i = 1 To BDT.Node.n
                    i1 = GetItemPosition(1, utpEX.Nm(i), BDT.Node.ID)
                    EID = 0
                    ' A node gets a row only when FirstNonEnStrm returns a value above zero for
                    ' it.
                    If FirstNonEnStrm(i1, EID) > 0 Then
                        ii = ii + 1
                        ' txi is a copy taken before the two NodeBal calls and copied back
                        ' afterwards, so utpEX leaves the balance step with the contents it had
                        ' before it.
                        Dim txi As TypeEX = CloneObj(utpEX)
                        ' The call with True fills the input sums NInV and CInV; the call with
                        ' False fills the output sums NOutV and COutV.
                        Call NodeBal(i1, True, BIn, BOut, NBal, NInV, CInV)
                        Call NodeBal(i1, False, BIn, BOut, NBal, NOutV, COutV)
                        utpEX = CloneObj(txi)

                        utpEX.ArrM(ii, 0) = BDT.Node.ID(i1)               'Item Name
                        utpEX.ArrM(ii, 1) = BDT.Node.Desc(i1)        'Description
                        utpEX.ArrM(ii, 2) = ValTP.n        'Item Class
                        utpEX.ArrM(ii, 3) = ""    'Value
                        utpEX.ArrM(ii, 4) = ""    'Type of error
                        utpEX.ArrM(ii, 5) = ""   'Value
                        utpEX.ArrM(ii, 6) = ""     'Value
                        utpEX.ArrM(ii, 7) = utpEX.Ut              'UNIT
                        ' When CID is 1, the N sums go into the input and output columns; for any
                        ' other CID, the C sums are used.
                        If CID = 1 Then utpEX.ArrM(ii, 3) = NInV : utpEX.ArrM(ii, 5) = NOutV Else utpEX.ArrM(ii, 3) = CInV : utpEX.ArrM(ii, 5) = COutV
                        utpEX.ArrM(ii, 8) = GetITag(QTP, i1)           'Tag input value
                        utpEX.ArrM(ii, 9) = GetETag(QTP, i1)           'Tag estimated value
                    End If
                Next i

        End Select


    End Sub



End Module
End Namespace
