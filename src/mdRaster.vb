' Builds raster datasets in a raster workspace, together with the definitions they need.
' createSDERasterDs fills in a missing raster definition with createRasterDef and a missing
' storage definition with createRasterStorageDef, then creates the dataset. CopyRasterStorageDef
' builds a storage definition from an existing dataset's compression type. Every function returns
' Nothing on failure, and only createSDERasterDs tells the user.
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesRaster
Imports System.Runtime.InteropServices

Module mdRaster
    Public Function createSDERasterDs(ByVal pWs As ESRI.ArcGIS.Geodatabase.IRasterWorkspaceEx, _
        ByVal sDsName As String, _
        ByVal iNBands As Integer, _
        ByVal iPixelType As Integer, _
        ByVal pSR As ESRI.ArcGIS.Geometry.ISpatialReference, _
        ByVal pRasterStoreDef As ESRI.ArcGIS.Geodatabase.IRasterStorageDef, _
        ByVal pRasterDef As ESRI.ArcGIS.Geodatabase.IRasterDef) As ESRI.ArcGIS.Geodatabase.IRasterDataset
        Dim ipNewRasterDataset As ESRI.ArcGIS.Geodatabase.IRasterDataset
        Try

            If (pRasterDef Is Nothing) Then
                pRasterDef = createRasterDef(pSR)
            End If
            '创建存储定义

            If (pRasterStoreDef Is Nothing) Then pRasterStoreDef = createRasterStorageDef()


            Dim pGeomDef As ESRI.ArcGIS.Geodatabase.IGeometryDef
            pGeomDef = Nothing

            ' Passes the fixed configuration keyword "DEFAULTS" and a Nothing geometry definition;
            ' iPixelType is passed through as the pixel type value.
            ipNewRasterDataset = pWs.CreateRasterDataset(sDsName, iNBands, _
                                                      iPixelType, pRasterStoreDef, _
                                                      "DEFAULTS", pRasterDef, pGeomDef)
            createSDERasterDs = ipNewRasterDataset

        Catch ex As Exception
            createSDERasterDs = Nothing
            MsgBox("创建目标图像时出现错误。错误原因：" & ex.Message, _
                  MsgBoxStyle.Critical, "错误")
        End Try
        ipNewRasterDataset = Nothing

    End Function

    '创建RasterDef
    Function createRasterDef(ByVal pSpatialRef As ESRI.ArcGIS.Geometry.ISpatialReference) As ESRI.ArcGIS.Geodatabase.IRasterDef
        ' 开始创建RasterDef
        Try
            Dim pRasterDef As ESRI.ArcGIS.Geodatabase.IRasterDef
            pRasterDef = New ESRI.ArcGIS.Geodatabase.RasterDefClass
            pRasterDef.Description = "rasterdataset"
            ' Without a spatial reference, the definition gets an UnknownCoordinateSystem rather
            ' than none.
            If (pSpatialRef Is Nothing) Then
                pSpatialRef = New UnknownCoordinateSystem
            End If
            pRasterDef.SpatialReference = pSpatialRef

            createRasterDef = pRasterDef
            pRasterDef = Nothing
        Catch ex As Exception
            createRasterDef = Nothing
        End Try

    End Function

    '创建栅格存储定义
    Function createRasterStorageDef() As ESRI.ArcGIS.Geodatabase.IRasterStorageDef
        Try
            Dim pRasterStorageDef As ESRI.ArcGIS.Geodatabase.IRasterStorageDef
            pRasterStorageDef = New ESRI.ArcGIS.Geodatabase.RasterStorageDefClass
            ' Fixed settings: PackBits compression, 11 pyramid levels built with bilinear
            ' resampling, and 128 by 128 pixel tiles; CopyRasterStorageDef repeats all of these
            ' except the compression.
            pRasterStorageDef.CompressionType = ESRI.ArcGIS.Geodatabase.esriRasterCompressionType.esriRasterCompressionPackBits
            pRasterStorageDef.PyramidLevel = 11
            pRasterStorageDef.PyramidResampleType = rstResamplingTypes.RSP_BilinearInterpolation
            pRasterStorageDef.TileHeight = 128
            pRasterStorageDef.TileWidth = 128
            createRasterStorageDef = pRasterStorageDef
            pRasterStorageDef = Nothing
        Catch ex As Exception
            createRasterStorageDef = Nothing
        End Try

    End Function

    '拷贝栅格存储定义
    Public Function CopyRasterStorageDef(ByVal pRDS As ESRI.ArcGIS.Geodatabase.IRasterDataset) As ESRI.ArcGIS.Geodatabase.IRasterStorageDef
        Dim lComx As Integer
        Try
            Dim pStoreDef As ESRI.ArcGIS.Geodatabase.IRasterStorageDef
            pStoreDef = New ESRI.ArcGIS.Geodatabase.RasterStorageDefClass
            Dim sCom As String = pRDS.CompressionType
            ' Only the compression comes from the source dataset, matched on its name text:
            ' "Uncompressed" maps to 0, "LZ77" to 1 and "JPEG2000" to its enum member, while any
            ' other name leaves lComx at 0.
            Select Case sCom
                Case "Uncompressed"
                    lComx = 0

                Case "LZ77"
                    lComx = 1

                Case "JPEG2000"
                    lComx = ESRI.ArcGIS.Geodatabase.esriRasterCompressionType.esriRasterCompressionJPEG2000
            End Select

            pStoreDef.CompressionType = lComx
            pStoreDef.PyramidLevel = 11
            pStoreDef.PyramidResampleType = rstResamplingTypes.RSP_BilinearInterpolation
            pStoreDef.TileHeight = 128
            pStoreDef.TileWidth = 128
            CopyRasterStorageDef = pStoreDef
            pStoreDef = Nothing
        Catch ex As Exception
            CopyRasterStorageDef = Nothing
        End Try

    End Function
End Module
