' Wraps a deserialized XML tree whose root is a Rendalor and exposes its header, settings, traces,
' markers and limits through late-bound Object members that subclasses can override. The
' constructor stores the root and marks the model valid only when that root is non-null. Callers
' fill the lookup caches with ReadSpectrumSettings, ReadApplicationSettings and BuildMarkerIndex.
' GetSpectrumSetting, SetSpectrumSettingValue, the default MarkerSetting indexers and
' CreateMarkerStateFlag need those calls to have run first. Each cached entry pairs a setting node
' with its array position, so a setter can update both the cache and the tree, and Save then
' writes the tree back as XML.
Imports System.IO
Imports System.Xml.Serialization

Public Class BaseDataModel
    ''' <summary>
    ''' Validity depends only on whether rootNode is Nothing, and the limits builder is created
    ''' last, after DataRootNode is set, and is given this instance.
    ''' </summary>
    Protected Sub New(rootNode As Object)
        DataRootNode = rootNode
        If DataRootNode IsNot Nothing Then
            isValid_ = True
        Else
            isValid_ = False
        End If
        limitsBuilder_ = New SingleLimitBuilder(Me)
    End Sub

    Public ReadOnly Property IsValid() As Boolean
        Get
            Return isValid_
        End Get
    End Property

    Public ReadOnly Property IsChecksumValid() As Boolean
        Get
            Return checksumValid_
        End Get
    End Property
    ''' <summary>
    ''' The base version returns the root as a Rendalor, so any override controls which root type
    ''' the rest of the model sees.
    ''' </summary>
    Protected Overridable Function GetDataRootNode()
        Return GetRootNodeAsType(Of Rendalor)()
    End Function

    ''' <summary>
    ''' Cast the current data root node to a different type
    ''' </summary>
    Protected Function GetRootNodeAsType(Of T)() As T
        ' The Object root is converted to T on return, so a root that cannot be converted to T
        ' throws at run time instead of returning Nothing.
        Return DataRootNode
    End Function

    Public Overridable ReadOnly Property InstrumentClass() As InstrumentModelClass
        Get
            Return InstrumentModelClass.MS2710XA
        End Get
    End Property
    Public Overridable ReadOnly Property HasChecksum() As Boolean
        Get
            Return False
        End Get
    End Property
    ''' <summary>
    ''' Each supported mode checks whether its MeasurementData node exists under the single
    ''' measurement. Any missing node earlier on that path raises an exception instead of returning
    ''' False, and every other mode yields False.
    ''' </summary>
    Public Overridable Function HasMeasurementData(ByVal measMode As MeasurementMode) As Boolean
        Select Case measMode
            Case MeasurementMode.OBW
                Return (GetRootNodeAsType(Of Rendalor)().Application.Port.Measurements.Measurement.OBW.MeasurementData IsNot Nothing)
            Case MeasurementMode.ACPR
                Return (GetRootNodeAsType(Of Rendalor)().Application.Port.Measurements.Measurement.ACPR.MeasurementData IsNot Nothing)
            Case MeasurementMode.ChannelPower
                Return (GetRootNodeAsType(Of Rendalor)().Application.Port.Measurements.Measurement.ChannelPower.MeasurementData IsNot Nothing)
            Case Else
                Return False
        End Select
    End Function

    Public Overridable Sub ReadExtraData()

    End Sub

    ''' <summary>
    ''' The base version ignores fileName and sets isValid_ to True whatever the constructor
    ''' decided, and it sets checksumValid_ to True, so it always reports success.
    ''' </summary>
    Public Overridable Function ValidateChecksum(ByVal fileName As String) As Boolean
        isValid_ = True
        Dim IsValid = True
        checksumValid_ = True
        Return IsValid
    End Function

    ''' <summary>
    ''' Needs ReadSpectrumSettings first, because _spectrumSettings stays Nothing until then. On a
    ''' hit it returns the whole setting node, not its value field.
    ''' </summary>
    Public Overridable Function GetSpectrumSetting(ByVal settingId As String) As Object
        If _spectrumSettings.ContainsKey(settingId) Then
            Return _spectrumSettings(settingId).Val
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' On a hit it returns the stored node. On a miss it wraps defaultVal in a new FMSpa mode
    ''' setting, so the caller can read .value either way.
    ''' </summary>
    Public Overridable Function SafeGetSpectrumSetting(ByVal settingId As String, ByVal defaultVal As Object) As Object
        If (_spectrumSettings.ContainsKey(settingId)) Then
            Return _spectrumSettings(settingId).Val
        End If
        Return New FMSpa.RendalorApplicationModesModeSetting() With {.value = defaultVal}
    End Function
    ''' <summary>
    ''' Looks up the cache filled by ReadApplicationSettings, and an unknown id gives Nothing.
    ''' </summary>
    Public Overridable Function GetApplicationSetting(ByVal settingId As String) As Object
        If _appSettings.ContainsKey(settingId)
            Return _appSettings(settingId).Val
        End If
        Return Nothing
    End Function

    Public Overridable ReadOnly Property MeasurementSubMode() As MeasurementMode
        Get
            Return MeasurementMode.Spectrum
        End Get
    End Property
    Public Overridable Function GetModeSetting(ByVal mode As MeasurementMode, ByVal settingId As String) As Object
        Return Nothing
    End Function
    Public Overridable Function GetMeasurementData(ByVal mode As MeasurementMode, ByVal measDataId As String) As Object
        Return Nothing
    End Function

    ''' <summary>
    ''' The cached Id is the setting's position in the settings array, so the value is written to
    ''' the cached node and to the element at that index in the tree, and Save persists it. An
    ''' unknown settingId throws KeyNotFoundException.
    ''' </summary>
    Public Overridable Sub SetSpectrumSettingValue(ByVal settingId As String, ByVal value As Object)
        Dim settingsKey As Integer = _spectrumSettings(settingId).Id
        _spectrumSettings(settingId).Val.value = value
        GetSpectrumSettingsNode().GetValue(settingsKey).value = value
    End Sub
    ''' <summary>
    ''' Only the first trace is read here. GetTraceData takes an index for the others.
    ''' </summary>
    Public Overridable Function GetTrace() As Object()
        Dim trace = GetRootNodeAsType(Of Rendalor)().Application.Port.Measurements.Measurement.Traces(0)
        Return trace.TraceData
    End Function

    Public Overridable Function GetTraceSetting() As Object()
        Return GetRootNodeAsType(Of Rendalor)().Application.Port.Measurements.Measurement.Traces
    End Function
    Public Overridable Property GPSSetting() As Object
        Get
            Return GetRootNodeAsType(Of Rendalor)().Header.GPS
        End Get
        Set(value As Object)
            GetRootNodeAsType(Of Rendalor)().Header.GPS = value
        End Set
    End Property
    Public Overridable Property Header() As Object
        Get
            Return GetRootNodeAsType(Of Rendalor)().Header
        End Get
        Set(value As Object)
            GetRootNodeAsType(Of Rendalor)().Header = value
        End Set
    End Property

    Public Overridable ReadOnly Property ApplicationSetting() As Object
        Get
            Return GetRootNodeAsType(Of Rendalor)().Application
        End Get
    End Property

    ''' <summary>
    ''' Each part of the timestamp is stored as text and parsed separately. Non-numeric text, or an
    ''' impossible date such as month "13", throws.
    ''' </summary>
    Public Overridable ReadOnly Property Timestamp() As DateTime
        Get
            Dim root = GetRootNodeAsType(Of Rendalor)()
            Dim msYear = Integer.Parse(root.Header.TimeStamp.year)
            Dim msMonth = Integer.Parse(root.Header.TimeStamp.month)
            Dim msDay = Integer.Parse(root.Header.TimeStamp.day)
            Dim msHour = Integer.Parse(root.Header.TimeStamp.hour)
            Dim msMin = Integer.Parse(root.Header.TimeStamp.minute)
            Dim msSec = Integer.Parse(root.Header.TimeStamp.second)
            Return New Date(msYear, msMonth, msDay, msHour, msMin, msSec)
        End Get
    End Property

    ''' <summary>
    ''' This reads through the untyped DataRootNode directly rather than through GetRootNodeAsType,
    ''' so overrides of the root cast do not affect it.
    ''' </summary>
    Public Overridable Function GetMarkers() As Object()
        Return DataRootNode.Application.Port.Measurements.Measurement.Markers
    End Function

    ''' <summary>
    ''' Keys each marker setting by its id, so a later duplicate id replaces an earlier one. Every
    ''' element must be convertible to the marker setting type, or the loop throws.
    ''' </summary>
    Protected Overridable Function GetMarkerProperties(ByVal markerSetting As Object()) As Dictionary(Of String, Object)
        Dim props As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
        For Each setting As RendalorApplicationPortMeasurementsMeasurementMarkerSetting In markerSetting
            props(setting.id) = setting
        Next
        Return props
    End Function

    Public Overridable Function GetAppendix() As Object
        Return New RendalorAppendix()
    End Function
    Public Overridable Function CreateOperator() As Object
        Return New RendalorOperator()
    End Function
    Public Overridable Function CreateTower() As Object
        Return New RendalorTower()
    End Function
    Public Overridable Function CreateTitle() As Object
        Return New RendalorTitle()
    End Function
    Public Overridable Function CreateSubtitle() As Object
        Return New RendalorSubTitle()
    End Function
    Public Overridable Sub ApplyChecksum()

    End Sub

    ''' <summary>
    ''' The argument is an upper bound, not a count: passing 2 yields an array of three Nothing
    ''' elements.
    ''' </summary>
    Public Overridable Function CreateOverlay(ByVal overlayUBound As Integer) As Object
        Return (New RendalorOverlay(overlayUBound) {})
    End Function
    Public Overridable Function CreateOverlay() As Object
        Return New RendalorOverlay()
    End Function

    ''' <summary>
    ''' This goes through the two-argument default indexer, so BuildMarkerIndex must have run for
    ''' markerId.
    ''' </summary>
    Public Overridable Sub EnableMarker(ByVal markerId As Integer, ByVal enable As Boolean)
        Me(markerId, "MarkerMode").value = IIf(enable, "ON", "OFF")
    End Sub

    ''' <summary>
    ''' As with CreateOverlay, count is used as the upper bound, so a count of 2 gives three empty
    ''' slots.
    ''' </summary>
    Public Overridable Function CreateNote(ByVal count As Integer) As Object
        Return (New RendalorNote(count) {})
    End Function
    Public Overridable Function CreateNote() As Object
        Return New RendalorNote()
    End Function

    ''' <summary>
    ''' Both limit getters go through the Limits property down to the single Limit node.
    ''' </summary>
    Public Overridable Function GetUpperLimits() As Object
        Return Limits.Limit.Upper
    End Function
    Public Overridable Function GetLowerLimits() As Object
        Return Limits.Limit.Lower
    End Function

    ''' <summary>
    ''' The extension must be given without a leading dot, so ".ixremex" returns False.
    ''' </summary>
    Public Overridable Function IsSupportedExtension(ByVal ext As String) As Boolean
        Return (ext = "ixremex")
    End Function

    Public Overridable Function AppendFileExt(ByVal filename As String) As String
        ' Any dot anywhere in the path, including one in a folder name, prevents appending.
        ' For example, "trace1" becomes "trace1.ixremex" while "run.v2" is returned unchanged.
        If InStr(filename, ".") = 0 Then
            Return filename + ".ixremex"
        End If
        Return filename
    End Function

    Public Overridable Function CreateLimit() As Object
        Return New RendalorApplicationPortMeasurementsMeasurementLimitsLimit()
    End Function
    Public Overridable Function CreateLimitLower() As Object
        Return New RendalorApplicationPortMeasurementsMeasurementLimitsLimitLower()
    End Function
    Public Overridable Function CreateLimitUpper() As Object
        Return New RendalorApplicationPortMeasurementsMeasurementLimitsLimitUpper()
    End Function
    Public Overridable Function CreateLimitControl() As Object
        Return New RendalorApplicationPortMeasurementsMeasurementLimitsLimitControl()
    End Function


    Public Overridable ReadOnly Property TraceType() As String
        Get
            ' modify as appropriate if more than one type is supported
            Return "IXREMEX"
        End Get
    End Property

    Public Overridable ReadOnly Property FileFormatExtension() As String
        Get
            Return "IXREMEX"
        End Get
    End Property

    Public Overridable ReadOnly Property FileFormatFilter() As String
        Get
            Return "IXREMEX Files(*.ixremex)|*.ixremex"
        End Get
    End Property

    ''' <summary>
    ''' Builds bit flags from the marker's MarkerMode text. Any mode other than "OFF" sets
    ''' TextEnable, and "DELT", "FIX", "POS" or "ON" each add one more flag. For example, "DELT"
    ''' gives TextEnable Or DeltaReference, "ON" gives TextEnable Or PeakMarker, and "OFF" gives 0.
    ''' </summary>
    Public Overridable Function CreateMarkerStateFlag(ByVal index As Integer) As Integer
        Dim state As Integer = 0
        If Me(index, "MarkerMode").value <> "OFF" Then
            state = state Or MarkerState.TextEnable
        End If
        If Me(index, "MarkerMode").value = "DELT" Then
            state = state Or MarkerState.DeltaReference
        End If
        If Me(index, "MarkerMode").value = "FIX" Then
            state = state Or MarkerState.FixedReference
        End If
        If ((Me(index, "MarkerMode").value = "POS") Or (Me(index, "MarkerMode").value = "ON")) Then
            state = state Or MarkerState.PeakMarker
        End If
        Return state
    End Function

    Public Enum TraceSettings
        TraceDisplayState
        TraceUpdateState
        TraceType
        TraceDetectorType
        SpectrogramTracePosition
        SpectrogramTraceTime
    End Enum

    ''' <summary>
    ''' In this class only Enabled is ever assigned, by BuildMarkerIndex, so Frequency and Power
    ''' stay at zero.
    ''' </summary>
    Public Structure DeltaMarkerSetting
        Public Frequency As Double
        Public Enabled As Boolean
        Public Power As Double
    End Structure

    ''' <summary>
    ''' Used as an upper array bound, so the marker arrays have 13 slots, indices 0 to 12.
    ''' </summary>
    Private Const MAX_MARKER_COUNT = 12
    Private Const DEFAULT_IMPEDANCE = 50.0F
    Protected limitsBuilder_ As LimitBuilder = Nothing
    Protected DataRootNode As Object
    Protected isValid_ As Boolean = False
    ''' <summary>
    ''' Starts True, so IsChecksumValid reports True before any validation runs.
    ''' </summary>
    Protected checksumValid_ As Boolean = True

    ''' <summary>
    ''' Slot i holds marker i's settings keyed by id, and it is filled by BuildMarkerIndex.
    ''' </summary>
    Private _markerProperties(MAX_MARKER_COUNT) As Dictionary(Of String, Object)
    Private _spectrumSettings As Dictionary(Of String, Object)
    Private _appSettings As Dictionary(Of String, Object)
    Private _channelPowerSettings As Dictionary(Of String, Object)
    ''' <summary>
    ''' Indexed by the referenced marker number minus one, not by the marker that refers to it.
    ''' </summary>
    Private _deltaMarkers(MAX_MARKER_COUNT) As DeltaMarkerSetting

    ''' <summary>
    ''' For each marker i, indexes its settings and reads its MarkerReference. A positive reference
    ''' dm marks slot dm-1 as an enabled delta marker. For example, marker 0 with MarkerReference 3
    ''' sets _deltaMarkers(2).Enabled to True. References of 0 or less change nothing, and a marker
    ''' with no MarkerReference setting throws KeyNotFoundException.
    ''' </summary>
    Public Sub BuildMarkerIndex()
        Dim markers = GetMarkers()
        Dim markerCount = markers.Length
        For i = 0 To markerCount - 1
            Dim markerSettings As Object() = markers(i).Settings
            _markerProperties(i) = GetMarkerProperties(markerSettings)
            Dim dm As Integer = _markerProperties(i)("MarkerReference").value
            Dim setting As DeltaMarkerSetting = Nothing
            If dm > 0 Then
                setting.Enabled = True
                _deltaMarkers(dm - 1) = setting
            End If
        Next
    End Sub

    ''' <summary>
    ''' Each call replaces the cache. If two settings share an id, the later one wins but keeps its
    ''' own array index for write-back.
    ''' </summary>
    Public Sub ReadSpectrumSettings()
        _spectrumSettings = New Dictionary(Of String, Object)
        Dim Settings = GetSpectrumSettingsNode()

        For i As Integer = 0 To Settings.Length - 1
            Dim setting = Settings(i)
            Dim entry = New With {.Id = i, .Val = setting}
            _spectrumSettings(setting.id) = entry
        Next
    End Sub
    ''' <summary>
    ''' The settings node may be an array, or a single object exposing .setting. In the single case
    ''' the entry's Id stays 0.
    ''' </summary>
    Public Sub ReadApplicationSettings()
        _appSettings = New Dictionary(Of String, Object)
        Dim Settings = GetApplicationSettingsNode()
        Dim index As Int32 = 0
        If (IsArray(Settings))
            For index = 0 To Settings.Length - 1
                Dim setting = Settings(index)
                Dim entry = New With {.Id = index, .Val = setting}
                _appSettings(setting.id) = entry
            Next
        Else
            Dim entry = New With {.Id = index, .Val = Settings.setting}
            _appSettings(Settings.setting.id) = entry
        End If
    End Sub
    ''' <summary>
    ''' Subclasses override this to point the spectrum cache and SetSpectrumSettingValue at another
    ''' settings array.
    ''' </summary>
    Protected Overridable Function GetSpectrumSettingsNode()
        Return GetRootNodeAsType(Of Rendalor)().Application.Port.Measurements.Measurement.Settings
    End Function

    Protected Overridable Function GetApplicationSettingsNode()
        Return GetRootNodeAsType(Of Rendalor)().Application.Settings
    End Function

    Public ReadOnly Property LimitsBuilder() As LimitBuilder
        Get
            Return limitsBuilder_
        End Get
    End Property

    ''' <summary>
    ''' markerIndex picks the dictionary built by BuildMarkerIndex, and an id that marker lacks
    ''' throws KeyNotFoundException.
    ''' </summary>
    Default Public ReadOnly Property MarkerSetting(ByVal markerIndex As Integer, ByVal settingId As String)
        Get
            Return _markerProperties(markerIndex)(settingId)
        End Get
    End Property

    ''' <summary>
    ''' One-string form the view uses: model("MarkerPosition(3)") is model(3, "MarkerPosition").
    ''' </summary>
    Default Public ReadOnly Property MarkerSetting(ByVal settingId As String)
        Get
            ' For "MarkerPosition(3)", open is 14 and ")" is at 16, so Substring(15, 1) gives "3",
            ' and the name is the text before index 14, "MarkerPosition".
            Dim open As Integer = settingId.IndexOf("("c)
            Return Me(CInt(settingId.Substring(open + 1, settingId.IndexOf(")"c) - open - 1)), settingId.Substring(0, open))
        End Get
    End Property

    Public ReadOnly Property DeltaMarker(ByVal markerIndex As Integer) As DeltaMarkerSetting
        Get
            Return _deltaMarkers(markerIndex)
        End Get
    End Property

    ''' <summary>
    ''' Refuses to write while isValid_ is False, then serializes the root as a Rendalor. The Using
    ''' block closes the writer even if Serialize throws.
    ''' </summary>
    Public Overridable Sub Save(ByVal Filename As String)
        If Not IsValid Then Throw New InvalidOperationException()
        Dim s As New XmlSerializer(GetType(Rendalor))
        Using sw As New StreamWriter(Filename)
            s.Serialize(sw, GetRootNodeAsType(Of Rendalor)())
        End Using
    End Sub

    ''' <summary>
    ''' Returns 1 only when there is exactly one trace, and 0 for none or several.
    ''' </summary>
    Public Overridable Function GetTraceStatus() As Integer
        If GetTraceSetting().Length = 1 Then
            Return 1
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Uses the same one-trace test as GetTraceStatus.
    ''' </summary>
    Public Overridable Function GetTraceDisplayStatus() As Integer
        If (GetTraceSetting().Length = 1)
            Return 1
        End If
        Return 0
    End Function


    Public Overridable Property Appendix() As Object
        Get
            Return GetRootNodeAsType(Of Rendalor)().Appendix
        End Get
        Set(value As Object)
            GetRootNodeAsType(Of Rendalor)().Appendix = value
        End Set
    End Property

    Public Overridable Property Limits() As Object
        Get
            Return GetRootNodeAsType(Of Rendalor)().Application.Port.Measurements.Measurement.Limits
        End Get
        Set(value As Object)
            GetRootNodeAsType(Of Rendalor)().Application.Port.Measurements.Measurement.Limits = value
        End Set
    End Property

    Public Overridable ReadOnly Property RootNode() As Object
        Get
            Return GetRootNodeAsType(Of Rendalor)()
        End Get
    End Property

    ''' <summary>
    ''' The base version ignores type and always returns the single Limit node.
    ''' </summary>
    Public Overridable Function GetLimitObject(Optional type As Integer = 0) As Object
        Return GetRootNodeAsType(Of Rendalor)().Application.Port.Measurements.Measurement.Limits.Limit
    End Function

    Public Overridable Sub SetLimitObject(value As Object, Optional type As Integer = 0)
        GetRootNodeAsType(Of Rendalor)().Application.Port.Measurements.Measurement.Limits.Limit = value
    End Sub

    Public Overridable Function GetTraceData(ByVal index As Integer) As Object()
        Dim trace = GetRootNodeAsType(Of Rendalor)().Application.Port.Measurements.Measurement.Traces(index)
        Return trace.TraceData
    End Function

    Public Overridable ReadOnly Property Impedance() As Double
        Get
            Return 50
        End Get
    End Property

    ''' <summary>
    ''' The base version returns the dBm value unchanged and ignores mode, units and impedance.
    ''' </summary>
    Public Overridable Function ConvertMarkerUnits(ByVal markerMode As String, ByVal dBmValue As Double, ByVal Units As Integer, Optional Impedance As Double = 50) As Double
        Return dBmValue
    End Function

    ''' <summary>
    ''' Caches settingsNode.Settings in the same {Id, Val} form as ReadSpectrumSettings. A Nothing
    ''' node leaves the map untouched, and the map must already exist, because it is only added to.
    ''' </summary>
    Protected Sub ReadModeSettings(ByRef settingsMap As Dictionary(Of String, Object), ByVal settingsNode As Object)
        If settingsNode IsNot Nothing Then
            Dim Settings = settingsNode.Settings
            Dim settingCount As Integer = Settings.Length - 1
            For i As Integer = 0 To settingCount
                Dim setting = Settings(i)
                Dim settingsKey = i
                Dim entry = New With {.Id = settingsKey, .Val = setting}
                settingsMap(setting.id) = entry
            Next
        End If
    End Sub

    ''' <summary>
    ''' Uses reflection to copy every public property of MeasurementData into the map, keyed by
    ''' property name and overwriting existing keys. If the node or its data is missing, the map is
    ''' unchanged.
    ''' </summary>
    Protected Sub ReadMeasurementData(ByRef measDataMap As Dictionary(Of String, Object), ByVal measDataNode As Object)
        If measDataNode Is Nothing Then
            Return
        End If
        Dim measData = measDataNode.MeasurementData
        If measData Is Nothing Then
            Return
        End If
        Dim allProperties = measData.GetType().GetProperties()
        For Each p In allProperties
            Dim key = p.Name
            Dim val = p.GetValue(measData)
            measDataMap(key) = val
        Next
    End Sub
End Class

''' <summary>
''' SEM mask is defined by {fcStart, fcStop, ampStart, ampStop}
''' A mask is defined by joining consecutive such segments into a contiguous line
''' </summary>
Public Class SemMaskSegment
    Public Property fcStart() As Double
    Public Property fcStop() As Double
    Public Property ampStart() As Double
    Public Property ampStop() As Double
    ''' <summary>
    ''' The arguments map in order onto fcStart, fcStop, ampStart and ampStop, and no ordering
    ''' between start and stop is enforced.
    ''' </summary>
    Public Sub New(ByVal fStart As Double, ByVal fStop As Double, ByVal aStart As Double, ByVal aStop As Double)
        Me.fcStart = fStart
        Me.fcStop = fStop
        Me.ampStart = aStart
        Me.ampStop = aStop
    End Sub
End Class
