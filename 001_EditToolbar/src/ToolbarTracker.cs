using System;

namespace EditToolbar
{
	/// <summary>
	/// Summary description for ToolbarTracker.
	/// </summary>
	[Serializable]
	public class ToolbarTracker
	{
	    public string name;
		public string uid;
		public string next;
		public string previous;
		public bool visible;
		[NonSerialized]
		public ESRI.ArcGIS.Framework.ICommandBar cb;
        public string caption;
        //public for Loadout configuration, includes items to be pulled from preferences file
        public string GOTOCommandUID;
		
		public ToolbarTracker()
		{
		}
	}
}
