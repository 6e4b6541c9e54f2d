using System;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.SystemUI;

namespace EditToolbar
{
	/// <summary>
	/// Summary description for QCExtentFull.
	/// </summary>
	[Guid("15f3b469-9774-4292-813e-e8cb0cd28cf2")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("EditToolbar.QCExtentFull")]
    public sealed class QCExtentFull : BaseCommand
    {
        #region COM Registration Function(s)

        [ComRegisterFunction()]
        [ComVisible(false)]
        static void RegisterFunction(Type registerType)
        {
            // Required for ArcGIS Component Category Registrar support
            ArcGISCategoryRegistration(registerType);
        }

        #region ArcGIS Component Category Registrar generated code
        /// <summary>
        /// Required method for ArcGIS Component Category registration -
        /// Do not modify the contents of this method with the code editor.
        /// </summary>
        private static void ArcGISCategoryRegistration(Type registerType)
        {
            // {{ and }} are literal braces. This class's GUID gives
            // HKEY_CLASSES_ROOT\CLSID\{15f3b469-9774-4292-813e-e8cb0cd28cf2}.
            string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
            MxCommands.Register(regKey);
            
        }
        /// <summary>
        /// Required method for ArcGIS Component Category unregistration -
        /// Do not modify the contents of this method with the code editor.
        /// </summary>
        private static void ArcGISCategoryUnregistration(Type registerType)
        {
            string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
            MxCommands.Unregister(regKey);
        }

        #endregion

        [ComUnregisterFunction()]
        [ComVisible(false)]
        static void UnregisterFunction(Type registerType)
        {
            // Required for ArcGIS Component Category Registrar support
            ArcGISCategoryUnregistration(registerType);
        }


        #endregion

        private IApplication m_application;
        private QCItemList items;

		public QCExtentFull()
		{
            base.m_category = "SRITB QC";  //group name in customization dialog
            base.m_caption = "Full Extent";
            base.m_message = "Sets the QC Tools extent to the full extent of your data layers.";  
            base.m_toolTip = "Set QC Extent to Full";  
            base.m_name = "SRITB QC_Set QC Extent to Full";   
		}

        public override void OnCreate(object hook)
        {
            // A null hook returns before the QC items are read. items then stays null, and Checked
            // and OnClick throw on it.
            if (hook == null)
                return;

            m_application = hook as IApplication;

            // The command is enabled only in ArcMap, but other hosts still go on to read the
            // dockable window below.
            if (hook is IMxApplication)
                m_enabled = true;
            else
                m_enabled = false;

            //get QCItems
            UID uid = new UIDClass();
            // The QC items are shared through the error inspector window's UserData, so this
            // command and the window act on the same QCItemList. The window must exist and hold a
            // QCItemList when this command is created.
            uid.Value = "EditToolbar.QCErrorInspectorWindow";
            IDockableWindowManager mgr = (IDockableWindowManager)m_application;
            IDockableWindow dw = mgr.GetDockableWindow(uid);
            items = (QCItemList)dw.UserData;
        }

        public override bool Checked
        {
            get
            {
                // This follows the shared AOIMode, so the item shows a check whenever full extent
                // mode is set, whoever set it.
                return (items.AOIMode == QCAOIModes.FullExtent);
            }
        }

        /// <summary>
        /// AOIMode and AOIExtent are set together, only once a feature layer is selected.
        /// </summary>
        public override void OnClick()
        {
            //get full extent for selected dataset
            IMxDocument doc = (IMxDocument)m_application.Document;
            // No selection, or a selected item that is not a feature layer (a group or raster
            // layer), gives null and is handled below.
            IFeatureLayer pFL = doc.SelectedItem as IFeatureLayer;

            if (pFL == null)
            {
                System.Windows.Forms.MessageBox.Show("No layer is selected!");
                return;
            }
            //adjust qcitems
            items.AOIMode = QCAOIModes.FullExtent;
            ILayer pLay;
            pLay = doc.SelectedLayer;
            // The extent is read from SelectedLayer, not from pFL, and is that layer's area of
            // interest.
            items.AOIExtent = pLay.AreaOfInterest;
        }
    }
}
