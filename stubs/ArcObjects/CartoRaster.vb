' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' Raster layers over raster files (format from the name, see FileRaster). An ESRI ASCII grid (.asc) is read,
' so its extent is known and identify returns its cells; other formats are files whose cells are not read.
' Also the layer extensions, renderers, sets and copies that the layer and scene calls need.
Imports System.Globalization
Imports System.IO
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase
    Public Interface ISurface
    End Interface
End Namespace

Namespace ESRI.ArcGIS.esriSystem

    Public Interface ISet
        ReadOnly Property Count As Integer
        Function [Next]() As Object
        Sub Reset()
    End Interface

    ''' <summary>A set of objects, read in the order given. Stand-in API: New SetClass(items).</summary>
    Public Class SetClass
        Implements ISet
        Private ReadOnly m_items As List(Of Object)
        Private m_pos As Integer
        Public Sub New(items As IEnumerable(Of Object))
            m_items = items.ToList()
        End Sub
        Public ReadOnly Property Count As Integer Implements ISet.Count
            Get
                Return m_items.Count
            End Get
        End Property
        Public Function [Next]() As Object Implements ISet.Next
            If m_pos >= m_items.Count Then Return Nothing
            m_pos += 1
            Return m_items(m_pos - 1)
        End Function
        Public Sub Reset() Implements ISet.Reset
            m_pos = 0
        End Sub
    End Class

    Public Interface IObjectCopy
        Function Copy(inObject As Object) As Object
    End Interface

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D0A03"), CoClass(GetType(ObjectCopyClass))>
    Public Interface ObjectCopy
        Inherits IObjectCopy
    End Interface

    ' A copy with the same field values (a shallow copy); a map is copied with its layers, extent and graphics.
    Public Class ObjectCopyClass
        Implements ObjectCopy
        Public Function Copy(inObject As Object) As Object Implements IObjectCopy.Copy
            If inObject Is Nothing Then Return Nothing
            If TypeOf inObject Is ESRI.ArcGIS.Carto.MapClass Then Return CType(inObject, ESRI.ArcGIS.Carto.MapClass).Copy()
            Return inObject.GetType().GetMethod("MemberwiseClone", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(inObject, Nothing)
        End Function
    End Class

End Namespace

Namespace ESRI.ArcGIS.ArcMapUI
    Public Interface IContentsView
        ReadOnly Property SelectedItem As Object
    End Interface
End Namespace

Namespace ESRI.ArcGIS.Carto

    Public Interface IBasicMap
    End Interface

    Public Interface IGroupLayer
        Inherits ILayer
    End Interface

    Public Interface ICompositeLayer
        ReadOnly Property Count As Integer
        ReadOnly Property Layer(index As Integer) As ILayer
    End Interface

    ' A group layer of the map: its layers, in order (no extent of its own). Stand-in API: LayerList.
    Public Class GroupLayerClass
        Implements IGroupLayer, ICompositeLayer
        Public ReadOnly LayerList As New List(Of ILayer)
        Public Property Name As String Implements ILayer.Name
        Public Property Visible As Boolean = True Implements ILayer.Visible
        Public ReadOnly Property AreaOfInterest As IEnvelope Implements ILayer.AreaOfInterest
            Get
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property Count As Integer Implements ICompositeLayer.Count
            Get
                Return LayerList.Count
            End Get
        End Property
        Public ReadOnly Property Layer(index As Integer) As ILayer Implements ICompositeLayer.Layer
            Get
                Return LayerList(index)
            End Get
        End Property
    End Class

    Public Interface ITinLayer
        Inherits ILayer
        ReadOnly Property Dataset As ISurface
    End Interface

    Public Interface ILayerExtensions
        ReadOnly Property ExtensionCount As Integer
        ReadOnly Property Extension(index As Integer) As Object
        Sub AddExtension(extension As Object)
    End Interface

    ' The extensions of a feature or raster layer.
    Public MustInherit Class LayerExtensionsBase
        Implements ILayerExtensions
        Private ReadOnly m_extensions As New List(Of Object)
        Public ReadOnly Property ExtensionCount As Integer Implements ILayerExtensions.ExtensionCount
            Get
                Return m_extensions.Count
            End Get
        End Property
        Public ReadOnly Property Extension(index As Integer) As Object Implements ILayerExtensions.Extension
            Get
                Return m_extensions(index)
            End Get
        End Property
        Public Sub AddExtension(extension As Object) Implements ILayerExtensions.AddExtension
            m_extensions.Add(extension)
        End Sub
    End Class

    Public Interface IFeatureLayerDefinition
        Property DefinitionExpression As String
    End Interface

    Public Interface IFeatureRenderer
    End Interface

    ' The renderer every feature layer starts with.
    Public Class SimpleRendererClass
        Implements IFeatureRenderer
    End Class

    Public Class RasterIdentifyObj
        Implements IRasterIdentifyObj
        Public Sub New(name As String)
            Me.Name = name
        End Sub
        Public ReadOnly Property Name As String Implements IRasterIdentifyObj.Name
    End Class

    ''' <summary>An ESRI ASCII grid: header (ncols, nrows, xllcorner or xllcenter, yllcorner or yllcenter,
    ''' cellsize, NODATA_value) then the cells row by row from the top.</summary>
    Public Class AsciiGrid
        Public ReadOnly Cols, Rows As Integer
        Public ReadOnly XMin, YMin, CellSize As Double
        Public ReadOnly NoData As Double = Double.NaN
        Public ReadOnly Cells As Double()

        Public Sub New(file As String)
            Dim words = IO.File.ReadAllText(file).Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries)
            Dim head As New Dictionary(Of String, Double)(StringComparer.OrdinalIgnoreCase)
            Dim i = 0
            While Not Double.TryParse(words(i), NumberStyles.Float, CultureInfo.InvariantCulture, Nothing)
                head(words(i)) = Double.Parse(words(i + 1), CultureInfo.InvariantCulture)
                i += 2
            End While
            Cols = CInt(head("ncols")) : Rows = CInt(head("nrows")) : CellSize = head("cellsize")
            XMin = If(head.ContainsKey("xllcorner"), head("xllcorner"), head("xllcenter") - CellSize / 2)
            YMin = If(head.ContainsKey("yllcorner"), head("yllcorner"), head("yllcenter") - CellSize / 2)
            If head.ContainsKey("NODATA_value") Then NoData = head("NODATA_value")
            Cells = words.Skip(i).Take(Cols * Rows).Select(Function(w) Double.Parse(w, CultureInfo.InvariantCulture)).ToArray()
        End Sub

        ''' <summary>The cell value at (x, y) as text, "NoData" for a no-data cell, Nothing outside the grid.</summary>
        Public Function ValueAt(x As Double, y As Double) As String
            Dim col = CInt(Math.Floor((x - XMin) / CellSize))
            Dim row = Rows - 1 - CInt(Math.Floor((y - YMin) / CellSize))
            If col < 0 OrElse col >= Cols OrElse row < 0 OrElse row >= Rows Then Return Nothing
            Dim v = Cells(row * Cols + col)
            If v = NoData Then Return "NoData"
            Return v.ToString(CultureInfo.CurrentCulture)
        End Function
    End Class

    ''' <summary>A raster layer over a raster file or GRID folder, named after the file.</summary>
    Public Class RasterLayerClass
        Inherits LayerExtensionsBase
        Implements IRasterLayer, IIdentify, IDataset
        Private m_grid As AsciiGrid
        Public Property Name As String Implements ILayer.Name
        Public Property Visible As Boolean = True Implements ILayer.Visible
        Public ReadOnly Property FilePath As String Implements IRasterLayer.FilePath
        Public ReadOnly Property Raster As IRaster Implements IRasterLayer.Raster

        ' A Windows path ("C:\temp\x.tif") is read with forward slashes.
        Public Sub CreateFromFilePath(path As String) Implements IRasterLayer.CreateFromFilePath
            path = path.Replace("\"c, "/"c)
            If Not File.Exists(path) AndAlso Not Directory.Exists(path) Then Throw New COMException("The raster " & path & " does not exist.")
            _FilePath = path
            _Raster = New FileRaster(path)
            m_grid = If(path.EndsWith(".asc", StringComparison.OrdinalIgnoreCase), New AsciiGrid(path), Nothing)
            If String.IsNullOrEmpty(Name) Then Name = IO.Path.GetFileName(path)
        End Sub

        ' The grid's extent, or the clip's for a raster saved from a clip; empty for another raster whose cells are not read.
        Public ReadOnly Property AreaOfInterest As IEnvelope Implements ILayer.AreaOfInterest
            Get
                Dim e As IEnvelope = New EnvelopeClass()
                Dim clip As IEnvelope = Nothing
                If m_grid Is Nothing AndAlso FileRaster.SavedExtents.TryGetValue(FileRaster.FullPathOf(FilePath), clip) Then
                    e.PutCoords(clip.XMin, clip.YMin, clip.XMax, clip.YMax)
                ElseIf m_grid Is Nothing Then
                    e.SetEmpty()
                Else
                    e.PutCoords(m_grid.XMin, m_grid.YMin, m_grid.XMin + m_grid.Cols * m_grid.CellSize, m_grid.YMin + m_grid.Rows * m_grid.CellSize)
                End If
                Return e
            End Get
        End Property

        ' One identify object for the cell under the point; Nothing off the grid or where cells are not read.
        Public Function Identify(geom As IGeometry) As IArray Implements IIdentify.Identify
            Dim p = TryCast(geom, IPoint)
            If m_grid Is Nothing OrElse p Is Nothing Then Return Nothing
            Dim v = m_grid.ValueAt(p.X, p.Y)
            If v Is Nothing Then Return Nothing
            Dim a As IArray = New ArrayClass()
            a.Add(New RasterIdentifyObj(v))
            Return a
        End Function

        Private ReadOnly Property DatasetName As String Implements IDataset.Name
            Get
                Return CType(Raster, IDataset).Name
            End Get
        End Property
        Private ReadOnly Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return DatasetName
            End Get
        End Property
        Private ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return CType(Raster, IDataset).Workspace
            End Get
        End Property
        Private ReadOnly Property FullName As IName Implements IDataset.FullName
            Get
                Return Nothing
            End Get
        End Property
    End Class

End Namespace
