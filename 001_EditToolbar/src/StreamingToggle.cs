using System;
using System.Drawing;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ADF.CATIDs;

using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Editor;

namespace EditToolbar
{
	/// <summary>
	/// Summary description for StreamingToggle.
	/// </summary>
	[Guid("cbdf299a-b9cb-47a3-a9e5-5c7038bbb805")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("EditToolbar.StreamingToggle")]
	public class StreamingToggle : BaseCommand
	{
		private IApplication m_app;
		private ISketchTool sketchTool;
		private ICommandItem self_awareness;
		private Bitmap onIcon;
		private Bitmap offIcon;
		private IntPtr offBitmap;
		private IntPtr onBitmap;

		#region Extern function definitions
		[DllImport("gdi32.dll")]
		public static extern bool DeleteObject (IntPtr hObject);
		#endregion

		#region COM Registration Function(s)
		[ComRegisterFunction(), ComVisible(false)]
		static void RegisterFunction(string regKey)
		{			
			// Required for ArcGIS Component Category Registrar support
			MxCommands.Register(regKey);
		}

		[ComUnregisterFunction(), ComVisible(false)]
		static void UnregisterFunction(string regKey)
		{			
			// Required for ArcGIS Component Category Registrar support
			MxCommands.Unregister(regKey);
		}
		#endregion
		public StreamingToggle()
		{
			base.m_category = "DigitalEditing"; //localizable text
			base.m_caption = "Streaming";  //localizable text
			base.m_message = "Toggles stream mode editing";  //localizable text 
			base.m_toolTip = "Streaming";  //localizable text
			base.m_name = "DigitalEditing_Streaming Toggle";   //unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
			 // The resource names follow the default namespace plus folder, so moving or renaming
			 // the image files breaks this load at construction.
			 offIcon = new Bitmap(GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.StreamingToggleOff.bmp"));
			onIcon = new Bitmap(GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.StreamingToggleOn.bmp"));
			// Set the image to be transparent
			offIcon.MakeTransparent(offIcon.GetPixel(0,0));
			onIcon.MakeTransparent(onIcon.GetPixel(0,0));

			//Set Bitmaps
			offBitmap = offIcon.GetHbitmap();
			onBitmap = onIcon.GetHbitmap();
			
		}
		/// <summary>
		/// The handles come from GetHbitmap and are not tracked by the garbage collector, so they
		/// are freed here with DeleteObject.
		/// </summary>
		~StreamingToggle()
		{
			// A zero handle means no bitmap was created, and nothing is freed then. Where gdi32 has
			// no DeleteObject (Mono), the handles are freed with the process.
			try
			{
				if (offBitmap != IntPtr.Zero)
					DeleteObject (offBitmap);
				if (onBitmap != IntPtr.Zero)
					DeleteObject (onBitmap);
			}
			catch (EntryPointNotFoundException)
			{
			}
		}
		#region Overridden Class Methods

		/// <summary>
		/// If m_Hook is not null, do whatever initialization is needed, otherwise cache the hook and use initialize later.
		/// </summary>
		/// <param name="hook">The hook.</param>
		public override void OnCreate(object hook)
		{
			if (hook != null)
			{
				if (hook is IMxApplication)
				{
					m_app = (IApplication)hook;//
				}
			}
		}

		/// <summary>
		/// Turns streaming of the Editor's sketch tool on or off; the bitmap follows it.
		/// </summary>
		public override void OnClick()
		{
			UID sketchID = new UIDClass();
			sketchID.Value = "{B479F48A-199D-11D1-9646-0000F8037368}";
			sketchTool = (ISketchTool)m_app.Document.CommandBars.Find(sketchID, false, false).Command;
			sketchTool.IsStreaming = !sketchTool.IsStreaming;
		}

		/// <summary>
		/// Indicates if this command is enabled
		/// </summary>
		public override bool Enabled
		{
			get
			{return true;
			}
		}
		public override int Bitmap
		{get
		 {
			 // sketchTool is set by the first click; until then the off image is returned.
			 if (sketchTool != null)
			 {
				 if (sketchTool.IsStreaming == true)
					 return unchecked((int)onBitmap.ToInt64());
				 else
					return unchecked((int)offBitmap.ToInt64());
			 }

             return unchecked((int)offBitmap.ToInt64()); 
		 }
		}
		#endregion
	}
}
