' Stand-in for Access automation (Microsoft.Office.Interop.Access), ADOX, ADODB and DAO: the Access database engine
' can't be had here. The .ACCDB/.MDB files are SQLite files (see stubs/OleDb.vb); these classes work on the same files.
Namespace Microsoft.Office.Interop.Access
    Public Class Application
    End Class
    Public Class Form
    End Class
    Namespace Dao
        Public Class DBEngine
        End Class
    End Namespace
End Namespace

Namespace ADOX
    Public Class Catalog
    End Class
    Public Class Table
    End Class
    Public Class Column
    End Class
    Public Class Key
    End Class
    Public Enum DataTypeEnum
        adSmallInt = 2
        adInteger = 3
        adSingle = 4
        adDouble = 5
        adCurrency = 6
        adDate = 7
        adUnsignedSmallInt = 18
        adUnsignedInt = 19
        adNumeric = 131
        adVarChar = 200
        adLongVarChar = 201
        adVarWChar = 202
        adLongVarWChar = 203
    End Enum
    Public Enum KeyTypeEnum
        adKeyPrimary = 1
        adKeyForeign = 2
        adKeyUnique = 3
    End Enum
    Public Enum ColumnAttributesEnum
        adColFixed = 1
        adColNullable = 2
    End Enum
End Namespace

Namespace ADODB
    Public Class Connection
    End Class
End Namespace
