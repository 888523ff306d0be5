' Stand-in for ESRI.ArcGIS.Geometry (ArcObjects): geometries in the ESRI structure, whose
' topological and relational operators go through NetTopologySuite, and spatial references
' read from .prj WKT and projected through ProjNET.
Imports NTS = NetTopologySuite.Geometries
Imports ProjNet.CoordinateSystems
Imports ESRI.ArcGIS.esriSystem
Imports ProjNet.CoordinateSystems.Transformations

Namespace ESRI.ArcGIS.Geometry

    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryMultipoint = 2
        esriGeometryPolyline = 3
        esriGeometryPolygon = 4
        esriGeometryEnvelope = 5
        esriGeometryPath = 6
        esriGeometryAny = 7
        esriGeometryRing = 11
        esriGeometryLine = 13
        esriGeometryCircularArc = 14
        esriGeometryBezier3Curve = 15
        esriGeometryEllipticArc = 16
        esriGeometryBag = 17
    End Enum

    Public Enum esriGeometryDimension
        esriGeometry0Dimension = 1
        esriGeometry1Dimension = 2
        esriGeometry2Dimension = 4
        esriGeometryNoDimension = 0
    End Enum

    Public Interface IGeometry
        ReadOnly Property GeometryType As esriGeometryType
        ReadOnly Property Dimension As esriGeometryDimension
        ReadOnly Property Envelope As IEnvelope
        ReadOnly Property IsEmpty As Boolean
        Property SpatialReference As ISpatialReference
        Sub Project(ByVal newReferenceSystem As ISpatialReference)
    End Interface

    Public Interface IPoint
        Inherits IGeometry
        Property X As Double
        Property Y As Double
        Property Z As Double
        Sub PutCoords(ByVal X As Double, ByVal Y As Double)
    End Interface

    Public Interface IEnvelope
        Inherits IGeometry
        Property XMin As Double
        Property YMin As Double
        Property XMax As Double
        Property YMax As Double
        Property Width As Double
        Property Height As Double
        Property LowerLeft As IPoint
        Property UpperRight As IPoint
        Property LowerRight As IPoint
        Property UpperLeft As IPoint
        Sub PutCoords(ByVal XMin As Double, ByVal YMin As Double, ByVal XMax As Double, ByVal YMax As Double)
        Sub Union(ByVal inEnvelope As IEnvelope)
    End Interface

    Public Interface IPointCollection
        ReadOnly Property PointCount As Integer
        ReadOnly Property Point(ByVal i As Integer) As IPoint
        Sub AddPoint(ByVal inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
        ReadOnly Property EnumVertices As IEnumVertex
    End Interface

    Public Interface IEnumVertex
        Sub Reset()
        Sub [Next](ByRef outVertex As IPoint, ByRef partIndex As Integer, ByRef vertexIndex As Integer)
    End Interface

    Public Interface IEnumSplitPoint
        Inherits IEnumVertex
        ReadOnly Property SplitHappened As Boolean
    End Interface

    Public Interface ISegment
        Inherits ICurve
    End Interface

    Public Interface ICurve
        Inherits IGeometry
        Property FromPoint As IPoint
        Property ToPoint As IPoint
    End Interface

    Public Interface ICircularArc
        Inherits ISegment
        Property CenterPoint As IPoint
        Property Radius As Double
        ReadOnly Property FromAngle As Double
        ReadOnly Property ToAngle As Double
        ReadOnly Property IsCounterClockwise As Boolean
    End Interface

    Public Interface ISegmentCollection
        ReadOnly Property SegmentCount As Integer
        ReadOnly Property Segment(ByVal i As Integer) As ISegment
        Sub AddSegment(ByVal inSegment As ISegment, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
        Sub SetCircle(ByVal cp As IPoint, ByVal circleRadius As Double)
        Sub AddSegmentCollection(ByVal segments As ISegmentCollection)
    End Interface

    Public Interface IGeometryCollection
        ReadOnly Property GeometryCount As Integer
        ReadOnly Property Geometry(ByVal i As Integer) As IGeometry
        Sub AddGeometry(ByVal inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
        Sub AddGeometries(ByVal Count As Integer, ByRef newGeometries As IGeometry)
    End Interface

    Public Interface IPolycurve
        Inherits ICurve
    End Interface

    Public Interface IPolycurve2
        Inherits IPolycurve
        Function SplitAtPoints(ByVal splitPoints As IEnumVertex, ByVal projectOnto As Boolean, ByVal createParts As Boolean, ByVal cutoffDistance As Double) As IEnumSplitPoint
    End Interface

    Public Interface IPath
        Inherits ICurve
    End Interface

    Public Interface IRing
        Inherits IPath
        Sub Close()
    End Interface

    Public Interface IPolyline
        Inherits IPolycurve
    End Interface

    Public Interface IPolygon
        Inherits IPolycurve
        Sub Close()
        ReadOnly Property ExteriorRingCount As Integer
    End Interface

    Public Interface IPolygon4
        Inherits IPolygon
        ReadOnly Property ExteriorRingBag As IGeometryBag
        ReadOnly Property InteriorRingCount(ByVal exteriorRing As IRing) As Integer
        ReadOnly Property InteriorRingBag(ByVal exteriorRing As IRing) As IGeometryBag
    End Interface

    Public Interface IArea
        ReadOnly Property Area As Double
        ReadOnly Property Centroid As IPoint
    End Interface

    Public Interface ITopologicalOperator
        Function Buffer(ByVal distance As Double) As IGeometry
        Function Intersect(ByVal other As IGeometry, ByVal resultDimension As esriGeometryDimension) As IGeometry
        Function Union(ByVal other As IGeometry) As IGeometry
        Sub Simplify()
    End Interface

    Public Interface ITopologicalOperator2
        Inherits ITopologicalOperator
        Shadows Property IsKnownSimple As Boolean
    End Interface

    Public Interface ITopologicalOperator3
        Inherits ITopologicalOperator2
    End Interface

    Public Interface IRelationalOperator
        Function Contains(ByVal other As IGeometry) As Boolean
        Function Touches(ByVal other As IGeometry) As Boolean
    End Interface

    Public Interface IGeometryBag
        Inherits IGeometry
    End Interface

    ''' <summary>Conversion of the ESRI structure to NetTopologySuite and back.</summary>
    Public Module NtsBridge
        ''' <summary>An optional index argument as given: Nothing and Type.Missing both mean none.</summary>
        Friend Function Given(ByVal index As Object) As Boolean
            Return index IsNot Nothing AndAlso Not TypeOf index Is Reflection.Missing
        End Function

        Public ReadOnly Factory As New NTS.GeometryFactory()

        Public Function ToNts(ByVal g As IGeometry) As NTS.Geometry
            If g Is Nothing Then Return Factory.CreateGeometryCollection()
            Return CType(g, GeometryBase).ToNtsGeometry()
        End Function

        Public Function FromNts(ByVal g As NTS.Geometry, ByVal dimension As esriGeometryDimension, ByVal sr As ISpatialReference) As IGeometry
            Dim result As GeometryBase
            Select Case dimension
                Case esriGeometryDimension.esriGeometry0Dimension
                    Dim pts As New List(Of NTS.Point)
                    CollectOf(g, pts)
                    If TypeOf g Is NTS.Point AndAlso Not g.IsEmpty Then
                        result = New Point(g.Coordinate.X, g.Coordinate.Y)
                    Else
                        Dim mp As New Multipoint()
                        For Each p In pts
                            mp.AddPoint(New Point(p.X, p.Y))
                        Next
                        result = mp
                    End If
                Case esriGeometryDimension.esriGeometry1Dimension
                    Dim lines As New List(Of NTS.LineString)
                    CollectOf(g, lines)
                    Dim pl As New Polyline()
                    For Each l In lines
                        Dim pa As New Path()
                        For Each c In l.Coordinates
                            pa.AddPoint(New Point(c.X, c.Y))
                        Next
                        pl.AddGeometry(pa)
                    Next
                    result = pl
                Case Else
                    Dim polys As New List(Of NTS.Polygon)
                    CollectOf(g, polys)
                    Dim pg As New Polygon()
                    For Each p In polys
                        pg.AddGeometry(RingOf(p.Shell, True))
                        For Each h In p.Holes
                            pg.AddGeometry(RingOf(h, False))
                        Next
                    Next
                    result = pg
            End Select
            result.SpatialReference = sr
            Return result
        End Function

        Private Function RingOf(ByVal ls As NTS.LineString, ByVal exterior As Boolean) As Ring
            Dim cs = ls.Coordinates
            ' ESRI keeps exterior rings clockwise and holes counter-clockwise.
            If NetTopologySuite.Algorithm.Orientation.IsCCW(cs) = exterior Then cs = cs.Reverse().ToArray()
            Dim r As New Ring()
            For Each c In cs
                r.AddPoint(New Point(c.X, c.Y))
            Next
            Return r
        End Function

        Private Sub CollectOf(Of T As NTS.Geometry)(ByVal g As NTS.Geometry, ByVal into As List(Of T))
            If g Is Nothing OrElse g.IsEmpty Then Return
            If TypeOf g Is T Then
                into.Add(CType(g, T))
            ElseIf TypeOf g Is NTS.GeometryCollection Then
                For i = 0 To g.NumGeometries - 1
                    CollectOf(g.GetGeometryN(i), into)
                Next
            End If
        End Sub
    End Module

    ''' <summary>What every stand-in geometry shares: spatial reference, projection and the NTS operators.</summary>
    Public MustInherit Class GeometryBase
        Implements IGeometry, IClone, ITopologicalOperator3, IRelationalOperator

        Protected m_sr As ISpatialReference

        Public MustOverride ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
        Public MustOverride ReadOnly Property Dimension As esriGeometryDimension Implements IGeometry.Dimension
        Public MustOverride ReadOnly Property IsEmpty As Boolean Implements IGeometry.IsEmpty
        Public MustOverride Sub SetEmpty()
        Friend MustOverride Function ToNtsGeometry() As NTS.Geometry
        ''' <summary>Every vertex of the geometry, for projection and envelopes.</summary>
        Friend MustOverride Function Vertices() As IEnumerable(Of Point)
        Protected MustOverride Function CloneCore() As GeometryBase

        Public Overridable Property SpatialReference As ISpatialReference Implements IGeometry.SpatialReference
            Get
                Return m_sr
            End Get
            Set(ByVal value As ISpatialReference)
                m_sr = value
            End Set
        End Property

        Public Overridable ReadOnly Property Envelope As IEnvelope Implements IGeometry.Envelope
            Get
                Dim env As New Envelope()
                For Each p In Vertices()
                    env.Include(p.X, p.Y)
                Next
                env.SpatialReference = m_sr
                Return env
            End Get
        End Property

        Public Overridable Sub Project(ByVal newReferenceSystem As ISpatialReference) Implements IGeometry.Project
            If newReferenceSystem Is Nothing Then Return
            If m_sr IsNot Nothing AndAlso Not SpatialReferenceBase.SameSystem(m_sr, newReferenceSystem) Then
                Dim tr = SpatialReferenceBase.Transform(m_sr, newReferenceSystem)
                If tr IsNot Nothing Then
                    For Each p In Vertices()
                        Dim xy = tr.MathTransform.Transform(New Double() {p.X, p.Y})
                        p.SetXY(xy(0), xy(1))
                    Next
                    AfterProject(tr)
                End If
            End If
            m_sr = newReferenceSystem
        End Sub

        Protected Overridable Sub AfterProject(ByVal tr As ICoordinateTransformation)
        End Sub

        Public Function Clone() As IClone Implements IClone.Clone
            Dim c = CloneCore()
            c.m_sr = m_sr
            Return c
        End Function

        Protected Function Wrap(ByVal g As NTS.Geometry, ByVal dimension As esriGeometryDimension) As IGeometry
            Return FromNts(g, dimension, m_sr)
        End Function

        ''' <summary>
        ''' Always reports True, and a value set here is dropped, unlike ArcObjects, where the flag
        ''' keeps the value last set and is not true for every geometry.
        ''' </summary>
        Public Property IsKnownSimple As Boolean Implements ITopologicalOperator2.IsKnownSimple
            Get
                Return True
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        Public Function Buffer(ByVal distance As Double) As IGeometry Implements ITopologicalOperator.Buffer
            Return Wrap(ToNtsGeometry().Buffer(distance), esriGeometryDimension.esriGeometry2Dimension)
        End Function

        Public Function Intersect(ByVal other As IGeometry, ByVal resultDimension As esriGeometryDimension) As IGeometry Implements ITopologicalOperator.Intersect
            Return Wrap(ToNtsGeometry().Intersection(ToNts(other)), resultDimension)
        End Function

        Public Function Union(ByVal other As IGeometry) As IGeometry Implements ITopologicalOperator.Union
            Return Wrap(ToNtsGeometry().Union(ToNts(other)), Dimension)
        End Function

        ''' <summary>
        ''' Left empty here, so points, multipoints, segments, paths, rings, envelopes and bags are
        ''' never changed by Simplify. ArcObjects' Simplify on a multipoint removes duplicate
        ''' points; here duplicates stay.
        ''' </summary>
        Public Overridable Sub Simplify() Implements ITopologicalOperator.Simplify
        End Sub

        ''' <summary>Takes over the content of another geometry of the same kind.</summary>
        Protected Overridable Sub ReplaceWith(ByVal other As GeometryBase)
            Throw New NotSupportedException(GeometryType.ToString())
        End Sub

        Public Function Contains(ByVal other As IGeometry) As Boolean Implements IRelationalOperator.Contains
            Return ToNtsGeometry().Contains(ToNts(other))
        End Function

        Public Function Touches(ByVal other As IGeometry) As Boolean Implements IRelationalOperator.Touches
            Return ToNtsGeometry().Touches(ToNts(other))
        End Function
    End Class

    Public Class Point
        Inherits GeometryBase
        Implements IPoint

        Private m_x As Double = Double.NaN, m_y As Double = Double.NaN

        Public Sub New()
        End Sub

        Public Sub New(ByVal x As Double, ByVal y As Double)
            m_x = x : m_y = y
        End Sub

        Friend Sub SetXY(ByVal x As Double, ByVal y As Double)
            m_x = x : m_y = y
        End Sub

        Public Property X As Double Implements IPoint.X
            Get
                Return m_x
            End Get
            Set(ByVal value As Double)
                m_x = value
            End Set
        End Property

        Public Property Y As Double Implements IPoint.Y
            Get
                Return m_y
            End Get
            Set(ByVal value As Double)
                m_y = value
            End Set
        End Property

        ''' <summary>
        ''' Z and M are plain auto-properties, so on a new point they start at 0. A new ArcObjects
        ''' point has NaN in both.
        ''' </summary>
        Public Property Z As Double Implements IPoint.Z
        Public Property M As Double

        Public Sub PutCoords(ByVal X As Double, ByVal Y As Double) Implements IPoint.PutCoords
            m_x = X : m_y = Y
        End Sub

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPoint
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry0Dimension
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Double.IsNaN(m_x) OrElse Double.IsNaN(m_y)
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            m_x = Double.NaN : m_y = Double.NaN
        End Sub

        Friend Overrides Function ToNtsGeometry() As NTS.Geometry
            If IsEmpty Then Return Factory.CreatePoint()
            Return Factory.CreatePoint(New NTS.Coordinate(m_x, m_y))
        End Function

        Friend Overrides Function Vertices() As IEnumerable(Of Point)
            If IsEmpty Then Return New Point() {}
            Return New Point() {Me}
        End Function

        Protected Overrides Function CloneCore() As GeometryBase
            Return New Point(m_x, m_y) With {.Z = Z, .M = M}
        End Function
    End Class

    Public Class PointClass
        Inherits Point
    End Class

    Public Class Envelope
        Inherits GeometryBase
        Implements IEnvelope, IArea

        Private m_xmin As Double = Double.NaN, m_ymin As Double = Double.NaN
        Private m_xmax As Double = Double.NaN, m_ymax As Double = Double.NaN

        Friend Sub Include(ByVal x As Double, ByVal y As Double)
            If IsEmpty Then
                m_xmin = x : m_xmax = x : m_ymin = y : m_ymax = y
            Else
                m_xmin = Math.Min(m_xmin, x) : m_xmax = Math.Max(m_xmax, x)
                m_ymin = Math.Min(m_ymin, y) : m_ymax = Math.Max(m_ymax, y)
            End If
        End Sub

        Public Property XMin As Double Implements IEnvelope.XMin
            Get
                Return m_xmin
            End Get
            Set(ByVal value As Double)
                m_xmin = value
            End Set
        End Property

        Public Property YMin As Double Implements IEnvelope.YMin
            Get
                Return m_ymin
            End Get
            Set(ByVal value As Double)
                m_ymin = value
            End Set
        End Property

        Public Property XMax As Double Implements IEnvelope.XMax
            Get
                Return m_xmax
            End Get
            Set(ByVal value As Double)
                m_xmax = value
            End Set
        End Property

        Public Property YMax As Double Implements IEnvelope.YMax
            Get
                Return m_ymax
            End Get
            Set(ByVal value As Double)
                m_ymax = value
            End Set
        End Property

        Public Property Width As Double Implements IEnvelope.Width
            Get
                If IsEmpty Then Return 0
                Return m_xmax - m_xmin
            End Get
            Set(ByVal value As Double)
                m_xmax = m_xmin + value
            End Set
        End Property

        Public Property Height As Double Implements IEnvelope.Height
            Get
                If IsEmpty Then Return 0
                Return m_ymax - m_ymin
            End Get
            Set(ByVal value As Double)
                m_ymax = m_ymin + value
            End Set
        End Property

        Private Function Corner(ByVal x As Double, ByVal y As Double) As IPoint
            Return New Point(x, y) With {.SpatialReference = m_sr}
        End Function

        Public Property LowerLeft As IPoint Implements IEnvelope.LowerLeft
            Get
                Return Corner(m_xmin, m_ymin)
            End Get
            Set(ByVal value As IPoint)
                m_xmin = value.X : m_ymin = value.Y
            End Set
        End Property

        Public Property UpperRight As IPoint Implements IEnvelope.UpperRight
            Get
                Return Corner(m_xmax, m_ymax)
            End Get
            Set(ByVal value As IPoint)
                m_xmax = value.X : m_ymax = value.Y
            End Set
        End Property

        Public Property LowerRight As IPoint Implements IEnvelope.LowerRight
            Get
                Return Corner(m_xmax, m_ymin)
            End Get
            Set(ByVal value As IPoint)
                m_xmax = value.X : m_ymin = value.Y
            End Set
        End Property

        Public Property UpperLeft As IPoint Implements IEnvelope.UpperLeft
            Get
                Return Corner(m_xmin, m_ymax)
            End Get
            Set(ByVal value As IPoint)
                m_xmin = value.X : m_ymax = value.Y
            End Set
        End Property

        Public Sub PutCoords(ByVal XMin As Double, ByVal YMin As Double, ByVal XMax As Double, ByVal YMax As Double) Implements IEnvelope.PutCoords
            m_xmin = Math.Min(XMin, XMax) : m_xmax = Math.Max(XMin, XMax)
            m_ymin = Math.Min(YMin, YMax) : m_ymax = Math.Max(YMin, YMax)
        End Sub

        Public Sub UnionEnvelope(ByVal inEnvelope As IEnvelope) Implements IEnvelope.Union
            If inEnvelope Is Nothing OrElse inEnvelope.IsEmpty Then Return
            Include(inEnvelope.XMin, inEnvelope.YMin)
            Include(inEnvelope.XMax, inEnvelope.YMax)
        End Sub

        Public ReadOnly Property Area As Double Implements IArea.Area
            Get
                Return Width * Height
            End Get
        End Property

        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                Return Corner((m_xmin + m_xmax) / 2, (m_ymin + m_ymax) / 2)
            End Get
        End Property

        Public Overrides ReadOnly Property Envelope As IEnvelope
            Get
                Return CType(Clone(), IEnvelope)
            End Get
        End Property

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryEnvelope
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry2Dimension
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Double.IsNaN(m_xmin) OrElse Double.IsNaN(m_ymin) OrElse Double.IsNaN(m_xmax) OrElse Double.IsNaN(m_ymax)
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            m_xmin = Double.NaN : m_ymin = Double.NaN : m_xmax = Double.NaN : m_ymax = Double.NaN
        End Sub

        Public Overrides Sub Project(ByVal newReferenceSystem As ISpatialReference)
            If newReferenceSystem IsNot Nothing AndAlso m_sr IsNot Nothing AndAlso Not IsEmpty AndAlso Not SpatialReferenceBase.SameSystem(m_sr, newReferenceSystem) Then
                Dim pg As New Polygon()
                pg.SpatialReference = m_sr
                pg.SetRectangle(Me)
                pg.Densify(Math.Max(Width, Height) / 16, 0)
                pg.Project(newReferenceSystem)
                Dim e = pg.Envelope
                PutCoords(e.XMin, e.YMin, e.XMax, e.YMax)
            End If
            m_sr = newReferenceSystem
        End Sub

        Friend Overrides Function ToNtsGeometry() As NTS.Geometry
            If IsEmpty Then Return Factory.CreatePolygon()
            Return Factory.ToGeometry(New NTS.Envelope(m_xmin, m_xmax, m_ymin, m_ymax))
        End Function

        Friend Overrides Function Vertices() As IEnumerable(Of Point)
            If IsEmpty Then Return New Point() {}
            Return New Point() {New Point(m_xmin, m_ymin), New Point(m_xmax, m_ymax)}
        End Function

        Protected Overrides Function CloneCore() As GeometryBase
            Dim e As New Envelope()
            e.m_xmin = m_xmin : e.m_ymin = m_ymin : e.m_xmax = m_xmax : e.m_ymax = m_ymax
            Return e
        End Function
    End Class

    Public Class EnvelopeClass
        Inherits Envelope
    End Class

    ''' <summary>A straight segment or, with an arc set, a circular arc; kept by a path.</summary>
    Public MustInherit Class SegmentBase
        Inherits GeometryBase
        Implements ISegment

        Protected m_from As New Point(), m_to As New Point()

        Public Property FromPoint As IPoint Implements ICurve.FromPoint
            Get
                Return New Point(m_from.X, m_from.Y) With {.SpatialReference = m_sr}
            End Get
            Set(ByVal value As IPoint)
                m_from = New Point(value.X, value.Y)
            End Set
        End Property

        Public Property ToPoint As IPoint Implements ICurve.ToPoint
            Get
                Return New Point(m_to.X, m_to.Y) With {.SpatialReference = m_sr}
            End Get
            Set(ByVal value As IPoint)
                m_to = New Point(value.X, value.Y)
            End Set
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry1Dimension
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return m_from.IsEmpty OrElse m_to.IsEmpty
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            m_from.SetEmpty() : m_to.SetEmpty()
        End Sub

        ''' <summary>The segment's vertices after its from-point, densified for arcs.</summary>
        Friend MustOverride Function Densified() As IEnumerable(Of NTS.Coordinate)

        Friend Overrides Function ToNtsGeometry() As NTS.Geometry
            Dim cs As New List(Of NTS.Coordinate) From {New NTS.Coordinate(m_from.X, m_from.Y)}
            cs.AddRange(Densified())
            Return Factory.CreateLineString(cs.ToArray())
        End Function

        Friend Overrides Function Vertices() As IEnumerable(Of Point)
            Return New Point() {m_from, m_to}
        End Function
    End Class

    Public Class Line
        Inherits SegmentBase

        Public Sub PutCoords(ByVal fromPoint As IPoint, ByVal toPoint As IPoint)
            m_from = New Point(fromPoint.X, fromPoint.Y)
            m_to = New Point(toPoint.X, toPoint.Y)
        End Sub

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryLine
            End Get
        End Property

        Friend Overrides Function Densified() As IEnumerable(Of NTS.Coordinate)
            Return New NTS.Coordinate() {New NTS.Coordinate(m_to.X, m_to.Y)}
        End Function

        Protected Overrides Function CloneCore() As GeometryBase
            Dim l As New Line()
            l.PutCoords(m_from, m_to)
            Return l
        End Function
    End Class

    Public Class LineClass
        Inherits Line
    End Class

    Public Class CircularArc
        Inherits SegmentBase
        Implements ICircularArc

        Private m_center As New Point()
        Private m_fromAngle As Double, m_centralAngle As Double, m_radius As Double

        Public Property CenterPoint As IPoint Implements ICircularArc.CenterPoint
            Get
                Return New Point(m_center.X, m_center.Y) With {.SpatialReference = m_sr}
            End Get
            Set(ByVal value As IPoint)
                PutCoordsByAngle(value, m_fromAngle, m_centralAngle, m_radius)
            End Set
        End Property

        Public Property Radius As Double Implements ICircularArc.Radius
            Get
                Return m_radius
            End Get
            Set(ByVal value As Double)
                PutCoordsByAngle(m_center, m_fromAngle, m_centralAngle, value)
            End Set
        End Property

        Public Sub PutCoordsByAngle(ByVal cp As IPoint, ByVal fromAngle As Double, ByVal centralAngle As Double, ByVal arcRadius As Double)
            m_center = New Point(cp.X, cp.Y)
            m_fromAngle = fromAngle : m_centralAngle = centralAngle : m_radius = arcRadius
            m_from = New Point(cp.X + arcRadius * Math.Cos(fromAngle), cp.Y + arcRadius * Math.Sin(fromAngle))
            m_to = New Point(cp.X + arcRadius * Math.Cos(fromAngle + centralAngle), cp.Y + arcRadius * Math.Sin(fromAngle + centralAngle))
        End Sub

        Public ReadOnly Property FromAngle As Double Implements ICircularArc.FromAngle
            Get
                Return m_fromAngle
            End Get
        End Property

        Public ReadOnly Property ToAngle As Double Implements ICircularArc.ToAngle
            Get
                Return m_fromAngle + m_centralAngle
            End Get
        End Property

        Public ReadOnly Property IsCounterClockwise As Boolean Implements ICircularArc.IsCounterClockwise
            Get
                Return m_centralAngle > 0
            End Get
        End Property

        Public Sub ConstructCircle(ByVal cp As IPoint, ByVal radius As Double, ByVal isCCW As Boolean)
            PutCoordsByAngle(cp, 0, If(isCCW, 2 * Math.PI, -2 * Math.PI), radius)
        End Sub

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryCircularArc
            End Get
        End Property

        Friend Overrides Function Densified() As IEnumerable(Of NTS.Coordinate)
            Dim n = Math.Max(2, CInt(Math.Ceiling(Math.Abs(m_centralAngle) / (2 * Math.PI) * 72)))
            Dim cs As New List(Of NTS.Coordinate)
            For i = 1 To n
                Dim a = m_fromAngle + m_centralAngle * i / n
                cs.Add(New NTS.Coordinate(m_center.X + m_radius * Math.Cos(a), m_center.Y + m_radius * Math.Sin(a)))
            Next
            cs(cs.Count - 1) = New NTS.Coordinate(m_to.X, m_to.Y)
            Return cs
        End Function

        Friend Overrides Function Vertices() As IEnumerable(Of Point)
            Return New Point() {m_from, m_to, m_center}
        End Function

        Protected Overrides Function CloneCore() As GeometryBase
            Dim a As New CircularArc()
            a.PutCoordsByAngle(m_center, m_fromAngle, m_centralAngle, m_radius)
            Return a
        End Function
    End Class

    Public Class CircularArcClass
        Inherits CircularArc
    End Class

    ''' <summary>A sequence of vertices; between two vertices a segment that is a line unless an arc is kept.</summary>
    Public MustInherit Class PointSequence
        Inherits GeometryBase
        Implements IPointCollection

        Friend ReadOnly Pts As New List(Of Point)

        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount
            Get
                Return Pts.Count
            End Get
        End Property

        Public ReadOnly Property PointAt(ByVal i As Integer) As IPoint Implements IPointCollection.Point
            Get
                Return New Point(Pts(i).X, Pts(i).Y) With {.SpatialReference = m_sr}
            End Get
        End Property

        Public Overridable Sub AddPoint(ByVal inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IPointCollection.AddPoint
            Dim p As New Point(inPoint.X, inPoint.Y)
            If Given(before) Then
                Pts.Insert(CInt(before), p)
            ElseIf Given(after) Then
                Pts.Insert(CInt(after) + 1, p)
            Else
                Pts.Add(p)
            End If
        End Sub

        Public Sub UpdatePoint(ByVal i As Integer, ByVal p As IPoint)
            Pts(i) = New Point(p.X, p.Y)
        End Sub

        Public ReadOnly Property EnumVertices As IEnumVertex Implements IPointCollection.EnumVertices
            Get
                Return New VertexEnum(Pts.Select(Function(p, k) Tuple.Create(PointAt(k), 0, k)))
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Pts.Count = 0
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            Pts.Clear()
        End Sub

        Friend Overrides Function Vertices() As IEnumerable(Of Point)
            Return Pts
        End Function
    End Class

    Public Class Multipoint
        Inherits PointSequence
        Implements IGeometryCollection

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryMultipoint
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry0Dimension
            End Get
        End Property

        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return Pts.Count
            End Get
        End Property

        Public ReadOnly Property Geometry(ByVal i As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                Return PointAt(i)
            End Get
        End Property

        Public Sub AddGeometry(ByVal inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IGeometryCollection.AddGeometry
            AddPoint(CType(inGeometry, IPoint), before, after)
        End Sub

        ''' <summary>
        ''' Count is ignored and only the one geometry passed is added. ArcObjects reads Count
        ''' geometries from the array that the ByRef argument starts.
        ''' </summary>
        Public Sub AddGeometries(ByVal Count As Integer, ByRef newGeometries As IGeometry) Implements IGeometryCollection.AddGeometries
            AddGeometry(newGeometries)
        End Sub

        Friend Overrides Function ToNtsGeometry() As NTS.Geometry
            Return Factory.CreateMultiPointFromCoords(Pts.Select(Function(p) New NTS.Coordinate(p.X, p.Y)).ToArray())
        End Function

        Protected Overrides Function CloneCore() As GeometryBase
            Dim m As New Multipoint()
            For Each p In Pts
                m.Pts.Add(New Point(p.X, p.Y))
            Next
            Return m
        End Function
    End Class

    Public Class MultipointClass
        Inherits Multipoint
    End Class

    ''' <summary>A path or ring: vertices, with an optional arc for the segment that starts at each vertex.</summary>
    Public MustInherit Class PathBase
        Inherits PointSequence
        Implements IPath, ISegmentCollection

        Friend ReadOnly Arcs As New Dictionary(Of Integer, CircularArc)

        Public Property FromPoint As IPoint Implements ICurve.FromPoint
            Get
                Return PointAt(0)
            End Get
            Set(ByVal value As IPoint)
                UpdatePoint(0, value)
            End Set
        End Property

        Public Property ToPoint As IPoint Implements ICurve.ToPoint
            Get
                Return PointAt(Pts.Count - 1)
            End Get
            Set(ByVal value As IPoint)
                UpdatePoint(Pts.Count - 1, value)
            End Set
        End Property

        Public ReadOnly Property Length As Double
            Get
                Return ToNtsGeometry().Length
            End Get
        End Property

        Public ReadOnly Property IsClosed As Boolean
            Get
                Return Pts.Count > 1 AndAlso Pts(0).X = Pts(Pts.Count - 1).X AndAlso Pts(0).Y = Pts(Pts.Count - 1).Y
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry1Dimension
            End Get
        End Property

        Public ReadOnly Property SegmentCount As Integer Implements ISegmentCollection.SegmentCount
            Get
                Return Math.Max(0, Pts.Count - 1)
            End Get
        End Property

        ''' <summary>
        ''' Each call builds a new Line, or a clone of the stored arc. Changing the returned segment
        ''' therefore leaves the path as it was, whereas ArcObjects hands back a reference to the
        ''' segment inside the collection.
        ''' </summary>
        Public ReadOnly Property Segment(ByVal i As Integer) As ISegment Implements ISegmentCollection.Segment
            Get
                If Arcs.ContainsKey(i) Then Return CType(Arcs(i).Clone(), ISegment)
                Dim l As New Line()
                l.PutCoords(Pts(i), Pts(i + 1))
                l.SpatialReference = m_sr
                Return l
            End Get
        End Property

        ''' <summary>
        ''' The before and after indexes are ignored here, so the segment is always appended at the
        ''' end, unlike ArcObjects, which inserts at the given position.
        ''' </summary>
        Public Sub AddSegment(ByVal inSegment As ISegment, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements ISegmentCollection.AddSegment
            Dim f = inSegment.FromPoint, t = inSegment.ToPoint
            If Pts.Count = 0 OrElse Pts(Pts.Count - 1).X <> f.X OrElse Pts(Pts.Count - 1).Y <> f.Y Then
                Pts.Add(New Point(f.X, f.Y))
            End If
            If TypeOf inSegment Is CircularArc Then Arcs(Pts.Count - 1) = CType(CType(inSegment, CircularArc).Clone(), CircularArc)
            Pts.Add(New Point(t.X, t.Y))
        End Sub

        Public Sub AddSegmentCollection(ByVal segments As ISegmentCollection) Implements ISegmentCollection.AddSegmentCollection
            For i = 0 To segments.SegmentCount - 1
                AddSegment(segments.Segment(i))
            Next
        End Sub

        Public Sub SetCircle(ByVal cp As IPoint, ByVal circleRadius As Double) Implements ISegmentCollection.SetCircle
            SetEmpty()
            Dim a As New CircularArc()
            a.ConstructCircle(cp, circleRadius, False)
            AddSegment(a)
        End Sub

        Public Sub SetRectangle(ByVal inEnvelope As IEnvelope)
            SetEmpty()
            For Each p In New Point() {New Point(inEnvelope.XMin, inEnvelope.YMin), New Point(inEnvelope.XMin, inEnvelope.YMax),
                                       New Point(inEnvelope.XMax, inEnvelope.YMax), New Point(inEnvelope.XMax, inEnvelope.YMin),
                                       New Point(inEnvelope.XMin, inEnvelope.YMin)}
                Pts.Add(p)
            Next
        End Sub

        Public Overrides Sub SetEmpty()
            Pts.Clear() : Arcs.Clear()
        End Sub

        Public Overrides Sub AddPoint(ByVal inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
            If Given(before) OrElse Given(after) Then Arcs.Clear()
            MyBase.AddPoint(inPoint, before, after)
        End Sub

        ''' <summary>The vertices with arcs densified.</summary>
        Friend Function Coordinates() As List(Of NTS.Coordinate)
            Dim cs As New List(Of NTS.Coordinate)
            For i = 0 To Pts.Count - 1
                If i = 0 OrElse Not Arcs.ContainsKey(i - 1) Then
                    cs.Add(New NTS.Coordinate(Pts(i).X, Pts(i).Y))
                Else
                    cs.AddRange(Arcs(i - 1).Densified())
                End If
            Next
            Return cs
        End Function

        Friend Sub Densify(ByVal maxSegmentLength As Double)
            Dim cs = Coordinates()
            Dim dense = NetTopologySuite.Densify.Densifier.Densify(Factory.CreateLineString(cs.ToArray()), Math.Max(maxSegmentLength, 0.000000001))
            SetEmpty()
            For Each c In dense.Coordinates
                Pts.Add(New Point(c.X, c.Y))
            Next
        End Sub

        Friend Overrides Function ToNtsGeometry() As NTS.Geometry
            Dim cs = Coordinates()
            If cs.Count = 1 Then cs.Add(cs(0))
            Return Factory.CreateLineString(cs.ToArray())
        End Function

        Protected Overrides Sub AfterProject(ByVal tr As ICoordinateTransformation)
            If Arcs.Count > 0 Then
                ' Arcs do not stay arcs in another system: they are densified first.
                Arcs.Clear()
            End If
        End Sub

        Public Overrides Sub Project(ByVal newReferenceSystem As ISpatialReference)
            If Arcs.Count > 0 AndAlso m_sr IsNot Nothing AndAlso newReferenceSystem IsNot Nothing AndAlso Not SpatialReferenceBase.SameSystem(m_sr, newReferenceSystem) Then
                Dim cs = Coordinates()
                SetEmpty()
                For Each c In cs
                    Pts.Add(New Point(c.X, c.Y))
                Next
            End If
            MyBase.Project(newReferenceSystem)
        End Sub

        Protected Sub CopyTo(ByVal other As PathBase)
            For Each p In Pts
                other.Pts.Add(New Point(p.X, p.Y))
            Next
            For Each kv In Arcs
                other.Arcs(kv.Key) = CType(kv.Value.Clone(), CircularArc)
            Next
        End Sub
    End Class

    Public Class Path
        Inherits PathBase

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPath
            End Get
        End Property

        Protected Overrides Function CloneCore() As GeometryBase
            Dim p As New Path()
            CopyTo(p)
            Return p
        End Function
    End Class

    Public Class PathClass
        Inherits Path
    End Class

    Public Class Ring
        Inherits PathBase
        Implements IRing

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryRing
            End Get
        End Property

        Public Sub Close() Implements IRing.Close
            If Pts.Count > 0 AndAlso Not IsClosed Then Pts.Add(New Point(Pts(0).X, Pts(0).Y))
        End Sub

        Public ReadOnly Property IsExterior As Boolean
            Get
                Return Not NetTopologySuite.Algorithm.Orientation.IsCCW(ClosedCoordinates())
            End Get
        End Property

        Friend Function ClosedCoordinates() As NTS.Coordinate()
            Dim cs = Coordinates()
            If cs.Count > 0 AndAlso Not cs(0).Equals2D(cs(cs.Count - 1)) Then cs.Add(cs(0).Copy())
            Do While cs.Count > 0 AndAlso cs.Count < 4
                cs.Add(cs(0).Copy())
            Loop
            Return cs.ToArray()
        End Function

        Friend Overrides Function ToNtsGeometry() As NTS.Geometry
            If Pts.Count = 0 Then Return Factory.CreatePolygon()
            Return Factory.CreatePolygon(ClosedCoordinates())
        End Function

        Protected Overrides Function CloneCore() As GeometryBase
            Dim r As New Ring()
            CopyTo(r)
            Return r
        End Function
    End Class

    Public Class RingClass
        Inherits Ring
    End Class

    ''' <summary>Polyline and polygon: a collection of paths or rings.</summary>
    Public MustInherit Class PartCollection
        Inherits GeometryBase
        Implements IPolycurve, IGeometryCollection, IPointCollection, ISegmentCollection

        Friend ReadOnly Parts As New List(Of PathBase)

        Protected MustOverride Function NewPart() As PathBase

        Private Function LastPart() As PathBase
            If Parts.Count = 0 Then Parts.Add(NewPart())
            Return Parts(Parts.Count - 1)
        End Function

        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return Parts.Count
            End Get
        End Property

        Public ReadOnly Property Geometry(ByVal i As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                Dim p = Parts(i)
                p.SpatialReference = m_sr
                Return p
            End Get
        End Property

        Public Sub AddGeometry(ByVal inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IGeometryCollection.AddGeometry
            Dim part As PathBase
            If TypeOf inGeometry Is PathBase AndAlso inGeometry.GetType() Is NewPart().GetType() Then
                part = CType(CType(inGeometry, PathBase).Clone(), PathBase)
            ElseIf TypeOf inGeometry Is PathBase Then
                part = NewPart()
                For Each p In CType(inGeometry, PathBase).Coordinates()
                    part.Pts.Add(New Point(p.X, p.Y))
                Next
            ElseIf TypeOf inGeometry Is SegmentBase Then
                part = NewPart()
                part.AddSegment(CType(inGeometry, ISegment))
            Else
                Throw New ArgumentException("AddGeometry: " & inGeometry.GeometryType.ToString())
            End If
            If Given(before) Then
                Parts.Insert(CInt(before), part)
            ElseIf Given(after) Then
                Parts.Insert(CInt(after) + 1, part)
            Else
                Parts.Add(part)
            End If
        End Sub

        ''' <summary>
        ''' As in Multipoint, Count is ignored and only the single geometry passed is added, not the
        ''' Count geometries that ArcObjects reads from the array.
        ''' </summary>
        Public Sub AddGeometries(ByVal Count As Integer, ByRef newGeometries As IGeometry) Implements IGeometryCollection.AddGeometries
            AddGeometry(newGeometries)
        End Sub

        Public ReadOnly Property EnumVertices As IEnumVertex Implements IPointCollection.EnumVertices
            Get
                Return New VertexEnum(Parts.SelectMany(Function(p, i) p.Pts.Select(Function(v, k) Tuple.Create(CType(New Point(v.X, v.Y) With {.SpatialReference = m_sr}, IPoint), i, k))))
            End Get
        End Property

        Public Sub AddSegmentCollection(ByVal segments As ISegmentCollection) Implements ISegmentCollection.AddSegmentCollection
            LastPart().AddSegmentCollection(segments)
        End Sub

        Public ReadOnly Property PointCount As Integer Implements IPointCollection.PointCount
            Get
                Return Parts.Sum(Function(p) p.PointCount)
            End Get
        End Property

        Private Function Locate(ByVal i As Integer, ByRef local As Integer) As PathBase
            For Each p In Parts
                If i < p.PointCount Then
                    local = i
                    Return p
                End If
                i -= p.PointCount
            Next
            Throw New ArgumentOutOfRangeException("index")
        End Function

        Public ReadOnly Property PointAt(ByVal i As Integer) As IPoint Implements IPointCollection.Point
            Get
                Dim k As Integer
                Dim p = Locate(i, k).Pts(k)
                Return New Point(p.X, p.Y) With {.SpatialReference = m_sr}
            End Get
        End Property

        ''' <summary>
        ''' The before and after indexes go to the last part and count only within that part. In
        ''' ArcObjects they are indexes over the vertices of the whole geometry, across all parts.
        ''' </summary>
        Public Sub AddPoint(ByVal inPoint As IPoint, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IPointCollection.AddPoint
            LastPart().AddPoint(inPoint, before, after)
        End Sub

        Public ReadOnly Property SegmentCount As Integer Implements ISegmentCollection.SegmentCount
            Get
                Return Parts.Sum(Function(p) p.SegmentCount)
            End Get
        End Property

        Public ReadOnly Property Segment(ByVal i As Integer) As ISegment Implements ISegmentCollection.Segment
            Get
                For Each p In Parts
                    If i < p.SegmentCount Then Return p.Segment(i)
                    i -= p.SegmentCount
                Next
                Throw New ArgumentOutOfRangeException("index")
            End Get
        End Property

        ''' <summary>
        ''' The before and after arguments are not passed on, so the segment always goes to the end
        ''' of the last part. ArcObjects honours the given position.
        ''' </summary>
        Public Sub AddSegment(ByVal inSegment As ISegment, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements ISegmentCollection.AddSegment
            LastPart().AddSegment(inSegment)
        End Sub

        Public Sub SetCircle(ByVal cp As IPoint, ByVal circleRadius As Double) Implements ISegmentCollection.SetCircle
            Parts.Clear()
            LastPart().SetCircle(cp, circleRadius)
        End Sub

        Public Sub SetRectangle(ByVal inEnvelope As IEnvelope)
            Parts.Clear()
            LastPart().SetRectangle(inEnvelope)
        End Sub

        Public Property FromPoint As IPoint Implements ICurve.FromPoint
            Get
                Return Parts(0).FromPoint
            End Get
            Set(ByVal value As IPoint)
                Parts(0).FromPoint = value
            End Set
        End Property

        Public Property ToPoint As IPoint Implements ICurve.ToPoint
            Get
                Return Parts(Parts.Count - 1).ToPoint
            End Get
            Set(ByVal value As IPoint)
                Parts(Parts.Count - 1).ToPoint = value
            End Set
        End Property

        ''' <summary>
        ''' maxDeviation is ignored here. Arcs are always broken into a fixed number of steps per
        ''' full turn before the length limit is applied, whereas ArcObjects uses maxDeviation to
        ''' bound how far the densified vertices may stray from a curve.
        ''' </summary>
        Public Sub Densify(ByVal maxSegmentLength As Double, ByVal maxDeviation As Double)
            For Each p In Parts
                p.Densify(maxSegmentLength)
            Next
        End Sub

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return Parts.All(Function(p) p.IsEmpty)
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            Parts.Clear()
        End Sub

        Friend Overrides Function Vertices() As IEnumerable(Of Point)
            Return Parts.SelectMany(Function(p) p.Pts)
        End Function

        Public Overrides Sub Project(ByVal newReferenceSystem As ISpatialReference)
            For Each p In Parts
                p.SpatialReference = m_sr
                p.Project(newReferenceSystem)
            Next
            m_sr = newReferenceSystem
        End Sub

        Protected Overrides Sub ReplaceWith(ByVal other As GeometryBase)
            Parts.Clear()
            For Each p In CType(other, PartCollection).Parts
                Parts.Add(CType(p.Clone(), PathBase))
            Next
        End Sub

        Protected Function CopyParts(ByVal into As PartCollection) As GeometryBase
            For Each p In Parts
                into.Parts.Add(CType(p.Clone(), PathBase))
            Next
            Return into
        End Function
    End Class

    Public Class Polyline
        Inherits PartCollection
        Implements IPolyline, IPolycurve2

        Protected Overrides Function NewPart() As PathBase
            Return New Path()
        End Function

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolyline
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry1Dimension
            End Get
        End Property

        ''' <summary>
        ''' Only parts with fewer than two vertices are removed. Repeated consecutive vertices and
        ''' zero-length segments are kept, which ArcObjects' Simplify on a polyline would remove.
        ''' </summary>
        Public Overrides Sub Simplify()
            Parts.RemoveAll(Function(p) p.PointCount < 2)
        End Sub

        ''' <summary>Cuts the paths at the points that lie on them (within the cutoff), into new parts or at new vertices.</summary>
        Public Function SplitAtPoints(ByVal splitPoints As IEnumVertex, ByVal projectOnto As Boolean, ByVal createParts As Boolean, ByVal cutoffDistance As Double) As IEnumSplitPoint Implements IPolycurve2.SplitAtPoints
            ' projectOnto is ignored: a path is always cut at the point on it nearest the split
            ' point. Each reported split also carries vertex index 0, rather than the index of the
            ' vertex where the cut landed as in ArcObjects.
            Dim done As New List(Of Tuple(Of IPoint, Integer, Integer))
            Dim p As IPoint = Nothing, part = 0, vertex = 0
            splitPoints.Reset()
            splitPoints.Next(p, part, vertex)
            Do While p IsNot Nothing
                Dim c As New NTS.Coordinate(p.X, p.Y)
                For k = 0 To Parts.Count - 1
                    Dim line As New NetTopologySuite.LinearReferencing.LengthIndexedLine(Parts(k).ToNtsGeometry())
                    Dim at = line.Project(c), len = Parts(k).Length
                    If at <= 0 OrElse at >= len OrElse Factory.CreatePoint(line.ExtractPoint(at)).Distance(Factory.CreatePoint(c)) > Math.Max(cutoffDistance, 0.000001) Then Continue For
                    Dim a = CType(Wrap(line.ExtractLine(0, at), Dimension), Polyline).Parts(0), b = CType(Wrap(line.ExtractLine(at, len), Dimension), Polyline).Parts(0)
                    Parts.RemoveAt(k)
                    If createParts Then
                        Parts.InsertRange(k, {a, b})
                    Else
                        a.Pts.AddRange(b.Pts.Skip(1))
                        Parts.Insert(k, a)
                    End If
                    done.Add(Tuple.Create(p, k, 0))
                    Exit For
                Next
                splitPoints.Next(p, part, vertex)
            Loop
            Return New VertexEnum(done)
        End Function

        Friend Overrides Function ToNtsGeometry() As NTS.Geometry
            Dim lines = Parts.Where(Function(p) p.PointCount > 0).Select(Function(p) CType(p.ToNtsGeometry(), NTS.LineString)).ToArray()
            If lines.Length = 1 Then Return lines(0)
            Return Factory.CreateMultiLineString(lines)
        End Function

        Protected Overrides Function CloneCore() As GeometryBase
            Return CopyParts(New Polyline())
        End Function
    End Class

    Public Class PolylineClass
        Inherits Polyline
    End Class

    ''' <summary>Vertices with their part and vertex indexes; as a split's result, the points cut at.</summary>
    Public Class VertexEnum
        Implements IEnumSplitPoint

        Private ReadOnly m_items As List(Of Tuple(Of IPoint, Integer, Integer))
        Private m_pos As Integer

        Public Sub New(ByVal items As IEnumerable(Of Tuple(Of IPoint, Integer, Integer)))
            m_items = items.ToList()
        End Sub

        Public Sub Reset() Implements IEnumVertex.Reset
            m_pos = 0
        End Sub

        Public Sub NextVertex(ByRef outVertex As IPoint, ByRef partIndex As Integer, ByRef vertexIndex As Integer) Implements IEnumVertex.Next
            If m_pos >= m_items.Count Then
                outVertex = Nothing : partIndex = -1 : vertexIndex = -1
                Return
            End If
            outVertex = m_items(m_pos).Item1 : partIndex = m_items(m_pos).Item2 : vertexIndex = m_items(m_pos).Item3
            m_pos += 1
        End Sub

        Public ReadOnly Property SplitHappened As Boolean Implements IEnumSplitPoint.SplitHappened
            Get
                Return m_items.Count > 0
            End Get
        End Property
    End Class

    Public Class Polygon
        Inherits PartCollection
        Implements IPolygon4, IArea

        Protected Overrides Function NewPart() As PathBase
            Return New Ring()
        End Function

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryPolygon
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                Return esriGeometryDimension.esriGeometry2Dimension
            End Get
        End Property

        Public Sub Close() Implements IPolygon.Close
            For Each r In Parts
                CType(r, Ring).Close()
            Next
        End Sub

        Public ReadOnly Property ExteriorRingBag As IGeometryBag Implements IPolygon4.ExteriorRingBag
            Get
                Return RingBag(Parts.Cast(Of Ring)().Where(Function(r) r.IsExterior))
            End Get
        End Property

        ''' <summary>The holes whose rings lie inside the exterior ring.</summary>
        Private Function HolesOf(ByVal exteriorRing As IRing) As IEnumerable(Of Ring)
            Dim shell = CType(exteriorRing, Ring).ToNtsGeometry()
            Return Parts.Cast(Of Ring)().Where(Function(r) Not r.IsExterior AndAlso shell.Covers(r.ToNtsGeometry().InteriorPoint))
        End Function

        Public ReadOnly Property InteriorRingCount(ByVal exteriorRing As IRing) As Integer Implements IPolygon4.InteriorRingCount
            Get
                Return HolesOf(exteriorRing).Count()
            End Get
        End Property

        Public ReadOnly Property InteriorRingBag(ByVal exteriorRing As IRing) As IGeometryBag Implements IPolygon4.InteriorRingBag
            Get
                Return RingBag(HolesOf(exteriorRing))
            End Get
        End Property

        Private Function RingBag(ByVal rings As IEnumerable(Of Ring)) As IGeometryBag
            Dim bag As New GeometryBag() With {.SpatialReference = m_sr}
            For Each r In rings
                r.SpatialReference = m_sr
                bag.AddGeometry(r)
            Next
            Return bag
        End Function

        Public ReadOnly Property ExteriorRingCount As Integer Implements IPolygon.ExteriorRingCount
            Get
                Dim g = ToNtsGeometry()
                Return g.NumGeometries
            End Get
        End Property

        ''' <summary>Rings become shells or holes by how deeply other rings contain them.</summary>
        Friend Overrides Function ToNtsGeometry() As NTS.Geometry
            Dim rings = Parts.Where(Function(p) p.PointCount > 0).Select(Function(p) Factory.CreateLinearRing(CType(p, Ring).ClosedCoordinates())).ToList()
            Dim areas = rings.Select(Function(r) Factory.CreatePolygon(r)).ToList()
            Dim shells As New List(Of Integer), holesOf As New Dictionary(Of Integer, List(Of NTS.LinearRing))
            For i = 0 To rings.Count - 1
                Dim depth = 0, parent = -1
                For j = 0 To rings.Count - 1
                    If i <> j AndAlso areas(j).Area > areas(i).Area AndAlso areas(j).Covers(areas(i).InteriorPoint) Then
                        depth += 1
                        If parent < 0 OrElse areas(j).Area < areas(parent).Area Then parent = j
                    End If
                Next
                If depth Mod 2 = 0 Then
                    shells.Add(i)
                    If Not holesOf.ContainsKey(i) Then holesOf(i) = New List(Of NTS.LinearRing)
                Else
                    If Not holesOf.ContainsKey(parent) Then holesOf(parent) = New List(Of NTS.LinearRing)
                    holesOf(parent).Add(rings(i))
                End If
            Next
            Dim polys = shells.Select(Function(i) Factory.CreatePolygon(rings(i), holesOf(i).ToArray())).ToArray()
            If polys.Length = 1 Then Return polys(0)
            Return Factory.CreateMultiPolygon(polys)
        End Function

        Public Overrides Sub Simplify()
            If Parts.Count = 0 Then Return
            Dim g = ToNtsGeometry()
            If Not g.IsValid Then g = g.Buffer(0)
            ReplaceWith(CType(Wrap(g, esriGeometryDimension.esriGeometry2Dimension), GeometryBase))
        End Sub

        Public ReadOnly Property Area As Double Implements IArea.Area
            Get
                Return ToNtsGeometry().Area
            End Get
        End Property

        Public ReadOnly Property Centroid As IPoint Implements IArea.Centroid
            Get
                Dim c = ToNtsGeometry().Centroid
                Return New Point(c.X, c.Y) With {.SpatialReference = m_sr}
            End Get
        End Property

        Protected Overrides Function CloneCore() As GeometryBase
            Return CopyParts(New Polygon())
        End Function
    End Class

    Public Class PolygonClass
        Inherits Polygon
    End Class

    Public Class GeometryBag
        Inherits GeometryBase
        Implements IGeometryBag, IGeometryCollection

        Private ReadOnly m_items As New List(Of IGeometry)

        Public Overrides ReadOnly Property GeometryType As esriGeometryType
            Get
                Return esriGeometryType.esriGeometryBag
            End Get
        End Property

        Public Overrides ReadOnly Property Dimension As esriGeometryDimension
            Get
                If m_items.Count = 0 Then Return esriGeometryDimension.esriGeometryNoDimension
                Return m_items.Max(Function(g) g.Dimension)
            End Get
        End Property

        Public Overrides ReadOnly Property IsEmpty As Boolean
            Get
                Return m_items.All(Function(g) g.IsEmpty)
            End Get
        End Property

        Public Overrides Sub SetEmpty()
            m_items.Clear()
        End Sub

        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return m_items.Count
            End Get
        End Property

        Public ReadOnly Property Geometry(ByVal i As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                Return m_items(i)
            End Get
        End Property

        ''' <summary>
        ''' The before and after indexes are ignored and the geometry is always appended, unlike
        ''' ArcObjects, which inserts at the given position.
        ''' </summary>
        Public Sub AddGeometry(ByVal inGeometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IGeometryCollection.AddGeometry
            m_items.Add(inGeometry)
        End Sub

        ''' <summary>
        ''' Only the single geometry passed is added and Count is ignored. ArcObjects adds Count
        ''' geometries from the array.
        ''' </summary>
        Public Sub AddGeometries(ByVal Count As Integer, ByRef newGeometries As IGeometry) Implements IGeometryCollection.AddGeometries
            m_items.Add(newGeometries)
        End Sub

        Friend Overrides Function ToNtsGeometry() As NTS.Geometry
            Return Factory.CreateGeometryCollection(m_items.Select(Function(g) ToNts(g)).ToArray())
        End Function

        Friend Overrides Function Vertices() As IEnumerable(Of Point)
            Return m_items.SelectMany(Function(g) CType(g, GeometryBase).Vertices())
        End Function

        Protected Overrides Function CloneCore() As GeometryBase
            Dim b As New GeometryBag()
            For Each g In m_items
                b.m_items.Add(CType(CType(g, IClone).Clone(), IGeometry))
            Next
            Return b
        End Function
    End Class

    Public Class GeometryBagClass
        Inherits GeometryBag
    End Class

    ' ---------------------------------------------------------------- spatial references

    Public Interface ISpatialReference
        ReadOnly Property Name As String
    End Interface

    Public Interface IGeographicCoordinateSystem
        Inherits ISpatialReference
    End Interface

    Public Interface IProjectedCoordinateSystem
        Inherits ISpatialReference
        ReadOnly Property GeographicCoordinateSystem As IGeographicCoordinateSystem
        ReadOnly Property CentralMeridian(ByVal inDegrees As Boolean) As Double
    End Interface

    Public MustInherit Class SpatialReferenceBase
        Implements ISpatialReference, IClone

        Friend m_cs As CoordinateSystem

        Public Overridable ReadOnly Property Name As String Implements ISpatialReference.Name
            Get
                Return m_cs.Name
            End Get
        End Property

        ''' <summary>The ESRI WKT of the system, as a .prj file holds it.</summary>
        Public Overridable Function ToWkt() As String
            Return m_cs.WKT
        End Function

        Public Function Clone() As IClone Implements IClone.Clone
            Return FromWkt(ToWkt())
        End Function

        ''' <summary>Reads a .prj's WKT; Nothing or blank gives the unknown system.</summary>
        Public Shared Function FromWkt(ByVal wkt As String) As ISpatialReference
            If String.IsNullOrWhiteSpace(wkt) Then Return New UnknownCoordinateSystem()
            Dim cs = New CoordinateSystemFactory().CreateFromWkt(wkt.Trim())
            Return Wrap(cs)
        End Function

        Friend Shared Function Wrap(ByVal cs As CoordinateSystem) As ISpatialReference
            If TypeOf cs Is ProjNet.CoordinateSystems.GeographicCoordinateSystem Then
                Return New GeographicCoordinateSystem() With {.m_cs = cs}
            ElseIf TypeOf cs Is ProjNet.CoordinateSystems.ProjectedCoordinateSystem Then
                Return New ProjectedCoordinateSystem() With {.m_cs = cs}
            End If
            Return New UnknownCoordinateSystem()
        End Function

        Friend Shared Function SameSystem(ByVal a As ISpatialReference, ByVal b As ISpatialReference) As Boolean
            Dim ca = TryCast(a, SpatialReferenceBase), cb = TryCast(b, SpatialReferenceBase)
            If ca Is Nothing OrElse cb Is Nothing OrElse ca.m_cs Is Nothing OrElse cb.m_cs Is Nothing Then Return True
            Return ca.m_cs.EqualParams(cb.m_cs)
        End Function

        Friend Shared Function Transform(ByVal a As ISpatialReference, ByVal b As ISpatialReference) As ICoordinateTransformation
            Dim ca = TryCast(a, SpatialReferenceBase), cb = TryCast(b, SpatialReferenceBase)
            If ca Is Nothing OrElse cb Is Nothing OrElse ca.m_cs Is Nothing OrElse cb.m_cs Is Nothing Then Return Nothing
            Return New CoordinateTransformationFactory().CreateFromCoordinateSystems(ca.m_cs, cb.m_cs)
        End Function
    End Class

    Public Class GeographicCoordinateSystem
        Inherits SpatialReferenceBase
        Implements IGeographicCoordinateSystem
    End Class

    Public Class GeographicCoordinateSystemClass
        Inherits GeographicCoordinateSystem
    End Class

    Public Class ProjectedCoordinateSystem
        Inherits SpatialReferenceBase
        Implements IProjectedCoordinateSystem

        Public ReadOnly Property GeographicCoordinateSystem As IGeographicCoordinateSystem Implements IProjectedCoordinateSystem.GeographicCoordinateSystem
            Get
                Return CType(Wrap(CType(m_cs, ProjNet.CoordinateSystems.ProjectedCoordinateSystem).GeographicCoordinateSystem), IGeographicCoordinateSystem)
            End Get
        End Property

        Public ReadOnly Property CentralMeridian(ByVal inDegrees As Boolean) As Double Implements IProjectedCoordinateSystem.CentralMeridian
            Get
                Dim v = CType(m_cs, ProjNet.CoordinateSystems.ProjectedCoordinateSystem).Projection.GetParameter("central_meridian").Value
                Return If(inDegrees, v, v * Math.PI / 180)
            End Get
        End Property
    End Class

    Public Class ProjectedCoordinateSystemClass
        Inherits ProjectedCoordinateSystem
    End Class

    Public Class UnknownCoordinateSystem
        Inherits SpatialReferenceBase

        Public Overrides ReadOnly Property Name As String
            Get
                Return "Unknown"
            End Get
        End Property

        Public Overrides Function ToWkt() As String
            Return ""
        End Function
    End Class

    Public Class UnknownCoordinateSystemClass
        Inherits UnknownCoordinateSystem
    End Class

    Public Interface ISpatialReferenceFactory
        Function CreateGeographicCoordinateSystem(ByVal gcsType As Integer) As IGeographicCoordinateSystem
    End Interface

    ''' <summary>Systems by factory code, for the codes the code asks for.</summary>
    Public Class SpatialReferenceEnvironment
        Implements ISpatialReferenceFactory

        Private Shared ReadOnly Known As New Dictionary(Of Integer, String) From {
            {4610, "GEOGCS[""GCS_Xian_1980"",DATUM[""D_Xian_1980"",SPHEROID[""Xian_1980"",6378140.0,298.257]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433],AUTHORITY[""EPSG"",4610]]"}}

        ''' <summary>
        ''' Only the factory codes in Known can be created, and any other code throws
        ''' ArgumentException. ArcObjects' spatial reference environment accepts its full list of
        ''' predefined geographic system codes.
        ''' </summary>
        Public Function CreateGeographicCoordinateSystem(ByVal gcsType As Integer) As IGeographicCoordinateSystem Implements ISpatialReferenceFactory.CreateGeographicCoordinateSystem
            If Not Known.ContainsKey(gcsType) Then Throw New ArgumentException("Unknown geographic coordinate system: " & gcsType)
            Return CType(SpatialReferenceBase.FromWkt(Known(gcsType)), IGeographicCoordinateSystem)
        End Function
    End Class

    Public Class SpatialReferenceEnvironmentClass
        Inherits SpatialReferenceEnvironment
    End Class

End Namespace
