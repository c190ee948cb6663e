' Draws the plot's Y-axis labels, gridlines, units caption, smoothing label and annotation boxes,
' and handles keys and the mouse wheel to move markers, scroll the marker table, change smoothing
' or zoom the view. DrawYLabels works out MinY and MaxY when auto-scaling, then picks a tick step;
' it draws gridlines to formGraphics and text to ctlGraphics, and the range it stores is the one
' that ScaleY and the wheel zoom later use. DrawAnnotations records each note's measured width and
' height, and PickupNote reads those values for hit-testing, so notes must be drawn before they
' can be picked. GetPowerFromFreq interpolates the main trace for annotation text and leader
' lines. The key and wheel handlers change the shared Markers array and then refresh through
' UpdateActiveMarkerValue and SetUpControl.
Option Explicit On

Imports Microsoft.Win32
Imports Preset
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports PrireVel.IXREMEX

Partial Public Class IXREMEXView

    Inherits System.Windows.Forms.UserControl

    'Back and front screen control buffers

    'Annotation related variables

    'Marker table variables

    'Markers

    'Math


    'Limit lines v.2

    'Plot related

    'colors and text size for the user to customize or leave as defaults


    Private Sub DrawYLabels()
        'Draws the Y axis labels and gridlines (based on current user units).

        Dim MyPen As New Pen(cGridColor, 1)
        ' The label font size follows the control size through GetFontScale, so labels shrink when
        ' the control is smaller than 400 pixels in either direction.
        Dim scl As Single = GetFontScale()
        Dim tFont As New Font("Arial", scl)
        Dim MyBrush As New SolidBrush(cTextColor)
        If iPreviewMode = 2 And MyDoc.DefaultPageSettings.Color = False Then
            MyBrush.Color = Color.Black 'not sure about this when doing actual printing
        End If
        MyPen.DashStyle = DashStyle.Dot
        Dim i As Single
        Dim Xpix1, Xpix2 As Single
        Dim FlMaxY, FlMinY As Single
        Dim aString As String
        Dim sFormat As String
        Dim Ypix As Single
        Dim px As Int16
        Dim ix As Int16
        Dim ySpace As Single  'relative height of y-axis space
        Dim xStringV As Integer
        Dim tx As Int16
        Dim ySpacing As Boolean
        Dim th As Single


        ' The Y range is recomputed only when auto-scaling or trace math is on; otherwise the
        ' stored MinY and MaxY, which can come from the wheel zoom, are kept. The range covers MyY
        ' and, unless trace math is active, every overlay that is shown and has data.
        If mAutoScale = True Or bTraceMath Then
            'need to set maxy,miny.
            FlMaxY = MyY(0)
            FlMinY = FlMaxY
            For px = 1 To UBound(MyY)
                th = MyY(px)
                If FlMaxY < th Then FlMaxY = th
                If FlMinY > th Then FlMinY = th
            Next px
            'include overlays
            If Not bTraceMath Then

                ' The overlay table is read as five slots, 0 to 4.
                For ix = 0 To 4
                    If Overlays(ix).bShowOverlay And Overlays(ix).HaveData = True Then
                        For px = 1 To UBound(Overlays(ix).Y)
                            th = Overlays(ix).Y(px)
                            If FlMaxY < th Then FlMaxY = th
                            If FlMinY > th Then FlMinY = th
                        Next px
                    End If
                Next ix

                'now to include limit lines
                For ix = 0 To 1
                    If bShowLimitLines(ix) = True Then
                        For px = 0 To LimitNodeCount(ix) - 1
                        Next px
                    End If
                Next ix
            End If


            ' Added to prevent labels from not being shown because of extremely short range scaling.
            If FlMaxY > FlMinY And Math.Abs(FlMaxY - FlMinY) < 12 Then
                MaxY = FlMaxY
                MinY = FlMinY
            ElseIf FlMaxY > FlMinY Then
                ' These lines snap to multiples of 5 with margin: Int floors, so MaxY is the
                ' multiple of 5 at or below the max plus 10, and MinY is the one at or below the
                ' min minus 10. For a max of -23 and a min of -87, MaxY = 5*Int(-2.6) = -15 and
                ' MinY = 5*Int(-19.4) = -100.
                MaxY = 5 * Int(FlMaxY / 5 + 2)
                MinY = 5 * Int(FlMinY / 5 - 2)
            End If

            ' Auto-scaling also resets the X span to the full sweep from the first to the last
            ' sample.
            MinX = MyX(0)
            MaxX = MyX(UBound(MyX))

        End If

        If mAutoScale = False And bTraceMath = False And StepY > 0 Then
            ySpace = StepY
        Else
            If MaxY - MinY < 3 Then
                ySpace = Math.Round((MaxY - MinY) / 6, 2)
            Else
                ySpace = (MaxY - MinY) \ 6 + 1
            End If

        End If


        ' The step used for drawing is one tenth of the range. With MinY -100 and MaxY -15 it is
        ' 8.5, which gives gridlines every 8.5 units.
        ySpace = Math.Round((MaxY - MinY) / 10, 15)

        ' A zero step would make the For loops below run forever with Step 0, so the method
        ' disposes its drawing objects and returns early.
        If ySpace = 0 Then
            MyPen.Dispose()
            tFont.Dispose()
            MyBrush.Dispose()
            Exit Sub
        End If

        ' In measurement mode 10, labels take the grid color and are later drawn inside the right
        ' edge of the graph instead of to the left of it.
        If ActiveMeasurement = 10 Then
            MyBrush.Color = cGridColor
        End If

        ' Steps below 1 get three decimals so that neighbouring labels stay distinct. For example,
        ' with a step of 0.25, "#0.0" would show both 0.25 and 0.5 with a single decimal.
        If ySpace < 1 Then
            sFormat = "0.000"
        Else
            sFormat = "#0.0"
        End If

        ' Gridlines run from the pixel of MinX to the pixel of MaxX.
        Xpix1 = ScaleX(MinX)
        Xpix2 = ScaleX(MaxX)

        ' After this call, sUnits and iMul are passed on to the marker table and the amplitude
        ' transform, so the table, the transform and these labels show the same units and
        ' multiplier.
        SetUnitStrings(iUnits, sUnits, sDeltaUnits, MinY, MaxY, iMul, TraceData)
        markerTable.AmplitudeUnits = sUnits
        ampTransform.Scale = iMul
        markerTable.YScale = iMul


        ySpacing = False
        ' This is the height needed for nine label rows, each one text height plus a quarter-line
        ' gap. With a 14-pixel text height, 14 * 1.25 * 9 = 157.5, which is stored in an Integer
        ' as 158. A graph box shorter than that switches to the compact layout below.
        xStringV = (ctlGraphics.MeasureString(MaxY.ToString, tFont).Height + ctlGraphics.MeasureString(MaxY.ToString, tFont).Height * 0.25) * 9

        If GraphBox.Height < xStringV Then
            ySpacing = True
        End If


        ' The compact layout still draws a gridline at each tenth of the range but labels only the
        ' bottom, middle and top.
        If ySpacing = True Then

            ' Gridlines start one step above MinY. Each loop stops at the first value that maps to
            ' a negative pixel, which lies above the graph box.
            For i = (MinY + ySpace) To MaxY Step ySpace
                Ypix = ScaleY(i, GraphBox)
                If Ypix < 0 Then Exit For


                If bYGridLines = True Then formGraphics.DrawLine(MyPen, Xpix1, Ypix, Xpix2, Ypix)
            Next i

            ' A label step of half the range gives labels at MinY, at the middle and at MaxY. The
            ' number format is chosen again from this larger step.
            ySpace = Math.Round((MaxY - MinY) / 2, 12)

            If ySpace = 0 Then
                MyPen.Dispose()
                tFont.Dispose()
                MyBrush.Dispose()
                Exit Sub
            End If
            If ySpace < 1 Then
                sFormat = "0.000"
            Else
                sFormat = "#0.0"
            End If


            For i = MinY To MaxY Step ySpace
                Ypix = ScaleY(i, GraphBox)


                If Ypix < 0 Then Exit For

                ' The bottom label is raised by 0.8 of a text height so it stays above the lower
                ' edge. The other labels are raised by half a height so they are centred on their
                ' gridline. FlMinY is reused here as the text's top coordinate.
                If i = MinY Then
                    FlMinY = Ypix + GraphBox.Top - tFont.Height / 1.25
                Else
                    FlMinY = Ypix + GraphBox.Top - tFont.Height / 2
                End If

                ' Labels show the value multiplied by iMul, the same multiplier that goes to the
                ' marker table.
                aString = Format(i * iMul, sFormat)
                ' Only the label within half a step of MaxY, which is the top label, gets the "
                ' dB" suffix.
                If ActiveMeasurement = 10 And i > MaxY - ySpace / 2 Then
                    aString = aString & " dB"
                End If

                ' The label is right-aligned 3 pixels left of the graph box. tx is an Int16, so
                ' the fractional text width is rounded away.
                tx = GraphBox.Left - 3 - ctlGraphics.MeasureString(aString, tFont).Width
                ' In mode 10 the label moves across by the graph width to sit inside the right
                ' edge, and it drops half a text height so it sits just under its gridline.
                If ActiveMeasurement = 10 Then
                    tx = tx + GraphBox.Width
                    FlMinY = FlMinY + tFont.Height / 2
                End If

                ctlGraphics.DrawString(aString, tFont, MyBrush, tx, FlMinY)

            Next i


        Else ' Old block for non ySpacing

            ' The full layout uses the same placement rules as the compact one, but it draws a
            ' gridline and a label at every step, starting at MinY.
            For i = MinY To MaxY Step ySpace
                'approximate y in pixels for intersection
                Ypix = ScaleY(i, GraphBox)

                If Ypix < 0 Then Exit For

                If bYGridLines = True Then formGraphics.DrawLine(MyPen, Xpix1, Ypix, Xpix2, Ypix)

                'Write string at Xpix1 - 3 (right adjusted string)
                ' convert i to units

                If i = MinY Then
                    FlMinY = Ypix + GraphBox.Top - tFont.Height / 1.25
                Else
                    FlMinY = Ypix + GraphBox.Top - tFont.Height / 2
                End If

                aString = Format(i * iMul, sFormat)
                If ActiveMeasurement = 10 And i > MaxY - ySpace / 2 Then
                    aString = aString & " dB"
                End If

                tx = GraphBox.Left - 3 - ctlGraphics.MeasureString(aString, tFont).Width
                If ActiveMeasurement = 10 Then
                    tx = tx + GraphBox.Width
                    FlMinY = FlMinY + tFont.Height / 2
                End If

                ctlGraphics.DrawString(aString, tFont, MyBrush, tx, FlMinY)

            Next i

        End If

        ' The units caption goes just below the bottom-left corner of the graph box, right-aligned
        ' 3 pixels left of it, with a quarter-line gap. Mode 10 shows no caption because its top
        ' label already carries " dB".
        If ActiveMeasurement <> 10 Then

            yLbl = sUnits
            Ypix = GraphBox.Top + GraphBox.Height + ctlGraphics.MeasureString(yLbl, tFont).Height * 0.25

            Xpix1 = GraphBox.Left - ctlGraphics.MeasureString(yLbl, tFont).Width - 3

            ctlGraphics.DrawString(yLbl, tFont, MyBrush, Xpix1, Ypix)

        End If

        MyPen.Dispose()
        tFont.Dispose()
        MyBrush.Dispose()

    End Sub


    ''' <summary>
    ''' Places the smoothing label 4 pixels inside the bottom-left corner of the graph box and
    ''' copies its bounds into SmoothingBox, which the mouse wheel handler hit-tests to change the
    ''' smoothing percent. The font is handed to the label, which keeps using it, so it is not
    ''' disposed here.
    ''' </summary>
    Private Sub DrawSmoothingText()
        Dim scl As Single = GetFontScale()
        Dim tFont As New Font("Arial", scl, FontStyle.Regular)

        lblSmoothing.Font = tFont
        lblSmoothing.ForeColor = cTextColor
        lblSmoothing.Left = GraphBox.Left + 4
        lblSmoothing.Top = GraphBox.Top + GraphBox.Height - lblSmoothing.Height - 4
        lblSmoothing.Text = "Smoothing: " & Format(SmoothingPercent, "") & "%"
        lblSmoothing.Visible = True
        SmoothingBox.Left = lblSmoothing.Left
        SmoothingBox.Top = lblSmoothing.Top
        SmoothingBox.Width = lblSmoothing.Width
        SmoothingBox.Height = lblSmoothing.Height

    End Sub


    ''' <summary>
    ''' Each visible note is anchored at its frequency on X and at its stored Top value, converted
    ''' to the current units, on Y.
    ''' </summary>
    Private Sub DrawAnnotations()
        ' Purpose : This routine renders the annotations (lettered text boxes)

        Dim currentX, currentY As Integer
        Dim i As Int16
        Dim rectX As Int32  'width (pixels) of rectangle
        Dim rectY As Int32  'height (pixels) of rectangle
        Dim boxL As Single
        Dim MyR As RectangleF
        Dim f As Single
        Dim MyBrush As New SolidBrush(cNoteBack)
        Dim tFont As New Font("Arial", GetFontScale())
        Dim TextBrush As New SolidBrush(cNoteText)
        Dim MyPen As New Pen(Color.Red, 1)
        Dim ssText As String

        For i = 0 To NoteCount - 1
            If Annotations(i).Visible Then
                f = Annotations(i).Freq
                currentX = ScaleX(f)
                currentY = ScaleY(ConvertUnits(Annotations(i).Top, iUnits, 50), GraphBox)

                ' The note being dragged or selected (ActiveNote) is filled with the table
                ' background color so it stands out from the others.
                If i = ActiveNote Then
                    MyBrush.Color = cTableBack
                Else
                    MyBrush.Color = cNoteBack
                End If

                ' Coordinate notes are sized using a fixed template line instead of the real
                ' values, so the box keeps a stable width while its numbers change. The real text
                ' is put in before drawing.
                If Annotations(i).Coords Then
                    ssText = "-00.000 dBm @ 000.0000 MHz" & vbNewLine & Annotations(i).Text
                Else
                    ssText = Annotations(i).Text
                End If

                rectX = ctlGraphics.MeasureString(ssText, tFont).Width + 4
                rectY = ctlGraphics.MeasureString(ssText, tFont).Height
                ' An empty note would measure shorter than one text line, so its height is raised
                ' to the font height to keep it visible and clickable.
                If rectY < tFont.Height Then
                    rectY = tFont.Height
                End If

                ' The box goes right of the anchor when it fits inside the graph width, and flips
                ' to the left otherwise. Any flip while dragging moves the pointer by the box
                ' width and changes DistX0 by the same amount, so the pointer keeps the same
                ' position relative to the note.
                If currentX + rectX < GraphBox.Width Then
                    If Annotations(i).RightSide Then
                        ' go ahead and shift it
                        ' get pointer coordinates on screen
                        Dim newPoint As New Point(Windows.Forms.Cursor.Position.X + rectX, Windows.Forms.Cursor.Position.Y)
                        ' BlockMouseEvents stays True while DoEvents processes the messages caused
                        ' by the programmatic cursor move, and is then cleared.
                        BlockMouseEvents = True
                        Windows.Forms.Cursor.Position = newPoint
                        DistX0 = DistX0 + rectX
                        Application.DoEvents()
                        BlockMouseEvents = False
                    End If
                    Annotations(i).RightSide = False
                Else
                    If Annotations(i).RightSide = False Then
                        currentX = currentX - rectX
                        BlockMouseEvents = True
                        Cursor.Position = New Point(Windows.Forms.Cursor.Position.X - rectX, Windows.Forms.Cursor.Position.Y)
                        DistX0 = DistX0 - rectX
                        Application.DoEvents()
                        BlockMouseEvents = False
                        Annotations(i).RightSide = True
                    Else
                        ' A note already on the left side only needs its drawing position shifted;
                        ' the pointer was moved when it flipped.
                        currentX = currentX - rectX
                    End If
                End If

                ' The measured size is stored for PickupNote, which cannot find a note until it
                ' has been drawn once.
                Annotations(i).Width = rectX
                Annotations(i).Height = rectY

                MyR = New RectangleF(currentX, currentY, rectX, rectY)
                formGraphics.FillRectangle(MyBrush, MyR)

                If Annotations(i).Coords Then
                    ' The coordinate line shows the interpolated trace power times iMul with its
                    ' units, then the frequency multiplied by 1,000,000 and formatted by
                    ' ScaleFrequency.
                    ssText = Format(GetPowerFromFreq(f) * iMul, "#0.000") & sUnits & " " & ScaleFrequency(f * 1000000, 6, False)
                    ssText = ssText & vbNewLine & Annotations(i).Text
                Else
                    ssText = Annotations(i).Text
                End If

                formGraphics.DrawString(ssText, tFont, TextBrush, MyR)

                ' currentX is reset to the anchor, because it may have been moved for a left-side
                ' box. The red leader line then runs from the box's top edge to the trace at that
                ' frequency.
                currentX = ScaleX(f)
                boxL = ScaleY(GetPowerFromFreq(f), GraphBox)
                formGraphics.DrawLine(MyPen, currentX, currentY, currentX, boxL)
            End If
        Next i

        MyBrush.Dispose()
        tFont.Dispose()
        TextBrush.Dispose()
        MyPen.Dispose()

    End Sub

    ''' <summary>
    ''' Linearly interpolates the main trace's Y value at a frequency, clamping to the first or last
    ''' sample outside the sweep. This assumes MyX rises from sample to sample.
    ''' </summary>
    Private Function GetPowerFromFreq(ByVal Value As Single) As Single
        Dim i As Int32
        Dim cf As Single


        If Value < MyX(0) Then Value = MyX(0)
        If Value > MyX(UBound(MyX)) Then Value = MyX(UBound(MyX))


        ' This finds the first sample above Value, so MyX(i-1) <= Value < MyX(i) and the divisor
        ' below is never zero.
        For i = 1 To UBound(MyX)
            If Value < MyX(i) Then Exit For
        Next i

        ' When Value equals the last frequency, no sample is above it, i ends one past the end and
        ' the last Y is returned. A single-sample trace also ends here.
        If i > UBound(MyX) Then
            GetPowerFromFreq = MyY(i - 1)
        Else
            ' With MyX = {0, 10, 20}, MyY = {-50, -40, -60} and Value = 15: i = 2, cf = 0.5 and
            ' the result is -40 + 0.5 * (-20) = -50.
            cf = (Value - MyX(i - 1)) / (MyX(i) - MyX(i - 1))
            GetPowerFromFreq = MyY(i - 1) + cf * (MyY(i) - MyY(i - 1))
        End If


    End Function


    ''' <summary>
    ''' Hit-tests the pointer position DistX0, DistY0 against each note's box and makes the first
    ''' match, in index order, the active note with a hand cursor.
    ''' </summary>
    Private Function PickupNote() As Boolean
        ' Purpose : This routine checks to see if the pointer is within any note.

        Dim NotesBoundingBox As MyBox
        Dim i As Int16

        ' Clearing ActiveNote first means a miss leaves no note selected. On a miss the function
        ' returns its default of False.
        ActiveNote = -1

        For i = 0 To NoteCount - 1
            ' The box is rebuilt the way DrawAnnotations places it, including the left-side shift,
            ' but offset by the graph box's left and top. Width and height come from the last
            ' draw.
            NotesBoundingBox.Left = GraphBox.Left + ScaleX(Annotations(i).Freq)
            If Annotations(i).RightSide = True Then
                NotesBoundingBox.Left -= Annotations(i).Width
            End If
            NotesBoundingBox.Top = GraphBox.Top + ScaleY(ConvertUnits(Annotations(i).Top, iUnits, 50), GraphBox)
            NotesBoundingBox.Width = Annotations(i).Width
            NotesBoundingBox.Height = Annotations(i).Height
            If InBox(DistX0, DistY0, NotesBoundingBox) Then
                PickupNote = True
                ActiveNote = i
                Cursor = Cursors.Hand
                Return PickupNote
            End If
        Next i

        Return PickupNote

    End Function

    ''' <summary>
    ''' Returns a font size that keeps iFontSize on controls larger than 400 by 400 pixels and in
    ''' preview mode 2. Otherwise it scales by the smaller side over 400. For example, iFontSize 10
    ''' on a 300 by 500 control gives 7.5, which the Integer stores as 8. The result is never less
    ''' than 1.
    ''' </summary>
    Private Function GetFontScale() As Integer
        Dim px As Integer

        If (Me.Width > 400 And Me.Height > 400) Or iPreviewMode = 2 Then
            px = iFontSize
        ElseIf Me.Width < Me.Height Then
            px = iFontSize * (Me.Width / 400)
        Else
            px = iFontSize * (Me.Height / 400)
        End If

        If px < 1 Then px = 1
        GetFontScale = px

    End Function

    ''' <summary>
    ''' Handles marker navigation keys before child controls see them. Returning True consumes the
    ''' key, and keys not listed here return False so they pass on.
    ''' </summary>
    Protected Overrides Function ProcessCmdKey(ByRef msg As Windows.Forms.Message, ByVal keyData As Windows.Forms.Keys) As Boolean
        Dim retVal As Boolean = False
        Dim Point As Int16
        ' While the marker text box has focus, every key goes to it unchanged.
        If Me.ActiveControl Is txtMarkerEntry Then Return False

        If ActiveMarker > -1 Then
            Select Case keyData
                Case Keys.Home
                    ' A fixed marker does not move, but the key is still consumed.
                    If (Markers(ActiveMarker).State And MarkerState.Fixed) = MarkerState.Fixed Then
                        'do nothing
                    ElseIf bDeltaActive Then
                        Markers(ActiveMarker).Point = 0
                        Markers(ActiveMarker).Freq = MyX(0)

                    Else
                        Markers(ActiveMarker).Point = 0
                        Markers(ActiveMarker).Freq = MyX(0)
                        SetMarker2Freq(MyX(0), ActiveMarker)
                    End If
                    retVal = True
                Case Keys.End
                    Point = UBound(MyX)
                    If (Markers(ActiveMarker).State And MarkerState.Fixed) = MarkerState.Fixed Then
                        'do nothing
                    ElseIf bDeltaActive Then
                        Markers(ActiveMarker).Point = Point
                        Markers(ActiveMarker).Freq = MyX(Point)
                    Else
                        Markers(ActiveMarker).Point = Point
                        Markers(ActiveMarker).Freq = MyX(Point)
                        Markers(ActiveMarker).Power = TracePower(Markers(ActiveMarker).Trace)(Point)
                        SetMarker2Freq(MyX(Point), ActiveMarker)
                    End If
                    retVal = True
                Case Keys.Right
                    If (Markers(ActiveMarker).State And MarkerState.Fixed) = MarkerState.Fixed Then
                        'do nothing
                    ElseIf bDeltaActive Then
                        ' Searching down from the second-last sample finds the last sample at or
                        ' below the marker frequency, then moves one sample right. With MyX = {0,
                        ' 10, 20, 30}, a marker at 10 moves to 20, and a marker at 30 stays at 30.
                        ' A marker below MyX(0) ends with Point = -1 and moves to sample 0.
                        For Point = UBound(MyX) - 1 To 0 Step -1
                            If MyX(Point) <= Markers(ActiveMarker).Freq Then Exit For
                        Next Point
                        Markers(ActiveMarker).Point = Point + 1
                        Markers(ActiveMarker).Freq = MyX(Point + 1)
                    Else
                        For Point = UBound(MyX) - 1 To 0 Step -1
                            If MyX(Point) <= Markers(ActiveMarker).Freq Then Exit For
                        Next Point
                        Markers(ActiveMarker).Point = Point + 1
                        Markers(ActiveMarker).Freq = MyX(Point + 1)
                        Markers(ActiveMarker).Power = TracePower(Markers(ActiveMarker).Trace)(Point + 1)
                    End If
                    retVal = True
                Case Keys.Left
                    If (Markers(ActiveMarker).State And MarkerState.Fixed) = MarkerState.Fixed Then
                        'do nothing
                    ElseIf bDeltaActive Then
                        ' Searching up from sample 1 finds the first sample at or above the marker
                        ' frequency, then moves one sample left. With MyX = {0, 10, 20, 30}, a
                        ' marker at 20 moves to 10, and a marker at 0 stays at 0.
                        For Point = 1 To UBound(MyX) - 1
                            If MyX(Point) >= Markers(ActiveMarker).Freq Then Exit For
                        Next Point
                        Markers(ActiveMarker).Point = Point - 1
                        Markers(ActiveMarker).Freq = MyX(Point - 1)
                    Else
                        For Point = 1 To UBound(MyX) - 1
                            If MyX(Point) >= Markers(ActiveMarker).Freq Then Exit For
                        Next Point
                        Markers(ActiveMarker).Point = Point - 1
                        Markers(ActiveMarker).Freq = MyX(Point - 1)
                        Markers(ActiveMarker).Power = TracePower(Markers(ActiveMarker).Trace)(Point - 1)
                    End If
                    retVal = True
                Case Keys.PageDown
                    If (Markers(ActiveMarker).State And MarkerState.Fixed) = MarkerState.Fixed Then
                    ElseIf bDeltaActive Then
                        ' Page keys jump 25 samples and clamp at the ends of the sweep.
                        Point = Markers(ActiveMarker).Point + 25
                        If Point > UBound(MyX) Then Point = UBound(MyX)
                        Markers(ActiveMarker).Point = Point
                        Markers(ActiveMarker).Freq = MyX(Point)
                    Else
                        Point = Markers(ActiveMarker).Point + 25
                        If Point > UBound(MyX) Then Point = UBound(MyX)
                        Markers(ActiveMarker).Point = Point
                        Markers(ActiveMarker).Freq = MyX(Point)
                        Markers(ActiveMarker).Power = TracePower(Markers(ActiveMarker).Trace)(Point)
                    End If
                    retVal = True
                Case Keys.PageUp
                    If (Markers(ActiveMarker).State And MarkerState.Fixed) = MarkerState.Fixed Then
                    ElseIf bDeltaActive Then
                        Point = Markers(ActiveMarker).Point - 25
                        If Point < 0 Then Point = 0
                        Markers(ActiveMarker).Point = Point
                        Markers(ActiveMarker).Freq = MyX(Point)
                    Else
                        Point = Markers(ActiveMarker).Point - 25
                        If Point < 0 Then Point = 0
                        Markers(ActiveMarker).Point = Point
                        Markers(ActiveMarker).Freq = MyX(Point)
                        Markers(ActiveMarker).Power = TracePower(Markers(ActiveMarker).Trace)(Point)
                    End If
                    retVal = True
                Case Keys.Clear
                    ' Clear toggles delta mode only for a marker with the Enable state. For any
                    ' other marker it forces delta mode off.
                    bDeltaActive = CBool(Not bDeltaActive) And CBool(Markers(ActiveMarker).State And MarkerStates.Enable)
                    retVal = True
                Case Keys.Up
            End Select

            ' After a handled key, the powers are refreshed from the main trace. When marker 1 is
            ' the reference, marker 0 holds an absolute power and markers 1 to 5 hold powers
            ' relative to it.
            If retVal Then
                Point = Markers(ActiveMarker).Point
                If Point >= 0 And Point <= UBound(MyY) Then
                    If bMarker1asReference Then
                        Markers(0).Power = MyY(Markers(0).Point)
                        Markers(1).Power = MyY(Markers(1).Point) - Markers(0).Power
                        Markers(2).Power = MyY(Markers(2).Point) - Markers(0).Power
                        Markers(3).Power = MyY(Markers(3).Point) - Markers(0).Power
                        Markers(4).Power = MyY(Markers(4).Point) - Markers(0).Power
                        Markers(5).Power = MyY(Markers(5).Point) - Markers(0).Power
                    ElseIf bDeltaActive AndAlso Point > 0 Then
                        SetMarker2Freq(Markers(ActiveMarker).Freq, ActiveMarker)
                    End If
                Else
                    ' A point outside MyY gets a power of 9999 instead of an out-of-range read.
                    Markers(ActiveMarker).Power = 9999
                End If
                UpdateActiveMarkerValue()
                SetUpControl()
                UpdateMarkerTableValues()
            End If


        End If


        Return retVal
    End Function

    Private Function ActiveTraceX(ByVal index As Integer) As Double
        Select Case index
            Case 0
                Return 0
            Case 1
                Dim traceX As Double = MyX(index)
                Return 0
            Case Else
                Return 0
        End Select
    End Function

    Private Function ActiveTraceY(ByVal index As Integer) As Double
        Select Case index
            Case 0
                Return 0
            Case Else
                Return 0
        End Select
    End Function

    ''' <summary>
    ''' The wheel scrolls the marker table when the pointer is over it, changes smoothing over the
    ''' smoothing label, moves the active marker if there is one, and otherwise zooms the view.
    ''' </summary>
    Private Sub Control_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel
        Dim wheelStep, newPoint As Int32
        Dim px As Integer

        ' Squaring the notch count speeds up fast spins. One notch (120) gives a step of 1, two
        ' batched notches (240) give 4, and a half notch (60) gives 0.25, which rounds to 0 in the
        ' Int32.
        wheelStep = Math.Sign(e.Delta) * ((e.Delta / 120) ^ 2)
        If markerTable.Contains(e.Location.X, e.Location.Y) Then
            'hide explicitly since when scrolling down, the control passed in is the bitmap, not the table, so events for the table don't get fired.
            If markerModeControl IsNot Nothing Then
                markerModeControl.Hide()
            End If
            If markerRefControl IsNot Nothing Then
                markerRefControl.Hide()
            End If
            If traceSelectControl IsNot Nothing Then
                traceSelectControl.Hide()
            End If
            PanelEntry.Visible = False
            ' The table scrolls 10 per event in the wheel's direction, whatever the size of Delta.
            Dim sign As Single = e.Delta / Math.Abs(e.Delta)
            markerTable.Scroll(-sign * 10)
            Exit Sub

        ElseIf bTraceSmoothing And InBox(e.X, e.Y, SmoothingBox) Then
            ChangeSmoothingPercent(SmoothingPercent, wheelStep)
        ElseIf ActiveMarker > -1 Then
            If (Markers(ActiveMarker).State And MarkerState.Fixed) = MarkerState.Fixed Then Exit Sub

            ' The marker moves by wheelStep samples, clamped to the sweep. Its frequency and power
            ' are read from the arrays of the trace it is assigned to.
            newPoint = Markers(ActiveMarker).Point + wheelStep
            If newPoint < 0 Then newPoint = 0
            If newPoint > UBound(MyX) Then
                newPoint = UBound(MyX)
            End If

            Markers(ActiveMarker).Point = newPoint
            Markers(ActiveMarker).Freq = TraceXSelector(Markers(ActiveMarker).Trace)(newPoint)
            Markers(ActiveMarker).Power = TraceYSelector(Markers(ActiveMarker).Trace)(newPoint)

            'Update the markertable values if the active marker is a reference in the active delta
            For px = 0 To 11
                If (Markers(px).State And MarkerStates.DeltaRef) = MarkerStates.DeltaRef Then
                    If Markers(px).Ref = ActiveMarker + 1 Then
                        markerTableModel(px).XValue = Markers(px).Freq - Markers(ActiveMarker).Freq
                        If iUnits = AmplitudeUnits.W Or iUnits = AmplitudeUnits.V Or iUnits = AmplitudeUnits.A Then
                            markerTableModel(px).YValue = Markers(px).Power / Markers(ActiveMarker).Power
                        Else
                            markerTableModel(px).YValue = Markers(px).Power - Markers(ActiveMarker).Power
                        End If
                    End If
                End If
            Next px

        ElseIf ActiveMarker > -1 Then
            If (Markers(ActiveMarker).State And MarkerState.Fixed) = MarkerState.Fixed Then Exit Sub
            newPoint = Markers(ActiveMarker).Point + wheelStep
            If newPoint < 0 Then newPoint = 0
            If newPoint > UBound(MyX) Then newPoint = UBound(MyX)
            Markers(ActiveMarker).Point = newPoint
            Markers(ActiveMarker).Freq = MyX(newPoint)
        Else

            ' Each X edge moves by wheelStep sample spacings and each Y edge by wheelStep/(10*iMul), so
            ' turning the wheel away from the user widens the view. With a spacing of 2 and iMul
            ' of 1, one notch moves the X edges by 2 and the Y edges by 0.1.
            MinX -= (wheelStep * (MyX(1) - MyX(0)))
            MaxX += (wheelStep * (MyX(1) - MyX(0)))

            MinY -= wheelStep / (iMul * 10)
            MaxY += wheelStep / (iMul * 10)

            'make sure these are ok
            Call ValidateScaling()
            ' Auto-scaling is turned off so the next DrawYLabels keeps the zoomed range instead of
            ' recomputing it from the data.
            mAutoScale = False

        End If

        UpdateActiveMarkerValue()
        SetUpControl()

    End Sub

    ''' <summary>
    ''' As the marker table scrolls, the table is redrawn only while it is shown, then the bitmap is
    ''' redrawn and the entry panel is hidden, because its position may no longer match the table.
    ''' </summary>
    Private Sub MarkerTable_Scrolling(ByVal sender As Object, ByVal e As EventArgs) Handles markerTable.Scrolling
        If bShowMarkerTable Then
            Call DrawMarkerTable()
        End If
        RedrawBitmap()
        PanelEntry.Visible = False
    End Sub

End Class
