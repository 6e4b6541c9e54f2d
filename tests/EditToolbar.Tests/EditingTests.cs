/*
 * Drives the edit toolbar's commands through a scripted session over the five-square soils layer.
 * Each test checks the result on the editor, the map, the toolbars or the preferences. Every test
 * starts from a fresh preferences folder through StartWithSoils, sends commands with Session.Run,
 * and reads results from the application objects, DialogWatcher.Messages and the host log.
 * DialogWatcher.FillForm and Answer are set before the step that opens the form or asks the
 * question they answer. Log() is called once with its result dropped, so the next call holds only
 * what the following step logged.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using ArcMapStandIn;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.Geodatabase;
using Xunit;

namespace EditToolbar.Tests
{
	public class EditingTests
	{
		/// <summary>
		/// Walks the control tree depth first, yielding each control before its children, so text
		/// boxes and combo boxes nested inside panels are found too.
		/// </summary>
		static IEnumerable<Control> All(Control c) => c.Controls.Cast<Control>().SelectMany(x => new[] { x }.Concat(All(x)));

		/// <summary>
		/// A new home folder gives each test default preferences rather than a file that another
		/// test saved.
		/// </summary>
		static Session StartWithSoils()
		{
			Host.NewHome();
			return Host.Start(Host.Soils());
		}

		static List<string> Log() => HostLog.Take();

		/// <summary>
		/// Object ids here start at 0 in the order Host.Soils wrote the squares: 0 and 1 are the
		/// two Ab squares, 2 is the Cd square, 3 is the 30 m square and 4 is the far one.
		/// </summary>
		static IFeature Feature(Session s, int oid) => ((IFeatureLayer)s.FindLayer("soils")).FeatureClass.GetFeature(oid);

		[Fact]
		public void PreferencesDialogEditsThePreferencesAndANewLoadoutReloadsTheDocument()
		{
			Session s = StartWithSoils();
			DialogWatcher.FillForm = f =>
			{
				// The combo box is told apart by holding the loadout item text, and index 1 picks
				// the second loadout; the form's single text box takes the pedon database path.
				All(f).OfType<ComboBox>().First(c => c.Items.Contains("Comprehensive Configuration")).SelectedIndex = 1;
				All(f).OfType<TextBox>().Single().Text = "/data/pedon.accdb";
			};
			// Yes answers the question about switching to a different toolbar configuration, and
			// after that the log holds an open-document line.
			DialogWatcher.Answer = DialogResult.Yes;
			Log();
			s.Run("click EditToolbar.ShowPreferencesDialog");
			DEPrefs prefs = ((DigitalEditingExtension)s.App.FindExtensionByName("FENNERIO Digital Edting Toolkit")).GetPreferencesObject();
			Assert.Equal(1, prefs.currentToolbarLoadout);
			Assert.Equal("/data/pedon.accdb", prefs.PedonPCPath);
			Assert.Contains(DialogWatcher.Messages, m => m.Contains("different toolbar configuration"));
			Assert.Contains(Log(), l => l.StartsWith("open document"));
			// The reloaded Edit Manager bar carries loadout 1's items, here the selectable layers
			// command.
			Assert.Contains("EditToolbar.SelectableLayersCommand", Host.Bar(s, "SRITB - Edit Manager").Items.Select(i => i.ItemId));
			// The reopened document's bars are the ones docked, now and after a switch.
			Assert.True(Host.Bar(s, "SRITB - Edit Manager").DockSide.HasFlag(ESRI.ArcGIS.Framework.esriDockFlags.esriDockLeft));
			s.Run("click EditToolbar.ToolbarSwitchNext");
			Assert.True(Host.Bar(s, "SRITB - Edit Toolbar").DockSide.HasFlag(ESRI.ArcGIS.Framework.esriDockFlags.esriDockLeft));
		}

		[Fact]
		public void TocAndSnappingWindowTogglesKeepTheMapScale()
		{
			Session s = StartWithSoils();
			// Zooming first gives a scale other than the start-up one, so any re-zoom by the
			// toggles would show up in the last assert.
			s.Run("zoom 480000 4980000 480400 4980300");
			double scale = s.App.Doc.Map.MapScale;
			s.Run("click EditToolbar.ToggleTOCCommand");
			// The window is found by this UID, and the test only checks that it is shown after the
			// toggle.
			Assert.True(s.App.GetDockableWindow(new ESRI.ArcGIS.esriSystem.UIDClass { Value = "{368131A0-F15F-11D3-A67E-0008C7DF97B9}" }).IsVisible());
			s.Run("click EditToolbar.ToggleSnapCommand");
			Assert.True(s.App.Editor.SnappingWindow.Visible);
			s.Run("click EditToolbar.ToggleSnapCommand");
			Assert.False(s.App.Editor.SnappingWindow.Visible);
			Assert.Equal(scale, s.App.Doc.Map.MapScale, 6);
		}

		/// <summary>
		/// Single throws unless exactly one form of type T is visible, so a dialog left open by an
		/// earlier step makes the next lookup fail.
		/// </summary>
		static Form Shown<T>() => Application.OpenForms.OfType<T>().Cast<Form>().Single(f => f.Visible);

		/// <summary>
		/// Types into the form's only text box and presses its accept button, as pressing Enter
		/// would.
		/// </summary>
		static void Enter(Form f, string text)
		{
			All(f).OfType<TextBox>().Single().Text = text;
			((Button)f.AcceptButton).PerformClick();
		}

		[Fact]
		public void ToleranceDialogsWriteWhatTheUserEntersBackToTheEditor()
		{
			Session s = StartWithSoils();
			EditorClass editor = s.App.Editor;
			s.Run("click EditToolbar.SnapDistanceCommand");
			Enter(Shown<SnapDistanceDialog>(), "12.5");
			s.Run("click EditToolbar.StickyMoveTolCommand");
			Enter(Shown<StickyMoveTolDialog>(), "7");
			s.Run("click EditToolbar.StreamTolCommand");
			Enter(Shown<StreamTolDialog>(), "3");
			Assert.Equal(12.5, editor.SnapTolerance);
			Assert.Equal(7, editor.StickyMoveTolerance);
			Assert.Equal(3.0, editor.StreamTolerance);
			// A value that is no number gives a message and leaves the tolerance as it was.
			s.Run("click EditToolbar.SnapDistanceCommand");
			Form snap = Shown<SnapDistanceDialog>();
			Enter(snap, "far");
			Assert.Single(DialogWatcher.Messages);
			Assert.Equal(12.5, editor.SnapTolerance);
			// The dialog stays open after the bad value, so it is hidden here to leave no visible
			// SnapDistanceDialog behind.
			snap.Hide();
		}

		[Fact]
		public void SelectableLayersDialogSetsWhichLayersCanBeSelected()
		{
			Session s = StartWithSoils();
			s.Run("click EditToolbar.SelectableLayersCommand");
			Form f = Shown<SelectableLayersDialog>();
			// The map holds only the soils layer, so unchecking item 0 and accepting clears that
			// layer's Selectable flag.
			All(f).OfType<CheckedListBox>().Single().SetItemChecked(0, false);
			((Button)f.AcceptButton).PerformClick();
			Assert.False(((IFeatureLayer)s.FindLayer("soils")).Selectable);
		}

		[Fact]
		public void StretchStreamingAndMergeCommandsActOnTheEditor()
		{
			Session s = StartWithSoils();
			ESRI.ArcGIS.SystemUI.ICommand stretch = s.App.GetCommand("EditToolbar.StretchGeometryToggleCommand", 0);
			s.Run("click EditToolbar.StretchGeometryToggleCommand");
			Assert.True(s.App.Editor.StretchGeometry && stretch.Checked);

			ESRI.ArcGIS.SystemUI.ICommand streaming = s.App.GetCommand("EditToolbar.StreamingToggle", 0);
			// The bitmap is read before the click so the test can see the button image change with
			// the streaming state.
			int off = streaming.Bitmap;
			s.Run("click EditToolbar.StreamingToggle");
			Assert.True(((ISketchTool)s.App.GetCommand(MxApplication.SketchToolId, 0)).IsStreaming);
			Assert.NotEqual(off, streaming.Bitmap);

			// Drops earlier entries so the next Log holds only what the merge wrapper ran.
			Log();
			s.Run("click EditToolbar.MergeWrapper");
			Assert.Contains("ran esriEditor.MergeCommand", Log());
		}

		[Fact]
		public void EditModeShortcutsSetTheTaskAndToolAndNeedATopology()
		{
			Session s = StartWithSoils();
			// Reshape needs no topology: it sets its task and makes the sketch tool current.
			s.Run("click EditToolbar.ReshapeFeatureCommand");
			Assert.Equal("LanrotraUI_ReshapeFeatureTask", s.App.Editor.CurrentTask.UniqueName);
			Assert.Equal(MxApplication.SketchToolId, ((CommandItem)s.App.CurrentTool).ItemId);

			s.Run("click EditToolbar.ModifyEdgeCommand");
			// Without a topology, the command shows only this message and leaves the editor
			// editing.
			Assert.Equal(new[] { "You do not have an active topology." }, DialogWatcher.Messages);
			Assert.Equal(esriEditState.esriStateEditing, s.App.Editor.EditState);
			s.Run("topology on");
			s.Run("click EditToolbar.ModifyEdgeCommand");
			Assert.Equal("NordatoUI_ModifyEdgeTask", s.App.Editor.CurrentTask.UniqueName);
			Assert.Equal("esriEditorExt.TopologyEditTool", ((CommandItem)s.App.CurrentTool).ItemId);
			s.Run("click EditToolbar.AutoCompleteCommand");
			Assert.Equal("TitusUI_AutoCompletePolygonTask", s.App.Editor.CurrentTask.UniqueName);
			Assert.Equal(MxApplication.SketchToolId, ((CommandItem)s.App.CurrentTool).ItemId);
		}

		[Fact]
		public void ReshapeEdgeWaitsForATopologyEdgeSelection()
		{
			Session s = StartWithSoils();
			s.Run("topology on");
			// With a topology but nothing selected, no task is set yet; selecting feature 2 then
			// sets the reshape-edge task and the sketch tool.
			s.Run("click EditToolbar.ReshapeEdgeCommand");
			Assert.Null(s.App.Editor.CurrentTask);
			s.Run("select soils 2");
			Assert.Equal("NordatoUI_ReshapeEdgeTask", s.App.Editor.CurrentTask.UniqueName);
			Assert.Equal(MxApplication.SketchToolId, ((CommandItem)s.App.CurrentTool).ItemId);
		}

		[Fact]
		public void CutPolygonCutsTheSelectionThenExplodesMultipartsAndAttributes()
		{
			Session s = StartWithSoils();
			s.Run("edit start");
			s.Run("click EditToolbar.CutPolygonCommand");
			s.Run("select soils 1");
			Assert.Equal("GarciaUI_CutPolygonFeaturesTask", s.App.Editor.CurrentTask.UniqueName);
			Log();
			// The line crosses the square three times, so the cut leaves a two-part piece, which explode splits.
			s.Run("sketch 480120 4979990 480120 4980110 480140 4980110 480140 4979990 480160 4979990 480160 4980110");
			List<string> log = Log();
			Assert.Contains("ran esriEditor.ExplodeCommand", log);
			Assert.Contains("ran esriEditor.AttributionCommand", log);
			Assert.Equal(6, ((IFeatureLayer)s.FindLayer("soils")).FeatureClass.FeatureCount(null));
			// The listener fires once: a second sketch cuts but does not attribute again.
			s.Run("sketch 480170 4979990 480170 4980110");
			Assert.DoesNotContain("ran esriEditor.AttributionCommand", Log());
			// A sketch that misses a selected multipart piece leaves it whole.
			IFeatureClass soils = ((IFeatureLayer)s.FindLayer("soils")).FeatureClass;
			// Scans ids 0 to count-1 for a feature with more than one exterior ring after the
			// cuts; First throws if there is none.
			int count = soils.FeatureCount(null), multipart = Enumerable.Range(0, count).First(i => ((ESRI.ArcGIS.Geometry.IPolygon4)Feature(s, i).Shape).ExteriorRingCount > 1);
			s.Run("select none");
			s.Run("select soils " + multipart);
			s.Run("sketch 481000 4981000 481100 4981100");
			Assert.Equal(count, soils.FeatureCount(null));
		}

		[Fact]
		public void CreateIslandCutsAHoleAndFollowsThePreferences()
		{
			Session s = StartWithSoils();
			DEPrefs prefs = ((DigitalEditingExtension)s.App.FindExtensionByName("FENNERIO Digital Edting Toolkit")).GetPreferencesObject();
			// AttributeAfterCut is turned off before the command runs, so the finished island
			// takes the clear-selection path checked below.
			prefs.AttributeAfterCut = false;
			s.Run("edit start");
			s.Run("click EditToolbar.CreateIslandPolygonCommand");
			// The command puts its own snap agent at index 0; after the finished sketch the count
			// is back to 0.
			Assert.Equal("Edit sketch vertices", s.App.Editor.get_SnapAgent(0).Name);
			s.Run("select soils 0");
			Log();
			// The ring from 480020,4980020 to 480040,4980040 lies inside square 0, so it becomes a
			// hole: one exterior ring remains, with area 10000 - 400 = 9600 m².
			s.Run("sketch 480020 4980020 480020 4980040 480040 4980040 480040 4980020 480020 4980020");
			List<string> log = Log();
			Assert.Equal(1, ((ESRI.ArcGIS.Geometry.IPolygon4)Feature(s, 0).Shape).ExteriorRingCount);
			Assert.Equal(100 * 100 - 20 * 20, ((ESRI.ArcGIS.Geometry.IArea)Feature(s, 0).Shape).Area, 6);
			// Not continuing: the sketch snap agent goes again, and without attribution the selection is cleared.
			Assert.Equal(0, s.App.Editor.SnapAgentCount);
			Assert.Contains("ran esriArcMapUI.ClearSelectionCommand", log);
			Assert.DoesNotContain("ran esriEditor.AttributionCommand", log);
			Assert.Equal(0, s.App.Doc.Map.SelectionCount);
		}

		[Fact]
		public void LineEditingAddsTheStretchToggleToTheTopologyEditMenuOnce()
		{
			Session s = StartWithSoils();
			s.Run("click EditToolbar.LineEditingCommand");
			s.Run("click EditToolbar.LineEditingCommand");
			// After two clicks the menu holds exactly one item, the stretch toggle, so the second
			// click added nothing.
			var menu = (ESRI.ArcGIS.Framework.ICommandBar)s.App.Document.CommandBars.Find(new ESRI.ArcGIS.esriSystem.UIDClass { Value = "esriEditorExt.TopologyEditToolMenu" });
			Assert.Equal(1, menu.Count);
			Assert.NotNull(menu.Find("EditToolbar.StretchGeometryToggleCommand"));
		}

		[Fact]
		public void SlopeToolGivesTheFlatAndTheSurfaceLengthOfTheLineOverTheSelectedRaster()
		{
			Host.NewHome();
			// The DEM is written next to the soils shapefile as three by three 100 m cells from
			// 480000,4980000, with values rising 10 per cell eastwards along each row.
			string dem = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(Host.Soils()), "dem.asc");
			System.IO.File.WriteAllText(dem, "ncols 3\nnrows 3\nxllcorner 480000\nyllcorner 4980000\ncellsize 100\nNODATA_value -9999\n30 40 50\n20 30 40\n10 20 30\n");
			// Host.Soils has already written soils.shp into that folder, and Start gets both files
			// by path.
			Session s = Host.Start(System.IO.Path.Combine(System.IO.Path.GetDirectoryName(dem), "soils.shp"), dem);
			s.Run("tool EditToolbar.SlopeTool");
			s.Run("toc soils");
			// A click while the feature layer is chosen in the table of contents gives the
			// raster-layer message instead of a measurement.
			s.Run("down 480050 4980050");
			Assert.Contains(DialogWatcher.Messages, m => m.Contains("Raster Layer (DEM) selected"));
			s.Run("toc dem.asc");
			s.Run("track 480050 4980050 480250 4980050");
			s.Run("down 480050 4980050");
			// The trace lies in the bottom row of cells, 10 at x 480050 and 30 at x 480250, giving
			// 200 m flat and a 20 m rise, so the surface length is sqrt(200² + 20²), about 200.998
			// m.
			Assert.Equal("200 2d - 3d " + Math.Sqrt(200 * 200 + 20 * 20), DialogWatcher.Messages.Last());
		}
	}
}
