' Writes ArcGIS line geometries into a DXF text file as AutoCAD entities, one group code or value
' per line, through file number 1, which the caller must already have opened. write_polyline walks
' each part segment by segment: runs of straight segments become an old-style POLYLINE entity with
' VERTEX records ended by SEQEND, and each circular arc breaks the run and is written as its own
' ARC entity. write_lwpolyline instead writes every part as one LWPOLYLINE listing all of the
' part's vertices, with no arc data. Both use m_pMap.SpatialReference to put coordinates into map
' units, and both pass the layer, color, linetype and code strings through unchanged.
Imports System.Math
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Controls
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports DevExpress.XtraEditors
Imports DIST.DDP.DataLoader
Imports System.Windows.Forms
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports ESRI.ArcGIS.Output
Imports DXEXTENDATTRMANAGERLib
Imports DX_Object
Imports ESRI.ArcGIS.esriSystem

Partial Public Class clsPickupDXF

#Region "Save to AutoCAD sub procedures"

    'Create POLYLINE
    Public Sub write_polyline(ByVal pShape As IGeometry, _
                              ByVal strCurrentDXFLayerName As String, _
                              ByVal pCADLayerColor As String, _
                              ByVal pCADLineType As String, _
                              ByVal strCODEValue As String)
        ' Only two shape types are handled, a polyline (possibly multipart) or a single path; any
        ' other geometry type matches neither branch and writes nothing. plfirstPt ties the
        ' segment loop together: True means no POLYLINE is open, so the next straight segment must
        ' open one and write its start vertex; False means a POLYLINE is open and still owes a
        ' SEQEND.
        Try

            '' Added 20090508 : Multi Part Geom ''
            Dim pPt As IPoint
            Dim plfirstPt As Boolean

            If pShape.GeometryType = esriGeometryType.esriGeometryPolyline Then
                Dim plLine As IPolyline
                plLine = pShape
                ' The whole polyline is projected before any coordinate is read, so vertices, arc
                ' centres and the stored Radius all come out in map units without projecting
                ' points one by one.
                plLine.Project(m_pMap.SpatialReference)

                Dim pGeomColl As IGeometryCollection
                pGeomColl = plLine

                Dim pSegColl As ISegmentCollection
                Dim lnIndex As Long, lnIndex2 As Long

                Dim pSeg As ISegment
                Dim ptCircleArc As ICircularArc


                ' Each part starts with no open POLYLINE, so parts never share an entity and each
                ' produces its own POLYLINE/SEQEND runs and ARCs.
                For lnIndex = 0 To pGeomColl.GeometryCount - 1
                    pSegColl = pGeomColl.Geometry(lnIndex)
                    plfirstPt = True

                    For lnIndex2 = 0 To pSegColl.SegmentCount - 1
                        pSeg = pSegColl.Segment(lnIndex2)

                        ' Segment types other than line and circular arc match no case, write
                        ' nothing and leave plfirstPt as it was, so an open POLYLINE simply
                        ' continues past them.
                        Select Case pSeg.GeometryType


                            Case esriGeometryType.esriGeometryLine
                                ' Only the first straight segment of a run writes the header and
                                ' the FromPoint vertex; later segments add just their ToPoint,
                                ' since each segment starts where the previous one ended. Example:
                                ' line, line, arc, line gives a POLYLINE with three vertices,
                                ' SEQEND, an ARC, then a new POLYLINE with two vertices and
                                ' SEQEND.
                                If plfirstPt Then
                                    'write polyline codes
                                    PrintLine(1, CStr(0))
                                    PrintLine(1, "POLYLINE")
                                    PrintLine(1, CStr(8))           'Layername
                                    PrintLine(1, strCurrentDXFLayerName)
                                    PrintLine(1, CStr(66))          'Flag for the VERTICES: Must be set to 1
                                    PrintLine(1, CStr(1))
                                    PrintLine(1, CStr(62))          'Color
                                    PrintLine(1, pCADLayerColor)
                                    PrintLine(1, CStr(6))           'Linetype
                                    PrintLine(1, pCADLineType)
                                    PrintLine(1, CStr(39))          'Thickness
                                    PrintLine(1, strCODEValue)


                                    'write vertex codes
                                    PrintLine(1, CStr(0))
                                    PrintLine(1, "VERTEX")
                                    PrintLine(1, CStr(8))
                                    PrintLine(1, strCurrentDXFLayerName)
                                    PrintLine(1, 10)                              'Point X
                                    PrintLine(1, pSeg.FromPoint.X)
                                    PrintLine(1, 20)                              'Point Y
                                    PrintLine(1, pSeg.FromPoint.Y)

                                    plfirstPt = False

                                End If

                                'write vertex codes
                                PrintLine(1, CStr(0))
                                PrintLine(1, "VERTEX")
                                PrintLine(1, CStr(8))
                                PrintLine(1, strCurrentDXFLayerName)
                                PrintLine(1, 10)                              'Point X
                                PrintLine(1, pSeg.ToPoint.X)
                                PrintLine(1, 20)                             'Point Y
                                PrintLine(1, pSeg.ToPoint.Y)
                                ' When the part ends on a straight segment, the run is closed here
                                ' and plfirstPt is reset, which stops the check after the loop
                                ' from writing a second SEQEND.
                                If lnIndex2 = pSegColl.SegmentCount - 1 Then
                                    'write polyline last segment codes
                                    PrintLine(1, CStr(0))
                                    PrintLine(1, "SEQEND")
                                    PrintLine(1, CStr(8))           'Layername
                                    PrintLine(1, strCurrentDXFLayerName)
                                    plfirstPt = True
                                End If

                            Case esriGeometryType.esriGeometryCircularArc
                                ' Is the previous command NOT an Arc ?
                                If Not plfirstPt Then
                                    'write polyline last segment codes
                                    PrintLine(1, CStr(0))
                                    PrintLine(1, "SEQEND")
                                    PrintLine(1, 8)
                                    PrintLine(1, strCurrentDXFLayerName)
                                End If
                                ptCircleArc = pSeg

                                'Arc codes
                                PrintLine(1, CStr(0))
                                PrintLine(1, "ARC")
                                PrintLine(1, CStr(8))                                'Layername
                                PrintLine(1, strCurrentDXFLayerName)
                                PrintLine(1, 10)                                      'Center Point X
                                PrintLine(1, ptCircleArc.CenterPoint.X)
                                PrintLine(1, 20)                                      'Center Point Y
                                PrintLine(1, ptCircleArc.CenterPoint.Y)
                                PrintLine(1, 40)                                      'Radius
                                PrintLine(1, ptCircleArc.Radius)
                                ' DXF arcs always run counterclockwise from the group 50 angle to
                                ' the group 51 angle, so a clockwise arc is written with its end
                                ' angles swapped; the same curve is then traced the other way.
                                If ptCircleArc.IsCounterClockwise Then
                                    PrintLine(1, 50)                                      'From angle
                                    ' Angles are converted from radians to degrees, e.g. a
                                    ' FromAngle of 1.5708 gives about 90.
                                    PrintLine(1, CStr(ptCircleArc.FromAngle * 180 / 3.14159265358979))
                                    PrintLine(1, 51)                                      'To angle
                                    PrintLine(1, CStr(ptCircleArc.ToAngle * 180 / 3.14159265358979))
                                Else
                                    PrintLine(1, 50)                                      'From angle
                                    PrintLine(1, CStr(ptCircleArc.ToAngle * 180 / 3.14159265358979))
                                    PrintLine(1, 51)                                      'To angle
                                    PrintLine(1, CStr(ptCircleArc.FromAngle * 180 / 3.14159265358979))
                                End If
                                ' Force the collection to be an Arc
                                ptCircleArc = pSeg
                                ' After an arc no POLYLINE is open, so a following straight
                                ' segment opens a new one that starts at its own FromPoint.
                                plfirstPt = True
                        End Select
                    Next
                    ' This closes a POLYLINE left open only when the part ends on a segment type
                    ' the Select ignores; runs ending on a line were closed inside the loop, and
                    ' arcs leave nothing open.
                    If Not plfirstPt Then
                        'write polyline last segment codes
                        PrintLine(1, CStr(0))
                        PrintLine(1, "SEQEND")
                        PrintLine(1, CStr(8))           'Layername
                        PrintLine(1, strCurrentDXFLayerName)
                    End If
                Next
            ElseIf pShape.GeometryType = esriGeometryType.esriGeometryPath Then

                Dim pSegColl As ISegmentCollection
                Dim lnIndex2 As Long
                Dim pSeg As ISegment
                Dim ptCircleArc As ICircularArc


                ' A single path has no parts to loop over and is not projected as a whole; instead
                ' each point read below is projected on its own before it is written.
                pSegColl = pShape

                plfirstPt = True

                For lnIndex2 = 0 To pSegColl.SegmentCount - 1
                    pSeg = pSegColl.Segment(lnIndex2)

                    Select Case pSeg.GeometryType


                        Case esriGeometryType.esriGeometryLine
                            If plfirstPt Then
                                'write polyline codes
                                PrintLine(1, CStr(0))
                                PrintLine(1, "POLYLINE")
                                PrintLine(1, CStr(8))           'Layername
                                PrintLine(1, strCurrentDXFLayerName)
                                PrintLine(1, CStr(66))          'Flag for the VERTICES: Must be set to 1
                                PrintLine(1, CStr(1))
                                PrintLine(1, CStr(62))          'Color
                                PrintLine(1, pCADLayerColor)
                                PrintLine(1, CStr(6))           'Linetype
                                PrintLine(1, pCADLineType)
                                PrintLine(1, CStr(39))          'Thickness
                                PrintLine(1, strCODEValue)


                                'write vertex codes
                                PrintLine(1, CStr(0))
                                PrintLine(1, "VERTEX")
                                PrintLine(1, CStr(8))
                                PrintLine(1, strCurrentDXFLayerName)

                                ' The start vertex is projected before writing so it shares map
                                ' units with the ToPoint vertices written for later segments.
                                pPt = pSeg.FromPoint
                                pPt.Project(m_pMap.SpatialReference)


                                PrintLine(1, 10)                              'Point X
                                PrintLine(1, pPt.X)
                                PrintLine(1, 20)                              'Point Y
                                PrintLine(1, pPt.Y)

                                plfirstPt = False

                            End If

                            'write vertex codes
                            PrintLine(1, CStr(0))
                            PrintLine(1, "VERTEX")
                            PrintLine(1, CStr(8))
                            PrintLine(1, strCurrentDXFLayerName)

                            ' Every straight segment contributes its projected end point, so a run
                            ' of n segments gives n+1 vertices.
                            pPt = pSeg.ToPoint
                            pPt.Project(m_pMap.SpatialReference)

                            PrintLine(1, 10)                              'Point X
                            PrintLine(1, pPt.X)
                            PrintLine(1, 20)                              'Point Y
                            PrintLine(1, pPt.Y)
                            If lnIndex2 = pSegColl.SegmentCount - 1 Then
                                'write polyline last segment codes
                                PrintLine(1, CStr(0))
                                PrintLine(1, "SEQEND")
                                PrintLine(1, CStr(8))           'Layername
                                PrintLine(1, strCurrentDXFLayerName)
                                plfirstPt = True
                            End If

                        Case esriGeometryType.esriGeometryCircularArc
                            ' Is the previous command NOT an Arc ?
                            If Not plfirstPt Then
                                'write polyline last segment codes
                                PrintLine(1, CStr(0))
                                PrintLine(1, "SEQEND")
                                PrintLine(1, 8)
                                PrintLine(1, strCurrentDXFLayerName)
                            End If
                            ptCircleArc = pSeg

                            'Arc codes
                            PrintLine(1, CStr(0))
                            PrintLine(1, "ARC")
                            PrintLine(1, CStr(8))                                'Layername
                            PrintLine(1, strCurrentDXFLayerName)

                            ' The centre point is projected into map units before it is written
                            ' and before it is used in the radius calculation below.
                            pPt = ptCircleArc.CenterPoint
                            pPt.Project(m_pMap.SpatialReference)

                            PrintLine(1, 10)                                      'Center Point X
                            PrintLine(1, pPt.X)
                            PrintLine(1, 20)                                      'Center Point Y
                            PrintLine(1, pPt.Y)
                            PrintLine(1, 40)                                      'Radius
                            Dim pArcPt As IPoint = ptCircleArc.FromPoint
                            pArcPt.Project(m_pMap.SpatialReference)
                            ' The radius is recomputed as the distance from the projected centre
                            ' to the projected start point, so it is in the same units as the
                            ' centre. Example: centre (0,0) and start (3,4) give a radius of 5.
                            PrintLine(1, Sqrt((pArcPt.X - pPt.X) ^ 2 + (pArcPt.Y - pPt.Y) ^ 2))
                            ' As in the polyline branch, clockwise arcs have their angles swapped
                            ' to fit DXF's counterclockwise rule.
                            If ptCircleArc.IsCounterClockwise Then
                                PrintLine(1, 50)                                      'From angle
                                PrintLine(1, CStr(ptCircleArc.FromAngle * 180 / 3.14159265358979))
                                PrintLine(1, 51)                                      'To angle
                                PrintLine(1, CStr(ptCircleArc.ToAngle * 180 / 3.14159265358979))
                            Else
                                PrintLine(1, 50)                                      'From angle
                                PrintLine(1, CStr(ptCircleArc.ToAngle * 180 / 3.14159265358979))
                                PrintLine(1, 51)                                      'To angle
                                PrintLine(1, CStr(ptCircleArc.FromAngle * 180 / 3.14159265358979))
                            End If
                            ' Force the collection to be an Arc
                            ptCircleArc = pSeg
                            ' Resetting here means a later straight segment begins a fresh
                            ' POLYLINE instead of adding vertices to the one the arc closed.
                            plfirstPt = True
                    End Select
                Next
                ' Needed only when the path ends on an ignored segment type while a POLYLINE is
                ' still open; the other endings have already written SEQEND.
                If Not plfirstPt Then
                    'write polyline last segment codes
                    PrintLine(1, CStr(0))
                    PrintLine(1, "SEQEND")
                    PrintLine(1, CStr(8))           'Layername
                    PrintLine(1, strCurrentDXFLayerName)
                End If

            End If

        Catch ex As Exception
            ' Any exception stops writing the rest of the shape and reports it in a message box;
            ' records already printed stay in the file, so the DXF may hold a POLYLINE with no
            ' SEQEND.
            MsgBox("Write_Polyline: " & ex.Message)
        End Try
    End Sub

    'Create LWPOLYLINE
    Public Sub write_lwpolyline(ByVal pShape As IGeometry, _
                               ByVal strCurrentDXFLayerName As String, _
                               ByVal pCADLayerColor As String, _
                               ByVal pCADLineType As String, _
                               ByVal strCODEValue As String)
        ' Writes one LWPOLYLINE record per part. Expects file number 1 to be open, and the shape
        ' must be a geometry collection of point collections, or the cast fails into the handler
        ' below.
        Try
            Dim blnFirst As Boolean = True
            Dim lngCount As Long
            '' Added 20090508 : Multi Part Geom ''
            Dim pVertex As IPoint
            ' Projecting the whole shape first means every vertex read in the loops below is
            ' already in map units.
            pShape.Project(m_pMap.SpatialReference)
            Dim pGeomColl As IGeometryCollection = pShape
            Dim lngPart As Long
            ' Each part becomes a separate LWPOLYLINE entity, so a two-part polyline produces two
            ' entities on the same layer with the same color, linetype and code.
            For lngPart = 0 To pGeomColl.GeometryCount - 1
                ' Each part is read as a plain point collection, so only its vertices are used;
                ' any arc between two vertices is written as a straight edge.
                Dim pPointCol As IPointCollection = pGeomColl.Geometry(lngPart)

                PrintLine(1, CStr(0))
                PrintLine(1, "LWPOLYLINE")
                PrintLine(1, CStr(8))           'Layername
                PrintLine(1, strCurrentDXFLayerName)

                PrintLine(1, CStr(62))          'Color
                PrintLine(1, pCADLayerColor)
                PrintLine(1, CStr(6))           'Linetype
                PrintLine(1, pCADLineType)
                PrintLine(1, CStr(39))          'Thickness
                PrintLine(1, strCODEValue)

                ' Group 90 must equal the number of X/Y pairs that follow. LWPOLYLINE has no
                ' VERTEX or SEQEND records. An empty shape has no parts and writes nothing.
                PrintLine(1, CStr(90))      'Number of vertices
                PrintLine(1, pPointCol.PointCount)

                ' Vertices are written in stored order, each as a group 10 X followed by a group
                ' 20 Y, which must keep the count above in step with the pairs written.
                For lngCount = 0 To pPointCol.PointCount - 1
                    pVertex = pPointCol.Point(lngCount)
                    PrintLine(1, 10)                              'Point X
                    PrintLine(1, pVertex.X)
                    PrintLine(1, 20)                              'Point Y
                    PrintLine(1, pVertex.Y)
                Next
            Next

        Catch ex As Exception
            ' Failures are reported the same way as in write_polyline; an LWPOLYLINE whose vertex
            ' list was cut short stays in the file with a count larger than the pairs written.
            MsgBox("Write_Polyline: " & ex.Message)
        End Try
    End Sub

#End Region

End Class
