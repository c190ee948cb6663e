Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.Win32
Imports TraceEdit
Imports System.Threading

Partial Public Class IXREMEXView
    Inherits System.Windows.Forms.UserControl

    Public Sub ShowEditDialog()
        Dim frm As New PlotSetup
        Dim bUpperLimitChanged As Boolean = False
        Dim bLowerLimitChanged As Boolean = False
        Dim bFreqLimitChanged As Boolean = False
        Dim bAmpLimitChanged As Boolean = False
        Dim dxCenter As Double
        Dim dxMiddle As Double
        Dim UpperLimit As String
        Dim LowerLimit As String
        ' Settings go to the dialog through shared members of PlotSetup, not through frm. They are
        ' read back from the same shared members after ShowDialog returns.
        PlotSetup.CurrentFile = CurrentFile
        PlotSetup.iMarkerType = iMarkerType
        PlotSetup.iFontSize = iFontSize
        PlotSetup.bShowMarkerTable = bShowMarkerTable
        PlotSetup.bShowUpperLimt = bShowLimitLines(0)
        PlotSetup.bShowLowerLimt = bShowLimitLines(1)
        PlotSetup.iUpperNodeCount = LimitNodeCount(0)
        PlotSetup.iLowerNodeCount = LimitNodeCount(1)
        If PlotSetup.bShowUpperLimt = True Then
            PlotSetup.UpperLimit = CSng(ConvertUnits(LimitLines(0, 1, 0), iUnits, 50))
        End If
        If PlotSetup.bShowLowerLimt = True Then
            PlotSetup.LowerLimit = CSng(ConvertUnits(LimitLines(1, 1, 0), iUnits, 50))
        End If
        PlotSetup.bTraceSmoothing = bTraceSmoothing
        PlotSetup.SmoothingPercent = SmoothingPercent
        PlotSetup.bShowGhostTrace = bShowGhostTrace
        PlotSetup.bWeightedAverage = bWeightAverage
        PlotSetup.bTraceMath = bTraceMath
        PlotSetup.iTraceMathMode = iTraceMathMode
        PlotSetup.nFreqMax = MaxX
        PlotSetup.nFreqMin = MinX
        PlotSetup.nAmpMax = MaxY
        PlotSetup.nAmpMin = MinY
        PlotSetup.ScaleMode = iUnits
        PlotSetup.units = iUnits
        PlotSetup.Overlays = Overlays
        PlotSetup.Impedance = Impedance
        frm.StartPosition = FormStartPosition.CenterParent
        frm.PlotTabControl.SelectedIndex = ActiveTabPage
        dxCenter = (MaxX + MinX) / 2
        dxMiddle = MaxY
        ' The limits are kept as 12-decimal strings. After the dialog, a limit counts as changed
        ' only when this text differs, so a value that comes back unedited is not treated as new.
        UpperLimit = Format(PlotSetup.UpperLimit, "#0.000000000000")
        LowerLimit = Format(PlotSetup.LowerLimit, "#0.000000000000")

        If frm.ShowDialog <> System.Windows.Forms.DialogResult.Cancel Then
            isFrequencyChanged = PlotSetup.isFrequencyChanged
            ' Keep the old unit before iUnits is overwritten. Every Convert2DataUnits call below
            ' needs both the old and the new unit.
            Dim oldScaleMode As Integer = iUnits
            iUnits = PlotSetup.ScaleMode
            Dim iTmp As Short
            CurrentFile = PlotSetup.CurrentFile
            iMarkerType = PlotSetup.iMarkerType
            iFontSize = PlotSetup.iFontSize
            'if values of frequency/amplitude max-min are changed
            If (MaxX <> PlotSetup.nFreqMax) Or (MinX <> PlotSetup.nFreqMin) Then
                bFreqLimitChanged = True
            End If
            If (MaxY <> PlotSetup.nAmpMax) Or (MinY <> PlotSetup.nAmpMin) Then
                bAmpLimitChanged = True
            End If
            MaxX = PlotSetup.nFreqMax
            MinX = PlotSetup.nFreqMin
            MaxY = PlotSetup.nAmpMax
            MinY = PlotSetup.nAmpMin
            'reverse them if max is less than min
            If MinY > MaxY Then
                Dim tmp As Double = MinY
                MinY = MaxY
                MaxY = tmp
                'if they are equal set up arbitrary range
            ElseIf MinY = MaxY Then
                MinY = (MinY + MaxY) / 2.0# - 1
                MaxY = MinY + 2
            End If
            If iUnits = AmplitudeUnits.V Or iUnits = AmplitudeUnits.W Then
                ' For example, MaxY 50 gives StepY 5.
                StepY = MaxY / 10.0#
            End If
            bTraceSmoothing = PlotSetup.bTraceSmoothing
            SmoothingPercent = PlotSetup.SmoothingPercent
            bShowGhostTrace = PlotSetup.bShowGhostTrace
            bWeightAverage = PlotSetup.bWeightedAverage
            bTraceMath = PlotSetup.bTraceMath
            iTraceMathMode = PlotSetup.iTraceMathMode
            bShowMarkerTable = PlotSetup.bShowMarkerTable
            'Assume that values were changed if they values do not match
            If bShowLimitLines(0) <> PlotSetup.bShowUpperLimt OrElse UpperLimit <> Format(PlotSetup.UpperLimit, "#0.000000000000") Then
                bUpperLimitChanged = True
            End If
            If bShowLimitLines(1) <> PlotSetup.bShowLowerLimt OrElse LowerLimit <> Format(PlotSetup.LowerLimit, "#0.000000000000") Then
                bLowerLimitChanged = True
            End If
            bShowLimitLines(0) = PlotSetup.bShowUpperLimt
            bShowLimitLines(1) = PlotSetup.bShowLowerLimt
            LimitNodeCount(0) = CShort(PlotSetup.iUpperNodeCount)
            LimitNodeCount(1) = CShort(PlotSetup.iLowerNodeCount)
            'add minimal nodes if the limit is shown,
            'it was not shown previously
            'and the new limit is not equal to previous
            'these checks prevent the lines from being reset
            'when the node count is just changed for the current lines
            If bShowLimitLines(0) And bUpperLimitChanged Then
                If LimitNodeCount(0) = 0 Then
                    LimitNodeCount(0) = 2
                    LimitLines(0, 0, 0) = CSng(MinX + 0.0025 * (MaxX - MinX))
                    LimitLines(0, 0, 1) = CSng(MinX + 0.9995 * (MaxX - MinX))
                End If
                For i As Integer = 0 To LimitNodeCount(0) - 1
                    LimitLines(0, 1, i) = CSng(Convert2Units(PlotSetup.UpperLimit, iUnits, 0, 50))
                Next i
            End If
            If bShowLimitLines(1) And bLowerLimitChanged Then
                If LimitNodeCount(1) = 0 Then
                    LimitNodeCount(1) = 2
                    LimitLines(1, 0, 0) = CSng(MinX + 0.0025 * (MaxX - MinX))
                    LimitLines(1, 0, 1) = CSng(MinX + 0.9995 * (MaxX - MinX))
                End If
                For i As Integer = 0 To LimitNodeCount(1) - 1
                    LimitLines(1, 1, i) = CSng(Convert2Units(PlotSetup.LowerLimit, iUnits, 0, 50))
                Next i
            End If
            If bFreqLimitChanged = True Then
                'shift limit lines if frequency/amplitude values changed
                If bUpperLimitRelFreq = True And bShowLimitLines(0) Then
                    For i As Integer = 0 To LimitNodeCount(0) - 1
                        LimitLines(0, 0, i) -= dxCenter
                        LimitLines(0, 0, i) += (PlotSetup.nFreqMax + PlotSetup.nFreqMin) / 2
                    Next
                End If
                If bLowerLimitRelFreq = True And bShowLimitLines(1) Then
                    For i As Integer = 0 To LimitNodeCount(1) - 1
                        LimitLines(1, 0, i) -= dxCenter
                        LimitLines(1, 0, i) += (PlotSetup.nFreqMax + PlotSetup.nFreqMin) / 2
                    Next
                End If
            End If

            If bAmpLimitChanged = True Then
                'shift limit lines if frequency/amplitude values changed
                If bUpperLimitRelAmp = True And bShowLimitLines(0) Then
                    For i As Integer = 0 To LimitNodeCount(0) - 1
                        LimitLines(0, 1, i) -= dxMiddle
                        LimitLines(0, 1, i) += PlotSetup.nAmpMax
                    Next
                End If
                If bLowerLimitRelAmp = True And bShowLimitLines(1) Then
                    For i As Integer = 0 To LimitNodeCount(1) - 1
                        LimitLines(1, 1, i) -= dxMiddle
                        LimitLines(1, 1, i) += PlotSetup.nAmpMax
                    Next
                End If
            End If
            'remove secondary overlays after applying "ok" from PlotSetup dialog
            Overlays = PlotSetup.Overlays
            ' Indexes 0 to 4 are cleared, so Overlays must hold at least five entries.
            For iTmp = 0 To 4
                Overlays(iTmp).HaveData = False
            Next
            mAutoScale = PlotSetup.bAutoScale

            ' convert limit lines, markers and trace data
            ' to new scale settings

            If MyY IsNot Nothing AndAlso MyZ IsNot Nothing AndAlso MydBm IsNot Nothing Then
                For i As Integer = 0 To MyY.Length - 1
                    MyY(i) = Convert2DataUnits(MyY(i), oldScaleMode, iUnits)
                    MyZ(i) = Convert2DataUnits(MyZ(i), oldScaleMode, iUnits)
                Next
            End If
            If MyY1 IsNot Nothing Then
                For i As Integer = 0 To MyY1.Length - 1
                    MyY1(i) = Convert2DataUnits(MyY1(i), oldScaleMode, iUnits)
                Next
            End If
            If MyY2 IsNot Nothing Then
                For i As Integer = 0 To MyY2.Length - 1
                    MyY2(i) = Convert2DataUnits(MyY2(i), oldScaleMode, iUnits)
                Next
            End If

            ApplyAmplitudeUnitsChange(oldScaleMode, iUnits)

            ResetMarkerAmpl()

            ' convert markers
            ApplyMarkerUnits(oldScaleMode, iUnits)

            UpdateMarkerTableValues()
            SetUpControl()
            bIHaveChanged = True
        End If
        frm.Dispose()
    End Sub
    ''' <summary>
    ''' Covers markers 0 to 11. A Point below 0 marks an unused marker. Only FIX markers store a
    ''' power that does not come from the trace.
    ''' </summary>
    Private Sub ApplyMarkerUnits(oldUnits As Integer, newUnits As Integer)
        For i As Integer = 0 To 11
            If Markers(i).Point >= 0 AndAlso Markers(i).Mode = "FIX" Then
                Markers(i).Power = Convert2DataUnits(Markers(i).Power, oldUnits, newUnits)
            End If
        Next
    End Sub

    Private Sub menuCopy2Clip_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles menuCopy2Clip.Click
        'Copy the trace data to the clipboard
        Clipboard.SetDataObject(TraceData.ToString)
    End Sub

    Private Sub menuCopyBitmap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles menuCopyBitmap.Click
        'Copy the screen bitmap to the clipboard
        Dim MyData As New DataObject

        ' The data object goes to the clipboard before the bitmap is added, and is set again after
        ' the pause.
        Clipboard.SetDataObject(MyData)
        MyData.SetData(DataFormats.Bitmap, False, ctlBitmap)
        Application.DoEvents()

        ' Pause program execution for 100 milliseconds
        ' to allow the clipboard to update
        Thread.Sleep(100)

        Try
            Application.DoEvents()
            ' Passing True keeps the data on the clipboard after the application exits.
            Clipboard.SetDataObject(MyData, True)
        Catch ex As Exception

        End Try
        MyData = Nothing
    End Sub

    Private Sub menuPrint_Click(ByVal sender As Object,
                                ByVal e As System.EventArgs) Handles menuPrint.Click

        Dim r As RegistryKey
        Dim eX As New System.EventArgs
        ' Handlers fill in the option defaults first. Registry values override them only where a
        ' value exists, and a missing key leaves them as they are.
        RaiseEvent GetOptions(Me, eX)
        ' Check the registry to see if last used values were saved
        r = Registry.CurrentUser.OpenSubKey("Software\CYRIREX\CurrentApp", False)
        If r Is Nothing Then
            'No registry entries
        Else
            'Load the options from the registry
            If Not r.GetValue("ColorPrint", Nothing) Is Nothing Then
                bColorPrint = CBool(r.GetValue("ColorPrint", bColorPrint))
            End If
            If Not r.GetValue("PrintMeasureInfo", Nothing) Is Nothing Then
                bPrintMeasureInfo = CBool(r.GetValue("PrintMeasureInfo", bPrintMeasureInfo))
            End If
            If Not r.GetValue("PrintDeviceInfo", Nothing) Is Nothing Then
                bPrintDeviceInfo = CBool(r.GetValue("PrintDeviceInfo", bPrintDeviceInfo))
            End If
            If Not r.GetValue("PrintLandscape", Nothing) Is Nothing Then
                bDefaultToLandscape = CBool(r.GetValue("PrintLandscape", bDefaultToLandscape))
            End If
            r.Close()
        End If
        PrintGraph(bPrintMeasureInfo, bPrintDeviceInfo, bDefaultToLandscape, bColorPrint)

    End Sub

    Private Sub menuSaveBitmap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSaveBitmap.Click
        'Save the screen bitmap to a jpg file
        Dim Index As Short

        ' InStr is 1-based, and Left keeps the dot, so "trace.ixremex" becomes "trace.jpg". The first
        ' dot is used, so "a.b.ixremex" becomes "a.jpg".
        Index = InStr(CurrentFile, ".")
        If Index > 0 Then
            SaveFileDialog.FileName = Strings.Left(CurrentFile, Index) & "jpg"
        Else
            SaveFileDialog.FileName = CurrentFile & ".jpg"
        End If
        SaveFileDialog.OverwritePrompt = True
        SaveFileDialog.AddExtension = True
        SaveFileDialog.DefaultExt = "jpg"
        SaveFileDialog.Filter = "JPG files (*.jpg)|*.jpg"
        SaveFileDialog.FilterIndex = 1


        ' [ Added to prevent mutiple repetitive confirm dialogs ]
        SaveFileDialog.OverwritePrompt = True
        Dim Result As DialogResult = SaveFileDialog.ShowDialog()
        If Result = System.Windows.Forms.DialogResult.OK Then
            Dim eX As New System.EventArgs
            ' Options are fetched after the dialog so the picture uses the settings current at
            ' save time.
            RaiseEvent GetOptions(Me, eX)
            SavePicture(SaveFileDialog.FileName, bJPEGSummary, bJPEGDevice, bInvertJPEG, iJPEGQuality, False)
        End If

    End Sub

    Private Sub menuSaveFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuSaveFile.Click
        'Save file
        SaveFileDialog.FileName = CurrentFile
        SaveFileDialog.AddExtension = True
        SaveFileDialog.Filter = ixremexModel.FileFormatFilter
        SaveFileDialog.DefaultExt = ixremexModel.FileFormatExtension
        SaveFileDialog.FilterIndex = 1
        ' [ Added to prevent mutiple repetitive confirm dialogs ]
        SaveFileDialog.OverwritePrompt = True
        Dim Result As DialogResult = SaveFileDialog.ShowDialog()
        If Result = System.Windows.Forms.DialogResult.OK Then
            SaveFile(SaveFileDialog.FileName)
        End If
    End Sub
    Private Sub menuExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuExport.Click
        'Export CSV of markers and Trace data
        ExportCSV("", 0)
    End Sub

    ' --------------Right Click Menu Items-------------------------
    Private Sub menuDeleteNode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuDeleteNode.Click
        ' Shift all of the node data down one and decrement the node count
        Dim iTmp As Short
        If ActiveNode >= 0 And ActiveLine >= 0 Then
            ' Moves every later node down one slot over the deleted one. The old last slot keeps
            ' its values but falls outside the new count.
            For iTmp = ActiveNode + 1 To LimitNodeCount(ActiveLine) - 1
                LimitLines(ActiveLine, 0, iTmp - 1) = LimitLines(ActiveLine, 0, iTmp)
                LimitLines(ActiveLine, 1, iTmp - 1) = LimitLines(ActiveLine, 1, iTmp)
            Next iTmp
            LimitNodeCount(ActiveLine) = CShort(LimitNodeCount(ActiveLine) - 1)
            SetUpControl()
        End If
    End Sub

    Private Sub menuAddNode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuAddNode.Click
        ' Shift all of the node data up one and add the node in half way from the origonal node
        Dim iTmp As Short
        Dim newX As Single
        If ActiveNode >= 0 AndAlso ActiveLine >= 0 AndAlso LimitNodeCount(ActiveLine) <= 320 Then
            ' With a single node there is no neighbour to average with. The second node is placed
            ' 10 pixels to the right on screen, no further than the graph width, and copies the
            ' first node's amplitude.
            If (ActiveNode = 0) And (LimitNodeCount(ActiveLine) = 1) Then
                LimitNodeCount(ActiveLine) = 2
                ' Set the node outside of the Active Line range
                ' Either 10 to the right or the ending of the graph
                newX = ScaleX(LimitLines(ActiveLine, 0, 0)) + 10
                If newX > GraphBox.Width Then newX = GraphBox.Width
                LimitLines(ActiveLine, 0, 1) = CSng(InverseX(newX, GraphBox))
                LimitLines(ActiveLine, 1, 1) = LimitLines(ActiveLine, 1, 0)
            ElseIf ActiveNode < LimitNodeCount(ActiveLine) - 1 Then
                LimitNodeCount(ActiveLine) = CShort(LimitNodeCount(ActiveLine) + 1)
                For iTmp = LimitNodeCount(ActiveLine) - 1 To ActiveNode + 2 Step -1
                    LimitLines(ActiveLine, 0, iTmp) = LimitLines(ActiveLine, 0, iTmp - 1)
                    LimitLines(ActiveLine, 1, iTmp) = LimitLines(ActiveLine, 1, iTmp - 1)
                Next iTmp
                If LimitLines(ActiveLine, 0, iTmp) <> Single.MinValue Then LimitLines(ActiveLine, 0, iTmp) = (LimitLines(ActiveLine, 0, iTmp - 1) + LimitLines(ActiveLine, 0, iTmp)) / 2
                If LimitLines(ActiveLine, 1, iTmp) <> Single.MinValue Then LimitLines(ActiveLine, 1, iTmp) = (LimitLines(ActiveLine, 1, iTmp - 1) + LimitLines(ActiveLine, 1, iTmp)) / 2
            End If
            SetUpControl()
        End If
    End Sub

    Private Sub menuHorzLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHorzLeft.Click
        ' Shift the active node Hoizontally left.
        If ActiveNode > 0 And ActiveLine >= 0 Then
            ' Copying the previous node's amplitude makes the segment between them horizontal. The
            ' Vert handlers copy the frequency instead, which makes the segment vertical.
            LimitLines(ActiveLine, 1, ActiveNode) = LimitLines(ActiveLine, 1, ActiveNode - 1)
            SetUpControl()
        End If
    End Sub

    Private Sub menuHorzRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuHorzRight.Click
        ' Shift the active node Hoizontally right.
        If ActiveLine >= 0 AndAlso ActiveNode >= 0 AndAlso ActiveNode < LimitNodeCount(ActiveLine) - 1 Then
            LimitLines(ActiveLine, 1, ActiveNode) = LimitLines(ActiveLine, 1, ActiveNode + 1)
            SetUpControl()
        End If
    End Sub

    Private Sub menuVertLeft_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuVertLeft.Click
        ' Shift the active node vertically left.
        If ActiveNode > 0 And ActiveLine >= 0 Then
            LimitLines(ActiveLine, 0, ActiveNode) = LimitLines(ActiveLine, 0, ActiveNode - 1)
            SetUpControl()
        End If

    End Sub

    Private Sub menuVertRight_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuVertRight.Click
        ' Shift the active node vertically right.
        If ActiveLine >= 0 AndAlso ActiveNode >= 0 AndAlso ActiveNode < LimitNodeCount(ActiveLine) - 1 Then
            LimitLines(ActiveLine, 0, ActiveNode) = LimitLines(ActiveLine, 0, ActiveNode + 1)
            SetUpControl()
        End If

    End Sub

    Private Sub menuEditNode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuEditNode.Click
        ' Edit the values of the active node.
        Dim nodeEdit As frmNodeEdit
        nodeEdit = New frmNodeEdit
        If ActiveNode >= 0 And ActiveLine >= 0 Then
            ' Values go to and from the node dialog through shared members of frmNodeEdit. The
            ' instance only loads the grid and shows the dialog.
            frmNodeEdit.EditNodeFrequency = LimitLines(ActiveLine, 0, ActiveNode)
            frmNodeEdit.EditNodePower = LimitLines(ActiveLine, 1, ActiveNode)
            nodeEdit.LoadGrid()
            nodeEdit.ShowDialog()
            ' Clamp before the values are written back into the line.
            CheckForEditNodeOverflow()
            LimitLines(ActiveLine, 0, ActiveNode) = frmNodeEdit.EditNodeFrequency
            LimitLines(ActiveLine, 1, ActiveNode) = frmNodeEdit.EditNodePower
            SetUpControl()
        End If
        nodeEdit.Dispose()
    End Sub

    ''' <summary>
    ''' Moves an edited node that falls outside the axes back to 3 pixels inside the edge. powerPerPixel
    ''' holds the amplitude span per pixel of height, and freqPerPixel the frequency span per pixel of
    ''' width. For example, an axis of -100..0 on 400 pixels gives 0.25 per pixel, so a power above
    ''' 0 becomes -0.75.
    ''' </summary>
    Private Sub CheckForEditNodeOverflow()
        Dim powerPerPixel As Single = CSng((MaxY - MinY) / GraphBox.Height)
        Dim freqPerPixel As Single = CSng((MaxX - MinX) / GraphBox.Width)
        Dim EditFreq As Single = frmNodeEdit.EditNodeFrequency
        Dim EditPowr As Single = frmNodeEdit.EditNodePower
        Dim Pmax As Double = Math.Max(MaxY, MinY)
        Dim Pmin As Double = Math.Min(MaxY, MinY)
        Dim Fmax As Double = Math.Max(MaxX, MinX)
        Dim Fmin As Double = Math.Min(MaxX, MinX)

        If EditPowr > Pmax Then EditPowr = CSng(Pmax - 3 * powerPerPixel)
        If EditPowr < Pmin Then EditPowr = CSng(Pmin + 3 * powerPerPixel)
        If EditFreq > Fmax Then EditFreq = CSng(Fmax - 3 * freqPerPixel)
        If EditFreq < Fmin Then EditFreq = CSng(Fmin + 3 * freqPerPixel)

        frmNodeEdit.EditNodeFrequency = EditFreq
        frmNodeEdit.EditNodePower = EditPowr

    End Sub

    Private Sub menuTraceEditor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTraceEditor.Click
        ' start TraceEditor
        If CurrentFileName = "[Untitled]" Then
            menuSaveFile_Click(sender, New System.EventArgs)
            If CurrentFileName = "[Untitled]" Then Exit Sub
        Else
            SaveFile(CurrentFileName)
        End If
        bIHaveChanged = True
        traceForm = New TraceForm
        traceForm.Dock = DockStyle.Fill
        traceForm.Parent = Me
        traceForm.Open(CurrentFileName, iUnits)
        traceForm.Show()
    End Sub

    Private Sub OnTraceHide(sender As Object, e As System.EventArgs) Handles traceForm.HideEvent
        traceForm.Dispose()
        traceForm = Nothing
        bIHaveChanged = False
        'Open the File and get the Trace Data
        FileOpen(1, CurrentFileName, OpenMode.Binary)
        TraceData = Space(LOF(1))
        FileGet(1, TraceData)
        FileClose(1)

        'for ixremex version 1.8 & lower read markers from power/freg data
        If Version < 2.0! And CurrentFileName.ToLower.EndsWith(".obsai") = False Then
            ReadLimitValueslimit()
            ReadMarkerValues()
        Else
            ReadLimitValuesTrace2()
        End If
        ' The edited points are read back from the saved file.
        ReloadFromTrace()
        ResetMarkerAmpl()
        SetUpControl()
    End Sub

    Private Sub ResetMarkerAmpl()
        Dim myMarker As Integer
        If bDeltaActive = False Then
            For myMarker = 0 To 11
                If Markers(myMarker).Point >= 0 AndAlso Markers(myMarker).Mode <> "FIX" Then
                    SetMarker2Freq(Markers(myMarker).Freq, myMarker)
                End If
            Next
        Else
            For myMarker = 0 To 11
                If Markers(myMarker).Point >= 0 AndAlso Markers(myMarker).Mode <> "FIX" Then
                    SetMarker2Freq(Markers(myMarker).Freq, myMarker)
                End If
            Next
        End If
    End Sub
    Private Sub menuUndoZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuUndoZoom.Click
        ' Undo the last zoom.
        UndoZoom()
    End Sub

    Private Sub menuViewLimitLinesUpper_Click_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuViewLimitLinesUpper.Click
        ' toggles the Limit Lines and refreshes the graph
        bShowLimitLines(0) = Not bShowLimitLines(0) And bAllowLimitLines
        IsLimitLine(0)
        SetUpControl()
    End Sub

    Private Sub menuViewLimitLinesLower_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuViewLimitLinesLower.Click
        ' toggles the Limit Lines and refreshes the graph
        bShowLimitLines(1) = Not bShowLimitLines(1) And bAllowLimitLines
        IsLimitLine(1)
        SetUpControl()
    End Sub
    Private Sub IsLimitLine(LineIndex As Short)
        ' check if limit lines are not present
        ' and create default lines
        If bShowLimitLines(LineIndex) = True Then
            ' check if no line is defined
            If LimitNodeCount(LineIndex) >= 2 Then
                ' check if limit line is within range
                If (OutOfRange(LimitLines(LineIndex, 0, 0), DefMinX, DefMaxX) = True) Or
                    (OutOfRange(LimitLines(LineIndex, 0, LimitNodeCount(LineIndex) - 1), DefMinX, DefMaxX) = True) Then
                    ' the line coordinates are far apart
                    Dim answer As MsgBoxResult
                    answer = MsgBox("The limit line extends beyond the range of this measurement." &
                                    ControlChars.CrLf &
                                    "Would you like to reset the line to match the measurement range?",
                                    MsgBoxStyle.YesNo + MsgBoxStyle.Information + MsgBoxStyle.ApplicationModal, "Verify Limit Lines")
                    If answer = MsgBoxResult.Yes Then
                        ' reset line to default values
                        LimitNodeCount(LineIndex) = 2
                        ' Only endpoints that are out of range are moved. After the count is cut
                        ' to 2, node 1 is the last node kept.
                        If (OutOfRange(LimitLines(LineIndex, 0, 0), DefMinX, DefMaxX) = True) Then
                            LimitLines(LineIndex, 0, 0) = CSng(DefMinX + 0.025 * (DefMaxX - DefMinX))
                        End If
                        If (OutOfRange(LimitLines(LineIndex, 0, 1), DefMinX, DefMaxX) = True) Then
                            LimitLines(LineIndex, 0, 1) = CSng(DefMinX + 0.975 * (DefMaxX - DefMinX))
                        End If
                    End If
                End If 'line is out of default range
            Else
                ' limit count <2: no defined limit line
                ' generate a line with default values
                ' get default amplitude levels as 1st and 2nd quardant center
                LimitNodeCount(LineIndex) = 2
                LimitLines(LineIndex, 0, 0) = CSng(DefMinX + 0.025 * (DefMaxX - DefMinX))
                LimitLines(LineIndex, 0, 1) = CSng(DefMinX + 0.975 * (DefMaxX - DefMinX))
                LimitLines(LineIndex, 1, 0) = CSng(Convert2Units(DefMinY + (0.85 - 0.7 * LineIndex) *
                                                (DefMaxY - DefMinY), iUnits, 0, 50))
                LimitLines(LineIndex, 1, 1) = CSng(Convert2Units(DefMinY + (0.85 - 0.7 * LineIndex) *
                                                (DefMaxY - DefMinY), iUnits, 0, 50))
            End If 'limit ccount>2
        End If 'show line is true
    End Sub

    Private Sub menuMousePosition_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuMousePosition.Click
        ' set the position coorinates in the menubuttons display to the Position state
        iMouseMode = MouseModes.Position
        RaiseEvent MouseModeChange(Me, e)

    End Sub

    Private Sub menuMouseDistance_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
                Handles menuMouseDistance.Click
        ' set the position coorinates in the menubuttons display to the Distance state
        iMouseMode = MouseModes.Distance
        RaiseEvent MouseModeChange(Me, e)
    End Sub

    Private Sub menuMouseZoom_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles menuMouseZoom.Click
        ' set the position coorinates in the menubuttons display to the Zoom state
        If bCanZoom Then
            iMouseMode = MouseModes.Zoom
            RaiseEvent MouseModeChange(Me, e)
        End If
    End Sub

    Private Sub menuMouseDragOverlay_Click(sender As System.Object, e As System.EventArgs) Handles menuMouseDragOverlay.Click
        ' Drag Overlay Masks
        iMouseMode = MouseModes.DragOverlay
        RaiseEvent MouseModeChange(Me, e)
    End Sub

    Private Sub menuTextLargest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTextLargest.Click
        ' Largest Text
        iFontSize = 14
        If bAutoRedraw Then SetUpControl()
    End Sub

    Private Sub menuTextLarger_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTextLarger.Click
        ' Larger Text
        iFontSize = 10
        If bAutoRedraw Then SetUpControl()
    End Sub

    Private Sub menuTextMedium_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTextMedium.Click
        ' Medium font Text
        iFontSize = 9
        If bAutoRedraw Then SetUpControl()
    End Sub

    Private Sub menuTextSmaller_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTextSmaller.Click
        ' smaller Text
        iFontSize = 8
        If bAutoRedraw Then SetUpControl()
    End Sub

    Private Sub menuTextSmallest_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuTextSmallest.Click
        ' Smallest Text
        iFontSize = 7
        If bAutoRedraw Then SetUpControl()
    End Sub

    Private Sub menuViewMarkerTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuViewMarkerTable.Click
        ' toggle the marker table and refresh the graph.
        bShowMarkerTable = Not bShowMarkerTable And bAllowMarkers
        SetUpControl()
    End Sub

    Private Sub menuCompressMarkerTable_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuCompressMarkerTable.Click
        ' compress the marker Table
        bCompressMarkerTable = Not bCompressMarkerTable
        SetUpControl()
    End Sub

    Private Sub menuMarkersNumbers_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMarkersNumbers.Click
        ' Show marker numbers
        bShowMarkerNumbers = Not bShowMarkerNumbers
        If bAutoRedraw Then SetUpControl()
    End Sub

    Private Sub menuMarkersRefMarker1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMarkersRefMarker1.Click
        ' toggle using marker 1 as a reference marker
        bMarker1asReference = Not bMarker1asReference
        SetUpControl()
    End Sub

    Private Sub menuMarkersInConcert_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMarkersInConcert.Click
        ' toggle markers working in concert.
        bMarkerConcert = Not bMarkerConcert
    End Sub

    Private Sub menuMarkersResetPositions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMarkersResetPositions.Click
        ' Reset the marker positions to their default locations
        ResetMarkerPositions()
    End Sub

    Private Sub menuMarkerLine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMarkerLine.Click
        ' select marker type line
        iMarkerType = MarkerTypes.Line
        SaveMarkerType()
        If bAutoRedraw Then SetUpControl()
    End Sub

    Private Sub menuMarkerInverted_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMarkerInverted.Click
        ' select inverted triangle marker type inverted triangle
        iMarkerType = MarkerTypes.InvertedTriangle
        SaveMarkerType()
        If bAutoRedraw Then SetUpControl()
    End Sub

    Private Sub menuMarkerSnap2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles menuMarkerSnap2.Click
        ' toggle snap to sample status then refresh display
        bSnaptoPoint = Not bSnaptoPoint
        SetUpControl()
    End Sub
    Private Sub SaveMarkerType()
        ' Save the marker type.
        ' 0 = Line; 1 = Inverted Triangle
        Dim regKey As RegistryKey = Registry.CurrentUser.OpenSubKey("Software\CYRIREX\CurrentApp", True)
        If regKey IsNot Nothing Then
            ' 0 is stored for Line and 1 for any other type.
            regKey.SetValue("Marker Type", IIf(iMarkerType = MarkerTypes.Line, 0, 1))
            ' Flush, not Close: under Mono, closing this second writable handle marks the view's key deleted.
            regKey.Flush()
        End If

    End Sub

    Private Sub MenuNoteAdd_Click(sender As Object, e As EventArgs) Handles MenuNoteAdd.Click
        'Add a new annotation
        If NoteCount < Annotations.Length Then
            ' Reset the Top of the annotation so that it will be visible at start of annotation
            If iUnits = 0 Then
                Annotations(NoteCount).Freq = CSng(MinX)
                Annotations(NoteCount).Top = CSng(MaxY)
            Else
                Annotations(NoteCount).Freq = CSng(MinX)
                Annotations(NoteCount).Top = CSng((MaxY - MinY) / 10)
            End If
            Annotations(NoteCount).RightSide = False
            Annotations(NoteCount).Visible = True
            Annotations(NoteCount).Coords = True
            Annotations(NoteCount).Text = "Click and drag to move." & vbCrLf & "Double-click to edit."
            NoteCount += 1
            SetUpControl()
        End If
    End Sub

    Private Sub MenuNoteEdit_Click(sender As Object, e As EventArgs) Handles MenuNoteEdit.Click
        EditAnnotation()
    End Sub

    ' Hide and Delete act on the note picked by the right-click that opened the menu.
    Private Sub MenuNoteHide_Click(sender As Object, e As EventArgs) Handles MenuNoteHide.Click
        Annotations(SelectedNote).Visible = False
        SetUpControl()
    End Sub

    Private Sub MenuNoteDelete_Click(sender As Object, e As EventArgs) Handles MenuNoteDelete.Click
        ' The notes after it move down one place.
        For i As Integer = SelectedNote To NoteCount - 2
            Annotations(i) = Annotations(i + 1)
        Next
        NoteCount -= 1
        SelectedNote = -1
        SetUpControl()
    End Sub

    Private Sub MenuNoteShowAll_Click(sender As Object, e As EventArgs) Handles MenuNoteShowAll.Click
        For i As Integer = 0 To NoteCount - 1
            Annotations(i).Visible = True
        Next
        SetUpControl()
    End Sub


End Class
