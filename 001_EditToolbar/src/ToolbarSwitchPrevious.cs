/*
 * Asks the digital-editing extension to switch back to the previous toolbar when clicked,
 * reporting any exception in a message box. The extension is looked up by name on every click, and
 * SetCaption lets other code replace the button's caption at run time.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;

namespace EditToolbar
{
	/// <summary>
	/// Summary description for ToolbarSwitchPrevious.
	/// </summary>
	[Guid("6299abe5-e900-473f-8a52-077d921139e3")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("EditToolbar.ToolbarSwitchPrevious")]
	public class ToolbarSwitchPrevious : ESRI.ArcGIS.ADF.BaseClasses.BaseCommand
	{
		[ComVisible(false)]
		[ComRegisterFunction()]
		static void RegisterFunction(string regKey)
		{
			// Registers in the ArcMap commands category so the button can be added to toolbars.
			MxCommands.Register(regKey);
		}

		[ComUnregisterFunction()]
		[ComVisible(false)]
		static void UnregisterFunction(string regKey)
		{
			MxCommands.Unregister(regKey);
		}

		IApplication m_app;
		
		#region Class Constructor
		public ToolbarSwitchPrevious()
		{
			m_category = "DigitalEditing"; //localizable text
			m_caption = "Previous";  //localizable text
			m_message = "Switches to the previous toolbar";  //localizable text
			m_toolTip = "Switches to the previous toolbar";  //localizable text
			m_name = "DigitalEditing_Switch Previous Toolbar";   //unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

			m_bitmap = new Bitmap(GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.arrow_left.bmp"));
		}
		#endregion

		public override void OnClick()
		{
			try
			{
				// If no extension has this name the cast yields null, so the next call throws and
				// the catch block shows it.
				DigitalEditingExtension de = (DigitalEditingExtension)m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit");

				de.SwitchToPreviousToolbar();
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

		public void SetCaption(string newcaption)
		{
			// Changes only the caption; the message, tooltip and name keep their constructor
			// values.
			m_caption = newcaption;
		}
	}
}
