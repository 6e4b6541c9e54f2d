/*
 * Defines a toolbar whose items come from the digital-editing extension's current loadout instead
 * of a fixed list. ItemCount and GetItemInfo both load that loadout on first use through
 * ToolbarConfigurator.GetToolbarConfigurator and cache it in currentTools. Whichever of them
 * ArcMap calls first does the loading, and later loadout changes go unseen by this instance.
 * ArcMap reads ItemCount and then asks GetItemInfo for each position.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.SystemUI;

namespace EditToolbar
{
    /// <summary>
    /// Summary description for TEEditManagerToolbar.
    /// </summary>
    [Guid("8c56af91-e9be-437b-bbfb-46d96c2e6b19")]
    [ClassInterface(ClassInterfaceType.None)]
    [ProgId("EditToolbar.TEEditManagerToolbar")]
    public class TEEditManagerToolbar : IToolBarDef
    {
        #region class members
        /// <summary>
        /// Holds ItemDef entries; null until the first ItemCount or GetItemInfo call, then reused.
        /// </summary>
        private ArrayList currentTools;
        #endregion

        #region COM Registration Function(s)
        [ComRegisterFunction()]
        static void Reg(string regKey)
        {
            MxCommandBars.Register(regKey);
        }

        [ComUnregisterFunction()]
        static void Unreg(string regKey)
        {
            MxCommandBars.Unregister(regKey);
        }
        #endregion

        #region class constructor
        public TEEditManagerToolbar()
        {
        }
        #endregion

        #region IToolBarDef members

        public void GetItemInfo(int pos, IItemDef itemDef)
        {
            //Only get these once after the first time.

            if (currentTools == null)
            {
                ToolbarConfigurator tc = ToolbarConfigurator.GetToolbarConfigurator();
                DigitalEditingExtension de = tc.DEext;

				currentTools = de.GetCurrentLoadout("SRITB - Edit Manager");
            }

            // Every entry must be an ItemDef and pos must be below the list's count, or the cast
            // or the ArrayList indexer throws.
            itemDef.ID = ((ItemDef)currentTools[pos]).ID;
            itemDef.Group = ((ItemDef)currentTools[pos]).Group;
            itemDef.SubType = ((ItemDef)currentTools[pos]).SubType;
        }

        /// <summary>
        /// Name of toolbar.
        /// </summary>
        public string Caption
        {
            // Same string as the loadout key passed to GetCurrentLoadout.
            get { return "SRITB - Edit Manager"; }
        }
        /// <summary>
        /// Unique toolbar name.
        /// </summary>
        public string Name
        {
            get { return "TEEditManager"; }
        }
        /// <summary>
        /// The number of commands and tools on the toolbar.
        /// </summary>
        public int ItemCount
        {
            get 
            {
                //Only get these once after the first time.
                if (currentTools == null)
                {
                    ToolbarConfigurator tc = ToolbarConfigurator.GetToolbarConfigurator();
                    DigitalEditingExtension de = tc.DEext;

					currentTools = de.GetCurrentLoadout("SRITB - Edit Manager");
                }
                
                // A loadout of five entries, for example, leads to item positions 0 to 4 in
                // GetItemInfo.
                return currentTools.Count; 
            }
        }

        #endregion
    }
}
