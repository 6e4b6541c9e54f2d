using System;
using System.Collections;
using System.Runtime.InteropServices;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.EditorExt;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.esriSystem;
using System.Windows.Forms;

namespace EditToolbar {
	#region GPS Toolbar
	/// <summary>
	/// Summary description for TEGPSToolbar.
	/// </summary>
	[Guid("7f0db65c-4612-4680-96bd-6d0d3dfebf5e")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("EditToolbar.TEGPSToolbar")]
	public class TEGPSToolbar : IToolBarDef {
		#region Component Category Registration

		[ComRegisterFunction()]
		private static void Reg(string regKey) {
			MxCommandBars.Register(regKey);
		}
		[ComUnregisterFunction()]
		private static void Unreg(string regKey) {
			MxCommandBars.Unregister(regKey);
		}

		#endregion
		private ArrayList	currentTools=null;

		#region Constructor
		/// <summary>
		/// Implementation class of the ESRI.ArcGIS.SystemUI.IToolBarDef interface. 
		/// </summary>
		public TEGPSToolbar()
		{
		}
		#endregion
		
		#region Implementation of ESRI.ArcGIS.SystemUI.IToolBarDef
		
		/// <summary>
		/// Allow for changing the toolbar content
		/// </summary>
		/// <param name="pos">Current index of tool to retrieve</param>
		/// <param name="itemDef">Container of tool structure</param>
		public void GetItemInfo(int pos,IItemDef itemDef) {
			// The loadout is fetched once and cached for the life of this object, so a later
			// loadout change is not picked up here; the host may call this before or after
			// ItemCount, so both load it.
			if(currentTools==null){
				ToolbarConfigurator tc = ToolbarConfigurator.GetToolbarConfigurator();
				DigitalEditingExtension de = tc.DEext;
				// This name must match the loadout key exactly, and it is the same string as
				// Caption.
				currentTools = de.GetCurrentLoadout("SRITB - GPS Toolbar");
			} //	if

			// Throws if pos is outside the loadout or the entry is not an ItemDef; pos must stay
			// below the count ItemCount returned.
			itemDef.ID=((ItemDef)currentTools[pos]).ID;		
			itemDef.Group=((ItemDef)currentTools[pos]).Group;	
			itemDef.SubType=((ItemDef)currentTools[pos]).SubType;
		}	

		/// <summary>
		/// Name of the toolbar as it appears on the toolbar menu
		/// </summary>
		public string Caption {
			get {return "SRITB - GPS Toolbar";}
		}
		/// <summary>
		/// Unique identifier of the toolbar. Spaces are not allowed in this name.
		/// </summary>
		public string Name {
			get {return "TEGPSToolbar";}
		}
		/// <summary>
		/// Total number of items on the toolbar, including separators
		/// </summary>
		public int ItemCount {
			// Loads the same loadout as GetItemInfo so the count and the items come from one list.
			get {
				if(currentTools==null){
					ToolbarConfigurator tc = ToolbarConfigurator.GetToolbarConfigurator();
					DigitalEditingExtension de = tc.DEext;
					currentTools = de.GetCurrentLoadout("SRITB - GPS Toolbar");			
				} //	if
				
				return currentTools.Count;
			}
		}
		#endregion
	}
	
	#endregion
	
	#region Edit Toolbar
	/// <summary>
	/// Summary description for TEEditToolbar.
	/// </summary>
	[Guid("765309e9-77b0-43fc-a87e-492b01be669f")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("EditToolbar.TEEditToolbar")]
	public class TEEditToolbar : IToolBarDef {
		#region Component Category Registration

		[ComRegisterFunction()]
		private static void Reg(string regKey) {
			MxCommandBars.Register(regKey);
		}
		[ComUnregisterFunction()]
		private static void Unreg(string regKey) {
			MxCommandBars.Unregister(regKey);
		}
		#endregion
		
		private ArrayList	currentTools=null;
		
		#region Constructor
		/// <summary>
		/// Implementation class of the ESRI.ArcGIS.SystemUI.IToolBarDef interface. 
		/// </summary>
		public TEEditToolbar()
		{
		}
		#endregion
		
		#region Implementation of ESRI.ArcGIS.SystemUI.IToolBarDef
		
		/// <summary>
		/// Allow for dyamic toolbar
		/// </summary>
		/// <param name="pos"></param>
		/// <param name="itemDef"></param>
		public void GetItemInfo(int pos,IItemDef itemDef) {
			// The loadout is fetched once and cached for the life of this object, so a later
			// loadout change is not picked up here.
			if(currentTools==null){
				ToolbarConfigurator tc = ToolbarConfigurator.GetToolbarConfigurator();
				DigitalEditingExtension de = tc.DEext;
				// This name must match the loadout key exactly, and it is the same string as
				// Caption.
				currentTools = de.GetCurrentLoadout("SRITB - Edit Toolbar");
			} //	if

			// Throws if pos is outside the loadout or the entry is not an ItemDef.
			itemDef.ID=((ItemDef)currentTools[pos]).ID;		
			itemDef.Group=((ItemDef)currentTools[pos]).Group;	
			itemDef.SubType=((ItemDef)currentTools[pos]).SubType;
		}	
		
		
		/// <summary>
		/// Name of the toolbar as it appears on the toolbar menu
		/// </summary>
		public string Caption {
			get {return "SRITB - Edit Toolbar";}
		}
		/// <summary>
		/// Unique identifier of the toolbar. Spaces are not allowed in this name.
		/// </summary>
		public string Name {
			get {return "TEEditToolbar";}
		}
		/// <summary>
		/// Total number of items on the toolbar, including separators
		/// </summary>
		public int ItemCount {
			get {
				if(currentTools==null){
					ToolbarConfigurator tc = ToolbarConfigurator.GetToolbarConfigurator();
					DigitalEditingExtension de = tc.DEext;
					currentTools = de.GetCurrentLoadout("SRITB - Edit Toolbar");			
				} //	if
				
				return currentTools.Count;
			}
		}
		#endregion
	}
	#endregion

	#region QCFindMinimumSizePolygons
	/// <summary>
	/// Runs the Find Minimum Size Polygons quality control task.
	/// </summary>
	[ComVisible(true)] //If you are building a managed assembly that will be loaded

	//into VBA or other non .NET environments, add the ComVisible(true) option

	//to allow them to sink events.
	[Guid("C7032908-8A94-431c-81F6-5567058417B9")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("EditToolbar.QCFindMinimumSizePolygons")]
	public class QCFindMinimumSizePolygons : BaseCommand
	{
		/// <summary>
		/// Stays null unless OnCreate received an IMxApplication hook; while it is null, OnClick
		/// fails on its first use.
		/// </summary>
		private IApplication m_app;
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

		public QCFindMinimumSizePolygons()
		{
			base.m_category = "DigitalEditing"; //localizable text
			base.m_caption = "QC Find Minimum Size Polygons";	//localizable text
			base.m_message = "Runs the Find Minimum Size Polygons quality control task.";	//localizable text
			base.m_toolTip = "Runs the Find Minimum Size Polygons quality control task.";	//localizable text
			base.m_name = "DigitalEditing_QC Find Minimum Size Polygons";   //unique id, non-localizable (e.g. "MyCategory_ArcMapCommand")
			base.m_bitmap = new System.Drawing.Bitmap(GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.qcmin.bmp"));
		}

		public override void OnClick()
		{
			try
			{
				//Get the current map
				IMxDocument mxdoc = (IMxDocument)m_app.Document;

				//get the qc error inspector
				UID dockWinID = new UIDClass();
				dockWinID.Value = "EditToolbar.QCErrorInspectorWindow";
				IDockableWindowManager dockWinMgr = (IDockableWindowManager)(m_app);
				IDockableWindow DockableWindow = dockWinMgr.GetDockableWindow(dockWinID);
				// The dockable window's UserData must be the QCItemList, or this cast throws into
				// the catch below.
				QCItemList QCErrorList = (QCItemList)DockableWindow.UserData;

				// The map selection is cleared before every run, so any selection the user made is
				// discarded.
				mxdoc.FocusMap.ClearSelection();
				bool EmptySelection = false;

				//check that a layer is selected in the Table of Contents
				if (mxdoc == null || mxdoc.SelectedLayer == null)
				{
					MessageBox.Show("You need to select a layer in the Table of Contents to process!");
					return;
				}

				// UserDrawnExtent has no branch here, so it falls through to the empty-selection
				// check below.
				if (QCErrorList.AOIMode == QCAOIModes.FullExtent)
				{
					if (MessageBox.Show("Finding Minimum Size Polygons Error with Full Extent setting will take a long time to finish!\n" + 
						" Do you still want to process?","Warning",MessageBoxButtons.YesNo,MessageBoxIcon.Exclamation,MessageBoxDefaultButton.Button1) == DialogResult.No)
						return;
				}
				else if (QCErrorList.AOIMode == QCAOIModes.SelectedFeatures)
				{
					mxdoc.FocusMap.ClearSelection();
					IFeatureSelection FeatSel = (IFeatureSelection)mxdoc.SelectedLayer;
					// The area of interest is the extent of the features selected for it.
					ISpatialFilter aoiFilter = new SpatialFilterClass();
					aoiFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects;
					aoiFilter.Geometry = QCErrorList.AOIExtent;
					FeatSel.SelectFeatures(aoiFilter,esriSelectionResultEnum.esriSelectionResultNew,false);
				}
				else if (QCErrorList.AOIMode == QCAOIModes.VisibleExtent)
				{
					// select by the extent first!
					IFeatureLayer featLayer = (IFeatureLayer)mxdoc.SelectedLayer;
					IFeatureSelection featSel = (IFeatureSelection)featLayer;
					ISpatialFilter sFilter = new SpatialFilterClass();
					sFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects;
					sFilter.Geometry = mxdoc.ActiveView.Extent;
					// The view extent is stored on the error list as the area of interest for this
					// run.
					QCErrorList.AOIExtent = (IEnvelope)sFilter.Geometry;
					featSel.Clear();
					featSel.SelectFeatures(sFilter,  esriSelectionResultEnum.esriSelectionResultNew,false);
				}

				//if nothing is selected, process all features of the layer
				if (mxdoc.FocusMap.SelectionCount == 0)
				{
					EmptySelection = true; //processing all
					IFeatureSelection FeatSel = (IFeatureSelection)mxdoc.SelectedLayer;
					FeatSel.SelectFeatures(null,esriSelectionResultEnum.esriSelectionResultNew,false);
				}
				// Walks the selection of every layer in the focus map, not only the layer chosen
				// in the Table of Contents.
				IEnumFeature EnumFeatMinPolys = (IEnumFeature)mxdoc.FocusMap.FeatureSelection;
				IEnumFeatureSetup EnumFeatSetUp = (IEnumFeatureSetup)EnumFeatMinPolys; 
				EnumFeatSetUp.AllFields=true;

				MinimumSizePolygonDialog minPolyDlg = new MinimumSizePolygonDialog();
				if (minPolyDlg.ShowDialog() == DialogResult.OK)
				{
					// Earlier results of this task are removed only after the user confirms the
					// dialog, so cancelling keeps them.
					QCErrorList.RemoveAllItemsFromTask("Minimum Size Polygons"); 
					double minSizeSqMeters = minPolyDlg.minSizeSqMeters;
					string Description = "Smaller than " + minPolyDlg.textualDescription;

					ISpatialReferenceFactory2 srFactory = new SpatialReferenceEnvironmentClass() as ISpatialReferenceFactory2;  
		
					EnumFeatMinPolys.Reset();
					IFeature polyOfInterest = EnumFeatMinPolys.Next();
					while (polyOfInterest != null)
					{
						if (polyOfInterest.Shape.GeometryType == esriGeometryType.esriGeometryPolygon)
						{
							#region Compute Area of Polygon
							IArea polyArea;
							// handle case where polygon is using UTM or degrees of lat lon (NAD83)
							if (polyOfInterest.Shape.SpatialReference.Name.IndexOf("UTM") == -1)
							{
								// For True Area we need to project to a common projection.
								// Here we use the NAD83 UTM zone that contains the polygon's centroid
								IGeometry geom = polyOfInterest.ShapeCopy;
								geom.Project(srFactory.CreateGeographicCoordinateSystem((int)esriSRGeoCSType.esriSRGeoCS_NAD83));                      
								// Zones are 6 degrees wide from -180; for example, a centroid
								// longitude of -75 gives ceil(105 / 6) = 18.
								int utmZone = (int)Math.Ceiling((((IArea)geom).Centroid.X + 180)/6);
								// NAD83 / UTM zone N has the factory code 26900 + N
								geom.Project(srFactory.CreateProjectedCoordinateSystem(26900 + utmZone));   
								polyArea = (IArea)geom;
							}
							else
							{
								polyArea = (IArea)polyOfInterest.Shape;
							}
							#endregion

							// minSizeSqMeters is compared with the layer's own units in the UTM
							// branch, so that layer must be in metres.
							if (polyArea.Area < minSizeSqMeters)
							{
								QCErrorList.AddItem("Minimum Size Polygons",Description,polyOfInterest);
							}
						}
						polyOfInterest = EnumFeatMinPolys.Next();
					}
				}

				if (EmptySelection == true)
					mxdoc.FocusMap.ClearSelection();

				int NumErrors = QCErrorList.itemsTable.Select("[Task Name] = 'Minimum Size Polygons'").Length;
				if (NumErrors > 0)
				{
					MessageBox.Show("Finished finding Minimum Size Polygons!\nFound " + NumErrors.ToString() + " error(s).\nOpen the Error Inspector to find them!");
				}
				else
				{
					MessageBox.Show("No error found for Minimum Size Polygons!");
				}
			}
			catch (Exception ex)
			{
				// Any failure, including a null window, error list or layer, is shown to the user
				// instead of being thrown to the host.
				System.Windows.Forms.MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
			}
		}

		public override void OnCreate(object hook)
		{
			// The command keeps the application only when it is loaded in ArcMap.
			if (hook != null)
			{
				if (hook is IMxApplication)
					m_app = (IApplication)hook;
			}
		}

		public override bool Enabled
		{
			get
			{
				return m_enabled;
			}
		}
	}

	#endregion
}
