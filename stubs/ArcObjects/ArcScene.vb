' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The ArcScene host: a new scene document starts an ArcScene application, listed in the running-object table.
' The scene draws nothing: it holds its layers, their 3-D properties, the exaggeration and the camera's box.
Imports System.IO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI

Namespace ESRI.ArcGIS.Framework

    ' Makes objects by ProgID inside the application's process.
    Public Interface IObjectFactory
        Function Create(progID As String) As Object
    End Interface

    Public Interface IAppROTEvents
    End Interface

End Namespace

Namespace ESRI.ArcGIS.ArcScene

    Public Interface ISxApplication
    End Interface

    Public Interface ISxContentsView
        ReadOnly Property SelectedItem As Object
    End Interface

    Public Interface ISxDocument
        ReadOnly Property Scene As Analyst3D.IScene
        ReadOnly Property ContentsView(index As Integer) As ISxContentsView
        Sub UpdateContents()
    End Interface

    Public Delegate Sub ISxDocumentEvents_CloseDocumentEventHandler()

    Public Interface ISxDocumentEvents_Event
        Event CloseDocument As ISxDocumentEvents_CloseDocumentEventHandler
    End Interface

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D0E01"), CoClass(GetType(SxDocumentClass))>
    Public Interface SxDocument
        Inherits ISxDocument
    End Interface

    ' A new scene document starts its own ArcScene application. Its contents view is the document itself:
    ' Selected is the layer, or the set of layers, selected in the table of contents.
    Public Class SxDocumentClass
        Implements SxDocument, IDocument, ISxContentsView, ISxDocumentEvents_Event
        Private ReadOnly m_app As SxApplication
        Private ReadOnly m_scene As New Analyst3D.SceneClass()
        Public Selected As Object
        Public Property Title As String = "Untitled" Implements IDocument.Title
        Public Event CloseDocument As ISxDocumentEvents_CloseDocumentEventHandler Implements ISxDocumentEvents_Event.CloseDocument

        Public Sub New()
            m_app = New SxApplication(Me)
        End Sub

        Public Sub RaiseClose()
            RaiseEvent CloseDocument()
        End Sub

        Public ReadOnly Property Scene As Analyst3D.IScene Implements ISxDocument.Scene
            Get
                Return m_scene
            End Get
        End Property
        ''' <summary>
        ''' The index is ignored, and every index gives the same view.
        ''' </summary>
        Public ReadOnly Property ContentsView(index As Integer) As ISxContentsView Implements ISxDocument.ContentsView
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property SelectedItem As Object Implements ISxContentsView.SelectedItem
            Get
                Return Selected
            End Get
        End Property
        ''' <summary>
        ''' This stub does nothing here. ArcScene rebuilds its table of contents when this is
        ''' called.
        ''' </summary>
        Public Sub UpdateContents() Implements ISxDocument.UpdateContents
        End Sub
        ''' <summary>
        ''' This stub has no command bars and gives Nothing. ArcScene returns the application's
        ''' command bars.
        ''' </summary>
        Public ReadOnly Property CommandBars As ICommandBars Implements IDocument.CommandBars
            Get
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property Parent As IApplication Implements IDocument.Parent
            Get
                Return m_app
            End Get
        End Property
    End Class

    ' An ArcScene application: its document, and the commands clicked in it (made by ProgID, hooked to it).
    Public Class SxApplication
        Implements IApplication, ISxApplication, IObjectFactory
        Public ReadOnly Doc As SxDocumentClass
        Private ReadOnly m_commands As New Dictionary(Of String, ICommand)(StringComparer.OrdinalIgnoreCase)

        Friend Sub New(doc As SxDocumentClass)
            Me.Doc = doc
            AppROTClass.Running.Add(Me)
            ArcMapStandIn.HostLog.Add("started ArcScene")
        End Sub

        Public Function GetCommand(progId As String) As ICommand
            Dim cmd As ICommand = Nothing
            If m_commands.TryGetValue(progId, cmd) Then Return cmd
            Dim t = ArcMapStandIn.AddInClasses.Find(progId)
            If t Is Nothing Then Return Nothing
            cmd = TryCast(Activator.CreateInstance(t), ICommand)
            If cmd IsNot Nothing Then cmd.OnCreate(Me)
            m_commands(progId) = cmd
            Return cmd
        End Function

        ' A ProgID "library.Name" makes the stand-in class NameClass, whatever its library.
        Public Function Create(progID As String) As Object Implements IObjectFactory.Create
            Dim name = progID.Substring(progID.IndexOf("."c) + 1) & "Class"
            Dim t = GetType(SxApplication).Assembly.GetExportedTypes().FirstOrDefault(Function(x) String.Equals(x.Name, name, StringComparison.OrdinalIgnoreCase))
            If t Is Nothing Then Throw New COMException("Invalid class string " & progID)
            Return Activator.CreateInstance(t)
        End Function

        Public ReadOnly Property Document As IDocument Implements IApplication.Document
            Get
                Return Doc
            End Get
        End Property
        ''' <summary>
        ''' This stub gives Nothing for the status bar and for the templates below it. ArcScene
        ''' returns real objects for both, so an add-in that writes to the status bar would fail
        ''' here.
        ''' </summary>
        Public ReadOnly Property StatusBar As IStatusBar Implements IApplication.StatusBar
            Get
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property Templates As ITemplates Implements IApplication.Templates
            Get
                Return Nothing
            End Get
        End Property
        Public ReadOnly Property Name As String Implements IApplication.Name
            Get
                Return "ArcScene"
            End Get
        End Property
        Public Property CurrentTool As ICommandItem Implements IApplication.CurrentTool
        Public Property Visible As Boolean Implements IApplication.Visible
        ''' <summary>
        ''' This stub gives Nothing for every name and CLSID. ArcScene returns the loaded extension
        ''' that matches.
        ''' </summary>
        Public Function FindExtensionByName(extensionName As String) As IExtension Implements IApplication.FindExtensionByName
            Return Nothing
        End Function
        Public Function FindExtensionByCLSID(extensionCLSID As UID) As Object Implements IApplication.FindExtensionByCLSID
            Return Nothing
        End Function
        ''' <summary>
        ''' This stub only writes a line to the host log for these three document calls. No document
        ''' is created, opened or saved, and the scene stays as it was.
        ''' </summary>
        Public Sub NewDocument(selectTemplate As Boolean, Optional templatePath As String = "") Implements IApplication.NewDocument
            ArcMapStandIn.HostLog.Add("ArcScene new document " & templatePath)
        End Sub
        Public Sub OpenDocument(Optional path As String = "") Implements IApplication.OpenDocument
            ArcMapStandIn.HostLog.Add("ArcScene open document " & path)
        End Sub
        Public Sub SaveDocument(Optional saveAsPath As String = "") Implements IApplication.SaveDocument
            ArcMapStandIn.HostLog.Add("ArcScene save document " & saveAsPath)
        End Sub
        Public Sub RefreshWindow() Implements IApplication.RefreshWindow
        End Sub

        ' Closing ArcScene closes its document, then the application leaves the running-object table.
        Public Sub Shutdown() Implements IApplication.Shutdown
            Doc.RaiseClose()
            AppROTClass.Running.Remove(Me)
            ArcMapStandIn.HostLog.Add("closed ArcScene")
        End Sub
    End Class

End Namespace

Namespace ESRI.ArcGIS.Analyst3D

    Public Enum esriBaseOption
        esriBaseZ = 0
        esriBaseSurface = 2
    End Enum

    Public Interface ICamera
        Sub SetDefaultsMBB(extent As IEnvelope)
    End Interface

    Public Interface ISceneViewer
        ReadOnly Property Camera As ICamera
    End Interface

    Public Interface ISceneGraph
        ReadOnly Property ActiveViewer As ISceneViewer
        Function OwnerExtent(owner As Object, bUseAttachments As Boolean) As IEnvelope
        Sub Invalidate(viewer As Object, invalidateDisplayList As Boolean, invalidateSelection As Boolean)
        Sub RefreshViewers()
    End Interface

    Public Interface IScene
        Property Name As String
        Property ExaggerationFactor As Double
        ReadOnly Property SceneGraph As ISceneGraph
        ReadOnly Property Layer(index As Integer) As ILayer
        ReadOnly Property LayerCount As Integer
        ReadOnly Property Layers(Optional uid As UID = Nothing, Optional recursive As Boolean = False) As IEnumLayer
        Sub AddLayer(layer As ILayer, Optional autoArrange As Boolean = False)
        Sub MoveLayer(layer As ILayer, toIndex As Integer)
    End Interface

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D0E02"), CoClass(GetType(SceneClass))>
    Public Interface Scene
        Inherits IScene
    End Interface

    ' The scene is its own scene graph, viewer and camera. Stand-in API: LayerList, CameraBox.
    Public Class SceneClass
        Implements Scene, ISceneGraph, ISceneViewer, ICamera
        Public ReadOnly LayerList As New List(Of ILayer)
        Public CameraBox As IEnvelope
        Public Property Name As String = "Scene layers" Implements IScene.Name
        Public Property ExaggerationFactor As Double = 1 Implements IScene.ExaggerationFactor

        Public ReadOnly Property SceneGraph As ISceneGraph Implements IScene.SceneGraph
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property Layer(index As Integer) As ILayer Implements IScene.Layer
            Get
                Return LayerList(index)
            End Get
        End Property
        Public ReadOnly Property LayerCount As Integer Implements IScene.LayerCount
            Get
                Return LayerList.Count
            End Get
        End Property
        ''' <summary>
        ''' The uid and recursive arguments are ignored, and every scene layer is returned in list
        ''' order. ArcScene keeps only the layers that implement the interface the UID names.
        ''' </summary>
        Public ReadOnly Property Layers(Optional uid As UID = Nothing, Optional recursive As Boolean = False) As IEnumLayer Implements IScene.Layers
            Get
                Return New LayerEnum(New List(Of ILayer)(LayerList))
            End Get
        End Property

        ' A layer added to a scene is put on top and gets its 3-D properties as a layer extension.
        Public Sub AddLayer(layer As ILayer, Optional autoArrange As Boolean = False) Implements IScene.AddLayer
            LayerList.Insert(0, layer)
            Dim ext = CType(layer, ILayerExtensions)
            For i = 0 To ext.ExtensionCount - 1
                If TypeOf ext.Extension(i) Is I3DProperties Then Return
            Next
            ext.AddExtension(New Layer3DProperties())
        End Sub

        Public Sub MoveLayer(layer As ILayer, toIndex As Integer) Implements IScene.MoveLayer
            LayerList.Remove(layer)
            LayerList.Insert(Math.Max(0, Math.Min(toIndex, LayerList.Count)), layer)
        End Sub

        Public ReadOnly Property ActiveViewer As ISceneViewer Implements ISceneGraph.ActiveViewer
            Get
                Return Me
            End Get
        End Property
        Public ReadOnly Property Camera As ICamera Implements ISceneViewer.Camera
            Get
                Return Me
            End Get
        End Property

        ' A layer's extent in the scene: its area of interest, at height 0 (the scene reads no heights).
        Public Function OwnerExtent(owner As Object, bUseAttachments As Boolean) As IEnvelope Implements ISceneGraph.OwnerExtent
            Dim e = CType(owner, ILayer).AreaOfInterest.Envelope
            e.ZMin = 0
            e.ZMax = 0
            Return e
        End Function

        Public Sub Invalidate(viewer As Object, invalidateDisplayList As Boolean, invalidateSelection As Boolean) Implements ISceneGraph.Invalidate
        End Sub
        Public Sub RefreshViewers() Implements ISceneGraph.RefreshViewers
        End Sub

        Public Sub SetDefaultsMBB(extent As IEnvelope) Implements ICamera.SetDefaultsMBB
            CameraBox = extent.Envelope
        End Sub
    End Class

    Public Interface IRasterSurface
        Inherits ISurface
        Property RasterBand As IRasterBand
    End Interface

    <ComImport, Guid("5B9A0A7C-2F51-4B7E-9E52-3F1C0C8D0E03"), CoClass(GetType(RasterSurfaceClass))>
    Public Interface RasterSurface
        Inherits IRasterSurface
    End Interface

    Public Class RasterSurfaceClass
        Implements RasterSurface
        Public Property RasterBand As IRasterBand Implements IRasterSurface.RasterBand
    End Class

    Public Interface I3DProperties
        Property BaseOption As esriBaseOption
        Property BaseSurface As ISurface
        Property DepthPriorityValue As Short
        Sub Apply3DProperties(layer As Object)
    End Interface

    ' A layer's 3-D properties; the scene draws nothing, so applying them changes nothing further.
    Public Class Layer3DProperties
        Implements I3DProperties
        Public Property BaseOption As esriBaseOption Implements I3DProperties.BaseOption
        Public Property BaseSurface As ISurface Implements I3DProperties.BaseSurface
        Public Property DepthPriorityValue As Short Implements I3DProperties.DepthPriorityValue
        Public Sub Apply3DProperties(layer As Object) Implements I3DProperties.Apply3DProperties
        End Sub
    End Class

End Namespace
