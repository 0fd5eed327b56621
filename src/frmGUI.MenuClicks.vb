' Routes the main form's scroll-bar and menu events to a small set of shared handlers, each menu
' item passing a fixed integer that picks the action. The vertical scroll handler is the only one
' with real logic: it resizes the scroll range to the window state, moves the view offset ZM.Y1 by
' the change since the last event, redraws the schema, and re-aligns NewLine for some OMode
' ranges. It keeps the last seen scroll value in vsbGui.Tag, so each event works from a delta
' against that stored value. Right-click items (mnuRM*) do no work of their own; they fire the
' matching main-menu item, so both paths run the same handler code. Flags such as L_DontScroll,
' G_VariMode and G_Stop and the state in WorkMode, ZM, SF and CFG are shared with code outside
' these handlers.
Imports Microsoft.Win32
Imports System.Math

Namespace Torlafen.Net
Partial Public Class frmGUI
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Scrolls the drawing vertically by turning the scroll bar's movement into a change of ZM.Y1,
    ''' in drawing units, and then redrawing.
    ''' </summary>
    Private Sub vsbGui_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles vsbGui.Scroll

        ' L_DontScroll lets other code change vsbGui.Value without this handler moving the view or
        ' redrawing.
        If L_DontScroll Then Return
        ' Tag holds the value from the previous event as text, and Val turns it back into a
        ' number. If the value has not moved, for example on a repeat event at the same position,
        ' the method returns before any resizing or redrawing. An empty Tag reads as 0.
        If Val(vsbGui.Tag) = vsbGui.Value Then
            Return
        End If
        '' If Not overview screen
        If Me.WindowState = Windows.Forms.FormWindowState.Maximized Then
            ' When maximized, the range is just the stored drawing extent G_vsbGuiMax.
            vsbGui.Maximum = G_vsbGuiMax
        Else
            ' Otherwise the range grows by 600 drawing units minus the visible height converted to
            ' drawing units. For example, with a client height of 400 pixels and ZM.FactY 2 the
            ' view shows 200 units, so Maximum becomes G_vsbGuiMax + 400. The sum is a Double and
            ' is rounded into the Integer property.
            vsbGui.Maximum = G_vsbGuiMax + (600 - Me.ClientRectangle.Height / ZM.FactY)
        End If
        ' The divisions below use ZM.NScreens - 1. When NScreens is 1 the divisor is 0, the Double
        ' result is infinite and the Integer assignment throws. Resume Next skips that step and
        ' keeps the old change sizes.
        On Error Resume Next
        ' One large step is one screen's share of the range. For example, Maximum 900 with
        ' NScreens 4 gives 300.
        vsbGui.LargeChange = vsbGui.Maximum / (ZM.NScreens - 1)
        ' A small step is a quarter of a large step, 75 in the same example.
        vsbGui.SmallChange = vsbGui.Maximum / (ZM.NScreens - 1) / 4
        ' Restores normal error handling so faults in the redraw below are not silently skipped.
        On Error GoTo 0
        ' Adds the change since the last event to the view offset. For example, Tag "100" and
        ' Value 250 move ZM.Y1 down by 150. This works only because Tag is updated at the end of
        ' every event that gets this far.
        ZM.Y1 = ZM.Y1 + (vsbGui.Value - Val(vsbGui.Tag))
        ' Clamps the offset so the view never starts above the top of the drawing.
        If ZM.Y1 < 0 Then ZM.Y1 = 0
        ' Redraws with the new offset before the NewLine position is worked out again below.
        Call DrawSchema(False)
        ' OMode values just above 100, strictly between 100 and 100 + CFG.FractMax, select the SF
        ' entry with index OMode - 100. For example, OMode 103 reads SF(3). NewLine.Y1 is that
        ' entry's Y minus the offset, converted to screen units with FactY, so the line follows
        ' the scroll.
        If 100 < WorkMode.OMode And WorkMode.OMode < 100 + CFG.FractMax Then
            NewLine.Y1 = (SF(WorkMode.OMode - 100).Y1 - ZM.Y1) * ZM.FactY
        Else
            ' The same re-alignment applies to the band just above 400, where OMode 405 reads
            ' SF(5). For OMode values outside both bands, NewLine is left as it was.
            If 400 < WorkMode.OMode And WorkMode.OMode < 400 + CFG.FractMax Then
                NewLine.Y1 = (SF(WorkMode.OMode - 400).Y1 - ZM.Y1) * ZM.FactY
            End If
        End If
        ' Stores the value this event was handled at, for the next event's delta. Str puts a
        ' leading space before non-negative numbers, and Trim removes it.
        vsbGui.Tag = Trim(Str(vsbGui.Value))
        
    End Sub

    ''' <summary>
    ''' Handles any change of the horizontal value, including a change made by code, not only a user
    ''' drag. All horizontal work is left to HScrollChanged.
    ''' </summary>
    Private Sub hsbGui_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles hsbGui.ValueChanged
        Call HScrollChanged()
    End Sub

    ''' <summary>
    ''' The Scroll event does nothing, so horizontal movement is handled only once, through
    ''' ValueChanged.
    ''' </summary>
    Private Sub hsbGui_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles hsbGui.Scroll

    End Sub

    ''' <summary>
    ''' Each stream item passes the number in its own name to Streams_Click. The numbers skip some
    ''' values, such as 7 and 11, so a new item must pass its own suffix, not the next free number.
    ''' </summary>
    Private Sub mnuStreams1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStreams1.Click
        Call Streams_Click(1)
    End Sub

    Private Sub mnuStreams2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStreams2.Click
        Call Streams_Click(2)
    End Sub

    Private Sub mnuStreams3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStreams3.Click
        Call Streams_Click(3)
    End Sub

    Private Sub mnuStreams4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStreams4.Click
        Call Streams_Click(4)
    End Sub

    Private Sub mnuStreams5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStreams5.Click
        Call Streams_Click(5)
    End Sub

    Private Sub mnuStreams6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStreams6.Click
        Call Streams_Click(6)
    End Sub

    Private Sub mnuStreams8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStreams8.Click
        Call Streams_Click(8)
    End Sub

    Private Sub mnuStreams9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStreams9.Click
        Call Streams_Click(9)
    End Sub

    Private Sub mnuStreams10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStreams10.Click
        Call Streams_Click(10)
    End Sub

    Private Sub mnuStreams12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStreams12.Click
        Call Streams_Click(12)
    End Sub

    Private Sub mnuStreams13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStreams13.Click
        Call Streams_Click(13)
    End Sub

    Private Sub mnuStreams14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuStreams14.Click
        Call Streams_Click(14)
    End Sub

    ''' <summary>
    ''' The exchanger items follow the same pattern: the number in the name is passed to
    ''' Exchangers_Click.
    ''' </summary>
    Private Sub mnuExchangers0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExchangers0.Click
        Call Exchangers_Click(0)
    End Sub

    Private Sub mnuExchangers1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExchangers1.Click
        Call Exchangers_Click(1)
    End Sub

    Private Sub mnuExchangers2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExchangers2.Click
        Call Exchangers_Click(2)
    End Sub

    Private Sub mnuExchangers3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExchangers3.Click
        Call Exchangers_Click(3)
    End Sub

    ''' <summary>
    ''' Item 4 is the only handler in this group that does anything beyond forwarding its number.
    ''' </summary>
    Private Sub mnuExchangers4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExchangers4.Click
        Call Exchangers_Click(4)
        ' In G_VariMode, wMode is set to 7 after Exchangers_Click returns. Any wMode value left by
        ' that call is replaced by 7, so the order of these two steps matters.
        If G_VariMode Then
            WorkMode.wMode = 7
        End If
    End Sub

    Private Sub mnuExchangers6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExchangers6.Click
        Call Exchangers_Click(6)
    End Sub

    Private Sub mnuExchangers7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExchangers7.Click
        Call Exchangers_Click(7)
    End Sub

    Private Sub mnuExchangers8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExchangers8.Click
        Call Exchangers_Click(8)
    End Sub

    Private Sub mnuExchangers9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExchangers9.Click
        Call Exchangers_Click(9)
    End Sub

    Private Sub mnuExchangers11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExchangers11.Click
        Call Exchangers_Click(11)
    End Sub

    Private Sub mnuExchangers12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExchangers12.Click
        Call Exchangers_Click(12)
    End Sub

    Private Sub mnuExchangers13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExchangers13.Click
        Call Exchangers_Click(13)
    End Sub

    ''' <summary>
    ''' The description items pass their suffix, 0 to 3, to Desc_Click.
    ''' </summary>
    Private Sub mnuDesc0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDesc0.Click
        Call Desc_Click(0)
    End Sub

    Private Sub mnuDesc1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDesc1.Click
        Call Desc_Click(1)
    End Sub

    Private Sub mnuDesc2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDesc2.Click
        Call Desc_Click(2)
    End Sub

    Private Sub mnuDesc3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDesc3.Click
        Call Desc_Click(3)
    End Sub
    
    ''' <summary>
    ''' The accessory items pass their suffix to Accessories_Click. Leaving out the Call keyword has
    ''' the same effect as in the other groups.
    ''' </summary>
    Private Sub mnuAccessories0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAccessories0.Click
        Accessories_Click(0)
    End Sub

    Private Sub mnuAccessories1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAccessories1.Click
        Accessories_Click(1)
    End Sub

    Private Sub mnuAccessories2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAccessories2.Click
        Accessories_Click(2)
    End Sub

    Private Sub mnuAccessories3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAccessories3.Click
        Accessories_Click(3)
    End Sub

    Private Sub mnuAccessories4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAccessories4.Click
        Accessories_Click(4)
    End Sub

    Private Sub mnuAccessories5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAccessories5.Click
        Accessories_Click(5)
    End Sub

    Private Sub mnuAccessories6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAccessories6.Click
        Accessories_Click(6)
    End Sub

    Private Sub mnuAccessories7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAccessories7.Click
        Accessories_Click(7)
    End Sub

    Private Sub mnuAccessories11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAccessories11.Click
        Accessories_Click(11)
    End Sub

    ''' <summary>
    ''' The AccessoriesUE items use their own dispatcher with the indexes 0 to 2, which are separate
    ''' from the Accessories numbers.
    ''' </summary>
    Private Sub mnuAccessoriesUE0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAccessoriesUE0.Click
        Call AccessoriesUE_Click(0)
    End Sub

    Private Sub mnuAccessoriesUE1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAccessoriesUE1.Click
        Call AccessoriesUE_Click(1)
    End Sub

    Private Sub mnuAccessoriesUE2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAccessoriesUE2.Click
        Call AccessoriesUE_Click(2)
    End Sub

    ''' <summary>
    ''' The option items pass their suffix to Options_Click. The numbers skip some values, such as 5
    ''' and 9.
    ''' </summary>
    Private Sub mnuOptions0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions0.Click
        Call Options_Click(0)
    End Sub

    Private Sub mnuOptions1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions1.Click
        Call Options_Click(1)
    End Sub

    Private Sub mnuOptions2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions2.Click
        Call Options_Click(2)
    End Sub

    Private Sub mnuOptions3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions3.Click
        Call Options_Click(3)
    End Sub

    Private Sub mnuOptions4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions4.Click
        Call Options_Click(4)
    End Sub

    Private Sub mnuOptions6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions6.Click
        Call Options_Click(6)
    End Sub

    Private Sub mnuOptions7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions7.Click
        Call Options_Click(7)
    End Sub

    Private Sub mnuOptions8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions8.Click
        Call Options_Click(8)
    End Sub

   
    Private Sub mnuOptions10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions10.Click
        Call Options_Click(10)
    End Sub


    ''' <summary>
    ''' The solver items pass their suffix to Solver_Click. Report and export items are numbered
    ''' separately and go to SolverReport_Click and SolverExport_Click.
    ''' </summary>
    Private Sub mnuSolver0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver0.Click
        Call Solver_Click(0)
    End Sub

    Private Sub mnuSolver2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver2.Click
        Call Solver_Click(2)
    End Sub

    Private Sub mnuSolver3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver3.Click
        Call Solver_Click(3)
    End Sub

    ''' <summary>
    ''' The report indexes are numbered on their own. SolverReport_Click(2) is not the same action
    ''' as Solver_Click(2).
    ''' </summary>
    Private Sub mnuSolverReport0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolverReport0.Click
        Call SolverReport_Click(0)
    End Sub

    Private Sub mnuSolverReport2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolverReport2.Click
        Call SolverReport_Click(2)
    End Sub

    Private Sub mnuSolverReport3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolverReport3.Click
        SolverReport_Click(3)
    End Sub

    Private Sub mnuSolverReport4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolverReport4.Click
        SolverReport_Click(4)
    End Sub

    Private Sub mnuSolverReport5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolverReport5.Click
        SolverReport_Click(5)
    End Sub

    Private Sub mnuSolver4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver4.Click
        Solver_Click(4)
    End Sub

    ''' <summary>
    ''' The export items pass 0 or 1 to SolverExport_Click.
    ''' </summary>
    Private Sub mnuSolverExport0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolverExport0.Click
        SolverExport_Click(0)
    End Sub

    Private Sub mnuSolverExport1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolverExport1.Click
        SolverExport_Click(1)
    End Sub

    Private Sub mnuSolver6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver6.Click
        Solver_Click(6)
    End Sub

    Private Sub mnuSolver8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver8.Click
        Solver_Click(8)
    End Sub

    Private Sub mnuSolver9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver9.Click
        Solver_Click(9)
    End Sub

    Private Sub mnuSolver10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver10.Click
        Solver_Click(10)
    End Sub

    Private Sub mnuSolver11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver11.Click
        Solver_Click(11)
    End Sub

    Private Sub mnuSolver12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver12.Click
        Solver_Click(12)
    End Sub

    Private Sub mnuSolver13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver13.Click
        Solver_Click(13)
    End Sub

    Private Sub mnuSolver15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver15.Click
        Solver_Click(15)
    End Sub

    Private Sub mnuSolver16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver16.Click
        Solver_Click(16)
    End Sub

    Private Sub mnuSolver17_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver17.Click
        Solver_Click(17)
    End Sub

    Private Sub mnuSolver19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver19.Click
        Solver_Click(19)
    End Sub

    Private Sub mnuSolver20_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver20.Click
        Solver_Click(20)
    End Sub

    Private Sub mnuSolver21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver21.Click
        Solver_Click(21)
    End Sub

    Private Sub mnuSolver22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSolver22.Click
        Solver_Click(22)
    End Sub

    ''' <summary>
    ''' The variant items pass their suffix to Variants_Click. Items 3 and 4 have handlers with
    ''' empty bodies, so clicking them does nothing.
    ''' </summary>
    Private Sub mnuVariants0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariants0.Click
        Variants_Click(0)
    End Sub

    Private Sub mnuVariants1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariants1.Click
        Variants_Click(1)
    End Sub

    Private Sub mnuVariants2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariants2.Click
        Variants_Click(2)

    End Sub

    Private Sub mnuVariants3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariants3.Click

    End Sub

    Private Sub mnuVariants4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariants4.Click

    End Sub

   
    ''' <summary>
    ''' The first argument is the action number and the second picks a set: 3 for items named
    ''' mnuVariSolverN.
    ''' </summary>
    Private Sub mnuVariSolver0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver0.Click
        VariSolver_Click(0, 3)
    End Sub

    Private Sub mnuVariSolver2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver2.Click
        VariSolver_Click(2, 3)
    End Sub

    Private Sub mnuVariSolver6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver6.Click
        VariSolver_Click(6, 3)
    End Sub

    Private Sub mnuVariSolver8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver8.Click
        VariSolver_Click(8, 3)
    End Sub

    Private Sub mnuVariSolver9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver9.Click
        VariSolver_Click(9, 3)
    End Sub

    Private Sub mnuVariSolver10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver10.Click
        VariSolver_Click(10, 3)
    End Sub

    Private Sub mnuVariSolver11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver11.Click
        VariSolver_Click(11, 3)
    End Sub

    Private Sub mnuVariSolver12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver12.Click
        VariSolver_Click(12, 3)
    End Sub

    Private Sub mnuVariSolver13_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver13.Click
        VariSolver_Click(13, 3)
    End Sub
    ''' <summary>
    ''' Items named mnuVariSolver2N pass N with set 4. For example, mnuVariSolver20 passes (0, 4)
    ''' and mnuVariSolver213 passes (13, 4), so the leading 2 in the name is not part of the action
    ''' number.
    ''' </summary>
    Private Sub mnuVariSolver20_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver20.Click
        VariSolver_Click(0, 4)
    End Sub

    Private Sub mnuVariSolver22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver22.Click
        VariSolver_Click(2, 4)
    End Sub

    Private Sub mnuVariSolver26_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver26.Click
        VariSolver_Click(6, 4)
    End Sub

    Private Sub mnuVariSolver28_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver28.Click
        VariSolver_Click(8, 4)
    End Sub

    Private Sub mnuVariSolver29_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver29.Click
        VariSolver_Click(9, 4)
    End Sub

    Private Sub mnuVariSolver210_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver210.Click
        VariSolver_Click(10, 4)
    End Sub

    Private Sub mnuVariSolver211_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver211.Click
        VariSolver_Click(11, 4)
    End Sub

    Private Sub mnuVariSolver212_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver212.Click
        VariSolver_Click(12, 4)
    End Sub

    Private Sub mnuVariSolver213_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariSolver213.Click
        VariSolver_Click(13, 4)
    End Sub
    
    ''' <summary>
    ''' Items 6 and 8 belong to the variant group, even though they appear after the VariSolver
    ''' handlers.
    ''' </summary>
    Private Sub mnuVariants6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariants6.Click
        Variants_Click(6)
    End Sub

    Private Sub mnuVariants8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVariants8.Click
        Variants_Click(8)
    End Sub

    ''' <summary>
    ''' Chooses the interrupt action from the current operating mode. The ranges here are wider than
    ''' the NewLine bands in the scroll handler: for example, OMode 150 or 550 still maps to an
    ''' interrupt.
    ''' </summary>
    Private Sub mnuInterrupt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuInterrupt.Click
        Select Case WorkMode.OMode
            ' Any OMode from 101 to 199 gives GUI_Click(10).
            Case 101 To 199
                GUI_Click(10)
            ' Only the single value 2002 gives GUI_Click(13).
            Case 2002
                GUI_Click(13)
            ' OMode 400 to 599 shares action 10 with the 101–199 band. OMode 400 itself falls in
            ' this range, although the scroll handler's strict comparison leaves 400 out.
            Case 400 To 599
                GUI_Click(10)
            Case Else
                ' In every other mode, the click acts only while G_Stop is set, and then sends 12.
                ' For example, OMode 300 with G_Stop False does nothing.
                If G_Stop Then
                    GUI_Click(12)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The context-menu items re-raise the Click event of a main-menu item, so any change to a main
    ''' handler also changes the context-menu behaviour.
    ''' </summary>
    Private Sub mnuRM0_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM0.Click
        Call mnuNodes0.PerformClick()
    End Sub

    Private Sub mnuRM1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM1.Click
        Call mnuStreams0.PerformClick()
    End Sub
     
    Private Sub mnuRM2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM2.Click
        Call mnuExchangers0.PerformClick()
    End Sub

    Private Sub mnuRM3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM3.Click
        Call mnuDesc0.PerformClick()
    End Sub

    ''' <summary>
    ''' The context numbering jumps here: mnuRM5 to mnuRM12 map in order to Accessories 0 to 7, so
    ''' mnuRM5 fires mnuAccessories0.
    ''' </summary>
    Private Sub mnuRM5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM5.Click
        Call mnuAccessories0.PerformClick()
    End Sub

    Private Sub mnuRM6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM6.Click
        Call mnuAccessories1.PerformClick()
    End Sub

    Private Sub mnuRM7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM7.Click
        Call mnuAccessories2.PerformClick()
    End Sub

    Private Sub mnuRM8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM8.Click
        Call mnuAccessories3.PerformClick()
    End Sub

    Private Sub mnuRM9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM9.Click
        Call mnuAccessories4.PerformClick()
    End Sub

    Private Sub mnuRM10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM10.Click
        Call mnuAccessories5.PerformClick()
    End Sub

    Private Sub mnuRM11_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM11.Click
        Call mnuAccessories6.PerformClick()
    End Sub

    Private Sub mnuRM12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM12.Click
        Call mnuAccessories7.PerformClick()
    End Sub

    ''' <summary>
    ''' mnuRM14 to mnuRM16 map to AccessoriesUE 0 to 2. The offset is 14.
    ''' </summary>
    Private Sub mnuRM14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM14.Click
        Call mnuAccessoriesUE0.PerformClick()
    End Sub

    Private Sub mnuRM15_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM15.Click
        Call mnuAccessoriesUE1.PerformClick()
    End Sub

    Private Sub mnuRM16_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM16.Click
        Call mnuAccessoriesUE2.PerformClick()
    End Sub

    ''' <summary>
    ''' mnuRM18 to mnuRM22 fire the SystemZoom items 0 to 4. The offset is 18.
    ''' </summary>
    Private Sub mnuRM18_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM18.Click
        Call mnuSystemZoom0.PerformClick()
    End Sub

    Private Sub mnuRM19_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM19.Click
        Call mnuSystemZoom1.PerformClick()
    End Sub

    Private Sub mnuRM20_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM20.Click
        Call mnuSystemZoom2.PerformClick()
    End Sub

    Private Sub mnuRM21_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM21.Click
        Call mnuSystemZoom3.PerformClick()
    End Sub

    Private Sub mnuRM22_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRM22.Click
        Call mnuSystemZoom4.PerformClick()
    End Sub
End Class
End Namespace
