' Copies vector and annotation layers into a target workspace or into a DXF text stream. The two
' creator functions each build an empty output class whose fields follow the input layer's, with a
' given spatial reference, after clearing any table of the same name. Both log progress and
' failure as lines in a ListBox and return Nothing rather than throwing. Write_Entities and
' Write_SelectEntities write a DXF ENTITIES section to file number 1 around per-layer clip calls,
' while Write2DXF passes the same kind of layer collection to DoStrike2DXF and writes no DXF
' framing. Write_Feature maps one feature to a DXF layer through the template's clsFC2DXF entries
' and sends it to a writer chosen by its geometry kind.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ADF
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Output
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.DataSourcesGDB
Imports DevExpress.XtraEditors
Imports ESRI.ArcGIS.GeoDatabaseUI

Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.DataSourcesRaster

Imports Microsoft.VisualBasic


Imports DIST.DDP.DataLoader.BaseTool
Imports System.Windows.Forms
Imports System.Data
Imports ADODB

Partial Public Class clsPickupDXF
    ''' <summary>
    ''' Builds an empty annotation feature class named strName in the workspace opened from
    ''' strFileName. Its fields are the annotation required fields plus the input's editable fields,
    ''' its shape uses pNewSpatialReference, and its label settings copy the input's reference scale
    ''' and first text symbol. Returns the new class, or Nothing after logging a reason.
    ''' </summary>
    Public Function CreateAnnoFeatureClassFromFDOAnnoFC(ByVal pInFeatureLayer As IFeatureLayer, ByVal strFileName As String, ByVal strName As String, ByVal pNewSpatialReference As ISpatialReference, ByVal pUpdated As Boolean, ByVal lstReport As ListBox) As IFeatureClass
        Dim i As Long
        Dim pAnnoClass As IAnnoClass
        Dim pAnnotateLayerProperties As IAnnotateLayerProperties
        Dim pAnnotateLayerTransformationProperties As IAnnotateLayerTransformationProperties
        Dim clsid As IUID
        Dim oid As IUID
        Dim pClone As IClone
        Dim pFieldsEdit As IFieldsEdit
        Dim pField As IField
        Dim pFieldEdit As IFieldEdit
        Dim pFields As IFields
        Dim pFeatureClassDescription As IFeatureClassDescription
        Dim pAnnofc As IFeatureClass
        Dim pFeatureWorkspaceAnno As IFeatureWorkspaceAnno
        Dim shapeField As IField
        Dim pGraphicsLayerScale As IGraphicsLayerScale
        Dim pInAnnoFeatureClass As IFeatureClass
        Dim pAnnoExprngineProps As IAnnotateLayerPropertiesCollection
        Dim pAnnoDecProps As ILabelEngineLayerProperties
        Dim pObjectClassDescription As IObjectClassDescription
        Dim pGeometryDef As IGeometryDef
        Dim pGeometryDefEdit As IGeometryDefEdit
        Dim pFeatureLayer As IFeatureLayer
        Dim pExpressionFld As IField
        Dim pExpressionFlds As IFields
        Dim pStSyms As ISymbolCollection2
        Dim pTextSymbol As ITextSymbol
        Dim pAnnoExprEng As IAnnotationExpressionEngine


        Try

            ' The input layer must hold annotation: its class extension is cast to IAnnoClass
            ' further down, and a failing cast ends in the Catch, which returns Nothing.
            pInAnnoFeatureClass = pInFeatureLayer.FeatureClass
            CreateAnnoFeatureClassFromFDOAnnoFC = Nothing
            Dim pWorkSpace As IFeatureWorkspace
            pWorkSpace = OpenWorkspace(strFileName)

            If pWorkSpace Is Nothing Then
                lstReport.Items.Add("          得到WorkSpace时出现错误，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                CreateAnnoFeatureClassFromFDOAnnoFC = Nothing
                Exit Function
            End If

            ' A False result means a table of the same name exists and could not be deleted, so
            ' the copy stops before anything is created.
            If Not TableExistsAndDelete(strName, pWorkSpace) Then
                lstReport.Items.Add("          该WorkSpace中已经存在相同名称的图层，而且该图层不能被删除，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                CreateAnnoFeatureClassFromFDOAnnoFC = Nothing
                Exit Function
            End If

            pAnnoClass = CType(pInAnnoFeatureClass.Extension, IAnnoClass)
            pObjectClassDescription = New AnnotationFeatureClassDescriptionClass
            pFeatureClassDescription = pObjectClassDescription
            ' Fields are added to a clone of the required fields, so the description object's own
            ' collection stays unchanged.
            pClone = CType(pObjectClassDescription.RequiredFields, IClone)
            pFields = CType(pClone.Clone, IFields)
            pFieldsEdit = CType(pFields, IFieldsEdit)
            pExpressionFlds = pInAnnoFeatureClass.Fields
            ' Both branches copy each editable input field whose name is not already present, so
            ' required fields of the same name keep their annotation definitions. Only the updated
            ' branch also appends an integer MyOID field to hold the source object ID.
            If pUpdated Then
                For i = 0 To pExpressionFlds.FieldCount - 1
                    pExpressionFld = pExpressionFlds.Field(i)
                    If pExpressionFld.Editable And pFields.FindField(pExpressionFld.Name) = -1 Then
                        pFieldsEdit.AddField(pExpressionFld)
                    End If
                Next
                '增加一个保存原始OID的Field
                pField = New Field
                pFieldEdit = CType(pField, IFieldEdit)
                pFieldEdit.Name = "MyOID"
                pFieldEdit.Type = esriFieldType.esriFieldTypeInteger
                pFieldsEdit.AddField(pField)
            Else
                For i = 0 To pExpressionFlds.FieldCount - 1
                    pExpressionFld = pExpressionFlds.Field(i)
                    If pExpressionFld.Editable And pFields.FindField(pExpressionFld.Name) = -1 Then
                        pFieldsEdit.AddField(pExpressionFld)
                    End If
                Next
            End If


            ' Find the shape field in the Required Feature Class Fields
            shapeField = Nothing
            ' Takes the first geometry field among the collected fields. If none is found,
            ' shapeField stays Nothing, the GeometryDef access below throws, and the Catch reports
            ' failure.
            For i = 0 To pFields.FieldCount - 1
                If pFields.Field(i).Type = esriFieldType.esriFieldTypeGeometry Then
                    shapeField = pFields.Field(i)
                    Exit For
                End If
            Next i


            pGeometryDef = shapeField.GeometryDef
            pGeometryDefEdit = pGeometryDef
            ' Editing the cloned shape field's GeometryDef is what gives the new class
            ' pNewSpatialReference; the input class's spatial reference is not carried over.
            pGeometryDefEdit.SpatialReference = pNewSpatialReference
            pFeatureLayer = New FDOGraphicsLayer

            pFeatureWorkspaceAnno = CType(pWorkSpace, IFeatureWorkspaceAnno) ' Explicit Cast
            clsid = pObjectClassDescription.InstanceCLSID
            oid = pObjectClassDescription.ClassExtensionCLSID

            pGraphicsLayerScale = New GraphicsLayerScale
            ' Reference scale and units come from the source annotation class, so stored text
            ' sizes are read at the same scale as in the source.
            pGraphicsLayerScale.ReferenceScale = pAnnoClass.ReferenceScale
            pGraphicsLayerScale.Units = pAnnoClass.ReferenceScaleUnits
            pStSyms = pAnnoClass.SymbolCollection
            ' The first symbol of the source collection becomes the label symbol, with a default
            ' text symbol when there is no collection. pStSyms itself, even when it is Nothing, is
            ' still handed to CreateAnnotationClass.
            If Not pStSyms Is Nothing Then
                pTextSymbol = pStSyms.Symbol(0) '在DDP中未使用多个Style？
            Else
                pTextSymbol = Utilities.CreateDefaultTextSymbol()
            End If
            ' One feature-linked label class is configured. Unplaced labels are created as
            ' elements but are not added to a graphics container.
            pAnnotateLayerProperties = New LabelEngineLayerProperties
            pAnnotateLayerProperties.FeatureLinked = True
            pAnnotateLayerProperties.AddUnplacedToGraphicsContainer = False
            pAnnotateLayerProperties.CreateUnplacedElements = True
            pAnnotateLayerProperties.DisplayAnnotation = True
            pAnnotateLayerProperties.UseOutput = True
            pAnnoExprEng = New AnnotationVBScriptEngine
            pAnnoDecProps = pAnnotateLayerProperties
            pAnnoDecProps.ExpressionParser = pAnnoExprEng
            ' The label text is the simple expression on the DESCRIPTION field, drawn with symbol
            ' ID 0, which is the same entry that was picked from the collection above.
            pAnnoDecProps.Expression = "[DESCRIPTION]"
            pAnnoDecProps.IsExpressionSimple = True
            pAnnoDecProps.Offset = 0
            pAnnoDecProps.SymbolID = 0
            pAnnoDecProps.Symbol = pTextSymbol
            pAnnotateLayerTransformationProperties = pAnnotateLayerProperties
            pAnnotateLayerTransformationProperties.ReferenceScale = pGraphicsLayerScale.ReferenceScale
            pAnnotateLayerTransformationProperties.Units = pGraphicsLayerScale.Units
            ' A ratio of 1 keeps label sizes at the copied reference scale.
            pAnnotateLayerTransformationProperties.ScaleRatio = 1


            pAnnoExprngineProps = New AnnotateLayerPropertiesCollection
            pAnnoExprngineProps.Add(pAnnotateLayerProperties)


            ' The class is created outside any feature dataset and with no source feature class
            ' (both Nothing), uses "Shape" as its geometry field and an empty configuration
            ' keyword, and passes False as the final argument.
            pAnnofc = pFeatureWorkspaceAnno.CreateAnnotationClass(strName, pFields, clsid, oid, "Shape", "", Nothing, Nothing, pAnnoExprngineProps, pGraphicsLayerScale, pStSyms, False)


            lstReport.Items.Add("          成功创建目标图层。文件：" + strFileName + "  , 图层：" + strName)

            CreateAnnoFeatureClassFromFDOAnnoFC = pAnnofc

            ' Only local references are released; the returned class remains held by the caller.
            pWorkSpace = Nothing
            pFields = Nothing
            pFieldEdit = Nothing
            pFieldsEdit = Nothing
            pField = Nothing
            pAnnotateLayerTransformationProperties = Nothing
        Catch ex As Exception
            ' Any failure in the steps above, such as a failed cast, a missing field or a rejected
            ' create call, is logged with file and layer name, and Nothing is returned.
            lstReport.Items.Add("          创建目标图层时出现错误，该图层数据没有被提取出来。文件：" + strFileName + "  , 图层：" + strName)
            lstReport.Items.Add(" ")
            lstReport.Items.Add(" ")
            CreateAnnoFeatureClassFromFDOAnnoFC = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Opens the workspace from sFileName and makes sure no table named strName remains in it. An
    ''' absent name returns True (OpenTable throws), a deletable table is deleted and returns True,
    ''' and a table that cannot be deleted returns False.
    ''' </summary>
    Public Function TableExistsAndDelete(ByVal strName As String, ByVal sFileName As String) As Boolean
        Dim ws As IFeatureWorkspace
        Try
            ws = OpenWorkspace(sFileName)
            ' Leaving here returns the Boolean default, False, so an unopenable workspace reads as
            ' an undeletable table.
            If ws Is Nothing Then
                Exit Function
            End If
            Dim ptable As ITable

            Try
                ' A throwing OpenTable is taken to mean the name does not exist, which is the
                ' success case.
                ptable = ws.OpenTable(strName)
            Catch tbEx As Exception
                TableExistsAndDelete = True
                Exit Function
            End Try

            If Not ptable Is Nothing Then
                Dim pDataset As IDataset
                pDataset = CType(ptable, IDataset)
                ' The result is set only after Delete returns. If Delete throws, the empty outer
                ' Catch leaves the result at False.
                If pDataset.CanDelete Then
                    pDataset.Delete()
                    TableExistsAndDelete = True
                Else
                    TableExistsAndDelete = False
                    Exit Function
                End If
            End If
            ptable = Nothing
            ws = Nothing
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Builds an empty simple feature class named strName with a fresh OID field, the input's plain
    ''' attribute fields and a SHAPE field of the input's geometry type in pNewSpatialReference.
    ''' Returns it, or Nothing after logging.
    ''' </summary>
    Private Function CreateFeatureClassFromFC(ByVal pInFeatureLayer As IFeatureLayer, ByVal strFileName As String, ByVal strName As String, ByVal pNewSpatialReference As ISpatialReference, ByVal Updated As Boolean, ByVal lstReport As ListBox) As IFeatureClass

        Dim strInputName As String
        Dim lInFieldIndex As Integer

        Dim pFeatureWorkspace As IFeatureWorkspace
        Dim Dataset As IDataset
        Dim FieldPos As Integer
        Dim shapeField As IField
        Dim pFields As IFields
        Dim pFieldsEdit As IFieldsEdit
        Dim generalField As IField
        Dim pFieldEdit As IFieldEdit
        Dim pOutFeatureDS As IFeatureDataset
        Dim pGeometryDef As IGeometryDef

        Dim pGeometryDefEdit As IGeometryDefEdit
        Dim pOutGeomDef As IGeometryDef
        Dim pFeatureClass As IFeatureClass


        Try
            CreateFeatureClassFromFC = Nothing
            strInputName = pInFeatureLayer.Name
            '生成新的目标要素类
            pFeatureWorkspace = OpenWorkspace(strFileName)
            If pFeatureWorkspace Is Nothing Then
                lstReport.Items.Add("          得到WorkSpace时出现错误，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                CreateFeatureClassFromFC = Nothing
                Exit Function
            End If

            ' This uses the Utilities version of the existence check on the workspace that is
            ' already open.
            If Not Utilities.TableExistsAndDelete(strName, pFeatureWorkspace) Then
                lstReport.Items.Add("          该WorkSpace中已经存在相同名称的图层，而且该图层不能被删除，该图层数据没有被提取出来。")
                lstReport.Items.Add(" ")
                lstReport.Items.Add(" ")
                CreateFeatureClassFromFC = Nothing
                Exit Function
            End If

            'Get the feature dataset of input source
            Dataset = CType(pInFeatureLayer, IDataset)
            pOutFeatureDS = pInFeatureLayer.FeatureClass.FeatureDataset


            pFeatureClass = pInFeatureLayer.FeatureClass
            'Create the fields of the output feature class
            pFields = New Fields
            pFieldsEdit = pFields
            generalField = New Field
            pFieldEdit = generalField
            With pFieldEdit
                .AliasName = "OID"
                .Name = "OID"
                .Type = esriFieldType.esriFieldTypeOID
            End With
            pFieldsEdit.AddField(generalField)
            ' Field filter: the name has no dot (InStr returns 0), and the type is neither blob
            ' nor geometry. For example, AREA is copied, but PARCELS.AREA, a blob field and the
            ' input SHAPE are skipped.
            If Updated Then
                For lInFieldIndex = 0 To pFeatureClass.Fields.FieldCount - 1
                    generalField = pFeatureClass.Fields.Field(lInFieldIndex)
                    If InStr(generalField.Name, ".") < 1 And (generalField.Type <> esriFieldType.esriFieldTypeBlob) And (generalField.Type <> esriFieldType.esriFieldTypeGeometry) Then
                        ' In the updated branch the input OID field is replaced by a plain integer
                        ' MyOID field, which can hold the source ID without clashing with the new
                        ' OID.
                        If generalField.Type = esriFieldType.esriFieldTypeOID Then
                            '增加一个保存原始OID的Field
                            generalField = New Field
                            pFieldEdit = generalField
                            pFieldEdit.Name = "MyOID"
                            pFieldEdit.Type = esriFieldType.esriFieldTypeInteger
                        End If
                        pFieldsEdit.AddField(generalField)
                    End If
                Next
            Else
                ' Without the update flag, input OID fields are dropped along with qualified, blob
                ' and geometry fields.
                For lInFieldIndex = 0 To pFeatureClass.Fields.FieldCount - 1
                    generalField = pFeatureClass.Fields.Field(lInFieldIndex)
                    If InStr(generalField.Name, ".") < 1 And generalField.Type <> esriFieldType.esriFieldTypeOID And (generalField.Type <> esriFieldType.esriFieldTypeBlob) And (generalField.Type <> esriFieldType.esriFieldTypeGeometry) Then
                        pFieldsEdit.AddField(generalField)
                    End If
                Next
            End If

            'Find the shape field of the input feature class
            FieldPos = pFeatureClass.Fields.FindField(pFeatureClass.ShapeFieldName)
            ' The input's own shape field supplies the geometry definition, which is used only for
            ' its M and Z flags.
            shapeField = pFeatureClass.Fields.Field(FieldPos)

            pOutGeomDef = shapeField.GeometryDef

            ' A new SHAPE field is built instead of reusing the input one, so that the spatial
            ' reference can be replaced.
            shapeField = New Field
            pFieldEdit = CType(shapeField, IFieldEdit) ' explicit cast
            pFieldEdit.Name = "SHAPE"
            pFieldEdit.Type = esriFieldType.esriFieldTypeGeometry

            pGeometryDef = New GeometryDef
            pGeometryDefEdit = pGeometryDef

            'Assign the geometry definition for the output feature class
            With pGeometryDefEdit
                ' Geometry type, HasM and HasZ follow the input, and only the spatial reference
                ' changes. For example, a polyline Z input gives a polyline Z output in the new
                ' reference.
                .GeometryType = pFeatureClass.ShapeType

                'Assign the spatial reference output coordinate system.
                .SpatialReference = pNewSpatialReference
                .HasM = pOutGeomDef.HasM
                .HasZ = pOutGeomDef.HasZ
            End With
            pFieldEdit.GeometryDef = pGeometryDef

            ' SHAPE is added last. The class is then created as a simple feature type with default
            ' class IDs, SHAPE as its geometry field and an empty configuration keyword.
            pFieldsEdit.AddField(shapeField)

            'Create the new output feature class
            pFeatureClass = pFeatureWorkspace.CreateFeatureClass(strName, pFields, Nothing, Nothing, esriFeatureType.esriFTSimple, "SHAPE", "")

            lstReport.Items.Add("          成功创建目标图层。文件：" + strFileName + "  , 图层：" + strName)

            CreateFeatureClassFromFC = pFeatureClass

            pFeatureWorkspace = Nothing
            pFields = Nothing
            pFieldEdit = Nothing
            pFieldsEdit = Nothing
            shapeField = Nothing
        Catch ex As Exception
            lstReport.Items.Add("          创建目标图层时出现错误，该图层数据没有被提取出来。文件：" + strFileName + "  , 图层：" + strName)
            lstReport.Items.Add(" ")
            lstReport.Items.Add(" ")
            CreateFeatureClassFromFC = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes one feature to the DXF output using the first template mapping whose layer name
    ''' matches the input layer. pGeometry, not the feature's own shape, is the geometry written for
    ''' non-annotation features.
    ''' </summary>
    Private Sub Write_Feature(ByVal pInFeatureLayer As IFeatureLayer, ByVal pFeat As IFeature, ByVal pGeometry As IGeometry)
        Dim pFeatureDataset As IDataset

        Dim FieldName As String
        Dim strCODEValue As String
        Dim strFCName As String
        Dim pos, pp As Long
        Dim bMatchFC As Boolean

        Dim i As Long
        Dim pFC2DXF As clsFC2DXF
        If Not (pFeat Is Nothing) Then
            ' The layer is read through IDataset to get its browse name.
            pFeatureDataset = pInFeatureLayer
            strFCName = pFeatureDataset.BrowseName
            ' Everything up to the first dot is dropped, so "SDE.ROADS" is compared as "ROADS".
            pp = InStr(strFCName, ".")
            If pp > 0 Then
                strFCName = Mid(strFCName, pp + 1)
            End If

            pFC2DXF = Nothing
            bMatchFC = False
            ' The template collection is 1-based. Names are compared in upper case, and the loop
            ' ends at the first entry whose layer name matches.
            For i = 1 To m_pDXFTemplete.m_pFC2DXFs.Count
                pFC2DXF = CType(m_pDXFTemplete.m_pFC2DXFs.Item(i), clsFC2DXF)
                If UCase(pFC2DXF.m_FCLayerName) = UCase(strFCName) Then
                    FieldName = pFC2DXF.m_CODEFieldName
                    strCODEValue = ""
                    pos = pFeat.Fields.FindField(FieldName)
                    If pos > -1 Then
                        If TypeOf pFeat.Value(pos) Is System.DBNull Then
                            strCODEValue = ""
                        Else
                            strCODEValue = CStr(pFeat.Value(pos))
                        End If
                    End If

                    If (Trim(pFC2DXF.m_CODEValue) <> "") And (strCODEValue = Trim(pFC2DXF.m_CODEValue)) Then
                        bMatchFC = True
                        Exit For
                    Else
                        bMatchFC = True
                        Exit For
                    End If
                End If
            Next
            ' With no matching entry, or a Nothing feature, nothing is written.
            If bMatchFC Then
                ' Annotation features go to write_anno whatever their geometry.
                If TypeOf pFeat Is ESRI.ArcGIS.Carto.IAnnotationFeature Then
                    write_anno(pFeat, pFC2DXF.m_DXFLayerName, pFC2DXF.m_DXFColorIndex, pFC2DXF.m_DXFLineType, pFC2DXF.m_CODEValue)
                Else
                    Dim pGeo As IGeometry
                    pGeo = pGeometry
                    ' The dispatch uses the geometry passed in, so the caller decides whether
                    ' clipped or original shapes are written.
                    Select Case pGeo.GeometryType
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPoint
                            write_point(pGeo, pFC2DXF.m_DXFLayerName, pFC2DXF.m_DXFColorIndex, pFC2DXF.m_DXFLineType, pFC2DXF.m_CODEValue)
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryMultipoint
                            write_points(pGeo, pFC2DXF.m_DXFLayerName, pFC2DXF.m_DXFColorIndex, pFC2DXF.m_DXFLineType, pFC2DXF.m_CODEValue)
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolyline
                            write_polyline(pGeo, pFC2DXF.m_DXFLayerName, pFC2DXF.m_DXFColorIndex, pFC2DXF.m_DXFLineType, pFC2DXF.m_CODEValue)
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon
                            write_poly(pGeo, pFC2DXF.m_DXFLayerName, pFC2DXF.m_DXFColorIndex, pFC2DXF.m_DXFLineType, pFC2DXF.m_CODEValue)
                        ' Envelope, path, any and ring geometries fall through with nothing
                        ' written.
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryEnvelope
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPath
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryAny
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryRing
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryLine
                            ' A single line segment is written with the polyline writer.
                            write_polyline(pGeo, pFC2DXF.m_DXFLayerName, pFC2DXF.m_DXFColorIndex, pFC2DXF.m_DXFLineType, pFC2DXF.m_CODEValue)
                        ' Circular, Bezier and elliptic arcs write nothing.
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryCircularArc
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryBezier3Curve
                        Case ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryEllipticArc
                    End Select
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes a complete DXF stream to file number 1, which must already be open for output. The
    ''' header, tables and blocks come first, then an ENTITIES section filled by clipping each layer
    ''' in pLayerColl with pClipPolygon, then ENDSEC and EOF.
    ''' </summary>
    Public Sub Write_Entities(ByVal pLayerColl As Collection, ByVal pClipPolygon As IPolygon, ByVal m_pSpatialReference As ISpatialReference, ByVal lstReport As ListBox, ByVal lbLayerMessage As Label, ByVal lbMainMessage As Label, ByVal ProgressBar1 As ProgressBar, ByVal ProgressBar2 As ProgressBar)
        Try
            ' These sections must come before ENTITIES, because a DXF file lists its sections in
            ' that order.
            Write_Header()
            Write_Tables()
            Write_Blocks()

            Dim pInFeatureLayer As IFeatureLayer
            Dim i As Long
            Dim ii As Long
            Dim pCurrentQueryDef As clsFeatureClassQueryDef
            Dim QueryDef As String
            ' The layer collection is kept in the class field for use by other members during this
            ' run.
            m_LayerColl = pLayerColl
            ' DXF is written as pairs of lines, a group code then its value: 0/SECTION opens a
            ' section, and 2/ENTITIES names it.
            PrintLine(1, 0)
            PrintLine(1, "SECTION")
            PrintLine(1, 2)
            PrintLine(1, "ENTITIES")

            ii = 0
            For i = 1 To pLayerColl.Count
                pInFeatureLayer = pLayerColl.Item(i)
                ' This increment is not guarded. Going past ProgressBar1.Maximum throws, and the
                ' outer Catch ends the whole write.
                ProgressBar1.Value = ProgressBar1.Value + 1
                lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pInFeatureLayer.Name & "..."
                ProgressBar1.Refresh()
                lbMainMessage.Refresh()
                ' A stored query definition for the layer name supplies the where clause; without
                ' one, an empty clause is passed.
                pCurrentQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pInFeatureLayer.Name)
                If pCurrentQueryDef Is Nothing Then
                    QueryDef = ""
                Else
                    QueryDef = pCurrentQueryDef.m_WhereClause
                End If
                ' ClipInFC2OutFC does the per-layer work, given the clip polygon, the where clause
                ' and the output spatial reference.
                ClipInFC2OutFC(pInFeatureLayer, pClipPolygon, QueryDef, m_pSpatialReference, lstReport, lbLayerMessage, ProgressBar2)
            Next

            ' Closes the section with 0/ENDSEC and the file with 0/EOF.
            PrintLine(1, 0)
            PrintLine(1, "ENDSEC")
            PrintLine(1, 0)
            PrintLine(1, "EOF")
        Catch ex As Exception
            ' An exception skips the closing ENDSEC and EOF lines and is shown only as a message
            ' box.
            MsgBox("Write_Entities: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the same DXF framing as Write_Entities, but each layer is handed to
    ''' ClipSelectInFC2OutFC, which gets no clip polygon or where clause.
    ''' </summary>
    Public Sub Write_SelectEntities(ByVal pLayerColl As Collection, ByVal m_pSpatialReference As ISpatialReference, ByVal lstReport As ListBox, ByVal lbLayerMessage As Label, ByVal lbMainMessage As Label, ByVal ProgressBar1 As ProgressBar, ByVal ProgressBar2 As ProgressBar)
        Try
            Write_Header()
            Write_Tables()
            Write_Blocks()

            Dim pInFeatureLayer As IFeatureLayer
            Dim i As Long
            Dim ii As Long
            Dim pCurrentQueryDef As clsFeatureClassQueryDef
            Dim QueryDef As String
            m_LayerColl = pLayerColl
            PrintLine(1, 0)
            PrintLine(1, "SECTION")
            PrintLine(1, 2)
            PrintLine(1, "ENTITIES")

            ii = 0
            For i = 1 To pLayerColl.Count
                pInFeatureLayer = pLayerColl.Item(i)
                ' The same unguarded progress increment applies here: passing Maximum ends the run
                ' through the Catch.
                ProgressBar1.Value = ProgressBar1.Value + 1
                lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pInFeatureLayer.Name & "..."
                ProgressBar1.Refresh()
                lbMainMessage.Refresh()
                pCurrentQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pInFeatureLayer.Name)
                If pCurrentQueryDef Is Nothing Then
                    QueryDef = ""
                Else
                    QueryDef = pCurrentQueryDef.m_WhereClause
                End If
                ' Only the layer, spatial reference and UI controls are passed; the QueryDef
                ' worked out above is not used by this call.
                ClipSelectInFC2OutFC(pInFeatureLayer, m_pSpatialReference, lstReport, lbLayerMessage, ProgressBar2)
            Next

            ' ENDSEC and EOF are written only if every layer completed without an exception.
            PrintLine(1, 0)
            PrintLine(1, "ENDSEC")
            PrintLine(1, 0)
            PrintLine(1, "EOF")
        Catch ex As Exception
            MsgBox("Write_Entities: " & ex.Message)
        End Try
    End Sub


    '根据传入的layer集合和多边形比例尺，生成根据多边形裁剪后的图层集合
    Public Sub Write2DXF(ByVal pLayerColl As Collection, ByVal pClipPolygon As IPolygon, ByVal pSpatialReference As ISpatialReference, ByRef sPathName As String, ByVal lstReport As ListBox, ByVal lbLayerMessage As Label, ByVal lbMainMessage As Label, ByVal ProgressBar1 As ProgressBar, ByVal ProgressBar2 As ProgressBar, ByRef targeWS As IWorkspace)
        ' Write2DXF sends each layer to DoStrike2DXF with the output path, clip polygon, where
        ' clause, spatial reference and target workspace. Unlike Write_Entities, it writes no DXF
        ' header or section lines itself.
        Dim pInFeatureLayer As IFeatureLayer
        Dim ii As Long
        Dim pCurrentQueryDef As clsFeatureClassQueryDef
        Dim QueryDef As String
        Dim i As Long

        Try
            ii = 0
            For i = 1 To pLayerColl.Count
                pInFeatureLayer = pLayerColl.Item(i)
                Try
                    ' The increment has its own empty Catch, so running past ProgressBar1.Maximum
                    ' does not stop the loop.
                    ProgressBar1.Value = ProgressBar1.Value + 1
                Catch ex As Exception : End Try
                lbMainMessage.Text = "开始进行矢量图层的数据提取：" & pInFeatureLayer.Name & "..."
                ProgressBar1.Refresh()
                lbMainMessage.Refresh()
                ' The where clause is looked up by layer name, as in the other writers; an empty
                ' string means no filter.
                pCurrentQueryDef = GetLayerQueryDefByLayerName(m_pLayerQueryDefs, pInFeatureLayer.Name)
                If pCurrentQueryDef Is Nothing Then
                    QueryDef = ""
                Else
                    QueryDef = pCurrentQueryDef.m_WhereClause
                End If

                ' False is passed for the update flag on every layer, and targeWS is passed by
                ' reference, so DoStrike2DXF can change the caller's workspace.
                DoStrike2DXF(pInFeatureLayer, sPathName, pClipPolygon, QueryDef, pSpatialReference, False, lstReport, lbLayerMessage, ProgressBar2, targeWS)
            Next
        Catch ex As Exception
            ' An exception from any layer ends the loop, so later layers are not processed.
            MsgBox("Write_Entities: " & ex.Message)
            Exit Sub
        End Try
    End Sub
End Class
