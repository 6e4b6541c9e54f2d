using System;
using System.Drawing;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.EditorExt;
using ESRI.ArcGIS.Geodatabase;

namespace EditToolbar
{
	/// <summary>
	/// Summary description for ReshapeEdgeCommand.
	/// </summary>
	[Guid("ffab1e66-3bc8-4479-bd11-f25c7d3db77c")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("EditToolbar.ReshapeEdgeCommand")]
	public class ReshapeEdgeCommand : ESRI.ArcGIS.ADF.BaseClasses.BaseCommand, ICommandWithListeners
	{
		//UI interface needed for getting cursor position.
		[DllImport("user32.dll")]
		private static extern bool GetCursorPos(ref Point lpPoint);

		#region COM Registration Function(s)
		[ComRegisterFunction()]
		[ComVisible(false)]
		static void RegisterFunction(string regKey)
		{
			MxCommands.Register(regKey);
		}

		[ComUnregisterFunction()]
		[ComVisible(false)]
		static void UnregisterFunction(string regKey)
		{
			MxCommands.Unregister(regKey);
		}
		#endregion

		private IApplication m_app;

		//Topology selection changes.
		private ITopologyExtensionEvents_OnTopologySelectionChangedEventHandler topoSelectionChangedHandler;

		//Will prevent this listener from responding to the extension's event until the sketch is finished, then reseting it to false.
		private bool listening;

		//Will allow the command's OnClick event to be skipped the first time.
		private bool firstRun;

		/// <summary>
		/// firstRun starts true and listening starts false, so the handler does nothing until
		/// listening is switched on.
		/// </summary>
		public ReshapeEdgeCommand()
		{
			firstRun = true;

			m_category = "DigitalEditing";
			m_caption = "Reshape Edge";
			m_message = "Activates Reshape Edge Mode";
			m_toolTip = "Activates Reshape Edge Mode";
			m_name = "DigitalEditing_Reshape Edge";
			m_bitmap = new Bitmap(GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.reshapeedge.bmp"));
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
			get { return true; }
		}

		/// <summary>
		/// Ends the other commands' listeners, hooks the topology selection event on the first
		/// click, and waits for an edge to be selected.
		/// </summary>
		public override void OnClick()
		{
			try
			{
				DigitalEditingExtension de = (DigitalEditingExtension)m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit");
				de.KillAllCommandListeners();
				if (firstRun)
				{
					UID uid = new UIDClass();
					uid.Value = "esriEditorExt.TopologyExtension";
					topoSelectionChangedHandler = new ITopologyExtensionEvents_OnTopologySelectionChangedEventHandler(TopoSelectionChanged);
					((ITopologyExtensionEvents_Event)m_app.FindExtensionByCLSID(uid)).OnTopologySelectionChanged += topoSelectionChangedHandler;
					firstRun = false;
				}
				listening = true;
			}
			catch (Exception ex)
			{
				System.Windows.Forms.MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
			}
		}

		/// <summary>
		/// Acts only while listening is true; it is reset here once an edge is selected, so one
		/// selection change switches the task and sketch tool once.
		/// </summary>
		private void TopoSelectionChanged()
		{
			if (listening) //If initialized listener activated the extension and not the user, it will be false.
			{
				IEditor editor = (IEditor)m_app.FindExtensionByName("ESRI Object Editor");
				UID uid = new UIDClass();
				uid.Value = "esriEditorExt.TopologyExtension";
				ITopologyExtension topoExt = (ITopologyExtension)m_app.FindExtensionByCLSID(uid);
				ITopology topology = topoExt.CurrentTopology as ITopology;

				// An empty edge selection leaves the task, the tool and the listening flag
				// unchanged, so a later selection change can still trigger.
				if (topology.Cache.EdgeSelection.Count != 0)
				{
					// The task must be set before the sketch tool is made current, so the sketch
					// starts under the reshape task.
					editor.CurrentTask = ((IEditTaskSearch)editor).get_TaskByUniqueName("NordatoUI_ReshapeEdgeTask");
					listening = false;

					SetSketchTool();
				}
			}
		}

		private void SetSketchTool()
		{
			//Handle starting the sketch correctly, so the FeedbackEvent will be fired now.
			UID uid = new UIDClass();
			// Find returns the sketch tool's command item by this class id; making it the current
			// tool starts the sketch.
			uid.Value = "{B479F48A-199D-11D1-9646-0000F8037368}"; //Sketch tool's clsid.
			m_app.CurrentTool = m_app.Document.CommandBars.Find(uid, false, false);
		}

		#region ICommandWithListeners Members

		/// <summary>
		/// Clearing the flag makes TopoSelectionChanged ignore every later selection change until
		/// listening is set again.
		/// </summary>
		public void DeactivateAllListeners()
		{
			listening = false;
		}

		#endregion
	}
}
