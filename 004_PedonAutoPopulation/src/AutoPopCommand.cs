/*
 * Adds an ArcMap command that takes one GPS reading and passes it to AutoPopulator, along with a
 * user site id and user pedon id typed into a dialog, to fill in a new or existing pedon record.
 * OnClick gets the database path from the editing extension's preferences and opens that Access
 * database over OLE DB. It then waits briefly for a fix with valid altitude, puts the position
 * into a one-point WGS84 multipoint, and checks the pedon id against the pedon table. In
 * new-record mode it also adds a point feature to the first "_dp" layer before calling AutoPop.
 * OnCreate must have stored the application first, because OnClick uses it throughout.
 */
using System;
using System.Drawing;
using System.Data.OleDb;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Collections;

using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.esriSystem;
using EditToolbar;

namespace PedonAutoPopulation
{
	/// <summary>
	/// Summary description for AutoPopCommand.
	/// </summary>
	[Guid("487bf77b-619d-44aa-8d90-e2ae94a4fd9b")]
	[ProgId("PedonAutoPopulation.AutoPopCommand")]
	public class AutoPopCommand : BaseCommand
	{
        /// <summary>
        /// Set by OnCreate only when the hook is an ArcMap application; OnClick uses it without
        /// checking for null.
        /// </summary>
        IApplication m_app;
        IRealTimeFeedManager m_feedMgr;
        /// <summary>
        /// One AutoPopulator lasts as long as the command and is given the application reference on
        /// each click, before AutoPop is called.
        /// </summary>
        AutoPopulator autopop;
        /// <summary>
        /// Counts position updates that had no valid altitude since the last valid one;
        /// PositionUpdate increments it and resets it to zero.
        /// </summary>
        int countsincelastaltitude;

		#region COM Registration Function(s)
		/// <summary>
		/// These COM hooks register the command in the ArcMap command category, so toolbars can
		/// list it by its ProgId.
		/// </summary>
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
		public AutoPopCommand()
		{
			base.m_category = "Pedon"; //localizable text 
			base.m_caption = "Autopopulate GPS";  //localizable text
			base.m_message = "Autopopulate new pedon from current GPS position";  //localizable text
			base.m_toolTip = "Autopopulate new pedon from current GPS position";  //localizable text 
			base.m_name = "Pedon_Autopopulate GPS";   //unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

			autopop = new AutoPopulator();
            countsincelastaltitude = 0;

            base.m_bitmap = new Bitmap(GetType().Assembly.GetManifestResourceStream("PedonAutoPopulation.gpsicon.bmp"));
		}

        /// <summary>
        /// Names the feature field that receives the user pedon id when OnClick creates the point
        /// feature; on a layer without this field, that value is simply not written.
        /// </summary>
        public static string GetAttributeDestination()
        {
            return "user_pedon_id";
        }

        /// <summary>
        /// Counts pedon rows whose upedonid equals the given value, passed as an OLE DB positional
        /// parameter; a null id is sent as an empty string. Any count above zero returns true, so
        /// new mode needs false and update mode needs true from the same check. The connection must
        /// already be open.
        /// </summary>
        internal static bool PedonIDFound(OleDbConnection conn, object upedonid)
        {
            OleDbCommand chkIds = new OleDbCommand("SELECT COUNT(peiid) FROM pedon WHERE upedonid = ?", conn);
            chkIds.Parameters.AddWithValue("@upedonid", upedonid ?? string.Empty);
            return (int)chkIds.ExecuteScalar() > 0;
        }

        /// <summary>
        /// A reading without valid altitude only increments the counter. The next valid reading
        /// shows the count and the altitude, then resets the counter to zero.
        /// </summary>
        private void PositionUpdate(ref esriGpsPositionInfo pos, bool estimated)
        {
            if (pos.altitudeValid == 0)
            {
                countsincelastaltitude++;
                return;
            }
            MessageBox.Show("Count since last valid altitude: " + countsincelastaltitude.ToString() + "\n" + pos.altitude.ToString());
            countsincelastaltitude = 0;
        }

        

		#region Overriden Class Methods

        /// <summary>
		/// Occurs when this command is clicked
		/// </summary>
        public override void OnClick()
        {
            // Created outside the try so that both the normal path and the outer catch can close
            // it; if Open fails, cont becomes false and only Close runs afterwards.
            OleDbConnection conn = new OleDbConnection();
            try
            {
                bool cont = true;
                
                //create connection string
                IExtension ipedonPCExt = m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit");
                DigitalEditingExtension dePCExt = (DigitalEditingExtension)ipedonPCExt;
                EditToolbar.DEPrefs dps = dePCExt.GetPreferencesObject();

                autopop.SetAppRef(m_app);

                // The Access database path comes from the editing extension's preferences, so a
                // wrong or empty path shows up as the Open failure just below.
                conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data source= " + dps.PedonPCPath;

                try
                {
                    conn.Open();
                }
                catch (System.Exception e)
                {
                    System.Windows.Forms.MessageBox.Show("Failed to connect to the Pedon PC database. Please use the SRITB Preferences Dialog to set the location of your Pedon PC.\n" + e.Message);
                    cont = false;
                }

                if (cont)
                {
                    //create wgs84 coordinate system spatial reference to use as the destination point's sr
                    ISpatialReferenceFactory2 specRefFact = new SpatialReferenceEnvironmentClass();
                    // AutoPop receives this WGS84 multipoint as its geometry; it ends up holding
                    // the single GPS point.
                    IMultipoint pointlist = new MultipointClass();
                    pointlist.SpatialReference = specRefFact.CreateGeographicCoordinateSystem((int)esriSRGeoCSType.esriSRGeoCS_WGS1984);
                    IPointCollection ptcol = (IPointCollection)pointlist;
                    object Missing = Type.Missing;

                    //initialize the real time feed manager
                    IGpsExtension gpsExt = (IGpsExtension)m_app.FindExtensionByName("GPS Extension");
                    m_feedMgr = gpsExt.RealTimeFeedManager;
                    IMxDocument mxDoc = (IMxDocument)m_app.Document;
                    m_feedMgr.Map = mxDoc.FocusMap;

                    IRealTimeFeed feed = m_feedMgr.RealTimeFeed;
                    feed.CurrentPosition.ToString();

                    // The feed is read only when its status is receiving; any other status goes to
                    // the GPS connection message, and no feature or record is created.
                    if (feed.Status == esriGpsConnectionStatus.esriGpsConnectionStatusReceiving)
                    {
                        IPoint newPoint = new PointClass();
                        newPoint.SpatialReference = m_feedMgr.RealTimeFeed.SpatialReference;

                        DateTime start = DateTime.Now;
                        // With 250 ms sleeps and a 2.2 s limit, the loop runs at most about 9
                        // times (at 0, 250 and so on up to 2000 ms). If altitude never becomes
                        // valid, the current position is used anyway.
                        TimeSpan timetorun = new TimeSpan(0, 0, 0, 0, 2200); //2200 msecs = 2.2secs

                        int i = 0;
                        while (feed.CurrentPosition.altitudeValid == 0 && DateTime.Now - start < timetorun)
                        {
                            feed.CurrentPosition.altitude.ToString();
                            i++;
                            System.Threading.Thread.Sleep(250);
                        }
                        MessageBox.Show(feed.CurrentPosition.altitude.ToString() + "\n" + i.ToString());

                        // X gets longitude and Y latitude in the feed's spatial reference; the
                        // point is then projected to WGS84 to match the multipoint.
                        newPoint.PutCoords(feed.CurrentPosition.longitude, feed.CurrentPosition.latitude);
                        newPoint.Project(specRefFact.CreateGeographicCoordinateSystem((int)esriSRGeoCSType.esriSRGeoCS_WGS1984));
                        
                        ptcol.AddPoint(newPoint, ref Missing, ref Missing);

                        //get dp layer if it exists
                        UID uidFeatureLayers = new UID();
                        uidFeatureLayers.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"; //guid for Feature Layers

                        IFeatureLayer dpLayer = null;
                        IEnumLayer layersEnum = mxDoc.FocusMap.get_Layers(uidFeatureLayers, true);
                        // Walks the feature layers of the focus map, including those inside group
                        // layers, and keeps the first whose name contains "_dp"; setting pLayer to
                        // null after a match ends the loop. If no layer matches, dpLayer stays
                        // null and no feature is created.
                        IFeatureLayer pLayer = (IFeatureLayer)layersEnum.Next();

                        while (pLayer != null)
                        {
                            if (pLayer.Name.IndexOf("_dp") != -1)
                            {
                                dpLayer = pLayer;
                                pLayer = null;
                            }
                            else
                            {
                                pLayer = (IFeatureLayer)layersEnum.Next();
                            }
                        }

                        // prompt for user pedon ID
                        ArrayList siteLst = new ArrayList();
                        ArrayList pedonLst = new ArrayList();
                        UserSiteIDInput dlg = new UserSiteIDInput(dps.PedonPCPath);
                        if (dlg.ShowDialog() == DialogResult.OK)
                        {
                            bool updatemode = dlg.updatemode;
                            bool overwrite = dlg.overwrite;
                            bool coordsonly = dlg.coordsonly; //not used in this method, but needed for AutoPop

                            siteLst.Add(dlg.usiteid);
                            pedonLst.Add(dlg.upedonid); //currently just accepts input from the dialog

                            // Checked once, before the mode split: new mode needs the id to be
                            // absent and update mode needs it present. A mismatch either way sets
                            // cont to false, so AutoPop is skipped.
                            bool foundDup = PedonIDFound(conn, pedonLst[0]);

                            if (!updatemode)
                            {
                                if (foundDup)
                                {
                                    cont = false;
                                    MessageBox.Show("The user pedon id you specified already exists. Aborting.");
                                }
                                else
                                {
                                    if (dpLayer != null)
                                    {
                                        if (cont)
                                        {
                                            string fldname = GetAttributeDestination();

                                            // The new feature takes the GPS point as its shape.
                                            // The pedon and site ids go only into fields the layer
                                            // has, since FindField returns -1 for a missing field.
                                            IFeature newFeature = dpLayer.FeatureClass.CreateFeature();
                                            newFeature.Shape = newPoint;
                                            if (newFeature.Fields.FindField(fldname) != -1)
                                            {
                                                newFeature.set_Value(newFeature.Fields.FindField(fldname), pedonLst[0]);
                                            }
                                            if (newFeature.Fields.FindField("user_site_id") != -1)
                                            {
                                                newFeature.set_Value(newFeature.Fields.FindField("user_site_id"), siteLst[0]);
                                            }
                                            newFeature.Store();

                                            // Invalidating the new feature's area on the screen
                                            // display makes the map redraw with the point shown.
                                            IInvalidArea area = new InvalidAreaClass();
                                            area.Display = mxDoc.ActiveView.ScreenDisplay;
                                            area.Add(newFeature);
                                            area.Invalidate(0);
                                        }
                                    }
                                }
                            }
                            else
                            {
                                if (!foundDup)
                                {
                                    cont = false;
                                    MessageBox.Show("The user pedon id you specified could not be found. Aborting.");
                                }
                            }

                            try
                            {
                                if (cont)
                                {
                                    // Runs for a new id after its feature is stored, or for an
                                    // existing id in update mode. Exceptions from AutoPop are
                                    // shown as a message and stay here, so the connection is still
                                    // closed below.
                                    autopop.AutoPop(ptcol as IGeometry, siteLst, pedonLst, (IMxDocument)m_app.Document, updatemode, overwrite, coordsonly);
                                }
                            }
                            catch (Exception err)
                            {
                                MessageBox.Show(err.Message);
                            }
                        }
                        dlg.Dispose();
                    }
                    else
                    {
                        MessageBox.Show("There was a problem connecting to your GPS. Please use the GPS toolbar to verify your connection settings.");
                    }
                }
                conn.Close();
            }
            catch (System.Exception err)
            {
                // Any other failure, such as a missing extension or a failed cast, is shown with
                // its stack trace, and the connection is closed.
                MessageBox.Show(err.Message + "\n" + err.StackTrace);
                conn.Close();
            }
        }


		/// <summary>
		/// Occurs when this command is created
		/// </summary>
		/// <param name="hook">Instance of the application</param>
		public override void OnCreate(object hook)
		{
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
