''' <summary>
''' Measurement a spectrum file carries, as the data models read it from its settings. SEM is
''' MeasMode.SEM_MASK, the value the view draws the SEM mask for. It keeps clear of 10, 11, 14 and
''' 15, the key=value files' measurement numbers the view checks by number (10: tracking generator).
''' </summary>
Public Enum MeasurementMode
    Spectrum = 0
    ChannelPower = 1
    OBW = 2
    ACPR = 3
    CI = 4
    InterFind = 5
    AMFM = 6
    EMF = 7
    THD = 8
    SEM = 9
End Enum

Public Enum InstrumentModelClass
    MS2710XA = 0
    MS276XA
    MS20X0A
End Enum

''' <summary>
''' Amplitude unit codes as the view uses them (ApplyAmplitudeUnitsChange).
''' </summary>
Public Enum AmplitudeUnits
    dBm = 0
    dBV = 1
    dBmV = 2
    dBuV = 3
    V = 4
    W = 5
    dBW = 6
    A = 7
    dBA = 8
End Enum

''' <summary>
''' Noise units follow the amplitude unit codes.
''' </summary>
Public Enum NoiseUnits
    dBs_per_Hz = 9
    Linear_V_per_rtHz = 10
    Linear_A_per_rtHz = 11
End Enum

''' <summary>
''' Limit entry: the upper limit is entry 0, the lower entry 1.
''' </summary>
Public Enum LimitType
    Upper = 0
    Lower = 1
End Enum

''' <summary>
''' Trace bit masks, &amp;H1 for trace 1 up to &amp;H20 for trace 6.
''' </summary>
Public Enum TraceState
    OFF = 0
    Trace1 = &H1
    Trace2 = &H2
    Trace3 = &H4
    Trace4 = &H8
    Trace5 = &H10
    Trace6 = &H20
End Enum

Public Enum AvailableTraces
    Trace1 = &H1
    Trace2 = &H2
    Trace3 = &H4
    Trace4 = &H8
    Trace5 = &H10
    Trace6 = &H20
End Enum

Public Enum TraceBits
    Bit0 = &H1
    Bit1 = &H2
    Bit2 = &H4
    Bit3 = &H8
    Bit4 = &H10
    Bit5 = &H20
End Enum

''' <summary>
''' Marker state bits as SaveFile tests them: &amp;H1 active, &amp;H20 delta, &amp;H8000 fixed,
''' 65536 position.
''' </summary>
Public Enum MarkerState
    TextEnable = &H1
    MarkerEnabled = &H1
    DeltaReference = &H20
    FixedReference = &H8000
    Fixed = &H8000
    PeakMarker = &H10000
End Enum

Public Enum MarkerStates
    Enable = &H1
    DeltaRef = &H20
    Reference = &H10000
End Enum

Public Enum MarkerFlags
    Enabled = &H1
End Enum

''' <summary>
''' Marker state bit that asks for milli-hertz frequency text.
''' </summary>
Public Enum StateMaskItem
    Freq_mHz = &H100000
End Enum

Public Enum NewFrequencyPrecision
    Hz = 0
    milliHz = 1
End Enum

Public Enum MeasMode
    SEM_MASK = 9
End Enum
