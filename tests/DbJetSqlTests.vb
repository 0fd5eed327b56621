Imports System.Data
Imports System.Data.OleDb
Imports System.IO

''' <summary>
''' The Access stand-in (stubs/OleDb.vb): each Jet SQL construct the program sends, translated and run on an
''' .ACCDB file, read back typed as Jet types it; the parameter, command builder and error rules the history rests on.
''' </summary>
Public Class DbJetSqlTests
    Implements IDisposable

    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "dbjet" & Guid.NewGuid.ToString("N"))
    Private ReadOnly Cnn As OleDbConnection

    Public Sub New()
        Directory.CreateDirectory(Dir)
        Dim file As String = Path.Combine(Dir, "T.ACCDB")
        Call New ADOX.Catalog().Create("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & file)
        Cnn = New OleDbConnection("Provider=Microsoft.ACE.OLEDB.16.0;Data Source=" & file)
        Cnn.Open()
        Exec("CREATE TABLE HIST ([COUNT] COUNTER,QTP   text(4) NOT NULL,QID   short NOT NULL,QNM   text(16),CID   short NOT NULL,CNM   text(16) )")
        Exec("CREATE UNIQUE INDEX LINE_ID ON HIST (QTP,QID,CID) WITH DISALLOW NULL ")
        Exec("CREATE TABLE HIST2 (IDX  short NOT NULL,DTM  date NOT NULL,CD   short NOT NULL,QUT  text(16),MTP  text(1),MTAG text(64),MVAL double,RVAL double,MERR double )")
        Exec("CREATE UNIQUE INDEX LINE_ID ON HIST2 (IDX,DTM,CD) WITH DISALLOW NULL ")
        Exec("INSERT INTO HIST (QTP,QID,QNM,CID,CNM) VALUES('MF',1,'S1',0,'' )")
        For h As Integer = 13 To 15
            Exec("INSERT INTO HIST2 (IDX,DTM,CD,QUT,MTP,MTAG,MVAL,RVAL,MERR) VALUES(1,#3/5/24 " & h & ":00:00#,60,'t/h','M','FI01'," & h & ".5," & h & ".25, .5)")
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Cnn.Dispose()
        Try
            Directory.Delete(Dir, True)
        Catch
        End Try
    End Sub

    Private Function Exec(sql As String) As Integer
        Return New OleDbCommand(sql, Cnn).ExecuteNonQuery()
    End Function

    Private Function Table(sql As String) As DataTable
        Dim ds As New DataSet
        Call New OleDbDataAdapter(New OleDbCommand(sql, Cnn)).Fill(ds)
        Return ds.Tables(0)
    End Function

    <Fact>
    Public Sub DateLiteralsTopAndAliasesRunAsJetReadsThem()
        ' #m/d/yy# with a two-digit year, bare COUNT column, TOP with ORDER BY, the joins the history SQL makes
        Dim t = Table("SELECT TOP 1 H2.DTM,H2.MVAL FROM HIST2 H2, HIST H WHERE H2.CD=60 AND H2.DTM<=#3/5/24 14:30:00# AND H2.IDX=H.COUNT AND H.QTP='mf' ORDER BY H2.DTM DESC ")
        Assert.Equal(1, t.Rows.Count)
        Assert.Equal(GetType(Date), t.Columns(0).DataType)
        Assert.Equal(#3/5/2024 2:00:00 PM#, t.Rows(0)(0))
        Assert.Equal(14.5, t.Rows(0)(1))
        Assert.Equal(2, Exec("UPDATE HIST2 H2 SET RVAL=RVAL-1 WHERE H2.CD=60 AND H2.DTM>=#2024-03-05 14:00# AND H2.IDX IN (SELECT TOP 1 COUNT FROM HIST WHERE QTP='MF')"))
        Assert.Equal(1, Exec("DELETE FROM HIST2 H2 WHERE H2.DTM=#3/5/2024 13:00:00# AND H2.CD=60 "))
        Assert.Equal(2L, CLng(New OleDbCommand("SELECT COUNT(*) FROM HIST2", Cnn).ExecuteScalar()))
    End Sub

    <Fact>
    Public Sub UnionOfTopSelectsKeepsEachItsOwnOrder()
        Exec("CREATE TABLE TANK2 (ID     text(10) NOT NULL,XVAL   double   NOT NULL,YVAL   double   NOT NULL,CONSTRAINT CONSTRAINT_2 PRIMARY KEY (ID,XVAL) )")
        For x As Integer = 1 To 6
            Exec("INSERT INTO TANK2 VALUES ('T1'," & x & "," & 10 * x & ")")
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
        Assert.Equal(3.5, CDbl(New OleDbCommand("SELECT CDbl('3,5')", Cnn).ExecuteScalar()))
    End Sub

    <Fact>
    Public Sub DdlIndexNamesPerTableAndColumnChanges()
        ' LINE_ID stands on HIST and HIST2 already; ADD, ALTER (the size the schema reports) and DROP COLUMN
        Exec("ALTER TABLE [HIST2] ADD COLUMN [NOTE] TEXT(5) ")
        Exec("ALTER TABLE [HIST2] ALTER COLUMN [NOTE] TEXT(40)")
        Dim cols = Cnn.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "HIST2", "NOTE"})
        Assert.Equal(40L, CLng(cols.Rows(0)("CHARACTER_MAXIMUM_LENGTH")))
        Assert.Equal(CInt(OleDbType.WChar), CInt(cols.Rows(0)(11)))
        Exec("ALTER TABLE [HIST2] DROP COLUMN [NOTE] ")
        Assert.Equal(0, Cnn.GetOleDbSchemaTable(OleDbSchemaGuid.Columns, New Object() {Nothing, Nothing, "HIST2", "NOTE"}).Rows.Count)
        Assert.Equal(1, Cnn.GetSchema("Tables", New String() {Nothing, Nothing, "hist2", Nothing}).Rows.Count)
        ' text compares without case, as in Jet, also for the unique index
        Dim ex = Assert.Throws(Of OleDbException)(Sub() Exec("INSERT INTO HIST (QTP,QID,QNM,CID,CNM) VALUES('mf',1,'x',0,'')"))
        Assert.Equal(-2147217873, ex.ErrorCode)
        Assert.Equal(-2147217900, Assert.Throws(Of OleDbException)(Sub() Exec("SELEC * FROM HIST")).ErrorCode)
    End Sub

    <Fact>
    Public Sub ParametersBindByPositionAndNamesRepeat()
        Dim c As New OleDbCommand("INSERT INTO HIST (QTP,QID,QNM,CID,CNM) VALUES(?,?,?,?,?)", Cnn)
        c.Parameters.Add("@a", OleDbType.VarChar, 4).Value = "T"
        c.Parameters.Add("@b", OleDbType.SmallInt).Value = 5
        c.Parameters.Add("@c", OleDbType.VarChar, 16).Value = "T5"
        c.Parameters.Add("@d", OleDbType.SmallInt).Value = 0
        c.Parameters.Add("@e", OleDbType.VarChar, 16).Value = DBNull.Value
        Assert.Equal(1, c.ExecuteNonQuery())
        Dim u As New OleDbCommand("UPDATE HIST SET QNM=@n WHERE QTP=@t AND QNM<>@n", Cnn)
        u.Parameters.AddWithValue("@n", "T5b")
        u.Parameters.AddWithValue("@t", "T")
        Assert.Equal(1, u.ExecuteNonQuery())
        Dim d As New OleDbCommand("SELECT COUNT(*) FROM HIST2 WHERE DTM=?", Cnn)
        d.Parameters.Add("@d", OleDbType.Date).Value = #3/5/2024 2:00:00 PM#
        Assert.Equal(1L, CLng(d.ExecuteScalar()))
    End Sub

    <Fact>
    Public Sub CommandBuilderUpdatesThroughTheUniqueIndex()
        ' HIST2 has no primary key: Jet reports the LINE_ID columns as the key, as SaveHistRecEnBlock needs
        Dim da As New OleDbDataAdapter()
        da.SelectCommand = New OleDbCommand("select * from HIST2 where DTM=#3/5/24 15:00:00# AND CD=60 ", Cnn)
        Dim ds As New DataSet()
        da.Fill(ds)
        Dim rows = ds.Tables(0).Select("IDX=1 AND DTM=#3/5/24 15:00:00# AND CD=60 ")
        rows(0)("MVAL") = 99.5
        rows(0)("MERR") = DBNull.Value
        Dim nr = ds.Tables(0).NewRow
        nr("IDX") = 2 : nr("DTM") = #3/5/2024 3:00:00 PM# : nr("CD") = 60 : nr("MVAL") = 1.25
        ds.Tables(0).Rows.Add(nr)
        Dim cb As New OleDbCommandBuilder(da)
        da.UpdateCommand = cb.GetUpdateCommand()
        Assert.Equal(2, da.Update(ds))
        Dim t = Table("SELECT IDX,MVAL,MERR FROM HIST2 WHERE DTM=#3/5/24 15:00:00# ORDER BY IDX")
        Assert.Equal(99.5, t.Rows(0)("MVAL"))
        Assert.True(IsDBNull(t.Rows(0)("MERR")))
        Assert.Equal(1.25, t.Rows(1)("MVAL"))
    End Sub

    <Fact>
    Public Sub MissingOrForeignFilesAreNotOpened()
        Assert.Throws(Of OleDbException)(Sub() Call New OleDbConnection("Provider=Microsoft.ACE.OLEDB.16.0;Data Source=" & Path.Combine(Dir, "NONE.ACCDB")).Open())
        File.WriteAllText(Path.Combine(Dir, "TEXT.ACCDB"), "not a database file, not at all")
        Assert.Throws(Of OleDbException)(Sub() Call New OleDbConnection("Provider=Microsoft.ACE.OLEDB.16.0;Data Source=" & Path.Combine(Dir, "TEXT.ACCDB")).Open())
        Assert.False(New OleDbConnection("Provider=Microsoft.ACE.OLEDB.16.0;Data Source=x.xlsx;Extended Properties=""Excel 12.0 Xml""").IsAccessFile)
    End Sub
End Class
