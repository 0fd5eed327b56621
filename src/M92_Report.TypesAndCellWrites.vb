' Declares the parameter structures used by the report module, together with helpers that write
' values into Excel cells and re-save a workbook with its sheets protected. The cell writers take
' a TypeRFR whose Addr is an anchor cell and place data at row and column offsets from it. WArr
' writes a whole 2-D array at once, while WVal writes one value after turning it into a date
' string, scaled number, Boolean, text or "N". ReprotectSheets depends on the shared G_Excel
' application and reports its outcome through G_Failed.
Imports Microsoft.Office.Interop.Excel
Namespace Torlafen.Net
Partial Module M92_Report
    Structure TypeInUse
        Dim E(,) As ParamXls
        Dim s(,) As ParamSrc
        Dim R(,) As ParamRec
        Dim U(,) As ParamRec
    End Structure
    Structure ParamRec
        Dim TheFn As String
        Dim ThePath As String
        Dim TheTask As String
        Dim TheTag As String
        Dim TheRow As Integer
        Dim FilledD As Boolean
        Dim FilledH As Boolean
    End Structure
    Structure ParamSrc
        Dim TheTag As String
        Dim TheRow As Integer
        Dim FilledD As Boolean
        Dim FilledH As Boolean
    End Structure
    Structure ParamXls
        Dim ThePath As String
        Dim TheBook As String
        Dim TheSheet As String
        Dim TheRow As Integer
        Dim FilledD As Boolean
    End Structure
    Structure SourceParam
        Dim Used As Boolean
    End Structure

    ''' <summary>
    ''' Does nothing when the password is empty or only spaces. It closes the books open in G_Excel,
    ''' then reopens the file and protects its sheets. G_Failed becomes True if the book cannot be
    ''' opened or if no file exists after the save.
    ''' </summary>
    Sub ReprotectSheets(TheFullName As String, ThePass As String)
        Dim oBook
        oBook = Nothing
        If Trim(ThePass) = "" Then Exit Sub
        CloseWBooks(G_Excel)
        G_Failed = Not IsWBookOpen(TheFullName, 0, oBook)

        If G_Failed Then Exit Sub
        ProtectSheets(oBook, ThePass)

        ' The old file is deleted first, so the File.Exists check after the save can only find the
        ' newly written file.
        KillFile(TheFullName)

        SaveBookAs(oBook, TheFullName, XlFileFormat.xlOpenXMLWorkbook, "", "")
        ' Without a saved file the book stays open, so its data is not discarded.
        If Not System.IO.File.Exists(TheFullName) Then G_Failed = True : Exit Sub

        ' Marking the book as saved lets Close run without a save prompt.
        oBook.Saved = True : oBook.Close() : oBook = Nothing
        CloseWBooks(G_Excel)
    End Sub
    ''' <summary>
    ''' Numeric text becomes a Double multiplied by dblTimes, so "2.5" with dblTimes 100 returns
    ''' 250. A value matching 0.8 * 10 ^ 30 by IsEQZero returns "N", and anything else returns its
    ''' string form. objVal must not be Nothing, because ToString is called on it.
    ''' </summary>
    Function CheckedRecValue(ByVal objVal As Object, Optional ByVal dblTimes As Double = 1) As Object
        Dim dbl As Double
        If IsAppDbl(objVal.ToString, dbl) Then
            If IsEQZero(dbl - 0.8 * 10 ^ 30) Then Return "N" Else Return dbl * dblTimes
        Else
            Return objVal.ToString
        End If
    End Function

    <Serializable>
    Structure TypeRFR
        Dim Addr As Object
        <VBFixedString(1)> Dim [Type] As String
        Dim No As Integer
        Dim FN As String
        Dim Mater As String
        Dim From As String
        Dim Into As String
        Dim tag As String
        Dim Dbl As Double
        Dim str As String
        Dim Count As Integer
        Dim Times As Double
        Dim Attr As String
        Dim Txt As String
        Dim Cell As Integer
        Dim Template As String

        ''' <summary>
        ''' Fills the one-character fixed string with a single Chr(0).
        ''' </summary>
        Public Sub Initialize()
            [Type] = New String(Chr(0), 1)
        End Sub
    End Structure
    Structure TypeMiss
        Dim Names As Object
    End Structure
    Structure TypeDBF
        Dim TD(,) As String
        Dim TH(,) As String
        Dim AN() As Boolean
        Dim Miss() As TypeMiss
    End Structure

    ''' <summary>
    ''' Writes the array in a single assignment to the range spanning Addr and Addr offset by the
    ''' array's upper bounds. For a zero-based 3x2 array (bounds 2 and 1), that is the anchor cell
    ''' plus two rows down and one column right.
    ''' </summary>
    Sub WArr(ByRef cellRFR As TypeRFR, ByVal objArr(,) As Object, Optional ByVal cellFormat As String = "", Optional ByVal dblTimes As Double = 1)
        Dim iOffset As Integer, jOffset As Integer, cell1 As Object, cell2 As Object, myAddress As String
        iOffset = objArr.GetUpperBound(0) : jOffset = objArr.GetUpperBound(1)
        cell1 = cellRFR.Addr.Offset(0, 0)
        cell2 = cellRFR.Addr.Offset(iOffset, jOffset) : myAddress = String.Format("{0}:{1}", cell1, cell2)
        cellRFR.Addr(myAddress).Value = objArr
        cellRFR.Addr(myAddress).Style.HorizontalAlignment = 4
        ' The number format is applied only when one is passed.
        If Not cellFormat = "" Then cellRFR.Addr(myAddress).Style.Numberformat.Format = cellFormat
    End Sub

    Sub WVal(ByRef cellRFR As TypeRFR, iOffset As Integer, jOffset As Integer, objVal As Object, Optional dblTimes As Double = 1)
        ' A cell write that raises an error is skipped silently.
        On Error Resume Next
        Dim sngVal As Double, blnVal As Boolean
        Select Case TypeName(objVal)
            ' Nothing writes the record's str field, while a value whose TypeName is "Object"
            ' writes "N".
            Case "Nothing" : cellRFR.Addr.Offset(iOffset, jOffset).Value = cellRFR.str
            Case "Object" : cellRFR.Addr.Offset(iOffset, jOffset).Value = "N"
            Case Else
                ' Dates are tested before numbers, so text that reads as a date is written as
                ' formatted date text rather than as a number.
                If IsDate(objVal) Then
                    ' Time is added only when FN contains "24", so "Report24" writes "dd.MM.yyyy
                    ' HH:mm".
                    If InStr(cellRFR.FN, "24") = 0 Then
                        cellRFR.Addr.Offset(iOffset, jOffset).Value = Format(CDate(objVal), "dd.MM.yyyy")
                    Else
                        cellRFR.Addr.Offset(iOffset, jOffset).Value = Format(CDate(objVal), "dd.MM.yyyy HH:mm")
                    End If
                    cellRFR.Addr.Offset(iOffset, jOffset).Style.HorizontalAlignment = 4
                ElseIf IsAppDbl(objVal.ToString, sngVal) Then
                    If IsEQZero(sngVal - 0.8 * 10 ^ 30) Then
                        cellRFR.Addr.Offset(iOffset, jOffset).Value = "N"
                    Else
                        ' Numbers are scaled on the way in, so 0.25 with dblTimes 100 writes 25.
                        cellRFR.Addr.Offset(iOffset, jOffset).Value = CDbl(objVal) * dblTimes
                    End If
                ElseIf TypeOf objVal Is Boolean OrElse Boolean.TryParse(objVal.ToString, blnVal) Then
                    cellRFR.Addr.Offset(iOffset, jOffset).Value = CBool(objVal)
                ElseIf IsDBNull(objVal) Then
                    cellRFR.Addr.Offset(iOffset, jOffset).Value = "N"
                Else
                    ' Blank or whitespace-only text writes "N", the same as DBNull.
                    If CStr(objVal).Trim = "" Then
                        cellRFR.Addr.Offset(iOffset, jOffset).Value = "N"
                    Else
                        cellRFR.Addr.Offset(iOffset, jOffset).Value = CStr(objVal)
                    End If
                End If
            End Select
    End Sub
End Module
End Namespace
