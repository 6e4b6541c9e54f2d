/*
 * Implements an ArcMap command that asks the digital editing extension to switch to the QC toolbar
 * when clicked. OnCreate stores the application hook that OnClick relies on. The command's enabled
 * and checked state comes from base flags that the ICheckableMenuItem methods set as a pair, and
 * Enabled reports that flag.
 */
using System;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.EditorExt;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.DataSourcesFile;

using System.Windows.Forms;


namespace EditToolbar
{
	/// <summary>
	/// Summary description for TEQCCommand.
	/// </summary>
	[ComVisible(true)]
	[Guid("fc8232ad-e9bd-49ad-9d4a-ae1d679c75a6")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("EditToolbar.TEQCCommand")]
	public class TEQCCommand : BaseCommand, ICheckableMenuItem
	{
		/// <summary>
		/// Stays null unless OnCreate got an IMxApplication hook; OnClick then throws on its first
		/// use, and the catch block shows the message.
		/// </summary>
		private IApplication m_app;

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

		public TEQCCommand()
		{
			base.m_category = "DigitalEditing"; //localizable text
			base.m_caption = "QA/QC Toolbar";	//localizable text
			base.m_message = "Switches to the QA/QC toolbar";	//localizable text
			base.m_toolTip = "Switches to the QA/QC toolbar";	//localizable text
			base.m_name = "DigitalEditing_QA Command";   //unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
		}

		public override void OnClick()
		{
			try
			{
				// The extension is looked up by this exact name on every click; if the lookup or
				// the switch throws, the error and stack trace go to a message box.
				DigitalEditingExtension deExt = (DigitalEditingExtension)m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit");
				deExt.SwitchToToolbar("SRITB - QC Toolbar");
			}
			catch (Exception ex)
			{
				System.Windows.Forms.MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
			}
		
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
		/// Only the two ICheckableMenuItem methods in this class change m_enabled.
		/// </summary>
		public override bool Enabled
		{
			get
			{
				return m_enabled;
			}
		}
		#region ICheckableMenuItem Members

		/// <summary>
		/// Sets checked and disabled together, so Enabled then returns false.
		/// </summary>
		public void SetCheckedAndDisabled()
		{
			this.m_checked = true;
			this.m_enabled = false;
		}

		public void SetUnCheckedAndEnabled()
		{
			this.m_checked = false;
			this.m_enabled = true;
		}

		#endregion
	}
	#region ICommandWithListeners
		/// <summary>
		/// Summary description for ICommandWithListeners.
		/// </summary>
		interface ICommandWithListeners
		{
			void DeactivateAllListeners();
		}
		#endregion

	/// <summary>
	/// Lets callers flip both flags on a command without knowing its concrete class.
	/// </summary>
	interface ICheckableMenuItem
	{
		void SetCheckedAndDisabled();
		void SetUnCheckedAndEnabled();
	}
}
