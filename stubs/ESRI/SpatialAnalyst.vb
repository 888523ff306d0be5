' Stand-in for ESRI.ArcGIS.SpatialAnalyst and ESRI.ArcGIS.GeoAnalyst (ArcObjects): the raster
' extraction operator and its analysis environment.
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.GeoAnalyst

    Public Enum esriRasterEnvSettingEnum
        esriRasterEnvMinOf = 0
        esriRasterEnvMaxOf = 1
        esriRasterEnvValue = 2
    End Enum

    Public Interface IRasterAnalysisEnvironment
        Property OutSpatialReference As ISpatialReference
        Sub SetCellSize(ByVal envType As esriRasterEnvSettingEnum, Optional ByVal cellSizeProvider As Object = Nothing)
        Sub SetExtent(ByVal envType As esriRasterEnvSettingEnum, Optional ByVal extentProvider As Object = Nothing, Optional ByVal snapRasterData As Object = Nothing)
    End Interface

End Namespace

Namespace ESRI.ArcGIS.SpatialAnalyst

    Public Interface IExtractionOp
        Function Polygon(ByVal inRaster As IGeoDataset, ByVal inPolygon As IPolygon, Optional ByVal selectInside As Boolean = True) As IGeoDataset
    End Interface

    Public Class RasterExtractionOp
        Implements IExtractionOp, GeoAnalyst.IRasterAnalysisEnvironment

        Public Property OutSpatialReference As ISpatialReference Implements GeoAnalyst.IRasterAnalysisEnvironment.OutSpatialReference

        Public Sub SetCellSize(ByVal envType As GeoAnalyst.esriRasterEnvSettingEnum, Optional ByVal cellSizeProvider As Object = Nothing) Implements GeoAnalyst.IRasterAnalysisEnvironment.SetCellSize
            Throw New NotSupportedException("Raster extraction: issue 6.")
        End Sub

        Public Sub SetExtent(ByVal envType As GeoAnalyst.esriRasterEnvSettingEnum, Optional ByVal extentProvider As Object = Nothing, Optional ByVal snapRasterData As Object = Nothing) Implements GeoAnalyst.IRasterAnalysisEnvironment.SetExtent
            Throw New NotSupportedException("Raster extraction: issue 6.")
        End Sub

        Public Function Polygon(ByVal inRaster As IGeoDataset, ByVal inPolygon As IPolygon, Optional ByVal selectInside As Boolean = True) As IGeoDataset Implements IExtractionOp.Polygon
            Throw New NotSupportedException("Raster extraction: issue 6.")
        End Function
    End Class

    Public Class RasterExtractionOpClass
        Inherits RasterExtractionOp
    End Class

End Namespace
