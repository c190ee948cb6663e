/*
 * Holds short text codes for graph types as string constants. Most codes are four characters long,
 * but SWR and ISM have three. The ML_2 value contains a slash, which a C# identifier cannot, and
 * that is why its name differs from its value.
 */
namespace Raptor;

public class GraphTypesInternal
{
    public const string MLOG = "MLOG";
    public const string SWR = "SWR";
    public const string PHAS = "PHAS";
    public const string SMIT = "SMIT";
    public const string ISM = "ISM";
    public const string GDEL = "GDEL";
    public const string PLOG = "PLOG";
    public const string REAL = "REAL";
    public const string IMAG = "IMAG";
    public const string RIMP = "RIMP";
    public const string IIMP = "IIMP";
    public const string ML_2 = "ML/2";
    public const string PLIN = "PLIN";
    public const string UWPH = "UWPH";
    public const string MLIN = "MLIN";
    public const string ZMAG = "ZMAG";
    public const string DTFS = "DTFS";
    public const string DTFR = "DTFR";
    public const string CLOS = "CLOS";
    public const string RLOS = "RLOS";
}
