Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ArcMapUI
Imports EsriApp = ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry

<ComClass(CommonLines.ClassId, CommonLines.InterfaceId, CommonLines.EventsId)> _
Public Class CommonLines
    Inherits BaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "5C25B211-653A-4313-9BC2-49E6330A3931"
    Public Const InterfaceId As String = "9E802F99-BEFE-4c79-8169-11C514B55FCC"
    Public Const EventsId As String = "EB5978DE-0D02-4fa7-81E4-491B4F0EE803"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Runs when the assembly is registered for COM.
    ''' </summary>
    <ComRegisterFunction()> _
    Public Shared Sub Reg(ByVal regKey As String)

        'Register the command to be a Desktop ArcMap command
        MxCommands.Register(regKey)
    End Sub

    <ComUnregisterFunction()> _
    Public Shared Sub Unreg(ByVal regKey As String)

        'Unregister the command as a Desktop ArcMap command
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    Public Sub New()
        MyBase.New()

        m_caption = "Find Label Mismatches"
        m_category = "Custom Controls"
        m_message = "Find Label Mismatches"
        m_toolTip = "Find Label Mismatches"
        m_name = "CommonLines"
        m_enabled = True

        ' The resource name must match the embedded BMP's namespace-qualified name. If it doesn't,
        ' the stream is Nothing and the Bitmap constructor throws, so the command cannot be
        ' created.
        m_bitmap = New System.Drawing.Bitmap(Me.GetType().Assembly.GetManifestResourceStream("CALVATIA.CommonLines.BMP"))
    End Sub

    Public Overrides Sub OnClick()
        ' Each click opens a new modeless window, so several can be open at once.
        Dim loader As New CommonL
        loader.Show()

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            ' Only an IApplication hook sets the stored application and document; any other hook
            ' leaves them unchanged.
            If TypeOf hook Is IApplication Then
                pApplication = CType(hook, IApplication)
                pMxDocument = pApplication.Document
            End If
        End If

    End Sub

End Class
