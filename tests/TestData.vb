' Small data made for the tests: shapefiles (GB2312 attributes, a UTM .prj; polygons carry their
' area in YDMJ), an annotation class in a personal geodatabase and a grey image with a world file.
Imports System.Drawing
Imports Carto = ESRI.ArcGIS.Carto
Imports Gdb = ESRI.ArcGIS.Geodatabase
Imports NetTopologySuite.Features
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO.Esri

Public Module TestData
    Public Const UtmWkt As String = "PROJCS[""WGS_1984_UTM_Zone_49N"",GEOGCS[""GCS_WGS_1984"",DATUM[""D_WGS_1984"",SPHEROID[""WGS_1984"",6378137.0,298.257223563]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]],PROJECTION[""Transverse_Mercator""],PARAMETER[""False_Easting"",500000.0],PARAMETER[""False_Northing"",0.0],PARAMETER[""Central_Meridian"",111.0],PARAMETER[""Scale_Factor"",0.9996],PARAMETER[""Latitude_Of_Origin"",0.0],UNIT[""Meter"",1.0]]"
    Public Const X0 As Double = 500000, Y0 As Double = 3000000
    Private ReadOnly F As New GeometryFactory()

    Public Function NewFolder() As String
        Dim d = IO.Path.Combine(IO.Path.GetTempPath(), "dp-" & Guid.NewGuid().ToString("N").Substring(0, 8))
        IO.Directory.CreateDirectory(d)
        Return d
    End Function

    Public Function Square(ByVal x As Double, ByVal y As Double, ByVal size As Double) As Polygon
        Return F.CreatePolygon({New Coordinate(x, y), New Coordinate(x, y + size), New Coordinate(x + size, y + size), New Coordinate(x + size, y), New Coordinate(x, y)})
    End Function

    Private Function Write(ByVal dir As String, ByVal name As String, ByVal items As IEnumerable(Of Tuple(Of Geometry, Integer, String))) As String
        Dim feats = items.Select(Function(t)
                                     Dim a As New AttributesTable From {{"TYPE", t.Item2}, {"NAME", t.Item3}}
                                     If t.Item1.Dimension = Dimension.Surface Then a.Add("YDMJ", t.Item1.Area)
                                     Return CType(New Feature(t.Item1, a), IFeature)
                                 End Function).ToList()
        Dim shp = IO.Path.Combine(dir, name & ".shp")
        Shapefile.WriteAllFeatures(feats, shp, UtmWkt, System.Text.Encoding.GetEncoding("GB2312"))
        Return shp
    End Function

    ''' <summary>Two 1000 m squares 500 m apart, 甲 (TYPE 1) at (X0, Y0) and 乙 (TYPE 2) east of it,
    ''' and north of 甲 the triangle 丙 (TYPE 3) with its right angle at (X0, Y0 + 1500).</summary>
    Public Function Polygons(ByVal dir As String) As String
        Dim tri = F.CreatePolygon({New Coordinate(X0, Y0 + 1500), New Coordinate(X0, Y0 + 2500), New Coordinate(X0 + 1000, Y0 + 1500), New Coordinate(X0, Y0 + 1500)})
        Return Write(dir, "parcels", {Tuple.Create(CType(Square(X0, Y0, 1000), Geometry), 1, "甲"),
                                     Tuple.Create(CType(Square(X0 + 1500, Y0, 1000), Geometry), 2, "乙"),
                                     Tuple.Create(CType(tri, Geometry), 3, "丙")})
    End Function

    ''' <summary>A road 东路 (TYPE 1) east through both parcels' south half, and 北路 (TYPE 2) north of them.</summary>
    Public Function Lines(ByVal dir As String) As String
        Return Write(dir, "roads", {Tuple.Create(CType(F.CreateLineString({New Coordinate(X0, Y0 + 250), New Coordinate(X0 + 3000, Y0 + 250)}), Geometry), 1, "东路"),
                                    Tuple.Create(CType(F.CreateLineString({New Coordinate(X0, Y0 + 2000), New Coordinate(X0 + 3000, Y0 + 2000)}), Geometry), 2, "北路")})
    End Function

    ''' <summary>Well 井一 (TYPE 1) in parcel 甲's south-east, 井二 (TYPE 2) in its north-west.</summary>
    Public Function Points(ByVal dir As String) As String
        Return Write(dir, "wells", {Tuple.Create(CType(F.CreatePoint(New Coordinate(X0 + 700, Y0 + 100)), Geometry), 1, "井一"),
                                    Tuple.Create(CType(F.CreatePoint(New Coordinate(X0 + 100, Y0 + 900)), Geometry), 2, "井二")})
    End Function

    ''' <summary>The multipoint 泉 (TYPE 1): one spring in parcel 甲 at (X0 + 600, Y0 + 400), one north of the parcels at (X0 + 600, Y0 + 2000).</summary>
    Public Function Springs(ByVal dir As String) As String
        Return Write(dir, "springs", {Tuple.Create(CType(F.CreateMultiPointFromCoords({New Coordinate(X0 + 600, Y0 + 400), New Coordinate(X0 + 600, Y0 + 2000)}), Geometry), 1, "泉")})
    End Function

    ''' <summary>The annotation class labels of a personal geodatabase anno.mdb (reference scale 1000): 注记甲 in
    ''' parcel 甲's south half, 注记乙 north of the parcels, both at X0 + 1200. Its path is anno.mdb/labels.</summary>
    Public Function Labels(ByVal dir As String) As String
        Dim utm = ESRI.ArcGIS.Geometry.SpatialReferenceBase.FromWkt(UtmWkt)
        Dim ws = CType(CType(New ESRI.ArcGIS.DataSourcesGDB.AccessWorkspaceFactory().Create(dir, "anno", Nothing, 0), ESRI.ArcGIS.esriSystem.IName).Open(), Gdb.IFeatureWorkspaceAnno)
        Dim desc As New Carto.AnnotationFeatureClassDescription()
        Dim fields = desc.RequiredFields
        CType(fields.Field(fields.FindField("SHAPE")).GeometryDef, Gdb.IGeometryDefEdit).SpatialReference = utm
        Dim fc = ws.CreateAnnotationClass("labels", fields, desc.InstanceCLSID, desc.ClassExtensionCLSID, "SHAPE", "", Nothing, Nothing,
                                          New Carto.AnnotateLayerPropertiesCollection(), New Carto.GraphicsLayerScale() With {.ReferenceScale = 1000}, Nothing, False)
        For Each t In {Tuple.Create("注记甲", Y0 + 100), Tuple.Create("注记乙", Y0 + 2000)}
            Dim f = fc.CreateFeature()
            CType(f, Carto.IAnnotationFeature).Annotation = New Carto.TextElement() With {.Text = t.Item1, .Geometry = New ESRI.ArcGIS.Geometry.Point(X0 + 1200, t.Item2) With {.SpatialReference = utm}}
            f.Store()
        Next
        Return IO.Path.Combine(dir, "anno.mdb", "labels")
    End Function

    ''' <summary>A 50 x 50 grey image of 50 m cells over (X0, Y0)-(X0 + 2500, Y0 + 2500); the value rises eastward.</summary>
    Public Function Image(ByVal dir As String) As String
        Dim path = IO.Path.Combine(dir, "dem.tif")
        Using bmp As New Bitmap(50, 50)
            For y = 0 To 49
                For x = 0 To 49
                    bmp.SetPixel(x, y, Color.FromArgb(x * 5, x * 5, x * 5))
                Next
            Next
            bmp.Save(path, Imaging.ImageFormat.Tiff)
        End Using
        IO.File.WriteAllLines(IO.Path.ChangeExtension(path, ".tfw"), {"50", "0", "0", "-50", (X0 + 25).ToString(), (Y0 + 2500 - 25).ToString()})
        IO.File.WriteAllText(IO.Path.ChangeExtension(path, ".prj"), UtmWkt)
        Return path
    End Function
End Module
