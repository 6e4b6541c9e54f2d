''' <summary>
''' Holds shared GPS state; the connection flag starts True, so the clear-display command constructs
''' enabled.
''' </summary>
Module Globals
    Public strLatitude, strLongitude As String
    Public bGPSConnectionExists As Boolean = True
End Module
