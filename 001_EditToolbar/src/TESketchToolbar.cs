/*
 * Defines a toolbar whose items come from the toolkit extension's current loadout for the sketch
 * toolbar rather than a fixed list. ItemCount and GetItemInfo each load that list on first use
 * through the toolbar configurator and keep it in currentTools, so whichever runs first does the
 * load. Each position maps to an ItemDef whose ID, group and subtype are copied into the
 * framework's item definition.
 */
using ESRI.ArcGIS.SystemUI;
using System.Collections;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.ADF.CATIDs;

namespace EditToolbar
{
	/// <summary>
	/// Summary description for TESketchToolbar.
	/// </summary>
	public class TESketchToolbar : IToolBarDef
	{
		#region COM Registration Function(s)
		[ComRegisterFunction()]
		private static void Reg(string regKey)
		{
			MxCommandBars.Register(regKey);
		}
		[ComUnregisterFunction()]
		private static void Unreg(string regKey)
		{
			MxCommandBars.Unregister(regKey);
		}
		#endregion

		private ArrayList currentTools;

		#region Constructor
		public TESketchToolbar()
		{
		}
		#endregion

		public void GetItemInfo(int pos, IItemDef itemDef)
		{
			if (currentTools == null) //if not post loadout, then need to do this once
			{
				ToolbarConfigurator tc = ToolbarConfigurator.GetToolbarConfigurator();
				DigitalEditingExtension ext = tc.DEext;
				currentTools = ext.GetCurrentLoadout("SRITB - Sketch Toolbar");
			}
			// pos indexes the loaded list directly, so it must be below ItemCount; with 3 tools,
			// for example, the valid positions are 0 to 2.
			ItemDef def = (ItemDef)currentTools[pos];
			itemDef.ID = def.ID;
			itemDef.Group = def.Group;
			itemDef.SubType = def.SubType; 
		}

		public string Caption
		{
			get {return "SRITB - Sketch Toolbar";}
		}
		public string Name
		{
			get { return "TESketchToolbar";}
		}
		public int ItemCount
		{
			get {
				if (currentTools == null) //if not post loadout, then need to do this once
				{
					ToolbarConfigurator tc = ToolbarConfigurator.GetToolbarConfigurator();
					DigitalEditingExtension ext = tc.DEext;
					currentTools = ext.GetCurrentLoadout("SRITB - Sketch Toolbar");
				}
				return currentTools.Count;
			}
		}

	}
}
