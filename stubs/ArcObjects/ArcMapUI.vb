' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
Imports ESRI.ArcGIS.Carto

Namespace ESRI.ArcGIS.ArcMapUI

    ' Marks the ArcMap application, as add-ins test their hook with it.
    Public Interface IMxApplication
    End Interface

    Public Interface IMxDocument
        ReadOnly Property FocusMap As IMap
        ReadOnly Property ActiveView As IActiveView
        ReadOnly Property SelectedLayer As ILayer
        ReadOnly Property SelectedItem As Object
        ReadOnly Property ContentsView(index As Integer) As IContentsView
        ReadOnly Property PageLayout As IPageLayout
    End Interface

    Public Delegate Sub IDocumentEvents_OpenDocumentEventHandler()
    Public Delegate Sub IDocumentEvents_NewDocumentEventHandler()
    Public Delegate Sub IDocumentEvents_MapsChangedEventHandler()
    Public Delegate Sub IDocumentEvents_CloseDocumentEventHandler()

    Public Interface IDocumentEvents_Event
        Event OpenDocument As IDocumentEvents_OpenDocumentEventHandler
        Event NewDocument As IDocumentEvents_NewDocumentEventHandler
        Event CloseDocument As IDocumentEvents_CloseDocumentEventHandler
    End Interface

End Namespace
