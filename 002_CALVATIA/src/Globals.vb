' Holds ArcMap state shared across forms, including the application, the document and the current
' extent choice.
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework

Module Globals
    Public pAppROT As IAppROT
    Public pApplication As IApplication
    Public pExtentFilter As ISpatialFilter
    Public pExtentPolygon As IPolygon
    ''' <summary>
    ''' Empty means no choice yet, so the extent form selects its first list item.
    ''' </summary>
    Public sExtentFilter As String = ""
    Public pMxDocument As IMxDocument
End Module
