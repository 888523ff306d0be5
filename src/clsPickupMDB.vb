' Copies features from a map layer into a new feature class in a personal geodatabase file, either
' cut to a polygon (ClipInFC2OutFC) or taken from the layer's current selection
' (ClipSelectInFC2OutFC), and reprojects every written geometry to a given spatial reference. Both
' copy routines first build an empty target. Annotation sources go through
' CreateAnnoFeatureClassFromFDOAnnoFC and other sources through CreateFeatureClassFromFC, and both
' creators get their workspace from OpenWorkspace, which opens the file or creates it when it is
' missing. The Updated flag runs through all of them: it gives the target schema an integer MyOID
' field, and in the copy loops it adds a Utilities.RecordToTable call per feature and selects
' Utilities.COPYATTRIBUTES1 for some copies. Progress and per-feature errors go into a
' caller-supplied ListBox, Label and ProgressBar, and a feature that throws is logged and skipped
' rather than stopping the layer.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display

''' <summary>
''' Holds no fields; every method works only on its arguments and on Utilities, so one instance can
''' process any number of layers in turn.
''' </summary>
Public Class clsPickupMDB

    ''' <summary>
    ''' Returns the target geodatabase as an IFeatureWorkspace. When strFilename exists it is opened
    ''' with the Access workspace factory; otherwise a new workspace named after the file without
    ''' its extension is created in the file's parent folder, so "out\clip.mdb" creates "clip"
    ''' inside "out". Any exception is swallowed and Nothing is returned, and both creators check
    ''' for that before going on.
    ''' </summary>
    Public Function OpenWorkspace(ByVal strFilename As String) As IFeatureWorkspace
        Try
            OpenWorkspace = Nothing
            'Open
            Dim aPFW As IWorkspace
            Dim aPWF As IWorkspaceFactory
            Dim aPWN As IWorkspaceName
            Dim aName As IName
            aPWF = New AccessWorkspaceFactory
            ' Parent folder and bare name are split out here, though only the create branch uses
            ' them.
            Dim file_path As String = My.Computer.FileSystem.GetParentPath(strFilename)
            Dim file_name As String = IO.Path.GetFileNameWithoutExtension(strFilename)
            If System.IO.File.Exists(strFilename) Then
                aPFW = aPWF.OpenFromFile(strFilename, 0)
                OpenWorkspace = CType(aPFW, IFeatureWorkspace)
            Else
                ' Create hands back only a name object; opening it through IName yields the
                ' workspace itself, which is assigned to the IFeatureWorkspace result.
                aPWN = aPWF.Create(file_path, file_name, Nothing, 0)
                aName = CType(aPWN, IName)
                OpenWorkspace = aName.Open
                aPWN = Nothing
                aName = Nothing
            End If
            aPWF = Nothing
        Catch ex As Exception
            OpenWorkspace = Nothing
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Builds an empty simple feature class named strName in the geodatabase at strFileName and
    ''' returns it. Its schema mirrors the source's attribute fields, plus a new OID field and a
    ''' SHAPE field in pNewSpatialReference. It returns Nothing after logging to lstReport when the
    ''' workspace cannot be had, when an existing class of that name cannot be removed, or when
    ''' creation throws.
    ''' </summary>
    Private Function CreateFeatureClassFromFC(ByVal pInFeatureLayer As IFeatureLayer, ByVal strFileName As String, ByVal strName As String, ByVal pNewSpatialReference As ISpatialReference, ByVal Updated As Boolean, ByVal lstReport As System.Windows.Forms.ListBox) As IFeatureClass
        Try

            CreateFeatureClassFromFC = Nothing
            Dim i As Integer
            Dim lFieldIndex As Integer
            Dim strShapeFN As String
            Dim pAliasName As String = pInFeatureLayer.FeatureClass.AliasName
            Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset
            Dim pGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
            Dim pFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
            Dim pField As ESRI.ArcGIS.Geodatabase.IField
            Dim pFieldEdit As ESRI.ArcGIS.Geodatabase.IFieldEdit
            Dim pFields As ESRI.ArcGIS.Geodatabase.IFields
            Dim pFieldsEdit As ESRI.ArcGIS.Geodatabase.IFieldsEdit
            Dim pFeatureWS As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace
            Dim pCloneOrigF As ESRI.ArcGIS.esriSystem.IClone
            Dim pGeosourceDef As ESRI.ArcGIS.Geodatabase.IGeometryDef
            Dim pGeosourceDefEdit As ESRI.ArcGIS.Geodatabase.IGeometryDefEdit
            Dim pGeoDef As ESRI.ArcGIS.Geodatabase.IGeometryDef

            Dim pInFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
            ' The workspace is opened, or created, on every call, so each layer may go to a
            ' different file.
            pFeatureWS = OpenWorkspace(strFileName)
            If pFeatureWS Is Nothing Then
                lstReport.Items.Add("          得到WorkSpace时出现错误，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                CreateFeatureClassFromFC = Nothing
                Exit Function
            End If

            ' An existing class with the same name is removed first so that the copy starts empty;
            ' a False result aborts before the source is read.
            If Utilities.TableExistsAndDelete(strName, pFeatureWS) = False Then
                lstReport.Items.Add("          该WorkSpace中已经存在相同名称的图层，而且该图层不能被删除，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                CreateFeatureClassFromFC = Nothing
                Exit Function
            End If
            pDataset = pInFeatureLayer
            pGeoDataset = pInFeatureLayer.FeatureClass.FeatureDataset

            pInFeatureClass = pInFeatureLayer.FeatureClass
            ' The new OID field goes first, so the target hands out its own object IDs and source
            ' IDs never land in this field.
            pFields = New ESRI.ArcGIS.Geodatabase.Fields
            pFieldsEdit = pFields
            pField = New ESRI.ArcGIS.Geodatabase.Field
            pFieldEdit = pField
            With pFieldEdit
                .AliasName = "OID"
                .Name = "OID"
                .Type = esriFieldType.esriFieldTypeOID
            End With
            pFieldsEdit.AddField(pField)

            ' Field names that contain a dot, such as "A.B", are never copied, and neither are
            ' geometry and blob fields; the geometry is added back as SHAPE below.
            If Updated Then
                For i = 0 To pInFeatureClass.Fields.FieldCount - 1
                    pField = pInFeatureClass.Fields.Field(i)
                    'IN ORDER TO ADD MYOID WE NEED TO COMMENT THE SOURCE OID
                    If InStr(pField.Name, ".") < 1 And pField.Type <> esriFieldType.esriFieldTypeGeometry _
                        And pField.Type <> esriFieldType.esriFieldTypeBlob Then
                        ' In Updated mode the source OID field is replaced, at its own position,
                        ' by a new integer field named MyOID. This leaves the OID field added
                        ' above as the only OID-typed field in the set.
                        If pField.Type = esriFieldType.esriFieldTypeOID Then
                            pField = New ESRI.ArcGIS.Geodatabase.Field
                            pFieldEdit = pField
                            pFieldEdit.Name = "MyOID"
                            pFieldEdit.Type = esriFieldType.esriFieldTypeInteger
                        End If
                        pFieldsEdit.AddField(pField)
                    End If
                Next i
            Else
                ' Without Updated the source OID is dropped entirely, so target rows get fresh IDs
                ' from their own OID field.
                For i = 0 To pInFeatureClass.Fields.FieldCount - 1
                    pField = pInFeatureClass.Fields.Field(i)
                    If InStr(pField.Name, ".") < 1 And pField.Type <> esriFieldType.esriFieldTypeOID _
                        And pField.Type <> esriFieldType.esriFieldTypeGeometry _
                        And pField.Type <> esriFieldType.esriFieldTypeBlob Then
                        pFieldsEdit.AddField(pField)
                    End If
                Next i
            End If

            ' The source shape field's geometry definition supplies only HasM and HasZ; the
            ' geometry type comes from the class and the spatial reference is replaced. A polyline
            ' source with Z therefore yields a SHAPE field of polylines with Z in
            ' pNewSpatialReference.
            strShapeFN = pInFeatureClass.ShapeFieldName
            lFieldIndex = pInFeatureClass.Fields.FindField(strShapeFN)
            pField = pInFeatureClass.Fields.Field(lFieldIndex)
            pGeoDef = pField.GeometryDef
            pField = New ESRI.ArcGIS.Geodatabase.Field
            pFieldEdit = pField
            pFieldEdit.Name = "SHAPE"
            pFieldEdit.Type = esriFieldType.esriFieldTypeGeometry
            pGeosourceDef = New ESRI.ArcGIS.Geodatabase.GeometryDef
            pGeosourceDefEdit = pGeosourceDef
            With pGeosourceDefEdit
                .GeometryType = pInFeatureClass.ShapeType
                .SpatialReference = pNewSpatialReference
                .HasM = pGeoDef.HasM
                .HasZ = pGeoDef.HasZ
            End With
            pFieldEdit.GeometryDef = pGeosourceDef
            pFieldsEdit.AddField(pField)

            ' The field set is cloned before CreateFeatureClass, so the class receives a copy
            ' rather than the set the edit references above still point at.
            pCloneOrigF = pFields
            pFields = pCloneOrigF.Clone
            ' Created with no CLSID or extension and with the shape field named SHAPE, which
            ' matches the field built above; the last argument is an empty configuration keyword.
            pFeatureClass = pFeatureWS.CreateFeatureClass _
                                 (strName, _
                                  pFields, _
                                  Nothing, Nothing, esriFeatureType.esriFTSimple, _
                                  "SHAPE", "")
            lstReport.Items.Add("          成功创建目标图层。文件：" & strFileName & "  , 图层：" & strName)
            CreateFeatureClassFromFC = pFeatureClass

            pFeatureWS = Nothing
            pFields = Nothing
            pFieldEdit = Nothing
            pFieldsEdit = Nothing
            pField = Nothing
        Catch ex As Exception
            lstReport.Items.Add("          创建目标图层时出现错误，该图层数据没有被提取出来。文件：" & strFileName & "  , 图层：" & strName)
            lstReport.Items.Add(" ")
            lstReport.Items.Add(" ")
            CreateFeatureClassFromFC = Nothing
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Creates an empty annotation feature class named strName in the geodatabase at strFileName.
    ''' It starts from the standard annotation required fields and carries over the source's
    ''' editable fields, reference scale, units and symbol collection. It returns Nothing after
    ''' logging on any failure. Both copy routines call it only for sources whose feature type is
    ''' annotation.
    ''' </summary>
    Public Function CreateAnnoFeatureClassFromFDOAnnoFC(ByVal pInFeatureLayer As IFeatureLayer, ByVal strFileName As String, ByVal strName As String, ByVal pNewSpatialReference As ISpatialReference, ByVal pUpdated As Boolean, ByVal lstReport As System.Windows.Forms.ListBox) As IFeatureClass
        Try
            Dim pInFeatureClass As IFeatureClass = pInFeatureLayer.FeatureClass
            CreateAnnoFeatureClassFromFDOAnnoFC = Nothing
            Dim pAnnoCalss As IAnnoClass
            Dim i As Long

            Dim pFeatureWS As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace
            Dim pCloneOrigF As ESRI.ArcGIS.esriSystem.IClone

            pFeatureWS = OpenWorkspace(strFileName)
            If pFeatureWS Is Nothing Then
                lstReport.Items.Add("          得到WorkSpace时出现错误，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                CreateAnnoFeatureClassFromFDOAnnoFC = Nothing
                Exit Function
            End If

            If Utilities.TableExistsAndDelete(strName, pFeatureWS) = False Then
                lstReport.Items.Add("          该WorkSpace中已经存在相同名称的图层，而且该图层不能被删除，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                CreateAnnoFeatureClassFromFDOAnnoFC = Nothing
                Exit Function
            End If

            Dim pGeosourceDefEdit As ESRI.ArcGIS.Geodatabase.IGeometryDefEdit
            Dim pGeoDef As ESRI.ArcGIS.Geodatabase.IGeometryDef

            ' The source's class extension is read as IAnnoClass; a source without an annotation
            ' extension fails here or at the reference-scale read below, and the catch reports it.
            pAnnoCalss = pInFeatureClass.Extension
            Dim pAnnoFeaClassDesc As ESRI.ArcGIS.Geodatabase.IFeatureClassDescription
            Dim pAnnFeaClassDesc As IObjectClassDescription
            pAnnFeaClassDesc = New AnnotationFeatureClassDescription()
            pAnnoFeaClassDesc = pAnnFeaClassDesc
            Dim pFields As IFields, pFieldsEdit As IFieldsEdit
            ' The required annotation fields are cloned, so additions below change this copy and
            ' not the description's own set.
            pCloneOrigF = pAnnFeaClassDesc.RequiredFields
            pFields = pCloneOrigF.Clone
            pFieldsEdit = pFields
            Dim pNewFields As ESRI.ArcGIS.Geodatabase.IFields
            Dim pNewFieldsEdit As ESRI.ArcGIS.Geodatabase.IFieldsEdit
            Dim pNewField As ESRI.ArcGIS.Geodatabase.IField
            Dim pNewFieldEdit As ESRI.ArcGIS.Geodatabase.IFieldEdit
            Dim pAnnFeaClass As IFeatureClass
            pAnnFeaClass = pInFeatureClass
            ' Source fields are merged by name. A field whose name already exists in the required
            ' set is skipped, as is any non-editable field, so shared fields keep the standard
            ' annotation definitions.
            pNewFields = pAnnFeaClass.Fields
            If pUpdated = True Then
                For i = 0 To pNewFields.FieldCount - 1
                    pNewField = pNewFields.Field(i)
                    If pNewField.Editable = True And pFields.FindField(pNewField.Name) = -1 Then
                        pFieldsEdit.AddField(pNewField)
                    End If
                Next i
                'IN ORDER TO ADD MYOID WE NEED TO COMMENT THE SOURCE OID
                pNewField = New ESRI.ArcGIS.Geodatabase.Field
                ' Updated mode appends the integer MyOID field after the merged fields, unlike
                ' CreateFeatureClassFromFC, which puts it where the source OID was.
                pNewFieldEdit = pNewField
                pNewFieldEdit.Name = "MyOID"
                pNewFieldEdit.Type = esriFieldType.esriFieldTypeInteger
                pFieldsEdit.AddField(pNewField)
            Else
                For i = 0 To pNewFields.FieldCount - 1
                    pNewField = pNewFields.Field(i)
                    If pNewField.Editable = True And pFields.FindField(pNewField.Name) = -1 Then
                        pFieldsEdit.AddField(pNewField)
                    End If
                Next i
            End If

            Dim pAnnFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
            Dim pFeatureWSAnno As ESRI.ArcGIS.Geodatabase.IFeatureWorkspaceAnno


            pGeoDef = Nothing
            ' The first geometry field of the cloned set is found and its definition is edited in
            ' place, so the spatial reference set here is the one CreateAnnotationClass receives.
            ' If no such field exists, pGeoDef stays Nothing and the next line throws into the
            ' catch.
            For i = 0 To pFields.FieldCount - 1
                If pFields.Field(i).Type = esriFieldType.esriFieldTypeGeometry Then
                    pGeoDef = pFields.Field(i).GeometryDef
                    Exit For
                End If
            Next i
            pGeosourceDefEdit = pGeoDef
            pGeosourceDefEdit.SpatialReference = pNewSpatialReference
            Dim pFDOGraphicsLayer As FDOGraphicsLayer
            pFDOGraphicsLayer = New ESRI.ArcGIS.Carto.FDOGraphicsLayer
            pFeatureWSAnno = pFeatureWS
            Dim pClsID As UID, pExtClsID As UID
            pClsID = pAnnFeaClassDesc.InstanceCLSID
            pExtClsID = pAnnFeaClassDesc.ClassExtensionCLSID

            ' Reference scale and its units are taken straight from the source annotation class,
            ' so the target uses the same reference scale as the source.
            Dim pGlScale As IGraphicsLayerScale
            pGlScale = New GraphicsLayerScale
            pGlScale.ReferenceScale = pAnnoCalss.ReferenceScale
            pGlScale.Units = pAnnoCalss.ReferenceScaleUnits

            Dim pSymbolCollection As ESRI.ArcGIS.Display.ISymbolCollection2
            pSymbolCollection = pAnnoCalss.SymbolCollection
            Dim pTextSymbol As ESRI.ArcGIS.Display.ITextSymbol
            ' When the source has a symbol collection, its symbol with ID 0 becomes the label
            ' symbol; otherwise Utilities supplies a default text symbol. The collection passed to
            ' CreateAnnotationClass below is still the source's, which is Nothing in that case.
            If pSymbolCollection IsNot Nothing Then
                pTextSymbol = pSymbolCollection.Symbol(0)
            Else
                pTextSymbol = Utilities.CreateDefaultTextSymbol()
            End If

            Dim pAnnoLayerProps As IAnnotateLayerProperties
            ' The label properties make annotation feature-linked and label from the DESCRIPTION
            ' field with symbol ID 0 and no offset; unplaced labels are created as elements but
            ' not added to the graphics container.
            pAnnoLayerProps = New LabelEngineLayerPropertiesClass
            pAnnoLayerProps.FeatureLinked = True
            pAnnoLayerProps.AddUnplacedToGraphicsContainer = False
            pAnnoLayerProps.CreateUnplacedElements = True
            pAnnoLayerProps.DisplayAnnotation = True
            pAnnoLayerProps.UseOutput = True
            Dim pAnnoExpF As IAnnotationExpressionEngine
            pAnnoExpF = New ESRI.ArcGIS.Carto.AnnotationVBScriptEngine
            Dim pLEP As ILabelEngineLayerProperties
            pLEP = pAnnoLayerProps
            pLEP.ExpressionParser = pAnnoExpF
            pLEP.Expression = "[DESCRIPTION]"
            pLEP.IsExpressionSimple = True
            pLEP.Offset = 0
            pLEP.SymbolID = 0
            pLEP.Symbol = pTextSymbol
            Dim pAnnoTrans As IAnnotateLayerTransformationProperties
            pAnnoTrans = pAnnoLayerProps
            ' The transformation properties copy the reference scale and units set on pGlScale,
            ' with a scale ratio of 1.
            pAnnoTrans.ReferenceScale = pGlScale.ReferenceScale
            pAnnoTrans.Units = pGlScale.Units
            pAnnoTrans.ScaleRatio = 1

            Dim pAnnotateLyPropCol As ESRI.ArcGIS.Carto.IAnnotateLayerPropertiesCollection
            pAnnotateLyPropCol = New ESRI.ArcGIS.Carto.AnnotateLayerPropertiesCollection
            pAnnotateLyPropCol.Add(pAnnoLayerProps)

            ' The class is created with the description's instance and extension CLSIDs and with
            ' "Shape" as the shape field. The two Nothing arguments give it no feature dataset and
            ' no linked source feature class, and the trailing False is passed as the auto-create
            ' flag.
            pAnnFeatureClass = pFeatureWSAnno.CreateAnnotationClass(strName, pFields,
                            pClsID, pExtClsID, "Shape", "", Nothing, Nothing, pAnnotateLyPropCol, pGlScale,
                                pSymbolCollection, False)

            lstReport.Items.Add("          成功创建目标图层。文件：" & strFileName & "  , 图层：" & strName)
            CreateAnnoFeatureClassFromFDOAnnoFC = pAnnFeatureClass

            pFeatureWS = Nothing
            pFields = Nothing
            pFieldsEdit = Nothing
            pNewField = Nothing
            pNewFieldEdit = Nothing
            pAnnoTrans = Nothing
        Catch ex As Exception
            lstReport.Items.Add("          创建目标图层时出现错误，该图层数据没有被提取出来。文件：" & strFileName & "  , 图层：" & strName)
            lstReport.Items.Add(" ")
            lstReport.Items.Add(" ")
            CreateAnnoFeatureClassFromFDOAnnoFC = Nothing
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Copies the features of pInFeatureLayer that meet strWhereClause and fall on pPolygon into a
    ''' new class strName in the geodatabase at strPath, reprojected to pNewSpatialReference. It
    ''' returns True once the loop ends and passes out the number of features handled without error
    ''' through lReturnFeaCount. It returns False when the source class is missing, the target
    ''' cannot be created, nothing matches, or an error is thrown outside the per-feature loop.
    ''' </summary>
    Public Function ClipInFC2OutFC(ByVal pInFeatureLayer As IFeatureLayer, ByVal strPath As String, ByVal strName As String, ByVal pPolygon As ESRI.ArcGIS.Geometry.IPolygon, ByVal strWhereClause As String, ByVal pNewSpatialReference As ISpatialReference, ByVal Updated As Boolean, ByVal lstReport As System.Windows.Forms.ListBox, ByVal lbLayerMessage As System.Windows.Forms.Label, ByVal ProgressBar2 As System.Windows.Forms.ProgressBar, ByRef lReturnFeaCount As Long) As Boolean
        ' Declared outside the Try so that the count reached before an interruption is still
        ' returned through lReturnFeaCount.
        Dim fcount As Long
        ClipInFC2OutFC = False
        Try
            Dim pAnnotFeature As ESRI.ArcGIS.Carto.IAnnotationFeature
            Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature, pFeatureBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer
            Dim pFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
            Dim pInFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass, pF2FeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
            Dim pFeatureCursor1 As ESRI.ArcGIS.Geodatabase.IFeatureCursor
            Dim pCloneOrigF As ESRI.ArcGIS.esriSystem.IClone
            Dim pSpatialFilter As ESRI.ArcGIS.Geodatabase.ISpatialFilter
            Dim pInGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
            Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset
            Dim pPoint As ESRI.ArcGIS.Geometry.IPoint
            Dim pFeature1 As ESRI.ArcGIS.Geodatabase.IFeature
            Dim pGeom As ESRI.ArcGIS.Geometry.IGeometry
            Dim pCurpSpRef As ESRI.ArcGIS.Geometry.ISpatialReference
            Dim pTopOper As ESRI.ArcGIS.Geometry.ITopologicalOperator3
            lstReport.Items.Add("   ==========开始处理图层 " + pInFeatureLayer.Name + " 数据...")
            ' A layer without a feature class leaves with False. This exit, like the other early
            ' exits inside the Try, skips the closing lines, so lReturnFeaCount is not written.
            If pInFeatureLayer.FeatureClass Is Nothing Then
                ClipInFC2OutFC = False
                Exit Function
            End If
            ' The target schema is chosen by source feature type, and every later branch tests the
            ' same feature type, so the target kind and the copy method always match.
            If pInFeatureLayer.FeatureClass.FeatureType = ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTAnnotation Then
                pF2FeatureClass = CreateAnnoFeatureClassFromFDOAnnoFC(pInFeatureLayer, strPath, strName, pNewSpatialReference, Updated, lstReport)
            Else
                pF2FeatureClass = CreateFeatureClassFromFC(pInFeatureLayer, strPath, strName, pNewSpatialReference, Updated, lstReport)
            End If

            If pF2FeatureClass Is Nothing Then Exit Function
            pInFeatureClass = pInFeatureLayer.FeatureClass
            pInGeoDataset = pInFeatureLayer
            pCurpSpRef = pInGeoDataset.SpatialReference
            pInFeatureLayer.SpatialReference = pInGeoDataset.SpatialReference
            pDataset = pInFeatureClass
            ' The clip polygon is projected in place into the source's spatial reference so that
            ' the filter and the geometry tests below compare like with like. This call and the
            ' Simplify calls in the loop change the caller's polygon object.
            pPolygon.Project(pCurpSpRef)
            pSpatialFilter = New ESRI.ArcGIS.Geodatabase.SpatialFilter
            With pSpatialFilter
                .WhereClause = strWhereClause
                .Geometry = pPolygon
                .GeometryField = pInFeatureClass.ShapeFieldName
                ' Annotation is picked only when it lies wholly inside the polygon, while other
                ' features are picked as soon as they intersect it; the non-Updated loop then
                ' trims those by shape type.
                If pInFeatureClass.FeatureType = ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTAnnotation Then
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelContains
                Else
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                End If
            End With
            Dim lingshu As Long
            ' The filtered count sets the progress bar range and the total in the summary; a count
            ' of zero logs a message and leaves with False.
            lingshu = pInFeatureClass.FeatureCount(pSpatialFilter)
            If lingshu = 0 Then
                lstReport.Items.Add("          在裁切范围内没有数据，本图层没有数据提取。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                Exit Function
            End If
            lbLayerMessage.Text = "开始裁切图层 『" + pInFeatureLayer.Name + "』 的有关要素..."
            lbLayerMessage.Refresh()
            ProgressBar2.Step = 1
            ProgressBar2.Minimum = 0
            ProgressBar2.Maximum = lingshu
            ProgressBar2.Value = 0
            ProgressBar2.Refresh()
            pPoint = New ESRI.ArcGIS.Geometry.Point
            pPoint.SpatialReference = pNewSpatialReference
            fcount = 0
            ' The cursor does not recycle, so each fetched feature is its own object while it is
            ' being copied.
            pFeatureCursor = pInFeatureClass.Search(pSpatialFilter, False)
            pFeature = pFeatureCursor.NextFeature
            ' The insert cursor buffers its rows, so they reach the table when the buffer fills or
            ' at the Flush after the loop; the single feature buffer is reused for every row.
            pFeatureCursor1 = pF2FeatureClass.Insert(True)
            pFeatureBuffer = pF2FeatureClass.CreateFeatureBuffer
            ' In Updated mode features are copied whole, without clipping, after RecordToTable is
            ' called for each one, and attributes go through COPYATTRIBUTES1.
            If Updated Then
                While Not pFeature Is Nothing
                    Try
                        ProgressBar2.Value = ProgressBar2.Value + 1
                        Utilities.RecordToTable(pFeature, pInFeatureClass.FeatureClassID, Utilities.gUserID)
                        ' Annotation is written with CreateFeature and Store rather than through
                        ' the insert cursor, and a clone of the source element is placed on the
                        ' new feature.
                        If pInFeatureClass.FeatureType = ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTAnnotation Then
                            pAnnotFeature = pFeature
                            pCloneOrigF = pAnnotFeature.Annotation
                            Dim pElement As ESRI.ArcGIS.Carto.IElement
                            pElement = pCloneOrigF.Clone
                            ' A feature with no element is skipped without being counted. Continue
                            ' bypasses the fetch at the loop's end, so the next feature must be
                            ' fetched here.
                            If pElement Is Nothing Then
                                pFeature = pFeatureCursor.NextFeature
                                Continue While
                            End If
                            pFeature1 = pF2FeatureClass.CreateFeature
                            Dim pAnnotFeature2 As ESRI.ArcGIS.Carto.IAnnotationFeature
                            pAnnotFeature2 = pFeature1
                            pAnnotFeature2.Annotation = pElement
                            ' The element's geometry is tagged with the source spatial reference
                            ' before Project, so the projection has a known starting system.
                            pGeom = pAnnotFeature2.Annotation.Geometry
                            pGeom.SpatialReference = pCurpSpRef
                            pGeom.Project(pNewSpatialReference)
                            If Not Utilities.COPYATTRIBUTES1(pFeature, pFeature1) Then
                                lstReport.Items.Add("          源图层中对象ID为 " + CStr(pFeature.OID) + " 的要素属性复制时出现错误，其属性丢失。")
                            End If
                            pFeature1.Store()
                        Else
                            If Not Utilities.COPYATTRIBUTES1(pFeature, pFeatureBuffer) Then
                                lstReport.Items.Add("          源图层中对象ID为 " + CStr(pFeature.OID) + " 的要素属性复制时出现错误，其属性丢失。")
                            End If
                            ' The whole shape is assigned and then projected on the buffer before
                            ' the insert, so a line that crosses the polygon edge is copied in
                            ' full.
                            pFeatureBuffer.Shape = pFeature.Shape
                            pFeatureBuffer.Shape.Project(pNewSpatialReference)
                            pFeatureCursor1.InsertFeature(pFeatureBuffer)
                        End If
                        ' Reached only after the row was stored or inserted without an exception.
                        fcount = fcount + 1
                    Catch ex As Exception
                        ' A per-feature failure is logged with the source OID, and the loop moves
                        ' on to the next feature.
                        lstReport.Items.Add("          源图层中对象ID为 " + CStr(pFeature.OID) + " 的数据出现错误，该对象没有被提取出。错误原因：" + ex.Message)

                    End Try
                    pFeature = pFeatureCursor.NextFeature
                End While
            Else
                ' Without Updated, a second insert cursor and feature buffer replace the ones
                ' opened before the If, and the loop writes through these.
                pFeatureCursor1 = pF2FeatureClass.Insert(True)
                pFeatureBuffer = pF2FeatureClass.CreateFeatureBuffer
                While Not pFeature Is Nothing
                    Try
                        ProgressBar2.Value = ProgressBar2.Value + 1
                        ' Annotation is handled as in the Updated branch, except that attributes
                        ' go through CopyAttributes and RecordToTable is not called.
                        If pInFeatureClass.FeatureType = ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTAnnotation Then
                            Dim pAnnotFeature1 As ESRI.ArcGIS.Carto.IAnnotationFeature
                            pAnnotFeature = pFeature
                            Dim pElement1 As ESRI.ArcGIS.Carto.IElement
                            pCloneOrigF = pAnnotFeature.Annotation
                            pElement1 = pCloneOrigF.Clone
                            If pElement1 Is Nothing Then
                                pFeature = pFeatureCursor.NextFeature
                                Continue While
                            End If
                            pFeature1 = pF2FeatureClass.CreateFeature
                            pAnnotFeature1 = pFeature1
                            pAnnotFeature1.Annotation = pElement1
                            pGeom = pAnnotFeature1.Annotation.Geometry
                            pGeom.SpatialReference = pCurpSpRef
                            pGeom.Project(pNewSpatialReference)
                            If Not Utilities.CopyAttributes(pFeature, pFeature1) Then
                                lstReport.Items.Add("          源图层中对象ID为 " + CStr(pFeature.OID) + " 的要素属性复制时出现错误，其属性丢失。")
                            End If
                            pFeature1.Store()
                        Else
                            ' Other shapes are cut to the polygon by geometry type; a shape type
                            ' not listed here writes nothing but is still counted.
                            Select Case pInFeatureClass.ShapeType
                                Case esriGeometryType.esriGeometryPoint
                                    'Point
                                    Dim pRelOper As ESRI.ArcGIS.Geometry.IRelationalOperator
                                    ' The Intersects filter also admits points lying on the
                                    ' polygon boundary; Contains rejects them, so such points are
                                    ' counted but not written.
                                    pRelOper = pPolygon
                                    If pRelOper.Contains(pFeature.Shape) Then
                                        pFeatureBuffer.Shape = pFeature.ShapeCopy
                                        If Not Utilities.CopyAttributes(pFeature, pFeatureBuffer) Then
                                            lstReport.Items.Add("          源图层中对象ID为 " + CStr(pFeature.OID) + " 的要素属性复制时出现错误，其属性丢失。")
                                        End If

                                        pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                        pFeatureCursor1.InsertFeature(pFeatureBuffer)
                                    End If
                                Case esriGeometryType.esriGeometryMultipoint
                                    ' Only the points inside the polygon are written.
                                    pTopOper = pPolygon
                                    ' Simplify prepares the polygon for the topological Intersect;
                                    ' an empty result, meaning no points fall inside, writes
                                    ' nothing.
                                    pTopOper.Simplify()
                                    Dim pGeo As ESRI.ArcGIS.Geometry.IGeometry
                                    pGeo = pTopOper.Intersect(pFeature.Shape, esriGeometryDimension.esriGeometry0Dimension)
                                    If Not pGeo.IsEmpty Then
                                        pFeatureBuffer.Shape = pGeo
                                        If Not Utilities.CopyAttributes(pFeature, pFeatureBuffer) Then
                                            lstReport.Items.Add("          源图层中对象ID为 " + CStr(pFeature.OID) + " 的要素属性复制时出现错误，其属性丢失。")
                                        End If
                                        pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                        pFeatureCursor1.InsertFeature(pFeatureBuffer)
                                    End If
                                Case esriGeometryType.esriGeometryPolyline
                                    'Polyline
                                    Dim Strerror As String, LReturn As Integer
                                    Strerror = ""
                                    ' Utilities.SplitAndGetLineFeature splits the line at the
                                    ' polygon and inserts the pieces through the same buffer and
                                    ' insert cursor. A return of 10 is logged as an attribute copy
                                    ' error, -1 and 2 as a lost feature with the returned error
                                    ' text, and 3 or any other value is not logged.
                                    LReturn = Utilities.SplitAndGetLineFeature(pFeature, pPolygon, pFeatureBuffer, pFeatureCursor1, pNewSpatialReference, Strerror)
                                    If LReturn = 10 Then
                                        lstReport.Items.Add("          源图层中对象ID为 " + CStr(pFeature.OID) + " 的要素属性复制时出现错误，其属性丢失。")
                                    ElseIf LReturn = -1 Then
                                        lstReport.Items.Add("          源图层中对象ID为 " + CStr(pFeature.OID) + " 的要素出现错误，该对象没有被提取出。错误原因：" + Strerror)
                                    ElseIf LReturn = 2 Then
                                        lstReport.Items.Add("          源图层中对象ID为 " + CStr(pFeature.OID) + " 的要素出现错误，该对象没有被提取出。错误原因：" + Strerror)
                                    ElseIf LReturn = 3 Then

                                    End If
                                Case esriGeometryType.esriGeometryPolygon
                                    'Polygon
                                    Dim pGeom1 As ESRI.ArcGIS.Geometry.IGeometry
                                    Dim pGeomA As ESRI.ArcGIS.Geometry.IArea
                                    pGeom1 = pFeature.ShapeCopy
                                    pTopOper = pPolygon
                                    pTopOper.Simplify()
                                    Dim pGeo As ESRI.ArcGIS.Geometry.IGeometry
                                    ' The 2D intersection runs on a copy of the source shape, so
                                    ' the source feature's own geometry is left as it was.
                                    pGeo = pTopOper.Intersect(pGeom1, esriGeometryDimension.esriGeometry2Dimension)
                                    If Not (pGeo.IsEmpty) Then
                                        pGeomA = pGeo
                                        Dim validArea As Double
                                        ' Pieces whose area is at or below a minimum are dropped.
                                        ' The minimum is 0.000000002 when the clip polygon has a
                                        ' geographic coordinate system and 0.000001 otherwise, so
                                        ' a piece of area 0.0000005 in a projected system is
                                        ' skipped but still counted.
                                        If TypeOf pPolygon.SpatialReference Is ESRI.ArcGIS.Geometry.IGeographicCoordinateSystem Then
                                            validArea = 0.000000002
                                        Else
                                            validArea = 0.000001
                                        End If
                                        If pGeomA.Area > validArea Then
                                            ' The clipped area object is passed to CopyAttributes
                                            ' as a third argument before the clipped shape is set.
                                            If Not Utilities.CopyAttributes(pFeature, pFeatureBuffer, pGeomA) Then
                                                lstReport.Items.Add("          源图层中对象ID为 " + CStr(pFeature.OID) + " 的要素属性复制时出现错误，其属性丢失。")
                                            End If
                                            pFeatureBuffer.Shape = pGeo
                                            pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                            pFeatureCursor1.InsertFeature(pFeatureBuffer)
                                        End If

                                    Else
                                        ' When the 2D intersection is empty, the clip polygon is
                                        ' shrunk inward by a hundredth of its envelope width, for
                                        ' example 20 units for a width of 2000. A feature that
                                        ' touches the shrunk polygon is then written unclipped,
                                        ' using the copy of its original shape.
                                        pTopOper = pPolygon
                                        Dim pGeo2 As ESRI.ArcGIS.Geometry.IPolygon
                                        pGeo2 = pTopOper.Buffer(-(pPolygon.Envelope.Width) / 100)
                                        pTopOper = pGeo2
                                        pTopOper.Simplify()
                                        Dim pRelOper As ESRI.ArcGIS.Geometry.IRelationalOperator
                                        pRelOper = pTopOper
                                        If pRelOper.Touches(pFeature.Shape) Then
                                            ' The Boolean from CopyAttributes is not checked here,
                                            ' so an attribute copy failure on this path is not
                                            ' logged.
                                            Utilities.CopyAttributes(pFeature, pFeatureBuffer, pGeom1)
                                            pFeatureBuffer.Shape = pGeom1
                                            pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                            pFeatureCursor1.InsertFeature(pFeatureBuffer)
                                        End If
                                    End If
                            End Select
                        End If
                        ' fcount counts every feature that raised no exception, including points,
                        ' multipoints and polygons that were filtered out above without writing a
                        ' row, so the summary's success count can exceed the number of rows in the
                        ' target.
                        fcount = fcount + 1
                    Catch ex As Exception
                        lstReport.Items.Add("          源图层中对象ID为 " + CStr(pFeature.OID) + " 的要素出现错误，该对象没有被提取出。错误原因：" + ex.Message)
                    End Try
                    pFeature = pFeatureCursor.NextFeature
                End While
            End If
            ' Flush pushes the rows still held by the buffered insert cursor into the table before
            ' the cursor is released.
            pFeatureCursor1.Flush()
            pFeatureBuffer = Nothing
            pFeatureCursor1 = Nothing
            pSpatialFilter = Nothing
            pTopOper = Nothing
            pF2FeatureClass = Nothing
            pFeatureCursor = Nothing
            pPoint = Nothing
            ' After the references are dropped, a garbage collection is forced so that the runtime
            ' can collect the wrappers for the cursors and classes before the next layer.
            System.GC.Collect()
            ClipInFC2OutFC = True
            lstReport.Items.Add("          数据提取完成。数据总数：" + CStr(CLng(lingshu)) + " 。其中成功处理的有： " & CStr(fcount))
            lstReport.Items.Add(" ")
        Catch ex As Exception
            ' An error outside the per-feature Try stops the layer and returns False, but the
            ' partial count is still returned through lReturnFeaCount.
            lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " + ex.Message)
            lstReport.Items.Add(" ")
        End Try

        lstReport.Items.Add("")
        lReturnFeaCount = fcount
    End Function

    ''' <summary>
    ''' Copies the features currently selected in pInFeatureLayer, whole and unclipped, into a new
    ''' class strName in the geodatabase at strPath, and reprojects each to pNewSpatialReference. It
    ''' returns True once the loop ends and passes out the number of features handled without error
    ''' through lReturnFeaCount. An empty selection returns False without any report entry.
    ''' </summary>
    Public Function ClipSelectInFC2OutFC(ByVal pInFeatureLayer As IFeatureLayer, ByVal strPath As String, ByVal strName As String, ByVal pNewSpatialReference As ISpatialReference, ByVal lstReport As System.Windows.Forms.ListBox, ByVal lbLayerMessage As System.Windows.Forms.Label, ByVal ProgressBar2 As System.Windows.Forms.ProgressBar, ByVal Updated As Boolean, ByRef lReturnFeaCount As Long) As Boolean
        Dim fcount As Long
        ClipSelectInFC2OutFC = False
        Dim m As Long
        ' Filled as an output argument by ISelectionSet.Search, once for the counting pass and
        ' again for the copy pass.
        Dim pInFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = Nothing
        Try
            Dim pAnnotFeature As ESRI.ArcGIS.Carto.IAnnotationFeature
            Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature, pFeatureBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer
            Dim pInFeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass, pF2FeatureClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
            Dim pFeatureCursor1 As ESRI.ArcGIS.Geodatabase.IFeatureCursor
            Dim pCloneOrigF As ESRI.ArcGIS.esriSystem.IClone
            Dim pInGeoDataset As ESRI.ArcGIS.Geodatabase.IGeoDataset
            Dim pPoint As ESRI.ArcGIS.Geometry.IPoint
            Dim pFeature1 As ESRI.ArcGIS.Geodatabase.IFeature
            Dim pGeom As ESRI.ArcGIS.Geometry.IGeometry
            Dim pCurpSpRef As ESRI.ArcGIS.Geometry.ISpatialReference

            Dim pusefset As ESRI.ArcGIS.Geodatabase.ISelectionSet
            Dim pFeatureSelection As ESRI.ArcGIS.Carto.IFeatureSelection

            pFeatureSelection = pInFeatureLayer
            pusefset = pFeatureSelection.SelectionSet
            ' The selection is walked once just to count it into m, because the cursor moves only
            ' forward and offers no count; the copy pass opens a new cursor with a second Search.
            ' For example, 25 selected features give m = 25 and a progress range of 0 to 25.
            pusefset.Search(Nothing, False, pInFeatureCursor)
            pFeature = pInFeatureCursor.NextFeature
            m = 0
            While Not pFeature Is Nothing
                pFeature = pInFeatureCursor.NextFeature
                m = m + 1
            End While


            ' Leaving here happens before the report header and before the target is created, so
            ' an empty selection creates no class and leaves lReturnFeaCount unwritten.
            If m = 0 Then
                Exit Function
            End If
            lstReport.Items.Add("   ==========开始处理图层 " + pInFeatureLayer.Name + " 数据...")
            ' The target schema follows the source feature type, as in ClipInFC2OutFC, so the
            ' annotation test in the loop always matches the target created here.
            If pInFeatureLayer.FeatureClass.FeatureType = ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTAnnotation Then
                pF2FeatureClass = CreateAnnoFeatureClassFromFDOAnnoFC(pInFeatureLayer, strPath, strName, pNewSpatialReference, Updated, lstReport)
            Else

                pF2FeatureClass = CreateFeatureClassFromFC(pInFeatureLayer, strPath, strName, pNewSpatialReference, Updated, lstReport)

            End If
            If pF2FeatureClass Is Nothing Then Exit Function
            pInFeatureClass = pInFeatureLayer.FeatureClass
            pInGeoDataset = pInFeatureLayer
            pCurpSpRef = pInGeoDataset.SpatialReference
            pInFeatureLayer.SpatialReference = pInGeoDataset.SpatialReference
            lbLayerMessage.Text = "开始提取图层 『" + pInFeatureLayer.Name + "』 的有关要素..."
            lbLayerMessage.Refresh()
            ProgressBar2.Step = 1
            ProgressBar2.Minimum = 0
            ProgressBar2.Maximum = m
            ProgressBar2.Value = 0
            ProgressBar2.Refresh()
            pPoint = New ESRI.ArcGIS.Geometry.Point
            pPoint.SpatialReference = pNewSpatialReference
            fcount = 0
            pusefset.Search(Nothing, False, pInFeatureCursor)
            pFeature = pInFeatureCursor.NextFeature
            pFeatureCursor1 = pF2FeatureClass.Insert(True)
            pFeatureBuffer = pF2FeatureClass.CreateFeatureBuffer
            While Not pFeature Is Nothing
                Try
                    ProgressBar2.Value = ProgressBar2.Value + 1
                    ' Unlike ClipInFC2OutFC, one loop serves both modes here; Updated only adds
                    ' the RecordToTable call and selects COPYATTRIBUTES1 for non-annotation
                    ' features.
                    If Updated Then
                        Utilities.RecordToTable(pFeature, pInFeatureClass.FeatureClassID, Utilities.gUserID)
                    End If
                    If pInFeatureClass.FeatureType = ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTAnnotation Then
                        pAnnotFeature = pFeature
                        pCloneOrigF = pAnnotFeature.Annotation
                        Dim pElement As ESRI.ArcGIS.Carto.IElement
                        pElement = pCloneOrigF.Clone
                        ' Annotation without an element is neither written nor counted; the next
                        ' feature is fetched here because Continue bypasses the fetch at the
                        ' loop's end.
                        If pElement Is Nothing Then
                            pFeature = pInFeatureCursor.NextFeature
                            Continue While
                        End If
                        pFeature1 = pF2FeatureClass.CreateFeature
                        Dim pAnnotFeature2 As ESRI.ArcGIS.Carto.IAnnotationFeature
                        pAnnotFeature2 = pFeature1
                        pAnnotFeature2.Annotation = pElement
                        pGeom = pAnnotFeature2.Annotation.Geometry
                        pGeom.SpatialReference = pCurpSpRef
                        pGeom.Project(pNewSpatialReference)
                        ' Annotation attributes go through CopyAttributes in both modes.
                        If Not Utilities.CopyAttributes(pFeature, pFeature1) Then
                            lstReport.Items.Add("          源图层中对象ID为 " + CStr(pFeature.OID) + " 的要素属性复制时出现错误，其属性丢失。")
                        End If
                        pFeature1.Store()
                    Else
                        If Updated Then
                            If Not Utilities.COPYATTRIBUTES1(pFeature, pFeatureBuffer) Then
                                lstReport.Items.Add("          源图层中对象ID为 " + CStr(pFeature.OID) + " 的要素属性复制时出现错误，其属性丢失。")
                            End If
                        Else
                            If Not Utilities.CopyAttributes(pFeature, pFeatureBuffer) Then
                                lstReport.Items.Add("          源图层中对象ID为 " + CStr(pFeature.OID) + " 的要素属性复制时出现错误，其属性丢失。")
                            End If
                        End If
                        ' A copy of the whole source shape is used, so projecting the buffer's
                        ' shape leaves the source feature's geometry unchanged.
                        pFeatureBuffer.Shape = pFeature.ShapeCopy
                        pFeatureBuffer.Shape.Project(pNewSpatialReference)
                        pFeatureCursor1.InsertFeature(pFeatureBuffer)
                    End If
                    ' Counted only after the row was inserted or stored without an exception; a
                    ' failure is logged with its OID and the loop moves on.
                    fcount = fcount + 1
                Catch ex As Exception
                    lstReport.Items.Add("          源图层中对象ID为 " + CStr(pFeature.OID) + " 的要素出现错误，该对象没有被提取出。错误原因：" + ex.Message)
                End Try
                pFeature = pInFeatureCursor.NextFeature
            End While
            ' Flushes the buffered insert cursor so that the last rows reach the table before the
            ' references are released and a garbage collection is forced.
            pFeatureCursor1.Flush()
            pFeatureBuffer = Nothing
            pFeatureCursor1 = Nothing
            pF2FeatureClass = Nothing
            pInFeatureCursor = Nothing
            pPoint = Nothing
            System.GC.Collect()
            ClipSelectInFC2OutFC = True
            ' The summary sets the selection size m against fcount; they differ by the features
            ' that threw or had no annotation element.
            lstReport.Items.Add("          数据提取完成。数据总数：" + CStr(CLng(m)) + " 。其中成功处理的有： " + CStr(CLng(fcount)))
            lstReport.Items.Add(" ")
        Catch ex As Exception
            ' Any error outside the per-feature Try ends the layer with False, but the partial
            ' count is still returned through lReturnFeaCount.
            lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " + ex.Message)
            lstReport.Items.Add(" ")
        End Try
        lstReport.Items.Add("")
        lReturnFeaCount = fcount
    End Function
End Class
