' Exports the network held in BDT to an EPANET input file, runs the solver, and reads its binary
' results back into memory. INP_Create rebuilds the shared EPA structure one section at a time, in
' the slot order fixed by GetEpaPos and GetEpaKey. As it goes, the tank and pump handlers append
' volume and head curves to the [CURVES] slot, and INP_Save then flattens all sections into text
' lines. StartEpanet chains these steps with the external runs and ends with OUT_Load, which walks
' the results file in fixed-size blocks (header, pump energy records, one block per reporting
' period, closing block) and stores them in the shared Out structure. Flows are converted to
' gallons per minute and lengths to feet, matching the GPM units written to [OPTIONS]. The header
' reader sizes Out's arrays as soon as it meets the node and link counts, so the period count is
' taken from the file's tail before the walk starts.
Option Explicit On

Namespace Torlafen.Net
Module M97_EPANET

    ''' <summary>
    ''' These extensions are appended to WRK.Path &amp; WRK.JustName in StartEpanet, so the input,
    ''' report and results files share one folder and one base name: a base name Plant gives
    ''' Plant.INP, Plant.RPT and Plant.OUT.
    ''' </summary>
    Public Const ExtINP As String = ".INP"
    Public Const ExtRPT As String = ".RPT"
    Public Const ExtOUT As String = ".OUT"

    ''' <summary>
    ''' In StartEpanet both constants serve only as the caption passed to Run_ExternalExe and shown
    ''' in the failure message box. The executable that is launched comes from PathTo.App.
    ''' </summary>
    Public Const G_EPANETd As String = "RunEpanet"                          'usage: c:\Epanet2d project.inp project.rpt project.out
    Public Const G_EPANETw As String = "Epanet2w"                           'usage: c:\Epanet2w project.inp

    ''' <summary>
    ''' The section headers from [TITLE] to [END] map one to one to positions 0 to 27 through
    ''' GetEpaPos and GetEpaKey. That position order is the order in which INP_Create builds the
    ''' sections and INP_Save writes them. Adding a header therefore means updating both mappings,
    ''' GetEpaRowDesc and the EPA.Data bound in INP_Create together.
    ''' </summary>
    Public Const G_EPA_TITLE As String = "[TITLE]"
    Public Const G_EPA_JUNCTIONS As String = "[JUNCTIONS]"                  '[JUNCTIONS]     ;ID              Elev        Demand      Pattern
    Public Const G_EPA_RESERVOIRS As String = "[RESERVOIRS]"                '[RESERVOIRS]    ;ID              Head        Pattern
    Public Const G_EPA_TANKS As String = "[TANKS]"                          '[TANKS]         ;ID             Elevation  InitLevel   MinLevel   MaxLevel   Diameter   MinVol   VolCurve
    Public Const G_EPA_PIPES As String = "[PIPES]"                          '[PIPES]         ;ID              Node1           Node2           Length      Diameter    Roughness   MinorLoss   Status
    Public Const G_EPA_PUMPS As String = "[PUMPS]"                          '[PUMPS]         ;ID              Node1           Node2           Parameters
    Public Const G_EPA_VALVES As String = "[VALVES]"                        '[VALVES]        ;ID              Node1           Node2           Diameter    Type    Setting     MinorLoss
    Public Const G_EPA_EMITTERS As String = "[EMITTERS]"                    '[EMITTERS]      ;Junction        Coefficient
    Public Const G_EPA_CURVES As String = "[CURVES]"                        '[CURVES]        ;ID              X-Value         Y-Value

    Public Const G_EPA_PATTERNS As String = "[PATTERNS]"                    '[PATTERNS]      ;ID              Multipliers

    Public Const G_EPA_ENERGY As String = "[ENERGY]"                        '[ENERGY]        Global Efficiency  75 
    Public Const G_EPA_STATUS As String = "[STATUS]"                        '[STATUS]        ;ID              Status/Setting
    Public Const G_EPA_CONTROLS As String = "[CONTROLS]"                    '[CONTROLS]      Link 10 OPEN IF Node 2 BELOW 10 
    Public Const G_EPA_RULES As String = "[RULES]"

    Public Const G_EPA_DEMANDS As String = "[DEMANDS]"                      '[DEMANDS]       ;Junction        Demand          Pattern         Category

    Public Const G_EPA_QUALITY As String = "[QUALITY]"                      '[QUALITY]       ;Node            InitQual
    Public Const G_EPA_REACTIONS As String = "[REACTIONS]"                  '[REACTIONS]     ;Type            Pipe/Tank       Coefficient


    Public Const G_EPA_SOURCES As String = "[SOURCES]"                      '[SOURCES]       ;Node            Type             Quality         Pattern
    Public Const G_EPA_MIXING As String = "[MIXING]"                        '[MIXING]        ;Tank            Model

    Public Const G_EPA_OPTIONS As String = "[OPTIONS]"                      '[OPTIONS]       TRIALS    40
    Public Const G_EPA_TIMES As String = "[TIMES]"                          '[TIMES]         DURATION   24
    Public Const G_EPA_REPORT As String = "[REPORT]"                        '[REPORT]        Status No

    Public Const G_EPA_COORDINATES As String = "[COORDINATES]"
    Public Const G_EPA_VERTICES As String = "[VERTICES]"
    Public Const G_EPA_LABELS As String = "[LABELS]"
    Public Const G_EPA_BACKDROP As String = "[BACKDROP]"
    Public Const G_EPA_TAGS As String = "[TAGS]"
    Public Const G_EPA_END As String = "[END]"

    ''' <summary>
    ''' INP_Create replaces EPA with a clone of EPA_Init before refilling it, and every section
    ''' handler reads and writes EPA directly, so only one network is prepared at a time.
    ''' </summary>
    Public EPA As TypeEpa              'current epanet structure
    Public EPA_Init As TypeEpa         'empty structure

    ''' <summary>
    ''' INP_Save resets Out from Out_Init and OUT_Load then fills it, so any previously loaded
    ''' results are discarded as soon as a new input file is written.
    ''' </summary>
    Public Out As TypeEpaOut              'current epanet OutFile structure
    Public Out_Init As TypeEpaOut         'empty structure

    ''' <summary>
    ''' Runs one full cycle: build the sections, write the input file, launch the solver twice, then
    ''' load the results file. All three file names come from WRK. Each run's failure text is shown
    ''' only when Run_ExternalExe returns False and has put a message into Tmp.
    ''' </summary>
    Public Sub StartEpanet()
        Dim Caption As String
        Dim ExePath As String
        Dim ParamString As String
        Dim INP_File As String
        Dim RPT_File As String
        Dim OUT_File As String
        Dim Tmp As String
        Dim Success As Boolean
        Caption = G_EPANETd
        ExePath = PathTo.App & "RunEpanet.EXE"
        INP_File = WRK.Path & WRK.JustName & ExtINP
        RPT_File = WRK.Path & WRK.JustName & ExtRPT
        OUT_File = WRK.Path & WRK.JustName & ExtOUT
        ' INP_Create must run before INP_Save, because the save reads each section's Key, which
        ' GetEpaKey stores while the sections are created.
        Success = INP_Create(INP_File)
        Success = INP_Save(INP_File)
        Tmp = ""
        ' Each path is wrapped in double quotes so folders with spaces stay single arguments; for
        ' a base path C:\My Work\A the string reads "C:\My Work\A.INP" "C:\My Work\A.RPT" "C:\My
        ' Work\A.OUT".
        ParamString = """" & INP_File & """ """ & RPT_File & """ """ & OUT_File & """"
        Success = Run_ExternalExe(Caption, ExePath, ParamString, Tmp)
        If Success = False And Tmp <> vbNullString Then
            MsgBox(Tmp, vbExclamation, Caption)
        End If
        ' The second launch reuses ExePath and Tmp from the first and passes only the quoted input
        ' file, under the G_EPANETw caption.
        Caption = G_EPANETw
        ParamString = """" & INP_File & """"
        Success = Run_ExternalExe(Caption, ExePath, ParamString, Tmp)
        If Success = False And Tmp <> vbNullString Then
            MsgBox(Tmp, vbExclamation, Caption)
        End If

        ' The results are read from the .OUT path that was given to the first run. OUT_Load
        ' returns True only when the closing magic number of that file matches the opening one.
        Success = OUT_Load(OUT_File)


    End Sub

    ''' <summary>
    ''' Maps a section header such as "[PIPES]" to its fixed slot in EPA.Data, here 4. The match is
    ''' exact and case-sensitive under the default binary comparison. Any other string gives -1,
    ''' which INP_CreateKey treats as an unknown key and stops on.
    ''' </summary>
    Public Function GetEpaPos(ByVal EpaKey As String) As Integer
        Dim CurPos As Integer             'current Position
        CurPos = -1
        Select Case EpaKey
            Case G_EPA_TITLE : CurPos = 0       'Title/Notes
            Case G_EPA_JUNCTIONS : CurPos = 1       'Junctions
            Case G_EPA_RESERVOIRS : CurPos = 2       'Reservoirs
            Case G_EPA_TANKS : CurPos = 3       'Tanks
            Case G_EPA_PIPES : CurPos = 4       'Pipes
            Case G_EPA_PUMPS : CurPos = 5       'Pumps
            Case G_EPA_VALVES : CurPos = 6       'Valves
            Case G_EPA_EMITTERS : CurPos = 7       'Emitters
            Case G_EPA_CURVES : CurPos = 8       'Curves
            Case G_EPA_PATTERNS : CurPos = 9       'Patterns
            Case G_EPA_ENERGY : CurPos = 10      'Energy
            Case G_EPA_STATUS : CurPos = 11      'Status
            Case G_EPA_CONTROLS : CurPos = 12      'Controls
            Case G_EPA_RULES : CurPos = 13      'Rules
            Case G_EPA_DEMANDS : CurPos = 14      'Demands
            Case G_EPA_QUALITY : CurPos = 15      'Quality
            Case G_EPA_REACTIONS : CurPos = 16      'Reactions
            Case G_EPA_SOURCES : CurPos = 17      'Sources
            Case G_EPA_MIXING : CurPos = 18      'Mixing
            Case G_EPA_OPTIONS : CurPos = 19      'Options
            Case G_EPA_TIMES : CurPos = 20      'Times
            Case G_EPA_REPORT : CurPos = 21      'Report
            Case G_EPA_COORDINATES : CurPos = 22      'Coordinates
            Case G_EPA_VERTICES : CurPos = 23      'Vertices
            Case G_EPA_LABELS : CurPos = 24      'Labels
            Case G_EPA_BACKDROP : CurPos = 25      'Backdrop
            Case G_EPA_TAGS : CurPos = 26      'Tags
            Case G_EPA_END : CurPos = 27      'End
        End Select
        GetEpaPos = CurPos

    End Function

    ''' <summary>
    ''' Inverse of GetEpaPos for slots 0 to 27; any other number yields an empty string. It also
    ''' writes the position and key into EPA.Data(EpaPos), which is the only place section keys are
    ''' stored and where INP_Save reads them back. EPA.Data must therefore already be sized to
    ''' include EpaPos.
    ''' </summary>
    Public Function GetEpaKey(ByVal EpaPos As Integer) As String
        Dim CurKey As String              'current Key
        CurKey = ""
        Select Case EpaPos
            Case 0 : CurKey = G_EPA_TITLE               'Title/Notes
            Case 1 : CurKey = G_EPA_JUNCTIONS           'Junctions
            Case 2 : CurKey = G_EPA_RESERVOIRS          'Reservoirs
            Case 3 : CurKey = G_EPA_TANKS               'Tanks
            Case 4 : CurKey = G_EPA_PIPES               'Pipes
            Case 5 : CurKey = G_EPA_PUMPS               'Pumps
            Case 6 : CurKey = G_EPA_VALVES              'Valves
            Case 7 : CurKey = G_EPA_EMITTERS            'Emitters
            Case 8 : CurKey = G_EPA_CURVES              'Curves
            Case 9 : CurKey = G_EPA_PATTERNS            'Patterns
            Case 10 : CurKey = G_EPA_ENERGY             'Energy
            Case 11 : CurKey = G_EPA_STATUS             'Status
            Case 12 : CurKey = G_EPA_CONTROLS           'Controls
            Case 13 : CurKey = G_EPA_RULES              'Rules
            Case 14 : CurKey = G_EPA_DEMANDS            'Demands
            Case 15 : CurKey = G_EPA_QUALITY            'Quality
            Case 16 : CurKey = G_EPA_REACTIONS          'Reactions
            Case 17 : CurKey = G_EPA_SOURCES            'Sources
            Case 18 : CurKey = G_EPA_MIXING             'Mixing
            Case 19 : CurKey = G_EPA_OPTIONS            'Options
            Case 20 : CurKey = G_EPA_TIMES              'Times
            Case 21 : CurKey = G_EPA_REPORT             'Report
            Case 22 : CurKey = G_EPA_COORDINATES        'Coordinates
            Case 23 : CurKey = G_EPA_VERTICES           'Vertices
            Case 24 : CurKey = G_EPA_LABELS             'Labels
            Case 25 : CurKey = G_EPA_BACKDROP           'Backdrop
            Case 26 : CurKey = G_EPA_TAGS               'Tags
            Case 27 : CurKey = G_EPA_END                'End
        End Select
        EPA.Data(EpaPos).Pos = EpaPos
        EPA.Data(EpaPos).Key = CurKey
        GetEpaKey = CurKey

    End Function

    ''' <summary>
    ''' Returns the tab-separated column-title line that INP_Save writes under a section header.
    ''' Through nCols it also returns the top index callers use to ReDim their element array. nCols
    ''' is one more than the number of data columns where the last slot holds the ";" comment
    ''' column: [JUNCTIONS] has four titles and nCols = 5. Sections with free-form rows, such as
    ''' [OPTIONS] or [ENERGY], return an empty string, so INP_Save writes no title line for them.
    ''' </summary>
    Public Function GetEpaRowDesc(ByVal EpaKey As String, ByRef nCols As Integer) As String
        Dim CurRow As String              'current Row
        CurRow = ""
        nCols = 0
        Select Case EpaKey
            Case G_EPA_TITLE : nCols = 1                    'Title/Notes
            Case G_EPA_JUNCTIONS
                'Junctions
                CurRow = JoinStrings(vbTab, ";ID", "Elev", "Demand", "Pattern")
                nCols = 5
            Case G_EPA_RESERVOIRS
                'Reservoirs
                CurRow = JoinStrings(vbTab, ";ID", "Head", "Pattern")
                nCols = 4
            Case G_EPA_TANKS
                'Tanks
                CurRow = JoinStrings(vbTab, ";ID", "Elevation", "InitLevel", "MinLevel", "MaxLevel", "Diameter", "MinVol", "VolCurve")
                nCols = 9
            Case G_EPA_PIPES
                'Pipes
                CurRow = JoinStrings(vbTab, ";ID", "Node1", "Node2", "Length", "Diameter", "Roughness", "MinorLoss", "Status")
                nCols = 9
            Case G_EPA_PUMPS
                'Pumps
                CurRow = JoinStrings(vbTab, ";ID", "Node1", "Node2", "Parameters")
                nCols = 5
            Case G_EPA_VALVES
                'Valves
                CurRow = JoinStrings(vbTab, ";ID", "Node1", "Node2", "Diameter", "Type", "Setting", "MinorLoss")
                nCols = 7
            Case G_EPA_EMITTERS : nCols = 2     'Emitters
            Case G_EPA_CURVES
                'Curves
                CurRow = JoinStrings(vbTab, ";ID", "X-Value", "Y-Value")
                nCols = 3
            Case G_EPA_PATTERNS
                'Patterns
                CurRow = JoinStrings(vbTab, ";ID", "Multipliers")
                nCols = 2
            Case G_EPA_ENERGY : nCols = 3       'Energy
            Case G_EPA_STATUS
                'Status
                CurRow = JoinStrings(vbTab, ";ID", "Status/Setting")
                nCols = 2
            Case G_EPA_CONTROLS : nCols = 1     'Controls
            Case G_EPA_RULES : nCols = 1        'Rules
            Case G_EPA_DEMANDS
                'Demands
                CurRow = JoinStrings(vbTab, ";Junction", "Demand", "Pattern", "Category")
                nCols = 4
            Case G_EPA_QUALITY
                'Quality
                CurRow = JoinStrings(vbTab, ";Node", "InitQual")
                nCols = 2
            Case G_EPA_REACTIONS
                'Reactions
                CurRow = JoinStrings(vbTab, ";Type", "Pipe/Tank", "Coefficient")
                nCols = 3
            Case G_EPA_SOURCES
                'Sources
                CurRow = JoinStrings(vbTab, ";Node", "Type", "Quality", "Pattern")
                nCols = 4
            Case G_EPA_MIXING
                'Mixing
                CurRow = JoinStrings(vbTab, ";Tank", "Model")
                nCols = 2
            Case G_EPA_OPTIONS : nCols = 2      'Options
            Case G_EPA_TIMES : nCols = 2        'Times
            Case G_EPA_REPORT : nCols = 2       'Report

            Case G_EPA_COORDINATES
                'Coordinates
                CurRow = JoinStrings(vbTab, ";Node", "X-Coord", "Y-Coord")
                nCols = 3
            Case G_EPA_VERTICES
                'Vertices
                CurRow = JoinStrings(vbTab, ";Link", "X-Coord", "Y-Coord")
                nCols = 3
            Case G_EPA_LABELS
                'Labels
                CurRow = JoinStrings(vbTab, ";X-Coord", "Y-Coord", "Label&Anchor Node")
                nCols = 3
            Case G_EPA_BACKDROP : nCols = 5     'Backdrop
            Case G_EPA_TAGS
                'Tags
                CurRow = JoinStrings(vbTab, ";Object", "ID", "Tag")
                nCols = 3
            ' [END] leaves both the title line empty and nCols at 0.
            Case G_EPA_END                      'End
        End Select
        GetEpaRowDesc = CurRow

    End Function

    ''' <summary>
    ''' Computes a junction's demand from the external streams attached to it. Only streams with HyS
    ''' = 0 count. A stream listed in InS with a positive index lowers the demand, and one with a
    ''' negative index raises it. Each flow is taken from OutV once BDT is solved and from InV
    ''' otherwise. It is converted from the unit GetStreamUnit gives for "MF" and the stream's
    ''' FlowBas to GAL/MIN. Category collects the IDs of the streams used.
    ''' </summary>
    Public Function GetDemandFlow(ByVal NodePos As Integer, Optional ByRef Category As String = "") As Double
        Dim DmdFlow As Double
        Dim StrmIdx As Integer
        Dim StrmPos As Integer
        Dim s As Integer
        Dim CError As Boolean
        Dim StrmFlow As Double
        Dim StrmCur As Double
        Dim StrmBas As Integer
        Dim InpUnit As String
        Dim OutUnit As String
        DmdFlow = 0
        Category = ""
        ' Only hydraulic nodes (HyN = 1) are examined. Category starts as ";", so if it is still
        ' exactly ";" after the loop, no external stream was found.
        If BDT.Node.HyN(NodePos) = 1 Then
            'Node of hydraulic type ----------------------------------
            Category = ";"
            With BDT.Node
                'External Streams ----------------------------------
                For s = 1 To .nInS(NodePos)
                    StrmIdx = .InS(NodePos, s)
                    ' InS carries the direction in its sign, so the absolute value is the stream
                    ' index and the sign is kept in StrmIdx for the demand arithmetic below.
                    StrmPos = Math.Abs(StrmIdx)
                    If BDT.HyS(StrmPos) = 0 Then
                        ' The last argument to RecalcStreamFlow repeats the same solved/unsolved
                        ' choice, so the conversion works on the value actually picked here.
                        If BDT.Solved Then
                            StrmFlow = BDT.Strm.OutV(StrmPos)
                        Else
                            StrmFlow = BDT.Strm.InV(StrmPos)
                        End If
                        StrmBas = BDT.FlowBas(StrmPos)
                        InpUnit = GetStreamUnit("MF", StrmBas, False)
                        OutUnit = "GAL/MIN"
                        RecalcStreamFlow(StrmPos, InpUnit, OutUnit, StrmFlow, StrmCur, CError, Not BDT.Solved)
                        ' Example: a stream at +3 carrying 10 GPM and one at -5 carrying 4 GPM
                        ' give 0 - 10 + 4 = -6, a net supply written as a negative demand, and
                        ' Category becomes "; S3 S5 " for stream IDs S3 and S5.
                        If StrmIdx > 0 Then
                            DmdFlow = DmdFlow - StrmCur
                            Category = Category & BDT.Strm.ID(StrmPos) & " "
                        ElseIf StrmIdx < 0 Then
                            DmdFlow = DmdFlow + StrmCur
                            Category = Category & BDT.Strm.ID(StrmPos) & " "
                        End If
                    End If
                Next s
                'End External Streams ------------------------------
            End With
        End If
        'End Node of hydraulic type ------------------------------
        If Category = ";" Then Category = ""
        ' Non-hydraulic nodes return 0 with an empty Category. INP_CreateKey uses an empty
        ' Category to keep the default demand of 0 in the junction row.
        GetDemandFlow = DmdFlow

    End Function

    ''' <summary>
    ''' Converts the current flow of a hydraulic stream to GAL/MIN, with the same OutV/InV choice as
    ''' GetDemandFlow. RecalcStreamFlow reports an error flag through its sixth argument, and that
    ''' flag is inverted afterwards, so Success is True only when the conversion succeeded.
    ''' Non-hydraulic streams return 0 with Success False.
    ''' </summary>
    Public Function GetPipeFlow(ByVal StrmPos As Integer, Optional ByRef Success As Boolean = False) As Double
        Dim PipeFlow As Double
        Dim StrmFlow As Double
        Dim StrmCur As Double
        Dim StrmBas As Integer
        Dim InpUnit As String
        Dim OutUnit As String
        PipeFlow = 0
        Success = False
        With BDT.Strm
            If BDT.HyS(StrmPos) = 1 Then
                'Stream of Hydraulic type
                If BDT.Solved Then
                    StrmFlow = BDT.Strm.OutV(StrmPos)
                Else
                    StrmFlow = BDT.Strm.InV(StrmPos)
                End If
                StrmBas = BDT.FlowBas(StrmPos)
                InpUnit = GetStreamUnit("MF", StrmBas, False)
                OutUnit = "GAL/MIN"
                RecalcStreamFlow(StrmPos, InpUnit, OutUnit, StrmFlow, StrmCur, Success, Not BDT.Solved)
                PipeFlow = StrmCur
                Success = Not Success
            End If
        End With
        GetPipeFlow = PipeFlow

    End Function

    ''' <summary>
    ''' Counts hydraulic streams that carry at least one pump. A stream with several parallel pumps
    ''' still counts once, matching the single [PUMPS] row INP_CreateKey writes for it. The count
    ''' sizes the [PUMPS] rows before they are filled.
    ''' </summary>
    Public Function GetPumpsCount() As Integer
        Dim PumpCount As Integer
        Dim Pmp As Integer
        PumpCount = 0
        For Pmp = 1 To BDT.Strm.n
            If BDT.HyS(Pmp) = 1 Then
                If BDT.NPump(Pmp) > 0 Then
                    PumpCount = PumpCount + 1
                End If
            End If
        Next
        GetPumpsCount = PumpCount

    End Function

    ''' <summary>
    ''' Empties the [TANKS] rows and removes one block of VOLUME curve rows from [CURVES], so tank
    ''' rows and their volume curves can be rebuilt. A block begins at a header row whose name, read
    ''' by GetSubstring between ";" and ":", is VOLUME. It ends at the next header naming another
    ''' curve type. Nothing is cleared when [TANKS] is already empty, which is the case straight
    ''' after INP_Create resets EPA.
    ''' </summary>
    Public Sub ClearTanks(ByVal TanksPos As Integer, ByVal CurvesPos As Integer)
        Dim VolIni As Integer
        Dim VolEnd As Integer
        Dim i As Integer
        Dim CrvFound As Boolean
        Dim RowNam As String
        Dim RowDes As String
        Dim RowArr() As String
        Dim ElsArr() As String
        If EPA.Data(TanksPos).nRows = 0 Then
            Exit Sub
        End If
        ReDim EPA.Data(TanksPos).Rows(0)
        EPA.Data(TanksPos).nRows = 0

        'search Curves []
        If EPA.Data(CurvesPos).nRows = 0 Then
            Exit Sub
        End If
        ' VolIni stays -1 until a VOLUME header appears. A later VOLUME header moves it forward,
        ' so the block removed starts at the last VOLUME header seen before the first following
        ' header of another type.
        VolIni = -1
        For i = 0 To EPA.Data(CurvesPos).nRows - 1
            If Not EPA.Data(CurvesPos).Rows(i) = vbNullString Then
                'ID X-Coord Value 
                RowDes = EPA.Data(CurvesPos).Rows(i)
                RowNam = GetSubstring(RowDes, ";", ":", 0, 0)
                Select Case UCase(RowNam)
                    Case "VOLUME"
                        VolIni = i
                    Case "EFFICIENCY", "HEADLOSS", "PUMP"
                        If Not VolIni < 0 Then
                            If i > VolIni Then
                                'new Tank
                                VolEnd = i
                                Exit For
                            End If
                        End If
                End Select
            End If
        Next
        ' VolEnd can only still be 0 when no closing header was found, because a match always lies
        ' above VolIni, which is at least 0. In that case the end falls back to the last row
        ' index.
        If VolEnd = 0 Then VolEnd = EPA.Data(CurvesPos).nRows - 1
        'Volume Band found
        If Not VolIni < 0 Then
            'delete Volume Band
            DelItemsVect(EPA.Data(CurvesPos).Rows, VolIni, VolEnd - VolIni + 0)
            ' After DelItemsVect shrinks Rows, an empty first element marks a section with nothing
            ' left; otherwise the count is taken back from the array bound so nRows matches the
            ' remaining rows.
            If EPA.Data(CurvesPos).Rows(0) = "" Then
                EPA.Data(CurvesPos).nRows = 0
            Else
                EPA.Data(CurvesPos).nRows = UBound(EPA.Data(CurvesPos).Rows) + 1
            End If
        End If


    End Sub

    ''' <summary>
    ''' Performs the same clearing as ClearTanks, but for pumps. It empties [PUMPS] and then makes
    ''' two passes over [CURVES]: the first removes one PUMP block and the second one EFFICIENCY
    ''' block, each ending at the next header of another type. The second pass scans the already
    ''' shortened array, so its indices refer to the rows left after the first deletion.
    ''' </summary>
    Public Sub ClearPumps(ByVal PumpsPos As Integer, ByVal CurvesPos As Integer)
        Dim CrvIni As Integer
        Dim CrvEnd As Integer
        Dim i As Integer
        Dim CrvFound As Boolean
        Dim RowNam As String
        Dim RowDes As String
        Dim RowArr() As String
        Dim ElsArr() As String
        If EPA.Data(PumpsPos).nRows = 0 Then
            Exit Sub
        End If
        ReDim EPA.Data(PumpsPos).Rows(0)
        EPA.Data(PumpsPos).nRows = 0

        'search Curves []
        If EPA.Data(CurvesPos).nRows = 0 Then
            Exit Sub
        End If
        CrvIni = -1
        For i = 0 To EPA.Data(CurvesPos).nRows - 1
            If Not EPA.Data(CurvesPos).Rows(i) = vbNullString Then
                'ID X-Coord Value 
                RowDes = EPA.Data(CurvesPos).Rows(i)
                RowNam = GetSubstring(RowDes, ";", ":", 0, 0)
                Select Case UCase(RowNam)
                    Case "PUMP"
                        CrvIni = i
                    Case "EFFICIENCY", "HEADLOSS", "VOLUME"
                        If Not CrvIni < 0 Then
                            If i > CrvIni Then
                                'new Pump
                                CrvEnd = i
                                Exit For
                            End If
                        End If
                End Select
            End If
        Next
        If CrvEnd = 0 Then CrvEnd = EPA.Data(CurvesPos).nRows - 1
        'Curve/Pump Band found
        If Not CrvIni < 0 Then
            'delete Curve/Pump Band
            DelItemsVect(EPA.Data(CurvesPos).Rows, CrvIni, CrvEnd - CrvIni + 0)
            If EPA.Data(CurvesPos).Rows(0) = "" Then
                EPA.Data(CurvesPos).nRows = 0
            Else
                EPA.Data(CurvesPos).nRows = UBound(EPA.Data(CurvesPos).Rows) + 1
            End If
        End If

        'other pump []
        '---------------------------------------------------------------------------------------
        CrvIni = -1
        ' In the second pass an EFFICIENCY header opens the block, and any PUMP, HEADLOSS or
        ' VOLUME header after it closes the block.
        For i = 0 To EPA.Data(CurvesPos).nRows - 1
            If Not EPA.Data(CurvesPos).Rows(i) = vbNullString Then
                'ID X-Coord Value 
                RowDes = EPA.Data(CurvesPos).Rows(i)
                RowNam = GetSubstring(RowDes, ";", ":", 0, 0)
                Select Case UCase(RowNam)
                    Case "EFFICIENCY"
                        CrvIni = i
                    Case "PUMP", "HEADLOSS", "VOLUME"
                        If Not CrvIni < 0 Then
                            If i > CrvIni Then
                                'new Pump
                                CrvEnd = i
                                Exit For
                            End If
                        End If
                End Select
            End If
        Next
        If CrvEnd = 0 Then CrvEnd = EPA.Data(CurvesPos).nRows - 1
        'Curve/Pump Band found
        If Not CrvIni < 0 Then
            'delete Curve/Pump Band
            DelItemsVect(EPA.Data(CurvesPos).Rows, CrvIni, CrvEnd - CrvIni + 0)
            If EPA.Data(CurvesPos).Rows(0) = "" Then
                EPA.Data(CurvesPos).nRows = 0
            Else
                EPA.Data(CurvesPos).nRows = UBound(EPA.Data(CurvesPos).Rows) + 1
            End If
        End If

    End Sub

    ''' <summary>
    ''' Evaluates the pump curve head = B + C·MF + D·MF² + E·MF³ in nested form from the stream's
    ''' four PPump coefficients. Example: B = 100, C = 0, D = -0.01, E = 0 and MF = 50 give 100 + (0
    ''' + (-0.01)·50)·50 = 75. Streams without pumps get a head of 0. INP_CreateKey calls this for
    ''' each point of a HEAD curve.
    ''' </summary>
    Public Sub CalcPumpHead(ByVal StrmPos As Integer, ByVal MF As Double, ByRef PumpHead As Double)
        Dim B As Double
        Dim C As Double
        Dim D As Double
        Dim E As Double
        Dim NPu As Integer
        PumpHead = 0                            'Null Coefficients

        NPu = BDT.NPump(StrmPos)
        If NPu > 0 Then
            B = BDT.PPump(StrmPos, 0)
            C = BDT.PPump(StrmPos, 1)
            D = BDT.PPump(StrmPos, 2)
            E = BDT.PPump(StrmPos, 3)
            PumpHead = B + (C + (D + E * MF) * MF) * MF
        End If

    End Sub

    ''' <summary>
    ''' Finds the roots of A·x² + b·x + C = 0 with the quadratic formula. With a negative
    ''' discriminant neither root is written, and with a zero discriminant only R1 is, so R2 keeps
    ''' whatever the caller passed in. Example: A = 1, b = -3, C = 2 gives discriminant 1, R1 = (3 +
    ''' 1)/2 = 2 and R2 = (3 - 1)/2 = 1. A must be nonzero; INP_CreateKey only calls this after
    ''' testing alfa2.
    ''' </summary>
    Public Sub SolveQuadraticEquation(ByVal A As Double, ByVal b As Double, ByVal C As Double,
                                           ByRef R1 As Double, ByRef R2 As Double)
        Dim S As String
        If b ^ 2 - 4 * A * C < 0 Then
            S = "Roots are imaginary."
        ElseIf b ^ 2 - 4 * A * C = 0 Then
            R1 = (-b + Math.Sqrt(b ^ 2 - 4 * A * C)) / (2 * A)
            S = "The two roots are " & Str(R1) & " (equal)."
        Else
            R1 = (-b + Math.Sqrt(b ^ 2 - 4 * A * C)) / (2 * A)
            R2 = (-b - Math.Sqrt(b ^ 2 - 4 * A * C)) / (2 * A)
            S = "The two roots are " & Str(R1) & " and " & Str(R2)
        End If
    End Sub

    ''' <summary>
    ''' Returns True for a hydraulic stream with at least one pump and passes back the number of
    ''' parallel pumps through nParalelPumps. Every other stream gives False and 0. This is the same
    ''' test GetPumpsCount applies, so both agree on which streams are pumps.
    ''' </summary>
    Public Function HasStreamPump(ByVal StrmPos As Integer, Optional ByRef nParalelPumps As Integer = 0) As Boolean
        Dim GotPump As Boolean
        GotPump = False
        nParalelPumps = 0
        If BDT.HyS(StrmPos) = 1 Then
            If BDT.NPump(StrmPos) > 0 Then
                nParalelPumps = BDT.NPump(StrmPos)
                GotPump = True
            End If
        End If
        HasStreamPump = GotPump
    End Function

    ''' <summary>
    ''' A hydraulic node counts as a tank when one of its incoming streams is a storage stream (StS
    ''' = 1) whose ID does not contain "&amp;PZ"; the first such stream decides. DeadLevel is True
    ''' when that stream has type ValTP.f and a zero input value. INP_CreateKey writes such tanks as
    ''' reservoirs with a [QUALITY] row instead of as tanks. When nStS is not positive, no node is a
    ''' tank.
    ''' </summary>
    Public Function IsHydraulicTank(ByVal NodePos As Integer, ByRef DeadLevel As Boolean) As Boolean
        'Determines whether this node is of type hydraulic tank
        Dim s As Integer
        Dim StrmPos As Integer
        Dim InNodes As Integer
        DeadLevel = False
        IsHydraulicTank = False
        If BDT.nStS <= 0 Then Exit Function
        If Not BDT.Node.HyN(NodePos) = 1 Then Exit Function
        'search for storage stream in IN
        With BDT.Node
            For s = 1 To .nInS(NodePos)
                StrmPos = .InS(NodePos, s)
                ' The sign in InS only gives the direction, so the absolute value is taken before
                ' using it as a stream index.
                StrmPos = Math.Abs(StrmPos)
                If BDT.StS(StrmPos) = 1 Then
                    If InStr(BDT.Strm.ID(StrmPos), "&PZ") = 0 Then
                        'Storage stream found
                        IsHydraulicTank = True
                        DeadLevel = (BDT.Strm.Tp(StrmPos) = ValTP.f And IsEQZero(BDT.Strm.InV(StrmPos)))
                        Exit For
                    End If
                End If
            Next
        End With

    End Function

    ''' <summary>
    ''' Looks up the named tank's strap table and returns it converted, row 0 (levels) to feet and
    ''' row 1 (volumes) to cubic feet. It also returns the minimum and maximum level in feet and the
    ''' volume interpolated at the minimum level. TPar is a shared buffer, filled here by ReadStraps
    ''' and ReadStrapValues and reset to TPar_Init before returning in every case. When the tank or
    ''' its table is not found, the result is False, the limits are 0 and StrpTable is a single zero
    ''' cell.
    ''' </summary>
    Public Function IsStrapTable(ByVal Tank As String, ByRef MinLevel As Double, ByRef MaxLevel As Double, ByRef MinVolume As Double, ByRef StrpTable As Double(,)) As Boolean
        Dim Found As Boolean
        Dim Row As Integer
        Dim Col As Integer
        Dim nRows As Integer
        Dim nCols As Integer
        Found = False
        MinLevel = 0
        MaxLevel = 0
        MinVolume = 0
        ReDim StrpTable(0, 0)

        ' ReadStraps loads the "TANK" strap set into TPar. Known stays False when there is none,
        ' and a negative index from GetVectorIdx means the tank ID is not in TPar.ID.
        ReadStraps(TPar, "TANK")
        If TPar.Known Then
            Dim TnkPos As Integer
            TnkPos = GetVectorIdx(0, Tank, TPar.ID)
            If Not TnkPos < 0 Then
                ReadStrapValues(TPar, Tank, "TANK2", 8.0E+29)
                If TPar.Strp(TnkPos).Known Then
                    ' The copy keeps the source table's bounds. The conversion below reads rows 0
                    ' and 1 in every column, so the table needs at least two rows.
                    nRows = UBound(TPar.Strp(TnkPos).Table, 1)
                    nCols = UBound(TPar.Strp(TnkPos).Table, 2)
                    ReDim StrpTable(0 To nRows, 0 To nCols)
                    'Recopy Strap table
                    For Row = 0 To nRows
                        For Col = 0 To nCols
                            StrpTable(Row, Col) = TPar.Strp(TnkPos).Table(Row, Col)
                        Next
                    Next
                    'Recalc Strap
                    For Col = 0 To nCols
                        StrpTable(0, Col) = RecalcL(TPar.UnitX(TnkPos), "FT", StrpTable(0, Col))
                        StrpTable(1, Col) = RecalcL(TPar.UnitY(TnkPos), "CFT", StrpTable(1, Col))
                    Next
                    MinLevel = RecalcL(TPar.UnitX(TnkPos), "FT", TPar.MinX(TnkPos))
                    MaxLevel = RecalcL(TPar.UnitX(TnkPos), "FT", TPar.MaxX(TnkPos))
                    'get Volume on Min. Level
                    MinVolume = GetInterpVal(StrpTable, MinLevel, 0, 0)
                    Found = True
                End If
            End If
        End If
        TPar = TPar_Init

        IsStrapTable = Found

    End Function

    ''' <summary>
    ''' Reads four bytes at StartRec as a Single, in the machine's byte order, via BitConverter.
    ''' StartRec must leave four bytes before the end of the array, or BitConverter throws.
    ''' </summary>
    Public Function ByteSToSingle(ByRef ByteArray() As Byte, ByVal StartRec As Integer) As Single
        Dim RetVal As Single
        RetVal = BitConverter.ToSingle(ByteArray, StartRec)

        ByteSToSingle = RetVal

    End Function

    ''' <summary>
    ''' Reads four bytes at StartRec as an Int32, with the same byte-order and bounds rule as
    ''' ByteSToSingle.
    ''' </summary>
    Public Function BytesToInt32(ByVal ByteArray() As Byte, ByVal StartRec As Integer) As Integer
        Dim RetVal As Integer
        RetVal = BitConverter.ToInt32(ByteArray, StartRec)

        BytesToInt32 = RetVal

    End Function

    ''' <summary>
    ''' Decodes the inclusive byte range StartRec..EndRec as ASCII, drops every NUL character and
    ''' trims trailing whitespace. A 32-byte ID field holding "J-1" followed by NUL padding comes
    ''' back as "J-1". Callers pass EndRec = StartRec + size - 1, e.g. StartRec + 79 for an 80-byte
    ''' field.
    ''' </summary>
    Public Function BytesToString(ByRef ByteArray() As Byte, ByVal StartRec As Integer, ByVal EndRec As Integer) As String
        Dim nChars As Integer
        Dim TempRet As String
        Dim RetVal As String
        nChars = EndRec - StartRec + 1
        TempRet = Text.Encoding.ASCII.GetString(ByteArray, StartRec, nChars)
        RetVal = TempRet.Replace(Chr(0), "").TrimEnd()

        BytesToString = RetVal

    End Function

    ''' <summary>
    ''' Reads the fixed header of the results file, one field per StepNo from 0 to 31, advancing
    ''' CurPos by each field's size and returning the new offset through StartPos. The counts it
    ''' reads size Out's arrays immediately (RedimNodes, RedimLinks, RedimPumps).
    ''' Out.Common.nPeriods must therefore already be set, and later steps can loop over Out.Node.n
    ''' and Out.Link.n. Some fields, such as titles, file names, tank areas, link lengths and
    ''' diameters, are read only to move past them.
    ''' </summary>
    Public Sub ReadPrologSection(ByVal bytes() As Byte, ByRef StartPos As Integer, ByRef nMagic As Integer)
        Dim StepNo As Integer               'Step
        Dim CurPos As Integer
        Dim nVer As Integer
        Dim Ver As String
        Dim i As Integer
        Dim ID As String
        Dim LPos As Integer
        Dim RPos As Integer
        Dim Value As Single
        'Table of records
        'Bytes Field Name      Type        Meaning
        '____________________________________________________
        '   1   1   nMagic      int                 previous parameter
        '   2   1   nVer            int                 version number
        '   3   1   Nnodes          int                 nr of nodes (N)
        '   4   1   Ntanks          int                 nr of tanks (Ntnk)
        '   5   1   Nlinks          int                 nr of links (M)
        '   6   1   Npumps         int                 nr of pumps (Npmp)
        '   7   1   Nvalves         int                 nr of valves (Nvlv)
        '   8   1   Qualflag         int                 quality code (0 = none;
        '   9   1   Hyd             Output_Hyd          results of hydraulic
        CurPos = StartPos
        ' Byte budget of this header: steps 0 to 14 are 15 ints (60 bytes), the three titles 240,
        ' the two file names 520, and the chemical name and unit 64, 884 bytes in all. The rest
        ' grows with N nodes, M links and T tanks as 36·N + 52·M + 8·T. Example: N = 10, M = 12, T
        ' = 1 gives 884 + 360 + 624 + 8 = 1876 bytes.
        StepNo = 0
        Do
            ID = ""
            LPos = 0
            RPos = 0
            Value = 0
            Select Case StepNo
                Case 0  'nMagic                     1               id int
                    ' Every int field is four bytes. The opening magic number goes back to
                    ' OUT_Load through nMagic, where it is later compared with the closing one.
                    nMagic = BitConverter.ToInt32(bytes, CurPos) : CurPos = CurPos + 4
                Case 1  'nVer                       1               id int
                    nVer = BitConverter.ToInt32(bytes, CurPos) : CurPos = CurPos + 4
                Case 2  'Nnodes                     1               id int
                    ' RedimNodes sizes the node arrays from nNodes and nPeriods and sets
                    ' Out.Node.n, which steps 22 and 29 loop over.
                    Out.Common.nNodes = BitConverter.ToInt32(bytes, CurPos)
                    'Redim Nodes
                    RedimNodes()
                    CurPos = CurPos + 4
                Case 3  'Ntanks                     1               id int
                    Out.Common.nTanks = BitConverter.ToInt32(bytes, CurPos) : CurPos = CurPos + 4
                Case 4  'Nlinks                     1               id int
                    Out.Common.nLinks = BitConverter.ToInt32(bytes, CurPos)
                    RedimLinks()
                    CurPos = CurPos + 4
                Case 5  'Npumps                     1               id int
                    Out.Common.nPumps = BitConverter.ToInt32(bytes, CurPos)
                    'Redim Pumps
                    RedimPumps()
                    CurPos = CurPos + 4
                Case 6  'Nvalves                    1               id int
                    Out.Common.nValves = BitConverter.ToInt32(bytes, CurPos) : CurPos = CurPos + 4
                Case 7  'Qualflag                   1               id int
                    Out.Common.Quality = BitConverter.ToInt32(bytes, CurPos) : CurPos = CurPos + 4
                Case 8  'SourceIdx                  1               id int
                    Out.Common.SourceIdx = BitConverter.ToInt32(bytes, CurPos) : CurPos = CurPos + 4
                Case 9  'FlowUnits                  1               id int
                    Out.Common.FlowUnits = BitConverter.ToInt32(bytes, CurPos) : CurPos = CurPos + 4
                Case 10 'PresUnits                  1               id int
                    Out.Common.PresUnits = BitConverter.ToInt32(bytes, CurPos) : CurPos = CurPos + 4
                Case 11 'Statflag                   1               id int
                    ' Steps 11 to 14 reuse nVer as a scratch variable; what matters is the
                    ' four-byte advance, which keeps the following offsets aligned.
                    nVer = BitConverter.ToInt32(bytes, CurPos) : CurPos = CurPos + 4
                Case 12 'Reportstart                1               id int
                    nVer = BitConverter.ToInt32(bytes, CurPos) : CurPos = CurPos + 4
                Case 13 'Reportstep                 1               id int
                    nVer = BitConverter.ToInt32(bytes, CurPos) : CurPos = CurPos + 4
                Case 14 'Duration                   1               id int
                    nVer = BitConverter.ToInt32(bytes, CurPos) : CurPos = CurPos + 4
                ' The three title lines are read into ID and not kept; each is a fixed 80-byte
                ' field, whatever the title length.
                Case 15 'Title                      3* 80 char      Char    Line 1-3 of project title
                    ID = BytesToString(bytes, CurPos, CurPos + 80 - 1) : CurPos = CurPos + 80
                Case 16 'Title2
                    ID = BytesToString(bytes, CurPos, CurPos + 80 - 1) : CurPos = CurPos + 80
                Case 17 'Title3
                    ID = BytesToString(bytes, CurPos, CurPos + 80 - 1) : CurPos = CurPos + 80
                Case 18 'inputfile                  1               260 char        Char    Name of input file
                    ID = BytesToString(bytes, CurPos, CurPos + 260 - 1) : CurPos = CurPos + 260
                Case 19 'reportfile                 1               260 char        Char    Name of report file
                    ID = BytesToString(bytes, CurPos, CurPos + 260 - 1) : CurPos = CurPos + 260
                Case 20 'Chemical                   1               32 char         Char    Name of water quality
                    Out.Common.Chemical = BytesToString(bytes, CurPos, CurPos + 32 - 1) : CurPos = CurPos + 32
                Case 21 'ChemUnits                  1               32 char         Char    Mass concentration unit
                    Out.Common.ChemUnits = BytesToString(bytes, CurPos, CurPos + 32 - 1) : CurPos = CurPos + 32
                Case 22 'Node                       N (* see below)             32 char         Char    ID label of each node
                    For i = 1 To Out.Node.n
                        Out.Node.ID(i) = BytesToString(bytes, CurPos, CurPos + 32 - 1) : CurPos = CurPos + 32
                    Next
                Case 23 'Link                       M (* see below)             32 char         Char    ID label of each link
                    For i = 1 To Out.Link.n
                        Out.Link.ID(i) = BytesToString(bytes, CurPos, CurPos + 32 - 1) : CurPos = CurPos + 32
                    Next
                Case 24 'LinkHead_Node          M (* see below)             int                 Index    of link's start node
                    For i = 1 To Out.Link.n
                        Out.Link.Node1(i) = BitConverter.ToInt32(bytes, CurPos) : CurPos = CurPos + 4
                    Next
                Case 25 'LinkTail_Node          M (* see below)             int                 Index    of link's end node
                    For i = 1 To Out.Link.n
                        Out.Link.Node2(i) = BitConverter.ToInt32(bytes, CurPos) : CurPos = CurPos + 4
                    Next
                Case 26 'LinkType                   M (* see below)             int                 Type code of each link
                                                  '  (0 = pipe; 1 = pump;
                                                  '  2 = pressure regulator;
                                                  '  3 = flow regulator)
                    For i = 1 To Out.Link.n
                        Out.Link.Tp(i) = BitConverter.ToInt32(bytes, CurPos) : CurPos = CurPos + 4
                    Next
                Case 27 'TankIndex             Ntnk (* see below)         int                 Node index of each tank
                    ' TankIdx is sized here, 1-based like the other arrays. It holds the node
                    ' indices that ReadPeriodSection uses to place each tank's net inflow.
                    ReDim Out.Common.TankIdx(Out.Common.nTanks)
                    For i = 1 To Out.Common.nTanks
                        Out.Common.TankIdx(i) = BitConverter.ToInt32(bytes, CurPos) : CurPos = CurPos + 4
                    Next
                Case 28 'TankArea             Ntnk2 (* see below)           float               Cross-sectional area of each tank
                    For i = 1 To Out.Common.nTanks
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                    Next
                Case 29 'NodeElev               N                           float               Elevation of each node
                    For i = 1 To Out.Node.n
                        Out.Node.Elevation(i) = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                    Next
                Case 30 'LinkLength             M                           float               Length of each link
                    RPos = 0
                    ' Across the three loops, Link.n values are read in total, since (M - pumps -
                    ' valves) + pumps + valves = M. The split does not change how far CurPos
                    ' advances.
                    For i = 1 To Out.Link.n - Out.Common.nPumps - Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        RPos = RPos + 1
                    Next
                    'store Pumps [Id]
                    For i = 1 To Out.Common.nPumps
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        RPos = RPos + 1
                    Next
                    'store Valves [Id]
                    For i = 1 To Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        RPos = RPos + 1
                    Next
                Case 31 'LinkDiam               M                           float               Diameter of each link
                    RPos = 0
                    For i = 1 To Out.Link.n - Out.Common.nPumps - Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        RPos = RPos + 1
                    Next
                    'store Pumps [Id]
                    For i = 1 To Out.Common.nPumps
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        RPos = RPos + 1
                    Next
                    'store Valves [Id]
                    For i = 1 To Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        RPos = RPos + 1
                    Next
            End Select
            StepNo = StepNo + 1
        Loop Until StepNo > 31
        ' StartPos now points at the first pump energy record, where OUT_Load continues with
        ' ReadPumpSection.
        StartPos = CurPos

    End Sub

    ''' <summary>
    ''' Reads one pump record at StartPos into slot PumpIdx (1-based) and advances StartPos by 28
    ''' bytes: one Int32 and six Singles. The shared peak value after the last record is copied
    ''' into every slot; OUT_Load moves past it. The arrays must already be sized by RedimPumps.
    ''' </summary>
    Public Sub ReadPumpSection(ByVal bytes() As Byte, ByRef StartPos As Integer, ByVal PumpIdx As Integer)
        Dim StepNo As Integer               'Step
        Dim CurPos As Integer
        Dim i As Integer
        Dim ID As String
        Dim LPos As Integer
        Dim RPos As Integer
        Dim Value As Single
        'Table of records
        'Bytes Field Name      Type        Meaning
        '____________________________________________________
        '   32  Energy              structure Npumps    energy usage by pump
        '   1   1   Pindex              int     index of pump in link list
        '   2   1   Putil               float   percent utilization
        '   3   1   Pefficiency        float   average efficiency
        '   4   1   Kw/m3              float   kw-hr per cubic meter
        '   5   1   Kw                float   average kilowatts
        '   6   1   Peak Kw            float   peak kilowatts
        '   7   1   Cost                       float   cost per day
        '   8       N6                  float   peak kw-hr (Total of N6 for all pumps see below)

        i = PumpIdx
        CurPos = StartPos
        StepNo = 32
        Do
            ID = ""
            LPos = 0
            RPos = 0
            Value = 0
            Select Case StepNo
                ' Each record consists of seven four-byte fields, 28 bytes. The peak value lies
                ' after all records, 28·(nPumps - i) bytes past the end of record i. With three
                ' pumps, record 1 ends at start + 28, so the value is read at start + 84, exactly
                ' where record 3 ends.
                Case 32 'record of Pump values
                    '       1   Pindex              int
                    Out.Common.PumpIdx(i) = BytesToInt32(bytes, CurPos) : CurPos = CurPos + 4
                    '       2   Putil               float   percent utilization
                    Out.Common.PumpUtil(i) = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                    '       3   Pefficiency        float   average efficiency
                    Out.Common.PumpEffic(i) = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                    '       4   Kw/m3              float   kw-hr per cubic meter
                    Out.Common.PumpKWattsPrMill(i) = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                    '       5   Kw                float   average kilowatts
                    Out.Common.PumpKWatts(i) = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                    '       6   Peak Kw            float   peak kilowatts
                    Out.Common.PumpPeakKWatts(i) = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                    '       7   Cost                       float   cost per day
                    Out.Common.PumpCostPerDay(i) = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                    '       8       N6                  float   peak kw-hr (Total of N6 for all pumps see below)
                    Out.Common.PumpPeakEnergy(i) = ByteSToSingle(bytes, CurPos + 28 * (Out.Common.nPumps - i))
            End Select
            StepNo = StepNo + 1
        Loop Until StepNo > 32
        StartPos = CurPos

    End Sub

    ''' <summary>
    ''' Reads one reporting period into column PeriodIdx of Out's two-dimensional arrays: four node
    ''' blocks of N floats (demand, head, pressure, quality), then eight link blocks of M floats.
    ''' StartPos advances past them. Afterwards it derives each tank's net inflow for that period
    ''' from the link flows. PeriodIdx runs 1..nPeriods as sized by RedimNodes and RedimLinks.
    ''' Example: N = 10 and M = 12 make each period 4·(4·10 + 8·12) = 544 bytes.
    ''' </summary>
    Public Sub ReadPeriodSection(ByVal bytes() As Byte, ByRef StartPos As Integer, ByVal PeriodIdx As Integer)
        Dim StepNo As Integer               'Step
        Dim i As Integer
        Dim ID As String
        Dim LPos As Integer
        Dim RPos As Integer
        Dim Value As Single
        Dim sn1 As Integer
        Dim sn2 As Integer
        Dim Flw As Double
        Dim Net As Double
        Dim tnk As Integer
        Dim CurPos As Integer
        'Table of records
        'Bytes Field Name      Type        Meaning
        '____________________________________________________
        '   33  Demand                N (* see below)         float               Actual demand for each node
        '   34  Head                      N (* see below)         float               Hydraulic head for each node
        '   35  Pressure               N (* see below)         float               Hydraulic pressure for each node
        '   36  QualityNode         N (* see below)         float               Water quality for each node
        '   37  FlowRate              M(* see below)           float               Current flow rate in each link
        '   38  Velocity                M (* see below)         float               Current flow velocity in each link
        '   39  Headloss               M (* see below)         float               Current headloss in each link
        '   40  QualityLink         M (* see below)         float               Current water quality in each link
        '   41  Status                  M (* see below)         float               Current operating status in each link
        '   42  Setting                M (* see below)         float               Current setting in each link
        '   43  ReactionRate      M (* see below)         float               Current reaction rate in each link
        '   44  FrictionFactor      M (* see below)         float               Current friction factor in each link

        CurPos = StartPos
        StepNo = 33
        Do
            ID = ""
            LPos = 0
            RPos = 0
            Value = 0
            Select Case StepNo
                Case 33 'Demand           N (* see below)             float               Actual demand for each node
                    For i = 1 To Out.Node.n
                        Out.Node.ActDemand(i, PeriodIdx) = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                    Next
                Case 34 'Head             N (* see below)             float               Hydraulic head for each node
                    For i = 1 To Out.Node.n
                        Out.Node.TotHead(i, PeriodIdx) = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                    Next
                Case 35 'Pressure         N (* see below)             float               Hydraulic pressure for each node
                    For i = 1 To Out.Node.n
                        Out.Node.Pressure(i, PeriodIdx) = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                    Next
                Case 36 'QualityNode      N (* see below)             float               Water quality for each node
                    For i = 1 To Out.Node.n
                        Out.Node.Quality(i, PeriodIdx) = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                    Next
                Case 37 'FlowRate         M(* see below)              float               Current flow rate in each link
                    ' LPos runs on from 1 across the pipe, pump and valve loops, so Flow(LPos,
                    ' PeriodIdx) lines up with the link order of the IDs and end nodes read in the
                    ' header.
                    LPos = 0
                    For i = 1 To Out.Link.n - Out.Common.nPumps - Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.Flow(LPos, PeriodIdx) = Value
                    Next
                    'store Pumps [Id]
                    For i = 1 To Out.Common.nPumps
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.Flow(LPos, PeriodIdx) = Value
                    Next
                    'store Valves [Id]
                    For i = 1 To Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.Flow(LPos, PeriodIdx) = Value
                    Next
                Case 38 'Velocity         M (* see below)             float               Current flow velocity in each link
                    LPos = 0
                    For i = 1 To Out.Link.n - Out.Common.nPumps - Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.Velocity(LPos, PeriodIdx) = Value
                    Next
                    'store Pumps [Id]
                    For i = 1 To Out.Common.nPumps
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.Velocity(LPos, PeriodIdx) = Value
                    Next
                    'store Valves [Id]
                    For i = 1 To Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.Velocity(LPos, PeriodIdx) = Value
                    Next
                Case 39 'Headloss         M (* see below)             float               Current headloss in each link
                    LPos = 0
                    For i = 1 To Out.Link.n - Out.Common.nPumps - Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.Headloss(LPos, PeriodIdx) = Value
                    Next
                    'store Pumps [Id]
                    For i = 1 To Out.Common.nPumps
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.Headloss(LPos, PeriodIdx) = Value
                    Next
                    'store Valves [Id]
                    For i = 1 To Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.Headloss(LPos, PeriodIdx) = Value
                    Next
                Case 40 'QualityLink              M (* see below)             float               Current water quality in each link
                    LPos = 0
                    For i = 1 To Out.Link.n - Out.Common.nPumps - Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.Quality(LPos, PeriodIdx) = Value
                    Next
                    'store Pumps [Id]
                    For i = 1 To Out.Common.nPumps
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.Quality(LPos, PeriodIdx) = Value
                    Next
                    'store Valves [Id]
                    For i = 1 To Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.Quality(LPos, PeriodIdx) = Value
                    Next
                Case 41 'Status           M (* see below)             float               Current operating status in each link
                    LPos = 0
                    For i = 1 To Out.Link.n - Out.Common.nPumps - Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.Status(LPos, PeriodIdx) = Value
                    Next
                    'store Pumps [Id]
                    For i = 1 To Out.Common.nPumps
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.Status(LPos, PeriodIdx) = Value
                    Next
                    'store Valves [Id]
                    For i = 1 To Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.Status(LPos, PeriodIdx) = Value
                    Next
                Case 42 'Setting          M (* see below)             float               Current setting in each link
                    LPos = 0
                    For i = 1 To Out.Link.n - Out.Common.nPumps - Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                    Next
                    'store Pumps [Id]
                    For i = 1 To Out.Common.nPumps
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                    Next
                    'store Valves [Id]
                    For i = 1 To Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                    Next

                Case 43 'ReactionRate     M (* see below)             float               Current reaction rate in each link
                    LPos = 0
                    For i = 1 To Out.Link.n - Out.Common.nPumps - Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.ReacRate(LPos, PeriodIdx) = Value
                    Next
                    'store Pumps [Id]
                    For i = 1 To Out.Common.nPumps
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.ReacRate(LPos, PeriodIdx) = Value
                    Next
                    'store Valves [Id]
                    For i = 1 To Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.ReacRate(LPos, PeriodIdx) = Value
                    Next
                Case 44 'FrictionFactor   M (* see below)             float               Current friction factor in each link
                    LPos = 0
                    For i = 1 To Out.Link.n - Out.Common.nPumps - Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.FrictFac(LPos, PeriodIdx) = Value
                    Next
                    'store Pumps [Id]
                    For i = 1 To Out.Common.nPumps
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.FrictFac(LPos, PeriodIdx) = Value
                    Next
                    'store Valves [Id]
                    For i = 1 To Out.Common.nValves
                        Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                        LPos = LPos + 1
                        Out.Link.FrictFac(LPos, PeriodIdx) = Value
                    Next
            End Select
            StepNo = StepNo + 1
        Loop Until StepNo > 44
        StartPos = CurPos
        'net flow to the node
        For i = 1 To Out.Common.nTanks
            ' A link adds its flow when it ends at the tank (Node2) and subtracts it when it
            ' starts there (Node1); all other links add nothing. Example: flow 5 on J1→T and flow
            ' 3 on T→J2 give a net inflow of 5 - 3 = 2, stored at NetInflow(T, period). Only rows
            ' of tank nodes are filled; other nodes keep 0.
            Net = 0
            'get Tank Node
            tnk = Out.Common.TankIdx(i)
            'Ciclo su Links
            For LPos = 1 To Out.Common.nLinks
                'consider Nodes in Link
                sn1 = Out.Link.Node1(LPos)
                sn2 = Out.Link.Node2(LPos)
                'consider Flow in Link
                Flw = Out.Link.Flow(LPos, PeriodIdx)
                'saved Flow in Node
                If tnk = sn2 Then
                    Flw = Flw
                ElseIf tnk = sn1 Then
                    Flw = -Flw
                Else
                    Flw = 0
                End If
                'sum up total Net Inflow to Tank
                Net += Flw
            Next
            'store Net Inflow to Tank
            Out.Node.NetInflow(tnk, PeriodIdx) = Net
        Next

    End Sub

    ''' <summary>
    ''' Reads the closing block of seven four-byte fields: reaction averages, source inflow, period
    ''' count, warning flag and closing magic number. A period count that differs from the one
    ''' OUT_Load took from the file tail only sounds ErrBeep. A closing magic number that differs
    ''' from nMagic does the same, and the caller learns the outcome from nMagic2.
    ''' </summary>
    Public Sub ReadEpilogSection(ByVal bytes() As Byte, ByRef StartPos As Integer, ByVal nMagic As Integer, ByRef nMagic2 As Integer)
        Dim StepNo As Integer               'Step
        Dim i As Integer
        Dim ID As String
        Dim nPeriods As Integer
        Dim Value As Single
        Dim CurPos As Integer
        'Table of records
        'Bytes Field Name      Type        Meaning
        '____________________________________________________
        '   45  AvgBulkRateX(Pi)      float               Average reaction rate in bulk flow (mass/L/day)
        '   46  AvgWallRateX(Pi)    float               Average reaction rate at pipe wall (mass/L/day)
        '   47  AvgTankRateX(Pi)    float               Avg. reaction rate in tanks (mass/L/day)
        '   48  SourceInflowX(Pi)   float               Avg. source flow rate (mass/L/day)
        '   49  Nperiods             int                 number of reporting periods
        '   50  Warning             int                 warning flag
        '   51  Magic_1             int                 magic number

        ID = ""
        ' nMagic2 stays 0 unless the magic number is actually read, so OUT_Load reports failure
        ' when the read is skipped, unless nMagic itself is 0.
        nMagic2 = 0
        CurPos = StartPos
        StepNo = 45
        Do
            ID = ""
            i = 0
            Value = 0
            Select Case StepNo
                Case 45       '   45  AvgBulkRateX(Pi)      float               Average reaction rate in bulk flow (mass/L/day)
                    Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                Case 46       '   46  AvgWallRateX(Pi)    float               Average reaction rate at pipe wall (mass/L/day)
                    Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                Case 47       '   47  AvgTankRateX(Pi)    float               Avg. reaction rate in tanks (mass/L/day)
                    Value = ByteSToSingle(bytes, CurPos) : CurPos = CurPos + 4
                Case 48       '   48  SourceInflowX(Pi)   float               Avg. source flow rate (mass/L/day)
                    CurPos = CurPos + 4
                    Value = ByteSToSingle(bytes, CurPos)
                Case 49       '   49  Nperiods             int                 number of reporting periods
                    nPeriods = BytesToInt32(bytes, CurPos)
                    ' This compares with the value OUT_Load read from the tail; when every earlier
                    ' offset is right, both come from the same four bytes.
                    If Not nPeriods = Out.Common.nPeriods Then
                        ErrBeep()
                    End If
                    CurPos = CurPos + 4
                Case 50       '   50  Warning             int                 warning flag
                    i = BytesToInt32(bytes, CurPos) : CurPos = CurPos + 4
                Case 51       '   51  Magic_1             int                 magic number
                    ' The magic number is read only when CurPos is exactly four bytes from the
                    ' end. UBound is Length - 1, so for a 5000-byte file CurPos must be 4996. Any
                    ' drift in the earlier offsets therefore leaves nMagic2 at 0.
                    If CurPos = UBound(bytes) - 3 Then
                        nMagic2 = BytesToInt32(bytes, CurPos) : CurPos = CurPos + 4
                        If Not nMagic2 = nMagic Then
                            ErrBeep()
                        End If
                    End If
            End Select
            StepNo = StepNo + 1
        Loop Until StepNo > 51

        StartPos = CurPos

    End Sub

    ''' <summary>
    ''' Sizes every node array 0..nNodes, with the period arrays 0..nPeriods in the second
    ''' dimension, so indices 1..n and 1..nPeriods are used and element 0 stays spare. ReDim without
    ''' Preserve clears earlier values. Out.Node.n is set last, so loops after this use the new
    ''' size.
    ''' </summary>
    Public Sub RedimNodes()
        Dim i1 As Integer
        Dim i2 As Integer
        Dim n1 As Integer
        i1 = Out.Common.nNodes
        i2 = Out.Common.nPeriods
        ReDim Out.Node.ID(0 To i1)
        ReDim Out.Node.Tp(0 To i1)
        ReDim Out.Node.Elevation(0 To i1)
        ReDim Out.Node.ActDemand(0 To i1, 0 To i2)
        ReDim Out.Node.TotHead(0 To i1, 0 To i2)
        ReDim Out.Node.NetInflow(0 To i1, 0 To i2)
        ReDim Out.Node.Pressure(0 To i1, 0 To i2)
        ReDim Out.Node.Quality(0 To i1, 0 To i2)
        Out.Node.n = Out.Common.nNodes

    End Sub

    ''' <summary>
    ''' Gives the link arrays the same sizing, 0..nLinks and 0..nPeriods, discards existing link
    ''' data and copies nLinks into Out.Link.n for the reader loops.
    ''' </summary>
    Public Sub RedimLinks()
        Dim i1 As Integer
        Dim i2 As Integer
        Dim n1 As Integer
        i1 = Out.Common.nLinks
        i2 = Out.Common.nPeriods
        ReDim Out.Link.ID(0 To i1)
        ReDim Out.Link.Tp(0 To i1)
        ReDim Out.Link.Node1(0 To i1)
        ReDim Out.Link.Node2(0 To i1)
        ReDim Out.Link.Flow(0 To i1, 0 To i2)
        ReDim Out.Link.Velocity(0 To i1, 0 To i2)
        ReDim Out.Link.Headloss(0 To i1, 0 To i2)
        ReDim Out.Link.FrictFac(0 To i1, 0 To i2)
        ReDim Out.Link.ReacRate(0 To i1, 0 To i2)
        ReDim Out.Link.Quality(0 To i1, 0 To i2)
        ReDim Out.Link.Status(0 To i1, 0 To i2)    '         float         Current operating status in each link
        Out.Link.n = Out.Common.nLinks

    End Sub

    ''' <summary>
    ''' Sizes the per-pump result arrays 0..nPumps, so ReadPumpSection can use 1-based PumpIdx
    ''' values, and copies the count into PumpCount.
    ''' </summary>
    Public Sub RedimPumps()
        Dim i1 As Integer
        Dim i2 As Integer
        Dim n1 As Integer
        i1 = Out.Common.nPumps
        ReDim Out.Common.PumpIdx(0 To i1)
        ReDim Out.Common.PumpUtil(0 To i1)
        ReDim Out.Common.PumpEffic(0 To i1)
        ReDim Out.Common.PumpKWattsPrMill(0 To i1)
        ReDim Out.Common.PumpKWatts(0 To i1)
        ReDim Out.Common.PumpPeakKWatts(0 To i1)
        ReDim Out.Common.PumpCostPerDay(0 To i1)
        ReDim Out.Common.PumpPeakEnergy(0 To i1)
        Out.Common.PumpCount = Out.Common.nPumps

    End Sub

    ''' <summary>
    ''' Converts each node's drawing-box centre into coordinates for a ScreenHeight-sized frame. One
    ''' scale is used for both axes, the smaller of the two that fit ZM's LimX and LimY spans into
    ''' 80% of ScreenHeight. x is measured from the middle of the X span. y is reversed, starting at
    ''' 0.8·ScreenHeight for LimY1. Example: X 0..2000, Y 0..1000, ScreenHeight 10000 give scales 4
    ''' and 8, so 4; centre (1500, 250) maps to (2000, 7000).
    ''' </summary>
    Public Sub RecalcNodeCoords(ByRef xCoord() As Double, ByRef yCoord() As Double, Optional ScreenHeight As Integer = 10000)
        Dim nodSrc As Integer
        Dim nodTrg As Integer
        Dim ktr As Integer
        Dim x1 As Double
        Dim x2 As Double
        Dim y1 As Double
        Dim y2 As Double
        Dim mpx As Double
        Dim mpy As Double
        Dim ctx As Double
        Dim cty As Double
        Dim ptx As Double
        Dim pty As Double
        Dim rtx As Double
        Dim rty As Double

        ' The arrays run 0..Node.n so that node index k lands in element k; element 0 is not used.
        ReDim xCoord(BDT.Node.n)
        ReDim yCoord(BDT.Node.n)

        x1 = ScreenHeight * 0.8 / (ZM.LimX2 - ZM.LimX1)
        y1 = ScreenHeight * 0.8 / (ZM.LimY2 - ZM.LimY1)
        mpx = GetMinDbl(x1, y1)
        ctx = ZM.LimX1 + (ZM.LimX2 - ZM.LimX1) / 2
        cty = ZM.LimY1

        For ktr = 1 To BDT.Node.n
            nodTrg = ktr
            rtx = (GUI.X2N(nodTrg) - GUI.X1N(nodTrg)) / 2 + GUI.X1N(nodTrg)
            rty = (GUI.Y2N(nodTrg) - GUI.Y1N(nodTrg)) / 2 + GUI.Y1N(nodTrg)
            ptx = mpx * (rtx - ctx)
            pty = 0.8 * ScreenHeight - mpx * (rty - cty)
            xCoord(nodTrg) = ptx
            yCoord(nodTrg) = pty
        Next ktr

    End Sub

    ''' <summary>
    ''' Returns the bend points of one hydraulic stream's polyline in the same frame as
    ''' RecalcNodeCoords, taking GUI points 2 to PPL and storing them from index 1. Non-hydraulic
    ''' streams, and polylines with a single point, give arrays holding only element 0, and the
    ''' [VERTICES] loop then writes nothing for that stream.
    ''' </summary>
    Public Sub RecalcLinkVertices(ByVal StrmPos As Integer, ByRef xCoord() As Double, ByRef yCoord() As Double, Optional ScreenHeight As Integer = 10000)
        Dim i As Integer
        Dim ktr As Integer
        Dim x1 As Double
        Dim x2 As Double
        Dim y1 As Double
        Dim y2 As Double
        Dim mpx As Double
        Dim mpy As Double
        Dim ctx As Double
        Dim cty As Double
        Dim ptx As Double
        Dim pty As Double
        Dim rtx As Double
        Dim rty As Double

        ReDim xCoord(0)
        ReDim yCoord(0)
        If BDT.HyS(StrmPos) = 0 Then Exit Sub

        x1 = ScreenHeight * 0.8 / (ZM.LimX2 - ZM.LimX1)
        y1 = ScreenHeight * 0.8 / (ZM.LimY2 - ZM.LimY1)
        mpx = GetMinDbl(x1, y1)
        ctx = ZM.LimX1 + (ZM.LimX2 - ZM.LimX1) / 2
        cty = ZM.LimY1

        i = 0
        For ktr = 1 To GUI.PPL(StrmPos) - 1
            rtx = GUI.X1F(StrmPos, ktr + 1)
            rty = GUI.Y1F(StrmPos, ktr + 1)
            i = i + 1
            ReDim Preserve xCoord(0 To i)
            ReDim Preserve yCoord(0 To i)
            ptx = mpx * (rtx - ctx)
            pty = 0.8 * ScreenHeight - mpx * (rty - cty)
            xCoord(i) = ptx
            yCoord(i) = pty
        Next
    End Sub

    ''' <summary>
    ''' Places each comment's anchor point (X1D, Y1D) in the same frame as RecalcNodeCoords, without
    ''' centring on a box, for the [LABELS] rows. The arrays are indexed 1..Com.n.
    ''' </summary>
    Public Sub RecalcLabelCoords(ByRef xCoord() As Double, ByRef yCoord() As Double, Optional ScreenHeight As Integer = 10000)
        Dim cmtPos As Integer
        Dim ktr As Integer
        Dim x1 As Double
        Dim x2 As Double
        Dim y1 As Double
        Dim y2 As Double
        Dim mpx As Double
        Dim mpy As Double
        Dim ctx As Double
        Dim cty As Double
        Dim ptx As Double
        Dim pty As Double
        Dim rtx As Double
        Dim rty As Double
        Dim Low As Integer
        Dim Upp As Integer
        ReDim xCoord(BDT.Com.n)
        ReDim yCoord(BDT.Com.n)

        x1 = ScreenHeight * 0.8 / (ZM.LimX2 - ZM.LimX1)
        y1 = ScreenHeight * 0.8 / (ZM.LimY2 - ZM.LimY1)
        mpx = GetMinDbl(x1, y1)
        ctx = ZM.LimX1 + (ZM.LimX2 - ZM.LimX1) / 2
        cty = ZM.LimY1

        For ktr = 1 To BDT.Com.n
            cmtPos = ktr
            rtx = GUI.X1D(cmtPos)
            rty = GUI.Y1D(cmtPos)
            ptx = mpx * (rtx - ctx)
            pty = 0.8 * ScreenHeight - mpx * (rty - cty)
            xCoord(ktr) = ptx
            yCoord(ktr) = pty
        Next
    End Sub

    ''' <summary>
    ''' Fills one EPA section, chosen by its header key, from the BDT model. ParamArray arguments
    ''' are used only by [CURVES], where vntPar(0) is the curve type and vntPar(1) the element ID.
    ''' The tank and pump handlers call the [CURVES] case right after appending their own row,
    ''' because that case reads the last row of [TANKS] or [PUMPS] to find the element. A [CURVES]
    ''' call returns False for an unusable pump curve or a tank without strap table; the handlers
    ''' ignore that result.
    ''' </summary>
    Public Function INP_CreateKey(ByVal EpaKey As String, ByVal ParamArray vntPar() As Object) As Boolean
        Dim Done As Boolean
        Dim EpaPos As Integer
        Dim iRow As Integer
        Dim iArr As Integer
        Dim lArr As Integer
        Dim PpLPos As Integer
        Dim StrmPos As Integer
        Dim ac As Double
        Dim MinLevel As Double
        Dim MaxLevel As Double
        Dim MinVolume As Double
        Dim Dia As Double
        Dim IdxVar As Integer
        Dim IdxSta As Integer
        Dim Varb As String
        Dim Pump As String
        Dim Tank As String
        Dim Node As String
        Dim RowDes As String
        Dim RowArr() As String
        Dim ElsArr() As String
        Dim StrpTable As Double(,)
        Dim CurveDesc As String
        Dim CurveNam As String
        Dim CurveArr() As Object
        Dim CurvePos As Integer
        Dim CurvesPos As Integer
        Dim Pstn As Integer
        Dim LenMtr As Double
        Dim Dia1 As Double
        Dim Dia2 As Double
        Dim QppLpm As Double
        Dim HppM1 As Double
        Dim HppM2 As Double
        Dim HpM As Double
        Dim GalppMin1 As Double
        Dim QppMc1 As Double
        Dim GalppMin2 As Double
        Dim QppMc2 As Double
        Dim EfficPp As Double
        Dim PpMax1 As Double
        Dim PpMax2 As Double
        Dim PpMc As Double
        Dim MFppMc As Double
        Dim MFppMax1 As Double
        Dim MFppMax2 As Double
        Dim MFppMax3 As Double
        Dim CvsArr() As String
        Dim iCol As Integer
        Dim UnitX As String
        Dim UnitY As String
        Dim SrcPos As Integer
        Dim NodPos As Integer
        Dim s As Integer
        Dim DeadLevel As Boolean
        Dim PpLHyd As Double
        Dim Demand As Double
        Dim EpsMtr As Double
        Dim PpLCnt As Integer
        Dim TankCvsPos As Integer
        Dim PpLCvsPos As Integer
        Dim IdxCrv As Integer
        Dim alfa0 As Double
        Dim alfa1 As Double
        Dim alfa2 As Double
        Dim alfa3 As Double


        Dim RowQty As Integer           'Rows number
        Dim ColQty As Integer           'Columns number

        Done = False

        'search key in EPA.Data() []
        EpaPos = GetEpaPos(EpaKey)
        ' An unknown key exits here with the function's default result of False.
        If EpaPos < 0 Then Exit Function

        'retrieve Type of Columns in Row
        RowDes = GetEpaRowDesc(EpaKey, ColQty)

        ' ColQty from GetEpaRowDesc is the top index for each ElsArr. Element 0 is never filled,
        ' and in node, pipe, pump and tank rows column 1 carries the ID that the [CURVES] case
        ' reads back as RowArr(1).
        Select Case EpaKey
            Case G_EPA_TITLE
                'Title/Notes ==================================================================================================
                ''[TITLE]
                '';Notes and Comments
                ReDim EPA.Data(EpaPos).Rows(0)
                EPA.Data(EpaPos).nRows = 1
                ' The title is the project's base name, the same WRK.JustName that StartEpanet
                ' uses for the file names.
                EPA.Data(EpaPos).Rows(0) = WRK.JustName

            Case G_EPA_JUNCTIONS
                'Junctions ==================================================================================================
                Dim DmdCat As String
                ' Every hydraulic node that is not a storage tank becomes a junction. Its
                ' elevation is HyH converted to feet and the pattern stays empty. The demand
                ' defaults to 0 and is replaced by GetDemandFlow's value only when that function
                ' found external streams.
                DmdCat = ""
                ReDim EPA.Data(EpaPos).Rows(0)
                EPA.Data(EpaPos).nRows = 0
                s = 0
                For SrcPos = 1 To BDT.Node.n
                    NodPos = SrcPos
                    ' IsHydraulicTank gets the literal False for DeadLevel because the dead-level
                    ' result is not needed here: both dead-level and ordinary tanks are left out
                    ' of [JUNCTIONS].
                    If Not IsHydraulicTank(NodPos, False) Then
                        'node of hyd type Is Not a tank
                        If BDT.Node.HyN(SrcPos) = 1 Then
                            ReDim ElsArr(ColQty)
                            'Recalc Elev
                            PpLHyd = RecalcL(BDT.U.Leng, "FT", BDT.Node.HyH(SrcPos))
                            ElsArr(1) = BDT.Node.ID(SrcPos)
                            ElsArr(2) = Str(PpLHyd).Trim
                            ElsArr(3) = "0"
                            ElsArr(4) = ""
                            'Demand Category
                            ElsArr(5) = ";"
                            '-----------------------------------------------------------
                            Demand = GetDemandFlow(SrcPos, DmdCat)
                            '-----------------------------------------------------------
                            If Not DmdCat = vbNullString Then ElsArr(3) = Trim(Str(Demand))

                            '                                   ID(1)   Elevation(2)    Demand(3)       Pattern(4)    vbTab
                            ';ID                              Elev                            Demand         Pattern         
                            '[JUNCTIONS]
                            RowDes = JoinStrings3(vbTab, ElsArr)
                            ' s counts the rows written; Rows grows by one with Preserve each
                            ' time, and nRows is kept equal to s.
                            s = s + 1
                            ReDim Preserve EPA.Data(EpaPos).Rows(0 To s - 1)
                            EPA.Data(EpaPos).Rows(s - 1) = RowDes
                            EPA.Data(EpaPos).nRows = s
                        End If
                    End If
                Next SrcPos
            Case G_EPA_RESERVOIRS
                'Reservoirs ===================================================================================================
                ''[RESERVOIRS]    ;ID              Head        Pattern
                ReDim EPA.Data(EpaPos).Rows(0)
                EPA.Data(EpaPos).nRows = 0
                ' Only tanks with a dead level become reservoirs. Their converted elevation is the
                ' fixed head and the pattern is empty; the same nodes also get a [QUALITY] row.
                s = 0
                For SrcPos = 1 To BDT.Node.n
                    If IsHydraulicTank(SrcPos, DeadLevel) Then
                        'node of hyd tank, dead level
                        If DeadLevel Then
                            ReDim ElsArr(ColQty)
                            'Recalc Elev
                            PpLHyd = RecalcL(BDT.U.Leng, "FT", BDT.Node.HyH(SrcPos))
                            ElsArr(1) = BDT.Node.ID(SrcPos)
                            ElsArr(2) = Str(PpLHyd).Trim
                            ElsArr(3) = ""
                            ElsArr(4) = ";"

                            RowDes = JoinStrings3(vbTab, ElsArr)
                            s = s + 1
                            ReDim Preserve EPA.Data(EpaPos).Rows(0 To s - 1)
                            EPA.Data(EpaPos).Rows(s - 1) = RowDes
                            EPA.Data(EpaPos).nRows = s
                        End If
                    End If
                Next SrcPos

            Case G_EPA_TANKS
                'Tanks ========================================================================================================
                ''[TANKS]         ;ID             Elevation  InitLevel   MinLevel   MaxLevel   Diameter   MinVol   VolCurve
                ''search Curves []
                CurvesPos = GetEpaPos(G_EPA_CURVES)
                ' Tanks without a dead level get a row of placeholder values: levels and minimum
                ' volume 0, diameter 1, no curve. The nested VOLUME call then replaces the levels,
                ' diameter, minimum volume and curve name from the tank's strap table. If the tank
                ' has no strap table, the placeholders stay.
                ClearTanks(EpaPos, CurvesPos)
                'add Element
                For SrcPos = 1 To BDT.Node.n
                    If IsHydraulicTank(SrcPos, DeadLevel) Then
                        'node of hyd tank, not dead
                        If Not DeadLevel Then
                            'existing storage Strm
                            Tank = BDT.Node.ID(SrcPos)
                            ReDim ElsArr(ColQty)
                            'Recalc Elev
                            PpLHyd = RecalcL(BDT.U.Leng, "FT", BDT.Node.HyH(SrcPos))
                            ElsArr(1) = BDT.Node.ID(SrcPos)
                            ElsArr(2) = Str(PpLHyd).Trim        'Elev
                            ElsArr(3) = "0"                     'initLevel
                            ElsArr(4) = "0"                     'MinLevel
                            ElsArr(5) = "0"                     'MaxLevel
                            ElsArr(6) = "1"                     'Diameter
                            ElsArr(7) = "0"                     'MinVol
                            ElsArr(8) = ""                      'VolCurve
                            ElsArr(9) = ";"


                            '[TANKS]          ;ID             Elevation  InitLevel   MinLevel   MaxLevel   Diameter   MinVol   VolCurve
                            RowDes = JoinStrings3(vbTab, ElsArr)
                            EPA.Data(EpaPos).nRows = EPA.Data(EpaPos).nRows + 1
                            iRow = EPA.Data(EpaPos).nRows


                            '[CURVES]        ;ID              X-Value         Y-Value
                            '        ;VOLUME: Curve for Tank      1
                            '              1           8       8.523941
                            '              1      9.183203       9.08734
                            '              1      9.842466        9.6617
                            '              1      10.50173      10.24149
                            ReDim Preserve EPA.Data(EpaPos).Rows(0 To iRow - 1)
                            EPA.Data(EpaPos).Rows(iRow - 1) = RowDes

                            'add element on Curves
                            CurveNam = "VOLUME"
                            ' The VOLUME case finds this tank through the row just stored at index
                            ' nRows - 1, so nothing may be appended to [TANKS] between the row and
                            ' this call.
                            Done = INP_CreateKey(G_EPA_CURVES, CurveNam, Tank)
                        End If
                    End If
                Next SrcPos
            Case G_EPA_PIPES
                'Pipes ========================================================================================================
                '[PIPES]         ;ID              Node1           Node2           Length      Diameter    Roughness   MinorLoss   Status
                ReDim EPA.Data(EpaPos).Rows(0)
                EPA.Data(EpaPos).nRows = 0
                s = 0
                ' Only hydraulic streams without pumps become pipes. Pump streams go to [PUMPS],
                ' and non-hydraulic streams appear only as junction demands.
                For SrcPos = 1 To BDT.Strm.n
                    'only Hydraulic Pipes
                    If BDT.HyS(SrcPos) = 1 And BDT.NPump(SrcPos) = 0 Then
                        '-----------                                    ID(1)       SN1(2)      SN2(3)      Length(4)   Diameter(5) Roughness(6) MinorLoss(7)  Status(8)
                        ReDim ElsArr(ColQty)
                        ' Length is converted to feet, diameter to feet and then times 12 for
                        ' inches, and roughness to feet and then times 1000 for thousandths of a
                        ' foot. These match the GPM and D-W settings written to [OPTIONS].
                        ' Example: a 0.5 ft diameter is written as 6, and a roughness of 0.00015
                        ' ft as 0.15.
                        LenMtr = RecalcL(BDT.U.Leng, "FT", BDT.LPipe(SrcPos))
                        Dia = RecalcL(BDT.U.Leng, "FT", BDT.DPipe(SrcPos)) * 12
                        If BDT.Solved Then
                            ' Roughness comes from the Eps entry indexed by EpsPipe for this
                            ' stream: the solved value when BDT is solved, the input value
                            ' otherwise.
                            EpsMtr = RecalcL(BDT.U.Leng, "FT", BDT.Eps.OutV(BDT.EpsPipe(SrcPos))) * 1000
                        Else
                            EpsMtr = RecalcL(BDT.U.Leng, "FT", BDT.Eps.InV(BDT.EpsPipe(SrcPos))) * 1000
                        End If

                        ElsArr(1) = BDT.Strm.ID(SrcPos)
                        ElsArr(2) = BDT.Node.ID(BDT.SN1(SrcPos))
                        ElsArr(3) = BDT.Node.ID(BDT.SN2(SrcPos))
                        ElsArr(4) = Trim(Str(LenMtr))
                        ElsArr(5) = Trim(Str(Dia))
                        ElsArr(6) = Trim(Str(EpsMtr))
                        ElsArr(7) = "0"
                        ElsArr(8) = "OPEN"
                        ElsArr(9) = ";"
                        ' A pipe whose stream has type ValTP.f with a zero input value is written
                        ' as CLOSED, the same test IsHydraulicTank applies for a dead level.
                        If BDT.Strm.Tp(SrcPos) = ValTP.f And IsEQZero(BDT.Strm.InV(SrcPos)) Then
                            ElsArr(8) = "CLOSED"
                        End If
                        '[PIPES]         ;ID              Node1           Node2           Length          Diameter        Roughness       MinorLoss        Status
                        RowDes = JoinStrings3(vbTab, ElsArr)
                        EPA.Data(EpaPos).nRows = EPA.Data(EpaPos).nRows + 1
                        iRow = EPA.Data(EpaPos).nRows
                        ReDim Preserve EPA.Data(EpaPos).Rows(0 To iRow - 1)
                        EPA.Data(EpaPos).Rows(iRow - 1) = RowDes
                    End If
                Next SrcPos
            Case G_EPA_PUMPS
                'Pumps ========================================================================================================
                ''[PUMPS]         ;ID              Node1           Node2           Parameters
                ''search Curves []
                CurvesPos = GetEpaPos(G_EPA_CURVES)
                ' ClearPumps first drops old pump rows and their PUMP and EFFICIENCY curve blocks.
                ' When there are no pumps, the section stays as ClearPumps left it, and the call
                ' still returns True.
                ClearPumps(EpaPos, CurvesPos)
                'add element
                PpLCnt = GetPumpsCount()
                If PpLCnt = 0 Then
                    INP_CreateKey = True
                    Exit Function
                End If
                '0 based
                ReDim EPA.Data(EpaPos).Rows(0 To PpLCnt - 1)
                EPA.Data(EpaPos).nRows = 0
                For SrcPos = 1 To BDT.Strm.n
                    ' HasStreamPump applies the same test as GetPumpsCount and overwrites PpLCnt
                    ' with this stream's parallel-pump count, which is not needed once the rows
                    ' are preallocated.
                    If HasStreamPump(SrcPos, PpLCnt) Then
                        'add element
                        EPA.Data(EpaPos).nRows = EPA.Data(EpaPos).nRows + 1
                        iRow = EPA.Data(EpaPos).nRows
                        Pump = BDT.Strm.ID(SrcPos)
                        '-----------                                ID(1)               SN1(2)          SN2(3)          Parameters(4)
                        ReDim ElsArr(ColQty)
                        ElsArr(1) = BDT.Strm.ID(SrcPos)
                        ElsArr(2) = BDT.Node.ID(BDT.SN1(SrcPos))
                        ElsArr(3) = BDT.Node.ID(BDT.SN2(SrcPos))
                        ElsArr(5) = ";"
                        'Parameters
                        CurveNam = "HEAD"
                        ' The parameter column names a head curve by the pump's ID, e.g. "HEAD
                        ' P-1". The nested HEAD call writes that curve's points under the same ID.
                        ElsArr(4) = CurveNam & " " & Pump
                        '[PUMPS]         ;ID              Node1           Node2           Parameters
                        RowDes = JoinStrings3(vbTab, ElsArr)
                        ReDim Preserve EPA.Data(EpaPos).Rows(0 To iRow - 1)
                        EPA.Data(EpaPos).Rows(iRow - 1) = RowDes
                        'add element on Curves
                        Done = INP_CreateKey(G_EPA_CURVES, CurveNam, Pump)
                        CurveNam = "POWER"
                    End If
                Next SrcPos

            Case G_EPA_VALVES
                'Valves ========================================================================================================
                '[VALVES]        ;ID              Node1           Node2           Diameter    Type    Setting     MinorLoss
                ReDim EPA.Data(EpaPos).Rows(0)
                ' [VALVES], [EMITTERS], [PATTERNS], [STATUS], [CONTROLS], [RULES], [DEMANDS],
                ' [SOURCES] and [MIXING] are written empty: one blank element with nRows 0.
                ' INP_Save then emits only their header, any title line and a blank line.
                EPA.Data(EpaPos).nRows = 0
            Case G_EPA_EMITTERS
                'Emitters =================================================================================================
                ReDim EPA.Data(EpaPos).Rows(0)
                EPA.Data(EpaPos).nRows = 0
            ' Called without curve arguments, as INP_Create does when it reaches slot 8, this case
            ' returns True and keeps the rows that the tank and pump handlers added earlier.
            Case G_EPA_CURVES
                'Curves =========================================================================================================
                ''[CURVES]        ;ID              X-Value         Y-Value
                ''        ;VOLUME: Curve for Tank      1
                ''              1           8       8.523941
                ''              1      9.183203       9.08734
                ''              1      9.842466        9.6617
                ''              1      10.50173      10.24149

                ''        ;PUMP: Curve for Pump  208
                ''208              30          58 -0.707351 0 27.53653
                ''208              60      83.42001 -0.887358 0 27.53653
                ''208          1.0599      61.39547          1 13.45243


                ''        ;EFFICIENCY: Curve for Pump             PMP-94CD
                ''[CURVES]        ;ID              X-Value         Y-Value
                ''PMP-94CD              1               1
                ''PMP-94CD      10.50173      10.24149

                If Not IsArray(vntPar) Then
                    INP_CreateKey = True
                    Exit Function
                End If
                If UBound(vntPar) < 0 Then
                    INP_CreateKey = True
                    Exit Function
                End If

                ' The element is found by reading back the last row of [TANKS] for VOLUME, or of
                ' [PUMPS] for the other types, and taking its ID column. GetVarPos turns that ID
                ' into the node ("N") or stream ("MF") index used with BDT below.
                TankCvsPos = GetEpaPos(G_EPA_TANKS)
                PpLCvsPos = GetEpaPos(G_EPA_PUMPS)
                ' Curve type and element ID are upper-cased, so the curve rows carry the ID in
                ' capitals whatever case the pump or tank row uses.
                CurveNam = UCase(CStr(vntPar(0)))
                Node = UCase(CStr(vntPar(1)))
                Select Case CurveNam
                    Case "VOLUME"
                        If EPA.Data(TankCvsPos).nRows = 0 Then
                            INP_CreateKey = True
                            Exit Function
                        End If
                        IdxCrv = EPA.Data(TankCvsPos).nRows - 1
                        LineDemount(EPA.Data(TankCvsPos).Rows(IdxCrv), RowArr, vbTab, "")              'ID;Type;Grad^
                        IdxVar = GetVarPos("N", RowArr(1), "")
                    Case Else
                        If EPA.Data(PpLCvsPos).nRows = 0 Then
                            INP_CreateKey = True
                            Exit Function
                        End If
                        IdxCrv = EPA.Data(PpLCvsPos).nRows - 1
                        LineDemount(EPA.Data(PpLCvsPos).Rows(IdxCrv), RowArr, vbTab, "")               'ID;Type;Grad^
                        IdxVar = GetVarPos("MF", RowArr(1), "")
                End Select

                Select Case CurveNam
                    Case "HEAD"
                        '1           pcurvepos
                        '208         Punto1/Punto2
                        '208              30          58 -0.707351 0 27.53653
                        '208              60      83.42001 -0.887358 0 27.53653
                        '208          124     61.39547          1 13.45243

                        'alfa0 + alfa1 * x + alfa2 * x ^ 2 + alfa3 * x ^ 3 = y

                        RowDes = ";" & "PUMP" & ": " & "Curve for Pump" & " " & BDT.Strm.ID(IdxVar)

                        ' The curve's flow limit is where the head falls to zero. The cubic is
                        ' passed to SolveCubicEquation with its coefficients divided by alfa3; the
                        ' quadratic and linear cases are solved directly. The largest root, or 0
                        ' if every root is negative, becomes MFppMax1. Example: alfa0 = 100, alfa1
                        ' = 0, alfa2 = -0.04, alfa3 = 0 give roots -50 and 50, so the limit is 50.
                        alfa0 = BDT.PPump(IdxVar, 0)
                        alfa1 = BDT.PPump(IdxVar, 1)
                        alfa2 = BDT.PPump(IdxVar, 2)
                        alfa3 = BDT.PPump(IdxVar, 3)

                        PpLCnt = BDT.NPump(IdxVar)

                        If IsNonZero(alfa3) Then
                            SolveCubicEquation(alfa2 / alfa3, alfa1 / alfa3, alfa0 / alfa3, MFppMax1, MFppMax2, MFppMax3)
                            MFppMax1 = GetMaxDbl(MFppMax1, MFppMax2, MFppMax3, 0)
                        ElseIf IsNonZero(alfa2) Then
                            SolveQuadraticEquation(alfa2, alfa1, alfa0, MFppMax1, MFppMax2)
                            MFppMax1 = GetMaxDbl(MFppMax1, MFppMax2, 0)
                        ElseIf IsNonZero(alfa1) Then
                            MFppMax1 = -alfa0 / alfa1
                        Else
                            ' With only a constant term there is no zero crossing, so the call
                            ' beeps and returns False without adding curve rows.
                            ErrBeep()
                            Exit Function
                        End If

                        ' The stream's flow is shared equally by its parallel pumps, so the
                        ' working point per pump is the total divided by NPump: 60 over two pumps
                        ' gives 30.
                        MFppMc = GetVarValue("MF", IdxVar, 0, Not BDT.Solved) / PpLCnt


                        'fill Curve Points: zero, working and maximum flow
                        '----------------------------------------------------------------------------------------------------------
                        CurveArr = New Object() {0, Str(MFppMc), Str(MFppMax1)}
                        ' CvsArr has four slots: the header line and the three curve points.
                        ReDim CvsArr(3)
                        CvsArr(0) = RowDes
                        ReDim ElsArr(ColQty)
                        For iArr = 0 To UBound(CurveArr)
                            MFppMc = Val(CurveArr(iArr))
                            CalcPumpHead(IdxVar, MFppMc, HppM2)
                            ElsArr(1) = Node
                            ElsArr(2) = Trim(Str(RoundAdv(MFppMc, 6)))
                            'Head
                            ElsArr(3) = Trim(Str(RoundAdv(HppM2, 6)))
                            RowDes = JoinStrings3(vbTab, ElsArr)
                            CvsArr(iArr + 1) = RowDes
                        Next iArr
                    Case "POWER"
                        ''        ;EFFICIENCY: Curve for Pump             PMP-94CD
                        ''[CURVES]        ;ID              X-Value         Y-Value
                        ''PMP-94CD              1               1
                        ''PMP-94CD      10.50173      10.24149

                        RowDes = ";" & "EFFICIENCY" & ": " & "Curve for Pump" & " " & BDT.Strm.ID(IdxVar)

                    Case "SPEED"
                    Case "PATTERN"

                    Case "VOLUME"
                        '        ;VOLUME: Curve for Tank   T-3
                        '[CURVES]        ;ID              X-Value         Y-Value
                        '              T-3           8       8.523941
                        '              T-3      9.183203       9.08734
                        '              T-3      9.842466        9.6617
                        '              T-3      10.50173      10.24149
                        RowDes = ";" & "VOLUME" & ": " & "Curve for Tank" & " " & BDT.Node.ID(IdxVar)
                        ' Without a strap table the function returns False here, so no VOLUME rows
                        ' are added and the tank row keeps its placeholder values.
                        If Not IsStrapTable(BDT.Node.ID(IdxVar), MinLevel, MaxLevel, MinVolume, StrpTable) Then Exit Function
                        CurveDesc = GetEpaRowDesc(G_EPA_CURVES, ColQty)
                        ReDim ElsArr(ColQty)

                        'Insert Columns in Strp
                        ReDim CvsArr(1 + UBound(StrpTable, 2))

                        ' Each strap-table column becomes one curve point, level then volume,
                        ' after the header in slot 0, so a table with columns 0..9 gives eleven
                        ' rows.
                        CvsArr(0) = RowDes
                        For iCol = 1 To UBound(CvsArr)
                            ElsArr(1) = Node
                            ElsArr(2) = Trim(Str(RoundAdv(StrpTable(0, iCol - 1), 6)))
                            ElsArr(3) = Trim(Str(RoundAdv(StrpTable(1, iCol - 1), 6)))
                            RowDes = JoinStrings3(vbTab, ElsArr)
                            CvsArr(iCol) = RowDes
                        Next
                        '[CURVES]        ;ID              X-Value         Y-Value
                        Dia = (StrpTable(1, UBound(StrpTable, 2)) - StrpTable(1, 0))
                        ' The volume gained between the first and last strap points, divided by
                        ' the level gained, is the mean cross-section area. The diameter follows
                        ' from area = π·D²/4. Example: 785.4 cubic feet over 10 ft gives 78.54
                        ' square feet and D = √(4·78.54/π) = 10 ft, rounded to three places.
                        Dia /= StrpTable(0, UBound(StrpTable, 2)) - StrpTable(0, 0)

                        '--------------------------------------------------------------------
                        'Dia=((b-a)*4/pigr)^0.5
                        '--------------------------------------------------------------------
                        Dia = RoundAdv(Math.Sqrt(Dia * 4 / 3.14159265358979), 3)
                        ' A result that is not above zero falls back to the placeholder diameter
                        ' 1.
                        If IsLEZero(Dia) Then Dia = 1
                        'update Diameter in Tank
                        IdxCrv = EPA.Data(TankCvsPos).nRows - 1
                        LineDemount(EPA.Data(TankCvsPos).Rows(IdxCrv), RowArr, vbTab, "")      'ID;Type;Grad^
                        ' Column 3, the initial level, is kept. Columns 4 to 8 take the minimum
                        ' and maximum level, the diameter, the minimum volume and, as curve name,
                        ' the tank ID from column 1.
                        RowArr(3) = RowArr(3)
                        RowArr(4) = Trim(Str(MinLevel))
                        RowArr(5) = Trim(Str(MaxLevel))
                        RowArr(6) = Trim(Str(Dia))
                        RowArr(7) = Trim(Str(MinVolume))
                        RowArr(8) = RowArr(1)
                        RowDes = JoinStrings3(vbTab, RowArr)
                        'update Diameter in Tank
                        EPA.Data(TankCvsPos).Rows(IdxCrv) = RowDes

                    Case Else
                End Select

                'fill Curves Row
                For iArr = 0 To UBound(CvsArr)
                    ' Curve rows are appended to whatever [CURVES] already holds, one ReDim
                    ' Preserve per row, so each pump or tank adds its own block after the previous
                    ' ones.
                    EPA.Data(EpaPos).nRows = EPA.Data(EpaPos).nRows + 1
                    iRow = EPA.Data(EpaPos).nRows
                    ReDim Preserve EPA.Data(EpaPos).Rows(0 To iRow - 1)
                    '[CURVES]        ;ID              X-Value         Y-Value
                    EPA.Data(EpaPos).Rows(iRow - 1) = CvsArr(iArr)
                Next iArr

            Case G_EPA_PATTERNS
                'Patterns ==========================================================================================
                ReDim EPA.Data(EpaPos).Rows(0)
                EPA.Data(EpaPos).nRows = 0
            Case G_EPA_ENERGY
                'Energy ===========================================================================================
                '[ENERGY]        Global Efficiency   75
                '[ENERGY]        Global Price            0
                '[ENERGY]        Demand Charge           0
                ReDim EPA.Data(EpaPos).Rows(2)
                ' [ENERGY], [REACTIONS], [OPTIONS], [TIMES], [REPORT] and [BACKDROP] consist of
                ' fixed name-tab-value rows. To add a row, raise the ReDim top index and nRows
                ' together.
                EPA.Data(EpaPos).nRows = 3
                EPA.Data(EpaPos).Rows(0) = "Global Efficiency" & vbTab & "75"
                EPA.Data(EpaPos).Rows(1) = "Global Price" & vbTab & "0"
                EPA.Data(EpaPos).Rows(2) = "Demand Charge" & vbTab & "0"
            Case G_EPA_STATUS
                'Status =========================================================================================
                ReDim EPA.Data(EpaPos).Rows(0)
                EPA.Data(EpaPos).nRows = 0

            Case G_EPA_CONTROLS
                'Controls =========================================================================================
                ReDim EPA.Data(EpaPos).Rows(0)
                EPA.Data(EpaPos).nRows = 0

            Case G_EPA_RULES
                'Rules =========================================================================================
                ReDim EPA.Data(EpaPos).Rows(0)
                EPA.Data(EpaPos).nRows = 0

            Case G_EPA_DEMANDS
                'Demands =========================================================================================
                ReDim EPA.Data(EpaPos).Rows(0)
                EPA.Data(EpaPos).nRows = 0

            Case G_EPA_QUALITY
                'Quality ==================================================================================================
                ReDim EPA.Data(EpaPos).Rows(0)
                EPA.Data(EpaPos).nRows = 0
                'add each Hydraulic Tank of dead level
                s = 0
                ' Dead-level tanks, already written as reservoirs, get an initial quality of 1.
                For SrcPos = 1 To BDT.Node.n
                    If IsHydraulicTank(SrcPos, DeadLevel) Then
                        If DeadLevel Then
                            ReDim ElsArr(ColQty)
                            'Recalc Elev
                            PpLHyd = RecalcL(BDT.U.Leng, "FT", BDT.Node.HyH(SrcPos))
                            ElsArr(1) = BDT.Node.ID(SrcPos)
                            ElsArr(2) = "1"

                            RowDes = JoinStrings3(vbTab, ElsArr)
                            s = s + 1
                            ReDim Preserve EPA.Data(EpaPos).Rows(0 To s - 1)
                            EPA.Data(EpaPos).Rows(s - 1) = RowDes
                            EPA.Data(EpaPos).nRows = s
                        End If
                    End If
                Next SrcPos
            Case G_EPA_REACTIONS
                'Reactions ========================================================================================================
                '[REACTIONS]     ;Type            Pipe/Tank       Coefficient
                '[REACTIONS]     Order Bulk                      1
                '[REACTIONS]     Order Tank                      1
                '[REACTIONS]     Order Wall                      1
                '[REACTIONS]     Global Bulk                     0
                '[REACTIONS]     Global Wall                     -1.0
                '[REACTIONS]     Limiting Potential      0
                '[REACTIONS]     Roughness Correlation           0

                ReDim EPA.Data(EpaPos).Rows(6)
                EPA.Data(EpaPos).nRows = 7
                EPA.Data(EpaPos).Rows(0) = "Order Bulk" & vbTab & "1"
                EPA.Data(EpaPos).Rows(1) = "Order Tank" & vbTab & "1"
                EPA.Data(EpaPos).Rows(2) = "Order Wall" & vbTab & "1"
                EPA.Data(EpaPos).Rows(3) = "Global Bulk" & vbTab & "0"
                EPA.Data(EpaPos).Rows(4) = "Global Wall" & vbTab & "-1.0"
                EPA.Data(EpaPos).Rows(5) = "Limiting Potential" & vbTab & "0"
                EPA.Data(EpaPos).Rows(6) = "Roughness Correlation" & vbTab & "0"

            Case G_EPA_SOURCES
                'Sources ====================================================================================================
                ReDim EPA.Data(EpaPos).Rows(0)
                EPA.Data(EpaPos).nRows = 0

            Case G_EPA_MIXING
                'Mixing ======================================================================================================
                ReDim EPA.Data(EpaPos).Rows(0)
                EPA.Data(EpaPos).nRows = 0

            Case G_EPA_OPTIONS
                'Options *****************************************************************************************************
                ''[OPTIONS]       Units               GPM
                ''[OPTIONS]       Headloss        D-W
                ''[OPTIONS]       Specific Gravity                1
                ''[OPTIONS]       Viscosity               0.0000010518
                ''[OPTIONS]       Trials                  40
                ''[OPTIONS]       Accuracy                0.001
                ''[OPTIONS]       CHECKFREQ               2
                ''[OPTIONS]       MAXCHECK                10
                ''[OPTIONS]       DAMPLIMIT               0
                ''[OPTIONS]       Unbalanced              Continue 10
                ''[OPTIONS]       Pattern         1
                ''[OPTIONS]       Demand Multiplier               1.0
                ''[OPTIONS]       Emitter Exponent                0.5
                ''[OPTIONS]       Quality         Chlorine mg/L
                ''[OPTIONS]       Diffusivity             1
                ''[OPTIONS]       Tolerance               0.01
                Dim mgrAcc As Double
                Dim mucAcc As Double
                Dim mur As Double
                Dim w As Boolean
                Dim mTtp As Double
                Dim mrh As Double
                Dim mrhw As Double
                Dim mgr As Double
                Dim mgrw As Double
                Dim merr As Boolean
                ' Sixteen fixed rows, indices 0 to 15; only specific gravity and viscosity depend
                ' on the model.
                ReDim EPA.Data(EpaPos).Rows(15)
                EPA.Data(EpaPos).nRows = 16

                'save the first Temperature 
                If BDT.Solved Then
                    ' Only the first entry of BDT.T is used, solved or input value by the same
                    ' rule as elsewhere. It is converted to kelvin for the water-property calls.
                    mTtp = BDT.T.OutV(1)
                Else
                    mTtp = BDT.T.InV(1)
                End If
                mTtp = RecalcT(BDT.U.Temp, "K", mTtp)
                'Calc Density of Water at actual Temperature and at 4 C
                '           ID    InpT    InpP      Phase   Res
                mrh = GetDensWater(-3, mTtp, 101325, 0, 0, merr)
                '           ID    InpT    InpP      Phase   Res
                mrhw = GetDensWater(-3, 277.15, 101325, 0, 0, merr)

                'Specific Gravity
                ac = mrh / mrhw
                'Calc Viscosity at actual Temperature, relative to Water at 20 C
                '           ID    InpT    InpP      Phase   Res   Density
                mgr = GetViscWater(-3, mTtp, 101325, 0, 0, mrh, merr)
                '           ID    InpT    InpP      Phase   Res   Density
                mgrw = GetViscWater(-3, 293.15, 101325, 0, 0, mrhw, merr)
                ' The viscosity option is a kinematic ratio: dynamic viscosity over density at the
                ' working temperature, divided by the same quotient for the reference water.
                ' Specific gravity above is the plain ratio of the two densities.
                mucAcc = mgr / mrh / (mgrw / mrhw)                  'Viscosity
                ' Units GPM matches the GAL/MIN flows from GetDemandFlow, and D-W matches the pipe
                ' roughness written in thousandths of a foot.
                EPA.Data(EpaPos).Rows(0) = "Units" & vbTab & "GPM"
                EPA.Data(EpaPos).Rows(1) = "Headloss" & vbTab & "D-W"
                EPA.Data(EpaPos).Rows(2) = "Specific Gravity" & vbTab & Trim(Str(RoundAdv(ac, 6)))
                EPA.Data(EpaPos).Rows(3) = "Viscosity" & vbTab & Trim(Str(RoundAdv(mucAcc, 6)))
                EPA.Data(EpaPos).Rows(4) = "Trials" & vbTab & "40"
                EPA.Data(EpaPos).Rows(5) = "Accuracy" & vbTab & "0.001"
                EPA.Data(EpaPos).Rows(6) = "CHECKFREQ" & vbTab & "2"
                EPA.Data(EpaPos).Rows(7) = "MAXCHECK" & vbTab & "10"
                EPA.Data(EpaPos).Rows(8) = "DAMPLIMIT" & vbTab & "0"
                EPA.Data(EpaPos).Rows(9) = "Unbalanced" & vbTab & "Continue 10"
                EPA.Data(EpaPos).Rows(10) = "Pattern" & vbTab & "1"
                EPA.Data(EpaPos).Rows(11) = "Demand Multiplier" & vbTab & "1.0"
                EPA.Data(EpaPos).Rows(12) = "Emitter Exponent" & vbTab & "0.5"
                EPA.Data(EpaPos).Rows(13) = "Quality" & vbTab & "Chlorine mg/L"
                EPA.Data(EpaPos).Rows(14) = "Diffusivity" & vbTab & "1"
                EPA.Data(EpaPos).Rows(15) = "Tolerance" & vbTab & "0.01"

            Case G_EPA_TIMES
                'Times ========================================================================================================
                ''[TIMES]         DURATION 24 HOURS                  24
                ''[TIMES]         HYDRAULIC TIMESTEP               1:00
                ''[TIMES]         QUALITY TIMESTEP                0:05
                ''[TIMES]         PATTERN TIMESTEP                   6
                ''[TIMES]         PATTERN START                   0:00
                ''[TIMES]         REPORT TIMESTEP                 1:00
                ''[TIMES]         REPORT START                    0:00
                ''[TIMES]         START CLOCKTIME                12 am
                ''[TIMES]         STATISTIC    None (Default)     None 

                ReDim EPA.Data(EpaPos).Rows(8)
                EPA.Data(EpaPos).nRows = 9
                ' The number of reporting periods is not taken from these rows; OUT_Load reads it
                ' from the results file itself.
                EPA.Data(EpaPos).Rows(0) = "Duration" & vbTab & "1"
                EPA.Data(EpaPos).Rows(1) = "Hydraulic Timestep" & vbTab & "1:00"
                EPA.Data(EpaPos).Rows(2) = "Quality Timestep" & vbTab & "0:05"
                EPA.Data(EpaPos).Rows(3) = "Pattern Timestep" & vbTab & "6"
                EPA.Data(EpaPos).Rows(4) = "Pattern Start" & vbTab & "0:00"
                EPA.Data(EpaPos).Rows(5) = "Report Timestep" & vbTab & "1:00"
                EPA.Data(EpaPos).Rows(6) = "Report Start" & vbTab & "0:00"
                EPA.Data(EpaPos).Rows(7) = "Start ClockTime" & vbTab & "12 am"
                EPA.Data(EpaPos).Rows(8) = "Statistic" & vbTab & "None"

            Case G_EPA_REPORT
                'Report =========================================================================================================
                ''[REPORT]        Data To Be Displayed            All (Default)           Default 
                ''[REPORT]        Parameters To Be Displayed              Select          All     None (Default)
                ''[REPORT]        INP Listing             No (default)
                ''[REPORT]        Status          No
                ''[REPORT]        Summary         Yes (default)
                ''[REPORT]        Page Size               Select  0       (0=No Pagination)
                ''[REPORT]        Energy          No
                ''[REPORT]        Nodes           All     None (Default)  Select
                ''[REPORT]        Flow            Yes (default)
                ''[REPORT]        Velocity PRECISION              4 (0 to 9)
                ''[REPORT]        Links           All (Default)           Select  None Select
                ReDim EPA.Data(EpaPos).Rows(7)
                EPA.Data(EpaPos).nRows = 8

                EPA.Data(EpaPos).Rows(0) = "Status" & vbTab & "No"
                EPA.Data(EpaPos).Rows(1) = "Summary" & vbTab & "Yes"
                EPA.Data(EpaPos).Rows(2) = "Page" & vbTab & "0"
                EPA.Data(EpaPos).Rows(3) = "Energy" & vbTab & "Yes"
                EPA.Data(EpaPos).Rows(4) = "Nodes" & vbTab & "All"
                EPA.Data(EpaPos).Rows(5) = "Flow" & vbTab & "Yes"
                EPA.Data(EpaPos).Rows(6) = "Velocity PRECISION" & vbTab & "4"
                EPA.Data(EpaPos).Rows(7) = "Links" & vbTab & "All"

            Case G_EPA_COORDINATES
                'Coordinates ===================================================================================================
                ''        ;Node            X-Coord         Y-Coord
                ''        J-1             8541.469        6921.512
                Dim xCoord() As Double
                Dim yCoord() As Double

                ' RecalcNodeCoords returns arrays indexed 1..Node.n, so node k goes to row k - 1.
                ' With no nodes, ReDim to -1 gives an empty array and nRows 0.
                RecalcNodeCoords(xCoord, yCoord, 10000)
                ReDim EPA.Data(EpaPos).Rows(BDT.Node.n - 1)
                EPA.Data(EpaPos).nRows = BDT.Node.n

                'loop Nodes
                For SrcPos = 1 To BDT.Node.n
                    ReDim ElsArr(ColQty)
                    'Node ID
                    ElsArr(1) = BDT.Node.ID(SrcPos)
                    ElsArr(2) = Trim(Str(RoundAdv(xCoord(SrcPos), 4)))
                    ElsArr(3) = Trim(Str(RoundAdv(yCoord(SrcPos), 4)))
                    RowDes = JoinStrings3(vbTab, ElsArr)
                    '[COORDINATES]    ;Node            X-Coord         Y-Coord
                    EPA.Data(EpaPos).Rows(SrcPos - 1) = RowDes

                Next SrcPos

            Case G_EPA_VERTICES
                'Vertices ========================================================================================================
                ''[VERTICES]     ;Link            X-Coord         Y-Coord
                ''[VERTICES]     1               3774.487        3549.802

                Dim xCoord() As Double
                Dim yCoord() As Double

                ReDim EPA.Data(EpaPos).Rows(0)
                ' iRow starts at -1 so the first vertex lands in row 0. Streams with no bend
                ' points add nothing, and if no stream has any, the section keeps nRows 0 from the
                ' reset in INP_Create.
                iRow = -1
                'loop Links
                For SrcPos = 1 To BDT.Strm.n
                    RecalcLinkVertices(SrcPos, xCoord, yCoord, 10000)
                    'loop Points
                    lArr = UBound(xCoord)
                    For iArr = 1 To lArr
                        iRow = iRow + 1
                        ReDim Preserve EPA.Data(EpaPos).Rows(0 To iRow)
                        ReDim ElsArr(ColQty)
                        'link ID
                        ElsArr(1) = BDT.Strm.ID(SrcPos)
                        ElsArr(2) = Trim(Str(RoundAdv(xCoord(iArr), 4)))
                        ElsArr(3) = Trim(Str(RoundAdv(yCoord(iArr), 4)))
                        RowDes = JoinStrings3(vbTab, ElsArr)
                        EPA.Data(EpaPos).Rows(iRow) = RowDes
                        EPA.Data(EpaPos).nRows = iRow + 1

                    Next iArr

                Next SrcPos
            Case G_EPA_LABELS
                'Labels ***************************************************************************************************************
                ''        ;X-Coord         Y-Coord         Label & Anchor Node
                ''              11049.78        5890.176       "RICEVITORE STAZ" 19
                Dim xCoord() As Double
                Dim yCoord() As Double

                '(+) Comment ID  -----------------------------------------------------------------------------------------------------------
                RecalcLabelCoords(xCoord, yCoord, 10000)
                ' Writes one row per comment in BDT.Com: X, Y and the comment text, in
                ' RecalcLabelCoords' frame.
                ReDim EPA.Data(EpaPos).Rows(BDT.Com.n - 1)
                EPA.Data(EpaPos).nRows = BDT.Com.n
                'loop Label
                For SrcPos = 1 To BDT.Com.n
                    ReDim ElsArr(ColQty)
                    ElsArr(1) = Trim(Str(RoundAdv(xCoord(SrcPos), 4)))
                    ElsArr(2) = Trim(Str(RoundAdv(yCoord(SrcPos), 4)))
                    ElsArr(3) = BDT.Com.Txt(SrcPos)
                    RowDes = JoinStrings3(vbTab, ElsArr)
                    EPA.Data(EpaPos).Rows(SrcPos - 1) = RowDes
                Next SrcPos
            Case G_EPA_BACKDROP
                Dim x1 As Double
                Dim x2 As Double
                Dim y1 As Double
                Dim y2 As Double
                'Backdrop ********************************************************************************************************************
                ReDim EPA.Data(EpaPos).Rows(3)           'Define count of Rows in this Section --------------------------------------
                EPA.Data(EpaPos).nRows = 4
                '[BACKDROP]      DIMENSIONS              2705.56         2659.765        5851.541        6339.071
                '[BACKDROP]      UNITS           None
                '[BACKDROP]      FILE
                '[BACKDROP]      OFFSET                  0               0
                '4 righe ad un certo punto
                RowDes = "DIMENSIONS" & vbTab & "0.00" & vbTab & "0.00" & vbTab & "10000.00" & vbTab & "10000.00"
                EPA.Data(EpaPos).Rows(0) = RowDes
                RowDes = "UNITS" & vbTab & "None"         'CurUni
                EPA.Data(EpaPos).Rows(1) = RowDes
                RowDes = "FILE" & vbTab
                EPA.Data(EpaPos).Rows(2) = RowDes
                RowDes = "OFFSET" & vbTab & "0.00" & vbTab & "0.00"
                EPA.Data(EpaPos).Rows(3) = RowDes
            ' [TAGS] and [END] get no rows, but INP_Save still writes their header and a blank
            ' line.
            Case G_EPA_TAGS
                'Tags ******************************************************************************************************************
                'no []
            Case G_EPA_END
                'End ===================================================================================================================
                'no []
        End Select

        'set Done
        INP_CreateKey = True

    End Function

    ''' <summary>
    ''' Accepts each of the 28 section keys and returns True without changing any section. Any other
    ''' string leaves the default result False.
    ''' </summary>
    Public Function INP_ModifyKey(ByVal EpaKey As String) As Boolean
        Dim SctCol As String

        'search key in EPA.Data() []
        Select Case EpaKey
            Case G_EPA_TITLE
                'Title/Notes ==================================================================================================
                ''[TITLE]
                '';Notes and Comments
                'no Action
            Case G_EPA_JUNCTIONS
                'Junctions ==================================================================================================
                'no Action
            Case G_EPA_RESERVOIRS
                'Reservoirs ===================================================================================================
                'no Action

            Case G_EPA_TANKS
                'Tanks ========================================================================================================
                'no Action
            Case G_EPA_PIPES
                'Pipes ========================================================================================================
                'no Action
            Case G_EPA_PUMPS
                'Pumps ========================================================================================================
                'no Action
            Case G_EPA_VALVES
                'Valves ========================================================================================================
                'no Action
            Case G_EPA_EMITTERS
                'Emitters =================================================================================================
                'no Action
            Case G_EPA_CURVES
                'Curves =========================================================================================================
                'no Action
            Case G_EPA_PATTERNS
                'Patterns ==========================================================================================
                'no Action
            Case G_EPA_ENERGY
                'Energy ===========================================================================================
                'no Action
            Case G_EPA_STATUS
                'Status =========================================================================================
                'no Action
            Case G_EPA_CONTROLS
                'Controls =========================================================================================
                'no Action
            Case G_EPA_RULES
                'Rules =========================================================================================
                'no Action
            Case G_EPA_DEMANDS
                'Demands =========================================================================================
                'no Action
            Case G_EPA_QUALITY
                'Quality ==================================================================================================
                'no Action
            Case G_EPA_REACTIONS
                'Reactions ========================================================================================================
                'no Action
            Case G_EPA_SOURCES
                'Sources ====================================================================================================
                'no Action
            Case G_EPA_MIXING
                'Mixing ======================================================================================================
                'no Action
            Case G_EPA_OPTIONS
                'Options *****************************************************************************************************
                'no Action
            Case G_EPA_TIMES
                'Times ========================================================================================================
                'no Action
            Case G_EPA_REPORT
                'Report =========================================================================================================
                'no Action
            Case G_EPA_COORDINATES
                'Coordinates ===================================================================================================
                'no Action

            Case G_EPA_VERTICES
                'Vertices ========================================================================================================
                'no Action
            Case G_EPA_LABELS
                'Labels ***************************************************************************************************************
                'no Action
            Case G_EPA_BACKDROP
                'Backdrop ********************************************************************************************************************
                'no Action
            Case G_EPA_TAGS
                'Tags ******************************************************************************************************************
                'no []
            Case G_EPA_END
                'End ===================================================================================================================
                'no []
            Case Else
                Exit Function
        End Select

        'set Done
        INP_ModifyKey = True

    End Function

    ''' <summary>
    ''' Resets EPA from EPA_Init, sizes it for the 28 section slots and builds them in slot order,
    ''' recording each key through GetEpaKey first. The order matters: [TANKS] (3) and [PUMPS] (5)
    ''' append their curves to [CURVES] (8) before its own turn, and that turn, called without
    ''' arguments, keeps them. A failing section makes the result False, but the loop still builds
    ''' the remaining sections.
    ''' </summary>
    Public Function INP_Create(ByVal strFile As String) As Boolean
        Dim Done As Boolean
        Dim ElsQty As Integer           'Elements number

        Dim SrcPos As Integer
        Dim EpaPos As Integer

        Dim StepNo As Integer


        Dim SctName As String           'section Name
        Dim RowQty As Integer           'Rows number
        Dim ColQty As Integer           'Columns number

        'Init[]
        '---------------------------------------------------------------------------------------------------------------------------
        EPA = CloneObj(EPA_Init)
        ' The bound 27 must match the last position GetEpaKey knows, since GetEpaKey writes into
        ' EPA.Data(EpaPos) and would go out of range on a smaller array.
        ReDim EPA.Data(0 To 27)


        'recreate []
        '---------------------------------------------------------------------------------------------------------------------------
        Done = True

        'loop All Sections [] 0 based
        '-----------------------------------------------------------------------------------------------------------------------------
        For StepNo = LBound(EPA.Data) To UBound(EPA.Data)

            EpaPos = StepNo
            ' GetEpaKey both names the slot and stores Key and Pos in it; a slot is skipped only
            ' if its name comes back empty.
            SctName = GetEpaKey(EpaPos)

            If SctName <> vbNullString Then
                If INP_CreateKey(SctName) = False Then
                    Done = False
                End If
            End If

        Next StepNo

        INP_Create = Done

    End Function

    ''' <summary>
    ''' Flattens EPA into text lines and hands them to FileWriting. Each section becomes its header,
    ''' its column-title line when GetEpaRowDesc has one, its rows and one blank line. The header
    ''' comes from EPA.Data(i).Key, so INP_Create must have run first. The function also resets Out
    ''' to Out_Init, discarding loaded results, and returns True once FileWriting returns.
    ''' </summary>
    Public Function INP_Save(ByVal strFile As String) As Boolean
        Dim SrcPos As Integer
        Dim EpaPos As Integer
        Dim SctKey As String      'section key
        Dim RowDes As String
        Dim RowNam As String
        Dim SrcArr() As String
        Dim RowQty As Integer           'Rows number
        Dim ColQty As Integer           'Columns number
        Dim cRow As Integer
        Dim ndx As Integer
        Dim cntRow As Integer
        Dim EpaPosEnd As Integer
        Dim cntMax As Integer
        Dim SctRows As Integer          'section Rows
        Dim SctCols As Integer          'section Columns


        Dim Done As Boolean
        Dim StepNo As Integer

        SctKey = ""
        RowDes = ""

        ReDim SrcArr(-1)        'first Row
        INP_Save = False

        'init []
        Out = CloneObj(Out_Init)
        ' EpaPosEnd follows the actual bound of EPA.Data, so every slot INP_Create sized is
        ' written out.
        EpaPosEnd = UBound(EPA.Data)
        cntMax = -1
        'loop All Sections [] 0 based
        '-----------------------------------------------------------------------------------------------------------------------------
        For StepNo = 0 To EpaPosEnd

            EpaPos = EPA.Data(StepNo).Pos
            SctKey = EPA.Data(StepNo).Key              'Key

            'retrieve Type of Columns in Row
            RowDes = GetEpaRowDesc(SctKey, ColQty)

            'concat Section name (for first Row)
            cntMax = cntMax + 1
            ' SrcArr starts empty, and cntMax starts at -1 so that the first header gets index 0.
            ' At the end of each section, cntMax is the index of that section's blank line.
            If cntMax = 0 Then ReDim SrcArr(0)
            ReDim Preserve SrcArr(0 To cntMax)
            SrcArr(cntMax) = SctKey

            'concat First Row Type
            If Not RowDes = vbNullString Then
                cntMax = cntMax + 1
                ReDim Preserve SrcArr(0 To cntMax)
                SrcArr(cntMax) = RowDes
            End If

            'concat Section Elements
            cntMax = cntMax + 1
            ' Trace for [TITLE] with one row and no title line: the header goes to 0 and cntMax
            ' moves to 1. The array grows to 0..2, the name goes to 1 and the blank line to 2,
            ' leaving cntMax at 2 so the next header lands at 3. A section without rows gets just
            ' its header, any title line, and the blank at index cntMax.
            If EPA.Data(StepNo).nRows = 0 Then
                ReDim Preserve SrcArr(0 To cntMax)
            Else
                ReDim Preserve SrcArr(0 To cntMax + EPA.Data(StepNo).nRows)
            End If

            'add Section Elements
            For ndx = 0 To EPA.Data(StepNo).nRows - 1
                'Load Each Row from EPANET to File
                SrcArr(cntMax + ndx) = EPA.Data(StepNo).Rows(ndx)
            Next ndx

            'concat last Row
            SrcArr(cntMax + EPA.Data(StepNo).nRows) = vbNullString
            cntMax = cntMax + EPA.Data(StepNo).nRows

        Next StepNo

        'write INP File
        FileWriting(strFile, SrcArr)

        INP_Save = True

    End Function

    ''' <summary>
    ''' Loads the solver's binary results into Out. The period count is read first from the file
    ''' tail, because the header reader sizes the period dimension of Out's arrays as soon as it
    ''' reads the node and link counts. The walk goes header, pump records, periods, closing block,
    ''' with each reader returning the next offset through StartPos. The load succeeds only when the
    ''' closing magic number equals the opening one.
    ''' </summary>
    Public Function OUT_Load(ByVal strFile As String) As Boolean
        Dim bytes() As Byte
        Dim Value As Integer            'generic Value
        Dim nMagic As Integer           'int=516114521
        Dim nMagic2 As Integer          'int=516114521
        Dim i As Integer
        Dim ID As String
        Dim StartPos As Integer
        Dim EndPos As Integer
        Dim Idx As Integer

        'Point to last 3 Values of File
        OUT_Load = False
        bytes = My.Computer.FileSystem.ReadAllBytes(strFile)
        ' The last three ints are Nperiods, Warning and the closing magic number, so Length - 12
        ' addresses Nperiods; a 5000-byte file has it at 4988. A file under 12 bytes makes the
        ' offset negative and BitConverter throws, and a missing file makes ReadAllBytes throw.
        StartPos = bytes.Length - 12
        Value = BitConverter.ToInt32(bytes, StartPos)
        Out.Common.nPeriods = Value

        'first part replicated
        '--------------------------------------------------------------------------------------------------------------------------------
        'Table of records
        'Bytes Field Name      Type        Meaning
        '____________________________________________________
        ' 1   1   nMagic    int                 previous parameter
        ' 2   1   nVer  int                 version number
        ' 3   1   Nnodes    int                 nr of nodes (N)
        ' 4   1   Ntanks    int                 nr of tanks (Ntnk)
        ' 5   1   Nlinks    int                 nr of links (M)
        ' 6   1   Npumps   int                 nr of pumps (Npmp)
        ' 7   1   Nvalves   int                 nr of valves (Nvlv)
        ' 8   1   Qualflag   int                 quality code (0 = none;
        ' 9   1   Hyd   Output_Hyd          results of hydraulic
        StartPos = 0
        i = 0
        ' The counter triggers work only at 0, 32, 33 and 45, the first StepNo of each reader;
        ' every other value passes without effect.
        Do
            Select Case i
                Case 0
                    Call ReadPrologSection(bytes, StartPos, nMagic)
                Case 32

                    'loop MN Pumps
                    For Idx = 1 To Out.Common.nPumps
                        Call ReadPumpSection(bytes, StartPos, Idx)
                    Next
                    ' The four bytes skipped are the shared peak value; with three pumps, the
                    ' period data therefore starts 3·28 + 4 = 88 bytes after the header.
                    StartPos = StartPos + 4
                Case 33
                    'loop Periods
                    For Idx = 1 To Out.Common.nPeriods
                        Call ReadPeriodSection(bytes, StartPos, Idx)
                    Next
                Case 45
                    Call ReadEpilogSection(bytes, StartPos, nMagic, nMagic2)

            End Select
            i = i + 1
        Loop Until i > 51

        ' If the closing block did not end exactly four bytes before the file end, nMagic2 is
        ' still 0, and the result is False unless nMagic was also 0.
        OUT_Load = (nMagic2 = nMagic)

    End Function

    ''' <summary>
    ''' One section of the input file. GetEpaKey records Key and Pos, nRows counts the real rows in
    ''' Rows, and Rows may keep a single empty element when nRows is 0. INP_Save copies exactly
    ''' nRows rows, so code that writes rows must keep nRows equal to the rows meant for the file.
    ''' </summary>
    <Serializable()>
    Public Structure TypeEpaSection
        Public Key As String
        Public Pos As Integer
        Public nRows As Integer
        Public Rows() As String
        ''' <summary>
        ''' Init gives Rows one empty element, the same shape the section handlers use for an empty
        ''' section.
        ''' </summary>
        Public Sub Init()
            ReDim Rows(0)
        End Sub
    End Structure

    ''' <summary>
    ''' Data is indexed by section position; INP_Create sizes it 0 to 27 to match GetEpaPos.
    ''' </summary>
    <Serializable()>
    Public Structure TypeEpa
        Public Data() As TypeEpaSection
        Public Sub Init()
            ReDim Data(0)
        End Sub
    End Structure

    ''' <summary>
    ''' Holds the counts read from the results header and the per-pump energy results. The pump
    ''' arrays are 1-based and sized by RedimPumps. TankIdx holds node indices and is sized by the
    ''' header reader.
    ''' </summary>
    <Serializable()>
    Public Structure TypeEpaCommon
        Public nNodes As Integer
        Public nTanks As Integer
        Public nReservoirs As Integer
        Public nLinks As Integer
        Public nPumps As Integer
        Public nValves As Integer
        Public Quality As Integer
        Public SourceIdx As Integer
        Public FlowUnits As Integer
        Public PresUnits As Integer
        Public Chemical As String
        Public ChemUnits As String
        Public TankIdx() As Integer
        Public PumpCount As Integer
        Public PumpIdx() As Integer
        Public PumpUtil() As Double
        Public PumpEffic() As Double
        Public PumpKWattsPrMill() As Double
        Public PumpKWatts() As Double
        Public PumpPeakKWatts() As Double
        Public PumpCostPerDay() As Double
        Public PumpPeakEnergy() As Double
        Public nPeriods As Integer
        Public Warning As Integer
        Public BulkReact As Double
        Public WallReact As Double
        Public TankReact As Double
        Public SrcInflow As Double
        ''' <summary>
        ''' Init sizes only the per-pump arrays, each to one element; TankIdx is sized later by the
        ''' header reader.
        ''' </summary>
        Public Sub Init()
            ReDim PumpIdx(0)
            ReDim PumpUtil(0)
            ReDim PumpEffic(0)
            ReDim PumpKWattsPrMill(0)
            ReDim PumpKWatts(0)
            ReDim PumpPeakKWatts(0)
            ReDim PumpCostPerDay(0)
            ReDim PumpPeakEnergy(0)
        End Sub
    End Structure

    ''' <summary>
    ''' Per-node results. One-dimensional arrays are indexed by node 1..n, and two-dimensional ones
    ''' by (node, period) with period 1..nPeriods. NetInflow is filled only in the rows of tank
    ''' nodes.
    ''' </summary>
    <Serializable()>
    Public Structure TypeEpaNode
        Public n As Integer
        Public ID() As String
        Public Tp() As Integer
        Public Elevation() As Double
        Public ActDemand(,) As Double
        Public TotHead(,) As Double
        Public NetInflow(,) As Double
        Public Pressure(,) As Double
        Public Quality(,) As Double
        ''' <summary>
        ''' Init gives every array a single element, so none of them is Nothing before RedimNodes
        ''' runs.
        ''' </summary>
        Public Sub Init()
            ReDim ID(0)
            ReDim Tp(0)
            ReDim Elevation(0)
            ReDim ActDemand(0, 0)
            ReDim TotHead(0, 0)
            ReDim NetInflow(0, 0)
            ReDim Pressure(0, 0)
            ReDim Quality(0, 0)
        End Sub
    End Structure

    ''' <summary>
    ''' Per-link results in the file's link order, indexed (link, period) like the node arrays.
    ''' Node1 and Node2 hold node indices, which the tank net-inflow sum compares against TankIdx.
    ''' </summary>
    <Serializable()>
    Public Structure TypeEpaLink
        Public n As Integer
        Public ID() As String
        Public Tp() As Integer
        Public Node1() As Integer
        Public Node2() As Integer
        Public Flow(,) As Double
        Public Velocity(,) As Double
        Public Headloss(,) As Double
        Public FrictFac(,) As Double
        Public ReacRate(,) As Double
        Public Quality(,) As Double
        Public Status(,) As Single
        ''' <summary>
        ''' Init gives every array a single element, so none of them is Nothing before RedimLinks
        ''' runs.
        ''' </summary>
        Public Sub Init()
            ReDim ID(0)
            ReDim Tp(0)
            ReDim Node1(0)
            ReDim Node2(0)
            ReDim Flow(0, 0)
            ReDim Velocity(0, 0)
            ReDim Headloss(0, 0)
            ReDim FrictFac(0, 0)
            ReDim ReacRate(0, 0)
            ReDim Quality(0, 0)
            ReDim Status(0, 0)
        End Sub
    End Structure

    ''' <summary>
    ''' Out and Out_Init are of this type; INP_Save resets Out, and OUT_Load fills its three parts.
    ''' </summary>
    <Serializable()>
    Public Structure TypeEpaOut
        Public Common As TypeEpaCommon
        Public Node As TypeEpaNode
        Public Link As TypeEpaLink
    End Structure

End Module
End Namespace
