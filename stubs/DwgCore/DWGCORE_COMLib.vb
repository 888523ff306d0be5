' Stand-in for DWGCORE_COMLib (a DWG/DXF writer COM library): the writer's members, whose work
' (DXF output) belongs to issue 5.
Imports ESRI.ArcGIS.Geodatabase

Namespace DWGCORE_COMLib

    Public Interface IDwgWriter
        Sub PrepareWriteDwg(ByVal modelName As String, ByVal fileName As String)
        Sub FeatureClass2DwgFile(ByVal featureClass As IFeatureClass)
    End Interface

    Public Class DwgWriter
        Implements IDwgWriter

        Public Sub PrepareWriteDwg(ByVal modelName As String, ByVal fileName As String) Implements IDwgWriter.PrepareWriteDwg
            Throw New NotSupportedException("DWG/DXF writing: issue 5")
        End Sub

        Public Sub FeatureClass2DwgFile(ByVal featureClass As IFeatureClass) Implements IDwgWriter.FeatureClass2DwgFile
            Throw New NotSupportedException("DWG/DXF writing: issue 5")
        End Sub
    End Class

    Public Class DwgWriterClass
        Inherits DwgWriter
    End Class

End Namespace
