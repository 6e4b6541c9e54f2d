using System;
using ESRI.ArcGIS.ADF.CATIDs;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;

namespace EditToolbar
{
	/// <summary>
	/// Summary description for TEEditToolbarCommand.
	/// </summary>
	public class TEEditToolbarCommand : ESRI.ArcGIS.ADF.BaseClasses.BaseCommand, ICheckableMenuItem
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
		public TEEditToolbarCommand()
		{
			base.m_category = "DigitalEditing"; //localizable text 
			base.m_caption = "Edit Toolbar";
			base.m_message = "Switches to the Edit toolbar";
			base.m_toolTip = "Switches to the Edit toolbar";
			base.m_name = "DigitalEditing_Edit Toolbar Command";
		}
    
		public override void OnClick()
		{
			try
			{
				// The extension is looked up by name on every click. Any failure, including a null
				// m_app or a failed cast, is shown in a message box and not passed to the host.
				DigitalEditingExtension ext = (DigitalEditingExtension)m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit");
				ext.SwitchToToolbar("SRITB - Edit Toolbar");
			}
			catch (Exception e)
			{
				System.Windows.Forms.MessageBox.Show(e.Message + "\n" + e.StackTrace); 
			}
		}

		public override void OnCreate(object hook)
		{
			if ( hook != null)
			{
				// m_app is set only for an IMxApplication hook; otherwise it stays null and
				// OnClick fails into its catch.
				if (hook is IMxApplication)
					m_app = (IApplication) hook;
			}
		}

		public override bool Enabled
		{
			get // returns enabled / disabled state of the popup item (ICheckableMenuItem Interface)
			{
				// Reflects only the last setter call below. Nothing else here changes it.
				return this.m_enabled;
			}
		}

		// simple state function to alter 'checked' state of the popup menu item to 'disabled
		public void SetCheckedAndDisabled()
		{
			// Checked and enabled are always flipped together, in opposite directions.
			this.m_checked = true;
			this.m_enabled = false;
		}

		// simple state function to alter 'checked' state of the popup menu item to 'enabled
		public void SetUnCheckedAndEnabled()
		{
			this.m_checked = false;
			this.m_enabled = true;
		}
	}
}
