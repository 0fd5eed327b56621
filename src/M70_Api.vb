Namespace Torlafen.Net
Module M70_Api

    ''' <summary>
    ''' Blocks until the user closes Notepad. A start failure is thrown to the caller.
    ''' </summary>
    Public Sub OpenAndCheckNotepad(ByVal strFileName As String)
        'exception handling is the duty of the caller!

        Dim notepadPath As String = System.Environment.SystemDirectory + "\\notepad.exe"
        Using objProcess As Process = System.Diagnostics.Process.Start(notepadPath, strFileName)
            objProcess.WaitForExit() 'wait until user has finished editing
        End Using

    End Sub

    ''' <summary>
    ''' Blocks the calling thread until the program exits. Any failure only shows a message, so the
    ''' caller cannot tell it happened.
    ''' </summary>
    Public Sub ShellAndWait(ByVal ProcessPath As String)

        Try
            Dim p As New Process
            p.StartInfo.FileName = ProcessPath
            p.StartInfo.WindowStyle = ProcessWindowStyle.Normal
            p.Start()
            p.WaitForExit() 'Waits here for the process to exit.
            p.Close()
        Catch
            MessageBox.Show("Could not start process " & ProcessPath, "Error")

        End Try

    End Sub

    Public Sub TestWin()

        MsgBox("win64")
    End Sub

End Module
End Namespace
