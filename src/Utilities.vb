' Shared ArcObjects helpers for the application. They estimate spatial index grid sizes from
' feature extents and parse map sheet numbers into validated corner points and a sheet polygon.
' They also copy attributes between features, clip line features against a sheet polygon and
' insert the results, export a sheet's metadata row to a text file, and write a workspace's
' feature classes out through a DwgWriter component. GetPolygonForMapNum depends on
' GetCoordinateForMapNum, which repeats the parsing rules of IsMapNum and IsMapNumNoMessage, and
' SplitAndGetLineFeature depends on CopyAttributes. The module-level gDBConnect and gcmdSQL are
' late-bound objects that ExportMeta and RecordToTable expect to be ready before they are called.
' Many routines report failure by returning False or Nothing, several after showing a message box.
Imports System.IO
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Array
Imports System.Math
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Output
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ADODB

Public Module Utilities
    '--------------------------------------------------------- -
    ' 量测常量定义
    '--------------------------------------------------------- +
    Public Const Pi As Double = 3.14159265358979

    ''' <summary>
    ''' Evaluated once when the module is first used, so it holds the folder of the running
    ''' application assembly, not the current working directory.
    ''' </summary>
    Public g_sAppPath As String = My.Application.Info.DirectoryPath       '获取当前路径
    ''' <summary>
    ''' Late-bound ADO connection; ExportMeta passes it straight to Recordset.Open, so it must
    ''' already be open before that call.
    ''' </summary>
    Public gDBConnect As Object
    ''' <summary>
    ''' Late-bound command object; RecordToTable only assigns CommandText and calls Execute, so its
    ''' connection has to be configured before any call.
    ''' </summary>
    Public gcmdSQL As Object
    Public gUserID As Long

#Region "地理处理"

    '
    '创建RGB颜色
    '
    Private Function GetRGBColor(ByRef pRed As Integer, ByRef pGreen As Integer, ByRef pBlue As Integer) As IRgbColor
        ' Builds a new RgbColor from the three channel values. Any failure is swallowed and
        ' Nothing is returned, so callers get a null color rather than an exception.
        Try
            Dim pColor As New RgbColorClass
            With pColor
                .Red = pRed
                .Green = pGreen
                .Blue = pBlue
                .UseWindowsDithering = True
            End With
            Return pColor
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    '
    '创建缺省文字符号
    '
    Public Function CreateDefaultTextSymbol() As ITextSymbol
        ' Produces a fresh black text symbol in the 宋体 font at size 10. Each call returns a new
        ' object, so a caller can change it without affecting other symbols; any error yields
        ' Nothing.
        Try
            Dim textSymbol As New TextSymbolClass
            Dim stdFont As stdole.IFontDisp = New stdole.StdFontClass
            stdFont.Name = "宋体"
            stdFont.Size = 10
            textSymbol.Font = stdFont
            With textSymbol
                .Color = GetRGBColor(0, 0, 0)
            End With
            Return CType(textSymbol, ITextSymbol)

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

#End Region


#Region "创建索引格网"

    ''' <summary>
    ''' Estimates a spatial index grid size for a line or polygon class by sampling up to 1000
    ''' features' extents. It reads the features through IN-list queries on the first field and
    ''' tracks three values: the largest longer side, the smallest shorter side and a running sum of
    ''' short/long side ratios. It then returns either the midpoint of the smallest and largest
    ''' sizes or half the largest size, depending on how square the shapes are on average. Point
    ''' classes are passed to DefaultIndexGridPoint.
    ''' </summary>
    Public Function DefaultIndexGrid(ByVal InFC As ESRI.ArcGIS.Geodatabase.IFeatureClass) As Double

        Dim iCurDXPath As Double
        Dim iCurDYPath As Double
        Dim iCurRatioPath As Double
        Dim iCurFeatureCount As Long
        Dim mPath As Long
        Dim i As Long, mBatch As Long, mPathPerBatch As Long
        Dim pFeature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim strSQL As String, mColl As New Collection
        Dim pEnvelope As ESRI.ArcGIS.Geometry.IEnvelope
        Dim vLogPos() As Object
        Dim mPathCount As Long
        Dim pFld As ESRI.ArcGIS.Geodatabase.IField
        Dim pFlds As ESRI.ArcGIS.Geodatabase.IFields
        Dim strMaxFld As String
        Dim pFCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim pQF As ESRI.ArcGIS.Geodatabase.IQueryFilter

        ' Fallback size returned when the class has fewer than two features.
        Dim dGridSize As Double = 1000

        ' Seeds: the maximum starts at 0 and the minimum at 1e12 so the first extent replaces
        ' both; the ratio sum starts at 1.0, not 0, so it is always one higher than the sum of the
        ' sampled ratios.
        Dim iMaxDXPath As Double = 0
        Dim iMinDXPath As Double = 1000000000000.0#
        Dim iMinEDXPath As Double = 1.0#

        vLogPos = New Object() {New Object() {"minext", 5, -1, False}}

        ' One less than the feature count. It is the upper bound of the sampled ID range, so a
        ' class with 0 or 1 features takes the early return.
        mPathCount = InFC.FeatureCount(Nothing) - 1

        If mPathCount <= 0 Then Return dGridSize

        ' Point and multipoint classes are sized by area per feature of the whole layer extent
        ' instead of per-feature extents.
        If InFC.ShapeType = esriGeometryType.esriGeometryMultipoint Or InFC.ShapeType = esriGeometryType.esriGeometryPoint Then Return DefaultIndexGridPoint(InFC)

        ' Sample count, capped at 1000. E.g. 500 features give mPathCount 499 and mBatch 499,
        ' while 5000 features give mBatch 1000.
        mBatch = mPathCount * 1
        If mBatch > 1000 Then mBatch = 1000

        pFlds = InFC.Fields
        ' The first field's name is used in the IN clause, so the sampled numbers are matched
        ' against the values of whichever field comes first in the class.
        pFld = pFlds.Field(0)
        strMaxFld = pFld.Name

        ' Queues candidate ID values from 1 upward, spaced by mPathCount / mBatch. With mPathCount
        ' 499 and mBatch 499 the step is 1, so every value from 1 to 499 is queued. Values that
        ' match no row simply return nothing from the query.
        For mPath = 1 To mPathCount Step mPathCount / mBatch
            mColl.Add(mPath)
        Next

        'loop through each batch of paths and find the total height and width
        For i = 0 To mColl.Count() - 1 Step 250
            ' Queries go in chunks of at most 250 values to keep each IN list bounded; 600 queued
            ' values give chunks of 250, 250 and 100. Collection indexes start at 1, so item i + j
            ' runs from i + 1 to i + 250.
            mPathPerBatch = Min(mColl.Count() - i, 250)

            strSQL = strMaxFld & " IN("
            For j As Long = 1 To mPathPerBatch
                strSQL = strSQL & mColl(i + j) & ","
            Next
            ' Drops the trailing comma left by the loop and closes the list, e.g. '<field>
            ' IN(1,2,3,' becomes '<field> IN(1,2,3)'.
            strSQL = Mid(strSQL, 1, Len(strSQL) - 1) & ")"

            pQF = New QueryFilter
            pQF.WhereClause = strSQL
            ' A recycling cursor reuses one feature object per row. That works here because only
            ' the extent is read before NextFeature moves on.
            pFCursor = InFC.Search(pQF, True)
            pFeature = pFCursor.NextFeature
            While Not pFeature Is Nothing

                pEnvelope = pFeature.Extent
                ' Longest side of any sampled extent so far.
                iMaxDXPath = Max(iMaxDXPath, Max(pEnvelope.Width, pEnvelope.Height))

                ' Shortest side of any sampled extent so far. It drops to 0 as soon as any feature
                ' has a zero-width or zero-height extent and stays there.
                iMinDXPath = Min(iMinDXPath, Min(pEnvelope.Width, pEnvelope.Height))

                ' While the running minimum is non-zero, each feature adds its short/long side
                ' ratio, which lies between 0 and 1: 1 for a square extent, near 0 for a thin
                ' line. Once the minimum has reached 0, every later feature adds only 0.0001,
                ' which also avoids dividing by a zero longer side.
                If iMinDXPath <> 0 Then
                    iMinEDXPath = iMinEDXPath + Min(pEnvelope.Width, pEnvelope.Height) / Max(pEnvelope.Width, pEnvelope.Height)
                Else
                    iMinEDXPath = iMinEDXPath + 0.0001
                End If
                pFeature = pFCursor.NextFeature
            End While
        Next

        'calculate the search grid based on the average width and height

        If iMinEDXPath / mBatch > 0.5 Then
            ' An average ratio above 0.5 (roughly square shapes) returns the midpoint of the
            ' smallest and largest sides: with min 10 and max 90 that is 10 + 80 / 2 = 50.
            ' Otherwise, for elongated shapes, half the largest side is used: 90 / 2 = 45. The
            ' ratio sum is divided by mBatch even when some queued values matched no feature.
            Return ((iMinDXPath + (iMaxDXPath - iMinDXPath) / 2) * 1)
        Else
            Return (iMaxDXPath / 2 * 1)
        End If

    End Function

    ''' <summary>
    ''' Inside this module these members take precedence over the imported System.Math Min and Max,
    ''' so every unqualified Min or Max here compares late-bound Objects. IIf evaluates both
    ''' arguments and returns the chosen one as Object; on equal values both helpers return v2.
    ''' </summary>
    Private Function Min(ByVal v1 As Object, ByVal v2 As Object) As Object
        Return IIf(v1 < v2, v1, v2)
    End Function
    Private Function Max(ByVal v1 As Object, ByVal v2 As Object) As Object
        Return IIf(v1 > v2, v1, v2)
    End Function

    ''' <summary>
    ''' Grid size for point classes: the square root of the dataset extent area per feature, i.e.
    ''' the side of a square cell holding one feature on average if features were spread evenly. An
    ''' extent of 10000 by 4000 with 400 features gives sqrt(40,000,000 / 400) = sqrt(100,000) ≈
    ''' 316.2.
    ''' </summary>
    Public Function DefaultIndexGridPoint(ByVal InFC As ESRI.ArcGIS.Geodatabase.IFeatureClass) As Double

        Dim pEn As ESRI.ArcGIS.Geometry.IEnvelope
        Dim iGridSize As Double, dblArea As Double, lngFCount As Long
        Dim pGeoDS As ESRI.ArcGIS.Geodatabase.IGeoDataset

        pGeoDS = InFC
        pEn = pGeoDS.Extent

        lngFCount = InFC.FeatureCount(Nothing)

        ' An empty class or an empty extent falls back to 1000, which also avoids a division by
        ' zero. Or evaluates both sides, so IsEmpty is read even when the count is 0.
        If lngFCount = 0 Or pEn.IsEmpty Then
            DefaultIndexGridPoint = 1000
        Else
            dblArea = pEn.Height * pEn.Width
            DefaultIndexGridPoint = Math.Sqrt(dblArea / lngFCount)
        End If

        pGeoDS = Nothing
        pEn = Nothing

    End Function

#End Region


    ''' <summary>
    ''' Wraps the given segment collection as the content of a new polyline. On any error a message
    ''' box is shown and the function returns Nothing, so callers must check the result.
    ''' </summary>
    Public Function BuildPolyline(ByVal pSegColl As ISegmentCollection) As IPolyline
        On Error GoTo ErrorHandler
        Dim pGeoColl As IGeometryCollection
        Dim pSegment As ISegment
        'Add the new target segments (segments from the split line) to the polyline
        'Set up a new polyline
        pGeoColl = New ESRI.ArcGIS.Geometry.Polyline
        ' AddGeometries is given a count of 1 and the segment collection as the geometry to add.
        pGeoColl.AddGeometries(1, pSegColl)
        BuildPolyline = pGeoColl
        Exit Function

ErrorHandler:
        MsgBox("Error " & Err.Number & ": " & Err.Description & vbCrLf & "In " & Err.Source & " at DivideLineFeature.BUILDPOLYLINE")
    End Function

    '
    '分割线
    '
    Public Function SplitPolyline(ByVal pPolyline As IPolyline, ByVal pSplitPoints As IPointCollection) As IGeometryCollection
        ' Splits the polyline at the vertices of pSplitPoints through IPolycurve2.SplitAtPoints,
        ' with projection onto the curve and part creation turned on, so each split point can
        ' start a new part. pPC2 is the same object as pPolyline seen through another interface,
        ' so the caller's polyline is changed in place and both return paths hand back that same
        ' object. Errors show a message box and return Nothing.
        On Error GoTo ErrorHandler
        Dim pEnumVertex As IEnumVertex
        pEnumVertex = pSplitPoints.EnumVertices
        Dim pEnumSplitPoint As IEnumSplitPoint
        Dim pGeometryCol As IGeometryCollection
        Dim pPC2 As IPolycurve2 = pPolyline

        pEnumSplitPoint = pPC2.SplitAtPoints(pEnumVertex, True, True, -1)


        ' When no split took place, the input is returned as it is.
        If pEnumSplitPoint.SplitHappened = False Then
            Return pPolyline
        End If

        Return pPC2

ErrorHandler:
        MsgBox("Error " & Err.Number & ": " & Err.Description & vbCrLf & "In " & Err.Source & " at SplitPolyline")
    End Function

    '
    '判断表是否存在，存在则删除
    '
    Public Function TableExistsAndDelete(ByVal strName As String, ByVal pFeatureWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace) As Boolean
        ' The result means "no table of this name is left". It is True when OpenTable fails or
        ' when the table was deleted, and False when the table exists but CanDelete refuses. If
        ' Delete itself throws, the outer Catch keeps the result False. A table that never existed
        ' and one that was just deleted give the same result.
        Dim bResult As Boolean = False
        Dim pTable As ESRI.ArcGIS.Geodatabase.ITable
        Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset
        Try
            Try
                ' Any exception from OpenTable, whatever its cause, is treated as the table being
                ' absent.
                pTable = pFeatureWorkspace.OpenTable(strName)
            Catch ex As Exception
                bResult = True
                Return bResult
            End Try
            If Not pTable Is Nothing Then
                pDataset = pTable
                If pDataset.CanDelete() Then
                    pDataset.Delete()
                    bResult = True
                Else
                    bResult = False
                    Return bResult
                End If
            End If
        Catch ex1 As Exception

        End Try
        Return bResult
    End Function

    '
    '判断表是否存在
    '
    Public Function TableExists(ByVal strName As String, ByVal pFeatureWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace) As Boolean
        ' True only if OpenTable returns without throwing; any exception yields False. The opened
        ' table is not used further.
        Dim bResult As Boolean = False
        Try
            Try
                Dim pTable As ESRI.ArcGIS.Geodatabase.ITable = pFeatureWorkspace.OpenTable(strName)
                bResult = True
            Catch ex As Exception
                Return bResult
            End Try
        Catch ex1 As Exception

        End Try
        Return bResult
    End Function

    '
    ' Create a Default Spatial Reference
    '
    Public Function CreateXiAn80GeographicCoordinateSystem() As ISpatialReference
        ' Builds a geographic coordinate system from factory code 4610 through
        ' SpatialReferenceEnvironment. Each call creates a new factory and a new reference object.
        Dim pSpatialReferenceFactory As ISpatialReferenceFactory = New ESRI.ArcGIS.Geometry.SpatialReferenceEnvironment()
        Return pSpatialReferenceFactory.CreateGeographicCoordinateSystem(4610)
    End Function

#Region "图号计算"

    ''' <summary>
    ''' 判断图号是否正确
    ''' </summary>
    ''' <param name="sMapNum">全国1：100万图号</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsMapNumNoMessage(ByVal sMapNum As String) As Boolean
        ' Silent counterpart of IsMapNum: the same checks, but failures only return False. Two
        ' layouts are accepted. A three-character number is a row letter plus a two-digit column,
        ' e.g. J50. A ten-character number adds a scale letter, a three-digit row index and a
        ' three-digit column index, e.g. J50D003004. Any conversion error, such as a non-numeric
        ' column, jumps to ErrorHandler and returns False.
        On Error GoTo ErrorHandler
        Dim xConst As Long
        Dim dbDb, dbMx, dbMy, db1, db2 As Double
        Dim jiaotubiao, wz As Integer
        Dim hangx, hangy As String
        Dim pcsjd As String
        Dim pcsjf As String
        Dim pcsjb, pcsjx, pcsjyx As Long
        Dim dblDx, dblDy As Double

        Dim jianju As Double

        ' In the three-character form the column must lie in 31..60. Column 50 gives longitude
        ' 114..120 and row J (10) gives latitude 36..40 in the values derived below.
        If Len(sMapNum) = 3 Then
            hangx = Left(sMapNum, 1)
            hangy = Mid(sMapNum, 2, 2)

            ' Letters A to V, in either case, map to rows 1 to 22; a single digit is read as that
            ' row number.
            If UCase(hangx) = "A" Or hangx = "1" Then
                jiaotubiao = 1
            ElseIf UCase(hangx) = "B" Or hangx = "2" Then
                jiaotubiao = 2
            ElseIf UCase(hangx) = "C" Or hangx = "3" Then
                jiaotubiao = 3
            ElseIf UCase(hangx) = "D" Or hangx = "4" Then
                jiaotubiao = 4
            ElseIf UCase(hangx) = "E" Or hangx = "5" Then
                jiaotubiao = 5
            ElseIf UCase(hangx) = "F" Or hangx = "6" Then
                jiaotubiao = 6
            ElseIf UCase(hangx) = "G" Or hangx = "7" Then
                jiaotubiao = 7
            ElseIf UCase(hangx) = "H" Or hangx = "8" Then
                jiaotubiao = 8
            ElseIf UCase(hangx) = "I" Or hangx = "9" Then
                jiaotubiao = 9
            ElseIf UCase(hangx) = "J" Or hangx = "10" Then
                jiaotubiao = 10
            ElseIf UCase(hangx) = "K" Or hangx = "11" Then
                jiaotubiao = 11
            ElseIf UCase(hangx) = "L" Or hangx = "12" Then
                jiaotubiao = 12
            ElseIf UCase(hangx) = "M" Or hangx = "13" Then
                jiaotubiao = 13
            ElseIf UCase(hangx) = "N" Or hangx = "14" Then
                jiaotubiao = 14
            ElseIf UCase(hangx) = "O" Or hangx = "15" Then
                jiaotubiao = 15
            ElseIf UCase(hangx) = "P" Or hangx = "16" Then
                jiaotubiao = 16
            ElseIf UCase(hangx) = "Q" Or hangx = "17" Then
                jiaotubiao = 17
            ElseIf UCase(hangx) = "R" Or hangx = "18" Then
                jiaotubiao = 18
            ElseIf UCase(hangx) = "S" Or hangx = "19" Then
                jiaotubiao = 19
            ElseIf UCase(hangx) = "T" Or hangx = "20" Then
                jiaotubiao = 20
            ElseIf UCase(hangx) = "U" Or hangx = "21" Then
                jiaotubiao = 21
            ElseIf UCase(hangx) = "V" Or hangx = "22" Then
                jiaotubiao = 22
            Else
                Return (False)
            End If
            ' Assigning the two-character string to an Integer converts it implicitly; a
            ' non-numeric pair raises an error that lands in ErrorHandler.
            wz = hangy
            If wz > 60 Or wz < 31 Then

                Return (False)

            End If


            ' (wz - 30) * 6 - 6 equals (wz - 31) * 6, the west edge in degrees, with each column 6
            ' degrees wide. dblDy is the east edge; db2 and db1 are the south and north edges, 4
            ' degrees apart.
            dblDx = (wz - 30) * 6 - 6
            dblDy = dblDx + 6

            db2 = jiaotubiao * 4 - 4
            db1 = db2 + 4
        ElseIf Len(sMapNum) = 10 Then


            ' In the ten-character layout, position 4 is the scale letter. Positions 5 to 7 hold
            ' the row index, counted from the north edge of the 6 by 4 degree cell. Positions 8 to
            ' 10 hold the column index, counted from its west edge.
            hangx = Left(sMapNum, 1)
            hangy = Mid(sMapNum, 2, 2)
            pcsjd = Mid(sMapNum, 4, 1)
            pcsjb = Mid(sMapNum, 5, 3)
            pcsjx = Mid(sMapNum, 8, 3)
            wz = hangy

            ' Only an upper bound is checked on the column in this form; the three-character
            ' branch also requires at least 31.
            If wz > 60 Then

                Return (False)

            End If

            If UCase(hangx) = "A" Or hangx = "1" Then
                jiaotubiao = 1
            ElseIf UCase(hangx) = "B" Or hangx = "2" Then
                jiaotubiao = 2
            ElseIf UCase(hangx) = "C" Or hangx = "3" Then
                jiaotubiao = 3
            ElseIf UCase(hangx) = "D" Or hangx = "4" Then
                jiaotubiao = 4
            ElseIf UCase(hangx) = "E" Or hangx = "5" Then
                jiaotubiao = 5
            ElseIf UCase(hangx) = "F" Or hangx = "6" Then
                jiaotubiao = 6
            ElseIf UCase(hangx) = "G" Or hangx = "7" Then
                jiaotubiao = 7
            ElseIf UCase(hangx) = "H" Or hangx = "8" Then
                jiaotubiao = 8
            ElseIf UCase(hangx) = "I" Or hangx = "9" Then
                jiaotubiao = 9
            ElseIf UCase(hangx) = "J" Or hangx = "10" Then
                jiaotubiao = 10
            ElseIf UCase(hangx) = "K" Or hangx = "11" Then
                jiaotubiao = 11
            ElseIf UCase(hangx) = "L" Or hangx = "12" Then
                jiaotubiao = 12
            ElseIf UCase(hangx) = "M" Or hangx = "13" Then
                jiaotubiao = 13
            ElseIf UCase(hangx) = "N" Or hangx = "14" Then
                jiaotubiao = 14
            ElseIf UCase(hangx) = "O" Or hangx = "15" Then
                jiaotubiao = 15
            ElseIf UCase(hangx) = "P" Or hangx = "16" Then
                jiaotubiao = 16
            ElseIf UCase(hangx) = "Q" Or hangx = "17" Then
                jiaotubiao = 17
            ElseIf UCase(hangx) = "R" Or hangx = "18" Then
                jiaotubiao = 18
            ElseIf UCase(hangx) = "S" Or hangx = "19" Then
                jiaotubiao = 19
            ElseIf UCase(hangx) = "T" Or hangx = "20" Then
                jiaotubiao = 20
            ElseIf UCase(hangx) = "U" Or hangx = "21" Then
                jiaotubiao = 21
            ElseIf UCase(hangx) = "V" Or hangx = "22" Then
                jiaotubiao = 22
            Else
                Return (False)
            End If
            ' Each scale letter fixes the sheet width (dbDb) and height (dbMx) in arc-seconds,
            ' plus the allowed index range. B is 10800 by 7200 seconds, i.e. 3 by 2 degrees, with
            ' indexes 1..2; the letters continue down to H at 112.5 by 75 seconds with indexes
            ' 1..192. Each index limit equals 6 degrees divided by the sheet width and 4 degrees
            ' divided by the height, so the sheets tile one cell exactly.
            If UCase(pcsjd) = "B" Then
                If pcsjb <= 2 And pcsjb >= 1 And pcsjx <= 2 And pcsjx >= 1 Then

                    dbDb = 10800
                    dbMx = 7200
                    dbMy = 500000
                Else
                    Return (False)
                End If
            ElseIf UCase(pcsjd) = "C" Then
                If pcsjb <= 4 And pcsjb >= 1 And pcsjx <= 4 And pcsjx >= 1 Then

                    dbDb = 5400
                    dbMx = 3600
                    dbMy = 250000
                Else
                    Return (False)
                End If
            ElseIf UCase(pcsjd) = "D" Then
                If pcsjb <= 12 And pcsjb >= 1 And pcsjx <= 12 And pcsjx >= 1 Then

                    dbDb = 1800
                    dbMx = 1200
                    dbMy = 100000
                Else
                    Return (False)
                End If
            ElseIf UCase(pcsjd) = "E" Then
                If pcsjb <= 24 And pcsjb >= 1 And pcsjx <= 24 And pcsjx >= 1 Then
                    dbDb = 900
                    dbMx = 600
                    dbMy = 50000
                Else
                    Return (False)
                End If
            ElseIf UCase(pcsjd) = "F" Then
                If pcsjb <= 48 And pcsjb >= 1 And pcsjx <= 48 And pcsjx >= 1 Then
                    dbDb = 450
                    dbMx = 300
                    dbMy = 25000
                Else
                    Return (False)
                End If
            ElseIf UCase(pcsjd) = "G" Then
                If pcsjb <= 96 And pcsjb >= 1 And pcsjx <= 96 And pcsjx >= 1 Then
                    dbDb = 225
                    dbMx = 150
                    dbMy = 10000
                Else
                    Return (False)
                End If
            ElseIf UCase(pcsjd) = "H" Then
                If pcsjb <= 192 And pcsjb >= 1 And pcsjx <= 192 And pcsjx >= 1 Then
                    dbDb = 112.5
                    dbMx = 75
                    dbMy = 5000
                Else
                    Return (False)
                End If
            Else
                Return (False)
            End If

            ' Corners in degrees. For J50D003004, where D means 1800 by 1200 seconds: dblDx = 19 *
            ' 6 + 3 * 0.5 = 115.5 and dblDy = 116; db2 = 9 * 4 + 4 - 3 * (1/3) = 39 and db1 ≈
            ' 39.333.
            dblDx = (wz - 31) * 6 + (pcsjx - 1) * dbDb / 3600
            dblDy = dblDx + dbDb / 3600

            db2 = (jiaotubiao - 1) * 4 + 4 - pcsjb * dbMx / 3600
            db1 = db2 + dbMx / 3600
        Else
            Return (False)
        End If
        Return (True)
' Reached only through an error; every normal path returns before this label.
ErrorHandler:
        IsMapNumNoMessage = False

    End Function

    ''' <summary>
    ''' 判断图号是否正确
    ''' </summary>
    ''' <param name="sMapNum">全国1：100万图号</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function IsMapNum(ByVal sMapNum As String) As Boolean
        ' Same parsing and range rules as IsMapNumNoMessage, but each rejection shows an
        ' information message box naming the sheet number before returning False, which suits
        ' interactive input. A change to the rules has to be made in both functions, and in
        ' GetCoordinateForMapNum, to keep them consistent.
        On Error GoTo ErrorHandler
        Dim xConst As Long
        Dim dbDb, dbMx, dbMy, db1, db2 As Double
        Dim jiaotubiao, wz As Integer
        Dim hangx, hangy As String
        Dim pcsjd As String
        Dim pcsjf As String
        Dim pcsjb, pcsjx, pcsjyx As Long
        Dim dblDx, dblDy As Double

        Dim jianju As Double

        If Len(sMapNum) = 3 Then
            hangx = Left(sMapNum, 1)
            hangy = Mid(sMapNum, 2, 2)

            If UCase(hangx) = "A" Or hangx = "1" Then
                jiaotubiao = 1
            ElseIf UCase(hangx) = "B" Or hangx = "2" Then
                jiaotubiao = 2
            ElseIf UCase(hangx) = "C" Or hangx = "3" Then
                jiaotubiao = 3
            ElseIf UCase(hangx) = "D" Or hangx = "4" Then
                jiaotubiao = 4
            ElseIf UCase(hangx) = "E" Or hangx = "5" Then
                jiaotubiao = 5
            ElseIf UCase(hangx) = "F" Or hangx = "6" Then
                jiaotubiao = 6
            ElseIf UCase(hangx) = "G" Or hangx = "7" Then
                jiaotubiao = 7
            ElseIf UCase(hangx) = "H" Or hangx = "8" Then
                jiaotubiao = 8
            ElseIf UCase(hangx) = "I" Or hangx = "9" Then
                jiaotubiao = 9
            ElseIf UCase(hangx) = "J" Or hangx = "10" Then
                jiaotubiao = 10
            ElseIf UCase(hangx) = "K" Or hangx = "11" Then
                jiaotubiao = 11
            ElseIf UCase(hangx) = "L" Or hangx = "12" Then
                jiaotubiao = 12
            ElseIf UCase(hangx) = "M" Or hangx = "13" Then
                jiaotubiao = 13
            ElseIf UCase(hangx) = "N" Or hangx = "14" Then
                jiaotubiao = 14
            ElseIf UCase(hangx) = "O" Or hangx = "15" Then
                jiaotubiao = 15
            ElseIf UCase(hangx) = "P" Or hangx = "16" Then
                jiaotubiao = 16
            ElseIf UCase(hangx) = "Q" Or hangx = "17" Then
                jiaotubiao = 17
            ElseIf UCase(hangx) = "R" Or hangx = "18" Then
                jiaotubiao = 18
            ElseIf UCase(hangx) = "S" Or hangx = "19" Then
                jiaotubiao = 19
            ElseIf UCase(hangx) = "T" Or hangx = "20" Then
                jiaotubiao = 20
            ElseIf UCase(hangx) = "U" Or hangx = "21" Then
                jiaotubiao = 21
            ElseIf UCase(hangx) = "V" Or hangx = "22" Then
                jiaotubiao = 22
            Else
                MsgBox(sMapNum & "图号输入错误，请重新输入.", MsgBoxStyle.Information, "错误")
                Return (False)
            End If
            wz = hangy
            If wz > 60 Or wz < 31 Then

                MsgBox(sMapNum & "图号输入错误，请重新输入！", MsgBoxStyle.Information, "错误")
                Return (False)

            End If

            dblDx = (wz - 30) * 6 - 6
            dblDy = dblDx + 6

            db2 = jiaotubiao * 4 - 4
            db1 = db2 + 4
        ElseIf Len(sMapNum) = 10 Then


            hangx = Left(sMapNum, 1)
            hangy = Mid(sMapNum, 2, 2)
            pcsjd = Mid(sMapNum, 4, 1)
            pcsjb = Mid(sMapNum, 5, 3)
            pcsjx = Mid(sMapNum, 8, 3)
            wz = hangy

            If wz > 60 Then

                MsgBox(sMapNum & "图号输入错误，请重新输入！", MsgBoxStyle.Information, "错误")
                Return (False)

            End If

            If UCase(hangx) = "A" Or hangx = "1" Then
                jiaotubiao = 1
            ElseIf UCase(hangx) = "B" Or hangx = "2" Then
                jiaotubiao = 2
            ElseIf UCase(hangx) = "C" Or hangx = "3" Then
                jiaotubiao = 3
            ElseIf UCase(hangx) = "D" Or hangx = "4" Then
                jiaotubiao = 4
            ElseIf UCase(hangx) = "E" Or hangx = "5" Then
                jiaotubiao = 5
            ElseIf UCase(hangx) = "F" Or hangx = "6" Then
                jiaotubiao = 6
            ElseIf UCase(hangx) = "G" Or hangx = "7" Then
                jiaotubiao = 7
            ElseIf UCase(hangx) = "H" Or hangx = "8" Then
                jiaotubiao = 8
            ElseIf UCase(hangx) = "I" Or hangx = "9" Then
                jiaotubiao = 9
            ElseIf UCase(hangx) = "J" Or hangx = "10" Then
                jiaotubiao = 10
            ElseIf UCase(hangx) = "K" Or hangx = "11" Then
                jiaotubiao = 11
            ElseIf UCase(hangx) = "L" Or hangx = "12" Then
                jiaotubiao = 12
            ElseIf UCase(hangx) = "M" Or hangx = "13" Then
                jiaotubiao = 13
            ElseIf UCase(hangx) = "N" Or hangx = "14" Then
                jiaotubiao = 14
            ElseIf UCase(hangx) = "O" Or hangx = "15" Then
                jiaotubiao = 15
            ElseIf UCase(hangx) = "P" Or hangx = "16" Then
                jiaotubiao = 16
            ElseIf UCase(hangx) = "Q" Or hangx = "17" Then
                jiaotubiao = 17
            ElseIf UCase(hangx) = "R" Or hangx = "18" Then
                jiaotubiao = 18
            ElseIf UCase(hangx) = "S" Or hangx = "19" Then
                jiaotubiao = 19
            ElseIf UCase(hangx) = "T" Or hangx = "20" Then
                jiaotubiao = 20
            ElseIf UCase(hangx) = "U" Or hangx = "21" Then
                jiaotubiao = 21
            ElseIf UCase(hangx) = "V" Or hangx = "22" Then
                jiaotubiao = 22
            Else
                MsgBox(sMapNum & "图号输入错误，请重新输入！", MsgBoxStyle.Information, "错误")
                Return (False)
            End If
            If UCase(pcsjd) = "B" Then
                If pcsjb <= 2 And pcsjb >= 1 And pcsjx <= 2 And pcsjx >= 1 Then

                    dbDb = 10800
                    dbMx = 7200
                    dbMy = 500000
                Else
                    MsgBox(sMapNum & "图号输入错误，请重新输入！", MsgBoxStyle.Information, "错误")
                    Return (False)
                End If
            ElseIf UCase(pcsjd) = "C" Then
                If pcsjb <= 4 And pcsjb >= 1 And pcsjx <= 4 And pcsjx >= 1 Then

                    dbDb = 5400
                    dbMx = 3600
                    dbMy = 250000
                Else
                    MsgBox(sMapNum & "图号输入错误，请重新输入！", MsgBoxStyle.Information, "错误")
                    Return (False)
                End If
            ElseIf UCase(pcsjd) = "D" Then
                If pcsjb <= 12 And pcsjb >= 1 And pcsjx <= 12 And pcsjx >= 1 Then

                    dbDb = 1800
                    dbMx = 1200
                    dbMy = 100000
                Else
                    MsgBox(sMapNum & "图号输入错误，请重新输入！", MsgBoxStyle.Information, "错误")
                    Return (False)
                End If
            ElseIf UCase(pcsjd) = "E" Then
                If pcsjb <= 24 And pcsjb >= 1 And pcsjx <= 24 And pcsjx >= 1 Then
                    dbDb = 900
                    dbMx = 600
                    dbMy = 50000
                Else
                    MsgBox(sMapNum & "图号输入错误，请重新输入！", MsgBoxStyle.Information, "错误")
                    Return (False)
                End If
            ElseIf UCase(pcsjd) = "F" Then
                If pcsjb <= 48 And pcsjb >= 1 And pcsjx <= 48 And pcsjx >= 1 Then
                    dbDb = 450
                    dbMx = 300
                    dbMy = 25000
                Else
                    MsgBox(sMapNum & "图号输入错误，请重新输入！", MsgBoxStyle.Information, "错误")
                    Return (False)
                End If
            ElseIf UCase(pcsjd) = "G" Then
                If pcsjb <= 96 And pcsjb >= 1 And pcsjx <= 96 And pcsjx >= 1 Then
                    dbDb = 225
                    dbMx = 150
                    dbMy = 10000
                Else
                    MsgBox(sMapNum & "图号输入错误，请重新输入！", MsgBoxStyle.Information, "错误")
                    Return (False)
                End If
            ElseIf UCase(pcsjd) = "H" Then
                If pcsjb <= 192 And pcsjb >= 1 And pcsjx <= 192 And pcsjx >= 1 Then
                    dbDb = 112.5
                    dbMx = 75
                    dbMy = 5000
                Else
                    MsgBox(sMapNum & "图号输入错误，请重新输入！", MsgBoxStyle.Information, "错误")
                    Return (False)
                End If
            Else
                MsgBox(sMapNum & "图号输入错误，请重新输入！", MsgBoxStyle.Information, "错误")
                Return (False)
            End If

            dblDx = (wz - 31) * 6 + (pcsjx - 1) * dbDb / 3600
            dblDy = dblDx + dbDb / 3600

            db2 = (jiaotubiao - 1) * 4 + 4 - pcsjb * dbMx / 3600
            db1 = db2 + dbMx / 3600
        Else
            MsgBox(sMapNum & "图号输入错误，请重新输入！", MsgBoxStyle.Information, "错误")
            Return (False)
        End If
        Return (True)
' Conversion errors also end here, so the user sees the same message as for a range failure.
ErrorHandler:
        IsMapNum = False
        MsgBox(sMapNum & "图号输入错误，请重新输入！", MsgBoxStyle.Information, "错误")

    End Function
    '获取图廓的四个角的坐标
    Public Function GetCoordinateForMapNum(ByVal sMapNum As String, ByVal pLeftTopPoint As IPoint, ByVal pRightTopPoint As IPoint, ByVal pRightBottomPoint As IPoint, ByVal pLeftBottomPoint As IPoint, ByVal g_pGCS As ISpatialReference, ByVal pNewSpatialReference As ISpatialReference) As Boolean
        ' Fills the four caller-supplied points in place with the sheet corners in degrees, tagged
        ' with g_pGCS, then optionally projects them to pNewSpatialReference. On a rejected number
        ' a message box is shown and False is returned, and the points may already carry the
        ' reference but no valid coordinates. False is also returned silently when g_pGCS is
        ' Nothing or an exception occurs.
        Try
            Dim xConst As Long
            Dim dbDb, dbMx, dbMy, db1, db2 As Double
            Dim jiaotubiao, wz As Integer
            Dim hangx, hangy As String
            Dim pcsjd As String
            Dim pcsjf As String
            Dim pcsjb, pcsjx, pcsjyx As Long
            Dim dblDx, dblDy As Double

            Dim jianju As Double
            Dim iLen As Integer
            iLen = Len(sMapNum)

            Dim pSpatialReference As ISpatialReference '空间参照系
            pSpatialReference = g_pGCS
            '设置图幅四个点的空间坐标
            If pSpatialReference Is Nothing Then
                ' Exit Function leaves the Boolean result at its default False, with no message.
                Exit Function
            Else
                ' The source reference must be on the points before Project runs below, because
                ' projection converts from each point's own reference.
                pLeftTopPoint.SpatialReference = pSpatialReference
                pLeftBottomPoint.SpatialReference = pSpatialReference
                pRightTopPoint.SpatialReference = pSpatialReference
                pRightBottomPoint.SpatialReference = pSpatialReference
            End If

            If iLen = 3 Then
                hangx = Left(sMapNum, 1)
                hangy = Mid(sMapNum, 2, 2)

                If UCase(hangx) = "A" Or hangx = "1" Then
                    jiaotubiao = 1
                ElseIf UCase(hangx) = "B" Or hangx = "2" Then
                    jiaotubiao = 2
                ElseIf UCase(hangx) = "C" Or hangx = "3" Then
                    jiaotubiao = 3
                ElseIf UCase(hangx) = "D" Or hangx = "4" Then
                    jiaotubiao = 4
                ElseIf UCase(hangx) = "E" Or hangx = "5" Then
                    jiaotubiao = 5
                ElseIf UCase(hangx) = "F" Or hangx = "6" Then
                    jiaotubiao = 6
                ElseIf UCase(hangx) = "G" Or hangx = "7" Then
                    jiaotubiao = 7
                ElseIf UCase(hangx) = "H" Or hangx = "8" Then
                    jiaotubiao = 8
                ElseIf UCase(hangx) = "I" Or hangx = "9" Then
                    jiaotubiao = 9
                ElseIf UCase(hangx) = "J" Or hangx = "10" Then
                    jiaotubiao = 10
                ElseIf UCase(hangx) = "K" Or hangx = "11" Then
                    jiaotubiao = 11
                ElseIf UCase(hangx) = "L" Or hangx = "12" Then
                    jiaotubiao = 12
                ElseIf UCase(hangx) = "M" Or hangx = "13" Then
                    jiaotubiao = 13
                ElseIf UCase(hangx) = "N" Or hangx = "14" Then
                    jiaotubiao = 14
                ElseIf UCase(hangx) = "O" Or hangx = "15" Then
                    jiaotubiao = 15
                ElseIf UCase(hangx) = "P" Or hangx = "16" Then
                    jiaotubiao = 16
                ElseIf UCase(hangx) = "Q" Or hangx = "17" Then
                    jiaotubiao = 17
                ElseIf UCase(hangx) = "R" Or hangx = "18" Then
                    jiaotubiao = 18
                ElseIf UCase(hangx) = "S" Or hangx = "19" Then
                    jiaotubiao = 19
                ElseIf UCase(hangx) = "T" Or hangx = "20" Then
                    jiaotubiao = 20
                ElseIf UCase(hangx) = "U" Or hangx = "21" Then
                    jiaotubiao = 21
                ElseIf UCase(hangx) = "V" Or hangx = "22" Then
                    jiaotubiao = 22
                Else
                    MsgBox("""" & sMapNum & """图号输入错误，不能得到图幅的四个角的坐标！", MsgBoxStyle.Information, "错误")
                    Return (False)
                End If
                wz = hangy
                ' Only columns above 60 are rejected in this form, so a column such as 05 is
                ' accepted and gives dblDx = (5 - 30) * 6 - 6 = -156.
                If wz > 60 Then
                    MsgBox("""" & sMapNum & """图号输入错误，不能得到图幅的四个角的坐标！", MsgBoxStyle.Information, "错误")
                    Return (False)
                End If

                dblDx = (wz - 30) * 6 - 6
                dblDy = dblDx + 6

                db2 = jiaotubiao * 4 - 4
                db1 = db2 + 4

                ' The top corners use db1 (north) and the bottom corners db2 (south); the left
                ' corners use dblDx (west) and the right corners dblDy (east).
                pLeftTopPoint.X = dblDx
                pLeftTopPoint.Y = db1

                pLeftBottomPoint.X = dblDx
                pLeftBottomPoint.Y = db2

                pRightTopPoint.X = dblDy
                pRightTopPoint.Y = db1

                pRightBottomPoint.X = dblDy
                pRightBottomPoint.Y = db2
            ElseIf iLen = 10 Then


                hangx = Left(sMapNum, 1)
                hangy = Mid(sMapNum, 2, 2)
                pcsjd = Mid(sMapNum, 4, 1)
                pcsjb = Mid(sMapNum, 5, 3)
                pcsjx = Mid(sMapNum, 8, 3)
                wz = hangy

                If wz > 60 Then
                    MsgBox("""" & sMapNum & """图号输入错误，不能得到图幅的四个角的坐标！", MsgBoxStyle.Information, "错误")
                    Return (False)
                End If

                If UCase(hangx) = "A" Or hangx = "1" Then
                    jiaotubiao = 1
                ElseIf UCase(hangx) = "B" Or hangx = "2" Then
                    jiaotubiao = 2
                ElseIf UCase(hangx) = "C" Or hangx = "3" Then
                    jiaotubiao = 3
                ElseIf UCase(hangx) = "D" Or hangx = "4" Then
                    jiaotubiao = 4
                ElseIf UCase(hangx) = "E" Or hangx = "5" Then
                    jiaotubiao = 5
                ElseIf UCase(hangx) = "F" Or hangx = "6" Then
                    jiaotubiao = 6
                ElseIf UCase(hangx) = "G" Or hangx = "7" Then
                    jiaotubiao = 7
                ElseIf UCase(hangx) = "H" Or hangx = "8" Then
                    jiaotubiao = 8
                ElseIf UCase(hangx) = "I" Or hangx = "9" Then
                    jiaotubiao = 9
                ElseIf UCase(hangx) = "J" Or hangx = "10" Then
                    jiaotubiao = 10
                ElseIf UCase(hangx) = "K" Or hangx = "11" Then
                    jiaotubiao = 11
                ElseIf UCase(hangx) = "L" Or hangx = "12" Then
                    jiaotubiao = 12
                ElseIf UCase(hangx) = "M" Or hangx = "13" Then
                    jiaotubiao = 13
                ElseIf UCase(hangx) = "N" Or hangx = "14" Then
                    jiaotubiao = 14
                ElseIf UCase(hangx) = "O" Or hangx = "15" Then
                    jiaotubiao = 15
                ElseIf UCase(hangx) = "P" Or hangx = "16" Then
                    jiaotubiao = 16
                ElseIf UCase(hangx) = "Q" Or hangx = "17" Then
                    jiaotubiao = 17
                ElseIf UCase(hangx) = "R" Or hangx = "18" Then
                    jiaotubiao = 18
                ElseIf UCase(hangx) = "S" Or hangx = "19" Then
                    jiaotubiao = 19
                ElseIf UCase(hangx) = "T" Or hangx = "20" Then
                    jiaotubiao = 20
                ElseIf UCase(hangx) = "U" Or hangx = "21" Then
                    jiaotubiao = 21
                ElseIf UCase(hangx) = "V" Or hangx = "22" Then
                    jiaotubiao = 22
                Else
                    MsgBox("""" & sMapNum & """图号输入错误，不能得到图幅的四个角的坐标！", MsgBoxStyle.Information, "错误")
                    Return (False)
                End If
                If UCase(pcsjd) = "B" Then
                    If pcsjb <= 2 And pcsjb >= 1 And pcsjx <= 2 And pcsjx >= 1 Then

                        dbDb = 10800
                        dbMx = 7200
                        dbMy = 500000
                    Else
                        MsgBox("""" & sMapNum & """图号输入错误，不能得到图幅的四个角的坐标！", MsgBoxStyle.Information, "错误")
                        Return (False)
                    End If
                ElseIf UCase(pcsjd) = "C" Then
                    If pcsjb <= 4 And pcsjb >= 1 And pcsjx <= 4 And pcsjx >= 1 Then

                        dbDb = 5400
                        dbMx = 3600
                        dbMy = 250000
                    Else
                        MsgBox("""" & sMapNum & """图号输入错误，不能得到图幅的四个角的坐标！", MsgBoxStyle.Information, "错误")
                        Return (False)
                    End If
                ElseIf UCase(pcsjd) = "D" Then
                    If pcsjb <= 12 And pcsjb >= 1 And pcsjx <= 12 And pcsjx >= 1 Then

                        dbDb = 1800
                        dbMx = 1200
                        dbMy = 100000
                    Else
                        MsgBox("""" & sMapNum & """图号输入错误，不能得到图幅的四个角的坐标！", MsgBoxStyle.Information, "错误")
                        Return (False)
                    End If
                ElseIf UCase(pcsjd) = "E" Then
                    If pcsjb <= 24 And pcsjb >= 1 And pcsjx <= 24 And pcsjx >= 1 Then
                        dbDb = 900
                        dbMx = 600
                        dbMy = 50000
                    Else
                        MsgBox("""" & sMapNum & """图号输入错误，不能得到图幅的四个角的坐标！", MsgBoxStyle.Information, "错误")
                        Return (False)
                    End If
                ElseIf UCase(pcsjd) = "F" Then
                    If pcsjb <= 48 And pcsjb >= 1 And pcsjx <= 48 And pcsjx >= 1 Then
                        dbDb = 450
                        dbMx = 300
                        dbMy = 25000
                    Else
                        MsgBox("""" & sMapNum & """图号输入错误，不能得到图幅的四个角的坐标！", MsgBoxStyle.Information, "错误")
                        Return (False)
                    End If
                ElseIf UCase(pcsjd) = "G" Then
                    If pcsjb <= 96 And pcsjb >= 1 And pcsjx <= 96 And pcsjx >= 1 Then
                        dbDb = 225
                        dbMx = 150
                        dbMy = 10000
                    Else
                        MsgBox("""" & sMapNum & """图号输入错误，不能得到图幅的四个角的坐标！", MsgBoxStyle.Information, "错误")
                        Return (False)
                    End If
                ElseIf UCase(pcsjd) = "H" Then
                    If pcsjb <= 192 And pcsjb >= 1 And pcsjx <= 192 And pcsjx >= 1 Then
                        dbDb = 112.5
                        dbMx = 75
                        dbMy = 5000
                    Else
                        MsgBox("""" & sMapNum & """图号输入错误，不能得到图幅的四个角的坐标！", MsgBoxStyle.Information, "错误")
                        Return (False)
                    End If
                Else
                    MsgBox("""" & sMapNum & """图号输入错误，不能得到图幅的四个角的坐标！", MsgBoxStyle.Information, "错误")
                    Return (False)
                End If

                dblDx = (wz - 31) * 6 + (pcsjx - 1) * dbDb / 3600
                dblDy = dblDx + dbDb / 3600

                db2 = (jiaotubiao - 1) * 4 + 4 - pcsjb * dbMx / 3600
                db1 = db2 + dbMx / 3600

                '设置图幅四个点的坐标
                pLeftTopPoint.X = dblDx
                pLeftTopPoint.Y = db1

                pLeftBottomPoint.X = dblDx
                pLeftBottomPoint.Y = db2

                pRightTopPoint.X = dblDy
                pRightTopPoint.Y = db1

                pRightBottomPoint.X = dblDy
                pRightBottomPoint.Y = db2
            Else
                MsgBox("""" & sMapNum & """图号输入错误，不能得到图幅的四个角的坐标！", MsgBoxStyle.Information, "错误")
                Return (False)
            End If
            '定义空间参照系
            If pNewSpatialReference Is Nothing Then
                ' Without a target reference the corners stay in degrees in g_pGCS.
                GetCoordinateForMapNum = True
            Else
                '投影转换
                pLeftTopPoint.Project(pNewSpatialReference)
                pLeftBottomPoint.Project(pNewSpatialReference)
                pRightTopPoint.Project(pNewSpatialReference)
                pRightBottomPoint.Project(pNewSpatialReference)
                '高斯的投影“翻带”现象：158的带号的高斯投影的坐标放到156带去，那么坐标值就变成了15355079.531 ，原来是-164919.778
                If pLeftTopPoint.X > 360 Then
                    '已经是高斯投影，且不是负值的话，要化整前面的1
                    pLeftTopPoint.PutCoords(CDbl(Format(pLeftTopPoint.X, "#########0.000")), CDbl(Format(pLeftTopPoint.Y, "#########0.000")))
                    ' Format with '#########0.000' followed by CDbl rounds each coordinate to
                    ' three decimals, e.g. 38500123.45678 becomes 38500123.457. Only the top-left
                    ' X is tested against 360, and that one test decides the rounding for all four
                    ' corners.
                    pLeftBottomPoint.PutCoords(CDbl(Format(pLeftBottomPoint.X, "#########0.000")), CDbl(Format(pLeftBottomPoint.Y, "#########0.000")))
                    pRightTopPoint.PutCoords(CDbl(Format(pRightTopPoint.X, "#########0.000")), CDbl(Format(pRightTopPoint.Y, "#########0.000")))
                    pRightBottomPoint.PutCoords(CDbl(Format(pRightBottomPoint.X, "#########0.000")), CDbl(Format(pRightBottomPoint.Y, "#########0.000")))
                End If
                GetCoordinateForMapNum = True
                Exit Function
            End If

        Catch ex As Exception
            ' Any exception, including one raised by Project, returns False, and the points may be
            ' partly updated.
            GetCoordinateForMapNum = False
        End Try
    End Function
    ''' <summary>
    ''' 获取图幅矩形面
    ''' </summary>
    ''' <param name="sMapNum"></param>
    ''' <param name="pOldSpatialReference">原始的空间参照系</param>
    ''' <param name="pNewSpatialReference">目标空间参照系</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetPolygonForMapNum(ByVal sMapNum As String, ByVal pOldSpatialReference As ISpatialReference, ByVal pNewSpatialReference As ISpatialReference) As IPolygon
        ' Builds the sheet rectangle. Four new points are filled by GetCoordinateForMapNum, joined
        ' from the top-left corner through the other three, closed by repeating the first corner,
        ' and simplified. It returns Nothing on any rejection or exception, after whatever message
        ' GetCoordinateForMapNum has shown.
        Try
            Dim blReturn As Boolean
            Dim pLeftTopPoint As IPoint
            Dim pRightTopPoint As IPoint
            Dim pRightBottomPoint As IPoint
            Dim pLeftBottomPoint As IPoint
            pLeftTopPoint = New ESRI.ArcGIS.Geometry.Point
            pRightTopPoint = New ESRI.ArcGIS.Geometry.Point
            pRightBottomPoint = New ESRI.ArcGIS.Geometry.Point
            pLeftBottomPoint = New ESRI.ArcGIS.Geometry.Point
            '获取图幅的四个角的坐标
            blReturn = GetCoordinateForMapNum(sMapNum, pLeftTopPoint, pRightTopPoint, pRightBottomPoint, pLeftBottomPoint, CType(pOldSpatialReference, ISpatialReference), CType(pNewSpatialReference, ISpatialReference))
            ' A False result means the corner points hold no usable coordinates, so no polygon is
            ' built from them.
            If blReturn = True Then
                Dim pPointCollection As IPointCollection
                Dim pPolygon As IPolygon
                pPolygon = New Polygon
                '设置空间参照系
                pPolygon.SpatialReference = CType(pNewSpatialReference, ISpatialReference)
                pPointCollection = pPolygon
                ' The order top-left, top-right, bottom-right, bottom-left runs clockwise, the
                ' orientation ArcObjects uses for outer rings; the fifth point closes the ring.
                pPointCollection.AddPoint(pLeftTopPoint)
                pPointCollection.AddPoint(pRightTopPoint)
                pPointCollection.AddPoint(pRightBottomPoint)
                pPointCollection.AddPoint(pLeftBottomPoint)
                pPointCollection.AddPoint(pLeftTopPoint)
                Dim pTopo As ITopologicalOperator2
                pTopo = pPolygon
                ' Clearing IsKnownSimple makes Simplify process the ring rather than skip it
                ' because the geometry is flagged as already simple.
                pTopo.IsKnownSimple = False
                pTopo.Simplify()
                GetPolygonForMapNum = CType(pPolygon, IPolygon)
            Else
                GetPolygonForMapNum = Nothing
            End If
        Catch ex As Exception
            GetPolygonForMapNum = Nothing
        End Try
    End Function


#End Region


#Region "创建点"

    '
    ' 创建点
    '
    Public Function CreatePoints(ByVal x As Double, ByVal y As Double) As IPoint
        ' Returns a new point with no spatial reference set.
        Dim pPoint As IPoint
        pPoint = New ESRI.ArcGIS.Geometry.Point
        pPoint.PutCoords(x, y)
        CreatePoints = pPoint
        pPoint = Nothing
    End Function

#End Region

    ''' <summary>
    ''' Formats one value for a metadata line. DBNull gives an empty string. A number is converted
    ''' with Str and trimmed, since Str puts a leading space before non-negative values. Anything
    ''' else is used as it is. Non-null results get a full-width colon prefix, so 5 gives '：5' and
    ''' 'abc' gives '：abc'. Setting strIn only changes the local parameter.
    ''' </summary>
    Public Function ToStr(ByVal strIn) As Object
        Dim strText
        strText = ""
        If IsDBNull(strIn) Then
            strIn = ""
        Else
            If IsNumeric(strIn) = True Then
                strText = "：" & Trim(Str(strIn))
            Else
                strText = "：" & strIn
            End If
        End If
        ToStr = strText
    End Function

    ''' <summary>
    ''' Like ToStr but with no colon prefix, and typed as String; any conversion error yields an
    ''' empty string.
    ''' </summary>
    Public Function ConvertDBNullToStr(ByVal strIn) As String
        Try
            ConvertDBNullToStr = ""
            If IsDBNull(strIn) Then
                ConvertDBNullToStr = ""
            Else
                If IsNumeric(strIn) = True Then
                    ConvertDBNullToStr = Trim(Str(strIn))

                Else
                    ConvertDBNullToStr = strIn
                End If
            End If
        Catch
            ConvertDBNullToStr = ""
        End Try
    End Function

#Region "图幅检查 元数据导入"
    ''' <summary>
    ''' Writes one map sheet's metadata record to StrPath\strMapNo.txt. It reads the first row of
    ''' TBMETA_MAP_&lt;strDB&gt; whose F103 equals strMapNo over gDBConnect and emits six numbered
    ''' sections, one labelled line per F column through ToStr. Nothing is written when either
    ''' argument is empty or no row matches. Any error jumps to an empty handler, so failures are
    ''' silent.
    ''' </summary>
    Public Sub ExportMeta(ByVal strDB As String, ByVal strMapNo As String, ByVal StrPath As String)
        On Error GoTo ErrHandle
        If strDB <> "" And strMapNo <> "" Then
            Dim strTemp1 As Object
            Dim recSet As New ADODB.Recordset
            Dim strsql, StrInfo As String
            Dim InStrTemp As Object
            ' The argument is only a table-name suffix, e.g. strDB 'ABC' reads table
            ' TBMETA_MAP_ABC.
            strDB = "TBMETA_MAP_" & strDB
            Dim InVf1, InVf2, InVf3, InVf4, InVf5, InVf6, InVf7, InVf8, InVf9, InVf10, InVf11, InVf12, InVf13, InVf14 As Object
            strsql = "select * from " & strDB & " where F103='" & strMapNo & "'"
            recSet.Open(strsql, gDBConnect, ADODB.CursorTypeEnum.adOpenStatic)
            ' With no matching row the sub returns before any file is created, so an existing text
            ' file for the sheet is left as it was.
            If recSet.EOF = True Then
                recSet = Nothing
                Exit Sub
            End If
            strTemp1 = CreateObject("Scripting.FileSystemObject")
            ' The True argument to CreateTextFile overwrites an existing file of the same name.
            InStrTemp = strTemp1.CreateTextFile(StrPath & "\" & strMapNo & ".txt", True)

            StrInfo = ""
            ' Lines end with CR LF. Column names follow a pattern: the first digit is the section
            ' number and the last two digits the item number, e.g. F307 is item 7 of section 3.
            StrInfo = StrInfo & "-----------------------------------------" & Chr(13) + Chr(10)
            StrInfo = StrInfo & "1.  标识信息" & Chr(13) + Chr(10)
            StrInfo = StrInfo & "1)  产品名称" & ToStr(recSet.Fields("F101")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "2)  图名" & ToStr(recSet.Fields("F102")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "3)  图号" & ToStr(recSet.Fields("F103")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "4)  比例尺分母" & ToStr(recSet.Fields("F104")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "5)  图幅等高距" & ToStr(recSet.Fields("F105")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "6)  格网间距" & ToStr(recSet.Fields("F106")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "7)  产品生产日期" & ToStr(recSet.Fields("F107")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "8)  产品更新日期" & ToStr(recSet.Fields("F108")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "9)  产品版本" & ToStr(recSet.Fields("F109")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "10) 出版日期" & ToStr(recSet.Fields("F110")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "11) 数据量" & ToStr(recSet.Fields("F111")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "12) 数据格式" & ToStr(recSet.Fields("F112")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "13) 密级" & ToStr(recSet.Fields("F113")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & Chr(13) + Chr(10)

            StrInfo = StrInfo & "2.  图幅范围信息" & Chr(13) + Chr(10)
            StrInfo = StrInfo & "1)  图廓角点经度范围" & ToStr(recSet.Fields("F201")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "2)  图廓角点纬度范围" & ToStr(recSet.Fields("F202")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "3)  西南图廓角点X坐标" & ToStr(recSet.Fields("F203")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "4)  西南图廓角点Y坐标" & ToStr(recSet.Fields("F204")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "5)  西北图廓角点X坐标" & ToStr(recSet.Fields("F205")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "6)  西北图廓角点Y坐标" & ToStr(recSet.Fields("F206")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "7)  东北图廓角点X坐标" & ToStr(recSet.Fields("F207")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "8)  东北图廓角点Y坐标" & ToStr(recSet.Fields("F208")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "9)  东南图廓角点X坐标" & ToStr(recSet.Fields("F209")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "10) 东南图廓角点Y坐标" & ToStr(recSet.Fields("F210")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & Chr(13) + Chr(10)

            StrInfo = StrInfo & "3.  空间参考系信息" & Chr(13) + Chr(10)
            StrInfo = StrInfo & "1)  参照交换格式的版本号" & ToStr(recSet.Fields("F301")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "2)  参照图式的标准号" & ToStr(recSet.Fields("F302")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "3)  参照分类编码的标准号" & ToStr(recSet.Fields("F303")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "4)  椭球长半径" & ToStr(recSet.Fields("F304")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "5)  椭球扁率" & ToStr(recSet.Fields("F305")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "6)  所采用的大地基准" & ToStr(recSet.Fields("F306")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "7)  54-80坐标转换参数（X，Y）" & ToStr(recSet.Fields("F307")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "8)  地图投影名称" & ToStr(recSet.Fields("F308")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "9)  中央子午线" & ToStr(recSet.Fields("F309")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "10) 分带方式" & ToStr(recSet.Fields("F310")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "11) 高斯克吕格投影带号" & ToStr(recSet.Fields("F311")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "12) 坐标单位" & ToStr(recSet.Fields("F312")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "13) 高程系统名" & ToStr(recSet.Fields("F313")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "14) 高程基准" & ToStr(recSet.Fields("F314")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & Chr(13) + Chr(10)

            StrInfo = StrInfo & "4.  数据集继承信息" & Chr(13) + Chr(10)
            StrInfo = StrInfo & "1)  主要数据源" & ToStr(recSet.Fields("F401")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "2)  数据采集方法及仪器" & ToStr(recSet.Fields("F402")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "3)  高程内插方法" & ToStr(recSet.Fields("F403")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "4)  航摄比例尺分母" & ToStr(recSet.Fields("F404")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "5)  航摄仪焦距" & ToStr(recSet.Fields("F405")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "6)  航摄单位" & ToStr(recSet.Fields("F406")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "7)  航摄日期" & ToStr(recSet.Fields("F407")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "8)  调绘日期" & ToStr(recSet.Fields("F408")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "9)  摄区号" & ToStr(recSet.Fields("F409")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "10) 影像地面分辨率" & ToStr(recSet.Fields("F410")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "11) 影像色彩" & ToStr(recSet.Fields("F411")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "12) 原图图名" & ToStr(recSet.Fields("F412")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "13) 原图图号" & ToStr(recSet.Fields("F413")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "14) 原图经度范围" & ToStr(recSet.Fields("F414")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "15) 原图纬度范围" & ToStr(recSet.Fields("F415")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "16) 原图等高距" & ToStr(recSet.Fields("F416")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "17) 原图比例尺分母" & ToStr(recSet.Fields("F417")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "18) 原图出版日期" & ToStr(recSet.Fields("F418")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "19) 原图图式版本号" & ToStr(recSet.Fields("F419")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "20) 原图密级" & ToStr(recSet.Fields("F420")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "21) 原图三北方向线夹角" & ToStr(recSet.Fields("F421")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "22) 原图所采用的大地基准" & ToStr(recSet.Fields("F422")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "23) 原图地图投影名称" & ToStr(recSet.Fields("F423")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "24) 原图中央子午线" & ToStr(recSet.Fields("F424")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "25) 原图分带方式" & ToStr(recSet.Fields("F425")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "26) 原图坐标单位" & ToStr(recSet.Fields("F426")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "27) 原图高程系统名" & ToStr(recSet.Fields("F427")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "28) 原图高程基准" & ToStr(recSet.Fields("F428")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "29) 原图出版单位名称" & ToStr(recSet.Fields("F429")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "30) 西边接边状况" & ToStr(recSet.Fields("F430")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "31) 北边接边状况" & ToStr(recSet.Fields("F431")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "32) 东边接边状况" & ToStr(recSet.Fields("F432")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "33) 南边接边状况" & ToStr(recSet.Fields("F433")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "34) 图幅接合表中西北图幅名称" & ToStr(recSet.Fields("F434")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "35) 图幅接合表中北图幅名称" & ToStr(recSet.Fields("F435")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "36) 图幅接合表中东北图幅名称" & ToStr(recSet.Fields("F436")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "37) 图幅接合表中西图幅名称" & ToStr(recSet.Fields("F437")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "38) 图幅接合表中东图幅名称" & ToStr(recSet.Fields("F438")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "39) 图幅接合表中西南图幅名称" & ToStr(recSet.Fields("F439")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "40) 图幅接合表中南图幅名称" & ToStr(recSet.Fields("F440")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "41) 图幅接合表中东南图幅名称" & ToStr(recSet.Fields("F441")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "42) 图外附注" & ToStr(recSet.Fields("F442")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "43) 总层数" & ToStr(recSet.Fields("F443")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "44) 层名" & ToStr(recSet.Fields("F444")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "45) 要素名称" & ToStr(recSet.Fields("F445")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "46) 采集日期" & ToStr(recSet.Fields("F446")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "47) 更新日期" & ToStr(recSet.Fields("F447")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "48) 更新资料源" & ToStr(recSet.Fields("F448")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "49) 更新的航摄比例尺分母或卫星影像分辨率" & ToStr(recSet.Fields("F449")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "50) 更新的航摄仪焦距" & ToStr(recSet.Fields("F450")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "51) 更新的航摄单位" & ToStr(recSet.Fields("F451")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "52) 更新的航摄日期或卫星时态" & ToStr(recSet.Fields("F452")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "53) 更新的调绘日期" & ToStr(recSet.Fields("F453")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "54) 更新的摄区号" & ToStr(recSet.Fields("F454")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "55) 更新的图象色彩" & ToStr(recSet.Fields("F455")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "56) 遥感传感器类型" & ToStr(recSet.Fields("F456")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "57) 波段选择" & ToStr(recSet.Fields("F457")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "58) 数据接受时间" & ToStr(recSet.Fields("F458")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "59) 采用的GPS设备名称与型号" & ToStr(recSet.Fields("F459")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "60) 动态定位精度" & ToStr(recSet.Fields("F460")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "61) 更新要素名称" & ToStr(recSet.Fields("F461")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & Chr(13) + Chr(10)

            StrInfo = StrInfo & "5.  数据质量（数据精度、数据评价）信息" & Chr(13) + Chr(10)
            StrInfo = StrInfo & "1)  平面位置中误差" & ToStr(recSet.Fields("F501")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "2)  高程中误差" & ToStr(recSet.Fields("F502")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "3)  属性精度" & ToStr(recSet.Fields("F503")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "4)  逻辑一致性" & ToStr(recSet.Fields("F504")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "5)  完整性" & ToStr(recSet.Fields("F505")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "6)  接边质量评价" & ToStr(recSet.Fields("F506")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "7)  结论总分" & ToStr(recSet.Fields("F507")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "8)  数据质量检验评价单位" & ToStr(recSet.Fields("F508")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "9)  数据质量评价日期" & ToStr(recSet.Fields("F509")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "10) 数据质量总评价" & ToStr(recSet.Fields("F510")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & Chr(13) + Chr(10)

            StrInfo = StrInfo & "6.  产品发行信息" & Chr(13) + Chr(10)
            StrInfo = StrInfo & "1)  产品所有权单位名称" & ToStr(recSet.Fields("F601")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "2)  产品生产单位名称" & ToStr(recSet.Fields("F602")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "3)  产品出版单位名称" & ToStr(recSet.Fields("F603")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "4)  产品代号" & ToStr(recSet.Fields("F604")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "5)  产品价格" & ToStr(recSet.Fields("F605")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "6)  分发介质" & ToStr(recSet.Fields("F606")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "7)  分发格式" & ToStr(recSet.Fields("F607")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "8)  分发者联系电话" & ToStr(recSet.Fields("F608")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "9)  分发者传真电话" & ToStr(recSet.Fields("F609")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "10) 分发者所在省、市名称" & ToStr(recSet.Fields("F610")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "11) 分发者通讯地址" & ToStr(recSet.Fields("F611")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "12) 分发者邮政编码" & ToStr(recSet.Fields("F612")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "13) 分发单位名称" & ToStr(recSet.Fields("F613")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "14) 分发者电子邮箱地址" & ToStr(recSet.Fields("F614")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "15) 分发者网络地址" & ToStr(recSet.Fields("F615")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "16) 分发日期" & ToStr(recSet.Fields("F616")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & "17) 数据存放路径" & ToStr(recSet.Fields("F617")) & Chr(13) + Chr(10)
            StrInfo = StrInfo & Chr(13) + Chr(10)

            ' The recordset can be closed before the file write because all text is already held
            ' in StrInfo.
            recSet.Close()


            ' WriteLine adds one more line break after the final blank line of the text.
            InStrTemp.WriteLine(StrInfo)
            recSet = Nothing
            InStrTemp.Close()

        End If
        Exit Sub
' Empty handler: an error anywhere ends the sub silently, including a column name missing from the
' table. It may leave the text file open or partly created.
ErrHandle:

    End Sub
#End Region

    ''' <summary>
    ''' Coarse comparison of two references. Two projected systems count as equal when their central
    ''' meridians in degrees match, whatever their other parameters. Any two geographic systems
    ''' count as equal. Every other pairing, including Nothing on either side, gives False.
    ''' </summary>
    Public Function IsEqual(ByVal pSpatialReference1 As ISpatialReference, ByVal pSpatialReference2 As ISpatialReference) As Boolean
        IsEqual = False
        If TypeOf pSpatialReference1 Is IProjectedCoordinateSystem And TypeOf pSpatialReference2 Is IProjectedCoordinateSystem Then
            Dim pProjectedCoordinateSystem1, pProjectedCoordinateSystem2 As IProjectedCoordinateSystem
            pProjectedCoordinateSystem1 = pSpatialReference1
            pProjectedCoordinateSystem2 = pSpatialReference2
            If pProjectedCoordinateSystem1.CentralMeridian(True) = pProjectedCoordinateSystem2.CentralMeridian(True) Then
                IsEqual = True
            Else
                IsEqual = False
            End If
        ElseIf TypeOf pSpatialReference1 Is IGeographicCoordinateSystem And TypeOf pSpatialReference2 Is IGeographicCoordinateSystem Then
            IsEqual = True
        Else
            IsEqual = False
            Exit Function
        End If
    End Function
    '---------------------------------------------------------- +
    ' function: PolygonToPolyline
    ' purpose:  convert polygon elements to polylines
    ' =========================================================
    '传入的多边形每个环肯定是封闭的，变成polyline后，最后一个点和第一个点是重复的，可以用后面的点来生成线段
    Public Function PolygonToPolyline(ByRef pPolygon As IPolygon) As ESRI.ArcGIS.Geometry.IGeometryCollection

        '---------------------------------------------------------- +
        ' declare and initialize variables
        '---------------------------------------------------------- +
        Dim pGeometryColl As IGeometryCollection
        Dim pOutGeometryColl As IGeometryCollection
        Dim pSegmentColl As ISegmentCollection
        Dim pPathColl As IGeometryCollection
        Dim pClone As IClone
        Dim pPath As IPath
        Dim i As Long

        ' Each ring of the polygon becomes one path of a new polyline, in ring order. The polygon
        ' is cloned first so the caller's polygon is not touched; the segments of each cloned ring
        ' are appended to a fresh Path. An empty polygon gives an empty polyline.
        pOutGeometryColl = New ESRI.ArcGIS.Geometry.Polyline
        pClone = pPolygon
        pPathColl = pClone.Clone
        For i = 0 To pPathColl.GeometryCount - 1
            pSegmentColl = New ESRI.ArcGIS.Geometry.Path
            pSegmentColl.AddSegmentCollection(pPathColl.Geometry(i))
            pOutGeometryColl.AddGeometry(pSegmentColl)
        Next i

        PolygonToPolyline = pOutGeometryColl

    End Function

    '*****************************************
    '*   功能：复制源要素的属性值到目标要素           *
    '*       精确匹配                          *
    '*   参数：S,D:目标要素和源要素            *
    '*   返回：成功返回True，否则返回False        *
    '*****************************************

    Public Function COPYATTRIBUTES1(ByVal pSourceFeature As ESRI.ArcGIS.Geodatabase.IFeature, ByVal pDestinationFeature As ESRI.ArcGIS.Geodatabase.IFeatureBuffer) As Boolean
        ' Copies same-named fields into the buffer. A destination field named MYOID, in any case,
        ' receives the source OID. Other editable non-geometry fields take the source value; a
        ' null source value becomes '' in string fields and 0 in any other type. Fields the source
        ' lacks are left as they are. The result is True only when the loop completes; an
        ' exception gives False with earlier fields already written.
        Dim i As Integer, j As Integer, SIndex As Integer, iValue As Integer
        Dim pField As ESRI.ArcGIS.Geodatabase.IField
        Dim pFields As ESRI.ArcGIS.Geodatabase.IFields
        Dim pDFeature As ESRI.ArcGIS.Geodatabase.IFeature

        COPYATTRIBUTES1 = False
        Try
            pFields = pDestinationFeature.Fields
            For i = 0 To pFields.FieldCount - 1
                pField = pFields.Field(i)
                If UCase(pField.Name) = "MYOID" Then
                    pDestinationFeature.Value(i) = pSourceFeature.OID
                ElseIf pField.Editable And pField.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry Then
                    SIndex = pSourceFeature.Fields.FindField(pField.Name)
                    If SIndex > -1 Then
                        ' vbNull is the VarType of a DBNull value.
                        If VarType(pSourceFeature.Value(SIndex)) <> vbNull Then
                            pDestinationFeature.Value(i) = pSourceFeature.Value(SIndex)
                        ElseIf pField.Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeString Then
                            pDestinationFeature.Value(i) = ""
                        Else
                            pDestinationFeature.Value(i) = 0
                        End If
                    End If
                End If
            Next
            COPYATTRIBUTES1 = True

        Catch ex As Exception

        End Try


    End Function

    ''' <summary>
    ''' Name-matched copy with different rules from COPYATTRIBUTES1. It skips fields whose names
    ''' contain a dot, blob and geometry fields, and non-editable ones, and it leaves the
    ''' destination value unchanged when the source value is null (VarType 1). It has no special OID
    ''' field. The result is True when the loop completes, False on any exception with earlier
    ''' fields already copied.
    ''' </summary>
    Public Function CopyAttributes(ByVal pSourceFeature As ESRI.ArcGIS.Geodatabase.IFeature, ByVal pDestinationFeature As ESRI.ArcGIS.Geodatabase.IFeatureBuffer) As Boolean
        Dim i As Integer, SI As Integer
        Dim pFieldS As ESRI.ArcGIS.Geodatabase.IField
        Dim pFieldsS As ESRI.ArcGIS.Geodatabase.IFields

        CopyAttributes = False
        Try
            pFieldsS = pDestinationFeature.Fields
            '属性目的要素循环字段
            For i = 0 To pFieldsS.FieldCount - 1
                pFieldS = pFieldsS.Field(i)
                ' InStr returns 0 when no dot is found, so the test '< 1' keeps only unqualified
                ' names.
                If InStr(pFieldS.Name, ".") < 1 And pFieldS.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeBlob And _
                pFieldS.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry And pFieldS.Editable Then
                    SI = pSourceFeature.Fields.FindField(pFieldS.Name)
                    If SI > -1 Then
                        If VarType(pSourceFeature.Value(SI)) <> 1 Then
                            pDestinationFeature.Value(i) = pSourceFeature.Value(SI)
                        End If
                    End If
                End If
            Next
            CopyAttributes = True

        Catch ex As Exception

        End Try

    End Function

    '*****************************************
    '*   功能：复制源要素的属性值到目标要素           *
    '*       精确匹配                          *
    '*   参数：S,D:目标要素和源要素，面积           *
    '*   返回：成功返回True，否则返回False        *
    '*****************************************
    Public Function CopyAttributes(ByVal pSourceFeature As ESRI.ArcGIS.Geodatabase.IFeature, ByVal pDestinationFeature As ESRI.ArcGIS.Geodatabase.IFeatureBuffer, ByVal area As ESRI.ArcGIS.Geometry.IArea) As Boolean
        ' Same copy rules as the two-argument overload, except one field. A destination field
        ' named exactly YDMJ, compared case-sensitively, receives area.Area instead of a source
        ' value, whether or not the source has such a field.
        Dim i As Integer, SI As Integer
        Dim pFieldS As ESRI.ArcGIS.Geodatabase.IField
        Dim pFieldsS As ESRI.ArcGIS.Geodatabase.IFields

        CopyAttributes = False
        Try
            pFieldsS = pDestinationFeature.Fields
            '属性目的要素循环字段
            For i = 0 To pFieldsS.FieldCount - 1
                pFieldS = pFieldsS.Field(i)
                If InStr(pFieldS.Name, ".") < 1 And pFieldS.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeBlob And _
                pFieldS.Type <> ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry And pFieldS.Editable Then
                    If pFieldS.Name = "YDMJ" Then
                        pDestinationFeature.Value(i) = area.Area
                    Else
                        SI = pSourceFeature.Fields.FindField(pFieldS.Name)
                        If SI > -1 Then
                            If VarType(pSourceFeature.Value(SI)) <> 1 Then
                                pDestinationFeature.Value(i) = pSourceFeature.Value(SI)
                            End If
                        End If
                    End If
                End If
            Next
            CopyAttributes = True

        Catch ex As Exception

        End Try

    End Function

    '记录到数据库表
    Public Sub RecordToTable(ByVal pFeature As ESRI.ArcGIS.Geodatabase.IFeature, ByVal LayerID As Long, ByVal UserID As Long)
        ' Inserts one row into tbUpdateFeatures with the value of the feature's first field, the
        ' layer and user IDs, and the update project name. It uses the shared gcmdSQL command,
        ' which must be ready before the call; errors from Execute propagate to the caller.
        Dim lngObjectID As Long
        Dim strMatchQC As String '是否匹配，并添加到pWorkspace数据库中
        lngObjectID = pFeature.Value(0) '获取要素的OID



        ' The project name is embedded as a SQL string literal, so single quotes are doubled, e.g.
        ' a'b becomes a''b; the numeric values are concatenated directly.
        gcmdSQL.CommandText = "insert into tbUpdateFeatures(objectid, tableid,UserID,ProjectName) values(" & lngObjectID & "," & LayerID & "," & UserID & ",'" & Replace(g_FeatureUpdateProjectName, "'", "''") & "')"
        gcmdSQL.Execute()

    End Sub

    ''' <summary>
    ''' Clips a line feature to a sheet polygon and inserts the result through the given buffer and
    ''' cursor. The polygon is projected into the feature's reference first, which changes the
    ''' caller's polygon object. A non-empty 1-dimensional intersection is inserted with copied
    ''' attributes and projected to pNewSpatialReference. Otherwise the polygon is shrunk inward by
    ''' 1% of its width, and if that smaller polygon touches the feature, the unclipped shape is
    ''' inserted. msg carries the exception text whenever an error occurred.
    ''' </summary>
    Public Function SplitAndGetLineFeature(ByVal pFeature As ESRI.ArcGIS.Geodatabase.IFeature, ByVal pPolygon As ESRI.ArcGIS.Geometry.IPolygon, ByVal pInsertFeatureBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer, ByVal pInsertFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor, ByVal pNewSpatialReference As ESRI.ArcGIS.Geometry.ISpatialReference, ByRef msg As String) As Integer
        'Result = 1：与原有要素有相交，或可以接边合并：相等属性直接赋值
        'Result = 2：处理出错后按原要素图形写入
        'Result = 3：与原有要素没相交，而且不能合并，一条新要素
        'Result = -1：程序出错
        Dim pFeatureGeo As ESRI.ArcGIS.Geometry.IGeometry
        ' ShapeCopy keeps the operations below from changing the stored feature geometry.
        pFeatureGeo = pFeature.ShapeCopy
        pPolygon.Project(pFeatureGeo.SpatialReference)
        Dim pPolyline As ESRI.ArcGIS.Geometry.IPolyline
        Dim pTopoOpe As ESRI.ArcGIS.Geometry.ITopologicalOperator3
        pTopoOpe = pPolygon
        pTopoOpe.Simplify()
        Dim Result As Integer = -1
        msg = ""

        Try
            ' An intersection with dimension esriGeometry1Dimension keeps only the line parts
            ' inside or along the polygon, returned as a polyline.
            pPolyline = pTopoOpe.Intersect(pFeatureGeo, ESRI.ArcGIS.Geometry.esriGeometryDimension.esriGeometry1Dimension)
            If Not pPolyline Is Nothing And pPolyline.IsEmpty = False Then
                '--------------------------------------------------
                '有相交，相等的属性直接赋值
                '--------------------------------------------------
                If CopyAttributes(pFeature, pInsertFeatureBuffer) = False Then
                    Result = 10
                End If
                pInsertFeatureBuffer.Shape = pPolyline
                pInsertFeatureBuffer.Shape.Project(pNewSpatialReference)

                pInsertFeatureCursor.InsertFeature(pInsertFeatureBuffer)

                Result = 1
            Else
                '下面进行接边合并试验
                pTopoOpe = pPolygon
                Dim pInsidePolygon As ESRI.ArcGIS.Geometry.IPolygon
                ' A negative buffer shrinks the polygon. For a sheet 6000 units wide the distance
                ' is -60, giving an inner polygon about 60 units inside each edge, in the units of
                ' the feature's reference.
                pInsidePolygon = pTopoOpe.Buffer(-pPolygon.Envelope.Width / 100)

                pTopoOpe = pInsidePolygon
                pTopoOpe.Simplify()

                Dim pRelationalOperator As ESRI.ArcGIS.Geometry.IRelationalOperator
                pRelationalOperator = pTopoOpe
                ' Touches is true when the feature meets the inner polygon only on its boundary
                ' and not in its interior.
                If pRelationalOperator.Touches(pFeature.Shape) = True Then
                    '--------------------------------------------------
                    '没相交但是可以合并，相等的属性直接赋值
                    '--------------------------------------------------
                    CopyAttributes(pFeature, pInsertFeatureBuffer)
                    pInsertFeatureBuffer.Shape = pFeature.Shape
                    pInsertFeatureBuffer.Shape.Project(pNewSpatialReference)
                    pInsertFeatureCursor.InsertFeature(pInsertFeatureBuffer)

                    Result = 1
                Else
                    '--------------------------------------------------
                    '没相交，也不可以合并，属于一条新要素
                    '--------------------------------------------------
                    Result = 3
                End If
            End If
        Catch ex As Exception

            ' Fallback after any failure above: insert the feature's original shape with its
            ' attributes, without projecting it to pNewSpatialReference.
            Try
                msg = ex.Message
                CopyAttributes(pFeature, pInsertFeatureBuffer)
                pInsertFeatureBuffer.Shape = pFeature.Shape
                pInsertFeatureCursor.InsertFeature(pInsertFeatureBuffer)
                Result = 2
            Catch ex1 As Exception
                msg = ex1.Message
                Result = -1
            End Try
        End Try
        SplitAndGetLineFeature = Result
    End Function

#Region "Write dxf File"
    ''' <summary>
    ''' 转换dxf数据文件
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function writeDXF(ByVal targetWorkspace As ESRI.ArcGIS.Geodatabase.IWorkspace, ByVal sDXFModel As String, ByVal sdesDXF As String, ByVal lbMainMessage As System.Windows.Forms.Label, ByVal ProgressBar1 As System.Windows.Forms.ProgressBar, ByVal lbLayerMessage As System.Windows.Forms.Label, ByVal ProgressBar2 As System.Windows.Forms.ProgressBar) As Boolean
        ' Exports every feature class of the workspace through the DwgWriter component. Classes
        ' inside feature datasets are written first, then standalone ones, each passed to
        ' FeatureClass2DwgFile after PrepareWriteDwg has received the model name and destination
        ' path. Labels and two progress bars report progress. The result is True only when both
        ' loops and the release calls finish; any exception is swallowed and the result stays
        ' False.
        lbMainMessage.Text = "正在输出dxf"

        Dim DwgWriter As DWGCORE_COMLib.IDwgWriter = New DWGCORE_COMLib.DwgWriter
        lbMainMessage.Text = "正在输出dxf:正在创建DwgWriter组件..."

        lbMainMessage.Text = "正在输出dxf:正在准备写入dxf文件"

        Try
            ' Errors are swallowed here, e.g. when the bar is already at its maximum and the
            ' control rejects the larger value.
            ProgressBar1.Value = ProgressBar1.Value + 1     '更新进度条位置
        Catch ex As Exception

        End Try

        ProgressBar2.Value = 0

        Dim strDwgModelName As String
        strDwgModelName = sDXFModel   '模型名称

        Try
            ' Called once, before any feature class is written.
            DwgWriter.PrepareWriteDwg(strDwgModelName, sdesDXF) '准备输出dxf文件,写入模型名称

            Dim lngFeatureClassCount As Integer
            ' The count sets ProgressBar2's maximum. The first loop advances once per feature
            ' dataset rather than per class, so the bar can end short of it, and stops at it.
            lngFeatureClassCount = GetFeatureClassCount(targetWorkspace)    '空间数据文件要素类个数.

            Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset, pEnumFeatureClass As ESRI.ArcGIS.Geodatabase.IEnumDataset
            pEnumFeatureClass = targetWorkspace.Datasets(esriDatasetType.esriDTFeatureDataset)
            ProgressBar2.Maximum = lngFeatureClassCount
            pEnumFeatureClass.Reset()
            pDataset = pEnumFeatureClass.Next
            Dim pFD As ESRI.ArcGIS.Geodatabase.IFeatureDataset
            Dim pFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
            Dim pFClass2 As ESRI.ArcGIS.Geodatabase.IDataset
            While pDataset Is Nothing = False
                If ProgressBar2.Value < ProgressBar2.Maximum Then ProgressBar2.Value = ProgressBar2.Value + 1
                pFD = pDataset
                If pFD Is Nothing = False Then
                    Dim pEFClass As ESRI.ArcGIS.Geodatabase.IEnumDataset
                    pEFClass = pFD.Subsets
                    pFClass2 = pEFClass.Next
                    With pEFClass
                        Do While Not pFClass2 Is Nothing
                            lbMainMessage.Text = String.Format("正在转换要素集{0}...", pFClass2.Name)
                            ' Subsets may include items that are not feature classes; TryCast
                            ' turns those into Nothing so they are skipped.
                            pFClass = TryCast(pFClass2, ESRI.ArcGIS.Geodatabase.IFeatureClass)
                            If pFClass Is Nothing = False Then
                                DwgWriter.FeatureClass2DwgFile(pFClass)
                            End If

                            pFClass2 = pEFClass.Next
                        Loop
                    End With
                End If
                pDataset = pEnumFeatureClass.Next
            End While
            pEnumFeatureClass = Nothing
            pEnumFeatureClass = targetWorkspace.Datasets(esriDatasetType.esriDTFeatureClass)
            pDataset = pEnumFeatureClass.Next
            While pDataset Is Nothing = False
                ProgressBar2.Value = ProgressBar2.Value + 1
                ' Only feature-class datasets are enumerated in this loop, so each item converts
                ' to IFeatureClass.
                pFClass = pDataset
                If pFClass Is Nothing = False Then
                    lbLayerMessage.Text = String.Format("正在转换要素集{0}...", pDataset.Name)
                    DwgWriter.FeatureClass2DwgFile(pFClass)
                End If

                pDataset = pEnumFeatureClass.Next
            End While
            If ProgressBar2.Value < ProgressBar2.Maximum Then
                ProgressBar2.Value = ProgressBar2.Maximum
            End If

            '释放
            System.Runtime.InteropServices.Marshal.ReleaseComObject(pEnumFeatureClass)
            ' This releases the workspace passed in as well as the enumerator, so the caller
            ' should not use its own reference to that workspace afterwards.
            System.Runtime.InteropServices.Marshal.ReleaseComObject(targetWorkspace)
            targetWorkspace = Nothing
            writeDXF = True

        Catch ex As Exception

        End Try


    End Function

    ''' <summary>
    ''' Counts every subset of each feature dataset plus every standalone feature class. The
    ''' implicit return variable starts at 0, so an empty workspace gives 0. Subsets are counted
    ''' whether or not they are feature classes, while writeDXF writes only the feature classes
    ''' among them.
    ''' </summary>
    Private Function GetFeatureClassCount(ByVal pWorkspace As ESRI.ArcGIS.Geodatabase.IWorkspace) As Integer
        '函数说明：
        '描述:返回给定文件工作空间(pWorkspace)的总的要素类个数
        '输入：要素文件地理数据库工作空间(pWorkspace)
        '输出：函数返回值为Integer整型，即总的要素类个数.
        Dim pEnumFeatureClass As ESRI.ArcGIS.Geodatabase.IEnumDataset
        Dim pDataset As ESRI.ArcGIS.Geodatabase.IDataset
        Dim pFD As ESRI.ArcGIS.Geodatabase.IFeatureDataset
        Dim pEFClass As ESRI.ArcGIS.Geodatabase.IEnumDataset
        Dim pFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFClass2 As ESRI.ArcGIS.Geodatabase.IDataset
        pEnumFeatureClass = pWorkspace.Datasets(esriDatasetType.esriDTFeatureDataset)
        '初始化指针
        pEnumFeatureClass.Reset()
        pDataset = pEnumFeatureClass.Next
        While pDataset Is Nothing = False
            pFD = pDataset
            If pFD Is Nothing = False Then
                pEFClass = pFD.Subsets
                pFClass2 = pEFClass.Next
                While pFClass2 Is Nothing = False
                    GetFeatureClassCount = GetFeatureClassCount + 1
                    pFClass2 = pEFClass.Next
                End While
            End If
            pDataset = pEnumFeatureClass.Next
        End While
        '统计总的个数
        pEnumFeatureClass = Nothing
        pEnumFeatureClass = pWorkspace.Datasets(esriDatasetType.esriDTFeatureClass)
        pDataset = pEnumFeatureClass.Next
        While pDataset Is Nothing = False
            pFClass = pDataset
            If pFClass Is Nothing = False Then
                GetFeatureClassCount = GetFeatureClassCount + 1
            End If
            pDataset = pEnumFeatureClass.Next

        End While

    End Function

#End Region

End Module
