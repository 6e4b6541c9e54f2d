/*
 * Rebuilds the SiteNad83 table with NAD83 latitude and longitude for sites in the Access database
 * whose path comes from the editing extension's preferences. OnClick empties SiteNad83 and reads
 * every site joined to its observations, ordered by site id. For each new site id it either
 * converts degrees, minutes and seconds from the recorded datum, projects UTM northing and
 * easting, or records the row in a report. Store2DB inserts each result and adds the affected row
 * count to SuccessFullyCnvrtd, which the report's totals use. Incomplete rows can be saved to a
 * text file, which is then opened in Notepad.
 */
using System;
using System.Drawing;
using System.Data.OleDb;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using ESRI.ArcGIS.ADF;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.esriSystem;
using EditToolbar;

namespace PedonAutoPopulation
{
	/// <summary>
	/// Summary description for Convert2Nad83.
	/// </summary>
	[Guid("3f0450c7-3b0b-4a47-908e-289a4d550a1e")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("PedonAutoPopulation.Convert2Nad83")]
	public class Convert2Nad83 : BaseCommand
	{
        /// <summary>
        /// Transformation codes passed to CreateGeoTransformation for datum codes 3 and 25; they
        /// are used exactly as given.
        /// </summary>
        private const int OldHawaiianToNad83Transformation = 1454;
        private const int Wgs84ToNad83Transformation = 108282;

        /// <summary>
        /// Set in OnCreate only for an ArcMap hook; OnClick reads the extension and the status bar
        /// through it.
        /// </summary>
        private IApplication m_app; 
        // Rows this run has inserted into SiteNad83, counted by Store2DB for the report.
        private int SuccessFullyCnvrtd;

		#region COM Registration Function(s)
		[ComRegisterFunction()]
		[ComVisible(false)]
		static void RegisterFunction(string regKey)
		{
			MxCommands.Register(regKey);
		}

		[ComUnregisterFunction()]
		[ComVisible(false)]
		static void UnregisterFunction(string regKey)
		{
			MxCommands.Unregister(regKey);
		}
		#endregion

		public Convert2Nad83()
		{
			base.m_category = "Pedon"; //localizable text 
			base.m_caption = "Convert to NAD83 ";  //localizable text
			base.m_message = "Converts coordinates to NAD83 if they are not already ";  //localizable text
			base.m_toolTip = "Converts coordinates to Nad83";  //localizable text 
			base.m_name = "Convert to NAD83";   //unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

			base.m_bitmap = new Bitmap(GetType().Assembly.GetManifestResourceStream("PedonAutoPopulation.Nad83.bmp"));
		}

		#region Overridden Class Methods

		/// <summary>
		/// Occurs when this command is clicked
		/// </summary>
		public override void OnClick()
		{
            OleDbConnection conn = new OleDbConnection();
            // Reset at the start of each click so the report counts only the inserts from this
            // run.
            SuccessFullyCnvrtd = 0;
            try
            {
                bool cont = true;
                
                IExtension ipedonPCExt = m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit");
                DigitalEditingExtension dePCExt = (DigitalEditingExtension)ipedonPCExt;                
                EditToolbar.DEPrefs dps = dePCExt.GetPreferencesObject();
                conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data source= " + dps.PedonPCPath;
                try
                {
                    conn.Open();
                }
                catch (System.Exception e)
                {
                    System.Windows.Forms.MessageBox.Show("Failed to connect to the Pedon PC/Analysis PC database. Please use the SRITB Preferences Dialog to set the location.\n" + e.Message);
                    cont = false;
                }

                // reportneeded becomes true once any row is written to reportdata. desc is the
                // description code stored with each converted row. seenSiteIds is a
                // space-separated list of the site ids already handled.
                bool reportneeded  = false;
                string[,] reportdata;
                int desc = 0;
                string seenSiteIds = "";

                if (cont)
                {
                    // Clearing SiteNad83 first means the table holds only this run's results, even
                    // for sites that are later skipped or fail.
                    OleDbCommand delCmd = new OleDbCommand("DELETE * FROM SiteNad83", conn);
                    delCmd.ExecuteNonQuery();

                    // Counts rows from the same join the reader uses below, so iCount equals the
                    // reader's row count. It sets the progress bar range and the size of
                    // reportdata, which has a slot for every row even if all of them end up in the
                    // report.
                    OleDbCommand cmdGetCount = new OleDbCommand("SELECT Count(*) AS CNT FROM site LEFT JOIN siteobs ON site.siteiid = siteobs.siteiidref", conn);
                    string strCount = cmdGetCount.ExecuteScalar().ToString();
                    int iCount = Convert.ToInt32(strCount); 

                    reportdata = new string[iCount, 13];

                    // The order of this select list fixes the GetValue indexes 0 to 13 used in the
                    // loop; changing the list means changing those indexes too.
                    String strSql1 = "SELECT site.horizdatnm, site.latdegrees, site.latminutes, site.latseconds, ";
                    strSql1 += "site.longdegrees, site.longminutes, site.longseconds, site.siteiid, site.longdir, ";
                    strSql1 += "site.latdir, site.utmnorthing, site.utmeasting, site.utmzone, siteobs.obsdate FROM site ";
                    strSql1 += "LEFT JOIN siteobs ON site.siteiid = siteobs.siteiidref ";
                    strSql1 += "ORDER BY site.siteiid";

                    OleDbCommand cmdGetGeoCoord = new OleDbCommand(strSql1, conn);
                    OleDbDataReader reader;
                    reader = cmdGetGeoCoord.ExecuteReader();
                    // With no rows, only the "No records returned" message appears, followed by
                    // the completion message.
                    if (reader.HasRows)
                    {
                        //use the wait cursor
                        System.Windows.Forms.Cursor.Current = System.Windows.Forms.Cursors.WaitCursor;

                        IStatusBar statusBar = m_app.StatusBar;
                        IStepProgressor progressBar = statusBar.ProgressBar;
                        progressBar.Position = 0;
                        // The range runs from 0 to iCount in steps of 1, advanced once per reader
                        // row at the top of the loop.
                        statusBar.ShowProgressBar("Processing...", 0, iCount, 1, true);
                        int reportrowCnt = 0;

                        string strHorizDatum, strLatDeg, strLatMin, strLatSec, strLongDeg, strLongMin, strLongSec;
                        string strSite, strLongDir, strLatDir, strUtmN, strUtmE, strUtmZone, strObsDate;
                        double dLat = 0;
                        double dLong = 0;
                        double dLatS = 0;
                        double dLongS = 0;
                        double dUtmN = 0;
                        double dUtmE = 0;
                        int iLatDeg = 0;
                        int iLongDeg = 0;
                        int iLatMin = 0;
                        int iLongMin = 0;
                        int iLatDir = 1;
                        int iLongDir = 2;
                        int iUtmZone = 0;
                        int iSid = 0;

                        ISpatialReferenceFactory2 specRefFact;
                        ISpatialReference nad27;
                        ISpatialReference nad83;
                        ISpatialReference wgs84;
                        bool exists;

                        while(reader.Read())
                        {
                            statusBar.StepProgressBar();
                            strHorizDatum = reader.GetValue(0).ToString();
                            strLatDeg = reader.GetValue(1).ToString();
                            strLatMin = reader.GetValue(2).ToString();
                            strLatSec = reader.GetValue(3).ToString();
                            strLongDeg = reader.GetValue(4).ToString();
                            strLongMin = reader.GetValue(5).ToString();
                            strLongSec = reader.GetValue(6).ToString();
                            strSite = reader.GetValue(7).ToString();
                            strLongDir = reader.GetValue(8).ToString();
                            strLatDir = reader.GetValue(9).ToString();
                            strUtmN = reader.GetValue(10).ToString();
                            strUtmE = reader.GetValue(11).ToString();
                            strUtmZone = reader.GetValue(12).ToString();
                            strObsDate = reader.GetValue(13).ToString();

                            // Every number is reset for each row so values from the previous site
                            // cannot carry over; the direction codes go back to their defaults of
                            // 1 and 2.
                            dLat = 0;
                            dLong = 0;
                            dLatS = 0;
                            dLongS = 0;
                            dUtmN = 0;
                            dUtmE = 0;
                            iLatDeg = 0;
                            iLongDeg = 0;
                            iLatMin = 0;
                            iLongMin = 0;
                            iLatDir = 1;
                            iLongDir = 2;
                            iUtmZone = 0;
                            iSid = 0;

                            //create a factory and figure out what kind of spatial references 
                            specRefFact = new SpatialReferenceEnvironmentClass();
                            nad27 = specRefFact.CreateGeographicCoordinateSystem( (int)esriSRGeoCSType.esriSRGeoCS_NorthAmerican1927 );
                            nad83 = specRefFact.CreateGeographicCoordinateSystem( (int)esriSRGeoCSType.esriSRGeoCS_NorthAmerican1983 );
                            wgs84 = specRefFact.CreateGeographicCoordinateSystem( (int)esriSRGeoCSType.esriSRGeoCS_WGS1984 );
                            ISpatialReference oldHawaiian = specRefFact.CreateGeographicCoordinateSystem((int)esriSRGeoCSType.esriSRGeoCS_OldHawaiian);

                            // Rows with an empty site id are skipped. So is any site id already in
                            // seenSiteIds, because the join repeats a site once for each
                            // observation and only the site's first row is used.
                            if (strSite != "")
                            {
                                exists = seenSiteIds.Contains(strSite);
                                if (!exists)
                                {
                                    seenSiteIds = seenSiteIds + strSite + " ";
                                    // Each site takes one of three paths: all six DMS parts
                                    // present; otherwise all three UTM parts present; otherwise
                                    // the row goes into the report with all its raw values.
                                    if (strLatDeg != "" && strLatMin != "" && strLatSec != "" && strLongDeg != "" && strLongMin != "" && strLongSec != "") // CALCULATING WITH DMS
                                    {
                                        desc = 0;
                                        iLatDeg = Convert.ToInt32(strLatDeg);
                                        iLatMin = Convert.ToInt32(strLatMin);
                                        dLatS = Convert.ToDouble(strLatSec);
                                        iLongDeg = Convert.ToInt32(strLongDeg);
                                        iLongMin = Convert.ToInt32(strLongMin);
                                        dLongS = Convert.ToDouble(strLongSec);
                                        iSid = Convert.ToInt32(strSite);

                                        // An empty direction code defaults to 1 (north) for
                                        // latitude and to 2 for longitude, which the test below
                                        // treats as west.
                                        iLatDir = strLatDir == "" ? 1 : Convert.ToInt32(strLatDir);
                                        iLongDir = strLongDir == "" ? 2 : Convert.ToInt32(strLongDir);
                                        // Decimal degrees are degrees plus minutes/60 plus
                                        // seconds/3600, negated for south or west. For example, 45
                                        // degrees 30 minutes 36 seconds gives (36/60 + 30)/60 + 45
                                        // = 30.6/60 + 45 = 45.51. A longitude with the same parts
                                        // and direction 2 becomes -45.51.
                                        if (iLatDir == 1) // North
                                            dLat = (dLatS / 60.0 + iLatMin) / 60.0 + iLatDeg;
                                        else // South
                                            dLat = ((dLatS / 60.0 + iLatMin) / 60.0 + iLatDeg) * (-1.0);

                                        if (iLongDir == 1) // East
                                            dLong = (dLongS / 60.0 + iLongMin) / 60.0 + iLongDeg;
                                        else // West
                                            dLong = ((dLongS / 60.0 + iLongMin) / 60.0 + iLongDeg) * (-1.0);

                                        // Check to see if the horiz datum were calculated using a DMS coodinate
                                        if (strHorizDatum == "" && strObsDate != "")
                                        {
                                            // A missing datum with an observation date is set from
                                            // the observation's year compared with the cutoff
                                            // below: on or after it gives code 2, before it gives
                                            // code 1. desc 4 marks an assigned datum, and
                                            // DateTime.Parse throws on a date it cannot read.
                                            desc = 4; // Points were assigned a different horiz datum                        
                                            DateTime obs_date = (DateTime.Parse(strObsDate)).Date;
                                            if (obs_date.Year >= 1983)
                                                strHorizDatum = "2"; // Set the value of the horiz datum to nad83
                                            else
                                                strHorizDatum = "1"; // Set the value of the horiz datum to nad27
                                        }
                                        // Datum code 2 is stored as it is and codes 1, 3 and 25
                                        // are transformed. Any other code, including an empty
                                        // datum with no observation date, goes to the report.
                                        if (strHorizDatum == "2") // This is code to process a known Nad83 datum
                                        {
                                            // desc stays 4 when the datum was assigned; otherwise
                                            // it is 0 for a value that was already NAD83.
                                            if (desc != 4)
                                                desc = 0;
                                            Store2DB(conn, iSid, dLat, dLong, desc);
                                        }// If the horiz datum is a value other than Nad83...
                                        else if (strHorizDatum == "1" || strHorizDatum == "3" || strHorizDatum == "25") // code to process an unknown geographic coordinate
                                        {
                                            // Transformed rows get desc 1, unless the datum was
                                            // assigned, in which case desc stays 4.
                                            if (desc != 4)
                                                desc = 1;
                                            IGeoTransformation geoTrans = null;
                                            
                                            IPoint newPoint = new PointClass();    
                                            // Each datum code sets the point's source datum and
                                            // its transformation to NAD83. Code 1 uses the NADCON
                                            // transformation from NAD27; codes 3 and 25 use the
                                            // numeric codes in the constants above.
                                            if (strHorizDatum == "1")
                                            {
                                                newPoint.SpatialReference = nad27;
                                                geoTrans = (IGeoTransformation)specRefFact.CreateGeoTransformation( (int)esriSRGeoTransformationType.esriSRGeoTransformation_NAD1927_To_NAD1983_NADCON);
                                            }
                                            else if (strHorizDatum == "3")
                                            {
                                                newPoint.SpatialReference = oldHawaiian;
                                                geoTrans = (IGeoTransformation)specRefFact.CreateGeoTransformation(OldHawaiianToNad83Transformation);
                                            }
                                            else if (strHorizDatum == "25")
                                            {
                                                newPoint.SpatialReference = wgs84;
                                                geoTrans = (IGeoTransformation)specRefFact.CreateGeoTransformation(Wgs84ToNad83Transformation);
                                            }
                                            
                                            //set the values
                                            newPoint.Y = dLat;
                                            // The decimal degrees are still in the source datum at
                                            // this point; ProjectEx below moves them to NAD83.
                                            newPoint.X = dLong;

                                            //project and Store the new values
                                            IGeometry2 geom = (IGeometry2)newPoint;
                                            // Projects forward using the chosen transformation. If
                                            // the point comes back empty, a message is shown and
                                            // the site is neither stored nor added to the report.
                                            geom.ProjectEx(nad83, esriTransformDirection.esriTransformForward, geoTrans, false, 0.0, 0.0);
                                            if (!newPoint.IsEmpty)
                                            {
                                                dLat = newPoint.Y;
                                                dLong = newPoint.X;
                                                Store2DB(conn, iSid, dLat, dLong, desc);
                                            }
                                            else
                                                System.Windows.Forms.MessageBox.Show("The Point is Empty. Error occurred during NAD83 conversion.");
                                        }
                                        else // Store in a report so the user can review sites that may have incomplete information
                                        {
                                            // For an unhandled datum, only the site id and the DMS
                                            // parts are written; the Datum line is left blank.
                                            reportdata[reportrowCnt, 0] = "Site ID            : " + strSite;
                                            reportdata[reportrowCnt, 1] = "Datum              : ";
                                            reportdata[reportrowCnt, 2] = "Latitude Degrees  : " + strLatDeg;
                                            reportdata[reportrowCnt, 3] = "Latitude Minutes  : " + strLatMin;
                                            reportdata[reportrowCnt, 4] = "Latitude Seconds  : " + strLatSec;
                                            reportdata[reportrowCnt, 5] = "Longitude Degrees  : " + strLongDeg;
                                            reportdata[reportrowCnt, 6] = "Longitude Minutes  : " + strLongMin;
                                            reportdata[reportrowCnt, 7] = "Longitude Seconds  : " + strLongSec;
                                            reportdata[reportrowCnt, 8] = "Longitude Direction: ";
                                            reportdata[reportrowCnt, 9] = "Latitude Direction: ";
                                            reportdata[reportrowCnt, 10] = "UTM Northing       : ";
                                            reportdata[reportrowCnt, 11] = "UTM Easting        : ";
                                            reportdata[reportrowCnt, 12] = "UTM Zone           : ";
                                            reportrowCnt++;
                                            reportneeded = true;
                                        }


                                    }
                                    else if (strUtmN != "" && strUtmE != "" && strUtmZone != "")
                                    {
                                        // Determine if UTM are too large so that they would throw an error in the projection so skip the row
                                        dUtmN = Convert.ToDouble(strUtmN);
                                        dUtmE = Convert.ToDouble(strUtmE);
                                        iUtmZone = Convert.ToInt32(strUtmZone);
                                        iSid = Convert.ToInt32(strSite);
                                        // A row with northing or easting at or above these limits
                                        // is skipped with no message and no report entry. desc 2
                                        // marks rows that came from UTM.
                                        if( (dUtmN < 9999999) && (dUtmE < 999999) )
                                        {
                                            IPoint pointUTM = new PointClass();    
                                            try
                                            {   
                                                desc = 2;
                                                // currently assumes northern hemisphere which is fine for the CONUS
                                                pointUTM.SpatialReference = specRefFact.CreateProjectedCoordinateSystem(26900 + iUtmZone);
                                                pointUTM.Y = dUtmN;
                                                pointUTM.X = dUtmE;

                                                //project and Store the new values
                                                pointUTM.Project(nad83);

                                                //test if the point is empty, if so -- error
                                                if (pointUTM.IsEmpty)
                                                    System.Windows.Forms.MessageBox.Show("Projection attempt failed.");
                                                // Y holds the northing and X the easting, which are
                                                // now latitude and longitude after projecting to
                                                // NAD83; an empty point is not stored.
                                                else
                                                    Store2DB(conn, iSid, pointUTM.Y, pointUTM.X, desc);
                                            }
                                            catch (System.Exception er)
                                            {
                                                er.ToString();
                                                // The site line is marked as a UTM projection
                                                // problem, and only the three UTM lines carry
                                                // values.
                                                reportdata[reportrowCnt, 0] = "Site ID            : " + strSite + " (problem projecting with UTM values)";
                                                reportdata[reportrowCnt, 1] = "Datum              : ";
                                                reportdata[reportrowCnt, 2] = "Latitude Degrees  : ";
                                                reportdata[reportrowCnt, 3] = "Latitude Minutes  : ";
                                                reportdata[reportrowCnt, 4] = "Latitude Seconds  : ";
                                                reportdata[reportrowCnt, 5] = "Longitude Degrees  : ";
                                                reportdata[reportrowCnt, 6] = "Longitude Minutes  : ";
                                                reportdata[reportrowCnt, 7] = "Longitude Seconds  : ";
                                                reportdata[reportrowCnt, 8] = "Longitude Direction: ";
                                                reportdata[reportrowCnt, 9] = "Latitude Direction: ";
                                                reportdata[reportrowCnt, 10] = "UTM Northing       : " + strUtmN;
                                                reportdata[reportrowCnt, 11] = "UTM Easting        : " + strUtmE;
                                                reportdata[reportrowCnt, 12] = "UTM Zone           : " + strUtmZone;
                                                reportrowCnt++;
                                                reportneeded = true;
                                            }
                                        }
                                    }
                                    else
                                    {
                                        // Store in a report so the user can review sites that may have incomplete information
                                        reportdata[reportrowCnt, 0] = "Site ID            : " + strSite;
                                        // This path records every raw column, including the datum
                                        // and both directions, because neither a complete DMS set
                                        // nor a complete UTM set was present.
                                        reportdata[reportrowCnt, 1] = "Datum              : " + strHorizDatum;
                                        reportdata[reportrowCnt, 2] = "Latitude Degrees  : " + strLatDeg;
                                        reportdata[reportrowCnt, 3] = "Latitude Minutes  : " + strLatMin;
                                        reportdata[reportrowCnt, 4] = "Latitude Seconds  : " + strLatSec;
                                        reportdata[reportrowCnt, 5] = "Longitude Degrees  : " + strLongDeg;
                                        reportdata[reportrowCnt, 6] = "Longitude Minutes  : " + strLongMin;
                                        reportdata[reportrowCnt, 7] = "Longitude Seconds  : " + strLongSec;
                                        reportdata[reportrowCnt, 8] = "Longitude Direction: " + strLongDir;
                                        reportdata[reportrowCnt, 9] = "Latitude Direction: " + strLatDir;
                                        reportdata[reportrowCnt, 10] = "UTM Northing       : " + strUtmN;
                                        reportdata[reportrowCnt, 11] = "UTM Easting        : " + strUtmE;
                                        reportdata[reportrowCnt, 12] = "UTM Zone           : " + strUtmZone;
                                        reportrowCnt++;
                                        reportneeded = true;
                                    }
                                }
                            }
                        }
                        // Hidden right after the loop, before any dialog, whether or not a report
                        // follows.
                        statusBar.HideProgressBar();

                        if (reportneeded)
                        {
                            System.Windows.Forms.MessageBox.Show("One or more rows were missing necessary information.", MessageBoxIcon.Warning.ToString());

                            SaveFileDialog saveLogDialog;
                            saveLogDialog = new SaveFileDialog();
                            saveLogDialog.DefaultExt = "txt";
                            saveLogDialog.FileName = "IncompleteSiteIDs";
                            saveLogDialog.Filter = "Text files (*.txt)|*.txt";
                            saveLogDialog.Title = "Enter a file name for the conversion report:";
                            // Cancelling the save dialog skips writing the file; conversions
                            // already inserted stay in SiteNad83.
                            if (saveLogDialog.ShowDialog() != DialogResult.Cancel)
                            {
                                string filename = saveLogDialog.FileName;
                                // Writes every used slot and then the totals; the converted count
                                // is the rows Store2DB inserted.
                                System.IO.TextWriter tw = new System.IO.StreamWriter(filename);
                                tw.WriteLine("Convert-to-NAD83 tool");
                                tw.WriteLine("");
                                tw.WriteLine("========================================================");
                                tw.WriteLine("The following Rows were missing necessary information:");
                                tw.WriteLine("========================================================");
                                int NumIncompleteRows = 0;
                                // Slots past reportrowCnt are null, so the check on column 0 keeps
                                // them from being printed. With iCount 10 and two reported rows,
                                // NumIncompleteRows ends at 2.
                                for (int i = 0; i < iCount; i++)
                                {
                                    string val = reportdata[i, 0];
                                    if (val != null && val != "")
                                    {
                                        for (int j = 0; j < 13; j++)
                                        {
                                            tw.WriteLine(reportdata[i, j]);
                                        }
                                        NumIncompleteRows += 1;
                                        tw.WriteLine("----------------------------------------");
                                    }
                                }
                                tw.WriteLine("");
                                // iCount counts joined rows, including repeats of a site and
                                // silently skipped rows, so it can be larger than the other two
                                // totals added together.
                                tw.WriteLine("Total records to convert : " + iCount);
                                tw.WriteLine("Records successfully converted to Nad83: " + SuccessFullyCnvrtd);
                                tw.WriteLine("Records unsuccessful due to incomplete information: " + NumIncompleteRows);
                                tw.WriteLine("========================================================");
                                tw.Close();
                                System.Diagnostics.Process.Start("NOTEPAD.EXE", filename);
                            }
                        }
                    }
                    else
                    {
                        System.Windows.Forms.MessageBox.Show("No records returned.");
                    }
                }
                conn.Close();
                // Shown after every run that reaches this point, including one where Open failed,
                // because cont guards only the conversion block.
                System.Windows.Forms.MessageBox.Show("Nad83 process complete.  Please check the SiteNad83 table for completeness.");
            }
            catch (System.Exception err)
            {
                // Any exception not caught further in, such as a bad number, a bad date or a
                // database error, ends the run here; rows already inserted stay in SiteNad83.
                System.Windows.Forms.MessageBox.Show(err.Message + "\n" + err.StackTrace);
                conn.Close();
            }
		}

        /// <summary>
        /// Inserts one row, with positional OLE DB parameters bound in the order of the column
        /// list. ExecuteNonQuery returns the number of rows inserted, normally 1, which is added to
        /// the run's counter. A null connection inserts nothing; otherwise the connection must be
        /// open.
        /// </summary>
        private void Store2DB(OleDbConnection conn, int iSid, double dLat, double dLong, int iDesc)
        {
            if (conn != null)
            {
                string strSql2 = "INSERT INTO SiteNad83(" + "siteiid, " + "Latitude, " + "Longitude, " + "description)";
                strSql2 += " VALUES (?, ?, ?, ?)";
                OleDbCommand insertCmd = new OleDbCommand(strSql2, conn);
                insertCmd.Parameters.AddWithValue("@siteiid", iSid);
                insertCmd.Parameters.AddWithValue("@Latitude", dLat);
                insertCmd.Parameters.AddWithValue("@Longitude", dLong);
                insertCmd.Parameters.AddWithValue("@description", iDesc);
                SuccessFullyCnvrtd += insertCmd.ExecuteNonQuery();
            }
        }

		/// <summary>
		/// Occurs when this command is created
		/// </summary>
		/// <param name="hook">Instance of the application</param>
		public override void OnCreate(object hook)
		{
            // OnClick uses m_app without checking it, so the command works only when the hook was
            // an ArcMap application.
            if (hook != null)
            {
                if (hook is IMxApplication)
                {
                    m_app = (IApplication)hook;
                }
            }
		}

		/// <summary>
		/// The command is always enabled
		/// </summary>
		public override bool Enabled
		{
			get
			{
                return true;
			}
		}
        #endregion
    }
}
