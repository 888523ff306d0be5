' mdlRasterPickup.ClipRaster as the clip wizard's raster page calls it, on the test image
' (50 m cells, the value 5 x column) loaded through the host, read back through the raster workspace.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Public Class RasterClipTests

    Private ReadOnly m_dir As String = TestData.NewFolder()
    Private ReadOnly m_map As Map = ArcMap.ArcMapHost.LoadMap({TestData.Polygons(m_dir)}, {TestData.Image(m_dir)})
    Private ReadOnly m_out As String = TestData.NewFolder()

    ''' <summary>A polygon of the map's reference through the given corners.</summary>
    Private Function Shape(ParamArray xy As Double()) As IPolygon
        Dim pg As New Polygon() With {.SpatialReference = m_map.SpatialReference}
        For i = 0 To xy.Length - 1 Step 2
            pg.AddPoint(New Point(TestData.X0 + xy(i), TestData.Y0 + xy(i + 1)))
        Next
        Return pg
    End Function

    ''' <summary>Clips the image layer (the map's bottom layer) into the output folder under the name,
    ''' as frmDrawObjectClip's raster page does, and reads the written dataset back.</summary>
    Private Function Clip(ByVal pg As IPolygon, ByVal name As String, ByVal format As String, ByVal cell As Double) As RasterData
        Dim layer = CType(m_map.Layer(m_map.LayerCount - 1), IRasterLayer)
        Assert.NotNull(mdlRasterPickup.ClipRaster(layer, pg, m_out & "\" & name, format, cell, m_map.SpatialReference, New ListBox()))
        Return Open(name)
    End Function

    Private Function Open(ByVal name As String) As RasterData
        Dim ws = CType(New RasterWorkspaceFactory().OpenFromFile(m_out, 0), IRasterWorkspace)
        Return CType(ws.OpenRasterDataset(name).CreateDefaultRaster(), Raster).Data
    End Function

    <Theory>
    <InlineData("dem.tif", "TIFF")>
    <InlineData("dem", "GRID")>
    <InlineData("dem.img", "IMAGINE Image")>
    Public Sub OnlyTheCellsInsideThePolygonAreKept(ByVal name As String, ByVal format As String)
        ' The triangle over the south-west 1000 m, its hypotenuse from north-west to south-east.
        Dim r = Clip(Shape(0, 0, 0, 1000, 1000, 0, 0, 0), name, format, 50)
        Assert.Equal(20, r.Width)
        Assert.Equal(1, r.Bands.Count)
        For row = 0 To 19
            For col = 0 To 19
                If col < row Then Assert.Equal(5 * col, r.Bands(0)(row, col))
                If col > row Then Assert.True(Single.IsNaN(r.Bands(0)(row, col)))
            Next
        Next
    End Sub

    <Fact>
    Public Sub TheCellSizeIsHonoured()
        Dim r = Clip(Shape(0, 0, 0, 1000, 1500, 1000, 1500, 0, 0, 0), "fine.tif", "TIFF", 25)
        Assert.Equal(60, r.Width)
        Assert.Equal(40, r.Height)
        Assert.Equal(1500, r.Extent.Width, 6)
        Assert.Equal(5 * 29, r.Bands(0)(0, 59))
    End Sub

    <Fact>
    Public Sub ASecondClipIntoTheFolderWritesItsOwnFile()
        Clip(Shape(0, 0, 0, 500, 500, 500, 500, 0, 0, 0), "a.tif", "TIFF", 50)
        Dim b = Clip(Shape(1000, 0, 1000, 500, 2000, 500, 2000, 0, 1000, 0), "b.tif", "TIFF", 50)
        Dim a = Open("a.tif")
        Assert.Equal({10, 0}, {a.Width, CInt(a.Bands(0)(0, 0))})
        Assert.Equal({20, 100}, {b.Width, CInt(b.Bands(0)(0, 0))})
    End Sub
End Class
