' Clip by the regions of SystemData\HN_DLG_BOU_PY (甲县 holds parcel 甲 and both wells,
' 乙县 parcel 乙, 丙县 parcel 丙), export the selected features, and update mode.
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.Geodatabase

Public Class RegionWizardTests
    Private ReadOnly m_dir As String = TestData.NewFolder()
    ''' <summary>
    ''' With all layers taken, a run writes three vector classes (parcels, roads, wells) and a
    ''' clipped image.
    ''' </summary>
    Private ReadOnly m_map As ESRI.ArcGIS.Carto.Map = ArcMap.ArcMapHost.LoadMap({TestData.Polygons(m_dir), TestData.Lines(m_dir), TestData.Points(m_dir)}, {TestData.Image(m_dir)})
    ''' <summary>
    ''' Filled by FillRegions from the wizard's report list at its last page, so tests can check
    ''' lines the wizard logged rather than showed.
    ''' </summary>
    Private m_report As String()

    Public Sub New()
        ' The system database path is set per instance, before any command is made.
        Environment.SetEnvironmentVariable("DATAPICKUP_SYSTEM_DB", IO.Path.Combine(m_dir, "system.db"))
    End Sub

    ''' <summary>Runs a command from the host (or one made by the framework), filling its wizard; returns the message boxes seen.</summary>
    Private Function Run(ByVal command As String, ByVal fill As Action(Of Form), Optional ByVal cmd As ESRI.ArcGIS.SystemUI.ICommand = Nothing) As List(Of String)
        ' A command passed in is run as given; otherwise the host makes one from its DataPickup
        ' name, bound to this map.
        cmd = If(cmd, ArcMap.ArcMapHost.CreateCommand("DataPickup." & command, m_map))
        Dim driver As New FormDriver(Sub(f)
                                         If Not (TypeOf f Is frmXZQHObjectClip OrElse TypeOf f Is frmSelectedObjectClip) Then
                                             FormDriver.Cancel(f)
                                             Return
                                         End If
                                         fill(f)
                                         ' A wizard that did not close itself during fill is
                                         ' closed here, so the modal call, and with it driver.Run,
                                         ' can return.
                                         If Not f.IsDisposed Then f.Close()
                                     End Sub)
        driver.Run(Sub() ArcMap.ArcMapHost.Run(cmd, m_map, {}))
        Return driver.Messages
    End Function

    ''' <summary>Ticks regions, takes every layer, and writes the vectors (for update if a project is named, with a buffer if
    ''' one is typed, ticked unless told not) and the image (at a typed cell size if one is given); the report is kept.</summary>
    Private Function RunRegions(ByVal regions As String(), ByVal kind As String, ByVal target As String, Optional ByVal union As Boolean = False, Optional ByVal project As String = Nothing,
                                Optional ByVal buffer As String = Nothing, Optional ByVal cellSize As String = Nothing, Optional ByVal ticked As Boolean = True) As List(Of String)
        ' The cast throws if this command ever shows the selection wizard instead.
        Return Run("ExportByXZQHCmd", Sub(f) FillRegions(CType(f, frmXZQHObjectClip), regions, kind, target, union, project, buffer, cellSize, ticked))
    End Function

    Private Sub FillRegions(ByVal frm As frmXZQHObjectClip, ByVal regions As String(), ByVal kind As String, ByVal target As String, ByVal union As Boolean, ByVal project As String, ByVal buffer As String, ByVal cellSize As String, ByVal ticked As Boolean)
        Dim w = frm.WizardControl1
        For Each r In regions
            ' IndexOf gives -1 for a name that is not in the list, and SetItemChecked then throws,
            ' so a misspelt region fails the test at once.
            frm.CheckedListBox1.SetItemChecked(frm.CheckedListBox1.Items.IndexOf(r), True)
            frm.CheckedListBox1.SelectedItem = r
        Next
        FormDriver.PressNext(w)
        ' Moves every layer across, so parcels, roads and wells are all clipped.
        frm.cmdAllIn1.PerformClick()
        FormDriver.PressNext(w)
        frm.chbFeatureUnion.Checked = union
        ' Typed before the box is ticked, the buffer is not checked until the run.
        If buffer IsNot Nothing Then frm.txtScale.Text = buffer
        ' The box is ticked only when a buffer is given and ticked is True: buffer "600" with
        ' ticked False leaves the text typed and the box clear.
        frm.chkScale.Checked = buffer IsNot Nothing AndAlso ticked
        FormDriver.PressNext(w)
        ' The radio button is found by name, "opt" plus kind, for example optFileGDB; an unknown
        ' kind makes the index (0) throw.
        CType(frm.Controls.Find("opt" & kind, True)(0), RadioButton).PerformClick()
        ' Update mode depends only on whether project is Nothing, so an empty string still selects
        ' it; that is how the empty-name refusal is reached.
        frm.OptionUpdate.Checked = project IsNot Nothing
        frm.tbUpdateProjectName.Text = project
        frm.TextBox1.Text = target
        FormDriver.PressNext(w)
        ' Image output goes to the test folder, where the region test looks for dem_乙县.tif.
        frm.txtImageFileName.Text = m_dir
        frm.Button6.PerformClick()
        If cellSize IsNot Nothing Then frm.txtXStep.Text = cellSize
        FormDriver.PressNext(w)
        FormDriver.PressNext(w)
        m_report = frm.lstReport.Items.Cast(Of Object)().Select(Function(o) CStr(o)).ToArray()
    End Sub

    Private Shared Function Names(ByVal path As String, ByVal layer As String) As String()
        ' The extension decides how output is opened: .gdb as a file geodatabase, .mdb as a
        ' personal geodatabase, and anything else as a folder of shapefiles.
        If path.EndsWith(".gdb") Then Return ClipWizardTests.GdbNames(New FileGDBWorkspaceFactory(), path, layer)
        If path.EndsWith(".mdb") Then Return ClipWizardTests.GdbNames(New AccessWorkspaceFactory(), path, layer)
        Return ClipWizardTests.ShpNames(path, layer)
    End Function

    <Theory>
    <InlineData("SHP", "")>
    <InlineData("MDB", ".mdb")>
    <InlineData("FileGDB", ".gdb")>
    Public Sub EachTickedRegionIsClippedToItsOwnOutput(ByVal kind As String, ByVal ext As String)
        ' Each region gets its own output: target\甲县 plus ext, a folder for SHP and a database for
        ' the others.
        Dim target = IO.Directory.CreateDirectory(IO.Path.Combine(m_dir, kind)).FullName
        ' A buffer typed but not ticked leaves the regions as they are.
        Assert.StartsWith("数据转换完成", RunRegions({"甲县", "乙县"}, kind, target, buffer:="600", ticked:=False).Last())
        Assert.Equal({"甲"}, Names(IO.Path.Combine(target, "甲县" & ext), "parcels"))
        Assert.Equal({"井一", "井二"}, Names(IO.Path.Combine(target, "甲县" & ext), "wells"))
        Assert.Equal({"乙"}, Names(IO.Path.Combine(target, "乙县" & ext), "parcels"))
        ' 乙县 has no well, yet its wells class is still written, empty.
        Assert.Empty(Names(IO.Path.Combine(target, "乙县" & ext), "wells"))
        ' The image is clipped once per region and named from the image and the region.
        Assert.True(IO.File.Exists(IO.Path.Combine(m_dir, "dem_乙县.tif")))
    End Sub

    <Fact>
    Public Sub AWrongBufferLeftOutOnOkClipsByTheRegionAndAWrongCellSizeIsLogged()
        Dim target = IO.Path.Combine(m_dir, "wrong.gdb")
        ' Neither buffer "x" nor cell size "y" can be read as a number.
        Dim msgs = RunRegions({"乙县"}, "FileGDB", target, buffer:="x", cellSize:="y")
        Assert.StartsWith("输入外扩范围错误", msgs.First())
        ' After the buffer error the run goes on by the region alone, writing only 乙.
        Assert.Equal({"乙"}, Names(target, "parcels"))
        Assert.Contains(m_report, Function(l) l.Contains("错误原因"))
    End Sub

    <Fact>
    Public Sub UnitedRegionsGiveOneOutput()
        Dim target = IO.Path.Combine(m_dir, "union.gdb")
        ' Both united regions go into the one geodatabase, and the unticked buffer leaves their
        ' outline unchanged.
        RunRegions({"甲县", "乙县"}, "FileGDB", target, union:=True, buffer:="600", ticked:=False)
        Assert.Equal({"乙", "甲"}, Names(target, "parcels"))
        ' 北路 runs at Y0 + 2000, north of both parcels, and is not written.
        Assert.Equal({"东路"}, Names(target, "roads"))
    End Sub

    <Fact>
    Public Sub SelectedFeaturesOfTheChosenLayersAreWrittenWhole()
        ' This selects parcels 乙 and 丙 (TYPE 2 and 3) and well 井二; roads gets no selection.
        ArcMap.ArcMapHost.SelectFeatures(m_map, "parcels.shp", "TYPE >= 2")
        ArcMap.ArcMapHost.SelectFeatures(m_map, "wells.shp", "TYPE = 2")
        ' Made by the host with the map, then as the framework makes it, with no arguments.
        For Each made In {Nothing, New SelectedFeaturesExportCmd()}
            Dim offered As Object() = Nothing
            ' Separate folders, sel and sel2, keep the second pass from seeing the first pass's
            ' files.
            Dim folder = m_dir & "\sel" & If(made Is Nothing, "", "2")
            Run("SelectedFeaturesExportCmd", Sub(f)
                                                 Dim frm = CType(f, frmSelectedObjectClip)
                                                 FormDriver.PressNext(frm.WizardControl1)
                                                 offered = frm.ListBox1.Items.Cast(Of Object)().ToArray()
                                                 frm.cmdAllIn1.PerformClick()
                                                 FormDriver.PressNext(frm.WizardControl1)
                                                 frm.optSHP.PerformClick()
                                                 frm.TextBox1.Text = folder
                                                 FormDriver.PressNext(frm.WizardControl1)
                                                 FormDriver.PressNext(frm.WizardControl1)
                                             End Sub, made)
            ' Only layers with a selection are offered, wells before parcels; roads is absent.
            Assert.Equal({"wells", "parcels"}, offered)
            Assert.Equal({"丙", "乙"}, Names(folder.Replace("\", "/"), "parcels"))
            Assert.Equal({"井二"}, Names(folder.Replace("\", "/"), "wells"))
        Next
    End Sub

    ''' <summary>The number of tbUpdateFeatures rows of a project.</summary>
    Private Shared Function Recorded(ByVal project As String) As Integer
        Dim cmd As New ADODB.Command() With {.ActiveConnection = Utilities.gDBConnect, .CommandText = "select objectid from tbUpdateFeatures where ProjectName = ?"}
        cmd.Parameters.Append(cmd.CreateParameter("ProjectName", ADODB.DataTypeEnum.adVarWChar, ADODB.ParameterDirectionEnum.adParamInput, 255, project))
        Dim rs As New ADODB.Recordset()
        ' A static cursor is opened because ADO reports RecordCount as -1 on a forward-only
        ' cursor.
        rs.Open(cmd, , ADODB.CursorTypeEnum.adOpenStatic)
        Return rs.RecordCount
    End Function

    <Fact>
    Public Sub UpdateModeCopiesWholeFeaturesRecordsEachAndRefusesAnEmptyOrUsedProjectName()
        Dim mdb = IO.Path.Combine(m_dir, "update.mdb")
        RunRegions({"甲县"}, "MDB", mdb, project:="P1")
        Dim roads = CType(New AccessWorkspaceFactory().OpenFromFile(mdb, 0), IFeatureWorkspace).OpenFeatureClass("roads")
        ' 3000 m is the full length of 东路: update mode copies the feature whole instead of cutting
        ' it at the region.
        Assert.Equal(3000, roads.Search(Nothing, False).NextFeature().Shape.Envelope.Width, 6)
        ' Four rows for P1, one per feature written: parcel 甲, the two wells and the road.
        Assert.Equal(4, Recorded("P1"))
        Dim msgs = RunRegions({"甲县"}, "MDB", IO.Path.Combine(m_dir, "again.mdb"), project:="P1")
        Assert.Equal("已经存在相同名称的要素工程名称，请输入一个不同的要素工程名称。", msgs.Single())
        ' Reusing P1 is refused with a single message and adds no rows.
        Assert.Equal(4, Recorded("P1"))
        ' An empty project name is refused before anything is written: no database file, and no
        ' rows under the empty name.
        Assert.Equal("请输入更新工程名称", RunRegions({"甲县"}, "MDB", IO.Path.Combine(m_dir, "unnamed.mdb"), project:="").Single())
        Assert.False(IO.File.Exists(IO.Path.Combine(m_dir, "unnamed.mdb")))
        Assert.Equal(0, Recorded(""))
    End Sub
End Class
