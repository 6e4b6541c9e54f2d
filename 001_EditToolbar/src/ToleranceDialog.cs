using System;
using System.Globalization;
using System.Windows.Forms;

namespace EditToolbar {
    /// <summary>
    /// Modeless dialog for one editor tolerance. Its command makes one and reuses it: setting the
    /// dialog's editor property fills in the current tolerance, then the command shows the form. OK
    /// writes the entered value back and hides the form; Cancel and the close box only hide it.
    /// </summary>
    public abstract class ToleranceDialog : System.Windows.Forms.Form {
        private System.Windows.Forms.Label label1;
        protected System.Windows.Forms.TextBox textBoxTolerance;
        private System.Windows.Forms.Button buttonOK;
        private System.Windows.Forms.Button buttonCancel;

        protected ToleranceDialog(string caption, string label) {
            InitializeComponent();
            this.Name = GetType().Name;
            this.Text = caption;
            this.label1.Text = label;
        }

        /// <summary>
        /// Writes the entered text back as the tolerance; false (after a message) when it cannot.
        /// </summary>
        protected abstract bool WriteTolerance(string text);

        protected bool Refuse(string message) {
            MessageBox.Show(message, this.Text);
            return false;
        }

        #region Windows Form Designer generated code
        private void InitializeComponent() {
            this.label1 = new System.Windows.Forms.Label();
            this.textBoxTolerance = new System.Windows.Forms.TextBox();
            this.buttonOK = new System.Windows.Forms.Button();
            this.buttonCancel = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 11);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(120, 16);
            // 
            // textBoxTolerance
            // 
            this.textBoxTolerance.Location = new System.Drawing.Point(132, 8);
            this.textBoxTolerance.Name = "textBoxTolerance";
            this.textBoxTolerance.Size = new System.Drawing.Size(80, 20);
            this.textBoxTolerance.TabIndex = 0;
            // 
            // buttonOK
            // 
            this.buttonOK.Location = new System.Drawing.Point(56, 40);
            this.buttonOK.Name = "buttonOK";
            this.buttonOK.Size = new System.Drawing.Size(75, 23);
            this.buttonOK.TabIndex = 1;
            this.buttonOK.Text = "OK";
            this.buttonOK.Click += new System.EventHandler(this.buttonOK_Click);
            // 
            // buttonCancel
            // 
            this.buttonCancel.Location = new System.Drawing.Point(137, 40);
            this.buttonCancel.Name = "buttonCancel";
            this.buttonCancel.Size = new System.Drawing.Size(75, 23);
            this.buttonCancel.TabIndex = 2;
            this.buttonCancel.Text = "Cancel";
            this.buttonCancel.Click += new System.EventHandler(this.buttonCancel_Click);
            // 
            // ToleranceDialog
            // 
            this.AcceptButton = this.buttonOK;
            this.CancelButton = this.buttonCancel;
            this.ClientSize = new System.Drawing.Size(220, 72);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.textBoxTolerance);
            this.Controls.Add(this.buttonOK);
            this.Controls.Add(this.buttonCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow;
            this.ShowInTaskbar = false;
            // The command sets Left and Top to place the dialog at the cursor.
            this.StartPosition = System.Windows.Forms.FormStartPosition.Manual;
            this.FormClosing += new System.Windows.Forms.FormClosingEventHandler(this.ToleranceDialog_FormClosing);
            this.ResumeLayout(false);
            this.PerformLayout();
        }
        #endregion

        private void buttonOK_Click(object sender, System.EventArgs e) {
            if(WriteTolerance(textBoxTolerance.Text.Trim())){
                this.Hide();
            }
        }

        private void buttonCancel_Click(object sender, System.EventArgs e) {
            this.Hide();
        }

        private void ToleranceDialog_FormClosing(object sender, System.Windows.Forms.FormClosingEventArgs e) {
            // The command shows this same form again on its next click, so closing by the user
            // only hides it.
            if(e.CloseReason == CloseReason.UserClosing){
                e.Cancel = true;
                this.Hide();
            }
        }
    }
}
