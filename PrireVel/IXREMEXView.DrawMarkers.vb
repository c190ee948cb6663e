' Draws the analyzer's markers on the graph and lists them in a marker table. It also places a
' marker at a requested frequency on a trace. DrawMarkers and DrawMarkers_THD map each marker's
' Freq and Power to pixels inside GraphBox through ScaleX and ScaleY, then paint a symbol and a
' number label. SetMarker2Freq and SetMarker2Freq_FixedMarker find the trace point nearest a
' frequency and write Point, Freq and Power back into the shared Markers array, and the drawing
' and table routines read those fields. DrawReportMarkerTable lays out its columns in units of a
' fifth of the table width and prints each centred cell through PrintOnControl. DrawMarkerTable
' only sizes the markerTable object and lets it draw itself. All painting goes through the shared
' ctlGraphics, so it must be set before any of these routines run.
Imports Checksum
Imports Preset
Imports TraceEdit
Imports System.Drawing.Printing
Imports System.Math

Partial Public Class IXREMEXView
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Paints every enabled marker as the symbol chosen by iMarkerType, with an optional 1-based
    ''' number label, and disposes its pens, brushes and font on exit. Markers whose Freq lies
    ''' outside MinX..MaxX are clamped to the edge, and this change is stored back in the Markers
    ''' array.
    ''' </summary>
    Private Sub DrawMarkers()
        Dim Pen As Pen
        Dim markerBrush As SolidBrush
        Dim LineBottom As Integer
        Dim LineTop As Integer
        Dim Y As Single
        Dim x As Integer
        Dim s As String
        Dim mBackBrush As SolidBrush
        Dim i As Short
        Dim fontscale As Single

        ' The scale is passed as the font's em size, so labels follow the same sizing as the
        ' tables.
        fontscale = GetFontScale()
        Pen = New Pen(cMarkerColor, 1) 'zoom - use Top and height of GraphBox here
        markerBrush = New SolidBrush(cMarkerColor)
        Dim labelFont As New Font("Arial", fontscale, FontStyle.Bold)
        mBackBrush = New SolidBrush(cMarkerColor)

        ' Any runtime error inside the loop continues at the next statement, so one marker that
        ' cannot be drawn does not stop the rest from being drawn.
        On Error Resume Next
        For i = 0 To UBound(Markers)
            If Markers(i).State And MarkerStates.Enable Then 'Marker is on
                ' With bMarker1asReference set, only marker 0 is drawn; otherwise each enabled
                ' marker is drawn.
                If Not bMarker1asReference Or i = 0 Then
                    If i = ActiveMarker Then
                        Pen.Width = 2
                        ' An empty colour means none was configured. The active marker then falls
                        ' back to red at 2 px, and the others fall back to cMarkerColor at 1 px.
                        ' Box markers use markerBrush, which always keeps cMarkerColor.
                        If Not ActiveMkrColor.IsEmpty Then
                            Pen.Color = ActiveMkrColor
                            mBackBrush.Color = ActiveMkrColor
                        Else
                            Pen.Color = Color.Red
                            mBackBrush.Color = Color.Red
                        End If
                    Else
                        Pen.Width = 1
                        If Not InActiveMkrColor.IsEmpty Then
                            Pen.Color = InActiveMkrColor
                            mBackBrush.Color = InActiveMkrColor
                        Else
                            Pen.Color = cMarkerColor
                            mBackBrush.Color = cMarkerColor
                        End If
                    End If
                    ' Preview mode 2 on a page set to no colour forces black, so markers still
                    ' print on a monochrome page.
                    If iPreviewMode = 2 And (MyDoc.DefaultPageSettings.Color = False) Then
                        mBackBrush.Color = Color.Black
                        Pen.Color = Color.Black
                    End If
                    ' Out-of-range markers are pinned to MinX or MaxX and then moved 2 px inward.
                    ' If ScaleX maps MinX to 0, x would equal GraphBox.Left and fail the strict
                    ' visibility test below; the nudge to Left+2 keeps the pinned marker visible.
                    If (Markers(i).Freq >= MinX And Markers(i).Freq <= MaxX) Then
                        x = CLng(ScaleX(Markers(i).Freq))
                        x = GraphBox.Left + x
                    ElseIf (Markers(i).Freq < MinX Or Markers(i).Freq > MaxX) Then
                        If Markers(i).Freq < MinX Then
                            Markers(i).Freq = MinX
                            x = CLng(ScaleX(Markers(i).Freq))
                            x = GraphBox.Left + x
                            x = x + 2
                        ElseIf Markers(i).Freq > MaxX Then
                            Markers(i).Freq = MaxX
                            x = CLng(ScaleX(Markers(i).Freq))
                            x = GraphBox.Left + x
                            x = x - 2
                        End If
                    End If
                    ' Y is the pixel row of the marker's power level. The symbols below are placed
                    ' relative to this point.
                    Y = GraphBox.Top + ScaleY(CSng(Markers(i).Power), GraphBox) 'Convert X,Y to screen coordinates within visible area
                    ' Both comparisons are strict, so a marker that lands exactly on the left or
                    ' right border is not drawn.
                    If x > GraphBox.Left And x < GraphBox.Left + GraphBox.Width Then 'Draw marker only for visible region
                        Select Case iMarkerType
                            Case MarkerTypes.Line
                                ' A Line marker ignores Power and spans the full amplitude axis,
                                ' from MinY to MaxY.
                                LineBottom = GraphBox.Top + ScaleY(MinY, GraphBox)
                                LineTop = GraphBox.Top + ScaleY(MaxY, GraphBox)
                                ctlGraphics.DrawLine(Pen, x, LineBottom, x, LineTop)
                            Case MarkerTypes.Cirlce
                                ' DrawEllipse takes a top-left corner, so the 7 px circle sits
                                ' right of and below the marker point rather than centred on it.
                                ctlGraphics.DrawEllipse(Pen, x, Y, 7, 7)
                            Case MarkerTypes.Box
                                ' The box runs from x-3 to x+3, which centres the 7x7 square on
                                ' the point.
                                ctlGraphics.FillRectangle(markerBrush, x - 3, Y - 3, 7, 7)
                            Case MarkerTypes.Triangle
                                ' Upright triangle: apex on the point, base 8 px below and 8 px
                                ' wide.
                                ctlGraphics.DrawLine(Pen, x, Y, x + 4, Y + 8)
                                ctlGraphics.DrawLine(Pen, x + 4, Y + 8, x - 4, Y + 8)
                                ctlGraphics.DrawLine(Pen, x - 4, Y + 8, x, Y)
                            Case MarkerTypes.InvertedTriangle
                                ' The apex is on the point and the base is 8 px above it. Y is
                                ' held at least 9 px below the top and at most at the bottom, so
                                ' the whole symbol stays inside the graph. Fixed markers draw a 12
                                ' px cross instead.
                                If Y < GraphBox.Top + 9 Then Y = GraphBox.Top + 9
                                If Y > GraphBox.Top + GraphBox.Height Then Y = GraphBox.Top + GraphBox.Height
                                If (Markers(i).State And MarkerState.Fixed) = MarkerState.Fixed Then
                                    ctlGraphics.DrawLine(Pen, x - 6, Y - 6, x + 6, Y + 6)
                                    ctlGraphics.DrawLine(Pen, x - 6, Y + 6, x + 6, Y - 6)
                                Else
                                    ctlGraphics.DrawLine(Pen, x, Y, x + 4, Y - 8)
                                    ctlGraphics.DrawLine(Pen, x + 4, Y - 8, x - 4, Y - 8)
                                    ctlGraphics.DrawLine(Pen, x - 4, Y - 8, x, Y)
                                End If

                        End Select
                        If bShowMarkerNumbers Then
                            ' Format with an empty pattern gives the plain 1-based marker number,
                            ' for example "3" for index 2.
                            s = Format((i + 1), "")
                            Dim labelWidth As Integer
                            labelWidth = ctlGraphics.MeasureString(s, labelFont).Width
                            ' The label is lifted by its own height plus 10 px above the symbol
                            ' and then clamped into the graph's vertical span.
                            Y = Y - ctlGraphics.MeasureString(s, labelFont).Height - 10
                            If Y < GraphBox.Top Then Y = GraphBox.Top
                            If Y > GraphBox.Top + GraphBox.Height - 1 Then Y = GraphBox.Top + GraphBox.Height - 1
                            ' For point symbols the label is shifted by half its width, which
                            ' centres it on x. For Line markers the full width is used, so the
                            ' label sits just left of the line.
                            If iMarkerType <> MarkerTypes.Line Then labelWidth = labelWidth / 2
                            If (Markers(i).State And MarkerStates.DeltaRef) = MarkerStates.DeltaRef Then 'delta marker
                                ' Delta markers append their reference, for example "3Δ1", and
                                ' shift 7 px further left to make room for the longer text.
                                s = s & "Δ" & CStr(Markers(i).ref)
                                ctlGraphics.DrawString(s, labelFont, mBackBrush, x - labelWidth - 7, Y)
                            Else
                                ctlGraphics.DrawString(s, labelFont, mBackBrush, x - labelWidth, Y)
                            End If
                        End If
                    End If
                End If
            End If
        Next

        Pen.Dispose()
        markerBrush.Dispose()
        mBackBrush.Dispose()
        labelFont.Dispose()
    End Sub


    ''' <summary>
    ''' Draws exactly seven harmonic markers from Markers_THD, indices 0 to 6, all in sea green.
    ''' Markers_THD needs at least seven entries. Unlike DrawMarkers, frequencies are not clamped,
    ''' so harmonics off the visible span are simply skipped.
    ''' </summary>
    Private Sub DrawMarkers_THD()
        Dim Pen As Pen
        Dim markerBrush As SolidBrush
        Dim Y As Single
        Dim x As Integer
        Dim s As String
        Dim mBackBrush As SolidBrush
        Dim i As Short
        Dim fontscale As Single

        fontscale = GetFontScale()
        Pen = New Pen(cMarkerColor, 1) 'zoom - use Top and height of GraphBox here
        markerBrush = New SolidBrush(cMarkerColor)
        Dim labelFont As New Font("Arial", fontscale, FontStyle.Bold)
        mBackBrush = New SolidBrush(cMarkerColor)


        On Error Resume Next
        For i = 0 To 6

            Pen.Width = 2
            Pen.Color = Color.SeaGreen
            mBackBrush.Color = Color.SeaGreen

            ' CInt rounds the scaled position to the nearest pixel.
            x = CInt(ScaleX(Markers_THD(i).Freq))
            x = GraphBox.Left + x

            Y = GraphBox.Top + ScaleY(Markers_THD(i).Power, GraphBox) 'Convert X,Y to screen coordinates within visible area

            If x > GraphBox.Left And x < GraphBox.Left + GraphBox.Width Then 'Draw marker only for visible region

                If i = 0 Then
                    ' The fundamental (i = 0) is filled using markerBrush, which keeps
                    ' cMarkerColor. Harmonics are outlined in sea green. The 6 px circle spans
                    ' Y-6..Y, so it sits just above the point.
                    ctlGraphics.FillEllipse(markerBrush, x - 3, Y - 6, 6, 6)
                Else
                    ctlGraphics.DrawEllipse(Pen, x - 3, Y - 6, 6, 6)
                End If

                s = Format((i + 1), "")
                Dim labelWidth As Integer
                labelWidth = ctlGraphics.MeasureString(s, labelFont).Width
                Y = Y - ctlGraphics.MeasureString(s, labelFont).Height - 10
                If Y < GraphBox.Top Then Y = GraphBox.Top
                If Y > GraphBox.Top + GraphBox.Height - 1 Then Y = GraphBox.Top + GraphBox.Height - 1
                ' Label width is always halved here, so each number is centred on its harmonic.
                labelWidth = labelWidth / 2


                ' The Integer i + 1 is converted to its string form for drawing, giving labels 1
                ' to 7.
                ctlGraphics.DrawString(i + 1, labelFont, mBackBrush, x - labelWidth, Y)

            End If
        Next


        Pen.Dispose()
        markerBrush.Dispose()
        mBackBrush.Dispose()
        labelFont.Dispose()
    End Sub

    ''' <summary>
    ''' Turns every marker off without touching its position or other settings.
    ''' </summary>
    Private Sub ClearMarkers()
        Dim i As Short
        'first set the state of the marker to off

        For i = 0 To UBound(Markers)
            ' The mask clears only the lowest state bit and leaves bits 1 to 15 as they were.
            Markers(i).State = Markers(i).State And &HFFFE
        Next
    End Sub

    ''' <summary>
    ''' Moves marker nMarker to frequency Value on its trace. It stores the nearest point index in
    ''' Point, the exact Value in Freq, and a power either snapped or interpolated. If neither the
    ''' trace's frequency array nor MyX exists, the marker is left unchanged.
    ''' </summary>
    Private Sub SetMarker2Freq(Value As Double, nMarker As Integer)
        Dim i As Integer
        'now check if peaks are in index order - they are not. Have to write our own search here
        Dim M As MarkerDef
        M = Markers(nMarker)
        ' A value typed by the user is in the units shown in lblUnits, so it is converted to the
        ' default scale once. Clearing the flag keeps later calls from converting again.
        If markerEntryKeypress = True Then
            Value = ConvertBackToDefaultFreqScale(Value, lblUnits.Text, ZeroSpan, NewFrequencyPrecision.Hz)
            markerEntryKeypress = False
        End If


        ' When the marker's trace has no frequency array, the marker moves to trace 0 and uses MyX
        ' as its frequencies.
        Dim myWaveform As Double() = TraceFreq(M.Trace)
        If myWaveform Is Nothing And Not MyX Is Nothing Then
            M.Trace = 0
            myWaveform = MyX
        End If
        If Not myWaveform Is Nothing Then
            ' Linear search for the first index from 1 up whose frequency exceeds Value; it
            ' assumes ascending frequencies. With frequencies {100, 200, 300} and Value 240 the
            ' loop stops at i = 2, and because |200-240| < |300-240| the nearest point becomes i =
            ' 1.
            For i = 1 To UBound(myWaveform)

                If Value < myWaveform(i) Then Exit For
            Next
            ' If no frequency exceeded Value, the loop ends with i one past the last index, so i
            ' is set back to the last point. For Value 350 on {100, 200, 300}, i becomes 2. A
            ' one-point array gives i = 0.
            If i > UBound(myWaveform) Then
                i = UBound(myWaveform)
            ElseIf Abs(myWaveform(i - 1) - Value) < Abs(myWaveform(i) - Value) Then
                i = i - 1
            End If
            'Peaks in index order 'i will be closest peak to m.x
            M.Point = i
            M.Freq = Value
            ' A power of 9999 marks a marker outside the trace's frequency range. The tables print
            ' "- -" for it.
            If M.Freq < myWaveform(0) Or M.Freq > myWaveform(UBound(myWaveform)) Then
                M.Power = 9999 'Marker off screen
            Else

                If bSnaptoPoint Then
                    ' Snap mode reports the power at the nearest point found above.
                    M.Power = TracePower(M.Trace)(i)
                Else
                    ' NPts is the last point index: the display point count minus one. The
                    ' interpolation below needs the trace arrays to hold at least that many
                    ' points.
                    Dim NPts As Integer = ixremexModel.GetSpectrumSetting("DisplayPointCount").value - 1
                    Dim freqPerPt As Double = (myWaveform(NPts) - myWaveform(0)) / NPts
                    Dim curPtX As Double = (Value - myWaveform(0)) / freqPerPt
                    Dim curPt As Integer = Math.Min(Math.Floor(curPtX), NPts - 1)
                    Dim xError As Double = curPtX - curPt
                    ' Linear interpolation between the two trace points that bracket Value,
                    ' assuming evenly spaced frequencies. With 501 display points (NPts = 500)
                    ' from 1 MHz to 2 MHz, freqPerPt is 2 kHz; Value 1.0031 MHz gives curPtX 1.55,
                    ' curPt 1 and xError 0.55, so Power = P(1)*0.45 + P(2)*0.55. At the last
                    ' frequency curPt stays at NPts - 1 with xError 1, so P(NPts) is taken.
                    M.Power = TracePower(M.Trace)(curPt) * (1 - xError) + TracePower(M.Trace)(curPt + 1) * xError

                End If
            End If
            If M.Power <> 9999 Then
                Dim RefMarker As MarkerDef = IIf(bMarker1asReference, Markers(0), Markers(nMarker))
            End If
            ' The changes made to M are stored back into the shared array, where the drawing and
            ' table routines read them.
            Markers(nMarker) = M
        End If



    End Sub

    ''' <summary>
    ''' Uses the same unit conversion, trace fallback and nearest-point search as SetMarker2Freq.
    ''' Power is read from the trace only when bSnaptoPoint is set. Otherwise Power keeps its
    ''' previous value, unless the frequency is out of range, which sets 9999.
    ''' </summary>
    Private Sub SetMarker2Freq_FixedMarker(Value As Double, nMarker As Integer)
        Dim i As Integer
        'now check if peaks are in index order - they are not. Have to write our own search here
        Dim M As MarkerDef
        M = Markers(nMarker)
        If markerEntryKeypress = True Then
            Value = ConvertBackToDefaultFreqScale(Value, lblUnits.Text, ZeroSpan, NewFrequencyPrecision.Hz)
            markerEntryKeypress = False
        End If

        Dim myWaveform As Double() = TraceFreq(M.Trace)
        If myWaveform Is Nothing And Not MyX Is Nothing Then
            M.Trace = 0
            myWaveform = MyX
        End If
        If Not myWaveform Is Nothing Then
            For i = 1 To UBound(myWaveform)

                If Value < myWaveform(i) Then Exit For
            Next
            If i > UBound(myWaveform) Then
                i = UBound(myWaveform)
            ElseIf Abs(myWaveform(i - 1) - Value) < Abs(myWaveform(i) - Value) Then
                i = i - 1
            End If
            'Peaks in index order 'i will be closest peak to m.x
            M.Point = i
            M.Freq = Value
            If M.Freq < myWaveform(0) Or M.Freq > myWaveform(UBound(myWaveform)) Then
                M.Power = 9999 'Marker off screen
            Else
                Dim Slope As Single
                If bSnaptoPoint Then
                    M.Power = TracePower(M.Trace)(i)
                ElseIf (i > 0 And i <= UBound(myWaveform)) Then
                    ' Slope is the fraction of the way from point i-1 to point i. For example,
                    ' Value 250 between 200 and 300 gives 0.5.
                    Slope = ((Value - myWaveform(i - 1)) / (myWaveform(i) - myWaveform(i - 1)))
                End If
            End If
            If M.Power <> 9999 Then
                Dim RefMarker As MarkerDef = IIf(bMarker1asReference, Markers(0), Markers(nMarker))
            End If
            Markers(nMarker) = M
        End If
    End Sub


    ''' <summary>
    ''' Works out where the marker table goes at the bottom of MyTarget, or under the parameter box
    ''' in preview mode 2. It then sets markerTable's bounds and has it draw itself onto
    ''' ctlGraphics.
    ''' </summary>
    Private Sub DrawMarkerTable()

        Dim FinalWidth As Integer
        Dim FinalHeight As Integer
        Dim DistSpace As Integer
        Dim TextHeight As Integer
        Dim RowHeight As Integer
        Dim NewTop As Integer
        Dim C As Integer
        Dim R As Integer
        Dim fontscale As Single
        Dim TriggerStartTime As Double
        fontscale = GetFontScale()
        Dim mFont As New Font("Arial", fontscale)
        Dim boldFont As New Font("Arial", fontscale, FontStyle.Bold)
        Dim mForeBrush As New SolidBrush(cTableFore)
        Dim mBackBrush As New SolidBrush(cTableBack)

        Dim backpen As New Pen(cTextColor, 3)
        backpen.Color = Color.White

        TextHeight = mFont.Height

        RowHeight = mFont.Height + 6
        DistSpace = ctlGraphics.MeasureString("H", mFont).Width
        ' The measured width of "H" is overridden, so the margin is always 4 px.
        DistSpace = 4
        FinalWidth = MyTarget.Width - 2 * DistSpace - 4
        ' The table's rows sit at the bottom of the target. With Height 600, iMarkerRows 4 and
        ' RowHeight 20, NewTop is 600-80-2 = 518 and FinalHeight is 600-518-2+20 = 100.
        NewTop = MyTarget.Height - iMarkerRows * RowHeight - 2
        TriggerStartTime = rVal(ExtractParameter("TRIGGER_START_TIME_IN_PICOSEC", -1, 1, "")) / 1.0E+12
        FinalHeight = MyTarget.Height - NewTop - 2 + RowHeight

        C = FinalWidth / 5

        If isNormalizedTrackingGeneratorMeasurement Then
            ' For normalized tracking generator measurements, the shared sUnits is replaced by
            ' sDeltaUnits. This also changes the suffix used by other routines that read sUnits.
            sUnits = sDeltaUnits
        End If
        ' These shared fields record the row height and the position of the X column, and
        ' DeltaLeft at three column widths, from this layout.
        MFreqTop = NewTop - 3
        MDeltaLeft = DistSpace + 3 * C
        MFreqLeft = DistSpace + 1 * C
        MFreqRH = RowHeight
        MFreqWidth = C

        ' In preview mode 2 the table moves below the parameter box. It moves further down by the
        ' measurement window's rows when that window is shown.
        If iPreviewMode = 2 Then
            NewTop = ParamBoxTop + 12
            If bMeasurementWindow Then NewTop = NewTop + ((MeasurementHeight + 1) * (TextHeight + 4) + 4) ' this is the row space allocated for show which is 4 pixels
        End If
        R = NewTop - RowHeight - 1
        ' White 3 px frame around the whole table area, drawn before the pen is switched to the
        ' table colour.
        ctlGraphics.DrawRectangle(backpen, DistSpace + 1, R, FinalWidth, FinalHeight - 2)
        R = NewTop - RowHeight + 2

        backpen.Width = 2
        backpen.Color = cTableFore

        markerTable.X = DistSpace + 2
        markerTable.Y = R - 1
        markerTable.Width = FinalWidth - 1
        markerTable.Height = FinalHeight - 21
        markerTable.Draw(ctlGraphics)

        mFont.Dispose()
        boldFont.Dispose()
        mForeBrush.Dispose()
        mBackBrush.Dispose()
        backpen.Dispose()
    End Sub
    ''' <summary>
    ''' Paints the marker table directly: a header row, then one row per marker 0 to 11. When
    ''' bCompressMarkerTable is set, disabled markers are skipped. VisibleMarkerRows records which
    ''' marker index each displayed row holds. Delta markers show their X and Y as differences from
    ''' their reference marker.
    ''' </summary>
    Private Sub DrawReportMarkerTable()
        Dim FinalWidth As Integer
        Dim FinalHeight As Integer
        Dim DistSpace As Integer
        Dim TextHeight As Integer
        Dim RowHeight As Integer
        Dim NewTop As Integer
        Dim C As Integer
        Dim R As Integer
        Dim s As String
        Dim fontscale As Single
        Dim i As Short
        Dim iTextRows As Integer
        Dim newfont As Font
        Dim backpen As Pen
        Dim iNewRefMkr As Integer

        iTextRows = 0
        fontscale = GetFontScale()
        Dim mFont As New Font("Arial", fontscale)
        Dim boldFont As New Font("Arial", fontscale, FontStyle.Bold)
        Dim mForeBrush As New SolidBrush(cTableFore)
        Dim mBackBrush As New SolidBrush(cTableBack)



        backpen = New Pen(cTextColor, 3)
        backpen.Color = Color.White


        TextHeight = mFont.Height

        RowHeight = mFont.Height + 6
        DistSpace = ctlGraphics.MeasureString("H", mFont).Width
        DistSpace = 4
        FinalWidth = MyTarget.Width - 2 * DistSpace - 4
        NewTop = MyTarget.Height - iMarkerRows * RowHeight - 2
        FinalHeight = MyTarget.Height - NewTop - 2 + RowHeight

        ' C is a fifth of the width, rounded to an Integer. PrintOnControl centres each cell, so
        ' the columns are centred at 0.2, 0.7, 1.2, 1.7, 2.3, 3.5 and 4.5 C. For FinalWidth 500,
        ' the X column is centred at 4 + 350 = 354.
        C = FinalWidth / 5
        R = NewTop - RowHeight - 1

        If isNormalizedTrackingGeneratorMeasurement Then
            sUnits = sDeltaUnits
        End If
        MFreqTop = NewTop - 3
        MDeltaLeft = DistSpace + 3 * C
        MFreqLeft = DistSpace + 1 * C
        MFreqRH = RowHeight
        MFreqWidth = C

        If iPreviewMode = 2 Then
            NewTop = ParamBoxTop + 12
            If bMeasurementWindow Then NewTop = NewTop + ((MeasurementHeight + 1) * (TextHeight + 4) + 4) ' this is the row space allocated for show which is 4 pixels
        End If
        R = NewTop - RowHeight - 1
        ctlGraphics.FillRectangle(mBackBrush, DistSpace, R, FinalWidth, FinalHeight)
        ctlGraphics.DrawRectangle(backpen, DistSpace + 1, R, FinalWidth, FinalHeight - 2)
        R = NewTop - RowHeight + 2

        PrintOnControl("Mkr", mFont, mForeBrush, CInt(DistSpace + 0.2 * C), R)
        PrintOnControl("Mode", mFont, mForeBrush, CInt(DistSpace + 0.7 * C), R)
        PrintOnControl("Function", mFont, mForeBrush, CInt(DistSpace + 1.2 * C), R) '+1
        PrintOnControl("Trace", mFont, mForeBrush, CInt(DistSpace + 1.7 * C), R) '+1
        PrintOnControl("Ref Mkr", mFont, mForeBrush, CInt(DistSpace + 2.3 * C), R) '+1
        PrintOnControl("X", mFont, mForeBrush, CInt(DistSpace + 3.5 * C), R) '+1
        PrintOnControl("Y", mFont, mForeBrush, CInt(DistSpace + 4.5 * C), R)  '+1
        backpen.Width = 2
        backpen.Color = cTableFore


        For i = 0 To 11 'marker 12
            ' A row appears when compression is off or the marker's Enable bit is set. iTextRows
            ' counts only the rows actually shown.
            If Not bCompressMarkerTable Or (Markers(i).State And MarkerStates.Enable) > 0 Then
                VisibleMarkerRows(iTextRows) = i
                ' Row 0 sits at NewTop+1, just under the header printed at NewTop-RowHeight+2.
                R = iTextRows * RowHeight + 1 + NewTop
                If i = ActiveMarker Then
                    mForeBrush.Color = cTableHilite
                Else
                    mForeBrush.Color = cTableFore
                End If
                ' The separator is drawn above each row. backpen is 2 px only for the first row
                ' and is reset to 1 px at the end of each row, so only the line under the header
                ' is thick.
                ctlGraphics.DrawLine(backpen, DistSpace + 6, R - 4, DistSpace + FinalWidth - 8, R - 4)
                backpen.Width = 2
                s = Format((i + 1), "")
                PrintOnControl(s, mFont, mForeBrush, CInt(DistSpace + 0.2 * C), R)
                Dim nMkr As Integer
                Dim bDeltaRow As Boolean = False
                ' Finds the marker whose id equals this row's number. If its DeltaRef bit is
                ' clear, the row is a normal row; otherwise it is a delta row. nMkr is left at the
                ' matching index.
                For nMkr = 0 To 11 'marker 12
                    If Markers(nMkr).id = i + 1 AndAlso (Markers(nMkr).State And MarkerStates.DeltaRef) = 0 Then
                        bDeltaRow = False
                        Exit For
                    End If
                    If Markers(nMkr).id = i + 1 Then
                        bDeltaRow = True
                        Exit For
                    End If
                Next
                ' Not bDeltaRow is combined bitwise with the Enable bit. The result is true only
                ' for non-delta rows whose marker is enabled.
                If Not bDeltaRow And Markers(nMkr).State And MarkerStates.Enable Then

                    newfont = mFont
                    If i = ActiveMarker And Not bDeltaActive Then
                        newfont = boldFont
                    End If


                    ' The Mode cell is taken from the state bits, checked in order: Reference,
                    ' then DeltaRef, then Fixed. If none is set, the cell stays blank.
                    If (Markers(nMkr).State And MarkerStates.Reference) = MarkerStates.Reference Then
                        PrintOnControl("Normal", mFont, mForeBrush, CInt(DistSpace + 0.7 * C), R)


                    ElseIf (Markers(nMkr).State And MarkerStates.DeltaRef) = MarkerStates.DeltaRef Then
                        PrintOnControl("Delta", mFont, mForeBrush, CInt(DistSpace + 0.7 * C), R)
                    ElseIf (Markers(nMkr).State And MarkerState.Fixed) = MarkerState.Fixed Then
                        PrintOnControl("Fixed", mFont, mForeBrush, CInt(DistSpace + 0.7 * C), R)
                    End If

                    If Markers(nMkr).Funct = "OFF" Then
                        PrintOnControl("None", mFont, mForeBrush, CInt(DistSpace + 1.2 * C), R)
                    Else
                        PrintOnControl(Markers(nMkr).Funct, mFont, mForeBrush, CInt(DistSpace + 1.2 * C), R)
                    End If
                    PrintOnControl(Markers(nMkr).Trace + 1, mFont, mForeBrush, CInt(DistSpace + 1.7 * C), R) '+1

                    ' A ref of 0 means no reference marker and shows "-".
                    If Not Markers(nMkr).ref = 0 Then
                        PrintOnControl(Markers(nMkr).ref, mFont, mForeBrush, CInt(DistSpace + 2.3 * C), R) '+1
                    Else
                        PrintOnControl("-", mFont, mForeBrush, CInt(DistSpace + 2.3 * C), R) '+1
                    End If
                    Dim enumValue As NewFrequencyPrecision = NewFrequencyPrecision.Hz
                    ' Markers flagged for millihertz resolution print their frequency with milliHz
                    ' precision; the others use Hz.
                    If Markers(nMkr).State And StateMaskItem.Freq_mHz Then
                        enumValue = NewFrequencyPrecision.milliHz
                    End If

                    PrintOnControl(NewScaleFrequency(Markers(nMkr).Freq, enumValue, False), newfont, mForeBrush, CInt(DistSpace + 3.5 * C), R)  '+1
                    If Markers(nMkr).Power = 9999 Then
                        PrintOnControl("- -", mFont, mForeBrush, CInt(DistSpace + 4.5 * C), R) '+1
                    Else
                        ' Power is scaled by iMul and shown with two decimals plus sUnits. For
                        ' example, -23.456 with iMul 1 and units dBm prints "-23.46dBm".
                        PrintOnControl(Format((Markers(nMkr).Power * iMul), "#0.00") & sUnits, newfont, mForeBrush, CInt(DistSpace + 4.5 * C), R) '+1
                    End If

                End If
                newfont = mFont
                If bDeltaRow And Markers(nMkr).State And MarkerStates.Enable Then
                    ' The reference is marker 0 when bMarker1asReference is set, otherwise the
                    ' marker whose id equals ref. If no id matches, iNewRefMkr keeps its value
                    ' from an earlier row, or 0.
                    If bMarker1asReference Then
                        iNewRefMkr = 0 ' the very first
                    Else
                        For iRefIndex As Integer = 0 To 11 ' marker 12
                            If Markers(nMkr).ref = Markers(iRefIndex).id Then
                                iNewRefMkr = iRefIndex
                                Exit For
                            End If
                        Next
                    End If


                    'show differences of the 2 markers
                    Dim active_FN As NewFrequencyPrecision = NewFrequencyPrecision.Hz
                    If Markers(nMkr).State And StateMaskItem.Freq_mHz Then
                        active_FN = NewFrequencyPrecision.milliHz
                    End If


                    If i = ActiveMarker And bDeltaActive Then
                        newfont = boldFont
                    End If

                    'FIX_Marker
                    If Markers(nMkr).Freq <= MinX Then
                        Markers(nMkr).Freq = MinX
                    ElseIf Markers(nMkr).Freq >= MaxX Then
                        Markers(nMkr).Freq = MaxX
                    End If

                    ' For delta rows the Mode cell comes from the Mode string ("POS", "DELT",
                    ' "FIX") rather than from the state bits.
                    If Markers(nMkr).Mode = "POS" Then
                        PrintOnControl("Normal", mFont, mForeBrush, CInt(DistSpace + 0.7 * C), R)
                    ElseIf Markers(nMkr).Mode = "DELT" Then
                        PrintOnControl("Delta", mFont, mForeBrush, CInt(DistSpace + 0.7 * C), R)
                    ElseIf Markers(nMkr).Mode = "FIX" Then
                        PrintOnControl("Fixed", mFont, mForeBrush, CInt(DistSpace + 0.7 * C), R)
                    End If
                    If Markers(nMkr).Funct = "OFF" Then
                        PrintOnControl("None", mFont, mForeBrush, CInt(DistSpace + 1.2 * C), R)
                    Else
                        PrintOnControl(Markers(nMkr).Funct, mFont, mForeBrush, CInt(DistSpace + 1.2 * C), R)
                    End If
                    PrintOnControl(Markers(nMkr).Trace + 1, mFont, mForeBrush, CInt(DistSpace + 1.7 * C), R) '+1
                    PrintOnControl(Markers(nMkr).ref, mFont, mForeBrush, CInt(DistSpace + 2.3 * C), R) '+1

                    If ZeroSpan Then
                        ' In zero span the X cell is a time: the point difference divided by 550,
                        ' times ZeroSpanSweepTime. Points 300 and 25 with a sweep of 0.011 give
                        ' 275/550 × 0.011 = 0.0055.
                        s = ScaleFrequency((Markers(nMkr).Point - Markers(iNewRefMkr).Point) / 550 * ZeroSpanSweepTime, active_FN, ZeroSpan)
                    Else
                        ' A negative Point marks a marker that was never placed. It takes the
                        ' reference's position, trace and level, so its deltas print as zero.
                        If Markers(nMkr).Point < 0 Then
                            'defaulting to the reference- sort of. bunk.

                            Markers(nMkr).Peak = Markers(iNewRefMkr).Peak
                            Markers(nMkr).Freq = Markers(iNewRefMkr).Freq
                            Markers(nMkr).Point = Markers(iNewRefMkr).Point
                            Markers(nMkr).Power = Markers(iNewRefMkr).Power
                            Markers(nMkr).Trace = Markers(iNewRefMkr).Trace
                            Markers(nMkr).Valley = Markers(iNewRefMkr).Valley
                        End If
                        s = NewScaleFrequency(Markers(nMkr).Freq - Markers(iNewRefMkr).Freq, active_FN, False)

                    End If
                    PrintOnControl(s, newfont, mForeBrush, CInt(DistSpace + 3.5 * C), R) '+1
                    If Markers(nMkr).Power = 9999 Then
                        PrintOnControl("- -", newfont, mForeBrush, CInt(DistSpace + 4.5 * C), R) '+1
                    Else
                        ' Delta amplitudes are the level less the reference's, in sDeltaUnits rather
                        ' than sUnits.
                        s = Format(((Markers(nMkr).Power - Markers(iNewRefMkr).Power) * iMul), "#0.00") & sDeltaUnits
                        PrintOnControl(s, newfont, mForeBrush, CInt(DistSpace + 4.5 * C), R) '+1
                    End If
                End If
                backpen.Width = 1

                iTextRows = iTextRows + 1
            End If
        Next
        mFont.Dispose()
        boldFont.Dispose()
        mForeBrush.Dispose()
        mBackBrush.Dispose()
        backpen.Dispose()
    End Sub


    ''' <summary>
    ''' Draws t centred horizontally on x, with y as the top of the text. A 30 px wide string at x =
    ''' 100 starts at 85.
    ''' </summary>
    Private Sub PrintOnControl(ByVal t As String, ByVal textfont As Font, ByVal textBrush As SolidBrush, ByVal x As Integer, ByVal y As Integer)
        Dim TextWidth As Integer

        TextWidth = ctlGraphics.MeasureString(t, textfont).Width
        ctlGraphics.DrawString(t, textfont, textBrush, x - TextWidth / 2, y)
    End Sub

    ''' <summary>
    ''' Marker is passed ByRef, so the caller's marker keeps the checkbox rectangle assigned here.
    ''' The same rectangle is then outlined with BoxPen.
    ''' </summary>
    Private Sub DrawMarkerCheckBox(ByVal BoxPen As Pen, ByRef Marker As MarkerDef, ByVal Left As Integer, ByVal Top As Integer, ByVal Width As Integer, ByVal Height As Integer)
        Marker.ChkBox.Left = Left
        Marker.ChkBox.Top = Top
        Marker.ChkBox.Width = Width
        Marker.ChkBox.Height = Height
        ctlGraphics.DrawRectangle(BoxPen, Left, Top, Width, Height)
    End Sub
    ''' <summary>
    ''' Delegates to the model, which builds the state flag for a marker index.
    ''' </summary>
    Private Function CreateMarkerStateFlag(index As Integer) As Integer

        Return ixremexModel.CreateMarkerStateFlag(index)
    End Function

    ''' <summary>
    ''' Stopped using the <see cref="AmplitudeUnits"/> token from <see cref="Preset.GetXmlToken"/> because AmpTransform.FFTAmp()
    ''' looks at the enumeration data rather than the XmlToken.
    ''' So... "DBM/M2" -&gt; dBm doesn't even get checked by the function.
    ''' Might just want to change FFTAmp to use XmlTokens; but keep in mind that XmlTokens generally get changed just to
    ''' get the tree lookup to find the element, for the XML values this function is expected to be the converse.
    ''' </summary>
    ''' <param name="measUnits">AmplitudeUnits determines how the Meas_Data() is scaled.</param>
    Private Sub SwitchAmplitudeUnits(measUnits As String)
        ' This is the nested Dictionary:
        '   Key As String, New With {Label As String, Unit As AmplitudeUnits}
        Dim tokenDictionary = New Dictionary(Of String, Object) From {
            {"DBM", New With {.Label = "dBm", .Unit = AmplitudeUnits.dBm}},
            {"DBW", New With {.Label = "dBW", .Unit = AmplitudeUnits.dBW}},
            {"DBV", New With {.Label = "dBV", .Unit = AmplitudeUnits.dBV}},
            {"DBMV", New With {.Label = "dBmV", .Unit = AmplitudeUnits.dBmV}},
            {"DBUV", New With {.Label = "dBuV", .Unit = AmplitudeUnits.dBuV}},
            {"DBA", New With {.Label = "dBA", .Unit = AmplitudeUnits.dBA}},
            {"V", New With {.Label = "V", .Unit = AmplitudeUnits.V}},
            {"A", New With {.Label = "A", .Unit = AmplitudeUnits.A}},
            {"W", New With {.Label = "W", .Unit = AmplitudeUnits.W}},
            {"DBM/M2", New With {.Label = "dBm", .Unit = AmplitudeUnits.dBm}},
            {"V/M", New With {.Label = "V", .Unit = AmplitudeUnits.dBm}},
            {"DBUV/M", New With {.Label = "dBuV", .Unit = AmplitudeUnits.dBm}},
            {"DBMV/M", New With {.Label = "dBmV", .Unit = AmplitudeUnits.dBm}},
            {"DBV/M", New With {.Label = "dBV", .Unit = AmplitudeUnits.dBm}},
            {"A/M", New With {.Label = "A", .Unit = AmplitudeUnits.dBm}},
            {"W/M2", New With {.Label = "W", .Unit = AmplitudeUnits.dBm}},
            {"W/CM2", New With {.Label = "W", .Unit = AmplitudeUnits.dBm}},
            {"DBA/M", New With {.Label = "dBA", .Unit = AmplitudeUnits.dBm}},
            {"DBW/M2", New With {.Label = "W", .Unit = AmplitudeUnits.dBm}}
        }
        ' The dictionary indexer throws if measUnits is not one of the listed keys. Per-area or
        ' per-metre keys keep the base label but set the unit to dBm: "DBUV/M" gives label dBuV
        ' with unit dBm.
        Dim item = tokenDictionary(measUnits)
        ' item is typed Object, so Label and Unit are looked up late-bound at run time. The label
        ' goes to the table and the unit goes to ampTransform, so both follow the same token.
        markerTable.AmplitudeUnits = item.Label
        ampTransform.Units = item.Unit
    End Sub


End Class
