/*
 * Collects a replacement map-unit symbol as text; the caller reads NewSymbol after ShowDialog
 * returns OK.
 */
using System;
using System.Windows.Forms;

namespace EditToolbar {
    /// <summary>
    /// Asks for the map-unit symbol that replaces a feature's MUSYM value. The QC inspector makes
    /// one of these and shows it modally each time; NewSymbol holds the text after OK.
    /// </summary>
    public class ReplaceSymbolDialog : System.Windows.Forms.Form {
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.TextBox textBoxSymbol;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.Button buttonCancel;

        public ReplaceSymbolDialog() {
            InitializeComponent();
        }

        /// <summary>The symbol the user entered, without leading or trailing spaces.</summary>
        public string NewSymbol {
            // Read from the text box on each call, so it reflects whatever is typed at that
            // moment, and a box holding only spaces yields an empty symbol.
            get {
                return textBoxSymbol.Text.Trim();
            }
        }

        #region Windows Form Designer generated code
        private void InitializeComponent() {
            this.label1 = new System.Windows.Forms.Label();
            this.textBoxSymbol = new System.Windows.Forms.TextBox();
            this.buttonOK = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(224, 16);
            this.label1.Text = "New map unit symbol:";
            // 
            // textBoxSymbol
            // 
            this.textBoxSymbol.Location = new System.Drawing.Point(8, 32);
            this.textBoxSymbol.Name = "textBoxSymbol";
            this.textBoxSymbol.Size = new System.Drawing.Size(224, 20);
            this.textBoxSymbol.TabIndex = 0;
            // 
            // buttonOK
            // 
            this.buttonOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.buttonOK.Location = new System.Drawing.Point(76, 64);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.TabIndex = 1;
            this.buttonOK.Text = "OK";
            // 
            // buttonCancel
            // 
            this.buttonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.buttonCancel.Location = new System.Drawing.Point(157, 64);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 2;
            this.buttonCancel.Text = "Cancel";
            // 
            // ReplaceSymbolDialog
            // 
            this.AcceptButton = this.buttonOK;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(240, 96);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.textBoxSymbol);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.buttonCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ReplaceSymbolDialog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen;
            this.Text = "Replace Symbol";
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion
    }
}
