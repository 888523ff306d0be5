' Stand-in for ESRI.ArcGIS.Geodatabase (ArcObjects): fields, feature classes held in memory by
' their workspace, cursors, filters (where clauses evaluated by System.Data), selection sets and
' the workspace and dataset interfaces. Each workspace kind stores its classes in its own way.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase

    Public Enum esriFieldType
        esriFieldTypeSmallInteger = 0
        esriFieldTypeInteger = 1
        esriFieldTypeSingle = 2
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
        esriFieldTypeBlob = 8
        esriFieldTypeGUID = 10
        esriFieldTypeGlobalID = 11
    End Enum

    Public Enum esriFeatureType
        esriFTSimple = 1
        esriFTAnnotation = 11
    End Enum

    Public Enum esriDatasetType
        esriDTAny = 1
        esriDTContainer = 2
        esriDTFeatureDataset = 4
        esriDTFeatureClass = 5
        esriDTTable = 10
        esriDTRasterDataset = 12
    End Enum

    Public Enum esriSpatialRelEnum
        esriSpatialRelIntersects = 1
        esriSpatialRelEnvelopeIntersects = 2
        esriSpatialRelIndexIntersects = 3
        esriSpatialRelTouches = 4
        esriSpatialRelOverlaps = 5
        esriSpatialRelCrosses = 6
        esriSpatialRelWithin = 7
        esriSpatialRelContains = 8
    End Enum

    Public Enum esriSelectionType
        esriSelectionTypeIDSet = 1
    End Enum

    Public Enum esriSelectionOption
        esriSelectionOptionNormal = 1
        esriSelectionOptionOnlyOne = 2
        esriSelectionOptionEmpty = 3
    End Enum

    Public Enum esriWorkspaceType
        esriLocalDatabaseWorkspace = 1
        esriRemoteDatabaseWorkspace = 2
    End Enum

    ' ------------------------------------------------------------------ fields

    Public Interface IField
        ReadOnly Property Name As String
        ReadOnly Property Type As esriFieldType
        ReadOnly Property Length As Integer
        ReadOnly Property Editable As Boolean
        ReadOnly Property GeometryDef As IGeometryDef
    End Interface

    Public Interface IFieldEdit
        Inherits IField
        Shadows Property Name As String
        Shadows Property AliasName As String
        Shadows Property Type As esriFieldType
        Shadows Property GeometryDef As IGeometryDef
    End Interface

    Public Class Field
        Implements IFieldEdit, IClone

        Private m_name As String = "", m_alias As String
        Private m_type As esriFieldType = esriFieldType.esriFieldTypeString
        Private m_length As Integer, m_scale As Integer
        Private m_editable As Boolean = True
        Private m_geometryDef As IGeometryDef

        Public Property Name As String Implements IField.Name, IFieldEdit.Name
            Get
                Return m_name
            End Get
            Set(ByVal value As String)
                m_name = value
            End Set
        End Property

        Public Property AliasName As String Implements IFieldEdit.AliasName
            Get
                Return If(m_alias, m_name)
            End Get
            Set(ByVal value As String)
                m_alias = value
            End Set
        End Property

        Public Property Type As esriFieldType Implements IField.Type, IFieldEdit.Type
            Get
                Return m_type
            End Get
            Set(ByVal value As esriFieldType)
                m_type = value
            End Set
        End Property

        Public ReadOnly Property Length As Integer Implements IField.Length
            Get
                If m_length = 0 AndAlso m_type = esriFieldType.esriFieldTypeString Then Return 50
                Return m_length
            End Get
        End Property

        ''' <summary>The OID and shape-measure fields are kept by the class itself.</summary>
        Public ReadOnly Property Editable As Boolean Implements IField.Editable
            Get
                Return m_editable AndAlso m_type <> esriFieldType.esriFieldTypeOID
            End Get
        End Property

        Public Property GeometryDef As IGeometryDef Implements IField.GeometryDef, IFieldEdit.GeometryDef
            Get
                Return m_geometryDef
            End Get
            Set(ByVal value As IGeometryDef)
                m_geometryDef = value
            End Set
        End Property

        Public WriteOnly Property Name_2 As String
            Set(ByVal value As String)
                m_name = value
            End Set
        End Property

        Public WriteOnly Property Type_2 As esriFieldType
            Set(ByVal value As esriFieldType)
                m_type = value
            End Set
        End Property

        Public WriteOnly Property Length_2 As Integer
            Set(ByVal value As Integer)
                m_length = value
            End Set
        End Property

        Public WriteOnly Property Scale_2 As Integer
            Set(ByVal value As Integer)
                m_scale = value
            End Set
        End Property

        Public WriteOnly Property GeometryDef_2 As IGeometryDef
            Set(ByVal value As IGeometryDef)
                m_geometryDef = value
            End Set
        End Property

        Public Function Clone() As IClone Implements IClone.Clone
            Dim f = CType(MemberwiseClone(), Field)
            If m_geometryDef IsNot Nothing Then f.m_geometryDef = CType(CType(m_geometryDef, IClone).Clone(), IGeometryDef)
            Return f
        End Function
    End Class

    Public Class FieldClass
        Inherits Field
    End Class

    Public Interface IFields
        ReadOnly Property FieldCount As Integer
        ReadOnly Property Field(ByVal Index As Integer) As IField
        Function FindField(ByVal Name As String) As Integer
    End Interface

    Public Interface IFieldsEdit
        Inherits IFields
        Sub AddField(ByVal Field As IField)
    End Interface

    Public Class Fields
        Implements IFieldsEdit, IClone

        Friend ReadOnly List As New List(Of IField)

        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return List.Count
            End Get
        End Property

        Public ReadOnly Property Field(ByVal Index As Integer) As IField Implements IFields.Field
            Get
                Return List(Index)
            End Get
        End Property

        Public Function FindField(ByVal Name As String) As Integer Implements IFields.FindField
            Return List.FindIndex(Function(f) String.Equals(f.Name, Name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Sub AddField(ByVal Field As IField) Implements IFieldsEdit.AddField
            List.Add(Field)
        End Sub

        ''' <summary>A deep copy: each field is cloned.</summary>
        Public Function Clone() As IClone Implements IClone.Clone
            Dim c As New Fields()
            For Each f In List
                c.List.Add(CType(CType(f, IClone).Clone(), IField))
            Next
            Return c
        End Function
    End Class

    Public Class FieldsClass
        Inherits Fields
    End Class

    Public Interface IGeometryDef
        ReadOnly Property GeometryType As esriGeometryType
        ReadOnly Property SpatialReference As ISpatialReference
        ReadOnly Property HasZ As Boolean
        ReadOnly Property HasM As Boolean
    End Interface

    Public Interface IGeometryDefEdit
        Inherits IGeometryDef
        Shadows Property GeometryType As esriGeometryType
        Shadows Property SpatialReference As ISpatialReference
        Shadows Property HasZ As Boolean
        Shadows Property HasM As Boolean
    End Interface

    Public Class GeometryDef
        Implements IGeometryDefEdit, IClone

        Private m_type As esriGeometryType, m_sr As ISpatialReference
        Private m_hasZ As Boolean, m_hasM As Boolean, m_avg As Integer
        Private ReadOnly m_grids As New List(Of Double)

        Public Property GeometryType As esriGeometryType Implements IGeometryDef.GeometryType, IGeometryDefEdit.GeometryType
            Get
                Return m_type
            End Get
            Set(ByVal value As esriGeometryType)
                m_type = value
            End Set
        End Property

        Public Property SpatialReference As ISpatialReference Implements IGeometryDef.SpatialReference, IGeometryDefEdit.SpatialReference
            Get
                Return m_sr
            End Get
            Set(ByVal value As ISpatialReference)
                m_sr = value
            End Set
        End Property

        Public Property HasZ As Boolean Implements IGeometryDef.HasZ, IGeometryDefEdit.HasZ
            Get
                Return m_hasZ
            End Get
            Set(ByVal value As Boolean)
                m_hasZ = value
            End Set
        End Property

        Public Property HasM As Boolean Implements IGeometryDef.HasM, IGeometryDefEdit.HasM
            Get
                Return m_hasM
            End Get
            Set(ByVal value As Boolean)
                m_hasM = value
            End Set
        End Property

        Public WriteOnly Property GeometryType_2 As esriGeometryType
            Set(ByVal value As esriGeometryType)
                m_type = value
            End Set
        End Property

        Public WriteOnly Property SpatialReference_2 As ISpatialReference
            Set(ByVal value As ISpatialReference)
                m_sr = value
            End Set
        End Property

        Public Function Clone() As IClone Implements IClone.Clone
            Dim g As New GeometryDef() With {.m_type = m_type, .m_sr = m_sr, .m_hasZ = m_hasZ, .m_hasM = m_hasM, .m_avg = m_avg}
            g.m_grids.AddRange(m_grids)
            Return g
        End Function
    End Class

    Public Class GeometryDefClass
        Inherits GeometryDef
    End Class

    ' ------------------------------------------------------------------ rows and features

    Public Interface IRowBuffer
        Property Value(ByVal Index As Integer) As Object
        ReadOnly Property Fields As IFields
    End Interface

    Public Interface IRow
        Inherits IRowBuffer
        ReadOnly Property OID As Integer
        Sub Store()
    End Interface

    Public Interface IObject
        Inherits IRow
        ReadOnly Property [Class] As IObjectClass
    End Interface

    Public Interface IFeatureBuffer
        Inherits IRowBuffer
        Property Shape As IGeometry
    End Interface

    Public Interface IFeature
        Inherits IObject
        Property Shape As IGeometry
        ReadOnly Property ShapeCopy As IGeometry
        ReadOnly Property Extent As IEnvelope
    End Interface

    Public Class Feature
        Implements IFeature, IFeatureBuffer, IRowBuffer

        Friend ReadOnly Owner As FeatureClass
        Friend Values As Object()
        Friend m_oid As Integer = -1

        Friend Sub New(ByVal owner As FeatureClass)
            Me.Owner = owner
            Values = Enumerable.Repeat(CObj(DBNull.Value), owner.m_fields.FieldCount).ToArray()
        End Sub

        Public Property Value(ByVal Index As Integer) As Object Implements IRowBuffer.Value
            Get
                If Owner.m_fields.Field(Index).Type = esriFieldType.esriFieldTypeOID Then Return m_oid
                Return Values(Index)
            End Get
            Set(ByVal v As Object)
                Dim f = Owner.m_fields.Field(Index)
                If f.Type = esriFieldType.esriFieldTypeOID Then Return
                Values(Index) = Owner.Coerce(f, v)
            End Set
        End Property

        Public ReadOnly Property Fields As IFields Implements IRowBuffer.Fields
            Get
                Return Owner.m_fields
            End Get
        End Property

        Public ReadOnly Property OID As Integer Implements IRow.OID
            Get
                Return m_oid
            End Get
        End Property

        Public ReadOnly Property [Class] As IObjectClass Implements IObject.Class
            Get
                Return Owner
            End Get
        End Property

        Public Sub Store() Implements IRow.Store
            Owner.StoreFeature(Me)
        End Sub

        ''' <summary>What a kind of feature derives from its values before it is stored.</summary>
        Friend Overridable Sub BeforeStore()
        End Sub

        Public Property Shape As IGeometry Implements IFeature.Shape, IFeatureBuffer.Shape
            Get
                Dim i = Owner.ShapeIndex
                If i < 0 OrElse TypeOf Values(i) Is DBNull Then Return Nothing
                Return CType(Values(i), IGeometry)
            End Get
            Set(ByVal g As IGeometry)
                Dim i = Owner.ShapeIndex
                If i >= 0 Then Values(i) = Owner.Coerce(Owner.m_fields.Field(i), g)
            End Set
        End Property

        Public ReadOnly Property ShapeCopy As IGeometry Implements IFeature.ShapeCopy
            Get
                Dim g = Shape
                If g Is Nothing Then Return Nothing
                Return CType(CType(g, IClone).Clone(), IGeometry)
            End Get
        End Property

        Public ReadOnly Property Extent As IEnvelope Implements IFeature.Extent
            Get
                Dim g = Shape
                If g Is Nothing Then Return New Envelope()
                Return g.Envelope
            End Get
        End Property

        Friend Function Copy(ByVal owner As FeatureClass) As Feature
            Dim f = owner.NewFeature()
            f.m_oid = m_oid
            f.Values = CType(Values.Clone(), Object())
            Return f
        End Function
    End Class

    ' ------------------------------------------------------------------ filters and cursors

    Public Interface IQueryFilter
        Property WhereClause As String
        Property OutputSpatialReference(ByVal fieldName As String) As ISpatialReference
    End Interface

    Public Interface ISpatialFilter
        Inherits IQueryFilter
        Property Geometry As IGeometry
        Property GeometryField As String
        Property SpatialRel As esriSpatialRelEnum
    End Interface

    Public Class QueryFilter
        Implements IQueryFilter

        Private ReadOnly m_outSr As New Dictionary(Of String, ISpatialReference)(StringComparer.OrdinalIgnoreCase)

        Public Property WhereClause As String = "" Implements IQueryFilter.WhereClause

        Public Property OutputSpatialReference(ByVal fieldName As String) As ISpatialReference Implements IQueryFilter.OutputSpatialReference
            Get
                Dim sr As ISpatialReference = Nothing
                m_outSr.TryGetValue(fieldName, sr)
                Return sr
            End Get
            Set(ByVal value As ISpatialReference)
                m_outSr(fieldName) = value
            End Set
        End Property
    End Class

    Public Class QueryFilterClass
        Inherits QueryFilter
    End Class

    Public Class SpatialFilter
        Inherits QueryFilter
        Implements ISpatialFilter

        Public Property Geometry As IGeometry Implements ISpatialFilter.Geometry
        Public Property GeometryField As String Implements ISpatialFilter.GeometryField
        Public Property SpatialRel As esriSpatialRelEnum = esriSpatialRelEnum.esriSpatialRelIntersects Implements ISpatialFilter.SpatialRel
    End Class

    Public Class SpatialFilterClass
        Inherits SpatialFilter
    End Class

    Public Interface ICursor
    End Interface

    Public Interface IFeatureCursor
        Function NextFeature() As IFeature
        Function InsertFeature(ByVal buffer As IFeatureBuffer) As Object
        Sub Flush()
    End Interface

    ''' <summary>A cursor over a snapshot of features, or an insert cursor on a class.</summary>
    Public Class FeatureCursor
        Implements IFeatureCursor, ICursor

        Private ReadOnly m_class As FeatureClass
        Private ReadOnly m_items As List(Of Feature)
        Private m_pos As Integer
        Private ReadOnly m_outSr As ISpatialReference

        Friend Sub New(ByVal cls As FeatureClass, ByVal items As List(Of Feature), ByVal outSr As ISpatialReference)
            m_class = cls
            m_items = items
            m_outSr = outSr
        End Sub

        ''' <summary>
        ''' Recycling is not honoured. Without an output spatial reference, each call hands back the
        ''' class's stored row object itself, so values set on it change that row at once, even
        ''' before Store. In ArcObjects, Recycling set to False gives a separate object for each
        ''' row.
        ''' </summary>
        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            If m_items Is Nothing OrElse m_pos >= m_items.Count Then Return Nothing
            m_pos += 1
            Dim f = m_items(m_pos - 1)
            If m_outSr IsNot Nothing AndAlso f.Shape IsNot Nothing Then
                Dim c = f.Copy(m_class)
                Dim g = c.ShapeCopy
                g.Project(m_outSr)
                c.Values(m_class.ShapeIndex) = g
                Return c
            End If
            Return f
        End Function

        Public Function InsertFeature(ByVal buffer As IFeatureBuffer) As Object Implements IFeatureCursor.InsertFeature
            Return m_class.InsertFrom(CType(buffer, IRowBuffer))
        End Function

        ''' <summary>InsertFeature stores each row at once, so no rows wait here.</summary>
        Public Sub Flush() Implements IFeatureCursor.Flush
        End Sub
    End Class

    ' ------------------------------------------------------------------ selection

    Public Interface IEnumIDs
        Function [Next]() As Integer
    End Interface

    Public Interface ISelectionSet
        ReadOnly Property Count As Integer
        ReadOnly Property IDs As IEnumIDs
        Sub Add(ByVal OID As Integer)
        Sub Search(ByVal QueryFilter As IQueryFilter, ByVal Recycling As Boolean, ByRef Cursor As ICursor)
        Sub Refresh()
    End Interface

    Public Class SelectionSet
        Implements ISelectionSet, IEnumIDs

        Friend ReadOnly Owner As FeatureClass
        Friend ReadOnly OIDs As New List(Of Integer)
        Private m_pos As Integer

        Friend Sub New(ByVal owner As FeatureClass)
            Me.Owner = owner
        End Sub

        Public ReadOnly Property Count As Integer Implements ISelectionSet.Count
            Get
                Return OIDs.Count
            End Get
        End Property

        Public ReadOnly Property IDs As IEnumIDs Implements ISelectionSet.IDs
            Get
                ' IDs hands back the set itself with its position reset, so two enumerations taken
                ' from one set share a position, and taking IDs again restarts one already in
                ' progress. In ArcObjects each call gives its own enumerator.
                m_pos = 0
                Return Me
            End Get
        End Property

        Public Function NextID() As Integer Implements IEnumIDs.Next
            If m_pos >= OIDs.Count Then Return -1
            m_pos += 1
            Return OIDs(m_pos - 1)
        End Function

        Public Sub Add(ByVal OID As Integer) Implements ISelectionSet.Add
            If Not OIDs.Contains(OID) Then OIDs.Add(OID)
        End Sub

        Public Sub Search(ByVal QueryFilter As IQueryFilter, ByVal Recycling As Boolean, ByRef Cursor As ICursor) Implements ISelectionSet.Search
            Cursor = Owner.SearchWithin(QueryFilter, OIDs)
        End Sub

        ''' <summary>Drops the IDs whose rows are gone from the class.</summary>
        Public Sub Refresh() Implements ISelectionSet.Refresh
            Dim ids = New HashSet(Of Integer)(Owner.Matching(Nothing, OIDs).Select(Function(r) r.m_oid))
            OIDs.RemoveAll(Function(id) Not ids.Contains(id))
        End Sub
    End Class

    ' ------------------------------------------------------------------ classes and datasets

    Public Interface IClass
        ReadOnly Property Fields As IFields
        Function FindField(ByVal Name As String) As Integer
    End Interface

    Public Interface IObjectClass
        Inherits IClass
        ReadOnly Property AliasName As String
        ReadOnly Property Extension As Object
    End Interface

    Public Interface ITable
        Inherits IClass
    End Interface

    Public Interface IFeatureClass
        Inherits IObjectClass
        ReadOnly Property ShapeType As esriGeometryType
        ReadOnly Property ShapeFieldName As String
        ReadOnly Property FeatureType As esriFeatureType
        ReadOnly Property FeatureDataset As IFeatureDataset
        ReadOnly Property FeatureClassID As Integer
        Function FeatureCount(ByVal QueryFilter As IQueryFilter) As Integer
        Function Search(ByVal filter As IQueryFilter, ByVal Recycling As Boolean) As IFeatureCursor
        Function Insert(ByVal useBuffering As Boolean) As IFeatureCursor
        Function CreateFeature() As IFeature
        Function CreateFeatureBuffer() As IFeatureBuffer
        Function [Select](ByVal QueryFilter As IQueryFilter, ByVal selType As esriSelectionType, ByVal selOption As esriSelectionOption, ByVal selectionContainer As IWorkspace) As ISelectionSet
    End Interface

    Public Interface IDataset
        ReadOnly Property Name As String
        Property BrowseName As String
        ReadOnly Property Workspace As IWorkspace
        ReadOnly Property FullName As IName
        ReadOnly Property Subsets As IEnumDataset
        Function CanDelete() As Boolean
        Sub Delete()
    End Interface

    Public Interface IGeoDataset
        ReadOnly Property Extent As IEnvelope
        ReadOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IDatasetName
        Property Name As String
    End Interface

    Public Interface IWorkspaceName
    End Interface

    Public Interface IEnumDataset
        Function [Next]() As IDataset
        Sub Reset()
    End Interface

    Public Interface IEnumDatasetName
        Function [Next]() As IDatasetName
    End Interface

    Public Class EnumDataset
        Implements IEnumDataset

        Private ReadOnly m_items As List(Of IDataset)
        Private m_pos As Integer

        Public Sub New(ByVal items As IEnumerable(Of IDataset))
            m_items = items.ToList()
        End Sub

        Public Function NextDataset() As IDataset Implements IEnumDataset.Next
            If m_pos >= m_items.Count Then Return Nothing
            m_pos += 1
            Return m_items(m_pos - 1)
        End Function

        Public Sub Reset() Implements IEnumDataset.Reset
            m_pos = 0
        End Sub
    End Class

    ''' <summary>A dataset's name: opening it gives back the dataset.</summary>
    Public Class DatasetName
        Implements IName, IDatasetName

        Private ReadOnly m_target As Object
        Private ReadOnly m_type As esriDatasetType
        Private ReadOnly m_ws As IWorkspaceName

        Public Sub New(ByVal target As Object, ByVal name As String, ByVal type As esriDatasetType, ByVal ws As IWorkspaceName)
            m_target = target
            NameString = name
            m_type = type
            m_ws = ws
        End Sub

        Public Function Open() As Object Implements IName.Open
            Return m_target
        End Function

        Public Property NameString As String Implements IName.NameString

        Public Property Name As String Implements IDatasetName.Name
            Get
                Return NameString
            End Get
            Set(ByVal value As String)
                NameString = value
            End Set
        End Property
    End Class

    ''' <summary>A table or feature class held in memory; its workspace loads and saves it.</summary>
    Public Class FeatureClass
        Implements IFeatureClass, ITable, IDataset, IGeoDataset

        Friend m_fields As Fields
        Friend ReadOnly Rows As New List(Of Feature)
        Friend m_name As String
        Friend m_workspace As WorkspaceBase
        Friend m_dataset As IFeatureDataset
        Friend m_featureType As esriFeatureType = esriFeatureType.esriFTSimple
        Friend m_shapeFieldName As String = ""
        Friend m_nextOID As Integer = 1
        Friend m_id As Integer
        Private Shared s_nextId As Integer = 1
        ''' <summary>What a workspace keeps beside the class (annotation properties and the like).</summary>
        Public Property Extension As Object Implements IObjectClass.Extension

        Public Sub New(ByVal name As String, ByVal fields As IFields, ByVal workspace As WorkspaceBase)
            m_name = name
            m_fields = New Fields()
            For i = 0 To fields.FieldCount - 1
                m_fields.List.Add(fields.Field(i))
            Next
            m_workspace = workspace
            s_nextId += 1
            m_id = s_nextId
            If ShapeIndex >= 0 Then m_shapeFieldName = m_fields.Field(ShapeIndex).Name
        End Sub

        Friend ReadOnly Property ShapeIndex As Integer
            Get
                Return m_fields.List.FindIndex(Function(f) f.Type = esriFieldType.esriFieldTypeGeometry)
            End Get
        End Property

        ''' <summary>A new row: an annotation class's rows are annotation features.</summary>
        Friend Function NewFeature() As Feature
            If m_featureType = esriFeatureType.esriFTAnnotation Then Return New ESRI.ArcGIS.Carto.AnnotationFeature(Me)
            Return New Feature(Me)
        End Function

        Friend Function Coerce(ByVal f As IField, ByVal v As Object) As Object
            If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
            Try
                Select Case f.Type
                    Case esriFieldType.esriFieldTypeSmallInteger : Return CShort(v)
                    Case esriFieldType.esriFieldTypeInteger : Return CInt(v)
                    Case esriFieldType.esriFieldTypeSingle : Return CSng(v)
                    Case esriFieldType.esriFieldTypeDouble : Return CDbl(v)
                    Case esriFieldType.esriFieldTypeString
                        Dim s = CStr(v)
                        Return s
                    Case esriFieldType.esriFieldTypeDate : Return CDate(v)
                    Case esriFieldType.esriFieldTypeGeometry
                        If TypeOf v Is IGeometry Then
                            Dim g = CType(CType(v, IClone).Clone(), IGeometry)
                            Dim sr = If(f.GeometryDef IsNot Nothing, f.GeometryDef.SpatialReference, Nothing)
                            If sr IsNot Nothing AndAlso g.SpatialReference IsNot Nothing Then g.Project(sr)
                            If sr IsNot Nothing Then g.SpatialReference = sr
                            Return g
                        End If
                        Return v
                    Case Else : Return v
                End Select
            Catch ex As InvalidCastException
                Throw New System.Runtime.InteropServices.COMException("The value type is incompatible with the field type: " & f.Name, ex)
            End Try
        End Function

        ' ---- class
        Public ReadOnly Property Fields As IFields Implements IClass.Fields
            Get
                Return m_fields
            End Get
        End Property

        Public Function FindField(ByVal Name As String) As Integer Implements IClass.FindField
            Return m_fields.FindField(Name)
        End Function

        Public ReadOnly Property AliasName As String Implements IObjectClass.AliasName
            Get
                Return m_name
            End Get
        End Property

        ''' <summary>
        ''' The ID comes from one counter shared by every class created in the process, so the first
        ''' class gets 2 and a class reloaded later gets a new number. ArcObjects reads the ID that
        ''' the data source keeps for the class.
        ''' </summary>
        Public ReadOnly Property ObjectClassID As Integer Implements IFeatureClass.FeatureClassID
            Get
                Return m_id
            End Get
        End Property

        ' ---- feature class
        Public ReadOnly Property ShapeType As esriGeometryType Implements IFeatureClass.ShapeType
            Get
                Dim i = ShapeIndex
                If i < 0 OrElse m_fields.Field(i).GeometryDef Is Nothing Then Return esriGeometryType.esriGeometryNull
                Return m_fields.Field(i).GeometryDef.GeometryType
            End Get
        End Property

        Public ReadOnly Property ShapeFieldName As String Implements IFeatureClass.ShapeFieldName
            Get
                Return m_shapeFieldName
            End Get
        End Property

        Public ReadOnly Property FeatureType As esriFeatureType Implements IFeatureClass.FeatureType
            Get
                Return m_featureType
            End Get
        End Property

        Public ReadOnly Property FeatureDataset As IFeatureDataset Implements IFeatureClass.FeatureDataset
            Get
                Return m_dataset
            End Get
        End Property

        ''' <summary>The features that pass the filter's where clause and spatial relation.</summary>
        Friend Function Matching(ByVal filter As IQueryFilter, Optional ByVal within As List(Of Integer) = Nothing) As List(Of Feature)
            Dim items As IEnumerable(Of Feature) = Rows
            If within IsNot Nothing Then
                Dim ids = New HashSet(Of Integer)(within)
                items = Rows.Where(Function(r) ids.Contains(r.m_oid))
            End If
            Dim list = items.ToList()
            If filter Is Nothing Then Return list
            If Not String.IsNullOrWhiteSpace(filter.WhereClause) Then list = WhereFilter.Apply(Me, list, filter.WhereClause)
            If TypeOf filter Is ISpatialFilter Then
                Dim sf = CType(filter, ISpatialFilter)
                ' The filter's GeometryField is not read: every row is tested through the class's
                ' first geometry field. ArcObjects tests the field the filter names.
                If sf.Geometry IsNot Nothing Then
                    Dim g = sf.Geometry
                    Dim sr = SpatialReference
                    If sr IsNot Nothing AndAlso g.SpatialReference IsNot Nothing Then
                        g = CType(CType(g, IClone).Clone(), IGeometry)
                        g.Project(sr)
                    End If
                    Dim ng = NtsBridge.ToNts(g)
                    Dim prepared = NetTopologySuite.Geometries.Prepared.PreparedGeometryFactory.Prepare(ng)
                    list = list.Where(Function(r) r.Shape IsNot Nothing AndAlso Relates(prepared, ng, NtsBridge.ToNts(r.Shape), sf.SpatialRel)).ToList()
                End If
            End If
            Return list
        End Function

        Private Shared Function Relates(ByVal prepared As NetTopologySuite.Geometries.Prepared.IPreparedGeometry, ByVal filterGeom As NetTopologySuite.Geometries.Geometry, ByVal shape As NetTopologySuite.Geometries.Geometry, ByVal rel As esriSpatialRelEnum) As Boolean
            Select Case rel
                Case esriSpatialRelEnum.esriSpatialRelContains : Return prepared.Contains(shape)
                Case esriSpatialRelEnum.esriSpatialRelWithin : Return prepared.Within(shape)
                Case esriSpatialRelEnum.esriSpatialRelTouches : Return prepared.Touches(shape)
                Case esriSpatialRelEnum.esriSpatialRelOverlaps : Return prepared.Overlaps(shape)
                Case esriSpatialRelEnum.esriSpatialRelCrosses : Return prepared.Crosses(shape)
                Case esriSpatialRelEnum.esriSpatialRelEnvelopeIntersects, esriSpatialRelEnum.esriSpatialRelIndexIntersects
                    Return filterGeom.EnvelopeInternal.Intersects(shape.EnvelopeInternal)
                Case Else : Return prepared.Intersects(shape)
            End Select
        End Function

        Friend Function SearchWithin(ByVal filter As IQueryFilter, ByVal within As List(Of Integer)) As FeatureCursor
            Dim outSr As ISpatialReference = Nothing
            If filter IsNot Nothing Then outSr = filter.OutputSpatialReference(m_shapeFieldName)
            Return New FeatureCursor(Me, Matching(filter, within), outSr)
        End Function

        Public Function FeatureCount(ByVal QueryFilter As IQueryFilter) As Integer Implements IFeatureClass.FeatureCount
            Return Matching(QueryFilter).Count
        End Function

        Public Function Search(ByVal filter As IQueryFilter, ByVal Recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            Return SearchWithin(filter, Nothing)
        End Function

        ''' <summary>
        ''' useBuffering is ignored, and each InsertFeature on the returned cursor stores and saves
        ''' its row at once. In ArcObjects a buffered insert cursor may hold rows until Flush.
        ''' </summary>
        Public Function Insert(ByVal useBuffering As Boolean) As IFeatureCursor Implements IFeatureClass.Insert
            Return New FeatureCursor(Me, Nothing, Nothing)
        End Function

        Public Function CreateFeature() As IFeature Implements IFeatureClass.CreateFeature
            Return NewFeature()
        End Function

        Public Function CreateFeatureBuffer() As IFeatureBuffer Implements IFeatureClass.CreateFeatureBuffer
            Return NewFeature()
        End Function

        ''' <summary>
        ''' selType and selectionContainer are not used, and the set always keeps its OIDs in memory
        ''' on this class. In ArcObjects, selectionContainer names a workspace that can hold the
        ''' selection.
        ''' </summary>
        Public Function [Select](ByVal QueryFilter As IQueryFilter, ByVal selType As esriSelectionType, ByVal selOption As esriSelectionOption, ByVal selectionContainer As IWorkspace) As ISelectionSet Implements IFeatureClass.Select
            Dim s As New SelectionSet(Me)
            If selOption = esriSelectionOption.esriSelectionOptionEmpty Then Return s
            For Each f In Matching(QueryFilter)
                s.Add(f.m_oid)
                If selOption = esriSelectionOption.esriSelectionOptionOnlyOne Then Exit For
            Next
            Return s
        End Function

        ''' <summary>Adds a row built from a buffer (any class's buffer: values are matched by index).</summary>
        Friend Function InsertFrom(ByVal buffer As IRowBuffer) As Integer
            Dim f = NewFeature()
            Dim src = TryCast(buffer, Feature)
            For i = 0 To Math.Min(m_fields.FieldCount, buffer.Fields.FieldCount) - 1
                If m_fields.Field(i).Type <> esriFieldType.esriFieldTypeOID Then
                    f.Values(i) = Coerce(m_fields.Field(i), If(src IsNot Nothing, src.Values(i), buffer.Value(i)))
                End If
            Next
            StoreFeature(f)
            Return f.m_oid
        End Function

        Friend Sub StoreFeature(ByVal f As Feature)
            If f.Owner IsNot Me Then
                InsertFrom(f)
                Return
            End If
            f.BeforeStore()
            If f.m_oid < 0 Then
                f.m_oid = m_nextOID
                m_nextOID += 1
                Rows.Add(f)
            End If
            Save()
        End Sub

        ''' <summary>Hands the class to its workspace to be written.</summary>
        Friend Sub Save()
            If m_workspace IsNot Nothing Then m_workspace.SaveClass(Me)
        End Sub

        ' ---- dataset
        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return m_name
            End Get
        End Property

        ''' <summary>
        ''' Assigning BrowseName does nothing here, and it always reads back as the class name. In
        ''' ArcObjects the browse name of a dataset can be changed.
        ''' </summary>
        Public Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return m_name
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        Public ReadOnly Property Type As esriDatasetType
            Get
                Return If(ShapeIndex >= 0, esriDatasetType.esriDTFeatureClass, esriDatasetType.esriDTTable)
            End Get
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return m_workspace
            End Get
        End Property

        Public ReadOnly Property FullName As IName Implements IDataset.FullName
            Get
                Return New DatasetName(Me, m_name, Type, m_workspace)
            End Get
        End Property

        Public ReadOnly Property Subsets As IEnumDataset Implements IDataset.Subsets
            Get
                Return New EnumDataset(New IDataset() {})
            End Get
        End Property

        Public Function CanDelete() As Boolean Implements IDataset.CanDelete
            Return m_workspace IsNot Nothing
        End Function

        Public Sub Delete() Implements IDataset.Delete
            m_workspace.DeleteClass(Me)
        End Sub

        ' ---- geo dataset
        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Dim e As New Envelope()
                For Each r In Rows
                    If r.Shape IsNot Nothing AndAlso Not r.Shape.IsEmpty Then e.UnionEnvelope(r.Shape.Envelope)
                Next
                e.SpatialReference = SpatialReference
                Return e
            End Get
        End Property

        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Dim i = ShapeIndex
                If i < 0 OrElse m_fields.Field(i).GeometryDef Is Nothing Then Return Nothing
                Return m_fields.Field(i).GeometryDef.SpatialReference
            End Get
        End Property
    End Class

    ''' <summary>Where clauses, evaluated by System.Data over the attribute values.</summary>
    Public Module WhereFilter
        Public Function Apply(ByVal cls As FeatureClass, ByVal items As List(Of Feature), ByVal where As String) As List(Of Feature)
            Dim dt As New System.Data.DataTable()
            Dim cols As New List(Of Integer)
            For i = 0 To cls.m_fields.FieldCount - 1
                Dim f = cls.m_fields.Field(i)
                If f.Type = esriFieldType.esriFieldTypeGeometry OrElse f.Type = esriFieldType.esriFieldTypeBlob Then Continue For
                dt.Columns.Add(f.Name, ColumnType(f.Type))
                cols.Add(i)
            Next
            dt.Columns.Add("__row", GetType(Integer))
            For k = 0 To items.Count - 1
                Dim row = dt.NewRow()
                For c = 0 To cols.Count - 1
                    row(c) = items(k).Value(cols(c))
                Next
                row("__row") = k
                dt.Rows.Add(row)
            Next
            ' The ArcObjects quoting of names ("NAME", [NAME]) and '%' wildcards become System.Data's.
            Dim expr = System.Text.RegularExpressions.Regex.Replace(where, """([^""]+)""", "[$1]")
            ' The clause is run by DataTable.Select, so apart from the double-quoted names it must
            ' already be valid DataColumn expression syntax. A function a database would accept,
            ' such as UPPER, raises an error here instead of filtering rows.
            Return dt.Select(expr).Select(Function(r) items(CInt(r("__row")))).ToList()
        End Function

        Private Function ColumnType(ByVal t As esriFieldType) As Type
            Select Case t
                Case esriFieldType.esriFieldTypeSmallInteger : Return GetType(Short)
                Case esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeOID : Return GetType(Integer)
                Case esriFieldType.esriFieldTypeSingle : Return GetType(Single)
                Case esriFieldType.esriFieldTypeDouble : Return GetType(Double)
                Case esriFieldType.esriFieldTypeDate : Return GetType(Date)
                Case Else : Return GetType(String)
            End Select
        End Function
    End Module

    ' ------------------------------------------------------------------ workspaces

    Public Interface IWorkspace
        ReadOnly Property PathName As String
        ReadOnly Property DatasetNames(ByVal DatasetType As esriDatasetType) As IEnumDatasetName
        ReadOnly Property Datasets(ByVal DatasetType As esriDatasetType) As IEnumDataset
    End Interface

    Public Interface IFeatureWorkspace
        Function OpenFeatureClass(ByVal Name As String) As IFeatureClass
        Function OpenTable(ByVal Name As String) As ITable
        Function OpenFeatureDataset(ByVal Name As String) As IFeatureDataset
        Function CreateFeatureClass(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As UID, ByVal EXTCLSID As UID, ByVal FeatureType As esriFeatureType, ByVal ShapeFieldName As String, ByVal ConfigKeyword As String) As IFeatureClass
        Function CreateFeatureDataset(ByVal Name As String, ByVal SpatialReference As ISpatialReference) As IFeatureDataset
    End Interface

    Public Interface IWorkspaceFactory
        Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace
        Function Open(ByVal ConnectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspace
        Function Create(ByVal parentDirectory As String, ByVal Name As String, ByVal ConnectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspaceName
    End Interface

    Public Interface IFeatureDataset
        Inherits IDataset
        Function CreateFeatureClass(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As UID, ByVal EXTCLSID As UID, ByVal FeatureType As esriFeatureType, ByVal ShapeFieldName As String, ByVal ConfigKeyword As String) As IFeatureClass
    End Interface

    Public Interface IFeatureWorkspaceAnno
        Function CreateAnnotationClass(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As UID, ByVal EXTCLSID As UID, ByVal shapeFieldName As String, ByVal ConfigKeyword As String, ByVal dstFeatureDataset As IFeatureDataset, ByVal srcFeatureClass As IFeatureClass, ByVal annoProperties As Object, ByVal referenceScale As Object, ByVal symbolCollection As Object, ByVal autoCommit As Boolean) As IFeatureClass
    End Interface

    Public Interface IScratchWorkspaceFactory
        Function CreateNewScratchWorkspace() As IWorkspace
    End Interface

    Public Interface IObjectClassDescription
        ReadOnly Property RequiredFields As IFields
        ReadOnly Property InstanceCLSID As UID
        ReadOnly Property ClassExtensionCLSID As UID
    End Interface

    Public Interface IFeatureClassDescription
    End Interface

    ''' <summary>What every workspace kind shares: its classes by name, and how it keeps them.</summary>
    Public MustInherit Class WorkspaceBase
        Implements IWorkspace, IFeatureWorkspace, IDataset, IWorkspaceName

        Protected ReadOnly m_path As String
        Protected ReadOnly m_factory As IWorkspaceFactory

        Protected Sub New(ByVal path As String, ByVal factory As IWorkspaceFactory)
            m_path = path
            m_factory = factory
        End Sub

        ''' <summary>The classes now in the workspace, by name.</summary>
        Protected MustOverride Function Classes() As IEnumerable(Of FeatureClass)
        Protected MustOverride Function AddClass(ByVal cls As FeatureClass) As FeatureClass
        Friend MustOverride Sub SaveClass(ByVal cls As FeatureClass)
        Friend MustOverride Sub DeleteClass(ByVal cls As FeatureClass)

        Protected Overridable Function FindClass(ByVal name As String) As FeatureClass
            Return Classes().FirstOrDefault(Function(c) String.Equals(c.m_name, name, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Property PathName As String Implements IWorkspace.PathName
            Get
                Return m_path
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        Public ReadOnly Property DatasetNames(ByVal DatasetType As esriDatasetType) As IEnumDatasetName Implements IWorkspace.DatasetNames
            Get
                ' DatasetNames always throws here, whereas ArcObjects returns an enumeration of
                ' the names of the workspace's datasets of the given type.
                Throw New NotSupportedException("DatasetNames")
            End Get
        End Property

        Public Overridable ReadOnly Property Datasets(ByVal DatasetType As esriDatasetType) As IEnumDataset Implements IWorkspace.Datasets
            Get
                Return New EnumDataset(Classes().Where(Function(c) DatasetType = esriDatasetType.esriDTAny OrElse c.Type = DatasetType).Cast(Of IDataset)())
            End Get
        End Property

        Public Function OpenFeatureClass(ByVal Name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            Dim c = FindClass(Name)
            If c Is Nothing OrElse c.ShapeIndex < 0 Then Throw New System.Runtime.InteropServices.COMException("Cannot open the feature class: " & Name)
            Return c
        End Function

        Public Function OpenTable(ByVal Name As String) As ITable Implements IFeatureWorkspace.OpenTable
            Dim c = FindClass(Name)
            If c Is Nothing Then Throw New System.Runtime.InteropServices.COMException("The table was not found: " & Name)
            Return c
        End Function

        Public Overridable Function OpenFeatureDataset(ByVal Name As String) As IFeatureDataset Implements IFeatureWorkspace.OpenFeatureDataset
            Throw New System.Runtime.InteropServices.COMException("The feature dataset was not found: " & Name)
        End Function

        ''' <summary>
        ''' CLSID, EXTCLSID, ShapeFieldName and ConfigKeyword are not used. The class's shape field
        ''' is the first geometry field in Fields, whatever name is passed, while ArcObjects takes
        ''' the field named by ShapeFieldName.
        ''' </summary>
        Public Function CreateFeatureClass(ByVal Name As String, ByVal Fields As IFields, ByVal CLSID As UID, ByVal EXTCLSID As UID, ByVal FeatureType As esriFeatureType, ByVal ShapeFieldName As String, ByVal ConfigKeyword As String) As IFeatureClass Implements IFeatureWorkspace.CreateFeatureClass
            Return CreateClassIn(Name, Fields, FeatureType, Nothing)
        End Function

        Friend Function CreateClassIn(ByVal Name As String, ByVal Fields As IFields, ByVal FeatureType As esriFeatureType, ByVal dataset As IFeatureDataset) As FeatureClass
            If FindClass(Name) IsNot Nothing Then Throw New System.Runtime.InteropServices.COMException("The table already exists: " & Name)
            Dim cls As New FeatureClass(Name, CType(CType(Fields, IClone).Clone(), IFields), Me) With {.m_featureType = FeatureType, .m_dataset = dataset}
            Return AddClass(cls)
        End Function

        Public Overridable Function CreateFeatureDataset(ByVal Name As String, ByVal SpatialReference As ISpatialReference) As IFeatureDataset Implements IFeatureWorkspace.CreateFeatureDataset
            Throw New NotSupportedException("This workspace holds no feature datasets.")
        End Function

        ' ---- the workspace as a dataset
        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return System.IO.Path.GetFileName(m_path)
            End Get
        End Property

        Public Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return Name
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property FullName As IName Implements IDataset.FullName
            Get
                Return New DatasetName(Me, Name, esriDatasetType.esriDTContainer, Me)
            End Get
        End Property

        Public Overridable ReadOnly Property Subsets As IEnumDataset Implements IDataset.Subsets
            Get
                Return Datasets(esriDatasetType.esriDTAny)
            End Get
        End Property

        Public Function CanDelete() As Boolean Implements IDataset.CanDelete
            Return False
        End Function

        Public Sub Delete() Implements IDataset.Delete
            Throw New NotSupportedException("Delete")
        End Sub
    End Class

End Namespace
