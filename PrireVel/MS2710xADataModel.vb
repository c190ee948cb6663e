' Holds per-mode settings and measurement results for occupied bandwidth, adjacent channel power
' and channel power, alongside the data kept by the base class. ReadExtraData fills six
' dictionaries, one settings and one results dictionary per mode, from the matching measurement
' nodes under the root object. GetModeSetting and GetMeasurementData then look values up by mode
' and id, so ReadExtraData has to run before them. MeasurementSubMode picks the active mode from
' the spectrum state flags, and ConvertMarkerUnits handles fixed markers itself.
Partial Public Class MS2710xADataModel
    Inherits BaseDataModel

    Private _obwSettings As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
    Private _obwMeasData As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

    Private _acpSettings As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
    Private _acpMeasData As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

    Private _channelPowerSettings As Dictionary(Of String, Object) = New Dictionary(Of String, Object)
    Private _channelPowerMeasData As Dictionary(Of String, Object) = New Dictionary(Of String, Object)

    Public Sub New(rootNode As Object)
        MyBase.New(rootNode)
    End Sub

    Public Overrides Function ConvertMarkerUnits(markerMode As String, dBmValue As Double, Units As Integer, Optional Impedance As Double = 50) As Double
        ' A "FIX" marker is converted directly with ConvertUnits using the given units and
        ' impedance, while every other marker mode goes to the base class handling.
        If markerMode = "FIX" Then
            Return ConvertUnits(dBmValue, Units, Impedance)
        Else
            Return MyBase.ConvertMarkerUnits(markerMode, dBmValue, Units, Impedance)
        End If
    End Function

    Public Overrides ReadOnly Property MeasurementSubMode As MeasurementMode
        Get
            ' The flags are checked in order, so if several read "1", channel power wins over OBW
            ' and OBW wins over ACPR; Spectrum results only when none of them is "1".
            If (GetSpectrumSetting("ChannelPowerState").value = "1") Then
                Return MeasurementMode.ChannelPower
            End If

            If (GetSpectrumSetting("OccupiedBandwidthState").value = "1") Then
                Return MeasurementMode.OBW
            End If

            If (GetSpectrumSetting("AdjacentChannelPowerState").value = "1") Then
                Return MeasurementMode.ACPR
            End If

            Return MeasurementMode.Spectrum

        End Get
    End Property

    Public Overrides Function GetModeSetting(mode As MeasurementMode, settingId As String) As Object
        Dim s As Object = Nothing
        ' Unlike GetMeasurementData, an id missing from the chosen dictionary makes Item throw
        ' rather than return Nothing; modes other than these three return Nothing.
        Select Case mode
            Case MeasurementMode.OBW
                s = _obwSettings.Item(settingId).Val
            Case MeasurementMode.ACPR
                s = _acpSettings.Item(settingId).Val
            Case MeasurementMode.ChannelPower
                s = _channelPowerSettings.Item(settingId).Val
        End Select
        Return s
    End Function

    Public Overrides Function GetMeasurementData(mode As MeasurementMode, measDataId As String) As Object
        Dim s As Object = Nothing
        Select Case mode
            Case MeasurementMode.OBW
                If _obwMeasData.ContainsKey(measDataId) Then
                    Return _obwMeasData.Item(measDataId)
                Else
                    Return Nothing
                End If

            Case MeasurementMode.ACPR
                If _acpMeasData.ContainsKey(measDataId) Then
                    Return _acpMeasData.Item(measDataId)
                Else
                    Return Nothing
                End If

            Case MeasurementMode.ChannelPower
                If _channelPowerMeasData.ContainsKey(measDataId) Then Return _channelPowerMeasData.Item(measDataId)

        End Select
        ' Other modes, and unknown channel power ids, reach this line and get Nothing.
        Return s
    End Function

    Public Overrides Sub ReadExtraData()

        ' Each mode's settings and results come from the same measurement node, filling the
        ' dictionaries that the getters above read.
        ReadModeSettings(_obwSettings, GetRootNodeAsType(Of Rendalor).Application.Port.Measurements.Measurement.OBW)
        ReadMeasurementData(_obwMeasData, GetRootNodeAsType(Of Rendalor).Application.Port.Measurements.Measurement.OBW)

        ReadModeSettings(_acpSettings, GetRootNodeAsType(Of Rendalor).Application.Port.Measurements.Measurement.ACPR)
        ReadMeasurementData(_acpMeasData, GetRootNodeAsType(Of Rendalor).Application.Port.Measurements.Measurement.ACPR)

        ReadModeSettings(_channelPowerSettings, GetRootNodeAsType(Of Rendalor).Application.Port.Measurements.Measurement.ChannelPower)
        ReadMeasurementData(_channelPowerMeasData, GetRootNodeAsType(Of Rendalor).Application.Port.Measurements.Measurement.ChannelPower)
    End Sub


End Class
