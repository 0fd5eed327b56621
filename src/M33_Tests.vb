' Tests on the task's state: one reports whether a TypeBDT holds no data, judged by its collection
' counts and BalStep, and the other whether the current data differs from saved BDT and GUI
' snapshots. IsTaskChanged asks IsBDTChanged first, then IsGUIChanged, and stops at the first
' difference.
Option Strict Off
Option Explicit On

Namespace Torlafen.Net
Partial Module M33_Tests
    
    ''' <summary>
    ''' Starts as False and exits at the first positive count, so only all-zero or negative counts
    ''' give True.
    ''' </summary>
    Public Function IsTaskEmpty(ByRef MyBDT As TypeBDT) As Boolean
        
        '03.2023
        IsTaskEmpty = False
        
        If MyBDT.Strm.n > 0 Then Exit Function
        If MyBDT.C.n > 0 Then Exit Function
        If MyBDT.Node.n > 0 Then Exit Function
        If MyBDT.Exch.n > 0 Then Exit Function
        If MyBDT.UDE.n > 0 Then Exit Function
        If MyBDT.T.n > 0 Then Exit Function
        If MyBDT.P.n > 0 Then Exit Function
        If MyBDT.X.n > 0 Then Exit Function
        If MyBDT.Eps.n > 0 Then Exit Function
        If MyBDT.A.n > 0 Then Exit Function
        ' BalStep is a plain number rather than a collection, and any step above zero counts as
        ' content.
        If MyBDT.BalStep > 0 Then Exit Function
        If MyBDT.Reac.n > 0 Then Exit Function
        If MyBDT.Group.n > 0 Then Exit Function
        If MyBDT.F.n > 0 Then Exit Function
        If MyBDT.Yield.n > 0 Then Exit Function
        If MyBDT.Com.n > 0 Then Exit Function
        If MyBDT.F.n > 0 Then Exit Function
        
        IsTaskEmpty = True

    End Function
    
    Public Function IsTaskChanged(ByVal BDT_Old As TypeBDT, ByVal GUI_Old As TypeGUI) As Boolean

        '   16.10.06

        If IsBDTChanged(BDT_Old, "", Nothing) = True Then
            Return True
        End If

        ' Reached only when IsBDTChanged reports no change.
        If IsGUIChanged(GUI_Old, "") = True Then
            Return True
        End If

        Return False

    End Function
    
End Module
End Namespace
