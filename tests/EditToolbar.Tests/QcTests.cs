/*
 * Runs the QC checks over the soils squares and drives the QC error inspector as a user would,
 * asserting on the item list shared through the dockable window's UserData. RunBothChecks chooses
 * soils in the table of contents, starts editing, and runs the common-boundary and minimum-size
 * checks. That leaves one boundary item (features 0 and 1, both Ab) and two size items (the 30 m
 * and 50 m squares). The inspector is reached by clicking its command. Its grid menu is driven
 * through reflection: the mouse-down handler picks the row, the popup fills the menu, and an item
 * is clicked by its caption.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using ArcMapStandIn;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using Xunit;

namespace EditToolbar.Tests
{
	public class QcTests
	{
		static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

		/// <summary>
		/// The window's UserData is the item list; its itemsTable holds the items, and the table's
		/// DefaultView reflects the inspector's task filter.
		/// </summary>
		static QCItemList Items(Session s) => (QCItemList)s.App.GetDockableWindow(new ESRI.ArcGIS.esriSystem.UIDClass { Value = "EditToolbar.QCErrorInspectorWindow" }).UserData;

		static QCErrorInspector Inspector(Session s)
		{
			s.Run("click EditToolbar.QCErrorInspectorCommand");
			return (QCErrorInspector)((DockableWindow)s.App.GetDockableWindow(new ESRI.ArcGIS.esriSystem.UIDClass { Value = "EditToolbar.QCErrorInspectorWindow" })).Form;
		}

		static IFeatureClass Soils(Session s) => ((IFeatureLayer)s.FindLayer("soils")).FeatureClass;

		/// <summary>
		/// Lists one task's rows as "first-second", or just "first" when Feature 2 is DBNull; the
		/// values are object ids, e.g. "0-1" for the shared Ab edge.
		/// </summary>
		static string[] Musyms(Session s, string task) =>
			Items(s).itemsTable.Select("[Task Name] = '" + task + "'").Select(r => r["Feature 1"] + (r["Feature 2"] is DBNull ? "" : "-" + r["Feature 2"])).ToArray();

		/// <summary>
		/// Right-clicks the grid row as the user sees it, then clicks the context-menu item of that caption.
		/// </summary>
		static void RightClick(QCErrorInspector inspector, int gridRow, string menuText)
		{
			DataGrid grid = All(inspector).OfType<DataGrid>().Single();
			// The mouse point is 2 px inside the row's first cell, so the handler's hit test lands
			// on the row as displayed, even while a task filter hides other rows.
			Rectangle cell = grid.GetCellBounds(gridRow, 0);
			typeof(QCErrorInspector).GetMethod("dataGrid1_MouseDown", BindingFlags.NonPublic | BindingFlags.Instance)
				.Invoke(inspector, new object[] { grid, new MouseEventArgs(MouseButtons.Right, 1, cell.X + 2, cell.Y + 2, 0) });
			// OnPopup is not public; invoking it raises Popup, which fills the menu for the row
			// picked above. Last picks the final item if a caption occurs more than once.
			typeof(Menu).Assembly.GetType("System.Windows.Forms.ContextMenu").GetMethod("OnPopup", BindingFlags.NonPublic | BindingFlags.Instance)
				.Invoke(grid.ContextMenu, new object[] { EventArgs.Empty });
			grid.ContextMenu.MenuItems.Cast<MenuItem>().Last(m => m.Text == menuText).PerformClick();
		}

		static Session RunBothChecks()
		{
			Host.NewHome();
			Session s = Host.Start(Host.Soils());
			s.Run("toc soils");
			s.Run("edit start");
			s.Run("click EditToolbar.QCFindCommonBoundaries");
			s.Run("click EditToolbar.QCFindMinimumSizePolygons");
			return s;
		}

		[Fact]
		public void ChecksFindTheCommonBoundaryAndTheSmallPolygonsAndCountOnlyTheirOwn()
		{
			Session s = RunBothChecks();
			// Squares 0 and 1 share an edge and are both Ab; 0 and 2 share one too but differ (Ab,
			// Cd), so there is a single boundary item.
			Assert.Equal(new[] { "0-1" }, Musyms(s, "Common Soil Boundaries"));
			// The 30 m square (900 m²) and the 50 m square (2,500 m²) are under one acre, about
			// 4,047 m²; the 100 m squares (10,000 m²) are not.
			Assert.Equal(new[] { "3", "4" }, Musyms(s, "Minimum Size Polygons"));
			Assert.Equal("Smaller than 1 acres", Items(s).itemsTable.Select("[Task Name] = 'Minimum Size Polygons'")[0]["Reason"]);
			Assert.Contains(DialogWatcher.Messages, m => m.Contains("Found 2 error(s)"));
			// Each check reports its own count, 1 and 2, not a total over the shared list.
			Assert.Equal(2, DialogWatcher.Messages.Count(m => m.Contains("Found 1 error(s)") || m.Contains("Found 2 error(s)")));
			Assert.False(s.App.Status.ProgressVisible);
			// Cancelling the size dialog ends the check and keeps its earlier items.
			DialogWatcher.FillForm = f => f.DialogResult = DialogResult.Cancel;
			s.Run("click EditToolbar.QCFindMinimumSizePolygons");
			Assert.Equal(2, Musyms(s, "Minimum Size Polygons").Length);
		}

		[Fact]
		public void AreaOfInterestModesLimitWhatTheChecksLookAt()
		{
			Host.NewHome();
			string soils = Host.Soils(), dem = Path.Combine(Path.GetDirectoryName(soils), "dem.asc");
			File.WriteAllText(dem, "ncols 1\nnrows 1\nxllcorner 480000\nyllcorner 4980000\ncellsize 100\nNODATA_value -9999\n10\n");
			Session s = Host.Start(soils, dem);
			QCItemList items = Items(s);
			// With no layer chosen in the table of contents, the full-extent mode is refused with
			// a message.
			s.Run("click EditToolbar.QCExtentFull");
			Assert.Contains("No layer is selected!", DialogWatcher.Messages);
			s.Run("toc soils");
			s.Run("click EditToolbar.QCExtentFull");
			Assert.Equal(QCAOIModes.FullExtent, items.AOIMode);
			Assert.True(s.App.GetCommand("EditToolbar.QCExtentFull", 0).Checked);

			// The view from 480990 to 481100 holds only the far square, id 4, which is why the
			// next size check lists only 4.
			s.Run("zoom 480990 4980990 481100 4981100");
			s.Run("click EditToolbar.QCExtentVisible");
			Assert.Equal(QCAOIModes.VisibleExtent, items.AOIMode);
			// A raster layer is no feature layer: the full extent is refused and the mode stays.
			s.Run("toc dem.asc");
			s.Run("click EditToolbar.QCExtentFull");
			Assert.Equal(2, DialogWatcher.Messages.Count(m => m == "No layer is selected!"));
			Assert.Equal(QCAOIModes.VisibleExtent, items.AOIMode);
			s.Run("toc soils");
			s.Run("click EditToolbar.QCFindMinimumSizePolygons");
			Assert.Equal(new[] { "4" }, Musyms(s, "Minimum Size Polygons"));

			s.Run("select none");
			s.Run("select soils 2");
			s.Run("click EditToolbar.QCExtentSelected");
			Assert.Equal(QCAOIModes.SelectedFeatures, items.AOIMode);
			Assert.True(s.App.GetCommand("EditToolbar.QCExtentSelected", 0).Checked);
			// Square 2 runs from 480000 to 480100. Widened 1.25 times to 125 m, the area of
			// interest reaches into square 3 at 480100 to 480130, so the next check lists 3 and
			// not the far square 4.
			Assert.Equal(125, items.AOIExtent.Width, 6);
			s.Run("click EditToolbar.QCFindMinimumSizePolygons");
			Assert.Equal(new[] { "3" }, Musyms(s, "Minimum Size Polygons"));
		}

		[Fact]
		public void MinimumSizeOfPolygonsInDegreesIsTheirTrueArea()
		{
			Host.NewHome();
			// About 90 m and 45 m squares at 45 degrees north: 8,100 and 2,000 square metres against one acre.
			Session s = Host.Start(Host.Squares("geo", 4269, -93.0, 45.0, 0.0004, "0 0 2 Ab 1", "10 10 1 Cd 2"));
			s.Run("toc geo");
			s.Run("click EditToolbar.QCFindMinimumSizePolygons");
			// In the layer's own units both areas are under 1e-6 square degrees, so listing only
			// id 1, the smaller square, shows the area is measured on the ground.
			Assert.Equal(new[] { "1" }, Musyms(s, "Minimum Size Polygons"));
		}

		[Fact]
		public void InspectorActsOnTheRowClickedAlsoWithATaskFilter()
		{
			Session s = RunBothChecks();
			QCErrorInspector inspector = Inspector(s);
			ComboBox tasks = All(inspector).OfType<ComboBox>().Single();
			// Choosing a task filters the grid's view to that task's rows.
			tasks.SelectedItem = "Minimum Size Polygons";
			// Another run keeps the filter: the grid still shows that task's rows.
			s.Run("click EditToolbar.QCFindMinimumSizePolygons");
			Assert.Equal("Minimum Size Polygons", tasks.SelectedItem);
			Assert.Equal(2, Items(s).itemsTable.DefaultView.Count);

			// With the filter on, grid row 0 is feature 3 and row 1 is feature 4.
			RightClick(inspector, 1, "Select Feature(s)");
			Assert.Equal(new[] { 4 }, ((FeatureLayerClass)s.FindLayer("soils")).SelectedIds);
			RightClick(inspector, 0, "Zoom To Feature(s)");
			// Zoom fits the 30 m square widened 1.25 times, giving 37.5 m across.
			Assert.Equal(30 * 1.25, s.App.Doc.Map.Extent.Width, 6);
			double scale = s.App.Doc.Map.MapScale;
			RightClick(inspector, 1, "Pan To Feature(s)");
			Assert.Equal(scale, s.App.Doc.Map.MapScale, 6);
			// Pan keeps the scale and centres on the far square: 481000 plus half of 50 m.
			Assert.Equal(481025, (s.App.Doc.Map.Extent.XMin + s.App.Doc.Map.Extent.XMax) / 2, 6);
			RightClick(inspector, 0, "Select and Zoom to Feature(s)");
			Assert.Equal(new[] { 3 }, ((FeatureLayerClass)s.FindLayer("soils")).SelectedIds);

			// Clear Item removes only row 1's item; Clear All Items then removes every item of the
			// filtered task and leaves the boundary item.
			RightClick(inspector, 1, "Clear Item");
			Assert.Equal(new[] { "3" }, Musyms(s, "Minimum Size Polygons"));
			RightClick(inspector, 0, "Clear All Items");
			Assert.Empty(Musyms(s, "Minimum Size Polygons"));
			Assert.Single(Musyms(s, "Common Soil Boundaries"));
			// A right-click on the grid left empty pops up no menu.
			DataGrid grid = All(inspector).OfType<DataGrid>().Single();
			typeof(Menu).Assembly.GetType("System.Windows.Forms.ContextMenu").GetMethod("OnPopup", BindingFlags.NonPublic | BindingFlags.Instance)
				.Invoke(grid.ContextMenu, new object[] { EventArgs.Empty });
			Assert.Empty(grid.ContextMenu.MenuItems);
			// The chosen task is gone: another run shows all tasks' rows.
			s.Run("click EditToolbar.QCFindCommonBoundaries");
			Assert.Equal(1, Items(s).itemsTable.DefaultView.Count);

			// A renamed layer is not found by the name of its class: a message, and nothing selected.
			s.Run("select none");
			s.FindLayer("soils").Name = "Soils (renamed)";
			RightClick(inspector, 0, "Select Feature(s)");
			Assert.Contains(DialogWatcher.Messages, m => m.StartsWith("No layer in the map"));
			Assert.Equal(0, s.App.Doc.Map.SelectionCount);
		}

		[Fact]
		public void MergesLeaveOnePolygonWithTheUnionOfTheShapes()
		{
			Session s = RunBothChecks();
			QCErrorInspector inspector = Inspector(s);
			// Editing another workspace, the user cancels the switch: nothing is merged.
			s.Run("edit stop");
			// Editing runs on a folder that holds another shapefile, so a merge in soils is met by
			// a question, which Cancel answers.
			s.App.Editor.StartEditing((IWorkspace)new ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(Path.GetDirectoryName(Host.Squares("other", 26915, 0, 0, 1, "0 0 1 Ab 1")), 0));
			DialogWatcher.Answer = DialogResult.Cancel;
			RightClick(inspector, 0, "Merge");
			// After the cancel, feature 1 keeps its 10,000 m² and the boundary item stays.
			Assert.Equal(10000, ((IArea)Soils(s).GetFeature(1).Shape).Area, 6);
			Assert.Single(Musyms(s, "Common Soil Boundaries"));
			DialogWatcher.Answer = DialogResult.None;
			// The other session is closed unsaved, so the next merge has no open session to switch
			// from.
			s.App.Editor.StopEditing(false);

			RightClick(inspector, 0, "Merge");
			// Merging items 0 and 1 leaves feature 0 with both squares (20,000 m²), deletes
			// feature 1 and drops the boundary item.
			Assert.Equal(20000, ((IArea)Soils(s).GetFeature(0).Shape).Area, 6);
			Assert.Throws<System.Runtime.InteropServices.COMException>(() => Soils(s).GetFeature(1));
			Assert.Empty(Musyms(s, "Common Soil Boundaries"));

			// The small square touches three neighbours: the user picks one in the dialog.
			DialogWatcher.FillForm = f => All(f).OfType<ListBox>().Single().SelectedIndex = All(f).OfType<ListBox>().Single().Items.Count - 1;
			// With the boundary item gone, grid row 0 is now feature 3's size item.
			RightClick(inspector, 0, "Merge");
			Assert.Throws<System.Runtime.InteropServices.COMException>(() => Soils(s).GetFeature(3));
			Assert.Equal(10000 + 900, ((IArea)Soils(s).GetFeature(2).Shape).Area, 6);
			Assert.Equal(new[] { "4" }, Musyms(s, "Minimum Size Polygons"));
		}

		[Fact]
		public void ReplaceSymbolWritesMusymAndEditAttributesOpensAttribution()
		{
			Session s = RunBothChecks();
			// Added after the checks, this item becomes grid row 3, after the boundary item and
			// the two size items.
			Items(s).AddItem("Illegal Symbols", "Outside Domain", Soils(s).GetFeature(2));
			QCErrorInspector inspector = Inspector(s);
			DialogWatcher.FillForm = f => All(f).OfType<TextBox>().Single().Text = "Zz";
			RightClick(inspector, 3, "Replace Symbol");
			Assert.Equal("Zz", Soils(s).GetFeature(2).get_Value(Soils(s).FindField("MUSYM")));

			// Edit Attributes opens its own edit session, also when none is open.
			s.Run("edit stop");
			HostLog.Take();
			// Row 0 is the boundary item, so both of its features, 0 and 1, are selected for
			// attribution.
			RightClick(inspector, 0, "Edit Attributes");
			Assert.Contains("ran esriEditor.AttributionCommand", HostLog.Take());
			Assert.Equal(new[] { 0, 1 }, ((FeatureLayerClass)s.FindLayer("soils")).SelectedIds);
		}

		[Fact]
		public void SaveAllFeaturesWritesTheItemsFeaturesToAShapefileLayer()
		{
			Session s = RunBothChecks();
			RightClick(Inspector(s), 0, "Save All Features to Shapefile");
			// Combining the path with a dummy name and taking the directory turns the last layer's
			// workspace path into a plain folder path, with or without a trailing separator.
			string folder = Path.GetDirectoryName(Path.GetFullPath(Path.Combine(s.App.Doc.Map.LayerList.Cast<ILayer>().Select(l => ((IDataset)((IFeatureLayer)l).FeatureClass).Workspace.PathName).Last(), "x")));
			Assert.True(File.Exists(Path.Combine(folder, "Export.shp")));
			IFeatureLayer export = (IFeatureLayer)s.FindLayer("Export");
			// The four features are 0 and 1 from the boundary item, and 3 and 4 from the size
			// items.
			Assert.Equal(4, export.FeatureClass.FeatureCount(null));
		}
	}
}
