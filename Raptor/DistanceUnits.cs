/*
 * Enumerates distance units, with Meter as zero and therefore the default value.
 */
namespace Raptor;

public enum DistanceUnits
{
    Meter,
    Feet,
}
