' Stand-in for ESRI.ArcGIS.SpatialAnalyst and ESRI.ArcGIS.GeoAnalyst (ArcObjects): the raster
' extraction operator and its analysis environment. The result is a new raster over the
' analysis extent at the analysis cell size, in the output spatial reference.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesRaster
Imports NetTopologySuite.Geometries.Prepared

Namespace ESRI.ArcGIS.GeoAnalyst

    Public Enum esriRasterEnvSettingEnum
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

        Private m_cellSize As Double
        Private m_extent As IEnvelope

        Public Property OutSpatialReference As ISpatialReference Implements GeoAnalyst.IRasterAnalysisEnvironment.OutSpatialReference

        ''' <summary>The cell size given as a value.</summary>
        Public Sub SetCellSize(ByVal envType As GeoAnalyst.esriRasterEnvSettingEnum, Optional ByVal cellSizeProvider As Object = Nothing) Implements GeoAnalyst.IRasterAnalysisEnvironment.SetCellSize
            m_cellSize = CDbl(cellSizeProvider)
        End Sub

        ''' <summary>The extent given as an envelope.</summary>
        Public Sub SetExtent(ByVal envType As GeoAnalyst.esriRasterEnvSettingEnum, Optional ByVal extentProvider As Object = Nothing, Optional ByVal snapRasterData As Object = Nothing) Implements GeoAnalyst.IRasterAnalysisEnvironment.SetExtent
            m_extent = CType(CType(extentProvider, IClone).Clone(), IEnvelope)
        End Sub

        ''' <summary>Each cell of the analysis extent holds the source's value at the cell centre when the
        ''' centre lies inside (or, with selectInside False, outside) the polygon, else NoData. The
        ''' extent keeps its lower left corner and grows to whole cells.</summary>
        Public Function Polygon(ByVal inRaster As IGeoDataset, ByVal inPolygon As IPolygon, Optional ByVal selectInside As Boolean = True) As IGeoDataset Implements IExtractionOp.Polygon
            Dim src = CType(inRaster, Raster).Data
            Dim sr = If(OutSpatialReference, src.SpatialReference)
            Dim ext = CType(CType(If(m_extent, src.Extent), IClone).Clone(), IEnvelope)
            ext.Project(sr)
            Dim cell = If(m_cellSize > 0, m_cellSize, src.Extent.Width / src.Width)
            Dim out As New RasterData() With {.SpatialReference = sr,
                .Width = CInt(Math.Ceiling(ext.Width / cell - 0.000001)), .Height = CInt(Math.Ceiling(ext.Height / cell - 0.000001))}
            out.Extent = New Envelope()
            out.Extent.PutCoords(ext.XMin, ext.YMin, ext.XMin + out.Width * cell, ext.YMin + out.Height * cell)
            out.Extent.SpatialReference = sr
            Dim pg = CType(CType(inPolygon, IClone).Clone(), IGeometry)
            pg.Project(sr)
            Dim area = PreparedGeometryFactory.Prepare(NtsBridge.ToNts(pg))
            Dim tr = If(SpatialReferenceBase.SameSystem(sr, src.SpatialReference), Nothing, SpatialReferenceBase.Transform(sr, src.SpatialReference))
            For b = 0 To src.Bands.Count - 1
                out.Bands.Add(New Single(out.Height - 1, out.Width - 1) {})
            Next
            For y = 0 To out.Height - 1
                For x = 0 To out.Width - 1
                    Dim xy = {out.Extent.XMin + (x + 0.5) * cell, out.Extent.YMax - (y + 0.5) * cell}
                    Dim keep = area.Covers(NtsBridge.Factory.CreatePoint(New NetTopologySuite.Geometries.Coordinate(xy(0), xy(1)))) = selectInside
                    If keep AndAlso tr IsNot Nothing Then xy = tr.MathTransform.Transform(xy)
                    For b = 0 To src.Bands.Count - 1
                        out.Bands(b)(y, x) = If(keep, src.ValueAt(b, xy(0), xy(1)), Single.NaN)
                    Next
                Next
            Next
            Return New Raster(out, Nothing)
        End Function
    End Class

    Public Class RasterExtractionOpClass
        Inherits RasterExtractionOp
    End Class

End Namespace
