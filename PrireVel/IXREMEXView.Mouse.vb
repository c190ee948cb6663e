' Mouse, keyboard and drawing handlers for the plot control: they turn pointer positions into
' frequency and amplitude values and use them to drag annotations, markers and limit-line nodes,
' draw zoom boxes and measure distances. The handlers share press state (bMouseDown, DistX0/DistY0
' and the ActiveNote, ActiveMarker, ActiveLine and ActiveNode indices) that MouseDown sets,
' MouseMove uses and MouseUp acts on. Temporary overlays such as coordinate labels, distance lines
' and zoom rectangles are drawn straight onto the control and erased by copying the cached
' ctlBitmap back over it. Marker edits are copied into markerTableModel so the marker table shows
' the new values.
Imports System.Drawing.Drawing2D
Imports System.Runtime.Serialization.Formatters.Binary
Imports PrireVel.IXREMEX
Imports TraceEdit
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Security.AccessControl
Imports Preset
Imports System.Xml.Linq
Imports Checksum

Partial Public Class IXREMEXView
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' On a left-button drag, the first item picked at MouseDown decides what moves, checked in
    ''' this order: annotation, marker, limit-line node, then the zoom, position or distance mouse
    ''' mode. With no button held, the pointer only hovers: the cursor changes over nodes and
    ''' markers, and the title and subtitle light up.
    ''' </summary>
    Private Sub Control_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles Me.MouseMove

        Dim iX As Integer = e.X
        Dim iY As Integer = e.Y
        Dim coordText As String = ""

        ' A pending drag start is dropped as soon as the mode is no longer DragOverlay, so a stale
        ' flag cannot start a drag later.
        If dragInitiator And MouseMode <> MouseModes.DragOverlay Then
            dragInitiator = False
        End If

        ' This is checked after the drag flag is cleared, so blocking events still resets that
        ' flag.
        If BlockMouseEvents = True Then Return

        ' first thing is to check to see if the mouse is over a marker table.  if so,
        ' let the table handle the move event.
        If markerTable.Contains(e.X, e.Y) Then
            markerTable.HandleMouseMove(e)
            Return
        End If

        If e.Button = System.Windows.Forms.MouseButtons.Left And bMouseDown Then

            If InBox(iX, iY, GraphBox) Then

                ' The graph box's left edge is subtracted first, so InverseX works on an offset
                ' inside the plot area.
                Dim fX As Double = InverseX(iX - GraphBox.Left, GraphBox)
                Dim myFreq As Double

                ' In zero span the readout frequency stays at FreqCenter wherever the pointer is.
                If ZeroSpan Then
                    myFreq = FreqCenter
                Else
                    myFreq = fX
                End If

                If ActiveNote >= 0 Then

                    ' The note moves by the change in frequency since the last move event, not to
                    ' the absolute pointer position. Both InverseX calls use the same raw pixel
                    ' basis, so the box offset cancels out in the difference.
                    Annotations(ActiveNote).Freq += InverseX(iX, GraphBox) - InverseX(DistX0, GraphBox)
                    ' Gives a factor of 1 when iMul is 1, otherwise iMul/10 (iMul = 20 gives 2).
                    ' Both pixel Y values are scaled by it before they are converted.
                    Dim iMC As Double = CDbl(IIf(iMul = 1, 1, iMul / 10))

                    Annotations(ActiveNote).Top += InverseY(CSng(iY * iMC), GraphBox) - InverseY(CSng(DistY0 * iMC), GraphBox)

                    ' The anchor is reset after each step, so the next move adds only its own
                    ' increment.
                    DistX0 = iX
                    DistY0 = iY

                    SetUpControl()

                ElseIf ActiveMarker >= 0 Then

                    Dim dDelta As Double
                    bIHaveChanged = True
                    ' Delta markers that refer to the dragged marker (ref is 1-based, hence
                    ' ActiveMarker + 1) shift by the same amount. dDelta is measured against the
                    ' dragged marker's old frequency, so this loop must run before that marker is
                    ' moved below. Otherwise the offset would be zero.
                    For i = 0 To 11
                        If (Markers(i).State And MarkerStates.DeltaRef) = MarkerStates.DeltaRef Then 'is it a delta marker?
                            If Markers(i).ref = ActiveMarker + 1 Then
                                dDelta = fX - Markers(ActiveMarker).Freq
                                SetMarker2Freq(Markers(i).Freq + dDelta, i)
                            End If
                        End If
                    Next
                    SetMarker2Freq(fX, ActiveMarker)
                    SetUpControl()
                    UpdateActiveMarkerValue()
                    UpdateMarkerTableValues()
                    SetupMarkerTable()
                    DrawData()
                    ' The label uses the marker's stored frequency after SetMarker2Freq, which can
                    ' differ from the raw pointer frequency.
                    Dim Amp As Single = CSng(Markers(ActiveMarker).Power * ampTransform.Scale)
                    myFreq = Markers(ActiveMarker).Freq

                    If ZeroSpan Then myFreq = FreqCenter
                    ' The second argument to ScaleFreq is picked by size: 9 for 1000 and up, 6
                    ' from 1 to below 1000, 3 below 1. For example, 2500 uses 9 and 0.5 uses 3.
                    If myFreq >= 1000 Then
                        coordText = Format(Amp, "#0.000") & sUnits & " @ " & ScaleFreq(myFreq, 9)
                    ElseIf myFreq >= 1 Then
                        coordText = Format(Amp, "#0.000") & sUnits & " @ " & ScaleFreq(myFreq, 6)
                    Else
                        coordText = Format(Amp, "#0.000") & sUnits & " @ " & ScaleFreq(myFreq, 3)
                    End If

                    ShowCoords(coordText, GraphBox, iX, iY)

                ElseIf ActiveLine > -1 And ActiveNode > -1 Then

                    ' The node's Y is taken in plot units and converted to the current amplitude
                    ' units before it is stored. Index 0 of the second dimension holds X and index
                    ' 1 holds Y.
                    Dim fY As Single = InverseY(iY - GraphBox.Top, GraphBox)
                    fY = modPlots.Convert2Units(fY, iUnits, -1, 50)

                    LimitLines(ActiveLine, 0, ActiveNode) = CSng(fX)
                    LimitLines(ActiveLine, 1, ActiveNode) = fY

                    ' When the first limit object's control is in "REL" mode, the readout gives
                    ' the frequency relative to the CenterFrequency setting divided by 1,000,000
                    ' rather than the absolute value.
                    If ixremexModel.GetLimitObject(0) IsNot Nothing AndAlso
                        ixremexModel.GetLimitObject(0).Control IsNot Nothing AndAlso
                        ixremexModel.GetLimitObject(0).Control.mode = "REL" Then

                        Dim rc As String = CStr(ixremexModel.GetSpectrumSetting("CenterFrequency").value / 1000000)

                        ShowCoords(Format(fY, "#0.000") & sUnits & " @ " & ScaleFreq(myFreq - rc, 3), GraphBox, iX, iY)
                    Else
                        ShowCoords(Format(fY, "#0.000") & sUnits & " @ " & ScaleFreq(myFreq, 3), GraphBox, iX, iY)
                    End If

                ElseIf iMouseMode = MouseModes.Zoom And bCanZoom Then

                    ' The clean bitmap is copied back first, so only the current zoom rectangle
                    ' shows and the one from the previous move is wiped.
                    RedrawBitmap()
                    ShowZoomLines(GraphBox, iX, iY)

                ElseIf iMouseMode = MouseModes.Position Then

                    Dim fY As Single = InverseY(iY - GraphBox.Top, GraphBox)

                    If ixremexModel.GetLimitObject(0) IsNot Nothing AndAlso
                        ixremexModel.GetLimitObject(0).Control IsNot Nothing AndAlso
                        ixremexModel.GetLimitObject(0).Control.mode = "REL" Then

                        Dim rc As String = CStr(ixremexModel.GetSpectrumSetting("CenterFrequency").value / 1000000)

                        ' In position mode the amplitude shown is scaled by iMul. Frequency
                        ' precision follows the same size rules as the marker label.
                        ShowCoords(Format(fY * iMul, "#0.000") & sUnits & " @ " & ScaleFreq(CDbl(myFreq - rc), 3), GraphBox, iX, iY)
                    ElseIf myFreq >= 1000 Then
                        ShowCoords(Format(fY * iMul, "#0.000") & sUnits & " @ " & ScaleFreq(myFreq, 9), GraphBox, iX, iY)
                    ElseIf myFreq >= 1 Then
                        ShowCoords(Format(fY * iMul, "#0.000") & sUnits & " @ " & ScaleFreq(myFreq, 6), GraphBox, iX, iY)
                    Else
                        ShowCoords(Format(fY * iMul, "#0.000") & sUnits & " @ " & ScaleFreq(myFreq, 3), GraphBox, iX, iY)
                    End If

                ElseIf iMouseMode = MouseModes.Distance Then

                    ShowDistance(GraphBox, iX, iY)

                End If
            End If
        Else
            ' Hover feedback: a hand cursor means a limit node or marker under the pointer can be
            ' picked up. PickupMarker is called with False here, unlike the True passed on
            ' MouseDown.
            If MouseOverNode(iX, iY) Then
                Me.Cursor = Cursors.Hand
            ElseIf PickupMarker(iX, iY, False) Then
                Me.Cursor = Cursors.Hand
            Else
                Me.Cursor = Cursors.Default

                ' Determine when mouse is over title and subtitle to prompt the user to
                ' edit those fields.

                Try ' In Case Graphics not instantiated, it will throw other errors, but
                    'I just want to avoid crashing the control.

                    Dim W As Single
                    Dim l As Single
                    Dim H As Single
                    Dim SubY0 As Single

                    ' show hand cursor over title
                    Using titleFont As New System.Drawing.Font("Arial", CSng(1.4 * GetFontScale()))
                        ' The title is centred, so its hit band runs from (width - W) / 2 to that
                        ' value plus W. For example, a 400-pixel control with a 100-pixel title
                        ' gives 150 to 250.
                        W = ctlGraphics.MeasureString(sTitle, titleFont).Width
                        l = (MyTarget.Width - W) / 2
                        H = ctlGraphics.MeasureString(sTitle, titleFont).Height
                    End Using
                    ' The subtitle's hit band starts just below the title, 2 pixels past its
                    ' measured height.
                    H = H + 2
                    SubY0 = H

                    If e.X >= l And e.X <= l + W Then
                        If e.Y >= 2 And e.Y <= H Then
                            ' Each branch redraws the titles with the current colours, and outside
                            ' preview mode it copies the bitmap back so the previous highlight
                            ' does not linger.
                            globalTitleColor = Color.CornflowerBlue
                            DrawTitles(globalTitleColor, globalSubTitleColor)

                            If iPreviewMode = 0 Then
                                RedrawBitmap() 'erase previous box
                            End If
                        Else
                            globalTitleColor = Me.cTextColor
                            DrawTitles(globalTitleColor, globalSubTitleColor)

                            If iPreviewMode = 0 Then
                                RedrawBitmap() 'erase previous box
                            End If
                        End If
                    Else
                        globalTitleColor = Me.cTextColor
                        DrawTitles(globalTitleColor, globalSubTitleColor)

                        If iPreviewMode = 0 Then
                            RedrawBitmap() 'erase previous box
                        End If
                    End If

                    Dim Fw As Single
                    Dim Fl As Single
                    Dim Fh As Single
                    Using subFont As New System.Drawing.Font("Arial", CSng(1.2 * GetFontScale()))
                        Fw = ctlGraphics.MeasureString(sSubtitle, subFont).Width
                        Fl = (MyTarget.Width - Fw) / 2
                        Fh = ctlGraphics.MeasureString(sSubtitle, subFont).Height
                    End Using
                    Fh = Fh + 4

                    If e.X >= Fl And e.X <= Fl + Fw Then
                        ' The subtitle's vertical band is shifted down by SubY0 and padded by 4
                        ' pixels, matching where the subtitle sits under the title.
                        If e.Y >= 2 + SubY0 And e.Y <= Fh + 2 + SubY0 Then
                            globalSubTitleColor = Color.CornflowerBlue
                            DrawTitles(globalTitleColor, globalSubTitleColor)

                            If iPreviewMode = 0 Then
                                RedrawBitmap() ' erase previous box
                            End If
                        Else
                            globalSubTitleColor = Me.cTextColor
                            DrawTitles(globalTitleColor, globalSubTitleColor)

                            If iPreviewMode = 0 Then
                                RedrawBitmap() ' erase previous box
                            End If
                        End If
                    Else
                        globalSubTitleColor = Me.cTextColor
                        DrawTitles(globalTitleColor, globalSubTitleColor)

                        If iPreviewMode = 0 Then
                            RedrawBitmap() ' erase previous box
                        End If
                    End If

                Catch ex As Exception

                End Try

            End If
        End If

    End Sub

    ''' <summary>
    ''' Copies the active marker's position into its table row. A delta marker's X is its distance
    ''' from its reference marker. In W, V or A its Y is a power ratio, and in other units it is a
    ''' scaled difference. For example, powers -10 and -20 give 10 × Scale, and 2 against 1 in W
    ''' gives 2.
    ''' </summary>
    Private Sub UpdateActiveMarkerValue()

        If ActiveMarker < 0 Then Exit Sub

        If (Markers(ActiveMarker).State And MarkerStates.DeltaRef) = MarkerStates.DeltaRef Then 'is it a delta marker?

            ' get reference point
            Dim ref As Integer = Markers(ActiveMarker).ref - 1

            ' A ref of 0 means no reference. It would give -1, so it falls back to marker 0 and
            ' the lookup stays in range.
            If ref < 0 Then ref = 0 ' handle error condition of no ref point

            Dim refFreq As Double = Markers(ref).Freq
            Dim refPower As Double = Markers(ref).Power

            markerTableModel(ActiveMarker).XValue = Markers(ActiveMarker).Freq - refFreq

            If (iUnits = AmplitudeUnits.W Or iUnits = AmplitudeUnits.V Or iUnits = AmplitudeUnits.A) Then
                markerTableModel(ActiveMarker).YValue = Markers(ActiveMarker).Power / refPower
            Else
                markerTableModel(ActiveMarker).YValue = (Markers(ActiveMarker).Power - refPower) * ampTransform.Scale
            End If
        Else
            markerTableModel(ActiveMarker).XValue = Markers(ActiveMarker).Freq
            markerTableModel(ActiveMarker).YValue = Markers(ActiveMarker).Power * ampTransform.Scale
        End If
    End Sub

    Private Function StrToMarkerFunctionType(ByVal func As String) As MarkerFunction
        Dim mf As MarkerFunction = IXREMEX.MarkerFunction.None

        If func = "OFF" Or func.Length = 0 Then mf = IXREMEX.MarkerFunction.None

        Return mf
    End Function

    ''' <summary>
    ''' Does the same work as UpdateActiveMarkerValue for all twelve markers (0 to 11) and also
    ''' fills in each row's marker function from the marker's function text.
    ''' </summary>
    Private Sub UpdateMarkerTableValues()

        Dim refFreq As Double
        Dim refPower As Double
        Dim refMarker As Integer

        For marker = 0 To 11
            If (Markers(marker).State And MarkerStates.DeltaRef) = MarkerStates.DeltaRef Then 'is it a delta marker?

                ' get reference point
                refMarker = Markers(marker).ref - 1
                If refMarker < 0 Then refMarker = 0 ' handle error condition of no ref point

                refFreq = Markers(refMarker).Freq
                refPower = Markers(refMarker).Power

                markerTableModel(marker).XValue = Markers(marker).Freq - refFreq

                If (iUnits = AmplitudeUnits.W Or iUnits = AmplitudeUnits.V Or iUnits = AmplitudeUnits.A) Then
                    markerTableModel(marker).YValue = Markers(marker).Power / refPower
                Else
                    markerTableModel(marker).YValue = (Markers(marker).Power - refPower) * ampTransform.Scale
                End If
            Else

                markerTableModel(marker).XValue = Markers(marker).Freq
                markerTableModel(marker).YValue = Markers(marker).Power * ampTransform.Scale
            End If

            markerTableModel(marker).MarkerFunction = StrToMarkerFunctionType(Markers(marker).Funct)

        Next
    End Sub

    ''' <summary>
    ''' Records the press state, then sends the click to the text entry, the mouse-mode toggle, the
    ''' marker table or the plot. The right button opens a context menu; the left button picks up
    ''' the first item under the pointer.
    ''' </summary>
    Private Sub Control_MouseDown(sender As Object, e As MouseEventArgs) _
        Handles Me.MouseDown

        bMouseDown = True
        ' dragInitiator is set before any early return, so MouseMove sees it and can clear it if
        ' the mode changes.
        If iMouseMode = MouseModes.DragOverlay Then dragInitiator = True

        ' If the marker entry box has focus, focus moves to a helper box and nothing else happens.
        ' That box's Leave handler hides the entry panel.
        If Me.ActiveControl Is txtMarkerEntry Then
            txtFocusShift.Visible = True
            txtFocusShift.Focus()
            Return
        End If

        ' check for middle mouse click, which is instruction to toggle the mouse function
        If e.Button = Windows.Forms.MouseButtons.Middle Then
            ' The middle button steps to the next mouse mode; stepping past DragOverlay wraps back
            ' to Position.
            iMouseMode += 1
            If iMouseMode > MouseModes.DragOverlay Then
                iMouseMode = IXREMEXView.MouseModes.Position
            End If
            Exit Sub
        End If

        ' first thing is check to see if the mouse click is in the marker table.  If so
        ' let the table control handle this event
        If markerTable.Contains(e.X, e.Y) Then
            markerTable.HandleMouseDown(e)
            Return
        End If

        Dim ContextLocation As New Point

        ' The press point is the anchor for note drags, distance lines and zoom rectangles. The
        ' active note and marker are cleared so a new press starts with nothing selected.
        DistX0 = e.X
        DistY0 = e.Y
        ActiveNote = -1
        ActiveMarker = -1

        If e.Button = System.Windows.Forms.MouseButtons.Right Then

            ContextLocation.X = e.X
            ContextLocation.Y = e.Y

            If PickupLimitLine() Then

                ' A small 7×7 square marks the limit node that was picked.
                Using p As New Pen(cLimitLines), g As System.Drawing.Graphics = Me.CreateGraphics
                    g.DrawRectangle(p, e.X - 3, e.Y - 3, 7, 7)
                End Using

                ' Entries that work towards the right are disabled on the last node, and those
                ' towards the left on the first node, so they never point past either end of the
                ' line.
                menuAddNode.Enabled = ActiveNode < LimitNodeCount(ActiveLine) - 1
                menuHorzRight.Enabled = ActiveNode < LimitNodeCount(ActiveLine) - 1
                menuHorzLeft.Enabled = ActiveNode > 0
                menuVertRight.Enabled = ActiveNode < LimitNodeCount(ActiveLine) - 1
                menuVertLeft.Enabled = ActiveNode > 0

                PopupLineMenu.Show(Me, ContextLocation)
            Else
                ' A note under the pointer becomes the selected note, so the edit, delete and hide
                ' entries below can act on it.
                PickupNote()
                SelectedNote = ActiveNote
                If SelectedNote > -1 Then SetUpControl()

                ' Set all item checks
                menuViewMarkerTable.Enabled = bAllowMarkers
                menuMarkerPreset.Enabled = bAllowMarkers
                menuViewMarkerTable.Checked = bShowMarkerTable
                menuCompressMarkerTable.Enabled = bShowMarkerTable
                menuCompressMarkerTable.Checked = bCompressMarkerTable
                menuMarkerSnap2.Checked = bSnaptoPoint
                menuMarkersNumbers.Checked = bShowMarkerNumbers
                menuMarkersRefMarker1.Checked = bMarker1asReference
                menuMarkersInConcert.Checked = bMarkerConcert
                menuMarkersInConcert.Enabled = bMarker1asReference
                menuMarkersResetPositions.Enabled = bMarker1asReference

                menuMarkerLine.Checked = iMarkerType = modPlots.MarkerTypes.Line
                menuMarkerInverted.Checked = iMarkerType = modPlots.MarkerTypes.InvertedTriangle

                menuViewLimitLines.Enabled = bAllowLimitLines
                menuViewLimitLinesUpper.Checked = bShowLimitLines(0)
                menuViewLimitLinesLower.Checked = bShowLimitLines(1)

                ' Adding a note is allowed only while NoteCount is below the size of the
                ' Annotations array.
                MenuNoteAdd.Enabled = NoteCount < Annotations.Length
                MenuNoteEdit.Enabled = ActiveNote > -1
                MenuNoteDelete.Enabled = ActiveNote > -1
                MenuNoteHide.Enabled = ActiveNote > -1
                MenuNoteShowAll.Enabled = NoteCount > 0

                MenuMouseFunctions.Enabled = True
                menuMouseDistance.Checked = iMouseMode = MouseModes.Distance
                menuMousePosition.Checked = iMouseMode = MouseModes.Position
                menuMouseZoom.Checked = iMouseMode = MouseModes.Zoom
                menuMouseDragOverlay.Checked = iMouseMode = MouseModes.DragOverlay

                menuTextLargest.Checked = iFontSize = 14
                menuTextLarger.Checked = iFontSize = 10
                menuTextMedium.Checked = iFontSize = 9
                menuTextSmaller.Checked = iFontSize = 8
                menuTextSmallest.Checked = iFontSize = 7

                PopupGraphMenu.Show(Me, ContextLocation)

            End If

        ElseIf e.Button = System.Windows.Forms.MouseButtons.Left Then

            Me.Cursor = Cursors.Cross

            ' The pickup order sets priority when items overlap: note, then marker, then limit
            ' line, then marker table. A drag of CurrentFile starts only if none of them claims
            ' the click and the mode is DragOverlay.
            If Not PickupNote() Then
                If Not PickupMarker(DistX0, DistY0, True) Then
                    If Not PickupLimitLine() Then
                        If Not PickMarkerTable() Then
                            If iMouseMode = MouseModes.DragOverlay Then Me.DoDragDrop(CurrentFile, DragDropEffects.Copy)
                        End If
                    End If
                End If
            End If
            SetUpControl()
            ' When nothing was picked, the move handler runs at once, so position, distance or
            ' zoom feedback appears at the click point without waiting for motion.
            If ActiveLine = -1 And ActiveMarker = -1 And ActiveNote = -1 Then
                Me.Control_MouseMove(sender, e)

            End If
        End If

    End Sub

    ''' <summary>
    ''' Ends the press. A finished zoom drag sets the new axis range; otherwise the selection is
    ''' committed or the temporary overlay is erased.
    ''' </summary>
    Private Sub Control_MouseUp(sender As Object, e As MouseEventArgs) _
    Handles Me.MouseUp

        Dim x1 As Integer
        Dim x2 As Integer
        Dim y1 As Integer
        Dim y2 As Integer
        Dim t As Single

        bMouseDown = False

        ' the mouse up event could have been caused by the marker table's selection lasso.
        ' If this picked up markers, then send the MouseUp event to the table.

        If markerTable.Contains(e.X, e.Y) Then
            markerTable.HandleMouseUp(e)
            ' A right-click on an editable marker row offers that marker's mode.
            If e.Button = MouseButtons.Right AndAlso markerTable.ActiveMarker >= 0 AndAlso markerTable.ActiveMarker <= 11 AndAlso markerTable.GetRowState(markerTable.ActiveMarker) Then
                editMarkerNum = markerTable.ActiveMarker + 1
                markerModeMenu.Show(Me, e.Location)
            End If
        End If

        dragInitiator = False
        Me.Cursor = Cursors.Default
        If bCanZoom And e.Button = System.Windows.Forms.MouseButtons.Left _
            And iMouseMode = MouseModes.Zoom And ActiveLine = -1 And ActiveMarker = -1 Then

            ' Check to see if zoom is disabled by flag, for now we want
            ' to prevent zooming on real spectrum data.
            x1 = DistX0 : x2 = e.X
            y1 = DistY0 : y2 = e.Y

            ' A resize that ended in this release consumes it without zooming.
            If IsResizing = True Then
                IsResizing = False : Exit Sub
            End If
            ' just in case we swapped X's on the selection rectangle when
            ' creating it, make sure to swap back!!
            If x2 < x1 Then
                modPlots.Swap(x1, x2)
            End If

            ' likewise with the Y's!
            If y2 > y1 Then
                modPlots.Swap(y1, y2)
            End If

            ' Both sides must be more than 20 pixels, so a plain click or a thin drag does not
            ' zoom.
            If Math.Abs(x2 - x1) > 20 And Math.Abs(y2 - y1) > 20 Then

                t = CSng(InverseX(x1 - GraphBox.Left, GraphBox))
                MaxX = InverseX(x2 - GraphBox.Left, GraphBox)
                MinX = t

                t = InverseY(y1 - GraphBox.Top, GraphBox)
                MaxY = InverseY(y2 - GraphBox.Top, GraphBox)
                MinY = t

                ' The new range is sorted, clamped and widened to a minimum size before auto-scale
                ' is turned off and the view is rebuilt.
                ValidateScaling()

                mAutoScale = False

            End If

            SetUpControl()

        ElseIf ActiveNote > -1 Then
            SetUpControl()
            ActiveNote = -1

        ElseIf ActiveNode > -1 Or ActiveLine > -1 Then
            SetUpControl()

        Else
            RedrawBitmap() 'erase previous box

        End If
    End Sub

    ''' <summary>
    ''' The entry panel lines up with table column 4 plus 25 pixels, on the active marker's row.
    ''' Delta entries use the same left edge.
    ''' </summary>
    Private Sub PositionInputBox()

        MFreqLeft = markerTable.GetColumnOffset(4) + 25
        MFreqTop = markerTable.GetRowTop(ActiveMarker)

        MDeltaLeft = MFreqLeft

    End Sub

    ''' <summary>
    ''' A double click inside the marker table sets the entry position and delta flag before the
    ''' table handles it, because the RowEdit handler below reads them. Anywhere else, the double
    ''' click edits an annotation.
    ''' </summary>
    Private Sub Control_DoubleClick(sender As Object, e As MouseEventArgs) _
    Handles Me.DoubleClick

        ' if double click is in the marker table then display the input form according to
        '	position and marker type (delta or absolute)
        If markerTable.Contains(e.X, e.Y) Then
            PositionInputBox()
            If markerTableModel(ActiveMarker).MarkerMode = MarkerMode.Delta Then
                bDeltaActive = True
            Else
                bDeltaActive = False
            End If

            markerTable.HandleDoubleClick(e)
            Return
        End If

        EditAnnotation()
    End Sub

    ''' <summary>
    ''' A double-clicked table row opens the typed entry over the active marker's X value.
    ''' </summary>
    Private Sub MarkerTable_RowEdit(sender As Object, e As EventArgs) Handles markerTable.RowEdit
        ' The entry box opens empty so the typed value replaces the marker's position instead of
        ' adding to it.
        PanelEntry.Location = New Point(If(bDeltaActive, MDeltaLeft, MFreqLeft), MFreqTop)
        txtMarkerEntry.Text = ""
        PanelEntry.Visible = True
        txtMarkerEntry.Focus()
    End Sub

    ''' <summary>
    ''' Enter moves the active marker to the typed position, in the units lblUnits shows; for a
    ''' delta marker the entry is its distance from its reference. Fixed markers stay where they
    ''' are, as for keys and the wheel. Escape closes the entry.
    ''' </summary>
    Private Sub txtMarkerEntry_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtMarkerEntry.KeyPress
        ' Only Enter with a marker selected and numeric text is acted on. Non-numeric text leaves
        ' the panel open.
        If e.KeyChar = vbCr AndAlso ActiveMarker > -1 AndAlso IsNumeric(txtMarkerEntry.Text) Then
            e.Handled = True
            If (Markers(ActiveMarker).State And MarkerState.Fixed) <> MarkerState.Fixed Then
                Dim Value As Double = CDbl(txtMarkerEntry.Text)
                markerEntryKeypress = True
                ' For a delta marker that has a reference, the typed distance is converted to the
                ' default frequency scale and added to the reference's frequency. For example, a
                ' reference at 100 and an entry of 5 give 105 in that scale. markerEntryKeypress
                ' stays True only for absolute entries.
                If bDeltaActive AndAlso Markers(ActiveMarker).ref > 0 Then
                    Value = ConvertBackToDefaultFreqScale(Value, lblUnits.Text, ZeroSpan, NewFrequencyPrecision.Hz) + Markers(Markers(ActiveMarker).ref - 1).Freq
                    markerEntryKeypress = False
                End If
                SetMarker2Freq(Value, ActiveMarker)
                UpdateActiveMarkerValue()
                ' The table is told its data changed so the moved marker's row redraws at once.
                markerTable.NotifyDataSourceChanged()
            End If
            PanelEntry.Visible = False
            SetUpControl()
        ElseIf e.KeyChar = Chr(27) Then
            PanelEntry.Visible = False
        End If
    End Sub

    Private Sub txtMarkerEntry_Leave(sender As Object, e As EventArgs) Handles txtMarkerEntry.Leave
        PanelEntry.Visible = False
    End Sub

    ''' <summary>
    ''' Corrects MinX/MaxX and MinY/MaxY in place: it swaps reversed bounds, clamps them to the Def
    ''' limits and widens a range that has collapsed.
    ''' </summary>
    Private Sub ValidateScaling()

        Dim r As Single

        If MinX > MaxX Then
            r = CSng(MinX)
            MinX = MaxX
            MaxX = r
        End If
        If MinX < DefMinX Then MinX = DefMinX
        If MaxX > DefMaxX Then MaxX = DefMaxX
        ' An X range narrower than 0.0001 is widened to exactly that width around its centre. For
        ' example, 100 to 100 becomes 99.99995 to 100.00005.
        If Math.Abs(MinX - MaxX) < 0.0001 Then
            r = CSng(((MaxX + MinX) / 2) - 0.00005)
            MaxX = ((MaxX + MinX) / 2) + 0.00005
            MinX = r
        End If
        If MinY > MaxY Then
            r = CSng(MinY)
            MinY = MaxY
            MaxY = r
        End If
        If MinY < DefMinY Then MinY = DefMinY
        If MaxY > DefMaxY Then MaxY = DefMaxY
        ' The smallest Y range is 0.5/(iMul × 10), widened around its centre. For example, iMul =
        ' 1 gives 0.05, so a collapsed range at -20 becomes -20.025 to -19.975.
        If Math.Abs(MaxY - MinY) < (0.5 / (iMul * 10)) Then
            r = CSng(((MaxY + MinY) / 2) - (0.25 / (iMul * 10)))
            MaxY = ((MaxY + MinY) / 2) + 0.25 / (iMul * 10)
            MinY = r
        End If

    End Sub

#Region "Drawing Support Fuctions"

    ''' <summary>
    ''' Draws a coordinate label next to the pointer on a fresh copy of the bitmap, which also
    ''' removes any previous label or overlay.
    ''' </summary>
    Private Sub ShowCoords(ByVal Coords As String, ByVal TheBox As modPlots.MyBox, ByVal X As Integer, ByVal Y As Integer)

        Dim w As Integer
        Dim h As Integer
        Dim l As Integer
        Dim t As Integer
        Dim fontS As Single = GetFontScale()
        Dim TheFont As New System.Drawing.Font("Arial", fontS)
        Dim TheColor As New System.Drawing.SolidBrush(cTextColor)
        Dim theBG As New System.Drawing.SolidBrush(cBackground)
        Dim g As System.Drawing.Graphics = Me.CreateGraphics

        w = CInt(g.MeasureString(Coords, TheFont).Width)
        h = CInt(g.MeasureString(Coords, TheFont).Height)

        ' The label sits 4 pixels right of and above the pointer. Near the top of the box it flips
        ' below, and near the right edge it moves left so it stays inside the plot.
        l = X + 4
        t = (Y - h - 4)

        If l + w > TheBox.Left + TheBox.Width Then l = TheBox.Left + TheBox.Width - (w + 8)
        If t < TheBox.Top Then t = t + 2 * h

        g.DrawImage(ctlBitmap, 0, 0)
        g.FillRectangle(theBG, l, t, w, h)

        g.DrawString(Coords, TheFont, TheColor, l, t)

        TheFont.Dispose()
        TheColor.Dispose()
        theBG.Dispose()
        g.Dispose()

    End Sub

    ''' <summary>
    ''' A mostly horizontal drag measures frequency and a mostly vertical drag measures amplitude,
    ''' depending on which pixel change is larger. Guide lines are drawn along the measured axis.
    ''' </summary>
    Private Sub ShowDistance(ByVal TheBox As modPlots.MyBox, ByVal X As Integer, ByVal Y As Integer)

        Dim TheColor As Pen = New Pen(System.Drawing.Color.Red)
        Dim Coords As String

        If Math.Abs(X - DistX0) > Math.Abs(Y - DistY0) Then
            If ZeroSpan Then
                Coords = "[Zero Span]"
            Else
                ' The pixel difference times the axis span, divided by the box width below, gives
                ' the frequency distance. For example, a 50-pixel drag across a 500-pixel box with
                ' a 10-unit span gives 1.
                Dim FreqDiff As Double = Math.Abs((DistX0 - X) * (MaxX - MinX))
                Dim spanstr As String = "#0.000 MHz"

                If spanValue > -1 Then
                    ' A span and distance both under 100 are shown scaled by 1000 with the KHz
                    ' format.
                    If spanValue < 100 And FreqDiff < 100 Then
                        FreqDiff = FreqDiff * 1000
                        spanstr = "#0.000 KHz"
                    ElseIf spanValue < 10 And FreqDiff < 100 Then
                        spanstr = "#0.00000 MHz"
                    ElseIf spanValue < 100 And FreqDiff < 1000 Then
                        spanstr = "#0.0000 MHz"
                    ElseIf spanValue < 100 And FreqDiff < 10000 Then
                        spanstr = "#0.000 MHz"
                    End If
                End If

                Coords = Format(FreqDiff / TheBox.Width, spanstr)
            End If
        Else
            ' The amplitude distance is the pixel difference times the Y span divided by the box
            ' height, always formatted in dB.
            Coords = Format(Math.Abs((DistY0 - Y) * (MaxY - MinY) / TheBox.Height), "#0.000 dB")

        End If

        ' The label is drawn first because ShowCoords copies the bitmap back. Lines drawn before
        ' it would be erased.
        ShowCoords(Coords, TheBox, X, Y)

        Using g As System.Drawing.Graphics = Me.CreateGraphics
            If Math.Abs(X - DistX0) > Math.Abs(Y - DistY0) Then
                g.DrawLine(TheColor, DistX0, TheBox.Top, DistX0, TheBox.Top + TheBox.Height)
                g.DrawLine(TheColor, X, TheBox.Top, X, TheBox.Top + TheBox.Height)
                g.DrawLine(TheColor, DistX0, DistY0, X, DistY0)
            Else
                g.DrawLine(TheColor, TheBox.Left, DistY0, TheBox.Left + TheBox.Width, DistY0)
                g.DrawLine(TheColor, TheBox.Left, Y, TheBox.Left + TheBox.Width, Y)
                g.DrawLine(TheColor, DistX0, DistY0, DistX0, Y)
            End If
        End Using

        TheColor.Dispose()

    End Sub

    ''' <summary>
    ''' Draws the dashed zoom rectangle from the press anchor to the pointer. The corners are sorted
    ''' so the width and height are never negative whichever way the drag goes.
    ''' </summary>
    Private Sub ShowZoomLines(ByVal TheBox As modPlots.MyBox, ByVal X As Integer, ByVal Y As Integer)

        Dim x1 As Integer
        Dim x2 As Integer
        Dim y1 As Integer
        Dim y2 As Integer
        Dim TheColor As New Pen(Color.AntiqueWhite)

        x1 = DistX0 : x2 = X
        y1 = DistY0 : y2 = Y

        If bCanZoom Then
            ' just in case we swapped X's on the selection rectangle when
            ' creating it, make sure to swap back!!

            If x1 > x2 Then
                modPlots.Swap(x1, x2)
            End If

            ' likewise with the Y's!
            If y1 > y2 Then
                modPlots.Swap(y1, y2)
            End If

            TheColor.DashStyle = Drawing2D.DashStyle.DashDotDot
            Using g As System.Drawing.Graphics = Me.CreateGraphics
                g.DrawRectangle(TheColor, x1, y1, x2 - x1, y2 - y1)
            End Using

            TheColor.Dispose()

        End If

    End Sub

    ''' <summary>
    ''' Copies the cached plot image onto the control, which erases any label, line or rectangle
    ''' drawn directly on screen.
    ''' </summary>
    Private Sub RedrawBitmap()
        Using g As System.Drawing.Graphics = Me.CreateGraphics
            g.DrawImage(ctlBitmap, 0, 0)
        End Using
    End Sub

#End Region

    Private Sub menuDisplayOptions_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles menuDisplayOptions.Click
        ShowEditDialog()
    End Sub

    ''' <summary>
    ''' Maps a units index to the instrument setting text, the marker table's unit label and the
    ''' amplitude transform. The indexes are not in enum order: 0 is dBm, 1 dBV, 2 dBmV, 3 dBuV, 4
    ''' V, 5 W, 6 dBW, 7 A and 8 dBA. An unmatched index keeps sText at "DBM" and leaves the table
    ''' and transform unchanged.
    ''' </summary>
    Private Sub ApplyAmplitudeUnitsChange(ByVal iFromUnit As Integer, ByVal iToUnit As Integer)
        Dim sText As String = "DBM"

        Select Case iToUnit
            Case 0
                sText = "DBM"
                markerTable.AmplitudeUnits = "dBm"
                ampTransform.Units = AmplitudeUnits.dBm
            Case 3
                sText = "DBUV"
                markerTable.AmplitudeUnits = "dBuV"
                ampTransform.Units = AmplitudeUnits.dBuV
            Case 2
                sText = "DBMV"
                markerTable.AmplitudeUnits = "dBmV"
                ampTransform.Units = AmplitudeUnits.dBmV
            Case 1
                sText = "DBV"
                markerTable.AmplitudeUnits = "dBV"
                ampTransform.Units = AmplitudeUnits.dBV
            Case 8
                sText = "DBA"
                markerTable.AmplitudeUnits = "dBA"
                ampTransform.Units = AmplitudeUnits.dBA
            Case 6
                sText = "DBW"
                markerTable.AmplitudeUnits = "dBW"
                ampTransform.Units = AmplitudeUnits.dBW
            Case 5
                sText = "W"
                markerTable.AmplitudeUnits = "W"
                ampTransform.Units = AmplitudeUnits.W
            Case 7
                sText = "A"
                markerTable.AmplitudeUnits = "A"
                ampTransform.Units = AmplitudeUnits.A
            Case 4
                sText = "V"
                markerTable.AmplitudeUnits = "V"
                ampTransform.Units = AmplitudeUnits.V
        End Select

        ixremexModel.SetSpectrumSettingValue("MeasurementUnits", sText)

        ' The selector arrays are rebuilt from the current MyX/MyY fields after the units change.
        TraceXSelector = {MyX, MyX1, MyX2, MyX3, MyX4, MyX5}
        TraceYSelector = {MyY, MyY1, MyY2, MyY3, MyY4, MyY5}

    End Sub

End Class
