/*
 * Shows a dialog for choosing selectable layers next to the mouse cursor. The command creates one
 * SelectableLayersDialog in its constructor and reuses it on every click. OnClick reads the cursor
 * position, collects the focus map's layers filtered by a fixed UID, hands that enumeration to the
 * dialog, and then positions, shows and activates it. SetDialogLocation keeps the dialog inside
 * the primary screen by flipping it to the other side of the cursor near the right or bottom edge.
 * The dialog is disposed only when the command is finalized.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Drawing;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.esriSystem;

namespace EditToolbar
{
    /// <summary>
    /// Summary description for SelectableLayersCommand
    /// </summary>
    public class SelectableLayersCommand : BaseCommand
    {
        #region private
        private IApplication m_app;
        private SelectableLayersDialog sld;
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

        public SelectableLayersCommand()
        {
            // A single dialog instance serves every click, so its state persists between uses.
            sld = new SelectableLayersDialog();

            m_category = "DigitalEditing";  //localizable text
            m_caption = "Selectable Layers";  //localizable text
            m_message = "Displays a form allowing you to set the selectable layers";  //localizable text
            m_toolTip = "Displays a form allowing you to set the selectable layers";  //localizable text
            m_name = "DigitalEditing_Selectable Layers";   //unique id, non-localizable (e.g. "MyCategory_MyCommand")

            m_bitmap = new Bitmap(this.GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.selectablelayers.bmp"));
        }


        #region Properties


        #endregion
        /// <summary>
        /// The dialog lives as long as the command and is disposed only here.
        /// </summary>
        ~SelectableLayersCommand()
        {
            sld.Dispose();

        }

        #region Overriden Class Methods

        /// <summary>
        /// Occurs when this command is clicked
        /// </summary>
        public override void OnClick()
        {
            try
            {
                // Read first, in screen coordinates, which SetDialogLocation compares with the
                // primary screen's bounds.
                Point curPoint = System.Windows.Forms.Cursor.Position;

                IMxDocument doc = (IMxDocument)(m_app.Document);
                UID uid = new UIDClass();
                // Only layers matching this UID are enumerated.
                uid.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}";
                IEnumLayer layers = null;

                bool layersFound = true;
                try
                {
                    // The second argument makes the enumeration include layers nested in group
                    // layers.
                    layers = doc.FocusMap.get_Layers(uid, true);
                }
                catch (Exception ex)
                {
                    ex.ToString();
                    // A failure here ends in the "No Layers!" message instead of the outer
                    // stack-trace box.
                    layersFound = false;
                }

                if (layersFound)
                {
                    // Assigned on every click, so the dialog works with the map's current layers.
                    sld.layers = layers;

                    this.SetDialogLocation(curPoint);
                    sld.Show();
                    sld.Activate();
                }
                else
                {
                    MessageBox.Show("No Layers!");
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
            }
        }

        /// <summary>
        /// With a screen 1920 pixels wide and a dialog 300 wide, a cursor at x 1800 gives 2100,
        /// which is at least 1920, so Left becomes 1800 - 300 + 5 = 1505. At x 400, Left becomes
        /// 395. The vertical position follows the same rule against the bottom edge.
        /// </summary>
        private void SetDialogLocation(Point pnt)
        {
            Rectangle scr = Screen.PrimaryScreen.Bounds;

            if (sld.Width + pnt.X >= scr.Right)
            {
                sld.Left = pnt.X - sld.Width + 5;
            }
            else
            {
                sld.Left = pnt.X - 5;
            }

            if (sld.Height + pnt.Y >= scr.Bottom)
            {
                sld.Top = pnt.Y - sld.Height + 5;
            }
            else
            {
                sld.Top = pnt.Y - 5;
            }
        }

        /// <summary>
        /// Occurs when this command is created
        /// </summary>
        /// <param name="hook">Instance of the application</param>
        public override void OnCreate(object hook)
        {
            // For any other hook, m_app stays unset.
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
                // Returns the base class's m_enabled flag.
                return m_enabled;
            }
        }
        #endregion
    }
}
