' Draws a secondary S11 axis and trace inside a graph box, formats frequency or distance values
' with units, and handles keyboard, wheel and mouse-move input on the SMCAAView control. The input
' handlers change marker points, graph box ranges, limit-line nodes and Smith line radii held in
' MyData and GraphBoxes, then call SetUpControl. ScaleFreq and YUnits build the coordinate text
' those handlers show. TextEntryScaleFreq and ConvertBackTextEntryScaleFreq work as a pair: the
' unit string the first hands out must be passed back unchanged to the second. Labels are drawn
' with ctlGraphics, and RedrawBitmap copies ctlBitmap onto the control.
Imports System.Numerics.Complex
Imports System.Runtime.InteropServices
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports TraceEdit

Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl

#Disable Warning IDE1006 ' Naming Styles
#Enable Warning IDE1006 ' Naming Styles

    ''' <summary>
    ''' Fixed Y limits that DrawYDualLabels uses when bAutoScale is False. RLMagTop maps to the top
    ''' edge of the box and RLMagBot to the bottom.
    ''' </summary>
    Private RLMagTop As Single, RLMagBot As Single

    ' new globals

    Friend WithEvents txtMarkerEntry As TextBox
    '=====================================================================================================================

    Private Sub DrawYDualLabels(ByVal Overlay As OverlayStructure, ByRef gBox As GraphBox)

        ' Draws a right-aligned value scale and a units label in Turquoise inside gBox, then draws
        ' DualOverlay's values as a polyline against MyData.Freq on that same scale. Overlay
        ' supplies only the data range used for autoscaling.
        Dim CurValue As Single
        Dim yData As Single
        Dim pY0 As Single
        Dim ScaleMin As Single, ScaleMax As Single
        Dim YStep As Single
        Dim yTick As String
        Dim x As Single, y As Single
        Dim X0 As Single, X3 As Single
        Dim fSize As Single
        Dim fnt As Font
        Dim Myb As SolidBrush
        Dim MyBox As MyBox
        Dim i As Short
        Dim pX As Short
        Dim sVal As String
        Dim ypos1 As Single, Y3 As Single


        ' The font size follows the control's size through GetFontScale, so labels shrink on small
        ' views.
        fSize = GetFontScale()

        fnt = New Font("Arial", fSize)
        Myb = New SolidBrush(Color.Turquoise)

        MyBox = gBox.Location

        ' Determine Axis Scale
        ScaleMin = CSng(Overlay.YData(0))
        ' Both limits start at the first point. In the autoscale loop ScaleMin keeps the largest
        ' value and ScaleMax the smallest, so ScaleMax lands at the top of the box. For data -30,
        ' -5 and -12, ScaleMax ends at -30 and ScaleMin at -5.
        ScaleMax = ScaleMin

        If bAutoScale Then
            For i = 1 To UBound(Overlay.YData)
                yData = CSng(Overlay.YData(i))


                ' 1028     screw off possible optosound noise
                If yData > -10000000 And yData < 10000000 Then
                    ' Values of magnitude 10,000,000 or more are left out of the autoscale range.
                    If ScaleMin < yData Then ScaleMin = yData
                    If ScaleMax > yData Then ScaleMax = yData
                End If
            Next i
        Else
            ' With autoscale off the manual limits are used, with RLMagTop at the top edge.
            ScaleMax = RLMagTop
            ScaleMin = RLMagBot
        End If


        ' determine y increment value
        YStep = Math.Round((ScaleMin - ScaleMax) / 10, 2)

        ' Labels show one decimal place whatever the step size.
        sVal = "#0.0"

        ' X0 and X3 first hold the pixel edges of the box's X range. The trace loop below reuses
        ' both for segment ends.
        X0 = MyBox.Left + ScaleX(gBox.MinX, gBox)
        X3 = MyBox.Left + ScaleX(gBox.MaxX, gBox)

        YStep = CSng(Math.Abs(YStep))


        ' Labels step upward from ScaleMax and stop one step short of ScaleMin. For example,
        ' ScaleMax -40 and ScaleMin 0 give YStep 4 and labels -40 to -4. Because the step is made
        ' positive, no label is drawn when ScaleMax exceeds ScaleMin. A range too narrow for a step
        ' (below 0.05) gets no labels.
        If YStep > 0 Then
            For CurValue = ScaleMax To ScaleMin - YStep Step YStep

                yData = CurValue
                ' Linear map from value to pixel: ScaleMax falls on MyBox.Top and ScaleMin on Top
                ' plus the box height. For example, with -40 to 0 over 200 pixels, the label -20
                ' sits 100 pixels below the top.
                pY0 = MyBox.Top + (CurValue - ScaleMax) / (ScaleMin - ScaleMax) * gBox.Location.Height
                ' Moves the text down by half a line height.
                pY0 = CSng(pY0 + fnt.Height / 2)

                yTick = Format(CurValue, sVal)
                ' Right-aligns each label 3 pixels inside the box's right edge, measured with the
                ' same font it is drawn in.
                pX = CShort(MyBox.Left + MyBox.Width - 3 - ctlGraphics.MeasureString(yTick, fnt).Width)


                ctlGraphics.DrawString(yTick, fnt, Myb, CSng(pX), pY0)
            Next CurValue
        End If

        ' display units label
        yLbl = "S11 (" & YUnits(gBox.GraphType) & ")"
        ' The units label sits at the top of the box, half a line down. Its measured width
        ' includes a sample number " 000.0", which pulls it further left.
        y = CSng(MyBox.Top + fnt.Height / 2)
        x = MyBox.Left + MyBox.Width - 4 - ctlGraphics.MeasureString(yLbl & " 000.0", fnt).Width
        ctlGraphics.DrawString(yLbl, fnt, Myb, x, y)

        Dim mPen As New Pen(Color.Turquoise, 1)


        ' Draws one segment per pair of neighbouring points i and i+1, using the label scale.
        ' DualOverlay.YData needs at least as many entries as MyData.Freq, and a single-point Freq
        ' array draws nothing.
        For i = 0 To UBound(MyData.Freq) - 1
            X0 = MyBox.Left + ScaleX(MyData.Freq(i), gBox)
            X3 = MyBox.Left + ScaleX(MyData.Freq(i + 1), gBox)
            ypos1 = CSng(MyBox.Top + (DualOverlay.YData(i) - ScaleMax) / (ScaleMin - ScaleMax) * gBox.Location.Height)
            Y3 = CSng(MyBox.Top + (DualOverlay.YData(i + 1) - ScaleMax) / (ScaleMin - ScaleMax) * gBox.Location.Height)
            ctlGraphics.DrawLine(mPen, X0, ypos1, X3, Y3)
        Next
        ' The font and brush are created on each call, so they are released here.
        fnt.Dispose()
        Myb.Dispose()

    End Sub

    ''' <summary>
    ''' Maps a graph type to the suffix shown after Y values; any mode not listed gets an empty
    ''' string. Most suffixes start with a space but the degree sign does not, giving "12.000°" but
    ''' "12.000 dB".
    ''' </summary>
    Private Function YUnits(ByVal dm As DrawModes) As String
        If dm = DrawModes.CableLoss Or dm = DrawModes.ReturnLoss Or dm = DrawModes.DistRL Or dm = DrawModes.TwoPortGain Or dm = DrawModes.VSWR Then
            YUnits = " dB"
        ElseIf dm = DrawModes.Phase Or dm = DrawModes.TwoPortPhase Then
            YUnits = "°"
        ElseIf dm = DrawModes.GroupDelay Or dm = DrawModes.TwoPortGroupDelay Then
            YUnits = " ns"
        ElseIf dm = DrawModes.milliRho Then
            YUnits = " mRho"
        Else
            YUnits = ""
        End If
    End Function
    '=====================================================================================================================
    Private Function GetFontScale() As Integer
        ' The full iFontSize is used when both sides exceed 400 pixels or when printing; otherwise
        ' it is scaled by the shorter side over 400. For iFontSize 10 on a 300 by 500 control the
        ' width decides: 10 × 0.75 = 7.5, which CInt rounds to 8.
        If (Me.Width > 400 And Me.Height > 400) Or iPreviewMode = drPrevType.drPrint Then
            GetFontScale = iFontSize
        ElseIf Me.Width < Me.Height Then
            GetFontScale = CInt(iFontSize * (Me.Width / 400))
        Else
            GetFontScale = CInt(iFontSize * (Me.Height / 400))
        End If
        ' The floor of 1 keeps a very small control from asking for a zero-size font.
        If GetFontScale < 1 Then GetFontScale = 1
    End Function

    ' Note:  This is a different from the routine in the SMCAA Editor
    '   Questionable as to the value of Precision
    Private Function ScaleFreq(ByVal Freq As Single, ByVal GType As DrawModes, Optional ByVal Precision As Integer = 3) As String
        ' Turns a value in MHz into text in Hz, kHz, MHz or GHz, chosen by magnitude. For distance
        ' graphs it produces a distance or time string instead. Precision is the number of
        ' decimals shown.
        Dim FmtStr As String
        Dim Tmp As String
        Dim M As Single

        FmtStr = "000000000"

        ' Precision is reduced to 0 through 9 so Substring never runs past the nine zeros. A
        ' Precision of 3 gives "#,#######0.000", and 12 gives 2 decimals.
        Precision = Math.Abs(Precision) Mod 10
        Tmp = "#,#######0." & FmtStr.Substring(0, Precision)

        ' In time units the value is treated as meters and divided by light speed in m/ns times
        ' the velocity factor read from PROP_VEL. For example, 3 with a factor of 1 gives "10.007
        ' ns". The feet and meter branches only append the unit.
        If GType = DrawModes.DistRL Or GType = DrawModes.DistSWR Then
            If DistUnits = DistanceUnits.Time Then
                M = CSng(rVal(ExtractParameter(TraceData, "PROP_VEL", 3, 0.001, "")))
                ' A missing or non-positive velocity factor falls back to 1, so the division stays
                ' defined.
                If M <= 0 Then M = 1.0
                ScaleFreq = Format(Freq / (0.299792458 * M), Tmp) & " ns"
            ElseIf DistUnits = DistanceUnits.Feet Then
                Dim Temp As String
                Dim V As Single
                Temp = ExtractParameter(TraceData, "APP_VER", -1, 1, "")
                If Temp.Length > 1 Then V = CSng(Val(Temp.Substring(1)))
                ScaleFreq = Format(Freq, Tmp) & " ft"
            Else
                ScaleFreq = Format(Freq, Tmp) & " m"
            End If
        ElseIf Math.Abs(Freq) >= 1000 Then
            ' Thresholds are tested in order on the absolute value, so negative values pick the
            ' same unit. For example, 2450 gives "2.450 GHz", 0.5 gives "500.000 kHz", 0.0002
            ' gives "200.000 Hz", and 0 falls into Hz.
            ScaleFreq = Format(Freq / 1000, Tmp) & " GHz"
        ElseIf Math.Abs(Freq) < 0.001 Then
            ScaleFreq = Format(1000000 * Freq, Tmp) & " Hz"
        ElseIf Math.Abs(Freq) < 1 Then
            ScaleFreq = Format(1000 * Freq, Tmp) & " kHz"
        Else
            ScaleFreq = Format(Freq, Tmp) & " MHz"
        End If
    End Function


    ''' <summary>
    ''' Uses the same unit choice and thresholds as ScaleFreq, but returns a number for editing and
    ''' hands the unit text out through ScaledFeqUnits. The number is rounded to Precision decimals
    ''' by formatting and parsing it back; for example, 2450.1234 returns 2.45 with " GHz".
    ''' </summary>
    Private Function TextEntryScaleFreq(ByVal Freq As Single, ByVal GType As DrawModes, ByRef ScaledFeqUnits As String, Optional ByVal Precision As Integer = 3) As Double
        Dim FmtStr As String
        Dim Tmp As String
        Dim M As Single

        FmtStr = "000000000"

        Precision = Math.Abs(Precision) Mod 10
        Tmp = "#,#######0." & FmtStr.Substring(0, Precision)

        If GType = DrawModes.DistRL Or GType = DrawModes.DistSWR Then
            If DistUnits = DistanceUnits.Time Then
                M = CSng(rVal(ExtractParameter(TraceData, "PROP_VEL", 3, 0.001, "")))
                If M <= 0 Then M = 1.0
                TextEntryScaleFreq = CDbl(Format(Freq / (0.299792458 * M), Tmp))
                ScaledFeqUnits = " ns"
            ElseIf DistUnits = DistanceUnits.Feet Then
                Dim Temp As String
                Dim V As Single
                Temp = ExtractParameter(TraceData, "APP_VER", -1, 1, "")
                If Temp.Length > 1 Then V = CSng(Val(Temp.Substring(1)))
                TextEntryScaleFreq = CDbl(Format(Freq, Tmp))
                ScaledFeqUnits = " ft"
            Else
                TextEntryScaleFreq = CDbl(Format(Freq, Tmp))
                ScaledFeqUnits = " m"
            End If
        ElseIf Math.Abs(Freq) >= 1000 Then
            TextEntryScaleFreq = CDbl(Format(Freq / 1000, Tmp))
            ScaledFeqUnits = " GHz"
        ElseIf Math.Abs(Freq) < 0.001 Then
            TextEntryScaleFreq = CDbl(Format(1000000 * Freq, Tmp))
            ScaledFeqUnits = " Hz"
        ElseIf Math.Abs(Freq) < 1 Then
            TextEntryScaleFreq = CDbl(Format(1000 * Freq, Tmp))
            ScaledFeqUnits = " kHz"
        Else
            TextEntryScaleFreq = CDbl(Format(Freq, Tmp))
            ScaledFeqUnits = " MHz"
        End If
    End Function

    ''' <summary>
    ''' Turns a value typed in the shown unit back into MHz by matching ScaledFeqUnits exactly,
    ''' leading space included. For example, 2.45 with " GHz" gives about 2450. Any unrecognised
    ''' unit is treated as MHz and rounded to Precision decimals.
    ''' </summary>
    Private Function ConvertBackTextEntryScaleFreq(ByVal Freq As Single, ByVal GType As DrawModes, ByVal ScaledFeqUnits As String, Optional ByVal Precision As Integer = 3) As Double

        Dim FmtStr As String
        Dim Tmp As String

        FmtStr = "000000000"

        Precision = Math.Abs(Precision) Mod 10
        Tmp = "#,#######0." & FmtStr.Substring(0, Precision)

        If GType = DrawModes.DistRL Or GType = DrawModes.DistSWR Then
            If DistUnits = DistanceUnits.Time Then
                ' The entry handler has already turned the time into distance with the velocity
                ' factor, so the value is kept as it is.
                ConvertBackTextEntryScaleFreq = CDbl(Format(Freq, Tmp))
                ScaledFeqUnits = " ns"
            ElseIf DistUnits = DistanceUnits.Feet Then
                Dim Temp As String
                Dim V As Single
                Temp = ExtractParameter(TraceData, "APP_VER", -1, 1, "")
                If Temp.Length > 1 Then V = CSng(Val(Temp.Substring(1)))
                ConvertBackTextEntryScaleFreq = CDbl(Format(Freq, Tmp))
                ScaledFeqUnits = " ft"
            Else
                ConvertBackTextEntryScaleFreq = CDbl(Format(Freq, Tmp))
                ScaledFeqUnits = " m"
            End If
            ' Distance graphs return here, so the unit text plays no part in their value.
            Exit Function
        End If

        ' The scaled branches are not rounded; only the MHz fallback goes through the format
        ' string.
        If ScaledFeqUnits = " GHz" Then
            ConvertBackTextEntryScaleFreq = Freq * 1000.0F
        ElseIf ScaledFeqUnits = " Hz" Then
            ConvertBackTextEntryScaleFreq = Freq / 1000000.0F
        ElseIf ScaledFeqUnits = " kHz" Then
            ConvertBackTextEntryScaleFreq = Freq / 1000.0F
        Else
            ConvertBackTextEntryScaleFreq = CDbl(Format(Freq, Tmp))
            ScaledFeqUnits = " MHz"
        End If
    End Function

    '=======  Adapted from SMCAA version 2.5    ==================================================================================
    ' Addressing to create a function, letting keyboard home, end, arrow keys pan 
    '               through the selected marker
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean

        ' Moves the active marker, or the delta marker when delta mode is on. Home and End jump to
        ' the first and last point, Left and Right step one point, PageDown (Keys.Next) and PageUp
        ' (Keys.Prior) step 25, and Clear toggles delta mode. Returning True consumes the key;
        ' returning False lets normal key handling go on.
        Dim HandledKey As Boolean = False

        If ActiveControl Is txtMarkerEntry Then Return False

        ' With no active marker (-1), nothing is handled and every key passes through.
        If MyData.ActiveMarker > -1 Then
            Dim pointIndex As Integer
            If MyData.bDeltaActive Then
                pointIndex = CInt(MyData.DeltaMarkers(MyData.ActiveMarker).Point)
            Else
                pointIndex = CInt(MyData.Markers(MyData.ActiveMarker).Point)
            End If
            Select Case keyData
                Case Keys.Home
                    pointIndex = 0
                    HandledKey = True
                Case Keys.End
                    pointIndex = UBound(MyData.Freq)
                    HandledKey = True
                Case Keys.Right
                    pointIndex += 1
                    HandledKey = True
                Case Keys.Left
                    pointIndex -= 1
                    HandledKey = True
                Case Keys.Next
                    pointIndex += 25
                    HandledKey = True
                Case Keys.Prior
                    pointIndex -= 25
                    HandledKey = True
                ' Not turns the Boolean into -1 or 0, and And with bit 0 of State gives 1 only
                ' when delta mode was off and that bit is set. So Clear always turns delta mode
                ' off, but turns it on only for a checked delta marker.
                Case Keys.Clear
                    '  bit flipping to toggle
                    '  we want to turn it on only if it is selected on the checklist
                    MyData.bDeltaActive = CBool((Not MyData.bDeltaActive) And (MyData.DeltaMarkers(MyData.ActiveMarker).State And 1))
                    ' pointIndex was read from the marker set that was active before the toggle, so the
                    ' block below moves the newly selected marker to that same point.
                    HandledKey = True
                ' Up is listed but sets nothing, so it is returned as unhandled, like any unlisted
                ' key.
                Case Keys.Up
            End Select

            If HandledKey Then
                ' Clamps to the data range: PageUp from point 10 gives -15, which is stored as 0.
                ' The marker's Freq is then kept in step with its Point.
                If pointIndex < 0 Then pointIndex = 0
                If pointIndex > MyData.Freq.Length - 1 Then pointIndex = MyData.Freq.Length - 1
                If MyData.bDeltaActive Then
                    MyData.DeltaMarkers(MyData.ActiveMarker).Point = pointIndex
                    MyData.DeltaMarkers(MyData.ActiveMarker).Freq = MyData.Freq(pointIndex)
                Else
                    MyData.Markers(MyData.ActiveMarker).Point = pointIndex
                    MyData.Markers(MyData.ActiveMarker).Freq = MyData.Freq(pointIndex)
                End If
                ' SetUpControl runs after every handled key.
                SetUpControl()
            End If

        End If

        Return HandledKey 'TRUE IF A KEY WAS PRESSED AND HANDELED (IE NOT A SHIFT OR COMMAND TYPE PRESS)

    End Function
    ''' <summary>
    ''' Wheel input goes to the first matching target: the smoothing box, the aperture box, the
    ''' active marker, or otherwise a zoom of the graph box under the pointer. The final
    ''' SetUpControl runs for every branch.
    ''' </summary>
    Private Sub Control_MouseWheel(sender As Object, e As MouseEventArgs) Handles Me.MouseWheel

        ' A partial Delta of 60 gives 0.25, which CInt turns into 0, so that event moves nothing.
        Dim delta As Integer = CInt(Math.Sign(e.Delta) * (e.Delta / 120) ^ 2) ' Positive/negative squared    ' -4, -1, 1, 4

        ' handle scroll wheel to change smoothing percentage
        If bTraceSmoothing And InBox(e.X, e.Y, SmoothingBox) Then
            ChangeSmoothingPercent(SmoothingPercent, delta)

        ElseIf lblAperture.Visible And InBox(e.X, e.Y, ApertureBox) Then
            ChangeApertureValue(ApertureValue, delta)

        ElseIf MyData.ActiveMarker > -1 Then
            Dim n As Integer
            If MyData.bDeltaActive Then
                ' Moves the marker by delta points, passes the result through ValidateMarker, then
                ' SetMarker2Freq places it at that point's frequency.
                n = ValidateMarker(CInt(MyData.DeltaMarkers(MyData.ActiveMarker).Point + delta))
                MyData.DeltaMarkers(MyData.ActiveMarker).Point = n
            Else
                n = ValidateMarker(CInt(MyData.Markers(MyData.ActiveMarker).Point + delta))
                MyData.Markers(MyData.ActiveMarker).Point = n
            End If

            SetMarker2Freq(CSng(MyData.Freq(n)), MyData.ActiveMarker, -1, 0)
            bIHaveChanged = True

        Else

            ' Select the control under the currently active control
            Dim iType As BoxTypes
            Dim BoxNum = BoxNumber(e.X, e.Y, iType)
            ' A positive delta widens the view. The X range grows by delta sample spacings on each
            ' side, taken from the first two points, so at least two points are needed. The Y
            ' range grows by delta/50 of the default span on each side; a 0 to 100 default span
            ' grows by 2 per notch.
            With GraphBoxes(BoxNum)
                ' Specify click is over a box
                .MinX -= delta * (MyData.Freq(1) - MyData.Freq(0))
                .MaxX += delta * (MyData.Freq(1) - MyData.Freq(0))
                Dim t As Single = delta * (.DefMaxY - .DefMinY) / 50
                .MinY = .MinY - t
                .MaxY = .MaxY + t

            End With
            ValidateScaling(BoxNum)
            ' Clearing bAutoScale switches off automatic ranging; DrawYDualLabels, for one, then
            ' uses RLMagTop and RLMagBot instead of the data range.
            bAutoScale = False
            SetUpControl()
        End If

        SetUpControl()

    End Sub
    ''' <summary>
    ''' Highlights the title or subtitle under the pointer, then acts on the drag or hover state.
    ''' With the left button down and the pointer still in the box where the drag started (DistX0,
    ''' DistY0), the first matching case runs: marker drag, limit node drag, Smith line drag, zoom
    ''' lines, position readout or distance readout.
    ''' </summary>
    Private Sub Control_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        '       This section currently
        '   This makes an unhandled exception every once and a while
        Dim mouseX As Integer = e.X
        Dim mouseY As Integer = e.Y
        Dim iType As BoxTypes
        Dim ActiveBox As GraphBox
        Dim TheBox As MyBox
        Dim hoverBoxType As BoxTypes

        ' WhichBox supplies the box and type for drag handling. BoxNumber below supplies the index
        ' and type used for title hover and as the target box for SetMarker2Freq.
        ActiveBox = WhichBox(mouseX, mouseY, iType)
        TheBox = ActiveBox.Location

        ' NOTE THE BOX TYPES SELECTED HERE ARE NOT THE CONNECT TYPES,
        'BOXTYPES - TABLE DATA, LINEAR, POLAR, SMITH ETC,  
        '      CONNECT TYPES - LEFT, RIGHT, INSIDE, OUTSIDE
        Dim NewBox As Boolean
        NewBox = Not InSameBox(DistX0, DistY0, mouseX, mouseY)

        Dim hoverBoxNum As Integer = BoxNumber(e.X, e.Y, hoverBoxType)

        ' Both colours are reset to the text colour on every move, so a highlight lasts only while
        ' the pointer stays over that title.
        globalTitleColor = cTextColor
        globalSubTitleColor = cTextColor

        ' Titles are checked only when the pointer is outside every graph box. Over the title's
        ' area it is drawn CornflowerBlue. In the same row but outside it horizontally, it is
        ' redrawn in the text colour, clearing an earlier highlight. In preview mode the stored
        ' bitmap is then copied to the screen.
        If hoverBoxType = BoxTypes.None Then


            ' CREATE MOUSE OVER EFFECT FOR TITLES TO HIGHLIGHT THEM
            If e.X >= titleBox.X And e.X <= titleBox.X + titleBox.Width Then
                If e.Y >= titleBox.Y And e.Y <= titleBox.Y + titleBox.Height Then
                    ' initializes that the cursor is inside the title box and set to blue
                    globalTitleColor = Color.CornflowerBlue
                    DrawTitles(globalTitleColor, globalSubTitleColor)
                    If iPreviewMode = drPrevType.drPreview Then
                        RedrawBitmap()
                    End If
                Else
                    ' turns it black to follow the primary color scheme
                    globalTitleColor = cTextColor
                    DrawTitles(globalTitleColor, globalSubTitleColor)
                    If iPreviewMode = drPrevType.drPreview Then
                        RedrawBitmap()
                    End If
                End If
            ElseIf (e.Y >= titleBox.Y And e.Y <= titleBox.Y + titleBox.Height) Then
                globalTitleColor = cTextColor
                DrawTitles(globalTitleColor, globalSubTitleColor)
                If iPreviewMode = drPrevType.drPreview Then
                    RedrawBitmap()
                End If
            End If

            ' The subtitle follows the same rules. Each DrawTitles call passes both colours, so
            ' the other title keeps its current state.
            If e.X >= subTitleBox.X And e.X <= subTitleBox.X + subTitleBox.Width Then
                If e.Y >= subTitleBox.Y And e.Y <= subTitleBox.Y + subTitleBox.Height Then
                    ' initializes that the cursor is inside the title box and set to blue
                    globalSubTitleColor = Color.CornflowerBlue
                    DrawTitles(globalTitleColor, globalSubTitleColor)
                    If iPreviewMode = drPrevType.drPreview Then
                        RedrawBitmap()
                    End If
                Else
                    ' turns it black to follow the primary color scheme
                    globalSubTitleColor = cTextColor
                    DrawTitles(globalTitleColor, globalSubTitleColor)
                    If iPreviewMode = drPrevType.drPreview Then
                        RedrawBitmap()
                    End If
                End If
            ElseIf (e.Y >= subTitleBox.Y And e.Y <= subTitleBox.Y + subTitleBox.Height) Then
                globalSubTitleColor = cTextColor
                DrawTitles(globalTitleColor, globalSubTitleColor)
                If iPreviewMode = drPrevType.drPreview Then
                    RedrawBitmap()
                End If
            End If
        Else
            If globalSubTitleColor <> cTextColor Or globalTitleColor <> cTextColor Then
                ' turns it black to follow the primary color scheme
                globalTitleColor = cTextColor
                globalSubTitleColor = cTextColor
                DrawTitles(globalTitleColor, globalSubTitleColor)
                If iPreviewMode = drPrevType.drPreview Then
                    RedrawBitmap()
                End If
            End If
        End If


        ' double check to make sure we did not just dip into 
        If dragInitiator And Not MouseMode = MouseModes.DragOverlay Then dragInitiator = False 'get rid of the ghost overlay


        ' With the left button down a drag is in progress; any other button state gets only hover
        ' feedback in the Else part.
        If e.Button = MouseButtons.Left Then

            ' handle release for when within a graphics box
            If iType > BoxTypes.None And InSameBox(DistX0, DistY0, mouseX, mouseY) Then

                ' Make sure we stay inside the starting axes x bounds
                Dim Freq As Single
                Dim xVal As Single
                ' In zero span every pointer position gives the start frequency, or the distance
                ' start for distance graphs when AppVersion is 5 or more. Otherwise InverseX maps
                ' the pointer's X, measured from the box's left edge, back to frequency.
                If MyData.ZeroSpan Then
                    If AppVersion < 5 Then
                        Freq = MyData.StartFreq
                    ElseIf ActiveBox.GraphType = DrawModes.DistRL Or ActiveBox.GraphType = DrawModes.DistSWR Then
                        Freq = MyData.DistanceStart
                    Else
                        Freq = MyData.StartFreq
                    End If

                ElseIf AppVersion < MarkerAppVersionCutoff Then
                    Freq = InverseX(mouseX - TheBox.Left, ActiveBox)
                Else
                    ' For newer versions, distance graphs get their default X range back before
                    ' the mapping.
                    If ActiveBox.GraphType = DrawModes.DistRL Or ActiveBox.GraphType = DrawModes.DistSWR Then
                        ActiveBox.MinX = ActiveBox.DefMinX
                        ActiveBox.MaxX = ActiveBox.DefMaxX
                        Freq = InverseX(mouseX - TheBox.Left, ActiveBox)
                    Else
                        Freq = InverseX(mouseX - TheBox.Left, ActiveBox)
                    End If

                End If


                xVal = Freq

                ' Dragging a single marker

                If MyData.ActiveMarker >= 0 And iType = BoxTypes.Linear Then
                    Dim YVal = GetYValue(ActiveBox, Freq, bSnaptoPoint)
                    SetMarker2Freq(Freq, MyData.ActiveMarker, ActiveBox.GraphType, hoverBoxNum)
                    SetUpControl()

                    ' Errors from DrawMarkers are caught and dropped, so the coordinate readout
                    ' below still appears.
                    Try
                        DrawMarkers(ActiveBox)
                    Catch ex As Exception

                    End Try
                    ShowCoords(ScaleFreq(xVal, ActiveBox.GraphType, 5) & ", " & Format(YVal, "#0.000") & YUnits(ActiveBox.GraphType), TheBox, mouseX, mouseY)
                    bIHaveChanged = True

                    Exit Sub
                End If

                ' Dragging a limit line
                ' Note that iType = 0 is table data
                If GraphBoxes(MyData.ActiveChannel).ActiveLine > -1 And GraphBoxes(MyData.ActiveChannel).ActiveNode > -1 And iType = BoxTypes.Linear Then
                    Dim YVal = InverseY(mouseY - TheBox.Top, ActiveBox)

                    GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 0, GraphBoxes(MyData.ActiveChannel).ActiveNode) = Freq
                    GraphBoxes(MyData.ActiveChannel).LimitLines(GraphBoxes(MyData.ActiveChannel).ActiveLine, 1, GraphBoxes(MyData.ActiveChannel).ActiveNode) = YVal

                    SetUpControl()
                    ShowCoords(ScaleFreq(xVal, ActiveBox.GraphType, 5) & ", " & Format(YVal, "#0.000") & YUnits(ActiveBox.GraphType), TheBox, mouseX, mouseY)
                    bIHaveChanged = True

                    Exit Sub
                End If

                ' Dragging a Smith chart constant value line
                If GraphBoxes(MyData.ActiveChannel).ActiveSmithLine > 0 And iType = BoxTypes.Smith Then

                    Dim dx As Single
                    dx = CSng(TheBox.Width / 2 - (mouseX - TheBox.Left))

                    Dim dy As Single
                    dy = CSng(TheBox.Height / 2 - (mouseY - TheBox.Top))
                    Dim smithRadius As Single

                    smithRadius = CSng(Math.Sqrt((dx ^ 2) + (dy ^ 2)) / SmithScale(TheBox))
                    If smithRadius > 1 Then smithRadius = 1

                    If GraphBoxes(MyData.ActiveChannel).ActiveSmithLine = 1 Then
                        GraphBoxes(MyData.ActiveChannel).SmithLimitLine1 = smithRadius
                    Else
                        GraphBoxes(MyData.ActiveChannel).SmithLimitLine2 = smithRadius
                    End If

                    SetUpControl()
                    ShowCoords(Format(smithRadius, "#0.000"), TheBox, mouseX, mouseY)
                    bIHaveChanged = True

                    Exit Sub
                End If

                ' begin zooming
                If iMouseMode = MouseModes.Zoom And iType = BoxTypes.Linear Then

                    RedrawBitmap()
                    ShowZoomLines(TheBox, mouseX, mouseY)
                    Exit Sub
                ElseIf iMouseMode = MouseModes.Zoom And iType = BoxTypes.Smith Then

                    RedrawBitmap()
                    ShowZoomLines(TheBox, mouseX, mouseY)
                    Exit Sub
                End If

                ' Handle any position update
                If iMouseMode = MouseModes.Position And iType = BoxTypes.Linear Then
                    Dim YVal = InverseY(mouseY - TheBox.Top, ActiveBox)

                    ShowCoords(ScaleFreq(xVal, ActiveBox.GraphType, 5) & ", " & Format(YVal, "#0.000") & YUnits(ActiveBox.GraphType), TheBox, mouseX, mouseY)
                    Exit Sub

                ElseIf iMouseMode = MouseModes.Position And iType = BoxTypes.Smith Then
                    ' Position coordinates for Smith plot
                    Dim sScale As Single
                    Dim x As Single, y As Single

                    sScale = SmithScale(TheBox)
                    ' Default Smith Chart scaling is normalized for a unity radius.  If you want larger values
                    ' then map the box to a larger chart area.

                    x = CSng((mouseX - TheBox.Left - TheBox.Width / 2 - MyData.SmithCenterX) / sScale)
                    y = CSng((TheBox.Top + TheBox.Height / 2 + MyData.SmithCenterY - mouseY) / sScale)

                    ' Only points on or inside the unit circle get a readout; outside it,
                    ' SetUpControl runs instead.
                    If x * x + y * y <= 1 Then
                        If MyData.bSmithCoords Then
                            ' Transform x and y to rhoX and rhoY to display reflection coefficient values
                            Dim rhoX As Single, rhoY As Single
                            ' These are the real and imaginary parts of (1 + Γ)/(1 − Γ) with Γ = x
                            ' + jy, the normalised impedance at that point. The centre gives 1.00,
                            ' 0.00, and x = 0, y = 0.5 gives 0.60, 0.80.
                            rhoX = CSng((x * x + y * y - 1) / (2 * x - x * x - y * y - 1))
                            rhoY = CSng(2 * y / ((x - 1) * (x - 1) + y * y))
                            ShowCoords(Format(rhoX, "#0.00") & ", " & Format(rhoY, "#0.00"), TheBox, mouseX, mouseY)
                        Else
                            ShowCoords(Format(x, "#0.00") & ", " & Format(y, "#0.00"), TheBox, mouseX, mouseY)
                        End If
                    Else
                        SetUpControl()
                    End If
                    Exit Sub

                End If
                ' handle movement when the show distance option is checked
                If iMouseMode = MouseModes.Distance And iType = BoxTypes.Linear Then
                    ' The distance readout appears only when the drag started inside the active
                    ' box.
                    If InBox(DistX0, DistY0, ActiveBox.Location) Then
                        ShowDistance(ActiveBox, mouseX, mouseY)
                    End If
                Else
                    ' was about to label not labeled as about to do
                    SetUpControl()
                End If
            Else
                SetUpControl()
            End If

        Else
            ' View if there is a marker near the mouse

            If MouseOverNode(ActiveBox, mouseX, mouseY) Then

                ' Shows a hand cursor over a limit-line node, a Smith line node, or a marker that
                ' PickupMarker reports. NodeTip is switched on for nodes only.
                Me.Cursor = Cursors.Hand
                NodeTip.Active = True
            ElseIf iType = BoxTypes.Smith Then
                ' Check for Smith chart configuration lines

                If MouseOverSmithNode(ActiveBox, mouseX, mouseY) Then
                    Me.Cursor = Cursors.Hand
                    NodeTip.Active = True
                ElseIf PickupMarker(ActiveBox, mouseX, mouseY) Then

                    ' For markers the node tip is left as it was.
                    Me.Cursor = Cursors.Hand
                Else

                    Me.Cursor = Cursors.Default
                    NodeTip.Active = False
                End If
            ElseIf PickupMarker(ActiveBox, mouseX, mouseY) Then

                Me.Cursor = Cursors.Hand
            Else

                Me.Cursor = Cursors.Default
                NodeTip.Active = False
            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies ctlBitmap onto the control through a short-lived Graphics that Using disposes,
    ''' showing the stored image at once without waiting for a Paint event.
    ''' </summary>
    Private Sub RedrawBitmap()
        Using g As Graphics = CreateGraphics()
            g.DrawImage(ctlBitmap, 0, 0)
        End Using
    End Sub

End Class
