' Stand-in for System.Data.SqlClient (the SQL Server client): no SQL Server can be had here, and Mono's client would reach
' for the network. A connection "Server=/Data Source=<server>" is served by that server's local data file
' (stubs/Servers.vb); the T-SQL the code sends runs there. A type declared here wins over the framework's of the same name.
Imports System.Data.Common
Imports Microsoft.Data.Sqlite
Imports StandIns

Namespace System.Data.SqlClient
    Public Enum SqlBulkCopyOptions
        KeepIdentity = 1
    End Enum

    Public Class SqlConnection
        Inherits ServerConnection
        Public Sub New(connectionString As String)
            MyBase.New(connectionString, Nothing)
        End Sub
        Public Overrides Sub Open()
            If Inner Is Nothing OrElse Inner.State <> ConnectionState.Open Then
                Dim Srv As String = ""
                For Each p As String In ConnectionString.Split(";"c)
                    Dim i As Integer = p.IndexOf("="c)
                    If i > 0 AndAlso {"SERVER", "DATA SOURCE"}.Contains(p.Substring(0, i).Trim().ToUpperInvariant()) Then Srv = p.Substring(i + 1).Trim()
                Next
                Try
                    Inner = ServerStandIn.OpenDatabase(Srv)
                Catch ex As Exception
                    Throw New InvalidOperationException("A network-related or instance-specific error occurred while establishing a connection to SQL Server (" & ex.Message & ")", ex)
                End Try
            End If
        End Sub
        Public Shadows Function BeginTransaction() As SqlTransaction
            Return New SqlTransaction(Inner.BeginTransaction())
        End Function
    End Class

    Public Class SqlTransaction
        Implements IDisposable
        Friend ReadOnly Inner As SqliteTransaction
        Friend Sub New(tr As SqliteTransaction)
            Inner = tr
        End Sub
        Public Sub Commit()
            Inner.Commit()
        End Sub
        Public Sub Rollback()
            Inner.Rollback()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Inner.Dispose()
        End Sub
    End Class

    Public Class SqlCommand
        Implements IDisposable
        Private ReadOnly mCmd As SqliteCommand
        Private ReadOnly mConn As SqlConnection
        Public Property CommandText As String
        ''' <summary>
        ''' Stored but never passed to the SQLite command; in SqlClient it bounds how long a command
        ''' may run.
        ''' </summary>
        Public Property CommandTimeout As Integer
        Public Sub New(cmdText As String, conn As SqlConnection, Optional tr As SqlTransaction = Nothing)
            CommandText = cmdText : mConn = conn
            mCmd = conn.Inner.CreateCommand()
            If tr IsNot Nothing Then mCmd.Transaction = tr.Inner
        End Sub
        Public WriteOnly Property Transaction As SqlTransaction
            Set(value As SqlTransaction)
                mCmd.Transaction = If(value Is Nothing, Nothing, value.Inner)
            End Set
        End Property
        Public ReadOnly Property Parameters As SqliteParameterCollection
            Get
                Return mCmd.Parameters
            End Get
        End Property
        Private Function Prepared() As SqliteCommand
            mCmd.CommandText = ServerStandIn.TransactSql(CommandText.Trim().TrimEnd(";"c))
            Return mCmd
        End Function
        Public Function ExecuteReader() As SqlDataReader
            Return New SqlDataReader(Prepared().ExecuteReader())
        End Function
        Public Function ExecuteNonQuery() As Integer
            Return Prepared().ExecuteNonQuery()
        End Function
        Public Function ExecuteScalar() As Object
            Return Prepared().ExecuteScalar()
        End Function
        Public Sub Dispose() Implements IDisposable.Dispose
            mCmd.Dispose()
        End Sub
    End Class

    Public Class SqlDataReader
        Inherits ServerReader
        Friend Sub New(reader As SqliteDataReader)
            MyBase.New(reader)
        End Sub
    End Class

    ''' <summary>Copies the rows of a table into a table of the server, column by column as mapped (all by name when none are).</summary>
    Public Class SqlBulkCopy
        Implements IDisposable
        Private ReadOnly mConn As SqlConnection
        Private ReadOnly mTr As SqlTransaction
        Public Property DestinationTableName As String
        Public Property BatchSize As Integer
        Public Property BulkCopyTimeout As Integer
        Public ReadOnly ColumnMappings As New Dictionary(Of String, String)
        ''' <summary>
        ''' The options, BatchSize and BulkCopyTimeout have no effect here, and rows go in one
        ''' INSERT each; SqlBulkCopy uses them for identity values, batching and its timeout.
        ''' </summary>
        Public Sub New(conn As SqlConnection, options As SqlBulkCopyOptions, tr As SqlTransaction)
            mConn = conn : mTr = tr
        End Sub
        Public Sub WriteToServer(dt As DataTable)
            Dim Cols As New List(Of String), Dest As New List(Of String)
            For Each c As DataColumn In dt.Columns
                If ColumnMappings.Count = 0 OrElse ColumnMappings.ContainsKey(c.ColumnName) Then
                    Cols.Add(c.ColumnName)
                    Dest.Add("[" & If(ColumnMappings.Count = 0, c.ColumnName, ColumnMappings(c.ColumnName)) & "]")
                End If
            Next
            Dim Names As New List(Of String)
            For i As Integer = 0 To Cols.Count - 1
                Names.Add("@p" & i)
            Next
            Using cmd As New SqlCommand("INSERT INTO " & DestinationTableName & " (" & String.Join(",", Dest) & ") VALUES (" & String.Join(",", Names) & ")", mConn, mTr)
                For Each r As DataRow In dt.Rows
                    cmd.Parameters.Clear()
                    For i As Integer = 0 To Cols.Count - 1
                        cmd.Parameters.AddWithValue(Names(i), r(Cols(i)))
                    Next
                    cmd.ExecuteNonQuery()
                Next
            End Using
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace
