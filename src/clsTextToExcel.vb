' Writes a DataTable as tab-separated text, with the column names on the first line followed by
' one line per row, to SavePath\FileName.XLS. ExportToExcel builds the whole text in memory, and
' SaveExcel then creates or overwrites the file and writes it in one go.
Imports System.Data
Imports System.IO
Imports System.Linq
Imports System.Text
Imports DocumentFormat.OpenXml.Spreadsheet
Imports Recon.Net.Structures
Imports Spire.Xls

Namespace Torlafen.Net
Public Class clsTextToExcel
	Public Shared Sub ExportToExcel(SavePath As String, FileName As String, Table As DataTable)
		Dim csv As New StringBuilder
		Dim row As DataRow, iColumn As Integer, sLine As String
		Try
			'export table head
			For iColumn = 0 To Table.Columns.Count - 1
				csv.Append(Table.Columns(iColumn).ColumnName)
				If Not iColumn = (Table.Columns.Count - 1) Then
					csv.Append(vbTab)
				End If
			Next
			csv.Append(vbCrLf)

			'export table data
			For Each row In Table.Rows
				For iColumn = 0 To Table.Columns.Count - 1
					' DBNull becomes an empty cell, and every value is put into proper case, so
					' "NEW york" becomes "New York".
					csv.Append(StrConv(CStr(IIf(IsDBNull(row(iColumn)), "", row(iColumn))), vbProperCase))
					If Not iColumn = (Table.Columns.Count - 1) Then
						csv.Append(vbTab)
					End If
				Next
				csv.Append(vbCrLf)
			Next
			Dim FilePath As String = System.IO.Path.Combine(SavePath, FileName) & ".XLS"
			SaveExcel(FilePath, csv)
		Catch ex As Exception
			Throw
		Finally
			Table = Nothing
			csv = Nothing
		End Try
	End Sub
	''' <summary>
	''' FileMode.Create truncates the file, so seeking to the end starts at 0, and WriteLine adds
	''' one more line break after the final row.
	''' </summary>
	Private Shared Sub SaveExcel(fpath As String, ByVal sb As StringBuilder)
		Dim fs As System.IO.FileStream = New System.IO.FileStream(fpath, System.IO.FileMode.Create, System.IO.FileAccess.Write)
		Dim sw As System.IO.StreamWriter = New System.IO.StreamWriter(fs)
		Try
			'Move the offset to the end of the file
			With sw
				.BaseStream.Seek(0, System.IO.SeekOrigin.End)
				.WriteLine(sb)
				.Close()
			End With
		Catch ex As Exception
			Throw
		Finally
			sb = Nothing
			sw = Nothing
			fs = Nothing
		End Try
	End Sub
End Class
End Namespace
