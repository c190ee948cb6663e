using System.Xml.Serialization;

namespace SMCAA
{
    /// <summary>User annotations of a measurement: operator, tower, title, subtitle and overlays.</summary>
    public class Appendix
    {
        public AppendixOperator Operator { get; set; }
        public AppendixTower Tower { get; set; }
        public AppendixTitle Title { get; set; }
        public AppendixSubTitle SubTitle { get; set; }

        [XmlArray("Overlays"), XmlArrayItem("Overlay")]
        public AppendixOverlay[] Overlays { get; set; }
    }

    public class AppendixOperator : RendalorValueElement { }
    public class AppendixTower : RendalorValueElement { }
    public class AppendixTitle : RendalorValueElement { }
    public class AppendixSubTitle : RendalorValueElement { }

    /// <summary>An overlay slot: the overlaid file's name and whether it is shown.</summary>
    public class AppendixOverlay
    {
        [XmlAttribute] public bool shown { get; set; }
        [XmlAttribute] public string value { get; set; }
    }
}
