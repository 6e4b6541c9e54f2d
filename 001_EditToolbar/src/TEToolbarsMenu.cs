/*
 * Defines a fixed six-entry menu captioned Toolbars. Each entry names one toolbar command by its
 * ProgID, and none of the entries starts a group.
 */
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.ADF.CATIDs;

namespace EditToolbar
{
    public class TEToolbarsMenu : IMenuDef
    {
        public TEToolbarsMenu()
        {
        }

        #region IMenuDef Members

        public void GetItemInfo(int pos, IItemDef itemDef)
        {
            // Positions outside 0 to 5 match no case and leave itemDef unchanged.
            switch (pos)
            {
                case 0: itemDef.ID = "EditToolbar.TEEditManagerCommand"; itemDef.Group = false; break;
                case 1: itemDef.ID = "EditToolbar.TEEditToolbarCommand"; itemDef.Group = false; break;
                case 2: itemDef.ID = "EditToolbar.TESketchCommand"; itemDef.Group = false; break;
                case 3: itemDef.ID = "EditToolbar.TETopologyCommand"; itemDef.Group = false; break;
                case 4: itemDef.ID = "EditToolbar.TEQCCommand"; itemDef.Group = false; break;
                case 5: itemDef.ID = "EditToolbar.TEGPSCommand"; itemDef.Group = false; break;
            }
        }

        public string Caption
        {
            get { return "Toolbars"; }
        }

        public string Name
        {
            get { return "TEToolbarsMenu"; }
        }

        public int ItemCount
        {
            // This must equal the number of cases in GetItemInfo, so adding an entry means
            // changing both.
            get { return 6; }
        }

        #endregion
    }
}
