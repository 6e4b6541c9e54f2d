/*
 * Implements an ArcMap command that asks the extension to switch to its topology toolbar by name.
 * The class is declared as an ICheckableMenuItem, and two public methods set the base class's
 * checked and enabled flags together, so the command can appear either as the active, unclickable
 * entry or as a normal one; Enabled reports that flag. OnClick needs the application reference
 * stored by OnCreate, and any failure is shown in a message box with its stack trace.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.DataSourcesFile;
using ESRI.ArcGIS.EditorExt;



namespace EditToolbar
{
	/// <summary>
	/// Summary description for TETopologyCommand.
	/// </summary>
	public class TETopologyCommand : ESRI.ArcGIS.ADF.BaseClasses.BaseCommand, ICheckableMenuItem
    {
		#region Class Instance Variables
		private IApplication m_app;
		#endregion

		#region Constructor
		public TETopologyCommand()
		{
			base.m_category = "DigitalEditing";
			base.m_caption = "Topology Toolbar";
			base.m_message = "Switches to the Topology toolbar";
			base.m_toolTip = "Switches to the Topology toolbar";
			base.m_name = "DigitalEditing_Topology Command";
		}
		#endregion

		#region Component Category Registration
		[ComRegisterFunction, ComVisible(false)]
		private static void RegisterFunction(string regKey)
		{
			ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey);
		}
		[ComVisible(false), ComUnregisterFunction]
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
                    DigitalEditingExtension extension = (DigitalEditingExtension)m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit");
                    // The toolbar is passed to the extension as a name string, so this text has to
                    // match the name the extension tracks for that toolbar.
                    extension.SwitchToToolbar("SRITB - Topology Toolbar");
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
				return m_enabled;
			}
		}

        /// <summary>
        /// Marks this command as the current choice, checked and greyed out so it cannot be clicked
        /// again; the two flags always change together.
        /// </summary>
        public void SetCheckedAndDisabled()
        {
            m_checked = true;
            m_enabled = false;

        }

        /// <summary>
        /// The reverse of SetCheckedAndDisabled: it makes the command clickable and unchecked
        /// again.
        /// </summary>
        public void SetUnCheckedAndEnabled()
        {
            m_checked = false;
            m_enabled = true;
        }
		#endregion
	}
}
