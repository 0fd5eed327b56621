Namespace Torlafen.Net
Partial Module M18_GUI
#Region "SubSection DrawVar"
    '----------------------------------------------------------------------
    Public Sub DrawNode(ByVal NodePos As Integer, ByVal FSize As Integer, Optional ByVal LookForInfo As Boolean = True, Optional ByRef InfoShown As Boolean = False)                                                                 'FIXED 30nov2010
        '----------------------------------------------------------------------
        'Idioma revisado 18may2011
        'Draws a node's frame and text, also calculates node's limits
        '----------------------------------------------------------------------
        Dim NodeAbs As Integer                                                      'ADDED 11jul2011
        Dim Sign As Integer                                                         'FIXED 11jul2011
        Dim LabelL As Single
        Dim AllInfo(,) As String = New String(0, 0) {}                              'ADDED 30nov2010
        ' Cleared before the early exit, so the caller sees False when the model has no nodes.
        InfoShown = False                                                           'ADDED 30nov2010
        '1) Check if variable is present in current model
        If BDT.Node.n = 0 Then Exit Sub
        '3) Draw node's frame and text
        Sign = Math.Sign(NodePos)                                                   'ADDED 11jul2011
        NodeAbs = Math.Abs(NodePos)                                                 'ADDED 11jul2011
        ' Sign * NodeAbs is always NodePos itself, so colour and info still see the sign, while
        ' all geometry and drawing below use the absolute position.
        SetNodeColor(Sign * NodeAbs)                                                        'FIXED 11jul2011
        FillNodeInfo(Sign * NodeAbs, AllInfo, LookForInfo)                                  'FIXED 11jul2011
        ' AllInfo(0, 0) may be Nothing, and If(..., "") treats that the same as empty.
        If If(AllInfo(0, 0), "") <> "" Then                                         'MOD 09dic2013
            'If There's Info to be Displayed
            InfoShown = True                                'ADDED 30nov2010
            NodeFrameProportion(NodeAbs, 0, AllInfo, LabelL)                        'ADDED 06jul2011

            ' One row per first-dimension entry of AllInfo; an upper bound of 3 gives 4 rows.
            DrawNodeFrame2(NodeAbs, 1 + UBound(AllInfo, 1))      'FIXED 30jun2011
            ' Measured after the frame calls, so the size they leave in GUI is what decides the
            ' label layout.
            Dim NodeW As Single = GUI.X2N(NodeAbs) - GUI.X1N(NodeAbs)
            Dim NodeH As Single = GUI.Y2N(NodeAbs) - GUI.Y1N(NodeAbs)       'FIXED 06jul2011
            ' Horizontal labels unless the frame is at least 1.2 times taller than wide. With a
            ' width of 100, a height of 119 stays horizontal and a height of 121 turns vertical.
            If NodeH < NodeW * 1.2 Then                                             'MOD 09dic2013
                PrintNodeLabel2(NodeAbs, G_FColor, AllInfo, LabelL)          'FIXED 11jul2011
            Else                                                                    'ADDED 09dic2013
                PrintNodeLabel2V(NodeAbs, G_FColor, AllInfo)                 'ADDED 09dic2013
            End If
            ' With permanent bubbles on, the form is not refreshed here.
            If G_PermanentBubbles = False Then      'ADDED 30nov2010
                frmGUI.GUIRefresh(frmGUI)           'ADDED 30nov2010
            End If                                  'ADDED 30nov2010
        Else
            ' ZM.NodePict is one-shot: it is cleared after a single pictured node.
            If ZM.NodePict Then                                                 'MOD 09dic2013
                ' NodeStrip is forced to 1 only for this frame and is then put back, so later
                ' nodes keep the caller's setting.
                Dim PrevStrip As Integer        'ADDED 10dic2013
                PrevStrip = NodeStrip           'ADDED 10dic2013
                NodeStrip = 1                   'ADDED 10dic2013
                DrawNodeFrame(-NodeAbs)     'FIXED 06jun2013                    'ADDED 09dic2013
                PrintNodePict(NodeAbs, AllInfo)                                  'ADDED 09dic2013       'FIXED 11jul2011
                NodeStrip = PrevStrip           'ADDED 10dic2013
                ZM.NodePict = False
            Else
                DrawNodeFrame(NodeAbs)                                           'FIXED 11dic2013
                PrintNodeLabel(NodeAbs, G_FColor)       'FIXED 11jul2011
            End If
        End If
        ' Runs on every branch, after drawing, so the extents include the node's box whichever way
        ' it was drawn.
        UpdateLimits(GUI.X1N(NodeAbs), GUI.Y1N(NodeAbs), GUI.X2N(NodeAbs), GUI.Y2N(NodeAbs))   'FIXED 22sep2006    'FIXED 08dic2011
    End Sub
    '----------------------------------------------------------------------
#End Region
#Region "SubSection Other"
    '----------------------------------------------------------------------
    Public Sub NormScreenParams(ByRef dblScreenPixelsX As Double, ByRef dblScreenPixelsY As Double)            'ADDED 19feb2015
        '----------------------------------------------------------------------
        'Idioma revisado
        '----------------------------------------------------------------------
        ZM.FactNormX = GetZoomFactX(800, dblScreenPixelsX)                      'FIXED 17feb2015
        ZM.FactNormY = GetZoomFactY(600, dblScreenPixelsY)      'FIXED 17feb2015
        ' Both axes take the smaller factor to keep the aspect ratio. For 1900 x 1000 pixels,
        ' 2.375 and 1.667 give 1.667 for both.
        ZM.FactNormY = GetMinDbl(ZM.FactNormX, ZM.FactNormY)                    'MOD 17feb2015
        ZM.FactNormX = ZM.FactNormY         'MOD 17feb2015
        ZM.X1 = 0                           'ADDED 19feb2015
        ZM.Y1 = 0                           'ADDED 19feb2015
        ZM.FactX = ZM.FactNormX             'ADDED 19feb2015
        ZM.FactY = ZM.FactNormY             'ADDED 19feb2015
    End Sub
    '----------------------------------------------------------------------
    Public Sub OneScreenParams(ByRef dblScreenPixelsX As Double, ByRef dblScreenPixelsY As Double)           'ADDED 26sep2012
        '----------------------------------------------------------------------
        'Idioma revisado 09nov2012
        '----------------------------------------------------------------------
        Dim dblSizeX As Double                  'ADDED 26sep2012
        Dim dblSizeY As Double                  'ADDED 26sep2012
        ' The top-left corner of the limits becomes the view origin, so the box is fitted from its
        ' own corner.
        ZM.X1 = ZM.LimX1        'ADDED 09nov2012
        ZM.Y1 = ZM.LimY1        'ADDED 09nov2012
        dblSizeX = ZM.LimX2 - ZM.LimX1                  'ADDED 26sep2012
        dblSizeY = ZM.LimY2 - ZM.LimY1                  'ADDED 26sep2012
        ' The height is reduced by 1.5 help-bar heights before fitting. If the result is 0 or
        ' less, GetZoomFactY falls back to 600.
        dblSizeY = dblSizeY - 1.5 * G_HelpH     'ADDED 09nov2012
        ZM.FactX = GetZoomFactX(dblSizeX, dblScreenPixelsX)             'FIXED 23feb2015
        ZM.FactY = GetZoomFactY(dblSizeY, dblScreenPixelsY)             'FIXED 23feb2015
        ' The same uniform rule applies here: the smaller factor wins for both axes.
        ZM.FactY = GetMinDbl(ZM.FactX, ZM.FactY)                         'FIXED 23feb2015
        ZM.FactX = ZM.FactY         'ADDED 03abr2018
        ZM.FactOneS = ZM.FactX      'ADDED 23feb2015
    End Sub
    '----------------------------------------------------------------------
    Public Sub FullAreaParams(ByRef dblScreenPixelsX As Double, ByRef dblScreenPixelsY As Double)              'ADDED 30sep2012    'FIXED 05nov2012
        '----------------------------------------------------------------------
        'Idioma revisado 30sep2012
        '----------------------------------------------------------------------
        Dim dblSizeX As Double                  'ADDED 26sep2012
        Dim dblSizeY As Double                  'ADDED 26sep2012
        ZM.X1 = 0           'ADDED 11jun2015
        ZM.Y1 = 0           'ADDED 11jun2015
        ' The origin is 0, so the far limit is used, not the width. With NScreens = 2 and LimX2 =
        ' 1200, the size is max(1600, 1200) = 1600.
        dblSizeX = GetMaxDbl(ZM.NScreens * 800, ZM.LimX2)               'FIXED 19feb2015
        dblSizeY = GetMaxDbl(ZM.NScreens * 600, ZM.LimY2)               'FIXED 19feb2015
        ZM.FactX = GetZoomFactX(dblSizeX, dblScreenPixelsX)             'FIXED 23feb2015
        ZM.FactY = GetZoomFactY(dblSizeY, dblScreenPixelsY)             'FIXED 23feb2015
        ZM.FactY = GetMinDbl(ZM.FactX, ZM.FactY)                         'FIXED 23feb2015
        ZM.FactX = ZM.FactY         'ADDED 03abr2018
        ZM.FactFullA = ZM.FactX     'ADDED 19feb2015
    End Sub
    '----------------------------------------------------------------------
    Public Function UpdateFontSize(ByVal PixelSize As Single, ByVal sngResize As Single, ByVal dblFCorrect As Double) As Single    'FIXED 24jul2017
        '----------------------------------------------------------------------
        'Idioma revisado
        '----------------------------------------------------------------------
        PixelSize = PixelSize / sngResize * dblFCorrect * 15 / (4 * 11 / 16)       'FIXED 24jul2017
        ' Magnitudes below 0.5 are raised to 0.5 with their sign kept. A size of exactly 0 stays
        ' 0, because Math.Sign(0) is 0.
        If Math.Abs(PixelSize) < 0.5 Then PixelSize = Math.Sign(PixelSize) * 0.5
        Return PixelSize
    End Function
    '----------------------------------------------------------------------
    Public Sub UpdatePosition(ByVal LeftX As Single, ByVal TopY As Single, ByVal Part As Integer, ByVal sngResize As Single, ByVal leftMgn As Single, ByVal topMgn As Single, ByRef TextLeft As Single, ByRef TextTop As Single) 'MOD 05nov2012     'FIXED 08dic2011
        '----------------------------------------------------------------------
        'Idioma revisado
        '----------------------------------------------------------------------
        Select Case Part
            Case 0
                TextTop = TopY
                TextLeft = LeftX
            Case 1
                TextTop = (ZM.Y1 - 0) * ZM.FactY + TopY    'FIXED 08dic2011
                TextLeft = (ZM.X1 - 0) * ZM.FactX + LeftX   'FIXED 08dic2011
            Case 11
                TextTop = (ZM.Y1 - 0) * ZM.FactY + TopY    'FIXED 08dic2011
                TextLeft = (ZM.X1 - 0) * ZM.FactX + LeftX   'FIXED 08dic2011
            Case 12
                TextTop = (ZM.Y1 - 0) * ZM.FactY + TopY    'FIXED 08dic2011
                ' Parts 12, 22 and 21 shift by half of LimX2 and/or LimY2 in addition to the view
                ' origin.
                TextLeft = (ZM.X1 - ZM.LimX2 / 2) * ZM.FactX + LeftX   'FIXED 08dic2011
            Case 22
                TextTop = (ZM.Y1 - ZM.LimY2 / 2) * ZM.FactY + TopY   'FIXED 08dic2011
                TextLeft = (ZM.X1 - ZM.LimX2 / 2) * ZM.FactX + LeftX   'FIXED 08dic2011
            Case 21
                TextTop = (ZM.Y1 - ZM.LimY2 / 2) * ZM.FactY + TopY   'FIXED 08dic2011
                TextLeft = (ZM.X1 - 0) * ZM.FactX + LeftX    'FIXED 08dic2011
        End Select

        ' This converts from the old zoom to the current one. For example, 200 with resize 2, old
        ' factor 1.5 and new factor 1 gives leftMgn + 150.
        TextLeft = leftMgn + TextLeft / sngResize * (ZM_Old.FactX / ZM.FactX)    'MOD 05nov2012
        TextTop = topMgn + TextTop / sngResize * (ZM_Old.FactY / ZM.FactY)      'MOD 05nov2012

    End Sub
    '----------------------------------------------------------------------
    Public Function GetPixelsX() As Double                                   'FIXED 17feb2015
        '----------------------------------------------------------------------
        'Idioma revisado 17feb2015
        '----------------------------------------------------------------------
        Dim G_WorkA As Rectangle
        ' Only the primary screen's working area is used, whichever monitor the form is on.
        G_WorkA = Screen.PrimaryScreen.WorkingArea
        With frmGUI
            ' The vertical scrollbar width is left out of the usable width.
            GetPixelsX = G_WorkA.Width - .vsbGui.Width              'MOD 05may2013
        End With
    End Function
    '----------------------------------------------------------------------
    Public Function GetPixelsY() As Double                                   'FIXED 17feb2015
        '----------------------------------------------------------------------
        'Idioma revisado 17feb2015
        '----------------------------------------------------------------------
        Dim G_WorkA As Rectangle
        G_WorkA = Screen.PrimaryScreen.WorkingArea
        With frmGUI
            ' The menu, status bar and horizontal scrollbar heights are left out of the usable
            ' height.
            GetPixelsY = G_WorkA.Height - .HorizMenu.Height - .sbrHelp.Height - .hsbGui.Height      'MOD 05may2013
        End With
    End Function
    '----------------------------------------------------------------------
    Public Function GetZoomFactX(ByVal dblSize As Double, ByRef dblScreenPixels As Double) As Double     'ADDED 23feb2015
        '----------------------------------------------------------------------
        'Idioma revisado 23feb2015
        '----------------------------------------------------------------------
        If dblSize <= 0 Then dblSize = 800              'ADDED 03abr2018
        ' Overwrites the caller's ByRef pixel count with the current screen width.
        dblScreenPixels = GetPixelsX()                  'ADDED 03abr2018
        GetZoomFactX = dblScreenPixels / dblSize        'MOD 23feb2015
    End Function
    '----------------------------------------------------------------------
    Public Function GetZoomFactY(ByVal dblSize As Double, ByRef dblScreenPixels As Double) As Double     'ADDED 23feb2015
        '----------------------------------------------------------------------
        'Idioma revisado 23feb2015
        '----------------------------------------------------------------------
        If dblSize <= 0 Then dblSize = 600              'ADDED 03abr2018
        dblScreenPixels = GetPixelsY()                  'ADDED 03abr2018
        GetZoomFactY = dblScreenPixels / dblSize        'MOD 23feb2015
    End Function
    '----------------------------------------------------------------------
    Public Function GetDescTip(ByVal DescPos As Integer) As String
        '----------------------------------------------------------------------
        'Idioma revisado 28ago2020
        '----------------------------------------------------------------------
        Dim S As String             'ADDED 28ago2020
        '----------------------------------------------------------------------
        S = BDT.Com.Txt(DescPos)        'ADDED 28ago2020
        ' Brackets appear only around non-empty text; with no text, the tip ends in a trailing
        ' space.
        If S <> "" Then S = " [" & S & "]"      'ADDED 28ago2020
        GetDescTip = Msg(124, -1) & " " & S         'MOD 28ago2020
    End Function
    '----------------------------------------------------------------------
    Public Function GetExchTip(ByVal ExchPos As Integer) As String
        '----------------------------------------------------------------------
        'Idioma revisado
        'Creates "Exch." Tip
        '----------------------------------------------------------------------
        Dim sID As String
        Dim sDes As String
        Dim strTip As String
        sID = BDT.Exch.ID(ExchPos)
        sDes = BDT.Exch.Desc(ExchPos)
        strTip = ""
        ' The parenthesised description is added only when it is not empty.
        If sDes <> "" Then strTip = " (" & sDes & ")"
        GetExchTip = Msg(542, -1) & " " & sID & strTip
    End Function
    '----------------------------------------------------------------------
    Public Function GetNodeTip(ByRef NodePos As Integer) As String
        '----------------------------------------------------------------------
        'Idioma revisado
        'Creates "equip" Tip
        '----------------------------------------------------------------------
        Dim sID As String
        Dim sDes As String
        Dim strTip As String
        sID = BDT.Node.ID(NodePos)
        sDes = BDT.Node.Desc(NodePos)
        strTip = ""
        ' The parenthesised description is added only when it is not empty.
        If sDes <> "" Then strTip = " (" & sDes & ")"
        GetNodeTip = Msg(50, -1) & " " & sID & strTip
    End Function
    '----------------------------------------------------------------------
    Public Function GetStrmTip(ByVal StrmPos As Integer) As String               'MOD 22may2015
        '----------------------------------------------------------------------
        'Idioma revisado 22may2015
        'Creates "Symp" Tip
        '----------------------------------------------------------------------
        Dim sID As String
        Dim sDes As String
        Dim sL2 As String
        Dim strTip As String
        sID = BDT.Strm.ID(StrmPos)
        sDes = BDT.Strm.Desc(StrmPos)
        sL2 = ""        'CAMBIO 22may2015
        strTip = ""
        If sDes <> "" Then strTip = " (" & sDes & ")"
        If sL2 <> "" Then strTip = strTip & " {" & sL2 & "}"
        GetStrmTip = Msg(132, -1) & " " & sID & strTip
        ' A direction of 1 shows SN1 -> SN2; any other value shows the reverse.
        If GUI.SDir(StrmPos) = 1 Then
            GetStrmTip = GetStrmTip & " [" & BDT.Node.ID(BDT.SN1(StrmPos)) & " -> " & BDT.Node.ID(BDT.SN2(StrmPos)) & "]"
        Else
            GetStrmTip = GetStrmTip & " [" & BDT.Node.ID(BDT.SN2(StrmPos)) & " -> " & BDT.Node.ID(BDT.SN1(StrmPos)) & "]"
        End If
        GetStrmTip = GetStrmTip & " - " & GetVarUnit("S", StrmPos)
    End Function
    '----------------------------------------------------------------------
    Public Sub BrowseExcel(ByVal Frm As Form, ByVal Index As Integer)
        '----------------------------------------------------------------------
        'Idioma revisado
        '----------------------------------------------------------------------
        Dim I As Integer
        Dim sHeadersM() As String = New String(-1) {}
        Dim SaveHeadersM() As String = New String(-1) {}
        Dim FHeadersN() As String = New String(-1) {}
        Dim FHeadersN0() As String = New String(-1) {}
        Dim FHeaders() As String = New String(-1) {}
        Dim FHeaders0() As String = New String(-1) {}
        Dim sHeaders() As String = New String(-1) {}
        Dim sHeaders0() As String = New String(-1) {}
        Dim FHeadersS() As String = New String(-1) {}
        Dim FHeadersS0() As String = New String(-1) {}
        Dim FHeadersX() As String = New String(-1) {}
        Dim FHeadersX0() As String = New String(-1) {}
        Dim Nodes(,) As String = New String(-1, -1) {}
        Dim TagsX(,) As String = New String(-1, -1) {}
        Dim TagsN(,) As String = New String(-1, -1) {}
        Dim Streams(,) As String = New String(-1, -1) {}
        Dim HydrGroups(,) As String = New String(-1, -1) {}
        Dim sHeadersT2(,) As String = New String(-1, -1) {}
        Dim sHeadersP2(,) As String = New String(-1, -1) {}
        Dim sHeadersXM(,) As String = New String(-1, -1) {}
        Dim sHeadersX2(,) As String = New String(-1, -1) {}
        Dim sHeadersA(,) As String = New String(-1, -1) {}           'ADDED 12may2016
        Dim sTitles() As String = New String(-1) {}                      'ADDED 05mar2018
        Dim SaveTitles() As String = New String(-1) {}                   'ADDED 05mar2018
        Dim TagsArrAll()(,) As String = New String(-1)(,) {}
        Dim HeadersArrAll()() As String = New String(-1)() {}
        Dim TitleArrAll()() As String = New String(-1)() {}
        Dim nVar As Integer
        Dim myCEN As Integer                'ADDED 02sep2013
        Dim ExpBDT As TypeBDT           'ADDED 15mar2018
        Dim ImpBDT As TypeBDT           'ADDED 15mar2018
        Dim ExpWRK As TypeWRK           'ADDED 15mar2018
        Dim ImpWRK As TypeWRK           'ADDED 15mar2018
        Select Case Index
            Case 1          'Export variables
                PrepareExcelPath("PRINT")                                   'ADDED 22jun2011
                Dim TagsC(,) As String = New String(-1, -1) {}
                Dim sHeadersC() As String = New String(-1) {}
                Dim SaveHeadersC() As String = New String(-1) {}
                ReDim sTitles(2)                                            'ADDED 05mar2018
                sTitles(0) = Msg(1337, -1) & ": A/PUMP"                    'ADDED 05ago2011         'MOD 01nov2011
                sTitles(1) = Msg(1337, -1) & ": " & Msg(1666, -1)                    'ADDED 05ago2011         'FIXED 06ago2011
                sTitles(2) = Msg(1622, -1) & " " & BDT.ExpTarget            'ADDED 18abr2018
                ReDim SaveTitles(2)
                SaveTitles(0) = "PUMP"
                SaveTitles(1) = UCase(Msg(1666, 0))
                SaveTitles(2) = UCase(Msg(1667, 0))
                'Name of SheetS
                ReDim FHeaders(5)
                ReDim FHeaders0(5)
                ReDim sHeaders(5)
                ReDim sHeaders0(5)
                ReDim sHeadersC(1)
                ReDim SaveHeadersC(1)
                sHeadersC(1) = Msg(952, -1) & " [" & Msg(205, -1) & "]"
                SaveHeadersC(1) = "@"
                FHeaders(1) = Msg(1634, -1)
                FHeaders(2) = Msg(1084, -1)
                FHeaders(3) = Msg(205, -1)
                FHeaders(4) = Msg(1973, -1)
                FHeaders(5) = Msg(952, -1)
                sHeaders(1) = Msg(952, -1)
                sHeaders(2) = Msg(1084, -1)
                sHeaders(3) = Msg(205, -1)
                sHeaders(4) = Msg(1973, -1)
                sHeaders(5) = Msg(1634, -1)
                ' nVar is 5, the last header index; headers are filled from 1 and slot 0 is left
                ' unset.
                nVar = UBound(FHeaders0, 1)
                For I = 1 To nVar
                    FHeaders0(I) = "@"
                    sHeaders0(I) = "@"
                Next
                'COM Elements
                TagsX = GetExportTags(nVar, 0)                                                     'FIXED 8dic2008
                TagsN = GetExportTags(nVar, 2)                                                     'FIXED 8dic2008
                ' The combined sheet has one row. Each cell is row 0 of TagsN followed by row 2 in
                ' upper case and in brackets. If TagsN is empty, its upper bound is -1 and TagsC
                ' comes out empty too.
                ReDim TagsC(0, UBound(TagsN, 2))
                For I = 0 To UBound(TagsN, 2)
                    TagsC(0, I) = TagsN(0, I) & " [" & UCase(TagsN(2, I)) & "]"
                Next
                ' Sheets are listed in the same order as sTitles and SaveTitles: combined, TagsN,
                ' then TagsX.
                ReDim HeadersArrAll(2)
                HeadersArrAll(0) = sHeadersC
                HeadersArrAll(1) = sHeaders
                HeadersArrAll(2) = FHeaders
                ReDim TitleArrAll(2)
                TitleArrAll(0) = SaveHeadersC
                TitleArrAll(1) = sHeaders0
                TitleArrAll(2) = FHeaders0
                ReDim TagsArrAll(2)
                TagsArrAll(0) = TagsC
                TagsArrAll(1) = TagsN
                TagsArrAll(2) = TagsX
                SaveExcelSheets(Frm, sTitles, SaveTitles, HeadersArrAll, TitleArrAll, TagsArrAll, 7)
            Case 2          'Export flowsheet reviews
                PrepareExcelPath("PRINT")
                ReDim sTitles(3)        'FIXED 11dic2013
                sTitles(0) = Msg(1807, -1)     'FIXED 11dic2013
                sTitles(1) = Msg(1691, -1)        'ADDED 20jul2013           'LANG 18nov2013      'FIXED 11dic2013
                sTitles(2) = Msg(1679, -1)              'FIXED 20jul2013          'LANG 06nov2013      'FIXED 11dic2013
                sTitles(3) = Msg(1661, -1)                  'ADDED 20sep2013
                ReDim SaveTitles(3)                     'FIXED 02abr2013                    'FIXED 11dic2013
                SaveTitles(0) = Msg(1808, 0)       'ADDED 02abr2013            'FIXED 11dic2013
                SaveTitles(1) = Msg(877, 0)        'ADDED 02abr2013            'FIXED 11dic2013
                SaveTitles(2) = Msg(153, 0)       'ADDED 20jul2013     'MOD 06nov2013  'FIXED 15aug2018            'FIXED 11dic2013
                SaveTitles(3) = Msg(100, 0)         'ADDED 20sep2013    'FIXED 11dic2013
                'Flowsheet reviews
                'Hydraulic Groups
                HydrGroups = GetHydrReview(FHeadersX, FHeadersX0)       'FIXED 06nov2013
                'Streams
                Streams = GetStrmReview(FHeadersS, FHeadersS0)       'FIXED 09dic2013        'FIXED 28feb2014
                'COM Elements
                TagsX = GetExchReview(FHeaders, FHeaders0)                       'FIXED 11dic2013
                'Nodes
                Nodes = GetNodeReview(FHeadersN, FHeadersN0)                'FIXED 28feb2014
                ' Saving to file
                ReDim HeadersArrAll(3)     'FIXED 06nov2013  '19feb2018
                HeadersArrAll(0) = FHeadersX
                HeadersArrAll(1) = FHeadersS
                HeadersArrAll(2) = FHeaders
                HeadersArrAll(3) = FHeadersN
                ReDim TitleArrAll(3)     'FIXED 06nov2013   '19feb2018
                TitleArrAll(0) = FHeadersX0
                TitleArrAll(1) = FHeadersS0
                TitleArrAll(2) = FHeaders0
                TitleArrAll(3) = FHeadersN0
                ReDim TagsArrAll(3)     'FIXED 06nov2013   '19feb2018
                TagsArrAll(0) = HydrGroups
                TagsArrAll(1) = Streams
                TagsArrAll(2) = TagsX
                TagsArrAll(3) = Nodes
                SaveExcelSheets(Frm, sTitles, SaveTitles, HeadersArrAll, TitleArrAll, TagsArrAll, 7)            'FIXED 08nov2012      'FIXED 28feb2014    'FIXED 11dic2013
            Case 3             'Compare with another Model (COMMON elements only)
                Dim ExpGUI As TypeGUI           'ADDED 15mar2018
                Dim ExpSLV As TypeSLV           'ADDED 15mar2018
                Dim NameAct As String
                Dim NameCmp As String
                Dim MsgTitle As String
                Dim MsgText As String
                ' Task_Load below replaces the global model, so all four globals are snapshotted
                ' first. They are restored further down on every path, including a cancelled or
                ' failed load.
                ExpBDT = CloneObj(BDT)
                ExpWRK = CloneObj(WRK)
                ExpGUI = CloneObj(GUI)
                ExpSLV = CloneObj(SLV)
                'Options in export target model   '17nov2017
                myCEN = GetTargetIdx(ExpBDT.ExpTarget)     '05sep2013
                ReDim sHeadersM(4)
                ReDim SaveHeadersM(4)
                sHeadersM(1) = Msg(781, -1)
                sHeadersM(2) = Msg(124, -1)
                sHeadersM(3) = Msg(781, -1) & "2"
                sHeadersM(4) = Msg(124, -1) & "2"
                Dim FHeadersM() As String
                ReDim FHeadersM(4)
                FHeadersM(1) = Msg(781, -1)     'LANG ABR2012
                FHeadersM(2) = Msg(205, -1)     'LANG ABR2012
                FHeadersM(3) = Msg(781, -1) & "2" 'LANG ABR2012
                FHeadersM(4) = Msg(205, -1) & "2" 'LANG ABR2012
                ' Starts at 1, so slot 0 of SaveHeadersM stays Nothing, as in the other header
                ' arrays here.
                For I = 1 To UBound(SaveHeadersM, 1)
                    SaveHeadersM(I) = "@"
                Next
                ' Index k of HeadersArrAll, TitleArrAll, TagsArrAll and SaveTitles describes the
                ' same sheet, so these lists must keep the same order. Sheet 0 pairs FHeadersM
                ' with TagsX, and sheets 1 to 6 pair sHeadersM with A, Eps, X, P, T and streams.
                ReDim HeadersArrAll(6)
                HeadersArrAll(0) = FHeadersM        'LANG ABR2012
                HeadersArrAll(1) = sHeadersM
                HeadersArrAll(2) = sHeadersM
                HeadersArrAll(3) = sHeadersM
                HeadersArrAll(4) = sHeadersM
                HeadersArrAll(5) = sHeadersM
                HeadersArrAll(6) = sHeadersM
                ReDim TitleArrAll(6)
                TitleArrAll(0) = SaveHeadersM
                TitleArrAll(1) = SaveHeadersM
                TitleArrAll(2) = SaveHeadersM
                TitleArrAll(3) = SaveHeadersM
                TitleArrAll(4) = SaveHeadersM
                TitleArrAll(5) = SaveHeadersM
                TitleArrAll(6) = SaveHeadersM
                ReDim SaveTitles(6)
                SaveTitles(0) = Msg(1643, 0)                              'ADDED 01sep2013
                SaveTitles(1) = Msg(1049, 0)                              'ADDED 01sep2013
                SaveTitles(2) = Msg(853, 0)              'ADDED 01sep2013         'LANG 25jul2013
                SaveTitles(3) = Msg(850, 0)              'ADDED 01sep2013         'LANG 25jul2013
                SaveTitles(4) = Msg(852, 0)              'ADDED 01sep2013         'LANG 25jul2013
                SaveTitles(5) = Msg(679, 0)                               'ADDED 01sep2013
                SaveTitles(6) = Msg(746, 0)              'ADDED 01sep2013
                For I = 0 To UBound(SaveTitles, 1)
                    ' Every "&" is removed from the sheet titles.
                    SaveTitles(I) = ReplaceCode(SaveTitles(I), "&", "")   'ADDED 13feb2017
                Next                                                'ADDED 13feb2017
                ' Sized to match SaveTitles. The entries are only filled after a successful load,
                ' which is the only case where anything gets exported.
                ReDim sTitles(UBound(SaveTitles, 1))
                NameAct = Msg(31, -1)           'LANG ABR2012
                NameCmp = Msg(33, -1)           'LANG ABR2012
                If IsFileSelectedExt(NameAct, NameCmp, WRK.JustName, WRK.Path, ".BDT", "", Nothing) Then      'FIXED 27may2014
                    Frm.Refresh()
                    ' A selection that leaves WRK.JustName empty skips the load.
                    If WRK.JustName <> "" Then
                        If Task_Load() Then
                            ImpBDT = CloneObj(BDT) '20nov2017
                            ImpWRK = CloneObj(WRK) '20nov2017
                            ' One caption, naming the second model, is used for every sheet.
                            NameAct = Msg(12, -1) & "2: " & WRK.JustName & " - " & Msg(1749, -1)                         'ADDED 09sep2013
                            For I = 0 To UBound(SaveTitles, 1)                  'ADDED 09sep2013
                                sTitles(I) = NameAct               'ADDED 09sep2013
                            Next                                        'ADDED 09sep2013
                            'Obtaining equivalence between export and import models
                            Streams = GetMatchingIDs(ExpBDT.Strm.ID, ExpBDT.Strm.Desc, ImpBDT.Strm.ID, ImpBDT.Strm.Desc)
                            sHeadersT2 = GetMatchingIDs(ExpBDT.T.ID, ExpBDT.T.Desc, ImpBDT.T.ID, ImpBDT.T.Desc)
                            sHeadersP2 = GetMatchingIDs(ExpBDT.P.ID, ExpBDT.P.Desc, ImpBDT.P.ID, ImpBDT.P.Desc)
                            sHeadersXM = GetMatchingIDs(ExpBDT.X.ID, ExpBDT.X.Desc, ImpBDT.X.ID, ImpBDT.X.Desc)
                            sHeadersX2 = GetMatchingIDs(ExpBDT.Eps.ID, ExpBDT.Eps.Desc, ImpBDT.Eps.ID, ImpBDT.Eps.Desc)
                            sHeadersA = GetMatchingIDs(ExpBDT.A.ID, ExpBDT.A.Desc, ImpBDT.A.ID, ImpBDT.A.Desc)
                            ' Tags are compared only when both models have an export target (index
                            ' > 0); otherwise TagsX stays the empty array it was declared as.
                            If myCEN > 0 Then    'Template read from centre
                                Dim CEN As Integer
                                CEN = GetTargetIdx(ImpBDT.ExpTarget)
                                If CEN > 0 Then
                                    'Export template from target model (to read)
                                    BDT = CloneObj(ExpBDT)
                                    Dim ExpTagsB2(,) As String
                                    ExpTagsB2 = GetExportTags(5, 0)
                                    'Export template from read model (to read)
                                    BDT = CloneObj(ImpBDT)
                                    Dim ExpTagsA2(,) As String
                                    ExpTagsA2 = GetExportTags(5, 0)
                                    'Obtaining variables to read using the two templates above
                                    TagsX = GetMatchingETags(ExpTagsB2, ExpTagsA2)
                                End If
                            End If
                        End If
                    End If
                End If
                ' Restored before any export, so the sheets are written with the original model
                ' active again.
                BDT = CloneObj(ExpBDT)    '15mar2018
                WRK = CloneObj(ExpWRK)    '15mar2018
                GUI = CloneObj(ExpGUI)    '15mar2018
                SLV = CloneObj(ExpSLV)    '15mar2018
                ReDim TagsArrAll(6)
                TagsArrAll(0) = TagsX        'ADDED 06oct2013
                TagsArrAll(1) = sHeadersA
                TagsArrAll(2) = sHeadersX2
                TagsArrAll(3) = sHeadersXM
                TagsArrAll(4) = sHeadersP2
                TagsArrAll(5) = sHeadersT2
                TagsArrAll(6) = Streams
                'Export (to read) model folders and extension selectors
                PrepareExcelPath("EXPORT")          'ADDED 22jun2011
                'Export selected variables (if any)
                For I = 0 To UBound(TagsArrAll, 1)
                    If IsNothing(TagsArrAll(I)) = False Then
                        If TagsArrAll(I).Length > 1 Then        'ADDED 08nov2012
                            SaveExcelSheets(Frm, sTitles, SaveTitles, HeadersArrAll, TitleArrAll, TagsArrAll, 7)     'FIXED 08nov2012       'FIXED 28feb2014
                            Exit Sub
                        End If
                    End If
                Next
                ' Reached when nothing matched or no model was loaded, since every table is still
                ' empty then.
                MsgTitle = Msg(12, -1) & ": " & ExpWRK.JustName
                MsgText = Msg(12, -1) & "2: " & ImpWRK.JustName & vbCrLf & vbCrLf & Msg(1749, -1) & ": " & Msg(2074, -1)
                MsgBox(MsgText, MsgBoxStyle.Information, MsgTitle)       '20sep2013
        End Select
    End Sub
    '----------------------------------------------------------------------
    Public Function ChangeMUnit(ByVal OrigText As String, ByVal NewUnit As String) As String
        '----------------------------------------------------------------------
        'Idioma revisado
        'Changes the Unit in [brackets] of the variable in OrigText
        '----------------------------------------------------------------------
        Dim sUnit As String
        ChangeMUnit = OrigText
        ' An empty OrigText or NewUnit returns OrigText unchanged. Example: "Flow [t/h]" with
        ' "kg/s" gives "Flow [kg/s]".
        If OrigText <> "" AndAlso NewUnit <> "" Then
            sUnit = GetSubstring(OrigText, "[", "]", 0, 0)
            ChangeMUnit = ReplaceCode(OrigText, "[" & sUnit & "]", "[" & NewUnit & "]")
        End If
    End Function
    '----------------------------------------------------------------------
    Public Sub NodeBalHeaders(ByVal BalIndex As Integer, ByRef Headers() As String, ByRef Headers0() As String)                  'FIXED 08nov2016
        '----------------------------------------------------------------------
        'Idioma revisado 26jul2018
        'Generates Headers for bal
        '----------------------------------------------------------------------
        Dim UnitL As String
        Dim sMassU As String 'ADDED 24abr2018
        Dim sCBM As String 'ADDED 24abr2018
        ' The three base headers are set for every BalIndex. Any other BalIndex leaves Headers as
        ' passed.
        Headers0 = New String(2) {}                                 'FIXED 02abr2013
        Headers0(0) = Msg(443, -1)                       'CLEAN 11dic2013    'MOD 02abr2013
        Headers0(1) = Msg(444, -1)                          'MOD 02abr2013
        Headers0(2) = Msg(462, -1)                          'MOD 02abr2013
        Dim i As Integer
        Select Case BalIndex
            Case 0                              'Node Summary
                ReDim Headers(7)
                Headers(0) = Headers0(0)                 'MOD 02abr2013
                Headers(1) = VarTP.MF & GetTaskUnit("MF", True)
                Headers(2) = VarTP.HF & GetShortUnitJ(GetTaskUnit("HF", True))
                Headers(3) = VarTP.T & GetTaskUnit("T", True)
                Headers(4) = VarTP.P & GetTaskUnit("P", True)
                Headers(5) = VarTP.X & GetTaskUnit("X", True)
                Headers(6) = VarTP.H & GetTaskUnit("SE", True)
                Headers(7) = VarTP.CP & GetTaskUnit("CP", True)
            Case 1                              'Node Component Summary
                ' The upper bound is C.n + 1 because slots 0 and 1 hold the ID and mass flow, and
                ' components take 2 to C.n + 1.
                ReDim Headers(BDT.C.n + 1)
                Headers(0) = Headers0(0)                        'MOD 02abr2013
                Headers(1) = VarTP.MF & GetTaskUnit("MF", True)
                For i = 1 To BDT.C.n
                    Headers(1 + i) = BDT.C.ID(i)
                Next                                                        'MOD 02abr2013
            Case 2                              'Node Element Summary
                ReDim Headers(ELM.n + 1)              'ADDED 02abr2013
                Headers(0) = Msg(443, -1)                        'ADDED 02abr2013    'MOD 02abr2013          'CLEAN 11dic2013
                Headers(1) = VarTP.MF & GetTaskUnit("MF", True)                        'ADDED 02abr2013
                ' On balance basis 1, the mass-flow header gets a "[KG/...]" unit built from the
                ' suffix that GetMassUnit leaves in sCBM.
                If BDT.BalBas = 1 Then
                    sCBM = ""                                   'ADDED 24abr2018
                    sMassU = GetMassUnit(BDT.U.Flow, sCBM) 'ADDED 24abr2018
                    UnitL = "[KG/" & sCBM & "]"  'ADDED 24abr2018
                    Headers(1) = VarTP.MF & UnitL                        'ADDED 02abr2013
                End If
                For i = 1 To ELM.n                                                                  'MOD 02abr2013
                    Headers(1 + i) = ELM.ID(i)                   'MOD 02abr2013
                Next                                                                     'MOD 02abr2013
        End Select
    End Sub
    '----------------------------------------------------------------------
    Public Function GetMatchingIDs(ID1() As String, Desc1() As String, ID2() As String, Desc2() As String) As String(,)   'FIXED 29mar2018
        '----------------------------------------------------------------------
        'Idioma revisado 02sep2013
        'Returns the matches IDs in two ID Arrays, or a small empty array if there are no matches.
        '----------------------------------------------------------------------
        Dim I As Integer
        Dim PID As Integer
        Dim Idx2 As Integer
        Dim MIDs(,) As String = New String(-1, -1) {}
        Dim PIDs() As Integer = New Integer(-1) {}
        Dim NMatches As Integer
        '1st loop: searching ID1 in ID2
        NMatches = -1
        ' ID1 and ID2 are 1-based here: slot 0 is never visited, and an Idx2 of 0 below means "not
        ' found". SortVector fills PIDs with the visiting order, and Desc1 must be indexable by
        ' the same positions as ID1.
        If UBound(ID1, 1) > 0 Then SortVector(1, ID1, PIDs) 'FIXED 30mar2018
        ' Every ID1 entry gets a column, matched or not, with "---" standing in for a missing ID2
        ' side. Example: ID1 = {A, B} and ID2 = {B, C} give the columns A/---, B/B and then ---/C
        ' from the second loop.
        For I = 1 To UBound(ID1, 1)                  'Important: comparison in Property order       'ADDED 30mar2018
            PID = PIDs(I)               'ADDED 30mar2018
            Idx2 = GetVectorIdx(1, ID1(PID), ID2)             'ID2 existing in ID1 with the same Property?  'FIXED 30mar2018
            NMatches = NMatches + 1                 'Next match
            If NMatches = 0 Then
                ' Matches grow along the second dimension because ReDim Preserve can only resize
                ' the last one. The result is a 4 x N table whose columns are matches.
                ReDim MIDs(3, 0)          'ROWS 0-1: Element of ID1; ROWS 2-3: Element of ID2
            Else
                ReDim Preserve MIDs(3, NMatches)
            End If
            MIDs(0, NMatches) = ID1(PID)               '<i>        'FIXED 30mar2018
            MIDs(1, NMatches) = Desc1(PID)                '<i>         'FIXED 30mar2018
            MIDs(2, NMatches) = "---"
            MIDs(3, NMatches) = "---"
            If Idx2 > 0 Then
                MIDs(2, NMatches) = ID2(Idx2)               '<u>
                MIDs(3, NMatches) = Desc2(Idx2)               '<u>
            End If
        Next I
        ' PIDs still holds the visiting order for ID1 at this point, so it must be sorted again
        ' for ID2 before the second loop uses it as an index into ID2.
        If UBound(ID2, 1) > 0 Then SortVector(1, ID2, PIDs) 'FIXED 30mar2018
        '2nd loop: searching ID2 in ID1
        For I = 1 To UBound(ID2, 1)                  'Important: comparison in Property order     'ADDED 30mar2018
            PID = PIDs(I) 'ADDED 30mar2018
            Idx2 = GetVectorIdx(1, ID2(PID), ID1)
            ' Only ID2 entries absent from ID1 are added, so a pair already matched in the first
            ' loop never appears twice.
            If Idx2 = 0 Then        'ID2 does not exist in ID1 <i>
                NMatches = NMatches + 1              'Next match
                If NMatches = 0 Then
                    ReDim MIDs(3, 0)          'ROWS 0-1: Element of ID1; ROWS 2-3: Element of ID2
                Else
                    ReDim Preserve MIDs(3, NMatches)
                End If
                MIDs(0, NMatches) = "---"
                MIDs(1, NMatches) = "---"
                MIDs(2, NMatches) = ID2(PID)                     '<i>
                MIDs(3, NMatches) = Desc2(PID)                     '<i>        'ADDED 11dic2013
            End If
        Next I
        'Return arrays
        GetMatchingIDs = MIDs
    End Function
    '----------------------------------------------------------------------
    Public Function GetMatchingETags(ByVal ExpVarArr1(,) As String, ByVal ExpVarArr2(,) As String) As String(,) '13dec2017               'FIXED 11dic2013
        'Idioma revisado 05sep2013
        'Returns the matches Tags in two ExpVarArr1s, or a small empty array if there are no matches.
        'Getting Vars1 of model 1
        Dim I As Integer
        Dim UBNEA1 As Integer
        UBNEA1 = UBound(ExpVarArr1, 2)
        ' Slot 0 stays empty, as GetMatchingIDs starts at 1; an empty template (one cell) adds no tag.
        If ExpVarArr1.Length <= 1 Then UBNEA1 = -1
        Dim TagsA1(UBNEA1 + 1) As String
        Dim NamesA1(UBNEA1 + 1) As String         '11dic2013
        For I = 0 To UBNEA1
            If ExpVarArr1.Length > 1 Then    '11dic2013
                ' Nothing cells in the first table become empty strings here. Rows 0 and 2 are
                ' read, so each table needs at least three rows.
                TagsA1(I + 1) = If(ExpVarArr1(0, I), "")    '8dic2008
                NamesA1(I + 1) = If(ExpVarArr1(2, I), "") '11dic2013     '8dic2008
            End If     '11dic2013
        Next
        'Getting Vars2 of model 2
        Dim UBNEA2 As Integer
        UBNEA2 = UBound(ExpVarArr2, 2)
        If ExpVarArr2.Length <= 1 Then UBNEA2 = -1
        Dim TagsA2(UBNEA2 + 1) As String
        Dim NamesA2(UBNEA2 + 1) As String         '11dic2013
        For I = 0 To UBNEA2
            If ExpVarArr2.Length > 1 Then
                TagsA2(I + 1) = ExpVarArr2(0, I)
                NamesA2(I + 1) = ExpVarArr2(2, I) '11dic2013
            End If
        Next
        'Getting matching Names in the two models
        Dim MIDs(,) As String           '09dec2013
        ' The two tag lists are matched just as IDs are, with rows 0 and 2 serving as ID and
        ' description.
        MIDs = GetMatchingIDs(TagsA1, NamesA1, TagsA2, NamesA2)         '11dic2013
        Return MIDs           ' 09dec2013
    End Function
    '----------------------------------------------------------------------
#End Region
End Module
End Namespace
