/*
 * Wraps one marker's XML node and its id/value Setting list. Most properties map to a setting id
 * and go through GetValue or SetValue, which convert between typed values and stored text using
 * the invariant culture. Nothing is cached, so two wrappers of the same node see each other's
 * changes. Initialized reads the node's attribute, and GraphType asks the adapter by trace name.
 */
using System;
using System.Globalization;
using System.Linq;
using SMCAA;

namespace Raptor
{
    /// <summary>
    /// One marker of a trace. Reads and writes go to the marker's XML node, so SaveAs keeps
    /// every change.
    /// </summary>
    public class MarkerSettings
    {
        public enum MarkerType
        {
            NORMAL,
            DELTA
        }

        private const string StateId = "MarkerState";
        private const string ModeId = "MarkerMode";
        private const string PositionId = "MarkerPosition";
        private const string DisplayPositionId = "MarkerDisplayPosition";
        private const string YValueId = "MarkerYValue";
        private const string DisplayYValueId = "MarkerDisplayYValue";
        private const string NormalMode = "NORM";
        private const string DeltaMode = "DELT";

        /// <summary>
        /// The marker node of the loaded file; its Settings may be null until SetValue adds the
        /// first setting.
        /// </summary>
        private RendalorApplicationModesModeTraceMarkersMarker node;
        private string traceName;
        private RaptorDataAdapter adapter;

        private MarkerSettings()
        {
        }

        public static MarkerSettings CreateFrom(RendalorApplicationModesModeTraceMarkersMarker marker, string traceName, RaptorDataAdapter adapter)
        {
            return new MarkerSettings { node = marker, traceName = traceName, adapter = adapter };
        }

        /// <summary>
        /// Value of a marker setting; "0"/"1" read as booleans. A missing setting gives T's default.
        /// </summary>
        public T GetValue<T>(string settingId)
        {
            var setting = Find(settingId);
            if (setting == null || setting.value == null)
            {
                return default(T);
            }
            // Checked before Convert.ChangeType so that stored 0 and 1 read as bool; text such as
            // True still goes through the conversion.
            if (typeof(T) == typeof(bool) && (setting.value == "0" || setting.value == "1"))
            {
                return (T)(object)(setting.value == "1");
            }
            // The invariant culture keeps a dot as the decimal separator, so 2.5E9 reads as
            // 2500000000 on any locale; text that does not convert throws.
            return (T)Convert.ChangeType(setting.value, typeof(T), CultureInfo.InvariantCulture);
        }

        /// <summary>Writes a marker setting, adding it to the node when the file lacks it.</summary>
        private void SetValue<T>(string settingId, T value)
        {
            var setting = Find(settingId);
            if (setting == null)
            {
                setting = new RendalorApplicationModesModeTraceMarkersMarkerSetting { id = settingId };
                // The setting array is rebuilt with the new entry last, so existing settings keep
                // their order.
                var list = (node.Settings ?? new RendalorApplicationModesModeTraceMarkersMarkerSetting[0]).ToList();
                list.Add(setting);
                node.Settings = list.ToArray();
            }
            // Bools are written as 1 and 0, which GetValue reads back; other values use
            // invariant-culture text.
            setting.value = value is bool b ? (b ? "1" : "0") : Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        private RendalorApplicationModesModeTraceMarkersMarkerSetting Find(string settingId)
        {
            return node.Settings?.FirstOrDefault(s => s.id == settingId);
        }

        public double Position
        {
            // A missing position reads as 0.0, the double default.
            get { return GetValue<double>(PositionId); }
            set { SetValue(PositionId, value); }
        }

        public double DisplayPosition
        {
            get { return GetValue<double>(DisplayPositionId); }
            set { SetValue(DisplayPositionId, value); }
        }

        public string YValue
        {
            get { return GetValue<string>(YValueId); }
            set { SetValue(YValueId, value); }
        }

        public string DisplayYValue
        {
            get { return GetValue<string>(DisplayYValueId); }
            set { SetValue(DisplayYValueId, value); }
        }

        /// <summary>The marker's on/off state (MarkerState).</summary>
        public bool Enabled
        {
            // A missing MarkerState reads as false, so a marker without it counts as off.
            get { return GetValue<bool>(StateId); }
            set { SetValue(StateId, value); }
        }

        public bool IsOn
        {
            get { return Enabled; }
        }

        public bool Initialized
        {
            get { return node.Initialized; }
            // Stored as an attribute of the marker node, not in its setting list.
            set { node.Initialized = value; }
        }

        /// <summary>MarkerMode "DELT" is a delta marker; any other mode is a normal one.</summary>
        public MarkerType Type
        {
            // A missing MarkerMode gives null, which reads as NORMAL; the setter writes only NORM
            // or DELT.
            get { return GetValue<string>(ModeId) == DeltaMode ? MarkerType.DELTA : MarkerType.NORMAL; }
            set { SetValue(ModeId, value == MarkerType.DELTA ? DeltaMode : NormalMode); }
        }

        public bool IsDelta
        {
            get { return Type == MarkerType.DELTA; }
        }

        public bool IsNormal
        {
            get { return Type == MarkerType.NORMAL; }
        }

        /// <summary>Graph type of the trace the marker belongs to.</summary>
        public GraphType GraphType
        {
            // Asked of the adapter on every read, not stored.
            get { return adapter.GetGraphType(traceName); }
        }
    }
}
