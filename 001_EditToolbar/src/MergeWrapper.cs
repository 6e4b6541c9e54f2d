/*
 * Delegates a toolbar button to the editor's built-in merge command. Enabled looks that command up
 * by its UID the first time it is queried and caches it, and later queries and OnClick reuse the
 * cached instance. OnClick therefore relies on Enabled having been read first. Exceptions from the
 * click are shown in a message box.
 */
using System;
using ESRI.ArcGIS.ADF.CATIDs;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Editor;
using System.Windows.Forms;


namespace EditToolbar
{
	/// <summary>
	/// Summary description for MergeWrapper.
	/// </summary>
	public class MergeWrapper : ESRI.ArcGIS.ADF.BaseClasses.BaseCommand
	{
		#region COM Registration Function(s)
		[ComVisible(false)]
		[ComRegisterFunction()]
		static void RegisterFunction(string regKey)
		{
			MxCommands.Register(regKey);
		}
		[ComVisible(false)]
		[ComUnregisterFunction()]
		static void UnregisterFunction(string regKey)
		{
			MxCommands.Unregister(regKey);
		}
		#endregion
		

		private IApplication m_app;

		private ICommand mergeCommand;

		public MergeWrapper()
		{
			base.m_category = "DigitalEditing"; //localizable text 
			base.m_caption = "Merge";
			base.m_message = "Merges the selected features";
			base.m_toolTip = "Merge";
			base.m_name = "DigitalEditing_Merge";   
   
			base.m_bitmap = new System.Drawing.Bitmap(GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.merge.bmp"));
		}

		/// <summary>
		/// Occurs when this command is clicked
		/// </summary>
		public override void OnClick()
		{
			try
			{
				mergeCommand.OnClick(); 
			}
			catch (Exception e)
			{
				MessageBox.Show(e.Message + "\n" + e.StackTrace); 
			}
		}

		public override void OnCreate(object hook)
		{
			if ( hook != null)
			{
				if (hook is IMxApplication)
					m_app = (IApplication) hook;
			}
		}

		public override bool Enabled
		{
			get 
			{
				// The command bars are searched only while mergeCommand is null. After that, the
				// button's state mirrors the merge command's Enabled value.
				if (mergeCommand == null) //only need to load command once
				{
					UID ci = new UIDClass();
					ci.Value = "esriEditor.MergeCommand";
					// Find returns a command item, and its Command supplies both the Enabled state
					// and the OnClick that this wrapper forwards.
					mergeCommand = m_app.Document.CommandBars.Find(ci, false, false).Command;
				}
				return mergeCommand.Enabled;
			}
		}
	}
}
