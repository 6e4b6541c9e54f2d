Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports System.Runtime.InteropServices

<ComClass(IllegalSymbols.ClassId, IllegalSymbols.InterfaceId, IllegalSymbols.EventsId)> _
Public Class IllegalSymbols
    Inherits BaseCommand

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "0830EC9D-C4FB-4A86-A0D6-84AEC2348EE0"
    Public Const InterfaceId As String = "478015DB-5C93-4960-B5E7-7B077390DD94"
    Public Const EventsId As String = "AAA5BA52-79BB-4125-B836-54647236D84D"
#End Region

#Region "COM Registration Function(s)"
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

        m_caption = "Find Illegal Symbols"
        m_category = "Custom Controls"
        m_message = "Find Illegal Symbols"
        m_toolTip = "Find Illegal Symbols"
        m_name = "IllegalSymbols"
        m_enabled = True

        m_bitmap = New System.Drawing.Bitmap(Me.GetType().Assembly.GetManifestResourceStream("CALVATIA.IllegalSymbols.BMP"))
    End Sub

    Public Overrides Sub OnClick()
        ' Each click opens a new modeless window, as the other search commands do.
        Dim loader As New Illegal
        loader.Show()

    End Sub

    Public Overrides Sub OnCreate(ByVal hook As Object)
        If Not hook Is Nothing Then
            If TypeOf hook Is IApplication Then
                pApplication = CType(hook, IApplication)
                pMxDocument = pApplication.Document
            End If
        End If

    End Sub

End Class
