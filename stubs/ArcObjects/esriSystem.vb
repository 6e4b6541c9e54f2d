' Stand-in for the ArcObjects libraries and the ArcMap/ArcScene hosts, written from this project's calls.
Namespace ESRI.ArcGIS.esriSystem
End Namespace
