using System;
using System.Linq;
using ArcMapStandIn;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using Xunit;

namespace PedonAutoPopulation.Tests
{
	public class AutoPopTests
	{
		const string Overlaps = "SELECT areaiidref FROM siteaoverlap ORDER BY areaiidref";

		static int[] Areas(string sql = Overlaps) => Host.Query(sql).Select(r => Convert.ToInt32(r[0])).ToArray();

		[Fact]
		public void AGpsFixInNewModeAddsThePointAndTheSitePedonAndOverlapRows()
		{
			Host.NewData();
			Session s = Host.Start(Host.Overlays());
			FeatureLayerClass dp = Host.DpLayer(s, 4326);
			s.Run("gps 35.51234 -106.4321 1650");
			Host.IDs("S-1", "P-1");
			s.Run("click PedonAutoPopulation.AutoPopCommand");

			IFeature point = dp.FeatureClass.GetFeature(1);
			Assert.Equal("P-1", point.get_Value(point.Fields.FindField("user_pedon_id")));
			Assert.Equal("S-1", point.get_Value(point.Fields.FindField("user_site_id")));
			Assert.Equal(-106.4321, ((IPoint)point.Shape).X, 9);
			object[] site = Host.Query("SELECT usiteid, sdbiidref, horizdatnm, latstddecimaldegrees, longstddecimaldegrees, latdegrees, latminutes, latseconds, latdir, " +
				"longdegrees, longminutes, longseconds, longdir, utmzone, utmeasting, utmnorthing, siteiid FROM site").Single();
			Assert.Equal(new object[] { "S-1", 20L, 25L, 35.51234, -106.4321, 35L, 30L }, site.Take(7));
			Host.Near(44.424, site[7], 1e-6);
			Assert.Equal(new object[] { 1L, 106L, 25L }, site.Skip(8).Take(3));
			Host.Near(55.56, site[11], 1e-6);
			Assert.Equal(new object[] { 2L, 13L }, site.Skip(12).Take(2));
			// WGS84 UTM zone 13N of 35.51234 N, 106.4321 W (Krueger series): E 370133.843, N 3930804.907.
			Host.Near(370133.843, site[14], 0.01);
			Host.Near(3930804.907, site[15], 0.01);
			object[] obs = Host.Query("SELECT siteiidref, obsdatekind, siteobsiid FROM siteobs").Single();
			Assert.Equal(new object[] { site[16], 1L }, obs.Take(2));
			Assert.Equal(new object[] { "P-1", obs[2], 20L }, Host.Query("SELECT upedonid, siteobsiidref, pedbiidref FROM pedon").Single());
			// Survey area, MLRA, county (NM + the county part of STFIPS), state and quad: each by its area type.
			Assert.Equal(new[] { 1, 2, 3, 4, 5 }, Areas());
			Assert.Equal(5, Areas("SELECT siteiidref FROM siteaoverlap WHERE siteiidref = " + site[16]).Length);
			Assert.Contains("Access: open form f_site_tablet", Host.Out.ToString());
			Assert.Equal(new[] { "1650\n0" }, DialogWatcher.Messages);
		}
	}
}
