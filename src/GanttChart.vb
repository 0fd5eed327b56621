' Defines a plain schedule record and an event-argument class that carries one such record to any
' handler matching the delegate declared below.
Imports System.Drawing.Drawing2D

Namespace Torlafen.Net
Public Class ScheduleInfo
    Public Name As String = String.Empty
    Public Index As Integer = 0
    Public ForeColor As Color = Color.Black
    Public EventType As String = String.Empty
End Class
Public Class ValueUpdatedEventArgs : Inherits EventArgs
    Private _schedule As ScheduleInfo
    ''' <summary>
    ''' Keeps the reference it is given without checking it, so Nothing is stored and later returned
    ''' by Schedule.
    ''' </summary>
    Public Sub New(Schedule As ScheduleInfo)
        _schedule = Schedule
    End Sub
    Public ReadOnly Property Schedule() As ScheduleInfo
        Get
            Return _schedule
        End Get
    End Property
End Class
Public Delegate Sub ValueUpdatedEventHandler(sender As Object, e As ValueUpdatedEventArgs)
End Namespace
