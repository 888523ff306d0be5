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
        Property Bounds As IEnvelope
        Property Resolution As Double
        Property SpatialReference As ISpatialReference
        Function ToMapPoint(ByVal X As Integer, ByVal Y As Integer) As IPoint
        Function FromPoints(ByVal points As Double) As Double
        Sub FromMapPoint(ByVal mapPoint As IPoint, ByRef X As Integer, ByRef Y As Integer)
    End Interface

    Public Class DisplayTransformation
        Implements IDisplayTransformation

        Private m_frame As tagRECT
        Private m_visible As IEnvelope = New Envelope()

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

        Public Property Bounds As IEnvelope Implements IDisplayTransformation.Bounds
        Public Property Resolution As Double = 96 Implements IDisplayTransformation.Resolution
        Public Property SpatialReference As ISpatialReference Implements IDisplayTransformation.SpatialReference

        ''' <summary>A length in printer's points (1/72 inch) on the screen, in map units.</summary>
        Public Function FromPoints(ByVal points As Double) As Double Implements IDisplayTransformation.FromPoints
            Return points / 72 * Resolution * m_visible.Width / (m_frame.right - m_frame.left)
        End Function

        Public Function ToMapPoint(ByVal X As Integer, ByVal Y As Integer) As IPoint Implements IDisplayTransformation.ToMapPoint
            Dim e = m_visible
            Dim px = e.XMin + (X - m_frame.left) * e.Width / (m_frame.right - m_frame.left)
            Dim py = e.YMax - (Y - m_frame.top) * e.Height / (m_frame.bottom - m_frame.top)
            Return New Point(px, py) With {.SpatialReference = SpatialReference}
        End Function

        Public Sub FromMapPoint(ByVal mapPoint As IPoint, ByRef X As Integer, ByRef Y As Integer) Implements IDisplayTransformation.FromMapPoint
            Dim e = m_visible
            X = CInt(m_frame.left + (mapPoint.X - e.XMin) / e.Width * (m_frame.right - m_frame.left))
            Y = CInt(m_frame.top + (e.YMax - mapPoint.Y) / e.Height * (m_frame.bottom - m_frame.top))
        End Sub
    End Class

    Public Interface IDisplay
        ReadOnly Property DisplayTransformation As IDisplayTransformation
        Sub StartDrawing(ByVal hDC As Integer, ByVal cacheID As Short)
        Sub FinishDrawing()
        Sub SetSymbol(ByVal sym As ISymbol)
        Sub DrawPolygon(ByVal polygon As IGeometry)
        Sub DrawPolyline(ByVal polyline As IGeometry)
        Sub DrawPoint(ByVal point As IGeometry)
        Sub DrawRectangle(ByVal rectangle As IEnvelope)
    End Interface

    Public Interface IScreenDisplay
        Inherits IDisplay
        ReadOnly Property hWnd As Integer
        Sub Invalidate(ByVal rect As IEnvelope, ByVal [erase] As Boolean, ByVal cacheIndex As Short)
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

        Public ReadOnly Property hWnd As Integer Implements IScreenDisplay.hWnd
            Get
                Return 0
            End Get
        End Property

        Public Sub StartDrawing(ByVal hDC As Integer, ByVal cacheID As Short) Implements IDisplay.StartDrawing
        End Sub

        Public Sub FinishDrawing() Implements IDisplay.FinishDrawing
        End Sub

        Public Sub SetSymbol(ByVal sym As ISymbol) Implements IDisplay.SetSymbol
        End Sub

        ' The screen itself is not drawn: the map is only drawn through IActiveView.Output.
        Public Sub DrawPolygon(ByVal polygon As IGeometry) Implements IDisplay.DrawPolygon
        End Sub

        Public Sub DrawPolyline(ByVal polyline As IGeometry) Implements IDisplay.DrawPolyline
        End Sub

        Public Sub DrawPoint(ByVal point As IGeometry) Implements IDisplay.DrawPoint
        End Sub

        Public Sub DrawRectangle(ByVal rectangle As IEnvelope) Implements IDisplay.DrawRectangle
        End Sub

        Public Sub Invalidate(ByVal rect As IEnvelope, ByVal [erase] As Boolean, ByVal cacheIndex As Short) Implements IScreenDisplay.Invalidate
        End Sub
    End Class

    Public Interface IRubberBand
        Function TrackNew(ByVal ScreenDisplay As IScreenDisplay, ByVal symbol As ISymbol) As IGeometry
    End Interface

    ''' <summary>The rubber bands return the host's track from the screen display.</summary>
    Public MustInherit Class RubberBandBase
        Implements IRubberBand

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

    Public Class RubberPoint
        Inherits RubberBandBase

        Protected Overrides Function Build(ByVal pts As List(Of IPoint)) As IGeometry
            If pts.Count = 0 Then Return New Point()
            Return New Point(pts(0).X, pts(0).Y)
        End Function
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

    Public Interface IColor
        Property RGB As Integer
        Property UseWindowsDithering As Boolean
    End Interface

    Public Interface IRgbColor
        Inherits IColor
        Property Red As Integer
        Property Green As Integer
        Property Blue As Integer
    End Interface

    Public Class RgbColor
        Implements IRgbColor

        ' ArcObjects keeps the colour as 0x00BBGGRR.
        Public Property RGB As Integer Implements IColor.RGB
        Public Property UseWindowsDithering As Boolean = True Implements IColor.UseWindowsDithering

        Public Property Red As Integer Implements IRgbColor.Red
            Get
                Return RGB And &HFF
            End Get
            Set(ByVal value As Integer)
                RGB = (RGB And &HFFFF00) Or (value And &HFF)
            End Set
        End Property

        Public Property Green As Integer Implements IRgbColor.Green
            Get
                Return (RGB >> 8) And &HFF
            End Get
            Set(ByVal value As Integer)
                RGB = (RGB And &HFF00FF) Or ((value And &HFF) << 8)
            End Set
        End Property

        Public Property Blue As Integer Implements IRgbColor.Blue
            Get
                Return (RGB >> 16) And &HFF
            End Get
            Set(ByVal value As Integer)
                RGB = (RGB And &HFFFF) Or ((value And &HFF) << 16)
            End Set
        End Property

        Friend Function ToColor() As System.Drawing.Color
            Return System.Drawing.Color.FromArgb(Red, Green, Blue)
        End Function
    End Class

    Public Class RgbColorClass
        Inherits RgbColor
    End Class

    Public Interface ISymbol
    End Interface

    Public Enum esriSimpleFillStyle
        esriSFSSolid = 0
        esriSFSNull = 1
        esriSFSHollow = 1
        esriSFSHorizontal = 2
        esriSFSVertical = 3
        esriSFSForwardDiagonal = 4
        esriSFSBackwardDiagonal = 5
        esriSFSCross = 6
        esriSFSDiagonalCross = 7
    End Enum

    Public Enum esriSimpleLineStyle
        esriSLSSolid = 0
        esriSLSDash = 1
        esriSLSDot = 2
        esriSLSDashDot = 3
        esriSLSDashDotDot = 4
        esriSLSNull = 5
        esriSLSInsideFrame = 6
    End Enum

    Public Interface ILineSymbol
        Inherits ISymbol
        Property Color As IColor
        Property Width As Double
    End Interface

    Public Interface ISimpleLineSymbol
        Inherits ILineSymbol
        Property Style As esriSimpleLineStyle
    End Interface

    Public Class SimpleLineSymbol
        Implements ISimpleLineSymbol
        Public Property Color As IColor = New RgbColor() Implements ILineSymbol.Color
        Public Property Width As Double = 1 Implements ILineSymbol.Width
        Public Property Style As esriSimpleLineStyle Implements ISimpleLineSymbol.Style
    End Class

    Public Interface IFillSymbol
        Inherits ISymbol
        Property Color As IColor
        Property Outline As ILineSymbol
    End Interface

    Public Interface ISimpleFillSymbol
        Inherits IFillSymbol
        Property Style As esriSimpleFillStyle
    End Interface

    Public Class SimpleFillSymbol
        Implements ISimpleFillSymbol
        Public Property Color As IColor = New RgbColor() Implements IFillSymbol.Color
        Public Property Outline As ILineSymbol = New SimpleLineSymbol() Implements IFillSymbol.Outline
        Public Property Style As esriSimpleFillStyle Implements ISimpleFillSymbol.Style
    End Class

    Public Interface IMarkerSymbol
        Inherits ISymbol
        Property Color As IColor
        Property Size As Double
    End Interface

    Public Class SimpleMarkerSymbol
        Implements IMarkerSymbol
        Public Property Color As IColor = New RgbColor() Implements IMarkerSymbol.Color
        Public Property Size As Double = 4 Implements IMarkerSymbol.Size
    End Class

    Public Interface IOutputRasterSettings
        Property ResampleRatio As Integer
    End Interface

    Public Interface ITextSymbol
        Inherits ISymbol
        Property Font As stdole.IFontDisp
        Property Size As Double
        Property Color As IColor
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

        Public Property Color As IColor = New RgbColor() Implements ITextSymbol.Color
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
        Sub [Set](ByVal ID As Integer, ByVal sym As ISymbol)
    End Interface

    Public Interface ISymbolCollection2
        Inherits ISymbolCollection
    End Interface

    Public Class SymbolCollection
        Implements ISymbolCollection2
        Private ReadOnly m_symbols As New Dictionary(Of Integer, ISymbol)

        Public ReadOnly Property Symbol(ByVal ID As Integer) As ISymbol Implements ISymbolCollection.Symbol
            Get
                Dim s As ISymbol = Nothing
                m_symbols.TryGetValue(ID, s)
                Return s
            End Get
        End Property

        Public Sub [Set](ByVal ID As Integer, ByVal sym As ISymbol) Implements ISymbolCollection.Set
            m_symbols(ID) = sym
        End Sub
    End Class

End Namespace
