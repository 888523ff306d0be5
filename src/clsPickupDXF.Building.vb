' Writes the pieces of an ASCII DXF drawing to file number 1, which must already be open when any
' of these methods runs. Every line is a DXF group code followed by its value on the next line.
' The shared m_pPolygon field supplies the drawing extents. Each method writes only one fragment,
' so the output is valid DXF only when callers nest them as header, then tables with layer
' entries, then entities, then EOF.
Imports System.Math
Imports ESRI.ArcGIS.Geometry

Partial Public Class clsPickupDXF
#Region "DXF Building"
    ''' <summary>
    ''' Must run between DXFBeginHeader and DXFEndHeader, with m_pPolygon already set. Group 9 names
    ''' each header variable and groups 10/20 carry X/Y. Here $LIMMIN and $LIMMAX come from the
    ''' envelope's corners and $VIEWSIZE from its width.
    ''' </summary>
    Private Sub DXFLimits()
        PrintLine(1, "   9")
        PrintLine(1, "$LIMMIN")
        PrintLine(1, "   10")
        PrintLine(1, m_pPolygon.Envelope.LowerLeft.X)
        PrintLine(1, "   20")
        PrintLine(1, m_pPolygon.Envelope.LowerLeft.Y)

        PrintLine(1, "   9")
        PrintLine(1, "$LIMMAX")
        PrintLine(1, "   10")
        PrintLine(1, m_pPolygon.Envelope.UpperRight.X)
        PrintLine(1, "   20")
        PrintLine(1, m_pPolygon.Envelope.UpperRight.Y)

        PrintLine(1, "   9")
        PrintLine(1, "$VIEWSIZE")
        PrintLine(1, "   40")
        PrintLine(1, m_pPolygon.Envelope.Width)
    End Sub
    Private Sub DXFLayer(ByVal LayerName As String, ByVal Color As Integer, ByVal LineType As String)
        ' An empty line type falls back to CONTINUOUS. The entry is written with flags 0 (group
        ' 70) and the given colour number (group 62).
        If LineType = "" Then LineType = "CONTINUOUS"
        PrintLine(1, "   0")
        PrintLine(1, "LAYER")
        PrintLine(1, "   2")
        PrintLine(1, LayerName)
        PrintLine(1, "   70")
        PrintLine(1, "0")
        PrintLine(1, "   62")
        PrintLine(1, Color)
        PrintLine(1, "   6")
        PrintLine(1, LineType)
    End Sub
    ''' <summary>
    ''' Writes the defpoints 13/23/33 and 14/24/34 as given. The dimension line point 10/20/30 is
    ''' the end minus the offset, and the text point 11/21/31 is the midpoint. For example, begin
    ''' (0,0), end (10,0) and offset (0,-2) give a line point of (10,2) and text at (5,0).
    ''' </summary>
    Private Sub DXFDimension(ByVal Xbegin As Single, ByVal Ybegin As Single, ByVal Zbegin As Single, ByVal Xend As Single, ByVal Yend As Single, ByVal Zend As Single, ByVal OffcetX As Single, ByVal OffcetY As Single, ByVal Layer As String, ByVal Color As Integer)
        If Layer = "" Then Layer = "0"
        PrintLine(1, "   0")
        PrintLine(1, "DIMENSION")
        PrintLine(1, "   2")
        PrintLine(1, "*MODEL_SPACE")
        PrintLine(1, "   13")
        PrintLine(1, Xbegin)
        PrintLine(1, "   23")
        PrintLine(1, Ybegin)
        PrintLine(1, "   33")
        PrintLine(1, Zbegin)
        PrintLine(1, "   14")
        PrintLine(1, Xend)
        PrintLine(1, "   24")
        PrintLine(1, Yend)
        PrintLine(1, "   34")
        PrintLine(1, Zend)
        PrintLine(1, "   10")
        PrintLine(1, Xend - OffcetX)
        PrintLine(1, "   20")
        PrintLine(1, Yend - OffcetY)
        PrintLine(1, "   30")
        PrintLine(1, Zend)
        PrintLine(1, "   11")
        PrintLine(1, (Xbegin + Xend) / 2)
        PrintLine(1, "   21")
        PrintLine(1, (Ybegin + Yend) / 2)
        PrintLine(1, "   31")
        PrintLine(1, (Zbegin + Zend) / 2)

        PrintLine(1, "   8")
        PrintLine(1, Layer)
        ' When Color is 0, group 62 is omitted, so the entity keeps DXF's default BYLAYER colour.
        If Color <> 0 Then
            PrintLine(1, "   62")
            PrintLine(1, Color)
        End If

    End Sub
    Private Sub DXFBeginEntities()
        PrintLine(1, "   0")
        PrintLine(1, "SECTION")
        PrintLine(1, "   2")
        PrintLine(1, "ENTITIES")
    End Sub
    ''' <summary>
    ''' LayersCount goes into group 70, which DXF reads as the table's maximum entry count.
    ''' </summary>
    Private Sub DXFBeginLayerTable(ByVal LayersCount As Integer)
        PrintLine(1, "   0")
        PrintLine(1, "TABLE")
        PrintLine(1, "   2")
        PrintLine(1, "LAYER")
        PrintLine(1, "   70")
        PrintLine(1, LayersCount)
    End Sub
    Private Sub DXFBeginTables()
        PrintLine(1, "   0")
        PrintLine(1, "SECTION")
        PrintLine(1, "   2")
        PrintLine(1, "TABLES")

    End Sub

    ''' <summary>
    ''' Writes the same ENDSEC as DXFEndHeader and DXFEndTables. The separate names only mark which
    ''' section is being closed.
    ''' </summary>
    Private Sub DXFEndEntities()
        PrintLine(1, "   0")
        PrintLine(1, "ENDSEC")
    End Sub

    Private Sub DXFEndFile()
        PrintLine(1, "   0")
        PrintLine(1, "EOF")
    End Sub

    Private Sub DXFEndHeader()
        PrintLine(1, "   0")
        PrintLine(1, "ENDSEC")
    End Sub
    Private Sub DXFEndTable()
        PrintLine(1, "   0")
        PrintLine(1, "ENDTAB")

    End Sub
    Private Sub DXFEndTables()
        PrintLine(1, "   0")
        PrintLine(1, "ENDSEC")

    End Sub

    Private Sub DXFBeginHeader()
        PrintLine(1, "   0")
        PrintLine(1, "SECTION")
        PrintLine(1, "   2")
        PrintLine(1, "HEADER")
    End Sub

#End Region

End Class
