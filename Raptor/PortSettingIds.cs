namespace Raptor;

/// <summary>
/// Settings keyed per port; each value equals its field name.
/// </summary>
public class PortSettingIds
{
    public const string PortConnectorType = "PortConnectorType";
    public const string PortCalKit = "PortCalKit";
    public const string PortSourcePowerLevel = "PortSourcePowerLevel";
    public const string RefExtensionDistance = "RefExtensionDistance";
    public const string RefExtensionTime = "RefExtensionTime";
    public const string RefExtensionLoss = "RefExtensionLoss";
    public const string TargetPowerLevel = "TargetPowerLevel";
    public const string PowerCalState = "PowerCalState";

    /// <summary>
    /// The Phase Offset of the Reference Extension
    /// unit: degrees
    /// </summary>
    public const string RefExtensionPhaseOffset = "RefExtensionPhaseOffset";
    /// <summary>
    /// The Slope associated with the Reference Extension
    /// unit: femtoseconds
    /// </summary>
    public const string RefExtensionSlopeOffset = "RefExtensionSlopeOffset";
    /// <summary>
    /// Receiver Target Power Level
    /// </summary>
    public const string ReceiverTargetPowerLevel = "ReceiverTargetPowerLevel";
    /// <summary>
    /// Receiver Calibration State
    /// </summary>
    public const string ReceiverCalState = "ReceiverCalState";
    /// <summary>
    /// Port Source Power Range
    /// </summary>
    public const string PortSourcePowerRange = "PortSourcePowerRange";
    /// <summary>
    /// Port Cal Kit Reference Impedance
    /// unit: Ohms
    /// </summary>
    public const string PortCalKitRefImpedance = "PortCalKitRefImpedance";
}
