' Wraps Windows Forms calls for quitting, message pumping, cursor changes, startup setup, the
' product name and the executable's folder. The two progress routines format a position and a
' count as "position/count"; one sends it to a field on frmImp2, the other adds it to a status
' message. StoreCursor and RestoreCursor share G_OldCursor, so a restore brings back whatever the
' latest store saw. OnDisk walks a path one segment at a time to recover each name's on-disk
' spelling.
Namespace Torlafen.Net

    Module M07_Common3

        ' ============================================================
        ' M07_Common3  -  Common routines
        ' ============================================================

        Public G_OldCursor As System.Windows.Forms.Cursor

        ''' <summary>
        ''' The End statement stops the process at once, so forms get no closing events.
        ''' </summary>
        Sub App_End()
            End
        End Sub

        Sub Imp2_ProgressBar(ByVal Position As Integer, ByVal Count As Integer)
            Dim Msgbar As String
            ' For example, Position 3 and Count 10 give "3/10"; nothing checks that Position stays
            ' within Count.
            Msgbar = Position.ToString + "/" + Count.ToString
            frmImp2.test.Variable = Msgbar
        End Sub

        Sub GUI_ProgressBar(ByVal Frm As System.Windows.Forms.Form, ByVal Position As Integer, ByVal Count As Integer)
            ' Frm is only tested for Nothing; the text goes to GUI_MessBar whichever form is
            ' passed.
            If IsNothing(Frm) Then Exit Sub

            Dim Msgbar As String
            Msgbar = Position.ToString + "/" + Count.ToString
            GUI_MessBar(Msg(311, -1) + " " + GetBalInterval2(BDT.BalTime2) + " ... " + Msgbar, 4)
        End Sub

        Sub APP_DoEvents()
            ' Pending window messages run here, so progress repaints during long loops, but user
            ' clicks can also re-enter the program.
            System.Windows.Forms.Application.DoEvents()
        End Sub

        Sub StoreCursor()
            ' Only one cursor is kept; a second store before a restore overwrites the first.
            G_OldCursor = System.Windows.Forms.Cursor.Current
        End Sub

        Sub RestoreCursor()
            System.Windows.Forms.Cursor.Current = G_OldCursor
        End Sub

        Sub CursorWait2Current()
            System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        End Sub

        Sub CursorDefault2Current()
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Sub

        Sub CursorCross2Current()
            System.Windows.Forms.Cursor.Current = Cursors.Cross
        End Sub

        Sub CursorSizeAll2Current()
            System.Windows.Forms.Cursor.Current = Cursors.SizeAll
        End Sub
        Sub CursorSizeNWSE2Current()
            System.Windows.Forms.Cursor.Current = Cursors.SizeNWSE
        End Sub

        Sub CursorArrow2Current()
            System.Windows.Forms.Cursor.Current = Cursors.Arrow
        End Sub

        Sub CursorHelp2Current()
            System.Windows.Forms.Cursor.Current = Cursors.Help
        End Sub

        ''' <summary>
        ''' The program's folder: where its own executable lies (the same as the startup path
        ''' when it runs by itself; a host that loads it, such as a test runner, starts elsewhere).
        ''' </summary>
        Function App_StartupPath() As String
            Return System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        End Function

        ''' <summary>
        ''' The file or folder as it is spelled on disk. UpdateCommand and CommandParser upper-case the
        ''' command line, which a file system that tells case apart does not find.
        ''' </summary>
        Public Function OnDisk(ByVal ThePath As String) As String
            ' An existing path is returned untouched, so the directory scan runs only on a miss.
            If IO.File.Exists(ThePath) OrElse IO.Directory.Exists(ThePath) Then Return ThePath
            ' A leading slash keeps the result rooted; otherwise the walk starts from the current
            ' directory.
            Dim Found As String = If(ThePath.StartsWith("\") OrElse ThePath.StartsWith("/"), "/", "")
            For Each Part As String In ThePath.Replace("\", "/").Split("/"c)
                ' Doubled or trailing slashes leave empty segments, which are skipped.
                If Part = "" Then Continue For
                Dim Dir As String = If(Found = "", ".", Found)
                Dim Match As String = Nothing
                If IO.Directory.Exists(Dir) Then
                    ' If two entries differ only in case, whichever GetFileSystemEntries lists
                    ' first wins.
                    Match = IO.Directory.GetFileSystemEntries(Dir).Select(Function(E) IO.Path.GetFileName(E)).FirstOrDefault(Function(N) String.Equals(N, Part, StringComparison.OrdinalIgnoreCase))
                End If
                ' An unmatched segment keeps its given spelling; for example, "/HOME/USER/A.TXT"
                ' becomes "/home/user/a.txt" when those names exist.
                Found = IO.Path.Combine(Found, If(Match, Part))
            Next
            Return Found
        End Function

        Function App_ProductName() As String
            Return System.Windows.Forms.Application.ProductName
        End Function


        Sub App_EnableVisualStyles()
            System.Windows.Forms.Application.EnableVisualStyles()
        End Sub

        Sub App_SetCompatibleTextRenderingDefault()
            ' This must run before the first window is created, or Windows Forms throws.
            System.Windows.Forms.Application.SetCompatibleTextRenderingDefault(False)
        End Sub
    End Module

End Namespace
