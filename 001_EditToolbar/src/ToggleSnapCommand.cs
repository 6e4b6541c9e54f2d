/*
 * Shows or hides the editor's snapping window on each click, then writes back the focus map scale
 * read before the toggle. Visibility is tracked only in windowShowing, which starts false and
 * flips on each successful click. The toggle therefore follows this command's own clicks rather
 * than the window's actual state. A scale of 0, the value kept when reading fails, skips the
 * restore.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Editor;

namespace EditToolbar
{

	[Guid("d01bc7e2-edee-431d-a65f-7faee52cd2f2")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("EditToolbar.ToggleSnapCommand")]
	public class ToggleSnapCommand : ESRI.ArcGIS.ADF.BaseClasses.BaseCommand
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

		IApplication m_app;

		/// <summary>
		/// True after this command last showed the window; closing the window elsewhere doesn't
		/// reset it.
		/// </summary>
		private bool windowShowing;

		#region Class Constructor
		public ToggleSnapCommand()
		{
			m_category = "DigitalEditing"; //localizable text
			m_caption = "Toggle Snapping Window";  //localizable text
			m_message = "Toggles the snapping environment window on or off without affecting scale";  //localizable text
			m_toolTip = "Toggles the snapping environment window on or off without affecting scale";  //localizable text
			m_name = "DigitalEditing_Toggle Snap Command";   //unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")


            m_bitmap = new Bitmap(GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.togglesnap.bmp"));

			windowShowing = false; //Snapping window not shown yet.
		}
		#endregion

		 public override void OnClick()
		 {
			 try
			 {
				 IMxDocument mxdoc = (IMxDocument)m_app.Document;
				 double currentScale = 0;

				 try
				 {
					 currentScale = mxdoc.FocusMap.MapScale;
				 }
				 catch (Exception) { }

                 IEditor editor = (IEditor)m_app.FindExtensionByName("ESRI Object Editor");
                 UID uid = new UIDClass();
                 uid.Value = "esriEditor.SnappingWindow";
                 // The snapping window is found among the editor's extensions by UID, not the
                 // application's.
                 ISnappingWindow snapWindow = (ISnappingWindow)editor.FindExtension(uid);
				 if (windowShowing)
				 {
					 snapWindow.Hide();
					 windowShowing = false;
				 }
				 else
				 {
					 snapWindow.Show();
					 windowShowing = true;
				 }

				 // For example, a scale of 24000 read before the toggle is set again afterwards; 0
				 // leaves the scale untouched.
				 if (currentScale != 0)
				 {
					  mxdoc.FocusMap.MapScale = currentScale;
				 }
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
				 // m_enabled comes from the base class and is never set here.
				 return m_enabled;
			 }
		 }
	}
}
