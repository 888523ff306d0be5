' Stand-in for ESRI.ArcGIS.Output (ArcObjects): the exporters. StartExporting hands out a device
' context naming a bitmap of the pixel bounds; IActiveView.Output draws the map into it, and
' FinishExporting writes the file (and the world file when asked).
Imports System.Drawing
Imports System.Drawing.Imaging
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Output

    Public Enum esriExportImageType
        esriExportImageTypeTrueColor = 0
        esriExportImageTypeIndexed = 1
        esriExportImageTypeGrayscale = 2
        esriExportImageType1BitMonochromeMask = 3
        esriExportImageType1BitMonochromeThreshold = 4
        esriExportImageTypeBlackMask = 5
        esriExportImageTypeBlackWhite = 6
        esriExportImageTypePseudoColor = 7
        esriExportImageTypeBiLevelMask = 8
        esriExportImageTypeBiLevelThreshold = 9
    End Enum

    Public Interface IExport
        Property ExportFileName As String
        Property Resolution As Double
        Property PixelBounds As IEnvelope
        ReadOnly Property Name As String
        ReadOnly Property Filter As String
        Function StartExporting() As Integer
        Sub FinishExporting()
        Sub Cleanup()
    End Interface

    Public Interface IExportImage
        Property ImageType As esriExportImageType
        Property Width As Integer
        Property Height As Integer
    End Interface

    Public Interface IWorldFileSettings
        Property MapExtent As IEnvelope
        Property OutputWorldFile As Boolean
    End Interface

    ''' <summary>What every exporter shares: the bitmap of the pixel bounds that Output draws into.</summary>
    Public MustInherit Class ExportBase
        Implements IExport, IOutputRasterSettings

        Protected m_bitmap As Bitmap
        Protected m_hDC As Integer

        Public Property ExportFileName As String Implements IExport.ExportFileName
        Public Property Resolution As Double = 96 Implements IExport.Resolution
        Public Property PixelBounds As IEnvelope Implements IExport.PixelBounds
        Public Property ResampleRatio As Integer = 1 Implements IOutputRasterSettings.ResampleRatio
        Public MustOverride ReadOnly Property Name As String Implements IExport.Name
        Public MustOverride ReadOnly Property Filter As String Implements IExport.Filter

        Public Function StartExporting() As Integer Implements IExport.StartExporting
            Dim w = Math.Max(1, CInt(Math.Round(PixelBounds.Width))), h = Math.Max(1, CInt(Math.Round(PixelBounds.Height)))
            m_bitmap = New Bitmap(w, h, PixelFormat.Format32bppArgb)
            m_bitmap.SetResolution(CSng(Resolution), CSng(Resolution))
            Using g = Graphics.FromImage(m_bitmap)
                g.Clear(Color.White)
            End Using
            m_hDC = DrawingSurfaces.Register(m_bitmap)
            Return m_hDC
        End Function

        Public Sub FinishExporting() Implements IExport.FinishExporting
            WriteFile(ExportFileName)
        End Sub

        Protected MustOverride Sub WriteFile(ByVal path As String)

        Public Sub Cleanup() Implements IExport.Cleanup
            DrawingSurfaces.Release(m_hDC)
            If m_bitmap IsNot Nothing Then m_bitmap.Dispose()
            m_bitmap = Nothing
        End Sub
    End Class

    ''' <summary>The raster formats: the bitmap in the chosen image type, and a world file.</summary>
    Public MustInherit Class ExportImageBase
        Inherits ExportBase
        Implements IExportImage, IWorldFileSettings

        Public Property ImageType As esriExportImageType = esriExportImageType.esriExportImageTypeTrueColor Implements IExportImage.ImageType
        Public Property MapExtent As IEnvelope Implements IWorldFileSettings.MapExtent
        Public Property OutputWorldFile As Boolean Implements IWorldFileSettings.OutputWorldFile

        Public Property Width As Integer Implements IExportImage.Width
            Get
                Return CInt(PixelBounds.Width)
            End Get
            Set(ByVal value As Integer)
            End Set
        End Property

        Public Property Height As Integer Implements IExportImage.Height
            Get
                Return CInt(PixelBounds.Height)
            End Get
            Set(ByVal value As Integer)
            End Set
        End Property

        Protected MustOverride ReadOnly Property Format As ImageFormat

        Protected Overrides Sub WriteFile(ByVal path As String)
            Using img = Reduced()
                img.Save(path, Format)
            End Using
            If OutputWorldFile AndAlso MapExtent IsNot Nothing Then WorldFile.Write(path, MapExtent, m_bitmap.Width, m_bitmap.Height)
        End Sub

        ''' <summary>The drawing as 24-bit pixels reduced to the image type's colours.</summary>
        Private Function Reduced() As Bitmap
            Dim bmp As New Bitmap(m_bitmap.Width, m_bitmap.Height, PixelFormat.Format24bppRgb)
            bmp.SetResolution(m_bitmap.HorizontalResolution, m_bitmap.VerticalResolution)
            For y = 0 To bmp.Height - 1
                For x = 0 To bmp.Width - 1
                    Dim c = m_bitmap.GetPixel(x, y)
                    Dim grey = CInt(0.299 * c.R + 0.587 * c.G + 0.114 * c.B)
                    Select Case ImageType
                        Case esriExportImageType.esriExportImageTypeGrayscale
                            c = Color.FromArgb(grey, grey, grey)
                        Case esriExportImageType.esriExportImageTypeIndexed, esriExportImageType.esriExportImageTypePseudoColor
                            c = Color.FromArgb(c.R And &HE0, c.G And &HE0, c.B And &HC0)
                        Case esriExportImageType.esriExportImageTypeTrueColor
                        Case Else
                            c = If(grey < 128, Color.Black, Color.White)
                    End Select
                    bmp.SetPixel(x, y, c)
                Next
            Next
            Return bmp
        End Function
    End Class

    Public Class ExportBMP
        Inherits ExportImageBase
        Public Overrides ReadOnly Property Name As String = "BMP"
        Public Overrides ReadOnly Property Filter As String = "BMP (*.bmp)|*.bmp"
        Protected Overrides ReadOnly Property Format As ImageFormat = ImageFormat.Bmp
    End Class

    Public Class ExportGIF
        Inherits ExportImageBase
        Public Overrides ReadOnly Property Name As String = "GIF"
        Public Overrides ReadOnly Property Filter As String = "GIF (*.gif)|*.gif"
        Protected Overrides ReadOnly Property Format As ImageFormat = ImageFormat.Gif
    End Class

    Public Class ExportJPEG
        Inherits ExportImageBase
        Public Overrides ReadOnly Property Name As String = "JPEG"
        Public Overrides ReadOnly Property Filter As String = "JPEG (*.jpg)|*.jpg"
        Protected Overrides ReadOnly Property Format As ImageFormat = ImageFormat.Jpeg
    End Class

    Public Class ExportPNG
        Inherits ExportImageBase
        Public Overrides ReadOnly Property Name As String = "PNG"
        Public Overrides ReadOnly Property Filter As String = "PNG (*.png)|*.png"
        Protected Overrides ReadOnly Property Format As ImageFormat = ImageFormat.Png
    End Class

    Public Class ExportTIFF
        Inherits ExportImageBase
        Public Overrides ReadOnly Property Name As String = "TIFF"
        Public Overrides ReadOnly Property Filter As String = "TIFF (*.tif)|*.tif"
        Protected Overrides ReadOnly Property Format As ImageFormat = ImageFormat.Tiff
    End Class

    Public Class ExportBMPClass
        Inherits ExportBMP
    End Class

    Public Class ExportGIFClass
        Inherits ExportGIF
    End Class

    Public Class ExportJPEGClass
        Inherits ExportJPEG
    End Class

    Public Class ExportPNGClass
        Inherits ExportPNG
    End Class

    Public Class ExportTIFFClass
        Inherits ExportTIFF
    End Class

End Namespace
