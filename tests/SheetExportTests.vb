' The map drawn sheet by sheet, by the selected features (clsOutputRasterBySelectObject)
' and by the features of a custom sheet-index layer (clsOutputRasterByCustomMapNo).
Imports System.Drawing
Imports ESRI.ArcGIS.Geometry

Public Class SheetExportTests

    ''' <summary>
    ''' An empty track list, passed to Run for each command.
    ''' </summary>
    Private Shared ReadOnly NoTrack As New List(Of IPoint)

    Private Shared Function ParcelMap(ByVal dir As String) As ESRI.ArcGIS.Carto.Map
        Return ArcMap.ArcMapHost.LoadMap({TestData.Polygons(dir)}, {TestData.Image(dir)})
    End Function

    <Fact>
    Public Sub SelectedFeaturesEachBecomeAnImageClippedToTheirShape()
        Dim dir = TestData.NewFolder()
        Dim map = ParcelMap(dir)
        ' Selects parcels 乙 and 丙; the returned layer is given to the command as its current
        ' layer.
        Dim layer = ArcMap.ArcMapHost.SelectFeatures(map, "parcels.shp", "TYPE >= 2")
        Dim cmd = ArcMap.ArcMapHost.CreateCommand("DataPickup.clsOutputRasterBySelectObject", map, layer)
        Dim driver As New FormDriver(Sub(f)
                                         If TypeOf f Is frmOutputRasterBySelectedObject Then
                                             Dim frm = CType(f, frmOutputRasterBySelectedObject)
                                             ' Pressing OK before a file name is typed produces
                                             ' the one message asserted below, and the form stays
                                             ' open.
                                             frm.OK_Button.PerformClick()
                                             frm.TextBox1.Text = dir
                                             ' The files read below show that this option writes
                                             ' PNG images, each with a .pgw world file.
                                             frm.RadioButton9.PerformClick()
                                             frm.OK_Button.PerformClick()
                                         Else
                                             FormDriver.Cancel(f)
                                         End If
                                     End Sub)
        driver.Run(Sub() ArcMap.ArcMapHost.Run(cmd, map, NoTrack))
        Assert.Equal({"请先输入要输出的文件名！"}, driver.Messages.ToArray())
        ' The command leaves the map with no selection after exporting.
        Assert.Equal(0, map.SelectionCount)
        ' The world file lines are pixel width, two rotations, pixel height (negative), then x and
        ' y of the upper-left pixel's centre.
        Dim w = IO.File.ReadAllLines(IO.Path.Combine(dir, "2.pgw")).Select(Function(l) Double.Parse(l)).ToArray()
        ' Half a pixel back from the centre gives the west edge, X0; since w(3) is negative,
        ' subtracting half of it moves up to the north edge, Y0 + 2500. These are the bounds of
        ' triangle 丙, so file 2 is 丙.
        Assert.Equal(TestData.X0, w(4) - w(0) / 2, 3)
        Assert.Equal(TestData.Y0 + 2500, w(5) - w(3) / 2, 3)
        Using bmp As New Bitmap(IO.Path.Combine(dir, "2.png"))
            ' Inside the triangle its fill; above its hypotenuse, inside the envelope, nothing is drawn.
            Assert.Equal(Color.FromArgb(120, 190, 120).ToArgb(), bmp.GetPixel(bmp.Width \ 4, bmp.Height * 3 \ 4).ToArgb())
            ' Nine tenths across and one tenth down lies north-east of the hypotenuse, so that
            ' pixel stays white.
            Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(bmp.Width * 9 \ 10, bmp.Height \ 10).ToArgb())
        End Using
        ' File 1 is written for the other selected parcel.
        Assert.True(IO.File.Exists(IO.Path.Combine(dir, "1.png")))
    End Sub

    <Fact>
    Public Sub ALayerWithoutSelectionIsRefused()
        Dim dir = TestData.NewFolder()
        Dim map = ParcelMap(dir)
        Dim cmd = ArcMap.ArcMapHost.CreateCommand("DataPickup.clsOutputRasterBySelectObject", map, map.Layer(0))
        ' The layer has no selection, so any form shown would make this handler throw and fail the
        ' test.
        Dim driver As New FormDriver(Sub(f) Throw New InvalidOperationException("no form expected"))
        driver.Run(Sub() ArcMap.ArcMapHost.Run(cmd, map, NoTrack))
        Assert.Equal({"当前图层没有选中的要素对象。 'parcels' "}, driver.Messages.ToArray())
    End Sub

    <Fact>
    Public Sub SheetIndexLayerFeaturesAreNamedByTheChosenField()
        Dim dir = TestData.NewFolder()
        Dim map = ParcelMap(dir)
        ' A second copy of the parcels serves as the sheet-index layer.
        Dim index = TestData.Polygons(TestData.NewFolder())
        Dim cmd = ArcMap.ArcMapHost.CreateCommand("DataPickup.clsOutputRasterByCustomMapNo", map)
        ' The layer is picked twice: the second pick lists its own fields only and waits for one.
        Dim okOnNewLayer = True, fields As String() = {}
        Dim driver As New FormDriver(Sub(f)
                                         If TypeOf f Is frmOutputRasterByCustomMapNo Then
                                             Dim frm = CType(f, frmOutputRasterByCustomMapNo)
                                             ' Both presses open the load-data dialog, which loads
                                             ' the same index file each time.
                                             frm.Button1.PerformClick()
                                             frm.ComboBox2.SelectedItem = "NAME"
                                             frm.Button1.PerformClick()
                                             okOnNewLayer = frm.OK_Button.Enabled
                                             ' Captured after the second load to check that NAME
                                             ' is listed once, not once for each load.
                                             fields = frm.ComboBox2.Items.Cast(Of String)().ToArray()
                                             frm.ComboBox2.SelectedItem = "NAME"
                                             frm.TextBox1.Text = dir
                                             frm.RadioButton3.PerformClick()
                                             frm.OK_Button.PerformClick()
                                         ElseIf f.Text = "加载数据" Then
                                             FormDriver.ChooseFile(f, index)
                                         Else
                                             FormDriver.Cancel(f)
                                         End If
                                     End Sub)
        driver.Run(Sub() ArcMap.ArcMapHost.Run(cmd, map, NoTrack))
        Assert.Empty(driver.Messages)
        Assert.False(okOnNewLayer)
        Assert.Contains("NAME", fields)
        Assert.Equal(fields.Distinct().Count(), fields.Length)
        ' One PDF per index feature, each named by its NAME value, compared in ordinal order.
        Assert.Equal({"丙.pdf", "乙.pdf", "甲.pdf"}, IO.Directory.GetFiles(dir, "*.pdf").Select(Function(p) IO.Path.GetFileName(p)).OrderBy(Function(n) n, StringComparer.Ordinal))
    End Sub
End Class
