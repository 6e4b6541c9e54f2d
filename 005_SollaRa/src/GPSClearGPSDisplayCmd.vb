Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.SystemUI
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports ESRI.ArcGIS.ADF.CATIDs

Imports ESRI.ArcGIS.ADF.BaseClasses
Imports System.Drawing

<ComClass(GPSClearGPSDisplayCmd.ClassId, GPSClearGPSDisplayCmd.InterfaceId, GPSClearGPSDisplayCmd.EventsId), _
ProgId("SollaRa.GPSClearGPSDisplayCmd")> _
Public Class GPSClearGPSDisplayCmd
    Inherits BaseCommand
    ''' <summary>
    ''' ClassId is the class's CLSID (emitted as its Guid). InterfaceId and EventsId give the generated COM
    ''' interfaces fixed IDs.
    ''' </summary>
    Public Const ClassId As String = "adef7c38-eaa3-4884-b0cb-7c8e4c9d1537"
    Public Const InterfaceId As String = "9d33079e-7870-4776-91da-bb6557c02eb0"
    Public Const EventsId As String = "d22fe057-f92a-46dd-8fb1-86fc7ba3e81d"

    Private m_pApplication As IApplication

    ''/// <summary>
    ''/// Required method for ArcGIS Component Category Registration -
    ''/// Do not modify the contents of this method with the code editor.
    ''/// </summary>
    <ComVisible(False), ComRegisterFunction()> _
    Public Shared Sub RegisterFunction(ByVal registerType As Type)
        ArcGISCategoryRegistration(registerType)
    End Sub

    ''/// <summary>
    ''/// Required method for ArcGIS Component Category unregistration -
    ''/// Do not modify the contents of this method with the code editor.
    ''/// </summary>
    <ComUnregisterFunction()> _
    <ComVisible(False)> _
    Public Shared Sub UnregisterFunction(ByVal registerType As Type)
        ArcGISCategoryUnregistration(registerType)
    End Sub

    Private Shared Sub ArcGISCategoryRegistration(ByVal registerType As Type)
        ' Doubled braces are literal, so GUID adef7c38-eaa3-4884-b0cb-7c8e4c9d1537 yields
        ' HKEY_CLASSES_ROOT\CLSID\{adef7c38-eaa3-4884-b0cb-7c8e4c9d1537}.
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ' Registered both as an engine control command and as an ArcMap command, and both must be
        ' undone on unregistration.
        ControlsCommands.Register(regKey)
        MxCommands.Register(regKey)
    End Sub

    Private Shared Sub ArcGISCategoryUnregistration(ByVal registerType As Type)
        Dim regKey As String = String.Format("HKEY_CLASSES_ROOT\CLSID\{{{0}}}", registerType.GUID)
        ControlsCommands.Unregister(regKey)
        MxCommands.Unregister(regKey)
    End Sub

    Public Sub New()
        ' The global flag is read once here, so later changes do not enable or disable an existing
        ' instance.
        If bGPSConnectionExists Then
            m_enabled = True
        End If
        m_caption = "Clear the GPS Receiver Display"
        m_message = "This command will clear the GPS Receiver Display" 'This is the description when the control is right clicked.
        m_toolTip = "Clear the GPS Receiver Display" 'Displayed at the bottom of application when over the control.
        m_name = "Clear the GPS Receiver Display" 'The name that displays on the customize toolbar when the control is copied. Not important for menus.

        Try
            ' The resource is looked up in the same assembly through GPSActivateCmd. A missing
            ' bitmap is only traced, so the command still loads without an icon.
            m_bitmap = New Bitmap(GetType(GPSActivateCmd).Assembly.GetManifestResourceStream("SollaRa.GPSClearGPSDisplayCmd.bmp"))
        Catch ex As System.Exception
            System.Diagnostics.Trace.WriteLine(ex.Message, "Invalid Bitmap")
        End Try
    End Sub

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
        ' ProgID of ArcMap's built-in command that clears the GPS display.
        pUID.Value = "esriArcMapUI.GpsClearDisplayCommand"

        ' With both flags False, nested bars are searched and the item is created if no toolbar
        ' holds it. A hook that is not an application (an engine toolbar) has no such bars.
        If m_pApplication Is Nothing Then Exit Sub
        pCmdItem = m_pApplication.Document.CommandBars.Find(pUID, False, False)

        'Execute the Command
        pCmdItem.Execute()
    End Sub

End Class
