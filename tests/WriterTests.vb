' The vector writers (clsPickupSHP/MDB/FGDB/SDE), driven as the clip forms call them, one
' layer at a time, on a map of parcels, roads, wells, an annotation class and a multipoint.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.IO.Esri
Imports NTS = NetTopologySuite.Geometries

Public Class WriterTests
    ''' <summary>
    ''' Shared by the writers, the SDE dataset and the clip polygon, so input and output use the
    ''' same reference.
    ''' </summary>
    Private Shared ReadOnly Utm As ISpatialReference = SpatialReferenceBase.FromWkt(TestData.UtmWkt)
    Private ReadOnly m_dir As String = TestData.NewFolder()

    Private Function LoadMap() As Map
        ' Five layers: polygons, lines, points, the annotation class and the multipoint, each
        ' later found by name.
        Return ArcMap.ArcMapHost.LoadMap({TestData.Polygons(m_dir), TestData.Lines(m_dir), TestData.Points(m_dir), TestData.Labels(m_dir), TestData.Springs(m_dir)}, {})
    End Function

    Private Shared Function Layer(ByVal map As IMap, ByVal name As String) As IFeatureLayer
        ' Every layer of this map is a feature layer, so the cast holds; First throws if no layer
        ' has the name.
        Return Enumerable.Range(0, map.LayerCount).Select(Function(i) CType(map.Layer(i), IFeatureLayer)).First(Function(l) l.Name = name)
    End Function

    ''' <summary>The south half of both parcels and the gap between them.</summary>
    Private Shared Function ClipPolygon() As IPolygon
        Dim p As New Polygon() With {.SpatialReference = Utm}
        ' The rectangle from X0 + 500 to X0 + 2000 and Y0 - 500 to Y0 + 500 takes a 500 by 500 m
        ' corner of each parcel (250000 m²) and the gap between them.
        p.SetRectangle(New Envelope() With {.XMin = TestData.X0 + 500, .YMin = TestData.Y0 - 500, .XMax = TestData.X0 + 2000, .YMax = TestData.Y0 + 500})
        Return p
    End Function

    Private Function Target(ByVal kind As String) As String
        ' Shapefiles go to a folder named out, the others to out.mdb or out.gdb.
        Return IO.Path.Combine(m_dir, "out" & If(kind = "shp", "", "." & kind))
    End Function

    Private Function Sde() As IFeatureWorkspace
        ' Set on every call to the same folder, so the writer and ReadBack open the same SDE
        ' store.
        Environment.SetEnvironmentVariable("DATAPICKUP_SDE_FOLDER", IO.Path.Combine(m_dir, "sde"))
        Dim props As New PropertySet()
        For Each k In {"SERVER", "INSTANCE", "USER", "PASSWORD"}
            props.SetProperty(k, "test")
        Next
        Return CType(New SdeWorkspaceFactory().Open(props, 0), IFeatureWorkspace)
    End Function

    ''' <summary>A writer's ClipInFC2OutFC as frmDrawObjectClip calls it; SDE writes into a new feature dataset.</summary>
    Private Function Clip(ByVal kind As String, ByVal map As IMap, ByVal name As String, Optional ByVal where As String = "") As Boolean
        Dim lst As New ListBox(), lbl As New Label(), bar As New ProgressBar(), n As Long
        Dim l = Layer(map, name), p = ClipPolygon(), t = Target(kind)
        Select Case kind
            Case "shp" : Return New clsPickupSHP().ClipInFC2OutFC(l, t, name, p, where, Utm, False, lst, lbl, bar, n)
            Case "mdb" : Return New clsPickupMDB().ClipInFC2OutFC(l, t, name, p, where, Utm, False, lst, lbl, bar, n)
            Case "gdb" : Return New clsPickupFGDB().ClipInFC2OutFC(l, t, name, p, where, Utm, False, lst, lbl, bar, n)
            ' The SDE writer gets its workspace in the constructor and writes into a feature
            ' dataset named after the layer plus _ds, instead of a path.
            Case Else : Return New clsPickupSDE(Sde()).ClipInFC2OutFC(Nothing, l, name & "_ds", name, p, Utm, False, lst, lbl, bar)
        End Select
    End Function

    ''' <summary>A writer's ClipSelectInFC2OutFC as frmSelectedObjectClip calls it.</summary>
    Private Function CopySelection(ByVal kind As String, ByVal map As IMap, ByVal name As String) As Boolean
        Dim lst As New ListBox(), lbl As New Label(), bar As New ProgressBar(), n As Long
        Dim l = Layer(map, name), t = Target(kind)
        Select Case kind
            Case "shp" : Return New clsPickupSHP().ClipSelectInFC2OutFC(l, t, name, Utm, lst, lbl, bar, False, n)
            Case "mdb" : Return New clsPickupMDB().ClipSelectInFC2OutFC(l, t, name, Utm, lst, lbl, bar, False, n)
            Case "gdb" : Return New clsPickupFGDB().ClipSelectInFC2OutFC(l, t, name, Utm, lst, lbl, bar, False, n)
            Case Else
                Dim ws = Sde()
                ' The SDE selection writer is given the dataset name picked, which is created here
                ' first.
                ws.CreateFeatureDataset("picked", Utm)
                Return New clsPickupSDE(ws).ClipSelectInFC2OutFC(l, "picked", name, Utm, lst, lbl, bar)
        End Select
    End Function

    ''' <summary>The written class: a shapefile read by NetTopologySuite, or a class opened through its workspace factory.</summary>
    Private Function ReadBack(ByVal kind As String, ByVal name As String) As List(Of Tuple(Of NTS.Geometry, Dictionary(Of String, Object)))
        If kind = "shp" Then
            ' GB2312 matches the encoding TestData writes with, so the Chinese names compare
            ' equal.
            Dim opts As New Shapefiles.Readers.ShapefileReaderOptions() With {.Encoding = Text.Encoding.GetEncoding("GB2312")}
            Return Shapefile.ReadAllFeatures(IO.Path.Combine(Target(kind), name & ".shp"), opts).
                Select(Function(s) Tuple.Create(s.Geometry, s.Attributes.GetNames().ToDictionary(Function(a) a, Function(a) s.Attributes(a)))).ToList()
        End If
        Dim ws As IFeatureWorkspace
        Select Case kind
            Case "mdb" : ws = CType(New AccessWorkspaceFactory().OpenFromFile(Target(kind), 0), IFeatureWorkspace)
            Case "gdb" : ws = CType(New FileGDBWorkspaceFactory().OpenFromFile(Target(kind), 0), IFeatureWorkspace)
            Case Else : ws = Sde()
        End Select
        Dim fc = ws.OpenFeatureClass(name)
        Dim rows As New List(Of Tuple(Of NTS.Geometry, Dictionary(Of String, Object)))
        Dim cur = fc.Search(Nothing, False), f = cur.NextFeature()
        Do While f IsNot Nothing
            ' Geometry goes through NtsBridge so every kind is checked with the same
            ' NetTopologySuite calls; attributes are keyed by field name.
            rows.Add(Tuple.Create(NtsBridge.ToNts(f.Shape), Enumerable.Range(0, f.Fields.FieldCount).ToDictionary(Function(i) f.Fields.Field(i).Name, Function(i) f.Value(i))))
            f = cur.NextFeature()
        Loop
        Return rows
    End Function

    Private Shared Function Names(ByVal rows As IEnumerable(Of Tuple(Of NTS.Geometry, Dictionary(Of String, Object))), Optional ByVal field As String = "NAME") As String()
        ' Sorted ordinally so the comparison does not depend on the order in which features come
        ' back.
        Return rows.Select(Function(r) CStr(r.Item2(field))).OrderBy(Function(s) s, StringComparer.Ordinal).ToArray()
    End Function

    <Theory, InlineData("shp"), InlineData("mdb"), InlineData("gdb"), InlineData("sde")>
    Public Sub PolygonClipWritesClippedPolygonsWithTheirAreaInYDMJ(ByVal kind As String)
        Assert.True(Clip(kind, LoadMap(), "parcels"))
        Dim rows = ReadBack(kind, "parcels")
        Assert.Equal({"乙", "甲"}, Names(rows))
        For Each r In rows
            ' Each parcel keeps a 500 by 500 m corner: 250000 m².
            Assert.Equal(250000, r.Item1.Area, 3)
            ' The SDE writer copies the attributes without the area.
            If kind <> "sde" Then Assert.Equal(250000, CDbl(r.Item2("YDMJ")), 3)
        Next
    End Sub

    <Theory, InlineData("shp"), InlineData("mdb"), InlineData("gdb"), InlineData("sde")>
    Public Sub LinesAreCutAtThePolygonAndPointsAndLabelsOutsideAreDropped(ByVal kind As String)
        Dim map = LoadMap()
        Assert.True(Clip(kind, map, "roads"))
        Assert.True(Clip(kind, map, "wells"))
        Assert.True(Clip(kind, map, "labels"))
        Assert.True(Clip(kind, map, "springs"))
        Dim road = ReadBack(kind, "roads").Single()
        Assert.Equal("东路", road.Item2("NAME"))
        ' 东路 at Y0 + 250 crosses the rectangle from X0 + 500 to X0 + 2000, gap included, so 1500 m
        ' remain, starting at X0 + 500.
        Assert.Equal(1500, road.Item1.Length, 3)
        Assert.Equal(TestData.X0 + 500, road.Item1.EnvelopeInternal.MinX, 3)
        ' 井一 at (X0 + 700, Y0 + 100) lies inside; 井二 at (X0 + 100, Y0 + 900) lies outside.
        Assert.Equal({"井一"}, Names(ReadBack(kind, "wells")))
        Dim spring = ReadBack(kind, "springs").Single()
        Assert.Equal("泉", spring.Item2("NAME"))
        ' Of the two points of 泉, only the one at Y0 + 400 lies in the rectangle; the one at Y0 +
        ' 2000 is dropped.
        Assert.Equal(TestData.Y0 + 400, spring.Item1.Coordinates.Single().Y, 3)
        ' Annotation goes to a shapefile as the point at its middle.
        Dim label = ReadBack(kind, "labels").Single()
        ' 注记甲 at (X0 + 1200, Y0 + 100) is inside; 注记乙 at Y0 + 2000 is not.
        Assert.Equal("注记甲", label.Item2("TextString"))
        ' In a geodatabase or SDE, the text element is read back from the Element field.
        If kind = "shp" Then Assert.IsType(Of NTS.Point)(label.Item1) Else Assert.Equal("注记甲", CType(label.Item2("Element"), ITextElement).Text)
        ' Whatever its geometry kind, the label has to lie within the clip rectangle.
        Assert.True(NtsBridge.ToNts(ClipPolygon()).Contains(label.Item1))
    End Sub

    <Theory, InlineData("shp"), InlineData("mdb"), InlineData("gdb")>
    Public Sub WhereClauseIsHonoured(ByVal kind As String)
        ' TYPE = 2 keeps only 乙 of the two parcels the rectangle touches.
        Assert.True(Clip(kind, LoadMap(), "parcels", "TYPE = 2"))
        Assert.Equal({"乙"}, Names(ReadBack(kind, "parcels")))
    End Sub

    <Theory, InlineData("shp"), InlineData("mdb"), InlineData("gdb"), InlineData("sde")>
    Public Sub SelectionWriterCopiesOnlySelectedFeaturesWhole(ByVal kind As String)
        Dim map = LoadMap()
        ' Only parcel 甲 is selected.
        ArcMap.ArcMapHost.SelectFeatures(map, "parcels.shp", "TYPE = 1")
        Assert.True(CopySelection(kind, map, "parcels"))
        Dim row = ReadBack(kind, "parcels").Single()
        Assert.Equal("甲", row.Item2("NAME"))
        ' The whole square, 1000000 m², not the 250000 m² a clip would leave.
        Assert.Equal(1000000, row.Item1.Area, 3)
    End Sub

    <Theory, InlineData("shp"), InlineData("mdb"), InlineData("gdb")>
    Public Sub ExistingOutputClassIsReplaced(ByVal kind As String)
        Dim map = LoadMap()
        Assert.True(Clip(kind, map, "parcels"))
        ' Same target and class name; TYPE = 1 keeps only 甲, so the first run's 乙 has to have been
        ' removed rather than added to.
        Assert.True(Clip(kind, map, "parcels", "TYPE = 1"))
        Assert.Equal({"甲"}, Names(ReadBack(kind, "parcels")))
    End Sub
End Class
