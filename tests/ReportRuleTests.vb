Imports System.IO
Imports OfficeOpenXml

''' <summary>
''' The rules the reports rest on: how a reference of a template is checked, and how the hourly
''' values of a source tag become the value of a cell.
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

End Class
