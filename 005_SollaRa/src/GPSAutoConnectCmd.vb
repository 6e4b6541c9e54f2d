Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Drawing
Imports System.Runtime.InteropServices

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.esriSystem

''' <summary>
''' ComClass carries the CLSID (the compiler emits it as the class's Guid); the COM registration is keyed by it.
''' </summary>
<ComClass("42faee24-8dba-45f6-9648-d52fb3e6aa6e"), _
 ProgId("SollaRa.GPSAutoConnectCmd")> _
Public Class GPSAutoConnectCmd
    Inherits BaseCommand

    Private m_pApplication As IApplication

    '*********************************************************************
    '* This section automatically registers the item with arcgis at startup
    '*********************************************************************
    <ComRegisterFunction()> Public Shared Sub Reg(ByVal regKey As String)
        ' regKey is this class's registry key, which MxCommands files under ArcMap's command
        ' category.
        MxCommands.Register(regKey)
    End Sub

    <ComUnregisterFunction()> Public Shared Sub Unreg(ByVal regKey As String)
        MxCommands.Unregister(regKey)
    End Sub

    Public Sub New()
        MyBase.New()
        'this are default properties that you can set
        m_enabled = True 'Will set the command to be enabled
        m_name = "Connect to a GPS receiver." 'This will set default value for teh Name of the Tool in the UI List --- Important must be unique
        m_toolTip = "Connects to a GPS receiver to the application."
        m_message = "This command connects to a GPS receiver."
        m_bitmap = New Bitmap(GetType(GPSAutoConnectCmd).Assembly.GetManifestResourceStream("SollaRa.AutoConnect.bmp"))
    End Sub

    ''' <summary>
    ''' The framework calls this before any OnClick, so m_pApplication is set by the time the button
    ''' is pressed.
    ''' </summary>
    Public Overrides Sub OnCreate(ByVal hook As Object)
        'Hook specifies your app. It is the program that your AVEs will be linking to.
        ' You can create an application object on the AVE assuming you have defined your application
        ' This is generated from your Custom Visual Element that you create
        'Can simply use this code but you will need the arcmapui DLL as a reference.
        'I suppose you could use Runtime type checking.
        m_pApplication = GlobalFunctions.ReturnApplicationVar(hook)

    End Sub

    Public Overrides Sub OnClick()
        Dim pCmdItem As ICommandItem
        Dim pUID As IUID

        'Use the Hook Feature of Arcmap to execute the builtin GPS Connection Tool.
        pUID = New UID
        ' Despite the class name, this opens ArcMap's GPS connection properties dialog rather than
        ' connecting.
        pUID.Value = "esriArcMapUI.GpsConnectionPropertiesCommand"

        ' With both flags False, nested bars are searched and the item is created if no toolbar
        ' holds it.
        pCmdItem = m_pApplication.Document.CommandBars.Find(pUID, False, False)

        'Execute the Command
        pCmdItem.Execute()


    End Sub

    Private Sub ConnectToGPS()

    End Sub
    Private Sub LocateGPSPoint()
    End Sub

End Class
