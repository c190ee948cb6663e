/*
 * Deserialises a measurement XML document into a Rendalor object tree and indexes parts of it
 * (application-mode settings, per-trace settings and scales, port settings, trace nodes) into
 * dictionaries. Those dictionaries hold references to the same setting objects as the tree, so the
 * typed getters and setters read from and write to the tree itself. CreateFromFile first checks
 * that the measurement is supported and that its checksum validates, then runs the read steps in a
 * fixed order. GetXml and SaveAs serialise the possibly modified tree back to XML, optionally with
 * a recomputed checksum. SplitDualGraph, GetTraceCount and IsSupportedMeasurement build throwaway
 * adapters that run only the read steps they need, and SerializeAsCSV writes the same tree out as
 * delimited text.
 */
using SMCAA;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Globalization;
using System.IO;
using System.Text;
using System.Xml.Serialization;
using System.Xml;
using System.Text.RegularExpressions;

using GraphTypeMap = System.Collections.Generic.Dictionary<string, Raptor.GraphType>;
using Raptor;

namespace Raptor
{
    /// <summary>
    /// A data adapter class that merges Site Master data from an XML file and presents
    /// it in a frequently used format in the application
    /// </summary>
    public class RaptorDataAdapter
    {
        #region Constants

        /// <summary>
        /// Sizes traceScales, traceSettings and tracePoints, which are filled by trace position; a
        /// file with more than six traces makes ReadTraceSettingsAndScales or ReadTracePoints throw
        /// IndexOutOfRangeException at the seventh trace.
        /// </summary>
        private const int MAXTRACES = 6;
        /// <summary>
        /// Sizes portSettings, which ReadPortSettings fills by port position, so a third port
        /// throws IndexOutOfRangeException.
        /// </summary>
        private const int MAXPORTS = 2;

        /// <summary>
        /// These strings are matched against each Markers set's Domain and each trace's TraceDomain
        /// setting, and they are also the keys of traceDomainMapping.
        /// </summary>
        private const string RaptorTraceDomainDistance = "DIST";
        private const string RaptorTraceDomainFrequency = "FREQ";

        #endregion  // Constants

        #region Private Fields

        /// <summary>
        /// Root of the deserialised file. Every dictionary below refers to objects inside it, so
        /// setters change this tree, and later GetXml calls serialise those changes. CreateXmlModel
        /// must assign it before any Read step runs.
        /// </summary>
        private Rendalor dataRoot;
        /// <summary>
        /// Both maps are keyed by setting id and store the deserialised setting nodes as object;
        /// readers cast them back. Duplicate ids in the file leave the last node in the map.
        /// </summary>
        private Dictionary<string, object> systemSettings = new Dictionary<string, object>();
        private Dictionary<string, object> appModeSettings = new Dictionary<string, object>();

        /// <summary>
        /// One slot per trace position. Each scale map is keyed by the scale's graph string and
        /// each settings map by setting id. Slots past the file's trace count stay null.
        /// </summary>
        private Dictionary<string, object>[] traceScales = new Dictionary<string, object>[MAXTRACES];
        private Dictionary<string, object>[] traceSettings = new Dictionary<string, object>[MAXTRACES];
        private Dictionary<string, object>[] portSettings = new Dictionary<string, object>[MAXPORTS];

        /// <summary>
        /// Holds the same dictionary instances as traceSettings, keyed by trace name, so a change
        /// made through a name lookup is seen through an index lookup and vice versa.
        /// </summary>
        private Dictionary<string, Dictionary<string, object>> traceSettingsByName = new Dictionary<string, Dictionary<string, object>>();
        /// <summary>
        /// Trace name to trace node. Only ReadTraceNodes fills this, so it stays empty for adapters
        /// made by CreateFromContent.
        /// </summary>
        private Dictionary<string, object> traceNodes = new Dictionary<string, object>();


        /// <summary>
        /// Decoded float samples per trace position, filled by ReadTracePoints.
        /// </summary>
        private float[][] tracePoints = new float[MAXTRACES][];

        /// <summary>
        /// One array per Markers set of that domain, appended in trace order. GetMarkerSettings
        /// indexes these lists by trace index, which lines up only when each trace adds exactly one
        /// set to the domain being read.
        /// </summary>
        private List<MarkerSettings[]> traceMarkersFreq = new List<MarkerSettings[]>();
        private List<MarkerSettings[]> traceMarkersDist = new List<MarkerSettings[]>();

        /// <summary>
        /// Trace name such as "Tr1" mapped to that trace's raw GraphType setting string. It is
        /// filled by ReadTraceSettingsAndScales and read by both GetGraphType overloads and
        /// ReadLimits.
        /// </summary>
        private Dictionary<string, string> traceToGraphType = new Dictionary<string, string>();

        /// <summary>
        /// Trace names in file order, filled by ReadTraceNodes and read by GetTraceName.
        /// </summary>
        private List<string> traceNames = new List<string>();
        /// <summary>
        /// Multiplier from stored meters to the display unit. It stays 1 until SetupParameters runs
        /// and is recomputed whenever DistanceUnits is set.
        /// </summary>
        private double distanceScale = 1;

        #endregion  // Private Fields

        /// <summary>
        /// Private, so instances come only from the static factories and helpers below, each of
        /// which calls CreateXmlModel before anything reads dataRoot.
        /// </summary>
        private RaptorDataAdapter()
        {
        }

        /// <summary>
        /// Instantiates a new RaptorDataAdapter class using information from the specified file.
        /// </summary>
        /// <param name="filename">XML file that will be maped to this data object.</param>
        /// <returns>If the file is valid A dataAdapter class, otherwise a FileFormatException exception </returns>
        public static RaptorDataAdapter CreateFromFile(string filename)
        {
            RaptorDataAdapter dataAdapter;
            ChecksumProvider checksumProvider = ChecksumProvider.Instance();

            // The file is decoded as UTF-8 here, whereas GetTraceCount and SplitDualGraph read
            // their files with code page 1252.
            var raw = File.ReadAllBytes(filename);
            var fileContents = Encoding.UTF8.GetString(raw);

            // The support check parses the whole content again with a separate adapter, so an
            // unsupported measurement is rejected before its checksum is checked.
            if (!IsSupportedMeasurement(fileContents))
            {
                throw new UnsupportedGraphException(filename, "This measurement is not supported");
            }

            // Validation runs on the decoded text. On failure the exception carries both the file
            // name and the full content.
            bool validationSucessful = checksumProvider.ValidateContent(fileContents);
            if (!validationSucessful)
            {
                throw new ChecksumValidationException(filename, fileContents, "Checksum validation failed");

            }
            dataAdapter = CreateFromContent(fileContents);
            return dataAdapter;
        }

        /// <summary>
        /// The order matters. CreateXmlModel must run first. Application-mode settings must be read
        /// before the trace points (DisplayPointCount and the start and stop frequencies) and
        /// before the limits. Trace settings fill traceToGraphType, which ReadLimits reads.
        /// SetupParameters needs the DistanceUnits setting. ReadMarkers passes this partially built
        /// adapter to MarkerSettings.CreateFrom before the limits and ports are read.
        /// </summary>
        private static RaptorDataAdapter CreateFromContent(string fileContent)
        {
            RaptorDataAdapter adapter = new RaptorDataAdapter();
            adapter.CreateXmlModel(fileContent);

            adapter.ReadSystemSettings();
            adapter.ReadApplicationModeSettings();
            adapter.ReadTraceSettingsAndScales();
            adapter.ReadTracePoints();
            adapter.ReadMarkers();
            adapter.ReadLimits();
            adapter.ReadPortSettings();
            adapter.SetupParameters();
            return adapter;
        }

        #region Public Properties

        /// <summary>
        ///  Returns the sweep start frequency in Hz.
        /// </summary>        
        public double StartFrequency
        {
            // The setting string is converted with Convert.ChangeType; a missing setting yields 0
            // through GetAppModeSetting's fallback.
            get { return GetAppModeSetting<double>("StartFrequency"); }
        }
        
        /// <summary>
        /// Returns the sweep stop frequency in Hz.
        /// </summary>
        public double StopFrequency
        {
            get { return GetAppModeSetting<double>("StopFrequency"); }
        }

        /// <summary>
        /// Returns the sweep span frequency in Hz   
        /// </summary>
        public double Span
        {
            get { return GetAppModeSetting<double>("Span"); }
        }

        /// <summary>
        /// Gets or sets the graph start distance.
        /// </summary>
        /// <value> Value is defined in meters</value>
        /// <remarks>On retrieval the distance is translated from Meters to the application DistanceUnits </remarks>
        public double StartDistance
        {
            // Stored values are meters. The getter multiplies by distanceScale and the setter
            // divides by it, so a value written and read back under the same unit comes back
            // unchanged. With Feet selected, a stored 10 reads as 10 × Constants.MeterToFeetScale.
            get { return (GetAppModeSetting<double>("StartDistance") * distanceScale); }
            set { SetAppModeSetting<double>("StartDistance", value / distanceScale); }
        }

        /// <summary>
        /// Gets or sets the graph stop distance.
        /// </summary>
        /// <value> Value is defined in meters</value>
        /// <remarks>On retrieval the distance is translated from Meters to the application DistanceUnits </remarks>
        public double StopDistance
        {
            get { return (GetAppModeSetting<double>("StopDistance") * distanceScale); }
            set { SetAppModeSetting<double>("StopDistance", value / distanceScale); }
        }

        /// <summary>
        ///  Gets/Sets the distance units used in the application.
        /// </summary>
        /// <remarks>This will affect all graph metadata on both the file, and internal models</remarks>
        public DistanceUnits DistanceUnits
        {
            // GetValue throws KeyNotFoundException for any stored string other than the two keys
            // in unitMapping, including the single space GetAppModeSetting returns when the
            // setting is missing.
            get { return unitMapping.GetValue(GetAppModeSetting<string>("DistanceUnits")); }
            // Changes the stored unit string and recomputes distanceScale, so StartDistance and
            // StopDistance use the new scale afterwards.
            set { SetAppModeSetting<string>("DistanceUnits", unitMapping.GetKey(value)); SetupParameters(); }
        }

        /// <summary>
        ///  Gets/Sets the propagation velocity value
        /// </summary>
        public double PropagationVelocity 
        { 
            // Unlike the getter, the setter goes through SetAppModeSetting, which throws
            // KeyNotFoundException if the file has no PropVelocity setting.
            get { return GetAppModeSetting<double>("PropVelocity"); }
            set { SetAppModeSetting<double>("PropVelocity", value); }
        }

        /// <summary>
        ///  Returns a formated string representation of the mesurement date.
        /// </summary>
        public string MeasurementDate
        {
            get 
            { 
                // Uses the header timestamp fields. FormatDate throws ArgumentOutOfRangeException
                // if they do not form a valid date and time.
                RendalorHeaderTimeStamp ts = dataRoot.Header.TimeStamp;
                return FormatDate(ts.day, ts.month, ts.year, ts.hour, ts.minute, ts.second );   
            }
        }

        /// <summary>
        /// Gets or sets the active trace (one based).
        /// </summary>
        public int ActiveTrace
        {
            // Stored one based. ActiveGraphType subtracts one, and GetGraphType(int) adds it back
            // to build the trace name, so ActiveTrace 2 gives index 1 and then the key "Tr2".
            get { return ( GetAppModeSetting<int>( "ActiveTrace" ) ); }
            set { SetAppModeSetting<int>( "ActiveTrace", value ); }
        }

        /// <summary>
        /// Gets the graph type of the active trace.
        /// </summary>
        public GraphType ActiveGraphType
        {
            get { return ( GetGraphType( GetAppModeSetting<int>( "ActiveTrace" ) - 1 ) ); }
        }

        /// <summary>
        /// Gets the reference impedance used on this measurement.
        /// </summary>
        public int ReferenceImpedance
        {
            // Converted from the setting string, so a non-integer value makes Convert.ChangeType
            // throw FormatException. A missing setting gives 0.
            get { return (GetAppModeSetting<int>( "ReferenceImpedance" )); }
        }

        /// <summary>
        /// Gets the marker table visible state
        /// </summary>
        public bool ShowMarkerTable
        {
            // GetAppModeSetting maps "0" and "1" to false and true; any other string goes through
            // Convert.ChangeType, which accepts only text such as "True" or "False".
            get { 
                return(GetAppModeSetting<bool>( "MarkerTableState" ));}
        }

        /// <summary>
        ///  Returns the frequency points where the measurement was made.
        /// </summary>
        public double[] FrequencyPoints
        {
           // Filled by ReadTracePoints; it is null on adapters that never ran that step.
           get { return freqPoints; }
        }

        /// <summary>
        /// Gets the number of traces used in this measurement.
        /// </summary>
        public ushort TotalTraceCount{ 
            // Any exception, such as a missing setting or non-numeric text, is written to the
            // console and the count reads as 0. The parsed int is narrowed to ushort.
            get
            {
                ushort val = 0;

                try
                {
                    RendalorApplicationModesModeSetting setting = (RendalorApplicationModesModeSetting) appModeSettings["TotalTraceCount"];
                    val = (ushort) int.Parse(setting.value) ;
                }
                catch (System.Exception ex)
                {
                    Console.WriteLine(ex.ToString());
                } 
                return val;
            }

            // Writes the new count straight into the setting node, so the next GetXml output
            // carries it. It throws KeyNotFoundException if the setting is absent.
            set
            {
                RendalorApplicationModesModeSetting setting = (RendalorApplicationModesModeSetting)appModeSettings["TotalTraceCount"];
                setting.value = value.ToString();            
            }

        }

        /// <summary>
        /// Provides a hightlevel snapshot of the measurement setup
        /// </summary>
        public MeasurementParameters MeasurementSummary
        {
            // Gathers header fields, application-mode settings, trace 0 settings and port 0
            // settings into one MeasurementParameters. GetTraceSetting does not guard against a
            // missing key, so a trace without SmoothingAperature makes this getter throw.
            get
            {
                string calibration = "";
               
                int displayPointCount = GetAppModeSetting<int>("DisplayPointCount");
                string rfImmunity = GetAppModeSetting<string>("RfImmunity");
                float smoothingAperture = GetTraceSetting<float>(0, "SmoothingAperature");
                
                string model = dataRoot.Header.Model.value;
                string optionsInstalled= dataRoot.Header.OptionsInstalled.value;
                string externalSerialNumber = dataRoot.Header.ExternalSerialNumber.value;
                string packageInfo = dataRoot.Header.PackageInfo.value;
                

                Double startFrequency = GetAppModeSetting<Double>("StartFrequency");

                Double stopFrequency = GetAppModeSetting<Double>("StopFrequency");

                Double cableLoss = GetAppModeSetting<Double>("CableLoss");
               
                Double propVelocity = GetAppModeSetting<Double>("PropVelocity");
                Double distanceResolution = GetAppModeSetting<Double>("DistanceResolution");
                // A missing port setting comes back as a single space from GetPortSettings and
                // then matches neither branch below.
                string sourcePowerRange = GetPortSettings<string>(0, "PortSourcePowerRange");

                // When ActiveCalibrationType is missing, GetAppModeSetting falls back to the
                // CalibrationType setting. "NONE" yields "Off". Any other code yields "On", with
                // the label appended when the code is in calibrationTypeMap: "RFP1" gives
                // "On,OSL", and an unmapped code gives just "On".
                string cal = GetAppModeSetting<string>("ActiveCalibrationType");
                if (cal != "NONE")
                {
                    calibration = "On";
                    if (calibrationTypeMap.ContainsKey(cal))
                    {
                        calibration = calibration + "," + calibrationTypeMap[cal];
                    }
                }
                else
                {
                    calibration = "Off";
                }
                // Only the exact upper-case values are rewritten; anything else passes through
                // unchanged.
                if (sourcePowerRange == "LOW")
                {
                    sourcePowerRange = "Low";
                }
                else if (sourcePowerRange == "HIGH")
                {
                    sourcePowerRange = "High";
                }

                int averagingFactor = GetAppModeSetting<int>("AveragingFactor");
                bool averagingState = GetAppModeSetting<bool>("AveragingState");

                int sweepCount = GetAppModeSetting<int>("SweepCountForAveraging");
                
                // Same formatting as MeasurementDate, built from the same header timestamp.
                RendalorHeaderTimeStamp ts = dataRoot.Header.TimeStamp;
                string timeStamp = RaptorDataAdapter.FormatDate(ts.day, ts.month, ts.year, ts.hour, ts.minute, ts.second);
                
                string deviceName = "";

                return new MeasurementParameters(startFrequency, stopFrequency, calibration,displayPointCount,
                rfImmunity, smoothingAperture, model, optionsInstalled, externalSerialNumber, packageInfo,
                timeStamp, deviceName, averagingState, sweepCount,averagingFactor, cableLoss, propVelocity, distanceResolution, sourcePowerRange);                
            }
        }

        /// <summary>
        /// Gets the trace metadata for this application.
        /// </summary>
        /// <value>
        /// Returns a TraceMetaData class that contains meat data.
        /// </value>
        public TraceMetaData TraceInfo
        {
            // traceMetaInfo has entries for SiteMasterCAA and FieldMasterCAA only, so for a
            // SiteMasterVNA file this lookup throws KeyNotFoundException.
            get { return traceMetaInfo[Application]; }
        }

        /// <summary>
        /// Gets the number of points used in the graph ( 101 or 401 or 601 or 801 )
        /// </summary>
        public int TraceDisplayPointCount
        {
            // Also bounds the CSV point loop and sizes freqPoints in ReadTracePoints.
            get { return (GetAppModeSetting<int>("DisplayPointCount")); }
        }


        /// <summary>
        /// Gets the trace points for the specified trace.
        /// </summary>
        /// <param name="traceIndex">Zero based trace index</param>
        /// <returns>A collection of floats representing pairs of x and y values if more than one
        /// value property all values are concatenated together.
        /// </returns>
        public float[] GetTracePoints(int traceIndex)
        {            
            // Returns the stored array itself, not a copy, so callers that change it change the
            // adapter's data. SerializeAsCSV reads it as interleaved pairs: element 2i, then
            // element 2i+1.
            return tracePoints[traceIndex];
        }

        #endregion //Public Properties

        /// <summary>
        /// Sets up read filters that preverts loading un supported measurements via the XML file dialog
        /// </summary>
        /// <returns></returns>
        static private bool IsSupportedMeasurement(string xmlContent)
        {
            // A minimal adapter is enough here: TotalTraceCount needs only application-mode
            // settings, and GetGraphType needs only traceToGraphType, which
            // ReadTraceSettingsAndScales fills.
            RaptorDataAdapter adapter = new RaptorDataAdapter();
            adapter.CreateXmlModel(xmlContent);
            adapter.ReadApplicationModeSettings();
            adapter.ReadTraceSettingsAndScales();

            bool isSupported = false;

            // With two or more traces, only the first two are checked. With a count of 0 or 1,
            // including a missing TotalTraceCount setting, only trace 0 is checked. If the file
            // has no "Tr1" trace, GetGraphType throws KeyNotFoundException out of this method.
            if (adapter.TotalTraceCount > 1)
            {
                GraphType graphTypeOne = adapter.GetGraphType( 0 );
                GraphType graphTypeTwo = adapter.GetGraphType( 1 );

                // A graph string missing from graphTypeEnumMap maps to GraphType.Unknown, which is
                // not in supportedMeas, so such a trace makes the result false.
                isSupported = adapter.supportedMeas.Contains(graphTypeOne) &&
                    adapter.supportedMeas.Contains(graphTypeTwo);
            }
            else
            {
                GraphType graphTypeOne = adapter.GetGraphType(0);
                isSupported = adapter.supportedMeas.Contains(graphTypeOne);
            }

           
            return isSupported;
        }

        /// <summary>
        /// Gets the trace count perfoamed in this measurement
        /// </summary>
        /// <param name="filename">Path to the measuremt file</param>
        /// <returns>Trace count or 0 if the file could not be loaded</returns>
        static public int GetTraceCount(string filename)
        {
            // Reads only application-mode settings. A missing file, a parse error or an
            // unconvertible count all end in the catch, so 0 stands for both "no traces" and
            // "could not load".
            int traceCount = 0;

            try
            {
                    RaptorDataAdapter adapter = new RaptorDataAdapter();
                    adapter.CreateXmlModel(File.ReadAllText(filename, Encoding.GetEncoding(1252)));
                    adapter.ReadApplicationModeSettings();
                    traceCount = adapter.GetAppModeSetting<int>("TotalTraceCount");
            }
            catch (Exception)
            {
                // Any exception leaves the count at zero
            }
            return traceCount;
        }


        /// <summary>
        /// Splits a dual graph measurement data ( dual verticals only ) and creates a serialiazable datasnapshot object.
        /// </summary>
        /// <param name="inputFile">Path to the source file containing the dual graph measurement</param>
        /// <returns>The created graph snapshot, or null if the measurement has less than two traces.</returns>

        public static DualGraphSnapshot SplitDualGraph(string inputFile)
        {
            // The checksum result does not stop the split. It is passed to GetXml as
            // updateChecksum, so both outputs get a recomputed checksum only when the source
            // validated.
            RaptorDataAdapter adapter = new RaptorDataAdapter();
            ChecksumProvider checksumProvider = ChecksumProvider.Instance();
            string inputXml = File.ReadAllText( inputFile, Encoding.GetEncoding(1252) );
            bool validSource = checksumProvider.ValidateContent(inputXml);

            // Reads only trace nodes and application-mode settings. The trace points, markers and
            // limits are not decoded, and every trace node stays in the tree.
            adapter.CreateXmlModel(inputXml);
            adapter.ReadTraceNodes();
            adapter.ReadApplicationModeSettings();            

            if (adapter.TotalTraceCount < 2)
            {
                return null;
            }

            // At this stage we need to remove all but one of the traces from the output file.
            adapter.TotalTraceCount = 1 ;

            // The first output keeps the file's trace order, with the count setting now 1.
            string outputOne = adapter.GetXml( validSource );

            // Swap the first two traces so that the second one is written out as the single trace.

            string nameOne = adapter.GetTraceName(0);
            // traceNames holds the file order, so these are the first and second trace names as
            // they appear in the file.
            string nameTwo = adapter.GetTraceName(1);

            // Swaps the two traces' name attributes and re-sorts the traces by name, so the node
            // that was second now carries the first name and is serialised first. The count
            // setting changed above is shared, so it is still 1 in the second output.
            adapter.SwapTraceData(nameOne, nameTwo);
            string outputTwo = adapter.GetXml( validSource );

            // Both lookups depend on the application id; TraceInfo throws for an application with
            // no metadata entry.
            return new DualGraphSnapshot(adapter.Application, outputOne, outputTwo, adapter.TraceInfo);
        }

        /// <summary>
        /// Needs ReadTraceNodes to have run; otherwise traceNames is empty and any index throws
        /// ArgumentOutOfRangeException.
        /// </summary>
        private string GetTraceName( int traceIndex ) {

            return traceNames[traceIndex];            
        }

        private void SwapTraceData(string traceNameOne, string traceNameTwo) {

            // Both names must be keys of traceNodes, or the indexer throws KeyNotFoundException.
            RendalorApplicationModesModeTrace traceOne = (RendalorApplicationModesModeTrace)traceNodes[traceNameOne];
            RendalorApplicationModesModeTrace traceTwo = (RendalorApplicationModesModeTrace)traceNodes[traceNameTwo];

            string tempName = traceOne.name;
            traceOne.name = traceTwo.name;
            traceTwo.name = tempName;

            // Assigning the sorted array replaces the order that GetXml serialises. traceNodes
            // keeps its old keys, so after a swap the key of the first name refers to the node
            // that now carries the second name. Names from "Tr1" to "Tr6" sort in numeric order.
            dataRoot.Application.Modes.Mode.Traces = dataRoot.Application.Modes.Mode.Traces.OrderBy(x => x.name).ToArray();            
        }

        /// <summary>
        /// Returns the matching enumeration with the Application ID
        /// </summary>
        public ApplicationID Application{
            // Throws KeyNotFoundException for an application id other than the three in
            // appIdMapping.
            get { return appIdMapping[dataRoot.Application.id]; }  
        }

        /// <summary>
        /// Retrieve the Graph Type String using the specified trace index.
        /// </summary>
        /// <param name="traceIndex">Zero based trace index</param>
        /// <returns>Internal Binding Graph String that matches storage file</returns>
        public GraphType GetGraphType(int traceIndex)
        {
            // The zero-based index becomes a one-based trace name: index 0 gives "Tr1". An index
            // with no matching trace throws KeyNotFoundException, while a graph string with no
            // enum mapping yields Unknown.
            GraphType value = GraphType.Unknown;

            string key = traceToGraphType["Tr" + (traceIndex + 1).ToString()];

            if (graphTypeEnumMap.ContainsKey(key))
            {
                value = graphTypeEnumMap.GetValue(key);
            }
            return value;
        }

         /// <summary>
        /// Retrieve the Graph Type String using the specified trace name.
        /// </summary>
        /// <param name="traceName">A valid trace name ( Tr1 - Tr6 )</param>
        /// <returns>Internal Binding Graph String that matches storage file</returns>
        public GraphType GetGraphType(string traceName)
        {
            GraphType value = GraphType.Unknown;

            // The name must be a key recorded by ReadTraceSettingsAndScales, or the indexer
            // throws.
            string key = traceToGraphType[traceName];

            if (graphTypeEnumMap.ContainsKey(key))
            {
                value = graphTypeEnumMap.GetValue(key);
            }
            return value;
        }

        /// <summary>
        /// Retrieve the internal Graph Type String using the specified trace index.
        /// </summary>
        /// <param name="traceIndex"></param>
        /// <returns></returns>
        private string GetInternalGraphType( int traceIndex )
        {
            // Returns the raw graph string from the file, which CalRefResLine uses as a key into
            // traceScales.
            return traceToGraphType[ "Tr" + ( traceIndex + 1 ).ToString() ];
        }
                
        /// <summary>
        /// Read all trace points, and constructs a float collection of points.
        /// </summary>
        private void ReadTracePoints()
        {
            int traceIndex = 0;

            // Needs application-mode settings to be read first, since the point count and the
            // frequency range come from them.
            int numPoints = GetAppModeSetting<int>("DisplayPointCount");

            freqPoints = new double[numPoints];            
            // Evenly spaced grid including both ends. For a start of 1e6, a stop of 2e6 and 101
            // points, the interval is 10000, so the points run 1e6, 1.01e6, and so on up to 2e6.
            // With one point the division is by zero and yields infinity or NaN in double
            // arithmetic.
            double span = StopFrequency - StartFrequency;
            double interval = span / (numPoints - 1);

            foreach (RendalorApplicationModesModeTrace trace in dataRoot.Application.Modes.Mode.Traces)
            {
                // Each trace's data is base64 text. The decoded bytes are reinterpreted as floats
                // in the machine's byte order. A byte count not divisible by four makes BlockCopy
                // throw ArgumentException, because the destination holds only whole floats.
                byte[] points = Convert.FromBase64String(trace.TraceData.Value);
                float[] floatPoints = new float[points.Length / sizeof(float)];
                Buffer.BlockCopy(points, 0, floatPoints, 0, points.Length);

                string name = trace.name;

                // Stored by the trace's position in the file, not by its name.
                tracePoints[traceIndex] = floatPoints;
                traceIndex++;
            }

            for (int i = 0; i < numPoints; i++)
            {
                freqPoints[i] = StartFrequency + i * interval;
            }
        }

        /// <summary>
        /// A duplicate trace name overwrites the earlier node in traceNodes but is appended to
        /// traceNames again.
        /// </summary>
        private void ReadTraceNodes()
        {            
            foreach (RendalorApplicationModesModeTrace traceNode in dataRoot.Application.Modes.Mode.Traces)
            {
                traceNodes[traceNode.name] = traceNode;                
                traceNames.Add(traceNode.name);
            }
        }

        /// <summary>
        /// Binds all markers to MarkerSetting instances.
        /// </summary>
        private void ReadMarkers()
        {
            // Each Markers set gets a fresh twelve-slot array. More than twelve markers throw
            // IndexOutOfRangeException, and unused slots stay null. A set whose Domain is neither
            // constant is discarded.
            int traceIndex = 0;
            int index = 0;
            foreach (RendalorApplicationModesModeTrace trace in dataRoot.Application.Modes.Mode.Traces)
            {
                foreach (RendalorApplicationModesModeTraceMarkers markersSet in trace.Markers)
                {
                    index = 0;
                    MarkerSettings[] markers = new MarkerSettings[12];
                    foreach (RendalorApplicationModesModeTraceMarkersMarker marker in markersSet.Marker)
                    {
                        // CreateFrom receives this adapter, so it runs against the state read so
                        // far; limits and ports are not yet loaded at this point.
                        markers[index] = MarkerSettings.CreateFrom(marker, trace.name, this);
                        index++;
                    }

                    if (markersSet.Domain == RaptorDataAdapter.RaptorTraceDomainFrequency)
                    {
                        traceMarkersFreq.Add(markers);
                    }
                    else if (markersSet.Domain == RaptorDataAdapter.RaptorTraceDomainDistance)
                    {
                        traceMarkersDist.Add(markers);
                    }
                }
                traceIndex++;
            }
        }

        /// <summary>
        /// Returns the value prameter of a setting , given the setting id
        /// </summary>
        /// <typeparam name="T">Data type of the value of settingID</typeparam>
        /// <param name="settingId">Unique id of the setting, must be the same a found on the file</param>
        /// <returns></returns>
        public T GetAppModeSetting<T>(string settingId)
        {
            // A missing setting returns a typed default instead of throwing: false for bool, a
            // single space for string, and 0 converted to T for other types, so a missing double
            // reads as 0.0. ActiveCalibrationType is the exception: it is retried as
            // CalibrationType, and the indexer below throws if that id is missing too.
            if (!this.appModeSettings.ContainsKey(settingId))
            {
                if (settingId == "ActiveCalibrationType")
                {
                    settingId = "CalibrationType";

                }
                else
                {
                    Type t = typeof(T);

                    if (t == typeof(bool))
                    {
                        return (T)(object)false;
                    }
                    else if (t == typeof(string))
                    {
                        return (T)Convert.ChangeType(" ", typeof(T));
                    }
                    else
                    {
                        return (T)Convert.ChangeType(0, typeof(T));
                    }
                }
            }
            RendalorApplicationModesModeSetting apmSetting = (RendalorApplicationModesModeSetting)this.appModeSettings[settingId];

            Type dataType = typeof(T);

            // The file stores booleans as "0" or "1", and Convert.ChangeType cannot parse those,
            // so they are mapped here. Other text falls through to Convert.ChangeType.
            if (dataType == typeof(bool)) // Damn Inconsistent data types on the source file!...
            {
                if (apmSetting.value != null)
                {
                    if (apmSetting.value == "0")
                    {
                        return (T)(object)false;
                    }
                    else if (apmSetting.value == "1")
                    {
                        return (T)(object)true;
                    }
                }
            }                    

            // Convert.ChangeType parses with the current thread culture, so decimal text is read
            // according to that culture's separators.
            return (T)Convert.ChangeType(apmSetting.value, typeof(T));
        }

        /// <summary>
        /// Same typed access for the per-port maps. A missing key returns a single space converted
        /// to T, which works for string but throws FormatException for numeric T. An index with no
        /// port read leaves a null map.
        /// </summary>
        public T GetPortSettings<T>(int index, string settingId)
        {
            if (!this.portSettings[index].ContainsKey(settingId))
            {
                return (T)Convert.ChangeType(" ", typeof(T));
            }
            RendalorApplicationModesModePortSetting portSetting = (RendalorApplicationModesModePortSetting)this.portSettings[index][settingId];

            Type dataType = typeof(T);

            if (dataType == typeof(bool)) // Damn Inconsistent data types on the source file!...
            {
                if (portSetting.value != null)
                {
                    if (portSetting.value == "0")
                    {
                        return (T)(object)false;
                    }
                    else if (portSetting.value == "1")
                    {
                        return (T)(object)true;
                    }
                }
            }
            return (T)Convert.ChangeType(portSetting.value, typeof(T));
        }

        /// <summary>
        /// No fallback: a missing setting id throws KeyNotFoundException, and no "0" or "1" boolean
        /// mapping is applied.
        /// </summary>
        public T GetTraceSetting<T>(int traceIndex, string settingId)
        {
            RendalorApplicationModesModeTraceSetting tracesetting = (RendalorApplicationModesModeTraceSetting)this.traceSettings[traceIndex][settingId];

            return (T)Convert.ChangeType(tracesetting.value, typeof(T));
        }
        public T GetTraceSetting<T>(string traceName, string settingId)
        {
            // Uses the map shared with traceSettings, so this returns the same node the index
            // overload would.
            RendalorApplicationModesModeTraceSetting tracesetting = (RendalorApplicationModesModeTraceSetting)this.traceSettingsByName[traceName][settingId];

            return (T)Convert.ChangeType(tracesetting.value, typeof(T));
        }

        /// <summary>
        /// The value is converted to text with Convert.ChangeType under the current culture and
        /// written into the shared node, so it reaches the XML output.
        /// </summary>
        public void SetTraceSetting<T>(string traceName, string settingId, T value)
        {
            RendalorApplicationModesModeTraceSetting tracesetting = (RendalorApplicationModesModeTraceSetting)traceSettingsByName[traceName][settingId];
            
            tracesetting.value = (string)Convert.ChangeType(value, typeof(string));
        }

        public void SetTraceSetting<T>(int traceIndex, string settingId, T value)
        {
            RendalorApplicationModesModeTraceSetting tracesetting = (RendalorApplicationModesModeTraceSetting)traceSettings[traceIndex][settingId];

            tracesetting.value = (string)Convert.ChangeType(value, typeof(string));
        }

        /// <summary>
        /// Private write path for application-mode settings; the setting must already exist, since
        /// no node is created here.
        /// </summary>
        private void SetAppModeSetting<T>(string settingId, T value)
        {
            RendalorApplicationModesModeSetting setting = (RendalorApplicationModesModeSetting)appModeSettings[settingId];
            setting.value = (string) Convert.ChangeType(value,typeof(string));
        }


        /// <summary>
        /// Get Group Delay Aperture setting values given the zero based trace index
        /// </summary>
        /// <param name="traceIndex"></param>
        /// <returns></returns>
        public double GetGroupDelayAperature(int traceIndex)
        {
            // Reads the trace's GroupDelayAperature setting by zero-based index, through
            // GetTraceSetting without a fallback.
            return this.GetTraceSetting<double>(traceIndex, "GroupDelayAperature");
        }


        /// <summary>
        /// Set Group Delay Aperture setting values given the zero based trace index
        /// </summary>
        /// <param name="traceIndex"></param>
        /// <param name="value"></param>
        public void SetGroupDelayAperature(int traceIndex, double value)
        {
            this.SetTraceSetting<double>(traceIndex, "GroupDelayAperature", value);
        }

        /// <summary>
        /// Utility method to convert digit time components and date components into String representation
        /// </summary>
        /// <returns>Formated Date and time string</returns>
        public static string FormatDate(int day, int month, int year, int hour, int minute, int second)
        {
            // The DateTime constructor throws ArgumentOutOfRangeException for impossible
            // components. The invariant-culture pattern gives a month without a leading zero, a
            // two-digit day and a 12-hour clock with an AM or PM designator.
            DateTime dt = new DateTime(year, month, day, hour, minute, second);
          
            return (dt.ToString("M/dd/yyyy h:mm:ss tt", CultureInfo.InvariantCulture));
        }

        /// <summary>
        /// Internally map the system settings into a convineinet dictionary.
        /// </summary>
        private void ReadSystemSettings()
        {
            object obj = dataRoot.System.Settings;

            // Keyed by id; the last node with a repeated id wins.
            foreach (RendalorSystemSetting node in dataRoot.System.Settings)
            {
                systemSettings[node.id] = node;
            }
        }

        /// <summary>
        /// Internally map the application mode settings into a convineinet dictionary.
        /// </summary>
        private void ReadApplicationModeSettings()
        {
            object obj = dataRoot.Application.Settings;

            // The settings come from Modes.Mode, the single mode under Application.
            foreach (RendalorApplicationModesModeSetting node in dataRoot.Application.Modes.Mode.Settings)
            {
                appModeSettings[node.id] = node;
            }
        }

        private void ReadTraceSettingsAndScales()
        {
            int traceIndex = 0;
            // Each trace must carry a GraphType setting, or the lookup below throws
            // KeyNotFoundException and loading stops.
            foreach (RendalorApplicationModesModeTrace trace in dataRoot.Application.Modes.Mode.Traces)
            {
                traceScales[traceIndex] = new Dictionary<string, object>();
                traceSettings[traceIndex] = new Dictionary<string, object>();
                traceSettingsByName[trace.name] = traceSettings[traceIndex];

                foreach (RendalorApplicationModesModeTraceScale scale in trace.Scales)
                {
                    // Scales are keyed by their graph string; the GetGraphTop, GetGraphBottom,
                    // SetGraphTop and SetGraphBottom overloads look them up with the string that
                    // graphTypeEnumMap gives for a GraphType.
                    traceScales[traceIndex][scale.graph] = scale;
                }

                foreach (RendalorApplicationModesModeTraceSetting setting in trace.Settings)
                {
                    traceSettings[traceIndex][setting.id] = setting;
                }

                RendalorApplicationModesModeTraceSetting tSetting = (RendalorApplicationModesModeTraceSetting)traceSettings[traceIndex]["GraphType"];
                traceToGraphType[trace.name] = tSetting.value;       
                
                traceIndex++;
            }
        }

        private void ReadPortSettings() {
            int portIndex = 0;
           
            // Ports are stored by position in the file, matching the index argument of
            // GetPortSettings.
            foreach (RendalorApplicationModesModePort port in dataRoot.Application.Modes.Mode.Ports)
            {
                portSettings[portIndex] = new Dictionary<string, object>();
                foreach (RendalorApplicationModesModePortSetting setting in port.Settings)
                {

                    portSettings[portIndex][setting.id] = setting;
                }
                portIndex++;
            }
        
        }


        /// <summary>
        /// Serialize the file content and populares all setting data structures
        /// This method must be the one of the first to be called when the adapter is instantiated
        /// </summary>
        private void CreateXmlModel(string fileContent)
        {
            // Only replaces dataRoot; the dictionaries are not cleared, so each adapter calls this
            // once before its Read steps. XmlSerializer reports malformed input as
            // InvalidOperationException.
            StringReader textReader = new StringReader(fileContent);
            XmlSerializer serializer = new XmlSerializer(typeof(Rendalor));

            dataRoot = (Rendalor)serializer.Deserialize(textReader);
        }

        /// <summary>
        /// Gets an instance of marker settings
        /// </summary>
        /// <param name="traceIndex">Zero based trace index</param>
        /// <param name="markerIndex">Zero based marker index</param>
        /// <returns>An instance of marker settings</returns>
        public MarkerSettings GetMarkerSettings(ushort traceIndex, int markerIndex)
        {
            // Any domain other than DIST, including a missing TraceDomain setting, which throws
            // first in GetTraceSetting, selects the frequency list; the missing case never reaches
            // the lists.
            string domain = GetTraceSetting<string>(traceIndex, "TraceDomain");

            if (domain == RaptorTraceDomainDistance)
            {
                return (traceMarkersDist[(int)traceIndex][markerIndex]);
            }
            else
            {
                return (traceMarkersFreq[(int)traceIndex][markerIndex]);
            }
        }

        public AppendixInfo Appendix
        {
            get
            {
                //  If appendix is unavailable, create a default data structure
                //  and add it to dataRoot
                if (dataRoot.Appendix == null) {
                    dataRoot.Appendix = new Appendix();
                    dataRoot.Appendix.Operator = new AppendixOperator();
                    dataRoot.Appendix.Tower = new AppendixTower();
                    dataRoot.Appendix.Title = new AppendixTitle();
                    dataRoot.Appendix.SubTitle = new AppendixSubTitle();

                    dataRoot.Appendix.Overlays = new AppendixOverlay[Constants.MaxOverlays];

                    for (int i = 0; i < Constants.MaxOverlays; i++) {
                        dataRoot.Appendix.Overlays[i] = new AppendixOverlay();
                    }

                }
                return new AppendixInfo(dataRoot.Appendix);
            }

        }

        public LimitLineControl GetLimits(int traceIndex)
        {
            // Indexed by append order. ReadLimits adds at most one entry per trace and none for a
            // trace without a matching limit, so a list index matches the trace index only while
            // every earlier trace added one.
            return limits[traceIndex];
        }

        private string FormatNumber(double num)
        {
            // Six fixed decimals with en-US symbols and no grouping, so 1234.5 becomes
            // "1234.500000" whatever the current culture is.
            return num.ToString("0.000000", nfi);
        }

        public Raptor.TraceDomain GetTraceDomain(int traceIndex)
        {
            // Throws KeyNotFoundException for a TraceDomain string other than FREQ or DIST.
            return traceDomainMapping.GetValue(GetTraceSetting<string>(traceIndex, "TraceDomain"));
        }

        public Raptor.TraceDomain GetTraceDomain(string traceName)
        {
            return traceDomainMapping.GetValue(GetTraceSetting<string>(traceName, "TraceDomain"));
        }

        private void SetupParameters()
        {
            // Feet selects the meter-to-feet factor; Meter and any other unit use 1. Runs at the
            // end of loading and again from the DistanceUnits setter.
            distanceScale = DistanceUnits == DistanceUnits.Feet ? Constants.MeterToFeetScale : 1.0;
        }
        
        private void ReadLimits()
        {
            int index = 0;
            // For each trace, the first Limit whose graph equals the trace's graph type is
            // converted, with the start and stop frequencies, and the search stops there. The
            // console lines only trace progress. Every trace must have a Limits element to
            // iterate.
            foreach (RendalorApplicationModesModeTrace trace in dataRoot.Application.Modes.Mode.Traces)
            {
                Console.WriteLine(trace.name);
                string traceGraphType = traceToGraphType[trace.name];
                foreach (RendalorApplicationModesModeTraceLimitsLimit limit in trace.Limits.Limit)
                {
                    Console.WriteLine("Limit Graph: {0}", limit.graph);
                    if (limit.graph == traceGraphType)
                    {
                        limits.Add(LimitLineControl.CreateFrom(limit, traceGraphType, StartFrequency, StopFrequency));
                        index++;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Save the current adapter measurement data to the file specified
        /// </summary>
        /// <param name="filename">Path and file name to save the AdapterData to</param>
        /// <returns>True if successfull, False if unsuccessfull</returns>
        public bool SaveAs(string filename)
        {
            // Always asks GetXml to refresh the checksum. Any exception, from serialisation or
            // from writing the file, is reported as false rather than thrown.
            bool retVal = true;
            try
            {
                string xmlContents = GetXml(true);
                File.WriteAllText(filename, xmlContents);
            }
            catch (Exception)
            {
                retVal = false;
            }

            return retVal;
        }

        /// <summary>
        /// Exports the current adapter measurment data to an XML file
        /// </summary>
        /// <returns>A string representation of a Measurement XML file  </returns>
        public string GetXml(bool updateChecksum = false)
        {
            // With updateChecksum, the checksum tag is rewritten only when ChecksumProvider
            // reports that the serialised text needs validation; otherwise the plain serialisation
            // is returned.
            string xml = string.Empty;

            if (updateChecksum)
            {
                 var originalXml = _GetXml();

                 if (ChecksumProvider.IsCheckSumValidationNeeded(originalXml))
                 {
                     xml = UpdateChecksum(originalXml);
                 }
                 else {
                     xml = originalXml;
                 }

            }
            else
            {
                xml = _GetXml();
            }

            return xml;

        }

        /// <summary>
        /// Normalises CRLF to LF so the hash is computed over LF-only text. The first checksum
        /// line, with its indentation and trailing newline, is cut out, the remaining UTF-8 bytes
        /// are hashed, and a new tag is inserted at the same offset.
        /// </summary>
        private string UpdateChecksum(string originalXml) {
            ChecksumProvider checksumProvider = ChecksumProvider.Instance();
            string xml = originalXml.Replace("\r\n", "\n");
            string NEWLINE = "\n";


            // Remove the original checksum reference
            const string CHECKSUM_PATTERN = @"^\s*<Checksum\b[^>]*>\s*\r?\n?";
            int checksumBlockOffset = 0;
            int checkSumBlockLength = 0;

            // Locate the checksum tag and collect metadata
            var checkMatch = Regex.Match(xml, CHECKSUM_PATTERN, RegexOptions.IgnoreCase | RegexOptions.Multiline);
            // Without a match the offset and length stay 0, so the removal does nothing and the
            // new tag goes in at position 0, the very start of the text.
            if (checkMatch.Success)
            {
                checksumBlockOffset = checkMatch.Index;
                checkSumBlockLength = checkMatch.Length;
            }

            // The checksum must be removed before hashing, so the hash covers the document without
            // any checksum tag.
            xml = xml.Remove(checksumBlockOffset, checkSumBlockLength);

            var checkSumValue = checksumProvider.GetEncryptedChecksum(Encoding.UTF8.GetBytes(xml));
            // The new tag always has a single leading space and ends with LF, regardless of the
            // indentation of the line it replaces.
            var checkSumTag = " <Checksum value=\"" + checkSumValue + "\"/>" + NEWLINE;

            xml = xml.Insert(checksumBlockOffset, checkSumTag);

            return xml;
        }


        private string _GetXml()
        {
            string xml = string.Empty;
            var serializer = new XmlSerializer(typeof(Rendalor));
            // The settings give indented output with LF newlines and UTF-8 without a byte-order
            // mark, matching the LF-only text that UpdateChecksum hashes.
            XmlWriterSettings settings = new XmlWriterSettings();
            settings.Indent = true;
            settings.NewLineChars = "\n";
            settings.Encoding = new UTF8Encoding(false);

            // Enforce use of a non-default namespace,
            // so that the root element isn't in the same namespace
            // as its children.
            XmlSerializerNamespaces namespaces = new XmlSerializerNamespaces();

            // Add an entry in your XmlSerializerNamespaces object
            // with an empty prefix, to avoid turning on the 
            // default namespace attribute.
            namespaces.Add("", "");

            byte[] data;
            using (var memoryStream = new MemoryStream())
            {
                // The writer is disposed before ToArray, which flushes its buffered output into
                // the stream; reading the stream inside the inner using could lose the tail of the
                // document.
                using (var xmlWriter = XmlWriter.Create(memoryStream, settings)) {
                    serializer.Serialize(xmlWriter, dataRoot, namespaces);
                    
                }
                 data = memoryStream.ToArray();
            }
            // The writer's UTF-8 bytes are turned back into a string, so the XML declaration names
            // UTF-8 whatever encoding the caller later uses to save it.
            return Encoding.UTF8.GetString(data);
        }

        /// <summary>
        /// Exports the current adapter measurment data to an CSV file
        /// </summary>
        /// <returns>A string representation of a Measurement CSV file  </returns>
        public string SerializeAsCSV(DataExportOptions options)
        {
            // Each options flag adds a section; every trace adds its own setup, marker, limit and
            // data sections in that order. All rows use options.Delimiter, and the delimiter and
            // markerDelimiter defaults are replaced before use.
            string csvContent = string.Empty;
            StringBuilder csvBuilder = new StringBuilder();

            RendalorHeader header = dataRoot.Header;

            RendalorApplicationModesModeSetting[] appSettings = dataRoot.Application.Modes.Mode.Settings;

            RendalorSystemSetting[] systemSettings = dataRoot.System.Settings;

            RendalorHeaderGPS gps = dataRoot.Header.GPS;

            RendalorApplicationModesModeDUTSetup[] dutSetup = dataRoot.Application.Modes.Mode.RFCalibration;

            RendalorApplicationModesModePort[] ports = dataRoot.Application.Modes.Mode.Ports;

            RendalorApplicationModesModeTrace[] traces = dataRoot.Application.Modes.Mode.Traces;

            Type theType = header.GetType();

            string delimiter = ",";
            string markerDelimiter = ",";

            delimiter = options.Delimiter;
            markerDelimiter = options.Delimiter;

            // The device block runs outside the try below, so an exception here leaves the method
            // rather than yielding a partial result.
            if (options.DeviceInformation)
            {
                csvBuilder.AppendLine("Rendalor");
                csvBuilder.AppendLine("Header");
                csvBuilder.AppendFormat("Model" + delimiter + header.Model.value);
                csvBuilder.AppendLine();
                csvBuilder.AppendFormat("OptionsInstalled" + delimiter + header.OptionsInstalled.value);
                csvBuilder.AppendLine();
                csvBuilder.AppendFormat("ExternalSerialNumber" + delimiter + header.ExternalSerialNumber.value);
                csvBuilder.AppendLine();
                csvBuilder.AppendFormat("FileFormatVersion" + delimiter + header.FileFormatVersion.value);
                csvBuilder.AppendLine();
                csvBuilder.AppendFormat("FileType" + delimiter + header.FileType.value);
                csvBuilder.AppendLine();
                csvBuilder.AppendFormat("Description" + delimiter + header.Description.value);
                csvBuilder.AppendLine();
                csvBuilder.AppendFormat("TimeStamp" + delimiter + MeasurementDate);
                csvBuilder.AppendLine();
                csvBuilder.AppendFormat("PackageInfo" + delimiter + header.PackageInfo.value);
                csvBuilder.AppendLine();
                csvBuilder.AppendLine();
                csvBuilder.AppendLine("GPS");
                csvBuilder.AppendFormat(string.Format("GoodFix{0}{1}", delimiter, gps.GoodFix.value));
                csvBuilder.AppendLine();
                csvBuilder.AppendFormat("Latitude" + delimiter + gps.Latitude.value);
                csvBuilder.AppendLine();
                csvBuilder.AppendFormat("Longitude" + delimiter + gps.Longitude.value);
                csvBuilder.AppendLine();
                csvBuilder.AppendFormat("Altitude" + delimiter + gps.Altitude.value);
                csvBuilder.AppendLine();
                // Stays "N/A" when any GPS timestamp part fails to convert or does not form a
                // valid date.
                string timeStamp = "N/A";
                try
                {
                    timeStamp = RaptorDataAdapter.FormatDate(Convert.ToInt32(gps.TimeStamp.day),
                        Convert.ToInt32(gps.TimeStamp.month), Convert.ToInt32(gps.TimeStamp.year),
                        Convert.ToInt32(gps.TimeStamp.hour), Convert.ToInt32(gps.TimeStamp.minute),
                        Convert.ToInt32(gps.TimeStamp.second));
                }
                catch (Exception)
                {
                    // no-op
                }

                csvBuilder.AppendFormat("TimeStamp" + delimiter + timeStamp);
                csvBuilder.AppendLine();
                csvBuilder.AppendFormat(string.Format("SatelliteCount{0}{1}", delimiter, gps.SatelliteCount.value));
                csvBuilder.AppendLine();
            }

            // Any exception in the remaining sections is written to the console, and the CSV built
            // up to that point is still returned.
            try
            {
                if (options.SetupParameters)
                {
                    csvBuilder.AppendLine();
                    csvBuilder.AppendLine("System");
                    csvBuilder.AppendLine("Settings");
                    foreach (RendalorSystemSetting setting in systemSettings)
                    {
                        // An empty setting value is written as "N/A" so the row still has a value
                        // column.
                        string settingValue = (setting.value.Length > 0 ? setting.value : "N/A");
                        csvBuilder.AppendFormat("{0}{1}{2}", setting.id, delimiter, settingValue);
                        csvBuilder.AppendLine();
                    }

                    csvBuilder.AppendLine();
                    csvBuilder.AppendLine("Application");
                    csvBuilder.AppendFormat("id" + delimiter + dataRoot.Application.id);
                    csvBuilder.AppendLine();
                    csvBuilder.AppendFormat("name" + delimiter + dataRoot.Application.name);
                    csvBuilder.AppendLine();
                    csvBuilder.AppendLine("Modes");
                    csvBuilder.AppendLine("Mode");
                    csvBuilder.AppendFormat("name" + delimiter + dataRoot.Application.Modes.Mode.name);
                    csvBuilder.AppendLine();
                    csvBuilder.AppendLine("Settings");

                    foreach (RendalorApplicationModesModeSetting setting in appSettings)
                    {
                        string settingValue = (setting.value.Length > 0 ? setting.value : "N/A");
                        csvBuilder.AppendFormat("{0}{1}{2}", setting.id, delimiter, settingValue);
                        csvBuilder.AppendLine();
                    }

                    csvBuilder.AppendLine();
                    csvBuilder.AppendLine("RFCalibration");
                    csvBuilder.AppendLine("DUTSetup");
                    foreach (RendalorApplicationModesModeDUTSetup setup in dutSetup)
                    {
                        csvBuilder.AppendFormat(string.Format("port{0}{1}", delimiter, setup.port));
                        csvBuilder.AppendLine();
                        csvBuilder.AppendFormat("calKitId" + delimiter + setup.calKitId);
                        csvBuilder.AppendLine();
                    }

                    csvBuilder.AppendLine();
                    csvBuilder.AppendLine("Ports");
                    foreach (RendalorApplicationModesModePort port in ports)
                    {
                        csvBuilder.AppendLine("Port");
                        csvBuilder.AppendFormat("name" + delimiter + port.name);
                        csvBuilder.AppendLine();
                        foreach (RendalorApplicationModesModePortSetting setting in port.Settings)
                        {
                            csvBuilder.AppendFormat(setting.id + delimiter + setting.value);
                            csvBuilder.AppendLine();
                        }
                    }
                }

                // Counts trace positions for GetTracePoints. It advances only inside the
                // measurement-data block, which runs either for every trace or for none.
                int index = 0;
                foreach (RendalorApplicationModesModeTrace trace in traces)
                {
                    if (options.SetupParameters)
                    {
                        csvBuilder.AppendLine();
                        // The "Traces" heading is written again before each trace, not once for
                        // the whole list.
                        csvBuilder.AppendLine("Traces");
                        csvBuilder.AppendLine("Trace");
                        csvBuilder.AppendFormat("name" + delimiter + trace.name);
                        csvBuilder.AppendLine();
                        csvBuilder.AppendLine("Scales");
                        foreach (RendalorApplicationModesModeTraceScale scale in trace.Scales)
                        {
                            csvBuilder.AppendFormat("Graph" + delimiter + scale.graph);
                            csvBuilder.AppendLine();
                            csvBuilder.AppendFormat(string.Format("Top{0}{1}", delimiter, scale.Top));
                            csvBuilder.AppendLine();
                            csvBuilder.AppendFormat(string.Format("Bottom{0}{1}", delimiter, scale.Bottom));
                            csvBuilder.AppendLine();
                            csvBuilder.AppendFormat("SmithChartScale" + delimiter + scale.SmithChartScale);
                            csvBuilder.AppendLine();
                        }

                        csvBuilder.AppendLine("Settings");
                        foreach (RendalorApplicationModesModeTraceSetting setting in trace.Settings)
                        {
                            csvBuilder.AppendFormat(setting.id + delimiter + setting.value);
                            csvBuilder.AppendLine();
                        }
                    }

                    // Markers are written from the XML tree, not from the MarkerSettings arrays,
                    // so sets of every domain are included.
                    if (options.DataMarkers)
                    {
                        csvBuilder.AppendLine();
                        csvBuilder.AppendLine("Markers");
                        foreach (RendalorApplicationModesModeTraceMarkers markers in trace.Markers)
                        {
                            csvBuilder.AppendLine("Domain" + delimiter + markers.Domain);
                            foreach (
                                RendalorApplicationModesModeTraceMarkersMarker marker in markers.Marker)
                            {

                                csvBuilder.AppendLine("Marker");
                                csvBuilder.AppendLine("Name" + delimiter + marker.name);
                                csvBuilder.AppendLine(string.Format("Initialized{0}{1}", delimiter, marker.Initialized));

                                foreach (
                                    RendalorApplicationModesModeTraceMarkersMarkerSetting setting in
                                        marker.Settings)
                                {
                                    csvBuilder.AppendFormat(setting.id + markerDelimiter + (setting.value));
                                    csvBuilder.AppendLine();
                                }
                            }
                        }
                    }

                    if (options.LimitLines)
                    {
                        // prefix is always the empty string, so each limit row starts with its
                        // field name.
                        csvBuilder.AppendLine();
                        csvBuilder.AppendLine("Limits");
                        string prefix = "";
                        // The domain row ends with a line break, so the first "Limit" heading
                        // starts on its own line.
                        csvBuilder.AppendFormat(prefix + "domain" + markerDelimiter + trace.Limits.domain);
                        csvBuilder.AppendLine();
                        foreach (RendalorApplicationModesModeTraceLimitsLimit limit in trace.Limits.Limit)
                        {
                            csvBuilder.AppendLine("Limit");

                            csvBuilder.AppendFormat(prefix + "graph" + markerDelimiter + limit.graph);
                            csvBuilder.AppendLine();

                            foreach (
                                RendalorApplicationModesModeTraceLimitsLimitLimitLineControl lineControl in
                                    limit.LimitLineControl)
                            {
                                csvBuilder.AppendLine("LimitLineControl");
                                csvBuilder.AppendFormat(prefix + "State" + markerDelimiter + lineControl.state);
                                csvBuilder.AppendLine();
                                csvBuilder.AppendFormat(prefix + "ActiveLineMode" + markerDelimiter +
                                                        lineControl.activeLineMode);
                                csvBuilder.AppendLine();
                                csvBuilder.AppendFormat(prefix + "Type" + markerDelimiter + lineControl.type);
                                csvBuilder.AppendLine();
                                csvBuilder.AppendFormat(prefix + "Criteria" + markerDelimiter + lineControl.criteria);
                                csvBuilder.AppendLine();
                                csvBuilder.AppendFormat(prefix + "Alarm" + markerDelimiter + lineControl.alarm);
                                csvBuilder.AppendLine();
                                csvBuilder.AppendFormat(prefix + "Message" + markerDelimiter + lineControl.message);
                                csvBuilder.AppendLine();
                                csvBuilder.AppendLine("Lines");
                                foreach (
                                    RendalorApplicationModesModeTraceLimitsLimitLimitLineControlLines lines in
                                        lineControl.Lines)
                                {
                                    prefix = "";
                                    csvBuilder.AppendFormat(prefix + "Mode" + markerDelimiter + lines.mode);
                                    csvBuilder.AppendLine();
                                    csvBuilder.AppendFormat(prefix + "Count" + markerDelimiter + lines.count);
                                    csvBuilder.AppendLine();

                                    // A Lines element without Line children still gets its Mode
                                    // and Count rows.
                                    if (lines.Line != null)
                                    {
                                        foreach (
                                            RendalorApplicationModesModeTraceLimitsLimitLimitLineControlLinesLine
                                                line in lines.Line)
                                        {
                                            prefix = "";
                                            csvBuilder.AppendLine("Line");
                                            // The X coordinates are written only when the file
                                            // marks them as specified, so a line can have two,
                                            // three or four rows.
                                            if (line.startXSpecified)
                                            {
                                                csvBuilder.AppendFormat(prefix + "StartX" + markerDelimiter +
                                                                        FormatNumber(line.startX));
                                                csvBuilder.AppendLine();
                                            }
                                            csvBuilder.AppendFormat(prefix + "StartY" + markerDelimiter +
                                                                    FormatNumber(line.startY));
                                            csvBuilder.AppendLine();
                                            if (line.stopXSpecified)
                                            {
                                                csvBuilder.AppendFormat(prefix + "StopX" + markerDelimiter +
                                                                        FormatNumber(line.stopX));
                                                csvBuilder.AppendLine();
                                            }
                                            csvBuilder.AppendFormat(prefix + "StopY" + markerDelimiter +
                                                                    FormatNumber(line.stopY));
                                            csvBuilder.AppendLine();
                                        }
                                    }
                                }
                            }
                        }
                    }

                    // The header columns are written in the same option order as the row values
                    // below, so each value falls under its heading.
                    if (options.MeasurementData)
                    {
                        csvBuilder.AppendLine();
                        csvBuilder.AppendLine("TraceData");
                        csvBuilder.AppendFormat("# Point");
                        
                        if (options.S11RealImag)
                        {
                            csvBuilder.AppendFormat(delimiter + "S11.real" + delimiter + "S11.imag");
                        }
                        if (options.S21RealImag)
                        {
                            csvBuilder.AppendFormat(delimiter + "S21.real" + delimiter + "S21.imag");
                        }
                        if (options.S11MagPhase)
                        {
                            csvBuilder.AppendFormat(delimiter + "S11.iDistReal" + delimiter + "S11.iDistImag");
                        }
                        if (options.S21MagPhase)
                        {
                            csvBuilder.AppendFormat(delimiter + "S11.iDistStepReal" + delimiter + "S11.iDistStepImag");
                        }
                        csvBuilder.AppendFormat(delimiter + "Frequency");    

                        csvBuilder.AppendLine();

                        
                        float[] tracePoints = GetTracePoints(index);
                        double[] freqPoints = FrequencyPoints;

                        double y1 = 0, y2 = 0, x1=0, y3=0, y4=0, x2 = 0, y5 = 0, y6 = 0;
                        double freq = 0;
                        // Point i reads floats 2i and 2i+1 and frequency i, so point 3 uses floats
                        // 6 and 7 and freqPoints[3]. A trace with fewer than twice
                        // TraceDisplayPointCount floats throws, the catch ends the export, and the
                        // rows written so far remain.
                        for (int pointIndex = 0; pointIndex < TraceDisplayPointCount; pointIndex++)
                        {
                            x1 = tracePoints[pointIndex*2];
                            y1 = tracePoints[pointIndex*2+1];
                            freq = freqPoints[pointIndex];

                            // Rows are labelled P_0, P_1 and so on, zero based.
                            csvBuilder.AppendFormat("P_" + pointIndex.ToString());

                            if (options.S11RealImag)
                            {
                                csvBuilder.AppendFormat(delimiter + FormatNumber(x1) + delimiter + FormatNumber(y1));
                            }
                            if (options.S21RealImag)
                            {
                                csvBuilder.AppendFormat(delimiter + FormatNumber(x2) + delimiter + FormatNumber(y2));
                            }
                            if (options.S11MagPhase)
                            {
                                csvBuilder.AppendFormat(delimiter + FormatNumber(y3) + delimiter + FormatNumber(y4));
                            }
                            if (options.S21MagPhase)
                            {
                                csvBuilder.AppendFormat(delimiter + FormatNumber(y5) + delimiter + FormatNumber(y6));
                            }

                            // Every row ends with the frequency column, whichever options are set.
                            csvBuilder.AppendFormat(delimiter + FormatNumber(freq));                            
                            csvBuilder.AppendLine();
                        }
                        index++;
                    }
                }
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex.ToString());
            }
            csvContent = csvBuilder.ToString();
            return csvContent;
        }

        #region Graph Settings
        /// <summary>
        /// Gets the max height of the graph (values defined by getGraphTop)
        /// </summary>
        /// <returns></returns>
        public double GetGraphTop(int traceIndex)
        {
            // Read as Single and widened to double, so the result carries only float precision.
            return this.GetTraceSetting<Single>(traceIndex, "GraphTop");
        }

        /// <summary>
        /// Gets the minimum height of the graph (values defined by GetGraphBottom)
        /// </summary>
        /// <returns></returns>
        public double GetGraphBottom(int traceIndex)
        {
            // Same conversion as GetGraphTop; throws KeyNotFoundException if the trace has no
            // GraphBottom setting.
            return this.GetTraceSetting<Single>(traceIndex, "GraphBottom");
        }

        /// <summary>
        /// Gets the max height of a graph of a particular type (for SiteMaster). 
        /// </summary>
        /// <param name="type">The graph type whose scale is read</param>
        /// <returns>The scaling value for the trace</returns>
        /// <remarks>
        /// This is opposed to the graph 1 or graph 2 returned by
        /// GetGraphBottom/GetGraphTop
        /// </remarks>

        public double GetGraphTop(int traceIndex, GraphType type)
        {
            // GetKey looks the GraphType up in the reverse map, giving the file's graph string
            // (LogMag gives "MLOG"). An enum value with no entry, or a trace with no scale for
            // that string, throws KeyNotFoundException.
            string key = graphTypeEnumMap.GetKey(type);

            RendalorApplicationModesModeTraceScale setting = (RendalorApplicationModesModeTraceScale)traceScales[traceIndex][key];
            return setting.Top;
        }

        /// <summary>
        /// Sets the max height of a graph of a particular type (for SiteMaster). 
        /// This function also stores the value in the GraphTop trace setting
        /// </summary>
        /// <param name="type">The graph type whose scale is set</param>
        /// <param name="topValue">The height of the top of the graph</param>
        /// <remarks>
        /// This is opposed to the graph 1 or graph 2 returned by
        /// GetGraphTop/GetGraphBottom
        /// </remarks>

        public void SetGraphTop(int traceIndex, GraphType type, double topValue)
        {
            // Writes the scale node's Top and the trace's GraphTop setting together, so both forms
            // of the top value stay equal in the saved XML.
            string key = graphTypeEnumMap.GetKey(type);

            RendalorApplicationModesModeTraceScale setting = (RendalorApplicationModesModeTraceScale)traceScales[traceIndex][key];
            
            setting.Top = topValue;
            this.SetTraceSetting<double>(traceIndex, "GraphTop", topValue);
        }

        /// <summary>
        /// Gets the minimum of the scale for a particular graph type (for SiteMaster)
        /// </summary>
        /// <param name="type">The graph type whose scale is read</param>
        /// <returns>The scaling value for the trace</returns>
        /// <remarks>
        /// This is opposed to the graph 1 or graph 2 returned by
        /// GetGraphTop/GetGraphBottom
        /// </remarks>
        public double GetGraphBottom(int traceIndex, GraphType type)
        {
            // Same lookup rules as GetGraphTop(int, GraphType).
            string key = graphTypeEnumMap.GetKey(type);
            RendalorApplicationModesModeTraceScale setting = (RendalorApplicationModesModeTraceScale)traceScales[traceIndex][key];
            
            return setting.Bottom;
        }

        /// <summary>
        /// Sets the minimum of the scale for a particular graph type (for SiteMaster)
        /// </summary>
        /// <param name="type">The graph type whose scale is set</param>
        /// <param name="bottomValue">The height of the bottom of graph</param>
        /// <remarks>
        /// This is opposed to the graph 1 or graph 2 returned by
        /// GetGraphTop/GetGraphBottom
        /// </remarks>
        public void SetGraphBottom(int traceIndex, GraphType type, double bottomValue)
        {
            // Keeps the scale node's Bottom and the GraphBottom trace setting equal, as
            // SetGraphTop does for the top.
            string key = graphTypeEnumMap.GetKey(type);
            RendalorApplicationModesModeTraceScale setting = (RendalorApplicationModesModeTraceScale)traceScales[traceIndex][key];
            setting.Bottom = bottomValue;
            this.SetTraceSetting<double>(traceIndex, "GraphBottom", bottomValue);
        }

        /// <summary>
        /// Calculates the reference or resolution line for the graph.
        /// It is equal to (top + 10dB) / scale for top, 
        /// and (bottom - 10dB) / scale for bottom (scale = 1)
        /// </summary>
        /// <param name="param">The parameter (used to obtain top/bottom) (GraphTop or GraphBottom)</param>
        /// <param name="scale">For VNA, this is 1. For SiteMaster it is user defined</param>
        /// <param name="topCalc">
        /// If this is topCalc, add 10, if it is bottom, subtract
        /// </param>
        /// <returns>The reference/resolution line for the trace</returns>
        private double CalRefResLine(string param, double scale, int traceNum, bool topCalc)
        {
            // The scale is looked up by graph string and trace position, so a trace without a
            // scale for its own graph type throws KeyNotFoundException here.
            RendalorApplicationModesModeTraceScale setting = (RendalorApplicationModesModeTraceScale) traceScales[traceNum][param];
            double top = 0;
            double graphScale = 0;
            double offset = 0;

            double value;
            if (topCalc)
            {
                value = top + (10 - offset) * graphScale;
            }
            else
            {
                value = top - offset * graphScale;
            }
            // The caller's scale divides the result; both VNA callers pass 1.
            value = value / scale;
            return value;
        }
        #endregion //Graph Settings

        public double VNAGraphTop(int traceIndex)
        {
            // Uses the trace's own graph string as the scale key, with a scale of 1.
            return CalRefResLine(GetInternalGraphType(traceIndex), 1, traceIndex, true);
        }
        public double VNAGraphBottom(int traceIndex)
        {
            return CalRefResLine(GetInternalGraphType(traceIndex), 1, traceIndex, false);
        }

        #region Private Fields


        /// <summary>
        /// Shared by the data read and the CSV writer.
        /// </summary>
        private double[] freqPoints;
        /// <summary>
        /// en-US with user overrides disabled, so FormatNumber's output does not change with local
        /// settings.
        /// </summary>
        private NumberFormatInfo nfi = new CultureInfo("en-US", false).NumberFormat;

        // Graph types used between the SiteMaster and FieldMaster
        private
            BidirectionalDictionary<string, GraphType>
            graphTypeEnumMap = new BidirectionalDictionary<string, GraphType>
                                   {
                                       {"MLOG", GraphType.LogMag},
                                       {"SWR", GraphType.SWR},
                                       {"PHAS", GraphType.Phase},
                                       {"SMIT", GraphType.Smith},
                                       {"ISM", GraphType.InverseSmith},
                                       {"GDEL", GraphType.GroupDelay},
                                       {"PLOG", GraphType.LogPolar},
                                       {"REAL", GraphType.Real},
                                       {"IMAG", GraphType.Imaginary},
                                       {"RIMP", GraphType.RealImp},
                                       {"IIMP", GraphType.ImaginaryImp},
                                       {"ML/2", GraphType.LogMag2},
                                       {"PLIN", GraphType.LinearPolar},
                                       {"UWPH", GraphType.UnwrappedPhase},
                                       {"MLIN", GraphType.LinearMag},
                                       {"ZMAG", GraphType.ZMagnitude},
                                       {"RLOS", GraphType.ReturnLoss},
                                       {"CLOS", GraphType.CableLoss},
                                       {"DTFR", GraphType.DTFReturnLoss},
                                       {"DTFS", GraphType.DistSWR},
                                   };

        /// <summary>
        /// Only measurements whose checked traces all map to one of these types pass
        /// IsSupportedMeasurement; Unknown is not in the set.
        /// </summary>
        private HashSet<GraphType> supportedMeas = new HashSet<GraphType>()
        {
            GraphType.SWR, GraphType.CableLoss, GraphType.ReturnLoss, GraphType.DistSWR, 
            GraphType.DTFReturnLoss, GraphType.Phase, GraphType.Smith
        };
      
        /// <summary>
        /// Turns a calibration code into the label appended after "On" in MeasurementSummary; codes
        /// not listed add no label.
        /// </summary>
        private Dictionary<string, string> calibrationTypeMap = new Dictionary<string, string>
                                                                    {
                                                                        {"RFP1", "OSL"},
                                                                        {
                                                                            "RRP1",
                                                                            "Reflection Response"
                                                                        },
                                                                        {"ES2P", "OSL+Trans(USB Sen)"},
                                                                        {"TRES", "Trans(USB Sen)"},
                                                                        {"FP2P", "OSL+Trans(Port 2)"},
                                                                        {"TRFP", "Trans(Port 2)"}
                                                                    };

        /// <summary>
        /// Filled by ReadLimits, at most one control per trace, and read by position through
        /// GetLimits.
        /// </summary>
        private List<LimitLineControl> limits = new List<LimitLineControl>();

        /// <summary>
        /// Turns the file's application id into ApplicationID; only these three ids are accepted by
        /// the Application property.
        /// </summary>
        Dictionary<string, Raptor.ApplicationID> appIdMapping = new Dictionary<string, ApplicationID>
                                                                    {
                                                                        {
                                                                            "CAA",
                                                                            Raptor.ApplicationID.SiteMasterCAA
                                                                        },
                                                                        {
                                                                            "VNA",
                                                                            Raptor.ApplicationID.SiteMasterVNA
                                                                        },
                                                                        {
                                                                            "CAAUSB",
                                                                            Raptor.ApplicationID.FieldMasterCAA
                                                                        },
                                                                    };

        /// <summary>
        /// Read both ways: GetValue turns the stored string into DistanceUnits for the getter, and
        /// GetKey turns the enum back into its string for the setter. This works because
        /// BidirectionalDictionary's Add, which the initialiser calls, also fills the inverted map.
        /// </summary>
        BidirectionalDictionary<string, Raptor.DistanceUnits> unitMapping = new
        BidirectionalDictionary<string, DistanceUnits>
            {
                { "MET", Raptor.DistanceUnits.Meter },
                { "FEET", Raptor.DistanceUnits.Feet },
            };

        /// <summary>
        /// Built from the same domain constants used for markers, so GetTraceDomain and
        /// GetMarkerSettings read the same TraceDomain strings.
        /// </summary>
        BidirectionalDictionary<string, Raptor.TraceDomain> traceDomainMapping = new BidirectionalDictionary<string,TraceDomain>
            {
                { RaptorDataAdapter.RaptorTraceDomainFrequency, TraceDomain.Frequency },
                { RaptorDataAdapter.RaptorTraceDomainDistance, TraceDomain.Distance },
            };
      
        /// <summary>
        /// Metadata per application, returned by TraceInfo and passed into each DualGraphSnapshot;
        /// SiteMasterVNA has no entry.
        /// </summary>
        private Dictionary<Raptor.ApplicationID, Raptor.TraceMetaData> traceMetaInfo
            = new Dictionary<Raptor.ApplicationID, TraceMetaData>
                {
                    {
                        Raptor.ApplicationID.SiteMasterCAA,
                        new Raptor.TraceMetaData("SMCAA", "smcaa",
                                                 "Site Master Cable & Antenna Analyzer")
                    },
                    {
                        Raptor.ApplicationID.FieldMasterCAA,
                        new Raptor.TraceMetaData("FMCAAUSB", "fmcaausb",
                                                 "Field Master Cable & Antenna Analyzer")
                    }
                };

        #endregion
    }
}
