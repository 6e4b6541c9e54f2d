using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ArcMapStandIn;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace EditToolbar.Tests
{
	/// <summary>
	/// Starts the application as the host does, with its own preferences folder.
	/// </summary>
	static class Host
	{
		public static string PrefsFile(string home) => Path.Combine(home, "FENNERIO", "DigitalEditing", "preferences.xml");

		public static string NewHome()
		{
			string home = Path.Combine(Path.GetTempPath(), "sritb-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(home);
			Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", home);
			return home;
		}

		public static Session Start(params string[] files)
		{
			DialogWatcher.Messages.Clear();
			DialogWatcher.Answer = DialogResult.None;
			DialogWatcher.FillForm = null;
			HostLog.Take();
			return new Session(files);
		}

		/// <summary>
		/// A polygon shapefile of four squares (100 m, 100 m, 100 m, 30 m) with MUSYM and MUKEY, in UTM zone 15N.
		/// </summary>
		public static string Soils()
		{
			string folder = Path.Combine(Path.GetTempPath(), "sritb-data-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(folder);
			var sr = new ESRI.ArcGIS.Geometry.SpatialReferenceEnvironmentClass().CreateProjectedCoordinateSystem(26915);
			var ws = (ESRI.ArcGIS.Geodatabase.MemoryWorkspace)new ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(folder, 0);
			var fc = ws.CreateFeatureClass("soils", ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon, sr, "MUSYM", "MUKEY");
			string[] rows = { "0 0 100 Ab 1", "100 0 100 Ab 2", "0 100 100 Cd 3", "100 100 30 Ef 4" };
			foreach (string row in rows)
			{
				string[] v = row.Split(' ');
				double x = 480000 + double.Parse(v[0]), y = 4980000 + double.Parse(v[1]), d = double.Parse(v[2]);
				var f = fc.CreateFeature();
				f.Shape = Shape(string.Format(System.Globalization.CultureInfo.InvariantCulture, "POLYGON(({0} {1},{0} {3},{2} {3},{2} {1},{0} {1}))", x, y, x + d, y + d), sr);
				f.set_Value(fc.FindField("MUSYM"), v[3]);
				f.set_Value(fc.FindField("MUKEY"), v[4]);
				f.Store();
			}
			return Path.Combine(folder, "soils.shp");
		}

		public static ESRI.ArcGIS.Geometry.IGeometry Shape(string wkt, ESRI.ArcGIS.Geometry.ISpatialReference sr) =>
			ESRI.ArcGIS.Geometry.GeometryBridge.FromNts(new NetTopologySuite.IO.WKTReader().Read(wkt), sr);

		public static CommandItem Bar(Session s, string caption) => s.App.Toolbars.Single(b => b.BarCaption == caption);

		public static string[] Visible(Session s) => s.App.Toolbars.Where(b => b.Visible).Select(b => b.BarCaption).ToArray();
	}
}
