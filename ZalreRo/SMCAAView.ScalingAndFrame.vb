' Handles mouse hit-testing of limit-line nodes and Smith-chart limit circles, turns limit lines
' into parameter text, maps values to graph-box pixels and back, and draws the frame, titles and a
' vector-voltmeter panel. All drawing goes to ctlGraphics, which wraps ctlBitmap; the Load handler
' creates both once, so they must exist before any Draw method runs. Paint only copies that bitmap
' to the screen. The hit tests and CreateLimitLines read node data from
' GraphBoxes(MyData.ActiveChannel) and use ScaleX/ScaleY to turn stored node values into pixel
' positions relative to the box.
Imports System.Threading
Imports System.Globalization

Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' MouseOverNode switches this tooltip on when the pointer is over a limit node and off when it
    ''' is not.
    ''' </summary>
    Friend WithEvents NodeTip As ToolTip



#Region "Mouse"
    ''' <summary>
    ''' Subtracts the box's Left/Top to make the pointer box-relative, then scales each upper (index
    ''' 0) and lower (index 1) node with ScaleX/ScaleY; a node is hit when both offsets are under 3
    ''' pixels. Node data comes from the active channel's box while the mapping uses gBox. The loops
    ''' keep running after a hit.
    ''' </summary>
    Private Function MouseOverNode(ByRef gBox As GraphBox, ByVal X As Integer, ByVal Y As Integer) As Boolean
        Dim bActive As Boolean = False
        Dim gClient As MyBox = gBox.Location
        Dim dX As Single = X - gClient.Left
        Dim dY As Single = Y - gClient.Top
        Dim iX As Integer
        Dim iY As Integer

        ' Limit lines
        Dim I As Short
        If GraphBoxes(MyData.ActiveChannel).bShowUpperLimit Then
            ' A node count of 0 gives an upper bound of -1, so the loop body is skipped. Example:
            ' dX=100, dY=40 and a node scaled to (98,41) gives offsets 2 and 1, both under 3, so
            ' it is a hit.
            For I = 0 To CShort(GraphBoxes(MyData.ActiveChannel).LimitNodeCount(0) - 1)
                Try
                    iX = ScaleX(GraphBoxes(MyData.ActiveChannel).LimitLines(0, 0, I), gBox)
                    iY = ScaleY(GraphBoxes(MyData.ActiveChannel).LimitLines(0, 1, I), gBox)
                    If (Math.Abs(dX - iX) < 3.0F And Math.Abs(dY - iY) < 3.0F) Then
                        bActive = True
                    End If
                Catch
                    bActive = False
                    Return bActive
                End Try
            Next

        End If

        If GraphBoxes(MyData.ActiveChannel).bShowLowerLimit Then
            For I = 0 To CShort(GraphBoxes(MyData.ActiveChannel).LimitNodeCount(1) - 1)
                Try
                    iX = ScaleX(GraphBoxes(MyData.ActiveChannel).LimitLines(1, 0, I), gBox)
                    iY = ScaleY(GraphBoxes(MyData.ActiveChannel).LimitLines(1, 1, I), gBox)
                    If (Math.Abs(dX - iX) < 3.0F And Math.Abs(dY - iY) < 3.0F) Then
                        bActive = True
                    End If
                Catch
                    bActive = False
                    Return bActive
                End Try
            Next

        End If

        NodeTip.Active = bActive
        Return bActive
    End Function

    ''' <summary>
    ''' Compares the pointer's distance from the box centre with the radius of each Smith limit
    ''' circle (limit value times SmithScale) and reports a hit within 3 pixels. It resets
    ''' ActiveSmithLine to -1 but never selects a line. Unlike MouseOverNode, it uses absolute
    ''' pointer coordinates.
    ''' </summary>
    Private Function MouseOverSmithNode(ByRef gBox As GraphBox, ByVal X As Integer, ByVal Y As Integer) As Boolean
        Dim bActive As Boolean = False
        Dim clientModeGB As MyBox = gBox.Location
        Dim Scale As Single = SmithScale(clientModeGB)
        Dim r As Integer
        Dim rl As Integer
        ' Example: Left=10 and Width=200 put the centre at cX=110.
        Dim cX As Single = CType(clientModeGB.Left + clientModeGB.Width / 2, Single)
        Dim cY As Single = CType(clientModeGB.Top + clientModeGB.Height / 2, Single)

        GraphBoxes(MyData.ActiveChannel).ActiveSmithLine = -1

        ' Check for limit lines
        If GraphBoxes(MyData.ActiveChannel).bShowSmithLimitLines Then
            If InBox(X, Y, clientModeGB) Then
                rl = CType(GraphBoxes(MyData.ActiveChannel).SmithLimitLine1 * Scale, Integer)
                ' Example: pointer (140,150) with centre (110,110) gives r=sqrt(900+1600)=50; a
                ' scaled radius of 52 differs by 2, so the first circle is hit.
                r = CType(Math.Sqrt((cX - X) ^ 2 + (cY - Y) ^ 2), Integer)
                If (Math.Abs(r - rl) < 3) Then
                    bActive = True
                Else
                    ' Check for second limit line
                    rl = CType(GraphBoxes(MyData.ActiveChannel).SmithLimitLine2 * Scale, Integer)
                    If (Math.Abs(r - rl) < 3) Then bActive = True
                End If

            End If
        End If

        Return bActive
    End Function

    ''' <summary>
    ''' Tests the stored press point DistX0/DistY0 rather than the current pointer. It sets
    ''' ActiveSmithLine to 1 for the first circle (only while the lower limit is shown) or 2 for the
    ''' second (only while the upper limit is shown), and returns whether a line was picked. The
    ''' first circle is tested first, so it wins when both radii are within 3 pixels.
    ''' </summary>
    Private Function PickupSmithLimitLine(ByRef gBox As GraphBox) As Boolean


        Dim clientModeGB As MyBox = gBox.Location
        Dim Scale As Single = SmithScale(clientModeGB)
        Dim r As Integer
        Dim rl As Integer
        Dim cX As Single = CType(gBox.Location.Left + gBox.Location.Width / 2, Single)
        Dim cY As Single = CType(gBox.Location.Top + gBox.Location.Height / 2, Single)

        ' Cleared first so that a miss leaves no line selected.
        GraphBoxes(MyData.ActiveChannel).ActiveSmithLine = -1

        ' Check for limit lines
        If GraphBoxes(MyData.ActiveChannel).bShowLowerLimit Or GraphBoxes(MyData.ActiveChannel).bShowUpperLimit Then
            If InBox(DistX0, DistY0, clientModeGB) Then
                rl = CType(GraphBoxes(MyData.ActiveChannel).SmithLimitLine1 * Scale, Integer)
                r = CType(Math.Sqrt((cX - DistX0) ^ 2 + (cY - DistY0) ^ 2), Integer)
                If (Math.Abs(r - rl) < 3 And GraphBoxes(MyData.ActiveChannel).bShowLowerLimit) Then
                    GraphBoxes(MyData.ActiveChannel).ActiveSmithLine = 1
                Else
                    ' Check for second limit line
                    rl = CType(GraphBoxes(MyData.ActiveChannel).SmithLimitLine2 * Scale, Integer)
                    If (Math.Abs(r - rl) < 3 And GraphBoxes(MyData.ActiveChannel).bShowUpperLimit) Then GraphBoxes(MyData.ActiveChannel).ActiveSmithLine = 2
                End If

            End If
        End If

        Return GraphBoxes(MyData.ActiveChannel).ActiveSmithLine > -1
    End Function
#End Region

#Region "Data Creation"

    ''' <summary>
    ''' Builds CRLF-separated key=value lines for the upper (nLine 0, suffix _UP) or lower (any
    ''' other value, _LO) limit line. It first sets or clears the limit flag in TraceData's
    ''' LIM_LFLAGS entry to match the line's visibility. It then copies flags, CURFRQ and CURMAG
    ''' from TraceData and appends the point count and per-node PFLAGS, FREQNC and MAGNTD entries.
    ''' </summary>
    Private Function CreateLimitLines(ByVal nLine As Short) As String
        Dim I As Integer
        Dim ParamData As String
        Dim Param As String
        Dim SType As String
        If nLine = 0 Then SType = "_UP" Else SType = "_LO"

        ' First make sure the SCPI PEAK LIMIT FLAG is enabled
        Param = "LIM_LFLAGS" & SType & "-1"
        ' Val of a missing or non-numeric entry yields 0, so the flags then start empty.
        Dim LFLAGS As Integer = Val(ExtractParameter(TraceData, Param, -1, 1, ""))
        If (nLine = 0 And GraphBoxes(MyData.ActiveChannel).bShowUpperLimit) Or (nLine = 1 And GraphBoxes(MyData.ActiveChannel).bShowLowerLimit) Then
            LFLAGS = LFLAGS Or LIMIT_FLAG_ON
        Else
            ' 251 keeps every bit of the low byte except the bit of value 4 and drops all higher
            ' bits.
            LFLAGS = LFLAGS And 251
        End If

        ' Must be written back before the next line reads it, so the output carries the updated
        ' flags.
        InsertParameter(TraceData, Param, Format(LFLAGS), False)

        ParamData = "LIM_LFLAGS" & SType & "-1" & "=" & ExtractParameter(TraceData, "LIM_LFLAGS" & SType & "-1", -1, 1, "") & vbCrLf
        ParamData = ParamData & "LIM_CURFRQ" & SType & "-1" & "=" & ExtractParameter(TraceData, "LIM_CURFRQ" & SType & "-1", -1, 1, "") & vbCrLf
        ParamData = ParamData & "LIM_CURMAG" & SType & "-1" & "=" & ExtractParameter(TraceData, "LIM_CURMAG" & SType & "-1", -1, 1, "") & vbCrLf

        ' Formatting with nfi keeps the number text independent of the thread culture.
        ParamData = ParamData & "LIM_NUMPTS" & SType & "-1" & "=" & GraphBoxes(MyData.ActiveChannel).LimitNodeCount(nLine).ToString(nfi) & vbCrLf
        For I = 0 To GraphBoxes(MyData.ActiveChannel).LimitNodeCount(nLine) - 1
            ' Example: node 2 of the upper line at frequency 1.5 yields "LIM_FREQNC_UP2=1.50"; the
            ' format gives at least two and at most ten decimals.
            Param = Format(I) & "="
            ParamData = ParamData & "LIM_PFLAGS" & SType & Param & "0" & vbCrLf
            ParamData = ParamData & "LIM_FREQNC" & SType & Param & GraphBoxes(MyData.ActiveChannel).LimitLines(nLine, 0, I).ToString("#0.00#######", nfi) & vbCrLf
            ParamData = ParamData & "LIM_MAGNTD" & SType & Param & GraphBoxes(MyData.ActiveChannel).LimitLines(nLine, 1, I).ToString("#0.00#######", nfi) & vbCrLf
        Next

        Return ParamData
    End Function

#End Region

#Region "Display"

#Region "Border Mapping"
    ''' <summary>
    ''' Maps [MinX,MaxX] linearly onto box-relative pixels 1 to Width-1. Example: MinX=0, MaxX=100,
    ''' Width=202 gives f=2, so 50 maps to 101.
    ''' </summary>
    Private Function ScaleX(ByVal XValue As Double, ByRef gBox As GraphBox) As Single
        Dim f As Double = (gBox.Location.Width - 2) / (gBox.MaxX - gBox.MinX)
        Dim g As Double = -gBox.MinX * f
        Return XValue * f + g + 1
    End Function
    ''' <summary>
    ''' Reverses ScaleX in Single precision. With the same numbers, pixel 101 gives (101-1-0)/2=50.
    ''' </summary>
    Private Function InverseX(ByVal XValue As Single, ByRef gBox As GraphBox) As Single
        Dim f As Single = ((gBox.Location.Width - 2) / (gBox.MaxX - gBox.MinX))
        Dim g As Single = -gBox.MinX * f
        Return (XValue - 1 - g) / f
    End Function
    ''' <summary>
    ''' Maps Y top-down, so MaxY lands on pixel 0 and MinY on Height. Example: MinY=-40, MaxY=0,
    ''' Height=200 maps -10 to (-10)*200/(-40)=50. A zero range returns 1. VSWR boxes first pull
    ''' out-of-range values one pixel's worth of data inside the range.
    ''' </summary>
    Private Function ScaleY(ByVal YValue As Single, ByRef gBox As GraphBox) As Single
        If gBox.GraphType = DrawModes.VSWR Then
            ' Data units per pixel. Example: a range of 20 over 200 pixels gives 0.1.
            Dim MyOffset As Single = (gBox.MaxY - gBox.MinY) / gBox.Location.Height
            If YValue > Math.Max(gBox.MaxY, gBox.MinY) Then YValue = gBox.MaxY - MyOffset
            If YValue < Math.Min(gBox.MinY, gBox.MaxY) Then YValue = gBox.MinY + MyOffset
        End If

        Dim f As Single
        If Math.Abs(gBox.MinY - gBox.MaxY) < Double.Epsilon Then
            f = 1
        Else
            f = (YValue - gBox.MaxY) * gBox.Location.Height / (gBox.MinY - gBox.MaxY)
        End If
        Return f
    End Function
    ''' <summary>
    ''' Same top-down mapping for an explicit height and range. Here every graph type is clamped,
    ''' and the inward step is one data unit instead of one pixel.
    ''' </summary>
    Private Function ScaleY(ByVal YValue As Single, ByVal Height As Single, ByVal MinY As Single, ByVal MaxY As Single) As Single
        ' Returns Y scaled to fit within height

        If YValue > Math.Max(MaxY, MinY) Then YValue = MaxY - 1.0F
        If YValue < Math.Min(MinY, MaxY) Then YValue = MinY + 1.0F
        Dim f As Single = (YValue - MaxY) * Height / (MinY - MaxY)
        Return f
    End Function
    ''' <summary>
    ''' Reverses ScaleY without clamping. In the ScaleY example, pixel 50 gives 50*(-40)/200+0=-10.
    ''' </summary>
    Private Function InverseY(ByVal YValue As Single, ByRef gBox As GraphBox) As Single
        Dim f As Single = YValue * (gBox.MinY - gBox.MaxY) / gBox.Location.Height + gBox.MaxY
        Return f
    End Function

#End Region

    ''' <summary>
    ''' Setting en-US makes later number formatting and Val/parsing on this thread use '.' as the
    ''' decimal separator. The static flag allocates the bitmap only once, so its size stays at the
    ''' control's size at first load.
    ''' </summary>
    Private Sub Grapher_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Static loadedOK As Boolean

        Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")

        If Not loadedOK Then
            ctlBitmap = New Bitmap(Me.Width, Me.Height)
            ctlGraphics = Graphics.FromImage(ctlBitmap)
            loadedOK = True
        End If
    End Sub
    ''' <summary>
    ''' Shows whatever was last drawn into ctlBitmap; nothing is rendered here.
    ''' </summary>
    Private Sub Grapher_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        e.Graphics.DrawImage(ctlBitmap, 0, 0)
    End Sub

    ''' <summary>
    ''' Clears the whole bitmap to cBackground, so it must run before the other Draw methods. It
    ''' then draws a 3-pixel top and left edge and doubled 1-pixel right and bottom edges sized from
    ''' MyTarget. Both pens are recoloured white, so cTextColor has no visible effect here.
    ''' </summary>
    Private Sub DrawBorder()

        Dim myPen1 As Pen = New Pen(cTextColor, 1.0F)
        Dim myPen3 As Pen = New Pen(cTextColor, 3.0F)
        myPen1.Color = Color.White
        myPen3.Color = Color.White
        ctlGraphics.Clear(cBackground)

        Dim Lft As Integer = 0
        Dim Top As Integer = 0
        Dim Wth As Integer = MyTarget.Width - 1
        Dim Hdt As Integer = MyTarget.Height - 1

        ctlGraphics.DrawLine(myPen3, Lft, Top, Wth, Top) ' Top White
        ctlGraphics.DrawLine(myPen3, Lft, Hdt, Lft, Top) ' left White
        ctlGraphics.DrawLine(myPen1, Wth, Top, Wth, Hdt)
        ctlGraphics.DrawLine(myPen1, Wth - 1, Top + 1, Wth - 1, Hdt)
        ctlGraphics.DrawLine(myPen1, Wth, Hdt, Lft, Hdt)
        ctlGraphics.DrawLine(myPen1, Wth, Hdt - 1, Lft + 1, Hdt - 1)

        myPen1.Dispose()
        myPen3.Dispose()
    End Sub

    ''' <summary>
    ''' Centres the title and subtitle across MyTarget, records their rectangles in
    ''' titleBox/subTitleBox, and draws the view mode in white at the top right. Colour precedence:
    ''' the parameter colours, then the print override (white on colour pages, black otherwise),
    ''' then ChangeTextClr, which wins whenever it is not empty.
    ''' </summary>
    Private Sub DrawTitles(ByVal titleTextColor As Color, ByVal subTitleTextColor As Color)
        Dim FontScale As Single = GetFontScale()
        Dim smallFont As Font = New Font("Arial", CSng(0.9 * FontScale))
        Dim subTitleFont As Font = New Font("Arial", CSng(1.2 * FontScale))
        Dim titleFont As Font = New Font("Arial", CSng(1.4 * FontScale))
        Dim titleBrush As SolidBrush = New SolidBrush(titleTextColor)
        Dim subTitleBrush As SolidBrush = New SolidBrush(subTitleTextColor)

        If iPreviewMode = drPrevType.drPrint And MyDoc.DefaultPageSettings.Color Then
            titleBrush.Color = Color.White
            subTitleBrush.Color = Color.White
        ElseIf iPreviewMode = drPrevType.drPrint Then
            titleBrush.Color = Color.Black
            subTitleBrush.Color = Color.Black
        End If

        If Not ChangeTextClr.IsEmpty Then
            titleBrush.Color = ChangeTextClr
            subTitleBrush.Color = ChangeTextClr
        End If

        Dim X As Integer = CInt((MyTarget.Width - ctlGraphics.MeasureString(sTitle, titleFont).Width) / 2)
        ctlGraphics.DrawString(sTitle, titleFont, titleBrush, X, 2)
        titleBox = New Rectangle(X, 2, Convert.ToInt32(ctlGraphics.MeasureString(sTitle, titleFont).Width), Convert.ToInt32(ctlGraphics.MeasureString(sTitle, titleFont).Height - 1))

        X = CInt((MyTarget.Width - ctlGraphics.MeasureString(sSubtitle, subTitleFont).Width) / 2)
        ' The subtitle starts 2 pixels below the title's measured height.
        Dim Y As Integer = CInt(ctlGraphics.MeasureString(sTitle, titleFont).Height + 2)
        ctlGraphics.DrawString(sSubtitle, subTitleFont, subTitleBrush, X, Y)
        ' The stored rectangle sits one pixel lower than the drawn subtitle text.
        subTitleBox = New Rectangle(X, Y + 1, Convert.ToInt32(ctlGraphics.MeasureString(sSubtitle, subTitleFont).Width), Convert.ToInt32(ctlGraphics.MeasureString(sSubtitle, subTitleFont).Height))

        X = CInt(MyTarget.Width - ctlGraphics.MeasureString(sViewMode, smallFont).Width - 4)
        Y = CInt(ctlGraphics.MeasureString(sViewMode, smallFont).Height / 2)
        ctlGraphics.DrawString(sViewMode, smallFont, Brushes.White, X, Y)

        subTitleFont.Dispose()
        titleBrush.Dispose()
        subTitleBrush.Dispose()
        titleFont.Dispose()
        smallFont.Dispose()
    End Sub

    ''' <summary>
    ''' Right-aligns the text with the box's right edge and places it 2 pixels above the box top.
    ''' </summary>
    Private Sub DrawGraphTitles(ByVal text As String, ByRef gBox As GraphBox)
        Dim FontScale As Single = GetFontScale()
        Dim smallFont As Font = New Font("Arial", CSng(0.9 * FontScale))
        Dim textBrush As SolidBrush = New SolidBrush(cTextColor)

        Dim X As Single = gBox.Location.Left + gBox.Location.Width - ctlGraphics.MeasureString(text, smallFont).Width
        Dim Y As Single = gBox.Location.Top - ctlGraphics.MeasureString(text, smallFont).Height - 2
        ctlGraphics.DrawString(text, smallFont, textBrush, X, Y)

        smallFont.Dispose()
        textBrush.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a teal panel centred horizontally two font heights down. Its width is twice the
    ''' heading width, capped by the control; its height is square unless capped, and is reduced by
    ''' PrintTableHeight when printing. The panel is split into 24 rows with sections at row 1
    ''' (heading), rows 3–5 (frequency and cal), 8–12 (measurement), 15–17 (reference) and 20–22
    ''' (type and format). All values come from TraceData.
    ''' </summary>
    Private Sub DrawVVM()
        Dim FontScale As Single = GetFontScale()
        Dim bigFont As Font = New Font("Arial", 2.0F * FontScale)
        Dim textBrush As SolidBrush = New SolidBrush(cTextColor)
        Dim outerPen As Pen = New Pen(Color.WhiteSmoke, 3.0F)
        Dim innerPen As Pen = New Pen(Color.Gray, 1.0F)
        Dim panelBrush As SolidBrush = New SolidBrush(Color.Teal)
        Dim offsetX As Integer

        Dim sFreq As String = "Frequency: " & ScaleFreq(CSng(rVal(ExtractParameter(TraceData, "VVM_CW_FREQ", -1, 1, ""))), DrawModes.VVM, 3)
        Dim sCal As String = "Cal: " & OnOff(CSng(Val(ExtractParameter(TraceData, "CAL_STATUS", -1, 1, ""))))
        Dim sText As String = "VECTOR VOLTMETER"

        Dim panelWidth As Integer = CInt(2 * ctlGraphics.MeasureString(sText, bigFont).Width)
        If panelWidth > MyTarget.Width - 4 Then panelWidth = MyTarget.Width - 4
        Dim panelHeight As Integer = panelWidth
        If panelHeight > MyTarget.Height - 2 * bigFont.Height Then panelHeight = MyTarget.Height - 2 * bigFont.Height
        If iPreviewMode = drPrevType.drPrint Then panelHeight -= PrintTableHeight

        ' Example: panelHeight 480 gives rowHeight 20, so the measurement row starts 160 pixels
        ' down and is 100 high.
        Dim rowHeight As Integer = CInt(panelHeight / 24)

        Dim panel As New MyBox
        panel.Width = panelWidth
        panel.Height = panelHeight
        panel.Left = CInt((MyTarget.Width - panel.Width) / 2)
        panel.Top = 2 * bigFont.Height

        ctlGraphics.FillRectangle(panelBrush, panel.Left, panel.Top, panel.Width, panel.Height)
        ctlGraphics.DrawRectangle(outerPen, panel.Left, panel.Top, panel.Width, panel.Height)
        ctlGraphics.DrawRectangle(innerPen, panel.Left + 2, panel.Top + 2, panel.Width - 4, panel.Height - 4)

        offsetX = CInt((panelWidth - ctlGraphics.MeasureString(sText, bigFont).Width) / 2)
        ctlGraphics.DrawString(sText, bigFont, textBrush, panel.Left + offsetX, panel.Top + rowHeight)

        ' Frequency and calibration row
        Dim box As MyBox
        ' 0.6 plus 0.24 equals the two 0.42 columns used below, leaving a 0.08 margin on each
        ' side.
        box.Left = CInt(panel.Left + 0.08 * panel.Width)
        box.Top = panel.Top + 3 * rowHeight
        box.Height = 3 * rowHeight
        box.Width = CInt(0.6 * panel.Width)
        DrawTextBox(sFreq, box, 1, CInt(1.6 * FontScale))
        box.Left += box.Width
        box.Width = CInt(0.24 * panel.Width)
        DrawTextBox(sCal, box, 1, CInt(1.6 * FontScale))

        ' Measured value
        If MyData.MeasurementFormat = "dB" Then
            box.Left = CInt(panel.Left + 0.08 * panel.Width)
            box.Top = panel.Top + 8 * rowHeight
            box.Height = 5 * rowHeight
            box.Width = CInt(0.42 * panel.Width)
            sText = ExtractParameter(TraceData, "VVM_CW_AMP", 1, 1, "dB")
            DrawTextBox(sText, box, 1, CInt(2 * FontScale))
            box.Left += box.Width
            sText = ExtractParameter(TraceData, "VVM_CW_PHASE", 1, 0.001, "deg")
            DrawTextBox(sText, box, 1, CInt(2 * FontScale))
        ElseIf MyData.MeasurementFormat = "VSWR" Then
            box.Left = CInt(panel.Left + 0.08 * panel.Width)
            box.Top = panel.Top + 8 * rowHeight
            box.Height = 5 * rowHeight
            box.Width = CInt(0.84 * panel.Width)
            sText = ExtractParameter(TraceData, "VVM_CW_VSWR", 1, 0.001, "VSWR")
            DrawTextBox(sText, box, 1, CInt(2 * FontScale))
        Else
            box.Left = CInt(panel.Left + 0.08 * panel.Width)
            box.Top = panel.Top + 8 * rowHeight
            box.Height = 5 * rowHeight
            box.Width = CInt(0.42 * panel.Width)
            sText = ExtractParameter(TraceData, "VVM_CW_REAL", 1, 0.001, "Ohms")
            DrawTextBox(sText, box, 1, CInt(2 * FontScale))
            box.Left += box.Width
            sText = "j" & ExtractParameter(TraceData, "VVM_CW_IMAG", 1, 0.001, "Ohms")
            DrawTextBox(sText, box, 1, CInt(2 * FontScale))
        End If

        ' Reference row
        box.Left = CInt(panel.Left + 0.08 * panel.Width)
        box.Top = panel.Top + 15 * rowHeight
        box.Height = 3 * rowHeight
        box.Width = CInt(0.28 * panel.Width)
        sText = "Reference (REL)"
        DrawTextBox(sText, box, 1, CInt(1.6 * FontScale))
        ' Any measurement type other than "Return" shows insertion amplitude and phase, whatever
        ' the format.
        If MyData.MeasurementType = "Return" Then
            If MyData.MeasurementFormat = "dB" Then
                box.Left += box.Width
                sText = ExtractParameter(TraceData, "VVM_RETURN_REF_AMP", 1, 1, "dB")
                DrawTextBox(sText, box, 1, CInt(1.6 * FontScale))
                box.Left += box.Width
                sText = ExtractParameter(TraceData, "VVM_RETURN_REF_PHASE", 1, 0.001, "deg")
                DrawTextBox(sText, box, 1, CInt(1.6 * FontScale))
            ElseIf MyData.MeasurementFormat = "VSWR" Then
                box.Left += box.Width
                ' Doubling the width to 0.56 makes the label plus value span 0.84, matching the
                ' rows above.
                box.Width *= 2
                sText = ExtractParameter(TraceData, "VVM_RETURN_REF_VSWR", 1, 0.001, "VSWR")
                DrawTextBox(sText, box, 1, CInt(1.6 * FontScale))
            Else
                ' Three 0.28 columns fill the same 0.84 span.
                box.Left += box.Width
                sText = ExtractParameter(TraceData, "VVM_RETURN_REF_REAL", 1, 0.001, "Ohms")
                DrawTextBox(sText, box, 1, CInt(1.6 * FontScale))
                box.Left += box.Width
                sText = "j" & ExtractParameter(TraceData, "VVM_RETURN_REF_IMAG", 1, 0.001, "Ohms")
                DrawTextBox(sText, box, 1, CInt(1.6 * FontScale))
            End If
        Else
            box.Left += box.Width
            sText = ExtractParameter(TraceData, "VVM_INSERTION_REF_AMP", 1, 1, "dB")
            DrawTextBox(sText, box, 1, CInt(1.6 * FontScale))
            box.Left += box.Width
            sText = ExtractParameter(TraceData, "VVM_INSERTION_REF_PHASE", 1, 0.001, "deg")
            DrawTextBox(sText, box, 1, CInt(1.6 * FontScale))
        End If

        ' Type and format row
        box.Left = CInt(panel.Left + 0.08 * panel.Width)
        box.Top = panel.Top + 20 * rowHeight
        box.Height = 3 * rowHeight
        box.Width = CInt(0.42 * panel.Width)
        sText = "Type: " & MyData.MeasurementType
        DrawTextBox(sText, box, 1, CInt(1.6 * FontScale))
        box.Left += box.Width
        sText = "Format: " & MyData.MeasurementFormat
        DrawTextBox(sText, box, 1, CInt(1.6 * FontScale))

        ' Every font, brush and pen created here is disposed of, because each call makes new ones.
        bigFont.Dispose()
        textBrush.Dispose()
        outerPen.Dispose()
        innerPen.Dispose()
        panelBrush.Dispose()
    End Sub
#End Region

End Class
