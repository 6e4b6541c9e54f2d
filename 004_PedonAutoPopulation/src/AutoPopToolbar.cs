/*
 * Defines the ArcMap toolbar that lists the pedon commands by ProgId; its COM hooks register it in
 * the command bar category.
 */
using System;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.SystemUI;

namespace PedonAutoPopulation
{
	/// <summary>
	/// Summary description for AutoPopToolbar.
	/// </summary>
	[Guid("35172508-8d92-40c9-9a72-cea5a90f99fb")]
	public class AutoPopToolbar : IToolBarDef
	{
		#region ArcGIS Component Category Registrar generated code
        [ComRegisterFunction()]
        static void Reg(String regKey)
        {
            //register controls with given category ids
            MxCommandBars.Register(regKey);
        }

        [ComUnregisterFunction()]
        static void Unreg(String regKey)
        {
            MxCommandBars.Unregister(regKey);
        }
		#endregion
		public AutoPopToolbar() : base()
		{
		}

		#region IToolBarDef Members
		public void GetItemInfo(int pos, IItemDef itemDef)
		{

            // ArcMap asks for positions 0 through ItemCount - 1. A position with no case leaves
            // itemDef unchanged, so ItemCount has to match the cases.
            switch (pos)
            {
                case 0:
                    itemDef.ID = "PedonAutoPopulation.AutoPopCommand";
                    itemDef.Group = false;
                    break;
				case 1:
					itemDef.ID = "PedonAutoPopulation.AutoPopSelected";
					itemDef.Group = false;
					break;
                case 2:
                    itemDef.ID = "PedonAutoPopulation.AutoPopTool";
                    itemDef.Group = false;
                    break;
                #region Convert to Nad83
                case 3:
                    itemDef.ID = "PedonAutoPopulation.Convert2Nad83";
                    // Group set to true starts a new group here, which puts a separator between
                    // the three populate items and the two datum conversion commands.
                    itemDef.Group = true;
                    break;
                case 4:
                    itemDef.ID = "PedonAutoPopulation.Convert2WGS84";
                    itemDef.Group = false;
                    break;
                #endregion
            }
		}

		public string Caption
		{
			get
			{
				return "Pedon AutoPopulation";
			}
		}

		public string Name
		{
			get
			{
				return "PedonAutoPopulation";
			}
		}

		public int ItemCount
		{
            get
            {
                // Five items, matching cases 0 to 4 in GetItemInfo.
                return 5;
            }
		}
		#endregion
	}
}
