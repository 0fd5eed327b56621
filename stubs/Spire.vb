' Stand-in for Spire.Xls (one Workbook loaded and saved): the library can't be had here.
Namespace Spire.Xls
    Public Class Workbook
    End Class
    Public Class Worksheet
    End Class
    Public Class CellRange
    End Class
    Public Enum FileFormat
        PDF
        Html
    End Enum
    Namespace Charts
    End Namespace
End Namespace
Namespace Spire.Doc.Documents
End Namespace
