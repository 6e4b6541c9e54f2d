using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;

namespace EditToolbar
{
	/// <summary>
	/// Summary description for TEEditManagerCommand.
	/// </summary>
    public class TEEditManagerCommand : BaseCommand, ICheckableMenuItem
    {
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

        #region Private Members

        private IApplication m_app;
        
        #endregion

        public TEEditManagerCommand()
        {
            base.m_category = "DigitalEditing"; //localizable text
            base.m_caption = "Edit Manager";  //localizable text
            base.m_message = "Switches to the Edit Manager toolbar";  //localizable text
            base.m_toolTip = "Switches to the Edit Manager toolbar";  //localizable text
            base.m_name = "DigitalEditing_Edit Manager Command";   //unique id, non-localizable (e.g. "MyCategory_MyCommand")        
        }

        #region Overridden Class Methods

        /// <summary>
        /// Occurs when this command is clicked
        /// </summary>
        public override void OnClick()
        {
            DigitalEditingExtension de;

            try
            {
                //get handle into the Digital Editing extension
                de = (DigitalEditingExtension) m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit");

                // The argument must exactly match a toolbar Caption, in the form used by
                // TETopologyToolbar and TEQCToolbar.
                de.SwitchToToolbar("SRITB - Edit Manager");

            }
            catch (Exception err)
            {
                // Any failure, including a missing extension or a null m_app, is shown with its
                // stack trace and not rethrown.
                MessageBox.Show(err.Message + "\n" + err.StackTrace);
            }
        }

        /// <summary>
        /// Occurs when this command is created
        /// </summary>
        /// <param name="hook">Instance of the application</param>
        public override void OnCreate(object hook)
        {
            // Other hosts leave m_app null, so OnClick fails inside its try and the error is
            // shown.
            if (hook != null && hook is IMxApplication)
            {
                m_app = (IApplication)hook;
            }
        }

        public override bool Enabled
        {
            get
            {
                // This reflects the last call to SetCheckedAndDisabled or SetUnCheckedAndEnabled.
                return m_enabled;
            }
        }

        /// <summary>
        /// Marks this toolbar as active: it is checked in the Toolbars menu and disabled so it
        /// cannot be picked again while active.
        /// </summary>
        public void SetCheckedAndDisabled()
        {
            m_checked = true;
            m_enabled = false;            
        }

        /// <summary>
        /// The opposite state, used when another toolbar becomes active, so this one can be chosen
        /// again.
        /// </summary>
        public void SetUnCheckedAndEnabled()
        {
            m_checked = false;
            m_enabled = true;
        }

        #endregion

    }
}
