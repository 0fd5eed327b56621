Imports System.IO
Imports System.Windows.Forms
Imports OfficeOpenXml

''' <summary>
''' The exchanger's heat transfer coefficient with the task's unit for it (Options > Units) other than the basic one.
''' </summary>
Public Class HtcUnitTests

    ''' <summary>
    ''' The example reconciled (Solver > Reconcile) with E1's heat balance, its coefficient then in the basic unit
    ''' J/S/M^2/K; the unit set to KJ/S/M^2/K in Options > Units and the task reconciled again: Solver > reports >
    ''' results to Excel lists E1's coefficient on the HTC sheet in the unit it names there, KJ/S/M^2/K (the history
    ''' takes the same unit and value).
    ''' </summary>
    <Fact>
    Public Sub ExcelResultsGiveTheCoefficientInTheUnitTheyName()
        HistoryTests.SolveExampleWithItsExchanger(0)
        SolveFromMenu(True)
        Dim Basic As Double = BDT.Exch.HTC(1)
        SolveAgainInKJ()
        Using D As New DialogAnswerer
            D.OnForm = Sub(Frm As Form) Frm.Close()
            MainWindow().mnuSolverReport0.PerformClick()
        End Using
        Using P As New ExcelPackage(New FileInfo(Path.Combine(G_Exc.PathXLS, G_Exc.JustNameXLS & ".XLSX")))
            Dim Ws As ExcelWorksheet = P.Workbook.Worksheets("HTC")
            Dim R As Integer = Enumerable.Range(1, Ws.Dimension.End.Row).First(Function(x) Ws.Cells(x, 1).Text = "E1")
            Assert.Equal("[KJ/S/M^2/K]", Ws.Cells(R, 8).Text)
            Assert.Equal(Basic / 1000, CDbl(Ws.Cells(R, 6).Value), 4)
        End Using
    End Sub

    ''' <summary>Options > Units: the heat transfer coefficient in KJ/S/M^2/K, kept (Yes); then Solver > Reconcile again.</summary>
    Friend Shared Sub SolveAgainInKJ()
        OnDialog(Of frmUnits)(Sub(F)
                                  F.cboHTC.SelectedItem = "KJ/S/M^2/K"
                                  AnswerMessage(DialogResult.Yes)
                                  F.cmdOK.PerformClick()
                              End Sub)
        MainWindow().mnuOptions4.PerformClick()
        Assert.True(BDT_Solv.Solved, SolveFromMenu(True))
    End Sub

End Class
