Imports System.IO
Imports Excel = Microsoft.Office.Interop.Excel

Namespace Torlafen.Net
Partial Module M92_Report

    ''' <summary>
    ''' Status bar panels that the report forms write to through MessBar.
    ''' </summary>
    Public Enum FormMessage
        lblKurz = 0
        lblPosition = 2
        lblMess = 4
    End Enum

    ''' <summary>
    ''' Working modes of PAR.wMode that the forms test by name.
    ''' </summary>
    Public Enum WMode
        Processing = 7
        Browsing = 8
    End Enum

    Public Const MB_ICONWARNING As Integer = MsgBoxStyle.Exclamation

    ''' <summary>
    ''' Shows a message box; while several reports are made at once the message goes to MessLine
    ''' instead, as MessSplit does.
    ''' </summary>
    Public Sub MessInfo(ByVal Mess As String, Optional ByVal TheStyle As Integer = MsgBoxStyle.Information)
        If Mess = "" Then Exit Sub
        If Not G_MultiRep Then
            MsgBox(Mess, CType(TheStyle, MsgBoxStyle))
        Else
            AddMess(Mess)
            AddMess("")
        End If
    End Sub

    ''' <summary>
    ''' The template password kept in Pass(Idx); an index outside Pass gives none.
    ''' </summary>
    Public Function GetPass(ByVal Idx As Integer, ByVal ForSheets As Boolean) As String
        If Pass Is Nothing OrElse Idx < LBound(Pass) OrElse Idx > UBound(Pass) Then Return ""
        Return Pass(Idx) & ""
    End Function

    ''' <summary>
    ''' The first cell of the sheet whose text matches TheMask (Excel wildcards), or Nothing. The
    ''' search is kept, so Cells.FindNext walks the further matches.
    ''' </summary>
    Public Function SetCellObj(ByVal TheSheet As Object, ByVal TheMask As String) As Excel.Range
        Return TheSheet.Cells.Find(What:=TheMask, LookAt:=xlPart, MatchCase:=False)
    End Function

    Public Sub UnprotectSheets(ByVal TheBook As Excel.Workbook, ByVal ThePass As String, ByRef Ok As Boolean)
        Ok = True
        Try
            For Each Sh As Excel.Worksheet In TheBook.Worksheets
                Sh.Unprotect(ThePass)
            Next
        Catch ex As Exception
            Ok = False
        End Try
    End Sub

    ''' <summary>
    ''' A blank password leaves the sheets as they are.
    ''' </summary>
    Public Sub ProtectSheets(ByVal TheBook As Excel.Workbook, ByVal ThePass As String)
        If Trim(ThePass) = "" Then Exit Sub
        For Each Sh As Excel.Worksheet In TheBook.Worksheets
            Sh.Protect(ThePass)
        Next
    End Sub

    ''' <summary>
    ''' Closes the named workbook of G_Excel without saving it.
    ''' </summary>
    Public Sub CloseWBook(ByVal BookName As String)
        If G_Excel Is Nothing Then Exit Sub
        Try
            Dim Wb As Excel.Workbook = G_Excel.Workbooks(BookName)
            Wb.Saved = True
            Wb.Close(False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' True when no workbook is left open in objExc; otherwise Mess is shown and False returned.
    ''' </summary>
    Public Function GroupClosed(ByVal objExc As Excel.Application, ByVal Mess As String) As Boolean
        If objExc Is Nothing Then Return True
        Try
            If objExc.Workbooks.Count = 0 Then Return True
        Catch ex As Exception
            Return True
        End Try
        MessInfo(Mess, MB_ICONWARNING)
        Return False
    End Function

    ''' <summary>
    ''' Fills TheList with the sheets of the book. Success is False when the book has none or
    ''' cannot be read.
    ''' </summary>
    Public Sub SheetList(ByVal Frm As Form, ByVal TheList As ListBox, ByVal BookFullName As String, ByVal Mess As String, ByRef Success As Boolean)
        MessBar(Frm, Mess, FormMessage.lblMess)
        TheList.Items.Clear()
        Dim Sheets() As String = GetSheetVector(BookFullName)
        Success = Sheets IsNot Nothing AndAlso Sheets.Length > 0
        If Success Then TheList.Items.AddRange(Sheets)
        MessBar(Frm, "", FormMessage.lblMess)
    End Sub

    ''' <summary>
    ''' Fills TheList with the dates of the dated copies TheBook + yyMMdd + TheExt found in ThePath,
    ''' oldest first.
    ''' </summary>
    Public Sub CodeList(ByVal Frm As Form, ByVal TheList As ListBox, ByVal ThePath As String, ByVal TheBook As String,
                        ByVal TheExt As String, ByVal Mess As String, ByRef Success As Boolean)
        Dim Files(0) As String
        Dim Dates As New List(Of Date)
        Dim FileDate As Date
        MessBar(Frm, Mess, FormMessage.lblMess)
        TheList.Items.Clear()
        ObsahDir(ThePath, TheBook & "??????" & TheExt, Files, 0)
        For i As Integer = 1 To UBound(Files)
            If UCase(GetDecodedName(Files(i), FileDate)) = UCase(TheBook) AndAlso FileDate > Date.MinValue Then Dates.Add(FileDate)
        Next
        Dates.Sort()
        For Each D As Date In Dates
            TheList.Items.Add(GetAppDate(D))
        Next
        Success = Dates.Count > 0
        MessBar(Frm, "", FormMessage.lblMess)
    End Sub

    ''' <summary>
    ''' Drops the selected entries, such as a book whose file is gone.
    ''' </summary>
    Public Sub ReduceList(ByVal TheList As ListBox)
        For i As Integer = TheList.SelectedIndices.Count - 1 To 0 Step -1
            TheList.Items.RemoveAt(TheList.SelectedIndices(i))
        Next
    End Sub

    ''' <summary>
    ''' Adds TheName unless the list already holds it (compared without case).
    ''' </summary>
    Public Sub GroupListAdd(ByVal TheList As ListBox, ByVal TheName As String)
        For Each Item As Object In TheList.Items
            If UCase(Item.ToString) = UCase(TheName) Then Exit Sub
        Next
        TheList.Items.Add(TheName)
    End Sub

    ''' <summary>
    ''' A date of the lists (dd.mm.yyyy) in the form CDate reads.
    ''' </summary>
    Public Function UpdateString(ByVal AppDate As String) As String
        Dim Success As Boolean
        Dim TheDate As Date = GetWinDate(AppDate, Success)
        If Not Success Then Return AppDate
        Return CStr(TheDate)
    End Function

    ''' <summary>
    ''' Appends "FILE|last write time" of ThePath + TheFile to TimeAttr, from index 1.
    ''' </summary>
    Public Sub GetFileAttrOne(ByVal ThePath As String, ByVal TheFile As String, ByRef TimeAttr() As String)
        If Not File.Exists(ThePath & TheFile) Then Exit Sub
        Dim n As Integer = If(TimeAttr Is Nothing, 0, UBound(TimeAttr)) + 1
        ReDim Preserve TimeAttr(n)
        TimeAttr(n) = UCase(TheFile) & G_Pipe & File.GetLastWriteTime(ThePath & TheFile).ToString("yyyyMMddHHmmss")
    End Sub

    ''' <summary>
    ''' Leaves in NewAttr (from index 1) the groups that are new or changed against OrigAttr, named
    ''' without their "~TMPT" suffix and extension.
    ''' </summary>
    Public Sub CompareAttr(ByVal OrigAttr() As String, ByRef NewAttr() As String)
        Dim Changed As New List(Of String)
        For i As Integer = 1 To UBound(NewAttr)
            If GetVectorIdx(1, NewAttr(i), OrigAttr) > 0 Then Continue For
            Dim TheFile As String = Split(NewAttr(i), G_Pipe)(0)
            Dim Pos As Integer = InStr(TheFile, "~TMPT")
            Changed.Add(If(Pos > 0, Left(TheFile, Pos - 1), BaseName(TheFile)))
        Next
        ReDim NewAttr(Changed.Count)
        For i As Integer = 1 To Changed.Count
            NewAttr(i) = Changed(i - 1)
        Next
    End Sub

    ''' <summary>
    ''' Checks every reference cell of sheet SheetNameAct in the active workbook of objWkb, as
    ''' CheckTemplateRefs does for EPPlus. Problems go to MessLine and count in ErrNum.
    ''' </summary>
    Public Sub Ref_Check(ByRef objWkb As Excel.Workbook, ByRef ErrNum As Integer)
        Dim ActSheet As Object = objWkb.Application.ActiveWorkbook.Worksheets(SheetNameAct)
        Dim CellObj As Excel.Range = SetCellObj(ActSheet, RefHead)
        If CellObj Is Nothing Then Exit Sub
        Dim sW1 As String = CellObj.Address
        Do
            Dim ReferTxt As String = Trim(CStr(CellObj.Value & ""))
            If Left(ReferTxt, 1) = "#" Then ReferTxt = Trim(Mid(ReferTxt, 2))
            If Right(ReferTxt, 1) = "#" Then ReferTxt = Trim(Left(ReferTxt, Len(ReferTxt) - 1))
            CheckReference(ReferTxt, "", ErrNum)
            CellObj = ActSheet.Cells.FindNext(CellObj)
            If CellObj Is Nothing Then Exit Do
            If CellObj.Address = sW1 Then Exit Do
        Loop
    End Sub

End Module
End Namespace
