using System;
using System.Globalization;
using ESRI.ArcGIS.Editor;

namespace EditToolbar {
    /// <summary>
    /// Modeless dialog for the sticky move tolerance; the command sets EditProps before showing it.
    /// </summary>
    public class StickyMoveTolDialog : ToleranceDialog {
        private IEditProperties2 editProps;

        public StickyMoveTolDialog() : base("Sticky Move Tolerance", "Tolerance (pixels):") {
        }

        /// <summary>The editor properties whose StickyMoveTolerance (in pixels) is edited.</summary>
        public IEditProperties2 EditProps {
            get {
                return editProps;
            }
            set {
                editProps = value;
                textBoxTolerance.Text = editProps == null ? "" : editProps.StickyMoveTolerance.ToString(CultureInfo.CurrentCulture);
            }
        }

        protected override bool WriteTolerance(string text) {
            int tolerance;
            if(!Int32.TryParse(text, NumberStyles.Integer, CultureInfo.CurrentCulture, out tolerance)){
                return Refuse("Please enter a whole number.");
            }
            if(editProps != null){
                editProps.StickyMoveTolerance = tolerance;
            }
            return true;
        }
    }
}
