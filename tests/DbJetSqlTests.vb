Imports System.Data
Imports System.IO
Imports System.Runtime.InteropServices

''' <summary>
''' The Access stand-in (stubs/OleDb.vb) under the program's own database helpers (M24_Base, M98_ADONET, M28_Base3):
''' each Jet SQL construct the program sends, translated and run on an .ACCDB file and read back typed as Jet types
''' it, and the rules the history rests on (parameters, error codes, schema). The exe's System.Data.OleDb classes share
''' their names with the framework's, so they are reached through the program's functions.
''' </summary>
Public Class DbJetSqlTests
    Implements IDisposable

    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "dbjet" & Guid.NewGuid.ToString("N"))
    Private ReadOnly DbFile As String = Path.Combine(Dir, "T.ACCDB")

    Public Sub New()
        Directory.CreateDirectory(Dir)
        Call New ADOX.Catalog().Create("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & DbFile)
        For Each T As String In {"HIST", "HIST2"}
            CreateAccessTable(DbFile, T, GetAccessTableCols(T), GetAccessTableIdxCols(T))
        Next
        Dim cnn = GetOleDbConnection("MDB", DbFile)
        Dim Sql As New List(Of String) From {"INSERT INTO HIST (QTP,QID,QNM,CID,CNM) VALUES('MF',1,'S1',0,'' )"}
        For h As Integer = 13 To 15
            Sql.Add("INSERT INTO HIST2 (IDX,DTM,CD,QUT,MTP,MTAG,MVAL,RVAL,MERR) VALUES(1,#3/5/24 " & h & ":00:00#,60,'t/h','M','FI01'," & h & ".5," & h & ".25, .5)")
        Next
        Assert.True(IsNonQueryExecuted(cnn, Sql))
        cnn.Close()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            Directory.Delete(Dir, True)
        Catch
        End Try
    End Sub

    Private Function Table(sql As String) As DataTable
        Dim cnn = GetOleDbConnection("MDB", DbFile)
        Return GetDataset(cnn, sql).Tables(0)
    End Function

    Private Function Dml(sql As String) As Boolean
        Dim cnn = GetOleDbConnection("MDB", DbFile)
        Dml = ExecuteDML(cnn, sql, False)
        cnn.Close()
    End Function

    <Fact>
    Public Sub DateLiteralsTopAndAliasesRunAsJetReadsThem()
        ' #m/d/yy# with a two-digit year, the bare COUNT column, TOP with ORDER BY, the joins the history SQL makes
        Dim t = Table("SELECT TOP 1 H2.DTM,H2.MVAL FROM HIST2 H2, HIST H WHERE H2.CD=60 AND H2.DTM<=#3/5/24 14:30:00# AND H2.IDX=H.COUNT AND H.QTP='mf' ORDER BY H2.DTM DESC ")
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal(GetType(Date), t.Columns(0).DataType)
        Assert.Equal(#3/5/2024 2:00:00 PM#, t.Rows(0)(0))
        Assert.Equal(14.5, t.Rows(0)(1))
        Assert.True(Dml("UPDATE HIST2 H2 SET RVAL=RVAL-1 WHERE H2.CD=60 AND H2.DTM>=#2024-03-05 14:00# AND H2.IDX IN (SELECT TOP 1 COUNT FROM HIST WHERE QTP='MF')"))
        Assert.Equal(13.25, Table("SELECT RVAL FROM HIST2 WHERE DTM=#3/5/24 14:00:00#").Rows(0)(0))
        Assert.True(Dml("DELETE FROM HIST2 H2 WHERE H2.DTM=#3/5/2024 13:00:00# AND H2.CD=60 "))
        Assert.Equal(2, CInt(Table("SELECT COUNT(*) FROM HIST2").Rows(0)(0)))
    End Sub

    <Fact>
    Public Sub UnionOfTopSelectsKeepsEachItsOwnOrder()
        ' the strapping table lookup: the two points below and the two above the value
        CreateAccessTable(DbFile, "TANK2", GetAccessTableCols("TANK2"), GetAccessTableIdxCols("TANK2"))
        For x As Integer = 1 To 6
            Assert.True(Dml("INSERT INTO TANK2 (ID,XVAL,YVAL) VALUES ('T1'," & x & "," & 10 * x & ")"))
        Next
        Dim t = Table("SELECT TOP 2 ID,XVAL,YVAL FROM TANK2 WHERE ID='T1' AND XVAL<=3.5 ORDER BY XVAL desc UNION SELECT TOP 2 ID,XVAL,YVAL FROM TANK2 WHERE ID='T1' AND XVAL>3.5 ORDER BY XVAL asc ")
        Assert.Equal({2.0, 3.0, 4.0, 5.0}, t.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("XVAL"))).OrderBy(Function(v) v).ToArray)
    End Sub

    <Fact>
    Public Sub DateFunctionsGroupByDayAndHour()
        Dim t = Table("SELECT DATESERIAL(YEAR(H2.DTM),MONTH(H2.DTM),DAY(H2.DTM)),HOUR(H2.DTM),AVG(CDbl(H2.MVAL)) FROM HIST2 H2 WHERE H2.DTM>=#3/5/24# AND NOT H2.MVAL IS NULL GROUP BY DATESERIAL(YEAR(H2.DTM),MONTH(H2.DTM),DAY(H2.DTM)),HOUR(H2.DTM) ORDER BY HOUR(H2.DTM)")
        Assert.Equal(3, t.Rows.Count)
        Assert.Equal(#3/5/2024#, t.Rows(0)(0))
        Assert.Equal(13, CInt(t.Rows(0)(1)))
        Assert.Equal(15.5, CDbl(t.Rows(2)(2)))
    End Sub

    <Fact>
    Public Sub ColumnsAddedResizedAndDroppedAsTheSchemaReports()
        ' LINE_ID stands on HIST and HIST2 both: index names are per table as in Jet
        Dim cnn = GetOleDbConnection("MDB", DbFile)
        AlterTab_AddCol(cnn, "HIST2", "NOTE", "TEXT", 5)
        Assert.Equal(5, GetColSize(cnn, "HIST2", "NOTE"))
        ResizeAccessCol(cnn, "HIST2", "NOTE", 40)
        Assert.Equal(40, GetColSize(cnn, "HIST2", "NOTE"))
        AlterTab_DropCol(cnn, "HIST2", "NOTE")
        Assert.False(DoesColumnExist(cnn, "HIST2", "NOTE"))
        Assert.True(DoesTableExist(cnn, "hist2"))
        Assert.False(DoesTableExist(cnn, "HIST9"))
    End Sub

    <Fact>
    Public Sub DuplicateKeysAndSyntaxErrorsCarryJetCodes()
        ' text compares without case, as in Jet, also in the unique index; the codes IsNonQueryExecuted passes over silently
        Assert.False(Dml("INSERT INTO HIST (QTP,QID,QNM,CID,CNM) VALUES('mf',1,'x',0,'')"))
        Assert.False(Dml("SELEC * FROM HIST"))
        Dim cnn = GetOleDbConnection("MDB", DbFile)
        cnn.Open()
        Dim c = cnn.CreateCommand()
        c.CommandText = "INSERT INTO HIST (QTP,QID,QNM,CID,CNM) VALUES('MF',1,'x',0,'')"
        Assert.Equal(-2147217873, Assert.ThrowsAny(Of ExternalException)(Sub() c.ExecuteNonQuery()).ErrorCode)
        c.CommandText = "SELEC * FROM HIST"
        Assert.Equal(-2147217900, Assert.ThrowsAny(Of ExternalException)(Sub() c.ExecuteNonQuery()).ErrorCode)
        cnn.Close()
        Assert.ThrowsAny(Of ExternalException)(Sub() GetOleDbConnection("MDB", Path.Combine(Dir, "NONE.ACCDB")).Open())
    End Sub

    <Fact>
    Public Sub PathsAsTheProgramWritesThemOpen()
        ' PathTo.Conf & "DSOURCES.ACCDB": backslashes, and letters in another case than the folder's
        Dim cnn = GetOleDbConnection("MDB", Dir & "\t.accdb")
        Assert.True(DoesTableExist(cnn, "HIST"))
    End Sub

    <Fact>
    Public Sub ParametersBindByPositionAndOneValueEachName()
        Dim cnn = GetOleDbConnection("MDB", DbFile)
        cnn.Open()
        Dim c = cnn.CreateCommand()
        c.CommandText = "INSERT INTO HIST (QTP,QID,QNM,CID,CNM) VALUES(?,?,?,?,?)"
        For Each v As Object In {"T", 5, "T5", 0, DBNull.Value}
            c.Parameters.AddWithValue("@x", v)
        Next
        Assert.Equal(1, c.ExecuteNonQuery())
        Dim u = cnn.CreateCommand()
        u.CommandText = "UPDATE HIST SET QNM=@n WHERE QTP=@t AND QNM<>@n"
        u.Parameters.AddWithValue("@n", "T5b")
        u.Parameters.AddWithValue("@t", "T")
        Assert.Equal(1, u.ExecuteNonQuery())
        Dim d = cnn.CreateCommand()
        d.CommandText = "SELECT COUNT(*) FROM HIST2 WHERE DTM=?"
        d.Parameters.AddWithValue("@d", #3/5/2024 2:00:00 PM#)
        Assert.Equal(1L, CLng(d.ExecuteScalar()))
        cnn.Close()
    End Sub
End Class
