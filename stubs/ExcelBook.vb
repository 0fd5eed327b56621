' Stand-in for the Excel provider of the Access database engine (ACE/Jet "Excel 8.0" and "Excel 12.0 Xml"), which can't
' be had here: the OleDb stand-in (stubs/OleDb.vb, through ServerStandIn.OpenOther) opens a workbook as an SQLite
' database in memory with one table per sheet, named "<sheet>$" as Jet names them; with HDR=Yes (the program's only
' form) the first row gives the column names. The workbook is read with EPPlus (Excel 2007 format, whatever the
' extension says). Read only, as the program only selects from workbooks.
Imports System.IO
Imports Microsoft.Data.Sqlite
Imports OfficeOpenXml

Namespace StandIns
    Public Module ExcelBook
        Public Function Open(strFile As String) As SqliteConnection
            If Not File.Exists(strFile) Then Throw New IOException("'" & strFile & "' could not be found.")
            Dim cnn As New SqliteConnection("Data Source=:memory:")
            cnn.Open()
            Using pkg As New ExcelPackage(New MemoryStream(File.ReadAllBytes(strFile)))
                For Each ws As ExcelWorksheet In pkg.Workbook.Worksheets
                    If ws.Dimension IsNot Nothing Then LoadSheet(cnn, ws)
                Next
            End Using
            Return cnn
        End Function

        Private Sub LoadSheet(cnn As SqliteConnection, ws As ExcelWorksheet)
            Dim nCol As Integer = ws.Dimension.End.Column, nRow As Integer = ws.Dimension.End.Row
            Dim cols As New List(Of String)
            For c As Integer = 1 To nCol
                Dim h As String = ws.Cells(1, c).Text.Trim()
                cols.Add("[" & If(h = "", "F" & c, h.Replace("]", "")) & "]")
            Next
            Using cmd = cnn.CreateCommand()
                cmd.CommandText = "CREATE TABLE [" & ws.Name & "$] (" & String.Join(",", cols) & ")"
                cmd.ExecuteNonQuery()
                cmd.CommandText = "INSERT INTO [" & ws.Name & "$] VALUES (" & String.Join(",", Enumerable.Range(1, nCol).Select(Function(c) "@p" & c)) & ")"
                For r As Integer = 2 To nRow
                    cmd.Parameters.Clear()
                    For c As Integer = 1 To nCol
                        Dim v As Object = ws.Cells(r, c).Value
                        cmd.Parameters.AddWithValue("@p" & c, If(v Is Nothing OrElse TypeOf v Is String AndAlso CStr(v) = "", DBNull.Value, v))
                    Next
                    cmd.ExecuteNonQuery()
                Next
            End Using
        End Sub
    End Module
End Namespace
