Imports Raptor

Partial Public Class SMCAAView
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Raised when the user edits the title or subtitle, so the host can update its caption.
    ''' </summary>
    Public Event TitleChanged As EventHandler

    ''' <summary>
    ''' While True every display change redraws at once. Setting it True redraws now.
    ''' </summary>
    Public Property AutoRedraw() As Boolean
        Get
            AutoRedraw = bAutoRedraw
        End Get
        Set(ByVal Value As Boolean)
            bAutoRedraw = Value
            ' Assigning True calls SetUpControl at once. ImportCSV therefore works through the
            ' bAutoRedraw field while it loads, then assigns this property last so that only one
            ' redraw happens.
            If bAutoRedraw = True Then SetUpControl()
        End Set
    End Property

    ''' <summary>
    ''' A read-only view of CurrentFile. LoadOverlayData takes the folder from this path to find
    ''' overlays that were saved with a relative name.
    ''' </summary>
    Public ReadOnly Property CurrentFileName() As String
        Get
            CurrentFileName = CurrentFile
        End Get
    End Property

    ''' <summary>
    ''' Instrument lines for summaries and reports, one "Name = value" per line.
    ''' </summary>
    Public Function DeviceInfo() As String
        ' With no adapter, the text is built from keys parsed out of TraceData, so only two lines
        ' (model and serial number) come back instead of five.
        If raptorAdapter Is Nothing Then
            Return "Model = " & ExtractParameter(TraceData, "UNIT_NAME", -1, 1, "") & vbCrLf & _
                "Serial Number = " & ExtractParameter(TraceData, "SN", -1, 1, "")
        End If
        Dim measParams As MeasurementParameters = raptorAdapter.MeasurementSummary
        Return "Model = " & measParams.InstrumentModel & vbCrLf & _
            "Serial Number = " & measParams.SerialNumber & vbCrLf & _
            "Options = " & measParams.FormattedOptionsString & vbCrLf & _
            "Firmware Version = " & measParams.BaseVer & vbCrLf & _
            "Device Name = " & measParams.DeviceName
    End Function

    ''' <summary>
    ''' A digit, decimal separator or "-" typed while txtFocusShift holds the focus starts a typed
    ''' position for the active marker: txtMarkerEntry opens over the marker table with that
    ''' character, and Enter there moves the marker.
    ''' </summary>
    Private Sub SetTextEntry(ByVal e As System.Windows.Forms.KeyPressEventArgs)
        ' Handled is set before any check, so the key never reaches txtFocusShift, even when one
        ' of the early exits below is taken.
        e.Handled = True
        ' Nothing opens without an active marker or while the marker table is hidden, because the
        ' entry box is placed over a row of that table.
        If MyData.ActiveMarker < 0 Or Not bShowMarkerTable Then Exit Sub
        If Not (IsNumeric(e.KeyChar) Or e.KeyChar = CultureDot Or e.KeyChar = "-") Then Exit Sub
        ' The box goes on the table row that shows the active marker, or on row 0 if that marker
        ' has no visible row. For example, VisibleMarkerRows {0, 2, 5} with marker 5 gives row 2,
        ' so the top is MFreqTop + 2 * MFreqRH.
        Dim iRow As Integer = Array.IndexOf(VisibleMarkerRows, CInt(MyData.ActiveMarker))
        If iRow < 0 Then iRow = 0
        ' In delta mode the box covers the delta column instead of the frequency column.
        txtMarkerEntry.SetBounds(If(MyData.bDeltaActive, MDeltaLeft, MFreqLeft), MFreqTop + iRow * MFreqRH, MFreqWidth, MFreqRH)
        lblUnits.Text = " MHz"
        lblUnits.Location = New Point(txtMarkerEntry.Right, txtMarkerEntry.Top)
        lblUnits.Visible = True
        ' The typed key becomes the first character, and the caret is set after it so that further
        ' keys append.
        txtMarkerEntry.Text = e.KeyChar
        txtMarkerEntry.Visible = True
        txtMarkerEntry.Focus()
        txtMarkerEntry.SelectionStart = txtMarkerEntry.Text.Length
    End Sub

    ''' <summary>
    ''' True when both points lie in the same graph box.
    ''' </summary>
    Private Function InSameBox(ByVal X1 As Integer, ByVal Y1 As Integer, ByVal X2 As Integer, ByVal Y2 As Integer) As Boolean
        Dim Type1, Type2 As BoxTypes
        Dim Box1 As Integer = BoxNumber(X1, Y1, Type1)
        Dim Box2 As Integer = BoxNumber(X2, Y2, Type2)
        ' Both types must differ from BoxTypes.None, so two points outside every box do not count
        ' as one box even when their box numbers match.
        Return Type1 <> BoxTypes.None And Type2 <> BoxTypes.None And Box1 = Box2
    End Function

    ''' <summary>
    ''' Opens PlotSetup on this view's settings. PlotSetup writes its shared members only on OK,
    ''' so after Cancel they read back unchanged.
    ''' </summary>
    Public Sub ShowEditDialog()
        ' PlotSetup is used both as the form and as a store of shared fields. The view fills the
        ' shared fields before ShowDialog and reads them back after it returns, whatever button
        ' closed the dialog.
        Dim frm As New PlotSetup(raptorAdapter, sphScales)
        Dim I As Integer
        Dim Names() As String = {"", "Smith Chart Reflection", "", "", "Return Loss Reflection", "VSWR Reflection", "Cable Loss Reflection", "Phase Reflection", "Rho Reflection", "", "Group Delay Reflection", "DTF Return Loss", "DTF VSWR", "Gain Transmission", "Phase Transmission", "Magnitude Transmission", "", "milliRho Reflection", "Group Delay Transmission"}
        ' Math.Max turns a negative FieldMenuMode into 0, so the Captions bound below never goes
        ' negative.
        PlotSetup.MenuMode = Math.Max(0, MyData.FieldMenuMode)
        ' Captions is sized for rows 0 to MenuMode, but only row MenuMode is filled from Names.
        ' The lower rows stay Nothing.
        PlotSetup.Captions = New String(PlotSetup.MenuMode, UBound(Names)) {}
        For I = 0 To UBound(Names)
            PlotSetup.Captions(PlotSetup.MenuMode, I) = Names(I)
        Next
        ' The four graph boxes are passed by type so that the dialog can change which plot each
        ' box shows.
        For I = 0 To 3
            PlotSetup.gBox(I) = GraphBoxes(I).GraphType
        Next
        PlotSetup.CurrentFile = CurrentFile
        PlotSetup.TraceMode = MyData.iDrawComplexMode
        PlotSetup.DistUnits = DistUnits
        PlotSetup.S11Valid = MyData.S11Valid
        PlotSetup.S21Valid = MyData.S21Valid
        PlotSetup.AppVersion = AppVersion
        PlotSetup.TraceData = TraceData
        PlotSetup.iMarkerType = iMarkerType
        PlotSetup.iFontSize = iFontSize
        PlotSetup.bShowMarkerTable = bShowMarkerTable
        PlotSetup.bSnaptoPoint = bSnaptoPoint
        PlotSetup.bTraceSmoothing = bTraceSmoothing
        PlotSetup.SmoothingPercent = SmoothingPercent
        PlotSetup.bWeightedAverage = bWeightAverage
        PlotSetup.bTraceMath = bTraceMath
        PlotSetup.iTraceMathMode = iTraceMathMode
        PlotSetup.bShowGhostTrace = bShowGhostTrace
        PlotSetup.bInvertJPEG = bInvertJPEG
        PlotSetup.ApertureValue = ApertureValue
        PlotSetup.Overlays = Overlays
        ' Limit settings are exchanged only for the box of the active channel.
        With GraphBoxes(MyData.ActiveChannel)
            PlotSetup.bShowUpperLimt = .bShowUpperLimit
            PlotSetup.bShowLowerLimt = .bShowLowerLimit
            PlotSetup.iUpperNodeCount = .LimitNodeCount(0)
            PlotSetup.iLowerNodeCount = .LimitNodeCount(1)
            PlotSetup.UpperLimit = .LimitLines(0, 1, 0)
            PlotSetup.LowerLimit = .LimitLines(1, 1, 0)
        End With
        frm.StartPosition = FormStartPosition.CenterParent
        frm.ShowDialog()

        CurrentFile = PlotSetup.CurrentFile
        iMarkerType = PlotSetup.iMarkerType
        iFontSize = PlotSetup.iFontSize
        bShowMarkerTable = PlotSetup.bShowMarkerTable
        bSnaptoPoint = PlotSetup.bSnaptoPoint
        bTraceSmoothing = PlotSetup.bTraceSmoothing
        SmoothingPercent = PlotSetup.SmoothingPercent
        bWeightAverage = PlotSetup.bWeightedAverage
        bTraceMath = PlotSetup.bTraceMath
        iTraceMathMode = PlotSetup.iTraceMathMode
        bShowGhostTrace = PlotSetup.bShowGhostTrace
        ApertureValue = PlotSetup.ApertureValue
        DistUnits = PlotSetup.DistUnits
        Overlays = PlotSetup.Overlays
        ' Overlays that were switched on in the dialog but have no data yet are read from disk
        ' now, in the current draw mode.
        For I = 0 To OverlayUBound
            If Overlays(I).bShowOverlay And Not Overlays(I).HaveData Then LoadOverlayData(MyData.iDrawComplexMode, Overlays(I))
        Next
        With GraphBoxes(MyData.ActiveChannel)
            .bShowUpperLimit = PlotSetup.bShowUpperLimt
            .bShowLowerLimit = PlotSetup.bShowLowerLimt
        End With
        ' A box whose type changed loses its YData and is rescaled, unless it became Unknown. A
        ' box that kept its type is rescaled as long as it is in use, so every box not set to
        ' Unknown gets a fresh scale after the dialog.
        For I = 0 To 3
            If GraphBoxes(I).GraphType <> PlotSetup.gBox(I) Then
                GraphBoxes(I).GraphType = PlotSetup.gBox(I)
                GraphBoxes(I).YData = Nothing
                If PlotSetup.gBox(I) <> DrawModes.Unknown Then RaptorGetGraphScale(GraphBoxes(I), True)
            ElseIf GraphBoxes(I).GraphType <> DrawModes.Unknown Then
                RaptorGetGraphScale(GraphBoxes(I), True)
            End If
        Next
        ' SetUpControl runs last so that the redraw sees every setting applied above.
        SetUpControl()
    End Sub

    Private Sub TitleChange()
        Dim BoxTitle As String
        ' The current title is offered as the default text, so pressing OK unchanged keeps the
        ' same value.
        BoxTitle = InputBox("Enter a new title for this screen", "Enter Title", sTitle)
        ' InputBox returns an empty string on Cancel, so Cancel or a blank entry keeps the old
        ' title.
        If BoxTitle > "" Then
            sTitle = BoxTitle
            ' Assigning the property instead of the field calls SetUpControl, so the new title is
            ' drawn at once.
            AutoRedraw = True
            RaiseEvent TitleChanged(Me, New EventArgs())
            bIHaveChanged = True
        End If
    End Sub

    ''' <summary>
    ''' Works the same way as TitleChange but on sSubtitle, and it also raises TitleChanged so the
    ''' host can refresh.
    ''' </summary>
    Private Sub SubTitleChange()
        Dim BoxTitle As String
        BoxTitle = InputBox("Enter a new subtitle for this measurement", "Enter Subtitle", sSubtitle)
        If BoxTitle > "" Then
            sSubtitle = BoxTitle
            AutoRedraw = True
            RaiseEvent TitleChanged(Me, New EventArgs())
            bIHaveChanged = True
        End If
    End Sub

    Private Sub OperatorNameChange()
        Dim sNewOperatorName As String
        sNewOperatorName = InputBox("Enter a new Operator Name for this measurement", "Enter Operator Name", sOperatorName)
        If sNewOperatorName > "" Then
            ' The name and #OPERATOR_NAME are set only when no name exists yet; a later entry only
            ' reaches the registry.
            If String.IsNullOrEmpty(sOperatorName) Then
                sOperatorName = sNewOperatorName
                InsertParameter(TraceData, "#OPERATOR_NAME", sOperatorName, True)
                bIHaveChanged = True
            End If
            ' The registry value is written on every non-blank entry. It therefore holds the
            ' latest name even when TraceData keeps the first one.
            currentFolderRegKey.SetValue("Operator Name", sNewOperatorName)
            AutoRedraw = True
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern as OperatorNameChange. #TOWER_NAME goes into TraceData only while
    ''' sTowerName is empty, and the registry receives every non-blank entry.
    ''' </summary>
    Private Sub TowerNameChange()
        Dim sNewTowerName As String
        sNewTowerName = InputBox("Enter a new Tower Name for this measurement", "Enter Tower Name", sTowerName)
        If sNewTowerName > "" Then
            If String.IsNullOrEmpty(sTowerName) Then
                sTowerName = sNewTowerName
                ' The True argument is passed on to InsertParameter along with the key and the
                ' name.
                InsertParameter(TraceData, "#TOWER_NAME", sTowerName, True)
                bIHaveChanged = True
            End If
            ' The value is written under currentFolderRegKey, so later measurements saved there
            ' can reuse it.
            currentFolderRegKey.SetValue("Tower Name", sNewTowerName)
            AutoRedraw = True
        End If
    End Sub

End Class
