''' <seealso cref="PrireVel.BaseDataModel" />
Public Class MS20x0ADataModel : Inherits BaseDataModel

#Region "Fields"

    ''' <summary>
    ''' Each measurement mode has a pair of dictionaries: one holds settings keyed by setting id,
    ''' the other holds measurement data keyed by name. ReadExtraData fills them, and GetModeSetting
    ''' and GetMeasurementData read them back. They start empty, so a lookup made before
    ''' ReadExtraData fails its ContainsKey test and returns Nothing instead of throwing.
    ''' </summary>
    Private _obwSettings As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
    Private _obwMeasData As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

    Private _acprSettings As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
    Private _acprMeasData As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

    Private _channelPowerSettings As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
    Private _channelPowerMeasData As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

    Private _ciSettings As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
    Private _ciMeasData As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

    Private _interfindSettings As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
    Private _interfindMeasData As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

    Private _semSettings As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
    Private _semMeasData As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

    Private _amfmSetting As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
    Private _amfmMeasData As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

    Private _emfSettings As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
    Private _emfMeasData As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

    Private _thdSettings As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
    Private _thdMeasData As Dictionary(Of String, Object) = New Dictionary(Of String, Object)


#End Region

#Region "Constructor"

    ''' <summary>
    ''' Initializes a new instance of the <see cref="MS20x0ADataModel" /> class.
    ''' </summary>
    ''' <param name="rootNode">The root node.</param>
    Public Sub New(rootNode As Object)
        ' The base constructor stores the root node before the limits builder is created. The
        ' DualLimitBuilder is handed this model, which keeps limits as an array: GetLimitObject
        ' and SetLimitObject read and write slot 0 and slot 1 of it.
        MyBase.New(rootNode)

        limitsBuilder_ = New DualLimitBuilder(Me)
    End Sub
#End Region

#Region "Methods"


    ''' <summary>
    ''' Gets the markers.
    ''' </summary>
    ''' <returns>Collection of markers</returns>
    Public Overrides Function GetMarkers() As Object()
        ' The markers come from the Mode node under Application.Modes of the root, read as
        ' FMSpa.Rendalor. Most accessors in this class reach their data through that same path.
        Return GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Markers
    End Function

    ''' <summary>
    ''' Reads the extra data.
    ''' </summary>
    Public Overrides Sub ReadExtraData()        ' All data for each mode
        Dim ciMode = GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.CINT

        ' Each pair of calls reads one mode's settings and measurement data from its child of the
        ' Mode node into the dictionary passed in. The CI dictionaries read from the CINT node,
        ' and the AMFM and EMF dictionaries read from the Amfm and Emf nodes.
        ReadModeSettings(_obwSettings, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.OBW)
        ReadMeasurementData(_obwMeasData, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.OBW)
        ReadModeSettings(_acprSettings, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.ACPR)
        ReadMeasurementData(_acprMeasData, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.ACPR)
        ReadModeSettings(_channelPowerSettings, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.ChannelPower)
        ReadMeasurementData(_channelPowerMeasData, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.ChannelPower)
        ReadModeSettings(_ciSettings, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.CINT)
        ReadMeasurementData(_ciMeasData, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.CINT)
        ReadModeSettings(_semSettings, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.SEM)
        ReadMeasurementData(_semMeasData, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.SEM)

        ReadModeSettings(_interfindSettings, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.InterFind)
        ReadMeasurementData(_interfindMeasData, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.InterFind)
        ReadModeSettings(_amfmSetting, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Amfm)
        ReadMeasurementData(_amfmMeasData, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Amfm)
        ReadModeSettings(_emfSettings, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Emf)
        ReadMeasurementData(_emfMeasData, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Emf)
        ReadModeSettings(_thdSettings, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.THD)
        ReadMeasurementData(_thdMeasData, GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.THD)

        ' The SEM segments are stored under the extra key "SemSegments" after the generic read, so
        ' GetMeasurementData(MeasurementMode.SEM, "SemSegments") returns them. This replaces any
        ' entry of that name from the read. It is skipped when SEM has no measurement data, which
        ' would otherwise throw on .Segments.
        If GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.SEM.MeasurementData IsNot Nothing Then
            _semMeasData("SemSegments") = GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.SEM.MeasurementData.Segments
        End If
    End Sub

    ''' <summary>
    ''' Builds the settings dictionary keyed by each setting's id. Each value is an anonymous object
    ''' whose Id is the array position and whose Val is the setting node; GetModeSetting later reads
    ''' Val back. For example, settings with ids "X" and "Y" give "X" mapped to Id 0 and "Y" mapped
    ''' to Id 1. If two settings share an id, the later one replaces the earlier.
    ''' </summary>
    Private Sub ReadOBWSettings()
        ' A new dictionary is assigned instead of clearing the old one, so nothing from an earlier
        ' read survives.
        _obwSettings = New Dictionary(Of String, Object)

        Dim settings As Object = GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.OBW.Settings

        ' The array is late bound through Object, so the settings node must expose Length and
        ' indexing, and each element must expose id.
        For i As Integer = 0 To settings.Length - 1
            Dim setting As Object = settings(i)

            Dim entry As Object = New With {.Id = i, .Val = setting}

            _obwSettings(setting.id) = entry
        Next

    End Sub

    ''' <summary>
    ''' Copies every public property of the measurement data node into the dictionary through
    ''' reflection, using the property name as the key and the current value as the value. When the
    ''' node is Nothing the dictionary stays empty, and every GetMeasurementData lookup for this
    ''' mode then returns Nothing.
    ''' </summary>
    Private Sub ReadOBWMeasurementData()
        _obwMeasData = New Dictionary(Of String, Object)

        Dim obwMeasData As Object = GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.OBW.MeasurementData

        If obwMeasData IsNot Nothing Then
            Dim obwMeasDataProperties As Object = obwMeasData.GetType().GetProperties()

            For Each propInfo As Object In obwMeasDataProperties
                Dim propName As String = propInfo.Name
                Dim propValue As Object = propInfo.GetValue(obwMeasData)

                _obwMeasData(propName) = propValue
            Next
        End If
    End Sub

    ''' <summary>
    ''' Gets the measurement data.
    ''' </summary>
    ''' <param name="mode">The mode.</param>
    ''' <param name="settingId">The setting identifier.</param>
    ''' <returns>The measurement data.</returns>
    Public Overrides Function GetMeasurementData(mode As MeasurementMode, settingId As String) As Object
        ' For each supported mode this returns the stored value, or Nothing when settingId is not
        ' a key. MeasurementMode.Spectrum and any other mode not listed fall to Case Else and also
        ' give Nothing. For example, (MeasurementMode.SEM, "SemSegments") returns the segments
        ' stored by ReadExtraData.
        Dim result As Object = Nothing
        Select Case mode
            Case MeasurementMode.OBW
                If _obwMeasData.ContainsKey(settingId) Then
                    Return _obwMeasData(settingId)
                Else
                    Return Nothing
                End If
            Case MeasurementMode.ACPR
                If _acprMeasData.ContainsKey(settingId) Then
                    Return _acprMeasData(settingId)
                Else
                    Return Nothing
                End If
            Case MeasurementMode.ChannelPower
                If _channelPowerMeasData.ContainsKey(settingId) Then
                    Return _channelPowerMeasData(settingId)
                Else
                    Return Nothing
                End If
            Case MeasurementMode.CI
                If _ciMeasData.ContainsKey(settingId) Then
                    Return _ciMeasData(settingId)
                Else
                    Return Nothing
                End If
            Case MeasurementMode.SEM
                If _semMeasData.ContainsKey(settingId) Then
                    Return _semMeasData(settingId)
                Else
                    Return Nothing
                End If
            Case MeasurementMode.InterFind
                If _interfindMeasData.ContainsKey(settingId) Then
                    Return _interfindMeasData(settingId)
                Else
                    Return Nothing
                End If
            Case MeasurementMode.AMFM
                If _amfmMeasData.ContainsKey(settingId) Then
                    Return _amfmMeasData(settingId)
                Else
                    Return Nothing
                End If

            Case MeasurementMode.EMF
                If _emfMeasData.ContainsKey(settingId) Then
                    Return _emfMeasData(settingId)
                Else
                    Return Nothing
                End If
            Case MeasurementMode.THD
                If _thdMeasData.ContainsKey(settingId) Then
                    Return _thdMeasData(settingId)
                Else
                    Return Nothing
                End If
            Case Else
                result = Nothing
        End Select



        Return result
    End Function

    ''' <summary>
    ''' Gets the marker properties.
    ''' </summary>
    ''' <param name="markerSetting">The marker setting.</param>
    ''' <returns>Generic.Dictionary(Of System.String, System.Object).</returns>
    Protected Overrides Function GetMarkerProperties(markerSetting As Object()) As Generic.Dictionary(Of String, Object)
        Dim result As Generic.Dictionary(Of String, Object) = New Generic.Dictionary(Of String, Object)
        ' Each element must be a RendalorApplicationModesModeMarkerSetting, or the loop throws
        ' InvalidCastException. Markers are keyed by id, so a later duplicate id replaces an
        ' earlier one.
        For Each mm As FMSpa.RendalorApplicationModesModeMarkerSetting In markerSetting
            result(mm.id) = mm
        Next
        ' An empty array gives an empty dictionary. A Nothing array makes the For Each throw.
        Return result
    End Function

    ''' <summary>
    ''' Maps the value of the DisplayMeasurement spectrum setting to a mode for MeasurementSubMode.
    ''' Lookups use the default string comparer, so keys must match exactly. For example, "ACP"
    ''' gives ACPR, "CINT" gives CI and "INT" gives InterFind. A value that is not a key, such as
    ''' "acp", falls back to Spectrum.
    ''' </summary>
    Private measSubModeMapping_ As Dictionary(Of String, MeasurementMode) = New Dictionary(Of String, MeasurementMode) From {
        {"CHP", MeasurementMode.ChannelPower},
        {"AMFM", MeasurementMode.AMFM},
        {"OBW", MeasurementMode.OBW},
        {"THD", MeasurementMode.THD},
        {"ACP", MeasurementMode.ACPR},
        {"CINT", MeasurementMode.CI},
        {"SEM", MeasurementMode.SEM},
        {"INT", MeasurementMode.InterFind},
        {"EMF", MeasurementMode.EMF},
        {"SPEC", MeasurementMode.Spectrum}
        }


    ''' <summary>
    ''' Gets the instrument model class.
    ''' </summary>
    ''' <value>The instrument class.</value>  
    Public Overrides ReadOnly Property InstrumentClass As InstrumentModelClass
        Get
            Return InstrumentModelClass.MS20X0A
        End Get
    End Property

    ''' <summary>
    ''' Gets the appendix.
    ''' </summary>
    Public Overrides Function GetAppendix() As Object
        ' This factory and the ones below each return a new, empty FMSpa node of the matching
        ' type. None of them attaches the node to the root, so the caller must place it in the
        ' document itself.
        Return New FMSpa.RendalorAppendix()
    End Function

    ''' <summary>
    ''' Creates the operator.
    ''' </summary>
    ''' <returns>Operator instance.</returns>
    Public Overrides Function CreateOperator() As Object
        Return New FMSpa.RendalorOperator()
    End Function

    ''' <summary>
    ''' Creates the tower.
    ''' </summary>
    ''' <returns>Tower instance.</returns>
    Public Overrides Function CreateTower() As Object
        Return New FMSpa.RendalorTower()
    End Function

    ''' <summary>
    ''' Creates the title.
    ''' </summary>
    ''' <returns>Title instance.</returns>
    Public Overrides Function CreateTitle() As Object
        Return New FMSpa.RendalorTitle()
    End Function

    ''' <summary>
    ''' Creates the subtitle.
    ''' </summary>
    ''' <returns>Subtitle instance.</returns>
    Public Overrides Function CreateSubtitle() As Object
        Return New FMSpa.RendalorSubTitle()
    End Function

    ''' <summary>
    ''' Creates the overlay.
    ''' </summary>
    ''' <returns>Overlay instance.</returns>
    Public Overrides Function CreateOverlay() As Object
        Return New FMSpa.RendalorOverlay()
    End Function


    ''' <summary>
    ''' Creates the overlay.
    ''' </summary>
    ''' <param name="overlayUBound">The overlay UBound.</param>
    ''' <returns>OverlayList instance.</returns>
    Public Overrides Function CreateOverlay(overlayUBound As Integer) As Object
        ' In VB, New T(n) {} makes an array whose upper bound is n, with every slot Nothing. For
        ' example, overlayUBound = 2 gives three empty slots, indices 0 to 2, and no overlay
        ' objects are constructed.
        Return New FMSpa.RendalorOverlay(overlayUBound) {}
    End Function

    ''' <summary>
    ''' Creates the notes.
    ''' </summary>
    ''' <param name="count">number of notes to create.</param>
    ''' <returns>System.Object.</returns>
    Public Overrides Function CreateNote(count As Integer) As Object
        ' count is used as the upper bound, so count = 3 gives four slots, indices 0 to 3, all
        ' Nothing.
        Return New FMSpa.RendalorNote(count) {}
    End Function

    ''' <summary>
    ''' Enables or disables the marker.
    ''' </summary>
    ''' <param name="markerId">The marker Id.</param>
    ''' <param name="enable">True to enable and False to disable.</param>
    Public Overrides Sub EnableMarker(ByVal markerId As Integer, ByVal enable As Boolean)
        ' Writes the marker's MarkerState setting through the two-argument default property. The
        ' value is stored as the string "1" or "0", and CreateMarkerStateFlag compares against
        ' "0".
        Me(markerId, "MarkerState").value = If(enable, "1", "0")
    End Sub

    ''' <summary>
    ''' Creates the limit.
    ''' </summary>
    ''' <returns>System.Object.</returns>
    Public Overrides Function CreateLimit() As Object
        ' The limit node factories return parts of a limit entry. These are the element type of
        ' the Limits array that SetLimitObject stores into.
        Return New FMSpa.RendalorApplicationModesModeLimit()
    End Function

    ''' <summary>
    ''' Creates the limit lower.
    ''' </summary>
    ''' <returns>System.Object.</returns>
    Public Overrides Function CreateLimitLower() As Object
        Return New FMSpa.RendalorApplicationModesModeLimitLower()
    End Function

    ''' <summary>
    ''' Creates the limit upper.
    ''' </summary>
    ''' <returns>System.Object.</returns>
    Public Overrides Function CreateLimitUpper() As Object
        Return New FMSpa.RendalorApplicationModesModeLimitUpper()
    End Function

    ''' <summary>
    ''' Creates the limit control.
    ''' </summary>
    ''' <returns>System.Object.</returns>
    Public Overrides Function CreateLimitControl() As Object
        Return New FMSpa.RendalorApplicationModesModeLimitControl()
    End Function




    ''' <summary>
    ''' Gets the type of the trace.
    ''' </summary>
    ''' <value>The type of the trace.</value>
    Public Overrides ReadOnly Property TraceType As String
        Get
            Return "FMSPA"
        End Get
    End Property

    ''' <summary>
    ''' Determines whether the specified ext is supported extension.
    ''' </summary>
    ''' <param name="ext">The ext.</param>
    ''' <returns><c>true</c> if supported extension; otherwise, <c>false</c>.</returns>
    Public Overrides Function IsSupportedExtension(ext As String) As Boolean
        ' Compares against "fmspa" with no leading dot, so an extension passed as ".fmspa" is not
        ' accepted.
        Return ext = "fmspa"
    End Function

    ''' <summary>
    ''' Appends the file ext.
    ''' </summary>
    ''' <param name="filename">The filename.</param>
    ''' <returns>filename with prepend chars.</returns>
    Public Overrides Function AppendFileExt(filename As String) As String
        ' InStr gives 0 only when the name contains no dot at all. For example, "report" becomes
        ' "report.fmspa" while "report.txt" is unchanged. A dot anywhere in the path, even in a
        ' folder name such as "dir.v1\report", also leaves the name unchanged.
        If InStr(filename, ".") = 0 Then
            Return filename & ".fmspa"
        Else
            Return filename
        End If
    End Function

    ''' <summary>
    ''' Applies a new checksum after editing root.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub ApplyChecksum()
        ' Only creates an empty checksum node when none exists; an existing node is left as it is.
        ' No checksum value is computed here.
        If Me.RootNode.Checksum Is Nothing Then
            Me.RootNode.Checksum = New FMSpa.RendalorChecksum()
        End If
    End Sub

    ''' <summary>
    ''' Gets the state of the traces.
    ''' </summary>
    ''' <returns>Bit mask of the traces present.</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetTraceStatus() As Integer
        ' Sets one bit for each trace named "Trace1" to "Trace6", mapping Trace1 to Bit0 through
        ' Trace6 to Bit5. Other names are ignored, and a repeated name sets the same bit again.
        ' For example, traces named Trace1 and Trace3 give Bit0 Or Bit2.
        Dim traceSettingList As Object
        traceSettingList = GetTraceSetting()

        Dim _bits As Integer = 0


        For i As Integer = 0 To traceSettingList.Length - 1
            If traceSettingList(i).name = "Trace1" Then
                _bits = _bits Or TraceBits.Bit0
            ElseIf traceSettingList(i).name = "Trace2" Then
                _bits = _bits Or TraceBits.Bit1
            ElseIf traceSettingList(i).name = "Trace3" Then
                _bits = _bits Or TraceBits.Bit2
            ElseIf traceSettingList(i).name = "Trace4" Then
                _bits = _bits Or TraceBits.Bit3
            ElseIf traceSettingList(i).name = "Trace5" Then
                _bits = _bits Or TraceBits.Bit4
            ElseIf traceSettingList(i).name = "Trace6" Then
                _bits = _bits Or TraceBits.Bit5
            End If
        Next
        Return _bits

    End Function
    ''' <summary>
    ''' Gets the state of the traces to be displayed.
    ''' </summary>
    ''' <returns>Bit mask of the traces displayed.</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetTraceDisplayStatus() As Integer
        Dim traceSettingList As Object
        traceSettingList = GetTraceSetting()

        Dim _bits As Integer = 0


        For i As Integer = 0 To traceSettingList.Length - 1
            ' Same mapping as GetTraceStatus, but a trace only counts when its TraceDisplayState
            ' setting value is something other than "0". The setting is found by using the
            ' TraceSettings enum value as an index into Settings, so each trace's Settings array
            ' must have that position.
            If traceSettingList(i).Settings(TraceSettings.TraceDisplayState).value <> "0" Then
                If traceSettingList(i).name = "Trace1" Then
                    _bits = _bits Or TraceBits.Bit0
                ElseIf traceSettingList(i).name = "Trace2" Then
                    _bits = _bits Or TraceBits.Bit1
                ElseIf traceSettingList(i).name = "Trace3" Then
                    _bits = _bits Or TraceBits.Bit2
                ElseIf traceSettingList(i).name = "Trace4" Then
                    _bits = _bits Or TraceBits.Bit3
                ElseIf traceSettingList(i).name = "Trace5" Then
                    _bits = _bits Or TraceBits.Bit4
                ElseIf traceSettingList(i).name = "Trace6" Then
                    _bits = _bits Or TraceBits.Bit5
                End If
            End If
        Next
        Return _bits
    End Function


    ''' <summary>
    ''' Gets a filter for the OpenFileDialog
    ''' </summary>
    ''' <value>The file format filter.</value>
    Public Overrides ReadOnly Property FileFormatFilter As String
        Get

            ' The text before the pipe is the label the dialog shows, and the pattern after it is
            ' what filters the file list.
            Return "FMSPA Files(*.fmsapa)|*.fmspa"
        End Get
    End Property

    ''' <summary>
    ''' Gets a short string indicating the file format.
    ''' </summary>
    ''' <value>The file format extension.</value>
    Public Overrides ReadOnly Property FileFormatExtension As String
        Get
            Return "FMSPA"
        End Get
    End Property

    ''' <summary>
    ''' Gets the limit object.
    ''' </summary>
    ''' <value>The limits.</value>
    Public Overrides Property Limits As Object
        Get
            ' Returns the limits array itself. GetLimitObject, SetLimitObject, GetUpperLimits and
            ' GetLowerLimits all work on this same array.
            Return GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Limits
        End Get
        Set(value As Object)
            GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Limits = value
        End Set
    End Property


    Public Overrides Function GetSpectrumSetting(settingId As String) As Object
        ' Adds nothing to the base lookup; it passes through the base result unchanged.
        Dim result As Object = MyBase.GetSpectrumSetting(settingId)

        Return result
    End Function

    ''' <summary>
    ''' Gets the spectrum settings node.
    ''' </summary>
    ''' <returns>System.Object.</returns>
    Protected Overrides Function GetSpectrumSettingsNode() As Object
        ' Spectrum settings are read from the Mode node. Application settings, such as the
        ' impedance device read by Impedance, come from directly under Application.
        Return DataRootNode.Application.Modes.Mode.Settings
    End Function

    ''' <summary>
    ''' Gets the application settings node.
    ''' </summary>
    ''' <returns>System.Object.</returns>
    Protected Overrides Function GetApplicationSettingsNode() As Object
        Return DataRootNode.Application.Settings
    End Function


    ''' <summary>
    ''' Gets the trace object.
    ''' </summary>
    ''' <returns>Trace object instance.</returns>
    Public Overrides Function GetTrace() As Object()
        Dim trace As Object()

        ' Only the first trace's data is returned, whatever its name, and this throws if Traces is
        ' empty. GetTraceData is the method that picks a trace by its name.
        trace = GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Traces(0).TraceData


        Return trace
    End Function

    ''' <summary>
    ''' Gets the trace object.
    ''' </summary>
    ''' <returns>Trace object instance.</returns>
    Public Overrides Function GetTraceSetting() As Object()
        Dim traceSetting As Object()
        ' The whole Traces array is returned. GetTraceStatus and GetTraceDisplayStatus read each
        ' element's name and settings from it.
        traceSetting = GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Traces

        Return traceSetting
    End Function

    ''' <summary>
    ''' Gets the impedance.
    ''' </summary>
    ''' <value>The impedance.</value>
    Public Overrides ReadOnly Property Impedance As Double
        Get
            ' Returns 75.0 only when the ImpedanceMatchingDevice value is exactly "M75". A missing
            ' setting, or any other value, gives 50.0.
            Dim imp As Object = GetApplicationSetting("ImpedanceMatchingDevice")
            If imp Is Nothing Then Return 50.0
            If imp.value = "M75" Then Return 75.0 Else Return 50.0
        End Get
    End Property

    Public Overrides ReadOnly Property MeasurementSubMode As MeasurementMode
        Get

            ' A DisplayMeasurement setting, when present, decides the result on its own through
            ' measSubModeMapping_, and any unmapped value gives Spectrum. Without it, the per-mode
            ' state flags are checked in a fixed order, each read with a fallback of "0", and the
            ' first flag equal to "1" wins. For example, if both SemState and ThdMeasurementState
            ' are "1", the result is SEM.
            If GetSpectrumSetting("DisplayMeasurement") IsNot Nothing Then
                Dim sv As String = GetSpectrumSetting("DisplayMeasurement").value

                If measSubModeMapping_.ContainsKey(sv) Then
                    Return measSubModeMapping_(sv)
                Else
                    Return MeasurementMode.Spectrum
                End If

            ElseIf SafeGetSpectrumSetting("CIMeasurementState", "0").value = "1" Then
                Return MeasurementMode.CI
            ElseIf SafeGetSpectrumSetting("InterFindState", "0").value = "1" Then
                Return MeasurementMode.InterFind
            ElseIf SafeGetSpectrumSetting("SemState", "0").value = "1" Then
                Return MeasurementMode.SEM
            ElseIf SafeGetSpectrumSetting("AmfmMeasurementState", "0").value = "1" Then
                Return MeasurementMode.AMFM
            ElseIf SafeGetSpectrumSetting("EmfMeasurementState", "0").value = "1" Then
                Return MeasurementMode.EMF
            ElseIf SafeGetSpectrumSetting("ThdMeasurementState", "0").value = "1" Then
                Return MeasurementMode.THD
            ElseIf SafeGetSpectrumSetting("OccupiedBandwidthState", "0").value = "1" Then
                Return MeasurementMode.OBW
            ElseIf SafeGetSpectrumSetting("ChannelPowerState", "0").value = "1" Then
                Return MeasurementMode.ChannelPower
            ElseIf SafeGetSpectrumSetting("AdjacentChannelPowerState", "0").value = "1" Then
                Return MeasurementMode.ACPR
            Else
                Return MeasurementMode.Spectrum
            End If
        End Get
    End Property



    ''' <summary>
    ''' Gets or sets the measure gps.
    ''' </summary>
    ''' <value>The measure gps.</value>
    Public Overrides Property GPSSetting As Object
        Get
            ' The GPS data is stored in the Header node of the root, not under Application.
            Return GetRootNodeAsType(Of FMSpa.Rendalor).Header.GPS

        End Get
        Set(ByVal value As Object)
            GetRootNodeAsType(Of FMSpa.Rendalor).Header.GPS = value
        End Set

    End Property


    ''' <summary>
    ''' Gets or sets the header.
    ''' </summary>
    ''' <value>The header.</value>
    Public Overrides Property Header As Object
        Get
            Return GetRootNodeAsType(Of FMSpa.Rendalor).Header
        End Get
        Set(ByVal value As Object)
            GetRootNodeAsType(Of FMSpa.Rendalor).Header = value
        End Set

    End Property

    ''' <summary>
    ''' Gets the application setting.
    ''' </summary>
    ''' <value>The application setting.</value>
    Public Overrides ReadOnly Property ApplicationSetting As Object
        Get
            Return GetRootNodeAsType(Of FMSpa.Rendalor).Application
        End Get

    End Property

    ''' <summary>
    ''' Gets the timestamp.
    ''' </summary>
    ''' <value>The timestamp.</value>
    Public Overrides ReadOnly Property Timestamp As DateTime
        Get
            ' Each part is converted to a string and parsed as an integer. A non-numeric part
            ' makes Integer.Parse throw FormatException. Numbers that do not form a real date,
            ' such as month 13 or day 31 in a 30-day month, make the DateTime constructor throw
            ' ArgumentOutOfRangeException. The result carries no time zone.
            Dim data As FMSpa.Rendalor = GetRootNodeAsType(Of FMSpa.Rendalor)()

            Dim year As Integer = Integer.Parse(CType(data.Header.TimeStamp.year, String))
            Dim month As String = Integer.Parse(CType(data.Header.TimeStamp.month, String))
            Dim day As String = Integer.Parse(CType(data.Header.TimeStamp.day, String))
            Dim hour As String = Integer.Parse(CType(data.Header.TimeStamp.hour, String))
            Dim minute As String = Integer.Parse(CType(data.Header.TimeStamp.minute, String))
            Dim second As String = Integer.Parse(CType(data.Header.TimeStamp.second, String))

            Return New DateTime(year, month, day, hour, minute, second)
        End Get
    End Property

    Public Overrides Sub Save(Filename As String)

        ' Serializes the whole root as XML to the file, and StreamWriter replaces any existing
        ' file of that name. Save does not touch the checksum; ApplyChecksum only makes sure the
        ' checksum node exists.
        Dim mySerializer As New Xml.Serialization.XmlSerializer(GetType(FMSpa.Rendalor))
        Using writer As New System.IO.StreamWriter(Filename)

            mySerializer.Serialize(writer, GetRootNodeAsType(Of FMSpa.Rendalor)())

        End Using
    End Sub

    ''' <summary>
    ''' Gets the appendix data.
    ''' </summary>
    ''' <value>The appendix.</value>
    Public Overrides Property Appendix As Object
        Get
            Return GetRootNodeAsType(Of FMSpa.Rendalor).Appendix
        End Get
        Set(value As Object)
            GetRootNodeAsType(Of FMSpa.Rendalor).Appendix = value
        End Set
    End Property



    ''' <summary>
    ''' A type of 0 reads slot 0 and returns Nothing when the array is empty. Any other type reads
    ''' slot 1, and only when the array has at least two entries. For example, with one entry, type
    ''' 0 returns it and type 1 returns Nothing.
    ''' </summary>
    Public Overrides Function GetLimitObject(Optional type As Integer = 0) As Object
        Dim result As Object = Nothing

        If type = 0 Then
            If GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Limits.Length = 0 Then
                Return Nothing
            End If

            result = GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Limits(0)

        Else
            If GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Limits.Length > 1 Then
                result = GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Limits(1)
            Else
                result = Nothing
            End If
        End If

        Return result
    End Function

    ''' <summary>
    ''' Returns the Val member of the stored entry, which is the setting node itself and not the
    ''' wrapper. The SEM branch assigns result where the other branches return directly, but every
    ''' mode gives the same outcome. Spectrum and any mode not listed give Nothing.
    ''' </summary>
    Public Overrides Function GetModeSetting(mode As MeasurementMode, settingId As String) As Object
        Dim result As Object = Nothing
        Select Case mode
            Case MeasurementMode.SEM
                If _semSettings.ContainsKey(settingId) Then
                    result = _semSettings(settingId).Val
                Else
                    result = Nothing
                End If
            Case MeasurementMode.OBW
                If _obwSettings.ContainsKey(settingId) Then
                    Return _obwSettings(settingId).Val
                Else
                    Return Nothing
                End If
            Case MeasurementMode.ACPR
                If _acprSettings.ContainsKey(settingId) Then
                    Return _acprSettings(settingId).Val
                Else
                    Return Nothing
                End If
            Case MeasurementMode.ChannelPower
                If _channelPowerSettings.ContainsKey(settingId) Then
                    Return _channelPowerSettings(settingId).Val
                Else
                    Return Nothing
                End If
            Case MeasurementMode.CI
                If _ciSettings.ContainsKey(settingId) Then
                    Return _ciSettings(settingId).Val
                Else
                    Return Nothing
                End If
            Case MeasurementMode.InterFind
                If _interfindSettings.ContainsKey(settingId) Then
                    Return _interfindSettings(settingId).Val
                Else
                    Return Nothing
                End If
            Case MeasurementMode.AMFM
                If _amfmSetting.ContainsKey(settingId) Then
                    Return _amfmSetting(settingId).Val
                Else
                    Return Nothing
                End If

            Case MeasurementMode.EMF
                If _emfSettings.ContainsKey(settingId) Then
                    Return _emfSettings(settingId).Val
                Else
                    Return Nothing
                End If
            Case MeasurementMode.THD
                If _thdSettings.ContainsKey(settingId) Then
                    Return _thdSettings(settingId).Val
                Else
                    Return Nothing
                End If
            Case Else
                result = Nothing
        End Select

        Return result
    End Function

    Public Overrides Sub SetLimitObject(value As Object, Optional type As Integer = 0)

        ' A limits array without a second slot is replaced by one with three slots (upper bound
        ' 2, indices 0 to 2) that keeps its entries. Slots that are not assigned stay Nothing.
        If GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Limits.Length < 2 Then
            Dim ad(2) As FMSpa.RendalorApplicationModesModeLimit
            GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Limits.CopyTo(ad, 0)
            GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Limits = ad
        End If

        ' A type of 0 writes slot 0 and any other type writes slot 1, the same choice
        ' GetLimitObject makes. For example, with one existing entry, the array grows to three
        ' slots, the old entry stays at index 0, type 1 writes index 1, and index 2 stays Nothing.
        If (type = 0) Then
            GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Limits(0) = value
        Else
            GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Limits(1) = value
        End If

    End Sub

    ''' <summary>
    ''' index is the number in the trace name, not an array position. For example, index 2 looks for
    ''' "Trace2" wherever it sits in Traces. The loop scans every trace, so if names repeat, the
    ''' last match wins. When no name matches, or the root is Nothing, the result is Nothing.
    ''' </summary>
    Public Overrides Function GetTraceData(index As Integer) As Object()
        Dim traceData() As Object

        If GetRootNodeAsType(Of FMSpa.Rendalor)() IsNot Nothing Then
            Dim uSize As Integer = GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Traces.Length

            Dim traceArray As Object = GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Traces
            Dim traceName As String = "Trace" & index
            For i As Integer = 0 To uSize - 1

                If traceArray(i).name = traceName Then
                    traceData = GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Traces(i).TraceData
                End If

            Next


        Else
            traceData = Nothing
        End If
        Return traceData
    End Function

    ''' <summary>
    ''' Gets the root node.
    ''' </summary>
    ''' <value>The root node.</value>
    Public Overrides ReadOnly Property RootNode As Object
        Get
            ' Exposes the root typed as FMSpa.Rendalor. ApplyChecksum reads and writes the
            ' Checksum node through this property.
            Return GetRootNodeAsType(Of FMSpa.Rendalor)()
        End Get
    End Property

    Public Overrides Function GetUpperLimits() As Object

        ' Upper values come from slot 0 of the limits array, and this needs at least one entry.
        If Limits.Length > 0 Then
            Return Limits(0).Upper
        End If

        Return Nothing
    End Function

    Public Overrides Function GetLowerLimits() As Object
        ' Lower values come from slot 1 and need at least two entries. For example, a one-entry
        ' array gives upper limits but no lower limits.
        If Limits.Length > 1 Then
            Return Limits(1).Lower
        End If
        Return Nothing
    End Function

    Public Overrides Function CreateMarkerStateFlag(index As Integer) As Integer
        ' Starts from the base flag and clears only the Enabled bit, and only when the marker's
        ' MarkerState is "0", the value EnableMarker writes for disabled. Any other state leaves
        ' the base flag as it is; this method never sets Enabled.
        Dim flag As Integer = MyBase.CreateMarkerStateFlag(index)
        If Me(index, "MarkerState").value = "0" Then
            flag = flag And Not MarkerFlags.Enabled
        End If
        Return flag
    End Function

    Public Overrides Function ValidateChecksum(fileName As String) As Boolean

        ' Path.GetExtension includes the dot, so only names ending in ".fmspa" are verified. Every
        ' other file reports a valid checksum without being read.
        If System.IO.Path.GetExtension(fileName) <> ".fmspa" Then
            Return True
        End If

        modPlots.GetChcksumPrivateKey()

        ' The file is copied to a temporary file with the checksum stripped. VerifyCheckSum then
        ' compares the original against that copy, and the temporary file is deleted afterwards.
        Dim sTmpFile = System.IO.Path.GetTempFileName

        StripCheckSum(fileName, sTmpFile)
        checksumValid_ = VerifyCheckSum(fileName, sTmpFile)
        If System.IO.File.Exists(sTmpFile) Then System.IO.File.Delete(sTmpFile)

        ' isValid_ is kept the same as checksumValid_, so both fields show the result of the last
        ' call.
        If Not checksumValid_ Then
            isValid_ = False
        Else
            isValid_ = True
        End If
        Return checksumValid_
    End Function

    Public Overrides Function CreateNote() As Object
        ' Returns a single note. CreateNote(count) is the overload that returns an array of empty
        ' slots.
        Return New FMSpa.RendalorNote()
    End Function

    ''' <summary>
    ''' Converts the marker units.
    ''' </summary>
    ''' <param name="units">Units desired</param>
    ''' <returns>Modified value.</returns>
    Public Overrides Function ConvertMarkerUnits(ByVal markerMode As String, dBmValue As Double, Units As Integer, Optional Impedance As Double = 50.0) As Double
        ' Returns the dBm value unchanged, whatever the marker mode, units or impedance.
        Return dBmValue
    End Function


    ''' <summary>
    ''' Gets a value indicating whether this instance has checksum.
    ''' </summary>
    ''' <value><c>true</c> if this instance has checksum; otherwise, <c>false</c>.</value>
    Public Overrides ReadOnly Property HasChecksum As Boolean
        Get
            ' Reports only that a checksum node exists, not that it matches the data;
            ' ValidateChecksum does that check.
            Return GetRootNodeAsType(Of FMSpa.Rendalor).Checksum IsNot Nothing
        End Get
    End Property

    Public Overrides Function HasMeasurementData(measMode As MeasurementMode) As Boolean
        ' Reads the MeasurementData node of the root directly instead of the dictionaries, so the
        ' answer reflects the document even before ReadExtraData runs. CI is checked on the CINT
        ' node. Spectrum and any mode not listed give False.
        Select Case measMode
            Case MeasurementMode.OBW
                Return GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.OBW.MeasurementData IsNot Nothing
            Case MeasurementMode.ACPR
                Return GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.ACPR.MeasurementData IsNot Nothing
            Case MeasurementMode.ChannelPower
                Return GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.ChannelPower.MeasurementData IsNot Nothing
            Case MeasurementMode.SEM
                Return GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.SEM.MeasurementData IsNot Nothing
            Case MeasurementMode.CI
                Return GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.CINT.MeasurementData IsNot Nothing
            Case MeasurementMode.AMFM
                Return GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Amfm.MeasurementData IsNot Nothing
            Case MeasurementMode.EMF
                Return GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.Emf.MeasurementData IsNot Nothing
            Case MeasurementMode.InterFind
                Return GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.InterFind.MeasurementData IsNot Nothing
            Case MeasurementMode.THD
                Return GetRootNodeAsType(Of FMSpa.Rendalor).Application.Modes.Mode.THD.MeasurementData IsNot Nothing
            Case Else
                Return False
        End Select
    End Function

#End Region

End Class
