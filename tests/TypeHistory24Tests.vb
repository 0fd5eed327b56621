Imports System.Windows.Forms

''' <summary>
''' Task > history > type history (frmHistTp) with an SQL Server history; the SQL source, its history tables and the
''' dialog answerer are HistoryTests' own (its private members, reached by reflection).
''' </summary>
Public Class TypeHistory24Tests

    ''' <summary>
    ''' The empty SQL Server history SQLHIST (with RECONHIST2, where the model's values go); ImportData's task, its
    ''' flows 1 = 1 + 1 measured within 0.5 (a gross error), saved and open. "&lt;Insert model ?&gt;" opens it, moves its
    ''' storage to SQLHIST, solves it and opens the gross-error elimination; after Close the model is listed, and the
    ''' history tables hold it.
    ''' </summary>
    <Fact>
    Public Sub InsertedModelIsListedAndStoredInTheSqlHistory()
        Const BF As Reflection.BindingFlags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Static
        Using H As New HistoryTests
            GetType(HistoryTests).GetMethod("DefineSqlSource", BF).Invoke(H, {GetType(HistoryTests).GetField("SqlHistory", BF).GetValue(Nothing) &
                "CREATE TABLE RECONHIST2 (IDX integer, DTM datetime, CD integer, QUT text, MTP text, MTAG text, MVAL double, RVAL double, MERR double);"})
            Dim Dialogs As Object = GetType(HistoryTests).GetField("Dialogs", BF).GetValue(H)
            My.Computer.FileSystem.CopyDirectory(TestApp.AppDir & "DATA", WorkDir & "\DATA", True)
            MakeTask("SQLHIST")
            For s As Integer = 1 To 3 : BDT.Strm.MErr(s) = 0.5 : Next
            BDT.BalTime2 = GetAppDateTimeShort(BalEnd)
            Task_Save()
            Dim Models As List(Of String) = Nothing
            Dialogs.OnForm = New Action(Of Form)(
                Sub(Frm As Form)
                    If TypeOf Frm Is frmSelec Then
                        DirectCast(Frm, frmSelec).lvwTag0.Items.Cast(Of ListViewItem).First(Function(x) x.Text = "SQLHIST").Selected = True
                        DirectCast(Frm, frmSelec).TakeItem()
                    ElseIf TypeOf Frm Is frmHistTp Then
                        If Not CBool(GetType(Form).GetField("shown_raised", BF).GetValue(Frm)) Then Exit Sub
                        Dim T = DirectCast(Frm, frmHistTp)
                        T.cboTask.SelectedIndex = 0
                        Models = T.cboTask.Items.Cast(Of Object).Select(Function(x) T.cboTask.GetItemText(x).Trim()).ToList
                        T.cmdClose.PerformClick()
                    ElseIf TypeOf Frm Is frmElim Then
                        DirectCast(Frm, frmElim).cmdClose.PerformClick()
                    ElseIf Frm.AcceptButton IsNot Nothing Then
                        CType(Frm.AcceptButton, Button).PerformClick() ' the file dialog, its file named
                    Else
                        Frm.Close() ' the results
                    End If
                End Sub)
            Dim F As frmGUI = TestApp.MainWindow()
            F.SetAllMenus()
            F.mnuTaskHistory6.PerformClick()
            Assert.DoesNotContain(CType(Dialogs.Texts, List(Of String)), Function(x) x.StartsWith("EXCEPTION"))
            Assert.Contains(Models, Function(x) x.StartsWith("IMPTASK "))
            Using c As New Microsoft.Data.Sqlite.SqliteConnection("Data Source=" & IO.Path.Combine(StandIns.ServerStandIn.DataFolder, "HISTSRV.DB") & ";Pooling=False")
                c.Open()
                For Each Table In {"RECONHIST1", "RECONHIST", "RECONHIST5"}
                    Using cmd = c.CreateCommand()
                        cmd.CommandText = "SELECT COUNT(*) FROM " & Table
                        Assert.True(CLng(cmd.ExecuteScalar()) > 0, Table)
                    End Using
                Next
            End Using
        End Using
    End Sub

End Class
