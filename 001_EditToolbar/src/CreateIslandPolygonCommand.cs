/*
 * Runs a two-step island-cutting workflow in the editor. OnClick first stops the other commands'
 * listeners and reads the two cut preferences. It then adds a snap agent for the sketch's own
 * vertices if none is present, subscribes once to the editor's selection-changed and
 * stop-operation events, and arms SelListening. When the edit selection becomes non-empty,
 * EditSelectionChanged switches the edit task and current tool and hands over to OpListening. The
 * next stopped operation is processed once by OperationStopped: it explodes multipart polygons,
 * optionally opens attribution, and, unless cutting continues, removes the snap agent and may
 * clear the selection.
 */
using System;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Drawing;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.esriSystem;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Editor;
using ESRI.ArcGIS.EditorExt;

namespace EditToolbar
{
    /// <summary>
    /// Summary description for CreateIslandPolygonCommand.
    /// </summary>
    public class CreateIslandPolygonCommand : BaseCommand, ICommandWithListeners
    {
        #region private
        /// <summary>
        /// Assigned only in OnCreate, and only when the hook is an IMxApplication.
        /// </summary>
        private IApplication m_app;
        /// <summary>
        /// Both handler delegates are kept in fields and subscribed once in OnClick; nothing in
        /// this class unsubscribes them.
        /// </summary>
        private IEditEvents_OnSelectionChangedEventHandler editSelectionChangedHandler;
        /// <summary>
        /// Stays true until the first OnClick attaches the editor events; without it every click
        /// would attach another pair of handlers.
        /// </summary>
        bool firstRun;
        /// <summary>
        /// SelListening gates the wait for a selection and OpListening the wait for the cut
        /// operation to finish; together they form the two phases of one run.
        /// </summary>
        bool SelListening;
        bool OpListening;
        /// <summary>
        /// AttributeAfterCut and ContinueCutting are reread from the preferences on every click, so
        /// a changed preference takes effect from the next click.
        /// </summary>
        bool AttributeAfterCut;
        private IEditEvents2_OnStopOperationEventHandler stopOperationHandler;
        /// <summary>
        /// True from the moment the snap agent is added until OperationStopped removes it, so
        /// repeated clicks do not add duplicate agents.
        /// </summary>
        bool addedSketchSnap;
        bool ContinueCutting;
        #endregion

        #region Win GUI
        [DllImport("user32.dll")]
        private static extern bool GetCursorPos(ref Point lpPoint);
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

        public CreateIslandPolygonCommand()
        {
            m_category = "DigitalEditing";  //localizable text
            m_caption = "Create Island Polygon";  //localizable text
            m_message = "Activates Create Island Polygon Mode";  //localizable text
            m_toolTip = "Activates Create Island Polygon Mode";  //localizable text
            m_name = "DigitalEditing_Create Island Polygon";   //unique id, non-localizable (e.g. "MyCategory_MyCommand")

            m_bitmap = new Bitmap(this.GetType().Assembly.GetManifestResourceStream("EditToolbar.Images.createisland.bmp"));
            // Starting state: no events attached, no snap agent added, no continued cutting.
            firstRun = true;
            addedSketchSnap = false;
            ContinueCutting = false;
        }

        #region Overriden Class Methods

        /// <summary>
        /// Occurs when this command is created
        /// </summary>
        /// <param name="hook">Instance of the application</param>
        public override void OnCreate(object hook)
        {
            // Any other hook leaves m_app unset.
            if (hook != null && hook is IMxApplication)
            {
                m_app = (IApplication)hook;
            }
        }

        /// <summary>
        /// Ends the other commands' listeners, reads the preferences, snaps to the sketch's own
        /// vertices, hooks the Editor's events on the first click, and waits for a selection.
        /// </summary>
        public override void OnClick()
        {
            try
            {
                // The toolkit extension is looked up by its display name and cast directly;
                // KillAllCommandListeners is called before this command arms its own listener.
                DigitalEditingExtension de = (DigitalEditingExtension)m_app.FindExtensionByName("FENNERIO Digital Edting Toolkit");
                de.KillAllCommandListeners();
                AttributeAfterCut = de.GetPreferencesObject().AttributeAfterCut;
                ContinueCutting = de.GetPreferencesObject().CreateIslandPolyContinueCutting;
                // The editor extension found by name serves both as the ISnapEnvironment here and
                // as the source of the edit events below.
                ESRI.ArcGIS.Editor.IEditor editor = (ESRI.ArcGIS.Editor.IEditor)m_app.FindExtensionByName("ESRI Object Editor");
                if (!addedSketchSnap)
                {
                    ((ISnapEnvironment)editor).AddSnapAgent(new SketchSnapAgentClass());
                    addedSketchSnap = true;
                }
                if (firstRun)
                {
                    // The events are attached on the first click only; later clicks just rearm
                    // SelListening.
                    editSelectionChangedHandler = new IEditEvents_OnSelectionChangedEventHandler(EditSelectionChanged);
                    ((IEditEvents_Event)editor).OnSelectionChanged += editSelectionChangedHandler;
                    stopOperationHandler = new IEditEvents2_OnStopOperationEventHandler(OperationStopped);
                    ((IEditEvents2_Event)editor).OnStopOperation += stopOperationHandler;
                    firstRun = false;
                }
                // Arms phase one; nothing further happens until the edit selection changes.
                SelListening = true;
            }
            catch (Exception ex)
            {
                // Any exception above is shown to the user with its stack trace instead of
                // propagating to the application.
                MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
            }
        }

        /// <summary>
        /// Raised for every stopped edit operation; the OpListening check limits the work to the
        /// first one after EditSelectionChanged armed it.
        /// </summary>
        private void OperationStopped()
        {
            if (OpListening)
            {
                // Cleared before the editor commands below are executed, so any operation they
                // stop does not re-enter this processing.
                OpListening = false;
                bool hasMultipart = false;
                UID editCmdID = new UIDClass();

                ESRI.ArcGIS.Editor.IEditor editor = (ESRI.ArcGIS.Editor.IEditor)m_app.FindExtensionByName("ESRI Object Editor");
                IEnumFeature editSelection = editor.EditSelection;
                editSelection.Reset();
                IFeature editFeature = editSelection.Next();

                while (editFeature != null)
                {
                    if (editFeature.Shape.GeometryType == esriGeometryType.esriGeometryPolygon)
                    {
                        IPolygon polygon = (IPolygon)editFeature.Shape;
                        // Only polygons are checked; a shape with two exterior rings, for example
                        // two separate pieces, sets the flag, while one exterior ring with holes
                        // does not.
                        if (polygon.ExteriorRingCount > 1)
                        {
                            hasMultipart = true;
                        }
                    }
                    editFeature = editSelection.Next();
                }

                if (hasMultipart)
                {
                    // The explode command is executed once, however many multipart features were
                    // found.
                    editCmdID.Value = "esriEditor.ExplodeCommand";
                    ICommandItem explodeCmd = m_app.Document.CommandBars.Find(editCmdID, false, false);
                    explodeCmd.Execute();
                }

                if (AttributeAfterCut)
                {
                    editCmdID.Value = "esriEditor.AttributionCommand";
                    ICommandItem attributeCmd = m_app.Document.CommandBars.Find(editCmdID, false, false);
                    attributeCmd.Execute();
                }

                // With ContinueCutting set, the snap agent and the selection are left in place.
                if (!ContinueCutting)
                {
                	//snapping seems weird, remove this sketch snap as we are done whether assigned 
                    if (addedSketchSnap)
                    {
                        ISnapEnvironment snap = (ISnapEnvironment)editor;
                        // The loop ends right after the first agent with the matching name is
                        // removed, because addedSketchSnap turns false, so later indexes never
                        // shift under it.
                        for (int i = 0; i < snap.SnapAgentCount && addedSketchSnap; i++)
                        {
                            if (snap.get_SnapAgent(i).Name == "Edit sketch vertices")
                            {
                                snap.RemoveSnapAgent(i);
                                addedSketchSnap = false;
                            }
                        }

                        // The snapping window is refreshed so its list reflects the removed agent.
                        UID snapWindowID = new UIDClass();
                        snapWindowID.Value = "esriEditor.SnappingWindow";
                        ISnappingWindow snapWindow = (ISnappingWindow)editor.FindExtension(snapWindowID);
                        snapWindow.RefreshContents();
                    }

                    //if we aren't going to attribute, we need to unselect our selected polygons
                    if (!AttributeAfterCut)
                    {
                        editCmdID.Value = "esriArcMapUI.ClearSelectionCommand";
                        ICommandItem clearSelectCmd = m_app.Document.CommandBars.Find(editCmdID, false, false);
                        clearSelectCmd.Execute();
                    }

                }
            }

        }

        private void EditSelectionChanged()
        {
            if (SelListening)
            {
                //set the tool to Cut Polygon, this will allow user to select
                ESRI.ArcGIS.Editor.IEditor pEd = (ESRI.ArcGIS.Editor.IEditor)m_app.FindExtensionByName("ESRI Object Editor");

                // A change that empties the selection leaves the command waiting; only a non-empty
                // selection advances it.
                if (pEd.SelectionCount != 0)
                {
                    // The edit task is looked up by its unique name and made current before the
                    // phase flags flip.
                    pEd.CurrentTask = ((IEditTaskSearch)pEd).get_TaskByUniqueName("GarciaUI_CutPolygonFeaturesTask");
                    SelListening = false;
                    // From here on, the next stopped operation triggers OperationStopped's
                    // processing.
                    OpListening = true;
                    this.SetSketchTool();
                }
            }
        }

        /// <summary>
        /// Makes the command bar item with the fixed CLSID the application's current tool.
        /// </summary>
        private void SetSketchTool()
        {
            UID comID = new UIDClass();
            comID.Value = "{B479F48A-199D-11D1-9646-0000F8037368}";
            m_app.CurrentTool = m_app.Document.CommandBars.Find(comID, false, false);
        }
		
        #endregion

        #region Overriden Class Properties

        /// <summary>
        /// Gets whether this command is enabled
        /// </summary>
        /// <value>true indicates the command is enabled</value>
        public override bool Enabled
        {
            get
            {
                // Always enabled, whatever the state of the edit session.
                return true;
            }
        }
        #endregion

        #region Public Interface Methods
        #endregion

        #region Implement ICommandWithListeners

        /// <summary>
        /// Only clears the two phase flags; the handlers stay attached and ignore events until the
        /// next OnClick rearms SelListening.
        /// </summary>
        public void DeactivateAllListeners()
        {
            SelListening = false;
            OpListening = false;
        }
        #endregion
    }
}
