Option Strict Off
Option Explicit On


Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Framework
Imports System.Drawing
Imports ESRI.ArcGIS.ArcMapUI


<ComClass(SetExtent.ClassId, SetExtent.InterfaceId, SetExtent.EventsId)> _
Public Class SetExtent
    Inherits BaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "F5A5A98B-4831-4900-BB32-897F216134F8"
    Public Const InterfaceId As String = "E4C554E4-0E79-47c0-A23C-98815E9A5701"
    Public Const EventsId As String = "CC6299E5-9112-4d09-A0AA-E0ED86657473"
#End Region

    Public Sub New()
        MyBase.New()

        m_caption = "Set Work Extent" 'localizable text 
        m_category = "Custom Controls"
        m_message = "Set Work Extent"   'localizable text (status bar) 
        m_toolTip = "Set Work Extent" 'localizable text (tooltip) 
        m_name = "SetExtent" 'unique id, non-localizable (e.g. "MyCategory_MyCommand") 
        m_enabled = True
        Dim myManifestResourceStream As System.IO.Stream
        ' The name must match the embedded bitmap's resource name, otherwise no stream comes back
        ' and the icon cannot be built.
        myManifestResourceStream = Me.GetType().Assembly.GetManifestResourceStream("CALVATIA.Extent.BMP")
        m_bitmap = New Bitmap(myManifestResourceStream)

    End Sub

    Public Overrides Sub OnClick()
        ' A new modeless form opens on each click, so repeated clicks open several windows.
        Dim MyForm As New Extent
        MyForm.Show()

    End Sub

    ''' <summary>
    ''' The application and document are kept only when the hook is an IApplication, and other hooks
    ''' leave both fields as they were.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            ' Application Hook.
            If TypeOf hook Is IApplication Then
                pApplication = CType(hook, IApplication)
                pMxDocument = CType(pApplication.Document, IMxDocument)
            End If
        End If
    End Sub

End Class
