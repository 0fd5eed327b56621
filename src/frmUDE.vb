Namespace Torlafen.Net
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmUDE
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Friend WithEvents cmdPS As System.Windows.Forms.Button
    Friend WithEvents cmdInfo As System.Windows.Forms.Button
    Friend WithEvents cmdDown As System.Windows.Forms.Button
    Friend WithEvents cmdUp As System.Windows.Forms.Button
    Friend WithEvents cmdClip As System.Windows.Forms.Button
    Friend WithEvents cmdMol As System.Windows.Forms.Button
    Friend WithEvents cmdBest As System.Windows.Forms.Button
    Friend WithEvents cmdStod As System.Windows.Forms.Button
    Friend WithEvents cmdBest2 As System.Windows.Forms.Button

    ''' <summary>
    ''' The fields below are not WithEvents, so no Handles clause can bind to them. Being Private,
    ''' they can only be changed by code inside frmUDE, and each form instance holds its own copy.
    ''' </summary>
    Private BDT_Old As M02_Declar.TypeBDT
    ''' <summary>
    ''' A Boolean field starts as False in every new instance until code assigns it.
    ''' </summary>
    Private L_Activated As Boolean
    ''' <summary>
    ''' Integer fields start at 0 in every new instance, so any code reading one before assignment
    ''' sees 0.
    ''' </summary>
    Private L_KeyCode As Integer
    Private L_Shift As Integer
    Private L_EqPos As Integer
End Class
End Namespace
