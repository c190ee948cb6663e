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
    ''' lines, overlays, notes and titles. TraceData already holds the file's text. Key=value text
    ''' is read as a limit file is, over the spectrum already loaded.
    ''' </summary>
    Private Sub OpenIXREMEX(ByVal Filename As String)
        Dim I As Integer
        Dim hldr() As String

        If Not TraceData.TrimStart().StartsWith("<") Then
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
                    Case 1 : SetData(x, y)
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
            If (Markers(I).State And 1) = 1 Then
                Dim mi As IXREMEX.MarkerInfo = IXREMEX.MarkerInfo.Create(I + 1, GetMarkerModeFromState(Markers(I).State), Markers(I).Freq, Markers(I).Power, Markers(I).Trace + 1)
                If (Markers(I).State And 32) = 32 Then mi.MarkerReference = Markers(I).ref
                mi.MarkerState = 1
                markerTableModel.Add(mi)
            Else
                markerTableModel.Add(IXREMEX.MarkerInfo.Create(I + 1, IXREMEX.MarkerMode.Off, 0, 0, 0))
            End If
        Next
        markerTable.DataSource = markerTableModel
        ReadLimitValuesTrace2()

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
