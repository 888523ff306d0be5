' The map drawn into an image through a typed rectangle (clsOutputRasterByRect) and a
' dragged one (clsOutputRasterByDragRect), from the host's start.
Imports System.Drawing
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' Exports the map into an image through two host commands and checks the file that comes out.
''' LoadMap gives each test the parcels over the test image in a fresh folder. FormDriver fills
''' frmOutputRasterByRect with a file name, filter index and typed corners, or frmDataExoprt after a
''' dragged track, and keeps each message text. The world file is then compared with the requested
''' rectangle, and pixel colours with what lies under them.
''' </summary>
Public Class MapExportTests

    Private Shared Function LoadMap(ByVal dir As String) As ESRI.ArcGIS.Carto.Map
        Return ArcMap.ArcMapHost.LoadMap({TestData.Polygons(dir)}, {TestData.Image(dir)})
    End Function

    <Fact>
    Public Sub TypedRectangleWritesTheMapAndItsWorldFile()
        Dim dir = TestData.NewFolder()
        Dim map = LoadMap(dir)
        Dim outFile = IO.Path.Combine(dir, "out.png")
        Dim cmd = ArcMap.ArcMapHost.CreateCommand("DataPickup.clsOutputRasterByRect", map)
        Dim driver As New FormDriver(Sub(f)
                                         Dim frm = CType(f, frmOutputRasterByRect)
                                         ' The form's own save dialog is bypassed by setting its
                                         ' filter index field directly, 4 for this .png.
                                         FormDriver.SetField(frm, "m_FilterIndex", 4L)
                                         frm.TextBox1.Text = outFile
                                         frm.txtXMin.Text = CStr(TestData.X0)
                                         frm.txtYMin.Text = CStr(TestData.Y0)
                                         frm.txtXMax.Text = CStr(TestData.X0 + 2500)
                                         frm.txtYMax.Text = CStr(TestData.Y0 + 1000)
                                         frm.OK_Button.PerformClick()
                                     End Sub)
        driver.Run(Sub() ArcMap.ArcMapHost.Run(cmd, map, New List(Of IPoint)))
        Assert.Contains("操作完成！", driver.Messages)
        ' A world file's six lines are x pixel size, two rotations, y pixel size (negative), and
        ' the x and y of the upper-left pixel's centre.
        Dim w = IO.File.ReadAllLines(IO.Path.ChangeExtension(outFile, ".pgw")).Select(Function(l) Double.Parse(l)).ToArray()
        Using bmp As New Bitmap(outFile)
            ' Half a pixel back from that centre gives the edge: with size 1 and centre X0 + 0.5
            ' the left edge is X0; y uses the negative size, so it moves up to the top.
            Assert.Equal(TestData.X0, w(4) - w(0) / 2, 3)
            Assert.Equal(TestData.Y0 + 1000, w(5) - w(3) / 2, 3)
            ' The right edge is the left edge plus width times pixel size, which must reach X0 +
            ' 2500.
            Assert.Equal(TestData.X0 + 2500, w(4) - w(0) / 2 + w(0) * bmp.Width, 3)
            ' The gap between the two parcels shows the grey image, the parcels their fill.
            Dim gap = bmp.GetPixel(bmp.Width * 5 \ 10, bmp.Height \ 2)
            ' Columns at 50 and 20 percent fall at X0 + 1250, between the parcels, and at X0 +
            ' 500, inside the first.
            Dim parcel = bmp.GetPixel(bmp.Width * 2 \ 10, bmp.Height \ 2)
            Assert.Equal(gap.R, gap.B)
            Assert.NotEqual(parcel.R, parcel.G)
        End Using
    End Sub

    <Fact>
    Public Sub TypedRectangleRefusesCornersReversedByTenthsAndStaysOpenAfterAFailedExport()
        Dim dir = TestData.NewFolder()
        Dim map = LoadMap(dir)
        Dim outFile = IO.Path.Combine(dir, "out.png")
        Dim cmd = ArcMap.ArcMapHost.CreateCommand("DataPickup.clsOutputRasterByRect", map)
        Dim driver As New FormDriver(Sub(f)
                                         Dim frm = CType(f, frmOutputRasterByRect)
                                         FormDriver.SetField(frm, "m_FilterIndex", 4L)
                                         frm.TextBox1.Text = outFile
                                         ' A negative number starts with its minus sign alone.
                                         frm.txtXMin.Text = "-"
                                         ' XMin exceeds XMax by only a tenth, and the first OK
                                         ' must still be refused.
                                         frm.txtXMin.Text = CStr(TestData.X0 + 0.4)
                                         frm.txtYMin.Text = CStr(TestData.Y0)
                                         frm.txtXMax.Text = CStr(TestData.X0 + 0.3)
                                         frm.txtYMax.Text = CStr(TestData.Y0 + 1000)
                                         frm.OK_Button.PerformClick()
                                         ' With the corners fixed, a non-numeric TextBox2 makes
                                         ' the export fail, yet the form stays open for the third
                                         ' OK with "96".
                                         frm.txtXMax.Text = CStr(TestData.X0 + 2500)
                                         frm.TextBox2.Text = "高"
                                         frm.OK_Button.PerformClick()
                                         frm.TextBox2.Text = "96"
                                         frm.OK_Button.PerformClick()
                                     End Sub)
        driver.Run(Sub() ArcMap.ArcMapHost.Run(cmd, map, New List(Of IPoint)))
        Assert.Equal(3, driver.Messages.Count)
        Assert.Equal("最小最比最大值大，请重新输入", driver.Messages(0))
        Assert.StartsWith("保存图象时出现错误。", driver.Messages(1))
        Assert.Equal("操作完成！", driver.Messages(2))
        Assert.True(IO.File.Exists(outFile))
    End Sub

    <Fact>
    Public Sub DraggedRectangleExportsThroughTheToolAndRefusesAnEmptyName()
        Dim dir = TestData.NewFolder()
        Dim map = LoadMap(dir)
        Dim outFile = IO.Path.Combine(dir, "drag.bmp")
        ' tries counts how often the handler runs; 1 shows that the empty-name refusal kept the
        ' same form open.
        Dim tries = 0
        Dim cmd = ArcMap.ArcMapHost.CreateCommand("DataPickup.clsOutputRasterByDragRect", map)
        Dim driver As New FormDriver(Sub(f)
                                         Dim frm = CType(f, frmDataExoprt)
                                         tries += 1
                                         frm.OK_Button.PerformClick()
                                         FormDriver.SetField(frm, "m_FilterIndex", 1L)
                                         frm.TextBox1.Text = outFile
                                         frm.OK_Button.PerformClick()
                                     End Sub)
        ' The drag is given to the host as the track's two corner points.
        driver.Run(Sub() ArcMap.ArcMapHost.Run(cmd, map, ArcMap.ArcMapHost.ParseTrack("500000,3000000 501000,3001000")))
        Assert.Equal(1, tries)
        Assert.Equal({"请先输入要输出的文件名！", "操作完成"}, driver.Messages.ToArray())
        Using bmp As New Bitmap(outFile)
            ' Only parcel 甲 lies inside the dragged rectangle: the whole image is its fill.
            Dim c = bmp.GetPixel(bmp.Width \ 2, bmp.Height \ 2)
            Assert.Equal(Color.FromArgb(120, 190, 120).ToArgb(), c.ToArgb())
        End Using
    End Sub
End Class
