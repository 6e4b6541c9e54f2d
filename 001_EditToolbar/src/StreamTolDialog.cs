using System;
using System.Globalization;
using ESRI.ArcGIS.Editor;

namespace EditToolbar {
    /// <summary>
    /// Modeless dialog for the stream mode tolerance; the command sets EditProps before showing it.
    /// </summary>
    public class StreamTolDialog : ToleranceDialog {
        private IEditProperties editProps;

        public StreamTolDialog() : base("Stream Tolerance", "Tolerance (map units):") {
        }

        /// <summary>The editor properties whose StreamTolerance (in map units) is edited; may be null.</summary>
        public IEditProperties EditProps {
            get {
                return editProps;
            }
            set {
                editProps = value;
                textBoxTolerance.Text = editProps == null ? "" : editProps.StreamTolerance.ToString(CultureInfo.CurrentCulture);
            }
        }

        protected override bool WriteTolerance(string text) {
            double tolerance;
            if(!Double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, out tolerance)){
                return Refuse("Please enter a number.");
            }
            if(editProps != null){
                editProps.StreamTolerance = tolerance;
            }
            return true;
        }
    }
}
