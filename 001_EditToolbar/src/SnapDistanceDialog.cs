/*
 * Binds the shared tolerance dialog to a snap environment: setting SnapEnvironment loads its
 * current SnapTolerance into the text box, and WriteTolerance parses the entered text and stores
 * it back.
 */
using System;
using System.Globalization;
using ESRI.ArcGIS.Editor;

namespace EditToolbar {
    /// <summary>
    /// Modeless dialog for the snap tolerance; the command sets SnapEnvironment before showing it.
    /// </summary>
    public class SnapDistanceDialog : ToleranceDialog {
        private ISnapEnvironment snapEnv;

        public SnapDistanceDialog() : base("Snap Distance", "Snap tolerance:") {
        }

        /// <summary>The snap environment whose SnapTolerance is edited.</summary>
        public ISnapEnvironment SnapEnvironment {
            get {
                return snapEnv;
            }
            set {
                snapEnv = value;
                textBoxTolerance.Text = snapEnv == null ? "" : snapEnv.SnapTolerance.ToString(CultureInfo.CurrentCulture);
            }
        }

        protected override bool WriteTolerance(string text) {
            double tolerance;
            // Parsed with the current culture, the same culture the setter used to format the
            // value, so a comma decimal separator round-trips.
            if(!Double.TryParse(text, NumberStyles.Float, CultureInfo.CurrentCulture, out tolerance)){
                return Refuse("Please enter a number.");
            }
            // With no snap environment set, a valid number is accepted but stored nowhere.
            if(snapEnv != null){
                snapEnv.SnapTolerance = tolerance;
            }
            return true;
        }
    }
}
