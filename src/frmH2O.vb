' Form that takes two of temperature, pressure and steam quality and fills twelve result rows with
' saturation temperature and pressure, their margins, enthalpy, entropy, density, heat capacity
' and a phase label. L_Func picks the input left out (1 temperature, 2 pressure, 3 quality), and
' optF_CheckedChanged disables that input's text box, combo and trackbar. Each input's text box,
' unit combo and trackbar are kept in step: typing, scrolling or changing a unit updates the
' stored value and the other control, then calls StartCalculation. StartCalculation clears the
' rows, writes the warning text into all of them and overwrites each row whose lookup succeeds.
' L_IgnoreClick is raised around code-driven changes so the combo, trackbar and option handlers
' return early instead of recalculating, and cmdExcel exports the rows as a three-column table.
Option Explicit On

Imports System.Drawing.Color

Namespace Torlafen.Net
Public Class frmH2O

    'Declaration of Local Variables:

    Private L_IgnoreClick As Boolean         'Control Flag
    ''' <summary>
    ''' Text of the box captured on KeyDown and handed to Text_KeyUp on KeyUp; one field serves all
    ''' three boxes, so it relies on each KeyDown being followed by the KeyUp of the same box.
    ''' </summary>
    Private L_KeyDownTxt As String           'Text of the Control on the Key Down Event
    ''' <summary>
    ''' Values 1 to 3 index optF directly; any other value makes StartCalculation and the export
    ''' beep and exit.
    ''' </summary>
    Private L_Func As Integer                'Function Type (1-p&x, 2-t&x, 3-t&p)
    ''' <summary>
    ''' Holds the temperature in the unit selected in cboT; StartCalculation converts it from
    ''' L_UnitT to kelvin before the property calls.
    ''' </summary>
    Private L_Temp As Double                 'Temperature [K]
    ''' <summary>
    ''' Holds the pressure in the unit selected in cboP; StartCalculation converts it from L_UnitP
    ''' to Pa before the property calls.
    ''' </summary>
    Private L_Pres As Double                 'Pressure [Pa]
    ''' <summary>
    ''' Holds the quality in the unit selected in cboX; it is converted to %/100 before being passed
    ''' to the property routines.
    ''' </summary>
    Private L_Wetn As Double                 'Steam Quality [%/100]
    Private L_UnitT As String                'Temperature Unit
    Private L_UnitP As String                'Pressure Unit
    Private L_UnitX As String                'Steam Quality Unit
    Private L_UnitH As String                'Specific Enthalpy Unit
    ''' <summary>
    ''' Built from the enthalpy unit and the absolute form of the temperature unit, and rebuilt when
    ''' the temperature unit changes.
    ''' </summary>
    Private L_UnitE As String                'Specific Entropy Unit
    Private L_UnitD As String                'Density Unit
    ''' <summary>
    ''' Assigned from L_UnitE wherever L_UnitE is set, so the two always match.
    ''' </summary>
    Private L_UnitCP As String               'Specific Heat Capacity Unit
    ''' <summary>
    ''' Written into every value row before the lookups; a row that still shows it afterwards could
    ''' not be computed.
    ''' </summary>
    Private L_Warning As String              'Warning Message

    ''' <summary>
    ''' Slot 0 is Nothing so the 1-based L_Func can index the option buttons directly.
    ''' </summary>
    Private optF() As RadioButton        'Frame Options Array
    ''' <summary>
    ''' lbl, lblV and lblU are index-aligned: row i is caption lbl(i), value lblV(i) and unit
    ''' lblU(i), in the row order fixed by FillUnits.
    ''' </summary>
    Private lbl() As Label               'Labels Array
    Private lblV() As Label              'Values Array
    Private lblU() As Label              'Units Array

    Private Sub frmH2O_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

            L_Warning = "incalculable"

            'Creating Arrays
            optF = {Nothing, optF1, optF2, optF3}
            ' Twelve rows, 0 to 11; ClearValues, FillUnits and GetResultArray all depend on this
            ' order.
            lbl = {lbl0, lbl1, lbl2, lbl3, lbl4, lbl5, lbl6, lbl7, lbl8, lbl9, lbl10, lbl11}
            lblV = {lblV0, lblV1, lblV2, lblV3, lblV4, lblV5, lblV6, lblV7, lblV8, lblV9, lblV10, lblV11}
            lblU = {lblU0, lblU1, lblU2, lblU3, lblU4, lblU5, lblU6, lblU7, lblU8, lblU9, lblU10, lblU11}

            'Setting Initial Units
            L_UnitT = BDT.U.Temp
            L_UnitP = BDT.U.Pres
            L_UnitX = BDT.U.Wetn
            L_UnitH = BDT.U.Spen
            Dim UnitTabs As String = GetAbsTempUnit(BDT.U.Temp)
            ' The entropy unit combines the default enthalpy unit with the absolute temperature
            ' unit derived from the default temperature unit; heat capacity reuses it.
            L_UnitE = GetSHeatUnit(BDT.U.Spen, UnitTabs)
            L_UnitD = BDT.U.Dens
            L_UnitCP = L_UnitE

            'Initialize Text Boxes
            txtT.Text = ""
            txtP.Text = ""
            txtX.Text = ""

        'Values
            ClearValues()

        'Units
            'Precautionary Units Filling
            FillUnits()

            'Units Selection
            FillCombo(cboT, "T")
            FillCombo(cboP, "P")
            FillCombo(cboX, "X")

        'Options Controls
            'Current Selection
            L_IgnoreClick = True
            ' The guard is raised first because checking optF3 and setting the combo indexes can
            ' raise their change handlers, which would otherwise convert values and start a
            ' calculation. Mode 3 (temperature and pressure given) is the start state, so quality
            ' starts disabled.
            L_Func = 3
            optF(L_Func).Checked = True
            'Initial Representation
            cboT.SelectedIndex = GetObjectIdx(BDT.U.Temp, cboT)
            cboP.SelectedIndex = GetObjectIdx(BDT.U.Pres, cboP)
            cboX.SelectedIndex = GetObjectIdx(BDT.U.Wetn, cboX)
            ' Cleared so later user changes to combos, trackbars and options recalculate.
            L_IgnoreClick = False
            SetHelpID(Me, 142)  'Solver, Water and Steam

    End Sub

    ''' <summary>
    ''' Exports only when both given inputs have displayed values: each Case checks the two rows
    ''' StartCalculation echoes for that mode (row 0 temperature, 1 pressure, 2 quality).
    ''' </summary>
    Private Sub cmdExcel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdExcel.Click

        Dim TheCaption As String, TheType As String
        Dim TheHeader() As String, TheFormat() As String

        Select Case L_Func
            Case 1
                If lblV(1).Text = "" Then Exit Sub
                If lblV(2).Text = "" Then Exit Sub
            Case 2
                If lblV(0).Text = "" Then Exit Sub
                If lblV(2).Text = "" Then Exit Sub
            Case 3
                If lblV(0).Text = "" Then Exit Sub
                If lblV(1).Text = "" Then Exit Sub
            Case Else
                ErrBeep()
                Exit Sub
        End Select

        'Preparing Excel
        TheCaption = lblTitle.Text & " [ " & fraResults.Text & " ]"
        TheType = "ASME97"
        ' Both arrays are sized 0 to 3 and only entries 1 to 3 are filled, so header and format
        ' are used 1-based and entry 0 stays Nothing.
        ReDim TheHeader(3), TheFormat(UBound(TheHeader))
        TheHeader(1) = "Variable" : TheHeader(2) = "Value" : TheHeader(3) = "Unit"
        ' Excel text format "@" is set for the variable and unit columns; the value column's
        ' format entry is left unset.
        TheFormat(1) = "@" : TheFormat(3) = "@"

        'Fill Excel Array -> G_FillExcelArray
        G_Exc.Arr = GetResultArray()

        ' The table is stored in G_Exc.Arr first; caption, type, header, format and data are then
        ' passed as one-element arrays, so SaveExcelSheets receives one sheet.
        PrepareExcelPath("PRINT")

        'Save Excel & Open
        SaveExcelSheets(Me, {TheCaption}, {TheType}, {TheHeader}, {TheFormat}, {G_Exc.Arr}, 7)
    End Sub

    ''' <summary>
    ''' The three option handlers forward a fixed index so optF_CheckedChanged can read optF(Index)
    ''' and set L_Func.
    ''' </summary>
    Private Sub optF1_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optF1.CheckedChanged
        optF_CheckedChanged(1)
    End Sub

    Private Sub optF2_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optF2.CheckedChanged
        optF_CheckedChanged(2)
    End Sub

    Private Sub optF3_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles optF3.CheckedChanged
        optF_CheckedChanged(3)
    End Sub

    Private Sub txtT_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtT.TextChanged
    End Sub

    Private Sub txtT_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtT.KeyDown
        ' Saved before the key is applied, for Text_KeyUp to compare with the text after it.
        L_KeyDownTxt = txtT.Text
    End Sub

    ''' <summary>
    ''' Enter moves focus through the enabled inputs in the cycle temperature, pressure, quality and
    ''' is replaced by Chr(0); any other key code passes through AllowedKeys with mode "V" and is
    ''' then written back to e.KeyChar.
    ''' </summary>
    Private Sub txtT_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtT.KeyPress
        Dim KeyAscii As Integer
        KeyAscii = Asc(e.KeyChar)
        If KeyAscii = 13 Then 'Enter
            ' In mode 2 pressure is disabled, so Enter skips straight to quality.
            If txtP.Enabled = True Then
                txtP.Focus() 'SetFocus txtP
            Else
                txtX.Focus() 'SetFocus txtX
            End If
            KeyAscii = 0
            e.KeyChar = Chr(KeyAscii)
        Else
            AllowedKeys("V", KeyAscii)
            e.KeyChar = Chr(KeyAscii)
        End If
    End Sub

    Private Sub txtT_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtT.KeyUp
        ' When IsAppDbl rejects the text, L_Temp becomes 0 and no calculation runs, so the earlier
        ' results stay on screen.
        Text_KeyUp(txtT, L_KeyDownTxt, CInt(e.KeyCode))
        If Not IsAppDbl(txtT.Text, L_Temp) Then
            L_Temp = 0
        Else
            ' SetScrollbarVal may clamp its ByRef argument to the scale limits and beep; L_Temp is
            ' then re-read from the text, so the clamp moves only the thumb.
            SetScrollbarVal("T", L_Temp)
            L_Temp = Val(txtT.Text)
            StartCalculation()
        End If
    End Sub

    Private Sub txtP_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtP.KeyDown
        L_KeyDownTxt = txtP.Text
    End Sub

    Private Sub txtP_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtP.KeyPress
        Dim KeyAscii As Integer
        KeyAscii = Asc(e.KeyChar)
        If KeyAscii = 13 Then 'Enter
            ' Same Enter cycle as the temperature box: on to quality, or back to temperature when
            ' quality is disabled in mode 3.
            If txtX.Enabled = True Then
                txtX.Focus() 'SetFocus txtX
            Else
                txtT.Focus() 'SetFocus txtT
            End If
            KeyAscii = 0
            e.KeyChar = Chr(KeyAscii)
        Else
            AllowedKeys("V", KeyAscii)
            e.KeyChar = Chr(KeyAscii)
        End If
    End Sub

    Private Sub txtP_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtP.KeyUp
        ' Same flow as txtT_KeyUp, for pressure.
        Text_KeyUp(txtP, L_KeyDownTxt, CInt(e.KeyCode))
        If Not IsAppDbl(txtP.Text, L_Pres) Then
            L_Pres = 0
        Else
            SetScrollbarVal("P", L_Pres)
            L_Pres = Val(txtP.Text)
            StartCalculation()
        End If
    End Sub

    Private Sub txtX_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtX.KeyDown
        L_KeyDownTxt = txtX.Text
    End Sub

    Private Sub txtX_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtX.KeyPress
        Dim KeyAscii As Integer
        KeyAscii = Asc(e.KeyChar)
        If KeyAscii = 13 Then 'Enter
            ' Enter wraps to temperature, or to pressure when temperature is disabled in mode 1.
            If txtT.Enabled = True Then
                txtT.Focus() 'SetFocus txtT
            Else
                txtP.Focus() 'SetFocus txtP
            End If
            KeyAscii = 0
            e.KeyChar = Chr(KeyAscii)
        Else
            AllowedKeys("V", KeyAscii)
            e.KeyChar = Chr(KeyAscii)
        End If
    End Sub

    Private Sub txtX_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtX.KeyUp
        ' Same flow as txtT_KeyUp, for quality.
        Text_KeyUp(txtX, L_KeyDownTxt, CInt(e.KeyCode))
        If Not IsAppDbl(txtX.Text, L_Wetn) Then
            L_Wetn = 0
        Else
            SetScrollbarVal("X", L_Wetn)
            L_Wetn = Val(txtX.Text)
            StartCalculation()
        End If
    End Sub

    Private Sub cboT_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboT.Click
    End Sub

    ''' <summary>
    ''' The new unit is stored even when the box is empty, so later typed values are read in it.
    ''' With a value present, the number is recalculated from the previous unit to the new one, the
    ''' thumb and text are refreshed and the results recomputed.
    ''' </summary>
    Private Sub cboT_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboT.SelectedIndexChanged
        Dim LastVal As String
        If L_IgnoreClick Then Exit Sub
        LastVal = L_UnitT
        L_UnitT = cboT.Text
        If txtT.Text = "" Then Exit Sub

        ' Changing the temperature unit also changes the absolute unit inside the entropy and
        ' heat-capacity units; this is reached only when the box has text, and FillUnits shows the
        ' new units on the next calculation.
        Dim U As String = GetAbsTempUnit(L_UnitT)
        L_UnitE = GetSHeatUnit(BDT.U.Spen, U)
        L_UnitCP = L_UnitE
        L_Temp = RecalcT(LastVal, L_UnitT, Val(txtT.Text))
        SetScrollbarVal("T", L_Temp)
        ' Str puts a leading space before non-negative numbers, which Trim removes before the
        ' value is shown.
        txtT.Text = Trim(Str(L_Temp))
        StartCalculation()
    End Sub

    Private Sub cboP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboP.Click
    End Sub

    Private Sub cboP_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboP.SelectedIndexChanged
        Dim LastVal As String
        ' Unlike the temperature combo, a pressure unit change touches no other unit.
        If L_IgnoreClick Then Exit Sub
        LastVal = L_UnitP
        L_UnitP = cboP.Text
        If txtP.Text = "" Then Exit Sub

        L_Pres = RecalcP(LastVal, L_UnitP, Val(txtP.Text))
        SetScrollbarVal("P", L_Pres)
        txtP.Text = Trim(Str(L_Pres))
        StartCalculation()
    End Sub

    Private Sub cboX_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboX.Click
    End Sub

    Private Sub cboX_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboX.SelectedIndexChanged
        Dim LastVal As String
        If L_IgnoreClick Then Exit Sub
        LastVal = L_UnitX
        L_UnitX = cboX.Text
        If txtX.Text = "" Then Exit Sub

        ' Quality is recalculated from the previous quality unit to the new one.
        L_Wetn = RecalcX(LastVal, L_UnitX, Val(txtX.Text))
        SetScrollbarVal("X", L_Wetn)
        trbT.Refresh()
        txtX.Text = Trim(Str(L_Wetn))
        StartCalculation()
    End Sub

    ''' <summary>
    ''' Acts only when the box is empty: a click then seeds 373.15 K (100 °C) in the current unit,
    ''' places the thumb, and runs trbT_Scroll, which stores the scale value at the thumb and
    ''' calculates. The seed is then recomputed so the text shows exactly 373.15 K in the current
    ''' unit, and the calculation runs again.
    ''' </summary>
    Private Sub trbT_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles trbT.MouseUp
        If txtT.Text <> "" Then Exit Sub
        L_Temp = RecalcT("K", L_UnitT, 373.15)
        ' The extra parentheses pass a copy, so a clamp inside SetScrollbarVal does not change
        ' L_Temp.
        SetScrollbarVal("T", (L_Temp))
        trbT_Scroll(Nothing, Nothing)
        L_Temp = RecalcT("K", L_UnitT, 373.15)
        txtT.Text = Trim(Str(L_Temp))
        StartCalculation()
    End Sub

    Private Sub trbT_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trbT.Scroll
        ' The thumb position is an index into the scale vector from VariableRealLimits;
        ' TuneAfterScroll replaces L_Temp with that entry, so dragging yields only scale values.
        If L_IgnoreClick Then Exit Sub
        TuneAfterScroll("T", L_Temp)
        txtT.Text = Trim(Str(L_Temp))
        StartCalculation()
    End Sub

    Private Sub trbP_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles trbP.MouseUp
        If txtP.Text <> "" Then Exit Sub
        ' Same seeding as trbT_MouseUp, with 101325 Pa (one standard atmosphere) recalculated from
        ' Pa into the current pressure unit.
        L_Pres = RecalcP("PA", L_UnitP, 101325#)
        SetScrollbarVal("P", (L_Pres))
        trbP_Scroll(Nothing, Nothing)
        L_Pres = RecalcP("PA", L_UnitP, 101325#)
        txtP.Text = Trim(Str(L_Pres))
        StartCalculation()
    End Sub

    Private Sub trbP_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trbP.Scroll
        If L_IgnoreClick Then Exit Sub
        TuneAfterScroll("P", L_Pres)
        txtP.Text = Trim(Str(L_Pres))
        StartCalculation()
    End Sub

    Private Sub trbX_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles trbX.MouseUp
        If txtX.Text <> "" Then Exit Sub
        ' Seeds quality with 0 in %/100, recalculated into the current unit; the calculation runs
        ' inside trbX_Scroll.
        L_Wetn = RecalcX("%/100", L_UnitX, 0)
        SetScrollbarVal("X", (L_Wetn))
        trbX_Scroll(Nothing, Nothing)
        L_Wetn = RecalcX("%/100", L_UnitX, 0)
        txtX.Text = Trim(Str(L_Wetn))
    End Sub

    Private Sub trbX_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles trbX.Scroll
        If L_IgnoreClick Then Exit Sub
        TuneAfterScroll("X", L_Wetn)
        txtX.Text = Trim(Str(L_Wetn))
        StartCalculation()
    End Sub

    ''' <summary>
    ''' Each mode disables the text box, combo and trackbar of the input it leaves out: temperature
    ''' in mode 1, pressure in mode 2, quality in mode 3.
    ''' </summary>
    Sub optF_CheckedChanged(ByVal Index As Integer)
        'This procedure controls visibility of frames and messages when the option is changed.
        'Get selected index
        L_Func = Index

        ' The results frame caption is lblF's text followed by the selected option's text; the
        ' export uses it in the sheet caption.
        fraResults.Text = lblF.Text & " " & optF(L_Func).Text

        txtT.Enabled = (L_Func <> 1)
        cboT.Enabled = txtT.Enabled
        trbT.Enabled = txtT.Enabled
        txtP.Enabled = (L_Func <> 2)
        cboP.Enabled = txtP.Enabled
        trbP.Enabled = txtP.Enabled
        txtX.Enabled = (L_Func <> 3)
        cboX.Enabled = txtX.Enabled
        trbX.Enabled = txtX.Enabled

        ' Enabled inputs take cmdExcel's background and disabled ones the form's. The same colour
        ' goes to each input's caption, combo and result rows: temperature rows 0 and 5, pressure
        ' rows 1 and 6, quality row 2.
        txtT.BackColor = If(txtT.Enabled, cmdExcel.BackColor, BackColor)
        txtP.BackColor = If(txtP.Enabled, cmdExcel.BackColor, BackColor)
        txtX.BackColor = If(txtX.Enabled, cmdExcel.BackColor, BackColor)
        lblT.BackColor = txtT.BackColor : cboT.BackColor = txtT.BackColor : lblV(0).BackColor = txtT.BackColor : lblV(5).BackColor = txtT.BackColor
        lblP.BackColor = txtP.BackColor : cboP.BackColor = txtP.BackColor : lblV(1).BackColor = txtP.BackColor : lblV(6).BackColor = txtP.BackColor
        lblX.BackColor = txtX.BackColor : cboX.BackColor = txtX.BackColor : lblV(2).BackColor = txtX.BackColor

        'Start Process
        If L_IgnoreClick Then Exit Sub
        ' Reached only when L_IgnoreClick is False; during Load the enabling above still runs, but
        ' the calculation is skipped.
        StartCalculation()
    End Sub

    ''' <summary>
    ''' Writes Value, empty by default, into every value row; StartCalculation calls it with "" to
    ''' wipe the rows and then with L_Warning to mark them until computed.
    ''' </summary>
    Sub ClearValues(Optional ByVal Value As String = "")
        Dim i As Integer

        'Clear Values
        For i = 0 To lblV.Length - 1
            lblV(i).Text = Value
        Next i
    End Sub

    ''' <summary>
    ''' Row layout: 0 temperature, 1 pressure, 2 quality, 3 saturation temperature, 4 saturation
    ''' pressure, 5 temperature margin, 6 pressure margin, 7 enthalpy, 8 entropy, 9 density, 10 heat
    ''' capacity, 11 phase with no unit.
    ''' </summary>
    Sub FillUnits()
        lblU(0).Text = L_UnitT
        lblU(1).Text = L_UnitP
        lblU(2).Text = L_UnitX
        lblU(3).Text = L_UnitT
        lblU(4).Text = L_UnitP
        lblU(5).Text = L_UnitT
        lblU(6).Text = L_UnitP
        lblU(7).Text = L_UnitH
        lblU(8).Text = L_UnitE
        lblU(9).Text = L_UnitD
        lblU(10).Text = L_UnitCP
        lblU(11).Text = ""
    End Sub

    ''' <summary>
    ''' UnitsArray fills TheArr by reference; column 0 of each row is loaded into the list, and for
    ''' type "HTC" it is first shortened with GetShortUnitJ.
    ''' </summary>
    Sub FillCombo(ByVal TheList As ComboBox, ByVal TheType As String)
        'Fill ComboBox with parameter information

        Dim TheArr(,) As String = {}, i As Integer

        'Get the Array for the Units
        UnitsArray(TheType, TheArr)
        If TheType = "HTC" Then
            For i = 0 To UBound(TheArr, 1)
                TheArr(i, 0) = GetShortUnitJ(TheArr(i, 0))
            Next i
        End If
        'Quick load of array items
        AddArrayItems(TheList, TheArr, 0)
    End Sub

    ''' <summary>
    ''' Maps a value to a thumb index on the scale vector from VariableRealLimits, clamping it
    ''' through the ByRef argument first when it is outside [VarMin, VarMax]. Below Vect(1) and
    ''' above Vect(i-1) the first or last segment is interpolated; in between, positions 1 to i-1
    ''' are spread linearly over Vect(1) to Vect(i-1). Example: Vect = {0, 10, 20, 30, 40}, i = 4,
    ''' value 25 gives F = (25-10)/(30-10) = 0.75, then 0.75*2+1 = 2.5, and CInt rounds half to
    ''' even, giving 2.
    ''' </summary>
    Sub SetScrollbarVal(ByVal TheType As String, ByRef VarVal As Double)

        'This procedure applies an exponential scale configured by limits
        'Make these values a function of the selected unit. If the value is
        'out of range, the min/max value will be set and scrollbar brought
        'to the appropriate extreme.

        Dim VarMin As Double, VarMax As Double, X As Double
        Dim Vect() As Double = {}, i As Integer, F As Double

        VariableRealLimits(TheType, VarMin, VarMax, Vect)

        ' X is the value's fraction of the range; below 0 or above 1 triggers the clamp and a
        ' beep.
        X = (VarVal - VarMin) / (VarMax - VarMin)

        If IsLTZero(X) Then
            VarVal = VarMin
            ErrBeep()
        ElseIf IsGTZero(X - 1) Then
            VarVal = VarMax
            ErrBeep()
        End If

        i = UBound(Vect, 1)
        If IsLTZero(VarVal - Vect(1)) Then
            F = (VarVal - Vect(0)) / (Vect(1) - Vect(0))
        ElseIf IsGTZero(VarVal - Vect(i - 1)) Then
            F = (VarVal - Vect(i - 1)) / (Vect(i) - Vect(i - 1)) + (i - 1)
        Else
            F = (VarVal - Vect(1)) / (Vect(i - 1) - Vect(1))
            F = F * (i - 2) + 1
        End If

        On Error GoTo ReturnPoint
        ' Maximum is set before Value so the thumb can reach the last index of a vector whose
        ' length changed. A failed assignment jumps to ReturnPoint, which is reached on every
        ' path, clears the guard and beeps only when an error was recorded.
        L_IgnoreClick = True
        Select Case TheType
            Case "T"
                trbT.Maximum = i
                trbT.Value = CInt(F)
            Case "P"
                trbP.Maximum = i
                trbP.Value = CInt(F)
            Case "X"
                trbX.Maximum = i
                trbX.Value = CInt(F)
        End Select
ReturnPoint:
        L_IgnoreClick = False
        If Err.Number <> 0 Then
            ErrBeep()
        End If
    End Sub

    ''' <summary>
    ''' The limits are fixed in the unit BaseUnit returns and recalculated into the current unit.
    ''' CalcMeterScale supplies a start E and step F for at most LC steps; the vector is built as E
    ''' + F*i, cut at the first entry that reaches Max, then anchored at Min.
    ''' </summary>
    Sub VariableRealLimits(ByVal TheType As String, _
                       ByRef Min As Double, _
                       ByRef Max As Double, _
                       ByRef Vect() As Double)

        'This procedure gets the limits of each parameter value and calculates
        'the vector of values to be used in the graphic element.
        'If Min, Max limits are reduced, then the vector is also adjusted.
        Dim X As String, F As Double, i As Integer, k As Integer, D As Double, E As Double
        Dim LC As Integer
        X = BaseUnit(TheType)

        Select Case TheType
            Case "T"
                Min = RecalcT(X, L_UnitT, 0#)               'RMin
                Max = RecalcT(X, L_UnitT, 2273.15)          'RMax
            Case "P"
                Min = RecalcP(X, L_UnitP, 0#)               'RMin
                Max = RecalcP(X, L_UnitP, 110315200.0#)     'RMax
            Case "X"
                Min = RecalcX(X, L_UnitX, 0#)               'RMin
                Max = RecalcX(X, L_UnitX, 1#)               'RMax
        End Select

        'Limits defined, using CalcMeterScale
        LC = 100
        CalcMeterScale(Min, Max, (Min + Max) / 2, LC, E, D, F)

        'reDim the vector
        ReDim Vect(LC)      'Vector dimensioned

        'Initialize it
        Vect(0) = E

        'Fill it
        For i = 1 To LC
            Vect(i) = Vect(0) + F * i
            ' Example: for 0 to 1 with E = 0 and F = 0.25 the entries are 0, 0.25, 0.5, 0.75, 1; i
            ' = 4 reaches Max, so the vector is cut to indices 0 to 4.
            If Vect(i) >= Max Then
                Vect(i) = Max
                LC = i
                ReDim Preserve Vect(LC)
                Exit For
            End If
        Next i

        k = -1
        'Look for the Minimum Assignation
        For i = 1 To LC
            ' Finds the segment that brackets Min and overwrites its lower end with Min. Example:
            ' E = -0.5 and F = 0.25 give -0.5, -0.25, 0, 0.25; for Min 0, Vect(2) = 0 <= 0 and
            ' Vect(3) > 0, so k = 2.
            If Vect(i - 1) <= Min And Vect(i) > Min Then
                Vect(i - 1) = Min
                k = i - 1
                Exit For
            End If
        Next i

        ' k = 0 means Vect(0) already became Min; otherwise entries from k on are shifted down so
        ' the vector starts at Min, and it is trimmed to LC - k + 1 entries.
        If k = 0 Then
            'All right. Nothing to do.
        Else
            For i = k To LC
                Vect(i - k) = Vect(i)
            Next i
            ReDim Preserve Vect(LC - k)
        End If

    End Sub

    ''' <summary>
    ''' Returns a 3 x 12 array: the first index is the column (0 caption, 1 value, 2 unit), the
    ''' second the row, copied in order from the three label arrays.
    ''' </summary>
    Function GetResultArray() As String(,)
        Dim LoopValues As Integer, Cntr As Integer, Cols As Integer
        Dim bufArr(,) As String, i As Integer

        LoopValues = lblV.Length
        Cols = 3
        ReDim bufArr(Cols - 1, LoopValues - 1)
        Cntr = 1
        bufArr(0, Cntr) = "abc" : Cntr = Cntr + 1
        For i = 0 To LoopValues - 1
            bufArr(0, i) = lbl(i - 0).Text          '<- Change Assignations
            bufArr(1, i) = lblV(i - 0).Text
            bufArr(2, i) = lblU(i - 0).Text
        Next i
        GetResultArray = bufArr
    End Function

    ''' <summary>
    ''' Rebuilds the scale vector for the current unit and returns the entry at the thumb position.
    ''' If the vector is now shorter than that position, the thumb is first pulled back to the last
    ''' index. dblVal starts as RMax, so a failed lookup leaves RMax and beeps.
    ''' </summary>
    Sub TuneAfterScroll(ByVal TheType As String, ByRef dblVal As Double)
        'This procedure adjust the value given by the scrollbar
        Dim FlgCap As Boolean
        Dim RMin As Double, RMax As Double, TheValues() As Double, nStop As Integer

        VariableRealLimits(TheType, RMin, RMax, TheValues)

        dblVal = RMax
        L_IgnoreClick = True
        nStop = UBound(TheValues, 1)

        On Error GoTo ReturnPoint
        Select Case TheType
            Case "T"
                If (trbT.Value > nStop) Then trbT.Value = nStop : FlgCap = True
                trbT.Maximum = nStop
                dblVal = TheValues(trbT.Value)
            Case "P"
                If (trbP.Value > nStop) Then trbP.Value = nStop : FlgCap = True
                trbP.Maximum = nStop
                dblVal = TheValues(trbP.Value)
            Case "X"
                If (trbX.Value > nStop) Then trbX.Value = nStop : FlgCap = True
                trbX.Maximum = nStop
                dblVal = TheValues(trbX.Value)
        End Select
ReturnPoint:
        L_IgnoreClick = False
        If Err.Number <> 0 Then
            ErrBeep()
        End If
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Runs after every input, unit or mode change. Each row keeps the warning when its lookup
    ''' reports an error, so a partial failure still shows the rows that did compute.
    ''' </summary>
    Sub StartCalculation()

        'Calculate properties.
        'If L_Func=3 then use calculation in H2O3
        'If L_Func<>3 then use calculation in H2O2

        'Calculate and assign
        Dim bErrST As Boolean, bErrSP As Boolean, bErr As Boolean
        Dim ErrCode As Integer
        Dim dblTemp As Double, dblPres As Double
        Dim Stau As Double, Ypres As Double, Xtemp As Double, Dense As Double
        Dim hlqs As Double, svap As Double, Cpl As Double
        Dim xEnth As Double, xEntro As Double, xDens As Double, xHCap As Double
        Dim PhaseColor As System.Drawing.Color
        Dim sEAV As String = ""

        'Clear the previous values
        ClearValues()

        ' Only the presence of text is checked here; the numbers come from the stored L_Temp,
        ' L_Pres and L_Wetn.
        Select Case L_Func
            Case 1
                If txtP.Text = "" Then Exit Sub
                If txtX.Text = "" Then Exit Sub
            Case 2
                If txtT.Text = "" Then Exit Sub
                If txtX.Text = "" Then Exit Sub
            Case 3
                If txtT.Text = "" Then Exit Sub
                If txtP.Text = "" Then Exit Sub
            Case Else
                ErrBeep()
                Exit Sub
        End Select

        'Set the warning sign
        ClearValues(L_Warning)

        'Fill Units
        FillUnits()

        ' The given inputs are echoed in rows 0 to 2, and the row of the left-out input is
        ' blanked.
        Select Case L_Func
            Case 1
                'info from P3 & h (S and V unknown)
                lblV(0).Text = ""
                lblV(1).Text = Trim(Str(RoundAdv(L_Pres, 3)))
                lblV(2).Text = Trim(Str(RoundAdv(L_Wetn, 3)))
            Case 2
                'info from T3 & x (P and V unknown)
                lblV(0).Text = Trim(Str(RoundAdv(L_Temp, 3)))
                lblV(1).Text = ""
                lblV(2).Text = Trim(Str(RoundAdv(L_Wetn, 3)))
            Case 3
                'info from T3 & P3 (X and V unknown)
                lblV(0).Text = Trim(Str(RoundAdv(L_Temp, 3)))
                lblV(1).Text = Trim(Str(RoundAdv(L_Pres, 3)))
                lblV(2).Text = ""
        End Select

        'Get the Proper Vaporization Temperature [K]
        dblPres = RecalcP(L_UnitP, "PA", L_Pres)
        ' A true bErrST flag marks a failed lookup, and those fields then keep the warning. The
        ' margin is input temperature minus saturation temperature, both in the display unit.
        Stau = GetST(0, -1, dblPres, bErrST, False, 0)
        If Not bErrST Then
            ' Example: if GetST returns 373.15 K, the unit is K and the input is 380, row 3 shows
            ' 373.15 and row 5 shows 6.85.
            Stau = RecalcT("K", L_UnitT, Stau)
            lblV(3).Text = Trim(Str(RoundAdv(Stau, 3)))
            lblV(5).Text = Trim(Str(RoundAdv(L_Temp - Stau, 3)))
        End If

        'Get the Proper Saturation Pressure [Pa]
        dblTemp = RecalcT(L_UnitT, "K", L_Temp)
        ' bErrSP plays the same role for the saturation pressure.
        Ypres = GetSP(0, -2, dblTemp, bErrSP, False, 0)
        If Not bErrSP Then
            Ypres = RecalcP("PA", L_UnitP, Ypres)
            lblV(4).Text = Trim(Str(RoundAdv(Ypres, 3)))
            lblV(6).Text = Trim(Str(RoundAdv(L_Pres - Ypres, 3)))
        End If

        ' In mode 1 the point lies on the saturation line, so the saturation pressure row repeats
        ' the given pressure with margin 0 and the temperature margin is blanked; mode 2 mirrors
        ' this for temperature. Which rows show a result depends on bErrST in mode 1 and bErrSP in
        ' mode 2.
        Select Case L_Func
            Case 1
                lblV(0).Text = ""
                If Not bErrST Then
                    lblV(4).Text = Trim(Str(RoundAdv(L_Pres, 3)))
                    lblV(6).Text = "0"
                Else
                    lblV(4).Text = L_Warning
                    lblV(6).Text = L_Warning
                End If
                lblV(5).Text = ""
            Case 2
                lblV(1).Text = ""
                If Not bErrSP Then
                    lblV(3).Text = Trim(Str(RoundAdv(L_Temp, 3)))
                    lblV(5).Text = "0"
                Else
                    lblV(3).Text = L_Warning
                    lblV(5).Text = L_Warning
                End If
                lblV(6).Text = ""
            Case 3
                'Temperature and Pressure always OK for this option
                lblV(2).Text = ""
        End Select

        ' Mode 3 uses the routines ending in 3: their result is scaled by 1000 and their third
        ' argument returns a value later used as the quality for the phase, set to the missing
        ' marker when the call fails. The other modes pass the negated mode, the quality in %/100
        ' and an error flag.
        Select Case L_Func
            Case 3
                'Temp and Press given

                'Saturation Enthalpy [J/kg] 2017.01.23
                hlqs = GetEnthWater3(dblTemp, dblPres, xEnth, ErrCode, 0) * 1000
                bErr = IsValMissing(hlqs) Or ErrCode <> 0
                If bErr Then xEnth = G_MissValMark
            Case Else
                Xtemp = RecalcX(L_UnitX, "%/100", L_Wetn)
                hlqs = GetEnthWater(-L_Func, dblTemp, dblPres, Xtemp, 0, bErr, 0)
        End Select
        If Not bErr Then
            hlqs = RecalcSE("J/KG", L_UnitH, hlqs)
            lblV(7).Text = Trim(Str(RoundAdv(hlqs, 3)))
        End If

        Select Case L_Func
            Case 3
                'Temp and Press given

                'Saturation Entropy [J/kg/K] 2017.01.23
                svap = GetEntroWater3(dblTemp, dblPres, xEntro, ErrCode) * 1000
                ' Entropy failure is tested differently: a scaled result equal to -1, or a
                ' positive ErrCode.
                bErr = IsEQZero(svap + 1) Or ErrCode > 0
                If bErr Then xEntro = G_MissValMark

            Case Else
                Xtemp = RecalcX(L_UnitX, "%/100", L_Wetn)
                svap = GetEntroWater(-L_Func, dblTemp, dblPres, Xtemp, bErr)
        End Select

        If Not bErr Then
            svap = RecalcCP("J/KG/K", L_UnitE, svap)
            lblV(8).Text = Trim(Str(RoundAdv(svap, 3)))
        End If

        Select Case L_Func
            Case 3
                'Temp and Press given

                'Saturation Densities [kg/m3] 2017.01.23
                Dense = GetDensWater3(dblTemp, dblPres, xDens, ErrCode)
                ' The density result is used without the factor of 1000 applied to the other three
                ' properties.
                bErr = IsValMissing(Dense) Or ErrCode <> 0
                If bErr Then xDens = G_MissValMark
            Case Else
                Xtemp = RecalcX(L_UnitX, "%/100", L_Wetn)
                Dense = GetDensWater(-L_Func, dblTemp, dblPres, Xtemp, 0, bErr)
        End Select

        If Not bErr Then
            Dense = RecalcD("KG/M^3", L_UnitD, Dense)
            ' Densities of magnitude 0.01 or less in the display unit are shown with six decimals
            ' instead of three, so small values are not shown as 0.
            If Math.Abs(Dense) > 0.01 Then
                lblV(9).Text = Trim(Str(RoundAdv(Dense, 3)))
            Else
                lblV(9).Text = Trim(Str(RoundAdv(Dense, 6)))
            End If
        End If

        Select Case L_Func
            Case 3
                'Temp and Press given

                'Saturation Heat Capacities [J/kg/K]
                Cpl = GetHCapacWater3(dblTemp, dblPres, xHCap, ErrCode) * 1000
                bErr = IsValMissing(Cpl) Or ErrCode <> 0
                If bErr Then xHCap = G_MissValMark
            Case Else
                Xtemp = RecalcX(L_UnitX, "%/100", L_Wetn)
                Cpl = GetHCapacWater(-L_Func, dblTemp, dblPres, Xtemp, bErr)
        End Select
        If Not bErr Then
            Cpl = RecalcCP("J/KG/K", L_UnitCP, Cpl)
            lblV(10).Text = Trim(Str(RoundAdv(Cpl, 3)))
        End If

        ' In mode 3 the phase quality is the first available estimate in the order enthalpy,
        ' density, entropy, heat capacity; when all four are missing the marker is passed and the
        ' phase reads Unknown.
        Select Case L_Func
            Case 3
                If (IsValMissing(xEnth) And IsValMissing(xEntro) And IsValMissing(xDens) And IsValMissing(xHCap)) Then
                    Xtemp = G_MissValMark
                ElseIf Not IsValMissing(xEnth) Then
                    Xtemp = xEnth
                ElseIf Not IsValMissing(xDens) Then
                    Xtemp = xDens
                ElseIf Not IsValMissing(xEntro) Then
                    Xtemp = xEntro
                Else
                    Xtemp = xHCap
                End If
            Case Else
                Xtemp = RecalcX(L_UnitX, "%/100", L_Wetn)
                If txtX.Text = "" Then Xtemp = G_MissValMark
        End Select

        ' Mode 1 has no temperature input, so the phase uses the saturation temperature; Stau is
        ' in the display unit at this point and is converted back to kelvin.
        If L_Func = 1 And Not bErrST Then dblTemp = RecalcT(L_UnitT, "K", Stau)
        SetPhaseAndColor(dblTemp, Xtemp, sEAV, PhaseColor)
        lblV(11).Text = sEAV.ToUpper
        lblV(11).ForeColor = PhaseColor
    End Sub

    ''' <summary>
    ''' X at or below 0 gives "Steam", X at or above 1 gives "Water", anything between gives
    ''' "Mixed", and a missing X gives "Unknown" with a beep. T is in kelvin: above 647.096 "Steam"
    ''' becomes "Supecrit", and between 41.17 and 273.15 "Water" becomes "Ice". The caller shows the
    ''' label in upper case.
    ''' </summary>
    Sub SetPhaseAndColor(ByVal T As Double, _
                         ByVal X As Double, _
                         ByRef Phase As String, _
                         ByRef FColor As System.Drawing.Color)

        If IsValMissing(X) Then
            Phase = "Unknown"
            FColor = DarkGray
            ErrBeep()
        ElseIf IsLEZero(X) Then
            Phase = "Steam"
            FColor = DarkRed
            If T > 647.096 Then Phase = "Supecrit"
        ElseIf IsGEZero(X - 1) Then
            Phase = "Water"
            If T > 41.17 And T < 273.15 Then Phase = "Ice"
            FColor = DarkBlue
        Else
            Phase = "Mixed"
            FColor = Black
        End If
    End Sub

End Class
End Namespace
