Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' User equations left with Cancel and "Discard the changes?" Yes, on a task opened as Task > Open
''' shows it: the main window, activated again as the window manager does when the dialog goes,
''' still shows the schema.
''' </summary>
Public Class DiscardedEquationsTests

    <Fact>
    Public Sub DiscardedUserEquationsLeaveTheSchemaDrawn()
        EditorTask.LoadExample()
        Dim W As frmGUI = MainWindow()
        W.ShowLoadedTask()
        OnDialog(Of frmUDE)(Sub(F)
                                F.cmdAdd.PerformClick()
                                F.txtCode.Text = "[S<S1>]"
                                F.cmdAdd.PerformClick()
                                AnswerMessage(DialogResult.Yes)
                                F.cmdCancel.PerformClick()
                            End Sub)
        W.AccessoriesUE_Click(1)
        GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(W, {EventArgs.Empty})
        Assert.Equal(0, BDT.UDE.n)
        Dim Bm As Bitmap = CType(W.BackgroundImage, Bitmap)
        Dim Colours As New HashSet(Of Integer)
        For X As Integer = 0 To Bm.Width - 1 Step 4
            For Y As Integer = 0 To Bm.Height - 1 Step 4
                Colours.Add(Bm.GetPixel(X, Y).ToArgb())
            Next
        Next
        Assert.True(Colours.Count > 1, "the main window's picture is blank")
    End Sub

End Class
