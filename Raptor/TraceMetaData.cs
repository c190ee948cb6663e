/*
 * Holds a trace's type, file extension and title, and builds a lowercase wildcard pattern from the
 * extension.
 */
namespace Raptor;

public class TraceMetaData
{
    public string TraceType {get;set;}
    public string TraceExtension { get; set; }

    public string TraceTitle { get; set; }

    public string WildcardPattern { get; set; }
    public TraceMetaData(string traceType, string extension, string title)
    {
        TraceTitle = title;
        TraceExtension = extension;
        TraceType = traceType;
        // The pattern is built only here, so later changes to TraceExtension leave it stale. For
        // example, an extension of "S1P" gives "*.s1p". A null extension throws on ToLower.
        WildcardPattern = "*." + extension.ToLower();
    }
}
