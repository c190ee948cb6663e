' Edits the plot configuration: which graph types fill the four display slots, axis top and bottom
' limits, overlay files, smoothing, trace math, limit lines, marker style, distance units, font
' size and data-export options. The caller sets the shared fields (Captions, MenuMode, gBox,
' TraceMode, S11Valid, S21Valid and the rest) before the form is shown. On load, PlotSetup_Load
' copies shared state, module values, the adapter's graph limits and the GraphScales object into
' the controls. OK writes everything back and pushes limits to the adapter and scales, while
' Cancel only closes. CheckBoxes enforces the four-graph cap and must run before LoadTopBottom,
' which copies checkbox Enabled states onto the limit text boxes.
Imports ZalreRo.modPlots
Imports Microsoft.Win32

Public Class PlotSetup

    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Four display slots, each holding a DrawModes value; bttnOk_Click clears them to 0 and fills
    ''' them in a fixed priority order, and AnyBox reads them to tick the checkboxes on load.
    ''' </summary>
    Friend Shared gBox(3) As Integer
    Friend Shared CurrentFile As String
    ''' <summary>
    ''' Indexed by MenuMode and a caption column; an empty caption hides the matching checkbox, so
    ''' the caller's table decides which graph types are offered in each menu mode.
    ''' </summary>
    Friend Shared Captions(,) As String
    Friend Shared MenuMode As Integer
    ''' <summary>
    ''' The currently drawn trace: its checkbox is shown bold, and CheckBoxes compares it against
    ''' the DrawModes ordering to decide which groups of checkboxes may be enabled.
    ''' </summary>
    Friend Shared TraceMode As DrawModes = DrawModes.Unknown
    Friend Shared DistUnits As DistanceUnits = DistanceUnits.Meters
    ''' <summary>
    ''' Validity flags that, together with TraceMode, gate the reflection, distance and transmission
    ''' checkbox groups in CheckBoxes.
    ''' </summary>
    Friend Shared S11Valid As Boolean
    Friend Shared S21Valid As Boolean
    Friend Shared iMarkerType As Integer
    ''' <summary>
    ''' Below 5, the reflection checkboxes also require S11Enabled; CheckBoxes re-derives this value
    ''' from TraceData on every call.
    ''' </summary>
    Friend Shared AppVersion As Double = 0
    ''' <summary>
    ''' Round-trips through cmboTextSize: load maps the size to an index and OK maps the index back,
    ''' so sizes outside 7 to 10 return as 14 (for above 10) or 7 (for below 8).
    ''' </summary>
    Friend Shared iFontSize As Short = 9
    Friend Shared bShowMarkerTable As Boolean = False
    Friend Shared bSnaptoPoint As Boolean = True
    Friend Shared bTraceSmoothing As Boolean = False
    Friend Shared bWeightedAverage As Boolean = False
    Friend Shared bTraceMath As Boolean = False
    Friend Shared iTraceMathMode As Integer = 0
    Friend Shared bShowGhostTrace As Boolean = True
    Friend Shared bInvertJPEG As Boolean = False
    ''' <summary>
    ''' Percentage shown in txtSmoothing; txtSmoothing_LostFocus keeps the typed value within 0 to
    ''' 100.
    ''' </summary>
    Friend Shared SmoothingPercent As Single = 1
    ''' <summary>
    ''' Stored as a fraction of the spinner value: the spinner shows it multiplied by 100, so 5
    ''' appears as 500 (clipped to the spinner range), and OK divides by 100 again.
    ''' </summary>
    Friend Shared ApertureValue As Single = 5
    Friend Shared TraceData As String

    ''' <summary>
    ''' Fixed array up to OverlayUBound; an entry with a blank name is unused. Entries line up by
    ''' index with listOverlays, which holds at most five files.
    ''' </summary>
    Friend Shared Overlays(OverlayUBound) As OverlayStructure
    Friend Shared bShowUpperLimt As Boolean = False
    Friend Shared bShowLowerLimt As Boolean = False
    Friend Shared UpperLimit As Single = 0
    Friend Shared LowerLimit As Single = 0
    ''' <summary>
    ''' Counts of limit-line nodes; the reset buttons zero them immediately, so the reset stays in
    ''' effect even if the dialog is later cancelled.
    ''' </summary>
    Friend Shared iUpperNodeCount As Integer = 0
    Friend Shared iLowerNodeCount As Integer = 0

    ''' <summary>
    ''' Holds the axis limits for VSWR, return loss, phase, cable loss and the distance graphs,
    ''' passed as text and read back through GetGraphTop and GetGraphBottom with index 0.
    ''' </summary>
    Private adapter As Raptor.RaptorDataAdapter
    ''' <summary>
    ''' Holds the group-delay and two-port limits; group delay and two-port phase are stored at 1000
    ''' times the value shown in the text boxes.
    ''' </summary>
    Private sphScales As ZalreRo.SuperH.GraphScales
    Public Sub New(ByVal dataAdapter As Raptor.RaptorDataAdapter, _
    ByVal sphScales As ZalreRo.SuperH.GraphScales)
        MyBase.New()
        InitializeComponent()
        ' Both references are kept for the form's lifetime, because OK writes limits into these
        ' same objects rather than returning them.
        Me.adapter = dataAdapter
        Me.sphScales = sphScales
    End Sub

    Private Sub PlotSetup_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Dim FontBold As Font
        Dim FontPlain As Font
        Dim I As Integer

        'Load Data
        chkVSWR.Text = Replace(Captions(MenuMode, 5), " Reflection", "")
        ' Each caption loses its " Reflection" suffix for display, so a caption such as "VSWR
        ' Reflection" shows as "VSWR". The > "" test is true for any non-empty caption, so a
        ' checkbox is visible only when its Captions column has text; the matching limit label
        ' takes the same text.
        chkVSWR.Visible = Captions(MenuMode, 5) > ""
        lblVSWR.Text = chkVSWR.Text

        chkRL.Text = Replace(Captions(MenuMode, 4), " Reflection", "")
        chkRL.Visible = Captions(MenuMode, 4) > ""
        lblRL.Text = chkRL.Text

        chkSmith.Text = Replace(Captions(MenuMode, 1), " Reflection", "")
        chkSmith.Visible = Captions(MenuMode, 1) > ""

        chkMilliRho.Text = Replace(Captions(MenuMode, 17), " Reflection", "")
        chkMilliRho.Visible = Captions(MenuMode, 17) > ""

        chkPhase.Text = Replace(Captions(MenuMode, 7), " Reflection", "")
        chkPhase.Visible = Captions(MenuMode, 7) > ""
        lblPhase.Text = chkPhase.Text

        chkMag.Text = Replace(Captions(MenuMode, 8), " Reflection", "")
        chkMag.Visible = Captions(MenuMode, 8) > ""

        chkCL.Text = Replace(Captions(MenuMode, 6), " Reflection", "")
        chkCL.Visible = Captions(MenuMode, 6) > ""
        lblCL.Text = chkCL.Text

        chkGroupDelay.Text = Replace(Captions(MenuMode, 10), " Reflection", "")
        chkGroupDelay.Visible = Captions(MenuMode, 10) > ""
        lblGroupDelay.Text = chkGroupDelay.Text

        chkDTFRL.Text = Replace(Captions(MenuMode, 11), " Reflection", "")
        chkDTFRL.Visible = Captions(MenuMode, 11) > ""
        lblDTFRL.Text = chkDTFRL.Text

        chkDTFSWR.Text = Replace(Captions(MenuMode, 12), " Reflection", "")
        chkDTFSWR.Visible = Captions(MenuMode, 12) > ""
        lblDTFSWR.Text = chkDTFSWR.Text

        ' Two-port captions lose " Transmission" instead of " Reflection"; the column numbers are
        ' fixed per graph type and must match the caller's Captions table.
        chk2Gain.Text = Replace(Captions(MenuMode, 13), " Transmission", "")
        chk2Gain.Visible = Captions(MenuMode, 13) > ""
        lbl2Gain.Text = chk2Gain.Text

        chk2Phase.Text = Replace(Captions(MenuMode, 14), " Transmission", "")
        chk2Phase.Visible = Captions(MenuMode, 14) > ""
        lbl2Phase.Text = chk2Phase.Text

        chk2Mag.Text = Replace(Captions(MenuMode, 15), " Transmission", "")
        chk2Mag.Visible = Captions(MenuMode, 15) > ""

        chk2GroupDelay.Text = Replace(Captions(MenuMode, 18), " Transmission", "")
        chk2GroupDelay.Visible = Captions(MenuMode, 18) > ""
        lbl2GroupDelay.Text = chk2GroupDelay.Text

        ' A box is ticked when any of the four slots holds its mode, so the graphs saved by the
        ' previous OK reappear here.
        chkVSWR.Checked = AnyBox(DrawModes.VSWR)
        chkRL.Checked = AnyBox(DrawModes.ReturnLoss)
        chkSmith.Checked = AnyBox(DrawModes.Smith)
        chkMilliRho.Checked = AnyBox(DrawModes.milliRho)
        chkPhase.Checked = AnyBox(DrawModes.Phase)
        chkMag.Checked = AnyBox(DrawModes.Rho)
        chkCL.Checked = AnyBox(DrawModes.CableLoss)
        chkGroupDelay.Checked = AnyBox(DrawModes.GroupDelay)
        chkDTFRL.Checked = AnyBox(DrawModes.DistRL)
        chkDTFSWR.Checked = AnyBox(DrawModes.DistSWR)
        chk2Gain.Checked = AnyBox(DrawModes.TwoPortGain)
        chk2Phase.Checked = AnyBox(DrawModes.TwoPortPhase)
        chk2Mag.Checked = AnyBox(DrawModes.TwoPortRho)
        chk2GroupDelay.Checked = AnyBox(DrawModes.TwoPortGroupDelay)
        ' s2pMode 0, 1 and 2 select RI, MA and DB; any other value leaves all three unticked.
        chkXports2pRI.Checked = (s2pMode = 0)
        chkXports2pMA.Checked = (s2pMode = 1)
        chkXports2pDB.Checked = (s2pMode = 2)
        Radio50Ohms.Checked = (s2pImpedence = "50")
        Radio75Ohms.Checked = (s2pImpedence = "75")

        ' Maps the stored font size to a combo index: above 10 gives 0, 10 gives 1, 9 gives 2, 8
        ' gives 3 and below 8 gives 4. The inverse mapping is in bttnOk_Click.
        Select Case iFontSize
            Case Is > 10
                cmboTextSize.SelectedIndex = 0
            Case 10
                cmboTextSize.SelectedIndex = 1
            Case 9
                cmboTextSize.SelectedIndex = 2
            Case 8
                cmboTextSize.SelectedIndex = 3
            Case Is < 8
                cmboTextSize.SelectedIndex = 4
        End Select


        RadioMarkerTriangle.Checked = (iMarkerType = MarkerTypes.Triangle)
        RadioMarkerLine.Checked = (iMarkerType = MarkerTypes.Line)


        RadioMeters.Checked = (DistUnits = DistanceUnits.Meters)
        RadioFeet.Checked = (DistUnits = DistanceUnits.Feet)
        RadioTime.Checked = (DistUnits = DistanceUnits.Time)

        ' Only overlays with a non-blank trimmed name are listed, each keeping its show flag as
        ' its checked state, so gaps in the array close up when OK renumbers them.
        For I = 0 To OverlayUBound
            If (Overlays(I).Name.Trim > "") Then
                listOverlays.Items.Add(Overlays(I).Name.Trim, Overlays(I).bShowOverlay)
            End If
        Next I

        chkMarkerTable.Checked = bShowMarkerTable

        chkUpperLimit.Checked = bShowUpperLimt
        chkLowerLimit.Checked = bShowLowerLimt
        ' Limits are shown with two decimals, so 3.456 appears as 3.46 and is saved back in that
        ' rounded form.
        txtUpperLimit.Text = UpperLimit.ToString("#0.00")
        txtLowerLimit.Text = LowerLimit.ToString("#0.00")

        txtSmoothing.Text = SmoothingPercent.ToString
        ' Enabled is taken from chkSmoothing before it is set from bTraceSmoothing; if that
        ' assignment changes the value, chkSmoothing_CheckedChanged fires and brings both
        ' dependent boxes back in line.
        chkGhostTrace.Enabled = chkSmoothing.Checked
        chkGhostTrace.Checked = bShowGhostTrace
        chkSmoothing.Checked = bTraceSmoothing
        ' The scroll bar rests at 0; VScrollSmoothing_Scroll resets it there after every move.
        VScrollSmoothing.Value = 0

        chkWeightAverage.Enabled = chkSmoothing.Checked
        chkWeightAverage.Checked = bWeightedAverage
        chkTraceMath.Checked = bTraceMath
        ' Abs and Mod 4 keep the index within 0 to 3 whatever value is stored; for example, -5
        ' becomes 1.
        cmboTraceMath.SelectedIndex = Math.Abs(iTraceMathMode) Mod 4

        'Set the font weight for the current trace
        FontPlain = New Font(chkVSWR.Font, FontStyle.Regular)
        FontBold = New Font(chkVSWR.Font, FontStyle.Bold)


        ' Only the checkbox for the current TraceMode is bold, and every listed box is reset to
        ' plain so no earlier bold state lingers.
        If (TraceMode = DrawModes.VSWR) Then chkVSWR.Font = FontBold Else chkVSWR.Font = FontPlain
        If (TraceMode = DrawModes.ReturnLoss) Then chkRL.Font = FontBold Else chkRL.Font = FontPlain
        If (TraceMode = DrawModes.CableLoss) Then chkCL.Font = FontBold Else chkCL.Font = FontPlain
        If (TraceMode = DrawModes.GroupDelay) Then chkGroupDelay.Font = FontBold Else chkGroupDelay.Font = FontPlain
        If (TraceMode = DrawModes.Smith) Then chkSmith.Font = FontBold Else chkSmith.Font = FontPlain
        If (TraceMode = DrawModes.milliRho) Then chkMilliRho.Font = FontBold Else chkMilliRho.Font = FontPlain
        If (TraceMode = DrawModes.Phase) Then chkPhase.Font = FontBold Else chkPhase.Font = FontPlain
        If (TraceMode = DrawModes.DistRL) Then chkDTFRL.Font = FontBold Else chkDTFRL.Font = FontPlain
        If (TraceMode = DrawModes.DistSWR) Then chkDTFSWR.Font = FontBold Else chkDTFSWR.Font = FontPlain
        If (TraceMode = DrawModes.TwoPortGain) Then chk2Gain.Font = FontBold Else chk2Gain.Font = FontPlain
        If (TraceMode = DrawModes.TwoPortPhase) Then chk2Phase.Font = FontBold Else chk2Phase.Font = FontPlain
        If (TraceMode = DrawModes.TwoPortGroupDelay) Then chk2GroupDelay.Font = FontBold Else chk2GroupDelay.Font = FontPlain

        'Exporting Data
        chkXportMarkers.Checked = XPortMarkers
        chkXportS11MP.Checked = XPortS11MP
        chkXportS11RI.Checked = XPortS11RI
        chkXportS21MP.Checked = XPortS21MP
        chkXportS21RI.Checked = XPortS21RI
        chkXportData.Checked = XPortData
        chkXportDeviceInfo.Checked = XPortDeviceInfo
        chkXportLimits.Checked = XPortLimits
        chkXportSetup.Checked = XPortSetup
        ' The spinner value is clipped to its own Minimum and Maximum first, because assigning an
        ' out-of-range Value to a NumericUpDown throws ArgumentOutOfRangeException.
        Dim aperture As Single = ApertureValue * 100
        If aperture < ApertureUpDown.Minimum Then aperture = ApertureUpDown.Minimum
        If aperture > ApertureUpDown.Maximum Then aperture = ApertureUpDown.Maximum
        ApertureUpDown.Value = aperture

        ' CheckBoxes must run before LoadTopBottom, which copies each checkbox's Enabled state
        ' onto its limit text boxes.
        CheckBoxes()
        LoadTopBottom()
        bAutoScaleOff = False
    End Sub

    Private Sub PlotSetup_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Runs on every close, whether by OK, Cancel or the window button, so the selected tab is
        ' remembered for the next opening.
        ActiveTabPage = PlotTabControl.SelectedIndex
    End Sub

    ''' <summary>
    ''' Nothing is written back here, but overlay-list edits live only in the list box and are
    ''' discarded, while node-count resets and changes made during scrolling have already touched
    ''' shared state.
    ''' </summary>
    Private Sub bttnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bttnCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Commits every control to shared state, the adapter and the scales. A non-numeric limit entry
    ''' makes CSng throw here before the later settings are saved or the form is closed.
    ''' </summary>
    Private Sub bttnOk_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bttnOk.Click
        Dim I, J As Integer

        'Set Graphing Boundaries
        J = 0
        ' The slots are cleared and then filled in a fixed priority order, not the order of
        ' clicking. For example, with VSWR, Smith and 2Gain ticked, gBox becomes VSWR, Smith,
        ' TwoPortGain, 0. The first four tests need no J < 4 guard because J is at most 3 before
        ' them; CheckBoxes disables unticked boxes once four are ticked.
        For I = 0 To 3
            gBox(I) = 0
        Next I

        If (chkVSWR.Checked = True) Then
            gBox(J) = DrawModes.VSWR
            J += 1
        End If

        If (chkRL.Checked = True) Then
            gBox(J) = DrawModes.ReturnLoss
            J += 1
        End If

        If (chkPhase.Checked = True) Then
            gBox(J) = DrawModes.Phase
            J += 1
        End If

        If (chkMag.Checked = True) Then
            gBox(J) = DrawModes.Rho
            J += 1
        End If

        If (chkSmith.Checked = True And J < 4) Then
            gBox(J) = DrawModes.Smith
            J += 1
        End If

        If (chkMilliRho.Checked = True And J < 4) Then
            gBox(J) = DrawModes.milliRho
            J += 1
        End If

        If (chkCL.Checked = True And J < 4) Then
            gBox(J) = DrawModes.CableLoss
            J += 1
        End If

        If (chkGroupDelay.Checked = True And J < 4) Then
            gBox(J) = DrawModes.GroupDelay
            J += 1
        End If

        If (chkDTFRL.Checked = True And J < 4) Then
            gBox(J) = DrawModes.DistRL
            J += 1
        End If


        If (chkDTFSWR.Checked = True And J < 4) Then
            gBox(J) = DrawModes.DistSWR
            J += 1
        End If

        If (chk2Phase.Checked = True And J < 4) Then
            gBox(J) = DrawModes.TwoPortPhase
            J += 1
        End If

        If (chk2Mag.Checked = True) Then
            gBox(J) = DrawModes.TwoPortRho
            J += 1
        End If

        If (chk2Gain.Checked = True And J < 4) Then
            gBox(J) = DrawModes.TwoPortGain
            J += 1
        End If

        If (chk2GroupDelay.Checked = True And J < 4) Then
            gBox(J) = DrawModes.TwoPortGroupDelay
            J += 1
        End If

        With adapter.Appendix
            For I = 0 To OverlayUBound
                If (I < listOverlays.Items.Count) Then
                    Overlays(I).Name = CStr(listOverlays.Items.Item(I))
                    Overlays(I).bShowOverlay = listOverlays.CheckedItems.Contains(listOverlays.Items.Item(I))
                    .SetOverlayValue(I, Overlays(I).Name)
                    .ShowOverlay(I, Overlays(I).bShowOverlay)
                Else
                    Overlays(I).Name = ""
                    Overlays(I).bShowOverlay = False
                End If
            Next I
        End With

        'Set Graph Boundaries
        adapter.SetGraphTop(0, Raptor.GraphType.SWR, CSng(txtVSWRTop.Text.Trim).ToString("#0.0000", nfi))
        ' Each limit is parsed with CSng and reformatted with four decimals using nfi before the
        ' adapter receives it as text. A value that CSng cannot parse throws InvalidCastException,
        ' and every later step is skipped.
        adapter.SetGraphBottom(0, Raptor.GraphType.SWR, CSng(txtVSWRBottom.Text.Trim).ToString("#0.0000", nfi))


        adapter.SetGraphTop(0, Raptor.GraphType.ReturnLoss, CSng(txtRLTop.Text.Trim).ToString("#0.0000", nfi))
        adapter.SetGraphBottom(0, Raptor.GraphType.ReturnLoss, CSng(txtRLBottom.Text.Trim).ToString("#0.0000", nfi))

        adapter.SetGraphTop(0, Raptor.GraphType.Phase, CSng(txtPhaseTop.Text.Trim).ToString("#0.0000", nfi))
        adapter.SetGraphBottom(0, Raptor.GraphType.Phase, CSng(txtPhaseBottom.Text.Trim).ToString("#0.0000", nfi))

        adapter.SetGraphTop(0, Raptor.GraphType.CableLoss, CSng(txtCLTop.Text.Trim).ToString("#0.0000", nfi))
        adapter.SetGraphBottom(0, Raptor.GraphType.CableLoss, CSng(txtCLBottom.Text.Trim).ToString("#0.0000", nfi))

        ' Group delay is stored at 1000 times the displayed value, the inverse of the 0.001 factor
        ' in LoadTopBottom; for example, 2.5 entered becomes 2500.
        sphScales.GD_S11_MAG_TOP = 1000 * CSng(txtGDTop.Text.Trim)
        sphScales.GD_S11_MAG_BOTTOM = 1000 * CSng(txtGDBottom.Text.Trim)

        adapter.SetGraphTop(0, Raptor.GraphType.DTFReturnLoss, CSng(txtDTFRLTop.Text.Trim).ToString("#0.0000", nfi))
        adapter.SetGraphBottom(0, Raptor.GraphType.DTFReturnLoss, CSng(txtDTFRLBottom.Text.Trim).ToString("#0.0000", nfi))

        adapter.SetGraphTop(0, Raptor.GraphType.DistSWR, CSng(txtDTFSWRTop.Text.Trim).ToString("#0.0000", nfi))
        adapter.SetGraphBottom(0, Raptor.GraphType.DistSWR, CSng(txtDTFSWRBottom.Text.Trim).ToString("#0.0000", nfi))

        ' Two-port gain is stored without scaling, unlike the phase and group-delay scales next to
        ' it.
        sphScales.IG_MAG_TOP = CSng(txt2GainTop.Text.Trim)
        sphScales.IG_MAG_BOTTOM = CSng(txt2GainBottom.Text.Trim)

        sphScales.IG_PHASE_TOP = 1000 * CSng(txt2PhaseTop.Text.Trim)
        sphScales.IG_PHASE_BOTTOM = 1000 * CSng(txt2PhaseBottom.Text.Trim)

        sphScales.GD_S21_MAG_TOP = 1000 * CSng(txt2GDTop.Text.Trim)
        sphScales.GD_S21_MAG_BOTTOM = 1000 * CSng(txt2GDBottom.Text.Trim)

        'Set Group Delay Aperature
        ApertureValue = ApertureUpDown.Value / 100
        ' The spinner's hundredths become the stored fraction, so 250 becomes 2.5, which is passed
        ' to the adapter for index 0.
        adapter.SetGroupDelayAperature(0, ApertureValue)

        'Set Font Size
        If (cmboTextSize.SelectedIndex = 0) Then
            ' Index 0 means 14; the other indexes give 11 minus the index, so 1 to 4 become 10, 9,
            ' 8 and 7, matching the load mapping.
            iFontSize = 14
        Else
            iFontSize = 11 - cmboTextSize.SelectedIndex
        End If

        'Misc Options
        bShowMarkerTable = chkMarkerTable.Checked

        'Show Limit Lines
        bShowUpperLimt = chkUpperLimit.Checked
        bShowLowerLimt = chkLowerLimit.Checked
        ' The text is converted implicitly to Single, so text that cannot be parsed throws here,
        ' and the remaining settings are not saved.
        UpperLimit = txtUpperLimit.Text
        LowerLimit = txtLowerLimit.Text

        'Show Smoothing
        bTraceSmoothing = chkSmoothing.Checked
        ' Saved as typed; txtSmoothing_LostFocus, if it has run, has already limited it to 0 to
        ' 100.
        SmoothingPercent = txtSmoothing.Text
        ' The ghost trace is saved as on only while smoothing is on, whatever its own checkbox
        ' shows.
        bShowGhostTrace = chkGhostTrace.Checked And bTraceSmoothing
        bWeightedAverage = chkWeightAverage.Checked

        'Show Trace Math
        If chkTraceMath.Checked = True Then
            ' When trace math is off, only the flag is cleared, and the previous mode index is
            ' kept for the next time it is switched on.
            iTraceMathMode = cmboTraceMath.SelectedIndex
            bTraceMath = True
        Else
            bTraceMath = False
        End If

        'Markers
        If RadioMarkerLine.Checked Then
            iMarkerType = MarkerTypes.Line
        Else
            iMarkerType = MarkerTypes.Triangle
        End If
        ' The subkey is opened for writing under the current user; OpenSubKey returns Nothing when
        ' the key is absent, and SetValue then throws NullReferenceException.
        Dim key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\CYRIREX\CurrentApp", True)
        ' The registry value is 0 for line markers and 1 for triangle markers, the opposite order
        ' from the radio checks above.
        key.SetValue("Marker Type", IIf(iMarkerType = MarkerTypes.Line, 0, 1))
        ' Flush, not Close: under Mono, closing this second writable handle marks the view's key deleted.
        key.Flush()

        'Distance Units
        If RadioTime.Checked = True Then
            ' Time wins over Feet, and Meters is the fallback when no radio button is checked.
            DistUnits = DistanceUnits.Time
        ElseIf RadioFeet.Checked = True Then
            DistUnits = DistanceUnits.Feet
        Else
            DistUnits = DistanceUnits.Meters
        End If

        'Setup data files for exporting
        s2pMode = -chkXports2pMA.Checked - 2 * chkXports2pDB.Checked
        ' If neither impedance radio is checked, the previous s2pImpedence value is kept.
        If (Radio50Ohms.Checked) Then s2pImpedence = "50"
        If (Radio75Ohms.Checked) Then s2pImpedence = "75"

        ' These flags are copied without any check, so the data sub-options are saved even while
        ' chkXportData has them disabled.
        XPortDeviceInfo = chkXportDeviceInfo.Checked
        XPortSetup = chkXportSetup.Checked
        XPortMarkers = chkXportMarkers.Checked
        XPortLimits = chkXportLimits.Checked
        XPortData = chkXportData.Checked
        XPortS11MP = chkXportS11MP.Checked
        XPortS11RI = chkXportS11RI.Checked
        XPortS21MP = chkXportS21MP.Checked
        XPortS21RI = chkXportS21RI.Checked

        Me.Close()

    End Sub

    ''' <summary>
    ''' Each graph checkbox click recounts the ticked boxes so that the four-slot cap and the mode
    ''' gating are applied again at once.
    ''' </summary>
    Private Sub chk2Phase_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chk2Phase.Click
        CheckBoxes()
    End Sub
    Private Sub chk2Gain_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chk2Gain.Click
        CheckBoxes()
    End Sub
    Private Sub chkCL_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkCL.Click
        CheckBoxes()
    End Sub
    Private Sub chkDTFRL_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkDTFRL.Click
        CheckBoxes()
    End Sub
    Private Sub chkDTFSWR_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkDTFSWR.Click
        CheckBoxes()
    End Sub
    Private Sub chkPhase_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkPhase.Click
        CheckBoxes()
    End Sub
    Private Sub chkRL_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkRL.Click
        CheckBoxes()
    End Sub
    Private Sub chkSmith_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkSmith.Click
        CheckBoxes()
    End Sub
    Private Sub chkVSWR_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkVSWR.Click
        CheckBoxes()
    End Sub
    Private Sub chkTraceMath_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkTraceMath.Click
        CheckBoxes()
    End Sub
    ''' <summary>
    ''' Weighted averaging and the ghost trace only apply to smoothed traces, so they are greyed out
    ''' while smoothing is off.
    ''' </summary>
    Private Sub chkSmoothing_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkSmoothing.CheckedChanged
        chkGhostTrace.Enabled = chkSmoothing.Checked
        chkWeightAverage.Enabled = chkSmoothing.Checked
    End Sub
    Private Sub txtSmoothing_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
        If Not (CStr(e.KeyChar) >= "0" Or CStr(e.KeyChar) <= "9" Or e.KeyChar = ControlChars.Tab) Then
            e.Handled = True
        End If
    End Sub
    ''' <summary>
    ''' CSng truncates nothing here: assigning to an Integer rounds (banker's rounding), then Abs
    ''' and Mod 101 give 0 to 100. For example, "150.6" becomes 151 and then 50, and the scroll bar
    ''' is set to 101 - 50 = 51. Non-numeric text throws in CSng.
    ''' </summary>
    Private Sub txtSmoothing_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
        Dim iTemp As Integer

        iTemp = CSng(txtSmoothing.Text)
        iTemp = Math.Abs(iTemp) Mod 101
        txtSmoothing.Text = iTemp.ToString
        VScrollSmoothing.Value = 101 - CSng(txtSmoothing.Text)
    End Sub
    Private Sub bttnAddOverlay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bttnAddOverlay.Click
        ' EnableButtons afterwards re-checks the five-overlay cap, since a file may have just been
        ' added.
        ShowNewFileDialog()
        EnableButtons()
    End Sub

    Private Sub bttnRemoveOverlay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bttnRemoveOverlay.Click
        ' Only reachable with a selection, because EnableButtons disables this button when
        ' SelectedIndex is -1.
        listOverlays.Items.RemoveAt(listOverlays.SelectedIndex)
        EnableButtons()
    End Sub
    Private Sub bttnUpOverlay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bttnUpOverlay.Click
        Dim iIndex As Integer
        Dim Node As Object

        ' The selected item swaps places with the one above it; index 0 has nothing above, so
        ' nothing happens.
        If (listOverlays.SelectedIndex > 0) Then
            iIndex = listOverlays.SelectedIndex
            Node = listOverlays.Items(iIndex)
            listOverlays.Items(iIndex) = listOverlays.Items(iIndex - 1)
            listOverlays.Items(iIndex - 1) = Node
        End If
        EnableButtons()
    End Sub

    Private Sub bttnDownOverlay_Click(ByVal sender As Object, ByVal e As EventArgs) Handles bttnDownOverlay.Click
        Dim iIndex As Integer
        Dim Node As Object

        iIndex = listOverlays.SelectedIndex
        ' Needs a selection (not -1) that is not the last item, so index + 1 is always inside the
        ' list.
        If (iIndex < listOverlays.Items.Count - 1) And (iIndex > -1) Then
            Node = listOverlays.Items(iIndex)
            listOverlays.Items(iIndex) = listOverlays.Items(iIndex + 1)
            listOverlays.Items(iIndex + 1) = Node
        End If
        EnableButtons()
    End Sub
    ''' <summary>
    ''' Does nothing once five overlays are listed. The filter and title come from the adapter's
    ''' trace info, and a chosen file is added, ticked, only when FileTypeMatchRaptor accepts it
    ''' against the loaded measurement; otherwise the user is told and the list is unchanged.
    ''' </summary>
    Private Sub ShowNewFileDialog()
        If (listOverlays.Items.Count < 5) Then
            OpenFileDialog.CheckFileExists = True
            OpenFileDialog.CheckPathExists = True
            OpenFileDialog.Title = "Select " & adapter.TraceInfo.TraceTitle & "Overlay File."
            OpenFileDialog.Filter = adapter.TraceInfo.TraceExtension.ToUpper & " files" & _
                                            "|" & adapter.TraceInfo.WildcardPattern
            OpenFileDialog.FilterIndex = 1
            ' CurrentFile is used as the starting folder for the file dialog.
            OpenFileDialog.InitialDirectory = CurrentFile
            OpenFileDialog.Multiselect = False

            If OpenFileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
                If (FileTypeMatchRaptor(adapter, OpenFileDialog.FileName)) Then
                    listOverlays.Items.Add(OpenFileDialog.FileName, True)
                Else
                    MsgBox("Cannot overlay the selected file." & Chr(13) & Chr(10) & _
                           "The measurement modes or measurement ranges do not match.", MsgBoxStyle.Information, "Overlay Failed")
                End If
            End If
        End If

    End Sub

    Private Sub listOverlays_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles listOverlays.SelectedIndexChanged
        EnableButtons()
    End Sub

    Private Sub VScrollSmoothing_Scroll(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollSmoothing.Scroll
        ' ChangeSmoothingPercent receives the stored percent and the new scroll position. Setting
        ' e.NewValue to 0 returns the bar to its rest position after each scroll, and the text box
        ' is refreshed from SmoothingPercent.
        ChangeSmoothingPercent(SmoothingPercent, e.NewValue)
        e.NewValue = 0
        txtSmoothing.Text = SmoothingPercent.ToString
    End Sub
    ''' <summary>
    ''' True when any of the four display slots holds GMode.
    ''' </summary>
    Private Function AnyBox(ByVal GMode As Integer) As Boolean
        AnyBox = (gBox(0) = GMode Or gBox(1) = GMode Or gBox(2) = GMode Or gBox(3) = GMode)
    End Function
    ''' <summary>
    ''' Mirrors the guards in the overlay handlers: Add below five items, Remove with any selection,
    ''' Up when not first and Down when not last.
    ''' </summary>
    Private Sub EnableButtons()
        bttnAddOverlay.Enabled = (listOverlays.Items.Count < 5)
        bttnRemoveOverlay.Enabled = (listOverlays.SelectedIndex > -1)
        bttnUpOverlay.Enabled = (listOverlays.SelectedIndex > 0)
        bttnDownOverlay.Enabled = ((listOverlays.SelectedIndex > -1) And _
                                  (listOverlays.SelectedIndex < listOverlays.Items.Count - 1))
    End Sub


    ''' <summary>
    ''' Counts the ticked graph boxes, where each True adds 1 because a checked Boolean converts to
    ''' -1 and is subtracted. Once four are ticked, every unticked box is disabled while ticked ones
    ''' stay enabled so they can be cleared. Groups are also gated by TraceMode's position in
    ''' DrawModes and the validity flags: reflection needs a mode before DistRL, distance a mode
    ''' after GroupDelay and transmission a mode before PowerMonitor.
    ''' </summary>
    Private Sub CheckBoxes()
        Dim iTemp As Integer
        Dim S11Enabled As Boolean
        Dim DTFEnabled As Boolean
        Dim S21Enabled As Boolean

        iTemp = 0
        iTemp -= chkVSWR.Checked
        iTemp -= chkRL.Checked
        iTemp -= chkSmith.Checked
        iTemp -= chkMilliRho.Checked
        iTemp -= chkPhase.Checked
        iTemp -= chkMag.Checked
        iTemp -= chkCL.Checked
        iTemp -= chkGroupDelay.Checked
        iTemp -= chkDTFRL.Checked
        iTemp -= chkDTFSWR.Checked
        iTemp -= chk2Gain.Checked
        iTemp -= chk2Phase.Checked
        iTemp -= chk2Mag.Checked
        iTemp -= chk2GroupDelay.Checked

        S11Enabled = (S11Valid And (TraceMode < DrawModes.DistRL))
        DTFEnabled = (S11Valid And (TraceMode > DrawModes.GroupDelay))
        S21Enabled = (S21Valid And (TraceMode < DrawModes.PowerMonitor))

        ' Below version 5, reflection boxes also need valid S11 data and a suitable trace mode;
        ' from 5 on, only the four-box cap applies to them.
        If (AppVersion < 5) Then
            chkVSWR.Enabled = (S11Enabled And (chkVSWR.Checked Or iTemp < 4))
            chkRL.Enabled = (S11Enabled And (chkRL.Checked Or iTemp < 4))
            chkSmith.Enabled = (S11Enabled And (chkSmith.Checked Or iTemp < 4))
            chkMilliRho.Enabled = (S11Enabled And (chkMilliRho.Checked Or iTemp < 4))
            chkPhase.Enabled = (S11Enabled And (chkPhase.Checked Or iTemp < 4))
            chkMag.Enabled = (S11Enabled And (chkMag.Checked Or iTemp < 4))
            chkCL.Enabled = (S11Enabled And (chkCL.Checked Or iTemp < 4))
            chkGroupDelay.Enabled = (S11Enabled And (chkGroupDelay.Checked Or iTemp < 4))
        Else
            chkVSWR.Enabled = (chkVSWR.Checked Or iTemp < 4)
            chkRL.Enabled = (chkRL.Checked Or iTemp < 4)
            chkSmith.Enabled = (chkSmith.Checked Or iTemp < 4)
            chkMilliRho.Enabled = (chkMilliRho.Checked Or iTemp < 4)
            chkPhase.Enabled = (chkPhase.Checked Or iTemp < 4)
            chkMag.Enabled = (chkMag.Checked Or iTemp < 4)
            chkCL.Enabled = (chkCL.Checked Or iTemp < 4)
            chkGroupDelay.Enabled = (chkGroupDelay.Checked Or iTemp < 4)
        End If

        ' Refreshes AppVersion for later calls. Platform "D" forces 3; otherwise APP_VER is split
        ' on an optional space before a non-digit, and the second piece is taken, so "V5.2" splits
        ' into "", "5" and "2", giving 5. Any failure, such as too few pieces, is swallowed and
        ' leaves the old value.
        Dim AppVer As String = ExtractParameter(TraceData, "APP_VER", -1, 1, "")
        Try

            If (ExtractParameter(TraceData, "PLATFORM", -1, 1, "") = "D") Then
                AppVersion = 3
            Else
                AppVersion = Val(System.Text.RegularExpressions.Regex.Split(AppVer, "\s*\D")(1))
            End If
        Catch ex As Exception

        End Try

        ' The distance and two-port groups are always gated by data validity and trace mode,
        ' regardless of AppVersion.
        chkDTFRL.Enabled = (DTFEnabled And (chkDTFRL.Checked Or iTemp < 4))
        chkDTFSWR.Enabled = (DTFEnabled And (chkDTFSWR.Checked Or iTemp < 4))

        chk2Gain.Enabled = (S21Enabled And (chk2Gain.Checked Or iTemp < 4))
        chk2Phase.Enabled = (S21Enabled And (chk2Phase.Checked Or iTemp < 4))
        chk2Mag.Enabled = (S21Enabled And (chk2Mag.Checked Or iTemp < 4))
        chk2GroupDelay.Enabled = (S21Enabled And (chk2GroupDelay.Checked Or iTemp < 4))

    End Sub

    ''' <summary>
    ''' Fills every limit text box from the adapter or the scales and enables it only when its graph
    ''' checkbox is enabled, so it must run after CheckBoxes. Adapter values use the default
    ''' ToString formatting.
    ''' </summary>
    Private Sub LoadTopBottom()
        'LOAD DEVICE DATA FROM RAPTOR DATA ADAPTER
        'VSWR
        txtVSWRTop.Text = adapter.GetGraphTop(0, Raptor.GraphType.SWR).ToString
        txtVSWRBottom.Text = adapter.GetGraphBottom(0, Raptor.GraphType.SWR).ToString
        txtVSWRTop.Enabled = chkVSWR.Enabled
        txtVSWRBottom.Enabled = chkVSWR.Enabled

        'Return Loss
        txtRLTop.Text = adapter.GetGraphTop(0, Raptor.GraphType.ReturnLoss).ToString
        txtRLBottom.Text = adapter.GetGraphBottom(0, Raptor.GraphType.ReturnLoss).ToString
        txtRLTop.Enabled = chkRL.Enabled
        txtRLBottom.Enabled = chkRL.Enabled

        'phase
        txtPhaseTop.Text = adapter.GetGraphTop(0, Raptor.GraphType.Phase).ToString
        txtPhaseBottom.Text = adapter.GetGraphBottom(0, Raptor.GraphType.Phase).ToString
        txtPhaseTop.Enabled = chkPhase.Enabled
        txtPhaseBottom.Enabled = chkPhase.Enabled

        'CL-Cable Loss
        txtCLTop.Text = adapter.GetGraphTop(0, Raptor.GraphType.CableLoss).ToString
        txtCLBottom.Text = adapter.GetGraphBottom(0, Raptor.GraphType.CableLoss).ToString
        txtCLTop.Enabled = chkCL.Enabled
        txtCLBottom.Enabled = chkCL.Enabled

        'Group Delay
        txtGDTop.Text = sphScales.GD_S11_MAG_TOP * 0.001
        txtGDBottom.Text = sphScales.GD_S11_MAG_BOTTOM * 0.001
        txtGDTop.Enabled = chkGroupDelay.Enabled
        txtGDBottom.Enabled = chkGroupDelay.Enabled

        'DTF Return Loss
        txtDTFRLTop.Text = adapter.GetGraphTop(0, Raptor.GraphType.DTFReturnLoss).ToString
        txtDTFRLBottom.Text = adapter.GetGraphBottom(0, Raptor.GraphType.DTFReturnLoss).ToString
        txtDTFRLTop.Enabled = chkDTFRL.Enabled
        txtDTFRLBottom.Enabled = chkDTFRL.Enabled

        'DTF VSWR
        txtDTFSWRTop.Text = adapter.GetGraphTop(0, Raptor.GraphType.DistSWR).ToString
        txtDTFSWRBottom.Text = adapter.GetGraphBottom(0, Raptor.GraphType.DistSWR).ToString
        txtDTFSWRTop.Enabled = chkDTFSWR.Enabled
        txtDTFSWRBottom.Enabled = chkDTFSWR.Enabled

        'TWO PORT GAIN
        txt2GainTop.Text = Val(sphScales.IG_MAG_TOP).ToString
        txt2GainBottom.Text = Val(sphScales.IG_MAG_BOTTOM).ToString
        txt2GainTop.Enabled = chk2Gain.Enabled
        txt2GainBottom.Enabled = chk2Gain.Enabled

        'TWO PORT PHASE
        txt2PhaseTop.Text = Val(sphScales.IG_PHASE_TOP * 0.001).ToString
        txt2PhaseBottom.Text = Val(sphScales.IG_PHASE_BOTTOM * 0.001).ToString
        txt2PhaseTop.Enabled = chk2Phase.Enabled
        txt2PhaseBottom.Enabled = chk2Phase.Enabled

        'TWO PORT GROUP DELAY
        txt2GDTop.Text = Val(sphScales.GD_S21_MAG_TOP * 0.001).ToString
        txt2GDBottom.Text = Val(sphScales.GD_S21_MAG_BOTTOM * 0.001).ToString
        txt2GDTop.Enabled = chk2Phase.Enabled
        txt2GDBottom.Enabled = chk2Phase.Enabled

    End Sub

    Private Sub txtUpperLimit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtUpperLimit.KeyPress
        ' Setting Handled to TestKey's result rejects the keystroke whenever TestKey returns True
        ' for this box's current text.
        e.Handled = TestKey(txtUpperLimit, e.KeyChar)
    End Sub

    Private Sub txtLowerLimit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLowerLimit.KeyPress
        e.Handled = TestKey(txtLowerLimit, e.KeyChar)
    End Sub


    ''' <summary>
    ''' Every limit box is filtered through the same TestKey rule, each passing its own text box so
    ''' the check can consider that box's contents.
    ''' </summary>
    Private Sub txtVSWRTop_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtVSWRTop.KeyPress
        e.Handled = TestKey(txtVSWRTop, e.KeyChar)
    End Sub
    Private Sub txtVSWRBottom_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtVSWRBottom.KeyPress
        e.Handled = TestKey(txtVSWRBottom, e.KeyChar)
    End Sub
    Private Sub txt2GainBottom_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txt2GainBottom.KeyPress
        e.Handled = TestKey(txt2GainBottom, e.KeyChar)
    End Sub
    Private Sub txt2GainTop_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txt2GainTop.KeyPress
        e.Handled = TestKey(txt2GainTop, e.KeyChar)
    End Sub
    Private Sub txt2PhaseBottom_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txt2PhaseBottom.KeyPress
        e.Handled = TestKey(txt2PhaseBottom, e.KeyChar)
    End Sub
    Private Sub txt2PhaseTop_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txt2PhaseTop.KeyPress
        e.Handled = TestKey(txt2PhaseTop, e.KeyChar)
    End Sub
    Private Sub txtCLBottom_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCLBottom.KeyPress
        e.Handled = TestKey(txtCLBottom, e.KeyChar)
    End Sub
    Private Sub txtCLTop_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtCLTop.KeyPress
        e.Handled = TestKey(txtCLTop, e.KeyChar)
    End Sub
    Private Sub txtDTFRLBottom_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDTFRLBottom.KeyPress
        e.Handled = TestKey(txtDTFRLBottom, e.KeyChar)
    End Sub
    Private Sub txtDTFRLTop_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDTFRLTop.KeyPress
        e.Handled = TestKey(txtDTFRLTop, e.KeyChar)
    End Sub
    Private Sub txtDTFSWRBottom_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDTFSWRBottom.KeyPress
        e.Handled = TestKey(txtDTFSWRBottom, e.KeyChar)
    End Sub
    Private Sub txtDTFSWRTop_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtDTFSWRTop.KeyPress
        e.Handled = TestKey(txtDTFSWRTop, e.KeyChar)
    End Sub
    Private Sub txtPhaseBottom_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPhaseBottom.KeyPress
        e.Handled = TestKey(txtPhaseBottom, e.KeyChar)
    End Sub
    Private Sub txtPhaseTop_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtPhaseTop.KeyPress
        e.Handled = TestKey(txtPhaseTop, e.KeyChar)
    End Sub
    Private Sub txtRLBottom_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRLBottom.KeyPress
        e.Handled = TestKey(txtRLBottom, e.KeyChar)
    End Sub
    Private Sub txtRLTop_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtRLTop.KeyPress
        e.Handled = TestKey(txtRLTop, e.KeyChar)
    End Sub

    Private Sub bttnResetUpperLimit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnResetUpperLimit.Click
        ' Takes effect immediately on the shared count, so Cancel does not undo it.
        iUpperNodeCount = 0
    End Sub

    Private Sub bttnResetLowerLimit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnResetLowerLimit.Click
        ' Like the upper reset, this clears the shared count at once, independent of OK or Cancel.
        iLowerNodeCount = 0
    End Sub


    Private Sub chkXportData_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkXportData.CheckedChanged
        ' The four S11 and S21 detail options are greyed out while data export is off. Load sets
        ' chkXportData.Checked, which runs this handler whenever the value changes.
        chkXportS11MP.Enabled = chkXportData.Checked
        chkXportS11RI.Enabled = chkXportData.Checked
        chkXportS21MP.Enabled = chkXportData.Checked
        chkXportS21RI.Enabled = chkXportData.Checked
    End Sub

    Private Sub chkRL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkRL.CheckedChanged

    End Sub

    Private Sub chkSmith_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSmith.CheckedChanged

    End Sub

    Private Sub chkMilliRho_Click(ByVal sender As Object, ByVal e As EventArgs) Handles chkMilliRho.Click
        ' milliRho clicks recount the ticked boxes like the other graph checkboxes.
        CheckBoxes()
    End Sub

    Private Sub txtUpperLimit_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles txtUpperLimit.TextChanged

    End Sub
End Class
