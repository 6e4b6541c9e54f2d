/*
 * Finds touching polygons that share the same MUSYM value and records each pair as an error in the
 * QC error list kept by the error inspector dock window. OnClick picks the features to check from
 * the window's area-of-interest mode and runs the editor's Explode command. It then walks the
 * map's selected features and calls CheckFeature for each qualifying polygon. CheckFeature
 * searches the feature class for matches and adds to doneOIDs, which OnClick reads to skip
 * partners already reported. When the run made the selection itself, that selection is cleared at
 * the end.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ADF.CATIDs;

using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Display;

namespace EditToolbar
{
	/// <summary>
	/// Summary description for QCFindCommonBoundaries.
	/// </summary>
	[Guid("ee74fa9f-9614-416c-819f-128f818c8b5c")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("EditToolbar.QCFindCommonBoundaries")]
	public class QCFindCommonBoundaries : BaseCommand
	{
		/// <summary>
		/// Set only by OnCreate when the hook is an ArcMap application; otherwise it stays null,
		/// and OnClick's first use throws into its catch.
		/// </summary>
		private IApplication m_app;

		#region COM Registration Function(s)
		[ComRegisterFunction(), ComVisible(false)]
			static void RegisterFunction(string regKey)
		{
			// Required for ArcGIS Component Category Registrar support
			MxCommands.Register(regKey);
		}

		[ComUnregisterFunction(), ComVisible(false)]
			static void UnregisterFunction(string regKey)
		{
			// Required for ArcGIS Component Category Registrar support
			MxCommands.Unregister(regKey);
		}
		#endregion
		public QCFindCommonBoundaries()
		{
			base.m_category = "DigitalEditing"; //localizable text 
			base.m_caption = "QC Find Common Soil Boundaries";  //localizable text 
			base.m_message = "Runs the Find Common Soil Boundaries quality control task.";  //localizable text
			base.m_toolTip = "Runs the Find Common Soil Boundaries quality control task.";  //localizable text
			base.m_name = "DigitalEditing_QC Find Common Soil Boundaries";   //unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")

			base.m_bitmap = new Bitmap(GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.qcFCB.bmp"));
		}

		#region Overridden Class Methods

		/// <summary>
		/// Occurs when this command is clicked
		/// </summary>
		public override void OnClick()
		{
			try
			{
				IMxDocument pDoc = (IMxDocument)m_app.Document;

				UID QCErrorInspectorUID = new UIDClass();
				QCErrorInspectorUID.Value = "EditToolbar.QCErrorInspectorWindow";
				IDockableWindowManager pDockMgr = (IDockableWindowManager)m_app;
				IDockableWindow pQCDockWin = pDockMgr.GetDockableWindow(QCErrorInspectorUID);


				// The error inspector window carries its QCItemList as UserData; it supplies the
				// AOI mode and receives the found errors.
				QCItemList qcitems = (QCItemList) pQCDockWin.UserData;

				//OIDs already reported as the other feature of a pair
				ArrayList doneOIDs = new ArrayList(); 
				object missing = Type.Missing;

				//Clear the selection in the ArcMap
				pDoc.FocusMap.ClearSelection(); 
                bool NothingSelected = false;

				IFeatureSelection pFeatSel;

                if (pDoc == null || pDoc.SelectedLayer == null)
                {
                    MessageBox.Show("You need to select a layer in the Table of Contents to process!");
                    return;
                }
                // When the map has no selection, which is the case right after the clear above,
                // every feature of the chosen layer is selected, and NothingSelected marks that
                // this run must clear it again.
                if (pDoc.FocusMap.SelectionCount == 0)
                {
                    NothingSelected = true;
                    pFeatSel = (IFeatureSelection)pDoc.SelectedLayer;
                    pFeatSel.SelectFeatures(null, esriSelectionResultEnum.esriSelectionResultNew, false);
                }

				IFeatureLayer currentFeatLayer;
				IFeatureSelection currentFeatSel;
				ISpatialFilter currentSpatialFilter;
				
				// Full extent keeps the select-all, SelectedFeatures reselects across the map by
				// the view extent, and VisibleExtent reselects only the chosen layer's features
				// that intersect the view extent.
				if (qcitems.AOIMode == QCAOIModes.FullExtent)
				{
					if (System.Windows.Forms.MessageBox.Show("Finding Common Soil Boundaries Error with Full Extent setting will take a long time to finish!\n Do you still want to process?", "Warning", MessageBoxButtons.YesNo, MessageBoxIcon.Warning, MessageBoxDefaultButton.Button1) == System.Windows.Forms.DialogResult.No)
					{
						// The select-all made above by this run is cleared again.
						if(NothingSelected == true)
							pDoc.FocusMap.ClearSelection();
						return;
					}
				}
				else if (qcitems.AOIMode == QCAOIModes.SelectedFeatures)
				{
					//clears out the selection intersected with the extent
					pDoc.FocusMap.ClearSelection(); 
					pDoc.FocusMap.SelectByShape(pDoc.ActiveView.Extent, null, false);
				}
				else if (qcitems.AOIMode == QCAOIModes.VisibleExtent)
				{
					currentFeatLayer = (IFeatureLayer) pDoc.SelectedLayer;
					currentFeatSel = (IFeatureSelection) currentFeatLayer;
					currentSpatialFilter = new SpatialFilterClass();
					currentSpatialFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects;
					currentSpatialFilter.Geometry = pDoc.ActiveView.Extent;

					// The visible extent is kept on the item list as the area the errors were
					// searched in.
					qcitems.AOIExtent = (IEnvelope)currentSpatialFilter.Geometry;
					currentFeatSel.Clear();
					currentFeatSel.SelectFeatures(currentSpatialFilter , esriSelectionResultEnum.esriSelectionResultNew , false);
					
				}
				
				//Get the enumerator of all the selected features in ArcMap
				IEnumFeature selectFeats = (IEnumFeature)pDoc.FocusMap.FeatureSelection;
				// The count covers every layer's selection, matching what the enumerator below
				// returns, so each Step moves the bar one feature toward its maximum.
				int TotalCounts = pDoc.FocusMap.SelectionCount;

				m_app.StatusBar.ShowProgressBar("Looking for common soil boundaries...", 0, TotalCounts, 1, true);
				m_app.StatusBar.ProgressBar.Position = 0;
				IEnumFeatureSetup enumFeatSetup = (IEnumFeatureSetup)selectFeats;
				enumFeatSetup.AllFields = true;


				// Earlier results of this task are removed first, so the count at the end reflects
				// this run alone.
				qcitems.RemoveAllItemsFromTask("Common Soil Boundaries");
				string reasonText = "Polygons both have MUSYM: ";
                UID explodeUID = new UIDClass();
			    explodeUID.Value = "esriEditor.ExplodeCommand";
                // If the command bars don't hold the Explode command, ci is null, and the
                // NullReferenceException ends the run in the catch below.
                ICommandItem ci = m_app.Document.CommandBars.Find(explodeUID,false ,false);
                ci.Execute();

				selectFeats.Reset();
				IFeature currentFeature = selectFeats.Next();
				string attrFieldName = "MUSYM";

				while (currentFeature != null)
				{
					m_app.StatusBar.ProgressBar.Step();

					// Only polygons that carry a MUSYM field and were not already reported as the
					// partner of an earlier feature are checked. For example, when OID 5 touches
					// OID 9, the pair is logged while 5 is checked, and 9 is skipped when it is
					// reached.
					if(doneOIDs.IndexOf(currentFeature.OID) == -1 && currentFeature.Shape.GeometryType == esriGeometryType.esriGeometryPolygon && currentFeature.Fields.FindField(attrFieldName) != -1)
					{
						//Check the feature
						CheckFeature(currentFeature, qcitems, doneOIDs, attrFieldName, reasonText);
					}
                
					currentFeature = selectFeats.Next();
				}

				m_app.StatusBar.HideProgressBar();
				
				if(NothingSelected == true)
					pDoc.FocusMap.ClearSelection();

				// Errors are counted from the item table by task name, since CheckFeature adds
				// rows without returning a count.
				int numErrors =  qcitems.itemsTable.Select("[Task Name] = 'Common Soil Boundaries'").Length;
				if (numErrors > 0 )
					System.Windows.Forms.MessageBox.Show("Finished finding Common Soil Boundaries!\nFound " + numErrors.ToString() + " error(s).\nOpen the Error Inspector to find them!");
				else
					System.Windows.Forms.MessageBox.Show("No error found for Common Soil Boundaries!");
			}
			catch(Exception ex)
			{
				MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
			}
		}
		/// <summary>
		/// If m_Hook is not null, do whatever initialization is needed, otherwise cache the hook and use initialize later.
		/// </summary>
		/// <param name="hook">The hook.</param>
		public override void OnCreate(object hook)
		{
			if (hook != null)
			{
				if (hook is IMxApplication)
				{
					m_app = (IApplication)hook;//
				}
			}
		}
		
		/// <summary>
		/// Searches the whole feature class, not just the selection, for features with the same
		/// attribute value. Each one whose shape touches the current shape is reported and its OID
		/// is added to doneOIDs.
		/// </summary>
		private void CheckFeature(IFeature currentFeature, QCItemList items, ArrayList doneOIDs, string attrFieldName, string reasonText)
		{
			string valueString = currentFeature.get_Value(currentFeature.Fields.FindField(attrFieldName)).ToString();
		
			// An empty value is never compared, so blank MUSYM polygons produce no errors.
			if (valueString != "")
			{
				IQueryFilter qfilter = new QueryFilterClass();
				qfilter.AddField(attrFieldName);
				qfilter.AddField(((IFeatureClass)currentFeature.Class).ShapeFieldName);
				
				// String values are quoted with apostrophes doubled, so O'Neil becomes 'O''Neil'.
				// Other field types are written bare, for example MUSYM = 12.
				if(currentFeature.Fields.get_Field(currentFeature.Fields.FindField(attrFieldName)).Type == esriFieldType.esriFieldTypeString)
					qfilter.WhereClause = attrFieldName + " = '"+ valueString.Replace("'", "''") + "'";
				else
					qfilter.WhereClause = attrFieldName + " = "+ valueString;
				
				
				IFeatureClass currentFeatClass = (IFeatureClass)currentFeature.Class;
				IRelationalOperator currentRelation = (IRelationalOperator)currentFeature.Shape;

				try
				{
					// With recycling off, each fetched feature is its own object, so otherFeature
					// stays valid after AddItem keeps a reference to it.
					IFeatureCursor currentCursor = currentFeatClass.Search(qfilter, false);

					if (currentCursor != null)
					{
						IFeature otherFeature = null;

						while ((otherFeature = currentCursor.NextFeature()) != null)
						{
							// The search also returns the current feature itself, since it has the
							// same value, so it is excluded by OID.
							if(otherFeature.OID != currentFeature.OID)
							{
								// Touches is true only when the boundaries meet and the interiors
								// do not overlap, so overlapping polygons with the same symbol are
								// not reported here.
								if(currentRelation.Touches(otherFeature.Shape) == true)
								{
									// The reason text ends with the shared value, for example
									// "Polygons both have MUSYM: Ap".
									items.AddItem("Common Soil Boundaries", reasonText + otherFeature.get_Value(otherFeature.Fields.FindField(attrFieldName)), currentFeature, otherFeature);
									doneOIDs.Add(otherFeature.OID);
								} 
							}
						}
					}

					// The cursor is released at once because a geodatabase cursor holds resources
					// until its COM object is freed; a managed cursor is left to the collector.
					if (System.Runtime.InteropServices.Marshal.IsComObject(currentCursor))
						System.Runtime.InteropServices.Marshal.ReleaseComObject(currentCursor);
				}
				catch(Exception ex)
				{
					// A failed search for one feature is reported, and the run goes on to the next
					// feature.
					MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
				}


			}
		}
		/// <summary>
		/// Indicates if this command is enabled
		/// </summary>
		public override bool Enabled
		{
			get
			{
				return m_enabled;
			}
		}
		#endregion
	}
}
