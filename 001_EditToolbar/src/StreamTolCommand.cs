/*
 * Shows a stream tolerance dialog next to the mouse pointer in ArcMap. The constructor builds one
 * dialog that lives as long as the command, and the finalizer disposes it. OnCreate stores the
 * application only when the hook is ArcMap. OnClick gets the editor extension, gives its edit
 * properties to the dialog, places the dialog with SetDialogLocation and then shows and activates
 * it.
 */
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.Framework;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

namespace EditToolbar
{
	/// <summary>
	/// Command that shows the stream tolerance dialog.
	/// </summary>
	public class StreamTolCommand : BaseCommand
	{
		private IApplication m_app;

		private StreamTolDialog std;

		#region DllImports
		[DllImport("user32.dll")]
		private static extern bool GetCursorPos(ref Point lpPoint);
		#endregion

		#region ArcGIS Component Category Registration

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

		public StreamTolCommand()
		{
			// The same dialog instance is reused on each click, so each OnClick replaces its
			// EditProps with the current editor's properties.
			std = new StreamTolDialog();

			base.m_category = "DigitalEditing"; 
			base.m_caption = "Stream Tolerance";
			base.m_message = "Displays a form allowing you to set the stream mode tolerance";
			base.m_toolTip = "Displays a form allowing you to set the stream mode tolerance";
			base.m_name = "DigitalEditing_Stream Tolerance";

			base.m_bitmap = new Bitmap(GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.streamtolerance.bmp"));
		}

		~StreamTolCommand() 
		{
			std.Dispose();
		}

		#region Overridden Class Methods

		/// <summary>
		/// Occurs when this command is created
		/// </summary>
		/// <param name="hook">Instance of the application</param>
		public override void OnCreate(object hook)
		{
			if (hook != null)
			{
				if (hook is IMxApplication)
				{
					m_app = (IApplication) hook;
				}
			}
		}

		/// <summary>
		/// Occurs when this command is clicked
		/// </summary>
		public override void OnClick()
		{
			try
			{
                // The cursor position is read first, so the dialog opens where the command was
                // clicked.
                Point cursPos = System.Windows.Forms.Cursor.Position;
                IEditor edit = (IEditor) m_app.FindExtensionByName("ESRI Object Editor");
                std.EditProps = edit as IEditProperties;
                SetDialogLocation(cursPos);
				std.Show();
                std.Activate();
            }
            catch (System.Exception ex)
            {
                MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
            }
		}

		/// <summary>
		/// Puts the dialog's corner 5 pixels inside the cursor. It flips to the left of or above
		/// the cursor when it would reach the primary screen's right or bottom edge. Example: width
		/// 300, X 1800, right 1920 gives 2100 &gt;= 1920, so Left = 1800 - 300 + 5 = 1505.
		/// </summary>
		private void SetDialogLocation(Point pnt)
		{
            Rectangle screenBounds = Screen.PrimaryScreen.Bounds;
            if ((std.Width + pnt.X) >= screenBounds.Right)
            {
                std.Left = (pnt.X - std.Width) + 5;
            }
            else
            {
                std.Left = pnt.X - 5;
            }
            if ((std.Height + pnt.Y) >= screenBounds.Bottom)
            {
                std.Top = (pnt.Y - std.Height) + 5;
            }
            else
            {
                std.Top = pnt.Y - 5;
            }
		}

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
