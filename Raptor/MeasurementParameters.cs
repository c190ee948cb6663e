/*
 * Holds one set of instrument and sweep settings as read-only values, all assigned once by the
 * constructor and unchanged afterwards. The only derived value is FormattedOptionsString, which
 * rebuilds the slash-separated InstalledOptions text as a comma-separated list of integers each
 * time it is read.
 */
namespace Raptor {
    public class MeasurementParameters {
        public string CalibrationStatus {
            get;
        }

        public int DataPointCount {
            get;
        }

        public string RfImmunity {
            get;
        }

        public float SmoothingPercent {
            get;
        }

        public string InstrumentModel {
            get;
        }

        public string InstalledOptions {
            get;
        }

        public string SerialNumber {
            get;
        }

        public string BaseVer {
            get;
        }

        public string Date {
            get;
        }

        public string DeviceName {
            get;
        }

        public bool AveragingState {
            get;
        }

        public int SweepCountForAveraging {
            get;
        }

        public int AveragingFactor {
            get;
        }

        public double StartFrequency {
            get;
        }

        public double StopFrequency {
            get;
        }

        public double CableLoss {
            get;
        }

        public double PropagationVelocity {
            get;
        }

        public double DistanceResolution {
            get;
        }

        public string PortSourcePowerRange {
            get;
        }

        /// <summary>
        /// Computed fresh on every read, for example "01/2/30" gives "1,2,30". An empty
        /// InstalledOptions splits to one empty segment, which makes int.Parse throw a
        /// FormatException, and a null one throws before splitting.
        /// </summary>
        public string FormattedOptionsString {
            get {
                string outputString = string.Empty;
                string[] optionsString = InstalledOptions.Split('/');

                int i = 0;
                foreach (string opt in optionsString) {
                    // Parsing and reprinting normalises each segment, so leading zeros, a plus
                    // sign and surrounding spaces are dropped, while any non-numeric segment
                    // throws.
                    int inputInt = int.Parse(opt);
                    outputString += inputInt.ToString();

                    // The index check puts commas only between entries, so a single option yields
                    // no comma at all.
                    if (i < optionsString.Length - 1) {
                        outputString += ",";
                    }

                    i++;
                }

                return outputString;
            }
        }

        /// <summary>
        /// Every argument is stored as given, with no validation. The parameter order differs from
        /// the property order, so callers must match positions carefully, and options is kept raw
        /// for FormattedOptionsString to parse later.
        /// </summary>
        public MeasurementParameters(double startFrequency, double stopFrequency, string calStatus, int dataPointCount, string rfImmunity, float smoothingPC, string instrumentModel, string options, string serialNumber, string baseVer, string date, string deviceName, bool averagingState, int sweepCountForAveraging, int averagingFactor, double cableLoss, double propVel, double distanceResolution, string portSourcePowerRange) {
            StartFrequency = startFrequency;
            StopFrequency = stopFrequency;
            CalibrationStatus = calStatus;
            DataPointCount = dataPointCount;
            SerialNumber = serialNumber;
            BaseVer = baseVer;
            Date = date;
            DeviceName = deviceName;
            InstalledOptions = options;
            RfImmunity = rfImmunity;
            SmoothingPercent = smoothingPC;
            InstrumentModel = instrumentModel;
            SweepCountForAveraging = sweepCountForAveraging;
            AveragingFactor = averagingFactor;
            AveragingState = averagingState;
            CableLoss = cableLoss;
            PropagationVelocity = propVel;
            DistanceResolution = distanceResolution;
            PortSourcePowerRange = portSourcePowerRange;
        }
    }
}
