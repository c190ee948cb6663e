/*
 * Reads and writes the annotation fields of one Appendix node. Text getters return an empty string
 * when an element or its value is absent. Setters create the missing element first, so each change
 * lands in the node that is serialized. Overlay reads never create anything, while overlay writes
 * grow and fill the array through Slot.
 */
using SMCAA;

namespace Raptor
{
    /// <summary>
    /// Title, subtitle, operator, tower and overlay slots of a measurement; writes go to the
    /// Appendix node, so SaveAs keeps them.
    /// </summary>
    public class AppendixInfo
    {
        private readonly Appendix appendix;

        public AppendixInfo(Appendix appendix)
        {
            this.appendix = appendix;
        }

        public string Title
        {
            get { return appendix.Title?.value ?? string.Empty; }
            // ??= stores a fresh element on the Appendix before the value is set, so writing to a
            // file without a Title adds one; setting null keeps the element, and it reads back as
            // an empty string.
            set { (appendix.Title ??= new AppendixTitle()).value = value; }
        }

        public string Subtitle
        {
            get { return appendix.SubTitle?.value ?? string.Empty; }
            set { (appendix.SubTitle ??= new AppendixSubTitle()).value = value; }
        }

        public string OperatorName
        {
            get { return appendix.Operator?.value ?? string.Empty; }
            set { (appendix.Operator ??= new AppendixOperator()).value = value; }
        }

        public string Tower
        {
            get { return appendix.Tower?.value ?? string.Empty; }
            set { (appendix.Tower ??= new AppendixTower()).value = value; }
        }

        /// <summary>False for a slot the file does not hold.</summary>
        public bool IsOverlayShown(int index)
        {
            return Slot(index, false)?.shown ?? false;
        }

        public string GetOverlayValue(int index)
        {
            return Slot(index, false)?.value ?? string.Empty;
        }

        public void SetOverlayValue(int index, string value)
        {
            Slot(index, true).value = value;
        }

        public void ShowOverlay(int index, bool show)
        {
            Slot(index, true).shown = show;
        }

        /// <summary>The overlay slot; with create, the Constants.MaxOverlays slots are made as needed.</summary>
        private AppendixOverlay Slot(int index, bool create)
        {
            var overlays = appendix.Overlays;
            // An array too short for index is replaced by one of length max(index + 1,
            // Constants.MaxOverlays), with the old slots copied in; e.g. two slots and index 5
            // give at least six. Every null slot is then filled, not only index, so after any
            // write the whole array holds objects.
            if (create)
            {
                if (overlays == null || overlays.Length <= index)
                {
                    var grown = new AppendixOverlay[System.Math.Max(index + 1, Constants.MaxOverlays)];
                    overlays?.CopyTo(grown, 0);
                    appendix.Overlays = overlays = grown;
                }
                for (int i = 0; i < overlays.Length; i++)
                {
                    overlays[i] ??= new AppendixOverlay();
                }
                return overlays[index];
            }
            // A negative or out-of-range index, or no array at all, gives null, which the callers
            // turn into false or an empty string.
            return overlays != null && index >= 0 && index < overlays.Length ? overlays[index] : null;
        }
    }
}
