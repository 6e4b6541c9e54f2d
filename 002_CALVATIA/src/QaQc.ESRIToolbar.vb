Option Strict Off
Option Explicit On 

Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.ADF.BaseClasses
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.SystemUI


''' <summary>
''' The COM attributes and the GUIDs below register this toolbar with ArcMap.
''' </summary>
<ComClass(QaQc.ClassId, QaQc.InterfaceId, QaQc.EventsId)> _
Public Class QaQc


    Implements ESRI.ArcGIS.SystemUI.IToolBarDef

    ' Required to register with the ArcMap command bars category
    <ComRegisterFunction()> Public Shared Sub Reg(ByVal regKey As String)
        ' Lists the toolbar in the ArcMap command bars category when the assembly is registered.
        MxCommandBars.Register(regKey)
    End Sub

    <ComUnregisterFunction()> Public Shared Sub Unreg(ByVal regKey As String)
        MxCommandBars.Unregister(regKey)
    End Sub

#Region "COM GUIDs"
    ' These  GUIDs provide the COM identity for this class 
    ' and its COM interfaces. If you change them, existing 
    ' clients will no longer be able to access the class.
    Public Const ClassId As String = "C9236719-748D-43a8-B514-9FAA4D0A52AD"
    Public Const InterfaceId As String = "2DCE8E3F-E086-4427-89E6-4A79A875850E"
    Public Const EventsId As String = "F5F3C4DA-6DF4-4b05-8451-362FCF84F4E4"
#End Region

    Public Sub New()
        MyBase.New()
    End Sub

    Public ReadOnly Property Caption() As String Implements ESRI.ArcGIS.SystemUI.IToolBarDef.Caption
        Get
            Return "CALTAVO Domain QA/QC Tools"

        End Get
    End Property

    ''' <summary>
    ''' pos runs from 0 to ItemCount - 1, and each ID is a command ProgID, such as
    ''' CALVATIA.SetExtent. Group = True puts a separator before that item.
    ''' </summary>
    Public Sub GetItemInfo(ByVal pos As Integer, ByVal itemDef As ESRI.ArcGIS.SystemUI.IItemDef) Implements ESRI.ArcGIS.SystemUI.IToolBarDef.GetItemInfo
        Select Case pos
            Case 0
                itemDef.ID = "CALVATIA.SetExtent"
            Case 1
                itemDef.ID = "CALVATIA.IllegalSymbols"
                itemDef.Group = True
            Case 2
                itemDef.ID = "CALVATIA.CommonLines"
                itemDef.Group = True
            Case 3
                itemDef.ID = "CALVATIA.EdgeMismatches"
                itemDef.Group = True

        End Select
    End Sub

    ''' <summary>
    ''' Must match the cases in GetItemInfo, since an extra position gets no ID.
    ''' </summary>
    Public ReadOnly Property ItemCount() As Integer Implements ESRI.ArcGIS.SystemUI.IToolBarDef.ItemCount
        Get
            Return 4
        End Get

    End Property

    Public ReadOnly Property Name() As String Implements ESRI.ArcGIS.SystemUI.IToolBarDef.Name
        Get
            ' Non-localizable identifier, while Caption holds the display text.
            Return "CALTAVOQaQcIDomain"
        End Get
    End Property
End Class
