' An ArcMap command that opens the point-collection window modally each time it is clicked. COM
' registration places the class in the ArcMap commands category, and the constructor sets its
' caption, tooltip, status message and toolbar image.
Imports System
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI

<ComClass("09AD8618-98C0-42d6-A292-3755481EF4BE"), _
 ProgId("SollaRa.CollectGPSPointCmd")> _
Public Class CollectGPSPointCmd
    Inherits ESRI.ArcGIS.ADF.BaseClasses.BaseCommand

#Region "COM Registration Function(s)"
    <ComRegisterFunction()> _
    Public Shared Sub Reg(ByVal regKey As String)
        ' Required for ArcGIS Component Category Registrar support
        MxCommands.Register(regKey)
    End Sub

    <ComUnregisterFunction()> _
    Public Shared Sub Unreg(ByVal regKey As String)
        ' Required for ArcGIS Component Category Registrar support
        MxCommands.Unregister(regKey)
    End Sub
#End Region

    Public Sub New()
        MyBase.New()
        m_enabled = True
        m_name = "Collect Point feature." ' Localizable text 
        m_toolTip = "Collect Point." ' Localizable text 
        m_message = "This command allows you to add feature to existing map document." ' Localizable text
        ' The resource name must match the embedded bitmap's namespace-qualified name exactly, or
        ' no stream is found and construction fails.
        m_bitmap = New Bitmap(GetType(CollectGPSPointCmd).Assembly.GetManifestResourceStream("SollaRa.CollectGPSPoint.bmp"))
    End Sub


    Public Overrides Sub OnClick()
        Dim addFeatureWin As New CollectPointWin
        ' ShowDialog blocks until the window closes. A modally shown form is not disposed on
        ' close, so Dispose must follow.
        addFeatureWin.ShowDialog()
        addFeatureWin.Dispose()
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)

    End Sub

End Class
