' Holds a string and raises VariableChanged with the stored value on every set, even when the new
' value equals the old one.
Option Explicit On
Namespace Torlafen.Net
Public Class ClsStringTest

    Dim _Value As String
    Public Delegate Sub VariableChangedEventHandler(ByVal _value As String)
    Public Event VariableChanged As VariableChangedEventHandler

    Public Property Variable() As String
        Get
            Return _Value
        End Get
        Set(ByVal Value As String)
            _Value = Value

            RaiseEvent VariableChanged(_Value)
        End Set
    End Property

End Class
End Namespace
