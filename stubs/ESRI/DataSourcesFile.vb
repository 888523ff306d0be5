' Stand-in for ESRI.ArcGIS.DataSourcesFile (ArcObjects): shapefile workspaces, a folder of real
' .shp/.shx/.dbf/.prj files read and written with NetTopologySuite.IO.Esri.Shapefile. DBF text
' is GB2312.
Imports NetTopologySuite.IO.Esri
Imports NetTopologySuite.IO.Esri.Dbf
Imports NetTopologySuite.IO.Esri.Dbf.Fields
Imports NetTopologySuite.IO.Esri.Shapefiles.Readers
Imports NetTopologySuite.IO.Esri.Shapefiles.Writers
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.DataSourcesFile

    Public Class ShapefileWorkspaceFactory
        Implements IWorkspaceFactory

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            If Not IO.Directory.Exists(fileName) Then Throw New Runtime.InteropServices.COMException("The folder does not exist: " & fileName)
            Return New ShapefileWorkspace(fileName, Me)
        End Function

        Public Function Open(ByVal ConnectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.Open
            Return OpenFromFile(CStr(ConnectionProperties.GetProperty("DATABASE")), hWnd)
        End Function

        Public Function Create(ByVal parentDirectory As String, ByVal Name As String, ByVal ConnectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspaceName Implements IWorkspaceFactory.Create
            Dim p = IO.Path.Combine(parentDirectory, Name)
            IO.Directory.CreateDirectory(p)
            Return New ShapefileWorkspace(p, Me)
        End Function
    End Class

    Public Class ShapefileWorkspaceFactoryClass
        Inherits ShapefileWorkspaceFactory
    End Class

    ''' <summary>A folder of shapefiles. Classes are read once and shared by every workspace on the folder.</summary>
    Public Class ShapefileWorkspace
        Inherits WorkspaceBase

        Private Shared ReadOnly s_cache As New Dictionary(Of String, Tuple(Of FeatureClass, Date))(StringComparer.OrdinalIgnoreCase)

        Public Sub New(ByVal path As String, ByVal factory As IWorkspaceFactory)
            MyBase.New(IO.Path.GetFullPath(path), factory)
        End Sub

        Private Function ShpPath(ByVal name As String) As String
            If name.EndsWith(".shp", StringComparison.OrdinalIgnoreCase) Then name = name.Substring(0, name.Length - 4)
            Return IO.Path.Combine(m_path, name & ".shp")
        End Function

        Protected Overrides Function Classes() As IEnumerable(Of FeatureClass)
            Return IO.Directory.GetFiles(m_path, "*.shp").Select(Function(p) Load(p)).ToList()
        End Function

        Protected Overrides Function FindClass(ByVal name As String) As FeatureClass
            Dim p = ShpPath(name)
            If Not IO.File.Exists(p) Then Return Nothing
            Return Load(p)
        End Function

        Private Function Load(ByVal shp As String) As FeatureClass
            SyncLock s_cache
                Dim hit As Tuple(Of FeatureClass, Date) = Nothing
                Dim stamp = IO.File.GetLastWriteTimeUtc(shp)
                If s_cache.TryGetValue(shp, hit) AndAlso hit.Item2 = stamp Then Return hit.Item1
                Dim cls = Read(shp)
                s_cache(shp) = Tuple.Create(cls, stamp)
                Return cls
            End SyncLock
        End Function

        Friend Shared ReadOnly Property Gb2312 As Text.Encoding
            Get
                Return Text.Encoding.GetEncoding("GB2312")
            End Get
        End Property

        Private Function Read(ByVal shp As String) As FeatureClass
            Dim prj = IO.Path.ChangeExtension(shp, ".prj")
            Dim sr = If(IO.File.Exists(prj), SpatialReferenceBase.FromWkt(IO.File.ReadAllText(prj)), New UnknownCoordinateSystem())
            ' DBF text is always decoded as GB2312 here, and any .cpg file beside the shapefile is
            ' ignored. ArcGIS reads the code page that a .cpg file names.
            Using reader = Shapefile.OpenRead(shp, New ShapefileReaderOptions() With {.Encoding = Gb2312})
                Dim fields As New Fields()
                fields.AddField(New Field() With {.Name_2 = "FID", .Type_2 = esriFieldType.esriFieldTypeOID})
                Dim gd As New GeometryDef() With {.GeometryType_2 = GeometryTypeOf(reader.ShapeType), .SpatialReference_2 = sr}
                fields.AddField(New Field() With {.Name_2 = "Shape", .Type_2 = esriFieldType.esriFieldTypeGeometry, .GeometryDef_2 = gd})
                For Each df In reader.Fields
                    fields.AddField(FieldOf(df))
                Next
                Dim cls As New FeatureClass(IO.Path.GetFileNameWithoutExtension(shp), fields, Nothing)
                cls.m_nextOID = 0
                Dim dim_ = If(gd.GeometryType = esriGeometryType.esriGeometryPolygon, esriGeometryDimension.esriGeometry2Dimension,
                             If(gd.GeometryType = esriGeometryType.esriGeometryPolyline, esriGeometryDimension.esriGeometry1Dimension, esriGeometryDimension.esriGeometry0Dimension))
                ' Every row is read into memory when the class opens. ArcObjects reads a
                ' shapefile's rows from disk through cursors.
                Do While reader.Read()
                    Dim f = CType(cls.CreateFeature(), Feature)
                    If reader.Geometry IsNot Nothing AndAlso Not reader.Geometry.IsEmpty Then
                        Dim g = NtsBridge.FromNts(reader.Geometry, dim_, sr)
                        If gd.GeometryType = esriGeometryType.esriGeometryMultipoint AndAlso TypeOf g Is Point Then
                            Dim mp As New Multipoint() With {.SpatialReference = sr}
                            mp.AddPoint(CType(g, IPoint))
                            g = mp
                        End If
                        f.Values(1) = g
                    End If
                    For i = 0 To reader.Fields.Count - 1
                        Dim v = reader.Fields(i).Value
                        f.Values(i + 2) = If(v Is Nothing, DBNull.Value, cls.Coerce(fields.Field(i + 2), If(TypeOf v Is String, CStr(v).TrimEnd(), v)))
                    Next
                    cls.StoreFeature(f)
                Loop
                cls.m_workspace = Me
                Return cls
            End Using
        End Function

        Private Shared Function GeometryTypeOf(ByVal t As ShapeType) As esriGeometryType
            Select Case t
                Case ShapeType.Point, ShapeType.PointM, ShapeType.PointZM : Return esriGeometryType.esriGeometryPoint
                Case ShapeType.MultiPoint, ShapeType.MultiPointM, ShapeType.MultiPointZM : Return esriGeometryType.esriGeometryMultipoint
                Case ShapeType.PolyLine, ShapeType.PolyLineM, ShapeType.PolyLineZM : Return esriGeometryType.esriGeometryPolyline
                ' Every other shape type, MultiPatch among them, opens as a polygon class here.
                ' ArcObjects opens a MultiPatch shapefile as a multipatch class.
                Case Else : Return esriGeometryType.esriGeometryPolygon
            End Select
        End Function

        Private Shared Function FieldOf(ByVal df As DbfField) As Field
            Dim f As New Field() With {.Name_2 = df.Name, .Length_2 = df.Length, .Scale_2 = df.NumericScale}
            Select Case df.FieldType
                Case DbfType.Character : f.Type_2 = esriFieldType.esriFieldTypeString
                Case DbfType.Date : f.Type_2 = esriFieldType.esriFieldTypeDate
                Case DbfType.Numeric
                    f.Type_2 = If(df.NumericScale = 0 AndAlso df.Length <= 9, esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeDouble)
                Case DbfType.Float : f.Type_2 = esriFieldType.esriFieldTypeDouble
                Case Else : f.Type_2 = esriFieldType.esriFieldTypeString
            End Select
            Return f
        End Function

        Protected Overrides Function AddClass(ByVal cls As FeatureClass) As FeatureClass
            cls.m_name = IO.Path.GetFileNameWithoutExtension(ShpPath(cls.m_name))
            cls.m_nextOID = 0
            SaveClass(cls)
            Return cls
        End Function

        ''' <summary>Writes the whole class as a shapefile.</summary>
        Friend Overrides Sub SaveClass(ByVal cls As FeatureClass)
            ' Each save rewrites the .shp, .shx and .dbf from every row held in memory. ArcObjects
            ' writes an edited row into the existing files.
            Dim shp = ShpPath(cls.m_name)
            Dim dbfFields As New List(Of DbfField), sources As New List(Of Integer)
            Dim used As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For i = 0 To cls.m_fields.FieldCount - 1
                Dim f = cls.m_fields.Field(i)
                Dim name = f.Name
                If name.Length > 10 Then name = name.Substring(0, 10)
                Dim n = 0
                Do While used.Contains(name)
                    n += 1
                    name = name.Substring(0, Math.Min(name.Length, 10 - n.ToString().Length - 1)) & "_" & n
                Loop
                Select Case f.Type
                    Case esriFieldType.esriFieldTypeSmallInteger, esriFieldType.esriFieldTypeInteger
                        dbfFields.AddNumericInt32Field(name)
                    Case esriFieldType.esriFieldTypeSingle, esriFieldType.esriFieldTypeDouble
                        dbfFields.AddNumericDoubleField(name)
                    Case esriFieldType.esriFieldTypeDate
                        dbfFields.AddDateField(name)
                    Case esriFieldType.esriFieldTypeString, esriFieldType.esriFieldTypeGUID, esriFieldType.esriFieldTypeGlobalID
                        dbfFields.AddCharacterField(name, Math.Min(254, Math.Max(1, f.Length)))
                    Case Else
                        Continue For
                End Select
                used.Add(name)
                sources.Add(i)
            Next
            If dbfFields.Count = 0 Then dbfFields.AddNumericInt32Field("Id") : sources.Add(-1)
            Dim st As ShapeType
            ' Only 2D shape types are written, so Z and M values are dropped even when the class
            ' has them. ArcObjects writes PointZ, PolyLineM and similar types for such classes.
            Select Case cls.ShapeType
                Case esriGeometryType.esriGeometryPoint : st = ShapeType.Point
                Case esriGeometryType.esriGeometryMultipoint : st = ShapeType.MultiPoint
                Case esriGeometryType.esriGeometryPolyline : st = ShapeType.PolyLine
                Case Else : st = ShapeType.Polygon
            End Select
            Using w = Shapefile.OpenWrite(shp, New ShapefileWriterOptions(st, dbfFields.ToArray()) With {.Encoding = Gb2312})
                For Each r In cls.Rows
                    Dim g = r.Shape
                    w.Geometry = If(g Is Nothing OrElse g.IsEmpty, Nothing, NtsBridge.ToNts(g))
                    For k = 0 To sources.Count - 1
                        Dim v = If(sources(k) < 0, CObj(r.OID), r.Values(sources(k)))
                        If TypeOf v Is DBNull Then v = Nothing
                        If TypeOf v Is Short Then v = CInt(v)
                        If TypeOf v Is Single Then v = CDbl(v)
                        If TypeOf v Is String AndAlso CStr(v).Length > dbfFields(k).Length Then v = CStr(v).Substring(0, dbfFields(k).Length)
                        dbfFields(k).Value = v
                    Next
                    w.Write()
                Next
            End Using
            Dim sr = TryCast(cls.SpatialReference, SpatialReferenceBase)
            If sr IsNot Nothing AndAlso sr.ToWkt() <> "" Then IO.File.WriteAllText(IO.Path.ChangeExtension(shp, ".prj"), sr.ToWkt())
            SyncLock s_cache
                s_cache(shp) = Tuple.Create(cls, IO.File.GetLastWriteTimeUtc(shp))
            End SyncLock
        End Sub

        Friend Overrides Sub DeleteClass(ByVal cls As FeatureClass)
            Dim shp = ShpPath(cls.m_name)
            For Each ext In {".shp", ".shx", ".dbf", ".prj", ".cpg", ".sbn", ".sbx"}
                IO.File.Delete(IO.Path.ChangeExtension(shp, ext))
            Next
            SyncLock s_cache
                s_cache.Remove(shp)
            End SyncLock
        End Sub
    End Class

End Namespace
