/*
 * Test helpers that build a throwaway folder and SQLite database, add polygon overlays, start a
 * host session pointed at that database and answer its dialogs from timers. NewData must run
 * before Start or Exec, since it sets Dir and Db, which the session preferences, overlays and
 * queries all use. Start resets the shared static state (timers, dialog messages and answer, GPS
 * fix, console capture), so one test's state doesn't reach the next; disabling parallel tests
 * keeps these statics from being shared at once.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using ArcMapStandIn;
using EditToolbar;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.DataSourcesFile;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using Mono.Data.Sqlite;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PedonAutoPopulation.Tests
{
	/// <summary>
	/// Starts the host as it starts, on overlay shapefiles made here, with a Pedon PC database made from
	/// PedonPC.sql; drives the part's dialogs with a timer, as a user would.
	/// </summary>
	static class Host
	{
		public static string Dir, Db;
		public static StringWriter Out;
		/// <summary>
		/// Timers armed by WhenShown; Start disposes them all.
		/// </summary>
		static readonly List<Timer> timers = new List<Timer>();

		/// <summary>
		/// Codes above 30000 become projected systems and the rest geographic, so 4326 gives a
		/// geographic WGS84.
		/// </summary>
		public static ISpatialReference Sr(int code) => code > 30000
			? (ISpatialReference)new SpatialReferenceEnvironmentClass().CreateProjectedCoordinateSystem(code)
			: new SpatialReferenceEnvironmentClass().CreateGeographicCoordinateSystem(code);

		/// <summary>A new folder and database, with the area rows the overlays name.</summary>
		public static void NewData()
		{
			// A GUID folder per call keeps runs apart; the .accdb name is opened by SQLite.
			Dir = Path.Combine(Path.GetTempPath(), "pedon-" + Guid.NewGuid().ToString("N"));
			Directory.CreateDirectory(Dir);
			Db = Path.Combine(Dir, "pedon_pc.accdb");
			// The area rows carry the symbols that Overlays puts on its features.
			Exec(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "PedonPC.sql")) +
				"INSERT INTO area VALUES (1, 'NM600', 1), (2, '70', 5), (3, 'NM001', 4), (4, 'NM', 3), (5, '35106-A1', 29), (6, 'NM001', 1);");
		}

		/// <summary>A polygon layer over longitude -107..-106, latitude 35..36 (WGS84), one feature with "FIELD=value"s.</summary>
		public static string Overlay(string name, params string[] values)
		{
			IFeatureWorkspace ws = (IFeatureWorkspace)new ShapefileWorkspaceFactoryClass().OpenFromFile(Dir, 0);
			// Each "FIELD=value" contributes its name before '=' as a field.
			IFeatureClass fc = ((MemoryWorkspace)ws).CreateFeatureClass(name, esriGeometryType.esriGeometryPolygon, Sr(4326), values.Select(v => v.Split('=')[0]).ToArray());
			IFeature f = fc.CreateFeature();
			f.Shape = GeometryBridge.FromNts(new NetTopologySuite.Geometries.GeometryFactory().ToGeometry(new NetTopologySuite.Geometries.Envelope(-107, -106, 35, 36)), Sr(4326));
			foreach (string v in values)
				f.set_Value(fc.FindField(v.Split('=')[0]), v.Split('=')[1]);
			f.Store();
			return Path.Combine(Dir, name + ".shp");
		}

		/// <summary>
		/// All four layers cover the same one-degree square, so a point inside it hits each.
		/// </summary>
		public static string[] Overlays() => new[] {
			Overlay("soilmu_a_nm600", "areasymbol=NM600", "musym=Ab"), Overlay("cnty", "ST=NM", "STFIPS=35001"),
			Overlay("24kgrid", "MRC=35106-A1"), Overlay("mlra", "MLRARSYM=70") };

		public static Session Start(params string[] files)
		{
			foreach (Timer t in timers)
				t.Dispose();
			timers.Clear();
			// Points the host's config lookup at the test folder.
			Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Dir);
			DialogWatcher.Messages.Clear();
			DialogWatcher.Answer = DialogResult.None;
			GpsFeed.HasFix = false;
			Console.SetOut(Out = new StringWriter());
			Session s = new Session(files);
			((DigitalEditingExtension)s.App.FindExtensionByName("FENNERIO Digital Edting Toolkit")).GetPreferencesObject().PedonPCPath = Db;
			return s;
		}

		/// <summary>An empty point layer "pedons_dp" in memory, with the user pedon and site ID fields.</summary>
		public static FeatureLayerClass DpLayer(Session s, int sr)
		{
			IFeatureClass fc = new MemoryWorkspace().CreateFeatureClass("pedons_dp", esriGeometryType.esriGeometryPoint, Sr(sr), "user_pedon_id", "user_site_id");
			FeatureLayerClass layer = new FeatureLayerClass { FeatureClass = fc, Name = "pedons_dp" };
			s.App.Doc.Map.AddLayer(layer);
			return layer;
		}

		/// <summary>Runs act on the form of that type once it shows; a form left open after 20 s is closed.</summary>
		public static void WhenShown(string typeName, Action<Form> act)
		{
			// A Windows Forms timer ticks on the UI thread, so the act can touch the form
			// directly.
			Timer t = new Timer { Interval = 100 };
			DateTime end = DateTime.Now.AddSeconds(20);
			timers.Add(t);
			t.Tick += (o, e) =>
			{
				Form f = Application.OpenForms.Cast<Form>().FirstOrDefault(x => x.GetType().Name == typeName && x.Visible);
				if (f == null && DateTime.Now < end)
					return;
				// Stopping here makes the act run at most once, either on the form or not at all
				// after the 20 s limit.
				t.Stop();
				if (f != null)
					act(f);
				// Closes any modal form still open except message boxes, so a dialog left up can't
				// block the test.
				foreach (Form left in Application.OpenForms.Cast<Form>().Where(x => x.Modal && !x.GetType().Name.EndsWith("MessageBoxForm")).ToList())
					left.Close();
			};
			t.Start();
		}

		/// <summary>
		/// Searches nested controls; with no match, indexing [0] throws.
		/// </summary>
		public static T Ctl<T>(Form f, string name) where T : Control => (T)f.Controls.Find(name, true)[0];

		/// <summary>Answers the user site ID dialog.</summary>
		public static void IDs(string site, string pedon, bool update = false, bool overwrite = false, bool coordsOnly = false)
		{
			WhenShown("UserSiteIDInput", f =>
			{
				Ctl<TextBox>(f, "txtSiteID").Text = site;
				Ctl<ComboBox>(f, "cboPedonID").Text = pedon;
				Ctl<RadioButton>(f, "rbUpdate").Checked = update;
				Ctl<CheckBox>(f, "chkOverwrite").Checked = overwrite;
				Ctl<CheckBox>(f, "chkCoordsOnly").Checked = coordsOnly;
				Ctl<Button>(f, "btnOK").PerformClick();
			});
		}

		/// <summary>Saves the conversion report under the path given.</summary>
		public static void SaveAs(string path)
		{
			WhenShown("DialogForm", f =>
			{
				List<Control> all = new List<Control>();
				Action<Control> walk = null;
				// The recursive walk reaches controls nested in panels, which are found by text,
				// not by name.
				walk = c => { foreach (Control k in c.Controls) { all.Add(k); walk(k); } };
				walk(f);
				// Replaces the default file name shown in the combo box with the full path.
				all.OfType<ComboBox>().First(c => c.Text == "IncompleteSiteIDs").Text = path;
				all.OfType<Button>().First(b => b.Text == "Save").PerformClick();
			});
		}

		/// <summary>Puts a NOTEPAD.EXE on the PATH that notes the file it is asked to open; returns where it notes it.</summary>
		public static string Notepad()
		{
			string log = Path.Combine(Dir, "notepad.txt"), exe = Path.Combine(Dir, "NOTEPAD.EXE");
			// The script writes its first argument to the log, which the caller polls.
			File.WriteAllText(exe, "#!/bin/sh\necho \"$1\" > " + log + "\n");
			System.Diagnostics.Process.Start("chmod", "+x " + exe).WaitForExit();
			// Putting Dir first on PATH makes this script the NOTEPAD.EXE that is found.
			Environment.SetEnvironmentVariable("PATH", Dir + ":" + Environment.GetEnvironmentVariable("PATH"));
			return log;
		}

		/// <summary>
		/// Runs the statement through Query and drops any rows it returns.
		/// </summary>
		public static void Exec(string sql, params object[] values) => Query(sql, values);

		public static List<object[]> Query(string sql, params object[] values)
		{
			List<object[]> rows = new List<object[]>();
			// Opens a new connection per call, so the database file is not held open between
			// calls.
			using (SqliteConnection c = new SqliteConnection("Data Source=" + Db))
			{
				c.Open();
				using (SqliteCommand cmd = new SqliteCommand(sql, c))
				{
					// Values bind in order to the '?' placeholders.
					cmd.Parameters.AddRange(values.Select(v => new SqliteParameter { Value = v }).ToArray());
					using (SqliteDataReader r = cmd.ExecuteReader())
						while (r.Read())
						{
							object[] row = new object[r.FieldCount];
							r.GetValues(row);
							rows.Add(row);
						}
				}
			}
			return rows;
		}

		/// <summary>
		/// Throws unless the query returns exactly one row.
		/// </summary>
		public static object One(string sql) => Query(sql).Single()[0];

		/// <summary>
		/// Both bounds are inclusive; the value is converted from whatever numeric type the reader
		/// returned.
		/// </summary>
		public static void Near(double expected, object actual, double tolerance) => Assert.InRange(Convert.ToDouble(actual), expected - tolerance, expected + tolerance);
	}
}
