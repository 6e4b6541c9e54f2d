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
			DialogWatcher.AcceptForms = true;
			HostLog.Take();
			return new Session(files);
		}

		/// <summary>
		/// Polygons with MUSYM and MUKEY in UTM zone 15N: four squares in a block (100 m, 100 m, 100 m, 30 m) and one
		/// 50 m square far off.
		/// </summary>
		public static string Soils() => Squares("soils", 26915, 480000, 4980000, 1, "0 0 100 Ab 1", "100 0 100 Ab 2", "0 100 100 Cd 3", "100 100 30 Ef 4", "1000 1000 50 Gh 5");

		/// <summary>
		/// A polygon shapefile of squares "X Y SIZE MUSYM MUKEY" (offsets and size times unit) from the origin.
		/// </summary>
		public static string Squares(string name, int srCode, double x0, double y0, double unit, params string[] rows)
		{
			string folder = Path.Combine(Path.GetTempPath(), "sritb-data-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(folder);
			var env = new ESRI.ArcGIS.Geometry.SpatialReferenceEnvironmentClass();
			ESRI.ArcGIS.Geometry.ISpatialReference sr = srCode > 10000 ? (ESRI.ArcGIS.Geometry.ISpatialReference)env.CreateProjectedCoordinateSystem(srCode) : env.CreateGeographicCoordinateSystem(srCode);
			var ws = (ESRI.ArcGIS.Geodatabase.MemoryWorkspace)new ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactoryClass().OpenFromFile(folder, 0);
			var fc = ws.CreateFeatureClass(name, ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon, sr, "MUSYM", "MUKEY");
			foreach (string row in rows)
			{
				string[] v = row.Split(' ');
				double x = x0 + double.Parse(v[0]) * unit, y = y0 + double.Parse(v[1]) * unit, d = double.Parse(v[2]) * unit;
				var f = fc.CreateFeature();
				f.Shape = Shape(string.Format(System.Globalization.CultureInfo.InvariantCulture, "POLYGON(({0} {1},{0} {3},{2} {3},{2} {1},{0} {1}))", x, y, x + d, y + d), sr);
				f.set_Value(fc.FindField("MUSYM"), v[3]);
				f.set_Value(fc.FindField("MUKEY"), v[4]);
				f.Store();
			}
			return Path.Combine(folder, name + ".shp");
		}

		public static ESRI.ArcGIS.Geometry.IGeometry Shape(string wkt, ESRI.ArcGIS.Geometry.ISpatialReference sr) =>
			ESRI.ArcGIS.Geometry.GeometryBridge.FromNts(new NetTopologySuite.IO.WKTReader().Read(wkt), sr);

		public static CommandItem Bar(Session s, string caption) => s.App.Toolbars.Single(b => b.BarCaption == caption);

		public static string[] Visible(Session s) => s.App.Toolbars.Where(b => b.Visible).Select(b => b.BarCaption).ToArray();
	}
}
