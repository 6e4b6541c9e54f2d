Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Drawing
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ArcMapUI
Imports System.Windows.Forms
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem

<ComClass("bb225cbd-bf6f-43a3-ac32-14450cdd555c"), _
 ProgId("SollaRa.GPSNavigationCmd")> _
Public Class GPSNavigationCmd
    Inherits BaseCommand

    '*********************************************************************
    '* This section automatically registers the item with arcgis at startup
    '*********************************************************************
    <ComRegisterFunction()> Public Shared Sub Reg(ByVal regKey As String)
        MxCommands.Register(regKey)
    End Sub

    <ComUnregisterFunction()> Public Shared Sub Unreg(ByVal regKey As String)
        MxCommands.Unregister(regKey)
    End Sub

    Public Sub New()
        MyBase.New()
        'this are default properties that you can set
        m_enabled = True 'Will set the command to be enabled
        m_name = "Navigation features using the GPS." 'This will set default value for teh Name of the Tool in the UI List --- Important must be unique
        m_toolTip = "Navigation features using the GPS."
        m_message = "This command provides navigation features presented by the GPS equipment."
        ' Manifest resource names carry the root namespace prefix. A wrong name gives a Nothing
        ' stream, and construction then throws.
        m_bitmap = New Bitmap(GetType(GPSNavigationCmd).Assembly.GetManifestResourceStream("SollaRa.GPSNavigation.bmp"))
    End Sub

    Public Overrides Sub OnClick()
        ' Each click builds a new modeless window, so repeated clicks open separate
        ' NavigationDisplay instances.
        Dim pForm As New NavigationDisplay
        pForm.Show()

    End Sub


    ''' <summary>
    ''' The hook is not kept, because this command uses no application reference.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)

    End Sub
  
End Class
