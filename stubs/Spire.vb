' Stand-in for Spire.Xls (one workbook loaded and saved as HTML or PDF): the library can't be had here.
' The workbook is read with EPPlus; HTML output is one table per sheet, PDF output is the sheets' cell texts in
' plain lines of a standard font.
Imports System.IO
Imports System.Text
Imports OfficeOpenXml

Namespace Spire.Xls
    ''' <summary>
    ''' Only the cell texts are kept, as EPPlus formats them; styles, merged cells, column widths
    ''' and pictures are dropped. Spire.Xls keeps such formatting in its HTML and PDF output.
    ''' </summary>
    Public Class Workbook
        Private _rows As New List(Of KeyValuePair(Of String, List(Of String())))

        Public Sub LoadFromFile(fileName As String)
            _rows.Clear()
            Using pkg As New ExcelPackage(New MemoryStream(File.ReadAllBytes(fileName)))
                For Each ws As ExcelWorksheet In pkg.Workbook.Worksheets
                    Dim rows As New List(Of String())
                    Dim d = ws.Dimension
                    If d IsNot Nothing Then
                        For r As Integer = 1 To d.End.Row
                            Dim cells(d.End.Column - 1) As String
                            For c As Integer = 1 To d.End.Column
                                cells(c - 1) = ws.Cells(r, c).Text
                            Next
                            rows.Add(cells)
                        Next
                    End If
                    _rows.Add(New KeyValuePair(Of String, List(Of String()))(ws.Name, rows))
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Any value other than Html gives the plain-text PDF of ToPdf, whereas Spire.Xls lays the
        ''' sheets out as they would print.
        ''' </summary>
        Public Sub SaveToFile(fileName As String, format As FileFormat)
            If format = FileFormat.Html Then
                File.WriteAllText(fileName, ToHtml(), Encoding.UTF8)
            Else
                File.WriteAllBytes(fileName, ToPdf())
            End If
        End Sub

        Private Function ToHtml() As String
            Dim sb As New StringBuilder("<!DOCTYPE html><html><head><meta charset=""utf-8""></head><body>")
            For Each sh In _rows
                sb.Append("<h2>").Append(Net.WebUtility.HtmlEncode(sh.Key)).Append("</h2><table border=""1"" cellspacing=""0"">")
                For Each row In sh.Value
                    sb.Append("<tr>")
                    For Each cell In row
                        sb.Append("<td>").Append(Net.WebUtility.HtmlEncode(If(cell, ""))).Append("</td>")
                    Next
                    sb.Append("</tr>")
                Next
                sb.Append("</table>")
            Next
            Return sb.Append("</body></html>").ToString()
        End Function

        ' One page per 60 lines, Courier 8 pt on A4.
        Private Function ToPdf() As Byte()
            Dim lines As New List(Of String)
            For Each sh In _rows
                lines.Add(sh.Key)
                For Each row In sh.Value
                    lines.Add(String.Join("  ", row.Select(Function(c) If(c, ""))))
                Next
                lines.Add("")
            Next
            Dim pages = Enumerable.Range(0, Math.Max(1, (lines.Count + 59) \ 60)).Select(Function(p) lines.Skip(p * 60).Take(60).ToList()).ToList()
            Dim objs As New List(Of String)
            objs.Add("<< /Type /Catalog /Pages 2 0 R >>")
            objs.Add("<< /Type /Pages /Kids [" & String.Join(" ", pages.Select(Function(p, i) (4 + 2 * i) & " 0 R")) & "] /Count " & pages.Count & " >>")
            objs.Add("<< /Type /Font /Subtype /Type1 /BaseFont /Courier /Encoding /WinAnsiEncoding >>")
            For i As Integer = 0 To pages.Count - 1
                Dim content As New StringBuilder("BT /F1 8 Tf 30 810 Td 10 TL")
                For Each ln In pages(i)
                    content.Append(" (").Append(ln.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)")).Append(") '")
                Next
                content.Append(" ET")
                objs.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " & (5 + 2 * i) & " 0 R >>")
                objs.Add("<< /Length " & Encoding.GetEncoding(1252).GetByteCount(content.ToString()) & " >>" & vbLf & "stream" & vbLf & content.ToString() & vbLf & "endstream")
            Next
            Dim enc = Encoding.GetEncoding(1252)
            Dim ms As New MemoryStream()
            Dim offsets As New List(Of Long)
            Dim put = Sub(s As String)
                          Dim b = enc.GetBytes(s)
                          ms.Write(b, 0, b.Length)
                      End Sub
            put("%PDF-1.4" & vbLf)
            For i As Integer = 0 To objs.Count - 1
                offsets.Add(ms.Position)
                put((i + 1) & " 0 obj" & vbLf & objs(i) & vbLf & "endobj" & vbLf)
            Next
            Dim xref As Long = ms.Position
            put("xref" & vbLf & "0 " & (objs.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each o In offsets
                put(o.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            put("trailer" & vbLf & "<< /Size " & (objs.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & xref & vbLf & "%%EOF")
            Return ms.ToArray()
        End Function
    End Class
    ''' <summary>
    ''' Only two formats exist here; Spire.Xls's FileFormat also has the Excel versions, CSV and
    ''' more.
    ''' </summary>
    Public Enum FileFormat
        PDF
        Html
    End Enum
    Namespace Charts
    End Namespace
End Namespace
Namespace Spire.Doc.Documents
End Namespace
