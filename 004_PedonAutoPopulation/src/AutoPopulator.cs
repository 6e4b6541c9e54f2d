/*
 * Turns points drawn in ArcMap into Pedon PC records. AutoPop opens the Pedon PC Access database
 * on the shared OLE DB connection and picks map unit, county, quad and MLRA layers from the focus
 * map by name and fields. For each vertex of the incoming geometry it intersects those layers,
 * projects the point to WGS84 degrees and UTM, and then either inserts new site, siteobs, pedon
 * and siteaoverlap rows or updates the ones found by user pedon ID. Row data travels as Hashtables
 * keyed by column name and is written by SQLworker. SetAppRef must be called before AutoPop, and a
 * completed run opens the database in Access.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Data.OleDb;
using System.Data;
using System.Windows.Forms;

// ArcMap
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Catalog;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.GISClient;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.esriSystem;

using EditToolbar;
using Microsoft.Office.Interop.Access;

namespace PedonAutoPopulation
{
    /// <summary>
    /// Keeps one OleDbConnection for the life of the object and reuses it across AutoPop runs,
    /// which is why each run checks its state before changing the connection string.
    /// </summary>
    public class AutoPopulator
    {
        /// <summary>
        /// Created in the constructor with no connection string. AutoPop sets the string and opens
        /// the connection, and every query helper below assumes it is already open.
        /// </summary>
        private OleDbConnection conn;
        /// <summary>
        /// Set through SetAppRef. AutoPop dereferences it to find the editing extension, so it must
        /// be set before the first run.
        /// </summary>
        IApplication m_app;
        DEPrefs preferences;

        public void SetAppRef(IApplication ArcMapRef)
        {
            m_app = ArcMapRef;
        }

        /// <summary>
        /// Only creates the connection object; nothing is opened until AutoPop supplies the
        /// database path.
        /// </summary>
        public AutoPopulator()
        {
            // initialize pedon connection object
            conn = new OleDbConnection();
        }

        public void ConnectToIMSForFun()
        {
            // Connects to a fixed IMS server address, binds a feature service description to a new
            // map layer and shows the service's name. Any exception is shown with its stack trace
            // rather than thrown.
            try
            {
                IIMSConnection imsConn = new IMSConnectionClass();
                imsConn.URL = "http://gisweb.example/";
                imsConn.Connect();
                IIMSMapLayer imsLay = new IMSMapLayerClass();
                IIMSServiceDescription imsdesc = new IMSFeatureServiceClass();
                imsdesc.URL = "http://gisweb.example/";
                imsLay.ConnectToService(imsdesc);


                MessageBox.Show(imsdesc.Name);


            }
            catch (Exception exc)
            {
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace);
            }
        }

        /* Method to transform the input point from whatever projection ArcMap is in, 
         * to the geographic lat longs and UTMs that would be required for entry into
         * a database.
         */
        private bool ReprojectPoint(IPoint temppoint, ref Hashtable param)
        {
            // Starts true and is cleared only in the catch, so false means some projection or Add
            // call threw.
            bool succeeded = true;

            try
            {
                int utmzone;
                double tmp;

                ISpatialReferenceFactory2 f = new SpatialReferenceEnvironmentClass();
                ISpatialReference wgs84 = f.CreateGeographicCoordinateSystem((int)esriSRGeoCSType.esriSRGeoCS_WGS1984);
                // Project changes the point in place, so from here on X is WGS84 longitude and Y
                // latitude. After the UTM step below they become easting and northing, so callers
                // must finish any use of the map coordinates before calling this method.
                temppoint.Project(wgs84);

                // set horizontal datum to wgs84
                param.Add("horizdatnm", 25);

                //set decimal degree lat and longs to the ones ArcMap defines
                param.Add("latstddecimaldegrees", temppoint.Y);
                // Hashtable.Add throws ArgumentException on a key already present, so param must
                // arrive without these keys; AutoPop clears the site table before each point. A
                // throw part way through leaves the keys added so far in param.
                param.Add("longstddecimaldegrees", temppoint.X);

                // break out latitude components.
                param.Add("latdegrees", (int)Math.Abs(temppoint.Y - temppoint.Y % 1));
                // Latitude 35.5125 gives Y % 1 = 0.5125, so degrees is 35; tmp is 30.75, so
                // minutes is 30 and seconds 0.75 × 60 = 45. The C# remainder keeps the sign of the
                // dividend, and the Math.Abs calls make every part positive for south or west
                // values.
                tmp = Math.Abs(temppoint.Y % 1 * 60);
                param.Add("latminutes", (int)(tmp - (tmp % 1)));
                param.Add("latseconds", tmp % 1 * 60);
                // The hemisphere is stored apart from the unsigned parts: north gives 1, and south
                // or exactly zero gives 2.
                if (temppoint.Y > 0)
                    param.Add("latdir", 1);
                else
                    param.Add("latdir", 2);

                // break out longitude components
                param.Add("longdegrees", (int)Math.Abs(temppoint.X - temppoint.X % 1));
                // Longitude -106.75 gives X % 1 = -0.75, so degrees is |-106.75 + 0.75| = 106, tmp
                // is 45, minutes 45 and seconds 0.
                tmp = Math.Abs(temppoint.X % 1 * 60);
                param.Add("longminutes", (int)(tmp - (tmp % 1)));
                param.Add("longseconds", tmp % 1 * 60);

                // East gives 1; west, or exactly zero, gives 2.
                if (temppoint.X > 0)
                    param.Add("longdir", 1);
                else
                    param.Add("longdir", 2);

                // find the UTM zone, project into it, and grab northing and easting
                utmzone = (int)Math.Ceiling((temppoint.X + 180) / 6);
                // The zone is ceil((longitude + 180) / 6): -106.75 gives 73.25 / 6 ≈ 12.2, so zone
                // 13. A longitude on a boundary such as -108 gives exactly 12 and stays in the
                // western zone.
                param.Add("utmzone", utmzone);
                // 32600 plus the zone is the factory code of the WGS84 northern-hemisphere UTM
                // system for that zone, 32613 for zone 13.
                ISpatialReference utm = f.CreateProjectedCoordinateSystem(32600 + utmzone);
                temppoint.Project(utm);
                // Read after the second projection, so these are meters in that zone, not degrees.
                param.Add("utmnorthing", temppoint.Y);
                param.Add("utmeasting", temppoint.X);

            }
            catch (Exception exc)
            {
                succeeded = false;
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace);
            }
            return succeeded;
        }

        // method for point intersection with passed map layers
        private bool IntersectLayers(IPoint temppoint, IFeatureLayer MUSLayer, IFeatureLayer CntyLayer, IFeatureLayer QuadLayer, IFeatureLayer MLRALayer, ref string areasymbol, ref string countycode, ref string statecode, ref string quadcode, ref string MLRAcode, ref string MUsym)
        {
            // Every layer argument may be null, and a null layer leaves its codes untouched. The
            // ref strings are only ever assigned, never cleared, so the fallback branches below,
            // which test for an empty string, rely on the caller passing them in empty.
            bool succeeded = true;
            string state = "";
            string countyfip = "";
            string county = "";
            string quadid = "";
            string quaddesc1 = "";
            string quaddesc2 = "";
            try
            {

                // One filter serves all the searches: features whose SHAPE field intersects the
                // point, in whatever coordinates the point has at call time.
                ISpatialFilter filt = new SpatialFilterClass();
                filt.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects;
                filt.GeometryField = "SHAPE";
                filt.Geometry = temppoint;

                // there are probably faster ways to do all of this, but for a few points it seems to work fine.
                IFeatureCursor f;
                IFeature feat;
                if (MUSLayer != null)
                {
                    // Only the first feature the cursor returns is read, so where polygons overlap
                    // the code comes from whichever feature the search yields first.
                    f = MUSLayer.FeatureClass.Search(filt, false);
                    if (f != null)
                    {
                        feat = f.NextFeature();
                        if (feat != null)
                        {
                            areasymbol = (feat.get_Value(feat.Fields.FindField("areasymbol"))).ToString();
                            MUsym = (feat.get_Value(feat.Fields.FindField("musym"))).ToString();
                        }
                    }
                }
                if (MLRALayer != null)
                {
                    f = MLRALayer.FeatureClass.Search(filt, false);
                    if (f != null)
                    {
                        feat = f.NextFeature();
                        if(feat != null)
                        {
                            // A mlra_cra name is tried first with MLRA_REG_S. Such a name also
                            // contains mlra, so the MLRARSYM branch runs after it whenever the
                            // first value came back empty.
                            if (MLRALayer.Name.ToLower().IndexOf("mlra_cra") != -1)
                            {
                                MLRAcode = (feat.get_Value(feat.Fields.FindField("MLRA_REG_S"))).ToString();
                            }
                            if (MLRAcode == "" && MLRALayer.Name.ToLower().IndexOf("mlra") != -1)
                            {
                                MLRAcode = (feat.get_Value(feat.Fields.FindField("MLRARSYM"))).ToString();
                            }
                        }
                    }
                }
                if (CntyLayer != null)
                {
                    f = CntyLayer.FeatureClass.Search(filt, false);
                    if (f != null)
                    {
                        feat = f.NextFeature();
                        if (feat != null)
                        {
                            // Layer names choose the attribute schema the same way AutoPop chose
                            // the layer: cnty layers carry ST and STFIPS, county layers STATE_ABBR
                            // and COUNTY_FIP.
                            if(CntyLayer.Name.ToLower().IndexOf("cnty") != -1)
                            {
                                statecode = (feat.get_Value(feat.Fields.FindField("ST"))).ToString();
                            }
                            if(statecode == "" && CntyLayer.Name.ToLower().IndexOf("county") != -1)
                            {
                                statecode = (feat.get_Value(feat.Fields.FindField("STATE_ABBR"))).ToString();
                            }
                        }
                    }
                }
                if (CntyLayer != null)
                {
                    // The county layer is searched a second time. statecode must already hold the
                    // value from the block above, because the cnty branch builds the county code
                    // from it.
                    f = CntyLayer.FeatureClass.Search(filt, false);
                    if (f != null)
                    {
                        feat = f.NextFeature();
                        if (feat != null)
                        {
                            if (CntyLayer.Name.ToLower().IndexOf("cnty") != -1)
                            {
                                // STFIPS holds the state and county FIPS ("35001"); the county code is
                                // the state abbreviation and the county's three digits ("NM001").
                                countyfip = (feat.get_Value(feat.Fields.FindField("STFIPS"))).ToString().PadLeft(3, '0');
                                // A value shorter than three characters is padded first, so
                                // Substring never starts below zero: "7" becomes "007" and the
                                // last three digits are taken.
                                countycode = statecode + countyfip.Substring(countyfip.Length - 3);
                            }
                            if (CntyLayer.Name.ToLower().IndexOf("county") != -1 && countycode == "")
                            {
                                state = (feat.get_Value(feat.Fields.FindField("STATE_ABBR"))).ToString();
                                countyfip = (feat.get_Value(feat.Fields.FindField("COUNTY_FIP"))).ToString();
                                // The same padding done by hand: COUNTY_FIP "1" with STATE_ABBR
                                // "NM" gives "NM001".
                                while (countyfip.Length < 3) { countyfip = "0" + countyfip; }
                                county = state + countyfip;
                                countycode = county;
                            }
                        }
                    }
                }

                if (QuadLayer != null)
                {
                    f = QuadLayer.FeatureClass.Search(filt, false);
                    if (f != null)
                    {
                        feat = f.NextFeature();
                        if (feat != null)
                        {
                            // A 24kgrid layer supplies the code directly from MRC, and a quads24k
                            // layer builds it from QUADID.
                            if(QuadLayer.Name.ToLower().IndexOf("24kgrid") != -1)
                            {
                                quadcode = (feat.get_Value(feat.Fields.FindField("MRC"))).ToString();
                            }
                            if(quadcode == "" && QuadLayer.Name.ToLower().IndexOf("quads24k") != -1)
                            {
                                quadid = (feat.get_Value(feat.Fields.FindField("QUADID"))).ToString();
                                // Blanks around the QUADID would shift the substrings below.
                                quadid = quadid.Trim();
                                // Index 0 of the trimmed QUADID is dropped: "abcdefgh" gives
                                // "BCDEF-GH". A trimmed value shorter than eight characters makes
                                // Substring throw into the catch, and the codes found before it
                                // are kept.
                                quaddesc1 = quadid.Substring(1, 5);
                                quaddesc2 = quadid.Substring(6, 2);
                                quadcode = quaddesc1.ToUpper() + "-" + quaddesc2.ToUpper();
                            }
                        }
                    }
                }



            }
            catch (Exception exc)
            {
                // AutoPop discards this method's result, so a failure here only shows a message;
                // the run goes on with whatever codes were set before the throw.
                succeeded = false;
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace);
            }
            return succeeded;
        }

        // method for Fetching the next available SiteID, PedonID, and SiteObsIID from Pedon_PC
        private bool GetNextIDs(ref int SiteID, ref int PedonID, ref int SiteObsID)
        {
            // Each ID is MAX + 1 of its table, or 1 when the table is empty and MAX yields DBNull;
            // a largest peiid of 41 gives 42. The casts expect Int32 columns, and a failed cast or
            // query lands in the catch. Because the values come from the current rows, calling
            // this again after a point's rows are inserted yields the next free numbers.
            bool succeeded = true;
            object maxId = null;
            try 
	        {
                OleDbCommand comm = new OleDbCommand("SELECT MAX(peiid) FROM pedon", conn);

                // geth the next availiable pedon id
                maxId = comm.ExecuteScalar();
                PedonID = (maxId == DBNull.Value) ? 1 : (int)maxId + 1;

                // get the next available siteobs id
                comm.CommandText = "SELECT MAX(siteobsiid) FROM siteobs";
                maxId = comm.ExecuteScalar();
                SiteObsID = (maxId == DBNull.Value) ? 1 : (int)maxId + 1;

                // get the next available site id
                comm.CommandText = "SELECT MAX(siteiid) FROM site";
                maxId = comm.ExecuteScalar();
                SiteID = (maxId == DBNull.Value) ? 1 : (int)maxId + 1;
	        }
	        catch (Exception exc)
	        {
                succeeded = false;
                MessageBox.Show(exc.Message + "\n" + exc.StackTrace);
	        }
            return succeeded;
        }

        /// <summary>
        /// Walks pedon to siteobs to site: the user pedon ID gives peiid, its siteobsiidref gives
        /// the observation, and that row's siteiidref gives the site. When a row is missing,
        /// ExecuteScalar returns null and the int cast throws, so any broken link ends in the
        /// catch. IDs assigned before the throw keep their new values.
        /// </summary>
        private bool GetIDsForGivenPedonID(string upedonid, ref int SiteID, ref int PedonID, ref int SiteObsID)
        {
            bool succeeded = true;
            try
            {
                OleDbCommand comm = new OleDbCommand("SELECT peiid FROM pedon WHERE upedonid = ?", conn);
                // OLE DB binds ? placeholders by position, so the parameter name is only a label;
                // null is sent as an empty string. If several pedons share the user ID, the first
                // value returned is used.
                comm.Parameters.AddWithValue("upedonid", upedonid ?? "");

                // geth the matching pedon id
                PedonID = (int)comm.ExecuteScalar();
                // Cleared so that the two later queries, which have no placeholder, run without
                // the leftover parameter.
                comm.Parameters.Clear();

                comm.CommandText = "SELECT siteobsiidref FROM pedon WHERE peiid = " + PedonID.ToString();
                SiteObsID = (int)comm.ExecuteScalar();

                comm.CommandText = "SELECT siteiidref FROM siteobs WHERE siteobsiid = " + SiteObsID.ToString();
                SiteID = (int)comm.ExecuteScalar();

            }
            catch (Exception exc)
            {
                succeeded = false;
                MessageBox.Show("The specified pedon was not found in the database.\n" + exc.Message + "\n" + exc.StackTrace );
            }
            return succeeded;
        }

        // method for getting overlap parameters if found
        private ArrayList GetOverlapParams(string areasymbol, string countycode, string statecode, string quadcode, string MLRAcode)
        {
            // Builds one siteaoverlap row for each code that matches an area record, in the order
            // map unit, MLRA, county, state, quad; empty codes and codes with no matching area are
            // left out. Nothing is written here, and there is no try, so a failing query throws to
            // the caller.
            SQLworker sql = new SQLworker(conn);
            ArrayList aoverlaprows = new ArrayList();

            Hashtable musrow = new Hashtable();
            Hashtable cntyrow = new Hashtable();
            Hashtable staterow = new Hashtable();
            Hashtable mlrarow = new Hashtable();
            Hashtable quadrow = new Hashtable();

            object maxId = null;
            // Get the next available sareaoviid from Pedon_PC    
            OleDbCommand comm = new OleDbCommand("SELECT MAX(sareaoviid) FROM siteaoverlap", conn);
            // MAX is read once and then counted up for each kept row: with a largest sareaoviid of
            // 10 and only the map unit and county found, those rows get 11 and 12.
            maxId = comm.ExecuteScalar();
            int aoverlapid = (maxId == DBNull.Value) ? 1 : (int)maxId + 1; // access sucks and screws these up sometimes

            if (areasymbol != "")
            {
                // Seeds the key whose value is read back after a match; that value is then moved
                // to areaiidref, the column name the siteaoverlap table uses.
                musrow.Add("areaiid", null);
                // The code goes into a quoted SQL literal with its single quotes doubled. Each
                // block pairs its code with its own areatypeiidref value, so a symbol only matches
                // area rows of that type.
                if (sql.QuerySingleRow(ref musrow, "area", "WHERE areasymbol = '" + areasymbol.Replace("'", "''") + "' AND areatypeiidref = 1"))
                {
                    musrow.Add("areaiidref", musrow["areaiid"]);
                    musrow.Remove("areaiid");
                    musrow.Add("sareaoviid", aoverlapid);
                    ++aoverlapid;
                    aoverlaprows.Add(musrow);
                }
            }
            if (MLRAcode != "")
            {
                mlrarow.Add("areaiid", null);
                if (sql.QuerySingleRow(ref mlrarow, "area", "WHERE areasymbol = '" + MLRAcode.Replace("'", "''") + "' AND areatypeiidref = 5"))
                {
                    mlrarow.Add("areaiidref", mlrarow["areaiid"]);
                    mlrarow.Remove("areaiid");
                    mlrarow.Add("sareaoviid", aoverlapid);
                    ++aoverlapid;
                    aoverlaprows.Add(mlrarow);
                }
            }
            if (countycode != "")
            {
                cntyrow.Add("areaiid", null);
                if (sql.QuerySingleRow(ref cntyrow, "area", "WHERE areasymbol = '" + countycode.Replace("'", "''") + "' AND areatypeiidref = 4"))
                {
                    cntyrow.Add("areaiidref", cntyrow["areaiid"]);
                    cntyrow.Remove("areaiid");
                    cntyrow.Add("sareaoviid", aoverlapid);
                    ++aoverlapid;
                    aoverlaprows.Add(cntyrow);
                }
            }
            if (statecode != "")
            {
                staterow.Add("areaiid", null);
                if (sql.QuerySingleRow(ref staterow, "area", "WHERE areasymbol = '" + statecode.Replace("'", "''") + "' AND areatypeiidref = 3"))
                {
                    staterow.Add("areaiidref", staterow["areaiid"]);
                    staterow.Remove("areaiid");
                    staterow.Add("sareaoviid", aoverlapid);
                    ++aoverlapid;
                    aoverlaprows.Add(staterow);
                }
            }
            if (quadcode != "")
            {
                quadrow.Add("areaiid", null);
                if (sql.QuerySingleRow(ref quadrow, "area", "WHERE areasymbol = '" + quadcode.Replace("'", "''") + "' AND areatypeiidref = 29"))
                {
                    quadrow.Add("areaiidref", quadrow["areaiid"]);
                    quadrow.Remove("areaiid");
                    quadrow.Add("sareaoviid", aoverlapid);
                    ++aoverlapid;
                    aoverlaprows.Add(quadrow);
                }
            }
            
            return aoverlaprows;

        }

        // big method that can do everything
        public bool AutoPop(IGeometry incoming, ArrayList usiteids, ArrayList upedonids, IMxDocument mxDoc, bool updatemode, bool overwrite, bool coordsonly)
        {
            // With updatemode false, every point gets new records. With it true, records are found
            // by upedonids[i]: overwrite plus coordsonly rewrites only the site coordinates,
            // overwrite alone rewrites site, siteobs and pedon and updates or adds overlaps, and
            // no overwrite goes through UpdateReadOnly and adds only missing overlaps. usiteids
            // and upedonids are read at the point's index, so they need an entry for each point
            // the chosen branch reads.
            bool succeeded = true;

            // Grab reference to active record editor preferences object so we can know where the pedon_pc exists on the system
            DigitalEditingExtension dee = (DigitalEditingExtension)m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit");
            // The extension is looked up by that exact name. The cast and GetPreferencesObject run
            // outside any try, so a null result makes this line throw to the caller.
            DEPrefs prefs = dee.GetPreferencesObject();
            // A run that returned early left the connection open.
            if (conn.State != ConnectionState.Closed)
                conn.Close();
            // Points the ACE OLE DB provider at the Pedon PC path from preferences. The string can
            // only be set while the connection is closed, which the check above ensures.
            conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data source= " + prefs.PedonPCPath;
            try
            {
                conn.Open();
            }
            catch (Exception exc)
            {
                MessageBox.Show("Failed to connect to the Pedon PC database. Please use the SRITB Preferences Dialog to set the location of your Pedon PC.\n" + exc.Message);
                succeeded = false;
            }

            if (succeeded)
            {
                // One set of ID variables serves every point. Each iteration overwrites them
                // through GetNextIDs or GetIDsForGivenPedonID before use, and sdbiid and pedbiid
                // stay the same for every row.
                int SiteID = 0; int PedonID = 0; int SiteObsID = 0; int sdbiid = 20; int pedbiid = 20;

                SQLworker sql = new SQLworker(conn);

                // The cast needs a geometry that implements IPointCollection; each of its vertices
                // is handled as its own site and pedon.
                IPointCollection pts = (IPointCollection)incoming;
                IPoint temppoint;
                Hashtable site = new Hashtable();
                Hashtable siteobs = new Hashtable();
                Hashtable ped = new Hashtable();
                ESRI.ArcGIS.esriSystem.UID uid = new ESRI.ArcGIS.esriSystem.UIDClass();
                uid.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"; // enumeration for all feature layers
                // grab the featurelayers and store internally
                IFeatureLayer MUSLayer = null;
                IFeatureLayer CntyLayer = null;
                IFeatureLayer QuadLayer = null;
                IFeatureLayer MLRALayer = null;
                // Passing true also returns feature layers nested inside group layers.
                IEnumLayer maplayersenum = mxDoc.FocusMap.get_Layers(uid, true); // get a list of feature layers
                IFeatureLayer layer = (IFeatureLayer)maplayersenum.Next();
                // The enumerator advances only in the final else. After a match, the same layer is
                // tested again; its slot is now filled, so it falls through to the else unless it
                // also fits another empty slot. For each slot, the first layer in map order with
                // the right name part and fields wins, and a slot with no such layer stays null.
                while (layer != null)
                {
                    if (MUSLayer == null && layer.Name.ToLower().IndexOf("soilmu_a") != -1 && layer.FeatureClass.FindField("areasymbol") != -1)
                    {
                        MUSLayer = layer;
                    }
                    else if (CntyLayer == null && layer.Name.ToLower().IndexOf("cnty") != -1 && layer.FeatureClass.FindField("ST") != -1 && layer.FeatureClass.FindField("STFIPS") != -1)
                    {
                        CntyLayer = layer; // TIGER data layer
                    }
                    else if (CntyLayer == null && layer.Name.ToLower().IndexOf("county") != -1 && layer.FeatureClass.FindField("STATE_ABBR") != -1 && layer.FeatureClass.FindField("COUNTY_FIP") != -1)
                    {
                        CntyLayer = layer; // Tiger data layer
                    }
                    else if (QuadLayer == null && layer.Name.ToLower().IndexOf("24kgrid") != -1 && layer.FeatureClass.FindField("MRC") != -1)
                    {
                        QuadLayer = layer;
                    }
                    else if (QuadLayer == null && layer.Name.ToLower().IndexOf("quads24k") != -1 && layer.FeatureClass.FindField("QUADID") != -1)
                    {
                        QuadLayer = layer;
                    }
                    else if (MLRALayer == null && layer.Name.ToLower().IndexOf("mlra_cra") != -1 && layer.FeatureClass.FindField("MLRA_REG_S") != -1)
                    {
                        MLRALayer = layer;
                    }
                    else if (MLRALayer == null && layer.Name.ToLower().IndexOf("mlra") != -1 && layer.FeatureClass.FindField("MLRARSYM") != -1)
                    {
                        MLRALayer = layer;
                    }
                    else
                    {
                        layer = (IFeatureLayer)maplayersenum.Next();
                    }
                }
                string areasymbol = "";
                string countycode = "";
                string statecode = "";
                string quadcode = "";
                string MLRAcode = "";
                string MUsym = "";

                #region 1Ped1SiteOrMany
                for (int i = 0; i < pts.PointCount; i++)
                {
                    // clear all the names of the params we are looking for
                    areasymbol = "";
                    // Reset for each point so no code from one point carries into the next.
                    countycode = "";
                    statecode = "";
                    quadcode = "";
                    MLRAcode = "";
                    MUsym = "";

                    // The row tables are reused, and they must be empty because ReprojectPoint and
                    // the default blocks use Add, which throws on a key already present.
                    site.Clear();
                    siteobs.Clear();
                    ped.Clear();


                    temppoint = pts.get_Point(i);

                    // Intersection runs before ReprojectPoint because that method moves temppoint
                    // into WGS84 and then UTM in place. It is skipped only when overwrite and
                    // coordsonly are both set; in insert mode that combination leaves every code
                    // empty, so no overlap rows are made.
                    if (!overwrite || !coordsonly)
                        IntersectLayers(temppoint, MUSLayer, CntyLayer, QuadLayer, MLRALayer, ref areasymbol, ref countycode, ref statecode, ref quadcode, ref MLRAcode, ref MUsym);

                    // A failed projection stops the run, so no site row is written with
                    // missing or partial coordinates.
                    if (!ReprojectPoint(temppoint, ref site))
                        return false;

                    if (!updatemode)
                    {
                        if (!GetNextIDs(ref SiteID, ref PedonID, ref SiteObsID))
                            return false;

                        // Computed before this point's inserts, so its sareaoviid values start
                        // after the overlap rows written for earlier points.
                        ArrayList overlaps = GetOverlapParams(areasymbol, countycode, statecode, quadcode, MLRAcode);

                        // populate the defaults that were not set by the incoming coordinate pair
                        site.Add("siteiid", SiteID);
                        site.Add("sdbiidref", sdbiid);
                        site.Add("usiteid", usiteids[i]);

                        siteobs.Add("siteiidref", SiteID);
                        siteobs.Add("siteobsiid", SiteObsID);
                        // obsdate is sent as a string in the current culture's date format.
                        siteobs.Add("obsdate", DateTime.Now.ToString());
                        siteobs.Add("obsdatekind", 1);

                        ped.Add("upedonid", upedonids[i]);
                        ped.Add("siteobsiidref", SiteObsID);
                        ped.Add("pedbiidref", pedbiid);
                        ped.Add("peiid", PedonID);

                        // Rows go in parent before child: site, then siteobs, then pedon. A later
                        // failure returns early and leaves the earlier rows in place, with the
                        // connection open until the next run.
                        if (!sql.Insert(ref site, "site"))
                        {
                            MessageBox.Show("Failed to insert the site row.");
                            return false;
                        }
                        if (!sql.Insert(ref siteobs, "siteobs"))
                        {
                            MessageBox.Show("Failed to insert the siteobs row.");
                            return false;
                        }
                        if (!sql.Insert(ref ped, "pedon"))
                        {
                            MessageBox.Show("Failed to insert the ped row.");
                            return false;
                        }
                        foreach (Hashtable r in overlaps)
                        {
                            r.Add("siteiidref", SiteID);
                            // A foreach variable can't be passed by ref, so the row goes through a
                            // second reference to the same Hashtable.
                            Hashtable row = r;
                            if (!sql.Insert(ref row, "siteaoverlap"))
                            {
                                MessageBox.Show("Failed to insert siteaoverlap row.");
                                return false;
                            }
                        }

                    }
                    else
                    {

                        // A pedon that is missing, or whose observation or site is, stops the run,
                        // so no other pedon's rows are updated with the IDs left from before.
                        if (!GetIDsForGivenPedonID(upedonids[i].ToString(), ref SiteID, ref PedonID, ref SiteObsID))
                            return false;

                        if (overwrite)
                        {
                            // site holds only the keys ReprojectPoint added for this point, so it
                            // carries the datum, coordinates and UTM values, and no IDs or
                            // defaults.
                            if (coordsonly)
                            {
                                if (!sql.Update(ref site, "site", "WHERE siteiid = " + SiteID.ToString()))
                                {
                                    MessageBox.Show("Failed to update the site row.");
                                    return false;
                                }
                            }
                            else
                            {
                                // Full overwrite rebuilds the rows with the same defaults as
                                // insert mode, including a new obsdate, and writes them over the
                                // site, siteobs and pedon rows found by ID.
                                ArrayList overlaps = GetOverlapParams(areasymbol, countycode, statecode, quadcode, MLRAcode);

                                // populate the defaults that were not set by the incoming coordinate pair
                                site.Add("siteiid", SiteID);
                                site.Add("sdbiidref", sdbiid);
                                site.Add("usiteid", usiteids[i]);

                                siteobs.Add("siteiidref", SiteID);
                                siteobs.Add("siteobsiid", SiteObsID);
                                siteobs.Add("obsdate", DateTime.Now.ToString());
                                siteobs.Add("obsdatekind", 1);

                                ped.Add("upedonid", upedonids[i]);
                                ped.Add("siteobsiidref", SiteObsID);
                                ped.Add("pedbiidref", pedbiid);
                                ped.Add("peiid", PedonID);

                                if (!sql.Update(ref site, "site", "WHERE siteiid = " + SiteID.ToString()))
                                {
                                    MessageBox.Show("Failed to update the site row.");
                                    return false;
                                }
                                if (!sql.Update(ref siteobs, "siteobs", "WHERE siteobsiid = " + SiteObsID.ToString()))
                                {
                                    MessageBox.Show("Failed to update the siteobs row.");
                                    return false;
                                }
                                if (!sql.Update(ref ped, "pedon", "WHERE peiid = " + PedonID.ToString()))
                                {
                                    MessageBox.Show("Failed to update the ped row.");
                                    return false;
                                }

                                // overlaps already in the table are updated, the others are inserted.
                                OleDbCommand comm = new OleDbCommand("SELECT COUNT(*) FROM siteaoverlap WHERE siteiidref = @SiteID AND areaiidref = @Area", conn);
                                foreach (Hashtable r in overlaps)
                                {
                                    r.Add("siteiidref", SiteID);
                                    Hashtable row = r;
                                    // OLE DB ignores the @ names and binds by position, so SiteID
                                    // must be added before Area to match their order in the SQL.
                                    comm.Parameters.Clear();
                                    comm.Parameters.AddWithValue("SiteID", SiteID);
                                    comm.Parameters.AddWithValue("Area", row["areaiidref"]);
                                    // A count of 0 inserts the overlap row; 1 or more updates the
                                    // rows for the same site and area pair instead.
                                    int numexist = (int)comm.ExecuteScalar();
                                    if (numexist == 0)
                                    {
                                        if (!sql.Insert(ref row, "siteaoverlap"))
                                        {
                                            MessageBox.Show("Failed to insert siteaoverlap row.");
                                            return false;
                                        }
                                    }
                                    else if (numexist >= 1) // this should in theory never be more than 1 row, because of primary key
                                    {
                                        if (!sql.Update(ref row, "siteaoverlap", "WHERE siteiidref = " + SiteID.ToString() + " AND areaiidref = " + row["areaiidref"].ToString()))
                                        {
                                            MessageBox.Show("Failed to update siteaoverlap row.");
                                            return false;
                                        }
                                    }
                                }
                            }
                            
                        }
                        else
                        {
                            // populate the defaults that were not set by the incoming coordinate pair
                            site.Add("siteiid", SiteID);
                            site.Add("sdbiidref", sdbiid);
                            site.Add("usiteid", usiteids[i]);

                            siteobs.Add("siteiidref", SiteID);
                            siteobs.Add("siteobsiid", SiteObsID);
                            siteobs.Add("obsdate", DateTime.Now.ToString());
                            siteobs.Add("obsdatekind", 1);

                            ped.Add("upedonid", upedonids[i]);
                            ped.Add("siteobsiidref", SiteObsID);
                            ped.Add("pedbiidref", pedbiid);
                            ped.Add("peiid", PedonID);

                            // Without overwrite, the same rows go through UpdateReadOnly instead
                            // of Update, and overlap rows are handled only after all three of
                            // these calls succeed.
                            if (!sql.UpdateReadOnly(ref site, "site", "WHERE siteiid = " + SiteID.ToString()))
                            {
                                MessageBox.Show("Failed to update the site row.");
                                return false;
                            }
                            if (!sql.UpdateReadOnly(ref siteobs, "siteobs", "WHERE siteobsiid = " + SiteObsID.ToString()))
                            {
                                MessageBox.Show("Failed to update the siteobs row.");
                                return false;
                            }
                            if (!sql.UpdateReadOnly(ref ped, "pedon", "WHERE peiid = " + PedonID.ToString()))
                            {
                                MessageBox.Show("Failed to update the ped row.");
                                return false;
                            }

                            // Built after the row writes here, unlike in the overwrite branch,
                            // where it comes first; in both cases its sareaoviid numbering starts
                            // from the table's current maximum.
                            ArrayList overlaps = GetOverlapParams(areasymbol, countycode, statecode, quadcode, MLRAcode);

                            OleDbCommand comm = new OleDbCommand("SELECT COUNT(*) FROM siteaoverlap WHERE siteiidref = @SiteID AND areaiidref = @Area", conn);
                            foreach (Hashtable r in overlaps)
                            {
                                r.Add("siteiidref", SiteID);
                                Hashtable row = r;
                                comm.Parameters.Clear();
                                comm.Parameters.AddWithValue("SiteID", SiteID);
                                comm.Parameters.AddWithValue("Area", row["areaiidref"]);
                                int numexist = (int)comm.ExecuteScalar();
                                if (numexist == 0)
                                {
                                    if (!sql.Insert(ref row, "siteaoverlap"))
                                    {
                                        MessageBox.Show("Failed to insert siteaoverlap row.");
                                        return false;
                                    }
                                }
                                // in read only mode, we do not care about updating existing siteao rows.

                            }
                        }
                    }


                }

                #endregion

                // succeeded is still true at this point, because every failure inside the loop
                // returns directly.
                if (succeeded)
                {
                    // close database, then open access igf doc.
                    if (conn.State != ConnectionState.Closed)
                        conn.Close();
                    try
                    {
                        object missing = Type.Missing;
                        // Starts Access through COM interop, opens the Pedon PC file and shows the
                        // f_site_tablet form in edit mode, with Type.Missing filling the optional
                        // arguments. A failure here only shows a message, and the method still
                        // returns true.
                        Microsoft.Office.Interop.Access.Application access = new Microsoft.Office.Interop.Access.ApplicationClass();
                        access.OpenCurrentDatabase(prefs.PedonPCPath, false, "");
                        access.DoCmd.OpenForm("f_site_tablet", AcFormView.acNormal, missing, missing, AcFormOpenDataMode.acFormEdit, AcWindowMode.acWindowNormal, missing);
                    }
                    catch (Exception exc)
                    {
                        MessageBox.Show("Unable to start Pedon_PC using Microsoft Access.\nError:\n" + exc.Message + "\n" + exc.StackTrace);
                    }
                }
            }

            // Runs on the connect-failure path; the early returns inside the loop skip it, and the
            // next run closes the connection first.
            if (conn.State != ConnectionState.Closed)
                conn.Close();

            // True only when the connection opened and every point was written; a failure to start
            // Access does not change it.
            return succeeded;
        }


    }

}
