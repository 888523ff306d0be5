' Clip and export by map-sheet numbers (StandardMapNoClip, CustomMapNoClip,
' clsOutputRasterByMapNo), over the neighbouring 1:50,000 sheets J50E001010 and J50E001011
' (116.25-116.5 and 116.5-116.75 E, 39 50'-40 N).
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports NF = NetTopologySuite.Features
Imports NTS = NetTopologySuite.Geometries

''' <summary>
''' Runs the sheet-number clip and export commands over a three-parcel map in a Gauss-Kruger or
''' geographic system, checks the output for each sheet, and then tests sheet corners and old-number
''' conversion directly. Boxes projects degree rectangles into a chosen system and writes them as a
''' shapefile; it serves both the parcel layer and the sheet index layers. Run wraps a FormDriver
''' whose handler first lets Answer take the sheet-number box, the log dialog and the file dialogs,
''' and passes every other form to the test's fill. Typed numbers come from a queue in the order the
''' box appears.
''' </summary>
Public Class MapSheetTests
    ''' <summary>
    ''' A 3-degree Gauss-Kruger system on central meridian 117 E with false easting 500000, so the
    ''' test sheets at 116.25 to 116.75 lie west of it.
    ''' </summary>
    Private Const GkWkt As String = "PROJCS[""CGCS2000_3_Degree_GK_CM_117E"",GEOGCS[""GCS_China_Geodetic_Coordinate_System_2000"",DATUM[""D_China_2000"",SPHEROID[""CGCS2000"",6378137.0,298.257222101]],PRIMEM[""Greenwich"",0.0],UNIT[""Degree"",0.0174532925199433]],PROJECTION[""Gauss_Kruger""],PARAMETER[""False_Easting"",500000.0],PARAMETER[""False_Northing"",0.0],PARAMETER[""Central_Meridian"",117.0],PARAMETER[""Scale_Factor"",1.0],PARAMETER[""Latitude_Of_Origin"",0.0],UNIT[""Meter"",1.0]]"
    ''' <summary>
    ''' A 1:50,000 sheet is 10 minutes high, so South is 40 - 1/6 degree, 39 degrees 50 minutes.
    ''' </summary>
    Private Const North As Double = 40, South As Double = 40 - 1 / 6.0
    Private Shared ReadOnly Gk As SpatialReferenceBase = CType(SpatialReferenceBase.FromWkt(GkWkt), SpatialReferenceBase)
    Private Shared ReadOnly Geo As SpatialReferenceBase = CType(ArcMap.ArcMapHost.GeographicOf(Gk), SpatialReferenceBase)
    Private ReadOnly m_dir As String = TestData.NewFolder()

    ''' <summary>Boxes (name, west, south, east, north in degrees) as a polygon shapefile in the system sr.</summary>
    Private Function Boxes(ByVal name As String, ByVal sr As SpatialReferenceBase, ByVal items As (n As String, w As Double, s As Double, e As Double, nn As Double)()) As String
        ' Each corner is made as a point in Geo, in degrees, and projected into the target system
        ' before NTS takes its coordinates.
        Dim xy = Function(x As Double, y As Double)
                     Dim p As New ESRI.ArcGIS.Geometry.Point(x, y) With {.SpatialReference = Geo}
                     p.Project(sr)
                     Return New NTS.Coordinate(p.X, p.Y)
                 End Function
        ' The ring runs west-south, west-north, east-north, east-south and repeats its first
        ' corner to close.
        Dim feats = items.Select(Function(b) CType(New NF.Feature(New NTS.GeometryFactory().CreatePolygon({xy(b.w, b.s), xy(b.w, b.nn), xy(b.e, b.nn), xy(b.e, b.s), xy(b.w, b.s)}),
                                                               New NF.AttributesTable From {{"NAME", b.n}}), NF.IFeature)).ToList()
        Dim shp = IO.Path.Combine(m_dir, name & ".shp")
        ' GB2312 keeps the Chinese NAME values readable in the attribute file.
        NetTopologySuite.IO.Esri.Shapefile.WriteAllFeatures(feats, shp, sr.ToWkt(), System.Text.Encoding.GetEncoding("GB2312"))
        Return shp
    End Function

    ''' <summary>甲 inside the first sheet, 乙 inside the second, 丙 in the sheet south of the first.</summary>
    Private Function ParcelMap(ByVal sr As SpatialReferenceBase) As ESRI.ArcGIS.Carto.Map
        ' 甲 (116.35 to 116.4 E, 39.9 to 39.95 N) lies in J50E001010 and 乙 in J50E001011; 丙, at
        ' 39.7 to 39.75, lies below South and so in neither.
        Return ArcMap.ArcMapHost.LoadMap({Boxes("parcels", sr, {("甲", 116.35, 39.9, 116.4, 39.95), ("乙", 116.6, 39.9, 116.65, 39.95), ("丙", 116.35, 39.7, 116.4, 39.75)})}, {})
    End Function

    ''' <summary>The NAME values of the parcels written for a sheet, read back through a workspace factory.</summary>
    Private Function Names(ByVal factory As IWorkspaceFactory, ByVal path As String) As String()
        Dim fc = CType(factory.OpenFromFile(IO.Path.Combine(m_dir, path), 0), IFeatureWorkspace).OpenFeatureClass("parcels")
        Dim cur = fc.Search(Nothing, False), found As New List(Of String)
        Dim f = cur.NextFeature()
        Do While f IsNot Nothing
            found.Add(CStr(f.Value(fc.FindField("NAME"))))
            f = cur.NextFeature()
        Loop
        Return found.ToArray()
    End Function

    ''' <summary>Answers the number box and the file dialogs (the log goes to log.txt); other forms go to fill.</summary>
    Private Function Answer(ByVal f As Form, ByVal typed As Queue(Of String), ByVal txt As String) As Boolean
        ' Each time the number box shows, it takes the next queued number; an empty queue makes
        ' Dequeue throw, and a missing one a null reference.
        If f.Text = "输入图号" Then
            f.Controls.OfType(Of TextBox)().Single().Text = typed.Dequeue()
            f.Controls.OfType(Of Button)().First(Function(b) b.Text = "OK").PerformClick()
        ElseIf f.Text.Contains("日志") Then
            FormDriver.ChooseFile(f, IO.Path.Combine(m_dir, "log.txt"))
        ElseIf f.Text = "加载数据" OrElse f.Text.Contains("文本文件") Then
            FormDriver.ChooseFile(f, txt)
        Else
            ' False hands the form to the test's fill.
            Return False
        End If
        Return True
    End Function

    Private Sub Run(ByVal command As String, ByVal map As ESRI.ArcGIS.Carto.Map, ByVal fill As Action(Of Form), ByVal typed As Queue(Of String), Optional ByVal txt As String = "")
        Dim cmd = ArcMap.ArcMapHost.CreateCommand("DataPickup." & command, map)
        Dim driver As New FormDriver(Sub(f)
                                         If Not Answer(f, typed, txt) Then fill(f)
                                     End Sub)
        driver.Run(Sub() ArcMap.ArcMapHost.Run(cmd, map, New List(Of IPoint)))
    End Sub

    ''' <summary>From the first page on: all layers, the format into the test folder, one output per sheet.</summary>
    Private Sub Output(ByVal w As WizardBase.WizardControl, ByVal allIn As Button, ByVal format As RadioButton, ByVal target As TextBox, Optional ByVal update As Action = Nothing)
        FormDriver.PressNext(w)
        allIn.PerformClick()
        FormDriver.PressNext(w)
        FormDriver.PressNext(w)
        format.PerformClick()
        update?.Invoke()
        target.Text = m_dir
        FormDriver.PressNext(w)
        FormDriver.PressNext(w)
    End Sub

    <Fact>
    Public Sub StandardSheetsTypedOldOrImportedClipOneFolderEachAndTheUnreadableIsLogged()
        Dim txt = IO.Path.Combine(m_dir, "nos.txt")
        IO.File.WriteAllLines(txt, {"J50E001011", "XYZ"})
        Dim listed As String() = Nothing
        Dim fill = Sub(f As Form)
                       Dim frm = CType(f, frmStandardMapNoClip)
                       ' The list is filled from the typed number box and from the text file;
                       ' listed then shows the typed old number converted, followed by the file's
                       ' lines.
                       frm.Button1.PerformClick()
                       frm.Button3.PerformClick()
                       listed = frm.lstMapNO.Items.Cast(Of String)().ToArray()
                       Output(frm.WizardControl1, frm.cmdAllIn1, frm.optSHP, frm.TextBox1)
                   End Sub
        Run("StandardMapNoClip", ParcelMap(Gk), fill, New Queue(Of String)({"J-50-5-乙"}), txt)
        Assert.Equal({"J50E001010", "J50E001011", "XYZ"}, listed)
        ' Each readable sheet gets its own shapefile folder holding only its parcel; XYZ gets no
        ' folder, only a log line.
        Assert.Equal({"甲"}, Names(New ShapefileWorkspaceFactory(), "J50E001010"))
        Assert.Equal({"乙"}, Names(New ShapefileWorkspaceFactory(), "J50E001011"))
        Assert.False(IO.Directory.Exists(IO.Path.Combine(m_dir, "XYZ")))
        Assert.Contains("不能得到图号为 XYZ 的多边形数据", IO.File.ReadAllText(IO.Path.Combine(m_dir, "log.txt")))
    End Sub

    <Theory>
    <InlineData("StandardMapNoClip")>
    <InlineData("CustomMapNoClip")>
    Public Sub SheetWizardImagePageKeepsNextOffWithoutAFolderAndLogsAWrongCellSize(ByVal command As String)
        Dim map = ArcMap.ArcMapHost.LoadMap({Boxes("parcels", Gk, {("甲", 116.35, 39.9, 116.4, 39.95)})}, {TestData.Image(m_dir)})
        Dim index = Boxes("index", Gk, {("J50E001010", 116.25, South, 116.5, North)})
        Dim nextOn = True
        Dim report As String() = Nothing
        Dim fill = Sub(f As Form)
                       If Not f.GetType().Name.StartsWith("frm") Then
                           FormDriver.Cancel(f)
                           Return
                       End If
                       Dim find = Function(name As String) f.Controls.Find(name, True)(0)
                       Dim w = CType(find("WizardControl1"), WizardBase.WizardControl)
                       CType(find("Button1"), Button).PerformClick()
                       If command = "CustomMapNoClip" Then CType(find("ComboBox2"), ComboBox).SelectedItem = "NAME"
                       FormDriver.PressNext(w)
                       CType(find("cmdAllIn1"), Button).PerformClick()
                       FormDriver.PressNext(w)
                       FormDriver.PressNext(w)
                       CType(find("optSHP"), RadioButton).PerformClick()
                       find("TextBox1").Text = m_dir
                       FormDriver.PressNext(w)
                       ' Read right after reaching the image page, before any image folder is
                       ' typed; it must be off.
                       nextOn = w.NextButtonEnabled
                       find("txtImageFileName").Text = m_dir
                       CType(find("Button6"), Button).PerformClick()
                       ' A non-numeric cell size must not stop the run but appear in lstReport
                       ' with an error reason.
                       find("txtXStep").Text = "x"
                       FormDriver.PressNext(w)
                       FormDriver.PressNext(w)
                       Dim items = If(TypeOf f Is frmCustomMapNoClip, CType(f, frmCustomMapNoClip).lstReport.Items, CType(f, frmStandardMapNoClip).lstReport.Items)
                       report = items.Cast(Of Object)().Select(Function(o) CStr(o)).ToArray()
                       ' Closing the wizard ends the command's ShowDialog.
                       f.Close()
                   End Sub
        Run(command, map, fill, New Queue(Of String)({"J50E001010"}), index)
        Assert.False(nextOn)
        Assert.Contains(report, Function(l) l.Contains("错误原因"))
    End Sub

    <Fact>
    Public Sub SheetIndexLayerOfTwoPolygonsGivesOneDatabasePerSheetNamedByTheFieldAndRecordsTheUpdateProject()
        ' The project name is unique per test folder, so the count below sees only this run's
        ' rows.
        Dim project = "sheets-" & IO.Path.GetFileName(m_dir)
        Dim index = Boxes("index", Gk, {("J50E001010", 116.25, South, 116.5, North), ("J50E001011", 116.5, South, 116.75, North)})
        Dim fill = Sub(f As Form)
                       Dim frm = CType(f, frmCustomMapNoClip)
                       frm.Button1.PerformClick()
                       frm.ComboBox2.SelectedItem = "NAME"
                       frm.tbUpdateProjectName.Text = project
                       Output(frm.WizardControl1, frm.cmdAllIn1, frm.optFileGDB, frm.TextBox1, Sub() frm.OptionUpdate.Checked = True)
                   End Sub
        ' No queue is given: this path must never show the number box.
        Run("CustomMapNoClip", ParcelMap(Gk), fill, Nothing, index)
        Assert.Equal({"甲"}, Names(New FileGDBWorkspaceFactory(), "J50E001010.gdb"))
        Assert.Equal({"乙"}, Names(New FileGDBWorkspaceFactory(), "J50E001011.gdb"))
        Dim cmd As New ADODB.Command() With {.ActiveConnection = Utilities.gDBConnect, .CommandText = "select count(*) from tbUpdateFeatures where ProjectName = ?"}
        cmd.Parameters.Append(cmd.CreateParameter("ProjectName", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, project))
        ' One row per sheet written.
        Assert.Equal(2, CInt(cmd.Execute().Fields(0)))
    End Sub

    <Fact>
    Public Sub SheetImagesOfAGeographicMapCoverTheirSheets()
        Dim fill = Sub(f As Form)
                       Dim frm = CType(f, frmOutputRasterByMapNo)
                       frm.Button1.PerformClick()
                       ' Button1 is pressed once per queued number, so both sheets are asked for.
                       frm.Button1.PerformClick()
                       frm.TextBox1.Text = m_dir
                       frm.RadioButton9.PerformClick()
                       frm.OK_Button.PerformClick()
                   End Sub
        Run("clsOutputRasterByMapNo", ParcelMap(Geo), fill, New Queue(Of String)({"J50E001010", "J50E001011"}))
        For Each sheet In {("J50E001010", 116.25), ("J50E001011", 116.5)}
            Dim w = IO.File.ReadAllLines(IO.Path.Combine(m_dir, sheet.Item1 & ".pgw")).Select(Function(l) Double.Parse(l)).ToArray()
            Using bmp As New System.Drawing.Bitmap(IO.Path.Combine(m_dir, sheet.Item1 & ".png"))
                ' Edges from the world file: left w4 - w0/2, top w5 - w3/2, right w4 + w0 × (width
                ' - 0.5), bottom w5 + w3 × (height - 0.5); for J50E001010 these are 116.25, 40,
                ' 116.5 and 39.833333.
                Dim edges = {w(4) - w(0) / 2, w(5) - w(3) / 2, w(4) + w(0) * (bmp.Width - 0.5), w(5) + w(3) * (bmp.Height - 0.5)}
                ' South is rounded too, since 40 - 1/6 is not exact in binary.
                Assert.Equal({sheet.Item2, North, sheet.Item2 + 0.25, Math.Round(South, 6)}, edges.Select(Function(v) Math.Round(v, 6)))
            End Using
        Next
    End Sub

    ''' <summary>
    ''' Corners follow from the number: J is the tenth 4-degree band, 36 to 40 N, and zone 50 spans
    ''' 114 to 120 E. In D010010, with 1/2-degree by 1/3-degree cells, row 10 counted from the north
    ''' gives 40 - 9/3 = 37, and column 10 gives 114 + 9 × 0.5 = 118.5.
    ''' </summary>
    <Theory>
    <InlineData("J50", 114, 36, 120, 40)>
    <InlineData("J50D010010", 118.5, 36 + 2 / 3.0, 119, 37)>
    <InlineData("J50E001011", 116.5, South, 116.75, North)>
    <InlineData("H49H192001", 108, 28, 108 + 1 / 32.0, 28 + 1 / 48.0)>
    Public Sub SheetCornersFollowTheNumber(ByVal no As String, ByVal west As Double, ByVal south As Double, ByVal east As Double, ByVal north As Double)
        Dim env = Utilities.GetPolygonForMapNum(no, Geo, Geo).Envelope
        Assert.Equal(west, env.XMin, 6) : Assert.Equal(south, env.YMin, 6)
        Assert.Equal(east, env.XMax, 6) : Assert.Equal(north, env.YMax, 6)
    End Sub

    ''' <summary>
    ''' Example: old 1:100,000 sheet 5 is row 1, column 5 of a 12-by-12 grid; 乙, the second quarter,
    ''' gives 1:50,000 row 1, column (5 - 1) × 2 + 2 = 10, so J50E001010. An unreadable letter or
    ''' number gives an empty string.
    ''' </summary>
    <Theory>
    <InlineData("J-50-5-乙", "J50E001010")>
    <InlineData("J-5-5-乙", "J05E001010")>
    <InlineData("J-50-5-X", "")>
    <InlineData("J-50-5-乙-3", "J50F002019")>
    <InlineData("J-50-13", "J50D002001")>
    <InlineData("J-50-[6]", "J50C002002")>
    <InlineData("J-50-1-(10)", "J50G002002")>
    <InlineData("10-50-甲", "J50B001001")>
    <InlineData("3810.0-25.5", "")>
    Public Sub OldNumbersConvertToNewOnes(ByVal old As String, ByVal converted As String)
        Assert.Equal(converted, New clsDXTNumConvert().GetNewDXTNumber(old))
    End Sub
End Class
