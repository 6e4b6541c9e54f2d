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

<ComClass(EdgeMismatches.ClassId, EdgeMismatches.InterfaceId, EdgeMismatches.EventsId)> _
Public Class EdgeMismatches
   Inherits BaseCommand

#Region "COM GUIDs"
   ' These  GUIDs provide the COM identity for this class 
   ' and its COM interfaces. If you change them, existing 
   ' clients will no longer be able to access the class.
   Public Const ClassId As String = "63F4A0F5-A978-4278-9A83-D054E0D75419"
   Public Const InterfaceId As String = "62DB3E0E-32A5-4494-836D-006E669C4AF4"
   Public Const EventsId As String = "4A80415D-2EDB-4c0f-9D51-79B95F06BFED"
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

      m_caption = "Find Survey Sub-Area Edge Mismatches"
      m_category = "Custom Controls"
      m_message = "Find Survey Sub-Area Edge Mismatches"
      m_toolTip = "Find Survey Sub-Area Edge Mismatches"
      m_name = "EdgeMismatches"
      m_enabled = True

      ' This name must match the embedded BMP's namespace-qualified resource name. A mismatch
      ' yields a Nothing stream, the Bitmap constructor throws, and the command fails to load.
      m_bitmap = New System.Drawing.Bitmap(Me.GetType().Assembly.GetManifestResourceStream("CALVATIA.EdgeMismatches.BMP"))
   End Sub

   Public Overrides Sub OnClick()
      ' Show is modeless and a new window is made on every click, so repeated clicks open several
      ' windows.
      Dim loader As New EdgeMM
      loader.Show()
   End Sub

   Public Overrides Sub OnCreate(ByVal hook As Object)
      If Not hook Is Nothing Then
         ' Only an IApplication hook sets the stored application and document; other hooks leave
         ' them unchanged.
         If TypeOf hook Is IApplication Then
            pApplication = CType(hook, IApplication)
            pMxDocument = pApplication.Document
         End If
      End If

   End Sub

End Class
