' Adds a GPS-located point feature to a survey layer in ArcMap, with an optional shift by a typed
' distance and bearing, and with attributes typed into this form. On Load, the window finds the
' first top-level feature layer whose name contains "_op" and makes sure its class is shown in the
' map. It then calls LoadCapturePoint, which picks the geographic and projected references, reads
' the GPS fix, applies any offset, and fills the observation-kind list from the workspace domain.
' The store button writes the feature and records its OID in the shared iPointFID, and the
' hyperlink button requires that OID. The offset text boxes only update dProjectionOffset and
' dProjectionBearing, and the values take effect on the next LoadCapturePoint, run by the collect
' button.
Imports System
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Data
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesGDB
''' <summary>
''' Acts both as a WinForms form and as the ArcMap dockable window definition, whose members supply
''' the caption, the window handle and the hook.
''' </summary>
Public Class CollectPointWin
    Inherits System.Windows.Forms.Form
    Implements ESRI.ArcGIS.Framework.IDockableWindowDef

    ''' <summary>
    ''' Set from the hook in OnCreate and released in OnDestroy; the capture logic uses pApplication
    ''' and pMxDoc from the Load handler instead.
    ''' </summary>
    Private m_app As IApplication
    Private m_mxDoc As IMxDocument
    Private m_mxDocument As MxDocument
    Private m_map As Map
    Private m_pageLayout As PageLayout
    Private dNewDocE As ESRI.ArcGIS.ArcMapUI.IDocumentEvents_NewDocumentEventHandler
    Private dOpenDocE As ESRI.ArcGIS.ArcMapUI.IDocumentEvents_OpenDocumentEventHandler
    Private dMapsChangedE As ESRI.ArcGIS.ArcMapUI.IDocumentEvents_MapsChangedEventHandler
    Private dSelChangedE As ESRI.ArcGIS.Carto.IActiveViewEvents_SelectionChangedEventHandler
    Private dFocusMapChangedE As ESRI.ArcGIS.Carto.IActiveViewEvents_FocusMapChangedEventHandler

    ' Public variables
    Public dProjectionOffset As Double = 0.0
    ''' <summary>
    ''' Bearing in degrees, 0 to 360, clockwise from north (positive Y), set by
    ''' txtBearing_TextChanged. dProjectionOffset is in map units, and zero means no shift.
    ''' </summary>
    Public dProjectionBearing As Double = 0.0
    ''' <summary>
    ''' Stays -1 until AddDocPoint stores a feature, then holds that feature's OID. Being Shared, it
    ''' outlives one window instance, and btnHyperlink_Click refuses to run while it is negative.
    ''' </summary>
    Public Shared iPointFID As Integer = -1
    Public Shared pDocPointFeatClass As IFeatureClass
    Public Shared pSurveyAreaFeatureLayer As IFeatureLayer

    ''' <summary>
    ''' Passed ByRef to GetFeatureDBAndDS, which overwrites both with the dataset name and workspace
    ''' path of the layer it finds.
    ''' </summary>
    Private sCALTAVOFeatDS As String = "TX439_op"
    Private sCALTAVOFeatDB As String = "c:\SollaRa\testdata\PG439.mdb"


    Private pApplication As IApplication
    Private pMxDoc As IMxDocument
    Private pAppROT As IAppROT
    Private pActiveView As IActiveView
    Private pMap As IMap
    ''' <summary>
    ''' The "_op" layer chosen by GetFeatureDBAndDS; its class receives the points, and hyperlinks
    ''' are attached to it.
    ''' </summary>
    Private pFLayer As IFeatureLayer

    ''' <summary>
    ''' m_pSRp and m_pPCS are set only for a projected map; sProj ("GCS" or "Proj") tells
    ''' GetGpsLocationInMapUnits whether to reproject.
    ''' </summary>
    Private m_pSRp As ESRI.ArcGIS.Geometry.ISpatialReference ' projected system
    Private m_pSRg As ESRI.ArcGIS.Geometry.ISpatialReference ' geographic system
    Private m_pPCS As ESRI.ArcGIS.Geometry.IProjectedCoordinateSystem
    Private sProj As String
    ''' <summary>
    ''' Filled by LoadCapturePoint and indexed by cbObsKind.SelectedIndex in StoreFeatureAttributes,
    ''' so a domain code, not its display name, is written.
    ''' </summary>
    Private sObsKind(127) As String
    ''' <summary>
    ''' Reset to False at each capture and set True by the store button.
    ''' </summary>
    Public Shared bFeatureStored As Boolean

    Dim pDocument As IDocument
    ''' <summary>
    ''' The location after any offset, kept from LoadCapturePoint until the store button uses it.
    ''' </summary>
    Dim pPoint As IPoint

    Dim pFeatLayer As IFeatureLayer
    Dim pFeatDataset As IDataset

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub


#Region "Public properties"
    '
    'Return the dockable window title caption.
    '	
    Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.Framework.IDockableWindowDef.Caption
        Get
            Return "Collect Point Feature"
        End Get
    End Property
    '
    'Return the handle to the dockable window forms window.
    '
    Public ReadOnly Property ChildHWND() As Integer Implements ESRI.ArcGIS.Framework.IDockableWindowDef.ChildHWND
        Get
            Return Me.Handle.ToInt32
        End Get
    End Property

#End Region


    '
    'Return the dockable window name.
    '
    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.Framework.IDockableWindowDef.Name
        Get
            Return ""
        End Get
    End Property
    ''' <summary>
    ''' Only an ArcMap hook is accepted; any other hook leaves the m_ fields Nothing. The focus map
    ''' and page layout are captured once, here.
    ''' </summary>
    Public Sub OnCreate(ByVal hook As Object) Implements ESRI.ArcGIS.Framework.IDockableWindowDef.OnCreate
        'Hold a reference to the hook passed in.  
        If TypeOf hook Is IMxApplication Then
            m_app = CType(hook, IApplication)
            m_mxDoc = CType(m_app.Document, ESRI.ArcGIS.ArcMapUI.IMxDocument)
            m_mxDocument = CType(m_app.Document, ESRI.ArcGIS.ArcMapUI.MxDocument)
            m_map = CType(m_mxDoc.FocusMap, Map)
            m_pageLayout = CType(m_mxDoc.PageLayout, PageLayout)
        End If
    End Sub
    Public Sub OnDestroy() Implements IDockableWindowDef.OnDestroy
        'Perform any cleanup before the doc win is destroyed.
        'e.g. hook variable release
        m_mxDoc = Nothing
        m_mxDocument = Nothing
        m_map = Nothing
        m_pageLayout = Nothing
        m_app = Nothing
    End Sub

    Public ReadOnly Property UserData() As Object Implements ESRI.ArcGIS.Framework.IDockableWindowDef.UserData
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Switches to offset-entry mode: enables the distance and bearing boxes, shows the offset
    ''' group and swaps the offset button for the collect button. btnCollectPoint_Click reverses
    ''' each change.
    ''' </summary>
    Private Sub btnOffset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOffset.Click
        txtDistance.Enabled = True
        txtBearing.Enabled = True
        grpOffset.Visible = True
        gbDefinePoint.Visible = False
        btnCollectPoint.Visible = True
        btnOffset.Visible = False
    End Sub

    Private Sub btnHyperlink_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnHyperlink.Click
        Dim pPntProc As New Process
        Dim pCamProc As New Process
        Dim pHypCtr As ESRI.ArcGIS.Carto.IHyperlinkContainer
        Dim pHyperlink As ESRI.ArcGIS.Carto.IHyperlink
        Dim sFilter As String

        If iPointFID < 0 Then
            MsgBox("A GPS point has not been added yet.")
            Exit Sub
        End If
        ' Two description|pattern pairs; the trailing "|" on the first line separates the image
        ' pair from the audio pair.
        sFilter = "Image Files(*.BMP;*.JPG;*.GIF)|*.BMP;*.JPG;*.GIF|"
        sFilter += "Audio Files (*.WAV;*.WMA;*.WAX;*.MP3;*.M3U;*.AIF;*.AIFC;*.AIFF)|"
        sFilter += "*.WAV;*.WMA;*.WAX;*.MP3;*.M3U;*.AIF;*.AIFC;*.AIFF"
        OpenFileDialog1.Filter = sFilter
        OpenFileDialog1.ShowDialog()
        ' FileName is cleared after a successful add, so a later cancelled dialog leaves it empty
        ' and nothing is added again.
        If OpenFileDialog1.FileName <> "" Then
            Try
                pHyperlink = New ESRI.ArcGIS.Carto.HyperlinkClass
                pHyperlink.Link = OpenFileDialog1.FileName
                ' Binds the link to the most recently stored feature. The document type lets
                ' ArcMap open the file with its associated program.
                pHyperlink.FeatureId = iPointFID
                pHyperlink.LinkType = ESRI.ArcGIS.Carto.esriHyperlinkType.esriHyperlinkTypeDocument
                ' The layer, cast to its hyperlink container, holds the link.
                pHypCtr = pFLayer
                pHypCtr.AddHyperlink(pHyperlink)
                OpenFileDialog1.FileName = ""
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    Private Sub CollectPointWin_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' The first entry of the running object table is taken as the ArcMap session, independent
        ' of the hook passed to OnCreate.
        pAppROT = New AppROTClass
        pApplication = pAppROT.Item(0)
        pMxDoc = pApplication.Document
        pMap = pMxDoc.FocusMap
        pActiveView = pMxDoc.ActiveView
        ' GetFeatureDBAndDS also sets pFLayer, which the next line needs, so it must succeed
        ' first; without an "_op" layer the window closes.
        If GetFeatureDBAndDS(sCALTAVOFeatDB, sCALTAVOFeatDS) = False Then
            MsgBox("There is no survey dataset in this map.  Load one and try again.")
            Close()
            Exit Sub
        End If

        ' The layer's own class, whatever its workspace (personal geodatabase, shapefile, ...).
        pDocPointFeatClass = pFLayer.FeatureClass
        ' The class comes from a layer already in the map, so this normally returns an existing
        ' layer rather than adding a duplicate.
        pSurveyAreaFeatureLayer = AddLayerIfNotThere(pDocPointFeatClass, pMap)
        pActiveView.Refresh()
        grpOffset.Visible = False

        LoadCapturePoint()
    End Sub

    ''' <summary>
    ''' Runs at Load and on each collect click, so every run takes a fresh GPS fix and rebuilds the
    ''' observation list.
    ''' </summary>
    Private Sub LoadCapturePoint()
        Dim pCodedValueDomain As ESRI.ArcGIS.Geodatabase.ICodedValueDomain
        Dim pWorkspaceDomains As ESRI.ArcGIS.Geodatabase.IWorkspaceDomains
        Dim pWorkspace As ESRI.ArcGIS.Geodatabase.IWorkspace
        Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset
        Dim pDomain As ESRI.ArcGIS.Geodatabase.IDomain

        Dim i As Integer
        ' Set the spatial references for the map document and the geographic (map projection is false)

        If pMap.SpatialReference.Name Like "*GCS*" Then
            m_pSRg = pMap.SpatialReference
            sProj = "GCS"
        Else
            m_pSRp = pMap.SpatialReference
            m_pPCS = m_pSRp
            m_pSRg = m_pPCS.GeographicCoordinateSystem
            sProj = "Proj"
        End If

        ' Start to read and convert gps coordinates to an ITM point
        ' Show form for the point attributes that are going to be written with the point
        bFeatureStored = False

        pDocument = pMxDoc
        pFeatLayer = pSurveyAreaFeatureLayer
        Dim pPointLocation As IPoint

        ' Get location from GPS
        pPointLocation = GetGpsLocationInMapUnits()
        ' Nothing means the GPS reported exactly 0,0, which is treated as no fix.
        If pPointLocation Is Nothing Then
            MsgBox("Unable to communicate with GPS.  Check connection status.")
            Close()
            Exit Sub
        End If
        ' Set point location, offset by bearing and distance, if necessary
        If dProjectionOffset > 0.0 Then
            pPoint = ProjectPointBearingDistance(pPointLocation, dProjectionOffset, dProjectionBearing)
        Else
            pPoint = pPointLocation
        End If

        ' Set the observation list
        pDataset = pDocPointFeatClass
        pWorkspace = pDataset.Workspace
        pWorkspaceDomains = pWorkspace
        pDomain = pWorkspaceDomains.DomainByName("Observation kind")
        pCodedValueDomain = pDomain
        cbObsKind.Items.Clear()
        ' sObsKind runs parallel to the combo items: item i shows name i and stores code i. The
        ' array holds 128 entries. Without the domain the list stays empty.
        If Not pCodedValueDomain Is Nothing Then
            For i = 0 To pCodedValueDomain.CodeCount - 1
                cbObsKind.Items.Add(pCodedValueDomain.Name(i))
                sObsKind(i) = pCodedValueDomain.Value(i)
            Next
        End If
        ' Selecting the first item keeps SelectedIndex valid for the array lookup in
        ' StoreFeatureAttributes.
        If cbObsKind.Items.Count > 0 Then cbObsKind.SelectedIndex = 0

        ' No feature is created yet; that waits for the store button and AddDocPoint.
        CreateDocPoint(pPoint)
    End Sub
    ''' <summary>
    ''' Scans only top-level layers, in map order, and returns on the first FeatureLayer whose name
    ''' contains "_op". For layers "roads", "TX439_op" and "B_op", TX439_op is chosen.
    ''' </summary>
    Private Function GetFeatureDBAndDS(ByRef sFeatDB As String, ByRef sFeatDS As String) As Boolean
        Dim j As Integer
        Dim pFeatClass As IFeatureClass
        For j = 0 To pMap.LayerCount - 1
            If TypeOf (pMap.Layer(j)) Is FeatureLayer Then
                If InStr(pMap.Layer(j).Name, "_op") > 0 Then
                    pFLayer = pMap.Layer(j)
                    pFeatClass = pFLayer.FeatureClass
                    sFeatDS = CType(pFeatClass, IDataset).Name
                    sFeatDB = CType(pFeatClass, IDataset).Workspace.PathName
                    Return True
                End If
            End If
        Next

        Return False
    End Function
    ''' <summary>
    ''' Matches on object identity of the feature class across top-level layers. If none matches,
    ''' adds a new layer named by the class alias and returns it.
    ''' </summary>
    Public Shared Function AddLayerIfNotThere(ByVal pFClass As IFeatureClass, ByVal pMap As IMap) As IFeatureLayer
        Dim i As Integer
        Dim pFLayer As IFeatureLayer


        ' Check to see if layer is already in current map
        For i = 0 To pMap.LayerCount - 1
            If TypeOf (pMap.Layer(i)) Is IFeatureLayer Then
                pFLayer = CType(pMap.Layer(i), IFeatureLayer)
                If pFLayer.FeatureClass Is pFClass Then
                    Return pFLayer
                End If
            End If
        Next

        ' If not already there, add workspace layer to map
        pFLayer = New FeatureLayerClass
        pFLayer.FeatureClass = pFClass
        pFLayer.Name = pFClass.AliasName
        pMap.AddLayer(pFLayer)
        Return pFLayer

    End Function
    ''' <summary>
    ''' Opens a class from a personal geodatabase file through the Access workspace factory. A
    ''' missing file or any failure shows a message and returns Nothing.
    ''' </summary>
    Public Shared Function OpenFeatureClass(ByVal sPathAndName As String, ByVal sClassName As String) As IFeatureClass
        Dim pWorkspaceFactory As IWorkspaceFactory
        Dim pFeatureWorkspace As IFeatureWorkspace
        Dim pFClass As IFeatureClass

        Try
            If Not System.IO.File.Exists(sPathAndName) Then
                MsgBox("File " & sPathAndName & " does not exist.")
                Return Nothing
            End If

            pWorkspaceFactory = New AccessWorkspaceFactoryClass
            pFeatureWorkspace = pWorkspaceFactory.OpenFromFile(sPathAndName, 0)
            pFClass = pFeatureWorkspace.OpenFeatureClass(sClassName)
            Return pFClass

        Catch ex As Exception
            MsgBox("OpenFeatureClass: " & ex.Message)
            Return Nothing
        End Try

    End Function


    ''' <summary>
    ''' Returns to point-definition mode and recaptures. The offset values stay in the fields even
    ''' though the boxes are disabled, so entering distance 10 and bearing 90 and then clicking here
    ''' stores a point 10 units east of the fix.
    ''' </summary>
    Private Sub btnCollectPoint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCollectPoint.Click
        grpOffset.Visible = False
        gbDefinePoint.Visible = True
        btnCollectPoint.Visible = False
        btnOffset.Visible = True
        txtDistance.Enabled = False
        txtBearing.Enabled = False

        LoadCapturePoint()


    End Sub

    ''' <summary>
    ''' Fires on every keystroke, so only the newest character is checked.
    ''' </summary>
    Private Sub txtBearing_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtBearing.TextChanged
        Dim dBearing As Double
        Dim iLen As Integer
        Dim sLastChar As String
        Dim sDigits As String = "0123456789."
        ' return if user has not yet completed a number that could be in range of
        ' a valid bearing
        If txtBearing.Text = "" Then
            Exit Sub
        End If

        iLen = Len(txtBearing.Text)
        sLastChar = Mid(txtBearing.Text, iLen)
        If InStr(sDigits, sLastChar) <= 0 Then
            MsgBox("You must enter a valid digit or period.")
            ' Removing the bad character raises TextChanged again with the shorter text.
            txtBearing.Text = Mid(txtBearing.Text, 1, iLen - 1)
            Exit Sub
        End If

        Try
            ' Val reads the leading numeric part, so "1.2.3" gives 1.2. The range is inclusive,
            ' and "365" clears the box; a cleared box leaves dProjectionBearing at its last value.
            dBearing = Val(txtBearing.Text)
            If dBearing < 0 Or dBearing > 360 Then
                MsgBox("You must enter a valid number between 0 and 360.")
                txtBearing.Text = ""
                Exit Sub
            End If
            dProjectionBearing = dBearing
        Catch ex As Exception
            MsgBox("You must enter a valid number between 0 and 360.")
            txtBearing.Text = ""

        End Try

    End Sub

    Private Sub txtDistance_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDistance.TextChanged
        Dim dDistance As Double
        Dim iLen As Integer
        Dim sLastChar As String
        Dim sDigits As String = "0123456789."

        ' return if user has not yet completed a number that could be in range of
        ' a valid positive distance; an empty box means no offset
        If txtDistance.Text = "" Then
            dProjectionOffset = 0.0
            Exit Sub
        End If

        Try
            dDistance = Val(txtDistance.Text)
            iLen = Len(txtDistance.Text)
            If dDistance < 0 Then
                MsgBox("You must enter a valid digit or period.")
                txtDistance.Text = Mid(txtDistance.Text, 1, iLen - 1)
                Exit Sub
            End If

            ' Check to see if last character is a digit or a period
            sLastChar = Mid(txtDistance.Text, iLen)
            If InStr(sDigits, sLastChar) <= 0 Then
                MsgBox("You must enter a valid digit or period.")
                txtDistance.Text = Mid(txtDistance.Text, 1, iLen - 1)
                Exit Sub
            End If
            ' A value of 0 is stored but causes no shift, because LoadCapturePoint applies only
            ' positive offsets.
            dProjectionOffset = dDistance
        Catch ex As Exception
            MsgBox("You must enter a valid positive number.")
            txtDistance.Text = ""
        End Try

    End Sub

    Private Sub CreateDocPoint(ByVal pPoint As IPoint)
        If pDocPointFeatClass Is Nothing Then
            Exit Sub
        End If
        pFeatDataset = pDocPointFeatClass

    End Sub
    ''' <summary>
    ''' Creates the feature, sets its shape, fills the attributes, and writes it with Store. If any
    ''' step throws, iPointFID keeps its previous value.
    ''' </summary>
    Public Sub AddDocPoint(ByVal pFClass As IFeatureClass, ByVal pPnt As IPoint, ByVal pL As IFeatureLayer)

        Dim pFeat As IFeature

        Try
            pFeat = pFClass.CreateFeature
            pFeat.Shape = pPnt

            StoreFeatureAttributes(pFeat)
            pFeat.Store()
            iPointFID = pFeat.OID
        Catch ex As Exception
            MsgBox("AddDocPoint: " & ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Looks up each field by name; a field the class lacks (index -1) is skipped, so this works on
    ''' classes with any subset of these fields.
    ''' </summary>
    Public Sub StoreFeatureAttributes(ByVal pFeat As IFeature)
        Dim iField As Integer

        iField = pFeat.Fields.FindField("date_coll")
        If iField > -1 Then
            Try
                ' The date is converted to text in the current culture and cut to its first 10
                ' characters.
                pFeat.Value(iField) = Mid(System.DateTime.Today, 1, 10)
            Catch ex As Exception
                MsgBox("Date field is too long.")
            End Try
        End If
        iField = pFeat.Fields.FindField("obs_id")
        If iField > -1 Then
            pFeat.Value(iField) = tbSiteID.Text
        End If
        iField = pFeat.Fields.FindField("coll_by")
        If iField > -1 Then
            pFeat.Value(iField) = tbCollBy.Text
        End If
        iField = pFeat.Fields.FindField("notes")
        If iField > -1 Then
            pFeat.Value(iField) = tbNotes.Text
        End If
        iField = pFeat.Fields.FindField("obs_kind")
        Try
            If iField > -1 And cbObsKind.Items.Count > 0 Then
                pFeat.Value(iField) = sObsKind(cbObsKind.SelectedIndex)
            End If
        Catch ex As Exception
            MsgBox("Observation kind " & cbObsKind.Text & " is too long to store in attribute table")
        End Try
    End Sub

    ''' <summary>
    ''' Each click creates another feature at the same captured pPoint.
    ''' </summary>
    Private Sub btnStoreAttributes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStoreAttributes.Click
        AddDocPoint(pDocPointFeatClass, pPoint, pFeatLayer)
        pActiveView.Refresh()
        bFeatureStored = True
        DialogResult = DialogResult.OK
    End Sub

    ''' <summary>
    ''' Finds the GPS extension by its ProgID through the extension manager and reads the real-time
    ''' feed's current position.
    ''' </summary>
    Private Function GetGpsLocationInMapUnits() As IPoint
        Dim dGpsLongitude As Double
        Dim dGpsLatitude As Double
        Dim pLocation As IPoint
        Dim pExtMan As ESRI.ArcGIS.esriSystem.IExtensionManager
        Dim pGpsExtension As ESRI.ArcGIS.ArcMapUI.IGpsExtension
        Dim pUid As ESRI.ArcGIS.esriSystem.IUID
        Dim pExt As ESRI.ArcGIS.esriSystem.IExtension

        pExtMan = pApplication
        pUid = New UIDClass
        pUid.Value = "esriArcMapUI.GpsExtension"
        pExt = pExtMan.FindExtension(pUid)
        pGpsExtension = pExt
        dGpsLongitude = pGpsExtension.RealTimeFeedManager.RealTimeFeed.CurrentPosition.longitude
        dGpsLatitude = pGpsExtension.RealTimeFeedManager.RealTimeFeed.CurrentPosition.latitude

        If dGpsLongitude = 0.0 And dGpsLatitude = 0.0 Then
            GetGpsLocationInMapUnits = Nothing
            Exit Function
        End If

        pLocation = New PointClass
        pLocation.X = dGpsLongitude
        pLocation.Y = dGpsLatitude
        ' The point gets the geographic reference first; Project then converts it in place to the
        ' map's projection, when the map has one.
        pLocation.SpatialReference = m_pSRg ' first assign to geographic coordinate system
        If sProj = "Proj" Then
            pLocation.Project(m_pSRp) ' change projection to map projection
        End If

        Return pLocation
    End Function

    ''' <summary>
    ''' The four quadrant branches reduce to dx = offset·sin(bearing) and dy = offset·cos(bearing),
    ''' with 0.01745329 as the degree-to-radian factor. For bearing 135 and offset 10: dx = 10·cos
    ''' 45° ≈ 7.07 and dy ≈ -7.07, a shift to the south-east.
    ''' </summary>
    Public Shared Function ProjectPointBearingDistance(ByVal pPnt As IPoint, ByVal dOffset As Double, ByVal dBearing As Double) As IPoint
        Dim dx As Double
        Dim dy As Double
        Dim pProjectedPoint As IPoint

        pProjectedPoint = New PointClass
        If dBearing < 90 Then
            dx = dOffset * Math.Sin(dBearing * 0.01745329)
            dy = dOffset * Math.Cos(dBearing * 0.01745329)
        ElseIf dBearing < 180 Then
            dx = dOffset * Math.Cos((dBearing - 90) * 0.01745329)
            dy = -dOffset * Math.Sin((dBearing - 90) * 0.01745329)
        ElseIf dBearing < 270 Then
            dx = -dOffset * Math.Sin((dBearing - 180) * 0.01745329)
            dy = -dOffset * Math.Cos((dBearing - 180) * 0.01745329)
        Else
            dx = -dOffset * Math.Cos((dBearing - 270) * 0.01745329)
            dy = dOffset * Math.Sin((dBearing - 270) * 0.01745329)
        End If
        ' Only X and Y are copied, and the spatial reference.
        pProjectedPoint.X = pPnt.X + dx
        pProjectedPoint.Y = pPnt.Y + dy
        pProjectedPoint.SpatialReference = pPnt.SpatialReference

        Return pProjectedPoint

    End Function


    ''' <summary>
    ''' Any non-digit clears the whole box, whereas the bearing and distance handlers trim only the
    ''' last character.
    ''' </summary>
    Private Sub tbSiteID_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tbSiteID.TextChanged
        Dim iLen As Integer
        Dim sLastChar As String
        Dim sDigits As String = "0123456789"

        ' return if user has not yet completed a number that could be in range of
        ' a valid site id
        If tbSiteID.Text = "" Then
            Exit Sub
        End If
        iLen = Len(tbSiteID.Text)
        sLastChar = Mid(tbSiteID.Text, iLen)
        If InStr(sDigits, sLastChar) < 1 Then
            MsgBox("Site ID must be an integer.")
            tbSiteID.Text = ""
        End If
    End Sub
End Class
