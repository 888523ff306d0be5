' Shared map helpers: name lookups over a query-definition collection and over the map's layers,
' conversion of an envelope to a closed polygon, and drawing of a single highlight graphic in an
' active view. AddCreateElement clears the view's graphics and builds an element that matches the
' geometry type. For a point it instead builds a cross of two lines, which GroupElements then
' merges into one group element. Lookups compare names case-insensitively and return Nothing when
' no entry matches.
Option Strict Off
Option Explicit On

Imports System.Math
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Output


Public Module mdComm
    Public g_FeatureUpdateProjectName As String

    '获取指定图层的查询定义
    Function GetLayerQueryDefByLayerName(ByVal pLayerQueryDefs As Collection, ByVal LayerName As String) As clsFeatureClassQueryDef
        ' Walks the VB Collection from 1 to Count, since Collection is 1-based; returns the first
        ' definition whose m_LayerName equals LayerName ignoring case, otherwise Nothing.
        GetLayerQueryDefByLayerName = Nothing
        Dim pLayerQueryDef As clsFeatureClassQueryDef
        Dim pLayerQueryDef_tmp As clsFeatureClassQueryDef
        Dim i As Long
        For i = 1 To pLayerQueryDefs.Count
            pLayerQueryDef_tmp = pLayerQueryDefs.Item(i)
            If UCase(pLayerQueryDef_tmp.m_LayerName) = UCase(LayerName) Then
                pLayerQueryDef = pLayerQueryDef_tmp
                Exit For
            End If
        Next i
        GetLayerQueryDefByLayerName = pLayerQueryDef
        pLayerQueryDef = Nothing
        pLayerQueryDef_tmp = Nothing
    End Function

    '获取指定名称的要素类
    Public Function GetFeatureClassByLayerName(ByVal pMap As IMap, ByVal LayerName As String) As IFeatureClass
        ' Only layers held directly by the map are visited, and among them only feature layers, so
        ' a feature layer nested inside a group layer is not found; returns the first match's
        ' FeatureClass, or Nothing.
        GetFeatureClassByLayerName = Nothing
        Dim pFeatureClass As IFeatureClass
        Dim pFeatureLayer As IFeatureLayer
        Dim pLayer As ILayer
        Dim i As Long
        For i = 0 To pMap.LayerCount - 1
            pLayer = pMap.Layer(i)
            If TypeOf pLayer Is ESRI.ArcGIS.Carto.IFeatureLayer Then
                If UCase(pLayer.Name) = UCase(LayerName) Then
                    pFeatureLayer = pLayer
                    pFeatureClass = pFeatureLayer.FeatureClass
                    Exit For
                End If
            End If
        Next i
        GetFeatureClassByLayerName = pFeatureClass
        pFeatureLayer = Nothing
        pFeatureClass = Nothing
    End Function

    '由矩形构造长度为5个点的polygonpo
    Public Function GetPolygon(ByVal pEn As ESRI.ArcGIS.Geometry.IEnvelope) As IPolygon
        ' Points go lower-left, upper-left, upper-right, lower-right and back to lower-left, a
        ' clockwise closed ring; for example, an envelope from (0,0) to (10,5) gives
        ' (0,0),(0,5),(10,5),(10,0),(0,0).
        Dim pPol As ESRI.ArcGIS.Geometry.IPointCollection
        pPol = New ESRI.ArcGIS.Geometry.Polygon
        pPol.AddPoint(pEn.LowerLeft, Type.Missing, Type.Missing)
        pPol.AddPoint(pEn.UpperLeft, Type.Missing, Type.Missing)
        pPol.AddPoint(pEn.UpperRight, Type.Missing, Type.Missing)
        pPol.AddPoint(pEn.LowerRight, Type.Missing, Type.Missing)
        pPol.AddPoint(pEn.LowerLeft, Type.Missing, Type.Missing)
        GetPolygon = pPol
    End Function

    '将生成的几何对象添加到地图中（几何体）
    Public Function AddCreateElement(ByVal pGeom As IGeometry, ByVal pAV As IActiveView, ByVal pSymbol As ISimpleFillSymbol) As IElement
        Try
            Dim pE As IElement
            Dim pEle As IElement
            Dim pFillShpEle As IFillShapeElement
            Dim pLineEle As ILineElement
            Dim pGraphicsContainer As IGraphicsContainer
            Dim pPoint As IPoint
            Dim pPtFrom As IPoint
            Dim pPtTo As IPoint
            Dim pPolyline As IPolyline
            Dim pPolyline2 As IPolyline
            Dim pPtFrom2 As IPoint
            Dim pPtTo2 As IPoint
            Dim pEleLine1 As IElement
            Dim pEleLine2 As IElement

            ' pEle stays Nothing for points and for geometry types not listed below, so in those
            ' cases the caller gets Nothing, even though the point branch draws a cross.
            pEle = Nothing
            ' The active view is used directly as the graphics container; clearing it first leaves
            ' only the newly created graphic shown.
            pGraphicsContainer = pAV
            'clear other elements
            pGraphicsContainer.DeleteAllElements()

            If pGeom.GeometryType = esriGeometryType.esriGeometryEnvelope Then
                pEle = New RectangleElement
                pEle.Geometry = pGeom
                pFillShpEle = pEle
                pFillShpEle.Symbol = pSymbol
                pGraphicsContainer.AddElement(pEle, 0)
            ElseIf pGeom.GeometryType = esriGeometryType.esriGeometryCircularArc Then
                pEle = New CircleElement
                pEle.Geometry = pGeom
                pFillShpEle = pEle
                pFillShpEle.Symbol = pSymbol
                pGraphicsContainer.AddElement(pEle, 0)
            ElseIf pGeom.GeometryType = esriGeometryType.esriGeometryPolyline Then
                pEle = New LineElement
                pEle.Geometry = pGeom
                pLineEle = pEle
                ' Line elements take no fill, so they use the outline of the given fill symbol.
                pLineEle.Symbol = pSymbol.Outline
                pGraphicsContainer.AddElement(pEle, 0)
            ElseIf pGeom.GeometryType = esriGeometryType.esriGeometryPolygon Then
                pEle = New PolygonElement
                pEle.Geometry = pGeom
                pFillShpEle = pEle
                pFillShpEle.Symbol = pSymbol
                pGraphicsContainer.AddElement(pEle, 0)
            ElseIf pGeom.GeometryType = esriGeometryType.esriGeometryPoint Then
                pPtFrom = New ESRI.ArcGIS.Geometry.Point
                pPtTo = New ESRI.ArcGIS.Geometry.Point
                pPtFrom2 = New ESRI.ArcGIS.Geometry.Point
                pPtTo2 = New ESRI.ArcGIS.Geometry.Point
                pPoint = pGeom
                ' Each arm reaches one fortieth of the visible extent's width on either side of
                ' the point. With an extent 1000 units wide, each line runs from 25 below to 25
                ' above the point, 50 units in all. Both lines use the width, so the cross is
                ' square.
                pPtFrom.PutCoords(pPoint.X - pAV.Extent.Width / 20 / 2, pPoint.Y)
                pPtTo.PutCoords(pPoint.X + pAV.Extent.Width / 20 / 2, pPoint.Y)

                pPtFrom2.PutCoords(pPoint.X, pPoint.Y - pAV.Extent.Width / 20 / 2)
                pPtTo2.PutCoords(pPoint.X, pPoint.Y + pAV.Extent.Width / 20 / 2)
                pPolyline = New Polyline
                pPolyline2 = New Polyline
                pPolyline.SpatialReference = pAV.FocusMap.SpatialReference
                pPolyline2.SpatialReference = pAV.FocusMap.SpatialReference
                pPolyline.FromPoint = pPtFrom
                pPolyline.ToPoint = pPtTo
                pPolyline2.FromPoint = pPtFrom2
                pPolyline2.ToPoint = pPtTo2

                pEleLine1 = New LineElement
                pEleLine1.Geometry = pPolyline
                pLineEle = pEleLine1
                pLineEle.Symbol = pSymbol.Outline
                pGraphicsContainer.AddElement(pEleLine1, 0)
                pEleLine2 = New LineElement
                pEleLine2.Geometry = pPolyline2
                pLineEle = pEleLine2
                pLineEle.Symbol = pSymbol.Outline
                pGraphicsContainer.AddElement(pEleLine2, 0)

                ' Both lines were added to the container first and are then moved into one group,
                ' so the cross acts as a single graphic.
                GroupElements(pAV, pEleLine1, pEleLine2)
            End If

            AddCreateElement = pEle
            ' Refreshing the graphics phase and the selection phase over the current extent
            ' redraws the cleared and new elements without a full refresh.
            pAV.PartialRefresh(esriViewDrawPhase.esriViewGraphics, Nothing, pAV.Extent)
            pAV.PartialRefresh(esriViewDrawPhase.esriViewGeoSelection, Nothing, pAV.Extent)
        Catch ex As Exception
            ' Any failure returns Nothing; by then the container may already have been cleared.
            AddCreateElement = Nothing
        End Try
    End Function

    Public Sub GroupElements(ByVal pActiveView As IActiveView, ByVal pE1 As IElement, ByVal pE2 As IElement)
        Try
            Dim pGroupElement As IGroupElement
            pGroupElement = New GroupElement

            Dim pGraphicsContainer As IGraphicsContainer
            pGraphicsContainer = pActiveView.GraphicsContainer

            ' MoveElementToGroup takes each line out of the container and puts it into the group,
            ' and the group itself is then added; errors are swallowed without any message.
            pGraphicsContainer.MoveElementToGroup(pE1, pGroupElement)
            pGraphicsContainer.MoveElementToGroup(pE2, pGroupElement)
            pGraphicsContainer.AddElement(pGroupElement, 0)
        Catch ex As Exception

        End Try
    End Sub
End Module
