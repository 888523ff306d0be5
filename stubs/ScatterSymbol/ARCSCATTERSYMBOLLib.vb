' Stand-in for ARCSCATTERSYMBOLLib, which scatters point symbols of selected features into a workspace.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase

Namespace ARCSCATTERSYMBOLLib

    Public Class CWalkScatterFeature
        Public Sub doSymbolScatterEx(ByVal layer As ILayer, ByVal selectionSet As ISelectionSet, ByVal codeName As String, ByVal targetWorkspace As IWorkspace, ByVal scale As String)
            Throw New NotSupportedException("Symbol scatter: not stood in yet")
        End Sub
    End Class

End Namespace
