' Stand-in for ARCSCATTERSYMBOLLib, which explodes ("scatters") the symbols of selected features into
' a workspace. A plain stand-in of that renderer's work: each selected feature's shape, with its code
' value, goes into a class named after the layer's class in the target workspace; annotation goes as
' text, its size taken at the output scale.
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Namespace ARCSCATTERSYMBOLLib

    Public Class CWalkScatterFeature
        Public Sub doSymbolScatterEx(ByVal layer As ILayer, ByVal selectionSet As ISelectionSet, ByVal codeName As String, ByVal targetWorkspace As IWorkspace, ByVal scale As String)
            Dim source = CType(layer, IFeatureLayer).FeatureClass
            Dim target = TargetClass(source, codeName, targetWorkspace, scale)
            ' Scattered into the workspace that holds the class itself, the shapes are there already.
            If target Is source Then Return
            Dim codeIn = source.FindField(codeName), codeOut = target.FindField(codeName)
            Dim cursor As ICursor = Nothing
            selectionSet.Search(Nothing, False, cursor)
            Dim insert = target.Insert(True)
            Dim buffer = target.CreateFeatureBuffer()
            Dim f = CType(cursor, IFeatureCursor).NextFeature()
            Do While f IsNot Nothing
                Dim code = If(codeIn < 0, DBNull.Value, f.Value(codeIn))
                If TypeOf f Is IAnnotationFeature Then
                    Dim text = target.CreateFeature()
                    CType(text, IAnnotationFeature).Annotation = CType(CType(CType(f, IAnnotationFeature).Annotation, IClone).Clone(), IElement)
                    text.Value(codeOut) = code
                    text.Store()
                Else
                    buffer.Shape = f.ShapeCopy
                    buffer.Value(codeOut) = code
                    insert.InsertFeature(buffer)
                End If
                f = CType(cursor, IFeatureCursor).NextFeature()
            Loop
        End Sub

        ''' <summary>The workspace's class of the source's name, made with the source's shape and a code field if it is not there.</summary>
        Private Shared Function TargetClass(ByVal source As IFeatureClass, ByVal codeName As String, ByVal workspace As IWorkspace, ByVal scale As String) As IFeatureClass
            Dim name = CType(source, IDataset).Name
            Try
                Return CType(workspace, IFeatureWorkspace).OpenFeatureClass(name)
            Catch ex As System.Runtime.InteropServices.COMException
            End Try
            Dim shape = source.Fields.Field(source.FindField(source.ShapeFieldName))
            Dim fields As IFieldsEdit
            If source.FeatureType = esriFeatureType.esriFTAnnotation Then
                fields = CType(New AnnotationFeatureClassDescription().RequiredFields, IFieldsEdit)
                CType(fields.Field(fields.FindField("SHAPE")).GeometryDef, IGeometryDefEdit).SpatialReference = shape.GeometryDef.SpatialReference
            Else
                fields = New Fields()
                fields.AddField(New Field() With {.Name = "OBJECTID", .Type = esriFieldType.esriFieldTypeOID})
                fields.AddField(New Field() With {.Name = "SHAPE", .Type = esriFieldType.esriFieldTypeGeometry, .GeometryDef = CType(CType(shape.GeometryDef, IClone).Clone(), IGeometryDef)})
            End If
            fields.AddField(New Field() With {.Name = codeName, .Type = esriFieldType.esriFieldTypeString})
            If source.FeatureType = esriFeatureType.esriFTAnnotation Then
                Return CType(workspace, IFeatureWorkspaceAnno).CreateAnnotationClass(name, fields, Nothing, Nothing, "SHAPE", "", Nothing, Nothing, Nothing,
                                                                                      New GraphicsLayerScale() With {.ReferenceScale = CDbl(scale)}, Nothing, False)
            End If
            Return CType(workspace, IFeatureWorkspace).CreateFeatureClass(name, fields, Nothing, Nothing, esriFeatureType.esriFTSimple, "SHAPE", "")
        End Function
    End Class

End Namespace
