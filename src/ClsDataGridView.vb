' A DataGridView subclass in which Enter moves to the next cell as Tab would, except at the last
' column of the last row, where the base handling runs. EnterPressed tells whether the last key
' that passed through these overrides was Enter.
Imports System.Windows.Forms
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.CompilerServices

Namespace Torlafen.Net
Public Class ClsDataGridView
    Inherits DataGridView
    Private _Enter As Boolean = False

    Protected Overrides Function ProcessDialogKey(ByVal keyData As Keys) As Boolean
        ' Modifier bits are masked off, so Shift+Enter or Ctrl+Enter also land in this Case. The
        ' full keyData, modifiers included, is handed on to ProcessTabKey.
        Select Case (keyData And Keys.KeyCode)
            Case Keys.[Return]
                _Enter = True
                If CurrentCell Is Nothing Then Return MyBase.ProcessDialogKey(keyData)
                Dim colIndex As Integer = CurrentCell.ColumnIndex
                Dim rowIndex As Integer = CurrentCell.RowIndex
                If colIndex = Columns.Count - 1 AndAlso rowIndex = Rows.Count - 1 Then
                    ' Last column
                    Return MyBase.ProcessDialogKey(keyData)
                Else
                    ProcessTabKey(keyData)
                    Return True
                End If
            Case Else
                _Enter = False
                Return MyBase.ProcessDialogKey(keyData)
        End Select
    End Function
    ''' <summary>
    ''' Unlike ProcessDialogKey, this path always advances on Enter, even at the very last cell.
    ''' </summary>
    Protected Overrides Function ProcessDataGridViewKey(e As KeyEventArgs) As Boolean
        If e.KeyCode = Keys.Enter Then
            _Enter = True
            ProcessTabKey(e.KeyData)
            Return True
        Else
            _Enter = False
            Return MyBase.ProcessDataGridViewKey(e)
        End If
    End Function
    ''' <summary>
    ''' Both key overrides set this flag, and callers may read it or clear it.
    ''' </summary>
    Public Property EnterPressed As Boolean
        Get
            Return _Enter
        End Get
        Set(value As Boolean)
            _Enter = value
        End Set
    End Property
End Class
End Namespace
