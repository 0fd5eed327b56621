' Helpers for the schema editor, in one partial module. They scale the stored drawing coordinates
' about a fixed point. They also measure text, read the default printer name, convert bitmaps to
' and from PNG bytes, and convert between points, pixels and font design units. Other helpers
' build string tables for the grids that show preprocessed and compared variables. The last group
' hit-tests schema objects against a pixel rectangle and draws their selection handles. All of
' these share the GUI coordinate arrays, the ZM zoom and view state, and the BDT data. The hit
' tests convert world coordinates to pixels through ZM.X1, ZM.Y1, ZM.FactX and ZM.FactY, so ZM
' must be set before they run.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Drawing.Printing
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Windows.Forms
Imports System.Drawing

Namespace Torlafen.Net
Partial Module M18_GUI

    ''' <summary>
    ''' Every point moves as p' = (p - pivot) * factor + pivot, so the pivot (dblDeltaX, dblDeltaY)
    ''' stays fixed. For example, x=30 with pivot 10 and factor 2 gives (30-10)*2+10 = 50. When
    ''' intWhat is 1, only the four X1I..Y2I values are scaled and the sub returns. When it is 2,
    ''' those values are scaled and then every object as well. When it is 0 or any other value, only
    ''' the objects are scaled.
    ''' </summary>
    Public Sub ResizeSchema(intWhat As Integer, dblNewFact As Double, dblDeltaX As Double, dblDeltaY As Double)
        'ridimensiona lo schema in fase di modifica o visualizzazione
        Dim i As Integer
        Dim j As Integer
        Select Case intWhat
            Case 0

            Case 1 'nodo
                With GUI
                    .X1I = (.X1I - dblDeltaX) * dblNewFact + dblDeltaX
                    .Y1I = (.Y1I - dblDeltaY) * dblNewFact + dblDeltaY
                    .X2I = (.X2I - dblDeltaX) * dblNewFact + dblDeltaX
                    .Y2I = (.Y2I - dblDeltaY) * dblNewFact + dblDeltaY
                End With
                Exit Sub

            Case 2 'exchanger, md, pump
                With GUI
                    .X1I = (.X1I - dblDeltaX) * dblNewFact + dblDeltaX
                    .Y1I = (.Y1I - dblDeltaY) * dblNewFact + dblDeltaY
                    .X2I = (.X2I - dblDeltaX) * dblNewFact + dblDeltaX
                    .Y2I = (.Y2I - dblDeltaY) * dblNewFact + dblDeltaY
                End With

        End Select
        ' Scales every object collection. Descriptions have one anchor point, nodes have two
        ' corners, streams have a start point plus the segments of their polyline, and exchangers
        ' have a centre and a radius.
        With GUI
            For i = 1 To BDT.Com.n
                .X1D(i) = (.X1D(i) - dblDeltaX) * dblNewFact + dblDeltaX
                .Y1D(i) = (.Y1D(i) - dblDeltaY) * dblNewFact + dblDeltaY
            Next i
            'nodi
            For i = 1 To BDT.Node.n
                .X1N(i) = (.X1N(i) - dblDeltaX) * dblNewFact + dblDeltaX
                .Y1N(i) = (.Y1N(i) - dblDeltaY) * dblNewFact + dblDeltaY
                .X2N(i) = (.X2N(i) - dblDeltaX) * dblNewFact + dblDeltaX
                .Y2N(i) = (.Y2N(i) - dblDeltaY) * dblNewFact + dblDeltaY
            Next i
            'streams
            For i = 1 To BDT.Strm.n
                .X1S(i) = (.X1S(i) - dblDeltaX) * dblNewFact + dblDeltaX
                .Y1S(i) = (.Y1S(i) - dblDeltaY) * dblNewFact + dblDeltaY
                ' PPL(i) is used as the number of stored segments of stream i; when it is zero,
                ' only the start point is scaled.
                For j = 1 To .PPL(i)
                    .X1F(i, j) = (.X1F(i, j) - dblDeltaX) * dblNewFact + dblDeltaX
                    .Y1F(i, j) = (.Y1F(i, j) - dblDeltaY) * dblNewFact + dblDeltaY
                    .X2F(i, j) = (.X2F(i, j) - dblDeltaX) * dblNewFact + dblDeltaX
                    .Y2F(i, j) = (.Y2F(i, j) - dblDeltaY) * dblNewFact + dblDeltaY
                Next j
            Next i
            'exchangers, md, pumps
            For i = 1 To BDT.Exch.n
                .xCTR(i) = (.xCTR(i) - dblDeltaX) * dblNewFact + dblDeltaX
                .yCTR(i) = (.yCTR(i) - dblDeltaY) * dblNewFact + dblDeltaY
                ' The radius is a length, not a position, so it is only multiplied. For example,
                ' r=5 with factor 2 gives 10, wherever the pivot is.
                .rCirc(i) = .rCirc(i) * dblNewFact
            Next i

        End With
    End Sub

    ''' <summary>
    ''' Measures through the shared Graphics object gr, which must already exist, so W and H are in
    ''' gr's current units. The temporary font is disposed once the size has been read.
    ''' </summary>
    Public Sub MeasureText(FName As String, FSize As Single, Text As String, ByRef W As Single, ByRef H As Single)
        'calcola le dimensioni di un testo se passato con un certo carattere
        Dim f As Font = New Font(FName, FSize)
        Dim size As SizeF = gr.MeasureString(Text, f)
        W = size.Width
        H = size.Height
        f.Dispose()
    End Sub

    ''' <summary>
    ''' A new PrinterSettings instance describes the default printer. Any exception while reading
    ''' its name yields an empty string.
    ''' </summary>
    Public Function DefaultPrinterName() As String
        'restituisce il nome della stampante di default 
        Dim oPS As New System.Drawing.Printing.PrinterSettings
        Try
            DefaultPrinterName = oPS.PrinterName
        Catch ex As System.Exception
            DefaultPrinterName = ""
        Finally
            oPS = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Always encodes as PNG, whatever the source format was. The bitmap itself is only read, even
    ''' though it is passed ByRef.
    ''' </summary>
    Public Function BmpToBytes(ByRef bm As System.Drawing.Bitmap) As Byte()
        Dim oMemoryStream As New System.IO.MemoryStream
        bm.Save(oMemoryStream, System.Drawing.Imaging.ImageFormat.Png)
        BmpToBytes = oMemoryStream.ToArray
        oMemoryStream.Flush()
        oMemoryStream.Dispose()
    End Function

    ''' <summary>
    ''' Decodes image bytes of any format that GDI+ reads into a Bitmap.
    ''' </summary>
    Public Function BytesToBmp(imgByteArray() As Byte) As Bitmap
        Dim mstream As System.IO.MemoryStream = New MemoryStream(imgByteArray, 0, imgByteArray.Length)
        mstream.Write(imgByteArray, 0, imgByteArray.Length)
        Dim src As Bitmap = New Bitmap(mstream)
        ' A Bitmap built from a stream needs that stream for its whole life. Copying into a new
        ' Bitmap lets both the stream and the source image be disposed before returning.
        Dim bm As Bitmap = New Bitmap(src)
        src.Dispose()
        mstream.Flush()
        mstream.Dispose()
        Return bm

    End Function

    ''' <summary>
    ''' Renders the control into a bitmap of its full width and height, using DisplayRectangle as
    ''' the target area, and returns the PNG bytes.
    ''' </summary>
    Public Function ControlBmpToBytes(control As Control) As Byte()
        Dim bm As Bitmap = New Bitmap(control.Width, control.Height)
        control.DrawToBitmap(bm, control.DisplayRectangle)
        Dim oMemoryStream As New System.IO.MemoryStream
        bm.Save(oMemoryStream, System.Drawing.Imaging.ImageFormat.Png)
        ControlBmpToBytes = oMemoryStream.ToArray
        oMemoryStream.Flush()
        oMemoryStream.Dispose()
        bm.Dispose()
    End Function

    ''' <summary>
    ''' There are 72 points per inch, so pixels = dpi * points / 72. For example, 12 pt at 96 dpi
    ''' gives 16 px.
    ''' </summary>
    Private Function GetPixelsFromPoints(points As Single, dpi As Single) As Single
        Return dpi * points / 72.0F
    End Function

    ''' <summary>
    ''' Converting to pixels and then dividing by dpi reduces to points / 72. For example, 36 pt
    ''' gives 0.5 in at any dpi.
    ''' </summary>
    Private Function GetInchesFromPoints(points As Single, dpi As Single) As Single
        Dim pixels = GetPixelsFromPoints(points, dpi)
        Return pixels / dpi
    End Function

    ''' <summary>
    ''' The ratio is em size in pixels divided by em height in design units. For example, a 12 pt
    ''' font at 96 dpi is 16 px; with an em height of 2048 the ratio is 0.0078125, so 1024 units
    ''' give 8 px. Font.Size is treated as points here.
    ''' </summary>
    Private Function GetPixelsFromDesignUnits(designUnits As Single, font As Font, dpi As Single) As Single
        Dim emSizePixels As Single = GetPixelsFromPoints(font.Size, dpi)
        Dim ratio As Single = emSizePixels / font.FontFamily.GetEmHeight(font.Style)
        Return designUnits * ratio
    End Function

    ''' <summary>
    ''' Inverse of GetPixelsFromPoints. For example, 16 px at 96 dpi gives 12 pt.
    ''' </summary>
    Private Function GetPointsFromPixels(pixels As Single, dpi As Single) As Single
        Return pixels * 72.0F / dpi
    End Function

    ''' <summary>
    ''' The input value comes from the solver copy (VarSolv) and the output value and absolute error
    ''' come from Var, all rounded through Round4. If the solver copy marks the variable as NN, the
    ''' output text becomes the NN marker. The unit falls back to the task unit of VarTP when
    ''' VarUnit is empty.
    ''' </summary>
    Public Sub VariableInfo(ByRef Var As TypeV, ByRef VarSolv As TypeV, VarPos As Integer,
                            VarTP As String, VarUnit As String, ByRef Tp As String, ByRef InpVal As String, ByRef OutVal As String,
                            ByRef AbsErr As String, ByRef Unit As String)
        'restituisce a GV_Mod le info per la variabile iniziale e finale
        InpVal = Round4(VarSolv.InV(VarPos))
        OutVal = Round4(Var.OutV(VarPos))
        AbsErr = Round4(Var.AbsErr(VarPos))
        If VarSolv.Tp(VarPos) = ValTP.NN Then OutVal = ValTP.NN
        Tp = Var.Tp(VarPos)
        Unit = VarUnit
        If Unit = "" Then Unit = GetTaskUnit(VarTP, False)

    End Sub

    Public Sub EnthalpyInfo(StrmPos As Integer, FuncPos As Integer, TempPos As Integer, PresPos As Integer,
                            WetnPos As Integer, ByRef Tp As String, ByRef InpVal As String, ByRef OutVal As String,
                            ByRef AbsErr As String, ByRef Unit As String)
        'restituisce a GV_Mod le info per la variabile iniziale e finale
        Dim SEUNit As String
        Dim lngModel As Integer
        Dim Temp1 As Double, Pres1 As Double, Wetn1 As Double, ENL1 As Double
        Dim Temp2 As Double, Pres2 As Double, Wetn2 As Double, ENL2 As Double
        Dim Err1 As Boolean, Err2 As Boolean
        Dim InpString As String
        Dim OutString As String

        SEUNit = GetTaskUnit("SE", False)

        ' The input state is read from BDT_Solv inputs and the output state from BDT outputs. Both
        ' are converted to kelvin, pascal and fraction before the enthalpy calls, and the results
        ' are then converted from the base SE unit to the display SE unit.
        Temp1 = GetKelvin(BDT.U.Temp, BDT_Solv.T.InV(TempPos), 0, 1)
        Pres1 = GetPascal(BDT.U.Pres, BDT_Solv.P.InV(PresPos), 0, 1)
        Wetn1 = GetFraction(BDT.U.Wetn, BDT_Solv.X.InV(WetnPos), 1)
        ENL1 = GetStrmEnthX(StrmPos, FuncPos, Temp1, Pres1, Wetn1, Err1, True, False)
        If Not Err1 Then ENL1 = RecalcSE(BaseUnit("SE"), SEUNit, ENL1)
        Temp2 = GetKelvin(BDT.U.Temp, BDT.T.OutV(TempPos), 0, 1)
        Pres2 = GetPascal(BDT.U.Pres, BDT.P.OutV(PresPos), 0, 1)
        Wetn2 = GetFraction(BDT.U.Wetn, BDT.X.OutV(WetnPos), 1)

        'enthalpia calc usando modello per streams
        lngModel = BDT.ConcBas(BDT.MS(StrmPos))
        ' When the stream's model differs from BalBas, the output enthalpy is computed under
        ' BalBas. This block and the matching one after the second call both call SwapVirtValues
        ' and set the ConcBas entry, the second one putting back lngModel.
        If lngModel <> BDT.BalBas Then
            SwapVirtValues()
            BDT.ConcBas(BDT.MS(StrmPos)) = BDT.BalBas
        End If

        ENL2 = GetStrmEnthX(StrmPos, FuncPos, Temp2, Pres2, Wetn2, Err2, False, False)
        If Not Err2 Then ENL2 = RecalcSE(BaseUnit("SE"), SEUNit, ENL2)

        'RESTORE BALANCE
        If lngModel <> BDT.BalBas Then
            SwapVirtValues()
            BDT.ConcBas(BDT.MS(StrmPos)) = lngModel
        End If

        ' A failed input calculation marks the type as NN, but its rounded value is still shown. A
        ' failed output calculation leaves the output text empty. No absolute error is reported
        ' for enthalpy.
        Tp = ValTP.No
        InpString = Round4(ENL1)
        If Err1 Then Tp = ValTP.NN
        OutString = Round4(ENL2)
        If Err2 Then OutString = ""

        InpVal = InpString
        OutVal = OutString
        AbsErr = ""
        Unit = SEUNit

    End Sub

    ''' <summary>
    ''' Counts the enabled view flags. Row ends on the last enabled one, in the order flow=1,
    ''' temp=2, pres=3, wetn=4; for example, Temp and Wetn give 2 with Row=4. ViewAll overrides both
    ''' to -1. With no flags set, the result is 0 and Row is left unchanged.
    ''' </summary>
    Public Function HowManyVariables(ByRef Row As Integer) As Integer
        'restituisce il numerop di proprietà che modifica 
        Dim Res As Integer = 0
        If ZM.ViewFlow Then
            Res += 1
            Row = 1
        End If
        If ZM.ViewTemp Then
            Res += 1
            Row = 2
        End If
        If ZM.ViewPres Then
            Res += 1
            Row = 3
        End If
        If ZM.ViewWetn Then
            Res += 1
            Row = 4
        End If
        If ZM.ViewAll Then
            Res = -1
            Row = -1
        End If
        HowManyVariables = Res

    End Function

    ''' <summary>
    ''' Only widens the ZM limits to include the given box and never shrinks them, so the limits
    ''' must be reset before a new pass over the objects.
    ''' </summary>
    Public Sub UpdateLimits(LimX1 As Double, LimY1 As Double, LimX2 As Double, LimY2 As Double)
        'aggiorna i limiti del grid degli oggetti 
        If ZM.LimX1 > LimX1 Then ZM.LimX1 = LimX1
        If ZM.LimY1 > LimY1 Then ZM.LimY1 = LimY1
        If ZM.LimX2 < LimX2 Then ZM.LimX2 = LimX2
        If ZM.LimY2 < LimY2 Then ZM.LimY2 = LimY2

    End Sub

    ''' <summary>
    ''' Uses the full bounds of the primary screen in pixels; other monitors and the taskbar area
    ''' are not considered.
    ''' </summary>
    Public Sub ScreenResolution(ByRef Width As Integer, ByRef Height As Integer)
        'restituisce la risoluzione dello schermo
        Width = Screen.PrimaryScreen.Bounds.Width
        Height = Screen.PrimaryScreen.Bounds.Height

    End Sub

    ''' <summary>
    ''' Returns Nothing when VarTP has no preprocessors. Otherwise it builds a table with rows 0..10
    ''' and one column per preprocessed variable, in ID order. The rows are: 0 kind or stream
    ''' symbol, 1 ID, 2 description, 3 original type, 4 original value, 5 error, 6 unit, 7
    ''' preprocessor ID, 8 new value, 9 difference, 10 percent difference.
    ''' </summary>
    Public Function GetDataPreproc(VarTP As String, TypV As TypeV, OrigTypV As TypeV, Optional Idx2 As Integer = 0) As String(,)
        'restituisce i valori preprocessati della variabile passata
        Dim Res As String(,)
        Dim i As Integer
        Dim ii As Integer
        Dim j As Integer
        Dim jj As Integer
        Dim PrepIdx As Integer
        Dim v As Single
        Dim uMis As String
        Dim PrepUsed As Boolean
        Dim SortIDV As Integer() = {}

        'verifica se esistono preprocessor
        PrepUsed = IsPrepUsed(VarTP)
        If Not PrepUsed Then Exit Function

        ' Columns 0..n are reserved up front, which is enough because each variable adds at most
        ' one column; the array is trimmed once the loop ends.
        ReDim Res(10, TypV.n)
        jj = -1
        'riordina le variabili se necessario
        If TypV.n > 0 Then SortVector(1, TypV.ID, SortIDV)
        For i = 1 To TypV.n
            ii = SortIDV(i)
            j = GetVarPos(VarTP, TypV.ID(ii), "")
            If IsVarPrep(VarTP, j, 0) Then
                PrepIdx = GetPrepIdx(VarTP, j, 0)
                jj += 1
                Res(0, jj) = VarTP
                If VarTP = "S" Then Res(0, jj) = GetStrmSymbol(ii)
                Res(1, jj) = TypV.ID(ii)
                Res(2, jj) = TypV.Desc(ii)
                uMis = GetVarUnit(VarTP, j)
                If VarTP = "V" Then uMis = "1"
                v = TypV.MErr(ii)
                Res(3, jj) = OrigTypV.Tp(ii)
                Res(4, jj) = CSng(OrigTypV.InV(ii)).ToString
                Res(5, jj) = IIf(OrigTypV.Tp(ii) <> ValTP.n, v, "").ToString
                Res(6, jj) = uMis
                ' A leading minus in the error text is turned into a percent without the sign, for
                ' example "-5" becomes "5%".
                If InStr(Res(5, jj) & " ", "-") = 1 Then Res(5, jj) = Mid(Res(5, jj), 2) & "%"
                Res(7, jj) = BDT.UDE.ID(PrepIdx)
                Res(8, jj) = CSng(TypV.InV(ii)).ToString
                Res(9, jj) = CSng(TypV.InV(ii) - OrigTypV.InV(ii)).ToString
                Res(10, jj) = ""
                '
                Dim uTot As Double = (TypV.InV(ii) + OrigTypV.InV(ii)) / 2
                If IsNonZero(uTot) Then
                    uTot = (TypV.InV(ii) - OrigTypV.InV(ii)) / uTot * 100
                    Res(10, jj) = Round(uTot) & "%"
                End If
            End If
        Next i
        ' When nothing was preprocessed, jj stays -1 and the untrimmed array with n+1 empty
        ' columns is returned.
        If jj > -1 Then ReDim Preserve Res(10, jj)
        GetDataPreproc = Res

    End Function

    ''' <summary>
    ''' Same table as GetDataPreproc, for components. Each component can add one column per stream
    ''' through DataPreprocComps, so the array may grow past its first n+1 columns.
    ''' </summary>
    Public Function GetDataPreprocC(TypV As TypeC, OrigTypV As TypeC, Optional Idx2 As Integer = 0) As String(,)
        'VARIABILITà: "X" puo essere "Temp", "Pres" o "Cx" o "F"
        Dim Res As String(,)
        Dim VarTP As String = "C"
        Dim PrepUsed As Boolean
        Dim i, ii, i1, jj, PrepIdx As Integer
        Dim SortIDV As Integer() = {}

        'verifica se esistono preprocessor
        PrepUsed = IsPrepUsed(VarTP)
        If Not PrepUsed Then Exit Function

        ReDim Res(10, TypV.n)
        jj = -1
        'riordina le variabili se necessario
        If TypV.n > 0 Then SortVector(1, TypV.ID, SortIDV)
        For ii = 1 To TypV.n
            i = SortIDV(ii)
            ' Components are looked up by ID through the third argument of GetVarPos, not the
            ' second.
            i1 = GetVarPos(VarTP, "", TypV.ID(i))
            DataPreprocComps(VarTP, i1, TypV, OrigTypV, jj, Res)
        Next ii
        If jj > -1 Then ReDim Preserve Res(10, jj)
        GetDataPreprocC = Res
    End Function

    ''' <summary>
    ''' Appends one column per stream where component CompPos is preprocessed; jj is shared with the
    ''' caller and the array is grown when an appended column needs more room.
    ''' </summary>
    Public Sub DataPreprocComps(VarTP As String, CompPos As Integer, TypV As TypeC, OrigTypV As TypeC,
                                ByRef jj As Integer, ByRef DataPreproc As String(,))
        'VARIABILITà: "X" puo essere "Temp", "Pres" o "Cx" o "F"
        Dim j As Integer
        Dim j1 As Integer
        Dim PrepIdx As Integer
        Dim v As Single
        Dim uMis As String
        ' Any type other than "C" leaves jj and the array unchanged.
        If VarTP <> "C" Then Exit Sub
        For j = 1 To BDT.Strm.n
            j1 = j
            If IsVarPrep("C", j1, CompPos) Then
                PrepIdx = GetPrepIdx("C", j1, CompPos)
                jj = jj + 1
                ' Grows one column at a time. ReDim Preserve can only change the last dimension,
                ' so the caller must have sized the first dimension as 0..10.
                If jj > UBound(DataPreproc, 2) Then ReDim Preserve DataPreproc(10, jj)
                DataPreproc(0, jj) = "C<S>"
                ' The label takes the form componentID<streamID>, so a component shows once per
                ' preprocessed stream.
                DataPreproc(1, jj) = TypV.ID(CompPos) & "<" & BDT.Strm.ID(j1) & ">" 'label
                DataPreproc(2, jj) = TypV.Desc(CompPos)
                uMis = GetVarUnit("C", CompPos)
                v = TypV.MErr(j1, CompPos)
                DataPreproc(3, jj) = OrigTypV.Tp(j1, CompPos)
                DataPreproc(4, jj) = CSng(OrigTypV.InV(j1, CompPos)).ToString
                DataPreproc(5, jj) = IIf(OrigTypV.Tp(j1, CompPos) <> ValTP.n, v, "").ToString
                DataPreproc(6, jj) = uMis
                If InStr(DataPreproc(5, jj) & " ", "-") = 1 Then DataPreproc(5, jj) = Mid(DataPreproc(5, jj), 2) & "%"
                DataPreproc(7, jj) = BDT.UDE.ID(PrepIdx)
                DataPreproc(8, jj) = CSng(TypV.InV(j1, CompPos)).ToString
                DataPreproc(9, jj) = CSng(TypV.InV(j1, CompPos) - OrigTypV.InV(j1, CompPos)).ToString
                DataPreproc(10, jj) = ""
                '
                Dim uTot As Double = (TypV.InV(j1, CompPos) + OrigTypV.InV(j1, CompPos)) / 2
                If IsNonZero(uTot) Then
                    uTot = (TypV.InV(j1, CompPos) - OrigTypV.InV(j1, CompPos)) / uTot * 100
                    DataPreproc(10, jj) = Round(uTot) & "%"
                End If
            End If
        Next j

    End Sub

    ''' <summary>
    ''' Unlike the preprocessing tables, this one has a column for every variable, in ID order. Rows
    ''' 0..5 hold the current ID, description, type, value, error and unit. Rows 6..9 hold the
    ''' original type, value, error and unit parsed from OrigSet, and row 10 holds the change flags.
    ''' </summary>
    Public Function GetDataComparison(VarTP As String, ByRef TypV As TypeV) As String(,)
        'determina i valori da passare al ValGrid
        Dim i As Integer
        Dim ii As Integer
        Dim j As Integer
        Dim jj As Integer
        Dim v As Single
        Dim vo As Double
        Dim verO As Double
        Dim uMis As String = ""
        Dim tpOrig As String = ""
        Dim uMisOrig As String = ""
        Dim CommNote As String = ""
        Dim Res As String(,)
        Dim SortIDV As Integer() = {}

        ReDim Res(10, TypV.n)
        jj = -1
        If TypV.n > 0 Then SortVector(1, TypV.ID, SortIDV)

        For i = 1 To TypV.n
            ii = SortIDV(i)
            j = GetVarPos(VarTP, TypV.ID(ii), "")
            v = TypV.MErr(ii)
            uMis = GetVarUnit(VarTP, j)
            If VarTP = "V" Then uMis = "1"
            jj += 1
            Res(0, jj) = TypV.ID(ii)
            Res(1, jj) = TypV.Desc(ii)
            Res(2, jj) = TypV.Tp(ii)
            ' Whatever GetDelim returns is replaced by a dot, so numbers in the grid use a dot as
            ' decimal separator.
            Res(3, jj) = CSng(TypV.InV(ii)).ToString.Replace(GetDelim, ".") 'assicurarsi che sia SEMPRE punto decimale
            Res(4, jj) = IIf(TypV.Tp(ii) <> ValTP.n, v, "").ToString.Replace(GetDelim, ".")
            Res(5, jj) = uMis
            If InStr(Res(4, jj) & " ", "-") = 1 Then Res(4, jj) = Mid(Res(4, jj), 2) & "%"
            Res(6, jj) = ""
            Res(7, jj) = ""
            Res(8, jj) = ""
            Res(9, jj) = ""
            Res(10, jj) = ""
            ' Rows 6..10 are filled only for variables that carry an OrigSet string; the others
            ' keep blanks.
            If TypV.OrigSet(ii) <> "" Then
                DemountOrigSet(TypV.OrigSet(ii), tpOrig, vo, verO, uMisOrig)
                ' The variable v is reused for the original error, so the current error must
                ' already be written before this point.
                v = verO
                'VariabileOrig
                Res(6, jj) = tpOrig
                Res(7, jj) = CSng(vo).ToString.Replace(GetDelim, ".") 'assicurarsi che sia SEMPRE punto decimale
                Res(8, jj) = IIf(tpOrig <> ValTP.n, v, "").ToString.Replace(GetDelim, ".")
                Res(9, jj) = uMisOrig
                If InStr(Res(8, jj) & " ", "-") = 1 Then Res(8, jj) = Mid(Res(8, jj), 2) & "%"
                'COMMENTI
                CommNote = ""
                ' Each difference adds a flag followed by two spaces: T! type, V! value, E! error,
                ' U! unit. For example, a changed type and unit give "T!  U!  ". Values are
                ' compared at single precision, and errors are compared as formatted text after
                ' the percent conversion.
                If TypV.Tp(ii) <> tpOrig Then CommNote += "T!  " 'tipo variabile
                If CSng(TypV.InV(ii)) <> CSng(vo) Then CommNote += "V!  " 'valore
                If Res(4, jj) <> Res(8, jj) Then CommNote += "E!  " 'errore
                If uMis <> uMisOrig Then CommNote += "U!  " 'unita di misura
                Res(10, jj) = CommNote
            End If
        Next i
        GetDataComparison = Res

    End Function

    ''' <summary>
    ''' Reads an original setting from its separators: type before ":"; for type M, value and error
    ''' separated by a further ":"; unit between "[" and "]". The whole string is upper-cased first,
    ''' so units come back in capitals. On any failure Tp stays empty.
    ''' </summary>
    Public Sub DemountOrigSet(Orig As String, ByRef Tp As String, ByRef TheVal As Double, ByRef TheErr As Double,
                              ByRef MUnit As String)
        Dim xType As String = ""
        Dim xVal As String = ""
        Dim xErr As String = ""
        Dim xUnit As String = ""
        Dim Vval As Double
        Dim Verr As Double
        Tp = ""
        TheVal = 0
        TheErr = 0
        MUnit = ""
        If InStr(Orig, ":") = 0 Then Exit Sub 'invalid format
        'tipo
        LineSplitting(UCase(Orig), ":", xType, xVal)
        If xType = "" OrElse xVal = "" Then Exit Sub 'invalid format
        ' Only the first character counts as the type; the added space keeps Left defined for a
        ' short string.
        xType = Left(xType & " ", 1)
        If xType = ValTP.M Then
            'vale il secondo decimale dell'errore
            LineSplitting(xVal, ":", xVal, xErr)
            LineSplitting(xErr, "[", xErr, xUnit)
            If xErr = "" Then Exit Sub
            If Not IsAppDbl(xErr, Verr) Then Exit Sub
        Else
            LineSplitting(xVal, "[", xVal, xUnit)
        End If
        'value
        LineSplitting(xUnit, "]", xUnit, "")
        ' The unit is set before the value is checked, so a bad value still returns the unit with
        ' an empty Tp. For non-M types the error stays 0.
        MUnit = xUnit
        If Not IsAppDbl(xVal, Vval) Then Exit Sub

        'OK
        Tp = xType
        TheVal = Vval
        TheErr = Verr
        MUnit = xUnit

    End Sub

    ''' <summary>
    ''' Converts the node's corners to pixels as (world - ZM.X1) * ZM.FactX and likewise for Y. The
    ''' node counts as inside when any of its four corners lies within the rectangle, bounds
    ''' included; only corners are tested. The rectangle must have X1&lt;=X2 and Y1&lt;=Y2.
    ''' </summary>
    Public Function IsNodeInside(NodePos As Integer, X1 As Single, Y1 As Single, X2 As Single, Y2 As Single,
                                 Optional DrawHandles As Boolean = True) As Boolean
        'restituisce true se il nodo entra anche parzialmente nel blocco
        Dim Res As Boolean
        Dim NX1 As Single
        Dim NY1 As Single
        Dim NX2 As Single
        Dim NY2 As Single
        With GUI
            NX1 = (.X1N(NodePos) - ZM.X1) * ZM.FactX
            NY1 = (.Y1N(NodePos) - ZM.Y1) * ZM.FactY
            NX2 = (.X2N(NodePos) - ZM.X1) * ZM.FactX
            NY2 = (.Y2N(NodePos) - ZM.Y1) * ZM.FactY
            If NX1 >= X1 And NX1 <= X2 And NY1 >= Y1 And NY1 <= Y2 Then Res = True
            If NX2 >= X1 And NX2 <= X2 And NY1 >= Y1 And NY1 <= Y2 Then Res = True
            If NX1 >= X1 And NX1 <= X2 And NY2 >= Y1 And NY2 <= Y2 Then Res = True
            If NX2 >= X1 And NX2 <= X2 And NY2 >= Y1 And NY2 <= Y2 Then Res = True
            ' A hit also draws the selection handles, unless DrawHandles is False.
            If Res And DrawHandles Then DrawNodeHandles(NodePos)
        End With
        IsNodeInside = Res

    End Function

    ''' <summary>
    ''' A centre inside the rectangle is a hit, bounds included. Otherwise the rectangle is widened
    ''' by the radius in pixels and tested with strict bounds. For example, radius 4 with FactX 2
    ''' and FactY 3 gives 4*(2+3)/2 = 10 px. The bounds are passed ByVal, so the widening stays
    ''' local.
    ''' </summary>
    Public Function IsExchInside(ExchPos As Integer, X1 As Single, Y1 As Single, X2 As Single, Y2 As Single,
                                 Optional DrawHandles As Boolean = True) As Boolean
        'restituisce true se l'exchanger entra anche parzialmente nel blocco
        Dim Res As Boolean
        Dim CX As Single
        Dim cY As Single
        Dim r As Single
        With GUI
            CX = (.xCTR(ExchPos) - ZM.X1) * ZM.FactX
            cY = (.yCTR(ExchPos) - ZM.Y1) * ZM.FactY
            If CX >= X1 And CX <= X2 And cY >= Y1 And cY <= Y2 Then
                Res = True
            Else
                'sposto leggermente i limiti
                r = .rCirc(ExchPos) * (ZM.FactX + ZM.FactY) / 2
                X1 -= r
                X2 += r
                Y1 -= r
                Y2 += r
                If CX > X1 And CX < X2 And cY > Y1 And cY < Y2 Then Res = True
            End If
            If Res And DrawHandles Then DrawExchHandles(ExchPos)
        End With
        IsExchInside = Res

    End Function

    Public Function IsDescInside(DescPos As Integer, X1 As Single, Y1 As Single, X2 As Single, Y2 As Single,
                                 Optional DrawHandles As Boolean = True) As Boolean
        'restituisce true se il description block entra anche parzialmente nel blocco
        Dim i As Integer
        Dim Res As Boolean
        Dim xD1 As Single
        Dim yD1 As Single
        Dim xD2 As Single
        Dim yD2 As Single

        ' The frame corners come from DescFramePosition and are compared with the rectangle
        ' directly, without the ZM conversion used for nodes and exchangers.
        DescFramePosition(DescPos, i, xD1, yD1, xD2, yD2)

        'esamina gli angoli del blocco
        If xD1 >= X1 And xD1 <= X2 And yD1 >= Y1 And yD1 <= Y2 Then Res = True
        If xD2 >= X1 And xD2 <= X2 And yD1 >= Y1 And yD1 <= Y2 Then Res = True
        If xD1 >= X1 And xD1 <= X2 And yD2 >= Y1 And yD2 <= Y2 Then Res = True
        If xD2 >= X1 And xD2 <= X2 And yD2 >= Y1 And yD2 <= Y2 Then Res = True
        If Res And DrawHandles Then DrawDescHandles(DescPos)
        IsDescInside = Res

    End Function

    ''' <summary>
    ''' Strip is twice NodeStrip, and the corners are pushed out by half a strip, so each square is
    ''' centred on a node corner. For example, NodeStrip 3 gives 6x6 squares reaching 3 px past each
    ''' corner.
    ''' </summary>
    Public Sub DrawNodeHandles(NodePos As Integer)
        Dim Strip As Integer = NodeStrip * 2
        Dim X1 As Single
        Dim Y1 As Single
        Dim x2 As Single
        Dim y2 As Single

        'determina extremi in pixel
        With GUI
            X1 = (.X1N(NodePos) - ZM.X1) * ZM.FactX - Strip / 2
            Y1 = (.Y1N(NodePos) - ZM.Y1) * ZM.FactY - Strip / 2
            x2 = (.X2N(NodePos) - ZM.X1) * ZM.FactX + Strip / 2
            y2 = (.Y2N(NodePos) - ZM.Y1) * ZM.FactY + Strip / 2
        End With

        'esegue i disegni dei quadratini
        DrawBox(X1, Y1, X1 + Strip, Y1 + Strip, RGB(0, 255, 0), True)
        DrawBox(x2 - Strip, Y1, x2, Y1 + Strip, RGB(0, 255, 0), True)
        DrawBox(X1, y2 - Strip, X1 + Strip, y2, RGB(0, 255, 0), True)
        DrawBox(x2 - Strip, y2 - Strip, x2, y2, RGB(0, 255, 0), True)
        ' The outlines are drawn after the green fills so they stay visible on top.
        DrawBox(X1, Y1, X1 + Strip, Y1 + Strip, G_FColor, False)
        DrawBox(x2 - Strip, Y1, x2, Y1 + Strip, G_FColor, False)
        DrawBox(X1, y2 - Strip, X1 + Strip, y2, G_FColor, False)
        DrawBox(x2 - Strip, y2 - Strip, x2, y2, G_FColor, False)

    End Sub

    ''' <summary>
    ''' The four squares are centred on the left, right, top and bottom points of the circle. The
    ''' pixel radius uses the same mean of FactX and FactY as IsExchInside, so the handles match the
    ''' hit area.
    ''' </summary>
    Public Sub DrawExchHandles(ExchPos As Integer)
        Dim Strip As Integer = NodeStrip * 2
        Dim CX As Single
        Dim cY As Single
        Dim r As Single
        'determina extremi in pixel
        With GUI
            CX = (.xCTR(ExchPos) - ZM.X1) * ZM.FactX
            cY = (.yCTR(ExchPos) - ZM.Y1) * ZM.FactY
            r = .rCirc(ExchPos) * (ZM.FactX + ZM.FactY) / 2
        End With

        'esegue i disegni dei quadratini
        DrawBox(CX - r - Strip / 2, cY - Strip / 2, CX - r + Strip / 2, cY + Strip / 2, RGB(0, 255, 0), True)
        DrawBox(CX + r - Strip / 2, cY - Strip / 2, CX + r + Strip / 2, cY + Strip / 2, RGB(0, 255, 0), True)
        DrawBox(CX - Strip / 2, cY - r - Strip / 2, CX + Strip / 2, cY - r + Strip / 2, RGB(0, 255, 0), True)
        DrawBox(CX - Strip / 2, cY + r - Strip / 2, CX + Strip / 2, cY + r + Strip / 2, RGB(0, 255, 0), True)
        DrawBox(CX - r - Strip / 2, cY - Strip / 2, CX - r + Strip / 2, cY + Strip / 2, G_FColor, False)
        DrawBox(CX + r - Strip / 2, cY - Strip / 2, CX + r + Strip / 2, cY + Strip / 2, G_FColor, False)
        DrawBox(CX - Strip / 2, cY - r - Strip / 2, CX + Strip / 2, cY - r + Strip / 2, G_FColor, False)
        DrawBox(CX - Strip / 2, cY + r - Strip / 2, CX + Strip / 2, cY + r + Strip / 2, G_FColor, False)

    End Sub


End Module
End Namespace
