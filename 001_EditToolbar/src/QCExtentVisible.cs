using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.esriSystem;
using System.Runtime.InteropServices;

namespace EditToolbar
{
	/// <summary>
	/// This Guid is the CLSID in the registry key built at registration. Changing it registers the
	/// command under a different key.
	/// </summary>
	[Guid("FFE823DC-82D3-459a-BAF9-1390FC9955EE"), ClassInterface(ClassInterfaceType.None)]
	[ProgId("EditToolbar.QCExtentVisible")]
	public sealed class QCExtentVisible : BaseCommand
	{
		#region COM Registration Function(s)
		[ComRegisterFunction, ComVisible(false)]
		private static void RegisterFunction(System.Type registerType)
		{
			// Required for ArcGIS Component Category Registrar support
			ArcGISCategoryRegistration(registerType);
		}

		[ComUnregisterFunction, ComVisible(false)]
		private static void UnregisterFunction(System.Type registerType)
		{
			// Required for ArcGIS Component Category Registrar support
			ArcGISCategoryUnregistration(registerType);
		}

		#region ArcGIS Component Category Registrar generated code
		/// <summary>
		/// Required method for ArcGIS Component Category registration -
		/// Do not modify the contents of this method with the code editor.
		/// </summary>
		private static void ArcGISCategoryRegistration(System.Type registerType)
		{
			// Doubled braces are format escapes. For this type the key becomes
			// "HKEY_CLASSES_ROOT\CLSID\{ffe823dc-82d3-459a-baf9-1390fc9955ee}".
			string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
			MxCommands.Register(regKey);
		}
		/// <summary>
		/// Required method for ArcGIS Component Category unregistration -
		/// Do not modify the contents of this method with the code editor.
		/// </summary>
		private static void ArcGISCategoryUnregistration(System.Type registerType)
		{
			string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
			MxCommands.Unregister(regKey);
		}

		#endregion
		#endregion

		#region private variables
        private IApplication m_application;
		private QCItemList items;
		private IMxDocument mxDoc;
		#endregion

		// constructor
		public QCExtentVisible()
		{
			base.m_category = "CALTAVO QC"; 
			base.m_caption = "Visible Extent";
			base.m_message = "Sets the QC Tools extent to the visible extent of your data layers.";
			base.m_toolTip = "Set QC Extent to Visible";
			base.m_name = "CALTAVO QC_Set QC Extent to Visible Extent";
		}

		public override void OnCreate(object hook)
		{
			if (hook == null)
				return;

			m_application = hook as IApplication;
			// The document is read before the ArcMap check, so the hook must already be an
			// IApplication here, even in a host where the command ends up disabled.
			mxDoc = (IMxDocument)m_application.Document;

			//Disable if it is not ArcMap
			if (hook is IMxApplication)
				base.m_enabled = true;
			else
				base.m_enabled = false;

			UID uid = new UIDClass();
            uid.Value = "EditToolbar.QCErrorInspectorWindow";

            // The QC item list comes from the error inspector window's UserData. That window must
            // be registered under this ProgID before OnCreate, and changes made here go to the
            // object it hands out.
            IDockableWindowManager pManager = (IDockableWindowManager)m_application;
            IDockableWindow pErrorInspector = pManager.GetDockableWindow(uid);

			items = (QCItemList)pErrorInspector.UserData;
		}

		public override bool Checked
		{
			get
			{
				// Checked is true only while visible-extent mode is set, so choosing another area
				// mode unchecks this button.
				return items.AOIMode == QCAOIModes.VisibleExtent;
			}
		}

		public override void OnClick()
		{
			// The mode and the extent are set together, so the list never holds visible-extent
			// mode with a stale extent from this click.
			items.AOIMode = QCAOIModes.VisibleExtent;
			IEnvelope env;
			env=mxDoc.ActiveView.Extent; //This doesn't work if the tool is called from ArcCatalog.

			mxDoc.FocusMap.ClearSelection();
			IActiveView pActiveView;
			// The focus map's own display is used, not the document's active view. In layout view
			// the extent therefore still comes from the map frame.
			pActiveView = (IActiveView)mxDoc.FocusMap;
			IEnvelope pTransEnv;
			// FittedBounds is the visible area after fitting to the window's aspect ratio, so it
			// matches what is actually on screen.
			pTransEnv = pActiveView.ScreenDisplay.DisplayTransformation.FittedBounds;
			items.AOIExtent = pTransEnv;
		}
	}
}
