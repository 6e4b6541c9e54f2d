/*
 * Gathers the selected points of one point layer, with a site ID and a pedon ID for each, and
 * hands them to the shared autopopulator as new pedons. OnClick picks the first point layer that
 * has a selection and asks the user which attribute holds the site IDs. It then walks that layer's
 * selection, building a multipoint alongside two lists that stay in step with it. Any exception is
 * caught and shown in a message box.
 */
using System;
using System.Collections;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.esriSystem;

namespace PedonAutoPopulation
{
	/// <summary>
	/// Autopopulates a new site and pedon for each selected point of the first point layer that has a
	/// selection. The user picks the field that holds the user site IDs; the user pedon ID is the
	/// point's user pedon ID field where the layer has one, else its user site ID.
	/// </summary>
	[Guid("941d0a02-a386-4605-aa9e-5cfa301c17a1")]
	[ProgId("PedonAutoPopulation.AutoPopSelected")]
	public class AutoPopSelected : BaseCommand
	{
		/// <summary>
		/// Set in OnCreate only when the hook is the ArcMap application.
		/// </summary>
		IApplication m_app;
		AutoPopulator autopop = new AutoPopulator();

		#region COM Registration Function(s)
		/// <summary>
		/// COM registration adds the command to the ArcMap command category; unregistration removes
		/// it.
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

		public AutoPopSelected()
		{
			base.m_category = "Pedon";
			base.m_caption = "Autopopulate selected points";
			base.m_message = "Autopopulate a new pedon for each selected point";
			base.m_toolTip = "Autopopulate a new pedon for each selected point";
			base.m_name = "Pedon_Autopopulate selected points";
		}

		public override void OnCreate(object hook)
		{
			if (hook is IMxApplication)
				m_app = (IApplication)hook;
		}

		public override void OnClick()
		{
			try
			{
				IMxDocument mxDoc = (IMxDocument)m_app.Document;
				UID uidFeatureLayers = new UIDClass();
				uidFeatureLayers.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}";
				// The UID limits which layers are enumerated; true also searches inside group
				// layers.
				IEnumLayer layersEnum = mxDoc.FocusMap.get_Layers(uidFeatureLayers, true);
				IFeatureLayer layer = (IFeatureLayer)layersEnum.Next();
				// Map order decides: the first point layer with a non-empty selection is used, and
				// any later layer's selection is ignored.
				while (layer != null && (layer.FeatureClass.ShapeType != esriGeometryType.esriGeometryPoint || ((IFeatureSelection)layer).SelectionSet.Count == 0))
					layer = (IFeatureLayer)layersEnum.Next();
				if (layer == null)
				{
					MessageBox.Show("Select one or more points to autopopulate.");
					return;
				}

				IFields fields = layer.FeatureClass.Fields;
				Hashtable fieldList = new Hashtable();
				// Each field except geometry is offered, mapped by name to its index, so the
				// dialog can return the index directly.
				for (int i = 0; i < fields.FieldCount; i++)
					if (fields.get_Field(i).Type != esriFieldType.esriFieldTypeGeometry)
						fieldList.Add(fields.get_Field(i).Name, i);
				SelectAttributeFieldDialog dlg = new SelectAttributeFieldDialog(fieldList);
				bool ok = dlg.ShowDialog() == DialogResult.OK;
				// The index is read before Dispose; on Cancel it is read but never used.
				int siteField = dlg.GetFieldIndex();
				dlg.Dispose();
				if (!ok)
					return;
				// FindField gives -1 when the layer has no such field; the loop then takes the
				// site field for both lists, so a point with site value S gets pedon ID S.
				int pedonField = fields.FindField(AutoPopCommand.GetAttributeDestination());

				IMultipoint points = new MultipointClass();
				IPointCollection ptcol = (IPointCollection)points;
				ArrayList siteLst = new ArrayList();
				ArrayList pedonLst = new ArrayList();
				object missing = Type.Missing;
				IEnumIDs ids = ((IFeatureSelection)layer).SelectionSet.IDs;
				// Next returns -1 once the selection is exhausted.
				for (int id = ids.Next(); id != -1; id = ids.Next())
				{
					IFeature feature = layer.FeatureClass.GetFeature(id);
					// Reassigned for each feature, so the multipoint ends up with the last
					// feature's spatial reference.
					points.SpatialReference = feature.Shape.SpatialReference;
					ptcol.AddPoint((IPoint)feature.Shape, ref missing, ref missing);
					// Entry k of each list belongs to point k of the multipoint.
					siteLst.Add(feature.get_Value(siteField));
					pedonLst.Add(feature.get_Value(pedonField == -1 ? siteField : pedonField));
				}

				autopop.SetAppRef(m_app);
				// The three false flags ask for new pedons: not update mode, no overwrite, not
				// coordinates only.
				autopop.AutoPop(points, siteLst, pedonLst, mxDoc, false, false, false);
			}
			catch (Exception err)
			{
				MessageBox.Show(err.Message + "\n" + err.StackTrace);
			}
		}
	}
}
