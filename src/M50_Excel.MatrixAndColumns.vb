Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices.Marshal
Imports EP = OfficeOpenXml
Imports System.Data.OleDb
Imports System.Windows.Forms.DataVisualization.Charting
Imports OfficeOpenXml

Namespace Torlafen.Net
Partial Module M50_Excel

    Sub MatrixToExcel(Title As String, ByRef Matrix2D(,) As Double)

        Dim Sheet = "Debug"
        G_Exc.PathXLS = PathTo.UserPrint
        If G_Exc.PathXLS = "" Then G_Exc.PathXLS = PathTo.User

        Dim Rows = UBound(Matrix2D, 1)
        ' For example, a matrix with UBounds 2 and 3 gives Rows=2 and Cols=5, with headers C0..C3
        ' in Col(2..5). Index 0 of Col and Frm stays Nothing.
        Dim Cols = UBound(Matrix2D, 2) + 2
        Dim Col(Cols) As String
        Dim Frm(Cols) As String

        Col(1) = "Rows\Cols"
        ' "@" formats the column as text, matching the string values in Arr.
        Frm(1) = "@"

        For C = 2 To Cols
            Col(C) = "C" & C - 2
            Frm(C) = "@"
        Next

        Dim Arr(Rows, Cols) As String

        For R = 0 To Rows
            Arr(R, 0) = "R" & R
            For C = 1 To Cols - 1
                Arr(R, C) = Matrix2D(R, C - 1)
            Next
        Next

        G_Exc.Arr = GetTranspArray(Arr)

        PrepareExcelPath("PRINT")
        SaveExcelSheets(Nothing, {Title}, {Sheet}, {Col}, {Frm}, {G_Exc.Arr}, 7)

    End Sub


    Sub StartExcelArrays(nSheets% _
                        , ByRef vTitle() As String, ByRef vSheet() As String, ByRef aaCol()() As String, ByRef aaFrm()() As String, ByRef aaArr2D()(,) As String)

        ' Each array gets nSheets+1 entries, indexed 0 to nSheets, and earlier contents are
        ' discarded.
        ReDim vTitle(nSheets) : ReDim vSheet(nSheets) : ReDim aaCol(nSheets) : ReDim aaFrm(nSheets) : ReDim aaArr2D(nSheets)
        For i = 0 To nSheets
            aaArr2D(i) = Nothing
        Next

    End Sub


    Sub PreserveExcelArrays(nSheets% _
                          , ByRef vTitle() As String, ByRef vSheet() As String, ByRef aaCol()() As String, ByRef aaFrm()() As String, ByRef aaArr2D()(,) As String)

        ' Existing entries are kept. A smaller nSheets drops the trailing sheets.
        ReDim Preserve vTitle(nSheets) : ReDim Preserve vSheet(nSheets) : ReDim Preserve aaCol(nSheets) : ReDim Preserve aaFrm(nSheets) : ReDim Preserve aaArr2D(nSheets)

    End Sub



    Sub DefinePathForExcel()
        G_Exc.PathXLS = WRK.Path
        If G_Exc.PathXLS = "" Then G_Exc.PathXLS = PathTo.User
        G_Exc.JustNameXLS = WRK.JustName
        G_Exc.NameXLS = G_Exc.JustNameXLS & ".XLS"

    End Sub


    Sub PrepareExcelPath(JustName$)

        G_Exc.JustNameXLS = JustName
        G_Exc.PathXLS = PathTo.UserPrint
        If G_Exc.PathXLS = "" Then G_Exc.PathXLS = PathTo.User
        If Not Directory.Exists(G_Exc.PathXLS) Then Directory.CreateDirectory(G_Exc.PathXLS)
        ' This exits before NameXLS is set, so NameXLS keeps the value from an earlier call while
        ' JustNameXLS already holds the new name.
        If Not Directory.Exists(G_Exc.PathXLS) Then ShowError("User_Registered: Can't create '" & G_Exc.PathXLS & "'!", "") : Exit Sub
        G_Exc.NameXLS = G_Exc.JustNameXLS & ".XLS"
        If G_EPPlus Then
            G_Exc.NameXLS = G_Exc.JustNameXLS & ".XLSX"
        Else
            ' Without EPPlus, a 32-bit process keeps .XLS, and any other bit count beeps and also
            ' keeps .XLS.
            If G_Bits = 64 Then
                G_Exc.NameXLS = G_Exc.JustNameXLS & ".HTML"
            ElseIf G_Bits = 32 Then

            Else
                ErrBeep()
            End If
        End If

    End Sub

    Sub GroupMembers(GroupPos%, ByRef VectQTP() As String, ByRef VectQID() As String)

        ' With no members, both arrays keep one empty element rather than being empty.
        ReDim VectQTP(0), VectQID(0)

        Dim GroupMember% = GetNGM(GroupPos)
        If GroupMember = 0 Then Exit Sub

        ReDim VectQTP(GroupMember - 1), VectQID(GroupMember - 1)
        Dim Pos% 'Kvůli raise
        For M = 1 To GroupMember

            Dim TP = BDT.Group.Memb(GroupPos, M, 0)
            Pos = M - 1
            VectQTP(Pos) = TP
            ' Val gives 0 for non-numeric text, so a blank index points at entry 0.
            Dim Strm% = Val(BDT.Group.Memb(GroupPos, M, 1))
            Dim Comp% = Val(BDT.Group.Memb(GroupPos, M, 2))

            Select Case TP
                Case "MF", "HF", "S" : VectQID(Pos) = BDT.Strm.ID(Strm)
                Case "C" : VectQTP(Pos) = "C<S>" : VectQID(Pos) = BDT.C.ID(Comp) & "<" & BDT.Strm.ID(Strm) & ">"
                Case "T" : VectQID(Pos) = BDT.T.ID(Strm)
                Case "P" : VectQID(Pos) = BDT.P.ID(Strm)
                Case "X" : VectQID(Pos) = BDT.X.ID(Strm)
                Case "EPS" : VectQID(Pos) = BDT.Eps.ID(Strm)
                Case "V" : VectQID(Pos) = BDT.A.ID(Strm)
                Case "RE" : VectQTP(Pos) = "R<N>" : VectQID(Pos) = BDT.Reac.ID(Comp) & "<" & BDT.Node.ID(Strm) & ">"
                Case "NR" : VectQTP(Pos) = "R<N>" : VectQID(Pos) = BDT.Reac.ID(Comp) & "<" & BDT.Node.ID(Strm) & ">"
                Case "HTC" : VectQID(Pos) = BDT.Exch.ID(Strm)
                Case "Q" : VectQID(Pos) = BDT.Exch.ID(Strm)
                Case "QMIN" : VectQID(Pos) = GetQminName(Strm, 0)
                ' Str puts a leading space before non-negative numbers, and Trim removes it.
                Case "IMB" : VectQID(Pos) = Trim(Str(Comp)) & "<" & BDT.Node.ID(Strm) & ">"
                ' Unknown types keep their type text but leave the ID as Nothing.
                Case Else
            End Select

        Next

    End Sub

    ''' <summary>
    ''' Input is 1-based and correct only from 1 to 702 (A to ZZ). For example, 28 gives q=1 and
    ''' Rem1=2, so "AB"; 52 gives q=2 and r=0, so "AZ".
    ''' </summary>
    Public Function ConvertColNumberToLetter(ColumnNumber As Integer) As String
        Dim q As Integer
        Dim r As Double
        q = ColumnNumber \ 26
        r = (ColumnNumber / 26) - q
        Dim Rem1 As Integer
        Rem1 = ColumnNumber Mod 26
        Dim Part1 As String
        If q = 0 Then
            Part1 = ""
        ElseIf (q = 1) And (r = 0) Then
            Return "Z"
        ElseIf (q > 1) And (r = 0) Then
            Part1 = Chr(64 + (q - 1))
            Return Part1 & "Z"
        Else
            Part1 = Chr(64 + q)
        End If
        Dim Part2 As String = Chr(64 + Rem1)
        Return Part1 & Part2

    End Function

    Function ExcelColumnNumber(cellReference As String) As Integer
        Dim columnNumber As Integer = 0

        If cellReference Is Nothing Then
            Return 0
        End If

        For Each character As Char In cellReference
            If Char.IsLetter(character) Then
                columnNumber = columnNumber * 26 + (Asc(Char.ToUpperInvariant(character)) - 65 + 1)
            Else
                Exit For
            End If
        Next

        ' The result is 0-based: "A1" gives 0 and "AB12" gives 27. Nothing also returns 0, the
        ' same as column A. A reference starting with a non-letter gives -1.
        Return columnNumber - 1 ' Odečteme 1, protože indexace v Excelu začíná na místě 1
    End Function

    Public Function ZiskejIndexSloupceZReference(cellRef As String) As Integer
        Dim index As Integer = 0
        ' Iterujeme přes znaky v buňkové referenci, dokud nenarazime na číslo (začátek řádku)
        If String.IsNullOrEmpty(cellRef) Then Return -1 ' Vrátí -1, pokud je vstup nesprávný

        ' Výpočet indexu sloupce z písmen
        For i As Integer = 0 To cellRef.Length - 1
            Dim c As Char = cellRef(i)

            If Char.IsLetter(c) Then
                index = index * 26 + (AscW(Char.ToUpper(c)) - AscW("A"c) + 1)
            Else
                ' Cestou, jakmile narazíme na číslo, ukončíme výpočet
                Exit For
            End If
        Next

        ' Excel sloupce začínají od 1, ale 0-indexované
        ' Vrátíme tedy index - 1, abychom dostali 0-indexově počítaný sloupec
        Return index - 1
    End Function

    Public Function GetColumnNameFromCellReference(cellRef As String) As String
        If String.IsNullOrEmpty(cellRef) Then Return ""

        Dim i As Integer = 0
        ' Iterujeme přes znaky v buňkové referenci, dokud nenarazime na jiný znak než písmeno
        While i < cellRef.Length AndAlso Char.IsLetter(cellRef(i))
            i += 1
        End While

        ' Vrátíme část buňky reprezentující sloupec
        If i > 0 Then
            Return cellRef.Substring(0, i).ToUpperInvariant() ' Vrátíme velká písmena pro standardizaci
        Else
            Return "" ' Pokud není zadán platný vstup
        End If
    End Function
    Public Function GetRowNumberFromCellReference(cellRef As String) As Integer
        If String.IsNullOrEmpty(cellRef) Then Return 0

        Dim i As Integer = 0
        ' Iterujeme přes znaky v buňkové referenci, dokud nenarazime na jiný znak než písmeno
        While i < cellRef.Length AndAlso Char.IsLetter(cellRef(i))
            i += 1
        End While

        ' Vrátíme číslo řádku
        If i > 0 Then
            ' A reference with letters but no digits, such as "A", makes CInt throw. A reference
            ' starting with a non-letter returns 0.
            Return CInt(cellRef.Substring(i))
        Else
            Return 0 ' Pokud není zadán platný vstup
        End If
    End Function

    Public Sub MergeTablesByIndex(dt() As DataTable, ByRef dtMerged As DataTable)

        ' dt must hold at least one table. With one table, that same instance is returned.
        dtMerged = dt(0)
        For i = 1 To dt.Length - 1
            dtMerged = MergeTablesByIndex2(dtMerged, dt(i))
        Next

    End Sub
    Public Function MergeTablesByIndex2(t1 As DataTable, t2 As DataTable) As DataTable
        If t1 Is Nothing OrElse t2 Is Nothing Then Throw New ArgumentNullException("t1 or t2", "Both tables must not be null")

        Dim t3 = t1.Clone()
        For Each column As DataColumn In t2.Columns
            Dim newColumnName = column.ColumnName
            Dim counter = 1
            ' Check both passed tables for the columns and ensure uniqueness
            While t3.Columns.Contains(newColumnName)
                ' Interlocked.Increment returns the raised value, so the first renamed column gets
                ' suffix _2, then _3. For example, t1 {ID, Val} and t2 {ID} give {ID, Val, ID_2}.
                newColumnName = $"{column.ColumnName}_{Threading.Interlocked.Increment(counter)}"
            End While
            t3.Columns.Add(newColumnName, column.DataType)
        Next
        ' Zip stops at the shorter table, so extra rows of the longer one are dropped. Values line
        ' up because t2 columns were appended in their own order.
        Dim mergedRows = t1.AsEnumerable().Zip(t2.AsEnumerable(), Function(r1, r2) r1.ItemArray.Concat(r2.ItemArray).ToArray())
        For Each row As Object() In mergedRows
            t3.Rows.Add(row)
        Next
        Return t3
    End Function


    ''' <summary>
    ''' Merge all tables into the first table. Optionally, a primary key can be supplied. If
    ''' that key is hit, then the row will not be merged but overwritten. NULL values will be replaced
    ''' with valid values from other tables however.
    ''' </summary>
    ''' <param name="tables">The source tables. All tables must have the same columns and
    ''' datatypes</param>
    ''' <param name="primaryKeyColumn">The primary key column. Optional.</param>
    ''' <returns>A new table with the accumulated data of all tables</returns>
    Public Function MergeTablesByPrimaryKey(tables As IList(Of DataTable), Optional primaryKeyColumn As String = Nothing) As DataTable
        ' With tables Nothing, Any throws ArgumentNullException before this check.
        If Not tables.Any() Then Throw New ArgumentException("Tables must not be empty", "tables")
        If primaryKeyColumn IsNot Nothing Then
            For Each t In tables
                If Not t.Columns.Contains(primaryKeyColumn) Then Throw New ArgumentException("All tables must have the specified primary key column " & primaryKeyColumn, "primaryKeyColumn")
            Next
        End If
        ' A single table is returned as the same instance, with no copy and no duplicate removal.
        If tables.Count = 1 Then Return tables(0)

        Dim result = New DataTable("TblUnion")
        result.BeginLoadData()
        For Each t As DataTable In tables
            result.Merge(t)
        Next
        result.EndLoadData()

        ' all columns merged with the same primary key = union
        If primaryKeyColumn IsNot Nothing Then
            ' GroupBy buffers all rows before the loop starts, so removing rows from result inside
            ' the loop does not disturb the enumeration. Rows with a null key form one group.
            Dim pkGroups = result.AsEnumerable().GroupBy(Function(r) r(primaryKeyColumn))
            Dim pkGroupsWithMoreThan1Row = pkGroups.Where(Function(g) g.Count() > 1)
            For Each grpDupes In pkGroupsWithMoreThan1Row
                Dim group As IGrouping(Of Object, DataRow) = grpDupes
                ' The kept row comes from the earliest table in the list. Its non-null values win,
                ' and only its null cells are filled from the first later duplicate that has a
                ' value.
                Dim targetRow As DataRow = group.First() ' this is the row that should remain

                For Each col As DataColumn In result.Columns
                    If targetRow.IsNull(col) Then ' no value yet, pick it from the dupe
                        Dim sourceRow As DataRow = group.Skip(1).FirstOrDefault(Function(r) Not r.IsNull(col))
                        If sourceRow IsNot Nothing Then targetRow(col) = sourceRow(col)
                    End If
                Next
                ' remove all but first row
                Dim dupes = grpDupes.Skip(1)
                For Each rowToRemove As DataRow In dupes
                    result.Rows.Remove(rowToRemove)
                Next
            Next
        End If

        Return result
    End Function


End Module
End Namespace
