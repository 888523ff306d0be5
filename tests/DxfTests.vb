' DXF output of the region and map-sheet wizards, converted (optCut) and exploded (optOut),
' and the template checks of their two setting dialogs.
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports NF = NetTopologySuite.Features

''' <summary>
''' Drives the region and map-sheet wizard commands through the host, with FormDriver answering
''' every dialog, then reads the written DXF files back and compares their entities as short
''' strings. Run loads the test layers, creates the command and routes each form by type or title.
''' The two DXF setting dialogs get the shipped template, the file dialogs get a conversion database
''' or the sheet index, and forms whose type name starts with "frm" go to the test's fill action;
''' all others are cancelled. DxfOutput walks the wizard pages in a fixed order, and Entities turns
''' DXF group-code pairs into sorted, rounded lines.
''' </summary>
Public Class DxfTests
    ''' <summary>
    ''' xUnit makes a new instance for each test, so each test writes into its own folder and names
    ''' such as H1.dxf never meet.
    ''' </summary>
    Private ReadOnly m_dir As String = TestData.NewFolder()

    ''' <summary>A conversion template: a personal geodatabase holding one table of this name.</summary>
    Private Function ConversionTemplate(ByVal table As String) As String
        Dim ws = CType(CType(New AccessWorkspaceFactory().Create(m_dir, table, Nothing, 0), IName).Open(), IFeatureWorkspace)
        Dim fields As New Fields()
        fields.AddField(New Field() With {.Name = "OBJECTID", .Type = esriFieldType.esriFieldTypeOID})
        ws.CreateFeatureClass(table, fields, Nothing, Nothing, esriFeatureType.esriFTSimple, "", "")
        Return IO.Path.Combine(m_dir, table & ".mdb")
    End Function

    ''' <summary>A sheet index: H1 over parcel 甲, the wells and label 注记甲 (X0 - 200 to X0 + 1300), H2 over
    ''' parcel 乙 (X0 + 1400 to X0 + 2900), both from Y0 - 200 to Y0 + 1300.</summary>
    Private Function Sheets() As String
        Dim shp = IO.Path.Combine(m_dir, "sheets.shp")
        ' Index i shifts each square 1600 m east while it spans 1500 m, which leaves a 100 m gap
        ' between H1 and H2.
        NetTopologySuite.IO.Esri.Shapefile.WriteAllFeatures({"H1", "H2"}.Select(Function(n, i) CType(New NF.Feature(TestData.Square(TestData.X0 - 200 + 1600 * i, TestData.Y0 - 200, 1500),
                                                                                                   New NF.AttributesTable From {{"NAME", n}}), NF.IFeature)), shp, TestData.UtmWkt)
        Return shp
    End Function

    ''' <summary>Runs a command from the host on parcels, roads, wells and labels (and springs, if asked), filling its wizard; the DXF
    ''' dialogs get the shipped template, a conversion template with ExtendAttribute, 1:500 and the code
    ''' field, and the data loader the sheet index.</summary>
    Private Function Run(ByVal command As String, ByVal fill As Action(Of Form), Optional ByVal rasters As String() = Nothing, Optional ByVal springs As Boolean = False) As List(Of String)
        Dim layers = {TestData.Polygons(m_dir), TestData.Lines(m_dir), TestData.Points(m_dir), TestData.Labels(m_dir)}
        Dim map = ArcMap.ArcMapHost.LoadMap(If(springs, layers.Concat({TestData.Springs(m_dir)}).ToArray(), layers), If(rasters, {}))
        Dim template = IO.Path.Combine(AppDomain.CurrentDomain.SetupInformation.ApplicationBase, "重庆模板2004.dxf")
        Dim conversion = ConversionTemplate("ExtendAttribute")
        Dim cmd = ArcMap.ArcMapHost.CreateCommand("DataPickup." & command, map)
        Dim driver As New FormDriver(
            Sub(f)
                ' Order matters here: the button inside ButtonEdit3 opens a file dialog modally,
                ' the timer answers it on a later tick through the "选择转换模板文件" branch, and only
                ' then is OK pressed.
                If TypeOf f Is frmConvertSetting Then
                    Dim frm = CType(f, frmConvertSetting)
                    frm.ButtonEdit2.Text = template
                    frm.ButtonEdit3.Controls.OfType(Of Button)().First().PerformClick()
                    frm.cmdOk.PerformClick()
                ElseIf TypeOf f Is FrmStrikeCondition Then
                    Dim frm = CType(f, FrmStrikeCondition)
                    frm.btnDxf.Text = template
                    frm.scaleComboBox.SelectedItem = "500"
                    frm.CodeEdit.SelectedItem = "code"
                    frm.btnOK.PerformClick()
                ElseIf f.Text = "选择转换模板文件" OrElse f.Text = "加载数据" Then
                    FormDriver.ChooseFile(f, If(f.Text = "加载数据", Sheets(), conversion))
                ElseIf f.GetType().Name.StartsWith("frm") Then
                    fill(f)
                    If Not f.IsDisposed Then f.Close()
                Else
                    FormDriver.Cancel(f)
                End If
            End Sub)
        driver.Run(Sub() ArcMap.ArcMapHost.Run(cmd, map, {}))
        Return driver.Messages
    End Function

    ''' <summary>From the region or sheet page on: every layer, then DXF output one way into the test folder
    ''' (and the images there too, if asked).</summary>
    Private Sub DxfOutput(ByVal frm As Form, ByVal way As RadioButton, Optional ByVal images As Boolean = False)
        ' Controls.Find searches the whole control tree; taking the first hit throws
        ' IndexOutOfRangeException when no control has that name.
        Dim find = Function(name As String) frm.Controls.Find(name, True)(0)
        Dim w = CType(find("WizardControl1"), WizardBase.WizardControl)
        FormDriver.PressNext(w)
        CType(find("cmdAllIn1"), Button).PerformClick()
        FormDriver.PressNext(w)
        FormDriver.PressNext(w)
        find("TextBox1").Text = m_dir
        CType(find("optFileDXF"), RadioButton).PerformClick()
        way.PerformClick()
        FormDriver.PressNext(w)
        If images Then
            find("txtImageFileName").Text = m_dir
            CType(find("Button6"), Button).PerformClick()
            FormDriver.PressNext(w)
        End If
        ' The last press is Finish, which starts the output; PressNext does nothing while the
        ' button is disabled.
        FormDriver.PressNext(w)
    End Sub

    ''' <summary>The entities of a DXF written to the test folder, sorted, each as "TYPE layer x,y ..." (a polyline
    ''' with its vertices, a text with its place and string), in metres from (X0, Y0) to the nearest 10.</summary>
    Private Function Entities(ByVal name As String) As String()
        ' The file is read as GB2312 so Chinese layer names and text come through; trimming
        ' removes the spaces DXF pads group codes with.
        Dim lines = IO.File.ReadAllLines(IO.Path.Combine(m_dir, name), Text.Encoding.GetEncoding("GB2312")).Select(Function(l) l.Trim()).ToArray()
        Dim found As New List(Of String), type = ""
        ' Lines after the ENTITIES name are read as code/value pairs until the 0/ENDSEC pair that
        ' closes the section.
        Dim i = Array.IndexOf(lines, "ENTITIES") + 1
        Do Until lines(i) = "0" AndAlso lines(i + 1) = "ENDSEC"
            Dim code = lines(i), value = lines(i + 1)
            ' VERTEX and SEQEND start no line of their own, so their coordinates extend the
            ' preceding POLYLINE.
            If code = "0" Then
                type = value
                If type <> "VERTEX" AndAlso type <> "SEQEND" Then found.Add(type)
            ElseIf (code = "8" AndAlso type <> "VERTEX" AndAlso type <> "SEQEND") OrElse code = "1" Then
                found(found.Count - 1) &= " " & value
            ElseIf (code = "10" OrElse code = "20") AndAlso type <> "POLYLINE" Then
                Dim v = Double.Parse(value, Globalization.CultureInfo.InvariantCulture) - If(code = "10", TestData.X0, TestData.Y0)
                ' Rounding to 10 m: X0 + 1004 gives 1004, CInt(100.4) = 100, so "1000"; CInt
                ' rounds halves to even, so 25 gives 20.
                found(found.Count - 1) &= If(code = "10", " ", ",") & CInt(v / 10) * 10
            End If
            i += 2
        Loop
        ' Ordinal sorting makes the result independent of write order.
        Return found.OrderBy(Function(e) e, StringComparer.Ordinal).ToArray()
    End Function

    <Fact>
    Public Sub RegionsAreConvertedEachToItsOwnDxf()
        Dim msgs = Run("ExportByXZQHCmd",
            Sub(f)
                Dim frm = CType(f, frmXZQHObjectClip)
                For Each r In {"甲县", "乙县"}
                    frm.CheckedListBox1.SetItemChecked(frm.CheckedListBox1.Items.IndexOf(r), True)
                    frm.CheckedListBox1.SelectedItem = r
                Next
                DxfOutput(frm, frm.optCut, images:=True)
            End Sub, {TestData.Image(m_dir)})
        Assert.StartsWith("数据转换完成", msgs.Single())
        ' Converted output ends the road at 1200 in 甲县 and starts it at 1300 in 乙县, and writes no
        ' TEXT entity.
        Assert.Equal({"POINT wells 100,900", "POINT wells 700,100", "POLYLINE parcels 0,0 0,1000 1000,1000 1000,0", "POLYLINE roads 0,250 1200,250"}, Entities("甲县.dxf"))
        Assert.Equal({"POLYLINE parcels 1500,0 1500,1000 2500,1000 2500,0", "POLYLINE roads 1300,250 2700,250"}, Entities("乙县.dxf"))
        Assert.Contains("NAME=乙", IO.File.ReadAllText(IO.Path.Combine(m_dir, "乙县.dxf"), Text.Encoding.GetEncoding("GB2312")))
        Assert.True(IO.File.Exists(IO.Path.Combine(m_dir, "dem_甲县.tif")) AndAlso IO.File.Exists(IO.Path.Combine(m_dir, "dem_乙县.tif")))
    End Sub

    <Fact>
    Public Sub SheetsAreExplodedEachToItsOwnDxf()
        Dim msgs = Run("CustomMapNoClip",
            Sub(f)
                Dim frm = CType(f, frmCustomMapNoClip)
                frm.Button1.PerformClick()
                frm.ComboBox2.SelectedItem = "NAME"
                DxfOutput(frm, frm.optOut, images:=True)
            End Sub, {TestData.Image(m_dir)}, springs:=True)
        Assert.StartsWith("数据转换完成", msgs.Single())
        Assert.True(IO.File.Exists(IO.Path.Combine(m_dir, "dem_H1.tif")) AndAlso IO.File.Exists(IO.Path.Combine(m_dir, "dem_H2.tif")))
        ' Exploded output runs the road to each sheet's edge (1300 in H1, 1400 to 2900 in H2) and
        ' keeps the label and spring in H1.
        Assert.Equal({"POINT springs 600,400", "POINT wells 100,900", "POINT wells 700,100", "POLYLINE parcels 0,0 0,1000 1000,1000 1000,0",
                      "POLYLINE roads 0,250 1300,250", "TEXT labels 1200,100 注记甲"}, Entities("H1.dxf"))
        Assert.Equal({"POLYLINE parcels 1500,0 1500,1000 2500,1000 2500,0", "POLYLINE roads 1400,250 2900,250"}, Entities("H2.dxf"))
    End Sub

    <Fact>
    Public Sub StrikeConditionRefusesATemplateThatIsNotDxf()
        Dim frm As New FrmStrikeCondition()
        Dim driver As New FormDriver(
            Sub(f)
                ' The handler ignores the form it is passed and works on frm; the .txt path must
                ' be refused on OK, and Close then ends ShowDialog.
                frm.btnDxf.Text = IO.Path.Combine(m_dir, "模板.txt")
                frm.scaleComboBox.SelectedIndex = 0
                frm.CodeEdit.SelectedIndex = 0
                frm.btnOK.PerformClick()
                frm.Close()
            End Sub)
        driver.Run(Sub() frm.ShowDialog())
        Assert.Equal({"请确认选择的是DXF文件？"}, driver.Messages)
        Assert.False(frm.diaglogResult)
    End Sub

    <Fact>
    Public Sub ConvertSettingRefusesATemplateDatabaseWithoutExtendAttribute()
        Dim mdb = ConversionTemplate("Other")
        Dim convert As New CDistConvert()
        Dim frm As New frmConvertSetting()
        frm.InitForm(convert)
        Dim driver As New FormDriver(
            Sub(f)
                ' Any other form here is the file dialog opened from ButtonEdit3's button.
                If f IsNot frm Then
                    FormDriver.ChooseFile(f, mdb)
                    Return
                End If
                frm.ButtonEdit3.Controls.OfType(Of Button)().First().PerformClick()
                frm.Close()
            End Sub)
        driver.Run(Sub() frm.ShowDialog())
        Assert.Equal({"打开扩展属性表错误,请检查转换模板数据库！"}, driver.Messages)
        ' The refused database leaves the converter's table unset.
        Assert.Null(convert.m_ipTable)
    End Sub
End Class
