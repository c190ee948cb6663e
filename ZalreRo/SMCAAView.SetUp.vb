' Chooses a colour scheme, lays out up to four graph boxes inside a target rectangle, and draws
' the measurement view into an off-screen bitmap. SetUpControl runs first: it sets colours for the
' preview mode, creates ctlBitmap and ctlGraphics, reserves vertical space for titles and marker
' rows, and splits the remaining area among the active boxes. It then hands off to the
' complex-mode drawers or to DrawData for each box. DrawSmithChart is one such drawer and needs
' ctlGraphics to exist already. GetYValue reads a trace value at a frequency or distance, and
' SetData resets each box's axis limits to their defaults.
Option Strict Off
Option Explicit On

Imports TraceEdit
Imports Raptor
Imports System.Numerics
Imports System.Drawing.Printing

Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Off-screen drawing surface, created again at the target's size on each layout pass that gets
    ''' past the minimum-size check; ctlGraphics draws into it.
    ''' </summary>
    Private ctlBitmap As Bitmap
    Private ctlGraphics As Graphics
    ''' <summary>
    ''' Caller-supplied overrides for trace, background and text colours; while one of them is
    ''' Color.Empty the scheme's default colour is used instead.
    ''' </summary>
    Private TraceAColor As Color
    Private ChildWindowBackClr As Color
    Private ChangeTextClr As Color
    ''' <summary>
    ''' Rectangle the whole view is laid out in. Preview copies the control's own bounds into it,
    ''' real-time mode fixes it at 220 by 220... no, at 220 by 180, and the other modes leave it as
    ''' it was.
    ''' </summary>
    Private MyTarget As MyBox

    ''' <summary>
    ''' Computes the layout and draws everything; the colour and size work must come before the
    ''' bitmap is created, and the bitmap must exist before any text is measured.
    ''' </summary>
    Private Sub SetUpControl()
        Dim PlotSpacing As Short = 8
        Dim FontScale As Single = GetFontScale()
        Dim Font1 = New Font("Arial", FontScale)
        Dim Font2 = New Font("Arial", 1.4 * FontScale)
        Dim iRows, i As Integer
        Dim PlotArea As MyBox
        ' Top edge of the plot area, starting from an 8 px margin; text lines are added to it
        ' below.
        Dim iTop As Long = 8

        ' In print mode only a monochrome page gets a new scheme; colour printing keeps whatever
        ' colours are already set.
        If iPreviewMode = drPrevType.drPrint Then
            If Not MyDoc.DefaultPageSettings.Color Then
                cGridColor = Color.FromArgb(100, 100, 100) 'Grid Lines
                cBackground = If(ChildWindowBackClr.IsEmpty = False, ChildWindowBackClr, Color.White)
                cPlotFrame = Color.Black
                cTextColor = If(ChangeTextClr.IsEmpty = False, ChangeTextClr, Color.Black)
                cDataLine = If(TraceAColor.IsEmpty = False, TraceAColor, Color.Black)
                cTableFore = Color.Black 'Table text and grid lines

                cTableBack = Color.FromArgb(228, 228, 228) 'Table back color
                cTableHilite = Color.Black
                cLimitLines = Color.Turquoise
                cMarkerColor = Color.FromArgb(0, 255, 0) '"Chartreuse"
                Overlays(0).cColor = Color.LightGreen
                Overlays(1).cColor = Color.Turquoise
                Overlays(2).cColor = Color.LightCoral
                Overlays(3).cColor = Color.Chartreuse
                Overlays(4).cColor = Color.Orange
            End If
        Else
            cGridColor = Color.FromArgb(160, 160, 160)
            cBackground = If(ChildWindowBackClr.IsEmpty = False, ChildWindowBackClr, Color.Black)
            cPlotFrame = Color.WhiteSmoke
            cTextColor = If(ChangeTextClr.IsEmpty = False, ChangeTextClr, Color.White)
            cDataLine = If(TraceAColor.IsEmpty = False, TraceAColor, Color.Yellow)
            cTableFore = Color.Black 'Table text and grid lines
            cTableBack = Color.FromArgb(154, 255, 245) 'Table back color
            cTableHilite = Color.Red
            cLimitLines = Color.Turquoise
            cMarkerColor = Color.FromArgb(0, 255, 0) '"Chartreuse"
            Overlays(0).cColor = Color.LightGreen
            Overlays(1).cColor = Color.Turquoise
            Overlays(2).cColor = Color.LightCoral
            Overlays(3).cColor = Color.DarkGoldenrod
            Overlays(4).cColor = Color.Orange
            ' Preview sizes the target from the control itself; real-time uses a fixed small
            ' canvas with font scale 2.
            If iPreviewMode = drPrevType.drPreview Then
                MyTarget.Left = Left
                MyTarget.Top = Top
                MyTarget.Width = Width
                MyTarget.Height = Height
            ElseIf iPreviewMode = drPrevType.drRealTime Then
                MyTarget.Left = 0
                MyTarget.Top = 0
                MyTarget.Width = 220
                MyTarget.Height = 180
                iFontSize = 2
                FontScale = 2
            Else
                cTableFore = Color.White 'Table text and grid lines
                cTableBack = Color.FromArgb(35, 35, 35) 'Table back color
            End If
        End If

        BackColor = cBackground
        ' A target of 10 px or less in either dimension ends the method before a bitmap is made,
        ' so the fonts are disposed here because the disposal further down is skipped.
        If MyTarget.Width <= 10 Or MyTarget.Height <= 10 Then
            Font2.Dispose()
            Font1.Dispose()
            Exit Sub
        End If

        ctlBitmap = New Bitmap(MyTarget.Width, MyTarget.Height)
        ctlGraphics = Graphics.FromImage(ctlBitmap)

        ' CInt(True) is -1 in VB, so subtracting it counts the boxes whose GraphType is above
        ' Unknown; for example, three configured boxes give BoxCount 3.
        BoxCount = 0
        For i = 0 To UBound(GraphBoxes)
            BoxCount -= CInt(GraphBoxes(i).GraphType > DrawModes.Unknown)
        Next

        ' The marker table needs the table flag and also either a single box or AppVersion 5.0 or
        ' later.
        Dim bShowMarkerData As Boolean = ((BoxCount = 1) Or (AppVersion >= 5.0)) And bShowMarkerTable

        Dim iTextHent As Integer
        ' In real-time mode FontScale was changed to 2 after Font1 was built, so Font1 is rebuilt
        ' before the text height is measured.
        If iPreviewMode = drPrevType.drRealTime Then
            Font1.Dispose()
            Font1 = New Font("Arial", FontScale)
            ' "Hy" covers both ascender and descender, so its height is one full text line; the
            ' Single result is converted to Integer.
            iTextHent = ctlGraphics.MeasureString("Hy", Font1).Height
        Else
            iTextHent = ctlGraphics.MeasureString("Hy", Font1).Height
        End If

        ' The title and the subtitle each take one text line, and one further line is always
        ' reserved under them.
        If sTitle > "" Then iTop = iTop + iTextHent
        If sSubtitle > "" Then iTop = iTop + iTextHent
        iTop = iTop + iTextHent
        PlotArea.Top = iTop
        PlotArea.Left = PlotSpacing
        ' 6 px bottom margin; in print mode PrintTableRows text lines are also kept for the
        ' printed table.
        PlotArea.Height = MyTarget.Height - PlotArea.Top - 6
        If iPreviewMode = drPrevType.drPrint Then PlotArea.Height -= (PrintTableRows * iTextHent)
        Dim markerOn As Boolean = False
        Dim deltaOn As Boolean = False

        ' iRows ends up as the highest enabled marker index plus 4. For example, markers 0 and 2
        ' switched on give iRows 6 and iMarkerRows 5.
        If bShowMarkerData Then
            iRows = 0
            For i = 0 To MarkerUbound
                ' Older versions test a flag bit in Markers, and only the newer per-channel
                ' MarkerList also reports delta markers; in the older branch deltaOn stays False.
                If (AppVersion < MarkerAppVersionCutoff) Then
                    markerOn = (MyData.Markers(i).State And MKR_FLAG_ON_OFF) > 0
                Else
                    markerOn = MyData.MarkerList(MyData.ActiveChannel).State(i).IsOn
                    deltaOn = MyData.MarkerList(MyData.ActiveChannel).DeltaState(i).IsOn
                End If

                If markerOn Or deltaOn Then
                    iRows = i + 4
                End If
            Next

            iMarkerRows = iRows - 1
            ' With no markers on, one table row is still kept (iRows 4). The clamp after it caps
            ' the table at 5 rows (iRows 6).
            If iMarkerRows = -1 Then
                iMarkerRows = 1
                iRows = 4
            End If
            If iMarkerRows > 5 Then
                iMarkerRows = 5
                iRows = 6
            End If
            ' Newer versions with several boxes adjust the row count per case, with separate
            ' tables for real-time and other modes. For example, with no markers iMarkerRows goes
            ' from 1 to 3 and iRows from 4 to 6.
            If (AppVersion >= MarkerAppVersionCutoff) And BoxCount > 1 Then
                If iPreviewMode = drPrevType.drRealTime Then
                    Select Case iMarkerRows
                        Case 1
                            iMarkerRows += 2
                            iRows += 2 'reshufled
                        Case 2
                            iMarkerRows += 1
                            iRows += 1
                        Case 3
                            iMarkerRows += 2
                            iRows += 2 'reshuffled
                        Case 4
                            iMarkerRows += 1
                            iRows += 1 'reshuffled
                        Case 5
                            iMarkerRows += 0
                            iRows += 0 'reshuffled
                        Case 6
                            iMarkerRows += 1
                            iRows += 1
                        Case 7
                            iMarkerRows += 1
                            iRows += 1
                        Case 8
                            iMarkerRows -= 1
                            iRows -= 1
                    End Select
                Else
                    Select Case iMarkerRows
                        Case 1
                            iMarkerRows += 2
                            iRows += 2 'reshufled
                        Case 2
                            iMarkerRows -= 3
                            iRows -= 3 'reshuffled
                        Case 3
                            iMarkerRows += 2
                            iRows += 2 'reshuffled
                        Case 4
                            iMarkerRows += 1
                            iRows += 1 'reshuffled
                        Case 5
                            iMarkerRows += 0
                            iRows += 0 'reshuffled
                        Case 6
                            iMarkerRows += 1
                            iRows += 1
                        Case 7
                            iMarkerRows += 1
                            iRows += 1
                        Case 8
                            iMarkerRows -= 3
                            iRows -= 3
                    End Select
                End If
            End If
            ' Printing reserves three more rows. Each row then costs one text height plus 6 px,
            ' plus 2 px overall: 6 rows at text height 14 remove 6*20+2 = 122 px.
            If iPreviewMode = drPrevType.drPrint Then iRows += 3
            PlotArea.Height -= ((iRows * (iTextHent + 6)) + 2)
        Else
            ' With no marker table, iMarkerRows is set to 8.
            iMarkerRows = 8
        End If

        ' 20 px right margin.
        PlotArea.Width = MyTarget.Width - PlotArea.Left - 20

        ' Boxes are placed only when the area exceeds 20 by 40 px; otherwise they keep their
        ' earlier locations and drawing still goes ahead.
        If PlotArea.Width > 20 And PlotArea.Height > 40 Then

            ' Placement: one box fills the area. Two boxes are stacked as top and bottom halves.
            ' Three put box 0 across the top and boxes 1 and 2 bottom-left and bottom-right. Four
            ' form a 2 by 2 grid. Right-hand boxes start half the width plus a 10 px gap from the
            ' left edge.
            GraphBoxes(0).Location.Top = PlotArea.Top
            GraphBoxes(0).Location.Left = PlotArea.Left
            GraphBoxes(0).Location.Width = PlotArea.Width
            GraphBoxes(0).Location.Height = PlotArea.Height
            If BoxCount > 1 Then GraphBoxes(0).Location.Height = PlotArea.Height / 2
            If BoxCount = 4 Then GraphBoxes(0).Location.Width = PlotArea.Width / 2
            GraphBoxes(1).Location.Top = PlotArea.Top + PlotArea.Height / 2
            GraphBoxes(1).Location.Height = PlotArea.Height / 2
            GraphBoxes(1).Location.Left = PlotArea.Left
            GraphBoxes(1).Location.Width = PlotArea.Width
            If BoxCount = 4 Then
                GraphBoxes(1).Location.Top = PlotArea.Top
                GraphBoxes(1).Location.Left += PlotArea.Width / 2 + 10
                GraphBoxes(1).Location.Width = PlotArea.Width / 2
            ElseIf BoxCount = 3 Then
                GraphBoxes(1).Location.Width = PlotArea.Width / 2
            End If
            GraphBoxes(2).Location.Top = PlotArea.Top + PlotArea.Height / 2
            GraphBoxes(2).Location.Height = PlotArea.Height / 2
            GraphBoxes(2).Location.Width = PlotArea.Width / 2
            GraphBoxes(2).Location.Left = PlotArea.Left
            If BoxCount = 3 Then
                GraphBoxes(2).Location.Left += PlotArea.Width / 2 + 10
            End If
            GraphBoxes(3).Location.Left = PlotArea.Left + PlotArea.Width / 2 + 10
            GraphBoxes(3).Location.Width = PlotArea.Width / 2
            GraphBoxes(3).Location.Top = PlotArea.Top + PlotArea.Height / 2
            GraphBoxes(3).Location.Height = PlotArea.Height / 2

            ' Each box gives up 2.25 text lines at its bottom; at text height 14 that is 31.5 px.
            GraphBoxes(0).Location.Height -= (2.25 * iTextHent)
            GraphBoxes(1).Location.Height -= (2.25 * iTextHent)
            GraphBoxes(2).Location.Height -= (2.25 * iTextHent)
            GraphBoxes(3).Location.Height -= (2.25 * iTextHent)

            ' Each box moves right by 5*FontScale and its width shrinks by the same amount, so its
            ' right edge stays where it was.
            GraphBoxes(0).Location.Left += 5 * FontScale
            GraphBoxes(1).Location.Left += 5 * FontScale
            GraphBoxes(2).Location.Left += 5 * FontScale
            GraphBoxes(3).Location.Left += 5 * FontScale

            GraphBoxes(0).Location.Width -= 5 * FontScale 'should be font size dependant
            GraphBoxes(1).Location.Width -= 5 * FontScale 'should be font size dependant
            GraphBoxes(2).Location.Width -= 5 * FontScale 'should be font size dependant
            GraphBoxes(3).Location.Width -= 5 * FontScale 'should be font size dependant
        End If
        Font2.Dispose()
        Font1.Dispose()

        ' Complex draw modes render the whole view themselves; otherwise DrawData is called for
        ' boxes 0 up to BoxCount-1.
        DrawBorder()
        If MyData.iDrawComplexMode = DrawModes.PowerMonitor Then
            DrawPowerMonitor()
        ElseIf MyData.iDrawComplexMode = DrawModes.VVM Then
            DrawVVM()
        ElseIf MyData.iDrawComplexMode = DrawModes.VVMTable Then
            DrawVVMTable()
        Else
            If BoxCount >= 1 Then DrawData(0)
            If BoxCount >= 2 Then DrawData(1)
            If BoxCount >= 3 Then DrawData(2)
            If BoxCount = 4 Then DrawData(3)
        End If
        'Draw Title
        DrawTitles(globalTitleColor, globalSubTitleColor)

        ' Only preview mode copies the finished bitmap to the screen from here.
        If iPreviewMode = drPrevType.drPreview Then
            RedrawBitmap()
        End If

        Focus()
    End Sub

    ''' <summary>
    ''' Resets every element of GraphBoxes to its default X and Y range, dropping any zoom or pan
    ''' held in MinX..MaxY.
    ''' </summary>
    Private Sub SetData()


        For i As Integer = 0 To UBound(GraphBoxes)
            GraphBoxes(i).MinX = GraphBoxes(i).DefMinX
            GraphBoxes(i).MaxX = GraphBoxes(i).DefMaxX
            GraphBoxes(i).MinY = GraphBoxes(i).DefMinY
            GraphBoxes(i).MaxY = GraphBoxes(i).DefMaxY
        Next

    End Sub
    ''' <summary>
    ''' The x value a is passed ByRef; in snap mode it is overwritten with the x of the chosen
    ''' sample. Frequency data is used unless a newer version is drawing a distance graph type,
    ''' which uses Distance instead.
    ''' </summary>
    Private Function GetYValue(ByRef gBox As GraphBox, ByRef a As Single,
                               Optional ByVal SnapToDataPoint As Boolean = False) As Single

        Dim N2 As Integer

        If SnapToDataPoint Then
            If AppVersion < 5.0 Or (AppVersion >= 5.0 And gBox.GraphType <> DrawModes.DistRL And gBox.GraphType <> DrawModes.DistSWR) Then
                ' Linear search for the first sample above a. The loop stops at the second-to-last
                ' index, so if no sample is above a, N2 ends at UBound.
                For N2 = 0 To UBound(MyData.Freq) - 1
                    If MyData.Freq(N2) > a Then Exit For
                Next
                ' Steps back one sample when the earlier one is nearer. With Freq 10, 20, 30: a =
                ' 18 stays on 20, but a = 14 moves to 10 because 4 < 6.
                If N2 > 0 Then
                    If Math.Abs(MyData.Freq(N2) - a) > Math.Abs(MyData.Freq(N2 - 1) - a) Then N2 -= 1
                End If
                a = CSng(MyData.Freq(N2))
                If gBox.YData Is Nothing Then
                    ' Y data is loaded on first use, so a box can be queried before it has been
                    ' drawn.
                    LoadYData(gBox.GraphType, MyData.S11Real, MyData.S11Img, gBox.YData, gBox.ZData, gBox, AppVersion)
                End If
            Else
                For N2 = 0 To UBound(MyData.Distance) - 1
                    If MyData.Distance(N2) > a Then Exit For
                Next
                If N2 > 0 Then
                    If Math.Abs(MyData.Distance(N2) - a) > Math.Abs(MyData.Distance(N2 - 1) - a) Then N2 -= 1
                End If
                a = CSng(MyData.Distance(N2))
                If gBox.YData Is Nothing Then
                    ' The distance branch loads from S11iRhoMag instead of S11Real.
                    LoadYData(gBox.GraphType, MyData.S11iRhoMag, MyData.S11Img, gBox.YData, gBox.ZData, gBox, AppVersion)
                End If
            End If
            ' Snap mode returns the stored sample at the chosen index, with no interpolation.
            GetYValue = CSng(gBox.YData(N2))
        Else
            If AppVersion < 5.0 Or (AppVersion >= 5.0 And gBox.GraphType <> DrawModes.DistRL And gBox.GraphType <> DrawModes.DistSWR) Then
                For N2 = 0 To UBound(MyData.Freq) - 1
                    If MyData.Freq(N2) > a Then Exit For
                Next
                ' The index is recomputed from StartFreq and Span, replacing the search result.
                ' With StartFreq 100, Span 100 and UBound 200, a = 150 gives N2 = 100. Linear
                ' interpolation then runs between samples N2-1 and N2.
                N2 = (a - MyData.StartFreq) / MyData.Span * UBound(MyData.Freq)
                ' If N2 is outside 1..UBound-1, nothing is assigned and the function returns
                ' Single's default of 0.
                If ((N2 > 0) And (N2 < UBound(MyData.Freq))) Then
                    GetYValue = CSng(gBox.YData(N2 - 1) + ((a - MyData.Freq(N2 - 1)) / (MyData.Freq(N2) - MyData.Freq(N2 - 1))) * (gBox.YData(N2) - gBox.YData(N2 - 1)))
                End If
            Else
                For N2 = 0 To UBound(MyData.Distance) - 1
                    If MyData.Distance(N2) > a Then Exit For
                Next
                ' Distance interpolation uses the searched index; at either end it returns the
                ' sample at N2 directly.
                If N2 > 0 And N2 < UBound(MyData.Distance) Then
                    GetYValue = CSng(gBox.YData(N2 - 1) + ((a - MyData.Distance(N2 - 1)) / (MyData.Distance(N2) - MyData.Distance(N2 - 1))) * (gBox.YData(N2) - gBox.YData(N2 - 1)))
                Else
                    GetYValue = CSng(gBox.YData(N2))
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Draws one box as a Smith chart: grid circles, overlays, the live trace, limit circles and
    ''' markers, all clipped to the box, then the frame and titles.
    ''' </summary>
    Private Sub DrawSmithChart(ByVal WhichBox As Integer)

        Dim Pen1 As New Pen(cGridColor, 1)
        Dim Pen2 As New Pen(cDataLine, 1)
        Dim Pen3 As New Pen(cActivePlotFrame, 2)
        Dim Br1 As New SolidBrush(cTextColor)
        Dim FontScale As Single = GetFontScale()
        Dim Font1 As New Font("Arial", FontScale)
        Dim J, N0 As Short
        Dim sMarkerLabel As String
        Dim X0 As Short
        Dim X1, Y1, OldX, OldY As Single
        Dim CenterX, CenterY, NormFact As Single
        Dim PlotArea As MyBox
        Dim SaveClip As Region
        Dim showOverlay(OverlayUBound) As Boolean
        Dim markerOn, deltaOn As Boolean
        Dim textH0, iRows As Integer
        Dim overlayReal, overlayImag As Double()
        Dim SizeF As SizeF

        PlotArea = GraphBoxes(WhichBox).Location
        ' Without a marker table, the summary height (halved when there are several boxes) is
        ' taken from the box. Boxes below the first row move up by that amount, and the change is
        ' written back to GraphBoxes.
        If Not bShowMarkerTable Then
            iRows = DrawSummary(True, True, GraphBoxes(WhichBox), False)
            If BoxCount > 1 Then iRows /= 2
            PlotArea.Height -= iRows
            GraphBoxes(WhichBox).Location.Height -= iRows
            If (WhichBox > 0 And BoxCount < 4) Or (WhichBox > 1 And BoxCount = 4) Then
                GraphBoxes(WhichBox).Location.Top -= iRows
                PlotArea.Top -= iRows
            End If
        ElseIf (BoxCount = 1 Or AppVersion >= 5.0) Then
            textH0 = 0
            If (BoxCount = 1 Or AppVersion >= 5.0) Then textH0 = DrawMarkerTable(GraphBoxes(WhichBox))
            PlotArea.Height += textH0
            GraphBoxes(WhichBox).Location.Height += textH0
            If (WhichBox > 0 And BoxCount < 4) Or (WhichBox > 1 And BoxCount = 4) Then
                PlotArea.Top += textH0
                GraphBoxes(WhichBox).Location.Top += textH0
            End If
        End If

        'Center
        CenterX = CSng(PlotArea.Left + (PlotArea.Width / 2) + MyData.SmithCenterX)
        ' The chart centre is the plot centre shifted by the user's SmithCenterX and SmithCenterY
        ' offsets; NormFact is pixels per unit of reflection coefficient.
        CenterY = CSng(PlotArea.Top + (PlotArea.Height / 2) + MyData.SmithCenterY)
        'NormFact (screen pixels per farfield unity)
        NormFact = SmithScale(PlotArea)

        'Set Clip Region to Draw Data within Graph Area
        SaveClip = ctlGraphics.Clip
        ' Clipping keeps the circles and traces inside the box; the saved clip is put back after
        ' the markers are drawn.
        ctlGraphics.SetClip(New Rectangle(PlotArea.Left, PlotArea.Top, PlotArea.Width, PlotArea.Height))

        'Draw the grid
        SmithCircle(PlotArea, 0.0F, True)
        ' Grid circles are drawn at fixed normalized values from 0 to 10; the 0 circle before this
        ' one is the only call passed True.
        SmithCircle(PlotArea, 0.1F, False)
        SmithCircle(PlotArea, 0.2F, False)
        SmithCircle(PlotArea, 0.35F, False)
        SmithCircle(PlotArea, 0.5F, False)
        SmithCircle(PlotArea, 0.7F, False)
        SmithCircle(PlotArea, 1.0F, False)
        SmithCircle(PlotArea, 1.5F, False)
        SmithCircle(PlotArea, 2.0F, False)
        SmithCircle(PlotArea, 3.0F, False)
        SmithCircle(PlotArea, 4.0F, False)
        SmithCircle(PlotArea, 6.0F, False)
        SmithCircle(PlotArea, 10.0F, False)

        'Draw up to five overlays
        For J = 0 To OverlayUBound
            ' Overlay data is loaded on first use; when LoadOverlayData returns False the overlay
            ' is skipped in this pass.
            showOverlay(J) = Overlays(J).bShowOverlay
            If showOverlay(J) And Overlays(J).HaveData = False Then showOverlay(J) = LoadOverlayData(MyData.iDrawComplexMode, Overlays(J), False)
            If showOverlay(J) Then
                overlayReal = Overlays(J).S11Real
                overlayImag = Overlays(J).S11Img
                Pen2.Color = Overlays(J).cColor
                ' Each point maps to x = CenterX + NormFact*real and y = CenterY - NormFact*imag,
                ' since screen y grows downward. With NormFact 100, the point 0.5 + j0.2 sits 50
                ' px right of and 20 px above the centre. Segments are drawn from the second point
                ' onward.
                For X0 = 0 To UBound(Overlays(J).Freq)
                    X1 = CSng(CenterX + NormFact * overlayReal(X0))
                    Y1 = CSng(CenterY - NormFact * overlayImag(X0))
                    If X0 > 0 Then ctlGraphics.DrawLine(Pen2, OldX, OldY, X1, Y1) 'draw
                    OldX = X1
                    OldY = Y1 'update
                Next
            End If
        Next

        'Draw the impedance data
        Pen2.Color = cDataLine
        ' Each point is in its own Try; if one throws, OldX and OldY keep the previous point, so
        ' the next segment bridges the skipped point.
        For X0 = 0 To UBound(MyData.S11Real)
            Try
                X1 = CSng(CenterX + NormFact * MyData.S11Real(X0))
                Y1 = CSng(CenterY - NormFact * MyData.S11Img(X0))
                If X0 > 0 Then ctlGraphics.DrawLine(Pen2, OldX, OldY, X1, Y1) 'draw
                OldX = X1
                OldY = Y1 'update
            Catch ex As Exception
            End Try

        Next


        'Draw the center Line
        Pen1.DashStyle = Drawing2D.DashStyle.Dot
        ' Dotted horizontal line across the unit circle through the centre.
        ctlGraphics.DrawLine(Pen1, CenterX - NormFact, CenterY, CenterX + NormFact, CenterY)

        'Draw the Limit Lines
        Pen2.Color = cLimitLines
        ' Limit circles have radius limit*NormFact. CInt(True) is -1, so the active limit line
        ' (ActiveSmithLine 1 or 2) is drawn 2 px wide and the other 1 px wide.
        If GraphBoxes(WhichBox).bShowLowerLimit Then
            Pen2.Width = 1 - CInt(GraphBoxes(WhichBox).ActiveSmithLine = 1)
            X1 = GraphBoxes(WhichBox).SmithLimitLine1 * NormFact
            Y1 = GraphBoxes(WhichBox).SmithLimitLine1 * NormFact
            ctlGraphics.DrawEllipse(Pen2, CenterX - X1, CenterY - Y1, 2 * X1, 2 * Y1)
        End If
        If GraphBoxes(WhichBox).bShowUpperLimit Then
            Pen2.Width = 1 - CInt(GraphBoxes(WhichBox).ActiveSmithLine = 2)
            X1 = GraphBoxes(WhichBox).SmithLimitLine2 * NormFact
            Y1 = GraphBoxes(WhichBox).SmithLimitLine2 * NormFact
            ctlGraphics.DrawEllipse(Pen2, CenterX - X1, CenterY - Y1, 2 * X1, 2 * Y1)
        End If

        'Draw the Markers
        markerOn = False
        ' Loops over eight marker slots; the active marker uses cMarkerActiveColor. In both
        ' version branches the position comes from Markers(N0).Point or DeltaMarkers(N0).Point as
        ' an index into the S11 arrays.
        deltaOn = False
        For N0 = 0 To 7
            If MyData.ActiveMarker = N0 Then Pen2.Color = cMarkerActiveColor Else Pen2.Color = cMarkerColor
            If AppVersion < MarkerAppVersionCutoff Then
                markerOn = (MyData.Markers(N0).State And MKR_FLAG_ON_OFF) > 0
            Else
                markerOn = MyData.MarkerList(MyData.ActiveChannel).State(N0).IsOn
            End If
            If markerOn Then
                X1 = CSng(CenterX + NormFact * MyData.S11Real(CInt(MyData.Markers(N0).Point)))
                Y1 = CSng(CenterY - NormFact * MyData.S11Img(CInt(MyData.Markers(N0).Point)))
                Pen2.Width = 3
                ' A 3 by 3 ellipse drawn with a 3 px pen.
                ctlGraphics.DrawEllipse(Pen2, X1 - 1, Y1 - 1, 3, 3) '1 = 3x3
            End If
            If AppVersion < MarkerAppVersionCutoff Then
                deltaOn = (MyData.DeltaMarkers(N0).State And MKR_FLAG_ON_OFF) > 0
            Else
                deltaOn = MyData.MarkerList(MyData.ActiveChannel).DeltaState(N0).IsOn
            End If
            If deltaOn Then
                X1 = CSng(CenterX + NormFact * MyData.S11Real(CInt(MyData.DeltaMarkers(N0).Point)))
                Y1 = CSng(CenterY - NormFact * MyData.S11Img(CInt(MyData.DeltaMarkers(N0).Point)))
                ' A delta marker is a triangle 8 px wide and 6 px tall; it is drawn 2 px wide only
                ' when delta mode is active and this slot is the active marker.
                Pen2.Width = 1 - CInt(MyData.bDeltaActive And MyData.ActiveMarker = N0)
                ctlGraphics.DrawLine(Pen2, X1 - 4, Y1 + 3, X1 + 4, Y1 + 3)
                ctlGraphics.DrawLine(Pen2, X1 + 4, Y1 + 3, X1, Y1 - 3)
                ctlGraphics.DrawLine(Pen2, X1, Y1 - 3, X1 - 4, Y1 + 3)
            End If
        Next

        'Restore Clip Region
        ctlGraphics.Clip = SaveClip

        ' The frame uses a solid pen. Only with several boxes does the active measurement get the
        ' thicker accent border and the " (ACTIVE)" suffix on its title.
        Pen1.Color = cPlotFrame
        Pen1.DashStyle = Drawing2D.DashStyle.Solid

        'a measurement is selected.
        If GraphBoxes(WhichBox).isActiveMeasurement And BoxCount > 1 Then
            'Draw the active border with an accent
            ctlGraphics.DrawRectangle(Pen3, PlotArea.Left, PlotArea.Top, PlotArea.Width, PlotArea.Height)
            DrawGraphTitles(DrawModesString(GraphBoxes(WhichBox).GraphType) & " (ACTIVE)", GraphBoxes(WhichBox))
        Else
            ctlGraphics.DrawRectangle(Pen1, PlotArea.Left, PlotArea.Top, PlotArea.Width, PlotArea.Height)
            DrawGraphTitles(DrawModesString(GraphBoxes(WhichBox).GraphType), GraphBoxes(WhichBox))
        End If
        'Draw Telemetry Mode
        If String.IsNullOrEmpty(sTitle) Or sTitle = "- -" Then sTitle = ModeString(MyData.FieldMenuMode, DrawModes.Smith)
        sMarkerLabel = ""
        SizeF = ctlGraphics.MeasureString(sMarkerLabel, Font1)
        textH0 = CInt(SizeF.Height)
        SizeF = ctlGraphics.MeasureString(sMarkerLabel, Font1)
        ' The label is right-aligned to the plot's right edge and placed one text height above the
        ' plot top.
        X0 = CShort(PlotArea.Left + PlotArea.Width - SizeF.Width)
        ctlGraphics.DrawString(sMarkerLabel, Font1, Br1, X0, PlotArea.Top - textH0)

        DrawCalibrationText(PlotArea)

        ' Every pen, brush and font created at the top of this method is disposed before it
        ' returns.
        Pen1.Dispose()
        Pen2.Dispose()
        Pen3.Dispose()
        Br1.Dispose()
        Font1.Dispose()

    End Sub


End Class
