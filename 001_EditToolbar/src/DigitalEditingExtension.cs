/*
 * Acts as an ArcMap extension that manages a closed ring of six custom toolbars, shows one of them
 * at a time, and keeps the user's settings in an XML file. The constructor builds the ring of
 * trackers, keyed by toolbar caption, and then loads preferences; if none can be read, it
 * generates two standard loadouts. The finalizer writes the preferences back to disk. When a
 * document opens, DocumentOpenHandler patches several built-in command bars, refreshes each
 * tracker's command bar reference and calls SyncToolbarDisplay. The switch methods hide the
 * current tracker, show the next, previous or named one, flip the check state of their go-to
 * commands and then resync, so currentToolbarName, the visible flags and the check marks must
 * always change together.
 */
using System;
using System.Windows.Forms;
using ESRI.ArcGIS.ADF;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.EditorExt;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Framework;
using System.Collections;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using System.IO;
using System.Xml.Serialization;

namespace EditToolbar
{
	[ComVisible(true), Guid("A7A72036-A6BD-477E-9ABF-F0D5F70E6EE9")]
	[ProgId("EditToolbar.DigitalEditingExtension")]
	public partial class DigitalEditingExtension : IExtension, IExtensionConfig
	{
		/// <summary>
		/// Host application. Every command bar lookup, extension lookup and toolbar context menu
		/// popup in this class goes through it.
		/// </summary>
		private IApplication m_app;
		private IMxDocument m_doc;

		/// <summary>
		/// Extension state exposed through State. DocumentOpenHandler only does its work when this
		/// is esriESEnabled.
		/// </summary>
		private esriExtensionState ex_State;
		/// <summary>
		/// Maps a toolbar name to its ToolbarTracker. The key is the tracker's name, and
		/// SyncToolbarDisplay also matches it against the captions in the toolbar context menu, so
		/// each name must equal the caption its toolbar shows.
		/// </summary>
		private Hashtable toolbars;
		
		/// <summary>
		/// Key in toolbars of the one toolbar meant to be on screen. The switch methods move it
		/// along the next or previous links, or to a name already checked against the table.
		/// </summary>
		private string currentToolbarName;
		/// <summary>
		/// Full path of the preferences XML file. GetPreferences sets it and the finalizer writes
		/// to it.
		/// </summary>
		private string prefFilename;
		/// <summary>
		/// Live preferences object. GenerateDefaultPreferences and deserialization replace it
		/// outright, so a reference taken earlier through GetPreferencesObject does not see a later
		/// replacement.
		/// </summary>
		private DEPrefs preferences;

		#region COM Registration Function(s)
		/// <summary>
		/// Runs at COM registration; MxExtension.Register from the ArcGIS category helpers records
		/// the class as an ArcMap extension under the given registry key.
		/// </summary>
		[ComRegisterFunction()]
		[ComVisible(false)]
		static void RegisterFunction(string regKey)
		{
			MxExtension.Register(regKey);
		}

		/// <summary>
		/// Reverses RegisterFunction by removing the class from the ArcMap extension category under
		/// the same key.
		/// </summary>
		[ComUnregisterFunction()]
		[ComVisible(false)]
		static void UnregisterFunction(string regKey)
		{
			MxExtension.Unregister(regKey);
		}
		#endregion

		/// <summary>
		/// Passes itself to the shared ToolbarConfigurator, builds the six trackers, then loads
		/// preferences last. The trackers form a closed ring through their next links: Edit
		/// Manager, Edit Toolbar, Sketch, Topology, QC, GPS and back to Edit Manager. Each previous
		/// link points the opposite way, so moving next and then previous always returns to the
		/// same toolbar.
		/// </summary>
		public DigitalEditingExtension()
		{
			ToolbarConfigurator tc = ToolbarConfigurator.GetToolbarConfigurator();
			tc.SetExt(this);
			ex_State = default(esriExtensionState);
			toolbars = new Hashtable();
			// Creating a DEPrefs here keeps preferences non-null even if GetPreferences fails
			// before it assigns one.
			preferences = new DEPrefs();
			ToolbarTracker tracker = new ToolbarTracker();
			
			tracker.name = "SRITB - Edit Manager";
			tracker.next = "SRITB - Edit Toolbar";
			tracker.previous = "SRITB - GPS Toolbar";
			// Only Edit Manager starts visible, matching the currentToolbarName set below; the
			// other five trackers start hidden.
			tracker.visible = true;
			tracker.uid = "EditToolbar.TEEditManagerToolbar";
			tracker.GOTOCommandUID = "EditToolbar.TEEditManagerCommand";
			// Hashtable.Add throws on a duplicate key, so each tracker name must be unique.
			toolbars.Add(tracker.name,tracker);

			tracker = new ToolbarTracker();
			tracker.name = "SRITB - Edit Toolbar";
			tracker.next = "SRITB - Sketch Toolbar";
			tracker.previous = "SRITB - Edit Manager";
			tracker.visible = false;
			tracker.uid = "EditToolbar.TEEditToolbar";
			tracker.GOTOCommandUID = "EditToolbar.TEEditToolbarCommand";
			toolbars.Add(tracker.name,tracker);

			tracker = new ToolbarTracker();
			tracker.name = "SRITB - Sketch Toolbar";
			tracker.next = "SRITB - Topology Toolbar";
			tracker.previous = "SRITB - Edit Toolbar";
			tracker.visible = false;
			tracker.uid = "EditToolbar.TESketchToolbar";
			tracker.GOTOCommandUID = "EditToolbar.TESketchCommand";
			toolbars.Add(tracker.name,tracker);

			tracker = new ToolbarTracker();
			tracker.name = "SRITB - Topology Toolbar";
			tracker.next = "SRITB - QC Toolbar";
			tracker.previous = "SRITB - Sketch Toolbar";
			tracker.visible = false;
			tracker.uid = "EditToolbar.TETopologyToolbar";
			tracker.GOTOCommandUID = "EditToolbar.TETopologyCommand";
			toolbars.Add(tracker.name,tracker);

			tracker = new ToolbarTracker();
			tracker.name = "SRITB - QC Toolbar";
			tracker.next = "SRITB - GPS Toolbar";
			tracker.previous = "SRITB - Topology Toolbar";
			tracker.visible = false;
			tracker.uid = "EditToolbar.TEQCToolbar";
			tracker.GOTOCommandUID = "EditToolbar.TEQCCommand";
			toolbars.Add(tracker.name,tracker);

			tracker = new ToolbarTracker();
			tracker.name = "SRITB - GPS Toolbar";
			tracker.next = "SRITB - Edit Manager";
			tracker.previous = "SRITB - QC Toolbar";
			tracker.visible = false;
			tracker.uid = "EditToolbar.TEGPSToolbar";
			tracker.GOTOCommandUID = "EditToolbar.TEGPSCommand";
			toolbars.Add(tracker.name,tracker);

			// Must name the tracker marked visible above, because the switch methods read this key
			// to decide which toolbar to hide.
			currentToolbarName = "SRITB - Edit Manager";

			GetPreferences();
		}

		/// <summary>
		/// Builds two loadouts, Default Configuration and Comprehensive Configuration, and appends
		/// them to preferences in that order. Default therefore sits at index 0, the value
		/// GenerateDefaultPreferences stores in currentToolbarLoadout. Each loadout holds six
		/// ItemDef lists in toolbars and, at the same positions, their names in toolbarNames. The
		/// lists are not added in ring order; this works because GetCurrentLoadout finds a list by
		/// name.
		/// </summary>
		private void GenerateDefaultLoadouts()
		{
			ToolbarLoadout d = new ToolbarLoadout();
			d.name = "Default Configuration";

			// Every list in both loadouts begins with the toolbar menu and the previous and next
			// switch entries, so the ring can be navigated from whichever toolbar is showing.
			ArrayList dTEtoolbar = new ArrayList();
			ItemDef idF = new ItemDef();
			idF.ID = "EditToolbar.TEToolbarsMenu";	//Digital Editing Toolbars Menu
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchPrevious";	//Toolbar Previous
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchNext";	//Toolbar Next
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToggleTOCCommand";	//Toggle Table of Contents
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditor.ExplodeCommand";		//Explode
			idF.Group = true;
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditor.AttributionCommand";	//Attribute Selected
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditor.SubTypeControl";		//SubType Combo Box
			idF.SubType = 1;
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.StreamingToggle";		//Streaming Toggle Button (Checkbox on toolar)
			idF.Group = true;
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "{E3B16B57-4D2E-4F49-A306-9DF7817F6D60}";	//Cut Polygon Tool
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "{B479F48A-199D-11D1-9646-0000F8037368}";	//Edit Tool
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ReshapeEdgeCommand";		//Reshape Edge
			idF.Group = true;
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ModifyEdgeCommand";		//Modified Edge
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.CutPolygonCommand";		//Cut Polygon
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.CreateIslandPolygonCommand";	//Create Island
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.MergeWrapper";			//Merge
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.AutoCompleteCommand";		//Autocomplete Polygons
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.TitusClearSelectionCommand";	//Clear Selection
			idF.Group = true;
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.ValidateTopologyTool";		//Topology Validation Tool
			dTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.FixErrorTool";			//Fix Error Tool
			dTEtoolbar.Add(idF);

			// Adding a list and then its name at once keeps toolbars and toolbarNames
			// index-aligned; the Edit Toolbar takes index 0 in both.
			d.toolbars.Add(dTEtoolbar);
			d.toolbarNames.Add("SRITB - Edit Toolbar");


			ArrayList dEMToolbar = new ArrayList();
			idF = new ItemDef();
			idF.ID = "EditToolbar.TEToolbarsMenu";	//Digital Editing Toolbars Menu
			dEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchPrevious";	//Toolbar Previous
			dEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchNext";	//Toolbar Next
			dEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToggleTOCCommand";	//Toggle Table of Contents
			dEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ShowPreferencesDialog";		//Preferences Dialog
			idF.Group = true;
			dEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditor.StartEditingCommand";	//Start Editing
			dEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditor.StopEditingCommand";	//Stop Editing
			dEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditor.SaveEditsCommand";		//Save
			dEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToggleSnapCommand";	//Enable/Disable Snapping
			dEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.SnapDistanceCommand";	//Change Snapping Tolerance
			dEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.StickyMoveTolCommand";	//Change Sticky Move Tolerance
			dEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.StreamTolCommand";		//Change Streaming Tolerance
			dEMToolbar.Add(idF);

			d.toolbars.Add(dEMToolbar);
			// Edit Manager takes index 1 in this loadout's toolbars and toolbarNames.
			d.toolbarNames.Add("SRITB - Edit Manager");


			ArrayList dSKToolbar = new ArrayList();
			idF = new ItemDef();
			idF.ID = "EditToolbar.TEToolbarsMenu";	//Digital Editing Toolbars Menu
			dSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchPrevious";	//Toolbar Previous
			dSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchNext";	//Toolbar Next
			dSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToggleTOCCommand";	//Toggle Table of Contents
			dSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "{76C0168C-8185-43FF-AA7F-99F22E7BB7A7}";	//Sketch Submenu
			idF.SubType = 1;
			idF.Group = true;
			dSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriControls.ControlsInkAddInkToSketchCommand";	//Ink On
			dSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "{A46C71D4-B046-4834-8A31-E6B00F293D9B}";	//Ink Submenu
			idF.SubType = 1;
			dSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriControls.ControlsInkFinishSketchCommand";	//Ink Off
			dSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriControls.ControlsInkClearInkCommand";		//Clear
			dSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriArcMapUI.MxEditMenuItem";			//Edit Submenu (For Undo/Redo)
			idF.SubType = 1;
			dSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriControls.ControlsInkOptionsCommand";	//Ink Options
			dSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.ValidateTopologyTool";		//Topology Validation Tool
			dSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.FixErrorTool";			//Fix Error Tool
			dSKToolbar.Add(idF);

			d.toolbars.Add(dSKToolbar);
			d.toolbarNames.Add("SRITB - Sketch Toolbar");


			ArrayList dGPSToolbar = new ArrayList();
			idF = new ItemDef();
			idF.ID = "EditToolbar.TEToolbarsMenu";	//Digital Editing Toolbars Menu
			dGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchPrevious";	//Toolbar Previous
			dGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchNext";	//Toolbar Next
			dGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToggleTOCCommand";	//Toggle Table of Contents
			dGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriArcMapUI.GpsDestinationPropertiesCommand";	//Show GPS Display Properties
			idF.Group = true;
			dGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "SollaRa.GPSClearGPSDisplayCmd";	//Clear GPS Display
			dGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "PedonAutoPopulation.AutoPopCommand";		//Autopop Submenu
			idF.Group =true;
			dGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "PedonAutoPopulation.AutoPopSelected";		//Auto Populate Checkbox
			dGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "PedonAutoPopulation.AutoPopTool";		//Auto Populate Tool
			dGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "SollaRa.GPSAutoConnectCmd";		//Connect/Disconnect GPS button
			dGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "SollaRa.GPSActivateCmd";		//Start Screen Tracking
			dGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "SollaRa.GPSInformationCmd";		//GPS Information
			dGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "SollaRa.GPSNavigationCmd";		//GPS Navigation Tool
			dGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "SollaRa.CollectGPSPointCmd";		//Collect GPS Point
			dGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriArcMapUI.GpsCloseConnectionCommand";	//Close GPS Connection
			dGPSToolbar.Add(idF);

			d.toolbars.Add(dGPSToolbar);
			d.toolbarNames.Add("SRITB - GPS Toolbar");


			ArrayList dTPToolbar = new ArrayList();
			idF = new ItemDef();
			idF.ID = "EditToolbar.TEToolbarsMenu";	//Digital Editing Toolbars Menu
			dTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchPrevious";	//Toolbar Previous
			dTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchNext";	//Toolbar Next
			dTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToggleTOCCommand";	//Toggle Table of Contents
			dTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.CurrentTopologyControl";	//Topology Selector
			idF.Group = true;
			dTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.ConstructCommand";		//Construct Features
			dTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.PlanarizeLinesCommand";		//Split Lines at Intersections
			dTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.TopologyEditTool";		//Edit Shared Features
			dTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.SharedFeaturesCommand";		//Update Shared Features
			dTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.ValidateTopologyTool";		//Topology Validation Tool
			dTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.ValidateVisibleExtentCommand";	//Validate Visible Extent
			dTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.ValidateFullExtentCommand";	//Validate All
			dTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.FixErrorTool";			//Fix Error Tool
			dTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.ErrorWindowCommand";		//Topology Error Inspector
			dTPToolbar.Add(idF);

			d.toolbars.Add(dTPToolbar);
			d.toolbarNames.Add("SRITB - Topology Toolbar");


			ArrayList dQCToolbar = new ArrayList();
			idF = new ItemDef();
			idF.ID = "EditToolbar.TEToolbarsMenu";	//Digital Editing Toolbars Menu
			dQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchPrevious";	//Toolbar Previous
			dQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchNext";	//Toolbar Next
			dQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToggleTOCCommand";	//Toggle Table of Contents
			dQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.QCExtentMenu";			//QC Extent Submenu
			idF.Group = true;
			dQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.QCErrorInspectorCommand";		//QC Error Inspector
			idF.Group = true;
			dQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.QCFindMinimumSizePolygons";	//Minimum Size Polygons
			dQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.QCFindCommonBoundaries";		//Common Boundaries
			dQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "CALVATIA.IllegalSymbols";			//Illegal Symbols
			idF.Group = true;
			dQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "CALVATIA.CommonLines";				//Common Lines
			dQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "CALVATIA.EdgeMismatches";			//Edge Mismatches
			dQCToolbar.Add(idF);

			d.toolbars.Add(dQCToolbar);
			d.toolbarNames.Add("SRITB - QC Toolbar");

			// Appended to loadouts and loadoutNames together so the two lists stay aligned, with
			// Default at index 0 in each.
			preferences.loadouts.Add(d);
			preferences.loadoutNames.Add("Default Configuration");

			// Covers the same six toolbars with larger item sets. In this loadout the GPS and
			// Topology lists have no table of contents toggle, and the Edit Toolbar and Edit
			// Manager lists place it near the end.
			ToolbarLoadout c = new ToolbarLoadout();
			c.name = "Comprehensive Configuration";

			ArrayList cTEtoolbar = new ArrayList();
			idF = new ItemDef();
			idF.ID = "EditToolbar.TEToolbarsMenu";	//Digital Editing Toolbars Menu
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchPrevious";	//Toolbar Previous
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchNext";	//Toolbar Next
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditor.ExplodeCommand";		//Explode
			idF.Group = true;
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "{E3B16B57-4D2E-4F49-A306-9DF7817F6D60}";	//Cut Polygon Tool
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriArcMapUI.MxEditMenuItem";			//Edit Submenu (For Undo/Redo)
			idF.SubType = 1;
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditor.CopyFeaturesTool";		//Copy Features
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriArcMapUI.SelectFeaturesTool";		//Select Features
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.TitusClearSelectionCommand";	//Clear Selection
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditor.AttributionCommand";	//Attribute Selected
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditor.SubTypeControl";		//SubType Combo Box
			idF.SubType = 1;
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "{B479F48A-199D-11D1-9646-0000F8037368}";	//Edit Tool
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ReshapeEdgeCommand";		//Reshape Edge
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ModifyEdgeCommand";		//Modified Edge
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.CutPolygonCommand";		//Cut Polygon
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.CreateIslandPolygonCommand";	//Create Island
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.AutoCompleteCommand";		//Auto Complete
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.MergeWrapper";			//Merge
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.StreamingToggle";		//Streaming Toggle Button (Checkbox on toolar)
			cTEtoolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToggleTOCCommand";	//Toggle Table of Contents
			cTEtoolbar.Add(idF);
			c.toolbars.Add(cTEtoolbar);
			c.toolbarNames.Add("SRITB - Edit Toolbar");


			ArrayList cEMToolbar = new ArrayList();
			idF = new ItemDef();
			idF.ID = "EditToolbar.TEToolbarsMenu";	//Digital Editing Toolbars Menu
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchPrevious";	//Toolbar Previous
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchNext";	//Toolbar Next
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriArcMapUI.AddDataCommand";		//Add Data Button
			idF.Group = true;
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ShowPreferencesDialog";		//Preferences Dialog
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "{AB0AAB98-8D71-4E00-BD14-EE3DBFF3126A}";	//Feature Template Editor
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriArcMapUI.ScaleControl";			//Scale Textbox
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriArcMapUI.PanTool";
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditor.StartEditingCommand";	//Start Editing
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditor.StopEditingCommand";	//Stop Editing
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditor.SaveEditsCommand";		//Save
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.SnapDistanceCommand";	//Change Snapping Tolerance
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.StickyMoveTolCommand";	//Change Sticky Move Tolerance
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.StreamTolCommand";		//Change Streaming Tolerance
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.SelectableLayersCommand";	//Selectable Layers
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToggleSnapCommand";	//Enable/Disable Snapping
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToggleTOCCommand";		//Toggle Table of Contents
			cEMToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriArcMapUI.FeaturesToGraphicsCommand";
			cEMToolbar.Add(idF);

			c.toolbars.Add(cEMToolbar);
			c.toolbarNames.Add("SRITB - Edit Manager");


			ArrayList cSKToolbar = new ArrayList();
			idF = new ItemDef();
			idF.ID = "EditToolbar.TEToolbarsMenu";	//Digital Editing Toolbars Menu
			cSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchPrevious";	//Toolbar Previous
			cSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchNext";	//Toolbar Next
			cSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToggleTOCCommand";	//Toggle Table of Contents
			cSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "{76C0168C-8185-43FF-AA7F-99F22E7BB7A7}";	//Sketch Submenu
			idF.SubType = 1;
			idF.Group = true;
			cSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriControls.ControlsInkAddInkToSketchCommand";	//Ink On
			cSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "{A46C71D4-B046-4834-8A31-E6B00F293D9B}";	//Ink Submenu
			idF.SubType = 1;
			cSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriControls.ControlsInkFinishSketchCommand";	//Ink Off
			cSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriControls.ControlsInkClearInkCommand";		//Clear
			cSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriArcMapUI.MxEditMenuItem";			//Edit Submenu (For Undo/Redo)
			idF.SubType = 1;
			cSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriControls.ControlsInkOptionsCommand";	//Ink Options
			cSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.ValidateTopologyTool";		//Topology Validation Tool
			cSKToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.FixErrorTool";			//Fix Error Tool
			cSKToolbar.Add(idF);

			c.toolbars.Add(cSKToolbar);
			c.toolbarNames.Add("SRITB - Sketch Toolbar");


			ArrayList cGPSToolbar = new ArrayList();
			idF = new ItemDef();
			idF.ID = "EditToolbar.TEToolbarsMenu";	//Digital Editing Toolbars Menu
			cGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchPrevious";	//Toolbar Previous
			cGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchNext";	//Toolbar Next
			cGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "PedonAutoPopulation.AutoPopCommand";		//Autopop Submenu
			idF.Group =true;
			cGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "PedonAutoPopulation.AutoPopSelected";		//Auto Populate Checkbox
			cGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "PedonAutoPopulation.AutoPopTool";		//Auto Populate Tool
			cGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "SollaRa.GPSAutoConnectCmd";		//Connect/Disconnect GPS button
			cGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "SollaRa.GPSActivateCmd";		//Start Screen Tracking
			cGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "SollaRa.GPSInformationCmd";		//GPS Information
			cGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "SollaRa.GPSNavigationCmd";		//GPS Navigation Tool
			cGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "SollaRa.CollectGPSPointCmd";		//Collect GPS Point
			cGPSToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriArcMapUI.GpsCloseConnectionCommand";	//Close GPS Connection
			cGPSToolbar.Add(idF);

			c.toolbars.Add(cGPSToolbar);
			c.toolbarNames.Add("SRITB - GPS Toolbar");


			ArrayList cTPToolbar = new ArrayList();
			idF = new ItemDef();
			idF.ID = "EditToolbar.TEToolbarsMenu";	//Digital Editing Toolbars Menu
			cTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchPrevious";	//Toolbar Previous
			cTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchNext";	//Toolbar Next
			cTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.CurrentTopologyControl";	//Topology Selector
			idF.Group = true;
			cTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.ConstructCommand";		//Construct Features
			cTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.PlanarizeLinesCommand";		//Split Lines at Intersections
			cTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.TopologyEditTool";		//Edit Shared Features
			cTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.SharedFeaturesCommand";		//Update Shared Features
			cTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.ValidateTopologyTool";		//Topology Validation Tool
			cTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.ValidateVisibleExtentCommand";	//Validate Visible Extent
			cTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.ValidateFullExtentCommand";	//Validate All
			cTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.FixErrorTool";			//Fix Error Tool
			cTPToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "esriEditorExt.ErrorWindowCommand";		//Topology Error Inspector
			cTPToolbar.Add(idF);

			c.toolbars.Add(cTPToolbar);
			c.toolbarNames.Add("SRITB - Topology Toolbar");


			ArrayList cQCToolbar = new ArrayList();
			idF = new ItemDef();
			idF.ID = "EditToolbar.TEToolbarsMenu";	//Digital Editing Toolbars Menu
			cQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchPrevious";	//Toolbar Previous
			cQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToolbarSwitchNext";	//Toolbar Next
			cQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.ToggleTOCCommand";	//Toggle Table of Contents
			cQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.QCExtentMenu";			//QC Extent Submenu
			idF.Group = true;
			cQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.QCErrorInspectorCommand";		//QC Error Inspector
			idF.Group = true;
			cQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.QCFindMinimumSizePolygons";	//Minimum Size Polygons
			cQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "EditToolbar.QCFindCommonBoundaries";		//Common Boundaries
			cQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "CALVATIA.IllegalSymbols";			//Illegal Symbols
			idF.Group = true;
			cQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "CALVATIA.CommonLines";				//Common Lines
			cQCToolbar.Add(idF);
			idF = new ItemDef();
			idF.ID = "CALVATIA.EdgeMismatches";			//Edge Mismatches
			cQCToolbar.Add(idF);

			c.toolbars.Add(cQCToolbar);
			c.toolbarNames.Add("SRITB - QC Toolbar");

			// Comprehensive lands at index 1 in both loadouts and loadoutNames.
			preferences.loadouts.Add(c);
			preferences.loadoutNames.Add("Comprehensive Configuration");  
		}

		/// <summary>
		/// Writes the current preferences to prefFilename with XmlSerializer when the runtime
		/// finalizes this object. Any failure, such as a path that cannot be written, is shown in a
		/// message box instead of being thrown.
		/// </summary>
		~DigitalEditingExtension()
		{
			try
			{
				XmlSerializer s = new XmlSerializer(typeof(DEPrefs));
				TextWriter w = new StreamWriter(prefFilename);
				s.Serialize(w,preferences);
				w.Close();
			}
			catch (System.Exception ex)
			{
				System.Windows.Forms.MessageBox.Show("Problem Saving Preferences: \n" + ex.Message + "\n" + ex.StackTrace);
			}
		}

		/// <summary>
		/// Returns the live object rather than a copy, so changes a caller makes reach what the
		/// finalizer saves.
		/// </summary>
		public DEPrefs GetPreferencesObject()
		{ return this.preferences; }
		
		/// <summary>
		/// Required by IExtension; nothing is released here.
		/// </summary>
		public void Shutdown()
		{}

		/// <summary>
		/// Reads preferences from the XML file, or builds defaults when the file is missing or
		/// cannot be deserialized. When the stored version is older than the running assembly, it
		/// asks the user whether to replace their settings with defaults. Any other failure is
		/// shown in a message box.
		/// </summary>
		private void GetPreferences()
		{
			#region Get preferences from XML file
			try 
			{
				// Built from the per-user application data folder, so each Windows user keeps a
				// separate preferences file.
				prefFilename = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData) + "\\FENNERIO\\DigitalEditing\\preferences.xml";
				
				if(!File.Exists(prefFilename))
				{
					if(!File.Exists(Directory.GetParent(prefFilename).FullName))
					{
						// Creates the folder so the finalizer can later write the file there;
						// Directory.CreateDirectory does nothing if the folder already exists.
						Directory.CreateDirectory(Directory.GetParent(prefFilename).FullName);
					}
					// Defaults are only built in memory here; the file is first written when the
					// finalizer runs.
					GenerateDefaultPreferences();
				}
				else
				{
					XmlSerializer s = new XmlSerializer(typeof(DEPrefs));
					TextReader r = new StreamReader(prefFilename);
					try
					{
						// Content that does not match DEPrefs makes Deserialize throw, which the
						// handler below catches.
						preferences = (DEPrefs)s.Deserialize(r);
					}
					catch(Exception ex)
					{
						// The exception is discarded and defaults are used instead. The defaults
						// carry the current assembly version, so the upgrade prompt below does not
						// appear in this case.
						ex.ToString();
						GenerateDefaultPreferences();
					}

					System.Version loadedPrefsVersion = new System.Version();
					if((preferences.prefFileVersion != null) && (preferences.prefFileVersion != ""))
					{
						loadedPrefsVersion = new Version(preferences.prefFileVersion);
					}
					
					// The explicit null test is needed because a null version also leaves
					// loadedPrefsVersion at 0.0, and both null and empty must prompt. A stored
					// string that Version cannot parse throws earlier and goes to the outer
					// handler.
					if(preferences.prefFileVersion == null || loadedPrefsVersion < System.Reflection.Assembly.GetExecutingAssembly().GetName().Version)
					{
						DialogResult upgrade = MessageBox.Show("You have updated your version of the Digital Editing Tools. Would you like to update your preferences?","Update preferences file?",MessageBoxButtons.YesNo);
					
						if(upgrade == DialogResult.Yes)
						{
							// Answering yes discards the loaded settings, including any custom
							// loadouts, and replaces them with freshly generated ones.
							GenerateDefaultPreferences();
						}
					}
					// The reader stays open through the prompt and is closed only after the
					// version check.
					r.Close();
				}
			}
			catch(Exception ex) 
			{
				MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
			}
			#endregion
		}

		/// <summary>
		/// Replaces preferences with a new object and fills in fixed values: docking on the left,
		/// loadout index 0, the running assembly's version and the other settings below. It then
		/// appends the two standard loadouts.
		/// </summary>
		public void GenerateDefaultPreferences()
		{
			this.preferences = new DEPrefs();
			preferences.dockSide = esriDockFlags.esriDockLeft;
			preferences.AttributeAfterCut = true;
			preferences.CreateIslandPolyContinueCutting = false;
			preferences.currentToolbarLoadout = 0;
			// Stamping the current version here stops the upgrade prompt in GetPreferences from
			// firing again for these settings.
			preferences.prefFileVersion = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
			preferences.PedonPCPath = @"c:\pedon\pedon_pc.accdb";

			GenerateDefaultLoadouts();
		}

		/// <summary>
		/// Display name of the extension, required by IExtension.
		/// </summary>
		public string Name
		{
			get {
				return "FENNERIO Digital Edting Toolkit";
			}
		}

		/// <summary>
		/// Looks up each tracker's command bar in the open document by its uid, stores it in the
		/// tracker's cb field and writes the tracker back under its name. The keys are copied into
		/// a separate list first, because removing and re-adding entries while enumerating the
		/// Hashtable's own Keys collection would make the enumerator throw.
		/// </summary>
		private void GetCBReferences()
		{
			// A single UID object serves every lookup; only its Value changes for each tracker.
			IUID cbUID = new UIDClass();
			ToolbarTracker tempTracker;
			ESRI.ArcGIS.Framework.ICommandBar tempCB;
			ArrayList keys = new ArrayList(toolbars.Keys);
			
			foreach (string key in keys)
			{
				tempTracker = (ToolbarTracker)toolbars[key];
				cbUID.Value = tempTracker.uid;
				tempCB = (ESRI.ArcGIS.Framework.ICommandBar)m_app.Document.CommandBars.Find(cbUID,false,false);

				tempTracker.cb = tempCB;

				// Remove followed by Add puts the updated tracker back under the same key.
				toolbars.Remove(tempTracker.name);
				toolbars.Add(tempTracker.name,tempTracker);
			}
		}

		/// <summary>
		/// Does its work only while the extension is enabled. It moves the editor's task control
		/// onto this extension's Edit Toolbar, adds the reshape and stretch commands to the
		/// editor's tool and sketch menus, and sets ink options. It then marks the current
		/// toolbar's go-to command, refreshes command bar references and resyncs the display. Each
		/// addition first checks whether the item is already present, so repeated document opens do
		/// not stack duplicate controls.
		/// </summary>
		private void DocumentOpenHandler()
		{
			if(ex_State == esriExtensionState.esriESEnabled)
			{
				try
				{
					#region "Fix Stupid ESRI Issue Code"
					
					//ESRI fails to add a control to the CommandBar, crashes on SyncToolbardisplay...this fixes it
					//Check to make sure the fix hasn't been applied first
					UID edtBarUID = new UIDClass();
					UID myBarUID = new UIDClass();
					UID taskControlUID = new UIDClass();

					edtBarUID.Value = "esriEditor.EditorToolBar";
					myBarUID.Value = "EditToolbar.TEEditToolbar";
					taskControlUID.Value = "esriEditor.TaskControl";	//Control to ADD
					// Both bars are fetched from the open document's command bars, which are
					// rebuilt with each document.
					ESRI.ArcGIS.Framework.ICommandBar myToolbar = (ESRI.ArcGIS.Framework.ICommandBar)m_app.Document.CommandBars.Find(myBarUID,false,false); 
					ESRI.ArcGIS.Framework.ICommandBar edtToolbar = (ESRI.ArcGIS.Framework.ICommandBar)m_app.Document.CommandBars.Find(edtBarUID,false,false);

					//Null indicates that the toolbar doesn't have it
					if(myToolbar.Find(taskControlUID,false) == null)
					{
						// The task control is removed from the built-in editor toolbar, if it is
						// there, before it is added to this extension's Edit Toolbar, so it ends
						// up on only one of the two.
						ICommandItem removeItem = edtToolbar.Find(taskControlUID,false);

						if (removeItem != null)
						{
							removeItem.Delete();
						}

						Object opt = 6;	//Combo box style

						// Adds the control with the style held in opt. This whole block is skipped
						// once the control is already on the toolbar.
						myToolbar.Add(taskControlUID,ref opt);
					}

					//Add Reshape Feature to the Tool menu
					UID stretchToggleUID = new UIDClass();
					UID toolMenuUID = new UIDClass();
					UID reshapeFeatureUID = new UIDClass();

					reshapeFeatureUID.Value = "EditToolbar.ReshapeFeatureCommand";
					toolMenuUID.Value = "esriEditor.EditToolMenu";
					stretchToggleUID.Value = "EditToolbar.StretchGeometryToggleCommand";
					ESRI.ArcGIS.Framework.ICommandBar toolMenu = (ESRI.ArcGIS.Framework.ICommandBar)m_app.Document.CommandBars.Find(toolMenuUID,false,false);
					Object option = null;

					// Each menu addition is guarded by Find, so it happens once per document and
					// not on every open.
					if(toolMenu.Find(stretchToggleUID,false) == null)
					{
						toolMenu.Add(stretchToggleUID,ref option);
					}

					if(toolMenu.Find(reshapeFeatureUID,false) == null)
					{
						toolMenu.Add(reshapeFeatureUID,ref option);
					}
					
					//Add reshape feature to the sketch menu
					toolMenuUID.Value = "esriEditor.SketchMenu";
					// toolMenuUID is reused with a new value to fetch the sketch menu, while
					// reshapeFeatureUID still holds the reshape command.
					toolMenu = (ESRI.ArcGIS.Framework.ICommandBar)m_app.Document.CommandBars.Find(toolMenuUID,false,false);
					if(toolMenu.Find(reshapeFeatureUID,false) == null)
					{
						toolMenu.Add(reshapeFeatureUID,ref option);
					}

					//Set stupid ink display options
					try
					{
						// Ink options are set in their own try block, so if the tablet extension
						// is missing or cannot be cast, the toolbar setup that follows still runs.
						UID tabletExtUID = new UIDClass();
						tabletExtUID.Value = "esriEditorExt.TabletExt";
						ITabletExt te = (ITabletExt)m_app.FindExtensionByCLSID(tabletExtUID);
						te.GeneralizeInk = true;
						te.ToolCommitType = default(ESRITPCToolCommitType);
					}
					catch(Exception ex)
					{	
						// The exception is swallowed here; only the outer handler reports errors.
						ex.GetHashCode();
					}

					#endregion 

					//ESRI fails to set the enabled state based on the document - fix it
					GotoEnabled(((ToolbarTracker)toolbars[currentToolbarName]).GOTOCommandUID,false);
					// Runs after the current toolbar's go-to command has been set checked and
					// disabled, so the menu already shows which toolbar is active.
					GetCBReferences();	//The document's command bars are made anew when it opens
					// Called after the references are refreshed, so SyncToolbarDisplay docks this
					// document's command bars.
					SyncToolbarDisplay();
				}
				catch(Exception ex)
				{
					MessageBox.Show(ex.Message  + "\n" + ex.StackTrace);
				}
			}
		}
		
		/// <summary>
		/// Makes toolbar visibility match the trackers' visible flags, then docks the current
		/// toolbar on the preferred side. It works through the framework's toolbar context menu
		/// items: for each caption that names a tracker, a check state that differs from the
		/// tracker's flag is flipped by clicking that item. Captions that are not tracker names are
		/// left untouched.
		/// </summary>
		public void SyncToolbarDisplay()
		{
			// Note: This is the code used to hide toolbars from the list, its needed but buggy

			#region Hide/Show Toolbars

			ESRI.ArcGIS.SystemUI.IMultiItem mi = (ESRI.ArcGIS.SystemUI.IMultiItem)Microsoft.VisualBasic.Interaction.CreateObject("esriFramework.ToolbarContextMenuItems");

			// OnPopup fills the item list for the application and returns its count, which is
			// evaluated once into c before the loop starts; i then runs from 0 to c - 1.
			for(int c = mi.OnPopup(m_app),i=0;i<c;i++)
			{
				if(toolbars[mi.get_ItemCaption(i)] != null)
				{
					if(mi.get_ItemChecked(i) != ((ToolbarTracker)toolbars[mi.get_ItemCaption(i)]).visible)
					{
						// A click toggles the toolbar, so it happens only on a mismatch; a second
						// click would undo the first.
						mi.OnItemClick(i);
					}
				}
			}
			#endregion

			// currentToolbarName must be a key in toolbars, or reading the tracker fails with an
			// exception.
			ToolbarTracker currentTracker = (ToolbarTracker)toolbars[currentToolbarName];
			// Stays null while the current toolbar is docked, so that toolbar is docked with no
			// reference bar; it is assigned only later, for the menu bar.
			ESRI.ArcGIS.Framework.ICommandBar relativeTo = null;

			// Command bar references are fetched on each document open, and here when a tracker has
			// none, then the tracker is read again from the table.
			if(currentTracker.cb == null)
			{
				GetCBReferences();
				currentTracker = (ToolbarTracker)toolbars[currentToolbarName];
			}
			
			if(currentTracker.visible)
			{
				//Hide/Show the toolbar accroding to preferences
				if(!currentTracker.cb.IsVisible())	//If not visible - dock, if visible move it
				{
					// A hidden toolbar is docked straight to the preferred side.
					currentTracker.cb.Dock(preferences.dockSide,relativeTo);
				}
				else
				{
					// A toolbar already shown is docked with the float flag combined with the
					// preferred side, for example esriDockFloat | esriDockLeft when dockSide is
					// left.
					currentTracker.cb.Dock(esriDockFlags.esriDockFloat | preferences.dockSide,relativeTo);
				}
			}
						
			// When toolbars dock on top, the main menu bar is docked on top again after the
			// current toolbar has been placed.
			if(preferences.dockSide == esriDockFlags.esriDockTop)
			{	
				IUID tempUID = new UIDClass();
				tempUID.Value = "esriArcMapUI.MxMenuBar";
				relativeTo = (ESRI.ArcGIS.Framework.ICommandBar)m_app.Document.CommandBars.Find(tempUID,false,false);
				relativeTo.Dock(esriDockFlags.esriDockTop,null);
			}
		}

		/// <summary>
		/// Hides the current toolbar and re-enables its go-to command, then follows its next link,
		/// shows that toolbar with its go-to command checked and disabled, and resyncs. Because the
		/// ring is closed, the walk wraps around: from the QC Toolbar it goes to GPS, and from GPS
		/// back to Edit Manager.
		/// </summary>
		public void SwitchToNextToolbar()
		{
			ToolbarTracker currentTracker = (ToolbarTracker)toolbars[currentToolbarName];
			currentTracker.visible=false;
			// The tracker is written back under its name after the flag change, as in every switch
			// method.
			toolbars.Remove(currentTracker.name);
			toolbars.Add(currentTracker.name,currentTracker);
			// The toolbar being left gets its go-to command enabled so it can be chosen again.
			GotoEnabled(currentTracker.GOTOCommandUID,true);

			//Go to the next toolbar
			currentToolbarName = currentTracker.next;
			// A next name missing from toolbars would fail here, so every next link must be a key.
			currentTracker = (ToolbarTracker)toolbars[currentToolbarName];
			currentTracker.visible=true;
			toolbars.Remove(currentTracker.name);
			toolbars.Add(currentTracker.name,currentTracker);
			GotoEnabled(currentTracker.GOTOCommandUID,false);

			// The sync runs only after both flags are set, so one click pass hides the old toolbar
			// and shows the new one.
			SyncToolbarDisplay();
		}

		/// <summary>
		/// Sets the check state of the go-to command found by its uid string. True leaves it
		/// unchecked and enabled; false leaves it checked and disabled, which marks the toolbar
		/// already on screen and stops it being chosen again. The command must be in the document's
		/// command bars and implement ICheckableMenuItem, or the cast or the call throws.
		/// </summary>
		private void GotoEnabled(string commandName,bool enabled)
		{
			IUID cmdUID = new UIDClass();
			cmdUID.Value = commandName;
			ICommandItem cmd = m_app.Document.CommandBars.Find(cmdUID,false,false);
			ICheckableMenuItem menuItem = (ICheckableMenuItem) (cmd.Command);
			if(enabled)
			{
				menuItem.SetUnCheckedAndEnabled();
			}
			else
			{
				menuItem.SetCheckedAndDisabled();
			}
		}

		/// <summary>
		/// Mirrors SwitchToNextToolbar but follows previous links, so from Edit Manager it wraps
		/// around to GPS.
		/// </summary>
		public void SwitchToPreviousToolbar()
		{
			ToolbarTracker currentTracker = (ToolbarTracker)toolbars[currentToolbarName];
			currentTracker.visible=false;
			toolbars.Remove(currentTracker.name);
			toolbars.Add(currentTracker.name,currentTracker);
			GotoEnabled(currentTracker.GOTOCommandUID,true);

			//Go to the previous toolbar
			currentToolbarName = currentTracker.previous;
			currentTracker = (ToolbarTracker)toolbars[currentToolbarName];
			currentTracker.visible=true;
			toolbars.Remove(currentTracker.name);
			toolbars.Add(currentTracker.name,currentTracker);
			GotoEnabled(currentTracker.GOTOCommandUID,false);

			SyncToolbarDisplay();
		}

		/// <summary>
		/// Takes the same steps as the other switches for any name that is a key; an unknown name
		/// does nothing. Passing the current name hides and then re-shows the same tracker, which
		/// ends up visible with its go-to command checked and disabled.
		/// </summary>
		public void SwitchToToolbar(string newToolbarName)
		{
			if(toolbars.ContainsKey(newToolbarName))
			{
				ToolbarTracker currentTracker = (ToolbarTracker)toolbars[currentToolbarName];
				currentTracker.visible=false;
				toolbars.Remove(currentTracker.name);
				toolbars.Add(currentTracker.name,currentTracker);
				GotoEnabled(currentTracker.GOTOCommandUID,true);

				//Go to the requested toolbar
				currentToolbarName = newToolbarName;
				currentTracker = (ToolbarTracker)toolbars[currentToolbarName];
				currentTracker.visible=true;
				toolbars.Remove(currentTracker.name);
				toolbars.Add(currentTracker.name,currentTracker);
				GotoEnabled(currentTracker.GOTOCommandUID,false);

				SyncToolbarDisplay();
			}
		}

		/// <summary>
		/// Returns the ItemDef list for toolbarName from the loadout selected by
		/// currentToolbarLoadout. With the defaults, index 0 picks Default Configuration, where
		/// "SRITB - Edit Manager" sits at position 1 of toolbarNames, so the Edit Manager list
		/// comes back. A loadout index out of range throws.
		/// </summary>
		public ArrayList GetCurrentLoadout(string toolbarName)
		{
			int tbIndex;
			// toolbarNames and toolbars are parallel lists: the index of a name in toolbarNames is
			// the index of its item list in toolbars. A name that is not present gives IndexOf -1,
			// which the indexer rejects with an exception.
			ToolbarLoadout tempLoadout = (ToolbarLoadout)preferences.loadouts[preferences.currentToolbarLoadout];
			tbIndex = tempLoadout.toolbarNames.IndexOf(toolbarName);
			// This is the list stored in preferences, so changes made to it change the loadout the
			// finalizer saves.
			return (ArrayList)tempLoadout.toolbars[tbIndex];
		}

		/// <summary>
		/// Rotates the dock side one step clockwise (left to top, top to right, right to bottom,
		/// bottom to left) and applies it through SyncToolbarDisplay.
		/// </summary>
		public void ChangeDockLocation()
		{
			switch(preferences.dockSide)
			{
				case esriDockFlags.esriDockLeft:
					preferences.dockSide = esriDockFlags.esriDockTop;
					break;
				case esriDockFlags.esriDockTop:
					preferences.dockSide = esriDockFlags.esriDockRight;
					break;
				case esriDockFlags.esriDockRight:
					preferences.dockSide = esriDockFlags.esriDockBottom;
					break;
				case esriDockFlags.esriDockBottom:
					preferences.dockSide = esriDockFlags.esriDockLeft;
					break;
				// This combined show-and-left value, like any value not listed, leaves dockSide
				// unchanged, so it never rotates.
				case esriDockFlags.esriDockShow | esriDockFlags.esriDockLeft:
					break;
			}
			SyncToolbarDisplay();
		}

		/// <summary>
		/// Calls DeactivateAllListeners on three of this project's commands: reshape edge, cut
		/// polygon and create island island polygon. Each command is handled in its own try block,
		/// so one that is missing or lacks ICommandWithListeners is skipped without stopping the
		/// rest.
		/// </summary>
		public void KillAllCommandListeners()
		{
			// A single UID is reused, with its Value reset for each command.
			IUID uid = new UIDClass();
			ICommandItem cmd;
			ICommandWithListeners cmdWith;

			ArrayList commandList = new ArrayList();
			commandList.Add("EditToolbar.ReshapeEdgeCommand");
			commandList.Add("EditToolbar.CutPolygonCommand");
			commandList.Add("EditToolbar.CreateIslandPolygonCommand");

			foreach(Object command in commandList)
			{
				try
				{
					uid.Value = (string)command;
					cmd = m_app.Document.CommandBars.Find(uid,false,false);
					cmdWith = (ICommandWithListeners)cmd.Command;
					cmdWith.DeactivateAllListeners();
				}
				catch(Exception ex)
				{
					// The exception is discarded, so a failure for one command passes silently.
					ex.ToString();
				}
			}
		}

		//
		// IExtention Members
		//
		public esriExtensionState State
		{
			// DocumentOpenHandler reads this to decide whether to set up the toolbars.
			get	{ return ex_State; }
			// The setter is the IExtensionConfig hook through which the enabled state arrives.
			set	{ ex_State = value; }
		}
		public string Description
		{
			// Text shown for the extension; the \r\n pairs split it into lines.
			get {
				return "The Soil Resource Inventory Toolbox Extension provides the\r\na system of custom toolbars.\r\nThe Edit Manager Toolbar will activate automatically\r\nwhen you open or create an MXD if the extension is enabled.";
			}
		}
		public string ProductName
		{
			// Short product name reported through IExtensionConfig.
			get	{ return "SRITB"; }
		}
	}
}
