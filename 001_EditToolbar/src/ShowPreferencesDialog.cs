/*
 * Implements an ArcMap command that opens the extension's preferences dialog modally beside the
 * mouse pointer, bound to the preferences object fetched from the extension. After the dialog
 * closes, a change in the current toolbar loadout index can lead to the map document being saved
 * and reopened if the user agrees, so the new configuration loads. The change check works only
 * because the dialog writes into the same object that is read afterwards. A new dialog is built on
 * every click and disposed once it closes, and errors are shown with their stack trace.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;

namespace EditToolbar
{
	/// <summary>
	/// Summary description for ShowPreferencesDialog.
	/// </summary>
	public class ShowPreferencesDialog : ESRI.ArcGIS.ADF.BaseClasses.BaseCommand
	{
		#region Class Instance Variables
		/// <summary>
		/// Fetched again from the extension on each click and kept in a field so the dialog and the
		/// check after it share one object.
		/// </summary>
		DEPrefs preferences;
        /// <summary>
        /// Built anew on every click because a disposed form cannot be shown again.
        /// </summary>
        ExtensionPreferences prefswindow;
		private IApplication m_app;
		#endregion

		#region Constructor
		[DllImport("user32.dll")]
		static extern bool GetCursorPos(ref Point lpPoint);
		public ShowPreferencesDialog()
		{
			base.m_category = "DigitalEditing";
			base.m_caption = "SRITB Extention Preferences"; //localizable text
			base.m_message = "Displays the preferences dialog of the SRITB Extention";  //localizable text 
			base.m_toolTip = "Displays the preferences dialog of the SRITB Extention";  //localizable text
			base.m_name = "DigitalEditing_SRITB Extention Preferences";   //unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

			base.m_bitmap = new Bitmap(GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.preferences.bmp"));
		}
		#endregion





		#region Component Category Registration
		[ComRegisterFunction, ComVisible(false)]
		private static void RegisterFunction(string regKey)
		{
			ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey);
		}
		[ComUnregisterFunction, ComVisible(false)]
		private static void UnregisterFunction(string regKey)
		{
			ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey);
		}

		#endregion

		#region Overriden Class Methods

		/// <summary>
		/// Occurs when this command is clicked
		/// </summary>
		public override void OnClick()
		{
			
				this.prefswindow = new ExtensionPreferences();
            try
            {
                // Captured at click time so the dialog opens beside the point where the user
                // clicked.
                Point loc = System.Windows.Forms.Cursor.Position;

                DigitalEditingExtension extension = (DigitalEditingExtension)m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit");
                preferences = extension.GetPreferencesObject();
                // Saved before the dialog opens so a loadout change made inside it can be detected
                // afterwards.
                int oldIndex = this.preferences.currentToolbarLoadout;
                // Has to run after the form is constructed because it reads the form's Width and
                // Height.
                SetDialogLocation(loc);
				this.prefswindow.SetPrefsObject(this.preferences);
			    this.prefswindow.SetExtensionReference(extension);
				this.prefswindow.ShowDialog();
				// A closed modal dialog is only hidden; its window is freed here, before the next
				// click makes a new one.
				this.prefswindow.Dispose();
                // The && short-circuits, so the user is asked only when the index actually
                // changed.
                if (this.preferences.currentToolbarLoadout != oldIndex && MessageBox.Show("You have selected a different toolbar configuration. The new configuration will not appear until the next time you load an ArcMap document. Would you like your map document to be automatically saved and reloaded?",
                    "Reload Map Document?", MessageBoxButtons.YesNo) == DialogResult.Yes)
                {
                    // The last Templates entry is taken as the current document's path, and a name
                    // ending in .tmp is treated as a document not yet saved to its own file.
                    string currTemplate = m_app.Templates[m_app.Templates.Count - 1];
                    if (currTemplate.EndsWith(".tmp"))
                    {
                        UID newUID = new UIDClass();
                        newUID.Value = "esriArcMapUI.MxFileMenuItem";
                        newUID.SubType = 4;
                        ICommandItem fileMenuItem = m_app.Document.CommandBars.Find(newUID, false, false);
                        // Runs a File menu command chosen by subtype, then rereads the last
                        // Templates entry so the reopen uses whatever path that entry now holds.
                        fileMenuItem.Command.OnClick();
                        currTemplate = m_app.Templates[m_app.Templates.Count - 1];
                        // Opening a new document from the first template unloads the current one,
                        // so reopening it loads it fresh with the new toolbar loadout.
                        m_app.NewDocument(false, m_app.Templates[0]);
                        m_app.OpenDocument(currTemplate);
                    }
                    else
                    {
                        // A document that already has a path is saved in place before the same
                        // unload and reopen sequence.
                        m_app.SaveDocument(currTemplate);
                        m_app.NewDocument(false, m_app.Templates[0]);
                        m_app.OpenDocument(currTemplate);
                    }

                }

            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
            }
		}

		/// <summary>
		/// Occurs when this command is created
		/// </summary>
		/// <param name="hook">Instance of the application</param>
		public override void OnCreate(object hook)
		{
			if (hook == null)
				return;
				
			if (hook is IMxApplication)
			{
				// Set the hook
				m_app = (IApplication) hook;
			}

		}

		public override bool Enabled
		{
			get
			{
				// Returns the base class flag, which nothing in this class changes.
				return m_enabled;
			}
		}
		#endregion

		#region "Private Stuff"
		/// <summary>
		/// Places the dialog's corner 5 pixels from the cursor and flips it left or up when it
		/// would reach the primary screen's right or bottom edge. For example, a width of 400 at X
		/// 1700 on a 1920-wide screen gives 2100 ≥ 1920, so Left = 1700 − 400 + 5 = 1305. Only the
		/// primary screen's bounds are checked.
		/// </summary>
		private void SetDialogLocation(Point pnt)
		{
			System.Drawing.Rectangle bounds = Screen.PrimaryScreen.Bounds; 
			if((this.prefswindow.Width + pnt.X) >= bounds.Right)
			{
				this.prefswindow.Left = pnt.X - this.prefswindow.Width + 5;
			}
			else{
				this.prefswindow.Left = pnt.X - 5;
			}

			if((this.prefswindow.Height + pnt.Y) >= bounds.Bottom)
			{
				this.prefswindow.Top = pnt.Y - this.prefswindow.Height + 5;
			}
			else
			{
				this.prefswindow.Top = pnt.Y - 5;
			}
		}
		#endregion "Private Stuff"
	}
}
