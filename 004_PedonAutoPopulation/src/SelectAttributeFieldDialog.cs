/*
 * Shows a drop-down of the keys in a hashtable and, on OK, makes the integer value stored under
 * the chosen key available through GetFieldIndex. The caller fills the table with names mapped to
 * field indexes and reads the index after ShowDialog returns OK.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;

namespace PedonAutoPopulation
{
	/// <summary>
	/// Summary description for SelectAttributeFieldDialog.
	/// </summary>
	public class SelectAttributeFieldDialog : System.Windows.Forms.Form
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
        private System.Windows.Forms.ComboBox comboBox1;
        private System.Windows.Forms.Button button2;
        private System.Windows.Forms.Button button1;
        private int fieldIndex;
        private System.Collections.Hashtable itemsList;


        /// <summary>
        /// The keys become the list entries in the hashtable's own order, and the first one is
        /// preselected; an empty table makes setting SelectedIndex to 0 throw. Values have to be
        /// boxed ints, because button1_Click unboxes them.
        /// </summary>
        public SelectAttributeFieldDialog(System.Collections.Hashtable newItemsList)
		{
			//
			// Required for Windows Form Designer support
            InitializeComponent();

            itemsList = newItemsList;
            string[] array = new String[itemsList.Count];
            itemsList.Keys.CopyTo(array, 0);
            comboBox1.Items.Clear();
            comboBox1.Items.AddRange(array);
            comboBox1.SelectedIndex = 0;
            fieldIndex = 0;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
					components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            this.comboBox1 = new System.Windows.Forms.ComboBox();
            this.button2 = new System.Windows.Forms.Button();
            this.button1 = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // comboBox1
            // 
            this.comboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBox1.Location = new System.Drawing.Point(8, 8);
            this.comboBox1.Name = "comboBox1";
            this.comboBox1.Size = new System.Drawing.Size(368, 21);
            this.comboBox1.TabIndex = 0;
            // 
            // button2
            // 
            this.button2.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.button2.Location = new System.Drawing.Point(296, 32);
            this.button2.Name = "button2";
            this.button2.TabIndex = 4;
            this.button2.Text = "Cancel";
            this.button2.Click += new System.EventHandler(this.button2_Click);
            // 
            // button1
            // 
            this.button1.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.button1.Location = new System.Drawing.Point(208, 32);
            this.button1.Name = "button1";
            this.button1.Size = new System.Drawing.Size(72, 24);
            this.button1.TabIndex = 3;
            this.button1.Text = "OK";
            this.button1.Click += new System.EventHandler(this.button1_Click);
            // 
            // SelectAttributeFieldDialog
            // 
            this.AcceptButton = this.button1;
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.CancelButton = this.button2;
            this.ClientSize = new System.Drawing.Size(384, 62);
            this.ControlBox = false;
            this.Controls.Add(this.button2);
            this.Controls.Add(this.button1);
            this.Controls.Add(this.comboBox1);
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "SelectAttributeFieldDialog";
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Select an attribute field for User Site IDs";
            this.ResumeLayout(false);
        }
        #endregion
        private void button1_Click(object sender, System.EventArgs e)
        {
            // Looks up the selected name to get its index. After Cancel, fieldIndex keeps its
            // value of 0 from the constructor.
            fieldIndex = (int)itemsList[comboBox1.SelectedItem.ToString()];
            DialogResult = DialogResult.OK;
            Close();
        }

        private void button2_Click(object sender, System.EventArgs e)
        {
            DialogResult = DialogResult.Cancel;
            Close();
        }

        public int GetFieldIndex()
        {
            return fieldIndex;
        }
	}
}
