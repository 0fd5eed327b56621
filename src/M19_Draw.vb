Option Strict Off
Option Explicit On

Imports System.Drawing.Drawing2D
Imports System.Text
Imports System.Xml

Namespace Torlafen.Net
''' <summary>
''' Drawing Module for GUI
''' </summary>
''' <remarks></remarks>
Module M19_Draw

    ''' <summary>
    ''' Redraws the whole schema into the bitmap behind the form and recomputes the bounding box
    ''' along the way, because the drawing helpers widen the limits. For printing (ToPrinter True)
    ''' the caller must already have set gr. If gr is Nothing, the routine ends.
    ''' </summary>
    Public Sub DrawSchema(Optional ByVal ToPrinter As Boolean = False)
        'if ToPrinter = True then printed output

        Dim i As Integer
        Dim SavedBDT As New TypeBDT

        StoreCursor()
        CursorWait2Current()

        ' The box starts inverted. If nothing widens it, the clamps after drawing collapse it to
        ' 0,0.
        ZM.LimX1 = 32767
        ZM.LimY1 = ZM.LimX1
        ZM.LimX2 = 0
        ZM.LimY2 = ZM.LimX2

        'speciální pro optimalizovaný sytém
        'v tìsnopisy
        If BDT.Solved Then
            ' After solving, the solved copy is drawn in place of BDT. The clone must be taken
            ' first, and the same copy is put back at the end, so any change a draw routine makes
            ' to BDT in the meantime is dropped.
            SavedBDT = CType(CloneObj(BDT), TypeBDT)
            BDT = CType(CloneObj(BDT_Solv), TypeBDT)
            If BDT.nStS > 0 Then Call RemoveOpeningStocks(SavedBDT)
        End If

        With frmGUI
            'dimensions of title (Windows Title and Menu), Menu and Help bar
            Dim intBorder As Integer
            ' Half the width difference is taken as one border. Example: Width 816 with client 800
            ' gives 8, and Height 639 with client 600 gives a title height of 39 - 16 = 23.
            intBorder = CInt((.Width - .ClientSize.Width) / 2)
            G_TitlH = .Height - .ClientSize.Height - 2 * intBorder
            G_MenuH = .HorizMenu.Bottom
            ' This is kept negative. MaximumClientSize subtracts it, which adds the status bar
            ' height back.
            G_HelpH = .sbrHelp.Height * -1

            'get graphics object for current form
            If Not ToPrinter Then
                ' Each screen draw gets a fresh bitmap and Graphics. GetGraphicsObject may return
                ' Nothing.
                If Not gr Is Nothing Then gr.Dispose() : gr = Nothing
                If gr Is Nothing Then gr = GetGraphicsObject(frmGUI)
            End If

            If gr Is Nothing Then
                If BDT.Solved Then BDT = CType(CloneObj(SavedBDT), TypeBDT)
                RestoreCursor()
                Exit Sub
            End If

            gr.SmoothingMode = SmoothingMode.Default

            'background
            If WorkMode.wMode = 7 Then
                ' Each colour channel becomes 255 minus the configured one, so a black background
                ' turns white.
                .BackColor = ColorTranslator.FromOle(RGB(255, 255, 255) - CFG.BColor)
            ElseIf ZM.TrackComp = 0 Then
                .BackColor = ColorTranslator.FromOle(CFG.BColor)
            Else
                .BackColor = ColorTranslator.FromOle(&HE9FFE9)
            End If
            gr.Clear(.BackColor)

            'Background image. Drawing respects zoom factors.
            DrawBackgroundImage()

            'gridlines
            DrawGridlines()

            'process descriptions
            For i = 1 To BDT.Com.n
                Call DrawDesc(i)
            Next i
            ' This is computed once for all the nodes.
            Dim bHist4DataPresent As Boolean = HasHist4Data()

            'draw nodes
            For i = 1 To BDT.Node.n
                ' A node with a picture chosen in frmPict is drawn as that picture (DrawNode clears
                ' the flag after it).
                ZM.NodePict = BDT.Node.Pict(i) > 0
                Call DrawNode(i, DRW.FNode, bHist4DataPresent, False)

                ' The mark is drawn after the node so it stays on top.
                If IsNodeSuspect(i) Then Call MarkNode(i, True)
            Next i

            'draw streams
            ReDim G_CompVal(BDT.Strm.n, 1)
            For i = 1 To BDT.Strm.n
                ' G_ZeroFlowC is read by the stream frame drawing, so it must be set before
                ' DrawStrm and cleared after the loop. Row 0 of G_CompVal is not filled.
                G_ZeroFlowC = Not IsStrmConvenient(i, G_CompVal(i, 0), G_CompVal(i, 1), False)
                Call DrawStrm(i)
            Next i
            G_ZeroFlowC = False

            'draw exchangers
            For i = 1 To BDT.Exch.n
                Call DrawExch(i, DRW.FNode, 0)

                If IsExchSuspect(i) Then Call MarkExch(i, True)
            Next
        End With

        'refresh form
        frmGUI.GUIRefresh(frmGUI)
        'due to possible negative values
        If ZM.LimY1 < 0 Then ZM.LimY1 = 0
        ' The box is clamped to non-negative values and kept with X1 ≤ X2 and Y1 ≤ Y2.
        If ZM.LimX1 < 0 Then ZM.LimX1 = 0
        If ZM.LimY1 > ZM.LimY2 Then ZM.LimY1 = ZM.LimY2
        If ZM.LimX1 > ZM.LimX2 Then ZM.LimX1 = ZM.LimX2

        If BDT.Solved Then
            BDT = CType(CloneObj(SavedBDT), TypeBDT)
        End If

        RestoreCursor()

        '-2013
        bmScreen = Nothing

    End Sub

#Region "Output to printer"

    ''' <summary>
    ''' Calculates the bounding box of the entire schema.
    ''' </summary>
    ''' <remarks>Modified: MISKOLC, 14.3.2012</remarks>
    Public Sub MeasureSchema()
        'calculates the bounding box of the entire schema
        Dim i, j, k, l As Integer
        Dim s, t, u, v As Single
        Dim dblW, dblH As Double
        Dim LocNPPL As Integer

        ' Without a file name nothing is measured, and the limits keep their previous values.
        If WRK.JustName = "" Then Exit Sub

        StoreCursor()
        CursorWait2Current()

        'initial limits
        ZM.LimX1 = 32767
        ZM.LimY1 = ZM.LimX1
        ZM.LimX2 = 0
        ZM.LimY2 = ZM.LimX2 'original!=0

        'get graphics object for current form
        If Not gr Is Nothing Then gr.Dispose() : gr = Nothing
        ' Like DrawSchema, this replaces the form's background bitmap with a new blank one.
        If gr Is Nothing Then gr = GetGraphicsObject(frmGUI)

        With frmGUI

            'limits for background image
            If FilePresent(PathTo.Conf & "RIMAG.XML") Then
                ' The image only counts when an image is set and its width is positive.
                If GUI.ID <> "" And GUI.X2I > GUI.X1I Then
                    UpdateLimits(GUI.X1I, GUI.Y1I, GUI.X2I, GUI.Y2I)
                End If
            End If

            'limits for nodes only (except descriptions and exch. circles)
            For i = 1 To BDT.Node.n
                UpdateLimits(GUI.X1N(i), GUI.Y1N(i), GUI.X2N(i), GUI.Y2N(i))
            Next i

            'limits for descriptions borders
            For i = 1 To BDT.Com.n
                DescFramePosition(i, 0, s, t, u, v)
                ' The frame size comes back in pixels and is divided by the zoom to get diagram
                ' units, then centred on the description's anchor. Example: 120 px at zoom 1.5 is
                ' 80 units, so an anchor at 400 spans 360 to 440.
                dblW = Math.Abs(u - s) / ZM.FactX
                dblH = Math.Abs(v - t) / ZM.FactY
                k = CInt(GUI.X1D(i) - dblW / 2)
                l = CInt(GUI.Y1D(i) - dblH / 2)
                UpdateLimits(k, l, k + dblW, l + dblH)
            Next i

            'limits for streams
            For i = 1 To BDT.Strm.n
                LocNPPL = GUI.PPL(i)
                For j = 1 To LocNPPL
                    UpdateLimits(GUI.X1F(i, j), GUI.Y1F(i, j), GUI.X2F(i, j), GUI.Y2F(i, j))
                Next j

                MeasureStrmArrow(i)

                MeasureStrmLabel2(i)
            Next i

            'limits for cycle circles
            For i = 1 To BDT.Exch.n
                ' This is the bounding square of each cycle circle.
                s = GUI.xCTR(i) - GUI.rCirc(i)
                t = GUI.yCTR(i) - GUI.rCirc(i)
                u = GUI.xCTR(i) + GUI.rCirc(i)
                v = GUI.yCTR(i) + GUI.rCirc(i)

                UpdateLimits(s, t, u, v)
            Next i

        End With

        'due to possible negative values
        If ZM.LimY1 < 0 Then ZM.LimY1 = 0
        If ZM.LimX1 < 0 Then ZM.LimX1 = 0
        If ZM.LimY1 > ZM.LimY2 Then ZM.LimY1 = ZM.LimY2
        If ZM.LimX1 > ZM.LimX2 Then ZM.LimX1 = ZM.LimX2

        RestoreCursor()

    End Sub

    ''' <summary>
    ''' Calculates the bounding box of the stream arrow.
    ''' </summary>
    ''' <param name="StrmPos">Stream index.</param>
    ''' <remarks></remarks>
    Public Sub MeasureStrmArrow(ByVal StrmPos As Integer)
        'get coordinates for calculating a bounding box
        'of a stream arrow:

        Dim dblAlpha As Double
        Const dblShaftL As Double = 6  'pixels
        Const dblHeadW As Double = 2 'pixels

        ' The sign is dropped, so a negative index is accepted.
        StrmPos = Math.Abs(StrmPos)

        Dim m As Integer
        Dim x0, y0 As Double
        ' The arrow sits at the stream's drawn end: the end of the last segment when SDir = 1, and
        ' the start of the first segment otherwise.
        If GUI.SDir(StrmPos) = 1 Then
            'the arrow heading in positive direction
            m = GUI.PPL(StrmPos)
            x0 = GUI.X2F(StrmPos, m)
            y0 = GUI.Y2F(StrmPos, m)
            dblAlpha = UhelVektoru(GUI.X1F(StrmPos, m), GUI.Y1F(StrmPos, m), CInt(x0), CInt(y0))
        Else
            'the arrow heading in negative direction
            m = 1
            x0 = GUI.X1F(StrmPos, m)
            y0 = GUI.Y1F(StrmPos, m)
            dblAlpha = UhelVektoru(GUI.X2F(StrmPos, m), GUI.Y2F(StrmPos, m), CInt(x0), CInt(y0))
        End If

        ' These are the two back corners of the head: 6 units back along the shaft and 2 units to
        ' either side. For an angle of 0 and a tip at (100, 50) they are (94, 52) and (94, 48).
        ' The tip itself is already counted with the segment limits.
        Dim dblArrX As Double = x0 - Math.Cos(dblAlpha) * dblShaftL - Math.Sin(dblAlpha) * dblHeadW
        Dim dblArrY As Double = y0 - Math.Sin(dblAlpha) * dblShaftL + Math.Cos(dblAlpha) * dblHeadW

        'other limits  2010-09
        Dim dblArrX2 As Double = x0 - Math.Cos(dblAlpha) * dblShaftL + Math.Sin(dblAlpha) * dblHeadW
        Dim dblArrY2 As Double = y0 - Math.Sin(dblAlpha) * dblShaftL - Math.Cos(dblAlpha) * dblHeadW

        UpdateLimits(dblArrX, dblArrY, dblArrX2, dblArrY2)
        ' Each back point is passed in both the first-corner and second-corner places.
        UpdateLimits(dblArrX2, dblArrY2, dblArrX, dblArrY)

    End Sub

    ''' <summary>
    ''' Calculate the bounding box of the stream label.
    ''' </summary>
    ''' <param name="StrmPos">Stream index.</param>
    ''' <remarks>Modified: MISKOLC, 14.3. 2012</remarks>
    Public Sub MeasureStrmLabel2(ByVal StrmPos As Integer)
        'get coordinates for calculating a bounding box
        'of a stream lable
        'version for printing

        Dim dblX1, dblY1 As Double
        Dim dblW, dblH As Double
        Dim s, t, u, v As Single

        StrmPos = Math.Abs(StrmPos)

        Call StrmFramePosition(StrmPos, 0, s, t, u, v)

        ' This uses the same conversion as for descriptions: pixel size divided by zoom, centred
        ' on the label anchor.
        dblW = Math.Abs(u - s) / ZM.FactX
        dblH = Math.Abs(v - t) / ZM.FactY

        dblX1 = GUI.X1S(StrmPos) - dblW / 2
        dblY1 = GUI.Y1S(StrmPos) - dblH / 2

        UpdateLimits(dblX1, dblY1, dblX1 + dblW, dblY1 + dblH)

    End Sub

#End Region

#Region "Exchanger"

    ''' <summary>
    ''' Detect a variable (mainly specification) in step-mode conflict
    ''' </summary>
    ''' <param name="ExchPos">Exchanger index.</param>
    ''' <returns>True, if a variable is in conflict.</returns>
    ''' <remarks>
    ''' To mark a cycle circle as conflict, there must be an independent variable
    ''' with the "mark" option True (green cube) and a dependent one with suspect option True
    ''' (red cross) at the same time. This condition must hold for same variable and same step in
    ''' the history storage of some's object. 
    ''' Subscripts of mark and suspect must correspond to same columns of the history array.
    ''' This condition is analogous to that, implemented in subroutine IsSuspectList().
    ''' </remarks>
    Public Function IsExchSuspect(ByVal ExchPos As Integer) As Boolean
        'Cycle circles
        'last update:      2009-12-02

        Dim str(-1) As String

        Dim dblSRatioSaved As Double

        Dim TheVarPos As Integer
        Dim i, j As Integer
        Dim strType As String
        Dim dblVal1, dblVal2, dblVal3 As Double

        ' The result is False when the system is not solved, when IsLEZero holds for QMIN -
        ' ChiKrit, or when BAL is 0.
        If Not BDT.Solved Then
            Exit Function
        End If

        'not analyzed
        If IsLEZero(SLV.QMIN - SLV.ChiKrit) Then
            Exit Function
        End If

        'no unknown value
        If BDT.Exch.BAL(ExchPos) = 0 Then
            Exit Function
        End If

        On Error GoTo errHandle

        'no limits
        dblSRatioSaved = SLV.SRatio
        ' Val always reads '.' as the decimal point, whatever the locale. The previous SRatio is
        ' kept in dblSRatioSaved and written back at errHandle, which every exit below passes
        ' through.
        SLV.SRatio = Val("0.05")

        'temperatures
        ExchVarList(ExchPos, "T", str, False)

        ' Entries start at 1, and the list ends at the first empty one.
        For i = 1 To UBound(str)
            If str(i) = "" Then Exit For

            TheVarPos = GetVarPos("T", str(i), "")
            strType = Left(BDT.T.Tp(TheVarPos), 2)

            If strType = ValTP.MC Then
                ' A variable counts only if its solver index is among the first NX - nNOV entries
                ' of iPX. The first variable SuspectVar flags makes the result True.
                For j = 1 To SLV.NX - SLV.nNOV
                    If SLV.iTep(TheVarPos) = SLV.iPX(j) Then
                        If SuspectVar("T", TheVarPos, 0, dblVal1, dblVal2, dblVal3) Then
                            IsExchSuspect = True
                            GoTo errHandle
                        End If
                    End If
                Next j
            End If
        Next i

        'pressures
        ExchVarList(ExchPos, "P", str, False)

        ' This is the same test for pressures, through iTlak.
        For i = 1 To UBound(str)
            If str(i) = "" Then Exit For

            TheVarPos = GetVarPos("P", str(i), "")
            strType = Left(BDT.P.Tp(TheVarPos), 2)

            If strType = ValTP.MC Then
                For j = 1 To SLV.NX - SLV.nNOV
                    If SLV.iTlak(TheVarPos) = SLV.iPX(j) Then
                        If SuspectVar("P", TheVarPos, 0, dblVal1, dblVal2, dblVal3) Then
                            IsExchSuspect = True
                            GoTo errHandle
                        End If
                    End If
                Next j
            End If
        Next i

        'heat flows
        ExchVarList(ExchPos, "X", str, False)

        ' This is the same test for heat flows, through iVlh.
        For i = 1 To UBound(str)
            If str(i) = "" Then Exit For

            TheVarPos = GetVarPos("X", str(i), "")
            strType = Left(BDT.X.Tp(TheVarPos), 2)

            If strType = ValTP.MC Then
                For j = 1 To SLV.NX - SLV.nNOV
                    If SLV.iVlh(TheVarPos) = SLV.iPX(j) Then
                        If SuspectVar("X", TheVarPos, 0, dblVal1, dblVal2, dblVal3) Then
                            IsExchSuspect = True
                            GoTo errHandle
                        End If
                    End If
                Next j
            End If

        Next i

errHandle:
        SLV.SRatio = dblSRatioSaved
        Exit Function
    End Function

#End Region

#Region "Background drawing"

    ''' <summary>
    ''' Reads a picture from the image storage file.
    ''' </summary>
    ''' <param name="PicName">Picture identifier.</param>
    ''' <param name="PicDesc">Picture description.</param>
    ''' <param name="PicWPX">Picture width in pixels.</param>
    ''' <param name="PicHPX">Picture height in pixels.</param>
    ''' <param name="PicBytes">Picture data.</param>
    ''' <remarks></remarks>
    Public Sub ReadPicture(ByVal PicName As String, ByRef PicDesc As String, ByRef PicWPX As Integer,
                           ByRef PicHPX As Integer, ByRef PicBytes() As Byte)
        Dim strFile As String
        Dim xrPic As XmlReader
        Dim dsPic As DataSet
        Dim dvPic As DataView
        Dim intRow As Integer
        Dim strBytes As String

        On Error GoTo eh

        ' The outputs are reset first. A missing ID or an error therefore leaves an empty
        ' description, zero size and a one-byte array, which DrawBackgroundImage rejects.
        PicDesc = ""
        PicWPX = 0
        PicHPX = 0
        ReDim PicBytes(0)

        strFile = PathTo.Conf & "RIMAG.XML"
        xrPic = XmlReader.Create(strFile)
        dsPic = New DataSet
        dsPic.ReadXml(xrPic)

        dvPic = New DataView(dsPic.Tables(0))
        ' Find needs Sort set on the key column. A result of -1 means no row has that ID.
        dvPic.Sort = "ID"
        intRow = dvPic.Find(PicName)
        If intRow < 0 Then GoTo eh

        PicDesc = dvPic(intRow)("DESCR").ToString()
        PicWPX = CInt(dvPic(intRow)("WPX"))
        PicHPX = CInt(dvPic(intRow)("HPX"))
        strBytes = dvPic(intRow)("BYTES").ToString()
        ' BYTES holds the picture as Base64 text.
        PicBytes = Convert.FromBase64String(strBytes)

eh:
        ' This cleanup is shared by the normal and error paths. ErrBeep runs only after an error.
        xrPic.Close()
        dsPic.Dispose()
        If Err.Number <> 0 Then
            Call ErrBeep()
        End If
    End Sub

    ''' <summary>
    ''' Converts a string to a byte array.
    ''' </summary>
    Public Function StringToByteArray(ByVal strString As String) As Byte()
        ' Characters outside ASCII become '?', so only ASCII text survives a round trip with
        ' ByteArrayToString.
        Dim encAscii As New ASCIIEncoding
        Return encAscii.GetBytes(strString)
    End Function

    ''' <summary>
    ''' Converts a byte array to a string.
    ''' </summary>
    Public Function ByteArrayToString(ByVal BArray() As Byte) As String
        ' Invalid UTF-8 sequences decode to U+FFFD.
        Dim encUtf8 As New UTF8Encoding
        Return encUtf8.GetString(BArray)
    End Function

    ''' <summary>
    ''' Draws custom background image (like black board).
    ''' </summary>
    ''' <remarks>Modified: Pardubice, 10.4.2012.</remarks>
    Public Sub DrawBackgroundImage()
        'draws the Image on the GUI canvas
        'respects zoom factors
        'z070.rimag.xml
        'Modified: 2012-04-10
        If GUI.ID = "" Then Exit Sub
        ' With no image ID or an empty rectangle, nothing is drawn and the limits are left
        ' untouched.
        If IsEQZero(Math.Abs(GUI.X2I - GUI.X1I)) Then Exit Sub
        If IsEQZero(Math.Abs(GUI.Y2I - GUI.Y1I)) Then Exit Sub
        If Not FilePresent(PathTo.Conf & "RIMAG.XML") Then Exit Sub

        Dim XLeft, XTop, XRight, XBottom As Single
        Dim PicBytes() As Byte

        ReDim PicBytes(-1)
        ' Literals fill the ByRef slots, so the description and size are read and then discarded.
        ReadPicture(GUI.ID, "", 0, 0, PicBytes)

        ' A length of 1 or less is ReadPicture's marker for a missing or failed picture.
        If PicBytes.Length <= 1 Then
            Call SaveDebug("DrawBackgroundImage: Invalid picture " & GUI.ID)
        Else
            Call ImagePosition(XLeft, XTop, XRight, XBottom)

            With frmGUI
                ' Panel1 is hidden whenever a picture is drawn.
                .Panel1.Visible = False

                ' Canvas rows start under the menu, so G_MenuH is added to the top.
                Using msPic As New IO.MemoryStream(PicBytes), imgPic As System.Drawing.Image = System.Drawing.Image.FromStream(msPic)
                    gr.DrawImage(imgPic, XLeft, XTop + G_MenuH, XRight - XLeft, XBottom - XTop)
                End Using
            End With

            UpdateLimits(GUI.X1I, GUI.Y1I, GUI.X2I, GUI.Y2I)
        End If
    End Sub

    ''' <summary>
    ''' Draws gridlines to the GUI canvas.
    ''' </summary>
    Public Sub DrawGridlines()
        If Not ZM.GridLines Then Exit Sub

        Dim i, j As Integer
        Dim x1, y1, x2, y2 As Single
        Dim GridColor As Integer
        Dim MltX As Double
        Dim IncX, IncY As Double
        Dim NXMlt, NYMlt As Integer

        'line color
        GridColor = &HC0C0C0  'light gray
        ' QBColor(15) is white and is used when the gray matches the background.
        If GridColor = CFG.BColor Then GridColor = QBColor(15)

        'manimum distance of gridlines on the paper
        MltX = 20
        ' The pixel spacing is 20, or 40 when zoomed out below 0.5.
        If ZM.FactX < 0.5 Then MltX = 40

        'gridline distance in the diagram units (QuadArea units)
        IncX = MltX / ZM.FactNormX  'on normal basis
        ' IncY × FactY equals IncX × FactX, so the cells are square on screen. The line counts
        ' below cover NScreens pages of 800 by 600. For one screen, spacing 20 and all factors 1,
        ' that gives 30 horizontal and 40 vertical steps.
        IncY = IncX * ZM.FactX / ZM.FactY

        'horizontal
        NXMlt = CInt((ZM.NScreens * 600) / MltX * ZM.FactNormX / ZM.FactX * ZM.FactY)
        'vertical
        NYMlt = CInt((ZM.NScreens * 800) / MltX * ZM.FactNormX / ZM.FactY * ZM.FactX)

        'vertical gridlines
        For j = 0 To NYMlt

            ' normal basis
            x1 = ((j * IncX) - ZM.X1) * ZM.FactX
            x2 = x1
            y1 = 0.0!

            y2 = ((NXMlt * IncY) - ZM.Y1) * ZM.FactY

            Call DrawLine(x1, y1, x2, y2, DashStyle.Solid, 1, GridColor)

        Next j

        'horizontal gridlines
        For i = 0 To NXMlt

            ' normal basis
            x1 = 0.0!
            x2 = ((NYMlt * IncX) - ZM.X1) * ZM.FactX
            y1 = ((i * IncY) - ZM.Y1) * ZM.FactY
            y2 = y1

            Call DrawLine(x1, y1, x2, y2, DashStyle.Solid, 1, GridColor)

        Next i

        ' Page lines are drawn only when gridlines are on.
        DrawPagelines()
    End Sub

    ''' <summary>
    ''' Draws page borders to the GUI canvas.
    ''' </summary>
    Public Sub DrawPagelines()
        'page limits in logical units
        'Modified: Nemecko, 2012-03-29
        Dim PgX, PgY As Double
        Dim x1, y1, x2, y2 As Single
        Dim Xtot1, Ytot1, Xtot2, Ytot2 As Single
        Dim PgColor As Integer

        'line color
        PgColor = QBColor(14)    'yellow
        If PgColor = CFG.BColor Then PgColor = QBColor(15)

        'page size in logical units
        PgX = 800
        ' Pages are 800 by 600 diagram units, the same size NScreens counts in. The lines reach
        ' the pixel extent of all screens, for example 1600 by 1200 for two screens at zoom 1.
        PgY = 600

        'page size in pixels
        Xtot2 = (ZM.NScreens * 800) * ZM.FactX
        Ytot2 = (ZM.NScreens * 600) * ZM.FactY

        'vertical pagelines
        Xtot1 = (PgX - ZM.X1) * ZM.FactX

        ' The first line is at the end of page one, shifted by the pan, and then one every page
        ' width in pixels.
        For x1 = Xtot1 To Xtot2 Step PgX * ZM.FactX
            x2 = x1
            y1 = 0
            y2 = Ytot2
            Call DrawLine(x1, y1, x2, y2, DashStyle.Solid, 1, PgColor)
        Next x1

        'horizontal pagelines
        Ytot1 = (PgY - ZM.Y1) * ZM.FactY

        For y1 = Ytot1 To Ytot2 Step PgY * ZM.FactY
            y2 = y1
            x1 = 0
            x2 = Xtot2
            Call DrawLine(x1, y1, x2, y2, DashStyle.Solid, 1, PgColor)
        Next y1

    End Sub

    ''' <summary>
    ''' Draws a line on the GUI canvas
    ''' </summary>
    Public Sub DrawLine(ByVal X1 As Single, ByVal Y1 As Single,
        ByVal X2 As Single, ByVal Y2 As Single,
        ByVal DS As DashStyle, ByVal DW As Integer, ByVal Color As Integer)
        ' Colours are OLE integers (&HBBGGRR), and the menu height is added to both y values. The
        ' pen lives only for this call.
        Dim clr As System.Drawing.Color = ColorTranslator.FromOle(Color)
        Dim pn As New Pen(clr, CSng(DW))
        pn.StartCap = LineCap.Round
        pn.EndCap = LineCap.Round
        pn.DashStyle = DS
        gr.DrawLine(pn, X1, CSng(Y1 + G_MenuH), X2, CSng(Y2 + G_MenuH))
        pn.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a line shape.
    ''' </summary>
    ''' <param name="X1">y-coordinate of the first point.</param>
    ''' <param name="Y1">x-coordinate of the first point.</param>
    ''' <param name="X2">y-coordinate of the second point.</param>
    ''' <param name="Y2">x-coordinate of the second point.</param>
    ''' <remarks></remarks>
    Public Sub DrawLineShape(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)
        ' This is drawn on the window, not on the bitmap, in the inverted background colour. The
        ' refresh first wipes the previous temporary line.
        frmGUI.GUIRefresh(frmGUI)

        Dim pnLine As New System.Drawing.Pen(ColorTranslator.FromOle(RGB(255, 255, 255) - CFG.BColor), 1)
        pnLine.StartCap = LineCap.Round
        pnLine.EndCap = LineCap.Round
        pnLine.DashStyle = DashStyle.Solid
        Dim srfILine As System.Drawing.Graphics = frmGUI.CreateGraphics

        With frmGUI
            srfILine.DrawLine(pnLine, X1, CSng(Y1 + G_MenuH), X2, CSng(Y2 + G_MenuH))
        End With

        srfILine.Dispose()
        pnLine.Dispose()
    End Sub

    ''' <summary>
    ''' Draws an arrow on the GUI canvas.
    ''' </summary>
    Public Sub DrawArrowLine(ByVal X1 As Single, ByVal Y1 As Single,
        ByVal X2 As Single, ByVal Y2 As Single,
        ByVal LineColor As Integer, ByVal LineStyle As DashStyle)
        'in logical pixel units
        'respects zoom and pan

        Dim intSThick As Integer

        ' Thickness scales with the mean zoom and never goes below 1.
        intSThick = CInt(DRW.SThick * (ZM.FactX + ZM.FactY) / 2)
        If intSThick < 1 Then intSThick = 1

        'arrow in logical pixels
        Call DrawLine(X1, Y1, X2, Y2, LineStyle, intSThick, LineColor)

    End Sub

#End Region

#Region "Frames of objects"

    ''' <summary>
    ''' Draws the frame of a stream.
    ''' </summary>
    ''' <param name="StrmPos">Stream index.</param>
    ''' <param name="LWidth">Width of the frame in pixels.</param>
    ''' <param name="LHeight">Height of the frame in pixels.</param>
    ''' <remarks></remarks>
    Public Sub DrawStrmFrame(ByVal StrmPos As Integer, ByVal LWidth As Single, ByVal LHeight As Single)
        'draws the frame of a stream
        'in logical units
        'respects zoom and pan

        Dim intFrColor, intBacColor As Integer
        Dim SDir As Integer

        ' A positive index draws the frame. Zero or a negative index paints both fill and outline
        ' in the background colour, which erases it.
        SDir = Math.Sign(StrmPos)
        StrmPos = Math.Abs(StrmPos)

        ' borders of the label frame
        Dim x1!, y1!, x2!, y2!
        ' The frame is centred on the label anchor after pan and zoom.
        x1 = (GUI.X1S(StrmPos) - ZM.X1) * ZM.FactX - Math.Abs(LWidth) / 2
        y1 = (GUI.Y1S(StrmPos) - ZM.Y1) * ZM.FactY - Math.Abs(LHeight) / 2
        x2 = x1 + LWidth
        y2 = y1 + LHeight

        If SDir > 0 Then
            'positive stream
            intFrColor = CFG.SColorL
            intBacColor = G_FColor
        Else
            'negative stream
            intFrColor = CFG.BColor
            intBacColor = CFG.BColor
        End If

        'if stream assumed zero flow
        If G_ZeroFlowC Then intFrColor = CFG.BColor

        ' The fill comes first, then the outline over it.
        Call DrawBox(x1, y1, x2, y2, intFrColor, True)
        Call DrawBox(x1, y1, x2, y2, intBacColor, False)

    End Sub

    ''' <summary>
    ''' Draws the frame of a stream label.
    ''' </summary>
    ''' <param name="StrmPos">Stream index.</param>
    ''' <param name="X1">x-coordinate of the first corner of the stream label frame in logical units.</param>
    ''' <param name="Y1">y-coordinate of the first corner of the stream label frame in logical units.</param>
    ''' <param name="X2">x-coordinate of the second corner of the stream label frame in logical units.</param>
    ''' <param name="Y2">y-coordinate of the second corner of the stream label frame in logical units.</param>
    ''' <remarks></remarks>
    Public Sub DrawStrmFrame2(ByVal StrmPos As Integer, ByVal X1 As Single, ByVal Y1 As Single,
        ByVal X2 As Single, ByVal Y2 As Single)
        'version for printing
        'no zoom and pan

        Dim intFrColor, intBacColor As Integer
        Dim SDir As Integer

        ' The colour rules are the same as in DrawStrmFrame. The corners are used as given,
        ' without pan or zoom.
        SDir = Math.Sign(StrmPos)
        StrmPos = Math.Abs(StrmPos)

        If SDir > 0 Then
            'positive stream
            intFrColor = CFG.SColorL
            intBacColor = G_FColor
        Else
            'negative stream
            intFrColor = CFG.BColor
            intBacColor = CFG.BColor
        End If

        'if stream assumed zero flow
        If G_ZeroFlowC Then intFrColor = CFG.BColor

        Call DrawBox(X1, Y1, X2, Y2, intFrColor, True)
        Call DrawBox(X1, Y1, X2, Y2, intBacColor, False)

    End Sub

    ''' <summary>
    ''' Draws a box.
    ''' </summary>
    ''' <param name="X1">x-coordinate of the box corner 1.</param>
    ''' <param name="Y1">y-coordinate of the box corner 1.</param>
    ''' <param name="X2">x-coordinate of the box corner 2.</param>
    ''' <param name="Y2">y-coordinate of the box corner 2.</param>
    ''' <param name="Color"></param>
    ''' <param name="ToFill"></param>
    ''' <remarks></remarks>
    Public Sub DrawBox(ByVal X1 As Single, ByVal Y1 As Single,
        ByVal X2 As Single, ByVal Y2 As Single,
        ByVal Color As Integer, ByVal ToFill As Boolean)
        'the box corners are given in logical units (function corrects position
        'according to the menu height)

        'input frame: in logical units

        'line or border style
        Dim clr As System.Drawing.Color = ColorTranslator.FromOle(Color)
        ' Corners are not reordered here, so callers must pass X1 ≤ X2 and Y1 ≤ Y2. The fill
        ' rounds to whole pixels with CInt, while the outline keeps fractions.
        Dim pn As New Pen(clr, 1)

        'fill style
        Dim sb As New SolidBrush(clr)

        With frmGUI

            If ToFill Then
                gr.FillRectangle(sb,
                New Rectangle(CInt(X1), CInt(Y1 + G_MenuH),
                CInt(X2 - X1), CInt(Y2 - Y1)))
            Else
                gr.DrawRectangle(pn, X1, Y1 + G_MenuH, X2 - X1, Y2 - Y1)
            End If

        End With

        sb.Dispose()
        pn.Dispose()

    End Sub

#End Region

#Region "Objects marked for change"

    ''' <summary>
    ''' Draws a stream shape.
    ''' </summary>
    ''' <param name="SFrac">Stream fraction.</param>
    ''' <param name="NodePos">Node index.</param>
    ''' <param name="StrmPos">Stream index.</param>
    ''' <param name="X1">x-coordinate of the first corner of the frame in logical units.</param>
    ''' <param name="Y1">y-coordinate of the first corner of the frame in logical units.</param>
    ''' <param name="X2">x-coordinate of the second corner of the frame in logical units.</param>
    ''' <param name="Y2">y-coordinate of the second corner of the frame in logical units.</param>
    ''' <remarks></remarks>
    Public Sub DrawStrmShape(ByRef SFrac As TypeSFrac, ByVal NodePos As Integer, ByVal StrmPos As Integer,
                             ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single)

        ' SFrac is reshaped in place to follow the dragged frame and then drawn on the window, not
        ' on the background bitmap, so the next refresh wipes it. Environment and inside streams
        ' are moved whole. Other streams are reshaped at the output end and then at the input end,
        ' and each shaper skips streams of the wrong kind.
        Dim i As Integer

        'uprav vlastní fraktál
        If SFrac.Env Or SFrac.Inside Then
            'environment stream
            Call ShiftEnvironStream(SFrac, X1, Y1, X2, Y2)
        Else
            'inner final products
            Call ShapeOutputStream(SFrac, X1, Y1, X2, Y2)

            'volaný stream v závislosti na umístìní pøedchozího
            Call ShapeInputStream(SFrac, X1, Y1, X2, Y2)
        End If

        'draw arrow lines
        Dim pnLine As New System.Drawing.Pen(ColorTranslator.FromOle(RGB(255, 255, 255) - CFG.BColor), 1)
        pnLine.StartCap = LineCap.Round
        pnLine.EndCap = LineCap.Round
        pnLine.DashStyle = DashStyle.Solid
        Dim srfILine As System.Drawing.Graphics = frmGUI.CreateGraphics

        With frmGUI

            For i = 1 To SFrac.n
                ' X1 to Y2 are reused here as screen coordinates. They are ByVal, so the caller's
                ' values are unchanged.
                X1 = CSng((SFrac.X1(i) - ZM.X1) * ZM.FactX)
                Y1 = CSng((SFrac.Y1(i) - ZM.Y1) * ZM.FactY)
                X2 = CSng((SFrac.X2(i) - ZM.X1) * ZM.FactX)
                Y2 = CSng((SFrac.Y2(i) - ZM.Y1) * ZM.FactY)
                'to form's coordinates
                srfILine.DrawLine(pnLine, X1, Y1 + G_MenuH, X2, Y2 + G_MenuH)
            Next i

        End With

        srfILine.Dispose()
        pnLine.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a node shape.
    ''' </summary>
    ''' <param name="NodePos">Node index.</param>
    ''' <param name="TheMode">Operation mode.</param>
    ''' <remarks></remarks>
    Public Sub DrawNodeShape(ByVal NodePos As Integer, ByVal TheMode As Integer)
        'draws a node shape when moved by the user

        frmGUI.GUIRefresh(frmGUI)

        ' Each channel is 255 minus the background's, so the outline shows on any background. RGB
        ' packs the channels, so the subtraction never borrows between them.
        Dim clr As System.Drawing.Color = ColorTranslator.FromOle(RGB(255, 255, 255) - CFG.BColor)
        Dim pn As New System.Drawing.Pen(clr, 1)
        Dim sb As New SolidBrush(clr)
        pn.DashStyle = DashStyle.Dot

        Dim gr2 As System.Drawing.Graphics
        gr2 = frmGUI.CreateGraphics

        With frmGUI
            'po pøemisoování uzlu myší
            Select Case TheMode
                Case 701
                    ' Mode 701 moves the whole box by the mouse offset since the drag began. Mode
                    ' 800 keeps the top-left corner and resizes.
                    NewBox.X1 = CSng(((GUI.X1N(NodePos) - ZM.X1) * ZM.FactX) + (MouseNow.X - MouseBeg.X))
                    NewBox.Y1 = CSng(((GUI.Y1N(NodePos) - ZM.Y1) * ZM.FactY) + (MouseNow.Y - MouseBeg.Y))
                    NewBox.Width = CSng((GUI.X2N(NodePos) - ZM.X1) * ZM.FactX + (MouseNow.X - MouseBeg.X) - NewBox.X1)
                    NewBox.Height = CSng((GUI.Y2N(NodePos) - ZM.Y1) * ZM.FactY + (MouseNow.Y - MouseBeg.Y) - NewBox.Y1)

                Case 800
                    NewBox.X1 = CSng(((GUI.X1N(NodePos) - ZM.X1) * ZM.FactX))
                    NewBox.Y1 = CSng(((GUI.Y1N(NodePos) - ZM.Y1) * ZM.FactY))
                    NewBox.Width = CSng((GUI.X2N(NodePos) - ZM.X1) * ZM.FactX + (MouseNow.X - MouseBeg.X) - NewBox.X1)
                    NewBox.Height = CSng((GUI.Y2N(NodePos) - ZM.Y1) * ZM.FactY + (MouseNow.Y - MouseBeg.Y) - NewBox.Y1)

                    ' At the minimum size, MouseNow is set back to the previous position, so
                    ' dragging past the limit has no effect. Example: a minimum width of 40 at
                    ' zoom 1.5 is 60 pixels.
                    If NewBox.Width < CSng(G_MinNodeW * ZM.FactX) Then
                        NewBox.Width = CSng(G_MinNodeW * ZM.FactX)
                        MouseNow.X = MouseOld.X
                    End If

                    If NewBox.Height < CSng(G_MinNodeH * ZM.FactY) Then
                        NewBox.Height = CSng(G_MinNodeH * ZM.FactY)
                        MouseNow.Y = MouseOld.Y
                    End If

            End Select

            'to form's coordinates
            gr2.DrawRectangle(pn, NewBox.X1, NewBox.Y1 + G_MenuH, NewBox.Width, NewBox.Height)
        End With

        gr2.Dispose()
        pn.Dispose()
        sb.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a box shape.
    ''' </summary>
    ''' <param name="X1">x-coordinate of the first corner of the frame in logical units.</param>
    ''' <param name="Y1">y-coordinate of the first corner of the frame in logical units.</param>
    ''' <param name="X2">x-coordinate of the second corner of the frame in logical units.</param>
    ''' <param name="Y2">y-coordinate of the second corner of the frame in logical units.</param>
    ''' <param name="RefreshFrm">Refresh main form before drawing the line.</param>
    ''' <remarks></remarks>
    Public Sub DrawBoxShape(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single,
                            Optional ByVal RefreshFrm As Boolean = True)
        'draws dashed-line rectangle
        'the box corners must be in logical units
        'the function corrects the position according to the menu height

        If RefreshFrm Then frmGUI.GUIRefresh(frmGUI)

        ' The box is drawn straight onto the window as a temporary outline, and RefreshFrm first
        ' wipes the previous one. Corners may come in any order; they are swapped so a drag in any
        ' direction gives a positive size.
        Dim pnBox As New System.Drawing.Pen(ColorTranslator.FromOle(RGB(255, 255, 255) - CFG.BColor), 1)
        pnBox.DashStyle = DashStyle.Dot
        Dim srfIBox As System.Drawing.Graphics = frmGUI.CreateGraphics

        'corners swap
        If X1 > X2 Then Call Swap(X1, X2)
        If Y1 > Y2 Then Call Swap(Y1, Y2)

        With frmGUI
            'to form's coordinates
            srfIBox.DrawRectangle(pnBox, X1, Y1 + G_MenuH, X2 - X1, Y2 - Y1)
        End With

        srfIBox.Dispose()
        pnBox.Dispose()

    End Sub

    ''' <summary>
    ''' Draws a box shape.
    ''' </summary>
    ''' <param name="X1">x-coordinate of the first corner of the frame in logical units.</param>
    ''' <param name="Y1">y-coordinate of the first corner of the frame in logical units.</param>
    ''' <param name="X2">x-coordinate of the second corner of the frame in logical units.</param>
    ''' <param name="Y2">y-coordinate of the second corner of the frame in logical units.</param>
    ''' <param name="FillColor">Fill color.</param>
    ''' <param name="RefreshFrm">Refresh main form before drawing the line.</param>
    ''' <remarks></remarks>
    Public Sub DrawBoxShape(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single,
                            ByVal FillColor As Integer, Optional ByVal RefreshFrm As Boolean = True)
        'the box corners in logical units
        'fill color must be valid color

        If RefreshFrm Then frmGUI.GUIRefresh(frmGUI)

        'corners swap
        If X1 > X2 Then Call Swap(X1, X2)
        If Y1 > Y2 Then Call Swap(Y1, Y2)

        ' The fill colour is FillColor minus the background colour, as packed integers, so the
        ' caller must choose FillColor to keep the result between 0 and &HFFFFFF. Example:
        ' &HFFFFFF on a black background fills white.
        With frmGUI

            'fill visible part
            Dim sb As New SolidBrush(ColorTranslator.FromOle(FillColor - CFG.BColor))
            Dim gr2 As System.Drawing.Graphics
            gr2 = frmGUI.CreateGraphics

            'to form's coordinates
            gr2.FillRectangle(sb,
                New Rectangle(CInt(X1), CInt(Y1 + G_MenuH),
                CInt(X2 - X1), CInt(Y2 - Y1)))

            gr2.Dispose()
            sb.Dispose()

            'draw dashed-line rectangle
            Dim pn As New System.Drawing.Pen(ColorTranslator.FromOle(RGB(255, 255, 255) - CFG.BColor), 1)
            ' The outline is drawn after the fill so it stays visible.
            Dim gr3 As System.Drawing.Graphics
            gr3 = frmGUI.CreateGraphics
            pn.DashStyle = DashStyle.Dot
            gr3.DrawRectangle(pn, X1, Y1 + G_MenuH, X2 - X1, Y2 - Y1)
            gr3.Dispose()
            pn.Dispose()

        End With
    End Sub

    'vrací 35.                  2012-04

    'this is enought make dashed lines (marked streams fraction)
    ''' <summary>
    ''' Draws parts of a division-into-fractions stream.
    ''' </summary>
    ''' <param name="StrmPos">Stream index.</param>
    ''' <param name="LineStyle">Style of the line.</param>
    ''' <remarks></remarks>
    Public Sub DrawStrmParts(ByVal StrmPos As Integer, ByVal LineStyle As DashStyle)
        'dクlen na pラvod dashed check, 26.2.2009
        'treba pro volゥn den
        'odkazovat na PPL             6.2006
        'color on form and color on screen printout are reverse

        Dim i, j As Integer
        Dim x1, y1, x2, y2 As Single

        Dim intFrColor As Integer
        ' A negative index draws in the editing colour. In wMode 7 the stream colour is inverted,
        ' like the background.
        If StrmPos < 0 Then
            intFrColor = GetEditingColor(Math.Abs(StrmPos))
            StrmPos = Math.Abs(StrmPos)
        Else
            If Not WorkMode.wMode = 7 Then
                intFrColor = BDT.SColor(StrmPos)
            Else
                intFrColor = RGB(255, 255, 255) - BDT.SColor(StrmPos)
            End If
        End If

        Dim intSThick As Integer
        ' The line is scaled by the mean zoom. SThick 3 at zooms 1.5 and 0.5 stays 3. At zoom 0.2,
        ' a thickness of 1 rounds to 0 and is raised to 1.
        intSThick = CInt(DRW.SThick * (ZM.FactX + ZM.FactY) / 2)
        If intSThick < 1 Then intSThick = 1

        ' A stream longer than CFG.FractMax raises the limit and resizes the GUI arrays before any
        ' segment is read.
        If GUI.PPL(StrmPos) > CFG.FractMax Then
            CFG.FractMax = GUI.PPL(StrmPos)

            'reset max values
            Call ResetMaxValues()
            Call RedimPresGUI(CFG.IncidMax, CFG.FractMax)
        End If

        For i = 1 To 1 'original 2
            For j = 1 To GUI.PPL(StrmPos)
                x1 = CSng((GUI.X1F(StrmPos, j) - ZM.X1) * ZM.FactX)
                y1 = CSng((GUI.Y1F(StrmPos, j) - ZM.Y1) * ZM.FactY)
                x2 = CSng((GUI.X2F(StrmPos, j) - ZM.X1) * ZM.FactX)
                y2 = CSng((GUI.Y2F(StrmPos, j) - ZM.Y1) * ZM.FactY)

                Call DrawLine(x1, y1, x2, y2, LineStyle, intSThick, intFrColor)

                ' The limits take the unscaled diagram coordinates, as in MeasureSchema.
                Call UpdateLimits(GUI.X1F(StrmPos, j), GUI.Y1F(StrmPos, j), GUI.X2F(StrmPos, j), GUI.Y2F(StrmPos, j))
            Next j

            If LineStyle = DashStyle.Solid Then
                Exit Sub
            End If
        Next i

    End Sub

    ''' <summary>
    ''' Draws interruption in a stream within environment.
    ''' </summary>
    ''' <param name="StrmPos">Stream index.</param>
    Public Sub DrawEnvirNode(ByVal StrmPos As Integer)
        'to depict the gap between and environment stream  ( x node 0 )
        'cycle circles on environmental stream break   (stredy umyvadel)
        'no zoom and pan ... meaning! 2009-02

        Dim intBacColor As Integer

        ' A negative index erases, because the circle is drawn in the background colour.
        If StrmPos >= 0 Then intBacColor = GetEnvirColor(StrmPos) Else intBacColor = CFG.BColor  '2010-11

        Dim x1, y1 As Single
        ' The radius is 10 scaled by the mean zoom and held between 4 and 12 pixels: zoom 2 gives
        ' 12, and zoom 0.3 gives 4.
        Dim circR As Single = CSng(10 * (ZM.FactX + ZM.FactY) / 2)

        If circR > 12 Then
            circR = 12
        ElseIf circR < 4 Then
            circR = 4
        End If

        StrmPos = Math.Abs(StrmPos)

        ' And binds tighter than Or, so this reads (SN1 = 0 And SDir = 1) Or (SN2 = 0 And SDir =
        ' -1), meaning the drawn start of the stream lies on node 0. A stream with both ends on
        ' node 0 gets both circles.
        If BDT.SN1(StrmPos) = 0 And GUI.SDir(StrmPos) = 1 Or
            BDT.SN2(StrmPos) = 0 And GUI.SDir(StrmPos) = -1 Then
            'the beginning of the stream is located inside the environment node
            'small circle

            x1 = (GUI.X1F(StrmPos, 1) - ZM.X1) * ZM.FactX
            y1 = (GUI.Y1F(StrmPos, 1) - ZM.Y1) * ZM.FactY
            Call DrawCircle(x1, y1, circR, DashStyle.Solid, intBacColor, True)
        End If

        If BDT.SN1(StrmPos) = 0 And GUI.SDir(StrmPos) = -1 Or
            BDT.SN2(StrmPos) = 0 And GUI.SDir(StrmPos) = 1 Then
            'The end of the stream is located inside the environment node.
            'small circle

            x1 = (GUI.X2F(StrmPos, GUI.PPL(StrmPos)) - ZM.X1) * ZM.FactX
            y1 = (GUI.Y2F(StrmPos, GUI.PPL(StrmPos)) - ZM.Y1) * ZM.FactY
            Call DrawCircle(x1, y1, circR, DashStyle.Solid, intBacColor, True)
        End If

    End Sub

#End Region

#Region "Objects on Screen"

    ''' <summary>
    ''' Draws a circle including its outline.
    ''' </summary>
    ''' <param name="cx">x-coordinate of the circle center.</param>
    ''' <param name="cy">y-coordinate of the circle center.</param>
    ''' <param name="R2">Circle radius.</param>
    ''' <param name="FS">Style of the line.</param>
    ''' <param name="Color">Line and fill color.</param>
    ''' <param name="ToFill">If true, fill the circle.</param>
    ''' <param name="DPW">Width of the line.</param>
    ''' <remarks></remarks>
    Public Sub DrawCircle(ByVal cx As Single, ByVal cy As Single,
        ByVal R2 As Single, ByVal FS As DashStyle, ByVal Color As Integer,
        ByVal ToFill As Boolean, Optional ByVal DPW As Integer = 1)
        'prceduraliter rozasiruje kruznice do nekonene

        'no zoom and pan  2009-02

        Dim clr As System.Drawing.Color = ColorTranslator.FromOle(Color)
        ' cx, cy and R2 are in pixels; only the menu offset is added.
        Dim sb As New SolidBrush(clr)
        Dim pn As New Pen(clr, DPW)

        With frmGUI

            If ToFill Then
                gr.FillEllipse(sb, CSng(cx - R2), CSng(cy - R2 + G_MenuH), 2 * R2, 2 * R2)
            Else
                pn.DashStyle = FS
                gr.DrawEllipse(pn, CSng(cx - R2), CSng(cy - R2 + G_MenuH), 2 * R2, 2 * R2)
            End If

        End With

        sb.Dispose()
        pn.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a circle shape.
    ''' </summary>
    ''' <param name="X1">x-coordinate of the first vertex of the frame in logical units.</param>
    ''' <param name="Y1">y-coordinate of the first vertex of the frame in logical units.</param>
    ''' <param name="X2">x-coordinate of the second vertex of the frame in logical units.</param>
    ''' <param name="Y2">y-coordinate of the second vertex of the frame in logical units.</param>
    ''' <param name="RefreshFrm">Refresh main form before drawing the line.</param>
    ''' <remarks></remarks>
    Public Sub DrawCircShape(ByVal X1 As Single, ByVal Y1 As Single, ByVal X2 As Single, ByVal Y2 As Single,
                             Optional ByVal RefreshFrm As Boolean = True)
        'quiet simillar to dunTCom! 2008-09
        'the box corners must be in logical units
        'the function corrects the position according to the menu height

        Dim intHalfW As Integer = CInt((X2 - X1) / 2)
        ' The radius is the mean of the half width and half height, each rounded. A 100 by 60 box
        ' gives 50 and 30, so the circle has radius 40 and is centred on the box.
        Dim dblCenterX As Single = X1 + intHalfW
        Dim intHalfH As Integer = CInt((Y2 - Y1) / 2)
        Dim dblCenterY As Single = Y1 + intHalfH
        Dim dblHalfRad As Single = (intHalfW + intHalfH) / 2

        If RefreshFrm Then frmGUI.GUIRefresh(frmGUI)

        Dim pnCirc As New System.Drawing.Pen(ColorTranslator.FromOle(RGB(255, 255, 255) - CFG.BColor), 1)
        Dim iBox As Rectangle

        iBox = New Rectangle(CInt(dblCenterX - dblHalfRad), CInt(dblCenterY - dblHalfRad) + G_MenuH,
                             CInt(2 * dblHalfRad), CInt(2 * dblHalfRad))

        pnCirc.DashStyle = DashStyle.Dash
        Dim srfICirc As System.Drawing.Graphics = frmGUI.CreateGraphics

        With frmGUI
            srfICirc.DrawEllipse(pnCirc, iBox)
        End With

        srfICirc.Dispose()
        pnCirc.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the frame of an exchanger represented by the cycle circle.
    ''' </summary>
    ''' <param name="ExchPos">Exchanger index.</param>
    ''' <remarks></remarks>
    Public Sub DrawExchFrame(ByVal ExchPos As Integer)
        'kresli spolu kruznice dunXCom a DrawCirc

        Dim intFrColor, intBacColor As Integer
        Dim SDir As Integer

        SDir = Math.Sign(ExchPos)
        ExchPos = Math.Abs(ExchPos)

        Dim intFrX, intFrY, circR, circrIner As Single
        intFrX = CSng((GUI.xCTR(ExchPos) - ZM.X1) * ZM.FactX)
        intFrY = CSng((GUI.yCTR(ExchPos) - ZM.Y1) * ZM.FactY)
        'macro
        circR = CSng(GUI.rCirc(ExchPos) * (ZM.FactX + ZM.FactY) / 2)
        ' The inner ring lies ExchStrip inside the outer one, and both are scaled by the mean
        ' zoom. rCirc 30 with ExchStrip 4 at zoom 1 gives radii 30 and 26.
        circrIner = CSng(circR - ExchStrip * (ZM.FactX + ZM.FactY) / 2)

        If SDir > 0 Then
            'positive node
            intFrColor = BDT.EColor
            intBacColor = G_FColor
        Else
            'negative node
            intFrColor = CFG.BColor
            intBacColor = CFG.BColor
        End If

        'macro
        Call DrawCircle(intFrX, intFrY, circR, DashStyle.Solid, intFrColor, True)
        ' The fill comes first and then both rings, so the rings stay on top.
        Call DrawCircle(intFrX, intFrY, circR, DashStyle.Solid, intBacColor, False)
        Call DrawCircle(intFrX, intFrY, circrIner, DashStyle.Solid, intBacColor, False)

    End Sub

    ''' <summary>
    ''' Draws the frame of some object
    ''' like process description, stream name, quantity descriprtion... let's work!
    ''' </summary>
    ''' <param name="DescPos">Description index.</param>
    ''' <param name="LWidth">Width of the frame in pixels.</param>
    ''' <param name="LHeight">Height of the frame in pixels.</param>
    ''' <remarks></remarks>
    Public Sub DrawDescFrame(ByVal DescPos As Integer, ByVal LWidth As Single, ByVal LHeight As Single)
        'respects zoom and pan

        Dim intFrColor, intBacColor As Integer
        Dim SDir As Integer

        ' A positive index draws in the label colour. Zero or a negative index paints the box in
        ' the background colour.
        SDir = Math.Sign(DescPos)
        DescPos = Math.Abs(DescPos)

        ' borders of the name frame
        Dim x1!, y1!, x2!, y2!
        x1 = (GUI.X1D(DescPos) - ZM.X1) * ZM.FactX - LWidth / 2
        y1 = (GUI.Y1D(DescPos) - ZM.Y1) * ZM.FactY - LHeight / 2
        x2 = x1 + LWidth
        y2 = y1 + LHeight

        'positive node
        intFrColor = CFG.SColorL
        intBacColor = G_FColor
        If SDir <= 0 Then
            'negative node
            intFrColor = CFG.BColor
            intBacColor = CFG.BColor
        End If

        'jediná tlouš»ka a barva
        '..... a co když nemá barvu CFG.BColor a bude chtít TESTOVAT LINIE volby STRIPE
        'jakou barvu pak zvolit   2008
        Call DrawBox(x1, y1, x2, y2, intFrColor, True)
        Call DrawBox(x1, y1, x2, y2, intFrColor, False)

    End Sub

#End Region

#Region "Rectangular nodes"


    'limity jsou poèítány, ale MarkStrmLabel v MarkWholeSystem vypocita limity jednou vicekrat 
    ''' <summary>
    ''' Draws a rectangular node to the GUI canvas.
    ''' </summary>
    ''' <param name="NodePos">Node index.</param>
    ''' <remarks></remarks>
    Public Sub DrawNodeFrame(ByVal NodePos As Integer)
        'respects zoom and pan

        'Modified: Miskolc, 12.3.2012

        Dim intFrColor, intBacColor, intLineColor As Integer
        Dim SDir As Integer

        SDir = Math.Sign(NodePos)
        NodePos = Math.Abs(NodePos)

        'macro
        intBacColor = BDT.NColor
        intLineColor = G_FColor
        intFrColor = G_FColor
        If SDir <= 0 Then
            intLineColor = GetEditingColor(Math.Abs(NodePos))
            intFrColor = CFG.BColor
        End If

        Dim x1, y1, x2, y2 As Single
        Call NodeFramePosition(NodePos, 0, x1, y1, x2, y2)

        Call DrawBox(x1, y1, x2, y2, intBacColor, True)
        Call DrawBox(x1, y1, x2, y2, intLineColor, False)

        ' The inner frame is inset by one strip when that is wider than 2 pixels, and by 1.5
        ' strips rounded otherwise. A strip of 2 at zoom 0.5 gives an inset of 3.
        If NodeStrip * ZM.FactX > 2 Then
            Call NodeFramePosition(NodePos, NodeStrip, x1, y1, x2, y2)
        Else
            Call NodeFramePosition(NodePos, CInt(1.5 * NodeStrip), x1, y1, x2, y2)
        End If

        'this node is a real node
        If BDT.Node.BaN(NodePos) = 1 Then
            ' Real nodes that GetRNodePos finds get the inner area filled in NColorR, and the
            ' outline below then uses that colour too.
            If intBacColor <> CFG.NColorR Then
                'this is rNode
                'macro
                If GetRNodePos(BDT.Node.ID(NodePos)) > 0 Then
                    intBacColor = CFG.NColorR
                    Call DrawBox(x1, y1, x2, y2, intBacColor, True)
                End If
            End If
        End If

        Call DrawBox(x1, y1, x2, y2, intBacColor, False)

        'hystory mark
        If BDT.Node.BaN(NodePos) = 1 Then
            If intBacColor <> CFG.NColorHy Then
                'this is hyNode
                If BDT.Node.HyN(NodePos) <> 0 Then
                    'macro
                    Call NodeFramePosition(NodePos, 2 * NodeStrip, x1, y1, x2, y2)

                    ' The history area is inset by two strips. On a node too small for that the
                    ' box is empty, and the mark is skipped.
                    If x1 < x2 And y1 < y2 Then
                        intBacColor = CFG.NColorHy
                        Call DrawBox(x1, y1, x2, y2, intBacColor, True)
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' This procedure does not respect zoom look at! 
    ''' Checks whole size and add frame with info lines
    ''' </summary>
    ''' <param name="NodePos">Node index.</param>
    ''' <param name="RowCount">Number of rows of the node.</param>
    ''' <remarks></remarks>
    Public Sub DrawNodeFrame2(ByVal NodePos As Integer, ByVal RowCount As Integer)
        'respects zoom and pan
        'version for drawing the next node columns

        Dim intFrColor, intLineColor As Integer
        Dim SDir As Integer

        SDir = Math.Sign(NodePos)
        NodePos = Math.Abs(NodePos)

        intFrColor = BDT.NColor
        intLineColor = G_FColor

        If SDir <= 0 Then
            intLineColor = CFG.BColor
        End If

        'macro
        Dim x1, y1, x2, y2 As Single
        Call NodeFramePosition(NodePos, 0, x1, y1, x2, y2)
        Call WholeInfoOnForm(x2 - x1, y2 - y1, x1, y1, x2, y2)

        Call DrawBox(x1, y1, x2, y2, intFrColor, True)
        Call DrawBox(x1, y1, x2, y2, intLineColor, False)

        'information separator
        If RowCount < 1 Then RowCount = 1
        ' With RowCount at least 1, yStep is the row height. Only the line under the first row is
        ' drawn.
        Dim xCen, yStep As Single
        xCen = (x2 - x1) / 2
        'macro
        yStep = (y2 - y1) / RowCount

        'info separators
        Call DrawLine(x1, y1 + yStep, x2, y1 + yStep, DashStyle.Solid, 1, intLineColor)

        ' The captured area is one pixel wider on the left and top, and two on the right and
        ' bottom, so it includes the outline.
        CaptureRectangle(x1 - 1, y1 - 1, x2 + 2, y2 + 2)

    End Sub

#End Region

#Region "Temporary graphics for editing form"

    ''' <summary>
    ''' Gets graphics object for form scale and size.
    ''' </summary>
    ''' <param name="Frm">Form</param>
    ''' <returns></returns>
    ''' <remarks>Modified: Insbruck, 18.2.2022.</remarks>
    Public Function GetGraphicsObject(ByVal Frm As Form) As System.Drawing.Graphics
        'returns the graphics object for sizing the form

        Dim intFrWidth As Integer
        Dim intFrHeight As Integer

        ' When G_PrintWholeSchema is set, the bitmap is sized to the client area of a form
        ' covering the screen, not to the form's current size.
        MaximumClientSize(Frm, G_MenuH, G_HelpH, intFrWidth, intFrHeight)

        'proši føt tady na optiminale(preloadED)

        ' sizing the form
        On Error Resume Next
        ' On a zero or negative size the Bitmap constructor throws. Execution resumes, FromImage
        ' then fails as well, and Nothing is returned, which DrawSchema checks for.
        Dim image As New System.Drawing.Bitmap(intFrWidth, intFrHeight)
        ' Setting the bitmap as BackgroundImage keeps everything drawn on it across repaints. The
        ' returned Graphics belongs to the caller, which disposes the old one before asking for a
        ' new one.
        Frm.BackgroundImage = image

        'check  2012.3
        'vraci to obrazovku size k User
        'maybe it is responsible for that screens
        'testuj s frmOpenSystem

        'z obrazku vyroba graph objekt, ze ktereho kresli
        Dim gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(image)

        Return gr

    End Function

    ''' <summary>
    ''' GetGraphicsObect for groupboxes for us in fPrint
    ''' callled only from edtVar.. because out of desired position
    ''' edited variable group box
    ''' </summary>
    ''' <param name="Frm">form</param>
    ''' <returns></returns>
    ''' <remarks>Modified: Skalka, 18.2.2009.</remarks>
    Public Function GetGraphicsObject(ByVal Frm As GroupBox) As System.Drawing.Graphics
        'returns the graphics object for a groupbox
        'called only from edtVar.. because out of desired position
        'edited variable group box

        Dim intFrWidth As Integer = Frm.Width
        Dim intFrHeight As Integer = Frm.Height

        ' sizing the groupbox
        On Error Resume Next
        Dim image As New System.Drawing.Bitmap(intFrWidth, intFrHeight)
        Frm.BackgroundImage = image

        'z obrazku vyroba graph objekt, ze ktereho kresli
        Dim gr As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(image)

        Return gr

    End Function

    ''' <summary>
    ''' Draws a fresh picture of a stream on the GUI canvas.
    ''' </summary>
    ''' <param name="StrmPos">Stream index.</param>
    ''' <remarks>
    ''' Old stream is deleted. Stream with changed properties of same type
    ''' (q -> c, T -> ?, p -> ?) is inserted.
    ''' </remarks>
    Public Sub DrawStrmToEdit(ByVal StrmPos As Integer)
        'nakresli jedinou deformovanou v danem typu steamu
        'ostatni zustava v puvodni podobe
        'reakce na prekresleni behem oprav ve zmìnì strun koneènému produktu z nestandardním prùbìhem

        'delete editing stream
        Call DrawStrm(-Math.Abs(StrmPos))

        ' The stream is first erased with a negative index. It is then drawn with three globals
        ' temporarily set: the thickness, the stream colour and the label colour, with both
        ' colours set to the editing colour. All three are restored at the end.
        Dim intBodyThickness, intBodyColor, intSColorL, intEditColor As Integer
        intBodyThickness = DRW.SThick
        intBodyColor = BDT.SColor(Math.Abs(StrmPos))
        intSColorL = CFG.SColorL
        intEditColor = GetEditingColor(Math.Abs(StrmPos))

        'macro
        DRW.SThick = CInt(2 / (ZM.FactX + ZM.FactY))     '2004.1 dし? 1.4;minima
        ' The thickness above makes DrawStrmParts, which multiplies by the mean zoom, draw about
        ' one pixel. Zoom 0.5 gives SThick 2 and a drawn width of 1.
        BDT.SColor(Math.Abs(StrmPos)) = intEditColor
        CFG.SColorL = intEditColor

        '... with Printer
        'temporary color
        Call DrawStrmParts(Math.Abs(StrmPos), GetLStyle(StrmPos))

        'temporary color
        Call DrawStrmArrow(Math.Abs(StrmPos))

        'temporary color
        Call DrawStrmLabel(Math.Abs(StrmPos))

        CFG.SColorL = intSColorL
        BDT.SColor(Math.Abs(StrmPos)) = intBodyColor
        DRW.SThick = intBodyThickness

    End Sub

#End Region

#Region "Form size for printing"

    ''' <summary>
    ''' Eliminates shadow from form`s maximum size.
    ''' </summary>
    ''' <param name="Frm">Form</param>
    ''' <param name="MenuH"> Menu height.</param>
    ''' <param name="HelpH">Help bar height.</param>
    ''' <param name="intCWidth">Client size width.</param>
    ''' <param name="intCHeight">Client size Height.</param>
    Public Sub MaximumClientSize(ByVal Frm As Form, ByVal MenuH As Integer, ByVal HelpH As Integer, ByRef intCWidth As Integer, ByRef intCHeight As Integer)
        Dim intScrWidth, intScrHeight As Integer

        'compatibility - Screen class changes - 2013
        intScrWidth = Screen.PrimaryScreen.Bounds.Width
        intScrHeight = Screen.PrimaryScreen.Bounds.Height
        'end of compatibility

        'z prostoru formu pro obrazek ve skuteèné velikosti
        'zrusi ostatní okna a zkratky rvactoolbar a zoombar a status.bar a nafte.engine                2012-04

        ' simulace velikosti okna
        With Frm
            Dim intFormWidth, intFormHeight As Integer
            intFormWidth = .Width
            intFormHeight = .Height

            ' When the form is maximized or the whole schema is not being printed, the current
            ' client area is used. Otherwise it is the client area the form would have when
            ' covering the primary screen. HelpH is negative, so subtracting it adds the status
            ' bar height: client 600, menu 24 and help -22 give 598.
            If .WindowState = FormWindowState.Maximized Or (Not G_PrintWholeSchema) Then
                intCWidth = .ClientSize.Width
                intCHeight = .ClientSize.Height - MenuH - HelpH
            ElseIf G_PrintWholeSchema Then
                ' Example: a screen 1920 wide and a form 816 wide with client width 800 give 1904.
                intCWidth = intScrWidth - (intFormWidth - .ClientSize.Width)
                intCHeight = intScrHeight - (intFormHeight - .ClientSize.Height) - MenuH - HelpH
            End If
        End With
    End Sub

#End Region

#Region "Stream-shape manipulation during of PHYSICAL object editing"

    ''' <summary>
    ''' Shapes a input stream fraction by shaping the other fraction.
    ''' </summary>
    ''' <param name="SFrac">Stream fraction.</param>
    ''' <param name="X1">x-coordinate of the first corner of a frame.</param>
    ''' <param name="Y1">y-coordinate of the first corner of a frame.</param>
    ''' <param name="X2">x-coordinate of the second corner of a frame.</param>
    ''' <param name="Y2">y-coordinate of the second corner of a frame.</param>
    ''' <remarks></remarks>
    Public Sub ShapeInputStream(ByRef SFrac As TypeSFrac,
        ByVal X1 As Single, ByVal Y1 As Single,
        ByVal X2 As Single, ByVal Y2 As Single)
        'modifies 2. fraction on moving down by PHYS object

        Dim sx As Single
        Dim sy As Single

        ' Only input streams between two ordinary nodes are handled here. Output streams go to
        ' ShapeOutputStream, and environment or inside streams go to ShiftEnvironStream.
        If SFrac.Out Then Exit Sub
        If SFrac.Env Or SFrac.Inside Then Exit Sub

        On Error GoTo eh

        ' The node end of an input stream is its last point, so the shift is measured from the end
        ' of the last segment. Example: an end at (200, 150) with the frame corner moved to (210,
        ' 140) gives sx = 10 and sy = -10.
        sx = X2 - SFrac.X2(SFrac.n)
        sy = Y2 - SFrac.Y2(SFrac.n)

        If SFrac.n = 1 Then
            'one segment of a stream
            SFrac.X2(1) = SFrac.X2(1) + sx
            SFrac.w(1) = SFrac.X2(1) - SFrac.X1(1)

            SFrac.Y2(1) = SFrac.Y2(1) + sy
            SFrac.H(1) = SFrac.Y2(1) - SFrac.Y1(1)
            Exit Sub
        End If

        'the input direction is opposite to the output
        Call RedirectSFrac(SFrac)
        ShapeOutputStreamHorz(SFrac, sx)
        ShapeOutputStreamVert(SFrac, sy)

eh:
        Call RedirectSFrac(SFrac)
        If Err.Number <> 0 Then
            Call ErrBeep()
        End If

    End Sub

    ''' <summary>
    ''' Shapes the output stream fraction using the modification of the other fraction
    ''' </summary>
    ''' <param name="SFrac">Stream fraction.</param>
    ''' <param name="X1">x-coordinate of the first corner of a frame.</param>
    ''' <param name="Y1">y-coordinate of the first corner of a frame.</param>
    ''' <param name="X2">x-coordinate of the second corner of a frame.</param>
    ''' <param name="Y2">y-coordinate of the second corner of a frame.</param>
    ''' <remarks></remarks>
    Public Sub ShapeOutputStream(ByRef SFrac As TypeSFrac,
        ByVal X1 As Single, ByVal Y1 As Single,
        ByVal X2 As Single, ByVal Y2 As Single)
        'modifies 1. fraction when PHYS particular editing form is moved

        Dim sx As Single
        Dim sy As Single

        If Not SFrac.Out Then Exit Sub
        If SFrac.Env Or SFrac.Inside Then Exit Sub

        On Error GoTo eh

        ' For an output stream the node end is the start of segment 1.
        sx = X1 - SFrac.X1(1)
        sy = Y1 - SFrac.Y1(1)

        ' With one segment only the node end moves; the other end stays where it is.
        If SFrac.n = 1 Then
            'one segment of a stream
            SFrac.X1(1) = SFrac.X1(1) + sx
            SFrac.w(1) = SFrac.X2(1) - SFrac.X1(1)

            SFrac.Y1(1) = SFrac.Y1(1) + sy
            SFrac.H(1) = SFrac.Y2(1) - SFrac.Y1(1)
            Exit Sub
        End If

        'the output direction is the same as the horizontal
        ShapeOutputStreamHorz(SFrac, sx)
        ShapeOutputStreamVert(SFrac, sy)

eh:
        If Err.Number <> 0 Then
            Call ErrBeep()
        End If

    End Sub

    ''' <summary>
    ''' Modifies vertical input (or output) stream fraction when user moves the output node
    ''' </summary>
    ''' <param name="SFrac">Stream fraction.</param>
    ''' <param name="ShiftY">Shift in the Y-axis.</param>
    ''' <remarks></remarks>
    Public Sub ShapeOutputStreamVert(ByRef SFrac As TypeSFrac,
        ByVal ShiftY As Single)
        'Purpose: Může zde vzniknout èárka úplnì?               2008-03

        Dim i As Integer
        Dim kraty_h As Integer
        Dim sy As Single
        Dim hp As Single

        ' This works outward from the first point. Segment 1 starts at the moved node, and the
        ' shift is passed down the chain until some segment can absorb it. The far end of the last
        ' segment is never moved, because it sits on the other node.
        If Not SFrac.Out Then Exit Sub
        If ShiftY = 0 Then Exit Sub
        On Error GoTo eh

        ' This is the shortest stub a bendable segment keeps next to the node: two node strips, so
        ' 6 for a strip of 3.
        kraty_h = NodeStrip * 2

        'new:
        'modifies the first output fraction of a stream
        'according to SFrac.X2(1) and SFrac.Y2(1)

        Dim ShSign As Integer = 1
        ' ShSign is the sign of the first nonzero height. When every height is zero it is +1 for
        ' Sdir = 1 and -1 otherwise. Multiplying by it lets the tests below treat the stream's own
        ' direction as positive.
        Dim dblFrH As Single = FirstNonzeroSFracH(SFrac)
        If SFrac.Sdir = 1 Then
            'positive quantity
            If dblFrH < 0 Then
                ShSign = -1
            End If
        Else
            'negative quantity
            ShSign = -1
            If dblFrH > 0 Then
                ShSign = 1
            End If
        End If

        sy = ShiftY
        SFrac.Y1(1) = SFrac.Y1(1) + sy

        If SFrac.n = 1 Then Exit Sub

        For i = 1 To SFrac.n   '1, 2? 

            'vert -> remains vert 
            If SFrac.Vert(i) Or SFrac.Angd(i) Then
                ' hp is how much of this segment may be used up while still keeping the stub.
                ' Example: H = 50, ShSign = 1 and a stub of 6 give hp = 44. A shift of 10 shortens
                ' H to 40 and stops there. A shift of 60 sets H to 6 and passes the remaining 16
                ' on to the next segment.
                hp = SFrac.H(i) * ShSign - kraty_h
                'dTLT 03 message?

                If SFrac.H(i) = 0 Then hp = sy * ShSign
                If SFrac.H(i) * ShSign >= 0 Then
                    'direction ok
                    If sy * ShSign <= hp Then
                        'enough segment length for changes by node dimension ...case i,0
                        SFrac.H(i) = SFrac.H(i) - sy
                        Select Case i
                            Case SFrac.n
                                If i > 1 Then
                                    'adjust the segment length (stretch) on right side of a node
                                    SFrac.H(i) = SFrac.Y2(i) - SFrac.Y2(i - 1)
                                    SFrac.Y1(i) = SFrac.Y2(i - 1)
                                End If
                            Case Is > 1
                                'the first segment does not change its point of beginning
                                'only segments after it
                                SFrac.Y1(i) = SFrac.Y2(i - 1)
                            Case 1
                                'point of beginning of segment chnages
                                'but 1lst segm. represent given part of node
                                i = i
                        End Select
                        sy = 0
                    Else
                        'not able to keep direction and enought segment length

                        sy = (sy * ShSign - hp) * ShSign          'point sy cotinue after node
                        SFrac.H(i) = kraty_h * ShSign            'o square
                        Select Case i
                            ' The far end of the last segment stays fixed. Its start is pulled
                            ' back to leave the stub, and the previous segment has to meet it.
                            Case SFrac.n
                                'last fraction,
                                'bend of horz in node, 
                                'change last output fraction H!
                                SFrac.Y1(i) = SFrac.Y2(i) - SFrac.H(i)

                                'change last second-to-last output fraction H!
                                If i > 1 Then
                                    'check consistency
                                    If SFrac.Y1(i - 1) + SFrac.H(i - 1) = SFrac.Y2(i) Then
                                        'feasible
                                        'do nothing
                                    Else
                                        'not feasible
                                        If i = 2 Then
                                            'apply to last output fraction
                                            If i < SFrac.n Then
                                                'original code
                                                SFrac.Y1(i) = SFrac.Y1(i - 1) + SFrac.H(i - 1)
                                            Else
                                                'bend the previous fraction to the node
                                                SFrac.Y1(i) = SFrac.Y2(i) - SFrac.H(i)
                                                ' With exactly two segments, segment 1 is bent so it
                                                ' ends where segment 2 now starts. It is flagged as
                                                ' angled so later reshaping may tilt it.
                                                SFrac.Y2(i - 1) = SFrac.Y1(i)
                                                SFrac.H(i - 1) = SFrac.Y2(i - 1) - SFrac.Y1(i - 1)
                                                SFrac.Angd(i - 1) = True
                                                SFrac.Horz(i - 1) = False
                                            End If

                                        Else
                                            'too complicated
                                            ' give up
                                            Call ReduceSFrac(SFrac)
                                            ' Three or more segments that no longer line up are
                                            ' collapsed by ReduceSFrac, and the rest of the shift
                                            ' is dropped.
                                            sy = 0
                                            Exit For
                                        End If
                                    End If
                                End If
                            Case Is > 1
                                'point of beginning of segment of next output fraction
                                'continue node forward
                                SFrac.Y1(i) = SFrac.Y2(i - 1)
                            Case 1
                                If SFrac.Angd(i) Then
                                    'change last output fraction H!
                                    SFrac.H(i) = SFrac.Y2(i) - SFrac.Y1(i)
                                End If
                        End Select
                    End If
                Else
                    'direction does not correspond
                    SFrac.H(i) = SFrac.H(i) - sy
                    ' The segment above ran against the stream direction and took the whole shift,
                    ' so the segments after it keep their place.
                    If i > 1 Then
                        SFrac.Y1(i) = SFrac.Y2(i - 1)
                    End If
                    sy = 0
                End If
            ElseIf SFrac.Horz(i) Then
                ' A horizontal segment cannot absorb a vertical shift. It is moved whole to start
                ' at the previous segment's end, its H is forced to 0, and the shift carries on to
                ' the next segment.
                Select Case i
                    Case SFrac.n
                        If i > 1 Then
                            'do musí navazovat na pøedchozí èást
                            If SFrac.Y2(i) = SFrac.Y2(i - 1) Then
                                'feasible
                                'do nothing
                            Else
                                'not feasible to be corrected automatically
                                If i = 2 Then
                                    SFrac.Y1(i) = SFrac.Y2(i - 1)
                                Else
                                    'too complicated
                                    ' give up
                                    Call ReduceSFrac(SFrac)
                                    sy = 0
                                    Exit For
                                End If
                            End If
                        End If
                    Case Is > 1
                        'pøevezmi ukonèení pøedchozí èásti
                        SFrac.Y1(i) = SFrac.Y2(i - 1)
                    Case 1
                        'dTLT 03 message?
                        i = i
                End Select
                'horz -> horz            (must not be removed (like in other procedures)
                '(no need to modify the height)
                'pøesahem korigováno na seededit
                SFrac.H(i) = 0
            End If

            Select Case i
                Case SFrac.n
                    'do nothing
                Case Is < SFrac.n
                    ' The end is recomputed from start and height for every segment except the
                    ' last, so segment i+1 can take its start from Y2(i).
                    SFrac.Y2(i) = SFrac.Y1(i) + SFrac.H(i)
                Case Else
                    i = i
            End Select

            'nav i!  'navaznost ukoncenim po posunu
            If sy = 0 Then Exit Sub
        Next i

eh:
        If Err.Number <> 0 Then
            Call ErrBeep()
        End If

    End Sub

    ''' <summary>
    ''' Modifies horizontal input (or output) stream fraction
    ''' when user moves the output node
    ''' </summary>
    ''' <param name="SFrac">Stream fraction.</param>
    ''' <param name="ShiftX">Shift in the X-axis.</param>
    ''' <remarks></remarks>
    Public Sub ShapeOutputStreamHorz(ByRef SFrac As TypeSFrac,
        ByVal ShiftX As Single)
        'Purpose: Test take a look after pulling out first fraction
        'Purpose: Všechny jsou zmìnìny jako výstupující
        '!CHECKED s ShapeOutputStreamVert           2008-01
        'Update:  navaznost je zaruèena: SFrac.X1(i) = SFrac.X2(i-1) na konci  2008-03

        Dim i As Integer
        Dim kraty_w As Integer
        Dim sx As Single
        Dim hp As Single

        If Not SFrac.Out Then Exit Sub
        If ShiftX = 0 Then Exit Sub
        On Error GoTo eh

        kraty_w = NodeStrip * 2

        'new:
        'modifies the first fraction of a stream
        'according to SFrac.X1(1) and SFrac.Y1(1)

        Dim ShSign As Integer = 1
        Dim dblFrW As Single = FirstNonzeroSFracW(SFrac)
        If SFrac.Sdir = 1 Then
            'positive quantity
            If dblFrW < 0 Then
                ShSign = -1
            End If
        Else
            'negative quantity
            ShSign = -1
            If dblFrW > 0 Then
                ShSign = 1
            End If
        End If

        sx = ShiftX
        SFrac.X1(1) = SFrac.X1(1) + sx

        If SFrac.n = 1 Then Exit Sub

        For i = 1 To SFrac.n   '1, 2? 

            '(horz->horz) or angd -> remains horz or angd
            If SFrac.Horz(i) Or SFrac.Angd(i) Then
                ' hp works as in the vertical version: w = 80 with a stub of 6 leaves 74 to
                ' absorb.
                hp = SFrac.w(i) * ShSign - kraty_w
                'dTLT 03 message?

                If SFrac.w(i) = 0 Then hp = sx * ShSign
                If SFrac.w(i) * ShSign >= 0 Then
                    'direction ok
                    If sx * ShSign <= hp Then
                        'enough segment length for changes by node dimension ...case i,0
                        SFrac.w(i) = SFrac.w(i) - sx

                        Select Case i
                            Case SFrac.n
                                If i > 1 Then
                                    'adjust the segment length (stretch) on right side of a node
                                    SFrac.w(i) = SFrac.X2(i) - SFrac.X2(i - 1)
                                    SFrac.X1(i) = SFrac.X2(i - 1)
                                End If
                            Case Is > 1
                                'the first segment does change its point of beginning
                                'only segments after it
                                SFrac.X1(i) = SFrac.X2(i - 1)
                            Case 1
                                'point of beginning segment chanes
                                'but 1lst segm. represent given part of node
                                i = i
                        End Select
                        sx = 0
                    Else
                        'not able to keep direction and enought segment length

                        sx = (sx * ShSign - hp) * ShSign          'point sx cotinue after node
                        SFrac.w(i) = kraty_w * ShSign            'o square

                        Select Case i
                            Case SFrac.n
                                'last fraction,
                                'bend of horz in node, 
                                'change last output fraction H!
                                SFrac.X1(i) = SFrac.X2(i) - SFrac.w(i)

                                'change last second-to-last output fraction H!
                                If i > 1 Then
                                    'check consistency
                                    If SFrac.X1(i - 1) + SFrac.w(i - 1) = SFrac.X2(i) Then
                                        'feasible
                                        'do nothing
                                    Else
                                        'not feasible
                                        If i = 2 Then
                                            'apply to last output fraction
                                            If i < SFrac.n Then
                                                'original code
                                                SFrac.X1(i) = SFrac.X1(i - 1) + SFrac.w(i - 1)
                                            Else
                                                'bend the previous fraction to the node
                                                SFrac.X1(i) = SFrac.X2(i) - SFrac.w(i)
                                                SFrac.X2(i - 1) = SFrac.X1(i)
                                                SFrac.w(i - 1) = SFrac.X2(i - 1) - SFrac.X1(i - 1)
                                                SFrac.Angd(i - 1) = True
                                                SFrac.Vert(i - 1) = False
                                            End If
                                        Else
                                            'too complicated
                                            ' give up
                                            Call ReduceSFrac(SFrac)
                                            sx = 0
                                            Exit For
                                        End If
                                    End If
                                End If
                            Case Is > 1
                                'point of beginning of segment of next output fraction
                                'continue node forward
                                SFrac.X1(i) = SFrac.X2(i - 1)
                            Case 1
                                If SFrac.Angd(i) Then
                                    'change last output fraction H!
                                    SFrac.w(i) = SFrac.X2(i) - SFrac.X1(i)
                                End If
                        End Select
                    End If
                Else
                    'direction does not correspond
                    SFrac.w(i) = SFrac.w(i) - sx
                    If i > 1 Then
                        SFrac.X1(i) = SFrac.X2(i - 1)
                    End If
                    sx = 0
                End If
            ElseIf SFrac.Vert(i) Then
                ' A vertical segment is moved whole to start at the previous segment's end, its w
                ' is forced to 0, and the shift carries on.
                Select Case i
                    Case SFrac.n
                        If i > 1 Then
                            If SFrac.X1(i - 1) + SFrac.w(i - 1) = SFrac.X2(i) Then
                                'feasible
                                'do nothing
                            Else
                                'not feasible to be corrected automatically
                                If i = 2 Then
                                    SFrac.X1(i) = SFrac.X1(i - 1) + SFrac.w(i - 1)
                                Else
                                    'too complicated
                                    'give up
                                    Call ReduceSFrac(SFrac)
                                    sx = 0
                                    Exit For
                                End If
                            End If
                        End If
                    Case Is > 1
                        SFrac.X1(i) = SFrac.X2(i - 1)
                    Case 1
                        'dTLT 03 message?
                        i = i
                End Select

                SFrac.w(i) = 0
            End If

            Select Case i
                Case SFrac.n
                    'do nothing
                Case Is < SFrac.n
                    SFrac.X2(i) = SFrac.X1(i) + SFrac.w(i)
                Case Else
                    i = i
            End Select

            'navaznost ukoncenim po posunu
            If sx = 0 Then Exit Sub
        Next i

eh:
        If Err.Number <> 0 Then
            Call ErrBeep()
        End If
    End Sub


    ''' <summary>
    ''' Shift an envionment stream fraction
    ''' </summary>
    ''' <param name="SFrac">Stream fraction.</param>
    ''' <param name="X1">x-coordinate of the first corner of a frame.</param>
    ''' <param name="Y1">y-coordinate of the first corner of a frame.</param>
    ''' <param name="X2">x-coordinate of the second corner of a frame.</param>
    ''' <param name="Y2">y-coordinate of the second corner of a frame.</param>
    ''' <remarks></remarks>
    Public Sub ShiftEnvironStream(ByRef SFrac As TypeSFrac,
        ByVal X1 As Single, ByVal Y1 As Single,
        ByVal X2 As Single, ByVal Y2 As Single)
        'Purpose: shift environment stream fraction on a moved PHYS object
        'Last update: Miskolc, 5.4.2013

        Dim i As Integer
        Dim sx As Single
        Dim sy As Single

        If SFrac.Env Or SFrac.Inside Then
        Else
            Exit Sub
        End If

        On Error GoTo eh

        ' The reference point is the start of the stream when it leaves the node, and its end
        ' otherwise. Every segment moves by the same offset, so the shape is kept.
        If SFrac.Out Then
            'I called in drawline as Inside
            sx = X1 - SFrac.X1(1)
            sy = Y1 - SFrac.Y1(1)
        Else
            'neresem jestli je out nebo in
            sx = X2 - SFrac.X2(SFrac.n)
            sy = Y2 - SFrac.Y2(SFrac.n)
        End If

        For i = 1 To SFrac.n
            SFrac.X1(i) = SFrac.X1(i) + sx
            SFrac.X2(i) = SFrac.X2(i) + sx
            SFrac.Y1(i) = SFrac.Y1(i) + sy
            SFrac.Y2(i) = SFrac.Y2(i) + sy
        Next i

eh:
        If Err.Number <> 0 Then
            Call ErrBeep()
        End If
    End Sub

    ''' <summary>
    ''' Obtain stream fraction
    ''' </summary>
    ''' <param name="SFrac">Stream fraction.</param>
    ''' <param name="NodePos">Node index.</param>
    ''' <param name="StrmPos">Stream index.</param>
    ''' <remarks></remarks>
    Public Sub StartSFrac(ByRef SFrac As TypeSFrac, ByVal NodePos As Integer, ByVal StrmPos As Integer)
        'fills SFrac() for given stream
        'based on realized changes by PHYS object movement
        'as it is no selection of node-stream spatial fractions

        If GUI.PPL(StrmPos) = 0 Then Exit Sub

        ' When PPL is 0 the routine exits above, and SFrac is left as it was.
        Call RedimPresSFrac(SFrac, GUI.PPL(StrmPos))

        'indication of an output stream fraction
        'the flow is suppose out of node position
        SFrac.Out = (BDT.SN1(StrmPos) = NodePos)
        'of environment type of stream
        SFrac.Env = (BDT.SN1(StrmPos) = 0 Or BDT.SN2(StrmPos) = 0)
        'definition of potential direction due to system definition
        SFrac.Sdir = GUI.SDir(StrmPos)

        ' Out means the node is the stream's first node, and Env means either end is node 0.
        ' Environment streams are also marked Inside, so DrawStrmShape moves them whole.
        SFrac.Inside = SFrac.Env

        Dim i As Integer
        For i = 1 To GUI.PPL(StrmPos)    'i.pos. fract., delka jedno dimen (G_MinNodeW!)!

            SFrac.X1(i) = GUI.X1F(StrmPos, i)
            SFrac.Y1(i) = GUI.Y1F(StrmPos, i)
            SFrac.X2(i) = GUI.X2F(StrmPos, i)
            SFrac.Y2(i) = GUI.Y2F(StrmPos, i)

            'Need to correct the fractional cordinates
            SFrac.w(i) = SFrac.X2(i) - SFrac.X1(i)
            SFrac.H(i) = SFrac.Y2(i) - SFrac.Y1(i)

            'dTLT 03 identification of segment shape does not correspond to reality
            'shape identification
            SFrac.Vert(i) = (CInt(SFrac.w(i)) = 0) And (CInt(SFrac.H(i)) <> 0)
            SFrac.Horz(i) = (CInt(SFrac.w(i)) <> 0) And (CInt(SFrac.H(i)) = 0)
            SFrac.Angd(i) = (CInt(SFrac.w(i)) <> 0) And (CInt(SFrac.H(i)) <> 0)

        Next

        Call CleanSFrac(SFrac)

        ' Only streams between two nodes get the jog from BreakSFrac.
        If SFrac.Env Then Exit Sub
        Call BreakSFrac(SFrac)

    End Sub

    ''' <summary>
    ''' Initializes stream fraction for area selected nodes
    ''' of the stream area
    ''' </summary>
    ''' <param name="SFrac">Stream fraction.</param>
    ''' <param name="NodePos">Node index.</param>
    ''' <param name="StrmPos">Stream index.</param>
    ''' <remarks></remarks>
    Public Sub StartAreaSFrac(ByRef SFrac As TypeSFrac, ByVal SelNode() As Integer,
        ByVal NodePos As Integer, ByVal StrmPos As Integer)
        'fills SFrac() for given stream based on the node mode NodePos
        'it depends on location of RefNode and RotNode to this stream and NodePos
        'suitable for moving group of nodes with selected nodes only
        'if selection disturbe IO pair, it acts like only with one node
        '-use global var: ModeSelGr(related on groupSelect each destination)
        'IN:
        ' hmm... co kdyz neni ani jeden
        'inner stream is taken as output
        'if selected nodes (1 or 2) insert env str attached to sel nodes
        'no error allowing here (not selected group of nodes for shifting)

        StrmPos = Math.Abs(StrmPos)

        If GUI.PPL(StrmPos) = 0 Then Exit Sub

        Call RedimPresSFrac(SFrac, GUI.PPL(StrmPos))

        Dim i As Integer
        Dim R1, R2, R1SelFl, R2SelFl As Integer '1,2 .. order
        R1 = BDT.SN1(StrmPos)
        R2 = BDT.SN2(StrmPos)

        '(change direction?)
        'Here it is correct, if was not changes on input fractions, 
        '1.SFrac.Out then is used only SFrac(1) 
        'and with modified W(1) and X2(1) by moved node 
        'in big part of procedure is handle with input fraction or
        'with first node of output frationds
        'therefore have to be correct original webs not only definitively fraction boundary 
        'and has to be handle only in part of output fraction
        'it is not correct for handling second node and output fractions are hidden by node
        Dim NoCut, NoCutRev As Boolean
        ' Out is set only when the moved node is the stream's first node and the stream runs
        ' forward (SDir = 1).
        NoCut = (NodePos = R1) And (GUI.SDir(StrmPos) = 1)
        NoCutRev = (NodePos = R2) And (GUI.SDir(StrmPos) = -1)

        'corrected by setting this stream as out fraction

        'pořadi I/O stream

        'dTLT 03 message?

        SFrac.Out = NoCut

        '3.4.
        SFrac.Sdir = GUI.SDir(StrmPos)
        '3.4.
        R1SelFl = GetVarVectorIdx(1, R1, SelNode)
        ' An index of 0 is taken to mean that node is not selected.
        R2SelFl = GetVarVectorIdx(1, R2, SelNode)

        SFrac.Env = False
        SFrac.Inside = False

        ' If the other end is node 0, this is an environment stream. If the other node is also
        ' selected, the stream moves whole with the group (Inside). Otherwise the stream is
        ' reshaped. When NodePos is neither end, both flags stay False.
        If NodePos = R1 Then 'if R1=0 node1 is the same as node0 = env.str       2009-02
            If R2 = 0 Then
                SFrac.Env = True
            ElseIf R2SelFl = 0 Then
                'inner stream infinitesimaly small chunk
                'handled as emnv.str.
                SFrac.Inside = False
            Else
                SFrac.Inside = True
            End If
        ElseIf NodePos = R2 Then        'if R2=0 node2 is the same as node0 = env.str       2009-02
            If R1 = 0 Then
                SFrac.Env = True
            ElseIf R1SelFl = 0 Then
                'inner stream infinitesimaly small chunk
                'handled as emnv.str.
                SFrac.Inside = False
            Else
                SFrac.Inside = True
            End If
        Else
            i = i
        End If

        'environment stream converted to internal stream
        If SFrac.Env Then SFrac.Inside = True

        For i = 1 To GUI.PPL(StrmPos)    'i.pos. fract., delka jedno dimen (G_MinNodeW!)!

            SFrac.X1(i) = GUI.X1F(StrmPos, i)
            SFrac.Y1(i) = GUI.Y1F(StrmPos, i)
            SFrac.X2(i) = GUI.X2F(StrmPos, i)
            SFrac.Y2(i) = GUI.Y2F(StrmPos, i)

            'Need to correct the fractional cordinates
            SFrac.w(i) = SFrac.X2(i) - SFrac.X1(i)
            SFrac.H(i) = SFrac.Y2(i) - SFrac.Y1(i)

            'dTLT 03 identification of segment shape does not correspond to reality
            'shape identification
            SFrac.Vert(i) = (CInt(SFrac.w(i)) = 0) And (CInt(SFrac.H(i)) <> 0)
            SFrac.Horz(i) = (CInt(SFrac.w(i)) <> 0) And (CInt(SFrac.H(i)) = 0)
            SFrac.Angd(i) = (CInt(SFrac.w(i)) <> 0) And (CInt(SFrac.H(i)) <> 0)

        Next
        Call CleanSFrac(SFrac)

        'pokud to nema byt seto v CleanSFrac(SFrac), ale jde to az vedle, že: no
        If SFrac.Inside Then Exit Sub
        ' Streams that move whole get no jog.
        Call BreakSFrac(SFrac)

    End Sub

    ''' <summary>
    ''' Redim preserve parametrized terms of SFrac in terms of number of its segments
    ''' </summary>
    ''' <param name="SFrac">Stream fraction.</param>
    ''' <param name="n">Redim parameter.</param>
    ''' <remarks></remarks>
    Public Sub RedimPresSFrac(ByRef SFrac As TypeSFrac, ByVal n As Integer)
        'macro

        SFrac.n = n

        ' The arrays run from 0 to n, with slot 0 unused. Preserve keeps existing entries, and
        ' shrinking drops the tail.
        ReDim Preserve SFrac.X1(n)
        ReDim Preserve SFrac.X2(n)
        ReDim Preserve SFrac.Y1(n)
        ReDim Preserve SFrac.Y2(n)

        ReDim Preserve SFrac.H(n)                'lokální
        ReDim Preserve SFrac.w(n)
        ReDim Preserve SFrac.Vert(n)
        ReDim Preserve SFrac.Horz(n)
        ReDim Preserve SFrac.Angd(n)
    End Sub

    ''' <summary>
    ''' Redirect modified stream fraction to the opposite direction
    ''' </summary>
    ''' <param name="SFrac">Stream edited fraction.</param>
    ''' <remarks></remarks>
    Public Sub RedirectSFrac(ByRef SFrac As TypeSFrac)
        'po zvážení 93, 04.11.2006
        'je to podruhé, když pracuji na této proceduře     2011-07
        'swap orientation of fract
        'change direction of arrowhed
        'change I/O property
        Dim i As Integer
        ' The first pass reverses each segment in place: ends are swapped and w and H are negated.
        ' The second pass reverses the segment order. Example: (0,0)-(10,0) followed by
        ' (10,0)-(10,20) becomes (10,20)-(10,0) followed by (10,0)-(0,0). When n is odd, the
        ' middle segment only gets the first pass.
        Dim n As Integer

        n = SFrac.n

        'macro

        'swap tips
        For i = 1 To n
            Call Swap(SFrac.X1(i), SFrac.X2(i))
            Call Swap(SFrac.Y1(i), SFrac.Y2(i))

            'shape
            SFrac.w(i) = -SFrac.w(i)
            SFrac.H(i) = -SFrac.H(i)
        Next i


        For i = 1 To n \ 2
            'vertical data

            Call Swap(SFrac.X1(i), SFrac.X1(n + 1 - i))
            Call Swap(SFrac.Y1(i), SFrac.Y1(n + 1 - i))

            Call Swap(SFrac.X2(i), SFrac.X2(n + 1 - i))
            Call Swap(SFrac.Y2(i), SFrac.Y2(n + 1 - i))

            'shape
            Call Swap(SFrac.w(i), SFrac.w(n + 1 - i))
            Call Swap(SFrac.H(i), SFrac.H(n + 1 - i))

            ' The shape flags move together with their segments. Negation does not change them,
            ' because they only test for zero or nonzero.
            Call Swap(SFrac.Horz(i), SFrac.Horz(n + 1 - i))
            Call Swap(SFrac.Vert(i), SFrac.Vert(n + 1 - i))
            Call Swap(SFrac.Angd(i), SFrac.Angd(n + 1 - i))
        Next i

        'switch I/O markup
        SFrac.Out = Not SFrac.Out

        'swap direction of arrowhead
        If SFrac.Sdir = 1 Then
            SFrac.Sdir = 0
        Else
            SFrac.Sdir = 1
        End If

    End Sub

    ''' <summary>
    ''' Clean excessive stream fractions
    ''' </summary>
    ''' <param name="SFrac">Stream fraction.</param>
    ''' <remarks></remarks>
    Public Sub CleanSFrac(ByRef SFrac As TypeSFrac)
        'cosmetic procedure
        'delete redundant fractions
        Dim i As Integer

        If SFrac.n = 0 Then Exit Sub

        i = 0
        'dTLT 03 problem with shape property and delete the segment
        Do
            i = i + 1
            ' Segments whose rounded width and height are both 0 are removed, but the stream
            ' always keeps at least one segment.
            If i > SFrac.n Or SFrac.n = 1 Then Exit Sub

            If CInt(SFrac.w(i)) = 0 And CInt(SFrac.H(i)) = 0 Then
                'the length of segment is 0 and it is not first segment
                'But can handle that segment of length zero represents only node
                'the length of segment is 
                'but must be handled because length of fract is not 
                If SFrac.n > 1 Then
                    Call DeleteSFrac(SFrac, i)
                    i = i - 1
                End If
            End If
        Loop

    End Sub

    ''' <summary>
    ''' Delete the stream fraction
    ''' </summary>
    ''' <param name="SFrac">Stream fraction.</param>
    ''' <param name="FracPos">Fraction position.</param>
    ''' <remarks></remarks>
    Public Sub DeleteSFrac(ByRef SFrac As TypeSFrac, ByVal FracPos As Integer)
        'smaze prvek z SFrac na indexu FracPos

        If SFrac.n < 2 Then Exit Sub
        ' A stream with one segment keeps it. Later segments shift down one slot, and the arrays
        ' shrink by one.
        Dim i As Integer

        'kopíruj vybrané prvky
        For i = FracPos To SFrac.n - 1
            SFrac.X1(i) = SFrac.X1(i + 1)
            SFrac.Y1(i) = SFrac.Y1(i + 1)
            SFrac.X2(i) = SFrac.X2(i + 1)
            SFrac.Y2(i) = SFrac.Y2(i + 1)

            SFrac.w(i) = SFrac.w(i + 1)
            SFrac.H(i) = SFrac.H(i + 1)
            SFrac.Vert(i) = SFrac.Vert(i + 1)
            SFrac.Horz(i) = SFrac.Horz(i + 1)
            SFrac.Angd(i) = SFrac.Angd(i + 1)
        Next i

        'a dìlat POTOM redimensionování pole
        SFrac.n = SFrac.n - 1
        Call RedimPresSFrac(SFrac, SFrac.n)

    End Sub

    ''' <summary>
    ''' Reduce stream fraction
    ''' </summary>
    ''' <param name="SFrac">Stream fraction.</param>
    ''' <remarks></remarks>
    Public Sub ReduceSFrac(ByRef SFrac As TypeSFrac)
        'redukuje èárku na úsek tvaru

        If SFrac.n <= 1 Then
            'nothing to reduce
        ElseIf SFrac.n = 2 Then
            ' Two segments become one straight piece from the start of the first to the end of the
            ' second, which may be diagonal.
            SFrac.X2(1) = SFrac.X2(2)
            SFrac.Y2(1) = SFrac.Y2(2)

            SFrac.w(1) = SFrac.X2(1) - SFrac.X1(1)
            SFrac.H(1) = SFrac.Y2(1) - SFrac.Y1(1)

            Call RedimPresSFrac(SFrac, 1)
        Else
            ' With three or more segments, the first and last are kept and joined by one
            ' connecting segment; everything between is dropped. Slot 3 must be filled before slot
            ' 2 reads X1(3).
            SFrac.X1(3) = SFrac.X1(SFrac.n)
            SFrac.Y1(3) = SFrac.Y1(SFrac.n)
            SFrac.X2(3) = SFrac.X2(SFrac.n)
            SFrac.Y2(3) = SFrac.Y2(SFrac.n)

            SFrac.w(3) = SFrac.X2(3) - SFrac.X1(3)
            SFrac.H(3) = SFrac.Y2(3) - SFrac.Y1(3)

            SFrac.X1(2) = SFrac.X2(1)
            SFrac.Y1(2) = SFrac.Y2(1)
            SFrac.X2(2) = SFrac.X1(3)
            SFrac.Y2(2) = SFrac.Y1(3)

            SFrac.w(2) = SFrac.X2(2) - SFrac.X1(2)
            SFrac.H(2) = SFrac.Y2(2) - SFrac.Y1(2)

            Call RedimPresSFrac(SFrac, 3)
        End If

        'add it hear not leave it 
        Dim i As Integer
        ' The flags are recomputed because w and H have changed.
        For i = 1 To SFrac.n

            SFrac.Vert(i) = (CInt(SFrac.w(i)) = 0) And (CInt(SFrac.H(i)) <> 0)
            SFrac.Horz(i) = (CInt(SFrac.w(i)) <> 0) And (CInt(SFrac.H(i)) = 0)
            SFrac.Angd(i) = (CInt(SFrac.w(i)) <> 0) And (CInt(SFrac.H(i)) <> 0)

        Next

    End Sub

    ''' <summary>
    ''' Breaks the stream fraction
    ''' </summary>
    ''' <param name="SFrac">Stream fraction.</param>
    ''' <remarks></remarks>
    Public Sub BreakSFrac(ByRef SFrac As TypeSFrac)
        'prvnbrake libovolné špièky zlomem a pøedsunutím èásti èárky na poèátek
        'Purpose: podle probírací mapy zde chybí pro Env.stream Out i In

        ' 1. only first output fract
        '2. last output fract

        Dim i As Integer
        Dim n As Integer
        Dim zkrcbg As Double
        Dim zkrcEnd As Double
        Dim fkn As Integer

        'dTLT 03 metoda použivající délku segmentu pro ovìøení procedury
        If SFrac.Out Then
            ' n is the segment at the node: the first one for an output stream, the last one for
            ' an input stream. The split point is the middle of that segment.
            n = 1
            zkrcbg = 0.5
        Else
            n = SFrac.n
            zkrcbg = 0.5
        End If

        'dTLT 03 message?

        'is corner?
        '=> not necessary to break
        If SFrac.Angd(n) Then
            Exit Sub
        ElseIf SFrac.Horz(n) Then
            'and only  for in second condition
            For i = 1 To SFrac.n
                If SFrac.Vert(i) Then
                    Exit Sub
                ElseIf SFrac.Angd(i) Then
                    Exit Sub
                End If
            Next

        ElseIf SFrac.Vert(n) Then
            For i = 1 To SFrac.n
                If SFrac.Horz(i) Then
                    Exit Sub
                ElseIf SFrac.Angd(i) Then
                    Exit Sub
                End If
            Next
        End If

        ' Only a stream whose segments are all straight in one orientation reaches this point. It
        ' gets a small jog inserted so later shifts have something to bend.
        fkn = NodeStrip * 2

        ' The arrays grow by two, and the segments from n onward move up two places. Slots n and
        ' n+1 are then rewritten below.
        Call RedimPresSFrac(SFrac, SFrac.n + 2)

        For i = SFrac.n To n + 2 Step -1
            SFrac.X1(i) = SFrac.X1(i - 2)
            SFrac.Y1(i) = SFrac.Y1(i - 2)
            SFrac.X2(i) = SFrac.X2(i - 2)
            SFrac.Y2(i) = SFrac.Y2(i - 2)

            SFrac.w(i) = SFrac.w(i - 2)
            SFrac.H(i) = SFrac.H(i - 2)
            SFrac.Vert(i) = SFrac.Vert(i - 2)
            SFrac.Horz(i) = SFrac.Horz(i - 2)
            SFrac.Angd(i) = SFrac.Angd(i - 2)
        Next i

        'first this input (redirect to the out.dir.)
        zkrcEnd = 1 - zkrcbg

        'delka kusy kraty

        'dTLT 03 message?

        'volby pouze u in-stream
        If SFrac.Horz(n) Then
            'freeze properties
            fkn = fkn * Math.Sign(SFrac.w(n + 2))

            ' Example for a horizontal node segment from x 0 to 100 with a strip of 3, giving a
            ' jog of 6: slot n becomes 0-50, slot n+1 becomes 50-56 and slot n+2 becomes 56-100.
            ' The jog takes the segment's sign so it points along the stream. The middle piece is
            ' flagged as angled even though its height is still 0, so the shapers may tilt it.
            SFrac.X2(n) = SFrac.X1(n) + SFrac.w(n) * zkrcbg
            SFrac.X1(n + 2) = SFrac.X2(n + 2) - SFrac.w(n + 2) * zkrcEnd + fkn
            SFrac.w(n) = SFrac.w(n) * zkrcbg
            SFrac.w(n + 2) = SFrac.w(n + 2) * zkrcEnd - fkn
            SFrac.w(n + 1) = fkn
            SFrac.Horz(n + 1) = False
            SFrac.Vert(n + 1) = False
            SFrac.Angd(n + 1) = True

            SFrac.X1(n + 1) = SFrac.X2(n)
            SFrac.X2(n + 1) = SFrac.X1(n + 2)
            SFrac.Y1(n + 1) = SFrac.Y2(n)
            SFrac.Y2(n + 1) = SFrac.Y1(n + 2)

            SFrac.H(n + 1) = SFrac.Y2(n + 1) - SFrac.Y1(n + 1)

        ElseIf SFrac.Vert(n) Then

            'dTLT 03 message?

            fkn = fkn * Math.Sign(SFrac.H(n + 2))

            'First Input
            SFrac.Y2(n) = SFrac.Y1(n) + SFrac.H(n) * zkrcbg
            SFrac.Y1(n + 2) = SFrac.Y2(n + 2) - SFrac.H(n + 2) * zkrcEnd + fkn
            SFrac.H(n) = SFrac.H(n) * zkrcbg
            SFrac.H(n + 2) = SFrac.H(n + 2) * zkrcEnd - fkn

            SFrac.H(n + 1) = fkn
            SFrac.Horz(n + 1) = False
            SFrac.Vert(n + 1) = False
            SFrac.Angd(n + 1) = True

            SFrac.Y1(n + 1) = SFrac.Y2(n)
            SFrac.Y2(n + 1) = SFrac.Y1(n + 2)

            SFrac.X1(n + 1) = SFrac.X2(n)
            SFrac.X2(n + 1) = SFrac.X1(n + 2)

            SFrac.w(n + 1) = SFrac.X2(n + 1) - SFrac.X1(n + 1)

        End If
    End Sub

    ''' <summary>
    ''' Final correction of stream fraction ans ist transferring to the central storage SLV
    ''' </summary>
    ''' <param name="SFrac">Stream fraction.</param>
    ''' <param name="StrmPos">Stream index.</param>
    ''' <remarks></remarks>
    Public Sub TakeSFrac(ByRef SFrac As TypeSFrac, ByVal StrmPos As Integer)
        'takes SFrac to GUI arrays
        'transfer must be done by diff level

        Dim intNCol2, i As Integer

        ' Coordinates are written back rounded with CInt. Slots past the new segment count are
        ' zeroed up to the array's second bound. Only that many slots are written, so SFrac.n must
        ' not exceed that bound.
        Call CleanSFrac(SFrac)

        intNCol2 = UBound(GUI.X1F, 2)

        GUI.PPL(StrmPos) = SFrac.n
        For i = 1 To intNCol2
            If i <= GUI.PPL(StrmPos) Then
                'if not error
                GUI.X1F(StrmPos, i) = CInt(SFrac.X1(i))
                GUI.Y1F(StrmPos, i) = CInt(SFrac.Y1(i))
                GUI.X2F(StrmPos, i) = CInt(SFrac.X2(i))
                GUI.Y2F(StrmPos, i) = CInt(SFrac.Y2(i))
            Else
                'no error 
                GUI.X1F(StrmPos, i) = 0
                GUI.Y1F(StrmPos, i) = 0
                GUI.X2F(StrmPos, i) = 0
                GUI.Y2F(StrmPos, i) = 0
            End If

        Next

    End Sub

    ''' <summary>
    ''' Return first length of the first SFrac segment if is not 0
    ''' </summary>
    ''' <param name="SFrac">Stream fraction.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FirstNonzeroSFracW(ByRef SFrac As TypeSFrac) As Single
        'return first length of the first SFrac segment if is not 0
        'dTLT 03

        'compare segment length of all SFrac to 0
        'else return sign of the first length segment which is not 0

        Dim i As Integer
        ' This returns the signed width, not its absolute value, and 0 when every segment has zero
        ' width.
        FirstNonzeroSFracW = 0
        For i = 1 To SFrac.n
            If SFrac.w(i) = 0 Then
            Else
                FirstNonzeroSFracW = SFrac.w(i)
                Exit Function
            End If
        Next i
    End Function

    ''' <summary>
    ''' Return first height of the first SFrac segment if is not 0
    ''' </summary>
    ''' <param name="SFrac">Stream fraction.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FirstNonzeroSFracH(ByRef SFrac As TypeSFrac) As Single
        'return first length of the first SFrac segment if is not 0
        'dTLT 03

        'compare segment length of all SFrac to 0
        'else return sign of the first length segment which is not 0

        Dim i As Integer
        ' This returns the signed height, and 0 when every segment has zero height.
        FirstNonzeroSFracH = 0
        For i = 1 To SFrac.n
            If SFrac.H(i) = 0 Then
            Else
                FirstNonzeroSFracH = SFrac.H(i)
                Exit Function
            End If
        Next i
    End Function

#End Region

#Region "Picture object management"

    ''' <summary>
    ''' Draw node picture boxes.
    ''' </summary>
    ''' <param name="NodePos">Node index.</param>
    ''' <param name="NodeInfo">Info about the node operation parameters.</param>
    ''' <remarks></remarks>
    Public Sub PrintNodePict(ByVal NodePos As Integer, ByRef NodeInfo(,) As String)
        'Nodes
        Dim SDir As Integer

        ' Nothing is drawn when NodeInfo(0, 0) is not empty.
        If NodeInfo(0, 0) <> "" Then Exit Sub

        SDir = Math.Sign(NodePos)
        NodePos = Math.Abs(NodePos)  'signed for cancel

        'macro
        SetNodeColor(SDir * NodePos)    '! check it tatran 2005-09

        'macro
        Dim x1, y1, x2, y2 As Single
        ' The picture is inset two strips inside the node frame, and the menu height is added
        ' here.
        Call NodeFramePosition(NodePos, NodeStrip * 2, x1, y1, x2, y2)

        DrawNodePict(frmGUI, BDT.Node.Pict(NodePos),
            x1, y1 + G_MenuH, x2, y2 + G_MenuH,
            BDT.NColor, Nothing)
    End Sub

    ''' <summary>
    ''' Obtains stream fraction
    ''' </summary>
    ''' <param name="NodeSFrac">Stream fraction.</param>
    ''' <param name="SelNode">Node index.</param>
    ''' <remarks></remarks>
    Public Sub StartNSFrac(ByRef NodeSFrac() As TypeNSFrac, ByRef SelNode() As Integer)
        'starts NodeSFrac structure for all nodes and its connected streams

        Dim i, j, NRelPos, nSN, NodePos, StrmPos As Integer
        Dim x1, y1, x2, y2 As Single

        'zjisti vybrane uzly, které se mají zmìnit
        Call MouseRectangle(x1, y1, x2, y2)

        '? Local
        Dim SFrac As New TypeSFrac

        'dims
        ReDim NodeSFrac(BDT.Node.n)
        ' NodeSFrac gets a slot for every node, but only selected nodes get StrmFrac arrays. NED.n
        ' is cut back to slot 0.
        ReDim NED.n(0)

        'pocet vybranych uzlu pres ktere steamy procházejí:
        'jaky pocet uzlu podle zvoleneho setu intersectuje nad zvolenou oblast:
        nSN = 0

        For i = 1 To BDT.Node.n

            'this app `inside one node of rectangle`  2010-04-14
            NodePos = i
            If IsNodeInside(NodePos, x1, y1, x2, y2, False) Then

                nSN = nSN + 1

                ' SelNode is 1-based and grows by one entry per selected node.
                ReDim Preserve SelNode(nSN)
                SelNode(nSN) = i

            End If

        Next i

        'create a set of streams of the selected nodes
        For i = 1 To nSN
            'this app `inside one node of rectangle`  2010-04-14
            NodePos = SelNode(i)

            'reduce the dimension according to the current number of input and output streams 
            NRelPos = BDT.Node.nInS(NodePos)
            ReDim NodeSFrac(NodePos).StrmFrac(NRelPos)
            For j = 1 To NRelPos
                'pokud je alespon jeden z r1 a r2 vybran, angd, i kdyz jde o blok vybranych nodu(r1, r2-0-1) 
                StrmPos = BDT.Node.InS(NodePos, j)

                ' One working SFrac is reused for every stream, so each result is cloned before
                ' the next call overwrites it.
                Call StartAreaSFrac(SFrac, SelNode, NodePos, StrmPos)
                'dims
                NodeSFrac(NodePos).StrmFrac(j) = CType(CloneObj(SFrac), TypeSFrac)
            Next j
        Next i
    End Sub

    ''' <summary>
    ''' Obtains stream fraction
    ''' </summary>
    ''' <param name="NodePos">Node index.</param>
    ''' <param name="NodeSFrac">Stream fraction.</param>
    ''' <param name="SelNode">Selected node index.</param>
    ''' <remarks></remarks>
    Public Sub StartNodeSFrac(ByVal NodePos As Integer, ByRef NodeSFrac() As TypeNSFrac,
        ByRef SelNode() As Integer)
        'starts NodeSFrac structure for the NodePos node and its connected streams

        Dim i, StrmPos, NRelPos As Integer

        '? Local
        Dim SFrac As New TypeSFrac

        'dims
        ReDim NodeSFrac(BDT.Node.n)
        ' For a single node, NED.n and SelNode hold just this node, at index 1.
        ReDim NED.n(1)
        NED.n(1) = NodePos
        ReDim SelNode(1)
        SelNode(1) = NodePos

        'reduce the dimension according to the current number of input and output streams 
        NRelPos = BDT.Node.nInS(NodePos)
        ReDim NodeSFrac(NodePos).StrmFrac(NRelPos)
        For i = 1 To NRelPos
            StrmPos = Math.Abs(BDT.Node.InS(NodePos, i))
            Call StartSFrac(SFrac, NodePos, StrmPos)
            'dims
            NodeSFrac(NodePos).StrmFrac(i) = CType(CloneObj(SFrac), TypeSFrac)
        Next i

    End Sub

    ''' <summary>
    ''' List exchangers to move
    ''' </summary>
    ''' <param name="SelExch">Exchanger indexes.</param>
    ''' <remarks></remarks>
    Public Sub ListExchToMove(ByRef SelExch() As Integer)
        Dim i, NSI, ExchPos As Integer
        Dim x1, y1, x2, y2 As Single

        'zjisti vybrané exchery, které se mají zmìnit
        Call MouseRectangle(x1, y1, x2, y2)

        ' The result is 1-based. Slot 0 stays unused, and an empty selection leaves only that
        ' slot.
        ReDim SelExch(0)

        For i = 1 To BDT.Exch.n

            'this app `inside one exchanger of rectangle`  2010-04-15
            ExchPos = i
            If IsExchInside(ExchPos, x1, y1, x2, y2, False) Then

                NSI = NSI + 1

                ReDim Preserve SelExch(NSI)
                SelExch(NSI) = i

            End If

        Next i
    End Sub

    ''' <summary>
    ''' List descriptions to move
    ''' </summary>
    ''' <param name="SelDesc">Description indexes selected by user.</param>
    ''' <remarks></remarks>
    Public Sub ListDescToMove(ByRef SelDesc() As Integer)

        Dim i, NSI, DescPos As Integer
        Dim x1, y1, x2, y2 As Single

        'zjisti vybrane desc, které se mají zmìnit
        Call MouseRectangle(x1, y1, x2, y2)

        ' The result is 1-based. Slot 0 stays unused, and an empty selection leaves only that
        ' slot.
        ReDim SelDesc(0)

        For i = 1 To BDT.Com.n

            'this app `inside one exchanger of rectangle`  2010-04-16
            DescPos = i
            If IsDescInside(DescPos, x1, y1, x2, y2, False) Then

                NSI = NSI + 1

                ReDim Preserve SelDesc(NSI)
                SelDesc(NSI) = i

            End If

        Next i
    End Sub

    ''' <summary>
    ''' Gets dimensions of the selection rectangle
    ''' </summary>
    ''' <param name="X1">x-coordinate of the first corner in logical units.</param>
    ''' <param name="Y1">y-coordinate of the first corner in logical units.</param>
    ''' <param name="X2">x-coordinate of the secong corner in logical units.</param>
    ''' <param name="Y2">y-coordinate of the secong corner in logical units.</param>
    ''' <remarks></remarks>
    Public Sub MouseRectangle(ByRef X1 As Single, ByRef Y1 As Single, ByRef X2 As Single, ByRef Y2 As Single)
        'with additional control of negative w
        X1 = NewBox.X1
        ' NewBox holds one corner plus a signed width and height, which are negative after a drag
        ' up or to the left. Swapping gives X1 ≤ X2 and Y1 ≤ Y2.
        Y1 = NewBox.Y1
        X2 = NewBox.X1 + NewBox.Width
        Y2 = NewBox.Y1 + NewBox.Height

        If X1 > X2 Then Call Swap(X1, X2)
        If Y1 > Y2 Then Call Swap(Y1, Y2)
    End Sub

#End Region

#Region "Streams and notes"

    ''' <summary>
    ''' Draws a stream: its segments, arrow, environment marks and label. A negative index draws
    ''' the line in the editing colour and leaves the label as it is.
    ''' </summary>
    Public Sub DrawStrm(ByVal StrmPos As Integer)
        Dim S As Integer = Math.Abs(StrmPos)
        If S < 1 OrElse S > BDT.Strm.n OrElse GUI.PPL(S) < 1 Then Exit Sub
        Call DrawStrmParts(StrmPos, GetLStyle(S))
        Call DrawStrmArrow(StrmPos)
        Call DrawEnvirNode(S)
        If StrmPos > 0 Then Call DrawStrmLabel(S)
    End Sub

    ''' <summary>
    ''' Energy streams are dashed, stock streams dash-dotted, the others solid.
    ''' </summary>
    Public Function GetLStyle(ByVal StrmPos As Integer) As DashStyle
        StrmPos = Math.Abs(StrmPos)
        If BDT.EnS(StrmPos) = 1 Then Return DashStyle.Dash
        If BDT.StS(StrmPos) = 1 Then Return DashStyle.DashDot
        Return DashStyle.Solid
    End Function

    ''' <summary>
    ''' Arrow head at the drawn end of the stream, with the geometry of MeasureStrmArrow scaled by
    ''' the zoom. A negative index draws it in the editing colour.
    ''' </summary>
    Public Sub DrawStrmArrow(ByVal StrmPos As Integer)
        Dim S As Integer = Math.Abs(StrmPos)
        Dim m As Integer
        Dim x0, y0, xb, yb As Double
        If GUI.SDir(S) = 1 Then
            m = GUI.PPL(S)
            x0 = GUI.X2F(S, m) : y0 = GUI.Y2F(S, m) : xb = GUI.X1F(S, m) : yb = GUI.Y1F(S, m)
        Else
            x0 = GUI.X1F(S, 1) : y0 = GUI.Y1F(S, 1) : xb = GUI.X2F(S, 1) : yb = GUI.Y2F(S, 1)
        End If
        Dim dblAlpha As Double = UhelVektoru(xb, yb, CInt(x0), CInt(y0))
        Dim F As Double = (ZM.FactX + ZM.FactY) / 2
        Dim ShaftL As Double = Math.Max(6, 3 * DRW.SThick) * F
        Dim HeadW As Double = ShaftL / 3
        Dim tx As Single = CSng((x0 - ZM.X1) * ZM.FactX)
        Dim ty As Single = CSng((y0 - ZM.Y1) * ZM.FactY)
        Dim Color As Integer = If(StrmPos < 0, GetEditingColor(S), BDT.SColor(S))
        Call DrawArrowLine(tx, ty, CSng(tx - Math.Cos(dblAlpha) * ShaftL - Math.Sin(dblAlpha) * HeadW),
                           CSng(ty - Math.Sin(dblAlpha) * ShaftL + Math.Cos(dblAlpha) * HeadW), Color, DashStyle.Solid)
        Call DrawArrowLine(tx, ty, CSng(tx - Math.Cos(dblAlpha) * ShaftL + Math.Sin(dblAlpha) * HeadW),
                           CSng(ty - Math.Sin(dblAlpha) * ShaftL - Math.Cos(dblAlpha) * HeadW), Color, DashStyle.Solid)
    End Sub

    ''' <summary>
    ''' The stream's name in its frame or, when values are shown after a solve, its bubble of
    ''' values (FillStrmInfo).
    ''' </summary>
    Public Sub DrawStrmLabel(ByVal StrmPos As Integer)
        Dim x1, y1, x2, y2, RateX As Single
        Dim Info(,) As String = Nothing
        Dim InfoColor() As Integer = Nothing
        Dim S As Integer = Math.Abs(StrmPos)

        If StrmPos > 0 Then Call FillStrmInfo(S, False, Info, InfoColor)
        If Info IsNot Nothing AndAlso Info(0, 0) <> "" Then
            Call StrmFramePosition2(S, 0, Info, x1, y1, x2, y2, RateX)
            Call DrawStrmFrame2(StrmPos, x1, y1, x2, y2)
            Call PrintStrmLabel2(S, Info, InfoColor, x1, y1, x2, y2, RateX, 0)
        Else
            Call StrmFramePosition(S, 0, x1, y1, x2, y2)
            Call DrawStrmFrame(StrmPos, x2 - x1, y2 - y1)
            Call PrintStrmLabel(StrmPos, x1, y1, x2, y2, 0)
        End If
    End Sub

    ''' <summary>
    ''' A note: its frame and text. A negative index erases it.
    ''' </summary>
    Public Sub DrawDescLabel(ByVal DescPos As Integer)
        Dim x1, y1, x2, y2, LeftX, TopY As Single
        Dim D As Integer = Math.Abs(DescPos)
        If D < 1 OrElse D > BDT.Com.n Then Exit Sub
        Call DescFramePosition(D, 0, x1, y1, x2, y2)
        Call DrawDescFrame(DescPos, x2 - x1, y2 - y1)
        Dim FSize As Single = GetStrmFSize(2 * DRW.FCom) / 1.03
        Call StringPosition(BDT.Com.Txt(D), FSize, 0, x1, y1, x2, y2, LeftX, TopY)
        Call PrintLabel(BDT.Com.Txt(D), LeftX, TopY, 0, FSize, If(DescPos < 0, CFG.BColor, G_FColor))
        UpdateLimits(GUI.X1D(D), GUI.Y1D(D), GUI.X1D(D), GUI.Y1D(D))
    End Sub

#End Region

End Module
End Namespace
