Imports System.IO
Imports OfficeOpenXml

''' <summary>
''' The rules the reports rest on: how a reference of a template is checked, how the hourly
''' values of a source tag become the value of a cell, and which history column gives a reaction
''' extent.
''' </summary>
<Collection("Program state")>
Public Class ReportRuleTests

    Public Sub New()
        TestApp.Start()
    End Sub

    Private Shared Function Check(ByVal Refer As String) As Integer
        Dim ErrNum As Integer = 0
        ReDim MessLine(0)
        CheckReference(Refer, "", ErrNum)
        Return ErrNum
    End Function

    <Fact>
    Public Sub CheckReference_CountsEachFaultyReference()
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "excelrules" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Dir)
        File.Copy(Path.Combine(TestApp.AppDir.TrimEnd("\"c), "TASK", "EXAMPLE.BDT"), Path.Combine(Dir, "EXAMPLE.BDT"), True)
        WRK.Path = Dir & "\" : WRK.JustName = "EXAMPLE" : WRK.Ext = ".BDT"
        Assert.True(Task_Load())
        Assert.Equal(0, Check("D:DPC"))
        Assert.Equal(0, Check("R:RPA:*:MF:S1"))
        ' An unknown type, an unknown function, and a history value without its variable.
        Assert.Equal(1, Check("X:RPA:*:MF:S1"))
        Assert.Contains("#X", MessLine(1))
        Assert.Equal(1, Check("R:NOSUCH:*:MF:S1"))
        Assert.Equal(1, Check("R:RPA:*:MF"))
        Assert.Contains(Msg(729, -1), String.Join(" ", MessLine))
        ' A task that is not there.
        Assert.Equal(1, Check("R:RPA:" & Dir & "\NOSUCH:MF:S1"))
        Directory.Delete(Dir, True)
    End Sub

    <Fact>
    Public Sub SourceValues_OfATagPairAreAggregatedPerDay()
        Using P As New ExcelPackage()
            Dim Ws As ExcelWorksheet = P.Workbook.Worksheets.Add("R")
            Ws.Cells("A1").Value = 1.0
            Dim Hours As String() = Enumerable.Range(1, 24).Select(Function(h) h.ToString).ToArray()
            Dim Agg = Function(FN As String, Tag As String, Vals As String(), Days As Integer) As String()
                          Dim Cell As New TypeRFR With {.FN = FN, .Times = 2, .Addr = Ws.Cells("A1")}
                          Return GetSrcValues2(Cell, Tag, Days, True, Vals)
                      End Function
            ' Daily average, sum per value and maximum, each times 2.
            Assert.Equal({"25"}, Agg("RDA", "F1|F2", Hours, 1))
            Assert.Equal({"25"}, Agg("RDS", "F1|F2", Hours, 1))
            Assert.Equal({"48"}, Agg("RDX", "F1|F2", Hours, 1))
            ' Two days, each day's mean times 2 summed: 12.5 * 2 + 36.5 * 2.
            Dim Two As String() = Enumerable.Range(1, 48).Select(Function(h) h.ToString).ToArray()
            Assert.Equal({"98"}, Agg("RPS", "F1|F2", Two, 2))
            ' A day without values gives "*"; a single tag keeps its values.
            Assert.Equal({"*"}, Agg("RDL", "F1|F2", New String(23) {}, 1))
            Assert.Same(Hours, Agg("RDA", "F1", Hours, 1))
            ' A target cell holding empty text takes "N".
            Ws.Cells("A1").Value = ""
            Assert.Equal({"N"}, Agg("RDA", "F1|F2", Hours, 1))
        End Using
    End Sub

    ' A reaction extent (type RE) of R1 at N2 in the task history has no measured value: the
    ' cell reads it from the reconciled column, whatever column it would read otherwise.
    <Fact>
    Public Sub RecValues_OfAReactionExtentAreTheReconciledOnes()
        SolverTask.Build(True)
        BDT.RNode.n = 1 : BDT.Reac.n = 1 : RedimPresRNodes(1, 1) : RedimPresReactions(1, 1)
        BDT.Reac.ID(1) = "R1" : BDT.RNode.Node(1) = 2 : BDT.RNode.NR(1) = 1 : BDT.RNode.Reac(1, 1) = 1
        Dim Dir As String = Path.Combine(Path.GetTempPath(), "rechist" & Guid.NewGuid.ToString("N")) & "/"
        Directory.CreateDirectory(Dir)
        WRK.Path = Dir : WRK.JustName = "RTASK"
        CloseHistory(True)
        Try
            Assert.True(IsHistCreated())
            For Each Sql As String In {"INSERT INTO HIST (QTP,QID,QNM,CID,CNM) VALUES ('RE',2,'N2',1,'R1')",
                                       "INSERT INTO HIST2 (IDX,DTM,CD,MTP,MVAL,RVAL) SELECT [COUNT]," & GetHistDateTimeStr(#3/5/2024 1:00:00 PM#) & ",60,'n',NULL,7.5 FROM HIST"}
                Assert.True(ExecuteDML(HDB.Ole, Sql))
            Next
            Assert.Equal({"7.5"}, GetRecValuesForVar("N2", "RE", "R1", "AVG", "MVAL", #3/5/2024#, 1, False, False, False))
        Finally
            CloseHistory(True)
            WRK.Path = "" : WRK.JustName = ""
            Directory.Delete(Dir, True)
        End Try
    End Sub

    ' A tag pair of which one tag has no readings in the source gives an empty list, as a single tag
    ' without readings does, and a pair of tags with readings gives a value for the day.
    <Fact>
    Public Sub SourceValues_OfATagPairWithoutReadingsAreAnEmptyList()
        ImportData.Start()
        Try
            Dim f As String = Path.Combine(WorkDir, "PLANT.ACCDB")
            MakeNarrowDb(f)
            DefineSource("MDB", "ACC1", f, Boxes:=NarrowBoxes()).Close()
            ReadSources("", "")
            Dim Idx As Integer = GetSourceIdx("ACC1")
            Dim Day As Date = BalEnd.Date
            Assert.Single(GetSrcValuesForTag(Idx, "FI-S1|FI-S2", "", False, Day, 1, False, False))
            Assert.Empty(GetSrcValuesForTag(Idx, "NOSUCH", "", False, Day, 1, False, False))
            Assert.Empty(GetSrcValuesForTag(Idx, "FI-S1|NOSUCH", "", False, Day, 1, False, False))
            Assert.Empty(GetSrcValuesForTag(Idx, "NOSUCH|FI-S1", "", False, Day, 1, False, False))
        Finally
            ImportData.Finish()
        End Try
    End Sub

End Class
