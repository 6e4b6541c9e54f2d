/*
 * Sets the QC area of interest to the selected features. OnCreate fetches the QC inspector
 * dockable window by its ID and keeps the QCItemList from its UserData, so this command writes
 * into the list the inspector window shows. OnClick unions the envelopes of every feature selected
 * in the focus map, enlarges the result by a quarter, zooms the active view to it, and then
 * records the extent and the SelectedFeatures mode in that shared list. Checked reads the mode
 * back, so the button shows as pressed while selected-features mode is active.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.esriSystem;

namespace EditToolbar
{
    /// <summary>
    /// Summary description for QCExtentSelected
    /// </summary>
    [Guid("E189FC55-F964-4159-BA1F-3977ABE89C99")]
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("EditToolbar.QCExtentSelected")]
    public sealed class QCExtentSelected : BaseCommand
    {
        #region private
        private IApplication m_application;
        private QCItemList items;
        #endregion

        #region COM Registration Function(s)
        [ComVisible(false)]
        [ComRegisterFunction()]
        static void RegisterFunction(Type registerType)
        {
            ArcGISCategoryRegistration(registerType);
        }

        [ComVisible(false)]
        [ComUnregisterFunction()]
        static void UnregisterFunction(Type registerType)
        {
            ArcGISCategoryUnregistration(registerType);
        }

        private static void ArcGISCategoryRegistration(Type registerType)
        {
            // The triple braces produce literal braces around the GUID, giving a key such as
            // HKEY_CLASSES_ROOT\CLSID\{<guid>}.
            string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
            MxCommands.Register(regKey);

        }

        private static void ArcGISCategoryUnregistration(Type registerType)
        {
            string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
            MxCommands.Unregister(regKey);
        }
        #endregion
        #region ArcGIS Component Category Registrar generated code
        #endregion

        public QCExtentSelected()
        {
            m_category = "CALTAVO QC"; //localizable text
            m_caption = "Selected Features";
            m_message = "Sets the QC Tools extent to use your selected features.";
            m_toolTip = "Set QC Extent to Selected Features";
            m_name = "CALTAVO QC_Set QC Extent to Selected Features";
        }

        #region Overriden Class Methods

        /// <summary>
        /// Occurs when this command is created
        /// </summary>
        /// <param name="hook">Instance of the application</param>
        public override void OnCreate(object hook)
        {
            if (hook == null)
                return;

            // Holds null if the hook is not an IApplication.
            m_application = hook as IApplication;

            //Disable if it is not ArcMap
            if (hook is IMxApplication)
                m_enabled = true;
            else
                m_enabled = false;

            // get the reference to the UID
            UID uid = new UIDClass();
            uid.Value = "EditToolbar.QCErrorInspectorWindow";

            // Get the dockable window for creating the dialog
            IDockableWindowManager dockWinMgr = (IDockableWindowManager) m_application;

            // The window must be registered under this ID, because the list taken from its
            // UserData is the state every QC command reads.
            IDockableWindow dockWin = dockWinMgr.GetDockableWindow(uid);
            items = (QCItemList)(dockWin.UserData);
        }

        #endregion

        #region Overriden Class Properties

        public override bool Checked
        {
            get
            {
                // Pressed only in SelectedFeatures mode, which OnClick sets; the list starts in
                // FullExtent mode.
                return (items.AOIMode == QCAOIModes.SelectedFeatures);
            }
        }
        #endregion

        public override void OnClick()
        {
            IMxDocument mxDoc = (IMxDocument)m_application.Document;
            mxDoc.FocusMap.get_Layers(null, true);

            IFeature pFeature;
            IEnumFeature pEnumFeature;
            IMap map = ((IMxDocument)m_application.Document).FocusMap;
            pEnumFeature = (IEnumFeature) map.FeatureSelection;
            pEnumFeature.Reset();
            if (pEnumFeature == null)
            {
                MessageBox.Show("There is no selected feature to set the extent into!\nPlease select the feature");
                return;
            }

            IEnvelope pEnv = new EnvelopeClass();
            // The envelope starts empty, so each Union grows it to cover exactly the features seen
            // so far.
            pEnv.SetEmpty();
            while ((pFeature = pEnumFeature.Next()) != null)
            {
                IGeometry ipGeom = pFeature.Shape;
                IEnvelope piEnv = ipGeom.Envelope;
                pEnv.Union(piEnv);
            }

            // Empty here when the map has no selected features.
            if (pEnv.IsEmpty)
            {
                MessageBox.Show("There is no selected feature to set the extent into!\nPlease select the feature");
                return;
            }

            // With asRatio true, width and height are scaled around the centre: a 100 by 40
            // envelope becomes 125 by 50.
            pEnv.Expand(1.25, 1.25, true);

            //Don't refresh the whole map. Only refresh Active View.
            mxDoc.ActiveView.Extent = pEnv;
            mxDoc.ActiveView.Refresh();

            // The stored extent is the enlarged envelope, not the tight union; the mode is set
            // after the extent.
            items.AOIExtent=pEnv;
            items.AOIMode = QCAOIModes.SelectedFeatures;
        }
    }
}
