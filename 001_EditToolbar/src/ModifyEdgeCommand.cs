/*
 * Puts ArcMap into modify-edge editing on click. It clears the digital-editing extension's command
 * listeners, and starts an edit session on the first feature layer's workspace if none is running.
 * When a topology is current, it sets the editor task to a modify-edge task and makes the topology
 * edit tool current. OnClick depends on the application stored by OnCreate, and it shows any
 * exception with its stack trace.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.EditorExt;
using ESRI.ArcGIS.Geodatabase;

namespace EditToolbar
{
	/// <summary>
	/// Summary description for ModifyEdgeCommand.
	/// </summary>
	[Guid("cff66c85-e669-4900-8e31-e9d157a68a35")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("EditToolbar.ModifyEdgeCommand")]
	public class ModifyEdgeCommand : ESRI.ArcGIS.ADF.BaseClasses.BaseCommand
	{
		//UI interface needed for getting cursor position.
		[DllImport("user32.dll")]
		private static extern bool GetCursorPos(ref Point lpPoint);
		
		#region COM Registration Function(s)
		[ComRegisterFunction()]
		[ComVisible(false)]
		static void RegisterFunction(string regKey)
		{
			// Adds the command to the ArcMap commands category under this registry key so it can
			// be placed on toolbars.
			MxCommands.Register(regKey);
		}

		[ComUnregisterFunction()]
		[ComVisible(false)]
		static void UnregisterFunction(string regKey)
		{
			MxCommands.Unregister(regKey);
		}
		#endregion

		#region Class Constructor
		public ModifyEdgeCommand()
		{
			m_category = "DigitalEditing";
			m_caption = "Modify Edge";
			m_message = "Activates Modify Edge Mode";
			m_toolTip = "Activates Modify Edge Mode";
			m_name = "DigitalEditing_Modify Edge";

			// The resource name must match the embedded bitmap's namespace-qualified name;
			// otherwise no stream is found and the constructor fails.
			m_bitmap = new Bitmap(GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.modifyedge.bmp"));
		}
		#endregion

		/// <summary>
		/// Set only by OnCreate and only for an ArcMap application hook; while null, OnClick fails
		/// into its catch block.
		/// </summary>
		IApplication m_app;

		public override void OnClick()
		{
			try
			{
				IMxDocument mxDoc = (IMxDocument)m_app.Document;
				DigitalEditingExtension de = (DigitalEditingExtension)m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit"); //Get extension to stop commandlisteners.

				//Kill command listeners.
				de.KillAllCommandListeners(); //Just to be safe, not knowing if topo editing started.

				IEditor editor = (IEditor)m_app.FindExtensionByName("ESRI Object Editor");

				if (editor.EditState != esriEditState.esriStateEditing)
				{
					UID featureLayerId = new UIDClass();
					featureLayerId.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"; //IFeatureLayer GUID

					IEnumLayer featureLayers = null;

					bool haveFeatureLayers = true;

					try
					{
						// A failure while listing feature layers is shown and ends the click without
						// starting editing or changing the tool.
						featureLayers = mxDoc.FocusMap.get_Layers(featureLayerId, true);
					}
					catch (Exception ex)
					{
						System.Windows.Forms.MessageBox.Show(ex.Message);
						haveFeatureLayers = false;
					}

					if (haveFeatureLayers)
					{
						// get_Layers was called with recursion on, so this first layer may sit
						// inside a group layer; its feature class's workspace is what gets edited.
						IDataset dataSet = ((IFeatureLayer)featureLayers.Next()).FeatureClass as IDataset;
						IWorkspace workspace = dataSet.Workspace;
						editor.StartEditing(workspace);
					}
					else { return; }
				}

				UID uid = new UIDClass();
				uid.Value = "esriEditorExt.TopologyExtension";
				ITopologyExtension topoExt = (ITopologyExtension)m_app.FindExtensionByCLSID(uid);

				// The click ends here without a current topology, leaving any edit session started
				// above running.
				if (topoExt.CurrentTopology == null)
				{
					System.Windows.Forms.MessageBox.Show("You do not have an active topology.");
					return;
				}

				editor.CurrentTask = ((IEditTaskSearch)editor).get_TaskByUniqueName("NordatoUI_ModifyEdgeTask");
				uid.Value = "esriEditorExt.TopologyEditTool";
				m_app.CurrentTool = m_app.Document.CommandBars.Find(uid, false, false);
			}
			catch (Exception e)
			{
				System.Windows.Forms.MessageBox.Show(e.Message + "\n" + e.StackTrace);
			}
		}

		public override void OnCreate(object hook)
		{
			if (hook == null)
				return;

			if (hook is IMxApplication)
				m_app = (IApplication)hook; 
		}

		public override bool Enabled
		{
			get
			{
				return true;
			}
		}
	}
}
