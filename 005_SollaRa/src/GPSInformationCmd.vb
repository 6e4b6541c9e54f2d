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
<ProgId("SollaRa.GPSInformationCmd"), _
 ComClass("c8320b29-64e1-4d72-9927-97b287873c38")> _
Public Class GPSInformationCmd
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
        m_name = "Information about GPS receiver." 'This will set default value for teh Name of the Tool in the UI List --- Important must be unique
        m_toolTip = "Display information about the GPS data from the receiver."
        m_message = "Provides information about the data streaming from the GPS receiver."
        ' Manifest resource names carry the root namespace prefix. A wrong name gives a Nothing
        ' stream, and construction then throws.
        m_bitmap = New Bitmap(GetType(GPSInformationCmd).Assembly.GetManifestResourceStream("SollaRa.GPSInformation.bmp"))
    End Sub

    Public Overrides Sub OnClick()
        Dim pCmdItem As ICommandItem
        Dim pUID As IUID

        'Use the Hook Feature of Arcmap to execute the builtin GPS Position Information Dialog
        pUID = New UID
        ' Opens ArcMap's built-in GPS position information window. This button adds no logic of
        ' its own.
        pUID.Value = "esriArcMapUI.GpsPositionInfoWindowCommand"

        ' With both flags False, nested bars are searched and the item is created if no toolbar
        ' holds it.
        pCmdItem = m_pApplication.Document.CommandBars.Find(pUID, False, False)

        'Execute the Command
        pCmdItem.Execute()
    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        'Hook specifies your app. It is the program that your AVEs will be linking to.
        ' You can create an application object on the AVE assuming you have defined your application
        ' This is generated from your Custom Visual Element that you create
        'Can simply use this code but you will need the arcmapui DLL as a reference.
        'I suppose you could use Runtime type checking.
        m_pApplication = GlobalFunctions.ReturnApplicationVar(hook)
    End Sub
 
End Class
