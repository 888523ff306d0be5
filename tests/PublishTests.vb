' Extract data for the publishing system: clsExportForBSPublish clips the map's layers by
' each polygon of an outside reference layer into the SDE stand-in, through frmClip2SDEByOutRef and frmSDEParam.
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports NTS = NetTopologySuite.Features
Imports NetTopologySuite.IO.Esri

Public Class PublishTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test gets its own temporary folder, and
    ''' with it its own SDE folder below.
    ''' </summary>
    Private ReadOnly m_dir As String = TestData.NewFolder()

    Public Sub New()
        ' DATAPICKUP_SDE_FOLDER is pointed at a folder under m_dir in the constructor, so it is
        ' already set when Sde() or the command under test opens a workspace.
        Environment.SetEnvironmentVariable("DATAPICKUP_SDE_FOLDER", IO.Path.Combine(m_dir, "sde"))
    End Sub

    ''' <summary>The SDE stand-in's store, opened through its factory.</summary>
    Private Shared Function Sde() As IFeatureWorkspace
        Dim props As New PropertySet()
        ' All four connection keys get the same value "x"; the tests read back dataset and class
        ' contents, not connection details.
        For Each k In {"SERVER", "INSTANCE", "USER", "PASSWORD"}
            props.SetProperty(k, "x")
        Next
        Return CType(New SdeWorkspaceFactory().Open(props, 0), IFeatureWorkspace)
    End Function

    ''' <summary>Fills frmSDEParam as a person would and presses OK.</summary>
    Private Shared Sub Connect(ByVal frm As frmSDEParam, ByVal dataset As String)
        frm.txtSDEServer.Text = "localhost" : frm.txtSDEUser.Text = "sde" : frm.txtSdePW.Text = "pw"
        ' The dataset name becomes the prefix of every feature dataset written: with "pub", sheet
        ' H1 and layer parcels, the export test expects pub_H1_parcels.
        frm.txtFDName.Text = dataset
        ' Pressing OK runs the form's check of the name; when the dataset already exists the form
        ' reports it and stays open, which the second test relies on.
        frm.OK_Button.PerformClick()
    End Sub

    <Fact>
    Public Sub EachReferencePolygonIsClippedIntoItsOwnSdeDatasets()
        Dim map = ArcMap.ArcMapHost.LoadMap({TestData.Polygons(m_dir), TestData.Points(m_dir)}, {})
        ' Two sheets: H1 around parcel 甲 and its wells, H2 around parcel 乙.
        Dim sheets = IO.Path.Combine(TestData.NewFolder(), "sheets.shp")
        ' Sheet H1 spans X0 - 100 to X0 + 1100, so it holds parcel 甲 (X0 to X0 + 1000) and both
        ' wells; H2 spans X0 + 1400 to X0 + 2600 and holds parcel 乙 and no well.
        Shapefile.WriteAllFeatures({New NTS.Feature(TestData.Square(TestData.X0 - 100, TestData.Y0 - 100, 1200), New NTS.AttributesTable From {{"TFH", "H1"}}),
                                    New NTS.Feature(TestData.Square(TestData.X0 + 1400, TestData.Y0 - 100, 1200), New NTS.AttributesTable From {{"TFH", "H2"}})},
                                   sheets, TestData.UtmWkt)
        Dim cmd = ArcMap.ArcMapHost.CreateCommand("DataPickup.clsExportForBSPublish", map)
        ' The parcels are picked first as the reference layer, with a field; the sheets then replace them.
        Dim references As New Queue(Of String)({TestData.Polygons(TestData.NewFolder()), sheets})
        ' Starts True so the final assert shows that Next was actually read as disabled.
        Dim nextOnNewLayer = True
        Dim driver As New FormDriver(Sub(f)
                                         If TypeOf f Is frmClip2SDEByOutRef Then
                                             Dim frm = CType(f, frmClip2SDEByOutRef)
                                             ' This first press opens the load-data dialog handled
                                             ' below, which loads a separate copy of the parcels.
                                             frm.Button1.PerformClick()
                                             frm.ComboBox2.SelectedItem = "NAME"
                                             frm.Button1.PerformClick()
                                             ' Read before TFH is chosen: the test expects Next to
                                             ' be disabled while the newly loaded layer has no
                                             ' field.
                                             nextOnNewLayer = frm.WizardControl1.NextButtonEnabled
                                             frm.ComboBox2.SelectedItem = "TFH"
                                             FormDriver.PressNext(frm.WizardControl1)
                                             ' The first two layer entries are ticked; the asserts
                                             ' below expect classes for both parcels and wells.
                                             frm.CheckedListBox1.SetItemChecked(0, True)
                                             frm.CheckedListBox1.SetItemChecked(1, True)
                                             FormDriver.PressNext(frm.WizardControl1)
                                             frm.Button2.PerformClick()
                                             FormDriver.PressNext(frm.WizardControl1)
                                             FormDriver.PressNext(frm.WizardControl1)
                                         ElseIf TypeOf f Is frmSDEParam Then
                                             Connect(CType(f, frmSDEParam), "pub")
                                         ElseIf f.Text = "加载数据" Then
                                             FormDriver.ChooseFile(f, references.Dequeue())
                                         Else
                                             FormDriver.Cancel(f)
                                         End If
                                     End Sub)
        driver.Run(Sub() ArcMap.ArcMapHost.Run(cmd, map, {}))
        ' Single fails if any other message box appeared, so the run has to show exactly one.
        Assert.StartsWith("数据转换完成", driver.Messages.Single())
        Assert.False(nextOnNewLayer)

        Dim ws = Sde()
        ' Opens a class, checks which feature dataset it sits in, and returns its NAME values in
        ' ordinal order, so the comparison does not depend on cursor order.
        Dim names = Function(cls As String, dataset As String)
                        Dim fc = ws.OpenFeatureClass(cls)
                        Assert.Equal(dataset, fc.FeatureDataset.Name)
                        Dim found As New List(Of String)
                        Dim cur = fc.Search(Nothing, False), feat = cur.NextFeature()
                        Do While feat IsNot Nothing
                            found.Add(CStr(feat.Value(fc.FindField("NAME"))))
                            feat = cur.NextFeature()
                        Loop
                        Return found.OrderBy(Function(n) n, StringComparer.Ordinal).ToArray()
                    End Function
        Assert.Equal({"甲"}, names("parcels_H1", "pub_H1_parcels"))
        Assert.Equal({"乙"}, names("parcels_H2", "pub_H2_parcels"))
        Assert.Equal({"井一", "井二"}, names("wells_H1", "pub_H1_wells"))
        ' wells_H2 has to exist even though it is empty, because no well lies inside sheet H2.
        Assert.Empty(names("wells_H2", "pub_H2_wells"))
    End Sub

    <Fact>
    Public Sub SdeParamRefusesAnExistingDatasetName()
        Sde().CreateFeatureDataset("pub", SpatialReferenceBase.FromWkt(TestData.UtmWkt))
        Dim frm As New frmSDEParam()
        Dim driver As New FormDriver(Sub(f)
                                         ' After the refusal the form is still visible, so the
                                         ' handler cancels it to let ShowDialog return.
                                         Connect(frm, "pub")
                                         If frm.Visible Then frm.Cancel_Button.PerformClick()
                                     End Sub)
        Dim result As DialogResult
        driver.Run(Sub() result = frm.ShowDialog())
        Assert.Equal({"pub 要素集已存在。"}, driver.Messages)
        ' Cancel comes from the handler's Cancel button, which shows that OK never closed the
        ' dialog.
        Assert.Equal(DialogResult.Cancel, result)
    End Sub
End Class
