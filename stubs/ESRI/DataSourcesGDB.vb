' Stand-in for ESRI.ArcGIS.DataSourcesGDB (ArcObjects): personal (.mdb file), file (.gdb folder),
' scratch and SDE geodatabases. All keep one plain stored form, a System.Data.DataSet saved as
' XML: a table per class with the shape as WKT, and the class's geometry type, spatial reference,
' feature dataset and feature type kept beside it. Workspaces on one path share one store.
Imports System.Data
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports COMException = System.Runtime.InteropServices.COMException

Namespace ESRI.ArcGIS.DataSourcesGDB

    ''' <summary>What the geodatabase factories share: a workspace is a path, its store a file there.</summary>
    Public MustInherit Class GdbWorkspaceFactory
        Implements IWorkspaceFactory

        Protected MustOverride ReadOnly Property Extension As String
        ''' <summary>The file that holds the store of the workspace at this path.</summary>
        Protected MustOverride Function StoreFile(ByVal path As String) As String

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            If Not IsWorkspace(fileName) Then Throw New COMException("The workspace does not exist: " & fileName)
            Return New GdbWorkspace(fileName, Me, StoreFile(fileName), esriWorkspaceType.esriLocalDatabaseWorkspace)
        End Function

        Public Overridable Function Open(ByVal ConnectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.Open
            Return OpenFromFile(CStr(ConnectionProperties.GetProperty("DATABASE")), hWnd)
        End Function

        ''' <summary>Makes the workspace's file (or folder) at once.</summary>
        Public Function Create(ByVal parentDirectory As String, ByVal Name As String, ByVal ConnectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspaceName Implements IWorkspaceFactory.Create
            If Not Name.EndsWith(Extension, StringComparison.OrdinalIgnoreCase) Then Name &= Extension
            Dim path = IO.Path.Combine(parentDirectory, Name)
            If IsWorkspace(path) Then Throw New COMException("The workspace already exists: " & path)
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(IO.Path.GetFullPath(StoreFile(path))))
            GdbStore.CreateNew(StoreFile(path))
            Return New GdbWorkspace(path, Me, StoreFile(path), esriWorkspaceType.esriLocalDatabaseWorkspace)
        End Function

        Public Function IsWorkspace(ByVal fileName As String) As Boolean
            Return IO.File.Exists(StoreFile(fileName))
        End Function
    End Class

    ''' <summary>A personal geodatabase: the .mdb file is the store.</summary>
    Public Class AccessWorkspaceFactory
        Inherits GdbWorkspaceFactory

        Protected Overrides ReadOnly Property Extension As String
            Get
                Return ".mdb"
            End Get
        End Property

        ''' <summary>
        ''' The .mdb path holds the XML DataSet itself, not a Microsoft Access database as in
        ''' ArcObjects. A real personal geodatabase therefore fails to load here, and the files this
        ''' writes are not Access files.
        ''' </summary>
        Protected Overrides Function StoreFile(ByVal path As String) As String
            Return path
        End Function
    End Class

    Public Class AccessWorkspaceFactoryClass
        Inherits AccessWorkspaceFactory
    End Class

    ''' <summary>A file geodatabase: a .gdb folder holding the store.</summary>
    Public Class FileGDBWorkspaceFactory
        Inherits GdbWorkspaceFactory

        Protected Overrides ReadOnly Property Extension As String
            Get
                Return ".gdb"
            End Get
        End Property

        Protected Overrides Function StoreFile(ByVal path As String) As String
            ' A file geodatabase here is one gdb.xml inside the folder, not the ArcObjects layout
            ' of .gdbtable and index files. Because IsWorkspace finds no gdb.xml in a folder made
            ' by ArcGIS, such a folder does not open.
            Return IO.Path.Combine(path, "gdb.xml")
        End Function
    End Class

    Public Class FileGDBWorkspaceFactoryClass
        Inherits FileGDBWorkspaceFactory
    End Class

    ''' <summary>Scratch workspaces: new personal geodatabases in the temp folder.</summary>
    Public Class ScratchWorkspaceFactory
        Implements IScratchWorkspaceFactory

        Public Function CreateNewScratchWorkspace() As IWorkspace Implements IScratchWorkspaceFactory.CreateNewScratchWorkspace
            Return CType(CType(New AccessWorkspaceFactory().Create(IO.Path.GetTempPath(), "scratch-" & Guid.NewGuid().ToString("N"), Nothing, 0), IName).Open(), IWorkspace)
        End Function
    End Class

    Public Class ScratchWorkspaceFactoryClass
        Inherits ScratchWorkspaceFactory
    End Class

    ''' <summary>
    ''' An ArcSDE connection. Its store lies in the folder that the DATAPICKUP_SDE_FOLDER environment
    ''' variable names, or else in a folder of the temp directory named from SERVER, INSTANCE and USER.
    ''' </summary>
    Public Class SdeWorkspaceFactory
        Implements IWorkspaceFactory

        Public Shared Function StoreFolder(ByVal ConnectionProperties As IPropertySet) As String
            Dim setting = Environment.GetEnvironmentVariable("DATAPICKUP_SDE_FOLDER")
            If Not String.IsNullOrEmpty(setting) Then Return setting
            Dim name = String.Join("-", {"SERVER", "INSTANCE", "USER"}.Select(Function(k) CStr(ConnectionProperties.GetProperty(k))))
            For Each c In IO.Path.GetInvalidFileNameChars()
                name = name.Replace(c, "_"c)
            Next
            Return IO.Path.Combine(IO.Path.GetTempPath(), "sde-" & name)
        End Function

        Public Function Open(ByVal ConnectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.Open
            ' No server is contacted: the connection properties only name a local folder, and the
            ' store is created there when missing. ArcObjects connects to the ArcSDE server and
            ' fails when it cannot.
            Dim folder = StoreFolder(ConnectionProperties)
            IO.Directory.CreateDirectory(folder)
            Dim file = IO.Path.Combine(folder, "sde.xml")
            If Not IO.File.Exists(file) Then GdbStore.CreateNew(file)
            Return New GdbWorkspace(folder, Me, file, esriWorkspaceType.esriRemoteDatabaseWorkspace)
        End Function

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            ' ArcObjects opens an SDE workspace from a .sde connection file here; this stub always
            ' throws.
            Throw New NotSupportedException("An SDE workspace is opened from its connection properties.")
        End Function

        Public Function Create(ByVal parentDirectory As String, ByVal Name As String, ByVal ConnectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspaceName Implements IWorkspaceFactory.Create
            ' ArcObjects writes a .sde connection file from these arguments; this stub always
            ' throws.
            Throw New NotSupportedException("An SDE workspace is opened from its connection properties.")
        End Function
    End Class

    Public Class SdeWorkspaceFactoryClass
        Inherits SdeWorkspaceFactory
    End Class

    ''' <summary>A geodatabase workspace over a store: classes, feature datasets and annotation classes.</summary>
    Public Class GdbWorkspace
        Inherits WorkspaceBase
        Implements IFeatureWorkspaceAnno, IName

        Friend ReadOnly Store As GdbStore
        Private ReadOnly m_type As esriWorkspaceType

        Friend Sub New(ByVal path As String, ByVal factory As IWorkspaceFactory, ByVal storeFile As String, ByVal type As esriWorkspaceType)
            MyBase.New(IO.Path.GetFullPath(path), factory)
            m_type = type
            Store = GdbStore.Open(storeFile, Me)
        End Sub

        Protected Overrides Function Classes() As IEnumerable(Of FeatureClass)
            Return Store.Classes.ToList()
        End Function

        Protected Overrides Function AddClass(ByVal cls As FeatureClass) As FeatureClass
            Store.Classes.Add(cls)
            Store.Save()
            Return cls
        End Function

        Friend Overrides Sub SaveClass(ByVal cls As FeatureClass)
            Store.Save()
        End Sub

        Friend Overrides Sub DeleteClass(ByVal cls As FeatureClass)
            Store.Classes.Remove(cls)
            Store.Save()
        End Sub

        ''' <summary>Feature datasets, or the classes that lie in none.</summary>
        Public Overrides ReadOnly Property Datasets(ByVal DatasetType As esriDatasetType) As IEnumDataset
            Get
                Dim items As New List(Of IDataset)
                If DatasetType = esriDatasetType.esriDTAny OrElse DatasetType = esriDatasetType.esriDTFeatureDataset Then items.AddRange(Store.Datasets)
                items.AddRange(Store.Classes.Where(Function(c) c.m_dataset Is Nothing AndAlso (DatasetType = esriDatasetType.esriDTAny OrElse c.Type = DatasetType)))
                Return New EnumDataset(items)
            End Get
        End Property

        Public Overrides Function OpenFeatureDataset(ByVal Name As String) As IFeatureDataset
            Dim d = Store.Datasets.FirstOrDefault(Function(x) String.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase))
            If d Is Nothing Then Throw New COMException("The feature dataset was not found: " & Name)
            Return d
        End Function

        Public Overrides Function CreateFeatureDataset(ByVal Name As String, ByVal SpatialReference As ISpatialReference) As IFeatureDataset
            If Store.Datasets.Any(Function(x) String.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase)) OrElse FindClass(Name) IsNot Nothing Then
                Throw New COMException("The dataset already exists: " & Name)
            End If
            Dim d As New FeatureDataset(Name, SpatialReference, Me)
            Store.Datasets.Add(d)
            Store.Save()
            Return d
        End Function

        Public Function CreateAnnotationClass(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As UID, ByVal EXTCLSID As UID, ByVal shapeFieldName As String, ByVal ConfigKeyword As String, ByVal dstFeatureDataset As IFeatureDataset, ByVal srcFeatureClass As IFeatureClass, ByVal annoProperties As Object, ByVal referenceScale As Object, ByVal symbolCollection As Object, ByVal autoCommit As Boolean) As IFeatureClass Implements IFeatureWorkspaceAnno.CreateAnnotationClass
            Dim cls = CreateClassIn(Name, Fields, esriFeatureType.esriFTAnnotation, dstFeatureDataset)
            Dim scale = CType(referenceScale, Carto.IGraphicsLayerScale)
            ' The source feature class, the CLSIDs, the shape field name and the auto-commit flag
            ' go unused, so no feature-linked annotation is set up. ArcObjects links the
            ' annotation to a given source class.
            cls.Extension = New Carto.AnnoClass() With {.ReferenceScale = scale.ReferenceScale, .ReferenceScaleUnits = scale.Units,
                                                        .SymbolCollection = CType(symbolCollection, Display.ISymbolCollection)}
            Store.Save()
            Return cls
        End Function

        Public Function Open() As Object Implements IName.Open
            Return Me
        End Function

        Public Property NameString As String Implements IName.NameString
            Get
                Return m_path
            End Get
            Set(ByVal value As String)
            End Set
        End Property
    End Class

    ''' <summary>A feature dataset: a named group of classes that share a spatial reference.</summary>
    Public Class FeatureDataset
        Implements IFeatureDataset, IGeoDataset

        Private ReadOnly m_ws As GdbWorkspace
        Friend ReadOnly SpatialRef As ISpatialReference

        Friend Sub New(ByVal name As String, ByVal sr As ISpatialReference, ByVal ws As GdbWorkspace)
            Me.Name = name
            SpatialRef = sr
            m_ws = ws
        End Sub

        Public ReadOnly Property Name As String Implements IDataset.Name

        Public Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return Name
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        Public Function CreateFeatureClass(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As UID, ByVal EXTCLSID As UID, ByVal FeatureType As esriFeatureType, ByVal ShapeFieldName As String, ByVal ConfigKeyword As String) As IFeatureClass Implements IFeatureDataset.CreateFeatureClass
            ' The CLSID, extension CLSID, shape field name and configuration keyword are not
            ' passed on. ArcObjects uses the CLSIDs to choose the class's behavior.
            Return m_ws.CreateClassIn(Name, Fields, FeatureType, Me)
        End Function

        Private ReadOnly Property Classes As IEnumerable(Of FeatureClass)
            Get
                Return m_ws.Store.Classes.Where(Function(c) c.m_dataset Is Me)
            End Get
        End Property

        Public ReadOnly Property Subsets As IEnumDataset Implements IDataset.Subsets
            Get
                Return New EnumDataset(Classes.Cast(Of IDataset)())
            End Get
        End Property

        Public ReadOnly Property Type As esriDatasetType
            Get
                Return esriDatasetType.esriDTFeatureDataset
            End Get
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return m_ws
            End Get
        End Property

        Public ReadOnly Property FullName As IName Implements IDataset.FullName
            Get
                Return New DatasetName(Me, Name, Type, m_ws)
            End Get
        End Property

        Public Function CanDelete() As Boolean Implements IDataset.CanDelete
            Return Not Classes.Any()
        End Function

        Public Sub Delete() Implements IDataset.Delete
            If Not CanDelete() Then Throw New COMException("The feature dataset is not empty: " & Name)
            m_ws.Store.Datasets.Remove(Me)
            m_ws.Store.Save()
        End Sub

        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Dim e As New Envelope() With {.SpatialReference = SpatialRef}
                For Each c In Classes
                    e.UnionEnvelope(c.Extent)
                Next
                Return e
            End Get
        End Property

        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return SpatialRef
            End Get
        End Property
    End Class

    ''' <summary>
    ''' One geodatabase's classes and feature datasets, kept in memory for every workspace on its file
    ''' and written back whole, as a DataSet in XML, whenever a class changes.
    ''' </summary>
    Friend Class GdbStore
        Private Shared ReadOnly s_cache As New Dictionary(Of String, GdbStore)(StringComparer.OrdinalIgnoreCase)
        Private Const DatasetsTable As String = "GDB_FeatureDatasets"

        Private ReadOnly m_file As String
        Private m_stamp As Date
        Friend ReadOnly Classes As New List(Of FeatureClass)
        Friend ReadOnly Datasets As New List(Of FeatureDataset)

        Private Sub New(ByVal file As String)
            m_file = IO.Path.GetFullPath(file)
        End Sub

        Friend Shared Sub CreateNew(ByVal file As String)
            Dim s As New GdbStore(file)
            s.Save()
        End Sub

        ''' <summary>The store of a file: the one already open, unless the file changed since.</summary>
        Friend Shared Function Open(ByVal file As String, ByVal ws As GdbWorkspace) As GdbStore
            SyncLock s_cache
                Dim full = IO.Path.GetFullPath(file)
                Dim s As GdbStore = Nothing
                If s_cache.TryGetValue(full, s) AndAlso s.m_stamp = IO.File.GetLastWriteTimeUtc(full) Then Return s
                s = New GdbStore(full)
                s.Load(ws)
                s_cache(full) = s
                Return s
            End SyncLock
        End Function

        ''' <summary>
        ''' Every change rewrites the whole geodatabase file from memory. ArcObjects writes only the
        ''' changed rows and schema.
        ''' </summary>
        Friend Sub Save()
            Dim ds As New DataSet("Geodatabase")
            Dim fds = ds.Tables.Add(DatasetsTable)
            fds.Columns.Add("Name", GetType(String))
            fds.Columns.Add("SpatialReference", GetType(String))
            For Each d In Datasets
                fds.Rows.Add(d.Name, WktOf(d.SpatialRef))
            Next
            For Each cls In Classes
                ds.Tables.Add(TableOf(cls))
            Next
            ds.WriteXml(m_file, XmlWriteMode.WriteSchema)
            m_stamp = IO.File.GetLastWriteTimeUtc(m_file)
            SyncLock s_cache
                s_cache(m_file) = Me
            End SyncLock
        End Sub

        Private Shared Function WktOf(ByVal sr As ISpatialReference) As String
            Dim b = TryCast(sr, SpatialReferenceBase)
            Return If(b Is Nothing, "", b.ToWkt())
        End Function

        Private Shared Function ColumnType(ByVal t As esriFieldType) As Type
            Select Case t
                Case esriFieldType.esriFieldTypeSmallInteger : Return GetType(Short)
                Case esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeOID : Return GetType(Integer)
                Case esriFieldType.esriFieldTypeSingle : Return GetType(Single)
                Case esriFieldType.esriFieldTypeDouble : Return GetType(Double)
                Case esriFieldType.esriFieldTypeDate : Return GetType(Date)
                Case Else : Return GetType(String)
            End Select
        End Function

        ''' <summary>A class as a table: a column per field, the shape as WKT, the text element as XML.</summary>
        Private Shared Function TableOf(ByVal cls As FeatureClass) As DataTable
            Dim t As New DataTable(cls.Name)
            Dim p = t.ExtendedProperties
            p("FeatureType") = CInt(cls.FeatureType).ToString()
            p("FeatureDataset") = If(cls.m_dataset Is Nothing, "", cls.m_dataset.Name)
            p("NextOID") = cls.m_nextOID.ToString()
            Dim anno = TryCast(cls.Extension, Carto.AnnoClass)
            If anno IsNot Nothing Then
                p("ReferenceScale") = anno.ReferenceScale.ToString("R", Globalization.CultureInfo.InvariantCulture)
                p("ReferenceScaleUnits") = CInt(anno.ReferenceScaleUnits).ToString()
            End If
            For i = 0 To cls.m_fields.FieldCount - 1
                Dim f = cls.m_fields.Field(i)
                Dim c = t.Columns.Add(f.Name, ColumnType(f.Type))
                c.ExtendedProperties("FieldType") = CInt(f.Type).ToString()
                c.ExtendedProperties("Length") = f.Length.ToString()
                If f.GeometryDef IsNot Nothing Then
                    c.ExtendedProperties("GeometryType") = CInt(f.GeometryDef.GeometryType).ToString()
                    c.ExtendedProperties("SpatialReference") = WktOf(f.GeometryDef.SpatialReference)
                    c.ExtendedProperties("HasZ") = f.GeometryDef.HasZ.ToString()
                    c.ExtendedProperties("HasM") = f.GeometryDef.HasM.ToString()
                End If
            Next
            Dim writer As New NetTopologySuite.IO.WKTWriter()
            For Each r In cls.Rows
                Dim row = t.NewRow()
                For i = 0 To cls.m_fields.FieldCount - 1
                    Dim v = r.Value(i)
                    If TypeOf v Is IGeometry Then
                        v = If(CType(v, IGeometry).IsEmpty, DBNull.Value, CObj(writer.Write(NtsBridge.ToNts(CType(v, IGeometry)))))
                    ElseIf TypeOf v Is Carto.ITextElement Then
                        v = ElementText(CType(v, Carto.ITextElement), writer)
                    ElseIf v IsNot Nothing AndAlso Not TypeOf v Is DBNull AndAlso t.Columns(i).DataType Is GetType(String) AndAlso Not TypeOf v Is String Then
                        v = DBNull.Value
                    End If
                    row(i) = If(v, DBNull.Value)
                Next
                t.Rows.Add(row)
            Next
            Return t
        End Function

        Private Shared Function ElementText(ByVal el As Carto.ITextElement, ByVal writer As NetTopologySuite.IO.WKTWriter) As String
            Dim g = CType(el, Carto.IElement).Geometry
            Return New XElement("Text", New XAttribute("Text", el.Text), New XAttribute("Font", el.Symbol.Font.Name),
                                New XAttribute("Size", el.Symbol.Size.ToString("R", Globalization.CultureInfo.InvariantCulture)),
                                If(g Is Nothing, "", writer.Write(NtsBridge.ToNts(g)))).ToString()
        End Function

        Private Shared Function ElementOf(ByVal text As String, ByVal sr As ISpatialReference) As Carto.TextElement
            Dim x = XElement.Parse(text)
            Dim inv = Globalization.CultureInfo.InvariantCulture
            Dim el As New Carto.TextElement() With {.Text = CStr(x.@Text)}
            el.Symbol.Font.Name = CStr(x.@Font)
            el.Symbol.Size = Double.Parse(x.@Size, inv)
            If x.Value <> "" Then el.Geometry = GeometryOf(x.Value, sr)
            Return el
        End Function

        Private Shared Function GeometryOf(ByVal wkt As String, ByVal sr As ISpatialReference) As IGeometry
            Dim g = New NetTopologySuite.IO.WKTReader().Read(wkt)
            Return NtsBridge.FromNts(g, If(g.Dimension = NetTopologySuite.Geometries.Dimension.Surface, esriGeometryDimension.esriGeometry2Dimension,
                                          If(g.Dimension = NetTopologySuite.Geometries.Dimension.Curve, esriGeometryDimension.esriGeometry1Dimension, esriGeometryDimension.esriGeometry0Dimension)), sr)
        End Function

        Private Sub Load(ByVal ws As GdbWorkspace)
            If Not IO.File.Exists(m_file) Then Return
            Dim ds As New DataSet()
            ds.ReadXml(m_file, XmlReadMode.ReadSchema)
            m_stamp = IO.File.GetLastWriteTimeUtc(m_file)
            For Each r As DataRow In ds.Tables(DatasetsTable).Rows
                Datasets.Add(New FeatureDataset(CStr(r("Name")), SpatialReferenceBase.FromWkt(CStr(r("SpatialReference"))), ws))
            Next
            For Each t As DataTable In ds.Tables
                If t.TableName <> DatasetsTable Then Classes.Add(ClassOf(t, ws))
            Next
        End Sub

        Private Function ClassOf(ByVal t As DataTable, ByVal ws As GdbWorkspace) As FeatureClass
            Dim fields As New Fields()
            Dim sr As ISpatialReference = Nothing
            For Each c As DataColumn In t.Columns
                Dim p = c.ExtendedProperties
                Dim f As New Field() With {.Name = c.ColumnName, .Type = CType(CInt(p("FieldType")), esriFieldType), .Length_2 = CInt(p("Length"))}
                If p.ContainsKey("GeometryType") Then
                    sr = SpatialReferenceBase.FromWkt(CStr(p("SpatialReference")))
                    f.GeometryDef = New GeometryDef() With {.GeometryType = CType(CInt(p("GeometryType")), esriGeometryType), .SpatialReference = sr,
                                                           .HasZ = CBool(p("HasZ")), .HasM = CBool(p("HasM"))}
                End If
                fields.AddField(f)
            Next
            Dim tp = t.ExtendedProperties
            Dim cls As New FeatureClass(t.TableName, fields, ws) With {.m_featureType = CType(CInt(tp("FeatureType")), esriFeatureType), .m_nextOID = CInt(tp("NextOID"))}
            cls.m_dataset = Datasets.FirstOrDefault(Function(d) d.Name = CStr(tp("FeatureDataset")))
            If tp.ContainsKey("ReferenceScale") Then
                cls.Extension = New Carto.AnnoClass() With {.ReferenceScale = Double.Parse(CStr(tp("ReferenceScale")), Globalization.CultureInfo.InvariantCulture),
                                                            .ReferenceScaleUnits = CType(CInt(tp("ReferenceScaleUnits")), esriUnits)}
            End If
            For Each r As DataRow In t.Rows
                Dim f = cls.NewFeature()
                For i = 0 To fields.FieldCount - 1
                    Dim v = r(i)
                    Select Case fields.Field(i).Type
                        Case esriFieldType.esriFieldTypeOID : f.m_oid = CInt(v)
                        Case esriFieldType.esriFieldTypeGeometry : f.Values(i) = If(TypeOf v Is DBNull, v, GeometryOf(CStr(v), sr))
                        ' A blob field comes back only as a text element here. ArcObjects returns
                        ' a blob field's stored bytes as a memory blob stream.
                        Case esriFieldType.esriFieldTypeBlob : f.Values(i) = If(TypeOf v Is DBNull, v, ElementOf(CStr(v), sr))
                        Case Else : f.Values(i) = v
                    End Select
                Next
                cls.Rows.Add(f)
            Next
            Return cls
        End Function
    End Class

End Namespace
