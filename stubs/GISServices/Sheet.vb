' Stand-in for GISServices.Sheet, the map-sheet library: the outline of a sheet by its number under
' the national standard for sheet division and numbering (GB/T 13989). StandardMapNO reads the
' numbers that Utilities.IsMapNumNoMessage accepts: a 1:1,000,000 sheet (row letter A-V or 1-9 and
' a column, "J50") or one of its sheets at scale letter B to H ("J50D010010": scale letter, row
' counted from the north, column from the west). LargeScaleMapNO reads the square sheets numbered by
' their south-west corner in km, "X-Y" (X north, Y east, in the map's projected metres). Each returns
' a closed four-corner polygon in the given spatial reference (projected through the Geometry
' stand-in when it is projected), or Nothing for a number it cannot read.
Imports ESRI.ArcGIS.Geometry

Namespace GISServices.Sheet

    Public Class StandardMapNO
        ''' <summary>Sheet width and height in arc-seconds by scale letter.</summary>
        Private Shared ReadOnly Sizes As New Dictionary(Of Char, Double()) From {
            {"B"c, {10800, 7200}}, {"C"c, {5400, 3600}}, {"D"c, {1800, 1200}}, {"E"c, {900, 600}},
            {"F"c, {450, 300}}, {"G"c, {225, 150}}, {"H"c, {112.5, 75}}}

        Public Shared Function GetPolygonFromMapNO(ByVal mapNo As String, ByVal sr As ISpatialReference) As IPolygon
            Dim no = If(mapNo, "").Trim().ToUpperInvariant()
            If no.Length <> 3 AndAlso no.Length <> 10 Then Return Nothing
            Dim row = "ABCDEFGHIJKLMNOPQRSTUV".IndexOf(no(0)) + 1
            If row = 0 AndAlso no(0) >= "1"c AndAlso no(0) <= "9"c Then row = AscW(no(0)) - AscW("0"c)
            Dim col = Digits(no, 1, 2)
            If row = 0 OrElse col < 1 OrElse col > 60 Then Return Nothing
            ' The 1:1,000,000 sheet: 6 degrees of longitude from 180 W, 4 degrees of latitude from the equator.
            Dim west = (col - 31) * 6.0, south = (row - 1) * 4.0, w = 6.0, h = 4.0
            If no.Length = 10 Then
                If Not Sizes.ContainsKey(no(3)) Then Return Nothing
                w = Sizes(no(3))(0) / 3600 : h = Sizes(no(3))(1) / 3600
                Dim r = Digits(no, 4, 3), c = Digits(no, 7, 3), n = CInt(6 / w)
                If r < 1 OrElse r > n OrElse c < 1 OrElse c > n Then Return Nothing
                west += (c - 1) * w
                south += 4 - r * h
            End If
            Return Outline(west, south, w, h, GeographicOf(sr), sr)
        End Function

        ''' <summary>The number of count digits at start, or -1.</summary>
        Private Shared Function Digits(ByVal s As String, ByVal start As Integer, ByVal count As Integer) As Integer
            Dim v As Integer
            If Not Integer.TryParse(s.Substring(start, count), Globalization.NumberStyles.None, Nothing, v) Then Return -1
            Return v
        End Function

        Private Shared Function GeographicOf(ByVal sr As ISpatialReference) As ISpatialReference
            If TypeOf sr Is IProjectedCoordinateSystem Then Return CType(sr, IProjectedCoordinateSystem).GeographicCoordinateSystem
            Return sr
        End Function

        ''' <summary>The ring west-north, east-north, east-south, west-south, closed, taken from one system into another.</summary>
        Friend Shared Function Outline(ByVal west As Double, ByVal south As Double, ByVal w As Double, ByVal h As Double, ByVal from As ISpatialReference, ByVal sr As ISpatialReference) As IPolygon
            Dim pg As New Polygon()
            Dim xs = {west, west + w, west + w, west, west}, ys = {south + h, south + h, south, south, south + h}
            For i = 0 To 4
                pg.AddPoint(New Point(xs(i), ys(i)))
            Next
            pg.SpatialReference = from
            pg.Project(sr)
            Return pg
        End Function
    End Class

    Public Class LargeScaleMapNO
        Public Shared Function GetPolygonFromLargeMapNO(ByVal mapNo As String, ByVal sr As ISpatialReference) As IPolygon
            Dim parts = If(mapNo, "").Trim().Split("-"c)
            Dim x, y As Double
            Dim inv = Globalization.CultureInfo.InvariantCulture
            If parts.Length <> 2 OrElse Not TypeOf sr Is IProjectedCoordinateSystem Then Return Nothing
            If Not Double.TryParse(parts(0), Globalization.NumberStyles.AllowDecimalPoint, inv, x) OrElse
               Not Double.TryParse(parts(1), Globalization.NumberStyles.AllowDecimalPoint, inv, y) Then Return Nothing
            ' The corner is given to 1 km at 1:5000 (2 km sheets), 0.1 km at 1:2000 and 1:1000 (1 km
            ' sheets on whole km, else 0.5 km) and 0.01 km at 1:500 (0.25 km sheets).
            Dim decimals = parts.Max(Function(p) If(p.Contains("."), p.Length - p.IndexOf("."c) - 1, 0))
            Dim size As Double
            Select Case decimals
                Case 0 : size = 2
                Case 1 : size = If(x = Math.Floor(x) AndAlso y = Math.Floor(y), 1, 0.5)
                Case 2 : size = 0.25
                Case Else : Return Nothing
            End Select
            Return StandardMapNO.Outline(y * 1000, x * 1000, size * 1000, size * 1000, sr, sr)
        End Function
    End Class

End Namespace
