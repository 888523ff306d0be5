' Extracts features from a map layer into a new shapefile and reprojects their geometry to a given
' spatial reference. Features are taken either where they meet a clip polygon and a where clause,
' or from the layer's current selection, and each step is written to a ListBox. Both public
' extraction functions first call CreateFeatureClassFromFC, which opens or creates the output
' folder through OpenWorkspace, removes any same-named table and builds a field set from the
' source class. It then shortens field names over ten GB2312 bytes through ValidFields and
' CheckFieldNameForShapeFile. The extraction functions pass source features through one reused
' feature buffer and a buffered insert cursor, flushing at the end. Annotation features are
' written as centroid points, and the Updated flag switches attribute copying and adds per-feature
' calls to Utilities.RecordToTable.
Option Explicit On 

Imports System
Imports System.Data
Imports System.Windows.Forms
Imports System.IO
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' Holds no fields, so instances keep no state between extractions. Every call passes in its layer,
''' output path, name and UI controls.
''' </summary>
Public Class clsPickupSHP

    '设置打开Workspace和FeatureClass的函数
    Private Function OpenWorkspace(ByVal Location As String) As IFeatureWorkspace
        ' Any failure, whether in creating the folder or in opening it, is caught and becomes a
        ' Nothing result, which CreateFeatureClassFromFC checks and reports.
        Try
            '打开空间数据库
            Dim pFeatWorkspace As IFeatureWorkspace = Nothing
            Dim pWorkspace As IWorkspace
            Dim pWorkspaceFact As IWorkspaceFactory
            Dim pDirectoryName As String

            pWorkspaceFact = New ShapefileWorkspaceFactoryClass
            '创建文件目录
            pDirectoryName = Location
            ' A shapefile workspace is a plain folder, so the folder is made first when absent,
            ' letting a fresh output path be opened.
            If Not Directory.Exists(pDirectoryName) Then
                Directory.CreateDirectory(pDirectoryName)
            End If
            '打开Workspace
            pWorkspace = pWorkspaceFact.OpenFromFile(pDirectoryName, 0)
            ' Cast to IFeatureWorkspace, the interface used for CreateFeatureClass and for the
            ' same-name check.
            pFeatWorkspace = pWorkspace

            Return pFeatWorkspace
        Catch ex As Exception
            OpenWorkspace = Nothing
            Exit Function
        End Try
    End Function

    '设置在输出的Workspace中生成图层（使用源图层生成字段）的函数
    Private Function CreateFeatureClassFromFC(ByVal pInFeatureLayer As IFeatureLayer, ByVal strPath As String, _
                                    ByVal strName As String, ByVal pNewSpatialReference As ISpatialReference, _
                                    ByVal Updated As Boolean, ByVal lstReport As ListBox) As IFeatureClass

        ' Builds the output schema in a fixed order: a new OID field, then the copied attribute
        ' fields, then a SHAPE field, and only then creates the class. Every failure is written to
        ' lstReport and returns Nothing, which both extraction functions treat as a reason to stop
        ' this layer.
        Try
            Dim pFeatureClass As IFeatureClass
            pFeatureClass = Nothing

            Dim pSourceFeatureClass As IFeatureClass
            Dim strInputFeaName As String
            strInputFeaName = pInFeatureLayer.Name
            
            'Set output workspace
            '指定输出字段，定义FeatureClass的字段
            Dim pField As IField
            Dim pFieldEdit As IFieldEdit
            Dim pFields As IFields
            Dim pFieldsEdit As IFieldsEdit
            Dim pWorkspace As IFeatureWorkspace
            ' The workspace must be open before the name check, since TableExistsAndDelete works
            ' against it.
            pWorkspace = OpenWorkspace(strPath)
            If pWorkspace Is Nothing Then
                lstReport.Items.Add("          得到WorkSpace时出现错误，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                CreateFeatureClassFromFC = Nothing
                Exit Function
            End If
            ' A False result is reported as a layer of this name being present and not removable,
            ' and extraction of this layer is abandoned.
            If Not Utilities.TableExistsAndDelete(strName, pWorkspace) Then
                lstReport.Items.Add("          该WorkSpace中已经存在相同名称的图层，而且该图层不能被删除，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                CreateFeatureClassFromFC = Nothing
                Exit Function
            End If
            Dim Dpg_FeatureClass As IFeatureClass
            Dpg_FeatureClass = pInFeatureLayer.FeatureClass

            pFields = New Fields
            pFieldsEdit = pFields
            '生成OID字段
            pField = New Field
            pFieldEdit = pField
            With pFieldEdit
                .AliasName = "OID"
                .Name = "OID"
                .Type = esriFieldType.esriFieldTypeOID
            End With
            pFieldsEdit.AddField(pField)
            '生成一般属性字段
            Dim i As Integer
            Dim lngFieldIndex As Integer

            ' Annotation classes get a filtered field list and a point geometry field, because
            ' both extraction functions write each annotation as its shape's centroid.
            If Dpg_FeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then

                Dim Fieldtype As esriFieldType
                If Updated Then
                    For i = 0 To Dpg_FeatureClass.Fields.FieldCount - 1
                        pField = Dpg_FeatureClass.Fields.Field(i)
                        ' Skipped here: names containing a dot (InStr returns 0 when there is
                        ' none), blob and geometry fields, and the listed annotation system
                        ' fields, compared case-insensitively through UCase. This Updated branch
                        ' does not test Editable.
                        If InStr(pField.Name, ".") < 1 And pField.Type <> esriFieldType.esriFieldTypeBlob And pField.Type <> esriFieldType.esriFieldTypeGeometry And _
                        UCase(pField.Name) <> UCase("FeatureID") And UCase(pField.Name) <> UCase("ZOrder") And UCase(pField.Name) <> UCase("Status") _
                        And UCase(pField.Name) <> UCase("AnnotationClassID") And UCase(pField.Name) <> _
                        UCase("Element") And UCase(pField.Name) <> UCase("SYMBOLID") And UCase(pField.Name) <> UCase("ANNOTATION") Then
                            Fieldtype = pField.Type
                            ' The output already holds one OID field, so the source OID enters as
                            ' a plain integer column named MyOID. For example, a source OBJECTID
                            ' field becomes MyOID.
                            If Fieldtype = esriFieldType.esriFieldTypeOID Then
                                pField = New Field
                                pFieldEdit = pField
                                With pFieldEdit
                                    .Name = "MyOID"
                                    .Type = esriFieldType.esriFieldTypeInteger
                                End With
                            End If
                            pFieldsEdit.AddField(pField)
                        End If
                    Next
                Else
                    For i = 0 To Dpg_FeatureClass.Fields.FieldCount - 1
                        pField = Dpg_FeatureClass.Fields.Field(i)
                        ' Same exclusions as the Updated branch, plus the Editable test, so
                        ' read-only source fields are left out of the output schema.
                        If InStr(pField.Name, ".") < 1 And pField.Type <> esriFieldType.esriFieldTypeBlob _
                        And pField.Editable And pField.Type <> esriFieldType.esriFieldTypeGeometry _
                        And UCase(pField.Name) <> UCase("FeatureID") And UCase(pField.Name) <> UCase("ZOrder") And UCase(pField.Name) <> UCase("Status") _
                        And UCase(pField.Name) <> UCase("AnnotationClassID") And UCase(pField.Name) <> _
                        UCase("Element") And UCase(pField.Name) <> UCase("SYMBOLID") And UCase(pField.Name) <> UCase("ANNOTATION") Then
                            pFieldsEdit.AddField(pField)
                        End If
                    Next

                End If

                lngFieldIndex = Dpg_FeatureClass.Fields.FindField(Dpg_FeatureClass.ShapeFieldName)
                pField = Dpg_FeatureClass.Fields.Field(lngFieldIndex)
                Dim pGeometryDef As IGeometryDef
                pGeometryDef = pField.GeometryDef

                ' The output shape field is a point named SHAPE in pNewSpatialReference, matching
                ' the centroid points inserted later.
                pField = New Field
                pFieldEdit = pField
                pFieldEdit.Name = "SHAPE"
                pFieldEdit.Type = esriFieldType.esriFieldTypeGeometry
                
                Dim pGeoDef As IGeometryDef
                pGeoDef = New GeometryDef
                Dim pGeoDefEdit As IGeometryDefEdit
                pGeoDefEdit = pGeoDef
                With pGeoDefEdit
                    .GeometryType = esriGeometryType.esriGeometryPoint
                    .SpatialReference = pNewSpatialReference
                End With
                pFieldEdit.GeometryDef = pGeoDef
                pFieldsEdit.AddField(pField)
            Else
                ' Simple feature classes keep every non-dotted, non-blob, non-geometry field.
                ' Under Updated the source OID becomes integer MyOID; otherwise OID-type fields
                ' are dropped entirely.
                If Updated Then
                    For i = 0 To Dpg_FeatureClass.Fields.FieldCount - 1
                        pField = Dpg_FeatureClass.Fields.Field(i)
                        If InStr(pField.Name, ".") < 1 And pField.Type <> esriFieldType.esriFieldTypeBlob And pField.Type <> esriFieldType.esriFieldTypeGeometry Then
                            Dim Fieldtype As esriFieldType
                            Fieldtype = pField.Type
                            If Fieldtype = esriFieldType.esriFieldTypeOID Then
                                pField = New Field
                                pFieldEdit = pField
                                With pFieldEdit
                                    .Name = "MyOID"
                                    .Type = esriFieldType.esriFieldTypeInteger
                                End With

                            End If
                            pFieldsEdit.AddField(pField)
                        End If
                    Next

                Else
                    For i = 0 To Dpg_FeatureClass.Fields.FieldCount - 1
                        pField = Dpg_FeatureClass.Fields.Field(i)
                        If InStr(pField.Name, ".") < 1 And pField.Type <> esriFieldType.esriFieldTypeOID And pField.Type <> esriFieldType.esriFieldTypeBlob And pField.Type <> esriFieldType.esriFieldTypeGeometry Then
                            pFieldsEdit.AddField(pField)
                        End If
                    Next
                End If
                ' The source shape field's definition supplies HasM and HasZ, so the output keeps
                ' measures and heights when the source has them. The geometry type comes from the
                ' class ShapeType.
                lngFieldIndex = Dpg_FeatureClass.Fields.FindField(Dpg_FeatureClass.ShapeFieldName)
                pField = Dpg_FeatureClass.Fields.Field(lngFieldIndex)
                Dim pGeometryDef As IGeometryDef
                pGeometryDef = pField.GeometryDef

                pField = New Field
                pFieldEdit = pField
                pFieldEdit.Name = "SHAPE"
                pFieldEdit.Type = esriFieldType.esriFieldTypeGeometry

                Dim pGeoDef As IGeometryDef
                pGeoDef = New GeometryDef
                Dim pGeoDefEdit As IGeometryDefEdit
                pGeoDefEdit = pGeoDef
                With pGeoDefEdit
                    .GeometryType = Dpg_FeatureClass.ShapeType
                    .SpatialReference = pNewSpatialReference
                    .HasM = pGeometryDef.HasM
                    .HasZ = pGeometryDef.HasZ

                End With
                pFieldEdit.GeometryDef = pGeoDef
                pFieldsEdit.AddField(pField)
            End If

            '检验Shapefile文件设置字段名
            Dim pNewFields As IFields
            ' The assembled field set is cloned, and the clone goes through ValidFields, which
            ' renames over-long names on it. That clone is the collection CreateFeatureClass
            ' receives.
            pNewFields = New Fields
            Dim pClone As ESRI.ArcGIS.esriSystem.IClone = pFields
            pNewFields = pClone.Clone
            Dim bReturn As Boolean
            bReturn = ValidFields(pNewFields)
            '生成FeatureClass In GDB
            pFeatureClass = pWorkspace.CreateFeatureClass(strName, pNewFields, _
                    Nothing, Nothing, _
                    esriFeatureType.esriFTSimple, "SHAPE", "")

            ' The new class, a simple feature class whose shape column is SHAPE, is returned, and
            ' its folder and file name are logged.
            CreateFeatureClassFromFC = pFeatureClass
            lstReport.Items.Add("          成功创建目标图层。目录：" & strPath & "  , 文件名：" & strName)
        Catch ex As Exception
            lstReport.Items.Add("          创建目标图层时出现错误，该图层数据没有被提取出来。错误原因：" & ex.Message)
            CreateFeatureClassFromFC = Nothing
            Exit Function
        End Try
    End Function
    
    
    ''' <summary>
    ''' Renames every field whose GB2312 byte count exceeds 10, the dBASE field name limit used by
    ''' shapefiles, through CheckFieldNameForShapeFile. Returns True once all fields have been
    ''' visited. Returns False if any step threw, and fields renamed before the failure stay
    ''' renamed.
    ''' </summary>
    Public Function ValidFields(ByRef pOutFields As IFields) As Boolean

        Try
            Dim i As Integer
            Dim intFieldNameLen As Integer
            Dim pFieldEdit As IFieldEdit
            Dim pFieldsEdit As IFieldsEdit
            Dim strFieldName As String

            pFieldsEdit = pOutFields
            Dim lngFieldsCount As Integer
            lngFieldsCount = pOutFields.FieldCount
            Dim i2 As Integer
            i2 = 1
            Dim strFieldName2 As String
            strFieldName2 = ""
            For i = 0 To lngFieldsCount - 1
                strFieldName = pOutFields.Field(i).Name
                ' Length is measured in GB2312 bytes, so each Chinese character counts as two. A
                ' five-character Chinese name is exactly 10 bytes and is kept, while a
                ' six-character one is renamed.
                intFieldNameLen = System.Text.Encoding.GetEncoding("gb2312").GetByteCount(strFieldName)
                pFieldEdit = pOutFields.Field(i)
                If intFieldNameLen > 10 Then
                    ' The suffix counter i2 rises only for renamed fields: the first long name
                    ' gets _1, the next _2, and so on. Two long names with the same start
                    ' therefore end in different suffixes.
                    CheckFieldNameForShapeFile(strFieldName, i2, strFieldName2)
                    pFieldEdit.Name = strFieldName2
                    i2 = i2 + 1
                End If
            Next i
            ValidFields = True
            Exit Function
        Catch ex As Exception
            ValidFields = False
        End Try
    End Function

    '检验Shapefile文件设置字段名
    Private Sub CheckFieldNameForShapeFile(ByVal sFieldName As String, ByVal nIndex As Long, ByRef sReturn As String)
        Dim sFieldNameTemp As String
        Dim intIndexLen As Long = nIndex.ToString.Length
        Dim intFieldNameLen As Integer = System.Text.Encoding.GetEncoding("gb2312").GetByteCount(sFieldName)
        If intFieldNameLen + intIndexLen + 1 > 10 Then
            ' Trimming is by character while the limit is in bytes, so dropping a trailing Chinese
            ' character removes two bytes in one step.
            sFieldNameTemp = Microsoft.VisualBasic.Left(sFieldName, sFieldName.Length - 1)
            Call CheckFieldNameForShapeFile(sFieldNameTemp, nIndex, sReturn)
        Else
            sReturn = sFieldName + "_" + nIndex.ToString
        End If
    End Sub

    '设置提取图层数据的函数
    Public Function ClipInFC2OutFC(ByVal pInFeatureLayer As IFeatureLayer, ByVal strPath As String, _
                                    ByVal strName As String, ByVal pPolygon As IPolygon, ByVal strWhereClause As String, _
                                    ByVal pNewSpatialReference As ISpatialReference, ByVal Updated As Boolean, _
                                    ByVal lstReport As ListBox, ByVal lbLayerMessage As Label, ByVal ProgressBar2 As System.Windows.Forms.ProgressBar, _
                                    ByRef lReturnFeaCount As Long) As Boolean
        ' Copies the features of pInFeatureLayer that match strWhereClause and the clip polygon
        ' into a new shapefile strName under strPath, projecting output geometry to
        ' pNewSpatialReference. Outside Updated mode, lines and polygons are trimmed to the
        ' polygon.
        Dim pFeatureClass As IFeatureClass
        Dim lngFeatureCount_Ori As Long
        Dim i As Long

        ' Returns False on every early exit or caught error; only reaching the end of the Try sets
        ' True.
        ClipInFC2OutFC = False

        Try

            Dim pSourceFeatureClass As IFeatureClass

            Dim strInputFeaName As String
            strInputFeaName = pInFeatureLayer.Name
            lstReport.Items.Add("     开始处理图层 " & strInputFeaName & " 数据...")
            ' The output class is created before any search, so a same-named layer is already
            ' replaced even when the clip later finds no features.
            pFeatureClass = CreateFeatureClassFromFC(pInFeatureLayer, strPath, strName, pNewSpatialReference, Updated, lstReport)
            If pFeatureClass Is Nothing Then
                Exit Function
            End If

            '打开FeatureClass
            '设置将要提取的对象
            Dim pCursor As IFeatureCursor
            Dim pFeature As IFeature
            pSourceFeatureClass = pInFeatureLayer.FeatureClass
            'insert a feature using a featurebuffer and feature cursor
            Dim pGeoDataset As IGeoDataset
            pGeoDataset = pInFeatureLayer
            '为了将投影不同的数据进行转换
            Dim pSrs As ISpatialReference
            ' pSrs is the layer's spatial reference, which the clip polygon is brought into and in
            ' which annotation centroids are first computed.
            pSrs = pGeoDataset.SpatialReference
            pInFeatureLayer.SpatialReference = pGeoDataset.SpatialReference

            Dim pDataset As IDataset
            pDataset = pSourceFeatureClass
            ' Projecting the clip polygon into the layer's coordinates lets the spatial filter and
            ' the later Contains and Intersect calls compare geometries in one system. Project
            ' alters the polygon object the caller passed in.
            pPolygon.Project(pSrs)
            Dim pSpatialFilter As ISpatialFilter
            pSpatialFilter = New SpatialFilter
            With pSpatialFilter
                .WhereClause = strWhereClause
                .Geometry = pPolygon
                .GeometryField = pSourceFeatureClass.ShapeFieldName
                ' Annotation is taken only when it lies wholly inside the polygon, since it is
                ' written whole as a centroid point. Other types are taken when they intersect the
                ' polygon and, outside Updated mode, are trimmed in the loop.
                If pSourceFeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelContains
                Else
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                End If
            End With
            pCursor = pSourceFeatureClass.Search(pSpatialFilter, True)
            ' FeatureCount with the same filter gives the progress bar maximum and the total in
            ' the final report. A count of zero ends this layer with False, before lReturnFeaCount
            ' is assigned.
            lngFeatureCount_Ori = pSourceFeatureClass.FeatureCount(pSpatialFilter)
            If lngFeatureCount_Ori = 0 Then
                lstReport.Items.Add("          在裁切范围内没有数据，本图层没有数据提取。")
                Exit Function
            End If
            lbLayerMessage.Text = "开始裁切图层 『" & pInFeatureLayer.Name & "』 的有关要素..."
            lbLayerMessage.Refresh()
            ProgressBar2.Step = 1
            ProgressBar2.Minimum = 0
            ProgressBar2.Maximum = lngFeatureCount_Ori
            ProgressBar2.Value = 0
            ProgressBar2.Refresh()
            Dim pOldPoint As IPoint
            pOldPoint = New Point
            '对每一个Feature进行处理

            pOldPoint.SpatialReference = pSrs

            Dim pPoint As IPoint
            pPoint = New Point
            pPoint.SpatialReference = pNewSpatialReference


            Dim pFeatureCursor As IFeatureCursor
            i = 0

            ' A fresh recycling cursor is opened just before the loop. With recycling on, pFeature
            ' is only valid until the next NextFeature call.
            pCursor = pSourceFeatureClass.Search(pSpatialFilter, True)

            pFeature = pCursor.NextFeature
            ' Insert(True) buffers rows until Flush. One feature buffer is refilled for every
            ' source feature, so each iteration sets both the attributes and Shape before
            ' InsertFeature.
            pFeatureCursor = pFeatureClass.Insert(True)
            Dim pFeatureBuffer As IFeatureBuffer
            pFeatureBuffer = pFeatureClass.CreateFeatureBuffer
            ' Updated mode copies whole geometries without trimming, attributes go through
            ' COPYATTRIBUTES1, and Utilities.RecordToTable is called with the class ID and
            ' Utilities.gUserID for each feature.
            If Updated Then
                While Not pFeature Is Nothing
                    Try
                        ' Progress advances before processing, so a feature that throws still
                        ' moves the bar.
                        ProgressBar2.Value = ProgressBar2.Value + 1
                        Call Utilities.RecordToTable(pFeature, pSourceFeatureClass.FeatureClassID, Utilities.gUserID)
                        If pSourceFeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                            Dim pArea As IArea
                            ' Annotation shapes are read as areas and reduced to their centroid,
                            ' which is projected into the output reference and stored as the point
                            ' geometry.
                            pArea = pFeature.Shape
                            pOldPoint.SpatialReference = pSrs
                            pOldPoint = pArea.Centroid
                            pOldPoint.Project(pNewSpatialReference)
                            pPoint = pOldPoint
                            If Utilities.COPYATTRIBUTES1(pFeature, pFeatureBuffer) = False Then
                                lstReport.Items.Add("          源图层中对象ID为 " & pFeature.OID & " 的要素的属性设置时出现错误。但是该对象还是被提取出。")
                            End If
                            pFeatureBuffer.Shape = pPoint
                            pFeatureCursor.InsertFeature(pFeatureBuffer)
                        Else
                            If Utilities.COPYATTRIBUTES1(pFeature, pFeatureBuffer) = False Then
                                lstReport.Items.Add("          源图层中对象ID为 " & pFeature.OID & " 的要素的属性设置时出现错误。但是该对象还是被提取出。")
                            End If
                            pFeatureBuffer.Shape = pFeature.Shape
                            pFeatureBuffer.Shape.Project(pNewSpatialReference)
                            pFeatureCursor.InsertFeature(pFeatureBuffer)
                        End If
                        ' i counts features whose processing finished without an exception; it is
                        ' the success figure in the report and the value returned through
                        ' lReturnFeaCount.
                        i = i + 1
                    Catch ex As Exception
                        ' A per-feature failure is logged with the source OID and the loop moves
                        ' on; the outer Catch only sees errors raised outside this block.
                        lstReport.Items.Add("          源图层中对象ID为 " & pFeature.OID & " 的数据提取时出现错误，该对象没有被提取出。错误原因：" & ex.Message)
                    End Try
                    pFeature = pCursor.NextFeature

                End While
            Else
                While Not pFeature Is Nothing
                    Try
                        ProgressBar2.Value = ProgressBar2.Value + 1
                        ' The clip polygon, already in the layer's coordinates, serves as the
                        ' relational operator for the point test.
                        Dim pRelOpe As IRelationalOperator
                        pRelOpe = pPolygon
                        If pSourceFeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                            Dim pArea As IArea
                            pArea = pFeature.Shape
                            pOldPoint.SpatialReference = pSrs
                            pOldPoint = pArea.Centroid
                            pOldPoint.Project(pNewSpatialReference)
                            pPoint = pOldPoint
                            If Utilities.CopyAttributes(pFeature, pFeatureBuffer) = False Then
                                lstReport.Items.Add("          源图层中对象ID为 " & pFeature.OID & " 的要素的属性设置时出现错误。但是该对象还是被提取出。")
                            End If
                            pFeatureBuffer.Shape = pPoint
                            pFeatureCursor.InsertFeature(pFeatureBuffer)
                        Else
                            Select Case pSourceFeatureClass.ShapeType
                                Case esriGeometryType.esriGeometryPoint
                                    ' Only points the polygon contains are written. A point that
                                    ' fails Contains is skipped but still counted in i, because no
                                    ' exception occurred.
                                    If pRelOpe.Contains(pFeature.Shape) Then
                                        If Utilities.CopyAttributes(pFeature, pFeatureBuffer) = False Then
                                            lstReport.Items.Add("          源图层中对象ID为 " & pFeature.OID & " 的要素的属性设置时出现错误。但是该对象还是被提取出。")
                                        End If
                                        pFeatureBuffer.Shape = pFeature.Shape
                                        pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                        pFeatureCursor.InsertFeature(pFeatureBuffer)
                                    End If
                                Case esriGeometryType.esriGeometryMultipoint
                                    ' Only the points inside the polygon are written.
                                    Dim pTopoOper As ITopologicalOperator3
                                    pTopoOper = pPolygon
                                    ' Simplify is re-run on the clip polygon for each multipoint
                                    ' feature, so Intersect always works on a simplified clip
                                    ' polygon.
                                    pTopoOper.Simplify()
                                    Dim pGeoReturn As IGeometry
                                    ' Dimension 0 asks for a point result. An empty result means
                                    ' no point of the feature lies inside, and nothing is written.
                                    pGeoReturn = pTopoOper.Intersect(pFeature.Shape, esriGeometryDimension.esriGeometry0Dimension)
                                    If Not pGeoReturn.IsEmpty Then
                                        If Utilities.CopyAttributes(pFeature, pFeatureBuffer) = False Then
                                            lstReport.Items.Add("          源图层中对象ID为 " & pFeature.OID & " 的要素的属性设置时出现错误。但是该对象还是被提取出。")
                                        End If
                                        pFeatureBuffer.Shape = pGeoReturn
                                        pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                        pFeatureCursor.InsertFeature(pFeatureBuffer)
                                    End If
                                Case esriGeometryType.esriGeometryPolyline
                                    Dim ErrInf As String = ""
                                    ' Utilities.SplitAndGetLineFeature does both the polyline
                                    ' trimming and the insert, through the shared buffer and
                                    ' cursor. Its return code only selects the report line: 10
                                    ' means an attribute problem but the feature was written; -1
                                    ' or 2 mean not written, with ErrInf as the reason; 3 and
                                    ' other values add nothing.
                                    Dim intReturn As Integer = Utilities.SplitAndGetLineFeature(pFeature, pPolygon, pFeatureBuffer, pFeatureCursor, pNewSpatialReference, ErrInf)

                                    If intReturn = 10 Then
                                        lstReport.Items.Add("          源图层中对象ID为 " & pFeature.OID & " 的要素的属性设置时出现错误。但是该对象还是被提取出。")
                                    ElseIf intReturn = -1 Then
                                        lstReport.Items.Add("          源图层中对象ID为 " & pFeature.OID & " 的数据提取时出现错误，该对象没有被提取出。错误原因：" & ErrInf)
                                    ElseIf intReturn = 2 Then
                                        lstReport.Items.Add("          源图层中对象ID为 " & pFeature.OID & " 的数据提取时出现错误，该对象没有被提取出。错误原因：" & ErrInf)
                                    ElseIf intReturn = 3 Then
                                    End If
                                Case esriGeometryType.esriGeometryPolygon
                                    Dim pGeo As IGeometry
                                    ' ShapeCopy gives a separate geometry, so the intersection
                                    ' does not act on the source feature's own shape.
                                    pGeo = pFeature.ShapeCopy
                                    Dim pTopoOper As ITopologicalOperator3
                                    pTopoOper = pPolygon
                                    pTopoOper.Simplify()
                                    Dim pGeoReturn As IGeometry
                                    ' Dimension 2 keeps only the areal overlap between the feature
                                    ' and the clip polygon.
                                    pGeoReturn = pTopoOper.Intersect(pGeo, esriGeometryDimension.esriGeometry2Dimension)
                                    If Not pGeoReturn.IsEmpty Then
                                        Dim pArea As IArea
                                        pArea = pGeoReturn
                                        Dim AreaToler As Double
                                        ' The tolerance follows the clip polygon's coordinate
                                        ' system: 0.000000002 square units for geographic,
                                        ' 0.000001 otherwise, and an overlap at or below it is not
                                        ' written. For example, in a projected system an overlap
                                        ' of 0.0000005 is dropped and one of 0.002 is written.
                                        If TypeOf (pPolygon.SpatialReference) Is IGeographicCoordinateSystem Then
                                            AreaToler = 0.000000002
                                        Else
                                            AreaToler = 0.000001
                                        End If
                                        If pArea.Area > AreaToler Then
                                            ' This CopyAttributes call also receives the clipped
                                            ' area, unlike the calls for other geometry types.
                                            If Utilities.CopyAttributes(pFeature, pFeatureBuffer, pArea) = False Then
                                                lstReport.Items.Add("          源图层中对象ID为 " & pFeature.OID & " 的要素的属性设置时出现错误。但是该对象还是被提取出。")
                                            End If
                                            pFeatureBuffer.Shape = pGeoReturn
                                            pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                            pFeatureCursor.InsertFeature(pFeatureBuffer)
                                        End If
                                    End If
                            End Select

                        End If


                        i = i + 1
                    Catch ex As Exception
                        lstReport.Items.Add("          源图层中对象ID为 " & pFeature.OID & " 的数据提取时出现错误，该对象没有被提取出。错误原因：" & ex.Message)
                    End Try
                    pFeature = pCursor.NextFeature
                End While

            End If
            ' Flush pushes the rows held by the Insert(True) cursor into the shapefile before the
            ' references are dropped.
            pFeatureCursor.Flush()
            pFeatureBuffer = Nothing
            pFeatureCursor = Nothing

            ClipInFC2OutFC = True
            lstReport.Items.Add("          数据提取完成。数据总数：" & lngFeatureCount_Ori & " 。其中成功处理的有： " & i)
        Catch ex As Exception
            lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " & ex.Message)
        End Try
        lstReport.Items.Add("")
        ' Reached after a normal finish or after the outer Catch, so an error partway through the
        ' layer still returns how many features were handled. The early Exit Function paths skip
        ' this assignment.
        lReturnFeaCount = i
    End Function

    ''' <summary>
    ''' Writes the layer's currently selected features, whole and unclipped, to a new shapefile in
    ''' pNewSpatialReference. No polygon or where clause applies here.
    ''' </summary>
    Public Function ClipSelectInFC2OutFC(ByVal pInFeatureLayer As IFeatureLayer, ByVal strPath As String, _
                                    ByVal strName As String, ByVal pNewSpatialReference As ISpatialReference, _
                                    ByVal lstReport As ListBox, ByVal lbLayerMessage As Label, ByVal ProgressBar2 As System.Windows.Forms.ProgressBar, _
                                    ByVal Updated As Boolean, ByRef lReturnFeaCount As Long) As Boolean
        Dim pFeatureClass As IFeatureClass
        ClipSelectInFC2OutFC = False
        Try
            Dim pSelectionSet As ISelectionSet
            Dim pFeatureSelection As IFeatureSelection
            pFeatureSelection = pInFeatureLayer
            pSelectionSet = pFeatureSelection.SelectionSet
            Dim pCursorSelect As IFeatureCursor = Nothing
            ' Searching with no filter and recycling off walks the selection set. This first pass
            ' only counts, because the progress bar needs a maximum.
            pSelectionSet.Search(Nothing, False, pCursorSelect)
            'Count the features in the selection set using the cursor
            Dim pFeature As IFeature = pCursorSelect.NextFeature()
            Dim lngFeaCount As Long = 0
            ' Each turn of the loop fetches ahead and then counts, so one selected feature yields
            ' 1 and none yields 0.
            Do Until pFeature Is Nothing
                pFeature = pCursorSelect.NextFeature()
                lngFeaCount = lngFeaCount + 1
            Loop
            ' An empty selection returns False before CreateFeatureClassFromFC runs, so no output
            ' is created and no same-named layer is removed.
            If lngFeaCount = 0 Then
                Exit Function
            End If

            Dim pSourceFeatureClass As IFeatureClass

            Dim strInputFeaName As String
            strInputFeaName = pInFeatureLayer.Name
            lstReport.Items.Add("   ==========开始处理图层 " & strInputFeaName & " 数据...")
            pFeatureClass = CreateFeatureClassFromFC(pInFeatureLayer, strPath, strName, pNewSpatialReference, Updated, lstReport)
            If pFeatureClass Is Nothing Then
                Exit Function
            End If

            '打开FeatureClass
            '设置将要提取的对象

            pSourceFeatureClass = pInFeatureLayer.FeatureClass
            'insert a feature using a featurebuffer and feature cursor
            Dim pGeoDataset As IGeoDataset
            pGeoDataset = pInFeatureLayer
            '为了将投影不同的数据进行转换
            Dim pSrs As ISpatialReference
            pSrs = pGeoDataset.SpatialReference
            pInFeatureLayer.SpatialReference = pGeoDataset.SpatialReference

            lbLayerMessage.Text = "开始提取图层 『" & pInFeatureLayer.Name & "』 的有关要素..."
            lbLayerMessage.Refresh()
            ProgressBar2.Step = 1
            ProgressBar2.Minimum = 0
            ProgressBar2.Maximum = lngFeaCount
            ProgressBar2.Value = 0
            ProgressBar2.Refresh()

            '对每一个Feature进行处理
            Dim pOldPoint As IPoint
            pOldPoint = New Point
            pOldPoint.SpatialReference = pNewSpatialReference
            Dim pPoint As IPoint
            pPoint = New Point
            pPoint.SpatialReference = pNewSpatialReference

            Dim i As Long

            i = 0
            Dim pFeatureCursor As IFeatureCursor
            ' The counting pass used up the cursor, so the selection is searched again for the
            ' copy pass.
            pSelectionSet.Search(Nothing, False, pCursorSelect)
            pFeature = pCursorSelect.NextFeature()
            pFeatureCursor = pFeatureClass.Insert(True)
            Dim pFeatureBuffer As IFeatureBuffer
            pFeatureBuffer = pFeatureClass.CreateFeatureBuffer
            While Not pFeature Is Nothing
                Try
                    ProgressBar2.Value = ProgressBar2.Value + 1

                    ' Under Updated, RecordToTable runs for every feature, annotation included,
                    ' before the geometry is handled.
                    If Updated Then
                        Call Utilities.RecordToTable(pFeature, pSourceFeatureClass.FeatureClassID, Utilities.gUserID)
                    End If

                    ' Annotation always goes through CopyAttributes and becomes a centroid point,
                    ' even in Updated mode; other features use COPYATTRIBUTES1 when Updated is
                    ' set.
                    If pSourceFeatureClass.FeatureType = esriFeatureType.esriFTAnnotation Then
                        Dim pArea As IArea
                        pArea = pFeature.Shape
                        pOldPoint.SpatialReference = pSrs
                        pOldPoint = pArea.Centroid
                        pOldPoint.Project(pNewSpatialReference)
                        pPoint = pOldPoint
                        If Utilities.CopyAttributes(pFeature, pFeatureBuffer) = False Then
                            lstReport.Items.Add("          源图层中对象ID为 " & pFeature.OID & " 的要素的属性设置时出现错误。但是该对象还是被提取出。")
                        End If
                        pFeatureBuffer.Shape = pPoint
                        pFeatureCursor.InsertFeature(pFeatureBuffer)
                    Else
                        If Updated Then
                            If Utilities.COPYATTRIBUTES1(pFeature, pFeatureBuffer) = False Then
                                lstReport.Items.Add("          源图层中对象ID为 " & pFeature.OID & " 的要素属性复制时出现错误，其属性丢失。")
                            End If
                        Else
                            If Utilities.CopyAttributes(pFeature, pFeatureBuffer) = False Then
                                lstReport.Items.Add("          源图层中对象ID为 " & pFeature.OID & " 的要素属性复制时出现错误，其属性丢失。")
                            End If
                        End If

                        ' The geometry is copied whole and projected into the output reference;
                        ' selected features are never trimmed.
                        pFeatureBuffer.Shape = pFeature.Shape
                        pFeatureBuffer.Shape.Project(pNewSpatialReference)
                        pFeatureCursor.InsertFeature(pFeatureBuffer)

                    End If

                    i = i + 1
                Catch ex As Exception
                    lstReport.Items.Add("          源图层中对象ID为 " & pFeature.OID & " 的要素出现错误，该对象没有被提取出。错误原因：" & ex.Message)

                End Try
                pFeature = pCursorSelect.NextFeature()
            End While
            ' lReturnFeaCount is set only here, so on an empty selection or a caught error the
            ' caller's value is left as it was.
            lReturnFeaCount = i
            pFeatureCursor.Flush()
            pFeatureBuffer = Nothing
            pFeatureCursor = Nothing
            ' The references to the cursor, buffer, class and point are cleared and a garbage
            ' collection is forced, so the COM wrappers can be reclaimed before the function
            ' returns.
            pFeatureClass = Nothing
            pCursorSelect = Nothing
            pOldPoint = Nothing
            System.GC.Collect()
            ClipSelectInFC2OutFC = True
            lstReport.Items.Add("          数据提取完成。数据总数：" & lngFeaCount & " 。其中成功处理的有： " & i)
            lstReport.Items.Add(" ")
        Catch ex As Exception
            lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " & ex.Message)
            lstReport.Items.Add(" ")
        End Try
        lstReport.Items.Add("")
    End Function
    
End Class
