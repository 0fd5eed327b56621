Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic

Namespace Torlafen.Net
Partial Public Class frmGUI
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Sets every caption from the language tables, rebuilds the recent-task list and ends with
	''' GUIRefresh. Captions copied onto the mnuRM items further down must already be set when they
	''' are read.
	''' </summary>
	Public Sub DescForm()

		' The title includes task details only once a task name is loaded. Otherwise it shows the
		' application caption.
		If String.IsNullOrEmpty(WRK.JustName) Then
			Me.Text = M05_Common.GetAppCapt(True)
		Else
			Me.Text = M05_Common.GetTaskCapt(True, True)
		End If

		lblTitle2.Text = M11_DESC2.Msg(793)
		lblTitle.Text = M05_Common.GetAppCapt(True)

		mnuProgram.Text = "Program"

		mnuProgram0.Text = M11_DESC2.Msg(1317) '"&New"
        mnuProgram1.Text = M11_DESC2.Msg(1319, False) '"&Open..."
        mnuProgram2.Text = "&" & M11_DESC2.Msg(1453) 'Recent tasks
        mnuProgram3.Text = M11_DESC2.Msg(1320) '"E&xit"

        mnuProgramAdmin0.Text = M11_DESC2.Msg(1400) 'Switch Users
        mnuProgramAdmin1.Text = M11_DESC2.Msg(1401) 'Change Password

        mnuProgramAdmin2.Text = M11_DESC2.Msg(1417) 'Personal Info            
        mnuProgramAdmin4.Text = M11_DESC2.Msg(1835) & ": " & M11_DESC2.Msg(1718) 'Administrate solvents DB
        mnuProgramAdmin5.Text = M11_DESC2.Msg(1835) & ": " & M11_DESC2.Msg(242) '"Clay"
        mnuProgramAdmin6.Text = M11_DESC2.Msg(1835) & ": " & M11_DESC2.Msg(1862) '"Pump"
        mnuProgramAdmin8.Text = M11_DESC2.Msg(1812)
        mnuProgramAdmin9.Text = M11_DESC2.Msg(1900) 'Backup
        mnuProgramAdmin10.Text = M11_DESC2.Msg(1901) 'Restore

        mnuProgramAdmin11.Text = M11_DESC2.Msg(1867) '"Managing Properties Database..."

        mnuProgramAdmin13.Text = M11_DESC2.Msg(2157) 'Copy Properties
        mnuProgramAdmin15.Text = M11_DESC2.Msg(1405) 'Settings
        mnuProgramAdmin16.Text = M11_DESC2.Msg(1406) 'Backup Settings

        mnuProgram4.Text = "Help"
        mnuProgramHelp0.Text = "Contents"
        mnuProgramHelp1.Text = M11_DESC2.Msg(2009) 'Short CookBook
        mnuProgramHelp2.Text = M11_DESC2.Msg(1321) 'About...

		mnuProgram6.Text = M11_DESC2.Msg(620) '"Exit"

		mnuTask.Text = M11_DESC2.Msg(648) '"Task"
        mnuTask0.Text = M11_DESC2.Msg(655) '"Set Name && Description..."
        mnuTask1.Text = M11_DESC2.Msg(656) '"Notes..."
        mnuTask3.Text = M11_DESC2.Msg(657) '"Parameters Setting..."
        mnuTask4.Text = M11_DESC2.Msg(658) '"C properties..."
        mnuTask6.Text = M11_DESC2.Msg(661) '"Zones..."
        mnuTask8.Text = M11_DESC2.Msg(651) '"Last run status"

        mnuTaskImport0.Text = M11_DESC2.Msg(689) 'From Aspen Plus
        mnuTaskImport1.Text = M11_DESC2.Msg(690) 'From HXTRAN Data File
        mnuTaskImport3.Text = M11_DESC2.Msg(691) 'From Unisim
        mnuTaskImport4.Text = M11_DESC2.Msg(768) 'From HEXTRAN
        mnuTaskImport6.Text = M11_DESC2.Msg(1090) 'From HeatStream, b+m
        mnuTaskImport7.Text = M11_DESC2.Msg(1633) 'From ProSim
        mnuTaskImport9.Text = M11_DESC2.Msg(1457) 'From Neqsim

        DescMenuTask9()
		DescMenuTask11()

        mnuTaskHistory0.Text = M11_DESC2.Msg(694)
        mnuTaskHistory1.Text = M11_DESC2.Msg(696)
        mnuTaskHistory2.Text = M11_DESC2.Msg(757)
        mnuTaskHistory3.Text = M11_DESC2.Msg(753)
        mnuTaskHistory4.Text = M11_DESC2.Msg(1069)
        mnuTaskHistory6.Text = M11_DESC2.Msg(695)

		mnuTask12.Text = M11_DESC2.Msg(1911) '"Output"
        mnuTaskReports0.Text = M11_DESC2.Msg(1913) 'Matrix
        mnuTaskReports1.Text = M11_DESC2.Msg(1914) 'List
        mnuTaskReports3.Text = M11_DESC2.Msg(1912) 'Layout

        mnuTask13.Text = M11_DESC2.Msg(2232) '"Yields"
        mnuTaskYields0.Text = M11_DESC2.Msg(1913)
        mnuTaskYields1.Text = M11_DESC2.Msg(1914)
        mnuTaskYields3.Text = M11_DESC2.Msg(1912)

		mnuTask14.Text = M11_DESC2.Msg(697) '"A&llocated data..."
		mnuTask15.Text = M11_DESC2.Msg(756) '"Message..."

		mnuTask16.Text = M11_DESC2.Msg(816) '"Print Data.."

		'Previous runs file control
		PrevRuns_Fill(PathTo.Conf & "RECON.TSK")

		mnuTask24.Text = M11_DESC2.Msg(663)

        mnuSystem.Text = M11_DESC2.Msg(730) '"S&ystem"
		mnuSystem0.Text = M11_DESC2.Msg(735)
        mnuSystem2.Text = M11_DESC2.Msg(726)

        mnuSystemZoom0.Text = M11_DESC2.Msg(727) '"Work&Space"
        mnuSystemZoom1.Text = M11_DESC2.Msg(739) '"&Full Flowsheet"
        mnuSystemZoom2.Text = M11_DESC2.Msg(738) '"P&revious Flowsheet"
        mnuSystemZoom4.Text = M11_DESC2.Msg(1721) '"&Flowsheet With Solver Options
        mnuSystemZoom6.Text = M11_DESC2.Msg(1657) '"Flowsheet Errors"

		mnuSystem3.Text = M11_DESC2.Msg(2166) 'Flowsheet new layout

        mnuSystemImage0.Text = M11_DESC2.Msg(2242) 'Classic Model
        mnuSystemImage2.Text = M11_DESC2.Msg(1997) 'Single-Signal Model
        mnuSystemImage3.Text = M11_DESC2.Msg(2241) 'Dual-Signal Model

		mnuSystem4.Text = M11_DESC2.Msg(2240) 'Units' displaying mode

		mnuSystemLayout0.Text = M11_DESC2.Msg(1997) 'Single-Signal Model
		mnuSystemLayout1.Text = M11_DESC2.Msg(2241) 'Dual-Signal Model

		mnuSystem5.Text = M11_DESC2.Msg(980) '"System Font"

		mnuSystemPrint0.Text = M11_DESC2.Msg(1085) & "..." '"Print Schema..." 
		mnuSystemPrint1.Text = M11_DESC2.Msg(1086) & "..." '"Export into Bmp, WMF..."

		mnuSystem7.Text = M11_DESC2.Msg(678) 'MEL
		mnuSystem8.Text = M11_DESC2.Msg(675) ' Automatic arrangement
        ' Ampersands are stripped from the table text so the "&A".."&H" prefix is the item's only
        ' access key.
        mnuSystemData0.Text = "&A " & ReplaceCode(M11_DESC2.Msg(1659), "&", "") 'Flow rate in streams
        mnuSystemData1.Text = "&B " & ReplaceCode(M11_DESC2.Msg(1660), "&", "") 'Energy flow in streams
        mnuSystemData3.Text = "&C " & ReplaceCode(M11_DESC2.Msg(1748), "&", "") & "..." 'Column profiles

        mnuSystemData4.Text = "&D " & ReplaceCode(M11_DESC2.Msg(2327), "&", "")

        mnuSystemData5.Text = "&E " & ReplaceCode(M11_DESC2.Msg(2353), "&", "") 'NEW lines...

        mnuSystemData7.Text = "&F " & M11_DESC2.Msg(411) 'Off - All

        mnuSystemData8.Text = "&G " & M11_DESC2.Msg(2352) 'split grid lines

        mnuSystemData9.Text = "&H " & M11_DESC2.Msg(2355)

		' Shared leading text for the five numbered items below. The trailing space keeps it apart
		' from each item's own text.
		Dim A As String = M11_DESC2.Msg(1662) & " "
		mnuSystem10.Text = "&1 " & A & M11_DESC2.Msg(163) '"Length"
		mnuSystem11.Text = "&2 " & A & ReplaceCode(M11_DESC2.Msg(679), "&", "") 'Flow rate
		mnuSystem12.Text = "&3 " & A & ReplaceCode(M11_DESC2.Msg(852), "&", "") 'E flow
		mnuSystem13.Text = "&4 " & A & ReplaceCode(M11_DESC2.Msg(850), "&", "") 'Area
		mnuSystem14.Text = "&5 " & A & M11_DESC2.Msg(1963) & " (" & LCase(M11_DESC2.Msg(2105)) & ")" 'Heat transfer coefficient            

		mnuSystem16.Text = M11_DESC2.Msg(2285) 'Transforming flowsheet on the server

        CheckFlowsheetParams()

        mnuSystem18.Text = M11_DESC2.Msg(1719) 'Save As Image

		mnuNodes.Text = M11_DESC2.Msg(740)
		mnuNodes0.Text = M11_DESC2.Msg(741) '"&1 New Node"
        mnuNodes1.Text = M11_DESC2.Msg(731) ' ("Nodes"), "Draw & Connect", "&Draw")
        mnuNodes2.Text = M11_DESC2.Msg(732) ' ("Nodes"), "Connect Only"
        mnuNodes3.Text = M11_DESC2.Msg(734) ' ("Nodes"), "Change node for CIP stream", "Move")
        mnuNodes4.Text = M11_DESC2.Msg(733) ' ("Nodes"), "Disconnect Only"
		mnuNodes6.Text = M11_DESC2.Msg(682)
		mnuNodes7.Text = M11_DESC2.Msg(750)
        mnuNodes9.Text = M11_DESC2.Msg(713)
        mnuNodes10.Text = M11_DESC2.Msg(714)
        mnuNodes11.Text = M11_DESC2.Msg(1643) 'TEMA Indexing (Shell)
		mnuNodes12.Text = M11_DESC2.Msg(1985) 'TEMA Indexing (Tub)
        mnuNodes14.Text = M11_DESC2.Msg(711) '"Change H/E/X"
        mnuNodes15.Text = M11_DESC2.Msg(1723) 'Set H/E/X Parameters by default
		mnuNodes16.Text = M11_DESC2.Msg(2095) 'Change designation of exchanger

        mnuStreams.Text = M11_DESC2.Msg(746) '"Streams"
		mnuStreams0.Text = M11_DESC2.Msg(976) '"&2 New Streams from Node"
        mnuStreams1.Text = M11_DESC2.Msg(749) '"&Draw Streams"
        mnuStreams2.Text = M11_DESC2.Msg(745) ' ("Streams"), "Change Node"
        mnuStreams3.Text = M11_DESC2.Msg(747) ' ("Streams"), "&Transfer"
        mnuStreams4.Text = M11_DESC2.Msg(925) 'Split Stream
        mnuStreams5.Text = M11_DESC2.Msg(755)

        mnuStreams6.Text = M11_DESC2.Msg(754) '"&Align streams on Tank"
        mnuStreams8.Text = M11_DESC2.Msg(715) 'Change Type
        mnuStreams9.Text = M11_DESC2.Msg(1644) ' Change Hot/Cold Phase
        mnuStreams10.Text = M11_DESC2.Msg(1986) ' Change Condensing/Vaporizing
        mnuStreams12.Text = M11_DESC2.Msg(846) 'Rename stream segment
        mnuStreams13.Text = M11_DESC2.Msg(1724) 'Set Default Parameters
        mnuStreams14.Text = GetNonblank(M11_DESC2.Msg(2326), M11_DESC2.Msg(163))

        mnuExchangers.Text = M11_DESC2.Msg(752)
        mnuExchangers0.Text = M11_DESC2.Msg(977)
        mnuExchangers1.Text = M11_DESC2.Msg(742)
        mnuExchangers2.Text = M11_DESC2.Msg(743)
        mnuExchangers3.Text = M11_DESC2.Msg(744)
        mnuExchangers4.Text = M11_DESC2.Msg(748)
        mnuExchangers6.Text = M11_DESC2.Msg(716)
        mnuExchangers7.Text = M11_DESC2.Msg(717)
        mnuExchangers8.Text = M11_DESC2.Msg(1645)
        mnuExchangers9.Text = M11_DESC2.Msg(1987)
        mnuExchangers11.Text = M11_DESC2.Msg(1446)
		mnuExchangers12.Text = M11_DESC2.Msg(1725)
		mnuExchangers13.Text = M11_DESC2.Msg(2097) 'Change designation of exchangers

		mnuDesc.Text = M11_DESC2.Msg(664) '"Data tables"
		mnuDesc0.Text = M11_DESC2.Msg(665) '"Nodes"
		mnuDesc1.Text = M11_DESC2.Msg(666) '"Streams"
		mnuDesc2.Text = M11_DESC2.Msg(668) '"Exchangers"
		mnuDesc3.Text = M11_DESC2.Msg(667) '"Extern. Units"

		mnuAccessories.Text = M11_DESC2.Msg(728) '"Accessories"
		mnuAccessories0.Text = M11_DESC2.Msg(674) ' ("Accessories"), "Boiler"
		mnuAccessories1.Text = M11_DESC2.Msg(677) ' ("Accessories"), "Burner"
		mnuAccessories2.Text = M11_DESC2.Msg(680) ' ("Accessories"), "Cooling Tower"
		mnuAccessories3.Text = M11_DESC2.Msg(679) ' ("Accessories"), "&Flow Rate Accessory"
		mnuAccessories4.Text = M11_DESC2.Msg(852) ' ("Accessories"), "E flow Acc."
		mnuAccessories5.Text = M11_DESC2.Msg(850) ' ("Accessories"), "Area Accessory"
        mnuAccessories6.Text = M11_DESC2.Msg(853) ' ("Accessories"), "Heat Engine Accessory"
        mnuAccessories7.Text = M11_DESC2.Msg(1049) ' ("Accessories"), "Limited Choice of Resources"

        mnuAccessories9.Text = M11_DESC2.Msg(1067)

		mnuAccessoriesUE0.Text = M11_DESC2.Msg(1906) ' ("Accessories"), "Empty USr"
		mnuAccessoriesUE1.Text = M11_DESC2.Msg(1907) ' ("Accessories"), "Empty USr(H)"
		mnuAccessoriesUE2.Text = M11_DESC2.Msg(1897) ' ("Accessories"), "Empty USr(Cond)"

		mnuOptions.Text = M11_DESC2.Msg(736) '"O&ptions"
        mnuOptions0.Text = M11_DESC2.Msg(882, False) '"&List/Matrix Layout"
		mnuOptions1.Text = M11_DESC2.Msg(660) '"Show/Hide object with"
		mnuOptions2.Text = M11_DESC2.Msg(737) '"Units"
		mnuOptions3.Text = M11_DESC2.Msg(672) '"Print Setup"
		mnuOptions4.Text = M11_DESC2.Msg(673) '"Print Schema"

		mnuOptions6.Text = M11_DESC2.Msg(681)
        mnuOptions7.Text = M11_DESC2.Msg(1160)

        mnuOptions8.Text = M11_DESC2.Msg(2167) 'Options of new layout

		mnuOptions10.Text = M11_DESC2.Msg(2308) 'Show/Hide big slaves

		mnuSolver.Text = M11_DESC2.Msg(647) '"Solver"

		DescMenuSolver(Me)

        mnuVariants.Text = M11_DESC2.Msg(2041) ' "&Variant"
		mnuVariants0.Text = M11_DESC2.Msg(2043) ' "Save Variant As..."
		mnuVariants1.Text = M11_DESC2.Msg(2045) ' "Delete Variants..."
		mnuVariants2.Text = M11_DESC2.Msg(658) ' "Properties..."
		mnuVariants3.Text = M11_DESC2.Msg(2046) ' "Variants..."
		mnuVariants4.Text = M11_DESC2.Msg(2078) ' "Variants Comparison(Workgroup)"

		mnuVariants6.Text = "&" & M11_DESC2.Msg(1635) ' Reconcile All Variants

		mnuVariants8.Text = M11_DESC2.Msg(2047) ' "&Balance ..."

        mnuInterrupt.Text = M11_DESC2.Msg(751)

		mnuInterrupt.Visible = False

		' The mnuRM items reuse captions already set on the Accessories and Zoom menus, so these
		' lines must stay after those assignments.
		mnuRM0.Text = M11_DESC2.Msg(973)
		mnuRM1.Text = M11_DESC2.Msg(974)
		mnuRM2.Text = M11_DESC2.Msg(975)
		mnuRM3.Text = M11_DESC2.Msg(669)
		mnuRM5.Text = mnuAccessories0.Text
		mnuRM6.Text = mnuAccessories1.Text
		mnuRM7.Text = mnuAccessories2.Text
		mnuRM8.Text = mnuAccessories3.Text
		mnuRM9.Text = mnuAccessories4.Text
		mnuRM10.Text = mnuAccessories5.Text
		mnuRM11.Text = mnuAccessories6.Text
		mnuRM12.Text = mnuAccessories7.Text
		mnuRM14.Text = mnuAccessoriesUE0.Text
		mnuRM15.Text = mnuAccessoriesUE1.Text
		mnuRM16.Text = mnuAccessoriesUE2.Text
		mnuRM18.Text = mnuSystemZoom0.Text
        mnuRM19.Text = mnuSystemZoom1.Text

		mnuRM20.Text = mnuSystemZoom2.Text
		mnuRM22.Text = mnuSystemZoom4.Text

		GUIMessBar(Me, M11_DESC2.Msg(1302) & ": " & USR.ID & " (" & USR.Rank & ")", 2)

		Call SetHelpID(Me, 12)

		M59_Variant.CloseVariants()

		GUIRefresh()

	End Sub
	Public Sub DescMenuSolver(ByVal Frm As System.Windows.Forms.Form)

		mnuSolver0.Text = M11_DESC2.Msg(683) & "..."
		mnuSolver2.Text = M11_DESC2.Msg(684)
        mnuSolver3.Text = M11_DESC2.Msg(961) 'Apply

		mnuSolverReport0.Text = M11_DESC2.Msg(2281) 'Layout
		' The ampersand is removed here because this text is joined with another message.
		' mnuSolverReport3 keeps it because it uses the text alone.
		mnuSolverReport2.Text = M11_DESC2.Msg(2282).Replace("&", "") & " " & M11_DESC2.Msg(2287) 'Solver Summary
		mnuSolverReport3.Text = M11_DESC2.Msg(2282) 'Solver Log
		mnuSolverReport4.Text = M11_DESC2.Msg(2283) 'Last Messages
		mnuSolverReport5.Text = M11_DESC2.Msg(2284) 'Slave Pumps'

		mnuSolver6.Text = M11_DESC2.Msg(2238)

		mnuSolver4.Text = M11_DESC2.Msg(832) 'Diff. Evo
		mnuSolver5.Text = M11_DESC2.Msg(912) 'Classic

        mnuSolverExport0.Text = M11_DESC2.Msg(2099) 'Export into BDE exchanger file...
        mnuSolverExport1.Text = M11_DESC2.Msg(2100) 'Export into BDE server file...

        mnuSolver6.Text = M11_DESC2.Msg(2238)

		mnuSolver8.Text = M11_DESC2.Msg(685) '"Groups of T-streams..."
		mnuSolver9.Text = M11_DESC2.Msg(686) & "..." '"Variable names..."
		mnuSolver10.Text = M11_DESC2.Msg(687) '"Check dependency network..."
		mnuSolver11.Text = M11_DESC2.Msg(2301) 'Show DAC
		mnuSolver12.Text = M11_DESC2.Msg(688) & "..." '"Extended network..."

		mnuSolver13.Text = M11_DESC2.Msg(758) & "..."

        mnuSolver15.Text = M11_DESC2.Msg(2011) 'Pressure Drops -> Pump Capacities'
        mnuSolver16.Text = M11_DESC2.Msg(2030) 'Hot Utility Consumption -> Efficiency of Boilers
        mnuSolver17.Text = M11_DESC2.Msg(2248) 'Cold Utility Consumption -> Efficiency of Cooling Tower
        mnuSolver19.Text = M11_DESC2.Msg(2040)  'Approach Rules
        mnuSolver20.Text = "Pinch"

		mnuSolver21.Text = mnuSolver21.Text

		mnuSolver22.Text = mnuSolver22.Text

        DescMenuVariSolver(Frm)

	End Sub
	Public Sub DescMenuVariSolver(ByVal Frm As System.Windows.Forms.Form)

        ' Copies captions from the Solver menu, so this must run after DescMenuSolver has set
        ' them. DescMenuSolver calls it last for that reason.
        mnuVariSolver0.Text = mnuSolver0.Text
        mnuVariSolver2.Text = mnuSolver2.Text
        mnuVariSolver6.Text = mnuSolver6.Text

        mnuVariSolver8.Text = mnuSolver8.Text
        mnuVariSolver9.Text = mnuSolver9.Text
        mnuVariSolver10.Text = mnuSolver10.Text
        mnuVariSolver11.Text = mnuSolver11.Text
        mnuVariSolver12.Text = mnuSolver12.Text
        mnuVariSolver13.Text = mnuSolver13.Text

		mnuVariSolver20.Text = mnuSolver0.Text
		mnuVariSolver22.Text = mnuSolver2.Text
		mnuVariSolver26.Text = mnuSolver6.Text
		mnuVariSolver28.Text = mnuSolver8.Text
		mnuVariSolver29.Text = mnuSolver9.Text
		mnuVariSolver210.Text = mnuSolver10.Text
		mnuVariSolver211.Text = mnuSolver11.Text
		mnuVariSolver212.Text = mnuSolver12.Text
		mnuVariSolver213.Text = mnuSolver13.Text
    End Sub
	Public Sub GUI_Form_Load()


		CursorWait2Current()
		Me.BackColor = ColorTranslator.FromOle(CFG.BColor)

		L_Activated = False
		L_SchemaDrawn = False
		TaskChangedOld = TSK.TaskChanged

		FrmChanged = False
		IgnoreClick = False

		L_DontScroll = False

		Call SetAllMenus()

		GUI_ModeMess()

		lblDrag0.Text = ""

		WorkMode.wMode = 0
		WorkMode.OMode = 0
		L_PrevNWorkMode = WorkMode

		' NScreens = 0 means zoom has not been set up yet. Defaults are applied once, and Resize
		' checks the same condition.
		If ZM.NScreens = 0 Then
			ZM.MenuPres = 1
			ZM.Scrollbars = True
			ZM.GridLines = False
			ZM.NScreens = 5
			ZM.ZoomXtoY = 3 / 4
			' ZM_Init is taken right after the defaults are set and before the area and screen
			' parameter calls change ZM.
			ZM_Init = CType(CloneObj(ZM), TypeZM)
			Dim LimX1 As Double = 0
			Dim LimY1 As Double = 0
			FullAreaParams(LimX1, LimY1)

			' The limits are reset to zero before each parameter call.
			LimY1 = 0
			LimX1 = 0
			NormScreenParams(LimY1, LimX1)

			mnuSystemZoom0.PerformClick()
		End If

		L_ActStrm = 0

		' A zero drawing setting takes the configured value without marking the task as changed.
		If DRW.FStrm = 0 Then DRW.FStrm = CFG.FStrm
		If DRW.FNode = 0 Then DRW.FNode = CFG.FNode
		If DRW.FCom = 0 Then DRW.FCom = CFG.FCom
		If DRW.SThick = 0 Then DRW.SThick = CFG.SThick
		' SF must cover both the fraction and incidence ranges. HScrollChanged indexes it with
		' OMode - 100 and OMode - 400.
		ReDim SF(GetMaxInt((CFG.FractMax), (CFG.IncidMax)))

		' Zero values were already replaced above, so these checks catch only negative values.
		' They also mark the task as changed.
		If DRW.FNode < 1 Then
			DRW.FNode = CFG.FNode
			TSK.TaskChanged = True
		End If
		If DRW.FStrm < 1 Then
			DRW.FStrm = CFG.FStrm
			TSK.TaskChanged = True
		End If
		If DRW.FCom < 1 Then
			DRW.FCom = CFG.FCom
			TSK.TaskChanged = True
		End If

		GUIMessBar(Me, M05_Common.GetAppCapt(False))

		CursorDefault2Current()

	End Sub
	Public Sub GUI_Form_Resize()
		' Minimum window size; smaller sizes are pushed back up.
		Dim W As Integer = 570
		Dim H As Integer = 90

		If Me.Width < W Then Me.Width = W
		If Me.Height < H Then Me.Height = H

		' First-time zoom setup when Resize runs before Load has set NScreens. The schema is
		' measured before OneScreenParams, and L_SchemaDrawn is set so Activate does not measure
		' it again.
		If ZM.NScreens = 0 Then
			ZM.MenuPres = 1
			ZM.Scrollbars = True
			ZM.GridLines = False
			ZM.NScreens = 5
			ZM.ZoomXtoY = 3 / 4
			Dim LimX1 As Double = 0
			Dim LimY1 As Double = 0
			NormScreenParams(LimX1, LimY1)

			MeasureSchema()
			L_SchemaDrawn = True

			LimY1 = 0
			LimX1 = 0
			OneScreenParams(LimY1, LimX1)

			LimX1 = 0
			LimY1 = 0
			FullAreaParams(LimX1, LimY1)

			LimY1 = 0
			LimX1 = 0
			NormScreenParams(LimY1, LimX1)

			mnuSystemZoom0.PerformClick()
		End If

	End Sub
	Public Sub GUI_Form_Activate()
		' Runs once per load. Load clears L_Activated.
		If L_Activated Then Return

		CursorWait2Current()

		GUI_SetScrolls()

		If Not L_SchemaDrawn Then MeasureSchema()
		L_SchemaDrawn = True

		Call SetAllMenus()

		GUI_ModeMess()

		SetMenuSystemZoom()
		SetMenuSystemImage()
		SetMenuSystemLayout()

		hsbGui.Visible = ZM.Scrollbars
		vsbGui.Visible = hsbGui.Visible

		L_Activated = True

		CursorDefault2Current()
	End Sub


	Public Sub GUI_SetScrolls()
		hsbGui.Visible = ZM.Scrollbars
		vsbGui.Visible = ZM.Scrollbars

		' While this flag is set, HScrollChanged returns at once, so setting Maximum and Value
		' here does not move ZM.X1.
		L_DontScroll = True

		' Screens left to scroll at the current zoom. For example, NScreens 5 with FactNormX/FactX
		' = 1 gives 4, so the range is 3200.
		Dim NScr As Single = ZM.NScreens - ZM.FactNormX / ZM.FactX
		Dim LargeChange As Single = 800.0F * NScr
		' A drawing wider than NScreens * 800 adds the overhang to the range.
		If ZM.MenuPres >= 1 Then If ZM.LimX2 > ZM.NScreens * 800 Then LargeChange = LargeChange + (ZM.LimX2 - ZM.NScreens * 800)
		' The floor of (NScreens - 1) * 4 keeps SmallChange at least 1. With 5 screens the floor
		' is 16, giving LargeChange 4 and SmallChange 1. The divisions below need NScreens above
		' 1.
		LargeChange = GetMax(LargeChange, (ZM.NScreens - 1) * 4)
		hsbGui.Minimum = 0
		hsbGui.Maximum = CInt(LargeChange)
		' For example, a range of 3200 with 5 screens gives LargeChange 800 and SmallChange 200.
		hsbGui.LargeChange = CInt(LargeChange / (ZM.NScreens - 1))
		hsbGui.SmallChange = CInt(LargeChange / (ZM.NScreens - 1) / 4)
		' Keeps the scroll position within Minimum..Maximum. Tag holds the last value so
		' HScrollChanged can work out the step.
		Dim Val As Integer = GetMin(CInt(ZM.X1), hsbGui.Maximum)
		Val = GetMax(Val, hsbGui.Minimum)
		hsbGui.Value = Val : hsbGui.Tag = Trim(hsbGui.Value.ToString)

		NScr = ZM.NScreens - ZM.FactNormY / ZM.FactY
		LargeChange = 600.0F * NScr
		If ZM.MenuPres >= 1 Then If ZM.LimY2 > ZM.NScreens * 600 Then LargeChange = LargeChange + (ZM.LimY2 - ZM.NScreens * 600)
		LargeChange = GetMax(LargeChange, (ZM.NScreens - 1) * 4)
		vsbGui.Minimum = 0
		vsbGui.Maximum = CInt(LargeChange)
		vsbGui.LargeChange = CInt(LargeChange / (ZM.NScreens - 1))
		vsbGui.SmallChange = CInt(LargeChange / (ZM.NScreens - 1) / 4)
		Val = GetMin(CInt(ZM.Y1), vsbGui.Maximum)
		Val = GetMax(Val, vsbGui.Minimum)
		vsbGui.Value = Val : vsbGui.Tag = Trim(vsbGui.Value.ToString)

		' The maxima do not depend on the window's size; the scroll handlers use them as the base
		' for both window states (under Mono the window may never report Maximized).
		G_hsbGuiMax = hsbGui.Maximum
		G_vsbGuiMax = vsbGui.Maximum

		L_DontScroll = False

	End Sub

	Public Function OneScreen() As Boolean
		Dim ImX As Double = 0, ImY As Double = 0
		' MenuPres = 0 means the one-screen view is already in use, so nothing changes.
		If ZM.MenuPres = 0 Then Return False

		Dim NoMessage As Boolean = False
		OneScreenParams(ImX, ImY)

		' Zoomed in past normal: return to normal zoom and centre the drawing. For example, ImX
		' 1000, FactX 1, LimX1 100, LimX2 1300 gives X1 = 100 - (1000 - 1200) / 2 = 200.
		If IsGTZero(ZM.FactX - ZM.FactNormX) Then
			ZM.FactX = ZM.FactNormX
			ZM.FactY = ZM.FactNormY
			ZM.X1 = 0 : ZM.Y1 = 0
			If ZM.LimX2 > ImX / ZM.FactX Then
				ZM.X1 = ZM.LimX1 - (ImX / ZM.FactX - (ZM.LimX2 - ZM.LimX1)) / 2
			End If
			If ZM.LimY2 > ImY / ZM.FactY Then
				ZM.Y1 = ZM.LimY1 - (ImY / ZM.FactY - (ZM.LimY2 - ZM.LimY1)) / 2
			End If

			If Not NoMessage Then
				GUI_SetScrolls()
				' MenuPres is held at 0 only for the NormalScreen call, then set back to 1.
				ZM.MenuPres = 0
				If Not NormalScreen(ZM.X1, ZM.Y1) Then
				End If
				ZM.MenuPres = 1

				GUIHelpLine(M11_DESC2.Msg(378))

				SetMenuSystemZoom()
				SetMenuSystemImage()
				SetMenuSystemLayout()
			End If

			Return True
		Else
			If Not NoMessage Then
				' In this branch MenuPres stays 0 and the scrollbars flag is cleared. Both
				' branches return True.
				ZM.MenuPres = 0

				GUIHelpLine(M11_DESC2.Msg(370))

				DrawSchema()
				ZM.Scrollbars = False
			End If

			Return True
		End If

	End Function

	Public Sub HScrollChanged()
		If L_DontScroll Then Return
		' A Tag equal to Value means the scrollbar has not moved since the last call.
		If Val(hsbGui.Tag) = hsbGui.Value Then Return

		If Me.WindowState = FormWindowState.Maximized Then
			hsbGui.Maximum = G_hsbGuiMax
		Else
			' When not maximized, the range is widened by the scrollbar width less the client
			' width in drawing units.
			hsbGui.Maximum = CInt(G_hsbGuiMax + (hsbGui.Width - Me.ClientRectangle.Width / ZM.FactX))
		End If
		' If either property assignment fails, it is skipped and that property keeps its previous
		' value.
		On Error Resume Next
		hsbGui.LargeChange = hsbGui.Maximum / (ZM.NScreens - 1)
		hsbGui.SmallChange = hsbGui.Maximum / (ZM.NScreens - 1) / 4
		On Error GoTo 0

		' Moves the view by the change since the last stored value. For example, Tag 200 and Value
		' 350 add 150 to X1. X1 never goes below 0.
		ZM.X1 = ZM.X1 + (hsbGui.Value - Val(hsbGui.Tag))
		If ZM.X1 < 0 Then ZM.X1 = 0
		DrawSchema()

		' In modes 101..99+FractMax and 401..399+FractMax, the start of the line being drawn is
		' re-projected onto the screen. For example, OMode 103 uses SF(3), with screen x = (SF.X1
		' - ZM.X1) * FactX.
		If 100 < WorkMode.OMode And WorkMode.OMode < 100 + CFG.FractMax Then
			NewLine.X1 = (SF(WorkMode.OMode - 100).X1 - ZM.X1) * ZM.FactX
		ElseIf 400 < WorkMode.OMode And WorkMode.OMode < 400 + CFG.FractMax Then
			NewLine.X1 = (SF(WorkMode.OMode - 400).X1 - ZM.X1) * ZM.FactX
		End If

		hsbGui.Tag = Trim(Str(hsbGui.Value))
	End Sub
End Class
End Namespace
