' Draws instrument-style displays into ctlGraphics: a vector voltmeter table, a power monitor with
' a numeric readout and bar gauge, and a text strip of measurement parameters along the bottom of
' the control; graph drawing is dispatched by graph type. The two instrument panels read their
' values from TraceData through ExtractParameter and size themselves from a title-font measurement
' and MyTarget. In print preview they lose PrintTableHeight in height. Boxed cells go through
' DrawTextBox, which makes and disposes its own brush, pens and font and restores the clip it
' changes.
Option Strict Off
Option Explicit On

Imports System.Numerics
Imports Common

Partial Public Class SMCAAView
	Inherits System.Windows.Forms.UserControl
	
	
	
	
	
    'Printing Things
	
	
	'Preview
	
	Public Property FontSize As Short
	
	
	Private Sub DrawVVMTable()
		Dim FontScale As Single = GetFontScale()
		Dim TitleFont As Font = New Font("Arial", CSng(1.6 * FontScale))
		Dim TextBrush As SolidBrush = New SolidBrush(cTextColor)
		Dim FramePen As Pen = New Pen(Color.WhiteSmoke, 3)
		Dim BorderPen As Pen = New Pen(Color.Gray, 1)
		Dim PanelBrush As SolidBrush = New SolidBrush(Color.Teal)
		Dim TextOffset As Integer
		Dim LabelScale As Single = 1.2F
		Dim TableScale As Single = 1.4F
		Dim CableCount As Integer = 5
		Dim ExtendedTable As Boolean = False
		
		' A sixth phase value other than "- -" switches to the twelve-cable layout, which uses a
		' smaller font scale and shorter rows so all thirteen rows fit.
		Dim phase6 As String = ExtractParameter(TraceData, "VVM_PHASE_6", -1, 1, "")
		If phase6.Length > 0 AndAlso phase6 <> "- -" Then
			ExtendedTable = True
			TableScale = 1
			CableCount = 12
		End If
		
		Dim FreqText As String = "Frequency: " & ScaleFreq(CSng(rVal(ExtractParameter(TraceData, "VVM_CW_FREQ", -1, 1, ""))), DrawModes.VVM, 3)
		Dim CalText As String = "Cal: " & OnOff(CSng(Val(ExtractParameter(TraceData, "CAL_STATUS", -1, 1, ""))))
		Dim sText As String = "VECTOR VOLTMETER TABLE"
		
		' Panel width is twice the title width, clamped to the target width less 4; height is 1.5
		' times that, e.g. a 200 px title gives 400 by 600, then clamped to leave two title
		' heights, and cut further when printing.
		Dim PanelWidth As Integer = CInt(2 * ctlGraphics.MeasureString(sText, TitleFont).Width)
		If PanelWidth > MyTarget.Width - 4 Then PanelWidth = MyTarget.Width - 4
		
		Dim PanelHeight As Integer = CInt(PanelWidth * 3 / 2)
		If PanelHeight > MyTarget.Height - 2 * TitleFont.Height Then PanelHeight = MyTarget.Height - 2 * TitleFont.Height
		If iPreviewMode = drPrevType.drPrint Then PanelHeight = PanelHeight - PrintTableHeight
		
		' Every vertical position below is a multiple of this; a 600 px panel gives CInt(9.375) =
		' 9.
		Dim RowHeight As Integer = CInt(PanelHeight / 64)
		Dim Col, Row As Integer
		
		' The drawn panel is 8 px narrower and 12 px shorter than the computed size, centred
		' across the target and pushed down 1.8 title heights.
		Dim Panel As MyBox
		Panel.Width = PanelWidth - 8
		Panel.Height = PanelHeight - 12
		Panel.Left = CInt((MyTarget.Width - Panel.Width) / 2)
		Panel.Top = CInt(1.8 * TitleFont.Height)
		
		ctlGraphics.FillRectangle(PanelBrush, Panel.Left, Panel.Top, Panel.Width, Panel.Height)
		ctlGraphics.DrawRectangle(FramePen, Panel.Left, Panel.Top, Panel.Width, Panel.Height)
		ctlGraphics.DrawRectangle(BorderPen, Panel.Left + 2, Panel.Top + 2, Panel.Width - 4, Panel.Height - 4)
		
		TextOffset = CInt((PanelWidth - ctlGraphics.MeasureString(sText, TitleFont).Width) / 2)
		ctlGraphics.DrawString(sText, TitleFont, TextBrush, Panel.Left + TextOffset, Panel.Top + RowHeight)
		
		Dim Cell As MyBox
		' The frequency cell takes 60% and the Cal cell 24% of the panel width, starting 8% in, so
		' this row ends at 92%, the same right edge as the cable table.
		Cell.Left = CInt(Panel.Left + 0.08 * Panel.Width)
		Cell.Top = Panel.Top + 5 * RowHeight
		Cell.Height = 3 * RowHeight
		Cell.Width = CInt(0.6 * Panel.Width)
		DrawTextBox(FreqText, Cell, 1, CInt(LabelScale * FontScale))
		
		Cell.Left += Cell.Width
		Cell.Width = CInt(0.24 * Panel.Width)
		DrawTextBox(CalText, Cell, 1, CInt(LabelScale * FontScale))
		
		Cell.Left = CInt(Panel.Left + 0.08 * Panel.Width)
		Cell.Top = Panel.Top + 9 * RowHeight
		Cell.Width = CInt(0.28 * Panel.Width)
		sText = "Reference (REL)"
		DrawTextBox(sText, Cell, 1, CInt(LabelScale * FontScale))
		
		' Return measurements show the return reference values; any other type shows the insertion
		' reference amplitude and phase. The label and each value cell are 28% wide.
		If MyData.MeasurementType = "Return" Then
			If MyData.MeasurementFormat = "dB" Or True Then
				Cell.Left += Cell.Width
				sText = ExtractParameter(TraceData, "VVM_RETURN_REF_AMP", 1, 1, "dB")
				DrawTextBox(sText, Cell, 1, CInt(LabelScale * FontScale))
				Cell.Left += Cell.Width
				sText = ExtractParameter(TraceData, "VVM_RETURN_REF_PHASE", 1, 0.001, "deg")
				DrawTextBox(sText, Cell, 1, CInt(LabelScale * FontScale))
			ElseIf MyData.MeasurementFormat = "VSWR" Then
				Cell.Left += Cell.Width
				Cell.Width *= 2
				sText = ExtractParameter(TraceData, "VVM_RETURN_REF_VSWR", 1, 0.001, "VSWR")
				DrawTextBox(sText, Cell, 1, CInt(LabelScale * FontScale))
			Else
				Cell.Left += Cell.Width
				sText = ExtractParameter(TraceData, "VVM_RETURN_REF_REAL", 1, 0.001, "Ohms")
				DrawTextBox(sText, Cell, 1, CInt(LabelScale * FontScale))
				Cell.Left += Cell.Width
				sText = "j" & ExtractParameter(TraceData, "VVM_RETURN_REF_IMAG", 1, 0.001, "Ohms")
				DrawTextBox(sText, Cell, 1, CInt(LabelScale * FontScale))
			End If
		Else
			Cell.Left += Cell.Width
			sText = ExtractParameter(TraceData, "VVM_INSERTION_REF_AMP", 1, 1, "dB")
			DrawTextBox(sText, Cell, 1, CInt(LabelScale * FontScale))
			Cell.Left += Cell.Width
			sText = ExtractParameter(TraceData, "VVM_INSERTION_REF_PHASE", 1, 0.001, "deg")
			DrawTextBox(sText, Cell, 1, CInt(LabelScale * FontScale))
		End If
		
		' Row 0 holds the headers and rows 1 to 12 the cables. Only rows up to CableCount are
		' filled and drawn, so rows 6 to 12 stay unused in the five-cable layout.
		Dim CableTable(,) As String = {{"Cable", "Amp", "REL Amp", "Phase", "REL Phase"}, _
			{"1", "", "", "", ""}, {"2", "", "", "", ""}, {"3", "", "", "", ""}, {"4", "", "", "", ""}, _
			{"5", "", "", "", ""}, {"6", "", "", "", ""}, {"7", "", "", "", ""}, {"8", "", "", "", ""}, _
			{"9", "", "", "", ""}, {"10", "", "", "", ""}, {"11", "", "", "", ""}, {"12", "", "", "", ""}}
		
		For Row = 1 To CableCount
			' Column 1 holds the amplitude and column 3 the phase. Phase is read with the same
			' 0.001 argument and "deg" unit as the reference phase above.
			CableTable(Row, 1) = ExtractParameter(TraceData, "VVM_AMP_" & Row.ToString(), 1, 1, "dB")
			CableTable(Row, 3) = ExtractParameter(TraceData, "VVM_PHASE_" & Row.ToString(), 1, 0.001, "deg")
		Next
		
		' The REL columns stay empty strings unless relative mode is on, so their boxes are still
		' drawn, only blank.
		If MyData.VVMRelative Then
			For Row = 1 To CableCount
				CableTable(Row, 2) = ExtractParameter(TraceData, "VVM_DELTA_AMP_" & Row.ToString(), 1, 1, "dB")
				CableTable(Row, 4) = ExtractParameter(TraceData, "VVM_DELTA_PHASE_" & Row.ToString(), 1, 0.001, "deg")
			Next
		End If
		
		' The loop below adds Cell.Height before each row, so the header starts at row 13 or 14.
		' Twelve cables take 13 × 3 = 39 rows and end at row 52; five take 6 × 4 = 24 and end at
		' row 38.
		Cell.Top = Panel.Top + 10 * RowHeight
		If ExtendedTable Then
			Cell.Height = 3 * RowHeight
		Else
			Cell.Height = 4 * RowHeight
		End If
		' Five columns at 16.8% each span 84%, from 8% to 92% of the panel width.
		Cell.Width = CInt(0.168 * Panel.Width)
		
		For Row = 0 To CableCount
			Cell.Left = CInt(Panel.Left + 0.08 * Panel.Width)
			Cell.Top += Cell.Height
			For Col = 0 To 4
				' In VB a True comparison converts to -1. Data cells therefore get alignment 1 -
				' (-1) = 2, which is right-aligned, while the header row and the cable-number
				' column get 1, which is centred.
				DrawTextBox(CableTable(Row, Col), Cell, 1 - CInt(Row > 0 And Col > 0), CInt(TableScale * FontScale))
				Cell.Left += Cell.Width
			Next
		Next
		
		' The footer row goes directly under the last table row in two 42% cells; its format cell
		' always reads dB.
		Cell.Left = CInt(Panel.Left + 0.08 * Panel.Width)
		Cell.Top += Cell.Height
		Cell.Width = CInt(0.42 * Panel.Width)
		sText = "Type: " & MyData.MeasurementType
		DrawTextBox(sText, Cell, 1, CInt(TableScale * FontScale))
		
		Cell.Left += Cell.Width
		sText = "Format: dB"
		DrawTextBox(sText, Cell, 1, CInt(TableScale * FontScale))
		
		TitleFont.Dispose()
		TextBrush.Dispose()
		FramePen.Dispose()
		BorderPen.Dispose()
		PanelBrush.Dispose()
	End Sub
	
	''' <summary>
	''' Fills a white box, gives it a double border, and writes the text in Times New Roman at
	''' FontSize points. Alignment 1 centres the text and 2 right-aligns it 4 px from the edge; any
	''' other value leaves it 4 px from the left. In a 100 px box, 60 px of text starts at 20
	''' centred or 36 right-aligned.
	''' </summary>
	Private Sub DrawTextBox(Text As String, bBox As MyBox, Alignment As Integer, FontSize As Integer)
		Dim BackBrush As SolidBrush = New SolidBrush(Color.White)
		Dim TextBrush As SolidBrush = New SolidBrush(Color.Black)
		Dim OuterPen As Pen = New Pen(Color.WhiteSmoke, 2)
		Dim InnerPen As Pen = New Pen(Color.Gray, 1)
		Dim TextFont As Font = New Font("Times New Roman", FontSize)
		' The previous clip is saved so that clipping to this box does not cut off whatever is
		' drawn after it.
		Dim OldClip As Region = ctlGraphics.Clip
		
		ctlGraphics.FillRectangle(BackBrush, bBox.Left, bBox.Top, bBox.Width, bBox.Height)
		ctlGraphics.DrawRectangle(OuterPen, bBox.Left, bBox.Top, bBox.Width, bBox.Height)
		ctlGraphics.DrawRectangle(InnerPen, bBox.Left + 1, bBox.Top + 1, bBox.Width - 2, bBox.Height - 2)
		
		Dim OffsetX As Integer = 4
		Dim OffsetY As Integer = CInt((bBox.Height - ctlGraphics.MeasureString(Text, TextFont).Height) / 2)
		
		If Alignment = 1 Then
			OffsetX = CInt((bBox.Width - ctlGraphics.MeasureString(Text, TextFont).Width) / 2)
		ElseIf Alignment = 2 Then
			OffsetX = CInt(bBox.Width - ctlGraphics.MeasureString(Text, TextFont).Width - 4)
		End If
		' Text wider than the box would get a negative offset; the clamp starts it 3 px in, and
		' the clip below cuts off the overflow.
		If OffsetX < 3 Then OffsetX = 3
		
		ctlGraphics.SetClip(New Rectangle(bBox.Left + 2, bBox.Top + 2, bBox.Width - 4, bBox.Height - 4))
		ctlGraphics.DrawString(Text, TextFont, TextBrush, bBox.Left + OffsetX, bBox.Top + OffsetY)
		ctlGraphics.Clip = OldClip
		
		BackBrush.Dispose()
		TextBrush.Dispose()
		OuterPen.Dispose()
		InnerPen.Dispose()
		TextFont.Dispose()
	End Sub
	
	Private Sub DrawPowerMonitor()
		Dim FontScale As Single = GetFontScale()
		Dim BigFont As Font = New Font("Arial", 2 * FontScale)
		Dim MidFont As Font = New Font("Tahoma", CSng(1.5 * FontScale))
		Dim SmallFont As Font = New Font("Tahoma", FontScale)
		Dim TextBrush As SolidBrush = New SolidBrush(cTextColor)
		Dim FramePen As Pen = New Pen(Color.WhiteSmoke, 3)
		Dim BorderPen As Pen = New Pen(Color.Gray, 1)
		Dim FillBrush As SolidBrush = New SolidBrush(Color.Teal)
		Dim TickPen As Pen = New Pen(Color.LightGreen, 1)
		Dim OffsetX, OffsetY As Integer
		
		' The relative and zero flags count as on when the field reads "0", while the two unit
		' flags count as on when theirs read "1".
		Dim RelativeOn As Boolean = ExtractParameter(TraceData, "PM_RELATIVE", 0, 1, "") = "0"
		Dim ZeroOn As Boolean = ExtractParameter(TraceData, "PM_ZERO", 0, 1, "") = "0"
		Dim WattUnits As Boolean = ExtractParameter(TraceData, "PM_DBMUNITS", 0, 1, "") = "1"
		Dim DbUnits As Boolean = ExtractParameter(TraceData, "PM_DBUNITS", 0, 1, "") = "1"
		Dim PowerData As Double = rVal(ExtractParameter(TraceData, "PM_DATA", -1, 1, ""))
		
		Dim ValueText, UnitText, UnitName As String
		Dim ScaleMin, ScaleMax As Single
		
		' Checked in order, relative with the dB flag shows percent on a -100 to 1000 scale, and
		' plain relative shows dB on ±100. The watt flag shows a power-of-ten prefix, and anything
		' else shows dBm on ±100. A dB-type raw value of -23500 displays as -23.5.
		If RelativeOn And DbUnits Then
			ValueText = Format(PowerData / 1000, "#0.0")
			UnitText = "%"
			UnitName = "Percent"
			ScaleMin = -100
			ScaleMax = 1000
		ElseIf RelativeOn Then
			ValueText = Format(PowerData / 1000, "#0.0")
			UnitText = "dB"
			UnitName = "dB"
			ScaleMin = -100
			ScaleMax = 100
		ElseIf WattUnits Then
			' The raw value picks the prefix: below 1e4 it is divided by 10 and shown in nW, below
			' 1e7 divided by 1e4 in uW, below 1e10 divided by 1e7 in mW, and otherwise in W. Raw
			' 25000 shows as 2.500 uW, and the 0 to 1000 gauge scale applies to that shown number.
			If PowerData < 10000 Then
				ValueText = Format(PowerData / 10, "#0.000")
				UnitText = "nW"
			ElseIf PowerData < 10000000.0 Then
				ValueText = Format(PowerData / 10000, "#0.000")
				UnitText = "uW"
			ElseIf PowerData < 10000000000.0 Then
				ValueText = Format(PowerData / 10000000.0, "#0.000")
				UnitText = "mW"
			Else
				ValueText = Format(PowerData / 10000000000.0, "#0.000")
				UnitText = "W"
			End If
			UnitName = "Watts"
			ScaleMin = 0
			ScaleMax = 1000
		Else
			ValueText = Format(PowerData / 1000, "#0.0")
			UnitText = "dBm"
			UnitName = "dBm"
			ScaleMin = -100
			ScaleMax = 100
		End If
		
		' The gauge value is parsed back from the formatted text, so it carries the same rounding
		' and unit prefix as the reading.
		Dim BarValue As Single = CSng(Val(ValueText))
		ValueText = ValueText & " " & UnitText
		
		Dim BarWidth As Single
		Dim sText As String = "POWER MONITOR"
		
		' The panel is square and twice the title width, clamped like the VVM panel. With 24 rows
		' it has the title on row 1, the reading on rows 4 to 10, the gauge on rows 13 to 15 and
		' the settings on rows 18 to 22.
		Dim PanelWidth As Integer = CInt(2 * ctlGraphics.MeasureString(sText, BigFont).Width)
		If PanelWidth > MyTarget.Width - 4 Then PanelWidth = MyTarget.Width - 4
		
		Dim PanelHeight As Integer = PanelWidth
		If PanelHeight > MyTarget.Height - 2 * BigFont.Height Then PanelHeight = MyTarget.Height - 2 * BigFont.Height
		If iPreviewMode = drPrevType.drPrint Then PanelHeight = PanelHeight - PrintTableHeight
		
		Dim RowHeight As Integer = CInt(PanelHeight / 24)
		
		Dim Panel As MyBox
		Panel.Width = PanelWidth
		Panel.Height = PanelHeight
		Panel.Left = CInt((MyTarget.Width - Panel.Width) / 2)
		Panel.Top = 2 * BigFont.Height
		
		ctlGraphics.FillRectangle(FillBrush, Panel.Left, Panel.Top, Panel.Width, Panel.Height)
		ctlGraphics.DrawRectangle(FramePen, Panel.Left, Panel.Top, Panel.Width, Panel.Height)
		ctlGraphics.DrawRectangle(BorderPen, Panel.Left + 2, Panel.Top + 2, Panel.Width - 4, Panel.Height - 4)
		
		OffsetX = CInt((PanelWidth - ctlGraphics.MeasureString(sText, BigFont).Width) / 2)
		ctlGraphics.DrawString(sText, BigFont, TextBrush, Panel.Left + OffsetX, Panel.Top + RowHeight)
		
		' reading display
		Dim Area As MyBox
		Area.Left = CInt(Panel.Left + 0.05 * Panel.Width)
		Area.Top = Panel.Top + 4 * RowHeight
		Area.Height = 6 * RowHeight
		Area.Width = CInt(0.9 * Panel.Width)
		
		FillBrush.Color = Color.White
		TextBrush.Color = Color.DarkBlue
		ctlGraphics.FillRectangle(FillBrush, Area.Left, Area.Top, Area.Width, Area.Height)
		ctlGraphics.DrawRectangle(FramePen, Area.Left, Area.Top, Area.Width, Area.Height)
		ctlGraphics.DrawRectangle(BorderPen, Area.Left + 2, Area.Top + 2, Area.Width - 4, Area.Height - 4)
		
		OffsetX = CInt((Area.Width - ctlGraphics.MeasureString(ValueText, BigFont).Width) / 2)
		OffsetY = CInt((Area.Height - ctlGraphics.MeasureString(ValueText, BigFont).Height) / 2)
		ctlGraphics.DrawString(ValueText, BigFont, TextBrush, Area.Left + OffsetX, Area.Top + OffsetY)
		
		' bar gauge
		Area.Left = CInt(Panel.Left + 0.1 * Panel.Width)
		Area.Top = Panel.Top + 13 * RowHeight
		Area.Height = 2 * RowHeight
		Area.Width = CInt(0.8 * Panel.Width)
		BarWidth = CSng(0.95 * Area.Width)
		
		FillBrush.Color = Color.White
		ctlGraphics.FillRectangle(FillBrush, Area.Left, Area.Top, Area.Width, Area.Height)
		
		TextBrush.Color = Color.DarkRed
		' Clamping keeps the fill inside the scale. A 0 W reading on the 0 to 1000 scale, for
		' example, fills only the left margin.
		If BarValue < ScaleMin Then BarValue = ScaleMin
		If BarValue > ScaleMax Then BarValue = ScaleMax
		' The fill starts at the area's left edge, so it includes the 2.5% margin before the scale
		' begins. With a 400 px area the bar is 380 px, and -50 dBm fills 10 + 50 × 380 / 200 =
		' 105 px.
		OffsetX = CInt((Area.Width - BarWidth) / 2 + (BarValue - ScaleMin) * BarWidth / (ScaleMax - ScaleMin))
		ctlGraphics.FillRectangle(TextBrush, Area.Left, Area.Top, OffsetX, Area.Height)
		
		TextBrush.Color = Color.LightGreen
		' The unit text is centred over the bar, on top of the fill just drawn.
		OffsetX = CInt((Area.Width - ctlGraphics.MeasureString(UnitText, MidFont).Width) / 2)
		OffsetY = CInt((Area.Height - ctlGraphics.MeasureString(UnitText, MidFont).Height) / 2)
		ctlGraphics.DrawString(UnitText, MidFont, TextBrush, Area.Left + OffsetX, Area.Top + OffsetY)
		
		Dim Tick As Integer
		Dim TickTop As Integer = Area.Top + 2 * RowHeight + 5
		Dim TickLength As Integer
		Dim TickCount As Integer = 0
		
		' Ticks step through a tenth of the range, 20 for ±100 and 110 for percent, giving 11
		' ticks. Since True converts to -1, ticks 0, 5 and 10 are 2 + 5 = 7 px long and the rest
		' are 2 px; for ±100 the long ticks sit at -100, 0 and +100.
		For Tick = CInt(ScaleMin) To CInt(ScaleMax) Step CInt((ScaleMax - ScaleMin) / 10)
			OffsetX = CInt(Area.Left + Area.Width / 2 - BarWidth / 2 + (Tick - ScaleMin) * BarWidth / (ScaleMax - ScaleMin))
			TickLength = 2 - 5 * CInt(TickCount Mod 5 = 0)
			ctlGraphics.DrawLine(TickPen, OffsetX, TickTop, OffsetX, TickTop + TickLength)
			TickCount += 1
		Next
		
		' The end labels are centred under the two ends of the scale; the "+" in the max format is
		' a literal sign.
		sText = Format(ScaleMin, "#0")
		OffsetX = CInt((Area.Width - BarWidth - ctlGraphics.MeasureString(sText, SmallFont).Width) / 2)
		ctlGraphics.DrawString(sText, SmallFont, TextBrush, Area.Left + OffsetX, TickTop + 7)
		
		sText = Format(ScaleMax, "+#0")
		OffsetX = CInt((Area.Width + BarWidth - ctlGraphics.MeasureString(sText, SmallFont).Width) / 2)
		ctlGraphics.DrawString(sText, SmallFont, TextBrush, Area.Left + OffsetX, TickTop + 7)
		
		' The frame is redrawn after the fill and text so that the border stays on top of the bar.
		ctlGraphics.DrawRectangle(FramePen, Area.Left, Area.Top, Area.Width, Area.Height)
		ctlGraphics.DrawRectangle(BorderPen, Area.Left + 2, Area.Top + 2, Area.Width - 4, Area.Height - 4)
		
		' settings display
		Area.Left = CInt(Panel.Left + 0.05 * Panel.Width)
		Area.Top = Panel.Top + 18 * RowHeight
		Area.Height = 4 * RowHeight
		Area.Width = CInt(0.9 * Panel.Width)
		
		FillBrush.Color = Color.White
		TextBrush.Color = Color.DarkBlue
		ctlGraphics.FillRectangle(FillBrush, Area.Left, Area.Top, Area.Width, Area.Height)
		ctlGraphics.DrawRectangle(FramePen, Area.Left, Area.Top, Area.Width, Area.Height)
		ctlGraphics.DrawRectangle(BorderPen, Area.Left + 2, Area.Top + 2, Area.Width - 4, Area.Height - 4)
		
		' The settings area holds two lines centred at its quarter and three-quarter heights. The
		' left items are inset 8 px, and the right items end flush with the area's right edge.
		OffsetY = CInt(Area.Height / 4 - MidFont.Height / 2)
		ctlGraphics.DrawString("Units: " & UnitName, MidFont, TextBrush, Area.Left + 8, Area.Top + OffsetY)
		
		sText = "Offset: " & ExtractParameter(TraceData, "PM_OFFSET", 3, 0.001, "dB")
		OffsetX = CInt(Area.Width - ctlGraphics.MeasureString(sText, MidFont).Width)
		ctlGraphics.DrawString(sText, MidFont, TextBrush, Area.Left + OffsetX, Area.Top + OffsetY)
		
		OffsetY = CInt(3 * Area.Height / 4 - MidFont.Height / 2)
		' Negating the converted Boolean passes 1 for on and 0 for off.
		sText = "Relative Power: " & OnOff(-CShort(RelativeOn))
		ctlGraphics.DrawString(sText, MidFont, TextBrush, Area.Left + 8, Area.Top + OffsetY)
		
		sText = "Zero: " & OnOff(-CShort(ZeroOn))
		OffsetX = CInt(Area.Width - ctlGraphics.MeasureString(sText, MidFont).Width)
		ctlGraphics.DrawString(sText, MidFont, TextBrush, Area.Left + OffsetX, Area.Top + OffsetY)
		
		BigFont.Dispose()
		MidFont.Dispose()
		SmallFont.Dispose()
		TextBrush.Dispose()
		FillBrush.Dispose()
		FramePen.Dispose()
		BorderPen.Dispose()
		TickPen.Dispose()
	End Sub
	
	
	''' <summary>
	''' Smith graph types go to the Smith chart and any other known type to the linear graph;
	''' Unknown draws nothing.
	''' </summary>
	Private Sub DrawData(WhichBox As Integer)
		If GraphBoxes(WhichBox).GraphType = DrawModes.Smith Then
			DrawSmithChart(WhichBox)
		ElseIf GraphBoxes(WhichBox).GraphType <> DrawModes.Unknown Then 
			DrawLinearGraph(WhichBox)
		End If
	End Sub
	
	''' <summary>
	''' Returns the pixel height of the parameter strip drawn at the bottom of the control. In
	''' real-time, print or preview mode 3 it draws nothing and returns 0.
	''' </summary>
	Private Function DrawSummary(AddSummary As Boolean, AddDevice As Boolean, ByRef gBox As GraphBox, Optional Invert As Boolean = False) As Integer
		Dim HeightDelta As Integer
		
		HeightDelta = 0
		
		If iPreviewMode = drPrevType.drRealTime Or iPreviewMode = drPrevType.drPrint Or iPreviewMode = 3 Then
			DrawSummary = HeightDelta
			Exit Function
		End If

        Dim infoText As String
		infoText = "Measurement Parameters"
		
		If AddSummary Then infoText = infoText & vbCrLf & TraceInfo()
		If AddDevice Then infoText = infoText & vbCrLf & DeviceInfo()
		
		
		' A single pass turns each double break into one. Three breaks in a row still leave two,
		' because the replacement does not rescan its own output.
		infoText = Replace(infoText, vbCrLf & vbCrLf, vbCrLf)
		
		' These shared colour fields are set on every call, so each summary draw changes them for
		' code that runs after it.
		If Not Invert Then
			InvertedColor = Color.White
			TableColor = Color.Black
		Else
			InvertedColor = Color.Black
			TableColor = Color.White
		End If
		
		Dim tBrush As SolidBrush = New SolidBrush(InvertedColor)
		Dim tFont As Font = New Font("Arial", GetFontScale(), FontStyle.Regular)
		
		Dim Clen As Integer
		
		Clen = ctlBitmap.Width
		
		' UBound gives the line count minus one; for 5 lines that is Int(4 / 2 + 1.5) = 3 text
		' heights plus 6 px.
		HeightDelta = CInt(Int(UBound(Split(infoText, vbCrLf)) / 2 + 1.5) * ctlGraphics.MeasureString("Hy", tFont).Height + 6)
		
		Dim tBox As MyBox
		' The strip sits flush with the bottom of the control, taking its width from the bitmap
		' less 3 px on each side.
		tBox.Top = Me.Height - HeightDelta
		tBox.Left = 3
		tBox.Width = Clen - 6
		tBox.Height = HeightDelta
		
		
		' erase text area:
		ctlGraphics.FillRectangle(tBrush, tBox.Left, tBox.Top, tBox.Width, tBox.Height)
		
		
		' The text is drawn only after the box is filled, so earlier content under the strip does
		' not show through.
		BMPTable(ctlGraphics, tFont, tBox, infoText)
		
		tFont.Dispose()
		tBrush.Dispose()
		DrawSummary = HeightDelta
	End Function
	
	
End Class
