' Draws one linear graph box of the control: it fills the box's Y (and ghost Z) data from the
' measured S-parameters, then either combines that data with overlay 0 (trace math) or loads the
' overlays that are switched on. It then resizes the box for the summary or marker table, draws
' axes, overlays, ghost trace, main trace, limit lines, markers, frame, title and active-marker
' text. Frequency is the X axis, except for distance graphs at version 5 and above, which plot
' against distance with the default X range. The helpers below convert between reflection
' coefficient, return loss and impedance, and place the smoothing, aperture and calibration
' captions.
Imports System.Math
Imports System.Numerics
Imports ZalreRo.modPlots
Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Bounds of the smoothing caption, copied from lblSmoothing each time DrawSmoothingText places
    ''' it.
    ''' </summary>
    Dim SmoothingBox As MyBox
    ''' <summary>
    ''' Bounds of the aperture caption, copied from lblAperture each time DrawApertureText places
    ''' it.
    ''' </summary>
    Dim ApertureBox As MyBox

    Friend WithEvents lblSmoothing As Label
    Friend WithEvents lblAperture As Label

    Private Sub DrawLinearGraph(ByVal WhichBox As Integer)
        ' The data pen is reused for overlays and the ghost trace by changing its colour, then set
        ' back to cDataLine before the main trace.
        Dim cDataLine1 As New System.Drawing.Pen(Me.cDataLine, mPenWidth)
        Dim PPen As New System.Drawing.Pen(Me.cPlotFrame, 1)
        Dim PenActive As New System.Drawing.Pen(Me.cActivePlotFrame, 2)
        Dim BackBrush As New System.Drawing.SolidBrush(Me.cBackground)
        Dim xl, xr, yt, yb As Single
        Dim gBox As GraphBox
        Dim i As Short
        Dim size As Integer
        Dim plotArea As MyBox
        Dim PrintString As String
        Dim UnitString As String
        Dim RH As Single
        Dim GType As DrawModes
        Dim showOverlay(OverlayUBound) As Boolean
        Dim overlayIndex As Short
        Dim clipRegion As Region
        Dim DeltaValue As Double
        Dim MarkerValue As Double
        Dim TextSize As SizeF

        'Save a copy of the clipping region...
        clipRegion = ctlGraphics.Clip

        ' Before version 5, two-port graph types read S21 when it is valid and all others read
        ' S11; from version 5 on, S11 is always used.
        GType = GraphBoxes(WhichBox).GraphType
        If AppVersion < 5 Then
            If Is2Port(GType) And MyData.S21Valid Then
                LoadYData(GType, MyData.S21Real, MyData.S21Img, GraphBoxes(WhichBox).YData, GraphBoxes(WhichBox).ZData, GraphBoxes(WhichBox), AppVersion)
            Else
                LoadYData(GType, MyData.S11Real, MyData.S11Img, GraphBoxes(WhichBox).YData, GraphBoxes(WhichBox).ZData, GraphBoxes(WhichBox), AppVersion)
            End If
        Else
            LoadYData(GType, MyData.S11Real, MyData.S11Img, GraphBoxes(WhichBox).YData, GraphBoxes(WhichBox).ZData, GraphBoxes(WhichBox), AppVersion)
        End If

        gBox = GraphBoxes(WhichBox)
        plotArea = gBox.Location
        For i = 0 To UBound(GraphBoxes(WhichBox).YData)
            yt = CSng(GraphBoxes(WhichBox).YData(i))
            yb = CSng(gBox.YData(i))
        Next i

        ' Boxes under 20 pixels in either direction are left entirely undrawn.
        If plotArea.Height < 20 Or plotArea.Width < 20 Then GoTo 1 'Garbage in, garbage out. Just forget it.
        ' In trace math mode, overlay 0 is combined point by point into the trace: 0 adds it, 1
        ' subtracts it, 2 subtracts the trace from it, and any other mode leaves the trace as
        ' loaded. Overlay 0 needs at least as many points as the trace.
        If bTraceMath = True Then
            LoadOverlayData(GType, Overlays(0), False)
            Select Case iTraceMathMode
                Case 0
                    For i = 0 To UBound(gBox.YData)
                        gBox.YData(i) = gBox.YData(i) + Overlays(0).YData(i)
                    Next i
                Case 1
                    For i = 0 To UBound(gBox.YData)
                        gBox.YData(i) = gBox.YData(i) - Overlays(0).YData(i)
                    Next i
                Case 2
                    For i = 0 To UBound(gBox.YData)
                        gBox.YData(i) = Overlays(0).YData(i) - gBox.YData(i)
                    Next i
            End Select
        Else
            For overlayIndex = 0 To OverlayUBound
                ' An overlay is drawn only if it is switched on and LoadOverlayData reports
                ' success.
                showOverlay(overlayIndex) = Overlays(overlayIndex).bShowOverlay
                If showOverlay(overlayIndex) = True Then 'Load the data
                    showOverlay(overlayIndex) = LoadOverlayData(GType, Overlays(overlayIndex), Overlays(overlayIndex).LogMag)
                End If
            Next overlayIndex
        End If

        'Reserve room for the summary screen, marker frequencies
        If bShowMarkerTable = False Then
            ' The summary height is split between boxes when there is more than one, e.g. 60
            ' pixels becomes 30 per box. Boxes in the lower row (index above 0 with under four
            ' boxes, or above 1 with four) are also moved by the same amount.
            size = DrawSummary(True, True, gBox, False)
            If BoxCount > 1 Then
                size = CInt(size / 2)
            End If
            plotArea.Height -= size
            gBox.Location.Height -= size
            GraphBoxes(WhichBox).Location.Height -= size
            If (WhichBox > 0 And BoxCount < 4) Or (WhichBox > 1 And BoxCount = 4) Then
                plotArea.Top -= size
                gBox.Location.Top -= size
                GraphBoxes(WhichBox).Location.Top -= size
            End If
        Else
            ' With the marker table shown, space is taken only for a single box or at
            ' MarkerAppVersionCutoff and above; otherwise size stays 0 and the box keeps its
            ' layout.
            size = 0 'Reserve a screen space for marker frequencies...
            If BoxCount = 1 Or AppVersion >= MarkerAppVersionCutoff Then
                size = DrawMarkerTable(gBox)
            End If
            plotArea.Height += size
            gBox.Location.Height += size
            GraphBoxes(WhichBox).Location.Height += size
            If (WhichBox > 0 And BoxCount < 4) Or (WhichBox > 1 And BoxCount = 4) Then
                plotArea.Top += size
                gBox.Location.Top += size
                GraphBoxes(WhichBox).Location.Top += size
            End If
        End If
        'Clear the graticule area...
        ctlGraphics.FillRectangle(BackBrush, plotArea.Left, plotArea.Top, plotArea.Width, plotArea.Height)

        ' Without data the plot area is only cleared; no labels, traces or frame are drawn.
        If HaveData = False Then GoTo 1
        'Draw the axes labels...
        DrawYLabels(gBox)
        If isDualOverlay = True Then DrawYDualLabels(DualOverlay, gBox)
        ' The axis ranges held in gBox after the Y labels are drawn are written back to the stored
        ' box entry.
        GraphBoxes(WhichBox).MinX = gBox.MinX
        GraphBoxes(WhichBox).MaxX = gBox.MaxX
        GraphBoxes(WhichBox).MinY = gBox.MinY
        GraphBoxes(WhichBox).MaxY = gBox.MaxY
        GraphBoxes(WhichBox).StepY = gBox.StepY
        ' Distance graphs at version 5 and above take the default X range instead of the current
        ' one.
        If AppVersion >= 5 And (GraphBoxes(WhichBox).GraphType = DrawModes.DistRL Or GraphBoxes(WhichBox).GraphType = DrawModes.DistSWR) Then
            ' Override the X min max...
            gBox.MinX = gBox.DefMinX
            gBox.MaxX = gBox.DefMaxX
            DrawXLabels(gBox)
        Else
            DrawXLabels(gBox)
        End If
        ' An empty title, or the "- -" placeholder, is replaced by the name of the current mode
        ' and graph type.
        If String.IsNullOrEmpty(Me.sTitle) = True Or Me.sTitle = "- -" Then Me.sTitle = ModeString(Me.MyData.FieldMenuMode, gBox.GraphType)
        ' Segments that fall outside the axis range are cut off at the plot frame.
        ctlGraphics.SetClip(New Rectangle(plotArea.Left, plotArea.Top, plotArea.Width, plotArea.Height))

        If bTraceMath = False Then 'DO NOT DRAW ANY OVERLAYS IF IN TRACEMATH MODE.
            For overlayIndex = 0 To OverlayUBound
                If showOverlay(overlayIndex) = True Then 'Draw me.Overlays(overlayIndex)
                    cDataLine1.Color = Overlays(overlayIndex).cColor
                    Try
                        ' The overlay's own version decides its X axis: older overlays and
                        ' non-distance graphs plot against frequency, others against distance.
                        If Overlays(overlayIndex).AppVersion < 5 Or _
                            Not (GraphBoxes(WhichBox).GraphType = DrawModes.DistRL Or GraphBoxes(WhichBox).GraphType = DrawModes.DistSWR) Then
                            ' Each pass draws the segment from point i to i+1, so a sweep whose
                            ' last index is 100 gives 100 segments ending at the last point.
                            For i = 0 To UBound(Overlays(overlayIndex).Freq) - 1
                                If i = 0 Or i = UBound(Overlays(overlayIndex).Freq) - 1 Then
                                    xl = plotArea.Left + ScaleX(Overlays(overlayIndex).Freq(i), gBox)
                                    xr = plotArea.Left + ScaleX(Overlays(overlayIndex).Freq(i + 1), gBox)
                                    yt = plotArea.Top + ScaleY(CSng(Overlays(overlayIndex).YData(i)), gBox)
                                    yb = plotArea.Top + ScaleY(CSng(Overlays(overlayIndex).YData(i + 1)), gBox)
                                    ctlGraphics.DrawLine(cDataLine1, xl, yt, xr, yb)
                                Else
                                    xl = plotArea.Left + ScaleX(Overlays(overlayIndex).Freq(i), gBox)
                                    xr = plotArea.Left + ScaleX(Overlays(overlayIndex).Freq(i + 1), gBox)
                                    yt = plotArea.Top + ScaleY(CSng(Overlays(overlayIndex).YData(i)), gBox)
                                    yb = plotArea.Top + ScaleY(CSng(Overlays(overlayIndex).YData(i + 1)), gBox)
                                    ctlGraphics.DrawLine(cDataLine1, xl, yt, xr, yb)
                                End If
                            Next i
                        Else
                            If AppVersion >= 5 Then
                                gBox.MaxX = gBox.DefMaxX
                                gBox.MinX = gBox.DefMinX
                            End If

                            For i = 0 To UBound(Overlays(overlayIndex).Distance) - 1
                                Try
                                    xl = plotArea.Left + ScaleX(Overlays(overlayIndex).Distance(i), gBox)
                                    xr = plotArea.Left + ScaleX(Overlays(overlayIndex).Distance(i + 1), gBox)
                                    yt = plotArea.Top + ScaleY(CSng(Overlays(overlayIndex).YData(i)), gBox)
                                    yb = plotArea.Top + ScaleY(CSng(Overlays(overlayIndex).YData(i + 1)), gBox)
                                    ctlGraphics.DrawLine(cDataLine1, xl, yt, xr, yb)
                                Catch ex As Exception
                                    Exit For
                                End Try

                            Next i

                        End If

                    Catch
                    End Try
                End If
            Next overlayIndex
        End If

        'Add a second string for the smoothing factor, if necessary.
        If bTraceSmoothing = True Then
            DrawSmoothingText(plotArea)
            ' The ghost trace plots ZData, which LoadYData fills along with YData, against the
            ' measured frequencies in the ghost colour.
            If bShowGhostTrace = True Then 'Draw self.Th.ZData to screen
                cDataLine1.Color = Me.cGhostTrace
                Try
                    For i = 0 To UBound(MyData.Freq) - 1
                        xl = plotArea.Left + ScaleX(MyData.Freq(i), gBox)
                        yt = plotArea.Top + ScaleY(CSng(gBox.ZData(i)), gBox)
                        xr = plotArea.Left + ScaleX(MyData.Freq(i + 1), gBox)
                        yb = plotArea.Top + ScaleY(CSng(gBox.ZData(i + 1)), gBox)
                        ctlGraphics.DrawLine(cDataLine1, xl, yt, xr, yb)
                    Next i
                Catch
                End Try
            End If
        Else
            Me.lblSmoothing.Visible = False
        End If
        ' The aperture caption is shown only on the two group delay graph types.
        If GType = DrawModes.GroupDelay Or GType = DrawModes.TwoPortGroupDelay Then
            DrawApertureText(plotArea)
        Else
            Me.lblAperture.Visible = False
        End If

        cDataLine1.Color = Me.cDataLine 'revert to original pen
        ' The main trace picks its X axis with the same test as the overlays, but using the
        ' control's version.
        If AppVersion < 5 Or Not (GraphBoxes(WhichBox).GraphType = DrawModes.DistRL Or GraphBoxes(WhichBox).GraphType = DrawModes.DistSWR) Then
            For i = 0 To UBound(MyData.Freq) - 1
                Try
                    xl = plotArea.Left + ScaleX(MyData.Freq(i), gBox)
                    yt = plotArea.Top + ScaleY(CSng(gBox.YData(i)), gBox)
                    xr = plotArea.Left + ScaleX(MyData.Freq(i + 1), gBox)
                    yb = plotArea.Top + ScaleY(CSng(gBox.YData(i + 1)), gBox)
                    ctlGraphics.DrawLine(cDataLine1, xl, yt, xr, yb)
                Catch ex As Exception

                    ' A failed segment, e.g. when YData has fewer points than Freq, stops the
                    ' trace at that point without an error.
                    Exit For
                End Try
            Next i
        Else
            gBox.MaxX = gBox.DefMaxX
            gBox.MinX = gBox.DefMinX

            For i = 0 To UBound(MyData.Distance) - 1
                Try
                    xl = plotArea.Left + ScaleX(MyData.Distance(i), gBox)
                    yt = plotArea.Top + ScaleY(CSng(gBox.YData(i)), gBox)
                    xr = plotArea.Left + ScaleX(MyData.Distance(i + 1), gBox)
                    yb = plotArea.Top + ScaleY(CSng(gBox.YData(i + 1)), gBox)
                    ctlGraphics.DrawLine(cDataLine1, xl, yt, xr, yb)
                Catch ex As Exception
                    Exit For
                End Try
            Next i

        End If
        'Draw Limit Lines, Markers, Labels etc.
        Try
            ' Errors while drawing limit lines or markers are discarded so the frame and titles
            ' are still drawn.
            DrawLimitLines(gBox)
        Catch
        End Try
        Try
            DrawMarkers(gBox)
        Catch
        End Try
        ctlGraphics.Clip = clipRegion

        RH = GetFontScale()
        Dim myfont As Font = New Font("Tahoma", RH)
        Dim myBrush As SolidBrush = New System.Drawing.SolidBrush(Me.cTextColor)
        ' With several boxes, the active one gets a 2-pixel frame in the active colour, one pixel
        ' outside the plot area, and "(ACTIVE)" after its title.
        If gBox.isActiveMeasurement = True AndAlso BoxCount > 1 Then
            ctlGraphics.DrawRectangle(PenActive, New Rectangle(plotArea.Left - 1, plotArea.Top - 1, plotArea.Width + 2, plotArea.Height + 2))
            DrawGraphTitles(DrawModesString(GraphBoxes(WhichBox).GraphType) + " (ACTIVE)", gBox)
        Else
            ctlGraphics.DrawRectangle(PPen, New Rectangle(plotArea.Left, plotArea.Top, plotArea.Width, plotArea.Height))
            DrawGraphTitles(DrawModesString(GraphBoxes(WhichBox).GraphType), gBox)
        End If
        If bTraceMath = False Then DrawOverlayKey(plotArea)
        ' When the marker table already shows the values (one box, or version 5 and above), the
        ' marker caption is skipped and only cleanup runs.
        If bShowMarkerTable = True And (BoxCount = 1 Or AppVersion >= 5) Then GoTo forget 'we don't print any text...
        ' ActiveMarker of -1 means no marker is selected, so no caption is drawn.
        If MyData.ActiveMarker > -1 Then
            myBrush.Color = cMarkerColor
            UnitString = ""
            If GType = DrawModes.ReturnLoss Then UnitString = " dB"
            If GType = DrawModes.CableLoss Then UnitString = " dB" 'Force a corrcet label on the return loss plot.
            If GType = DrawModes.DistRL Then UnitString = " dB" 'Force a corrcet label on the return loss plot.
            ' In delta mode the caption shows the Y difference and the frequency offset between
            ' the marker and its delta marker. For example, -12.5 at the marker and -20.25 at the
            ' delta marker give "7.75 dB" for return loss.
            If MyData.bDeltaActive = True Then
                PrintString = "Delta Marker " + Str(MyData.ActiveMarker + 1) + ": "
                DeltaValue = GetYValue(gBox, MyData.Markers(MyData.ActiveMarker).Freq, bSnaptoPoint)
                DeltaValue -= GetYValue(gBox, MyData.DeltaMarkers(MyData.ActiveMarker).Freq, bSnaptoPoint)
                PrintString += Format(DeltaValue, "#0.00") + UnitString
                PrintString += " @ " + ScaleFreq(CSng(MyData.DeltaMarkers(MyData.ActiveMarker).Freq - MyData.Markers(MyData.ActiveMarker).Freq), DrawModes.Imaginary, 3)
            Else
                PrintString = "Marker " + Str(MyData.ActiveMarker + 1) + ": "
                MarkerValue = GetYValue(gBox, MyData.Markers(MyData.ActiveMarker).Freq, bSnaptoPoint)
                PrintString += Format(MarkerValue, "#0.00") + UnitString
                PrintString += " @ " + ScaleFreq(CSng(MyData.Markers(MyData.ActiveMarker).Freq), gBox.GraphType, 3)
            End If
            TextSize = ctlGraphics.MeasureString(PrintString, myfont)
            xl = TextSize.Width
            TextSize = ctlGraphics.MeasureString(PrintString, myfont)
            yt = TextSize.Height
            ' The area under the caption is filled with the background colour first, so the trace
            ' does not show through the text.
            ctlGraphics.FillRectangle(BackBrush, CSng(plotArea.Left + 4), CSng(plotArea.Top + 4), xl, yt)
            ctlGraphics.DrawString(PrintString, myfont, myBrush, CSng(plotArea.Left + 4), CSng(plotArea.Top + 4))
            myfont.Dispose()
            myBrush.Dispose()
            ' The caption's position and measured size are kept in the MFreq fields.
            MFreqTop = plotArea.Top + 4
            MFreqLeft = plotArea.Left + 4
            MFreqRH = CInt(yt)
            MFreqWidth = CInt(xl)
        End If

forget:
        'Dispose of all objects to prevent memory Leaks
        myfont.Dispose()
        myBrush.Dispose()
        cDataLine1.Dispose()
        PPen.Dispose()
        PenActive.Dispose()
        BackBrush.Dispose()
1:
    End Sub
    ''' <summary>
    ''' Converts a reflection coefficient magnitude to return loss as 20·log10(|rho|), limited below
    ''' at -60 dB. For example, 0.5 gives about -6.02 dB, 1 gives 0 dB, and 0.0001 would give -80
    ''' and is raised to -60. A rho of zero, or any error in the calculation, also returns -60.
    ''' </summary>
    Public Function RLFromRho(ByVal rho As Double) As Double
        Dim MinRL As Double = -60.0
        'note that retloass = 20 log (rho)
        'rho of 1 should give 0dB.
        On Error GoTo err_rho
        If rho = 0 Then
            RLFromRho = MinRL
        Else
            RLFromRho = 20 * Log10(Abs(rho))
        End If
4:
        If RLFromRho < MinRL Then RLFromRho = MinRL
        Exit Function
err_rho:
        RLFromRho = MinRL
        Resume 4
    End Function
    ''' <summary>
    ''' Inverse of RLFromRho: 10^(returnLoss/20), so -20 dB gives 0.1. An error jumps to the end of
    ''' the function, which then returns 0.
    ''' </summary>
    Private Function RhoFromReturnLoss(ByVal returnLoss As Double) As Double
        On Error GoTo Err_RH
        Return 10 ^ (returnLoss / 20)
        Resume
Err_RH:
    End Function

    ''' <summary>
    ''' Places the smoothing caption at the bottom-left of the first graph box, whichever box is
    ''' passed in, and records its bounds in SmoothingBox.
    ''' </summary>
    Private Sub DrawSmoothingText(ByVal aBox As MyBox)
        Dim RH As Single = GetFontScale()
        Dim myFont As Font = New Font("Arial", RH, FontStyle.Regular)
        lblSmoothing.Font = myFont
        lblSmoothing.ForeColor = Me.cTextColor
        lblSmoothing.Left = GraphBoxes(0).Location.Left + 4
        lblSmoothing.Top = GraphBoxes(0).Location.Top + GraphBoxes(0).Location.Height - lblSmoothing.Height - 4
        ' The empty format string gives SmoothingPercent in its general numeric form.
        lblSmoothing.Text = "Smoothing: " + Format(SmoothingPercent, "") + "%"
        lblSmoothing.Visible = True
        SmoothingBox.Left = lblSmoothing.Left
        SmoothingBox.Top = lblSmoothing.Top
        SmoothingBox.Width = lblSmoothing.Width
        SmoothingBox.Height = lblSmoothing.Height
    End Sub
    ''' <summary>
    ''' Places the aperture caption at the bottom-right of the given box, 4 pixels from its edges,
    ''' and records its bounds in ApertureBox.
    ''' </summary>
    Private Sub DrawApertureText(ByVal aBox As MyBox)
        Dim RH As Single = GetFontScale()
        Dim myFont As Font = New Font("Arial", RH, FontStyle.Regular)
        lblAperture.Font = myFont
        lblAperture.ForeColor = Me.cTextColor
        ' The percent format multiplies by 100, so an ApertureValue of 0.05 reads "Aperture:
        ' 5.0%".
        lblAperture.Text = "Aperture: " + ApertureValue.ToString("#0.0%")
        lblAperture.Left = aBox.Left + aBox.Width - lblAperture.Width - 4
        lblAperture.Top = aBox.Top + aBox.Height - lblAperture.Height - 4
        lblAperture.Visible = True
        ApertureBox.Left = lblAperture.Left
        ApertureBox.Top = lblAperture.Top
        ApertureBox.Width = lblAperture.Width
        ApertureBox.Height = lblAperture.Height

    End Sub
    ''' <summary>
    ''' Draws a red "NOT CALIBRATED" warning unless the CAL_STATUS value read from TraceData is
    ''' positive. Val gives 0 for text it cannot read as a number, so such text also shows the
    ''' warning.
    ''' </summary>
    Private Sub DrawCalibrationText(ByVal aBox As MyBox)
        Dim ResVal As Double
        ResVal = Val(modPlots.ExtractParameter(TraceData, "CAL_STATUS", -1, 1, ""))
        If ResVal > 0 Then Exit Sub
        Dim RH As Single = GetFontScale()
        Dim FontScale As Single = 2.2F
        ' The warning's pixel size is 2.2 times the font scale, reduced to 1.5 times when there
        ' are more than two boxes.
        If BoxCount > 2 Then
            FontScale = 1.5
        End If
        Dim myFont As Font = New Font("Arial", FontScale * RH, FontStyle.Bold, GraphicsUnit.Pixel)
        Dim myBrush As SolidBrush = New System.Drawing.SolidBrush(System.Drawing.Color.Red)
        Dim h, w As Single
        Dim ActualFont As SizeF
        w = aBox.Left + aBox.Width * 0.12
        ActualFont = ctlGraphics.MeasureString("NOT CALIBRATED", myFont)
        h = aBox.Top + aBox.Height * 0.25 - ActualFont.Height / 2
        ctlGraphics.DrawString("NOT CALIBRATED", myFont, myBrush, w, h)
        myFont.Dispose()
        myBrush.Dispose()

    End Sub
    ''' <summary>
    ''' Converts a reflection coefficient to impedance as refImpedance·(1+Γ)/(1−Γ), with the complex
    ''' division written out over |1−Γ|². For example, Γ = 0.5 with 50 ohms gives xd = 0.25 and 150
    ''' + 0i ohms. Γ = 1 makes xd zero, and the Double division then gives non-finite parts rather
    ''' than an exception.
    ''' </summary>
    Private Function ConvertToImpedance(ByVal data As Complex, ByVal refImpedance As Double) As Complex
        Dim xd As Double
        Dim nx As Double
        Dim ny As Double
        xd = (1 - data.Real) * (1 - data.Real) + data.Imaginary * data.Imaginary
        nx = (1 - data.Real * data.Real - data.Imaginary * data.Imaginary) * CSng(refImpedance) / xd
        ny = (2 * data.Imaginary * CSng(refImpedance)) / xd
        Return New Complex(nx, ny)
    End Function
End Class
