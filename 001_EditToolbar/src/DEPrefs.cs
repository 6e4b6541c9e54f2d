/*
 * Holds the extension's user preferences as public fields for XmlSerializer, and the XmlInclude
 * attributes let the untyped ArrayLists serialize ItemDef and ToolbarLoadout elements.
 */
using System.Collections;
using System.Xml.Serialization;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Framework;


namespace EditToolbar
{
	/// <summary>
	/// A hold class for preferences.
	/// </summary>
	[XmlInclude(typeof(ItemDef))]
    [XmlInclude(typeof(ToolbarLoadout))]
	public class DEPrefs
	{
        public esriDockFlags dockSide;

        public ArrayList loadouts;
        public ArrayList loadoutNames;
        /// <summary>
        /// ShowPreferencesDialog compares this value before and after its dialog to detect a
        /// toolbar configuration change.
        /// </summary>
        public int currentToolbarLoadout;

        public bool AttributeAfterCut;
        public string prefFileVersion;
        public bool CreateIslandPolyContinueCutting;
        public string PedonPCPath;

        public DEPrefs()
        {
            loadouts = new ArrayList();
            loadoutNames = new ArrayList();
        }
	}
}
