/*
 * XML serialization classes for the root of a measurement file and its Header and System branches.
 * Rendalor ties the top-level sections together. Many header entries share RendalorValueElement,
 * so each becomes an element named after its property with one value attribute, while the
 * timestamps and the GPS group add their own fields. The root is matched in the empty namespace,
 * so a document whose Rendalor element carries a namespace does not deserialize as this type.
 */
using System.Xml.Serialization;

namespace SMCAA
{
    /// <summary>
    /// Root of a cable/antenna measurement file: &lt;Rendalor&gt; with no namespace. Element and
    /// attribute names are those RaptorDataAdapter reads and writes.
    /// </summary>
    [XmlRoot("Rendalor", Namespace = "", IsNullable = false)]
    public class Rendalor
    {
        /// <summary>
        /// Any section may be absent from the file, which leaves its property null.
        /// </summary>
        public RendalorHeader Header { get; set; }
        public RendalorSystem System { get; set; }
        public RendalorApplication Application { get; set; }
        /// <summary>Left out of the output when null, so a file without a checksum stays without one.</summary>
        public RendalorChecksum Checksum { get; set; }
        public Appendix Appendix { get; set; }
    }

    public class RendalorChecksum
    {
        /// <summary>
        /// The checksum is kept as text in the element's value attribute.
        /// </summary>
        [XmlAttribute] public string value { get; set; }
    }

    /// <summary>Base of the header elements that carry a single value attribute.</summary>
    public class RendalorValueElement
    {
        /// <summary>
        /// Subclasses add nothing, or only an extra attribute such as Altitude's unit; separate
        /// types give each header element its own class while sharing one shape.
        /// </summary>
        [XmlAttribute] public string value { get; set; }
    }

    public class RendalorHeader
    {
        public RendalorHeaderModel Model { get; set; }
        public RendalorHeaderOptionsInstalled OptionsInstalled { get; set; }
        public RendalorHeaderExternalSerialNumber ExternalSerialNumber { get; set; }
        public RendalorHeaderFileFormatVersion FileFormatVersion { get; set; }
        public RendalorHeaderFileType FileType { get; set; }
        public RendalorHeaderDescription Description { get; set; }
        public RendalorHeaderPackageInfo PackageInfo { get; set; }
        public RendalorHeaderTimeStamp TimeStamp { get; set; }
        public RendalorHeaderGPS GPS { get; set; }
    }

    public class RendalorHeaderModel : RendalorValueElement { }
    public class RendalorHeaderOptionsInstalled : RendalorValueElement { }
    public class RendalorHeaderExternalSerialNumber : RendalorValueElement { }
    public class RendalorHeaderFileFormatVersion : RendalorValueElement { }
    public class RendalorHeaderFileType : RendalorValueElement { }
    public class RendalorHeaderDescription : RendalorValueElement { }
    public class RendalorHeaderPackageInfo : RendalorValueElement { }

    public class RendalorHeaderTimeStamp
    {
        /// <summary>
        /// Integer attributes: a non-numeric value makes deserialization throw, and a missing one
        /// reads as 0.
        /// </summary>
        [XmlAttribute] public int day { get; set; }
        [XmlAttribute] public int month { get; set; }
        [XmlAttribute] public int year { get; set; }
        [XmlAttribute] public int hour { get; set; }
        [XmlAttribute] public int minute { get; set; }
        [XmlAttribute] public int second { get; set; }
        /// <summary>
        /// The timezone is free text and is not parsed.
        /// </summary>
        [XmlAttribute] public string timezone { get; set; }
    }

    public class RendalorHeaderGPS
    {
        /// <summary>
        /// GoodFix and the coordinates are text values, so their format is not checked on load.
        /// </summary>
        public RendalorHeaderGPSGoodFix GoodFix { get; set; }
        public RendalorHeaderGPSLatitude Latitude { get; set; }
        public RendalorHeaderGPSLongitude Longitude { get; set; }
        public RendalorHeaderGPSAltitude Altitude { get; set; }
        public RendalorHeaderGPSTimeStamp TimeStamp { get; set; }
        public RendalorHeaderGPSSatelliteCount SatelliteCount { get; set; }
    }

    public class RendalorHeaderGPSGoodFix : RendalorValueElement { }
    public class RendalorHeaderGPSLatitude : RendalorValueElement { }
    public class RendalorHeaderGPSLongitude : RendalorValueElement { }
    public class RendalorHeaderGPSSatelliteCount : RendalorValueElement { }

    public class RendalorHeaderGPSAltitude : RendalorValueElement
    {
        /// <summary>
        /// The unit sits next to the value attribute on the same element.
        /// </summary>
        [XmlAttribute] public string unit { get; set; }
    }

    /// <summary>Kept as text: the CSV export converts each part and writes "N/A" when they do not form a date.</summary>
    public class RendalorHeaderGPSTimeStamp
    {
        [XmlAttribute] public string day { get; set; }
        [XmlAttribute] public string month { get; set; }
        [XmlAttribute] public string year { get; set; }
        [XmlAttribute] public string hour { get; set; }
        [XmlAttribute] public string minute { get; set; }
        [XmlAttribute] public string second { get; set; }
        [XmlAttribute] public string timezone { get; set; }
    }

    public class RendalorSystem
    {
        /// <summary>
        /// Settings sit under a wrapper element, with the same id/value shape as the other setting
        /// lists.
        /// </summary>
        [XmlArray("Settings"), XmlArrayItem("Setting")]
        public RendalorSystemSetting[] Settings { get; set; }
    }

    public class RendalorSystemSetting
    {
        [XmlAttribute] public string id { get; set; }
        [XmlAttribute] public string value { get; set; }
    }
}
