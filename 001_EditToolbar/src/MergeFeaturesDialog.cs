/*
 * Shows a list of candidate features and reports which one the user picked, as a position in the
 * list the caller supplied. The caller assigns features, whose setter rebuilds the list box text
 * from each feature's OID and MUSYM field and selects the first row. The list rows and features
 * stay in the same order, so SelectedIndex indexes features directly. The Merge button is enabled
 * only when the list is non-empty, and it closes the dialog with OK.
 */
using System;
using System.Collections;
using System.Windows.Forms;
using ESRI.ArcGIS.Geodatabase;

namespace EditToolbar {
    /// <summary>
    /// Lets the user choose which neighbouring polygon a small polygon is merged into. Each
    /// neighbour is listed by its object ID and, when it has one, its MUSYM value. SelectedIndex
    /// is the chosen position in features.
    /// </summary>
    public class MergeFeaturesDialog : System.Windows.Forms.Form {
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ListBox listBoxFeatures;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.Button buttonCancel;
        private QCItemList itemsList;
        private ArrayList featureList;

        public MergeFeaturesDialog(QCItemList items) {
            InitializeComponent();
            this.itemsList = items;
        }

        /// <summary>
        /// The neighbouring features (IFeature) to choose from, in the order they are listed.
        /// </summary>
        public ArrayList features {
            get {
                return featureList;
            }
            set {
                featureList = value;
                listBoxFeatures.Items.Clear();
                if(featureList != null){
                    foreach(IFeature feature in featureList){
                        string text = "Feature " + feature.OID;
                        // FindField returns -1 when the feature class has no MUSYM field; such a
                        // feature is listed by its ID alone, for example "Feature 12".
                        int musymField = feature.Fields.FindField("MUSYM");
                        if(musymField != -1){
                            text += "  (MUSYM " + feature.get_Value(musymField) + ")";
                        }
                        listBoxFeatures.Items.Add(text);
                    }
                }
                // Preselecting row 0 means pressing Merge without clicking still returns a valid
                // index.
                if(listBoxFeatures.Items.Count > 0){
                    listBoxFeatures.SelectedIndex = 0;
                    label1.Text = "Merge into this neighbouring feature:";
                }else{
                    label1.Text = "No neighbouring features were found.";
                }
                buttonOK.Enabled = listBoxFeatures.Items.Count > 0;
            }
        }

        /// <summary>The position in features of the chosen neighbour, -1 when none.</summary>
        public int SelectedIndex {
            get {
                return listBoxFeatures.SelectedIndex;
            }
        }

        #region Windows Form Designer generated code
        private void InitializeComponent() {
            this.label1 = new System.Windows.Forms.Label();
            this.listBoxFeatures = new System.Windows.Forms.ListBox();
            this.buttonOK = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(264, 16);
            this.label1.Text = "No neighbouring features were found.";
            // 
            // listBoxFeatures
            // 
            this.listBoxFeatures.Location = new System.Drawing.Point(8, 32);
            this.listBoxFeatures.Name = "listBoxFeatures";
            this.listBoxFeatures.Size = new System.Drawing.Size(264, 121);
            this.listBoxFeatures.TabIndex = 0;
            // 
            // buttonOK
            // 
            this.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.buttonOK.Enabled = false;
            this.buttonOK.Location = new System.Drawing.Point(116, 164);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.TabIndex = 1;
            this.buttonOK.Text = "Merge";
            // 
            // buttonCancel
            // 
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.Location = new System.Drawing.Point(197, 164);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 2;
            this.buttonCancel.Text = "Cancel";
            // 
            // MergeFeaturesDialog
            // 
            this.AcceptButton = this.buttonOK;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(280, 196);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.listBoxFeatures);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.buttonCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "MergeFeaturesDialog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Merge Features";
            this.ResumeLayout(false);
        }
        #endregion
    }
}
