' Handles mouse input for a chart control that draws up to four graph boxes, each either linear or
' Smith. A press records an anchor point in DistX0/DistY0, clears the current selection and then,
' by button, cycles the mouse mode, opens a context menu, picks a marker or limit line, or starts
' a drag of CurrentFile. A release reads that same anchor to turn a dragged rectangle into a zoom,
' or else redraws. The zoom overlay and distance overlay helpers also read the anchor. The
' file-parsing functions derive a draw mode from parameter text and also set fields on MyData as
' they go.
Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "
    Friend WithEvents menuMouseZoom As System.Windows.Forms.MenuItem
    Friend WithEvents menuMarkerSnap2 As System.Windows.Forms.MenuItem
    Friend WithEvents menuTextLargest As System.Windows.Forms.MenuItem
    Friend WithEvents menuTextLarger As System.Windows.Forms.MenuItem
    Friend WithEvents menuTextMedium As System.Windows.Forms.MenuItem
    Friend WithEvents menuTextSmaller As System.Windows.Forms.MenuItem
    Friend WithEvents menuTextSmallest As System.Windows.Forms.MenuItem
    Friend WithEvents menuMarkersNumbers As System.Windows.Forms.MenuItem
    Friend WithEvents menuMarkerLine As System.Windows.Forms.MenuItem
    Friend WithEvents menuMarkerInverted As System.Windows.Forms.MenuItem
    Friend WithEvents MenuMarkersHead As System.Windows.Forms.MenuItem
    Friend WithEvents menuDataDisplayDialog As System.Windows.Forms.MenuItem
    Friend WithEvents menuExpandPlot As System.Windows.Forms.MenuItem
    Friend WithEvents menuMouseSmithCoords As System.Windows.Forms.MenuItem
    Friend WithEvents menuMouseRealImg As System.Windows.Forms.MenuItem
    Friend WithEvents menuMouseDragOverlay As System.Windows.Forms.MenuItem
    Friend WithEvents menuUpperLimit As System.Windows.Forms.MenuItem
    Friend WithEvents menuLowerLimit As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Gets focus when a mouse press ends marker entry, so the entry box can be hidden after losing
    ''' focus.
    ''' </summary>
    Friend WithEvents txtFocusShift As System.Windows.Forms.TextBox
    Friend WithEvents menuCompressMarkerTable As System.Windows.Forms.MenuItem

#End Region



    ' Dictionary to map Raptor esGraphType enum DByte constants to DrawModes enums.

    Private Sub Control_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        ' Clears the selection before any pick, so a press that hits nothing leaves no marker,
        ' node or Smith line active.
        Try

            Dim Point As Point
            Dim BoxType As BoxTypes
            Dim FirstBox As GraphBox

            ' The flag is set on every press in DragOverlay mode, and Control_MouseUp clears it on
            ' the release.
            If (iMouseMode = MouseModes.DragOverlay) Then
                dragInitiator = True
            End If

            ' A press while the marker entry box has focus only ends that entry: no pick, menu or
            ' mode change happens on this press.
            If Me.ActiveControl Is Me.txtMarkerEntry Then
                'Input into this box is finished.  Enable mouse clicking & take focus away
                txtFocusShift.Visible = True
                txtFocusShift.Focus()
                txtMarkerEntry.Visible = False : lblUnits.Visible = False
                Exit Sub
            End If

            ' The middle button steps to the next mouse mode and wraps back to Position after
            ' DragOverlay, without using the press position.
            If e.Button = System.Windows.Forms.MouseButtons.Middle Then
                'Change the mouse mode to next option
                iMouseMode += 1
                If iMouseMode > MouseModes.DragOverlay Then iMouseMode = MouseModes.Position
                Exit Sub
            End If

            ' This anchor is read later by Control_MouseUp for zoom rectangles and by ShowDistance
            ' and ShowZoomLines while the mouse moves.
            DistX0 = e.X : DistY0 = e.Y : MyData.ActiveMarker = -1 'Reset any active marker to none
            FirstBox = WhichBox(DistX0, DistY0, BoxType)
            ' The Pickup calls below set these again, and the MouseMove check at the end of this
            ' handler reads them.
            GraphBoxes(MyData.ActiveChannel).ActiveNode = -1
            GraphBoxes(MyData.ActiveChannel).ActiveSmithLine = -1

            If e.Button = System.Windows.Forms.MouseButtons.Right Then 'Show menu & set flags
                Point.X = e.X : Point.Y = e.Y 'Position the cursor
                ' The square is centred on the click point: a click at (100,50) draws from (97,47)
                ' with width and height 7.
                If PickupLimitLine(FirstBox) Then
                    Dim NewPen As New Pen(cLimitLines)
                    Using g As Graphics = CreateGraphics()
                        g.DrawRectangle(NewPen, e.X - 3, e.Y - 3, 7, 7)
                    End Using
                    NewPen.Dispose()
                    ' With 5 nodes on the active line, node 4 is last, so adding a node and moving
                    ' right are disabled; at node 0 the left moves are disabled.
                    menuAddNode.Enabled = GraphBoxes(MyData.ActiveChannel).ActiveNode < GraphBoxes(MyData.ActiveChannel).LimitNodeCount(GraphBoxes(MyData.ActiveChannel).ActiveLine) - 1
                    menuHorzRight.Enabled = GraphBoxes(MyData.ActiveChannel).ActiveNode < GraphBoxes(MyData.ActiveChannel).LimitNodeCount(GraphBoxes(MyData.ActiveChannel).ActiveLine) - 1
                    menuHorzLeft.Enabled = GraphBoxes(MyData.ActiveChannel).ActiveNode > 0
                    menuVertRight.Enabled = GraphBoxes(MyData.ActiveChannel).ActiveNode < GraphBoxes(MyData.ActiveChannel).LimitNodeCount(GraphBoxes(MyData.ActiveChannel).ActiveLine) - 1
                    menuVertLeft.Enabled = GraphBoxes(MyData.ActiveChannel).ActiveNode > 0

                    PopupLineMenu.Show(Me, Point)
                Else
                    'The following menu items are shut off for no marker table
                    menuDataDisplayDialog.Enabled = iMouseMode <> MouseModes.NoFunction
                    MenuMarkersHead.Enabled = iMouseMode <> MouseModes.NoFunction
                    ' The marker table and presets need a single-box layout, while expanding a
                    ' plot needs more than one box.
                    menuViewMarkerTable.Enabled = BoxCount = 1
                    menuViewMarkerTable.Checked = bShowMarkerTable
                    menuMarkerPreset.Enabled = BoxCount = 1
                    menuCompressMarkerTable.Enabled = bShowMarkerTable
                    menuCompressMarkerTable.Checked = bCompressMarkerTable
                    menuMarkerSnap2.Checked = bSnaptoPoint
                    menuMarkersNumbers.Checked = bShowMarkerNumbers
                    menuMarkerLine.Checked = (iMarkerType = MarkerTypes.Line)
                    menuMarkerInverted.Checked = (iMarkerType = MarkerTypes.Triangle)

                    menuViewLimitLines.Enabled = iMouseMode <> MouseModes.NoFunction
                    menuUpperLimit.Checked = GraphBoxes(MyData.ActiveChannel).bShowUpperLimit
                    menuLowerLimit.Checked = GraphBoxes(MyData.ActiveChannel).bShowLowerLimit
                    menuExpandPlot.Enabled = BoxCount <> 1

                    MenuMouseFunctions.Enabled = iMouseMode <> MouseModes.NoFunction
                    menuMouseDistance.Checked = iMouseMode = MouseModes.Distance
                    menuMousePosition.Checked = iMouseMode = MouseModes.Position
                    menuMouseZoom.Checked = iMouseMode = MouseModes.Zoom
                    menuMouseDragOverlay.Checked = iMouseMode = MouseModes.DragOverlay
                    ' Switching between Smith and real/imaginary coordinates only applies when the
                    ' click is over a Smith box.
                    menuMouseSmithCoords.Enabled = BoxType = BoxTypes.Smith
                    menuMouseRealImg.Enabled = BoxType = BoxTypes.Smith
                    menuMouseSmithCoords.Checked = MyData.bSmithCoords
                    menuMouseRealImg.Checked = Not MyData.bSmithCoords
                    menuUndoZoom.Enabled = BoxType <> BoxTypes.None And iMouseMode <> MouseModes.NoFunction 'If both are nonzero
                    ' The font size menu maps point sizes 14, 10, 9, 8 and 7 to the five items;
                    ' any other size leaves every item unchecked.
                    menuTextLargest.Checked = (iFontSize = 14)
                    menuTextLarger.Checked = (iFontSize = 10)
                    menuTextMedium.Checked = (iFontSize = 9)
                    menuTextSmaller.Checked = (iFontSize = 8)
                    menuTextSmallest.Checked = (iFontSize = 7)
                    PopupGraphMenu.Show(Me, Point)
                End If

            ElseIf e.Button = System.Windows.Forms.MouseButtons.Left Then 'Pickup marker
                ' Control_MouseUp restores the default cursor.
                Me.Cursor = Cursors.Cross
                ' Pick order is marker first, then limit line; a drag starts only in DragOverlay
                ' mode when neither pick succeeds.
                If (BoxType = BoxTypes.Smith) Then
                    If (PickupSmithMarker(FirstBox) = False) Then 'Pick up smith limit line
                        If PickupSmithLimitLine(FirstBox) = False Then
                            If iMouseMode = MouseModes.DragOverlay Then
                                Me.DoDragDrop(CurrentFile, DragDropEffects.Copy)
                            End If
                        End If
                    End If
                ElseIf (BoxType = BoxTypes.Linear) Then 'Pickup linear marker or limit line
                    ' The -1 arguments are passed through as given to the linear marker pick.
                    If (PickupMarker(FirstBox, -1, -1) = False) Then
                        If PickupLimitLine(FirstBox) = False Then
                            If iMouseMode = MouseModes.DragOverlay Then Me.DoDragDrop(CurrentFile, DragDropEffects.Copy)
                        End If
                    End If
                Else
                    ' A press outside every chart box tries the marker table before falling back
                    ' to a drag.
                    If (PickMarkerTable(FirstBox) = False) Then
                        If iMouseMode = MouseModes.DragOverlay Then Me.DoDragDrop(CurrentFile, DragDropEffects.Copy)
                    End If
                End If
            End If

            ' Rebuilds the control after any selection change; then, if a left press picked
            ' neither line nor marker, the move handler runs at once so the cursor readout follows
            ' the click.
            SetUpControl()

            'Move cursor if left clicking nothing & MouseMove sub not needed to be there
            If GraphBoxes(MyData.ActiveChannel).ActiveLine = -1 And MyData.ActiveMarker = -1 And e.Button = System.Windows.Forms.MouseButtons.Left Then Control_MouseMove(sender, e)

        Catch exp As Exception
            ' Any exception is shown in a message box, and the rest of the handler is skipped.
            MsgBox(exp.ToString)
        End Try
    End Sub

    Private Sub Control_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ' Pairs the press anchor with the release point to apply a drag zoom on a linear or Smith
        ' box; any other release just redraws.
        Dim X1, Y1, X2, Y2 As Integer
        Dim BoxType As BoxTypes
        Dim BoxNum As Integer
        Dim MinX2 As Single
        ' The box is chosen by the press point, not the release point; a press outside every box
        ' yields BoxNum 0 with BoxType None.
        X1 = DistX0 : X2 = e.X : Y1 = DistY0 : Y2 = e.Y : BoxNum = BoxNumber(X1, Y1, BoxType)


        ' A zoom is applied only when the press and release points lie in the same box.
        Dim sameBox As Boolean = InSameBox(X1, Y1, X2, Y2)

        'Stop resizing flag if mouse button was released
        If IsResizing = True Then
            ' A release that ends a resize is fully consumed, so dragInitiator and the cursor are
            ' not reset on that release.
            IsResizing = False
            Exit Sub
        End If

        ' After the swaps X1 is the left edge and Y1 the larger pixel row (lower on screen), which
        ' is why Y1 is converted into MinY below.
        If X2 < X1 Then Swap(X1, X2)
        If Y2 > Y1 Then Swap(Y1, Y2)

        dragInitiator = False

        Me.Cursor = Cursors.Default

        Dim gBox As GraphBox = GraphBoxes(BoxNum)
        With gBox
            ' A zoom needs the left button, Zoom mode and both corners in one box.
            If (e.Button = System.Windows.Forms.MouseButtons.Left And iMouseMode = MouseModes.Zoom And sameBox = True) Then 'Zoom on a group of traces in an identical graph
                Dim TheBox As MyBox = .Location
                If (BoxType = BoxTypes.Linear) Then 'Expand a portion of a linear plot
                    ' A press that picked a line or marker does not zoom, so dragging those items
                    ' never changes the scale.
                    If GraphBoxes(MyData.ActiveChannel).ActiveLine = -1 And MyData.ActiveMarker = -1 Then
                        ' A rectangle must exceed 20 pixels on both axes to zoom; a smaller drag
                        ' only rebuilds the control.
                        If Math.Abs(X2 - X1) > 20 And Math.Abs(Y2 - Y1) > 20 Then
                            ' MinX2 holds the new minimum, so both X ends are converted before
                            ' either bound is written.
                            MinX2 = InverseX(X1 - TheBox.Left, gBox)
                            .MaxX = InverseX(X2 - TheBox.Left, gBox)
                            .MinX = MinX2
                            MinX2 = InverseY(Y1 - TheBox.Top, gBox)
                            .MaxY = InverseY(Y2 - TheBox.Top, gBox)
                            .MinY = MinX2
                            ' The new range is ordered, clamped and widened by ValidateScaling,
                            ' and auto scaling is turned off so the manual range stays.
                            ValidateScaling(BoxNum)
                            bAutoScale = False
                        End If
                        GraphBoxes(BoxNum) = gBox
                        SetUpControl()
                        Exit Sub
                    End If
                ElseIf (BoxType = BoxTypes.Smith) Then
                    If (GraphBoxes(MyData.ActiveChannel).ActiveSmithLine = -1 And MyData.ActiveMarker = -1) Then
                        If (Math.Abs(X2 - X1) > 20 And Math.Abs(Y2 - Y1) > 20) Then
                            Dim CenterX, CenterY As Single
                            Dim ZoomX, ZoomY, ZoomF As Single
                            ' The current centre pixel includes the existing pan offset, so
                            ' repeated zooms build on the last one.
                            CenterX = TheBox.Left + TheBox.Width / 2 + MyData.SmithCenterX
                            CenterY = TheBox.Top + TheBox.Height / 2 + MyData.SmithCenterY
                            ' The new offset moves the rectangle's midpoint to the centre: with
                            ' CenterX 200 and X1=250, X2=350, the offset becomes -(150+50)/2 =
                            ' -100.
                            MyData.SmithCenterX = -(X2 - CenterX + (X1 - CenterX)) / 2.0F
                            MyData.SmithCenterY = -(Y2 - CenterY + (Y1 - CenterY)) / 2.0F
                            ZoomX = TheBox.Width / Math.Abs(X2 - X1)
                            ZoomY = TheBox.Height / Math.Abs(Y2 - Y1)
                            ' ZoomF is the root-mean-square of the two axis ratios: a 400x300 box
                            ' and a 100x100 drag give ZoomX 4 and ZoomY 3, so ZoomF = sqrt(12.5) ≈
                            ' 3.54.
                            ZoomF = Math.Sqrt((ZoomX * ZoomX + ZoomY * ZoomY) / 2.0F)
                            MyData.SmithZoom = MyData.SmithZoom * ZoomF
                            ' The zoom never drops below 0.2.
                            If (MyData.SmithZoom < 0.2) Then MyData.SmithZoom = 0.2F
                            ' The pan offset is scaled by the same factor so that it stays in
                            ' zoomed pixels; with the example above, -100 becomes about -354.
                            MyData.SmithCenterX = MyData.SmithCenterX * ZoomF
                            MyData.SmithCenterY = MyData.SmithCenterY * ZoomF
                            bAutoScale = False
                        End If
                        SetUpControl()
                        Exit Sub
                    End If
                End If

            Else 'Handles a click with no movement or DragDrop aka any operation
                ' A release with no zoom rebuilds fully when a node or line is selected in the
                ' active channel, and otherwise only redraws the bitmap.
                If (GraphBoxes(MyData.ActiveChannel).ActiveNode > -1 Or GraphBoxes(MyData.ActiveChannel).ActiveLine > -1) Then
                    'A node or line is selected in this channel so redraw the whole array
                    SetUpControl()
                    Exit Sub
                End If
                RedrawBitmap() 'Redraw the control
            End If
        End With
    End Sub

    ''' <summary>
    ''' Keeps a box's zoomed range ordered, inside limits tied to its default range, and no narrower
    ''' than a minimum span.
    ''' </summary>
    Private Sub ValidateScaling(ByVal BoxNum As Integer)
        Dim Swap As Single
        Dim BoxHeight, StepY As Single
        With GraphBoxes(BoxNum)
            BoxHeight = Math.Abs(.DefMinY - .DefMaxY) 'The height of the limit box to this chart
            ' X is ordered, then clamped to DefMinX..DefMaxX.
            If .MinX > .MaxX Then Swap = .MinX : .MinX = .MaxX : .MaxX = Swap
            If .MinX < .DefMinX Then .MinX = .DefMinX
            If .MaxX > .DefMaxX Then .MaxX = .DefMaxX
            ' An X span under 1 is widened to exactly 1 around its midpoint: 100.2..100.6 becomes
            ' 99.9..100.9.
            If Math.Abs(.MinX - .MaxX) < 1.0 Then
                Swap = ((.MaxX + .MinX) / 2.0F) - 0.5
                .MaxX = ((.MaxX + .MinX) / 2.0F) + 0.5
                .MinX = Swap
            End If
            ' The minimum Y span is 1/50 of the default height: a 0..50 default gives StepY 1.
            StepY = Math.Abs(.DefMaxY - .DefMinY) / 50.0F
            ' Normal orientation: MinY stays the smaller value and is clamped to the default
            ' range; for example 10..10.4 widens to 9.7..10.7.
            If .DefMaxY > .DefMinY Then
                If .MinY > .MaxY Then Swap = .MinY : .MinY = .MaxY : .MaxY = Swap
                If .MinY < .DefMinY Then .MinY = .DefMinY
                If .MaxY > .DefMaxY Then .MaxY = .DefMaxY
                If Math.Abs(.MinY - .MaxY) < StepY Then
                    Swap = ((.MaxY + .MinY - StepY) / 2.0F)
                    .MaxY = ((.MaxY + .MinY + StepY) / 2.0F)
                    .MinY = Swap
                End If
            Else
                ' Inverted axis, where DefMinY exceeds DefMaxY: MinY stays the larger value and
                ' may reach three box heights past the default, so DefMinY 40 and DefMaxY 0 allow
                ' MinY up to 160 and MaxY down to -120.
                If .MinY < .MaxY Then Swap = .MinY : .MinY = .MaxY : .MaxY = Swap
                If .MinY > .DefMinY + 3.0F * BoxHeight Then .MinY = .DefMinY + 3.0F * BoxHeight
                If .MaxY < .DefMaxY - 3.0F * BoxHeight Then .MaxY = .DefMaxY - 3.0F * BoxHeight
                ' A span too narrow is widened the same way as above, with MinY kept above MaxY.
                If Math.Abs(.MinY - .MaxY) < StepY Then
                    Swap = ((.MaxY + .MinY + StepY) / 2.0F)
                    .MaxY = ((.MaxY + .MinY - StepY) / 2.0F)
                    .MinY = Swap
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' Clamps a marker index to the bounds of MyData.Freq: -5 becomes 0, and 600 becomes 400 when
    ''' UBound is 400.
    ''' </summary>
    Private Function ValidateMarker(ByVal m As Integer) As Integer
        If m < 0 Then m = 0
        If m > UBound(MyData.Freq) Then m = UBound(MyData.Freq)
        ValidateMarker = m
    End Function

    ''' <summary>
    ''' Returns the box under the point, or Nothing if the lookup throws; the point's box type is
    ''' returned through BoxType.
    ''' </summary>
    Private Function WhichBox(ByVal X As Integer, ByVal Y As Integer, ByRef BoxType As BoxTypes) As GraphBox
        Try
            WhichBox = GraphBoxes(BoxNumber(X, Y, BoxType))
        Catch
            WhichBox = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Scans boxes 0 to 3 in order, and the first one whose area holds the point and whose
    ''' GraphType is above Unknown wins.
    ''' </summary>
    Private Function BoxNumber(ByVal X As Integer, ByVal Y As Integer, ByRef BoxType As BoxTypes) As Integer 'Determines which plot graph the mouse is over
        Dim Index As Integer
        For Index = 0 To 3
            If InBox(X, Y, GraphBoxes(Index).Location) = True And GraphBoxes(Index).GraphType > DrawModes.Unknown Then Exit For 'Is the mouse pointer over the charting area?
        Next Index
        ' When no box matches, BoxNumber is never assigned, so the function returns 0 while
        ' BoxType says None.
        If Index < 4 Then 'we are in a chart box
            BoxNumber = Index 'Pass the box index or number back as variable
            If GraphBoxes(Index).GraphType = DrawModes.Smith Then
                BoxType = BoxTypes.Smith
            Else
                BoxType = BoxTypes.Linear
            End If
        Else
            BoxType = BoxTypes.None
        End If
    End Function

    ''' <summary>
    ''' Draws a text label near the cursor over a fresh copy of the control bitmap, which erases any
    ''' earlier overlay.
    ''' </summary>
    Private Sub ShowCoords(ByVal Coords As String, ByVal TheBox As MyBox, ByVal X As Integer, ByVal Y As Integer)
        Dim FontScale As Single = GetFontScale() 'Scales font to window
        Dim NewFont As New System.Drawing.Font("Arial", FontScale)
        Dim NewBrush0 As New SolidBrush(cTextColor)
        Dim NewBrush1 As New SolidBrush(cBackground)
        Dim Width, Height As Integer
        Using g As Graphics = CreateGraphics()
            Width = g.MeasureString(Coords, NewFont).Width
            Height = g.MeasureString(Coords, NewFont).Height
            ' The label sits 4 px right of the cursor and its height plus 4 px above; it shifts
            ' left if it would pass the box's right edge, and down by two heights if it would rise
            ' above the box top.
            Y -= (Height + 4) : X += 4
            If X + Width > TheBox.Left + TheBox.Width Then X = TheBox.Left + TheBox.Width - Width - 8
            If Y < TheBox.Top Then Y += 2 * Height
            g.DrawImage(ctlBitmap, 0, 0) 'Redraw the control
            g.FillRectangle(NewBrush1, X, Y, Width, Height)
            g.DrawString(Coords, NewFont, NewBrush0, X, Y)
        End Using
        NewFont.Dispose() : NewBrush0.Dispose() : NewBrush1.Dispose()
    End Sub

    ''' <summary>
    ''' Draws a measuring overlay from the press anchor to the cursor and labels the distance along
    ''' the axis that moved farther.
    ''' </summary>
    Private Sub ShowDistance(ByRef gBox As GraphBox, ByVal X As Integer, ByVal Y As Integer)
        Dim NewPen As New Pen(Color.Red)
        Dim TheBox As MyBox = gBox.Location
        Dim Coord As String

        'Three lines drawn: the vector points from active point to the current cursor point
        'One of the others will be purely horizontal, starting from the active point to the
        'current cursor point x value.
        'Other line will be purely vertical from the current cursor point x value to
        'the y value of the active point.
        'If the user is choosing a horizontal point on a linear chart, show time/distance on X-Axis,
        'Otherwise display the vertical distance on the y-Axis.
        If (Math.Abs(X - DistX0) > Math.Abs(Y - DistY0)) And Not MyData.ZeroSpan Then 'Distance in horizontal
            ' The pixel distance is scaled by range per pixel: with a 500 px width and a 1000-unit
            ' span, 50 px gives 100, which is formatted by ScaleFreq to 3 places.
            Coord = ScaleFreq(Math.Abs((DistX0 - X) * (gBox.MaxX - gBox.MinX) / TheBox.Width), gBox.GraphType, 3)
            ShowCoords(Coord, TheBox, X, Y)

            'draw small vertical lines at old & new pt
            Using g As Graphics = CreateGraphics()
                g.DrawLine(NewPen, DistX0, TheBox.Top, DistX0, TheBox.Top + TheBox.Height)
                g.DrawLine(NewPen, X, TheBox.Top, X, TheBox.Top + TheBox.Height)
                g.DrawLine(NewPen, DistX0, DistY0, X, DistY0)
            End Using
        Else
            ' A vertical distance, or any distance when ZeroSpan is set, is shown as a Y value
            ' with three decimals and the graph's Y units.
            Coord = Format(Math.Abs((DistY0 - Y) * (gBox.MaxY - gBox.MinY) / TheBox.Height), "#0.000") & YUnits(gBox.GraphType)
            ShowCoords(Coord, TheBox, X, Y)

            'draw small horizontal lines at old & new point
            Using g As Graphics = CreateGraphics()
                g.DrawLine(NewPen, TheBox.Left, DistY0, TheBox.Left + TheBox.Width, DistY0)
                g.DrawLine(NewPen, TheBox.Left, Y, TheBox.Left + TheBox.Width, Y)
                g.DrawLine(NewPen, DistX0, DistY0, DistX0, Y)
            End Using
        End If
        NewPen.Dispose()
    End Sub

    ''' <summary>
    ''' Draws the dash-dot-dot rubber-band rectangle between the press anchor and the cursor.
    ''' </summary>
    Private Sub ShowZoomLines(ByVal TheBox As MyBox, ByVal X As Integer, ByVal Y As Integer)
        Dim Pen As New Pen(cPlotFrame)
        Dim X1, X2, Y1, Y2 As Integer
        X1 = DistX0 : X2 = X : Y1 = DistY0 : Y2 = Y
        ' Ordering the corners gives the rectangle a top-left origin and a non-negative width and
        ' height.
        If X1 > X2 Then Swap(X1, X2)
        If Y1 > Y2 Then Swap(Y1, Y2)
        Pen.DashStyle = Drawing2D.DashStyle.DashDotDot
        Using g As Graphics = CreateGraphics()
            g.DrawRectangle(Pen, X1, Y1, X2 - X1, Y2 - Y1)
        End Using
        Pen.Dispose()
    End Sub

    ''' <summary>
    ''' Restores one box to its default view; an index outside 0..3 is ignored.
    ''' </summary>
    Public Sub UndoZoom(ByVal nSet As Integer)
        If (nSet >= 0) And (nSet < 4) Then
            If GraphBoxes(nSet).GraphType = DrawModes.Smith Then
                ' Smith centre and zoom live in MyData rather than per box, so this resets every
                ' Smith view.
                MyData.SmithCenterX = 0.0F : MyData.SmithCenterY = 0.0F : MyData.SmithZoom = 1.0F
            Else
                With GraphBoxes(nSet)
                    .MinY = .DefMinY : .MaxY = .DefMaxY : .MinX = .DefMinX : .MaxX = .DefMaxX
                    .StepY = .DefStepY
                End With
            End If
            ' The redraw happens only when auto redraw is on; otherwise the caller must redraw.
            If bAutoRedraw = True Then SetUpControl()
        End If
    End Sub

    ''' <summary>
    ''' Looks up a trace's draw mode through the graph type map; trace 1 is the default.
    ''' </summary>
    Private Function GetGraphType(Optional ByVal traceNum As Integer = 1) As DrawMode
        ' The integer graph type is stored as its text, and that text is the key used in the map
        ' lookup.
        Dim traceGraphType As String = CInt(raptorAdapter.GetGraphType(traceNum))
        Return CType(raptorGraphToDrawModeMap(traceGraphType), DrawMode)
    End Function

    ''' <summary>
    ''' Reads the measurement mode from file parameter text; it also sets FieldMenuMode and, on the
    ''' VVM path, the VVM fields of MyData.
    ''' </summary>
    Private Function RaptorGetTypeFromFile(ByVal FileData As String, Optional ByVal GetChannel1 As Boolean = True, Optional ByVal DualChannel As Boolean = False) As DrawModes
        'This function obtains measurement mode from a file string only.
        Dim CompMeas As Integer

        ' Versions below 5 read MEASUREMENT and then use the code chain after the version test.
        If (AppVersion < 5) Then
            CompMeas = Val(ExtractParameter(FileData, "MEASUREMENT", -1, 1, ""))
            MyData.FieldMenuMode = Val(ExtractParameter(FileData, "FIELD_MENU", -1, 1, ""))
            ' Abs then Mod 2 reduces any value to 0 or 1: -3 gives 1 and 4 gives 0.
            MyData.FieldMenuMode = Math.Abs(MyData.FieldMenuMode) Mod 2
        Else
            Dim traceGraphType As String
            If Not DualChannel Then 'It is one channel product
                CompMeas = Val(ExtractParameter(FileData, "ACTIVE_MEASUREMENT", -1, 1, ""))
                ' On version 5 and later the result comes from the adapter graph type of trace 0,
                ' mapped through the graph type map.
                traceGraphType = CInt(raptorAdapter.GetGraphType(0))
                MyData.FieldMenuMode = Val(ExtractParameter(FileData, "FIELD_MENU", -1, 1, ""))
                MyData.FieldMenuMode = Math.Abs(MyData.FieldMenuMode) Mod 2
            Else
                'Dual channel, to determine if a selected channel is graphed get CH1 & CH2 measurement via display_channels
                Dim ChanMeas As Integer = Val(ExtractParameter(FileData, "DISPLAY_CHANNELS", -1, 1, ""))
                ' Channel 1 uses the low four bits of DISPLAY_CHANNELS and graph trace 0; channel
                ' 2 uses the higher bits and trace 1.
                If GetChannel1 Then
                    CompMeas = ChanMeas And &HF : traceGraphType = CInt(raptorAdapter.GetGraphType(0))
                Else
                    CompMeas = (ChanMeas And &HFFF00) / &HFFFF : traceGraphType = CInt(raptorAdapter.GetGraphType(1))
                End If

                ' FieldMenuMode is updated only when this channel's measurement is the active one;
                ' otherwise it keeps its earlier value, and the function then returns the mapped
                ' graph type.
                If CompMeas = Val(ExtractParameter(FileData, "ACTIVE_MEASUREMENT", -1, 1, "")) Then
                    MyData.FieldMenuMode = Val(ExtractParameter(FileData, "FIELD_MENU", -1, 1, ""))
                    MyData.FieldMenuMode = Math.Abs(MyData.FieldMenuMode) Mod 2
                End If
            End If

            ' Determine measurement mode from the esGraphType parameter.
            Return raptorGraphToDrawModeMap(traceGraphType)
        End If

        ' Reached only for versions below 5, since later versions return before this point.
        If CompMeas = 1 Then
            RaptorGetTypeFromFile = DrawModes.PowerMonitor
        ElseIf CompMeas = 2 Then
            ' Besides choosing VVM or VVMTable, this path sets the measurement type, format and
            ' relative flag on MyData.
            If Val(ExtractParameter(FileData, "VVM_MODE", -1, 1, "")) = 1 Then
                RaptorGetTypeFromFile = DrawModes.VVMTable
            Else
                RaptorGetTypeFromFile = DrawModes.VVM
            End If
            If Val(ExtractParameter(FileData, "VVM_MEAS_TYPE", -1, 1, "")) = 0 Then
                MyData.MeasurementType = "Return"
            Else
                MyData.MeasurementType = "Insertion"
            End If
            ' A format value other than 0, 1 or 2 leaves MeasurementFormat unchanged.
            Select Case CInt(Val(ExtractParameter(FileData, "VVM_RETURN_MEAS_FORMAT", -1, 1, "")))
                Case 0
                    MyData.MeasurementFormat = "dB"
                Case 1
                    MyData.MeasurementFormat = "VSWR"
                Case 2
                    MyData.MeasurementFormat = "Imped"
            End Select
            MyData.VVMRelative = (Val(ExtractParameter(FileData, "VVM_SAVE_REFERENCE", -1, 1, "")) = 1)
        Else
            ' Any other measurement maps the whole DISPLAY_CHANNELS value through GetTraceMode.
            RaptorGetTypeFromFile = GetTraceMode(CInt(Val(ExtractParameter(FileData, "DISPLAY_CHANNELS", -1, 1, ""))))
        End If
    End Function

    ''' <summary>
    ''' Same parsing as RaptorGetTypeFromFile, except that on version 5 and later the mode comes
    ''' from GetTraceMode of the channel's measurement, not from the adapter.
    ''' </summary>
    Private Function GetTypeFromFile(ByVal FileData As String, Optional ByVal GetChannel1 As Boolean = True, Optional ByVal DualChannel As Boolean = False) As DrawModes
        'This function obtains measurement mode from a file string only.
        Dim CompMeas As Integer

        If (AppVersion < 5) Then
            CompMeas = Val(ExtractParameter(FileData, "MEASUREMENT", -1, 1, ""))
            MyData.FieldMenuMode = Val(ExtractParameter(FileData, "FIELD_MENU", -1, 1, ""))
            MyData.FieldMenuMode = Math.Abs(MyData.FieldMenuMode) Mod 2
        Else
            If Not DualChannel Then 'It is one channel product
                CompMeas = Val(ExtractParameter(FileData, "ACTIVE_MEASUREMENT", -1, 1, ""))
                MyData.FieldMenuMode = Val(ExtractParameter(FileData, "FIELD_MENU", -1, 1, ""))
                MyData.FieldMenuMode = Math.Abs(MyData.FieldMenuMode) Mod 2
            Else
                'Dual channel, to determine if a selected channel is graphed get CH1 & CH2 measurement via display_channels
                Dim ChanMeas As Integer = Val(ExtractParameter(FileData, "DISPLAY_CHANNELS", -1, 1, ""))
                If GetChannel1 Then
                    CompMeas = ChanMeas And &HF
                Else
                    ' For channel 2, the bits above the low byte are masked and then divided, not
                    ' shifted.
                    CompMeas = (ChanMeas And &HFFF00) / &HFFFF
                End If
                If CompMeas = Val(ExtractParameter(FileData, "ACTIVE_MEASUREMENT", -1, 1, "")) Then
                    MyData.FieldMenuMode = Val(ExtractParameter(FileData, "FIELD_MENU", -1, 1, ""))
                    MyData.FieldMenuMode = Math.Abs(MyData.FieldMenuMode) Mod 2
                End If
            End If
            ' Version 5 and later end here, so the code after the version test only runs for older
            ' files.
            Return GetTraceMode(CompMeas)
        End If

        ' CompMeas 1 and 2 select power monitor and VVM modes, and they set the same MyData fields
        ' as in RaptorGetTypeFromFile.
        If CompMeas = 1 Then
            GetTypeFromFile = DrawModes.PowerMonitor
        ElseIf CompMeas = 2 Then
            If Val(ExtractParameter(FileData, "VVM_MODE", -1, 1, "")) = 1 Then
                GetTypeFromFile = DrawModes.VVMTable
            Else
                GetTypeFromFile = DrawModes.VVM
            End If
            If Val(ExtractParameter(FileData, "VVM_MEAS_TYPE", -1, 1, "")) = 0 Then
                MyData.MeasurementType = "Return"
            Else
                MyData.MeasurementType = "Insertion"
            End If
            Select Case CInt(Val(ExtractParameter(FileData, "VVM_RETURN_MEAS_FORMAT", -1, 1, "")))
                Case 0
                    MyData.MeasurementFormat = "dB"
                Case 1
                    MyData.MeasurementFormat = "VSWR"
                Case 2
                    MyData.MeasurementFormat = "Imped"
            End Select
            MyData.VVMRelative = (Val(ExtractParameter(FileData, "VVM_SAVE_REFERENCE", -1, 1, "")) = 1)
        Else
            ' Other measurements take their mode from the full DISPLAY_CHANNELS value.
            GetTypeFromFile = GetTraceMode(CInt(Val(ExtractParameter(FileData, "DISPLAY_CHANNELS", -1, 1, ""))))
        End If
    End Function


End Class
