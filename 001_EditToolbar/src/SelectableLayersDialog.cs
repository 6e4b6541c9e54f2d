using System;
using System.Collections;
using System.Windows.Forms;
using ESRI.ArcGIS.Carto;

namespace EditToolbar {
    /// <summary>
    /// Modeless dialog that lists the map's feature layers with a check box each, checked when
    /// the layer is selectable. The command makes one and reuses it: it sets layers, which fills
    /// the list, then shows the form. OK writes the checks back and hides the form; Cancel and
    /// the close box only hide it.
    /// </summary>
    public class SelectableLayersDialog : System.Windows.Forms.Form {
        private System.Windows.Forms.CheckedListBox checkedListBoxLayers;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.Button buttonCancel;
        private IEnumLayer layerEnum;
        // The feature layers in the order of the list.
        private ArrayList featureLayers = new ArrayList();

        public SelectableLayersDialog() {
            InitializeComponent();
        }

        /// <summary>The feature layers to list.</summary>
        public IEnumLayer layers {
            get {
                return layerEnum;
            }
            set {
                layerEnum = value;
                featureLayers.Clear();
                checkedListBoxLayers.Items.Clear();
                if(layerEnum == null){
                    return;
                }
                layerEnum.Reset();
                ILayer layer;
                while((layer = layerEnum.Next()) != null){
                    IFeatureLayer featureLayer = layer as IFeatureLayer;
                    if(featureLayer != null){
                        featureLayers.Add(featureLayer);
                        checkedListBoxLayers.Items.Add(featureLayer.Name, featureLayer.Selectable);
                    }
                }
            }
        }

        #region Windows Form Designer generated code
        private void InitializeComponent() {
            this.checkedListBoxLayers = new System.Windows.Forms.CheckedListBox();
            this.buttonOK = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // checkedListBoxLayers
            // 
            this.checkedListBoxLayers.CheckOnClick = true;
            this.checkedListBoxLayers.Location = new System.Drawing.Point(8, 8);
            this.checkedListBoxLayers.Name = "checkedListBoxLayers";
            this.checkedListBoxLayers.Size = new System.Drawing.Size(224, 184);
            this.checkedListBoxLayers.TabIndex = 0;
            // 
            // buttonOK
            // 
            this.buttonOK.Location = new System.Drawing.Point(76, 200);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.TabIndex = 1;
            this.buttonOK.Text = "OK";
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // buttonCancel
            // 
            this.buttonCancel.Location = new System.Drawing.Point(157, 200);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 2;
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
            // 
            // SelectableLayersDialog
            // 
            this.AcceptButton = this.buttonOK;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(240, 232);
            this.Controls.Add(this.checkedListBoxLayers);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.buttonCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.Name = "SelectableLayersDialog";
            this.ShowInTaskbar = false;
            // The command sets Left and Top to place the dialog at the cursor.
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "Selectable Layers";
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.SelectableLayersDialog_FormClosing);
            this.ResumeLayout(false);
        }
        #endregion

        private void buttonOK_Click(object sender, System.EventArgs e) {
            for(int i = 0; i < featureLayers.Count; i++){
                ((IFeatureLayer)featureLayers[i]).Selectable = checkedListBoxLayers.GetItemChecked(i);
            }
            this.Hide();
        }

        private void buttonCancel_Click(object sender, System.EventArgs e) {
            this.Hide();
        }

        private void SelectableLayersDialog_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e) {
            // The command shows this same form again on its next click, so closing by the user
            // only hides it.
            if(e.CloseReason == CloseReason.UserClosing){
                e.Cancel = true;
                this.Hide();
            }
        }
    }
}
