/*
 * Implements an ArcMap command that flips the editor's proportional stretch-geometry setting on
 * each click and reports the current setting as its checked state. OnCreate looks up the editor
 * extension and keeps it cast to IEditProperties. OnClick and Checked both read that stored
 * reference, so they depend on OnCreate having received an ArcMap application hook.
 */
using System;
using System.Runtime.InteropServices;

using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;

namespace EditToolbar
{
	/// <summary>
	/// Summary description for StretchGeometryToggleCommand.
	/// </summary>
	public class StretchGeometryToggleCommand : ESRI.ArcGIS.ADF.BaseClasses.BaseCommand
	{
		#region Class Instance Variables

		private IApplication m_app;

		IEditor ie;
		/// <summary>
		/// The same object as ie, seen through IEditProperties, which holds the StretchGeometry
		/// flag.
		/// </summary>
		IEditProperties iep;
		#endregion

		#region Constructor

		public StretchGeometryToggleCommand()
		{
			base.m_category = "DigitalEditing";
			base.m_caption = "Stretch Geometry";
			base.m_message = "Toggles the \"Stretch Geometry Proportionately\" option.";
			base.m_toolTip = "Toggles the \"Stretch Geometry Proportionately\" option.";
			base.m_name = "DigitalEditing_Stretch Geometry Toggle";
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
			// Reads and writes the editor's own setting, so this command keeps no toggle state of
			// its own.
			iep.StretchGeometry = !iep.StretchGeometry;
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

				ie = (IEditor)m_app.FindExtensionByName("ESRI Object Editor");
				iep = (IEditProperties) ie;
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
		/// Reads the live editor setting each time, so the checkmark also follows changes made
		/// outside this command.
		/// </summary>
		public override bool Checked
		{
			get{
				return iep.StretchGeometry;
			}
		}
		#endregion
	}
}
