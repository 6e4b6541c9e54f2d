/*
 * Converts a typed area and a chosen unit into square meters; the caller reads the public fields
 * minSizeSqMeters and textualDescription after the dialog returns OK. unitNames and unitSqMeters
 * are parallel arrays, and unitNames also fills the unit list, so one list index picks both the
 * label and the factor. A number that fails to parse keeps the dialog open.
 */
using System;
using System.Globalization;
using System.Windows.Forms;

namespace EditToolbar {
    /// <summary>
    /// Asks for the smallest polygon area the minimum-size check accepts. The size is typed as
    /// a number with a unit; on OK it is given back in square meters and as text such as
    /// "1 acres".
    /// </summary>
    public class MinimumSizePolygonDialog : System.Windows.Forms.Form {
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox textBoxSize;
        private System.Windows.Forms.ComboBox comboBoxUnits;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.Button buttonCancel;

        // Square meters in one of each unit, in the order of the unit list.
        private static readonly string[] unitNames = { "acres", "hectares", "square meters" };
        private static readonly double[] unitSqMeters = { 4046.8564224, 10000.0, 1.0 };

        /// <summary>The minimum size in square meters, set when the user presses OK.</summary>
        public double minSizeSqMeters;
        /// <summary>The minimum size as the user entered it, for example "1 acres".</summary>
        public string textualDescription;

        public MinimumSizePolygonDialog() {
            InitializeComponent();
        }

        #region Windows Form Designer generated code
        private void InitializeComponent() {
            this.label1 = new System.Windows.Forms.Label();
            this.textBoxSize = new System.Windows.Forms.TextBox();
            this.comboBoxUnits = new System.Windows.Forms.ComboBox();
            this.buttonOK = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(264, 16);
            this.label1.Text = "Find polygons smaller than:";
            // 
            // textBoxSize
            // 
            this.textBoxSize.Location = new System.Drawing.Point(8, 32);
            this.textBoxSize.Name = "textBoxSize";
            this.textBoxSize.Size = new System.Drawing.Size(120, 20);
            this.textBoxSize.TabIndex = 0;
            this.textBoxSize.Text = "1";
            // 
            // comboBoxUnits
            // 
            this.comboBoxUnits.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxUnits.Items.AddRange(unitNames);
            this.comboBoxUnits.Location = new System.Drawing.Point(136, 32);
            this.comboBoxUnits.Name = "comboBoxUnits";
            this.comboBoxUnits.Size = new System.Drawing.Size(136, 21);
            this.comboBoxUnits.TabIndex = 1;
            this.comboBoxUnits.SelectedIndex = 0;
            // 
            // buttonOK
            // 
            this.buttonOK.Location = new System.Drawing.Point(116, 64);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.TabIndex = 2;
            this.buttonOK.Text = "OK";
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // buttonCancel
            // 
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.Location = new System.Drawing.Point(197, 64);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 3;
            this.buttonCancel.Text = "Cancel";
            // 
            // MinimumSizePolygonDialog
            // 
            this.AcceptButton = this.buttonOK;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(280, 96);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.textBoxSize);
            this.Controls.Add(this.comboBoxUnits);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.buttonCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MinimumSizePolygonDialog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Minimum Size Polygons";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        private void buttonOK_Click(object sender, System.EventArgs e) {
            double size;
            if(!Double.TryParse(textBoxSize.Text.Trim(), NumberStyles.Float, CultureInfo.CurrentCulture, out size)){
                // The dialog stays open so the user can correct the entry.
                MessageBox.Show("Please enter a number.", this.Text);
                return;
            }
            int unit = comboBoxUnits.SelectedIndex;
            // For example, 2.5 hectares gives 2.5 × 10000 = 25000 square meters; the unit list
            // always has a selection because InitializeComponent selects acres.
            minSizeSqMeters = size * unitSqMeters[unit];
            // The text keeps the user's own spelling of the number, so "1.50" stays "1.50 acres".
            textualDescription = textBoxSize.Text.Trim() + " " + unitNames[unit];
            this.DialogResult = DialogResult.OK;
        }
    }
}
