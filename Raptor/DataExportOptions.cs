/*
 * Plain settings bag: each flag turns one CSV section on, all start false, and Delimiter, a comma
 * unless set, separates the fields.
 */
namespace Raptor
{
    /// <summary>Which sections SerializeAsCSV writes, and its delimiter.</summary>
    public class DataExportOptions
    {
        public bool DeviceInformation { get; set; }
        public bool SetupParameters { get; set; }
        public bool DataMarkers { get; set; }
        public bool LimitLines { get; set; }
        public bool MeasurementData { get; set; }
        public bool S11RealImag { get; set; }
        public bool S11MagPhase { get; set; }
        public bool S21RealImag { get; set; }
        public bool S21MagPhase { get; set; }
        public string Delimiter { get; set; } = ",";
    }
}
