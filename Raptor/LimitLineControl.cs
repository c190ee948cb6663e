/*
 * Edits the UPPER and LOWER LimitLineControl entries of one Limit node in place. Control finds an
 * entry by type, ignoring case, and Lines finds the Lines set of a mode. With create, both append
 * what is missing, so setters work on files that lack the entries, while getters return empty or
 * false. ReadPoints and WritePoints convert between line segments and the flat point list, and
 * startX and stopX supply x for lines stored without it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using SMCAA;

namespace Raptor
{
    /// <summary>
    /// The upper and lower limit lines of one trace's graph. Point lists are flat x, y, x, y, ...
    /// nodes; setting a list or a show flag rewrites the XML nodes, so SaveAs keeps it.
    /// A single line without x in the file spans the sweep's start to stop.
    /// </summary>
    public class LimitLineControl
    {
        public enum LineMode
        {
            Single,
            Segments
        }

        private const string Upper = "UPPER";
        private const string Lower = "LOWER";
        private const string SingleMode = "SINGLE";
        private const string SegmentedMode = "SEGMENTED";

        /// <summary>
        /// The Limit node being edited; every property reads and writes it directly.
        /// </summary>
        private RendalorApplicationModesModeTraceLimitsLimit node;
        /// <summary>
        /// Sweep start and stop from CreateFrom, used only in place of an x value the file leaves
        /// out.
        /// </summary>
        private double startX;
        private double stopX;

        private LimitLineControl()
        {
        }

        public static LimitLineControl CreateFrom(RendalorApplicationModesModeTraceLimitsLimit limit, string graphType, double startFrequency, double stopFrequency)
        {
            return new LimitLineControl { node = limit, startX = startFrequency, stopX = stopFrequency };
        }

        /// <summary>The upper limit's line mode (the lower one's when the file has no upper limit).</summary>
        public LineMode ActiveLineMode
        {
            // A file with neither control, or a control with no activeLineMode, reads as Single.
            get { return ModeOf((Control(Upper, false) ?? Control(Lower, false))?.activeLineMode); }
        }

        public List<double> UpperSingleLimitPoints
        {
            get { return ReadPoints(Upper, LineMode.Single); }
            set { WritePoints(Upper, LineMode.Single, value); }
        }

        public List<double> LowerSingleLimitPoints
        {
            get { return ReadPoints(Lower, LineMode.Single); }
            set { WritePoints(Lower, LineMode.Single, value); }
        }

        public List<double> UpperSegmentedLimitPoints
        {
            get { return ReadPoints(Upper, LineMode.Segments); }
            set { WritePoints(Upper, LineMode.Segments, value); }
        }

        public List<double> LowerSegmentedLimitPoints
        {
            get { return ReadPoints(Lower, LineMode.Segments); }
            set { WritePoints(Lower, LineMode.Segments, value); }
        }

        public bool SingleUpperLimitsEnabled
        {
            get { return IsEnabled(Upper, LineMode.Single); }
        }

        public bool SingleLowerLimitsEnabled
        {
            get { return IsEnabled(Lower, LineMode.Single); }
        }

        public bool SegmentedUpperLimitsEnabled
        {
            get { return IsEnabled(Upper, LineMode.Segments); }
        }

        public bool SegmentedLowerLimitsEnabled
        {
            get { return IsEnabled(Lower, LineMode.Segments); }
        }

        public bool ShowUpperLimit
        {
            get { return IsOn(Control(Upper, false)); }
            // When the type is missing, an OFF control in SINGLE mode is added first, then ON or
            // OFF is written; the getter also accepts 1 and any letter case.
            set { Control(Upper, true).state = value ? "ON" : "OFF"; }
        }

        public bool ShowLowerLimit
        {
            get { return IsOn(Control(Lower, false)); }
            set { Control(Lower, true).state = value ? "ON" : "OFF"; }
        }

        private static LineMode ModeOf(string mode)
        {
            // Only the prefix counts: SEG, Seg or SEGMENTED give Segments; null, empty or any
            // other text falls back to Single.
            return mode != null && mode.StartsWith("SEG", StringComparison.OrdinalIgnoreCase) ? LineMode.Segments : LineMode.Single;
        }

        private static bool IsOn(RendalorApplicationModesModeTraceLimitsLimitLimitLineControl control)
        {
            return control != null && (string.Equals(control.state, "ON", StringComparison.OrdinalIgnoreCase) || control.state == "1");
        }

        private bool IsEnabled(string type, LineMode mode)
        {
            var control = Control(type, false);
            // IsOn is false for a null control, so the && stops before activeLineMode is read.
            return IsOn(control) && ModeOf(control.activeLineMode) == mode;
        }

        private RendalorApplicationModesModeTraceLimitsLimitLimitLineControl Control(string type, bool create)
        {
            var control = node.LimitLineControl?.FirstOrDefault(c => string.Equals(c.type, type, StringComparison.OrdinalIgnoreCase));
            if (control == null && create)
            {
                control = new RendalorApplicationModesModeTraceLimitsLimitLimitLineControl { type = type, state = "OFF", activeLineMode = SingleMode };
                // Arrays cannot grow, so a new array with the control appended replaces the old
                // one; an absent array counts as empty.
                node.LimitLineControl = (node.LimitLineControl ?? new RendalorApplicationModesModeTraceLimitsLimitLimitLineControl[0]).Concat(new[] { control }).ToArray();
            }
            return control;
        }

        private RendalorApplicationModesModeTraceLimitsLimitLimitLineControlLines Lines(string type, LineMode mode, bool create)
        {
            var control = Control(type, create);
            // Sets are matched through ModeOf, so a stored mode such as Seg counts as Segments.
            var lines = control?.Lines?.FirstOrDefault(l => ModeOf(l.mode) == mode);
            if (lines == null && create)
            {
                lines = new RendalorApplicationModesModeTraceLimitsLimitLimitLineControlLines { mode = mode == LineMode.Single ? SingleMode : SegmentedMode };
                control.Lines = (control.Lines ?? new RendalorApplicationModesModeTraceLimitsLimitLimitLineControlLines[0]).Concat(new[] { lines }).ToArray();
            }
            return lines;
        }

        /// <summary>Nodes: each line's start, then the last line's stop.</summary>
        private List<double> ReadPoints(string type, LineMode mode)
        {
            var points = new List<double>();
            var lines = Lines(type, mode, false)?.Line;
            if (lines == null || lines.Length == 0)
            {
                return points;
            }
            foreach (var line in lines)
            {
                // Example: lines (startX 0, startY -20, stopX 10) and (10, -20, 20, stopY -15)
                // give 0, -20, 10, -20, 20, -15. The stop of every line but the last is not read,
                // so a gap between one stop and the next start does not show.
                points.Add(line.startXSpecified ? line.startX : startX);
                points.Add(line.startY);
            }
            var last = lines[lines.Length - 1];
            points.Add(last.stopXSpecified ? last.stopX : stopX);
            points.Add(last.stopY);
            return points;
        }

        /// <summary>One line between each two neighbouring nodes, each with its x.</summary>
        private void WritePoints(string type, LineMode mode, List<double> points)
        {
            var lines = Lines(type, mode, true);
            var result = new List<RendalorApplicationModesModeTraceLimitsLimitLimitLineControlLinesLine>();
            // i + 3 < Count needs four values per line and steps by two, so neighbouring lines
            // share a node. Six values make two lines and four make one; fewer than four make
            // none, and a trailing odd value is ignored.
            for (int i = 0; i + 3 < points.Count; i += 2)
            {
                // Every written line has both x values marked specified, single mode included, and
                // ids run 0, 1, 2 in order.
                result.Add(new RendalorApplicationModesModeTraceLimitsLimitLimitLineControlLinesLine
                {
                    id = (byte)result.Count,
                    startX = points[i], startXSpecified = true, startY = points[i + 1],
                    stopX = points[i + 2], stopXSpecified = true, stopY = points[i + 3],
                });
            }
            // The old lines are replaced entirely, and count is kept equal to their number.
            lines.Line = result.ToArray();
            lines.count = result.Count;
        }
    }
}
