' Copies features from a source layer into a new feature class in the workspace given to the
' constructor. The features are either clipped to an area polygon or limited to the layer's
' current selection. ClipInFC2OutFC and ClipSelectInFC2OutFC are the public entry points. Each
' first builds the empty target class, through CreateAnnoFeatureClassFromFDOAnnoFC for annotation
' sources or CreateFeatureClassFromFC for other feature classes, then walks a cursor over the
' source features and writes them to the target in the new spatial reference. Progress and
' per-feature problems go to the caller's ListBox, Label and ProgressBar, and a failure on one
' feature is reported and skipped rather than stopping the layer.
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Output
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.SpatialAnalyst
Imports ESRI.ArcGIS.GeoAnalyst

Public Class clsPickupSDE
    ''' <summary>
    ''' Target workspace shared by all methods: names are checked against it, ClipInFC2OutFC creates
    ''' its feature dataset in it, and ClipSelectInFC2OutFC opens an existing dataset from it.
    ''' </summary>
    Private m_pSDEWorkspace As IFeatureWorkspace
    Private m_sDSName As String
    ''' <summary>
    ''' The workspace is stored as given; a Nothing value is not rejected here, but it makes each
    ''' later creation call add a report line and return Nothing.
    ''' </summary>
    Public Sub New(ByVal pSDEWorkspace As IFeatureWorkspace)
        m_pSDEWorkspace = pSDEWorkspace
    End Sub
    ''' <summary>
    ''' Builds an empty simple feature class in pOutFeaDS whose schema follows the source layer's
    ''' class: a new OID field first, then the copied attribute fields, then a SHAPE field with the
    ''' source geometry type and Z/M flags but the new spatial reference. If the workspace is
    ''' missing or any step throws, it adds a report line and returns Nothing, which the callers
    ''' treat as a reason to stop that layer.
    ''' </summary>
    Private Function CreateFeatureClassFromFC(ByVal pInFeatureLayer As IFeatureLayer, ByVal pOutFeaDS As IFeatureDataset, ByVal strName As String, ByVal pNewSpatialReference As ISpatialReference, ByVal Updated As Boolean, ByVal lstReport As ListBox) As IFeatureClass
        Try
            CreateFeatureClassFromFC = Nothing
            ' 创建目标数据集
            Dim i As Integer
            Dim strLayerName As String = pInFeatureLayer.Name
            Dim lOrigWeight As Integer
            Dim pDataset As IDataset
            Dim pInFeatureDS As IFeatureDataset
            Dim pInFeatureClass As IFeatureClass
            Dim pOutFeatureClass As IFeatureClass
            Dim pFieldN As IField
            Dim pFieldEdit As IFieldEdit
            Dim pFieldsN As IFields
            Dim pFieldsEdit As IFieldsEdit
            Dim pWorkspaceN As IFeatureWorkspace
            Dim pGeoDefN As IGeometryDef
            Dim pGeoDefEdit As IGeometryDefEdit
            Dim pGeometryDef As IGeometryDef

            pWorkspaceN = m_pSDEWorkspace
            If pWorkspaceN Is Nothing Then
                lstReport.Items.Add("          得到WorkSpace时出现错误，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")

                CreateFeatureClassFromFC = Nothing
                Exit Function
            End If
            ' The name is made unique rather than overwritten: while Utilities.TableExists returns
            ' True, "_1" is appended, so with Roads and Roads_1 both taken the class is created as
            ' Roads_1_1. The check runs against the workspace as a whole, not just pOutFeaDS.
            Do While Utilities.TableExists((strName), pWorkspaceN) = True
                strName = strName & "_1"
            Loop
            pDataset = pInFeatureLayer
            pInFeatureDS = pInFeatureLayer.FeatureClass.FeatureDataset
            pInFeatureClass = pInFeatureLayer.FeatureClass

            ' The new OID field is added first, so the target always gets its own object IDs
            ' independent of the source.
            pFieldsN = New ESRI.ArcGIS.Geodatabase.Fields
            pFieldsEdit = pFieldsN
            pFieldN = New ESRI.ArcGIS.Geodatabase.Field
            pFieldEdit = pFieldN
            With pFieldEdit
                .AliasName = "OID"
                .Name = "OID"
                .Type = esriFieldType.esriFieldTypeOID
            End With
            pFieldsEdit.AddField(pFieldN)

            ' With Updated, the source OID is kept as a plain integer field named MyOID instead of
            ' being dropped; without it, source OID fields are skipped. In both branches fields
            ' whose names contain a dot, blob fields and geometry fields are left out; the
            ' geometry field is rebuilt below.
            If Updated = True Then
                For lOrigWeight = 0 To pInFeatureClass.Fields.FieldCount - 1
                    pFieldN = pInFeatureClass.Fields.Field(lOrigWeight)
                    If InStr((pFieldN.Name), ".") < 1 And pFieldN.Type <> esriFieldType.esriFieldTypeBlob And pFieldN.Type <> esriFieldType.esriFieldTypeGeometry Then
                        If pFieldN.Type = esriFieldType.esriFieldTypeOID Then
                            ' A fresh field replaces the source OID field because a class can hold
                            ' only one OID-type field and one was already added above. Only the
                            ' name MyOID and the integer type are set; this method defines the
                            ' column but writes no values.
                            pFieldN = New ESRI.ArcGIS.Geodatabase.Field
                            pFieldEdit = pFieldN
                            pFieldEdit.Name = "MyOID"
                            pFieldEdit.Type = esriFieldType.esriFieldTypeInteger
                        End If
                        pFieldsEdit.AddField(pFieldN)
                    End If
                Next lOrigWeight
            Else
                For lOrigWeight = 0 To pInFeatureClass.Fields.FieldCount - 1
                    pFieldN = pInFeatureClass.Fields.Field(lOrigWeight)
                    If InStr((pFieldN.Name), ".") < 1 And pFieldN.Type <> esriFieldType.esriFieldTypeOID And pFieldN.Type <> esriFieldType.esriFieldTypeBlob And pFieldN.Type <> esriFieldType.esriFieldTypeGeometry Then
                        ' The source field objects are added as they are, so the copied fields
                        ' keep their source definitions.
                        pFieldsEdit.AddField(pFieldN)
                    End If
                Next lOrigWeight
            End If

            ' The source shape field is read only for its HasM and HasZ flags. The new field gets
            ' a fresh GeometryDef so the target spatial reference can be set without touching the
            ' source schema, and its name SHAPE must match the shape field name passed to
            ' CreateFeatureClass.
            i = pInFeatureClass.Fields.FindField(pInFeatureClass.ShapeFieldName)
            pFieldN = pInFeatureClass.Fields.Field(i)
            pGeoDefN = pFieldN.GeometryDef
            pFieldN = New ESRI.ArcGIS.Geodatabase.Field
            pFieldEdit = pFieldN
            pFieldEdit.Name = "SHAPE"
            pFieldEdit.Type = esriFieldType.esriFieldTypeGeometry

            pGeometryDef = New GeometryDef
            pGeoDefEdit = pGeometryDef
            With pGeoDefEdit
                .GeometryType = pInFeatureClass.ShapeType
                .SpatialReference = pNewSpatialReference
                .HasM = pGeoDefN.HasM
                .HasZ = pGeoDefN.HasZ
            End With
            pFieldEdit.GeometryDef = pGeometryDef
            pFieldsEdit.AddField(pFieldN)

            ' 创建图层 需要利用结构字段信息
            pOutFeatureClass = pOutFeaDS.CreateFeatureClass((strName), pFieldsN, Nothing, Nothing, esriFeatureType.esriFTSimple, "SHAPE", "")
            lstReport.Items.Add("          成功创建目标图层。要素集：" & pOutFeaDS.Name & "  , 图层：" & strName)
            ' 返回生成图层
            CreateFeatureClassFromFC = pOutFeatureClass

            pWorkspaceN = Nothing
            pFieldsN = Nothing
            pFieldEdit = Nothing
            pFieldsEdit = Nothing
            pFieldN = Nothing
        Catch ex As Exception
            ' On any exception the caller receives Nothing and a report line naming the source
            ' layer; the exception text itself is not reported.
            lstReport.Items.Add("          创建目标图层时出现错误，该图层数据没有被提取出来。图层：" & pInFeatureLayer.Name)
            lstReport.Items.Add(" ")
            lstReport.Items.Add(" ")
            CreateFeatureClassFromFC = Nothing
            Exit Function
        End Try
    End Function
    ''' <summary>
    ''' Builds an empty annotation class in pOutFeaDS from a source annotation layer. It copies the
    ''' source's reference scale, units and symbol collection, and it re-projects the shape field to
    ''' pNewSpatialReference. Unlike CreateFeatureClassFromFC, it does not rename on a name clash:
    ''' Utilities.TableExistsAndDelete must return True, or the method reports and returns Nothing.
    ''' With pUpdated, a MyOID integer field is appended.
    ''' </summary>
    Public Function CreateAnnoFeatureClassFromFDOAnnoFC(ByVal pInFeatureLayer As IFeatureLayer, ByVal pOutFeaDS As IFeatureDataset, ByVal strName As String, ByVal pNewSpatialReference As ISpatialReference, ByVal pUpdated As Boolean, ByVal lstReport As ListBox) As IFeatureClass
        Try
            Dim i As Long
            Dim pInFeatureClass As IFeatureClass = pInFeatureLayer.FeatureClass
            Dim pOutFeatureClass As IFeatureClass
            Dim pFieldN As IField
            Dim pFieldEdit As IFieldEdit
            Dim pWorkspaceN As IFeatureWorkspace
            Dim pAnnoFieldN As IField
            Dim pGraphScale As IGraphicsLayerScale
            Dim pAnnoClassFactory As IAnnoClassAdmin

            CreateAnnoFeatureClassFromFDOAnnoFC = Nothing
            pWorkspaceN = m_pSDEWorkspace
            If pWorkspaceN Is Nothing Then
                lstReport.Items.Add("          得到WorkSpace时出现错误，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                CreateAnnoFeatureClassFromFDOAnnoFC = Nothing
                Exit Function
            End If

            If Utilities.TableExistsAndDelete((strName), pWorkspaceN) = False Then
                lstReport.Items.Add("          该WorkSpace中已经存在相同名称的图层，而且该图层不能被删除，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                CreateAnnoFeatureClassFromFDOAnnoFC = Nothing
                Exit Function
            End If

            Dim pAnnoClass As IAnnoClass
            ' The source class extension is read as an IAnnoClass and supplies the reference
            ' scale, units and symbols used below. A source without an annotation extension
            ' therefore fails here and lands in the Catch.
            pAnnoClass = pInFeatureClass.Extension

            Dim pAnnoDescription As New AnnotationFeatureClassDescriptionClass
            Dim pDescription As IFeatureClassDescription
            pDescription = pAnnoDescription
            Dim pCloneTo As IClone
            ' The description's required fields are cloned, so every edit below, including the
            ' spatial reference change, applies to this copy and not to the description's own
            ' field set.
            pCloneTo = pAnnoDescription.RequiredFields
            Dim pNewFields As IFields
            pNewFields = pCloneTo.Clone
            Dim pNewFieldsEdit As IFieldsEdit
            pNewFieldsEdit = pNewFields

            Dim pfieldsAnnoEditable As IFields = pInFeatureClass.Fields
            ' Only editable source fields whose names are not already in the cloned set are added,
            ' so a name present among the required annotation fields is never added twice. OID
            ' fields are not editable, so they never pass this test.
            If pUpdated = True Then
                For i = 0 To pfieldsAnnoEditable.FieldCount - 1
                    pAnnoFieldN = pfieldsAnnoEditable.Field(i)
                    If pAnnoFieldN.Editable = True And pNewFields.FindField(pAnnoFieldN.Name) = -1 Then
                        pNewFieldsEdit.AddField(pAnnoFieldN)
                    End If
                Next
                ' Unlike CreateFeatureClassFromFC, which turns the source OID into MyOID, this
                ' branch adds MyOID as an extra integer column after the copied editable fields;
                ' no values are written here.
                pFieldN = New ESRI.ArcGIS.Geodatabase.Field
                pFieldEdit = pFieldN
                pFieldEdit.Name = "MyOID"
                pFieldEdit.Type = esriFieldType.esriFieldTypeInteger
                pNewFieldsEdit.AddField(pFieldN)
            Else
                For i = 0 To pfieldsAnnoEditable.FieldCount - 1
                    pAnnoFieldN = pfieldsAnnoEditable.Field(i)
                    If pAnnoFieldN.Editable = True And pNewFields.FindField(pAnnoFieldN.Name) = -1 Then
                        pNewFieldsEdit.AddField(pAnnoFieldN)
                    End If
                Next
            End If

            ' The first geometry-typed field in the cloned set is taken as the shape. If none were
            ' found, pShapeField would stay Nothing and the next lines would throw into the Catch.
            Dim pShapeField As IField = Nothing
            For i = 0 To pNewFields.FieldCount - 1
                If pNewFields.Field(i).Type = esriFieldType.esriFieldTypeGeometry Then
                    pShapeField = pNewFields.Field(i)
                    Exit For
                End If
            Next

            Dim pGeoDef As IGeometryDef
            Dim pGeoDefEdit As IGeometryDefEdit
            pGeoDef = pShapeField.GeometryDef
            ' The GeometryDef is changed in place, so the cloned field set passed to
            ' CreateAnnotationClass already carries the target spatial reference.
            pGeoDefEdit = pGeoDef
            '重新设置投影  
            pGeoDefEdit.SpatialReference = pNewSpatialReference
            Dim pAnnoFeatureLayer As IFeatureLayer
            pAnnoFeatureLayer = New FDOGraphicsLayer

            Dim instanceCLSID As UID
            instanceCLSID = pAnnoDescription.InstanceCLSID
            Dim classExtensionCLSID As UID
            classExtensionCLSID = pAnnoDescription.ClassExtensionCLSID
            Dim pAnnoFeatWorkspace As IFeatureWorkspaceAnno
            pAnnoFeatWorkspace = pWorkspaceN

            ' The output keeps the source's reference scale and units, so text sized at that scale
            ' draws at the same size in the target.
            pGraphScale = New GraphicsLayerScale
            pGraphScale.ReferenceScale = pAnnoClass.ReferenceScale
            pGraphScale.Units = pAnnoClass.ReferenceScaleUnits

            Dim pSymbolCollection As ISymbolCollection2
            pSymbolCollection = pAnnoClass.SymbolCollection
            Dim pSymbol As ITextSymbol
            ' The first symbol of the source collection becomes the label symbol. When the source
            ' has no collection, a default text symbol from Utilities is used instead.
            If Not pSymbolCollection Is Nothing Then
                pSymbol = pSymbolCollection.Symbol(0)
            Else
                pSymbol = Utilities.CreateDefaultTextSymbol
            End If

            Dim pAnnoLayerProp As IAnnotateLayerProperties
            ' Label placement settings for the new class: annotation is linked to features,
            ' unplaced labels are created as elements but not put into a graphics container, and
            ' placed labels are displayed.
            pAnnoLayerProp = New LabelEngineLayerProperties
            pAnnoLayerProp.FeatureLinked = True
            pAnnoLayerProp.AddUnplacedToGraphicsContainer = False
            pAnnoLayerProp.CreateUnplacedElements = True
            pAnnoLayerProp.DisplayAnnotation = True
            pAnnoLayerProp.UseOutput = True
            Dim pAnnotationEngine As IAnnotateLayerTransformationProperties
            Dim pParser As IAnnotationExpressionEngine
            pParser = New AnnotationVBScriptEngine

            Dim pLabelEngineLayerProp As ILabelEngineLayerProperties
            pLabelEngineLayerProp = pAnnoLayerProp
            pLabelEngineLayerProp.ExpressionParser = pParser
            ' Labels come from the DESCRIPTION field as a simple expression through the VBScript
            ' parser, using symbol ID 0 with the symbol chosen above.
            pLabelEngineLayerProp.Expression = "[DESCRIPTION]"
            pLabelEngineLayerProp.IsExpressionSimple = True
            pLabelEngineLayerProp.Offset = 0
            pLabelEngineLayerProp.SymbolID = 0
            pLabelEngineLayerProp.Symbol = pSymbol

            pAnnotationEngine = pAnnoLayerProp
            ' The transformation properties repeat the reference scale and units. A scale ratio of
            ' 1 keeps labels unscaled relative to that reference.
            pAnnotationEngine.ReferenceScale = pGraphScale.ReferenceScale
            pAnnotationEngine.Units = pGraphScale.Units
            pAnnotationEngine.ScaleRatio = 1

            Dim pAnnoPropCol As New AnnotateLayerPropertiesCollection
            pAnnoPropCol.Add(pAnnoLayerProp)

            ' Creates the class inside the feature dataset. It uses the cloned fields, the
            ' description's instance and extension class IDs, Shape as the geometry field, the
            ' single label property set and the source symbol collection.
            pOutFeatureClass = pAnnoFeatWorkspace.CreateAnnotationClass((strName), pNewFields, instanceCLSID, classExtensionCLSID, "Shape", "", pOutFeaDS, Nothing, pAnnoPropCol, pGraphScale, pSymbolCollection, False)
            lstReport.Items.Add("          成功创建目标图层。要素集：" & pOutFeaDS.Name & "  , 图层：" & strName)
            ' 返回生成图层
            CreateAnnoFeatureClassFromFDOAnnoFC = pOutFeatureClass

            pWorkspaceN = Nothing
            pNewFields = Nothing
            pFieldEdit = Nothing
            pNewFieldsEdit = Nothing
            pFieldN = Nothing
            pAnnotationEngine = Nothing

        Catch ex As Exception
            lstReport.Items.Add("          创建目标图层时出现错误，该图层数据没有被提取出来。图层：" & pInFeatureLayer.Name)
            lstReport.Items.Add(" ")
            lstReport.Items.Add(" ")
            CreateAnnoFeatureClassFromFDOAnnoFC = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Clips one source layer to pPolygon and writes the result into a new class named strName
    ''' inside a newly created feature dataset strDataset. pNewFC receives the target class as soon
    ''' as it exists, so the caller gets it even when the method later returns False, for example
    ''' when nothing lies in the polygon. Returns True only after every candidate has been visited
    ''' and the insert cursor flushed. Per-feature errors are reported but do not change the result.
    ''' </summary>
    Public Function ClipInFC2OutFC(ByRef pNewFC As IFeatureClass, ByVal pInFeatureLayer As IFeatureLayer, ByVal strDataset As String, ByVal strName As String, ByVal pPolygon As IPolygon, ByVal pNewSpatialReference As ISpatialReference, ByVal Updated As Boolean, ByVal lstReport As ListBox, ByVal lbLayerMessage As Label, ByVal ProgressBar2 As ProgressBar) As Boolean
        ClipInFC2OutFC = False
        ' ****************************************************************
        ' 功    能：根据剪切区域要素将输入源图层的有关数据提取，生成目标图层
        ' ****************************************************************
        Try
            ' 生成目标数据集
            Dim lCount As Long
            Dim pInFClass As IFeature
            Dim pInFeatureCursor As IFeatureCursor

            Dim lFCount As Long
            Dim pFeatureDS As IFeatureDataset
            Dim pFeatureClass As IFeatureClass
            Dim pFeatureBuffer As IFeatureBuffer
            Dim pInsertCursor As IFeatureCursor
            Dim pGeoDateset As IGeoDataset
            Dim pOutFeatureClass As IFeatureClass
            Dim pDataset As IDataset

            Dim pSpatialFilter As ISpatialFilter
            Dim pCentroidPoint As IPoint
            Dim pCloneAnno As IClone
            Dim pAnnoFeature As IFeature
            Dim pAnnoFeat As IAnnotationFeature
            Dim pClipGeometry As IGeometry
            Dim pInFeatureAnno As IAnnotationFeature
            Dim pAnnoElement As IElement
            Dim pAnnoGeometry As IGeometry

            Dim pFeatureGeometry As IGeometry
            Dim pTopoOperator As ITopologicalOperator3
            Dim parea As IArea
            Dim dAreaThr As Double

            Try
                ' The dataset is always created, never opened. Any exception from the creation
                ' adds a report line and returns False before any class is built.
                pFeatureDS = m_pSDEWorkspace.CreateFeatureDataset(strDataset, pNewSpatialReference)
                lstReport.Items.Add("   ==========要素集不存在，已经创建要素集 " & strDataset & " ...")
            Catch ex As Exception
                lstReport.Items.Add("   ==========要素集不存在，创建要素集 " & strDataset & " 失败...")
                ClipInFC2OutFC = False
                Exit Function
            End Try
            lstReport.Items.Add("   ==========开始处理图层 " & pInFeatureLayer.Name & " 数据...")

            '根据需求修改：
            '如果图层是FDO annotation，执行传统裁切
            '如果其他图层（Layer或feature），执行新的处理方式，处理实体交叉的情况
            If pInFeatureLayer.FeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                ' Both creation calls receive the new dataset and the Updated flag, which decides
                ' whether a MyOID column is added.
                pOutFeatureClass = CreateAnnoFeatureClassFromFDOAnnoFC(pInFeatureLayer, pFeatureDS, strName, pNewSpatialReference, Updated, lstReport)
            Else
                pOutFeatureClass = CreateFeatureClassFromFC(pInFeatureLayer, pFeatureDS, strName, pNewSpatialReference, Updated, lstReport)
            End If

            ' A Nothing result has already been reported by the creation method, so this method
            ' just returns False.
            If pOutFeatureClass Is Nothing Then
                Exit Function
            End If
            '创建数据集对象
            pNewFC = pOutFeatureClass
            pFeatureClass = pInFeatureLayer.FeatureClass
            pGeoDateset = pInFeatureLayer
            Dim pSpatialReference As ISpatialReference
            pSpatialReference = pGeoDateset.SpatialReference
            ' The layer's spatial reference is set to the value read from the same layer, so it
            ' stays unchanged. pSpatialReference is later assigned to annotation geometry before
            ' that geometry is projected.
            pInFeatureLayer.SpatialReference = pGeoDateset.SpatialReference
            pDataset = pFeatureClass

            '生成新的多边形边界
            pPolygon.Project(pSpatialReference)
            ' After this second Project the clip polygon is in pNewSpatialReference. The filter,
            ' the point containment test and the intersections below all use it in that reference.
            pPolygon.Project(pNewSpatialReference)

            ' 生成新多边形综合过滤器,选择图层要素
            pSpatialFilter = New SpatialFilter
            With pSpatialFilter
                .Geometry = pPolygon
                .GeometryField = pFeatureClass.ShapeFieldName
                ' Annotation is taken only when the polygon wholly contains it, because it is
                ' copied uncut. Other features are taken when they intersect the polygon and are
                ' then cut according to their shape type below.
                If pFeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                    .SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelContains
                Else
                    .SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects
                End If
            End With

            ' 计算将要提取的要素个数
            lFCount = pFeatureClass.FeatureCount(pSpatialFilter)
            ' With no candidates the method returns False and leaves the empty target class and
            ' dataset in place.
            If lFCount = 0 Then
                lstReport.Items.Add("          在裁切范围内没有数据，本图层没有数据提取。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                Exit Function
            End If
            lbLayerMessage.Text = "开始裁切图层 『" & pInFeatureLayer.Name & "』 的有关要素..."
            lbLayerMessage.Refresh()
            ProgressBar2.Step = 1
            ProgressBar2.Minimum = 0
            ' The maximum is one above the candidate count, so with 40 candidates the bar stops at
            ' 40 of 41 after the loop.
            ProgressBar2.Maximum = lFCount + 1
            ProgressBar2.Value = 0
            ProgressBar2.Refresh()

            ' 生成输出点
            pCentroidPoint = New ESRI.ArcGIS.Geometry.Point
            pCentroidPoint.SpatialReference = pNewSpatialReference

            ' lCount counts features handled without an exception. That includes points outside
            ' the polygon and slivers below the area threshold that write nothing, so it is not
            ' the number of features stored.
            lCount = 0
            pInFeatureCursor = pFeatureClass.Search(pSpatialFilter, False)
            pInFClass = pInFeatureCursor.NextFeature
            ' The insert cursor is buffered, so inserts collect until the Flush after the loop. A
            ' single feature buffer is reused and overwritten for every insert.
            pInsertCursor = pOutFeatureClass.Insert(True)
            pFeatureBuffer = pOutFeatureClass.CreateFeatureBuffer
            pInsertCursor = pOutFeatureClass.Insert(True)
            pFeatureBuffer = pOutFeatureClass.CreateFeatureBuffer
            Do Until pInFClass Is Nothing
                Try
                    '进度条前进1步，并显示：
                    ProgressBar2.Value = ProgressBar2.Value + 1
                    '单个对象处理时启用错误陷阱
                    If pFeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                        ' Annotation features are written through CreateFeature and Store rather
                        ' than the insert cursor. The element is cloned so the new feature does
                        ' not share the source's element object.
                        pInFeatureAnno = pInFClass
                        pCloneAnno = pInFeatureAnno.Annotation
                        pAnnoElement = pCloneAnno.Clone
                        ' The cursor is advanced here because Continue Do skips the NextFeature at
                        ' the end of the loop body; without it the same feature would repeat
                        ' forever. Such a feature is neither written nor counted.
                        If pAnnoElement Is Nothing Then pInFClass = pInFeatureCursor.NextFeature : Continue Do
                        pAnnoFeature = pOutFeatureClass.CreateFeature
                        pAnnoFeat = pAnnoFeature
                        pAnnoFeat.Annotation = pAnnoElement
                        ' The annotation geometry is labelled with the source reference and then
                        ' projected into the target reference before the feature is stored.
                        pAnnoGeometry = pAnnoFeat.Annotation.Geometry
                        pAnnoGeometry.SpatialReference = pSpatialReference
                        pAnnoGeometry.Project(pNewSpatialReference)
                        pAnnoFeature.Store()
                    Else
                        Select Case pFeatureClass.ShapeType
                            Case esriGeometryType.esriGeometryPoint  '如果是点状要素，在AOI中则提取。
                                Dim pRelOpt As IRelationalOperator
                                pRelOpt = pPolygon
                                ' A point is copied whole only when the polygon contains it;
                                ' points outside are skipped silently but still counted. A failed
                                ' attribute copy is reported, and the shape is still written.
                                If pRelOpt.Contains(pInFClass.Shape) = True Then
                                    If Utilities.CopyAttributes(pInFClass, pFeatureBuffer) = False Then
                                        lstReport.Items.Add("          源图层中对象ID为 " & pInFClass.OID & " 的要素属性复制时出现错误，其属性丢失。")
                                    End If
                                    pFeatureBuffer.Shape = pInFClass.Shape
                                    pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                    pInsertCursor.InsertFeature(pFeatureBuffer)
                                End If
                            Case esriGeometryType.esriGeometryMultipoint
                                ' Only the points inside the polygon are written.
                                pTopoOperator = pPolygon
                                ' Simplify prepares the polygon for the topological Intersect.
                                ' Asking for a 0-dimensional result keeps only the points of the
                                ' multipoint that fall in the polygon, and an empty result writes
                                ' nothing.
                                pTopoOperator.Simplify()
                                pFeatureGeometry = pTopoOperator.Intersect(pInFClass.Shape, esriGeometryDimension.esriGeometry0Dimension)
                                If pFeatureGeometry.IsEmpty = False Then
                                    If Utilities.CopyAttributes(pInFClass, pFeatureBuffer) = False Then
                                        lstReport.Items.Add("          源图层中对象ID为 " & pInFClass.OID & " 的要素属性复制时出现错误，其属性丢失。")
                                    End If
                                    pFeatureBuffer.Shape = pFeatureGeometry
                                    pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                    pInsertCursor.InsertFeature(pFeatureBuffer)
                                End If
                            Case esriGeometryType.esriGeometryPolyline   '如果是线状要素则分割不相交部分，其他部分提取
                                Dim strReason As String = ""
                                Dim iResult As Integer
                                ' Splitting, attribute copying and inserting of lines all happen
                                ' inside Utilities.SplitAndGetLineFeature, using the shared buffer
                                ' and insert cursor. Result 10 is reported as an attribute copy
                                ' error, and -1 and 2 as a feature not extracted, with strReason.
                                ' Any other result adds no report line.
                                iResult = Utilities.SplitAndGetLineFeature(pInFClass, pPolygon, pFeatureBuffer, pInsertCursor, pNewSpatialReference, strReason)
                                If iResult = 10 Then
                                    lstReport.Items.Add("          源图层中对象ID为 " & pInFClass.OID & " 的要素属性复制时出现错误，其属性丢失。")
                                ElseIf iResult = -1 Then
                                    lstReport.Items.Add("          源图层中对象ID为 " & pInFClass.OID & " 的要素出现错误，该对象没有被提取出。错误原因：" & strReason)
                                ElseIf iResult = 2 Then
                                    lstReport.Items.Add("          源图层中对象ID为 " & pInFClass.OID & " 的要素出现错误，该对象没有被提取出。错误原因：" & strReason)
                                End If
                            Case esriGeometryType.esriGeometryPolygon
                                ' ShapeCopy is intersected so the source feature's shape object is
                                ' not altered. The 2-dimensional result is the part of the polygon
                                ' feature inside the clip area.
                                pClipGeometry = pInFClass.ShapeCopy
                                pTopoOperator = pPolygon
                                pTopoOperator.Simplify()
                                pFeatureGeometry = pTopoOperator.Intersect(pClipGeometry, esriGeometryDimension.esriGeometry2Dimension)
                                If pFeatureGeometry.IsEmpty = False Then
                                    parea = pFeatureGeometry
                                    ' The area threshold drops slivers left by the intersection
                                    ' and depends on the clip polygon's reference: square degrees
                                    ' for a geographic system, squared map units otherwise. In a
                                    ' projected system a piece of 0.0000005 is below 0.000001 and
                                    ' is not written, although the feature is still counted.
                                    If TypeOf pPolygon.SpatialReference Is IGeographicCoordinateSystem Then
                                        dAreaThr = 0.000000002 '地理坐标系，提取时的面积阈值
                                    Else
                                        dAreaThr = 0.000001 '投影坐标系，提取时的面积阈值
                                    End If

                                    If parea.Area > dAreaThr Then
                                        If Utilities.CopyAttributes(pInFClass, pFeatureBuffer) = False Then
                                            lstReport.Items.Add("          源图层中对象ID为 " & pInFClass.OID & " 的要素属性复制时出现错误，其属性丢失。")
                                        End If
                                        pFeatureBuffer.Shape = pFeatureGeometry
                                        pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                        pInsertCursor.InsertFeature(pFeatureBuffer)
                                    End If
                                End If

                        End Select
                    End If
                    '成功执行计数
                    lCount = lCount + 1
                Catch ex As Exception
                    ' An exception on one feature is reported with its OID and the loop moves on;
                    ' that feature is not counted.
                    lstReport.Items.Add("          源图层中对象ID为 " & pInFClass.OID & " 的要素出现错误，该对象没有被提取出。错误原因：" & ex.Message)
                End Try
                pInFClass = pInFeatureCursor.NextFeature
            Loop
            ' Writes the features still held by the buffered insert cursor. An exception here
            ' skips the success report, and the method returns False.
            pInsertCursor.Flush()

            pFeatureBuffer = Nothing
            pInsertCursor = Nothing
            pSpatialFilter = Nothing
            pTopoOperator = Nothing
            pOutFeatureClass = Nothing
            pInFeatureCursor = Nothing
            pCentroidPoint = Nothing
            ' After the references are cleared, a forced garbage collection lets the runtime
            ' finalize the released cursor and buffer wrappers before the caller moves on.
            System.GC.Collect()

            ClipInFC2OutFC = True
            ' The report puts the candidate count from the filter next to lCount, so a gap between
            ' them shows how many features threw.
            lstReport.Items.Add("          数据提取完成。数据总数：" & lFCount & " 。其中成功处理的有： " & lCount)
            lstReport.Items.Add(" ")

        Catch ex As Exception
            lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " & ex.Message)
            lstReport.Items.Add(" ")
        End Try
        ' This blank line is added after both success and a caught error, but not when an early
        ' Exit Function returns.
        lstReport.Items.Add("")
    End Function

    ''' <summary>
    ''' Copies the features currently selected in pInFeatureLayer, unclipped, into a new class
    ''' strName inside the existing feature dataset at strPath. Updated is always passed as False,
    ''' so source OIDs are not kept. Returns True after the loop and Flush. An empty selection or a
    ''' failed class creation jumps to FatalError and returns False without the trailing blank
    ''' report line.
    ''' </summary>
    Public Function ClipSelectInFC2OutFC(ByVal pInFeatureLayer As IFeatureLayer, ByVal strPath As String, ByVal strName As String, ByVal pNewSpatialReference As ISpatialReference, ByVal lstReport As ListBox, ByVal lbLayerMessage As Label, ByVal ProgressBar2 As ProgressBar) As Boolean
        ClipSelectInFC2OutFC = False
        ' ****************************************************************
        ' 功    能：根据输入源图层用户所选的有关数据，生成目标图层
        ' ****************************************************************

        Try

            Dim lCount As Long
            Dim pInFClass As IFeature
            Dim pInFeatureCursor As IFeatureCursor = Nothing

            Dim lFCount As Long
            Dim pFeatureClass As IFeatureClass
            Dim pFeatureBuffer As IFeatureBuffer
            Dim pInsertCursor As IFeatureCursor
            Dim pGeoDateset As IGeoDataset
            Dim pOutFeatureClass As IFeatureClass
            Dim pInFeatureSel As IFeatureSelection
            Dim pSelectionSet As ISelectionSet

            Dim pCentroidPoint As IPoint
            Dim pCloneAnno As IClone
            Dim pAnnoFeature As IFeature
            Dim pAnnoFeat As IAnnotationFeature
            Dim pInFeatureAnno As IAnnotationFeature
            Dim pAnnoElement As IElement
            Dim pFeatureGeometry As IGeometry


            pInFeatureSel = pInFeatureLayer
            pSelectionSet = pInFeatureSel.SelectionSet
            ' This first cursor over the selection only counts it; each NextFeature moves one
            ' feature on, so n selected features give lFCount = n. The cursor is used up
            ' afterwards and is opened again before copying.
            pSelectionSet.Search(Nothing, False, pInFeatureCursor)
            pInFClass = pInFeatureCursor.NextFeature
            lFCount = 0
            Do Until pInFClass Is Nothing
                pInFClass = pInFeatureCursor.NextFeature
                lFCount = lFCount + 1
            Loop

            '如果没有选择到要素，跳出
            If lFCount = 0 Then GoTo FatalError

            lstReport.Items.Add("   ==========开始处理图层 " & pInFeatureLayer.Name & " 数据...")

            If pInFeatureLayer.FeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                ' OpenFeatureDataset is evaluated inline inside the Try. If it throws, the outer
                ' Catch reports the interruption and the method returns False.
                pOutFeatureClass = CreateAnnoFeatureClassFromFDOAnnoFC(pInFeatureLayer, m_pSDEWorkspace.OpenFeatureDataset(strPath), strName, pNewSpatialReference, False, lstReport)
            Else
                pOutFeatureClass = CreateFeatureClassFromFC(pInFeatureLayer, m_pSDEWorkspace.OpenFeatureDataset(strPath), strName, pNewSpatialReference, False, lstReport)
            End If
            If pOutFeatureClass Is Nothing Then
                GoTo FatalError
            End If

            pFeatureClass = pInFeatureLayer.FeatureClass
            pGeoDateset = pInFeatureLayer
            Dim pSpatialReference As ISpatialReference
            pSpatialReference = pGeoDateset.SpatialReference
            pInFeatureLayer.SpatialReference = pGeoDateset.SpatialReference

            lbLayerMessage.Text = "开始提取图层 『" & pInFeatureLayer.Name & "』 的有关要素..."
            lbLayerMessage.Refresh()
            ProgressBar2.Step = 1
            ProgressBar2.Minimum = 0
            ProgressBar2.Maximum = lFCount + 1
            ProgressBar2.Value = 0
            ProgressBar2.Refresh()

            ' 生成输出点
            pCentroidPoint = New ESRI.ArcGIS.Geometry.Point
            pCentroidPoint.SpatialReference = pNewSpatialReference

            lCount = 0

            ' A second Search starts a fresh cursor over the same selection for the copy pass.
            pSelectionSet.Search(Nothing, False, pInFeatureCursor)
            pInFClass = pInFeatureCursor.NextFeature
            pInsertCursor = pOutFeatureClass.Insert(True)
            pFeatureBuffer = pOutFeatureClass.CreateFeatureBuffer
            Do Until pInFClass Is Nothing
                Try
                    '进度条前进1步，并显示：
                    ProgressBar2.Value = ProgressBar2.Value + 1
                    '单个对象处理时启用错误陷阱
                    If pFeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                        ' Annotation is copied as in ClipInFC2OutFC. The element is cloned and
                        ' skipped when the clone is Nothing, with the cursor advanced before
                        ' Continue Do. Otherwise it is given the source reference and projected.
                        pInFeatureAnno = pInFClass
                        pCloneAnno = pInFeatureAnno.Annotation
                        pAnnoElement = pCloneAnno.Clone
                        If pAnnoElement Is Nothing Then pInFClass = pInFeatureCursor.NextFeature : Continue Do
                        pAnnoFeature = pOutFeatureClass.CreateFeature
                        pAnnoFeat = pAnnoFeature
                        pAnnoFeat.Annotation = pAnnoElement
                        pFeatureGeometry = pAnnoFeat.Annotation.Geometry
                        pFeatureGeometry.SpatialReference = pSpatialReference
                        pFeatureGeometry.Project(pNewSpatialReference)
                        pAnnoFeature.Store()
                    Else
                        ' Other shape types are copied whole, with no clip. A failed attribute
                        ' copy is reported, and the shape is still inserted.
                        If Utilities.CopyAttributes(pInFClass, pFeatureBuffer) = False Then
                            lstReport.Items.Add("          源图层中对象ID为 " & pInFClass.OID & " 的要素属性复制时出现错误，其属性丢失。")
                        End If
                        pFeatureBuffer.Shape = pInFClass.Shape
                        pFeatureBuffer.Shape.Project(pNewSpatialReference)
                        pInsertCursor.InsertFeature(pFeatureBuffer)
                    End If
                    '成功执行计数
                    lCount = lCount + 1
                Catch ex As Exception
                    lstReport.Items.Add("          源图层中对象ID为 " & pInFClass.OID & " 的要素出现错误，该对象没有被提取出。错误原因：" & ex.Message)
                End Try
                pInFClass = pInFeatureCursor.NextFeature
            Loop

            ' Flush writes what the buffered insert cursor still holds before the success report.
            pInsertCursor.Flush()
            pFeatureBuffer = Nothing
            pInsertCursor = Nothing
            pOutFeatureClass = Nothing
            pInFeatureCursor = Nothing
            pCentroidPoint = Nothing
            System.GC.Collect()
            ClipSelectInFC2OutFC = True
            lstReport.Items.Add("          数据提取完成。数据总数：" & lFCount & " 。其中成功处理的有： " & lCount)
            lstReport.Items.Add(" ")

        Catch ex As Exception
            lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " & ex.Message)
            lstReport.Items.Add(" ")
        End Try
        lstReport.Items.Add("")
' Reached by GoTo when nothing is selected or the target class is Nothing, and also by falling
' through after a normal run. On the GoTo path the result stays False and no blank report line is
' added.
FatalError:
    End Function
End Class
