' Converts power readings given in dBm into the unit chosen through Units, and lists the string
' keys used to look up spectrum settings. AmplitudeScaler keeps one active converter delegate.
' Setting Units looks that delegate up in a table that maps each unit to a private conversion
' method, and Transform calls whichever one is active. Units must therefore be set before
' Transform for any unit other than dBm. The conversions that involve voltage or current assume
' the impedance held in impedance_, and Scale multiplies only the linear results in volts, amps
' and watts. SpectrumSettingIds holds string constants that callers pass as setting keys.
Imports System.Web.Script.Serialization
Imports System.Math
Imports PreSet

Public Class AmplitudeScaler
    ''' <summary>
    ''' Signature shared by every conversion in the table: it takes a dBm value and returns it in
    ''' the target unit.
    ''' </summary>
    Delegate Function AmplitudeTransform(ByVal inVal As Double) As Double
    ''' <summary>
    ''' Load impedance in ohms used by the voltage and current conversions. Nothing in this class
    ''' assigns it, so every conversion uses 50 ohms, for which 10*Log10 is about 16.99 dB.
    ''' </summary>
    Private impedance_ As Double = 50.0
    ''' <summary>
    ''' Linear multiplier applied only by the V, A and W conversions; the dB conversions ignore it.
    ''' It starts at 1, which leaves results unchanged.
    ''' </summary>
    Private scale_ As Double = 1.0
    ''' <summary>
    ''' Starts on the pass-through conversion, so Transform already matches the default dBm units
    ''' before Units is ever set.
    ''' </summary>
    Private currentTransform_ As AmplitudeTransform = AddressOf NullTransform
    Private currentUnits_ As AmplitudeUnits = AmplitudeUnits.dBm

    ''' <summary>
    ''' One entry per supported unit. The Units setter indexes this table directly, so a unit with
    ''' no entry here throws KeyNotFoundException. In that case currentUnits_ has already changed
    ''' while the old converter stays active.
    ''' </summary>
    Private _transformMap As New Dictionary(Of AmplitudeUnits, AmplitudeTransform) From
    {
        {AmplitudeUnits.dBm, AddressOf NullTransform},
        {AmplitudeUnits.dBuV, AddressOf dBuVTransform},
        {AmplitudeUnits.dBmV, AddressOf dBmVTransform},
        {AmplitudeUnits.dBV, AddressOf dBVTransform},
        {AmplitudeUnits.dBW, AddressOf dBWTransform},
        {AmplitudeUnits.dBA, AddressOf dBATransform},
        {AmplitudeUnits.V, AddressOf VTransform},
        {AmplitudeUnits.A, AddressOf ATransform},
        {AmplitudeUnits.W, AddressOf WTransform}
    }

    Public Property Units As AmplitudeUnits
        Get
            Return currentUnits_
        End Get
        Set(ByVal value As AmplitudeUnits)
            currentUnits_ = value
            ' The converter is swapped once, when the units change, so each Transform call runs
            ' the delegate without a table lookup.
            currentTransform_ = _transformMap(currentUnits_)
        End Set
    End Property

    ''' <summary>
    ''' Applies only to results from V, A and W, and has no range check, so a zero or negative scale
    ''' passes straight through into those results.
    ''' </summary>
    Public Property Scale As Double
        Get
            Return scale_
        End Get
        Set(ByVal value As Double)
            scale_ = value
        End Set
    End Property

    ' functions to convert dBm to the various other amplitude 
    ' measures
    Private Function dBuVTransform(ByVal dBm As Double) As Double
        ' Adds 90 dB to go from dBm to dBuV and adds the impedance term 10*Log10(R); with 50 ohms,
        ' 0 dBm gives about 106.99 dBuV.
        Return dBm + 90 + 10.0 * Log10(impedance_)
    End Function

    Private Function dBmVTransform(ByVal dBm As Double) As Double
        ' Same form as dBuV but 60 dB lower, since 1 mV is 1000 uV; 0 dBm at 50 ohms gives about
        ' 46.99 dBmV.
        Return dBm + 30 + 10.0 * Log10(impedance_)
    End Function

    Private Function dBVTransform(ByVal dBm As Double) As Double
        ' Another 60 dB below the dBmV result, so 0 dBm at 50 ohms gives about -13.01 dBV.
        Return dBm - 30 + 10.0 * Log10(impedance_)
    End Function

    Private Function dBWTransform(ByVal dBm As Double) As Double
        ' Independent of impedance: 1 W is 30 dB above 1 mW, so 0 dBm gives -30 dBW.
        Return dBm - 30
    End Function

    Private Function dBATransform(ByVal dBm As Double) As Double
        ' Current falls as impedance rises, so the impedance term is subtracted here; 0 dBm at 50
        ' ohms gives about -46.99 dBA.
        Return dBm - 30 - 10.0 * Log10(impedance_)
    End Function

    Private Function VTransform(ByVal dBm As Double) As Double
        ' Converts dBm to watts, then applies V = Sqrt(P * R). For 0 dBm, 0.001 W times 50 is
        ' 0.05, whose root is about 0.2236 V before Scale.
        Return Sqrt(Pow(10.0, (dBm / 10)) / 1000.0 * impedance_) * scale_
    End Function

    Private Function ATransform(ByVal dBm As Double) As Double
        ' Applies I = Sqrt(P / R); 0 dBm gives Sqrt(0.001 / 50), about 0.004472 A before Scale.
        Return Sqrt(Pow(10.0, (dBm / 10)) / 1000.0 / impedance_) * scale_
    End Function

    Private Function WTransform(ByVal dBm As Double) As Double
        ' 10^(dBm/10) gives milliwatts, and dividing by 1000 gives watts. So 0 dBm gives 0.001 W
        ' and -30 dBm gives 0.000001 W, both before Scale.
        Return (Pow(10.0, (dBm / 10)) / 1000.0) * scale_
    End Function


    Private Function NullTransform(ByVal dBm As Double) As Double
        ' Used for dBm, where the input and output units are the same.
        Return dBm
    End Function

    Public Function Transform(ByVal dBm As Double) As Double
        ' Calls whichever converter the last Units assignment selected.
        Return currentTransform_(dBm)
    End Function

End Class
''' <summary>
''' String keys for spectrum settings, each equal to its own identifier. SingleLimitBuilder passes
''' CenterFrequency and DisplayReferenceLevel from here to GetSpectrumSetting, so editing a string
''' changes which setting those lookups ask for.
''' </summary>
Public Class SpectrumSettingIds
    Public Const FrequencyOffset As String = "FrequencyOffset"
    Public Const CpriLineRate As String = "CpriLineRate"
    Public Const CpriCarrierAggregation As String = "CpriCarrierAggregation"
    Public Const CpriBandwidth As String = "CpriBandwidth"
    Public Const CpriAntennaContainer As String = "CpriAntennaContainer"
    Public Const CpriBitWidth As String = "CpriBitWidth"
    Public Const CpriReserveBits As String = "CpriReserveBits"
    Public Const CpriSfpChannel As String = "CpriSfpChannel"
    Public Const RBWZeroSpan As String = "RBWZeroSpan"
    Public Const RBW As String = "RBW"
    Public Const VBWZeroSpan As String = "VBWZeroSpan"
    Public Const VBW As String = "VBW"
    Public Const CaptureBandwidth As String = "CaptureBandwidth"
    Public Const StartFrequency As String = "StartFrequency"
    Public Const StopFrequency As String = "StopFrequency"
    Public Const Span As String = "Span"
    ''' <summary>
    ''' SingleLimitBuilder subtracts this setting from limit frequencies, after scaling them by
    ''' 1000000, when the upper limit control mode is REL.
    ''' </summary>
    Public Const CenterFrequency As String = "CenterFrequency"
    Public Const PreampState As String = "PreampState"
    Public Const RfAtten As String = "RfAtten"
    Public Const VbwAveraging As String = "VbwAveraging"
    Public Const IfSerialAtten As String = "IfSerialAtten"
    Public Const SweepMode As String = "SweepMode"
    Public Const DisplayPointCount As String = "DisplayPointCount"
    Public Const SweepTime As String = "SweepTime"
    Public Const DisplayReferenceLevelOffset As String = "DisplayReferenceLevelOffset"
    ''' <summary>
    ''' SingleLimitBuilder subtracts this setting from limit amplitudes, after adding the reference
    ''' level offset, when that limit's mode is REL.
    ''' </summary>
    Public Const DisplayReferenceLevel As String = "DisplayReferenceLevel"
    Public Const RfAttenuationAuto As String = "RfAttenuationAuto"
    Public Const IFOutputState As String = "IFOutputState"
    Public Const IsolateRFState As String = "IsolateRFState"
    Public Const RBWSpanRatio As String = "RBWSpanRatio"
    Public Const VBWRBWRatio As String = "VBWRBWRatio"
    Public Const RBWAuto As String = "RBWAuto"
    Public Const VBWAuto As String = "VBWAuto"
    Public Const SenseAverageCount As String = "SenseAverageCount"
    Public Const OccupiedBandwidthState As String = "OccupiedBandwidthState"
    Public Const IQDataFormat As String = "IQDataFormat"
    Public Const CaptureIQLength As String = "CaptureIQLength"
    Public Const CaptureIQMode As String = "CaptureIQMode"
    Public Const CaptureIQBandwidth As String = "CaptureIQBandwidth"
    Public Const IQBitsPerSample As String = "IQBitsPerSample"
    Public Const IQSubrange As String = "IQSubrange"
    Public Const IQTimestamps As String = "IQTimestamps"
    Public Const ChannelPowerState As String = "ChannelPowerState"
    Public Const EnableTg As String = "EnableTg"
    Public Const SpaFailCountersState As String = "SpaFailCountersState"
    Public Const EndOfSweepSaveOnEventState As String = "EndOfSweepSaveOnEventState"
    Public Const EndOfSweepSaveOnEventMode As String = "EndOfSweepSaveOnEventMode"
    Public Const LimitSaveOnEventState As String = "LimitSaveOnEventState"
    Public Const LimitSaveOnEventPreTriggerState As String = "LimitSaveOnEventPreTriggerState"
    Public Const LimitSaveOnEventInterval As String = "LimitSaveOnEventInterval"
    Public Const LimitSaveOnEventMode As String = "LimitSaveOnEventMode"
    Public Const TimerSaveOnEventState As String = "TimerSaveOnEventState"
    Public Const TimerSaveOnEventInterval As String = "TimerSaveOnEventInterval"
    Public Const TimerSaveOnEventSize As String = "TimerSaveOnEventSize"
    Public Const MeasurementUnits As String = "MeasurementUnits"
    Public Const EnableNagle As String = "EnableNagle"
    Public Const ImageRejection As String = "ImageRejection"
    Public Const PowerResolutionMode As String = "PowerResolutionMode"
    Public Const PowerAcquisitionMode As String = "PowerAcquisitionMode"
    Public Const AdjacentChannelPowerState As String = "AdjacentChannelPowerState"
    Public Const DisplayView As String = "DisplayView"
    Public Const CaptureTime As String = "CaptureTime"
    Public Const ActualCaptureTime As String = "ActualCaptureTime"
    Public Const TriggerSource As String = "TriggerSource"
    Public Const TriggerDelay As String = "TriggerDelay"
    Public Const TriggerDelayState As String = "TriggerDelayState"
    Public Const TriggerHoldoff As String = "TriggerHoldoff"
    Public Const TriggerHoldoffState As String = "TriggerHoldoffState"
    Public Const TriggerSlope As String = "TriggerSlope"
    Public Const TriggerAutoPeriod As String = "TriggerAutoPeriod"
    Public Const TriggerAutoState As String = "TriggerAutoState"
    Public Const TriggerVideoLevel As String = "TriggerVideoLevel"
    Public Const TriggerVideoHysteresis As String = "TriggerVideoHysteresis"
    Public Const TraceDataFormat As String = "TraceDataFormat"
    Public Const ScalePerDivision As String = "ScalePerDivision"
    Public Const FrequencyStep As String = "FrequencyStep"
    Public Const EirpState As String = "EirpState"
    Public Const SweepType As String = "SweepType"
    Public Const SemState As String = "SemState"
    Public Const TimeDomainState As String = "TimeDomainState"
    Public Const InterFindState As String = "InterFindState"
    Public Const EmfMeasurementState As String = "EmfMeasurementState"
    Public Const AmfmMeasurementState As String = "AmfmMeasurementState"
    Public Const OtaMappingState As String = "OtaMappingState"
    Public Const FieldStrengthState As String = "FieldStrengthState"
    Public Const MarkerThreshold As String = "MarkerThreshold"
    Public Const MarkerThresholdState As String = "MarkerThresholdState"
    Public Const MarkerExcursion As String = "MarkerExcursion"
    Public Const MarkerExcursionState As String = "MarkerExcursionState"
    Public Const FreqCounterResolution As String = "FreqCounterResolution"
    Public Const LimitAlarm As String = "LimitAlarm"
    Public Const InternalTriggerPeriod As String = "InternalTriggerPeriod"
    Public Const SecondaryReferenceLevel As String = "SecondaryReferenceLevel"
    Public Const SecondaryScalePerDivision As String = "SecondaryScalePerDivision"
    Public Const IfFilterAuto As String = "IfFilterAuto"
    Public Const IfFilterSelect As String = "IfFilterSelect"
    Public Const DisplayViewNewRadio As String = "DisplayViewNewRadio"
    Public Const DisplayViewLte As String = "DisplayViewLte"
    Public Const DisplayViewRtsa As String = "DisplayViewRtsa"
    Public Const DisplayViewPulseProfile As String = "DisplayViewPulseProfile"
    Public Const DisplayViewInterferenceAnalyzer As String = "DisplayViewInterferenceAnalyzer"
    Public Const DisplayViewCarrierInterference As String = "DisplayViewCarrierInterference"
    Public Const DisplayViewWcdma As String = "DisplayViewWcdma"
    Public Const GateDelayStart As String = "GateDelayStart"
    Public Const GateDelayLength As String = "GateDelayLength"
    Public Const GateTriggerSource As String = "GateTriggerSource"
    Public Const GateTriggerPeriod As String = "GateTriggerPeriod"
    Public Const GateTriggerSlope As String = "GateTriggerSlope"
    Public Const GateState As String = "GateState"
    Public Const DisplayMeasurement As String = "DisplayMeasurement"
    Public Const TimeDomainDisplayLength As String = "TimeDomainDisplayLength"
    Public Const TimeDomainDisplayStart As String = "TimeDomainDisplayStart"
    Public Const TriangulationMeasurementState As String = "TriangulationMeasurementState"
    Public Const CIMeasurementState As String = "CIMeasurementState"
    Public Const PolarMeasurementState As String = "PolarMeasurementState"
    Public Const TransmissionMeasurementState As String = "TransmissionMeasurementState"
    Public Const TimeOffsetCorrection As String = "TimeOffsetCorrection"
    Public Const FrequencySweepTime As String = "FrequencySweepTime"
    Public Const FrequencySweepTimeAuto As String = "FrequencySweepTimeAuto"
    Public Const BurstPowerState As String = "BurstPowerState"
    Public Const ThdMeasurementState As String = "ThdMeasurementState"
    Public Const ImpedanceMatchingDevice As String = "ImpedanceMatchingDevice"
End Class
