/*
 * Enumerates graph types, with Unknown first at zero, so a default value reads as Unknown. The
 * values are implicit, so inserting a member shifts the numbers of every member after it.
 */
namespace Raptor
{
    public enum GraphType
    {
        Unknown,
        LogMag,
        SWR,
        Phase,
        Smith,
        InverseSmith,
        GroupDelay,
        LogPolar,
        Real,
        Imaginary,
        RealImp,
        ImaginaryImp,
        LogMag2,
        LinearPolar,
        UnwrappedPhase,
        LinearMag,
        ZMagnitude,
        ReturnLoss,
        DTFReturnLoss,
        CableLoss,
        DistSWR
    };
}
