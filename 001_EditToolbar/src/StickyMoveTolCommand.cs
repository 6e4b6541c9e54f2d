using System;
using System.Drawing;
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
	/// Summary description for StickyMoveTolCommand.
	/// </summary>
	[Guid("87f29b38-7426-4cd1-8f67-6ea58f79d5a8")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("EditToolbar.StickyMoveTolCommand")]
	public class StickyMoveTolCommand : BaseCommand
	{
		#region External DLL Imports
		[DllImport("user32.dll")]
		static extern bool GetCursorPos(ref System.Drawing.Point lpPoint);
		#endregion
		private StickyMoveTolDialog smtd;
		private IApplication m_app;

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
		public StickyMoveTolCommand()
		{
			// One dialog is created per command and reused on every click, so its position and
			// settings persist between showings.
			smtd = new StickyMoveTolDialog();
			base.m_category = "DigitalEditing"; //localizable text 
			base.m_caption = "Sticky Move Tolerance";  //localizable text 
			base.m_message = "Displays a form allowing you to set the sticky move tolerance";
			base.m_toolTip = "Displays a form allowing you to set the sticky move tolerance";  //localizable text 
			base.m_name = "DigitalEditing_Sticky Move Tolerance";   //unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

			// As with the other commands, the bitmap is loaded from an embedded resource whose
			// name must match the assembly namespace and folder.
			m_bitmap = new Bitmap(GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.stickymove.bmp"));
		}
		/// <summary>
		/// The dialog lives as long as the command, so it is disposed only when this object is
		/// finalized.
		/// </summary>
		~StickyMoveTolCommand()
		{
			smtd.Dispose();
		}
		#region Overridden Class Methods

		/// <summary>
		/// Occurs when this command is clicked
		/// </summary>
		public override void OnClick()
		{
			try
			{
				// The cursor position is read before the dialog is placed so that it opens under
				// the pointer.
				System.Drawing.Point MouseLoc = System.Windows.Forms.Cursor.Position;
				// The editor extension is found by its registered name and cast to
				// IEditProperties2 so the dialog can read and write the tolerance.
				IEditor pEd = (IEditor)m_app.FindExtensionByName("ESRI Object Editor");
				smtd.EditProps  = (IEditProperties2)pEd ;
				SetDialogLocation(MouseLoc);
				// Show rather than ShowDialog keeps the dialog modeless, so ArcMap stays usable
				// while it is open.
				smtd.Show();
				smtd.Activate();
			}
			catch(Exception ex)
			{
				MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
			}

		}
		/// <summary>
		/// Only the primary screen's bounds are used; if the dialog would pass the right or bottom
		/// edge it opens to the left or above the point instead. For example, a 200-wide dialog at
		/// X 1800 on a 1920-wide screen gets Left 1605.
		/// </summary>
		private void SetDialogLocation(Point pnt)
		{
			Rectangle resolution;
			
			resolution = System.Windows.Forms.Screen.PrimaryScreen.Bounds;
			if(smtd.Width + pnt.X >= resolution.Right)
				smtd.Left = (pnt.X - smtd.Width) + 5;
			else
				smtd.Left = pnt.X - 5;
			if(smtd.Height + pnt.Y >= resolution.Bottom)
				smtd.Top = (pnt.Y - smtd.Height) + 5;
			else
				smtd.Top = pnt.Y - 5;
		}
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
		/// Indicates if this command is enabled
		/// </summary>
		public override bool Enabled
		{
			get
			{
				return m_enabled;
			}
		}
		#endregion
	}
}
