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
End Class
