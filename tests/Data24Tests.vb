Imports System.IO

''' <summary>The preprocessing sheet of System > Data, and a text source whose rows come newest first.</summary>
Public Class Data24Tests

    ''' <summary>
    ''' T1 = 20 preprocessed by UE1 = [T&lt;T1&gt;]+5: System > Data > E shows 25 on its sheet and leaves T1 at 20.
    ''' </summary>
    <Fact>
    Public Sub PreprocessingSheetLeavesTheTaskAsItWas()
        LoadExample()
        OnDialog(Of frmList)(Sub(F)
                                 F.cmdAdd.PerformClick()
                                 TypeInto(F.grdVar, 0, 3, "20")
                                 F.cmdOK.PerformClick()
                             End Sub)
        Assert.True(DefAuxiliaries("T"))
        OnDialog(Of frmUDE)(Sub(F)
                                F.cmdAdd.PerformClick()
                                F.txtCode.Text = "[T<T1>]+5"
                                F.cmdOK.PerformClick()
                            End Sub)
        MainWindow().AccessoriesUE_Click(0)
        OnDialog(Of frmList)(Sub(F)
                                 PickInSelec("UE1")
                                 ClickCell(F.grdVar, 0, 5)
                                 F.cmdOK.PerformClick()
                             End Sub)
        Assert.True(DefAuxiliaries("T"))
        Using New WiqDialogs()
            MainWindow().mnuSystemData5.PerformClick()
        End Using
        Using P As New OfficeOpenXml.ExcelPackage(New FileInfo(Path.Combine(G_Exc.PathXLS, G_Exc.JustNameXLS & ".XLSX")))
            Assert.Contains("25", P.Workbook.Worksheets(1).Cells.Select(Function(C) C.Text))
        End Using
        Assert.Equal(20.0, BDT.T.InV(1))
    End Sub

    ''' <summary>
    ''' The text source of the readings newest first, with a reading after the hour on top: the import takes the hour's
    ''' averages, and /A=PUMP without /aV the last reading of the hour (09:30), as from the file in time order.
    ''' </summary>
    <Fact>
    Public Sub NewestFirstTextSourceGivesTheAveragesAndTheLastReading()
        ImportData.Start()
        Dim List As String = TestApp.AppDir & "CONF/DSOURCES.ACCDB", Kept As String = Path.Combine(WorkDir, "DSOURCES.PUMP")
        File.Copy(List, Kept, True)
        Try
            PathTo.Conf = TestApp.AppDir & "CONF\"
            Dim Cnn = GetOleDbConnection("MDB", PathTo.Conf & "DSOURCES.ACCDB", "", "", "")
            ExecuteDML(Cnn, "DELETE FROM SOURCES", False) : ExecuteDML(Cnn, "DELETE FROM TARGETS", False) : Cnn.Close()
            Dim Txt As String = Path.Combine(WorkDir, "TXT", "PLANT.CSV")
            MakeNarrowText(Txt)
            Dim L As String() = File.ReadAllLines(Txt)
            File.WriteAllLines(Txt, {L(0), GetAppDateTime(BalEnd.AddMinutes(30), False) & ";" & Tags(0) & ";500"}.Concat(L.Skip(1).Reverse()))
            Dim Boxes = NarrowBoxes()
            Boxes(10) = "PLANT"
            DefineSource("TXT", "TXT1", WorkDir & "\TXT\", Boxes:=Boxes).Close()
            MakeTask("TXT1")
            Assert.True(ImportTask(""), LogText())
            AssertImported()
            Dim Res As String = Path.Combine(WorkDir, "RESULTS.ACCDB")
            MakeNarrowDb(Res, {"RESULTS", "D", "TAG", "V", "TAGS", "TAG", "UNIT"})
            DefineSource("MDB", "TRG1", Res, Boxes:=New Dictionary(Of Integer, String) From {{10, "RESULTS"}, {11, "TAG"}, {12, "D"}, {13, "V"}}).Close()
            DefineTarget("TRG1", "RESULTS", "R")
            CloseSources() : CloseTargets()
            Dim Map As String = Path.Combine(WorkDir, "pump.map")
            File.WriteAllLines(Map, {Tags(0) & ";P-" & Tags(0)})
            TSK.LicensedTo = "Test"
            G_CommandLineOrig = "/A=PUMP /d1=" & GetAppDateTimeShort(BalEnd.AddHours(-1)) & " /tS=60 /sN=txt1 /tN=trg1 /fN=\\" & Map.TrimStart("/"c).Replace("/", "\")
            G_CommandLine = UpdateCommand(G_CommandLineOrig)
            Dim Flags As Reflection.BindingFlags = Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public
            GetType(frmGUI).Assembly.GetType("My.MyApplication").GetMethod("RunCommandLine", Flags).Invoke(Nothing, Nothing)
            Assert.Equal(Readings(0)(1), TargetValue(Res, "P-" & Tags(0), BalEnd), 6)
        Finally
            CloseSources() : CloseTargets()
            File.Copy(Kept, List, True)
            ImportData.Finish()
        End Try
    End Sub

End Class
