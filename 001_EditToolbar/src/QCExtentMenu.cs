using System;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ADF.BaseClasses;

namespace EditToolbar
{
	/// <summary>
	/// Summary description for QCExtentMenu.
	/// </summary>
	[Guid("386e0825-c8ad-4600-8fac-788932917111")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("EditToolbar.QCExtentMenu")]
	public sealed class QCExtentMenu : BaseMenu
	{
		#region COM Registration Function(s)
		/// <summary>
		/// This registers the class in the command bars category, so it is offered as a menu rather
		/// than a command.
		/// </summary>
		[ComRegisterFunction()]
		[ComVisible(false)]
		static void RegisterFunction(Type registerType)
		{
			// Required for ArcGIS Component Category Registrar support
			ArcGISCategoryRegistration(registerType);
		}

		[ComUnregisterFunction()]
		[ComVisible(false)]
		static void UnregisterFunction(Type registerType)
		{
			// Required for ArcGIS Component Category Registrar support
			ArcGISCategoryUnregistration(registerType);
		}

		#region ArcGIS Component Category Registrar generated code
		/// <summary>
		/// Required method for ArcGIS Component Category registration -
		/// Do not modify the contents of this method with the code editor.
		/// </summary>
		private static void ArcGISCategoryRegistration(Type registerType)
		{
			// {{ and }} are literal braces. This class's GUID gives
			// HKEY_CLASSES_ROOT\CLSID\{386e0825-c8ad-4600-8fac-788932917111}.
			string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
			MxCommandBars.Register(regKey);
		}
		/// <summary>
		/// Required method for ArcGIS Component Category unregistration -
		/// Do not modify the contents of this method with the code editor.
		/// </summary>
		private static void ArcGISCategoryUnregistration(Type registerType)
		{
			string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
			MxCommandBars.Unregister(regKey);
		}

		#endregion
		#endregion

		public QCExtentMenu()
		{
			// These strings match the ProgId attributes of the extent commands, such as
			// EditToolbar.QCExtentFull, so renaming one means changing both. The items appear in
			// this order.
			base.AddItem("EditToolbar.QCExtentFull");
			base.AddItem("EditToolbar.QCExtentVisible");
			base.AddItem("EditToolbar.QCExtentSelected");
		}

		#region Overriden Class Methods

		/// <summary>
		/// The caption of the custom main menu
		/// </summary>
		public override string Caption
		{
			get
			{
                return "QC Extent";
			}
		}

		/// <summary>
		/// Name property
		/// </summary>
		public override string Name
		{
			get
			{
				return "QCExtentMenu";
			}
		}
		#endregion
	}
}
