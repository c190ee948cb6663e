/*
 * Enumerates trace domains, with Frequency as zero and therefore the default value.
 */
namespace Raptor;

public enum TraceDomain
{
    Frequency,
    Distance,
}
