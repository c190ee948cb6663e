Partial Public Class IXREMEXView
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' The file shown, as the host and the trace editor name it; the same field as CurrentFile.
    ''' </summary>
    Public Property CurrentFileName() As String
        Get
            CurrentFileName = CurrentFile
        End Get
        Set(value As String)
            CurrentFile = value
        End Set
    End Property

    ''' <summary>
    ''' While True the view redraws after each change; setting it True redraws at once.
    ''' </summary>
    Public Property AutoRedraw() As Boolean
        Get
            AutoRedraw = bAutoRedraw
        End Get
        Set(value As Boolean)
            bAutoRedraw = value
            If value And HaveData Then SetUpControl()
        End Set
    End Property

    ''' <summary>
    ''' Loads the measurement file: the data model, its traces (Trace1 to Trace6), markers, limit
    ''' lines, measurement window, overlays, notes and titles. TraceData already holds the file's text. Key=value text
    ''' is read as a limit file is: its limit lines over a hidden placeholder trace.
    ''' </summary>
    Private Sub OpenIXREMEX(ByVal Filename As String)
        Dim I As Integer
        Dim hldr() As String

        If Not TraceData.TrimStart().StartsWith("<") Then
            limitextension = True
            Version = rVal(ExtractParameter("Version", -1, 1, ""))
            OpenIXREMEXLimit(Filename)
            ReadLimitValues()
            SetUpControl()
            Exit Sub
        End If

        ' A file whose checksum does not match is refused, and the view keeps no model of it.
        Dim Model As BaseDataModel = RaptorDataModel.CreateInstance(Filename)
        CheckSumFailed = Not Model.IsChecksumValid
        If CheckSumFailed Then
            If (iPreviewMode = 0) And bShowMessages Then
                MsgBox("Checksum is not valid.  File cannot be loaded." & vbCrLf & Filename, MsgBoxStyle.Critical, "File Open Error")
            End If
            Exit Sub
        End If
        ixremexModel = Model

        bAutoRedraw = False
        Version = rVal(ixremexModel.Header?.FileFormatVersion?.value & "")
        nCurrentView = ViewModes.Spectrum
        ActiveMeasurement = ixremexModel.MeasurementSubMode
        iUnits = 0
        RefLevelOffset = GetRefLevelOffsetdB(0)

        ' Frequencies are kept in MHz; every trace spans the measurement's start to stop.
        Dim StartF As Double = rVal(ixremexModel.GetSpectrumSetting("StartFrequency").value) / 1000000
        Dim StopF As Double = rVal(ixremexModel.GetSpectrumSetting("StopFrequency").value) / 1000000
        FreqCenter = (StartF + StopF) / 2
        FreqSpan = StopF - StartF
        ZeroSpan = FreqSpan = 0
        If ZeroSpan Then ExtractZeroSpanSweepTime()

        ' The first trace in the file is the main trace; the others go to their own slots.
        Dim MultiTrace As Boolean = ixremexModel.InstrumentClass = InstrumentModelClass.MS276XA Or ixremexModel.InstrumentClass = InstrumentModelClass.MS20X0A
        Dim Status As Integer = If(MultiTrace, ixremexModel.GetTraceStatus(), 1)
        TraceCount = 0
        For n As Integer = 1 To 6
            If n = 1 Or (Status And (1 << (n - 1))) <> 0 Then
                Dim Points As Object() = If(n = 1, ixremexModel.GetTrace(), ixremexModel.GetTraceData(n))
                Dim x(Points.Length - 1), y(Points.Length - 1) As Double
                For I = 0 To Points.Length - 1
                    x(I) = StartF + I * FreqSpan / Math.Max(Points.Length - 1, 1)
                    y(I) = rVal(Points(I).value)
                Next
                Select Case n
                    Case 1 : MydBm = y.Clone() : SetData(x, y)
                    Case 2 : SetDataTrace1(x, y) : FreqCenter2 = FreqCenter : FreqSpan2 = FreqSpan
                    Case 3 : SetDataTrace2(x, y) : FreqCenter3 = FreqCenter : FreqSpan3 = FreqSpan
                    Case 4 : SetDataTrace3(x, y) : FreqCenter4 = FreqCenter : FreqSpan4 = FreqSpan
                    Case 5 : SetDataTrace4(x, y) : FreqCenter5 = FreqCenter : FreqSpan5 = FreqSpan
                    Case 6 : SetDataTrace5(x, y) : FreqCenter6 = FreqCenter : FreqSpan6 = FreqSpan
                End Select
                TraceCount += 1
            End If
        Next
        GetDefaultScaleFromFile(True)

        ' The marker table rows follow Markers(0) to Markers(11), as the marker preset builds them.
        markerTableModel = New List(Of IXREMEX.MarkerInfo)()
        SetupMarkerTable()
        ReadMarkerValues()
        For I = 0 To 11
            If (Markers(I).State And MarkerStates.Enable) = MarkerStates.Enable Then
                Dim mi As IXREMEX.MarkerInfo = IXREMEX.MarkerInfo.Create(I + 1, GetMarkerModeFromState(Markers(I).State), Markers(I).Freq, Markers(I).Power, Markers(I).Trace + 1)
                If (Markers(I).State And MarkerStates.DeltaRef) = MarkerStates.DeltaRef Then mi.MarkerReference = Markers(I).ref
                mi.MarkerState = 1
                markerTableModel.Add(mi)
            Else
                markerTableModel.Add(IXREMEX.MarkerInfo.Create(I + 1, IXREMEX.MarkerMode.Off, 0, 0, 0))
            End If
        Next
        markerTable.DataSource = markerTableModel
        UpdateMarkerTableValues()
        ReadLimitValuesTrace2()
        ReadMeasurementWindow()

        ' Titles, operator, tower, overlays and notes come back from the appendix SaveFile writes.
        sTitle = "Spectrum Analyzer Data"
        sSubtitle = StripBasefile(Filename, True)
        NoteCount = 0
        Dim Appendix As Object = ixremexModel.Appendix
        If Appendix IsNot Nothing Then
            If Appendix.Title IsNot Nothing Then sTitle = Appendix.Title.value
            If Appendix.SubTitle IsNot Nothing Then sSubtitle = Appendix.SubTitle.value
            If Appendix.Operator IsNot Nothing Then sOperatorName = Appendix.Operator.name
            If Appendix.Tower IsNot Nothing Then sTowerName = Appendix.Tower.name
            If Appendix.Overlays IsNot Nothing Then
                For I = 0 To Math.Min(Appendix.Overlays.Length, 5) - 1
                    Overlays(I).bShowOverlay = LCase(Appendix.Overlays(I).state) = "true"
                    Overlays(I).Name = Appendix.Overlays(I).value & ""
                Next
            End If
            If Appendix.Notes IsNot Nothing Then
                For I = 0 To Math.Min(Appendix.Notes.Length, Annotations.Length) - 1
                    ' Each note is "1=freq; top; right side; visible; coords; text".
                    hldr = Split(Appendix.Notes(I).value & "", "=", 2)
                    If hldr.Length = 2 Then
                        hldr = Split(hldr(1), ";")
                        If hldr.Length = 6 Then
                            Annotations(NoteCount).Freq = Val(hldr(0))
                            Annotations(NoteCount).Top = Val(hldr(1))
                            Annotations(NoteCount).RightSide = hldr(2).Trim().ToUpper() = "TRUE"
                            Annotations(NoteCount).Visible = hldr(3).Trim().ToUpper() = "TRUE"
                            Annotations(NoteCount).Coords = hldr(4).Trim().ToUpper() = "TRUE"
                            Annotations(NoteCount).Text = Replace(hldr(5).Trim(), "<cr>", vbCrLf)
                            NoteCount += 1
                        End If
                    End If
                Next
            End If
        End If

        xLbl = "Frequency (MHz)"
        yLbl = sUnits
        sViewMode = "Spectrum Analyzer"
        bShowMarkerTable = True
        AutoRedraw = True
    End Sub

    ''' <summary>
    ''' The measurement window of the file's active measurement: the banner and rows
    ''' DrawMeasurementWindow shows, the channel lines the grid draws and the SEM mask. The results
    ''' come from the mode's MeasurementData; the widths from its settings (Hz): ChannelPower
    ''' ChannelPowerBandwidth; OBW OccupiedBandwidthMethod ("PERC" or x dB); ACPR
    ''' MainChannelBandwidth, AdjacentChannelBandwidth, AlternateChannelBandwidth, ChannelSpacing;
    ''' SEM SemMaskType (a SemMask name), SemChannelBandwidth, SemOffsetType, SemCustomMask.
    ''' </summary>
    Private Sub ReadMeasurementWindow()
        Dim Mode As MeasurementMode = ActiveMeasurement
        MeasurementHeight = 0
        MeasurementWidth = 0
        Array.Clear(MeasurementText, 0, MeasurementText.Length)
        ChannelPowerWidth = 0 : AdjChannelPowerWidth = 0 : AltChannelPowerWidth = 0 : ChannelSpacing = 0
        ObwXdbStartFreq = 0 : ObwXdbStopFreq = 0
        semMask = Nothing

        Select Case Mode
            Case MeasurementMode.ChannelPower
                sMeasurementMode = "Channel Power"
                ChannelPowerWidth = rVal(ModeValue(Mode, "ChannelPowerBandwidth")) / 1000000
                AddMeasurementRow("Channel Power", MeasurementValue(Mode, "power", "dBm"))
                AddMeasurementRow("Power Density", MeasurementValue(Mode, "density", "dBm/Hz"))
            Case MeasurementMode.OBW
                sMeasurementMode = "Occupied Bandwidth"
                Dim Method As String = ModeValue(Mode, "OccupiedBandwidthMethod")
                Dim Bandwidth As Double
                If Method = "PERC" Then
                    Bandwidth = rVal(ixremexModel.GetMeasurementData(Mode, "percentBandwidth") & "") / 1000000
                Else
                    Bandwidth = rVal(ixremexModel.GetMeasurementData(Mode, "xdbBandwidth") & "") / 1000000
                    ObwXdbStartFreq = rVal(ixremexModel.GetMeasurementData(Mode, "xdbStartFrequency") & "") / 1000000
                    ObwXdbStopFreq = rVal(ixremexModel.GetMeasurementData(Mode, "xdbEndFrequency") & "") / 1000000
                End If
                ' The grid reads the method again to place the lines, so they need it in the file.
                If Method > "" Then ChannelPowerWidth = Bandwidth
                AddMeasurementRow("Occupied Bandwidth", If(Bandwidth > 0, ScaleFreq(Bandwidth), "- -"))
                AddMeasurementRow("Channel Power", MeasurementValue(Mode, "channelPower", "dBm"))
            Case MeasurementMode.ACPR
                sMeasurementMode = "Adjacent Channel Power"
                ChannelPowerWidth = rVal(ModeValue(Mode, "MainChannelBandwidth")) / 1000000
                AdjChannelPowerWidth = rVal(ModeValue(Mode, "AdjacentChannelBandwidth")) / 1000000
                AltChannelPowerWidth = rVal(ModeValue(Mode, "AlternateChannelBandwidth")) / 1000000
                ChannelSpacing = rVal(ModeValue(Mode, "ChannelSpacing")) / 1000000
                ' Three rows take the column layout: the label, then the lower and upper channel.
                AddMeasurementRow("Main Channel", "", MeasurementValue(Mode, "main", "dBm"))
                AddMeasurementRow("Adjacent (Lower / Upper)", MeasurementValue(Mode, "lowerAdjacentRel", "dBc"), MeasurementValue(Mode, "upperAdjacentRel", "dBc"))
                AddMeasurementRow("Alternate (Lower / Upper)", MeasurementValue(Mode, "lowerAlternateRel", "dBc"), MeasurementValue(Mode, "upperAlternateRel", "dBc"))
            Case MeasurementMode.SEM
                Dim RefPower As Double = rVal(ixremexModel.GetMeasurementData(Mode, "referenceChannelPwr") & "")
                semMask = New SemMask(ModeValue(Mode, "SemMaskType"), FreqCenter * 1000000, rVal(ModeValue(Mode, "SemChannelBandwidth")),
                                      RefPower, ModeValue(Mode, "SemOffsetType"), ModeValue(Mode, "SemCustomMask"))
                sMeasurementMode = "Spectral Emission Mask " & semMask.GetDisplayName()
                AddMeasurementRow("Reference Channel Power", MeasurementValue(Mode, "referenceChannelPwr", "dBm"))
                ' Every segment's results must pass the mask for the measurement to pass.
                Dim Segments As Object = ixremexModel.GetMeasurementData(Mode, "SemSegments")
                Dim Verdict As String = "- -"
                If Segments IsNot Nothing Then
                    Verdict = "PASS"
                    For Each Segment As Object In Segments
                        If Segment.Result IsNot Nothing Then
                            For Each Result As Object In Segment.Result
                                If Result.limitPass = 0 Then Verdict = "FAIL"
                            Next
                        End If
                    Next
                End If
                AddMeasurementRow("Mask Test", Verdict)
            Case MeasurementMode.THD
                sMeasurementMode = "Total Harmonic Distortion"
                ' The fundamental and the harmonics after it are the seven THD markers.
                Dim Fundamental As THDMeasurement.Fundamental = ixremexModel.GetMeasurementData(Mode, "Fundamental")
                Dim Harmonics As THDMeasurement.Harmonic() = ixremexModel.GetMeasurementData(Mode, "Harmonics")
                Dim Results As THDMeasurement.THD() = ixremexModel.GetMeasurementData(Mode, "THD")
                If Fundamental IsNot Nothing Then
                    Markers_THD(0).Freq = rVal(Fundamental.Frequency) / 1000000
                    Markers_THD(0).Power = rVal(Fundamental.Level)
                    AddMeasurementRow("Fundamental " & ScaleFreq(Markers_THD(0).Freq), Format(Markers_THD(0).Power, "0.00") & " dBm")
                End If
                For I As Integer = 0 To Math.Min(If(Harmonics?.Length, 0), 6) - 1
                    Markers_THD(I + 1).Freq = rVal(Harmonics(I).Frequency) / 1000000
                    Markers_THD(I + 1).Power = rVal(Harmonics(I).Level)
                Next
                For Each Result As THDMeasurement.THD In If(Results, New THDMeasurement.THD() {})
                    ' A value read from XML without a type comes as its text node.
                    Dim Value As Object = Result.Value
                    If TypeOf Value Is Xml.XmlNode() Then Value = DirectCast(Value, Xml.XmlNode())(0).Value
                    AddMeasurementRow(Result.Name, Value & " " & Result.Units)
                Next
            Case Else
                sMeasurementMode = ""
        End Select
        bMeasurementWindow = MeasurementHeight > 0
    End Sub

    ''' <summary>
    ''' The value of one of the mode's settings, or "" where the file has none.
    ''' </summary>
    Private Function ModeValue(ByVal Mode As MeasurementMode, ByVal SettingId As String) As String
        Dim Setting As Object
        Try
            Setting = ixremexModel.GetModeSetting(Mode, SettingId)
        Catch ex As KeyNotFoundException
            ' MS2710xA files look their mode settings up without a fallback.
            Return ""
        End Try
        If Setting Is Nothing Then Return ""
        Return Setting.value & ""
    End Function

    ''' <summary>
    ''' A result of the mode with two decimals and its unit, or "- -" where the file has none.
    ''' </summary>
    Private Function MeasurementValue(ByVal Mode As MeasurementMode, ByVal DataId As String, ByVal Units As String) As String
        Dim Value As Object = ixremexModel.GetMeasurementData(Mode, DataId)
        If Value Is Nothing OrElse Not IsNumeric(Value) Then Return "- -"
        Return Format(rVal(Value & ""), "0.00") & " " & Units
    End Function

    ''' <summary>
    ''' Adds a row of the measurement window: its label, then its values.
    ''' </summary>
    Private Sub AddMeasurementRow(ByVal ParamArray Columns() As String)
        For C As Integer = 0 To Columns.Length - 1
            MeasurementText(MeasurementHeight, C) = Columns(C)
        Next
        MeasurementHeight += 1
    End Sub

    ''' <summary>
    ''' The reference level offset in dB: the measurement's DisplayReferenceLevelOffset, or the
    ''' REF_LEVEL_OFFSET line of key=value text. All traces of a file share it.
    ''' </summary>
    Private Function GetRefLevelOffsetdB(ByVal TraceIndex As Integer) As Double
        If ixremexModel Is Nothing Or Not TraceData.TrimStart().StartsWith("<") Then
            Return rVal(ExtractParameter("REF_LEVEL_OFFSET", -1, 1, ""))
        End If
        Return rVal(ixremexModel.SafeGetSpectrumSetting("DisplayReferenceLevelOffset", 0).value)
    End Function

    ''' <summary>
    ''' "Label = value" lines of the measurement's settings, for reports, pictures and prints.
    ''' </summary>
    Function TraceInfo() As String
        If ixremexModel Is Nothing Then Return ""
        Return "Center Freq = " & ScaleFrequency(FreqCenter * 1000000, -1, False) & vbCrLf &
            "Span = " & ScaleFrequency(FreqSpan * 1000000, -1, False) & vbCrLf &
            "Ref Level = " & GetSpectrumSettingsDisplayString("DisplayReferenceLevel") & vbCrLf &
            "Ref Level Offset = " & GetSpectrumSettingsDisplayString("DisplayReferenceLevelOffset") & vbCrLf &
            "RBW = " & GetSpectrumSettingsDisplayString("ResolutionBandwidth") & vbCrLf &
            "VBW = " & GetSpectrumSettingsDisplayString("VideoBandwidth") & vbCrLf &
            "Date = " & ixremexModel.Timestamp.ToString()
    End Function

    ''' <summary>
    ''' "Label = value" lines naming the instrument that made the measurement.
    ''' </summary>
    Function DeviceInfo() As String
        If ixremexModel Is Nothing Then
            Return "Model = " & ExtractParameter("UNIT_NAME", -1, 1, "") & vbCrLf &
                "Serial Number = " & ExtractParameter("SN", -1, 1, "")
        End If
        Dim Header As Object = ixremexModel.Header
        Return "Model = " & Header?.Model?.value & vbCrLf &
            "Serial Number = " & Header?.ExternalSerialNumber?.value & vbCrLf &
            "Options = " & Header?.OptionsInstalled?.value
    End Function

    ''' <summary>
    ''' Lets the user retype the text of the note under the mouse, or of the selected note.
    ''' </summary>
    Private Sub EditAnnotation()
        Dim iNote As Integer = If(ActiveNote > -1, ActiveNote, SelectedNote)
        If iNote < 0 Or iNote >= NoteCount Then Exit Sub
        Dim sText As String = InputBox("Enter the text of this note", "Edit Note", Annotations(iNote).Text)
        ' Cancel or a blank entry keeps the old text, as for titles.
        If sText > "" Then
            Annotations(iNote).Text = sText
            bIHaveChanged = True
            SetUpControl()
        End If
    End Sub
End Class
