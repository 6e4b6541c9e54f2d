/*
 * Adds an ArcMap command that, on its first successful click, appends the
 * EditToolbar.StretchGeometryToggleCommand item to the command bar found under the UID
 * esriEditorExt.TopologyEditToolMenu. OnCreate stores the application hook and OnClick reads it.
 * The firstRun flag, set in the constructor, limits the append to once per command instance. The
 * command is always enabled.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;

namespace EditToolbar
{
    /// <summary>
    /// Summary description for LineEditingCommand.
    /// </summary>
    public class LineEditingCommand : BaseCommand
    {
        #region COM Registration Function(s)
        /// <summary>
        /// COM registration passes the class's registry key, and MxCommands records it so ArcMap
        /// lists this class among its commands; UnregisterFunction below undoes this.
        /// </summary>
        [ComRegisterFunction()]
        [ComVisible(false)]
        static void RegisterFunction(string regKey)
        {
            // Required for ArcGIS Component Category Registrar support
            //
            MxCommands.Register(regKey);
        }

        [ComUnregisterFunction()]
        [ComVisible(false)]
        static void UnregisterFunction(string regKey)
        {
            // Required for ArcGIS Component Category Registrar support
            //
            MxCommands.Unregister(regKey);
        }
        #endregion

        #region Windows API calls for getting the current mouse position
        [DllImport("user32.dll")]
        private static extern bool GetCursorPos(ref System.Drawing.Point lpPoint);
        #endregion

        /// <summary>
        /// Set only by OnCreate and left null when the hook is not an ArcMap application; OnClick
        /// then throws on its first use inside the try, and the message box reports it.
        /// </summary>
        private IApplication m_app;
        /// <summary>
        /// Cleared only after Add returns, so a click whose lookup or Add throws leaves it true and
        /// the next click tries the append again.
        /// </summary>
        private bool firstRun;

        public LineEditingCommand()
        {
            base.m_category = "DigitalEditing";
            base.m_caption = "Line Editing";
            base.m_message = "Activates Line Editing Mode";
            base.m_toolTip = "Activates Line Editing Mode";
            base.m_name = "DigitalEditing_Line Editing"; 

            // The name must match the embedded resource exactly as the assembly stores it;
            // otherwise GetManifestResourceStream returns null and no bitmap can be built.
            base.m_bitmap = new Bitmap(GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.cutpolygon.bmp"));

            firstRun = true;
        }

        // Overriden Class Methods
        public override void OnClick()
        {
            try
            {
                IMxDocument mxdoc = (IMxDocument)m_app.Document;
                IEditor editor = (IEditor)m_app.FindExtensionByName("ESRI Object Editor");

                if(firstRun)
                {
                    // One UID object serves both steps: its Value first names the bar to find,
                    // then is overwritten to name the item to add, so the Find must run before the
                    // second assignment.
                    UID itemID = new UIDClass();
                    itemID.Value = "esriEditorExt.TopologyEditToolMenu";
                    ICommandBar topeditMenu = (ICommandBar)m_app.Document.CommandBars.Find(itemID, false, false);
                    itemID.Value = "EditToolbar.StretchGeometryToggleCommand";
                    // A null before argument names no existing item to insert the new one ahead
                    // of.
                    object before = null;
                    topeditMenu.Add(itemID, ref before);

                    firstRun = false;
                }
            }
            catch (Exception err)
            {
                // Failures from the lookup or Add are shown with their stack trace and swallowed,
                // so the click returns normally.
                MessageBox.Show(err.Message + "\n" + err.StackTrace);
                
            }
            


        }

        public override void OnCreate(object hook)
        {
            if (hook != null && hook is IMxApplication)
            {
                m_app = (IApplication)hook;
            }
        }

        public override bool Enabled
        {
            get
            {
                // The getter checks nothing, so the command is enabled whatever state the editor
                // is in.
                return true;

            }
        }
    }
}
