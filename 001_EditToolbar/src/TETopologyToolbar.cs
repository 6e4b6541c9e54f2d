/*
 * Builds an ArcMap toolbar captioned "SRITB - Topology Toolbar" from the loadout that the
 * DigitalEditingExtension holds under that caption. Whichever of ItemCount or GetItemInfo runs
 * first fetches the list through ToolbarConfigurator.GetToolbarConfigurator and caches it. Later
 * calls read the cache, so count and items always come from the same list.
 */
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.ADF.CATIDs;
using System.Runtime.InteropServices;
using System.Collections;
using System.Windows.Forms;

namespace EditToolbar
{
    public class TETopologyToolbar : IToolBarDef
    {
        /// <summary>
        /// Stays null until first use and is never refreshed; each entry is read as an ItemDef.
        /// </summary>
        private ArrayList currentTools;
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


        public TETopologyToolbar()
        {
        }

        #region IToolBarDef Members

        public void GetItemInfo(int pos, IItemDef itemDef)
        {
            if (currentTools == null)
            {
                ToolbarConfigurator tc = ToolbarConfigurator.GetToolbarConfigurator();
                DigitalEditingExtension de = tc.DEext;
                // The loadout is looked up by this toolbar's Caption, so the two must stay in
                // step.
                currentTools = de.GetCurrentLoadout(this.Caption);
            }
            // ID, Group and SubType are copied from the ItemDef at pos; a pos outside the list's
            // range throws.
            itemDef.ID = ((ItemDef)currentTools[pos]).ID;
            itemDef.Group = ((ItemDef)currentTools[pos]).Group;
            itemDef.SubType = ((ItemDef)currentTools[pos]).SubType;
            
        }

        public string Caption
        {
            get { return "SRITB - Topology Toolbar"; }
        }

        public string Name
        {
            get { return "TETopologyToolbar"; }
        }

        public int ItemCount
        {
            get 
            {
                if (currentTools == null)
                {
                    ToolbarConfigurator tc = ToolbarConfigurator.GetToolbarConfigurator();
                    DigitalEditingExtension de = tc.DEext;
                    currentTools = de.GetCurrentLoadout(this.Caption);
                }
                // This count sets the highest valid pos for GetItemInfo, which is Count minus one.
                return currentTools.Count;
            }
        }

        #endregion
    }

}
