/*
 * Fills a fixed dialog from a DEPrefs object and, on OK, copies the controls back into that same
 * object; nothing is written while the user edits. SetPrefsObject must run before the form is
 * shown, because it loads the loadout list and selects the dock side, which OK later reads as an
 * index into dockSides. The dock list's items and dockSides share one order, so row i of the list
 * maps to dockSides[i]. Cancel closes through its DialogResult without touching the preferences.
 */
using System;
using System.Windows.Forms;
using ESRI.ArcGIS.Framework;

namespace EditToolbar {
    /// <summary>
    /// Edits the extension's preferences: the toolbar loadout, the side the toolbar docks on,
    /// the two cutting options and the Pedon PC database path. OK writes the values into the
    /// DEPrefs object given to SetPrefsObject (the extension's own object, edited in place);
    /// Cancel leaves it unchanged.
    /// </summary>
    public class ExtensionPreferences : System.Windows.Forms.Form {
        private System.Windows.Forms.Label labelLoadout;
        private System.Windows.Forms.ComboBox comboBoxLoadout;
        private System.Windows.Forms.Label labelDock;
        private System.Windows.Forms.ComboBox comboBoxDock;
        private System.Windows.Forms.CheckBox checkBoxAttributeAfterCut;
        private System.Windows.Forms.CheckBox checkBoxContinueCutting;
        private System.Windows.Forms.Label labelPedonPC;
        private System.Windows.Forms.TextBox textBoxPedonPC;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.Button buttonCancel;

        private DEPrefs prefs;
        private DigitalEditingExtension extension;

        // The dock sides offered, in the order of the dock list.
        private static readonly esriDockFlags[] dockSides = { esriDockFlags.esriDockLeft, esriDockFlags.esriDockRight, esriDockFlags.esriDockTop, esriDockFlags.esriDockBottom };

        public ExtensionPreferences() {
            InitializeComponent();
        }

        /// <summary>
        /// Gives the preferences to edit and fills the controls from them.
        /// </summary>
        public void SetPrefsObject(DEPrefs preferences) {
            this.prefs = preferences;
            comboBoxLoadout.Items.Clear();
            foreach(object name in prefs.loadoutNames){
                comboBoxLoadout.Items.Add(name);
            }
            // A saved loadout outside the list, for example 5 when only three names exist, leaves
            // the list with no selection instead of throwing.
            if(prefs.currentToolbarLoadout >= 0 && prefs.currentToolbarLoadout < comboBoxLoadout.Items.Count){
                comboBoxLoadout.SelectedIndex = prefs.currentToolbarLoadout;
            }
            // A dock side missing from dockSides gives IndexOf -1, which Math.Max turns into 0, so
            // the list shows Left; this also keeps the later dockSides lookup in OK within range.
            comboBoxDock.SelectedIndex = Math.Max(0, Array.IndexOf(dockSides, prefs.dockSide));
            checkBoxAttributeAfterCut.Checked = prefs.AttributeAfterCut;
            checkBoxContinueCutting.Checked = prefs.CreateIslandPolyContinueCutting;
            textBoxPedonPC.Text = prefs.PedonPCPath;
        }

        /// <summary>
        /// Gives the extension whose preferences these are.
        /// </summary>
        public void SetExtensionReference(DigitalEditingExtension ext) {
            this.extension = ext;
        }

        #region Windows Form Designer generated code
        private void InitializeComponent() {
            this.labelLoadout = new System.Windows.Forms.Label();
            this.comboBoxLoadout = new System.Windows.Forms.ComboBox();
            this.labelDock = new System.Windows.Forms.Label();
            this.comboBoxDock = new System.Windows.Forms.ComboBox();
            this.checkBoxAttributeAfterCut = new System.Windows.Forms.CheckBox();
            this.checkBoxContinueCutting = new System.Windows.Forms.CheckBox();
            this.labelPedonPC = new System.Windows.Forms.Label();
            this.textBoxPedonPC = new System.Windows.Forms.TextBox();
            this.buttonOK = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // labelLoadout
            // 
            this.labelLoadout.Location = new System.Drawing.Point(8, 11);
            this.labelLoadout.Name = "labelLoadout";
            this.labelLoadout.Size = new System.Drawing.Size(120, 16);
            this.labelLoadout.Text = "Toolbar configuration:";
            // 
            // comboBoxLoadout
            // 
            this.comboBoxLoadout.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxLoadout.Location = new System.Drawing.Point(136, 8);
            this.comboBoxLoadout.Name = "comboBoxLoadout";
            this.comboBoxLoadout.Size = new System.Drawing.Size(200, 21);
            this.comboBoxLoadout.TabIndex = 0;
            // 
            // labelDock
            // 
            this.labelDock.Location = new System.Drawing.Point(8, 43);
            this.labelDock.Name = "labelDock";
            this.labelDock.Size = new System.Drawing.Size(120, 16);
            this.labelDock.Text = "Dock toolbar on:";
            // 
            // comboBoxDock
            // 
            this.comboBoxDock.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxDock.Items.AddRange(new object[] { "Left", "Right", "Top", "Bottom" });
            this.comboBoxDock.Location = new System.Drawing.Point(136, 40);
            this.comboBoxDock.Name = "comboBoxDock";
            this.comboBoxDock.Size = new System.Drawing.Size(200, 21);
            this.comboBoxDock.TabIndex = 1;
            // 
            // checkBoxAttributeAfterCut
            // 
            this.checkBoxAttributeAfterCut.Location = new System.Drawing.Point(8, 72);
            this.checkBoxAttributeAfterCut.Name = "checkBoxAttributeAfterCut";
            this.checkBoxAttributeAfterCut.Size = new System.Drawing.Size(328, 20);
            this.checkBoxAttributeAfterCut.TabIndex = 2;
            this.checkBoxAttributeAfterCut.Text = "Show attributes after cutting a polygon";
            // 
            // checkBoxContinueCutting
            // 
            this.checkBoxContinueCutting.Location = new System.Drawing.Point(8, 96);
            this.checkBoxContinueCutting.Name = "checkBoxContinueCutting";
            this.checkBoxContinueCutting.Size = new System.Drawing.Size(328, 20);
            this.checkBoxContinueCutting.TabIndex = 3;
            this.checkBoxContinueCutting.Text = "Continue cutting after creating an island polygon";
            // 
            // labelPedonPC
            // 
            this.labelPedonPC.Location = new System.Drawing.Point(8, 128);
            this.labelPedonPC.Name = "labelPedonPC";
            this.labelPedonPC.Size = new System.Drawing.Size(328, 16);
            this.labelPedonPC.Text = "Pedon PC database:";
            // 
            // textBoxPedonPC
            // 
            this.textBoxPedonPC.Location = new System.Drawing.Point(8, 148);
            this.textBoxPedonPC.Name = "textBoxPedonPC";
            this.textBoxPedonPC.Size = new System.Drawing.Size(328, 20);
            this.textBoxPedonPC.TabIndex = 4;
            // 
            // buttonOK
            // 
            this.buttonOK.Location = new System.Drawing.Point(180, 184);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.TabIndex = 5;
            this.buttonOK.Text = "OK";
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // buttonCancel
            // 
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.Location = new System.Drawing.Point(261, 184);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 6;
            this.buttonCancel.Text = "Cancel";
            // 
            // ExtensionPreferences
            // 
            this.AcceptButton = this.buttonOK;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(344, 216);
            this.Controls.Add(this.labelLoadout);
            this.Controls.Add(this.comboBoxLoadout);
            this.Controls.Add(this.labelDock);
            this.Controls.Add(this.comboBoxDock);
            this.Controls.Add(this.checkBoxAttributeAfterCut);
            this.Controls.Add(this.checkBoxContinueCutting);
            this.Controls.Add(this.labelPedonPC);
            this.Controls.Add(this.textBoxPedonPC);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.buttonCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ExtensionPreferences";
            // The command sets Left and Top to place the dialog at the cursor.
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.Text = "SRITB Extension Preferences";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        private void buttonOK_Click(object sender, System.EventArgs e) {
            if(prefs != null){
                // With no loadout selected, the stored index stays as it was.
                if(comboBoxLoadout.SelectedIndex != -1){
                    prefs.currentToolbarLoadout = comboBoxLoadout.SelectedIndex;
                }
                prefs.dockSide = dockSides[comboBoxDock.SelectedIndex];
                prefs.AttributeAfterCut = checkBoxAttributeAfterCut.Checked;
                prefs.CreateIslandPolyContinueCutting = checkBoxContinueCutting.Checked;
                // Trimmed so stray spaces around a pasted path are not saved.
                prefs.PedonPCPath = textBoxPedonPC.Text.Trim();
            }
            // Setting DialogResult closes the modal dialog and reports OK to the caller.
            this.DialogResult = DialogResult.OK;
        }
    }
}
