/*
 * Modal form that collects the IDs and mode for one autopopulated pedon. The constructor fills the
 * pedon ID list from the database at the given path. btnOK_Click copies the controls into the
 * public fields, which the caller reads after ShowDialog returns OK.
 */
using System;
using System.Data.OleDb;
using System.Windows.Forms;

namespace PedonAutoPopulation
{
	/// <summary>
	/// Asks for the user site ID and user pedon ID of the point to autopopulate, and whether a new
	/// pedon is made or an existing one updated: overwriting its data (or only its coordinates), or
	/// filling only what is empty. The pedon IDs already in the Pedon PC are offered in the list.
	/// </summary>
	public class UserSiteIDInput : System.Windows.Forms.Form
	{
		/// <summary>
		/// The result fields are set only by OK; after Cancel they keep their defaults of null and
		/// false.
		/// </summary>
		public string usiteid;
		public string upedonid;
		public bool updatemode;
		public bool overwrite;
		public bool coordsonly;

		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.TextBox txtSiteID;
		private System.Windows.Forms.ComboBox cboPedonID;
		private System.Windows.Forms.RadioButton rbNew;
		private System.Windows.Forms.RadioButton rbUpdate;
		private System.Windows.Forms.CheckBox chkOverwrite;
		private System.Windows.Forms.CheckBox chkCoordsOnly;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.Button btnCancel;

		public UserSiteIDInput(string pedonPCPath)
		{
			InitializeComponent();

			// A database that cannot be read leaves the list empty; an ID can still be typed.
			OleDbConnection conn = new OleDbConnection();
			try
			{
				conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data source= " + pedonPCPath;
				conn.Open();
				// The list is sorted by user pedon ID; a DBNull value is added as an empty string.
				OleDbDataReader reader = new OleDbCommand("SELECT upedonid FROM pedon ORDER BY upedonid", conn).ExecuteReader();
				while (reader.Read())
					cboPedonID.Items.Add(reader.GetValue(0).ToString());
			}
			catch (Exception)
			{
			}
			// Runs after both the success and the failure path.
			conn.Close();
		}

		/// <summary>
		/// New pedon starts checked; the two check boxes stay enabled in every mode, and
		/// btnOK_Click ignores them where they do not apply.
		/// </summary>
		private void InitializeComponent()
		{
			this.label1 = new System.Windows.Forms.Label();
			this.label2 = new System.Windows.Forms.Label();
			this.txtSiteID = new System.Windows.Forms.TextBox();
			this.cboPedonID = new System.Windows.Forms.ComboBox();
			this.rbNew = new System.Windows.Forms.RadioButton();
			this.rbUpdate = new System.Windows.Forms.RadioButton();
			this.chkOverwrite = new System.Windows.Forms.CheckBox();
			this.chkCoordsOnly = new System.Windows.Forms.CheckBox();
			this.btnOK = new System.Windows.Forms.Button();
			this.btnCancel = new System.Windows.Forms.Button();
			this.SuspendLayout();
			this.label1.Location = new System.Drawing.Point(8, 11);
			this.label1.Size = new System.Drawing.Size(90, 16);
			this.label1.Text = "User site ID:";
			this.txtSiteID.Location = new System.Drawing.Point(104, 8);
			this.txtSiteID.Name = "txtSiteID";
			this.txtSiteID.Size = new System.Drawing.Size(180, 20);
			this.label2.Location = new System.Drawing.Point(8, 39);
			this.label2.Size = new System.Drawing.Size(90, 16);
			this.label2.Text = "User pedon ID:";
			this.cboPedonID.Location = new System.Drawing.Point(104, 36);
			this.cboPedonID.Name = "cboPedonID";
			this.cboPedonID.Size = new System.Drawing.Size(180, 21);
			this.rbNew.Checked = true;
			this.rbNew.Location = new System.Drawing.Point(8, 64);
			this.rbNew.Name = "rbNew";
			this.rbNew.Size = new System.Drawing.Size(276, 20);
			this.rbNew.Text = "New pedon";
			this.rbUpdate.Location = new System.Drawing.Point(8, 86);
			this.rbUpdate.Name = "rbUpdate";
			this.rbUpdate.Size = new System.Drawing.Size(276, 20);
			this.rbUpdate.Text = "Update the existing pedon";
			this.chkOverwrite.Location = new System.Drawing.Point(24, 108);
			this.chkOverwrite.Name = "chkOverwrite";
			this.chkOverwrite.Size = new System.Drawing.Size(260, 20);
			this.chkOverwrite.Text = "Overwrite existing data (else fill what is empty)";
			this.chkCoordsOnly.Location = new System.Drawing.Point(40, 130);
			this.chkCoordsOnly.Name = "chkCoordsOnly";
			this.chkCoordsOnly.Size = new System.Drawing.Size(244, 20);
			this.chkCoordsOnly.Text = "Coordinates only";
			this.btnOK.Location = new System.Drawing.Point(128, 158);
			this.btnOK.Name = "btnOK";
			this.btnOK.Size = new System.Drawing.Size(72, 24);
			this.btnOK.Text = "OK";
			this.btnOK.Click += new System.EventHandler(this.btnOK_Click);
			this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
			this.btnCancel.Location = new System.Drawing.Point(212, 158);
			this.btnCancel.Name = "btnCancel";
			this.btnCancel.Size = new System.Drawing.Size(72, 24);
			this.btnCancel.Text = "Cancel";
			this.AcceptButton = this.btnOK;
			this.CancelButton = this.btnCancel;
			this.ClientSize = new System.Drawing.Size(292, 190);
			this.Controls.AddRange(new System.Windows.Forms.Control[] { this.label1, this.txtSiteID, this.label2, this.cboPedonID, this.rbNew, this.rbUpdate, this.chkOverwrite, this.chkCoordsOnly, this.btnOK, this.btnCancel });
			this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "UserSiteIDInput";
			this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
			this.Text = "Autopopulate pedon";
			this.ResumeLayout(false);
			this.PerformLayout();
		}

		// Empty IDs are given as null. Overwrite counts only in update mode, coordinates only only with overwrite.
		private void btnOK_Click(object sender, System.EventArgs e)
		{
			// For example, an entry of only spaces gives null.
			usiteid = txtSiteID.Text.Trim() == "" ? null : txtSiteID.Text.Trim();
			upedonid = cboPedonID.Text.Trim() == "" ? null : cboPedonID.Text.Trim();
			updatemode = rbUpdate.Checked;
			// For example, new mode with both boxes checked gives overwrite false and coordsonly
			// false.
			overwrite = updatemode && chkOverwrite.Checked;
			coordsonly = overwrite && chkCoordsOnly.Checked;
			// Setting DialogResult makes ShowDialog return OK to the caller.
			DialogResult = DialogResult.OK;
			Close();
		}
	}
}
