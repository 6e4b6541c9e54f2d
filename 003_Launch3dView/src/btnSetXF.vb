' Defines an ArcScene toolbar command that opens the vertical exaggeration form. It follows the
' same lifecycle as the ArcMap launch command: registration in a command category, captions and
' icon in the constructor, the hook captured in OnCreate, and a new form on each click.
Imports System.Drawing
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcScene

<ComClass(btnSetXF.ClassId, btnSetXF.InterfaceId, btnSetXF.EventsId)> _
Public Class btnSetXF
    Inherits BaseCommand

    'class members
    Private m_pSxApp As IApplication
    Private m_pSxDoc As ISxDocument

#Region "COM GUIDs"
    Public Const ClassId As String = "1AEE0D2C-ACDB-43C0-9944-616BE9A5BA9E"
    Public Const InterfaceId As String = "6A08FCEB-D87D-4AD0-93A2-4750508AE14B"
    Public Const EventsId As String = "E130B463-F8F0-4041-8BA3-62C610E9BC0D"
#End Region

#Region "COM Registration Function(s)"
    ''' <summary>
    ''' Uses SxCommands rather than MxCommands, so the button is offered in ArcScene rather than
    ''' ArcMap.
    ''' </summary>
    <ComRegisterFunction()> _
    Public Shared Sub Reg(ByVal regKey As String)
        'Required for ArcGIS Component Category Registrar support
        SxCommands.Register(regKey)

    End Sub

    <ComUnregisterFunction()> _
    Public Shared Sub Unreg(ByVal regKey As String)
        'Required for ArcGIS Component Category Registrar support
        SxCommands.Unregister(regKey)

    End Sub
#End Region

    Public Sub New()
        MyBase.New()

        m_caption = "Set Vertical Exaggeration"
        m_category = "Custom Controls"
        m_message = "Set Vertical Exaggeration"
        m_toolTip = "Sets Vertical Exaggeration for the Scene"
        m_name = "SetXFactor"


        m_enabled = True
        ' The bitmap is read from the assembly containing btnLaunch3dDataView, using the same
        ' Launch3dView resource prefix as that class.
        m_bitmap = New Bitmap(GetType(btnLaunch3dDataView).Assembly.GetManifestResourceStream("Launch3dView.compass_large.bmp"))


    End Sub

#Region "overridden class methods"
    'overriden OnClick method
    Public Overrides Sub OnClick()
        ' The form is shown modelessly and is not stored in a field, so a new window opens on each
        ' click.
        Dim frmXF As New frmVerticalExaggeration
        frmXF.Show()

    End Sub


    'overriden Enabled method
    Public Overrides ReadOnly Property Enabled() As Boolean
        Get
            Return True
        End Get
    End Property
    'overriden OnCreate method
    Public Overrides Sub OnCreate(ByVal hook As Object)
        If hook Is Nothing Then
            Return
        End If
        If TypeOf hook Is IApplication Then
            m_pSxApp = hook
            ' Document is assigned to ISxDocument implicitly, which holds only when the hook is
            ' the ArcScene application.
            m_pSxDoc = m_pSxApp.Document
        End If

    End Sub
#End Region

End Class
