Namespace Torlafen.Net
''' <summary>
''' The same entry for values that an import left missing or zero (VerifyImpValues2).
''' </summary>
Public Class frmMan
    Inherits frmStock

    Public Sub New()
        MyBase.New()
        Text = GetNonblank(Msg(2335, -1), Msg(1170, -1))
    End Sub
End Class
End Namespace
