' Stand-in for ESRI.ArcGIS.Output (ArcObjects): the exporters. StartExporting hands out a device
' context naming a bitmap of the pixel bounds; IActiveView.Output draws the map into it, and
' FinishExporting writes the file (and the world file when asked).
Imports System.Drawing
Imports System.Drawing.Imaging
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Output

    ' The callers name the types both ways and also by their number (bits per pixel).
    Public Enum esriExportImageType
        esriExportImageType1BitMonochromeMask = 1
        esriExportImageType1BitMonochromeThreshold = 2
        esriExportImageTypeGrayscale = 7
        esriExportImageTypeIndexed = 8
        esriExportImageTypeTrueColor = 24
        esriExportImageTypeBlackMask = 1
        esriExportImageTypeBlackWhite = 2
        esriExportImageTypePseudoColor = 8
        esriExportImageTypeBiLevelMask = 1
        esriExportImageTypeBiLevelThreshold = 2
    End Enum

    Public Interface IExport
        Property ExportFileName As String
        Property Resolution As Double
        Property PixelBounds As IEnvelope
        Function StartExporting() As Integer
        Sub FinishExporting()
        Sub Cleanup()
    End Interface

    Public Interface IExportImage
        Property ImageType As esriExportImageType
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

        Protected MustOverride ReadOnly Property Format As ImageFormat

        Protected Overrides Sub WriteFile(ByVal path As String)
            ' Through a managed stream, so that the code's "\"-joined paths are mapped.
            Using img = Reduced(), fs = IO.File.Create(path)
                img.Save(fs, Format)
            End Using
            If OutputWorldFile AndAlso MapExtent IsNot Nothing Then WorldFile.Write(path, MapExtent, m_bitmap.Width, m_bitmap.Height)
        End Sub

        ''' <summary>The drawing as 24-bit pixels reduced to the image type's colours.</summary>
        Private Function Reduced() As Bitmap
            ' Each image type is handed to the encoder as 24-bit pixels, so the grayscale, indexed
            ' and 1-bit choices change only the colours and not the pixel depth given to the
            ' encoder. Indexed, for example, keeps the top three bits of red and green and the top
            ' two of blue. ArcObjects, by contrast, writes images at the chosen depth.
            Dim bmp As New Bitmap(m_bitmap.Width, m_bitmap.Height, PixelFormat.Format24bppRgb)
            bmp.SetResolution(m_bitmap.HorizontalResolution, m_bitmap.VerticalResolution)
            For y = 0 To bmp.Height - 1
                For x = 0 To bmp.Width - 1
                    Dim c = m_bitmap.GetPixel(x, y)
                    Dim grey = CInt(0.299 * c.R + 0.587 * c.G + 0.114 * c.B)
                    Select Case ImageType
                        Case esriExportImageType.esriExportImageTypeGrayscale
                            c = Color.FromArgb(grey, grey, grey)
                        Case esriExportImageType.esriExportImageTypeIndexed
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
        Protected Overrides ReadOnly Property Format As ImageFormat = ImageFormat.Bmp
    End Class

    Public Class ExportGIF
        Inherits ExportImageBase
        Protected Overrides ReadOnly Property Format As ImageFormat = ImageFormat.Gif
    End Class

    Public Class ExportJPEG
        Inherits ExportImageBase
        Protected Overrides ReadOnly Property Format As ImageFormat = ImageFormat.Jpeg
    End Class

    Public Class ExportPNG
        Inherits ExportImageBase
        Protected Overrides ReadOnly Property Format As ImageFormat = ImageFormat.Png
    End Class

    Public Class ExportTIFF
        Inherits ExportImageBase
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

    ''' <summary>The vector formats, each in its plainest valid form, holding the same drawing as a picture.</summary>
    Public MustInherit Class ExportVectorBase
        Inherits ExportBase

        ''' <summary>The drawing's RGB bytes, top row first.</summary>
        Protected Function RgbBytes() As Byte()
            Dim b(m_bitmap.Width * m_bitmap.Height * 3 - 1) As Byte
            Dim k = 0
            For y = 0 To m_bitmap.Height - 1
                For x = 0 To m_bitmap.Width - 1
                    Dim c = m_bitmap.GetPixel(x, y)
                    b(k) = c.R : b(k + 1) = c.G : b(k + 2) = c.B
                    k += 3
                Next
            Next
            Return b
        End Function

        ''' <summary>The page size in points at the export resolution.</summary>
        Protected Function Points(ByVal pixels As Integer) As Double
            Return pixels * 72.0 / Resolution
        End Function

        Protected Function PostScript(ByVal header As String) As String
            Dim w = m_bitmap.Width, h = m_bitmap.Height
            Dim inv = Globalization.CultureInfo.InvariantCulture
            Dim sb As New System.Text.StringBuilder()
            sb.Append(header).Append(vbLf)
            sb.AppendFormat(inv, "%%BoundingBox: 0 0 {0} {1}" & vbLf, CInt(Math.Ceiling(Points(w))), CInt(Math.Ceiling(Points(h))))
            sb.Append("%%EndComments" & vbLf)
            sb.AppendFormat(inv, "{0} {1} scale" & vbLf, Points(w), Points(h))
            sb.AppendFormat(inv, "{0} {1} 8 [{0} 0 0 -{1} 0 {1}] currentfile /ASCIIHexDecode filter false 3 colorimage" & vbLf, w, h)
            Dim n = 0
            For Each v In RgbBytes()
                sb.Append(v.ToString("X2"))
                n += 1
                If n Mod 40 = 0 Then sb.Append(vbLf)
            Next
            sb.Append(">" & vbLf & "showpage" & vbLf & "%%EOF" & vbLf)
            Return sb.ToString()
        End Function
    End Class

    Public Class ExportPS
        Inherits ExportVectorBase

        Protected Overrides Sub WriteFile(ByVal path As String)
            IO.File.WriteAllText(path, PostScript("%!PS-Adobe-3.0"))
        End Sub
    End Class

    ''' <summary>An Illustrator file in its PostScript-based (EPS) form.</summary>
    Public Class ExportAI
        Inherits ExportVectorBase

        Protected Overrides Sub WriteFile(ByVal path As String)
            IO.File.WriteAllText(path, PostScript("%!PS-Adobe-3.0 EPSF-3.0" & vbLf & "%%Creator: ExportAI stand-in (stubs/ESRI/Output.vb)"))
        End Sub
    End Class

    Public Class ExportSVG
        Inherits ExportVectorBase

        Protected Overrides Sub WriteFile(ByVal path As String)
            Dim png As String
            Using ms As New IO.MemoryStream()
                m_bitmap.Save(ms, ImageFormat.Png)
                png = Convert.ToBase64String(ms.ToArray())
            End Using
            Dim w = m_bitmap.Width, h = m_bitmap.Height
            IO.File.WriteAllText(path, String.Format("<?xml version=""1.0""?>" & vbLf &
                "<svg xmlns=""http://www.w3.org/2000/svg"" xmlns:xlink=""http://www.w3.org/1999/xlink"" width=""{0}"" height=""{1}"" viewBox=""0 0 {0} {1}"">" & vbLf &
                "<image width=""{0}"" height=""{1}"" xlink:href=""data:image/png;base64,{2}""/>" & vbLf & "</svg>" & vbLf, w, h, png))
        End Sub
    End Class

    Public Class ExportPDF
        Inherits ExportVectorBase

        Protected Overrides Sub WriteFile(ByVal path As String)
            Dim inv = Globalization.CultureInfo.InvariantCulture
            Dim w = m_bitmap.Width, h = m_bitmap.Height
            Dim pw = Points(w).ToString("0.##", inv), ph = Points(h).ToString("0.##", inv)
            Dim pixels = RgbBytes()
            Dim content = String.Format("q {0} 0 0 {1} 0 0 cm /Im0 Do Q", pw, ph)
            Using fs = IO.File.Create(path)
                Dim offsets As New List(Of Long)
                Dim put = Sub(t As String)
                              Dim b = System.Text.Encoding.ASCII.GetBytes(t)
                              fs.Write(b, 0, b.Length)
                          End Sub
                put("%PDF-1.4" & vbLf)
                offsets.Add(fs.Position) : put("1 0 obj << /Type /Catalog /Pages 2 0 R >> endobj" & vbLf)
                offsets.Add(fs.Position) : put("2 0 obj << /Type /Pages /Kids [3 0 R] /Count 1 >> endobj" & vbLf)
                offsets.Add(fs.Position) : put(String.Format("3 0 obj << /Type /Page /Parent 2 0 R /MediaBox [0 0 {0} {1}] /Resources << /XObject << /Im0 5 0 R >> >> /Contents 4 0 R >> endobj" & vbLf, pw, ph))
                offsets.Add(fs.Position) : put(String.Format("4 0 obj << /Length {0} >> stream" & vbLf & "{1}" & vbLf & "endstream endobj" & vbLf, content.Length, content))
                offsets.Add(fs.Position)
                put(String.Format("5 0 obj << /Type /XObject /Subtype /Image /Width {0} /Height {1} /ColorSpace /DeviceRGB /BitsPerComponent 8 /Length {2} >> stream" & vbLf, w, h, pixels.Length))
                fs.Write(pixels, 0, pixels.Length)
                put(vbLf & "endstream endobj" & vbLf)
                Dim xref = fs.Position
                put("xref" & vbLf & "0 6" & vbLf & "0000000000 65535 f " & vbLf)
                For Each o In offsets
                    put(o.ToString("0000000000") & " 00000 n " & vbLf)
                Next
                put(String.Format("trailer << /Size 6 /Root 1 0 R >>" & vbLf & "startxref" & vbLf & "{0}" & vbLf & "%%EOF" & vbLf, xref))
            End Using
        End Sub
    End Class

    ''' <summary>An enhanced metafile of three records: header, the picture (StretchDIBits) and end.</summary>
    Public Class ExportEMF
        Inherits ExportVectorBase

        Protected Overrides Sub WriteFile(ByVal path As String)
            Dim w = m_bitmap.Width, h = m_bitmap.Height
            Dim stride = (w * 3 + 3) And Not 3
            Dim bits(stride * h - 1) As Byte
            For y = 0 To h - 1
                For x = 0 To w - 1
                    Dim c = m_bitmap.GetPixel(x, h - 1 - y)
                    Dim k = y * stride + x * 3
                    bits(k) = c.B : bits(k + 1) = c.G : bits(k + 2) = c.R
                Next
            Next
            Dim mmW = CInt(w * 2540 / Resolution), mmH = CInt(h * 2540 / Resolution)
            Dim dibRecord = 80 + 40 + bits.Length
            Using bw As New IO.BinaryWriter(IO.File.Create(path))
                ' EMR_HEADER
                bw.Write(1) : bw.Write(88)
                For Each v In {0, 0, w - 1, h - 1, 0, 0, mmW, mmH}
                    bw.Write(v)
                Next
                bw.Write(&H464D4520) : bw.Write(&H10000)
                bw.Write(88 + dibRecord + 20) : bw.Write(3)
                bw.Write(CShort(1)) : bw.Write(CShort(0))
                bw.Write(0) : bw.Write(0) : bw.Write(0)
                bw.Write(w) : bw.Write(h)
                bw.Write(CInt(w * 25.4 / Resolution)) : bw.Write(CInt(h * 25.4 / Resolution))
                ' EMR_STRETCHDIBITS
                bw.Write(81) : bw.Write(dibRecord)
                For Each v In {0, 0, w - 1, h - 1, 0, 0, 0, 0, w, h, 80, 40, 80 + 40, bits.Length, 0, &HCC0020, w, h}
                    bw.Write(v)
                Next
                bw.Write(40) : bw.Write(w) : bw.Write(h) : bw.Write(CShort(1)) : bw.Write(CShort(24))
                bw.Write(0) : bw.Write(bits.Length) : bw.Write(0) : bw.Write(0) : bw.Write(0) : bw.Write(0)
                bw.Write(bits)
                ' EMR_EOF
                bw.Write(14) : bw.Write(20) : bw.Write(0) : bw.Write(16) : bw.Write(20)
            End Using
        End Sub
    End Class

    Public Class ExportAIClass
        Inherits ExportAI
    End Class

    Public Class ExportEMFClass
        Inherits ExportEMF
    End Class

    Public Class ExportPDFClass
        Inherits ExportPDF
    End Class

    Public Class ExportPSClass
        Inherits ExportPS
    End Class

    Public Class ExportSVGClass
        Inherits ExportSVG
    End Class

End Namespace
