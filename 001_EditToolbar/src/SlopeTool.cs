using System;
using System.Diagnostics;
using System.Drawing;
using System.Runtime.InteropServices;
using System.Windows.Forms;

using ESRI.ArcGIS;
using ESRI.ArcGIS.ADF.BaseClasses;
using ESRI.ArcGIS.ADF.CATIDs;
using ESRI.ArcGIS.ArcMapUI;
using ESRI.ArcGIS.Display;
using ESRI.ArcGIS.Carto;
using ESRI.ArcGIS.Framework;
using ESRI.ArcGIS.Geodatabase;
using ESRI.ArcGIS.Geometry;
using ESRI.ArcGIS.esriSystem;

namespace EditToolbar
{
	/// <summary>
	/// Tool that compares the 2D and 3D length of a line drawn over a raster surface.
	/// </summary>
	[Guid("2a1e2019-3513-4c85-b2aa-219ca04f4c07")]
	[ClassInterface(ClassInterfaceType.None)]
	[ProgId("EditToolbar.SlopeTool")]
	public sealed class SlopeTool : BaseTool
	{
		#region Private member variables
		private IApplication m_application;
		IScreenDisplay sd;
		IActiveView av;
		IMxDocument mxd;
		#endregion

		#region Component Category Registration
        [ComRegisterFunction(), ComVisible(false)]
        private static void RegisterFunction(Type registerType)
        {
            ArcGISCategoryRegistration(registerType);
        }

        [ComUnregisterFunction(), ComVisible(false)]
        private static void UnregisterFunction(Type registerType)
        {
            ArcGISCategoryUnregistration(registerType);
        }

        private static void ArcGISCategoryRegistration(Type registerType)
        {
            // The CLSID key is built from the class GUID; doubled braces in the format string
            // yield literal braces around it.
            string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Register(regKey);
        }

        private static void ArcGISCategoryUnregistration(Type registerType)
        {
            string regKey = string.Format("HKEY_CLASSES_ROOT\\CLSID\\{{{0}}}", registerType.GUID);
            ESRI.ArcGIS.ADF.CATIDs.MxCommands.Unregister(regKey);
        }
		#endregion

		#region Class Constructor
		public SlopeTool()
		{
			base.m_category = "DigitalEditing"; 
			base.m_caption = "Calculate Slope Tool";
			base.m_message = "Activates the Calculate Slope Tool";
			base.m_toolTip = "Activates the Calculate Slope Tool";
			base.m_name = "DigitalEditing_Slope Tool";
			// The following code creates an Icon
			// and a Cursor from two Bitmaps stored in the assembly as Embedded Resources;
			try
			{
				string bitmapResourceName = GetType().Name + ".bmp";
				base.m_bitmap = new Bitmap(GetType(), bitmapResourceName);
                m_cursor = new System.Windows.Forms.Cursor(GetType(), GetType().Name + ".cur");
			}
			catch (Exception ex)
			{
				Trace.WriteLine(ex.Message, "Invalid Bitmap");
			}
		}
		#endregion

		#region Overriden Class Methods
		/// <summary>
		/// Occurs when this tool is created
		/// </summary>
		/// <param name="hook">Instance of the application</param>
		public override void OnCreate(object hook)
		{
			// The cast leaves the application null for hosts that are not IApplication; such hosts
			// also leave the tool disabled.
			m_application = hook as IApplication;

			//Disable if it is not ArcMap
			if (hook is IMxApplication)
				base.m_enabled = true;
			else
				base.m_enabled = false;
		}

		/// <summary>
		/// Occurs when this tool is clicked
		/// </summary>
		public override void OnClick()
		{
		    // The document, view and display are captured when the tool is clicked, so OnMouseDown
		    // depends on OnClick having run first.
		    mxd = m_application.Document as IMxDocument;
		    av = mxd.ActiveView;
            sd = av.ScreenDisplay;
		}

		/// <summary>
		/// Occurs when this tool receives a double-click event
		/// </summary>
		public override void OnDblClick()
		{

		}

		/// <summary>
		/// Occurs when a mouse button is pressed on the map
		/// </summary>
		/// <param name="Button">Identifies which button was pressed</param>
		/// <param name="Shift">Identifies the state of the SHIFT, ALT, and CTRL keys. bit 0 is the SHIFT key; bit 1 is CTRL key; bit 2 is the ALT key</param>
		/// <param name="X">Identifies the x-coordinate of the location of the mouse in map (projected) units</param>
		/// <param name="Y">Identifies the y-coordinate of the location of the mouse in map (projected) units</param>
		public override void OnMouseDown(int Button, int Shift, int X, int Y)
		{
            IRasterLayer RasterL = null;
            bool RasterLayerSelected = false;
            try
            {
                // The cast throws when the selected layer is not a raster layer; the empty catch
                // turns that into the "select a raster" message below, as does having no layer
                // selected.
                RasterL = (IRasterLayer) mxd.SelectedLayer;
                if (RasterL != null)
                    RasterLayerSelected = true;
            }
            catch (Exception)
            {
            }
            if (RasterLayerSelected)
            {
                try
                {
                    IIdentify ident = (IIdentify) RasterL;

                    IRubberBand rubberLine = new RubberLineClass();
                    ISimpleLineSymbol simpleLn = new SimpleLineSymbolClass();
                    IRgbColor rgb = new RgbColorClass();
                    rgb.Red = 255; rgb.Blue = 0; rgb.Green = 0;                 // any color
                    simpleLn.Color = (IColor)rgb;
                    simpleLn.Style = esriSimpleLineStyle.esriSLSDash;
                    // TrackNew blocks until the user finishes the line, so all of the work happens
                    // within this single mouse-down event.
                    IPointCollection digitPts = (IPointCollection) rubberLine.TrackNew(sd,(ISymbol)simpleLn);
                    // The flat length is in map units, measured from the tracked rubber line
                    // before any heights are added.
                    double length2d = ((IPolyline)digitPts).Length;
                    object beforeObject = System.Type.Missing, afterObject = System.Type.Missing;

                    IArray arr;
                    IRasterIdentifyObj rIDO;
                    IEnumVertex pVertices = digitPts.EnumVertices;
                    IPolyline pPoly = new ESRI.ArcGIS.Geometry.PolylineClass();
                    ((ESRI.ArcGIS.Geometry.IZAware) pPoly).ZAware = true;
                    IPointCollection zPts = (IPointCollection)pPoly;
                    IPoint hPt = new ESRI.ArcGIS.Geometry.PointClass();
                    int partIndex = 0, vIndex = 0;
                    // The vertex enumerator must be read once before the loop; the loop then ends
                    // when QueryNext leaves the point empty after the last vertex.
                    pVertices.QueryNext(hPt, out partIndex, out vIndex); //We have to make an initial QueryNext in order to prime pVertices.
                    while (hPt != null && !hPt.IsEmpty)
                    {
                        // The same point object is reused for each vertex, so Identify and
                        // AddPoint must finish with it before the next QueryNext overwrites it.
                        arr = ident.Identify((IGeometry)hPt);
                        if (arr != null)
                        {
                            // Only the first identify result is read; its Name holds the cell
                            // value as text, which is parsed as the vertex height.
                            rIDO = (IRasterIdentifyObj)arr.get_Element(0);
                            // Vertices over NoData cells are skipped, so the 3D line joins the
                            // neighbouring valid vertices directly and can come out shorter than
                            // the flat line.
                            if (rIDO.Name != "NoData")
                            {
                                hPt.Z = Convert.ToDouble(rIDO.Name);
                                zPts.AddPoint(hPt, ref beforeObject, ref afterObject);
                            }
                        }
                        pVertices.QueryNext(hPt, out partIndex, out vIndex);
                    }
                    // With fewer than two valid vertices the 3D polyline has no segments and its
                    // length is zero.
                    double length3d = ((ICurve3D)pPoly).Length3D;

                    MessageBox.Show(length2d + " 2d - 3d " + length3d);
                }
                catch (Exception ex)
                {
                    MessageBox.Show(ex.Message + "\n" + ex.StackTrace);
                }
            }
            else
                MessageBox.Show("You need to have a Raster Layer (DEM) selected in the TOC before running the slope tool.");
		}

		/// <summary>
		/// Occurs when the mouse pointer is moved over the map
		/// </summary>
		/// <param name="Button">Identifies which button was pressed</param>
		/// <param name="Shift">Identifies the state of the SHIFT, ALT, and CTRL keys. bit 0 is the SHIFT key; bit 1 is CTRL key; bit 2 is the ALT key</param>
		/// <param name="X">Identifies the x-coordinate of the location of the mouse in map (projected) units</param>
		/// <param name="Y">Identifies the y-coordinate of the location of the mouse in map (projected) units</param>
		public override void OnMouseMove(int Button, int Shift, int X, int Y)
		{
		}

		/// <summary>
		/// Occurs when a mouse button is released on the map
		/// </summary>
		/// <param name="Button">Identifies which button was pressed</param>
		/// <param name="Shift">the state of the SHIFT, ALT, and CTRL keys. bit 0 is the SHIFT key; bit 1 is CTRL key; bit 2 is the ALT key</param>
		/// <param name="X">Identifies the x-coordinate of the location of the mouse in map (projected) units</param>
		/// <param name="Y">Identifies the y-coordinate of the location of the mouse in map (projected) units</param>
		public override void OnMouseUp(int Button, int Shift, int X, int Y)
		{

		}
		#endregion
	}
}
