' Drives the graph-panel side of the analyzer view. It handles typed marker positions, mouse
' selection of a graph box, menu-driven peak and valley searches, color settings read from the
' registry, and the packing of marker flags into integers. Most routines share two pieces of
' state: MyData, which holds the active channel, the marker arrays and the frequency and distance
' axes, and the GraphBoxes array, which holds each box's plotted YData. A search works out a point
' range from marker positions and scans the active box's YData. It then moves a marker with
' SetMarker2Freq, switches the affected markers on and sets AutoRedraw.
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports ZalreRo.modPlots

Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl

#Region "#Variables and definitions"


    ''' <summary>
    ''' Delegate signature for a routine that takes a graph box by reference plus a flag, so the
    ''' target can change the caller's copy of the structure rather than a copy of its own.
    ''' </summary>
    Private Delegate Sub RaptorGraphScale(ByRef gBox As GraphBox, ByVal SetFromDefault As Boolean)

    ''' <summary>
    ''' Selects what mouse actions on the graph do; it is public, so other code can set it.
    ''' </summary>
    Public Enum MouseModes
        NoFunction
        Position
        Distance
        Zoom
        DragOverlay
    End Enum

    Private Enum MouseLocation
        Hidden
        InGraph
        InExpanded
        Outside
    End Enum

    ''' <summary>
    ''' Result type of BoxNumber; None means the click hit no graph box, so the click handler checks
    ''' the title areas instead.
    ''' </summary>
    Private Enum BoxTypes
        None
        Linear
        Smith
    End Enum

    ''' <summary>
    ''' GraphBox is a value type, so changes must go through the GraphBoxes array element itself, as
    ''' the click handler does; editing a copy held in a local variable leaves the array unchanged.
    ''' </summary>
    Public Structure GraphBox
        Dim GraphType As DrawModes
        Dim YData As Double()
        Dim ZData As Double() 'imaginary component of complex data
        Dim MaxX As Single
        Dim MinX As Single
        Dim MaxY As Single
        Dim MinY As Single
        Dim StepY As Single
        Dim DefStepY As Single
        Dim DefMaxX As Single
        Dim DefMinX As Single
        Dim DefMaxY As Single
        Dim DefMinY As Single
        ''' <summary>
        ''' Screen rectangle of the box, in the MyBox type.
        ''' </summary>
        Dim Location As MyBox
        Dim isActiveMeasurement As Boolean
        Dim channelNumber As Integer
        ''' <summary>
        ''' Limit-line node coordinates, kept next to a per-line node count in LimitNodeCount.
        ''' </summary>
        Dim LimitLines As Single(,,)
        Dim LimitNodeCount As Short()
        Dim bShowLowerLimit As Boolean
        Dim bShowUpperLimit As Boolean
        Dim SmithLimitLine1 As Single
        Dim SmithLimitLine2 As Single
        Dim bShowSmithLimitLines As Boolean
        Dim ActiveLine As Short
        Dim ActiveNode As Short
        Dim ActiveSmithLine As Short
        Dim UpperDefault As Single
        Dim LowerDefault As Single
    End Structure


    ''' <summary>
    ''' One marker slot: Point is an index into the data arrays that PeakSearch uses to bound its
    ''' range, and State is an integer of packed MarkerState flag bits.
    ''' </summary>
    Private Structure MarkerDef
        Dim Freq As Double
        Dim Point As Single
        Dim Power As Single
        Dim State As Integer
        Dim ChkBox As MyBox
    End Structure

    ''' <summary>
    ''' Measurement and display state of the view; arrays such as Freq, Distance and the S-parameter
    ''' components are indexed by data point.
    ''' </summary>
    Private Structure DataStructure
        Dim Name As String
        Dim iDrawComplexMode As DrawModes
        Dim iDrawComplexModeCH2 As DrawModes
        Dim ActiveChannel As Integer
        Dim OriginalActiveChannel As Integer
        Dim FieldMenuMode As Integer
        Dim DPlatform As Boolean
        ''' <summary>
        ''' When AppVersion is at or above MarkerAppVersionCutoff, a click on a box copies that
        ''' box's entry from MarkerList into Markers, DeltaMarkers and bDeltaActive.
        ''' </summary>
        Dim Markers As MarkerDef()
        Dim DeltaMarkers As MarkerDef()
        ''' <summary>
        ''' One MarkerClass per graph box, indexed by the same channel number as GraphBoxes.
        ''' </summary>
        Dim MarkerList As List(Of MarkerClass)
        Dim ActiveMarker As Short
        Dim bDeltaActive As Boolean
        Dim bSmithCoords As Boolean
        Dim SmithZoom As Single
        Dim SmithCenterX As Single
        Dim SmithCenterY As Single
        Dim S11Valid As Boolean
        Dim S21Valid As Boolean
        Dim S11Real As Double()
        Dim S11Img As Double()
        Dim S21Real As Double()
        Dim S21Img As Double()
        Dim Freq As Double()
        Dim ZeroSpan As Boolean
        Dim StartFreq As Single
        Dim DistanceStart As Single
        Dim DistanceStep As Single
        Dim DistUnits As DistanceUnits
        Dim Distance As Double()
        Dim Span As Single
        Dim Resolution As Integer
        Dim MeasurementFormat As String
        Dim MeasurementType As String
        Dim VVMRelative As Boolean
        Dim S11iRhoMag As Double()
        Dim S11DistReal As Double()
        Dim S11DistImg As Double()
        Dim S11DistStepReal As Double()
        Dim S11DistStepImg As Double()

    End Structure

    Private Sub txtMarkerEntry_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtMarkerEntry.KeyPress
        ' Enter commits the typed value only when a marker is active; every other key goes to the
        ' filter in the Else branch.
        If e.KeyChar = vbCr And MyData.ActiveMarker > -1 Then
            markerEntryKeypress = True
            Dim factor As Double = 1
            ' In distance modes with time units, the entered number is scaled by a factor built
            ' from the propagation-velocity parameter; in all other cases the factor stays 1.
            If MyData.iDrawComplexMode = DrawModes.DistRL Or MyData.iDrawComplexMode = DrawModes.DistSWR Then
                If DistUnits = DistanceUnits.Time Then
                    Dim lrVF As Single = rVal(ExtractParameter(TraceData, "PROP_VEL", ConversionTypes.VNACALPARAM, 0.001, ""))
                    ' A missing or non-positive velocity parameter falls back to 1, so the factor
                    ' never becomes zero or negative.
                    If lrVF <= 0 Then
                        lrVF = 1
                    End If
                    factor = 0.299792458 * lrVF
                End If
            End If
            Dim sng As Double
            ' Text that does not parse leaves the entry box open and unchanged, so the user can
            ' correct it.
            If Double.TryParse(txtMarkerEntry.Text, sng) Then
                Dim deltaValue As Double
                If MyData.bDeltaActive Then
                    ' In delta mode the text is an offset from marker 0, converted from the
                    ' displayed units before being added. The time-to-distance factor scales
                    ' only the offset.
                    deltaValue = ConvertBackTextEntryScaleFreq(CDbl(txtMarkerEntry.Text), MyData.iDrawComplexMode, lblUnits.Text, 3)
                    markerEntryKeypress = False
                    sng = MyData.Markers(0).Freq + deltaValue * factor
                Else
                    ' Outside delta mode the text is an absolute position, only scaled by the
                    ' factor; for example, with factor 1, typing 150 places the marker at 150.
                    sng = CSng(txtMarkerEntry.Text)
                    sng = sng * factor
                End If
                ' The -1 and 0 arguments differ from PeakSearch, which passes the active box's
                ' graph type and channel.
                SetMarker2Freq(CSng(sng), MyData.ActiveMarker, -1, 0)
                ' The helper text box is moved left by twice its own width, off the visible area,
                ' so it can take keyboard focus without being seen; the entry box can then be
                ' hidden.
                txtFocusShift.Left = -2 * txtFocusShift.Width
                txtFocusShift.Visible = True
                txtFocusShift.Focus()
                txtMarkerEntry.Visible = False : lblUnits.Visible = False
                ' Rebuilds the control so the moved marker is redrawn.
                SetUpControl()
            End If
        Else
            ' Digits pass through untouched; only non-digit keys are filtered here.
            If Not IsNumeric(e.KeyChar) Then
                ' A decimal separator is accepted only if the text does not already contain one; a
                ' second separator falls through to the final Else and is suppressed.
                If e.KeyChar = CultureDot And txtMarkerEntry.Text.IndexOf(CultureDot) = -1 Then
                ElseIf e.KeyChar = "-" And MyData.bDeltaActive = True Then

                    ' In delta mode a minus key flips the sign of the value already typed, so "12"
                    ' becomes "-12" and the caret moves to the end.
                    Dim flipValue As Single
                    ' When the box is empty or holds only "-", this condition fails, e.Handled
                    ' stays False, and the minus character is typed normally.
                    If String.IsNullOrEmpty(txtMarkerEntry.Text) = False AndAlso txtMarkerEntry.Text.Trim().Equals("-") = False AndAlso Single.TryParse(txtMarkerEntry.Text, flipValue) Then
                        txtMarkerEntry.Text = -flipValue
                        txtMarkerEntry.SelectionStart = txtMarkerEntry.Text.Length
                        e.Handled = True
                    End If
                ElseIf e.KeyChar = vbBack Then
                ElseIf e.KeyChar = Chr(27) Then
                    ' Escape cancels the entry: focus moves to the hidden helper box and the entry
                    ' box and units label are hidden, with no marker change.
                    txtFocusShift.Visible = True
                    txtFocusShift.Focus()
                    txtMarkerEntry.Visible = False : lblUnits.Visible = False
                Else
                    ' Any other non-digit key, such as letters, is swallowed.
                    e.Handled = True
                End If
            End If
        End If
    End Sub

    Private Sub txtFocusShift_KeyPress(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFocusShift.KeyPress
        ' Keys pressed while focus sits on the hidden helper box are passed on to SetTextEntry.
        SetTextEntry(e)
    End Sub

    Private Sub lblSmoothing_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblSmoothing.MouseMove
        NodeTip.Active = True
    End Sub

    Private Sub lblAperture_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles lblAperture.MouseMove
        NodeTip.Active = True
    End Sub

    Private Sub VNAView_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
        ' Any exception during box selection is swallowed by the empty Catch, so a bad index
        ' simply leaves the selection unchanged.
        IsResizing = False
        Try
            Dim boxType As BoxTypes
            ' BoxNumber returns the box index and reports through boxType whether the point lies
            ' in a box at all.
            Dim iBoxSelect = BoxNumber(e.X, e.Y, boxType)
            If Not boxType = SMCAAView.BoxTypes.None Then
                ' Clearing all four flags before setting one keeps exactly one box marked active.
                GraphBoxes(0).isActiveMeasurement = False
                GraphBoxes(1).isActiveMeasurement = False
                GraphBoxes(2).isActiveMeasurement = False
                GraphBoxes(3).isActiveMeasurement = False
                GraphBoxes(iBoxSelect).isActiveMeasurement = True
                ' On newer versions each box keeps its own marker set, so changing the active box
                ' also swaps MyData's markers; older versions share one marker set.
                If AppVersion >= MarkerAppVersionCutoff Then
                    MyData.Markers = MyData.MarkerList.Item(iBoxSelect).Markers
                    MyData.DeltaMarkers = MyData.MarkerList.Item(iBoxSelect).DeltaMarkers
                    MyData.bDeltaActive = MyData.MarkerList.Item(iBoxSelect).bDeltaActive
                End If
                MyData.ActiveChannel = iBoxSelect
                ' The limit-line menu checks are resynced to the newly active box.
                menuLowerLimit.Checked = GraphBoxes(MyData.ActiveChannel).bShowLowerLimit
                menuUpperLimit.Checked = GraphBoxes(MyData.ActiveChannel).bShowUpperLimit
                SetUpControl()
            Else
                ' Clicks outside any box are hit-tested against the title and subtitle rectangles,
                ' edges included, to open the matching editor.
                If e.X >= (titleBox.X) And e.X <= (titleBox.X + titleBox.Width) And e.Y >= (titleBox.Y) And e.Y <= (titleBox.Y + titleBox.Height) Then
                    TitleChange()
                End If
                If e.X >= (subTitleBox.X) And e.X <= (subTitleBox.X + subTitleBox.Width) And e.Y >= (subTitleBox.Y) And e.Y <= (subTitleBox.Y + subTitleBox.Height) Then
                    SubTitleChange()
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' The menu Tag holds two 1-based marker numbers as "A;B"; a Tag that fails to parse or has no
    ''' second part ends the call quietly.
    ''' </summary>
    Public Sub ValleyBetweenMarkerAMarkerB(ByVal sender As Object)
        Dim menuBottom As MenuItem = sender
        Dim StartNum As Integer = 0
        Dim StopNum As Integer = 0
        Try
            StartNum = Convert.ToInt32(Regex.Split(menuBottom.Tag.ToString(), ";")(0)) - 1
            StopNum = Convert.ToInt32(Regex.Split(menuBottom.Tag.ToString(), ";")(1)) - 1
        Catch ex As Exception
            Exit Sub
        End Try
        Dim iSearchMarker As Integer
        If Not StartNum = StopNum Then
            ' The result marker must differ from A and B. Tag "1;3" gives A=0, B=2 and selects
            ' marker 1. Tag "2;3" gives A=1, B=2 and selects marker 3. Tag "4;5" gives A=3, B=4,
            ' fails both tests and selects marker 2.
            If Not StopNum = StartNum + 1 AndAlso Not StartNum + 1 = 5 Then
                iSearchMarker = StartNum + 1
            ElseIf StopNum = StartNum + 1 AndAlso StopNum + 1 < 5 Then
                iSearchMarker = StopNum + 1
            Else
                If Not StartNum = 0 Then
                    iSearchMarker = StartNum - 1
                Else
                    iSearchMarker = StartNum
                End If
            End If
            ' The final True requests a valley search; PeakBetweenMarkerAMarkerB is identical
            ' apart from passing False.
            PeakSearch(iSearchMarker, True, StartNum, StopNum, True)
        End If
    End Sub

    ''' <summary>
    ''' Same Tag parsing and result-marker choice as ValleyBetweenMarkerAMarkerB, but searches for a
    ''' peak.
    ''' </summary>
    Public Sub PeakBetweenMarkerAMarkerB(ByVal sender As Object)
        Dim menuBottom As MenuItem = sender
        Dim StartNum As Integer = 0
        Dim StopNum As Integer = 0
        Try
            StartNum = Convert.ToInt32(Regex.Split(menuBottom.Tag.ToString(), ";")(0)) - 1
            StopNum = Convert.ToInt32(Regex.Split(menuBottom.Tag.ToString(), ";")(1)) - 1
        Catch ex As Exception
            Exit Sub
        End Try
        Dim iSearchMarker As Integer
        If Not StartNum = StopNum Then
            If Not StopNum = StartNum + 1 AndAlso Not StartNum + 1 = 5 Then
                iSearchMarker = StartNum + 1
            ElseIf StopNum = StartNum + 1 AndAlso StopNum + 1 < 5 Then
                iSearchMarker = StopNum + 1
            Else
                If Not StartNum = 0 Then
                    iSearchMarker = StartNum - 1
                Else
                    iSearchMarker = StartNum
                End If
            End If
            PeakSearch(iSearchMarker, True, StartNum, StopNum, False)
        End If
    End Sub

    ''' <summary>
    ''' The Tag is a 1-based marker number; the range arguments are ignored because the search is
    ''' not between markers.
    ''' </summary>
    Public Sub MarkerToValley(ByVal sender As Object)
        Dim menuBottom As MenuItem = sender
        PeakSearch(menuBottom.Tag - 1, False, 0, 0, True)
    End Sub

    Public Sub MarkerToPeak(ByVal sender As Object)
        Dim menuBottom As MenuItem = sender
        ' Like MarkerToValley but searching for a peak; the 0 and 1 range arguments are unused
        ' because boolBtwnMarkers is False.
        PeakSearch(menuBottom.Tag - 1, False, 0, 1, False)
    End Sub

    ''' <summary>
    ''' Fixed shortcut: marker index 0 to the peak of the whole trace.
    ''' </summary>
    Private Sub Marker1ToPeak_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PeakSearch(0, False, 0, 1, False)
    End Sub

#Region "PeakCode"


    ''' <summary>
    ''' Older versions set the flag through the SetMarkerState property, which is 1-based; newer
    ''' versions set IsOn on the active channel's MarkerClass entry.
    ''' </summary>
    Private Sub TurnMarkerOn(ByVal markerNumber As Integer)
        If AppVersion < MarkerAppVersionCutoff Then
            SetMarkerState(CShort(markerNumber + 1)) = True
        Else
            ' Only a marker that is currently off is changed; a marker already on is left alone.
            If MyData.MarkerList.Item(MyData.ActiveChannel).State(markerNumber).IsOn = False Then
                If AppVersion < MarkerAppVersionCutoff Then
                    MyData.Markers(markerNumber).State = (MyData.Markers(markerNumber).State And SMCAAView.MarkerState.VNA4_MKR_FLAG_ON_OFF)
                Else
                    MyData.MarkerList.Item(MyData.ActiveChannel).State(markerNumber).IsOn = True
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Finds the extreme YData value of the active box, either over the whole trace or strictly
    ''' between markers A and B, and moves marker iMarker to its frequency or distance.
    ''' </summary>
    Public Sub PeakSearch(ByVal iMarker As Integer, ByVal boolBtwnMarkers As Boolean, Optional ByVal iMarkerA As Integer = 0, Optional ByVal iMarkerB As Integer = 1, Optional ByVal SearchForValley As Boolean = False)
        Dim ii, ibottom As Integer
        Dim StartPoint As Integer = 0
        Dim EndPoint As Integer = 0
        Dim bottom As Double
        Dim CurrentFreq As Double = 0
        If boolBtwnMarkers = True Then
            ' When both markers sit at point 0 the whole trace is searched, and marker A is moved
            ' to the last point so the two no longer coincide.
            If MyData.Markers(iMarkerB).Point = MyData.Markers(iMarkerA).Point AndAlso MyData.Markers(iMarkerA).Point = 0 Then
                StartPoint = 0
                EndPoint = MyData.Freq.Length - 1
                MyData.Markers(iMarkerA).Point = EndPoint
            ElseIf MyData.Markers(iMarkerB).Point > MyData.Markers(iMarkerA).Point Then
                StartPoint = MyData.Markers(iMarkerA).Point + 1
                EndPoint = MyData.Markers(iMarkerB).Point - 1
                If EndPoint = -1 Then
                    EndPoint = MyData.Freq.Length - 1
                    MyData.Markers(iMarkerB).Point = EndPoint
                End If
            Else
                ' With the markers reversed the bounds swap: B at 5 and A at 30 gives points 6 to
                ' 29. If A is at 0 the end becomes the last point and A is moved there.
                StartPoint = MyData.Markers(iMarkerB).Point + 1
                EndPoint = MyData.Markers(iMarkerA).Point - 1
                If EndPoint = -1 Then
                    EndPoint = MyData.Freq.Length - 1
                    MyData.Markers(iMarkerA).Point = EndPoint
                End If
            End If
        Else
            StartPoint = 0
            EndPoint = MyData.Freq.Length - 1
        End If
        ' Graph types not listed in either Case scan nothing, so the marker goes to point 0.
        Select Case GraphBoxes(MyData.ActiveChannel).GraphType
            ' In these magnitude modes "valley" takes the largest YData value and "peak" the
            ' smallest, the reverse of the next Case; the ±100000 seeds mean values beyond them
            ' are never chosen.
            Case DrawModes.DistRL, DrawModes.CableLoss, DrawModes.ReturnLoss  '  Search for the smallest magnitude
                If SearchForValley Then
                    bottom = -100000
                Else
                    bottom = 100000
                End If
                For ii = StartPoint To EndPoint
                    If SearchForValley Then
                        If GraphBoxes(MyData.ActiveChannel).YData(ii) > bottom Then
                            bottom = GraphBoxes(MyData.ActiveChannel).YData(ii)
                            ibottom = ii
                        End If
                    Else
                        If GraphBoxes(MyData.ActiveChannel).YData(ii) < bottom Then
                            bottom = GraphBoxes(MyData.ActiveChannel).YData(ii)
                            ibottom = ii
                        End If
                    End If
                Next
            ' Here peak means largest and valley means smallest. Values 1.2, 3.5 and 2.0 put a
            ' peak at index 1 and a valley at index 0.
            Case DrawModes.Phase, DrawModes.DistSWR, DrawModes.VSWR
                If SearchForValley Then
                    bottom = 100000
                Else
                    bottom = -100000
                End If
                For ii = StartPoint To EndPoint

                    If SearchForValley Then
                        If GraphBoxes(MyData.ActiveChannel).YData(ii) < bottom Then
                            bottom = GraphBoxes(MyData.ActiveChannel).YData(ii)
                            ibottom = ii
                        End If
                    Else
                        If GraphBoxes(MyData.ActiveChannel).YData(ii) > bottom Then
                            bottom = GraphBoxes(MyData.ActiveChannel).YData(ii)
                            ibottom = ii
                        End If
                    End If
                Next
        End Select
        ' Distance modes on AppVersion 5 or later position the marker by the Distance axis; every
        ' other case uses Freq.
        If AppVersion < 5 OrElse ((Not GraphBoxes(MyData.ActiveChannel).GraphType = DrawModes.DistRL) And (Not GraphBoxes(MyData.ActiveChannel).GraphType = DrawModes.DistSWR)) Then
            CurrentFreq = MyData.Freq(ibottom)
        Else
            CurrentFreq = MyData.Distance(ibottom)
        End If
        ' The marker is placed by axis value, not by point index, and the value is narrowed to
        ' Single first.
        SetMarker2Freq(CSng(CurrentFreq), iMarker, GraphBoxes(MyData.ActiveChannel).GraphType, MyData.ActiveChannel)
        TurnMarkerOn(iMarker)
        ' A between-markers search also switches on both bounding markers so the searched range
        ' stays visible.
        If boolBtwnMarkers Then
            'If the user has selected GB New Peak Searches
            TurnMarkerOn(iMarkerA)
            TurnMarkerOn(iMarkerB)
        End If
        ' Flags the view for a redraw with the new marker position.
        AutoRedraw = True
    End Sub

#End Region

    Private Sub Marker1ToValley_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' Fixed shortcut: marker index 0 to the valley of the whole trace.
        PeakSearch(0, False, 0, 0, True)
    End Sub


    Private Sub menuEditOperatorName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEditOperatorName.Click
        OperatorNameChange()
    End Sub

    Private Sub menuEditTowerName_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEditTowerName.Click
        TowerNameChange()
    End Sub

    Private Sub menuSaveDataFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSaveDataFile.Click
        SaveFile(CurrentFileName)
    End Sub

    ''' <summary>
    ''' Each color is replaced only if its registry value exists; absent values keep their current
    ''' colors.
    ''' </summary>
    Private Sub ReadMarkerLimitColors()
        Dim regKey As Microsoft.Win32.RegistryKey
        ' Creating the subkey first guarantees that the read-only OpenSubKey on the next line
        ' finds it.
        regKey = Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\CYRIREX\CurrentApp")
        regKey = Microsoft.Win32.Registry.CurrentUser.OpenSubKey("Software\CYRIREX\CurrentApp", False)
        If Not regKey.GetValue("ActiveMarkerColor", Nothing) Is Nothing Then
            Dim sClr As String = regKey.GetValue("ActiveMarkerColor", ActiveMkrColor)
            ' Colors are stored as hex digits without a leading '#', which is added so
            ' ColorTranslator.FromHtml can parse them in HTML color notation.
            ActiveMkrColor = Drawing.ColorTranslator.FromHtml("#" & sClr)
        End If
        If Not regKey.GetValue("InActiveMarkerColor", Nothing) Is Nothing Then
            Dim sClr As String = regKey.GetValue("InActiveMarkerColor", InActiveMkrColor)
            InActiveMkrColor = Drawing.ColorTranslator.FromHtml("#" & sClr)
        End If
        If Not regKey.GetValue("UpperLimitLineColor", Nothing) Is Nothing Then
            Dim sClr As String = regKey.GetValue("UpperLimitLineColor", UpperLimitLineColor)
            UpperLimitLineColor = Drawing.ColorTranslator.FromHtml("#" & sClr)
        End If
        If Not regKey.GetValue("LowerLimitLineColor", Nothing) Is Nothing Then
            Dim sClr As String = regKey.GetValue("LowerLimitLineColor", LowerLimitLineColor)
            LowerLimitLineColor = Drawing.ColorTranslator.FromHtml("#" & sClr)
        End If
        If Not regKey.GetValue("TraceAColor", Nothing) Is Nothing Then
            Dim sClr As String = regKey.GetValue("TraceAColor", TraceAColor)
            TraceAColor = Drawing.ColorTranslator.FromHtml("#" & sClr)
        End If
        If Not regKey.GetValue("TraceBColor", Nothing) Is Nothing Then
            Dim sClr As String = regKey.GetValue("TraceBColor", TraceBColor)
            TraceBColor = Drawing.ColorTranslator.FromHtml("#" & sClr)
        End If
        If Not regKey.GetValue("TraceCColor", Nothing) Is Nothing Then
            Dim sClr As String = regKey.GetValue("TraceCColor", TraceCColor)
            TraceCColor = Drawing.ColorTranslator.FromHtml("#" & sClr)
        End If
        If Not regKey.GetValue("ChildWindowBackColor", Nothing) Is Nothing Then
            Dim sClr As String = regKey.GetValue("ChildWindowBackColor", ChildWindowBackClr)
            ChildWindowBackClr = Drawing.ColorTranslator.FromHtml("#" & sClr)
        End If
        If Not regKey.GetValue("ChangeGraphTextColor", Nothing) Is Nothing Then
            Dim sClr As String = regKey.GetValue("ChangeGraphTextColor", ChangeTextClr)
            ChangeTextClr = Drawing.ColorTranslator.FromHtml("#" & sClr)
        End If
        regKey.Close()
    End Sub


    Private TraceBColor As System.Drawing.Color
    Private TraceCColor As System.Drawing.Color
    ''' <summary>
    ''' Reloads the registry colors and then rebuilds the control so the new colors take effect; the
    ''' order matters because SetUpControl draws with the loaded values.
    ''' </summary>
    Public Sub SetMarkerColors()
        ReadMarkerLimitColors()
        SetUpControl()
    End Sub

    Private Sub menuSavePreset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSavePreset.Click
        SavePreset()
    End Sub

    Private Sub menuLoadPreset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuLoadPreset.Click
        LoadPreset()
    End Sub

    Private Sub menuSaveLimitLinePreset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSaveLimitLinePreset.Click
        SaveLimitLines()
    End Sub

    Private Sub menuLoadLimitLinePreset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuLoadLimitLinePreset.Click
        LoadLimitLinePreset()
    End Sub

#End Region

#Region "#MarkerState"


    ''' <summary>
    ''' Per-graph-box marker storage with eight regular and eight delta slots, each pairing a raw
    ''' MarkerDef with a decoded MarkerState.
    ''' </summary>
    Private Class MarkerClass


        Public State As MarkerState()
        Public DeltaState As MarkerState()
        Public Markers As MarkerDef()
        Public DeltaMarkers As MarkerDef()
        Public bDeltaActive As Boolean

        Public Sub Init()
            ' Init must run before the other methods, which index these arrays; upper bound 7
            ' gives indices 0 to 7.
            Markers = New MarkerDef(7) {}
            DeltaMarkers = New MarkerDef(7) {}
            bDeltaActive = False
            State = New MarkerState(7) {}
            DeltaState = New MarkerState(7) {}
            For item As Integer = 0 To State.Length - 1
                State(item) = New MarkerState()
            Next
            For dltmrkr As Integer = 0 To DeltaState.Length - 1
                DeltaState(dltmrkr) = New MarkerState()
            Next
        End Sub

        ''' <summary>
        ''' Decodes the packed State integer of one regular marker into MarkerState booleans,
        ''' creating the state object if it is missing.
        ''' </summary>
        Public Sub ProcessMarkerState(ByVal markerIndex As Integer)
            If State(markerIndex) Is Nothing Then
                State(markerIndex) = New MarkerState()
            End If
            ' Negative raw states are clamped to 0 so every flag decodes as False.
            If Markers(markerIndex).State < 0 Then
                Markers(markerIndex).State = 0
            End If
            ' Each flag is a separate bit tested with And; for example a raw state of &H50000
            ' decodes to IsOn and IsSelected but not IsDelta.
            State(markerIndex).IsOn = (Markers(markerIndex).State And MarkerState.VNA4_MKR_FLAG_ON_OFF) > 0
            State(markerIndex).IsDelta = (Markers(markerIndex).State And MarkerState.VNA4_MKR_FLAG_DELTA_MKR) > 0
            State(markerIndex).IsSelected = (Markers(markerIndex).State And MarkerState.VNA4_MKR_FLAG_SELECTED) > 0
        End Sub

        ''' <summary>
        ''' Same decoding as ProcessMarkerState, applied to the delta-marker slots.
        ''' </summary>
        Public Sub ProcessDeltaMarkerState(ByVal markerIndex As Integer)

            If DeltaState(markerIndex) Is Nothing Then
                DeltaState(markerIndex) = New MarkerState()
            End If

            If DeltaMarkers(markerIndex).State < 0 Then
                DeltaMarkers(markerIndex).State = 0
            End If
            DeltaState(markerIndex).IsOn = (DeltaMarkers(markerIndex).State And MarkerState.VNA4_MKR_FLAG_ON_OFF) > 0
            DeltaState(markerIndex).IsDelta = (DeltaMarkers(markerIndex).State And MarkerState.VNA4_MKR_FLAG_DELTA_MKR) > 0
            DeltaState(markerIndex).IsSelected = (DeltaMarkers(markerIndex).State And MarkerState.VNA4_MKR_FLAG_SELECTED) > 0

        End Sub

    End Class


    ''' <summary>
    ''' Holds the decoded flags of one marker and packs them back into the integer form through the
    ''' two value functions.
    ''' </summary>
    Private Class MarkerState
        ''' <summary>
        ''' Three distinct single bits, so they can be combined with Or and tested separately with
        ''' And.
        ''' </summary>
        Public Const VNA4_MKR_FLAG_ON_OFF As Integer = &H10000
        Public Const VNA4_MKR_FLAG_DELTA_MKR As Integer = &H20000
        Public Const VNA4_MKR_FLAG_SELECTED As Integer = &H40000

        ''' <summary>
        ''' Packs the flags for storage. An off marker packs to 0. An on marker always includes the
        ''' selected bit, whatever IsSelected holds, and also gets the delta bit when IsDelta is
        ''' set.
        ''' </summary>
        Public Function StateValue() As Integer
            Dim returnValue As Integer
            If IsOn Then
                If Not IsDelta Then
                    returnValue = VNA4_MKR_FLAG_ON_OFF Or VNA4_MKR_FLAG_SELECTED
                Else
                    returnValue = VNA4_MKR_FLAG_ON_OFF Or VNA4_MKR_FLAG_DELTA_MKR Or VNA4_MKR_FLAG_SELECTED
                End If
            End If
            Return returnValue
        End Function

        ''' <summary>
        ''' Returns the full on, delta and selected combination only when the marker is both on and
        ''' delta; otherwise it returns 0.
        ''' </summary>
        Public Function DeltaStateValue() As Integer
            Dim retValue As Integer
            If IsOn And IsDelta Then
                retValue = VNA4_MKR_FLAG_ON_OFF Or VNA4_MKR_FLAG_DELTA_MKR Or VNA4_MKR_FLAG_SELECTED
            End If
            Return retValue
        End Function

        Public Property IsOn As Boolean

        Public Property IsDelta As Boolean

        Public Property IsSelected As Boolean

    End Class

#End Region

End Class 'End Class SMCAAView
