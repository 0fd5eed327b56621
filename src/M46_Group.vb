' Builds string tables of selectable variables, keeps group and yield member lists, and turns date
' pairs into x-axis values. The Load_ and Read_ routines each fill a 0-based array whose rows hold
' ID, description, type and unit. BDT arrays are 1-based, so row r comes from index r+1 or from a
' sorted index. Groups and yields store members as (QTP, QID, CID) string triples in slots
' 1..Max.NGM, and the first empty QTP slot ends the list. Add/Del of whole groups or yields change
' the count first and then call UpdateArrays. The CalcX functions read SPN.XUnit through
' GetZeroDate to anchor the time axis.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Data.OleDb
Imports SQLitePCL
Namespace Torlafen.Net
Module M46_Group

    ' ******************************************************************************************************
    '           GROUP Management
    ' ******************************************************************************************************


    <Serializable()>
    Structure TypeGrp
        Dim Name As String
        Dim Pos As Integer 'position in BDT.group array
        Dim QLimit As Double

        Dim LastDate As DateTime
        Dim ZeroDate As DateTime

        Dim AllInOne As Boolean
        Dim ChartCount As Integer
        Dim TagCount As Integer

    End Structure

    <Serializable()>
    Structure TypeTR

        Dim tag As String 'cadena identificadora
        Dim Desc As String
        Dim Unit As String
        Dim QTP As String ' IsYield, QTP=""
        Dim QID As Integer
        Dim CID As Integer
        Dim SelY As String ' Y variable name
        Dim SelX As String 'X variable name
        Dim PrevY() As Object
        Dim DescY() As String
        Dim Arr(,) As Object
        Dim PointCount As Integer

    End Structure


    <Serializable()>
    Structure TypeSPN
        Dim Count As Integer
        Dim XUnit As String
        Dim DefPos As Integer
        Dim CurSpan As Integer
        Dim YearsBack As Integer
        Dim Steps As Boolean
        Dim Drift As Boolean
        Dim Markers As Boolean
        Dim Span() As Integer
    End Structure

    Structure TypeMN
        Dim XGrid As Boolean
        Dim YGrid As Boolean
        Dim Mark As Boolean
        Dim Max As Boolean
        Dim Min As Boolean
        Dim Mean As Boolean
        Dim Regr As Boolean
    End Structure


    ''' <summary>
    ''' Module-level state shared with the chart routines. Here only SPN.XUnit is read, by
    ''' GetZeroDate.
    ''' </summary>
    Public SPN As TypeSPN, SPN_Init As TypeSPN
    Public GRP As TypeGrp, GRP_Init As TypeGrp
    Public CH As TypeTR, TR() As TypeTR, TR_Init As TypeTR
    Public MN() As TypeMN, MN_Init As TypeMN

    Public G_DefPos As Integer


    ''' <summary>
    ''' Fills one row per concentration, with the type taken from BDT.C.Tp for the rate's BDT.MS
    ''' entry and the common concentration unit.
    ''' </summary>
    Public Sub Load_Concs(ByVal RatePos As Integer, ByRef Array2D(,) As String)

        Dim a, ConcCount As Integer

        ' Starts as a single blank row, so callers get a usable array even when one of the early
        ' exits below is taken.
        ReDim Array2D(0, 3)

        If BDT.Strm.n = 0 Then Exit Sub
        If RatePos = 0 Then Exit Sub
        If BDT.EnS(RatePos) = 1 Then Exit Sub

        ' BDT.C.ID is 1-based with slot 0 unused, so the upper bound is the count. For example,
        ' IDs in 1..3 give rows 0..2 through a-1.
        ConcCount = UBound(BDT.C.ID)

        ' With no concentrations the single blank row from above is kept rather than sizing the
        ' array to -1 rows.
        If ConcCount > 0 Then ReDim Array2D(ConcCount - 1, UBound(Array2D, 2))
        For a = 1 To ConcCount
            Array2D(a - 1, 0) = BDT.C.ID(a)
            Array2D(a - 1, 1) = BDT.C.Desc(a)
            Array2D(a - 1, 2) = UCase(BDT.C.Tp(BDT.MS(RatePos), a))
            Array2D(a - 1, 3) = BDT.U.Conc
        Next a

    End Sub

    ''' <summary>
    ''' Lists the reactions of a node. The node's ID is mapped to its reaction-node slot, and that
    ''' slot's reaction indexes fill one row each.
    ''' </summary>
    Public Sub Load_Reacs(ByVal NodePos As Integer, ByRef Array2D(,) As String)

        Dim a, b, Pos, ReacCount As Integer

        ReDim Array2D(0, 3)
        If BDT.RNode.n = 0 Then Exit Sub
        If NodePos = 0 Then Exit Sub

        ' A result of 0 means the node has no reaction-node entry, so the blank row is returned.
        Pos = GetRNodePos(BDT.Node.ID(NodePos))
        If Pos = 0 Then Exit Sub
        If BDT.RNode.NR(Pos) = 0 Then Exit Sub

        ReacCount = BDT.RNode.NR(Pos)

        ' NR is known to be positive here, so the upper bound ReacCount-1 is never negative.
        ReDim Array2D(ReacCount - 1, UBound(Array2D, 2))
        For a = 1 To ReacCount

            b = a

            Array2D(a - 1, 0) = BDT.Reac.ID(BDT.RNode.Reac(Pos, b))
            Array2D(a - 1, 1) = BDT.Reac.Desc(BDT.RNode.Reac(Pos, b))
            ' Every reaction row gets the same ValTP.n type and the unit GetVarUnit gives for
            ' "RE".
            Array2D(a - 1, 2) = ValTP.n
            Array2D(a - 1, 3) = GetVarUnit("RE")

        Next a

    End Sub
    ''' <summary>
    ''' Returns two fixed rows for a node, numbered 1 and 2, with units from "MF" and percent. It
    ''' returns the blank row when FirstNonEnStrm finds nothing for the node.
    ''' </summary>
    Public Sub Load_Imbals(ByVal NodePos As Integer, ByRef Array2D(,) As String)


        ReDim Array2D(0, 3)
        If NodePos = 0 Then Exit Sub

        Dim a, Pos As Integer, b As Boolean

        Pos = NodePos
        a = 0
        ' The comparison binds before the assignment, so b is True when FirstNonEnStrm returns 0.
        b = FirstNonEnStrm(Pos, a) = 0
        If b Then Exit Sub

        ReDim Array2D(1, UBound(Array2D, 2))

        Array2D(0, 0) = 1
        Array2D(0, 1) = Msg(2082)
        Array2D(0, 2) = ValTP.n
        Array2D(0, 3) = GetVarUnit("MF")

        Array2D(1, 0) = 2
        Array2D(1, 1) = Msg(2083)
        Array2D(1, 2) = ValTP.n
        Array2D(1, 3) = "%"

    End Sub

    ''' <summary>
    ''' NameZ is 1-based with its count as upper bound. Idx from SortVector maps each output row p-1
    ''' to the original index b, so the BDT lookups and GetVarUnit use b while rows follow Idx
    ''' order.
    ''' </summary>
    Public Sub Read_Rates(VarTP As String, VarIdx As Integer, NameZ() As String, ByRef Array2D(,) As String)


        Dim n As Integer, b, p As Integer

        Dim Key() As String = {}
        Dim Idx() As Integer = {}

        ' -1 means no RE or IMB row has been packed yet.
        Dim LastRow As Integer

        ReDim Array2D(0, 3)

        Dim NameCount As Integer = UBound(NameZ)
        If NameCount = 0 Then Exit Sub


        ReDim Key(0)
        n = 0
        LastRow = -1
        ' Sized for every name; RE and IMB may use fewer rows, which the trim after the loop
        ' removes.
        ReDim Array2D(NameCount - 1, UBound(Array2D, 2))

        SortVector(1, NameZ, Idx)

        For p = 1 To NameCount

            n = p - 1

            b = Idx(p)

            Array2D(n, 0) = NameZ(b)
            ' Column 3 is set for every type here. The RE and IMB branches then write their own
            ' rows at LastRow, so this value is overwritten only where LastRow reaches n.
            Array2D(n, 3) = GetVarUnit(VarTP, b)

            Select Case VarTP

                Case "S"
                    Array2D(n, 1) = BDT.Strm.Desc(b)
                    Array2D(n, 2) = BDT.Strm.Tp(b)


                Case "T"
                    Array2D(n, 1) = BDT.T.Desc(b)
                    Array2D(n, 2) = BDT.T.Tp(b)

                Case "P"
                    Array2D(n, 1) = BDT.P.Desc(b)
                    Array2D(n, 2) = BDT.P.Tp(b)

                Case "X"
                    Array2D(n, 1) = BDT.X.Desc(b)
                    Array2D(n, 2) = BDT.X.Tp(b)

                Case "EPS"
                    Array2D(n, 1) = BDT.Eps.Desc(b)
                    Array2D(n, 2) = BDT.Eps.Tp(b)

                Case "V"
                    Array2D(n, 1) = BDT.A.Desc(b)
                    Array2D(n, 2) = BDT.A.Tp(b)

                Case "RE"
                    ' Only nodes that pass IsReacNode produce a row, with blank type and unit.
                    If IsReacNode(b, 0) Then

                        LastRow += 1
                        Array2D(LastRow, 0) = NameZ(b)
                        Array2D(LastRow, 1) = BDT.Node.Desc(b)
                        Array2D(LastRow, 2) = ""
                        Array2D(LastRow, 3) = ""

                    End If

                ' HTC and Q both take their description from the exchanger list and the plain
                ' ValTP.n type.
                Case "HTC"

                    Array2D(n, 1) = BDT.Exch.Desc(b)
                    Array2D(n, 2) = ValTP.n

                Case "Q"

                    Array2D(n, 1) = BDT.Exch.Desc(b)
                    Array2D(n, 2) = ValTP.n

                Case "IMB"

                    ' The same FirstNonEnStrm test as Load_Imbals, so a node gets an IMB row here
                    ' only when Load_Imbals would list its two rows.
                    If FirstNonEnStrm(b, 0) > 0 Then
                        LastRow += 1

                        Array2D(LastRow, 0) = NameZ(b)
                        Array2D(LastRow, 1) = BDT.Node.Desc(b)
                        Array2D(LastRow, 2) = ValTP.n
                        Array2D(LastRow, 3) = ""
                    End If

                Case "QMIN"

                    ' All QMIN rows share the description Msg(544); only the name and unit differ
                    ' per row.
                    Array2D(n, 1) = Msg(544)
                    Array2D(n, 2) = ValTP.n


            End Select

        Next p

        ' RE and IMB rows are packed from the top by LastRow, which never passes n, so packing
        ' only overwrites rows already visited. The array is trimmed to the packed rows when at
        ' least one was kept.
        If LastRow > -1 Then RedimPreserveStr2(Array2D, LastRow, 3)

    End Sub

    ''' <summary>
    ''' Lists Qmin variables except CHI and FREE. UseQminNames fills QID and a Var array read at
    ''' q+1, which keeps the two aligned.
    ''' </summary>
    Public Sub Read_Qmin(ByRef Rate2D(,) As String)

        Dim q, n As Integer
        Dim QID() As Integer = {}
        Dim Var() As String = {}

        UseQminNames(QID, Var, False)

        ' The loop visits UBound(QID) entries and drops two. For example, UBound(QID)=6 gives 6
        ' entries, 4 kept rows and upper bound 3. The sizing relies on CHI and FREE each appearing
        ' exactly once.
        ReDim Rate2D(UBound(QID) - 1 - 2, 3)

        n = -1
        For q = 0 To UBound(QID) - 1

            Select Case Var(q + 1)

                Case "CHI", "FREE"
                    Continue For

            End Select

            ' n counts only kept rows, so skipped names leave no gaps.
            n = n + 1

            Rate2D(n, 0) = Var(q + 1)
            Rate2D(n, 1) = GetQminDesc(q + 1)
            Rate2D(n, 2) = ValTP.n
            Rate2D(n, 3) = GetVarUnit("QMIN", q + 1)

        Next q

    End Sub

    ''' <summary>
    ''' Counts members as the position of the first empty QTP slot minus one. For example, slots 1
    ''' and 2 filled and slot 3 empty give 2. A group with no empty slot reports Max.NGM.
    ''' </summary>
    Public Function GetNGM(ByVal GroupPos As Integer) As Integer

        Dim kq As Integer

        GetNGM = Max.NGM
        For kq = 1 To UBound(BDT.Group.Memb, 2)
            If BDT.Group.Memb(GroupPos, kq, 0) = "" Then
                GetNGM = kq - 1
                Exit For
            End If
        Next kq

    End Function
    ''' <summary>
    ''' The count goes up before UpdateArrays runs, and GroupPos returns the new last position.
    ''' </summary>
    Public Sub AddGroup(ByRef GroupPos As Integer)

        BDT.Group.n += 1
        UpdateArrays()
        GroupPos = BDT.Group.n

    End Sub

    ''' <summary>
    ''' Shifts the ID and every member triple of each later group down one place. It then blanks the
    ''' old last group's members while BDT.Group.n still names it, and only then lowers the count.
    ''' </summary>
    Public Sub DelGroup(ByVal GroupPos As Integer)

        Dim Pos As Integer, kq As Integer, kp As Integer

        For Pos = GroupPos + 1 To BDT.Group.n

            BDT.Group.ID(Pos - 1) = BDT.Group.ID(Pos)
            For kp = 1 To Max.NGM
                For kq = 0 To 2
                    BDT.Group.Memb(Pos - 1, kp, kq) = BDT.Group.Memb(Pos, kp, kq)
                Next kq
            Next kp
        Next Pos
        For kp = 1 To Max.NGM
            For kq = 0 To 2
                BDT.Group.Memb(BDT.Group.n, kp, kq) = ""
            Next kq
        Next kp

        BDT.Group.n -= 1
        UpdateArrays()

        ErrBeep()

    End Sub

    ''' <summary>
    ''' Appends a triple unless the group is full or all three parts are blank. In those two exits
    ''' MembPos keeps the caller's value. An identical existing triple is not added again, and
    ''' MembPos returns its slot.
    ''' </summary>
    Public Sub AddGroupMember(ByVal GroupPos As Integer, ByVal QTP As String, ByVal QID As String, ByVal CID As String, ByRef MembPos As Integer)

        Dim k As Integer, NGM As Integer

        NGM = GetNGM(GroupPos)

        If NGM = Max.NGM Then Exit Sub

        If Trim(QTP & QID & CID) = "" Then Exit Sub
        MembPos = 0
        For k = 1 To NGM
            If BDT.Group.Memb(GroupPos, k, 0) = QTP Then
                If BDT.Group.Memb(GroupPos, k, 1) = QID Then
                    If BDT.Group.Memb(GroupPos, k, 2) = CID Then
                        MembPos = k
                        Exit For
                    End If
                End If
            End If
        Next k
        If MembPos > 0 Then Exit Sub

        ' The new member goes into the slot right after the last one, which keeps the list
        ' contiguous for GetNGM.
        BDT.Group.Memb(GroupPos, NGM + 1, 0) = QTP
        BDT.Group.Memb(GroupPos, NGM + 1, 1) = QID
        BDT.Group.Memb(GroupPos, NGM + 1, 2) = CID

        MembPos = NGM + 1

    End Sub

    ''' <summary>
    ''' Closes the gap by moving later members up one slot, then blanks the old last slot.
    ''' </summary>
    Public Sub DelGroupMember(ByVal GroupPos As Integer, ByVal MembPos As Integer, Optional ByVal DelEmptyGroup As Boolean = True)

        Dim k2 As Integer, NGM As Integer, k1 As Integer

        NGM = GetNGM(GroupPos)

        If MembPos < 1 Then Exit Sub

        For k2 = MembPos + 1 To NGM
            For k1 = 0 To 2
                BDT.Group.Memb(GroupPos, k2 - 1, k1) = BDT.Group.Memb(GroupPos, k2, k1)
            Next k1
        Next k2
        For k1 = 0 To 2
            BDT.Group.Memb(GroupPos, NGM, k1) = ""
        Next k1

        ' When DelEmptyGroup is True and the recount finds no members, the whole group is deleted,
        ' which shifts the positions of later groups.
        If Not DelEmptyGroup Then Exit Sub

        NGM = GetNGM(GroupPos)

        If NGM = 0 Then DelGroup(GroupPos)

    End Sub

    ''' <summary>
    ''' All Max.NGM slots are copied, empty ones included, so the target ends with exactly the
    ''' source's members. Group IDs are left alone.
    ''' </summary>
    Public Sub CopyGroup(ByVal SrcGroupPos As Integer, ByVal TrgGroupPos As Integer)


        Dim kp As Integer

        If SrcGroupPos = TrgGroupPos Then Exit Sub
        If SrcGroupPos < 1 Then Exit Sub
        If TrgGroupPos < 1 Then Exit Sub
        If SrcGroupPos > BDT.Group.n Then Exit Sub
        If TrgGroupPos > BDT.Group.n Then Exit Sub

        'recycling is not considered here

        For kp = 1 To Max.NGM

            'qtp
            BDT.Group.Memb(TrgGroupPos, kp, 0) = BDT.Group.Memb(SrcGroupPos, kp, 0)
            'qid
            BDT.Group.Memb(TrgGroupPos, kp, 1) = BDT.Group.Memb(SrcGroupPos, kp, 1)
            'var
            BDT.Group.Memb(TrgGroupPos, kp, 2) = BDT.Group.Memb(SrcGroupPos, kp, 2)


        Next kp


    End Sub

    ''' <summary>
    ''' Same counting rule as GetNGM, applied to yields, whose capacity is also Max.NGM.
    ''' </summary>
    Public Function GetNYM(ByVal YieldPos As Integer) As Integer

        Dim kq As Integer

        GetNYM = Max.NGM
        For kq = 1 To UBound(BDT.Yield.Memb, 2)
            If BDT.Yield.Memb(YieldPos, kq, 0) = "" Then
                GetNYM = kq - 1
                Exit For
            End If
        Next kq

    End Function

    ''' <summary>
    ''' The count goes up before UpdateArrays runs, and YieldPos returns the new last position.
    ''' </summary>
    Public Sub AddYield(ByRef YieldPos As Integer)

        BDT.Yield.n += 1
        UpdateArrays()
        YieldPos = BDT.Yield.n

    End Sub

    ''' <summary>
    ''' Same shift-down, blank-last, then decrement order as DelGroup, on the yield arrays.
    ''' </summary>
    Public Sub DelYield(ByVal YieldPos As Integer)

        Dim Pos As Integer, kq As Integer, kp As Integer

        For Pos = YieldPos + 1 To BDT.Yield.n

            BDT.Yield.ID(Pos - 1) = BDT.Yield.ID(Pos)
            For kp = 1 To Max.NGM
                For kq = 0 To 2
                    BDT.Yield.Memb(Pos - 1, kp, kq) = BDT.Yield.Memb(Pos, kp, kq)
                Next kq
            Next kp
        Next Pos
        For kp = 1 To Max.NGM
            For kq = 0 To 2
                BDT.Yield.Memb(BDT.Yield.n, kp, kq) = ""
            Next kq
        Next kp

        BDT.Yield.n -= 1
        UpdateArrays()

        ErrBeep()

    End Sub

    ''' <summary>
    ''' Same append and duplicate rules as AddGroupMember, on BDT.Yield.
    ''' </summary>
    Public Sub AddYieldMember(ByVal YieldPos As Integer, ByVal QTP As String, ByVal QID As String, ByVal CID As String, ByRef MembPos As Integer)

        Dim k As Integer, NYM As Integer

        NYM = GetNYM(YieldPos)

        If NYM = Max.NGM Then Exit Sub

        If Trim(QTP & QID & CID) = "" Then Exit Sub
        MembPos = 0
        For k = 1 To NYM
            If BDT.Yield.Memb(YieldPos, k, 0) = QTP Then
                If BDT.Yield.Memb(YieldPos, k, 1) = QID Then
                    If BDT.Yield.Memb(YieldPos, k, 2) = CID Then
                        MembPos = k
                        Exit For
                    End If
                End If
            End If
        Next k
        If MembPos > 0 Then Exit Sub

        BDT.Yield.Memb(YieldPos, NYM + 1, 0) = QTP
        BDT.Yield.Memb(YieldPos, NYM + 1, 1) = QID
        BDT.Yield.Memb(YieldPos, NYM + 1, 2) = CID

        MembPos = NYM + 1

    End Sub

    ''' <summary>
    ''' Unlike DelGroupMember there is no option here: a yield left empty is always deleted.
    ''' </summary>
    Public Sub DelYieldMember(ByVal YieldPos As Integer, ByVal MembPos As Integer)

        Dim k2 As Integer, NYM As Integer, k1 As Integer

        NYM = GetNYM(YieldPos)

        If MembPos < 1 Then Exit Sub

        For k2 = MembPos + 1 To NYM
            For k1 = 0 To 2
                BDT.Yield.Memb(YieldPos, k2 - 1, k1) = BDT.Yield.Memb(YieldPos, k2, k1)
            Next k1
        Next k2
        For k1 = 0 To 2
            BDT.Yield.Memb(YieldPos, NYM, k1) = ""
        Next k1

        NYM = GetNYM(YieldPos)

        If NYM = 0 Then DelYield(YieldPos)

    End Sub

    ''' <summary>
    ''' Copies every slot, including empty ones, so the target's member list becomes an exact copy.
    ''' IDs are not copied.
    ''' </summary>
    Public Sub CopyYield(ByVal SrcYieldPos As Integer, ByVal TrgYieldPos As Integer)


        Dim kp As Integer

        If SrcYieldPos = TrgYieldPos Then Exit Sub
        If SrcYieldPos < 1 Then Exit Sub
        If TrgYieldPos < 1 Then Exit Sub
        If SrcYieldPos > BDT.Yield.n Then Exit Sub
        If TrgYieldPos > BDT.Yield.n Then Exit Sub

        'recycling is not considered here

        For kp = 1 To Max.NGM

            'qtp
            BDT.Yield.Memb(TrgYieldPos, kp, 0) = BDT.Yield.Memb(SrcYieldPos, kp, 0)
            'qid
            BDT.Yield.Memb(TrgYieldPos, kp, 1) = BDT.Yield.Memb(SrcYieldPos, kp, 1)
            'var
            BDT.Yield.Memb(TrgYieldPos, kp, 2) = BDT.Yield.Memb(SrcYieldPos, kp, 2)


        Next kp


    End Sub


    ' ******************************************************************************************************
    '           XVALUE Calculation
    ' ******************************************************************************************************

    Public Function GetZeroDate(ByVal InitDate As Date, ByVal LastDate As Date, ByVal blnBackward As Boolean) As Date

        ' For the H and D units, backward mode rounds LastDate up to the next midnight and forward
        ' mode truncates InitDate to midnight. Other units return the chosen date unchanged. For
        ' example, LastDate at 10:30 becomes midnight at the start of the next day.
        Dim Date1 As Date
        Dim Date2 As Date

        Date1 = InitDate
        Date2 = LastDate

        Select Case SPN.XUnit
            Case "H"

                If blnBackward Then

                    ' An exact midnight is left as it is. Without this check it would be pushed a
                    ' full day later.
                    If Date2 = Date2.Date Then
                        Date2 = Date2
                    Else
                        Date2 = DateAdd("D", 1, Date2.Date)
                    End If

                Else

                    Date1 = Date1.Date

                End If

            Case "D"

                If blnBackward Then

                    If Date2 = Date2.Date Then
                        Date2 = Date2
                    Else
                        Date2 = DateAdd("D", 1, Date2.Date)
                    End If

                Else

                    Date1 = Date1.Date

                End If

            Case Else

        End Select

        If blnBackward Then
            GetZeroDate = Date2
        Else
            GetZeroDate = Date1
        End If

    End Function


    ''' <summary>
    ''' Gives signed months between the anchor and the other date. Backward results are negative, so
    ''' earlier points sit left of zero.
    ''' </summary>
    Public Function CalcXMonths(ByVal InitDate As Date, ByVal LastDate As Date, ByVal blnBackward As Boolean,
                       Optional ByVal FindZero As Boolean = True) As Double

        Dim Months, Hours, MonthDays As Integer
        Dim ZeroDate As Date
        Dim Date1 As Date
        Dim Date2 As Date
        Dim Date1p As Date
        Dim Date2p As Date


        Date1 = InitDate
        Date2 = LastDate

        If FindZero Then
            ZeroDate = GetZeroDate(InitDate, LastDate, blnBackward)
            If blnBackward Then
                Date2 = ZeroDate
            Else
                Date1 = ZeroDate
            End If
        End If

        ' DateDiff "M" counts month boundaries crossed, which can exceed the whole months elapsed.
        ' The checks below step back one month when that happens.
        Months = DateDiff("M", Date1, Date2)

        If blnBackward Then

            Date2p = DateAdd(DateInterval.Month, -Months, Date2)
            Hours = DateDiff("H", Date1, Date2p)
            If Hours < 0 Then
                Months -= 1
                Date2p = DateAdd(DateInterval.Month, -Months, Date2)
                Hours = DateDiff("H", Date1, Date2p)
            End If

            ' The month length is taken on the day before the stepped-back date, so the fraction
            ' is measured against the month that partial span falls in.
            MonthDays = GetMonthDays(Date2p.AddDays(-1))
            CalcXMonths = -Months - Hours / 24 / MonthDays


        Else

            ' For example, from the 15th at 00:00 to the 10th of the next month at 12:00: Months
            ' starts at 1 and Hours is negative, so Months becomes 0. Then Hours is 612, which
            ' with GetMonthDays giving 30 yields 612/24/30 = 0.85.
            Date1p = DateAdd(DateInterval.Month, Months, Date1)
            Hours = DateDiff("H", Date1p, Date2)
            If Hours < 0 Then
                Months -= 1
                Date1p = DateAdd(DateInterval.Month, Months, Date1)
                Hours = DateDiff("H", Date1p, Date2)
            End If

            MonthDays = GetMonthDays(Date1p.AddDays(1))
            CalcXMonths = Months + Hours / 24 / MonthDays

        End If

    End Function

    Public Function CalcXWeeks(ByVal InitDate As Date, ByVal LastDate As Date, ByVal blnBackward As Boolean,
                    Optional ByVal FindZero As Boolean = True) As Double

        Dim ZeroDate As Date
        Dim Date1 As Date
        Dim Date2 As Date
        Dim Hours As Integer

        Date1 = InitDate
        Date2 = LastDate

        If FindZero Then
            ZeroDate = GetZeroDate(InitDate, LastDate, blnBackward)
            If blnBackward Then
                Date2 = ZeroDate
            Else
                Date1 = ZeroDate
            End If
        End If

        ' DateDiff "H" counts hour boundaries into an Integer, so x moves in whole-hour steps.
        Hours = DateDiff("H", Date1, Date2)

        If blnBackward Then
            CalcXWeeks = -Hours / 24 / 7
        Else
            CalcXWeeks = Hours / 24 / 7
        End If

    End Function


    ''' <summary>
    ''' For example, backward with unit D: InitDate at 06:00 and LastDate at 10:30 three days later
    ''' anchor at the following midnight, which gives 90 hours and x = -3.75.
    ''' </summary>
    Public Function CalcXDays(ByVal InitDate As Date, ByVal LastDate As Date, ByVal blnBackward As Boolean,
                              Optional ByVal FindZero As Boolean = True) As Double

        Dim ZeroDate As Date
        Dim Date1 As Date
        Dim Date2 As Date
        Dim Hours As Integer

        Date1 = InitDate
        Date2 = LastDate

        If FindZero Then
            ZeroDate = GetZeroDate(InitDate, LastDate, blnBackward)
            If blnBackward Then
                Date2 = ZeroDate
            Else
                Date1 = ZeroDate
            End If
        End If

        Hours = DateDiff("H", Date1, Date2)

        If blnBackward Then
            CalcXDays = -Hours / 24
        Else
            CalcXDays = Hours / 24
        End If

    End Function

    Public Function CalcXHours(ByVal InitDate As Date, ByVal LastDate As Date, ByVal blnBackward As Boolean,
                               Optional ByVal FindZero As Boolean = True) As Double

        Dim ZeroDate As Date
        Dim Date1 As Date
        Dim Date2 As Date
        Dim Hours As Integer

        Date1 = InitDate
        Date2 = LastDate

        If FindZero Then
            ZeroDate = GetZeroDate(InitDate, LastDate, blnBackward)
            If blnBackward Then
                Date2 = ZeroDate
            Else
                Date1 = ZeroDate
            End If
        End If

        ' The result is whole hours as a Double, negated in backward mode like the other CalcX
        ' functions.
        Hours = DateDiff("H", Date1, Date2)

        If blnBackward Then
            CalcXHours = -Hours
        Else
            CalcXHours = Hours
        End If

    End Function


End Module
End Namespace
