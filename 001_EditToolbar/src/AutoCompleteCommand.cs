/*
 * Provides an ArcMap command that prepares auto-complete polygon editing. On click it first has
 * the extension drop its command listeners. If no edit session is running, it starts one on the
 * workspace of the first feature layer. It then requires an active topology, sets the editor's
 * current task by its unique name and makes a command bar item found by UID the current tool.
 * OnCreate must run first because OnClick uses the application reference it stores, and any
 * exception in OnClick is shown in a message box with its stack trace instead of being thrown.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;

using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.EditorExt;

namespace EditToolbar
{
	/// <summary>
	/// Summary description for AutoCompleteCommand.
	/// </summary>
	public class AutoCompleteCommand : ESRI.ArcGIS.ADF.BaseClasses.BaseCommand
	{
		#region Class Instance Variables
		/// <summary>
		/// Set only by OnCreate when the hook is an ArcMap application; otherwise it stays null,
		/// and OnClick's first use of it throws into its catch block.
		/// </summary>
		private IApplication m_app;
		#endregion

		#region Constructor
		public AutoCompleteCommand()
		{
			base.m_category = "DigitalEditing";
			base.m_caption = "Auto Complete";
			base.m_message = "Activates Auto Complete Polygon Mode";
			base.m_toolTip = "Activates Auto Complete Polygon Mode";
			base.m_name = "DigitalEditing_AutoComplete";
			// The icon comes from an embedded manifest resource, so this stream name has to match
			// the resource's namespace-qualified name for the bitmap to load.
			base.m_bitmap = new Bitmap(this.GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.autocomplete.bmp"));
		}


		#endregion

		#region Component Category Registration
		[DllImport("user32.dll")]
		static extern bool GetCursorPos(ref Point lpPoint);
		/// <summary>
		/// Runs during COM registration to add this class to the ArcMap commands component
		/// category; UnregisterFunction below removes it again.
		/// </summary>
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
				IMxDocument mxdoc = (IMxDocument) m_app.Document;
				// Get the Digital Editing Extension
				DigitalEditingExtension de = (DigitalEditingExtension) m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit");

				// This runs before any check, so the listeners are cleared even when the method
				// later returns early because no topology is active.
				de.KillAllCommandListeners();

				IEditor ied = (IEditor) m_app.FindExtensionByName("ESRI Object Editor");
				// first need to retrieve the workspace...
				
				if (ied.EditState != esriEditState.esriStateEditing)
				{
					UID uidFL = new UIDClass();
					uidFL.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}";		// feature layers
					IEnumLayer layerEnum = null;
					bool doEdit = true;
					// Layer enumeration failure is shown, leaves doEdit false and the command
					// returns without starting an edit session.
					try { layerEnum = mxdoc.FocusMap.get_Layers(uidFL, true); }
					catch (Exception ex)
					{
						System.Windows.Forms.MessageBox.Show(ex.Message);
						doEdit = false;
					}
					if (doEdit)
					{
						// Only the first feature layer in the focus map supplies the workspace,
						// searched recursively into group layers because the second argument is
						// true.
						IDataset thisDataset = (IDataset) ((IFeatureLayer) layerEnum.Next()).FeatureClass;

						IWorkspace  aWorkspace = thisDataset.Workspace;
						ied.StartEditing(aWorkspace);
					}
					else{
						return;
					}

				}

				// The same UID object is reused: here it holds a ProgID to find the topology
				// extension, and later it is reassigned a class ID for the command bar lookup.
				UID UIDTopologyExtension = new UIDClass();
				UIDTopologyExtension.Value = "esriEditorExt.TopologyExtension";
				ITopologyExtension topoExt = (ITopologyExtension) m_app.FindExtensionByCLSID(UIDTopologyExtension);
				// Returning here shows a message, but an edit session started above stays open.
				if (topoExt.CurrentTopology == null)
				{
					System.Windows.Forms.MessageBox.Show("You do not have an active topology.");
					return;
				}

				IEditTaskSearch taskSearch = (IEditTaskSearch)ied;
				// The task is looked up through the editor object's IEditTaskSearch interface, the
				// same object that started the edit session.
				ied.CurrentTask = taskSearch.get_TaskByUniqueName("TitusUI_AutoCompletePolygonTask");

				UIDTopologyExtension.Value = "{B479F48A-199D-11D1-9646-0000F8037368}";
				// With both flags false, the search recurses into sub-menus and may create the
				// item; the item found becomes the application's current tool.
				m_app.CurrentTool = m_app.Document.CommandBars.Find(UIDTopologyExtension,false,false);
				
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
			// A null or non-ArcMap hook leaves m_app unset.
			if (hook == null)
				return;
				
			if (hook is IMxApplication)
			{
				// Set the hook
				m_app = (IApplication) hook;
			}	
		}


		/// <summary>
		/// Always enabled whatever the edit state; OnClick does its own checks for an edit session
		/// and a topology.
		/// </summary>
		public override bool Enabled
		{
			get
			{
				return true;
			}
		}
		#endregion

	}
}
