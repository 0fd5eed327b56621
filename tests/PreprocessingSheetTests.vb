Imports System.IO

''' <summary>The preprocessing sheet of System > Data.</summary>
Public Class PreprocessingSheetTests

    ''' <summary>
    ''' T1 = 20 preprocessed by UE1 = [T&lt;T1&gt;]+5: System > Data > E shows 25 on its sheet and leaves T1 at 20. With both
    ''' components of S1 and S2 preprocessed too, the sheet lists each of them.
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
        Using New DialogAnswerer()
            MainWindow().mnuSystemData5.PerformClick()
        End Using
        Using P As New OfficeOpenXml.ExcelPackage(New FileInfo(Path.Combine(G_Exc.PathXLS, G_Exc.JustNameXLS & ".XLSX")))
            Assert.Contains("25", P.Workbook.Worksheets(1).Cells.Select(Function(C) C.Text))
        End Using
        Assert.Equal(20.0, BDT.T.InV(1))
        ' Both components of S1 and S2 preprocessed by UE1 too, four columns for two components: the sheet lists each.
        For Each S As Integer In {1, 2}
            OnDialog(Of frmStrm)(Sub(F)
                                     PickInSelec("UE1", "UE1")
                                     ClickCell(F.grdConc, 0, 5)
                                     ClickCell(F.grdConc, 1, 5)
                                     F.cmdOK.PerformClick()
                                 End Sub)
            SEL.SelID = "S" & S : WorkMode.wMode = 3
            MainWindow().ItemParams("S", S)
        Next
        Using New DialogAnswerer()
            MainWindow().mnuSystemData5.PerformClick()
        End Using
        Using P As New OfficeOpenXml.ExcelPackage(New FileInfo(Path.Combine(G_Exc.PathXLS, G_Exc.JustNameXLS & ".XLSX")))
            Dim Cells = P.Workbook.Worksheets(1).Cells.Select(Function(C) C.Text).ToList
            For Each Label As String In {"H2O<S1>", "ETOH<S1>", "H2O<S2>", "ETOH<S2>"}
                Assert.Contains(Label, Cells)
            Next
        End Using
    End Sub

End Class
