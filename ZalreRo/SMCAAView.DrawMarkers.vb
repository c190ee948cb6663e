' Draws the grid circles and arcs of a Smith chart and the markers on rectangular graphs, and
' exposes properties that read and change marker state, frequency and display options. SmithCircle
' gets the chart radius in pixels from SmithScale and calls CircleIntersect to find where a
' reactance arc meets a resistance circle, which tells it where to stop each arc and where to put
' its label. All drawing goes to the shared ctlGraphics surface, with colors and font size taken
' from the control's settings. The marker setters write into MyData and call SetUpControl when
' bAutoRedraw is set. DrawMarkers reads that same marker data each time a graph box is painted.
Imports VB = Microsoft.VisualBasic

Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Optional highlight color for the active marker or delta marker. While it is Color.Empty,
    ''' DrawMarkers does not change the pen, so the marker keeps cMarkerColor or whichever color was
    ''' set for an earlier marker in the same pass.
    ''' </summary>
    Dim ActiveMkrColor As Color
    ''' <summary>
    ''' Optional color for markers that are on but not active, with the same Color.Empty rule as
    ''' ActiveMkrColor.
    ''' </summary>
    Dim InActiveMkrColor As Color


#Region "SMITH  CHART  DRAWING"

    '*******************************************************************************
    ' SMITH CHART DRAWING ROUTINES
    '*******************************************************************************
    Private Sub SmithCircle(aBox As MyBox, ByVal C As Single, Optional ClearPosition As Boolean = False)
        ' Draws one resistance circle of normalized value C and, for nonzero C, the reactance arcs
        ' for -C and +C, with their labels. In normalized units the chart has radius 1 and center
        ' (cx, cy). The resistance circle has center C/(1+C) and radius 1/(1+C). The reactance
        ' circles have center (1, ±1/C) and radius 1/C. All of these are multiplied by the pixel
        ' radius from SmithScale. Pass ClearPosition = True on the first call of a series to reset
        ' the label spacing.
        Dim yWidth As Integer, TextHeight As Integer
        Dim cx As Single, cy As Single
        Dim r As Single
        Dim Scale As Single
        Dim sX As Single, sY As Single, sDia As Single
        Dim sText As String
        Dim Font1 As Font
        Dim FontScale As Single
        Dim TextBrush As SolidBrush
        Dim LinePen As Pen
        Dim newX As Single
        Dim newY As Single
        Dim tempX As Single
        Dim tempY As Single

        ' The font, brush and pen are created on every call and disposed at the end of the sub.
        FontScale = GetFontScale()
        Font1 = New Font("Arial", FontScale)
        TextBrush = New SolidBrush(cTextColor)
        LinePen = New Pen(cGridColor, 1)

        ' The chart center is the middle of the box, moved by the user offsets SmithCenterX and
        ' SmithCenterY, in pixels.
        cx = aBox.Left + aBox.Width / 2 + MyData.SmithCenterX
        cy = aBox.Top + aBox.Height / 2 + MyData.SmithCenterY
        r = SmithScale(aBox)

        'center of circle
        sX = C / (1 + C)
        ' With C = 1 the center is at 0.5 and the radius is 0.5, so the circle passes through the
        ' chart center and touches the right edge.
        Scale = 1 / (1 + C)

        ' SaveX keeps its value between calls. It holds the pixel x just past the last resistance
        ' label drawn, so a later label is drawn only when its circle starts to the right of it,
        ' which keeps labels of closely spaced circles apart.
        Static SaveX As Integer = 0
        If ClearPosition Then SaveX = 0
        TextHeight = ctlGraphics.MeasureString("Hy", Font1).Height

        ' Converts to a pixel bounding box whose left edge is cx + r·C/(1+C) − r/(1+C). For C = 1
        ' and r = 200, the diameter is 200 and the left edge is exactly cx.
        sDia = 2 * Scale * r
        sX = cx + r * sX - sDia / 2
        sY = cy - sDia / 2

        ctlGraphics.DrawEllipse(LinePen, sX, sY, sDia, sDia)

        ' The label is drawn only when this circle's left edge is past the previous label. Its end
        ' is measured with an extra "0" so that one character of gap is kept before the next
        ' label.
        If sX > SaveX Then
            ctlGraphics.DrawString(VB.Format(C, ""), Font1, TextBrush, sX + 2, cy - yWidth)
            SaveX = sX + ctlGraphics.MeasureString(VB.Format(C, "") & "0", Font1).Width
        End If

        ' Now draw the rho circles
        If Not C = 0 Then
            ' Angle receives the full arc sweep in degrees from CircleIntersect. tempAngle stays 0
            ' unless a cut-off circle is chosen below, in which case both arcs start on that
            ' circle instead of at the chart's right edge.
            Dim Angle As Single = 0
            Dim tempAngle As Single = 0
            ' The reactance circle for C has center (1, 1/C) and radius 1/C. For C = 1 and r =
            ' 200, the bounding box starts at (cx, cy) and is 400 pixels wide, so the circle
            ' touches the horizontal axis at the chart's right edge (cx + r, cy). This division by
            ' C is why the block is skipped when C = 0.
            sY = 1 / C
            sX = 1#
            Scale = 1 / C
            sDia = Scale * 2 * r
            sX = cx + r * sX - sDia / 2
            sY = cy + r * sY - sDia / 2

            ' The intersection with resistance circle 0, the outer rim, gives the label point and
            ' the sweep. For C = 1 it is normalized (0, 1), which is pixel (cx, cy + r), the
            ' bottom of the chart, and Angle is 90.
            If CircleIntersect(0, C, newX, newY, Angle) Then
                ' For C below 1 the arcs stop at resistance circle 2. For C from 1 up to below 5
                ' they stop at resistance circle 6. For C of 5 or more tempAngle stays 0, so the
                ' arcs run all the way to the right edge point.
                If C < 1 Then
                    CircleIntersect(2, C, tempX, tempY, tempAngle)
                ElseIf C < 5 Then 'Can't print out scaling that goes too far beyond the edge
                    CircleIntersect(6, C, tempX, tempY, tempAngle)
                End If
                ' Converts the normalized intersection to pixels. Screen y grows downward, so this
                ' point lies below the axis, where the −C arc and label go.
                newX = cx + r * newX
                newY = cy + r * newY

            End If

            ' Any exception from the drawing calls in this block is discarded, so the caller
            ' continues with the next circle.
            Try
                sText = VB.Format(-C, "")
                yWidth = ctlGraphics.MeasureString(sText, Font1).Width

                ' GDI+ measures angles clockwise from the positive x axis, so 270 is the top of
                ' the lower reactance circle, the point (cx + r, cy). A negative sweep runs
                ' counterclockwise on screen and ends at 270 − Angle. For C = 1 with no cut-off,
                ' that is 180, the circle's leftmost point (cx, cy + r).
                ctlGraphics.DrawArc(LinePen, sX, sY, sDia, sDia, 270 - tempAngle, -Angle + tempAngle)
                ' Shifts the label left by a share of its width that shrinks as Angle grows. At
                ' Angle 90 it moves half its width, which centers it on the intersection; at 180
                ' it does not move.
                ctlGraphics.DrawString(sText, Font1, TextBrush, newX - (1 - Math.Abs(Angle) / 180) * yWidth, newY)
                ' Moving the box up by one diameter gives the mirror circle centered at (1, −1/C).
                ' Reflecting newY across cy gives the matching intersection above the axis.
                sY = sY - sDia
                newY = 2 * cy - newY
                sText = VB.Format(C, "")
                yWidth = ctlGraphics.MeasureString(sText, Font1).Width
                ' Starting at 90 + tempAngle, near the bottom of the upper circle, and sweeping
                ' clockwise by Angle − tempAngle mirrors the lower arc.
                ctlGraphics.DrawArc(LinePen, sX, sY, sDia, sDia, 90 + tempAngle, Angle - tempAngle)
                ' Raised by TextHeight so the +C label sits above its intersection, mirroring the
                ' −C label, which hangs below.
                ctlGraphics.DrawString(sText, Font1, TextBrush, newX - (1 - Math.Abs(Angle) / 180) * yWidth, newY - TextHeight)
            Catch
            End Try
        End If


        LinePen.Dispose()
        Font1.Dispose()
        TextBrush.Dispose()

    End Sub

    ''' <summary>
    ''' Intersects resistance circle R (center (R/(1+R), 0), radius 1/(1+R)) with reactance circle X
    ''' (center (1, 1/X), radius 1/X) by the two-circle construction. D is the distance between the
    ''' centers. T is the distance from the first center to the chord midpoint (X0, Y0). yOffset is
    ''' half the chord. Both circles pass through (1, 0), so that point is one of the two
    ''' intersections. The point returned is the one offset along (−ΔY, ΔX)/D; for R = 0, X = 1 it
    ''' is (0, 1). The function returns True in every case, and X must be nonzero.
    ''' </summary>
    Private Function CircleIntersect(ByVal R As Single, ByVal X As Single, ByRef Xi As Single, ByRef Yi As Single, ByRef Angle As Single) As Boolean
        Dim X1 As Single
        Dim Y1 As Single, X21 As Single, Y2 As Single, rg As Single, ri As Single
        Dim D As Single
        Dim T As Single
        Dim yOffset As Single
        Dim X0 As Single, Y0 As Single

        Y1 = 0#
        X1 = R / (1 + R)
        rg = 1 / (1 + R)
        Y2 = 1 / X
        X21 = 1#
        ri = 1 / X
        D = Math.Sqrt((X21 - X1) ^ 2 + (Y2 - Y1) ^ 2)
        T = ((rg ^ 2 - ri ^ 2 + D ^ 2) / (2 * D))
        yOffset = Math.Sqrt(rg ^ 2 - T ^ 2)
        X0 = X1 + T * (X21 - X1) / D
        Y0 = Y1 + T * (Y2 - Y1) / D
        Xi = X0 - yOffset * (Y2 - Y1) / D
        Yi = Y0 + yOffset * (X21 - X1) / D
        ' The reactance circle is tangent to the horizontal axis at (1, 0), so by the
        ' tangent-chord rule the central angle is twice the chord's slope angle. 90/Asin(1) equals
        ' 180/π and converts radians to degrees. For (0, 1) this gives 2·45 = 90.
        Angle = 2 * Math.Atan(Yi / (X21 - Xi)) * 90 / Math.Asin(1#)
        CircleIntersect = True
    End Function

    ''' <summary>
    ''' Pixel radius of the chart: 0.475 of each box dimension, less room for one line or two digits
    ''' of label text. The smaller of the two is taken and scaled by SmithZoom. Example: a 400×300
    ''' box with text 14 high and "05" 14 wide gives min(176, 128.5) = 128.5, times the zoom.
    ''' </summary>
    Private Function SmithScale(aBox As MyBox) As Single
        Dim EffectiveRadius As Single, XRadius As Single, YRadius As Single
        Dim FontScale As Single
        Dim Font1 As Font

        FontScale = GetFontScale()
        Font1 = New Font("Arial", FontScale)

        YRadius = 0.475 * (aBox.Height) - ctlGraphics.MeasureString("1", Font1).Height
        XRadius = 0.475 * (aBox.Width) - ctlGraphics.MeasureString("05", Font1).Width
        If XRadius < YRadius Then YRadius = XRadius
        EffectiveRadius = MyData.SmithZoom * YRadius
        SmithScale = EffectiveRadius
        Font1.Dispose()
    End Function

#End Region

#Region "Marker Routines"

    '*****************************************************************************************
    'SetMarkerState returns true if the given marker number is ON, false otherwise.
    '   If the marker number is out of bounds (less than 1 or greater than MarkerUbound + 1), returns false
    Public Property SetMarkerState(ByVal MarkerNumber As Short) As Boolean
        Get
            ' Marker numbers are 1-based, from 1 to MarkerUbound + 1, and map to array index
            ' MarkerNumber − 1. An out-of-range number leaves the getter at its default of False.
            ' A nonzero masked State converts to True.
            If MarkerNumber > 0 And MarkerNumber <= (MarkerUbound + 1) Then
                SetMarkerState = (MyData.Markers(MarkerNumber - 1).State And MKR_FLAG_ON_OFF)
            End If
        End Get
        Set(Value As Boolean)
            If MarkerNumber > 0 And MarkerNumber <= (MarkerUbound + 1) Then
                ' Value is stored as the whole State value rather than being ORed into or masked
                ' out of the on/off bit as SetDeltaMarkerState does.
                MyData.Markers(MarkerNumber - 1).State = Value
                ' With bAutoRedraw set, SetUpControl runs after every change, so setting several
                ' markers redraws once per call.
                If bAutoRedraw Then
                    SetUpControl()
                End If
            End If

        End Set
    End Property

    ''' <summary>
    ''' Reads or switches only the on/off flag of a delta marker, using the same 1-based range as
    ''' SetMarkerState.
    ''' </summary>
    Public Property SetDeltaMarkerState(ByVal MarkerNumber As Short) As Boolean
        Get
            If MarkerNumber > 0 And MarkerNumber <= (MarkerUbound + 1) Then
                SetDeltaMarkerState = (MyData.DeltaMarkers(MarkerNumber - 1).State And MKR_FLAG_ON_OFF)
            End If
        End Get
        Set(Value As Boolean)
            If MarkerNumber > 0 And MarkerNumber <= (MarkerUbound + 1) Then
                If Value Then
                    ' OR sets the on/off flag and leaves the other State bits as they are.
                    MyData.DeltaMarkers(MarkerNumber - 1).State = (MyData.DeltaMarkers(MarkerNumber - 1).State Or MKR_FLAG_ON_OFF)
                Else
                    ' Masking with &HFFFE clears bit 0 and keeps bits 1 through 15.
                    MyData.DeltaMarkers(MarkerNumber - 1).State = (MyData.DeltaMarkers(MarkerNumber - 1).State And &HFFFE)
                End If
                If bAutoRedraw Then
                    SetUpControl()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored delta frequency directly. The setter passes the value, the
    ''' marker number and the fixed arguments −1 and 0 to SetMarker2Freq rather than writing Freq
    ''' itself.
    ''' </summary>
    Public Property SetDeltaMarker(ByVal MarkerNumber As Short) As Single
        Get
            If MarkerNumber > 0 And MarkerNumber <= (MarkerUbound + 1) Then
                SetDeltaMarker = MyData.DeltaMarkers(MarkerNumber - 1).Freq
            End If
        End Get
        Set(value As Single)
            If MarkerNumber > 0 And MarkerNumber <= (MarkerUbound + 1) Then
                SetMarker2Freq(value, MarkerNumber, -1, 0)
                If bAutoRedraw Then
                    SetUpControl()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' The setter writes Freq directly with no range check against any graph. DrawMarkers later
    ''' shows a frequency outside a box as an edge arrow.
    ''' </summary>
    Public Property SetMarker(ByVal MarkerNumber As Short) As Single
        Get
            If MarkerNumber > 0 And MarkerNumber <= (MarkerUbound + 1) Then
                'Set the return value equal to the requested marker Value

                SetMarker = MyData.Markers(MarkerNumber - 1).Freq
            End If
        End Get
        Set(value As Single)
            If MarkerNumber > 0 And MarkerNumber <= (MarkerUbound + 1) Then
                MyData.Markers(MarkerNumber - 1).Freq = value
                If bAutoRedraw Then
                    SetUpControl()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' bSnaptoPoint is passed to GetYValue when DrawMarkers computes each marker's height on the
    ''' trace.
    ''' </summary>
    Public Property SnapMarkerstoData() As Boolean
        Get
            SnapMarkerstoData = bSnaptoPoint
        End Get
        Set(value As Boolean)

            bSnaptoPoint = value
            If bAutoRedraw Then SetUpControl()
        End Set
    End Property


    ''' <summary>
    ''' Unlike the other setters here, this one does not call SetUpControl, so the change appears
    ''' only at the next redraw.
    ''' </summary>
    Public Property SmithCoords() As Boolean
        Get
            SmithCoords = MyData.bSmithCoords
        End Get
        Set(value As Boolean)
            MyData.bSmithCoords = value
        End Set
    End Property

    'Draws the Markers on the screen if there are any.
    Private Sub DrawMarkers(ByRef gBox As GraphBox)
        ' Draws every marker and delta marker that is on for this graph box, and only when it is
        ' the active measurement. Markers inside the x range get a line or triangle plus an
        ' optional number. Markers left or right of the range get an arrow label at that edge.
        ' Each index i runs the marker pass and then the delta pass, and both share one pen and
        ' one label brush whose color and width are reset per marker.
        Dim i As Short
        Dim LineP As System.Drawing.Pen
        Dim TextDef As System.Drawing.Font
        Dim FontScale As Single
        Dim TextBrush As SolidBrush
        Dim TextBrush2 As SolidBrush
        Dim X As Integer, Y As Single
        Dim yStart As Integer, yEnd As Integer
        Dim MkrY As Single
        Dim iTextWidth As Integer
        Dim sText As String, sx As SizeF
        Dim bMkrOn As Boolean
        Dim bDeltaMkrOn As Boolean

        'Marker data is not guaranteed to be sorted in frequency when read from
        'Version 3 or 4 data files so Marker values are not necessarily checked in sequence

        If gBox.isActiveMeasurement Then
            ' The pen and TextBrush2 start in cMarkerColor. Only these two are recolored and used
            ' for drawing.
            LineP = New System.Drawing.Pen(cMarkerColor, 1)
            TextBrush = New SolidBrush(cMarkerColor)
            FontScale = GetFontScale()
            TextDef = New Font("Arial", FontScale, FontStyle.Bold)
            TextBrush2 = New SolidBrush(cMarkerColor)

            'Now draw the current Marker


            bMkrOn = False
            bDeltaMkrOn = False

            ' i is the 0-based marker index, and labels show i + 1.
            For i = 0 To (MarkerUbound)
                'Code Reads the Marker State for All Marker States
                If AppVersion < MarkerAppVersionCutoff Then
                    ' Below MarkerAppVersionCutoff the on/off flag comes from the Markers State
                    ' bits. At or above it, it comes from the active channel's MarkerList entry.
                    ' Frequencies are always read from Markers.
                    bMkrOn = (MyData.Markers(i).State And MKR_FLAG_ON_OFF) > 0
                Else
                    bMkrOn = MyData.MarkerList(MyData.ActiveChannel).State(i).IsOn

                End If
                If bMkrOn Then
                    ' A marker is highlighted only when it is the ActiveMarker and the delta is
                    ' not the active one. This lets marker i and delta i share an index without
                    ' both being highlighted.
                    If i = MyData.ActiveMarker And Not MyData.bDeltaActive Then
                        If Not ActiveMkrColor.IsEmpty Then
                            LineP.Color = ActiveMkrColor
                            TextBrush2.Color = ActiveMkrColor
                        End If
                    Else
                        If Not InActiveMkrColor.IsEmpty Then
                            LineP.Color = InActiveMkrColor
                            TextBrush2.Color = InActiveMkrColor
                        End If
                    End If

                    ' And binds tighter than Or, so the frequency-axis branch runs for any graph
                    ' other than DistRL and DistSWR, and for every graph type when AppVersion is
                    ' below the cutoff.
                    If Not (gBox.GraphType = DrawModes.DistRL) And Not (gBox.GraphType = DrawModes.DistSWR) _
                    Or AppVersion < MarkerAppVersionCutoff Then

                        ' Inside this branch the width is set as 1 minus a Boolean. True converts
                        ' to −1, so the active marker is drawn 2 pixels wide and the others 1
                        ' pixel.
                        If MyData.Markers(i).Freq >= gBox.MinX And MyData.Markers(i).Freq <= gBox.MaxX Then
                            'line width
                            LineP.Width = 1 - (i = MyData.ActiveMarker And Not MyData.bDeltaActive)

                            'position of marker line in pixels
                            X = gBox.Location.Left + ScaleX(MyData.Markers(i).Freq, gBox)
                            ' Y is the trace value at the marker, from GetYValue (snapped to a
                            ' data point when bSnaptoPoint is set), converted to a pixel row.
                            Y = gBox.Location.Top + ScaleY(GetYValue(gBox, MyData.Markers(i).Freq,
                                    bSnaptoPoint), gBox)
                            ' Strict comparisons: a marker whose pixel x falls exactly on a box
                            ' edge passes the frequency check but draws neither a marker nor an
                            ' arrow.
                            If X > gBox.Location.Left And X < gBox.Location.Left + gBox.Location.Width Then
                                Select Case iMarkerType
                                    Case MarkerTypes.Line
                                        'draw marker line
                                        yStart = gBox.Location.Top + ScaleY(gBox.MinY, gBox)
                                        yEnd = gBox.Location.Top + ScaleY(gBox.MaxY, gBox)
                                        ctlGraphics.DrawLine(LineP, X, yStart, X, yEnd)
                                    ' A downward-pointing triangle 8 pixels wide and 8 high, with
                                    ' its tip at (X, Y). Clamping Y to at least Top + 9 keeps the
                                    ' top edge at Top + 1 or lower, and the second clamp keeps the
                                    ' tip inside the box.
                                    Case MarkerTypes.Triangle
                                        'checks if Marker falls under Title bar
                                        If Y < gBox.Location.Top + 9 Then Y = gBox.Location.Top + 9
                                        'checks if Marker falls outside of graph
                                        If Y > gBox.Location.Top + gBox.Location.Height Then
                                            Y = gBox.Location.Top + gBox.Location.Height
                                        End If
                                        ctlGraphics.DrawLine(LineP, X, Y, X + 4, Y - 8)
                                        ctlGraphics.DrawLine(LineP, X + 4, Y - 8, X - 4, Y - 8)
                                        ctlGraphics.DrawLine(LineP, X - 4, Y - 8, X, Y)
                                End Select

                                'determines position of Marker number
                                If bShowMarkerNumbers Then
                                    ' The number sits its own height plus 10 pixels above the
                                    ' marker point and is clamped to the box rows. Line markers
                                    ' get the text just left of the line; triangles get it
                                    ' centered, so a 20-pixel-wide label starts at X − 10.
                                    sText = VB.Format(i + 1, "")
                                    sx = ctlGraphics.MeasureString(sText, TextDef)
                                    iTextWidth = sx.Width
                                    MkrY = Y
                                    sx = ctlGraphics.MeasureString(sText, TextDef)
                                    Y = MkrY - sx.Height - 10
                                    If Y < gBox.Location.Top Then Y = gBox.Location.Top
                                    If Y > gBox.Location.Top + gBox.Location.Height - 1 Then _
                                            Y = gBox.Location.Top + gBox.Location.Height - 1
                                    If Not iMarkerType = MarkerTypes.Line Then iTextWidth = iTextWidth / 2
                                    ctlGraphics.DrawString(sText, TextDef, TextBrush2, X - iTextWidth, Y)
                                End If

                            End If 'X in range

                        ElseIf (MyData.Markers(i).Freq < gBox.MinX) Then
                            ' Off-range labels are stacked by index: Y = Top + i·(Height − 10)/6 +
                            ' 5. For a 310-pixel box, i = 0 sits at Top + 5 and i = 6 at Top +
                            ' 305, so seven indexes fill the height.
                            sText = "◄" & VB.Format(i + 1, "")
                            Y = gBox.Location.Top + i * (gBox.Location.Height - 10) / 6 + 5
                            ctlGraphics.DrawString(sText, TextDef, TextBrush2, gBox.Location.Left + 2, Y)

                        ElseIf (MyData.Markers(i).Freq > gBox.MaxX) Then
                            sText = VB.Format(i + 1, "") & "►"
                            sx = ctlGraphics.MeasureString(sText, TextDef)
                            iTextWidth = sx.Width
                            Y = gBox.Location.Top + i * (gBox.Location.Height - 10) / 6 + 5
                            ctlGraphics.DrawString(sText, TextDef, TextBrush2, gBox.Location.Left + gBox.Location.Width - iTextWidth - 2, Y)
                        End If

                    Else 'Distance v.s.  SWR or R/L Graphs

                        ' Marker frequency changes to distance, equivalent markers may be calculated. 
                        Dim tempX As Double = 0

                        ' The marker position changes as the clocate changes for the marker in Rectangular plots with distance units
                        ' Convert marker position to the clocated axis                     
                        tempX = (MyData.Markers(i).Freq - MyData.Distance(0)) / (MyData.Distance(MyData.Distance.Length - 1) - MyData.Distance(0))
                        ' The first line turns the marker value into a fraction of the distance
                        ' span and this line maps it back. tempX therefore equals the marker value
                        ' up to rounding, and the checks below then use the same rules as the
                        ' frequency branch.
                        tempX = tempX * (MyData.Distance(MyData.Distance.Length - 1) - MyData.Distance(0)) + MyData.Distance(0)

                        ' Same drawing rules as the frequency branch, but the position is found
                        ' with tempX instead of the stored frequency.
                        If tempX >= gBox.MinX And tempX <= gBox.MaxX Then
                            'line width
                            LineP.Width = 1 - (i = MyData.ActiveMarker And Not MyData.bDeltaActive)

                            'position of marker line in pixels
                            X = gBox.Location.Left + ScaleX(tempX, gBox)
                            Y = gBox.Location.Top + ScaleY(GetYValue(gBox, tempX,
                                    bSnaptoPoint), gBox)
                            If X > gBox.Location.Left And X < gBox.Location.Left + gBox.Location.Width Then
                                Select Case iMarkerType
                                    Case MarkerTypes.Line
                                        'draw marker line
                                        yStart = gBox.Location.Top + ScaleY(gBox.MinY, gBox)
                                        yEnd = gBox.Location.Top + ScaleY(gBox.MaxY, gBox)
                                        ctlGraphics.DrawLine(LineP, X, yStart, X, yEnd)
                                    Case MarkerTypes.Triangle
                                        'checks if Marker falls under Title bar
                                        If Y < gBox.Location.Top + 9 Then Y = gBox.Location.Top + 9
                                        'checks if Marker falls outside of graph
                                        If Y > gBox.Location.Top + gBox.Location.Height Then
                                            Y = gBox.Location.Top + gBox.Location.Height
                                        End If
                                        ctlGraphics.DrawLine(LineP, X, Y, X + 4, Y - 8)
                                        ctlGraphics.DrawLine(LineP, X + 4, Y - 8, X - 4, Y - 8)
                                        ctlGraphics.DrawLine(LineP, X - 4, Y - 8, X, Y)
                                End Select

                                'determines position of Marker number
                                If bShowMarkerNumbers Then
                                    sText = VB.Format(i + 1, "")
                                    sx = ctlGraphics.MeasureString(sText, TextDef)
                                    iTextWidth = sx.Width
                                    MkrY = Y
                                    sx = ctlGraphics.MeasureString(sText, TextDef)
                                    Y = MkrY - sx.Height - 10
                                    If Y < gBox.Location.Top Then Y = gBox.Location.Top
                                    If Y > gBox.Location.Top + gBox.Location.Height - 1 Then _
                                            Y = gBox.Location.Top + gBox.Location.Height - 1
                                    If Not iMarkerType = MarkerTypes.Line Then iTextWidth = iTextWidth / 2
                                    ctlGraphics.DrawString(sText, TextDef, TextBrush2, X - iTextWidth, Y)
                                End If

                            End If 'X in range

                        ElseIf (tempX < gBox.MinX) Then
                            sText = "◄" & VB.Format(i + 1, "")
                            Y = gBox.Location.Top + i * (gBox.Location.Height - 10) / 6 + 5
                            ctlGraphics.DrawString(sText, TextDef, TextBrush2, gBox.Location.Left + 2, Y)

                        ElseIf (tempX > gBox.MaxX) Then
                            sText = VB.Format(i + 1, "") & "►"
                            sx = ctlGraphics.MeasureString(sText, TextDef)
                            iTextWidth = sx.Width
                            Y = gBox.Location.Top + i * (gBox.Location.Height - 10) / 6 + 5
                            ctlGraphics.DrawString(sText, TextDef, TextBrush2, gBox.Location.Left +
                                                   gBox.Location.Width - iTextWidth - 2, Y)
                        End If
                    End If 'Not distance
                End If 'If Markeron

                'Code Reads the Delta Marker State for All Marker States
                If AppVersion < MarkerAppVersionCutoff Then
                    ' The delta on/off flag follows the same version split as the main marker:
                    ' DeltaMarkers State bits below the cutoff, the channel's DeltaState list
                    ' otherwise.
                    bDeltaMkrOn = (MyData.DeltaMarkers(i).State And MKR_FLAG_ON_OFF) > 0
                Else
                    bDeltaMkrOn = MyData.MarkerList(MyData.ActiveChannel).DeltaState(i).IsOn
                End If
                ' A delta marker is highlighted only when it has the ActiveMarker index and
                ' bDeltaActive is set, the reverse of the test for the main marker.
                If bDeltaMkrOn Then
                    'Change the colors of the markers based on whether they are active or not
                    If (i = MyData.ActiveMarker) And MyData.bDeltaActive Then
                        If Not ActiveMkrColor.IsEmpty Then
                            LineP.Color = ActiveMkrColor
                            TextBrush2.Color = ActiveMkrColor
                        End If
                    Else
                        If Not InActiveMkrColor.IsEmpty Then
                            LineP.Color = InActiveMkrColor
                            TextBrush2.Color = InActiveMkrColor
                        End If
                    End If

                    ' Same precedence as for the main marker: the frequency branch runs for all
                    ' non-distance graphs, and for every graph type below the cutoff.
                    If Not (gBox.GraphType = DrawModes.DistRL) And _
                                Not (gBox.GraphType = DrawModes.DistSWR) Or _
                                AppVersion < MarkerAppVersionCutoff Then
                        ' Inside this branch the active delta marker also gets width 1 − (−1) = 2
                        ' pixels.
                        If MyData.DeltaMarkers(i).Freq >= gBox.MinX And MyData.DeltaMarkers(i).Freq <= gBox.MaxX Then
                            'draw Markers for DeltaMarkers
                            'line width
                            LineP.Width = 1 - (i = MyData.ActiveMarker And MyData.bDeltaActive)

                            'Line position
                            X = gBox.Location.Left + ScaleX(MyData.DeltaMarkers(i).Freq, gBox)
                            Y = gBox.Location.Top + ScaleY(GetYValue(gBox, MyData.DeltaMarkers(i).Freq,
                                    bSnaptoPoint), gBox)

                            If X > gBox.Location.Left And X < gBox.Location.Left + gBox.Location.Width Then
                                Select Case iMarkerType
                                    Case MarkerTypes.Line
                                        'Draw Line
                                        yStart = gBox.Location.Top + ScaleY(gBox.MinY, gBox)
                                        yEnd = gBox.Location.Top + ScaleY(gBox.MaxY, gBox)
                                        ctlGraphics.DrawLine(LineP, X, yStart, X, yEnd)
                                    Case MarkerTypes.Triangle
                                        'checks if Marker falls under title bar of graph
                                        If Y < gBox.Location.Top + 9 Then Y = gBox.Location.Top + 9
                                        'checks if Marker falls outside of graph
                                        If Y > gBox.Location.Top + gBox.Location.Height Then
                                            Y = gBox.Location.Top + gBox.Location.Height
                                        End If
                                        ctlGraphics.DrawLine(LineP, X, Y, X + 4, Y - 8)
                                        ctlGraphics.DrawLine(LineP, X + 4, Y - 8, X - 4, Y - 8)
                                        ctlGraphics.DrawLine(LineP, X - 4, Y - 8, X, Y)
                                End Select


                                'determines position of Marker number
                                If bShowMarkerNumbers Then
                                    sText = VB.Format(i + 1, "")
                                    ' A Δ prefix tells delta labels apart from the plain number of
                                    ' the main marker with the same index.
                                    sText = "Δ" & sText
                                    sx = ctlGraphics.MeasureString(sText, TextDef)
                                    iTextWidth = sx.Width
                                    MkrY = Y
                                    sx = ctlGraphics.MeasureString(sText, TextDef)
                                    Y = MkrY - sx.Height - 10
                                    If Y < gBox.Location.Top Then Y = gBox.Location.Top
                                    If Y > gBox.Location.Top + gBox.Location.Height - 1 Then _
                                            Y = gBox.Location.Top + gBox.Location.Height - 1
                                    If Not iMarkerType = MarkerTypes.Line Then _
                                            iTextWidth = iTextWidth / 2
                                    ctlGraphics.DrawString(sText, TextDef, TextBrush2, X - iTextWidth, Y)

                                End If

                            End If 'If X...


                        ElseIf (MyData.DeltaMarkers(i).Freq < gBox.MinX) Then
                            ' Uses the same stacked row formula as the main marker arrows, so
                            ' marker i and delta i get the same vertical slot.
                            sText = "◄Δ" & VB.Format(i + 1, "")
                            Y = gBox.Location.Top + i * (gBox.Location.Height - 10) / 6 + 5
                            ctlGraphics.DrawString(sText, TextDef, TextBrush2, gBox.Location.Left + 2, Y)
                        ElseIf (MyData.DeltaMarkers(i).Freq > gBox.MaxX) Then
                            sText = "Δ" & VB.Format(i + 1, "") & "►"
                            sx = ctlGraphics.MeasureString(sText, TextDef)
                            iTextWidth = sx.Width
                            Y = gBox.Location.Top + i * (gBox.Location.Height - 10) / 6 + 5
                            ctlGraphics.DrawString(sText, TextDef, TextBrush2, gBox.Location.Left +
                                                   gBox.Location.Width - iTextWidth - 2, Y)
                        End If


                    Else ' Distance v.s. SWR

                        ' Marker frequency changes to distance, equivalent markers may be calculated. 
                        Dim tempX As Double = 0

                        ' The marker position changes as the clocate changes for the marker in Rectangular plots with distance units
                        ' Convert marker position to the clocated axis
                        tempX = (MyData.DeltaMarkers(i).Freq - MyData.Distance(0)) / (MyData.Distance(MyData.Distance.Length - 1) - MyData.Distance(0))
                        ' Same round trip through the distance span as for the main marker, giving
                        ' the delta value back on the distance axis.
                        tempX = tempX * (MyData.Distance(MyData.Distance.Length - 1) - MyData.Distance(0)) + MyData.Distance(0)

                        If tempX >= gBox.MinX And tempX <= gBox.MaxX Then
                            'draw Markers for DeltaMarkers
                            'line width
                            LineP.Width = 1 - (i = MyData.ActiveMarker And MyData.bDeltaActive)

                            'Line position
                            X = gBox.Location.Left + ScaleX(tempX, gBox)
                            Y = gBox.Location.Top + ScaleY(GetYValue(gBox, tempX,
                                    bSnaptoPoint), gBox)

                            If X > gBox.Location.Left And X < gBox.Location.Left + gBox.Location.Width Then
                                Select Case iMarkerType
                                    Case MarkerTypes.Line
                                        'Draw Line
                                        yStart = gBox.Location.Top + ScaleY(gBox.MinY, gBox)
                                        yEnd = gBox.Location.Top + ScaleY(gBox.MaxY, gBox)
                                        ctlGraphics.DrawLine(LineP, X, yStart, X, yEnd)
                                    Case MarkerTypes.Triangle
                                        'checks if Marker falls under title bar of graph
                                        If Y < gBox.Location.Top + 9 Then Y = gBox.Location.Top + 9
                                        'checks if Marker falls outside of graph
                                        If Y > gBox.Location.Top + gBox.Location.Height Then
                                            Y = gBox.Location.Top + gBox.Location.Height
                                        End If
                                        ctlGraphics.DrawLine(LineP, X, Y, X + 4, Y - 8)
                                        ctlGraphics.DrawLine(LineP, X + 4, Y - 8, X - 4, Y - 8)
                                        ctlGraphics.DrawLine(LineP, X - 4, Y - 8, X, Y)
                                End Select


                                'determines position of Marker number
                                If bShowMarkerNumbers Then
                                    sText = VB.Format(i + 1, "")
                                    sText = "Δ" & sText
                                    sx = ctlGraphics.MeasureString(sText, TextDef)
                                    iTextWidth = sx.Width
                                    MkrY = Y
                                    sx = ctlGraphics.MeasureString(sText, TextDef)
                                    Y = MkrY - sx.Height - 10
                                    If Y < gBox.Location.Top Then Y = gBox.Location.Top
                                    If Y > gBox.Location.Top + gBox.Location.Height - 1 Then _
                                            Y = gBox.Location.Top + gBox.Location.Height - 1
                                    If Not iMarkerType = MarkerTypes.Line Then _
                                            iTextWidth = iTextWidth / 2
                                    ctlGraphics.DrawString(sText, TextDef, TextBrush2, X - iTextWidth, Y)

                                End If

                            End If 'If X...

                        ElseIf (tempX < gBox.MinX) Then
                            sText = "◄Δ" & VB.Format(i + 1, "")
                            Y = gBox.Location.Top + i * (gBox.Location.Height - 10) / 6 + 5
                            ctlGraphics.DrawString(sText, TextDef, TextBrush2, gBox.Location.Left + 2, Y)

                        ElseIf (tempX > gBox.MaxX) Then
                            sText = "Δ" & VB.Format(i + 1, "") & "►"
                            sx = ctlGraphics.MeasureString(sText, TextDef)
                            iTextWidth = sx.Width
                            Y = gBox.Location.Top + i * (gBox.Location.Height - 10) / 6 + 5
                            ctlGraphics.DrawString(sText, TextDef, TextBrush2, gBox.Location.Left +
                                                   gBox.Location.Width - iTextWidth - 2, Y)
                        End If
                    End If 'Not distance

                End If 'bDeltaMkrOn

            Next i


            ' Disposed only inside the isActiveMeasurement block, where they were created.
            LineP.Dispose()
            TextBrush.Dispose()
            TextBrush2.Dispose()
            TextDef.Dispose()

        End If
    End Sub

    ''' <summary>
    ''' Clears bit 0, the on flag, of every marker and delta marker State and keeps bits 1 through
    ''' 15. It does not use S, does not change MarkerList, and does not redraw.
    ''' </summary>
    Private Sub ClearMarkers(ByRef S As DataStructure)
        Dim j As Short
        'Turn off bit 0 (marker on) of the State variable.
        For j = 0 To MarkerUbound
            MyData.Markers(j).State = MyData.Markers(j).State And &HFFFE
            MyData.DeltaMarkers(j).State = MyData.DeltaMarkers(j).State And &HFFFE
        Next j

    End Sub


#End Region
End Class
