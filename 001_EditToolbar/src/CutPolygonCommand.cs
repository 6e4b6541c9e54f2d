/*
 * Turns a toolbar click into a cut-polygon workflow driven by two editor events. OnClick asks the
 * toolkit extension to stop other commands' listeners, reads the attribute-after-cut preference,
 * subscribes the handlers once and sets SelListening. When the edit selection becomes non-empty,
 * EditSelectionChanged switches the edit task, swaps SelListening for OpListening and activates a
 * tool. When the next edit operation stops, OperationStopped runs the explode command if any
 * selected polygon has more than one exterior ring, then the attribution command if the preference
 * is on. DeactivateAllListeners clears both flags so the handlers do nothing until the next click.
 */
using System;
using ESRI.ArcGIS.ADF.CATIDs;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.DataSourcesFile;
using System.Windows.Forms;

namespace EditToolbar
{
	/// <summary>
	/// Summary description for CutPolygonCommand.
	/// </summary>
	public class CutPolygonCommand : ESRI.ArcGIS.ADF.BaseClasses.BaseCommand, ICommandWithListeners
	{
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
		#region Win32
		[DllImport("user32.dll")]
		static extern bool GetCursorPos(ref System.Drawing.Point p); 
		#endregion

		private IApplication m_app;
		private IEditEvents_OnSelectionChangedEventHandler editSelectionChangedHandler;
		/// <summary>
		/// Guards the event subscriptions in OnClick so each handler is added once for the
		/// command's lifetime; without it every click would add another subscription and each event
		/// would run the handler again.
		/// </summary>
		private bool firstRun;
		private bool SelListening; //used to only run once
		private bool OpListening; //used to only run once
		private bool AttributeAfterCut;
		private IEditEvents2_OnStopOperationEventHandler stopOperationHandler;
			

		public CutPolygonCommand()
		{
			base.m_category = "DigitalEditing"; //localizable text 
			base.m_caption = "Cut Polygon";  //localizable text 
			base.m_message = "Activates Cut Polygon Mode";  //localizable text
			base.m_toolTip = "Activates Cut Polygon Mode";  //localizable text 
			base.m_name = "DigitalEditing_Cut Polygon";    //unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

			base.m_bitmap = new System.Drawing.Bitmap(GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.cutpolygon.bmp"));
		   firstRun = true;
		}

		public override void OnCreate(object hook)
		{
			if (hook != null)
			{
				if (hook is IMxApplication)
					m_app = (IApplication)hook;
			}
		}

		/// <summary>
		/// Ends the other commands' listeners, reads the preference, hooks the Editor's events on
		/// the first click, and waits for a selection to cut.
		/// </summary>
		public override void OnClick()
		{
			try
			{
				DigitalEditingExtension de = (DigitalEditingExtension)m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit");
				de.KillAllCommandListeners();
				// Read on every click and used later in OperationStopped, so a preference change
				// takes effect at the next click.
				AttributeAfterCut = de.GetPreferencesObject().AttributeAfterCut;
				if (firstRun)
				{
					IEditor editor = (IEditor)m_app.FindExtensionByName("ESRI Object Editor");
					editSelectionChangedHandler = new IEditEvents_OnSelectionChangedEventHandler(EditSelectionChanged);
					((IEditEvents_Event)editor).OnSelectionChanged += editSelectionChangedHandler;
					stopOperationHandler = new IEditEvents2_OnStopOperationEventHandler(OperationStopped);
					((IEditEvents2_Event)editor).OnStopOperation += stopOperationHandler;
					firstRun = false;
				}
				SelListening = true;
			}
			catch (Exception ex)
			{
				MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
			}
		}

		private void OperationStopped()
		{
			if (OpListening)
			{
				// Cleared before any command runs, so any operation stopped afterwards, including
				// one stopped by these commands, is ignored until another selection sets the flag
				// again.
				OpListening = false;
				bool hasMulti = false;
				UID ci = new UIDClass();
				IEditor editor = (IEditor)m_app.FindExtensionByName("ESRI Object Editor");
				IEnumFeature editSelection = editor.EditSelection;
				editSelection.Reset();
				IFeature feat = editSelection.Next();
				while (feat != null)
				{
					if (feat.Shape.GeometryType == esriGeometryType.esriGeometryPolygon)
					{
						IPolygon poly = (IPolygon)feat.Shape;
						// A polygon left with, for example, two exterior rings counts as
						// multipart; one such feature anywhere in the selection is enough to run
						// explode once.
						if (poly.ExteriorRingCount > 1)
						   hasMulti = true;
					}
					feat = editSelection.Next();
				}
				if (hasMulti)
				{
					ci.Value = "esriEditor.ExplodeCommand";
					ICommandItem cmd = m_app.Document.CommandBars.Find(ci, false, false);
					cmd.Execute();
				}
				if (AttributeAfterCut)
				{
					ci.Value = "esriEditor.AttributionCommand";
					ICommandItem cmd = m_app.Document.CommandBars.Find(ci, false, false);
					cmd.Execute();					
				}
			}
		}

		private void EditSelectionChanged()
		{
			if (SelListening)
			{
				IEditor editor = (IEditor)m_app.FindExtensionByName("ESRI Object Editor");
				// A selection count of 0 leaves SelListening set, so clearing the selection does
				// not advance the workflow.
				if (editor.SelectionCount != 0)
				{
					editor.CurrentTask = ((IEditTaskSearch)editor).get_TaskByUniqueName("GarciaUI_CutPolygonFeaturesTask");  
					SelListening = false;
					OpListening = true;
					SetSketchTool();
				}
			}
		}

		private void SetSketchTool()
		{
			UID ci = new UIDClass();
			// Finds the command item with this class ID and makes it the application's current
			// tool.
			ci.Value = "{B479F48A-199D-11D1-9646-0000F8037368}";
			m_app.CurrentTool = m_app.Document.CommandBars.Find(ci, false, false);
		}

		public override bool Enabled
		{
			get
			{
				return true;
			}
		}

		#region ICommandWithListeners Members

		public void DeactivateAllListeners()
		{
			SelListening = false;
			OpListening = false;
		}

		#endregion
	}
}
