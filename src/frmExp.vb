' Declares the designer-generated half of a Windows Forms form, holding private state such as two
' string grids, saved positions, flags, edit text boxes and check box arrays. The constructor
' builds the controls, and the Dispose override releases the designer's component container before
' the base form cleans up.
Imports Torlafen.Net.M03_Math
Imports Torlafen.Net.M04_Utils
Imports Torlafen.Net.M14_Import
Imports Torlafen.Net.M15_ExpAgr
Imports Torlafen.Net.M17_DB
Imports Torlafen.Net.M28_UserForm
Imports Torlafen.Net.M32_XLS

Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmExp
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declared without bounds, so both grids stay Nothing until they are dimensioned.
    ''' </summary>
    Private Conc2D(,) As String
    Private Rate2D(,) As String
    Private BDT_Old As New TypeBDT

    Private L_TrgPos As Integer
    Private L_RatePos As Integer
    Private L_RatePos_Old As Integer
    Private L_ConcPos As Integer
    Private L_ConcUsed As Boolean

    Private L_KeyDownTxt As String
    Private L_KeyUpTxt As String
    Private L_OutOfExp() As Integer
    Private L_OutOfExp2() As Integer
    Private L_Activated As Boolean
    Private L_FocusSet As Boolean
    Private L_Checking As Boolean

    Private L_RowIdx As Integer
    Private L_ColIdx As Integer
    Private L_RowIdxC As Integer
    Private L_ColIdxC As Integer
    Private L_EditBox As TextBox
    Private L_EditBoxC As TextBox
    ''' <summary>
    ''' Both check box arrays start as Nothing.
    ''' </summary>
    Private chkExclVariable() As CheckBox
    Private chkExclValue() As CheckBox

    Public Sub New()
        InitializeComponent()
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The container is disposed only on explicit disposal, and is skipped when it was
            ' never created.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Being in Finally, base disposal still runs if disposing the container throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class

End Namespace
