' Writes map features into an open DXF text file as ENTITIES-section records. Polygons are split
' into rings, annotation becomes TEXT entities, and points or multipoints become POINT entities.
' Every writer emits DXF group-code/value pairs line by line with PrintLine on file number 1, so
' that file must already be open, and inside the ENTITIES section, before any of them is called.
' Geometries are projected into the spatial reference of m_pMap before their coordinates are
' written. The public writers show errors in a message box and do not rethrow them, so the caller
' is never told that a feature failed.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ADODB
Imports ESRI.ArcGIS.DataSourcesGDB
Imports DIST.DDP.DataLoader
Imports ESRI.ArcGIS.GeoDatabaseUI


Partial Public Class clsPickupDXF
    'DXF Application Objects

    Public Sub write_polyline_original(ByVal pShape As IGeometry, _
                                      ByVal strCurrentDXFLayerName As String, _
                                      ByVal pCADLayerColor As Long, _
                                      ByVal pCADLineType As String, _
                                      ByVal strCODEValue As String)

        'Project to the SR of the sheet
        Try
            ' Project changes pShape in place, so the caller's geometry is left in the map's
            ' spatial reference after this call.
            pShape.Project(m_pMap.SpatialReference)

            'get the points that make this feature...
            Dim pPointColl As IPointCollection
            pPointColl = pShape

            ' Group code 0 starts a new entity; this POLYLINE header is followed by one VERTEX
            ' entity per point and is closed by SEQEND.
            PrintLine(1, CStr(0))

            'Write "POLYLINE\n8\AC-Bus\n 62\Cyan\n"
            PrintLine(1, "POLYLINE")
            PrintLine(1, CStr(8)) 'Setup identifier for "ENTITIES" section of DXF
            PrintLine(1, strCurrentDXFLayerName)
            ' Codes 62 and 6 carry the colour number and the linetype name; code 39, which DXF
            ' reads as thickness, carries strCODEValue.
            PrintLine(1, CStr(62))
            PrintLine(1, pCADLayerColor)
            PrintLine(1, CStr(6))
            PrintLine(1, pCADLineType)
            PrintLine(1, CStr(39))
            PrintLine(1, strCODEValue)
            Dim i As Long
            ' Each point becomes a VERTEX holding only its layer and X/Y (codes 10/20), so a
            ' collection of 4 points writes 4 VERTEX records and no Z.
            For i = 0 To pPointColl.PointCount - 1
                PrintLine(1, CStr(0))
                PrintLine(1, "VERTEX")
                PrintLine(1, CStr(8)) 'Setup identifier for "ENTITIES" section of DXF
                PrintLine(1, strCurrentDXFLayerName)
                PrintLine(1, 10)
                PrintLine(1, pPointColl.Point(i).X)
                PrintLine(1, 20)
                PrintLine(1, pPointColl.Point(i).Y)
            Next i

            ' SEQEND terminates the vertex sequence started by the POLYLINE header above.
            PrintLine(1, CStr(0))
            PrintLine(1, "SEQEND")
            PrintLine(1, 8)
            PrintLine(1, strCurrentDXFLayerName)

        Catch ex As Exception
            ' Only a message is shown; any entity lines already written before the error stay in
            ' the file.
            MsgBox("Write_Polyline: " & ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Writes a polygon as one write_polyline call per ring, taking each exterior ring and then the
    ''' interior rings that belong to it, so each hole directly follows its own outer ring. A
    ''' polygon with two exterior rings, the first holding one hole, yields ring, hole, ring. The
    ''' polygon is not projected here.
    ''' </summary>
    Public Sub write_poly(ByVal pShape As IGeometry, _
                            ByVal strCurrentDXFLayerName As String, _
                            ByVal pCADLayerColor As String, _
                            ByVal pCADLineType As String, _
                            ByVal strCODEValue As String)

        Dim k As Long
        Dim i As Long
        Try
            Dim pPoly As IPolygon4
            ' A geometry that is not a polygon fails this cast, and the error is reported by the
            ' Catch below.
            pPoly = pShape

            Dim exCount As Long, inCount As Long
            exCount = pPoly.ExteriorRingCount

            Dim pGeoCollEx As IGeometryCollection
            pGeoCollEx = pPoly.ExteriorRingBag

            For i = 0 To pGeoCollEx.GeometryCount - 1
                Dim pRingExt As IRing
                pRingExt = pGeoCollEx.Geometry(i)

                write_polyline(pRingExt, strCurrentDXFLayerName, pCADLayerColor, pCADLineType, strCODEValue)

                ' Interior rings are requested per exterior ring, so only the holes of pRingExt
                ' are written in this pass.
                inCount = pPoly.InteriorRingCount(pRingExt)
                If inCount > 0 Then
                    Dim pGeoCollIn As IGeometryCollection
                    pGeoCollIn = pPoly.InteriorRingBag(pRingExt)

                    For k = 0 To pGeoCollIn.GeometryCount - 1
                        Dim pRingInt As IRing
                        pRingInt = pGeoCollIn.Geometry(k)

                        Dim pPointColl As IPointCollection
                        pPointColl = pRingInt

                        write_polyline(pRingInt, strCurrentDXFLayerName, pCADLayerColor, pCADLineType, strCODEValue)
                    Next k
                End If
            Next i
        Catch ex As Exception
            MsgBox("Write_Poly: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one annotation feature as DXF TEXT entities, one per text element. A single text
    ''' height is first derived from the annotation class's reference scale and is then used for
    ''' every element.
    ''' </summary>
    Public Sub write_anno(ByVal pFeat As IFeature, _
                            ByVal strCurrentDXFLayerName As String, _
                            ByVal pCADLayerColor As Long, _
                            ByVal pCADLineType As String, _
                            ByVal strCODEValue As String)

        Try
            Dim pAnnoFeat As IAnnotationFeature
            pAnnoFeat = pFeat

            Dim pPolygon As IPolygon
            ' ShapeCopy is projected instead of the stored shape, so the feature's own geometry is
            ' not changed.
            pPolygon = pFeat.ShapeCopy
            pPolygon.Project(m_pMap.SpatialReference)

            Dim pEnv As IEnvelope
            pEnv = pPolygon.Envelope

            Dim pElement As IElement
            pElement = pAnnoFeat.Annotation 'no need to copy here

            Dim pTextEl As ITextElement

            ' This first pass only finds a text element (the element itself or the first in a
            ' group) whose symbol size drives the height calculation.
            If TypeOf pElement Is ITextElement Then
                pTextEl = pElement

            ElseIf TypeOf pElement Is IGroupElement Then
                Dim pGroupElem As IGroupElement
                pGroupElem = pElement

                Dim pEnumEl As IEnumElement
                pEnumEl = pGroupElem.Elements

                ' If the group is empty, pTextEl stays Nothing, reading its symbol below raises an
                ' error that ends in the Catch, and nothing is written for the feature.
                pTextEl = pEnumEl.Next

            End If

            Dim pAnnoCls As IAnnoClass
            pAnnoCls = pFeat.Class.Extension

            Dim dNewSize As Double, dScale As Double
            Dim pMap2 As IMap
            pMap2 = m_pMap
            Dim dCurrScale As Double
            ' The current scale is saved so that the Finally block can restore it even if the
            ' conversion fails.
            dCurrScale = pMap2.MapScale
            ' At the reference scale, FromPoints converts the symbol's point size into map units
            ' as the text appears at that scale.
            pMap2.MapScale = pAnnoCls.ReferenceScale
            Try
                Dim pAV As IActiveView
                pAV = pMap2
                Dim pSD As IScreenDisplay
                pSD = pAV.ScreenDisplay
                dScale = pAnnoCls.ReferenceScale / pMap2.MapScale
                ' The map-unit size is divided by 1.333, and this one value becomes the height of
                ' every TEXT entity written for this feature.
                dNewSize = (pSD.DisplayTransformation.FromPoints(pTextEl.Symbol.Size)) / 1.333
            Finally
                pMap2.MapScale = dCurrScale
            End Try

            ' The element is walked again: a single text element gives one TEXT entity, and a
            ' group gives one entity per contained text element.
            If TypeOf pElement Is ITextElement Then
                pTextEl = pElement
                Write_AnnoEx(strCurrentDXFLayerName, pCADLayerColor, pCADLineType, strCODEValue, dNewSize, pTextEl)
            ElseIf TypeOf pElement Is IGroupElement Then
                Dim pGroupElem As IGroupElement
                pGroupElem = pElement

                Dim pEnumEl As IEnumElement
                pEnumEl = pGroupElem.Elements
                ' Reset starts the enumeration at the first element, so the element read for
                ' sizing is written as well.
                pEnumEl.Reset()
                pTextEl = pEnumEl.Next
                Do While Not pTextEl Is Nothing
                    Write_AnnoEx(strCurrentDXFLayerName, pCADLayerColor, pCADLineType, strCODEValue, dNewSize, pTextEl)
                    pTextEl = pEnumEl.Next
                Loop
            End If
        Catch ex As Exception
            MsgBox("Write_Anno: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one TEXT entity for a text element. Errors are not caught here and surface in
    ''' write_anno's handler.
    ''' </summary>
    Private Sub Write_AnnoEx(ByVal strCurrentDXFLayerName As String, _
                             ByVal pCADLayerColor As Long, _
                             ByVal pCADLineType As String, _
                             ByVal strCODEValue As String, _
                             ByVal dSize As Double, _
                             ByVal pTextEl As ITextElement)

        Dim pElem As IElement
        pElem = pTextEl

        Dim pGeom As IGeometry
        pGeom = pElem.Geometry
        pGeom.Project(m_pMap.SpatialReference)


        Dim dX As Double
        Dim dY As Double
        Dim dAngle As Double

        ' Line or polygon geometry is treated as a baseline. Its first two points give the
        ' rotation, the first point is the insertion point and the last point is the alignment
        ' point. At least two points are needed, or Point(1) fails.
        If TypeOf pGeom Is IPolygon Or TypeOf pGeom Is IPolyline Then
            Dim pPointColl As IPointCollection
            pPointColl = pGeom
            dX = pPointColl.Point(1).X - pPointColl.Point(0).X
            dY = pPointColl.Point(1).Y - pPointColl.Point(0).Y

            ' A vertical baseline has no slope, so the angle is chosen by direction: a first point
            ' above the second gives 270, otherwise 90.
            If dX = 0 Then
                If pPointColl.Point(0).Y > pPointColl.Point(1).Y Then
                    dAngle = 270
                Else
                    dAngle = 90
                End If
            Else
                ' Atan2 keeps the quadrant. For dX=1, dY=1 the result is 0.7854 rad,
                ' about 45.0°.
                dAngle = Math.Atan2(dY, dX)
                ' Converts radians to degrees. For dX=1, dY=-1, Atan2 gives -0.7854 and the result
                ' is about -45.0, which is written unchanged because dY is not positive.
                dAngle = dAngle * 180 / 3.14159

            End If
            PrintLine(1, CStr(0))
            PrintLine(1, "TEXT")
            PrintLine(1, CStr(8)) 'Setup identifier for "ENTITIES" section of DXF
            PrintLine(1, strCurrentDXFLayerName)
            PrintLine(1, CStr(62))
            PrintLine(1, pCADLayerColor)
            PrintLine(1, CStr(6))
            PrintLine(1, pCADLineType)
            PrintLine(1, CStr(39))
            PrintLine(1, strCODEValue)
            ' Code 1 holds the text string; 72 and 73 set to 0 mean left and baseline
            ' justification in DXF.
            PrintLine(1, CStr(1))
            PrintLine(1, pTextEl.Text)
            PrintLine(1, 72)
            PrintLine(1, CStr(0))
            PrintLine(1, 73)
            PrintLine(1, CStr(0))
            PrintLine(1, 50)
            ' When dY > 0 the angle is already positive. For dX=-1, dY=1, 135 is written.
            If dY > 0 Then
                PrintLine(1, CStr(Math.Abs(dAngle)))
            Else
                PrintLine(1, CStr(dAngle))
            End If

            ' Code 40 is the height from write_anno; codes 10/20 and 11/21 are the first and
            ' second alignment points.
            PrintLine(1, 40)
            PrintLine(1, CStr(dSize))
            PrintLine(1, "10")
            PrintLine(1, pPointColl.Point(0).X)
            PrintLine(1, "20")
            PrintLine(1, pPointColl.Point(0).Y)
            PrintLine(1, "11")
            PrintLine(1, pPointColl.Point(pPointColl.PointCount - 1).X)
            PrintLine(1, "21")
            PrintLine(1, pPointColl.Point(pPointColl.PointCount - 1).Y)
        ElseIf TypeOf pGeom Is IPoint Then

            ' A point has no baseline, so the rotation comes from the symbol's angle and the same
            ' point is written as both alignment points. Unlike the baseline branch, no code 39
            ' value is written.
            Dim pPoint As IPoint
            pPoint = pGeom

            PrintLine(1, CStr(0))
            PrintLine(1, "TEXT")
            PrintLine(1, CStr(8)) 'Setup identifier for "ENTITIES" section of DXF
            PrintLine(1, strCurrentDXFLayerName)
            PrintLine(1, CStr(62))
            PrintLine(1, pCADLayerColor)
            PrintLine(1, CStr(6))
            PrintLine(1, pCADLineType)
            PrintLine(1, CStr(1))
            PrintLine(1, pTextEl.Text)
            PrintLine(1, 72)
            PrintLine(1, CStr(0))
            PrintLine(1, 73)
            PrintLine(1, CStr(0))
            PrintLine(1, 50)
            PrintLine(1, pTextEl.Symbol.Angle)

            PrintLine(1, 40)
            PrintLine(1, CStr(dSize))


            PrintLine(1, "10")
            PrintLine(1, pPoint.X)
            PrintLine(1, "20")
            PrintLine(1, pPoint.Y)
            PrintLine(1, "11")
            PrintLine(1, pPoint.X)
            PrintLine(1, "21")
            PrintLine(1, pPoint.Y)
        End If
    End Sub

    ''' <summary>
    ''' Writes a single POINT entity. pShape must be a point, or the cast raises an error that is
    ''' reported below. Projection happens in place, so the caller's point is changed.
    ''' </summary>
    Public Sub write_point(ByVal pShape As IGeometry, _
                           ByVal strCurrentDXFLayerName As String, _
                           ByVal pCADLayerColor As Long, _
                           ByVal pCADLineType As String, _
                           ByVal strCODEValue As String)

        Try
            Dim pPoint As IPoint
            pPoint = pShape
            pPoint.Project(m_pMap.SpatialReference)

            PrintLine(1, CStr(0))
            PrintLine(1, "POINT")
            PrintLine(1, CStr(8)) 'Setup identifier for "ENTITIES" section of DXF
            PrintLine(1, strCurrentDXFLayerName)
            PrintLine(1, CStr(62))
            PrintLine(1, pCADLayerColor)
            PrintLine(1, CStr(6))
            PrintLine(1, pCADLineType)
            PrintLine(1, CStr(39))
            PrintLine(1, strCODEValue)
            PrintLine(1, 10)
            PrintLine(1, pPoint.X)
            PrintLine(1, 20)
            PrintLine(1, pPoint.Y)

        Catch ex As Exception
            MsgBox("Write_Point: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one POINT entity per vertex of any point collection, so a multipoint of 3 points
    ''' gives 3 POINT entities, each with the same layer, colour, linetype and code.
    ''' </summary>
    Public Sub write_points(ByVal pShape As IGeometry, _
                            ByVal strCurrentDXFLayerName As String, _
                            ByVal pCADLayerColor As Long, _
                            ByVal pCADLineType As String, _
                            ByVal strCODEValue As String)

        Try
            'Project to the SR of the sheet
            pShape.Project(m_pMap.SpatialReference)

            'get the points that make this feature...
            Dim pPointColl As IPointCollection
            pPointColl = pShape

            Dim i As Long
            For i = 0 To pPointColl.PointCount - 1
                PrintLine(1, CStr(0))
                PrintLine(1, "POINT")
                PrintLine(1, CStr(8)) 'Setup identifier for "ENTITIES" section of DXF
                PrintLine(1, strCurrentDXFLayerName)
                PrintLine(1, CStr(62))
                PrintLine(1, pCADLayerColor)
                PrintLine(1, CStr(6))
                PrintLine(1, pCADLineType)
                PrintLine(1, CStr(39))
                PrintLine(1, strCODEValue)
                PrintLine(1, 10)
                PrintLine(1, pPointColl.Point(i).X)
                PrintLine(1, 20)
                PrintLine(1, pPointColl.Point(i).Y)
            Next i

        Catch ex As Exception
            MsgBox("Write_Points: " & ex.Message)
        End Try
    End Sub

End Class
