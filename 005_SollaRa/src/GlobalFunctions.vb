' Converts a command's hook object into the host IApplication, so commands can reach its document
' and command bars.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework

Public Class GlobalFunctions

    Public Shared Function ReturnApplicationVar(ByVal hook As Object) As IApplication
        Dim pApp As IApplication

        ' Any other hook leaves pApp unassigned, so Nothing is returned.
        If TypeOf hook Is IApplication Then
            pApp = CType(hook, IApplication)
        End If

        ReturnApplicationVar = pApp
    End Function

End Class
