using System;
using System.Collections;
using System.Data;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Drawing;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geodatabase;

namespace EditToolbar
{
    /// <summary>
    /// Summary description for QCErrorInspectorCommand
    /// </summary>
    public class QCErrorInspectorCommand : BaseCommand
    {
        #region private
        /// <summary>
        /// Set only in OnCreate, and only when the hook is an ArcMap application. OnClick and
        /// Checked use dockWin without a null check.
        /// </summary>
        private IApplication m_app;
        private IDockableWindow dockWin;
        #endregion

        #region COM Registration Function(s)
        [ComRegisterFunction()]
        [ComVisible(false)]
        static void RegisterFunction(string regKey)
        {
            // Required for ArcGIS Component Category Registrar support
            MxCommands.Register(regKey);
        }
        [ComVisible(false)]
        [ComUnregisterFunction()]
        static void UnregisterFunction(string regKey)
        {
            // Required for ArcGIS Component Category Registrar support
            MxCommands.Unregister(regKey);
        }

        #endregion
        #region Component Category Registration
        #endregion


        /// <summary>
        /// The bitmap must exist as an embedded resource under exactly this name. If the stream is
        /// missing, the Bitmap constructor throws and the command cannot be created.
        /// </summary>
        public QCErrorInspectorCommand()
        {
            m_category = "DigitalEditing";  //localizable text
            m_caption = "QC Error Inspector";  //localizable text
            m_message = "Finds and fixes errors found by the quality control tools";  //localizable text
            m_toolTip = "Finds and fixes errors found by the quality control tools";  //localizable text
            m_name = "DigitalEditing_QC Error Inspector";   //unique id, non-localizable (e.g. "MyCategory_MyCommand")

            m_bitmap = new Bitmap(this.GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.qcEI.bmp"));
        }

        #region Overriden Class Methods

        /// <summary>
        /// Occurs when this command is clicked
        /// </summary>
        public override void OnClick()
        {
            // This toggles the window. Checked reads the same visibility, so the button stays
            // pressed while the window is shown.
            dockWin.Show(!dockWin.IsVisible());
        }

        /// <summary>
        /// Looks up the dockable window defined by QCErrorInspectorWindow and gives the application
        /// to the item list that the window owns.
        /// </summary>
        public override void OnCreate(object hook)
        {
            if (hook != null && hook is IMxApplication)
            {
                m_app = (IApplication)hook;

               // get the reference to the UID
                ESRI.ArcGIS.esriSystem.UID uid = new ESRI.ArcGIS.esriSystem.UIDClass();
                // This value must match the ProgID under which QCErrorInspectorWindow is
                // registered. QCExtentSelected uses the same string to reach the same window.
                uid.Value = "EditToolbar.QCErrorInspectorWindow";

                // Get the dockable window for creating the dialog
                IDockableWindowManager dockWinMgr = (IDockableWindowManager) m_app;

                // UserData is the single QCItemList created by the window, so this command, the
                // window's form and QCExtentSelected all work on one list.
                dockWin = dockWinMgr.GetDockableWindow(uid);
                ((QCItemList) (dockWin.UserData)).m_app = m_app;
            }
        }

        #endregion

        #region Overriden Class Properties

        public override bool Checked
        {
            get
            {
                return dockWin.IsVisible();
            }
        }
        #endregion
     }

    /// <summary>
    /// Holds the QC errors. Each table row keeps display values plus GUID strings in the hidden Ref
    /// columns. The GUID strings are the keys in features, which holds the actual IFeature objects.
    /// </summary>
    public class QCItemList
    {
        DataSet items;
        public DataTable itemsTable;
        Hashtable features;
        public ESRI.ArcGIS.Framework.IApplication m_app;

        public QCAOIModes AOIMode;
        public ESRI.ArcGIS.Geometry.IEnvelope AOIExtent;
        
        public QCItemList()
        {
            // we need a data set to keep track of organization
            items = new DataSet("itemsDS");

            // the first table is the one with the information we are going to browse
            itemsTable = items.Tables.Add("itemsTable");

            // a unique ID that allows us to see when was it was added

            DataColumn column = new DataColumn("ID", typeof(Int32));
            // IDs start at 100 and rise by 1, so the first row gets 100. A valid ID is never 0,
            // which lets AddItem use 0 to mean failure.
            column.AutoIncrement = true;
            column.AutoIncrementSeed = 100;
            column.AutoIncrementStep = 1;
            column.ColumnMapping = MappingType.Hidden; // we do not want this column visible at all

            // Add the column to the DataColumnCollection.
            itemsTable.Columns.Add(column);
            
            itemsTable.Columns.Add("Task Name", typeof(string));
            itemsTable.Columns.Add("Feature Class 1", typeof(string));
            itemsTable.Columns.Add("Feature Class 2", typeof(string));
            itemsTable.Columns.Add("Feature 1", typeof(Int32));
            itemsTable.Columns.Add("Feature 2", typeof(Int32));
            itemsTable.Columns.Add("Reason", typeof(string));
            // Stores a GUID string that is the key of this row's first feature in features. It is
            // DBNull when the row has no such feature.
            itemsTable.Columns.Add("Feature 1 Ref", typeof(string));
            itemsTable.Columns["Feature 1 Ref"].ColumnMapping=MappingType.Hidden; // we do not want this column visible at all
            itemsTable.Columns.Add("Feature 2 Ref", typeof(string));
            itemsTable.Columns["Feature 2 Ref"].ColumnMapping=MappingType.Hidden; // we do not want this column visible at all

            // Maps each GUID string to an IFeature. Entries are added and removed together with
            // their rows.
            features = new Hashtable();

            // set initial AOI mode
            this.AOIMode = QCAOIModes.FullExtent; // by default when we are set to run the full extent mode, obviously
        }

        /// <summary>
        /// This function adds an error to the table.
        /// </summary>
        /// <param name="TaskName">The task that the error relates to.</param>
        /// <param name="Reason">The error description.</param>
        /// <param name="primary">The primary feature that the error is with.</param>
        /// <param name="secondary">The secondary feature that the error is with.</param>
        /// <returns>The unique ID of the new row, zero if unsuccessful</returns>
        public Int32 AddItem(string TaskName, string Reason, IFeature primary, IFeature secondary)
        {
            // Each reference gets a fresh GUID. The same feature can appear in many rows, or as
            // both primary and secondary, without a duplicate-key exception from Hashtable.Add.
            Int32 retInt = 0;
            try
            {
                Guid dicGuid = Guid.NewGuid();
                Guid secGuid = Guid.NewGuid();
                
                // A null primary or secondary, or a class that is not an IDataset, throws here.
                // The catch then makes the method return 0.
                IDataset theDS = (IDataset)primary.Class;
                
                DataRow newRow = itemsTable.NewRow();
                newRow["Task Name"]=TaskName;
                newRow["Feature Class 1"]=theDS.BrowseName;
                
                theDS = (IDataset)secondary.Class;
                newRow["Feature Class 2"]=theDS.BrowseName;
                newRow["Feature 1"]=primary.OID;
                newRow["Feature 2"]=secondary.OID;
                newRow["Reason"]=Reason;
                newRow["Feature 1 Ref"]=dicGuid.ToString();
                newRow["Feature 2 Ref"]=secGuid.ToString();

                itemsTable.Rows.Add(newRow);

                features.Add(dicGuid.ToString(), primary);
                features.Add(secGuid.ToString(), secondary);

                // The AutoIncrement ID is assigned when NewRow runs, so it can be read once the
                // row has been added.
                retInt=(Int32)newRow["ID"];
            }
            catch (System.Exception ex)
            {
                // Any failure is swallowed, and the caller only sees the 0 return.
                ex.ToString();
                retInt = 0;
            }

            return retInt;
        }

        /// <summary>
        /// This function adds an error to the table.
        /// </summary>
        /// <param name="TaskName">The task that the error relates to.</param>
        /// <param name="Reason">The error description.</param>
        /// <param name="primary">The primary feature that the error is with.</param>
        /// <returns>The unique ID of the new row, zero if unsuccessful</returns>
        public Int32 AddItem(string TaskName, string Reason, IFeature primary)
        {
            // Single-feature overload. Feature Class 2, Feature 2 and Feature 2 Ref stay DBNull.
            Int32 retInt = 0;
            try
            {
                Guid dicGuid = Guid.NewGuid();
                
                IDataset theDS = (IDataset)primary.Class;
                
                DataRow newRow = itemsTable.NewRow();
                newRow["Task Name"]=TaskName;
                newRow["Feature Class 1"]=theDS.BrowseName;
                newRow["Reason"]=Reason;
                newRow["Feature 1"]=primary.OID;
                newRow["Feature 1 Ref"]=dicGuid.ToString();

                itemsTable.Rows.Add(newRow);

                features.Add(dicGuid.ToString(), primary);

                retInt=(Int32)newRow["ID"];
            }
            catch (System.Exception ex)
            {
                ex.ToString();
                retInt = 0;
            }

            return retInt;
        }

        /// <summary>
        /// Removes an item from the datatable
        /// </summary>
        /// <param name="itemID">The index of the row</param>
        public bool RemoveItem(Int32 itemID)
        {
            // itemID is a row index, not the ID value returned by AddItem. A bad index throws, and
            // the method returns false.
            try
            {
                features.Remove(itemsTable.Rows[itemID]["Feature 1 Ref"]);
                // For one-feature rows the ref is DBNull, which is never a key, so Remove does
                // nothing.
                features.Remove(itemsTable.Rows[itemID]["Feature 2 Ref"]);

                itemsTable.Rows[itemID].Delete();
                return true;
            }
            catch (Exception ex)
            {
                ex.ToString();
                return false;
            }
        }

        /// <summary>
        /// Removes all item with a certain task name
        /// </summary>
        /// <param name="TaskName">The task name</param>
        /// <returns>The number of rows deleted</returns>
        public int RemoveAllItemsFromTask(string TaskName)
        {
            int RowsDeleted=0;
            // Single quotes are doubled to escape them in the Select expression, and a null task
            // name matches an empty one.
            DataRow[] selectedRows = itemsTable.Select("[Task Name] = '" + (TaskName ?? string.Empty).Replace("'", "''") + "'");

            // Select returns an array, so deleting rows inside the loop does not change the
            // sequence being walked.
            foreach(DataRow pRow in selectedRows)
            {
                features.Remove(pRow["Feature 1 Ref"]);
                features.Remove(pRow["Feature 2 Ref"]);

                pRow.Delete();
                RowsDeleted++;
            }

            return RowsDeleted;
        }
  
        /// <summary>
        /// Returns the geographical feature at the given table location
        /// </summary>
        /// <param name="rowNum">The row of the table</param>
        /// <param name="featureNum">Either 1 or 2 to indicate which feature we want in this row</param>
        /// <returns>The feature or null if none found</returns>
        public IFeature GetFeatureAt(int rowNum, int featureNum)
        {
            IFeature theFeature=null;

            if (featureNum==1 || featureNum==2)
            {
                // Builds "Feature 1 Ref" or "Feature 2 Ref". A DBNull or unknown key makes the
                // Hashtable indexer return null. A row index out of range throws.
                theFeature=(IFeature)features[itemsTable.Rows[rowNum]["Feature " + featureNum.ToString() + " Ref"]];
            }

            return theFeature;
        }
    }
}
