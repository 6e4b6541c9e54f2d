/*
 * Puts a menu item on the DigitalEditing category that asks the digital editing extension to
 * switch to its sketch toolbar. The item implements ICheckableMenuItem, and its two public setters
 * change the checked and enabled states together. Enabled reports only the base m_enabled, so a
 * disabled item is the one shown checked.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ADF.CATIDs;

using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Editor;

namespace EditToolbar
{
    /// <summary>
    /// Summary description for TESketchCommand.
    /// </summary>
    [Guid("f6dfc575-2c2e-4a0e-b707-b6b81517083a")]
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("EditToolbar.TESketchCommand")]
    public class TESketchCommand : BaseCommand, ICheckableMenuItem
    {
        private IApplication m_app;

        #region COM Registration Function(s)
        [ComRegisterFunction(), ComVisible(false)]
        static void RegisterFunction(string regKey)
        {
            MxCommands.Register(regKey);
        }

        [ComUnregisterFunction(), ComVisible(false)]
        static void UnregisterFunction(string regKey)
        {
            MxCommands.Unregister(regKey);
        }
        #endregion
        public TESketchCommand()
        {
            base.m_category = "DigitalEditing"; //localizable text 
            base.m_caption = "Sketch Toolbar";//localizable text 
            base.m_message = "Switches to the Sketch toolbar";//localizable text
            base.m_toolTip = "Switches to the Sketch toolbar";//localizable text
            base.m_name = "DigitalEditing_Sketch Command";
        }

        #region Overridden Class Methods

        /// <summary>
        /// Occurs when this command is clicked
        /// </summary>
        public override void OnClick()
        {
            try
            {
                // The extension is looked up by its registered name. If it isn't loaded, the cast
                // gives null, and the call below throws into the catch, which shows the message
                // and stack trace.
                DigitalEditingExtension DE_ext = (DigitalEditingExtension)m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit");
                DE_ext.SwitchToToolbar("SRITB - Sketch Toolbar");
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
            }
        }

        /// <summary>
        /// If m_Hook is not null, do whatever initialization is needed, otherwise cache the hook and use initialize later.
        /// </summary>
        /// <param name="hook">The hook.</param>
        public override void OnCreate(object hook)
        {
            if (hook != null)
            {
                if (hook is IMxApplication)
                {
                    m_app = (IApplication)hook;//
                }
            }
        }

        /// <summary>
        /// Indicates if this command is enabled
        /// </summary>
        public override bool Enabled
        {
            get
            {
                // Starts as the base class default and changes only through the two setters below.
                return m_enabled;
            }
        }
        #endregion
        /// <summary>
        /// Marks this toolbar as the current one, checked and no longer clickable.
        /// </summary>
        public void SetCheckedAndDisabled()
        {
            m_checked = true;
            m_enabled = false;
        }

        /// <summary>
        /// Undoes SetCheckedAndDisabled, so the item can be clicked again to switch back to the
        /// sketch toolbar.
        /// </summary>
        public void SetUnCheckedAndEnabled()
        {
            m_checked = false;
            m_enabled = true;
        }

    }
}
