' Stand-in for Microsoft Excel automation (Microsoft.Office.Interop.Excel, Office core, Word): no Excel can be had here.
' Only the members the program calls, early- or late-bound. Workbooks keep their cells in EPPlus packages and open/save
' real .xlsx files; an old binary .xls can't be read. Charts and shapes keep their settings but draw nothing, and
' nothing is printed. CreateObject("Excel.Application") finds Application by its ProgId.
Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports OfficeOpenXml

Namespace Microsoft.Office.Interop.Excel

    Friend Module XlHelp
        Friend Const MaxRows As Integer = 1048576, MaxCols As Integer = 16384

        Friend Function Given(o As Object) As Boolean
            Return o IsNot Nothing AndAlso Not TypeOf o Is Missing
        End Function

        ' Column number of a letter code: A = 1, Z = 26, AA = 27.
        Friend Function ColNumber(letters As String) As Integer
            Dim n As Integer = 0
            For Each ch As Char In letters.ToUpperInvariant()
                n = n * 26 + (AscW(ch) - 64)
            Next
            Return n
        End Function

        ' A cell value as Excel takes it from a typed entry: a leading apostrophe keeps text, "=" starts a formula,
        ' a number in the local format becomes a Double.
        Friend Function EntryValue(v As Object, ByRef formula As String) As Object
            formula = Nothing
            If TypeOf v Is String Then
                Dim s As String = CStr(v)
                If s.StartsWith("'") Then Return s.Substring(1)
                If s.StartsWith("=") AndAlso s.Length > 1 Then formula = s.Substring(1) : Return Nothing
                Dim d As Double
                ' Only numbers are converted. A date string stays text here, while Excel turns it
                ' into a date.
                If s.Trim() <> "" AndAlso Double.TryParse(s, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands,
                                                          Globalization.CultureInfo.CurrentCulture, d) Then Return d
                If s = "" Then Return Nothing
                Return s
            End If
            If TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Long OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then Return CDbl(v)
            Return v
        End Function
    End Module

    <ComVisible(True), ProgId("Excel.Application")>
    Public Class Application
        Private ReadOnly _books As Workbooks
        Private _active As Workbook
        Private _window As Window
        Friend Selected As Object
        Friend Clip As Range
        Friend LastFind As Range, LastWhat As String, LastWhole As Boolean, LastCase As Boolean

        Public Sub New()
            _books = New Workbooks(Me)
        End Sub

        Public Property Caption As String = "Microsoft Excel"
        Public Property DisplayAlerts As Boolean = True
        Public Property Visible As Boolean
        Public Property ScreenUpdating As Boolean = True
        Public Property WindowState As XlWindowState = XlWindowState.xlNormal
        Public Property SheetsInNewWorkbook As Integer = 1
        Public Property CutCopyMode As Object
            Get
                ' CutCopyMode reads back only True or False here, and a cut is never tracked,
                ' while Excel answers False, xlCopy or xlCut.
                Return Clip IsNot Nothing
            End Get
            Set(value As Object)
                If Not CBool(value) Then Clip = Nothing
            End Set
        End Property
        ''' <summary>
        ''' Version is fixed at 16.0 in this stub, while Excel reports the version of the running
        ''' installation.
        ''' </summary>
        Public ReadOnly Property Version As String = "16.0"
        Public ReadOnly Property Value As String = "Microsoft Excel"
        Public ReadOnly Property Name As String = "Microsoft Excel"
        ' A 32-bit handle value, as the object model gives it.
        Public ReadOnly Property Hinstance As Integer
            Get
                ' Here Hinstance is the current process's handle, not the module instance handle
                ' that Excel returns.
                Return Process.GetCurrentProcess().Handle.ToInt32()
            End Get
        End Property
        Public ReadOnly Property Application As Application
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return _books
            End Get
        End Property
        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return _active
            End Get
        End Property
        Public ReadOnly Property ActiveSheet As Object
            Get
                Return If(_active Is Nothing, Nothing, _active.ActiveSheet)
            End Get
        End Property
        Public ReadOnly Property ActiveCell As Range
            Get
                Dim ws As Worksheet = ActiveSheet
                Return If(ws Is Nothing, Nothing, ws.Cells(ws.CurRow, ws.CurCol))
            End Get
        End Property
        Public ReadOnly Property ActiveChart As Chart
            Get
                Dim ws As Worksheet = ActiveSheet
                ' ActiveChart here is the chart of the last shape on the active sheet, or Nothing
                ' when that shape holds no chart, while Excel answers the chart that has been
                ' activated, if any.
                Return If(ws Is Nothing OrElse ws.Shapes.Count = 0, Nothing, ws.Shapes.Item(ws.Shapes.Count).Chart)
            End Get
        End Property
        Public ReadOnly Property ActiveWindow As Window
            Get
                If _window Is Nothing Then _window = New Window(Me)
                Return _window
            End Get
        End Property
        Public ReadOnly Property Selection As Object
            Get
                Return If(Selected, ActiveCell)
            End Get
        End Property
        Public ReadOnly Property Sheets As Sheets
            Get
                Return If(_active Is Nothing, Nothing, _active.Sheets)
            End Get
        End Property
        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property
        Public ReadOnly Property Charts As Charts
            Get
                ' In Excel, Application.Charts holds the chart sheets of the active workbook,
                ' while this stub's Charts only adds embedded charts to the active sheet.
                Return New Charts(Me)
            End Get
        End Property
        Public ReadOnly Property Cells As Range
            Get
                Dim ws As Worksheet = ActiveSheet
                Return ws.Cells
            End Get
        End Property
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Dim ws As Worksheet = ActiveSheet
            Return ws.Range(Cell1, Cell2)
        End Function
        Public ReadOnly Property Rows As Range
            Get
                Dim ws As Worksheet = ActiveSheet
                Return ws.Rows
            End Get
        End Property
        Public ReadOnly Property Columns As Range
            Get
                Dim ws As Worksheet = ActiveSheet
                Return ws.Columns
            End Get
        End Property
        Public Function InchesToPoints(Inches As Double) As Double
            Return Inches * 72
        End Function
        Public Sub Calculate()
            For Each wb As Workbook In _books
                wb.Package.Workbook.Calculate()
            Next
        End Sub
        ''' <summary>
        ''' Quit closes every workbook without saving. Excel first prompts to save unsaved changes
        ''' while DisplayAlerts is True.
        ''' </summary>
        Public Sub Quit()
            For Each wb As Workbook In _books.ToArray()
                wb.Close(False)
            Next
        End Sub

        Friend Sub Activate(wb As Workbook)
            _active = wb
        End Sub
        Friend Sub Closed(wb As Workbook)
            If _active Is wb Then _active = If(_books.Count > 0, _books.Item(_books.Count), Nothing)
        End Sub
    End Class

    Public Class Workbooks
        Implements IEnumerable
        Private ReadOnly _app As Application
        Private ReadOnly _list As New List(Of Workbook)

        Friend Sub New(app As Application)
            _app = app
        End Sub
        Public ReadOnly Property Application As Application
            Get
                Return _app
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Object) As Workbook
            Get
                If TypeOf Index Is String Then
                    Dim nm As String = CStr(Index)
                    Dim wb = _list.FirstOrDefault(Function(b) String.Equals(b.Name, nm, StringComparison.OrdinalIgnoreCase) OrElse
                                                              String.Equals(Path.GetFileNameWithoutExtension(b.Name), nm, StringComparison.OrdinalIgnoreCase))
                    If wb Is Nothing Then Throw New COMException("Subscript out of range", &H8002000B)
                    Return wb
                End If
                ' A number outside 1 to Count fails with the list's ArgumentOutOfRangeException
                ' here, not with Excel's "Subscript out of range" COM error.
                Return _list(CInt(Index) - 1)
            End Get
        End Property
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            Dim wb As Workbook
            ' Only a file name counts as a template, so a numeric XlWBATemplate value that Excel
            ' uses to pick the sheet type is ignored.
            If Given(Template) AndAlso TypeOf Template Is String Then
                wb = New Workbook(_app, CStr(Template), Nothing, False)
                wb.FullName = ""
            Else
                wb = New Workbook(_app, Nothing, Nothing, False)
                For i As Integer = 1 To Math.Max(1, _app.SheetsInNewWorkbook)
                    wb.Sheets.Add(After:=If(wb.Sheets.Count = 0, Nothing, wb.Sheets.Item(wb.Sheets.Count)))
                Next
            End If
            ' Excel keeps counting Book numbers up through the session, while this stub numbers
            ' from the current count. For example, with Book1 closed and Book2 open, the next
            ' workbook is named Book2 again.
            wb.Name = "Book" & (_list.Count + 1)
            Return Attach(wb)
        End Function
        ''' <summary>
        ''' The options after ReadOnly and Password are ignored here, while Excel applies them, for
        ''' example Format and Delimiter when it reads text files.
        ''' </summary>
        Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing,
                             Optional Format As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing,
                             Optional IgnoreReadOnlyRecommended As Object = Nothing, Optional Origin As Object = Nothing, Optional Delimiter As Object = Nothing,
                             Optional Editable As Object = Nothing, Optional Notify As Object = Nothing, Optional Converter As Object = Nothing,
                             Optional AddToMru As Object = Nothing, Optional Local As Object = Nothing, Optional CorruptLoad As Object = Nothing) As Workbook
            Dim full As String = Path.GetFullPath(Filename)
            Dim same = _list.FirstOrDefault(Function(b) String.Equals(b.FullName, full, StringComparison.OrdinalIgnoreCase))
            If same IsNot Nothing Then _app.Activate(same) : Return same
            If Not File.Exists(full) Then Throw New COMException("'" & Filename & "' could not be found.", &H800A03EC)
            Dim wb As New Workbook(_app, full, If(Given(Password), CStr(Password), Nothing), Given([ReadOnly]) AndAlso CBool([ReadOnly]))
            Return Attach(wb)
        End Function
        Public Sub Close()
            For Each wb In _list.ToArray()
                wb.Close(False)
            Next
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
        Friend Function ToArray() As Workbook()
            Return _list.ToArray()
        End Function
        Friend Sub Remove(wb As Workbook)
            _list.Remove(wb)
        End Sub
        Private Function Attach(wb As Workbook) As Workbook
            _list.Add(wb)
            _app.Activate(wb)
            Return wb
        End Function
    End Class

    Public Interface _Workbook
        ReadOnly Property Worksheets As Sheets
        Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing)
        Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing,
                   Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing,
                   Optional AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange, Optional ConflictResolution As Object = Nothing,
                   Optional AddToMru As Object = Nothing, Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing,
                   Optional Local As Object = Nothing)
    End Interface

    Public Class Workbook
        Implements _Workbook
        Private ReadOnly _app As Application
        Private ReadOnly _sheets As Sheets
        Private _password As String
        Friend Package As ExcelPackage

        Friend Sub New(app As Application, file As String, password As String, isReadOnly As Boolean)
            _app = app
            _password = password
            [ReadOnly] = isReadOnly
            If file Is Nothing Then
                Package = New ExcelPackage()
            Else
                Dim head(7) As Byte
                Using fs As New FileStream(file, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
                    fs.Read(head, 0, 8)
                End Using
                If head(0) = &HD0 AndAlso head(1) = &HCF AndAlso String.IsNullOrEmpty(password) Then
                    Throw New COMException("The binary Excel 97-2003 format can't be read here: '" & file & "'.", &H800A03EC)
                End If
                Dim ms As New MemoryStream(System.IO.File.ReadAllBytes(file))
                Package = If(String.IsNullOrEmpty(password), New ExcelPackage(ms), New ExcelPackage(ms, password))
                FullName = file
                Name = System.IO.Path.GetFileName(file)
            End If
            _sheets = New Sheets(Me)
            For Each ws As ExcelWorksheet In Package.Workbook.Worksheets
                _sheets.Wrap(ws)
            Next
            Saved = True
        End Sub

        Public Property Name As String
        ''' <summary>
        ''' FullName stays empty until the first save here, while Excel gives an unsaved workbook's
        ''' name, such as Book1, as its FullName.
        ''' </summary>
        Public Property FullName As String = ""
        Public Property Saved As Boolean
        Public ReadOnly Property [ReadOnly] As Boolean
        Public Property FileFormat As XlFileFormat = XlFileFormat.xlOpenXMLWorkbook
        Public ReadOnly Property Path As String
            Get
                Return If(FullName = "", "", System.IO.Path.GetDirectoryName(FullName))
            End Get
        End Property
        Public ReadOnly Property Application As Application
            Get
                Return _app
            End Get
        End Property
        Public ReadOnly Property Parent As Object
            Get
                Return _app
            End Get
        End Property
        Public ReadOnly Property Sheets As Sheets
            Get
                Return _sheets
            End Get
        End Property
        Public ReadOnly Property Worksheets As Sheets Implements _Workbook.Worksheets
            Get
                Return _sheets
            End Get
        End Property
        Public ReadOnly Property ActiveSheet As Object
            Get
                Return _sheets.Active
            End Get
        End Property
        Public Sub Activate()
            _app.Activate(Me)
        End Sub
        Public Sub Save()
            If FullName = "" Then Throw New COMException("The workbook has no file name yet.", &H800A03EC)
            WriteTo(FullName)
        End Sub
        Public Sub SaveAs(Optional Filename As Object = Nothing, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing,
                          Optional WriteResPassword As Object = Nothing, Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing,
                          Optional AccessMode As XlSaveAsAccessMode = XlSaveAsAccessMode.xlNoChange, Optional ConflictResolution As Object = Nothing,
                          Optional AddToMru As Object = Nothing, Optional TextCodepage As Object = Nothing, Optional TextVisualLayout As Object = Nothing,
                          Optional Local As Object = Nothing) Implements _Workbook.SaveAs
            Dim target As String = If(Given(Filename), System.IO.Path.GetFullPath(CStr(Filename)), FullName)
            If Given(Password) Then _password = CStr(Password)
            ' FileFormat is only recorded and the file is always written as .xlsx bytes, while
            ' Excel writes CSV, HTML or the binary format as asked. Excel also asks before
            ' overwriting a file while DisplayAlerts is True, which this stub never does.
            If Given(FileFormat) Then Me.FileFormat = CType(CInt(FileFormat), XlFileFormat)
            WriteTo(target)
            FullName = target
            Name = System.IO.Path.GetFileName(target)
        End Sub
        Public Sub Close(Optional SaveChanges As Object = Nothing, Optional Filename As Object = Nothing, Optional RouteWorkbook As Object = Nothing) Implements _Workbook.Close
            ' When SaveChanges is omitted, Excel asks whether to save a changed workbook, while
            ' here the changes are dropped without asking.
            If Given(SaveChanges) AndAlso CBool(SaveChanges) Then
                If Given(Filename) Then SaveAs(Filename) Else Save()
            End If
            _app.Workbooks.Remove(Me)
            _app.Closed(Me)
            Package.Dispose()
        End Sub
        Public Sub Protect(Optional Password As Object = Nothing, Optional [Structure] As Object = Nothing, Optional Windows As Object = Nothing)
            Package.Workbook.Protection.LockStructure = True
            If Given(Password) Then Package.Workbook.Protection.SetPassword(CStr(Password))
        End Sub
        Public Sub Unprotect(Optional Password As Object = Nothing)
            ' The password is ignored and protection is lifted whatever is passed, while Excel
            ' raises an error on a wrong password.
            Package.Workbook.Protection.LockStructure = False
        End Sub
        Public Sub PrintOut(Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional Copies As Object = Nothing,
                            Optional Preview As Object = Nothing, Optional ActivePrinter As Object = Nothing)
            ' Excel prints here, while this stub always raises a COMException.
            Throw New COMException("No printing without Excel.", &H800A03EC)
        End Sub

        ' EPPlus closes a package once it is written, so the bytes are read back into a new package and the sheet
        ' wrappers are pointed at its sheets.
        Private Sub WriteTo(target As String)
            If Not String.IsNullOrEmpty(_password) Then Package.Encryption.Password = _password
            Dim bytes As Byte() = Package.GetAsByteArray()
            System.IO.File.WriteAllBytes(target, bytes)
            Dim ms As New MemoryStream(bytes)
            Package = If(String.IsNullOrEmpty(_password), New ExcelPackage(ms), New ExcelPackage(ms, _password))
            _sheets.Rebind()
            Saved = True
        End Sub
    End Class

    Public Class Sheets
        Implements IEnumerable
        Private ReadOnly _wb As Workbook
        Private ReadOnly _list As New List(Of Worksheet)
        Friend Active As Worksheet

        Friend Sub New(wb As Workbook)
            _wb = wb
        End Sub
        Friend Function Wrap(ws As ExcelWorksheet) As Worksheet
            Dim w As New Worksheet(_wb, ws)
            _list.Add(w)
            If Active Is Nothing Then Active = w
            Return w
        End Function
        Friend Sub Rebind()
            Dim all = _wb.Package.Workbook.Worksheets
            For i As Integer = 0 To _list.Count - 1
                _list(i).Inner = all(i + 1)
            Next
        End Sub
        Friend Sub Removed(w As Worksheet)
            _list.Remove(w)
            If Active Is w Then Active = _list.FirstOrDefault()
        End Sub
        Public ReadOnly Property Parent As Workbook
            Get
                Return _wb
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                If TypeOf Index Is String Then
                    Dim nm As String = CStr(Index)
                    Dim w = _list.FirstOrDefault(Function(s) String.Equals(s.Name, nm, StringComparison.OrdinalIgnoreCase))
                    If w Is Nothing Then Throw New COMException("Subscript out of range", &H8002000B)
                    Return w
                End If
                Dim i As Integer = CInt(Index)
                If i < 1 OrElse i > _list.Count Then Throw New COMException("Subscript out of range", &H8002000B)
                Return _list(i - 1)
            End Get
        End Property
        Public ReadOnly Property _Default(Index As Object) As Worksheet
            Get
                Return Item(Index)
            End Get
        End Property
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing,
                           Optional Type As Object = Nothing) As Worksheet
            ' Count and Type are ignored, so each call adds one worksheet, while Excel adds Count
            ' sheets and can add chart sheets.
            Dim n As Integer = 1
            Do While _list.Any(Function(s) String.Equals(s.Name, "Sheet" & n, StringComparison.OrdinalIgnoreCase)) : n += 1 : Loop
            Dim ws As ExcelWorksheet = _wb.Package.Workbook.Worksheets.Add("Sheet" & n)
            Dim w As New Worksheet(_wb, ws)
            Dim pos As Integer
            If Given(After) Then
                pos = _list.IndexOf(CType(After, Worksheet)) + 1
            ElseIf Given(Before) Then
                pos = _list.IndexOf(CType(Before, Worksheet))
            Else
                pos = If(Active Is Nothing, _list.Count, _list.IndexOf(Active))
            End If
            _list.Insert(pos, w)
            If pos < _list.Count - 1 Then _wb.Package.Workbook.Worksheets.MoveBefore(ws.Name, _list(pos + 1).Name)
            Active = w
            _wb.Saved = False
            Return w
        End Function
        ''' <summary>
        ''' The body is empty, so selecting sheets does nothing here, unlike Excel.
        ''' </summary>
        Public Sub [Select](Optional Replace As Object = Nothing)
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
        Friend Function IndexOf(w As Worksheet) As Integer
            Return _list.IndexOf(w) + 1
        End Function
    End Class

    Public Interface _Worksheet
        ReadOnly Property QueryTables As QueryTables
        Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
    End Interface

    Public Class Worksheet
        Implements _Worksheet
        Private ReadOnly _wb As Workbook
        Private _qt As QueryTables
        Private _shapes As Shapes
        Private _page As PageSetup
        Friend Inner As ExcelWorksheet
        Friend CurRow As Integer = 1, CurCol As Integer = 1
        Friend Frozen As Boolean

        Friend Sub New(wb As Workbook, ws As ExcelWorksheet)
            _wb = wb
            Inner = ws
        End Sub
        Public Property Name As String
            Get
                Return Inner.Name
            End Get
            Set(value As String)
                Inner.Name = value
                _wb.Saved = False
            End Set
        End Property
        Public ReadOnly Property Index As Integer
            Get
                Return _wb.Sheets.IndexOf(Me)
            End Get
        End Property
        Public ReadOnly Property Parent As Workbook
            Get
                Return _wb
            End Get
        End Property
        Public ReadOnly Property Application As Application
            Get
                Return _wb.Application
            End Get
        End Property
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxCols)
            End Get
        End Property
        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxCols, 1)
            End Get
        End Property
        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Me, 1, 1, MaxRows, MaxCols, 2)
            End Get
        End Property
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range Implements _Worksheet.Range
            Dim r1 As Range = If(TypeOf Cell1 Is Range, CType(Cell1, Range), Cells.Sub(CStr(Cell1)))
            If Not Given(Cell2) Then Return r1
            Dim r2 As Range = If(TypeOf Cell2 Is Range, CType(Cell2, Range), Cells.Sub(CStr(Cell2)))
            Return New Range(Me, Math.Min(r1.Row, r2.Row), Math.Min(r1.Column, r2.Column),
                             Math.Max(r1.LastRow, r2.LastRow), Math.Max(r1.LastCol, r2.LastCol))
        End Function
        Public ReadOnly Property QueryTables As QueryTables Implements _Worksheet.QueryTables
            Get
                If _qt Is Nothing Then _qt = New QueryTables(Me)
                Return _qt
            End Get
        End Property
        Public ReadOnly Property Shapes As Shapes
            Get
                If _shapes Is Nothing Then _shapes = New Shapes(Me)
                Return _shapes
            End Get
        End Property
        Public ReadOnly Property PageSetup As PageSetup
            Get
                If _page Is Nothing Then _page = New PageSetup(Me)
                Return _page
            End Get
        End Property
        Public Sub Activate()
            _wb.Sheets.Active = Me
            _wb.Application.Activate(_wb)
            _wb.Application.Selected = Nothing
        End Sub
        Public Sub [Select](Optional Replace As Object = Nothing)
            Activate()
        End Sub
        Public Sub Delete()
            ' Excel refuses to delete the last visible sheet and asks for confirmation while
            ' DisplayAlerts is True, while this stub does neither.
            _wb.Package.Workbook.Worksheets.Delete(Inner)
            _wb.Sheets.Removed(Me)
            _wb.Saved = False
        End Sub
        Public Sub Protect(Optional Password As Object = Nothing, Optional DrawingObjects As Object = Nothing, Optional Contents As Object = Nothing,
                           Optional Scenarios As Object = Nothing, Optional UserInterfaceOnly As Object = Nothing)
            Inner.Protection.IsProtected = True
            If Given(Password) AndAlso CStr(Password) <> "" Then Inner.Protection.SetPassword(CStr(Password))
        End Sub
        Public Sub Unprotect(Optional Password As Object = Nothing)
            ' The password is ignored and any sheet password is cleared, while Excel raises an
            ' error on a wrong password.
            Inner.Protection.IsProtected = False
            Inner.Protection.SetPassword("")
        End Sub
        Public Sub SaveAs(Filename As String, Optional FileFormat As Object = Nothing)
            _wb.SaveAs(Filename, FileFormat)
        End Sub
        Public Sub PrintOut(Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional Copies As Object = Nothing,
                            Optional Preview As Object = Nothing, Optional ActivePrinter As Object = Nothing)
            Throw New COMException("No printing without Excel.", &H800A03EC)
        End Sub
    End Class

    ' A block of cells of one sheet. Kind 1 and 2 are the Rows and Columns collections of the block.
    Public Class Range
        Implements IEnumerable
        Private ReadOnly _ws As Worksheet
        Private ReadOnly _r1, _c1, _r2, _c2, _kind As Integer

        Friend Sub New(ws As Worksheet, r1 As Integer, c1 As Integer, r2 As Integer, c2 As Integer, Optional kind As Integer = 0)
            _ws = ws : _r1 = r1 : _c1 = c1 : _r2 = r2 : _c2 = c2 : _kind = kind
        End Sub

        Friend ReadOnly Property LastRow As Integer
            Get
                Return _r2
            End Get
        End Property
        Friend ReadOnly Property LastCol As Integer
            Get
                Return _c2
            End Get
        End Property
        Private ReadOnly Property Cell As ExcelRange
            Get
                Return _ws.Inner.Cells(_r1, _c1)
            End Get
        End Property
        ' The block cut down to the sheet's used part, so whole rows and columns are not walked.
        Private Function UsedBlock(ByRef r2 As Integer, ByRef c2 As Integer) As Boolean
            Dim d = _ws.Inner.Dimension
            r2 = _r2 : c2 = _c2
            If d Is Nothing Then Return False
            r2 = Math.Min(_r2, d.End.Row) : c2 = Math.Min(_c2, d.End.Column)
            Return r2 >= _r1 AndAlso c2 >= _c1
        End Function

        ' A part of the block from an A1 address (relative to the block), or a whole row or column.
        Friend Function [Sub](address As String) As Range
            Dim a As New ExcelAddress(address.Replace("$", ""))
            If a.Start.Row = 0 AndAlso a.Start.Column = 0 Then Throw New COMException("Bad reference " & address, &H800A03EC)
            Return New Range(_ws, _r1 - 1 + a.Start.Row, _c1 - 1 + a.Start.Column, _r1 - 1 + a.End.Row, _c1 - 1 + a.End.Column)
        End Function

        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Set(v As Object)
                Dim target As Range = Item(RowIndex, ColumnIndex)
                target.Value = If(TypeOf v Is Range, CType(v, Range).Value, v)
            End Set
            Get
                If Not Given(ColumnIndex) Then
                    If TypeOf RowIndex Is String Then Return [Sub](CStr(RowIndex))
                    Dim i As Integer = CInt(RowIndex)
                    If _kind = 1 Then Return New Range(_ws, _r1 + i - 1, _c1, _r1 + i - 1, _c2)
                    If _kind = 2 Then Return New Range(_ws, _r1, _c1 + i - 1, _r2, _c1 + i - 1)
                    Dim w As Integer = _c2 - _c1 + 1
                    Return New Range(_ws, _r1 + (i - 1) \ w, _c1 + (i - 1) Mod w, _r1 + (i - 1) \ w, _c1 + (i - 1) Mod w)
                End If
                Dim r As Integer = _r1 + CInt(RowIndex) - 1
                Dim c As Integer = _c1 + If(TypeOf ColumnIndex Is String, ColNumber(CStr(ColumnIndex)), CInt(ColumnIndex)) - 1
                Return New Range(_ws, r, c, r, c)
            End Get
        End Property
        Public ReadOnly Property Cells As Range
            Get
                Return New Range(_ws, _r1, _c1, _r2, _c2)
            End Get
        End Property
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            Return _ws.Range(Cell1, Cell2)
        End Function
        Public ReadOnly Property Rows As Range
            Get
                Return New Range(_ws, _r1, _c1, _r2, _c2, 1)
            End Get
        End Property
        Public ReadOnly Property Columns As Range
            Get
                Return New Range(_ws, _r1, _c1, _r2, _c2, 2)
            End Get
        End Property
        Public ReadOnly Property EntireColumn As Range
            Get
                Return New Range(_ws, 1, _c1, MaxRows, _c2, 2)
            End Get
        End Property
        Public ReadOnly Property Worksheet As Worksheet
            Get
                Return _ws
            End Get
        End Property
        Public ReadOnly Property Parent As Worksheet
            Get
                Return _ws
            End Get
        End Property
        Public ReadOnly Property Application As Application
            Get
                Return _ws.Application
            End Get
        End Property
        Public ReadOnly Property Row As Integer
            Get
                Return _r1
            End Get
        End Property
        Public ReadOnly Property Column As Integer
            Get
                Return _c1
            End Get
        End Property
        Public ReadOnly Property Count As Integer
            Get
                If _kind = 1 Then Return _r2 - _r1 + 1
                If _kind = 2 Then Return _c2 - _c1 + 1
                Return (_r2 - _r1 + 1) * (_c2 - _c1 + 1)
            End Get
        End Property
        Public ReadOnly Property Address(Optional RowAbsolute As Object = Nothing, Optional ColumnAbsolute As Object = Nothing,
                                         Optional ReferenceStyle As Object = Nothing, Optional External As Object = Nothing,
                                         Optional RelativeTo As Object = Nothing) As String
            Get
                Dim ra As Boolean = Not Given(RowAbsolute) OrElse CBool(RowAbsolute)
                Dim ca As Boolean = Not Given(ColumnAbsolute) OrElse CBool(ColumnAbsolute)
                Dim one = Function(r As Integer, c As Integer) If(ca, "$", "") & ExcelCellBase.GetAddressCol(c) & If(ra, "$", "") & r
                Dim s As String = one(_r1, _c1)
                If _r2 <> _r1 OrElse _c2 <> _c1 Then s &= ":" & one(_r2, _c2)
                Return s
            End Get
        End Property
        ' Sizes in points: a column width unit is about 7 pixels, a pixel 0.75 point.
        Private Function ColPoints(c1 As Integer, c2 As Integer) As Double
            Dim w As Double = 0
            ' Left and Width count at most the first 1000 columns, and Top and Height at most
            ' 10001 rows, so for larger blocks they come out smaller than Excel's.
            For c As Integer = c1 To Math.Min(c2, 1000)
                w += _ws.Inner.Column(c).Width * 5.25
            Next
            Return w
        End Function
        Private Function RowPoints(r1 As Integer, r2 As Integer) As Double
            Dim h As Double = 0
            For r As Integer = r1 To Math.Min(r2, r1 + 10000)
                h += _ws.Inner.Row(r).Height
            Next
            Return h
        End Function
        Public ReadOnly Property Left As Double
            Get
                Return ColPoints(1, _c1 - 1)
            End Get
        End Property
        Public ReadOnly Property Top As Double
            Get
                Return RowPoints(1, _r1 - 1)
            End Get
        End Property
        Public ReadOnly Property Width As Double
            Get
                Return ColPoints(_c1, _c2)
            End Get
        End Property
        Public ReadOnly Property Height As Double
            Get
                Return RowPoints(_r1, _r2)
            End Get
        End Property
        Public Function Offset(Optional RowOffset As Object = Nothing, Optional ColumnOffset As Object = Nothing) As Range
            Dim dr As Integer = If(Given(RowOffset), CInt(RowOffset), 0), dc As Integer = If(Given(ColumnOffset), CInt(ColumnOffset), 0)
            ' Offset and Resize build blocks outside the sheet without complaint here, while Excel
            ' raises an error when the result would leave the sheet.
            Return New Range(_ws, _r1 + dr, _c1 + dc, _r2 + dr, _c2 + dc)
        End Function
        Public Function Resize(Optional RowSize As Object = Nothing, Optional ColumnSize As Object = Nothing) As Range
            Dim nr As Integer = If(Given(RowSize), CInt(RowSize), _r2 - _r1 + 1), nc As Integer = If(Given(ColumnSize), CInt(ColumnSize), _c2 - _c1 + 1)
            Return New Range(_ws, _r1, _c1, _r1 + nr - 1, _c1 + nc - 1)
        End Function

        Public Property Value As Object
            Get
                If _r1 = _r2 AndAlso _c1 = _c2 Then Return CellValue(_r1, _c1)
                Dim r2, c2 As Integer
                UsedBlock(r2, c2)
                r2 = Math.Max(r2, _r1) : c2 = Math.Max(c2, _c1)
                ' For whole-row or whole-column blocks the array is cut to the sheet's used part,
                ' while Excel returns an array as large as the range.
                If _r2 < MaxRows Then r2 = _r2
                If _c2 < MaxCols Then c2 = _c2
                Dim arr As Array = Array.CreateInstance(GetType(Object), New Integer() {r2 - _r1 + 1, c2 - _c1 + 1}, New Integer() {1, 1})
                For r As Integer = _r1 To r2
                    For c As Integer = _c1 To c2
                        arr.SetValue(CellValue(r, c), r - _r1 + 1, c - _c1 + 1)
                    Next
                Next
                Return arr
            End Get
            Set(v As Object)
                If TypeOf v Is Array AndAlso CType(v, Array).Rank = 2 Then
                    Dim a As Array = v
                    Dim lr As Integer = a.GetLowerBound(0), lc As Integer = a.GetLowerBound(1)
                    ' Cells of the range beyond the array's size are left unchanged here, while
                    ' Excel fills them with #N/A.
                    Dim nr As Integer = Math.Min(a.GetLength(0), _r2 - _r1 + 1), nc As Integer = Math.Min(a.GetLength(1), _c2 - _c1 + 1)
                    For i As Integer = 0 To nr - 1
                        For j As Integer = 0 To nc - 1
                            SetCell(_r1 + i, _c1 + j, a.GetValue(lr + i, lc + j))
                        Next
                    Next
                ElseIf TypeOf v Is Array AndAlso Not TypeOf v Is Byte() Then
                    Dim a As Array = v
                    For j As Integer = 0 To Math.Min(a.Length, _c2 - _c1 + 1) - 1
                        For r As Integer = _r1 To _r2
                            SetCell(r, _c1 + j, a.GetValue(a.GetLowerBound(0) + j))
                        Next
                    Next
                Else
                    Dim r2, c2 As Integer
                    If v Is Nothing AndAlso (_r2 = MaxRows OrElse _c2 = MaxCols) Then
                        If Not UsedBlock(r2, c2) Then Return
                    Else
                        r2 = _r2 : c2 = _c2
                    End If
                    For r As Integer = _r1 To r2
                        For c As Integer = _c1 To c2
                            SetCell(r, c, v)
                        Next
                    Next
                End If
                _ws.Parent.Saved = False
            End Set
        End Property
        Public Property Value2 As Object
            Get
                ' Value2 returns exactly what Value returns, while Excel's Value2 gives dates and
                ' currency as Double.
                Return Value
            End Get
            Set(v As Object)
                Value = v
            End Set
        End Property
        Private Function CellValue(r As Integer, c As Integer) As Object
            Dim cl = _ws.Inner.Cells(r, c)
            If Not String.IsNullOrEmpty(cl.Formula) Then cl.Calculate()
            Return cl.Value
        End Function
        Private Sub SetCell(r As Integer, c As Integer, v As Object)
            Dim f As String = Nothing
            Dim x As Object = EntryValue(v, f)
            Dim cl = _ws.Inner.Cells(r, c)
            If f IsNot Nothing Then cl.Formula = f Else cl.Value = x
        End Sub
        Public ReadOnly Property Text As Object
            Get
                Dim cl = Cell
                If Not String.IsNullOrEmpty(cl.Formula) Then cl.Calculate()
                Return cl.Text
            End Get
        End Property
        Public Property Formula As Object
            Get
                ' Only the top-left cell is read, while Excel returns an array of formulas for a
                ' multi-cell range.
                Dim f As String = Cell.Formula
                Return If(String.IsNullOrEmpty(f), If(Cell.Value, "").ToString(), "=" & f)
            End Get
            Set(v As Object)
                Value = v
            End Set
        End Property
        Public Property NumberFormat As Object
            Get
                ' The top-left cell's format is returned, while Excel gives Null when the cells of
                ' the range differ.
                Return Cell.Style.Numberformat.Format
            End Get
            Set(v As Object)
                Block.Style.Numberformat.Format = CStr(v)
            End Set
        End Property
        Private ReadOnly Property Block As ExcelRange
            Get
                Return _ws.Inner.Cells(_r1, _c1, _r2, _c2)
            End Get
        End Property
        Public ReadOnly Property Font As Font
            Get
                Return New Font(Block.Style.Font)
            End Get
        End Property
        Public ReadOnly Property Interior As Interior
            Get
                Return New Interior(Block.Style.Fill)
            End Get
        End Property
        Public ReadOnly Property Borders(Optional Index As Object = Nothing) As Borders
            Get
                Return New Borders(Block.Style.Border, If(Given(Index), CInt(Index), 0))
            End Get
        End Property
        Public Property HorizontalAlignment As Object
            Get
                ' This returns EPPlus's alignment value, not the XlHAlign constant that Excel
                ' returns.
                Return Cell.Style.HorizontalAlignment
            End Get
            Set(v As Object)
                Select Case CInt(v)
                    Case XlHAlign.xlHAlignCenter : Block.Style.HorizontalAlignment = Style.ExcelHorizontalAlignment.Center
                    Case XlHAlign.xlHAlignRight : Block.Style.HorizontalAlignment = Style.ExcelHorizontalAlignment.Right
                    Case XlHAlign.xlHAlignLeft : Block.Style.HorizontalAlignment = Style.ExcelHorizontalAlignment.Left
                    ' Justify, fill, distributed and the other Excel alignments all become General
                    ' here.
                    Case Else : Block.Style.HorizontalAlignment = Style.ExcelHorizontalAlignment.General
                End Select
            End Set
        End Property
        Public Property VerticalAlignment As Object
            Get
                ' This reads back EPPlus's value, not an XlVAlign constant. When setting, justify
                ' and distributed become Bottom.
                Return Cell.Style.VerticalAlignment
            End Get
            Set(v As Object)
                Select Case CInt(v)
                    Case XlVAlign.xlVAlignCenter : Block.Style.VerticalAlignment = Style.ExcelVerticalAlignment.Center
                    Case XlVAlign.xlVAlignTop : Block.Style.VerticalAlignment = Style.ExcelVerticalAlignment.Top
                    Case Else : Block.Style.VerticalAlignment = Style.ExcelVerticalAlignment.Bottom
                End Select
            End Set
        End Property
        Public Property WrapText As Object
            Get
                Return Cell.Style.WrapText
            End Get
            Set(v As Object)
                Block.Style.WrapText = CBool(v)
            End Set
        End Property
        Public Property Locked As Object
            Get
                Return Cell.Style.Locked
            End Get
            Set(v As Object)
                Block.Style.Locked = CBool(v)
            End Set
        End Property
        Public Property ColumnWidth As Object
            Get
                Return _ws.Inner.Column(_c1).Width
            End Get
            Set(v As Object)
                ' Only columns up to 1000 are changed, while Excel sets every column of the range.
                For c As Integer = _c1 To Math.Min(_c2, 1000)
                    _ws.Inner.Column(c).Width = CDbl(v)
                Next
            End Set
        End Property
        Public Property RowHeight As Object
            Get
                Return _ws.Inner.Row(_r1).Height
            End Get
            Set(v As Object)
                ' At most 10001 rows from the first are changed, while Excel sets every row of the
                ' range.
                For r As Integer = _r1 To Math.Min(_r2, _r1 + 10000)
                    _ws.Inner.Row(r).Height = CDbl(v)
                Next
            End Set
        End Property
        Public Property MergeCells As Object
            Get
                Return Cell.Merge
            End Get
            Set(v As Object)
                Block.Merge = CBool(v)
            End Set
        End Property
        Public Function AddComment(Optional Text As Object = Nothing) As Object
            Return Cell.AddComment(If(Given(Text), CStr(Text), ""), Environment.UserName)
        End Function
        Public Sub Merge(Optional Across As Object = Nothing)
            ' Across is ignored and the whole block becomes one merged area, while Excel with
            ' Across True merges each row separately.
            Block.Merge = True
        End Sub
        Public Sub AutoFit()
            Dim r2, c2 As Integer
            If Not UsedBlock(r2, c2) Then Return
            ' Row ranges return unchanged, while Excel autofits their row heights.
            If _kind = 1 Then Return
            _ws.Inner.Cells(_r1, _c1, r2, c2).AutoFitColumns()
        End Sub
        Public Sub [Select]()
            _ws.Activate()
            _ws.CurRow = _r1 : _ws.CurCol = _c1
            _ws.Application.Selected = Me
        End Sub
        Public Sub Activate()
            [Select]()
        End Sub
        Public Sub ClearContents()
            Value = Nothing
        End Sub
        Public Sub Clear()
            Dim r2, c2 As Integer
            If UsedBlock(r2, c2) Then _ws.Inner.Cells(_r1, _c1, r2, c2).Clear()
        End Sub
        ''' <summary>
        ''' Shift is ignored. A block that is not whole rows or columns always has the cells below
        ''' it moved up, never shifted left as Excel does with xlShiftToLeft.
        ''' </summary>
        Public Sub Delete(Optional Shift As Object = Nothing)
            If _kind = 1 OrElse _c1 = 1 AndAlso _c2 = MaxCols Then
                _ws.Inner.DeleteRow(_r1, _r2 - _r1 + 1)
            ElseIf _kind = 2 OrElse _r1 = 1 AndAlso _r2 = MaxRows Then
                _ws.Inner.DeleteColumn(_c1, _c2 - _c1 + 1)
            Else
                _ws.Inner.Cells(_r1, _c1, _r2, _c2).Clear()
                Dim r2, c2 As Integer
                UsedBlock(r2, c2)
                Dim d = _ws.Inner.Dimension
                If d IsNot Nothing AndAlso d.End.Row > _r2 Then
                    _ws.Inner.Cells(_r2 + 1, _c1, d.End.Row, _c2).Copy(_ws.Inner.Cells(_r1, _c1))
                    _ws.Inner.Cells(d.End.Row - (_r2 - _r1), _c1, d.End.Row, _c2).Clear()
                End If
            End If
        End Sub
        Public Sub Insert(Optional Shift As Object = Nothing, Optional CopyOrigin As Object = Nothing)
            If _kind = 2 OrElse _r1 = 1 AndAlso _r2 = MaxRows Then
                _ws.Inner.InsertColumn(_c1, _c2 - _c1 + 1)
            Else
                ' Shift is ignored and a partial block inserts whole rows, while Excel inserts
                ' cells only in the block's columns, shifting them down or right.
                _ws.Inner.InsertRow(_r1, _r2 - _r1 + 1)
            End If
        End Sub
        Public Sub Copy(Optional Destination As Object = Nothing)
            If Given(Destination) Then
                Dim d As Range = Destination
                Block.Copy(d.Worksheet.Inner.Cells(d.Row, d.Column))
            Else
                _ws.Application.Clip = Me
            End If
        End Sub
        ''' <summary>
        ''' Operation is ignored, so arithmetic pastes act as plain pastes. Any Paste type other
        ''' than xlPasteValues copies everything.
        ''' </summary>
        Public Sub PasteSpecial(Optional Paste As XlPasteType = XlPasteType.xlPasteAll, Optional Operation As XlPasteSpecialOperation = XlPasteSpecialOperation.xlPasteSpecialOperationNone,
                                Optional SkipBlanks As Object = Nothing, Optional Transpose As Object = Nothing)
            Dim src As Range = _ws.Application.Clip
            If src Is Nothing Then Throw New COMException("Nothing was copied.", &H800A03EC)
            Dim skip As Boolean = Given(SkipBlanks) AndAlso CBool(SkipBlanks), trans As Boolean = Given(Transpose) AndAlso CBool(Transpose)
            For r As Integer = src._r1 To src._r2
                For c As Integer = src._c1 To src._c2
                    Dim v As Object = src.CellValue(r, c)
                    If skip AndAlso v Is Nothing Then Continue For
                    Dim tr As Integer = If(trans, _r1 + c - src._c1, _r1 + r - src._r1), tc As Integer = If(trans, _c1 + r - src._r1, _c1 + c - src._c1)
                    If Paste = XlPasteType.xlPasteValues Then
                        _ws.Inner.Cells(tr, tc).Value = v
                    Else
                        src._ws.Inner.Cells(r, c).Copy(_ws.Inner.Cells(tr, tc))
                    End If
                Next
            Next
        End Sub

        ' Find walks the block row by row from the cell after After and wraps round; the search is kept for FindNext.
        Public Function Find(What As Object, Optional After As Object = Nothing, Optional LookIn As Object = Nothing, Optional LookAt As Object = Nothing,
                             Optional SearchOrder As Object = Nothing, Optional SearchDirection As Object = Nothing, Optional MatchCase As Object = Nothing,
                             Optional MatchByte As Object = Nothing, Optional SearchFormat As Object = Nothing) As Range
            Dim app = _ws.Application
            app.LastFind = Me
            app.LastWhat = CStr(What)
            ' When LookAt or MatchCase is omitted, Excel keeps the previous search's setting,
            ' while here it resets to a partial match that ignores case. LookIn, SearchOrder and
            ' SearchDirection are ignored, so the search always runs row by row forward.
            app.LastWhole = Given(LookAt) AndAlso CInt(LookAt) = 1
            app.LastCase = Given(MatchCase) AndAlso CBool(MatchCase)
            Return Search(If(Given(After), CType(After, Range), Nothing))
        End Function
        Public Function FindNext(Optional After As Object = Nothing) As Range
            Dim app = _ws.Application
            Dim scope As Range = If(app.LastFind IsNot Nothing AndAlso (Not Given(After) OrElse CType(After, Range)._ws Is app.LastFind._ws), app.LastFind, Me)
            If app.LastWhat Is Nothing Then Return Nothing
            Return scope.Search(If(Given(After), CType(After, Range), Nothing))
        End Function
        Private Function Search(after As Range) As Range
            Dim app = _ws.Application
            Dim r2, c2 As Integer
            If Not UsedBlock(r2, c2) Then Return Nothing
            Dim w As Integer = c2 - _c1 + 1, n As Integer = (r2 - _r1 + 1) * w
            ' Without After, the search starts at the block's first cell, while Excel starts just
            ' after that cell and checks it last.
            Dim start As Integer = 0
            If after IsNot Nothing AndAlso after._r1 >= _r1 AndAlso after._r1 <= r2 AndAlso after._c1 >= _c1 AndAlso after._c1 <= c2 Then
                start = (after._r1 - _r1) * w + (after._c1 - _c1) + 1
            End If
            ' Excel's wildcards: ? one character, * any run of characters.
            Dim pat As String = System.Text.RegularExpressions.Regex.Escape(app.LastWhat).Replace("\?", ".").Replace("\*", ".*")
            If app.LastWhole Then pat = "^" & pat & "$"
            Dim rx As New System.Text.RegularExpressions.Regex(pat, If(app.LastCase, System.Text.RegularExpressions.RegexOptions.Singleline,
                                                                System.Text.RegularExpressions.RegexOptions.Singleline Or System.Text.RegularExpressions.RegexOptions.IgnoreCase))
            For k As Integer = 0 To n - 1
                Dim p As Integer = (start + k) Mod n
                Dim r As Integer = _r1 + p \ w, c As Integer = _c1 + p Mod w
                Dim cl = _ws.Inner.Cells(r, c)
                Dim s As String = If(String.IsNullOrEmpty(cl.Formula), If(cl.Value, "").ToString(), "=" & cl.Formula)
                If s = "" Then Continue For
                If rx.IsMatch(s) Then Return New Range(_ws, r, c, r, c)
            Next
            Return Nothing
        End Function
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Dim r2, c2 As Integer
            Dim items As New List(Of Range)
            If _kind = 1 Then
                UsedBlock(r2, c2)
                For r As Integer = _r1 To Math.Max(_r1, r2) : items.Add(New Range(_ws, r, _c1, r, _c2)) : Next
            ElseIf _kind = 2 Then
                UsedBlock(r2, c2)
                For c As Integer = _c1 To Math.Max(_c1, c2) : items.Add(New Range(_ws, _r1, c, _r2, c)) : Next
            ElseIf UsedBlock(r2, c2) Then
                For r As Integer = _r1 To r2
                    For c As Integer = _c1 To c2 : items.Add(New Range(_ws, r, c, r, c)) : Next
                Next
            End If
            Return items.GetEnumerator()
        End Function
    End Class

    Public Class Font
        Private ReadOnly _f As Style.ExcelFont
        Friend Sub New(f As Style.ExcelFont)
            _f = f
        End Sub
        Public Property Bold As Object
            Get
                Return _f.Bold
            End Get
            Set(v As Object)
                _f.Bold = CBool(v)
            End Set
        End Property
        Public Property Italic As Object
            Get
                Return _f.Italic
            End Get
            Set(v As Object)
                _f.Italic = CBool(v)
            End Set
        End Property
        Public Property Underline As Object
            Get
                ' Underline reads back True or False here, while Excel answers an XlUnderlineStyle
                ' value.
                Return _f.UnderLine
            End Get
            Set(v As Object)
                _f.UnderLine = If(TypeOf v Is Boolean, CBool(v), CInt(v) <> 0 AndAlso CInt(v) <> -4142)
            End Set
        End Property
        Public Property Size As Object
            Get
                Return _f.Size
            End Get
            Set(v As Object)
                _f.Size = CSng(v)
            End Set
        End Property
        Public Property Name As Object
            Get
                Return _f.Name
            End Get
            Set(v As Object)
                _f.Name = CStr(v)
            End Set
        End Property
        ' OLE colour (blue in the high byte).
        Public WriteOnly Property Color As Object
            Set(v As Object)
                ' Color can only be set here, while in Excel it can also be read.
                _f.Color.SetColor(System.Drawing.ColorTranslator.FromOle(CInt(v)))
            End Set
        End Property
        Public Property ColorIndex As Object
            Get
                ' The getter always answers automatic, whatever was set, while Excel answers the
                ' actual colour index.
                Return XlColorIndex.xlColorIndexAutomatic
            End Get
            Set(v As Object)
                If CInt(v) > 0 Then _f.Color.Indexed = CInt(v) - 1
            End Set
        End Property
    End Class

    Public Class Interior
        Private ReadOnly _f As Style.ExcelFill
        Friend Sub New(f As Style.ExcelFill)
            _f = f
        End Sub
        Public Property Color As Object
            Get
                ' The getter always gives white, and ColorIndex below always gives none, while
                ' Excel reports the cell's actual fill.
                Return 16777215
            End Get
            Set(v As Object)
                _f.PatternType = Style.ExcelFillStyle.Solid
                _f.BackgroundColor.SetColor(System.Drawing.ColorTranslator.FromOle(CInt(v)))
            End Set
        End Property
        Public Property ColorIndex As Object
            Get
                Return XlColorIndex.xlColorIndexNone
            End Get
            Set(v As Object)
                If CInt(v) > 0 Then
                    _f.PatternType = Style.ExcelFillStyle.Solid
                    _f.BackgroundColor.Indexed = CInt(v) - 1
                Else
                    _f.PatternType = Style.ExcelFillStyle.None
                End If
            End Set
        End Property
        Public Property Pattern As Object = 1
    End Class

    ' Borders of a block: Index 0 stands for all four edges.
    Public Class Borders
        Private ReadOnly _b As Style.Border
        Private ReadOnly _index As Integer
        Friend Sub New(b As Style.Border, index As Integer)
            _b = b : _index = index
        End Sub
        Default Public ReadOnly Property Item(Index As XlBordersIndex) As Borders
            Get
                Return New Borders(_b, Index)
            End Get
        End Property
        Private Iterator Function Edges() As IEnumerable(Of Style.ExcelBorderItem)
            Select Case _index
                Case XlBordersIndex.xlEdgeTop : Yield _b.Top
                Case XlBordersIndex.xlEdgeBottom : Yield _b.Bottom
                Case XlBordersIndex.xlEdgeLeft : Yield _b.Left
                Case XlBordersIndex.xlEdgeRight : Yield _b.Right
                Case XlBordersIndex.xlDiagonalDown, XlBordersIndex.xlDiagonalUp : Yield _b.Diagonal
                ' Inside borders change nothing here, while Excel draws lines between the block's
                ' cells.
                Case XlBordersIndex.xlInsideVertical, XlBordersIndex.xlInsideHorizontal
                Case Else : Yield _b.Top : Yield _b.Bottom : Yield _b.Left : Yield _b.Right
            End Select
        End Function
        Private _weight As Integer = XlBorderWeight.xlThin
        Public Property LineStyle As Object
            Get
                ' LineStyle always reads back as continuous. Any style but none is drawn solid,
                ' thin or medium, so xlDash, hairline and thick all differ from Excel.
                Return XlLineStyle.xlContinuous
            End Get
            Set(v As Object)
                For Each e In Edges()
                    e.Style = If(CInt(v) = XlLineStyle.xlLineStyleNone, Style.ExcelBorderStyle.None,
                                 If(_weight = XlBorderWeight.xlMedium, Style.ExcelBorderStyle.Medium, Style.ExcelBorderStyle.Thin))
                Next
            End Set
        End Property
        Public Property Weight As Object
            Get
                Return _weight
            End Get
            Set(v As Object)
                _weight = CInt(v)
                For Each e In Edges()
                    If e.Style <> Style.ExcelBorderStyle.None Then e.Style = If(_weight = XlBorderWeight.xlMedium, Style.ExcelBorderStyle.Medium, Style.ExcelBorderStyle.Thin)
                Next
            End Set
        End Property
        Public Property ColorIndex As Object = XlColorIndex.xlColorIndexAutomatic
    End Class

    ' The window of the active sheet.
    Public Class Window
        Private ReadOnly _app As Application
        Friend Sub New(app As Application)
            _app = app
        End Sub
        Private ReadOnly Property Sheet As Worksheet
            Get
                Return _app.ActiveSheet
            End Get
        End Property
        Public Property DisplayGridlines As Boolean
            Get
                Return Sheet.Inner.View.ShowGridLines
            End Get
            Set(v As Boolean)
                Sheet.Inner.View.ShowGridLines = v
            End Set
        End Property
        Public Property DisplayHeadings As Boolean
            Get
                Return Sheet.Inner.View.ShowHeaders
            End Get
            Set(v As Boolean)
                Sheet.Inner.View.ShowHeaders = v
            End Set
        End Property
        ' Panes freeze above and left of the active cell.
        Public Property FreezePanes As Boolean
            Get
                Return Sheet.Frozen
            End Get
            Set(v As Boolean)
                Dim ws = Sheet
                If v Then ws.Inner.View.FreezePanes(ws.CurRow, ws.CurCol) Else ws.Inner.View.UnFreezePanes()
                ws.Frozen = v
            End Set
        End Property
        Public Property Zoom As Object
            Get
                Return Sheet.Inner.View.ZoomScale
            End Get
            Set(v As Object)
                Sheet.Inner.View.ZoomScale = CInt(v)
            End Set
        End Property
        Public Property WindowState As XlWindowState = XlWindowState.xlNormal
        Public Property Caption As Object
    End Class

    Public Class PageSetup
        Private ReadOnly _ws As Worksheet
        Friend Sub New(ws As Worksheet)
            _ws = ws
        End Sub
        Private ReadOnly Property P As ExcelPrinterSettings
            Get
                Return _ws.Inner.PrinterSettings
            End Get
        End Property
        Public Property Orientation As Object
            Get
                Return If(P.Orientation = eOrientation.Landscape, XlPageOrientation.xlLandscape, XlPageOrientation.xlPortrait)
            End Get
            Set(v As Object)
                P.Orientation = If(CInt(v) = XlPageOrientation.xlLandscape, eOrientation.Landscape, eOrientation.Portrait)
            End Set
        End Property
        Public Property PaperSize As Object
            Get
                ' PaperSize always reads back A4, and setting any other size leaves the sheet
                ' unchanged.
                Return XlPaperSize.xlPaperA4
            End Get
            Set(v As Object)
                If CInt(v) = XlPaperSize.xlPaperA4 Then P.PaperSize = ePaperSize.A4
            End Set
        End Property
        Public Property Zoom As Object
            Get
                Return P.Scale
            End Get
            Set(v As Object)
                If TypeOf v Is Boolean Then P.FitToPage = Not CBool(v) Else P.Scale = CInt(v)
            End Set
        End Property
        Public Property FitToPagesWide As Object
            Get
                Return P.FitToWidth
            End Get
            Set(v As Object)
                P.FitToWidth = CInt(v)
            End Set
        End Property
        Public Property FitToPagesTall As Object
            Get
                Return P.FitToHeight
            End Get
            Set(v As Object)
                P.FitToHeight = CInt(v)
            End Set
        End Property
        Public Property PrintArea As Object
            Get
                Return If(P.PrintArea Is Nothing, "", P.PrintArea.Address)
            End Get
            Set(v As Object)
                P.PrintArea = _ws.Inner.Cells(CStr(v).Replace("$", ""))
            End Set
        End Property
        Public Property PrintGridlines As Object
            Get
                Return P.ShowGridLines
            End Get
            Set(v As Object)
                P.ShowGridLines = CBool(v)
            End Set
        End Property
        Public Property PrintHeadings As Object
            Get
                Return P.ShowHeaders
            End Get
            Set(v As Object)
                P.ShowHeaders = CBool(v)
            End Set
        End Property
        Public Property CenterHorizontally As Object
            Get
                Return P.HorizontalCentered
            End Get
            Set(v As Object)
                P.HorizontalCentered = CBool(v)
            End Set
        End Property
        Public Property CenterVertically As Object
            Get
                Return P.VerticalCentered
            End Get
            Set(v As Object)
                P.VerticalCentered = CBool(v)
            End Set
        End Property
        ''' <summary>
        ''' The margins and the settings below are only stored and never reach the saved file, while
        ''' Excel applies them to the sheet.
        ''' </summary>
        Public Property LeftMargin As Object
        Public Property RightMargin As Object
        Public Property TopMargin As Object
        Public Property BottomMargin As Object
        Public Property HeaderMargin As Object
        Public Property FooterMargin As Object
        Public Property PrintTitleRows As Object
        Public Property PrintTitleColumns As Object
        Public Property PrintComments As Object
        Public Property PrintErrors As Object
        Public Property Order As Object
        Public Property Draft As Object
        Public Property BlackAndWhite As Object
        Public Property FirstPageNumber As Object
        Public Property OddAndEvenPagesHeaderFooter As Object
        Public Property DifferentFirstPageHeaderFooter As Object
    End Class

    ' Text import into a sheet ("TEXT;<file>" connections), with the delimiters the caller sets.
    Public Class QueryTables
        Implements IEnumerable
        Private ReadOnly _ws As Worksheet
        Private ReadOnly _list As New List(Of QueryTable)
        Friend Sub New(ws As Worksheet)
            _ws = ws
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Object) As QueryTable
            Get
                Return _list(CInt(Index) - 1)
            End Get
        End Property
        Public Function Add(Connection As Object, Destination As Range, Optional Sql As Object = Nothing) As QueryTable
            Dim q As New QueryTable(Me, CStr(Connection), Destination)
            _list.Add(q)
            Return q
        End Function
        Friend Sub Remove(q As QueryTable)
            _list.Remove(q)
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.GetEnumerator()
        End Function
    End Class

    Public Interface _QueryTable
        Property RefreshStyle As XlCellInsertionMode
        Function Refresh(Optional BackgroundQuery As Object = Nothing) As Boolean
    End Interface

    Public Class QueryTable
        Implements _QueryTable
        Private ReadOnly _owner As QueryTables
        Private ReadOnly _conn As String
        Friend Sub New(owner As QueryTables, conn As String, dest As Range)
            _owner = owner : _conn = conn : Destination = dest
        End Sub
        Public Property Destination As Range
        Public Property Name As String
        Public Property FieldNames As Boolean = True
        Public Property RowNumbers As Boolean
        Public Property FillAdjacentFormulas As Boolean
        Public Property PreserveFormatting As Boolean = True
        Public Property RefreshOnFileOpen As Boolean
        Public Property RefreshStyle As XlCellInsertionMode Implements _QueryTable.RefreshStyle
        Public Property SavePassword As Boolean
        Public Property SaveData As Boolean = True
        Public Property AdjustColumnWidth As Boolean = True
        Public Property RefreshPeriod As Integer
        Public Property TextFilePromptOnRefresh As Boolean
        Public Property TextFilePlatform As Integer = 437
        Public Property TextFileStartRow As Integer = 1
        Public Property TextFileParseType As XlTextParsingType = XlTextParsingType.xlDelimited
        Public Property TextFileTextQualifier As XlTextQualifier = XlTextQualifier.xlTextQualifierDoubleQuote
        Public Property TextFileConsecutiveDelimiter As Boolean
        Public Property TextFileTabDelimiter As Boolean = True
        Public Property TextFileSemicolonDelimiter As Boolean
        Public Property TextFileCommaDelimiter As Boolean
        Public Property TextFileSpaceDelimiter As Boolean
        Public Function Refresh(Optional BackgroundQuery As Object = Nothing) As Boolean Implements _QueryTable.Refresh
            ' BackgroundQuery, TextFilePlatform, TextFileParseType, RefreshStyle, FieldNames and
            ' AdjustColumnWidth are ignored. The file is read in the system's default encoding,
            ' split at the delimiters and written over the destination cells.
            If Not _conn.StartsWith("TEXT;", StringComparison.OrdinalIgnoreCase) Then Throw New COMException("Only text files can be imported here.", &H800A03EC)
            Dim seps As New List(Of Char)
            If TextFileTabDelimiter Then seps.Add(vbTab(0))
            If TextFileSemicolonDelimiter Then seps.Add(";"c)
            If TextFileCommaDelimiter Then seps.Add(","c)
            If TextFileSpaceDelimiter Then seps.Add(" "c)
            Dim lines = File.ReadAllLines(_conn.Substring(5), System.Text.Encoding.Default)
            Dim r As Integer = 0
            For i As Integer = TextFileStartRow - 1 To lines.Length - 1
                ' A delimiter inside quotes still splits the field here, while Excel keeps a
                ' quoted field whole.
                Dim parts = lines(i).Split(seps.ToArray(), If(TextFileConsecutiveDelimiter, StringSplitOptions.RemoveEmptyEntries, StringSplitOptions.None))
                For j As Integer = 0 To parts.Length - 1
                    Dim s As String = parts(j)
                    If TextFileTextQualifier = XlTextQualifier.xlTextQualifierDoubleQuote AndAlso s.Length >= 2 AndAlso s.StartsWith("""") AndAlso s.EndsWith("""") Then
                        s = "'" & s.Substring(1, s.Length - 2)
                    End If
                    Destination.Item(r + 1, j + 1).Value = s
                Next
                r += 1
            Next
            Return True
        End Function
        Public Sub Delete()
            _owner.Remove(Me)
        End Sub
    End Class

    ' Shapes and charts keep what the caller sets; nothing is drawn.
    Public Class Shapes
        Implements IEnumerable
        Private ReadOnly _ws As Worksheet
        Private ReadOnly _list As New List(Of Shape)
        Friend Sub New(ws As Worksheet)
            _ws = ws
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Object) As Shape
            Get
                ' A name that is not found throws InvalidOperationException here rather than
                ' Excel's COM error.
                If TypeOf Index Is String Then Return _list.First(Function(s) s.Name = CStr(Index))
                Return _list(CInt(Index) - 1)
            End Get
        End Property
        Friend Function AddShape(kind As Integer, left As Double, top As Double, width As Double, height As Double, Optional chart As Boolean = False) As Shape
            Dim s As New Shape(_ws) With {.Type = kind, .Left = left, .Top = top, .Width = width, .Height = height, .Name = "Shape " & (_list.Count + 1)}
            If chart Then s.Chart = New Chart(_ws)
            _list.Add(s)
            Return s
        End Function
        Public Function AddChart(Optional XlChartType As Object = Nothing, Optional Left As Object = Nothing, Optional Top As Object = Nothing,
                                 Optional Width As Object = Nothing, Optional Height As Object = Nothing) As Shape
            Return AddShape(3, If(Given(Left), CDbl(Left), 0), If(Given(Top), CDbl(Top), 0), If(Given(Width), CDbl(Width), 360), If(Given(Height), CDbl(Height), 216), True)
        End Function
        Public Function AddShape(Type As Object, Left As Double, Top As Double, Width As Double, Height As Double) As Shape
            Return AddShape(CInt(Type), Left, Top, Width, Height)
        End Function
        Public Function AddConnector(Type As Object, BeginX As Double, BeginY As Double, EndX As Double, EndY As Double) As Shape
            Return AddShape(CInt(Type), BeginX, BeginY, EndX - BeginX, EndY - BeginY)
        End Function
        Public Function AddLine(BeginX As Double, BeginY As Double, EndX As Double, EndY As Double) As Shape
            Return AddShape(9, BeginX, BeginY, EndX - BeginX, EndY - BeginY)
        End Function
        Friend Sub Remove(s As Shape)
            _list.Remove(s)
        End Sub
        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _list.ToList().GetEnumerator()
        End Function
    End Class

    ' A setting holder for the parts of a shape or chart (line, fill, text, titles, axes); it draws nothing.
    Public Class ShapePart
        Private ReadOnly _parts As New Dictionary(Of String, ShapePart)
        Private Function Part(key As String) As ShapePart
            If Not _parts.ContainsKey(key) Then _parts(key) = New ShapePart()
            Return _parts(key)
        End Function
        Public ReadOnly Property Format As ShapePart
            Get
                Return Part("Format")
            End Get
        End Property
        Public ReadOnly Property Line As ShapePart
            Get
                Return Part("Line")
            End Get
        End Property
        Public ReadOnly Property Fill As ShapePart
            Get
                Return Part("Fill")
            End Get
        End Property
        Public ReadOnly Property ForeColor As ShapePart
            Get
                Return Part("ForeColor")
            End Get
        End Property
        Public ReadOnly Property BackColor As ShapePart
            Get
                Return Part("BackColor")
            End Get
        End Property
        Public ReadOnly Property TextFrame As ShapePart
            Get
                Return Part("TextFrame")
            End Get
        End Property
        Public ReadOnly Property Characters(Optional Start As Object = Nothing, Optional Length As Object = Nothing) As ShapePart
            Get
                Return Part("Characters")
            End Get
        End Property
        Public ReadOnly Property Font As ShapePart
            Get
                Return Part("Font")
            End Get
        End Property
        Public ReadOnly Property AxisTitle As ShapePart
            Get
                Return Part("AxisTitle")
            End Get
        End Property
        Public ReadOnly Property TickLabels As ShapePart
            Get
                Return Part("TickLabels")
            End Get
        End Property
        Public Property Visible As Object
        Public Property RGB As Object
        Public Property Transparency As Object
        Public Property Weight As Object
        Public Property DashStyle As Object
        Public Property Style As Object
        Public Property BeginArrowheadStyle As Object
        Public Property EndArrowheadStyle As Object
        Public Property Text As Object
        Public Property Caption As Object
        Public Property Size As Object
        Public Property Bold As Object
        Public Property Color As Object
        Public Property Name As Object
        Public Property HasTitle As Object
        Public Property HasMajorGridlines As Object
        Public Property HasMinorGridlines As Object
        Public Property AutoScaleFont As Object
        Public Property HorizontalAlignment As Object
        Public Property VerticalAlignment As Object
        Public Property Orientation As Object
        Public Property Height As Object
        Public Property Width As Object
        Public Property Left As Object
        Public Property Top As Object
        Public Property XValues As Object
        Public Property Values As Object
        Public Property ChartType As Object
        Public Property AutoSize As Object
        ''' <summary>
        ''' Delete and Select do nothing on a shape part, while Excel removes or selects it.
        ''' </summary>
        Public Sub Delete()
        End Sub
        Public Sub [Select](Optional Replace As Object = Nothing)
        End Sub
    End Class

    Public Class Shape
        Inherits ShapePart
        Private ReadOnly _ws As Worksheet
        Friend Sub New(ws As Worksheet)
            _ws = ws
        End Sub
        Public Property Type As Integer
        Public Shadows Property Name As String
        Public Shadows Property Left As Double
        Public Shadows Property Top As Double
        Public Shadows Property Width As Double
        Public Shadows Property Height As Double
        Public Property Chart As Chart
        Public ReadOnly Property TopLeftCell As Range
            Get
                ' TopLeftCell is always A1 here, while Excel gives the cell under the shape's
                ' top-left corner.
                Return _ws.Cells(1, 1)
            End Get
        End Property
        Public Sub IncrementLeft(Increment As Double)
            Left += Increment
        End Sub
        Public Sub IncrementTop(Increment As Double)
            Top += Increment
        End Sub
        Public Sub ScaleHeight(Factor As Double, RelativeToOriginalSize As Object, Optional Scale As Object = Nothing)
            ' RelativeToOriginalSize and Scale are ignored, so the factor always applies to the
            ' current size.
            Height *= Factor
        End Sub
        Public Sub ScaleWidth(Factor As Double, RelativeToOriginalSize As Object, Optional Scale As Object = Nothing)
            Width *= Factor
        End Sub
        Public Shadows Sub Delete()
            _ws.Shapes.Remove(Me)
        End Sub
    End Class

    Public Class Charts
        Private ReadOnly _app As Application
        Friend Sub New(app As Application)
            _app = app
        End Sub
        ' A new chart lands on the active sheet; ActiveChart then answers it.
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing, Optional Count As Object = Nothing) As Chart
            ' Excel's Charts.Add creates a new chart sheet, while here an embedded chart goes on
            ' the active sheet and Before, After and Count are ignored.
            Dim ws As Worksheet = _app.ActiveSheet
            Return ws.Shapes.AddChart().Chart
        End Function
    End Class

    Public Class Chart
        Inherits ShapePart
        Private ReadOnly _ws As Worksheet
        Private ReadOnly _series As New List(Of ShapePart)
        Private ReadOnly _axes As New Dictionary(Of Integer, ShapePart)
        Private ReadOnly _hasAxis As New Dictionary(Of Integer, Boolean)
        Friend Sub New(ws As Worksheet)
            _ws = ws
        End Sub
        Public Shadows Property ChartType As Object
        Public Shadows Property HasTitle As Boolean
        Public Property HasLegend As Boolean = True
        Public Property HasDataTable As Boolean
        Public Property WallsAndGridlines2D As Boolean
        Public Property AutoScaling As Boolean
        Public ReadOnly Property ChartTitle As ShapePart = New ShapePart()
        Public ReadOnly Property PlotArea As ShapePart = New ShapePart()
        Public ReadOnly Property ChartArea As ShapePart = New ShapePart()
        Public ReadOnly Property Legend As ShapePart = New ShapePart()
        Public Function Axes(Optional Type As Object = Nothing, Optional AxisGroup As Object = Nothing) As ShapePart
            Dim k As Integer = If(Given(Type), CInt(Type), 0)
            If Not _axes.ContainsKey(k) Then _axes(k) = New ShapePart()
            Return _axes(k)
        End Function
        Public Property HasAxis(Optional Index1 As Object = Nothing, Optional Index2 As Object = Nothing) As Boolean
            Get
                Dim k As Integer = If(Given(Index1), CInt(Index1), 0)
                Return _hasAxis.ContainsKey(k) AndAlso _hasAxis(k)
            End Get
            Set(v As Boolean)
                _hasAxis(If(Given(Index1), CInt(Index1), 0)) = v
            End Set
        End Property
        Public Function SeriesCollection(Optional Index As Object = Nothing) As Object
            If Given(Index) Then Return _series(CInt(Index) - 1)
            Return New SeriesCollection(_series)
        End Function
        Public Function Location(Where As Object, Optional Name As Object = Nothing) As Chart
            ' The chart is returned without moving, while Excel moves it to a new chart sheet or
            ' into another sheet as Where says.
            Return Me
        End Function
    End Class

    Public Class SeriesCollection
        Private ReadOnly _list As List(Of ShapePart)
        Friend Sub New(list As List(Of ShapePart))
            _list = list
        End Sub
        Public ReadOnly Property Count As Integer
            Get
                Return _list.Count
            End Get
        End Property
        Default Public ReadOnly Property Item(Index As Object) As ShapePart
            Get
                Return _list(CInt(Index) - 1)
            End Get
        End Property
        Public Function NewSeries() As ShapePart
            Dim s As New SeriesPart(_list)
            _list.Add(s)
            Return s
        End Function
    End Class

    Friend Class SeriesPart
        Inherits ShapePart
        Private ReadOnly _list As List(Of ShapePart)
        Friend Sub New(list As List(Of ShapePart))
            _list = list
        End Sub
        Public Shadows Sub Delete()
            _list.Remove(Me)
        End Sub
    End Class

    Public Enum XlFileFormat
        xlWorkbookNormal = -4143
        xlExcel8 = 56
        xlOpenXMLWorkbook = 51
        xlWorkbookDefault = 51
        xlCSV = 6
        xlHtml = 44
    End Enum
    Public Enum XlWindowState
        xlMaximized = -4137
        xlMinimized = -4140
        xlNormal = -4143
    End Enum
    Public Enum XlBorderWeight
        xlHairline = 1
        xlThin = 2
        xlMedium = -4138
        xlThick = 4
    End Enum
    Public Enum XlBordersIndex
        xlDiagonalDown = 5
        xlDiagonalUp = 6
        xlEdgeLeft = 7
        xlEdgeTop = 8
        xlEdgeBottom = 9
        xlEdgeRight = 10
        xlInsideVertical = 11
        xlInsideHorizontal = 12
    End Enum
    Public Enum XlLineStyle
        xlContinuous = 1
        xlDash = -4115
        xlLineStyleNone = -4142
    End Enum
    Public Enum XlHAlign
        xlHAlignGeneral = 1
        xlHAlignLeft = -4131
        xlHAlignCenter = -4108
        xlHAlignRight = -4152
    End Enum
    Public Enum XlVAlign
        xlVAlignTop = -4160
        xlVAlignCenter = -4108
        xlVAlignBottom = -4107
    End Enum
    Public Enum XlColorIndex
        xlColorIndexAutomatic = -4105
        xlColorIndexNone = -4142
    End Enum
    Public Enum Constants
        xlAutomatic = -4105
        xlNone = -4142
        xlCenter = -4108
        xlLeft = -4131
        xlRight = -4152
        xlSolid = 1
    End Enum
    Public Enum XlCellInsertionMode
        xlOverwriteCells = 0
        xlInsertDeleteCells = 1
        xlInsertEntireRows = 2
    End Enum
    Public Enum XlDeleteShiftDirection
        xlShiftToLeft = -4159
        xlShiftUp = -4162
    End Enum
    Public Enum XlOrder
        xlDownThenOver = 1
        xlOverThenDown = 2
    End Enum
    Public Enum XlPageOrientation
        xlPortrait = 1
        xlLandscape = 2
    End Enum
    Public Enum XlPaperSize
        xlPaperA4 = 9
    End Enum
    Public Enum XlPasteSpecialOperation
        xlPasteSpecialOperationNone = -4142
    End Enum
    Public Enum XlPasteType
        xlPasteAll = -4104
        xlPasteValues = -4163
    End Enum
    Public Enum XlPrintErrors
        xlPrintErrorsDisplayed = 0
    End Enum
    Public Enum XlPrintLocation
        xlPrintNoComments = -4142
    End Enum
    Public Enum XlSaveAsAccessMode
        xlNoChange = 1
        xlShared = 2
        xlExclusive = 3
    End Enum
    Public Enum XlTextParsingType
        xlDelimited = 1
        xlFixedWidth = 2
    End Enum
    Public Enum XlTextQualifier
        xlTextQualifierDoubleQuote = 1
        xlTextQualifierNone = -4142
    End Enum
End Namespace

Namespace Microsoft.Office.Core
    Public Enum MsoTriState
        msoFalse = 0
        msoTrue = -1
    End Enum
End Namespace

Namespace Microsoft.Office.Interop.Word
End Namespace
