/*
 * Checks that autopopulation turns a GPS fix, a clicked point or selected points into site, site
 * observation, pedon and site-area-overlap rows, and into a point in the pedon layer. Each test
 * gets fresh data from Host.NewData and starts the host with overlay layers. It then sets, through
 * Host.IDs, the site and pedon IDs and the update flags the next run will use. Finally it runs a
 * command and reads the database back with SQL. Update runs, with and without overwrite or with
 * coordinates only, are checked against rows changed by hand in between.
 */
using System;
using System.Collections;
using System.Linq;
using ArcMapStandIn;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using Xunit;

namespace PedonAutoPopulation.Tests
{
	public class AutoPopTests
	{
		const string Overlaps = "SELECT areaiidref FROM siteaoverlap ORDER BY areaiidref";

		/// <summary>
		/// Reads the first column of each row as an int; by default, the area ids of all overlap
		/// rows in order.
		/// </summary>
		static int[] Areas(string sql = Overlaps) => Host.Query(sql).Select(r => Convert.ToInt32(r[0])).ToArray();

		[Fact]
		public void AGpsFixInNewModeAddsThePointAndTheSitePedonAndOverlapRows()
		{
			Host.NewData();
			Session s = Host.Start(Host.Overlays());
			FeatureLayerClass dp = Host.DpLayer(s, 4326);
			s.Run("gps 35.51234 -106.4321 1650");
			// The IDs are set before the click that uses them.
			Host.IDs("S-1", "P-1");
			s.Run("click PedonAutoPopulation.AutoPopCommand");

			IFeature point = dp.FeatureClass.GetFeature(1);
			Assert.Equal("P-1", point.get_Value(point.Fields.FindField("user_pedon_id")));
			Assert.Equal("S-1", point.get_Value(point.Fields.FindField("user_site_id")));
			Assert.Equal(-106.4321, ((IPoint)point.Shape).X, 9);
			object[] site = Host.Query("SELECT usiteid, sdbiidref, horizdatnm, latstddecimaldegrees, longstddecimaldegrees, latdegrees, latminutes, latseconds, latdir, " +
				"longdegrees, longminutes, longseconds, longdir, utmzone, utmeasting, utmnorthing, siteiid FROM site").Single();
			// 35.51234 N gives 35 degrees and 0.51234 × 60 = 30.7404, so 30 minutes.
			Assert.Equal(new object[] { "S-1", 20L, 25L, 35.51234, -106.4321, 35L, 30L }, site.Take(7));
			// 0.7404 × 60 = 44.424 seconds.
			Host.Near(44.424, site[7], 1e-6);
			// Longitude is stored as a positive 106 degrees with its own direction column; 0.4321
			// × 60 = 25.926 gives 25 minutes.
			Assert.Equal(new object[] { 1L, 106L, 25L }, site.Skip(8).Take(3));
			// 0.926 × 60 = 55.56 seconds.
			Host.Near(55.56, site[11], 1e-6);
			// Zone 13 is floor((-106.4321 + 180) / 6) + 1.
			Assert.Equal(new object[] { 2L, 13L }, site.Skip(12).Take(2));
			// WGS84 UTM zone 13N of 35.51234 N, 106.4321 W (Krueger series): E 370133.843, N 3930804.907.
			Host.Near(370133.843, site[14], 0.01);
			Host.Near(3930804.907, site[15], 0.01);
			object[] obs = Host.Query("SELECT siteiidref, obsdatekind, siteobsiid FROM siteobs").Single();
			// The observation points at the site through its siteiid, the last column read above.
			Assert.Equal(new object[] { site[16], 1L }, obs.Take(2));
			Assert.Equal(new object[] { "P-1", obs[2], 20L }, Host.Query("SELECT upedonid, siteobsiidref, pedbiidref FROM pedon").Single());
			// Survey area, MLRA, county (NM + the county part of STFIPS), state and quad: each by its area type.
			Assert.Equal(new[] { 1, 2, 3, 4, 5 }, Areas());
			Assert.Equal(5, Areas("SELECT siteiidref FROM siteaoverlap WHERE siteiidref = " + site[16]).Length);
			Assert.Contains("Access: open form f_site_tablet", Host.Out.ToString());
			Assert.Equal(new[] { "1650\n0" }, DialogWatcher.Messages);
		}

		[Fact]
		public void UpdateModesChangeOnlyWhatTheyShould()
		{
			Host.NewData();
			Session s = Host.Start(Host.Overlays());
			s.Run("gps 35.5 -106.5 1650");
			Host.IDs("S-1", "P-1");
			s.Run("click PedonAutoPopulation.AutoPopCommand");

			// Fill what is empty: the blank columns and the missing overlap come from the new fix, the rest stays.
			Host.Exec("UPDATE site SET utmnorthing = NULL, usiteid = 'KEEP'; DELETE FROM siteaoverlap WHERE areaiidref = 5; UPDATE siteobs SET obsdate = '1/2/2000'");
			s.Run("gps 35.6 -106.6 1650");
			Host.IDs("S-2", "P-1", update: true);
			s.Run("click PedonAutoPopulation.AutoPopCommand");
			object[] site = Host.Query("SELECT usiteid, latstddecimaldegrees, utmnorthing FROM site").Single();
			// An update without overwrite keeps KEEP and the first latitude, 35.5, but fills the
			// cleared northing from the new fix at 35.6 N.
			Assert.Equal(new object[] { "KEEP", 35.5 }, site.Take(2));
			Host.Near(3940762.293, site[2], 0.01);
			// The overlap row for area 5 that was deleted is added back.
			Assert.Equal(new[] { 1, 2, 3, 4, 5 }, Areas());

			// Overwrite the coordinates only.
			Host.IDs("S-2", "P-1", update: true, overwrite: true, coordsOnly: true);
			s.Run("click PedonAutoPopulation.AutoPopCommand");
			// With coordinates only, the latitude and longitude come from the new fix while the
			// site ID and the hand-set date stay; the concatenation reads the date as text.
			Assert.Equal(new object[] { "KEEP", 35.6, -106.6, "1/2/2000" }, Host.Query("SELECT usiteid, latstddecimaldegrees, longstddecimaldegrees, obsdate || '' FROM site, siteobs").Single());

			// Overwrite all: the site ID too and the observation date; no overlap is doubled.
			Host.IDs("S-2", "P-1", update: true, overwrite: true);
			s.Run("click PedonAutoPopulation.AutoPopCommand");
			Assert.Equal("S-2", Host.One("SELECT usiteid FROM site"));
			Assert.NotEqual("1/2/2000", Host.One("SELECT obsdate || '' FROM siteobs"));
			// Overwriting everything still gives one overlap row per area and a single pedon.
			Assert.Equal(new[] { 1, 2, 3, 4, 5 }, Areas());
			Assert.Equal(1L, Host.One("SELECT COUNT(*) FROM pedon"));
		}

		[Fact]
		public void PedonIdsAreCheckedAndAFailedRunDoesNotStopTheNext()
		{
			Host.NewData();
			Session s = Host.Start(Host.Overlays());
			s.Run("gps 35.5 -106.5 1650");
			Host.IDs("S-1", "P-1");
			s.Run("click PedonAutoPopulation.AutoPopCommand");
			// P-1 exists already, so this new run aborts.
			Host.IDs("S-2", "P-1");
			s.Run("click PedonAutoPopulation.AutoPopCommand");
			// P-9 does not exist, so this update aborts.
			Host.IDs("S-2", "P-9", update: true);
			s.Run("click PedonAutoPopulation.AutoPopCommand");
			// A pedon whose observation and site are missing: its update fails, the next new pedon is still made.
			Host.Exec("INSERT INTO pedon VALUES (50, 'ORPHAN', 99, 20)");
			Host.IDs("", "ORPHAN", update: true, overwrite: true, coordsOnly: true);
			s.Run("click PedonAutoPopulation.AutoPopCommand");
			Host.IDs("S-3", "P-3");
			s.Run("click PedonAutoPopulation.AutoPopCommand");
			// Two points updated at once, the second pedon missing: its rows are not written over the first's.
			AutoPopulator pop = new AutoPopulator();
			pop.SetAppRef(s.App);
			IMultipoint two = new MultipointClass { SpatialReference = Host.Sr(4326) };
			object missing = Type.Missing;
			foreach (double lat in new[] { 35.5, 35.6 })
				((IPointCollection)two).AddPoint(new PointClass { X = -106.5, Y = lat }, ref missing, ref missing);
			// Both points go through one call with the flags true, true, false; the missing P-X
			// makes it return false.
			Assert.False(pop.AutoPop(two, new ArrayList { "S-1", "S-X" }, new ArrayList { "P-1", "P-X" }, (IMxDocument)s.App.Document, true, true, false));

			Assert.Contains("The user pedon id you specified already exists. Aborting.", DialogWatcher.Messages);
			Assert.Contains("The user pedon id you specified could not be found. Aborting.", DialogWatcher.Messages);
			Assert.Equal(2, DialogWatcher.Messages.Count(m => m.StartsWith("The specified pedon was not found in the database.")));
			Assert.DoesNotContain("Failed to update the site row.", DialogWatcher.Messages);
			// S-1 keeps its ID and S-X is never written. S-2 has no site because both runs that
			// used it aborted.
			Assert.Equal(new object[] { "S-1", "S-3" }, Host.Query("SELECT usiteid FROM site ORDER BY siteiid").Select(r => r[0]));
			Assert.Equal(new object[] { "ORPHAN", "P-1", "P-3" }, Host.Query("SELECT upedonid FROM pedon ORDER BY upedonid").Select(r => r[0]));
		}

		[Fact]
		public void EachSelectedPointMakesASiteAndPedonWithTheIdsOfItsFields()
		{
			Host.NewData();
			Session s = Host.Start(Host.Overlays());
			// Points are stored in WGS84 UTM zone 13N (EPSG 32613) metres.
			FeatureLayerClass dp = Host.DpLayer(s, 32613);
			// The first two points are the UTM positions of 35.5 N 106.5 W and of the fix in the
			// first test.
			foreach (object[] p in new[] { new object[] { 363955.246, 3929527.724, "P-A", "S-A" }, new object[] { 370133.843, 3930804.907, "P-B", "S-B" }, new object[] { 380000.0, 3940000.0, "P-C", "S-C" } })
			{
				IFeature f = dp.FeatureClass.CreateFeature();
				IPoint pt = new PointClass();
				pt.PutCoords((double)p[0], (double)p[1]);
				pt.SpatialReference = Host.Sr(32613);
				f.Shape = pt;
				f.set_Value(f.Fields.FindField("user_pedon_id"), p[2]);
				f.set_Value(f.Fields.FindField("user_site_id"), p[3]);
				f.Store();
			}
			// Only ids 1 and 2 are selected, so P-C gets no rows.
			s.Run("select pedons_dp 1 2");
			// The dialog asks which field gives the site ID; the handler picks user_site_id and
			// confirms.
			Host.WhenShown("SelectAttributeFieldDialog", f =>
			{
				Host.Ctl<System.Windows.Forms.ComboBox>(f, "comboBox1").SelectedItem = "user_site_id";
				Host.Ctl<System.Windows.Forms.Button>(f, "button1").PerformClick();
			});
			s.Run("click PedonAutoPopulation.AutoPopSelected");

			var rows = Host.Query("SELECT s.usiteid, p.upedonid, s.latstddecimaldegrees, s.longstddecimaldegrees FROM site s " +
				"JOIN siteobs o ON o.siteiidref = s.siteiid JOIN pedon p ON p.siteobsiidref = o.siteobsiid ORDER BY s.usiteid");
			Assert.Equal(new object[] { "S-A", "P-A", "S-B", "P-B" }, rows.SelectMany(r => r.Take(2)));
			Host.Near(35.5, rows[0][2], 1e-7);
			Host.Near(-106.5, rows[0][3], 1e-7);
			Host.Near(35.51234, rows[1][2], 1e-7);
			Host.Near(-106.4321, rows[1][3], 1e-7);
			// Five overlap rows for each of the two sites.
			Assert.Equal(10, Areas().Length);
		}

		[Fact]
		public void TheToolAutopopulatesTheClickedPoint()
		{
			Host.NewData();
			Session s = Host.Start(Host.Overlays());
			s.Run("zoom -107 35 -106 36");
			s.Run("tool PedonAutoPopulation.AutoPopTool");
			Host.IDs("S-T", "P-T");
			// The click at -106.25, 35.75 in map units becomes the site's longitude and latitude.
			s.Run("down -106.25 35.75");

			Assert.Equal(new object[] { "S-T", 35.75, -106.25 }, Host.Query("SELECT usiteid, latstddecimaldegrees, longstddecimaldegrees FROM site").Single());
			Assert.Equal("P-T", Host.One("SELECT upedonid FROM pedon"));
			Assert.Equal(new[] { 1, 2, 3, 4, 5 }, Areas());
		}

		[Fact]
		public void TheOtherOverlayLayerKindsGiveTheSameCodes()
		{
			Host.NewData();
			// A county layer (state abbreviation and county FIPS), a quad layer whose QUADID has a leading blank, an MLRA region layer.
			Session s = Host.Start(Host.Overlay("soilmu_a_nm600", "areasymbol=NM600", "musym=Ab"), Host.Overlay("county_nm", "STATE_ABBR=NM", "COUNTY_FIP=1"),
				Host.Overlay("quads24k", "QUADID= q35106a1"), Host.Overlay("mlra_cra", "MLRA_REG_S=70"));
			s.Run("gps 35.5 -106.5 1650");
			Host.IDs("S-1", "P-1");
			s.Run("click PedonAutoPopulation.AutoPopCommand");
			// The same five area ids result as with the default overlays.
			Assert.Equal(new[] { 1, 2, 3, 4, 5 }, Areas());
		}
	}
}
