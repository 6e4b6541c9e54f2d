' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' Group layers: the parts test a layer for IGroupLayer and walk its layers through ICompositeLayer. The host
' opens each file as its own layer, so no group layer is made here.
Namespace ESRI.ArcGIS.Carto

    Public Interface IGroupLayer
        Inherits ILayer
    End Interface

    Public Interface ICompositeLayer
        ReadOnly Property Count As Integer
        ReadOnly Property Layer(index As Integer) As ILayer
    End Interface

End Namespace
