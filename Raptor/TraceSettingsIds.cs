namespace Raptor;

/// <summary>
/// Settings keyed per trace; each value equals its field name, which makes the string the persisted
/// contract.
/// </summary>
public class TraceSettingsIds
{
    /// <summary>
    /// Trace Response Type
    /// </summary>
    public const string ResponseType = "ResponseType";
    /// <summary>
    /// Measurement Trace Domain Type
    /// </summary>
    public const string TraceDomain = "TraceDomain";
    /// <summary>
    /// Numerator Selection
    /// </summary>
    public const string UserDefinedNumerator = "UserDefinedNumerator";
    /// <summary>
    /// Denominator Selection
    /// </summary>
    public const string UserDefinedDenominator = "UserDefinedDenominator";
    /// <summary>
    /// Driving Term Port Selection
    /// </summary>
    public const string UserDefinedDrivingPort = "UserDefinedDrivingPort";
    /// <summary>
    /// Trace Amplitude Unit
    /// </summary>
    public const string TraceAmplitudeUnit = "TraceAmplitudeUnit";
    /// <summary>
    /// Measurement Type
    /// </summary>
    public const string MeasurementType = "MeasurementType";
    /// <summary>
    /// Measurement Graph Type
    /// </summary>
    public const string GraphType = "GraphType";
    /// <summary>
    /// Display Type (Data,Memory,Both)
    /// </summary>
    public const string TraceDisplayType = "TraceDisplayType";
    /// <summary>
    /// Measurement Math Function
    /// </summary>
    public const string TraceMathFunction = "TraceMathFunction";
    /// <summary>
    /// Smoothing Aperture
    /// </summary>
    public const string SmoothingAperature = "SmoothingAperature";
    /// <summary>
    /// Group Delay Aperture
    /// </summary>
    public const string GroupDelayAperature = "GroupDelayAperature";

    /// <summary>
    /// Filter By Response Type <see cref="FilterBy"/>
    /// </summary>
    public const string LowPassResponseType = "LowPassResponseType";
    /// <summary>
    /// Band Pass Response Type <see cref="FilterBy"/>
    /// </summary>
    public const string BandPassResponseType = "BandPassResponseType";

    /// <summary>
    /// Gate Trace Domain - Start Distance
    /// </summary>
    public const string GateStartDistance = "GateStartDistance";
    /// <summary>
    /// Gate Trace Domain - Stop Distance
    /// </summary>
    public const string GateStopDistance = "GateStopDistance";
    /// <summary>
    /// Gate Trace Domain - Center Distance
    /// </summary>
    public const string GateCenterDistance = "GateCenterDistance";
    /// <summary>
    /// Gate Trace Domain - Span Distance
    /// </summary>
    public const string GateSpanDistance = "GateSpanDistance";
    /// <summary>
    /// Gate Trace Domain - Start Time
    /// </summary>
    public const string GateStartTime = "GateStartTime";
    /// <summary>
    /// Gate Trace Domain - Stop Time
    /// </summary>
    public const string GateStopTime = "GateStopTime";
    /// <summary>
    /// Gate Trace Domain - Center Time
    /// </summary>
    public const string GateCenterTime = "GateCenterTime";
    /// <summary>
    /// Gate Trace Domain - Span Time
    /// </summary>
    public const string GateSpanTime = "GateSpanTime";
    /// <summary>
    /// Gate Shape Used For Gate Trace Domain
    /// </summary>
    public const string GateShape = "GateShape";
    /// <summary>
    /// Indicates if Gating is ON/OFF
    /// </summary>
    public const string GateState = "GateState";
    /// <summary>
    /// Indicates if Gate Notch is ON/OFF
    /// </summary>
    public const string GateNotchState = "GateNotchState";
    /// <summary>
    /// Total Number Of Markers
    /// </summary>
    public const string TotalMarkerCount = "TotalMarkerCount";
    /// <summary>
    /// Indicates if LimitMode is enabled
    /// </summary>
    public const string LimitMode = "LimitMode";
    /// <summary>
    /// Active Limit Type (Upper/Lower)
    /// </summary>
    public const string ActiveLimitType = "ActiveLimitType";
    /// <summary>
    /// Upper Limit State
    /// </summary>
    public const string UpperLimitState = "UpperLimitState";
    /// <summary>
    /// Upper Limit Value
    /// </summary>
    public const string UpperLimitValue = "UpperLimitValue";
    /// <summary>
    /// Lower Limit State
    /// </summary>
    public const string LowerLimitState = "LowerLimitState";
    /// <summary>
    /// Lower Limit Value
    /// </summary>
    public const string LowerLimitValue = "LowerLimitValue";
    /// <summary>
    /// Limit Alarm State
    /// </summary>
    public const string LimitAlarmState = "LimitAlarmState";
    /// <summary>
    /// Limit Message State
    /// </summary>
    public const string LimitMessageState = "LimitMessageState";
    /// <summary>
    /// Scale Per Division
    /// </summary>
    public const string ScalePerDivision = "ScalePerDivision";
    /// <summary>
    /// Reference Line
    /// </summary>
    public const string ReferenceLine = "ReferenceLine";
    /// <summary>
    /// Reference Level
    /// </summary>
    public const string ReferenceLevel = "ReferenceLevel";
    /// <summary>
    /// Graph Display Top
    /// </summary>
    public const string GraphTop = "GraphTop";
    /// <summary>
    /// Graph Display Bottom
    /// </summary>
    public const string GraphBottom = "GraphBottom";
    /// <summary>
    /// Smith Chart Zoom
    /// </summary>
    public const string SmithChartZoom = "SmithChartZoom";
    /// <summary>
    /// Gets indicates which Marker Is Active
    /// </summary>
    public const string ActiveMarker = "ActiveMarker";
    /// <summary>
    /// Marker Excursion Value
    /// </summary>
    public const string MarkerExcursion = "MarkerExcursion";
    /// <summary>
    /// Marker Excursion State
    /// </summary>
    public const string MarkerExcursionState = "MarkerExcursionState";
    /// <summary>
    /// Marker Threshold Value
    /// </summary>
    public const string MarkerThreshold = "MarkerThreshold";
    /// <summary>
    /// Marker Threshold State
    /// </summary>
    public const string MarkerThresholdState = "MarkerThresholdState";
    /// <summary>
    /// Tracks last Marker Searched
    /// </summary>
    public const string LastMarkerSearch = "LastMarkerSearch";
    /// <summary>
    /// Segment Limit Type
    /// </summary>
    public const string SegLimitType = "SegLimitType";
    /// <summary>
    /// Segment Limit Start X
    /// </summary>
    public const string SegLimitStartX = "SegLimitStartX";
    /// <summary>
    /// Segment Limit Start Y
    /// </summary>
    public const string SegLimitStartY = "SegLimitStartY";
    /// <summary>
    /// Segment Limit Stop X
    /// </summary>
    public const string SegLimitStopX = "SegLimitStopX";
    /// <summary>
    /// Segment Limit Stop Y
    /// </summary>
    public const string SegLimitStopY = "SegLimitStopY";
    /// <summary>
    /// Gets Selected Limit Segment
    /// </summary>
    public const string SelectedLimitSegment = "SelectedLimitSegment";
    /// <summary>
    /// Store the state of Limit Check
    /// </summary>
    public const string LimitCheckFail = "LimitCheckFail";
    /// <summary>
    /// Store CableLoss Average
    /// </summary>
    public const string CableLossAverage = "CableLossAverage";
}
