' Clip by a drawn shape, a typed rectangle or selected features, through frmDrawObjectClip
' and its seven entry points, into shapefiles, personal and file geodatabases.
Imports System.Reflection
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports NetTopologySuite.IO.Esri

''' <summary>
''' xUnit makes a new instance for each Fact, so every test gets its own output folder and a freshly
''' loaded map and cannot see another test's files.
''' </summary>
Public Class ClipWizardTests
    ''' <summary>
    ''' Every output target below is placed under this folder. Tests mix "\" and "/" when building
    ''' these paths, and Windows accepts both.
    ''' </summary>
    Private ReadOnly m_dir As String = TestData.NewFolder()
    ''' <summary>
    ''' The map holds three vector layers and one raster. The assertions refer to them as parcels,
    ''' roads, wells and dem.tif.
    ''' </summary>
    Private ReadOnly m_map As Map = ArcMap.ArcMapHost.LoadMap({TestData.Polygons(m_dir), TestData.Lines(m_dir), TestData.Points(m_dir)}, {TestData.Image(m_dir)})

    ''' <summary>What the person does in the wizard: the output kind and target, a buffer, a where clause per layer.</summary>
    Private Class Choices
        ''' <summary>
        ''' This is one of "shp", "mdb" or "gdb", each clicking its option on the output page. Any
        ''' other value leaves the option as the wizard set it.
        ''' </summary>
        Public Kind As String = "shp"
        Public Target As String
        ''' <summary>
        ''' When set, this is typed into txtScale on the second page. The line and point tools need
        ''' it, as the tests show.
        ''' </summary>
        Public Buffer As String
        ''' <summary>
        ''' Setting this also makes Fill double-click parcels in the list, and Run types it into the
        ''' form that has txtWhere.
        ''' </summary>
        Public Where As String
        ''' <summary>
        ''' The order is xmin, ymin, xmax, ymax, matching the four boxes Fill writes.
        ''' </summary>
        Public TypedRect As Double()
        ''' <summary>
        ''' Only 1 is acted on. Fill then presses Next from the second page, records the index and
        ''' closes the form without output. The default -1 runs the wizard to its end.
        ''' </summary>
        Public StopOnStep As Integer = -1
        ''' <summary>
        ''' This is written only on a StopOnStep run. A value of 1 means Next did not leave the
        ''' second page.
        ''' </summary>
        Public ReachedStep As Integer
        ''' <summary>
        ''' Nothing takes dem.tif out of the chosen layers and skips the raster page. A folder keeps
        ''' the raster and fills that page.
        ''' </summary>
        Public ImageFolder As String
        ''' <summary>
        ''' This is typed into txtXStep. A non-numeric value such as "x" is used to make the raster
        ''' clip fail.
        ''' </summary>
        Public CellSize As String = "100"
        ''' <summary>
        ''' This holds the lines of lstReport once the last Next has run. It stays Nothing on a
        ''' StopOnStep run.
        ''' </summary>
        Public Report As String()
    End Class

    ''' <summary>Runs a command from the host (or one made by the framework) and fills the wizard; returns the message boxes seen.</summary>
    Private Function Run(ByVal command As String, ByVal track As String, ByVal c As Choices, Optional ByVal cmd As ESRI.ArcGIS.SystemUI.ICommand = Nothing) As List(Of String)
        ' A command passed in is used as it stands. Otherwise the host makes "DataPickup." &
        ' command bound to m_map.
        cmd = If(cmd, ArcMap.ArcMapHost.CreateCommand("DataPickup." & command, m_map))
        ' The callback is run for each form that appears. The clip wizard is checked first, then
        ' the where dialog, then any form with a TreeView. Every other form is cancelled so that
        ' the run cannot hang on it.
        Dim driver As New FormDriver(Sub(f)
                                         If TypeOf f Is frmDrawObjectClip Then
                                             Fill(CType(f, frmDrawObjectClip), c)
                                         ElseIf f.Controls.Find("txtWhere", True).Length > 0 Then
                                             f.Controls.Find("txtWhere", True)(0).Text = c.Where
                                             CType(f.Controls.Find("btnOK", True)(0), Button).PerformClick()
                                         ElseIf f.Controls.OfType(Of TreeView)().Any() Then
                                             ' First throws if the form has no button titled "OK",
                                             ' which fails the test.
                                             f.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
                                         Else
                                             FormDriver.Cancel(f)
                                         End If
                                     End Sub)
        ' The track is a string of space-separated "x,y" points in map units, such as the two
        ' corners of a rectangle or a circle's centre and a point on its edge. The clip commands
        ' take no track.
        driver.Run(Sub() ArcMap.ArcMapHost.Run(cmd, m_map, ArcMap.ArcMapHost.ParseTrack(track)))
        ' The tests read the last message, which the completed run ends with.
        Return driver.Messages
    End Function

    ''' <summary>
    ''' Next is pressed once per page in the wizard's order: layers, extent and buffer, output, the
    ''' raster page when an image folder is given, and then the final Next, which runs the clip and
    ''' fills lstReport.
    ''' </summary>
    Private Shared Sub Fill(ByVal frm As frmDrawObjectClip, ByVal c As Choices)
        Dim w = frm.WizardControl1
        ' This click comes first because the items ClickItem picks below are looked for in
        ' ListBox2 afterwards.
        frm.cmdAllIn1.PerformClick()
        If c.ImageFolder Is Nothing Then
            ClickItem(frm.ListBox2, "dem.tif", "OnClick")
            frm.cmdOneOut1.PerformClick()
        End If
        If c.Where IsNot Nothing Then ClickItem(frm.ListBox2, "parcels", "OnDoubleClick")
        FormDriver.PressNext(w)
        If c.TypedRect IsNot Nothing Then
            frm.txtXMin.Text = CStr(c.TypedRect(0)) : frm.txtYMin.Text = CStr(c.TypedRect(1))
            frm.txtXMax.Text = CStr(c.TypedRect(2)) : frm.txtYMax.Text = CStr(c.TypedRect(3))
        End If
        If c.Buffer IsNot Nothing Then frm.txtScale.Text = c.Buffer
        ' Pressing Next here checks the extent or buffer just entered. The refusal tests expect
        ' the wizard still to be on index 1 after it.
        If c.StopOnStep = 1 Then
            FormDriver.PressNext(w)
            c.ReachedStep = w.CurrentStepIndex
            ' Closing here ends the run with nothing written, so these runs make no assertion on
            ' output.
            frm.Close()
            Return
        End If
        FormDriver.PressNext(w)
        Select Case c.Kind
            Case "shp" : frm.optSHP.PerformClick()
            Case "mdb" : frm.optMDB.PerformClick()
            Case "gdb" : frm.optFileGDB.PerformClick()
        End Select
        ' The path is taken as typed. A shapefile target is a folder, while mdb and gdb targets
        ' are the database path.
        frm.TextBox1.Text = c.Target
        FormDriver.PressNext(w)
        If c.ImageFolder IsNot Nothing Then
            ' The folder dialog opens on the box's folder, and OK keeps it.
            frm.txtImageFileName.Text = c.ImageFolder
            ' The first entry of ComboBox1 is chosen and then the cell size is typed; Button6
            ' confirms the folder.
            CType(frm.Controls.Find("ComboBox1", True)(0), ComboBox).SelectedIndex = 0
            frm.txtXStep.Text = c.CellSize
            frm.Button6.PerformClick()
            FormDriver.PressNext(w)
        End If
        ' This last Next runs the clip, so the report can be read only after it.
        FormDriver.PressNext(w)
        c.Report = frm.lstReport.Items.Cast(Of Object)().Select(Function(o) CStr(o)).ToArray()
    End Sub

    ''' <summary>Selects a list item and clicks (or double-clicks) it, as the mouse does.</summary>
    Private Shared Sub ClickItem(ByVal list As ListBox, ByVal item As String, ByVal click As String)
        list.SelectedItem = item
        ' Control's protected OnClick or OnDoubleClick is invoked by reflection to raise the event
        ' a real click would. The click argument must name one of those methods.
        GetType(Control).GetMethod(click, BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(list, {EventArgs.Empty})
    End Sub

    ''' <summary>The NAME values of a written shapefile.</summary>
    Friend Shared Function ShpNames(ByVal folder As String, ByVal layer As String) As String()
        ' The shapefile is read as GB2312 so that the Chinese NAME values decode. The names are
        ' sorted so that comparisons do not depend on write order.
        Return Shapefile.ReadAllFeatures(IO.Path.Combine(folder, layer & ".shp"), New NetTopologySuite.IO.Esri.Shapefiles.Readers.ShapefileReaderOptions() With {.Encoding = System.Text.Encoding.GetEncoding("GB2312")}).
            Select(Function(f) CStr(f.Attributes("NAME"))).OrderBy(Function(n) n).ToArray()
    End Function

    ''' <summary>The NAME values of a class in a geodatabase, read back through its workspace factory.</summary>
    Friend Shared Function GdbNames(ByVal factory As IWorkspaceFactory, ByVal path As String, ByVal layer As String) As String()
        ' The geodatabase is reopened from its file through the given factory, so the test reads
        ' what was actually written rather than any open state.
        Dim fc = CType(factory.OpenFromFile(path, 0), IFeatureWorkspace).OpenFeatureClass(layer)
        Dim names As New List(Of String)
        Dim cur = fc.Search(Nothing, False)
        Dim f = cur.NextFeature()
        Do While f IsNot Nothing
            names.Add(CStr(f.Value(fc.FindField("NAME"))))
            f = cur.NextFeature()
        Loop
        Return names.OrderBy(Function(n) n).ToArray()
    End Function

    <Fact>
    Public Sub DraggedRectangleClipsEveryLayerToShapefiles()
        ' The rectangle spans 500500 to 502000 east and 2999500 to 3000500 north. The last message
        ' box must be the completion message.
        Dim msgs = Run("ExportByRectTool", "500500,2999500 502000,3000500", New Choices() With {.Target = m_dir & "\out"})
        Assert.StartsWith("数据转换完成", msgs.Last())
        Assert.Equal({"乙", "甲"}, ShpNames(m_dir & "/out", "parcels"))
        Assert.Equal({"东路"}, ShpNames(m_dir & "/out", "roads"))
        Assert.Equal({"井一"}, ShpNames(m_dir & "/out", "wells"))
    End Sub

    <Fact>
    Public Sub DrawnPolygonClipsIntoAPersonalGeodatabase()
        Dim mdb = m_dir & "\out.mdb"
        Run("ExportByPolygonTool", "500000,3000000 500000,3001200 501200,3000000", New Choices() With {.Kind = "mdb", .Target = mdb})
        Dim f As New AccessWorkspaceFactory()
        Assert.Equal({"甲"}, GdbNames(f, mdb, "parcels"))
        Assert.Equal({"井一", "井二"}, GdbNames(f, mdb, "wells"))
    End Sub

    <Fact>
    Public Sub DrawnCircleClipsIntoAFileGeodatabase()
        Dim gdb = m_dir & "\out.gdb"
        ' The two track points are 50 map units apart.
        Run("ExportByCircleTool", "500700,3000100 500750,3000100", New Choices() With {.Kind = "gdb", .Target = gdb})
        Dim f As New FileGDBWorkspaceFactory()
        Assert.Equal({"甲"}, GdbNames(f, gdb, "parcels"))
        Assert.Equal({"井一"}, GdbNames(f, gdb, "wells"))
        ' This expects the roads class to exist yet hold no feature, while the other two layers
        ' each keep one.
        Assert.Empty(GdbNames(f, gdb, "roads"))
    End Sub

    <Fact>
    Public Sub DrawnLineClipsByItsBufferAndRefusesToGoOnWithoutOne()
        Dim refused As New Choices() With {.StopOnStep = 1}
        ' With no buffer typed, the line alone gives no area, so Next must be refused.
        Run("ExportByLineTool", "500000,3000900 500200,3000900", refused)
        Assert.Equal(1, refused.ReachedStep)
        ' A 50-unit buffer around the horizontal line at north 3000900 reaches one well and one
        ' parcel.
        Run("ExportByLineTool", "500000,3000900 500200,3000900", New Choices() With {.Buffer = "50", .Target = m_dir & "\line"})
        Assert.Equal({"井二"}, ShpNames(m_dir & "/line", "wells"))
        Assert.Equal({"甲"}, ShpNames(m_dir & "/line", "parcels"))
    End Sub

    <Fact>
    Public Sub ClickedPointClipsByItsBuffer()
        ' A 10-unit buffer around the point keeps one well and writes an empty roads shapefile.
        Run("ExportByPointTool", "500700,3000100", New Choices() With {.Buffer = "10", .Target = m_dir & "\point"})
        Assert.Equal({"井一"}, ShpNames(m_dir & "/point", "wells"))
        Assert.Empty(ShpNames(m_dir & "/point", "roads"))
    End Sub

    <Fact>
    Public Sub SelectedFeaturesClipTogether()
        ' Parcels whose TYPE is 1 or 2 are selected, and their shapes clip every layer, including
        ' parcels itself.
        ArcMap.ArcMapHost.SelectFeatures(m_map, "parcels.shp", "TYPE <= 2")
        ' Made by the host with the map, then as the framework makes it, with no arguments.
        For Each made In {Nothing, New ExportBySelectFeaturesCmd()}
            ' The two runs get separate folders so that the second cannot pass on the first run's
            ' files.
            Dim folder = m_dir & "/sel" & If(made Is Nothing, "", "2")
            Run("ExportBySelectFeaturesCmd", "", New Choices() With {.Target = folder}, made)
            Assert.Equal({"乙", "甲"}, ShpNames(folder, "parcels"))
            Assert.Equal({"井一", "井二"}, ShpNames(folder, "wells"))
            Assert.Equal({"东路"}, ShpNames(folder, "roads"))
        Next
    End Sub

    <Fact>
    Public Sub TypedRectangleClipsAndRefusesMaxBelowMin()
        ' Here xmin 501000 is above xmax 500000, so Next on the extent page must be refused.
        Dim refused As New Choices() With {.TypedRect = {501000, 3000000, 500000, 3001000}, .StopOnStep = 1}
        Run("InputRectClip", "", refused)
        Assert.Equal(1, refused.ReachedStep)
        ' This strip, 400 wide and 1000 tall from the south-west corner, holds only one well.
        Run("InputRectClip", "", New Choices() With {.TypedRect = {500000, 3000000, 500400, 3001000}, .Target = m_dir & "\typed"})
        Assert.Equal({"井二"}, ShpNames(m_dir & "/typed", "wells"))
    End Sub

    <Fact>
    Public Sub RasterLayersAreClippedBesideTheVectorLayers()
        Dim images = TestData.NewFolder()
        ' A triangle over the south-west 1000 m, its hypotenuse from north-west to south-east, at 100 m cells.
        Run("ExportByPolygonTool", "500000,3000000 500000,3001000 501000,3000000", New Choices() With {.Target = m_dir & "\both", .ImageFolder = images})
        Dim ws = CType(New RasterWorkspaceFactory().OpenFromFile(images, 0), IRasterWorkspace)
        Dim r = CType(ws.OpenRasterDataset("dem.tif").CreateDefaultRaster(), Raster).Data
        ' 1000 m at 100 m cells gives 10 columns.
        Assert.Equal(10, r.Width)
        For row = 0 To 9
            For col = 0 To 9
                ' Rows count from the north. A cell lies wholly inside the triangle when its
                ' north-east corner is, which holds only for col < row. For example, row 3, col 1
                ' spans east 100 to 200 and north offset 600 to 700, which sum to at most 900 <
                ' 1000, and keeps the source value 10*1+5 = 15. Cells with col > row are wholly
                ' outside and must be NaN. Diagonal cells are cut by the hypotenuse and are not
                ' checked.
                If col < row Then Assert.Equal(10 * col + 5, r.Bands(0)(row, col))
                If col > row Then Assert.True(Single.IsNaN(r.Bands(0)(row, col)))
            Next
        Next
        Dim wrong As New Choices() With {.Target = m_dir & "\wrong", .ImageFolder = images, .CellSize = "x"}
        Run("ExportByPolygonTool", "500000,3000000 500000,3001000 501000,3000000", wrong)
        ' A cell size that is not a number must appear as an error line in the report rather than
        ' abort the run.
        Assert.Contains(wrong.Report, Function(l) l.Contains("错误原因"))
    End Sub

    <Fact>
    Public Sub WhereClauseSetInTheQueryDialogNarrowsTheOutput()
        ' The rectangle covers all the data. The where clause is set on parcels only, so both
        ' wells are still written.
        Run("ExportByRectTool", "500000,3000000 503000,3003000", New Choices() With {.Target = m_dir & "\where", .Where = "TYPE = 3"})
        Assert.Equal({"丙"}, ShpNames(m_dir & "/where", "parcels"))
        Assert.Equal({"井一", "井二"}, ShpNames(m_dir & "/where", "wells"))
    End Sub
End Class
