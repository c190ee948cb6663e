/*
 * Immutable holder of a dual graph's two halves: the application, each graph's serialized XML and
 * the shared trace metadata, all set by the constructor without checks, so null values pass
 * through.
 */
namespace Raptor
{
    /// <summary>A dual graph measurement split in two single-trace files (XML text).</summary>
    public class DualGraphSnapshot
    {
        public ApplicationID Application { get; }
        public string GraphOneXml { get; }
        public string GraphTwoXml { get; }
        public TraceMetaData TraceInfo { get; }

        public DualGraphSnapshot(ApplicationID application, string graphOneXml, string graphTwoXml, TraceMetaData traceInfo)
        {
            Application = application;
            GraphOneXml = graphOneXml;
            GraphTwoXml = graphTwoXml;
            TraceInfo = traceInfo;
        }
    }
}
