Imports System.IO

''' <summary>Data sources of each type: defined in the source screen, checked, their tags listed, values imported.</summary>
Public Class ImportTests
    Implements IDisposable

    Public Sub New()
        ImportData.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ImportData.Finish()
    End Sub

    ''' <summary>The source just defined: checked by the screen, its tags listed, and the task imported from it.</summary>
    Private Sub CheckListImport(ByVal frm As frmSrc, ByVal ID As String)
        Dim Log0 As Integer = LogText().Length
        frm.cmdCheck.PerformClick()
        frm.Close()
        Assert.Contains(Msg(1399, -1), LogText().Substring(Log0))
        ReadSources("", "")
        Dim Idx As Integer = GetSourceIdx(ID)
        Assert.True(Idx > 0, "sources " & src.n & " " & String.Join(",", If(src.ID, New String() {})) & " " & LogText())
        ReDim ImpTag(src.n)
        LoadTagList(Idx)
        Dim Listed As New List(Of String)
        For r As Integer = 0 To UBound(ImpTag(Idx).XTAG, 1)
            Listed.Add(ImpTag(Idx).XTAG(r, 0))
        Next r
        For Each t In Tags
            Assert.Contains(t, Listed)
        Next
        MakeTask(ID)
        Dim Mess As String = ""
        Assert.True(ImportTask(Mess), BDT.Strm.ImpRef(1) & " " & BDT.T.ImpRef(1) & " " & Mess & LogText())
        AssertImported()
    End Sub

    <Fact>
    Public Sub AccessSource()
        Dim f As String = Path.Combine(WorkDir, "PLANT.ACCDB")
        MakeNarrowDb(f)
        CheckListImport(DefineSource("MDB", "ACC1", f, Boxes:=NarrowBoxes()), "ACC1")
    End Sub

    <Fact>
    Public Sub ExcelSource()
        Dim f As String = Path.Combine(WorkDir, "PLANT.XLSX")
        MakeNarrowWorkbook(f)
        CheckListImport(DefineSource("XLS", "XLS1", f, Boxes:=NarrowBoxes()), "XLS1")
    End Sub
    <Fact>
    Public Sub TextSource()
        MakeNarrowText(Path.Combine(WorkDir, "TXT", "PLANT.CSV"))
        Dim Boxes = NarrowBoxes()
        Boxes(10) = "PLANT"
        CheckListImport(DefineSource("TXT", "TXT1", WorkDir & "\TXT\", Boxes:=Boxes), "TXT1")
    End Sub
    <Fact>
    Public Sub OpcHdaSource()
        MakeHistorian("HDA.PLANT")
        CheckListImport(DefineSource("OPC", "OPC1", "localhost", Srv:="HDA.PLANT"), "OPC1")
    End Sub
    <Fact>
    Public Sub PiSource()
        MakeHistorian("PISRV")
        Dim Boxes As New Dictionary(Of Integer, String) From {{10, "PI"}, {11, "TAG"}, {12, "TIME"}, {13, "VALUE"}}
        CheckListImport(DefineSource("PIS", "PI1", "", Srv:="PISRV", Boxes:=Boxes), "PI1")
    End Sub

    <Fact>
    Public Sub PhdSource()
        MakeHistorian("PHDHOST")
        CheckListImport(DefineSource("PHD", "PHD1", "", Srv:="PHDHOST"), "PHD1")
    End Sub
    <Fact>
    Public Sub SqlServerSource()
        MakeNarrowDb(Path.Combine(StandIns.ServerStandIn.DataFolder, "SQLSRV.DB"))
        CheckListImport(DefineSource("SQL", "SQL1", "PLANT", "reader", "SQLSRV", "secret", NarrowBoxes()), "SQL1")
    End Sub
    ''' <summary>The IN server's layout is the one the source screen proposes (MVALUES, TAGNAME, DATUM, CASKONV, MUNITS).</summary>
    <Fact>
    Public Sub InServerSource()
        MakeNarrowDb(Path.Combine(StandIns.ServerStandIn.DataFolder, "INSQL.DB"), {"MVALUES", "DATUM", "TAGNAME", "CASKONV", "MUNITS", "TAGNAME", "TPCOD"}, "STSREF")
        CheckListImport(DefineSource("INS", "INS1", "Runtime", "reader", "INSQL", "secret"), "INS1")
    End Sub
    ''' <summary>Oracle: the connection is "host/service", the server box is the owner of the tables.</summary>
    <Fact>
    Public Sub OracleSource()
        MakeNarrowDb(Path.Combine(StandIns.ServerStandIn.DataFolder, "ORAHOST.DB"))
        CheckListImport(DefineSource("ORA", "ORA1", "orahost/PLANT", "reader", "OWNER", "secret", NarrowBoxes()), "ORA1")
    End Sub
    ''' <summary>MySQL: the database named in the connection box holds the tables.</summary>
    <Fact>
    Public Sub MySqlSource()
        MakeNarrowDb(Path.Combine(StandIns.ServerStandIn.DataFolder, "PLANTDB.DB"))
        CheckListImport(DefineSource("MSQL", "MYS1", "PLANTDB", "reader", "myhost", "secret", NarrowBoxes()), "MYS1")
    End Sub
    <Fact>
    Public Sub DbaseSource()
        MakeNarrowDbf(Path.Combine(WorkDir, "DBF"))
        CheckListImport(DefineSource("DBF", "DBF1", WorkDir & "\DBF\", Boxes:=NarrowBoxes()), "DBF1")
    End Sub
    <Fact>
    Public Sub IP21Source()
        MakeHistoryDb(Path.Combine(StandIns.ServerStandIn.DataFolder, "IP21HOST.DB"))
        CheckListImport(DefineSource("IP21", "IP1", "", Srv:="IP21HOST", Psw:="secret"), "IP1")
    End Sub
    <Fact>
    Public Sub OvationSource()
        MakeHistoryDb(Path.Combine(StandIns.ServerStandIn.DataFolder, "OPHDS.DB"))
        CheckListImport(DefineSource("OPH", "OPH1", "OPHDS", "reader", "plant", "secret"), "OPH1")
    End Sub
End Class
