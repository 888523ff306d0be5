' Stand-in for ESRI.ArcGIS.DataSourcesRaster and the raster part of ESRI.ArcGIS.Geodatabase
' (ArcObjects): a raster dataset is an image file with a world file, read into pixel values
' per band; GRID (a folder) and IMAGINE (.img) datasets are kept in a plain text form.
Imports System.Drawing
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.Geodatabase

    Public Interface IRaster
    End Interface

    Public Interface IPnt
        Property X As Double
        Property Y As Double
    End Interface

    Public Class Pnt
        Implements IPnt
        Public Property X As Double Implements IPnt.X
        Public Property Y As Double Implements IPnt.Y
    End Class

    Public Class PntClass
        Inherits Pnt
    End Class

    Public Interface ISaveAs
        Function SaveAs(ByVal newName As String, ByVal outWorkspace As IWorkspace, ByVal format As String) As IDataset
    End Interface

    Public Interface IRasterDataset
        Function CreateDefaultRaster() As IRaster
        ReadOnly Property CompressionType As String
    End Interface

    Public Enum esriRasterCompressionType
        esriRasterCompressionJPEG2000 = 3
        esriRasterCompressionPackBits = 4
    End Enum

    Public Enum rstResamplingTypes
        RSP_BilinearInterpolation = 1
    End Enum

    Public Enum rstPixelType
        PT_U1 = 0
        PT_UCHAR = 3
        PT_SHORT = 6
        PT_LONG = 8
        PT_FLOAT = 9
        PT_DOUBLE = 10
    End Enum

    Public Interface IRasterDef
        Property Description As String
        Property SpatialReference As ISpatialReference
    End Interface

    Public Class RasterDef
        Implements IRasterDef
        Public Property Description As String Implements IRasterDef.Description
        Public Property SpatialReference As ISpatialReference Implements IRasterDef.SpatialReference
    End Class

    Public Class RasterDefClass
        Inherits RasterDef
    End Class

    Public Interface IRasterStorageDef
        Property CompressionType As esriRasterCompressionType
        Property PyramidLevel As Integer
        Property PyramidResampleType As rstResamplingTypes
        Property TileHeight As Integer
        Property TileWidth As Integer
    End Interface

    Public Class RasterStorageDef
        Implements IRasterStorageDef
        Public Property CompressionType As esriRasterCompressionType Implements IRasterStorageDef.CompressionType
        Public Property PyramidLevel As Integer Implements IRasterStorageDef.PyramidLevel
        Public Property PyramidResampleType As rstResamplingTypes Implements IRasterStorageDef.PyramidResampleType
        Public Property TileHeight As Integer Implements IRasterStorageDef.TileHeight
        Public Property TileWidth As Integer Implements IRasterStorageDef.TileWidth
    End Class

    Public Class RasterStorageDefClass
        Inherits RasterStorageDef
    End Class

    Public Interface IRasterWorkspaceEx
        Function CreateRasterDataset(ByVal Name As String, ByVal numBands As Integer, ByVal PixelType As Integer, ByVal storageDef As IRasterStorageDef, ByVal keyword As String, ByVal rasterDef As IRasterDef, ByVal geometryDef As IGeometryDef) As IRasterDataset
    End Interface

    ''' <summary>The stand-in's access to a raster dataset's file and picture.</summary>
    Public Interface IRasterDatasetFile
        Function ToImage() As Bitmap
    End Interface

    ''' <summary>Pixel values per band over an extent; NoData cells hold NaN.</summary>
    Public Class RasterData
        Public Bands As New List(Of Single(,))
        Public Width As Integer
        Public Height As Integer
        Public Extent As IEnvelope
        Public SpatialReference As ISpatialReference

        ''' <summary>One band is drawn grey (stretched from its smallest to its largest value, or as
        ''' its values), three as RGB; NoData is transparent.</summary>
        Public Function ToImage(Optional ByVal stretch As Boolean = True) As Bitmap
            Dim bmp As New Bitmap(Math.Max(1, Width), Math.Max(1, Height))
            Dim lo = Single.MaxValue, hi = Single.MinValue
            For Each v In Bands(0)
                If Not Single.IsNaN(v) Then lo = Math.Min(lo, v) : hi = Math.Max(hi, v)
            Next
            For y = 0 To Height - 1
                For x = 0 To Width - 1
                    If Single.IsNaN(Bands(0)(y, x)) Then
                        bmp.SetPixel(x, y, Color.Transparent)
                    ElseIf Bands.Count >= 3 Then
                        bmp.SetPixel(x, y, Color.FromArgb(Clamp(Bands(0)(y, x)), Clamp(Bands(1)(y, x)), Clamp(Bands(2)(y, x))))
                    Else
                        Dim gr = If(Not stretch, Clamp(Bands(0)(y, x)), If(hi > lo, CInt((Bands(0)(y, x) - lo) / (hi - lo) * 255), 128))
                        bmp.SetPixel(x, y, Color.FromArgb(gr, gr, gr))
                    End If
                Next
            Next
            Return bmp
        End Function

        Private Shared Function Clamp(ByVal v As Single) As Integer
            Return CInt(Math.Max(0, Math.Min(255, v)))
        End Function

        ''' <summary>The value of the cell under a point of the extent, NaN off the raster.</summary>
        Public Function ValueAt(ByVal band As Integer, ByVal x As Double, ByVal y As Double) As Single
            Dim col = CInt(Math.Floor((x - Extent.XMin) / Extent.Width * Width))
            Dim row = CInt(Math.Floor((Extent.YMax - y) / Extent.Height * Height))
            If col < 0 OrElse row < 0 OrElse col >= Width OrElse row >= Height Then Return Single.NaN
            Return Bands(band)(row, col)
        End Function

        ''' <summary>The same values under a copy of the extent.</summary>
        Public Function Copy() As RasterData
            Dim r = CType(MemberwiseClone(), RasterData)
            r.Extent = CType(CType(Extent, IClone).Clone(), IEnvelope)
            Return r
        End Function

        ''' <summary>Reads a GRID folder or an .img in the plain form, else an image with its world file.</summary>
        Public Shared Function Read(ByVal path As String) As RasterData
            If IO.Directory.Exists(path) Then Return ReadPlain(IO.Path.Combine(path, GridFile))
            If IO.Path.GetExtension(path).ToLowerInvariant() = ".img" Then Return ReadPlain(path)
            Return ReadImage(path)
        End Function

        ''' <summary>The file that holds a GRID folder's values.</summary>
        Public Const GridFile As String = "grid.txt"

        ''' <summary>The plain form: lines "key value" (ncols, nrows, xllcorner, yllcorner, cellsize_x,
        ''' cellsize_y, nodata_value, nbands, projection as WKT), then each band's rows of values.</summary>
        Public Sub WritePlain(ByVal path As String)
            Dim inv = Globalization.CultureInfo.InvariantCulture
            Using w As New IO.StreamWriter(path)
                w.WriteLine("ncols " & Width)
                w.WriteLine("nrows " & Height)
                w.WriteLine("xllcorner " & Extent.XMin.ToString("R", inv))
                w.WriteLine("yllcorner " & Extent.YMin.ToString("R", inv))
                w.WriteLine("cellsize_x " & (Extent.Width / Width).ToString("R", inv))
                w.WriteLine("cellsize_y " & (Extent.Height / Height).ToString("R", inv))
                w.WriteLine("nodata_value " & NoData)
                w.WriteLine("nbands " & Bands.Count)
                w.WriteLine("projection " & CType(SpatialReference, SpatialReferenceBase).ToWkt())
                For Each b In Bands
                    For y = 0 To Height - 1
                        Dim vals(Width - 1) As String
                        For x = 0 To Width - 1
                            vals(x) = If(Single.IsNaN(b(y, x)), NoData.ToString(), b(y, x).ToString("R", inv))
                        Next
                        w.WriteLine(String.Join(" ", vals))
                    Next
                Next
            End Using
        End Sub

        Private Const NoData As Integer = -9999

        Public Shared Function ReadPlain(ByVal path As String) As RasterData
            Dim lines = IO.File.ReadAllLines(path)
            Dim head = lines.Take(9).ToDictionary(Function(l) l.Split(" "c)(0), Function(l) l.Substring(l.IndexOf(" "c) + 1))
            Dim inv = Globalization.CultureInfo.InvariantCulture
            Dim r As New RasterData() With {.Width = CInt(head("ncols")), .Height = CInt(head("nrows"))}
            Dim x0 = Double.Parse(head("xllcorner"), inv), y0 = Double.Parse(head("yllcorner"), inv)
            Dim e As New Envelope()
            e.PutCoords(x0, y0, x0 + Double.Parse(head("cellsize_x"), inv) * r.Width, y0 + Double.Parse(head("cellsize_y"), inv) * r.Height)
            r.SpatialReference = SpatialReferenceBase.FromWkt(head("projection"))
            e.SpatialReference = r.SpatialReference
            r.Extent = e
            For b = 0 To CInt(head("nbands")) - 1
                Dim band = New Single(r.Height - 1, r.Width - 1) {}
                For y = 0 To r.Height - 1
                    Dim vals = lines(9 + b * r.Height + y).Split(" "c)
                    For x = 0 To r.Width - 1
                        band(y, x) = If(vals(x) = NoData.ToString(), Single.NaN, Single.Parse(vals(x), inv))
                    Next
                Next
                r.Bands.Add(band)
            Next
            Return r
        End Function

        ''' <summary>Writes the values as a TIFF (grey or RGB, NoData transparent) with its world file and .prj.</summary>
        Public Sub WriteTiff(ByVal path As String)
            Using bmp = ToImage(False), fs = IO.File.Create(path)
                bmp.Save(fs, Imaging.ImageFormat.Tiff)
            End Using
            WorldFile.Write(path, Extent, Width, Height)
            Dim wkt = CType(SpatialReference, SpatialReferenceBase).ToWkt()
            If wkt <> "" Then IO.File.WriteAllText(IO.Path.ChangeExtension(path, ".prj"), wkt)
        End Sub

        ''' <summary>Reads an image and its world file (and .prj).</summary>
        Public Shared Function ReadImage(ByVal path As String) As RasterData
            Dim r As New RasterData()
            Using fs = IO.File.OpenRead(path), bmp As New Bitmap(fs)
                r.Width = bmp.Width : r.Height = bmp.Height
                Dim rgb(2)(,) As Single
                For b = 0 To 2
                    rgb(b) = New Single(r.Height - 1, r.Width - 1) {}
                Next
                Dim grey = True
                For y = 0 To r.Height - 1
                    For x = 0 To r.Width - 1
                        Dim c = bmp.GetPixel(x, y)
                        If c.A = 0 Then
                            For b = 0 To 2
                                rgb(b)(y, x) = Single.NaN
                            Next
                        Else
                            rgb(0)(y, x) = c.R : rgb(1)(y, x) = c.G : rgb(2)(y, x) = c.B
                            If c.R <> c.G OrElse c.G <> c.B Then grey = False
                        End If
                    Next
                Next
                r.Bands.Add(rgb(0))
                If Not grey Then r.Bands.Add(rgb(1)) : r.Bands.Add(rgb(2))
            End Using
            Dim w = WorldFile.Read(path)
            If w Is Nothing Then w = {1, 0, 0, -1, 0.5, r.Height - 0.5}
            Dim e As New Envelope()
            Dim xmin = w(4) - w(0) / 2, ymax = w(5) - w(3) / 2
            e.PutCoords(xmin, ymax + w(3) * r.Height, xmin + w(0) * r.Width, ymax)
            r.Extent = e
            Dim prj = IO.Path.ChangeExtension(path, ".prj")
            r.SpatialReference = If(IO.File.Exists(prj), SpatialReferenceBase.FromWkt(IO.File.ReadAllText(prj)), New UnknownCoordinateSystem())
            e.SpatialReference = r.SpatialReference
            Return r
        End Function
    End Class

    ''' <summary>World files: six lines beside an image that place its pixels on the map.</summary>
    Public Module WorldFile
        Public Function NameFor(ByVal imagePath As String) As String
            Dim ext = IO.Path.GetExtension(imagePath).TrimStart("."c).ToLowerInvariant()
            If ext.Length < 2 Then Return imagePath & "w"
            Return IO.Path.ChangeExtension(imagePath, "." & ext.Substring(0, 1) & ext.Substring(ext.Length - 1) & "w")
        End Function

        Public Function Read(ByVal imagePath As String) As Double()
            For Each candidate In {NameFor(imagePath), imagePath & "w", IO.Path.ChangeExtension(imagePath, ".wld")}
                If IO.File.Exists(candidate) Then
                    Return IO.File.ReadAllLines(candidate).Where(Function(l) l.Trim() <> "").Take(6).Select(Function(l) Double.Parse(l.Trim(), Globalization.CultureInfo.InvariantCulture)).ToArray()
                End If
            Next
            Return Nothing
        End Function

        ''' <summary>Writes the world file of an image of width x height pixels covering the extent.</summary>
        Public Sub Write(ByVal imagePath As String, ByVal extent As IEnvelope, ByVal width As Integer, ByVal height As Integer)
            Dim sx = extent.Width / width, sy = extent.Height / height
            Dim inv = Globalization.CultureInfo.InvariantCulture
            IO.File.WriteAllLines(NameFor(imagePath), {sx.ToString("R", inv), "0", "0", (-sy).ToString("R", inv),
                                                      (extent.XMin + sx / 2).ToString("R", inv), (extent.YMax - sy / 2).ToString("R", inv)})
        End Sub
    End Module

End Namespace

Namespace ESRI.ArcGIS.DataSourcesRaster

    Public Interface IRasterBandCollection
        Function Item(ByVal Index As Integer) As IRasterBand
    End Interface

    Public Interface IRasterBand
        ReadOnly Property RasterDataset As IRasterDataset
    End Interface

    Public Interface IRasterProps
        ReadOnly Property Extent As IEnvelope
        ReadOnly Property Width As Integer
        ReadOnly Property Height As Integer
        Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IRasterWorkspace
        Function OpenRasterDataset(ByVal Name As String) As IRasterDataset
    End Interface

    Public Class RasterWorkspaceFactory
        Implements IWorkspaceFactory

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            Return New RasterWorkspace(fileName, Me)
        End Function

        Public Function Open(ByVal ConnectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.Open
            Return OpenFromFile(CStr(ConnectionProperties.GetProperty("DATABASE")), hWnd)
        End Function

        Public Function Create(ByVal parentDirectory As String, ByVal Name As String, ByVal ConnectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspaceName Implements IWorkspaceFactory.Create
            Dim p = IO.Path.Combine(parentDirectory, Name)
            IO.Directory.CreateDirectory(p)
            Return New RasterWorkspace(p, Me)
        End Function
    End Class

    Public Class RasterWorkspaceFactoryClass
        Inherits RasterWorkspaceFactory
    End Class

    ''' <summary>A folder of images, GRID folders and .img files.</summary>
    Public Class RasterWorkspace
        Inherits WorkspaceBase
        Implements IRasterWorkspace

        Public Sub New(ByVal path As String, ByVal factory As IWorkspaceFactory)
            MyBase.New(path, factory)
        End Sub

        Public Function OpenRasterDataset(ByVal Name As String) As IRasterDataset Implements IRasterWorkspace.OpenRasterDataset
            Dim p = IO.Path.Combine(m_path, Name)
            If Not IO.File.Exists(p) AndAlso Not IO.Directory.Exists(p) Then Throw New Runtime.InteropServices.COMException("The raster dataset was not found: " & Name)
            Return New RasterDataset(p, Me)
        End Function

        Protected Overrides Function Classes() As IEnumerable(Of FeatureClass)
            Return New FeatureClass() {}
        End Function

        Protected Overrides Function AddClass(ByVal cls As FeatureClass) As FeatureClass
            Throw New NotSupportedException("A raster workspace holds no feature classes.")
        End Function

        Friend Overrides Sub SaveClass(ByVal cls As FeatureClass)
        End Sub

        Friend Overrides Sub DeleteClass(ByVal cls As FeatureClass)
        End Sub
    End Class

    Public Class RasterDataset
        Implements IRasterDataset, IDataset, IGeoDataset, IRasterDatasetFile

        Private ReadOnly m_path As String
        Private ReadOnly m_ws As RasterWorkspace
        Private m_data As RasterData

        Public Sub New(ByVal path As String, ByVal ws As RasterWorkspace)
            m_path = path
            m_ws = ws
        End Sub

        ''' <summary>A dataset held in memory, as an analysis result is before it is saved.</summary>
        Public Sub New(ByVal data As RasterData)
            m_data = data
        End Sub

        Public ReadOnly Property Data As RasterData
            Get
                If m_data Is Nothing Then m_data = RasterData.Read(m_path)
                Return m_data
            End Get
        End Property

        Public ReadOnly Property CompressionType As String Implements IRasterDataset.CompressionType
            Get
                ' This stub always reports "Uncompressed", whatever the file holds, unlike
                ' ArcObjects, where IRasterDataset.CompressionType reports the dataset's actual
                ' compression type.
                Return "Uncompressed"
            End Get
        End Property

        Public Function CreateDefaultRaster() As IRaster Implements IRasterDataset.CreateDefaultRaster
            Return New Raster(Data, Me)
        End Function

        Public Function ToImage() As Bitmap Implements IRasterDatasetFile.ToImage
            Return Data.ToImage()
        End Function

        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return IO.Path.GetFileName(m_path)
            End Get
        End Property

        ''' <summary>
        ''' The setter ignores the value in this stub, so the browse name always stays the file
        ''' name, whereas in ArcObjects IDataset.BrowseName can be changed.
        ''' </summary>
        Public Property BrowseName As String Implements IDataset.BrowseName
            Get
                Return Name
            End Get
            Set(ByVal value As String)
            End Set
        End Property

        Public ReadOnly Property Type As esriDatasetType
            Get
                Return esriDatasetType.esriDTRasterDataset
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

        Public ReadOnly Property Subsets As IEnumDataset Implements IDataset.Subsets
            Get
                Return New EnumDataset(New IDataset() {})
            End Get
        End Property

        Public Function CanDelete() As Boolean Implements IDataset.CanDelete
            ' This stub always returns True without checking anything, unlike ArcObjects, where
            ' CanDelete reports whether the dataset can actually be deleted.
            Return True
        End Function

        Public Sub Delete() Implements IDataset.Delete
            ' This stub deletes only the file at the path, so a GRID dataset, which is a folder
            ' here, is not removed by File.Delete, whereas ArcObjects deletes the whole dataset.
            IO.File.Delete(m_path)
        End Sub

        Public ReadOnly Property Extent As IEnvelope Implements IGeoDataset.Extent
            Get
                Return CType(CType(Data.Extent, IClone).Clone(), IEnvelope)
            End Get
        End Property

        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                Return Data.SpatialReference
            End Get
        End Property
    End Class

    ''' <summary>A dataset's values seen over an extent in a spatial reference. Setting the spatial
    ''' reference re-expresses the extent in it; the cells stay as they are.</summary>
    Public Class Raster
        Implements IRaster, IRasterProps, IRasterBandCollection, IGeoDataset, ISaveAs

        Public ReadOnly Data As RasterData
        Protected ReadOnly m_dataset As IRasterDataset

        Public Sub New(ByVal data As RasterData, ByVal dataset As IRasterDataset)
            Me.Data = data.Copy()
            m_dataset = If(dataset, New RasterDataset(Me.Data))
        End Sub

        Public ReadOnly Property Extent As IEnvelope Implements IRasterProps.Extent, IGeoDataset.Extent
            Get
                Return CType(CType(Data.Extent, IClone).Clone(), IEnvelope)
            End Get
        End Property

        Public ReadOnly Property Width As Integer Implements IRasterProps.Width
            Get
                Return Data.Width
            End Get
        End Property

        Public ReadOnly Property Height As Integer Implements IRasterProps.Height
            Get
                Return Data.Height
            End Get
        End Property

        Public Property SpatialReference As ISpatialReference Implements IRasterProps.SpatialReference, IGeoDataset.SpatialReference
            Get
                Return Data.SpatialReference
            End Get
            Set(ByVal value As ISpatialReference)
                Data.Extent.Project(value)
                Data.SpatialReference = value
            End Set
        End Property

        Public Function Item(ByVal Index As Integer) As IRasterBand Implements IRasterBandCollection.Item
            ' This stub ignores Index and gives every call a band over all of the raster's data,
            ' whereas ArcObjects returns the single band at that index of the collection.
            Return New RasterBand(Data, m_dataset)
        End Function

        ''' <summary>TIFF is an image with a world file; GRID (a folder) and IMAGINE Image (.img) the plain form.</summary>
        Public Function SaveAs(ByVal newName As String, ByVal outWorkspace As IWorkspace, ByVal format As String) As IDataset Implements ISaveAs.SaveAs
            Dim p = IO.Path.Combine(outWorkspace.PathName, newName)
            ' This stub handles only these three format names and throws for any other, while
            ' ArcObjects' SaveAs accepts many more raster formats.
            Select Case format
                Case "TIFF"
                    Data.WriteTiff(p)
                Case "GRID"
                    IO.Directory.CreateDirectory(p)
                    Data.WritePlain(IO.Path.Combine(p, RasterData.GridFile))
                Case "IMAGINE Image"
                    Data.WritePlain(p)
                Case Else
                    Throw New Runtime.InteropServices.COMException("Unknown raster format: " & format)
            End Select
            Return CType(CType(outWorkspace, IRasterWorkspace).OpenRasterDataset(newName), IDataset)
        End Function
    End Class

    ''' <summary>A band of a raster: the raster's properties and its dataset.</summary>
    Public Class RasterBand
        Inherits Raster
        Implements IRasterBand

        Public Sub New(ByVal data As RasterData, ByVal dataset As IRasterDataset)
            MyBase.New(data, dataset)
        End Sub

        Public ReadOnly Property RasterDataset As IRasterDataset Implements IRasterBand.RasterDataset
            Get
                Return m_dataset
            End Get
        End Property
    End Class

End Namespace
