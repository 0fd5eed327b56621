Namespace Torlafen.Net
Partial Module M82_Libra
    Public Sub RedimPreserveShort2(ByRef Arr2D As Short(,), ByVal iBound As Integer, ByVal jBound As Integer)
        'kopie do 2D Arru, pak rezervace noveho rozmeru a zpetne prekopiruj
        Dim i, j As Integer
        Dim iLBound, iUBound As Integer
        Dim jLBound, jUBound As Integer
        Dim vntSaveArr As Short(,)

        ' Errors raised while reading the bounds are swallowed. Bounds that were not read stay 0,
        ' and Err is cleared before normal error handling resumes.
        On Error Resume Next

        If Arr2D Is Nothing Then
            ReDim Arr2D(0 To 0, 0 To 0)
        Else
            iLBound = LBound(Arr2D, 1)
            iUBound = UBound(Arr2D, 1)
            jLBound = LBound(Arr2D, 2)
            jUBound = UBound(Arr2D, 2)
        End If
        Err.Number = 0
        On Error GoTo 0

        ' A negative new bound leaves the array untouched. Arr2D that was Nothing has already
        ' become a single 0..0 x 0..0 element at this point, and it stays that way.
        If iBound < iLBound Then Exit Sub
        If jBound < jLBound Then Exit Sub

        ReDim vntSaveArr(0 To iUBound, 0 To jUBound)
        For i = iLBound To iUBound
            For j = jLBound To jUBound
                vntSaveArr(i, j) = Arr2D(i, j)
            Next
        Next

        ' The new array is zero-filled. Only the overlap of the old and new shapes is copied back.
        ' Example: old 0..3 x 0..5, new (1, 7) gives 0..1 x 0..7; rows 2..3 are dropped and
        ' columns 6..7 stay 0.
        ReDim Arr2D(0 To iBound, 0 To jBound)
        If iUBound > iBound Then iUBound = iBound
        If jUBound > jBound Then jUBound = jBound

        For i = iLBound To iUBound
            For j = jLBound To jUBound
                Arr2D(i, j) = vntSaveArr(i, j)
            Next
        Next
        ' Releasing the temporary copy lets it be collected.
        vntSaveArr = Nothing
    End Sub

    Public Sub RedimPreserveInt2(ByRef Arr2D As Integer(,), ByVal iBound As Integer, ByVal jBound As Integer)
        'kopie do 2D Arru, pak rezervace noveho rozmeru a zpetne prekopiruj
        Dim i, j As Integer
        Dim iLBound, iUBound As Integer
        Dim jLBound, jUBound As Integer
        Dim vntSaveArr As Integer(,)

        On Error Resume Next

        If Arr2D Is Nothing Then
            ReDim Arr2D(0 To 0, 0 To 0)
        Else
            iLBound = LBound(Arr2D, 1)
            iUBound = UBound(Arr2D, 1)
            jLBound = LBound(Arr2D, 2)
            jUBound = UBound(Arr2D, 2)
        End If
        Err.Number = 0
        On Error GoTo 0

        If iBound < iLBound Then Exit Sub
        If jBound < jLBound Then Exit Sub

        ReDim vntSaveArr(0 To iUBound, 0 To jUBound)
        For i = iLBound To iUBound
            For j = jLBound To jUBound
                vntSaveArr(i, j) = Arr2D(i, j)
            Next
        Next

        ReDim Arr2D(0 To iBound, 0 To jBound)
        If iUBound > iBound Then iUBound = iBound
        If jUBound > jBound Then jUBound = jBound

        For i = iLBound To iUBound
            For j = jLBound To jUBound
                Arr2D(i, j) = vntSaveArr(i, j)
            Next
        Next
        vntSaveArr = Nothing
    End Sub

    Public Sub RedimPreserveStr3(ByRef Matr As String(,,), ByVal iBound As Integer, ByVal jBound As Integer,
                              ByVal kBound As Integer)
        Dim iLBound, iUBound As Integer  'LOWER AND UPPER BOUNDS OF FIRST INDEX OF array
        Dim jLBound, jUBound As Integer  'LOWER AND UPPER BOUNDS OF 2ND INDEX OF array
        Dim kLBound, kUBound As Integer  'LOWER AND UPPER BOUNDS OF 3ND INDEX OF array
        'copy into 3D array, then redim it, then copy back
        Dim i, j, k As Integer
        Dim arrSave(,,) As String
        On Error Resume Next
        If Matr Is Nothing Then
            ReDim Matr(0 To 0, 0 To 0, 0 To 0)
        Else
            iUBound = UBound(Matr, 1)
            jUBound = UBound(Matr, 2)
            kUBound = UBound(Matr, 3)
        End If
        Err.Number = 0
        On Error GoTo 0

        If iBound < 0 Then Exit Sub
        If jBound < 0 Then Exit Sub
        If kBound < 0 Then Exit Sub

        ' .NET's ReDim Preserve may change only the last dimension, so this in-place path is taken
        ' only when the first two upper bounds stay the same. Any other change needs the copy
        ' below.
        If iUBound = iBound And jUBound = jBound Then
            'only the third index changes (this is an optimization)
            ReDim Preserve Matr(0 To iUBound, 0 To jUBound, 0 To kBound)
        Else
            'otherwise it changes the second index, in which case there is *LOTS* more copying to do
            ReDim arrSave(0 To iUBound, 0 To jUBound, 0 To kUBound)
            For i = 0 To iUBound
                For j = 0 To jUBound
                    For k = 0 To kUBound
                        arrSave(i, j, k) = Matr(i, j, k)
                    Next
                Next
            Next

            ReDim Matr(0 To iBound, 0 To jBound, 0 To kBound)
            If iUBound > iBound Then iUBound = iBound
            If jUBound > jBound Then jUBound = jBound
            If kUBound > kBound Then kUBound = kBound

            For i = 0 To iUBound
                For j = 0 To jUBound
                    For k = 0 To kUBound
                        Matr(i, j, k) = arrSave(i, j, k)
                    Next
                Next
            Next
            arrSave = Nothing
        End If
    End Sub

    Public Sub RedimPreserveInt3(ByRef Matr As Integer(,,), ByVal iBound As Integer, ByVal jBound As Integer,
                              ByVal kBound As Integer)
        'kopie do 3D Arru, pak rezervace noveho rozmeru a zpetne prekopiruj
        Dim i, j, k As Integer
        Dim iLBound, iUBound As Integer
        Dim jLBound, jUBound As Integer
        Dim kLBound, kUBound As Integer
        Dim vntSaveArr As Integer(,,)

        On Error Resume Next

        If Matr Is Nothing Then
            ReDim Matr(0 To 0, 0 To 0, 0 To 0)
        Else
            iLBound = LBound(Matr, 1)
            iUBound = UBound(Matr, 1)
            jLBound = LBound(Matr, 2)
            jUBound = UBound(Matr, 2)
            kLBound = LBound(Matr, 3)
            kUBound = UBound(Matr, 3)
        End If
        Err.Number = 0
        On Error GoTo 0

        If iBound < iLBound Then Exit Sub
        If jBound < jLBound Then Exit Sub
        If kBound < kLBound Then Exit Sub

        ' ReDim Preserve can resize only the last dimension, so it is used only when the i and j
        ' bounds are unchanged. A new k bound that is smaller drops the tail of every row.
        If iUBound = iBound And jUBound = jBound Then
            'only the third index changes (this is an optimization)
            ReDim Preserve Matr(0 To iUBound, 0 To jUBound, 0 To kBound)
        Else
            ReDim vntSaveArr(0 To iUBound, 0 To jUBound, 0 To kUBound)
            For i = iLBound To iUBound
                For j = jLBound To jUBound
                    For k = kLBound To kUBound
                        vntSaveArr(i, j, k) = Matr(i, j, k)
                    Next
                Next
            Next

            ReDim Matr(0 To iBound, 0 To jBound, 0 To kBound)
            If iUBound > iBound Then iUBound = iBound
            If jUBound > jBound Then jUBound = jBound
            If kUBound > kBound Then kUBound = kBound

            For i = iLBound To iUBound
                For j = jLBound To jUBound
                    For k = kLBound To kUBound
                        Matr(i, j, k) = vntSaveArr(i, j, k)
                    Next
                Next
            Next
            vntSaveArr = Nothing
        End If
    End Sub

    Public Sub RedimPreserve4(ByRef Matr As Object(,,,), ByVal iBound As Integer, ByVal jBound As Integer,
                              ByVal kBound As Integer, ByVal mBound As Integer)
        'jen zvetsuje radek i,j,k,m
        Dim iUBound As Integer 'UPPER BOUND OF FIRST INDEX OF array
        Dim jUBound As Integer 'UPPER BOUND OF 2ND INDEX OF array
        Dim kUBound As Integer 'UPPER BOUND OF 3RD INDEX OF array
        Dim mUBound As Integer 'UPPER BOUND OF 4TH INDEX OF array
        'copy into 4D array, then redim it, then copy back
        Dim i, j, k, m As Integer
        Dim arrSave(,,,) As Object
        On Error Resume Next
        If Matr Is Nothing Then
            ReDim Matr(0 To 0, 0 To 0, 0 To 0, 0 To 0)
        Else
            iUBound = UBound(Matr, 1)
            jUBound = UBound(Matr, 2)
            kUBound = UBound(Matr, 3)
            mUBound = UBound(Matr, 4)
        End If
        Err.Number = 0
        On Error GoTo 0
        If iBound < 0 Then Exit Sub
        If jBound < 0 Then Exit Sub
        If kBound < 0 Then Exit Sub
        If mBound < 0 Then Exit Sub

        ' ReDim Preserve may change only the fourth dimension, so it is used only when the first
        ' three upper bounds already match. Otherwise every element is copied out and back.
        If iUBound = iBound And jUBound = jBound And kUBound = kBound Then
            'only the fourth index changes (this is an optimization)
            ReDim Preserve Matr(0 To iUBound, 0 To jUBound, 0 To kUBound, 0 To mBound)
        Else
            'otherwise one of the first three indexes changes, in which case there is *LOTS* more copying to do
            ReDim arrSave(0 To iUBound, 0 To jUBound, 0 To kUBound, 0 To mUBound)
            For i = 0 To iUBound
                For j = 0 To jUBound
                    For k = 0 To kUBound
                        For m = 0 To mUBound
                            arrSave(i, j, k, m) = Matr(i, j, k, m)
                        Next
                    Next
                Next
            Next

            ReDim Matr(0 To iBound, 0 To jBound, 0 To kBound, 0 To mBound)
            If iUBound > iBound Then iUBound = iBound
            If jUBound > jBound Then jUBound = jBound
            If kUBound > kBound Then kUBound = kBound
            If mUBound > mBound Then mUBound = mBound

            For i = 0 To iUBound
                For j = 0 To jUBound
                    For k = 0 To kUBound
                        For m = 0 To mUBound
                            Matr(i, j, k, m) = arrSave(i, j, k, m)
                        Next
                    Next
                Next
            Next
            arrSave = Nothing
        End If
    End Sub

    '****************************************************************************
    Public Function GetObjectIdx(ByVal TheName As String, ByVal TheList As ComboBox) As Integer
        'returns the index in combobox->items where item.text=TheName
        'returns -1 when not found
        Dim n As Integer
        Dim s As String
        GetObjectIdx = -1
        ' Both sides are trimmed and uppercased, so the match ignores case and surrounding spaces.
        ' An empty or blank name returns -1 without scanning. The first match wins, and the index
        ' is zero-based.
        TheName = UCase(Trim(TheName))
        If TheName = "" Then Exit Function
        For n = 1 To TheList.Items.Count
            s = TheList.Items.Item(n - 1).ToString.ToUpper.Trim
            If TheName = s Then
                'nalezeno
                GetObjectIdx = n - 1
                Exit For
            End If
        Next n
    End Function

    Public Function GetObjectIdx2(ByVal TheName As String, ByVal TheList As ComboBox) As Integer
        'returns the index in combobox->items where item.value=TheName
        'returns -1 when not found
        Dim n As Integer
        Dim s As String
        GetObjectIdx2 = -1
        TheName = UCase(Trim(TheName))
        If TheName = "" Then Exit Function
        For n = 1 To TheList.Items.Count
            ' Every item must be a clsItemMembers, or CType throws. The match uses Value, not the
            ' displayed text.
            s = CType(TheList.Items.Item(n - 1), clsItemMembers).Value.ToString.ToUpper.Trim
            If TheName = s Then
                'nalezeno
                GetObjectIdx2 = n - 1
                Exit For
            End If
        Next n
    End Function

    Public Function GetObjectIdx2(ByVal TheName As String, ByVal TheList As ListBox) As Integer
        'returns the index in listbox->items where item.value=TheName
        'returns -1 when not found
        Dim n As Integer
        Dim s As String
        GetObjectIdx2 = -1
        TheName = UCase(Trim(TheName))
        If TheName = "" Then Exit Function
        For n = 1 To TheList.Items.Count
            s = CType(TheList.Items.Item(n - 1), clsItemMembers).Value.ToString.ToUpper.Trim
            If TheName = s Then
                'nalezeno
                GetObjectIdx2 = n - 1
                Exit For
            End If
        Next n
    End Function

    Public Function GetObjectIdx_Like(ByVal TheName As String, ByVal TheList As ComboBox) As Integer
        'returns the index in combobox->items where item.text matches the pattern TheName
        'returns -1 when not found
        Dim n As Integer
        Dim s As String
        GetObjectIdx_Like = -1
        TheName = UCase(Trim(TheName))
        If TheName = "" Then Exit Function
        For n = 1 To TheList.Items.Count
            s = TheList.Items.Item(n - 1).ToString.ToUpper.Trim
            ' TheName is the Like pattern and the item is the string tested. Both are uppercased,
            ' so wildcards (? * # [..]) work case-insensitively. A name without wildcards acts as
            ' an exact match.
            If s Like TheName Then
                'nalezeno
                GetObjectIdx_Like = n - 1
                Exit For
            End If
        Next n
    End Function

    ''' <returns>List index or -1</returns>
    Public Function GetObjectVal(ByVal ItemValue As Integer, ByVal TheList As ComboBox) As Integer
        'returns the index in combobox->items where object.value=ItemValue
        'returns -1 when not found
        Dim iIdx As Integer = -1
        Dim n As Integer = iIdx
        ' The For Each casts every item to clsItemMembers. n starts at -1 and is incremented
        ' first, so the first item is index 0.
        For Each LI As clsItemMembers In TheList.Items
            n = n + 1
            Dim a As String = LI.Value
            Dim t As String = LI.Text
            ' This is a string comparison against the decimal form of ItemValue. A Value of "007"
            ' does not match 7.
            If a = ItemValue.ToString Then
                iIdx = n
                Exit For
            End If
        Next
        Return iIdx
    End Function
    Public Function GetObjectVal(ByVal ItemValue As Integer, ByVal TheList As ListBox) As Integer
        'returns the index in listbox->items where object.value=ItemValue
        'returns -1 when not found
        Dim iIdx As Integer = -1
        Dim n As Integer = iIdx
        For Each LI As clsItemMembers In TheList.Items
            n = n + 1
            Dim a As String = LI.Value
            Dim t As String = LI.Text
            If a = ItemValue.ToString Then
                iIdx = n
                Exit For
            End If
        Next
        Return iIdx
    End Function

    Public Function GetObjectTxt(ByVal ItemText As String, ByVal TheList As ListBox) As Integer
        'returns the index in listbox->items where object.text=ItemText
        'returns -1 when not found
        Dim iIdx As Integer = -1
        Dim n As Integer = iIdx

        ' Unlike GetListboxIdx, nothing is trimmed here. ItemText must not be Nothing, because
        ' ToUpper is called on it.
        ItemText = ItemText.ToUpper
        For Each LI As clsItemMembers In TheList.Items
            n = n + 1
            Dim a As String = LI.Value
            Dim t As String = LI.Text.ToUpper
            If t = ItemText Then
                iIdx = n
                Exit For
            End If
        Next
        Return iIdx
    End Function

    Public Function GetListboxIdx(ByVal TheName As String, ByVal TheList As ListBox) As Integer
        'returns the index in listbox->items where item.text=TheName
        'returns -1 when not found
        Dim n As Integer
        Dim s As String
        GetListboxIdx = -1
        TheName = UCase(Trim(TheName))
        If TheName = "" Then Exit Function
        For n = 1 To TheList.Items.Count
            s = TheList.Items.Item(n - 1).ToString.ToUpper.Trim
            If TheName = s Then
                'nalezeno
                GetListboxIdx = n - 1
                Exit For
            End If
        Next n
    End Function

    Public Function GetListboxIdx_Like(ByVal TheName As String, ByVal TheList As ListBox) As Integer
        'returns the index in listbox->items where item.text matches the pattern TheName
        'returns -1 when not found
        Dim n As Integer
        Dim s As String
        GetListboxIdx_Like = -1
        TheName = UCase(Trim(TheName))
        If TheName = "" Then Exit Function
        For n = 1 To TheList.Items.Count
            s = TheList.Items.Item(n - 1).ToString.ToUpper.Trim
            If s Like TheName Then
                'nalezeno
                GetListboxIdx_Like = n - 1
                Exit For
            End If
        Next n
    End Function

    ''' <param name="VarTP">variable type character</param>
    ''' <param name="VarID">variable name/Tag/short name</param>
    ''' <returns>the row index in a series of the same type varibles (1 to count)</returns>
    Public Function GetVariableIdx(ByVal VarTP As String, ByVal VarID As String) As Integer
        'vraci index promenne ve vektoru
        Select Case VarTP
            ' All four stream-related types look up the same BDT.Strm.ID vector.
            Case Is = "S", "MF", "HF", "M"
                Return GetVectorIdx(1, VarID, BDT.Strm.ID)
            Case Is = "C"
                Return GetVectorIdx(1, VarID, BDT.C.ID)
            Case Is = "T"
                Return GetVectorIdx(1, VarID, BDT.T.ID)
            Case Is = "P"
                Return GetVectorIdx(1, VarID, BDT.P.ID)
            Case Is = "X"
                Return GetVectorIdx(1, VarID, BDT.X.ID)
            Case Is = "EPS"
                Return GetVectorIdx(1, VarID, BDT.Eps.ID)
            Case Is = "V"
                Return GetVectorIdx(1, VarID, BDT.A.ID)
            ' These types have no vector and always give 0, the same value as not found.
            Case "QMIN", "GD" 'QMIN alias GD proudu testovaci pracky
                Return 0
            ' An unknown type beeps and then returns 0, the default Integer value.
            Case Else
                ErrBeep()
        End Select
    End Function

    Public Function GetItemPosition(ByVal StartAt As Integer, ByVal hledanyText As String,
        ByVal vektor As String()) As Integer
        ' The search always covers the whole array from index 0, whatever StartAt is. StartAt only
        ' decides the not-found result, StartAt - 1. The match is exact and case-sensitive.
        Dim shoda = Array.FindIndex(vektor, Function(s) s = hledanyText)
        If shoda < 0 Then
            Dim nalezen = Array.Exists(vektor, Function(s) s = hledanyText)
            shoda = StartAt - 1
        End If

        Return shoda
    End Function

    Public Function GetItemPosition(ByVal StartAt As Integer, ByVal hledaneCislo As Integer,
        ByVal ciselnyVektor As Integer()) As Integer
        ' The whole array is searched, and StartAt matters only for the not-found value StartAt -
        ' 1.
        Dim shoda = Array.FindIndex(ciselnyVektor, Function(x) x = hledaneCislo)
        If shoda < 0 Then
            Dim nalezen = Array.Exists(ciselnyVektor, Function(x) x = hledaneCislo)
            shoda = StartAt - 1
        End If

        Return shoda
    End Function

    ''' <summary>
    ''' Vyhledá index prvního řádku v matici, kter0 obsahuje zadaný text ve vybraném sloupci.
    ''' </summary>
    ''' <param name="startRow">Řádek odkud začíná hledání</param>
    ''' <param name="hledanyText">Hledaný text - shodu hledáme jen pro začátek textu řádky</param>
    ''' <param name="matice">Matice s textem - index řádky = index v matici</param>
    ''' <param name="indexSloupce">Index sloupce</param>
    ''' <returns>Index řádky kde je první výskyt, startRow - 1 pokud nenalezen.</returns>
    Public Function GetMatrixRowIdx(ByVal startRow As Integer, ByVal hledanyText As String,
        ByVal matice As String(,), ByVal indexSloupce As Integer) As Integer
        Dim pocetRadku As Integer = matice.GetLength(0)

        ' The range holds rows startRow to the last row, and the found offset is shifted back by
        ' startRow. Example: 5 rows, startRow 2 searches rows 2..4, and a hit at offset 1 returns
        ' 3. startRow equal to the row count searches nothing. A larger startRow makes Range
        ' throw.
        Dim rozsah = Enumerable.Range(startRow, pocetRadku - startRow)
        Dim selekce = rozsah.Select(Function(r) matice(r, indexSloupce))
        Dim seznamRadku = selekce.ToArray()
        ' This is a whole-string, case-sensitive equality test, not a prefix match.
        Dim idxOfValue As Integer = Array.FindIndex(seznamRadku, Function(line) line = hledanyText)

        If idxOfValue <> -1 Then
            Return idxOfValue + startRow
        Else
            Return startRow - 1
        End If
    End Function

    Public Function GetMatrixColIdx(ByVal startCol As Integer, ByVal hledanyText As String,
        ByVal matice As String(,), ByVal indexRadku As Integer) As Integer
        Dim pocetSloupcu As Integer = matice.GetLength(1)

        ' The columns searched run from startCol to the last column. Example: 6 columns, startCol
        ' 4 searches columns 4..5, and a hit at offset 0 returns 4. Not found returns startCol -
        ' 1.
        Dim rozsah = Enumerable.Range(startCol, pocetSloupcu - startCol)
        Dim selekce = rozsah.Select(Function(c) matice(indexRadku, c))
        Dim seznamSloupcu = selekce.ToArray()
        Dim idxOfValue As Integer = Array.FindIndex(seznamSloupcu, Function(col) col = hledanyText)

        If idxOfValue <> -1 Then
            Return idxOfValue + startCol
        Else
            Return startCol - 1
        End If
    End Function

    ''' <summary>
    ''' This returns only matches from its own fixed sample array. It takes no input.
    ''' </summary>
    Public Function VratVsechnyShody() As IEnumerable(Of String)

        Dim data As String() = {"Jablko", "BANÁN", "Pomeranč"}
        Dim sh As String = "banán"
        ' Case-insensitive "contains" check.

        Dim vysledek = data.Any(Function(s) s.IndexOf(sh, StringComparison.CurrentCultureIgnoreCase) >= 0)
        ' Where is deferred, so the caller runs the filter when it enumerates the result. With
        ' this data only "BANÁN" matches, through the culture-aware, case-insensitive IndexOf.
        Dim result = data.Where(Function(m) m.IndexOf(sh, StringComparison.CurrentCultureIgnoreCase) >= 0)

        Return result
    End Function

    Public Sub UkazkaPouzitiTabulky(ByVal pathXLSX As String, ByVal nazevListu As String, ByVal nazevSloupce As String, ByVal hledanyText As String)


        Dim prohledavanaTabulka As DataTable = NactiExcelPomociOleDb(pathXLSX, nazevListu)      ' Načti data z Excelu pomocí ADO.NET

        ' --- ZAČÁTEK HLEDÁNÍ SHODY ---
        Dim hlavickaSloupce As String = nazevSloupce        ' Můžete změnit na "Popis" pro jiný sloupec
        Dim nalezenyRadek As DataRow = Nothing              ' Proměnná pro uložení nalezeného řádku
        Dim nalezenySloupec As String = ""                  ' Proměnná pro uložení názvu sloupce, kde byla shoda nalezena

        ' Hledaný text upravíme tak, aby se ve filtru bral doslova
        Dim hledanyTextFiltr As New System.Text.StringBuilder()
        ' The text goes inside a quoted DataTable.Select literal. Wildcards and brackets are
        ' wrapped in [] so they match literally, and a single quote is doubled so it cannot end
        ' the literal. Nothing is treated as an empty search text.
        For Each znak As Char In If(hledanyText, "")
            Select Case znak
                Case "*"c, "%"c, "["c, "]"c
                    hledanyTextFiltr.Append("[").Append(znak).Append("]")
                Case "'"c
                    hledanyTextFiltr.Append("''")
                Case Else
                    hledanyTextFiltr.Append(znak)
            End Select
        Next

        ' 1. POKUSÍME SE NALÉZT SHODU V ČASTO HLEDANÉM PRVNÍM SLOUPCI
        ' Toto je optimalizace, která prohledá jen jeden sloupec a je velmi rychlá.
        Dim vyraziShody As DataRow() = prohledavanaTabulka.Select(String.Format("{0} LIKE '%{1}%'", ZavorkujSloupec(hlavickaSloupce), hledanyTextFiltr.ToString()))

        ' Pokud se v prvním sloupci našlo alespoň jedno odpovídající řádek...
        If vyraziShody.Length > 0 Then
            ' ... tak si vezmeme ten první.
            nalezenyRadek = vyraziShody(0)
            ' Víme, že když se našel v tomto sloupci, tak ho uložíme.
            nalezenySloupec = hlavickaSloupce


        Else
            ' 2. POKUD SHODA NENÍ V PRVNÍM SLOUPCI, PROHLEDÁME VŠECHNY
            '    Pokud v prvním sloupci nic nenajdeme, musíme projít všechny ostatní.
            '    Vytvoříme si tedy filtr, který zkontroluje všechny sloupce.

            Dim vsechnyPodminky As New List(Of String)
            ' When the chosen column has no hit, every column is ORed into one filter, including
            ' the one already searched. The first matching row in table order wins.
            For Each sloupec As DataColumn In prohledavanaTabulka.Columns
                ' Přidáme podmínku pro každý sloupec (i ten první, ze kterého se nic nenašlo)
                vsechnyPodminky.Add(String.Format("{0} LIKE '%{1}%'", ZavorkujSloupec(sloupec.ColumnName), hledanyTextFiltr.ToString()))
            Next

            ' Spojíme všechny podmínky logickým "OR"
            Dim finalniFiltr As String = String.Join(" OR ", vsechnyPodminky)

            ' Provedeme hledání pomocí univerzálního filtru
            Dim nalezeneRadekVsude As DataRow() = prohledavanaTabulka.Select(finalniFiltr)
            ' Pokud se něco našlo...
            If nalezeneRadekVsude.Length > 0 Then
                nalezenyRadek = nalezeneRadekVsude(0)
                ' A nyní si musíme najít, ve kterém sloupci to bylo
                For Each sloupec As DataColumn In prohledavanaTabulka.Columns
                    ' Převedeme hodnotu v buňce na string a zkontrolujeme, jestli obsahuje náš text
                    Dim hodnotaVeSloupci As String = TryCast(nalezenyRadek(sloupec), String)
                    ' The raw search text is used here, not the escaped filter text, because
                    ' IndexOf has no wildcards.
                    If hodnotaVeSloupci IsNot Nothing AndAlso hodnotaVeSloupci.IndexOf(hledanyText, StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                        nalezenySloupec = sloupec.ColumnName
                        Exit For ' Máme ukáznutno
                    End If
                Next
            End If
        End If

        ' --- KONEC HLEDÁNÍ, ZPRACOVÁNÍ VÝSLEDKU ---
        ' Kontrola, zda byl řádek nalezen a co s ním dělat
        If nalezenyRadek IsNot Nothing Then
            ' ZÍSKÁNÍ CELÉHO ŘÁDKU A INDEXU
            Dim celyRadek As DataRow = nalezenyRadek
            ' This is the zero-based position among data rows. With HDR=Yes the sheet's header row
            ' is not counted.
            Dim indexRadku As Integer = prohledavanaTabulka.Rows.IndexOf(celyRadek)

            ' VÝPIS VÝSLEDKŮ
            Console.WriteLine(String.Format("Úspěch! Nalezeno na řádku index: {0}, ve sloupci: '{1}'", indexRadku, nalezenySloupec))

            ' UKÁZKA PŘÍSTUPU K JINÝM SLOUPCŮM TOHOTO ŘÁDKU
            If prohledavanaTabulka.Columns.Contains("Ovoce") AndAlso prohledavanaTabulka.Columns.Contains("Popis") Then
                Console.WriteLine(String.Format("Celý řádek: Ovoce = {0}, Popis = {1}", celyRadek("Ovoce"), celyRadek("Popis")))
            End If

            ' Zde můžete dělat další operace s 'celyRadek' nebo 'indexRadku'
        Else
            Console.WriteLine(String.Format("Zadaný text '{0}' nebyl v žádném sloupci tabulky nalezen.", hledanyText))
        End If


        ' This waits for Enter on the console before returning.
        Console.ReadLine()

    End Sub

    Private Function ZavorkujSloupec(ByVal nazev As String) As String
        ' Název sloupce pro filtr DataTable.Select v hranatých závorkách
        Return "[" & nazev.Replace("\", "\\").Replace("]", "\]") & "]"
    End Function

    Public Function NactiExcelPomociOleDb(cestaKSouboru As String, nazevListu As String) As DataTable

        Dim vystup As New DataTable()
        ' HDR=Yes takes the first sheet row as column names. IMEX=1 makes the driver read
        ' mixed-type columns as text.
        Dim connString As String = String.Format("Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Extended Properties=""Excel 12.0 Xml;HDR=Yes;IMEX=1""", cestaKSouboru)

        ' The Using blocks close and dispose the connection and adapter even when Open or Fill
        ' throws.
        Using connection As New OleDb.OleDbConnection(connString)
            ' Název listu v Excelu nesmí obsahovat hranaté závorky
            Dim sqlQuery As String = String.Format("SELECT * FROM [{0}$]", If(nazevListu, "").Replace("[", "").Replace("]", ""))
            Using dataAdapter As New OleDb.OleDbDataAdapter(sqlQuery, connection)
                connection.Open()
                dataAdapter.Fill(vystup)
                connection.Close()
            End Using
        End Using

        Return vystup
    End Function

    Public Function GetVarVectorIdx(ByVal StartAt As Integer, ByVal TheName As Object, ByVal vntVect() As Object) As Integer
        'returns the index in VntVect, N1 onwards (1 based) where VntVect(N1)=TheName
        'returns StartAt-1 when not found
        Dim n As Integer
        GetVarVectorIdx = StartAt - 1
        ' The name is trimmed and uppercased, but each element is only uppercased. An element with
        ' surrounding spaces therefore never matches. A blank name returns StartAt - 1.
        TheName = UCase(Trim(TheName.ToString)) : If TheName.ToString = "" Then Exit Function
        If Not IsArrayOK(vntVect) Then Exit Function
        ' The scan runs from StartAt up to the upper bound. StartAt past the end runs no loop and
        ' gives StartAt - 1.
        For n = StartAt To UBound(vntVect)
            If UCase(vntVect(n).ToString) = TheName.ToString Then
                'nalezeno
                GetVarVectorIdx = n
                Exit For
            End If
        Next
    End Function

    Public Function GetVarVectorIdx(ByVal StartAt As Integer, ByVal TheName As Integer, ByVal vntVect() As Integer) As Integer
        'returns the index in VntVect, N1 onwards (1 based) where VntVect(N1)=TheName
        'returns StartAt-1 when not found
        Dim n As Integer
        GetVarVectorIdx = StartAt - 1
        If Not IsArrayOK(vntVect) Then Exit Function
        For n = StartAt To UBound(vntVect)
            If vntVect(n) = TheName Then
                'nalezeno
                GetVarVectorIdx = n
                Exit For
            End If
        Next
    End Function

    Public Function GetVectorIdx(ByVal StartAt As Integer, ByVal TheName As String, ByVal TheVect() As String) As Integer
        Dim n As Integer
        If IsArrayOK(TheVect) Then
            For n = StartAt To UBound(TheVect)
                ' Comparison is case-insensitive via UCase on both sides, and the first match at
                ' or after StartAt wins.
                If UCase(TheVect(n)) = UCase(TheName) Then
                    GetVectorIdx = n
                    Exit Function
                End If
            Next n
        End If
        'neuspech
        GetVectorIdx = StartAt - 1
    End Function

    Public Function GetVectorIdx(ByVal StartAt As Integer, ByVal Number As Integer, ByVal Vect() As Integer) As Integer
        Dim n As Integer
        If IsArrayOK(Vect) Then
            For n = StartAt To UBound(Vect)
                If Vect(n) = Number Then
                    GetVectorIdx = n
                    Exit Function
                End If
            Next n
        End If
        'neuspech
        GetVectorIdx = StartAt - 1
    End Function

    Public Function GetVectorIdx_Like(ByVal StartAt As Integer, ByVal TheName As String, ByVal TheVect() As String) As Integer
        Dim n As Integer
        If IsArrayOK(TheVect) Then
            For n = StartAt To UBound(TheVect)
                ' The element is tested against TheName as a Like pattern. Both are uppercased, so
                ' the match ignores case.
                If UCase(TheVect(n)) Like UCase(TheName) Then
                    GetVectorIdx_Like = n
                    Exit Function
                End If
            Next n
        End If
        'neuspech
        GetVectorIdx_Like = StartAt - 1
    End Function

    Public Function GetVectorLastIdx(ByVal StartAt As Integer, ByVal TheName As String, ByVal TheVect() As String) As Integer
        'returns the last index in TheVect, where TheVect(Idx)=TheName and Idx >= StartAt
        'returns StartAt-1 when not found
        Dim n As Integer
        If IsArrayOK(TheVect) Then
            ' Scanning backwards from the upper bound returns the last match that is not below
            ' StartAt.
            For n = UBound(TheVect) To StartAt Step -1
                If UCase(TheVect(n)) = UCase(TheName) Then
                    GetVectorLastIdx = n
                    Exit Function
                End If
            Next n
        End If
        'neuspech
        GetVectorLastIdx = StartAt - 1
    End Function
End Module
End Namespace
