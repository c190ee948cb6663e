' Holds the plot settings as shared fields that persist between openings of this dialog. On Load
' the fields are copied into the controls, and on OK they are validated and copied back, while
' Cancel leaves them untouched. While the dialog is open, some handlers rewrite other boxes: a
' span edit moves min and max around the centre, and a scale-mode change converts the amplitude
' boxes between units. OK also writes the marker type to the current-user registry hive.
Option Explicit On 
Option Strict On

Imports Microsoft.Win32

Public Class PlotSetup

    ''' <summary>
    ''' CurrentFile's extension picks the overlay file filter, and the same path seeds the file
    ''' dialog's initial directory.
    ''' </summary>
    Friend Shared TraceData, CurrentFile As String
    ''' <summary>
    ''' Cleared by every key press in a numeric box, including keys that TextKeyPress rejects.
    ''' </summary>
    Friend Shared bAutoScale As Boolean
    ''' <summary>
    ''' Stored in the registry on OK as 0 for Line and 1 for any other marker.
    ''' </summary>
    Friend Shared iMarkerType As MarkerTypes

    'Plot Setup
    Friend Shared iFontSize As Short = 9
    Friend Shared bShowMarkerTable As Boolean = False
    ''' <summary>
    ''' Five overlay slots, 0 to 4; a blank name marks an unused slot. OK refills them in list order
    ''' and blanks the rest, matching the five-item cap that EnableButtons puts on the Add button.
    ''' </summary>
    Friend Shared Overlays(4) As OverlayStructure
    '   Trace Smoothing
    Friend Shared bTraceSmoothing As Boolean = False
    Friend Shared bWeightedAverage As Boolean = False
    Friend Shared bTraceMath As Boolean = False
    ''' <summary>
    ''' Only overwritten on OK when trace math is ticked, so an unticked box keeps the previous
    ''' mode.
    ''' </summary>
    Friend Shared iTraceMathMode As Integer = 0
    Friend Shared bShowGhostTrace As Boolean = True
    Friend Shared SmoothingPercent As Single = 1
    '   Data Limit Lines
    Friend Shared bShowUpperLimt As Boolean = False
    Friend Shared bShowLowerLimt As Boolean = False
    ''' <summary>
    ''' When its limit line is hidden, Load resets the limit to a quarter of the amplitude range in
    ''' from the top. With the defaults 50 and -150 the range is 200, giving an upper limit of 0 and
    ''' a lower limit of -100.
    ''' </summary>
    Friend Shared UpperLimit As Single = 0.0
    Friend Shared LowerLimit As Single = 0.0
    ''' <summary>
    ''' The reset buttons zero these counts; nothing else here changes them.
    ''' </summary>
    Friend Shared iUpperNodeCount As Integer = 0
    Friend Shared iLowerNodeCount As Integer = 0
    Friend Shared bResetLowerLimit As Boolean = False
    Friend Shared bResetUpperLimit As Boolean = False
    ' Frequency Scale
    Friend Shared units As Integer
    Friend Shared nFreqMax As Double = 0.0
    Friend Shared nFreqMin As Double = 7000
    Friend Shared nFreqCenter As Double = 3500
    Friend Shared nFreqSpan As Double = 7000
    ''' <summary>
    ''' Set by any key press in the four frequency boxes and never cleared in this class.
    ''' </summary>
    Friend Shared isFrequencyChanged As Boolean = False
    ' Amplitude Scale
    Friend Shared nAmpMax As Double = 50
    Friend Shared nAmpMin As Double = -150
    Friend Shared ScaleMode As Integer = 0
    Friend Shared Impedance As Double = 50

    Private Sub PlotSetup_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Maps the stored size to a combo index that OK turns back with 11 minus the index, or 14
        ' for index 0. So 8, 9, 10 and 14 round-trip exactly, while 12 comes back as 14 and 6 as
        ' 7.
        Select Case iFontSize
            Case Is > 10
                Me.cmboTextSize.SelectedIndex = 0
            Case 10
                Me.cmboTextSize.SelectedIndex = 1
            Case 9
                Me.cmboTextSize.SelectedIndex = 2
            Case 8
                Me.cmboTextSize.SelectedIndex = 3
            Case Is < 8
                Me.cmboTextSize.SelectedIndex = 4
        End Select
        RadioMarkerLine.Checked = (iMarkerType = MarkerTypes.Line)
        ' The triangle option is ticked whenever the marker value is nonzero.
        RadioMarkerTriangle.Checked = CBool(iMarkerType)
        Dim icount As Integer = 0
        For icount = 0 To 4
            ' A trimmed name compares greater than the empty string only when it has at least one
            ' character, so unused slots are not listed.
            If (Overlays(icount).Name.Trim > "") Then listOverlays.Items.Add(Overlays(icount).Name.Trim, Overlays(icount).bShowOverlay)
        Next

        Me.txtFreqMin.Text = nFreqMin.ToString("#0.000000")
        Me.txtFreqMax.Text = nFreqMax.ToString("#0.000000")
        Me.txtFreqCenter.Text = nFreqCenter.ToString("#0.000000")
        ' The centre box is forced to the midpoint of the shown min and max, e.g. 1000 and 3000
        ' give 2000.000000. It is filled before the span, because setting txtSpan.Text fires
        ' txtSpan_TextChanged, which rebuilds min and max around this centre.
        If CDbl(nFreqCenter.ToString("#0.000000")) <> (Val(txtFreqMax.Text) + Val(txtFreqMin.Text)) / 2.0 Then txtFreqCenter.Text = Format((Val(txtFreqMax.Text) + Val(txtFreqMin.Text)) / 2.0, "0.000000")
        If CDbl(nFreqSpan.ToString("#0.000000")) <> Val(txtFreqMax.Text) + Val(txtFreqMin.Text) Then txtSpan.Text = Format(Val(txtFreqMax.Text) - Val(txtFreqMin.Text), "0.000000") Else txtSpan.Text = nFreqSpan.ToString("#0.000000")

        Me.txtAmpMin.Text = nAmpMin.ToString("#0.000000000000000000000")
        Me.txtAmpMax.Text = nAmpMax.ToString("#0.000000000000000000000")
        Me.chkMarkerTable.Checked = bShowMarkerTable
        Me.chkUpperLimit.Checked = bShowUpperLimt
        Me.chkLowerLimit.Checked = bShowLowerLimt
        If bShowUpperLimt = False Then UpperLimit = CSng(nAmpMax - (nAmpMax - nAmpMin) / 4)
        If bShowLowerLimt = False Then LowerLimit = CSng(nAmpMin + (nAmpMax - nAmpMin) / 4)
        Me.txtUpperLimit.Text = Format(UpperLimit, "#0.000000000000")
        Me.txtLowerLimit.Text = Format(LowerLimit, "#0.000000000000")
        Me.txtSmoothing.Text = SmoothingPercent.ToString()
        Me.chkGhostTrace.Enabled = chkSmoothing.Checked
        Me.chkGhostTrace.Checked = bShowGhostTrace
        Me.chkSmoothing.Checked = bTraceSmoothing
        Me.VScrollSmoothing.Value = 0
        Me.chkWeightAverage.Enabled = chkSmoothing.Checked
        Me.chkWeightAverage.Checked = bWeightedAverage
        Me.chkTraceMath.Checked = bTraceMath
        ' Abs and Mod keep a stored value inside the combo, e.g. -4 with three items gives index
        ' 1. Setting cmboScaleMode can fire its SelectedIndexChanged handler, which converts the
        ' amplitude text already filled in above.
        cmboTraceMath.SelectedIndex = Math.Abs(iTraceMathMode) Mod cmboTraceMath.Items.Count
        cmboScaleMode.SelectedIndex = Math.Abs(ScaleMode) Mod cmboScaleMode.Items.Count

    End Sub
    Private Sub PlotSetup_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Runs on every close, Cancel included, recording the selected tab in ActiveTabPage.
        ActiveTabPage = PlotTabControl.SelectedIndex
    End Sub
    Private Sub bttnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnCancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub
    Private Sub bttnOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnOk.Click
        Dim icount As Integer

        ' A box that does not hold a number gets the focus and the dialog stays open, with no
        ' field changed.
        For Each Box As TextBox In {txtFreqMin, txtFreqMax, txtFreqCenter, txtSpan, txtAmpMax, txtAmpMin, txtUpperLimit, txtLowerLimit, txtSmoothing}
            If Not IsNumeric(Box.Text) Then Box.Focus() : Exit Sub
        Next
        nFreqMin = CDbl(txtFreqMin.Text)
        nFreqMax = CDbl(txtFreqMax.Text)
        nFreqCenter = CDbl(txtFreqCenter.Text)
        nFreqSpan = CDbl(txtSpan.Text)
        frmNodeEdit.CenterFreqVal = nFreqCenter

        nAmpMax = CDbl(txtAmpMax.Text)
        nAmpMin = CDbl(txtAmpMin.Text)

        ' After the swaps max is never below min, whichever order the user typed.
        If nAmpMax < nAmpMin Then SwapDbl(nAmpMax, nAmpMin)
        If nFreqMax < nFreqMin Then SwapDbl(nFreqMax, nFreqMin)
        ' A zero or negative span becomes 0.000001 anchored at min; e.g. min 100 gives max
        ' 100.000001 and centre 100.0000005.
        If nFreqSpan <= 0.0 Then
            nFreqSpan = 0.000001
            nFreqMax = nFreqMin + nFreqSpan
            nFreqCenter = (nFreqMax + nFreqMin) / 2
            frmNodeEdit.CenterFreqVal = nFreqCenter
        End If

        ScaleMode = Me.cmboScaleMode.SelectedIndex

        ' Checked state is read from the list, so unticked overlays keep their slot but are
        ' hidden.
        For icount = 0 To 4
            If icount < listOverlays.Items.Count Then
                Overlays(icount).Name = CStr(listOverlays.Items.Item(icount))
                Overlays(icount).bShowOverlay = listOverlays.CheckedItems.Contains(listOverlays.Items.Item(icount))
            Else
                Overlays(icount).Name = ""
                Overlays(icount).bShowOverlay = False
            End If
        Next

        If cmboTextSize.SelectedIndex = 0 Then
            iFontSize = 14
        Else
            ' Indexes 1 to 4 give 10, 9, 8 and 7 points.
            iFontSize = CShort(11 - cmboTextSize.SelectedIndex)
        End If
        bShowMarkerTable = chkMarkerTable.Checked
        bShowUpperLimt = chkUpperLimit.Checked
        bShowLowerLimt = chkLowerLimit.Checked

        UpperLimit = CSng(Me.txtUpperLimit.Text)
        LowerLimit = CSng(Me.txtLowerLimit.Text)

        bTraceSmoothing = chkSmoothing.Checked
        SmoothingPercent = CSng(txtSmoothing.Text)
        ' The ghost trace is stored as on only while smoothing itself is on.
        bShowGhostTrace = (chkGhostTrace.Checked And bTraceSmoothing)
        bWeightedAverage = chkWeightAverage.Checked

        If chkTraceMath.Checked Then
            iTraceMathMode = cmboTraceMath.SelectedIndex
            bTraceMath = True
        Else
            bTraceMath = False
        End If

        If RadioMarkerLine.Checked Then
            iMarkerType = MarkerTypes.Line
        Else
            iMarkerType = MarkerTypes.InvertedTriangle
        End If

        ' Opened writable because the marker type is written back to it.
        Dim Key As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\CYRIREX\CurrentApp", True)
        ' IIf returns a boxed Integer, so the value is written as a DWORD.
        Key.SetValue("Marker Type", IIf(iMarkerType = MarkerTypes.Line, 0, 1))
        ' Flush, not Close: under Mono, closing this second writable handle marks the view's key deleted.
        Key.Flush()

        DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub
    Private Sub ShowFileDialog()
        OpenFileDialog.Title = "Select IXREMEX Overlay File."
        OpenFileDialog.CheckFileExists = True
        OpenFileDialog.CheckPathExists = True

        ' Only an exact ".fmspa" extension picks the first filter; every other extension gets the
        ' second.
        If CurrentFile.Substring(CurrentFile.LastIndexOf(".")) = ".fmspa" Then
            OpenFileDialog.Filter = "FMSPA files|*.fmspa"
        Else
            OpenFileDialog.Filter = "IXREMEX files|*.ixremex"
        End If

        OpenFileDialog.FilterIndex = 1
        OpenFileDialog.InitialDirectory = CurrentFile
        OpenFileDialog.Multiselect = False
        ' Show Dialog
        If OpenFileDialog.ShowDialog = DialogResult.OK Then
            ' A new overlay is added already ticked, so it shows once OK is pressed.
            listOverlays.Items.Add(OpenFileDialog.FileName, True)
        End If

    End Sub
    Private Sub chkSmoothing_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkSmoothing.CheckedChanged
        chkGhostTrace.Enabled = chkSmoothing.Checked
        chkWeightAverage.Enabled = chkSmoothing.Checked
    End Sub
    Private Sub txtSmoothing_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSmoothing.KeyPress
        ' The smoothing box takes whole numbers only, since AllowDecimal is False.
        TextKeyPress(e, txtSmoothing, False)
    End Sub
    Private Sub txtSmoothing_LostFocus(sender As Object, ByVal e As System.EventArgs) Handles txtSmoothing.LostFocus
        Dim newval As Integer = CInt(Val(txtSmoothing.Text))
        ' Abs and Mod 101 keep the value between 0 and 100, e.g. 150 becomes 49 and -30 becomes
        ' 30. SmoothingPercent itself is only read from this box on OK.
        newval = Math.Abs(newval) Mod 101
        txtSmoothing.Text = newval.ToString
        ' The bar is a -1 to 1 stepper (see VScrollSmoothing_Scroll), so it is re-centred.
        VScrollSmoothing.Value = 0
    End Sub
    Private Sub bttnAddOverlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnAddOverlay.Click
        ShowFileDialog()
        EnableButtons()
    End Sub
    Private Sub bttnRemoveOverlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnRemoveOverlay.Click
        ' EnableButtons disables this button when nothing is selected, so SelectedIndex is at
        ' least 0 here.
        listOverlays.Items.RemoveAt(listOverlays.SelectedIndex)
        EnableButtons()
    End Sub
    Private Sub bttnUpOverlay_Click(sender As Object, e As System.EventArgs) Handles bttnUpOverlay.Click
        Dim item As Object
        If listOverlays.SelectedIndex > 0 Then
            Dim Selected As Integer = listOverlays.SelectedIndex
            ' The selected item and the one above trade places by assigning each index in turn.
            item = listOverlays.Items.Item(Selected)
            listOverlays.Items.Item(Selected) = listOverlays.Items.Item(Selected - 1)
            listOverlays.Items.Item(Selected - 1) = item
        End If
        EnableButtons()
    End Sub
    Private Sub bttnDownOverlay_Click(sender As Object, e As EventArgs) Handles bttnDownOverlay.Click
        Dim item As Object
        Dim Selected As Integer = listOverlays.SelectedIndex
        ' And evaluates both sides, which is harmless here because both are plain comparisons.
        If Selected < listOverlays.Items.Count - 1 And Selected > -1 Then
            item = listOverlays.Items.Item(Selected)
            listOverlays.Items.Item(Selected) = listOverlays.Items.Item(Selected + 1)
            listOverlays.Items.Item(Selected + 1) = item
        End If
        EnableButtons()
    End Sub
    Private Sub listOverlays_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles listOverlays.SelectedIndexChanged
        EnableButtons()
    End Sub
    Private Sub VScrollSmoothing_Scroll(ByVal sender As Object, ByVal e As System.Windows.Forms.ScrollEventArgs) Handles VScrollSmoothing.Scroll
        ' The scroll value is passed on as a step, and NewValue is then set to 0 so the thumb
        ' snaps back. The box then shows whatever SmoothingPercent holds after the call.
        modPlots.ChangeSmoothingPercent(SmoothingPercent, e.NewValue)
        e.NewValue = 0
        txtSmoothing.Text = SmoothingPercent.ToString
    End Sub
    Private Sub EnableButtons()
        ' Five matches the Overlays slots 0 to 4.
        bttnAddOverlay.Enabled = listOverlays.Items.Count < 5
        bttnRemoveOverlay.Enabled = listOverlays.SelectedIndex > -1
        bttnUpOverlay.Enabled = listOverlays.SelectedIndex > 0
        ' Down needs an item below the selection; Up in the line above needs one above it.
        bttnDownOverlay.Enabled = listOverlays.SelectedIndex > -1 And listOverlays.SelectedIndex < listOverlays.Items.Count - 1
    End Sub
    Private Sub txtFreqMin_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFreqMin.KeyPress
        TextKeyPress(e, txtFreqMin, True)
        ' The flag is set even when TextKeyPress swallows the key.
        isFrequencyChanged = True
    End Sub
    Private Sub txtFreqcenter_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs) Handles txtFreqCenter.KeyPress
        TextKeyPress(e, txtFreqCenter, True)
        isFrequencyChanged = True
    End Sub
    Private Sub txtspan_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtSpan.KeyPress
        TextKeyPress(e, txtSpan, True)
        isFrequencyChanged = True
    End Sub
    Private Sub txtFreqMax_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtFreqMax.KeyPress
        TextKeyPress(e, txtFreqMax, True)
        isFrequencyChanged = True
    End Sub
    Private Sub txtAmpMin_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAmpMin.KeyPress
        TextKeyPress(e, txtAmpMin, True)
    End Sub
    Private Sub txtAmpMax_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtAmpMax.KeyPress
        TextKeyPress(e, txtAmpMax, True)
    End Sub
    Private Sub txtUpperLimit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtUpperLimit.KeyPress
        TextKeyPress(e, txtUpperLimit, True)
    End Sub
    Private Sub txtLowerLimit_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles txtLowerLimit.KeyPress
        TextKeyPress(e, txtLowerLimit, True)
    End Sub

    Private Sub TextKeyPress(ByRef e As System.Windows.Forms.KeyPressEventArgs, ByVal TxtBox As System.Windows.Forms.TextBox, Optional ByVal AllowDecimal As Boolean = False)
        ' Digits, Backspace and Tab pass through untouched; every other key is checked below.
        If Not (IsNumeric(e.KeyChar) Or e.KeyChar = ControlChars.Back Or e.KeyChar = ControlChars.Tab) Then
            If (e.KeyChar = "-") Or (e.KeyChar = "+") Then
                ' With the whole text selected, either sign key replaces it with "-" and puts the
                ' caret after it.
                If TxtBox.SelectionLength = TxtBox.Text.Length Then
                    TxtBox.Text = "-"
                    TxtBox.SelectionStart = 1
                Else
                    Dim txt As String = TxtBox.Text.Trim
                    ' Otherwise the current value is negated in place, keeping the decimals the
                    ' user typed. For example, "12.50" has the separator at 2 and length 5, so 2
                    ' decimals are kept and the result is "-12.50", while "7" becomes "-7".
                    Dim txtVal As Single = CSng(-Val(txt))
                    If txt.IndexOf(CultureDot) < 0 Then
                        TxtBox.Text = Format(txtVal, "#0")
                    Else
                        TxtBox.Text = txtVal.ToString("#0." & "00000000000".Substring(0, txt.Length - txt.IndexOf(CultureDot) - 1))
                    End If
                End If
                ' Sign keys are never inserted as typed characters.
                e.Handled = True
            ElseIf Not ((AllowDecimal) And (e.KeyChar = CultureDot) And (TxtBox.Text.IndexOf(CultureDot) = -1)) Then
                e.Handled = True
            End If
        End If
        bAutoScale = False
    End Sub
    Private Sub bttnResetUpperLimit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnResetUpperLimit.Click
        iUpperNodeCount = 0
    End Sub
    Private Sub bttnResetLowerLimit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles bttnResetLowerLimit.Click
        iLowerNodeCount = 0
    End Sub

    Private Sub PlotScalingGroupBox_Enter(sender As Object, e As EventArgs) Handles PlotScalingGroupBox.Enter

    End Sub

    Private Sub txtSpan_TextChanged(sender As Object, e As EventArgs) Handles txtSpan.TextChanged
        ' Setting "0" here fires this handler again, which then parses the 0.
        If (txtSpan.Text = "") Then txtSpan.Text = CStr(0)
        ' A text that is not yet a number, such as a lone sign, counts as 0.
        Double.TryParse(txtSpan.Text, nFreqSpan)
        ' Min and max are rebuilt around the current centre, e.g. centre 3500 and span 7000 give
        ' max 7000 and min 0. This also runs when Load fills txtSpan, so it overwrites the loaded
        ' min and max.
        txtFreqMax.Text = Format(CDbl(txtFreqCenter.Text) + (nFreqSpan / 2.0), "0.000000")
        nFreqMax = CDbl(txtFreqMax.Text)
        txtFreqMin.Text = Format(CDbl(txtFreqCenter.Text) - (nFreqSpan / 2.0), "0.000000")
        nFreqMin = CDbl(txtFreqMin.Text)

    End Sub

    Private Sub cmboScaleMode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cmboScaleMode.SelectedIndexChanged
        ' The combo index is compared with AmplitudeUnits values, so the combo items must follow
        ' that enum's order. When W is the old or the new unit, Convert2DataUnits is used;
        ' otherwise Convert2Units is used with Impedance.
        If cmboScaleMode.SelectedIndex = AmplitudeUnits.W Or units = AmplitudeUnits.W Then
            txtAmpMax.Text = modPlots.Convert2DataUnits(Double.Parse(txtAmpMax.Text), units, cmboScaleMode.SelectedIndex).ToString
            txtAmpMin.Text = modPlots.Convert2DataUnits(Double.Parse(txtAmpMin.Text), units, cmboScaleMode.SelectedIndex).ToString
        Else
            txtAmpMax.Text = modPlots.Convert2Units(Double.Parse(txtAmpMax.Text), units, cmboScaleMode.SelectedIndex, Impedance).ToString
            txtAmpMin.Text = modPlots.Convert2Units(Double.Parse(txtAmpMin.Text), units, cmboScaleMode.SelectedIndex, Impedance).ToString
        End If
        ' Recorded after the conversion so the next change converts from the units now shown.
        units = cmboScaleMode.SelectedIndex
    End Sub
End Class
