using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Drawing;
using System.Reflection;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.EditorExt;

namespace EditToolbar
{
    /// <summary>
    /// Summary description for SnapDistanceCommand.
    /// </summary>
    public class SnapDistanceCommand : BaseCommand
    {
        #region private
        private IApplication m_app;
        private SnapDistanceDialog sdd;
        #endregion
        #region Win GUI
        [DllImport("user32.dll")]
        private static extern bool GetCursorPos(ref Point lpPoint);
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

        public SnapDistanceCommand()
        {
            // One dialog is created per command and reused on every click. Each click updates its
            // snap environment and position.
            sdd = new SnapDistanceDialog();

            m_category = "DigitalEditing";  //localizable text
            m_caption = "Snap Distance"; //localizable text
            m_message = "Displays a form allowing you to set the snap distance";  //localizable text
            m_toolTip = "Displays a form allowing you to set the snap distance";  //localizable text
            m_name = "DigitalEditing_Snap Distance Command";   //unique id, non-localizable (e.g. "MyCategory_MyCommand")

            m_bitmap = new Bitmap(this.GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.snapdistance.bmp"));
        }


        #region Properties


        #endregion
        ~SnapDistanceCommand()
        {
            sdd.Dispose();
        }

        #region Overriden Class Methods

        /// <summary>
        /// Occurs when this command is clicked
        /// </summary>
        public override void OnClick()
        {
            try
            {
                
                // The cursor position is in screen coordinates, which SetDialogLocation compares with the
                // primary screen bounds.
                Point curPoint = System.Windows.Forms.Cursor.Position;

                //try and find our editor
                ESRI.ArcGIS.Editor.IEditor editor = (ESRI.ArcGIS.Editor.IEditor)m_app.FindExtensionByName("ESRI Object Editor");

                // The editor extension is used as the snap environment. If it is missing or not an
                // ISnapEnvironment, the cast throws and the error is shown.
                sdd.SnapEnvironment = (ISnapEnvironment)editor;


                this.SetDialogLocation(curPoint);
                sdd.Show();
                sdd.Activate();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
            }
        }

        
        /// <summary>
        /// Places the dialog by the cursor. If it would cross the primary screen's right or bottom
        /// edge, it opens to the left or above, with its far corner 5 pixels past the cursor. For
        /// example, on a 1920-wide screen with a 300-wide dialog, cursor x 1700 gives Left 1405,
        /// while cursor x 500 gives Left 495.
        /// </summary>
        private void SetDialogLocation(Point pnt)
        {
            Rectangle scr = Screen.PrimaryScreen.Bounds;

            if(sdd.Width + pnt.X >= scr.Right)
            {
                sdd.Left = pnt.X - sdd.Width + 5;
            }
            else
            {
                sdd.Left = pnt.X - 5;
            }

            if(sdd.Height +  pnt.Y >= scr.Bottom)
            {
                sdd.Top = pnt.Y - sdd.Height + 5;
            }
            else
            {
                sdd.Top = pnt.Y - 5;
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
                return m_enabled;
            }
        }
        #endregion
    }
}
