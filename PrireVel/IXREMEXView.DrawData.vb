' Renders one frame of the trace display. DrawData paints the graph background and derives the
' drawn trace MyY from the raw MyZ samples. It writes per-trace center and span headers through
' WriteXLabel, then draws grid, overlays, ghost, secondary and main traces into formBitmap through
' formGraphics. That bitmap is copied onto ctlGraphics at GraphBox's corner, and markers are added
' on top. Lines drawn with formGraphics use ScaleX/ScaleY coordinates relative to GraphBox, while
' text on ctlGraphics adds GraphBox.Left itself. The header pass sets spanValue, which DrawXLabels
' reads to choose its label decimals, so the headers must run before the final DrawXLabels call.
Imports System.Math
Imports System.Net.Mail
Imports System.Windows.Forms.VisualStyles.VisualStyleElement
Imports Preset
Imports TraceEdit
Imports Checksum


Partial Public Class IXREMEXView
    Inherits UserControl

    ''' <summary>
    ''' Draw order sets stacking: overlays first, then the ghost trace, traces 2 to 6, and the main
    ''' trace last so it sits on top. Markers go on ctlGraphics after the bitmap is copied, so trace
    ''' lines never cover them.
    ''' </summary>
    Private Sub DrawData()

        ' LinePen is reused throughout: its color is switched for overlays and the ghost trace and
        ' restored before the main trace is drawn.
        Dim LinePen As New Pen(cDataLine, mPenWidth)
        Dim GridPen As New Pen(cGridColor, 1)
        Dim GraphBrush As New SolidBrush(cBackground)

        Dim x1, x2, y1, y2 As Single
        Dim i As Integer

        ' Five flags, index 0 to 4, one per overlay; True means that overlay is drawn this pass.
        Dim OvrTrace(4) As Boolean

        'Initialize a pen to draw the data
        If TraceAColor.IsEmpty = False Then LinePen.Color = TraceAColor

        ' When iPreviewMode is 2 and the print document's default page settings are not color, the
        ' main trace is forced to black. The same test is repeated later, after overlays and the
        ' ghost trace have recolored the pen.
        If iPreviewMode = 2 And MyDoc.DefaultPageSettings.Color = False Then
            LinePen.Color = Color.Black
        End If

        '***** Put the color only on the graphbox's background *****
        ctlGraphics.FillRectangle(GraphBrush, 2, GraphBox.Top, MyTarget.Width - 4, ParamBoxTop - GraphBox.Top)

        'Clear all remaining data from the screen
        formGraphics.Clear(Color.Transparent)
        ' With no data only the cleared background is shown; headers, grid and markers are all
        ' skipped.
        If HaveData = False Then
            Exit Sub
        End If


        'Save off the (possibly smoothed) TraceMath data
        MyY = MyZ.Clone

        ' MyZ keeps the untouched samples and MyY is the working copy that gets drawn. Trace math
        ' combines MyY point by point with overlay 0: mode 0 adds, mode 1 subtracts the overlay,
        ' and mode 2 takes overlay minus trace. With trace -50 and overlay -60, modes 0, 1 and 2
        ' give -110, 10 and -10. The loops run to UBound(MyZ), so the overlay's Y needs at least
        ' as many points.
        If bTraceMath = True Then
            LoadOverlayData(Overlays(0))
            Select Case iTraceMathMode
                Case 0
                    For i = 0 To UBound(MyZ)
                        MyY(i) += Overlays(0).Y(i)
                    Next
                Case 1
                    For i = 0 To UBound(MyZ)
                        MyY(i) -= Overlays(0).Y(i)
                    Next
                Case 2
                    For i = 0 To UBound(MyZ)
                        MyY(i) = Overlays(0).Y(i) - MyY(i)
                    Next
            End Select
            ' While trace math is on, every overlay flag is cleared, so no overlay is drawn and
            ' the smoothing branch below is skipped as well.
            For i = 0 To 4
                OvrTrace(i) = False 'Prevents Smoothing and other problems
            Next
        Else
            For i = 0 To 4
                ' An overlay marked for display but not yet loaded is loaded now.
                ' LoadOverlayData's result becomes the flag, so a failed load leaves that overlay
                ' undrawn.
                OvrTrace(i) = Overlays(i).bShowOverlay
                If OvrTrace(i) And Overlays(i).HaveData = False Then
                    OvrTrace(i) = LoadOverlayData(Overlays(i))
                End If
            Next
        End If

        'Write the Center Frequency and Span labels at the top of the graph.
        'Follow the priority laid out in ProcessXData.
        Dim headerRow As Int16 = 1
        ' Indexed by trace number minus one; trace 1 uses headerRow - 1, which is 0 at this point.
        Dim sLabels() As String = {"Trace 1: ", "Trace 2: ", "Trace 3: ", "Trace 4: ", "Trace 5: ", "Trace 6: "}

        'This was changed from If Span> 0 then
        'This is the zero span display header
        TraceStatus = GetTraceDisplayStatus()

        ' Zero span puts three labels on header row 1: center frequency at the left, span centered
        ' and sweep time at the right. spanValue is set to 0 and headerRow stays at 1.
        If ZeroSpan Then

            WriteXLabel(sLabels(headerRow - 1) & "Center Freq: " & ScaleFrequency(FreqCenter * 1000000, 3, False), -1, 0, 1, False)
            WriteXLabel("Span: " & ScaleFrequency(FreqSpan, -1, False), 0, 0, 1, False)
            WriteXLabel("Sweep Time: " & ScaleFrequency(ZeroSpanSweepTime, 4, ZeroSpan), 1, 0, 1, False)
            spanValue = 0
        Else
            ' This call runs before the header blocks below update spanValue, so it formats with
            ' the value left from the previous frame; the later call sees the fresh one.
            If bXGridLines = True Or bDrawXLabels = True Then
                DrawXLabels()
            End If
            ' TraceStatus is a bit mask from &H1 for trace 1 up to &H20 for trace 6. headerRow counts
            ' header rows below the graph, so each shown trace takes the next row.
            If MyX IsNot Nothing And (TraceStatus And AvailableTraces.Trace1) Then
                'Just display the label in the center of the graph
                If TraceCount = 1 Then
                    ' With one trace the header comes from the plotted range. MinX 100 and MaxX
                    ' 200 give a center of 150 and a span of 100, each multiplied by 1e6 before
                    ' ScaleFrequency formats it, and spanValue becomes 100000. The span label is
                    ' passed headerRow as its position, which is 1 here, so it is right-aligned.
                    WriteXLabel(sLabels(headerRow - 1) & "Center Freq: " & ScaleFrequency((MaxX + MinX) / 2 * 1.0E+06, -1, False), -1, 0, headerRow)
                    WriteXLabel("Span: " & ScaleFrequency((MaxX - MinX) * 1.0E+06, -1, False), headerRow, 0, 1)
                    ' If the calculation throws, spanValue becomes -1, which makes DrawXLabels
                    ' keep its default label format.
                    Try
                        spanValue = (MaxX - MinX) * 1000
                    Catch ex As Exception
                        spanValue = -1
                    End Try
                Else
                    ' With several traces the stored FreqCenter and FreqSpan are used instead. The
                    ' center label gets a color swatch when MyYPos selects trace 1.
                    WriteXLabel(sLabels(headerRow - 1) & "Center Freq: " & ScaleFrequency(FreqCenter * 1.0E+06, -1, False), -1, 0, headerRow, MyYPos = 1)
                    WriteXLabel("Span: " & ScaleFrequency(FreqSpan * 1.0E+06, -1, False), headerRow, 0, 1)
                    Try
                        spanValue = (FreqSpan * 1000)
                    Catch ex As Exception
                        spanValue = -1
                    End Try
                End If
                ' Moving to the next row only when trace 1 was labelled keeps shown traces on
                ' consecutive rows: with traces 1 and 3 shown, trace 3 lands on row 2.
                headerRow += 1
            Else
                ' Reached when MyX is Nothing or trace 1 is not shown. Labels appear only in the
                ' first case, using MaxX and MinX without the 1e6 factor, and headerRow is not
                ' advanced.
                If TraceStatus And AvailableTraces.Trace1 Then
                    WriteXLabel(sLabels(headerRow - 1) & "Center Freq: " & ScaleFrequency((MaxX + MinX) / 2, -1, False), -1, 0, headerRow)
                    WriteXLabel("Span: " & ScaleFrequency(MaxX - MinX * 1, -1, False), headerRow, 0, 1)
                End If

                ' spanValue is still refreshed from the plotted range even when no label is
                ' written.
                Try
                    spanValue = (MaxX - MinX) * 1000
                Catch ex As Exception
                    spanValue = -1
                End Try
            End If

        End If

        ' Traces 2 to 6 follow the same pattern. A header is written only when the trace's X array
        ' exists and its bit in TraceStatus is set, with center frequency at the left and span at
        ' the right on the current row. A swatch is added when MyYPos equals the trace number, and
        ' spanValue is overwritten with that trace's span times 1000, so the last shown trace
        ' decides spanValue.
        If MyX1 IsNot Nothing And (TraceStatus And AvailableTraces.Trace2) Then
            'Just display the label in the center of the graph
            Dim xSt = MyX1(0)
            Dim xSp = MyX1(UBound(MyX1))
            WriteXLabel(sLabels(1) & "Center Freq: " & ScaleFrequency(FreqCenter2 * 1.0E+06, -1, False), -1, 1, headerRow, MyYPos = 2)
            WriteXLabel("Span: " & ScaleFrequency(FreqSpan2 * 1.0E+06, -1, False), 1, 1, headerRow)
            Try
                spanValue = (FreqSpan2 * 1000)
            Catch ex As Exception
                spanValue = -1
            End Try
            headerRow += 1
        End If

        If MyX2 IsNot Nothing And (TraceStatus And AvailableTraces.Trace3) Then
            'Just display the label in the center of the graph
            Dim xSt = MyX2(0)
            Dim xSp = MyX2(UBound(MyX2))
            WriteXLabel(sLabels(2) & "Center Freq: " & ScaleFrequency(FreqCenter3 * 1.0E+06, -1, False), -1, 2, headerRow, MyYPos = 3)
            WriteXLabel("Span: " & ScaleFrequency(FreqSpan3 * 1.0E+06, -1, False), 1, 2, headerRow)
            Try
                spanValue = FreqSpan3 * 1000
            Catch ex As Exception
                spanValue = -1
            End Try
            headerRow += 1
        End If

        If MyX3 IsNot Nothing And (TraceStatus And AvailableTraces.Trace4) Then
            'Just display the label in the center of the graph
            Dim xSt = MyX3(0)
            Dim xSp = MyX3(UBound(MyX3))
            WriteXLabel(sLabels(3) & "Center Freq: " & ScaleFrequency(FreqCenter4 * 1.0E+06, -1, False), -1, 3, headerRow, MyYPos = 4)
            WriteXLabel("Span: " & ScaleFrequency(FreqSpan4 * 1.0E+06, -1, False), 1, 3, headerRow)
            Try
                spanValue = FreqSpan4 * 1000
            Catch ex As Exception
                spanValue = -1
            End Try
            headerRow += 1
        End If

        If MyX4 IsNot Nothing And (TraceStatus And AvailableTraces.Trace5) Then
            'Just display the label in the center of the graph
            Dim xSt = MyX4(0)
            Dim xSp = MyX4(UBound(MyX4))
            WriteXLabel(sLabels(4) & "Center Freq: " & ScaleFrequency(FreqCenter5 * 1.0E+06, -1, False), -1, 4, headerRow, MyYPos = 5)
            WriteXLabel("Span: " & ScaleFrequency(FreqSpan5 * 1.0E+06, -1, False), 1, 4, headerRow)
            Try
                spanValue = FreqSpan5 * 1000
            Catch ex As Exception
                spanValue = -1
            End Try
            headerRow += 1
        End If

        ' As the last header, trace 6 does not advance headerRow.
        If MyX5 IsNot Nothing And (TraceStatus And AvailableTraces.Trace6) Then
            'Just display the label in the center of the graph
            Dim xSt = MyX5(0)
            Dim xSp = MyX5(UBound(MyX5))
            WriteXLabel(sLabels(5) & "Center Freq: " & ScaleFrequency(FreqCenter6 * 1.0E+06, -1, False), -1, 5, headerRow, MyYPos = 6)
            WriteXLabel("Span: " & ScaleFrequency(FreqSpan6 * 1.0E+06, -1, False), 1, 5, headerRow)
            Try
                spanValue = FreqSpan6 * 1000
            Catch ex As Exception
                spanValue = -1
            End Try
        End If

        ' Grid lines and X labels are drawn here, after every header block has set spanValue.
        If bXGridLines = True Or bDrawXLabels = True Then
            DrawXLabels()
        End If

        DrawYLabels()

        If bMeasurementWindow Then DrawMeasurementWindow()

        DrawAnnotations()

        ' Overlay points are plotted against the main trace's MyX positions, one segment per pair
        ' of neighbouring points.
        For iOverlay As Int16 = 0 To 4
            If OvrTrace(iOverlay) Then
                'Ensure the proper color is in the pen
                LinePen.Color = Overlays(iOverlay).cColor
                For i = 0 To Overlays(iOverlay).X.Length - 2
                    ' A segment that fails to scale or index is skipped on its own; the rest of
                    ' the overlay is still drawn.
                    Try
                        x1 = ScaleX(MyX(i))
                        x2 = ScaleX(MyX(i + 1))
                        y1 = ScaleY(Overlays(iOverlay).Y(i), GraphBox)
                        y2 = ScaleY(Overlays(iOverlay).Y(i + 1), GraphBox)
                        formGraphics.DrawLine(LinePen, x1, y1, x2, y2)
                    Catch
                        'I really hate doing this, but it's needed here because it is possible for overlay traces 
                        'to be scaled different than the main traces and this causes conversion problems with the 
                        'scale function sometimes.
                    End Try
                Next
            End If
        Next

        DrawOverlayKey()

        ' Smoothing runs only without trace math. When the ghost option is on, the raw MyZ samples
        ' are drawn underneath in cGhostTrace so the processed trace can be compared with them.
        If bTraceSmoothing = True And bTraceMath = False Then
            SmoothData()
            DrawSmoothingText()
            'Now draw the original data in "ghost" mode
            If bShowGhostTrace Then
                LinePen.Color = cGhostTrace
                For i = 0 To UBound(MyX) - 1
                    Try
                        x1 = ScaleX(MyX(i))
                        y1 = ScaleY(MyZ(i), GraphBox)
                        x2 = ScaleX(MyX(i + 1))
                        y2 = ScaleY(MyZ(i + 1), GraphBox)
                        formGraphics.DrawLine(LinePen, x1, y1, x2, y2)
                    Catch
                    End Try
                Next
            End If
        Else
            ' Hides the smoothing caption whenever smoothing is not applied this frame.
            lblSmoothing.Visible = False
        End If

        ' The overlay and ghost passes changed the pen's color, so it is set back to the trace A
        ' color or the default before the main trace.
        If Not TraceAColor.IsEmpty Then
            LinePen.Color = TraceAColor
        Else
            'Reinitialize the pen to draw the data
            LinePen.Color = cDataLine
        End If

        If iPreviewMode = 2 And MyDoc.DefaultPageSettings.Color = False Then
            LinePen.Color = Color.Black
        End If

        'Draw the MyX1 and MyY1 data
        If MyX1 IsNot Nothing Then
            ' Each secondary trace gets a new pen colored by GetColor(MyYPos, n), with n from 2 to
            ' 6 for MyX1 to MyX5. Nothing is drawn while limitextension is set.
            For i = 0 To UBound(MyX1) - 1
                Try
                    x1 = ScaleX(MyX1(i))
                    y1 = ScaleY(MyY1(i), GraphBox)
                    x2 = ScaleX(MyX1(i + 1))
                    y2 = ScaleY(MyY1(i + 1), GraphBox)
                    If Not limitextension Then
                        Dim RefPen As New Pen(GetColor(MyYPos, 2), mPenWidth)
                        formGraphics.DrawLine(RefPen, x1, y1, x2, y2)
                    End If
                Catch
                End Try
            Next
        End If

        'Draw the MyX2 and MyY2 data
        If MyX2 IsNot Nothing Then
            For i = 0 To UBound(MyX2) - 1
                Try
                    x1 = ScaleX(MyX2(i))
                    y1 = ScaleY(MyY2(i), GraphBox)
                    x2 = ScaleX(MyX2(i + 1))
                    y2 = ScaleY(MyY2(i + 1), GraphBox)
                    If Not limitextension Then
                        Dim RefPen As New Pen(GetColor(MyYPos, 3), mPenWidth)
                        formGraphics.DrawLine(RefPen, x1, y1, x2, y2)
                    End If
                Catch
                End Try
            Next
        End If

        'Draw the MyX3 and MyY3 data
        If MyX3 IsNot Nothing Then
            For i = 0 To UBound(MyX3) - 1
                Try
                    x1 = ScaleX(MyX3(i))
                    y1 = ScaleY(MyY3(i), GraphBox)
                    x2 = ScaleX(MyX3(i + 1))
                    y2 = ScaleY(MyY3(i + 1), GraphBox)
                    If Not limitextension Then
                        Dim RefPen As New Pen(GetColor(MyYPos, 4), mPenWidth)
                        formGraphics.DrawLine(RefPen, x1, y1, x2, y2)
                    End If
                Catch
                End Try
            Next
        End If

        'Draw the MyX4 and MyY4 data
        If MyX4 IsNot Nothing Then
            For i = 0 To UBound(MyX4) - 1
                Try
                    x1 = ScaleX(MyX4(i))
                    y1 = ScaleY(MyY4(i), GraphBox)
                    x2 = ScaleX(MyX4(i + 1))
                    y2 = ScaleY(MyY4(i + 1), GraphBox)
                    If Not limitextension Then
                        Dim RefPen As New Pen(GetColor(MyYPos, 5), mPenWidth)
                        formGraphics.DrawLine(RefPen, x1, y1, x2, y2)
                    End If
                Catch
                End Try
            Next
        End If

        'Draw the MyX5 and MyY5 data
        If MyX5 IsNot Nothing Then
            For i = 0 To UBound(MyX5) - 1
                Try
                    x1 = ScaleX(MyX5(i))
                    y1 = ScaleY(MyY5(i), GraphBox)
                    x2 = ScaleX(MyX5(i + 1))
                    y2 = ScaleY(MyY5(i + 1), GraphBox)
                    If Not limitextension Then
                        Dim RefPen As New Pen(GetColor(MyYPos, 6), mPenWidth)
                        formGraphics.DrawLine(RefPen, x1, y1, x2, y2)
                    End If
                Catch
                End Try
            Next
        End If
        'Draw the data
        For i = 0 To UBound(MyX) - 1
            ' The main trace pairs MyX with the processed MyY. A single trace shown as trace 1
            ' keeps LinePen's color; otherwise GetColor(MyYPos, 1) recolors the pen.
            Try
                x1 = ScaleX(MyX(i))
                y1 = ScaleY(MyY(i), GraphBox)
                x2 = ScaleX(MyX(i + 1))
                y2 = ScaleY(MyY(i + 1), GraphBox)
                If Not limitextension Then
                    If TraceCount = 1 AndAlso MyYPos = 1 Then
                        formGraphics.DrawLine(LinePen, x1, y1, x2, y2)
                    Else
                        LinePen.Color = GetColor(MyYPos, 1)
                        formGraphics.DrawLine(LinePen, x1, y1, x2, y2)
                    End If
                End If

            Catch
            End Try
        Next

        DrawLimitLines()
        DrawSEMMask()

        ' The gating notice appears only when the GATE_SWEEP parameter reads as 1. It is written
        ' in red on ctlGraphics, 60 pixels in from GraphBox.Width and 30 pixels below a point one
        ' text height above the graph top.
        If rVal(ExtractParameter("GATE_SWEEP", -1, 1, "")) = 1 Then

            Dim GF = GetFontScale()
            Dim f As New Font("Arial", GF)
            Dim Gb = New SolidBrush(Color.Red)
            Dim textHeight = CInt(ctlGraphics.MeasureString("Gating is Active", f).Height)
            Dim xpos = GraphBox.Width - (60)
            Dim ypos = (GraphBox.Top - textHeight) + 30
            Dim GateText As String = "Gating is Active"
            ctlGraphics.DrawString(GateText, f, Gb, xpos, ypos)

        End If

        'Draw the form bitmap in the ctlGraphics
        ctlGraphics.DrawImage(formBitmap, GraphBox.Left, GraphBox.Top)
        ' The border is drawn after the bitmap copy so the trace lines cannot cover it.
        ctlGraphics.DrawRectangle(GridPen, GraphBox.Left, GraphBox.Top, GraphBox.Width, GraphBox.Height)

        ' Markers, the marker table and THD markers are added after the bitmap copy, so they sit
        ' above all trace lines.
        DrawMarkers()

        If bShowMarkerTable = True Then DrawMarkerTable()

        If ActiveMeasurement = MeasurementMode.THD Then
            DrawMarkers_THD()
        End If

        LinePen.Dispose()
        GridPen.Dispose()
        GraphBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Writes the name of each overlay that is both shown and loaded in one row, one text height
    ''' above GraphBox. Names run left to right in overlay order, each in that overlay's color.
    ''' </summary>
    Private Sub DrawOverlayKey()

        Dim sngFontsize As Single = GetFontScale()
        Dim f As New Font("Arial", sngFontsize)
        Dim b As New SolidBrush(cTextColor)
        Dim i As Int16
        ' Measuring text with a tall and a descending letter gives a full line height for placing
        ' the row.
        Dim CharHeight As Integer = ctlGraphics.MeasureString("Hy", f).Height

        Dim xpos As Integer = GraphBox.Left
        Dim ypos As Integer = GraphBox.Top - CharHeight

        For i = 0 To 4
            If Overlays(i).bShowOverlay And Overlays(i).HaveData Then
                'This bit of code will dispose the previous label text as it is the same as the file name, which
                'isn't always helpful.
                b.Color = Overlays(i).cColor
                Dim sName = StripBasefile(Overlays(i).Name, False)
                ctlGraphics.DrawString(sName, f, b, xpos, ypos)
                ' Each next name starts after this one's width plus four spaces.
                xpos = xpos + ctlGraphics.MeasureString(sName & "    ", f).Width
            End If
        Next

    End Sub

    ''' <summary>
    ''' Draws dotted vertical grid lines into formBitmap and frequency labels under GraphBox on
    ''' ctlGraphics. When a channel power width is set, it also draws dashed lines marking the
    ''' measurement channels.
    ''' </summary>
    Private Sub DrawXLabels()

        Dim GridPen As New Pen(cGridColor, 1)
        Dim sngFontsize As Single = GetFontScale()
        Dim f As New Font("Arial", sngFontsize)
        Dim b As New SolidBrush(cTextColor)
        Dim q As Double

        If iPreviewMode = 2 And MyDoc.DefaultPageSettings.Color = False Then
            b.Color = Color.Black
        End If

        GridPen.DashStyle = Drawing2D.DashStyle.Dot

        'StepFrequency divides the span into 10 division intervals.
        Dim StepFrequency As Double = (MaxX - MinX) / 10
        ' A span of zero or less gives no divisions, so nothing is drawn, channel markers
        ' included.
        If StepFrequency <= 0 Then Exit Sub

        ' The pixel rows of MinY and MaxY give each vertical line its top and bottom.
        Dim sStart As Single = ScaleY(MinY, GraphBox)
        Dim sStop As Single = ScaleY(MaxY, GraphBox)
        Dim ypos As Short
        'Changed to incude the characters in the lower baseline labels
        ypos = GraphBox.Top + GraphBox.Height + 2

        Dim sFormat, sLabel As String
        Dim xpos As Single
        Dim oversize As Boolean = False

        xpos = ScaleX(MaxX)

        'little bit of code to set the number of decimal places relative to the span
        sFormat = "#0.00"
        ' Decimals depend on the label value and spanValue, and -1 keeps the default. For MaxX 50
        ' with spanValue 5 the format is #0.00000, while any MaxX of 1000 or more gets six
        ' decimals.
        If spanValue > -1 Then
            If MaxX >= 1000 Then
                sFormat = "#0.000000"
            ElseIf spanValue < 10 And MaxX < 100 Then

                sFormat = "#0.00000"
            ElseIf spanValue < 100 And MaxX < 1000 Then

                sFormat = "#0.0000"
            ElseIf spanValue < 100 And MaxX < 10000 Then

                sFormat = "#0.000"
            End If
        End If

        sLabel = Format(MaxX, sFormat)
        'This code is needed to make sure that the labels to not overlap each other
        'By default if the span widgth is less than the actual span label widget then use the smaller
        'label config
        Dim labelWidth As Integer = (ctlGraphics.MeasureString(sLabel, f).Width + ctlGraphics.MeasureString(sLabel, f).Width * 0.25) * 9
        If GraphBox.Width < labelWidth Then

            oversize = True

        End If
        'we could use the standard logic here of the graphbox is < 800 pixels wide, it will use the small label 
        'format

        If oversize = True Then


            ' Starting one step in and stopping half a step short of MaxX gives nine interior grid
            ' lines without one at the right border, even when the repeated addition lands
            ' slightly off.
            For q = (MinX + StepFrequency) To (MaxX - StepFrequency / 2) Step StepFrequency
                xpos = ScaleX(q)

                If bXGridLines = True Then formGraphics.DrawLine(GridPen, xpos, sStart, xpos, sStop)


            Next
            'Do it again for the bigger labels
            StepFrequency = (MaxX - MinX) / 2
            ' In the reduced layout labels go only at MinX, the midpoint and MaxX, with the step
            ' set to half the span.
            For q = (MinX) To (MaxX) Step StepFrequency
                xpos = ScaleX(q)

                If bDrawXLabels Then
                    ' Each label picks its decimals from its own value by the same rules, starting
                    ' from three decimals instead of two.
                    sFormat = "#0.000"
                    If spanValue > -1 Then
                        If q >= 1000 Then
                            sFormat = "#0.000000"
                        ElseIf spanValue < 10 And q < 100 Then
                            sFormat = "#0.00000"
                        ElseIf spanValue < 100 And q < 1000 Then
                            sFormat = "#0.0000"
                        ElseIf spanValue < 100 And q < 10000 Then
                            sFormat = "#0.000"
                        End If
                    End If
                    sLabel = Format(q, sFormat)
                    ' The first label starts at the left border and the last is pulled left by two
                    ' thirds of its width to stay inside the graph. The midpoint label is
                    ' centered.
                    If q = MaxX Then
                        'special code for the last label
                        xpos = GraphBox.Left + xpos - ctlGraphics.MeasureString(sLabel, f).Width / 1.5
                    ElseIf q = MinX Then
                        xpos = GraphBox.Left
                    Else
                        xpos = GraphBox.Left + xpos - ctlGraphics.MeasureString(sLabel, f).Width / 2
                    End If
                    ctlGraphics.DrawString(sLabel, f, b, xpos, ypos)
                End If
            Next



        Else
            ' In the normal layout each of the nine interior lines gets a label centered beneath
            ' it; no labels are written at MinX or MaxX.
            For q = (MinX + StepFrequency) To (MaxX - StepFrequency / 2) Step StepFrequency
                xpos = ScaleX(q)

                If bXGridLines = True Then formGraphics.DrawLine(GridPen, xpos, sStart, xpos, sStop)

                If bDrawXLabels Then
                    sFormat = "#0.000"
                    If spanValue > -1 Then
                        If q >= 1000 Then
                            sFormat = "#0.000000"
                        ElseIf spanValue < 10 And q < 100 Then
                            sFormat = "#0.00000"
                        ElseIf spanValue < 100 And q < 1000 Then
                            sFormat = "#0.0000"
                        ElseIf spanValue < 100 And q < 10000 Then
                            sFormat = "#0.000"
                        End If
                    End If
                    sLabel = Format(q, sFormat)
                    ' ScaleX is relative to GraphBox, so GraphBox.Left is added to move the text
                    ' into control coordinates.
                    xpos = GraphBox.Left + xpos - ctlGraphics.MeasureString(sLabel, f).Width / 2
                    ctlGraphics.DrawString(sLabel, f, b, xpos, ypos)
                End If
            Next
        End If

        'Draw lines that denote the Channel Power Window
        If ChannelPowerWidth > 0 Then
            GridPen.Color = Color.Green
            GridPen.DashStyle = Drawing2D.DashStyle.Dash
            ' In OBW mode with a method other than PERC, the green lines mark ObwXdbStartFreq and
            ' ObwXdbStopFreq. Otherwise they mark FreqCenter plus and minus half of
            ' ChannelPowerWidth.
            If ActiveMeasurement = MeasurementMode.OBW AndAlso ixremexModel.GetModeSetting(MeasurementMode.OBW, "OccupiedBandwidthMethod").value <> "PERC" Then
                xpos = ScaleX(ObwXdbStartFreq)
                q = ScaleX(ObwXdbStopFreq)
                formGraphics.DrawLine(GridPen, xpos, sStart, xpos, sStop)
                formGraphics.DrawLine(GridPen, CSng(q), sStart, CSng(q), sStop)
            Else
                xpos = ScaleX(FreqCenter - ChannelPowerWidth / 2)
                q = ScaleX(FreqCenter + ChannelPowerWidth / 2)
                formGraphics.DrawLine(GridPen, xpos, sStart, xpos, sStop)
                formGraphics.DrawLine(GridPen, CSng(q), sStart, CSng(q), sStop)
            End If

            'If we are in ACPR then draw the adjacent channel markers
            If ActiveMeasurement = MeasurementMode.ACPR Then
                'Draw in the adjacent channels
                GridPen.Color = Color.Red
                ' Red lines bound the adjacent channels one ChannelSpacing either side of the
                ' center, and blue lines bound the alternate channels two spacings away. With
                ' FreqCenter 1000, ChannelSpacing 5 and AdjChannelPowerWidth 4, the red lines fall
                ' at 993, 997, 1003 and 1007.
                xpos = ScaleX(FreqCenter - ChannelSpacing - AdjChannelPowerWidth / 2)
                q = ScaleX(FreqCenter - ChannelSpacing + AdjChannelPowerWidth / 2)
                formGraphics.DrawLine(GridPen, xpos, sStart, xpos, sStop)
                formGraphics.DrawLine(GridPen, CSng(q), sStart, CSng(q), sStop)
                xpos = ScaleX(FreqCenter + ChannelSpacing - AdjChannelPowerWidth / 2)
                q = ScaleX(FreqCenter + ChannelSpacing + AdjChannelPowerWidth / 2)
                formGraphics.DrawLine(GridPen, xpos, sStart, xpos, sStop)
                formGraphics.DrawLine(GridPen, CSng(q), sStart, CSng(q), sStop)

                'Draw in the alternate channels
                GridPen.Color = Color.Blue
                xpos = ScaleX(FreqCenter - 2 * ChannelSpacing - AltChannelPowerWidth / 2)
                q = ScaleX(FreqCenter - 2 * ChannelSpacing + AltChannelPowerWidth / 2)
                formGraphics.DrawLine(GridPen, xpos, sStart, xpos, sStop)
                formGraphics.DrawLine(GridPen, CSng(q), sStart, CSng(q), sStop)
                xpos = ScaleX(FreqCenter + 2 * ChannelSpacing - AltChannelPowerWidth / 2)
                q = ScaleX(FreqCenter + 2 * ChannelSpacing + AltChannelPowerWidth / 2)
                formGraphics.DrawLine(GridPen, xpos, sStart, xpos, sStop)
                formGraphics.DrawLine(GridPen, CSng(q), sStart, CSng(q), sStop)
            End If

        End If

        GridPen.Dispose()
        f.Dispose()
        b.Dispose()

    End Sub

    ''' <summary>
    ''' Writes one header label below GraphBox. Position -1 left-aligns, 1 right-aligns and any
    ''' other value centers it, while YMult picks the row, each one font height lower. TraceColor
    ''' selects the text color, and selFlag adds a color swatch.
    ''' </summary>
    Private Sub WriteXLabel(
        ByVal Lbl As String,
        Optional ByVal Position As Int32 = 0,
        Optional ByVal TraceColor As Int16 = 0,
        Optional ByVal YMult As Int16 = 1,
        Optional ByVal selFlag As Boolean = False)

        Dim x As Single
        Dim sngFontsize As Single = GetFontScale()
        Dim f As New Font("Arial", sngFontsize)
        ' Color priority, lowest first: cDataLine, ChangeTextClr, black for a monochrome print
        ' preview, then the overlay color for TraceColor above 0. With more than one trace, the
        ' per-trace color A to F for TraceColor 0 to 5 wins when that color is set.
        Dim b As New SolidBrush(cDataLine)

        If Not ChangeTextClr.IsEmpty Then b.Color = ChangeTextClr

        If iPreviewMode = 2 And MyDoc.DefaultPageSettings.Color = False Then
            b.Color = Color.Black
        End If

        If TraceColor > 0 Then
            b.Color = Overlays(TraceColor - 1).cColor
        End If

        If TraceCount > 1 Then
            If TraceColor = 0 And Not TraceAColor.IsEmpty Then
                b.Color = TraceAColor
            ElseIf TraceColor = 1 And Not TraceBColor.IsEmpty Then
                b.Color = TraceBColor
            ElseIf TraceColor = 2 And Not TraceCColor.IsEmpty Then
                b.Color = TraceCColor
            ElseIf TraceColor = 3 And Not TraceDColor.IsEmpty Then
                b.Color = TraceDColor
            ElseIf TraceColor = 4 And Not TraceEColor.IsEmpty Then
                b.Color = TraceEColor
            ElseIf TraceColor = 5 And Not TraceFColor.IsEmpty Then
                b.Color = TraceFColor
            End If
        End If

        If Position = -1 Then
            x = GraphBox.Left
        ElseIf Position = 1 Then
            x = GraphBox.Left + GraphBox.Width - ctlGraphics.MeasureString(Lbl, f).Width
        Else
            x = GraphBox.Left + (GraphBox.Width - ctlGraphics.MeasureString(Lbl, f).Width) / 2
        End If

        ' With a 12 pixel font height, row 2 starts 26 pixels below the bottom of GraphBox.
        Dim y As Single = GraphBox.Top + GraphBox.Height + (YMult * f.Height) + 2

        ' The swatch is one font height wide and four pixels shorter, placed just left of the text
        ' in the label's color.
        If selFlag = True Then
            'Just display the label in the center of the graph with a colored background
            ctlGraphics.FillRectangle(b, x - f.Height, y + 2, f.Height, f.Height - 4)
            ctlGraphics.DrawString(Lbl, f, b, x, y)
        Else
            'Just display the label in the center of the graph
            ctlGraphics.DrawString(Lbl, f, b, x, y)
        End If

        f.Dispose()
        b.Dispose()
    End Sub



End Class
