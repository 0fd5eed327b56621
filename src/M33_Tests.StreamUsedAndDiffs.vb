' Collects, for one stream position, every object in the BDT data that refers to it, as a 3-row
' string table built up by EnhanceArr2D. It also encodes and decodes bracketed variable references
' such as "[C<3:7>]" and compares two object graphs by reflection. GetStrmUsed calls EnhanceArr2D
' once per hit, so each column holds a kind label, an ID and a description. DetekujRozdily and
' DetekujRozdilyX recurse into fields and hand arrays to a walker that builds each index tuple and
' recurses back per element, so every difference is named by a path like "Strm.ID(3)" or
' "Arr(1,0)". The X variant adds a Double tolerance and a list of paths to skip, and its results
' are either printed through Debug_Print or returned as a string array.
Imports System.Reflection

Namespace Torlafen.Net
Partial Module M33_Tests

    ''' <summary>
    ''' Appends one entry of three trimmed values to a table whose first dimension (0..2) holds the
    ''' values and whose second dimension counts entries, and returns the entry count in Count;
    ''' entries run along the second dimension because ReDim Preserve can only grow the last one.
    ''' </summary>
    Public Sub EnhanceArr2D(ByRef vntArr2D As String(,), ByVal ThePlus As String, ByVal ThePlus2 As String,
                            ByVal ThePlus3 As String, Optional ByRef Count As Integer = 0)
        '---------------------------------------------------------------------
        Call CancelCode(ThePlus, "'")
        ThePlus = Trim(ThePlus)
        ThePlus2 = Trim(ThePlus2)
        ThePlus3 = Trim(ThePlus3)
        ' An empty table, such as one declared (-1,-1), becomes a single blank column so the
        ' checks below can read index 0.
        If vntArr2D.Length = 0 Then ReDim vntArr2D(2, 0)
        Count = 0
        ' Count is rebuilt from the array, not taken from the caller, and a blank first column
        ' counts as no entries, so that slot gets reused. Example: after the first append the
        ' table is (2,0) with data, Count becomes 1, and the next append resizes it to (2,1) and
        ' writes column 1.
        If vntArr2D(0, 0) & vntArr2D(1, 0) & vntArr2D(2, 0) <> "" Then Count = UBound(vntArr2D, 2) + 1
        ' When all three values are blank nothing is stored and the sub leaves early.
        If ThePlus & ThePlus2 & ThePlus3 = "" Then
            Count = Count - 1
            Exit Sub
        End If
        Count = Count + 1
        ReDim Preserve vntArr2D(2, Count - 1)
        vntArr2D(0, Count - 1) = ThePlus
        vntArr2D(1, Count - 1) = ThePlus2
        vntArr2D(2, Count - 1) = ThePlus3
    End Sub

    ''' <summary>
    ''' Returns a 3-row table of everything referring to stream StrmPos, with Count ending as the
    ''' number of columns. Hits are appended in this order: streams, exchangers, UDE entries,
    ''' groups, then import references; with no hits the empty (-1,-1) array is returned and Count
    ''' stays 0.
    ''' </summary>
    Public Function GetStrmUsed(StrmPos As Integer, Optional ByRef Count As Integer = 0) As String(,)
        '===============================================================
        Dim i As Integer, Code As String = ""
        Dim UDFName As String = ""
        Dim strArr(-1) As String
        Dim strArr2D(-1, -1) As String
        Count = 0
        Dim strTP As String = ""
        ' strTP is the description shown for group membership of kind "S" below; for any other
        ' symbol it stays empty.
        Select Case GetStrmSymbol(StrmPos)
            Case "MF" : strTP = Msg(118, -1)
            Case "HF" : strTP = Msg(221, -1)
            Case "M" : strTP = Msg(1805, -1)
        End Select
        For i = 1 To BDT.Strm.n
            ' Lists streams whose MS entry points at StrmPos, leaving out entries where MS(i)
            ' points at the stream itself.
            If Not (BDT.MS(i) = i) And (BDT.MS(i) = StrmPos) Then
                Call EnhanceArr2D(strArr2D, Msg(44, -1), BDT.Strm.ID(i), BDT.Strm.Desc(i), Count)
            End If
        Next i
        For i = 1 To BDT.Exch.n
            ' An exchanger counts when the stream is on its CS or its HS side; one with the stream
            ' on both sides is still listed once.
            If BDT.Exch.CS(i) = StrmPos Or BDT.Exch.HS(i) = StrmPos Then
                Call EnhanceArr2D(strArr2D, Msg(376, -1), BDT.Exch.ID(i), BDT.Exch.Desc(i), Count)
            End If
        Next i
        For i = 1 To BDT.UDE.n
            If IsInUDE(BDT.UDE.Body(i), "S", StrmPos, 0) Then
                ' The label depends on UDE.Used: 0 and 3 give two different UDF texts, any other
                ' value the UDE text.
                If BDT.UDE.Used(i) = 0 Then
                    UDFName = "UDF: " & Msg(2088, -1)
                ElseIf BDT.UDE.Used(i) = 3 Then
                    UDFName = "UDF: " & Msg(2107, -1)
                Else
                    UDFName = "UDE: " & Msg(2091, -1)
                End If
                Call EnhanceArr2D(strArr2D, UDFName, BDT.UDE.ID(i), BDT.UDE.Desc(i), Count)
            End If
        Next i
        For i = 1 To BDT.Group.n
            ' Each group is tested twice, for membership kinds "S" and "C", so one group can add
            ' two columns with different descriptions. Str puts a leading space before positive
            ' numbers, hence the Trim.
            If IsInGrp(i, "S", Trim(Str(StrmPos)), "", 0) Then
                Call EnhanceArr2D(strArr2D, Msg(379, -1), BDT.Group.ID(i), strTP, Count)
            End If
            If IsInGrp(i, "C", Trim(Str(StrmPos)), "", 0) Then
                Call EnhanceArr2D(strArr2D, Msg(379, -1), BDT.Group.ID(i), Msg(188, -1), Count)
            End If
        Next i
        If IsInImpRef("S", StrmPos, Code, False) Then
            ' Code is a ";"-separated list read in pairs starting at index 1, each pair giving an
            ' ID and then its description.
            Call LineDemount(Code, strArr, ";", "")
            For i = 1 To UBound(strArr) Step 2
                Call EnhanceArr2D(strArr2D, Msg(963, -1) & ": " & Msg(1617, -1), strArr(i), strArr(i + 1), Count)
            Next i
        End If
        GetStrmUsed = strArr2D
    End Function

    ''' <summary>
    ''' Builds the token that FromUDE reads back: "C" and "NR" carry two indices, e.g. ForUDE("C",
    ''' 3, 7) gives "[C&lt;3:7&gt;]", while any other type carries one, e.g. ForUDE("S", 5) gives
    ''' "[S&lt;5&gt;]", and Idx2 is ignored.
    ''' </summary>
    Public Function ForUDE(ByVal strVarTP As String, ByVal Idx As Object, Optional Idx2 As Object = 0) As String
        '-------------------------------------------------------------------------------------------------------
        Select Case strVarTP
            Case "C"
                ForUDE = "[C<" & Trim(CStr(Idx)) & ":" & Trim(CStr(Idx2)) & ">]"
            Case "NR"
                ForUDE = "[NR<" & Trim(CStr(Idx)) & ":" & Trim(CStr(Idx2)) & ">]"
            Case Else
                ForUDE = "[" & strVarTP & "<" & Trim(CStr(Idx)) & ">]"
        End Select
    End Function

    ''' <summary>
    ''' Reverses ForUDE. All outputs are cleared to empty strings first, so text without a "[" ...
    ''' "&lt;" part leaves them empty. The input is upper-cased before parsing, so the returned type
    ''' and indices are upper-case too.
    ''' </summary>
    Public Sub FromUDE(ByVal strCodeUDE As String, ByRef strVarTP As String, ByRef Idx As Object, Optional ByRef Idx2 As Object = 0)
        '----------------------------------------------------------------------------------------------------------------------
        Dim P1 As Integer, P2 As Integer, Vzor As String, TheWord As String
        Dim strArr(-1) As String
        strVarTP = ""
        Idx = ""
        Idx2 = ""
        Vzor = UCase(Trim(strCodeUDE))
        If Vzor = "" Then Exit Sub
        TheWord = GetSubstring(Vzor, "[", "<", P1, P2)
        If TheWord <> "" Then
            strVarTP = TheWord
            ' Reads the text between "<" and ">]", starting near the end position of the type; for
            ' "[C<3:7>]" that gives "3:7".
            TheWord = GetSubstring(Mid(Vzor, P2 - 1), "<", ">]", 0, 0)
            Call LineDemount(TheWord, strArr, ":", "")
            ' Resizing to index 2 keeps strArr(1) and strArr(2) readable when fewer than two parts
            ' were found, and drops any parts beyond the second.
            ReDim Preserve strArr(2)
            Select Case strVarTP
                Case "" : Exit Sub
                Case "C"
                    Idx = strArr(1)
                    Idx2 = strArr(2)
                Case "NR"
                    Idx = strArr(1)
                    Idx2 = strArr(2)
                Case Else
                    ' Other types keep the whole inner text, colons included, as Idx.
                    Idx = TheWord
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Looks inside an "[IEE(" ... ")]" block whose items are separated by ";", finds the first
    ''' item tagged "[strVarTP&lt;", and returns its text up to "&gt;]" as Idx.
    ''' </summary>
    Public Sub FromIEE(ByVal strCodeIEE As String, ByVal strVarTP As String, ByRef Idx As String, Optional ByRef Idx2 As String = "")
        '----------------------------------------------------------------------------------------------------------------------
        '2022: jako Idx2 se neve bere zadne cislo
        Idx = ""
        Idx2 = ""
        Dim I As Integer, A As Integer, Vzor As String, TheWord As String
        Dim P1 As Integer, P2 As Integer
        Vzor = UCase(Trim(strCodeIEE))
        If Vzor = "" Then Exit Sub
        If strVarTP = "" Then Exit Sub
        Vzor = GetSubstring(Vzor, "[IEE(", ")]", P2, 0)
        ' P2 is the position output of GetSubstring; a value of 0 ends the search with Idx still
        ' empty.
        If P2 = 0 Then Exit Sub
        Dim strArr(-1) As String
        Call LineDemount(Vzor, strArr, ";", "")
        For I = 1 To UBound(strArr)
            TheWord = GetSubstring(strArr(I), "[", "<", A, P1)
            ' Only the first matching item is used, and later items with the same tag are ignored.
            If TheWord = strVarTP Then
                Idx = GetSubstring(strArr(I), "<", ">]", 0, 0)
                Exit For
            End If
        Next I
    End Sub

    ''' <summary>
    ''' Prints HeadLine when given, then either one message saying the structures are identical or
    ''' one line per difference from DetekujRozdily.
    ''' </summary>
    Public Sub RozdilyObjektu(ByVal mojeStruktura1 As Object, mojeStruktura2 As Object, Optional HeadLine As String = "")
        Dim rozdily As List(Of String)
        If HeadLine <> "" Then
            Debug_Print(HeadLine)
        End If
        rozdily = DetekujRozdily(mojeStruktura1, mojeStruktura2, "")
        If rozdily.Count = 0 Then
            Debug_Print("Struktury jsou naprosto identické.")
        Else
            Debug_Print("Nalezené rozdíly:")
            For Each rozdil As String In rozdily
                Debug_Print(rozdil)
            Next
        End If

    End Sub

    ' Přidává podporu pro N-dimenzionální pole
    ' Volá se stejně jako dřív, jen funguje i pro pole(2,0), pole(0,2), apod.

    Public Function DetekujRozdily(obj1 As Object, obj2 As Object, Optional rodic As String = "") As List(Of String)
        ' Returns one text line per difference, each prefixed with its path. Both values Nothing
        ' counts as equal; exactly one Nothing is reported as a single difference and not examined
        ' further.
        Dim rozdily As New List(Of String)
        If obj1 Is Nothing AndAlso obj2 Is Nothing Then Return rozdily
        If obj1 Is Nothing OrElse obj2 Is Nothing Then
            rozdily.Add($"{rodic}: Jeden z objektů je Nothing")
            Return rozdily
        End If

        Dim typ1 As Type = obj1.GetType()

        ' Podpora pro polí libovolných rozměrů
        If typ1.IsArray Then
            ' The first rank or length mismatch is reported alone, and in that case no elements
            ' are compared.
            Dim pole1 As Array = CType(obj1, Array)
            Dim pole2 As Array = CType(obj2, Array)

            ' Kontrola dimensionality
            If pole1.Rank <> pole2.Rank Then
                rozdily.Add($"{rodic}: Rozdílný počet dimenzí pole ({pole1.Rank}D vs {pole2.Rank}D)")
                Return rozdily
            End If

            ' Kontrola velikosti v každé dimenzi
            For d As Integer = 0 To pole1.Rank - 1
                If pole1.GetLength(d) <> pole2.GetLength(d) Then
                    rozdily.Add($"{rodic}: Rozdílná velikost v dimenzi {d} ({pole1.GetLength(d)} vs {pole2.GetLength(d)})")
                    Return rozdily
                End If
            Next

            ' Rekurzivní projití vícerozměrného pole
            Dim indexy(pole1.Rank - 1) As Integer
            ProjdiVicerozmernePole(pole1, pole2, 0, indexy, rodic, rozdily)
            Return rozdily
        End If

        ' Rekurzivní kontrola vlastností objektu
        Dim typ As Type = obj1.GetType()
        ' Anything that is not primitive, String or Decimal is compared field by field, public and
        ' private instance fields alike, with the path growing by each field name, e.g. "Strm" and
        ' then "Strm.ID".
        If Not typ.IsPrimitive AndAlso typ IsNot GetType(String) AndAlso typ IsNot GetType(Decimal) Then
            Dim polozky As FieldInfo() = typ.GetFields(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)

            For Each pole As FieldInfo In polozky
                Dim vrchol As String = If(String.IsNullOrEmpty(rodic), pole.Name, $"{rodic}.{pole.Name}")
                Dim hodnota1 As Object = pole.GetValue(obj1)
                Dim hodnota2 As Object = pole.GetValue(obj2)
                rozdily.AddRange(DetekujRozdily(hodnota1, hodnota2, vrchol))
            Next
        Else
            ' Equals on boxed values also compares their types, so an Integer 1 against a Long 1
            ' counts as a difference; Double values have to match exactly here.
            If Not obj1.Equals(obj2) Then
                rozdily.Add($"{rodic}: Rozdíl hodnot ({obj1} vs {obj2})")
            End If
        End If

        Return rozdily
    End Function

    ' Pomocná rekurzivní metoda pro vícerozměrná pole
    Private Sub ProjdiVicerozmernePole(pole1 As Array, pole2 As Array, dimenze As Integer, indexy() As Integer,
                                   rodic As String, ByRef rozdily As List(Of String))
        ' Sets indexy one dimension per recursion level, with the last dimension varying fastest,
        ' and compares the element once every index is set. A 2×2 array is visited as (0,0),
        ' (0,1), (1,0), (1,1), named e.g. "Arr(1,0)". The same indexy array is overwritten
        ' throughout the walk.
        If dimenze = pole1.Rank Then
            ' Máme kompletní souřadnice prvku
            Dim hodnota1 As Object = pole1.GetValue(indexy)
            Dim hodnota2 As Object = pole2.GetValue(indexy)
            Dim popis As String = String.Join(",", indexy)
            rozdily.AddRange(DetekujRozdily(hodnota1, hodnota2, $"{rodic}({popis})"))
        Else
            For i As Integer = 0 To pole1.GetLength(dimenze) - 1
                indexy(dimenze) = i
                ProjdiVicerozmernePole(pole1, pole2, dimenze + 1, indexy, rodic, rozdily)
            Next
        End If
    End Sub



    ' pro porovnavani developokych dat BDS nebo BDT
    Public Function GetChangesInStructure(Strukture1 As Object, Strukture2 As Object, Optional HeadLine As String = "", Optional toleranceDouble As Double = 0.0, Optional ignorovanePrvky As List(Of String) = Nothing) As String()
        '.........................................................................................
        Dim lines As String() = Nothing

        ' Returns the differences from DetekujRozdilyX as an array, one text line each, grown by
        ' one slot per line; when there are none the result is Nothing, not an empty array.
        Dim Rows As Integer = -1
        Dim rozdily As List(Of String)
        rozdily = DetekujRozdilyX(Strukture1, Strukture2, "", toleranceDouble, ignorovanePrvky)
        If rozdily.Count = 0 Then
        Else
            For Each rozdil As String In rozdily
                Rows += 1
                ReDim Preserve lines(Rows)
                lines(Rows) = rozdil
            Next
        End If
        Return lines
    End Function
    ''' <summary>
    ''' Gives the same printout as RozdilyObjektu, but through DetekujRozdilyX, so the Double
    ''' tolerance and the ignore list apply.
    ''' </summary>
    Public Sub RozdilyObjektuX(ByVal mojeStruktura1 As Object, mojeStruktura2 As Object, Optional HeadLine As String = "",
                    Optional toleranceDouble As Double = 0.0, Optional ignorovanePrvky As List(Of String) = Nothing)
        Dim rozdily As List(Of String)
        If HeadLine <> "" Then
            Debug_Print(HeadLine)
        End If
        rozdily = DetekujRozdilyX(mojeStruktura1, mojeStruktura2, "", toleranceDouble, ignorovanePrvky)
        If rozdily.Count = 0 Then
            Debug_Print("The structures are absolutely identical.")
        Else
            Debug_Print("Differences found:")
            For Each rozdil As String In rozdily
                Debug_Print(rozdil)
            Next
        End If

    End Sub

    ''' <summary>
    ''' Works like DetekujRozdily with two additions. A Double on the obj1 side is compared within
    ''' toleranceDouble. Any path listed in ignorovanePrvky, such as "Strm.ID" or "Strm.ID(3)", is
    ''' skipped together with everything under it. Paths must match exactly as they are built from
    ''' field names and element indices.
    ''' </summary>
    Public Function DetekujRozdilyX(obj1 As Object, obj2 As Object, Optional rodic As String = "", Optional toleranceDouble As Double = 0.0, Optional ignorovanePrvky As List(Of String) = Nothing) As List(Of String)
        Dim rozdily As New List(Of String)

        ' Pokud je prvek ignorován, přeskočíme jeho kontrolu
        If ignorovanePrvky IsNot Nothing AndAlso ignorovanePrvky.Contains(rodic) Then
            Return rozdily
        End If


        If obj1 Is Nothing AndAlso obj2 Is Nothing Then Return rozdily
        If obj1 Is Nothing OrElse obj2 Is Nothing Then
            rozdily.Add($"{rodic}: One of the objects is Nothing")
            Return rozdily
        End If

        Dim typ1 As Type = obj1.GetType()

        ' Podpora pro polí libovolných rozměrů
        If typ1.IsArray Then
            Dim pole1 As Array = CType(obj1, Array)
            Dim pole2 As Array = CType(obj2, Array)

            ' Kontrola dimensionality
            If pole1.Rank <> pole2.Rank Then
                rozdily.Add($"{rodic}: Different number of array dimensions ({pole1.Rank}D vs {pole2.Rank}D)")
                Return rozdily
            End If

            ' Kontrola velikosti v každé dimenzi
            For d As Integer = 0 To pole1.Rank - 1
                If pole1.GetLength(d) <> pole2.GetLength(d) Then
                    rozdily.Add($"{rodic}: Different size in dimension {d} ({pole1.GetLength(d)} vs {pole2.GetLength(d)})")
                    Return rozdily
                End If
            Next

            ' Rekurzivní projití vícerozměrného pole
            Dim indexy(pole1.Rank - 1) As Integer
            ProjdiVicerozmernePoleX(pole1, pole2, 0, indexy, rodic, rozdily, toleranceDouble, ignorovanePrvky)
            Return rozdily
        End If


        ' Explicitní kontrola pro Double
        If typ1 Is GetType(Double) Then
            ' Only the type of obj1 is tested, and obj2 is converted with CDbl. Example with
            ' tolerance 0.001: 1.0 against 1.0005 differs by 0.0005 and is not reported, while 1.0
            ' against 1.002 is. A comparison with NaN is always false, so a NaN on either side is
            ' never reported.
            Dim a As Double = CDbl(obj1)
            Dim b As Double = CDbl(obj2)
            If Math.Abs(a - b) > toleranceDouble Then
                rozdily.Add($"{rodic}: Difference in values ​​outside tolerance ({a} vs {b})")
            End If

            Return rozdily
        End If

        ' Kontrola pro primitivní typy a další speciální typy
        If typ1.IsPrimitive OrElse typ1 Is GetType(String) OrElse typ1 Is GetType(Decimal) Then
            ' Single values end up here, so the tolerance does not apply to them.
            If Not obj1.Equals(obj2) Then
                rozdily.Add($"{rodic}: Difference in values ({obj1} vs {obj2})")
            End If
            Return rozdily
        End If

        ' Fields are taken from the type of obj1 and read from both objects with the same
        ' FieldInfo.
        Dim polozky As FieldInfo() = typ1.GetFields(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)

        For Each pole As FieldInfo In polozky
            Dim vrchol As String = If(String.IsNullOrEmpty(rodic), pole.Name, $"{rodic}.{pole.Name}")


            ' Pokud je prvek ignorován, přeskočíme jeho kontrolu
            If ignorovanePrvky IsNot Nothing AndAlso ignorovanePrvky.Contains(vrchol) Then
                Continue For
            End If

            Dim hodnota1 As Object = pole.GetValue(obj1)
            Dim hodnota2 As Object = pole.GetValue(obj2)
            rozdily.AddRange(DetekujRozdilyX(hodnota1, hodnota2, vrchol, toleranceDouble, ignorovanePrvky))
        Next
        Return rozdily
    End Function


    ' Pomocná rekurzivní metoda pro vícerozměrná pole
    Private Sub ProjdiVicerozmernePoleX(pole1 As Array, pole2 As Array, dimenze As Integer, indexy() As Integer, rodic As String, ByRef rozdily As List(Of String), toleranceDouble As Double, ignorovanePrvky As List(Of String))
        ' Walks every index tuple in the same order as ProjdiVicerozmernePole, and passes the
        ' tolerance and ignore list on to each element comparison.
        If dimenze = pole1.Rank Then

            ' Máme kompletní souřadnice prvku
            Dim hodnota1 As Object = pole1.GetValue(indexy)
            Dim hodnota2 As Object = pole2.GetValue(indexy)
            Dim popis As String = String.Join(",", indexy)
            Dim vrcholPrvku As String = $"{rodic}({popis})"

            ' Pokud je prvek ignorován, přeskočíme jeho kontrolu
            If ignorovanePrvky IsNot Nothing AndAlso (ignorovanePrvky.Contains(rodic) OrElse ignorovanePrvky.Contains(vrcholPrvku)) Then
                Exit Sub
            End If

            rozdily.AddRange(DetekujRozdilyX(hodnota1, hodnota2, vrcholPrvku, toleranceDouble, ignorovanePrvky))
        Else
            For i As Integer = 0 To pole1.GetLength(dimenze) - 1
                indexy(dimenze) = i
                ProjdiVicerozmernePoleX(pole1, pole2, dimenze + 1, indexy, rodic, rozdily, toleranceDouble, ignorovanePrvky)
            Next
        End If
    End Sub

End Module
End Namespace
