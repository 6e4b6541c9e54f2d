/*
 * Reads every site row, joined to its observations, from a Pedon PC/Analysis PC Access database
 * and writes WGS84 decimal-degree latitude and longitude back into the site table. OnClick drives
 * the run: it opens the database path taken from the editing extension's preferences and walks the
 * joined rows ordered by site id. For each site, on its first row only, it builds a point from
 * either degrees/minutes/seconds or UTM values, projects it to WGS84 through ArcObjects, and hands
 * the result to Store2DB. Store2DB runs the UPDATE and adds the affected-row count to a shared
 * counter. Sites that cannot be converted are collected into a text report that the user may save
 * and open in Notepad.
 */
using System;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ArcMapUI;
using System.IO;
using System.Windows.Forms;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using System.Diagnostics;
using System.Data;
using System.Data.OleDb;

namespace PedonAutoPopulation
{
    /// <summary>
    /// ArcMap command button; OnCreate must run before OnClick, because OnClick reads the
    /// application object that OnCreate captures.
    /// </summary>
    public class Convert2WGS84 : BaseCommand
    {
        #region COM Registration Function(s)
        [ComRegisterFunction]
        [ComVisible(false)]
        static void RegisterFunction(string regKey)
        {
            // Adds the class to the ArcMap commands component category when the assembly is
            // COM-registered, so ArcMap can list it in the customize dialog.
            MxCommands.Register(regKey);
        }

        [ComUnregisterFunction]
        [ComVisible(false)]
        static void UnregisterFunction(string regKey)
        {
            MxCommands.Unregister(regKey);
        }
        #endregion
        
        /// <summary>
        /// Set only by OnCreate and only when the hook is an ArcMap application; if it stays null,
        /// OnClick's first use throws and the outer catch shows the error.
        /// </summary>
        private IApplication m_app;
        // Site rows this run has updated, counted by Store2DB for the report.
        private int convertedCount;

        public Convert2WGS84()
        {
            m_category = "Pedon";
            m_caption = "Convert to WGS84 ";
            m_message = "Converts coordinates to WGS84 if they are not already ";
            m_toolTip = "Converts coordinates to WGS84";
            m_name = "Convert to WGS84";

            // The bitmap is an embedded resource, so the resource name must match the assembly's
            // default namespace plus the file name, or GetManifestResourceStream returns null and
            // the Bitmap constructor fails.
            System.Reflection.Assembly thisAssembly = base.GetType().Assembly;
            Stream myStream = thisAssembly.GetManifestResourceStream("PedonAutoPopulation.WGS84.bmp");
            m_bitmap = new System.Drawing.Bitmap(myStream);
        } // end of constructor

        public override void OnClick()
        {
            // Created outside the try so the outer catch can still close it whatever step failed.
            OleDbConnection conn = new OleDbConnection();
            // Reset on every click so the report counts only this run's updates.
            convertedCount = 0;
            try
            {
                // Stays true only if the connection opened; when false the whole query block is
                // skipped, but the closing "process complete" message is still shown.
                bool good = true;

                // The extension is looked up by its registered display name, so the string must
                // match exactly; a null result makes the next line throw into the outer catch.
                EditToolbar.DigitalEditingExtension xDigEdExt = (EditToolbar.DigitalEditingExtension)m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit");
                EditToolbar.DEPrefs Prefs = xDigEdExt.GetPreferencesObject();

                // The data source is the database path stored in the extension preferences; the
                // ACE 12 provider must be installed for Open to succeed.
                conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data source= " + Prefs.PedonPCPath;

                try //connect to the DB
                {
                    conn.Open();
                }
                catch (Exception exc)
                {
                    MessageBox.Show("Failed to connect to the Pedon PC/Analysis PC database. Please use the SRITB Preferences Dialog to set the location.\n" + exc.Message);
                    good = false;
                }

                // processIncompletes turns on the report, allValues holds its 13 lines per failed
                // site, and seenSiteIds records sites already handled.
                bool processIncompletes = false;
                string[,] allValues;
                string seenSiteIds = "";
                if (good == true)
                {
                    //first get the number of records
                    OleDbCommand countCommand = new OleDbCommand("SELECT Count(*) AS CNT FROM site LEFT JOIN siteobs ON site.siteiid = siteobs.siteiidref", conn);
                    // Counts the same LEFT JOIN as the main query, so rowCount is the number of
                    // rows the reader will return and an upper bound on distinct sites, which
                    // keeps report row index x inside the array.
                    string numRows = countCommand.ExecuteScalar().ToString();
                    int rowCount = Convert.ToInt32(numRows);
                    allValues = new string[rowCount, 13];

                    // Column order matters: the loop below reads the fields by position 0 to 13,
                    // so a change here must be matched there.
                    string query = "SELECT site.horizdatnm, site.latdegrees, site.latminutes, site.latseconds, ";
                    query += "site.longdegrees, site.longminutes, site.longseconds, site.siteiid, site.longdir, ";
                    query += "site.latdir, site.utmnorthing, site.utmeasting, site.utmzone, siteobs.obsdate FROM site ";
                    query += "LEFT JOIN siteobs ON site.siteiid = siteobs.siteiidref ";
                    query += "ORDER BY site.siteiid";

                    OleDbCommand selectCommand = new OleDbCommand(query, conn);
                    OleDbDataReader reader = selectCommand.ExecuteReader();

                    // When the join returns nothing, the only feedback is the "No records
                    // returned" message.
                    if (reader.HasRows)
                    {
                        Cursor.Current = Cursors.WaitCursor;

                        IStatusBar xStatusBar = m_app.StatusBar;
                        IStepProgressor progressor = xStatusBar.ProgressBar;
                        progressor.Position = 0;
                        // The bar runs from 0 to rowCount in steps of 1 and is stepped once for
                        // every reader row, duplicates included, so it reaches the end when the
                        // reader is exhausted.
                        xStatusBar.ShowProgressBar("Processing...", 0, rowCount, 1, true);
                        // Next free row in allValues; it moves only when a site is added to the
                        // report.
                        int x = 0;

                        while (reader.Read())
                        {
                            xStatusBar.StepProgressBar();

                            string horizdatnm = reader.GetValue(0).ToString();
                            string latdegrees = reader.GetValue(1).ToString();
                            string latminutes = reader.GetValue(2).ToString();
                            string latseconds = reader.GetValue(3).ToString();
                            string longdegrees = reader.GetValue(4).ToString();
                            string longminutes = reader.GetValue(5).ToString();
                            string longseconds = reader.GetValue(6).ToString();
                            string siteiid = reader.GetValue(7).ToString();
                            string longdir = reader.GetValue(8).ToString();
                            string latdir = reader.GetValue(9).ToString();
                            string utmnorthing = reader.GetValue(10).ToString();
                            string utmeasting = reader.GetValue(11).ToString();
                            string utmzone = reader.GetValue(12).ToString();
                            string obsdate = reader.GetValue(13).ToString();

                            double latFinal = 0;
                            double longFinal = 0;
                            double latDegreesInt = 0;
                            double latMinutesInt = 0;
                            double latSecondsVal = 0;
                            double longDegreesInt = 0;
                            double longMinutesInt = 0;
                            double longSecondsVal = 0;

                            double utmNorthingVal = 0;
                            double utmEastingVal = 0;

                            // Direction 1 keeps the value positive and any other value negates
                            // it; these start values, north and west, stand for an empty field.
                            int LatDirInt = 1;
                            int LongDirInt = 2;

                            // Marks how the coordinates were obtained: 0 for datum code 25, 1 for
                            // datums 1 to 3, 2 for UTM, and 4 when the datum was inferred from the
                            // observation date.
                            int desc = 0;

                            int utm = 0;

                            //Spatial Reference stuff
                            ISpatialReferenceFactory2 specRefFact = new SpatialReferenceEnvironmentClass();
                            // The factory and all four geographic systems are built again for
                            // every row; the datum branches below pick the source system from
                            // these.
                            ISpatialReference NAD1927 = specRefFact.CreateGeographicCoordinateSystem((int)esriSRGeoCSType.esriSRGeoCS_NorthAmerican1927);
                            ISpatialReference NAD1983 = specRefFact.CreateGeographicCoordinateSystem((int)esriSRGeoCSType.esriSRGeoCS_NorthAmerican1983);
                            ISpatialReference WGS84 = specRefFact.CreateGeographicCoordinateSystem((int)esriSRGeoCSType.esriSRGeoCS_WGS1984);
                            ISpatialReference OldHawaiian = specRefFact.CreateGeographicCoordinateSystem((int)esriSRGeoCSType.esriSRGeoCS_OldHawaiian);
                            //end spatial reference stuff

                            if (siteiid != "") //is not ""
                            {
                                // The LEFT JOIN returns one row per observation, so a site with
                                // several observations appears more than once. The space-separated
                                // id list in seenSiteIds records which sites have been seen,
                                // so each site is converted or reported only once, on its first
                                // row.
                                bool alreadyDone = seenSiteIds.Contains(siteiid);
                                if (alreadyDone == false)
                                {
                                    // The trailing space separates ids in the list that the
                                    // Contains check above searches.
                                    seenSiteIds = seenSiteIds + siteiid + " ";
                                    // Degrees/minutes/seconds take priority; UTM values are used
                                    // only when any of these six fields is empty.
                                    if (latdegrees != "" && latminutes != "" && latseconds != "" && longdegrees != "" && longminutes != "" && longseconds != "") //for Lat/Lon ddmmss
                                    {
                                        desc = 0;
                                        // Degrees and minutes must be whole numbers; a value such
                                        // as "45.5" throws a FormatException, which the outer
                                        // catch reports, ending the whole run.
                                        latDegreesInt = Convert.ToInt32(latdegrees);
                                        latMinutesInt = Convert.ToInt32(latminutes);
                                        latSecondsVal = Convert.ToDouble(latseconds);
                                        longDegreesInt = Convert.ToInt32(longdegrees);
                                        longMinutesInt = Convert.ToInt32(longminutes);
                                        longSecondsVal = Convert.ToDouble(longseconds);
                                        int site_id = Convert.ToInt32(siteiid);

                                        // A blank latitude direction counts as 1, which is
                                        // positive; a blank longitude direction counts as 2, which
                                        // is negative, matching the start values above.
                                        LatDirInt = latdir == "" ? 1 : Convert.ToInt32(latdir); //positive when empty
                                        LongDirInt = longdir == "" ? 2 : Convert.ToInt32(longdir); //negative when empty

                                        if (LatDirInt == 1)
                                        {
                                            // Seconds go to minutes, then minutes to degrees: 45°
                                            // 30' 36" gives 36/60 = 0.6, 30.6/60 = 0.51, and
                                            // 45.51.
                                            latFinal = (((((latSecondsVal / 60) + latMinutesInt) / 60)) + latDegreesInt);

                                        }
                                        else
                                        {
                                            latFinal = (((((latSecondsVal / 60) + latMinutesInt) / 60)) + latDegreesInt) * (-1);
                                        }

                                        // Only direction code 1 keeps longitude positive; any
                                        // other code, including the blank default of 2, negates
                                        // it, so 100° 15' 0" becomes -100.25.
                                        if (LongDirInt == 1)
                                        {
                                            longFinal = (((((longSecondsVal / 60) + longMinutesInt) / 60)) + longDegreesInt);

                                        }
                                        else
                                        {
                                            longFinal = (((((longSecondsVal / 60) + longMinutesInt) / 60)) + longDegreesInt) * (-1);
                                        }

                                        // A blank datum is inferred only when an observation date
                                        // exists; with no date the datum stays blank and the site
                                        // falls to the report branch below.
                                        if (horizdatnm == "" && obsdate != "")
                                        {
                                            desc = 4;

                                            //do the date check
                                            DateTime sDate = DateTime.Parse(obsdate).Date; //month/day/year
                                            // Observations dated 1983 or later are taken as NAD 83
                                            // (code "2") and earlier ones as NAD 27 (code "1");
                                            // for example, a 1982 date selects NAD 27.
                                            if (sDate.Year >= 1983)
                                            {
                                                horizdatnm = "2"; //NAD 83
                                            }
                                            else
                                            {
                                                horizdatnm = "1"; //NAD 27                                            
                                            }
                                        }

                                        // Code 25 coordinates are stored as computed, with no
                                        // datum transformation.
                                        if (horizdatnm == "25") //other lat/lon DD MM SS
                                        {
                                            // The inferred-datum marker 4 is kept; only otherwise
                                            // does desc take this branch's value.
                                            if (desc != 4)
                                                desc = 0;
                                            Store2DB(conn, site_id, latFinal, longFinal, desc);
                                        }
                                        else if (horizdatnm == "1" || horizdatnm == "2" || horizdatnm == "3")
                                        {
                                            // Only codes 1, 2 and 3 reach the transformation path;
                                            // each code picks its own source system and
                                            // transformation.
                                            if (desc != 4)
                                                desc = 1;
                                            IGeoTransformation geoTrans = null;
                                            IPoint transPoint = new PointClass();

                                            if (horizdatnm == "1")
                                            {
                                                transPoint.SpatialReference = NAD1927;
                                                geoTrans = (ESRI.ArcGIS.Geometry.IGeoTransformation)specRefFact.CreateGeoTransformation(1173); //NAD 27 to WGS84 (2) 
                                            }
                                            else if (horizdatnm == "2")
                                            {
                                                transPoint.SpatialReference = NAD1983;
                                                geoTrans = (ESRI.ArcGIS.Geometry.IGeoTransformation)specRefFact.CreateGeoTransformation(1188); //US extended NAD 83 to WGS84(3)

                                            }
                                            else if (horizdatnm == "3")
                                            {
                                                transPoint.SpatialReference = OldHawaiian;
                                                geoTrans = (ESRI.ArcGIS.Geometry.IGeoTransformation)specRefFact.CreateGeoTransformation(15824); //NAD 83 driv to WGS84 (1)

                                            }
                                            // ArcObjects points take longitude as X and latitude
                                            // as Y.
                                            transPoint.Y = latFinal;
                                            transPoint.X = longFinal;

                                            IGeometry2 geom = (IGeometry2)transPoint;
                                            // Projects in place, from the point's source system to
                                            // WGS84, applying the selected transformation in the
                                            // forward direction.
                                            geom.ProjectEx(WGS84, esriTransformDirection.esriTransformForward, geoTrans, false, 0, 0);

                                            // An empty point after projection means the conversion
                                            // failed; the site then gets only a message box, with
                                            // no store and no report line.
                                            if (transPoint.IsEmpty == false)
                                            {
                                                latFinal = transPoint.Y;
                                                longFinal = transPoint.X;
                                                Store2DB(conn, site_id, latFinal, longFinal, desc);
                                            }
                                            else
                                            {
                                                MessageBox.Show("The Point is Empty.  Error occured during WGS84 conversion.");
                                            }
                                        }
                                        else
                                        {
                                            // Any other datum code lands here; the datum and
                                            // direction lines are left blank while the six DMS
                                            // values are written out.
                                            allValues[x, 0] = "Site ID            : " + siteiid;
                                            allValues[x, 1] = "Datum              : ";
                                            allValues[x, 2] = "Latitude Degrees  : " + latdegrees;
                                            allValues[x, 3] = "Latitude Minutes  : " + latminutes;
                                            allValues[x, 4] = "Latitude Seconds  : " + latseconds;
                                            allValues[x, 5] = "Longitude Degrees  : " + longdegrees;
                                            allValues[x, 6] = "Longitude Minutes  : " + longminutes;
                                            allValues[x, 7] = "Longitude Seconds  : " + longseconds;
                                            allValues[x, 8] = "Longitude Direction: ";
                                            allValues[x, 9] = "Latitude Direction: ";
                                            allValues[x, 10] = "UTM Northing       : ";
                                            allValues[x, 11] = "UTM Easting        : ";
                                            allValues[x, 12] = "UTM Zone           : ";
                                            x++;
                                            processIncompletes = true;
                                        }
                                    }
                                    else if (utmnorthing != "" && utmeasting != "" && utmzone != "")
                                    {
                                        // These conversions throw on non-numeric text, which ends
                                        // the run through the outer catch, since they sit outside
                                        // the inner try.
                                        utmNorthingVal = Convert.ToDouble(utmnorthing);
                                        utmEastingVal = Convert.ToDouble(utmeasting);
                                        utm = Convert.ToInt32(utmzone);
                                        int site_id = Convert.ToInt32(siteiid);

                                        // Only values under these limits are projected; a site
                                        // with larger northing or easting is neither stored nor
                                        // added to the report.
                                        if (utmNorthingVal < 9999999.00 && utmEastingVal < 999999) //UTM
                                        {
                                            IPoint myPoint = new PointClass();
                                            try
                                            {
                                                desc = 2;
                                                // The zone is added to 32600, so zone 14 gives
                                                // 32614, the WGS84 UTM north system for that zone;
                                                // an out-of-range zone makes the factory throw into
                                                // the catch below.
                                                myPoint.SpatialReference = specRefFact.CreateProjectedCoordinateSystem(32600 + utm); //32600=WGS84
                                                myPoint.Y = utmNorthingVal;
                                                myPoint.X = utmEastingVal;
                                                // The UTM system is already on WGS84, so Project
                                                // needs no geographic transformation.
                                                myPoint.Project(WGS84);

                                                // An empty point is not stored; only this message
                                                // is shown.
                                                if (myPoint.IsEmpty)
                                                {
                                                    MessageBox.Show("Projection attempt failed.");
                                                }
                                                else
                                                    Store2DB(conn, site_id, myPoint.Y, myPoint.X, desc);
                                            }
                                            catch (Exception myException)
                                            {
                                                // Any projection failure becomes a report entry for
                                                // this site, and the loop moves on to the next row.
                                                myException.ToString();
                                                allValues[x, 0] = "Site ID            : " + siteiid + " (problem projecting with UTM values)";
                                                allValues[x, 1] = "Datum              : ";
                                                allValues[x, 2] = "Latitude Degrees  : ";
                                                allValues[x, 3] = "Latitude Minutes  : ";
                                                allValues[x, 4] = "Latitude Seconds  : ";
                                                allValues[x, 5] = "Longitude Degrees  : ";
                                                allValues[x, 6] = "Longitude Minutes  : ";
                                                allValues[x, 7] = "Longitude Seconds  : ";
                                                allValues[x, 8] = "Longitude Direction: ";
                                                allValues[x, 9] = "Latitude Direction: ";
                                                allValues[x, 10] = "UTM Northing       : " + utmnorthing;
                                                allValues[x, 11] = "UTM Easting        : " + utmeasting;
                                                allValues[x, 12] = "UTM Zone           : " + utmzone;
                                                x++;
                                                processIncompletes = true;
                                            }
                                        }
                                    }
                                    else
                                    {
                                        // Reached when neither a full DMS set nor a full UTM set
                                        // is present; every raw field is written out so the
                                        // missing ones can be seen.
                                        allValues[x, 0] = "Site ID            : " + siteiid;
                                        allValues[x, 1] = "Datum              : " + horizdatnm;
                                        allValues[x, 2] = "Latitude Degrees  : " + latdegrees;
                                        allValues[x, 3] = "Latitude Minutes  : " + latminutes;
                                        allValues[x, 4] = "Latitude Seconds  : " + latseconds;
                                        allValues[x, 5] = "Longitude Degrees  : " + longdegrees;
                                        allValues[x, 6] = "Longitude Minutes  : " + longminutes;
                                        allValues[x, 7] = "Longitude Seconds  : " + longseconds;
                                        allValues[x, 8] = "Longitude Direction: " + longdir;
                                        allValues[x, 9] = "Latitude Direction: " + latdir;
                                        allValues[x, 10] = "UTM Northing       : " + utmnorthing;
                                        allValues[x, 11] = "UTM Easting        : " + utmeasting;
                                        allValues[x, 12] = "UTM Zone           : " + utmzone;
                                        x++;
                                        processIncompletes = true;
                                    }
                                }
                            }
                        }
                        // Runs after the last row, whether or not any site failed.
                        xStatusBar.HideProgressBar();

                        if (processIncompletes == true)
                        {
                            // The second argument is the caption, so the box is titled "Warning".
                            MessageBox.Show("One or more rows were missing necessary information.", MessageBoxIcon.Warning.ToString());
                            //popup the save file dialog and write this out as a log
                            SaveFileDialog vPathsave = new SaveFileDialog();
                            vPathsave.DefaultExt = "txt";
                            vPathsave.FileName = "IncompleteSiteIDs";
                            vPathsave.Filter = "Text files (*.txt)|*.txt";
                            vPathsave.Title = "Enter a file name for the conversion report:";
                            // Cancelling the dialog skips writing the report; the sites already
                            // updated stay updated.
                            if (vPathsave.ShowDialog() != DialogResult.Cancel)
                            {
                                string pathname = vPathsave.FileName;
                                // StreamWriter replaces an existing file at the chosen path.
                                TextWriter tw = new StreamWriter(pathname);

                                tw.WriteLine("Convert-to-WGS84 tool");
                                tw.WriteLine("");
                                tw.WriteLine("========================================================");
                                tw.WriteLine("The following Rows were missing necessary information:");
                                tw.WriteLine("========================================================");

                                int incompleteCount = 0;
                                // This scans all rowCount slots and writes only those that have a
                                // Site ID line. Null slots mark rows that were converted or
                                // skipped.
                                for (int row = 0; row < rowCount; row++)
                                {
                                    string siteLine = allValues[row, 0];
                                    if (siteLine != null && siteLine != "")
                                    {
                                        for (int column = 0; column < 13; column++)
                                        {
                                            tw.WriteLine(allValues[row, column]);
                                        }
                                        incompleteCount++;
                                        tw.WriteLine("----------------------------------------");
                                    }
                                }
                                // The converted count is the site rows actually updated, so
                                // duplicate rows for the same site and skipped rows are not in it.
                                tw.WriteLine("");
                                // rowCount is the joined row count, so it can exceed the number of
                                // sites when a site has several observations.
                                tw.WriteLine("Total records to convert : " + rowCount);
                                tw.WriteLine("Records successfully converted to WGS84: " + convertedCount);
                                tw.WriteLine("Records unsuccessful due to incomplete information: " + incompleteCount);
                                tw.WriteLine("========================================================");

                                tw.Close();
                                // Opens the saved report in Notepad for the user to review.
                                Process.Start("NOTEPAD.EXE", pathname);
                            }
                        }
                    }
                    else
                    {
                        // Shown when the join returns no rows, before the closing message below.
                        MessageBox.Show("No records returned.");
                    }                  
                }
                
                // Closed here on the normal path and in the catch on failure; the completion
                // message appears even when the connection never opened.
                conn.Close();
                MessageBox.Show("WGS84 process complete.  Please check the Site table for completeness.");
            }
            catch (Exception myException)
            {
                // Any unhandled error, including parse failures on one row, ends the whole run
                // here, after showing its message and stack trace; updates already done remain in
                // the database.
                MessageBox.Show(myException.Message + "\n" + myException.StackTrace);
                conn.Close();
            }
        }

        /// <summary>
        /// Writes one site's WGS84 coordinates into the site table and adds the number of rows
        /// changed to convertedCount. When conn is null nothing runs and the count does not change.
        /// </summary>
        private void Store2DB(OleDbConnection conn, Int32 iSid, Double dLat, Double dLong, Int32 iDesc)
        {
            //UpdatePoint Geom
            string Query = String.Empty;
            if (conn != null)
            {
                // OLE DB binds "?" placeholders by position, not by name, so the three parameters
                // must be added in the same order as the placeholders: latitude, longitude, then
                // site id.
                Query = "UPDATE site SET latstddecimaldegrees = ?, longstddecimaldegrees = ?";
                Query += " WHERE siteiid = ?";
                OleDbCommand command = new OleDbCommand(Query, conn);
                command.Parameters.AddWithValue("@lat", dLat);
                command.Parameters.AddWithValue("@long", dLong);
                command.Parameters.AddWithValue("@sid", iSid);
                // ExecuteNonQuery returns the number of rows changed, so a site id missing from
                // the table adds 0 and the report shows only real updates.
                convertedCount += command.ExecuteNonQuery();
            }
        }
              

        /// <summary>
        /// Called by ArcMap when the command is created; any hook other than an ArcMap application
        /// leaves m_app unset.
        /// </summary>
        public override void OnCreate(object hook)
        {
            if (hook != null)
            {
                if (hook is IMxApplication)
                    m_app = (IApplication)hook;
            }
        }

        /// <summary>
        /// Always true, so the button stays clickable even before a database path has been set;
        /// OnClick itself reports a failed connection.
        /// </summary>
        public override bool Enabled
        {
            get
            {
                return true;
            }
        }
    }
}
