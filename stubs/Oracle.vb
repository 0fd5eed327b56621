' Stand-in for the Oracle client (Oracle.ManagedDataAccess): no net48 package is served and no Oracle server can be had.
Namespace Oracle.ManagedDataAccess.Client
    Public Class OracleConnection
    End Class
    Public Class OracleCommand
    End Class
    Public Class OracleDataReader
    End Class
    Public Class OracleDataAdapter
    End Class
    Public Class OracleTransaction
    End Class
    Public Class OracleClientFactory
    End Class
End Namespace
Namespace Oracle.ManagedDataAccess.Types
End Namespace
