/*
 * Defines string constants whose values are each the exact text of the constant's own name, named
 * as identifiers for mode-level settings such as sweep, distance, calibration, trigger and
 * windowing. The class holds no state and no logic. Callers use these constants instead of typing
 * the strings. Because they are const, the values are copied into any code compiled against them,
 * so a changed value reaches a caller only after that caller is rebuilt.
 */
namespace Raptor;

/// <summary>
/// The class is not static, so it can be instantiated, but an instance carries nothing. Refer to
/// the constants through the type name.
/// </summary>
public class AppModeSettingIds
{
    /// <summary>
    /// A constant's name and its value are independent. Renaming a constant does not change its
    /// string, and editing a string does not rename the constant. Edit both together wherever they
    /// must stay equal.
    /// </summary>
    public const string DisplayPointCount = "DisplayPointCount";
    public const string SweepResolution = "SweepResolution";
    public const string StartFrequency = "StartFrequency";
    public const string StopFrequency = "StopFrequency";
    public const string Span = "Span";
    public const string CenterFrequency = "CenterFrequency";
    public const string SweepType = "SweepType";
    public const string SweepState = "SweepState";
    public const string InterpolationState = "InterpolationState";
    public const string CorrectionState = "CorrectionState";
    public const string TotalTraceCount = "TotalTraceCount";
    public const string ActiveTrace = "ActiveTrace";
    public const string SweepMode = "SweepMode";
    /// <summary>
    /// Inside this class, the simple name DistanceUnits resolves to this string constant, not to
    /// the Raptor.DistanceUnits enum. Any code added here must write the enum as
    /// Raptor.DistanceUnits.
    /// </summary>
    public const string DistanceUnits = "DistanceUnits";
    public const string PropVelocity = "PropVelocity";
    public const string StartDistance = "StartDistance";
    public const string StopDistance = "StopDistance";
    public const string LineType = "LineType";
    public const string Windowing = "Windowing";
    /// <summary>
    /// TDWindowing is a separate key from Windowing and has its own string. TdKaiserBesselBeta and
    /// TdDolphChebyshevGamma are likewise separate from their counterparts without the Td prefix,
    /// so one never stands in for the other.
    /// </summary>
    public const string TDWindowing = "TDWindowing";
    public const string CableLoss = "CableLoss";
    public const string CutoffFreq = "CutoffFreq";
    public const string WaveguideLoss = "WaveguideLoss";
    public const string DistanceMax = "DistanceMax";
    public const string DistanceResolution = "DistanceResolution";
    public const string TriggerSource = "TriggerSource";
    public const string AveragingFactor = "AveragingFactor";
    public const string SweepCountForAveraging = "SweepCountForAveraging";
    public const string AveragingState = "AveragingState";
    public const string CalibrationType = "CalibrationType";
    public const string CalibrationMethod = "CalibrationMethod";
    public const string CalibrationLineType = "CalibrationLineType";
    public const string ReflDevice = "ReflDevice";
    public const string ActiveCalibrationType = "ActiveCalibrationType";
    public const string StartTime = "StartTime";
    public const string StopTime = "StopTime";
    public const string TimeDomainProcessingAutoState = "TimeDomainProcessingAutoState";
    public const string TimeMax = "TimeMax";
    public const string TimeResolution = "TimeResolution";
    public const string CableName = "CableName";
    public const string WaveguideName = "WaveguideName";
    public const string UserCableName = "UserCableName";
    public const string ActiveCableListType = "ActiveCableListType";
    public const string IFBW = "IFBW";
    public const string FlexCalState = "FlexCalState";
    public const string GateCoupledState = "GateCoupledState";
    public const string SnpFormatType = "SnpFormatType";
    public const string SnpFrequencyUnit = "SnpFrequencyUnit";
    public const string RfOnInHoldState = "RfOnInHoldState";
    public const string TraceDisplayLayout = "TraceDisplayLayout";
    public const string MarkerTableState = "MarkerTableState";
    public const string ThruDeviceSelection = "ThruDeviceSelection";
    public const string ThruLineLength = "ThruLineLength";
    public const string ThruLineDelay = "ThruLineDelay";
    public const string RfImmunity = "RfImmunity";
    public const string UsbSiteMasterInfo = "UsbSiteMasterInfo";
    public const string UsbPowerSensorInfo = "UsbPowerSensorInfo";
    public const string InstaCalInfo = "InstaCalInfo";
    public const string ReferenceImpedance = "ReferenceImpedance";
    public const string CoaxialDielectricConstantOther = "CoaxialDielectricConstantOther";
    /// <summary>
    /// CoaxialDielectricConstantOther and CoaxialDielectricConstant are distinct keys with distinct
    /// strings, as is WaveguideDielectricConstant.
    /// </summary>
    public const string CoaxialDielectricConstant = "CoaxialDielectricConstant";
    public const string WaveguideDielectricConstant = "WaveguideDielectricConstant";
    public const string PowerCoupledState = "PowerCoupledState";
    public const string PortSelection = "PortSelection";
    public const string RefPlaneExtensionState = "RefPlaneExtensionState";
    public const string ReceiverPortSelection = "ReceiverPortSelection";
    public const string KaiserBesselBeta = "KaiserBesselBeta";
    public const string TdKaiserBesselBeta = "TdKaiserBesselBeta";
    public const string DolphChebyshevGamma = "DolphChebyshevGamma";
    public const string TdDolphChebyshevGamma = "TdDolphChebyshevGamma";
    public const string TriggerDelay = "TriggerDelay";
    public const string TriggerSlope = "TriggerSlope";
    public const string LrxOpenLikeOffset = "LrxOpenLikeOffset";
    public const string LrxShortLikeOffset = "LrxShortLikeOffset";
    public const string LrxWaveguideCuttoffFrequency = "LrxWaveguideCuttoffFrequency";
    public const string SweepRate = "SweepRate";
    public const string SweepDynamicRange = "SweepDynamicRange";
    public const string FactoryCalibrationHeaderInfo = "FactoryCalibrationHeaderInfo";
}
