' Writes VarVal for tag VarID at the time GetBegDtm gives for DTM2, through src.Obj(IdxS), or
' deletes that entry when the value counts as missing.
Option Explicit On

Namespace Torlafen.Net
Module M57_Export2

    Public Sub SavePHDServerVal2(ByVal IdxS As Integer, ByVal IdxT As Integer, ByVal VarID As String, ByVal DTM2 As Date, ByVal VarVal As Double, ByRef blnSuccess As Boolean)

        ' Any error jumps to L0 before blnSuccess is set, so the caller's value is left unchanged.
        On Error GoTo L0

        Dim DTM_ As Date, Val_ As Object, Tags As Object, ValPHD As Object

        DTM_ = GetBegDtm(DTM2)

        Val_ = src.Obj(IdxS)
        Tags = Val_.tags
        ' Emptying the tag list first leaves VarID as its only entry.
        Tags.RemoveAll()
        Tags.Add(VarID)
        ValPHD = Tags(VarID)

        If IsValMissing(VarVal) Then
            ' A failed delete is ignored, so a missing value still ends in success.
            On Error Resume Next
            ValPHD.Remove(DTM_)
            On Error GoTo L0
        Else
            ValPHD.Modify(VarVal, DTM_, 100)
        End If

        Val_.Clear()

        Call CloseObject(ValPHD)
        Call CloseObject(Tags)
        Call CloseObject(Val_)

        blnSuccess = True

L0:

    End Sub

End Module
End Namespace
