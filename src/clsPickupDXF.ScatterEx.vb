' Exports features from ArcGIS layers that fall inside a clip polygon into new feature classes,
' and writes one DXF viewport table, reporting progress through list box, label and progress bar
' controls. Write2DXFEx walks a layer collection, looks up each layer's attribute filter in the
' shared m_pLayerQueryDefs, and hands each layer to DoStrike2DXFEx. DoStrike2DXFEx creates the
' target class, selects source features with a spatial filter, clips or keeps each feature by
' geometry type, and inserts it reprojected into the output reference. The same clip polygon
' object is reprojected in place for each layer in turn. Write_VPort_Information relies on file
' number 1 already being open for output and on m_pPolygon being set.
Imports GISServices
Imports System.Runtime.InteropServices
Imports ESRI
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices.ComTypes
Imports System.Threading.Thread
Imports ESRI.ArcGIS.Framework
Imports System.Runtime.CompilerServices
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.ADF
Imports System.Collections.ObjectModel

Partial Public Class clsPickupDXF

    ''' <summary>
    ''' Exports a single layer by resolving its where clause and delegating to DoStrike2DXF with the
    ''' target workspace; any exception here shows a message box and the layer is skipped.
    ''' </summary>
    Public Sub Write2DXF(ByVal pLayer As IFeatureLayer, ByVal pClipPolygon As IPolygon, ByVal pSpatialReference As ISpatialReference, ByRef sPathName As String, ByVal lstReport As ListBox, ByVal lbLayerMessage As Label, ByVal lbMainMessage As Label, ByVal ProgressBar1 As ProgressBar, ByVal ProgressBar2 As ProgressBar, ByRef targeWS As IWorkspace)

        Try
            Dim strWhereClause As String

            Dim nValue As Long = 0

            Dim pFeatureLayer As IFeatureLayer
            Dim pQueryDef As clsFeatureClassQueryDef

            pFeatureLayer = pLayer
            ' ProgressBar1 counts layers, one step per call, so the caller sizes its maximum to
            ' the number of layers.
            ProgressBar1.Value = ProgressBar1.Value + 1
            lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayer.Name & "..."
            ProgressBar1.Refresh()
            lbMainMessage.Refresh()
            ' A layer with no query definition gets an empty where clause, so the spatial filter
            ' applies no attribute restriction.
            pQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pFeatureLayer.Name)
            If pQueryDef Is Nothing Then
                strWhereClause = ""
            Else
                strWhereClause = pQueryDef.m_WhereClause
            End If
            DoStrike2DXF(pFeatureLayer, sPathName, pClipPolygon, strWhereClause, pSpatialReference, False, lstReport, lbLayerMessage, ProgressBar2, targeWS)

        Catch ex As Exception
            MsgBox("Write_Entities: " & ex.Message)
            Exit Sub
        End Try
    End Sub


    ''' <summary>
    ''' Returns True only when the whole layer loop finishes; it returns False when the target class
    ''' cannot be created, when no feature falls in the clip area, or when an error outside the
    ''' per-feature handler interrupts the layer.
    ''' </summary>
    Public Function DoStrike2DXFEx(ByVal pInFeatureLayer As IFeatureLayer, _
                                ByVal strPath As String, _
                                ByVal pPolygon As IPolygon, _
                                ByVal strWhereClause As String, _
                                ByVal pNewSpatialReference As ISpatialReference, _
                                ByVal Updated As Boolean, _
                                ByVal lstReport As ListBox, _
                                ByVal lbLayerMessage As Label, _
                                ByVal ProgressBar2 As ProgressBar) As Boolean
        'This procedure prepares to strike from different sources

        Dim blnReturn As Boolean = False
        Try

            Dim pFeatureCls As IFeatureClass
            Dim pFeatureClsNew As IFeatureClass
            Dim pFeature As IFeature
            Dim pFeatureCursor As IFeatureCursor
            Dim pGeoDataSet As IGeoDataset
            Dim pName As String
            Dim pDataset As IDataset
            Dim lNumber As Long, lCopiedNumber As Long
            Dim pSourceSpatialReference As ISpatialReference
            Dim pTopoOperator As ITopologicalOperator3

            pName = pInFeatureLayer.Name
            ' The target name is the text after the last dot, for example "DB.OWNER.Roads" gives
            ' "Roads"; with no dot LastIndexOf returns -1, so the start index is 0 and the whole
            ' name is kept.
            pName = pName.Substring(pName.LastIndexOf(".") + 1)

            lstReport.Items.Add("   ==========开始处理图层 " & pInFeatureLayer.Name & " 数据...")

            ' Annotation layers need a dedicated annotation target class, while all other types
            ' get an ordinary feature class.
            If pInFeatureLayer.FeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                pFeatureClsNew = CreateAnnoFeatureClassFromFDOAnnoFC(pInFeatureLayer, _
                     strPath, pName, pNewSpatialReference, Updated, lstReport)
            Else
                pFeatureClsNew = CreateFeatureClassFromFC(pInFeatureLayer, _
                strPath, pName, pNewSpatialReference, Updated, lstReport)

            End If
            ' Exit Function inside the Try skips the assignment at the end, so the function result
            ' stays at its default of False.
            If pFeatureClsNew Is Nothing Then Exit Function

            pFeatureCls = pInFeatureLayer.FeatureClass
            pGeoDataSet = pInFeatureLayer
            pSourceSpatialReference = pGeoDataSet.SpatialReference
            pInFeatureLayer.SpatialReference = pGeoDataSet.SpatialReference
            pDataset = pFeatureCls

            ' Project changes the caller's polygon object itself, so later layers in Write2DXFEx
            ' start from the reference of the layer handled before them.
            pPolygon.Project(pSourceSpatialReference)

            Dim pSpaceFilter As ISpatialFilter
            pSpaceFilter = New SpatialFilter
            With pSpaceFilter
                .WhereClause = strWhereClause
                .Geometry = pPolygon
                .GeometryField = pFeatureCls.ShapeFieldName
                ' Annotation is only taken when the clip polygon contains it completely, because
                ' annotation is copied whole and never cut; other types are taken when they touch
                ' the area and are clipped below.
                If pFeatureCls.FeatureType = esriFeatureType.esriFTAnnotation Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelContains
                Else
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                End If
            End With

            ' The count uses the same filter as the cursor, so it equals the number of loop
            ' iterations and sizes the progress bar and the final report.
            lNumber = pFeatureCls.FeatureCount(pSpaceFilter)

            If lNumber = 0 Then
                lstReport.Items.Add("          在裁切范围内没有数据，本图层没有数据提取。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                Exit Function
            End If

            lbLayerMessage.Text = "开始裁切图层 『" & pInFeatureLayer.Name & "』 的有关要素..."
            lbLayerMessage.Refresh()
            ProgressBar2.Step = 1
            ProgressBar2.Minimum = 0
            ' The maximum is one above the feature count, so with 40 features the bar stops at 40
            ' of 41 and never overflows.
            ProgressBar2.Maximum = lNumber + 1
            ProgressBar2.Value = 0
            ProgressBar2.Refresh()

            lCopiedNumber = 0
            ' A non-recycling cursor returns a separate feature object per row, which the
            ' annotation clone and the ShapeCopy below rely on.
            pFeatureCursor = pFeatureCls.Search(pSpaceFilter, False)
            pFeature = pFeatureCursor.NextFeature

            '准备插入数据
            Dim pFeatureCursorInsert As IFeatureCursor = pFeatureClsNew.Insert(True)
            ' The buffered insert cursor and one feature buffer are reused for every
            ' non-annotation feature; each insert overwrites the buffer's shape and attributes,
            ' and the buffered rows reach the table only after Flush.
            Dim pFeatureBuffer As IFeatureBuffer = pFeatureClsNew.CreateFeatureBuffer

            Dim pAnnoFea As IAnnotationFeature
            Dim pNewFeature As IFeature
            Dim pNewAnnoFea As IAnnotationFeature
            Dim pClone As IClone
            Dim pNewElement As IElement
            Dim pSplittedGeom As IGeometry
            Dim dblLeastArea As Double
            Dim pSplittedArea As IArea

            Do Until pFeature Is Nothing
                Try
                    ProgressBar2.Value = ProgressBar2.Value + 1

                    ' Annotation rows bypass the insert cursor: the graphic element is cloned onto
                    ' a newly created feature and saved with Store.
                    If pFeatureCls.FeatureType = esriFeatureType.esriFTAnnotation Then   '如果是annotation
                        pAnnoFea = pFeature
                        pClone = pAnnoFea.Annotation
                        pNewElement = pClone.Clone

                        ' A feature with no annotation element is skipped and not counted as
                        ' processed.
                        If pNewElement Is Nothing Then
                            pFeature = pFeatureCursor.NextFeature
                            Continue Do
                        End If

                        pNewFeature = pFeatureClsNew.CreateFeature
                        pNewAnnoFea = pNewFeature
                        pNewAnnoFea.Annotation = pNewElement
                        pSplittedGeom = pNewAnnoFea.Annotation.Geometry
                        ' The geometry is stamped with the source reference before projecting, so
                        ' Project knows which reference it is converting from.
                        pSplittedGeom.SpatialReference = pSourceSpatialReference
                        pSplittedGeom.Project(pNewSpatialReference)

                        If Not Utilities.CopyAttributes(pFeature, CType(pNewFeature, IFeatureBuffer)) Then
                            lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                        End If
                        pNewFeature.Store()
                    Else
                        Select Case CType(pFeatureCls.ShapeType, esriGeometryType)
                            Case esriGeometryType.esriGeometryPoint
                                ' Points need no clipping, so a point is either written whole or
                                ' dropped.
                                If CType(pPolygon, IRelationalOperator).Contains(pFeature.Shape) = True Then
                                    If Not Utilities.CopyAttributes(pFeature, CType(pFeatureBuffer, IFeatureBuffer)) Then
                                        lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                                    End If
                                    pFeatureBuffer.Shape = pFeature.Shape
                                    pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                    pFeatureCursorInsert.InsertFeature(pFeatureBuffer)
                                End If
                            Case esriGeometryType.esriGeometryMultipoint
                                ' Only the points inside the polygon are written.
                                pTopoOperator = pPolygon
                                ' Simplify is done before the topological operator is used, and it
                                ' runs again for every feature.
                                pTopoOperator.Simplify()
                                ' Intersecting at dimension 0 keeps only the vertices of the
                                ' multipoint that lie inside the clip area; if none do, the result
                                ' is empty and nothing is written.
                                pSplittedGeom = pTopoOperator.Intersect(pFeature.Shape, esriGeometryDimension.esriGeometry0Dimension)
                                If pSplittedGeom.IsEmpty = False Then
                                    If Not Utilities.CopyAttributes(pFeature, pFeatureBuffer) Then
                                        lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                                    End If
                                    pFeatureBuffer.Shape = pSplittedGeom
                                    pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                    pFeatureCursorInsert.InsertFeature(pFeatureBuffer)
                                End If
                            Case esriGeometryType.esriGeometryPolyline
                                Dim strLineToPolygonInfo As String = ""
                                Dim lLineToPolygonResult As Integer
                                ' The utility clips the line, fills the buffer and inserts through
                                ' the cursor itself; here only its result code is inspected, and
                                ' its explanation comes back in strLineToPolygonInfo.
                                lLineToPolygonResult = Utilities.SplitAndGetLineFeature(pFeature, pPolygon, pFeatureBuffer, pFeatureCursorInsert, pNewSpatialReference, strLineToPolygonInfo)
                                ' Code 10 means the shape was handled but the attributes were
                                ' lost; codes -1 and 2 mean the feature was not extracted at all.
                                If lLineToPolygonResult = 10 Then
                                    lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                                Else
                                    If lLineToPolygonResult = -1 Then
                                        lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素出现错误，该对象没有被提取出。错误原因：" & strLineToPolygonInfo)
                                    Else
                                        If lLineToPolygonResult = 2 Then
                                            lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素出现错误，该对象没有被提取出。错误原因：" & strLineToPolygonInfo)
                                        Else
                                            ' Code 3, like any other unlisted code, produces no
                                            ' report line.
                                            If lLineToPolygonResult = 3 Then
                                            End If
                                        End If
                                    End If
                                End If
                            Case esriGeometryType.esriGeometryPolygon
                                Dim pPolygonSource As IGeometry
                                ' ShapeCopy leaves the source feature's geometry untouched by the
                                ' intersection and reprojection below.
                                pPolygonSource = pFeature.ShapeCopy
                                pTopoOperator = pPolygon
                                pTopoOperator.Simplify()
                                pSplittedGeom = pTopoOperator.Intersect(pPolygonSource, esriGeometryDimension.esriGeometry2Dimension)
                                If pSplittedGeom.IsEmpty = False Then
                                    pSplittedArea = pSplittedGeom
                                    ' The sliver limit depends on units: 2E-9 square degrees in a
                                    ' geographic system, 1E-6 square units otherwise.
                                    If TypeOf pPolygon.SpatialReference Is IGeographicCoordinateSystem Then
                                        dblLeastArea = 0.000000002
                                    Else
                                        dblLeastArea = 0.000001
                                    End If

                                    ' For example, a 0.0005 by 0.0005 clipped piece in a projected
                                    ' system has an area of 2.5E-7, which is below 1E-6, so it is
                                    ' dropped.
                                    If pSplittedArea.Area > dblLeastArea Then
                                        If Not Utilities.CopyAttributes(pFeature, pFeatureBuffer) Then
                                            lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                                        End If
                                        pFeatureBuffer.Shape = pSplittedGeom
                                        pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                        pFeatureCursorInsert.InsertFeature(pFeatureBuffer)
                                    End If
                                Else    '如果相交结果的几何对象是空的话
                                    pTopoOperator = pPolygon
                                    ' The clip polygon is shrunk inward by one percent of its
                                    ' envelope width, so a width of 2000 gives a buffer distance
                                    ' of -20.
                                    Dim pClipPolygon2 As IPolygon : pClipPolygon2 = pTopoOperator.Buffer(-pPolygon.Envelope.Width / 100)
                                    pTopoOperator = pClipPolygon2
                                    pTopoOperator.Simplify()
                                    Dim rOperator As IRelationalOperator : rOperator = pTopoOperator
                                    ' When the intersection is empty but the shrunken polygon
                                    ' touches the feature, the whole unclipped source polygon is
                                    ' written.
                                    If rOperator.Touches(pFeature.Shape) Then
                                        ' Here the result of the attribute copy is not checked, so
                                        ' no report line is added when it fails.
                                        Utilities.CopyAttributes(pFeature, pFeatureBuffer)
                                        pFeatureBuffer.Shape = pPolygonSource
                                        pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                        pFeatureCursorInsert.InsertFeature(pFeatureBuffer)
                                    End If
                                End If
                        End Select
                    End If
                    ' The counter also counts features that were read without error but not
                    ' written, such as points outside the polygon or slivers under the area limit.
                    lCopiedNumber = lCopiedNumber + 1  '在没有出错的情况下计数器加一
                Catch ex As Exception
                    ' One bad feature is reported by its object ID and the loop continues with the
                    ' next one.
                    lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素出现错误，该对象没有被提取出。错误原因：" & ex.Message)
                End Try
                pFeature = pFeatureCursor.NextFeature
            Loop

            ' Flush pushes the rows still held by the buffered insert cursor into the target class
            ' before the references are dropped.
            pFeatureCursorInsert.Flush()
            pFeatureBuffer = Nothing
            pFeatureCursorInsert = Nothing
            pSpaceFilter = Nothing
            pTopoOperator = Nothing

            pFeatureClsNew = Nothing
            pFeatureCursor = Nothing
            ' After the references are cleared, a forced collection lets the runtime release the
            ' COM cursor and class wrappers now instead of later.
            GC.Collect()
            lstReport.Items.Add("          数据提取完成。数据总数：" & CStr(lNumber) & " 。其中成功处理的有： " & CStr(lCopiedNumber))
            lstReport.Items.Add(" ")


            ' Reached only after the loop and the report, so a True result means the layer was
            ' fully traversed.
            blnReturn = True
        Catch ex As Exception
            lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " & ex.Message)
            lstReport.Items.Add(" ")
            ' The jump skips the normal return and adds the extra blank report line after the
            ' error message.
            GoTo ExitHere
        End Try
        DoStrike2DXFEx = blnReturn
        Exit Function
ExitHere:
        lstReport.Items.Add("")
        DoStrike2DXFEx = blnReturn
    End Function

    Public Sub Write2DXFEx(ByVal pLayerColl As Collection, ByVal pClipPolygon As IPolygon, ByVal pSpatialReference As ISpatialReference, ByRef sPathName As String, ByVal lstReport As ListBox, ByVal lbLayerMessage As Label, ByVal lbMainMessage As Label, ByVal ProgressBar1 As ProgressBar, ByVal ProgressBar2 As ProgressBar)

        ' Any exception outside DoStrike2DXFEx ends the whole run and skips the remaining layers.
        Try
            Dim i As Long
            Dim strWhereClause As String
            Dim j As Long = 0
            Dim pFeatureLayer As IFeatureLayer
            Dim pQueryDef As clsFeatureClassQueryDef
            ' A VB Collection is indexed from 1, so the loop runs from 1 to Count.
            For i = 1 To pLayerColl.Count Step 1
                pFeatureLayer = pLayerColl.Item(i)
                ' A progress bar already at its maximum (a form sets it there after each region or
                ' sheet) is ignored, so it does not stop the export.
                Try
                    ProgressBar1.Value = ProgressBar1.Value + 1
                Catch ex As Exception : End Try
                lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pFeatureLayer.Name & "..."
                ProgressBar1.Refresh()
                lbMainMessage.Refresh()
                ' Query definitions are matched by the layer's display name, the same key used in
                ' Write2DXF.
                pQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pFeatureLayer.Name)
                If pQueryDef Is Nothing Then
                    strWhereClause = ""
                Else
                    strWhereClause = pQueryDef.m_WhereClause
                End If
                ' The Boolean result is not used, so a layer that fails or has no features only
                ' appears in the report and the loop moves on.
                DoStrike2DXFEx(pFeatureLayer, sPathName, pClipPolygon, strWhereClause, pSpatialReference, False, lstReport, lbLayerMessage, ProgressBar2)
            Next
        Catch ex As Exception
            MsgBox("提取数据到MDB出现错误: " & ex.Message)
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when a table with that name no longer exists afterwards, either because opening
    ''' it failed or because it was deleted; it returns False for a missing workspace, a table that
    ''' cannot be deleted, or a failed delete.
    ''' </summary>
    Public Function TableExistsAndDelete(ByVal strName As String, ByVal pFeatureWorkspace As IFeatureWorkspace) As Boolean
        Dim blnReturn As Boolean = False
        Try
            Dim pWorkspace As IFeatureWorkspace : pWorkspace = pFeatureWorkspace
            If pWorkspace Is Nothing Then Exit Try
            Dim pTable As ITable
            Try
                ' OpenTable throws when the name is not found, and that is treated as success
                ' because there is nothing to delete.
                pTable = pWorkspace.OpenTable(strName)
            Catch ex As Exception
                blnReturn = True
            End Try
            If Not (pTable Is Nothing) Then
                Dim pDataset As IDataset : pDataset = pTable
                ' A delete that throws falls through to the outer empty handler, and the result
                ' stays False.
                If pDataset.CanDelete Then
                    pDataset.Delete()
                    blnReturn = True
                Else
                    blnReturn = False

                    Exit Try
                End If
            End If

            pTable = Nothing
            pWorkspace = Nothing

        Catch ex As Exception
        End Try

        TableExistsAndDelete = blnReturn
    End Function

    ''' <summary>
    ''' Writes a DXF VPORT table holding one *ACTIVE viewport to file number 1, centred on the clip
    ''' polygon m_pPolygon.
    ''' </summary>
    Public Sub Write_VPort_Information()
        Dim ex As Exception
        Try

            ' Each PrintLine pair is a DXF group code line followed by its value line, and the
            ' order of the pairs is kept as written.
            PrintLine(1, CStr(0))
            PrintLine(1, "TABLE")
            PrintLine(1, CStr(2))
            PrintLine(1, "VPORT")
            PrintLine(1, CStr(70))
            PrintLine(1, "1")

            PrintLine(1, CStr(0))
            PrintLine(1, "VPORT")
            PrintLine(1, CStr(2))
            PrintLine(1, "*ACTIVE")
            PrintLine(1, CStr(70))
            PrintLine(1, "0")
            PrintLine(1, CStr(10))
            PrintLine(1, "0.0")
            PrintLine(1, CStr(20))
            PrintLine(1, "0.0")
            PrintLine(1, CStr(11))
            PrintLine(1, "1.0")
            PrintLine(1, CStr(21))
            PrintLine(1, "1.0")
            PrintLine(1, CStr(12))
            ' The view centre is the middle of the polygon envelope; for example XMin 100 and XMax
            ' 300 give an X of 200.
            PrintLine(1, (m_pPolygon.Envelope.XMin + m_pPolygon.Envelope.XMax) / 2)
            PrintLine(1, CStr(22))
            PrintLine(1, (m_pPolygon.Envelope.YMin + m_pPolygon.Envelope.YMax) / 2)
            PrintLine(1, CStr(13))
            PrintLine(1, "0.0")
            PrintLine(1, CStr(23))
            PrintLine(1, "0.0")
            PrintLine(1, CStr(14))
            PrintLine(1, "1.0")
            PrintLine(1, CStr(24))
            PrintLine(1, "1.0")
            PrintLine(1, CStr(15))
            PrintLine(1, "0.0")
            PrintLine(1, CStr(25))
            PrintLine(1, "0.0")
            PrintLine(1, CStr(16))
            PrintLine(1, "0.0")
            PrintLine(1, CStr(26))
            PrintLine(1, "0.0")
            PrintLine(1, CStr(36))
            PrintLine(1, "1.0")
            PrintLine(1, CStr(17))
            PrintLine(1, "0.0")
            PrintLine(1, CStr(27))
            PrintLine(1, "0.0")
            PrintLine(1, CStr(37))
            PrintLine(1, "0.0")
            PrintLine(1, CStr(40))
            ' The view height value is taken from the envelope width, so the whole clip area is in
            ' view.
            PrintLine(1, m_pPolygon.Envelope.Width)
            PrintLine(1, CStr(41))
            PrintLine(1, "1.9489795918367341")
            PrintLine(1, CStr(42))
            PrintLine(1, "50.0")
            PrintLine(1, CStr(43))
            PrintLine(1, "0.0")
            PrintLine(1, CStr(44))
            PrintLine(1, "0.0")
            PrintLine(1, CStr(50))
            PrintLine(1, "0.0")
            PrintLine(1, CStr(51))
            PrintLine(1, "0.0")
            PrintLine(1, CStr(71))
            PrintLine(1, "0")
            PrintLine(1, CStr(72))
            PrintLine(1, "100")
            PrintLine(1, CStr(73))
            PrintLine(1, "1")
            PrintLine(1, CStr(74))
            PrintLine(1, "1")
            PrintLine(1, CStr(75))
            PrintLine(1, "0")
            PrintLine(1, CStr(76))
            PrintLine(1, "0")
            PrintLine(1, CStr(77))
            PrintLine(1, "0")
            PrintLine(1, CStr(78))
            PrintLine(1, "0")
            ' The ENDTAB record closes the table opened by the first TABLE record.
            PrintLine(1, CStr(0))
            PrintLine(1, "ENDTAB")

        Catch ex
            ' A failure part way through leaves a partly written table in the file and is reported
            ' only by the message box.
            MsgBox("Write_VPort_Information: " & ex.Message)
            Exit Sub
        End Try
    End Sub


End Class
