' Stand-in for ESRI.ArcGIS.Carto (ArcObjects): the map (IMap, IActiveView, IGraphicsContainer),
' feature and raster layers, selection, and the drawing of the visible layers with
' System.Drawing into the bitmap that an exporter's device context names.
Imports System.Drawing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Display

Namespace ESRI.ArcGIS.Carto

    Public Enum esriViewDrawPhase
        esriViewGeoSelection = 4
        esriViewGraphics = 8
    End Enum

    Public Enum esriSelectionResultEnum
        esriSelectionResultNew = 0
    End Enum

    Public Interface ILayer
        Property Name As String
        Property Visible As Boolean
        ReadOnly Property AreaOfInterest As IEnvelope
        WriteOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IFeatureLayer
        Inherits ILayer
        Property FeatureClass As IFeatureClass
    End Interface

    Public Interface IGdbRasterCatalogLayer
        Inherits ILayer
    End Interface

    Public Interface IGeoFeatureLayer
        Inherits IFeatureLayer
    End Interface

    Public Interface IFeatureSelection
        Property SelectionSet As ISelectionSet
        Sub SelectFeatures(ByVal Filter As IQueryFilter, ByVal Method As esriSelectionResultEnum, ByVal justOne As Boolean)
        Sub Clear()
        Sub SelectionChanged()
    End Interface

    Public Interface IRasterLayer
        Inherits ILayer
        ReadOnly Property Raster As ESRI.ArcGIS.Geodatabase.IRaster
        Sub CreateFromDataset(ByVal rasterDataset As IRasterDataset)
    End Interface

    Public Interface IMap
        ReadOnly Property LayerCount As Integer
        ReadOnly Property Layer(ByVal Index As Integer) As ILayer
        Property SpatialReference As ISpatialReference
        Property ClipGeometry As IGeometry
        Property MapUnits As esriUnits
        Property MapScale As Double
        ReadOnly Property SelectionCount As Integer
        Sub ClearSelection()
    End Interface

    Public Interface IActiveView
        Property Extent As IEnvelope
        ReadOnly Property ScreenDisplay As IScreenDisplay
        ReadOnly Property FocusMap As IMap
        ReadOnly Property GraphicsContainer As IGraphicsContainer
        Sub Output(ByVal hDC As Integer, ByVal Dpi As Integer, ByRef pixelBounds As tagRECT, ByVal VisibleBounds As IEnvelope, ByVal TrackCancel As ITrackCancel)
        Sub PartialRefresh(ByVal phase As esriViewDrawPhase, ByVal data As Object, ByVal envelope As IEnvelope)
    End Interface

    Public Interface IElement
        Property Geometry As IGeometry
    End Interface

    Public Interface IGraphicsContainer
        Sub AddElement(ByVal Element As IElement, ByVal zorder As Integer)
        Sub MoveElementToGroup(ByVal Element As IElement, ByVal group As IGroupElement)
        Sub DeleteAllElements()
    End Interface

    ''' <summary>The map, which is also its own active view and graphics container.</summary>
    Public Class Map
        Implements IMap, IActiveView, IGraphicsContainer

        Private ReadOnly m_layers As New List(Of ILayer)
        Private ReadOnly m_elements As New List(Of IElement)
        Private ReadOnly m_screen As New ScreenDisplay()
        Private m_sr As ISpatialReference
        Private m_extent As IEnvelope

        Public Property ClipGeometry As IGeometry Implements IMap.ClipGeometry
        Public Property MapUnits As esriUnits = esriUnits.esriMeters Implements IMap.MapUnits

        ''' <summary>The scale of the screen (96 dpi) over the visible extent, in map units of metres.</summary>
        Public Property MapScale As Double Implements IMap.MapScale
            Get
                Dim t = m_screen.DisplayTransformation
                Return t.VisibleBounds.Width / ((t.DeviceFrame.right - t.DeviceFrame.left) / t.Resolution * 0.0254)
            End Get
            Set(ByVal value As Double)
                Dim t = m_screen.DisplayTransformation
                Dim e = t.VisibleBounds
                Dim w = value * (t.DeviceFrame.right - t.DeviceFrame.left) / t.Resolution * 0.0254
                Dim h = e.Height * w / e.Width
                Dim cx = (e.XMin + e.XMax) / 2, cy = (e.YMin + e.YMax) / 2
                e.PutCoords(cx - w / 2, cy - h / 2, cx + w / 2, cy + h / 2)
                t.VisibleBounds = e
            End Set
        End Property

        Public ReadOnly Property LayerCount As Integer Implements IMap.LayerCount
            Get
                Return m_layers.Count
            End Get
        End Property

        Public ReadOnly Property Layer(ByVal Index As Integer) As ILayer Implements IMap.Layer
            Get
                Return m_layers(Index)
            End Get
        End Property

        Public Property SpatialReference As ISpatialReference Implements IMap.SpatialReference
            Get
                Return m_sr
            End Get
            Set(ByVal value As ISpatialReference)
                m_sr = value
                m_screen.DisplayTransformation.SpatialReference = value
            End Set
        End Property

        ''' <summary>Layers are added at the top; the first layer sets the spatial reference.</summary>
        Public Sub AddLayer(ByVal Layer As ILayer)
            If m_sr Is Nothing Then
                Dim gd = TryCast(LayerDataset(Layer), IGeoDataset)
                If gd IsNot Nothing Then SpatialReference = gd.SpatialReference
            End If
            m_layers.Insert(0, Layer)
            If m_extent Is Nothing Then Extent = FullExtent
        End Sub

        Private Shared Function LayerDataset(ByVal l As ILayer) As Object
            If TypeOf l Is IFeatureLayer Then Return CType(l, IFeatureLayer).FeatureClass
            If TypeOf l Is RasterLayer Then Return CType(l, RasterLayer).Dataset
            Return Nothing
        End Function

        Public ReadOnly Property SelectionCount As Integer Implements IMap.SelectionCount
            Get
                Return m_layers.OfType(Of IFeatureSelection)().Sum(Function(l) l.SelectionSet.Count)
            End Get
        End Property

        Public Sub ClearSelection() Implements IMap.ClearSelection
            For Each l In m_layers.OfType(Of IFeatureSelection)()
                l.Clear()
            Next
        End Sub

        ' ---- active view
        Public Property Extent As IEnvelope Implements IActiveView.Extent
            Get
                Return m_screen.DisplayTransformation.VisibleBounds
            End Get
            Set(ByVal value As IEnvelope)
                m_extent = value
                m_screen.DisplayTransformation.VisibleBounds = value
            End Set
        End Property

        Public ReadOnly Property FullExtent As IEnvelope
            Get
                Dim e As New Envelope()
                For Each l In m_layers
                    e.UnionEnvelope(l.AreaOfInterest)
                Next
                e.SpatialReference = m_sr
                Return e
            End Get
        End Property

        Public ReadOnly Property ScreenDisplay As IScreenDisplay Implements IActiveView.ScreenDisplay
            Get
                Return m_screen
            End Get
        End Property

        Public ReadOnly Property FocusMap As IMap Implements IActiveView.FocusMap
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property GraphicsContainer As IGraphicsContainer Implements IActiveView.GraphicsContainer
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' The body is empty, so nothing is redrawn for any phase, data or envelope. In ArcObjects
        ''' this redraws that draw phase of the view, limited to the envelope when one is given.
        ''' </summary>
        Public Sub PartialRefresh(ByVal phase As esriViewDrawPhase, ByVal data As Object, ByVal envelope As IEnvelope) Implements IActiveView.PartialRefresh
        End Sub

        ''' <summary>Draws the visible layers, bottom first, over VisibleBounds into the device's pixel bounds.</summary>
        Public Sub Output(ByVal hDC As Integer, ByVal Dpi As Integer, ByRef pixelBounds As tagRECT, ByVal VisibleBounds As IEnvelope, ByVal TrackCancel As ITrackCancel) Implements IActiveView.Output
            Dim bmp = DrawingSurfaces.Lookup(hDC)
            If bmp Is Nothing Then Throw New ArgumentException("Unknown device context.")
            Dim ext = If(VisibleBounds, Extent)
            Dim r = pixelBounds
            Using g = Graphics.FromImage(bmp)
                g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
                Dim tr As New MapToPixels(ext, r)
                If ClipGeometry IsNot Nothing AndAlso Not ClipGeometry.IsEmpty Then
                    Using path = tr.PathOf(ClipGeometry)
                        g.SetClip(path)
                    End Using
                End If
                For i = m_layers.Count - 1 To 0 Step -1
                    Dim l = m_layers(i)
                    If Not l.Visible Then Continue For
                    Dim d = TryCast(l, IDrawableLayer)
                    If d IsNot Nothing Then d.Draw(g, tr, ext, i)
                Next
                ' Each element is drawn from its geometry alone: a black outline, no fill, and
                ' text elements show no text. The element's own symbol is never read, unlike
                ' ArcObjects, where elements draw with their symbols.
                For Each el In m_elements
                    If el.Geometry IsNot Nothing Then Renderer.DrawGeometry(g, tr, el.Geometry, Color.Transparent)
                Next
            End Using
        End Sub

        ' ---- graphics container
        Public Sub AddElement(ByVal Element As IElement, ByVal zorder As Integer) Implements IGraphicsContainer.AddElement
            m_elements.Add(Element)
        End Sub

        Public Sub DeleteAllElements() Implements IGraphicsContainer.DeleteAllElements
            m_elements.Clear()
        End Sub

        Public Sub MoveElementToGroup(ByVal Element As IElement, ByVal group As IGroupElement) Implements IGraphicsContainer.MoveElementToGroup
            m_elements.Remove(Element)
            group.AddElement(Element)
        End Sub
    End Class

    Public Class MapClass
        Inherits Map
    End Class

    ''' <summary>Map coordinates to the pixels of a device rectangle.</summary>
    Public Class MapToPixels
        Private ReadOnly m_ext As IEnvelope
        Private ReadOnly m_rect As tagRECT

        Public Sub New(ByVal ext As IEnvelope, ByVal rect As tagRECT)
            m_ext = ext
            m_rect = rect
        End Sub

        Public Function ToPixel(ByVal x As Double, ByVal y As Double) As PointF
            Dim px = m_rect.left + (x - m_ext.XMin) / m_ext.Width * (m_rect.right - m_rect.left)
            Dim py = m_rect.top + (m_ext.YMax - y) / m_ext.Height * (m_rect.bottom - m_rect.top)
            Return New PointF(CSng(px), CSng(py))
        End Function

        Public Function RectOf(ByVal e As IEnvelope) As RectangleF
            Dim a = ToPixel(e.XMin, e.YMax), b = ToPixel(e.XMax, e.YMin)
            Return New RectangleF(a.X, a.Y, b.X - a.X, b.Y - a.Y)
        End Function

        ''' <summary>A closed path of the geometry's rings (or the envelope).</summary>
        Public Function PathOf(ByVal geom As IGeometry) As Drawing2D.GraphicsPath
            Dim path As New Drawing2D.GraphicsPath(Drawing2D.FillMode.Alternate)
            If TypeOf geom Is IEnvelope Then
                path.AddRectangle(RectOf(CType(geom, IEnvelope)))
            Else
                Dim n = NtsBridge.ToNts(geom)
                For i = 0 To n.NumGeometries - 1
                    Dim p = TryCast(n.GetGeometryN(i), NetTopologySuite.Geometries.Polygon)
                    If p Is Nothing Then Continue For
                    For Each ring In {p.ExteriorRing}.Concat(p.InteriorRings)
                        If ring.NumPoints > 2 Then path.AddPolygon(ring.Coordinates.Select(Function(c) ToPixel(c.X, c.Y)).ToArray())
                    Next
                Next
            End If
            Return path
        End Function
    End Class

    ''' <summary>A layer the map can draw.</summary>
    Public Interface IDrawableLayer
        Sub Draw(ByVal g As Graphics, ByVal tr As MapToPixels, ByVal ext As IEnvelope, ByVal index As Integer)
    End Interface

    Public Module Renderer
        Private ReadOnly Palette As Color() = {Color.FromArgb(120, 190, 120), Color.FromArgb(110, 160, 220), Color.FromArgb(230, 170, 90),
                                               Color.FromArgb(200, 120, 180), Color.FromArgb(220, 210, 110), Color.FromArgb(140, 200, 200)}

        Public Function ColorOf(ByVal index As Integer) As Color
            Return Palette(index Mod Palette.Length)
        End Function

        Public Sub DrawGeometry(ByVal g As Graphics, ByVal tr As MapToPixels, ByVal geom As IGeometry, ByVal fill As Color)
            If geom.IsEmpty Then Return
            Using pen As New Pen(Color.Black, 1.5F)
                Select Case geom.Dimension
                    Case esriGeometryDimension.esriGeometry2Dimension
                        Using path = tr.PathOf(geom)
                            If fill.A > 0 Then
                                Using b As New SolidBrush(fill)
                                    g.FillPath(b, path)
                                End Using
                            End If
                            g.DrawPath(pen, path)
                        End Using
                    Case esriGeometryDimension.esriGeometry1Dimension
                        Dim n = NtsBridge.ToNts(geom)
                        Using lp As New Pen(If(fill.A > 0, Color.FromArgb(fill.R \ 2, fill.G \ 2, fill.B \ 2), Color.Black), 2.0F)
                            For i = 0 To n.NumGeometries - 1
                                Dim cs = n.GetGeometryN(i).Coordinates
                                If cs.Length > 1 Then g.DrawLines(lp, cs.Select(Function(c) tr.ToPixel(c.X, c.Y)).ToArray())
                            Next
                        End Using
                    Case Else
                        For Each c In NtsBridge.ToNts(geom).Coordinates
                            Dim p = tr.ToPixel(c.X, c.Y)
                            Using b As New SolidBrush(If(fill.A > 0, fill, Color.Black))
                                g.FillRectangle(b, p.X - 3, p.Y - 3, 6, 6)
                            End Using
                            g.DrawRectangle(pen, p.X - 3, p.Y - 3, 6, 6)
                        Next
                End Select
            End Using
        End Sub
    End Module

    Public Class FeatureLayer
        Implements IGeoFeatureLayer, IFeatureSelection, IDataset, IGeoDataset, IDrawableLayer

        Private m_class As IFeatureClass
        Private m_selection As ISelectionSet
        Private m_name As String

        Public Property Name As String Implements ILayer.Name, IDataset.BrowseName
            Get
                If m_name Is Nothing AndAlso m_class IsNot Nothing Then Return CType(m_class, IDataset).Name
                Return m_name
            End Get
            Set(ByVal value As String)
                m_name = value
            End Set
        End Property

        Public Property Visible As Boolean = True Implements ILayer.Visible

        Public ReadOnly Property AreaOfInterest As IEnvelope Implements ILayer.AreaOfInterest
            Get
                Return Extent
            End Get
        End Property

        ''' <summary>
        ''' Setting the layer's spatial reference is ignored in this stub, and the layer keeps
        ''' drawing in its class's own coordinates. In ArcObjects this projects the layer on the
        ''' fly.
        ''' </summary>
        Public WriteOnly Property SpatialReference As ISpatialReference Implements ILayer.SpatialReference
            Set(ByVal value As ISpatialReference)
            End Set
        End Property

        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass
            Get
                Return m_class
            End Get
            Set(ByVal value As IFeatureClass)
                m_class = value
                m_selection = Nothing
            End Set
        End Property

        Public Property SelectionSet As ISelectionSet Implements IFeatureSelection.SelectionSet
            Get
                If m_selection Is Nothing Then m_selection = m_class.Select(Nothing, esriSelectionType.esriSelectionTypeIDSet, esriSelectionOption.esriSelectionOptionEmpty, Nothing)
                Return m_selection
            End Get
            Set(ByVal value As ISelectionSet)
                m_selection = value
            End Set
        End Property

        Public Sub SelectFeatures(ByVal Filter As IQueryFilter, ByVal Method As esriSelectionResultEnum, ByVal justOne As Boolean) Implements IFeatureSelection.SelectFeatures
            Dim found = m_class.Select(Filter, esriSelectionType.esriSelectionTypeIDSet, If(justOne, esriSelectionOption.esriSelectionOptionOnlyOne, esriSelectionOption.esriSelectionOptionNormal), Nothing)
            If Method = esriSelectionResultEnum.esriSelectionResultNew Then SelectionSet = Nothing
            Dim ids = found.IDs
            Dim id = ids.Next()
            Do While id >= 0
                SelectionSet.Add(id)
                id = ids.Next()
            Loop
        End Sub

        Public Sub Clear() Implements IFeatureSelection.Clear
            m_selection = Nothing
        End Sub

        ''' <summary>Tells the listeners of the selection that it changed; no view here listens.</summary>
        Public Sub SelectionChanged() Implements IFeatureSelection.SelectionChanged
        End Sub

        ''' <summary>
        ''' Every feature that meets the view's envelope is drawn with a fixed outline and the
        ''' palette colour picked by the layer's position in the map. No renderer or symbology is
        ''' applied, unlike an ArcObjects feature layer, whose renderer picks each feature's symbol.
        ''' </summary>
        Public Sub Draw(ByVal g As Graphics, ByVal tr As MapToPixels, ByVal ext As IEnvelope, ByVal index As Integer) Implements IDrawableLayer.Draw
            Dim cur = m_class.Search(New SpatialFilter() With {.Geometry = ext, .SpatialRel = esriSpatialRelEnum.esriSpatialRelEnvelopeIntersects}, False)
            Dim f = cur.NextFeature()
            Do While f IsNot Nothing
                If f.Shape IsNot Nothing Then Renderer.DrawGeometry(g, tr, f.Shape, ColorOf(index))
                f = cur.NextFeature()
            Loop
        End Sub

        ' ---- the layer as its class's dataset
        Private ReadOnly Property ClassDataset As IDataset
            Get
                Return CType(m_class, IDataset)
            End Get
        End Property

        Private ReadOnly Property DatasetName As String Implements IDataset.Name
            Get
                Return ClassDataset.Name
            End Get
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return ClassDataset.Workspace
            End Get
        End Property

        Public ReadOnly Property FullName As IName Implements IDataset.FullName
            Get
                Return ClassDataset.FullName
            End Get
        End Property

        Public ReadOnly Property Subsets As IEnumDataset Implements IDataset.Subsets
            Get
                Return ClassDataset.Subsets
            End Get
        End Property

        Public Function CanDelete() As Boolean Implements IDataset.CanDelete
            Return False
        End Function

        Public Sub Delete() Implements IDataset.Delete
            Throw New NotSupportedException("Delete")
        End Sub

        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Return CType(m_class, IGeoDataset).Extent
            End Get
        End Property

        Private ReadOnly Property GeoSpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return CType(m_class, IGeoDataset).SpatialReference
            End Get
        End Property
    End Class

    Public Class FeatureLayerClass
        Inherits FeatureLayer
    End Class

    ''' <summary>A layer of a raster dataset; as an IDataset it is its dataset.</summary>
    Public Class RasterLayer
        Implements IRasterLayer, IGeoDataset, IDrawableLayer, IDataset

        Friend Dataset As IRasterDataset
        Private m_name As String

        Public Property Name As String Implements ILayer.Name
            Get
                If m_name Is Nothing AndAlso Dataset IsNot Nothing Then Return CType(Dataset, IDataset).Name
                Return m_name
            End Get
            Set(ByVal value As String)
                m_name = value
            End Set
        End Property

        Public Property Visible As Boolean = True Implements ILayer.Visible

        Public ReadOnly Property AreaOfInterest As IEnvelope Implements ILayer.AreaOfInterest
            Get
                Return Extent
            End Get
        End Property

        ''' <summary>
        ''' As with the feature layer, the value is dropped here, where ArcObjects would project the
        ''' raster layer on the fly.
        ''' </summary>
        Public WriteOnly Property SpatialReference As ISpatialReference Implements ILayer.SpatialReference
            Set(ByVal value As ISpatialReference)
            End Set
        End Property

        Public ReadOnly Property Raster As IRaster Implements IRasterLayer.Raster
            Get
                Return Dataset.CreateDefaultRaster()
            End Get
        End Property

        Public Sub CreateFromDataset(ByVal rasterDataset As IRasterDataset) Implements IRasterLayer.CreateFromDataset
            Dataset = rasterDataset
        End Sub

        Public Sub CreateFromFilePath(ByVal path As String)
            Dim ws = CType(New DataSourcesRaster.RasterWorkspaceFactory().OpenFromFile(System.IO.Path.GetDirectoryName(path), 0), DataSourcesRaster.IRasterWorkspace)
            Dataset = ws.OpenRasterDataset(System.IO.Path.GetFileName(path))
        End Sub

        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Return CType(Dataset, IGeoDataset).Extent
            End Get
        End Property

        Private ReadOnly Property GeoSpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return CType(Dataset, IGeoDataset).SpatialReference
            End Get
        End Property

        ''' <summary>
        ''' The ext argument is not used. The whole image is stretched over the dataset's extent
        ''' with nearest-neighbour sampling and no raster renderer, unlike ArcObjects, which draws a
        ''' raster layer through its renderer.
        ''' </summary>
        Public Sub Draw(ByVal g As Graphics, ByVal tr As MapToPixels, ByVal ext As IEnvelope, ByVal index As Integer) Implements IDrawableLayer.Draw
            Dim file = CType(Dataset, IRasterDatasetFile)
            Using img = file.ToImage()
                g.InterpolationMode = Drawing2D.InterpolationMode.NearestNeighbor
                g.DrawImage(img, tr.RectOf(Extent))
            End Using
        End Sub

        Private ReadOnly Property DS As IDataset
            Get
                Return CType(Dataset, IDataset)
            End Get
        End Property

        Private ReadOnly Property DatasetName As String Implements IDataset.Name
            Get
                Return DS.Name
            End Get
        End Property

        Private Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return DS.BrowseName
            End Get
            Set(ByVal value As String)
                DS.BrowseName = value
            End Set
        End Property

        Private ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return DS.Workspace
            End Get
        End Property

        Private ReadOnly Property FullName As IName Implements IDataset.FullName
            Get
                Return DS.FullName
            End Get
        End Property

        Private ReadOnly Property Subsets As IEnumDataset Implements IDataset.Subsets
            Get
                Return DS.Subsets
            End Get
        End Property

        Private Function CanDelete() As Boolean Implements IDataset.CanDelete
            Return DS.CanDelete()
        End Function

        Private Sub Delete() Implements IDataset.Delete
            DS.Delete()
        End Sub
    End Class

    Public Class RasterLayerClass
        Inherits RasterLayer
    End Class

    ' ---------------------------------------------------------------- graphic elements

    Public Interface ITextElement
        Property Text As String
        Property Symbol As ITextSymbol
    End Interface

    Public Interface IFillShapeElement
        Property Symbol As IFillSymbol
    End Interface

    Public Interface ILineElement
        Property Symbol As ILineSymbol
    End Interface

    Public Interface IGroupElement
        Sub AddElement(ByVal Element As IElement)
        ReadOnly Property Elements As IEnumElement
    End Interface

    Public Interface IEnumElement
        Sub Reset()
        Function [Next]() As IElement
    End Interface

    Public Class EnumElement
        Implements IEnumElement

        Private ReadOnly m_items As List(Of IElement)
        Private m_pos As Integer

        Public Sub New(ByVal items As IEnumerable(Of IElement))
            m_items = items.ToList()
        End Sub

        Public Sub Reset() Implements IEnumElement.Reset
            m_pos = 0
        End Sub

        Public Function NextElement() As IElement Implements IEnumElement.Next
            If m_pos >= m_items.Count Then Return Nothing
            m_pos += 1
            Return m_items(m_pos - 1)
        End Function
    End Class

    ''' <summary>A graphic element: a geometry, kept by reference, and a symbol.</summary>
    Public MustInherit Class ElementBase
        Implements IElement, IClone

        Public Overridable Property Geometry As IGeometry Implements IElement.Geometry

        Public Function Clone() As IClone Implements IClone.Clone
            Dim e = CType(MemberwiseClone(), ElementBase)
            If Geometry IsNot Nothing Then e.Geometry = CType(CType(Geometry, IClone).Clone(), IGeometry)
            CloneParts(e)
            Return e
        End Function

        Protected Overridable Sub CloneParts(ByVal copy As ElementBase)
        End Sub
    End Class

    Public Class TextElement
        Inherits ElementBase
        Implements ITextElement

        Public Property Text As String = "" Implements ITextElement.Text
        Public Property Symbol As ITextSymbol = New TextSymbol() Implements ITextElement.Symbol

        Protected Overrides Sub CloneParts(ByVal copy As ElementBase)
            CType(copy, TextElement).Symbol = CType(CType(Symbol, IClone).Clone(), ITextSymbol)
        End Sub
    End Class

    Public Class TextElementClass
        Inherits TextElement
    End Class

    Public Class FillShapeElement
        Inherits ElementBase
        Implements IFillShapeElement
        Public Property Symbol As IFillSymbol = New SimpleFillSymbol() Implements IFillShapeElement.Symbol
    End Class

    Public Class RectangleElement
        Inherits FillShapeElement
    End Class

    Public Class RectangleElementClass
        Inherits RectangleElement
    End Class

    Public Class PolygonElement
        Inherits FillShapeElement
    End Class

    Public Class PolygonElementClass
        Inherits PolygonElement
    End Class

    Public Class CircleElement
        Inherits FillShapeElement
    End Class

    Public Class CircleElementClass
        Inherits CircleElement
    End Class

    Public Class LineElement
        Inherits ElementBase
        Implements ILineElement
        Public Property Symbol As ILineSymbol = New SimpleLineSymbol() Implements ILineElement.Symbol
    End Class

    Public Class LineElementClass
        Inherits LineElement
    End Class

    ''' <summary>Elements drawn as one; its geometry is the bag of theirs.</summary>
    Public Class GroupElement
        Inherits ElementBase
        Implements IGroupElement

        Private ReadOnly m_elements As New List(Of IElement)

        Public Sub AddElement(ByVal Element As IElement) Implements IGroupElement.AddElement
            m_elements.Add(Element)
        End Sub

        Public ReadOnly Property Elements As IEnumElement Implements IGroupElement.Elements
            Get
                Return New EnumElement(m_elements)
            End Get
        End Property

        Public Overrides Property Geometry As IGeometry
            Get
                Dim bag As New GeometryBag()
                For Each e In m_elements
                    If e.Geometry IsNot Nothing Then bag.AddGeometry(e.Geometry)
                Next
                Return bag
            End Get
            Set(ByVal value As IGeometry)
            End Set
        End Property
    End Class

    Public Class GroupElementClass
        Inherits GroupElement
    End Class

    ' ---------------------------------------------------------------- annotation

    Public Interface IAnnotationFeature
        Property Annotation As IElement
    End Interface

    ''' <summary>A row of an annotation class: its text element sits in the Element field, and its shape is the text's outline.</summary>
    Public Class AnnotationFeature
        Inherits Feature
        Implements IAnnotationFeature

        Friend Sub New(ByVal owner As FeatureClass)
            MyBase.New(owner)
        End Sub

        Private Function Index(ByVal name As String) As Integer
            Return Owner.m_fields.FindField(name)
        End Function

        Public Property Annotation As IElement Implements IAnnotationFeature.Annotation
            Get
                Dim i = Index("Element")
                If i < 0 OrElse TypeOf Values(i) Is DBNull Then Return Nothing
                Return CType(Values(i), IElement)
            End Get
            Set(ByVal value As IElement)
                Values(Index("Element")) = value
                BeforeStore()
            End Set
        End Property

        Friend Overrides Sub BeforeStore()
            Dim el = Annotation
            If el Is Nothing OrElse el.Geometry Is Nothing OrElse el.Geometry.IsEmpty Then Return
            Shape = Outline(el)
            Dim t = TryCast(el, ITextElement), i = Index("TextString")
            If t IsNot Nothing AndAlso i >= 0 Then Values(i) = t.Text
        End Sub

        ''' <summary>A text at a point covers its size (at the class's reference scale) high and its length wide.</summary>
        Private Function Outline(ByVal el As IElement) As IGeometry
            Dim g = el.Geometry, box As New Polygon() With {.SpatialReference = g.SpatialReference}
            Dim t = TryCast(el, ITextElement), p = TryCast(g, IPoint)
            If p IsNot Nothing AndAlso t IsNot Nothing Then
                Dim anno = TryCast(Owner.Extension, IAnnoClass)
                Dim h = t.Symbol.Size / 72 * 0.0254 * If(anno Is Nothing OrElse anno.ReferenceScale <= 0, 1, anno.ReferenceScale)
                box.SetRectangle(New Envelope() With {.XMin = p.X, .YMin = p.Y, .XMax = p.X + h * Math.Max(1, t.Text.Length), .YMax = p.Y + h})
            Else
                box.SetRectangle(g.Envelope)
            End If
            Return box
        End Function
    End Class

    Public Interface IAnnoClass
        ReadOnly Property ReferenceScale As Double
        ReadOnly Property ReferenceScaleUnits As esriUnits
        ReadOnly Property SymbolCollection As ISymbolCollection
    End Interface

    ''' <summary>Declared by the SDE writer, which calls none of it.</summary>
    Public Interface IAnnoClassAdmin
    End Interface

    ''' <summary>An annotation class's extension: its reference scale and symbols.</summary>
    Public Class AnnoClass
        Implements IAnnoClass, IAnnoClassAdmin
        Public Property ReferenceScale As Double Implements IAnnoClass.ReferenceScale
        Public Property ReferenceScaleUnits As esriUnits Implements IAnnoClass.ReferenceScaleUnits
        Public Property SymbolCollection As ISymbolCollection Implements IAnnoClass.SymbolCollection
    End Class

    ''' <summary>The required fields of an annotation class and its class ids.</summary>
    Public Class AnnotationFeatureClassDescription
        Implements IObjectClassDescription, IFeatureClassDescription

        Public ReadOnly Property RequiredFields As IFields Implements IObjectClassDescription.RequiredFields
            Get
                Dim fs As New Fields()
                fs.AddField(New Field() With {.Name = "OBJECTID", .Type = esriFieldType.esriFieldTypeOID})
                fs.AddField(New Field() With {.Name = "SHAPE", .Type = esriFieldType.esriFieldTypeGeometry, .GeometryDef = New GeometryDef() With {.GeometryType = esriGeometryType.esriGeometryPolygon}})
                For Each n In {"FeatureID", "ZOrder", "AnnotationClassID", "SymbolID"}
                    fs.AddField(New Field() With {.Name = n, .Type = esriFieldType.esriFieldTypeInteger})
                Next
                fs.AddField(New Field() With {.Name = "Status", .Type = esriFieldType.esriFieldTypeSmallInteger})
                fs.AddField(New Field() With {.Name = "TextString", .Type = esriFieldType.esriFieldTypeString, .Length_2 = 255})
                fs.AddField(New Field() With {.Name = "Element", .Type = esriFieldType.esriFieldTypeBlob})
                Return fs
            End Get
        End Property

        Public ReadOnly Property InstanceCLSID As UID Implements IObjectClassDescription.InstanceCLSID
            Get
                Return New UID() With {.Value = "esriCarto.AnnotationFeature"}
            End Get
        End Property

        Public ReadOnly Property ClassExtensionCLSID As UID Implements IObjectClassDescription.ClassExtensionCLSID
            Get
                Return New UID() With {.Value = "esriCarto.AnnotationFeatureClassExtension"}
            End Get
        End Property
    End Class

    Public Class AnnotationFeatureClassDescriptionClass
        Inherits AnnotationFeatureClassDescription
    End Class

    ''' <summary>The layer of an annotation class.</summary>
    Public Class FDOGraphicsLayer
        Inherits FeatureLayer
    End Class

    Public Class FDOGraphicsLayerClass
        Inherits FDOGraphicsLayer
    End Class

    Public Interface IGraphicsLayerScale
        Property ReferenceScale As Double
        Property Units As esriUnits
    End Interface

    Public Class GraphicsLayerScale
        Implements IGraphicsLayerScale
        Public Property ReferenceScale As Double Implements IGraphicsLayerScale.ReferenceScale
        Public Property Units As esriUnits Implements IGraphicsLayerScale.Units
    End Class

    Public Class GraphicsLayerScaleClass
        Inherits GraphicsLayerScale
    End Class

    Public Interface IAnnotationExpressionEngine
    End Interface

    ''' <summary>The VBScript label expression engine; nothing here evaluates expressions.</summary>
    Public Class AnnotationVBScriptEngine
        Implements IAnnotationExpressionEngine
    End Class

    Public Class AnnotationVBScriptEngineClass
        Inherits AnnotationVBScriptEngine
    End Class

    Public Interface IAnnotateLayerProperties
        Property FeatureLinked As Boolean
        Property AddUnplacedToGraphicsContainer As Boolean
        Property CreateUnplacedElements As Boolean
        Property DisplayAnnotation As Boolean
        Property UseOutput As Boolean
    End Interface

    Public Interface ILabelEngineLayerProperties
        Property ExpressionParser As IAnnotationExpressionEngine
        Property Expression As String
        Property IsExpressionSimple As Boolean
        Property Offset As Double
        Property SymbolID As Integer
        Property Symbol As ITextSymbol
    End Interface

    Public Interface IAnnotateLayerTransformationProperties
        Property ReferenceScale As Double
        Property Units As esriUnits
        Property ScaleRatio As Double
    End Interface

    Public Class LabelEngineLayerProperties
        Implements IAnnotateLayerProperties, ILabelEngineLayerProperties, IAnnotateLayerTransformationProperties
        Public Property FeatureLinked As Boolean Implements IAnnotateLayerProperties.FeatureLinked
        Public Property AddUnplacedToGraphicsContainer As Boolean Implements IAnnotateLayerProperties.AddUnplacedToGraphicsContainer
        Public Property CreateUnplacedElements As Boolean Implements IAnnotateLayerProperties.CreateUnplacedElements
        Public Property DisplayAnnotation As Boolean Implements IAnnotateLayerProperties.DisplayAnnotation
        Public Property UseOutput As Boolean Implements IAnnotateLayerProperties.UseOutput
        Public Property ExpressionParser As IAnnotationExpressionEngine Implements ILabelEngineLayerProperties.ExpressionParser
        Public Property Expression As String = "" Implements ILabelEngineLayerProperties.Expression
        Public Property IsExpressionSimple As Boolean Implements ILabelEngineLayerProperties.IsExpressionSimple
        Public Property Offset As Double Implements ILabelEngineLayerProperties.Offset
        Public Property SymbolID As Integer Implements ILabelEngineLayerProperties.SymbolID
        Public Property Symbol As ITextSymbol Implements ILabelEngineLayerProperties.Symbol
        Public Property ReferenceScale As Double Implements IAnnotateLayerTransformationProperties.ReferenceScale
        Public Property Units As esriUnits Implements IAnnotateLayerTransformationProperties.Units
        Public Property ScaleRatio As Double = 1 Implements IAnnotateLayerTransformationProperties.ScaleRatio
    End Class

    Public Class LabelEngineLayerPropertiesClass
        Inherits LabelEngineLayerProperties
    End Class

    Public Interface IAnnotateLayerPropertiesCollection
        Sub Add(ByVal Item As IAnnotateLayerProperties)
    End Interface

    Public Class AnnotateLayerPropertiesCollection
        Implements IAnnotateLayerPropertiesCollection
        Private ReadOnly m_items As New List(Of IAnnotateLayerProperties)

        Public Sub Add(ByVal Item As IAnnotateLayerProperties) Implements IAnnotateLayerPropertiesCollection.Add
            m_items.Add(Item)
        End Sub
    End Class

    Public Class AnnotateLayerPropertiesCollectionClass
        Inherits AnnotateLayerPropertiesCollection
    End Class

End Namespace
