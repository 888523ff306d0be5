' Provides raster helpers for extracting part of a raster layer. GetDefaultRasterProps finds the
' dataset behind a layer and returns the properties of its default raster. ClipRaster and
' ClipRaster1 both project the clip geometry in place and turn an envelope into a closed polygon.
' Each then runs a Spatial Analyst extraction with its cell size, extent and output spatial
' reference set. ClipRaster limits the extent to the overlap with the layer's area of interest and
' saves the result to strFileName, while ClipRaster1 snaps the extent to the source cell grid and
' returns the raster itself. Progress and errors go to a ListBox, and on failure the result is
' Nothing.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.ArcCatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.SystemUI
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices
Imports System.Reflection
Imports ESRI.ArcGIS.DataSourcesOleDB
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.GeoDatabaseUI
Imports ESRI.ArcGIS.Display
Imports System.IO
Imports ESRI.ArcGIS.Geoprocessor
Imports ESRI.ArcGIS.Geoprocessing
Imports ESRI.ArcGIS.DataManagementTools
Imports ESRI.ArcGIS.ConversionTools
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.DataSourcesPDB
Imports ESRI.ArcGIS.NetworkAnalystTools
Imports ADODB.Recordset
Imports ESRI.ArcGIS.Output
Imports ESRI.ArcGIS.GeometryServer
Imports ESRI.ArcGIS.SpatialAnalyst
Imports ESRI.ArcGIS.GeoAnalyst

Module mdlRasterPickup


    '获取栅格图层的系统默认设置
    Public Function GetDefaultRasterProps(ByVal pRasterLayer As IRasterLayer) As IRasterProps
        Dim pRasterProps As IRasterProps
        Dim pDS As IDataset
        Dim pName As IName
        Dim pLayer As IRasterLayer
        Dim pWS As IWorkspace
        Dim pRWS As IRasterWorkspace
        Dim pEDN As IEnumDatasetName
        Dim pRasterDataset As IRasterDataset
        Dim pDSName As IDatasetName
        ' Any error jumps to errHandle, which returns whatever pRasterProps holds at that moment,
        ' Nothing unless it was already assigned.
        On Error GoTo errHandle
        pRasterProps = Nothing
        pDS = pRasterLayer
        pWS = pDS.Workspace
        If TypeOf pWS Is IRasterWorkspace Then
            pRWS = pWS
            ' In a raster workspace the dataset is opened directly by the layer's dataset name,
            ' and its default raster serves as the props.
            pRasterProps = pRWS.OpenRasterDataset(pDS.Name).CreateDefaultRaster

        Else
            ' Other workspaces are searched by name, compared case-insensitively with the layer's
            ' dataset name; with no match the loop ends and the result stays Nothing.
            pEDN = pWS.DatasetNames(esriDatasetType.esriDTRasterDataset)
            ' The scan stops at the first name that matches.
            pDSName = pEDN.Next
            Do Until pDSName Is Nothing
                If UCase(pDSName.Name) = UCase(pDS.Name) Then
                    pName = pDSName
                    pRasterDataset = pName.Open
                    pLayer = New RasterLayer
                    pLayer.CreateFromDataset(pRasterDataset)
                    ' The raster of a temporary layer built on the matched dataset serves as the
                    ' props.
                    pRasterProps = pLayer.Raster
                    ' The jump here is an early return that keeps the props just found.
                    GoTo errHandle
                End If
                pDSName = pEDN.Next
            Loop
            pName = pDS.FullName


        End If


errHandle:

        GetDefaultRasterProps = pRasterProps


    End Function

    ''' <summary>
    ''' 按图形裁切栅格图层
    ''' </summary>
    ''' <param name="pInRasterLayer">在图层</param>
    ''' <param name="pGeometry">裁切图形(IGeometry)</param>
    ''' <param name="strFileName">输出文件完整路径(String)</param>
    ''' <param name="Format">输出文件格式(String)</param>
    ''' <param name="dCellSizeX">输出文件单元大小(Double)</param>
    ''' <param name="lstReport">消息列表(ListBox)</param>
    Public Function ClipRaster(ByVal pInRasterLayer As IRasterLayer, _
                                 ByVal pGeometry As IGeometry, _
                                   ByVal strFileName As String, _
                                   ByVal Format As String, ByVal dCellSizeX As Double, ByVal pNewSpatialReference As ISpatialReference, _
                                   ByVal lstReport As ListBox) As IDataset

        ' In short: project the geometry, make it a polygon, intersect it with the raster's area
        ' of interest, extract cells inside, refuse an existing output file, save, and return band
        ' 0's dataset.
        Dim pGeometryPolygon As IPolygon
        Dim pPnt As IPnt
        Dim pRasterOp As ESRI.ArcGIS.SpatialAnalyst.IExtractionOp
        Dim pRaster As IRaster
        Dim pClipGeoDs As IGeoDataset
        Dim pEnv As ESRI.ArcGIS.GeoAnalyst.IRasterAnalysisEnvironment
        Dim pDS As ISaveAs
        Dim pNewEnv As IEnvelope
        Dim pInRasterEnv As IEnvelope

        Dim pPoint As IPointCollection
        Dim pPolygon As IPolygon
        Dim pPolygon30 As IPolygon
        Dim pTopoOp As ITopologicalOperator
        Dim WorkSpace As IWorkspace
        Dim pWorkspaceFactory As IWorkspaceFactory
        Dim pRasterBandColl As IRasterBandCollection

        Dim pNewPoint As IPointCollection

        Try


            lstReport.Items.Add("   ==========开始处理图层 " & pInRasterLayer.Name & " 数据...")
            ' Project changes the caller's geometry itself, so after the call the geometry passed
            ' in stays in pNewSpatialReference.
            pGeometry.Project(pNewSpatialReference)

            ' An envelope becomes a closed five-point ring LL, LR, UR, UL, LL. For example,
            ' (0,0)-(10,5) gives (0,0),(10,0),(10,5),(0,5),(0,0).
            If TypeOf pGeometry Is IEnvelope Then

                pGeometryPolygon = New Polygon
                pGeometryPolygon.SpatialReference = pNewSpatialReference
                pNewPoint = pGeometryPolygon


                pNewPoint.AddPoint(pGeometry.Envelope.LowerLeft)
                pNewPoint.AddPoint(pGeometry.Envelope.LowerRight)
                pNewPoint.AddPoint(pGeometry.Envelope.UpperRight)

                pNewPoint.AddPoint(pGeometry.Envelope.UpperLeft)
                pNewPoint.AddPoint(pGeometry.Envelope.LowerLeft)

            ElseIf TypeOf pGeometry Is IPolygon Then
                pGeometryPolygon = pGeometry
            Else
                ' Any other geometry, such as a point or polyline, is rejected before any raster
                ' work is done.
                ClipRaster = Nothing
                lstReport.Items.Add("          出现错误，支持多边形或矩形裁切。")
                lstReport.Items.Add(" ")
                Exit Function

            End If

            pRasterOp = New RasterExtractionOp
            ' The extraction op is also its own analysis environment, so the settings made through
            ' pEnv apply to the Polygon call below.
            pEnv = pRasterOp

            pPnt = New Pnt
            ' Only X is passed to SetCellSize, so output cells are square at dCellSizeX.
            pPnt.X = dCellSizeX
            pPnt.Y = dCellSizeX

            pNewEnv = New Envelope

            pNewEnv = pGeometryPolygon.Envelope

            pPolygon = New Polygon
            pPolygon.SpatialReference = pNewSpatialReference
            pPoint = pPolygon


            ' The layer's area of interest is turned into a closed ring in the same corner order
            ' as the clip envelope.
            pInRasterEnv = pInRasterLayer.AreaOfInterest.Envelope

            pPoint.AddPoint(pInRasterEnv.LowerLeft)
            pPoint.AddPoint(pInRasterEnv.LowerRight)
            pPoint.AddPoint(pInRasterEnv.UpperRight)

            pPoint.AddPoint(pInRasterEnv.UpperLeft)
            pPoint.AddPoint(pInRasterEnv.LowerLeft)

            pTopoOp = pGeometryPolygon
            ' The intersection keeps only the part of the clip shape that covers the raster. For
            ' example, a clip spanning x 0..10 over a raster spanning x 5..20 leaves x 5..10.
            pPolygon30 = pTopoOp.Intersect(pPolygon, esriGeometryDimension.esriGeometry2Dimension)
            pPolygon30.SpatialReference = pNewSpatialReference

            pEnv.OutSpatialReference = pNewSpatialReference
            pEnv.SetCellSize(ESRI.ArcGIS.GeoAnalyst.esriRasterEnvSettingEnum.esriRasterEnvValue, pPnt.X)
            ' The analysis extent is the envelope of that intersection, so the output does not
            ' reach past the source raster.
            pEnv.SetExtent(ESRI.ArcGIS.GeoAnalyst.esriRasterEnvSettingEnum.esriRasterEnvValue, pPolygon30.Envelope)
            pRaster = pInRasterLayer.Raster

            ' With selectInside True, the cells inside the polygon are kept.
            pClipGeoDs = pRasterOp.Polygon(pRaster, pPolygon30, True)
            ' The existence check comes after the extraction but before saving, so an existing
            ' file is never overwritten and the result is Nothing.
            If My.Computer.FileSystem.FileExists(strFileName) = True Then
                lstReport.Items.Add("          出现错误，本栅格图层提取时被中断。错误原因： " & strFileName & " 文件已存在。")
                lstReport.Items.Add(" ")
                ClipRaster = Nothing
                Exit Function
            End If

            pDS = pClipGeoDs

            pWorkspaceFactory = New RasterWorkspaceFactory
            ' The workspace is the folder of strFileName; the dataset is saved there under
            ' strFileName's own name in the given Format.
            WorkSpace = pWorkspaceFactory.OpenFromFile(System.IO.Path.GetDirectoryName(strFileName), 0)
            Try
                ' A SaveAs exception is caught here, so the function goes on to return the
                ' extracted dataset and log completion.
                pDS.SaveAs(System.IO.Path.GetFileName(strFileName), WorkSpace, Format)
            Catch ex As Exception

            End Try


            pRasterBandColl = pClipGeoDs
            ' The returned dataset is taken from band 0 of the extraction result.
            ClipRaster = pRasterBandColl.Item(0).RasterDataset

            pNewEnv = Nothing

            pEnv = Nothing
            pRasterOp = Nothing
            lstReport.Items.Add("          数据提取完成。")
            lstReport.Items.Add(" ")
        Catch ex As Exception
            lstReport.Items.Add("          出现错误，本栅格图层提取时被中断。错误原因： " & ex.Message)
            lstReport.Items.Add(" ")
            ClipRaster = Nothing
        End Try

    End Function
    '裁切分析里面的Function，用于分析裁切，即自身不存文件
    ''' <summary>
    ''' 按图形裁切栅格图层
    ''' </summary>
    ''' <param name="pInRasterLayer">在图层</param> 
    ''' <param name="pGeometry">裁切图形(IGeometry)</param>
    ''' <param name="strFileName">输出文件完整路径(String)</param>
    ''' <param name="Format">输出文件格式(String)</param>
    ''' <param name="dCellSizeX">输出文件单元大小(Double)</param>
    ''' <param name="lstReport">消息列表(ListBox)</param>
    Public Function ClipRaster1(ByVal pInRasterLayer As IRasterLayer, _
                                 ByVal pGeometry As IGeometry, _
                                   ByVal strFileName As String, _
                                   ByVal Format As String, ByVal dCellSizeX As Double, ByVal pNewSpatialReference As ISpatialReference, _
                                   ByVal lstReport As ListBox) As IRaster

        ' Differs from ClipRaster: the clip polygon is not intersected with the raster extent, the
        ' extent is snapped to the source grid, and the extracted IRaster is returned.
        Dim pGeometryPolygon As IPolygon
        Dim pPnt As IPnt
        Dim pRasterOp As ESRI.ArcGIS.SpatialAnalyst.IExtractionOp
        Dim pRaster As IRaster
        Dim pClipGeoDs As IRaster
        Dim pEnv As ESRI.ArcGIS.GeoAnalyst.IRasterAnalysisEnvironment
        Dim pNewEnv As IEnvelope

        Dim pNewPoint As IPointCollection

        Try


            lstReport.Items.Add("   ==========开始处理图层 " & pInRasterLayer.Name & " 数据...")
            ' As in ClipRaster, the caller's geometry is projected in place.
            pGeometry.Project(pNewSpatialReference)

            If TypeOf pGeometry Is IEnvelope Then

                pGeometryPolygon = New Polygon
                pGeometryPolygon.SpatialReference = pNewSpatialReference
                pNewPoint = pGeometryPolygon


                ' The envelope is turned into a closed ring LL, LR, UR, UL, LL.
                pNewPoint.AddPoint(pGeometry.Envelope.LowerLeft)
                pNewPoint.AddPoint(pGeometry.Envelope.LowerRight)
                pNewPoint.AddPoint(pGeometry.Envelope.UpperRight)

                pNewPoint.AddPoint(pGeometry.Envelope.UpperLeft)
                pNewPoint.AddPoint(pGeometry.Envelope.LowerLeft)

            ElseIf TypeOf pGeometry Is IPolygon Then
                pGeometryPolygon = pGeometry
            Else
                ClipRaster1 = Nothing
                lstReport.Items.Add("          出现错误，支持多边形或矩形裁切。")
                lstReport.Items.Add(" ")
                Exit Function

            End If

            pRasterOp = New RasterExtractionOp
            pEnv = pRasterOp

            pPnt = New Pnt
            pPnt.X = dCellSizeX
            pPnt.Y = dCellSizeX

            pNewEnv = New Envelope
            pNewEnv = pGeometryPolygon.Envelope

            '============对栅格进行矫正====================
            pNewEnv.XMin = pInRasterLayer.AreaOfInterest.XMin + Math.Round((pNewEnv.XMin - pInRasterLayer.AreaOfInterest.XMin) / dCellSizeX - 0.5) * dCellSizeX
            pNewEnv.YMin = pInRasterLayer.AreaOfInterest.YMin + Math.Round((pNewEnv.YMin - pInRasterLayer.AreaOfInterest.YMin) / dCellSizeX - 0.5) * dCellSizeX
            pNewEnv.XMax = pInRasterLayer.AreaOfInterest.XMin + Math.Round((pNewEnv.XMax - pInRasterLayer.AreaOfInterest.XMin) / dCellSizeX + 0.5) * dCellSizeX
            pNewEnv.YMax = pInRasterLayer.AreaOfInterest.YMin + Math.Round((pNewEnv.YMax - pInRasterLayer.AreaOfInterest.YMin) / dCellSizeX + 0.5) * dCellSizeX

            pEnv.OutSpatialReference = pNewSpatialReference
            pEnv.SetCellSize(ESRI.ArcGIS.GeoAnalyst.esriRasterEnvSettingEnum.esriRasterEnvValue, pPnt.X)
            ' The snapped envelope keeps the output cells aligned with the input cell grid at the
            ' given size.
            pEnv.SetExtent(ESRI.ArcGIS.GeoAnalyst.esriRasterEnvSettingEnum.esriRasterEnvValue, pNewEnv)
            pRaster = pInRasterLayer.Raster

            ' Extraction uses the full clip polygon, keeping the cells inside it.
            pClipGeoDs = pRasterOp.Polygon(pRaster, pGeometryPolygon, True)

            ClipRaster1 = pClipGeoDs

            pNewEnv = Nothing

            pEnv = Nothing
            pRasterOp = Nothing
            lstReport.Items.Add("          数据提取完成。")
            lstReport.Items.Add(" ")
        Catch ex As Exception
            ' Errors are logged and the result is Nothing, as in ClipRaster.
            lstReport.Items.Add("          出现错误，本栅格图层提取时被中断。错误原因： " & ex.Message)
            lstReport.Items.Add(" ")
            ClipRaster1 = Nothing
        End Try

    End Function
End Module
