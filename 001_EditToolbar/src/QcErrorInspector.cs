/*
 * Shows the quality-control items of a QCItemList's itemsTable in a read-only DataGrid, with a
 * combo box that filters the table's default view by task name. A mouse-down on a grid row records
 * the table index of the hit row in currentRow. Every context-menu handler then acts on that row's
 * one or two features: zoom, pan, select, export to a shapefile, or a task-specific edit such as a
 * merge, an attribute edit or a symbol replacement. Edit actions first get an edit session in the
 * feature's workspace through StartEditSession, and successful merges remove the item from the
 * list. Each RowChanged on the table refreshes the grid and rebuilds the combo box's task list.
 */
using System;
using System.Collections;
using System.Data;

using System.Windows.Forms;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.EditorExt;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.DataSourcesFile;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.SystemUI;
using ESRI.ArcGIS.GeoDatabaseUI;

namespace EditToolbar {
    /// <summary>
    /// Summary description for QCErrorInspector.
    /// </summary>
    public class QCErrorInspector : System.Windows.Forms.Form {
        private System.Windows.Forms.DataGrid dataGrid1;
        private System.ComponentModel.Container components;
        /// <summary>
        /// Holds the table behind the grid, the application reference (m_app) and GetFeatureAt(row,
        /// n), which returns the first or second feature of the item in that table row.
        /// </summary>
        private QCItemList itemsList;
        private System.Windows.Forms.ContextMenu contextMenu1;
        private System.Windows.Forms.MenuItem menuItemZoom;
        private System.Windows.Forms.MenuItem menuItemSaveShape;
        private System.Windows.Forms.MenuItem menuItemPan;
        private System.Windows.Forms.MenuItem menuItemMerge;
        /// <summary>
        /// The table's DefaultView, which the bound grid displays; grid row numbers index into this
        /// filtered view, not into itemsTable.Rows.
        /// </summary>
        private System.Data.DataView theView;
        private System.Windows.Forms.MenuItem menuItemSelect;
        private System.Windows.Forms.MenuItem menuItemQuickMerge;
        private System.Windows.Forms.MenuItem menuItemEditAttributes;
        private System.Windows.Forms.MenuItem menuItemSelectAndZoom;
        private System.Windows.Forms.MenuItem menuItemClearItem;
        private System.Windows.Forms.MenuItem menuItemClearAllItems;
        private System.Windows.Forms.MenuItem menuItemFlag;
        /// <summary>
        /// Index into itemsList.itemsTable.Rows, not into the grid, set by dataGrid1_MouseDown and
        /// read by every menu handler; it stays 0 until a row is clicked.
        /// </summary>
        private int currentRow;
        /// <summary>
        /// One dialog reused for every symbol replacement, so its state carries over between uses.
        /// </summary>
        private ReplaceSymbolDialog rsd;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ComboBox comboBox1;
        private System.Windows.Forms.MenuItem menuItemReplaceSymbol;

        /// <summary>
        /// Binds the grid to the items table, blocks adding, editing and deleting through it, and
        /// subscribes to the table's changes; the combo box is filled only by UpdateTaskList, so it
        /// stays empty until the table first raises RowChanged.
        /// </summary>
        public QCErrorInspector( QCItemList items ) {
            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();
            this.itemsList = items;
            // A DataTable bound to a grid is shown through its DefaultView, so the RowFilter set
            // in comboBox1_SelectedIndexChanged narrows what the grid lists.
            theView = this.itemsList.itemsTable.DefaultView;
            theView.AllowNew = false;
            theView.AllowEdit = false;
            theView.AllowDelete = false;
            DataGridTableStyle ts1 = new DataGridTableStyle();
            // A table style applies to the bound table only when its MappingName matches that
            // table's name.
            ts1.MappingName = "itemsTable";
            dataGrid1.TableStyles.Add(ts1);
            dataGrid1.DataSource = this.itemsList.itemsTable;
            // Runs after DataSource is set, when the style's column styles exist, and makes DBNull
            // cells show as blank instead of the grid's default null text.
            foreach(DataGridColumnStyle cs in dataGrid1.TableStyles[0].GridColumnStyles){
                cs.NullText = "";
            }

            this.rsd = new ReplaceSymbolDialog();

            // Each added or changed row triggers itemsTable_RowChanged, which keeps the grid and
            // the task list current.
            this.itemsList.itemsTable.RowChanged += new DataRowChangeEventHandler(itemsTable_RowChanged);
        }

        /// <summary>
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing ) {
            // Components are disposed only on an explicit Dispose, not when called from a
            // finalizer.
            if( disposing ) {
                if (components != null) {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

        #region Windows Form Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent() {
            this.dataGrid1 = new System.Windows.Forms.DataGrid();
            this.contextMenu1 = new System.Windows.Forms.ContextMenu();
            this.menuItemZoom = new System.Windows.Forms.MenuItem();
            this.menuItemSaveShape = new System.Windows.Forms.MenuItem();
            this.menuItemPan = new System.Windows.Forms.MenuItem();
            this.menuItemSelect = new System.Windows.Forms.MenuItem();
            this.menuItemMerge = new System.Windows.Forms.MenuItem();
            this.menuItemQuickMerge = new System.Windows.Forms.MenuItem();
            this.menuItemEditAttributes = new System.Windows.Forms.MenuItem();
            this.menuItemSelectAndZoom = new System.Windows.Forms.MenuItem();
            this.menuItemClearItem = new System.Windows.Forms.MenuItem();
            this.menuItemClearAllItems = new System.Windows.Forms.MenuItem();
            this.menuItemFlag = new System.Windows.Forms.MenuItem();
            this.menuItemReplaceSymbol = new System.Windows.Forms.MenuItem();
            this.label1 = new System.Windows.Forms.Label();
            this.comboBox1 = new System.Windows.Forms.ComboBox();
            ((System.ComponentModel.ISupportInitialize)(this.dataGrid1)).BeginInit();
            this.SuspendLayout();
            // 
            // dataGrid1
            // 
            this.dataGrid1.Anchor = (((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom)
                                      | System.Windows.Forms.AnchorStyles.Left)
                                     | System.Windows.Forms.AnchorStyles.Right);
            this.dataGrid1.CaptionVisible = false;
            this.dataGrid1.ContextMenu = this.contextMenu1;
            this.dataGrid1.DataMember = "";
            this.dataGrid1.HeaderForeColor = System.Drawing.SystemColors.ControlText;
            this.dataGrid1.Location = new System.Drawing.Point(0, 32);
            this.dataGrid1.Name = "dataGrid1";
            this.dataGrid1.ParentRowsVisible = false;
            this.dataGrid1.PreferredColumnWidth = 250;
            this.dataGrid1.RowHeadersVisible = false;
            this.dataGrid1.RowHeaderWidth = 10;
            this.dataGrid1.Size = new System.Drawing.Size(400, 100);
            this.dataGrid1.TabIndex = 0;
            this.dataGrid1.MouseDown += new System.Windows.Forms.MouseEventHandler(this.dataGrid1_MouseDown);
            this.dataGrid1.MouseUp += new System.Windows.Forms.MouseEventHandler(this.dataGrid1_MouseUp);
            // 
            // contextMenu1
            // 
            this.contextMenu1.Popup += new System.EventHandler(this.contextMenu1_Popup);
            // 
            // menuItemZoom
            // 
            this.menuItemZoom.Index = -1;
            this.menuItemZoom.Text = "Zoom To Feature(s)";
            this.menuItemZoom.Click += new System.EventHandler(this.menuItemZoom_Click);
            // 
            // menuItemSaveShape
            // 
            this.menuItemSaveShape.Index = -1;
            this.menuItemSaveShape.Text = "Save All Features to Shapefile";
            this.menuItemSaveShape.Click += new System.EventHandler(this.menuItemSaveShape_Click);
            // 
            // menuItemPan
            // 
            this.menuItemPan.Index = -1;
            this.menuItemPan.Text = "Pan To Feature(s)";
            this.menuItemPan.Click += new System.EventHandler(this.menuItemPan_Click);
            // 
            // menuItemSelect
            // 
            this.menuItemSelect.Index = -1;
            this.menuItemSelect.Text = "Select Feature(s)";
            this.menuItemSelect.Click += new System.EventHandler(this.menuItemSelect_Click);
            // 
            // menuItemSelectAndZoom
            // 
            this.menuItemSelectAndZoom.Index = -1;
            this.menuItemSelectAndZoom.Text = "Select and Zoom to Feature(s)";
            this.menuItemSelectAndZoom.Click += new System.EventHandler(this.menuItemSelectAndZoom_Click);
            // 
            // menuItemClearItem
            // 
            this.menuItemClearItem.Index = -1;
            this.menuItemClearItem.Text = "Clear Item";
            this.menuItemClearItem.Click += new System.EventHandler(this.menuItemClearItem_Click);
            // 
            // menuItemClearAllItems
            // 
            this.menuItemClearAllItems.Index = -1;
            this.menuItemClearAllItems.Text = "Clear All Items";
            this.menuItemClearAllItems.Click += new System.EventHandler(this.menuItemClearAllItems_Click);
            // 
            // menuItemMerge
            // 
            this.menuItemMerge.Index = -1;
            this.menuItemMerge.Text = "Merge";
            this.menuItemMerge.Click += new System.EventHandler(this.menuItemMerge_Click);
            // 
            // menuItemQuickMerge
            // 
            this.menuItemQuickMerge.Index = -1;
            this.menuItemQuickMerge.Text = "Merge";
            this.menuItemQuickMerge.Click += new System.EventHandler(this.menuItemQuickMerge_Click);
            // 
            // menuItemEditAttributes
            // 
            this.menuItemEditAttributes.Index = -1;
            this.menuItemEditAttributes.Text = "Edit Attributes";
            this.menuItemEditAttributes.Click += new System.EventHandler(this.menuItemEditAttributes_Click);
            // 
            // menuItemReplaceSymbol
            // 
            this.menuItemReplaceSymbol.Index = -1;
            this.menuItemReplaceSymbol.Text = "Replace Symbol";
            this.menuItemReplaceSymbol.Click += new System.EventHandler(this.menuItemReplaceSymbol_Click);
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(8, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(136, 16);
            this.label1.TabIndex = 1;
            this.label1.Text = "Show rules from this task:";
            // 
            // comboBox1
            // 
            this.comboBox1.Location = new System.Drawing.Point(144, 0);
            this.comboBox1.Name = "comboBox1";
            this.comboBox1.Size = new System.Drawing.Size(232, 21);
            this.comboBox1.TabIndex = 2;
            this.comboBox1.SelectedIndexChanged += new System.EventHandler(this.comboBox1_SelectedIndexChanged);
            // 
            // QCErrorInspector
            // 
            this.AutoScaleBaseSize = new System.Drawing.Size(5, 13);
            this.ClientSize = new System.Drawing.Size(400, 134);
            this.Controls.Add(this.comboBox1);
            this.Controls.Add(this.label1);
            this.Controls.Add(this.dataGrid1);
            this.Name = "QCErrorInspector";
            this.Text = "QCErrorInspector";
            ((System.ComponentModel.ISupportInitialize)(this.dataGrid1)).EndInit();
            this.ResumeLayout(false);
        }

        #endregion

        /// <summary>
        /// Redraws the grid and rebuilds the task combo box so it lists the task names now present
        /// in the table.
        /// </summary>
        private void itemsTable_RowChanged(object sender, System.Data.DataRowChangeEventArgs e) {
            this.dataGrid1.Refresh();
            UpdateTaskList();
        }

        /// <summary>
        /// Only hits on a cell or row header change the selection; clicks on column headers or
        /// blank space leave currentRow as it was, so a later menu still acts on the last clicked
        /// row.
        /// </summary>
        private void dataGrid1_MouseDown(object sender, System.Windows.Forms.MouseEventArgs e) {
            System.Drawing.Point pt = new System.Drawing.Point(e.X, e.Y);
            DataGrid.HitTestInfo hti = this.dataGrid1.HitTest(pt);
            if(hti.Type==DataGrid.HitTestType.Cell||hti.Type==DataGrid.HitTestType.RowHeader){
                this.dataGrid1.CurrentCell = new DataGridCell(hti.Row, hti.Column);
                // The CurrencyManager counts the rows of the bound view, so every visible row is
                // unselected before the hit row is highlighted.
                CurrencyManager cm = (CurrencyManager)this.BindingContext[dataGrid1.DataSource];
                for(int row = 0; row < cm.Count; row++){
                    dataGrid1.UnSelect(row);
                }
                // Example: with the filter showing only the items in table rows 3 and 7, a click
                // on grid row 1 gives theView[1].Row, which is table row 7, so currentRow becomes
                // 7.
                dataGrid1.Select(hti.Row);
                // The grid shows the filtered and sorted view; the items are indexed by table row.
                currentRow = itemsList.itemsTable.Rows.IndexOf(theView[hti.Row].Row);
            }
        }

        /// <summary>
        /// Rebuilds the menu on every popup because its items depend on the task of the row in
        /// currentRow; the same MenuItem objects are reused, so the menu is cleared before they are
        /// added again.
        /// </summary>
        private void contextMenu1_Popup(object sender, System.EventArgs e) {
            this.contextMenu1.MenuItems.Clear();
            // Once the items are cleared currentRow can point past the table's end; with no item
            // there the menu stays empty.
            if(currentRow >= itemsList.itemsTable.Rows.Count){
                return;
            }

            // The five map actions that every item gets, whatever its task.
            this.contextMenu1.MenuItems.AddRange(new MenuItem[]{this.menuItemZoom, this.menuItemPan, this.menuItemSelect, this.menuItemSelectAndZoom, this.menuItemSaveShape});
            this.contextMenu1.MenuItems.Add("-");
            // The task name picks the edit offered: a quick merge and an attribute edit for
            // two-feature boundary items, a merge with a neighbour for small polygons, a symbol
            // replacement for illegal symbols; any other name adds nothing between the two
            // separators.
            switch((string)itemsList.itemsTable.Rows[currentRow]["Task Name"]){
                case "Common Soil Boundaries":
                    contextMenu1.MenuItems.Add(this.menuItemQuickMerge);
                    contextMenu1.MenuItems.Add(this.menuItemEditAttributes);
                    break;
                case "Minimum Size Polygons":
                    contextMenu1.MenuItems.Add(this.menuItemMerge);
                    break;
                case "Illegal Symbols":
                    contextMenu1.MenuItems.Add(this.menuItemReplaceSymbol);
                    break;
                default:
                    break;
            }
            // The clear actions come last, after a second separator.
            contextMenu1.MenuItems.Add("-");
            contextMenu1.MenuItems.Add(this.menuItemClearItem);
            contextMenu1.MenuItems.Add(this.menuItemClearAllItems);
        }

        /// <summary>
        /// Zooms to the item's features: the extent of feature 1, grown to include feature 2 when
        /// the item has one.
        /// </summary>
        private void menuItemZoom_Click(object sender, System.EventArgs e) {
            IMxDocument mxDoc = (IMxDocument)itemsList.m_app.Document;

            IFeature feature2=null;
            IEnvelope env = itemsList.GetFeatureAt(currentRow, 1).Extent;
            feature2 = itemsList.GetFeatureAt(currentRow, 2);
            if(feature2!=null){
                env.Union(feature2.Extent);
            }
            // With asRatio true, width and height are each scaled by 1.25 around the same center;
            // a 100 by 40 extent becomes 125 by 50, leaving a margin round the features.
            env.Expand(1.25, 1.25, true);

            mxDoc.ActiveView.Extent = env;
            mxDoc.ActiveView.Refresh();
        }

        /// <summary>
        /// Writes the symbol chosen in rsd into the MUSYM field of the item's first feature;
        /// nothing changes when no edit session can be opened or the dialog is not closed with OK.
        /// </summary>
        private void menuItemReplaceSymbol_Click(object sender, System.EventArgs e) {
            IFeature feature = itemsList.GetFeatureAt(currentRow, 1);
            if(!this.StartEditSession((IDataset)feature.Class)){
                return;
            }
            if(rsd.ShowDialog()==DialogResult.OK){
                feature.set_Value(feature.Fields.FindField("MUSYM"), rsd.NewSymbol);
                feature.Store();
            }
        }

        /// <summary>
        /// Centers the view on the item's features without changing the zoom level.
        /// </summary>
        private void menuItemPan_Click(object sender, System.EventArgs e) {
            IMxDocument mxDoc = (IMxDocument)itemsList.m_app.Document;

            // The scale is saved first because setting Extent changes it; restoring it afterwards
            // keeps the new center at the old scale.
            double scale = mxDoc.FocusMap.MapScale;

            IFeature feature2=null;
            IEnvelope env = itemsList.GetFeatureAt(currentRow, 1).Extent;
            feature2 = itemsList.GetFeatureAt(currentRow, 2);
            if(feature2!=null){
                env.Union(feature2.Extent);
            }

            mxDoc.ActiveView.Extent = env;
            mxDoc.FocusMap.MapScale = scale;
            mxDoc.ActiveView.Refresh();
        }

        /// <summary>
        /// Replaces the map's selection with the item's features, found through the layers whose
        /// names equal their feature classes' BrowseName.
        /// </summary>
        private void menuItemSelect_Click(object sender, System.EventArgs e) {
            IFeature feature=null;
            IFeature feature2=null;
            feature = itemsList.GetFeatureAt(currentRow, 1);
            feature2 = itemsList.GetFeatureAt(currentRow, 2);

            IMxDocument mxDoc = (IMxDocument)itemsList.m_app.Document;
            mxDoc.FocusMap.ClearSelection();

            string fClassName1 = ((IDataset)feature.Class).BrowseName;
            // With no second feature this name stays empty, so only the first layer is searched
            // for and selectLayer2 stays null.
            string fClassName2 = "";
            if(feature2!=null){
                fClassName2 = ((IDataset)feature2.Class).BrowseName;
            }
            ILayer layer;
            IFeatureSelection selectLayer1=null, selectLayer2=null;
            // Scans only the map's top-level layers and stops once both are found; when both
            // features belong to the same class the same layer fills both variables in one pass.
            for(int i=0; i<mxDoc.FocusMap.LayerCount && (selectLayer1==null||selectLayer2==null); i++){
                layer = mxDoc.FocusMap.get_Layer(i);
                if(layer.Name==fClassName1){
                    selectLayer1 = (IFeatureSelection)layer;
                }
                if(layer.Name == fClassName2){
                    selectLayer2 = (IFeatureSelection)layer;
                }
            }
            // Aborts before any selection is added, after the map's selection has already been
            // cleared.
            if(!LayersFound(selectLayer1, feature2, selectLayer2)){
                return;
            }

            selectLayer1.Add(feature);
            if(feature2!=null){
                selectLayer2.Add(feature2);
            }
            mxDoc.ActiveView.Refresh();
        }

        /// <summary>
        /// Does what menuItemSelect_Click does, then zooms to the selected features as
        /// menuItemZoom_Click does.
        /// </summary>
        private void menuItemSelectAndZoom_Click(object sender, System.EventArgs e) {
            IFeature feature=null;
            IFeature feature2=null;
            feature = itemsList.GetFeatureAt(currentRow, 1);
            feature2 = itemsList.GetFeatureAt(currentRow, 2);

            IMxDocument mxDoc = (IMxDocument)itemsList.m_app.Document;
            mxDoc.FocusMap.ClearSelection();

            string fClassName1 = ((IDataset)feature.Class).BrowseName;
            string fClassName2 = "";
            if(feature2!=null){
                fClassName2 = ((IDataset)feature2.Class).BrowseName;
            }
            ILayer layer;
            IFeatureSelection selectLayer1=null, selectLayer2=null;
            for(int i=0; i<mxDoc.FocusMap.LayerCount && (selectLayer1==null||selectLayer2==null); i++){
                layer = mxDoc.FocusMap.get_Layer(i);
                if(layer.Name==fClassName1){
                    selectLayer1 = (IFeatureSelection)layer;
                }
                if(layer.Name == fClassName2){
                    selectLayer2 = (IFeatureSelection)layer;
                }
            }
            if(!LayersFound(selectLayer1, feature2, selectLayer2)){
                return;
            }

            selectLayer1.Add(feature);
            if(feature2!=null){
                selectLayer2.Add(feature2);
            }
            IEnvelope env = feature.Extent;
            if(feature2!=null){
                env.Union(feature2.Extent);
            }
            // Grows the union extent by 25% in each direction, as in menuItemZoom_Click.
            env.Expand(1.25,1.25,true);

            mxDoc.ActiveView.Extent = env;
            mxDoc.ActiveView.Refresh();
        }

        /// <summary>
        /// Selects the features of every item, not only the filtered ones, then exports from the
        /// layer selected in the table of contents. Any failure along the way ends in the catch,
        /// which shows its message.
        /// </summary>
        private void menuItemSaveShape_Click(object sender, System.EventArgs e) {
            try {
                IFeature lastFeature=null;
                IMxDocument mxDoc = (IMxDocument)itemsList.m_app.Document;
                mxDoc.FocusMap.ClearSelection();
                // Walks every table row, not just the rows left by the combo box filter.
                for(int row=0; row<itemsList.itemsTable.Rows.Count; row++){
                    IFeature feature=null;
                    IFeature feature2=null;
                    feature = itemsList.GetFeatureAt(row, 1);
                    feature2 = itemsList.GetFeatureAt(row, 2);

                    string fClassName1 = ((IDataset)feature.Class).BrowseName;
                    string fClassName2 = "";
                    if(feature2!=null){
                        fClassName2 = ((IDataset)feature2.Class).BrowseName;
                    }
                    ILayer layer;
                    IFeatureSelection selectLayer1=null, selectLayer2=null;
                    // Same top-level layer search by name as in menuItemSelect_Click, but without
                    // LayersFound: a missing layer makes the Add below throw into the catch.
                    for(int i=0; i<mxDoc.FocusMap.LayerCount && (selectLayer1==null||selectLayer2==null); i++){
                        layer = mxDoc.FocusMap.get_Layer(i);
                        if(layer.Name==fClassName1){
                            selectLayer1 = (IFeatureSelection)layer;
                        }
                        if(layer.Name == fClassName2){
                            selectLayer2 = (IFeatureSelection)layer;
                        }
                    }
                    // The class of the last row's first feature becomes the export input; with an
                    // empty table lastFeature stays null and the cast below throws into the catch.
                    lastFeature = feature;
                    selectLayer1.Add(feature);
                    if(feature2!=null){
                        selectLayer2.Add(feature2);
                    }
                }
                mxDoc.ActiveView.Refresh();
                IFeatureClass pFeatureClass = (IFeatureClass)lastFeature.Class;

                //get current layer selection
                IFeatureLayer pFeatureLayer;
                // The layer highlighted in the table of contents supplies the selection set and
                // the output geometry settings; an item there that is not a feature layer fails
                // the cast into the catch.
                pFeatureLayer = (IFeatureLayer)mxDoc.SelectedItem;

                if (pFeatureLayer == null) {
                    MessageBox.Show("You need to select a layer in the Table of Contents to process!");
                    return;
                }

                IDataset pDS;
                pDS = (IDataset)pFeatureClass;

                IFeatureClassName pFCName;
                // The export reads from the feature class named here, the one of the last item,
                // while the selection set comes from the layer chosen in the table of contents.
                pFCName = (IFeatureClassName)pDS.FullName; //get the fullname to use as input into the export operation

                IDatasetName pInDSName;

                pInDSName = (IDatasetName)pFCName;

                IFeatureSelection pFeatureSelection;
                pFeatureSelection = (IFeatureSelection)pFeatureLayer;

                ISelectionSet pSelectionSet;
                pSelectionSet = pFeatureSelection.SelectionSet;

                IGeoFeatureLayer pGeoFeatureLayer;
                pGeoFeatureLayer = (IGeoFeatureLayer)pFeatureLayer;
                // From here pFeatureClass is the layer's displayed class, which supplies the
                // feature type and shape type for the output and the schema for the options
                // dialog.
                pFeatureClass = pGeoFeatureLayer.DisplayFeatureClass;//get the displayfeatureclass of the layer

                //Need to construct an output dataset name object to connect to an output shapefile
                IFeatureClassName pOutFCName;
                IDatasetName pOutDSName;
                IWorkspaceName pWSName;

                pOutFCName = new FeatureClassNameClass();
                pOutDSName = (IDatasetName)pOutFCName; //Cast to a datasetname

                // A default output name in a shapefile workspace; GetOptions below replaces
                // pOutDSName with the name the user chooses.
                pOutDSName.Name = "Export";

                pWSName = new WorkspaceNameClass();
                pWSName.PathName = "c:\\";

                pWSName.WorkspaceFactoryProgID = "esriCore.shapefileworkspacefactory.1";

                pOutDSName.WorkspaceName = pWSName;

                pOutFCName.FeatureType = pFeatureClass.FeatureType; //Simple Feature
                pOutFCName.ShapeType = pFeatureClass.ShapeType;
                pOutFCName.ShapeFieldName = pFeatureClass.ShapeFieldName;

                bool pCancel = false;
                esriExportTableOptions ExportOption;

                IExportOperation pExportOp = new ExportOperationClass();
                //Opens a formal dialog for the user to set output and options
                pOutDSName = pExportOp.GetOptions(pFeatureClass, pFeatureLayer.Name, true, false, 0, out pCancel, out ExportOption);
                // Cancelling leaves the features of all items selected in the map but exports
                // nothing.
                if (pCancel) {
                    return;
                }

                // All records passes no selection set, within-extent passes a filter on features
                // that intersect the current view's extent in the field SHAPE, and selected
                // records passes the selection set of the layer in the table of contents.
                switch (ExportOption) {
                    case esriExportTableOptions.esriExportAllRecords:
                        pSelectionSet = null;
                        pExportOp.ExportFeatureClass(pInDSName, null, pSelectionSet, null, (IFeatureClassName)pOutDSName, 0);
                        break;
                    case esriExportTableOptions.esriExportFeaturesWithinExtent: //2
                        ISpatialFilter pSpatialFilter;
                        pSpatialFilter = new SpatialFilterClass();
                        pSpatialFilter.Geometry = mxDoc.ActiveView.Extent;
                        pSpatialFilter.GeometryField = "SHAPE";
                        pSpatialFilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects;

                        pExportOp.ExportFeatureClass(pInDSName, (IQueryFilter)pSpatialFilter, null, null, (IFeatureClassName)pOutDSName, 0);
                        break;
                    case esriExportTableOptions.esriExportSelectedRecords: //1
                        pExportOp.ExportFeatureClass(pInDSName, null, pSelectionSet, null, (IFeatureClassName)pOutDSName, 0);
                        break;
                }
                // The workspace name object built above is reused to hold the folder of the output
                // the dialog chose.
                pWSName.PathName = pOutDSName.WorkspaceName.PathName;

                // Opens that folder as a shapefile workspace and adds the written output to the
                // map as a new layer named after the output.
                IWorkspaceFactory wsf = new ShapefileWorkspaceFactoryClass();
                IFeatureWorkspace fWs = (IFeatureWorkspace)wsf.OpenFromFile(pWSName.PathName, 0);

                IFeatureLayer layerAdd = new FeatureLayerClass();
                layerAdd.FeatureClass = fWs.OpenFeatureClass(pOutDSName.Name);
                layerAdd.Name = pOutDSName.Name;
                mxDoc.FocusMap.AddLayer(layerAdd);
            } catch(Exception ex) {
                // Every failure in the steps above, from a missing layer to a failed export, ends
                // here as a message box; steps already done, such as the map selection, stay as
                // they are.
                MessageBox.Show(ex.Message);
            }
        }

        /// <summary>
        /// Leaves currentRow unchanged; if it now points past the last row, contextMenu1_Popup
        /// shows an empty menu.
        /// </summary>
        private void menuItemClearItem_Click(object sender, System.EventArgs e) {
            this.itemsList.RemoveItem(this.currentRow);
        }

        private void menuItemClearAllItems_Click(object sender, System.EventArgs e) {
            // Reads the task name from the current row first, then removes every item whose task
            // has that name.
            this.itemsList.RemoveAllItemsFromTask((string)this.itemsList.itemsTable.Rows[this.currentRow]["Task Name"]);
        }

        /// <summary>
        /// Merges the item's polygon into a neighbour of the same class that touches it: the
        /// neighbour keeps its attributes and takes the combined shape, and the item's polygon is
        /// deleted.
        /// </summary>
        private void menuItemMerge_Click(object sender, System.EventArgs e) {

            IMxDocument mxDoc = (IMxDocument)itemsList.m_app.Document;
            IFeature pFeat = itemsList.GetFeatureAt(currentRow, 1);

            ArrayList features = new ArrayList();

            IFeatureClass pFClass = (IFeatureClass)pFeat.Class;
            ISpatialFilter pSF = new SpatialFilterClass();
            pSF.Geometry = pFeat.Shape;
            pSF.SpatialRel = esriSpatialRelEnum.esriSpatialRelTouches;
            // Recycling is off, so each returned feature is its own object and stays valid after
            // it is added to the list.
            IFeatureCursor pFCursor = pFClass.Search(pSF, false);
            int count = 0;
            IFeature feat=null;
            while((feat=pFCursor.NextFeature())!=null){
                features.Add(feat);
                count++;
            }
            // A geodatabase cursor holds resources until its COM object is freed.
            if(System.Runtime.InteropServices.Marshal.IsComObject(pFCursor)){
                System.Runtime.InteropServices.Marshal.ReleaseComObject(pFCursor);
            }
            // With exactly one touching neighbour the merge runs without asking; with zero or
            // several the dialog is shown over the collected list and the user picks the keeper.
            if(count==1){//only the one
                if(MergeFeatures((IFeature)features[0], pFeat)){
                    itemsList.RemoveItem(currentRow);
                    mxDoc.ActiveView.Refresh();
                }
            }else{//get user to choose
                MergeFeaturesDialog mfd = new MergeFeaturesDialog(itemsList);
                mfd.features = features;
                if(mfd.ShowDialog()==DialogResult.OK){
                    // The dialog's SelectedIndex indexes the same list the dialog was given, so
                    // the picked neighbour becomes the keeper.
                    if(MergeFeatures((IFeature)features[mfd.SelectedIndex], pFeat)){
                        itemsList.RemoveItem(currentRow);
                        mxDoc.ActiveView.Refresh();
                    }
                }
            }
        }

        private void menuItemFlag_Click(object sender, System.EventArgs e) {
            // Only shows a message; no map or table data changes.
            MessageBox.Show("I'd flag this for you if Brinetro had finished me.");
        }

        /// <summary>
        /// Merges the item's two features: feature 1 keeps its attributes and takes the union of
        /// both shapes, and feature 2 is deleted.
        /// </summary>
        private void menuItemQuickMerge_Click(object sender, System.EventArgs e) {
            IMxDocument mxDoc = (IMxDocument)itemsList.m_app.Document;

            IFeature feature2=null, feature1=null;
            feature1 = itemsList.GetFeatureAt(currentRow, 1);
            feature2 = itemsList.GetFeatureAt(currentRow, 2);
            if(MergeFeatures(feature1, feature2)){
                itemsList.RemoveItem(currentRow);
                mxDoc.ActiveView.Refresh();
            }
        }

        /// <summary>
        /// Ends the current edit session, saving its edits, selects the item's features, opens a
        /// session on feature 1's workspace and runs the editor's attributes command on the
        /// selection.
        /// </summary>
        private void menuItemEditAttributes_Click(object sender, System.EventArgs e) {
            IFeature feature=null;
            IFeature feature2=null;
            feature = itemsList.GetFeatureAt(currentRow, 1);
            feature2 = itemsList.GetFeatureAt(currentRow, 2);

            IMxDocument mxDoc = (IMxDocument)itemsList.m_app.Document;
            IEditor pEd = (IEditor)itemsList.m_app.FindExtensionByName("ESRI Object Editor");
            // Because editing is stopped here, StartEditSession below finds no open session and
            // starts one in feature 1's workspace without asking the user.
            pEd.StopEditing(true);

            string fClassName1 = ((IDataset)feature.Class).BrowseName;
            string fClassName2 = "";
            if(feature2!=null){
                fClassName2 = ((IDataset)feature2.Class).BrowseName;
            }
            ILayer layer;
            IFeatureSelection selectLayer1=null, selectLayer2=null;
            for(int i=0; i<mxDoc.FocusMap.LayerCount && (selectLayer1==null||selectLayer2==null); i++){
                layer = mxDoc.FocusMap.get_Layer(i);
                if(layer.Name==fClassName1){
                    selectLayer1 = (IFeatureSelection)layer;
                }
                if(layer.Name == fClassName2){
                    selectLayer2 = (IFeatureSelection)layer;
                }
            }
            if(!LayersFound(selectLayer1, feature2, selectLayer2)){
                return;
            }
            selectLayer1.Add(feature);
            if(feature2!=null){
                selectLayer2.Add(feature2);
            }
            IDataset dataSet = (IDataset)feature.Class;
            // The result is not checked: the attributes command runs whether or not a session was
            // opened.
            this.StartEditSession(dataSet);

            UID id = new UIDClass();
            id.Value = "esriEditor.AttributionCommand";

            // The command is looked up by its UID among the application's command bars and run as
            // if the user clicked it.
            ICommandItem pCmdItem = itemsList.m_app.Document.CommandBars.Find(id, false, false);
            pCmdItem.Execute();
        }
        /// <summary>
        /// True when the item's layers were found by name; else says so. A layer renamed or inside a
        /// group layer is not found by the name searches.
        /// </summary>
        private static bool LayersFound(IFeatureSelection selectLayer1, IFeature feature2, IFeatureSelection selectLayer2){
            // An item with one feature needs only the first layer; an item with two needs both.
            if(selectLayer1==null || (feature2!=null && selectLayer2==null)){
                MessageBox.Show("No layer in the map has the name of the feature class of this item.");
                return false;
            }
            return true;
        }
        /// <summary>
        /// Makes sure the editor is editing target's workspace and returns true if so; a session
        /// already open in that same workspace is kept as it is.
        /// </summary>
        private bool StartEditSession(IDataset target){
            IEditor edit = (IEditor)this.itemsList.m_app.FindExtensionByName("ESRI Object Editor");
            IWorkspace ws = target.Workspace;

            if(edit.EditState != esriEditState.esriStateEditing){//editing hasnt been started
                edit.StartEditing(ws);
            }else if(edit.EditWorkspace != ws){//editing has been started in another session
                // Yes saves and ends the other session, No discards its edits and ends it, Cancel
                // leaves it open.
                DialogResult result = MessageBox.Show("You are currently editing in a different workspace. \n A new edit session must be opened in order to continue this operation. \n Would you like to save your changes in the currently open edit session?", "Save Edits?", MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
                if(result == DialogResult.Yes) {
                    edit.StopEditing(true);
                } else if(result == DialogResult.No) {
                    edit.StopEditing(false);
                }
                //the old session is still open, cancel the whole operation
                if(edit.EditState == esriEditState.esriStateEditing){
                    return false;
                }
                edit.StartEditing(ws);
            }
            return true;
        }
        /// <summary>
        /// Replaces keeper's shape with the union of both shapes and deletes garbage, all in one
        /// edit operation, so a single undo reverts both. Returns false, merging nothing, when
        /// no edit session can be opened on keeper's workspace.
        /// </summary>
        private bool MergeFeatures(IFeature keeper, IFeature garbage){
            // The editor is fetched before StartEditSession so the operation below runs in the
            // session that call leaves open.
            IEditor edit = (IEditor)this.itemsList.m_app.FindExtensionByName("ESRI Object Editor");
            IDataset dataSet = (IDataset)keeper.Class;
            if(!this.StartEditSession(dataSet)){
                return false;
            }
            edit.StartOperation();
            // ShapeCopy gives a separate geometry, so keeper's shape stays unchanged until the
            // union result is assigned.
            ITopologicalOperator union = (ITopologicalOperator)keeper.ShapeCopy;

            keeper.Shape = union.Union(garbage.Shape);
            // keeper is stored before garbage is deleted, and both happen before StopOperation
            // closes the undoable operation.
            keeper.Store();
            garbage.Delete();
            edit.StopOperation("Merged Features");
            return true;
        }
        
        /// <summary>
        /// Highlights the current row again after the button is released, so the clicked row stays
        /// marked.
        /// </summary>
        private void dataGrid1_MouseUp(object sender, System.Windows.Forms.MouseEventArgs e) {
            if(dataGrid1.CurrentRowIndex != -1){
                dataGrid1.Select(dataGrid1.CurrentRowIndex);
            }
        }

        private void UpdateTaskList() {
            // The chosen task is chosen again after the list is rebuilt, so its filter stays; a
            // chosen task that has no items left gives way to all tasks.
            object chosen = comboBox1.SelectedItem;
            comboBox1.Items.Clear();
            // Index 0 is a placeholder that comboBox1_SelectedIndexChanged treats as no filter.
            comboBox1.Items.Add("<Show all tasks>");

            string s = "";
            // Names come from all table rows, not only the filtered view, and each distinct name
            // is added once, in table order.
            for(int i=0; i<this.itemsList.itemsTable.Rows.Count; i++){
                s = (string)this.itemsList.itemsTable.Rows[i]["Task Name"];
                if(!comboBox1.Items.Contains(s)){
                    comboBox1.Items.Add(s);
                }

            }
            // Example: with the chosen item "Illegal Symbols", clearing its last item drops that
            // name, so index 0 is chosen and the filter is cleared; when nothing had been chosen,
            // no item is selected and the current filter stays.
            if(chosen != null && comboBox1.Items.Contains(chosen)){
                comboBox1.SelectedItem = chosen;
            }else if(chosen != null){
                comboBox1.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Index 0 clears the filter; any other index filters the default view, and so the grid, to
        /// rows of that task.
        /// </summary>
        private void comboBox1_SelectedIndexChanged(object sender, System.EventArgs e) {
            if(comboBox1.SelectedIndex!=0){
                // Single quotes are doubled as DataColumn expression syntax requires, so a name
                // like Owner's Rule becomes '[Task Name] = 'Owner''s Rule''; an index of -1 has no
                // item, and the ?? turns it into a filter on an empty name.
                this.itemsList.itemsTable.DefaultView.RowFilter = "[Task Name] = '" + ((string)this.comboBox1.SelectedItem ?? "").Replace("'", "''") + "'";
            }else{
                this.itemsList.itemsTable.DefaultView.RowFilter = "";
            }
        }
    }
}
