/*
 * Implements an always-enabled ArcMap command that tells the extension to switch to the next
 * toolbar, and SetCaption lets other code change its caption. OnCreate stores the ArcMap
 * application reference that OnClick uses to reach the extension. Failures are reported in a
 * message box with their stack trace.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;

using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
namespace EditToolbar
{
	/// <summary>
	/// Summary description for ToolbarSwitchNext.
	/// </summary>
    public class ToolbarSwitchNext : ESRI.ArcGIS.ADF.BaseClasses.BaseCommand
	{
		#region Class Instance Variables

		private IApplication m_app;

		[DllImport("user32.dll")]
		static extern bool GetCursorPos(ref Point lpPoint);
		#endregion

		#region Constructor
		public ToolbarSwitchNext()
		{
			base.m_category = "DigitalEditing";
            base.m_caption = "Next";
            base.m_message = "Switches to the next toolbar";
            base.m_toolTip = "Switches to the next toolbar";
            base.m_name = "DigitalEditing_Switch Next Toolbar";
			base.m_bitmap = new Bitmap(this.GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.arrow_right.bmp"));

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
			try
			{

                UID myUID = new UIDClass();
                Point loc = System.Windows.Forms.Cursor.Position;
                myUID.Value = "esriArcMapUI.GpsToolsMenu";
                ICommandBar CB = (ICommandBar)m_app.Document.CommandBars.Find(myUID,false,false);


                DigitalEditingExtension extension = (DigitalEditingExtension)m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit");
                // The extension decides which toolbar counts as the next one; this command only
                // triggers the switch.
                extension.SwitchToNextToolbar();
			}
			catch (Exception ex)
			{
                System.Windows.Forms.MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
			}
			
		}

		/// <summary>
		/// Occurs when this command is created
		/// </summary>
		/// <param name="hook">Instance of the application</param>
		public override void OnCreate(object hook)
		{
			// A null or non-ArcMap hook leaves m_app null, and OnClick then fails inside its try
			// block and shows the error.
			if (hook == null)
				return;
				
			if (hook is IMxApplication)
			{
				// Set the hook
				m_app = (IApplication) hook;
			}
		}
        /// <summary>
        /// Returns true directly instead of m_enabled, so nothing can grey this command out.
        /// </summary>
        public override bool Enabled
        {
            get
            {
                return true;
            }

        }

        /// <summary>
        /// Replaces the caption set in the constructor, and the base class reports this field as
        /// the command's caption.
        /// </summary>
        public void SetCaption(string newcaption)
        {
            this.m_caption = newcaption;
        }

		#endregion
	}
}
