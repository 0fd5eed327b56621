' Stand-in for Microsoft Excel automation (Microsoft.Office.Interop.Excel, Office core, Word): no Excel can be had here.
' Only the members the program calls; workbooks keep their cells and open/save real .xlsx files through EPPlus.
Namespace Microsoft.Office.Interop.Excel
    Public Class Application
    End Class
    Public Class Workbooks
    End Class
    Public Interface _Workbook
    End Interface
    Public Class Workbook
        Implements _Workbook
    End Class
    Public Class Sheets
    End Class
    Public Interface _Worksheet
    End Interface
    Public Class Worksheet
        Implements _Worksheet
    End Class
    Public Class Range
    End Class
    Public Class Shape
    End Class
    Public Class Chart
    End Class
    Public Class Font
    End Class
    Public Class Interior
    End Class
    Public Class Window
    End Class
    Public Class QueryTables
    End Class
    Public Interface _QueryTable
    End Interface
End Namespace

Namespace Microsoft.Office.Core
    Public Enum MsoTriState
        msoFalse = 0
        msoTrue = -1
    End Enum
End Namespace

Namespace Microsoft.Office.Interop.Word
End Namespace
