/*
 * XML serialization classes for the Application branch of a measurement file: Application, its
 * Modes holding one Mode, and under that Mode the settings, calibration setups, ports and traces,
 * each trace with scales, marker sets, limits and point data. Property names give the element and
 * attribute names. XmlArray properties sit inside a wrapper element, while XmlElement arrays
 * repeat directly under the parent. An element or text attribute absent from the file leaves its
 * property null, which is why LimitLineControl and MarkerSettings null-check every array.
 */
using System.Xml.Serialization;

namespace SMCAA
{
    public class RendalorApplication
    {
        [XmlAttribute] public string id { get; set; }
        [XmlAttribute] public string name { get; set; }

        [XmlArray("Settings"), XmlArrayItem("Setting")]
        public RendalorApplicationModesModeSetting[] Settings { get; set; }

        public RendalorApplicationModes Modes { get; set; }
    }

    public class RendalorApplicationModes
    {
        /// <summary>
        /// Only one Mode per Modes element is modelled.
        /// </summary>
        public RendalorApplicationModesMode Mode { get; set; }
    }

    public class RendalorApplicationModesMode
    {
        [XmlAttribute] public string name { get; set; }

        [XmlArray("Settings"), XmlArrayItem("Setting")]
        public RendalorApplicationModesModeSetting[] Settings { get; set; }

        [XmlArray("RFCalibration"), XmlArrayItem("DUTSetup")]
        public RendalorApplicationModesModeDUTSetup[] RFCalibration { get; set; }

        [XmlArray("Ports"), XmlArrayItem("Port")]
        public RendalorApplicationModesModePort[] Ports { get; set; }

        [XmlArray("Traces"), XmlArrayItem("Trace")]
        public RendalorApplicationModesModeTrace[] Traces { get; set; }
    }

    public class RendalorApplicationModesModeSetting
    {
        [XmlAttribute] public string id { get; set; }
        [XmlAttribute] public string value { get; set; }
    }

    public class RendalorApplicationModesModeDUTSetup
    {
        [XmlAttribute] public string port { get; set; }
        [XmlAttribute] public string calKitId { get; set; }
    }

    public class RendalorApplicationModesModePort
    {
        [XmlAttribute] public string name { get; set; }

        [XmlArray("Settings"), XmlArrayItem("Setting")]
        public RendalorApplicationModesModePortSetting[] Settings { get; set; }
    }

    public class RendalorApplicationModesModePortSetting
    {
        [XmlAttribute] public string id { get; set; }
        [XmlAttribute] public string value { get; set; }
    }

    /// <summary>
    /// One trace: its settings, scales per graph code, marker sets per domain, limits and the
    /// base64 float32 x,y point data.
    /// </summary>
    public class RendalorApplicationModesModeTrace
    {
        [XmlAttribute] public string name { get; set; }

        [XmlArray("Settings"), XmlArrayItem("Setting")]
        public RendalorApplicationModesModeTraceSetting[] Settings { get; set; }

        [XmlArray("Scales"), XmlArrayItem("Scale")]
        public RendalorApplicationModesModeTraceScale[] Scales { get; set; }

        /// <summary>
        /// No wrapper: each Markers element sits directly in Trace with its own Domain and holds
        /// its Marker elements directly as well.
        /// </summary>
        [XmlElement("Markers")]
        public RendalorApplicationModesModeTraceMarkers[] Markers { get; set; }

        public RendalorApplicationModesModeTraceLimits Limits { get; set; }

        public RendalorApplicationModesModeTraceTraceData TraceData { get; set; }
    }

    public class RendalorApplicationModesModeTraceSetting
    {
        [XmlAttribute] public string id { get; set; }
        [XmlAttribute] public string value { get; set; }
    }

    public class RendalorApplicationModesModeTraceTraceData
    {
        /// <summary>
        /// The point data is the element's text content, not an attribute.
        /// </summary>
        [XmlText] public string Value { get; set; }
    }

    /// <summary>Display scale of one graph code (graph is e.g. "RLOS").</summary>
    public class RendalorApplicationModesModeTraceScale
    {
        [XmlAttribute] public string graph { get; set; }
        /// <summary>
        /// Top and Bottom are value types, so a file without them reads as 0, and saving always
        /// writes them.
        /// </summary>
        [XmlAttribute] public double Top { get; set; }
        [XmlAttribute] public double Bottom { get; set; }
        [XmlAttribute] public string SmithChartScale { get; set; }
    }

    public class RendalorApplicationModesModeTraceMarkers
    {
        /// <summary>"FREQ" or "DIST".</summary>
        [XmlAttribute] public string Domain { get; set; }

        [XmlElement("Marker")]
        public RendalorApplicationModesModeTraceMarkersMarker[] Marker { get; set; }
    }

    public class RendalorApplicationModesModeTraceMarkersMarker
    {
        [XmlAttribute] public string name { get; set; }
        /// <summary>
        /// A missing Initialized attribute reads as false.
        /// </summary>
        [XmlAttribute] public bool Initialized { get; set; }

        [XmlArray("Settings"), XmlArrayItem("Setting")]
        public RendalorApplicationModesModeTraceMarkersMarkerSetting[] Settings { get; set; }
    }

    public class RendalorApplicationModesModeTraceMarkersMarkerSetting
    {
        [XmlAttribute] public string id { get; set; }
        [XmlAttribute] public string value { get; set; }
    }

    /// <summary>Limits of a trace, as ZalreRo's RaptorCAA twins name them.</summary>
    public class RendalorApplicationModesModeTraceLimits
    {
        /// <summary>
        /// Limit elements repeat directly inside Limits with no wrapper, each tagged by its graph
        /// attribute.
        /// </summary>
        [XmlElement("Limit")]
        public RendalorApplicationModesModeTraceLimitsLimit[] Limit { get; set; }
        [XmlAttribute] public string domain { get; set; }
    }

    public class RendalorApplicationModesModeTraceLimitsLimit
    {
        [XmlElement("LimitLineControl")]
        public RendalorApplicationModesModeTraceLimitsLimitLimitLineControl[] LimitLineControl { get; set; }
        [XmlAttribute] public string graph { get; set; }
    }

    /// <summary>One limit (type UPPER or LOWER); activeLineMode names which Lines set is in use.</summary>
    public class RendalorApplicationModesModeTraceLimitsLimitLimitLineControl
    {
        [XmlElement("Lines")]
        public RendalorApplicationModesModeTraceLimitsLimitLimitLineControlLines[] Lines { get; set; }
        /// <summary>
        /// LimitLineControl writes ON or OFF here but also reads 1 as on.
        /// </summary>
        [XmlAttribute] public string state { get; set; }
        [XmlAttribute] public string activeLineMode { get; set; }
        [XmlAttribute] public string type { get; set; }
        /// <summary>
        /// criteria, alarm, checking and message are kept as text, so a load and save carries them
        /// over; LimitLineControl does not read them.
        /// </summary>
        [XmlAttribute] public string criteria { get; set; }
        [XmlAttribute] public string alarm { get; set; }
        [XmlAttribute] public string checking { get; set; }
        [XmlAttribute] public string message { get; set; }
    }

    public class RendalorApplicationModesModeTraceLimitsLimitLimitLineControlLines
    {
        [XmlElement("Line")]
        public RendalorApplicationModesModeTraceLimitsLimitLimitLineControlLinesLine[] Line { get; set; }
        [XmlAttribute] public string mode { get; set; }
        /// <summary>
        /// WritePoints sets count to the length of the Line array; ReadPoints ignores count and
        /// uses the array.
        /// </summary>
        [XmlAttribute] public int count { get; set; }
    }

    /// <summary>One limit segment. A single-mode line leaves startX/stopX out (not Specified).</summary>
    public class RendalorApplicationModesModeTraceLimitsLimitLimitLineControlLinesLine
    {
        /// <summary>
        /// A byte attribute, so ids run from 0 to 255.
        /// </summary>
        [XmlAttribute] public byte id { get; set; }
        [XmlAttribute] public double startX { get; set; }
        /// <summary>
        /// The Specified flags follow the XmlSerializer pattern: they are set true on load when the
        /// x attribute is present, and they decide whether it is written on save.
        /// </summary>
        [XmlIgnore] public bool startXSpecified { get; set; }
        [XmlAttribute] public double startY { get; set; }
        [XmlAttribute] public double stopX { get; set; }
        [XmlIgnore] public bool stopXSpecified { get; set; }
        [XmlAttribute] public double stopY { get; set; }
    }
}
