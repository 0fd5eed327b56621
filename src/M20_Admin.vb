' Opens the source and target administration dialogs modally, each after storing its kind code in
' shared PAR state. Outside debug builds, errors jump to one shared handler that restores the
' cursor, logs the error, shows it and clears it.
Namespace Torlafen.Net
Module M20_Admin

    '   #########################################################################################################################
    '   ############################### SOURCES 

    Public Sub Admin_Sources(ByVal Frm As Form)
#If (Not Debug_) Then
        ' Compiled only when Debug_ is undefined, so debug builds let errors surface unhandled.
        On Error GoTo ERR_Handling
#End If

        CursorWait2Current()
        ' Set before the dialog exists, so PAR holds these values while it is open.
        PAR.TabIdx = 0
        PAR.VarTP = "SRC"

        Dim MyForm As New frmSrc
        Dim myResult As DialogResult = MyForm.ShowDialog()
        ' ShowDialog leaves the form undisposed, so it is released here.
        MyForm.Dispose()
        Frm.Refresh()

        CursorDefault2Current()

TheEnd:
        ' Keeps normal flow from falling into the handler.
        Exit Sub
ERR_Handling:
        ErrHandling_CatchBlock("M20_Admin.Admin_Source")
    End Sub

    '   #########################################################################################################################
    '   ############################### TARGETS 

    ''' <summary>
    ''' Reports the error that an On Error jump brought here, with the place it came from.
    ''' </summary>
    Public Sub ErrHandling_CatchBlock(ByVal Where As String)
        ' The error jump skips the caller's cursor reset, so it happens here.
        CursorDefault2Current()
        SaveDebug(Where & ": " & Err.Number & " " & Err.Description)
        ShowError(Err.Description, Where)
        ' Stops the handled error lingering in Err for later checks.
        Err.Clear()
    End Sub

    Public Sub Admin_Targets(ByVal Frm As Form)
#If (Not Debug_) Then
        On Error GoTo ERR_Handling
#End If

        CursorWait2Current()
        PAR.TabIdx = 0
        ' Same sequence as Admin_Sources, with kind code "TRG".
        PAR.VarTP = "TRG"

        Dim MyForm As New frmTrg
        Dim myResult As DialogResult = MyForm.ShowDialog()
        MyForm.Dispose()
        Frm.Refresh()

        CursorDefault2Current()

TheEnd:
        Exit Sub
ERR_Handling:
        ErrHandling_CatchBlock("M20_Admin.Admin_Target")
    End Sub
End Module
End Namespace
