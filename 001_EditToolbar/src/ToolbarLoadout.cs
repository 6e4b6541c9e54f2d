/*
 * Serializable record of one toolbar configuration: a name, a list of toolbar names and a list of
 * toolbars, with both lists created empty.
 */
using System.Collections;

using ESRI.ArcGIS.Framework;

namespace EditToolbar
{
    public class ToolbarLoadout
    {
        public string name;
        public ArrayList toolbarNames;
        public ArrayList toolbars;

        public ToolbarLoadout()
        {
            toolbarNames = new ArrayList();
            toolbars = new ArrayList();
        }
    }
}
