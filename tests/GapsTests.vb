Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Leftover gaps: the median that [AVG(...)] takes of an even number of readings and the Help
''' button of an editor that gets no help topic; readings that are not numbers.
''' </summary>
Public Class GapsTests

    ''' <summary>A folder of this test process, removed by the test that makes it.</summary>
    Private ReadOnly Dir As String = Path.Combine(Path.GetTempPath(), "gapstests-" & Process.GetCurrentProcess().Id)

    Public Sub New()
        TestApp.Start()
    End Sub

    ' Two readings (10 and 20) give their mean; with "\" binding looser than "*" the count 2
    ' passed as odd and the median was the upper reading.
    <Fact>
    Public Sub AverageOfTwoReadingsIsTheirMedian()
        InitReconVariables()
        BDT.Strm.n = 2 : RedimPresStrms(2)
        BDT.Strm.ID(1) = "S1" : BDT.Strm.InV(1) = 10 : BDT.Strm.MErr(1) = 1
        BDT.Strm.ID(2) = "S2" : BDT.Strm.InV(2) = 20 : BDT.Strm.MErr(2) = 1
        Dim ErrNum As Integer
        Assert.Equal(15.0, Val(PutValues("[AVG([S<1>];[S<2>])]", False, False, True, ErrNum)))
    End Sub

    ' The stream editor sets no help topic; its Help button ends where the program's help
    ' ends without a help file, instead of failing on the missing topic.
    <Fact>
    Public Sub HelpOfTheStreamEditorWithoutTopic()
        Directory.CreateDirectory(Dir)
        Try
            File.Copy(TestApp.AppDir & "TASK/EXAMPLE.BDT", Path.Combine(Dir, "EXAMPLE.BDT"), True)
            WRK.Path = Dir & "\" : WRK.JustName = "EXAMPLE" : WRK.Ext = ".BDT"
            Assert.True(Task_Load())
            Dim Failure As Exception = Nothing
            OnDialog(Of frmStrm)(Sub(F)
                                     Try
                                         F.cmdHelp.PerformClick()
                                     Catch ex As Exception
                                         Failure = ex
                                     End Try
                                     F.cmdCancel.PerformClick()
                                 End Sub)
            SEL.SelID = "S3" : WorkMode.wMode = 3
            MainWindow().ItemParams("S", 3)
            Assert.Null(Failure)
        Finally
            WorkMode.wMode = 0
            Directory.Delete(Dir, True)
        End Try
    End Sub

    ' A tag's readings are averaged as the rows of a source are imported (GetAgrValue): a
    ' reading that is not a number ("Bad") is left out, not counted as 0.
    <Fact>
    Public Sub AverageOfReadingsSkipsTextThatIsNoNumber()
        Dim OK As Boolean
        Assert.Equal("15", GetAgrValue(0, "AVG", False, {"10", "Bad", "20"}, OK))
        Assert.True(OK)
    End Sub

End Class
