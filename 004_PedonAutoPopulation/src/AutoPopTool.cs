/*
 * Autopopulates one pedon at the map point under a mouse click. OnMouseDown converts the click to
 * a map point and wraps it in a one-point multipoint. It then shows the ID dialog, loaded from the
 * Pedon PC path in the extension's preferences, and checks the entered pedon ID against that
 * database before calling the autopopulator. Errors are shown in a message box.
 */
using System;
using System.Collections;
using System.Data.OleDb;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Geometry;
using EditToolbar;

namespace PedonAutoPopulation
{
	/// <summary>
	/// Autopopulates the pedon at the point the user clicks on the map, with the IDs and mode asked
	/// for as the GPS command asks.
	/// </summary>
	[Guid("6b391a44-c3b8-4e0f-911d-421899b202a1")]
	[ProgId("PedonAutoPopulation.AutoPopTool")]
	public class AutoPopTool : BaseTool
	{
		IApplication m_app;
		AutoPopulator autopop = new AutoPopulator();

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

		public AutoPopTool()
		{
			base.m_category = "Pedon";
			base.m_caption = "Autopopulate tool";
			base.m_message = "Autopopulate a pedon at the point clicked on the map";
			base.m_toolTip = "Autopopulate a pedon at the point clicked on the map";
			base.m_name = "Pedon_Autopopulate tool";
		}

		public override void OnCreate(object hook)
		{
			if (hook is IMxApplication)
				m_app = (IApplication)hook;
		}

		public override void OnMouseDown(int Button, int Shift, int X, int Y)
		{
			// Created outside the try so the catch can close it.
			OleDbConnection conn = new OleDbConnection();
			try
			{
				IMxDocument mxDoc = (IMxDocument)m_app.Document;
				// X and Y are screen pixels; the display transformation turns them into map
				// coordinates.
				IPoint point = mxDoc.ActiveView.ScreenDisplay.DisplayTransformation.ToMapPoint(X, Y);
				IMultipoint points = new MultipointClass();
				points.SpatialReference = point.SpatialReference;
				object missing = Type.Missing;
				((IPointCollection)points).AddPoint(point, ref missing, ref missing);

				// The extension is found by name; its preferences supply the Pedon PC path used by
				// the dialog and by the connection.
				DEPrefs dps = ((DigitalEditingExtension)m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit")).GetPreferencesObject();
				UserSiteIDInput dlg = new UserSiteIDInput(dps.PedonPCPath);
				if (dlg.ShowDialog() == DialogResult.OK)
				{
					// As in the GPS command: a new pedon ID must not exist yet, an updated one must.
					conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data source= " + dps.PedonPCPath;
					conn.Open();
					// The connection is open only for this one lookup.
					bool found = AutoPopCommand.PedonIDFound(conn, dlg.upedonid);
					conn.Close();
					// For example, in new mode (updatemode false) an ID that is found (true)
					// differs, so the run aborts with the "already exists" message.
					if (found != dlg.updatemode)
						MessageBox.Show(found ? "The user pedon id you specified already exists. Aborting." : "The user pedon id you specified could not be found. Aborting.");
					else
					{
						// Lists of one entry each, matching the single point.
						ArrayList siteLst = new ArrayList();
						ArrayList pedonLst = new ArrayList();
						siteLst.Add(dlg.usiteid);
						pedonLst.Add(dlg.upedonid);
						autopop.SetAppRef(m_app);
						autopop.AutoPop(points, siteLst, pedonLst, mxDoc, dlg.updatemode, dlg.overwrite, dlg.coordsonly);
					}
				}
				dlg.Dispose();
			}
			catch (Exception err)
			{
				MessageBox.Show(err.Message + "\n" + err.StackTrace);
				// Closes the connection in case the exception came while it was open.
				conn.Close();
			}
		}
	}
}
