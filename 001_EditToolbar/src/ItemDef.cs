/*
 * Plain data holder that implements IItemDef with settable SubType, ID and Group values, which
 * default to 0, an empty string and false.
 */
using ESRI.ArcGIS.SystemUI;

namespace EditToolbar
{
	/// <summary>
	/// Create an Item Def Class that implements IItemDef. 
	/// </summary>
	public class ItemDef : IItemDef
	{
		#region Members
		int         _SubType;
		string      _ID;
		bool        _Group;
		#endregion

		public ItemDef()
		{
			_SubType = 0;
			_ID = "";
			_Group = false;
		}

		#region IItemDef Implementations
		public int SubType
		{
			get { return _SubType; }
			set { _SubType = value; }
		}

		public string ID
		{
			get { return _ID; }
			set { _ID = value; }
		}

		public bool Group
		{
			get { return _Group; }
			set { _Group = value; }
		}

		#endregion
	}
}
