' Stand-in for the Oracle client (Oracle.ManagedDataAccess): no net48 package is served and no Oracle server can be had.
' A connection "Data Source=host:port/service" is served by the local data file of that host (stubs/Servers.vb); the
' Oracle SQL the code sends (To_date, ROWNUM, owner.table, all_tables, all_tab_columns, decode, DUAL) runs on it there.
Imports System.Data.Common
Imports Microsoft.Data.Sqlite
Imports StandIns

Namespace Oracle.ManagedDataAccess.Client
    ''' <summary>
    ''' Imitates the Oracle managed client over a local SQLite database. A connection opens the
    ''' database for its data source, commands rewrite their text and run on it, and readers wrap
    ''' the SQLite reader.
    ''' </summary>
    Public Class OracleConnection
        Inherits ServerConnection

        Public Sub New(connectionString As String)
            MyBase.New(connectionString, Nothing)
        End Sub

        Public Overrides ReadOnly Property DataSource As String
            Get
                For Each p As String In ConnectionString.Split(";"c)
                    Dim i As Integer = p.IndexOf("="c)
                    If i > 0 AndAlso String.Equals(p.Substring(0, i).Trim(), "Data Source", StringComparison.OrdinalIgnoreCase) Then Return p.Substring(i + 1).Trim()
                Next
                Return ""
            End Get
        End Property

        Public Overrides Sub Open()
            If Inner IsNot Nothing AndAlso Inner.State = ConnectionState.Open Then Return
            Try
                Inner = ServerStandIn.OpenDatabase(DataSource)
            Catch ex As Exception
                ' A failure surfaces here as InvalidOperationException, where the real client
                ' throws OracleException.
                Throw New InvalidOperationException("ORA-12154: TNS:could not resolve the connect identifier specified (" & ex.Message & ")", ex)
            End Try
        End Sub
        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            ' The isolation level argument is ignored here, while the real client applies it.
            Return New OracleTransaction(Me, Inner.BeginTransaction())
        End Function
        Public Shadows Function BeginTransaction() As OracleTransaction
            Return CType(BeginDbTransaction(IsolationLevel.Unspecified), OracleTransaction)
        End Function
        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OracleCommand("", Me)
        End Function
        Public Shadows Function CreateCommand() As OracleCommand
            Return New OracleCommand("", Me)
        End Function
    End Class

    Public Class OracleTransaction
        Inherits DbTransaction
        Private ReadOnly mConn As OracleConnection
        Friend ReadOnly Inner As SqliteTransaction
        Friend Sub New(conn As OracleConnection, tr As SqliteTransaction)
            mConn = conn : Inner = tr
        End Sub
        Protected Overrides ReadOnly Property DbConnection As DbConnection
            Get
                Return mConn
            End Get
        End Property
        Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
            Get
                Return Inner.IsolationLevel
            End Get
        End Property
        Public Overrides Sub Commit()
            Inner.Commit()
        End Sub
        Public Overrides Sub Rollback()
            Inner.Rollback()
        End Sub
    End Class

    Public Class OracleParameterCollection
        Inherits List(Of KeyValuePair(Of String, Object))
        Public Overloads Sub Add(name As String, value As Object)
            MyBase.Add(New KeyValuePair(Of String, Object)(name, value))
        End Sub
    End Class

    Public Class OracleCommand
        Inherits DbCommand
        Private mConn As OracleConnection
        Private ReadOnly mParams As New OracleParameterCollection

        Public Sub New(cmdText As String, conn As OracleConnection)
            CommandText = cmdText : mConn = conn
        End Sub

        Public Overrides Property CommandText As String
        Public Overrides Property CommandTimeout As Integer
        Public Overrides Property CommandType As CommandType
        Public Overrides Property DesignTimeVisible As Boolean
        Public Overrides Property UpdatedRowSource As UpdateRowSource
        Protected Overrides Property DbConnection As DbConnection
            Get
                Return mConn
            End Get
            Set(value As DbConnection)
                mConn = CType(value, OracleConnection)
            End Set
        End Property
        Protected Overrides Property DbTransaction As DbTransaction
        Public Shadows ReadOnly Property Parameters As OracleParameterCollection
            Get
                Return mParams
            End Get
        End Property
        Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
            Get
                ' This gives Nothing here, unlike the real client, so code that reads Parameters
                ' through DbCommand gets no collection.
                Return Nothing
            End Get
        End Property

        Private Function Prepared() As SqliteCommand
            If mConn Is Nothing Then Throw New InvalidOperationException("Connection property has not been initialized.")
            If mConn.State <> ConnectionState.Open Then Throw New InvalidOperationException("Connection must be open for this operation")
            Dim cmd As SqliteCommand = mConn.Inner.CreateCommand()
            cmd.CommandText = ServerStandIn.OracleSql(CommandText.Trim().TrimEnd(";"c))
            If DbTransaction IsNot Nothing Then cmd.Transaction = CType(DbTransaction, OracleTransaction).Inner
            For Each p In mParams
                ' Parameters bind by name here, while the real client binds by position unless
                ' BindByName is set.
                cmd.Parameters.AddWithValue(If(p.Key.StartsWith(":"), p.Key, ":" & p.Key), If(p.Value, DBNull.Value))
            Next
            Return cmd
        End Function

        Public Overrides Sub Cancel()
        End Sub
        Public Overrides Sub Prepare()
        End Sub
        Public Overrides Function ExecuteNonQuery() As Integer
            Using cmd = Prepared()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function
        Public Overrides Function ExecuteScalar() As Object
            Using cmd = Prepared()
                Return cmd.ExecuteScalar()
            End Using
        End Function
        Protected Overrides Function CreateDbParameter() As DbParameter
            ' This gives a SqliteParameter where the real client gives an OracleParameter.
            Return New SqliteParameter()
        End Function
        Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
            Return New OracleDataReader(Prepared().ExecuteReader(behavior))
        End Function
        Public Shadows Function ExecuteReader() As OracleDataReader
            Return CType(ExecuteDbDataReader(CommandBehavior.Default), OracleDataReader)
        End Function
        Public Shadows Function ExecuteReader(behavior As CommandBehavior) As OracleDataReader
            Return CType(ExecuteDbDataReader(behavior), OracleDataReader)
        End Function
    End Class

    Public Class OracleDataReader
        Inherits ServerReader
        Friend Sub New(reader As SqliteDataReader)
            MyBase.New(reader)
        End Sub
    End Class

    Public Class OracleDataAdapter
        Inherits DbDataAdapter
        Public Sub New(cmd As OracleCommand)
            SelectCommand = cmd
        End Sub
    End Class

    Public Class OracleClientFactory
        Inherits DbProviderFactory
        ''' <summary>
        ''' No Create methods are overridden, so each of them gives null from DbProviderFactory,
        ''' unlike the real factory.
        ''' </summary>
        Public Shared ReadOnly Instance As New OracleClientFactory
    End Class
End Namespace
Namespace Oracle.ManagedDataAccess.Types
End Namespace
