' Adds a toolbar command to ArcScene that sets each raster selected in the table of contents to
' take its base heights from its own surface, then fits the view to the selected layers. OnCreate
' stores the application and scene document that the instance methods read, so it must run before
' a click can do anything. A click first runs SetSelectedRastersToSelfBaseHeight, which uses
' GetDocLayers, Get3DPropsFromLayer, GetSurfaceFromLayer and Apply3DProperties to assign base
' surfaces. ZoomToSelectedLayers then merges the selected layers' extents and passes the result to
' the scene camera or the map display. GetLayer, RefreshDocument and GetDocLayers work with both a
' scene document and a map document.
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Reflection

Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Analyst3D
Imports ESRI.ArcGIS.ArcScene
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesRaster
Imports System.IO
Imports ESRI.ArcGIS.Display



''' <summary>
''' ComClass exposes the command to COM under the three GUID constants below, and registration looks
''' the class up by them.
''' </summary>
<ComClass(btnSxSet3DProps.ClassId, btnSxSet3DProps.InterfaceId, btnSxSet3DProps.EventsId)> _
Public Class btnSxSet3DProps
    Inherits BaseCommand

#Region "Class Constants"
    ''' <summary>
    ''' These identifiers are fixed for the COM class, its interface and its events. Changing any of
    ''' them registers the command as a different component.
    ''' </summary>
    Public Const ClassId As String = "898F48FA-43E7-47E3-A71D-982D1E2041C9"
    Public Const InterfaceId As String = "64394FAD-F4E8-4359-810C-0686C37E5B5B"
    Public Const EventsId As String = "617B4F56-A677-4AA4-815C-4B3C1B5C4574"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM, with the registry key of this class passed in.
    ''' </summary>
    <ComRegisterFunction()> _
    Public Shared Sub Reg(ByVal regKey As String)

        'Register the command in the ArcScene commands category
        SxCommands.Register(regKey)

    End Sub

    <ComUnregisterFunction()> _
    Public Shared Sub Unreg(ByVal regKey As String)

        'Unregister the command from the ArcScene commands category
        SxCommands.Unregister(regKey)

    End Sub

#End Region

    ''' <summary>
    ''' Set only in OnCreate. The helpers test its type and the type of its Document to tell a scene
    ''' from a map, and it stays Nothing if the hook is not an IApplication.
    ''' </summary>
    Private m_pApp As IApplication
    ''' <summary>
    ''' Scene document taken when the command is created. SetSelectedRastersToSelfBaseHeight and
    ''' Apply3DProperties use it directly, while the other helpers read m_pApp.Document again.
    ''' </summary>
    Private m_pSxDoc As ISxDocument

    Public Sub New()
        MyBase.New()
        MyBase.m_caption = "Set 3D Properties"
        MyBase.m_category = "Custom Controls" 'localizable text 
        MyBase.m_message = "Set 3D Properties"
        MyBase.m_toolTip = "Sets 3D Properties such as Base Heights" 'localizable text 
        MyBase.m_name = "Set3DProps"    'unique id, non-localizable (e.g. "MyCategory_ArcScenecommand")

        m_enabled = True

        ' The icon comes from a resource embedded in the assembly that holds btnLaunch3dDataView.
        ' If that resource name is not found, the stream is Nothing and building the Bitmap fails.
        Dim thisAssembly As [Assembly] = GetType(btnLaunch3dDataView).Assembly
        Dim resourceStream As System.IO.Stream = thisAssembly.GetManifestResourceStream("Launch3dView.map_rolled_up.bmp")
        m_bitmap = New Bitmap(resourceStream)

    End Sub


    ''' <summary>
    ''' Base heights are set before zooming, so the Z range that ZoomToSelectedLayers reads from the
    ''' scene graph already reflects the new surfaces. An exception from either step is shown in a
    ''' message box and does not reach the host.
    ''' </summary>
    Public Overrides Sub OnClick()

        Try

            SetSelectedRastersToSelfBaseHeight()
            ZoomToSelectedLayers()
        Catch ex As Exception
            MsgBox(ex.ToString & " :Apply3DProperties()")
        End Try


    End Sub

    Private pSxEnvelope As ESRI.ArcGIS.Geometry.IEnvelope
    ''' <summary>
    ''' The host calls this once with its application object. A hook of any other type leaves both
    ''' fields Nothing.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If (Not hook Is Nothing) Then
            If TypeOf hook Is IApplication Then
                m_pApp = hook
                m_pSxDoc = m_pApp.Document
            End If

        End If


    End Sub

    ''' <summary>
    ''' Returns True in every state, so the button can be clicked with no selection. In that case
    ''' GetDocLayers returns an empty array and the zoom exits at once.
    ''' </summary>
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Removes the Launch3DView working folder and everything under it. Both folders are created
    ''' first if they are missing, so the recursive delete always has a target. A failure is written
    ''' to the console and never raised to the caller.
    ''' </summary>
    Public Shared Sub DeleteTemp3DFiles()

        Dim root As String = "c:\temp"
        Dim launch3DDirectory As String = "C:\temp\Launch3DView"

        Try
            If System.IO.Directory.Exists(root) = False Then
                System.IO.Directory.CreateDirectory(root)
            End If

            If System.IO.Directory.Exists(launch3DDirectory) = False Then
                System.IO.Directory.CreateDirectory(launch3DDirectory)
            End If

            Console.WriteLine("I am about to attempt to delete {0}", launch3DDirectory)

            ' Delete this dir and all subdirs.
            System.IO.Directory.Delete(launch3DDirectory, True)

            Console.WriteLine("The Delete operation was successful.")
        Catch e As Exception
            Console.WriteLine("The process failed: {0}", e.ToString())
        End Try



    End Sub

    ''' <summary>
    ''' Gives each selected raster layer base heights from a surface built on its own first band. It
    ''' does nothing outside ArcScene, and non-raster layers in the selection are skipped. The scene
    ''' is invalidated and redrawn once, after the loop, not once per layer.
    ''' </summary>
    Public Sub SetSelectedRastersToSelfBaseHeight()
        Dim i As Integer
        Dim p3DSource As I3DProperties
        Dim pLayer As ILayer
        Dim ppDataSetDest As ISurface = Nothing
        Dim pRLayerDest As IRasterLayer
        ' Make Sure we are in scene
        If InScene() = False Then
            Exit Sub
        End If

        Dim SxEnvelope As IEnvelope
        SxEnvelope = New ESRI.ArcGIS.Geometry.Envelope
        pSxEnvelope = New ESRI.ArcGIS.Geometry.Envelope


        ' Get the selected layers in the Document
        Dim pArrayLayers As IArray
        ' True limits the array to the table-of-contents selection. An empty selection gives an
        ' empty array, so the loop does not run and only the redraw below happens.
        pArrayLayers = GetDocLayers(True)

        If pArrayLayers Is Nothing Then
            Exit Sub
        End If


        ' Loop through selected layers
        For i = 0 To pArrayLayers.Count - 1
            pLayer = pArrayLayers.Element(i)
            If TypeOf pLayer Is IRasterLayer Then
                p3DSource = Get3DPropsFromLayer(pLayer)
                ' A raster with no 3D properties takes no base heights and is passed over.
                If p3DSource Is Nothing Then Continue For
                p3DSource.BaseOption = ESRI.ArcGIS.Analyst3D.esriBaseOption.esriBaseSurface
                ' The layer is found again by name, ignoring case. If two layers share a name, the
                ' surface comes from the first match GetLayer finds in the scene.
                ppDataSetDest = GetSurfaceFromLayer(pLayer.Name)
                ' Do Global Extent - especially for Image Service Layers: the first selected
                ' raster's surface drapes every scene layer, before each selected raster takes its
                ' own. With no raster selected the scene is left as it is.
                If pRLayerDest Is Nothing Then Apply3DProperties(ppDataSetDest)
                pRLayerDest = pLayer
                ' This surface is set after the global pass, so it replaces the shared surface
                ' that Apply3DProperties gave this raster, and each raster ends up on its own
                ' heights.
                p3DSource.BaseSurface = ppDataSetDest
                p3DSource.Apply3DProperties(pLayer)
            End If
        Next i

        ' Marks the active viewer, selection included, for redraw, and RefreshViewers then
        ' repaints so the changed base heights appear.
        m_pSxDoc.Scene.SceneGraph.Invalidate(m_pSxDoc.Scene.SceneGraph.ActiveViewer, True, True)
        m_pSxDoc.Scene.SceneGraph.RefreshViewers()

    End Sub

    ''' <summary>
    ''' Takes the first layer extension that is an I3DProperties; returns Nothing when the layer has
    ''' none.
    ''' </summary>
    Private Function Get3DPropsFromLayer(ByVal pLayer As ESRI.ArcGIS.Carto.ILayer) As ESRI.ArcGIS.Analyst3D.I3DProperties
        Dim j As Integer
        Dim p3DProps As I3DProperties
        p3DProps = Nothing

        Dim pLayerExtensions As ESRI.ArcGIS.Carto.ILayerExtensions
        pLayerExtensions = pLayer
        ' Extensions are checked in order and the first I3DProperties wins. A layer with zero
        ' extensions skips the loop and returns Nothing.
        For j = 0 To pLayerExtensions.ExtensionCount - 1
            p3DProps = TryCast(pLayerExtensions.Extension(j), I3DProperties)
            If Not p3DProps Is Nothing Then
                Return p3DProps
            End If
        Next j

        Return p3DProps

    End Function

    ''' <summary>
    ''' Builds a surface for the named layer. A raster layer gives a new RasterSurface over band 0
    ''' of its raster, and a TIN layer gives its TIN dataset. An unknown name, another layer type,
    ''' or a raster layer with no raster gives Nothing. sLayer is passed ByRef but only read.
    ''' </summary>
    Private Function GetSurfaceFromLayer(ByRef sLayer As String) As ESRI.ArcGIS.Geodatabase.ISurface
        ' Returns BaseSurface as ISurface
        Dim pBandCol As IRasterBandCollection
        Dim pLayer As ILayer
        pLayer = GetLayer(sLayer)
        If pLayer Is Nothing Then
            Return Nothing
        End If

        Dim pRLayer As IRasterLayer
        Dim pRSurface As IRasterSurface
        If TypeOf pLayer Is IRasterLayer Then
            pRLayer = pLayer
            Dim sName As String
            ' The surface is built from the layer's own raster, not taken from a base surface
            ' an earlier run set.
            If pRSurface Is Nothing Then
                If pRLayer.Raster Is Nothing = False Then
                    pRSurface = New ESRI.ArcGIS.Analyst3D.RasterSurface
                    pBandCol = pRLayer.Raster
                    ' Only the first band is used, so a multiband image takes its heights from
                    ' band 0 alone.
                    pRSurface.RasterBand = pBandCol.Item(0)
                    sName = pLayer.Name
                End If
            End If
            GetSurfaceFromLayer = pRSurface
        ElseIf TypeOf pLayer Is ESRI.ArcGIS.Carto.ITinLayer Then
            Dim pTLayer As ITinLayer
            pTLayer = pLayer
            GetSurfaceFromLayer = pTLayer.Dataset
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Searches the scene, or else the focus map, by name with case ignored, including layers
    ''' inside groups, and returns the first match. For example, "roads" finds a layer named
    ''' "ROADS". It returns Nothing when neither a name nor an index matches.
    ''' </summary>
    Private Function GetLayer(ByVal sLayer As String) As ILayer
        Dim pEnumLayer As IEnumLayer
        Dim pLayer As ILayer
        Dim pMxDoc As IMxDocument
        If TypeOf m_pApp.Document Is ESRI.ArcGIS.ArcScene.ISxDocument Then
            Dim pSxDoc As ISxDocument
            pSxDoc = m_pApp.Document
            ' Layers inside group layers are searched too, as in the map search below.
            pEnumLayer = pSxDoc.Scene.Layers(Nothing, True)
            pLayer = pEnumLayer.Next
            Do Until pLayer Is Nothing
                If UCase(sLayer) = UCase(pLayer.Name) Then
                    Return pLayer
                End If
                pLayer = pEnumLayer.Next
            Loop

        ElseIf TypeOf m_pApp.Document Is IMxDocument Then
            pMxDoc = m_pApp.Document
            pEnumLayer = pMxDoc.FocusMap.Layers(Nothing, True)
            pLayer = pEnumLayer.Next
            Do Until pLayer Is Nothing
                If UCase(sLayer) = UCase(pLayer.Name) Then
                    Return pLayer
                End If
                pLayer = pEnumLayer.Next
            Loop

        End If
        ' Only a number that names no layer is used as a layer index, so a layer called "2" is
        ' found by its name, not taken from position 2.
        If IsNumeric(sLayer) = True Then
            If TypeOf m_pApp.Document Is ESRI.ArcGIS.ArcScene.ISxDocument Then
                Dim pSxDoc As ISxDocument
                pSxDoc = m_pApp.Document
                ' The index counts top-level layers only, unlike the name search above, which also
                ' looks inside group layers.
                Return pSxDoc.Scene.Layer(CInt(sLayer))
            ElseIf TypeOf m_pApp.Document Is IMxDocument Then
                pMxDoc = m_pApp.Document
                Return pMxDoc.FocusMap.Layer(CInt(sLayer))
            End If
        End If
        ' If we get here it was not found
        Return Nothing
    End Function


    ''' <summary>
    ''' Drapes every top-level scene layer over the given surface through its 3D properties
    ''' extension. Rasters also get depth priority 10, and feature layers are applied and then moved
    ''' to the top. An exception ends the pass, so the layers not yet visited keep their old
    ''' settings, and the error is reported in a message box.
    ''' </summary>
    Public Sub Apply3DProperties(ByRef psurf As ESRI.ArcGIS.Geodatabase.ISurface)
        Dim pSxDoc As ISxDocument
        pSxDoc = m_pSxDoc
        Dim p3DScene As IScene
        p3DScene = pSxDoc.Scene

        Dim pEnumLayer As IEnumLayer
        ' Passing False lists only top-level layers, so layers nested in group layers are not
        ' changed here.
        pEnumLayer = p3DScene.Layers(Nothing, False)


        Dim pLayer As ILayer
        pLayer = pEnumLayer.Next
        Dim p3DSource As I3DProperties
        p3DSource = Nothing
        Try
            Do
                Dim pLayerExtensions As ESRI.ArcGIS.Carto.ILayerExtensions
                Dim i As Integer
                ' Find Hidden 3D Properties Interface on Layer
                pLayerExtensions = pLayer
                For i = 0 To pLayerExtensions.ExtensionCount - 1
                    If TypeOf pLayerExtensions.Extension(i) Is ESRI.ArcGIS.Analyst3D.I3DProperties Then
                        p3DSource = pLayerExtensions.Extension(i)
                        Exit For
                    End If
                Next i

                Dim pRLayer As IRasterLayer
                Dim pFLayer As IFeatureLayer
                If TypeOf pLayer Is ESRI.ArcGIS.Carto.IRasterLayer Then
                    pRLayer = pLayer
                    pLayerExtensions = pRLayer

                    p3DSource.BaseOption = ESRI.ArcGIS.Analyst3D.esriBaseOption.esriBaseSurface
                    p3DSource.BaseSurface = psurf
                    p3DSource.DepthPriorityValue = 10
                    p3DSource.Apply3DProperties(pRLayer)
                End If

                If TypeOf pLayer Is ESRI.ArcGIS.Carto.IFeatureLayer Then
                    pFLayer = pLayer
                    pLayerExtensions = pFLayer
                    With p3DSource
                        .BaseOption = ESRI.ArcGIS.Analyst3D.esriBaseOption.esriBaseSurface
                        .BaseSurface = psurf
                        .Apply3DProperties(pFLayer)
                    End With
                    ' Each feature layer goes to index 0 as it is reached, so after the pass the
                    ' feature layers sit at the top in the reverse of the order they were visited.
                    p3DScene.MoveLayer(pFLayer, 0)
                End If

                pLayer = pEnumLayer.Next
            Loop Until pLayer Is Nothing

        Catch ex As Exception
            MsgBox(Err.Number & ": " & Err.Description & "Apply3DProperties()")
        End Try
    End Sub


    ''' <summary>
    ''' Fits the view to the union of the selected layers' areas of interest. In ArcScene, the Z
    ''' range comes from each layer's scene-graph extent and the box becomes the camera's default
    ''' bounds. In ArcMap the box becomes the visible bounds and its Z values stay 0.
    ''' </summary>
    Public Sub ZoomToSelectedLayers()

        ' Get the selected layers in the Document
        Dim pArrayLayers As IArray
        pArrayLayers = GetDocLayers(True)
        If pArrayLayers Is Nothing Then
            Exit Sub
        Else
            If pArrayLayers.Count < 1 Then
                Exit Sub
            End If
        End If

        Dim maxZ, minZ As Double
        Dim bInMap, bInScene As Boolean
        Dim p3DScene As IScene
        Dim pLayerEnv As IEnvelope
        Dim pLayer As ILayer
        Dim SxEnvelope As IEnvelope
        pLayerEnv = New Envelope
        SxEnvelope = New Envelope
        bInScene = InScene()
        bInMap = InMap()
        ' The first selected layer sets the starting bounds, which the loop below only widens.
        pLayer = pArrayLayers.Element(0)

        ' Get Initial Extents
        Dim ext As IEnvelope
        ext = pLayer.AreaOfInterest
        Dim x1 As Double = ext.XMin
        Dim x2 As Double = ext.XMax
        Dim y1 As Double = ext.YMin
        Dim y2 As Double = ext.YMax
        If bInScene Then
            p3DScene = GetScene()
            pLayerEnv = p3DScene.SceneGraph.OwnerExtent(pLayer, False)
            maxZ = pLayerEnv.ZMax
            minZ = pLayerEnv.ZMin
        End If
        ext = Nothing

        ' Loop through selected layers
        Dim i As Integer
        Dim Layerext As IEnvelope
        ' Starts at 1 because element 0 already set the bounds. For example, x ranges 0..10 and
        ' 5..20 widen x1..x2 to 0..20.
        For i = 1 To pArrayLayers.Count - 1
            pLayer = pArrayLayers.Element(i)
            Layerext = pLayer.AreaOfInterest
            If Layerext.XMax > x2 Then
                x2 = Layerext.XMax
            End If
            If Layerext.XMin < x1 Then
                x1 = Layerext.XMin
            End If
            If Layerext.YMax > y2 Then
                y2 = Layerext.YMax
            End If
            If Layerext.YMin < y1 Then
                y1 = Layerext.YMin
            End If
            If bInScene Then
                ' p3DScene was set before the loop whenever bInScene is True, so it is valid here.
                pLayerEnv = p3DScene.SceneGraph.OwnerExtent(pLayer, False)
                If pLayerEnv.ZMax > maxZ Then
                    maxZ = pLayerEnv.ZMax
                End If
                If pLayerEnv.ZMin < minZ Then
                    minZ = pLayerEnv.ZMin
                End If
            End If
            Layerext = Nothing
        Next i

        Dim pZEnvelope As ESRI.ArcGIS.Geometry.IZAware
        pZEnvelope = SxEnvelope
        pZEnvelope.ZAware = True
        With SxEnvelope
            .XMin = x1
            .XMax = x2
            .YMin = y1
            .YMax = y2
            .ZMin = minZ
            .ZMax = maxZ
        End With
        ' Any host that is neither ArcScene nor ArcMap leaves the view alone and skips the
        ' refresh.
        If bInScene Then
            Dim pSxDoc As ISxDocument
            pSxDoc = m_pApp.Document
            pSxDoc.Scene.SceneGraph.ActiveViewer.Camera.SetDefaultsMBB(SxEnvelope)
        ElseIf bInMap Then
            Dim pMxDoc As IMxDocument
            Dim pDis As IDisplayTransformation
            pMxDoc = m_pApp.Document
            pDis = pMxDoc.ActiveView.ScreenDisplay.DisplayTransformation
            pDis.VisibleBounds = SxEnvelope
        Else
            Exit Sub
        End If
        ' Redraws the scene or map so the new view bounds take effect.
        RefreshDocument()
    End Sub

    ''' <summary>
    ''' In a scene, this invalidates the active viewer, including the selection unless False is
    ''' passed, and then refreshes all viewers. Any other document is treated as a map document and
    ''' its active view is refreshed.
    ''' </summary>
    Public Sub RefreshDocument(Optional ByVal bInvalidateSelection As Boolean = True)
        If TypeOf m_pApp.Document Is ISxDocument Then
            Dim pSxDoc As ISxDocument
            pSxDoc = m_pApp.Document
            pSxDoc.Scene.SceneGraph.Invalidate(pSxDoc.Scene.SceneGraph.ActiveViewer, True, bInvalidateSelection)
            pSxDoc.Scene.SceneGraph.RefreshViewers()
        Else
            Dim pMxDoc As IMxDocument
            pMxDoc = m_pApp.Document
            pMxDoc.ActiveView.Refresh()

        End If
    End Sub

    ''' <summary>
    ''' Returns Nothing outside ArcScene or when reading the document fails. Callers check InScene
    ''' before using the result.
    ''' </summary>
    Private Function GetScene() As IScene
        Try
            If Not TypeOf m_pApp Is ISxApplication Then Return Nothing
            Dim pSxDoc As ISxDocument = m_pApp.Document
            Return pSxDoc.Scene
        Catch ex As Exception
            Return Nothing
        End Try


    End Function
    ''' <summary>
    ''' When bOnlySelected is False, returns the top-level layers of the scene or the focus map.
    ''' Otherwise it returns the table-of-contents selection: several items arrive as an ISet whose
    ''' layers are copied, and a single item arrives as an ILayer. With nothing selected, or a
    ''' selected item that is not a layer, the result is an empty array, never Nothing.
    ''' </summary>
    Private Function GetDocLayers(Optional ByVal bOnlySelected As Boolean = False) As IArray
        Dim i As Integer
        Dim pSel As Object
        Dim pLayer As ILayer
        Dim pArray As IArray
        Dim pMxDoc As IMxDocument
        Dim pSet As ISet
        Dim pActiveScene As IScene
        Dim pSxDoc As ISxDocument
        Dim pSxContentsView As ISxContentsView
        Dim pContentsView As IContentsView = Nothing
        pSel = Nothing
        pSxContentsView = Nothing
        GetDocLayers = New ESRI.ArcGIS.esriSystem.ArrayClass
        If TypeOf m_pApp.Document Is ISxDocument Then
            pSxDoc = m_pApp.Document
            pActiveScene = pSxDoc.Scene
            ' Get All Layers
            If bOnlySelected = False Then
                pArray = New ESRI.ArcGIS.esriSystem.ArrayClass
                For i = 0 To pActiveScene.LayerCount - 1
                    pArray.Add(pActiveScene.Layer(i))
                Next i
                Return pArray
            End If

            ' Only the first contents view of the scene is read for the selection.
            pSxContentsView = pSxDoc.ContentsView(0)
        ElseIf TypeOf m_pApp.Document Is IMxDocument Then
            pMxDoc = m_pApp.Document
            ' Get All Layers
            If bOnlySelected = False Then
                pArray = New ESRI.ArcGIS.esriSystem.ArrayClass
                For i = 0 To pMxDoc.FocusMap.LayerCount - 1
                    pArray.Add(pMxDoc.FocusMap.Layer(i))
                Next i
                Return pArray
            End If
            pContentsView = pMxDoc.ContentsView(0)
        End If

        ' Now See if any layers are selected in TOC
        If Not pContentsView Is Nothing Then
            If pContentsView.SelectedItem Is Nothing Then
                ' Exit Function returns the empty array assigned at the start.
                Exit Function
            End If
            pSel = pContentsView.SelectedItem
        ElseIf Not pSxContentsView Is Nothing Then
            If pSxContentsView.SelectedItem Is Nothing Then
                Exit Function
            End If
            pSel = pSxContentsView.SelectedItem
        End If

        pArray = New ESRI.ArcGIS.esriSystem.ArrayClass

        If TypeOf pSel Is ISet Then
            pSet = pSel
            pSet.Reset()
            For i = 0 To pSet.Count
                pLayer = pSet.Next
                ' Entries that come back as Nothing are skipped rather than added to the array.
                If pLayer Is Nothing = False Then pArray.Add(pLayer)
            Next i
        ElseIf TypeOf pSel Is ILayer Then
            pLayer = pSel
            pArray.Add(pLayer)
        End If
        Return pArray
    End Function
    ''' <summary>
    ''' True only when the host implements ISxApplication. A Nothing m_pApp gives False.
    ''' </summary>
    Private Function InScene() As Boolean
        Try
            If TypeOf m_pApp Is ISxApplication Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True only when the host implements IMxApplication, so ZoomToSelectedLayers can choose the
    ''' map branch.
    ''' </summary>
    Private Function InMap() As Boolean
        Try
            If TypeOf m_pApp Is ESRI.ArcGIS.ArcMapUI.IMxApplication Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False

        End Try
    End Function

End Class
