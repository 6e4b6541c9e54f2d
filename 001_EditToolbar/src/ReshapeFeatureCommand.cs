/*
 * Adds an ArcMap command that sets the editor's current edit task to the one found under the
 * unique name LanrotraUI_ReshapeFeatureTask, then makes a command bar item, found by a fixed UID,
 * the current tool. OnCreate must store the ArcMap application first, because OnClick uses it both
 * to reach the editor extension and to look up the tool.
 */
using System;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;

namespace EditToolbar
{
    /// <summary>
    /// Summary description for ReshapeFeatureCommand.
    /// </summary>
    public class ReshapeFeatureCommand : BaseCommand
    {
        #region Windows API calls for getting the current mouse position
        [DllImport("user32.dll")]
        private static extern bool GetCursorPos(ref System.Drawing.Point lpPoint);
        #endregion

        /// <summary>
        /// Null unless OnCreate received an IMxApplication; OnClick and SetSketchTool both
        /// dereference it.
        /// </summary>
        private IApplication m_app;

        #region COM Registration Function(s)
        [ComVisible(false)]
        [ComRegisterFunction()]
        static void RegisterFunction(string regKey)
        {
            // Required for ArcGIS Component Category Registrar support
            //
            MxCommands.Register(regKey);
        }

        [ComVisible(false)]
        [ComUnregisterFunction()]
        static void UnregisterFunction(string regKey)
        {
            // Required for ArcGIS Component Category Registrar support
            //
            MxCommands.Unregister(regKey);
        }
        #endregion

        public ReshapeFeatureCommand()
        {
            base.m_category = "DigitalEditing";
            base.m_caption = "Reshape Feature";
            base.m_message = "Activates Reshape Feature Mode";
            base.m_toolTip = "Activates Reshape Feature Mode";
            base.m_name = "DigitalEditing_Reshape Feature";
        }

        #region Overriden Class Methods
        public override void OnClick()
        {
            try
            {
                IMxDocument mxdoc = (IMxDocument)m_app.Document;
                // The extension found by name is cast to IEditor here and to IEditTaskSearch on
                // the next statement, so the same object must support both interfaces.
                IEditor editor = (IEditor)m_app.FindExtensionByName("ESRI Object Editor");

                //set the current task to LanrotraUI_ReshapeFeatureTask
                editor.CurrentTask = ((IEditTaskSearch)editor).get_TaskByUniqueName("LanrotraUI_ReshapeFeatureTask");
                // This runs only after the task assignment succeeds; if the task lookup throws,
                // the current tool is left as it was.
                SetSketchTool();
            }
            catch (Exception err)
            {
                // Errors from either step are shown with their stack trace and not rethrown.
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

        /// <summary>
        /// Whatever Find returns for the UID is assigned straight to CurrentTool, with no check on
        /// it.
        /// </summary>
        private void SetSketchTool()
        {
            //make the sketch tool the current tool in the arcmap gui
            UID tool = new UIDClass();
            // Changing this identifier string changes which command bar item becomes the current
            // tool.
            tool.Value = "{B479F48A-199D-11D1-9646-0000F8037368}";
            m_app.CurrentTool = m_app.Document.CommandBars.Find(tool, false, false);
        }

        public override bool Enabled
        {
            get
            {
                // Always true: the getter does not look at the editor or its task.
                return true;
            }
        }
        #endregion
    }
}
