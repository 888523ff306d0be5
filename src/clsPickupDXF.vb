' Writes map data to a DXF text file through file number 1, and clips feature layers against a
' boundary polygon before passing each kept feature to Write_Feature. Open_DXF must run first; the
' header, tables and blocks sections follow in that order, and Close_DXF ends the file. Every
' writer prints to unit 1, so only one export can be open at a time. The header extents come from
' m_pPolygon's envelope, so it must be set before Write_Header. ClipInFC2OutFC selects and cuts
' features by geometry type, ClipSelectInFC2OutFC sends every feature unchanged, and both report
' progress to the given list box, label and progress bar.
Option Strict Off
Option Explicit On 

Imports DWGCORE_COMLib


Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Output
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase

Partial Public Class clsPickupDXF


#Region "类成员及属性定义"
    Private m_LayerColl As Collection
    Public m_pLayerQueryDefs As Collection
    Public m_pMap As IMap
    ''' <summary>
    ''' Boundary whose envelope supplies the $EXTMIN and $EXTMAX values written by Write_Header.
    ''' </summary>
    Public m_pPolygon As IPolygon
    Public m_pDXFTemplete As clsDXFTemplete
    Public sCodeName As String
    Public sScale As String
    Public targeWorkspace As IWorkspace

    Private tblCnt As Integer = 0

#End Region

#Region "打开DXF文件"
    ''' <summary>
    ''' Opens sFile for sequential output as file number 1, creating it or replacing its contents;
    ''' every print in this class goes to that number. An error is shown in a message box and not
    ''' passed on, so the caller gets no sign that the open failed.
    ''' </summary>
    Public Sub Open_DXF(ByVal sFile As String)
        Try
            FileOpen(1, sFile, OpenMode.Output)
        Catch ex As Exception
            MsgBox("Open_DXF: " & ex.Message)
        End Try
    End Sub
#End Region

#Region "关闭DXF文件"
    Public Sub Close_DXF()
        ' Closes unit 1, which flushes everything the other methods printed; call it once, after
        ' the last section has been written.
        FileClose(1)
    End Sub
#End Region

#Region "写文件头"
    Public Sub Write_Header()
        Try

            Dim pLowLeft As IPoint
            Dim pTopRight As IPoint
            Dim pEnv As IEnvelope
            ' Only the envelope corners are used, so the extents are the bounding rectangle of the
            ' boundary, not its outline.
            pEnv = m_pPolygon.Envelope
            pLowLeft = New ESRI.ArcGIS.Geometry.Point
            pLowLeft.X = pEnv.LowerLeft.X
            pLowLeft.Y = pEnv.LowerLeft.Y
            pLowLeft.Z = 0
            pTopRight = New ESRI.ArcGIS.Geometry.Point
            pTopRight.X = pEnv.UpperRight.X
            pTopRight.Y = pEnv.UpperRight.Y
            pTopRight.Z = 0

            ' DXF is written as pairs of lines, a group code and then its value: 0 starts a
            ' section or marks its end, 2 names the section, 9 names a header variable, 1 gives a
            ' text value, and 10 and 20 give X and Y.
            PrintLine(1, CStr(0))
            PrintLine(1, "SECTION")
            PrintLine(1, CStr(2))
            PrintLine(1, "HEADER")
            PrintLine(1, CStr(9))
            PrintLine(1, "$ACADVER")
            PrintLine(1, CStr(1))
            PrintLine(1, "AC1009")
            PrintLine(1, 9)
            PrintLine(1, "$EXTMIN")
            PrintLine(1, 10)
            ' CStr formats the Double with the current culture, so the decimal separator follows
            ' the machine's regional settings.
            PrintLine(1, CStr(pLowLeft.X))
            PrintLine(1, 20)
            PrintLine(1, CStr(pLowLeft.Y))
            PrintLine(1, 9)
            PrintLine(1, "$EXTMAX")
            PrintLine(1, 10)
            PrintLine(1, CStr(pTopRight.X))
            PrintLine(1, 20)
            PrintLine(1, CStr(pTopRight.Y))
            PrintLine(1, 0)
            PrintLine(1, "ENDSEC")

        Catch ex As Exception
            ' Errors are shown and swallowed, and any part of the section already printed stays in
            ' the file.
            MsgBox("Write_Header: " & ex.Message)
            Exit Sub
        End Try

    End Sub

#End Region

#Region "写表属性"
    ''' <summary>
    ''' The viewport and layer calls run between this method's SECTION and ENDSEC markers, so
    ''' whatever they print lands inside TABLES, with viewport entries before layer entries.
    ''' </summary>
    Public Sub Write_Tables()
        Try
            PrintLine(1, 0)
            PrintLine(1, "SECTION")
            PrintLine(1, 2)
            PrintLine(1, "TABLES")

            Write_VPort_Information()
            Write_Layer_Information()

            PrintLine(1, 0)
            PrintLine(1, "ENDSEC")
        Catch ex As Exception
            MsgBox("Write_Tables: " & ex.Message)
            Exit Sub
        End Try
    End Sub
#End Region

#Region "写块"
    ''' <summary>
    ''' Writes a BLOCKS section that holds no block definitions, only its start and end markers.
    ''' </summary>
    Public Sub Write_Blocks()
        Try
            PrintLine(1, 0)
            PrintLine(1, "SECTION")
            PrintLine(1, 2)
            PrintLine(1, "BLOCKS")
            PrintLine(1, 0)
            PrintLine(1, "ENDSEC")
        Catch ex As Exception
            MsgBox("Write_Blocks: " & ex.Message)
            Exit Sub
        End Try
    End Sub

#End Region

#Region "裁切数据到文件地理数据库"
    ''' <summary>
    ''' Extracts the features of one layer that fall within pPolygon and hands each kept shape to
    ''' Write_Feature. Returns True only when the feature loop runs to the end. A per-feature error
    ''' is logged and skipped, while an error outside the loop, or a layer with no matching
    ''' features, leaves the result False.
    ''' </summary>
    Public Function ClipInFC2OutFC(ByVal pInFeatureLayer As IFeatureLayer, ByVal pPolygon As IPolygon, ByVal strWhereClause As String, ByVal pNewSpatialReference As ISpatialReference, ByVal lstReport As ListBox, ByVal lbLayerMessage As System.Windows.Forms.Label, ByVal ProgressBar2 As System.Windows.Forms.ProgressBar) As Boolean
        ClipInFC2OutFC = False
        Try
            lstReport.Items.Add("   ==========开始处理图层 " & pInFeatureLayer.Name & " 数据...")
            Dim pInFeatureClass As IFeatureClass
            Dim pInGeoDataset As IGeoDataset
            Dim pDataset As IDataset
            Dim pTopoOperator As ITopologicalOperator3
            Dim pOutFeatureBuffer As IFeatureBuffer
            Dim pOutFeatureCursor As IFeatureCursor
            Dim i17 As Long
            Dim i As Long


            '获取输入数据集
            pInFeatureClass = pInFeatureLayer.FeatureClass
            pInGeoDataset = pInFeatureLayer
            Dim pInSpatialRef As ISpatialReference = pInGeoDataset.SpatialReference
            pInFeatureLayer.SpatialReference = pInGeoDataset.SpatialReference
            pDataset = pInFeatureClass
            ' Project changes pPolygon itself into the layer's spatial reference, so the filter
            ' and the clipping compare like coordinates, and the caller's polygon stays in this
            ' layer's reference afterwards.
            pPolygon.Project(pInSpatialRef)

            Dim pSpatialFilter As ISpatialFilter
            pSpatialFilter = New SpatialFilter
            With pSpatialFilter
                .WhereClause = strWhereClause
                .Geometry = pPolygon
                .GeometryField = pInFeatureClass.ShapeFieldName
                ' Annotation is selected only when it lies wholly inside the boundary and is
                ' written uncut. Every other type is selected when it meets the boundary at all
                ' and is clipped below.
                If pInFeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelContains
                Else
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                End If
            End With


            ' Counts with the same filter the search uses, so the progress bar and the final
            ' report are based on the candidate features.
            i17 = pInFeatureClass.FeatureCount(pSpatialFilter)
            If i17 = 0 Then
                lstReport.Items.Add("          在裁切范围内没有数据，本图层没有数据提取。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                ' Leaves with the default False and skips the blank line added at the end, since
                ' two spacer lines have just been written.
                Exit Function
            End If

            lbLayerMessage.Text = "开始裁切图层 『" & pInFeatureLayer.Name & "』 的有关要素..."
            lbLayerMessage.Refresh()
            ProgressBar2.Step = 1
            ProgressBar2.Minimum = 0
            ' Set one above the count so the per-feature increments stay within range; for
            ' example, 50 features end the bar at 50 of 51.
            ProgressBar2.Maximum = i17 + 1
            ProgressBar2.Value = 0
            ProgressBar2.Refresh()

            Dim pPoint2 As IPoint
            pPoint2 = New ESRI.ArcGIS.Geometry.Point
            pPoint2.SpatialReference = pNewSpatialReference

            i = 0
            Dim pInFeatureCursor As IFeatureCursor
            Dim pInFeature As IFeature
            ' Passing False makes the cursor non-recycling, so each feature it returns is a
            ' separate object.
            pInFeatureCursor = pInFeatureClass.Search(pSpatialFilter, False)
            pInFeature = pInFeatureCursor.NextFeature


            While Not pInFeature Is Nothing
                Try
                    ProgressBar2.Value = ProgressBar2.Value + 1

                    If pInFeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                        Write_Feature(pInFeatureLayer, pInFeature, pInFeature.Shape)
                    Else

                        Select Case pInFeatureClass.ShapeType

                            Case esriGeometryType.esriGeometryPoint

                                Dim pRel2 As IRelationalOperator
                                pRel2 = pPolygon
                                ' Contains is false for a point that lies exactly on the boundary,
                                ' so such points are dropped even though the Intersects filter
                                ' returned them.
                                If pRel2.Contains(pInFeature.Shape) Then
                                    Write_Feature(pInFeatureLayer, pInFeature, pInFeature.Shape)
                                End If
                            Case esriGeometryType.esriGeometryMultipoint
                                Dim pNewGeometry As IGeometry
                                pTopoOperator = pPolygon
                                ' Simplify puts the boundary into the topologically correct form
                                ' that Intersect needs. It runs once per feature because
                                ' pTopoOperator is pointed at the same polygon each time.
                                pTopoOperator.Simplify()
                                ' The dimension-0 intersection only decides whether any point lies
                                ' inside; the whole original multipoint is written, not the cut
                                ' one.
                                pNewGeometry = pTopoOperator.Intersect(pInFeature.Shape, esriGeometryDimension.esriGeometry0Dimension)
                                If Not pNewGeometry Is Nothing And Not pNewGeometry.IsEmpty Then
                                    Write_Feature(pInFeatureLayer, pInFeature, pInFeature.Shape)
                                End If
                            Case esriGeometryType.esriGeometryPolyline
                                Dim pNewPolyline As IPolyline
                                pTopoOperator = pPolygon
                                pTopoOperator.Simplify()

                                Try

                                    ' Dimension 1 keeps only the parts of the line inside the
                                    ' boundary, and that cut polyline is what gets written.
                                    pNewPolyline = pTopoOperator.Intersect(pInFeature.Shape, esriGeometryDimension.esriGeometry1Dimension)

                                    If Not pNewPolyline Is Nothing And Not pNewPolyline.IsEmpty Then
                                        Write_Feature(pInFeatureLayer, pInFeature, pNewPolyline)
                                    Else
                                        '判断输入要素与内缩后的裁切边界相切时输出
                                        pTopoOperator = pPolygon
                                        ' A line that yields no cut part is tested against the
                                        ' boundary shrunk inward by one hundredth of its envelope
                                        ' width; for example, a width of 2000 gives a buffer of
                                        ' -20. If the line touches that shrunk outline, the whole
                                        ' uncut line is written.
                                        Dim pOutPolygon As IPolygon = pTopoOperator.Buffer(-pPolygon.Envelope.Width / 100)
                                        pTopoOperator = pOutPolygon
                                        pTopoOperator.Simplify()
                                        Dim pRel As IRelationalOperator
                                        pRel = pTopoOperator
                                        If pRel.Touches(pInFeature.Shape) = True Then
                                            Write_Feature(pInFeatureLayer, pInFeature, pInFeature.Shape)
                                        End If
                                    End If
                                Catch ex As Exception
                                    ' If the intersection throws, the uncut line is written. Any
                                    ' error from that write is passed on, so the feature is
                                    ' reported as not extracted.
                                    Write_Feature(pInFeatureLayer, pInFeature, pInFeature.Shape)
                                End Try

                            Case esriGeometryType.esriGeometryPolygon
                                Dim pUsedGeometry As IGeometry
                                Dim pNewPolygon As IGeometry
                                Dim pArea As IArea
                                Dim dblThreshold As Double
                                ' ShapeCopy returns a separate geometry, so the intersection works
                                ' on a copy rather than on the feature's stored shape.
                                pUsedGeometry = pInFeature.ShapeCopy
                                pTopoOperator = pPolygon
                                pTopoOperator.Simplify()
                                pNewPolygon = pTopoOperator.Intersect(pUsedGeometry, esriGeometryDimension.esriGeometry2Dimension)
                                If Not pNewPolygon.IsEmpty Then
                                    pArea = pNewPolygon

                                    ' Cut pieces at or below the threshold are not written. The
                                    ' threshold is 0.000000002 square units when the boundary uses
                                    ' a geographic coordinate system and 0.000001 otherwise, in
                                    ' the boundary's own area units.
                                    If TypeOf pPolygon.SpatialReference Is IGeographicCoordinateSystem Then
                                        dblThreshold = 0.000000002
                                    Else
                                        dblThreshold = 0.000001
                                    End If

                                    If pArea.Area > dblThreshold Then
                                        Write_Feature(pInFeatureLayer, pInFeature, pNewPolygon)
                                    End If
                                ElseIf Not CType(pPolygon, IRelationalOperator).Touches(pUsedGeometry) Then
                                    Write_Feature(pInFeatureLayer, pInFeature, pInFeature.ShapeCopy)

                                End If
                        End Select
                    End If
                    ' Counts every feature that finished without an exception, including ones the
                    ' tests above did not write, so the reported success count can exceed the
                    ' number of shapes sent out.
                    i = i + 1
                Catch ex As Exception
                    ' A failure on one feature is logged with its object ID, and the loop goes on
                    ' to the next feature.
                    lstReport.Items.Add("          源图层中对象ID为 " & CStr(pInFeature.OID) & " 的要素出现错误，该对象没有被提取出。错误原因：" & ex.Message)
                End Try
                pInFeature = pInFeatureCursor.NextFeature
            End While

            pOutFeatureBuffer = Nothing
            pOutFeatureCursor = Nothing
            pSpatialFilter = Nothing
            pTopoOperator = Nothing
            pInFeatureCursor = Nothing
            pPoint2 = Nothing

            ' The references are dropped and a collection is forced so that the runtime can
            ' release the cursor and geometry objects before the next layer.
            System.GC.Collect()
            ClipInFC2OutFC = True
            lstReport.Items.Add("          数据提取完成。数据总数：" & CStr(i17) & " 。其中成功处理的有： " & CStr(i))
            lstReport.Items.Add(" ")
        Catch ex As Exception
            lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " & ex.Message)
            lstReport.Items.Add(" ")
        End Try
        ' Reached after success or after an outer error, but not after the early exit for an empty
        ' selection.
        lstReport.Items.Add("")
    End Function
#End Region

#Region "裁切选定的数据"
    ''' <summary>
    ''' Sends every feature of the layer's feature class to Write_Feature with its shape unchanged.
    ''' The search uses no filter, so neither a boundary nor a where clause limits what is written.
    ''' </summary>
    Public Function ClipSelectInFC2OutFC(ByVal pInFeatureLayer As IFeatureLayer, ByVal pNewSpatialReference As ISpatialReference, ByVal lstReport As ListBox, ByVal lbLayerMessage As System.Windows.Forms.Label, ByVal ProgressBar2 As System.Windows.Forms.ProgressBar) As Boolean
        Try
            lstReport.Items.Add("   ==========开始处理图层 " & pInFeatureLayer.Name & " 数据...")
            Dim pInFeatureClass As IFeatureClass
            Dim pInGeoDataset As IGeoDataset
            Dim i17 As Long

            pInFeatureClass = pInFeatureLayer.FeatureClass
            pInGeoDataset = pInFeatureLayer
            Dim pInSpatialRef As ISpatialReference = pInGeoDataset.SpatialReference
            pInFeatureLayer.SpatialReference = pInGeoDataset.SpatialReference
            ' Passing Nothing counts all rows of the class, which is the same set the unfiltered
            ' search below returns.
            i17 = pInFeatureClass.FeatureCount(Nothing)
            lbLayerMessage.Text = "开始裁切图层 『" & pInFeatureLayer.Name & "』 的有关要素..."
            lbLayerMessage.Refresh()
            ProgressBar2.Step = 1
            ProgressBar2.Minimum = 0
            ProgressBar2.Maximum = i17 + 1
            ProgressBar2.Value = 0
            ProgressBar2.Refresh()

            Dim i As Long
            i = 0
            Dim pInFeatureCursor As IFeatureCursor
            Dim pInFeature As IFeature
            pInFeatureCursor = pInFeatureClass.Search(Nothing, False)
            pInFeature = pInFeatureCursor.NextFeature

            Do Until pInFeature Is Nothing
                Try
                    ProgressBar2.Value = ProgressBar2.Value + 1
                    Write_Feature(pInFeatureLayer, pInFeature, pInFeature.Shape)
                    ' Counts only features whose write raised no exception; failures are logged
                    ' and skipped.
                    i = i + 1
                Catch ex As Exception
                    lstReport.Items.Add("          源图层中对象ID为 " & CStr(pInFeature.OID) & " 的要素出现错误，该对象没有被提取出。错误原因：" & ex.Message)
                End Try
                pInFeature = pInFeatureCursor.NextFeature
            Loop
            System.GC.Collect()
            lstReport.Items.Add("          数据提取完成。数据总数：" & CStr(i17) & " 。其中成功处理的有： " & CStr(i))
            lstReport.Items.Add(" ")
            ' Set only after the loop completes. Because of the Exit Function that follows, the
            ' blank line at the end is written only on the error path.
            ClipSelectInFC2OutFC = True
            Exit Function
        Catch ex As Exception
            ' An error outside the loop ends this layer and leaves the return value at its default
            ' of False.
            lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " & ex.Message)
            lstReport.Items.Add(" ")
        End Try
        lstReport.Items.Add("")
    End Function
#End Region

End Class
