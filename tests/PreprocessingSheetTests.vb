Imports System.IO

''' <summary>The preprocessing sheet of System > Data.</summary>
Public Class PreprocessingSheetTests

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

End Class
