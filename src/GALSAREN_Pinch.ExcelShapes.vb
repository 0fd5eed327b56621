Imports Excel = Microsoft.Office.Interop.Excel
Imports VB = Microsoft.VisualBasic

Namespace Torlafen.Net
Partial Module GALSAREN_Pinch

	Public Const xlHAlignCenter As Integer = -4108
	Public Const xlVAlignCenter As Integer = -4108
	Public Const msoShapeFlowchartProcess As Integer = 61

	''' <summary>
	''' Draw Heating duty with the arrow between two shapes
	''' </summary>
	''' <param name="objExc"></param>
	''' <param name="Pocatek">Address of the origin cell in excel</param>
	''' <param name="konec">Address of the destination cell in excel</param>
	''' <param name="HeatDuty">Heating duty</param>
	''' <param name="DStyle">Draw style</param>
	''' <remarks></remarks>
	Public Sub DrawHeatDuty(ByVal objExc As Excel.Application, ByVal Pocatek As String, ByVal konec As String, ByVal HeatDuty As Double, ByVal DStyle As Integer,
							Optional ByVal RGBcolor As Integer = 0,
							Optional ByVal LineType As String = "")

		Dim objShape1 As Object 'Start Object
		Dim objShape2 As Object 'End Object
		Dim StartX1 As Double   'UP Left X point of the start object
		Dim StartY1 As Double   'UP Left Y point of the start object
		Dim StartX2 As Double   'UP Left X point of the end object
		Dim StartY2 As Double   'UP Left Y point of the end object
		Dim Start_Width As Double   'Width of the start object
		Dim Start_Height As Double  'Height of the start object
		Dim End_Width As Double     'Width of the end object
		Dim End_Height As Double    'Height of the end object
		Dim Xp0 As Single       'Start point of the arrow X
		Dim Yp0 As Single       'Start point of the arrow Y
		Dim Xp1 As Single       'Endt point of the arrow X
		Dim Yp1 As Single       'Endt point of the arrow Y
		Dim L1 As Double
		Dim L2 As Double
		Dim Hrad1 As Double     'polovina vysky prvniho objektu
		Dim Hrad2 As Double     'polovina vysky druheho objektu
		Dim DX As Double
		Dim DY As Double
		Dim DL As Double

		Dim Sx As Double
		Dim Sy As Double
		Dim I As Double
		Dim J As Double
		Dim IY As Double
		Dim JY As Double

		' Addresses are resolved on the active sheet, so everything is drawn on whichever sheet is
		' active.
		objShape1 = objExc.ActiveSheet.Range(Pocatek)
		objShape2 = objExc.ActiveSheet.Range(konec)

		StartX1 = objShape1.Left
		StartY1 = objShape1.Top
		Start_Width = objShape1.Width
		Start_Height = objShape1.Height
		StartX2 = objShape2.Left
		StartY2 = objShape2.Top
		End_Height = objShape2.Height
		End_Width = objShape2.Width

		Xp0 = CSng(StartX1 + Start_Width / 2)
		Yp0 = CSng(StartY1 + Start_Height / 2)
		Xp1 = CSng(StartX2 + End_Width / 2)
		Yp1 = CSng(StartY2 + End_Height / 2)

		Hrad1 = Start_Height / 2
		Hrad2 = End_Height / 2

		Hrad1 = Start_Height / 2
		Hrad2 = End_Height / 2

		DX = Xp1 - Xp0
		DY = Yp1 - Yp0

		' When the destination centre lies above the origin, nothing is drawn, so arrows only run
		' downward or level.
		If CSng(DY) < 0 Then Exit Sub

		DL = Math.Sqrt((DX ^ 2) + (DY ^ 2))
		' The exchanger shapes are squares with side equal to the row height, so half the height
		' serves as their radius. Each end is pulled back by it so the arrow stops at the shape
		' edge. For example, two 15-high cells 60 apart vertically give ends moved 7.5 each and an
		' arrow 45 long. If the centres are closer than the two radii, the arrow stays centre to
		' centre.
		If DL > Hrad1 + Hrad2 Then 'pokud je vzdálenost uzlů větší než poloměry tak uprav - to je kvůli opatření aby tam nevyčuhovala šipka objektem
			Sx = DX / DL
			Sy = DY / DL
			L1 = DY / DL
			L2 = DX / DL

			I = L2 * Hrad1
			J = L2 * Hrad2
			IY = Sy * Hrad1
			JY = Sy * Hrad2
			Xp0 = Xp0 + I
			Xp1 = Xp1 - J
			Yp0 = Yp0 + IY
			Yp1 = Yp1 - JY
		End If

		' Upper-casing makes the type names case-insensitive.
		LineType = UCase(LineType)
		' A negative duty overrides any requested line type with REDIR.
		If CSng(HeatDuty) < 0 Then LineType = "REDIR"
		With objExc
			'Add connector
			.ActiveSheet.shapes.AddConnector(1, Xp0, Yp0, Xp1, Yp1).Select()
			With .Selection.ShapeRange.Line
				.BeginArrowheadStyle = 1
				.EndArrowheadStyle = 2
				Select Case LineType
					Case "DOUBLE"
						.BeginArrowheadStyle = 3
					Case "LINE"
						.EndArrowheadStyle = 1
					Case "REDIR"
						M82_Libra.Swap(.BeginArrowheadStyle, .EndArrowheadStyle)
					Case Else
				End Select
				.DashStyle = DStyle
				.Weight = 1.75
				.Transparency = 0.5
				' The default 0 is black; only a negative value gives the orange.
				If RGBcolor >= 0 Then .ForeColor.RGB = RGBcolor Else .ForeColor.RGB = RGB(228, 108, 10)
			End With
		End With

	End Sub

	''' <summary>
	''' Draws exchanger shapes to the origin range and, if given, to the destination range
	''' </summary>
	''' <param name="objExc">Global Excel Aplication</param>
	''' <param name="Title">Caption of the shape</param>
	''' <param name="Pocatek">Address of the origin cell in excel</param>
	''' <param name="konec">Address of the destination cell in excel</param>
	''' <param name="DStyle"></param>
	''' <remarks></remarks>
	Public Sub DrawGridExchanger(ByVal objExc As Excel.Application, ByVal Title As String, ByVal Pocatek As String, ByVal konec As String, ByVal DStyle As Integer)

		With objExc
			If konec <> "" Then
				CreateExchShape(objExc, 9, Pocatek, Title)
				CreateExchShape(objExc, 9, konec, Title)
			Else
				CreateExchShape(objExc, msoShapeFlowchartProcess, Pocatek, Title)
			End If
		End With

	End Sub


	''' <summary>
	''' Adds a Shape to the specified Range
	''' </summary>
	''' <param name="objExc"></param>
	''' <param name="ShapeType">In MsoAutoShapeType enumeration</param>
	''' <param name="sAddress">Destination range address</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function AddShapeToRange(ByVal objExc As Excel.Application,
									ByVal ShapeType As Integer,
									ByVal sAddress As String
									) As Excel.Shape
		Dim FColor As Integer = RGB(255, 255, 255)
		Dim BColor As Integer = RGB(255, 255, 255)
		Dim Lleft As Single
		Dim LTop As Single
		Dim LWidth As Single
		Dim LHeight As Single
		Dim shpShape As Excel.Shape = Nothing
		Dim lShapeCount As Integer
		Dim rngTemp As Object

		With objExc
			rngTemp = .ActiveSheet.Range(sAddress)

			' This centres a square of side equal to the row height within the cell. For example,
			' left 100, width 60, height 20 gives left 120 and a 20 by 20 square.
			Lleft = CSng(rngTemp.Left + (rngTemp.Width / 2) - (rngTemp.Height / 2))
			LTop = CSng(rngTemp.top)
			LWidth = CSng(rngTemp.Height)
			LHeight = CSng(rngTemp.height)

			rngTemp = Nothing

			'Draw the shape and select it
			.ActiveSheet.Shapes.AddShape(ShapeType, Lleft, LTop, LWidth, LHeight).Select()
			' Formatting works through the selection, so the shape must still be selected here.
			With .Selection.ShapeRange
				.Fill.Visible = True
				.Fill.Solid()
				.Fill.ForeColor.RGB = FColor
				.Fill.Transparency = 0
				.Line.Weight = 0.75
				.Line.DashStyle = 1
				.Line.Style = 1
				.Line.Transparency = 0.5
				.Line.Visible = True
				.Line.ForeColor.RGB = VB.RGB(0, 0, 255)
				.Line.BackColor.RGB = BColor

			End With

			'Assign an Object (System.__ComObject) to shpShape
			lShapeCount = CInt(.ActiveSheet.Shapes.count)
			' The new shape is taken as the last in the 1-based Shapes collection, which assumes
			' AddShape appended it.
			shpShape = .ActiveSheet.Shapes(lShapeCount)
		End With

		AddShapeToRange = shpShape
	End Function

	''' <summary>
	''' Adds Text to a shape
	''' </summary>
	''' <param name="oShape"></param>
	''' <param name="sText"></param>
	''' <remarks></remarks>
	Public Sub AddFormattedTextToShape(ByVal oShape As Excel.Shape,
										  ByVal sText As String)

		' An empty caption leaves the shape without text.
		If Len(sText) > 0 Then
			With oShape.TextFrame
				.Characters.Text = sText
				.Characters.Font.Name = "Arial"
				.Characters.Font.Size = 12
				.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
				.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
			End With
		End If

	End Sub


End Module
End Namespace
