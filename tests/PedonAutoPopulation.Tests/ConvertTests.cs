/*
 * Runs the two datum-conversion commands against a fixed set of sites and checks the coordinates
 * each writes, the report of incomplete sites and the final dialog message; two more tests check
 * the toolbar items and a failing install. Run prepares a fresh database, arms the report's save
 * dialog and clicks a command, so both conversion tests see the same input and the same two
 * incomplete sites. Row compares latitude and longitude at columns 1 and 2, so both conversion
 * queries keep the site ID in column 0.
 */
using System;
using System.Collections;
using System.IO;
using System.Linq;
using System.Threading;
using ArcMapStandIn;
using Xunit;

namespace PedonAutoPopulation.Tests
{
	public class ConvertTests
	{
		// One site a case: NAD83, NAD27, no datum observed in 1975 and in 1990 (two observations on site 1), UTM only,
		// nothing, an unknown datum, WGS84; with their hemispheres, NAD83 north and east, WGS84 south and west.
		const string Sites =
			"INSERT INTO site (siteiid, horizdatnm, latdegrees, latminutes, latseconds, longdegrees, longminutes, longseconds) VALUES " +
			"(1, 2, 35, 30, 0, 106, 30, 0), (2, 1, 35, 30, 0, 106, 30, 0), (3, NULL, 35, 30, 0, 106, 30, 0), (4, NULL, 35, 30, 0, 106, 30, 0), " +
			"(7, 7, 35, 30, 0, 106, 30, 0), (8, 25, 35, 30, 0, 106, 30, 0);" +
			"INSERT INTO site (siteiid, utmzone, utmnorthing, utmeasting) VALUES (5, 13, 3929527.724, 363955.246);" +
			"INSERT INTO site (siteiid) VALUES (6);" +
			"INSERT INTO siteobs VALUES (1, 1, '5/1/2001', 1), (2, 1, '5/2/2001', 1), (3, 3, '6/1/1975', 1), (4, 4, '6/1/1990', 1);" +
			"INSERT INTO SiteNad83 VALUES (99, 1, 1, 0);";

		// NAD27 35.5 N 106.5 W by the CONUS three-parameter shift (-8, 160, 176) m, computed apart: the stand-in's
		// nearest parameter shift for NADCON.
		const double Nad27Lat = 35.500057205, Nad27Long = -106.500585404;

		/// <summary>
		/// The save-dialog timer is armed after Start, because Start disposes earlier timers; the
		/// click then shows the dialog and the timer answers it.
		/// </summary>
		static string Run(string progId, out string notepad)
		{
			Host.NewData();
			Host.Exec(Sites);
			// Adds site 9 and site 10 with the hemisphere columns set, giving one positive and one
			// negative result.
			Host.Exec("INSERT INTO site (siteiid, horizdatnm, latdegrees, latminutes, latseconds, latdir, longdegrees, longminutes, longseconds, longdir) VALUES " +
				"(?, ?, ?, ?, ?, ?, ?, ?, ?, ?), (?, ?, ?, ?, ?, ?, ?, ?, ?, ?)", 9, 2, 13, 30, 0, 1, 144, 45, 0, 1, 10, 25, 14, 30, 0, 2, 170, 30, 0, 2);
			notepad = Host.Notepad();
			Session s = Host.Start();
			string report = Path.Combine(Host.Dir, "report.txt");
			Host.SaveAs(report);
			s.Run("click " + progId);
			for (int i = 0; i < 100 && !File.Exists(notepad); i++)
				Thread.Sleep(100);
			string text = File.ReadAllText(report);
			Assert.Contains("Site ID            : 6\n", text);
			Assert.Contains("Site ID            : 7\n", text);
			// Sites 6 and 7 lack coordinates or a usable datum, so they go to the report and not
			// to the results.
			Assert.Contains("Records unsuccessful due to incomplete information: 2", text);
			// Trim drops the newline that echo adds, leaving the path notepad was asked to open.
			Assert.Equal(report, File.ReadAllText(notepad).Trim());
			return DialogWatcher.Messages.Last();
		}

		static void Row(object[] row, double lat, double lon, double tolerance)
		{
			Host.Near(lat, row[1], tolerance);
			Host.Near(lon, row[2], tolerance);
		}

		[Fact]
		public void ConvertToNad83FillsSiteNad83AndReportsTheIncompleteSites()
		{
			string notepad;
			Assert.StartsWith("Nad83 process complete.", Run("PedonAutoPopulation.Convert2Nad83", out notepad));
			var rows = Host.Query("SELECT siteiid, Latitude, Longitude, description FROM SiteNad83 ORDER BY siteiid");
			// Sites 6 and 7 have no row; the seeded row 99 is replaced, since only eight rows come
			// back.
			Assert.Equal(new object[] { 1L, 2L, 3L, 4L, 5L, 8L, 9L, 10L }, rows.Select(r => r[0]));
			Assert.Equal(new object[] { 0L, 1L, 4L, 4L, 2L, 1L, 0L, 1L }, rows.Select(r => r[3]));
			Row(rows[0], 35.5, -106.5, 1e-12);
			// Site 3 was observed in 1975 and gets the NAD27 shift; site 4, observed in 1990, is
			// kept unshifted at 1e-12.
			Row(rows[1], Nad27Lat, Nad27Long, 1e-6);
			Row(rows[2], Nad27Lat, Nad27Long, 1e-6);
			Row(rows[3], 35.5, -106.5, 1e-12);
			// Site 5 comes back from UTM zone 13 to the same point within 1e-7.
			Row(rows[4], 35.5, -106.5, 1e-7);
			Row(rows[5], 35.5, -106.5, 1e-6);
			Row(rows[6], 13.5, 144.75, 1e-12);
			Row(rows[7], -14.5, -170.5, 1e-6);
		}

		[Fact]
		public void ConvertToWgs84FillsTheSitesAndLeavesSiteNad83()
		{
			string notepad;
			Assert.StartsWith("WGS84 process complete.", Run("PedonAutoPopulation.Convert2WGS84", out notepad));
			var rows = Host.Query("SELECT siteiid, latstddecimaldegrees, longstddecimaldegrees FROM site ORDER BY siteiid");
			// Indexes are siteiid minus one: sites 1, 4, 5 and 8 all land on 35.5, -106.5.
			foreach (int i in new[] { 0, 3, 4, 7 })
				Row(rows[i], 35.5, -106.5, 1e-6);
			Row(rows[1], Nad27Lat, Nad27Long, 1e-6);
			Row(rows[2], Nad27Lat, Nad27Long, 1e-6);
			Row(rows[8], 13.5, 144.75, 1e-6);
			Row(rows[9], -14.5, -170.5, 1e-12);
			// Sites 6 and 7 keep both columns null, four DBNulls in all.
			Assert.Equal(Enumerable.Repeat(DBNull.Value, 4), rows[5].Skip(1).Concat(rows[6].Skip(1)));
			// The WGS84 command leaves SiteNad83 with only the seeded row.
			Assert.Equal(99L, Host.One("SELECT siteiid FROM SiteNad83"));
		}

		[Fact]
		public void TheToolbarsFiveItemsExistAndRun()
		{
			Host.NewData();
			Session s = Host.Start();
			CommandItem bar = s.App.Toolbars.Single(b => b.BarCaption == "Pedon AutoPopulation");
			string[] ids = { "AutoPopCommand", "AutoPopSelected", "AutoPopTool", "Convert2Nad83", "Convert2WGS84" };
			Assert.Equal(ids.Select(i => "PedonAutoPopulation." + i), bar.Items.Select(i => i.ItemId));
			// Start clears the GPS fix, so AutoPopCommand can only show the connection message.
			Assert.Equal(3, s.App.Toolbars.Single(b => b.BarCaption == "SRITB - GPS Toolbar").Items.Count(i => i.ItemId.StartsWith("PedonAutoPopulation.") && i.Command != null));
			// Without a GPS fix, or without selected points, the commands say so.
			s.Run("click PedonAutoPopulation.AutoPopCommand");
			s.Run("click PedonAutoPopulation.AutoPopSelected");
			Assert.Equal(new[] { "There was a problem connecting to your GPS. Please use the GPS toolbar to verify your connection settings.",
				"Select one or more points to autopopulate." }, DialogWatcher.Messages);
		}

		[Fact]
		public void TheInstallerShowsWhyRegistrationFailsAndFailsTheInstall()
		{
			Host.NewData();
			Host.Start();
			// Install is expected to throw and also to show exactly one dialog message.
			Assert.ThrowsAny<Exception>(() => new Installer().Install(new Hashtable()));
			Assert.Single(DialogWatcher.Messages);
		}
	}
}
