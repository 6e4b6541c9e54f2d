using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Drawing;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Carto;

namespace EditToolbar
{
    /// <summary>
    /// Summary description for ToggleTOCCommand.
    /// </summary>
    public class ToggleTOCCommand : BaseCommand
    {
        #region private
        private IApplication m_app;
        #endregion

        #region COM Registration Function(s)
        [ComRegisterFunction()]
        [ComVisible(false)]
        static void RegisterFunction(string regKey)
        {
            // Required for ArcGIS Component Category Registrar support
            MxCommands.Register(regKey);
        }
        [ComVisible(false)]
        [ComUnregisterFunction()]
        static void UnregisterFunction(string regKey)
        {
            // Required for ArcGIS Component Category Registrar support
            MxCommands.Unregister(regKey);
        }

        #endregion
        #region Component Category Registrar generated code
        #endregion

        public ToggleTOCCommand()
        {
            m_category = "DigitalEditing";  //localizable text
            m_caption = "Toggle Table of Contents";  //localizable text
            m_message = "Toggles the table of contents on or off without affecting scale";  //localizable text
            m_toolTip = "Toggles the table of contents window on or off without affecting scale";  //localizable text
            m_name = "DigitalEditing_Toggle Table of Contents Command";   //unique id, non-localizable (e.g. "MyCategory_MyCommand")

            m_bitmap = new Bitmap(this.GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.toggletoc.bmp"));
        }

        #region Overriden Class Methods

        /// <summary>
        /// Occurs when this command is clicked
        /// </summary>
        public override void OnClick()
        {
            try
            {
                IMxDocument mapDoc = (IMxDocument)m_app.Document;
                // 0 means no scale could be read, and then no scale is restored. Showing or hiding
                // the table of contents resizes the map display, which changes the scale, so the
                // old value is put back afterwards.
                double scale = 0d;

                try
                {
                    scale = mapDoc.FocusMap.MapScale;
                }
                catch (Exception)
                {
                }

                UID dockWinID = new UIDClass();

                // CLSID of the standard table of contents dockable window.
                dockWinID.Value = "{368131A0-F15F-11D3-A67E-0008C7DF97B9}";
                IDockableWindowManager dockWinMgr = (IDockableWindowManager)m_app;
                IDockableWindow dockWin = dockWinMgr.GetDockableWindow(dockWinID);

                if(dockWin.IsVisible())
                {
                    dockWin.Show(false);
                }
                else
                {
                    dockWin.Show(true);
                }

                if(scale != 0.0)
                {
                    mapDoc.FocusMap.MapScale = scale;
                }

            }
            catch (Exception ex)
            {
                // Any failure, including a null m_app when the hook was not ArcMap, is reported in
                // a message box.
                MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
            }
        }

        /// <summary>
        /// Occurs when this command is created
        /// </summary>
        /// <param name="hook">Instance of the application</param>
        public override void OnCreate(object hook)
        {
            if (hook != null && hook is IMxApplication)
            {
                m_app = (IApplication)hook;
            }
        }

        #endregion
        #region Overriden Class Properties

        /// <summary>
        /// Gets whether this command is enabled
        /// </summary>
        /// <value>true indicates the command is enabled</value>
        public override bool Enabled
        {
            get
            {
                // Returns the base class's m_enabled flag, which this class never changes.
                return m_enabled;
            }
        }
        #endregion
    }
}
