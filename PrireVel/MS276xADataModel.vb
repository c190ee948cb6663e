' Wraps a deserialized Rendalor XML tree and exposes its header, settings, traces, markers and
' limits through the BaseDataModel overrides, mostly by reading or writing the live tree directly.
' Measurement-mode settings and results for OBW, ACPR and channel power are the exception:
' GetModeSetting and GetMeasurementData read only from the cached dictionaries, so ReadExtraData
' must run first or those lookups return Nothing. Limits live in one array, with slot 0 holding
' upper limits and slot 1 holding lower limits. Save serializes the whole tree back to XML.
Imports System.IO
Imports System.Xml.Serialization
Imports PrireVel.Model6xA


''' <summary>
''' Data model for MS276xA files whose root node is a Rendalor. Occupied-bandwidth, adjacent-channel
''' and channel-power settings and measurement data are copied into the dictionaries below by
''' ReadExtraData and looked up from there.
''' </summary>
Public Class MS276xADataModel
    Inherits BaseDataModel
    ''' <summary>
    ''' GetModeSetting reads a Val member from each entry by late binding, so whatever fills the
    ''' settings dictionaries must store objects that expose Val, as the Id/Val pairs built in
    ''' ReadOBWSettings do.
    ''' </summary>
    Private _obwSettings As New Dictionary(Of String, Object)
    ''' <summary>
    ''' The measurement-data dictionaries hold plain values, which GetMeasurementData returns
    ''' unchanged.
    ''' </summary>
    Private _obwMeasData As New Dictionary(Of String, Object)
    Private _acprSettings As New Dictionary(Of String, Object)
    Private _acprMeasData As New Dictionary(Of String, Object)
    Private _channelPowerSettings As New Dictionary(Of String, Object)
    Private _channelPowerMeasData As New Dictionary(Of String, Object)
    ''' <summary>
    ''' Keys are compared case-sensitively by the default Dictionary comparer, so "OBW" maps to OBW
    ''' but "obw" does not; MeasurementSubMode falls back to Spectrum for any key missing here.
    ''' </summary>
    Private measSubModeMapping_ As New Dictionary(Of String, MeasurementMode) From {
        {"CHP", MeasurementMode.ChannelPower},
        {"OBW", MeasurementMode.OBW},
        {"ACP", MeasurementMode.ACPR},
        {"SPEC", MeasurementMode.Spectrum}
    }

    Sub New(rootNode As Object)
        MyBase.New(rootNode)

        ' The builder is created only after the base constructor has stored the root node, and it
        ' receives this instance.
        limitsBuilder_ = New DualLimitBuilder(Me)
    End Sub


    Protected Overrides Function GetDataRootNode() As Object
        ' CType on a reference type throws InvalidCastException if the stored root is not a
        ' Rendalor.
        Return CType(DataRootNode, Model6xA.Rendalor)
    End Function

    Protected Overrides Function GetApplicationSettingsNode() As Object
        Return GetRootNodeAsType(Of Model6xA.Rendalor).Application.Settings
    End Function

    Public Overrides Function GetSpectrumSetting(settingId As String) As Object
        Return MyBase.GetSpectrumSetting(settingId)
    End Function

    Protected Overrides Function GetSpectrumSettingsNode() As Object
        ' Reaches the mode settings through late binding on DataRootNode, without the Rendalor
        ' cast the other accessors use.
        Return DataRootNode.Application.Modes.Mode.Settings
    End Function

    ''' <summary>
    ''' Each mode is read as a settings/measurement pair from the same mode node; until this runs,
    ''' every dictionary is empty.
    ''' </summary>
    Public Overrides Sub ReadExtraData()
        ReadModeSettings(_obwSettings, GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.OBW)
        ReadMeasurementData(_obwMeasData, GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.OBW)
        ReadModeSettings(_acprSettings, GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.ACPR)
        ReadMeasurementData(_acprMeasData, GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.ACPR)
        ReadModeSettings(_channelPowerSettings, GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.ChannelPower)
        ReadMeasurementData(_channelPowerMeasData, GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.ChannelPower)
    End Sub

    ''' <summary>
    ''' Rebuilds the OBW settings cache keyed by each setting's id; a repeated id overwrites the
    ''' earlier entry, so the last one wins.
    ''' </summary>
    Private Sub ReadOBWSettings()
        _obwSettings = New Dictionary(Of String, Object)
        Dim mSettings As Object = GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.OBW.Settings

        ' Length is resolved by late binding, so an empty settings array leaves the dictionary
        ' empty, while a missing (Nothing) array throws.
        For index As Integer = 0 To mSettings.Length - 1
            Dim setting As Object = mSettings(index)
            ' The anonymous object keeps the setting's position in the array alongside the setting
            ' itself, and GetModeSetting later unwraps it through Val.
            Dim val As Object = New With {.Id = index, .Val = setting}
            _obwSettings(setting.id) = val
        Next
    End Sub

    ''' <summary>
    ''' Uses reflection to copy every public property of the measurement-data object, keyed by
    ''' property name; each value passes through a String variable, so non-string values are
    ''' converted on assignment.
    ''' </summary>
    Private Sub ReadOBWMeasurementData()
        _obwMeasData = New Dictionary(Of String, Object)
        Dim measData As Object = GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.OBW.MeasurementData
        Dim props As Object = measData.GetType().GetProperties()

        For Each p As Object In props
            Dim key As String = p.Name
            Dim val As String = p.GetValue(measData)
            _obwMeasData(key) = val
        Next
    End Sub

    ''' <summary>
    ''' Sets one flag for each trace name found, whatever its display state; for example, traces
    ''' named Trace1 and Trace3 give Trace1 Or Trace3. Unknown names are ignored, and repeated names
    ''' change nothing.
    ''' </summary>
    Public Overrides Function GetTraceStatus() As Integer
        Dim traces As Object = GetTraceSetting()
        Dim result As Integer = TraceState.OFF

        For index As Integer = 0 To traces.Length - 1
            Select Case traces(index).name
                Case "Trace1" : result = (result Or TraceState.Trace1)
                Case "Trace2" : result = (result Or TraceState.Trace2)
                Case "Trace3" : result = (result Or TraceState.Trace3)
                Case "Trace4" : result = (result Or TraceState.Trace4)
                Case "Trace5" : result = (result Or TraceState.Trace5)
                Case "Trace6" : result = (result Or TraceState.Trace6)
            End Select
        Next

        Return result
    End Function

    ''' <summary>
    ''' Same mapping as GetTraceStatus, but a trace counts only when its display-state setting is
    ''' not "0"; for example, Trace2 at "1" and Trace4 at "0" yield only the Trace2 flag.
    ''' </summary>
    Public Overrides Function GetTraceDisplayStatus() As Integer
        Dim traces As Object = GetTraceSetting()
        Dim result As Integer = TraceState.OFF

        For index As Integer = 0 To traces.Length - 1
            If traces(index).Settings(TraceSettings.TraceDisplayState).value <> "0" Then
                Select Case traces(index).name
                    Case "Trace1" : result = (result Or TraceState.Trace1)
                    Case "Trace2" : result = (result Or TraceState.Trace2)
                    Case "Trace3" : result = (result Or TraceState.Trace3)
                    Case "Trace4" : result = (result Or TraceState.Trace4)
                    Case "Trace5" : result = (result Or TraceState.Trace5)
                    Case "Trace6" : result = (result Or TraceState.Trace6)
                End Select
            End If
        Next

        Return result
    End Function


    Public Overrides Property Limits() As Object
        Get
            Return GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.Limits
        End Get
        Set(ByVal value As Object)
            ' The cast requires an array of mode limits and throws on anything else.
            GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.Limits = CType(value, RendalorApplicationModesModeLimit())
        End Set
    End Property

    Public Overrides Function GetTrace() As Object()
        ' Always takes the first trace in the array, whatever its name; an empty Traces array
        ' throws.
        Return GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.Traces(0).TraceData
    End Function

    Public Overrides ReadOnly Property MeasurementSubMode As MeasurementMode
        Get
            ' Any failure to match, whether the setting is absent or its value is unmapped, ends
            ' in the Spectrum default below.
            If GetSpectrumSetting("DisplayMeasurement") IsNot Nothing Then
                Dim key As String = GetSpectrumSetting("DisplayMeasurement").value
                If measSubModeMapping_.ContainsKey(key) Then
                    Return measSubModeMapping_(key)
                End If
            End If

            Return MeasurementMode.Spectrum
        End Get
    End Property

    ''' <summary>
    ''' Returns the Val of the cached entry; any mode besides OBW, ACPR and ChannelPower, such as
    ''' Spectrum, gives Nothing.
    ''' </summary>
    Public Overrides Function GetModeSetting(mode As MeasurementMode, settingId As String) As Object
        Dim result As Object = Nothing

        Select Case mode
            Case MeasurementMode.OBW
                If _obwSettings.ContainsKey(settingId) Then
                    result = _obwSettings(settingId).Val
                Else
                    result = Nothing
                End If
            Case MeasurementMode.ACPR
                If _acprSettings.ContainsKey(settingId) Then
                    result = _acprSettings(settingId).Val
                Else
                    result = Nothing
                End If
            Case MeasurementMode.ChannelPower
                If _channelPowerSettings.ContainsKey(settingId) Then
                    result = _channelPowerSettings(settingId).Val
                Else
                    result = Nothing
                End If
        End Select

        Return result
    End Function

    Public Overrides Function GetMarkers() As Object()
        ' Reaches the same tree through the GetDataRootNode cast rather than GetRootNodeAsType.
        Return CType(GetDataRootNode(), Model6xA.Rendalor).Application.Modes.Mode.Markers
    End Function

    Public Overrides Function GetAppendix() As Object
        ' Returns a new empty appendix each time, not the one stored in the tree; the Appendix
        ' property returns the stored one.
        Return New Model6xA.RendalorAppendix
    End Function

    Protected Overrides Function GetMarkerProperties(ByVal markerSetting As Object()) As Dictionary(Of String, Object)
        Dim result As New Dictionary(Of String, Object)

        ' Each element is cast to the marker-setting type, so a foreign element throws; entries
        ' are keyed by id, and a later duplicate replaces an earlier one.
        For Each markerData As Model6xA.RendalorApplicationModesModeMarkerSetting In markerSetting
            result(markerData.id) = markerData
        Next

        Return result
    End Function

    Public Overrides ReadOnly Property InstrumentClass As InstrumentModelClass
        Get
            Return InstrumentModelClass.MS276XA
        End Get
    End Property

    Public Overrides Function GetTraceSetting() As Object()
        Return GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.Traces
    End Function

    ''' <summary>
    ''' The Create methods return new, unattached schema nodes; they enter the tree only when a
    ''' caller stores them, for example through Header, Appendix or SetLimitObject.
    ''' </summary>
    Public Overrides Function CreateOperator() As Object
        Return New Model6xA.RendalorOperator
    End Function

    Public Overrides Function CreateTower() As Object
        Return New Model6xA.RendalorTower
    End Function
    Public Overrides Sub EnableMarker(ByVal markerId As Integer, ByVal enable As Boolean)
        ' Writes "1" or "0" through the indexer keyed by marker and setting name;
        ' CreateMarkerStateFlag reads this same value back.
        Me(markerId, "MarkerState").value = If(enable, "1", "0")
    End Sub

    Public Overrides Function CreateLimit() As Object
        Return New Model6xA.RendalorApplicationModesModeLimit
    End Function

    Public Overrides Function CreateLimitLower() As Object
        Return New Model6xA.RendalorApplicationModesModeLimitLower
    End Function

    Public Overrides Function CreateLimitUpper() As Object
        Return New Model6xA.RendalorApplicationModesModeLimitUpper
    End Function

    Public Overrides Function CreateLimitControl() As Object
        Return New Model6xA.RendalorApplicationModesModeLimitControl
    End Function

    Public Overrides Property GPSSetting As Object
        Set(value As Object)
            ' The cast throws unless the value is a header GPS node.
            GetRootNodeAsType(Of Model6xA.Rendalor).Header.GPS = CType(value, Model6xA.RendalorHeaderGPS)
        End Set
        Get
            Return GetRootNodeAsType(Of Model6xA.Rendalor).Header.GPS
        End Get
    End Property

    Public Overrides ReadOnly Property TraceType() As String
        Get
            ' The same name, in lower case, is the extension that AppendFileExt adds.
            Return "IXREMEX"
        End Get
    End Property

    Public Overrides Function AppendFileExt(filename As String) As String
        ' Adds ".ixremex" only when there is no dot anywhere in the name. A dot in a folder name also
        ' counts. For example, "scan" becomes "scan.ixremex", while "scan.v2" is unchanged.
        If InStr(filename, ".") = 0 Then
            Return filename & ".ixremex"
        Else
            Return filename
        End If

    End Function

    Public Overrides Property Header As Object
        Set(value As Object)
            GetRootNodeAsType(Of Model6xA.Rendalor).Header = value
        End Set
        Get
            Return GetRootNodeAsType(Of Model6xA.Rendalor).Header
        End Get
    End Property

    Public Overrides ReadOnly Property ApplicationSetting As Object
        Get
            ' Returns the whole Application node, whereas GetApplicationSettingsNode returns only
            ' its Settings.
            Return GetRootNodeAsType(Of Model6xA.Rendalor).Application
        End Get
    End Property

    Public Overrides ReadOnly Property Timestamp() As Date
        Get
            Dim ixremex As Model6xA.Rendalor = GetRootNodeAsType(Of Model6xA.Rendalor)
            ' Each header field must be an integer string or Integer.Parse throws; values that
            ' form no valid date, such as month 13, make the Date constructor throw
            ' ArgumentOutOfRangeException.
            Dim year As Integer = Integer.Parse(ixremex.Header.TimeStamp.year)
            ' The parsed integers are stored in String variables and implicitly converted back to
            ' Integer for the Date constructor below.
            Dim month As String = Integer.Parse(ixremex.Header.TimeStamp.month)
            Dim day As String = Integer.Parse(ixremex.Header.TimeStamp.day)
            Dim hour As String = Integer.Parse(ixremex.Header.TimeStamp.hour)
            Dim min As String = Integer.Parse(ixremex.Header.TimeStamp.minute)
            Dim sec As String = Integer.Parse(ixremex.Header.TimeStamp.second)
            Dim result As New Date(year, month, day, hour, min, sec)
            Return result
        End Get
    End Property

    Public Overrides Sub Save(Filename As String)
        ' The StreamWriter replaces any existing file at that path, and the Using block closes it
        ' even if serialization throws.
        Dim serial As XmlSerializer = New XmlSerializer(GetType(Model6xA.Rendalor))
        Using sw As StreamWriter = New StreamWriter(Filename)
            serial.Serialize(sw, GetRootNodeAsType(Of Model6xA.Rendalor))
        End Using
    End Sub

    Public Overrides Property Appendix As Object
        Get
            Return GetRootNodeAsType(Of Model6xA.Rendalor).Appendix
        End Get
        Set(value As Object)
            GetRootNodeAsType(Of Model6xA.Rendalor).Appendix = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the limit object from the data model
    ''' </summary>
    ''' <param name="type">Type = 0 gets the upper limits. type = 1 gets the lower limits</param>
    ''' <remarks>If the limit does not exist, Nothing is returned</remarks>
    Public Overrides Function GetLimitObject(Optional type As Integer = LimitType.Upper) As Object
        ' Any type other than Upper is treated as lower. With a one-element Limits array, for
        ' example, upper returns element 0 and lower returns Nothing.
        If type = LimitType.Upper Then
            If GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.Limits.Length = 0 Then
                Return Nothing 'Has no limit
            Else
                Return GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.Limits(0)
            End If
        Else
            If GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.Limits.Length > 1 Then
                Return GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.Limits(1)
            Else
                Return Nothing 'Has no limit
            End If
        End If
    End Function

    Public Overrides Sub SetLimitObject(ByVal value As Object, Optional type As Integer = LimitType.Upper)
        If GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.Limits.Length = 0 Then
            ' In VB, t(2) declares upper bound 2, so the new array has three Nothing slots, of
            ' which only 0 and 1 are written here; this replacement happens only when the array is
            ' empty.
            Dim t(2) As RendalorApplicationModesModeLimit
            GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.Limits = t
        End If

        ' As in GetLimitObject, any type other than Upper writes slot 1.
        If type = LimitType.Upper Then
            GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.Limits(0) = value
        Else
            GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.Limits(1) = value
        End If
    End Sub

    Public Overrides Function GetTraceData(ByVal index As Integer) As Object()
        Dim result As Object() = Nothing
        If GetRootNodeAsType(Of Model6xA.Rendalor) IsNot Nothing Then
            Dim uBound As Integer = GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.Traces.Length
            Dim traces As Object = GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.Traces
            ' For example, index 2 looks for the trace named "Trace2"; the loop does not stop at
            ' the first match, so the last trace with that name wins, and no match leaves Nothing.
            Dim traceName As String = "Trace" & index
            For i As Integer = 0 To uBound - 1
                If traces(i).name = traceName Then result = GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.Traces(i).TraceData
            Next
        Else
            result = Nothing 'no trace data
        End If
        Return result
    End Function

    ''' <summary>
    ''' Returns mode measurement data.
    ''' </summary>
    ''' <remarks>Reads info from IXREMEX file tag ApplicationSetting > Modes > Mode > [MODE]</remarks>
    Public Overrides Function GetMeasurementData(mode As MeasurementMode, settingId As String) As Object
        ' Returns the cached value directly; modes without a cache return Nothing.
        Dim result As Object = Nothing

        Select Case mode
            Case MeasurementMode.OBW
                If _obwMeasData.ContainsKey(settingId) Then
                    result = _obwMeasData(settingId)
                Else
                    result = Nothing
                End If
            Case MeasurementMode.ACPR
                If _acprMeasData.ContainsKey(settingId) Then
                    result = _acprMeasData(settingId)
                Else
                    result = Nothing
                End If
            Case MeasurementMode.ChannelPower
                If _channelPowerMeasData.ContainsKey(settingId) Then
                    result = _channelPowerMeasData(settingId)
                Else
                    result = Nothing
                End If
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Checks the live tree rather than the caches, so this can return True before ReadExtraData
    ''' has filled them.
    ''' </summary>
    Public Overrides Function HasMeasurementData(measMode As MeasurementMode) As Boolean
        Select Case measMode
            Case MeasurementMode.OBW
                Return GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.OBW.MeasurementData IsNot Nothing

            Case MeasurementMode.ACPR
                Return GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.ACPR.MeasurementData IsNot Nothing

            Case MeasurementMode.ChannelPower
                Return GetRootNodeAsType(Of Model6xA.Rendalor).Application.Modes.Mode.ChannelPower.MeasurementData IsNot Nothing

            Case Else
                Return False
        End Select
    End Function

    Public Overrides ReadOnly Property RootNode As Object
        Get
            Return GetRootNodeAsType(Of Model6xA.Rendalor)
        End Get
    End Property

    Public Overrides Function GetUpperLimits() As Object
        ' Indexes the Limits array directly, unlike GetLimitObject, so a too-short array throws
        ' here instead of returning Nothing.
        Return Limits(0).Upper
    End Function

    Public Overrides Function GetLowerLimits() As Object
        Return Limits(1).Lower
    End Function

    Public Overrides Function CreateMarkerStateFlag(ByVal index As Integer) As Integer
        Dim result As Integer = MyBase.CreateMarkerStateFlag(index)
        ' Only the exact value "0" clears the enabled bit and leaves the base method's other flags
        ' in place; any other value keeps the base result unchanged.
        If Me(index, "MarkerState").value = "0" Then result = result And Not (MarkerState.MarkerEnabled)

        Return result
    End Function

    Public Overrides Function CreateTitle() As Object
        Return New Model6xA.RendalorTitle
    End Function

    Public Overrides Function CreateSubtitle() As Object
        Return New Model6xA.RendalorSubTitle
    End Function

    Public Overrides Function CreateOverlay(overlayUBound As Integer) As Object
        ' A VB array bound is the upper index, so an overlayUBound of 3 gives four elements, all
        ' Nothing.
        Return New Model6xA.RendalorOverlay(overlayUBound) {}
    End Function

    Public Overrides Function CreateOverlay() As Object
        Return New Model6xA.RendalorOverlay
    End Function

    Public Overrides Function CreateNote(count As Integer) As Object
        ' As with CreateOverlay, count is the upper bound, so a count of 3 gives four Nothing
        ' slots.
        Return New Model6xA.RendalorNote(count) {}
    End Function

    Public Overrides Function CreateNote() As Object
        Return New Model6xA.RendalorNote
    End Function
End Class
