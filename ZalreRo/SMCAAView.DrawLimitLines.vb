' Handles mouse hits on the marker table and draws the two limit lines of a graph box on the
' SMCAAView control. PickMarkerTable maps the mouse point (DistX0, DistY0) to a row of the table
' at the foot of MyTarget and toggles that row's main or delta marker. While doing so it keeps
' delta markers tied to marker 0 and keeps marker positions inside the sweep. DrawLimitLines
' passes control to drawLimitLinesDietPepsi when AppVersion is 5 or more. Both routines first keep
' the dragged node's x in order with its neighbours, then draw every shown line through ScaleX,
' LimitScale and ScaleY, clipped to the graph box. The properties read and write the limit data of
' the GraphBoxes entry for MyData.ActiveChannel.
Imports System.Drawing.Drawing2D
Imports System.Windows.Forms
Imports Raptor
Imports ZalreRo.modPlots

Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' When left as Color.Empty, the upper line keeps the cLimitLines colour that the pen and brush
    ''' start with.
    ''' </summary>
    Dim UpperLimitLineColor As Drawing.Color
    ''' <summary>
    ''' When Empty, the lower line keeps whatever colour the upper line was drawn in, because the
    ''' pen is only recoloured when this holds a real colour.
    ''' </summary>
    Dim LowerLimitLineColor As Drawing.Color

    ''' <summary>
    ''' Hit-tests the mouse point against the marker table and sets MyData.ActiveMarker and
    ''' MyData.bDeltaActive from it. It returns True only when the point resolved to a row. If the
    ''' point is on a row's checkbox, that main or delta marker is toggled and its position is
    ''' repaired.
    ''' </summary>
    Private Function PickMarkerTable(ByRef gBox As GraphBox) As Boolean

        Dim i As Integer
        Dim j As Integer
        Dim iRow As Short
        Dim bUpper As Boolean
        Dim bDelta As Boolean
        Dim tFont As System.Drawing.Font
        Dim tWidth As Int32
        Dim fontScale As Single

        iRow = -1
        ' The table font follows GetFontScale, so the row height measured below tracks the same
        ' scale the table is drawn with.
        fontScale = GetFontScale()
        tFont = New Font("Arial", fontScale)
        tWidth = ctlGraphics.MeasureString("H", tFont).Width

        ' Below MarkerAppVersionCutoff the table is only active with a single graph box; from the
        ' cutoff on, bShowMarkerTable alone decides. In both cases a hidden table clears the
        ' active marker and the delta flag before returning False.
        If AppVersion < MarkerAppVersionCutoff Then
            If Not (bShowMarkerTable And BoxCount = 1) Then
                tFont.Dispose()
                MyData.ActiveMarker = -1
                MyData.bDeltaActive = False
                PickMarkerTable = False
                Exit Function
            End If
        Else
            If Not bShowMarkerTable Then
                tFont.Dispose()
                MyData.ActiveMarker = -1
                MyData.bDeltaActive = False
                PickMarkerTable = False
                Exit Function
            End If
        End If

        ' Row height is the text height plus 6 pixels of padding. For example, a 14 pixel text
        ' height gives 20 pixel rows.
        i = ctlGraphics.MeasureString("Hy", tFont).Height + 6
        bUpper = False
        bDelta = False
        iMarkerRows = 0
        ' Finds the highest marker index that has its main or delta state on. iMarkerRows becomes
        ' that index plus one, so rows stay in place even when lower markers are off.
        For j = 0 To MarkerUbound
            If AppVersion < MarkerAppVersionCutoff Then
                bUpper = (MyData.Markers(j).State And MKR_FLAG_ON_OFF) > 0
            Else
                bUpper = MyData.MarkerList(MyData.ActiveChannel).State(j).IsOn
                bDelta = MyData.MarkerList(MyData.ActiveChannel).DeltaState(j).IsOn
            End If
            If bUpper Or bDelta Then iMarkerRows = j + 1
        Next j
        ' One extra row is added before the cap of 8 rows. For example, markers on at 0 and 2 give
        ' 3, then 4 rows.
        iMarkerRows += 1
        If iMarkerRows > 8 Then iMarkerRows = 8
        ' j now holds the top pixel of the table, measured up from the bottom of MyTarget with a 5
        ' pixel margin. For example, height 400, 4 rows of 20 gives 400 - 80 - 5 = 315.
        j = MyTarget.Height - (iMarkerRows * i) - 5

        ' Only points below the table top and between x = 6 and Width - 12 count as hits.
        ' Continuing the example, DistY0 = 350 gives (350 - 315) \ 20 = row 1.
        If DistY0 > j And DistX0 > 6 And DistX0 < (Me.Width - 12) Then
            iRow = CShort((DistY0 - j) \ i)
            ' The screen row is translated through VisibleMarkerRows into a marker index. Rows
            ' outside 0..MarkerUbound give -1.
            If iRow >= 0 And iRow <= MarkerUbound Then
                iRow = CShort(VisibleMarkerRows(iRow))
            Else
                iRow = -1
            End If

            If (gBox.GraphType = DrawModes.Smith And 0) Then
                ' Show 3 marker entries
                MyData.ActiveMarker = iRow
                MyData.bDeltaActive = False
                If iRow > -1 Then
                    If InBox(DistX0, DistY0, MyData.Markers(iRow).ChkBox) Then
                        If AppVersion < MarkerAppVersionCutoff Then
                            MyData.Markers(iRow).State = MyData.Markers(iRow).State Xor MKR_FLAG_ON_OFF
                        Else
                            MyData.MarkerList(MyData.ActiveChannel).State(j).IsOn = Not MyData.MarkerList(MyData.ActiveChannel).State(j).IsOn
                        End If
                    End If
                End If
            Else
                ' A click in the right 40 percent of the control selects the delta column. For
                ' example, with Width 500, any DistX0 above 300 does. A checkbox hit below can
                ' override this.
                MyData.ActiveMarker = iRow
                MyData.bDeltaActive = DistX0 > (0.6 * Me.Width)
                If iRow > -1 Then
                    ' The checkbox hit rectangles come from MyData.Markers and MyData.DeltaMarkers
                    ' on both AppVersion paths.
                    If InBox(DistX0, DistY0, MyData.Markers(iRow).ChkBox) Then
                        If AppVersion < MarkerAppVersionCutoff Then
                            MyData.Markers(iRow).State = MyData.Markers(iRow).State Xor MKR_FLAG_ON_OFF
                        Else
                            ' Toggles the main marker. bDelta records the delta state before the
                            ' toggle. If the main marker is now on, its delta is switched off, so
                            ' a row never has both on.
                            MyData.MarkerList(MyData.ActiveChannel).State(iRow).IsOn = Not MyData.MarkerList(MyData.ActiveChannel).State(iRow).IsOn
                            bDelta = MyData.MarkerList(MyData.ActiveChannel).DeltaState(iRow).IsOn
                            If MyData.MarkerList(MyData.ActiveChannel).State(iRow).IsOn Then MyData.MarkerList(MyData.ActiveChannel).DeltaState(iRow).IsOn = Not MyData.MarkerList(MyData.ActiveChannel).State(iRow).IsOn
                            ' Turning marker 0 off turns every delta marker in rows
                            ' 1..MarkerUbound back into a main marker. This keeps the rule that a
                            ' delta marker needs marker 0 on.
                            If iRow = 0 Then
                                If Not MyData.MarkerList(MyData.ActiveChannel).State(iRow).IsOn Then
                                    For j = 1 To MarkerUbound
                                        If MyData.MarkerList(MyData.ActiveChannel).DeltaState(j).IsOn Then
                                            MyData.MarkerList(MyData.ActiveChannel).DeltaState(j).IsOn = False
                                            MyData.MarkerList(MyData.ActiveChannel).State(j).IsOn = True
                                        End If
                                    Next j
                                End If
                            End If
                            ' A marker switched on in place of a delta marker takes over the
                            ' delta's position. bDeltaActive is cleared for that case.
                            If MyData.MarkerList(MyData.ActiveChannel).State(iRow).IsOn Then
                                If bDelta Then
                                    MyData.bDeltaActive = False
                                    MyData.MarkerList(MyData.ActiveChannel).Markers(iRow).Freq = MyData.MarkerList(MyData.ActiveChannel).DeltaMarkers(iRow).Freq
                                End If
                            End If
                            ' Distance graphs keep marker positions in the Distance array; all
                            ' other graphs use the Freq array. The value is still stored in the
                            ' Freq field.
                            If Not gBox.GraphType = DrawModes.DistRL And Not gBox.GraphType = DrawModes.DistSWR Then
                                ' A position outside the sweep moves to the middle sample. For
                                ' example, 201 samples give CInt(100.5) = 100, because CInt rounds
                                ' halves to even.
                                If MyData.MarkerList(MyData.ActiveChannel).Markers(iRow).Freq < MyData.Freq(0) Or MyData.MarkerList(MyData.ActiveChannel).Markers(iRow).Freq > MyData.Freq(MyData.Freq.Length - 1) Then MyData.MarkerList(MyData.ActiveChannel).Markers(iRow).Freq = MyData.Freq(CInt(MyData.Freq.Length / 2))
                            Else
                                If MyData.MarkerList(MyData.ActiveChannel).Markers(iRow).Freq < MyData.Distance(0) Or MyData.MarkerList(MyData.ActiveChannel).Markers(iRow).Freq > MyData.Distance(MyData.Distance.Length - 1) Then MyData.MarkerList(MyData.ActiveChannel).Markers(iRow).Freq = MyData.Distance(CInt(MyData.Distance.Length / 2))
                            End If
                        End If
                        ' A main-checkbox click always leaves the main marker active, whatever the
                        ' 0.6 rule chose.
                        MyData.bDeltaActive = False
                    End If
                    ' Toggles the delta marker of the row. A delta marker that comes on switches
                    ' its row's main marker off, and forces marker 0 on as its reference.
                    If InBox(DistX0, DistY0, MyData.DeltaMarkers(iRow).ChkBox) Then
                        If AppVersion < MarkerAppVersionCutoff Then
                            MyData.DeltaMarkers(iRow).State = MyData.DeltaMarkers(iRow).State Xor MKR_FLAG_ON_OFF
                        Else
                            MyData.MarkerList(MyData.ActiveChannel).DeltaState(iRow).IsOn = Not MyData.MarkerList(MyData.ActiveChannel).DeltaState(iRow).IsOn
                            If MyData.MarkerList(MyData.ActiveChannel).DeltaState(iRow).IsOn Then
                                MyData.MarkerList(MyData.ActiveChannel).State(iRow).IsOn = Not MyData.MarkerList(MyData.ActiveChannel).DeltaState(iRow).IsOn
                            End If
                            If MyData.MarkerList(MyData.ActiveChannel).DeltaState(iRow).IsOn Then
                                If Not MyData.MarkerList(MyData.ActiveChannel).State(0).IsOn Then
                                    MyData.MarkerList(MyData.ActiveChannel).State(0).IsOn = True
                                End If
                                ' A new delta marker starts at its row's main marker position. On
                                ' a Smith graph the delta becomes active right away and
                                ' SetMarker2Freq moves it there.
                                MyData.MarkerList(MyData.ActiveChannel).DeltaMarkers(iRow).Freq = MyData.MarkerList(MyData.ActiveChannel).Markers(iRow).Freq
                                If gBox.GraphType = DrawModes.Smith Then
                                    MyData.bDeltaActive = True
                                    SetMarker2Freq(MyData.MarkerList(MyData.ActiveChannel).DeltaMarkers(iRow).Freq, iRow, -1, 0)
                                End If
                            End If
                            ' If the delta position lies outside the sweep, it falls back to the
                            ' main marker's position. If that position is also outside, it moves
                            ' to the middle sample.
                            If Not gBox.GraphType = DrawModes.DistRL And Not gBox.GraphType = DrawModes.DistSWR Then
                                If MyData.MarkerList(MyData.ActiveChannel).DeltaMarkers(iRow).Freq < MyData.Freq(0) Or MyData.MarkerList(MyData.ActiveChannel).DeltaMarkers(iRow).Freq > MyData.Freq(MyData.Freq.Length - 1) Then
                                    If MyData.MarkerList(MyData.ActiveChannel).Markers(iRow).Freq < MyData.Freq(0) Or MyData.MarkerList(MyData.ActiveChannel).Markers(iRow).Freq > MyData.Freq(MyData.Freq.Length - 1) Then
                                        MyData.MarkerList(MyData.ActiveChannel).DeltaMarkers(iRow).Freq = MyData.Freq(CInt(MyData.Freq.Length / 2))
                                    Else
                                        MyData.MarkerList(MyData.ActiveChannel).DeltaMarkers(iRow).Freq = MyData.MarkerList(MyData.ActiveChannel).Markers(iRow).Freq
                                    End If
                                End If
                            Else
                                If MyData.MarkerList(MyData.ActiveChannel).DeltaMarkers(iRow).Freq < MyData.Distance(0) Or MyData.MarkerList(MyData.ActiveChannel).DeltaMarkers(iRow).Freq > MyData.Distance(MyData.Distance.Length - 1) Then
                                    If MyData.MarkerList(MyData.ActiveChannel).Markers(iRow).Freq < MyData.Distance(0) Or MyData.MarkerList(MyData.ActiveChannel).Markers(iRow).Freq > MyData.Distance(MyData.Distance.Length - 1) Then
                                        MyData.MarkerList(MyData.ActiveChannel).DeltaMarkers(iRow).Freq = MyData.Distance(CInt(MyData.Distance.Length / 2))
                                    Else
                                        MyData.MarkerList(MyData.ActiveChannel).DeltaMarkers(iRow).Freq = MyData.MarkerList(MyData.ActiveChannel).Markers(iRow).Freq
                                    End If
                                End If
                            End If
                        End If
                        ' A delta-checkbox click always leaves the delta marker active.
                        MyData.bDeltaActive = True
                    End If
                    ' For the flag-based path only, the delta marker's flag word is masked with
                    ' &HFFFE when bUpper holds, clearing its lowest bit.
                    If AppVersion < MarkerAppVersionCutoff Then
                        bUpper = (MyData.Markers(iRow).State And MKR_FLAG_ON_OFF) = 0
                    Else
                        bUpper = MyData.MarkerList(MyData.ActiveChannel).State(iRow).IsOn
                    End If
                    If bUpper Then
                        If AppVersion < MarkerAppVersionCutoff Then
                            MyData.DeltaMarkers(iRow).State = MyData.DeltaMarkers(iRow).State And &HFFFE
                        End If
                    End If
                End If
            End If
        End If

        ' True means a valid marker row was hit. ActiveMarker has already been set to the same
        ' row, or to -1.
        PickMarkerTable = (iRow > -1)
        tFont.Dispose()

    End Function

    Private Function PickupSmithMarker(ByRef gBox As GraphBox) As Boolean

        Return Nothing

    End Function
    Private Sub DrawLimitLines(ByRef gBox As GraphBox)

        ' Below AppVersion 5 the drawing is done here; from 5 on, drawLimitLinesDietPepsi does the
        ' same drawing and also adds a text label.
        If AppVersion < 5.0 Then

            ' Draw in limit lines
            If MyData.iDrawComplexMode = DrawModes.Phase And gBox.GraphType = DrawModes.Phase _
                    Or MyData.iDrawComplexMode = DrawModes.TwoPortPhase And gBox.GraphType = DrawModes.TwoPortPhase _
                    Or ((gBox.GraphType = DrawModes.CableLoss Or gBox.GraphType = DrawModes.DistRL _
                    Or gBox.GraphType = DrawModes.DistSWR Or gBox.GraphType = DrawModes.ReturnLoss _
                    Or gBox.GraphType = DrawModes.TwoPortGain Or gBox.GraphType = DrawModes.VSWR) _
                    And Not MyData.iDrawComplexMode = DrawModes.Smith) Then
                ' Pen and brush start in cLimitLines and are recoloured per line below. Both are
                ' disposed at the end, and the saved clip is restored.
                Dim MyPen As New System.Drawing.Pen(cLimitLines)
                Dim OldBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(cLimitLines)
                Dim iNode As Int16
                Dim x0 As Single
                Dim y0 As Single
                Dim Index As Short
                Dim X1 As Single
                Dim Y1 As Single
                ' ctlGraphics.Clip : change to window on CGraphics surface
                Dim OldClip As System.Drawing.Region = ctlGraphics.Clip
                ' ActiveNode is the node being edited; -1 means none. ActiveLine chooses which of
                ' the two lines it belongs to.
                Dim iBox As MyBox = gBox.Location
                Dim ActivePoint As Int32 = gBox.ActiveNode
                If UpperLimitLineColor.IsEmpty = False Then
                    MyPen.Color = UpperLimitLineColor
                    OldBrush.Color = UpperLimitLineColor
                End If
                ' Clipping to the graph box keeps lines and node markers that scale outside the
                ' plot area from drawing over the rest of the control.
                ctlGraphics.SetClip(New System.Drawing.Rectangle(iBox.Left, iBox.Top, iBox.Width, iBox.Height))
                ' Index 0 is the upper line and index 1 the lower line. In LimitLines the middle
                ' index is 0 for x and 1 for y.
                For Index = 0 To 1
                    If Index = 0 And gBox.bShowUpperLimit Or Index = 1 And gBox.bShowLowerLimit Then
                        ' Pushes the neighbours of the active node so that x stays non-decreasing
                        ' across at most two nodes on each side. For example, x = [1,3,5,7] with
                        ' node 2 dragged to 0 becomes [1,1,1,7]: node 0 acts as a floor.
                        If ActivePoint > -1 And gBox.ActiveLine = Index Then
                            If ActivePoint > 0 Then

                                If gBox.LimitLines(Index, 0, ActivePoint) < gBox.LimitLines(Index, 0, ActivePoint - 1) Then gBox.LimitLines(Index, 0, ActivePoint - 1) = gBox.LimitLines(Index, 0, ActivePoint)
                                If ActivePoint > 1 Then
                                    If gBox.LimitLines(Index, 0, ActivePoint - 1) < gBox.LimitLines(Index, 0, ActivePoint - 2) Then
                                        gBox.LimitLines(Index, 0, ActivePoint - 1) = gBox.LimitLines(Index, 0, ActivePoint - 2)
                                        If gBox.LimitLines(Index, 0, ActivePoint) < gBox.LimitLines(Index, 0, ActivePoint - 1) Then gBox.LimitLines(Index, 0, ActivePoint) = gBox.LimitLines(Index, 0, ActivePoint - 1)
                                    End If
                                End If
                            End If
                            ' This is the mirror of the left side. A node moved past its right
                            ' neighbours pushes them, and node +2 acts as a ceiling for both.
                            If ActivePoint < gBox.LimitNodeCount(Index) - 1 Then
                                If gBox.LimitLines(Index, 0, ActivePoint) > gBox.LimitLines(Index, 0, ActivePoint + 1) Then gBox.LimitLines(Index, 0, ActivePoint + 1) = gBox.LimitLines(Index, 0, ActivePoint)
                                If ActivePoint < gBox.LimitNodeCount(Index) - 2 Then
                                    If gBox.LimitLines(Index, 0, ActivePoint + 1) > gBox.LimitLines(Index, 0, ActivePoint + 2) Then
                                        gBox.LimitLines(Index, 0, ActivePoint + 1) = gBox.LimitLines(Index, 0, ActivePoint + 2)
                                        If gBox.LimitLines(Index, 0, ActivePoint) > gBox.LimitLines(Index, 0, ActivePoint + 1) Then gBox.LimitLines(Index, 0, ActivePoint) = gBox.LimitLines(Index, 0, ActivePoint + 1)
                                    End If
                                End If
                            End If
                        End If

                        ' Each node is joined to the next one by a straight segment, so the last
                        ' node draws only its marker.
                        For iNode = 0 To gBox.LimitNodeCount(Index) - 1
                            ' A failure while scaling or drawing one node skips only that node,
                            ' and the loop goes on to the next.
                            Try
                                x0 = iBox.Left + ScaleX(gBox.LimitLines(Index, 0, iNode), gBox)
                                Dim y As Double = LimitScale(gBox.LimitLines(Index, 1, iNode), gBox)
                                y0 = iBox.Top + ScaleY(y, gBox)
                                If iNode < gBox.LimitNodeCount(Index) - 1 Then
                                    X1 = iBox.Left + ScaleX(gBox.LimitLines(Index, 0, iNode + 1), gBox)
                                    y = LimitScale(gBox.LimitLines(Index, 1, iNode + 1), gBox)
                                    Y1 = iBox.Top + ScaleY(y, gBox)
                                    ctlGraphics.DrawLine(MyPen, x0, y0, X1, Y1)
                                End If
                                ' The active node is drawn as a 7x7 outlined square; every other
                                ' node is drawn as a 5x5 filled dot centred on the point.
                                If gBox.ActiveLine = Index And ActivePoint = iNode Then
                                    ctlGraphics.DrawRectangle(MyPen, x0 - 3, y0 - 3, 7, 7)
                                Else
                                    ' Draw a blob to mark the position
                                    ctlGraphics.FillEllipse(OldBrush, x0 - 2, y0 - 2, 5.0!, 5.0!)
                                End If
                            Catch
                            End Try
                        Next
                    End If
                    ' The recolouring runs at the end of pass 0, so it affects only the lower line
                    ' in pass 1.
                    If LowerLimitLineColor.IsEmpty = False Then
                        MyPen.Color = LowerLimitLineColor
                        OldBrush.Color = LowerLimitLineColor
                    End If
                Next Index

                ' The clip is restored before the pen and brush are freed, so the following
                ' drawing on ctlGraphics is not limited to this box.
                ctlGraphics.Clip = OldClip
                MyPen.Dispose()
                OldBrush.Dispose()
            End If
        Else
            ' This path runs only when AppVersion is at least 5, so LimitScale passes y values
            ' through unchanged here.
            drawLimitLinesDietPepsi(gBox)
        End If
    End Sub

    ''' <summary>
    ''' Draws the same lines, clamps the same neighbours and catches the same per-node errors as
    ''' DrawLimitLines. It then adds a "Limit Line" label near the first node of the upper line.
    ''' </summary>
    Private Sub drawLimitLinesDietPepsi(ByRef gBox As GraphBox)
        ' Draw in limit lines
        If MyData.iDrawComplexMode = DrawModes.Phase And gBox.GraphType = DrawModes.Phase _
                Or MyData.iDrawComplexMode = DrawModes.TwoPortPhase And gBox.GraphType = DrawModes.TwoPortPhase _
                Or ((gBox.GraphType = DrawModes.CableLoss Or gBox.GraphType = DrawModes.DistRL _
                Or gBox.GraphType = DrawModes.DistSWR Or gBox.GraphType = DrawModes.ReturnLoss _
                Or gBox.GraphType = DrawModes.TwoPortGain Or gBox.GraphType = DrawModes.VSWR) _
                And Not MyData.iDrawComplexMode = DrawModes.Smith) Then
            Dim MyPen As New System.Drawing.Pen(cLimitLines)
            Dim OldBrush As System.Drawing.SolidBrush = New System.Drawing.SolidBrush(cLimitLines)
            Dim iNode As Int16
            Dim x0 As Single
            Dim y0 As Single
            Dim Index As Short
            Dim X1 As Single
            Dim Y1 As Single
            ' ctlGraphics.Clip : change to window on CGraphics surface
            Dim OldClip As System.Drawing.Region = ctlGraphics.Clip
            Dim iBox As MyBox = gBox.Location
            Dim ActivePoint As Int32 = gBox.ActiveNode
            If UpperLimitLineColor.IsEmpty = False Then
                MyPen.Color = UpperLimitLineColor
                OldBrush.Color = UpperLimitLineColor
            End If
            ctlGraphics.SetClip(New System.Drawing.Rectangle(iBox.Left, iBox.Top, iBox.Width, iBox.Height))
            Dim MinIndex As Integer = 0
            Dim MaxIndex As Integer = 1
            ' Set as soon as either line is shown; it decides whether the label is drawn after the
            ' loop.
            Dim bLimitLinesShow As Boolean = False
            For Index = MinIndex To MaxIndex
                ' Index 0 is the upper line and index 1 the lower line, each shown by its own
                ' flag.
                If Index = MinIndex And gBox.bShowUpperLimit Or Index = MaxIndex And gBox.bShowLowerLimit Then
                    bLimitLinesShow = True
                    If ActivePoint > -1 And gBox.ActiveLine = Index Then
                        If ActivePoint > 0 Then
                            If gBox.LimitLines(Index, 0, ActivePoint) < gBox.LimitLines(Index, 0, ActivePoint - 1) Then gBox.LimitLines(Index, 0, ActivePoint - 1) = gBox.LimitLines(Index, 0, ActivePoint)
                            If ActivePoint > 1 Then
                                If gBox.LimitLines(Index, 0, ActivePoint - 1) < gBox.LimitLines(Index, 0, ActivePoint - 2) Then
                                    gBox.LimitLines(Index, 0, ActivePoint - 1) = gBox.LimitLines(Index, 0, ActivePoint - 2)
                                    If gBox.LimitLines(Index, 0, ActivePoint) < gBox.LimitLines(Index, 0, ActivePoint - 1) Then gBox.LimitLines(Index, 0, ActivePoint) = gBox.LimitLines(Index, 0, ActivePoint - 1)
                                End If
                            End If
                        End If
                        If ActivePoint < gBox.LimitNodeCount(Index) - 1 Then
                            If gBox.LimitLines(Index, 0, ActivePoint) > gBox.LimitLines(Index, 0, ActivePoint + 1) Then gBox.LimitLines(Index, 0, ActivePoint + 1) = gBox.LimitLines(Index, 0, ActivePoint)
                            If ActivePoint < gBox.LimitNodeCount(Index) - 2 Then
                                If gBox.LimitLines(Index, 0, ActivePoint + 1) > gBox.LimitLines(Index, 0, ActivePoint + 2) Then
                                    gBox.LimitLines(Index, 0, ActivePoint + 1) = gBox.LimitLines(Index, 0, ActivePoint + 2)
                                    If gBox.LimitLines(Index, 0, ActivePoint) > gBox.LimitLines(Index, 0, ActivePoint + 1) Then gBox.LimitLines(Index, 0, ActivePoint) = gBox.LimitLines(Index, 0, ActivePoint + 1)
                                End If
                            End If
                        End If
                    End If

                    For iNode = 0 To gBox.LimitNodeCount(Index) - 1
                        Try
                            x0 = iBox.Left + ScaleX(gBox.LimitLines(Index, 0, iNode), gBox)
                            Dim y As Double = LimitScale(gBox.LimitLines(Index, 1, iNode), gBox)
                            y0 = iBox.Top + ScaleY(y, gBox)
                            If iNode < gBox.LimitNodeCount(Index) - 1 Then
                                X1 = iBox.Left + ScaleX(gBox.LimitLines(Index, 0, iNode + 1), gBox)
                                y = LimitScale(gBox.LimitLines(Index, 1, iNode + 1), gBox)
                                Y1 = iBox.Top + ScaleY(y, gBox)
                                ctlGraphics.DrawLine(MyPen, x0, y0, X1, Y1)
                            End If
                            If gBox.ActiveLine = Index And ActivePoint = iNode Then
                                ctlGraphics.DrawRectangle(MyPen, x0 - 3, y0 - 3, 7, 7)
                            Else
                                ' Draw a blob to mark the position
                                ctlGraphics.FillEllipse(OldBrush, x0 - 2, y0 - 2, 5.0!, 5.0!)
                            End If
                        Catch
                        End Try
                    Next
                End If
                If LowerLimitLineColor.IsEmpty = False Then
                    MyPen.Color = LowerLimitLineColor
                    OldBrush.Color = LowerLimitLineColor
                End If
            Next Index

            ' The label is placed at node 0 of the upper line even when only the lower line is
            ' shown. It is drawn 5 pixels to its right, while the box clip is still set.
            If bLimitLinesShow Then
                Dim LabelTextScaled As Single = GetFontScale()
                Dim aFont = New Font("Arial", 1.1 * LabelTextScaled)
                x0 = iBox.Left + ScaleX(gBox.LimitLines(0, 0, 0), gBox)
                Dim y As Double = LimitScale(gBox.LimitLines(0, 1, 0), gBox)
                y0 = iBox.Top + ScaleY(y, gBox)

                Dim lineLabel As String
                ' The y value of that node, formatted with "00.0". For example, 7 becomes "07.0".
                lineLabel = gBox.LimitLines(0, 1, 0).ToString("00.0")
                ' The label uses the upper line colour when one is set; otherwise it uses
                ' Turquoise, not cLimitLines.
                If Not UpperLimitLineColor.IsEmpty Then
                    Dim aBrush As New SolidBrush(UpperLimitLineColor)
                    ctlGraphics.DrawString("Limit Line " & lineLabel, aFont, aBrush, x0 + 5, y0)
                    aBrush.Dispose()
                Else
                    ctlGraphics.DrawString("Limit Line " & lineLabel, aFont, System.Drawing.Brushes.Turquoise, x0 + 5, y0)

                End If
                aFont.Dispose()
            End If

            ' The same clean-up as DrawLimitLines: restore the clip, then dispose the pen and
            ' brush.
            ctlGraphics.Clip = OldClip
            MyPen.Dispose()
            OldBrush.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Below AppVersion 5, turns y into a linear amplitude for the graph type and then straight
    ''' back. For positive inputs it returns the input up to rounding. For example, ReturnLoss 20
    ''' gives 10^(-1) = 0.1, then -20 * log10(0.1) = 20.
    ''' </summary>
    Private Function LimitScale(ByVal yValue As Double, ByRef gBox As GraphBox) As Double
        ' Graph types not listed pass through both Select Case blocks unchanged.
        If AppVersion < 5.0 Then

            ' Conversion between limit scaling (amplituditional) and amplitude/log(amplitude)

            Select Case gBox.GraphType                          ' Scale down amplitudes based the raw graph type so the amplituditional scaling works 
                Case DrawModes.CableLoss                        '   To convert amplituditional to amplitude: amplitude = 10^(amplituditional/-10)
                    yValue = 10 ^ (yValue / -10)                '   To convert amplitude to amplituditional: amplituditional = -10 * log10(amplitude)
                Case DrawModes.DistRL
                    yValue = 10 ^ (yValue / -20)                '   To convert amplituditional to amplitude: amplitude = 10^(amplituditional/-20)
                Case DrawModes.DistSWR
                    yValue = (yValue - 1.0) / (yValue + 1.0)    '   To convert amplituditional to amplitude: amplitude = (amplituditional-1)/(amplituditional+1)
                Case DrawModes.ReturnLoss
                    yValue = 10 ^ (yValue / -20)                '   To convert amplituditional to amplitude: amplitude = 10^(amplituditional/-20)
                Case DrawModes.TwoPortGain
                    yValue = 10 ^ (yValue / 20)                 '   To convert amplituditional to amplitude: amplitude = 10^(amplituditional/20)
                Case DrawModes.VSWR
                    yValue = (yValue - 1.0) / (yValue + 1.0)    '   To convert amplituditional to amplitude: amplitude = (amplituditional-1)/(amplituditional+1)
            End Select

            ' Each case here is the exact inverse of the matching case above. For example, VSWR 3
            ' gives (3 - 1) / (3 + 1) = 0.5, then (1 + 0.5) / (1 - 0.5) = 3.
            Select Case gBox.GraphType                          ' Scale up amplitudes based the raw graph type so the amplitude scaling is restored
                Case DrawModes.CableLoss                        '   To convert amplituditional to amplitude: amplitude = 10^(amplituditional/-10)
                    yValue = -10 * System.Math.Log10(yValue)    '   To convert amplitude to amplituditional: amplituditional = -10 * log10(amplitude)
                Case DrawModes.DistRL
                    yValue = -20 * System.Math.Log10(yValue)    '   To convert amplituditional to amplitude: amplitude = 10^(amplituditional/-20)
                Case DrawModes.DistSWR
                    yValue = (1 + yValue) / (1 - yValue)        '   To convert amplituditional to amplitude: amplitude = (amplituditional-1)/(amplituditional+1)
                Case DrawModes.ReturnLoss
                    yValue = -20 * System.Math.Log10(yValue)    '   To convert amplituditional to amplitude: amplitude = 10^(amplituditional/-20)
                Case DrawModes.TwoPortGain
                    yValue = 20 * System.Math.Log10(yValue)     '   To convert amplituditional to amplitude: amplitude = 10^(amplituditional/20)
                Case DrawModes.VSWR
                    yValue = (1 + yValue) / (1 - yValue)        '   To convert amplituditional to amplitude: amplitude = (amplituditional-1)/(amplituditional+1)
            End Select
            Return yValue
        Else
            ' From AppVersion 5 on, limit y values are used exactly as stored.
            Return yValue
        End If
    End Function

    ''' <summary>
    ''' The x coordinate of one node on the active channel's graph box. LineIndex is 0 for the upper
    ''' line and 1 for the lower line.
    ''' </summary>
    Public Property LimitNodeX(ByVal LineIndex As Short, ByVal Index As Short) As Single
        Get
            Return GraphBoxes(MyData.ActiveChannel).LimitLines(LineIndex, 0, Index)
        End Get
        Set(ByVal Value As Single)
            GraphBoxes(MyData.ActiveChannel).LimitLines(LineIndex, 0, Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' The y coordinate of the same node, in the units that LimitScale and ScaleY take.
    ''' </summary>
    Public Property LimitNodeY(ByVal LineIndex As Short, ByVal Index As Short) As Single
        Get
            Return GraphBoxes(MyData.ActiveChannel).LimitLines(LineIndex, 1, Index)
        End Get
        Set(ByVal Value As Single)
            GraphBoxes(MyData.ActiveChannel).LimitLines(LineIndex, 1, Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' The number of nodes the drawing loops walk for the chosen line on the active channel.
    ''' </summary>
    Public Property NodeCount(ByVal LineIndex As Short) As Short
        Get
            Return GraphBoxes(MyData.ActiveChannel).LimitNodeCount(LineIndex)
        End Get
        Set(ByVal Value As Short)
            GraphBoxes(MyData.ActiveChannel).LimitNodeCount(LineIndex) = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads True when either line is shown. Writing sets both lines at once, so one line alone
    ''' cannot be shown through this property.
    ''' </summary>
    Public Property ShowLimitLines() As Boolean
        Get
            Return GraphBoxes(MyData.ActiveChannel).bShowLowerLimit Or GraphBoxes(MyData.ActiveChannel).bShowUpperLimit
        End Get
        Set(ByVal Value As Boolean)
            GraphBoxes(MyData.ActiveChannel).bShowLowerLimit = Value
            GraphBoxes(MyData.ActiveChannel).bShowUpperLimit = Value
            ' Rebuilds the control at once only when bAutoRedraw is set; otherwise the change
            ' shows on the next redraw.
            If bAutoRedraw Then SetUpControl()
        End Set
    End Property

End Class
