' Copies features from map layers into a file geodatabase and projects them to a given spatial
' reference, either clipped to a polygon or taken from the layer's current selection. Both public
' copy routines first build an empty destination class: CreateFeatureClassFromFC for ordinary
' layers, CreateAnnoFeatureClassFromFDOAnnoFC for annotation layers. Each of those gets the
' geodatabase through OpenWorkspace and must clear a same-named class through TableExistsAndDelete
' before creating a new one. Features are then read with a search cursor and written either
' through a buffered insert cursor (ordinary features) or CreateFeature/Store (annotation). The
' Updated flag adds a MyOID integer field to the schema, calls RecordToTable for each feature, and
' routes attribute copying for ordinary features through COPYATTRIBUTES1 instead of
' CopyAttributes. Progress and failures are written to a caller-supplied ListBox, label and
' progress bar rather than thrown.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ADF.CATIDs
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geodatabase
Imports esriSystem = ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Display
''' <summary>
''' Keeps no state between calls: the workspace, destination class and cursors are all local to each
''' method, so each public call opens or creates its geodatabase again.
''' </summary>
Public Class clsPickupFGDB

    ''' <summary>
    ''' Returns the file geodatabase at strFileGDB as a feature workspace. It opens the geodatabase
    ''' when the folder already exists and creates it otherwise; any exception yields Nothing, which
    ''' both class-creation routines treat as a reason to stop.
    ''' </summary>
    Public Function OpenWorkspace(ByVal strFileGDB As String) As IFeatureWorkspace
        Dim pWorkspacef As IWorkspace
        Dim pWorkspaceFactory As IWorkspaceFactory
        Dim pWorkspaceName As IWorkspaceName
        Dim strFilefolder As String
        Dim strName As String

        Try
            ' Set first so that every failure path, including an exception before any assignment,
            ' returns Nothing.
            OpenWorkspace = Nothing
            pWorkspaceFactory = New FileGDBWorkspaceFactory
            ' For C:\data\clip.gdb the parent folder is C:\data and the name is clip, which are
            ' the two pieces Create needs to build the geodatabase beside the given path.
            strFilefolder = My.Computer.FileSystem.GetParentPath(strFileGDB)
            strName = System.IO.Path.GetFileNameWithoutExtension(strFileGDB)

            ' A file geodatabase is a folder on disk, so an existing directory at the path is
            ' taken as an existing geodatabase to open.
            If My.Computer.FileSystem.DirectoryExists(strFileGDB) = True Then
                pWorkspacef = pWorkspaceFactory.OpenFromFile(strFileGDB, 0)
                OpenWorkspace = CType(pWorkspacef, IFeatureWorkspace)
            Else
                pWorkspaceName = pWorkspaceFactory.Create(strFilefolder, strName, Nothing, Nothing)
                ' Create returns only a workspace name; opening it through IName gives the live
                ' workspace.
                OpenWorkspace = CType(CType(pWorkspaceName, esriSystem.IName).Open, IFeatureWorkspace)
            End If
        Catch ex As Exception
            ' The caller gets no exception detail, only Nothing.
            OpenWorkspace = Nothing
            Exit Function
        End Try
    End Function

    ''' <summary>
    ''' Builds an empty simple feature class named strName in the geodatabase at strFileName. Its
    ''' schema mirrors the layer's attribute fields, and its shape field uses pNewSpatialReference
    ''' with the source's M and Z settings. Returns Nothing, after writing a report line, when the
    ''' workspace can't be opened, a same-named class can't be removed, or creation fails.
    ''' </summary>
    Private Function CreateFeatureClassFromFC(ByVal pInFeatureLayer As IFeatureLayer, ByVal strFileName As String, ByVal strName As String, ByVal pNewSpatialReference As ISpatialReference, ByVal Updated As Boolean, ByVal lstReport As ListBox) As IFeatureClass
        Dim Index As Integer
        Dim pFeatureClass As IFeatureClass

        Dim strFeatureclassName As String
        Dim intSrcFieldShape As Integer
        Dim pDataset As IDataset
        Dim pFeatureDataset As IFeatureDataset
        Dim pDestinationFeatureClass As IFeatureClass
        Dim pField As IField
        Dim pFieldEdit As IFieldEdit
        Dim pFields As IFields
        Dim pFieldsEdit As IFieldsEdit
        Dim pWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace
        Dim pGeometryDef As IGeometryDef
        Dim pGeometryDefEdit As IGeometryDefEdit
        Dim pSourceGeometryDef As IGeometryDef

        Try
            CreateFeatureClassFromFC = Nothing
            strFeatureclassName = pInFeatureLayer.Name

            ' The geodatabase is opened or created again on every call; nothing is cached between
            ' layers.
            pWorkspace = OpenWorkspace(strFileName)
            If pWorkspace Is Nothing Then
                lstReport.Items.Add("          得到WorkSpace时出现错误，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                CreateFeatureClassFromFC = Nothing
                Exit Function
            End If
            ' TableExistsAndDelete must return True for creation to go on; a False result ends the
            ' method and nothing is created.
            If Not TableExistsAndDelete(strName, pWorkspace) Then
                lstReport.Items.Add("          该WorkSpace中已经存在相同名称的图层，而且该图层不能被删除，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                CreateFeatureClassFromFC = Nothing
                Exit Function
            End If


            'SourceFeatureClass --> DestinationFeatureClass

            pDataset = CType(pInFeatureLayer, IDataset)
            pFeatureDataset = CType(pInFeatureLayer.FeatureClass.FeatureDataset, IFeatureDataset)
            pFeatureClass = pInFeatureLayer.FeatureClass

            ' A fresh field set is built rather than reusing the source set, so the destination
            ' gets its own OID and shape definitions.
            pFields = New Fields
            pFieldsEdit = CType(pFields, IFieldsEdit)
            pField = New Field
            pFieldEdit = CType(pField, IFieldEdit)

            ' The new class always gets its own OID field first; source OIDs are never carried
            ' over as OIDs.
            With pFieldEdit
                .AliasName = "OID"
                .Name = "OID"
                .Type = esriFieldType.esriFieldTypeOID
            End With
            pFieldsEdit.AddField(pField)

            If Updated Then     'creating fields by ignoring the same field name
                ' Names containing a dot, blob fields and the source geometry are skipped. The
                ' source OID field becomes an ordinary integer field named MyOID rather than a
                ' second OID field.
                For Index = 0 To pFeatureClass.Fields.FieldCount - 1
                    pField = pFeatureClass.Fields.Field(Index)
                    If InStr(pField.Name, ".") < 1 And pField.Type <> esriFieldType.esriFieldTypeBlob And pField.Type <> esriFieldType.esriFieldTypeGeometry Then
                        If pField.Type = esriFieldType.esriFieldTypeOID Then
                            pField = New Field
                            pFieldEdit = CType(pField, IFieldEdit)
                            pFieldEdit.Name = "MyOID"
                            pFieldEdit.Type = esriFieldType.esriFieldTypeInteger
                        End If

                        pFieldsEdit.AddField(pField)
                    End If
                Next Index
            Else
                ' Without Updated the source OID field is dropped as well, so the destination has
                ' only the new OID plus the copied attribute fields.
                For Index = 0 To pFeatureClass.Fields.FieldCount - 1
                    pField = pFeatureClass.Fields.Field(Index)
                    If InStr(pField.Name, ".") < 1 And pField.Type <> esriFieldType.esriFieldTypeOID And pField.Type <> esriFieldType.esriFieldTypeBlob And pField.Type <> esriFieldType.esriFieldTypeGeometry Then
                        pFieldsEdit.AddField(pField)
                    End If
                Next Index
            End If

            ' Only the source shape field's geometry definition is read, to take its M and Z
            ' flags; its spatial reference is replaced below.
            intSrcFieldShape = pFeatureClass.Fields.FindField(pFeatureClass.ShapeFieldName)
            pField = pFeatureClass.Fields.Field(intSrcFieldShape)
            pSourceGeometryDef = pField.GeometryDef

            pField = New Field
            pFieldEdit = CType(pField, IFieldEdit)
            ' The shape field is always named SHAPE, which matches the shape field name passed to
            ' CreateFeatureClass.
            pFieldEdit.Name = "SHAPE"
            pFieldEdit.Type = esriFieldType.esriFieldTypeGeometry

            pGeometryDef = New GeometryDef
            pGeometryDefEdit = CType(pGeometryDef, IGeometryDefEdit)
            With pGeometryDefEdit
                .GeometryType = pFeatureClass.ShapeType   'Geometry type to store on the table.
                ' Features are projected into this reference as they are copied, so the field is
                ' declared in it and not in the source reference.
                .SpatialReference = pNewSpatialReference
                .HasM = pSourceGeometryDef.HasM
                .HasZ = pSourceGeometryDef.HasZ
            End With
            pFieldEdit.GeometryDef = pGeometryDef
            pFieldsEdit.AddField(pField)


            ' Created as a simple feature type with no instance or extension class IDs and an
            ' empty configuration keyword.
            pDestinationFeatureClass = pWorkspace.CreateFeatureClass(strName, pFields, Nothing, Nothing, esriFeatureType.esriFTSimple, "SHAPE", "")

            lstReport.Items.Add("          成功创建目标图层。文件：" & strFileName & "  , 图层：" & strName)

            CreateFeatureClassFromFC = pDestinationFeatureClass

            pWorkspace = Nothing
            pFields = Nothing
            pFieldEdit = Nothing
            pFieldsEdit = Nothing
            pField = Nothing
        Catch ex As Exception
            ' Any failure while building fields or creating the class lands here and is reported
            ' with the file and class name.
            lstReport.Items.Add("          创建目标图层时出现错误，该图层数据没有被提取出来。文件：" & strFileName & "  , 图层：" & strName)
            lstReport.Items.Add(" ")
            lstReport.Items.Add(" ")
            CreateFeatureClassFromFC = Nothing
            Exit Function
        End Try
    End Function


    ''' <summary>
    ''' Creates an empty annotation class in the destination geodatabase that takes its reference
    ''' scale, units and symbols from the source layer's annotation class extension. Fields start
    ''' from the required annotation fields and receive each editable source field whose name isn't
    ''' already among them; with pUpdated set, an integer MyOID field is added as well. Returns
    ''' Nothing after reporting when opening the workspace, clearing the name or creating the class
    ''' fails.
    ''' </summary>
    Public Function CreateAnnoFeatureClassFromFDOAnnoFC(ByVal pInFeatureLayer As IFeatureLayer, _
                                                        ByVal strFileName As String, _
                                                        ByVal strName As String, _
                                                        ByVal pNewSpatialReference As ISpatialReference, _
                                                        ByVal pUpdated As Boolean, _
                                                        ByVal lstReport As ListBox) As IFeatureClass
        Dim pDestinationFeatureClass As IFeatureClass
        Dim lngFieldIndex As Long
        Dim pFDOAnnoClass As IAnnoClass
        Dim pAnnoLayerProps As IAnnotateLayerProperties
        Dim pAnnoLayerPropsColl As IAnnotateLayerPropertiesCollection
        Dim pAnnoTransProps As IAnnotateLayerTransformationProperties
        Dim pAnnoUID As esriSystem.IUID
        Dim pAnnoCLSID As esriSystem.IUID
        Dim pAEFCDesc As IFeatureClassDescription
        Dim pAnnoWorkspace As IFeatureWorkspaceAnno
        Dim pField As IField
        Dim pFieldEdit As IFieldEdit
        Dim pFields As IFields
        Dim pFieldsEdit As IFieldsEdit
        Dim pWorkspace As IFeatureWorkspace
        Dim pGeometeryField As IField
        Dim pGraphicsLayerScale As IGraphicsLayerScale
        Dim pFeatureClass As IFeatureClass
        Dim pLabelEngineLayerProps As ILabelEngineLayerProperties
        Dim pFeatClassDesc As IObjectClassDescription
        Dim pGeoDef As IGeometryDef
        Dim pGeoDefEdit As IGeometryDefEdit
        Dim pLayer As IFeatureLayer
        Dim pClone As esriSystem.IClone
        Dim pNewField As IField
        Dim pNewFields As IFields
        Dim pSymbolCollection As ISymbolCollection2
        Dim pTextSymbol As ITextSymbol
        Dim pAnnoExpressionEngine As IAnnotationExpressionEngine

        Try

            pFeatureClass = pInFeatureLayer.FeatureClass
            CreateAnnoFeatureClassFromFDOAnnoFC = Nothing

            pWorkspace = OpenWorkspace(strFileName)
            If pWorkspace Is Nothing Then
                lstReport.Items.Add("          得到WorkSpace时出现错误，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                CreateAnnoFeatureClassFromFDOAnnoFC = Nothing
                Exit Function
            End If
            If Not TableExistsAndDelete(strName, pWorkspace) Then
                lstReport.Items.Add("          该WorkSpace中已经存在相同名称的图层，而且该图层不能被删除，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                CreateAnnoFeatureClassFromFDOAnnoFC = Nothing
                Exit Function
            End If

            ' If the source class extension isn't an annotation class, this step or a later one
            ' fails and the catch reports it.
            pFDOAnnoClass = CType(pFeatureClass.Extension, IAnnoClass)
            pFeatClassDesc = New AnnotationFeatureClassDescription
            pAEFCDesc = CType(pFeatClassDesc, IFeatureClassDescription)

            ' The required fields are cloned so the additions and the spatial reference change
            ' below don't alter the description's own collection. The new class still begins with
            ' annotation's required fields.
            pClone = CType(pFeatClassDesc.RequiredFields, esriSystem.IClone)
            pFields = CType(pClone.Clone, IFields)
            pFieldsEdit = CType(pFields, IFieldsEdit)

            pNewFields = pFeatureClass.Fields

            If pUpdated Then        'creating fields by ignoring the same field name
                ' Only editable fields are taken, which leaves out non-editable ones such as the
                ' OID; a name already in the set, such as a required annotation field, keeps the
                ' required definition.
                For lngFieldIndex = 0 To pNewFields.FieldCount - 1
                    pField = pNewFields.Field(lngFieldIndex)
                    If (pField.Editable) And (pFields.FindField(pField.Name) < 0) Then      'if( the same field name exists, then ignore it
                        pFieldsEdit.AddField(pField)
                    End If
                Next lngFieldIndex
                'There is a field exists with the same name as the one we want to add.
                pField = New Field
                pFieldEdit = CType(pField, IFieldEdit)
                pFieldEdit.Name = "MyOID"
                pFieldEdit.Type = esriFieldType.esriFieldTypeInteger
                ' MyOID is appended after the merge, so it is the last field in Updated mode.
                pFieldsEdit.AddField(pField)
            Else
                For lngFieldIndex = 0 To pNewFields.FieldCount - 1
                    pField = pNewFields.Field(lngFieldIndex)
                    If (pField.Editable) And (pFields.FindField(pField.Name) < 0) Then      'if( the same field name exists, then ignore it
                        pFieldsEdit.AddField(pField)
                    End If
                Next lngFieldIndex
            End If

            pGeometeryField = Nothing

            ' The first geometry field found is the required annotation shape field, because
            ' required fields come first; its spatial reference is replaced in place on the cloned
            ' set.
            For lngFieldIndex = 0 To pFields.FieldCount - 1
                If pFields.Field(lngFieldIndex).Type = esriFieldType.esriFieldTypeGeometry Then
                    pGeometeryField = pFields.Field(lngFieldIndex)
                    Exit For
                End If
            Next lngFieldIndex

            ' If no geometry field was found, this dereference throws and the catch reports
            ' failure.
            pGeoDef = pGeometeryField.GeometryDef
            pGeoDefEdit = CType(pGeoDef, ESRI.ArcGIS.Geodatabase.IGeometryDefEdit)
            pGeoDefEdit.SpatialReference = pNewSpatialReference

            pLayer = New FDOGraphicsLayer
            pAnnoWorkspace = CType(pWorkspace, IFeatureWorkspaceAnno)

            ' The description supplies the instance and extension class IDs that
            ' CreateAnnotationClass needs for an annotation feature class.
            pAnnoUID = pFeatClassDesc.InstanceCLSID
            pAnnoCLSID = pFeatClassDesc.ClassExtensionCLSID

            ' The reference scale and its units come from the source annotation class, and the
            ' same values are given to the label transformation properties below.
            pGraphicsLayerScale = New ESRI.ArcGIS.Carto.GraphicsLayerScale
            pGraphicsLayerScale.ReferenceScale = pFDOAnnoClass.ReferenceScale
            pGraphicsLayerScale.Units = pFDOAnnoClass.ReferenceScaleUnits

            pSymbolCollection = CType(pFDOAnnoClass.SymbolCollection, ISymbolCollection2)

            ' The first symbol of the source collection (index 0) becomes the label symbol,
            ' matching SymbolID 0 below. Without a source collection a default text symbol is
            ' built, and Nothing is then passed as the symbol collection.
            If Not pSymbolCollection Is Nothing Then
                pTextSymbol = CType(pSymbolCollection.Symbol(0), ITextSymbol)
            Else
                pTextSymbol = CreateDefaultTextSymbol()
            End If

            ' One label class describes how feature-linked annotation is generated: unplaced
            ' labels become elements but aren't added to a graphics container.
            pAnnoLayerProps = New LabelEngineLayerProperties
            pAnnoLayerProps.FeatureLinked = True
            pAnnoLayerProps.AddUnplacedToGraphicsContainer = False
            pAnnoLayerProps.CreateUnplacedElements = True

            pAnnoLayerProps.DisplayAnnotation = True
            pAnnoLayerProps.UseOutput = True
            pAnnoExpressionEngine = New AnnotationVBScriptEngine

            pLabelEngineLayerProps = CType(pAnnoLayerProps, ILabelEngineLayerProperties)

            pLabelEngineLayerProps.ExpressionParser = pAnnoExpressionEngine

            ' The label expression reads a field named DESCRIPTION and is parsed as a simple
            ' VBScript expression.
            pLabelEngineLayerProps.Expression = "[DESCRIPTION]"
            pLabelEngineLayerProps.IsExpressionSimple = True
            pLabelEngineLayerProps.Offset = 0.0#
            pLabelEngineLayerProps.SymbolID = 0
            pLabelEngineLayerProps.Symbol = pTextSymbol

            pAnnoTransProps = CType(pAnnoLayerProps, IAnnotateLayerTransformationProperties)
            ' The transformation properties repeat the graphics layer scale with a 1:1 ratio,
            ' keeping label sizing tied to the source reference scale.
            pAnnoTransProps.ReferenceScale = pGraphicsLayerScale.ReferenceScale
            pAnnoTransProps.Units = pGraphicsLayerScale.Units
            pAnnoTransProps.ScaleRatio = 1.0

            pAnnoLayerPropsColl = New AnnotateLayerPropertiesCollection
            pAnnoLayerPropsColl.Add(pAnnoLayerProps)

            ' No feature dataset and no source feature class are passed, so the class is created
            ' at the workspace root without a linked feature class; the final False turns off
            ' automatic annotation creation.
            pDestinationFeatureClass = pAnnoWorkspace.CreateAnnotationClass( _
                                strName, _
                                pFields, _
                                pAnnoUID, _
                                pAnnoCLSID, _
                                "Shape", _
                                "", _
                                Nothing, _
                                Nothing, _
                                pAnnoLayerPropsColl, _
                                pGraphicsLayerScale, _
                                pSymbolCollection, _
                                False)

            lstReport.Items.Add("          成功创建目标图层。文件：" & strFileName & "  , 图层：" & strName)
            CreateAnnoFeatureClassFromFDOAnnoFC = pDestinationFeatureClass

            pWorkspace = Nothing
            pFields = Nothing
            pFieldEdit = Nothing
            pFieldsEdit = Nothing
            pField = Nothing
            pAnnoTransProps = Nothing
        Catch ex As Exception
            lstReport.Items.Add("          创建目标图层时出现错误，该图层数据没有被提取出来。文件：" & strFileName & "  , 图层：" & strName)
            lstReport.Items.Add(" ")
            lstReport.Items.Add(" ")
            CreateAnnoFeatureClassFromFDOAnnoFC = Nothing
            Exit Function
        End Try
    End Function


    ''' <summary>
    ''' Copies into a new class strName at strPath the features of pInFeatureLayer that satisfy
    ''' strWhereClause and fall within pPolygon, projecting their geometry to pNewSpatialReference.
    ''' Returns True only after a completed run; any early exit returns the default False.
    ''' lReturnFeaCount receives the count of successfully processed features after a completed run
    ''' or the outer catch, but an Exit Function inside the Try leaves the caller's variable
    ''' unchanged.
    ''' </summary>
    Public Function ClipInFC2OutFC(ByVal pInFeatureLayer As IFeatureLayer, _
                        ByVal strPath As String, _
                        ByVal strName As String, _
                        ByVal pPolygon As IPolygon, _
                        ByVal strWhereClause As String, _
                        ByVal pNewSpatialReference As ISpatialReference, _
                        ByVal Updated As Boolean, _
                        ByVal lstReport As ListBox, _
                        ByVal lbLayerMessage As Label, _
                        ByVal ProgressBar2 As ProgressBar, _
                        ByRef lReturnFeaCount As Long) As Boolean

        Dim lngFeaTotalCount As Long
        Dim lngFeaProcessCount As Long
        Dim pFeature As IFeature
        Dim pFeatureCursor As IFeatureCursor
        Dim pFeatureClass As IFeatureClass
        Dim pFeatureBuffer As IFeatureBuffer
        Dim pInsertCursor As IFeatureCursor
        Dim pDestinationFeatureClass As IFeatureClass
        Dim intCount As Integer
        Dim pClone As esriSystem.IClone
        Dim pAnnoFeat As IAnnotationFeature
        Dim pSpatialFilter As ISpatialFilter
        Dim pGeoDataset As IGeoDataset
        Dim pGeom As IGeometry
        Dim pDataset As IDataset
        Dim pPoint As IPoint
        Dim pAnnoFeature As IAnnotationFeature
        Dim pNewFeature As IFeature
        Dim pInf_SpatialReference As ISpatialReference
        Dim pTopoOperator As ITopologicalOperator3
        Dim pNewAnnoFeature As IAnnotationFeature
        Dim pElement As IElement
        Dim pArea As IArea
        Dim dblMax As Double
        Dim lngDestFeaCount As Long
        Dim pProduceGeom As IGeometry
        Dim varGeom As Integer

        Try
            lstReport.Items.Add("   ==========开始处理图层 " & pInFeatureLayer.Name & " 数据...")

            ' The destination class type follows the source, so annotation sources get an
            ' annotation class that can hold their elements.
            If pInFeatureLayer.FeatureClass.FeatureType = 11 Then        'esriFTAnnotation = 11
                pDestinationFeatureClass = CreateAnnoFeatureClassFromFDOAnnoFC( _
                                            pInFeatureLayer, _
                                            strPath, _
                                            strName, _
                                            pNewSpatialReference, _
                                            Updated, _
                                            lstReport)
            Else
                pDestinationFeatureClass = CreateFeatureClassFromFC( _
                                            pInFeatureLayer, _
                                            strPath, _
                                            strName, _
                                            pNewSpatialReference, _
                                            Updated, _
                                            lstReport)
            End If

            ' Creation already wrote the reason to the report, so the method just returns False.
            If pDestinationFeatureClass Is Nothing Then
                Exit Function
            End If

            'Copy the source data to the destination dataset.
            pFeatureClass = pInFeatureLayer.FeatureClass

            pGeoDataset = CType(pInFeatureLayer, IGeoDataset)
            pInf_SpatialReference = pGeoDataset.SpatialReference
            pInFeatureLayer.SpatialReference = pGeoDataset.SpatialReference

            pDataset = CType(pFeatureClass, IDataset)

            ' The polygon is projected in place into the source layer's coordinate system, so the
            ' spatial filter and the later Contains and Intersect tests compare like with like;
            ' the caller's polygon object is changed by this.
            pPolygon.Project(pInf_SpatialReference)



            pSpatialFilter = New SpatialFilter

            With pSpatialFilter
                .WhereClause = strWhereClause
                .Geometry = pPolygon
                .GeometryField = pFeatureClass.ShapeFieldName
                ' Annotation is copied whole, so only annotation the polygon fully contains is
                ' selected; other features only need to touch the polygon.
                If pFeatureClass.FeatureType = 11 Then        'esriFTAnnotation = 11
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelContains
                Else
                    .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                End If
            End With

            ' Counting first sets the progress bar range and lets an empty result exit before any
            ' cursor is opened; the destination class already exists at that point and stays
            ' empty.
            lngFeaTotalCount = pFeatureClass.FeatureCount(pSpatialFilter)

            If lngFeaTotalCount = 0 Then
                lstReport.Items.Add("          在裁切范围内没有数据，本图层没有数据提取。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                Exit Function
            End If

            lbLayerMessage.Text = "开始裁切图层 『" & pInFeatureLayer.Name & "』 的有关要素..."
            lbLayerMessage.Refresh()
            With ProgressBar2
                .Step = 1
                .Minimum = 0
                ' CInt throws for counts above Integer.MaxValue, and the outer catch reports that.
                .Maximum = CInt(lngFeaTotalCount)
                .Value = 0
                .Refresh()
            End With

            pPoint = New Point
            pPoint.SpatialReference = pNewSpatialReference

            intCount = 0
            lngFeaProcessCount = 0

            ' A non-recycling cursor returns a separate object for each feature, so a feature can
            ' be held while its attributes and shape are copied.
            pFeatureCursor = pFeatureClass.Search(pSpatialFilter, False)
            pFeature = pFeatureCursor.NextFeature
            ' The insert cursor buffers writes, so rows are only certain to reach the class after
            ' the Flush at the end; annotation features bypass it and are written with Store.
            pInsertCursor = pDestinationFeatureClass.Insert(True)
            ' One buffer is reused for every ordinary feature, and each iteration sets its
            ' attributes and shape again before inserting.
            pFeatureBuffer = pDestinationFeatureClass.CreateFeatureBuffer


            ' In Updated mode features are copied whole, without clipping to the polygon. Each is
            ' first passed to RecordToTable with the source class ID and gUserID, and attributes
            ' go through COPYATTRIBUTES1.
            If Updated Then
                Do Until pFeature Is Nothing
                    ' Each feature has its own Try, so one bad feature is reported and skipped
                    ' without ending the layer.
                    Try
                        ProgressBar2.Value += 1
                        RecordToTable(pFeature, pFeatureClass.FeatureClassID, gUserID)

                        If pFeatureClass.FeatureType = 11 Then        'esriFTAnnotation = 11
                            pAnnoFeat = pFeature
                            ' The annotation element is cloned so the new feature gets its own
                            ' element instead of the source's; a Nothing clone skips the feature
                            ' without counting it.
                            pClone = CType(pAnnoFeat.Annotation, esriSystem.IClone)
                            pElement = pClone.Clone
                            If pElement Is Nothing Then
                                pFeature = pFeatureCursor.NextFeature
                                Continue Do
                            End If

                            pNewFeature = pDestinationFeatureClass.CreateFeature
                            pNewAnnoFeature = CType(pNewFeature, IAnnotationFeature)
                            pNewAnnoFeature.Annotation = pElement

                            ' The element geometry is first tagged with the source reference so
                            ' that Project can convert it to the destination reference.
                            pGeom = pNewAnnoFeature.Annotation.Geometry
                            pGeom.SpatialReference = pInf_SpatialReference
                            pGeom.Project(pNewSpatialReference)

                            If Not COPYATTRIBUTES1(pFeature, pNewFeature) Then
                                lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                            End If

                            ' Store writes the annotation feature directly, outside the buffered
                            ' insert cursor.
                            pNewFeature.Store()
                        Else
                            If Not COPYATTRIBUTES1(pFeature, pFeatureBuffer) Then
                                lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                            End If
                            ' In Updated mode the whole source shape goes into the buffer and is
                            ' projected to the destination reference.
                            pFeatureBuffer.Shape = pFeature.Shape
                            pFeatureBuffer.Shape.Project(pNewSpatialReference)
                            pInsertCursor.InsertFeature(pFeatureBuffer)
                        End If
                        ' intCount counts every feature reached, including those that hit the
                        ' catch, while lngFeaProcessCount counts only features that finished
                        ' without an exception; both appear in the final report.
                        lngFeaProcessCount += 1
                        intCount += 1
                    Catch ex As Exception
                        lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的数据出现错误，该对象没有被提取出。错误原因：" & ex.Message)
                        intCount += 1
                    End Try
                    pFeature = pFeatureCursor.NextFeature
                Loop
            Else
                ' A fresh insert cursor and buffer replace those opened above, and the counters
                ' are reset before the loop.
                pInsertCursor = pDestinationFeatureClass.Insert(True)
                pFeatureBuffer = pDestinationFeatureClass.CreateFeatureBuffer
                lngDestFeaCount = pDestinationFeatureClass.FeatureCount(pSpatialFilter)
                intCount = 0
                lngFeaProcessCount = 0

                ' Without Updated, ordinary features are clipped to the polygon according to their
                ' geometry type, and attributes go through CopyAttributes.
                Do Until pFeature Is Nothing
                    Try
                        ProgressBar2.Value += 1

                        If pFeatureClass.FeatureType = 11 Then        'esriFTAnnotation = 11
                            pAnnoFeat = pFeature
                            pClone = CType(pAnnoFeat.Annotation, esriSystem.IClone)
                            pElement = pClone.Clone
                            If pElement Is Nothing Then
                                pFeature = pFeatureCursor.NextFeature
                                Continue Do
                            End If

                            pNewFeature = pDestinationFeatureClass.CreateFeature
                            pNewAnnoFeature = CType(pNewFeature, IAnnotationFeature)
                            pNewAnnoFeature.Annotation = pElement

                            pGeom = pNewAnnoFeature.Annotation.Geometry
                            pGeom.SpatialReference = pInf_SpatialReference
                            pGeom.Project(pNewSpatialReference)

                            If Not CopyAttributes(pFeature, pNewFeature) Then
                                lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                            End If

                            pNewFeature.Store()
                        Else
                            With pFeatureClass
                                Select Case .ShapeType
                                    Case esriGeometryType.esriGeometryPoint
                                        ' A point is written only if the polygon contains it, so a
                                        ' point lying exactly on the boundary passes the
                                        ' Intersects filter but is dropped here.
                                        If CType(pPolygon, IRelationalOperator).Contains(pFeature.Shape) Then

                                            If Not CopyAttributes(pFeature, pFeatureBuffer) Then
                                                lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                                            End If
                                            pFeatureBuffer.Shape = pFeature.Shape
                                            pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                            pInsertCursor.InsertFeature(pFeatureBuffer)
                                        End If
                                    Case esriGeometryType.esriGeometryMultipoint
                                        ' Only the points inside the polygon are written.
                                        pTopoOperator = CType(pPolygon, ITopologicalOperator3)
                                        ' Intersect works on simple geometries, so the clip
                                        ' polygon is simplified before use.
                                        pTopoOperator.Simplify()
                                        ' Dimension 0 makes the result a multipoint of only the
                                        ' source points inside the polygon; an empty result means
                                        ' none were, and nothing is written.
                                        pGeom = pTopoOperator.Intersect(pFeature.Shape, esriGeometryDimension.esriGeometry0Dimension)
                                        If Not (pGeom.IsEmpty) Then
                                            If Not CopyAttributes(pFeature, pFeatureBuffer) Then
                                                lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                                            End If
                                            pFeatureBuffer.Shape = pGeom
                                            pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                            pInsertCursor.InsertFeature(pFeatureBuffer)
                                        End If
                                    Case esriGeometryType.esriGeometryPolyline
                                        Dim strErrMsg As String = ""
                                        ' SplitAndGetLineFeature writes through the same buffer
                                        ' and cursor and returns a code. A code of 10 is reported
                                        ' as an attribute copy problem, -1 and 2 as a failed
                                        ' feature with strErrMsg, and 3 or any other value adds no
                                        ' report line.
                                        varGeom = SplitAndGetLineFeature(pFeature, pPolygon, pFeatureBuffer, pInsertCursor, pNewSpatialReference, strErrMsg)
                                        If varGeom = 10 Then
                                            lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                                        ElseIf varGeom = -1 Then
                                            lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素出现错误，该对象没有被提取出。错误原因：" & strErrMsg)
                                        ElseIf varGeom = 2 Then
                                            lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素出现错误，该对象没有被提取出。错误原因：" & strErrMsg)
                                        ElseIf varGeom = 3 Then
                                        End If

                                    Case esriGeometryType.esriGeometryPolygon
                                        ' ShapeCopy gives a separate geometry, so intersecting and
                                        ' projecting don't alter the source feature's shape.
                                        pProduceGeom = pFeature.ShapeCopy
                                        pTopoOperator = CType(pPolygon, ITopologicalOperator3)
                                        pTopoOperator.Simplify()
                                        ' Dimension 2 keeps only the overlapping area, so a
                                        ' polygon that only shares an edge with the clip polygon
                                        ' comes back empty.
                                        pGeom = pTopoOperator.Intersect(pProduceGeom, esriGeometryDimension.esriGeometry2Dimension)
                                        If Not (pGeom.IsEmpty) Then
                                            pArea = CType(pGeom, IArea)
                                            ' Slivers at or below a threshold are dropped:
                                            ' 0.000000002 square units when the clip polygon is in
                                            ' a geographic system, 0.000001 otherwise. For
                                            ' example, in a projected system a piece of 0.0000005
                                            ' is skipped and one of 0.00002 is written.
                                            If TypeOf pPolygon.SpatialReference Is IGeographicCoordinateSystem Then
                                                dblMax = 0.000000002
                                            Else
                                                dblMax = 0.000001
                                            End If
                                            If pArea.Area > dblMax Then
                                                ' This call also passes the clipped area, unlike the
                                                ' other CopyAttributes calls.
                                                If Not CopyAttributes(pFeature, pFeatureBuffer, pArea) Then
                                                    lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                                                End If

                                                pFeatureBuffer.Shape = pGeom
                                                pFeatureBuffer.Shape.Project(pNewSpatialReference)
                                                pInsertCursor.InsertFeature(pFeatureBuffer)
                                            End If
                                        End If
                                End Select
                            End With
                        End If
                        ' A feature that yields no output because it is outside, empty or too
                        ' small still counts as processed here.
                        lngFeaProcessCount += 1
                        intCount += 1
                    Catch ex As Exception
                        lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素出现错误，该对象没有被提取出。错误原因：" & ex.Message)
                        intCount += 1
                    End Try
                    pFeature = pFeatureCursor.NextFeature
                Loop
            End If

            ' Flush pushes any rows still held by the buffered insert cursor; without it the last
            ' features may not be written.
            pInsertCursor.Flush()
            pFeatureBuffer = Nothing
            pInsertCursor = Nothing
            pSpatialFilter = Nothing
            pTopoOperator = Nothing
            pDestinationFeatureClass = Nothing
            pFeatureCursor = Nothing
            pPoint = Nothing
            ' Dropping the references and forcing a collection lets the COM objects behind the
            ' cursors and buffer be released sooner.
            GC.Collect()

            ClipInFC2OutFC = True
            ' The total shown is intCount, the features the loop reached, not lngFeaTotalCount
            ' from the filter count.
            lstReport.Items.Add("          数据提取完成。数据总数：" & CStr(intCount) & " 。其中成功处理的有： " & CStr(lngFeaProcessCount))
            lstReport.Items.Add(" ")

        Catch ex As Exception
            lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " & ex.Message)
            lstReport.Items.Add(" ")
        End Try
        lstReport.Items.Add("")
        ' Reached after a completed run or after the outer catch, but not after an early Exit
        ' Function inside the Try.
        lReturnFeaCount = lngFeaProcessCount
    End Function

    ''' <summary>
    ''' Copies every selected feature of pInFeatureLayer into a new class strName at strPath without
    ''' spatial clipping, projected to pNewSpatialReference. The selection is read twice: once to
    ''' count it and once to copy it. Returns False with no report when nothing is selected, and
    ''' True after a completed run.
    ''' </summary>
    Public Function ClipSelectInFC2OutFC(ByVal pInFeatureLayer As IFeatureLayer, _
                            ByVal strPath As String, _
                            ByVal strName As String, _
                            ByVal pNewSpatialReference As ISpatialReference, _
                            ByVal lstReport As ListBox, _
                            ByVal lbLayerMessage As Label, _
                            ByVal ProgressBar2 As ProgressBar, _
                            ByVal Updated As Boolean, _
                            ByRef lFeaCount As Long) As Boolean

        Dim lngFeaProcessCount As Long
        Dim lngFeaTotalCount As Long
        Dim pFeature As IFeature
        Dim pFeatureCursor As IFeatureCursor = Nothing
        Dim pFeatureSelection As IFeatureSelection
        Dim pFeatureClass As IFeatureClass
        Dim pFeatureBuffer As IFeatureBuffer
        Dim pInsertCursor As IFeatureCursor
        Dim pDestinationFeatureClass As IFeatureClass
        Dim pSelectionSet As ISelectionSet
        Dim pClone As esriSystem.IClone
        Dim pAnnoFeat As IAnnotationFeature
        Dim pGeoDataset As IGeoDataset
        Dim pGeom As IGeometry
        Dim pPoint As IPoint
        Dim pNewFeature As IFeature
        Dim pInf_SpatialReference As ISpatialReference
        Dim pNewAnnoFeature As IAnnotationFeature
        Dim pElement As IElement

        Try
            pFeatureSelection = CType(pInFeatureLayer, IFeatureSelection)
            pSelectionSet = pFeatureSelection.SelectionSet
            ' Search fills pFeatureCursor through its ByRef argument; Nothing as the filter
            ' returns every selected feature.
            pSelectionSet.Search(Nothing, False, pFeatureCursor)
            pFeature = pFeatureCursor.NextFeature

            lngFeaTotalCount = 0
            ' Each non-Nothing feature leads to one increment. For example, three selected
            ' features give a count of 3 when the fourth NextFeature returns Nothing.
            Do Until pFeature Is Nothing
                pFeature = pFeatureCursor.NextFeature
                lngFeaTotalCount += 1
            Loop

            ' An empty selection leaves before the destination class is created and before any
            ' report line is written.
            If lngFeaTotalCount = 0 Then
                Exit Function
            End If

            lstReport.Items.Add("   ==========开始处理图层 " & pInFeatureLayer.Name & " 数据...")

            If pInFeatureLayer.FeatureClass.FeatureType = 11 Then        'esriFTAnnotation = 11
                pDestinationFeatureClass = CreateAnnoFeatureClassFromFDOAnnoFC( _
                                            pInFeatureLayer, _
                                            strPath, _
                                            strName, _
                                            pNewSpatialReference, _
                                            Updated, _
                                            lstReport)
            Else
                pDestinationFeatureClass = CreateFeatureClassFromFC( _
                                            pInFeatureLayer, _
                                            strPath, _
                                            strName, _
                                            pNewSpatialReference, _
                                            Updated, _
                                            lstReport)
            End If

            If pDestinationFeatureClass Is Nothing Then
                Exit Function
            End If

            'Copy the source data to the destination dataset.

            pFeatureClass = pInFeatureLayer.FeatureClass

            pGeoDataset = CType(pInFeatureLayer, IGeoDataset)
            pInf_SpatialReference = pGeoDataset.SpatialReference
            pInFeatureLayer.SpatialReference = pGeoDataset.SpatialReference

            lbLayerMessage.Text = "开始提取图层 『" & pInFeatureLayer.Name & "』 的有关要素..."
            lbLayerMessage.Refresh()
            With ProgressBar2
                .Step = 1
                .Minimum = 0
                .Maximum = CInt(lngFeaTotalCount)
                .Value = 0
                .Refresh()
            End With

            pPoint = New Point
            pPoint.SpatialReference = pNewSpatialReference

            lngFeaProcessCount = 0
            ' The counting pass used up the first cursor, so a new search restarts the selection
            ' from the beginning.
            pSelectionSet.Search(Nothing, False, pFeatureCursor)
            pFeature = pFeatureCursor.NextFeature()
            pInsertCursor = pDestinationFeatureClass.Insert(True)
            pFeatureBuffer = pDestinationFeatureClass.CreateFeatureBuffer
            Do Until pFeature Is Nothing
                Try
                    ProgressBar2.Value += 1

                    If Updated Then
                        ' RecordToTable runs only in Updated mode, once for each feature before it
                        ' is copied.
                        RecordToTable(pFeature, pFeatureClass.FeatureClassID, gUserID)
                    End If

                    ' Annotation is handled as in ClipInFC2OutFC but always through
                    ' CopyAttributes, whether or not Updated is set.
                    If pFeatureClass.FeatureType = 11 Then        'esriFTAnnotation = 11
                        pAnnoFeat = pFeature
                        pClone = CType(pAnnoFeat.Annotation, esriSystem.IClone)
                        pElement = pClone.Clone
                        If pElement Is Nothing Then
                            pFeature = pFeatureCursor.NextFeature
                            Continue Do
                        End If

                        pNewFeature = pDestinationFeatureClass.CreateFeature
                        pNewAnnoFeature = CType(pNewFeature, IAnnotationFeature)
                        pNewAnnoFeature.Annotation = pElement

                        pGeom = pNewAnnoFeature.Annotation.Geometry
                        pGeom.SpatialReference = pInf_SpatialReference
                        pGeom.Project(pNewSpatialReference)

                        If Not CopyAttributes(pFeature, pNewFeature) Then
                            lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                        End If

                        pNewFeature.Store()
                    Else
                        ' Ordinary features are copied whole; Updated selects COPYATTRIBUTES1 and
                        ' otherwise CopyAttributes is used.
                        If Updated Then
                            If Not COPYATTRIBUTES1(pFeature, pFeatureBuffer) Then
                                lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                            End If
                        Else
                            If Not CopyAttributes(pFeature, pFeatureBuffer) Then
                                lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素属性复制时出现错误，其属性丢失。")
                            End If
                        End If
                        pFeatureBuffer.Shape = pFeature.Shape
                        pFeatureBuffer.Shape.Project(pNewSpatialReference)
                        pInsertCursor.InsertFeature(pFeatureBuffer)

                    End If
                    ' Only features that finish without an exception are counted, and annotation
                    ' skipped for a missing element isn't counted either.
                    lngFeaProcessCount += 1
                Catch ex As Exception
                    lstReport.Items.Add("          源图层中对象ID为 " & CStr(pFeature.OID) & " 的要素出现错误，该对象没有被提取出。错误原因：" & ex.Message)
                End Try
                pFeature = pFeatureCursor.NextFeature
            Loop

            ' Flushes the buffered inserts before the cursor reference is dropped.
            pInsertCursor.Flush()
            pFeatureBuffer = Nothing
            pInsertCursor = Nothing
            pDestinationFeatureClass = Nothing
            pFeatureCursor = Nothing
            pPoint = Nothing
            GC.Collect()

            ClipSelectInFC2OutFC = True
            ' The total here is the selection count from the first pass, so failed and skipped
            ' features show up as the gap to the processed count.
            lstReport.Items.Add("          数据提取完成。数据总数：" & CStr(lngFeaTotalCount) & " 。其中成功处理的有： " & CStr(lngFeaProcessCount))
            lstReport.Items.Add(" ")

        Catch ex As Exception
            lstReport.Items.Add("          出现错误，本图层提取时被中断。错误原因： " & ex.Message)
            lstReport.Items.Add(" ")
        End Try
        lstReport.Items.Add("")
        ' Set after a completed run or the outer catch, but not after the early exits for an empty
        ' selection or a failed class creation.
        lFeaCount = lngFeaProcessCount
    End Function
End Class
