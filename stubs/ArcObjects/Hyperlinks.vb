' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' Hyperlinks: a feature layer keeps the links (a document, a web address) attached to its features.
Namespace ESRI.ArcGIS.Carto

    Public Enum esriHyperlinkType
        esriHyperlinkTypeDocument = 0
        esriHyperlinkTypeURL = 1
    End Enum

    Public Interface IHyperlink
        Property Link As String
        Property FeatureId As Integer
        Property LinkType As esriHyperlinkType
    End Interface

    Public Interface IHyperlinkContainer
        Sub AddHyperlink(link As IHyperlink)
    End Interface

    Public Class HyperlinkClass
        Implements IHyperlink
        Public Property Link As String Implements IHyperlink.Link
        Public Property FeatureId As Integer = -1 Implements IHyperlink.FeatureId
        Public Property LinkType As esriHyperlinkType Implements IHyperlink.LinkType
    End Class

    Partial Public Class FeatureLayerClass
        Implements IHyperlinkContainer
        Public ReadOnly Hyperlinks As New List(Of IHyperlink)
        Public Sub AddHyperlink(link As IHyperlink) Implements IHyperlinkContainer.AddHyperlink
            Hyperlinks.Add(link)
        End Sub
    End Class

End Namespace
