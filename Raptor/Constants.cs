namespace Raptor;

public class Constants
{
    /// <summary>
    /// Carriage return, paired with Lf when a CR+LF line ending is needed.
    /// </summary>
    public const string Cr = "\r";

    /// <summary>
    /// Line Feed
    /// </summary>
    public const string Lf = "\n";

    /// <summary>
    /// Conversion factor converting Meters to Feet.
    /// </summary>
    public const double MeterToFeetScale = 3.28084;

    /// <summary>
    /// Maximum Number of Overlays Allowed
    /// </summary>
    public const int MaxOverlays = 5;
}
