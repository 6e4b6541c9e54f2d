' Defines an ArcMap toolbar command that opens the layer selection form for showing data in
' ArcScene. ArcGIS calls the COM registration functions when the assembly is registered. It calls
' the constructor to set the caption, category and icon, OnCreate once with the application hook,
' and OnClick each time the button is pressed. OnClick does not read the stored application or
' document; it only opens a new form.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.SystemUI
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ArcScene
Imports ESRI.ArcGIS.Analyst3D
Imports ESRI.ArcGIS.Editor
Imports ESRI.ArcGIS.EditorExt

''' <summary>
''' The three GUID constants give the class its COM identity, which ArcGIS uses to find this
''' command.
''' </summary>
<ComClass(btnLaunch3dDataView.ClassId, btnLaunch3dDataView.InterfaceId, btnLaunch3dDataView.EventsId)> _
Public Class btnLaunch3dDataView
    Inherits BaseCommand

    'class members
    Private m_pApp As IApplication
    Private m_pMxDoc As IMxDocument

#Region "COM GUIDs"
    Public Const ClassId As String = "929246D1-D665-4511-AEF6-246DD9EC9A61"
    Public Const InterfaceId As String = "7CE0C578-7CB0-44C0-AD4C-4F4BF13D8113"
    Public Const EventsId As String = "DA5FDBD1-9EC0-4603-8AA6-2E31CD477E76"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Adds the class to the ArcMap command category so it can be placed on ArcMap toolbars.
    ''' </summary>
    <ComRegisterFunction()> _
    Public Shared Sub Reg(ByVal regKey As String)
        'Required for ArcGIS Component Category Registrar support
        MxCommands.Register(regKey)

    End Sub

    <ComUnregisterFunction()> _
    Public Shared Sub Unreg(ByVal regKey As String)
        'Required for ArcGIS Component Category Registrar support
        MxCommands.Unregister(regKey)

    End Sub
#End Region

    Public Sub New()
        MyBase.New()

        m_caption = "ArcScene 3D Data View"
        m_category = "3D View in ArcScene"
        m_message = "3D View in ArcScene"
        m_toolTip = "3D View in ArcScene"
        m_name = "AddData2ArcScene"

        m_enabled = True
        ' The resource name is the root namespace followed by the file name. If that embedded
        ' bitmap is missing, the stream is Nothing and the Bitmap constructor throws, so the
        ' command cannot be created.
        m_bitmap = New Bitmap(GetType(btnLaunch3dDataView).Assembly.GetManifestResourceStream("Launch3dView.map_rolled_up.bmp"))

    End Sub
#Region "overridden class methods"
    'overriden OnClick method
    Public Overrides Sub OnClick()

        ' A new modeless form is created on every click, so repeated clicks open separate windows.
        Dim frmGUI As New frmSelect3dViewLayers
        frmGUI.Show()

    End Sub

    'overriden OnCreate method
    Public Overrides Sub OnCreate(ByVal hook As Object)
        ' A null hook leaves both fields Nothing, and a hook that is not IApplication is ignored
        ' the same way.
        If hook Is Nothing Then
            Return
        End If
        If TypeOf hook Is IApplication Then
            m_pApp = hook
            ' Document is converted to IMxDocument implicitly, so this depends on the hook coming
            ' from ArcMap.
            m_pMxDoc = m_pApp.Document
        End If

    End Sub

    'overriden Enabled method
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            ' Always enabled, whatever the value of m_enabled or the state of the document.
            Return True
        End Get
    End Property
#End Region

End Class
