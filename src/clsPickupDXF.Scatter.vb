' Clips features of one input layer against a polygon, writes them reprojected into a newly
' created feature class, then passes that class to DoScatterFea. ClipInFC2OutFC writes shapes only
' into a temporary class in a personal geodatabase beside the workspace, and it scatters without a
' target workspace. DoStrike2DXF writes into a layer-named class at a given path, copies
' attributes, delegates polylines to SplitAndGetLineFeature and scatters into targeWS. Both move
' the caller's polygon into the layer's reference, filter with it and walk a search cursor,
' reporting and skipping any feature that throws. Progress goes to the supplied list box, label
' and progress bar.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB

Imports ESRI.ArcGIS.Carto

Partial Public Class clsPickupDXF

    ''' <summary>
    ''' Returns True only when the whole loop and the scatter step ran. It returns False when the
    ''' target class could not be created, when no feature passes the filter, or when an error
    ''' outside the per-feature handling stops the layer. Attributes are not copied here, so each
    ''' written feature gets only its shape or annotation element.
    ''' </summary>
    Public Function ClipInFC2OutFC(ByVal pInFeatureLayer As IFeatureLayer, ByVal pPolygon As IPolygon, _
                        ByVal strWhereClause As String, ByVal pNewSpatialReference As ISpatialReference, _
                        ByVal sWorkspacePath As String, _
                        ByVal lstReport As System.Windows.Forms.ListBox, _
                        ByVal lbLayerMessage As System.Windows.Forms.Label, _
                        ByVal ProgressBar2 As System.Windows.Forms.ProgressBar) As Boolean

        Dim bAns As Boolean = False
        'Open input dataset
        Dim pInDataset As IDataset = pInFeatureLayer

        'Temporary feature class in a personal geodatabase beside the workspace
        Dim sWorkspaceFile As String = sWorkspacePath
        ' tblCnt is a class field bumped after each use, so repeated calls get distinct class
        ' names: tblCnt 3 gives "sTmpFeaCls_3", and the next call uses "sTmpFeaCls_4".
        Dim sTmpFeaClsName As String = "sTmpFeaCls_" & tblCnt.ToString()
        Dim sTmpMdbName As String
        Dim sParentPath As String = My.Computer.FileSystem.GetParentPath(sWorkspaceFile)
        ' The temporary database sits in the workspace's parent folder, so a workspace path
        ' "C:\data\sheet1.mdb" gives "C:\data\sTmp_sheet1.mdb". The leading backslash is needed
        ' because GetParentPath returns the folder without a trailing separator.
        sTmpMdbName = "\sTmp_" & System.IO.Path.GetFileNameWithoutExtension(sWorkspaceFile)
        sTmpMdbName = sTmpMdbName & ".mdb"
        tblCnt = tblCnt + 1
        Dim pLayFeaCls As IFeatureClass
        Dim pCloneCursor As IFeatureCursor
        Dim pCloneBuffer As IFeatureBuffer
        ' Annotation needs an annotation class, as in DoStrike2DXF, for its features to take their
        ' elements.
        If pInFeatureLayer.FeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
            pLayFeaCls = Me.CreateAnnoFeatureClassFromFDOAnnoFC(pInFeatureLayer, sParentPath & sTmpMdbName, sTmpFeaClsName, pNewSpatialReference, False, lstReport)
        Else
            pLayFeaCls = CreateFeatureClassFromFC(pInFeatureLayer, sParentPath & sTmpMdbName, sTmpFeaClsName, pNewSpatialReference, False, lstReport)
        End If
        ' The creators report their own failures. The cursor and buffer are created before the
        ' Try, so a failure to open the cursor escapes this function.
        If pLayFeaCls Is Nothing Then GoTo ExitHere2
        ' Insert(True) opens a buffered insert cursor, so rows queue until Flush after the loop.
        ' One reusable buffer is filled and inserted for each written non-annotation feature.
        pCloneCursor = pLayFeaCls.Insert(True)
        pCloneBuffer = pLayFeaCls.CreateFeatureBuffer()
        Try
            lstReport.Items.Add("   ==========开始处理图层 " & pInFeatureLayer.Name & " 数据...")

            'Open input feature class
            Dim pInFeatureClass As IFeatureClass

            pInFeatureClass = pInFeatureLayer.FeatureClass
            Dim pGeoDataset As IGeoDataset
            pGeoDataset = pInFeatureLayer
            ' The layer's own reference is the source reference throughout: the clip polygon is
            ' moved into it for filtering, and annotation geometry is tagged with it before
            ' reprojection.
            Dim pdInSpatialReference As ISpatialReference = pGeoDataset.SpatialReference
            pInFeatureLayer.SpatialReference = pGeoDataset.SpatialReference

            Dim pInFeatureWorkSpace As IDataset
            pInFeatureWorkSpace = pInFeatureClass

            ' Project changes the caller's polygon in place, so after this call the polygon passed
            ' in is in the layer's reference. Every geometric test below relies on both shapes
            ' sharing that reference.
            pPolygon.Project(pdInSpatialReference)

            'Spatial filter
            Dim pSpatialFilter As ISpatialFilter
            pSpatialFilter = New SpatialFilterClass
            With pSpatialFilter
                ' Annotation must lie wholly inside the polygon to be selected, while other
                ' features need only intersect it; the where clause narrows both.
                .WhereClause = strWhereClause
                .Geometry = pPolygon
                .GeometryField = pInFeatureClass.ShapeFieldName
                If pInFeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelContains
                Else
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                End If
            End With

            Dim iInputCount As Long, iCount As Long
            ' The count uses the same filter as the search cursor, so it sets the progress range
            ' and the total in the final report. A count of zero ends the call early with False.
            iInputCount = pInFeatureClass.FeatureCount(pSpatialFilter)

            If iInputCount = 0 Then
                ' Reports that nothing lies in the clip area, followed by two blank entries.
                lstReport.Items.Add("          在裁切范围内没有数据，本图层没有数据提取。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                GoTo ExitHere2
            End If
            Dim pFeatureCursor As IFeatureCursor
            Dim pInFeature As IFeature
            Dim pClonePolygon As ESRI.ArcGIS.esriSystem.IClone
            Dim pAnnoFeature As IAnnotationFeature
            Dim pElement As IElement
            Dim AreaTolerance As Double
            Dim pInGeometry As IGeometry
            Dim pGeometryCopy As IGeometry
            Dim pInterGeometry As IGeometry
            Dim pTopoOp As ITopologicalOperator3

            lbLayerMessage.Text = "开始裁切图层 『" & pInFeatureLayer.Name & "』 的有关要素..."
            lbLayerMessage.Refresh()
            ProgressBar2.Step = 1
            ProgressBar2.Minimum = 0
            ' Maximum is one above the count, so the single increment per fetched feature stays in
            ' range; for example, 250 features end at value 250 of 251.
            ProgressBar2.Maximum = iInputCount + 1
            ProgressBar2.Value = 0
            ProgressBar2.Refresh()

            Dim pPoint As IPoint
            'Cliping
            pPoint = New ESRI.ArcGIS.Geometry.Point
            pPoint.SpatialReference = pNewSpatialReference

            iCount = 0
            'Retrieve the input feature cursor
            pFeatureCursor = pInFeatureClass.Search(pSpatialFilter, False)
            pInFeature = pFeatureCursor.NextFeature
            ' Each pass handles one feature inside its own Try. iCount rises only when the branch
            ' finishes without an exception, so features tested but not written, such as points
            ' outside the polygon, still count as processed.
            Do Until pInFeature Is Nothing
                Try
                    ProgressBar2.Value = ProgressBar2.Value + 1
                    If pInFeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                        ' The annotation element is cloned rather than shared, then given to a new
                        ' feature created directly on the target class, bypassing the insert
                        ' cursor. A feature with no element is skipped without being counted.
                        pAnnoFeature = pInFeature
                        pClonePolygon = pAnnoFeature.Annotation
                        pElement = pClonePolygon.Clone
                        If pElement Is Nothing Then pInFeature = pFeatureCursor.NextFeature : Continue Do

                        Dim pOutFeature As IFeature
                        Dim pOutAnnoFeature As IAnnotationFeature
                        pOutFeature = pLayFeaCls.CreateFeature
                        pOutAnnoFeature = pOutFeature
                        pOutAnnoFeature.Annotation = pElement
                        pInGeometry = pOutAnnoFeature.Annotation.Geometry
                        ' Project needs a known source reference, so the element geometry is first
                        ' tagged with the layer's reference and then projected to the new one.
                        pInGeometry.SpatialReference = pdInSpatialReference
                        pInGeometry.Project(pNewSpatialReference)

                        ' Store writes this annotation feature at once, independent of the insert
                        ' cursor's flush.
                        pOutFeature.Store()

                    Else
                        Select Case (pInFeatureClass.ShapeType)
                            Case esriGeometryType.esriGeometryPoint
                                Dim pRelOp As IRelationalOperator
                                pRelOp = pPolygon
                                ' A point is written only when the polygon contains it; points
                                ' outside are dropped.
                                If pRelOp.Contains(pInFeature.Shape) Then
                                    pCloneBuffer.Shape = pInFeature.Shape
                                    pCloneBuffer.Shape.Project(pNewSpatialReference)
                                    pCloneCursor.InsertFeature(pCloneBuffer)
                                End If
                            Case esriGeometryType.esriGeometryMultipoint
                                pTopoOp = pPolygon
                                ' Simplify makes the clip polygon topologically correct, which the
                                ' topological operator expects before Intersect.
                                pTopoOp.Simplify()
                                ' Intersecting with a 0-dimension result keeps only those points
                                ' of the multipoint that fall in the polygon.
                                pInGeometry = pTopoOp.Intersect(pInFeature.Shape, esriGeometryDimension.esriGeometry0Dimension)
                                If Not (pInGeometry Is Nothing) And Not (pInGeometry.IsEmpty) Then
                                    pCloneBuffer.Shape = pInGeometry
                                    pCloneBuffer.Shape.Project(pNewSpatialReference)
                                    pCloneCursor.InsertFeature(pCloneBuffer)
                                End If
                            Case esriGeometryType.esriGeometryPolyline
                                '====================================================================================
                                '对ESRI的一个缺陷的补充性处理－－在ESRI中经常油一些要素在裁剪地图的边缘上，要素本身并没和地图范围相交，
                                '只是几乎要淹没在地图的边缘边上，这个通常属于要素定义不准确造成的。但是要把这个作为完整的要素提取出来
                                '为此，采取将裁剪框多加一点的方式，这样就可以和其它一样，作为完整的要素提取出去

                                Dim pIntGeoPoly As IPolygon
                                Dim pRelOpPoly As IRelationalOperator

                                Dim pInterPolyline As IPolyline
                                pTopoOp = pPolygon
                                pTopoOp.Simplify()
                                Try
                                    'Intersect Line
                                    pInterPolyline = pTopoOp.Intersect(pInFeature.Shape, esriGeometryDimension.esriGeometry1Dimension)
                                    If Not (pInterPolyline Is Nothing) And Not (pInterPolyline.IsEmpty) Then
                                        pCloneBuffer.Shape = pInterPolyline
                                        pCloneBuffer.Shape.Project(pNewSpatialReference)
                                        pCloneCursor.InsertFeature(pCloneBuffer)
                                    Else
                                        pTopoOp = pPolygon
                                        ' When nothing lies inside, the polygon is shrunk inward
                                        ' by one hundredth of its envelope width (for a width of
                                        ' 1000, by 10 units). A line that touches that shrunken
                                        ' shape is then copied whole.
                                        pIntGeoPoly = pTopoOp.Buffer(-pPolygon.Envelope.Width / 100)
                                        pTopoOp = pIntGeoPoly
                                        pTopoOp.Simplify()
                                        pRelOpPoly = pTopoOp         'IRelationalOperator
                                        If pRelOpPoly.Touches(pInFeature.Shape) Then
                                            pCloneBuffer.Shape = pInFeature.Shape
                                            pCloneBuffer.Shape.Project(pNewSpatialReference)
                                            pCloneCursor.InsertFeature(pCloneBuffer)
                                        End If
                                    End If
                                Catch ex As System.Exception
                                    Try
                                        ' If the intersection or the buffering throws, the
                                        ' unclipped line is written instead. Any further failure
                                        ' is ignored, so the feature still counts as processed.
                                        pCloneBuffer.Shape = pInFeature.Shape
                                        pCloneBuffer.Shape.Project(pNewSpatialReference)
                                        pCloneCursor.InsertFeature(pCloneBuffer)
                                    Catch ex4 As System.Exception
                                    End Try
                                End Try

                            Case esriGeometryType.esriGeometryPolygon
                                pGeometryCopy = pInFeature.ShapeCopy
                                pTopoOp = pPolygon
                                pTopoOp.Simplify()
                                ' The intersection works on a copy of the shape, leaving the
                                ' source feature's geometry as it is.
                                pInterGeometry = pTopoOp.Intersect(pGeometryCopy, esriGeometryDimension.esriGeometry2Dimension)
                                If Not pInterGeometry.IsEmpty Then
                                    Dim pArea As IArea
                                    pArea = pInterGeometry
                                    'Determine the tolerance to use
                                    If TypeOf pPolygon.SpatialReference Is IGeographicCoordinateSystem Then
                                        AreaTolerance = 0.000000002 'Just under 1 square meter
                                    Else
                                        AreaTolerance = 0.000001    'Just under 1 square centimeter
                                    End If

                                    ' For example, in a projected reference a piece with area
                                    ' 0.0000005 is skipped, while one with area 0.01 is written.
                                    If pArea.Area > AreaTolerance Then
                                        pCloneBuffer.Shape = pInterGeometry
                                        pCloneBuffer.Shape.Project(pNewSpatialReference)
                                        pCloneCursor.InsertFeature(pCloneBuffer)
                                    End If
                                ElseIf Not CType(pPolygon, IRelationalOperator).Touches(pGeometryCopy) Then
                                    ' A polygon whose intersection with the clip area is empty is
                                    ' still copied whole, unless it only touches the clip area.
                                    pCloneBuffer.Shape = pInFeature.ShapeCopy
                                    pCloneBuffer.Shape.Project(pNewSpatialReference)
                                    pCloneCursor.InsertFeature(pCloneBuffer)
                                End If
                        End Select
                    End If
                    iCount = iCount + 1
                Catch ex5 As System.Exception
                    ' The message names the feature's object ID and the exception text; the loop
                    ' then moves on to the next feature.
                    lstReport.Items.Add("          源图层中对象ID为 " & CStr(pInFeature.OID) & " 的要素出现错误，该对象没有被提取出。错误原因：" & ex5.Message)
                End Try
                pInFeature = pFeatureCursor.NextFeature
            Loop
            ' Flush writes the rows queued by the buffered insert cursor. It must run before
            ' DoScatterFea selects from the class, or queued rows may be missing from that
            ' selection.
            pCloneCursor.Flush()

            ' Passing Nothing means the scatter step gets no target workspace here, unlike in
            ' DoStrike2DXF.
            DoScatterFea(pLayFeaCls, Nothing)

            pSpatialFilter = Nothing
            pTopoOp = Nothing

            pFeatureCursor = Nothing
            pPoint = Nothing

            pCloneBuffer = Nothing
            pCloneCursor = Nothing
            pLayFeaCls = Nothing

            pInFeatureLayer = Nothing
            ' References are cleared first so the collection can release the COM wrappers of the
            ' cursors and the class.
            GC.Collect()

            ' Success is set only after the loop and the scatter step, so an exception in either
            ' leaves the result False.
            bAns = True
            lstReport.Items.Add("          数据提取完成。数据总数：" & iInputCount & " 。其中成功处理的有： " & iCount)
            lstReport.Items.Add(" ")

        Catch ex As System.Exception
            ' A failure outside the per-feature Try ends the layer; the blank entry below is still
            ' added.
            lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " & ex.Message)
            lstReport.Items.Add(" ")
        End Try
        lstReport.Items.Add("")
' Both early exits jump here, skipping the blank report entry and returning False.
ExitHere2:
        ClipInFC2OutFC = bAns
    End Function


    ''' <summary>
    ''' Works like ClipInFC2OutFC, but writes into a class named after the layer at strPath, copies
    ''' attributes for each written feature, hands polylines to SplitAndGetLineFeature and scatters
    ''' into targeWS. Returns True only when the loop and the scatter step complete.
    ''' </summary>
    Public Function DoStrike2DXF(ByVal pInFeatureLayer As IFeatureLayer, _
                        ByVal strPath As String, ByVal pPolygon As IPolygon, _
                        ByVal strWhereClause As String, ByVal pNewSpatialReference As ISpatialReference, _
                        ByVal Updated As Boolean, _
                        ByVal lstReport As System.Windows.Forms.ListBox, _
                        ByVal lbLayerMessage As System.Windows.Forms.Label, _
                        ByVal ProgressBar2 As System.Windows.Forms.ProgressBar, _
                        ByRef targeWS As IWorkspace) As Boolean
        Dim bAns As Boolean = False
        Try
            Dim strLay As String = pInFeatureLayer.Name
            ' Keeps the text after the last dot as the class name, so "owner.Roads" gives "Roads".
            ' A name with no dot is kept whole, because LastIndexOf returns -1 and the substring
            ' starts at 0.
            strLay = strLay.Substring(strLay.LastIndexOf(".") + 1)
            lstReport.Items.Add("   ==========开始处理图层 " & pInFeatureLayer.Name & " 数据...")

            Dim pLayFeaCls As IFeatureClass
            If pInFeatureLayer.FeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                ' Updated is passed through unchanged to whichever creator is used.
                pLayFeaCls = Me.CreateAnnoFeatureClassFromFDOAnnoFC(pInFeatureLayer, strPath, strLay, pNewSpatialReference, Updated, lstReport)
            Else
                pLayFeaCls = CreateFeatureClassFromFC(pInFeatureLayer, strPath, strLay, pNewSpatialReference, Updated, lstReport)
            End If

            ' If the creator fails, the call ends with False and adds no further report entry; the
            ' creators report their own failures.
            If pLayFeaCls Is Nothing Then GoTo ExitHere2
            'Open input feature class
            Dim pInFeatureClass As IFeatureClass = pInFeatureLayer.FeatureClass

            Dim pGeoDataset As IGeoDataset
            pGeoDataset = pInFeatureLayer
            Dim pdInSpatialReference As ISpatialReference = pGeoDataset.SpatialReference
            pInFeatureLayer.SpatialReference = pGeoDataset.SpatialReference

            Dim pInFeatureWorkSpace As IDataset
            pInFeatureWorkSpace = pInFeatureClass

            pPolygon.Project(pdInSpatialReference)

            'Spatial filter
            Dim pSpatialFilter As ISpatialFilter
            pSpatialFilter = New SpatialFilterClass
            With pSpatialFilter
                .WhereClause = strWhereClause
                .Geometry = pPolygon
                .GeometryField = pInFeatureClass.ShapeFieldName
                If pInFeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelContains
                Else
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                End If
            End With

            Dim iInputCount As Long, iCount As Long
            iInputCount = pInFeatureClass.FeatureCount(pSpatialFilter)

            If iInputCount = 0 Then
                lstReport.Items.Add("          在裁切范围内没有数据，本图层没有数据提取。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                GoTo ExitHere2
            End If
            Dim pFeatureCursor As IFeatureCursor
            Dim pInFeature As IFeature
            Dim pClonePolygon As ESRI.ArcGIS.esriSystem.IClone
            Dim pAnnoFeature As IAnnotationFeature
            Dim pElement As IElement
            Dim AreaTolerance As Double
            Dim pInGeometry As IGeometry
            Dim pGeometryCopy As IGeometry
            Dim pInterGeometry As IGeometry
            Dim pTopoOp As ITopologicalOperator3

            lbLayerMessage.Text = "开始裁切图层 『" & pInFeatureLayer.Name & "』 的有关要素..."
            lbLayerMessage.Refresh()
            ProgressBar2.Step = 1
            ProgressBar2.Minimum = 0
            ProgressBar2.Maximum = iInputCount + 1
            ProgressBar2.Value = 0
            ProgressBar2.Refresh()

            iCount = 0
            'Retrieve the input feature cursor
            pFeatureCursor = pInFeatureClass.Search(pSpatialFilter, False)
            pInFeature = pFeatureCursor.NextFeature
            Dim pFeatureBuffer As IFeatureBuffer
            Dim pFeatureCursor2 As IFeatureCursor
            ' The buffered insert cursor and its buffer are opened only after the count check, so
            ' a layer with no selected features never opens them.
            pFeatureCursor2 = pLayFeaCls.Insert(True)
            pFeatureBuffer = pLayFeaCls.CreateFeatureBuffer()
            Do Until pInFeature Is Nothing

                Try
                    ProgressBar2.Value = ProgressBar2.Value + 1
                    If pInFeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                        pAnnoFeature = pInFeature
                        pClonePolygon = pAnnoFeature.Annotation
                        pElement = pClonePolygon.Clone
                        If pElement Is Nothing Then pInFeature = pFeatureCursor.NextFeature : Continue Do

                        Dim pOutFeature As IFeature
                        Dim pOutAnnoFeature As IAnnotationFeature
                        pOutFeature = pLayFeaCls.CreateFeature
                        pOutAnnoFeature = pOutFeature
                        pOutAnnoFeature.Annotation = pElement
                        pInGeometry = pOutAnnoFeature.Annotation.Geometry
                        pInGeometry.SpatialReference = pdInSpatialReference
                        pInGeometry.Project(pNewSpatialReference)

                        ' A failed attribute copy is reported, but the feature is still stored
                        ' with its element.
                        If CopyAttributes(pInFeature, pOutFeature) = False Then
                            lstReport.Items.Add("          源图层中对象ID为 " & CStr(pInFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                        End If
                        pOutFeature.Store()
                    Else
                        Select Case (pInFeatureClass.ShapeType)
                            Case esriGeometryType.esriGeometryPoint
                                Dim pRelOp As IRelationalOperator
                                pRelOp = pPolygon
                                If pRelOp.Contains(pInFeature.Shape) Then
                                    ' The same buffer is reused for every row, so attributes are
                                    ' copied into it before the shape is set and the row is
                                    ' inserted.
                                    Dim B As Boolean = CopyAttributes(pInFeature, pFeatureBuffer)
                                    If B = False Then
                                        lstReport.Items.Add("          源图层中对象ID为 " & CStr(pInFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                                    End If
                                    pFeatureBuffer.Shape = pInFeature.Shape
                                    pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                    pFeatureCursor2.InsertFeature(pFeatureBuffer)
                                End If
                            Case esriGeometryType.esriGeometryMultipoint
                                ' Only the points inside the polygon are written.
                                pTopoOp = pPolygon
                                pTopoOp.Simplify()
                                ' Only the points of the multipoint that fall inside the polygon
                                ' survive the 0-dimension intersection and are written.
                                pInterGeometry = pTopoOp.Intersect(pInFeature.Shape, esriGeometryDimension.esriGeometry0Dimension)
                                If Not pInterGeometry.IsEmpty Then
                                    If CopyAttributes(pInFeature, pFeatureBuffer) = False Then
                                        lstReport.Items.Add("          源图层中对象ID为 " & CStr(pInFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                                    End If
                                    pFeatureBuffer.Shape = pInterGeometry
                                    pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                    pFeatureCursor2.InsertFeature(pFeatureBuffer)
                                End If
                            Case esriGeometryType.esriGeometryPolyline
                                Dim sError As String = ""
                                ' No insert happens here for polylines: the buffer, insert cursor
                                ' and target reference are handed over. The return code chooses
                                ' the report: 10 means attributes were lost, -1 or 2 means not
                                ' extracted (with sError as the reason), and 3 or any other value
                                ' adds nothing.
                                Dim iRelt As Integer = SplitAndGetLineFeature(pInFeature, pPolygon, pFeatureBuffer, pFeatureCursor2, pNewSpatialReference, sError)
                                If iRelt = 10 Then
                                    lstReport.Items.Add("          源图层中对象ID为 " & CStr(pInFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                                ElseIf iRelt = -1 Then
                                    lstReport.Items.Add("          源图层中对象ID为 " & CStr(pInFeature.OID) & " 的要素出现错误，该对象没有被提取出。错误原因：" & sError)
                                ElseIf iRelt = 2 Then
                                    lstReport.Items.Add("          源图层中对象ID为 " & CStr(pInFeature.OID) & " 的要素出现错误，该对象没有被提取出。错误原因：" & sError)
                                ElseIf iRelt = 3 Then
                                    '因有些数据要求不同园的线不再需要打断，在外业采集时保证，所以将桥、岛、坝的线要素不打断
                                End If
                            Case esriGeometryType.esriGeometryPolygon
                                pGeometryCopy = pInFeature.ShapeCopy
                                pTopoOp = pPolygon
                                pTopoOp.Simplify()
                                pInterGeometry = pTopoOp.Intersect(pGeometryCopy, esriGeometryDimension.esriGeometry2Dimension)
                                If Not pInterGeometry.IsEmpty Then
                                    Dim pArea As IArea
                                    pArea = pInterGeometry
                                    'Determine the tolerance to use
                                    If TypeOf pPolygon.SpatialReference Is IGeographicCoordinateSystem Then
                                        AreaTolerance = 0.000000002 'Just under 1 square meter
                                    Else
                                        AreaTolerance = 0.000001    'Just under 1 square centimeter
                                    End If

                                    ' A piece larger than the tolerance gets the source attributes
                                    ' and the clipped shape, not the whole polygon.
                                    If pArea.Area > AreaTolerance Then
                                        Dim B As Boolean = CopyAttributes(pInFeature, pFeatureBuffer)
                                        If B = False Then
                                            lstReport.Items.Add("          源图层中对象ID为 " & CStr(pInFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                                        End If
                                        pFeatureBuffer.Shape = pInterGeometry
                                        pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                        pFeatureCursor2.InsertFeature(pFeatureBuffer)
                                    End If
                                Else
                                    'Intersect polygon
                                    '====================================================================================
                                    '对ESRI的一个缺陷的补充性处理－－在ESRI中经常油一些要素在裁剪地图的边缘上，要素本身并没和地图范围相交，
                                    '只是几乎要淹没在地图的边缘边上，这个通常属于要素定义不准确造成的。但是要把这个作为完整的要素提取出来
                                    '为此，采取将裁剪框多加一点的方式，这样就可以和其它一样，作为完整的要素提取出去

                                    Dim pIntGeoPoly As IPolygon
                                    Dim pRelOpPoly As IRelationalOperator
                                    pTopoOp = pPolygon
                                    ' For an empty intersection, as in ClipInFC2OutFC's polyline
                                    ' case, the polygon is shrunk by one hundredth of its envelope
                                    ' width. A polygon that touches the shrunken shape is copied
                                    ' whole with its attributes.
                                    pIntGeoPoly = pTopoOp.Buffer(-pPolygon.Envelope.Width / 100)
                                    pTopoOp = pIntGeoPoly
                                    pTopoOp.Simplify()
                                    pRelOpPoly = pTopoOp         'IRelationalOperator
                                    If pRelOpPoly.Touches(pInFeature.Shape) Then
                                        CopyAttributes(pInFeature, pFeatureBuffer)
                                        pFeatureBuffer.Shape = pGeometryCopy
                                        pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                        pFeatureCursor2.InsertFeature(pFeatureBuffer)
                                    End If
                                End If
                        End Select
                    End If
                    iCount = iCount + 1
                Catch ex5 As System.Exception
                    lstReport.Items.Add("          源图层中对象ID为 " & CStr(pInFeature.OID) & " 的要素出现错误，该对象没有被提取出。错误原因：" & ex5.Message)
                End Try
                pInFeature = pFeatureCursor.NextFeature
            Loop
            ' The flush must precede DoScatterFea so that its selection sees every inserted row.
            pFeatureCursor2.Flush()
            ' Here the scatter step gets the caller's workspace; targeWS is ByRef in both this
            ' function and DoScatterFea.
            DoScatterFea(pLayFeaCls, targeWS)

            pFeatureBuffer = Nothing
            pFeatureCursor2 = Nothing
            pSpatialFilter = Nothing
            pTopoOp = Nothing
            pLayFeaCls = Nothing
            pFeatureCursor = Nothing
            GC.Collect()

            lstReport.Items.Add("          数据提取完成。数据总数：" & iInputCount & " 。其中成功处理的有： " & iCount)
            lstReport.Items.Add(" ")
            bAns = True
        Catch ex As System.Exception
            lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " & ex.Message)
            lstReport.Items.Add(" ")
            ' An error skips the success flag and adds a blank report entry at ExitHere, while the
            ' normal path jumps past it to ExitHere2.
            GoTo ExitHere
        End Try
        GoTo ExitHere2

ExitHere:
        lstReport.Items.Add("")
ExitHere2:
        DoStrike2DXF = bAns
    End Function


    ''' <summary>
    ''' Selects every feature of the class into an ID set. When there is at least one, it wraps the
    ''' class in a new feature layer and passes it, with the set, sCodeName, targeWS and sScale, to
    ''' doSymbolScatterEx. Errors go only to debug output, so callers still report success.
    ''' </summary>
    Private Sub DoScatterFea(ByVal pFeaCls As IFeatureClass, ByRef targeWS As IWorkspace)

        Dim pCWalkScatterFeature As New ARCSCATTERSYMBOLLib.CWalkScatterFeature
        Try
            Dim pSelectionSet As ISelectionSet
            ' A Nothing query filter selects all rows, and the ID-set selection holds object IDs
            ' only.
            pSelectionSet = pFeaCls.Select(Nothing, esriSelectionType.esriSelectionTypeIDSet, esriSelectionOption.esriSelectionOptionNormal, Nothing)
            ' An empty class skips the scatter call entirely.
            If pSelectionSet.Count > 0 Then
                Dim pTempLayer As IFeatureLayer
                pTempLayer = New ESRI.ArcGIS.Carto.FeatureLayer
                pTempLayer.FeatureClass = pFeaCls
                pCWalkScatterFeature.doSymbolScatterEx(pTempLayer, pSelectionSet, Me.sCodeName, targeWS, Me.sScale)
            End If
            pCWalkScatterFeature = Nothing
        Catch ex As System.Exception
            Debug.Write(ex.Message)
        End Try
        ' Collecting after the scatter object is released lets its COM wrapper be freed before the
        ' next layer.
        GC.Collect()
    End Sub

End Class
