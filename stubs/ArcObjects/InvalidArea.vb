' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
' The area of the display to redraw: it keeps what was added; the stand-in display draws nothing, so
' invalidating it has nothing to redraw.
Imports ESRI.ArcGIS.Display

Namespace ESRI.ArcGIS.Carto

    Public Interface IInvalidArea
        Property Display As IScreenDisplay
        Sub Add(ByVal obj As Object)
        Sub Invalidate(ByVal screenCache As Short)
    End Interface

    Public Class InvalidAreaClass
        Implements IInvalidArea
        Public ReadOnly Items As New List(Of Object)
        Public Property Display As IScreenDisplay Implements IInvalidArea.Display
        Public Sub Add(ByVal obj As Object) Implements IInvalidArea.Add
            Items.Add(obj)
        End Sub
        Public Sub Invalidate(ByVal screenCache As Short) Implements IInvalidArea.Invalidate
        End Sub
    End Class

End Namespace
