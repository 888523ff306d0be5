' Issue 11: DXF output of the region and map-sheet wizards, converted (optCut) and exploded (optOut),
' and the template checks of their two setting dialogs.
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase

Public Class DxfTests
    Private ReadOnly m_dir As String = TestData.NewFolder()

    ''' <summary>A conversion template: a personal geodatabase holding one table of this name.</summary>
    Private Function ConversionTemplate(ByVal table As String) As String
        Dim ws = CType(CType(New AccessWorkspaceFactory().Create(m_dir, table, Nothing, 0), IName).Open(), IFeatureWorkspace)
        Dim fields As New Fields()
        fields.AddField(New Field() With {.Name = "OBJECTID", .Type = esriFieldType.esriFieldTypeOID})
        ws.CreateFeatureClass(table, fields, Nothing, Nothing, esriFeatureType.esriFTSimple, "", "")
        Return IO.Path.Combine(m_dir, table & ".mdb")
    End Function

    <Fact>
    Public Sub StrikeConditionRefusesATemplateThatIsNotDxf()
        Dim frm As New FrmStrikeCondition()
        Dim driver As New FormDriver(Sub(f)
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
        Dim driver As New FormDriver(Sub(f)
                                         If f Is frm Then
                                             frm.ButtonEdit3.Controls.OfType(Of Button)().First().PerformClick()
                                             frm.Close()
                                         Else
                                             FormDriver.ChooseFile(f, mdb)
                                         End If
                                     End Sub)
        driver.Run(Sub() frm.ShowDialog())
        Assert.Equal({"打开扩展属性表错误,请检查转换模板数据库！"}, driver.Messages)
        Assert.Null(convert.m_ipTable)
    End Sub
End Class
