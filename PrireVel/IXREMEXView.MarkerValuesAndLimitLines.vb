' Keeps the control's marker and limit-line state in step with the model and parameter data, and
' draws the limit lines. ReadMarkerValues copies twelve markers from the model into the Markers
' array and uses GetMarkerIndex to map each frequency onto the nearest sample of MyX. PickupMarker
' and ResetMarkerPositions act on that same array and on ActiveMarker. ReadLimitValues fills
' LimitLines, which is indexed as (line, 0 for X or 1 for Y, node), along with LimitNodeCount and
' bShowLimitLines. DrawLimitLines and the public limit properties read that same state. Setters
' redraw through SetUpControl only while bAutoRedraw is True.
Imports System.Drawing.Printing

Partial Public Class IXREMEXView
    Inherits System.Windows.Forms.UserControl

    'Graphics Box Variables

    'LimitValues


    Private Sub ReadMarkerValues()
        Dim i As Int16
        Dim dData As Double
        Dim FreqStr As String = "POS"
        Dim num As Integer = 0
        Dim ampUnits As String
        ' A limit file opened on its own has no spectrum, so no markers.
        If ixremexModel Is Nothing Then Exit Sub
        ' GetMarkers is called once before the loop, which then reads every per-marker value from
        ' the model by string keys such as "MarkerPosition(3)".
        ixremexModel.GetMarkers()

        ' PickupMarker reads this flag, so it is cleared on each read.
        bMarker1asReference = False

        ' Indices 0 to 11 are read, so Markers needs at least twelve entries.
        For i = 0 To 11

            Dim markerid = Format(i, "")

            Dim iData = CInt(rVal(ixremexModel("MarkerTrace(" & markerid & ")").value))


            'Mrk1 Position
            dData = rVal(ixremexModel("MarkerPosition(" & markerid & ")").value) / 1000000.0

            ' The position is divided by 1e6, and a result still above 100000 is divided again by
            ' 1e9. For example, 2.4e9 becomes 2400 and is kept, while 2e17 becomes 2e11 and then
            ' 200.
            If dData > 100000 Then
                dData = dData / 1000000000
            End If

            'Mrk1 mode
            FreqStr = CStr(ixremexModel("MarkerMode(" & markerid & ")").value)

            'SwitchUnits
            ampUnits = CStr(ixremexModel.GetSpectrumSetting("MeasurementUnits").value)


            ' The units setting is applied on each pass, before the conversion below that passes
            ' iUnits and Impedance.
            SwitchAmplitudeUnits(ampUnits)


            ' Any mode other than "DELT" is treated as an ordinary marker. Delta markers take the
            ' other branch, where power is built from their reference marker.
            If FreqStr <> "DELT" Then
                Markers(i).Freq = dData
                Markers(i).Point = GetMarkerIndex(dData)

                ' A "nan" reading gives zero power instead of being passed to the conversion.
                If ixremexModel("MarkerValue(" & markerid & ")").value <> "nan" Then
                    dData = ixremexModel.ConvertMarkerUnits(FreqStr, rVal(ixremexModel("MarkerValue(" & markerid & ")").value), iUnits, Impedance)
                Else
                    dData = 0
                End If

                ' A magnitude above 1000 is divided by 1000, so -45000 becomes -45. Values within
                ' ±1000 pass unchanged.
                If Math.Abs(dData) > 1000 Then
                    dData = dData / 1000
                End If
                Markers(i).Power = dData
                Markers(i).State = CreateMarkerStateFlag(i)
                Markers(i).id = i + 1
                ' The model numbers traces from 1, and they are stored here from 0.
                Markers(i).Trace = CInt(ixremexModel("MarkerTrace(" & markerid & ")").value) - 1


                If ixremexModel("MarkerDisplayValue(" & markerid & ")").value <> "nan" Then
                    Markers(i).dispValue = CDbl(ixremexModel("MarkerDisplayValue(" & markerid & ")").value)
                Else
                    Markers(i).dispValue = 0
                End If
                Markers(i).Funct = CStr(ixremexModel("MarkerFunction(" & markerid & ")").value)
                Markers(i).FreqZero = CDbl(ixremexModel("MarkerPositionZeroSpan(" & markerid & ")").value)
                Markers(i).refState = CInt(ixremexModel("MarkerState(" & markerid & ")").value)
                Markers(i).deltaState = CInt(ixremexModel("MarkerDeltaState(" & markerid & ")").value)

                Markers(i).Mode = FreqStr

                ' In zero span, Freq is replaced by the zero-span position using the same
                ' two-stage scaling. Point keeps the index computed from the ordinary position.
                If ZeroSpan Then
                    Markers(i).Freq = rVal(ixremexModel("MarkerPositionZeroSpan(" & markerid & ")").value) / 1000000.0
                    If Markers(i).Freq > 100000 Then
                        Markers(i).Freq /= 1000000000
                    End If
                End If

                ' A marker without the Enable bit whose frequency lies outside MinX..MaxX is moved
                ' to the centre and gets its power and index recomputed. With MinX 1 and MaxX 3,
                ' it lands at 2.
                If ((Markers(i).State And MarkerStates.Enable) = 0 And (Markers(i).Freq < MinX Or Markers(i).Freq > MaxX)) Then
                    Markers(i).Freq = (MinX + MaxX) / 2
                    Markers(i).Power = GetPowerFromFreq(Markers(i).Freq)
                    Markers(i).Point = GetMarkerIndex(Markers(i).Freq)
                End If
                ' num counts only FIX and POS markers here, plus every delta marker in the other
                ' branch.
                If FreqStr = "FIX" Or FreqStr = "POS" Then
                    num += 1
                End If
            Else
                'is Delta type

                num += 1
                ' The reference number starts at 1, so 1 is subtracted to build the keys of the
                ' reference marker.
                Dim currentRef = CInt(ixremexModel("MarkerReference(" & markerid & ")").value)

                Dim rvalstr1 = rVal(ixremexModel("MarkerPosition(" & markerid & ")").value)
                Dim refFreq = rVal(ixremexModel("MarkerPosition(" & currentRef - 1 & ")").value) / 1000000
                Dim refMarkerValue = rVal(ixremexModel("MarkerValue(" & currentRef - 1 & ")").value)
                Dim freq = rVal(ixremexModel("MarkerPosition(" & i & ")").value)

                Dim value = rVal(ixremexModel("MarkerDisplayValue(" & markerid & ")").value)
                Dim resultValue = rVal(ixremexModel("MarkerValue(" & markerid & ")").value)
                Console.WriteLine(refFreq)
                Console.WriteLine(dData)

                dData = rVal(ixremexModel("MarkerValue(" & markerid & ")").value)

                Markers(i).id = i + 1
                Markers(i).ref = currentRef

                If Math.Abs(dData) > 1000 Then
                    dData = dData / 1000
                End If

                If Math.Abs(refMarkerValue) > 1000 Then
                    refMarkerValue = refMarkerValue / 1000
                End If

                ' This position is divided by 1e6 only, without the further 1e9 step used for
                ' ordinary markers.
                Markers(i).Freq = ixremexModel("MarkerPosition(" & markerid & ")").value() / 1000000
                Markers(i).Point = GetMarkerIndex(Markers(i).Freq)
                ' Power is the reference value plus the delta value, summed before conversion. A
                ' reference of -20 and a delta of 5 give -15 going in.
                Markers(i).Power = ixremexModel.ConvertMarkerUnits(FreqStr, refMarkerValue + dData, iUnits, Impedance)

                Markers(i).State = CreateMarkerStateFlag(i)

                Markers(i).Trace = CInt(ixremexModel("MarkerTrace(" & markerid & ")").value) - 1

                Markers(i).FreqZero = CDbl(ixremexModel("MarkerPositionZeroSpan(" & markerid & ")").value)

                Markers(i).dispValue = CDbl(ixremexModel("MarkerDisplayValue(" & markerid & ")").value)

                Markers(i).refState = CInt(ixremexModel("MarkerState(" & markerid & ")").value)
                Markers(i).Funct = CStr(ixremexModel("MarkerFunction(" & markerid & ")").value)
                Markers(i).Mode = FreqStr

                ' Zero span overrides Freq here too, after Point has already been taken from the
                ' ordinary position.
                If ZeroSpan Then
                    Markers(i).Freq = rVal(ixremexModel("MarkerPositionZeroSpan(" & markerid & ")").value) / 1000000.0
                    If Markers(i).Freq > 100000 Then
                        Markers(i).Freq /= 1000000000
                    End If
                End If
            End If

        Next i

        ' When at least one counted marker was read, the table selects its first row.
        If (num > 0) Then
            markerTable.ActiveMarker = 0
        End If
    End Sub

    ''' <summary>
    ''' Finds the first MyX sample above freqValue, then returns whichever of it and the previous
    ''' sample is closer.
    ''' </summary>
    Private Function GetMarkerIndex(ByRef freqValue As Double) As Int32

        Dim i As Integer

        ' With no trace loaded, every frequency maps to index 0.
        If MyX Is Nothing = True Then
            Return 0
        End If

        Dim lastIndex As Integer = UBound(MyX)
        ' If no sample lies above freqValue, the loop ends with i equal to lastIndex, so
        ' frequencies past the end map to the last sample.
        For i = 0 To lastIndex - 1
            If MyX(i) > freqValue Then Exit For
        Next i

        ' With MyX {1,2,3} and 2.4, the scan stops at index 2. Since |3-2.4| = 0.6 > |2-2.4| =
        ' 0.4, it returns 1. Ties keep the higher index, and values below MyX(0) return 0.
        If i > 0 Then
            If Math.Abs(MyX(i) - freqValue) > Math.Abs(MyX(i - 1) - freqValue) Then
                i -= 1
            End If
        End If
        Return i
    End Function

    ''' <summary>
    ''' Hit-tests a point against enabled markers by horizontal pixel distance within GraphBox. A
    ''' point outside GraphBox returns False with no other change.
    ''' </summary>
    Private Function PickupMarker(ByVal X As Integer, ByVal Y As Integer, ByVal SelectMarker As Boolean) As Boolean
        ' The best distance starts at 1000 pixels, but a pick succeeds only if the final distance
        ' is under 3.
        Dim diff As Integer = 1000
        Dim new_best As Int16 = -9
        Dim i As Int16
        Dim new_is_delta As Boolean = False
        Dim graphX As Integer
        If InBox(X, Y, GraphBox) = True Then
            graphX = X - GraphBox.Left
            For i = 0 To UBound(Markers)
                ' CType of True gives -1, which keeps every bit, and False gives 0. So while
                ' bMarker1asReference is set, only marker 0 can win this pass.
                If (Markers(i).State And MarkerStates.Enable And CType((bMarker1asReference = False Or i = 0), Int32)) Then
                    If Math.Abs(graphX - ScaleX(Markers(i).Freq)) < diff Then
                        new_best = i
                        diff = Math.Abs(graphX - ScaleX(Markers(i).Freq))
                    End If
                End If
            Next i
            ' This pass covers every enabled marker and sets the delta flag only when one is
            ' strictly closer than the best so far.
            For i = 0 To UBound(Markers)
                If (Markers(i).State And MarkerStates.Enable) Then
                    If Math.Abs(graphX - ScaleX(Markers(i).Freq)) < diff Then
                        new_best = i
                        new_is_delta = True
                        diff = Math.Abs(graphX - ScaleX(Markers(i).Freq))
                    End If
                End If
            Next i

            If new_best >= 0 And diff < 3 Then
                If (SelectMarker = True) Then

                    ' A marker with the Fixed bit cannot be selected; the method returns False and
                    ' leaves the active marker as it was.
                    If (Markers(new_best).State And MarkerState.Fixed) = MarkerState.Fixed Then
                        Return False
                    End If
                    ActiveMarker = new_best
                    markerTable.ActiveMarker = ActiveMarker
                End If
                If SelectMarker Then

                    bDeltaActive = new_is_delta
                End If
                PickupMarker = True
                If SelectMarker Then SetActiveMenuMkr(new_best, bDeltaActive)
            Else
                ' A miss while selecting clears the active marker to -1. The control is rebuilt
                ' only if a marker had been active.
                If SelectMarker = True Then
                    If ActiveMarker >= 0 Then
                        SetUpControl()
                    End If
                    ActiveMarker = -1
                    bDeltaActive = False
                    PickupMarker = False
                Else
                    PickupMarker = False
                End If
            End If
        End If
        ' Any successful pick marks the control as changed.
        If PickupMarker = True Then bIHaveChanged = True
    End Function


    ''' <summary>
    ''' When the marker table is shown, this flags a change, sets the hand cursor and returns
    ''' whether rowToSelect is above -1.
    ''' </summary>
    Private Function PickMarkerTable() As Boolean
        Dim fontHeight As Integer
        Dim rowHeight As Integer
        Dim fontScale = GetFontScale()
        Dim tableFont = New Font("Arial", fontScale)
        Dim rowToSelect As Int16 = -1
        Dim headerWidth As Int32 = Convert.ToInt32(ctlGraphics.MeasureString("H", tableFont).Width)

        If bShowMarkerTable = True Then
            bIHaveChanged = True

            fontHeight = Convert.ToInt32(ctlGraphics.MeasureString("Hy", tableFont).Height + 6)
            rowHeight = iMarkerRows * fontHeight
            Dim tableHeigth As Int32 = MyTarget.Height - rowHeight - 5
            Me.Cursor = Cursors.Hand
            PickMarkerTable = rowToSelect > -1
            tableFont.Dispose()
        End If
    End Function

    ''' <summary>
    ''' Acts only when marker 1 is the reference, and always ends with SetUpControl.
    ''' </summary>
    Private Sub ResetMarkerPositions()
        If bMarker1asReference Then
            ' Marker 0 gets state 1 and markers 1 to 5 get state 0 before they are placed.
            Markers(0).State = 1
            Markers(1).State = 0
            Markers(2).State = 0
            Markers(3).State = 0
            Markers(4).State = 0
            Markers(5).State = 0

            bDeltaActive = True

            Dim freqSingle As Single = (MaxX + MinX) / 2
            ' The spacing is a quarter of the half span. With MinX 100 and MaxX 200, the centre is
            ' 150 and the spacing 12.5, placing markers at 162.5, 137.5, 175, 125, 187.5 and
            ' 112.5.
            Dim freqDev As Single = (freqSingle - MinX) / 4
            bIHaveChanged = True
            SetMarker2Freq(freqSingle + 1 * freqDev, 0)
            SetMarker2Freq(freqSingle - 1 * freqDev, 1)
            SetMarker2Freq(freqSingle + 2 * freqDev, 2)
            SetMarker2Freq(freqSingle - 2 * freqDev, 3)
            SetMarker2Freq(freqSingle + 3 * freqDev, 4)
            SetMarker2Freq(freqSingle - 3 * freqDev, 5)
            ActiveMarker = 0
            ' The six placements run with bDeltaActive True. It is cleared before marker 0 is
            ' placed again at the centre.
            bDeltaActive = False
            SetMarker2Freq((MaxX + MinX) / 2, 0)
        End If

        SetUpControl()
    End Sub

    Public Property AllowLimitLines() As Boolean
        Get
            AllowLimitLines = bAllowLimitLines
        End Get
        Set(ByVal Value As Boolean)
            ' Disabling also hides both lines, but enabling does not show them again.
            bAllowLimitLines = Value
            If bAllowLimitLines = False Then
                bShowLimitLines(0) = False
                bShowLimitLines(1) = False
            End If
            If bAutoRedraw = True Then
                SetUpControl()
            End If

        End Set
    End Property


    ''' <summary>
    ''' Both indices go straight into LimitLines, so out-of-range values raise the array's index
    ''' exception. Setters here do not redraw.
    ''' </summary>
    Public Property LimitNodeX(LineIndex As Int16, Index As Int16) As Single

        Get
            LimitNodeX = LimitLines(LineIndex, 0, Index)
        End Get
        Set(ByVal Value As Single)
            LimitLines(LineIndex, 0, Index) = Value
        End Set
    End Property


    Public Property LimitNodeY(LineIndex As Int16, Index As Int16) As Single

        Get
            LimitNodeY = LimitLines(LineIndex, 1, Index)
        End Get
        Set(ByVal Value As Single)
            LimitLines(LineIndex, 1, Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Changing the count does not redraw and does not clear nodes beyond it.
    ''' </summary>
    Public Property NodeCount(LineIndex As Int16) As Int16

        Get
            NodeCount = LimitNodeCount(LineIndex)
        End Get
        Set(ByVal Value As Int16)
            LimitNodeCount(LineIndex) = Value
        End Set
    End Property


    Public Property ShowLimitLines(nLine As Integer) As Boolean

        Get
            ' The index is folded onto 0 or 1, so 3 maps to 1 and -2 maps to 0.
            nLine = Math.Abs(nLine) Mod 2
            ShowLimitLines = bShowLimitLines(nLine)
        End Get
        Set(ByVal Value As Boolean)
            nLine = Math.Abs(nLine) Mod 2
            bShowLimitLines(nLine) = Value
            If bAutoRedraw = True Then
                SetUpControl()
            End If

        End Set
    End Property


    Public Property LimitLineColor() As System.Drawing.Color

        Get
            LimitLineColor = cLimitLines
        End Get
        Set(ByVal Value As System.Drawing.Color)
            cLimitLines = Value
            If bAutoRedraw = True Then
                SetUpControl()
            End If

        End Set
    End Property

    Private Sub DrawLimitLines()
        Dim nodePen As New Pen(cLimitLines)
        Dim nodeBrush As New SolidBrush(cLimitLines)
        Dim node As Int16
        Dim X As Single, Y As Single
        Dim X1 As Single, Y1 As Single
        Dim kk As Int16

        Dim upperLinePen As New Pen(cLimitLines)
        Dim lowerLinePen As New Pen(cLimitLines)

        ' Custom colours are used only when both are set. Otherwise both lines use the stock green
        ' pen.
        If Not UpperLimitLineColor.IsEmpty And Not LowerLimitLineColor.IsEmpty Then
            upperLinePen.Color = UpperLimitLineColor
            lowerLinePen.Color = LowerLimitLineColor
        Else
            upperLinePen = Pens.Green
            lowerLinePen = Pens.Green
        End If

        ' Preview mode 2 with a page that has no colour draws both lines in black.
        If (iPreviewMode = 2 And Not MyDoc.DefaultPageSettings.Color) Then
            upperLinePen = Pens.Black
            lowerLinePen = Pens.Black

        End If

        For kk = 0 To 1

            If bShowLimitLines(kk) = True Then
                ' Before drawing, the node being dragged is kept in X order by clamping up to two
                ' neighbours on each side. With X {1,2,3} and node 2 dragged to 0.5, node 1 first
                ' drops to 0.5. It is then raised back to 1, and node 2 rises to 1, giving
                ' {1,1,1}.
                If ActiveNode > -1 And ActiveLine = kk Then
                    If ActiveNode > 0 Then
                        If LimitLines(kk, 0, ActiveNode) < LimitLines(kk, 0, ActiveNode - 1) Then
                            LimitLines(kk, 0, ActiveNode - 1) = LimitLines(kk, 0, ActiveNode)
                        End If
                        If ActiveNode > 1 Then
                            If LimitLines(kk, 0, ActiveNode - 1) < LimitLines(kk, 0, ActiveNode - 2) Then
                                LimitLines(kk, 0, ActiveNode - 1) = LimitLines(kk, 0, ActiveNode - 2)
                                If LimitLines(kk, 0, ActiveNode) < LimitLines(kk, 0, ActiveNode - 1) Then
                                    LimitLines(kk, 0, ActiveNode) = LimitLines(kk, 0, ActiveNode - 1)
                                End If
                            End If
                        End If
                    End If
                    ' This mirrors the left-side clamping toward the end of the line, limited by
                    ' LimitNodeCount.
                    If ActiveNode < LimitNodeCount(kk) - 1 Then
                        If LimitLines(kk, 0, ActiveNode) > LimitLines(kk, 0, ActiveNode + 1) Then
                            LimitLines(kk, 0, ActiveNode + 1) = LimitLines(kk, 0, ActiveNode)
                        End If
                        If ActiveNode < LimitNodeCount(kk) - 2 Then
                            If LimitLines(kk, 0, ActiveNode + 1) > LimitLines(kk, 0, ActiveNode + 2) Then
                                LimitLines(kk, 0, ActiveNode + 1) = LimitLines(kk, 0, ActiveNode + 2)
                                If LimitLines(kk, 0, ActiveNode) > LimitLines(kk, 0, ActiveNode + 1) Then
                                    LimitLines(kk, 0, ActiveNode) = LimitLines(kk, 0, ActiveNode + 1)
                                End If
                            End If
                        End If
                    End If
                End If
                For node = 0 To LimitNodeCount(kk) - 1
                    ' Single.MinValue marks an unset coordinate, and such nodes are neither joined
                    ' nor drawn.
                    If LimitLines(kk, 0, node) <> Single.MinValue AndAlso LimitLines(kk, 1, node) <> Single.MinValue Then
                        X = ScaleX(LimitLines(kk, 0, node))
                        ' Y is converted from the stored value using iUnits and 50 before scaling
                        ' to GraphBox.
                        Y = ScaleY(ConvertUnits(LimitLines(kk, 1, node), iUnits, 50), GraphBox)
                        If Y <= Int32.MaxValue Then
                            If node < LimitNodeCount(kk) - 1 Then
                                If LimitLines(kk, 0, node + 1) <> Single.MinValue AndAlso LimitLines(kk, 1, node + 1) <> Single.MinValue Then
                                    X1 = ScaleX(LimitLines(kk, 0, node + 1))
                                    Y1 = ScaleY(ConvertUnits(LimitLines(kk, 1, node + 1), iUnits, 50), GraphBox)
                                    ' If the next node's Y is out of range, Continue For also
                                    ' skips drawing this node's own marker.
                                    If Y1 > Int32.MaxValue Then Continue For
                                    If kk = 0 Then
                                        formGraphics.DrawLine(upperLinePen, X, Y, X1, Y1)
                                    Else
                                        formGraphics.DrawLine(lowerLinePen, X, Y, X1, Y1)

                                    End If
                                End If
                            End If
                            ' The active node is drawn as a 7x7 outline square, and every other
                            ' node as a 5x5 filled dot.
                            If ActiveLine = kk And ActiveNode = node Then
                                formGraphics.DrawRectangle(nodePen, X - 3, Y - 3, 7, 7)
                            Else
                                formGraphics.FillEllipse(nodeBrush, X - 2, Y - 2, 5, 5)
                            End If
                        End If
                    End If
                Next node
            End If
        Next kk
        nodePen.Dispose()
        nodeBrush.Dispose()
    End Sub

    Private Sub ReadLimitValues()
        Dim i As Int16
        Dim iflags As Integer
        Dim dData As Double

        Dim IsDispPlatform As Boolean
        ' Platform "D" shows the upper line when it has at least two points and skips the
        ' reference offset on upper magnitudes. Otherwise the flags value is tested with And 4.
        IsDispPlatform = (ExtractParameter("PLATFORM", -1, 1.0, "") = "D")

        iflags = CInt(rVal(ExtractParameter("LIM_LFLAGS_UP-1", -1, 1.0, "")))
        If IsDispPlatform Then
            iflags = CInt(rVal(ExtractParameter("LIM_NUMPTS_UP-1", -1, 1.0, "")))
            bShowLimitLines(0) = iflags >= 2
        Else
            bShowLimitLines(0) = (iflags And 4) <> 0
        End If
        iflags = CInt(rVal(ExtractParameter("LIM_LFLAGS_LO-1", -1, 1.0, "")))
        ' The lower line always uses the flags test.
        bShowLimitLines(1) = (iflags And 4) <> 0

        LimitNodeCount(0) = rVal(ExtractParameter("LIM_NUMPTS_UP-1", -1, 1.0, ""))

        ' Each line keeps at most 321 nodes.
        If LimitNodeCount(0) > 321 Then LimitNodeCount(0) = 321

        For i = 0 To LimitNodeCount(0) - 1
            Dim nodeSuffix As String
            nodeSuffix = Format(i, "")

            dData = rVal(ExtractParameter("LIM_FREQNC_UP" & nodeSuffix, -1, 1.0, ""))


            ' Frequencies above 100000 are divided by 1e9, so 1.5e9 becomes 1.5; smaller values
            ' are kept as read.
            If dData > 100000 Then
                dData = dData / 1000000000
            End If

            LimitLines(0, 0, i) = dData


            If IsDispPlatform = False Then
                dData = rVal(ExtractParameter("LIM_MAGNTD_UP" & nodeSuffix, -1, 1.0, "")) - RefLevelOffset
            Else
                dData = rVal(ExtractParameter("LIM_MAGNTD_UP" & nodeSuffix, -1, 1.0, ""))
            End If

            If Math.Abs(dData) > 1000 Then
                dData = dData / 1000
            End If

            ' After the divide-by-1000 step, a magnitude above 200 ends the line at this node. For
            ' example, -150000 becomes -150 and is kept, while 500000 becomes 500 and truncates
            ' LimitNodeCount to i.
            If Math.Abs(dData) > 200 Then
                LimitNodeCount(0) = i
                Exit For
            Else
                LimitLines(0, 1, i) = dData
            End If
        Next i
        LimitNodeCount(1) = rVal(ExtractParameter("LIM_NUMPTS_LO-1", -1, 1.0, ""))
        If LimitNodeCount(1) > 321 Then LimitNodeCount(1) = 321
        For i = 0 To LimitNodeCount(1) - 1
            Dim nodeSuffix As String
            nodeSuffix = Format(i, "")
            dData = rVal(ExtractParameter("LIM_FREQNC_LO" & nodeSuffix, -1, 1.0, ""))


            If dData > 100000 Then
                dData = dData / 1000000000
            End If
            LimitLines(1, 0, i) = dData

            ' Lower magnitudes always have RefLevelOffset subtracted, whatever the platform.
            dData = rVal(ExtractParameter("LIM_MAGNTD_LO" & nodeSuffix, -1, 1.0, "")) - RefLevelOffset

            If Math.Abs(dData) > 1000 Then
                dData = dData / 1000
            End If

            ' The same ±200 limit ends the lower line at the first node that falls outside it.
            If Math.Abs(dData) > 200 Then
                LimitNodeCount(1) = i
                Exit For
            Else
                LimitLines(1, 1, i) = dData
            End If
        Next i
    End Sub


End Class
