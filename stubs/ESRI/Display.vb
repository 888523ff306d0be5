' Stand-in for ESRI.ArcGIS.Display (ArcObjects): the screen display with a fixed device frame,
' its transformation, symbols, colours, and the rubber bands, which return what the user
' dragged on the map (the host's --track) in map coordinates.
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Display

    Public Structure tagRECT
        Public left As Integer
        Public top As Integer
        Public right As Integer
        Public bottom As Integer
    End Structure

    ''' <summary>Device contexts: a handle names the bitmap that an exporter draws into.</summary>
    Public Module DrawingSurfaces
        Private ReadOnly m_surfaces As New Dictionary(Of Integer, System.Drawing.Bitmap)
        Private m_next As Integer = 100

        Public Function Register(ByVal bmp As System.Drawing.Bitmap) As Integer
            SyncLock m_surfaces
                m_next += 1
                m_surfaces(m_next) = bmp
                Return m_next
            End SyncLock
        End Function

        Public Function Lookup(ByVal hDC As Long) As System.Drawing.Bitmap
            Dim bmp As System.Drawing.Bitmap = Nothing
            SyncLock m_surfaces
                m_surfaces.TryGetValue(CInt(hDC), bmp)
            End SyncLock
            Return bmp
        End Function

        Public Sub Release(ByVal hDC As Long)
            SyncLock m_surfaces
                m_surfaces.Remove(CInt(hDC))
            End SyncLock
        End Sub
    End Module

    Public Interface IDisplayTransformation
        Property DeviceFrame As tagRECT
        Property VisibleBounds As IEnvelope
        Property Resolution As Double
        Property SpatialReference As ISpatialReference
        Function FromPoints(ByVal points As Double) As Double
        Sub FromMapPoint(ByVal mapPoint As IPoint, ByRef X As Integer, ByRef Y As Integer)
    End Interface

    Public Class DisplayTransformation
        Implements IDisplayTransformation

        Private m_frame As tagRECT
        Private m_visible As IEnvelope = New Envelope()

        ''' <summary>
        ''' The device frame is fixed at 800 by 600 pixels until DeviceFrame is set, whereas in
        ''' ArcObjects it follows the window the display draws into.
        ''' </summary>
        Public Sub New()
            m_frame.right = 800
            m_frame.bottom = 600
        End Sub

        Public Property DeviceFrame As tagRECT Implements IDisplayTransformation.DeviceFrame
            Get
                Return m_frame
            End Get
            Set(ByVal value As tagRECT)
                m_frame = value
            End Set
        End Property

        ''' <summary>The shown extent: the asked extent widened to the frame's aspect.</summary>
        Public Property VisibleBounds As IEnvelope Implements IDisplayTransformation.VisibleBounds
            Get
                Return CType(CType(m_visible, esriSystem.IClone).Clone(), IEnvelope)
            End Get
            Set(ByVal value As IEnvelope)
                Dim e = CType(CType(value, esriSystem.IClone).Clone(), IEnvelope)
                If Not e.IsEmpty Then
                    Dim fw = m_frame.right - m_frame.left, fh = m_frame.bottom - m_frame.top
                    Dim w = Math.Max(e.Width, 0.000001), h = Math.Max(e.Height, 0.000001)
                    If w / h > fw / fh Then h = w * fh / fw Else w = h * fw / fh
                    Dim cx = (e.XMin + e.XMax) / 2, cy = (e.YMin + e.YMax) / 2
                    e.PutCoords(cx - w / 2, cy - h / 2, cx + w / 2, cy + h / 2)
                End If
                m_visible = e
            End Set
        End Property

        Public Property Resolution As Double = 96 Implements IDisplayTransformation.Resolution
        Public Property SpatialReference As ISpatialReference Implements IDisplayTransformation.SpatialReference

        ''' <summary>A length in printer's points (1/72 inch) on the screen, in map units.</summary>
        Public Function FromPoints(ByVal points As Double) As Double Implements IDisplayTransformation.FromPoints
            Return points / 72 * Resolution * m_visible.Width / (m_frame.right - m_frame.left)
        End Function

        Public Sub FromMapPoint(ByVal mapPoint As IPoint, ByRef X As Integer, ByRef Y As Integer) Implements IDisplayTransformation.FromMapPoint
            Dim e = m_visible
            X = CInt(m_frame.left + (mapPoint.X - e.XMin) / e.Width * (m_frame.right - m_frame.left))
            Y = CInt(m_frame.top + (e.YMax - mapPoint.Y) / e.Height * (m_frame.bottom - m_frame.top))
        End Sub
    End Class

    Public Interface IDisplay
        ReadOnly Property DisplayTransformation As IDisplayTransformation
    End Interface

    Public Interface IScreenDisplay
        Inherits IDisplay
    End Interface

    ''' <summary>The map's screen. Track holds what the user drags, in map coordinates.</summary>
    Public Class ScreenDisplay
        Implements IScreenDisplay

        Private ReadOnly m_trans As New DisplayTransformation()

        ''' <summary>The vertices the user dragged on the map (the host's --track).</summary>
        Public Property Track As New List(Of IPoint)

        Public ReadOnly Property DisplayTransformation As IDisplayTransformation Implements IDisplay.DisplayTransformation
            Get
                Return m_trans
            End Get
        End Property
    End Class

    Public Interface IRubberBand
        Function TrackNew(ByVal ScreenDisplay As IScreenDisplay, ByVal symbol As ISymbol) As IGeometry
    End Interface

    ''' <summary>The rubber bands return the host's track from the screen display.</summary>
    Public MustInherit Class RubberBandBase
        Implements IRubberBand

        ''' <summary>
        ''' Nothing is drawn and nothing waits for the mouse here. ArcObjects lets the user drag the
        ''' shape on the screen, but this stub builds it at once from the display's Track points and
        ''' ignores the symbol. The display passed in has to be this stub's ScreenDisplay, because
        ''' the cast fails for any other IScreenDisplay.
        ''' </summary>
        Public Function TrackNew(ByVal ScreenDisplay As IScreenDisplay, ByVal symbol As ISymbol) As IGeometry Implements IRubberBand.TrackNew
            Dim sd = CType(ScreenDisplay, ScreenDisplay)
            Dim g = Build(sd.Track)
            g.SpatialReference = ScreenDisplay.DisplayTransformation.SpatialReference
            Return g
        End Function

        Protected MustOverride Function Build(ByVal pts As List(Of IPoint)) As IGeometry
    End Class

    Public Class RubberEnvelope
        Inherits RubberBandBase

        Protected Overrides Function Build(ByVal pts As List(Of IPoint)) As IGeometry
            Dim e As New Envelope()
            If pts.Count >= 2 Then e.PutCoords(pts(0).X, pts(0).Y, pts(1).X, pts(1).Y)
            Return e
        End Function
    End Class

    Public Class RubberEnvelopeClass
        Inherits RubberEnvelope
    End Class

    Public Class RubberPolygon
        Inherits RubberBandBase

        Protected Overrides Function Build(ByVal pts As List(Of IPoint)) As IGeometry
            Dim pg As New Polygon()
            For Each p In pts
                pg.AddPoint(p)
            Next
            pg.Close()
            Return pg
        End Function
    End Class

    Public Class RubberPolygonClass
        Inherits RubberPolygon
    End Class

    Public Class RubberLine
        Inherits RubberBandBase

        Protected Overrides Function Build(ByVal pts As List(Of IPoint)) As IGeometry
            Dim pl As New Polyline()
            For Each p In pts
                pl.AddPoint(p)
            Next
            Return pl
        End Function
    End Class

    Public Class RubberLineClass
        Inherits RubberLine
    End Class

    Public Class RubberPoint
        Inherits RubberBandBase

        Protected Overrides Function Build(ByVal pts As List(Of IPoint)) As IGeometry
            If pts.Count = 0 Then Return New Point()
            Return New Point(pts(0).X, pts(0).Y)
        End Function
    End Class

    Public Class RubberPointClass
        Inherits RubberPoint
    End Class

    ''' <summary>A circle about the first point, through the second.</summary>
    Public Class RubberCircle
        Inherits RubberBandBase

        Protected Overrides Function Build(ByVal pts As List(Of IPoint)) As IGeometry
            Dim arc As New CircularArc()
            If pts.Count < 2 Then Return arc
            arc.ConstructCircle(pts(0), Math.Sqrt((pts(1).X - pts(0).X) ^ 2 + (pts(1).Y - pts(0).Y) ^ 2), True)
            Return arc
        End Function
    End Class

    Public Class RubberCircleClass
        Inherits RubberCircle
    End Class

    Public Interface IColor
    End Interface

    Public Interface IRgbColor
        Inherits IColor
    End Interface

    Public Class RgbColor
        Implements IRgbColor

        ' ArcObjects keeps the colour as 0x00BBGGRR.
        Public Property RGB As Integer
        Public Property UseWindowsDithering As Boolean = True

        Public Property Red As Integer
            Get
                Return RGB And &HFF
            End Get
            Set(ByVal value As Integer)
                RGB = (RGB And &HFFFF00) Or (value And &HFF)
            End Set
        End Property

        Public Property Green As Integer
            Get
                Return (RGB >> 8) And &HFF
            End Get
            Set(ByVal value As Integer)
                RGB = (RGB And &HFF00FF) Or ((value And &HFF) << 8)
            End Set
        End Property

        Public Property Blue As Integer
            Get
                Return (RGB >> 16) And &HFF
            End Get
            Set(ByVal value As Integer)
                RGB = (RGB And &HFFFF) Or ((value And &HFF) << 16)
            End Set
        End Property
    End Class

    Public Class RgbColorClass
        Inherits RgbColor
    End Class

    Public Interface ISymbol
    End Interface

    Public Interface ILineSymbol
        Inherits ISymbol
    End Interface

    Public Interface ISimpleLineSymbol
        Inherits ILineSymbol
    End Interface

    Public Class SimpleLineSymbol
        Implements ISimpleLineSymbol
    End Class

    Public Class SimpleLineSymbolClass
        Inherits SimpleLineSymbol
    End Class

    Public Interface IFillSymbol
        Inherits ISymbol
        Property Outline As ILineSymbol
    End Interface

    Public Interface ISimpleFillSymbol
        Inherits IFillSymbol
    End Interface

    Public Class SimpleFillSymbol
        Implements ISimpleFillSymbol
        Public Property Outline As ILineSymbol = New SimpleLineSymbol() Implements IFillSymbol.Outline
    End Class

    Public Class SimpleFillSymbolClass
        Inherits SimpleFillSymbol
    End Class

    Public Interface IOutputRasterSettings
        Property ResampleRatio As Integer
    End Interface

    Public Interface ITextSymbol
        Inherits ISymbol
        Property Font As stdole.IFontDisp
        Property Size As Double
        Property Angle As Double
    End Interface

    Public Class TextSymbol
        Implements ITextSymbol, esriSystem.IClone
        Private m_font As stdole.IFontDisp = New stdole.StdFont()

        Public Property Font As stdole.IFontDisp Implements ITextSymbol.Font
            Get
                Return m_font
            End Get
            Set(ByVal value As stdole.IFontDisp)
                m_font = value
            End Set
        End Property

        ''' <summary>The symbol's size is its font's size.</summary>
        Public Property Size As Double Implements ITextSymbol.Size
            Get
                Return CDbl(m_font.Size)
            End Get
            Set(ByVal value As Double)
                m_font.Size = CDec(value)
            End Set
        End Property

        Public Property Color As IColor = New RgbColor()
        Public Property Angle As Double Implements ITextSymbol.Angle

        Public Function Clone() As esriSystem.IClone Implements esriSystem.IClone.Clone
            Dim t = CType(MemberwiseClone(), TextSymbol)
            t.m_font = New stdole.StdFont() With {.Name = m_font.Name, .Size = m_font.Size}
            Return t
        End Function
    End Class

    Public Class TextSymbolClass
        Inherits TextSymbol
    End Class

    Public Interface ISymbolCollection
        ReadOnly Property Symbol(ByVal ID As Integer) As ISymbol
    End Interface

    Public Interface ISymbolCollection2
        Inherits ISymbolCollection
    End Interface

    Public Class SymbolCollection
        Implements ISymbolCollection2
        Private ReadOnly m_symbols As New Dictionary(Of Integer, ISymbol)

        ''' <summary>
        ''' Nothing can be put into this collection, so Symbol gives Nothing for every ID, whereas
        ''' an ArcObjects symbol collection can be filled with symbols by ID.
        ''' </summary>
        Public ReadOnly Property Symbol(ByVal ID As Integer) As ISymbol Implements ISymbolCollection.Symbol
            Get
                Dim s As ISymbol = Nothing
                m_symbols.TryGetValue(ID, s)
                Return s
            End Get
        End Property
    End Class

    Public Class SymbolCollectionClass
        Inherits SymbolCollection
    End Class

End Namespace
