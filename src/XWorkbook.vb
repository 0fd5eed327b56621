' Wraps an Excel interop workbook, reporting its worksheet count and fetching worksheets by
' position from that same collection.
Namespace Torlafen.Net
Public Class XWorkbook
    Private ReadOnly _wb As Microsoft.Office.Interop.Excel.Workbook
    Public Sub New(wb As Microsoft.Office.Interop.Excel.Workbook)
        _wb = wb
    End Sub
    Public ReadOnly Property Count As Integer
        Get
            Return _wb.Worksheets.Count
        End Get
    End Property
    Public Function Sheet(index As Integer) As Microsoft.Office.Interop.Excel.Worksheet
        ' Worksheets is indexed from 1 to Count, and the item comes back as Object, so it is cast
        ' to Worksheet.
        Return CType(_wb.Worksheets(index), Microsoft.Office.Interop.Excel.Worksheet)
    End Function
End Class
End Namespace
